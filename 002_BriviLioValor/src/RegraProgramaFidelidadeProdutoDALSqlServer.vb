' Implements SQL Server data access for product rules of a loyalty program. Each method takes the
' shared BancoDeDados connection, gets its SQL text from RegraProgramaFidelidadeProdutoDALSQL,
' binds typed parameters and runs the command. Queries bind a filter only when its argument is
' nonzero. Insert and update bind every column from a RegraProgramaFidelidadeProdutoBO onto
' commands prepared by the builders in the SQL region. Readers are handed back open, so the
' connection must already be open and stays busy until the caller closes the reader. Each
' SqlException raised while executing is rethrown as ExecuteSqlException.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' All members are Private and reachable only through the IRegraProgramaFidelidadeProdutoDAL
''' interface they implement, so callers must hold the object typed as that interface.
''' </summary>
Public Class RegraProgramaFidelidadeProdutoDALSqlServer
	Implements IRegraProgramaFidelidadeProdutoDAL

	''' <summary>
	''' Builds a filtered SELECT and returns its reader. The caller must read and close the reader,
	''' and close it before running another command on the same connection, unless that connection
	''' allows multiple active result sets.
	''' </summary>
	Private Function RegraProgramaFidelidadeProdutoDALSqlServer_consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdRegraProgramaFidelidade As Integer = 0, Optional ByVal NoEscopo As Integer = 0, Optional ByVal NoRegra As Integer = 0, Optional ByVal NoTipoReferenciaPontuacao As Integer = 0) As DbDataReader Implements IRegraProgramaFidelidadeProdutoDAL._consultar

		' The builder receives the same seven values that decide which parameters are added below,
		' so the SQL text and the parameter set are derived from one source and must agree on
		' which filters exist.
		Dim strSQLSelect As String = RegraProgramaFidelidadeProdutoDALSQL._consultarSQLSelect(CdGrupoProduto, CdPessoaUsuaria, CdProduto, CdRegraProgramaFidelidade, NoEscopo, NoRegra, NoTipoReferenciaPontuacao)
		Dim sqlcmd As New SqlCommand(strSQLSelect, BDados.Conexao)

		' Zero means "not supplied" for every filter here. For example, CdProduto = 0 with
		' CdGrupoProduto = 5 binds only @CdGrupoProduto = 5, so the query cannot filter on product
		' code 0.
		If CdGrupoProduto <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdGrupoProduto", SqlDbType.Int)
				.Parameters("@CdGrupoProduto").Value = CdGrupoProduto
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdProduto <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdProduto", SqlDbType.Int)
				.Parameters("@CdProduto").Value = CdProduto
			End With
		End If

		If CdRegraProgramaFidelidade <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
				.Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
			End With
		End If

		If NoEscopo <> 0 Then
			With sqlcmd
				.Parameters.Add("@NoEscopo", SqlDbType.Int)
				.Parameters("@NoEscopo").Value = NoEscopo
			End With
		End If

		If NoRegra <> 0 Then
			With sqlcmd
				.Parameters.Add("@NoRegra", SqlDbType.Int)
				.Parameters("@NoRegra").Value = NoRegra
			End With
		End If

		If NoTipoReferenciaPontuacao <> 0 Then
			With sqlcmd
				.Parameters.Add("@NoTipoReferenciaPontuacao", SqlDbType.Int)
				.Parameters("@NoTipoReferenciaPontuacao").Value = NoTipoReferenciaPontuacao
			End With
		End If

		' The command is not disposed here because the returned reader still depends on it and on
		' the open connection.
		Try
			Return sqlcmd.ExecuteReader()
		Catch ex As SqlException
			' The new exception's message comes from MergeSqlEParametro, built from the command
			' and the SQL error, and the original SqlException is kept as the inner exception for
			' diagnosis.
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


	''' <summary>
	''' Fetches one rule by its three key parts and returns an open reader. A zero key part adds no
	''' parameter, following the same convention as the filtered query.
	''' </summary>
	Private Function RegraProgramaFidelidadeProdutoDALSqlServer_obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) As DbDataReader Implements IRegraProgramaFidelidadeProdutoDAL._obter

		Dim strSQLSelect As String = RegraProgramaFidelidadeProdutoDALSQL._obterSQLSelect(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)
		Dim sqlcmd As New SqlCommand(strSQLSelect, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdRegraProgramaFidelidade <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
				.Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
			End With
		End If

		If NoRegra <> 0 Then
			With sqlcmd
				.Parameters.Add("@NoRegra", SqlDbType.Int)
				.Parameters("@NoRegra").Value = NoRegra
			End With
		End If

		Try
			Return sqlcmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Sub _incluirRegraProgramaFidelidadeProduto(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO) Implements IRegraProgramaFidelidadeProdutoDAL._incluir
		Dim cmd As DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With RegraProgramaFidelidadeProdutoBO
			' The code fields and NoRegra treat zero as absent and send NULL. For example, a BO
			' with CdProduto = 0 and CdGrupoProduto = 7 stores NULL in Cd_Produto.
			If .CdGrupoProduto <> 0 Then
				cmd.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
			Else
				cmd.Parameters("@Cd_GrupoProduto").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdProduto <> 0 Then
				cmd.Parameters("@Cd_Produto").Value = .CdProduto
			Else
				cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
			End If
			If .CdRegraProgramaFidelidade <> 0 Then
				cmd.Parameters("@Cd_RegraProgramaFidelidade").Value = .CdRegraProgramaFidelidade
			Else
				cmd.Parameters("@Cd_RegraProgramaFidelidade").Value = Convert.DBNull
			End If
			' IcSincronizado, NoEscopo, NoTipoReferenciaPontuacao and QtPontos become NULL only
			' when the BO holds DBNull; a zero in any of them is sent as zero.
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoEscopo) Then
				cmd.Parameters("@No_Escopo").Value = .NoEscopo
			Else
				cmd.Parameters("@No_Escopo").Value = Convert.DBNull
			End If
			If .NoRegra <> 0 Then
				cmd.Parameters("@No_Regra").Value = .NoRegra
			Else
				cmd.Parameters("@No_Regra").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoTipoReferenciaPontuacao) Then
				cmd.Parameters("@No_TipoReferenciaPontuacao").Value = .NoTipoReferenciaPontuacao
			Else
				cmd.Parameters("@No_TipoReferenciaPontuacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtPontos) Then
				cmd.Parameters("@Qt_Pontos").Value = .QtPontos
			Else
				cmd.Parameters("@Qt_Pontos").Value = Convert.DBNull
			End If

		End With

		Try
			' The return value of ExecuteNonQuery (rows affected) is discarded, so an insert that
			' affects no row is not reported to the caller.
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Updates a row using the same nine bindings and the same zero and DBNull rules as the insert.
	''' Which row gets matched is decided by the update text, whose key placeholders take these same
	''' values.
	''' </summary>
	Private Sub _alterarRegraProgramaFidelidadeProduto(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO) Implements IRegraProgramaFidelidadeProdutoDAL._alterar
		Dim cmd As DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With RegraProgramaFidelidadeProdutoBO
			If .CdGrupoProduto <> 0 Then
				cmd.Parameters("@Cd_GrupoProduto").Value = .CdGrupoProduto
			Else
				cmd.Parameters("@Cd_GrupoProduto").Value = Convert.DBNull
			End If
			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If
			If .CdProduto <> 0 Then
				cmd.Parameters("@Cd_Produto").Value = .CdProduto
			Else
				cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
			End If
			If .CdRegraProgramaFidelidade <> 0 Then
				cmd.Parameters("@Cd_RegraProgramaFidelidade").Value = .CdRegraProgramaFidelidade
			Else
				cmd.Parameters("@Cd_RegraProgramaFidelidade").Value = Convert.DBNull
			End If
			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoEscopo) Then
				cmd.Parameters("@No_Escopo").Value = .NoEscopo
			Else
				cmd.Parameters("@No_Escopo").Value = Convert.DBNull
			End If
			If .NoRegra <> 0 Then
				cmd.Parameters("@No_Regra").Value = .NoRegra
			Else
				cmd.Parameters("@No_Regra").Value = Convert.DBNull
			End If
			If Not IsDBNull(.NoTipoReferenciaPontuacao) Then
				cmd.Parameters("@No_TipoReferenciaPontuacao").Value = .NoTipoReferenciaPontuacao
			Else
				cmd.Parameters("@No_TipoReferenciaPontuacao").Value = Convert.DBNull
			End If
			If Not IsDBNull(.QtPontos) Then
				cmd.Parameters("@Qt_Pontos").Value = .QtPontos
			Else
				cmd.Parameters("@Qt_Pontos").Value = Convert.DBNull
			End If

		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Deletes by the three key parts. The command comes from _consultarComandoExcluir, which only
	''' declares the parameters; values are assigned here.
	''' </summary>
	Private Sub _excluirRegraProgramaFidelidadeProduto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) Implements IRegraProgramaFidelidadeProdutoDAL._excluir
		Dim cmd As DbCommand = _consultarComandoExcluir(BDados.Conexao, CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)

		With cmd
			' Unlike the queries, the keys are bound without a zero check, so a zero is sent as
			' the literal value 0 rather than omitted or turned into NULL.
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters("@Cd_RegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
			.Parameters("@No_Regra").Value = NoRegra
		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Reports whether a rule exists for the given key parts. Zero parts are left unbound,
	''' following the query convention.
	''' </summary>
	Private Function _existeRegraProgramaFidelidadeProduto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) As Boolean Implements IRegraProgramaFidelidadeProdutoDAL._existe

		Dim strSQLExiste As String = RegraProgramaFidelidadeProdutoDALSQL._existeSQLSelect(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)
		Dim sqlcmd As New SqlCommand(strSQLExiste, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdRegraProgramaFidelidade <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
				.Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
			End With
		End If

		If NoRegra <> 0 Then
			With sqlcmd
				.Parameters.Add("@NoRegra", SqlDbType.Int)
				.Parameters("@NoRegra").Value = NoRegra
			End With
		End If

		Try
			' The first column of the first row is converted to String. A non-empty value gives
			' True. When no row comes back, ExecuteScalar returns Nothing, and VB string
			' comparison treats Nothing as equal to String.Empty, so the result is False.
			Dim strResultado As String = sqlcmd.ExecuteScalar()
			If strResultado <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


	''' <summary>
	''' Existence check keyed by user, rule and scope (NoEscopo) instead of NoRegra. It uses a
	''' separate SQL builder but the same nonzero binding and the same string test for the result.
	''' </summary>
	Private Function _existeRegraProgramaFidelidadeProduto_(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoEscopo As Integer) As Boolean Implements IRegraProgramaFidelidadeProdutoDAL._existeRegraProgramaFidelidadeProduto

		Dim strSQLSelect As String = RegraProgramaFidelidadeProdutoDALSQL._existeRegraProgramaFidelidadeProdutoSQL(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoEscopo)
		Dim sqlcmd As New SqlCommand(strSQLSelect, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdRegraProgramaFidelidade <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
				.Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
			End With
		End If
		If NoEscopo <> 0 Then
			With sqlcmd
				.Parameters.Add("@NoEscopo", SqlDbType.Int)
				.Parameters("@NoEscopo").Value = NoEscopo
			End With
		End If

		Try
			Dim strResultado As String = sqlcmd.ExecuteScalar()
			If strResultado <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns an integer from a lookup scoped to one user and one rule. Its arguments are ByVal,
	''' unlike the ByRef keys elsewhere.
	''' </summary>
	Private Function _consultarIdentificadorRegraProgramaFidelidadeProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdRegraProgramaFidelidade As Integer) As Integer Implements IRegraProgramaFidelidadeProdutoDAL._consultarIdentificador

		Dim strSQLSelect As String = RegraProgramaFidelidadeProdutoDALSQL._consultarSQLSelectIdentificador(CdPessoaUsuaria, CdRegraProgramaFidelidade)
		Dim sqlcmd As New SqlCommand(strSQLSelect, BDados.Conexao)


		' Both parameters are bound unconditionally, so a zero is searched for as the value 0
		' rather than dropped as a filter.
		With sqlcmd
			.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
			.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
		End With
		With sqlcmd
			.Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
			.Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
		End With


		Try
			' CInt(Nothing) gives 0 in VB, so a query that returns no row yields 0. A DBNull value
			' in the first column fails in CInt and surfaces through the general catch.
			Return CInt(sqlcmd.ExecuteScalar)
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the checksum value for one rule and maps NULL to 0, so callers can compare it as a
	''' plain integer.
	''' </summary>
	Private Function _obterNoCheckSumRegraProgramaFidelidadeProduto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) As Integer Implements IRegraProgramaFidelidadeProdutoDAL._obterNoCheckSum
		Dim strSQLSelect As String = RegraProgramaFidelidadeProdutoDALSQL._obterNoCheckSumSQLSelect(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)
		Dim sqlcmd As New SqlCommand(strSQLSelect, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If CdRegraProgramaFidelidade <> 0 Then
			With sqlcmd
				.Parameters.Add("@CdRegraProgramaFidelidade", SqlDbType.Int)
				.Parameters("@CdRegraProgramaFidelidade").Value = CdRegraProgramaFidelidade
			End With
		End If
		If NoRegra <> 0 Then
			With sqlcmd
				.Parameters.Add("@NoRegra", SqlDbType.Int)
				.Parameters("@NoRegra").Value = NoRegra
			End With
		End If

		Try
			' The query runs once to test for DBNull and, if the value is not null, runs again to
			' convert it. For example, a stored value of 1234 returns 1234, NULL returns 0, and no
			' row (Nothing) also returns 0 through CInt.
			If IsDBNull(sqlcmd.ExecuteScalar) Then
				Return 0
			Else
				Return CInt(sqlcmd.ExecuteScalar)
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlcmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


#Region "SQL"

	''' <summary>
	''' Prepares the INSERT command with all nine parameters declared and no values, leaving the
	''' callers to fill every one before executing.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As DbCommand
		Dim strSQLInsert As String = RegraProgramaFidelidadeProdutoDALSQL._consultarSQLInsert
		Dim cmd As SqlCommand = New SqlCommand(strSQLInsert, conexao)

		' Each Add names a source column for DataAdapter-style mapping. The size argument is
		' ignored for fixed-length types such as Int and Bit.
		cmd.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		cmd.Parameters.Add("@Cd_RegraProgramaFidelidade", SqlDbType.Int, 10, "Cd_RegraProgramaFidelidade")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@No_Escopo", SqlDbType.Int, 10, "No_Escopo")
		cmd.Parameters.Add("@No_Regra", SqlDbType.Int, 10, "No_Regra")
		cmd.Parameters.Add("@No_TipoReferenciaPontuacao", SqlDbType.Int, 10, "No_TipoReferenciaPontuacao")
		cmd.Parameters.Add("@Qt_Pontos", SqlDbType.Decimal, 10, "Qt_Pontos")
		Return cmd
	End Function

	''' <summary>
	''' Declares the same nine parameters as the insert builder, so
	''' _alterarRegraProgramaFidelidadeProduto can fill them with identical code.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As DbCommand
		Dim strSQLUpdate As String = RegraProgramaFidelidadeProdutoDALSQL._consultarSQLUpdate
		Dim cmd As SqlCommand = New SqlCommand(strSQLUpdate, conexao)

		cmd.Parameters.Add("@Cd_GrupoProduto", SqlDbType.Int, 10, "Cd_GrupoProduto")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		cmd.Parameters.Add("@Cd_RegraProgramaFidelidade", SqlDbType.Int, 10, "Cd_RegraProgramaFidelidade")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@No_Escopo", SqlDbType.Int, 10, "No_Escopo")
		cmd.Parameters.Add("@No_Regra", SqlDbType.Int, 10, "No_Regra")
		cmd.Parameters.Add("@No_TipoReferenciaPontuacao", SqlDbType.Int, 10, "No_TipoReferenciaPontuacao")
		cmd.Parameters.Add("@Qt_Pontos", SqlDbType.Decimal, 10, "Qt_Pontos")
		Return cmd
	End Function

	''' <summary>
	''' Declares only the three key parameters of the DELETE text. The key arguments are accepted
	''' but not read here; the caller assigns the values afterwards.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) As DbCommand
		Dim _strSQLDelete As String = RegraProgramaFidelidadeProdutoDALSQL._consultarSQLDelete
		Dim cmd As SqlCommand = New SqlCommand(_strSQLDelete, conexao)

		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_RegraProgramaFidelidade", SqlDbType.Int, 10, "Cd_RegraProgramaFidelidade")
		cmd.Parameters.Add("@No_Regra", SqlDbType.Int, 10, "No_Regra")
		Return cmd
	End Function


#End Region


End Class
