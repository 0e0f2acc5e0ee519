''' <summary>
''' Declares data access for computer records keyed by CdPessoaUsuaria, DsSerie and NmComputador,
''' plus members named for switching and inspecting offline NFC-e issuing. The keyed members take
''' DsSerie before NmComputador, while the four offline members take NmComputador before DsSerie.
''' Both are Strings, so a positional swap compiles and goes unnoticed. Inserts and updates take a
''' ComputadorBO.
''' </summary>
Public Interface IComputadorDAL


  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  ''' <summary>
  ''' Filters default to 0 or "". The order here is NmComputador then DsSerie, unlike _obter and the
  ''' other keyed members.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados,
                      Optional CdPessoaUsuaria As Integer = Nothing,
                      Optional NmComputador As String = "",
                      Optional DsSerie As String = "",
                      Optional NoTipoImpresso As Integer = Nothing,
                      Optional NoModeloImpressora As Integer = Nothing) As Common.DbDataReader


  Function _obter(ByRef BDados As BancoDeDados,
                  ByRef CdPessoaUsuaria As Integer,
                  ByRef DsSerie As String,
                  ByRef NmComputador As String) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ComputadorBO As ComputadorBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ComputadorBO As ComputadorBO)

  Sub _excluir(ByRef BDados As BancoDeDados,
               ByRef CdPessoaUsuaria As Integer,
               ByRef DsSerie As String,
               ByRef NmComputador As String)

  Function _existe(ByRef BDados As BancoDeDados,
                   ByRef CdPessoaUsuaria As Integer,
                   ByRef DsSerie As String,
                   ByRef NmComputador As String) As Boolean

  Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                            ByRef CdPessoaUsuaria As Integer,
                            ByRef DsSerie As String,
                            ByRef NmComputador As String) As Integer

  ''' <summary>
  ''' Returns a Date, which is a value type, so the implementation has no null for a missing date.
  ''' It must return some Date value that callers know how to recognise.
  ''' </summary>
  Function _verificarSeComputadorVaiFazerNotaOffLine(ByRef BDados As BancoDeDados,
                                                     ByVal CdPessoaUsuaria As Integer,
                                                     ByVal NmComputador As String,
                                                     ByVal DsSerie As String) As Date

  ''' <summary>
  ''' This member and _colocarEmissaoNfceEmOnLine take identical ByVal arguments and differ only by
  ''' name, so a call to the wrong one compiles without complaint.
  ''' </summary>
  Sub _colocarEmissaoNfceEmOffLine(ByRef BDados As BancoDeDados,
                                   ByVal CdPessoaUsuaria As Integer,
                                   ByVal NmComputador As String,
                                   ByVal DsSerie As String)

  Sub _colocarEmissaoNfceEmOnLine(ByRef BDados As BancoDeDados,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal NmComputador As String,
                                  ByVal DsSerie As String)
  ''' <summary>
  ''' Returns an Integer whose signature carries no unit, so callers must match whatever unit the
  ''' implementation uses.
  ''' </summary>
  Function _ObterTempoParaEntrarOffLine(ByRef BDados As BancoDeDados,
                                   ByVal CdPessoaUsuaria As Integer,
                                   ByVal NmComputador As String,
                                   ByVal DsSerie As String) As Integer

End Interface
