''' <summary>
''' Declares the data access for payroll-employee rows, keyed by CdFolhaDePagamento, CdFuncionario
''' and CdPessoaUsuaria in that order in every keyed member. It includes CRUD, existence, a
''' checksum-number read and PAF checksum upkeep, plus a member that takes a CdVale or a
''' NoContasAPagar to detach from these rows.
''' </summary>
Public Interface IFolhaDePagamentoFuncionarioDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' Six optional filters follow BDados. CdVale and NoContasAPagar have no modifier, so they are
  ''' ByVal, and both default to Constantes.CdInexistente. Since NmFuncionario is last, filtering by
  ''' name alone needs a named argument.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFolhaDePagamento As Integer = Constantes.CdInexistente, Optional ByVal CdFuncionario As Integer = Constantes.CdInexistente, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional CdVale As Integer = Constantes.CdInexistente, Optional NoContasAPagar As Integer = Constantes.CdInexistente, Optional ByVal NmFuncionario As String = Constantes.Vazio) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoFuncionarioBO As FolhaDePagamentoFuncionarioBO) As Boolean

  ''' <summary>
  ''' CdPessoaUsuaria is ByRef here, while both references are ByVal and optional. Any reference
  ''' that is omitted arrives as Constantes.CdInexistente.
  ''' </summary>
  Function _retirarValeOuContaAPagarDaFolhaDePagamentoFuncionario(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, Optional ByVal CdVale As Integer = Constantes.CdInexistente, Optional ByVal NoContasAPagar As Integer = Constantes.CdInexistente)
End Interface
