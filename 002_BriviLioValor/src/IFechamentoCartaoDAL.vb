''' <summary>
''' Declares the data access for card closing headers, keyed by CdFechamentoCartao and
''' CdPessoaUsuaria, with CRUD and PAF checksum members. It adds paired members that list closings
''' with or without a bank entry or an expense entry, and consult/associate pairs that link one
''' installment to NoLanCcBancaria or to an expense item. In each listing trio, the "Sem" member
''' takes a Date, while the "Com" member takes a CdFechamentoCartao. The extra members take their
''' keys ByVal and put the company first.
''' </summary>
Public Interface IFechamentoCartaoDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' DtInicial defaults to Constantes.DtInicialInexistente but DtFinal defaults to Date.MinValue,
  ''' so the two bounds use different omitted values and must each be compared with their own.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdFechamentoCartao As Integer = Constantes.CdInexistente, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente, Optional ByVal NmAdministradoraCartao As String = Constantes.Vazio, Optional ByVal DtInicial As DateTime = Constantes.DtInicialInexistente, Optional ByVal DtFinal As DateTime = #1/1/0001#) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Integer
  Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO)
  Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)
  Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean
  Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBO As FechamentoCartaoBO) As Boolean

  ''' <summary>
  ''' This takes only the company and returns a reader. The next member takes a DtCreditoBanco as
  ''' well, so the two can be chained: a date read from the first result narrows the second query.
  ''' </summary>
  Function _consultarDataCreditoBancoSemLancamentoNoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader
  Function _fechamentoCartaoSemLancamentoNoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtCreditoBanco As Date) As Common.DbDataReader
  ''' <summary>
  ''' This takes a closing code instead of a date, so it addresses one closing directly.
  ''' </summary>
  Function _fechamentoCartaoComLancamentoNoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As Common.DbDataReader

  ''' <summary>
  ''' This follows the same two-step shape as the bank trio above, with DtFechamentoCartao as the
  ''' date passed to the second member.
  ''' </summary>
  Function _dataFechamentoCartaoSemLancamentoDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader
  Function _fechamentoCartaoSemLancamentoDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFechamentoCartao As Date) As Common.DbDataReader
  Function _fechamentoCartaoComLancamentoDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As Common.DbDataReader

  ''' <summary>
  ''' An installment is identified by four values: company, closing, brand and NoParcela. The
  ''' consult member returns a reader, while the associate Sub adds NoLanCcBancaria and gives
  ''' nothing back, so a failure can only surface as an exception.
  ''' </summary>
  Function _consultarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer) As Common.DbDataReader
  Sub _associarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer, ByVal NoLanCcBancaria As Integer)

  Function _consultarParcelaFechamentoCartaoBandeiraAoItemDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer) As Common.DbDataReader
  ''' <summary>
  ''' This uses the same four-part installment key as the bank association, but the target is
  ''' identified by two values, CdSeqDespesa and NoItemDespesa.
  ''' </summary>
  Sub _associarParcelaFechamentoCartaoBandeiraAoItemDespesa(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer, ByVal CdSeqDespesa As Integer, ByVal NoItemDespesa As Integer)

  ''' <summary>
  ''' The check is made per closing, without a brand or installment, so one call answers for all
  ''' installments of that closing.
  ''' </summary>
  Function _existeLancamentoBancarioQueFoiConciliado(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As Boolean

  ''' <summary>
  ''' This takes its keys ByVal with the company first, the reverse of _excluir, so the two delete
  ''' members cannot swap arguments by position.
  ''' </summary>
  Sub _excluirFechamentoCartao(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer)
  ''' <summary>
  ''' This is keyed by a DateTime for the daily closing rather than by a closing code, so it can
  ''' span several closings of the same day.
  ''' </summary>
  Function _consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronico(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal DtFecDiario As DateTime) As Common.DbDataReader

End Interface
