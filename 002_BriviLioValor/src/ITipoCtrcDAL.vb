' Data-access contract for TipoCtrcBO records keyed by CdPessoaUsuaria and CdTipoCtrc. Fetch,
' delete, existence and checksum lookup repeat that pair, and PAF checksum members update and
' validate a single record or the whole table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoCtrcDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' The two optional filters are exactly the key fields, each defaulting to 0, so a call
		''' that gives both passes the same pair that fetch takes ByRef.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoCtrc As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) As Integer
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCtrcBO As TipoCtrcBO) As Boolean
End Interface
