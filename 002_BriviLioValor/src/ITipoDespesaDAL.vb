' Data-access contract for TipoDespesaBO records keyed by an integer, with the usual read and
' write members plus PAF checksum update and validation at record and table level.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoDespesaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' The key is named CdDespesa, not CdTipoDespesa, and every keyed member uses that same
		''' name.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdDespesa As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdDespesa As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDespesaBO As TipoDespesaBO) As Boolean
End Interface
