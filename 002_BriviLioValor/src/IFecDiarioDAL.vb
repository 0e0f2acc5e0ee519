''' <summary>
''' Declares the data access for daily closing records, keyed by CdPessoaUsuaria and DtFecDiario:
''' lookup, insert, update, delete, existence and checksum-number reads, plus stock and Kardex
''' recalculation and PAF checksum upkeep. Every member takes BancoDeDados first and ByRef, so an
''' implementation may replace the caller's reference.
''' </summary>
Public Interface IFecDiarioDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' An omitted company arrives as Constantes.CdEmpresaInexistente and an omitted date as
  ''' Date.MinValue (#1/1/0001#); the DbDataReader returned keeps its connection busy until the
  ''' caller closes it.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional ByVal DtFecDiario As Date = #1/1/0001#) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FecDiarioBO As FecDiarioBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FecDiarioBO As FecDiarioBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtFecDiario As Date) As Integer
  Sub _atualizaEstoqueKardex(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer, ByRef DtInicialDeAtualizacao As Date, ByRef CdProduto As Integer, ByRef IcAtualizarKardex As Boolean)
  ''' <summary>
  ''' This takes the same date, product and company as _atualizaEstoqueKardex but in a different
  ''' order, with CdPessoaUsuaria last, so positional arguments cannot be copied from one call to
  ''' the other.
  ''' </summary>
  Function _conferirCalculoEstoque(ByRef BDados As BancoDeDados, ByRef DtInicialDeAtualizacao As Date, ByRef CdProduto As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean

  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FecDiarioBO As FecDiarioBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FecDiarioBO As FecDiarioBO) As Boolean

End Interface
