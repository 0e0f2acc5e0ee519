' Defines the data-access contract for records keyed by CdAutomacaoBomba, CdPessoaUsuaria and
' NoTarefaIdentificacaoRFIDAutomacao, and every member takes the BancoDeDados connection first.
' Fetch, delete, existence check and checksum lookup all repeat that three-part key. Insert and
' update take the whole business object instead.
Option Strict On
Option Explicit On

Imports System.Data.Common
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Net.Mime.MediaTypeNames

Imports NReco.PdfGenerator

Public Interface ITarefaIdentificacaoRFIDAutomacaoDAL
		''' <summary>
		''' Returns Long, not the Integer used by the sibling contracts, which is the same type as
		''' NoTarefaIdentificacaoRFIDAutomacao.
		''' </summary>
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Long
		''' <summary>
		''' IcConcluido defaults to -1 while the other integer filters default to 0, so inside an
		''' implementation an omitted IcConcluido differs from an explicit 0.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAutomacaoBomba As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DsIdentificadorCartao As String = "", Optional ByVal IcConcluido As Integer = -1, Optional ByVal NoTarefa As Integer = 0, Optional ByVal NoTarefaIdentificacaoRFIDAutomacao As Long = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoTarefaIdentificacaoRFIDAutomacao As Long) As Integer
End Interface
