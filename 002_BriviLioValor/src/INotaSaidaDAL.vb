' Declares the data-access contract for outgoing notes. Every member takes the shared BancoDeDados
' by reference as its first argument. Queries hand back either a forward-only DbDataReader or a
' single scalar value. Many members identify a note by CdPessoaUsuaria, CdTipoNF and NoNota, but
' the order of these arguments and the type of CdTipoNF vary from member to member. Reads go
' through _consultar and _obter, writes through _incluir and _alterar with a NotaSaidaBO, and
' integrity checks through the PAF checksum members. Every implementing class must match each
' signature exactly.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Interface INotaSaidaDAL

    ''' <summary>
    ''' The identifier members below it receive only the connection object, but this one is also
    ''' scoped by CdPessoaUsuaria and CdTipoNF. Both are passed by value, so an implementation
    ''' cannot alter the caller's variables.
    ''' </summary>
    Function _consultarIdentificadorNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer) As Integer
    ''' <summary>
    ''' The six members from here to _consultarIdentificadorDaRemessa take only BDados, so the
    ''' Integer they return cannot depend on any user, note type or note number supplied by the
    ''' caller.
    ''' </summary>
    Function _consultarSequencialNota(ByRef BDados As BancoDeDados) As Integer
    Function _consultarIdentificadorDaVenda(ByRef BDados As BancoDeDados) As Integer
    Function _consultarIdentificadorDaCaixaVenda(ByRef BDados As BancoDeDados) As Integer
    Function _consultarIdentificadorDaCartao(ByRef BDados As BancoDeDados) As Integer
    Function _consultarIdentificadorDaReceverAEnviar(ByRef BDados As BancoDeDados) As Integer
    Function _consultarIdentificadorDaRemessa(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Takes 19 optional filters by position, and several of them share a type, so named arguments
    ''' (NoNota:=...) are safer than counting commas. An implementation receives the same value
    ''' whether a filter was omitted or passed as its default, so an explicit 0, "", False or
    ''' Nothing date cannot be told apart from no filter at all; a Nothing Date is
    ''' DateTime.MinValue. NoStatusNFe and IcFazerEntrega default to -1, and IcFazerEntrega is an
    ''' Integer here but a Boolean in the update members below.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoNF As Integer = 0, Optional NoNota As Integer = 0, Optional DsChaveNfe As String = "", Optional DsChaveNfeOrigem As String = "", Optional DtEmissaoInicial As Date = Nothing, Optional DtEmissaoFinal As Date = Nothing, Optional NoStatusNFe As Integer = -1, Optional NmPessoaDestinatario As String = "", Optional CdCgcCpf As String = "", Optional IcNotaFiscalPendenteDeEnvioParaSefaz As Boolean = False, Optional IcNotaComXML As Boolean = False, Optional IcNotaEnviadaValidadaNoSefaz As Boolean = False, Optional IcFazerEntrega As Integer = -1, Optional DsListNotaSaida As String = "", Optional DsStatusNFe As String = "", Optional CdOperacao As Integer = 0, Optional CdCaixa As Integer = 0, Optional NoTop As Integer = 0) As DbDataReader

    ''' <summary>
    ''' Overlaps _consultar, but the shared filters sit in different positions (CdCaixa is ninth
    ''' here and eighteenth there) and the person filter is named NmPessoa, so a positional call
    ''' cannot be copied between the two.
    ''' </summary>
    Function _consultarNfe(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = 0, Optional CdTipoNF As Integer = 0, Optional NoNota As Integer = 0, Optional DsChaveNfe As String = "", Optional DtEmissaoInicial As Date = Nothing, Optional DtEmissaoFinal As Date = Nothing, Optional NoStatusNFe As Integer = -1, Optional NmPessoa As String = "", Optional CdCaixa As Integer = 0, Optional IcNotaEnviadaValidadaNoSefaz As Boolean = False, Optional DsSerieHD As String = "", Optional NmComputador As String = "") As DbDataReader

    ''' <summary>
    ''' _obter, _excluir, _existe, _obterNoCheckSum, _obterCdSequencialNota and _obterCaixaDaNota
    ''' take the key by reference with CdTipoNF as a Byte, so the note type must fit in 0 to 255.
    ''' Most other members take it as an Integer by value. Because the key is ByRef, an
    ''' implementation may also overwrite the caller's key variables.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As DbDataReader

    ''' <summary>
    ''' The whole NotaSaidaBO goes in by reference, so an implementation may change its properties
    ''' or even replace the caller's object. _alterar and the two record-level PAF members share
    ''' this parameter shape.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NotaSaidaBO As NotaSaidaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NotaSaidaBO As NotaSaidaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer)

    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Integer

    ''' <summary>
    ''' Takes no CdPessoaUsuaria, and _obterRelacaoDeCupons below takes only NoNota, so neither
    ''' receives the user from the caller the way the key-triple members do.
    ''' </summary>
    Function _obterObservacoes(ByRef BDados As BancoDeDados, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _obterRelacaoDeCupons(ByRef BDados As BancoDeDados, NoNota As Integer) As DbDataReader

    Function _obterRelacaoDeCuponsXML(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoNota As Integer) As DbDataReader

    ''' <summary>
    ''' In the four PAF checksum members, the record pair works from a NotaSaidaBO, the table pair
    ''' takes nothing but BDados, and each validator returns a Boolean. The same four signatures
    ''' recur in the other DAL interfaces that declare PAF checksums.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaSaidaBO As NotaSaidaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaSaidaBO As NotaSaidaBO) As Boolean

    Sub _atualizarInformacaoImpostosNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)

    Sub _atualizarCstENaturezaPisCofins(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)

    Sub _gerarRegistroDeSaidaDeNotaFiscal(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, IcCancelada As Boolean)

    Sub _totalizarNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)

    ''' <summary>
    ''' NoAndamentoVenda is typed as Enumerador.NoAndamentoVenda here but as a plain Integer in
    ''' _atualizarAndamentoNotaDeSaida and _consultaNotaSaidaPendente. Passing the enum to those
    ''' members widens, while passing an Integer here narrows.
    ''' </summary>
    Sub _atualizarAndamentoVenda(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, NoAndamentoVenda As Enumerador.NoAndamentoVenda)

    Function _ObterFormaDePagamento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    ''' <summary>
    ''' Seven arguments are required and eight are optional. When omitted, NoStatusNFe arrives as
    ''' the enum's zero value, CdContaAReceber as -1, DtLimiteTransmissaoNf as DateTime.MinValue and
    ''' the text arguments as empty strings. IcLimparDtLimiteTransmissaoNf travels separately from
    ''' the date. The spelling CdTipoNf still binds to a named CdTipoNF because VB names ignore
    ''' case.
    ''' </summary>
    Sub _atualizarAndamentoNotaDeSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNf As Integer, NoNota As Integer, DsMotivoRejeicao As String, IcCancelada As Boolean, NoAndamentoVenda As Integer, Optional DsChaveNfe As String = "", Optional DsProtocoloNfe As String = "", Optional NoStatusNFe As Enumerador.StatusNFE = Nothing, Optional CdContaAReceber As Integer = -1, Optional DtLimiteTransmissaoNf As DateTime = Nothing, Optional IcLimparDtLimiteTransmissaoNf As Boolean = False, Optional DsProtocoloCancelamento As String = "")

    ''' <summary>
    ''' Identifies the terminal by CdCaixa plus the DsSerieComputador and NmComputador strings, and
    ''' returns one Integer rather than a reader. _consultaSeExisteVendaPentende and _validacaoCaixa
    ''' receive the same pair of strings.
    ''' </summary>
    Function _consultaNotaSaidaPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, CdCaixa As Integer, DsSerieComputador As String, NmComputador As String, NoAndamentoVenda As Integer) As Integer

    ''' <summary>
    ''' The order is CdPessoaUsuaria, NoNota, CdTipoNF here, as in
    ''' _atualizarDestinatarioComValorQueEstaEmCdPessoa and
    ''' _corrigirErroRecebimentoTEFQueEstaComo197. _excluirRecebimentoDeNFCeAlteradaOuExcluida puts
    ''' CdTipoNF before NoNota. All three are Integer, so a swapped positional call still compiles.
    ''' </summary>
    Sub _excluirRecebimentoDeNFCeCancelada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoNota As Integer, CdTipoNF As Integer)

    ''' <summary>
    ''' These three checks return a DbDataReader rather than a Boolean, so the answer has to be read
    ''' from the returned rows. They take CdTipoNF as a Byte by value.
    ''' </summary>
    Function _verificaSeValorDoRecebimentoComValorDaNotaFiscal(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Byte, NoNota As Integer) As DbDataReader

    Function _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Byte, NoNota As Integer) As DbDataReader

    Function _VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Byte, NoNota As Integer) As DbDataReader

    Sub _excluirItemNotaSaidaETrocarCaixaDaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdCaixa As Integer)

    Sub _trocarCaixaDaNotaSaidaAnteriorParaCaixaAtual(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdCaixa As Integer)

    ''' <summary>
    ''' CdTransportador arrives as -1 when omitted.
    ''' </summary>
    Sub _atualizaIcIntregarNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, IcFazerEntrega As Boolean, Optional CdTransportador As Integer = -1)

    Sub _atualizaClienteNaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdPessoa As Integer, IcFazerEntrega As Boolean, IcParaViagem As Boolean, NoTipoPessoa As Integer)

    Function _consultarSequencialNoSenhaChamadaCliente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Integer

    Sub _excluirRecebimentoDeNFCeAlteradaOuExcluida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)

    Sub _ratearDescontaNoItemNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, VlDesconto As Decimal)

    Sub _atualizaAndamentoEntregaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, NoAndamentoEntrega As Enumerador.NoAndamentoEntrega)

    Function _obterNomeDoEntragadorNoPedido(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As String

    Sub _salvarXML(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, DsArquivoXML As String)

    Function _consultarNotaDeContaAReceber(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, CdContaAReceber As Integer) As DbDataReader

    ''' <summary>
    ''' Lists arrive as a single String rather than a collection: DsListNotaSaida here,
    ''' ListNoNotaNfce in _associarNfANFCe and DsListNoNotas in _alterarNFCeParaNaoFaturada. Every
    ''' argument here is required, unlike the filters of _consultar.
    ''' </summary>
    Function _consultarNfceSemEmissaoDeNfe(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdProduto As Integer, DtEmissaoInicial As Date, DtEmissaoFinal As Date, CdCliente As Integer, NoNota As Integer, IcVendaAcredito As Boolean, DsListNotaSaida As String) As DbDataReader

    Function _consultarNfceAFaturar(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtEmissaoInicial As Date, DtEmissaoFinal As Date, DtFaturamento As Date, CdCliente As Integer, NoNota As Integer) As DbDataReader

    Function _consultarNFCeParaFaturamentoAutomatico(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtFaturamento As Date, CdGrupoCliente As Integer) As DbDataReader

    Sub _associarNfANFCe(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, ListNoNotaNfce As String)

    Sub _associarNFeDaFaturaNaNFCe(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoNFe As Integer, NoNFCe As Integer, NoItemNFce As Integer)

    Function _obterDiferencaPrecoTabelaNoItemNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal

    Function _obterQuantidadePontosFidelidade(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal

    ''' <summary>
    ''' Declared as a Function returning Integer, as is _incluirPontoProgramaFidelidadePorPlaca, so
    ''' each of these two hands a value back to the caller.
    ''' </summary>
    Function _atualizaSaldoLancamentoPontoProgramaFidelidade(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdContaFidelidade As Integer) As Integer

    Function _incluirPontoProgramaFidelidadePorPlaca(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdFuncionario As Integer, CdVeiculo As String, QtPontos As Decimal) As Integer

    Sub _desvincularNotaFaturadas(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)

    Sub _alterarNotaParaFaturada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdContaAReceber As Integer)

    Sub _alterarNFCeParaNaoFaturada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, DsListNoNotas As String)

    Function _obterSituacaoDoCaixaDaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer

    Function _verificaSeExisteCombustivelNaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer

    ''' <summary>
    ''' CdCliente is a String here, while _consultarNfceSemEmissaoDeNfe, _consultarNfceAFaturar and
    ''' _existeAcumuloDePontaoParaEsseVeiculoOuClienteNessaData take it as an Integer. CdVeiculo is
    ''' a String in every member that has it.
    ''' </summary>
    Sub _atualizarVendedorNaNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdVeiculo As String, CdCliente As String, CdVendedor As Integer, NoKm As Integer, NmObservacao As String)

    Function _existeAcumuloDePontaoParaEsseVeiculoOuClienteNessaData(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtEmissao As Date, CdCliente As Integer, CdVeiculo As String) As Integer

    Function _existeBrindeParaEsseVeiculoNessaData(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtEmissao As Date, NoNota As Integer, CdVeiculo As String) As Integer

    Sub _incluirBrindeConcedido(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)

    Function _obterHaverEmitidoParaImpressao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _obterVlPermitidoPorNota(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal

    Function _houveAcumuloCashbackBeblue(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Boolean

    Function _obterCdSequencialNota(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Integer

    Function _obterCaixaDaNota(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As Integer

    Function _validacaoCaixa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer, DsSerieComputado As String, NmComputador As String) As DbDataReader

    Function _verificaSePodeIncluirItemNaNota(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Boolean

    Function _consultarQtVendidaPorCentroDeCusto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCliente As Integer, CdCentroDeCustoCliente As Integer, CdProduto As Integer) As Decimal

    Function _consultarVenda(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _consultarNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _consultarNotaSaidaCancelada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _consultarNotaSaidaInutilizada(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _consultarCaixaVenda(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _consultarCaixaSangria(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdSangria As Integer) As DbDataReader

    Function _consultarCaixaSuprimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoRecebimento As Integer) As DbDataReader

    Function _consultarCaixaVendaACredito(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _consultarCartao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    Function _consultarAReceberEnvia(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As DbDataReader

    ''' <summary>
    ''' Besides the note key, it receives two required strings chosen by the caller, Nmtabela and
    ''' NmCampoChave.
    ''' </summary>
    Function _consultarRemesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, Nmtabela As String, NmCampoChave As String) As DbDataReader

    Function _recriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Integer

    Function _consultarVendaCartao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtEmissao As Date) As DbDataReader

    Sub _atualizarDestinatarioComValorQueEstaEmCdPessoa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoNota As Integer, CdTipoNF As Integer)

    Function _consultaSeExisteVendaPentende(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, DsSerieComputador As String, NmComputador As String) As Integer

    Function _verificaSeExisteValorRecebimentoTEF(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal

    Sub _excluirRecebimentos(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)

    Function _recebimentosETrocoNfce(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer) As DbDataReader

    Sub _corrigirUltimoItemComoDuplicacaoDoPenultimo(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdCaixa As Integer)

    Sub _corrigirErroRecebimentoTEFQueEstaComo197(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoNota As Integer, CdTipoNF As Integer)

    Function _consultarDataUltimaNotaEmitida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer) As Date
End Interface
