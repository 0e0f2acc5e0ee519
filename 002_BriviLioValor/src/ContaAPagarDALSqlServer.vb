' Runs the accounts-payable data operations against SQL Server. The public methods build
' SqlCommand objects on the caller's BancoDeDados.Conexao and execute them as readers, scalars or
' non-queries, taking all SQL text from ContaAPagarDALSQL. Filtering queries add a parameter only
' when its argument differs from its empty value (0, Date.MinValue or an empty string). Insert,
' update and checksum writes instead fill parameter sets declared by the private builder methods,
' sending DBNull for those same empty values. No connection is opened or closed here, so the one
' passed in must already be open. A SqlException from any execution is rethrown as
' ExecuteSqlException, with a message built by ParaString.MergeSqlEParametro from the command and
' the error.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor

''' <summary>
''' Stateless implementation of IContaAPagarDAL: it has no fields, and every method gets its
''' connection through the BancoDeDados argument, so one instance can serve any number of calls.
''' </summary>
Public Class ContaAPagarDALSqlServer
	Implements IContaAPagarDAL

#Region "Atributos e propriedades"

#End Region

#Region "Métodos Públicos"
	''' <summary>
	''' Returns an open reader over the accounts payable that match the filters given. Each optional
	''' argument left at its default switches its filter off. The date defaults #12:00:00 AM# are
	''' midnight of 1/1/0001, which equals Date.MinValue, so they fail the MinValue tests below. The
	''' caller owns the reader and must close it before running another command on the same
	''' connection, unless the connection allows multiple active result sets.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados,
						Optional ByVal CdFornecedor As Integer = 0,
						Optional ByVal CdFPag As Byte = 0,
						Optional ByVal CdPessoaUsuaria As Integer = 0,
						Optional ByVal DtLancamentoInicial As DateTime = #12:00:00 AM#,
						Optional ByVal DtLancamentoFinal As DateTime = #12:00:00 AM#,
						Optional ByVal DtVencimentoInicial As DateTime = #12:00:00 AM#,
						Optional ByVal DtVencimentoFinal As DateTime = #12:00:00 AM#,
						Optional ByVal IdDocumentoFornecedor As String = "",
						Optional NoContasAPagar As Integer = 0,
						Optional NoDespesa As Integer = 0,
						Optional NoSituacao As Byte = 0,
						Optional NmFornecedor As String = "") As Common.DbDataReader Implements IContaAPagarDAL._consultar

		' The SQL text is built from the same argument values that decide below which parameters
		' get added, so the builder and these tests must agree on which filters are active. A
		' placeholder without a matching parameter fails at execution.
		Dim sSQL As String = ContaAPagarDALSQL._consultarSQLSelect(
														CdFornecedor,
														CdFPag,
														CdPessoaUsuaria,
														DtLancamentoInicial,
														DtLancamentoFinal,
														DtVencimentoInicial,
														DtVencimentoFinal,
														IdDocumentoFornecedor,
														NoContasAPagar,
														NoDespesa,
														NoSituacao,
														NmFornecedor)

		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		' Zero means "no supplier filter", so a supplier code of 0 can never be searched for.
		If CdFornecedor <> 0 Then
			With command
				.Parameters.Add("@CdFornecedor", SqlDbType.Int)
				.Parameters("@CdFornecedor").Value = CdFornecedor
			End With
		End If

		' CdFPag is a Byte but is sent as an Int parameter; the value widens without loss (0–255).
		If CdFPag <> 0 Then
			With command
				.Parameters.Add("@CdFPag", SqlDbType.Int)
				.Parameters("@CdFPag").Value = CdFPag
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With command
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' A date range is applied only when both ends are set. For example, a start date of 1/3
		' with the end left at its default adds neither parameter, so no issue-date filtering
		' happens at all.
		If (DtLancamentoInicial <> Date.MinValue And DtLancamentoFinal <> Date.MinValue) Then
			With command
				.Parameters.Add("@DtLancamentoInicial", SqlDbType.DateTime)
				.Parameters.Add("@DtLancamentoFinal", SqlDbType.DateTime)

				.Parameters("@DtLancamentoInicial").Value = DtLancamentoInicial
				.Parameters("@DtLancamentoFinal").Value = DtLancamentoFinal
			End With
		End If
		If (DtVencimentoInicial <> Date.MinValue And DtVencimentoFinal <> Date.MinValue) Then
			With command
				.Parameters.Add("@DtVencimentoInicial", SqlDbType.DateTime)
				.Parameters.Add("@DtVencimentoFinal", SqlDbType.DateTime)
				.Parameters("@DtVencimentoInicial").Value = DtVencimentoInicial
				.Parameters("@DtVencimentoFinal").Value = DtVencimentoFinal
			End With
		End If

		' Trim makes a whitespace-only document id count as empty. When the id is not empty, the
		' untrimmed value is what gets sent.
		If IdDocumentoFornecedor.Trim <> "" Then
			With command
				.Parameters.Add("@IdDocumentoFornecedor", SqlDbType.VarChar)
				.Parameters("@IdDocumentoFornecedor").Value = IdDocumentoFornecedor
			End With
		End If

		If NoContasAPagar <> 0 Then
			With command
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End With
		End If

		If NoDespesa <> 0 Then
			With command
				.Parameters.Add("@NoDespesa", SqlDbType.Int)
				.Parameters("@NoDespesa").Value = NoDespesa
			End With
		End If

		' NoSituacao is a Byte but is sent as an Int parameter, and 0 means "any situation".
		If NoSituacao <> 0 Then
			With command
				.Parameters.Add("@NoSituacao", SqlDbType.Int)
				.Parameters("@NoSituacao").Value = NoSituacao
			End With
		End If

		' VB string comparison treats Nothing as equal to String.Empty, so both Nothing and ""
		' leave the supplier-name filter off.
		If NmFornecedor <> String.Empty Then
			With command
				.Parameters.Add("@NmFornecedor", SqlDbType.VarChar)
				.Parameters("@NmFornecedor").Value = NmFornecedor
			End With
		End If

		' The reader is returned still open and the command is not disposed here. Both stay alive
		' with the reader the caller receives.
		Try
			Dim oDataReader As SqlDataReader = command.ExecuteReader()

			Return oDataReader
		Catch ex As SqlException
			' Wraps the SQL error with a message built from the command and the error, keeping the
			' original as the inner exception so callers can still reach the SqlException details.
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns an open reader for one account payable, identified by the using person's code and
	''' the account number. A zero in either key leaves its parameter out, in step with the SQL
	''' built for the same values.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados,
					ByRef CdPessoaUsuaria As Integer,
					ByRef NoContasAPagar As Integer) As Common.DbDataReader Implements IContaAPagarDAL._obter

		Dim sSQL As String = ContaAPagarDALSQL._obterSQLSelect(
														CdPessoaUsuaria,
														NoContasAPagar)

		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		' The key arguments are ByRef, but they are only read here, so the caller's variables are
		' not changed.
		If CdPessoaUsuaria <> 0 Then
			With command
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoContasAPagar <> 0 Then
			With command
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End With
		End If

		Try
			' The caller receives the open reader and must close it before reusing the connection.
			Return command.ExecuteReader()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Inserts one account payable taken from the business object. Every column is sent, either
	''' with the object's value or with DBNull when that value is the type's empty value.
	''' </summary>
	Sub _incluir(ByRef BDados As BancoDeDados,
				 ByRef ContaAPagarBO As ContaAPagarBO) Implements IContaAPagarDAL._incluir
		' Gets a command with all twenty-two insert parameters already declared, so each one below
		' can be addressed by name without being added first. A name missing from that list would
		' throw here.
		Dim command As Common.DbCommand = _consultarComandoIncluir(BDados.Conexao)

		With ContaAPagarBO
			' A code of 0 is stored as NULL. For example, CdBancoContaAPagar = 0 inserts NULL in
			' Cd_BancoContaAPagar, so a real code 0 cannot be stored.
			If Not .CdBancoContaAPagar = 0 Then
				command.Parameters("@Cd_BancoContaAPagar").Value = .CdBancoContaAPagar
			Else
				command.Parameters("@Cd_BancoContaAPagar").Value = Convert.DBNull
			End If

			' Fields tested with IsDBNull get NULL only when the property itself holds DBNull. Any
			' other value, including 0, is sent as is.
			If Not IsDBNull(.CdFPag) Then
				command.Parameters("@Cd_FPag").Value = .CdFPag
			Else
				command.Parameters("@Cd_FPag").Value = Convert.DBNull
			End If

			If Not .CdPessoa = 0 Then
				command.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				command.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If

			If Not .CdPessoaUsuaria = 0 Then
				command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			If Not .CdTipoContaAPagar = 0 Then
				command.Parameters("@Cd_TipoContaAPagar").Value = .CdTipoContaAPagar
			Else
				command.Parameters("@Cd_TipoContaAPagar").Value = Convert.DBNull
			End If

			' Date.MinValue marks "no date" and becomes NULL. Any other date is sent, and because
			' @Dt_Lancamento is declared as SqlDbType.Date, only its date part reaches the server.
			If Not .DtLancamento = Date.MinValue Then
				command.Parameters("@Dt_Lancamento").Value = .DtLancamento
			Else
				command.Parameters("@Dt_Lancamento").Value = Convert.DBNull
			End If


			If Not .DtVencimento = Date.MinValue Then
				command.Parameters("@Dt_Vencimento").Value = .DtVencimento
			Else
				command.Parameters("@Dt_Vencimento").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
				command.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
			Else
				command.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				command.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			' Here only Nothing becomes NULL, so an empty string is stored as an empty string and
			' not as NULL.
			If Not .IdDocumentoFornecedor Is Nothing Then
				command.Parameters("@Id_DocumentoFornecedor").Value = .IdDocumentoFornecedor
			Else
				command.Parameters("@Id_DocumentoFornecedor").Value = Convert.DBNull
			End If
			If Not .NoCodigoBarras Is Nothing Then
				command.Parameters("@No_CodigoBarras").Value = .NoCodigoBarras
			Else
				command.Parameters("@No_CodigoBarras").Value = Convert.DBNull
			End If

			' The account number is taken from the object, so the caller must set it before
			' inserting. _consultarIdentificador is the method here that reads an identifier from
			' the database.
			If Not .NoContasAPagar = 0 Then
				command.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
			Else
				command.Parameters("@No_ContasAPagar").Value = Convert.DBNull
			End If


			If Not IsDBNull(.NoSeqDespesa) Then
				command.Parameters("@No_SeqDespesa").Value = .NoSeqDespesa
			Else
				command.Parameters("@No_SeqDespesa").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoSituacao) Then
				command.Parameters("@No_Situacao").Value = .NoSituacao
			Else
				command.Parameters("@No_Situacao").Value = Convert.DBNull
			End If

			If Not IsDBNull(.QtDiasProtesto) Then
				command.Parameters("@Qt_DiasProtesto").Value = .QtDiasProtesto
			Else
				command.Parameters("@Qt_DiasProtesto").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlAcrescimo) Then
				command.Parameters("@Vl_Acrescimo").Value = .VlAcrescimo
			Else
				command.Parameters("@Vl_Acrescimo").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlDebito) Then
				command.Parameters("@Vl_Debito").Value = .VlDebito
			Else
				command.Parameters("@Vl_Debito").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlDescontos) Then
				command.Parameters("@Vl_Descontos").Value = .VlDescontos
			Else
				command.Parameters("@Vl_Descontos").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlMoraDiaria) Then
				command.Parameters("@Vl_MoraDiaria").Value = .VlMoraDiaria
			Else
				command.Parameters("@Vl_MoraDiaria").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlMoraMulta) Then
				command.Parameters("@Vl_MoraMulta").Value = .VlMoraMulta
			Else
				command.Parameters("@Vl_MoraMulta").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlPagamentos) Then
				command.Parameters("@Vl_Pagamentos").Value = .VlPagamentos
			Else
				command.Parameters("@Vl_Pagamentos").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlSaldoDebito) Then
				command.Parameters("@Vl_SaldoDebito").Value = .VlSaldoDebito
			Else
				command.Parameters("@Vl_SaldoDebito").Value = Convert.DBNull
			End If

		End With


		' ExecuteNonQuery's affected-row count is discarded, so the caller gets no sign of how
		' many rows were written.
		Try
			command.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Updates one account payable from the business object, using the same value-to-NULL rules as
	''' _incluir. Which row is changed is decided by the update SQL from the key parameters set
	''' here.
	''' </summary>
	Sub _alterar(ByRef BDados As BancoDeDados,
				 ByRef ContaAPagarBO As ContaAPagarBO) Implements IContaAPagarDAL._alterar
		' Declares the same twenty-two parameters as the insert command, but over the update SQL
		' text, so both methods fill parameters by identical names.
		Dim command As Common.DbCommand = _consultarComandoAtualizar(BDados.Conexao)

		With ContaAPagarBO
			If Not .CdBancoContaAPagar = 0 Then
				command.Parameters("@Cd_BancoContaAPagar").Value = .CdBancoContaAPagar
			Else
				command.Parameters("@Cd_BancoContaAPagar").Value = Convert.DBNull
			End If

			If Not IsDBNull(.CdFPag) Then
				command.Parameters("@Cd_FPag").Value = .CdFPag
			Else
				command.Parameters("@Cd_FPag").Value = Convert.DBNull
			End If

			If Not .CdPessoa = 0 Then
				command.Parameters("@Cd_Pessoa").Value = .CdPessoa
			Else
				command.Parameters("@Cd_Pessoa").Value = Convert.DBNull
			End If

			If Not .CdPessoaUsuaria = 0 Then
				command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			If Not .CdTipoContaAPagar = 0 Then
				command.Parameters("@Cd_TipoContaAPagar").Value = .CdTipoContaAPagar
			Else
				command.Parameters("@Cd_TipoContaAPagar").Value = Convert.DBNull
			End If

			If Not .DtLancamento = Date.MinValue Then
				command.Parameters("@Dt_Lancamento").Value = .DtLancamento
			Else
				command.Parameters("@Dt_Lancamento").Value = Convert.DBNull
			End If


			If Not .DtVencimento = Date.MinValue Then
				command.Parameters("@Dt_Vencimento").Value = .DtVencimento
			Else
				command.Parameters("@Dt_Vencimento").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcLancamentoFeitoPeloSistema) Then
				command.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = .IcLancamentoFeitoPeloSistema
			Else
				command.Parameters("@Ic_LancamentoFeitoPeloSistema").Value = Convert.DBNull
			End If

			If Not IsDBNull(.IcSincronizado) Then
				command.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
			Else
				command.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
			End If

			If Not .IdDocumentoFornecedor Is Nothing Then
				command.Parameters("@Id_DocumentoFornecedor").Value = .IdDocumentoFornecedor
			Else
				command.Parameters("@Id_DocumentoFornecedor").Value = Convert.DBNull
			End If
			If Not .NoCodigoBarras Is Nothing Then
				command.Parameters("@No_CodigoBarras").Value = .NoCodigoBarras
			Else
				command.Parameters("@No_CodigoBarras").Value = Convert.DBNull
			End If

			If Not .NoContasAPagar = 0 Then
				command.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
			Else
				command.Parameters("@No_ContasAPagar").Value = Convert.DBNull
			End If


			If Not IsDBNull(.NoSeqDespesa) Then
				command.Parameters("@No_SeqDespesa").Value = .NoSeqDespesa
			Else
				command.Parameters("@No_SeqDespesa").Value = Convert.DBNull
			End If

			If Not IsDBNull(.NoSituacao) Then
				command.Parameters("@No_Situacao").Value = .NoSituacao
			Else
				command.Parameters("@No_Situacao").Value = Convert.DBNull
			End If

			If Not IsDBNull(.QtDiasProtesto) Then
				command.Parameters("@Qt_DiasProtesto").Value = .QtDiasProtesto
			Else
				command.Parameters("@Qt_DiasProtesto").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlAcrescimo) Then
				command.Parameters("@Vl_Acrescimo").Value = .VlAcrescimo
			Else
				command.Parameters("@Vl_Acrescimo").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlDebito) Then
				command.Parameters("@Vl_Debito").Value = .VlDebito
			Else
				command.Parameters("@Vl_Debito").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlDescontos) Then
				command.Parameters("@Vl_Descontos").Value = .VlDescontos
			Else
				command.Parameters("@Vl_Descontos").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlMoraDiaria) Then
				command.Parameters("@Vl_MoraDiaria").Value = .VlMoraDiaria
			Else
				command.Parameters("@Vl_MoraDiaria").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlMoraMulta) Then
				command.Parameters("@Vl_MoraMulta").Value = .VlMoraMulta
			Else
				command.Parameters("@Vl_MoraMulta").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlPagamentos) Then
				command.Parameters("@Vl_Pagamentos").Value = .VlPagamentos
			Else
				command.Parameters("@Vl_Pagamentos").Value = Convert.DBNull
			End If

			If Not IsDBNull(.VlSaldoDebito) Then
				command.Parameters("@Vl_SaldoDebito").Value = .VlSaldoDebito
			Else
				command.Parameters("@Vl_SaldoDebito").Value = Convert.DBNull
			End If

		End With


		Try
			command.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Deletes one account payable identified by the using person's code and the account number.
	''' </summary>
	Sub _excluir(ByRef BDados As BancoDeDados,
				 ByRef CdPessoaUsuaria As Integer,
				 ByRef NoContasAPagar As Integer) Implements IContaAPagarDAL._excluir

		' The key values are passed to the builder but it only declares the two parameters. Their
		' values are assigned just after this call.
		Dim command As Common.DbCommand = _consultarComandoExcluir(BDados.Conexao,
					CdPessoaUsuaria,
					NoContasAPagar)

		' Unlike the filtering queries, the keys are always sent, so a zero here is sent as 0 and
		' not as NULL or an omitted parameter.
		command.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
		command.Parameters("@No_ContasAPagar").Value = NoContasAPagar

		Try
			command.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Reports whether the keyed account payable exists, judged by whether the scalar query returns
	''' a non-empty string.
	''' </summary>
	Function _existe(ByRef BDados As BancoDeDados,
					 ByRef CdPessoaUsuaria As Integer,
					 ByRef NoContasAPagar As Integer) As Boolean Implements IContaAPagarDAL._existe

		Dim sSQL As String = ContaAPagarDALSQL._existeSQLSelect(
													 CdPessoaUsuaria,
													 NoContasAPagar)


		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		' Zero keys are left out, in step with the SQL that _existeSQLSelect builds for the same
		' values.
		If CdPessoaUsuaria <> 0 Then
			With command
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoContasAPagar <> 0 Then
			With command
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End With
		End If

		Dim sValor As String

		Try
			' ExecuteScalar returns Nothing when the query yields no row, and CType turns that
			' into a Nothing string.
			sValor = CType(command.ExecuteScalar(), String)

			' VB treats a Nothing string as equal to String.Empty, so both "no row" and an empty
			' first column give False. Any other text, such as "1", gives True.
			If sValor <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the integer the identifier query yields; the SQL behind it comes from
	''' ContaAPagarDALSQL._consultarSQLSelectIdentificador and takes no parameters.
	''' </summary>
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements IContaAPagarDAL._consultarIdentificador
		Dim sSQL As String = ContaAPagarDALSQL._consultarSQLSelectIdentificador()
		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		Try
			' CType to Integer turns a Nothing result (no row) into 0. A DBNull result raises
			' InvalidCastException, which leaves through the generic catch.
			Return CType(command.ExecuteScalar(), Integer)
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Returns the stored checksum number of one account payable, or 0 when the query yields
	''' DBNull.
	''' </summary>
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
							  ByRef CdPessoaUsuaria As Integer,
							  ByRef NoContasAPagar As Integer) As Integer Implements IContaAPagarDAL._obterNoCheckSum

		Dim sSQL As String = ContaAPagarDALSQL._obterNoCheckSumSQLSelect(
														CdPessoaUsuaria,
														NoContasAPagar)

		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With command
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If
		If NoContasAPagar <> 0 Then
			With command
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End With
		End If

		Try
			' The query is executed once for the DBNull test and again for the value, so it runs
			' twice on the server when a value is present.
			If IsDBNull(command.ExecuteScalar()) Then
				Return 0
			Else
				Return CType(command.ExecuteScalar(), Integer)
			End If

		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Runs the deletion check for one account payable and returns its raw scalar, leaving its
	''' meaning to the caller. That can be Nothing when no row comes back, DBNull, or a value.
	''' </summary>
	Function _validarExclusaoDaContaAPagar(ByRef BDados As BancoDeDados,
			  ByVal CdPessoaUsuaria As Integer,
			  ByVal NoContasAPagar As Integer) As Object Implements IContaAPagarDAL._validarExclusaoDaContaAPagar

		Dim sSQL As String = ContaAPagarDALSQL.ValidarExclusaoDaContaAPagar()

		Dim command As New SqlCommand(sSQL, BDados.Conexao)
		' Both parameters are always added, even when zero, because the validation SQL is fixed
		' and does not depend on the argument values.
		With command
			.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
			.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
		End With

		With command
			.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
			.Parameters("@NoContasAPagar").Value = NoContasAPagar
		End With

		Try
			' No conversion is applied, so the caller must handle each possible result type
			' itself.
			Return command.ExecuteScalar()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Same pattern as _validarExclusaoDaContaAPagar, run with the expense-related check SQL. It
	''' returns the raw scalar as is.
	''' </summary>
	Function _validarExclusaoOuAlteracaoDaContaAPagarDeDespesa(ByRef BDados As BancoDeDados,
			  ByVal CdPessoaUsuaria As Integer,
			  ByVal NoContasAPagar As Integer) As Object Implements IContaAPagarDAL._validarExclusaoOuAlteracaoDaContaAPagarDeDespesa

		Dim sSQL As String = ContaAPagarDALSQL.ValidarExclusaoOuAlteracaoDaContaAPagarDeDespesa()

		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		With command
			.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
			.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
		End With

		With command
			.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
			.Parameters("@NoContasAPagar").Value = NoContasAPagar
		End With

		Try
			Return command.ExecuteScalar()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


	''' <summary>
	''' Same pattern again, with the check SQL for entry notes. Both keys are always sent, and the
	''' raw scalar is returned.
	''' </summary>
	Function _validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada(ByRef BDados As BancoDeDados,
			  ByVal CdPessoaUsuaria As Integer,
			  ByVal NoContasAPagar As Integer) As Object Implements IContaAPagarDAL._validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada

		Dim sSQL As String = ContaAPagarDALSQL.ValidarExclusaoOuAlteracaoContaAPagarDeNotaEntrada()

		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		With command
			.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
			.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
		End With

		With command
			.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
			.Parameters("@NoContasAPagar").Value = NoContasAPagar
		End With

		Try
			Return command.ExecuteScalar()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


	''' <summary>
	''' Runs the SQL from _selectUpDateCheckSumDeRegistroPAFSQL for the row keyed by the business
	''' object. A zero key is sent as NULL.
	''' </summary>
	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarBO As ContaAPagarBO) Implements IContaAPagarDAL._atualizarCheckSumDeRegistroPAF
		Dim command As Common.DbCommand = _obterComandoCheckSumDeRegistroPAF(BDados.Conexao)

		With ContaAPagarBO
			' Only the two key fields of the business object are read; every other property is
			' ignored here.
			If Not .CdPessoaUsuaria = 0 Then
				command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			If Not .NoContasAPagar = 0 Then
				command.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
			Else
				command.Parameters("@No_ContasAPagar").Value = Convert.DBNull
			End If
		End With

		Try
			command.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Runs the table-wide checksum SQL from ContaAPagarDALSQL. It needs no parameters, so the
	''' builder returns a bare command.
	''' </summary>
	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements IContaAPagarDAL._atualizarCheckSumDeTabelaPAF
		Dim command As Common.DbCommand = _obterComandoAtualizarCheckSumDeTabelaPAF(BDados.Conexao)

		Try
			command.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	''' <summary>
	''' Returns True only when the table-checksum validation query yields a value equal to 0, and
	''' False for any other value.
	''' </summary>
	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements IContaAPagarDAL._validarCheckSumDeTabelaPAF

		Dim sSQL As String = ContaAPagarDALSQL._selectValidarCheckSumDeTabelaPAFSQL()
		Dim command As New SqlCommand(sSQL, BDados.Conexao)
		Dim numeroverificacao As Boolean = False

		Try
			' ExecuteScalar returns Object, so this comparison with 0 is resolved at run time
			' against whatever type the query returns.
			If command.ExecuteScalar() = 0 Then
				numeroverificacao = True
			End If
			Return numeroverificacao
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Checks the checksum of one account payable keyed by the business object. It returns True
	''' only when the scalar equals 0; otherwise the Boolean keeps its default of False.
	''' </summary>
	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ContaAPagarBO As ContaAPagarBO) As Boolean Implements IContaAPagarDAL._validarCheckSumDeRegistroPAF
		Dim sSQL As String = ContaAPagarDALSQL._selectValidarCheckSumDeRegistroPAFSQL()
		Dim command As New SqlCommand(sSQL, BDados.Conexao)
		Dim numeroverificacao As Boolean

		' The parameters are declared before values are assigned so that the name lookups below
		' succeed. The size and source-column arguments copy the builder methods' declarations.
		command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		command.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")

		With ContaAPagarBO

			If Not .CdPessoaUsuaria = 0 Then
				command.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
			Else
				command.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
			End If

			If Not .NoContasAPagar = 0 Then
				command.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
			Else
				command.Parameters("@No_ContasAPagar").Value = Convert.DBNull
			End If
		End With

		Try
			If command.ExecuteScalar() = 0 Then
				numeroverificacao = True
			End If
			Return numeroverificacao
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Returns an open reader over the payables that the SQL for this method selects by due date,
	''' optionally limited to one using person.
	''' </summary>
	Function _contaAPagarEmAbertoVencimentoMenorIgualA(ByRef BDados As BancoDeDados,
						CdPessoaUsuaria As Integer,
						DtVencimento As Date) As Common.DbDataReader Implements IContaAPagarDAL._contaAPagarEmAbertoVencimentoMenorIgualA

		' Only the due date shapes the SQL text, while the person filter is added below whenever
		' the code is not zero. The builder's output must therefore already hold the
		' @CdPessoaUsuaria placeholder that the query needs.
		Dim sSQL As String = ContaAPagarDALSQL._contaAPagarEmAbertoVencimentoMenorIgualASQL(DtVencimento)

		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With command
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' With Date.MinValue no @DtVencimento parameter is added, matching the SQL built from that
		' same value.
		If DtVencimento <> Date.MinValue Then
			With command
				.Parameters.Add("@DtVencimento", SqlDbType.DateTime)
				.Parameters("@DtVencimento").Value = DtVencimento
			End With
		End If
		Try
			Dim oDataReader As SqlDataReader = command.ExecuteReader()

			Return oDataReader
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	''' <summary>
	''' Runs the SQL from _atualizarDataLancamentoContaAPagarSQL for the payables tied to one note,
	''' identified by note type, supplier and note number. Each zero argument leaves its parameter
	''' out.
	''' </summary>
	Sub _atualizarDataLancamentoContaAPagar(ByRef BDados As BancoDeDados,
								CdPessoaUsuaria As Integer,
								CdTipoNF As Integer,
								CdFornecedor As Integer,
								NoNota As Integer) Implements IContaAPagarDAL._atualizarDataLancamentoContaAPagar

		' The SQL text does not depend on the arguments, so any argument left at zero omits a
		' parameter that the fixed SQL still references.
		Dim sSQL As String = ContaAPagarDALSQL._atualizarDataLancamentoContaAPagarSQL()
		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With command
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If CdTipoNF <> 0 Then
			With command
				.Parameters.Add("@CdTipoNF", SqlDbType.Int)
				.Parameters("@CdTipoNF").Value = CdTipoNF
			End With
		End If

		If CdFornecedor <> 0 Then
			With command
				.Parameters.Add("@CdFornecedor", SqlDbType.Int)
				.Parameters("@CdFornecedor").Value = CdFornecedor
			End With
		End If

		If NoNota <> 0 Then
			With command
				.Parameters.Add("@NoNota", SqlDbType.Int)
				.Parameters("@NoNota").Value = NoNota
			End With
		End If

		Try
			command.ExecuteNonQuery()
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	''' <summary>
	''' Returns the sum computed by the SQL from _somaDosPagamentosSQL for one keyed account
	''' payable.
	''' </summary>
	Function _somaDosPagamentos(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoContasAPagar As Integer) As Decimal Implements IContaAPagarDAL._somaDosPagamentos

		Dim sSQL As String = ContaAPagarDALSQL._somaDosPagamentosSQL()
		Dim command As New SqlCommand(sSQL, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With command
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If NoContasAPagar <> 0 Then
			With command
				.Parameters.Add("@NoContasAPagar", SqlDbType.Int)
				.Parameters("@NoContasAPagar").Value = NoContasAPagar
			End With
		End If

		Try
			' CDec turns a Nothing result (no row) into 0. A DBNull result, such as a SUM over no
			' rows, raises InvalidCastException, which reaches the caller through the generic
			' catch.
			Return CDec(command.ExecuteScalar())
		Catch ex As SqlException
			Throw New ExecuteSqlException(ParaString.MergeSqlEParametro(command, ex), ex)
		Catch ex As Exception
			Throw ex
		End Try
	End Function


#End Region

#Region "Métodos Privados"
	''' <summary>
	''' Builds the insert command with every column parameter declared but no value set. _incluir
	''' fills them all, and any left unfilled would go without a value.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sSQL As String = ContaAPagarDALSQL._consultarSQLInsert()
		Dim command As New SqlCommand(sSQL, conexao)
		command.Parameters.Add("@Cd_BancoContaAPagar", SqlDbType.Int, 10, "Cd_BancoContaAPagar")
		command.Parameters.Add("@Cd_FPag", SqlDbType.Int, 10, "Cd_FPag")
		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		command.Parameters.Add("@Cd_TipoContaAPagar", SqlDbType.Int, 10, "Cd_TipoContaAPagar")
		' Declared as Date while @Dt_Vencimento is DateTime, so the time part is dropped only for
		' the issue date.
		command.Parameters.Add("@Dt_Lancamento", SqlDbType.Date, 10, "Dt_Lancamento")
		command.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
		command.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
		command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		' For VarChar the size caps what is sent. A 30-character document id is cut to its first
		' 25 characters, and a barcode number longer than 47 characters is cut to 47.
		command.Parameters.Add("@Id_DocumentoFornecedor", SqlDbType.VarChar, 25, "Id_DocumentoFornecedor")
		command.Parameters.Add("@No_CodigoBarras", SqlDbType.VarChar, 47, "No_CodigoBarras")
		command.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
		command.Parameters.Add("@No_SeqDespesa", SqlDbType.Int, 10, "No_SeqDespesa")
		command.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
		command.Parameters.Add("@Qt_DiasProtesto", SqlDbType.Int, 10, "Qt_DiasProtesto")
		' The fourth argument names a source column, which is used when a data adapter maps rows.
		' The values here are always assigned directly by the calling method.
		command.Parameters.Add("@Vl_Acrescimo", SqlDbType.Decimal, 15, "Vl_Acrescimo")
		command.Parameters.Add("@Vl_Debito", SqlDbType.Decimal, 15, "Vl_Debito")
		command.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
		command.Parameters.Add("@Vl_MoraDiaria", SqlDbType.Decimal, 15, "Vl_MoraDiaria")
		command.Parameters.Add("@Vl_MoraMulta", SqlDbType.Decimal, 15, "Vl_MoraMulta")
		command.Parameters.Add("@Vl_Pagamentos", SqlDbType.Decimal, 15, "Vl_Pagamentos")
		command.Parameters.Add("@Vl_SaldoDebito", SqlDbType.Decimal, 15, "Vl_SaldoDebito")
		Return command
	End Function
	''' <summary>
	''' Builds the update command with the same declarations as the insert command, so the two must
	''' be changed together if a column is added or resized.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sSQL As String = ContaAPagarDALSQL._consultarSQLUpdate()
		Dim command As New SqlCommand(sSQL, conexao)
		command.Parameters.Add("@Cd_BancoContaAPagar", SqlDbType.Int, 10, "Cd_BancoContaAPagar")
		command.Parameters.Add("@Cd_FPag", SqlDbType.Int, 10, "Cd_FPag")
		command.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		command.Parameters.Add("@Cd_TipoContaAPagar", SqlDbType.Int, 10, "Cd_TipoContaAPagar")
		command.Parameters.Add("@Dt_Lancamento", SqlDbType.Date, 10, "Dt_Lancamento")
		command.Parameters.Add("@Dt_Vencimento", SqlDbType.DateTime, 10, "Dt_Vencimento")
		command.Parameters.Add("@Ic_LancamentoFeitoPeloSistema", SqlDbType.Bit, 6, "Ic_LancamentoFeitoPeloSistema")
		command.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		command.Parameters.Add("@Id_DocumentoFornecedor", SqlDbType.VarChar, 25, "Id_DocumentoFornecedor")
		command.Parameters.Add("@No_CodigoBarras", SqlDbType.VarChar, 47, "No_CodigoBarras")
		command.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
		command.Parameters.Add("@No_SeqDespesa", SqlDbType.Int, 10, "No_SeqDespesa")
		command.Parameters.Add("@No_Situacao", SqlDbType.Int, 10, "No_Situacao")
		command.Parameters.Add("@Qt_DiasProtesto", SqlDbType.Int, 10, "Qt_DiasProtesto")
		command.Parameters.Add("@Vl_Acrescimo", SqlDbType.Decimal, 15, "Vl_Acrescimo")
		command.Parameters.Add("@Vl_Debito", SqlDbType.Decimal, 15, "Vl_Debito")
		command.Parameters.Add("@Vl_Descontos", SqlDbType.Decimal, 15, "Vl_Descontos")
		command.Parameters.Add("@Vl_MoraDiaria", SqlDbType.Decimal, 15, "Vl_MoraDiaria")
		command.Parameters.Add("@Vl_MoraMulta", SqlDbType.Decimal, 15, "Vl_MoraMulta")
		command.Parameters.Add("@Vl_Pagamentos", SqlDbType.Decimal, 15, "Vl_Pagamentos")
		command.Parameters.Add("@Vl_SaldoDebito", SqlDbType.Decimal, 15, "Vl_SaldoDebito")
		Return command
	End Function

	''' <summary>
	''' Declares only the two key parameters for the delete SQL. The ByRef key arguments are not
	''' read here; _excluir sets the values afterwards.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection,
											  ByRef CdPessoaUsuaria As Integer,
											  ByRef NoContasAPagar As Integer) As Common.DbCommand
		Dim sSQL As String = ContaAPagarDALSQL._consultarSQLDelete()
		Dim command As New SqlCommand(sSQL, conexao)
		command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		command.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")

		Return command
	End Function

	''' <summary>
	''' Declares the two key parameters used by the per-row checksum update, which
	''' _atualizarCheckSumDeRegistroPAF then fills.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sSQL As String = ContaAPagarDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()

		Dim command As New SqlCommand(sSQL, conexao)
		command.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		command.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
		Return command
	End Function

	''' <summary>
	''' Wraps the table-wide checksum update SQL in a parameterless command on the given connection.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sSQL As String = ContaAPagarDALSQL._selectUpDateCheckSumDeTabelaPAFSQL()

		Dim command As New SqlCommand(sSQL, conexao)
		Return command
	End Function
#End Region

End Class
