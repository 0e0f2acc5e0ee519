' Builds the data-access objects the rest of the program uses for each Retaguarda entity, with one
' Shared function per entity interface. Each function asks NoTipoBD which database type is
' configured for ModuloSistema.Retaguarda. When that type is TipoBD.SqlServer, it constructs the
' matching SqlServer implementation and hands it back as the interface; for any other type it
' returns Nothing. The functions do not call one another and declare no fields, so callers may use
' them in any order and any number of times. The only input they all depend on is the
' database-type setting, read through NoTipoBD at call time.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class FabricaDeDados
    ''' <summary>
    ''' Every Fabricar function in this class follows the same pattern. It chooses the
    ''' implementation from the database type set for the Retaguarda module, builds it with New, and
    ''' returns it typed as its interface, so callers never bind to the SqlServer class. Each call
    ''' yields a separate instance and nothing is cached here, so state held by one DAL object is
    ''' not seen through another obtained by a second call.
    ''' </summary>
    Public Shared Function FabricarEstoqueSisTubulacaoDAL() As IEstoqueSisTubulacaoDAL
        ' The database type is looked up on every call, not once for the class, so each DAL built
        ' reflects the setting as it stands at that moment. Every function here passes
        ' ModuloSistema.Retaguarda; none chooses by the module of the caller.
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            ' SqlServer is the only case handled. Supporting another TipoBD means adding a Case,
            ' and a matching implementation class, to every function in this class. Any function
            ' left without that Case keeps returning Nothing for the new type.
            Case TipoBD.SqlServer
                ' New without parentheses calls the parameterless constructor of
                ' EstoqueSisTubulacaoDALSqlServer, so that class must keep an accessible
                ' constructor taking no arguments. The same holds for every class constructed by
                ' the functions below: giving one of them a required constructor parameter stops
                ' the matching Return New line from compiling.
                Return New EstoqueSisTubulacaoDALSqlServer
        End Select

        ' This is reached for any TipoBD other than SqlServer, because the Select Case has no Case
        ' Else. Callers get Nothing, not an exception, so unless they test for Nothing, the first
        ' member call on the result raises NullReferenceException at the call site.
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the interface in the return type and the class after New differ from the function
    ''' above, and the two must agree. With Option Strict On the compiler rejects a class that does
    ''' not implement the returned interface. With it Off, the mismatch compiles and throws
    ''' InvalidCastException when the function returns.
    ''' </summary>
    Public Shared Function FabricarFabricanteBombaDAL() As IFabricanteBombaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FabricanteBombaDALSqlServer
        End Select

        ' Removing this line would not change the result, because a Visual Basic function that
        ' ends without Return yields Nothing for a reference type. The compiler would warn about
        ' the missing return on that path, though, and the explicit line makes the
        ' unsupported-type outcome visible.
        Return Nothing
    End Function

    ''' <summary>
    ''' The database type is tested before anything is constructed. For an unsupported type, no
    ''' FaturamentoCartoesDALSqlServer is built and its constructor never runs.
    ''' </summary>
    Public Shared Function FabricarFaturamentoCartoesDAL() As IFaturamentoCartoesDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FaturamentoCartoesDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing in these functions catches exceptions. An exception thrown by NoTipoBD or by the
    ''' FecDiarioDALSqlServer constructor reaches the caller unchanged, and no object is returned in
    ''' that case.
    ''' </summary>
    Public Shared Function FabricarFecDiarioDAL() As IFecDiarioDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FecDiarioDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' The functions are listed roughly alphabetically by entity name, but not strictly. This one
    ''' precedes FabricarFechamentoCartaoDAL, and several further down sit out of sequence, so find
    ''' a factory by its name rather than its position.
    ''' </summary>
    Public Shared Function FabricarFechamentoCartaoBandeiraDAL() As IFechamentoCartaoBandeiraDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FechamentoCartaoBandeiraDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarFechamentoCartaoDAL() As IFechamentoCartaoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FechamentoCartaoDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Select Case evaluates NoTipoBD once per call and compares the result with TipoBD.SqlServer
    ''' by equality. With a single Case it behaves like an If, and supporting another database type
    ''' only takes another Case line here.
    ''' </summary>
    Public Shared Function FabricarFeriadoDAL() As IFeriadoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FeriadoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarFiltroRelatorioDAL() As IFiltroRelatorioDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FiltroRelatorioDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Listed between the Filtro and Folha functions rather than among names starting with R. Its
    ''' position has no effect, since each function stands alone.
    ''' </summary>
    Public Shared Function FabricarRelatorioFavoritoDAL() As IRelatorioFavoritoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New RelatorioFavoritoDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' FabricarFolhaDePagamentoDAL and FabricarFolhaDePagamentoFuncionarioDAL build independent
    ''' objects. A caller that needs both makes two calls and gets two unrelated instances, because
    ''' nothing here passes one to the other.
    ''' </summary>
    Public Shared Function FabricarFolhaDePagamentoDAL() As IFolhaDePagamentoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FolhaDePagamentoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarFolhaDePagamentoFuncionarioDAL() As IFolhaDePagamentoFuncionarioDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FolhaDePagamentoFuncionarioDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Worked example: when NoTipoBD(ModuloSistema.Retaguarda) yields TipoBD.SqlServer, two calls
    ''' return two FornecedorDALSqlServer objects, and ReferenceEquals on them is False. For any
    ''' other TipoBD, both calls give Nothing.
    ''' </summary>
    Public Shared Function FabricarFornecedorDAL() As IFornecedorDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FornecedorDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarFuncaoDAL() As IFuncaoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FuncaoDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' The return type is IFuncionarioDAL, so code using the result sees only the interface
    ''' members. Reaching a member that exists only on FuncionarioDALSqlServer needs a cast, and
    ''' that cast fails once a different implementation is returned.
    ''' </summary>
    Public Shared Function FabricarFuncionarioDAL() As IFuncionarioDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New FuncionarioDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarGradeComissaoDAL() As IGradeComissaoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GradeComissaoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarGrauInstrucaoDAL() As IGrauInstrucaoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrauInstrucaoDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' A Nothing result is returned, not stored. A caller that received Nothing gets a real object
    ''' from a later call once NoTipoBD reports TipoBD.SqlServer.
    ''' </summary>
    Public Shared Function FabricarGrupoClienteDAL() As IGrupoClienteDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrupoClienteDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarGrupoContaAReceberDAL() As IGrupoContaAReceberDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrupoContaAReceberDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarGrupoContaDREDAL() As IGrupoContaDREDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrupoContaDREDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarGrupoNBMDAL() As IGrupoNBMDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrupoNBMDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Return New hands over the only reference, because this class keeps none. The object lives as
    ''' long as the caller holds it and becomes eligible for garbage collection afterwards.
    ''' </summary>
    Public Shared Function FabricarGrupoProdutoDAL() As IGrupoProdutoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrupoProdutoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarGrupoTipoRecebimentoDAL() As IGrupoTipoRecebimentoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrupoTipoRecebimentoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarGrupoTributacaoPISDAL() As IGrupoTributacaoPISDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New GrupoTributacaoPISDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' These functions keep no Shared fields. Concurrent calls from several threads therefore each
    ''' get their own object, and any sharing between threads could only come from NoTipoBD or from
    ''' the constructors.
    ''' </summary>
    Public Shared Function FabricarHaverDAL() As IHaverDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New HaverDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarHistoricoChequeTrocoDAL() As IHistoricoChequeTrocoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New HistoricoChequeTrocoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarHistoricoPessoaDAL() As IHistoricoPessoaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New HistoricoPessoaDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' A caller that keeps the returned object in a field keeps that instance, and its state, until
    ''' it drops it. A fresh call here never refreshes or replaces an object obtained earlier.
    ''' </summary>
    Public Shared Function FabricarHistoricoProdutoDAL() As IHistoricoProdutoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New HistoricoProdutoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarHorarioTrabalhoDAL() As IHorarioTrabalhoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New HorarioTrabalhoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarIdentificacaoDoClienteDAL() As IIdentificacaoDoClienteDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New IdentificacaoDoClienteDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarIdentificacaoECFDAL() As IIdentificacaoECFDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New IdentificacaoECFDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarImpostoDAL() As IImpostoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ImpostoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarImpostoIBPTDAL() As IImpostoIBPTDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ImpostoIBPTDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarInsumoProducaoDAL() As IInsumoProducaoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New InsumoProducaoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarInventarioDeEstoqueDAL() As IInventarioDeEstoqueDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New InventarioDeEstoqueDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemComboProdutoDAL() As IItemComboProdutoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemComboProdutoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemCupomFiscalDAL() As IItemCupomFiscalDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemCupomFiscalDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemDespesaDAL() As IItemDespesaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemDespesaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemEmpenhoDAL() As IItemEmpenhoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemEmpenhoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemInsumoProducaoDAL() As IItemInsumoProducaoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemInsumoProducaoDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Placed among the Item functions rather than next to FabricarFechamentoCartaoBandeiraDAL. It
    ''' is a separate factory with its own interface and class, so moving it changes nothing for
    ''' callers.
    ''' </summary>
    Public Shared Function FabricarParcelaFechamentoCartaoBandeiraDAL() As IParcelaFechamentoCartaoBandeiraDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ParcelaFechamentoCartaoBandeiraDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemNotaEntradaDAL() As IItemNotaEntradaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemNotaEntradaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemNotaSaidaDAL() As IItemNotaSaidaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemNotaSaidaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemProduzidoDAL() As IItemProduzidoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemProduzidoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemReceitaDAL() As IItemReceitaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemReceitaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemTransferenciaAlmoxarifadoDAL() As IItemTransferenciaAlmoxarifadoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemTransferenciaAlmoxarifadoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarItemTransfEmbalagemDAL() As IItemTransfEmbalagemDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ItemTransfEmbalagemDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Because the function takes no arguments, the choice of implementation cannot vary per
    ''' caller. Only the setting read by NoTipoBD changes it, and every call made under the same
    ''' setting gets the same kind of object.
    ''' </summary>
    Public Shared Function FabricarKardexDAL() As IKardexDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New KardexDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLacreBombaDAL() As ILacreBombaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LacreBombaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLanBancoHorasDAL() As ILanBancoHorasDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LanBancoHorasDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Names here mix the Lan and Lancamento prefixes. A search for Lancamento alone misses
    ''' FabricarLanCaixaGeralDAL and the other Lan functions, and a search for Lan finds both
    ''' groups.
    ''' </summary>
    Public Shared Function FabricarLanCaixaGeralDAL() As ILanCaixaGeralDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LanCaixaGeralDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLancamentoFluxoCaixaDAL() As ILancamentoFluxoCaixaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LancamentoFluxoCaixaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLancamentoPontoProgramaFidelidadeDAL() As ILancamentoPontoProgramaFidelidadeDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LancamentoPontoProgramaFidelidadeDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' The name is written Cc here and CC in FabricarLanCCPessoaDAL. Visual Basic identifiers are
    ''' case-insensitive, so VB callers may use either casing, but reflection and case-sensitive
    ''' languages need the exact spelling.
    ''' </summary>
    Public Shared Function FabricarLanCcBancariaDAL() As ILanCcBancariaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LanCcBancariaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLanCCPessoaDAL() As ILanCCPessoaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LanCCPessoaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLanContaGerencialDAL() As ILanContaGerencialDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LanContaGerencialDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLanContaGerencialConsolidadoDAL() As ILanContaGerencialConsolidadoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LanContaGerencialConsolidadoDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' LayOut is capitalised this way here and in FabricarLayOutNotaFiscalSaidaDAL, while
    ''' FabricarLayoutChequeDAL writes Layout. VB callers are unaffected, but a case-sensitive text
    ''' search or reflection lookup for one spelling misses the other.
    ''' </summary>
    Public Shared Function FabricarLayOutCamposNotaFiscalSaidaDAL() As ILayOutCamposNotaFiscalSaidaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LayOutCamposNotaFiscalSaidaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLayoutChequeDAL() As ILayoutChequeDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LayoutChequeDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLayOutNotaFiscalSaidaDAL() As ILayOutNotaFiscalSaidaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LayOutNotaFiscalSaidaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLembreteDAL() As ILembreteDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LembreteDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLmcDAL() As ILmcDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LmcDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLogDocumentoEmitidoECFDAL() As ILogDocumentoEmitidoECFDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LogDocumentoEmitidoECFDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' The function name spells Nfe while the interface and the class spell NFe. Visual Basic
    ''' identifiers are case-insensitive, so VB callers reach this function with either spelling,
    ''' but a case-sensitive language sees only FabricarManifestacaoNfeDAL.
    ''' </summary>
    Public Shared Function FabricarManifestacaoNfeDAL() As IManifestacaoNFeDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ManifestacaoNFeDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' FabricarManifestacaoNfeDAL, just above, interrupts the Log functions, which resume here.
    ''' Anyone scanning for every Log factory should read past it.
    ''' </summary>
    Public Shared Function FabricarLogLiberacaoBicoDAL() As ILogLiberacaoBicoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LogLiberacaoBicoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarLogSincronizacaoDAL() As ILogSincronizacaoDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New LogSincronizacaoDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarMapaResumoECFDAL() As IMapaResumoECFDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New MapaResumoECFDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarMedicaoDeTanqueDAL() As IMedicaoDeTanqueDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New MedicaoDeTanqueDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarMedidaTanqueDAL() As IMedidaTanqueDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New MedidaTanqueDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarMedidorDeTanqueDAL() As IMedidorDeTanqueDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New MedidorDeTanqueDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Although the interface name contains ModuloSistema, the implementation is still chosen with
    ''' ModuloSistema.Retaguarda, as in every function here. The function takes no module argument
    ''' that could change that.
    ''' </summary>
    Public Shared Function FabricarMensagemModuloSistemaDAL() As IMensagemModuloSistemaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New MensagemModuloSistemaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarModeloBombaDAL() As IModeloBombaDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ModeloBombaDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarModeloECFDAL() As IModeloECFDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ModeloECFDALSqlServer
        End Select

        Return Nothing
    End Function

    Public Shared Function FabricarModeloMedidorDeTanqueDAL() As IModeloMedidorDeTanqueDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New ModeloMedidorDeTanqueDALSqlServer
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' The last factory in this class. A new entity's factory needs its own interface and SqlServer
    ''' class and the same Case TipoBD.SqlServer branch; without that branch it returns Nothing for
    ''' every setting.
    ''' </summary>
    Public Shared Function FabricarNCMCapituloDAL() As INCMCapituloDAL
        Select Case NoTipoBD(ModuloSistema.Retaguarda)
            Case TipoBD.SqlServer
                Return New NCMCapituloDALSqlServer
        End Select

        Return Nothing
    End Function

End Class
