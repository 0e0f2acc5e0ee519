''' <summary>
''' Declares the data-access contract for price negotiations keyed by negotiation code and user. It
''' offers a filtered query, a keyed read, insert, update, delete, an existence test and a
''' checksum-number lookup. Readers are returned open.
''' </summary>
Public Interface INegociacaoDePrecoDAL
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' IcAtivo defaults to -1 while every other filter defaults to 0. This means an explicit 0 for
    ''' IcAtivo can be told apart from an omitted one, which is not true for the other filters.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, _
                        Optional CdCliente As Integer = 0, _
                        Optional CdGrupoCliente As Integer = 0, _
                        Optional CdNegociacaoDePreco As Integer = 0, _
                        Optional CdPessoaUsuaria As Integer = 0, _
                        Optional CdTipoVenda As Integer = 0, _
                        Optional IcAtivo As Integer = -1, _
                        Optional NoPublicoAlvo As Integer = 0) As Data.Common.DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As Data.Common.DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoBO As NegociacaoDePrecoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef NegociacaoDePrecoBO As NegociacaoDePrecoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdNegociacaoDePreco As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
End Interface
