' Data-access contract for TipoImportacaoVendaECFBO records keyed by the integer
' CdTipoImportacaoVendaECF, with read, write, existence and checksum-lookup members but no PAF
' checksum members.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoImportacaoVendaECFDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' The key is the sole optional filter and defaults to 0.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoImportacaoVendaECF As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoImportacaoVendaECFBO As TipoImportacaoVendaECFBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoImportacaoVendaECFBO As TipoImportacaoVendaECFBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoImportacaoVendaECF As Integer) As Integer
End Interface
