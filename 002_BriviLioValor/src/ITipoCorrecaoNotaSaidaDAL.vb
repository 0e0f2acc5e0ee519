' Data-access contract for TipoCorrecaoNotaSaidaBO records keyed by the integer
' CdTipoCorrecaoNotaSaida, covering the read and write members, existence and checksum lookup, and
' PAF checksum update and validation for a record and for the table.
Option Strict On
Option Explicit On

Imports System.Data.Common

Public Interface ITipoCorrecaoNotaSaidaDAL
		Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
		''' <summary>
		''' The only optional filter is the key itself, defaulting to 0.
		''' </summary>
		Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdTipoCorrecaoNotaSaida As Integer = 0) As DbDataReader
		Function _obter(ByRef BDados As BancoDeDados, ByRef CdTipoCorrecaoNotaSaida As Integer) As DbDataReader
		Sub _incluir(ByRef BDados As BancoDeDados, ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO)
		Sub _alterar(ByRef BDados As BancoDeDados, ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO)
		Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdTipoCorrecaoNotaSaida As Integer)
		Function _existe(ByRef BDados As BancoDeDados, ByRef CdTipoCorrecaoNotaSaida As Integer) As Boolean
		Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdTipoCorrecaoNotaSaida As Integer) As Integer
		''' <summary>
		''' Both PAF checksum updates are Subs that return no value, while the two validators below
		''' return Boolean.
		''' </summary>
		Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO)
		Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
		Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
		Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO) As Boolean
End Interface
