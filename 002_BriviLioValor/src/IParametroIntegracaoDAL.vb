''' <summary>
''' Declares database access for integration parameter rows keyed only by CdPessoaUsuaria. It offers
''' a lookup and a keyed fetch as DbDataReader, insert and update from ParametroIntegracaoBO,
''' delete, an existence test and an Integer checksum for that key.
''' </summary>
Public Interface IParametroIntegracaoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The only filter defaults to 0, so _consultar can be called with just the connection.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroIntegracaoBO As ParametroIntegracaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroIntegracaoBO As ParametroIntegracaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer) As Integer


End Interface
