' Hands out data-access objects, one shared function per entity, each typed as that entity's
' interface so callers never depend on the database-specific class behind it. Every function asks
' NoTipoBD() which database is configured and matches the answer in a Select Case. On a match it
' constructs a fresh object, and the SqlServer class is the only one available except for UF,
' which also has a PostGre class. The functions share no fields and need no call order, so the one
' input they have in common is whatever NoTipoBD() reports at the moment of each call.
Imports BriviLio.Valor.Comum
Imports Firebird = FirebirdSql.Data.FirebirdClient

Partial Public Class FabricaDeDados

#Region "Fábricas"

    ''' <summary>
    ''' Every factory in this region follows one pattern: a Select Case on NoTipoBD() with one
    ''' Case per supported database and no Case Else. When no Case matches, execution reaches
    ''' End Function without a Return. VB then returns the default value of the reference return
    ''' type, which is Nothing. No error is raised at this point; it surfaces later as a
    ''' NullReferenceException at the first member access. Callers that may run against a type
    ''' other than SqlServer must test the result for Nothing before using it.
    ''' </summary>
    Public Shared Function FabricarSangriaNaoRegistradaDAL() As ISangriaNaoRegistradaDAL
        ' NoTipoBD() is called again on every request and its result is not stored in a field
        ' here, so these functions keep no state of their own between calls. An unknown or
        ' newly added TipoBD value falls through silently, as explained above.
        Select Case NoTipoBD()
            ' Each call builds a new DAL object with New. Nothing is cached or shared, so two
            ' calls never return the same instance. Any state held inside a DAL object lasts
            ' only as long as the caller keeps that reference.
            Case Enumerador.TipoBD.SqlServer : Return New SangriaNaoRegistradaDALSqlServer

        End Select
    End Function

    ''' <summary>
    ''' To support another database type for a single entity, add a Case to that entity's
    ''' function only. The other functions keep returning Nothing for that type, exactly as they
    ''' do now for PostGre. Each Case tests a distinct TipoBD value, so the order of the Cases
    ''' within a function does not change which class is returned.
    ''' </summary>
    Public Shared Function FabricarSaqueConBanDAL() As ISaqueConBanDAL
        ' Return inside a Case leaves the function at once, so on the matching path nothing after
        ' End Select runs; only a value with no matching Case ever reaches End Function.
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New SaqueConBanDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Being Shared, this is called through the class name with no FabricaDeDados instance, and it
    ''' can read no instance state, so the result depends only on NoTipoBD() and the constructor.
    ''' </summary>
    Public Shared Function FabricarSequenciadorGeralDAL() As ISequenciadorGeralDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New SequenciadorGeralDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Worked example: with NoTipoBD() reporting SqlServer, this returns a new SerieNFDALSqlServer
    ''' seen as ISerieNFDAL; with PostGre no Case matches and the caller receives Nothing.
    ''' </summary>
    Public Shared Function FabricarSerieNFDAL() As ISerieNFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New SerieNFDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' No Try block surrounds the construction, so any exception thrown by the DAL class's
    ''' constructor propagates out of this factory unchanged to the caller.
    ''' </summary>
    Public Shared Function FabricarServicoCTeDAL() As IServicoCTeDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ServicoCTeDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' The class after New must implement the declared interface; otherwise the conversion on
    ''' Return fails, either at compile time or as an InvalidCastException at run time, depending on
    ''' Option Strict.
    ''' </summary>
    Public Shared Function FabricarServicoTransporteDAL() As IServicoTransporteDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ServicoTransporteDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Calling this factory inside a loop builds a new object on every pass, so code that wants one
    ''' object for several operations should call it once and keep the reference.
    ''' </summary>
    Public Shared Function FabricarSincronizacaoDAL() As ISincronizacaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New SincronizacaoDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' The colon puts the Case test and its Return on one line; to add steps before returning, such
    ''' as setting up the object, move the Return onto its own line under the Case.
    ''' </summary>
    Public Shared Function FabricarSisTubulacaoDAL() As ISisTubulacaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New SisTubulacaoDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Case compares by equality with a named enum member, and a TipoBD variable can hold any value
    ''' of the enum's underlying type, so an unnamed value also matches no Case and gives Nothing.
    ''' </summary>
    Public Shared Function FabricarSubGrupoContaDREDAL() As ISubGrupoContaDREDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New SubGrupoContaDREDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Worked example: under SqlServer the caller gets a TanqueDALSqlServer through ITanqueDAL, and
    ''' under PostGre it gets Nothing, so a later call on that reference fails with
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function FabricarTanqueDAL() As ITanqueDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TanqueDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTanqueDesativadoDAL() As ITanqueDesativadoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TanqueDesativadoDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTecBanDAL() As ITecBanDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TecBanDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' A search for Enumerador.TipoBD.SqlServer finds every factory here, which is the quickest way
    ''' to locate each function that needs a new Case when another database value is introduced.
    ''' </summary>
    Public Shared Function FabricarTEFDAL() As ITEFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TEFDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoApuracaoPisCofinsDAL() As ITipoApuracaoPisCofinsDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoApuracaoPisCofinsDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Each function picks its class on its own, so switching one entity to a different class means
    ''' editing only its Case line; no registration table elsewhere in this file lists these
    ''' classes.
    ''' </summary>
    Public Shared Function FabricarTipoCaixaDAL() As ITipoCaixaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoCaixaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoCartaFreteDAL() As ITipoCartaFreteDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoCartaFreteDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoCartaoDAL() As ITipoCartaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoCartaoDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoCartaoClienteDAL() As ITipoCartaoClienteDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoCartaoClienteDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoContaAPagarDAL() As ITipoContaAPagarDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoContaAPagarDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoContaAReceberDAL() As ITipoContaAReceberDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoContaAReceberDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' The compiler reports no error when a TipoBD value is left out of a Select Case, so only a
    ''' test that calls each factory under each database value shows which ones return Nothing.
    ''' </summary>
    Public Shared Function FabricarTipoCorrecaoNotaSaidaDAL() As ITipoCorrecaoNotaSaidaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoCorrecaoNotaSaidaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoCTeDAL() As ITipoCTeDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoCTeDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoCtrcDAL() As ITipoCtrcDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoCtrcDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoDespesaDAL() As ITipoDespesaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoDespesaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoDivergenciaCaixaDAL() As ITipoDivergenciaCaixaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoDivergenciaCaixaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoDocumentoECFDAL() As ITipoDocumentoECFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoDocumentoECFDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoImpostoDAL() As ITipoImpostoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoImpostoDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoKardexDAL() As ITipoKardexDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoKardexDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Each call here allocates through New, so repeated calls never return the same object, and
    ''' two references obtained this way can be compared with Is to confirm that.
    ''' </summary>
    Public Shared Function FabricarTipoLancamentoFluxoCaixaDAL() As ITipoLancamentoFluxoCaixaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoLancamentoFluxoCaixaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoLanCCBancariaDAL() As ITipoLanCCBancariaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoLanCCBancariaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoLogradouroDAL() As ITipoLogradouroDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoLogradouroDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoMovimentoKardexDAL() As ITipoMovimentoKardexDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoMovimentoKardexDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoNFDAL() As ITipoNFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoNFDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' For every SqlServer Case here the names follow the pattern Fabricar&lt;X&gt;DAL,
    ''' I&lt;X&gt;DAL and &lt;X&gt;DALSqlServer, so renaming an entity means changing all three
    ''' names in step.
    ''' </summary>
    Public Shared Function FabricarTipoRecebimentoAceitoEmTipoVendaDAL() As ITipoRecebimentoAceitoEmTipoVendaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoRecebimentoAceitoEmTipoVendaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoRecebimentoDAL() As ITipoRecebimentoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoRecebimentoDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' This function and the neighbouring TipoRecebimento factories are separate: obtaining one
    ''' object gives no access to the others, and each must be fetched and tested for Nothing on its
    ''' own.
    ''' </summary>
    Public Shared Function FabricarTipoRecebimentoECFDAL() As ITipoRecebimentoECFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoRecebimentoECFDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoSaidaChequeDAL() As ITipoSaidaChequeDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoSaidaChequeDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTransferenciaBancoDAL() As ITransferenciaBancoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TransferenciaBancoDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTributosDespesaDAL() As ITributosDespesaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TributosDespesaDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' The declared return type is the interface, so callers never see which database class
    ''' they received. Supporting another backend for UF means writing a class that implements
    ''' IUFDAL and adding a Case for its TipoBD value here.
    ''' </summary>
    Public Shared Function FabricarUFDAL() As IUFDAL
        ' The Select Case test expression is evaluated once per call even though two Cases follow,
        ' so NoTipoBD() runs a single time here, just as it does in the single-Case functions.
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New UFDALSqlServer
            ' This is the only factory in this region with a PostgreSQL branch. Under PostGre
            ' every other function here returns Nothing, so a flow that gets a working IUFDAL
            ' can still receive Nothing from the next factory it calls.
            Case Enumerador.TipoBD.PostGre : Return New UFDALPostGreSql
        End Select
    End Function

    Public Shared Function FabricarUnidadeDAL() As IUnidadeDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New UnidadeDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' This function and FabricarUsuarioClienteDAL below return unrelated objects; building one
    ''' does not build or configure the other.
    ''' </summary>
    Public Shared Function FabricarUsuarioDAL() As IUsuarioDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New UsuarioDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarUsuarioClienteDAL() As IUsuarioClienteDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New UsuarioClienteDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarValeDAL() As IValeDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ValeDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarVeiculoDAL() As IVeiculoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New VeiculoDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarVendaCartaoDAL() As IVendaCartaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New VendaCartaoDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarVendaCartaoPorCupomFiscalDAL() As IVendaCartaoPorCupomFiscalDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New VendaCartaoPorCupomFiscalDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' From here on the functions are not in alphabetical order; the order of declarations in the
    ''' class has no effect on how they are called or resolved.
    ''' </summary>
    Public Shared Function FabricarImportacaoXMLItemDAL() As IImportacaoXMLItemDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ImportacaoXMLItemDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarProdutoFornecedorDAL() As IProdutoFornecedorDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ProdutoFornecedorDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoSangriaDAL() As ITipoSangriaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoSangriaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoVendaDAL() As ITipoVendaDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoVendaDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTituloEPatenteDAL() As ITituloEPatenteDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TituloEPatenteDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTransferenciaAlmoxarifadoDAL() As ITransferenciaAlmoxarifadoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TransferenciaAlmoxarifadoDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' No arguments are passed to either constructor, so nothing here links an ImportacaoXMLDAL
    ''' object to one returned by FabricarImportacaoXMLItemDAL.
    ''' </summary>
    Public Shared Function FabricarImportacaoXMLDAL() As IImportacaoXMLDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ImportacaoXMLDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarModoAutorizacaoRecebimentoDAL() As IModoAutorizacaoRecebimentoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ModoAutorizacaoRecebimentoDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarSiTefDAL() As ISiTefDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New SiTefDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarProdutoImportacaoVendaECFDAL() As IProdutoImportacaoVendaECFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ProdutoImportacaoVendaECFDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' A caller that builds several of these MFD objects in a row calls NoTipoBD() once per
    ''' factory; if the reported value changes between two calls, one can return an object and the
    ''' next Nothing.
    ''' </summary>
    Public Shared Function FabricarMFDCuponsFiscaisDAL() As IMFDCuponsFiscaisDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New MFDCuponsFiscaisDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarMFDItensCadastradosDAL() As IMFDItensCadastradosDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New MFDItensCadastradosDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' Under SqlServer this returns a new MFDItensPorCupomDALSqlServer, and under PostGre it
    ''' returns Nothing, the same split as every other SqlServer-only factory in this region.
    ''' </summary>
    Public Shared Function FabricarMFDItensPorCupomDAL() As IMFDItensPorCupomDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New MFDItensPorCupomDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarMFDLeiturasX_ReducoesZDAL() As IMFDLeiturasX_ReducoesZDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New MFDLeiturasX_ReducoesZDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarMFDContribuintesPorLeitMFDAL() As IMFDContribuintesPorLeitMFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New MFDContribuintesPorLeitMFDALSqlServer
        End Select
    End Function

    ''' <summary>
    ''' As with its MFD neighbours, the object is typed only as its interface, so members added to
    ''' MFDIdentidadeECFDALSqlServer but not to IMFDIdentidadeECFDAL are not reachable without a
    ''' cast.
    ''' </summary>
    Public Shared Function FabricarMFDIdentidadeECFDAL() As IMFDIdentidadeECFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New MFDIdentidadeECFDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarTipoImportacaoVendaECFDAL() As ITipoImportacaoVendaECFDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoImportacaoVendaECFDALSqlServer
        End Select
    End Function

    Public Shared Function FabricarMFDAliquotasDAL() As IMFDAliquotasDAL
        Select Case NoTipoBD()
            ' New with an empty argument list is equivalent to the bare New used in the
            ' functions above. Both forms call the parameterless constructor, so mixing the
            ' two styles changes nothing at run time.
            Case Enumerador.TipoBD.SqlServer : Return New MFDAliquotasDALSqlServer()
        End Select
    End Function

    ''' <summary>
    ''' The integration-related factories here and further down keep the same single-Case shape, so
    ''' under PostGre a whole integration flow receives Nothing from each of them.
    ''' </summary>
    Public Shared Function FabricarParametroIntegracaoDAL() As IParametroIntegracaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New ParametroIntegracaoDALSqlServer()
        End Select
    End Function

    Public Shared Function FabricarTipoIntegracaoDAL() As ITipoIntegracaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New TipoIntegracaoDALSqlServer()
        End Select
    End Function

    ''' <summary>
    ''' Worked example: a caller on SqlServer gets an IntegracaoDALSqlServer; if it then also calls
    ''' FabricarLogIntegracaoDAL it holds two independent objects, since neither constructor is
    ''' given the other.
    ''' </summary>
    Public Shared Function FabricarIntegracaoDAL() As IIntegracaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New IntegracaoDALSqlServer()
        End Select
    End Function

    Public Shared Function FabricarLogIntegracaoDAL() As ILogIntegracaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New LogIntegracaoDALSqlServer()
        End Select
    End Function

    ''' <summary>
    ''' Each of the three RecebivelCartao factories that follow creates its own object, so holding a
    ''' BaixaRecebivelCartao object says nothing about whether the other two were obtained.
    ''' </summary>
    Public Shared Function FabricarBaixaRecebivelCartaoDAL() As IBaixaRecebivelCartaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New BaixaRecebivelCartaoDALSqlServer()
        End Select
    End Function

    Public Shared Function FabricarMovimentoDiarioRecebivelCartaoDAL() As IMovimentoDiarioRecebivelCartaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New MovimentoDiarioRecebivelCartaoDALSqlServer()
        End Select
    End Function

    ''' <summary>
    ''' The constructor called here takes no arguments, so anything this object needs, such as a
    ''' connection, is not supplied by the factory and must come from the class itself or from later
    ''' calls.
    ''' </summary>
    Public Shared Function FabricarRecebivelCartaoDAL() As IRecebivelCartaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New RecebivelCartaoDALSqlServer()
        End Select
    End Function

    Public Shared Function FabricarPessoaIntegracaoDAL() As IPessoaIntegracaoDAL
        Select Case NoTipoBD()
            Case Enumerador.TipoBD.SqlServer : Return New PessoaIntegracaoDALSqlServer()
        End Select
    End Function

    Public Shared Function FabricarTipoRecebimentoIntegracaoDAL() As ITipoRecebimentoIntegracaoDAL
        Select Case NoTipoBD()
            ' This is the last factory in the region; for any TipoBD other than SqlServer, End
            ' Select falls through to End Function and the declared interface type's default,
            ' Nothing, is returned.
            Case Enumerador.TipoBD.SqlServer : Return New TipoRecebimentoIntegracaoDALSqlServer()
        End Select
    End Function

#End Region

End Class
