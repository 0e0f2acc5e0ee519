' Declares data access for TEF transactions identified by the user company and a transaction
' number. It covers generic reads and writes plus transaction-specific members for inserting and
' updating with loose ByVal values, handling cancellation, unlinking a receipt, checking
' pre-receipts and abastecimentos per cashier, and bulk-updating older pending rows. Most of these
' transaction-specific members take scalar parameters instead of a TransacaoTEFBO.
Imports System.Transactions
Imports Boleto

Public Interface ITransacaoTEFDAL		
	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' IcTransacaoTEFDeCancelamentoIsNULL and IcTop5 are Booleans defaulting to False, unlike the
	''' -1 Integer flags elsewhere. Parameters without an explicit modifier, such as VlTransacao,
	''' are ByVal in Visual Basic.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoBinCartao As Integer = 0, Optional ByVal NoTransacaoTEF As Integer = 0, Optional VlTransacao As decimal = 0, Optional ByVal NoAndamentoTransacaoTEF As Integer = 0, Optional IcTransacaoTEFDeCancelamentoIsNULL As Boolean = False, Optional ByVal IcTop5 As Boolean = false) As System.Data.Common.DbDataReader
	Function _consultarTransacaoTEFDePreAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As System.Data.Common.DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As System.Data.Common.DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef TransacaoTEFBO As TransacaoTEFBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef TransacaoTEFBO As TransacaoTEFBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransacaoTEF As Integer) As Integer
	''' <summary>
	''' Unlike _incluir, this insert returns an Integer and takes every value ByVal, so nothing the
	''' caller passes can be written back.
	''' </summary>
	Function _incluirTransacaoTEF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoTransacaoTEF As Integer, ByVal NoAndamentoTransacaoTEF As Integer, ByVal VlTransacao As decimal, ByVal HrTransacaoLocal As Date, ByVal CdAbastecimento As Integer, ByVal NoRecebimento As Integer, ByVal CdCaixa As Integer, ByVal IcPreRecebimento As Boolean) As Integer 
	''' <summary>
	''' The three text arguments default to empty strings, so an update may leave out the operator
	''' message and both print texts.
	''' </summary>
	Sub _updateTransacaoTEF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoTransacaoTEF As Integer, ByVal NoAndamentoTransacaoTEF As Integer, ByVal VlTransacao As decimal, ByVal HrTransacaoLocal As Date, Optional DsMensagemOperador As String = "", Optional DsImpressaoVia1 As string = "", Optional DsImpressaoVia2 As string = "")
	Sub _cancelarTransacaoInicialComBaseNaTransacaoDeCancelamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoTransacaoTEF As Integer, NoTransacaoCancelada As Integer, ByVal NmRede As String, ByVal NoBinCartao As Integer, VlTransacao As Decimal,	DtTransacao As Date)
	Function _oberRecebimentoTEFSeExistir(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As System.Data.Common.DbDataReader
	''' <summary>
	''' Returns a String rather than a reader or a Boolean, and its scope is set by user company and
	''' cashier.
	''' </summary>
	Function _errosTransacaoPreRecebimentoTefNaoVinculadoNfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
	Sub _desvincularRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer)
	''' <summary>
	''' Takes no user company or other key, so none of its parameters narrows which rows it touches.
	''' </summary>
	Sub _AtualiazarTransacoesPenteParaNegadaComMasDeDoisDias(ByRef BDados As BancoDeDados)	
	Function _verificarSeAbastecimentoJaEstaEmUmaTransacao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As integer, ByVal CdAbastecimento As integer) As Boolean		
End Interface
