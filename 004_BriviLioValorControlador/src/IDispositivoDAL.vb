''' <summary>
''' Declares data access for devices: lookup by IdDispositivo, a query by optional id, name, user
''' name or series, and insert, update, delete, existence and checksum calls.
''' </summary>
Public Interface IDispositivoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted criteria arrive as 0 or "", the same as passing those values explicitly.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdDispositivo As Integer = 0,
                        Optional ByVal NmDispositivo As String = "",
                        Optional ByVal NmUsuario As String = "",
                        Optional ByVal DsSerie As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdDispositivo As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef DispositivoBO As DispositivoBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef DispositivoBO As DispositivoBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdDispositivo As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdDispositivo As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdDispositivo As Integer) As Integer
End Interface
