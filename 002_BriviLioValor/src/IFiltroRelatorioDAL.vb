''' <summary>
''' Declares the data access for report filters, keyed by CdFiltroRelatorio, with CRUD, existence, a
''' checksum-number read and PAF checksum upkeep. No member takes a company code.
''' </summary>
Public Interface IFiltroRelatorioDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' The code defaults to Constantes.CdInexistente and both text filters default to
  ''' Constantes.Vazio. A caller filtering only by NmFiltroRelatorio has to use a named argument or
  ''' pass the two defaults before it.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFiltroRelatorio As Integer = Constantes.CdInexistente, Optional ByVal DsFiltroRelatorio As String = Constantes.Vazio, Optional ByVal NmFiltroRelatorio As String = Constantes.Vazio) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFiltroRelatorio As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FiltroRelatorioBO As FiltroRelatorioBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FiltroRelatorioBO As FiltroRelatorioBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFiltroRelatorio As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFiltroRelatorio As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFiltroRelatorio As Integer) As Integer
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FiltroRelatorioBO As FiltroRelatorioBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FiltroRelatorioBO As FiltroRelatorioBO) As Boolean
End Interface
