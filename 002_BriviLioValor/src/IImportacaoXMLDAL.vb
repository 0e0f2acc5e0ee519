' Declares data access for imported XML records keyed by CdPessoaUsuaria and the String
' DsChaveNfe. The query filters by CdPessoaRemetente, user, key, an emission-date range and
' NoNota. The read, delete, existence and checksum-number members take the key pair, and
' maintenance and PAF record checksums take an ImportacaoXMLBO.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Public Interface IImportacaoXMLDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' Omitted numeric filters arrive as 0, the key as an empty string, and both dates as
  ''' Date.MinValue, the value Nothing gives a Date.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaRemetente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0,
                      Optional ByVal DsChaveNfe As String = "", Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoNota As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLBO As ImportacaoXMLBO) As Boolean
End Interface
