''' <summary>
''' Declares data access for external users: a query by optional CPF, phone or id, the usual CRUD
''' calls by IdUsuarioExterno, and a separate creation call from plain values.
''' </summary>
Public Interface IUsuarioExternoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal DsCPF As String = "",
                        Optional ByVal DsTelefone As String = "",
                        Optional ByVal IdUsuarioExterno As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdUsuarioExterno As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef UsuarioExternoBO As UsuarioExternoBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef UsuarioExternoBO As UsuarioExternoBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdUsuarioExterno As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdUsuarioExterno As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdUsuarioExterno As Integer) As Integer

    ''' <summary>
    ''' Creates from an IdConexaoReferencia plus DsCPF and DsTelefone, all ByVal, instead of from a
    ''' UsuarioExternoBO as _incluir does. It returns nothing to the caller.
    ''' </summary>
    Sub _criarUsuarioExterno(ByRef BDados As BancoDeDados, IdConexaoReferencia As Integer, DsCPF As String, DsTelefone As String)
End Interface
