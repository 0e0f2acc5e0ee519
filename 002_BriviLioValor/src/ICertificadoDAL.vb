''' <summary>
''' Declares data access for certificate records keyed by CdPessoaUsuaria and the DsCertificado
''' string. It adds a lookup that starts from a computer name and series instead of a certificate
''' key. _incluir and _alterar take a CertificadoBO, and the members that return readers leave
''' closing them to the caller.
''' </summary>
Public Interface ICertificadoDAL


 Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

 Function _consultar(ByRef BDados As BancoDeDados,
                     Optional CdPessoaUsuaria As Integer = Nothing,
                     Optional DsCertificado As String = "") As Common.DbDataReader

 Function _obter(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef DsCertificado As String) As Common.DbDataReader

 Sub _incluir(ByRef BDados As BancoDeDados, ByRef CertificadoBO As CertificadoBO)

 Sub _alterar(ByRef BDados As BancoDeDados, ByRef CertificadoBO As CertificadoBO)

 Sub _excluir(ByRef BDados As BancoDeDados,
              ByRef CdPessoaUsuaria As Integer,
              ByRef DsCertificado As String)

 Function _existe(ByRef BDados As BancoDeDados,
                  ByRef CdPessoaUsuaria As Integer,
                  ByRef DsCertificado As String) As Boolean

 Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                           ByRef CdPessoaUsuaria As Integer,
                           ByRef DsCertificado As String) As Integer

 ''' <summary>
 ''' Takes NmComputador before DsSerie, the same order as the offline members of IComputadorDAL but
 ''' the reverse of IComputadorDAL._obter. Both are Strings, so a swap still compiles.
 ''' </summary>
 Function _obterCertificadoComBaseNoCompatador(ByRef BDados As BancoDeDados,
                                               ByVal CdPessoaUsuaria As Integer,
                                               ByVal NmComputador As String,
                                               ByVal DsSerie As String) As Common.DbDataReader
End Interface
