' Declares data access for payroll event definitions, each identified by an event code together
' with a user code. _consultar can filter by management account, event name and event type as well
' as by the two key parts. The other row-level members address exactly one row through that
' two-part key. A PAF region adds checksum update and validation at record level and at table
' level.
Imports System
Imports System.Data.Common
Public Interface IEventoFolhaDePagamentoDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' The name filter defaults to an empty string and the numeric filters default to 0, so an
    ''' omitted argument reaches the implementation as exactly that value.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdContaGerencial As Integer = 0, _
                        Optional CdEventoFolhaDePagamento As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional NmEventoFolhaDePagamento As String = "", _
                        Optional NoTipoEventoFolhaDePagamento As Integer = 0) As DbDataReader

    ''' <summary>
    ''' Both key parts are Integer and come in the order event then user, the same order used by
    ''' _excluir, _existe and _obterNoCheckSum. Swapping them in a positional call still compiles,
    ''' but it addresses a different row.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdEventoFolhaDePagamento As Integer, _
                    ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdEventoFolhaDePagamento As Integer, _
                 ByRef CdPessoaUsuaria As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdEventoFolhaDePagamento">Id do Registro</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdEventoFolhaDePagamento As Integer, _
                     ByRef CdPessoaUsuaria As Integer) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Returns an Integer for the row named by the two-part key.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdEventoFolhaDePagamento As Integer, _
                      ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Takes the same business object type as _validarCheckSumDeRegistroPAF, so one instance can be
    ''' stamped with this member and checked later with that one.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Needs only the connection, because the check covers the whole table.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO) As Boolean

#End Region

End Interface
