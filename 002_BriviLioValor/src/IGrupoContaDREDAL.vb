' Declares data access for GrupoContaDRE rows, each named by the pair of group code and
' CdPessoaUsuaria. The read, delete, existence and checksum-number members all take that same
' pair, so changing the key means changing every one of them. The query instead takes optional
' filters, including a name, and the BO-based members carry the key inside GrupoContaDREBO.
Option Explicit On
Option Strict On

Public Interface IGrupoContaDREDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' Each filter that is left out arrives as 0 or as an empty string.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoContaDRE As Integer = 0,
                      Optional ByVal CdPessoaUsuaria As Integer = 0,
                      Optional ByVal NmGrupoContaDRE As String = "") As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoContaDRE As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoContaDREBO As GrupoContaDREBO) As Boolean
End Interface
