' Data-access contract for TipoContaAPagarBO records keyed by the integer CdTipoContaAPagar,
' covering read and write members, existence and checksum lookup, and PAF checksum upkeep and
' validation per record and per table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoContaAPagarDAL
		''' <summary>
		''' Takes only the connection, with no key or filter, and returns an Integer, the same type
		''' as CdTipoContaAPagar.
		''' </summary>
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoContaAPagar As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoContaAPagar As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoContaAPagarBO As TipoContaAPagarBO) As Boolean
End Interface
