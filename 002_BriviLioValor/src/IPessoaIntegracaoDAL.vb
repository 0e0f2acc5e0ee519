''' <summary>
''' Declares database access for person integration rows keyed by CdPessoa alone. It offers a lookup
''' and a keyed fetch as DbDataReader, insert and update from PessoaIntegracaoBO, delete, an
''' existence test and an Integer checksum.
''' </summary>
Public Interface IPessoaIntegracaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The only filter defaults to 0, so the connection alone is enough to call this.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoa As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                    ByRef CdPessoa As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PessoaIntegracaoBO As PessoaIntegracaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PessoaIntegracaoBO As PessoaIntegracaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                        ByRef CdPessoa As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoa As Integer) As Integer


End Interface
