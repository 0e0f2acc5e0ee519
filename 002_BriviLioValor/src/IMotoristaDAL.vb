' Declares the data-access contract for Motorista records, keyed by CdPessoa. Alongside the
' Motorista members, a parallel set of include, alter, delete, exists and get calls works on
' Pessoa with the same key and business object. A separate lookup finds a Motorista by the
' CdCgcCpf string.
Imports System.Data.Common

Public Interface IMotoristaDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
	''' <summary>
	''' The code defaults to 0 and both strings to empty.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoa As Int32 = 0 _
		, Optional ByVal CdCgcCpf As String = "" _
		, Optional ByVal NmPessoa As String = "") As DbDataReader
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As DbDataReader
	Sub _incluir(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO)
	Sub _alterar(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO)
	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32)
	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As Boolean
	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As Integer

	''' <summary>
	''' Takes the same MotoristaBO as _incluir, so one object feeds both the Pessoa and the
	''' Motorista writes.
	''' </summary>
	Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO)
	Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef MotoristaBO As MotoristaBO)
	Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32)
	Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As Boolean
	Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Int32) As DbDataReader

	''' <summary>
	''' Takes CdCgcCpf ByVal and returns a reader, unlike _existe, which answers only a Boolean.
	''' </summary>
	Function _obterMotoristaPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String) As DbDataReader

End Interface
