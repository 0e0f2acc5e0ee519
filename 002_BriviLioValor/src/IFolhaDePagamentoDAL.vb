''' <summary>
''' Declares the data access for payroll headers, keyed by CdFolhaDePagamento and CdPessoaUsuaria,
''' with CRUD, a status update and PAF checksum upkeep. It also declares upkeep of per-employee
''' event rows keyed by CdFuncionario and CdEventoFolhaDePagamento, in expense, receipt and
''' cash-difference variants with matching update or delete members, and a text-returning check on
''' accounts payable. The header CRUD takes its keys ByRef with the payroll first, while the event
''' members take them ByVal with the company first.
''' </summary>
Public Interface IFolhaDePagamentoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' Month and year bounds are four separate Integers, all defaulting to
  ''' Constantes.NoCampoNaoPreenchido. A range from month 11 of one year to month 2 of the next
  ''' needs all four; any one omitted arrives as that constant.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFolhaDePagamento As Integer = Constantes.CdInexistente, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional NoAnoReferenciaInicial As Integer = Constantes.NoCampoNaoPreenchido, Optional NoAnoReferenciaFinal As Integer = Constantes.NoCampoNaoPreenchido, Optional NoDespesa As Integer = Constantes.NoCampoNaoPreenchido, Optional NoMesReferenciaInicial As Integer = Constantes.NoCampoNaoPreenchido, Optional NoMesReferenciaFinal As Integer = Constantes.NoCampoNaoPreenchido) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
  ''' <summary>
  ''' The status is a single Boolean passed ByVal, with the company before the payroll code, unlike
  ''' the ByRef header members above.
  ''' </summary>
  Sub _atualizarStatusFolhaDePagamentoSql(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal IcStatus As Boolean)
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FolhaDePagamentoBO As FolhaDePagamentoBO) As Boolean

  ''' <summary>
  ''' CdEventoFolhaDePagamento has no ByVal or ByRef here, which in Visual Basic means ByVal, the
  ''' same as the other keys in this group.
  ''' </summary>
  Sub _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, CdEventoFolhaDePagamento As Integer)
  Sub _atualizarRelacionadosAInclusaoOuAlteracaoDeEventoFolhaDePagamentoFuncionarioRecebimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, CdEventoFolhaDePagamento As Integer)
  ''' <summary>
  ''' This drops the event code and adds a DtLancamento, so it works on one employee's payroll at a
  ''' given posting date.
  ''' </summary>
  Sub _atualizarFolhaDePagamento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal DtLancamento As Date)
  Sub _excluirEventoFolhaDePagamentoFuncionarioDespesaEContraPartida(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
  Sub _excluirEventoFolhaDePagamentoFuncionarioRecebimentoEContaAReceber(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
  Sub _excluirEventoFolhaDePagamentoFuncionarioDiferencaCaixa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer, ByVal CdEventoFolhaDePagamento As Integer)
  ''' <summary>
  ''' This deletion stops at the employee level with no event code, unlike the three event deletions
  ''' just above it.
  ''' </summary>
  Sub _excluriFolhaDePagamentoFuncionarioValeEContaAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, ByVal CdFuncionario As Integer)
  ''' <summary>
  ''' The result is a String, not a Boolean. Because CdFuncionario is optional and defaults to
  ''' Constantes.CdInexistente, the method can be called with only the company and payroll codes.
  ''' </summary>
  Function _validarAlteracaoExclusaoDaContaAPagar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer, Optional ByVal CdFuncionario As Integer = Constantes.CdInexistente) As String


   ''' <summary>
   ''' This takes only CdPessoaUsuaria and returns a Date; no payroll code is involved.
   ''' </summary>
   Function _obterUltimoFechamentoDiarioNaTabelaEmpresaUsuario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Date
  ''' <summary>
  ''' This returns a reader for one payroll, given the company and payroll codes ByVal.
  ''' </summary>
  Function _verificarDiferencaDeValorEntreVlItemDespesaEVlEvento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFolhaDePagamento As Integer) As Common.DbDataReader

End Interface
