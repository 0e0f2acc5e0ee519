' Declares data access for pump manufacturer rows, each keyed by a single Integer code. It offers
' CRUD, an existence check and PAF checksum members. The read members return a DbDataReader, while
' the checksum update and record validation members take the business object. The table-level
' checksum members need only the connection.
Imports System
Imports System.Data.Common

Public Interface IFabricanteBombaDAL

#Region " IdentificadorIdentificador "

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

#End Region

#Region " Métodos do CRUD "

    ''' <summary>
    ''' The code filter defaults to 0, so an omitted filter and an explicit code 0 look the same to
    ''' the implementation.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdFabricanteBomba As Integer = 0) As DbDataReader

    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdFabricanteBomba As Integer) As DbDataReader

    ''' <summary>
    ''' Receives the business object ByRef, so the caller's instance can be updated by the
    ''' implementation.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef FabricanteBombaBO As FabricanteBombaBO)

    Sub _alterar(ByRef BDados As BancoDeDados, ByRef FabricanteBombaBO As FabricanteBombaBO)

    Sub _excluir(ByRef BDados As BancoDeDados, _
                 ByRef CdFabricanteBomba As Integer)

#End Region

#Region " Métodos de verificação de existência de um registro "

    ''' <summary>
    ''' Retorna true ou false indicando se o Registro existe ou não no Banco de Dados
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco que será consultado/alterado/excluido</param>
    ''' <param name="CdFabricanteBomba">Id do Registro</param>
    ''' <returns>Boolean</returns>
    Function _existe(ByRef BDados As BancoDeDados, _
                     ByRef CdFabricanteBomba As Integer) As Boolean


#End Region

#Region " PAF "

    ''' <summary>
    ''' Uses the same single key as _obter, _excluir and _existe, and returns an Integer.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                      ByRef CdFabricanteBomba As Integer) As Integer

    ''' <summary>
    ''' Identifies the row through the business object rather than through a bare key.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                        ByRef FabricanteBombaBO As FabricanteBombaBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    ''' <summary>
    ''' Returns a Boolean for the whole table and takes no key.
    ''' </summary>
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, _
                                           ByRef FabricanteBombaBO As FabricanteBombaBO) As Boolean

#End Region

End Interface
