' Products counted in a stock inventory are stored as rows found by three codes: inventory,
' user-person and product. Besides the CRUD members, there are checksum update and validation
' members at both record and table level. Every member takes BancoDeDados ByRef, so an
' implementation could replace the caller's handle.
Imports System.Data.Common

Partial Public Interface IProdutoEmInventarioDeEstoqueDAL

#Region "    Metodos Crud"
    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
    ''' <summary>
    ''' The three filters have the same names and types as the three key fields taken by _obter, and
    ''' each defaults to 0.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdInventarioDeEstoque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader
    Function _obter(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader
    Sub _incluir(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO)
    Sub _alterar(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO)
    ''' <summary>
    ''' The key arguments are ByRef Integer. Passing a property copies any change back into it,
    ''' while passing a literal only passes a temporary.
    ''' </summary>
    Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)
    Function _existe(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer
    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO)
    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
    ''' <summary>
    ''' Validation returns Boolean. The record-level form takes the BO, while the table-level form
    ''' needs only the database handle.
    ''' </summary>
    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO) As Boolean
#End Region

End Interface
