' Declares the data-access contract for MovimentoDiarioRecebivelCartao records, keyed by
' CdAdministradoraCartao, CdBandeiraCartao, CdPessoaUsuaria and DtMovimento. Reads return a
' DbDataReader and writes take the matching business object.
Imports System.Data.Common

Public Interface IMovimentoDiarioRecebivelCartaoDAL

  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Int32
  ''' <summary>
  ''' The codes default to 0, and DtMovimento defaults to #12:00:00 AM#, midnight of 1 January 0001.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdAdministradoraCartao As Int32 = 0, Optional ByVal CdBandeiraCartao As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtMovimento As DateTime = #12:00:00 AM#) As DbDataReader
  ''' <summary>
  ''' The same four ByRef values, including the DateTime, recur in _excluir, _existe and
  ''' _obterNoCheckSum.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Int32, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As DateTime) As DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Int32, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As DateTime)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Int32, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As DateTime) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdAdministradoraCartao As Int32, ByRef CdBandeiraCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtMovimento As DateTime) As Integer

End Interface
