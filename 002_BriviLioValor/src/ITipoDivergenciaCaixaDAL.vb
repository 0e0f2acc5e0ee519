' Data-access contract for TipoDivergenciaCaixaBO records keyed by the integer
' CdTipoDivergenciaCaixa. It has the usual read and write members, existence and checksum lookup,
' and PAF checksum upkeep and validation for a record or the whole table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoDivergenciaCaixaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' Beside the key, query adds DsDivergenciaCaixa and NoNaturezaDivergencia as optional
		''' filters, defaulting to an empty string and 0.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoDivergenciaCaixa As Integer = 0, Optional ByVal DsDivergenciaCaixa As String = "", Optional ByVal NoNaturezaDivergencia As Integer = 0) As DbDataReader
		''' <summary>
		''' Fetch needs only CdTipoDivergenciaCaixa; the other query fields play no part in the key.
		''' </summary>
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoDivergenciaCaixa As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoDivergenciaCaixa As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoDivergenciaCaixa As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoDivergenciaCaixa As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO) As Boolean
End Interface
