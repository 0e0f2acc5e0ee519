' Declares data access for NF-e event rows, keyed by user and NSU number. _consultar can
' additionally filter by NF-e key, CNPJ or CPF, protocol, authorization-time and event-time
' windows, invoice number and event type. The other row-level members address one row through the
' two-part key. The PAF region adds a checksum-number lookup plus checksum update and validation
' at record and table level.
Imports System
Imports System.Data.Common

Public Interface IEventoNFeDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' Each time window is given as an Inicial and Final pair, and every bound defaults to the Date
    ''' type's default value. Supplying only one bound leaves the other at that default. The string
    ''' filters default to an empty string and the numeric filters to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional NoNsu As Integer = 0, _
                        Optional DsChaveNfe As String = "", _
                        Optional DsCnpjOuCpf As String = "", _
                        Optional DsProtocolo As String = "", _
                        Optional HrAutorizacaoInicial As Date = Nothing, _
                        Optional HrAutorizacaoFinal As Date = Nothing, _
                        Optional HrEventoInicial As Date = Nothing, _
                        Optional HrEventoFinal As Date = Nothing, _
                        Optional NoNota As Integer = 0, _
                        Optional NoTipoEvento As Integer = 0) As DbDataReader

    ''' <summary>
    ''' The key order is user then NSU, and it is repeated in _excluir, _existe and
    ''' _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoaUsuaria As Integer, _
                    ByRef NoNsu As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef EventoNFeBO As EventoNFeBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef EventoNFeBO As EventoNFeBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdPessoaUsuaria As Integer, _
                 ByRef NoNsu As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <param name="NoNsu">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdPessoaUsuaria As Integer, _
                     ByRef NoNsu As Integer) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Returns an Integer for the row named by the user and NSU.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef NoNsu As Integer) As Integer

    ''' <summary>
    ''' Receives the business object ByRef rather than the key.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef EventoNFeBO As EventoNFeBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Needs only the connection, because the check covers the whole table.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef EventoNFeBO As EventoNFeBO) As Boolean

#End Region

End Interface
