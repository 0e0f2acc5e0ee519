' Reads and writes aliquota rows in SQL Server for the IMFDAliquotasDAL contract. Every SQL text
' comes from MFDAliquotasDALSQL and runs on the connection held by the BancoDeDados argument.
' Query methods return a live DbDataReader or a scalar, and a reader stays open on that connection
' until the caller closes it. Insert and update first get a command with all five parameters
' declared by a private factory, then fill in the values from a MFDAliquotasBO. A SqlException
' from any command is rethrown as ExecuteSqlException, with a message built from the command and
' its parameters.
Imports System.Text
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.ValidadorPropriedade
Imports BriviLio.Valor.Comum.ValidadorDataHora
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.BancoDeDados

Public Class MFDAliquotasDALSqlServer
	Implements IMFDAliquotasDAL
	
	Private Function _consultar(ByRef BDados As BancoDeDados, _
	Optional ByVal IDCodAliquota As Integer = 0) As DbDataReader _
	Implements IMFDAliquotasDAL._consultar
		
		Dim strSQL As String = MFDAliquotasDALSQL._ConsultarSQLSelect(IDCodAliquota)
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		
		' For an Integer, Nothing equals 0, so @IDCodAliquota is bound only for a nonzero ID: an
		' ID of 5 is bound, while an ID of 0 leaves the command without parameters.
		If (Not IDCodAliquota = Nothing) Then
			With cmd
				.Parameters.Add("@IDCodAliquota", SqlDbType.Int) 
				.Parameters("@IDCodAliquota").Value = IDCodAliquota
			End With
		End If 
		
		Try
			' The reader is handed back unread and still open on BDados.Conexao, and closing it is
			' the caller's job.
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			' MergeSqlEParametro builds the message from the failing command and the error, and
			' the original SqlException is kept as the inner exception.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Function
	
	''' <summary>
	''' Follows the same binding rule as _consultar but with the single-record SQL text.
	''' IDCodAliquota is ByRef yet is only read here.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, _
	ByRef IDCodAliquota As Integer) As DbDataReader _
	Implements IMFDAliquotasDAL._obter
		
		Dim strSQL As String = MFDAliquotasDALSQL._ObterSQLSelect(IDCodAliquota)
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		
		If (Not IDCodAliquota = Nothing) Then
			With cmd
				.Parameters.Add("@IDCodAliquota", SqlDbType.Int) 
				.Parameters("@IDCodAliquota").Value = IDCodAliquota
			End With
		End If 
		
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Function
	
	Private Sub _incluir(ByRef BDados As BancoDeDados, _
	ByRef MFDAliquotasBO As MFDAliquotasBO) _
	Implements IMFDAliquotasDAL._incluir
		
		' The factory returns a command whose parameters are already declared, so this block only
		' assigns values. Each name looked up below must match one declared there, or the lookup
		' fails.
		Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)
		
		With (MFDAliquotasBO)
			' A missing Aliquota is stored as NULL.
			If(Not .Aliquota Is Nothing) Then
				cmd.Parameters("@Aliquota").Value = .Aliquota
			Else 
				cmd.Parameters("@Aliquota").Value = System.Convert.DBNull
			End If

			' An ID of 0 counts as absent: an IDCodAliquota of 0 is written as NULL, while 12 is
			' written as 12.
			If(Not .IDCodAliquota = Nothing) Then
				cmd.Parameters("@IDCodAliquota").Value = .IDCodAliquota
			Else 
				cmd.Parameters("@IDCodAliquota").Value = System.Convert.DBNull
			End If

			' Only a value that is itself DBNull maps to NULL here. Every other value, 0 included,
			' is passed through unchanged.
			If(Not IsDBNull(.Indice)) Then
				cmd.Parameters("@Indice").Value = .Indice
			Else 
				cmd.Parameters("@Indice").Value = System.Convert.DBNull
			End If

			If(Not IsDBNull(.Tipo)) Then
				cmd.Parameters("@Tipo").Value = .Tipo
			Else 
				cmd.Parameters("@Tipo").Value = System.Convert.DBNull
			End If

			If(Not IsDBNull(.IcSincronizado)) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else 
				cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
			End If

		End With
		
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Sub
	
	Private Sub _alterar(ByRef BDados As BancoDeDados, _
	ByRef MFDAliquotasBO As MFDAliquotasBO) _
	Implements IMFDAliquotasDAL._alterar
		
		' Uses the same five parameters and mapping rules as _incluir, and only the SQL text
		' differs. That text alone decides which columns are set and which row is matched.
		Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)
		
		With (MFDAliquotasBO)
			If(Not .Aliquota Is Nothing) Then
				cmd.Parameters("@Aliquota").Value = .Aliquota
			Else 
				cmd.Parameters("@Aliquota").Value = System.Convert.DBNull
			End If

			If(Not .IDCodAliquota = Nothing) Then
				cmd.Parameters("@IDCodAliquota").Value = .IDCodAliquota
			Else 
				cmd.Parameters("@IDCodAliquota").Value = System.Convert.DBNull
			End If

			If(Not IsDBNull(.Indice)) Then
				cmd.Parameters("@Indice").Value = .Indice
			Else 
				cmd.Parameters("@Indice").Value = System.Convert.DBNull
			End If

			If(Not IsDBNull(.Tipo)) Then
				cmd.Parameters("@Tipo").Value = .Tipo
			Else 
				cmd.Parameters("@Tipo").Value = System.Convert.DBNull
			End If

			If(Not IsDBNull(.IcSincronizado)) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else 
				cmd.Parameters("@Ic_Sincronizado").Value = System.Convert.DBNull
			End If

		End With
		
		Try
			' The affected-row count is discarded, so an update that matches no row finishes
			' without error.
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Sub

	Private Sub _excluir(ByRef BDados As BancoDeDados, _
	ByRef IDCodAliquota As Integer) _
	Implements IMFDAliquotasDAL._excluir
		
		' Unlike insert and update, the ID is always bound here, even when it is 0.
		Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, IDCodAliquota)
		
		With(cmd)
			.Parameters("@IDCodAliquota").Value = IDCodAliquota
		End With
		
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Sub

	
	''' <summary>
	''' Decides existence from the scalar result, using the same rule for an ID of 0 as the query
	''' methods.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, _
	ByRef IDCodAliquota As Integer) As Boolean _
	Implements IMFDAliquotasDAL._existe
		
		Dim strSQL As String = MFDAliquotasDALSQL._existeSQLSelect(IDCodAliquota)
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		Dim retorno As Object
       
		If (Not IDCodAliquota = Nothing) Then
			With cmd
				.Parameters.Add("@IDCodAliquota", SqlDbType.Int) 
				.Parameters("@IDCodAliquota").Value = IDCodAliquota
			End With
		End If 
		
		Try
			' When no row comes back, ExecuteScalar gives Nothing, so the method returns False;
			' any other value, DBNull or empty included, returns True.
			retorno = cmd.ExecuteScalar()
			
			If (Not retorno Is Nothing) Then
				Return True
			Else
				Return False
			End If    
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Function

	Private Function _consultarIdentificador (ByRef BDados As BancoDeDados) As Integer _
	Implements IMFDAliquotasDAL._consultarIdentificador
		
		Dim strSQL As String = MFDAliquotasDALSQL._ConsultarSQLSelectIdentificador()
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		
		Try
			' CInt turns a Nothing result, meaning no row, into 0. A DBNull result raises
			' InvalidCastException, which the generic catch rethrows.
			Return CInt(cmd.ExecuteScalar())
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Function

	Private Function _obterNoCheckSum (ByRef BDados As BancoDeDados, _
	ByRef IDCodAliquota As Integer) As Integer _
	Implements IMFDAliquotasDAL._obterNoCheckSum
		
		Dim strSQL As String = MFDAliquotasDALSQL. _
		_ObterNoCheckSumSQLSelect(IDCodAliquota)
		
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		
		If (Not IDCodAliquota = Nothing) Then
			With cmd
				.Parameters.Add("@IDCodAliquota", SqlDbType.Int) 
				.Parameters("@IDCodAliquota").Value = IDCodAliquota
			End With
		End If 
		
		Try
			' A DBNull scalar yields 0. Otherwise the statement runs a second time and that result
			' is converted, so a scalar of 1234 returns 1234.
			If (IsDBNull(cmd.ExecuteScalar)) Then
				Return 0
			Else
				Return CInt(cmd.ExecuteScalar())
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Function


	''' <summary>
	''' This overload binds no parameters, so the _excluirSQL text alone decides which rows are
	''' deleted.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados) _
	Implements IMFDAliquotasDAL._excluir
		
		Dim strSQL As String = MFDAliquotasDALSQL._excluirSQL
		Dim cmd As New SqlCommand(strSQL, BDados.Conexao)
		
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
		
	End Sub
	
	''' <summary>
	''' Each parameter also carries a source column name, which ties it to a DataRow column when the
	''' command is used with a data adapter. Here the values are set by hand in _incluir.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String = MFDAliquotasDALSQL._ConsultarSQLInsert()
		Dim cmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))
		
		With cmd
			' Aliquota is declared as VarChar with size 6, so a longer string is truncated to that
			' size when sent.
			.Parameters.Add("@Aliquota", SqlDbType.VarChar, 6, "Aliquota") 
			.Parameters.Add("@IDCodAliquota", SqlDbType.Int, 10, "IDCodAliquota") 
			.Parameters.Add("@Indice", SqlDbType.Int, 10, "Indice") 
			.Parameters.Add("@Tipo", SqlDbType.Int, 10, "Tipo") 
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado") 
		End With
		
		Return cmd
		
	End Function
       
	
	''' <summary>
	''' Declares the same parameters as _consultarComandoIncluir. A new column therefore needs
	''' adding to both factories and to both assignment blocks.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		
		Dim strSQL As String = MFDAliquotasDALSQL._ConsultarSQLUpdate()
		Dim cmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))
		
		With cmd
			.Parameters.Add("@Aliquota", SqlDbType.VarChar, 6, "Aliquota") 
			.Parameters.Add("@IDCodAliquota", SqlDbType.Int, 10, "IDCodAliquota") 
			.Parameters.Add("@Indice", SqlDbType.Int, 10, "Indice") 
			.Parameters.Add("@Tipo", SqlDbType.Int, 10, "Tipo") 
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado") 
		End With
		
		Return cmd
		
	End Function
       
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection , _
	ByRef IDCodAliquota As Integer) As DbCommand
		
		Dim strSQL As String = MFDAliquotasDALSQL._ConsultarSQLDelete()
		Dim cmd As New SqlCommand(strSQL, CType(conexao, SqlConnection))
		
		With cmd
			.Parameters.Add("@IDCodAliquota", SqlDbType.Int, 10, "IDCodAliquota") 
		End With
		
		Return cmd
		
	End Function
	
End Class
