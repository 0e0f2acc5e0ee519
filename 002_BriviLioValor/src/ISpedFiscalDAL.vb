' Declares the reads behind SPED Fiscal records, mostly one function per record code, plus checks
' and value lookups. Every member takes BancoDeDados ByRef first; all but _registroSpedC321 take
' CdPessoaUsuaria next, and two of them declare it as Int64. Most return a DbDataReader the caller
' must close, but _existeDiferencaDeAliquota returns a Boolean and _ObterValorVendaNoItem a
' Decimal. Period records take date ranges, while the rest take one parent's keys such as a note,
' a printer reduction, a product, a CdBomba or a CdSisTubulacao.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Shares several signatures with ISpedCofinsDAL but not all: 0190 here adds two nullable dates,
''' and C100 takes Int64 and a ByRef NoTipoSped.
''' </summary>
Public Interface ISpedFiscalDAL
    ''' <summary>
    ''' Identical to _registroSped0150 in ISpedCofinsDAL, including the ByRef NoTipoSped.
    ''' </summary>
    Function _registroSped0150(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer, ByVal NoModoControleVendaCartao As Integer) As DbDataReader
    ''' <summary>
    ''' 0175 is keyed by a second code, CdPessoa, separate from the CdPessoaUsuaria key, within the
    ''' date range.
    ''' </summary>
    Function _registroSped0175(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdPessoa As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' DtEstoque and DtInventarioApuracaoST are Nullable(Of Date), so callers may pass Nothing and
    ''' the value arrives with HasValue false; 0200 takes the same pair.
    ''' </summary>
    Function _registroSped0190(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DtEstoque As Nullable(Of Date), ByVal DtInventarioApuracaoST As Nullable(Of Date), ByVal NoTipoSped As Integer) As DbDataReader
    Function _registroSped0200(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DtEstoque As Nullable(Of Date), ByVal DtInventarioApuracaoST As Nullable(Of Date)) As DbDataReader
    Function _registroSped0205(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Declares CdPessoaUsuaria as Int64, so an Integer argument widens implicitly; the rest of the
    ''' signature matches the ISpedCofinsDAL version.
    ''' </summary>
    Function _registroSped0450(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int64, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer, ByVal NoOpcaoTributacaoReceitaFederal As Enumerador.NoOpcaoTributacaoReceitaFederal, ByVal NaoCumulativoLucroReal As Boolean, ByVal IcExportaNotaConsumoPisCofins As Boolean, ByVal IcExportarNotaDeEntradaSemCredito As Boolean) As DbDataReader

    ''' <summary>
    ''' The only existence check answered directly as a Boolean; the two ST checks below return
    ''' readers, so callers decide from the rows they read.
    ''' </summary>
    Function _existeDiferencaDeAliquota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As Boolean
    Function _existeNotaEntradaApuracaoST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _existeNotaSaidaApuracaoST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Also takes CdPessoaUsuaria as Int64, and NoTipoSped ByRef so a value can be written back
    ''' into the caller's variable.
    ''' </summary>
    Function _registroSpedC100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int64, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer) As DbDataReader

    ''' <summary>
    ''' Keyed per note by NoOperacao and CdSequencialNota, the same pair C170 takes.
    ''' </summary>
    Function _ICMSNormal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoOperacao As Integer, ByVal CdSequencialNota As Integer) As DbDataReader

    ''' <summary>
    ''' C114 combines a date range with one CdSequencialNota, while C140 and C185 use the note key
    ''' alone.
    ''' </summary>
    Function _registroSpedC114(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal CdSequencialNota As Integer) As DbDataReader
    Function _registroSpedC140(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer) As DbDataReader
    ''' <summary>
    ''' C113 is keyed by NoNota rather than CdSequencialNota, so callers must supply that value
    ''' instead of the sequential key.
    ''' </summary>
    Function _registroSpedC113(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoNota As Integer) As DbDataReader
    ''' <summary>
    ''' NoTipoSped is ByRef here, unlike the ByVal C170 in ISpedCofinsDAL.
    ''' </summary>
    Function _registroSpedC170(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoOperacao As Integer, ByVal CdSequencialNota As Integer, ByRef NoTipoSped As Integer) As DbDataReader
    ''' <summary>
    ''' C171 pairs CdProduto with NoEntrada, and C180 pairs CdSequencialNota with NoItem.
    ''' </summary>
    Function _registroSpedC171(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal NoEntrada As Integer) As DbDataReader
    Function _registroSpedC180(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer, ByVal NoItem As Integer) As DbDataReader
    ''' <summary>
    ''' C185Ate2020 and C185 have identical signatures, so only the caller decides which one runs;
    ''' the 1250 and 1255 pairs work the same way.
    ''' </summary>
    Function _registroSpedC185Ate2020(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer) As DbDataReader
    Function _registroSpedC185(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer) As DbDataReader
    ''' <summary>
    ''' C190 takes CdSequencialNota before NoOperacao, the reverse of C170, and both are Integers,
    ''' so a swapped call still compiles.
    ''' </summary>
    Function _registroSpedC190(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer, ByVal NoOperacao As Integer) As DbDataReader
    ''' <summary>
    ''' Besides the note key and date range, C197 takes a CdOperacao, placed before the dates.
    ''' </summary>
    Function _registroSpedC197(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdOperacao As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal CdSequencialNota As Integer) As DbDataReader

    ''' <summary>
    ''' C300 reads by period; C310 and C320 then take a DtEmissão and a CdTipoNF.
    ''' </summary>
    Function _registroSpedC300(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC310(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissão As Integer, ByVal CdTipoNF As Integer) As DbDataReader
    Function _registroSpedC320(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEmissão As Date, ByVal CdTipoNF As Integer) As DbDataReader
    ''' <summary>
    ''' C321 has no CdPessoaUsuaria parameter; its only arguments are CdTipoNF, DtEmissao,
    ''' NoSitTributaria, CdCfopItem and TxIcms.
    ''' </summary>
    Function _registroSpedC321(ByRef BDados As BancoDeDados, ByVal CdTipoNF As Integer, ByVal DtEmissao As Date, ByVal NoSitTributaria As Integer, ByVal CdCfopItem As Integer, ByVal TxIcms As Integer) As DbDataReader


    ''' <summary>
    ''' C400 reads by period and C405 by one NoImpressora; C410, C420, C460 and C490 then take
    ''' QtContReducoes, DtMovimento and NoImpressora in that order.
    ''' </summary>
    Function _registroSpedC400(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC405(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC410(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As DbDataReader
    Function _registroSpedC420(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As DbDataReader
    ''' <summary>
    ''' C425 inserts NoSitTributaria before NoImpressora and appends TxIcms, so its positional order
    ''' differs from its siblings.
    ''' </summary>
    Function _registroSpedC425(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoSitTributaria As Integer, ByVal NoImpressora As Integer, ByVal TxIcms As Integer) As DbDataReader
    Function _registroSpedC460(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As DbDataReader
    ''' <summary>
    ''' C470 replaces the reduction keys with NoCupomFiscal and DtEmissao, keeping NoImpressora
    ''' last.
    ''' </summary>
    Function _registroSpedC470(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoCupomFiscal As Integer, ByVal DtEmissao As Date, ByVal NoImpressora As Integer) As DbDataReader
    Function _registroSpedC490(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As DbDataReader
    ''' <summary>
    ''' Returns a Decimal directly, taking the C420 keys plus a trailing TxIcms;
    ''' _ObterValorVendaNaReducaoZ below takes the same keys without TxIcms but returns a reader.
    ''' </summary>
    Function _ObterValorVendaNoItem(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer, ByVal TxIcms As Integer) As Decimal
    Function _ObterValorVendaNaReducaoZ(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer) As DbDataReader

    ''' <summary>
    ''' C495 takes only a period, unlike the printer-keyed records above it.
    ''' </summary>
    Function _registroSpedC495(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    ''' <summary>
    ''' C500 reads by period and C590 by one NoEntrada; D500 and D590 below follow the same pattern.
    ''' </summary>
    Function _registroSpedC500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC590(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader

    Function _registroSpedD100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    ''' <summary>
    ''' D190 is keyed by CdTipoCtrc, CdFornecedor and NoCtrc, the same three Integers as D101 and
    ''' D105 in ISpedCofinsDAL.
    ''' </summary>
    Function _registroSpedD190(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCtrc As Integer, ByVal CdFornecedor As Integer, ByVal NoCtrc As Integer) As DbDataReader
    Function _registroSpedD500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedD590(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader

    ''' <summary>
    ''' E110 and E116 take NoAno and NoMes, year first, while E210 takes a single DtInicial.
    ''' </summary>
    Function _registroSpedE110(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader
    Function _registroSpedE116(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader
    Function _registroSpedE210(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As DbDataReader

    ''' <summary>
    ''' H005 and H005ApST take one DtReferencia rather than a range; H030 combines a DtReferencia
    ''' with one CdProduto.
    ''' </summary>
    Function _registroSpedH005(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As DbDataReader
    Function _registroSpedH005ApST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtReferencia As Date) As DbDataReader
    ''' <summary>
    ''' H010 and H010ApuracaoST take a plain Date as their third date, so Nothing passed here
    ''' becomes Date.MinValue rather than the null that 0190 and 0200 accept.
    ''' </summary>
    Function _registroSpedH010(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal DtUltimoInventarioEstoque As Date) As DbDataReader
    Function _registroSpedH010ApuracaoST(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal DtInventarioApuracaoST As Date) As DbDataReader
    Function _registroSpedH030(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtReferencia As Date) As DbDataReader

    ''' <summary>
    ''' All four of these take the same DtInicial/DtFinal arguments; nothing in the signatures tells
    ''' each pair apart.
    ''' </summary>
    Function _registroSped1250Ate2020(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSped1250(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSped1255Ate2020(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSped1255(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' 1300 reads by period; 1310 takes one DtEstoque and CdProduto, date first.
    ''' </summary>
    Function _registroSped1300(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSped1310(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtEstoque As Date, ByVal CdProduto As Integer) As DbDataReader
    ''' <summary>
    ''' 1320A and 1320B share a signature keyed by CdSisTubulacao and DtMovimento;
    ''' ITanqueDAL._tanquesLigadosAoSistemaDeTubulacao accepts a CdSisTubulacao too.
    ''' </summary>
    Function _registroSped1320A(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer, ByVal DtMovimento As Date) As DbDataReader
    Function _registroSped1320B(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSisTubulacao As Integer, ByVal DtMovimento As Date) As DbDataReader
    ''' <summary>
    ''' 1350 takes only the CdPessoaUsuaria key; 1360 and 1370 each add one CdBomba.
    ''' </summary>
    Function _registroSped1350(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As DbDataReader
    Function _registroSped1360(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBomba As Integer) As DbDataReader
    Function _registroSped1370(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdBomba As Integer) As DbDataReader

    ''' <summary>
    ''' 1600 takes a period and has no companion function declared here.
    ''' </summary>
    Function _registroSped1600(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
End Interface
