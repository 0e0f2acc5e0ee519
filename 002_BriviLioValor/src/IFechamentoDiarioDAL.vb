''' <summary>
''' Declares the data access for closing-control rows keyed only by CdPessoaUsuaria. It reads the
''' last management, fiscal and cash closing dates, and declares validate and correct operations
''' over a date range, with one Boolean flag for each closing kind. Each date reader returns a Date
''' value rather than a reader.
''' </summary>
Public Interface IFechamentoDiarioDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' All three date filters default to Constantes.DtInicialInexistente, so a caller that filters by
  ''' one kind leaves the other two at that constant.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional ByVal DtFechamentoCaixa As DateTime = Constantes.DtInicialInexistente, Optional ByVal DtFechamentoFiscal As DateTime = Constantes.DtInicialInexistente, Optional ByVal DtFechamentoGerencial As DateTime = Constantes.DtInicialInexistente) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FechamentoDiarioBO As FechamentoDiarioBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FechamentoDiarioBO As FechamentoDiarioBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdPessoaUsuaria As Integer) As Integer
  Function _obterDataDoUltimoFechamentoGerencial(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date
  Function _obterDataDoUltimoFechamentoFiscal(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date
  Function _obterDataDoUltimoFechamentoCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date
  ''' <summary>
  ''' Validate and correct have the same parameter list: DtInicial, DtFinal, then the flags in
  ''' fiscal, management, cash order. Note that this order differs from the order of the three
  ''' last-date readers above, which go management, fiscal, cash.
  ''' </summary>
  Sub _movimentoDiarioValidar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As DateTime, ByVal DtFinal As DateTime, ByVal IcRealizarFechamentoFiscal As Boolean, ByVal IcRealizarFechamentoGerencial As Boolean, ByVal IcRealizarFechamentoCaixa As Boolean)
  Sub _movimentoDiarioCorrigir(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtInicial As DateTime, ByVal DtFinal As DateTime, ByVal IcRealizarFechamentoFiscal As Boolean, ByVal IcRealizarFechamentoGerencial As Boolean, ByVal IcRealizarFechamentoCaixa As Boolean)


End Interface
