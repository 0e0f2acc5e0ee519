' Data-access contract for TipoDocumentoECFBO records keyed by the integer CdTipoDocumentoECF,
' covering read and write members, existence and checksum lookup, and PAF checksum upkeep and
' validation per record and per table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoDocumentoECFDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoDocumentoECF As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoDocumentoECF As Integer) As Integer
		''' <summary>
		''' Record-level checksum update takes the business object ByRef, whereas the table-level
		''' one below it takes only the connection.
		''' </summary>
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoDocumentoECFBO As TipoDocumentoECFBO) As Boolean
End Interface
