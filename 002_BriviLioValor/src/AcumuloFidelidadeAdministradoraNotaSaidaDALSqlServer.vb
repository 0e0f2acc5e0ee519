' Reads and writes SQL Server rows identified by four key values
' (CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota), running every command on
' the connection held by BDados. Query methods take their SQL text from
' AcumuloFidelidadeAdministradoraNotaSaidaDALSQL and add a parameter only for each key that is not
' zero. Insert, update and delete get a command with four named parameters already declared by a
' builder helper, then fill in the values. Every SqlException is rethrown as ExecuteSqlException,
' built from the command and the error by MergeSqlEParametro, with the original kept as the inner
' exception.
#Region "Imports"

Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data.Common
Imports System.Data
Imports BriviLio.Valor.Comum

#End Region

Public Class AcumuloFidelidadeAdministradoraNotaSaidaDALSqlServer
	Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL

	Private Function _consultar(ByRef BDados As BancoDeDados,
	                            Optional CdAcumuloFidelidadeAdministradora As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional CdTipoNF As Byte = Nothing, Optional NoNota As Integer = Nothing) As DbDataReader Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._consultar

        Dim strSQL As String
        Dim CmdSQL As SqlCommand
        Dim DtrResultado As SqlDataReader

        strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
		CmdSQL = New SqlCommand(strSQL, BDados.Conexao)

        ' The comparison with Nothing is a comparison with 0, so a key of 0 is never sent as a
        ' parameter.
        If CdAcumuloFidelidadeAdministradora <> Nothing Then
            With CmdSQL
				.Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
				.Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With CmdSQL
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
        End If

        ' CdTipoNF is a Byte but is sent as SqlDbType.Int, so it arrives as an integer from 0 to
        ' 255.
        If CdTipoNF <> Nothing Then
            With CmdSQL
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End With
        End If

        If NoNota <> Nothing Then
            With CmdSQL
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End With
        End If

		Try
			' The reader is returned open and the caller must close it. While it is open, the
			' connection is busy for it, and other commands on that connection can fail until it
			' is closed.
			DtrResultado = CmdSQL.ExecuteReader

			Return DtrResultado

		Catch exc As SqlException
			' MergeSqlEParametro receives the command as well as the exception, so the wrapped
			' error can carry information from that command.
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

    End Function

	''' <summary>
	''' Works like _consultar but with keys that must be supplied, and takes its SQL from
	''' _obterSQLSelect. The ByRef keys are only read here. A key that is 0 still gets no parameter.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados,
	                        ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As DbDataReader Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._obter

        Dim strSQL As String
        Dim CmdSQL As SqlCommand
        Dim DtrResultado As SqlDataReader

        strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._obterSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
		CmdSQL = New SqlCommand(strSQL, BDados.Conexao)

        If CdAcumuloFidelidadeAdministradora <> Nothing Then
            With CmdSQL
				.Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
				.Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			End With
        End If

        If CdPessoaUsuaria <> Nothing Then
            With CmdSQL
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
        End If

        If CdTipoNF <> Nothing Then
            With CmdSQL
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End With
        End If

        If NoNota <> Nothing Then
            With CmdSQL
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End With
        End If

		Try
			DtrResultado = CmdSQL.ExecuteReader

			Return DtrResultado

		Catch exc As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

    End Function

	''' <summary>
	''' Fills the four parameters declared by _consultarComandoIncluir from the business object and
	''' runs the insert. No result is read back.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados,
	                     ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO) Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._incluir

        Dim CmdSQL As DbCommand

		CmdSQL = _consultarComandoIncluir(BDados.Conexao)

		With AcumuloFidelidadeAdministradoraNotaSaidaBO
			' A zero key is written as DBNull, so NoNota = 0 is stored as NULL, not 0. _alterar
			' follows the same rule.
			If .CdAcumuloFidelidadeAdministradora <> Nothing Then
				CmdSQL.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora
			Else
				CmdSQL.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> Nothing Then
				CmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				CmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoNF <> Nothing Then
				CmdSQL.Parameters("@Cd_TipoNF").Value = .CdTipoNF
			Else
				CmdSQL.Parameters("@Cd_TipoNF").Value = Convert.DBNull
			End If
			If .NoNota <> Nothing Then
				CmdSQL.Parameters("@No_Nota").Value = .NoNota
			Else
				CmdSQL.Parameters("@No_Nota").Value = Convert.DBNull
			End If
		End With

		Try
			CmdSQL.ExecuteNonQuery()

		Catch exc As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

    End Sub

	''' <summary>
	''' Same value mapping as _incluir, but runs the statement from _consultarSQLUpdate. The four
	''' parameter names must match those declared in _consultarComandoAtualizar, or the indexer
	''' lookup fails before anything runs.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados,
	                     ByRef AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO) Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._alterar

        Dim CmdSQL As DbCommand

		CmdSQL = _consultarComandoAtualizar(BDados.Conexao)

		With AcumuloFidelidadeAdministradoraNotaSaidaBO
			If .CdAcumuloFidelidadeAdministradora <> Nothing Then
				CmdSQL.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = .CdAcumuloFidelidadeAdministradora
			Else
				CmdSQL.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> Nothing Then
				CmdSQL.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				CmdSQL.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdTipoNF <> Nothing Then
				CmdSQL.Parameters("@Cd_TipoNF").Value = .CdTipoNF
			Else
				CmdSQL.Parameters("@Cd_TipoNF").Value = Convert.DBNull
			End If
			If .NoNota <> Nothing Then
				CmdSQL.Parameters("@No_Nota").Value = .NoNota
			Else
				CmdSQL.Parameters("@No_Nota").Value = Convert.DBNull
			End If
		End With

		Try
			CmdSQL.ExecuteNonQuery()

		Catch exc As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

    End Sub

	''' <summary>
	''' Unlike insert and update, each key is assigned as it is, so a key of 0 is sent as the value
	''' 0 and not as DBNull.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados,
	                     ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._excluir

        Dim CmdSQL As DbCommand

		CmdSQL = _consultarComandoExcluir(BDados.Conexao, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)

		CmdSQL.Parameters("@Cd_AcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
		CmdSQL.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		CmdSQL.Parameters("@Cd_TipoNF").Value = CdTipoNF
		CmdSQL.Parameters("@No_Nota").Value = NoNota

		Try
			CmdSQL.ExecuteNonQuery()

		Catch exc As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

    End Sub

	''' <summary>
	''' Reports whether the query from _existeSQLSelect returns a non-empty first column. Its
	''' parameters follow the same zero-means-absent rule as the other queries.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados,
	                         ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Boolean Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._existe

		Dim strSQL As String
		Dim CmdSQL As SqlCommand
		Dim strRetorno As String

		strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._existeSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
		CmdSQL = New SqlCommand(strSQL, BDados.Conexao)

		If CdAcumuloFidelidadeAdministradora <> Nothing Then
			With CmdSQL
				.Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
				.Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			End With
		End If

		If CdPessoaUsuaria <> Nothing Then
			With CmdSQL
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdTipoNF <> Nothing Then
			With CmdSQL
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End With
		End If

		If NoNota <> Nothing Then
			With CmdSQL
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End With
		End If

		Try
			' ExecuteScalar returns the first column of the first row, or Nothing when there are
			' no rows. The result is assigned to a String through late-bound conversion.
			strRetorno = CmdSQL.ExecuteScalar()

			' Visual Basic string comparison treats Nothing as equal to String.Empty. With no row,
			' the method therefore returns False. A row whose first column is 1 gives "1", which
			' returns True.
			If strRetorno <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch exc As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function

	''' <summary>
	''' Runs a query with no parameters and returns its single scalar value, implicitly converted to
	''' Integer.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._consultarIdentificador

		Dim strSQL As String
		Dim CmdSQL As SqlCommand

		strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLSelectIdentificador()
		CmdSQL = New SqlCommand(strSQL, BDados.Conexao)

		Try
			Return CmdSQL.ExecuteScalar()

		Catch exc As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function
	''' <summary>
	''' Returns the scalar from _obterNoCheckSumSQLSelect as an Integer, with 0 standing for both a
	''' NULL result and no row. With no row, ExecuteScalar gives Nothing; IsDBNull is then False,
	''' and the Nothing returned converts to 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
								  ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Integer Implements IAcumuloFidelidadeAdministradoraNotaSaidaDAL._obterNoCheckSum

		Dim strSQL As String
		Dim CmdSQL As SqlCommand

		strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._obterNoCheckSumSQLSelect(CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria, CdTipoNF, NoNota)
		CmdSQL = New SqlCommand(strSQL, BDados.Conexao)

		If CdAcumuloFidelidadeAdministradora <> Nothing Then
			With CmdSQL
				.Parameters.Add("@CdAcumuloFidelidadeAdministradora", SqlDbType.Int)
				.Parameters("@CdAcumuloFidelidadeAdministradora").Value = CdAcumuloFidelidadeAdministradora
			End With
		End If

		If CdPessoaUsuaria <> Nothing Then
			With CmdSQL
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdTipoNF <> Nothing Then
			With CmdSQL
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End With
		End If

		If NoNota <> Nothing Then
			With CmdSQL
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End With
		End If

		Try
			' A non-NULL result is taken from a second execution of the same command, so the query
			' runs twice. The two executions are separate reads.
			If IsDBNull(CmdSQL.ExecuteScalar()) Then
				Return 0
			Else
				Return CmdSQL.ExecuteScalar()
			End If
		Catch exc As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(CmdSQL, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function
	''' <summary>
	''' Declares the four insert parameters with size 10 and a source column name each. _incluir
	''' assigns their values directly by these names, so any rename must be made in both places.
	''' Cd_TipoNF is declared as Int to match the other queries.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim strSQL As String
		Dim CmdSQL As SqlCommand

		strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLInsert()
		CmdSQL = New SqlCommand(strSQL, conexao)

		CmdSQL.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
		CmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		CmdSQL.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
		CmdSQL.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

		Return CmdSQL
	End Function

	''' <summary>
	''' Declares the same four parameter names as the insert command for the statement from
	''' _consultarSQLUpdate. _alterar then fills them by name.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
        Dim strSQL As String
		Dim CmdSQL As SqlCommand

        strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLUpdate()
		CmdSQL = New SqlCommand(strSQL, conexao)

		CmdSQL.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
		CmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		CmdSQL.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
		CmdSQL.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

		Return CmdSQL
	End Function

	''' <summary>
	''' Builds the delete command from _consultarSQLDelete with the same four parameter names.
	''' Setting their values is left to _excluir, which assigns them right after this returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection,
	                                          ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As DbCommand
        Dim strSQL As String
		Dim CmdSQL As SqlCommand

        strSQL = AcumuloFidelidadeAdministradoraNotaSaidaDALSQL._consultarSQLDelete()
		CmdSQL = New SqlCommand(strSQL, conexao)

		CmdSQL.Parameters.Add("@Cd_AcumuloFidelidadeAdministradora", SqlDbType.Int, 10, "Cd_AcumuloFidelidadeAdministradora")
		CmdSQL.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		CmdSQL.Parameters.Add("@Cd_TipoNF", SqlDbType.Int, 10, "Cd_TipoNF")
		CmdSQL.Parameters.Add("@No_Nota", SqlDbType.Int, 10, "No_Nota")

		Return CmdSQL

    End Function


End Class
