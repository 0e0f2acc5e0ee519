' Reads and writes SQL Server rows keyed by four values (CdAdministradoraCartao, CdBandeiraCartao,
' CdPessoaUsuaria and DtMovimento) through ADO.NET on the connection held in BancoDeDados. The
' read methods get their SQL text from MovimentoDiarioRecebivelCartaoDALSQL, passing it the key
' values, and then bind one parameter for each key that is non-zero or not the default Date.
' Insert, update and delete instead take a command with a fixed parameter set from the private
' builders at the end, fill it from a MovimentoDiarioRecebivelCartaoBO or from the keys, and run
' it. Every execution uses BDados.Conexao, which has to be open beforehand, and rethrows a
' SqlException as ExecuteSqlException built from the failing command.
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlParameter
Imports System.Data.SqlClient.SqlParameterCollection
Imports BriviLio.Valor.Comum.Conversor.ParaString

''' <summary>
''' Implementação de MovimentoDiarioRecebivelCartaoDALSqlServer
''' </summary>
Public Class MovimentoDiarioRecebivelCartaoDALSqlServer
	Implements IMovimentoDiarioRecebivelCartaoDAL
#Region "Membros de IMovimentoDiarioRecebivelCartaoDAL"

	''' <summary>
	''' Returns an open reader over the rows that match whichever keys are given; each key left at
	''' its default (0, or Nothing for the date) adds no parameter, so it acts as "no filter" as far
	''' as this code is concerned. The caller owns the reader and must close it, because it keeps
	''' the connection busy until closed.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartao As Integer = 0, Optional ByVal CdBandeiraCartao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtMovimento As Date = Nothing) As System.Data.Common.DbDataReader Implements IMovimentoDiarioRecebivelCartaoDAL._consultar
		' The SQL builder gets the same four values used to decide which parameters are added
		' below, so the placeholders in the returned text have to match those parameters exactly;
		' a placeholder with no bound parameter makes SQL Server fail the query.
		Dim strSQL As String = MovimentoDiarioRecebivelCartaoDALSQL._consultarSQLSelect(CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
		Dim sqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))
		' Zero is the "absent" marker for the integer keys, which means a real key value of 0 can
		' never be used as a filter here.
		If (CdAdministradoraCartao <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
			End With
		End If
		If (CdBandeiraCartao <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
				.Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
			End With
		End If
		If (CdPessoaUsuaria <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		' Nothing for a Date is Date.MinValue (1 Jan 0001 00:00), so a caller that omits
		' DtMovimento gets no @DtMovimento parameter; DateTime is used as the SQL type, which
		' cannot hold dates before 1753, and MinValue is never sent.
		If (DtMovimento <> Nothing) Then
			With sqlCommand
				.Parameters.Add("@DtMovimento", SqlDbType.DateTime)
				.Parameters("@DtMovimento").Value = DtMovimento
			End With
		End If
		Try
			' ExecuteReader is called without CommandBehavior.CloseConnection, so closing the
			' reader leaves BDados.Conexao open for the next call.
			Return sqlCommand.ExecuteReader
		Catch ex As System.Data.SqlClient.SqlException
			' The original SqlException becomes the inner exception, and MergeSqlEParametro
			' receives the command so the new exception can be built from the failing statement
			' and its parameters.
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Binds parameters in the same way as _consultar but takes all four keys as required
	''' arguments, using a separate SQL text from _obterSQLSelect; a zero key or a Nothing date
	''' still adds no parameter, so callers get a partial filter rather than an error. The ByRef
	''' arguments are read but never reassigned here.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As System.Data.Common.DbDataReader Implements IMovimentoDiarioRecebivelCartaoDAL._obter
		Dim strSQL As String = MovimentoDiarioRecebivelCartaoDALSQL._obterSQLSelect(CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
		Dim sqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))
		If (CdAdministradoraCartao <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
			End With
		End If
		If (CdBandeiraCartao <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
				.Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
			End With
		End If
		If (CdPessoaUsuaria <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If (DtMovimento <> Nothing) Then
			With sqlCommand
				.Parameters.Add("@DtMovimento", SqlDbType.DateTime)
				.Parameters("@DtMovimento").Value = DtMovimento
			End With
		End If
		Try
			' The returned reader is open on the shared connection; the caller reads and then
			' closes it.
			Return sqlCommand.ExecuteReader
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Inserts one row from the business object. The command is created with all eighteen
	''' parameters by _consultarComandoIncluir; this method only assigns their values, turning
	''' "empty" keys into DBNull, and then runs the statement.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO) Implements IMovimentoDiarioRecebivelCartaoDAL._incluir
		Dim conexao As System.Data.Common.DbConnection = BDados.Conexao
		Dim sqlCommand As System.Data.Common.DbCommand = _consultarComandoIncluir(conexao)
		' The builder receives the connection ByRef, and writing the variable back keeps BDados
		' pointing at whatever connection the builder leaves there; the builders shown here do not
		' replace it, so in practice the same connection is assigned again.
		BDados.Conexao = conexao
		With sqlCommand
			With MovimentoDiarioRecebivelCartaoBO
				' A key of 0 is stored as SQL NULL rather than 0; for example a BO with
				' CdBandeiraCartao = 0 inserts NULL into that column.
				If (.CdAdministradoraCartao <> 0) Then
					sqlCommand.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
				Else
					sqlCommand.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
				End If
				If (.CdBandeiraCartao <> 0) Then
					sqlCommand.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
				Else
					sqlCommand.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
				End If
				If (.CdPessoaUsuaria <> 0) Then
					sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If
				' As with the integer keys, a DtMovimento equal to Date.MinValue is written as
				' NULL instead of a date.
				If (.DtMovimento <> Nothing) Then
					sqlCommand.Parameters("@Dt_Movimento").Value = .DtMovimento
				Else
					sqlCommand.Parameters("@Dt_Movimento").Value = Convert.DBNull
				End If
				' The remaining flag and value fields are not compared with zero: 0 or False is
				' sent as given, and only a property that actually holds DBNull.Value is sent as
				' NULL.
				If Not IsDBNull(.IcAtualizar) Then
					sqlCommand.Parameters("@Ic_Atualizar").Value = .IcAtualizar
				Else
					sqlCommand.Parameters("@Ic_Atualizar").Value = Convert.DBNull
				End If
				If Not IsDBNull(.IcSincronizado) Then
					sqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					sqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlAjusteRecebimento) Then
					sqlCommand.Parameters("@Vl_AjusteRecebimento").Value = .VlAjusteRecebimento
				Else
					sqlCommand.Parameters("@Vl_AjusteRecebimento").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlAjusteVenda) Then
					sqlCommand.Parameters("@Vl_AjusteVenda").Value = .VlAjusteVenda
				Else
					sqlCommand.Parameters("@Vl_AjusteVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlDescontoRecebimento) Then
					sqlCommand.Parameters("@Vl_DescontoRecebimento").Value = .VlDescontoRecebimento
				Else
					sqlCommand.Parameters("@Vl_DescontoRecebimento").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlDescontoVenda) Then
					sqlCommand.Parameters("@Vl_DescontoVenda").Value = .VlDescontoVenda
				Else
					sqlCommand.Parameters("@Vl_DescontoVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlJurosAntecipacaoRecebimento) Then
					sqlCommand.Parameters("@Vl_JurosAntecipacaoRecebimento").Value = .VlJurosAntecipacaoRecebimento
				Else
					sqlCommand.Parameters("@Vl_JurosAntecipacaoRecebimento").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlJurosAntecipacaoVenda) Then
					sqlCommand.Parameters("@Vl_JurosAntecipacaoVenda").Value = .VlJurosAntecipacaoVenda
				Else
					sqlCommand.Parameters("@Vl_JurosAntecipacaoVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlRecebidoSemVenda) Then
					sqlCommand.Parameters("@Vl_RecebidoSemVenda").Value = .VlRecebidoSemVenda
				Else
					sqlCommand.Parameters("@Vl_RecebidoSemVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlSaldoFinal) Then
					sqlCommand.Parameters("@Vl_SaldoFinal").Value = .VlSaldoFinal
				Else
					sqlCommand.Parameters("@Vl_SaldoFinal").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlSaldoInicial) Then
					sqlCommand.Parameters("@Vl_SaldoInicial").Value = .VlSaldoInicial
				Else
					sqlCommand.Parameters("@Vl_SaldoInicial").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlTotalRecebidoAntecipado) Then
					sqlCommand.Parameters("@Vl_TotalRecebidoAntecipado").Value = .VlTotalRecebidoAntecipado
				Else
					sqlCommand.Parameters("@Vl_TotalRecebidoAntecipado").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlTotalRecebidoNaData) Then
					sqlCommand.Parameters("@Vl_TotalRecebidoNaData").Value = .VlTotalRecebidoNaData
				Else
					sqlCommand.Parameters("@Vl_TotalRecebidoNaData").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlVenda) Then
					sqlCommand.Parameters("@Vl_Venda").Value = .VlVenda
				Else
					sqlCommand.Parameters("@Vl_Venda").Value = Convert.DBNull
				End If
			End With
			Try
				' The affected-row count returned by ExecuteNonQuery is discarded, so the caller
				' is not told how many rows were inserted.
				.ExecuteNonQuery()
			Catch ex As System.Data.SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Applies the same value mapping as _incluir to the command from _consultarComandoAtualizar,
	''' so 0 keys, a MinValue date and DBNull fields all become SQL NULL; which columns locate the
	''' row to update depends on the SQL text, and the same parameter names are used for key and
	''' data columns alike.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO) Implements IMovimentoDiarioRecebivelCartaoDAL._alterar
		Dim conexao As System.Data.Common.DbConnection = BDados.Conexao
		Dim sqlCommand As System.Data.Common.DbCommand = _consultarComandoAtualizar(conexao)
		' Writes back the ByRef connection variable, as in _incluir, so BDados and the command
		' share the same connection object.
		BDados.Conexao = conexao
		With sqlCommand
			With MovimentoDiarioRecebivelCartaoBO
				If (.CdAdministradoraCartao <> 0) Then
					sqlCommand.Parameters("@Cd_AdministradoraCartao").Value = .CdAdministradoraCartao
				Else
					sqlCommand.Parameters("@Cd_AdministradoraCartao").Value = Convert.DBNull
				End If
				If (.CdBandeiraCartao <> 0) Then
					sqlCommand.Parameters("@Cd_BandeiraCartao").Value = .CdBandeiraCartao
				Else
					sqlCommand.Parameters("@Cd_BandeiraCartao").Value = Convert.DBNull
				End If
				If (.CdPessoaUsuaria <> 0) Then
					sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					sqlCommand.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If
				If (.DtMovimento <> Nothing) Then
					sqlCommand.Parameters("@Dt_Movimento").Value = .DtMovimento
				Else
					sqlCommand.Parameters("@Dt_Movimento").Value = Convert.DBNull
				End If
				If Not IsDBNull(.IcAtualizar) Then
					sqlCommand.Parameters("@Ic_Atualizar").Value = .IcAtualizar
				Else
					sqlCommand.Parameters("@Ic_Atualizar").Value = Convert.DBNull
				End If
				If Not IsDBNull(.IcSincronizado) Then
					sqlCommand.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					sqlCommand.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlAjusteRecebimento) Then
					sqlCommand.Parameters("@Vl_AjusteRecebimento").Value = .VlAjusteRecebimento
				Else
					sqlCommand.Parameters("@Vl_AjusteRecebimento").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlAjusteVenda) Then
					sqlCommand.Parameters("@Vl_AjusteVenda").Value = .VlAjusteVenda
				Else
					sqlCommand.Parameters("@Vl_AjusteVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlDescontoRecebimento) Then
					sqlCommand.Parameters("@Vl_DescontoRecebimento").Value = .VlDescontoRecebimento
				Else
					sqlCommand.Parameters("@Vl_DescontoRecebimento").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlDescontoVenda) Then
					sqlCommand.Parameters("@Vl_DescontoVenda").Value = .VlDescontoVenda
				Else
					sqlCommand.Parameters("@Vl_DescontoVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlJurosAntecipacaoRecebimento) Then
					sqlCommand.Parameters("@Vl_JurosAntecipacaoRecebimento").Value = .VlJurosAntecipacaoRecebimento
				Else
					sqlCommand.Parameters("@Vl_JurosAntecipacaoRecebimento").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlJurosAntecipacaoVenda) Then
					sqlCommand.Parameters("@Vl_JurosAntecipacaoVenda").Value = .VlJurosAntecipacaoVenda
				Else
					sqlCommand.Parameters("@Vl_JurosAntecipacaoVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlRecebidoSemVenda) Then
					sqlCommand.Parameters("@Vl_RecebidoSemVenda").Value = .VlRecebidoSemVenda
				Else
					sqlCommand.Parameters("@Vl_RecebidoSemVenda").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlSaldoFinal) Then
					sqlCommand.Parameters("@Vl_SaldoFinal").Value = .VlSaldoFinal
				Else
					sqlCommand.Parameters("@Vl_SaldoFinal").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlSaldoInicial) Then
					sqlCommand.Parameters("@Vl_SaldoInicial").Value = .VlSaldoInicial
				Else
					sqlCommand.Parameters("@Vl_SaldoInicial").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlTotalRecebidoAntecipado) Then
					sqlCommand.Parameters("@Vl_TotalRecebidoAntecipado").Value = .VlTotalRecebidoAntecipado
				Else
					sqlCommand.Parameters("@Vl_TotalRecebidoAntecipado").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlTotalRecebidoNaData) Then
					sqlCommand.Parameters("@Vl_TotalRecebidoNaData").Value = .VlTotalRecebidoNaData
				Else
					sqlCommand.Parameters("@Vl_TotalRecebidoNaData").Value = Convert.DBNull
				End If
				If Not IsDBNull(.VlVenda) Then
					sqlCommand.Parameters("@Vl_Venda").Value = .VlVenda
				Else
					sqlCommand.Parameters("@Vl_Venda").Value = Convert.DBNull
				End If
			End With
			Try
				' If no row matches the keys, the update changes nothing and no error is raised,
				' because the row count is ignored.
				.ExecuteNonQuery()
			Catch ex As System.Data.SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Deletes by the four keys. Unlike insert and update, every key is bound exactly as passed, so
	''' 0 and Date.MinValue are sent as literal values and never turned into NULL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) Implements IMovimentoDiarioRecebivelCartaoDAL._excluir
		Dim conexao As System.Data.Common.DbConnection = BDados.Conexao
		' The four keys are handed to the builder as well, but the parameter values that are used
		' are assigned just below.
		Dim sqlCommand As System.Data.Common.DbCommand = _consultarComandoExcluir(conexao, CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
		BDados.Conexao = conexao
		With sqlCommand
			' The parameters already exist, created by _consultarComandoExcluir, so indexing them
			' by name only sets Value; a name missing from the builder would throw here before any
			' SQL runs.
			.Parameters("@Cd_AdministradoraCartao").Value = CdAdministradoraCartao
			.Parameters("@Cd_BandeiraCartao").Value = CdBandeiraCartao
			.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			.Parameters("@Dt_Movimento").Value = DtMovimento
			Try
				' When no row has the given keys, the delete simply affects nothing and this
				' method still returns normally.
				.ExecuteNonQuery()
			Catch ex As System.Data.SqlClient.SqlException
				Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
			Catch ex As Exception
				Throw ex
			End Try
		End With
	End Sub

	''' <summary>
	''' Reports whether a row matches the given keys, binding parameters with the same
	''' skip-on-default rule as _consultar, so leaving a key at its default widens the check to any
	''' value of that key.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As Boolean Implements IMovimentoDiarioRecebivelCartaoDAL._existe
		Dim SQL As String = MovimentoDiarioRecebivelCartaoDALSQL._existeSQLSelect(CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
		Dim seleciona As New System.Data.SqlClient.SqlCommand(SQL, CType(BDados.Conexao, SqlClient.SqlConnection))
		If (CdAdministradoraCartao <> 0) Then
			With seleciona
				.Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
			End With
		End If
		If (CdBandeiraCartao <> 0) Then
			With seleciona
				.Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
				.Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
			End With
		End If
		If (CdPessoaUsuaria <> 0) Then
			With seleciona
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If (DtMovimento <> Nothing) Then
			With seleciona
				.Parameters.Add("@DtMovimento", SqlDbType.DateTime)
				.Parameters("@DtMovimento").Value = DtMovimento
			End With
		End If
		Dim strRecordCount As String
		Try
			' The first column of the first row is cast to String. With no rows ExecuteScalar
			' returns Nothing, and VB string comparison treats Nothing as equal to String.Empty,
			' so the method returns False; any value that converts to a non-empty string gives
			' True.
			strRecordCount = CType(seleciona.ExecuteScalar(), String)
			If strRecordCount <> String.Empty Then
				Return True
			Else
				Return False
			End If
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(seleciona, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Runs the parameterless identifier query and returns its single scalar result as an Integer;
	''' the SQL text alone decides what that number is.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IMovimentoDiarioRecebivelCartaoDAL._consultarIdentificador
		Dim strSQL As String = MovimentoDiarioRecebivelCartaoDALSQL._consultarSQLSelectIdentificador()
		Dim sqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))
		Try
			' CType converts the first column of the first row; a result of Nothing (no rows)
			' converts to 0 under VB rules.
			Return CType(sqlCommand.ExecuteScalar, Integer)
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns an integer from _obterNoCheckSumSQLSelect for the row matching the keys, binding
	''' parameters with the same skip-on-default rule used throughout; a NULL result comes back as
	''' 0.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As Integer Implements IMovimentoDiarioRecebivelCartaoDAL._obterNoCheckSum
		Dim strSQL As String = MovimentoDiarioRecebivelCartaoDALSQL._obterNoCheckSumSQLSelect(CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria, DtMovimento)
		Dim sqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(BDados.Conexao, SqlClient.SqlConnection))
		If (CdAdministradoraCartao <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdAdministradoraCartao", SqlDbType.Int)
				.Parameters("@CdAdministradoraCartao").Value = CdAdministradoraCartao
			End With
		End If
		If (CdBandeiraCartao <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdBandeiraCartao", SqlDbType.Int)
				.Parameters("@CdBandeiraCartao").Value = CdBandeiraCartao
			End With
		End If
		If (CdPessoaUsuaria <> 0) Then
			With sqlCommand
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If (DtMovimento <> Nothing) Then
			With sqlCommand
				.Parameters.Add("@DtMovimento", SqlDbType.DateTime)
				.Parameters("@DtMovimento").Value = DtMovimento
			End With
		End If
		Try
			' The first execution only tests whether the scalar is DBNull, so that a NULL result
			' returns 0 instead of failing the Integer cast.
			If IsDBNull(sqlCommand.ExecuteScalar()) Then
				Return 0
			End If
			' The query runs a second time to get the value that is converted, so the result
			' reflects the data at the moment of this second call.
			Return CType(sqlCommand.ExecuteScalar, Integer)
		Catch ex As System.Data.SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(sqlCommand, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

#End Region

#Region "Métodos Privados"

	''' <summary>
	''' Creates the insert command with one named parameter per column and no values set yet;
	''' _incluir relies on every one of these names being present, because it assigns all of them by
	''' index.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim strSQL As String = MovimentoDiarioRecebivelCartaoDALSQL._consultarSQLInsert()
		Dim sqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))
		With sqlCommand
			' Each parameter also records its source column, which matters only when the command
			' is used through a data adapter; _incluir and _alterar set Value directly instead.
			' For fixed-size types such as Int, Bit and DateTime, SqlClient ignores the size
			' argument.
			.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
			.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
			' The flag fields map to SqlDbType.Bit, so values such as True/False or 1/0 are
			' accepted, while DBNull is written as NULL.
			.Parameters.Add("@Ic_Atualizar", SqlDbType.Bit, 6, "Ic_Atualizar")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			' Decimal parameters are created without Precision or Scale, so SqlClient infers both
			' from each value it is given.
			.Parameters.Add("@Vl_AjusteRecebimento", SqlDbType.Decimal, 15, "Vl_AjusteRecebimento")
			.Parameters.Add("@Vl_AjusteVenda", SqlDbType.Decimal, 15, "Vl_AjusteVenda")
			.Parameters.Add("@Vl_DescontoRecebimento", SqlDbType.Decimal, 15, "Vl_DescontoRecebimento")
			.Parameters.Add("@Vl_DescontoVenda", SqlDbType.Decimal, 15, "Vl_DescontoVenda")
			.Parameters.Add("@Vl_JurosAntecipacaoRecebimento", SqlDbType.Decimal, 15, "Vl_JurosAntecipacaoRecebimento")
			.Parameters.Add("@Vl_JurosAntecipacaoVenda", SqlDbType.Decimal, 15, "Vl_JurosAntecipacaoVenda")
			.Parameters.Add("@Vl_RecebidoSemVenda", SqlDbType.Decimal, 15, "Vl_RecebidoSemVenda")
			.Parameters.Add("@Vl_SaldoFinal", SqlDbType.Decimal, 15, "Vl_SaldoFinal")
			.Parameters.Add("@Vl_SaldoInicial", SqlDbType.Decimal, 15, "Vl_SaldoInicial")
			.Parameters.Add("@Vl_TotalRecebidoAntecipado", SqlDbType.Decimal, 15, "Vl_TotalRecebidoAntecipado")
			.Parameters.Add("@Vl_TotalRecebidoNaData", SqlDbType.Decimal, 15, "Vl_TotalRecebidoNaData")
			.Parameters.Add("@Vl_Venda", SqlDbType.Decimal, 15, "Vl_Venda")
		End With
		Return sqlCommand

	End Function

	''' <summary>
	''' Builds the update command with the same parameter names and types as the insert builder, so
	''' _alterar can fill it with exactly the same assignments; only the SQL text from
	''' _consultarSQLUpdate differs.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		Dim strSQL As String = MovimentoDiarioRecebivelCartaoDALSQL._consultarSQLUpdate()
		Dim sqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))
		With sqlCommand
			.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
			.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
			.Parameters.Add("@Ic_Atualizar", SqlDbType.Bit, 6, "Ic_Atualizar")
			.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
			.Parameters.Add("@Vl_AjusteRecebimento", SqlDbType.Decimal, 15, "Vl_AjusteRecebimento")
			.Parameters.Add("@Vl_AjusteVenda", SqlDbType.Decimal, 15, "Vl_AjusteVenda")
			.Parameters.Add("@Vl_DescontoRecebimento", SqlDbType.Decimal, 15, "Vl_DescontoRecebimento")
			.Parameters.Add("@Vl_DescontoVenda", SqlDbType.Decimal, 15, "Vl_DescontoVenda")
			.Parameters.Add("@Vl_JurosAntecipacaoRecebimento", SqlDbType.Decimal, 15, "Vl_JurosAntecipacaoRecebimento")
			.Parameters.Add("@Vl_JurosAntecipacaoVenda", SqlDbType.Decimal, 15, "Vl_JurosAntecipacaoVenda")
			.Parameters.Add("@Vl_RecebidoSemVenda", SqlDbType.Decimal, 15, "Vl_RecebidoSemVenda")
			.Parameters.Add("@Vl_SaldoFinal", SqlDbType.Decimal, 15, "Vl_SaldoFinal")
			.Parameters.Add("@Vl_SaldoInicial", SqlDbType.Decimal, 15, "Vl_SaldoInicial")
			.Parameters.Add("@Vl_TotalRecebidoAntecipado", SqlDbType.Decimal, 15, "Vl_TotalRecebidoAntecipado")
			.Parameters.Add("@Vl_TotalRecebidoNaData", SqlDbType.Decimal, 15, "Vl_TotalRecebidoNaData")
			.Parameters.Add("@Vl_Venda", SqlDbType.Decimal, 15, "Vl_Venda")
		End With
		Return sqlCommand

	End Function

	''' <summary>
	''' Builds the delete command with just the four key parameters; the key arguments are accepted
	''' but not read here, and their values are set afterwards by _excluir.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdAdministradoraCartao As Integer, ByRef CdBandeiraCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtMovimento As Date) As System.Data.Common.DbCommand
		Dim strSQL As String = MovimentoDiarioRecebivelCartaoDALSQL._consultarSQLDelete()
		Dim sqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, CType(conexao, SqlClient.SqlConnection))
		With sqlCommand
			' These parameter names use the underscore form that the DML statements use, which
			' differs from the @CdAdministradoraCartao-style names bound by the read methods, so
			' each kind of SQL text has to use its own naming.
			.Parameters.Add("@Cd_AdministradoraCartao", SqlDbType.Int, 10, "Cd_AdministradoraCartao")
			.Parameters.Add("@Cd_BandeiraCartao", SqlDbType.Int, 10, "Cd_BandeiraCartao")
			.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
			.Parameters.Add("@Dt_Movimento", SqlDbType.DateTime, 10, "Dt_Movimento")
		End With
		Return sqlCommand

	End Function

#End Region

End Class
