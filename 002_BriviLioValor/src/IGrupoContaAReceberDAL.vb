' Declares the data-access contract for GrupoContaAReceber records, each addressed by one Integer
' code. Every member takes the BancoDeDados context first. Queries and single-row reads come back
' as DbDataReader. Insert, update and delete take a GrupoContaAReceberBO or the code. Existence
' and checksum-number reads return Boolean and Integer, and PAF checksums can be updated and
' validated per record and per table.
Option Explicit On
Option Strict On

''' <summary>
''' Interface para gerenciar os grupos de contas a receber.
''' </summary>
Public Interface IGrupoContaAReceberDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' A caller that omits the code passes 0 to the implementation.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoContaAReceber As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoContaAReceber As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaAReceberBO As GrupoContaAReceberBO) As Boolean

End Interface
