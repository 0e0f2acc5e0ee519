' Reads and writes payment rows on SQL Server through the connection held by a BancoDeDados,
' implementing IPagamentoDAL. Every operation takes its SQL text from PagamentoDALSQL, builds a
' SqlCommand on BDados.Conexao, binds parameters and runs it as a reader, a scalar or a non-query.
' Queries bind a key only when it is nonzero. Insert, update and checksum writes instead fill
' pre-typed commands from the private helpers at the end, sending zero keys and empty fields as
' NULL. Each SqlException is rethrown as ExecuteSqlException, whose message MergeSqlEParametro
' builds from the command and the error, with the original kept as inner exception.
Imports BriviLio.Valor.Comum.Conversor
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
''' No state is kept between calls; each method creates its own command on the connection passed in
''' through BDados.
''' </summary>
Public Class PagamentoDALSqlServer
	Implements IPagamentoDAL

	Private Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As DbDataReader Implements IPagamentoDAL._consultar
		Dim sql As String
		sql = PagamentoDALSQL._consultarSQLSelect(CdPagamento, CdPessoaUsuaria)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)
		If Not CdPagamento = 0 Then
			With cmd
				.Parameters.Add("@CdPagamento", SqlDbType.int)
				.Parameters("@CdPagamento").Value = CdPagamento
			End With
		End If
           If Not CdPessoaUsuaria = 0 Then
               With cmd
                   .Parameters.Add("@CdPessoaUsuaria", SqlDbType.int)
                   .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If
           ' The reader is returned open and the caller must close it. While it stays open,
           ' SqlClient refuses other commands on the same connection unless multiple active result
           ' sets are enabled.
           Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			' The wrapped exception keeps the SqlException as its inner exception. Any other
			' exception type passes up unchanged.
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Follows the same zero-means-unbound rule as _consultar. The ByRef keys are never reassigned
	''' here, so the caller's variables keep their values.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IPagamentoDAL._obter

		Dim sql As String

		sql = PagamentoDALSQL._obterSQLSelect(CdPagamento, CdPessoaUsuaria)

		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdPagamento <> 0 Then
			With cmd
				.Parameters.Add("@CdPagamento", SqlDbType.Int)
				.Parameters("@CdPagamento").Value = CdPagamento
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Only the user key is filtered on, and it is bound only when nonzero. The builder receives
	''' the same value, so its text and the bound parameter must agree.
	''' </summary>
	Private Function _consultarPagamentoQueNaoFoiGeradoArquivoCNAB240FolhaDePagamento(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As DbDataReader Implements IPagamentoDAL._consultarPagamentoQueNaoFoiGeradoArquivoCNAB240FolhaDePagamento

		Dim sql As String

		sql = PagamentoDALSQL._consultarPagamentoQueNaoFoiGeradoArquivoCNAB240FolhaDePagamentoSQL(CdPessoaUsuaria)

		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		Try
			Return cmd.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' No parameters are bound here. The three values reach the database only through the text that
	''' _consultarPagamentoDeDespesaSQL builds from them.
	''' </summary>
	Private Function _consultarPagamentoDeDespesa(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPagamento As Integer, ByRef NoDespesa As Integer) As System.Data.Common.DbDataReader Implements IPagamentoDAL._consultarPagamentoDeDespesa
		Dim sql As String
		sql = PagamentoDALSQL._consultarPagamentoDeDespesaSQL(CdPessoaUsuaria, CdPagamento, NoDespesa)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)
		Try
			Return cmd.ExecuteReader
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO) Implements IPagamentoDAL._incluir

		Dim cmd As DbCommand

		cmd = _consultarComandoIncluir(BDados.Conexao)

		With PagamentoBO

			If .CdPagamento <> 0 Then
				' Parameters.Item looks up by name and throws if the name is absent. Every name
				' assigned in this block must therefore also be declared in
				' _consultarComandoIncluir.
				cmd.Parameters.Item("@Cd_Pagamento").Value = .CdPagamento
			Else
				cmd.Parameters.Item("@Cd_Pagamento").Value = Convert.DBNull
			End If

			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			If Not .DtPagamento = Nothing Then
				cmd.Parameters.Item("@Dt_Pagamento").Value = .DtPagamento
			Else
				cmd.Parameters.Item("@Dt_Pagamento").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoPagamentoDe) Then
				cmd.Parameters.Item("@No_PagamentoDe").Value = .NoPagamentoDe
			Else
				cmd.Parameters.Item("@No_PagamentoDe").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoPagamentoPor) Then
				cmd.Parameters.Item("@No_PagamentoPor").Value = .NoPagamentoPor
			Else
				cmd.Parameters.Item("@No_PagamentoPor").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlMoraOuMulta) Then
				cmd.Parameters.Item("@Vl_MoraOuMulta").Value = .VlMoraOuMulta
			Else
				cmd.Parameters.Item("@Vl_MoraOuMulta").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlPagamento) Then
				cmd.Parameters.Item("@Vl_Pagamento").Value = .VlPagamento
			Else
				cmd.Parameters.Item("@Vl_Pagamento").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlPrincipal) Then
				cmd.Parameters.Item("@Vl_Principal").Value = .VlPrincipal
			Else
				cmd.Parameters.Item("@Vl_Principal").Value = Convert.DBNull
			End If

		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Uses the same field-to-parameter mapping as _incluir, but against the update command. A
	''' change to one mapping needs the matching change in the other and in
	''' _consultarComandoAtualizar.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO) Implements IPagamentoDAL._alterar
		Dim cmd As DbCommand
		cmd = _consultarComandoAtualizar(BDados.Conexao)

		With PagamentoBO

			If .CdPagamento <> 0 Then
				cmd.Parameters.Item("@Cd_Pagamento").Value = .CdPagamento
			Else
				cmd.Parameters.Item("@Cd_Pagamento").Value = Convert.DBNull
			End If

			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			If Not .DtPagamento = Nothing Then
				cmd.Parameters.Item("@Dt_Pagamento").Value = .DtPagamento
			Else
				cmd.Parameters.Item("@Dt_Pagamento").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				cmd.Parameters.Item("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				cmd.Parameters.Item("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoPagamentoDe) Then
				cmd.Parameters.Item("@No_PagamentoDe").Value = .NoPagamentoDe
			Else
				cmd.Parameters.Item("@No_PagamentoDe").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoPagamentoPor) Then
				cmd.Parameters.Item("@No_PagamentoPor").Value = .NoPagamentoPor
			Else
				cmd.Parameters.Item("@No_PagamentoPor").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlMoraOuMulta) Then
				cmd.Parameters.Item("@Vl_MoraOuMulta").Value = .VlMoraOuMulta
			Else
				cmd.Parameters.Item("@Vl_MoraOuMulta").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlPagamento) Then
				cmd.Parameters.Item("@Vl_Pagamento").Value = .VlPagamento
			Else
				cmd.Parameters.Item("@Vl_Pagamento").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlPrincipal) Then
				cmd.Parameters.Item("@Vl_Principal").Value = .VlPrincipal
			Else
				cmd.Parameters.Item("@Vl_Principal").Value = Convert.DBNull
			End If

		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' Unlike insert and update, the keys are bound exactly as given, so a zero key is sent as 0,
	''' not NULL.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) Implements IPagamentoDAL._excluir
		Dim cmd As DbCommand

		cmd = _consultarComandoExcluir(BDados.Conexao, CdPagamento, CdPessoaUsuaria)

		' Values are assigned only after the helper has declared both parameters; assigning
		' through Item before that would throw.
		With cmd
			.Parameters.Item("@Cd_Pagamento").Value = CdPagamento
			.Parameters.Item("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		End With
		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' The answer depends only on whether the query yields a first column in its first row.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean Implements IPagamentoDAL._existe

		Dim sql As String

		sql = PagamentoDALSQL._existeSQLSelect(CdPagamento, CdPessoaUsuaria)

		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		Dim valor As String

		If CdPagamento <> 0 Then
			With cmd
				.Parameters.Add("@CdPagamento", SqlDbType.Int)
				.Parameters("@CdPagamento").Value = CdPagamento
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		Try

			' The scalar is implicitly converted to String. With no row, ExecuteScalar returns
			' Nothing, and VB compares Nothing as equal to String.Empty, so the method returns
			' False. Example: a first column holding 12 becomes "12", which is not empty, so the
			' method returns True.
			valor = cmd.ExecuteScalar

			If valor <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Runs a parameterless query and converts its scalar to Integer implicitly. With no row,
	''' Nothing converts to 0.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IPagamentoDAL._consultarIdentificador

		Dim sql As String

		sql = PagamentoDALSQL._consultarSQLSelectIdentificador()

		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		Try

			Return cmd.ExecuteScalar()

		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Uses the same optional-binding rule for the two keys as _obter.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As Integer Implements IPagamentoDAL._obterNoCheckSum

		Dim sql As String

		sql = PagamentoDALSQL._obterNoCheckSumSQLSelect(CdPagamento, CdPessoaUsuaria)

		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdPagamento <> 0 Then
			With cmd
				.Parameters.Add("@CdPagamento", SqlDbType.Int)
				.Parameters("@CdPagamento").Value = CdPagamento
			End With
		End If
		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		Try
			' The query runs twice: once to test for DBNull and once to read the value, which
			' costs two round trips. DBNull yields 0. With no row, Nothing is not DBNull, and
			' CInt(Nothing) also gives 0. Example: a stored checksum of 4821 makes both calls see
			' 4821, so the method returns 4821.
			If IsDBNull(cmd.ExecuteScalar()) Then
				Return 0
			Else
				Return CInt(cmd.ExecuteScalar)
			End If
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Binds only the payment's two keys into the record-checksum command and runs it. A zero key
	''' is sent as NULL, as in _incluir.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO) Implements IPagamentoDAL._atualizarCheckSumDeRegistroPAF

		Dim cmd As DbCommand

		cmd = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With PagamentoBO

			If .CdPagamento <> 0 Then
				cmd.Parameters.Item("@Cd_Pagamento").Value = .CdPagamento
			Else
				cmd.Parameters.Item("@Cd_Pagamento").Value = Convert.DBNull
			End If

			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

		End With

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' The table-wide checksum command takes no parameters, so it simply runs.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IPagamentoDAL._atualizarCheckSumDeTabelaPAF

		Dim cmd As DbCommand

		cmd = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			cmd.ExecuteNonQuery()
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' The result is True only when the scalar equals 0. Any other number, for example 3, leaves
	''' IcValido at False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IPagamentoDAL._validarCheckSumDeTabelaPAF

		Dim sql As String

		sql = PagamentoDALSQL._selectValidarCheckSumDeTabelaPAFSQL()

		Dim cmd As New SqlCommand(sql, BDados.Conexao)
		Dim IcValido As Boolean = False

		Try
			If cmd.ExecuteScalar = 0 Then
				IcValido = True
			End If
			Return IcValido
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Declares its parameters inline rather than through a helper, with the same zero-to-NULL rule
	''' for keys. IcValido starts at the Boolean default False, so any nonzero scalar returns False.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef PagamentoBO As PagamentoBO) As Boolean Implements IPagamentoDAL._validarCheckSumDeRegistroPAF

		Dim sql As String

		sql = PagamentoDALSQL._selectValidarCheckSumDeRegistroPAFSQL()

		Dim cmd As New SqlCommand(sql, BDados.Conexao)
		Dim IcValido As Boolean

		' The size and source-column arguments do not affect a command that is executed directly.
		' The values are set just below.
		cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		With PagamentoBO

			If .CdPagamento <> 0 Then
				cmd.Parameters.Item("@Cd_Pagamento").Value = .CdPagamento
			Else
				cmd.Parameters.Item("@Cd_Pagamento").Value = Convert.DBNull
			End If

			If .CdPessoaUsuaria <> 0 Then
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				cmd.Parameters.Item("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

		End With

		Try
			If cmd.ExecuteScalar = 0 Then
				IcValido = True
			End If
			Return IcValido
		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' As with _consultarPagamentoDeDespesa, nothing is bound. The three values reach the database
	''' only through the text the builder returns.
	''' </summary>
	Private Function _consultarPagamentoDeContasAPagar(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdPagamento As Integer, ByRef NoContaAPagar As Integer) As System.Data.Common.DbDataReader Implements IPagamentoDAL._consultarPagamentoDeContasAPagar
		Dim sql As String
		sql = PagamentoDALSQL._consultarPagamentoDeContasAPagarSQL(CdPessoaUsuaria, CdPagamento, NoContaAPagar)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)
		Try
			Return cmd.ExecuteReader
		Catch ex As SqlClient.SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' The SQL text is fixed because its builder takes no arguments, yet each key is bound only
	''' when nonzero. If the text references both keys, a zero argument leaves that placeholder
	''' unbound and execution fails.
	''' </summary>
	Private Function _obterQuantidadePagamentoMesmoLancamentoBancario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPagamento As Integer) As Integer Implements IPagamentoDAL._obterQuantidadePagamentoMesmoLancamentoBancario
		Dim sql As String

		sql = PagamentoDALSQL._obterQuantidadePagamentoMesmoLancamentoBancarioSQL()

		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdPagamento <> 0 Then
			With cmd
				.Parameters.Add("@CdPagamento", SqlDbType.Int)
				.Parameters("@CdPagamento").Value = CdPagamento
			End With
		End If

		Try
			' The scalar is converted to Integer implicitly on return. Example: a count of 2
			' returns 2.
			Return cmd.ExecuteScalar

		Catch ex As SqlException
			Throw New ExecuteSqlException(MergeSqlEParametro(cmd, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Declares all nine typed parameters with no values, so each Value must be set before
	''' executing. These names must match the ones _incluir assigns. The last argument names the
	''' source column, which is used only by data adapters.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As DbConnection) As System.Data.Common.DbCommand

		Dim SQL As String = PagamentoDALSQL._consultarSQLInsert()
		Dim cmd As New SqlCommand(SQL, conexao)

		cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Dt_Pagamento", SqlDbType.DateTime, 10, "Dt_Pagamento")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@No_PagamentoDe", SqlDbType.Int, 10, "No_PagamentoDe")
		cmd.Parameters.Add("@No_PagamentoPor", SqlDbType.Int, 10, "No_PagamentoPor")
		cmd.Parameters.Add("@Vl_MoraOuMulta", SqlDbType.Decimal, 15, "Vl_MoraOuMulta")
		cmd.Parameters.Add("@Vl_Pagamento", SqlDbType.Decimal, 15, "Vl_Pagamento")
		cmd.Parameters.Add("@Vl_Principal", SqlDbType.Decimal, 15, "Vl_Principal")

		Return cmd

	End Function

	''' <summary>
	''' Mirrors the insert helper's parameter list exactly, because _alterar assigns the same nine
	''' names.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As DbConnection) As System.Data.Common.DbCommand

		Dim SQL As String = PagamentoDALSQL._consultarSQLUpdate()
		Dim cmd As New SqlCommand(SQL, conexao)

		cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Dt_Pagamento", SqlDbType.DateTime, 10, "Dt_Pagamento")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@No_PagamentoDe", SqlDbType.Int, 10, "No_PagamentoDe")
		cmd.Parameters.Add("@No_PagamentoPor", SqlDbType.Int, 10, "No_PagamentoPor")
		cmd.Parameters.Add("@Vl_MoraOuMulta", SqlDbType.Decimal, 15, "Vl_MoraOuMulta")
		cmd.Parameters.Add("@Vl_Pagamento", SqlDbType.Decimal, 15, "Vl_Pagamento")
		cmd.Parameters.Add("@Vl_Principal", SqlDbType.Decimal, 15, "Vl_Principal")

		Return cmd

	End Function

	''' <summary>
	''' Declares only the two key parameters. Their values are assigned by _excluir after this
	''' helper returns.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As DbConnection, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

		Dim SQL As String = PagamentoDALSQL._consultarSQLDelete()
		Dim cmd As New SqlCommand(SQL, conexao)

		cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return cmd

	End Function

	''' <summary>
	''' Declares the two key parameters for the record-checksum update.
	''' _atualizarCheckSumDeRegistroPAF sets their values.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As DbConnection) As System.Data.Common.DbCommand

		Dim SQL As String = PagamentoDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
		Dim cmd As New SqlCommand(SQL, conexao)

		cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		Return cmd

	End Function

	''' <summary>
	''' The table-checksum SQL needs no parameters, so the command is returned as built.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As DbConnection) As System.Data.Common.DbCommand

		Dim SQL As String = PagamentoDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()
		Dim cmd As New SqlCommand(SQL, conexao)

		Return cmd

	End Function

End Class
