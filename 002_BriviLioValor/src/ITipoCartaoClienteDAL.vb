' Data-access contract for TipoCartaoClienteBO records keyed by the integer CdTipoCartao, with the
' usual read and write members and PAF checksum maintenance and validation at record and table
' level.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoCartaoClienteDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCartao As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCartaoClienteBO As TipoCartaoClienteBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCartaoClienteBO As TipoCartaoClienteBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaoClienteBO As TipoCartaoClienteBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		''' <summary>
		''' Record-level validation returns Boolean and takes the business object ByRef, so an
		''' implementation could reassign the caller's object variable.
		''' </summary>
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaoClienteBO As TipoCartaoClienteBO) As Boolean
End Interface
