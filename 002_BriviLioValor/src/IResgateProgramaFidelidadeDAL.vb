' Declares the data-access contract for ResgateProgramaFidelidade rows, each addressed by a single
' NoResgateProgramaFidelidade, with no PAF checksum members.
Imports System.Data.Common

Public Interface IResgateProgramaFidelidadeDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' HrResgateProgramaFidelidadeInicial and HrResgateProgramaFidelidadeFinal each default to
	''' Nothing, which is Date.MinValue. CdVeiculo is a String filter defaulting to an empty string.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBrindeFidelidade As Integer = 0, Optional ByVal CdClienteFidelidade As Integer = 0, Optional ByVal HrResgateProgramaFidelidadeInicial As Date = Nothing, Optional ByVal HrResgateProgramaFidelidadeFinal As Date = Nothing, Optional ByVal NoResgateProgramaFidelidade As Integer = 0, Optional CdVeiculo As String = "") As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef NoResgateProgramaFidelidade As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef NoResgateProgramaFidelidade As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef NoResgateProgramaFidelidade As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NoResgateProgramaFidelidade As Integer) As Integer
	''' <summary>
	''' Unlike _incluir, which takes a ResgateProgramaFidelidadeBO, this insert takes separate
	''' values by value and returns an Integer.
	''' </summary>
	Function _incluirResgateProgramaFidelidade(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFuncionario As Integer, ByVal CdVeiculo As String, ByVal NoResgateProgramaFidelidade As Integer) As Integer

End Interface
