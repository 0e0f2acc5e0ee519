' Data-access contract for TipoCartaoBO records keyed by the integer CdTipoCartao, with the usual
' read and write members plus PAF checksum update and validation for a single record and for the
' whole table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoCartaoDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' NmTipoCartao is a second optional filter for query only, while fetch, delete and
		''' existence take just CdTipoCartao.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCartao As Integer = 0, Optional ByVal NmTipoCartao As String = "") As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCartao As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCartaoBO As TipoCartaoBO) As Boolean
End Interface
