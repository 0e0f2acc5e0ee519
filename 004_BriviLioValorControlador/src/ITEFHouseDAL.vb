''' <summary>
''' Declares data access for TEF houses: lookup by IdTefHouse, a query by optional id or DsTefHouse,
''' and insert, update, delete, existence and checksum calls.
''' </summary>
Public Interface ITEFHouseDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted arguments arrive as 0 and "", alike to explicit values.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdTefHouse As Integer = 0, Optional ByVal DsTefHouse As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdTefHouse As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef TEFHouseBO As TEFHouseBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef TEFHouseBO As TEFHouseBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdTefHouse As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdTefHouse As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdTefHouse As Integer) As Integer
End Interface
