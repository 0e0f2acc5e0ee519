''' <summary>
''' Declares the data access for suppliers, keyed by CdFornecedor and CdPessoaUsuaria, with CRUD and
''' PAF checksum upkeep. A parallel group of Pessoa members handles the person record behind the
''' supplier through a single code, and another member finds a supplier by CdCgcCpf. Creating a
''' supplier therefore involves both _incluir and _incluirPessoa, and the order between them is up
''' to the caller.
''' </summary>
Public Interface IFornecedorDAL
#Region "Declarações de Métodos."
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' CdCgcCpf has no modifier and defaults to Constantes.Vazio; an omitted CdFornecedor arrives as
  ''' Constantes.Inexistente.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFornecedor As Integer = Constantes.Inexistente, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional CdCgcCpf As String = Constantes.Vazio, Optional ByVal NmPessoa As String = Constantes.Vazio) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
  Sub _incluirPessoa(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO)
  Sub _alterarPessoa(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO)
  ''' <summary>
  ''' The parameter here is named CdFornecedor, while _existePessoa and _obterPessoa take CdPessoa.
  ''' None of the Pessoa members take CdPessoaUsuaria.
  ''' </summary>
  Sub _excluirPessoa(ByRef BDados As BancoDeDados, ByRef CdFornecedor As Integer)
  Function _existePessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Boolean
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FornecedorBO As FornecedorBO) As Boolean

  Function _obterPessoa(ByRef BDados As BancoDeDados, ByRef CdPessoa As Integer) As Common.DbDataReader
  ''' <summary>
  ''' This takes CdCgcCpf ByVal and has no company code, unlike the company-scoped _obter.
  ''' </summary>
  Function _obterFornecedorPeloCdCgcCpf(ByRef BDados As BancoDeDados, ByVal CdCgcCpf As String) As Common.DbDataReader
#End Region
End Interface
