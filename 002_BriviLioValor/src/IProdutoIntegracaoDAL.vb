' Declares data access for per-user product integration records: a filtered query, keyed reads,
' insert, update, delete and existence checks, each taking BancoDeDados by reference first. Unlike
' the supplier and transfer interfaces, it declares no PAF checksum methods.
Imports System.Data.Common


Partial Public Interface IProdutoIntegracaoDAL
#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Both filters are Optional Integers. The caller must close the returned DbDataReader.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader
    ''' <summary>
    ''' Same key as IProdutoDAL._obter (CdPessoaUsuaria, CdProduto), so there is at most one
    ''' record here per product and user.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoIntegracaoBO As ProdutoIntegracaoBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoIntegracaoBO As ProdutoIntegracaoBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)
    ''' <summary>
    ''' CdPessoaUsuaria and CdProduto are both Integers, so passing them swapped still compiles,
    ''' here and in _excluir and _obterNoCheckSum.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer
#End Region


End Interface
