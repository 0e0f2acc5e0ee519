''' <summary>
''' Declares data access for portal client accounts: lookup by IdContaPortalCliente, a
''' multi-criteria query, and insert, update, delete, existence and checksum calls, all on a ByRef
''' BancoDeDados.
''' </summary>
Public Interface IContaPortalClienteDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Every criterion defaults to 0 or "", so an omitted argument and an explicit 0 or empty
    ''' string reach the implementation alike. Pass criteria by name to skip the rest.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal IdContaPortalCliente As Integer = 0,
                        Optional ByVal CdClienteNoPosto As Integer = 0,
                        Optional ByVal DsContaPortalCliente As String = "",
                        Optional ByVal IdConexao As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef IdContaPortalCliente As Integer) As System.Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef ContaPortalClienteBO As ContaPortalClienteBO)
    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef ContaPortalClienteBO As ContaPortalClienteBO)
    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef AjusteEDI As Integer)
    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef IdContaPortalCliente As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef IdContaPortalCliente As Integer) As Integer
End Interface
