''' <summary>
''' Declares database access for rows keyed by CdCfop and then CdPessoaUsuaria. CdCfop comes first
''' in every keyed member, so arguments passed by position must follow that order. _consultar takes
''' both as optional filters plus a text filter, and insert and update take a
''' ParametroSpedPisCofinsCfopBO.
''' </summary>
Public Interface IParametroSpedPisCofinsCfopDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' DsIdentificacaoContaContabil is only a filter. No keyed member takes it, so it cannot be
    ''' used to address a single row.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                               Optional ByVal CdCfop As Integer = 0, _
                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional ByVal DsIdentificacaoContaContabil As String = "") As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdCfop As Integer, _
                           ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdCfop As Integer, _
                      ByRef CdPessoaUsuaria As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdCfop As Integer, _
                         ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdCfop As Integer, _
                             ByRef CdPessoaUsuaria As Integer) As Integer


End Interface
