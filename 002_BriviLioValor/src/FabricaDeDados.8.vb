' Maps each data-access interface to its SQL Server implementation by asking NoTipoBD which
' database type applies, and every call passes ModuloSistema.Nenhum. Every function has the same
' shape. A Select Case whose only branch is TipoBD.SqlServer builds a fresh concrete object and
' returns it typed as the interface, and any other result falls through to Return Nothing. The
' functions are Shared and hold no state, so there is no required call order, and each call runs
' NoTipoBD again and allocates a new instance. Callers therefore get either a new SQL
' Server-backed object or Nothing, and must handle both.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class FabricaDeDados

    ''' <summary>
    ''' NoTipoBD receives ModuloSistema.Nenhum rather than a specific module, so nothing in this
    ''' factory makes the backend choice depend on which module asks.
    ''' </summary>
    Public Shared Function FabricarProdutoIntegracaoDAL() As IProdutoIntegracaoDAL
        ' Example: when NoTipoBD yields TipoBD.SqlServer, the Case matches and a new
        ' ProdutoIntegracaoDALSqlServer is returned at once. Any other TipoBD value matches no
        ' Case, leaves the Select, and execution reaches the Return Nothing below.
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ProdutoIntegracaoDALSqlServer
        End Select
        ' Only non-SqlServer results reach this line. A VB Function that ends without Return also
        ' yields Nothing, so this line just makes the fallback visible. Supporting another
        ' database means adding a Case above this line in every factory of the class.
        Return Nothing
    End Function

    ''' <summary>
    ''' New runs on every call, so two calls give two separate ParametroBoletoDALSqlServer objects.
    ''' The factory keeps no reference to either one.
    ''' </summary>
    Public Shared Function FabricarParametroBoletoDAL() As IParametroBoletoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroBoletoDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Callers see only IContaContabilDAL, which keeps the concrete ContaContabilDALSqlServer type
    ''' out of their code. Replacing the implementation then touches only this Case.
    ''' </summary>
    Public Shared Function FabricarContaContabilDAL() As IContaContabilDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ContaContabilDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This factory and the Cfop variant below are independent. Each does its own NoTipoBD lookup,
    ''' and getting one neither creates nor caches the other.
    ''' </summary>
    Public Shared Function FabricarParametroSpedPisCofinsDAL() As IParametroSpedPisCofinsDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroSpedPisCofinsDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarParametroSpedPisCofinsCfopDAL() As IParametroSpedPisCofinsCfopDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroSpedPisCofinsCfopDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' A caller that needs both this object and the ProdutoPermitido one below must call both
    ''' factories and test each result for Nothing separately.
    ''' </summary>
    Public Shared Function FabricarCentroDeCustoClienteDAL() As ICentroDeCustoClienteDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New CentroDeCustoClienteDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarProdutoPermitidoCentroDeCustoClienteDAL() As IProdutoPermitidoCentroDeCustoClienteDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                ' Every constructor in this class is called with no arguments, so the factory
                ' hands nothing such as a connection or a parent record to the new object.
                Return New ProdutoPermitidoCentroDeCustoClienteDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This is one of several TEF factories here: parâmetro de terminal, terminal, transação,
    ''' recebimento, TEFHouse, extrato, parâmetro and grupo de produto. Like every function in the
    ''' class, each offers only the SqlServer path.
    ''' </summary>
    Public Shared Function FabricarParametroTerminalTEFDAL() As IParametroTerminalTEFDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroTerminalTEFDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarTerminalTEFDAL() As ITerminalTEFDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TerminalTEFDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The result is declared as IEntregadorDAL. Code that needs members only
    ''' EntregadorDALSqlServer has would have to cast, and it would get Nothing back whenever the
    ''' fallback applies.
    ''' </summary>
    Public Shared Function FabricarEntregadorDAL() As IEntregadorDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New EntregadorDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Worked case: if NoTipoBD returns anything but TipoBD.SqlServer, calling any member on the
    ''' result of FabricarCEPDAL raises a NullReferenceException. The fallback is Nothing, not a
    ''' default implementation.
    ''' </summary>
    Public Shared Function FabricarCEPDAL() As ICEPDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New CEPDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' NoTipoBD is called afresh here rather than read from a stored value. If its result changes
    ''' between calls, a later call can return Nothing even after an earlier one returned an object.
    ''' </summary>
    Public Shared Function FabricarTransacaoTEFDAL() As ITransacaoTEFDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TransacaoTEFDALSqlServer
        End Select
        Return Nothing
    End Function


    ''' <summary>
    ''' The Ntk and SiTef log factories each build their own class behind their own interface.
    ''' Nothing here routes them through a shared log type, so each must be requested by its
    ''' specific function.
    ''' </summary>
    Public Shared Function FabricarLogNtkConvencionalDAL() As ILogNtkConvencionalDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LogNtkConvencionalDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The PosWeb log gets a separate factory from the convencional one above. Choosing between
    ''' them is up to the caller, not this class.
    ''' </summary>
    Public Shared Function FabricarLogNtkPosWebDAL() As ILogNtkPosWebDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LogNtkPosWebDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Apart from the names, this body matches the Ntk log factories above, so the SiTef and Ntk
    ''' logs are selected under exactly the same rule.
    ''' </summary>
    Public Shared Function FabricarLogSiTefConvencionalDAL() As ILogSiTefConvencionalDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LogSiTefConvencionalDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarParametroRecebimentoTEFDAL() As IParametroRecebimentoTEFDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroRecebimentoTEFDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' No TipoBD.SqlServer check is made inside ParametroImpressoraDALSqlServer by this factory.
    ''' The decision is made entirely by the Case here, before construction.
    ''' </summary>
    Public Shared Function FabricarParametroImpressoraDAL() As IParametroImpressoraDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroImpressoraDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' RecebimentoFiscalNotaSaida and RecebimentoFiscal, below, have separate factories and
    ''' separate interfaces. Code typed against one cannot receive the other from this class.
    ''' </summary>
    Public Shared Function FabricarRecebimentoFiscalNotaSaidaDAL() As IRecebimentoFiscalNotaSaidaDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New RecebimentoFiscalNotaSaidaDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarRecebimentoFiscalDAL() As IRecebimentoFiscalDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New RecebimentoFiscalDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' There are four CNAB240 factories: arquivo, lote, registro de lote and pagamento. They share
    ''' nothing, and each call yields one unconnected object, so any link between file, batch and
    ''' record objects is left to the caller.
    ''' </summary>
    Public Shared Function FabricarArquivoCNAB240DAL() As IArquivoCNAB240DAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ArquivoCNAB240DALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarLoteArquivoCNAB240DAL() As ILoteArquivoCNAB240DAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LoteArquivoCNAB240DALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The registro de lote object is built with no reference to a lote object. Obtaining it does
    ''' not require calling FabricarLoteArquivoCNAB240DAL first.
    ''' </summary>
    Public Shared Function FabricarRegistroLoteArquivoCNAB240DAL() As IRegistroLoteArquivoCNAB240DAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New RegistroLoteArquivoCNAB240DALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarPagamentoPorCNAB240DAL() As IPagamentoPorCNAB240DAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New PagamentoPorCNAB240DALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This SiTef POS log factory sits apart from the SiTef convencional one earlier in the file.
    ''' Each returns its own interface, so they cannot be swapped for each other.
    ''' </summary>
    Public Shared Function FabricarLogSitefPosDAL() As ILogSitefPosDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LogSitefPosDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Each call builds a new ParametroModoControleVendaCartaoDALSqlServer. Callers that want to
    ''' reuse one instance must keep the reference themselves.
    ''' </summary>
    Public Shared Function FabricarParametroModoControleVendaCartaoDAL() As IParametroModoControleVendaCartaoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroModoControleVendaCartaoDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The AcumuloFidelidadeAdministradora factories come in four variants: general, cupom fiscal,
    ''' abastecimento and nota de saída. Each is requested separately and chosen by the same
    ''' NoTipoBD check.
    ''' </summary>
    Public Shared Function FabricarAcumuloFidelidadeAdministradoraDAL() As IAcumuloFidelidadeAdministradoraDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New AcumuloFidelidadeAdministradoraDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarAcumuloFidelidadeAdministradoraCupomFiscalDAL() As IAcumuloFidelidadeAdministradoraCupomFiscalDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New AcumuloFidelidadeAdministradoraCupomFiscalDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The parâmetro do programa de fidelidade has its own interface, separate from the acúmulo and
    ''' desconto ones. It cannot stand in for them.
    ''' </summary>
    Public Shared Function FabricarParametroProgramaFidelidadeAdministradoraDAL() As IParametroProgramaFidelidadeAdministradoraDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroProgramaFidelidadeAdministradoraDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL() As IAcumuloFidelidadeAdministradoraAbastecimentoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New AcumuloFidelidadeAdministradoraAbastecimentoDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' LiberacaoBico and DesbloqueioBico, further down, are separate factories with separate
    ''' interfaces and classes, even though they are built in the same way.
    ''' </summary>
    Public Shared Function FabricarLiberacaoBicoDAL() As ILiberacaoBicoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LiberacaoBicoDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarTEFHouseDAL() As ITEFHouseDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TEFHouseDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returning Nothing here means a caller can pass the value on unnoticed. Checking the result
    ''' right after the call keeps a later null failure from surfacing far from its cause.
    ''' </summary>
    Public Shared Function FabricarExtratoTEFDAL() As IExtratoTEFDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ExtratoTEFDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarParametroTEFDAL() As IParametroTEFDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroTEFDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This is the nota de saída variant of the acúmulo factories. It is typed apart from the cupom
    ''' fiscal and abastecimento variants above.
    ''' </summary>
    Public Shared Function FabricarAcumuloFidelidadeAdministradoraNotaSaidaDAL() As IAcumuloFidelidadeAdministradoraNotaSaidaDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New AcumuloFidelidadeAdministradoraNotaSaidaDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarTipoDocumentoDespesaDAL() As ITipoDocumentoDespesaDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TipoDocumentoDespesaDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' GrupoProdutoTef follows the same rule as the other TEF factories, so it shares their
    ''' fallback to Nothing for any non-SqlServer type.
    ''' </summary>
    Public Shared Function FabricarGrupoProdutoTefDAL() As IGrupoProdutoTefDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New GrupoProdutoTefDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarParametroEMailDAL() As IParametroEMailDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroEMailDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The class sets no limit on how many of these objects a caller creates. A loop that calls
    ''' this factory allocates a new LocalRelatorioMostradoDALSqlServer on every pass.
    ''' </summary>
    Public Shared Function FabricarLocalRelatorioMostradoDAL() As ILocalRelatorioMostradoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LocalRelatorioMostradoDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarParametroPortalClienteDAL() As IParametroPortalClienteDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroPortalClienteDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The body is identical to FabricarLiberacaoBicoDAL apart from the type built. A change to the
    ''' selection rule must be repeated in both, and in every other factory.
    ''' </summary>
    Public Shared Function FabricarDesbloqueioBicoDAL() As IDesbloqueioBicoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New DesbloqueioBicoDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarMenuTWCDAL() As IMenuTWCDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New MenuTWCDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' SpedFiscal, SpedCofins and Sintegra, below, differ only in the class they build. The
    ''' interface returned is the only thing that separates their callers.
    ''' </summary>
    Public Shared Function FabricarSpedFiscalDAL() As ISpedFiscalDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New SpedFiscalDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The blank line before Return Nothing here and in FabricarSintegraDAL does not change control
    ''' flow. Any non-SqlServer result still ends at that return.
    ''' </summary>
    Public Shared Function FabricarSpedCofinsDAL() As ISpedCofinsDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New SpedCofinsDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarSintegraDAL() As ISintegraDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New SintegraDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarTrocaDeChequeDAL() As ITrocaDeChequeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TrocaDeChequeDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The conciliadora de cartão object and its parâmetro, below, come from independent calls, so
    ''' each gets its own NoTipoBD check and its own Nothing test.
    ''' </summary>
    Public Shared Function FabricarConciliadoraCartaoDAL() As IConciliadoraCartaoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ConciliadoraCartaoDALSqlServer
        End Select
        Return Nothing
    End Function
    Public Shared Function FabricarParametroConciliadoraCartaoDAL() As IParametroConciliadoraCartaoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroConciliadoraCartaoDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' CteMDFe, LacresMDFe, MDFe, NfeMDFe and PercursoMDFe each come from a separate factory. A
    ''' caller assembling one MDFe through several of them gets no common object or context from
    ''' this class.
    ''' </summary>
    Public Shared Function FabricarCteMDFeDAL() As ICteMDFeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New CteMDFeDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarLacresMDFeDAL() As ILacresMDFeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LacresMDFeDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' FabricarMDFeDAL builds only the MDFe object itself. The related CTe, NFe, lacre and percurso
    ''' objects are not created with it and must be requested one by one.
    ''' </summary>
    Public Shared Function FabricarMDFeDAL() As IMDFeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New MDFeDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Motorista, Transportador, VeiculoTransportador and ProdutoTransportador are four unrelated
    ''' factories. None of them passes an owning transportador to the object it builds.
    ''' </summary>
    Public Shared Function FabricarMotoristaDAL() As IMotoristaDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New MotoristaDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarTransportadorDAL() As ITransportadorDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TransportadorDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarVeiculoTransportadorDAL() As IVeiculoTransportadorDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New VeiculoTransportadorDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarNfeMDFeDAL() As INfeMDFeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New NfeMDFeDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarPercursoMDFeDAL() As IPercursoMDFeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New PercursoMDFeDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarProdutoTransportadorDAL() As IProdutoTransportadorDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ProdutoTransportadorDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The parâmetro de empresa usuária and its tipo, below, are created separately. Getting the
    ''' tipo object does not depend on having the parâmetro object first.
    ''' </summary>
    Public Shared Function FabricarParametroEmpresaUsuariaDAL() As IParametroEmpresaUsuariaDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ParametroEmpresaUsuariaDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarTipoParametroEmpresaUsuariaDAL() As ITipoParametroEmpresaUsuariaDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TipoParametroEmpresaUsuariaDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The RFID mapeamento and tarefa factories return separate classes under separate interfaces,
    ''' both chosen by the ModuloSistema.Nenhum lookup like everything else here.
    ''' </summary>
    Public Shared Function FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL() As IMapeamentoIdentificacaoRFIDAutomacaoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New MapeamentoIdentificacaoRFIDAutomacaoDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarTarefaIdentificacaoRFIDAutomacaoDAL() As ITarefaIdentificacaoRFIDAutomacaoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New TarefaIdentificacaoRFIDAutomacaoDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The andamento do fechamento diário and its erro counterpart, below, are independent. A
    ''' caller recording both must obtain and null-check both.
    ''' </summary>
    Public Shared Function FabricarAndamentoFechamentoDiarioDAL() As IAndamentoFechamentoDiarioDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New AndamentoFechamentoDiarioDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarErroAndamentoFechamentoDiarioDAL() As IErroAndamentoFechamentoDiarioDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ErroAndamentoFechamentoDiarioDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' PrecoProduto and LogPrecoProduto, below, are built by separate calls. If NoTipoBD gives the
    ''' same answer both times, the two results are either both objects or both Nothing.
    ''' </summary>
    Public Shared Function FabricarPrecoProdutoDAL() As IPrecoProdutoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New PrecoProdutoDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarLogPrecoProdutoDAL() As ILogPrecoProdutoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LogPrecoProdutoDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Each ExtratoOFXDALSqlServer is created with no arguments, so any data it needs must be
    ''' supplied through the interface after construction.
    ''' </summary>
    Public Shared Function FabricarExtratoOFXDAL() As IExtratoOFXDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ExtratoOFXDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The sincronização factory and its log factory, below, each return their own interface.
    ''' Getting the sincronização object does not also give a log object.
    ''' </summary>
    Public Shared Function FabricarSincronizacaoAdministradoraFidelidadeDAL() As ISincronizacaoAdministradoraFidelidadeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New SincronizacaoAdministradoraFidelidadeDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarLogSincronizacaoAdministradoraFidelidadeDAL() As ILogSincronizacaoAdministradoraFidelidadeDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New LogSincronizacaoAdministradoraFidelidadeDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The produto do programa de fidelidade factory is separate from both the parâmetro do
    ''' programa factory and the desconto factories.
    ''' </summary>
    Public Shared Function FabricarProdutoProgramaFidelidadeAdministradoraDAL() As IProdutoProgramaFidelidadeAdministradoraDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New ProdutoProgramaFidelidadeAdministradoraDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' There are three DescontoFidelidadeAdministradora factories: general, abastecimento and nota
    ''' de saída. Each has its own interface, matching the split used by the acúmulo factories.
    ''' </summary>
    Public Shared Function FabricarDescontoFidelidadeAdministradoraDAL() As IDescontoFidelidadeAdministradoraDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New DescontoFidelidadeAdministradoraDALSqlServer
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL() As IDescontoFidelidadeAdministradoraAbastecimentoDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New DescontoFidelidadeAdministradoraAbastecimentoDALSqlServer
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This is the last factory in the class. Like every function here it has no Case Else, so a
    ''' TipoBD value added later would return Nothing from it until a Case is written for that
    ''' value.
    ''' </summary>
    Public Shared Function FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL() As IDescontoFidelidadeAdministradoraNotaSaidaDAL
        Select Case NoTipoBD(ModuloSistema.Nenhum)
            Case TipoBD.SqlServer
                Return New DescontoFidelidadeAdministradoraNotaSaidaDALSqlServer
        End Select
        Return Nothing
    End Function

End Class
