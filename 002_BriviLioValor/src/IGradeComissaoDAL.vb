''' <summary>
''' Declares the data access for commission grid rows. Each row is keyed by four codes in one fixed
''' order, CdFuncao, CdGrupoCliente, CdGrupoProduto and CdPessoaUsuaria, across every keyed member,
''' with CRUD and PAF checksum upkeep.
''' </summary>
Public Interface IGradeComissaoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' All four integer filters default to Constantes.CdEmpresaInexistente, including the function
  ''' and group codes, and the two name filters default to Constantes.Vazio.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFuncao As Integer = Constantes.CdEmpresaInexistente, Optional ByVal CdGrupoCliente As Integer = Constantes.CdEmpresaInexistente, Optional ByVal CdGrupoProduto As Integer = Constantes.CdEmpresaInexistente, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional ByVal NmGrupoCliente As String = Constantes.Vazio, Optional ByVal NmGrupoProduto As String = Constantes.Vazio) As Common.DbDataReader
  ''' <summary>
  ''' The keys follow the same four-part order in every member, so a swap between the two group
  ''' codes would still compile because both are Integer.
  ''' </summary>
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef GradeComissaoBO As GradeComissaoBO) As Boolean
End Interface
