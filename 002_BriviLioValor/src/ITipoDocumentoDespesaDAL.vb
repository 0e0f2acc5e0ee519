' Data-access contract for TipoDocumentoDespesaBO records keyed by the integer
' CdTipoDocumentoDespesa, with read, write, existence and checksum-lookup members and no PAF
' checksum members.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoDocumentoDespesaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' IcUtilizadoEmFolha defaults to -1, not 0, so its default differs from an explicit 0.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoDocumentoDespesa As Integer = 0, Optional ByVal IcUtilizadoEmFolha As Integer = -1) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoDocumentoDespesaBO As TipoDocumentoDespesaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoDocumentoDespesaBO As TipoDocumentoDespesaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoDespesa As Integer) As Integer
End Interface
