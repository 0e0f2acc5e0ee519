' Data-access contract for TipoCTeBO records keyed by CdPessoaUsuaria and CdTipoCTe, with read,
' write, existence and checksum-lookup members but no PAF checksum members.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoCTeDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' Beyond the two key fields, query adds DsTipoCte, NoModelo and NoSerie as optional
		''' filters, each defaulting to 0 or an empty string.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCTe As Integer = 0, Optional ByVal DsTipoCte As String = "", Optional ByVal NoModelo As Integer = 0, Optional ByVal NoSerie As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCTeBO As TipoCTeBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCTeBO As TipoCTeBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCTe As Integer) As Integer
End Interface
