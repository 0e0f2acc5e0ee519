' Declares data access for records keyed by CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria and
' CdProduto: a filtered query, keyed reads, insert, update, delete and existence checks, with no
' checksum methods. Every member takes BancoDeDados by reference first.
Imports System.Data.Common

Partial Public Interface IProdutoPermitidoCentroDeCustoClienteDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' All four filters are Optional and appear in the same order as the key. The caller must close
    ''' the returned DbDataReader.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCentroDeCustoCliente As Integer = 0, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader
    ''' <summary>
    ''' The key is four Integers in the order CdCentroDeCustoCliente, CdCliente,
    ''' CdPessoaUsuaria, CdProduto. Swapping two of them still compiles, so keep this order in
    ''' _obter, _excluir, _existe and _obterNoCheckSum.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader
    ''' <summary>
    ''' _incluir and _alterar take the whole business object instead of separate key parameters.
    ''' </summary>
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO)
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)
    ''' <summary>
    ''' Because the Integer parameters are ByRef, an implementation can reassign the caller's
    ''' variables. Passing literals is still allowed, since Visual Basic then passes a temporary
    ''' copy.
    ''' </summary>
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCentroDeCustoCliente As Integer, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer
#End Region


End Interface
