' Declares the data-access contract for RelFinanceiro1 rows, with RelFinanceiro1BO carrying the
' data for inserts, updates and record checksums.
Imports System.Data.Common

Public Interface IRelFinanceiro1DAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
	''' <summary>
	''' _consultar, _obter, _excluir, _existe and _obterNoCheckSum take nothing but BDados, so no
	''' caller-supplied key narrows what they act on.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO)

	Sub _excluir(ByRef BDados As BancoDeDados)

	Function _existe(ByRef BDados As BancoDeDados) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef RelFinanceiro1BO As RelFinanceiro1BO) As Boolean

End Interface
