''' <summary>
''' Declares data access for tasks: lookup by IdTarefa, a query by optional id, description or
''' title, and insert, update, delete, existence and checksum calls on a ByRef BancoDeDados.
''' </summary>
Public Interface ITarefaDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Omitted criteria arrive as 0 or "", the same as passing those values.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdTarefa As Integer = 0,
                        Optional ByVal DsTarefa As String = "",
                        Optional ByVal DsTituloTarefa As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdTarefa As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef TarefaBO As TarefaBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef TarefaBO As TarefaBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef IdTarefa As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdTarefa As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdTarefa As Integer) As Integer

End Interface
