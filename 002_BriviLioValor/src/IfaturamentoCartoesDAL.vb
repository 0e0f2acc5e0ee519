' Declares data access for card billing rows, keyed by a receivable code and a user. The read
' members return a DbDataReader, the write members take the business object, and exclusion and
' existence take the two key parts. The PAF region adds a checksum-number lookup plus checksum
' update and validation at record and table level.
Imports System
Imports System.Data.Common
Public Interface IFaturamentoCartoesDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' Both filters default to 0, so an omitted filter reaches the implementation as code 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdContaAReceber As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0) As DbDataReader

    ''' <summary>
    ''' Both key parts are Integer and come in the order receivable then user. Swapping them
    ''' positionally compiles but addresses a different row.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdContaAReceber As Integer, _
                    ByRef CdPessoaUsuaria As Integer) As DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef FaturamentoCartoesBO As FaturamentoCartoesBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef FaturamentoCartoesBO As FaturamentoCartoesBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdContaAReceber As Integer, _
                 ByRef CdPessoaUsuaria As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdContaAReceber">Id do Registro</param>
    ''' <param name="CdPessoaUsuaria">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdContaAReceber As Integer, _
                     ByRef CdPessoaUsuaria As Integer) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Takes the same two-part key as _obter and _existe and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdContaAReceber As Integer, _
                      ByRef CdPessoaUsuaria As Integer) As Integer

    ''' <summary>
    ''' Receives the business object ByRef, so the row it concerns is identified by that object's
    ''' values.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef FaturamentoCartoesBO As FaturamentoCartoesBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Returns a Boolean for the whole table and takes only the connection.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef FaturamentoCartoesBO As FaturamentoCartoesBO) As Boolean

#End Region

End Interface
