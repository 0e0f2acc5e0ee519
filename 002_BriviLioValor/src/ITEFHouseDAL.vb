' Declares data access for records keyed by a single CdTefHouse, with no CdPessoaUsuaria key and
' no PAF checksum members.
Imports System.Data.Common
Public Interface ITEFHouseDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters are Optional with NmTefHouse first, so a positional call that passes only a
    ''' code needs a string argument before it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional NmTefHouse As String = "", Optional CdTefHouse As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef TEFHouseBO As TEFHouseBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef TEFHouseBO As TEFHouseBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTefHouse As Integer) As Integer
End Interface
