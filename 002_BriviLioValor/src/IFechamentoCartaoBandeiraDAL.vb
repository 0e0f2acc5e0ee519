''' <summary>
''' Declares the data access for per-brand card closing rows, keyed by CdBandeiraCartao,
''' CdFechamentoCartao and CdPessoaUsuaria, with insert, update, delete, existence and
''' checksum-number reads. It also declares receivable and receivable-settlement updates, each in
''' two variants: one fed from closing installments and one from EDI electronic summaries. The CRUD
''' members take their keys ByRef, while the receivable and listing members take CdPessoaUsuaria
''' ByVal.
''' </summary>
Public Interface IFechamentoCartaoBandeiraDAL
  Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer
  ''' <summary>
  ''' Omitted brand and closing codes arrive as Constantes.CdInexistente, but an omitted company
  ''' arrives as Constantes.CdEmpresaInexistente, so each filter has to be checked against its own
  ''' constant.
  ''' </summary>
  Function _consultar(ByRef BDados As BancoDeDados, Optional ByVal CdBandeiraCartao As Integer = Constantes.CdInexistente, Optional ByVal CdFechamentoCartao As Integer = Constantes.CdInexistente, Optional ByVal CdPessoaUsuaria As Integer = Constantes.CdEmpresaInexistente) As Common.DbDataReader
  Function _obter(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader
  Sub _incluir(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO)
  Sub _alterar(ByRef BDados As BancoDeDados, ByRef FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO)
  Sub _excluir(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer)
  Function _existe(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Boolean
  Function _obterNoCheckSum(ByRef BDados As BancoDeDados, ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As Integer

  ''' <summary>
  ''' Each receivable operation returns a Boolean and also passes text back through the ByRef
  ''' DsAviso, so callers have to read both values after the call.
  ''' </summary>
  Function _recebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean
  Function _recebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean
  Function _baixaRecebivelCartaoAtualizarDeParcelaFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean
  Function _baixaRecebivelCartaoAtualizarDeResumoEletronicoCartaoEDI(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean
  Function _movimentoDiarioRecebivelCartaoAtualizar(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByRef DsAviso As String) As Boolean
  ''' <summary>
  ''' Unlike _consultar, this takes CdPessoaUsuaria first and has no brand filter, so it covers
  ''' every brand row of one closing.
  ''' </summary>
  Function _consultarFechamentoCartaoBandeira(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As Common.DbDataReader

End Interface
