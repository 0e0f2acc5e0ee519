' Declares data access for HorarioTrabalho rows, each named by the pair of schedule code and
' CdPessoaUsuaria. The read, delete, existence and checksum-number members take that pair ByRef,
' while maintenance and PAF record checksums take a HorarioTrabalhoBO.
Option Explicit On
Option Strict On

Public Interface IHorarioTrabalhoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' Both filters are optional and arrive as 0 when omitted. The second one has no ByVal keyword,
  ''' but Visual Basic passes it ByVal by default.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdHorarioTrabalho As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As Common.DbDataReader

  ''' <summary>
  ''' The key arguments are ByRef, so the caller's variables receive any value the implementation
  ''' assigns to them.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdHorarioTrabalho As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef HorarioTrabalhoBO As HorarioTrabalhoBO) As Boolean
End Interface
