' Declares data access for ArquivoEDIBO records. Besides the query, read, write and existence
' calls, which take only BDados or a BO, it has calls such as _gerarComprovantesGeradosDeVendas,
' _ValidarCriticas and _obterAjusteEDI that work on one file's related rows. Those calls identify
' a file by IdAdministradoraCartao, NoEstabelecimento and IdArquivoEDI, in that order.
Imports System.Data.Common

Public Interface IArquivoEDIDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional ByVal DtEmissao As DateTime = Nothing, _
                        Optional ByVal IdAdministradoraCartao As Integer = Nothing, _
                        Optional ByVal IdArquivoEDI As Integer = Nothing, _
                        Optional ByVal NmEmpresa As String = "", _
                        Optional ByVal NoEstabelecimento As Integer = Nothing, _
                        Optional ByVal NoSequenciaArquivo As Integer = Nothing, _
                        Optional ByVal NoTipoArquivoEDI As Integer = Nothing, _
                        Optional ByVal NoTipoMovimento As Integer = Nothing) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ArquivoEDIBO As ArquivoEDIBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ArquivoEDIBO As ArquivoEDIBO)

    Sub _excluir(ByRef BDados As BancoDeDados)

    Function _existe(ByRef BDados As BancoDeDados) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

    Function _gerarComprovantesGeradosDeVendas(ByRef BDados As BancoDeDados, ArquivoEDIBO As ArquivoEDIBO) As Integer

    ''' <summary>
    ''' The three keys are ByVal and share one type, and their order differs from IAjusteEDIDAL,
    ''' where NoEstabelecimento comes last, so a positional swap compiles silently.
    ''' </summary>
    Sub _excluirAquivosEDI(ByRef BDados As BancoDeDados, IdAdministradoraCartao As Integer, NoEstabelecimento As Integer, IdArquivoEDI As Integer)

    ''' <summary>
    ''' Omitted optionals arrive as defaults, not nulls: 0 for NoTipoMovimento, QtRegistros and the
    ''' Decimal totals, DateTime.MinValue for HrFinalImportacao, and "" for NmEmpresa. The
    ''' implementation cannot tell an omitted value from a real zero.
    ''' </summary>
    Sub _atualizarArquivoEDI(ByRef BDados As BancoDeDados, IdAdministradoraCartao As Integer, NoEstabelecimento As Integer, IdArquivoEDI As Integer, _
                             Optional ByVal NmEmpresa As String = "", Optional NoTipoMovimento As Integer = Nothing, _
                             Optional ByVal QtRegistros As Decimal = Nothing, _
                             Optional ByVal VlTotalRotativo As Decimal = Nothing, _
                             Optional ByVal VlTotalParceladoSemJuros As Decimal = Nothing, _
                             Optional ByVal HrFinalImportacao As Date = Nothing)

    Function _ValidarCriticas(ByRef BDados As BancoDeDados, ArquivoEDIBO As ArquivoEDIBO) As DbDataReader

    Sub _AssociarRecebimentoAVenda(ByRef BDados As BancoDeDados)

    Function _obterResumoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String, ByVal IdResumoEletronicoCartaoEDI As Integer, Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As DbDataReader

    Function _obterExtratoEletronicoVendaCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String, ByVal IdResumoEletronicoCartaoEDI As Integer, Optional ByVal IcConsultaRegistroEspecifico As Boolean = False) As DbDataReader

    ''' <summary>
    ''' Unlike the two calls above, this one has no IcConsultaRegistroEspecifico switch, and it
    ''' needs both CdCgcCpf and the id.
    ''' </summary>
    Function _obterExtratoEletronicoVendaCartaoEDIDepoisDaPesquisa(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String, ByVal IdResumoEletronicoCartaoEDI As Integer) As DbDataReader

    Function _obterAjusteEDI(ByRef BDados As BancoDeDados, IdAdministradoraCartao As Integer, NoEstabelecimento As Integer, IdArquivoEDI As Integer, IdResumoDeVenda As Integer) As DbDataReader

    ''' <summary>
    ''' Takes no date or key argument, so any cutoff is decided inside the implementation.
    ''' </summary>
    Sub _excluirRegistrosComMaisDe180Dias(ByRef BDados As BancoDeDados)

End Interface
