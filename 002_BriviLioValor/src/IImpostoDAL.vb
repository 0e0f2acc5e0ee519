' Declares data access for Imposto rows keyed by CdPessoaUsuaria and CdTipoImposto, both Integers.
' The query accepts either one as an optional filter defaulting to 0. The read, delete, existence
' and checksum-number members require the pair with CdPessoaUsuaria first, and maintenance and PAF
' record checksums take an ImpostoBO.
Option Explicit On
Option Strict On

Public Interface IImpostoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoImposto As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoImposto As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImpostoBO As ImpostoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImpostoBO As ImpostoBO)

  ''' <summary>
  ''' Both keys are Integer, so reversing their order still compiles; the order must match the
  ''' declaration.
  ''' </summary>
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoImposto As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoImposto As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoImposto As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImpostoBO As ImpostoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef ImpostoBO As ImpostoBO) As Boolean
End Interface
