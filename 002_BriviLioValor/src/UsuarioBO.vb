' Holds one user's record in private fields and exposes part of them as public properties. The
' fields are numeric keys, a DsCriptoSenha text, two Decimal limits and a long run of String and
' Boolean flags. Every property here follows one pattern: the getter returns its field, and the
' setter returns early when the new value equals the stored one; otherwise it stores the value and
' raises the shared _icFoiAtualizado flag. That flag is the only state the properties share, so a
' caller can tell that something changed without learning which property changed. The Friend
' constructor must run first and keeps the BancoDeDados it receives in _BDados.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class UsuarioBO

#Region "Declaração de Campos"
    ''' <summary>
    ''' The three Integer keys start at 0. Assigning 0 to a fresh object is therefore a no-op that
    ''' leaves _icFoiAtualizado False.
    ''' </summary>
    Private _cdFuncionario As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdUsuario As Integer
    ''' <summary>
    ''' Like every String field, this starts as Nothing rather than an empty string, so the getter
    ''' returns Nothing until something assigns it.
    ''' </summary>
    Private _dsCriptoSenha As String
    Private _flDescontoAbastecimento As String
    ''' <summary>
    ''' Most flag fields come in sets of four that share a stem and end in A, C, E and I. The casing
    ''' of the stem varies, as in _flCBancosA and _flcBancosC, but VB identifiers are
    ''' case-insensitive, so these spellings cannot collide or point at different members.
    ''' </summary>
    Private _flCBancosA As String
    Private _flcBancosC As String
    Private _flcBancosE As String
    Private _flCBancosI As String
    Private _flCBicosA As String
    Private _flCBicosC As String
    Private _flCBicosE As String
    Private _flCBicosI As String
    Private _flcCarCobA As String
    Private _flcCarCobC As String
    Private _flcCarCobE As String
    Private _flcCarCobI As String
    Private _flCCartaoA As String
    Private _flCCartaoC As String
    Private _flCCartaoE As String
    Private _flCCartaoI As String
    Private _flCClienteA As String
    Private _flCClienteC As String
    Private _flCClienteE As String
    Private _flCClienteI As String
    Private _flcClienteCobBloqI As String
    Private _flcClienteComI As String
    Private _flCClienteCredI As String
    Private _flCClienteLibCreditoI As String
    Private _flCClienteLibVendaCupomAssinadoI As String
    Private _flCConBanA As String
    Private _flCConBanC As String
    Private _flCConBanE As String
    Private _flCConBanI As String
    ''' <summary>
    ''' This stem ends in U instead of the A/C/E/I pattern. The same holds for _flEFaturamentoU and
    ''' _flmCaixaConferenciaU below.
    ''' </summary>
    Private _flcCondEspecialPrecoU As String
    Private _flCFornecedorA As String
    Private _flCFornecedorC As String
    Private _flCFornecedorE As String
    Private _flCFornecedorI As String
    Private _flCFuncionarioA As String
    Private _flCFuncionarioC As String
    Private _flCFuncionarioE As String
    Private _flCFuncionarioI As String
    Private _flCLiberarLimiteCreditoAcimaValorPadraoI As String
    Private _flCPonVenA As String
    Private _flCPonVenC As String
    Private _flCPonVenE As String
    Private _flCPonVenI As String
    Private _flCProdutosA As String
    Private _flCProdutosC As String
    Private _flCProdutosE As String
    Private _flCProdutosI As String
    Private _flCSecoesA As String
    Private _flCSecoesC As String
    Private _flCSecoesE As String
    Private _flCSecoesI As String
    Private _flCUsuariosA As String
    Private _flCUsuariosC As String
    Private _flCUsuariosE As String
    Private _flCUsuariosI As String
    Private _flCVeiculosA As String
    Private _flCVeiculosC As String
    Private _flCVeiculosE As String
    Private _flCVeiculosI As String
    Private _flEFaturamentoU As String
    Private _flEFecDiarioA As String
    Private _flEFecDiarioC As String
    Private _flEFecDiarioE As String
    Private _flEFecDiarioI As String
    Private _flmCaixaConferenciaU As String
    Private _flMCobrancasA As String
    Private _flMCobrancasC As String
    Private _flMCobrancasE As String
    Private _flMCobrancasI As String
    Private _flMColetaDeSangriaA As String
    Private _flMColetaDeSangriaC As String
    Private _flMColetaDeSangriaE As String
    Private _flMColetaDeSangriaI As String
    Private _flMConCorA As String
    Private _flMConCorC As String
    Private _flMConCorE As String
    Private _flMConCorI As String
    Private _flMConferenciaDeColetaDeSangriaA As String
    Private _flMConferenciaDeColetaDeSangriaC As String
    Private _flMConferenciaDeColetaDeSangriaE As String
    Private _flMConferenciaDeColetaDeSangriaI As String
    Private _flMConPagA As String
    Private _flMConPagC As String
    Private _flMConPagE As String
    Private _flMConPagI As String
    Private _flMContasAPagarA As String
    Private _flMContasAPagarC As String
    Private _flMContasAPagarE As String
    Private _flMContasAPagarI As String
    Private _flMContasReceberLibJurosI As String
    Private _flMCupomFiscalA As String
    Private _flMCupomFiscalC As String
    Private _flMCupomFiscalE As String
    Private _flMCupomFiscalI As String
    Private _flMDespesasA As String
    Private _flMDespesasC As String
    Private _flMDespesasE As String
    Private _flMDespesasI As String
    Private _flMEmprestimoA As String
    Private _flMEmprestimoC As String
    Private _flMEmprestimoE As String
    Private _flMEmprestimoI As String
    Private _flMFecCaiA As String
    Private _flMFecCaiC As String
    Private _flMFecCaiE As String
    Private _flMFecCaiI As String
    Private _flMInventarioDeEstoqueA As String
    Private _flMInventarioDeEstoqueC As String
    Private _flMInventarioDeEstoqueE As String
    Private _flMInventarioDeEstoqueI As String
    Private _flMLanBanA As String
    Private _flMLanBanC As String
    Private _flMLanBanE As String
    Private _flMLanBanI As String
    ''' <summary>
    ''' This field and the _flMPermitido and _flMPosFinI fields further down have no suffix letter
    ''' or only one, so they stand alone rather than in a set.
    ''' </summary>
    Private _flMLiberarChequeRestricao As String
    Private _flMNotaEntradaA As String
    Private _flMNotaEntradaC As String
    Private _flMNotaEntradaE As String
    Private _flMNotaEntradaI As String
    Private _flMNotaSaidaA As String
    Private _flMNotaSaidaC As String
    Private _flMNotaSaidaE As String
    Private _flMNotaSaidaI As String
    Private _flMOSA As String
    Private _flMOSC As String
    Private _flMOSE As String
    Private _flMOSI As String
    Private _flMPagamentosI As String
    Private _flMPermitidoAfericoes As String
    Private _flMPosFinI As String
    Private _flMTraEstA As String
    Private _flMTraEstC As String
    Private _flMTraEstE As String
    Private _flMTraEstI As String
    ''' <summary>
    ''' This run of _flPermitidoRel fields is all String and has no A/C/E/I split; each name is a
    ''' single flag.
    ''' </summary>
    Private _flPermitidoRelAbastecimentos As String
    Private _flPermitidoRelAfericoes As String
    Private _flPermitidoRelCaixaGeral As String
    Private _flPermitidoRelCaixasVendasRecebimentos As String
    Private _flPermitidoRelCapitalDeGiro As String
    Private _flPermitidoRelCheques As String
    Private _flPermitidoRelClientes As String
    Private _flPermitidoRelCompras As String
    Private _flPermitidoRelConciliacaoDosTanques As String
    Private _flPermitidoRelContasAPagar As String
    Private _flPermitidoRelContasAReceber As String
    Private _flPermitidoRelControleDeentradas As String
    Private _flPermitidoRelCuponsFiscais As String
    Private _flPermitidoRelDespesas As String
    Private _flPermitidoRelEstoque As String
    Private _flPermitidoRelEstoqueDeCombustiveis As String
    Private _flPermitidoRelFaturamento As String
    Private _flPermitidoRelHistoricoPrecosCombustiveis As String
    Private _flPermitidoRelInadimplencia As String
    Private _flPermitidoRelLMC As String
    Private _flPermitidoRelMovimentoDeCombustiveis As String
    Private _flPermitidoRelNotasDeEntrada As String
    Private _flPermitidoRelNotasDeSaida As String
    Private _flPermitidoRelPagamentos As String
    Private _flPermitidoRelPrecoNegociado As String
    Private _flPermitidoRelPrecos As String
    Private _flPermitidoRelPrecoVendaMargem As String
    Private _flPermitidoRelRecebimentoVendas As String
    Private _flPermitidoRelSugestaoDeCompra As String
    Private _flPermitidoRelVeiculos As String
    Private _flPermitidoRelVendas As String
    Private _flRBalanceteI As String
    ''' <summary>
    ''' The _ic fields mix verb-named flags, such as Alterar, Consultar, Excluir and Incluir for
    ''' CaixaGeral and CartaFrete, with suffix-named sets later on. All are String except the few
    ''' declared Boolean.
    ''' </summary>
    Private _icAlterarCaixaGeral As String
    Private _icAlterarCartaFrete As String
    Private _icConsultarCaixaGeral As String
    Private _icConsultarCartaFrete As String
    Private _icDefinirLimiteCredito As String
    Private _icExcluirCaixaGeral As String
    Private _icExcluirCartaFrete As String
    Private _icIncluirCaixaGeral As String
    Private _icIncluirCartaFrete As String
    ''' <summary>
    ''' This is one of the few Boolean flags among the Strings. A Boolean defaults to False instead
    ''' of Nothing, and the equality guard compares it by value.
    ''' </summary>
    Private _icPermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom As Boolean
    Private _icPermitidoConciliarBanco As String
    Private _icPermitidoConciliarCaixaGeral As String
    Private _icPermitidoCorrigirValorDasSangrias As String
    Private _icPermitidoDesconciliarBanco As String
    Private _icPermitidoDesconciliarCaixaGeral As String
    Private _icPermitidoVisualizarEstoqueNoInventario As String
    Private _icPermitirConciliarTanques As String
    Private _icPermitirLancarOutrosDebitosEOutrosCreditos As String
    Private _icPermitirTransferirEmbalagem As String
    Private _icPermitirVerAbastecimentoOutrosNoPDV As String
    ''' <summary>
    ''' _icSincronizado and _icSincronizando (declared further down) are separate Booleans. One can
    ''' be set while the other is not.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmUsuario As String
    ''' <summary>
    ''' The access level is held as an Integer, unlike the String permission flags around it, so it
    ''' starts at 0.
    ''' </summary>
    Private _noNivelAcessoUsuario As Integer
    ''' <summary>
    ''' Both discount limits are Decimal and start at 0. Decimal keeps base-10 fractions exact, so
    ''' equality checks on them behave predictably.
    ''' </summary>
    Private _txMaximoDescontoCF As Decimal
    Private _txMaximoDescontoItemCF As Decimal
    Private _nmFuncionario As String
    Private _icPermitidoConsultaPrecoPorCodigoBarrasNoPdv As String
    Private _flMEntregadorC As String
    Private _flMEntregadorE As String
    Private _flMEntregadorI As String
    Private _icAndamentoPedido As String
    Private _flMEntregadorA As String
    Private _icParametroFidelidade As String
    Private _icRegraPontuacaoI As String
    Private _icRegraPontuacaoA As String
    Private _icRegraPontuacaoC As String
    ''' <summary>
    ''' _noCheckSum is a plain Integer that starts at 0. Nothing in this class computes or checks
    ''' it.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _icRegraPontuacaoE As String
    ''' <summary>
    ''' Holds a TipoEdicao value. As an enumeration-typed field it starts at the member whose
    ''' underlying value is 0.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    Private _icClienteFidelidadeI As String
    Private _icClienteFidelidadeA As String
    Private _icClienteFidelidadeC As String
    Private _icClienteFidelidadeE As String
    Private _icEtiquetaRFIDI As String
    Private _icEtiquetaRFIDA As String
    Private _icEtiquetaRFIDC As String
    ''' <summary>
    ''' _icSincronizando sits beside _icSincronizado (declared earlier); the two flags are
    ''' independent of each other.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' The only field the constructor sets. Every other field keeps its type's default until a
    ''' property or other code assigns it.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _icEtiquetaRFIDE As String
    Private _icPontosFidelidadeI As String
    Private _icPontosFidelidadeA As String
    Private _icPontosFidelidadeC As String
    Private _icPontosFidelidadeE As String
    Private _icResgateFidelidadeI As String
    Private _icResgateFidelidadeA As String
    Private _icResgateFidelidadeC As String
    Private _icResgateFidelidadeE As String
    Private _icBrindeI As String
    Private _icBrindeA As String
    Private _icBrindeC As String
    Private _icBrindeE As String
    ''' <summary>
    ''' The only _ds text field besides _dsCriptoSenha; it starts as Nothing.
    ''' </summary>
    Private _dsVariavelDeAmbiente As String
    Private _icAbastecimentoC As String
    Private _icAdquirenteA As String
    Private _icAdquirenteC As String
    Private _icAdquirenteE As String
    Private _icAdquirenteI As String
    Private _icChequeTrocoA As String
    Private _icChequeTrocoC As String
    Private _icChequeTrocoE As String
    Private _icChequeTrocoI As String
    Private _icConciliacaoCartaoA As String
    Private _icConciliacaoCartaoC As String
    Private _icCtrcA As String
    Private _icCtrcC As String
    Private _icCtrcE As String
    Private _icCtrcI As String
    Private _icDepositoA As String
    Private _icDepositoC As String
    Private _icDepositoE As String
    Private _icDepositoI As String
    Private _icEstoqueC As String
    Private _icEventoFolhaPagamentoA As String
    Private _IcEventoFolhaPagamentoC As String
    Private _icEventoFolhaPagamentoE As String
    Private _icEventoFolhaPagamentoI As String
    Private _icExportacaoArquivoFiscal As String
    Private _icFolhaPagamentoA As String
    Private _icFolhaPagamentoC As String
    Private _icFolhaPagamentoE As String
    Private _icFolhaPagamentoI As String
    Private _icGradeComissaoA As String
    Private _icGradeComissaoC As String
    Private _icHaverC As String
    Private _icInadimplenciaC As String
    Private _icInformacoesGerenciaisEResultado As String
    Private _icLancamentoPontoProgramaFidelidadeA As String
    Private _icLancamentoPontoProgramaFidelidadeC As String
    Private _icLancamentoPontoProgramaFidelidadeE As String
    Private _icLancamentoPontoProgramaFidelidadeI As String
    Private _icMovimentoCombustivelC As String
    Private _icNegociacaoPrecoA As String
    Private _icNegociacaoPrecoC As String
    Private _icNegociacaoPrecoE As String
    Private _icNegociacaoPrecoI As String
    Private _icPagamentoC As String
    Private _icPrecoC As String
    Private _icRecebimentoC As String
    Private _icReceitaA As String
    Private _icReceitaC As String
    Private _icReceitaE As String
    Private _icReceitaI As String
    Private _icResgateChequeA As String
    Private _icResgateChequeC As String
    Private _icResgateChequeE As String
    Private _icResgateChequeI As String
    Private _icResultadoC As String
    Private _icSaqueA As String
    Private _icSaqueC As String
    Private _icSaqueE As String
    Private _icSaqueI As String
    Private _icIncluirFechamentoCartao As String
    Private _icAlterarFechamentoCartao As String
    Private _icConsultarFechamentoCartao As String
    Private _icExcluirFechamentoCartao As String
    ''' <summary>
    ''' This count is an Integer amid String flags. Its default of 0 is a real number, not an unset
    ''' marker, so 0 cannot be told apart from "never assigned".
    ''' </summary>
    Private _qtMaximoDiasPermitidoGerarNfeDeNfce As Integer
    ''' <summary>
    ''' These NFC-e flags follow the verb-named style (Excluir, Cancelar, Inutilizar) rather than
    ''' the suffix-letter sets.
    ''' </summary>
    Private _icExcluirItemDeNfce As String
    Private _icCancelarNfce As String
    Private _icInutilizarNfce As String
    Private _icPermitidoInformarDataAberturaCaixaNoGerencial As String

    ''' <summary>
    ''' The single change marker for the whole object. The False initializer only restates the
    ''' Boolean default. Any setter that actually changes a value turns it True, and no code in this
    ''' class turns it back to False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' An Integer that starts at 0 and is not touched by the constructor or any property here.
    ''' </summary>
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtor"
    ''' <summary>
    ''' Friend limits construction to this assembly, while the properties stay Public. ByRef would
    ''' let the sub reassign the caller's variable, but it only reads BDados and stores it, so the
    ''' caller's variable is left as it was.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' No field other than _BDados is set here. A new object therefore has keys at 0, Strings
        ' at Nothing, Booleans False, and _icFoiAtualizado False.
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' All properties follow the same guarded-setter shape. Reading through a getter never touches
    ''' _icFoiAtualizado, so inspecting values cannot make the object look changed.
    ''' </summary>
    Public Property CdFuncionario() As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(value As Integer)
            ' The guard keeps a no-op assignment from marking the object changed. For example,
            ' with 15 stored, setting 15 exits here and the flag keeps its value; setting 16
            ' stores it and sets the flag. Setting 15 again then stores 15, but the flag stays
            ' True.
            If _cdFuncionario = value Then Exit Property
            _cdFuncionario = value
            ' Setting the flag only when the value really differs is what lets _icFoiAtualizado
            ' mean "at least one value changed". It stays True even if a later set restores the
            ' original value.
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Same guarded setter as CdFuncionario. On a fresh object, only a non-zero value makes it mark
    ''' the object changed.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria = value Then Exit Property
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted. The setter does no range check, so negative values are stored and
    ''' flagged like any other.
    ''' </summary>
    Public Property CdUsuario() As Integer
        Get
            Return _cdUsuario
        End Get
        Set(value As Integer)
            If _cdUsuario = value Then Exit Property
            _cdUsuario = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the text exactly as given, without transforming or validating it.
    ''' </summary>
    Public Property DsCriptoSenha() As String
        Get
            Return _dsCriptoSenha
        End Get
        Set(value As String)
            ' VB's string = treats Nothing and "" as equal. On a fresh object, assigning "" exits
            ' here and leaves both the field (still Nothing) and the flag unchanged.
            If _dsCriptoSenha = value Then Exit Property
            _dsCriptoSenha = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' FlDescontoAbastecimento has no suffix letter and stands alone, but its setter behaves
    ''' exactly like the permission setters that follow.
    ''' </summary>
    Public Property FlDescontoAbastecimento() As String
        Get
            Return _flDescontoAbastecimento
        End Get
        Set(value As String)
            If _flDescontoAbastecimento = value Then Exit Property
            _flDescontoAbastecimento = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' First of four Bancos properties (A, C, E, I). Each has its own field, so changing one never
    ''' changes the others.
    ''' </summary>
    Public Property FlCBancosA() As String
        Get
            Return _flCBancosA
        End Get
        Set(value As String)
            ' String equality here follows the project's Option Compare setting. Under Option
            ' Compare Text, changing only the letter case would exit early and not flag the
            ' object.
            If _flCBancosA = value Then Exit Property
            _flCBancosA = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The property name FlcBancosC differs in case from FlCBancosA, but VB treats names
    ''' case-insensitively. Callers can write either casing.
    ''' </summary>
    Public Property FlcBancosC() As String
        Get
            Return _flcBancosC
        End Get
        Set(value As String)
            If _flcBancosC = value Then Exit Property
            _flcBancosC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlcBancosE() As String
        Get
            Return _flcBancosE
        End Get
        Set(value As String)
            ' Going from a non-empty value to Nothing is a real change, because Nothing equals
            ' only "" and Nothing. The field becomes Nothing and the flag is set.
            If _flcBancosE = value Then Exit Property
            _flcBancosE = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Last of the Bancos set. After any mix of sets on these four, _icFoiAtualizado is True if at
    ''' least one assignment actually replaced a different value.
    ''' </summary>
    Public Property FlCBancosI() As String
        Get
            Return _flCBancosI
        End Get
        Set(value As String)
            If _flCBancosI = value Then Exit Property
            _flCBancosI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The Bicos set mirrors the Bancos set. Adding a new stem means copying this four-property
    ''' shape and pointing each setter at its own field.
    ''' </summary>
    Public Property FlCBicosA() As String
        Get
            Return _flCBicosA
        End Get
        Set(value As String)
            ' A setter that stored the value without this comparison would flag the object on
            ' every assignment, including reloads of identical data.
            If _flCBicosA = value Then Exit Property
            _flCBicosA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCBicosC() As String
        Get
            Return _flCBicosC
        End Get
        Set(value As String)
            If _flCBicosC = value Then Exit Property
            _flCBicosC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCBicosE() As String
        Get
            Return _flCBicosE
        End Get
        Set(value As String)
            If _flCBicosE = value Then Exit Property
            _flCBicosE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCBicosI() As String
        Get
            Return _flCBicosI
        End Get
        Set(value As String)
            If _flCBicosI = value Then Exit Property
            _flCBicosI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The CarCob fields use a lowercase c after fl (_flcCarCob). The public names FlcCarCobA..I
    ''' keep that spelling, which VB resolves regardless of case.
    ''' </summary>
    Public Property FlcCarCobA() As String
        Get
            Return _flcCarCobA
        End Get
        Set(value As String)
            ' Example: with "X" stored, setting "X" exits; setting "Y" stores "Y" and sets the
            ' flag. A later "X" stores "X" while the flag stays True.
            If _flcCarCobA = value Then Exit Property
            _flcCarCobA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlcCarCobC() As String
        Get
            Return _flcCarCobC
        End Get
        Set(value As String)
            If _flcCarCobC = value Then Exit Property
            _flcCarCobC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlcCarCobE() As String
        Get
            Return _flcCarCobE
        End Get
        Set(value As String)
            If _flcCarCobE = value Then Exit Property
            _flcCarCobE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlcCarCobI() As String
        Get
            Return _flcCarCobI
        End Get
        Set(value As String)
            If _flcCarCobI = value Then Exit Property
            _flcCarCobI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The Cartao set has the same four independent properties. There is no combined setter, so a
    ''' caller changing all four makes four separate guarded assignments.
    ''' </summary>
    Public Property FlCCartaoA() As String
        Get
            Return _flCCartaoA
        End Get
        Set(value As String)
            If _flCCartaoA = value Then Exit Property
            _flCCartaoA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCCartaoC() As String
        Get
            Return _flCCartaoC
        End Get
        Set(value As String)
            If _flCCartaoC = value Then Exit Property
            _flCCartaoC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCCartaoE() As String
        Get
            Return _flCCartaoE
        End Get
        Set(value As String)
            If _flCCartaoE = value Then Exit Property
            _flCCartaoE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCCartaoI() As String
        Get
            Return _flCCartaoI
        End Get
        Set(value As String)
            If _flCCartaoI = value Then Exit Property
            _flCCartaoI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The Cliente set is followed by single I-suffixed client properties that share the same
    ''' setter shape.
    ''' </summary>
    Public Property FlCClienteA() As String
        Get
            Return _flCClienteA
        End Get
        Set(value As String)
            If _flCClienteA = value Then Exit Property
            _flCClienteA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCClienteC() As String
        Get
            Return _flCClienteC
        End Get
        Set(value As String)
            If _flCClienteC = value Then Exit Property
            _flCClienteC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCClienteE() As String
        Get
            Return _flCClienteE
        End Get
        Set(value As String)
            If _flCClienteE = value Then Exit Property
            _flCClienteE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCClienteI() As String
        Get
            Return _flCClienteI
        End Get
        Set(value As String)
            If _flCClienteI = value Then Exit Property
            _flCClienteI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Standalone I-only property, with no A/C/E siblings.
    ''' </summary>
    Public Property FlcClienteCobBloqI() As String
        Get
            Return _flcClienteCobBloqI
        End Get
        Set(value As String)
            ' Equality exits early even when both sides are Nothing, so repeatedly clearing an
            ' already-cleared field never flags the object.
            If _flcClienteCobBloqI = value Then Exit Property
            _flcClienteCobBloqI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlcClienteComI() As String
        Get
            Return _flcClienteComI
        End Get
        Set(value As String)
            If _flcClienteComI = value Then Exit Property
            _flcClienteComI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCClienteCredI() As String
        Get
            Return _flCClienteCredI
        End Get
        Set(value As String)
            If _flCClienteCredI = value Then Exit Property
            _flCClienteCredI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCClienteLibCreditoI() As String
        Get
            Return _flCClienteLibCreditoI
        End Get
        Set(value As String)
            If _flCClienteLibCreditoI = value Then Exit Property
            _flCClienteLibCreditoI = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCClienteLibVendaCupomAssinadoI() As String
        Get
            Return _flCClienteLibVendaCupomAssinadoI
        End Get
        Set(value As String)
            If _flCClienteLibVendaCupomAssinadoI = value Then Exit Property
            _flCClienteLibVendaCupomAssinadoI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The ConBan set has four guarded properties. None validates content, so any string, including
    ''' whitespace, is stored when it differs.
    ''' </summary>
    Public Property FlCConBanA() As String
        Get
            Return _flCConBanA
        End Get
        Set(value As String)
            If _flCConBanA = value Then Exit Property
            _flCConBanA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCConBanC() As String
        Get
            Return _flCConBanC
        End Get
        Set(value As String)
            If _flCConBanC = value Then Exit Property
            _flCConBanC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCConBanE() As String
        Get
            Return _flCConBanE
        End Get
        Set(value As String)
            If _flCConBanE = value Then Exit Property
            _flCConBanE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCConBanI() As String
        Get
            Return _flCConBanI
        End Get
        Set(value As String)
            If _flCConBanI = value Then Exit Property
            _flCConBanI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Single U-suffixed property, following the same guarded-setter pattern as the four-letter
    ''' sets.
    ''' </summary>
    Public Property FlcCondEspecialPrecoU() As String
        Get
            Return _flcCondEspecialPrecoU
        End Get
        Set(value As String)
            If _flcCondEspecialPrecoU = value Then Exit Property
            _flcCondEspecialPrecoU = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The Fornecedor set mirrors the earlier sets, with each setter writing only its own backing
    ''' field.
    ''' </summary>
    Public Property FlCFornecedorA() As String
        Get
            Return _flCFornecedorA
        End Get
        Set(value As String)
            If _flCFornecedorA = value Then Exit Property
            _flCFornecedorA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCFornecedorC() As String
        Get
            Return _flCFornecedorC
        End Get
        Set(value As String)
            If _flCFornecedorC = value Then Exit Property
            _flCFornecedorC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCFornecedorE() As String
        Get
            Return _flCFornecedorE
        End Get
        Set(value As String)
            If _flCFornecedorE = value Then Exit Property
            _flCFornecedorE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCFornecedorI() As String
        Get
            Return _flCFornecedorI
        End Get
        Set(value As String)
            If _flCFornecedorI = value Then Exit Property
            _flCFornecedorI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The Funcionario set works like the others. These String flags are separate from the Integer
    ''' _cdFuncionario key, which has its own property near the top.
    ''' </summary>
    Public Property FlCFuncionarioA() As String
        Get
            Return _flCFuncionarioA
        End Get
        Set(value As String)
            If _flCFuncionarioA = value Then Exit Property
            _flCFuncionarioA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCFuncionarioC() As String
        Get
            Return _flCFuncionarioC
        End Get
        Set(value As String)
            If _flCFuncionarioC = value Then Exit Property
            _flCFuncionarioC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCFuncionarioE() As String
        Get
            Return _flCFuncionarioE
        End Get
        Set(value As String)
            If _flCFuncionarioE = value Then Exit Property
            _flCFuncionarioE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCFuncionarioI() As String
        Get
            Return _flCFuncionarioI
        End Get
        Set(value As String)
            If _flCFuncionarioI = value Then Exit Property
            _flCFuncionarioI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Stand-alone I-suffixed property. Its setter flags the object only when the value really
    ''' changes.
    ''' </summary>
    Public Property FlCLiberarLimiteCreditoAcimaValorPadraoI() As String
        Get
            Return _flCLiberarLimiteCreditoAcimaValorPadraoI
        End Get
        Set(value As String)
            If _flCLiberarLimiteCreditoAcimaValorPadraoI = value Then Exit Property
            _flCLiberarLimiteCreditoAcimaValorPadraoI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The PonVen set works like the others: four getters with no side effects and four setters
    ''' that share the object-wide flag.
    ''' </summary>
    Public Property FlCPonVenA() As String
        Get
            Return _flCPonVenA
        End Get
        Set(value As String)
            If _flCPonVenA = value Then Exit Property
            _flCPonVenA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCPonVenC() As String
        Get
            Return _flCPonVenC
        End Get
        Set(value As String)
            If _flCPonVenC = value Then Exit Property
            _flCPonVenC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCPonVenE() As String
        Get
            Return _flCPonVenE
        End Get
        Set(value As String)
            If _flCPonVenE = value Then Exit Property
            _flCPonVenE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCPonVenI() As String
        Get
            Return _flCPonVenI
        End Get
        Set(value As String)
            If _flCPonVenI = value Then Exit Property
            _flCPonVenI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Produtos set. As with every String property here, the getter returns Nothing, not "", for a
    ''' field that was never assigned.
    ''' </summary>
    Public Property FlCProdutosA() As String
        Get
            Return _flCProdutosA
        End Get
        Set(value As String)
            If _flCProdutosA = value Then Exit Property
            _flCProdutosA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCProdutosC() As String
        Get
            Return _flCProdutosC
        End Get
        Set(value As String)
            If _flCProdutosC = value Then Exit Property
            _flCProdutosC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCProdutosE() As String
        Get
            Return _flCProdutosE
        End Get
        Set(value As String)
            If _flCProdutosE = value Then Exit Property
            _flCProdutosE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCProdutosI() As String
        Get
            Return _flCProdutosI
        End Get
        Set(value As String)
            If _flCProdutosI = value Then Exit Property
            _flCProdutosI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Secoes set; same guard and flag behaviour as the sets before it.
    ''' </summary>
    Public Property FlCSecoesA() As String
        Get
            Return _flCSecoesA
        End Get
        Set(value As String)
            If _flCSecoesA = value Then Exit Property
            _flCSecoesA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCSecoesC() As String
        Get
            Return _flCSecoesC
        End Get
        Set(value As String)
            If _flCSecoesC = value Then Exit Property
            _flCSecoesC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCSecoesE() As String
        Get
            Return _flCSecoesE
        End Get
        Set(value As String)
            If _flCSecoesE = value Then Exit Property
            _flCSecoesE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCSecoesI() As String
        Get
            Return _flCSecoesI
        End Get
        Set(value As String)
            If _flCSecoesI = value Then Exit Property
            _flCSecoesI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The Usuarios set works like the others. These four are ordinary String properties of this
    ''' object, separate from CdUsuario.
    ''' </summary>
    Public Property FlCUsuariosA() As String
        Get
            Return _flCUsuariosA
        End Get
        Set(value As String)
            If _flCUsuariosA = value Then Exit Property
            _flCUsuariosA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCUsuariosC() As String
        Get
            Return _flCUsuariosC
        End Get
        Set(value As String)
            If _flCUsuariosC = value Then Exit Property
            _flCUsuariosC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCUsuariosE() As String
        Get
            Return _flCUsuariosE
        End Get
        Set(value As String)
            If _flCUsuariosE = value Then Exit Property
            _flCUsuariosE = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCUsuariosI() As String
        Get
            Return _flCUsuariosI
        End Get
        Set(value As String)
            If _flCUsuariosI = value Then Exit Property
            _flCUsuariosI = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' The Veiculos set is the last group of properties in the class; it follows the same
    ''' four-letter pattern.
    ''' </summary>
    Public Property FlCVeiculosA() As String
        Get
            Return _flCVeiculosA
        End Get
        Set(value As String)
            If _flCVeiculosA = value Then Exit Property
            _flCVeiculosA = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCVeiculosC() As String
        Get
            Return _flCVeiculosC
        End Get
        Set(value As String)
            If _flCVeiculosC = value Then Exit Property
            _flCVeiculosC = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property FlCVeiculosE() As String
        Get
            Return _flCVeiculosE
        End Get
        Set(value As String)
            If _flCVeiculosE = value Then Exit Property
            _flCVeiculosE = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Last property. Like every setter above, it returns early on an equal value, so a round-trip
    ''' that reassigns unchanged data leaves _icFoiAtualizado as it was.
    ''' </summary>
    Public Property FlCVeiculosI() As String
        Get
            Return _flCVeiculosI
        End Get
        Set(value As String)
            If _flCVeiculosI = value Then Exit Property
            _flCVeiculosI = value
            ' This is one of the places that set _icFoiAtualizado True, and nothing in this class
            ' resets it. Reuse after saving depends on code outside this class clearing the flag.
            _icFoiAtualizado = True
        End Set
    End Property

#End Region

End Class
