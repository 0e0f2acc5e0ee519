' Data-access contract for TerminalTEFBO records keyed by CdPessoaUsuaria and CdTerminalTEF,
' covering query, fetch, insert, update, delete, existence and checksum lookup, with no PAF
' checksum members.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITerminalTEFDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' Every optional filter defaults to 0 or an empty string, so a caller can name only the
		''' ones it needs, for example DsMACTerminalTEF alone.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTerminalTEF As Integer = 0, Optional ByVal DsIdentificadorTerminalTEF As String = "", Optional ByVal DsMACTerminalTEF As String = "", Optional ByVal DsModeloTerminal As String = "", Optional ByVal DsSerialTerminalTEF As String = "") As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TerminalTEFBO As TerminalTEFBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TerminalTEFBO As TerminalTEFBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalTEF As Integer) As Integer
End Interface
