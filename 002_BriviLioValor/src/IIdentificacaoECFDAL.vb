' Declares data access for IdentificacaoECF rows keyed by three Integers: CdMarcaECF, CdModelo and
' CdVersao. The query takes each of them as an optional filter defaulting to 0. The read, delete,
' existence and checksum-number members require all three in that order, and maintenance and PAF
' record checksums take an IdentificacaoECFBO.
Option Explicit On
Option Strict On

Public Interface IIdentificacaoECFDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdMarcaECF As Integer = 0, Optional ByVal CdModelo As Integer = 0, Optional ByVal CdVersao As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO)

  ''' <summary>
  ''' All three arguments are positional Integers, so swapping CdModelo and CdVersao still compiles.
  ''' Passing them by name avoids that mistake.
  ''' </summary>
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdMarcaECF As Integer, ByRef CdModelo As Integer, ByRef CdVersao As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef IdentificacaoECFBO As IdentificacaoECFBO) As Boolean
End Interface
