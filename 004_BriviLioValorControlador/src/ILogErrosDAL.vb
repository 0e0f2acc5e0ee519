''' <summary>
''' Declares data access for error log rows: lookup by IdLogErros, a query by optional id, client,
''' module or client name, and insert, update, delete, existence and checksum calls.
''' </summary>
Public Interface ILogErrosDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted criteria arrive as 0 or "", so an explicit 0 behaves as an omission.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdLogErros As Integer = 0,
                        Optional ByVal IdCliente As Integer = 0,
                        Optional ByVal IdModuloSistema As Integer = 0,
                        Optional ByVal NmCliente As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdLogErros As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LogErrosBO As LogErrosBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LogErrosBO As LogErrosBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdLogErros As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdLogErros As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdLogErros As Integer) As Integer
End Interface
