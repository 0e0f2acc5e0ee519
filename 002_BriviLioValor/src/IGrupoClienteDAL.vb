''' <summary>
''' Declares the data access for customer groups, keyed by CdGrupoCliente alone, with CRUD,
''' existence, a checksum-number read and PAF checksum upkeep. No member takes CdPessoaUsuaria, even
''' though IGradeComissaoDAL pairs these groups with a company code.
''' </summary>
Public Interface IGrupoClienteDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' The group code defaults to Constantes.CdEmpresaInexistente, the same constant used for company
  ''' filters elsewhere, and the name defaults to Constantes.Vazio.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdGrupoCliente As Integer = Constantes.CdEmpresaInexistente, Optional ByVal NmGrupoCliente As String = Constantes.Vazio) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdGrupoCliente As Integer) As Integer
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GrupoClienteBO As GrupoClienteBO) As Boolean
End Interface
