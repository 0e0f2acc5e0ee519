' Declares data access for GrupoTributacaoPIS rows keyed by one Integer code: identifier lookup,
' query and single-row read as DbDataReader, maintenance through GrupoTributacaoPISBO, existence
' and checksum-number reads, and PAF checksum update and validation.
Option Explicit On
Option Strict On

Public Interface IGrupoTributacaoPISDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoTributacaoPIS As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoTributacaoPIS As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  ''' <summary>
  ''' Returns Boolean and takes only the context, so a table-level check needs no record or key from
  ''' the caller.
  ''' </summary>
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTributacaoPISBO As GrupoTributacaoPISBO) As Boolean
End Interface
