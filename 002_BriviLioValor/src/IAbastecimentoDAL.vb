' Declares the data-access contract for one record type. It covers identifier lookup, a filtered
' query, keyed get, insert, update, delete and existence checks, PAF checksum upkeep at record and
' table level, status changes, correction routines, and sums by date, CdBico or CdProduto. Every
' member takes a BancoDeDados first, so the caller always supplies the database context. Multi-row
' results come back as DbDataReader; single results come back as Integer, Long, Double, Decimal,
' Date or Boolean. Records are addressed by CdAbastecimento with CdPessoaUsuaria, and the order of
' those two parameters differs between members.
Imports System.Data.Common

Public Interface IAbastecimentoDAL

    ''' <summary>
    ''' Takes only BDados, with no CdPessoaUsuaria.
    ''' </summary>
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IcBaixado and IcAcertado default to -1 rather than 0, so an explicit 0 is distinguishable
    ''' from an omitted argument. The date bounds default to Nothing, which for Date is
    ''' DateTime.MinValue, not a null. The caller receives the reader and is the one to dispose it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtTerminoInicial As Date = Nothing, Optional ByVal DtTerminoFinal As Date = Nothing, Optional ByVal NmFuncionarioAbasteceu As String = "", Optional ByVal NmFuncionarioFezAfericao As String = "", Optional ByVal NmProduto As String = "", Optional ByVal NoContador As Integer = 0, Optional ByVal IcBaixado As Integer = -1, Optional ByVal IcAcertado As Integer = -1, Optional ByVal CdBico As Integer = 0, Optional ByVal CdFuncionarioAbasteceu As Integer = 0, Optional ByVal CdFuncionarioCaixa As Integer = 0, Optional ByVal CdCaixa As Integer = 0, Optional ByVal VlAbastecimento As Decimal = 0, Optional ByVal IcAbastecimentoParaVendaPOS As Boolean = False, Optional ByVal DsIdentificadorTerminalTEF As String = "", Optional ByVal NmComputadorMarcou As String = "", Optional ByVal IcAbastecimentoQuePodemSerBaixadoComoAfericao As Boolean = False, Optional IcOrdenarDescrescente As Boolean = False) As DbDataReader
    ''' <summary>
    ''' CdPessoaUsuaria is required here but defaults to 0 in _consultar. CdFuncionarioCaixa follows
    ''' the same convention as the _consultar filters, where 0 stands for an omitted argument.
    ''' </summary>
    Function _consultarAbastecimentoAgrupadoPorFuncionario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, Optional ByVal CdFuncionarioCaixa As Integer = 0) As DbDataReader
    ''' <summary>
    ''' These members declare their keys ByRef, so an implementation may overwrite the caller's
    ''' variables; the later ByVal members cannot.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader
    ''' <summary>
    ''' _incluir and _alterar take the whole AbastecimentoBO ByRef, so an implementation may replace
    ''' the caller's object reference, not only change its fields.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    ''' <summary>
    ''' Reads the checksum by key. _atualizarCheckSumDeRegistroPAF and _validarCheckSumDeRegistroPAF
    ''' instead receive the whole AbastecimentoBO, so a caller needs a loaded BO to use them.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Returns Double, while the other encerrante members use Decimal, so comparisons between them
    ''' need an explicit conversion.
    ''' </summary>
    Function _obterEncerranteAbastecimentoAnterior(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdBico As Integer) As Double

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO)
    ''' <summary>
    ''' The table-level checksum members take only BDados, so no CdPessoaUsuaria or other key can
    ''' narrow which rows they cover.
    ''' </summary>
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    ''' <summary>
    ''' The result is a single Boolean, so on a false result the caller cannot tell from the
    ''' signature which rows disagreed; _validarCheckSumDeRegistroPAF checks one BO at a time.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef AbastecimentoBO As AbastecimentoBO) As Boolean
    ''' <summary>
    ''' These four members take BDados ByVal, so an implementation cannot replace the caller's
    ''' BancoDeDados variable. They list CdPessoaUsuaria before CdAbastecimento, the reverse of
    ''' _obter and _excluir. Because both are Integer, swapped positional arguments still compile,
    ''' so named arguments avoid silent mix-ups.
    ''' </summary>
    Function _verificarSeAbastecimentoFoiBaixado(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean
    Sub _baixarAbastecimento(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer)
    ''' <summary>
    ''' Adds CdFuncionario after the record key. It is a plain Integer like the two keys before it,
    ''' so argument order matters here too.
    ''' </summary>
    Sub _baixarAbastecimentoComoAfericao(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal CdFuncionario As Integer)
    Sub _voltarAbastecimentoParaPendente(ByVal BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer)
    Sub _calcularConsumo(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
    Function _funcionarioCaixaComAbastecimentoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer) As DbDataReader
    ''' <summary>
    ''' CdCaixa comes before CdAbastecimento, and both are Integer, so a positional call with them
    ''' swapped compiles and targets the wrong record.
    ''' </summary>
    Sub _transfererirAbasteimentoParaEsseCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer, ByVal CdAbastecimento As Integer)
    ''' <summary>
    ''' The encerrante is taken as Decimal, the type
    ''' _conferirEncerranteAbastecimentoAposDescontinuidade returns, so that result can be passed on
    ''' without conversion.
    ''' </summary>
    Function _obterHorarioAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal DtReferencia As Date, ByVal NoEncerranteAntesDescontinuidade As Decimal) As Date
    Function _conferirEncerranteAbastecimentoAposDescontinuidade(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal DtReferencia As Date) As Decimal
    ''' <summary>
    ''' NoSequenciaDeEncerrante is an Integer, while the encerrante values in the neighbouring
    ''' members are Decimal.
    ''' </summary>
    Sub _corrigirQtLitrosESequenciaDeEncerrante(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal NoSequenciaDeEncerrante As Integer, ByVal DtReferencia As Date)
    ''' <summary>
    ''' No ByVal or ByRef is written on the last two parameters, so Visual Basic passes them ByVal.
    ''' </summary>
    Function _verificaSeAbastecimentoEstaPendente(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdAbastecimento As Integer) As Boolean
    ''' <summary>
    ''' DtVendaPOS is passed in rather than read from the clock, so the caller controls which moment
    ''' is recorded.
    ''' </summary>
    Sub _atualizarAndamentoAbastecimentoParaVendaPOSAtual(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorTerminalTEF As String, ByVal CdAbastecimento As Integer, ByVal DtVendaPOS As Date)
    ''' <summary>
    ''' Returns a Decimal, so a caller gets one total per record rather than a reader of rows.
    ''' </summary>
    Function _obterValorTotalDoAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Decimal
    ''' <summary>
    ''' DtAtual is likewise supplied by the caller, not taken from the system clock.
    ''' </summary>
    Sub _atualizarAndamentoAbastecimentoQueNaoForamCocluidoPOS(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtAtual As Date)
    Function _obterCdFuncionarioDoAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Integer
    ''' <summary>
    ''' Returns Integer like _obterCdFuncionarioDoAbastecimento. The caller has to check whether the
    ''' result is a valid code, since the signature has no way to report that nothing was found.
    ''' </summary>
    Function _obterKardexDoAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Integer
    Sub _atualizarAbastecimentoComRecebimentoEFuncionarioRecebeu(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal NoRecebimento As Integer, ByVal CdFuncionarioRecebeu As Integer)
    ''' <summary>
    ''' The encerrante bounds are String here, unlike the numeric encerrante types elsewhere in this
    ''' interface, so the caller decides their text format.
    ''' </summary>
    Function _obterCodigoAbastecimentoPeloEncerrante(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal NoEncerranteInicial As String, ByVal NoEncerranteFinal As String) As Integer
    ''' <summary>
    ''' The record codes arrive as one String, so the caller and the implementation must agree on
    ''' how several codes are joined in that text.
    ''' </summary>
    Function _obterAbatecimentoQueForamBaixadoComoAfericao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DsListaAbastecimento As String) As DbDataReader
    ''' <summary>
    ''' IcMarcar chooses between marking and unmarking. The NmComputadorMarcou variants instead tie
    ''' the mark to a computer name, which _consultar can also filter on.
    ''' </summary>
    Sub _marcarOuDesmarcarAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal IcMarcar As Boolean)
    ''' <summary>
    ''' Clears marks by NmComputadorMarcou alone, so one call affects every matching record rather
    ''' than a single CdAbastecimento.
    ''' </summary>
    Sub _desmarcarTodosAbastecimentoDoNmComputador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NmComputadorMarcou As String)
    Sub _marcarOuDesmarcarAbastecimentoComNmComputador(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer, ByVal NmComputadorMarcou As String)
    ''' <summary>
    ''' Returns Long, wider than the Integer from _obterNoCheckSum; narrowing the result with CInt
    ''' throws OverflowException once it exceeds Integer.MaxValue.
    ''' </summary>
    Function _consultarChecksumDaTabelaDeAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NmComputadorMarcou As String, ByVal CdFuncionarioCaixa As Integer, ByVal CdFuncionarioAbasteceu As Integer, ByVal CdBico As Integer) As Long
    ''' <summary>
    ''' These correction members are Subs, so a caller learns nothing about how many rows changed.
    ''' The two that follow are limited by CdCaixa, and this one only by CdPessoaUsuaria.
    ''' </summary>
    Sub _corrigirAbastecimentoBaixadoQueContinuarPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer)
    Sub _corrigeAbastecimentoBaixadoQueNaoEstaNemEmNotaENemEmCupom(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    Sub _corrigeAbastecimentoBaixadoComoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
    ''' <summary>
    ''' Returns a Decimal total for one CdCaixa, the same scope as the two correction members above
    ''' it.
    ''' </summary>
    Function _valorAbastecimentoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Decimal
    ''' <summary>
    ''' Takes no CdPessoaUsuaria, unlike nearly every other member here, so this lookup is not
    ''' restricted by that parameter.
    ''' </summary>
    Function _obterClienteFidelidadeNoAbastecimento(ByRef BDados As BancoDeDados, ByVal DsIdentificadorRfidCliente As String) As Integer
    ''' <summary>
    ''' Returns Double, like _obterEncerranteAbastecimentoAnterior, while the day totals below
    ''' return Decimal.
    ''' </summary>
    Function _encerranteAnteriorAoDia(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal DtVerificacao As Date) As Double
    ''' <summary>
    ''' Identifies the bico by the String DeEnderecoLogicoBico rather than the Integer CdBico that
    ''' the neighbouring per-day members use.
    ''' </summary>
    Function _abastecimentosDoBicoNoDia(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DeEnderecoLogicoBico As String, ByVal DtVerificacao As Date) As DbDataReader
    Function _baixaAbastecimentoDuplicidade(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFechamento As Date) As DbDataReader
    Sub _seExistirAbastecimentoPendenteQueFoiEmitidoCupomMudaParaBaixado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer)
    ''' <summary>
    ''' Each per-day member below takes a single DtLmc Date, so the day they cover comes from that
    ''' one value.
    ''' </summary>
    Function _quantidadeAbastecimentoPendente(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtLmc As Date) As Decimal
    Function _vendaDoBicoNoDia(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As DbDataReader
    ''' <summary>
    ''' Takes only CdBico. _vendaDoBicoNoDia and _somaDasVendasDoBicoNoDia also require CdProduto.
    ''' </summary>
    Function _somaDasAfericoesDoBicoNoDia(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal DtLmc As Date) As Decimal
    Function _somaDasVendasDoBicoNoDia(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As Decimal
    Function _precosCombustivel(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As DbDataReader
    Function _somaDosValoresVendidosDoProdutoNoDiaEmMoeda(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As DbDataReader
    ''' <summary>
    ''' Has the same parameters as the per-day version above. The period differs only by which
    ''' member is called, both starting from the same DtLmc.
    ''' </summary>
    Function _somaDosValoresVendidosDoProdutoNoMesEmMoeda(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtLmc As Date) As DbDataReader
    Function _obterVlUnitTabelaNoAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Decimal

End Interface
