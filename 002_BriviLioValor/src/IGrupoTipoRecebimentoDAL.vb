' Declares data access for GrupoTipoRecebimento rows keyed by one Integer code. Reads return
' DbDataReader and maintenance takes a GrupoTipoRecebimentoBO. PAF checksums come as an update and
' validate pair for a single record and another for the whole table, and the table pair needs only
' the BancoDeDados context.
Option Explicit On
Option Strict On

Public Interface IGrupoTipoRecebimentoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' When called without the code, the implementation receives 0 as the filter value.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoTipoRecebimento As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoTipoRecebimento As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO) As Boolean
End Interface
