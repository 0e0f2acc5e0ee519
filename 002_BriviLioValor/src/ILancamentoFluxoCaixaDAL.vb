''' <summary>
''' Interface de acesso a dados do objeto LancamentoFluxoCaixa.
''' </summary>
Public Interface ILancamentoFluxoCaixaDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' The nine Optional filters default to 0 or Date.MinValue, with the dates given as an
    ''' Inicial/Final pair. NoLancamentoCaixaGeral and NoLanCcBancaria are filters here, not key
    ''' parts.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdContaGerencial As Integer = 0,
                        Optional ByVal CdLancamentoFluxoCaixa As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0,
                        Optional ByVal DtLancamentoFluxoCaixaInicial As Date = Nothing,
                        Optional ByVal DtLancamentoFluxoCaixaFinal As Date = Nothing,
                        Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
                        Optional ByVal NoLanCcBancaria As Integer = 0,
                        Optional ByVal NoOrigemLancamentoFluxoCaixa As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' The key order is CdLancamentoFluxoCaixa first and CdPessoaUsuaria second, which puts the
    ''' user after the record number. Positional calls to _excluir, _existe and _obterNoCheckSum
    ''' must follow this order.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdLancamentoFluxoCaixa As Integer,
                    ByRef CdPessoaUsuaria As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdLancamentoFluxoCaixa As Integer,
                 ByRef CdPessoaUsuaria As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdLancamentoFluxoCaixa As Integer,
                     ByRef CdPessoaUsuaria As Integer) As Boolean

    ''' <summary>
    ''' This interface declares only this checksum read, with no record or table checksum update or
    ''' validate members.
    ''' </summary>
    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdLancamentoFluxoCaixa As Integer,
                              ByRef CdPessoaUsuaria As Integer) As Integer

    Function _consultarPosicaoFinanceiraSintetica(ByRef BDados As BancoDeDados,
                                                  ByVal CdPessoaUsuaria As Integer,
                                                  ByVal DsSerieHD As String,
                                                  ByVal DtInicial As Date,
                                                  ByVal DtFinal As Date) As Common.DbDataReader

    ''' <summary>
    ''' The analytic query takes DsSerieHD, NoGrupo and NoItem but no CdPessoaUsuaria or dates,
    ''' unlike the synthetic query above.
    ''' </summary>
    Function _consultarPosicaoFinanceiraAnalitica(ByRef BDados As BancoDeDados,
                                                  ByVal DsSerieHD As String,
                                                  ByVal NoGrupo As Integer,
                                                  ByVal NoItem As Integer) As Common.DbDataReader

    ''' <summary>
    ''' The launches to process travel as one String, DsLanCcBancaria, in a format the
    ''' implementation defines. As a Sub, it returns no result to check.
    ''' </summary>
    Sub _gerarLancamentoFluxoDeCaixa(ByRef BDados As BancoDeDados,
                                     ByVal CdPessoaUsuaria As Integer,
                                     ByVal DsLanCcBancaria As String)

End Interface
