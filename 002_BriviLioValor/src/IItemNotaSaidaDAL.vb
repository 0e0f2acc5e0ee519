' Declares the data-access contract for outgoing-invoice items, addressed by CdPessoaUsuaria,
' CdTipoNF, NoItem and NoNota. Alongside the usual lookup, write and checksum members, it declares
' queries for pending sales scoped by computer serial and name. It also covers invoice-wide
' maintenance, such as unlinking, reordering, moving between cash registers and repricing, plus
' date-bounded consistency readers. Record writes pass an ItemNotaSaidaBO, and every DbDataReader
' returned must be closed by the caller.
Imports System.Data.Common

Public Interface IItemNotaSaidaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' CdProduto and CdAbastecimento are filters only; neither appears in the four-part key used by
	''' _obter, _excluir or _existe. Omitted filters arrive as 0.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoNF As Byte = 0, Optional ByVal NoItem As Integer = 0, Optional ByVal NoNota As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdAbastecimento As Integer = 0) As DbDataReader
	''' <summary>
	''' The computer serial and name are required, while caixa, item and invoice are optional and
	''' default to 0. The pending-sale lookup is therefore always tied to one computer.
	''' </summary>
	Function _consultaVendaPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Byte, ByVal DsSerieComputador As String, ByVal NmComputador As String, Optional ByVal CdCaixa As Integer = 0, Optional ByVal NoItem As Integer = 0, Optional ByVal NoNota As Integer = 0) As DbDataReader
	Function _consultaVendaPendenteDeImportacaoXML(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Byte, ByVal DsSerieComputador As String, ByVal NmComputador As String, ByVal NoNota As Integer) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoItem As Integer, ByRef NoNota As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO)

	''' <summary>
	''' This and _excluirItemNotaSaida at the later declaration share an identical signature, so
	''' callers choose between them by name alone.
	''' </summary>
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoItem As Integer, ByRef NoNota As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoItem As Integer, ByRef NoNota As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoItem As Integer, ByRef NoNota As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemNotaSaidaBO As ItemNotaSaidaBO) As Boolean

	''' <summary>
	''' CdTipoNF is declared Integer here and in several later members, but Byte in the key-based
	''' members. A Byte value widens implicitly, while an Integer above 255 cannot be passed to the
	''' Byte forms without OverflowException.
	''' </summary>
	Sub _desvincularAbastecimentoEKardexDoItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoNota As Integer, ByVal CdTipoNF As Integer)
	Function _obterNoItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoNota As Integer, ByVal CdTipoNF As Integer) As Integer

	Function _obterNmClienteDaNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As String

	Sub _excluirItemNotaSaida(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoItem As Integer, ByRef NoNota As Integer)

	''' <summary>
	''' This variant replaces NoItem with CdProduto in the address, so it targets items by product
	''' within one invoice rather than by item number.
	''' </summary>
	Sub _excluirItemNotaSaida05(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef CdProduto As Integer, ByRef NoNota As Integer)

	Function _consultaVendaPendenteSemItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal DsSerieComputador As String, ByVal NmComputador As String) As DbDataReader

	Sub _mudaVendaNotaSaidaDeCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal CdCaixaAtual As Integer, ByVal NoNota As Integer)
	''' <summary>
	''' ListNota is a single String rather than an array, so several invoices reach the
	''' implementation in whatever text form the caller builds.
	''' </summary>
	Function _obterItensDeNfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal ListNota As String) As DbDataReader

	Sub _alterarPrecoDeVendaDoItemNota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoItem As Integer, ByVal VlPrecoVenda As Decimal)
	''' <summary>
	''' This has the same parameter list and Decimal result as
	''' IItemEmpenhoDAL._consultarQtEmpenhoPendenteProduto, so callers can query both quantities
	''' with one set of values.
	''' </summary>
	Function _consultarQtVendaPendenteProduto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal IdEmpenho As String) As Decimal

	Function _consultarNotaDeFaturamentoSeExistir(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer

	Sub _ordernarItensDaItemNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer)

	Function _obterVlUnitTabelaNoItemDaNota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoItem As Integer) As Decimal

	''' <summary>
	''' The DtInicial and DtFinal range is the only scope besides the user, so one call covers every
	''' invoice item the implementation matches in that span.
	''' </summary>
	Sub _atualizarComissao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date)

	Function _itemNotaSaidaSemKardex(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As DbDataReader

	Function _itemNotaSaidaCombustivelSemAbastecimentoCorrespondente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As DbDataReader

	Function _quantidadeBaixaEAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As DbDataReader

End Interface
