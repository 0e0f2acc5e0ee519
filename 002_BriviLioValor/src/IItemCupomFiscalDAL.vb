' Declares the data-access contract for fiscal receipt items. Each item is addressed by five
' parts: user, emission date, receipt number, printer number and item number. The key-based
' members share that parameter order, and _consultar takes the same five as optional filters.
' Whole-record writes pass an ItemCupomFiscalBO. Lookups return a DbDataReader that the caller
' must close.
Imports System.Data.Common

Public Interface IItemCupomFiscalDAL

	Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

	''' <summary>
	''' NoImpressora and NoItem are Byte, so they hold 0 to 255. An Integer argument such as 300
	''' raises OverflowException when VB converts it, before any implementation runs.
	''' </summary>
	Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As Date = # 12:00:00 AM #, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0, Optional ByVal NoItem As Byte = 0) As DbDataReader

	''' <summary>
	''' The date is part of the key, so two items with equal numbers on different emission dates are
	''' addressed separately.
	''' </summary>
	Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer,
				   ByRef NoImpressora As Byte, ByRef NoItem As Byte) As DbDataReader

	Sub _incluir(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO)

	Sub _alterar(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO)

	Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer,
				ByRef NoImpressora As Byte, ByRef NoItem As Byte)

	Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer,
					ByRef NoImpressora As Byte, ByRef NoItem As Byte) As Boolean

	Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer,
					ByRef NoImpressora As Byte, ByRef NoItem As Byte) As Integer

	Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO)

	Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

	Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

	Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ItemCupomFiscalBO As ItemCupomFiscalBO) As Boolean

End Interface
