' Declares the data-access contract for incoming-invoice items, addressed by CdPessoaUsuaria,
' NoEntrada and NoItem. Besides the usual lookup, write and checksum members, it groups
' whole-invoice operations keyed by user and NoEntrada. These cover next-item number, item
' listing, pricing, sequence repair and reporting readers. Several of those readers take only the
' invoice key, so they work over all items of one invoice at once.
Imports System.Data.Common

Public Interface IItemNotaEntradaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' _consultar accepts CdProdutoItem as a filter, but _obter, _excluir and _existe use only
	''' user, invoice and item number. The product is not part of the key.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProdutoItem As Integer = 0, Optional ByVal NoEntrada As Integer = 0, Optional ByVal NoItem As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoItem As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoItem As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoItem As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoEntrada As Integer, ByRef NoItem As Integer) As Integer

	Function _obterKardexItemNotaEntrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer, ByVal NoItem As Integer) As Integer

	''' <summary>
	''' This reader query and the procedure below it both work on one whole invoice identified by
	''' user and NoEntrada. The Sub returns nothing, so callers learn the outcome only by reading
	''' the data back.
	''' </summary>
	Function _consultarItemNotaEntradaVlUnitNota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader
	Sub _atualizarPrecoFinalNoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaEntradaBO As ItemNotaEntradaBO) As Boolean

	Function _obterNoItemNotaEntrada(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Integer

	''' <summary>
	''' DtFechamento is the only filter besides the user, so the reader spans every invoice matched
	''' by that date rather than a single NoEntrada.
	''' </summary>
	Function _itemNotaEntradaSemKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As DbDataReader

	Function _notaEntradaTemCombustivel(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Boolean

	''' <summary>
	''' CdPessoaUsuaria and NoEntrada carry no modifier, which VB treats as ByVal. They behave like
	''' the explicit ByVal parameters of the neighbouring members.
	''' </summary>
	Function _itensAgrupadoPorCombustivel(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As DbDataReader
	Function _itens(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader

	Function _existeRateioFreteCRTCNosItens(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As Boolean

	Function _quantidadeItemENumeroItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader
	Function _consultarNotaComItemForaDaSequencia(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader

	''' <summary>
	''' Both the current NoItem and the replacement NoItemNovo are passed ByVal. Because NoItem is
	''' part of the record key, callers must use NoItemNovo to address the item afterwards.
	''' </summary>
	Sub _corrigirNumeroDoItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer, ByVal NoItem As Integer, ByVal NoItemNovo As Integer)

	Function _maximoCfop(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader
End Interface
