' Reads and writes NFe/CTe link rows in SQL Server through SqlCommand objects bound to
' BDados.Conexao. The read methods get SQL text from NFeCTeDALSQL, built from the same filter
' values, and then attach a parameter only for each filter that is nonzero or non-blank. The write
' methods take a fixed statement from a private builder that declares every parameter up front,
' and then fill those parameters from the business object or key values. Every SqlException is
' rethrown as ExecuteSqlException, with a message built by ParaString.MergeSqlEParametro from the
' command and the exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conta
Imports BriviLio.Valor.Comum.AberturaTransacao

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.Comum.Exceptions

Public Class NFeCTeDALSqlServer
	Implements INFeCTeDAL

#Region " Métodos Gerados "

	''' <summary>
	''' Every argument defaults to zero or blank, which means "no filter", so a key whose real value
	''' is 0 cannot be selected here. The reader is returned open, so the caller must read and close
	''' it before issuing another command on the same connection, unless that connection allows
	''' multiple active result sets.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaEmitente As Integer = 0,Optional ByVal CdPessoaUsuaria As Integer = 0,Optional ByVal CdTipoCTe As Integer = 0,Optional ByVal DsChaveNFe As String = "",Optional ByVal NoCTe As Integer = 0,Optional ByVal VlNFe As Decimal = 0) As Common.DbDataReader Implements INFeCTeDAL._consultar
		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._consultarSQLSelect(CdPessoaEmitente,CdPessoaUsuaria,CdTipoCTe,DsChaveNFe,NoCTe,VlNFe)

		Dim Cmd As New SqlCommand(SQLCmd, BDados.Conexao)
		' A parameter is added only when its filter is set. The text from _consultarSQLSelect must
		' therefore reference a placeholder exactly when the matching value is nonzero, because
		' SQL Server rejects a statement that uses an undeclared variable.
		If CdPessoaEmitente <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
				.Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@CdTipoCTe", SqlDbType.Int)
				.Parameters("@CdTipoCTe").Value = CdTipoCTe
			End With
		End If
		' DsChaveNFe must not be Nothing, because Trim is called on it. A value made only of
		' spaces counts as no filter, while a non-blank value is sent untrimmed.
		If DsChaveNFe.Trim <> "" Then
			With Cmd
				.Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
				.Parameters("@DsChaveNFe").Value = DsChaveNFe
			End With
		End If
		If NoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@NoCTe", SqlDbType.Int)
				.Parameters("@NoCTe").Value = NoCTe
			End With
		End If
		If VlNFe <> 0 Then
			With Cmd
				.Parameters.Add("@VlNFe", SqlDbType.Decimal)
				.Parameters("@VlNFe").Value = VlNFe
			End With
		End If

		Try
			Return Cmd.ExecuteReader()
		Catch ex As SqlException
			' The original SqlException is kept as the inner exception, so callers can still
			' inspect its error details.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Uses the same filtering scheme as _consultar but has no value filter, and every argument is
	''' required. Passing 0 or a blank key still leaves that key's parameter off the command.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCTe As Integer,ByRef DsChaveNFe As String,ByRef NoCTe As Integer) As Common.DbDataReader Implements INFeCTeDAL._obter

		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._obterSQLSelect(CdPessoaEmitente,CdPessoaUsuaria,CdTipoCTe,DsChaveNFe,NoCTe)

		Dim Cmd As New SqlCommand(SQLCmd, BDados.Conexao)
		If CdPessoaEmitente <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
				.Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@CdTipoCTe", SqlDbType.Int)
				.Parameters("@CdTipoCTe").Value = CdTipoCTe
			End With
		End If
		If DsChaveNFe.Trim <> "" Then
			With Cmd
				.Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
				.Parameters("@DsChaveNFe").Value = DsChaveNFe
			End With
		End If
		If NoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@NoCTe", SqlDbType.Int)
				.Parameters("@NoCTe").Value = NoCTe
			End With
		End If

		Try
			Return Cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Inserts one row from NFeCTeBO using the command from _consultarComandoIncluir. That command
	''' already declares all seven parameters, so only their values are assigned here.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef NFeCTeBO As NFeCTeBO) Implements INFeCTeDAL._incluir
		Dim Cmd As Common.DbCommand
			With BDados
			Cmd = _consultarComandoIncluir(.Conexao)
		End With
		' Zero integers are written as NULL, so this method can never store 0 in these columns.
		With NFeCTeBO
			If .CdPessoaEmitente <> 0 Then
				cmd.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
			Else
				cmd.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoCTe <> 0 Then
				cmd.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
			Else
				cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
			End If
			' VB string comparison treats Nothing as equal to String.Empty, so both a Nothing key
			' and an empty key are written as NULL.
			If .DsChaveNFe <> String.Empty Then
				cmd.Parameters("@Ds_ChaveNFe").Value = .DsChaveNFe
			Else
				cmd.Parameters("@Ds_ChaveNFe").Value = Convert.DBNull
			End If
			' Only a property holding DBNull.Value becomes NULL here. Unlike the integer fields, a
			' False or zero value is written as it is.
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NoCTe <> 0 Then
				cmd.Parameters("@No_CTe").Value = .NoCTe
			Else
				cmd.Parameters("@No_CTe").Value = Convert.DBNull
			End If
			' The same rule applies: a VlNFe of 0 is stored as 0, not as NULL.
			If Not IsDBNull(.VlNFe) Then
				cmd.Parameters("@Vl_NFe").Value = .VlNFe
			Else
				cmd.Parameters("@Vl_NFe").Value = Convert.DBNull
			End If
		End With
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Mirrors _incluir value for value and differs only in using the statement from
	''' _consultarSQLUpdate, so a change to the NULL mapping belongs in both methods.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef NFeCTeBO As NFeCTeBO) Implements INFeCTeDAL._alterar
		Dim Cmd As Common.DbCommand
			With BDados
			Cmd = _consultarComandoAtualizar(.Conexao)
		End With
		With NFeCTeBO
			If .CdPessoaEmitente <> 0 Then
				cmd.Parameters("@Cd_PessoaEmitente").Value = .CdPessoaEmitente
			Else
				cmd.Parameters("@Cd_PessoaEmitente").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoCTe <> 0 Then
				cmd.Parameters("@Cd_TipoCTe").Value = .CdTipoCTe
			Else
				cmd.Parameters("@Cd_TipoCTe").Value = Convert.DBNull
			End If
			If .DsChaveNFe <> String.Empty Then
				cmd.Parameters("@Ds_ChaveNFe").Value = .DsChaveNFe
			Else
				cmd.Parameters("@Ds_ChaveNFe").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If .NoCTe <> 0 Then
				cmd.Parameters("@No_CTe").Value = .NoCTe
			Else
				cmd.Parameters("@No_CTe").Value = Convert.DBNull
			End If
			If Not IsDBNull(.VlNFe) Then
				cmd.Parameters("@Vl_NFe").Value = .VlNFe
			Else
				cmd.Parameters("@Vl_NFe").Value = Convert.DBNull
			End If
		End With
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Deletes by the five key values. Unlike the query methods, every key is sent as given, so a
	''' zero or blank key is compared as that value instead of being skipped.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCTe As Integer,ByRef DsChaveNFe As String,ByRef NoCTe As Integer) Implements INFeCTeDAL._excluir
		Dim Cmd As Common.DbCommand
		 With BDados
			Cmd = _consultarComandoExcluir(.Conexao, CdPessoaEmitente,CdPessoaUsuaria,CdTipoCTe,DsChaveNFe,NoCTe)
		 End With
		 With Cmd
			.Parameters("@Cd_PessoaEmitente").Value = CdPessoaEmitente
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters("@Cd_TipoCTe").Value = CdTipoCTe
			.Parameters("@Ds_ChaveNFe").Value = DsChaveNFe
			.Parameters("@No_CTe").Value = NoCTe
		End With
		 Try
			Cmd.ExecuteNonQuery()
		 Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		 Catch ex As Exception
			Throw ex
		 End Try
	End Sub
	''' <summary>
	''' Returns True when the first column of the first row, read as a string, is non-empty. When no
	''' row matches, ExecuteScalar returns Nothing, which VB compares as empty, so the result is
	''' False.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCTe As Integer,ByRef DsChaveNFe As String,ByRef NoCTe As Integer) As Boolean Implements INFeCTeDAL._existe
		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._existeSQLSelect(CdPessoaEmitente,CdPessoaUsuaria,CdTipoCTe,DsChaveNFe,NoCTe)
		Dim Cmd As New SqlCommand(SQLCmd, BDados.Conexao)
		If CdPessoaEmitente <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
				.Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@CdTipoCTe", SqlDbType.Int)
				.Parameters("@CdTipoCTe").Value = CdTipoCTe
			End With
		End If
		If DsChaveNFe.Trim <> "" Then
			With Cmd
				.Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
				.Parameters("@DsChaveNFe").Value = DsChaveNFe
			End With
		End If
		If NoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@NoCTe", SqlDbType.Int)
				.Parameters("@NoCTe").Value = NoCTe
			End With
		End If
		Try
			Dim Resultado As String
			Resultado = Cmd.ExecuteScalar()
			If Resultado <> String.Empty Then
				Return True
			End If
			Return False
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Runs a parameterless select and converts its scalar to Integer by implicit conversion. What
	''' the number means depends on the text from _consultarSQLSelectIdentificador.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements INFeCTeDAL._consultarIdentificador
		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._consultarSQLSelectIdentificador()
		Dim Cmd As New SqlCommand(SQLCmd, BDados.Conexao)
		Try
			Return Cmd.ExecuteScalar()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Returns the scalar from _obterNoCheckSumSQLSelect as an Integer, or 0 when the database
	''' returns NULL. It uses the same skip-when-zero filter parameters as _existe.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaEmitente As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCTe As Integer,ByRef DsChaveNFe As String,ByRef NoCTe As Integer) As Integer Implements INFeCTeDAL._obterNoCheckSum
		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._obterNoCheckSumSQLSelect(CdPessoaEmitente,CdPessoaUsuaria,CdTipoCTe,DsChaveNFe,NoCTe)
		Dim Cmd As New SqlCommand(SQLCmd, BDados.Conexao)
		If CdPessoaEmitente <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaEmitente", SqlDbType.Int)
				.Parameters("@CdPessoaEmitente").Value = CdPessoaEmitente
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With Cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdTipoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@CdTipoCTe", SqlDbType.Int)
				.Parameters("@CdTipoCTe").Value = CdTipoCTe
			End With
		End If
		If DsChaveNFe.Trim <> "" Then
			With Cmd
				.Parameters.Add("@DsChaveNFe", SqlDbType.VarChar)
				.Parameters("@DsChaveNFe").Value = DsChaveNFe
			End With
		End If
		If NoCTe <> 0 Then
			With Cmd
				.Parameters.Add("@NoCTe", SqlDbType.Int)
				.Parameters("@NoCTe").Value = NoCTe
			End With
		End If
		Try
			' The query runs twice, once to test for NULL and once to fetch the value, so this
			' costs two round trips and both runs must see the same data. When no row matches,
			' ExecuteScalar gives Nothing rather than DBNull, so the test passes and Nothing
			' converts to 0 on return.
			If Not IsDBNull(Cmd.ExecuteScalar()) Then
				Return Cmd.ExecuteScalar()
			Else
				Return 0
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(Cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


	''' <summary>
	''' Builds the insert command with each column parameter declared up front, together with its
	''' source column name, so _incluir can address the parameters by name. The caller assigns every
	''' value before executing.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._consultarSQLInsert
		Dim Cmd As New SqlCommand(SQLCmd, conexao)
		With Cmd
			.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
			.Parameters.Add("@Ds_ChaveNFe", SqlDbType.VarChar, 44, "Ds_ChaveNFe")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
			.Parameters.Add("@Vl_NFe", SqlDbType.Decimal, 15, "Vl_NFe")
			Return Cmd
		End With
	End Function
	''' <summary>
	''' Declares the same seven parameters as _consultarComandoIncluir but uses the update text.
	''' This list must stay in step with the names that _alterar assigns.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As System.Data.Common.DbCommand
		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._consultarSQLUpdate
		Dim Cmd As New SqlCommand(SQLCmd, conexao)
		With Cmd
			.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
			.Parameters.Add("@Ds_ChaveNFe", SqlDbType.VarChar, 44, "Ds_ChaveNFe")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
			.Parameters.Add("@Vl_NFe", SqlDbType.Decimal, 15, "Vl_NFe")
			Return Cmd
		End With
	End Function
	''' <summary>
	''' Declares only the five key parameters, without Ic_Sincronizado or Vl_NFe. _excluir fills in
	''' their values after this method returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdPessoaEmitente As Integer,ByRef CdPessoaUsuaria As Integer,ByRef CdTipoCTe As Integer,ByRef DsChaveNFe As String,ByRef NoCTe As Integer) As System.Data.Common.DbCommand
		Dim SQLCmd As String
		SQLCmd = NFeCTeDALSQL._consultarSQLDelete
		Dim Cmd As New SqlCommand(SQLCmd, conexao)
		With Cmd
			.Parameters.Add("@Cd_PessoaEmitente", SqlDbType.Int, 10, "Cd_PessoaEmitente")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Cd_TipoCTe", SqlDbType.Int, 10, "Cd_TipoCTe")
			.Parameters.Add("@Ds_ChaveNFe", SqlDbType.VarChar, 44, "Ds_ChaveNFe")
			.Parameters.Add("@No_CTe", SqlDbType.Int, 10, "No_CTe")
			Return Cmd
		End With
	End Function

#End Region

End Class
