' Data-access contract for TipoApuracaoPisCofinsBO records keyed by the integer
' NoOpcaoTributacaoReceitaFederal, covering the usual read and write members plus PAF checksum
' upkeep and checks.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoApuracaoPisCofinsDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal NoOpcaoTributacaoReceitaFederal As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef NoOpcaoTributacaoReceitaFederal As Integer) As Integer
		''' <summary>
		''' Takes the whole business object ByRef rather than the key, just as the insert and update
		''' members do.
		''' </summary>
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO)
		''' <summary>
		''' The table-level update takes only the connection and no key or object, so it acts on the
		''' table as a unit.
		''' </summary>
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO) As Boolean
End Interface
