''' <summary>
''' Interface de acesso a dados do objeto LanCaixaGeral.
''' </summary>
Public Interface ILanCaixaGeralDAL

    Function _consultarIdentificador(ByRef BDados As BancoDeDados) As Integer

    ''' <summary>
    ''' IcConciliado defaults to -1 while every other Integer filter defaults to 0. Because of this,
    ''' omitting it stays distinguishable from passing 0. Conciliation dates and launch dates each
    ''' come as an Inicial/Final pair, and any bound left out arrives as Date.MinValue.
    ''' </summary>
    Function _consultar(ByRef BDados As BancoDeDados,
                        Optional ByVal CdCaixa As Integer = 0,
                        Optional ByVal CdPessoaUsuaria As Integer = 0,
                        Optional ByVal DtConciliacaoInicial As Date = Nothing,
                        Optional ByVal DtConciliacaoFinal As Date = Nothing,
                        Optional ByVal DtLancamentoInicial As Date = Nothing,
                        Optional ByVal DtLancamentoFinal As Date = Nothing,
                        Optional ByVal IcConciliado As Integer = -1,
                        Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As Common.DbDataReader

    ''' <summary>
    ''' The pair CdPessoaUsuaria and NoLancamentoCaixaGeral addresses one record here and in
    ''' _excluir, _existe and _obterNoCheckSum. Keep the order the same in all four.
    ''' </summary>
    Function _obter(ByRef BDados As BancoDeDados,
                    ByRef CdPessoaUsuaria As Integer,
                    ByRef NoLancamentoCaixaGeral As Integer) As Common.DbDataReader

    Sub _incluir(ByRef BDados As BancoDeDados,
                 ByRef LanCaixaGeralBO As LanCaixaGeralBO)

    Sub _alterar(ByRef BDados As BancoDeDados,
                 ByRef LanCaixaGeralBO As LanCaixaGeralBO)

    Sub _excluir(ByRef BDados As BancoDeDados,
                 ByRef CdPessoaUsuaria As Integer,
                 ByRef NoLancamentoCaixaGeral As Integer)

    Function _existe(ByRef BDados As BancoDeDados,
                     ByRef CdPessoaUsuaria As Integer,
                     ByRef NoLancamentoCaixaGeral As Integer) As Boolean

    Function _obterNoCheckSum(ByRef BDados As BancoDeDados,
                              ByRef CdPessoaUsuaria As Integer,
                              ByRef NoLancamentoCaixaGeral As Integer) As Integer

    Sub _atualizarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                        ByRef LanCaixaGeralBO As LanCaixaGeralBO)

    Sub _atualizarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados)

    Function _validarCheckSumDeTabelaPAF(ByRef BDados As BancoDeDados) As Boolean

    Function _validarCheckSumDeRegistroPAF(ByRef BDados As BancoDeDados,
                                           ByRef LanCaixaGeralBO As LanCaixaGeralBO) As Boolean

    Function _lancamentoCaixaGeralSemRelacaoSuprimentoESangrias(ByRef BDados As BancoDeDados,
                                                                ByVal CdPessoaUsuaria As Integer,
                                                                ByVal CdCaixa As Integer) As Common.DbDataReader

    ''' <summary>
    ''' This member and _lancamentosConciliado have identical parameters and differ only in name.
    ''' Both dates are required here, unlike the optional ranges of _consultar.
    ''' </summary>
    Function _lancamentosNaoConciliado(ByRef BDados As BancoDeDados,
                                       ByVal CdPessoaUsuaria As Integer,
                                       ByVal DtInicial As Date,
                                       ByVal DtFinal As Date) As Common.DbDataReader

    Function _lancamentosConciliado(ByRef BDados As BancoDeDados,
                                    ByVal CdPessoaUsuaria As Integer,
                                    ByVal DtInicial As Date,
                                    ByVal DtFinal As Date) As Common.DbDataReader

    ''' <summary>
    ''' The batch of entries travels as a single String, DsLanCaixaGeral, and the implementation
    ''' defines its format, not this signature. _excluirConciliacaoEmLote takes the same String but
    ''' no conciliation date.
    ''' </summary>
    Sub _incluirConciliacaoEmLote(ByRef BDados As BancoDeDados,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal DtConciliacao As Date,
                                  ByVal DsLanCaixaGeral As String)

    ''' <summary>
    ''' Selects by CdCaixa instead of a String list, so with this call the caller does not name
    ''' individual entries.
    ''' </summary>
    Sub _incluirConciliacaoDoCaixa(ByRef BDados As BancoDeDados,
                                   ByVal CdPessoaUsuaria As Integer,
                                   ByVal CdCaixa As Integer,
                                   ByVal DtConciliacao As Date)

    Sub _excluirConciliacaoEmLote(ByRef BDados As BancoDeDados,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal DsLanCaixaGeral As String)

    ''' <summary>
    ''' Returns Boolean, whereas _atualizaSaldoCaixaGeral takes the same CdPessoaUsuaria and returns
    ''' nothing. A caller that needs to know the outcome must use this member.
    ''' </summary>
    Function _atualizaSaldo(ByRef BDados As BancoDeDados,
                            ByVal CdPessoaUsuaria As Integer) As Boolean

    Function _consultarCaixaGeralPorReceita(ByRef BDados As BancoDeDados,
                                            ByVal CdPessoaUsuaria As Integer,
                                            ByVal NoReceita As Integer) As Common.DbDataReader

    ''' <summary>
    ''' Adds NoRecebimento to the NoReceita lookup, which _consultarCaixaGeralPorReceita performs
    ''' with NoReceita alone.
    ''' </summary>
    Function _obterLanCaixaGeral(ByRef BDados As BancoDeDados,
                                 ByVal CdPessoaUsuaria As Integer,
                                 ByVal NoReceita As Integer,
                                 ByVal NoRecebimento As Integer) As Common.DbDataReader

    ''' <summary>
    ''' ILanCcBancariaDAL declares the same name and parameters. A class implementing both
    ''' interfaces must cover both members, and in VB a single method can do so by listing both in
    ''' its Implements clause.
    ''' </summary>
    Function _cosultarLancamentoCaixaGeralPorContaAPagar(ByRef BDados As BancoDeDados,
                                                         ByVal CdPessoaUsuaria As Integer,
                                                         ByVal NoContaAPagar As Integer) As Common.DbDataReader

    Sub _atualizaSaldoCaixaGeral(ByRef BDados As BancoDeDados,
                                 ByVal CdPessoaUsuaria As Integer)

    Function _obterSaldoCaixaGeral(ByRef BDados As BancoDeDados,
                                   ByVal CdPessoaUsuaria As Integer) As Common.DbDataReader

    ''' <summary>
    ''' Returns a DbDataReader rather than a Boolean, so the caller draws its answer from the rows
    ''' it reads. The reader should be closed before BDados runs another command.
    ''' </summary>
    Function _verificarSeExisteDiferecaoNaLanCaixaGeral(ByRef BDados As BancoDeDados,
                                                        ByVal CdPessoaUsuaria As Integer,
                                                        ByVal NoLancamentoCaixaGeral As Integer) As Common.DbDataReader

End Interface
