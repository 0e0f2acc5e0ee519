''' <summary>
''' Declares the data-access contract for the products within a price negotiation. The key is the
''' negotiation code, the user and the product. It covers query, keyed read, insert, update, delete,
''' an existence test and checksum upkeep per record and per table.
''' </summary>
Public Interface INegociacaoDePrecoProdutoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' All four filters default to 0, so a value of 0 cannot be searched for explicitly.
    ''' NoTipoNegociacao can be filtered on but is not part of the key.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdNegociacaoDePreco As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdProduto As Integer = 0, _
                        Optional NoTipoNegociacao As Integer = 0) As Data.Common.DbDataReader
    ''' <summary>
    ''' The key order is negotiation, user, product, which extends the parent negotiation key with
    ''' CdProduto.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer
    ''' <summary>
    ''' The record-level checksum methods read the key and data from the BO.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoProdutoBO As NegociacaoDePrecoProdutoBO) As Boolean
End Interface
