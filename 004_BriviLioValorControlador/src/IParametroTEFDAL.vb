''' <summary>
''' Declares data access for TEF parameters: a query by optional client, IdTefHouse or DsLoja, plus
''' lookup, insert, update, delete, existence and checksum calls addressed by a two-part key.
''' </summary>
Public Interface IParametroTEFDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdCliente As Integer = 0,
                        Optional ByVal IdTefHouse As Integer = 0,
                        Optional ByVal DsLoja As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' IdCliente and IdTefHouse together address a row here and in _excluir, _existe and
    ''' _obterNoCheckSum, both ByRef. Passing only one is not possible.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ParametroTEFBO As ParametroTEFBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ParametroTEFBO As ParametroTEFBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdCliente As Integer, ByRef IdTefHouse As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdCliente As Integer, ByRef IdTefHouse As Integer) As Integer
End Interface
