' Declares data access for GrupoNBM rows keyed by one Integer code: a query and a single-row read
' returned as DbDataReader, maintenance through GrupoNBMBO, existence and checksum-number reads,
' and PAF checksum update and validation.
Option Explicit On
Option Strict On

Public Interface IGrupoNBMDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoNBM As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoNBM As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoNBMBO As GrupoNBMBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoNBMBO As GrupoNBMBO)

  ''' <summary>
  ''' Because the code is declared ByRef, an implementation that assigns to it changes the caller's
  ''' variable.
  ''' </summary>
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoNBM As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoNBM As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoNBM As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoNBMBO As GrupoNBMBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoNBMBO As GrupoNBMBO) As Boolean
End Interface
