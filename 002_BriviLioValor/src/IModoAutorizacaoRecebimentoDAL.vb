' Declares the data-access contract for ModoAutorizacaoRecebimento records, keyed by the single
' CdModoAutorizacaoRecebimento. Reads return a DbDataReader, writes take a
' ModoAutorizacaoRecebimentoBO, and there are no PAF checksum members.
Imports System.Data.Common

Public Interface IModoAutorizacaoRecebimentoDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' An omitted code defaults to 0.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdModoAutorizacaoRecebimento As Int32 = 0) As DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdModoAutorizacaoRecebimento As Int32) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdModoAutorizacaoRecebimento As Int32)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdModoAutorizacaoRecebimento As Int32) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdModoAutorizacaoRecebimento As Int32) As Integer

End Interface
