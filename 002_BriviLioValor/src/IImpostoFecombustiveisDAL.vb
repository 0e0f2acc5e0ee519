''' <summary>
''' Declares data access for ImpostoFecombustiveis rows keyed by CdProdutoANP and CdUF. It covers a
''' query with both keys as optional filters defaulting to 0, a single-row read as DbDataReader,
''' maintenance through ImpostoFecombustiveisBO, and existence and checksum-number reads, with no
''' PAF members. It sets no Option statements, so the project's compiler settings apply.
''' </summary>
Public Interface IImpostoFecombustiveisDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdProdutoANP As Integer = 0, Optional ByVal CdUF As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef ImpostoFecombustiveisBO As ImpostoFecombustiveisBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef ImpostoFecombustiveisBO As ImpostoFecombustiveisBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdProdutoANP As Integer, ByRef CdUF As Integer) As Integer
End Interface
