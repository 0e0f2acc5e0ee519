' Declares data access for HistoricoProduto. Maintenance and PAF record checksums use a
' HistoricoProdutoBO, and only the query takes a filter, CdPessoaUsuaria, which arrives as 0 when
' omitted.
Option Explicit On
Option Strict On

Public Interface IHistoricoProdutoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0) As Common.DbDataReader

  ''' <summary>
  ''' Like delete, existence and the checksum-number read, this takes no key argument, so which row
  ''' it reads depends on the context or the implementation.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO)

  Sub _excluir(ByRef BDados As BancoDeDados)

  Function _existe(ByRef BDados As BancoDeDados) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoProdutoBO As HistoricoProdutoBO) As Boolean
End Interface
