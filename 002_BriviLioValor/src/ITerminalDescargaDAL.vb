' Data-access contract for TerminalDescargaBO records keyed by CdPessoaUsuaria and
' CdTerminalDescarga, with the connection passed first to every member. Fetch, delete, existence
' and checksum members repeat that two-part key, and query takes the same fields as optional
' filters plus NmTerminal.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITerminalDescargaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTerminalDescarga As Integer = 0, Optional ByVal NmTerminal As String = "") As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TerminalDescargaBO As TerminalDescargaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TerminalDescargaBO As TerminalDescargaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTerminalDescarga As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TerminalDescargaBO As TerminalDescargaBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		''' <summary>
		''' Table-level validation takes only the connection and returns Boolean, while its
		''' record-level partner also needs the business object.
		''' </summary>
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TerminalDescargaBO As TerminalDescargaBO) As Boolean
End Interface
