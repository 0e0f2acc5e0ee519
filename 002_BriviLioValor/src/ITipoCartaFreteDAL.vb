' Data-access contract for TipoCartaFreteBO records keyed by the integer CdTipoCartaFrete. It
' covers the read and write members, existence and checksum lookup, and PAF checksum upkeep and
' checks for one record or the whole table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoCartaFreteDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCartaFrete As Integer = 0) As DbDataReader
		''' <summary>
		''' Returns a DbDataReader, which is forward-only, so the fetched row is read in a single
		''' pass; the reader is IDisposable and holds its connection resources until closed.
		''' </summary>
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCartaFrete As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaFreteBO As TipoCartaFreteBO) As Boolean
End Interface
