' Hands out data-access objects, one entity per shared factory function, each returned through an
' interface so callers never name the concrete class. Every function asks NoTipoBD for the
' database type of the Retaguarda module, and a Select Case maps that type to a new concrete
' instance. Most functions map only SQL_Server, while FabricarCidadeDAL also maps PostgreSQL. Any
' unmapped type leaves the Select and the function returns Nothing, so callers must check the
' result before using it.
Imports BriviLio.Valor.DFe.DAL

Partial Public Class FabricaDeDados

    ''' <summary>
    ''' Each call builds a new object and nothing is cached here. Two calls therefore give two
    ''' distinct instances, and state held by one is not seen through the other.
    ''' </summary>
    Public Shared Function FabricarCartaFreteDAL() As ICartaFreteDAL
        ' NoTipoBD runs once per call, and every function in this file passes the Retaguarda
        ' module. The choice therefore depends only on the type reported for that module at the
        ' moment of the call.
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CartaFreteDALSqlServer
            ' An empty Case Else runs no statements. VB leaves a Select the same way when no Case
            ' matches, so the function behaves the same with or without this line.
            Case Else
        End Select
        ' Reached for every type other than SQL_Server. For example, if NoTipoBD yields
        ' PostgreSQL, no Case matches and the caller gets Nothing. Calling any member on that
        ' result raises NullReferenceException.
        Return Nothing
    End Function

    ''' <summary>
    ''' The declared return type is the interface, so callers depend only on ICartaoDAL. Another
    ''' database branch could be added inside the Select without changing any caller.
    ''' </summary>
    Public Shared Function FabricarCartaoDAL() As ICartaoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                ' The caller sees this object only through ICartaoDAL, so members that
                ' CartaoDALSqlServer adds beyond the interface are not reachable without a cast.
                Return New CartaoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Independent of FabricarCartaoDAL. The two share no state, and each builds its own object
    ''' even when both are used in the same operation.
    ''' </summary>
    Public Shared Function FabricarCartaoFidelidadeDAL() As ICartaoFidelidadeDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CartaoFidelidadeDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Same selection as the functions above, with only the concrete class changed. Support for a
    ''' new database type must be added to each function separately.
    ''' </summary>
    Public Shared Function FabricarCartaoRfIdDAL() As ICartaoRfIdDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CartaoRfIdDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' For example, under SQL_Server two calls in a row run NoTipoBD twice and return two separate
    ''' CarteiraBoletoDALSqlServer objects, both typed as ICarteiraBoletoDAL.
    ''' </summary>
    Public Shared Function FabricarCarteiraBoletoDAL() As ICarteiraBoletoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CarteiraBoletoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The returned class must match the declared interface ICFOPDAL. Pointing this Case at a class
    ''' that does not implement it would break the conversion on return.
    ''' </summary>
    Public Shared Function FabricarCFOPDAL() As ICFOPDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CFOPDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes no argument, so everything the choice needs comes from NoTipoBD. Callers cannot ask
    ''' for a particular implementation directly.
    ''' </summary>
    Public Shared Function FabricarChaveLiberacaoDAL() As IChaveLiberacaoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ChaveLiberacaoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the SQL_Server-only rule, so under any other configured type this returns Nothing.
    ''' </summary>
    Public Shared Function FabricarCentroDeResultadoDAL() As ICentroDeResultadoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CentroDeResultadoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarCertificadoDAL() As ICertificadoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CertificadoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Apart from the type lookup, the only work is the New call, and whatever the constructor does
    ''' runs again on every call.
    ''' </summary>
    Public Shared Function FabricarCESTDAL() As ICESTDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CESTDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarCheckSumTabelaDAL() As ICheckSumTabelaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CheckSumTabelaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' None of the cheque factories, here and in the next two functions, calls another. Callers may
    ''' invoke them in any order.
    ''' </summary>
    Public Shared Function FabricarChequeEmDepositoCCBancariaDAL() As IChequeEmDepositoCCBancariaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ChequeEmDepositoCCBancariaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarChequeReapresentadoDAL() As IChequeReapresentadoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ChequeReapresentadoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The result is Nothing outside SQL_Server, exactly as in the two cheque factories before it.
    ''' </summary>
    Public Shared Function FabricarChequeTrocoDAL() As IChequeTrocoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ChequeTrocoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Two database types are mapped here, unlike every other factory in this file. Under a
    ''' PostgreSQL setting, this function returns a usable object while its neighbours return
    ''' Nothing.
    ''' </summary>
    Public Shared Function FabricarCidadeDAL() As ICidadeDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CidadeDALSqlServer
            ' PostgreSQL maps to CidadeDALPostGreSql, the only class in this file not built for
            ' SQL_Server. Both branches are returned through ICidadeDAL, so callers cannot tell
            ' them apart by declared type.
            Case Comum.Enumerador.TipoBD.PostgreSQL
                Return New CidadeDALPostGreSql
            Case Else
        End Select
        ' Reached only when the type is neither SQL_Server nor PostgreSQL.
        Return Nothing
    End Function

    ''' <summary>
    ''' For example, with SQL_Server the first Case matches and ClienteDALSqlServer is returned.
    ''' With any other type the Select ends at Case Else and the result is Nothing.
    ''' </summary>
    Public Shared Function FabricarClienteDAL() As IClienteDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ClienteDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns IClienteFidelidadeDAL, not IClienteDAL, so this object and the one from
    ''' FabricarClienteDAL cannot be used in place of each other.
    ''' </summary>
    Public Shared Function FabricarClienteFidelidadeDAL() As IClienteFidelidadeDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ClienteFidelidadeDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarCodRegSaidaDAL() As ICodRegSaidaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CodRegSaidaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Paired by name with FabricarConferenciaDeColetaDeSangriaDAL further down, but the two
    ''' functions share nothing and can be called in either order.
    ''' </summary>
    Public Shared Function FabricarColetaDeSangriaDAL() As IColetaDeSangriaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ColetaDeSangriaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarComandaEletronicaDAL() As IComandaEletronicaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ComandaEletronicaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Each call repeats the NoTipoBD lookup, so code that builds many of these objects in a loop
    ''' pays for one lookup per object.
    ''' </summary>
    Public Shared Function FabricarComboProdutoDAL() As IComboProdutoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ComboProdutoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarComputadorDAL() As IComputadorDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ComputadorDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Declared among the Co functions but builds a ProdutoEmInventarioDeEstoque object.
    ''' Declaration order has no effect on behaviour.
    ''' </summary>
    Public Shared Function FabricarProdutoEmInventarioDeEstoqueDAL() As IProdutoEmInventarioDeEstoqueDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ProdutoEmInventarioDeEstoqueDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarConBanDAL() As IConBanDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ConBanDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Separate from FabricarConciliacaoEstoqueTanquesDAL below. Each returns its own interface,
    ''' and neither calls the other.
    ''' </summary>
    Public Shared Function FabricarConciliacaoEstoqueSisTubulacaoDAL() As IConciliacaoEstoqueSisTubulacaoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ConciliacaoEstoqueSisTubulacaoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarEventoFolhaDePagamentoDAL() As IEventoFolhaDePagamentoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EventoFolhaDePagamentoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns IEventoFolhaDePagamentoFuncionarioDAL, a different interface from the one before it.
    ''' Callers must use the function that matches the object they need.
    ''' </summary>
    Public Shared Function FabricarEventoFolhaDePagamentoFuncionarioDAL() As IEventoFolhaDePagamentoFuncionarioDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EventoFolhaDePagamentoFuncionarioDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function


    ''' <summary>
    ''' Under SQL_Server this yields EventoNFeDALSqlServer. Under any other type it yields Nothing,
    ''' with no exception raised here.
    ''' </summary>
    Public Shared Function FabricarEventoNFeDAL() As IEventoNFeDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EventoNFeDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function


    Public Shared Function FabricarExtratoEletronicoCartaoEDIDAL() As IExtratoEletronicoCartaoEDIDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ExtratoEletronicoCartaoEDIDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Like every function in this file, it is Public Shared, so any code that can see
    ''' FabricaDeDados can call it without creating the class.
    ''' </summary>
    Public Shared Function FabricarConciliacaoEstoqueTanquesDAL() As IConciliacaoEstoqueTanquesDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ConciliacaoEstoqueTanquesDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The CTe correction factories here and at FabricarCorrecaoCteDAL are independent. Changing
    ''' the database mapping in one does not affect the other.
    ''' </summary>
    Public Shared Function FabricarCondicaoDeUsoCorrecaoCteDAL() As ICondicaoDeUsoCorrecaoCteDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CondicaoDeUsoCorrecaoCteDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function
    Public Shared Function FabricarConferenciaDeColetaDeSangriaDAL() As IConferenciaDeColetaDeSangriaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ConferenciaDeColetaDeSangriaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The result is Nothing outside SQL_Server, so a caller that dereferences it without a check
    ''' fails only when a member is first used, not here.
    ''' </summary>
    Public Shared Function FabricarConPagDAL() As IConPagDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ConPagDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarConsultaChequeDAL() As IConsultaChequeDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ConsultaChequeDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Works apart from FabricarComandaEletronicaDAL. Both use the same module type, so under
    ''' SQL_Server both return objects and under any other type both return Nothing.
    ''' </summary>
    Public Shared Function FabricarConsumoComandaEletronicaDAL() As IConsumoComandaEletronicaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ConsumoComandaEletronicaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This function and the next two, all for accounts payable, each return their own interface.
    ''' None delegates to another, so a change of database support must be made in all three.
    ''' </summary>
    Public Shared Function FabricarContaAPagarDAL() As IContaAPagarDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaAPagarDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarContaAPagarDeDespesaDAL() As IContaAPagarDeDespesaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaAPagarDeDespesaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The last of the three payable factories, with the same SQL_Server-only rule.
    ''' </summary>
    Public Shared Function FabricarContaAPagarDeNotaEntradaDAL() As IContaAPagarDeNotaEntradaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaAPagarDeNotaEntradaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Together with FabricarContaAReceberDeReceitaDAL it mirrors the payable group. Each function
    ''' still creates its own instance.
    ''' </summary>
    Public Shared Function FabricarContaAReceberDAL() As IContaAReceberDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaAReceberDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarContaAReceberDeReceitaDAL() As IContaAReceberDeReceitaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaAReceberDeReceitaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' For example, a call under SQL_Server returns a new ControleDeSincronizacaoDALSqlServer, and
    ''' a second call returns another new one rather than the first.
    ''' </summary>
    Public Shared Function FabricarControleDeSincronizacaoDAL() As IControleDeSincronizacaoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ControleDeSincronizacaoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarCorrecaoCteDAL() As ICorrecaoCteDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CorrecaoCteDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' FabricarContaDREDAL and the three account factories that follow each map only SQL_Server.
    ''' Under any other type, all four give Nothing.
    ''' </summary>
    Public Shared Function FabricarContaDREDAL() As IContaDREDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaDREDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarContaFidelidadeDAL() As IContaFidelidadeDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaFidelidadeDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarContaGerencialDAL() As IContaGerencialDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaGerencialDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The returned object is typed only as IContaPosicaoLiquidezDAL. Members outside that
    ''' interface need a cast to be reached.
    ''' </summary>
    Public Shared Function FabricarContaPosicaoLiquidezDAL() As IContaPosicaoLiquidezDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContaPosicaoLiquidezDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This card-contract factory is independent of FabricarContratoEDIDAL just below. Neither
    ''' calls the other, and both read the same module type.
    ''' </summary>
    Public Shared Function FabricarContratoAdministradoraCartaoDAL() As IContratoAdministradoraCartaoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContratoAdministradoraCartaoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarContratoEDIDAL() As IContratoEDIDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ContratoEDIDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Outside SQL_Server this falls to Return Nothing, the same as FabricarCorrecaoCteDAL.
    ''' </summary>
    Public Shared Function FabricarCorrecaoNotaFiscalDAL() As ICorrecaoNotaFiscalDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CorrecaoNotaFiscalDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' This function and FabricarCreditoPISDAL are separate functions with separate interfaces, so
    ''' each must be called for its own object.
    ''' </summary>
    Public Shared Function FabricarCreditoCofinsDAL() As ICreditoCofinsDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CreditoCofinsDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarCreditoPISDAL() As ICreditoPISDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CreditoPISDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' FabricarCTeDAL and the two CTRC factories after it return three distinct interfaces. None
    ''' calls another.
    ''' </summary>
    Public Shared Function FabricarCTeDAL() As ICTeDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CTeDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarCTRCDAL() As ICTRCDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CTRCDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Separate from FabricarCTRCDAL, returning ICTRCEmitidoDAL. Code holding one cannot treat it
    ''' as the other.
    ''' </summary>
    Public Shared Function FabricarCTRCEmitidoDAL() As ICTRCEmitidoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CTRCEmitidoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Under SQL_Server this returns CupomFiscalDALSqlServer. Under any other type it returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function FabricarCupomFiscalDAL() As ICupomFiscalDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New CupomFiscalDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Independent of FabricarChequeEmDepositoCCBancariaDAL. Each builds its own object, and
    ''' neither is required before the other.
    ''' </summary>
    Public Shared Function FabricarDepositoCCBancariaDAL() As IDepositoCCBancariaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New DepositoCCBancariaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarDescargaDAL() As IDescargaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New DescargaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The lookup and selection match the rest of the file. A new database type needs its own Case
    ''' added here too, or this function keeps returning Nothing for it.
    ''' </summary>
    Public Shared Function FabricarDescontinuidadeEncerranteBicoDAL() As IDescontinuidadeEncerranteBicoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New DescontinuidadeEncerranteBicoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarDespesaDAL() As IDespesaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New DespesaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' For example, under PostgreSQL this returns Nothing while FabricarCidadeDAL returns an
    ''' object. Code that mixes the two must check each result.
    ''' </summary>
    Public Shared Function FabricarDivergenciaCaixaDAL() As IDivergenciaCaixaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New DivergenciaCaixaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarEAN13DAL() As IEAN13DAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EAN13DALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The ECF factory and the two Registro60 factories after it are independent. Each can be
    ''' called alone, in any order.
    ''' </summary>
    Public Shared Function FabricarECFDAL() As IECFDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ECFDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarECFRegistro60AnaliticoDAL() As IECFRegistro60AnaliticoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ECFRegistro60AnaliticoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns IECFRegistro60MestreDAL, a different interface from the Analitico function above, so
    ''' the two results are not interchangeable.
    ''' </summary>
    Public Shared Function FabricarECFRegistro60MestreDAL() As IECFRegistro60MestreDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New ECFRegistro60MestreDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarEmpenhoDAL() As IEmpenhoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EmpenhoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' A new object comes back on every call, so two callers never share an
    ''' EmpresaUsuariaDALSqlServer instance through this function.
    ''' </summary>
    Public Shared Function FabricarEmpresaUsuariaDAL() As IEmpresaUsuariaDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EmpresaUsuariaDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarEmprestimoDAL() As IEmprestimoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EmprestimoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The SQL_Server-only rule applies here too. Under any other type this returns Nothing.
    ''' </summary>
    Public Shared Function FabricarEstadoCivilDAL() As IEstadoCivilDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EstadoCivilDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Six stock factories follow, each returning a distinct interface. A caller that needs several
    ''' of them triggers one NoTipoBD lookup per call.
    ''' </summary>
    Public Shared Function FabricarEstoqueAlmoxarifadoDAL() As IEstoqueAlmoxarifadoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EstoqueAlmoxarifadoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarEstoqueDAL() As IEstoqueDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EstoqueDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarEstoqueConsolidadoDAL() As IEstoqueConsolidadoDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EstoqueConsolidadoDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Under SQL_Server this yields EstoqueFisicoCombustivelPAFDALSqlServer through its interface.
    ''' Under any other type the caller receives Nothing.
    ''' </summary>
    Public Shared Function FabricarEstoqueFisicoCombustivelPAFDAL() As IEstoqueFisicoCombustivelPAFDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EstoqueFisicoCombustivelPAFDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    Public Shared Function FabricarEstoqueLMCDAL() As IEstoqueLMCDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EstoqueLMCDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' As with every factory here except FabricarCidadeDAL, any database type other than SQL_Server
    ''' makes this return Nothing.
    ''' </summary>
    Public Shared Function FabricarEstoquePVDAL() As IEstoquePVDAL
        Select Case NoTipoBD(Comum.Enumerador.ModuloSistema.Retaguarda)
            Case Comum.Enumerador.TipoBD.SQL_Server
                Return New EstoquePVDALSqlServer
            Case Else
        End Select
        Return Nothing
    End Function

End Class
