' Declares the data-access contract for combo product items, addressed by the triple
' CdComboProduto, CdPessoaUsuaria and CdProduto. The shared BancoDeDados comes first in every
' member, and whole-record writes pass an ItemComboProdutoBO. Lookups return a DbDataReader for
' the caller to consume and close. Checksum members pair a per-record and a per-table form.
Imports System.Data.Common

Public Interface IItemComboProdutoDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' Each omitted filter arrives as 0, so an implementation sees the same value whether the
	''' caller left the argument out or passed 0 explicitly.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdComboProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader

	''' <summary>
	''' Unlike _consultar, all three key parts here are required. Because they are ByRef, an
	''' implementation may change the caller's variables.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemComboProdutoBO As ItemComboProdutoBO) As Boolean

End Interface
