' Declares the data-access contract for RelatorioFavorito rows, linking a CdRelatorio to a
' CdUsuario under a CdPessoaUsuaria, with no PAF checksum members.
Imports System.Data.Common

Public Interface IRelatorioFavoritoDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRelatorio As Integer = 0, Optional ByVal CdUsuario As Integer = 0) As DbDataReader

	''' <summary>
	''' All three values are needed to address one row, here and in _excluir, _existe and
	''' _obterNoCheckSum. _consultar accepts any subset of them, each defaulting to 0.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RelatorioFavoritoBO As RelatorioFavoritoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RelatorioFavoritoBO As RelatorioFavoritoBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRelatorio As Integer, ByRef CdUsuario As Integer) As Integer

End Interface
