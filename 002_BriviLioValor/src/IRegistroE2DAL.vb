' Declares the data-access contract for RegistroE2 rows, addressed by the pair CdPessoaUsuaria and
' CdProduto. Reads return DbDataReader, and writes take a RegistroE2BO. Checksum members come in
' record and table pairs for update and validation.
Imports System.Data.Common
Imports fbd = FirebirdSql.Data.FirebirdClient

Public Interface IRegistroE2DAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' Both filters default to 0, and together they form the same pair that _obter, _excluir,
	''' _existe and _obterNoCheckSum require ByRef.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE2BO As RegistroE2BO) As Boolean

End Interface
