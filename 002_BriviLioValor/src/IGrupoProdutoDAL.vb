' Declares data access for GrupoProduto rows keyed by one Integer code. Only the query adds a name
' filter and a field-name argument for ordering. The other reads, maintenance and PAF checksum
' members follow the same shape as the other group interfaces here.
Option Explicit On
Option Strict On

Public Interface IGrupoProdutoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal NmGrupoProduto As String = "",
                      Optional ByVal NmCampoParaOrdernar As String = "") As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoProdutoBO As GrupoProdutoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoProdutoBO As GrupoProdutoBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As Integer) As Integer

  ''' <summary>
  ''' The parameter named CdGrupoProduto here, and in the record validation below, holds a whole
  ''' GrupoProdutoBO rather than a code.
  ''' </summary>
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As GrupoProdutoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef CdGrupoProduto As GrupoProdutoBO) As Boolean
End Interface
