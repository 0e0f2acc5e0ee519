''' <summary>
''' Declares database access for product price rows keyed by CdPessoaUsuaria and CdProduto. Fetch,
''' delete, existence and checksum each take that pair in the same order. _consultar can also filter
''' by last-edit user and date, and insert and update take a PrecoProdutoBO.
''' </summary>
Public Interface IPrecoProdutoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' CdUsuarioUltimaEdicao and DtUltimaEdicao are filters only. The date defaults to Nothing,
    ''' which is Date.MinValue in VB.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                            Optional ByVal CdPessoaUsuaria As Integer = 0, _
                            Optional ByVal CdProduto As Integer = 0, _
                            Optional ByVal CdUsuarioUltimaEdicao As Integer = 0, _
                            Optional ByVal DtUltimaEdicao As Date = Nothing) As System.Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef CdProduto As Integer) As System.Data.Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados, ByRef PrecoProdutoBO As PrecoProdutoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef PrecoProdutoBO As PrecoProdutoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, _
                      ByRef CdPessoaUsuaria As Integer, _
                      ByRef CdProduto As Integer)
    ''' <summary>
    ''' Verifica se o registro existe na tabela
    ''' </summary>       
    Function _existe(ByRef BDados As BancoDeDados, _
                         ByRef CdPessoaUsuaria As Integer, _
                         ByRef CdProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, _
                             ByRef CdPessoaUsuaria As Integer, _
                             ByRef CdProduto As Integer) As Integer


End Interface
