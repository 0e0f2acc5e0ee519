' Declares the data-access contract for RegistroE3 rows, keyed by CdPessoaUsuaria plus a String
' NoSerie. Otherwise it mirrors the RegistroE2 contract, including the record and table PAF
' checksum pairs.
Imports System.Data.Common
Imports fbd = FirebirdSql.Data.FirebirdClient

Public Interface IRegistroE3DAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' NoSerie defaults to an empty string rather than Nothing, so implementations get a non-null
	''' string when the filter is omitted.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoSerie As String = "") As DbDataReader

	''' <summary>
	''' Because NoSerie is a String passed ByRef, an implementation may assign a new string to it,
	''' and the caller's variable would then hold that new value.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As String) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As String)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As String) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoSerie As String) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RegistroE3BO As RegistroE3BO) As Boolean

End Interface
