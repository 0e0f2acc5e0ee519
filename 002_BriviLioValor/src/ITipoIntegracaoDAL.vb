Option Strict On
Option Explicit On

Imports System.Data.Common

''' <summary>
''' Data-access contract for TipoIntegracaoBO records keyed by the integer CdTipoIntegracao, with
''' read, write, existence and checksum-lookup members and no PAF checksum members.
''' </summary>
Public Interface ITipoIntegracaoDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' The key is the only optional filter, defaulting to 0.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoIntegracao As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoIntegracaoBO As TipoIntegracaoBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoIntegracaoBO As TipoIntegracaoBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoIntegracao As Integer) As Integer
End Interface
