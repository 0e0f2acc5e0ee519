''' <summary>
''' Declares data access for system modules: lookup by IdModuloSistema, a query by optional id or
''' name, and insert, update, delete, existence and checksum calls on a ByRef BancoDeDados.
''' </summary>
Public Interface IModuloSistemaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted criteria arrive as 0 and "", the same as passing them.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdModuloSistema As Integer = 0,
                        Optional ByVal NmModuloSistema As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdModuloSistema As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ModuloSistemaBO As ModuloSistemaBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ModuloSistemaBO As ModuloSistemaBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdModuloSistema As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdModuloSistema As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdModuloSistema As Integer) As Integer
End Interface
