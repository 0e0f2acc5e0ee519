' Declares the data-access contract for packaging-transfer items, addressed only by
' CdPessoaUsuaria and NoTransferencia, with no separate item number. Records travel as
' ItemTransfEmbalagemBO, lookups return a DbDataReader to be closed by the caller, and checksum
' members come in record and table pairs.
Imports System.Data.Common

Public Interface IItemTransfEmbalagemDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' With both filters at their default of 0, the call passes no distinguishing value, and the
	''' implementation alone decides what rows that yields.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoTransferencia As Integer = 0) As DbDataReader

	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO) As Boolean

End Interface
