' Builds the SQL text that the EmpresaUsuaria data layer executes: a full update and a delete of a
' user company, a count-based flag check, the upkeep and validation of PAF checksums, counts of
' nozzles by responsibility type, and a synchronization monitoring query. Each method returns
' parameterized text only, so the caller must bind every @ name the text uses. The two checksum
' update methods store the current row counts of Pessoa and EmpresaUsuaria in CheckSumTabela. The
' table validation queries subtract those stored counts from the live counts, so they return 0
' until rows are added or removed without a refresh. The record validation queries instead
' recompute BINARY_CHECKSUM over selected columns and compare it with the stored No_ChecksumPAF.
Imports System.Text

Partial Class EmpresaUsuariaDALSQL

#Region "Métodos"

    '''' <summary> 
    '''' Consulta de Empresas de Usuárias[UDT] 
    '''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Each AppendLine ends its piece with a line break, so the returned text has one SET
        ' assignment per line. The caller must bind a value for every @ name below; if one is
        ' missing, SQL Server rejects the batch when it runs.
        Dim sql As New StringBuilder()

        ' Every listed column is overwritten on each call. A caller that changes one setting must
        ' still pass the current values of all the others, or those columns receive whatever was
        ' bound, null included.
        sql.AppendLine("Update EmpresaUsuaria")
        sql.AppendLine("SET    Cd_AtividadeEconomica = @Cd_AtividadeEconomica")
        sql.AppendLine("      ,Cd_BancoEmissaoBoleta = @Cd_BancoEmissaoBoleta")
        sql.AppendLine("      ,Cd_ContaContAcreFatura = @Cd_ContaContAcreFatura")
        sql.AppendLine("      ,Cd_ContaContDesFatura = @Cd_ContaContDesFatura")
        sql.AppendLine("      ,Cd_ContaContJurosRecebidos = @Cd_ContaContJurosRecebidos")
        sql.AppendLine("      ,Cd_ContaGerencialEstoque = @Cd_ContaGerencialEstoque")
        sql.AppendLine("      ,Cd_ContaGerencialInadiplencia = @Cd_ContaGerencialInadiplencia")
        sql.AppendLine("      ,Cd_ContaGerencialTaxaVendaComCartao = @Cd_ContaGerencialTaxaVendaComCartao")
        sql.AppendLine("      ,Cd_ContaPerdaEvaporacao = @Cd_ContaPerdaEvaporacao")
        sql.AppendLine("      ,Cd_Crc = @Cd_Crc")
        sql.AppendLine("      ,Cd_FornecedorContador = @Cd_FornecedorContador")
        sql.AppendLine("      ,Cd_FornecedorEscritorioContabilidade = @Cd_FornecedorEscritorioContabilidade")
        sql.AppendLine("      ,Cd_GrupoClientePadrao = @Cd_GrupoClientePadrao")
        sql.AppendLine("      ,No_OpcaoTributacaoReceitaFederal = @No_OpcaoTributacaoReceitaFederal")
        sql.AppendLine("      ,Cd_TipoContaAReceberFaturamentoCartaFrete = @Cd_TipoContaAReceberFaturamentoCartaFrete")
        sql.AppendLine("      ,Cd_TipoContaAReceberFaturamentoVale = @Cd_TipoContaAReceberFaturamentoVale")
        sql.AppendLine("      ,Cd_TipoContaAReceberFaturamentoVendaCartao = @Cd_TipoContaAReceberFaturamentoVendaCartao")
        sql.AppendLine("      ,Cd_TipoLanCCBancariaDeposito = @Cd_TipoLanCCBancariaDeposito")
        sql.AppendLine("      ,Cd_TipoNfFaturamento = @Cd_TipoNfFaturamento")
        sql.AppendLine("      ,Cd_TipoRecebimentoChequeTroco = @Cd_TipoRecebimentoChequeTroco")
        sql.AppendLine("      ,Ds_MensagemFatura = @Ds_MensagemFatura")
        sql.AppendLine("      ,Ds_MensagemPDV = @Ds_MensagemPDV")
        sql.AppendLine("      ,Ds_ObservacaoChequeEmitido = @Ds_ObservacaoChequeEmitido")
        sql.AppendLine("      ,Ds_PerfilSped = @Ds_PerfilSped")
        sql.AppendLine("      ,Ds_ReceitaPadraoCofinsM605 = @Ds_ReceitaPadraoCofinsM605")
        sql.AppendLine("      ,Ds_ReceitaPadraoPisM205 = @Ds_ReceitaPadraoPisM205")
        sql.AppendLine("      ,Ds_TextoFinalCF = @Ds_TextoFinalCF")
        sql.AppendLine("      ,Ds_TituloColunaResumoRecebimentosCaixa = @Ds_TituloColunaResumoRecebimentosCaixa")
        ' The date columns are written straight from the parameters. This statement does not keep
        ' the last closing or daily routine dates in any order relative to each other.
        sql.AppendLine("      ,Dt_InicialContEstoque = @Dt_InicialContEstoque")
        sql.AppendLine("      ,Dt_InicioControleAtivoPassivoEmContaGerencial = @Dt_InicioControleAtivoPassivoEmContaGerencial")
        sql.AppendLine("      ,Dt_UltimaRotinaDiaria = @Dt_UltimaRotinaDiaria")
        sql.AppendLine("      ,Dt_UltimoFechamento = @Dt_UltimoFechamento")
        sql.AppendLine("      ,Dt_UltimoFechamentoFiscal = @Dt_UltimoFechamentoFiscal")
        sql.AppendLine("      ,Dt_UltimoVerificacaoAbastecimentoRemanescente = @Dt_UltimoVerificacaoAbastecimentoRemanescente")
        sql.AppendLine("      ,Fl_BloqAutCredito = @Fl_BloqAutCredito")
        sql.AppendLine("      ,Fl_CanCredito = @Fl_CanCredito")
        sql.AppendLine("      ,Fl_CarCob1 = @Fl_CarCob1")
        sql.AppendLine("      ,Fl_CarCob2 = @Fl_CarCob2")
        sql.AppendLine("      ,Fl_CarCob3 = @Fl_CarCob3")
        sql.AppendLine("      ,Fl_EmitirNfServicosDeCupom = @Fl_EmitirNfServicosDeCupom")
        sql.AppendLine("      ,Fl_ImpNfFechamento = @Fl_ImpNfFechamento")
        sql.AppendLine("      ,Fl_ProAdmCobranca = @Fl_ProAdmCobranca")
        sql.AppendLine("      ,Fl_SempreConsultarCheque = @Fl_SempreConsultarCheque")
        sql.AppendLine("      ,Ic_AceitarChClienteCreditoADefinir = @Ic_AceitarChClienteCreditoADefinir")
        sql.AppendLine("      ,Ic_AceitarChClienteNaoAutorizado = @Ic_AceitarChClienteNaoAutorizado")
        sql.AppendLine("      ,Ic_AceitarChPreClienteNaoCadastrado = @Ic_AceitarChPreClienteNaoCadastrado")
        sql.AppendLine("      ,Ic_AceitarClienteSemCpfOuCnpj = @Ic_AceitarClienteSemCpfOuCnpj")
        sql.AppendLine("      ,Ic_AceitarEstoqueNegativoNoFechamentoFiscal = @Ic_AceitarEstoqueNegativoNoFechamentoFiscal")
        sql.AppendLine("      ,Ic_AutoConciliarLancamentoCaixaGeralNaInclusao = @Ic_AutoConciliarLancamentoCaixaGeralNaInclusao")
        sql.AppendLine("      ,Ic_AvisarQuandoBaixarAbastAntesAberCaixa = @Ic_AvisarQuandoBaixarAbastAntesAberCaixa")
        sql.AppendLine("      ,No_ModoSangriaEmAcertoAbastecimento = @No_ModoSangriaEmAcertoAbastecimento")
        sql.AppendLine("      ,No_ModoEmissaoAutomaticaAbastecimentoPendente = @No_ModoEmissaoAutomaticaAbastecimentoPendente")
        sql.AppendLine("      ,Ic_BaixarAbastecimentosPafEcf = @Ic_BaixarAbastecimentosPafEcf")
        sql.AppendLine("      ,Ic_BloquearVendaQuandoEstoqueForNegativo = @Ic_BloquearVendaQuandoEstoqueForNegativo")
        sql.AppendLine("      ,Ic_BucarClienteQuandoInformarPlaca = @Ic_BucarClienteQuandoInformarPlaca")
        sql.AppendLine("      ,Ic_ConcederBrindeSomente1VezParaVeiculoNoDia = @Ic_ConcederBrindeSomente1VezParaVeiculoNoDia")
        sql.AppendLine("      ,Ic_ConfirmarAntesEmitirSegundaViaCupom = @Ic_ConfirmarAntesEmitirSegundaViaCupom")
        sql.AppendLine("      ,Ic_ConfirmarDiferencaGtEcfEmCupons = @Ic_ConfirmarDiferencaGtEcfEmCupons")
        sql.AppendLine("      ,Ic_ControlarAtivoPassivoEmContaGerencial = @Ic_ControlarAtivoPassivoEmContaGerencial")
        sql.AppendLine("      ,Ic_DetalharRecebimentosFechamentoCaixa = @Ic_DetalharRecebimentosFechamentoCaixa")
        sql.AppendLine("      ,Ic_EmitirNotaFiscalComValorLiquido = @Ic_EmitirNotaFiscalComValorLiquido")
        sql.AppendLine("      ,Ic_EmpresaPagaComissao = @Ic_EmpresaPagaComissao")
        sql.AppendLine("      ,Ic_ExigidoPAFECF = @Ic_ExigidoPAFECF")
        sql.AppendLine("      ,No_RegraEmissaoVendaCaixa = @No_RegraEmissaoVendaCaixa")
        sql.AppendLine("      ,Ic_ExigirDigitacaoContasAPagarNotaEntrada = @Ic_ExigirDigitacaoContasAPagarNotaEntrada")
        sql.AppendLine("      ,Ic_ExigirDigitacaoContrapartidaDespesa = @Ic_ExigirDigitacaoContrapartidaDespesa")
        sql.AppendLine("      ,Ic_ExigirHodometroNaVenda = @Ic_ExigirHodometroNaVenda")
        sql.AppendLine("      ,Ic_ExigirInclusaoDeDespesaCompraConsumo = @Ic_ExigirInclusaoDeDespesaCompraConsumo")
        sql.AppendLine("      ,Ic_ExportaNotaConsumoPisCofins = @Ic_ExportaNotaConsumoPisCofins")
        sql.AppendLine("      ,Ic_ExportarItemNfeModelo55DeFaturamentoParaSped = @Ic_ExportarItemNfeModelo55DeFaturamentoParaSped")
        sql.AppendLine("      ,Ic_FazerSangriaDeDinheiroPorLancamento = @Ic_FazerSangriaDeDinheiroPorLancamento")
        sql.AppendLine("      ,Ic_FecharCaixaAposReducaoZ = @Ic_FecharCaixaAposReducaoZ")
        sql.AppendLine("      ,Ic_ForcarEanProdutoQuandoCadastrado = @Ic_ForcarEanProdutoQuandoCadastrado")
        sql.AppendLine("      ,Ic_ImprimirCFComPrecoLiquido = @Ic_ImprimirCFComPrecoLiquido")
        sql.AppendLine("      ,Ic_IncluirSTNoRegistro54DoSintegra = @Ic_IncluirSTNoRegistro54DoSintegra")
        sql.AppendLine("      ,Ic_LancarInadiplenciaPerdidaNoFechamentoDiario = @Ic_LancarInadiplenciaPerdidaNoFechamentoDiario")
        sql.AppendLine("      ,Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro = @Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro")
        sql.AppendLine("      ,Ic_MostrarOpcaoLiberacaoBicoNoPDV = @Ic_MostrarOpcaoLiberacaoBicoNoPDV")
        sql.AppendLine("      ,Ic_MostrarVencimentoImpressaoCF = @Ic_MostrarVencimentoImpressaoCF")
        sql.AppendLine("      ,Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno = @Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno")
        sql.AppendLine("      ,Ic_PermitidoAjustarRecebimentoPorValor = @Ic_PermitidoAjustarRecebimentoPorValor")
        sql.AppendLine("      ,Ic_PermitirAjusteEstoquePorInventario = @Ic_PermitirAjusteEstoquePorInventario")
        sql.AppendLine("      ,Ic_PermitirDataFuturaCaixaGeral = @Ic_PermitirDataFuturaCaixaGeral")
        sql.AppendLine("      ,Ic_PermitirDescontoCF = @Ic_PermitirDescontoCF")
        sql.AppendLine("      ,Ic_PermitirDescontoItemCF = @Ic_PermitirDescontoItemCF")
        sql.AppendLine("      ,Ic_PermitirGerarSintegraSemFechamentoDiario = @Ic_PermitirGerarSintegraSemFechamentoDiario")
        sql.AppendLine("      ,Ic_PermitirLancamentoContaAPagarSemContrapartida = @Ic_PermitirLancamentoContaAPagarSemContrapartida")
        sql.AppendLine("      ,Ic_PermitirLancamentoManualCaixaGeral = @Ic_PermitirLancamentoManualCaixaGeral")
        sql.AppendLine("      ,Ic_PermitirLancamentoManualContaBanco = @Ic_PermitirLancamentoManualContaBanco")
        sql.AppendLine("      ,Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa = @Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa")
        sql.AppendLine("      ,Ic_PermitirTransferenciaAbastecimento = @Ic_PermitirTransferenciaAbastecimento")
        sql.AppendLine("      ,Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom = @Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom")
        ' Ic_Sincronizado is set from the caller like any other column, so this statement itself
        ' never changes the synchronization flag on its own.
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Ic_UtilizaCartaoIdentificarCliente = @Ic_UtilizaCartaoIdentificarCliente")
        sql.AppendLine("      ,Ic_UtilizaColetaDeSangria = @Ic_UtilizaColetaDeSangria")
        sql.AppendLine("      ,Ic_UtilizaTransferenciaEmbalagem = @Ic_UtilizaTransferenciaEmbalagem")
        sql.AppendLine("      ,Ic_VerificarCheckSumNoFechamento = @Ic_VerificarCheckSumNoFechamento")
        sql.AppendLine("      ,Ic_PermitirConciliacaoSeDiaFechado = @Ic_PermitirConciliacaoSeDiaFechado")
        sql.AppendLine("      ,Ic_PerguntarEmitirReducaoZNoFechamentoCaixa = @Ic_PerguntarEmitirReducaoZNoFechamentoCaixa")
        sql.AppendLine("      ,Nm_MensagemBoleta = @Nm_MensagemBoleta")
        ' No_ChecksumPAF is stored as given. _selectValidarCheckSumDeRegistroPAFSQL later compares
        ' it with BINARY_CHECKSUM over Cd_PessoaUsuaria and Tx_Iss. A caller that changes Tx_Iss
        ' must therefore bind a matching value here, or the record check stops returning 0.
        sql.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        sql.AppendLine("      ,No_MetodoApropriacaoCreditoPisCofins = @No_MetodoApropriacaoCreditoPisCofins")
        sql.AppendLine("      ,No_ModoControleVendaCartao = @No_ModoControleVendaCartao")
        sql.AppendLine("      ,No_OpcaoGeracaoMFeMFDNaAberturaDoMes = @No_OpcaoGeracaoMFeMFDNaAberturaDoMes")
        sql.AppendLine("      ,No_RegimeEscrituracao = @No_RegimeEscrituracao")
        sql.AppendLine("      ,No_TipoDescontoPadraoCF = @No_TipoDescontoPadraoCF")
        sql.AppendLine("      ,No_TipoImpressaoBoleta = @No_TipoImpressaoBoleta")
        sql.AppendLine("      ,No_TipoRegistroICMS = @No_TipoRegistroICMS")
        sql.AppendLine("      ,No_TipoRelatorioAnaliticoDoCaixa = @No_TipoRelatorioAnaliticoDoCaixa")
        sql.AppendLine("      ,No_TipoSpedPisCofins = @No_TipoSpedPisCofins")
        sql.AppendLine("      ,No_TipoTelaInicialDeVendas = @No_TipoTelaInicialDeVendas")
        sql.AppendLine("      ,No_TipoTributacaoFederal = @No_TipoTributacaoFederal")
        sql.AppendLine("      ,No_UltimoNsuDeNfe = @No_UltimoNsuDeNfe")
        sql.AppendLine("      ,Qt_BloqAutCredito = @Qt_BloqAutCredito")
        sql.AppendLine("      ,Qt_CanCredito = @Qt_CanCredito")
        sql.AppendLine("      ,Qt_CaracterPesoBalanca = @Qt_CaracterPesoBalanca")
        sql.AppendLine("      ,Qt_CaractersCodigoProdutoBalanca = @Qt_CaractersCodigoProdutoBalanca")
        sql.AppendLine("      ,Qt_CaracterValorTotalBalanca = @Qt_CaracterValorTotalBalanca")
        sql.AppendLine("      ,Qt_CarCob1 = @Qt_CarCob1")
        sql.AppendLine("      ,Qt_CarCob2 = @Qt_CarCob2")
        sql.AppendLine("      ,Qt_CarCob3 = @Qt_CarCob3")
        sql.AppendLine("      ,Qt_DiasAtrasoPermitirLibCredito = @Qt_DiasAtrasoPermitirLibCredito")
        sql.AppendLine("      ,Qt_DiasCompensacaoChequeLimiteCredito = @Qt_DiasCompensacaoChequeLimiteCredito")
        sql.AppendLine("      ,Qt_DiasConCobIns = @Qt_DiasConCobIns")
        sql.AppendLine("      ,Qt_DiasPermitidoAbrirCaixaAntigo = @Qt_DiasPermitidoAbrirCaixaAntigo")
        sql.AppendLine("      ,Qt_DiasPermitirMovimentoAposUltimoFechamento = @Qt_DiasPermitirMovimentoAposUltimoFechamento")
        sql.AppendLine("      ,Qt_DiasSemCobrarJuros = @Qt_DiasSemCobrarJuros")
        sql.AppendLine("      ,Qt_MaximaMostrarAbastecimentosPendentes = @Qt_MaximaMostrarAbastecimentosPendentes")
        sql.AppendLine("      ,Qt_MaximaTransfEmbalagem = @Qt_MaximaTransfEmbalagem")
        sql.AppendLine("      ,Qt_MaximoAbastecimentoPorCupom = @Qt_MaximoAbastecimentoPorCupom")
        sql.AppendLine("      ,Qt_ProAdmCobranca = @Qt_ProAdmCobranca")
        sql.AppendLine("      ,Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica = @Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica")
        sql.AppendLine("      ,Tx_Cofins = @Tx_Cofins")
        sql.AppendLine("      ,Tx_ComissaoPadrao = @Tx_ComissaoPadrao")
        ' Tx_Iss is one of the inputs to the record checksum that is compared against
        ' No_ChecksumPAF, so changing it affects the PAF record validation.
        sql.AppendLine("      ,Tx_Iss = @Tx_Iss")
        sql.AppendLine("      ,Tx_MargemTransferenciaEmbalagemMaxima = @Tx_MargemTransferenciaEmbalagemMaxima")
        sql.AppendLine("      ,Tx_MargemTransferenciaEmbalagemMinima = @Tx_MargemTransferenciaEmbalagemMinima")
        sql.AppendLine("      ,Tx_MaxPerdaSobra = @Tx_MaxPerdaSobra")
        sql.AppendLine("      ,Tx_Mora = @Tx_Mora")
        sql.AppendLine("      ,Tx_Pis = @Tx_Pis")
        sql.AppendLine("      ,Vl_ChequeMaior = @Vl_ChequeMaior")
        sql.AppendLine("      ,Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = @Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta")
        sql.AppendLine("      ,Vl_DespesaBoleta = @Vl_DespesaBoleta")
        sql.AppendLine("      ,Vl_PadraoLimiteCreditoCliente = @Vl_PadraoLimiteCreditoCliente")
        sql.AppendLine("      ,No_ModoMostrarPendenciaNoAcertoAbastecimento = @No_ModoMostrarPendenciaNoAcertoAbastecimento")
        sql.AppendLine("      ,Ic_UtilizaFluxoDeCaixa =@Ic_UtilizaFluxoDeCaixa")
        sql.AppendLine("      ,Ic_ValidarFechamentoCartaoComCaixasNoFechamento = @Ic_ValidarFechamentoCartaoComCaixasNoFechamento")
        sql.AppendLine("      ,Ds_RNTRC =@Ds_RNTRC")
        sql.AppendLine("      ,Ic_PermitirAlterarNotaFaturamento =@Ic_PermitirAlterarNotaFaturamento")
        sql.AppendLine("      ,Ic_PermitirSomenteCaixaSequencial1 =@Ic_PermitirSomenteCaixaSequencial1")
        sql.AppendLine("      ,Ic_ExportarNotaDeEntradaSemCredito =@Ic_ExportarNotaDeEntradaSemCredito")
        sql.AppendLine("      ,Ic_PermitirCupomAcertadoParaClienteBloqueado =@Ic_PermitirCupomAcertadoParaClienteBloqueado")
        sql.AppendLine("      ,Cd_TipoApuracaoPisCofins =@Cd_TipoApuracaoPisCofins")
        sql.AppendLine("      ,Ds_SerieCertificadoNfe =@Ds_SerieCertificadoNfe")
        sql.AppendLine("      ,Fl_ControlarLimiteCreditoVendaCheque =@Fl_ControlarLimiteCreditoVendaCheque")
        sql.AppendLine("      ,No_ModoAjusteKardexComLmc =@No_ModoAjusteKardexComLmc")
        sql.AppendLine("      ,Ic_PermitirIncluirChequeTrocoNoTroco =@Ic_PermitirIncluirChequeTrocoNoTroco")
        sql.AppendLine("      ,Ic_ExigirDataAbastecimentoIgualDataDoCaixa =@Ic_ExigirDataAbastecimentoIgualDataDoCaixa")
        sql.AppendLine("      ,Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral =@Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral")
        sql.AppendLine("      ,Qt_AbastecimentoPorCupomEmEmissaoAutomatica =@Qt_AbastecimentoPorCupomEmEmissaoAutomatica")
        sql.AppendLine("      ,No_ModoCalcularAcumuloVeiculo =@No_ModoCalcularAcumuloVeiculo")
        ' Only rows of the bound user company change. When no row matches, the statement affects
        ' zero rows and raises no error.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString()

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        ' Deletes the EmpresaUsuaria rows of one user company. CheckSumTabela is not refreshed
        ' here, so the table validation query reports a nonzero difference until one of the
        ' checksum update methods runs.
        Dim sql As New StringBuilder()

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   EmpresaUsuaria")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString()

    End Function

    Friend Shared Function SelectVerificarSeExigidoPAFECFSQL() As String

        Dim sql As New StringBuilder()

        ' Count(*) without GROUP BY always returns exactly one row. A result of 0 means the
        ' company is not flagged or does not exist, and a positive value means Ic_ExigidoPAFECF is
        ' 1 for it.
        sql.AppendLine("Select Count(*)")
        sql.AppendLine("From EmpresaUsuaria")
        sql.AppendLine("Where  EmpresaUsuaria.Ic_ExigidoPAFECF =1")
        sql.AppendLine("       And EmpresaUsuaria.Cd_PessoaUsuaria =@Cd_PessoaUsuaria")

        Return sql.ToString()

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' Both UPDATE statements are sent as one batch, separated only by line breaks. A single
        ' execution therefore refreshes the stored counts for both Pessoa and EmpresaUsuaria.
        Dim sql As New StringBuilder()

        sql.AppendLine("UPDATE CheckSumTabela")
        ' Stores the number of non-null Cd_Pessoa values. For example, with 120 Pessoa rows the
        ' value 120 is stored, and SelectValidarCheckSumDeTabelaPessoaPAFSQL later subtracts it
        ' from the live count.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Pessoa),0) FROM Pessoa)")
        ' If CheckSumTabela has no row named 'Pessoa', nothing is updated. The validation query
        ' then compares against 0 through IsNull, so it returns the full row count.
        sql.AppendLine("WHERE  Nm_Tabela = 'Pessoa'")

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_PessoaUsuaria),0) FROM EmpresaUsuaria)")
        sql.AppendLine("WHERE  Nm_Tabela = 'EmpresaUsuaria'")

        Return sql.ToString()

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        ' Holds the same two statements as _selectUpDateCheckSumDeRegistroPAFSQL in reverse order.
        ' Each subquery reads a different table from the one being updated, so the stored values
        ' come out the same whichever method the caller uses.
        Dim sql As New StringBuilder()

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_PessoaUsuaria),0) FROM EmpresaUsuaria)")
        sql.AppendLine("WHERE  Nm_Tabela = 'EmpresaUsuaria'")

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Pessoa),0) FROM Pessoa)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Pessoa'")

        Return sql.ToString()

    End Function


    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder()

        ' Count without GROUP BY yields one row even when EmpresaUsuaria is empty. For example, 5
        ' companies with a stored 5 give 0. After one insert without a refresh the result is 6 - 5
        ' = 1. With no 'EmpresaUsuaria' row in CheckSumTabela it is 5 - 0 = 5.
        sql.AppendLine("SELECT ABS(IsNull(Count(Cd_PessoaUsuaria),0)) - ABS(IsNull((Select CheckSumTabela.No_CheckSum")
        sql.AppendLine("                                                            FROM   CheckSumTabela")
        ' The subquery must match at most one CheckSumTabela row for this name. If it matches
        ' more, SQL Server raises an error instead of returning a difference.
        sql.AppendLine("WHERE  CheckSumTabela.Nm_Tabela = 'EmpresaUsuaria'),0)) As Qt_DiferencaCheckSum")
        sql.AppendLine("From EmpresaUsuaria")

        Return sql.ToString()

    End Function

    Friend Shared Function SelectValidarCheckSumDeTabelaPessoaPAFSQL() As String

        Dim sql As New StringBuilder()

        ' Same comparison for Pessoa: the live count of non-null Cd_Pessoa minus the stored count,
        ' where 0 means they agree. For example, 120 live rows against a stored 118 return 2.
        sql.AppendLine("SELECT ABS(IsNull(Count(Cd_Pessoa),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("From CheckSumTabela")
        sql.AppendLine("                                                     WHERE  CheckSumTabela.Nm_Tabela = 'Pessoa'),0)) As Qt_DiferencaCheckSum")
        sql.AppendLine("From Pessoa")

        Return sql.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder()

        ' Compares the stored No_ChecksumPAF with BINARY_CHECKSUM over a fixed literal, the
        ' company code and Tx_Iss. A null stored value counts as 0. Because ABS is applied to both
        ' sides, a stored value equal to the negated checksum also yields 0.
        sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria, Tx_Iss)) As Qt_DiferencaCheckSum")
        sql.AppendLine("From EmpresaUsuaria")
        ' No row comes back when no company matches. This differs from the count-based checks, so
        ' a caller reading the first row must handle an empty result.
        sql.AppendLine("WHERE  Cd_PessoaUsuaria =@Cd_PessoaUsuaria")

        Return sql.ToString()

    End Function

    Friend Shared Function SelectValidarCheckSumDeRegistroPessoaPAFSQL() As String

        Dim sql As New StringBuilder()


        ' Record check for the person behind the user company. It recomputes BINARY_CHECKSUM over
        ' the literal, the tax and registration codes and the name, then subtracts it from the
        ' stored No_ChecksumPAF. Editing any of these columns without rewriting No_ChecksumPAF
        ' usually makes the result nonzero.
        sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF, 0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_CgcCpf, Cd_IEstRg, Cd_IMunicipal, Nm_Pessoa)) As Qt_DiferencaCheckSum")
        sql.AppendLine("From Pessoa")
        ' The parameter keeps the name @Cd_PessoaUsuaria but is compared with Pessoa.Cd_Pessoa.
        ' The caller binds the user company's code under that name, and a code with no Pessoa row
        ' returns no row.
        sql.AppendLine("WHERE  Cd_Pessoa = @Cd_PessoaUsuaria")

        Return sql.ToString()

    End Function
    ''' <summary>
    ''' Verifica se tem controle de responsabilidade por Troca de turno.
    ''' </summary>
    Friend Shared Function _existeControleResponsabilidadePorTrocaTurnoSQL(ByVal CdPessoaUsuaria As Int32) As String

        ' The Int32 argument is not written into the text. The caller binds it as
        ' @CdPessoaUsuaria, spelled without the underscore that the other queries here use.
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT   Count(*) As Qt_Bicos")
        sql.AppendLine("FROM     Bico")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' AppendLine ends the text line before Append adds the 1, so the literal lands on its own
        ' line. SQL still reads it as the same comparison. Only nozzles whose
        ' No_TipoControleResponsabilidade equals 1 are counted, and a Qt_Bicos above 0 means at
        ' least one exists for the company.
        sql.AppendLine("         And No_TipoControleResponsabilidade = ").Append(1)

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Verifica se tem controle de responsabilidade por Desbloqueio de Bico.
    ''' </summary>
    Friend Shared Function _existeControleResponsabilidadePorDesbloqueioDeBicoSQL(ByVal CdPessoaUsuaria As Int32) As String

        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT   Count(*) As Qt_Bicos")
        sql.AppendLine("FROM     Bico")
        sql.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Differs from the previous method only in the literal 2. Both return a single Qt_Bicos
        ' row, with 0 when the company has no nozzle of that type.
        sql.AppendLine("         And No_TipoControleResponsabilidade = ").Append(2)

        Return sql.ToString()

    End Function

    Friend Shared Function _obterMonitoramentoSQL(ByVal IdCliente As Int32) As String

        ' The IdCliente argument is not put into the text. The caller binds it as @IdCliente.
        Dim sql As New StringBuilder()

        ' Ic_UtilizaSincronizacao is 0 when no synchronization date was ever recorded and 1
        ' otherwise. Callers can therefore test it before trusting the minutes column.
        sql.AppendLine("SELECT Case When DtUltimaSincronizacao Is NULL Then 0")
        sql.AppendLine("            Else 1")
        sql.AppendLine("            End As Ic_UtilizaSincronizacao, ")
        ' DATEDIFF counts minute boundaries crossed, not full elapsed minutes. A last sync at
        ' 09:58:59 checked at 10:00:01 gives 2, even though about one minute has passed. When
        ' DtUltimaSincronizacao is null, the result is null. getdate() uses the database server's
        ' clock, not the client's.
        sql.AppendLine("       DATEDIFF(Minute, DtUltimaSincronizacao, getdate()) As Qt_MinutosUltimaSincronizacao")
        sql.AppendLine("From Monitoramento")
        ' The inner join returns no row when the Cliente does not exist or has no Monitoramento
        ' row. Several Monitoramento rows for one client would each produce a row.
        sql.AppendLine("       INNER JOIN Cliente ON Cliente.IdCliente = Monitoramento.IdCliente")
        sql.AppendLine("WHERE   Cliente.IdCliente = @IdCliente")

        Return sql.ToString()

    End Function

#End Region

End Class
