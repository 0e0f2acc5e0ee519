' Reads and writes management-account entry rows in SQL Server for the business layer, behind the
' ILanContaGerencialDAL interface. Every method takes its SQL text from LanContaGerencialDALSQL
' and builds a SqlCommand on the connection held by BancoDeDados. It then binds values and runs
' the command with ExecuteReader, ExecuteNonQuery or ExecuteScalar. A zero integer key,
' DateTime.MinValue or a Nothing string means "no value": writes send it as NULL, and filters
' leave its parameter out. Nothing here opens or closes the connection, so the caller must open it
' first and must dispose any reader that is returned. Checksum methods come as an update/validate
' pair, for a single row or for the whole table.
Imports System.Data.SqlClient

''' <summary>
''' Implements each interface member privately, so callers reach these methods only through
''' ILanContaGerencialDAL. The one exception is the Friend analytic-expenses query, which code in
''' the same assembly can call directly. The class has no fields; each call builds a fresh command,
''' and no state carries over between calls.
''' </summary>
Public Class LanContaGerencialDALSqlServer
	Implements ILanContaGerencialDAL

	''' <summary>
	''' Builds the insert command with one parameter per table column and no values yet; _incluir
	''' fills every one of them before running it. The fourth argument of each Add call is the
	''' source column name, which only matters if the command is used with a data adapter. The
	''' connection is passed to the SqlCommand constructor, so it must really be a SqlConnection at
	''' run time.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = LanContaGerencialDALSQL._consultarSQLInsert
		Dim cmd = New SqlCommand(sql, conexao)

		' Each parameter name here must match a placeholder in the text returned by
		' _consultarSQLInsert, and _incluir looks the parameters up by these exact names. Renaming
		' one on either side raises an error, either when the value is assigned or when SQL Server
		' reports an undeclared variable.
		cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
		cmd.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
		cmd.Parameters.Add("@Cd_ConBan", SqlDbType.Int, 10, "Cd_ConBan")
		cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
		cmd.Parameters.Add("@Cd_ContaDRE", SqlDbType.Int, 10, "Cd_ContaDRE")
		cmd.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
		cmd.Parameters.Add("@Cd_Devolucao", SqlDbType.Int, 10, "Cd_Devolucao")
		cmd.Parameters.Add("@Cd_Emprestimo", SqlDbType.Int, 10, "Cd_Emprestimo")
		cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
		cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProcessoContaGerencial", SqlDbType.Int, 10, "Cd_ProcessoContaGerencial")
		cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		cmd.Parameters.Add("@Cd_ResgateDeCheque", SqlDbType.Int, 10, "Cd_ResgateDeCheque")
		cmd.Parameters.Add("@Cd_SequencialNota", SqlDbType.Int, 10, "Cd_SequencialNota")
		cmd.Parameters.Add("@Cd_TransferenciaBanco", SqlDbType.Int, 10, "Cd_TransferenciaBanco")
		' For Int, DateTime and Bit parameters the size argument has no effect on the value sent;
		' it only takes effect for the VarChar and Decimal parameters.
		cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
		cmd.Parameters.Add("@Fl_IncluidoPorFecDiario", SqlDbType.Bit, 6, "Fl_IncluidoPorFecDiario")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		' With a size of 80, SqlClient sends at most 80 characters of NmHistorico, so a longer
		' history text is cut down to its first 80 characters.
		cmd.Parameters.Add("@Nm_Historico", SqlDbType.VarChar, 80, "Nm_Historico")
		cmd.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
		cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
		cmd.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
		cmd.Parameters.Add("@No_LaCcBancariaChequeTroco", SqlDbType.Int, 10, "No_LaCcBancariaChequeTroco")
		cmd.Parameters.Add("@No_Lancamento", SqlDbType.Int, 10, "No_Lancamento")
		cmd.Parameters.Add("@No_LoteChequeTroco", SqlDbType.Int, 10, "No_LoteChequeTroco")
		cmd.Parameters.Add("@No_LoteLanContaGerencial", SqlDbType.Int, 10, "No_LoteLanContaGerencial")
		cmd.Parameters.Add("@No_OrdemLancFecDiario", SqlDbType.Int, 10, "No_OrdemLancFecDiario")
		cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
		cmd.Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
		cmd.Parameters.Add("@No_SaqueConBan", SqlDbType.Int, 10, "No_SaqueConBan")
		' Only the size is set here, not precision or scale, so the decimal is sent with the scale
		' that VlLancamento already has.
		cmd.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")

		Return cmd
	End Function
	''' <summary>
	''' Same parameter set as the insert builder, but paired with _consultarSQLUpdate. The key
	''' columns Cd_ContaGerencial, Cd_PessoaUsuaria and No_Lancamento are among these parameters, so
	''' the update text can use them both in the SET list and to find the row. _alterar fills them
	''' the same way _incluir does.
	''' </summary>
	Private Function _consultarComandoAtualizar(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = LanContaGerencialDALSQL._consultarSQLUpdate
		Dim cmd = New SqlCommand(sql, conexao)

		cmd.Parameters.Add("@Cd_Caixa", SqlDbType.Int, 10, "Cd_Caixa")
		cmd.Parameters.Add("@Cd_CentroDeResultado", SqlDbType.Int, 10, "Cd_CentroDeResultado")
		cmd.Parameters.Add("@Cd_ConBan", SqlDbType.Int, 10, "Cd_ConBan")
		cmd.Parameters.Add("@Cd_ContaAReceber", SqlDbType.Int, 10, "Cd_ContaAReceber")
		cmd.Parameters.Add("@Cd_ContaDRE", SqlDbType.Int, 10, "Cd_ContaDRE")
		cmd.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_DepositoCCBancaria", SqlDbType.Int, 10, "Cd_DepositoCCBancaria")
		cmd.Parameters.Add("@Cd_Devolucao", SqlDbType.Int, 10, "Cd_Devolucao")
		cmd.Parameters.Add("@Cd_Emprestimo", SqlDbType.Int, 10, "Cd_Emprestimo")
		cmd.Parameters.Add("@Cd_Pagamento", SqlDbType.Int, 10, "Cd_Pagamento")
		cmd.Parameters.Add("@Cd_Pessoa", SqlDbType.Int, 10, "Cd_Pessoa")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@Cd_ProcessoContaGerencial", SqlDbType.Int, 10, "Cd_ProcessoContaGerencial")
		cmd.Parameters.Add("@Cd_Produto", SqlDbType.Int, 10, "Cd_Produto")
		cmd.Parameters.Add("@Cd_ResgateDeCheque", SqlDbType.Int, 10, "Cd_ResgateDeCheque")
		cmd.Parameters.Add("@Cd_SequencialNota", SqlDbType.Int, 10, "Cd_SequencialNota")
		cmd.Parameters.Add("@Cd_TransferenciaBanco", SqlDbType.Int, 10, "Cd_TransferenciaBanco")
		cmd.Parameters.Add("@Dt_Lancamento", SqlDbType.DateTime, 10, "Dt_Lancamento")
		cmd.Parameters.Add("@Fl_IncluidoPorFecDiario", SqlDbType.Bit, 6, "Fl_IncluidoPorFecDiario")
		cmd.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
		cmd.Parameters.Add("@Nm_Historico", SqlDbType.VarChar, 80, "Nm_Historico")
		cmd.Parameters.Add("@No_ContasAPagar", SqlDbType.Int, 10, "No_ContasAPagar")
		cmd.Parameters.Add("@No_Despesa", SqlDbType.Int, 10, "No_Despesa")
		cmd.Parameters.Add("@No_Entrada", SqlDbType.Int, 10, "No_Entrada")
		cmd.Parameters.Add("@No_LaCcBancariaChequeTroco", SqlDbType.Int, 10, "No_LaCcBancariaChequeTroco")
		cmd.Parameters.Add("@No_Lancamento", SqlDbType.Int, 10, "No_Lancamento")
		cmd.Parameters.Add("@No_LoteChequeTroco", SqlDbType.Int, 10, "No_LoteChequeTroco")
		cmd.Parameters.Add("@No_LoteLanContaGerencial", SqlDbType.Int, 10, "No_LoteLanContaGerencial")
		cmd.Parameters.Add("@No_OrdemLancFecDiario", SqlDbType.Int, 10, "No_OrdemLancFecDiario")
		cmd.Parameters.Add("@No_Recebimento", SqlDbType.Int, 10, "No_Recebimento")
		cmd.Parameters.Add("@No_Receita", SqlDbType.Int, 10, "No_Receita")
		cmd.Parameters.Add("@No_SaqueConBan", SqlDbType.Int, 10, "No_SaqueConBan")
		cmd.Parameters.Add("@Vl_Lancamento", SqlDbType.Decimal, 15, "Vl_Lancamento")

		Return cmd
	End Function
	''' <summary>
	''' Declares the three key parameters, with no values, for the delete statement. _excluir
	''' assigns the values right after this call.
	''' </summary>
	Private Function _consultarComandoExcluir(ByRef conexao As Common.DbConnection, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoLancamento As Integer) As Common.DbCommand
		Dim sql As String = LanContaGerencialDALSQL._consultarSQLDelete
		Dim cmd = New SqlCommand(sql, conexao)

		' These underscored names must match the delete text; the select methods below use
		' @CdContaGerencial-style names instead, because their SQL text differs.
		cmd.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@No_Lancamento", SqlDbType.Int, 10, "No_Lancamento")

		Return cmd
	End Function
	''' <summary>
	''' Prepares the command that _atualizarCheckSumDeRegistroPAF runs for one row. The row is
	''' identified by the same three key parameters as the delete.
	''' </summary>
	Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = LanContaGerencialDALSQL._selectUpDateCheckSumDeRegistroPAFSQL
		Dim cmd = New SqlCommand(sql, conexao)

		cmd.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int, 10, "Cd_ContaGerencial")
		cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
		cmd.Parameters.Add("@No_Lancamento", SqlDbType.Int, 10, "No_Lancamento")

		Return cmd
	End Function
	''' <summary>
	''' The table-wide checksum statement takes no parameters, so the command comes back ready to
	''' execute.
	''' </summary>
	Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As Common.DbConnection) As Common.DbCommand
		Dim sql As String = LanContaGerencialDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
		Return New SqlCommand(sql, conexao)
	End Function

	''' <summary>
	''' Returns an open data reader over the entries that match the given filters; a filter left at
	''' its default of 0 does not narrow the result. The reader holds the connection busy until it
	''' is closed. Unless the connection allows multiple active result sets, the caller must close
	''' it before running another command on the same BancoDeDados.
	''' </summary>
	Private Function _consultar(ByRef BDados As BancoDeDados, _
	Optional ByVal CdContaGerencial As Integer = 0, _
	Optional ByVal CdPessoaUsuaria As Integer = 0, _
	Optional ByVal NoLancamento As Integer = 0) As Common.DbDataReader Implements ILanContaGerencialDAL._consultar

		' The filter values are passed both to the SQL generator and, below, to the parameter
		' list. The text and the parameters must agree: SQL Server rejects a statement that refers
		' to a parameter that was never added.
		Dim sql As String = LanContaGerencialDALSQL._consultarSQLSelect(CdContaGerencial, CdPessoaUsuaria, NoLancamento)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		' Each parameter is added only for a non-zero value. For example, CdContaGerencial = 5
		' with the other two at 0 yields a single @CdContaGerencial parameter set to 5.
		If CdContaGerencial <> 0 Then
			With cmd
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If NoLancamento <> 0 Then
			With cmd
				.Parameters.Add("@NoLancamento", SqlDbType.Int)
				.Parameters("@NoLancamento").Value = NoLancamento
			End With
		End If

		' Any SqlException raised here is rethrown as ExecuteSqlException. Its message comes from
		' MergeSqlEParametro, built from the failing command and the exception, and the original
		' exception becomes the inner exception. Any other exception type propagates through the
		' second Catch.
		Try
			Return cmd.ExecuteReader
		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function
	''' <summary>
	''' Follows the same filter-to-parameter pattern as _consultar but takes its text from
	''' _obterSQLSelect, and all three keys are required arguments. A key passed as 0 still gets no
	''' parameter, so whether that drops the condition depends on the SQL text generated for it. The
	''' caller owns and must close the returned reader.
	''' </summary>
	Private Function _obter(ByRef BDados As BancoDeDados, _
	ByRef CdContaGerencial As Integer, _
	ByRef CdPessoaUsuaria As Integer, _
	ByRef NoLancamento As Integer) As Common.DbDataReader Implements ILanContaGerencialDAL._obter

		Dim sql As String = LanContaGerencialDALSQL._obterSQLSelect(CdContaGerencial, CdPessoaUsuaria, NoLancamento)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdContaGerencial <> 0 Then
			With cmd
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If NoLancamento <> 0 Then
			With cmd
				.Parameters.Add("@NoLancamento", SqlDbType.Int)
				.Parameters("@NoLancamento").Value = NoLancamento
			End With
		End If

		Try
			Return cmd.ExecuteReader
		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function
	''' <summary>
	''' Inserts one entry built from the business object. Every column parameter is filled before
	''' ExecuteNonQuery; none is left without a value. Integer fields use 0 to mean NULL, the date
	''' uses DateTime.MinValue, and the history text uses Nothing. As a result, a real key or number
	''' of 0 can never be stored through this method.
	''' </summary>
	Private Sub _incluir(ByRef BDados As BancoDeDados, ByRef LanContaGerencialBO As LanContaGerencialBO) Implements ILanContaGerencialDAL._incluir

		With BDados
			' The command comes back with no values; each If block below assigns exactly one of
			' the 32 parameters.
			Dim cmd As Common.DbCommand = Me._consultarComandoIncluir(.Conexao)

			With LanContaGerencialBO
				' Example: CdCaixa = 12 sends 12, while CdCaixa = 0 sends DBNull, so the column is
				' stored as NULL rather than 0.
				If LanContaGerencialBO.CdCaixa <> 0 Then
					cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
				Else
					cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdCentroDeResultado <> 0 Then
					cmd.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
				Else
					cmd.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdConBan <> 0 Then
					cmd.Parameters("@Cd_ConBan").Value = .CdConBan
				Else
					cmd.Parameters("@Cd_ConBan").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdContaAReceber <> 0 Then
					cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
				Else
					cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdContaDRE <> 0 Then
					cmd.Parameters("@Cd_ContaDRE").Value = .CdContaDRE
				Else
					cmd.Parameters("@Cd_ContaDRE").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdContaGerencial <> 0 Then
					cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
				Else
					cmd.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdDepositoCCBancaria <> 0 Then
					cmd.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
				Else
					cmd.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdDevolucao <> 0 Then
					cmd.Parameters("@Cd_Devolucao").Value = .CdDevolucao
				Else
					cmd.Parameters("@Cd_Devolucao").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdEmprestimo <> 0 Then
					cmd.Parameters("@Cd_Emprestimo").Value = .CdEmprestimo
				Else
					cmd.Parameters("@Cd_Emprestimo").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdPagamento <> 0 Then
					cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
				Else
					cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdPessoa <> 0 Then
					cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
				Else
					cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdPessoaUsuaria <> 0 Then
					cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdProcessoContaGerencial <> 0 Then
					cmd.Parameters("@Cd_ProcessoContaGerencial").Value = .CdProcessoContaGerencial
				Else
					cmd.Parameters("@Cd_ProcessoContaGerencial").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdProduto <> 0 Then
					cmd.Parameters("@Cd_Produto").Value = .CdProduto
				Else
					cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdResgateDeCheque <> 0 Then
					cmd.Parameters("@Cd_ResgateDeCheque").Value = .CdResgateDeCheque
				Else
					cmd.Parameters("@Cd_ResgateDeCheque").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdSequencialNota <> 0 Then
					cmd.Parameters("@Cd_SequencialNota").Value = .CdSequencialNota
				Else
					cmd.Parameters("@Cd_SequencialNota").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdTransferenciaBanco <> 0 Then
					cmd.Parameters("@Cd_TransferenciaBanco").Value = .CdTransferenciaBanco
				Else
					cmd.Parameters("@Cd_TransferenciaBanco").Value = Convert.DBNull
				End If

				' A date left at its default (DateTime.MinValue) becomes NULL. This also keeps a
				' value outside SQL Server's datetime range from being sent.
				If LanContaGerencialBO.DtLancamento <> DateTime.MinValue Then
					cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
				Else
					cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
				End If

				' These fields are tested with IsDBNull instead of against zero. Their value,
				' including 0 or False, is sent as is, and DBNull is sent only when the property
				' itself holds DBNull.
				If Not IsDBNull(LanContaGerencialBO.FlIncluidoPorFecDiario) Then
					cmd.Parameters("@Fl_IncluidoPorFecDiario").Value = .FlIncluidoPorFecDiario
				Else
					cmd.Parameters("@Fl_IncluidoPorFecDiario").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.IcSincronizado) Then
					cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If

				' An empty string is still sent as an empty string; only Nothing becomes NULL.
				If LanContaGerencialBO.NmHistorico IsNot Nothing Then
					cmd.Parameters("@Nm_Historico").Value = .NmHistorico
				Else
					cmd.Parameters("@Nm_Historico").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoContasAPagar <> 0 Then
					cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
				Else
					cmd.Parameters("@No_ContasAPagar").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoDespesa <> 0 Then
					cmd.Parameters("@No_Despesa").Value = .NoDespesa
				Else
					cmd.Parameters("@No_Despesa").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoEntrada <> 0 Then
					cmd.Parameters("@No_Entrada").Value = .NoEntrada
				Else
					cmd.Parameters("@No_Entrada").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoLaCcBancariaChequeTroco <> 0 Then
					cmd.Parameters("@No_LaCcBancariaChequeTroco").Value = .NoLaCcBancariaChequeTroco
				Else
					cmd.Parameters("@No_LaCcBancariaChequeTroco").Value = Convert.DBNull
				End If

				' NoLancamento is part of the row key, so an entry with NoLancamento = 0 is
				' inserted with a NULL key column.
				If LanContaGerencialBO.NoLancamento <> 0 Then
					cmd.Parameters("@No_Lancamento").Value = .NoLancamento
				Else
					cmd.Parameters("@No_Lancamento").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.NoLoteChequeTroco) Then
					cmd.Parameters("@No_LoteChequeTroco").Value = .NoLoteChequeTroco
				Else
					cmd.Parameters("@No_LoteChequeTroco").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.NoLoteLanContaGerencial) Then
					cmd.Parameters("@No_LoteLanContaGerencial").Value = .NoLoteLanContaGerencial
				Else
					cmd.Parameters("@No_LoteLanContaGerencial").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.NoOrdemLancFecDiario) Then
					cmd.Parameters("@No_OrdemLancFecDiario").Value = .NoOrdemLancFecDiario
				Else
					cmd.Parameters("@No_OrdemLancFecDiario").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoRecebimento <> 0 Then
					cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
				Else
					cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoReceita <> 0 Then
					cmd.Parameters("@No_Receita").Value = .NoReceita
				Else
					cmd.Parameters("@No_Receita").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoSaqueConBan <> 0 Then
					cmd.Parameters("@No_SaqueConBan").Value = .NoSaqueConBan
				Else
					cmd.Parameters("@No_SaqueConBan").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.VlLancamento) Then
					cmd.Parameters("@Vl_Lancamento").Value = .VlLancamento
				Else
					cmd.Parameters("@Vl_Lancamento").Value = Convert.DBNull
				End If

			End With

			' The insert runs only after all parameters are bound. Failures are wrapped exactly as
			' in the query methods.
			Try
				cmd.ExecuteNonQuery()

			Catch exc As SqlException
				Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
			Catch exc As Exception
				Throw exc
			End Try
		End With

	End Sub
	''' <summary>
	''' Updates an existing entry from the business object. It uses the same
	''' zero/MinValue/Nothing-to-NULL mapping as _incluir, so a field cleared to 0 in the object is
	''' written as NULL. It reports no affected-row count, so an update that matches no row
	''' completes silently.
	''' </summary>
	Private Sub _alterar(ByRef BDados As BancoDeDados, ByRef LanContaGerencialBO As LanContaGerencialBO) Implements ILanContaGerencialDAL._alterar
		With BDados
			' Builds a fresh command from _consultarSQLUpdate; its parameter names are identical
			' to the insert's, which is why the binding code below mirrors _incluir block for
			' block.
			Dim cmd As Common.DbCommand = Me._consultarComandoAtualizar(.Conexao)

			With LanContaGerencialBO
				If LanContaGerencialBO.CdCaixa <> 0 Then
					cmd.Parameters("@Cd_Caixa").Value = .CdCaixa
				Else
					cmd.Parameters("@Cd_Caixa").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdCentroDeResultado <> 0 Then
					cmd.Parameters("@Cd_CentroDeResultado").Value = .CdCentroDeResultado
				Else
					cmd.Parameters("@Cd_CentroDeResultado").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdConBan <> 0 Then
					cmd.Parameters("@Cd_ConBan").Value = .CdConBan
				Else
					cmd.Parameters("@Cd_ConBan").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdContaAReceber <> 0 Then
					cmd.Parameters("@Cd_ContaAReceber").Value = .CdContaAReceber
				Else
					cmd.Parameters("@Cd_ContaAReceber").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdContaDRE <> 0 Then
					cmd.Parameters("@Cd_ContaDRE").Value = .CdContaDRE
				Else
					cmd.Parameters("@Cd_ContaDRE").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdContaGerencial <> 0 Then
					cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
				Else
					cmd.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdDepositoCCBancaria <> 0 Then
					cmd.Parameters("@Cd_DepositoCCBancaria").Value = .CdDepositoCCBancaria
				Else
					cmd.Parameters("@Cd_DepositoCCBancaria").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdDevolucao <> 0 Then
					cmd.Parameters("@Cd_Devolucao").Value = .CdDevolucao
				Else
					cmd.Parameters("@Cd_Devolucao").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdEmprestimo <> 0 Then
					cmd.Parameters("@Cd_Emprestimo").Value = .CdEmprestimo
				Else
					cmd.Parameters("@Cd_Emprestimo").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdPagamento <> 0 Then
					cmd.Parameters("@Cd_Pagamento").Value = .CdPagamento
				Else
					cmd.Parameters("@Cd_Pagamento").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdPessoa <> 0 Then
					cmd.Parameters("@Cd_Pessoa").Value = .CdPessoa
				Else
					cmd.Parameters("@Cd_Pessoa").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdPessoaUsuaria <> 0 Then
					cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdProcessoContaGerencial <> 0 Then
					cmd.Parameters("@Cd_ProcessoContaGerencial").Value = .CdProcessoContaGerencial
				Else
					cmd.Parameters("@Cd_ProcessoContaGerencial").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdProduto <> 0 Then
					cmd.Parameters("@Cd_Produto").Value = .CdProduto
				Else
					cmd.Parameters("@Cd_Produto").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdResgateDeCheque <> 0 Then
					cmd.Parameters("@Cd_ResgateDeCheque").Value = .CdResgateDeCheque
				Else
					cmd.Parameters("@Cd_ResgateDeCheque").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdSequencialNota <> 0 Then
					cmd.Parameters("@Cd_SequencialNota").Value = .CdSequencialNota
				Else
					cmd.Parameters("@Cd_SequencialNota").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdTransferenciaBanco <> 0 Then
					cmd.Parameters("@Cd_TransferenciaBanco").Value = .CdTransferenciaBanco
				Else
					cmd.Parameters("@Cd_TransferenciaBanco").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.DtLancamento <> DateTime.MinValue Then
					cmd.Parameters("@Dt_Lancamento").Value = .DtLancamento
				Else
					cmd.Parameters("@Dt_Lancamento").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.FlIncluidoPorFecDiario) Then
					cmd.Parameters("@Fl_IncluidoPorFecDiario").Value = .FlIncluidoPorFecDiario
				Else
					cmd.Parameters("@Fl_IncluidoPorFecDiario").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.IcSincronizado) Then
					cmd.Parameters("@Ic_Sincronizado").Value = .IcSincronizado
				Else
					cmd.Parameters("@Ic_Sincronizado").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NmHistorico IsNot Nothing Then
					cmd.Parameters("@Nm_Historico").Value = .NmHistorico
				Else
					cmd.Parameters("@Nm_Historico").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoContasAPagar <> 0 Then
					cmd.Parameters("@No_ContasAPagar").Value = .NoContasAPagar
				Else
					cmd.Parameters("@No_ContasAPagar").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoDespesa <> 0 Then
					cmd.Parameters("@No_Despesa").Value = .NoDespesa
				Else
					cmd.Parameters("@No_Despesa").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoEntrada <> 0 Then
					cmd.Parameters("@No_Entrada").Value = .NoEntrada
				Else
					cmd.Parameters("@No_Entrada").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoLaCcBancariaChequeTroco <> 0 Then
					cmd.Parameters("@No_LaCcBancariaChequeTroco").Value = .NoLaCcBancariaChequeTroco
				Else
					cmd.Parameters("@No_LaCcBancariaChequeTroco").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoLancamento <> 0 Then
					cmd.Parameters("@No_Lancamento").Value = .NoLancamento
				Else
					cmd.Parameters("@No_Lancamento").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.NoLoteChequeTroco) Then
					cmd.Parameters("@No_LoteChequeTroco").Value = .NoLoteChequeTroco
				Else
					cmd.Parameters("@No_LoteChequeTroco").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.NoLoteLanContaGerencial) Then
					cmd.Parameters("@No_LoteLanContaGerencial").Value = .NoLoteLanContaGerencial
				Else
					cmd.Parameters("@No_LoteLanContaGerencial").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.NoOrdemLancFecDiario) Then
					cmd.Parameters("@No_OrdemLancFecDiario").Value = .NoOrdemLancFecDiario
				Else
					cmd.Parameters("@No_OrdemLancFecDiario").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoRecebimento <> 0 Then
					cmd.Parameters("@No_Recebimento").Value = .NoRecebimento
				Else
					cmd.Parameters("@No_Recebimento").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoReceita <> 0 Then
					cmd.Parameters("@No_Receita").Value = .NoReceita
				Else
					cmd.Parameters("@No_Receita").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoSaqueConBan <> 0 Then
					cmd.Parameters("@No_SaqueConBan").Value = .NoSaqueConBan
				Else
					cmd.Parameters("@No_SaqueConBan").Value = Convert.DBNull
				End If

				If Not IsDBNull(LanContaGerencialBO.VlLancamento) Then
					cmd.Parameters("@Vl_Lancamento").Value = .VlLancamento
				Else
					cmd.Parameters("@Vl_Lancamento").Value = Convert.DBNull
				End If

			End With

			Try
				cmd.ExecuteNonQuery()

			Catch exc As SqlException
				Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
			Catch exc As Exception
				Throw exc
			End Try
		End With
	End Sub
	''' <summary>
	''' Deletes the entry identified by the three-part key. Unlike the insert and update, a 0 here
	''' is sent as the value 0, not as NULL, so a key of 0 only matches rows whose column actually
	''' holds 0.
	''' </summary>
	Private Sub _excluir(ByRef BDados As BancoDeDados, _
	ByRef CdContaGerencial As Integer, _
	ByRef CdPessoaUsuaria As Integer, _
	ByRef NoLancamento As Integer) Implements ILanContaGerencialDAL._excluir
		With BDados
			Dim cmd As Common.DbCommand = Me._consultarComandoExcluir(.Conexao, CdContaGerencial, CdPessoaUsuaria, NoLancamento)

			' The values are assigned here from this method's own arguments, after the builder has
			' declared the parameters.
			cmd.Parameters("@Cd_ContaGerencial").Value = CdContaGerencial
			cmd.Parameters("@Cd_PessoaUsuaria").Value = CdPessoaUsuaria
			cmd.Parameters("@No_Lancamento").Value = NoLancamento

			Try
				cmd.ExecuteNonQuery()

			Catch exc As SqlException
				Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
			Catch exc As Exception
				Throw exc
			End Try
		End With
	End Sub
	''' <summary>
	''' Reports whether a row matching the non-zero filters exists. It runs the statement from
	''' _existeSQLSelect and inspects only the first column of the first row returned.
	''' </summary>
	Private Function _existe(ByRef BDados As BancoDeDados, _
	ByRef CdContaGerencial As Integer, _
	ByRef CdPessoaUsuaria As Integer, _
	ByRef NoLancamento As Integer) As Boolean Implements ILanContaGerencialDAL._existe

		' As in _consultar, only non-zero keys become parameters, so the generated text must refer
		' to exactly those.
		Dim sql As String = LanContaGerencialDALSQL._existeSQLSelect(CdContaGerencial, CdPessoaUsuaria, NoLancamento)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdContaGerencial <> 0 Then
			With cmd
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If NoLancamento <> 0 Then
			With cmd
				.Parameters.Add("@NoLancamento", SqlDbType.Int)
				.Parameters("@NoLancamento").Value = NoLancamento
			End With
		End If

		' ExecuteScalar's result is converted to String by late binding. If no row is returned,
		' ExecuteScalar gives Nothing, and VB string comparison treats Nothing as equal to
		' String.Empty, so the method returns False.
		Try
			Dim result As String = cmd.ExecuteScalar
			' Example: a row whose first column yields "1" gives True; no row at all gives False.
			If result <> String.Empty Then
				Return True
			Else
				Return False
			End If

		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function
	''' <summary>
	''' Returns the first column of the first row of _consultarSQLSelectIdentificador, converted to
	''' Integer. It passes no parameters and no filters.
	''' </summary>
	Private Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer Implements ILanContaGerencialDAL._consultarIdentificador

		Dim sql As String = LanContaGerencialDALSQL._consultarSQLSelectIdentificador
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		Try
			' The Object returned by ExecuteScalar is converted implicitly to the Integer return
			' type; a numeric result such as 41 comes back as 41.
			Return cmd.ExecuteScalar
		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function
	''' <summary>
	''' Returns the checksum number stored for the entry with the given key. It returns 0 when the
	''' query yields DBNull, and keys left at 0 are omitted from the parameters as in the other
	''' selects.
	''' </summary>
	Private Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
	ByRef CdContaGerencial As Integer, _
	ByRef CdPessoaUsuaria As Integer, _
	ByRef NoLancamento As Integer) As Integer Implements ILanContaGerencialDAL._obterNoCheckSum

		Dim sql As String = LanContaGerencialDALSQL._obterNoCheckSumSQLSelect(CdContaGerencial, CdPessoaUsuaria, NoLancamento)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdContaGerencial <> 0 Then
			With cmd
				.Parameters.Add("@CdContaGerencial", SqlDbType.Int)
				.Parameters("@CdContaGerencial").Value = CdContaGerencial
			End With
		End If

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		If NoLancamento <> 0 Then
			With cmd
				.Parameters.Add("@NoLancamento", SqlDbType.Int)
				.Parameters("@NoLancamento").Value = NoLancamento
			End With
		End If

		' The scalar is fetched once for the DBNull test. In the non-null case the statement is
		' executed a second time and that second result is the one returned.
		Try
			If IsDBNull(cmd.ExecuteScalar) Then
				Return 0
			Else
				Return cmd.ExecuteScalar
			End If

		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function
	''' <summary>
	''' Recomputes and stores the checksum of a single row, identified by the key fields of the
	''' business object. A zero key field is sent as DBNull, so the row must have all three key
	''' fields set to be matched by an equality test.
	''' </summary>
	Private Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanContaGerencialBO As LanContaGerencialBO) Implements ILanContaGerencialDAL._atualizarCheckSumDeRegistroPAF
		With BDados
			Dim cmd As Common.DbCommand = Me._obterComandoCheckSumDeRegistroPAF(.Conexao)

			With LanContaGerencialBO
				' Only these three fields of the business object are read; the other fields do not
				' affect which row is updated.
				If LanContaGerencialBO.CdContaGerencial <> 0 Then
					cmd.Parameters("@Cd_ContaGerencial").Value = .CdContaGerencial
				Else
					cmd.Parameters("@Cd_ContaGerencial").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.CdPessoaUsuaria <> 0 Then
					cmd.Parameters("@Cd_PessoaUsuaria").Value = .CdPessoaUsuaria
				Else
					cmd.Parameters("@Cd_PessoaUsuaria").Value = Convert.DBNull
				End If

				If LanContaGerencialBO.NoLancamento <> 0 Then
					cmd.Parameters("@No_Lancamento").Value = .NoLancamento
				Else
					cmd.Parameters("@No_Lancamento").Value = Convert.DBNull
				End If

			End With

			Try
				cmd.ExecuteNonQuery()

			Catch exc As SqlException
				Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
			Catch exc As Exception
				Throw exc
			End Try

		End With
	End Sub
	''' <summary>
	''' Runs the table-level checksum update with no parameters. It does not depend on the row-level
	''' update having run first, but the two are validated separately by the methods below.
	''' </summary>
	Private Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) Implements ILanContaGerencialDAL._atualizarCheckSumDeTabelaPAF
		With BDados
			Dim cmd As Common.DbCommand = Me._obterComandoAtualizarCheckSumDeTabelaPAF(.Conexao)

			Try
				cmd.ExecuteNonQuery()

			Catch exc As SqlException
				Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
			Catch exc As Exception
				Throw exc
			End Try
		End With
	End Sub
	''' <summary>
	''' Runs the table checksum validation query and returns True only when it yields 0. Example: a
	''' result of 0 gives True, and a result of 2 gives False.
	''' </summary>
	Private Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean Implements ILanContaGerencialDAL._validarCheckSumDeTabelaPAF

		Dim sql = LanContaGerencialDALSQL._selectValidarCheckSumDeTabelaPAFSQL
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		Dim _Validar As Boolean = False

		Try
			' The scalar is compared to 0 by late binding. Any non-zero count or value leaves
			' _Validar at its initial False.
			If cmd.ExecuteScalar = 0 Then
				_Validar = True
			End If

			Return _Validar
		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function
	''' <summary>
	''' Validates the checksum of one row. Key fields of 0 get no parameter at all here, unlike
	''' _atualizarCheckSumDeRegistroPAF, which sends DBNull for them. The validation text must
	''' therefore cope with parameters that are absent.
	''' </summary>
	Private Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LanContaGerencialBO As LanContaGerencialBO) As Boolean Implements ILanContaGerencialDAL._validarCheckSumDeRegistroPAF
		Dim sql = LanContaGerencialDALSQL._selectValidarCheckSumDeRegistroPAFSQL
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		Dim _Validar As Boolean

		With LanContaGerencialBO
			' Add returns the new parameter, so the value is set in the same statement; the
			' underscored names follow the validation SQL text.
			If LanContaGerencialBO.CdContaGerencial <> 0 Then
				cmd.Parameters.Add("@Cd_ContaGerencial", SqlDbType.Int).Value = .CdContaGerencial
			End If

			If LanContaGerencialBO.CdPessoaUsuaria <> 0 Then
				cmd.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int).Value = .CdPessoaUsuaria
			End If

			If LanContaGerencialBO.NoLancamento <> 0 Then
				cmd.Parameters.Add("@No_Lancamento", SqlDbType.Int).Value = .NoLancamento
			End If

		End With

		' _Validar starts as False, the default for Boolean, so only a scalar equal to 0 makes the
		' method return True.
		Try
			If cmd.ExecuteScalar = 0 Then
				_Validar = True
			End If

			Return _Validar
		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try
	End Function

	''' <summary>
	''' Runs a batch statement over one user's entries in a date range, with each bound left out
	''' when it is at its default. The function has no Return statement, so callers always receive
	''' Nothing; its effect lies only in the database.
	''' </summary>
	Private Function _atualizarLancamentosEmContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, _
	ByVal DtInicial As Date, ByVal DtFinal As Date) As Object Implements ILanContaGerencialDAL._atualizarLancamentosEmContaGerencial

		Dim sql As String = LanContaGerencialDALSQL._atualizarLancamentosEmContaGerencialSQL(CdPessoaUsuaria, DtInicial, DtFinal)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' The bounds are sent as SQL date, so any time-of-day part is dropped and the range is
		' compared by day.
		If DtInicial <> DateTime.MinValue Then
			With cmd
				.Parameters.Add("@DtInicial", SqlDbType.Date)
				.Parameters("@DtInicial").Value = DtInicial
			End With
		End If

		If DtFinal <> DateTime.MinValue Then
			With cmd
				.Parameters.Add("@DtFinal", SqlDbType.Date)
				.Parameters("@DtFinal").Value = DtFinal
			End With
		End If

		' The number of rows affected by ExecuteNonQuery is discarded.
		Try
			cmd.ExecuteNonQuery()
		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function

	''' <summary>
	''' Returns a reader over the summarized expense query for a user, a string identifier
	''' (DsSerieHD) and a date range. Each filter is bound only when set: a non-zero user, a
	''' non-empty string, and a date other than MinValue.
	''' </summary>
	Private Function _consultarDespesasSintetica(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, _
	ByVal DtInicial As Date, ByVal DtFinal As Date) As Common.DbDataReader Implements ILanContaGerencialDAL._consultarDespesasSintetica

		Dim sql As String = LanContaGerencialDALSQL._consultarDespesasSinteticaSQL(CdPessoaUsuaria, DsSerieHD, DtInicial, DtFinal)
		Dim cmd As New SqlCommand(sql, BDados.Conexao) 'SqlCommand

		If CdPessoaUsuaria <> 0 Then
			With cmd
				.Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
				.Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
			End With
		End If

		' Comparing with String.Empty in VB treats Nothing like an empty string, so both Nothing
		' and "" leave @DsSerieHD out.
		If DsSerieHD <> String.Empty Then
			With cmd
				.Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
				.Parameters("@DsSerieHD").Value = DsSerieHD
			End With
		End If

		If DtInicial <> DateTime.MinValue Then
			With cmd
				.Parameters.Add("@DtInicial", SqlDbType.Date)
				.Parameters("@DtInicial").Value = DtInicial
			End With
		End If

		If DtFinal <> DateTime.MinValue Then
			With cmd
				.Parameters.Add("@DtFinal", SqlDbType.Date)
				.Parameters("@DtFinal").Value = DtFinal
			End With
		End If

		' The caller owns the returned reader and must close it to free the connection.
		Try
			Return cmd.ExecuteReader
		Catch exc As SqlException
			Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
		Catch exc As Exception
			Throw exc
		End Try

	End Function

	''' <summary>
	''' Declared Friend so that other code in the assembly can call it directly as well as through
	''' the interface wrapper below. It returns a reader over the detailed expense rows, filtered by
	''' DsSerieHD and by account only when each is set.
	''' </summary>
	Friend Function _consultarDespesasAnalitica(ByRef BDados As BancoDeDados, ByVal DsSerieHD As String, ByVal CdContaGerencial As Integer) As Common.DbDataReader

		Dim sql As String = LanContaGerencialDALSQL._consultarDespesasAnaliticaSQL(DsSerieHD, CdContaGerencial)
		Dim cmd As New SqlCommand(sql, BDados.Conexao)

           If DsSerieHD <> String.Empty Then
               With cmd
                   .Parameters.Add("@DsSerieHD", SqlDbType.VarChar)
                   .Parameters("@DsSerieHD").Value = DsSerieHD
               End With
           End If

           If CdContaGerencial <> 0 Then
               With cmd
                   .Parameters.Add("@CdContaGerencial", SqlDbType.Int)
                   .Parameters("@CdContaGerencial").Value = CdContaGerencial
               End With
           End If

           Try
               Return cmd.ExecuteReader
           Catch exc As SqlException
               Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
           Catch exc As Exception
               Throw exc
           End Try

       End Function

       ''' <summary>
       ''' Implements the interface member by forwarding to the Friend method, so both routes run
       ''' identical code.
       ''' </summary>
       Private Function _consultarDespesasAnalitica_InterfaceIlanContaGerencialDAL(ByRef BDados As BancoDeDados, ByVal DsSerieHD As String, ByVal CdContaGerencial As Integer) As Common.DbDataReader Implements ILanContaGerencialDAL._consultarDespesasAnalitica

           Return _consultarDespesasAnalitica(BDados, DsSerieHD, CdContaGerencial)

       End Function

       ''' <summary>
       ''' Deletes entries selected by user and entry number. A filter at 0 is not bound, so the
       ''' text from _excluirLancamentoContaGerencialSQL must reference only the parameters that are
       ''' present.
       ''' </summary>
       Private Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) Implements ILanContaGerencialDAL._excluirLancamentoContaGerencial

           Dim sql As String = LanContaGerencialDALSQL._excluirLancamentoContaGerencialSQL
           Dim cmd As New SqlCommand(sql, BDados.Conexao)

           If CdPessoaUsuaria <> 0 Then
               With cmd
                   .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                   .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If

           ' Example: CdPessoaUsuaria = 3 and NoEntrada = 0 bind only @CdPessoaUsuaria.
           If NoEntrada <> 0 Then
               With cmd
                   .Parameters.Add("@NoEntrada", SqlDbType.Int)
                   .Parameters("@NoEntrada").Value = NoEntrada
               End With
           End If

           Try
               cmd.ExecuteNonQuery()
           Catch exc As SqlException
               Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
           Catch exc As Exception
               Throw exc
           End Try

       End Sub

       ''' <summary>
       ''' Deletes the entries tied to one receivable for a user, with the same rule that 0 means
       ''' the parameter is not bound.
       ''' </summary>
       Private Sub _excluirLancamentoContaGerencialContaAReceber(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) Implements ILanContaGerencialDAL._excluirLancamentoContaGerencialContaAReceber

           Dim sql As String = LanContaGerencialDALSQL._excluirLancamentoContaGerencialContaAReceberSQL
           Dim cmd As New SqlCommand(sql, BDados.Conexao)

           If CdPessoaUsuaria <> 0 Then
               With cmd
                   .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                   .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If

           If CdContaAReceber <> 0 Then
               With cmd
                   .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                   .Parameters("@CdContaAReceber").Value = CdContaAReceber
               End With
           End If

           Try
               cmd.ExecuteNonQuery()
           Catch exc As SqlException
               Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
           Catch exc As Exception
               Throw exc
           End Try

       End Sub

       ''' <summary>
       ''' Runs the receivable-linked insert statement for a user and receivable; parameters are
       ''' bound only for non-zero values, and no result is returned to the caller.
       ''' </summary>
       Private Sub _incluirLancamentoContaGerencialContaAReceber(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) Implements ILanContaGerencialDAL._incluirLancamentoContaGerencialContaAReceber

           Dim sql As String = LanContaGerencialDALSQL._incluirLancamentoContaGerencialContaAReceberSQL
           Dim cmd As New SqlCommand(sql, BDados.Conexao)

           If CdPessoaUsuaria <> 0 Then
               With cmd
                   .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                   .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If

           If CdContaAReceber <> 0 Then
               With cmd
                   .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                   .Parameters("@CdContaAReceber").Value = CdContaAReceber
               End With
           End If

           Try
               cmd.ExecuteNonQuery()
           Catch exc As SqlException
               Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
           Catch exc As Exception
               Throw exc
           End Try

       End Sub

       ''' <summary>
       ''' Returns the scalar produced by the statement it runs, converted implicitly to Decimal,
       ''' for the given user and receivable filters.
       ''' </summary>
       Private Function _somarLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdContaAReceber As Integer) As Decimal Implements ILanContaGerencialDAL._somarLancamentoContaGerencial

           Dim sql As String = LanContaGerencialDALSQL._incluirLancamentoContaGerencialContaAReceberSQL
           Dim cmd As New SqlCommand(sql, BDados.Conexao)

           If CdPessoaUsuaria <> 0 Then
               With cmd
                   .Parameters.Add("@CdPessoaUsuaria", SqlDbType.Int)
                   .Parameters("@CdPessoaUsuaria").Value = CdPessoaUsuaria
               End With
           End If

           If CdContaAReceber <> 0 Then
               With cmd
                   .Parameters.Add("@CdContaAReceber", SqlDbType.Int)
                   .Parameters("@CdContaAReceber").Value = CdContaAReceber
               End With
           End If

           Try
               ' The Object from ExecuteScalar is converted implicitly to Decimal on return; a
               ' numeric result such as 150.75 is returned unchanged.
               Return cmd.ExecuteScalar
           Catch exc As SqlException
               Throw New ExecuteSqlException(BriviLio.Valor.Comum.Conversor.ParaString.MergeSqlEParametro(cmd, exc), exc)
           Catch exc As Exception
               Throw exc
           End Try

       End Function

   End Class
