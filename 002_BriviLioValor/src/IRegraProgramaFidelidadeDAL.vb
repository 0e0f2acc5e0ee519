' Declares the data-access contract for RegraProgramaFidelidade rows, keyed by CdPessoaUsuaria and
' CdRegraProgramaFidelidade, with no PAF checksum members.
Imports System.Data.Common

Public Interface IRegraProgramaFidelidadeDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' The first three filters default to Nothing, which for an Integer is 0, so they behave
	''' exactly like the "= 0" defaults of the others. IcAtivo is an Integer defaulting to 0, so an
	''' omitted IcAtivo cannot be told apart from an explicit 0.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdCliente As Integer = Nothing, Optional ByVal CdClienteFidelidade As Integer = Nothing, Optional ByVal CdGrupoCliente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdRegraProgramaFidelidade As Integer = 0, Optional ByVal CdTipoVenda As Integer = 0, Optional ByVal IcAtivo As Integer = 0, Optional ByVal NoPublicoAlvo As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeBO As RegraProgramaFidelidadeBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer) As Integer

End Interface
