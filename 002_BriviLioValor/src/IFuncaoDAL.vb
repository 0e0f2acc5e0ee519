''' <summary>
''' Declares the data access for job functions, keyed by CdFuncao, with CRUD, existence, a
''' checksum-number read and PAF checksum upkeep. No member takes a company code.
''' </summary>
Public Interface IFuncaoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncao As Integer = Constantes.CdInexistente) As Common.DbDataReader
  ''' <summary>
  ''' _obter is keyed by the text NmFucao, while delete, existence and checksum reads take the
  ''' Integer CdFuncao, so a caller needs both values.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef NmFucao As String) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FuncaoBO As FuncaoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FuncaoBO As FuncaoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer) As Integer
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FuncaoBO As FuncaoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FuncaoBO As FuncaoBO) As Boolean
End Interface
