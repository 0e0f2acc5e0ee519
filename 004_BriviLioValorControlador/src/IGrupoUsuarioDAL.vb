''' <summary>
''' Declares data access for user groups: lookup by IdGrupoUsuario, a query by optional id or name,
''' and insert, update, delete, existence and checksum calls on a ByRef BancoDeDados.
''' </summary>
Public Interface IGrupoUsuarioDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted criteria arrive as 0 and "", indistinguishable from passing those values.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdGrupoUsuario As Integer = 0,
                        Optional ByVal NmGrupoUsuario As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdGrupoUsuario As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef GrupoUsuarioBO As GrupoUsuarioBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef GrupoUsuarioBO As GrupoUsuarioBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdGrupoUsuario As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdGrupoUsuario As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdGrupoUsuario As Integer) As Integer
End Interface
