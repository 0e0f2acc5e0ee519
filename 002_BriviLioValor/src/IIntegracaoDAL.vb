''' <summary>
''' Declares data access for Integracao records keyed by one Integer IdIntegracao: identifier
''' lookup, a query whose key filter defaults to 0, a single-row read as DbDataReader, maintenance
''' through IntegracaoBO, and existence and checksum-number reads. It sets no Option statements, so
''' the project's compiler settings apply.
''' </summary>
Public Interface IIntegracaoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal IdIntegracao As Integer = 0) As Common.DbDataReader

  Function _obter(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Common.DbDataReader

  Sub _incluir(ByRef BDados As BancoDeDados, ByRef IntegracaoBO As IntegracaoBO)

  Sub _alterar(ByRef BDados As BancoDeDados, ByRef IntegracaoBO As IntegracaoBO)

  Sub _excluir(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer)

  Function _existe(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef IdIntegracao As Integer) As Integer
End Interface
