' Data-access contract for TipoContaAReceberBO records keyed by the Byte CdTipoContaAReceber, with
' the usual read and write members and PAF checksum maintenance and checks for one record or the
' whole table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoContaAReceberDAL
		''' <summary>
		''' Returns Integer although the key is a Byte, so under Option Strict On a caller needs an
		''' explicit CByte to use the result as a key, and a value above 255 throws
		''' OverflowException.
		''' </summary>
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoContaAReceber As Byte = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoContaAReceber As Byte) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoContaAReceberBO As TipoContaAReceberBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoContaAReceberBO As TipoContaAReceberBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoContaAReceber As Byte)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoContaAReceber As Byte) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoContaAReceber As Byte) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoContaAReceberBO As TipoContaAReceberBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoContaAReceberBO As TipoContaAReceberBO) As Boolean
End Interface
