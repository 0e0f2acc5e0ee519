' Declares data access for card EDI electronic statement rows, keyed by user, EDI entry id and
' summary id. Beyond CRUD, an existence check and a checksum-number lookup, it adds an update for
' one user, a query by summary type, date window and optional card brand and administrator, and a
' lookup of the last entry id. The read members return a DbDataReader.
Imports System
Imports System.Data.Common

Public Interface IExtratoEletronicoCartaoEDIDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' All three filters default to 0, so an omitted filter and an explicit 0 look the same to the
    ''' implementation.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional IdLancamentoEDI As Integer = 0, _
                        Optional IdResumoEletronicoCartaoEDI As Integer = 0) As DbDataReader

    ''' <summary>
    ''' All three key parts are Integer, so a positional swap compiles but addresses another row.
    ''' The order must be user, entry, summary.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef IdLancamentoEDI As Integer, _
                    ByRef IdResumoEletronicoCartaoEDI As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ExtratoEletronicoCartaoEDIBO As ExtratoEletronicoCartaoEDIBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef IdLancamentoEDI As Integer, _
                 ByRef IdResumoEletronicoCartaoEDI As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="IdLancamentoEDI">Id do Registro</param>
    ''' <param name="IdResumoEletronicoCartaoEDI">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef IdLancamentoEDI As Integer, _
                     ByRef IdResumoEletronicoCartaoEDI As Integer) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same three key parts as _existe and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef IdLancamentoEDI As Integer, _
                      ByRef IdResumoEletronicoCartaoEDI As Integer) As Integer

#End Region

    ''' <summary>
    ''' Takes only the user, ByRef, with no date window and no key.
    ''' </summary>
    Sub _atualizaExtratoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)

    ''' <summary>
    ''' IdBandeira defaults to -1 while IdAdministradoraCartao defaults to 0. An omitted brand can
    ''' therefore be told apart from an explicit brand 0, but an omitted administrator cannot be
    ''' told apart from an explicit 0.
    ''' </summary>
    Function _consultarExtratoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, NoTipoResumoVenda As Integer, DtInicial As Date, DtFinal As Date,
                                                  Optional IdBandeira As Integer = -1, Optional IdAdministradoraCartao As Integer = 0) As DbDataReader

    ''' <summary>
    ''' Returns the last entry id as an Integer, which is the same type as the IdLancamentoEDI key
    ''' part.
    ''' </summary>
    Function _obterUltimoIdLancamentoEDINoExtratoEletronicoCartaoEDI(ByRef BDados As BancoDeDados) As Integer

End Interface
