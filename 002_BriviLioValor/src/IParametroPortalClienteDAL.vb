''' <summary>
''' Declares database access for customer-portal parameter rows keyed by CdPessoaUsuaria alone. It
''' offers a filtered lookup and a keyed fetch as DbDataReader, insert and update from
''' ParametroPortalClienteBO, delete, an existence test and an Integer checksum.
''' </summary>
Public Interface IParametroPortalClienteDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Besides the key, this can filter on IdConexaoControlador and NmApelidoPortalCliente, which
    ''' no keyed member takes. All three filters default to 0 or an empty string.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal IdConexaoControlador As Integer = 0, _
                               Optional ByVal NmApelidoPortalCliente As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader
                      

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroPortalClienteBO As ParametroPortalClienteBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroPortalClienteBO As ParametroPortalClienteBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer) As Integer
    

End Interface
