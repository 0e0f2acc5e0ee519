' Picks a data access object for each of many entity areas based on the database kind in
' FabricaDeDados.NoTipoBD, and returns it through that area's interface so callers never name a
' SqlServer class directly. Every function follows the same path: it reads NoTipoBD at call time
' and compares it with Enumerador.TipoBD.SQLSERVER2008. On a match it builds a new instance of the
' matching SqlServer-suffixed class; any other value leaves the Select Case, which has no Case
' Else, and reaches Return Nothing. No function keeps state, and nothing is cached, so each call
' yields a new, independent object. NoTipoBD is the only input the functions share.
Imports BriviLio.Valor.Comum

Partial Public Class FabricaDeDados

    ''' <summary>
    ''' NoTipoBD is read on every call rather than captured once, so the result follows its current
    ''' value. With SQLSERVER2008 this returns a new NCMCapituloCESTDALSqlServer; with any other
    ''' TipoBD value it returns Nothing. A caller that uses the result without checking for Nothing
    ''' gets a NullReferenceException in that case.
    ''' </summary>
    Public Shared Function FabricarNCMCapituloCESTDAL() As INCMCapituloCESTDAL

        ' The Select Case has a single branch and no Case Else. To support another TipoBD value, a
        ' Case must be added here and in every sibling function; any function left without that
        ' Case keeps returning Nothing for the new value.
        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMCapituloCESTDALSqlServer
        End Select

        ' Reached only when NoTipoBD matched no Case. The declared return type is an interface, so
        ' Nothing is a legal value for this unmatched path.
        Return Nothing

    End Function

    ''' <summary>
    ''' Item access and item-CEST access come from two separate functions with separate interfaces.
    ''' Calling FabricarNCMItemDAL and then FabricarNCMItemCESTDAL yields two unrelated objects, and
    ''' neither function hands out or reuses the other's instance.
    ''' </summary>
    Public Shared Function FabricarNCMItemDAL() As INCMItemDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                ' The new object is not stored anywhere in this class, so it belongs wholly to the
                ' caller. Two consecutive calls return two distinct NCMItemDALSqlServer objects,
                ' and their instance fields are not shared.
                Return New NCMItemDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNCMItemCESTDAL() As INCMItemCESTDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMItemCESTDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' None of the NCM-prefixed functions here calls another, and none depends on a value set by
    ''' another. Callers can therefore request them in any order, and requesting one never creates
    ''' or changes another.
    ''' </summary>
    Public Shared Function FabricarNCMPosicaoDAL() As INCMPosicaoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMPosicaoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNCMPosicaoCESTDAL() As INCMPosicaoCESTDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMPosicaoCESTDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNCMSubItemDAL() As INCMSubItemDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMSubItemDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNCMSubItemCESTDAL() As INCMSubItemCESTDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMSubItemCESTDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNCMSubPosicaoDAL() As INCMSubPosicaoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMSubPosicaoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNCMSubPosicaoCESTDAL() As INCMSubPosicaoCESTDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NCMSubPosicaoCESTDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Example: with NoTipoBD equal to Enumerador.TipoBD.SQLSERVER2008, a call yields a
    ''' NaturezaProdutoDALSqlServer typed as INaturezaProdutoDAL. Through that result the caller
    ''' sees only the interface's members; anything extra on the SqlServer class is reachable only
    ''' through an explicit cast.
    ''' </summary>
    Public Shared Function FabricarNaturezaProdutoDAL() As INaturezaProdutoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NaturezaProdutoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNegociacaoDePrecoDAL() As INegociacaoDePrecoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NegociacaoDePrecoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNegociacaoDePrecoProdutoDAL() As INegociacaoDePrecoProdutoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NegociacaoDePrecoProdutoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNFeCTeDAL() As INFeCTeDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NFeCTeDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Entry notes and exit notes each have their own function and interface. A caller that works
    ''' with both needs one call to each, which returns two separate objects.
    ''' </summary>
    Public Shared Function FabricarNotaEntradaDAL() As INotaEntradaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NotaEntradaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarNotaSaidaDAL() As INotaSaidaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New NotaSaidaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarObservacaoInventarioEstoqueDAL() As IObservacaoInventarioEstoqueDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ObservacaoInventarioEstoqueDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarOperacaoTEFDAL() As IOperacaoTEFDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New OperacaoTEFDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Same selection as its siblings. The only difference is the empty parentheses on the
    ''' constructor call below.
    ''' </summary>
    Public Shared Function FabricarTerminalDescargaDAL() As ITerminalDescargaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                ' New TerminalDescargaDALSqlServer() with empty parentheses calls the same
                ' parameterless constructor as the bare New form used elsewhere. The two spellings
                ' are equivalent in Visual Basic.
                Return New TerminalDescargaDALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarTermoLMCDAL() As ITermoLMCDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New TermoLMCDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPAFECFDAL() As IPAFECFDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PAFECFDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' FabricarPagamentoDAL and the PagamentoDe/PagamentoPor functions below return different
    ''' interface types. A caller that needs several of them calls each function separately and gets
    ''' one new object per call.
    ''' </summary>
    Public Shared Function FabricarPagamentoDAL() As IPagamentoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PagamentoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPagamentoDeContaDAL() As IPagamentoDeContaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PagamentoDeContaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPagamentoDeDespesaDAL() As IPagamentoDeDespesaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PagamentoDeDespesaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPagamentoPorCaixaDAL() As IPagamentoPorCaixaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PagamentoPorCaixaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPagamentoPorLanCcBancariaDAL() As IPagamentoPorLanCcBancariaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PagamentoPorLanCcBancariaDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' This function sits among the PagamentoPor functions, but the order of functions in the class
    ''' has no effect on behaviour, because each one is self-contained and reads only NoTipoBD.
    ''' </summary>
    Public Shared Function FabricarParametroColetaDeSangriaDAL() As IParametroColetaDeSangriaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroColetaDeSangriaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPagamentoPorLanCcPessoaDAL() As IPagamentoPorLanCcPessoaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PagamentoPorLanCcPessoaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarParametroAlmoxarifadoDAL() As IParametroAlmoxarifadoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroAlmoxarifadoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarParametroExtratoEletronicoVendaCartaoEDIDAL() As IParametroExtratoEletronicoVendaCartaoEDIDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroExtratoEletronicoVendaCartaoEDIDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarParametroContaGerencialDAL() As IParametroContaGerencialDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroContaGerencialDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarParametroCurvaABCDAL() As IParametroCurvaABCDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroCurvaABCDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' FabricarParametroDAL and the more specific Parametro-prefixed functions around it each
    ''' return their own interface type. The result of one cannot be passed where another's
    ''' interface is expected unless the shown types allow the conversion.
    ''' </summary>
    Public Shared Function FabricarParametroDAL() As IParametroDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarParametroLmcDAL() As IParametroLmcDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroLmcDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarParametroProgramaFidelidadeDAL() As IParametroProgramaFidelidadeDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ParametroProgramaFidelidadeDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPerdaComunicacaoBicoDAL() As IPerdaComunicacaoBicoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PerdaComunicacaoBicoDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' In Visual Basic a matching Case runs only its own block, with no fallthrough to the next.
    ''' The Return inside that block is therefore the only exit on a match, and the code after End
    ''' Select runs only when no Case matched.
    ''' </summary>
    Public Shared Function FabricarPessoaDAL() As IPessoaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PessoaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPontoFuncionarioDAL() As IPontoFuncionarioDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PontoFuncionarioDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPonVenDAL() As IPonVenDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PonVenDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarProcessoContaGerencialDAL() As IProcessoContaGerencialDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ProcessoContaGerencialDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarProducaoProdutoDAL() As IProducaoProdutoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ProducaoProdutoDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Each call builds a fresh ProdutoDALSqlServer. Code that needs the same instance across
    ''' several operations must keep the first result itself, because calling again never hands back
    ''' an earlier object.
    ''' </summary>
    Public Shared Function FabricarProdutoDAL() As IProdutoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ProdutoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarProdutoANPDAL() As IProdutoANPDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ProdutoANPDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarProdutoTerminalDAL() As IProdutoTerminalDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ProdutoTerminalDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarProdutoTransferenciaDAL() As IProdutoTransferenciaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ProdutoTransferenciaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarProgramaFidelidadeAdministradoraDAL() As IProgramaFidelidadeAdministradoraDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ProgramaFidelidadeAdministradoraDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarPromocaoDAL() As IPromocaoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New PromocaoDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' The Recebimento-prefixed functions from here on follow the same rule: a new object on
    ''' SQLSERVER2008, Nothing otherwise. No function falls back on another when it returns Nothing.
    ''' </summary>
    Public Shared Function FabricarRecebimentoDAL() As IRecebimentoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRecebimentoCupomDAL() As IRecebimentoCupomDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoCupomDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRecebimentoDeReceitaDAL() As IRecebimentoDeReceitaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoDeReceitaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRecebimentoNotaSaidaDAL() As IRecebimentoNotaSaidaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoNotaSaidaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRecebimentoPeloECFDAL() As IRecebimentoPeloECFDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoPeloECFDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRecebimentoPorCaixaDAL() As IRecebimentoPorCaixaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoPorCaixaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRecebimentoPorLanCcBancariaDAL() As IRecebimentoPorLanCcBancariaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoPorLanCcBancariaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRecebimentoPorLanCcPessoaDAL() As IRecebimentoPorLanCcPessoaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RecebimentoPorLanCcPessoaDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarReceitaDAL() As IReceitaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ReceitaDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' The result depends on NoTipoBD alone; this function takes no parameters. A caller cannot ask
    ''' for a specific database kind per call and always gets the implementation chosen by
    ''' NoTipoBD's value at that moment.
    ''' </summary>
    Public Shared Function FabricarReducaoZDAL() As IReducaoZDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ReducaoZDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRegistroDeEntradaICMSDAL() As IRegistroDeEntradaICMSDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RegistroDeEntradaICMSDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRegistroDeSaidaICMSDAL() As IRegistroDeSaidaICMSDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RegistroDeSaidaICMSDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Example: with NoTipoBD equal to SQLSERVER2008, calling FabricarRegistroE2DAL and then
    ''' FabricarRegistroE3DAL yields one RegistroE2DALSqlServer and one RegistroE3DALSqlServer, each
    ''' under its own interface. With any other value both calls return Nothing.
    ''' </summary>
    Public Shared Function FabricarRegistroE2DAL() As IRegistroE2DAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RegistroE2DALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRegistroE3DAL() As IRegistroE3DAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RegistroE3DALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarResgateDeChequeDAL() As IResgateDeChequeDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ResgateDeChequeDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarResgateFidelidadeAdministradoraDAL() As IResgateFidelidadeAdministradoraDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ResgateFidelidadeAdministradoraDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarResgateProgramaFidelidadeDAL() As IResgateProgramaFidelidadeDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ResgateProgramaFidelidadeDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRegistroExcluidoDAL() As IRegistroExcluidoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RegistroExcluidoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRegraProgramaFidelidadeDAL() As IRegraProgramaFidelidadeDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RegraProgramaFidelidadeDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRegraProgramaFidelidadeProdutoDAL() As IRegraProgramaFidelidadeProdutoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RegraProgramaFidelidadeProdutoDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRelatorioDAL() As IRelatorioDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RelatorioDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRelFinanceiro1DAL() As IRelFinanceiro1DAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                ' As in FabricarTerminalDescargaDAL, the empty parentheses after the class name
                ' change nothing. The same holds for RespBicoDALSqlServer() and
                ' RestricaoDeVendaDALSqlServer() in the next two functions.
                Return New RelFinanceiro1DALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRespBicoDAL() As IRespBicoDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RespBicoDALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarRestricaoDeVendaDAL() As IRestricaoDeVendaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New RestricaoDeVendaDALSqlServer()
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarResumoEletronicoCartaoEDIDAL() As IResumoEletronicoCartaoEDIDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New ResumoEletronicoCartaoEDIDALSqlServer
        End Select

        Return Nothing

    End Function

    Public Shared Function FabricarSaldoDiarioContaGerencialDAL() As ISaldoDiarioContaGerencialDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                Return New SaldoDiarioContaGerencialDALSqlServer
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Same pattern as every other function in this class: one read of NoTipoBD, one possible
    ''' construction, and no other side effect.
    ''' </summary>
    Public Shared Function FabricarSangriaDAL() As ISangriaDAL

        Select Case FabricaDeDados.NoTipoBD
            Case Enumerador.TipoBD.SQLSERVER2008
                ' On a SQLSERVER2008 match, control leaves here once construction completes. If
                ' the constructor throws, the exception propagates to the caller, because there is
                ' no Try around this call, and Return Nothing is not reached in that case.
                Return New SangriaDALSqlServer
        End Select

        ' Runs only when NoTipoBD held a value other than SQLSERVER2008. It never runs after a
        ' failed construction, since an exception from New skips it.
        Return Nothing

    End Function

End Class
