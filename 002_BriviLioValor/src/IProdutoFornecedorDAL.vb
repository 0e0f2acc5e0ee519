' Declares data access for supplier product records: a filtered query that returns a reader, keyed
' reads, insert, update, delete and existence checks, and PAF checksum upkeep for each record and
' for the whole table. Every member takes the same BancoDeDados by reference as its first
' argument, so one database context is passed through every call.
Imports System.Data.Common

Partial Public Interface IProdutoFornecedorDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' Each filter is Optional, so callers name only the filters they need. The caller holds the
    ''' returned DbDataReader and must close it.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFornecedor As Integer = 0, Optional ByVal CdOperacao As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdProdutoFornecedor As String = "") As DbDataReader
    ''' <summary>
    ''' The key is CdFornecedor, CdPessoaUsuaria and the String CdProdutoFornecedor. CdProduto
    ''' and CdOperacao are only filters in _consultar, so there is one record per
    ''' CdProdutoFornecedor for each supplier and user.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO)
    ''' <summary>
    ''' _excluir, _existe and _obterNoCheckSum take the same three key parameters as _obter, in the
    ''' same order.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoFornecedor As String) As Integer
    ''' <summary>
    ''' The record-level checksum methods take the business object, while the table-level pair needs
    ''' only BDados.
    ''' </summary>
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoFornecedorBO As ProdutoFornecedorBO) As Boolean
#End Region


End Interface
