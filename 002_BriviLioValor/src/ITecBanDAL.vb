' Defines the data-access contract for TecBanBO records whose key combines CdPessoaUsuaria,
' DsTipoOperacao and NoIdentificacao. Beside the read and write members, PAF checksum members work
' at two levels: for one record, given its business object, and for the whole table, given only
' the connection.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITecBanDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsTipoOperacao As String = "", Optional ByVal NoIdentificacao As Integer = 0) As DbDataReader
		''' <summary>
		''' The key includes a String passed ByRef like the integers, so an implementation may
		''' reassign any of the caller's key variables.
		''' </summary>
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsTipoOperacao As String, ByRef NoIdentificacao As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TecBanBO As TecBanBO) As Boolean
End Interface
