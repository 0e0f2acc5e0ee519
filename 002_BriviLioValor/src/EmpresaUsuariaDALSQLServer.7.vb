' Builds the SQL Server commands that write a company-user settings row: a wide update, a delete,
' and two commands around a PAF checksum. Each function takes its SQL text from the matching
' EmpresaUsuariaDALSQL method and binds it to the given connection. None of these functions opens
' the connection, sets parameter values or executes anything; each returns a prepared command to
' the calling code. Parameters are declared with a source column of the same name, so their values
' can be copied from a DataRow when a data adapter uses the command, or set by the caller before
' execution. Option Strict Off lets the DbConnection argument be passed to the SqlCommand
' constructor, which narrows it to SqlConnection at run time.
Option Strict Off

Partial Public Class EmpresaUsuariaDALSqlServer
    Implements IEmpresaUsuariaDAL


#Region " Metodos Privados "

#Region " ADO.NET "

    ''' <summary>
    ''' Returns an update command with one parameter for each settings column. The placeholder names
    ''' here must match those in the text from _consultarSQLUpdate. SqlClient binds parameters by
    ''' name, so their order in the collection does not matter. A placeholder in the SQL with no
    ''' matching parameter makes execution fail with SQL Server's undeclared-variable error. Adding
    ''' a column therefore means changing both the SQL text and this list.
    ''' </summary>
    Private Function _consultarComandoAtualizar(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String

        SQL = EmpresaUsuariaDALSQL._consultarSQLUpdate()
        ' conexao must actually be a SqlConnection, because the constructor takes SqlConnection
        ' and the implicit conversion allowed by Option Strict Off throws InvalidCastException at
        ' run time for any other provider's connection. The ByRef argument is only read here,
        ' never reassigned.
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, conexao)

        ' Each Add call uses the overload name, type, size, source column. The size only limits
        ' variable-length types: for VarChar it caps the characters sent, while for Int, Bit,
        ' BigInt, Decimal and the date types the number is ignored. The source column is the
        ' parameter name without the at sign, and a data adapter uses it to copy the matching
        ' DataRow value into the parameter.
        comando.Parameters.Add("@Cd_AtividadeEconomica", SqlDbType.VarChar, 15, "Cd_AtividadeEconomica")
        comando.Parameters.Add("@Cd_BancoEmissaoBoleta", SqlDbType.Int, 10, "Cd_BancoEmissaoBoleta")
        comando.Parameters.Add("@Cd_ContaContAcreFatura", SqlDbType.Int, 10, "Cd_ContaContAcreFatura")
        comando.Parameters.Add("@Cd_ContaContDesFatura", SqlDbType.Int, 10, "Cd_ContaContDesFatura")
        comando.Parameters.Add("@Cd_ContaContJurosRecebidos", SqlDbType.Int, 10, "Cd_ContaContJurosRecebidos")
        ' Unlike the other Cd_ codes, this one is text of up to 20 characters, so it is sent as a
        ' string rather than an integer.
        comando.Parameters.Add("@Cd_ContaGerencialEstoque", SqlDbType.VarChar, 20, "Cd_ContaGerencialEstoque")
        comando.Parameters.Add("@Cd_ContaGerencialInadiplencia", SqlDbType.Int, 10, "Cd_ContaGerencialInadiplencia")
        comando.Parameters.Add("@Cd_ContaGerencialTaxaVendaComCartao", SqlDbType.Int, 10, "Cd_ContaGerencialTaxaVendaComCartao")
        comando.Parameters.Add("@Cd_ContaPerdaEvaporacao", SqlDbType.Int, 10, "Cd_ContaPerdaEvaporacao")
        comando.Parameters.Add("@Cd_Crc", SqlDbType.VarChar, 15, "Cd_Crc")
        comando.Parameters.Add("@Cd_FornecedorContador", SqlDbType.Int, 10, "Cd_FornecedorContador")
        comando.Parameters.Add("@Cd_FornecedorEscritorioContabilidade", SqlDbType.Int, 10, "Cd_FornecedorEscritorioContabilidade")
        comando.Parameters.Add("@Cd_GrupoClientePadrao", SqlDbType.Int, 10, "Cd_GrupoClientePadrao")
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")
        comando.Parameters.Add("@No_OpcaoTributacaoReceitaFederal", SqlDbType.Int, 10, "No_OpcaoTributacaoReceitaFederal")
        comando.Parameters.Add("@Cd_TipoContaAReceberFaturamentoCartaFrete", SqlDbType.Int, 10, "Cd_TipoContaAReceberFaturamentoCartaFrete")
        comando.Parameters.Add("@Cd_TipoContaAReceberFaturamentoVale", SqlDbType.Int, 10, "Cd_TipoContaAReceberFaturamentoVale")
        comando.Parameters.Add("@Cd_TipoContaAReceberFaturamentoVendaCartao", SqlDbType.Int, 10, "Cd_TipoContaAReceberFaturamentoVendaCartao")
        comando.Parameters.Add("@Cd_TipoLanCCBancariaDeposito", SqlDbType.Int, 10, "Cd_TipoLanCCBancariaDeposito")
        comando.Parameters.Add("@Cd_TipoNfFaturamento", SqlDbType.Int, 10, "Cd_TipoNfFaturamento")
        comando.Parameters.Add("@Cd_TipoRecebimentoChequeTroco", SqlDbType.Int, 10, "Cd_TipoRecebimentoChequeTroco")
        ' Ds_MensagemFatura, Ds_MensagemPDV and Ds_TextoFinalCF allow 200 characters,
        ' Ds_ObservacaoChequeEmitido allows 50 and Ds_TituloColunaResumoRecebimentosCaixa allows
        ' 100. Longer strings are cut to that length when sent.
        comando.Parameters.Add("@Ds_MensagemFatura", SqlDbType.VarChar, 200, "Ds_MensagemFatura")
        comando.Parameters.Add("@Ds_MensagemPDV", SqlDbType.VarChar, 200, "Ds_MensagemPDV")
        comando.Parameters.Add("@Ds_ObservacaoChequeEmitido", SqlDbType.VarChar, 50, "Ds_ObservacaoChequeEmitido")
        ' This is a single-character field, so a value "AB" would be sent as "A".
        ' Ds_ReceitaPadraoCofinsM605 and Ds_ReceitaPadraoPisM205 likewise stop at 6 characters.
        comando.Parameters.Add("@Ds_PerfilSped", SqlDbType.VarChar, 1, "Ds_PerfilSped")
        comando.Parameters.Add("@Ds_ReceitaPadraoCofinsM605", SqlDbType.VarChar, 6, "Ds_ReceitaPadraoCofinsM605")
        comando.Parameters.Add("@Ds_ReceitaPadraoPisM205", SqlDbType.VarChar, 6, "Ds_ReceitaPadraoPisM205")
        comando.Parameters.Add("@Ds_TextoFinalCF", SqlDbType.VarChar, 200, "Ds_TextoFinalCF")
        comando.Parameters.Add("@Ds_TituloColunaResumoRecebimentosCaixa", SqlDbType.VarChar, 100, "Ds_TituloColunaResumoRecebimentosCaixa")
        ' The DateTime parameters keep the time of day. The two declared as Date,
        ' Dt_InicioControleAtivoPassivoEmContaGerencial and
        ' Dt_UltimoVerificacaoAbastecimentoRemanescente, send only the calendar date. A value of
        ' 14:30 on a given day therefore reaches the server with no time part.
        comando.Parameters.Add("@Dt_InicialContEstoque", SqlDbType.DateTime, 10, "Dt_InicialContEstoque")
        comando.Parameters.Add("@Dt_InicioControleAtivoPassivoEmContaGerencial", SqlDbType.Date, 10, "Dt_InicioControleAtivoPassivoEmContaGerencial")
        comando.Parameters.Add("@Dt_UltimaRotinaDiaria", SqlDbType.DateTime, 10, "Dt_UltimaRotinaDiaria")
        comando.Parameters.Add("@Dt_UltimoFechamento", SqlDbType.DateTime, 10, "Dt_UltimoFechamento")
        comando.Parameters.Add("@Dt_UltimoFechamentoFiscal", SqlDbType.DateTime, 10, "Dt_UltimoFechamentoFiscal")
        comando.Parameters.Add("@Dt_UltimoVerificacaoAbastecimentoRemanescente", SqlDbType.Date, 10, "Dt_UltimoVerificacaoAbastecimentoRemanescente")
        ' The declared SqlDbType, not the name prefix, decides how each flag is sent. Most Fl_
        ' entries go as Int, which carries any integer. Fl_EmitirNfServicosDeCupom,
        ' Fl_ImpNfFechamento and Fl_ControlarLimiteCreditoVendaCheque go as Bit, which carries
        ' only 0, 1 or null. Among the Ic_ entries, Ic_ConcederBrindeSomente1VezParaVeiculoNoDia
        ' is declared Int.
        comando.Parameters.Add("@Fl_BloqAutCredito", SqlDbType.Int, 10, "Fl_BloqAutCredito")
        comando.Parameters.Add("@Fl_CanCredito", SqlDbType.Int, 10, "Fl_CanCredito")
        comando.Parameters.Add("@Fl_CarCob1", SqlDbType.Int, 10, "Fl_CarCob1")
        comando.Parameters.Add("@Fl_CarCob2", SqlDbType.Int, 10, "Fl_CarCob2")
        comando.Parameters.Add("@Fl_CarCob3", SqlDbType.Int, 10, "Fl_CarCob3")
        comando.Parameters.Add("@Fl_EmitirNfServicosDeCupom", SqlDbType.Bit, 6, "Fl_EmitirNfServicosDeCupom")
        comando.Parameters.Add("@Fl_ImpNfFechamento", SqlDbType.Bit, 6, "Fl_ImpNfFechamento")
        comando.Parameters.Add("@Fl_ProAdmCobranca", SqlDbType.Int, 10, "Fl_ProAdmCobranca")
        comando.Parameters.Add("@Fl_SempreConsultarCheque", SqlDbType.Int, 10, "Fl_SempreConsultarCheque")
        comando.Parameters.Add("@Ic_AceitarChClienteCreditoADefinir", SqlDbType.Bit, 6, "Ic_AceitarChClienteCreditoADefinir")
        comando.Parameters.Add("@Ic_AceitarChClienteNaoAutorizado", SqlDbType.Bit, 6, "Ic_AceitarChClienteNaoAutorizado")
        comando.Parameters.Add("@Ic_AceitarChPreClienteNaoCadastrado", SqlDbType.Bit, 6, "Ic_AceitarChPreClienteNaoCadastrado")
        comando.Parameters.Add("@Ic_AceitarClienteSemCpfOuCnpj", SqlDbType.Bit, 6, "Ic_AceitarClienteSemCpfOuCnpj")
        comando.Parameters.Add("@Ic_AceitarEstoqueNegativoNoFechamentoFiscal", SqlDbType.Bit, 6, "Ic_AceitarEstoqueNegativoNoFechamentoFiscal")
        comando.Parameters.Add("@Ic_AutoConciliarLancamentoCaixaGeralNaInclusao", SqlDbType.Bit, 6, "Ic_AutoConciliarLancamentoCaixaGeralNaInclusao")
        comando.Parameters.Add("@Ic_AvisarQuandoBaixarAbastAntesAberCaixa", SqlDbType.Bit, 6, "Ic_AvisarQuandoBaixarAbastAntesAberCaixa")
        comando.Parameters.Add("@No_ModoSangriaEmAcertoAbastecimento", SqlDbType.Int, 10, "No_ModoSangriaEmAcertoAbastecimento")
        comando.Parameters.Add("@No_ModoEmissaoAutomaticaAbastecimentoPendente", SqlDbType.Int, 10, "No_ModoEmissaoAutomaticaAbastecimentoPendente")
        comando.Parameters.Add("@Ic_BaixarAbastecimentosPafEcf", SqlDbType.Bit, 6, "Ic_BaixarAbastecimentosPafEcf")
        comando.Parameters.Add("@Ic_BloquearVendaQuandoEstoqueForNegativo", SqlDbType.Bit, 6, "Ic_BloquearVendaQuandoEstoqueForNegativo")
        comando.Parameters.Add("@Ic_BucarClienteQuandoInformarPlaca", SqlDbType.Bit, 6, "Ic_BucarClienteQuandoInformarPlaca")
        comando.Parameters.Add("@Ic_ConcederBrindeSomente1VezParaVeiculoNoDia", SqlDbType.Int, 10, "Ic_ConcederBrindeSomente1VezParaVeiculoNoDia")
        comando.Parameters.Add("@Ic_ConfirmarAntesEmitirSegundaViaCupom", SqlDbType.Bit, 6, "Ic_ConfirmarAntesEmitirSegundaViaCupom")
        comando.Parameters.Add("@Ic_ConfirmarDiferencaGtEcfEmCupons", SqlDbType.Bit, 6, "Ic_ConfirmarDiferencaGtEcfEmCupons")
        comando.Parameters.Add("@Ic_ControlarAtivoPassivoEmContaGerencial", SqlDbType.Bit, 6, "Ic_ControlarAtivoPassivoEmContaGerencial")
        comando.Parameters.Add("@Ic_DetalharRecebimentosFechamentoCaixa", SqlDbType.Bit, 6, "Ic_DetalharRecebimentosFechamentoCaixa")
        comando.Parameters.Add("@Ic_EmitirNotaFiscalComValorLiquido", SqlDbType.Bit, 6, "Ic_EmitirNotaFiscalComValorLiquido")
        comando.Parameters.Add("@Ic_EmpresaPagaComissao", SqlDbType.Bit, 6, "Ic_EmpresaPagaComissao")
        comando.Parameters.Add("@Ic_ExigidoPAFECF", SqlDbType.Bit, 6, "Ic_ExigidoPAFECF")
        comando.Parameters.Add("@No_RegraEmissaoVendaCaixa", SqlDbType.Int, 10, "No_RegraEmissaoVendaCaixa")
        comando.Parameters.Add("@Ic_ExigirDigitacaoContasAPagarNotaEntrada", SqlDbType.Bit, 6, "Ic_ExigirDigitacaoContasAPagarNotaEntrada")
        comando.Parameters.Add("@Ic_ExigirDigitacaoContrapartidaDespesa", SqlDbType.Bit, 6, "Ic_ExigirDigitacaoContrapartidaDespesa")
        comando.Parameters.Add("@Ic_ExigirHodometroNaVenda", SqlDbType.Bit, 6, "Ic_ExigirHodometroNaVenda")
        comando.Parameters.Add("@Ic_ExigirInclusaoDeDespesaCompraConsumo", SqlDbType.Bit, 6, "Ic_ExigirInclusaoDeDespesaCompraConsumo")
        comando.Parameters.Add("@Ic_ExportaNotaConsumoPisCofins", SqlDbType.Bit, 6, "Ic_ExportaNotaConsumoPisCofins")
        comando.Parameters.Add("@Ic_ExportarItemNfeModelo55DeFaturamentoParaSped", SqlDbType.Bit, 6, "Ic_ExportarItemNfeModelo55DeFaturamentoParaSped")
        comando.Parameters.Add("@Ic_FazerSangriaDeDinheiroPorLancamento", SqlDbType.Bit, 6, "Ic_FazerSangriaDeDinheiroPorLancamento")
        comando.Parameters.Add("@Ic_FecharCaixaAposReducaoZ", SqlDbType.Bit, 6, "Ic_FecharCaixaAposReducaoZ")
        comando.Parameters.Add("@Ic_ForcarEanProdutoQuandoCadastrado", SqlDbType.Bit, 6, "Ic_ForcarEanProdutoQuandoCadastrado")
        comando.Parameters.Add("@Ic_ImprimirCFComPrecoLiquido", SqlDbType.Bit, 6, "Ic_ImprimirCFComPrecoLiquido")
        comando.Parameters.Add("@Ic_IncluirSTNoRegistro54DoSintegra", SqlDbType.Bit, 6, "Ic_IncluirSTNoRegistro54DoSintegra")
        comando.Parameters.Add("@Ic_LancarInadiplenciaPerdidaNoFechamentoDiario", SqlDbType.Bit, 6, "Ic_LancarInadiplenciaPerdidaNoFechamentoDiario")
        comando.Parameters.Add("@Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro", SqlDbType.Bit, 6, "Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro")
        comando.Parameters.Add("@Ic_MostrarOpcaoLiberacaoBicoNoPDV", SqlDbType.Bit, 6, "Ic_MostrarOpcaoLiberacaoBicoNoPDV")
        comando.Parameters.Add("@Ic_MostrarVencimentoImpressaoCF", SqlDbType.Bit, 6, "Ic_MostrarVencimentoImpressaoCF")
        comando.Parameters.Add("@Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno", SqlDbType.Bit, 6, "Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno")
        comando.Parameters.Add("@Ic_PermitidoAjustarRecebimentoPorValor", SqlDbType.Bit, 6, "Ic_PermitidoAjustarRecebimentoPorValor")
        comando.Parameters.Add("@Ic_PermitirAjusteEstoquePorInventario", SqlDbType.Bit, 6, "Ic_PermitirAjusteEstoquePorInventario")
        comando.Parameters.Add("@Ic_PermitirDataFuturaCaixaGeral", SqlDbType.Bit, 6, "Ic_PermitirDataFuturaCaixaGeral")
        comando.Parameters.Add("@Ic_PermitirDescontoCF", SqlDbType.Bit, 6, "Ic_PermitirDescontoCF")
        comando.Parameters.Add("@Ic_PermitirDescontoItemCF", SqlDbType.Bit, 6, "Ic_PermitirDescontoItemCF")
        comando.Parameters.Add("@Ic_PermitirGerarSintegraSemFechamentoDiario", SqlDbType.Bit, 6, "Ic_PermitirGerarSintegraSemFechamentoDiario")
        comando.Parameters.Add("@Ic_PermitirLancamentoContaAPagarSemContrapartida", SqlDbType.Bit, 6, "Ic_PermitirLancamentoContaAPagarSemContrapartida")
        comando.Parameters.Add("@Ic_PermitirLancamentoManualCaixaGeral", SqlDbType.Bit, 6, "Ic_PermitirLancamentoManualCaixaGeral")
        comando.Parameters.Add("@Ic_PermitirLancamentoManualContaBanco", SqlDbType.Bit, 6, "Ic_PermitirLancamentoManualContaBanco")
        comando.Parameters.Add("@Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa", SqlDbType.Bit, 6, "Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa")
        comando.Parameters.Add("@Ic_PermitirTransferenciaAbastecimento", SqlDbType.Bit, 6, "Ic_PermitirTransferenciaAbastecimento")
        comando.Parameters.Add("@Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom", SqlDbType.Bit, 6, "Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom")
        comando.Parameters.Add("@Ic_PerguntarEmitirReducaoZNoFechamentoCaixa", SqlDbType.Bit, 6, "Ic_PerguntarEmitirReducaoZNoFechamentoCaixa")
        comando.Parameters.Add("@Ic_Sincronizado", SqlDbType.Bit, 6, "Ic_Sincronizado")
        comando.Parameters.Add("@Ic_UtilizaCartaoIdentificarCliente", SqlDbType.Bit, 6, "Ic_UtilizaCartaoIdentificarCliente")
        comando.Parameters.Add("@Ic_UtilizaColetaDeSangria", SqlDbType.Bit, 6, "Ic_UtilizaColetaDeSangria")
        comando.Parameters.Add("@Ic_UtilizaTransferenciaEmbalagem", SqlDbType.Bit, 6, "Ic_UtilizaTransferenciaEmbalagem")
        comando.Parameters.Add("@Ic_VerificarCheckSumNoFechamento", SqlDbType.Bit, 6, "Ic_VerificarCheckSumNoFechamento")
        comando.Parameters.Add("@Ic_PermitirConciliacaoSeDiaFechado", SqlDbType.Bit, 6, "Ic_PermitirConciliacaoSeDiaFechado")
        comando.Parameters.Add("@Nm_MensagemBoleta", SqlDbType.VarChar, 50, "Nm_MensagemBoleta")
        ' The PAF checksum is part of the ordinary update as an Int, so each update writes
        ' whatever checksum value the source row or the caller supplies.
        comando.Parameters.Add("@No_ChecksumPAF", SqlDbType.Int, 10, "No_ChecksumPAF")
        comando.Parameters.Add("@No_MetodoApropriacaoCreditoPisCofins", SqlDbType.Int, 10, "No_MetodoApropriacaoCreditoPisCofins")
        comando.Parameters.Add("@No_ModoControleVendaCartao", SqlDbType.Int, 10, "No_ModoControleVendaCartao")
        comando.Parameters.Add("@No_OpcaoGeracaoMFeMFDNaAberturaDoMes", SqlDbType.Int, 10, "No_OpcaoGeracaoMFeMFDNaAberturaDoMes")
        comando.Parameters.Add("@No_RegimeEscrituracao", SqlDbType.Int, 10, "No_RegimeEscrituracao")
        comando.Parameters.Add("@No_TipoDescontoPadraoCF", SqlDbType.Int, 10, "No_TipoDescontoPadraoCF")
        comando.Parameters.Add("@No_TipoImpressaoBoleta", SqlDbType.Int, 10, "No_TipoImpressaoBoleta")
        comando.Parameters.Add("@No_TipoRegistroICMS", SqlDbType.Int, 10, "No_TipoRegistroICMS")
        comando.Parameters.Add("@No_TipoRelatorioAnaliticoDoCaixa", SqlDbType.Int, 10, "No_TipoRelatorioAnaliticoDoCaixa")
        comando.Parameters.Add("@No_TipoSpedPisCofins", SqlDbType.Int, 10, "No_TipoSpedPisCofins")
        comando.Parameters.Add("@No_TipoTelaInicialDeVendas", SqlDbType.Int, 10, "No_TipoTelaInicialDeVendas")
        comando.Parameters.Add("@No_TipoTributacaoFederal", SqlDbType.Int, 10, "No_TipoTributacaoFederal")
        ' BigInt lets this value go past the Int limit of 2,147,483,647, up to
        ' 9,223,372,036,854,775,807. The size 15 has no effect on this fixed-size type.
        comando.Parameters.Add("@No_UltimoNsuDeNfe", SqlDbType.BigInt, 15, "No_UltimoNsuDeNfe")
        comando.Parameters.Add("@Qt_BloqAutCredito", SqlDbType.Int, 10, "Qt_BloqAutCredito")
        comando.Parameters.Add("@Qt_CanCredito", SqlDbType.Int, 10, "Qt_CanCredito")
        comando.Parameters.Add("@Qt_CaracterPesoBalanca", SqlDbType.Int, 10, "Qt_CaracterPesoBalanca")
        comando.Parameters.Add("@Qt_CaractersCodigoProdutoBalanca", SqlDbType.Int, 10, "Qt_CaractersCodigoProdutoBalanca")
        comando.Parameters.Add("@Qt_CaracterValorTotalBalanca", SqlDbType.Int, 10, "Qt_CaracterValorTotalBalanca")
        comando.Parameters.Add("@Qt_CarCob1", SqlDbType.Int, 10, "Qt_CarCob1")
        comando.Parameters.Add("@Qt_CarCob2", SqlDbType.Int, 10, "Qt_CarCob2")
        comando.Parameters.Add("@Qt_CarCob3", SqlDbType.Int, 10, "Qt_CarCob3")
        comando.Parameters.Add("@Qt_DiasAtrasoPermitirLibCredito", SqlDbType.Int, 10, "Qt_DiasAtrasoPermitirLibCredito")
        comando.Parameters.Add("@Qt_DiasCompensacaoChequeLimiteCredito", SqlDbType.Int, 10, "Qt_DiasCompensacaoChequeLimiteCredito")
        comando.Parameters.Add("@Qt_DiasConCobIns", SqlDbType.Int, 10, "Qt_DiasConCobIns")
        comando.Parameters.Add("@Qt_DiasPermitidoAbrirCaixaAntigo", SqlDbType.Int, 10, "Qt_DiasPermitidoAbrirCaixaAntigo")
        comando.Parameters.Add("@Qt_DiasPermitirMovimentoAposUltimoFechamento", SqlDbType.Int, 10, "Qt_DiasPermitirMovimentoAposUltimoFechamento")
        comando.Parameters.Add("@Qt_DiasSemCobrarJuros", SqlDbType.Int, 10, "Qt_DiasSemCobrarJuros")
        comando.Parameters.Add("@Qt_MaximaMostrarAbastecimentosPendentes", SqlDbType.Int, 10, "Qt_MaximaMostrarAbastecimentosPendentes")
        comando.Parameters.Add("@Qt_MaximaTransfEmbalagem", SqlDbType.Int, 10, "Qt_MaximaTransfEmbalagem")
        comando.Parameters.Add("@Qt_MaximoAbastecimentoPorCupom", SqlDbType.Int, 10, "Qt_MaximoAbastecimentoPorCupom")
        comando.Parameters.Add("@Qt_ProAdmCobranca", SqlDbType.Int, 10, "Qt_ProAdmCobranca")
        comando.Parameters.Add("@Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica", SqlDbType.Int, 10, "Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica")
        ' The Decimal parameters are added without precision or scale, so those are taken from
        ' each value when it is sent. For example, 1.25 goes as a decimal with scale 2, and the
        ' column's own definition decides any rounding when it is stored.
        comando.Parameters.Add("@Tx_Cofins", SqlDbType.Decimal, 15, "Tx_Cofins")
        comando.Parameters.Add("@Tx_ComissaoPadrao", SqlDbType.Decimal, 15, "Tx_ComissaoPadrao")
        comando.Parameters.Add("@Tx_Iss", SqlDbType.Decimal, 15, "Tx_Iss")
        comando.Parameters.Add("@Tx_MargemTransferenciaEmbalagemMaxima", SqlDbType.Decimal, 15, "Tx_MargemTransferenciaEmbalagemMaxima")
        comando.Parameters.Add("@Tx_MargemTransferenciaEmbalagemMinima", SqlDbType.Decimal, 15, "Tx_MargemTransferenciaEmbalagemMinima")
        comando.Parameters.Add("@Tx_MaxPerdaSobra", SqlDbType.Decimal, 15, "Tx_MaxPerdaSobra")
        comando.Parameters.Add("@Tx_Mora", SqlDbType.Decimal, 15, "Tx_Mora")
        comando.Parameters.Add("@Tx_Pis", SqlDbType.Decimal, 15, "Tx_Pis")
        comando.Parameters.Add("@Vl_ChequeMaior", SqlDbType.Decimal, 15, "Vl_ChequeMaior")
        comando.Parameters.Add("@Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta", SqlDbType.Decimal, 15, "Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta")
        comando.Parameters.Add("@Vl_DespesaBoleta", SqlDbType.Decimal, 15, "Vl_DespesaBoleta")
        comando.Parameters.Add("@Vl_PadraoLimiteCreditoCliente", SqlDbType.Decimal, 15, "Vl_PadraoLimiteCreditoCliente")
        ' The entries from here on are not grouped by prefix. Because binding is by name, a new
        ' setting can be appended at the end as long as the SQL text gets the same placeholder.
        comando.Parameters.Add("@No_ModoMostrarPendenciaNoAcertoAbastecimento", SqlDbType.Int, 10, "No_ModoMostrarPendenciaNoAcertoAbastecimento")
        comando.Parameters.Add("@Ds_RNTRC", SqlDbType.VarChar, 8, "Ds_RNTRC")
        comando.Parameters.Add("@Ic_UtilizaFluxoDeCaixa", SqlDbType.Bit, 6, "Ic_UtilizaFluxoDeCaixa")
        comando.Parameters.Add("@Ic_ValidarFechamentoCartaoComCaixasNoFechamento", SqlDbType.Bit, 6, "Ic_ValidarFechamentoCartaoComCaixasNoFechamento")
        comando.Parameters.Add("@Ic_PermitirAlterarNotaFaturamento", SqlDbType.Bit, 6, "Ic_PermitirAlterarNotaFaturamento")
        ' The fully qualified name refers to the same System.Data.SqlDbType enum used on every
        ' other line, so this parameter behaves like the rest.
        comando.Parameters.Add("@Ic_PermitirSomenteCaixaSequencial1", System.Data.SqlDbType.Bit, 6, "Ic_PermitirSomenteCaixaSequencial1")
        comando.Parameters.Add("@Ic_ExportarNotaDeEntradaSemCredito", SqlDbType.Bit, 6, "Ic_ExportarNotaDeEntradaSemCredito")
        comando.Parameters.Add("@Ic_PermitirCupomAcertadoParaClienteBloqueado", SqlDbType.Bit, 6, "Ic_PermitirCupomAcertadoParaClienteBloqueado")
        comando.Parameters.Add("@Cd_TipoApuracaoPisCofins", SqlDbType.Int, 10, "Cd_TipoApuracaoPisCofins")
        comando.Parameters.Add("@Ds_SerieCertificadoNfe", SqlDbType.VarChar, 100, "Ds_SerieCertificadoNfe")
        comando.Parameters.Add("@Fl_ControlarLimiteCreditoVendaCheque", SqlDbType.Bit, 6, "Fl_ControlarLimiteCreditoVendaCheque")
        comando.Parameters.Add("@Qt_AbastecimentoPorCupomEmEmissaoAutomatica", SqlDbType.Int, 10, "Qt_AbastecimentoPorCupomEmEmissaoAutomatica")
        comando.Parameters.Add("@No_ModoAjusteKardexComLmc", SqlDbType.Int, 10, "No_ModoAjusteKardexComLmc")
        comando.Parameters.Add("@Ic_PermitirIncluirChequeTrocoNoTroco", SqlDbType.Bit, 6, "Ic_PermitirIncluirChequeTrocoNoTroco")
        comando.Parameters.Add("@Ic_ExigirDataAbastecimentoIgualDataDoCaixa", SqlDbType.Bit, 6, "Ic_ExigirDataAbastecimentoIgualDataDoCaixa")
        comando.Parameters.Add("@Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral", SqlDbType.Bit, 6, "Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral")
        comando.Parameters.Add("@No_ModoCalcularAcumuloVeiculo", SqlDbType.Int, 10, "No_ModoCalcularAcumuloVeiculo")


        ' The command is returned unexecuted with every value unset. The caller supplies the
        ' values, or assigns the command to a data adapter, and disposes of it. If conexao has a
        ' pending local transaction, the command's Transaction must be set before it runs, because
        ' SqlClient will not execute it otherwise.
        Return comando
    End Function

    Private Function _consultarComandoExcluir(ByRef conexao As System.Data.Common.DbConnection, ByRef CdPessoaUsuaria As Integer) As System.Data.Common.DbCommand

        Dim SQL As String

        SQL = EmpresaUsuariaDALSQL._consultarSQLDelete()

        ' As in the update builder, conexao must be a SqlConnection, or this conversion fails at
        ' run time.
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, conexao)

        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando
    End Function

    Private Function _obterComandoCheckSumDeRegistroPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String

        SQL = EmpresaUsuariaDALSQL._selectUpDateCheckSumDeRegistroPAFSQL()
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, conexao)
        ' The size 10 has no effect on an Int parameter. The source column lets a data adapter
        ' fill the key from a row; otherwise the caller must set Value before executing.
        comando.Parameters.Add("@Cd_PessoaUsuaria", SqlDbType.Int, 10, "Cd_PessoaUsuaria")

        Return comando
    End Function

    ''' <summary>
    ''' Builds the table-level PAF checksum command, which declares no parameters. The SQL from
    ''' _selectUpDateCheckSumDeTabelaPAFSQL must therefore contain no placeholders, since any it
    ''' contained would fail at execution.
    ''' </summary>
    Private Function _obterComandoAtualizarCheckSumDeTabelaPAF(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand

        Dim SQL As String

        ' The function is called without parentheses, which Visual Basic accepts for a function
        ' with no arguments; the result is the same as with empty parentheses.
        SQL = EmpresaUsuariaDALSQL._selectUpDateCheckSumDeTabelaPAFSQL
        Dim comando As New System.Data.SqlClient.SqlCommand(SQL, conexao)


        ' Like the other builders, it leaves execution, transaction assignment and disposal to the
        ' caller.
        Return comando
    End Function


#End Region


#End Region

End Class
