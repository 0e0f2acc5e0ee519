Option Strict On
Option Explicit On

Imports System.Data.Common

''' <summary>
''' Data-access contract for TipoKardexBO records keyed by the integer CdTipoKardex, with read,
''' write, existence and checksum-lookup members only.
''' </summary>
Public Interface ITipoKardexDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' DsTipoKardex is an optional query filter, but fetch, delete and existence take only
		''' CdTipoKardex.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoKardex As Integer = 0, Optional ByVal DsTipoKardex As String = "") As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoKardexBO As TipoKardexBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoKardexBO As TipoKardexBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoKardex As Integer) As Integer
End Interface
