' Declares the data-access contract for RestricaoDeVenda rows keyed by CdCliente, CdPessoaUsuaria
' and CdProduto. It includes the full set of record and table PAF checksum members.
Imports System.Data.Common

Public Interface IRestricaoDeVendaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Each filter defaults to 0. These three values, in this order, are the ones _obter, _excluir,
	''' _existe and _obterNoCheckSum require ByRef.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RestricaoDeVendaBO As RestricaoDeVendaBO) As Boolean

End Interface
