' Declares data access for HistoricoPessoa, with insert, update and PAF record checksums taking a
' HistoricoPessoaBO.
Option Explicit On
Option Strict On

Public Interface IHistoricoPessoaDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados) As Common.DbDataReader

  ''' <summary>
  ''' The read, delete, existence and checksum-number members take only the context, so which row
  ''' they address rests on BancoDeDados or on the implementation, not on a key passed by the
  ''' caller.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO)

  Sub _excluir(ByRef BDados As BancoDeDados)

  Function _existe(ByRef BDados As BancoDeDados) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HistoricoPessoaBO As HistoricoPessoaBO) As Boolean
End Interface
