''' <summary>
''' Declares database access for rows identified by one Integer, CdPessoaUsuaria. It offers a lookup
''' and a keyed fetch, both returned as DbDataReader, plus insert and update from a
''' ParametroEMailBO, delete, an existence test and an Integer checksum. Every member runs against
''' the BancoDeDados the caller passes in.
''' </summary>
Public Interface IParametroEMailDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdPessoaUsuaria defaults to 0, so a call with only the connection compiles. What 0 selects
    ''' is left to the implementing class.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0) As System.Data.Common.DbDataReader   
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader
       
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroEMailBO As ParametroEMailBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroEMailBO As ParametroEMailBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)
    
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                        ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum( _
                            ByRef BDados As BancoDeDados, _
                            ByRef CdPessoaUsuaria As Integer) As Integer
    
End Interface
