''' <summary>
''' Declares the data-access contract for caixa records: lookups, writes, checks, corrections and
''' report queries. Every member receives the shared BancoDeDados ByRef, so an implementation works
''' on the caller's database object and could even replace it. Records are addressed in two ways.
''' _obter, _excluir, _existe and _obterNoCheckSum use the four-part key CdFuncionario,
''' CdPessoaUsuaria, DtAbertura, NoSequencial, while many other members take CdPessoaUsuaria with
''' CdCaixa. Row queries return a Data.Common.DbDataReader for the caller to read and dispose, and
''' checks return Integer, Boolean, Decimal or String.
''' </summary>
Public Interface ICaixaDAL
    ''' <summary>
    ''' No key is taken beyond BDados, so the caller cannot scope the Integer result by
    ''' CdPessoaUsuaria or any other code.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every filter is optional, so a call with only BDados is valid. Codes and NoSequencial
    ''' default to 0, names to an empty string, IcUniaoDeCaixa to -1 and dates to Nothing. For a VB
    ''' Date, Nothing means the type's default value, not a null. An explicit 0, "" or -1 therefore
    ''' looks exactly like an omitted argument, while 0 stays a distinct value for IcUniaoDeCaixa.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSituacao As Byte = 0, Optional ByVal DtAbertura As Date = Nothing, Optional ByVal DtAberturaInicial As Date = Nothing, Optional ByVal DtAberturaFinal As Date = Nothing, Optional ByVal DtFechamentoInicial As Date = Nothing, Optional ByVal DtFechamentoFinal As Date = Nothing, Optional ByVal NmFuncionario As String = "", Optional ByVal NoSequencial As Byte = 0, Optional ByVal DsSituacao As String = "", Optional ByVal IcUniaoDeCaixa As Integer = -1) As Data.Common.DbDataReader
    ''' <summary>
    ''' All four key parts are required here, unlike in _consultar. NoSequencial is a Byte, so only
    ''' 0 through 255 can be passed.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByVal CdFuncionario As Integer, ByVal CdPessoaUsuaria As Integer, ByVal DtAbertura As Date, ByVal NoSequencial As Byte) As Data.Common.DbDataReader
    ''' <summary>
    ''' CaixaBO is passed ByVal here, in _alterar and in both PAF record members, whereas the other
    ''' DAL contracts in this group pass their business objects ByRef. An implementation here
    ''' therefore cannot replace the caller's variable.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados,  ByVal CaixaBO As CaixaBO)
    Sub _alterar(ByRef BDados As BancoDeDados,  ByVal CaixaBO As CaixaBO)
    ''' <summary>
    ''' Addressed by the four-part key shared with _obter and _existe rather than by CdCaixa, so a
    ''' caller holding only CdCaixa must resolve the other parts first.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados,  ByVal CdFuncionario As Integer, ByVal CdPessoaUsuaria As Integer, ByVal DtAbertura As Date, ByVal NoSequencial As Byte)
    Function _existe(ByRef BDados As BancoDeDados,  ByVal CdFuncionario As Integer, ByVal CdPessoaUsuaria As Integer, ByVal DtAbertura As Date, ByVal NoSequencial As Byte) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,  ByVal CdFuncionario As Integer, ByVal CdPessoaUsuaria As Integer, ByVal DtAbertura As Date, ByVal NoSequencial As Byte) As Integer
    ''' <summary>
    ''' CdFuncionario and DtAbastecimento carry no ByVal or ByRef, which in VB means ByVal. DateTime
    ''' and Date are the same type, so any time of day in DtAbastecimento reaches the
    ''' implementation.
    ''' </summary>
    Function _obterUltimoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, CdFuncionario As Integer, DtAbastecimento As DateTime) As Integer
    ''' <summary>
    ''' Takes the same arguments as _verificarSeCaixaEstaAberto but returns Integer instead of
    ''' Boolean. The two names differ by one letter, so check which result type the calling code
    ''' expects.
    ''' </summary>
    Function _verificaSeCaixaEstaAberto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
    ''' <summary>
    ''' The PAF checksum members pair up: each _atualizar Sub has a _validar Function with the same
    ''' parameters that returns Boolean. One pair works on a single CaixaBO, and the other takes
    ''' only BDados for the whole table.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,  ByVal CaixaBO As CaixaBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,  ByVal CaixaBO As CaixaBO) As Boolean
    ''' <summary>
    ''' Takes a DtInicial to DtFinal range with no CdPessoaUsuaria or CdCaixa and yields rows, not a
    ''' Boolean, so the caller decides from the reader whether anything matched.
    ''' </summary>
    Function _vericarSeExisteCaixaAberto(ByRef BDados As BancoDeDados, ByVal DtInicial As Date, ByVal DtFinal As Date) As Data.Common.DbDataReader
    Function _VerificarSangriaCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _obterTiposDeVendaNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader
    ''' <summary>
    ''' Adds CdTipoVenda to the owner and date range of _obterTiposDeVendaNoCaixa, so a caller can
    ''' feed values read from that reader into this member while keeping the same range.
    ''' </summary>
    Function _obterTiposDeRecebimentoNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoVenda As Integer, DtInicial As Date, DtFinal As Date) As Data.Common.DbDataReader
    ''' <summary>
    ''' These three Subs share the CdPessoaUsuaria, CdCaixa pair and return nothing. A caller sees
    ''' their outcome only as changes in the database or in BDados, or as an exception.
    ''' </summary>
    Sub _atualizarTotalRecebidoPorCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _atualizaSomaDebitosECreditos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _calcularDiferenca(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _obterTotalRecebidoPorCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' Returns a String for the same key pair for which _processoQueImpedemFechamentoDoCaixa
    ''' returns rows, so callers choose between text and a reader. The String's layout is set by the
    ''' implementation.
    ''' </summary>
    Function _impedemFechamentoDoCaixaEInicioDeTurno(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
    Function _quantidadeChequeTrocoNaoUtilizado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
    ''' <summary>
    ''' The calculation mode is a plain Integer whose valid values are fixed by the implementation.
    ''' The same parameter recurs in _erroTotalizacaoDoCaixa, _diferencaLancamentoCaixaGeral and
    ''' _obterValorRecebimento, while _atualizarModoCalculoDinheiroNoCaixa takes none.
    ''' </summary>
    Function _valorRecebimentosEmDinheiroNaoSangrado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Decimal
    ''' <summary>
    ''' Takes CdCaixa without CdPessoaUsuaria, as do _consultarCaixaOutrosDebitos and
    ''' _consultarCaixaOutrosCreditos, so these three select by CdCaixa alone.
    ''' </summary>
    Function _valorSuprimentoEmDinheiroNaoLancadoCaixaGeral(ByRef BDados As BancoDeDados, ByVal CdCaixa As Integer) As Decimal
    Function _erroTotalizacaoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Data.Common.DbDataReader
    Function _diferencaLancamentoCaixaGeral(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer) As Decimal
    Sub _incluirVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    ''' <summary>
    ''' Returns Object while the matching _incluirVendaCartao is a Sub. The caller gets an untyped
    ''' value and, under Option Strict On, must convert it explicitly before using it as a specific
    ''' type.
    ''' </summary>
    Function _excluirVendaCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Object
    Sub _incluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _excluirLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _existeOutrosCaixaAbertoParaFuncionario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer) As Boolean
    ''' <summary>
    ''' Here and in _calcularVendasPV, NoSequencial is an Integer rather than a Byte, and DtAbertura
    ''' is a DateTime, which is the same type as Date.
    ''' </summary>
    Sub _ImportarEstoqueDeAberturaPV(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, DtAbertura As DateTime, ByVal NoSequencial As Integer)
    Sub _calcularVendasPV(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, DtAbertura As DateTime, ByVal NoSequencial As Integer)
    ''' <summary>
    ''' Takes only CdPessoaUsuaria, so unlike its neighbours it cannot be limited to one CdCaixa.
    ''' </summary>
    Sub _excluirResponsabilidadeDeCaixaFechado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer)
    Function _atualizarEstoqueDaProducaoEInsumos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
    Function _abastecimentoBaixadoComCupomOuItemCancelado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _abastecimentoNaoRemascenteBaixadoEmCupomSemCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _inconsistenciaVendaTEFNoFechamentoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _existeRecebimentoSemCupomOuNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _somarLancamentoContaGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
    ''' <summary>
    ''' Tipo1 and Tipo2 have identical parameter lists, so switching between them needs no change of
    ''' arguments. The caller supplies VlSobraSangria, VlFaltaSangria and the credit and debit
    ''' amounts as Decimals, plus two Boolean flags.
    ''' </summary>
    Function _gerarDadosParaResumoDeCaixaTipo1(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal, ByVal VlOutrosCreditos As Decimal, ByVal VlOutrosDebitos As Decimal, ByVal VlTotCreditos As Decimal, ByVal VlTotDebitos As Decimal, ByVal IcSeraImpressoEmECF As Boolean, ByVal IcDetalharSuprimentos As Boolean) As Data.Common.DbDataReader
    Function _gerarDadosParaResumoDeCaixaTipo2(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal, ByVal VlOutrosCreditos As Decimal, ByVal VlOutrosDebitos As Decimal, ByVal VlTotCreditos As Decimal, ByVal VlTotDebitos As Decimal, ByVal IcSeraImpressoEmECF As Boolean, ByVal IcDetalharSuprimentos As Boolean) As Data.Common.DbDataReader
    ''' <summary>
    ''' NoCOO and the three counters are Long, wider than the Integer codes used elsewhere.
    ''' IcSangria and IcSuprimento are separate Booleans, so nothing in the signature stops both
    ''' from being True.
    ''' </summary>
    Sub _incluirOuAlterarLogDocumentoEmitidoECF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal DtEmissao As DateTime, ByVal NoCOO As Long, ByVal NoContadorGNF As Long, ByVal NoContadorGRG As Long, ByVal NoContadorCDC As Long, ByVal DsTipoDocumento As String, ByVal DtInicio As DateTime, ByVal DtFim As DateTime, ByVal IcSangria As Boolean, ByVal IcSuprimento As Boolean, ByVal VlDocumento As Decimal, ByVal NoSerie As String)
    ''' <summary>
    ''' Returns a non-nullable DateTime, so there is no null result. Returning Nothing yields the
    ''' type's default value instead, and _obterDataDoUltimoCaixa has the same limit.
    ''' </summary>
    Function _obterDataDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As DateTime
    Sub _atualizarModoCalculoDinheiroNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _verificarSeCaixaEstaAberto(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Boolean
    Function _verificarSeCaixaEstaAbertoOuFechado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Boolean
    ''' <summary>
    ''' Addressed by a single NoRecebimento, with no caixa code at all.
    ''' </summary>
    Sub _atualizarAbastecimentoERecebimentoDoCancelamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer)
    Function _consultarTipoRecebimentoDaVendaNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarSangriaDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarSuprimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarAtendimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoFazerEntrega As Integer) As Data.Common.DbDataReader
    Function _consultarVendaDosAbastecimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarAfericoesDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarVendaAgrupadoPorProdutoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarOs10ProdutoMaisDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarVendaPorGrupoDeProdutoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarVendaACreditoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarVendaPorTipoRecebimentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal IctransacaoTEF As Boolean) As Data.Common.DbDataReader
    Function _obterNomeEUsuarioDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _validarInclusaoDeCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, DtAbertura As Date) As Data.Common.DbDataReader
    Function _validacaoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' This member and _consultarPreAbastecimentoPendenteDoCaixa return a String rather than a
    ''' reader, so any list comes back as text whose format the implementation defines.
    ''' </summary>
    Function _consultarPreRecebimentoPendenteDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
    Function _consultarPreAbastecimentoPendenteDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
    Sub _ajustarRecebimentoNaoVinculadoNotaSaida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _obterDataDoUltimoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date
    Function _processoQueImpedemFechamentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Sub _verificaSeExisteRecebimentoAVincular(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    ''' <summary>
    ''' From here through _corrigeAbastecimentoVinculadoRecebimentoEmDinheiro, every Sub takes the
    ''' CdPessoaUsuaria, CdCaixa pair and returns nothing. The Integer check
    ''' _verificarSeExisteTipoRecebimentoSITEF is the only exception. Their signatures impose no
    ''' order, so any sequence a closing routine needs is kept by its caller.
    ''' </summary>
    Sub _corrigeDiversosErrosTransacaoTEF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeTransacaoTEFNegadaOuCanceladaComVinculoARecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeTransacaoTEFPendenteVinculadaARecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeErroAbastecimentoNaoRemanescenteBaixadoComoRemanescente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeValorRecebimentoDivergenteValorCartaFrete(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeAbastecimentoBaixadoComoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeFormaDeRecebimentoEletronico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _vincularPreRecebimentoTefNaoUtilizado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    ''' <summary>
    ''' Returns an Integer rather than a Boolean, so a caller compares a number instead of testing a
    ''' flag.
    ''' </summary>
    Function _verificarSeExisteTipoRecebimentoSITEF(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
    Sub _corrigeRecebimentoPosSitefNaoVinculadoANfce(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeAbastecimentoVinculadoRecebimentoEmDinheiro(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _consultarProdutosVendidos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal FlVendBomba As Boolean) As Data.Common.DbDataReader
    Function _consultarServicosVendidos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _vendasACreditoAnalitico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarVendaCaixaCombustiveisPorBico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarVendaCaixaCombustiveisPorAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal CdAfericao As Integer) As Data.Common.DbDataReader
    Function _consultarCaixaDescontoNoCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarCaixaDescontoNoItemCupomFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarCaixaAbastecimentoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarCaixaSuprimentos(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarCaixaOutrosDebitos(ByRef BDados As BancoDeDados, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarCaixaOutrosCreditos(ByRef BDados As BancoDeDados, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarCaixaContasRecebidas(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' N1, N2 and N3 take progressively more keys: N2 adds NoTipoPagamento and N3 adds
    ''' CdTipoRecebimento. A caller can narrow level by level by passing values drawn from the
    ''' previous level's rows.
    ''' </summary>
    Function _consultarRecebimentoCaixaSinteticoN1(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _consultarRecebimentoCaixaSinteticoN2(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoTipoPagamento As Integer) As Data.Common.DbDataReader
    Function _consultarRecebimentoCaixaSinteticoN3(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoTipoPagamento As Integer, ByVal CdTipoRecebimento As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' _obterAbatecimentoPendentePorCaixa has the same parameters and Decimal result. They are
    ''' separate members, so a change to one does not carry over to the other.
    ''' </summary>
    Function _consultarValorTotalDeAbastecimentoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
    Function _obterValorRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal NoModoCalculoDinheiroNoCaixaVendasRecebimentos As Integer, ByVal CdTipoRecebimento As Integer) As Decimal
    Function _verificaSeExistiRecebimentoDivergenteComNotaSaiadaNoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    ''' <summary>
    ''' Takes the same VlSobraSangria and VlFaltaSangria pair that both resumo generators receive,
    ''' so a caller can compute the pair once and pass it to all of them.
    ''' </summary>
    Sub _atualizarSangriaCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal VlSobraSangria As Decimal, ByVal VlFaltaSangria As Decimal)
    Function _totalCupomCanceldo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Sub _ressincronizarTodosRegistrosDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _excluirUltimoItemDuplicadoNoFechamentoDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _obterAbatecimentoPendentePorCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
    Sub _corrigirPreAbasteciementoQueEstaComoPreRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _verificarSeExisteNotaSaidaParaAjustarPreRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
    Function _verificarSeExisteNotaComAndamentoDiferenteDeConcluida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
    ''' <summary>
    ''' Takes the target caixa key plus a DsCaixa String whose content the implementation
    ''' interprets. _desfazerUniaoDesseCaixa needs only the target key, and _caixaUnidoAEsse returns
    ''' rows for it.
    ''' </summary>
    Sub _UnirCaixasAEsseCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, DsCaixa As String)
    Sub _desfazerUniaoDesseCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Function _caixaUnidoAEsse(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Data.Common.DbDataReader
    Function _verificarSeExisteUniaoCaixaParaDataEmQuestao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtAbertura As Date) As Integer
    ''' <summary>
    ''' Returns an Integer, but NoSequencial is a Byte in _obter, _existe and _excluir. The result
    ''' must lie in 0 to 255 before it is passed there, and under Option Strict On the narrowing
    ''' also needs an explicit conversion.
    ''' </summary>
    Function _obterSequencialDoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, ByVal DtAbertura As Date) As Integer
    ''' <summary>
    ''' Works over a DtInicial to DtFinal range per CdFuncionario rather than a caixa code, and
    ''' returns one Decimal for the whole range.
    ''' </summary>
    Function _obterDiferencaDeCaixaDoFuncionario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As Decimal
    ''' <summary>
    ''' Takes the same owner, CdFuncionario and range as _obterDiferencaDeCaixaDoFuncionario plus
    ''' CdFolhaDePagamento, so one range can drive both calls.
    ''' </summary>
    Sub _atualizaCaixaComFolhaDePagamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, ByVal CdFolhaDePagamento As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date)
End Interface
