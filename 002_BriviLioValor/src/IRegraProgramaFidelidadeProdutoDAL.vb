' Declares the data-access contract for RegraProgramaFidelidadeProduto rows, which belong to a
' rule. Their key is CdPessoaUsuaria, CdRegraProgramaFidelidade and NoRegra, and there are no PAF
' checksum members.
Imports System.Data.Common
Imports fbd = FirebirdSql.Data.FirebirdClient

Public Interface IRegraProgramaFidelidadeProdutoDAL

	''' <summary>
	''' Unlike the other contracts, the identifier lookup also takes a person and a rule, passed by
	''' value, so its result depends on the rule it is asked about and not on BDados alone.
	''' </summary>
	Function _consultarIdentificador(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, CdRegraProgramaFidelidade As Integer) As Integer

	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0, Optional ByVal CdRegraProgramaFidelidade As Integer = 0, Optional ByVal NoEscopo As Integer = 0, Optional ByVal NoRegra As Integer = 0, Optional ByVal NoTipoReferenciaPontuacao As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RegraProgramaFidelidadeProdutoBO As RegraProgramaFidelidadeProdutoBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) As Boolean

	''' <summary>
	''' Takes NoEscopo in place of NoRegra, so callers can ask about a rule and scope without
	''' knowing any NoRegra.
	''' </summary>
	Function _existeRegraProgramaFidelidadeProduto(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoEscopo As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdRegraProgramaFidelidade As Integer, ByRef NoRegra As Integer) As Integer

End Interface
