''' <summary>
''' Declares the data access for employees, keyed by CdFuncionario and CdPessoaUsuaria, with CRUD
''' and PAF checksum upkeep. A parallel group of Pessoa members handles the person record through a
''' single code, another member finds an employee by CdCgcCpf, and a query takes no filter at all.
''' </summary>
Public Interface IFuncionarioDAL
#Region "Declarações de Métodos."
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' CdFuncionario defaults to Constantes.Inexistente, the company to
  ''' Constantes.CdEmpresaInexistente, and the three text filters to Constantes.Vazio.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncionario As Integer = Constantes.Inexistente, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional ByVal NmFuncionario As String = Constantes.Vazio, Optional ByVal CdCgcCpf As String = Constantes.Vazio, Optional ByVal CdIEstRg As String = Constantes.Vazio) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
  Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO)
  Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO)
  Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdFuncionario As Integer)
  Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FuncionarioBO As FuncionarioBO) As Boolean

  ''' <summary>
  ''' Apart from BDados, this takes no parameter, so it gives no company or employee filter.
  ''' </summary>
  Function _consultarFuncionarioAbastecimento(ByRef BDados As BancoDeDados) As Common.DbDataReader
  ''' <summary>
  ''' CdCgcCpf is ByRef here, whereas IFornecedorDAL's lookup takes it ByVal. An implementation can
  ''' therefore write a changed value back to the caller's variable.
  ''' </summary>
  Function _obteFuncionarioPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByRef CdCgcCpf As String) As Common.DbDataReader
  Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Common.DbDataReader
#End Region
End Interface
