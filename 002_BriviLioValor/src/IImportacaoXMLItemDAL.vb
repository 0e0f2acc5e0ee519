' Declares data access for ImportacaoXMLItem rows keyed by CdPessoaUsuaria, DsChaveNfe and NoItem.
' The first two are the same parameters that name a record in IImportacaoXMLDAL. The read, delete,
' existence and checksum-number members take the whole triple, and maintenance and PAF record
' checksums take an ImportacaoXMLItemBO.
Option Explicit On
Option Strict On

Public Interface IImportacaoXMLItemDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' The filters include CdProduto as an Integer and CdProdutoFornecedor as a String. Any filter
  ''' left out arrives as 0 or as an empty string.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProduto As Integer = 0,
                      Optional ByVal CdProdutoFornecedor As String = "", Optional ByVal DsChaveNfe As String = "", Optional ByVal NoItem As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String, ByRef NoItem As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String, ByRef NoItem As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String, ByRef NoItem As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String, ByRef NoItem As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO) As Boolean
End Interface
