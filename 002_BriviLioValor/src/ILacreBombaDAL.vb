' Declares the data-access contract for pump seal records, addressed by CdBomba, CdLacreBomba and
' CdPessoaUsuaria. Records travel as LacreBomboBO objects, lookups return a DbDataReader to be
' closed by the caller, and checksum members pair record and table forms for update and
' validation.
Imports System.Data.Common

Public Interface ILacreBombaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' DsLacreBomba is a filter only and is absent from the three-part key used by _obter and
	''' _existe.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBomba As Integer = 0, Optional ByVal CdLacreBomba As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsLacreBomba As String = "") As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef LacreBombaBO As LacreBombaBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef LacreBombaBO As LacreBombaBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LacreBombaBO As LacreBombaBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef LacreBombaBO As LacreBombaBO) As Boolean

End Interface
