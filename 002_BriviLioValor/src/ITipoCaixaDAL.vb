' Data-access contract for TipoCaixaBO records keyed by the Byte CdTipoCaixa, together with PAF
' checksum update and validation per record and per table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoCaixaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCaixa As Byte = 0) As DbDataReader
		''' <summary>
		''' A Byte key limits codes to 0 through 255. Under Option Strict On, a caller holding an
		''' Integer must convert it explicitly, and CByte(256) throws OverflowException.
		''' </summary>
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCaixa As Byte) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO As TipoCaixaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO As TipoCaixaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCaixa As Byte)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCaixa As Byte) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCaixa As Byte) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO As TipoCaixaBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCaixaBO As TipoCaixaBO) As Boolean
End Interface
