' Data-access contract for TipoImpostoBO records keyed by the integer CdTipoImposto, with the
' usual read and write members plus PAF checksum update and validation for one record or the whole
' table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoImpostoDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoImposto As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoImposto As Integer) As Integer
		''' <summary>
		''' Takes the whole business object ByRef rather than the key, matching the insert and
		''' update members.
		''' </summary>
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoImpostoBO As TipoImpostoBO) As Boolean
End Interface
