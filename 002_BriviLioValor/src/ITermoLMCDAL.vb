' Data-access contract for TermoLMCBO records whose sole key is the string DsTermo, including PAF
' checksum update and validation for a single record and for the whole table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITermoLMCDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' Takes the same single field as the key, but as an optional ByVal argument, unlike the
		''' ByRef key of the fetch, delete and existence members.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal DsTermo As String = "") As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef DsTermo As String) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TermoLMCBO As TermoLMCBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TermoLMCBO As TermoLMCBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef DsTermo As String)
		Function _existe(ByRef BDados As BancoDeDados, ByRef DsTermo As String) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef DsTermo As String) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TermoLMCBO As TermoLMCBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TermoLMCBO As TermoLMCBO) As Boolean
End Interface
