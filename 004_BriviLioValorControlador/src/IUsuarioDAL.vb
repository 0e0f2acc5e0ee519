''' <summary>
''' Declares data access for users: a query by optional id, group or name, a lookup by id and name,
''' and insert, update, delete, existence and checksum calls.
''' </summary>
Public Interface IUsuarioDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdUsuario As Integer = 0,
                        Optional ByVal IdGrupoUsuario As Integer = 0,
                        Optional ByVal NmUsuario As String = "") As System.Data.Common.DbDataReader
    ''' <summary>
    ''' Takes both IdUsuario and NmUsuario ByRef, while _excluir, _existe and _obterNoCheckSum take
    ''' IdUsuario alone.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdUsuario As Integer, ByRef NmUsuario As String) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef UsuarioBO As UsuarioBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef UsuarioBO As UsuarioBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdUsuario As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdUsuario As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdUsuario As Integer) As Integer
End Interface
