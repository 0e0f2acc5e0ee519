' Declares the data-access operations on produced items, matching IItemInsumoProducaoDAL member
' for member but taking ItemProduzidoBO objects.
Imports System.Data.Common

''' <summary>
''' Contract for produced items, keyed by CdPessoaUsuaria, CdProducaoProduto and CdProduto. Like
''' IItemInsumoProducaoDAL, it has no PAF checksum members.
''' </summary>
Public Interface IItemProduzidoDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' Unlike _obter, the key parts here are ByVal with default 0, so an implementation cannot
	''' reassign the caller's arguments.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProducaoProduto As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader

	''' <summary>
	''' The returned DbDataReader goes to the caller, who has to read it and then close it.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemProduzidoBO As ItemProduzidoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemProduzidoBO As ItemProduzidoBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer)

	''' <summary>
	''' Takes the same full three-part key as _obter, _excluir and _obterNoCheckSum, but answers
	''' with only a Boolean.
	''' </summary>
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As Integer

End Interface
