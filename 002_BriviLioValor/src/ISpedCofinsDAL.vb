' Declares the reads and updates behind PIS and COFINS SPED records, mostly one function per
' record code, plus helpers for credits, apurações and the calculation base. Every member takes
' the shared BancoDeDados ByRef first and, except _ObterPessoaUsuariaMesmaEmpresa, the
' CdPessoaUsuaria key second. Period-wide records take a start and end date or a year and month,
' while the others narrow to one note, product, printer, NoEntrada or CTRC by its keys. Every
' function returns a DbDataReader, which the caller owns and must close.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

''' <summary>
''' Implementers must supply every function below with these exact signatures, including which
''' arguments are ByRef and which are ByVal.
''' </summary>
Public Interface ISpedCofinsDAL

    ''' <summary>
    ''' The only member keyed by a string instead of CdPessoaUsuaria; CdCgcCpfMatriz is passed
    ''' ByVal, so the implementation cannot change the caller's copy.
    ''' </summary>
    Function _ObterPessoaUsuariaMesmaEmpresa(ByRef BDados As BancoDeDados, ByVal CdCgcCpfMatriz As String) As DbDataReader

    ''' <summary>
    ''' NaoCumulativoLucroReal is an Integer here, whereas _registroSped0450 takes a parameter of
    ''' the same name as Boolean, so callers pass a number to this one.
    ''' </summary>
    Function _prepararBaseCalculoPisECofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal NaoCumulativoLucroReal As Integer) As DbDataReader

    ''' <summary>
    ''' These credit reads are keyed by NoAno and NoMes integers rather than a date range; the PIS
    ''' and COFINS variants share one signature.
    ''' </summary>
    Function _ObterCreditoPeriodoAnteriorApuracaoPis(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader
    ''' <summary>
    ''' Same argument order as the PIS variant above: year before month, both Integer, so a swap
    ''' still compiles without warning.
    ''' </summary>
    Function _ObterCreditoPeriodoAnteriorApuracaoCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader

    ''' <summary>
    ''' IcExportarNotaConsumo is a Boolean switch passed after the date range; the COFINS variant
    ''' below takes the same arguments in the same order.
    ''' </summary>
    Function _ObterApuracaoPIS(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal IcExportarNotaConsumo As Boolean) As DbDataReader
    Function _ObterApuracaoCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal IcExportarNotaConsumo As Boolean) As DbDataReader

    ''' <summary>
    ''' Credit queries take only the CdPessoaUsuaria key and a date range, without the
    ''' IcExportarNotaConsumo switch used by the apuração reads above.
    ''' </summary>
    Function _ConsultaCreditoPIS(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _ConsultaCreditoCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Like the other _atualizar members, it returns a DbDataReader, which the caller still has to
    ''' close before the connection can run another command, unless the provider allows multiple
    ''' active result sets.
    ''' </summary>
    Function _atualizarCstENaturezaPisCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Takes two Decimal amounts and two year/month pairs; all four period values are plain
    ''' Integers, so transposing the apuração and credit pairs compiles silently and must be avoided
    ''' by the caller.
    ''' </summary>
    Function _atualizarCreditoPis(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal VlCreditoUtilizadoNessePeriodo As Decimal, ByVal VlCreditoPeriodoFuturo As Decimal, ByVal NoAnoApuracao As Integer, ByVal NoMesApuracao As Integer, ByVal NoAnoCredito As Integer, ByVal NoMesCredito As Integer) As DbDataReader
    Function _atualizarCreditoCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal VlCreditoUtilizadoNessePeriodo As Decimal, ByVal VlCreditoPeriodoFuturo As Decimal, ByVal NoAnoApuracao As Integer, ByVal NoMesApuracao As Integer, ByVal NoAnoCredito As Integer, ByVal NoMesCredito As Integer) As DbDataReader

    ''' <summary>
    ''' These apuração updates take a single start date, DtInicial, with no end date, unlike most
    ''' members here.
    ''' </summary>
    Function _atualizarApuracaoPis(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As DbDataReader
    Function _atualizarApuracaoCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date) As DbDataReader

    ''' <summary>
    ''' Names its dates DtInicial/DtFinal where most record functions use DtInicio/DtFinal; the
    ''' argument positions are the same.
    ''' </summary>
    Function _registroSped0111(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Takes no period arguments; like _registroSped0500, the CdPessoaUsuaria key is its only
    ''' filter.
    ''' </summary>
    Function _registroSped0140(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As DbDataReader

    ''' <summary>
    ''' NoTipoSped is ByRef, so the implementation may write a value back into the caller's
    ''' variable; NoModoControleVendaCartao is passed ByVal.
    ''' </summary>
    Function _registroSped0150(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer, ByVal NoModoControleVendaCartao As Integer) As DbDataReader
    ''' <summary>
    ''' Here NoTipoSped is ByVal, so a value written back by _registroSped0150 reaches this call
    ''' only if the caller passes that same variable.
    ''' </summary>
    Function _registroSped0190(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal NoTipoSped As Integer) As DbDataReader

    ''' <summary>
    ''' NotipoSped comes before the date range here, unlike _registroSped0190, so positional calls
    ''' must follow each signature.
    ''' </summary>
    Function _registroSped0200SpedPisCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NotipoSped As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    ''' <summary>
    ''' Keyed by one CdProduto within the date range; ISpedFiscalDAL declares _registroSped0205 with
    ''' the identical signature.
    ''' </summary>
    Function _registroSped0205(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Has the most parameters of any member: the NoOpcaoTributacaoReceitaFederal enumeration from
    ''' BriviLio.Valor.Comum plus three Booleans, with NoTipoSped again ByRef.
    ''' </summary>
    Function _registroSped0450(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer, ByVal NoOpcaoTributacaoReceitaFederal As Enumerador.NoOpcaoTributacaoReceitaFederal, ByVal NaoCumulativoLucroReal As Boolean, ByVal IcExportaNotaConsumoPisCofins As Boolean, ByVal IcExportarNotaDeEntradaSemCredito As Boolean) As DbDataReader

    Function _registroSped0500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As DbDataReader

    ''' <summary>
    ''' A100 selects by period, while A170 below is keyed by one row's NoOperacao and
    ''' CdSequencialNota instead.
    ''' </summary>
    Function _registroSpedA100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedA170(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoOperacao As Integer, ByVal CdSequencialNota As Integer) As DbDataReader

    ''' <summary>
    ''' C100 takes NoTipoSped ByVal, unlike the ByRef C100 in ISpedFiscalDAL, and C170 below
    ''' receives it alongside the note keys.
    ''' </summary>
    Function _registroSpedC100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal NoTipoSped As Integer) As DbDataReader
    Function _registroSpedC170(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoOperacao As Integer, ByVal CdSequencialNota As Integer, ByVal NoTipoSped As Integer) As DbDataReader
    ''' <summary>
    ''' C175 needs only CdSequencialNota, without the NoOperacao that C170 also requires.
    ''' </summary>
    Function _registroSpedC175(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdSequencialNota As Integer) As DbDataReader
    ''' <summary>
    ''' C180 and C190 read by period, while C181, C185, C191 and C195 add one CdProduto to the same
    ''' date range.
    ''' </summary>
    Function _registroSpedC180(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC181(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC185(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC190PisCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC191PisCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC195PisCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' C380, C381 and C385 all take the same period arguments and no parent keys.
    ''' </summary>
    Function _registroSpedC380(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC381(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC385(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' C400 reads by period; C405 narrows to one NoImpressora, and C481/C485 further to a
    ''' QtContReducoes and DtMovimento on that NoImpressora.
    ''' </summary>
    Function _registroSpedC400(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC405(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' C481 and C485 take NoImpressora first, then QtContReducoes and DtMovimento, whereas the C410
    ''' family in ISpedFiscalDAL puts NoImpressora last.
    ''' </summary>
    Function _registroSpedC481(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date) As DbDataReader
    Function _registroSpedC485(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date) As DbDataReader

    ''' <summary>
    ''' One function serves both record codes in its name, with a plain period signature.
    ''' </summary>
    Function _registroSpedC491e495SpedPisCofins(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    ''' <summary>
    ''' C500 reads by period; C501 and C505 take a single NoEntrada.
    ''' </summary>
    Function _registroSpedC500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedC501(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader
    Function _registroSpedC505(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader

    Function _registroSpedD100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    ''' <summary>
    ''' D101 and D105 identify one row by CdTipoCtrc, CdFornecedor and NoCtrc, all Integers, so
    ''' their order must match the signature exactly.
    ''' </summary>
    Function _registroSpedD101(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCtrc As Integer, ByVal CdFornecedor As Integer, ByVal NoCtrc As Integer) As DbDataReader
    Function _registroSpedD105(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCtrc As Integer, ByVal CdFornecedor As Integer, ByVal NoCtrc As Integer) As DbDataReader

    ''' <summary>
    ''' D500 follows the C500 pattern: a period read whose companions D501 and D505 take a single
    ''' NoEntrada.
    ''' </summary>
    Function _registroSpedD500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedD501(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader
    Function _registroSpedD505(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer) As DbDataReader

    ''' <summary>
    ''' F550 has only a period signature and no companion function in this interface.
    ''' </summary>
    Function _registroSpedF550(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' M100 and M500 name the start date DtInicial, while M105, M210, M505 and M610 take the same
    ''' position under DtInicio.
    ''' </summary>
    Function _registroSpedM100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedM105(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    ''' <summary>
    ''' M200 and M600 switch from a date range to NoAno and NoMes integers, year first.
    ''' </summary>
    Function _registroSpedM200(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader
    Function _registroSpedM210(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    Function _registroSpedM400(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    ''' <summary>
    ''' M410 and M810 add a NoCstSaida Integer after the date range of M400 and M800.
    ''' </summary>
    Function _registroSpedM410(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal NoCstSaida As Integer) As DbDataReader

    Function _registroSpedM500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedM505(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedM600(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader
    Function _registroSpedM610(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    Function _registroSpedM800(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader
    Function _registroSpedM810(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal NoCstSaida As Integer) As DbDataReader

    ''' <summary>
    ''' 1100 and 1500 take year and month like the credit reads at the top, while 1900 returns to a
    ''' date range.
    ''' </summary>
    Function _registroSpedPisCofins1100(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader
    Function _registroSpedPisCofins1500(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoAno As Integer, ByVal NoMes As Integer) As DbDataReader
    Function _registroSped1900(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date) As DbDataReader

    ''' <summary>
    ''' Has the same signature as _ICMSNormal in ISpedFiscalDAL, so one class implementing both
    ''' interfaces can satisfy both with a single method listing both in its Implements clause.
    ''' </summary>
    Function _ICMSNormal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal NoOperacao As Integer, ByVal CdSequencialNota As Integer) As DbDataReader

End Interface
