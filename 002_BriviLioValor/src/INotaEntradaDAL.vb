''' <summary>
''' Declares the data-access contract for incoming invoices, keyed by supplier, user, invoice type
''' and invoice number. Alongside the usual query, read, write, existence and checksum methods, it
''' covers NF-e progress updates and price and ICMS-ST recalculation. It also covers
''' management-account ledger entries, payable and expense totals, and consistency checks. Several
''' methods key on NoEntrada or NoDespesa instead of the four-part key. Readers are returned open
''' for the caller to close.
''' </summary>
Public Interface INotaEntradaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Unlike the other identifier lookup, this one takes the user and invoice type ByVal, so the
    ''' result can depend on them.
    ''' </summary>
    Function _consultarIdentificadorNotaSaida(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer) As Integer
    ''' <summary>
    ''' Date bounds default to Nothing, which in Visual Basic is Date.MinValue, and the other
    ''' filters default to 0 or the empty string. An unset bound and a real minimum date therefore
    ''' look the same.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdFornecedor As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdTipoNF As Integer = 0, _
                        Optional DsChaveNfe As String = "", _
                        Optional DtEmissaoInicial As Date = Nothing, _
                        Optional DtEmissaoFinal As Date = Nothing, _
                        Optional DtEntregaInicial As Date = Nothing, _
                        Optional DtEntregaFinal As Date = Nothing, _
                        Optional DtSaidaInicial As Date = Nothing, _
                        Optional DtSaidaFinal As Date = Nothing, _
                        Optional NoDespesa As Integer = 0, _
                        Optional NoEntrada As Integer = 0, _
                        Optional NoNota As Integer = 0, _
                        Optional NoTipoEntrada As Integer = 0, _
                        Optional NmFornecedor As String = "", _
                        Optional CdTransportador As Integer = 0, _
                        Optional CdCgcCpf As String = "") As Data.Common.DbDataReader
    ''' <summary>
    ''' Key order is supplier, user, invoice type, number, and the same order is used by _excluir,
    ''' _existe, _obterNoCheckSum and the operation-type count.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NotaEntradaBO As NotaEntradaBO) As Boolean
    ''' <summary>
    ''' This takes the four-part key ByRef like the other keyed methods and returns an Integer.
    ''' </summary>
    Function _obterQtTipoOperacaoItemNotaEntrada(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Integer, ByRef NoNota As Integer) As Integer
    ''' <summary>
    ''' Only the user, invoice number and rejection reason are required. NoStatusNFe defaults to
    ''' Nothing, which is the enum's zero value, so an omitted status and a zero-valued status look
    ''' the same.
    ''' </summary>
    Sub _atualizarAndamentoNotaDeEntrada(ByRef BDados As BancoDeDados,
                                         CdPessoaUsuaria As Integer,
                                         NoNota As Integer,
                                         DsMotivoRejeicao As String,
                                         Optional DsChaveNfe As String = "",
                                         Optional DsProtocoloNfe As String = "",
                                         Optional DsProtocoloCancelamento As String = "",
                                         Optional NoStatusNFe As Comum.Enumerador.StatusNFE = Nothing)
    ''' <summary>
    ''' This takes a user and a date range ByVal and returns an open reader.
    ''' </summary>
    Function _registro88STITNFS(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader
    Function _obterPrecoNota(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' This is keyed by user and NoEntrada rather than the four-part invoice key.
    ''' </summary>
    Sub _atualizarValorUnitarioFinal(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer)
    Function _ItemNotaEntradaKardexDivergente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoEntrada As Integer, CdFornecedor As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' No return type is declared, so the method returns Object.
    ''' </summary>
    Function _atualizarIcmsStNoProduto(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoEntrada As Integer, CdFornecedor As Integer)
    ''' <summary>
    ''' Include, sum and delete for management-account entries share the key of user and NoEntrada.
    ''' </summary>
    Sub _incluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer)
    Function _somarLancamentoContaGerencial(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Decimal
    Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer)
    Function _registroDeSaidaInconsistente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' CdOperacao narrows the sum to the items of one operation within the entry.
    ''' </summary>
    Function _obterValorItemPorOperacao(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer, CdOperacao As Integer) As Decimal
    ''' <summary>
    ''' This total uses supplier, type and number with the user, while the next two key on NoDespesa
    ''' instead.
    ''' </summary>
    Function _valorTotalContasAPagar(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdFornecedor As Integer, CdTipoNF As Integer, NoNota As Integer) As Decimal
    Function _valorTotalContasAPagarDeDespesa(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoDespesa As Integer) As Decimal
    Function _valorTotalDeDespesaPagaPeloCaixaGeral(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoDespesa As Integer) As Decimal
    Function _CFOPsItens(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoEntrada As Integer) As Integer
    ''' <summary>
    ''' This takes a closing date instead of an entry key and returns an open reader rather than a
    ''' Boolean.
    ''' </summary>
    Function _todasEntradasDeCombustivelForamConcluidas(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, DtFechamento As Date) As Data.Common.DbDataReader
End Interface
