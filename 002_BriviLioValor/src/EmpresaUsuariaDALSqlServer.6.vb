' Builds the SQL Server command that inserts one company-user settings row. It takes the INSERT
' text from EmpresaUsuariaDALSql._consultarSQLInsert, binds it to the caller's connection, and
' declares one typed parameter for each column. No parameter gets a Value here: each is tied by
' SourceColumn to the row column of the same name, so a data adapter running this as its insert
' command reads every value from the DataRow's current version. SqlClient matches parameters by
' name, so the order of the Add calls does not have to follow the column order in the SQL text.
' Opening the connection, transactions, execution and disposal are all left to the caller.
Imports System.Data.SqlClient

Partial Public Class EmpresaUsuariaDALSqlServer
	Implements IEmpresaUsuariaDAL
	
	''' <summary>
	''' The connection arrives as a DbConnection, but SqlCommand's constructor takes a
	''' SqlConnection, so it relies on an implicit narrowing conversion. An instance from any other
	''' provider fails with an InvalidCastException when the command is built. conexao is only read
	''' and never reassigned.
	''' </summary>
	Private Function _consultarComandoIncluir(ByRef conexao As System.Data.Common.DbConnection) As System.Data.Common.DbCommand
		' Every placeholder in this SQL text needs a matching Parameters.Add below. If a column is
		' added to the INSERT without its parameter, SQL Server fails at execution with a "must
		' declare the scalar variable" error. Extra parameters that the text never uses are sent
		' but ignored.
		Dim comandoSql As String = EmpresaUsuariaDALSql._consultarSQLInsert()
		' The command is not enlisted in any transaction. If the connection has a pending local
		' transaction, the caller must assign Transaction before executing, because SqlClient
		' refuses to run a command on that connection without it.
		Dim comando As New SqlClient.SqlCommand(comandoSql, conexao)
		'Maping dos parâmetros SQL aqui -------------------------------
		comando.Parameters.Add("@Cd_AtividadeEconomica", System.Data.SqlDbType.VarChar, 15, "Cd_AtividadeEconomica")

		' For fixed-length types such as Int, SqlClient ignores Size, so the 10 given here and on
		' the other Int parameters sets no limit. The real limit is the Int range: a Long of
		' 3,000,000,000 in the row cannot be sent. A DBNull in the row column goes to the server
		' as NULL, which a NOT NULL column rejects.
		comando.Parameters.Add("@Cd_BancoEmissaoBoleta", System.Data.SqlDbType.Int, 10, "Cd_BancoEmissaoBoleta")

		comando.Parameters.Add("@Cd_ContaContAcreFatura", System.Data.SqlDbType.Int, 10, "Cd_ContaContAcreFatura")

		comando.Parameters.Add("@Cd_ContaContDesFatura", System.Data.SqlDbType.Int, 10, "Cd_ContaContDesFatura")

		comando.Parameters.Add("@Cd_ContaContJurosRecebidos", System.Data.SqlDbType.Int, 10, "Cd_ContaContJurosRecebidos")

		' This code is VarChar 20, not Int like the codes around it, so it is sent as text. Size
		' does apply to variable-length types: a 25-character value reaches the server as its
		' first 20 characters, with no error raised.
		comando.Parameters.Add("@Cd_ContaGerencialEstoque", System.Data.SqlDbType.VarChar, 20, "Cd_ContaGerencialEstoque")

		comando.Parameters.Add("@Cd_ContaGerencialInadiplencia", System.Data.SqlDbType.Int, 10, "Cd_ContaGerencialInadiplencia")

		comando.Parameters.Add("@Cd_ContaGerencialTaxaVendaComCartao", System.Data.SqlDbType.Int, 10, "Cd_ContaGerencialTaxaVendaComCartao")

		comando.Parameters.Add("@Cd_ContaPerdaEvaporacao", System.Data.SqlDbType.Int, 10, "Cd_ContaPerdaEvaporacao")

		' Sent as VarChar 15, the same as Cd_AtividadeEconomica, so text longer than 15 characters
		' is cut off before it is sent.
		comando.Parameters.Add("@Cd_Crc", System.Data.SqlDbType.VarChar, 15, "Cd_Crc")

		comando.Parameters.Add("@Cd_FornecedorContador", System.Data.SqlDbType.Int, 10, "Cd_FornecedorContador")

		comando.Parameters.Add("@Cd_FornecedorEscritorioContabilidade", System.Data.SqlDbType.Int, 10, "Cd_FornecedorEscritorioContabilidade")

		comando.Parameters.Add("@Cd_GrupoClientePadrao", System.Data.SqlDbType.Int, 10, "Cd_GrupoClientePadrao")

		comando.Parameters.Add("@Cd_PessoaUsuaria", System.Data.SqlDbType.Int, 10, "Cd_PessoaUsuaria")

		' This No_ parameter sits among the Cd_ ones. Because binding is by name, its place in
		' this list does not affect how values reach the INSERT.
		comando.Parameters.Add("@No_OpcaoTributacaoReceitaFederal", System.Data.SqlDbType.Int, 10, "No_OpcaoTributacaoReceitaFederal")

		comando.Parameters.Add("@Cd_TipoContaAReceberFaturamentoCartaFrete", System.Data.SqlDbType.Int, 10, "Cd_TipoContaAReceberFaturamentoCartaFrete")

		comando.Parameters.Add("@Cd_TipoContaAReceberFaturamentoVale", System.Data.SqlDbType.Int, 10, "Cd_TipoContaAReceberFaturamentoVale")

		comando.Parameters.Add("@Cd_TipoContaAReceberFaturamentoVendaCartao", System.Data.SqlDbType.Int, 10, "Cd_TipoContaAReceberFaturamentoVendaCartao")

		comando.Parameters.Add("@Cd_TipoLanCCBancariaDeposito", System.Data.SqlDbType.Int, 10, "Cd_TipoLanCCBancariaDeposito")

		comando.Parameters.Add("@Cd_TipoNfFaturamento", System.Data.SqlDbType.Int, 10, "Cd_TipoNfFaturamento")

		comando.Parameters.Add("@Cd_TipoRecebimentoChequeTroco", System.Data.SqlDbType.Int, 10, "Cd_TipoRecebimentoChequeTroco")

		' Both message parameters here and the one below are limited to 200 characters. A
		' 250-character message arrives as its first 200, while an empty string stays an empty
		' string and is not turned into NULL.
		comando.Parameters.Add("@Ds_MensagemFatura", System.Data.SqlDbType.VarChar, 200, "Ds_MensagemFatura")

		comando.Parameters.Add("@Ds_MensagemPDV", System.Data.SqlDbType.VarChar, 200, "Ds_MensagemPDV")

		comando.Parameters.Add("@Ds_ObservacaoChequeEmitido", System.Data.SqlDbType.VarChar, 50, "Ds_ObservacaoChequeEmitido")

		' Size 1 keeps only the first character of the value, so a row value of "AB" is inserted
		' as "A".
		comando.Parameters.Add("@Ds_PerfilSped", System.Data.SqlDbType.VarChar, 1, "Ds_PerfilSped")

		' This parameter and the next one share a 6-character limit. Longer row values are cut to
		' 6 characters, in the same way as the other VarChar parameters.
		comando.Parameters.Add("@Ds_ReceitaPadraoCofinsM605", System.Data.SqlDbType.VarChar, 6, "Ds_ReceitaPadraoCofinsM605")

		comando.Parameters.Add("@Ds_ReceitaPadraoPisM205", System.Data.SqlDbType.VarChar, 6, "Ds_ReceitaPadraoPisM205")

		comando.Parameters.Add("@Ds_TextoFinalCF", System.Data.SqlDbType.VarChar, 200, "Ds_TextoFinalCF")

		comando.Parameters.Add("@Ds_TituloColunaResumoRecebimentosCaixa", System.Data.SqlDbType.VarChar, 100, "Ds_TituloColunaResumoRecebimentosCaixa")

		' DateTime carries both date and time, and the Size of 10 is ignored. SQL Server datetime
		' rounds milliseconds to steps of .000, .003 and .007. DateTime.MinValue is outside its
		' range, so that value makes execution fail.
		comando.Parameters.Add("@Dt_InicialContEstoque", System.Data.SqlDbType.DateTime, 10, "Dt_InicialContEstoque")

		' Declared as Date, not DateTime, so only the calendar day is sent. A value of 14:30 on
		' some day is stored as that day with no time part.
		comando.Parameters.Add("@Dt_InicioControleAtivoPassivoEmContaGerencial", System.Data.SqlDbType.Date, 10, "Dt_InicioControleAtivoPassivoEmContaGerencial")

		comando.Parameters.Add("@Dt_UltimaRotinaDiaria", System.Data.SqlDbType.DateTime, 10, "Dt_UltimaRotinaDiaria")

		comando.Parameters.Add("@Dt_UltimoFechamento", System.Data.SqlDbType.DateTime, 10, "Dt_UltimoFechamento")

		comando.Parameters.Add("@Dt_UltimoFechamentoFiscal", System.Data.SqlDbType.DateTime, 10, "Dt_UltimoFechamentoFiscal")

		comando.Parameters.Add("@Dt_UltimoVerificacaoAbastecimentoRemanescente", System.Data.SqlDbType.Date, 10, "Dt_UltimoVerificacaoAbastecimentoRemanescente")

		' These Fl_ flags and the four that follow are sent as Int, not Bit. Any integer passes
		' through unchanged: a row value of 2 arrives as 2, not as 1.
		comando.Parameters.Add("@Fl_BloqAutCredito", System.Data.SqlDbType.Int, 10, "Fl_BloqAutCredito")

		comando.Parameters.Add("@Fl_CanCredito", System.Data.SqlDbType.Int, 10, "Fl_CanCredito")

		comando.Parameters.Add("@Fl_CarCob1", System.Data.SqlDbType.Int, 10, "Fl_CarCob1")

		comando.Parameters.Add("@Fl_CarCob2", System.Data.SqlDbType.Int, 10, "Fl_CarCob2")

		comando.Parameters.Add("@Fl_CarCob3", System.Data.SqlDbType.Int, 10, "Fl_CarCob3")

		' Bit parameters convert the row value to a boolean. True, or any nonzero number, is sent
		' as 1 and False or 0 is sent as 0. The Size of 6 on this and the other Bit parameters is
		' ignored.
		comando.Parameters.Add("@Fl_EmitirNfServicosDeCupom", System.Data.SqlDbType.Bit, 6, "Fl_EmitirNfServicosDeCupom")

		comando.Parameters.Add("@Fl_ImpNfFechamento", System.Data.SqlDbType.Bit, 6, "Fl_ImpNfFechamento")

		comando.Parameters.Add("@Fl_ProAdmCobranca", System.Data.SqlDbType.Int, 10, "Fl_ProAdmCobranca")

		comando.Parameters.Add("@Fl_SempreConsultarCheque", System.Data.SqlDbType.Int, 10, "Fl_SempreConsultarCheque")

		comando.Parameters.Add("@Ic_AceitarChClienteCreditoADefinir", System.Data.SqlDbType.Bit, 6, "Ic_AceitarChClienteCreditoADefinir")

		comando.Parameters.Add("@Ic_AceitarChClienteNaoAutorizado", System.Data.SqlDbType.Bit, 6, "Ic_AceitarChClienteNaoAutorizado")

		comando.Parameters.Add("@Ic_AceitarChPreClienteNaoCadastrado", System.Data.SqlDbType.Bit, 6, "Ic_AceitarChPreClienteNaoCadastrado")

		comando.Parameters.Add("@Ic_AceitarClienteSemCpfOuCnpj", System.Data.SqlDbType.Bit, 6, "Ic_AceitarClienteSemCpfOuCnpj")

		comando.Parameters.Add("@Ic_AceitarEstoqueNegativoNoFechamentoFiscal", System.Data.SqlDbType.Bit, 6, "Ic_AceitarEstoqueNegativoNoFechamentoFiscal")

		comando.Parameters.Add("@Ic_AutoConciliarLancamentoCaixaGeralNaInclusao", System.Data.SqlDbType.Bit, 6, "Ic_AutoConciliarLancamentoCaixaGeralNaInclusao")

		comando.Parameters.Add("@Ic_AvisarQuandoBaixarAbastAntesAberCaixa", System.Data.SqlDbType.Bit, 6, "Ic_AvisarQuandoBaixarAbastAntesAberCaixa")

		' These two mode parameters sit inside the Ic_ block and are sent as Int. Their position
		' in the list does not change how they bind.
		comando.Parameters.Add("@No_ModoSangriaEmAcertoAbastecimento", System.Data.SqlDbType.Int, 10, "No_ModoSangriaEmAcertoAbastecimento")

		comando.Parameters.Add("@No_ModoEmissaoAutomaticaAbastecimentoPendente", System.Data.SqlDbType.Int, 10, "No_ModoEmissaoAutomaticaAbastecimentoPendente")

		comando.Parameters.Add("@Ic_BaixarAbastecimentosPafEcf", System.Data.SqlDbType.Bit, 6, "Ic_BaixarAbastecimentosPafEcf")

		comando.Parameters.Add("@Ic_BloquearVendaQuandoEstoqueForNegativo", System.Data.SqlDbType.Bit, 6, "Ic_BloquearVendaQuandoEstoqueForNegativo")

		comando.Parameters.Add("@Ic_BucarClienteQuandoInformarPlaca", System.Data.SqlDbType.Bit, 6, "Ic_BucarClienteQuandoInformarPlaca")

		' Unlike the Bit-typed Ic_ parameters around it, this one is declared Int, so its value is
		' passed on as an integer without being reduced to 0 or 1.
		comando.Parameters.Add("@Ic_ConcederBrindeSomente1VezParaVeiculoNoDia", System.Data.SqlDbType.Int, 10, "Ic_ConcederBrindeSomente1VezParaVeiculoNoDia")

		comando.Parameters.Add("@Ic_ConfirmarAntesEmitirSegundaViaCupom", System.Data.SqlDbType.Bit, 6, "Ic_ConfirmarAntesEmitirSegundaViaCupom")

		comando.Parameters.Add("@Ic_ConfirmarDiferencaGtEcfEmCupons", System.Data.SqlDbType.Bit, 6, "Ic_ConfirmarDiferencaGtEcfEmCupons")

		comando.Parameters.Add("@Ic_ControlarAtivoPassivoEmContaGerencial", System.Data.SqlDbType.Bit, 6, "Ic_ControlarAtivoPassivoEmContaGerencial")

		comando.Parameters.Add("@Ic_DetalharRecebimentosFechamentoCaixa", System.Data.SqlDbType.Bit, 6, "Ic_DetalharRecebimentosFechamentoCaixa")

		comando.Parameters.Add("@Ic_EmitirNotaFiscalComValorLiquido", System.Data.SqlDbType.Bit, 6, "Ic_EmitirNotaFiscalComValorLiquido")

		comando.Parameters.Add("@Ic_EmpresaPagaComissao", System.Data.SqlDbType.Bit, 6, "Ic_EmpresaPagaComissao")

		comando.Parameters.Add("@Ic_ExigidoPAFECF", System.Data.SqlDbType.Bit, 6, "Ic_ExigidoPAFECF")

		comando.Parameters.Add("@No_RegraEmissaoVendaCaixa", System.Data.SqlDbType.Int, 10, "No_RegraEmissaoVendaCaixa")

		comando.Parameters.Add("@Ic_ExigirDigitacaoContasAPagarNotaEntrada", System.Data.SqlDbType.Bit, 6, "Ic_ExigirDigitacaoContasAPagarNotaEntrada")

		comando.Parameters.Add("@Ic_ExigirDigitacaoContrapartidaDespesa", System.Data.SqlDbType.Bit, 6, "Ic_ExigirDigitacaoContrapartidaDespesa")

		comando.Parameters.Add("@Ic_ExigirHodometroNaVenda", System.Data.SqlDbType.Bit, 6, "Ic_ExigirHodometroNaVenda")

		comando.Parameters.Add("@Ic_ExigirInclusaoDeDespesaCompraConsumo", System.Data.SqlDbType.Bit, 6, "Ic_ExigirInclusaoDeDespesaCompraConsumo")

		comando.Parameters.Add("@Ic_ExportaNotaConsumoPisCofins", System.Data.SqlDbType.Bit, 6, "Ic_ExportaNotaConsumoPisCofins")

		comando.Parameters.Add("@Ic_ExportarItemNfeModelo55DeFaturamentoParaSped", System.Data.SqlDbType.Bit, 6, "Ic_ExportarItemNfeModelo55DeFaturamentoParaSped")

		comando.Parameters.Add("@Ic_FazerSangriaDeDinheiroPorLancamento", System.Data.SqlDbType.Bit, 6, "Ic_FazerSangriaDeDinheiroPorLancamento")

		comando.Parameters.Add("@Ic_FecharCaixaAposReducaoZ", System.Data.SqlDbType.Bit, 6, "Ic_FecharCaixaAposReducaoZ")

		comando.Parameters.Add("@Ic_ForcarEanProdutoQuandoCadastrado", System.Data.SqlDbType.Bit, 6, "Ic_ForcarEanProdutoQuandoCadastrado")

		comando.Parameters.Add("@Ic_ImprimirCFComPrecoLiquido", System.Data.SqlDbType.Bit, 6, "Ic_ImprimirCFComPrecoLiquido")

		comando.Parameters.Add("@Ic_IncluirSTNoRegistro54DoSintegra", System.Data.SqlDbType.Bit, 6, "Ic_IncluirSTNoRegistro54DoSintegra")

		comando.Parameters.Add("@Ic_LancarInadiplenciaPerdidaNoFechamentoDiario", System.Data.SqlDbType.Bit, 6, "Ic_LancarInadiplenciaPerdidaNoFechamentoDiario")

		comando.Parameters.Add("@Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro", System.Data.SqlDbType.Bit, 6, "Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro")

		comando.Parameters.Add("@Ic_MostrarOpcaoLiberacaoBicoNoPDV", System.Data.SqlDbType.Bit, 6, "Ic_MostrarOpcaoLiberacaoBicoNoPDV")

		comando.Parameters.Add("@Ic_MostrarVencimentoImpressaoCF", System.Data.SqlDbType.Bit, 6, "Ic_MostrarVencimentoImpressaoCF")

		comando.Parameters.Add("@Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno", System.Data.SqlDbType.Bit, 6, "Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno")

		comando.Parameters.Add("@Ic_PermitidoAjustarRecebimentoPorValor", System.Data.SqlDbType.Bit, 6, "Ic_PermitidoAjustarRecebimentoPorValor")

		comando.Parameters.Add("@Ic_PermitirAjusteEstoquePorInventario", System.Data.SqlDbType.Bit, 6, "Ic_PermitirAjusteEstoquePorInventario")

		comando.Parameters.Add("@Ic_PermitirDataFuturaCaixaGeral", System.Data.SqlDbType.Bit, 6, "Ic_PermitirDataFuturaCaixaGeral")

		comando.Parameters.Add("@Ic_PermitirDescontoCF", System.Data.SqlDbType.Bit, 6, "Ic_PermitirDescontoCF")

		comando.Parameters.Add("@Ic_PermitirDescontoItemCF", System.Data.SqlDbType.Bit, 6, "Ic_PermitirDescontoItemCF")

		comando.Parameters.Add("@Ic_PermitirGerarSintegraSemFechamentoDiario", System.Data.SqlDbType.Bit, 6, "Ic_PermitirGerarSintegraSemFechamentoDiario")

		comando.Parameters.Add("@Ic_PermitirLancamentoContaAPagarSemContrapartida", System.Data.SqlDbType.Bit, 6, "Ic_PermitirLancamentoContaAPagarSemContrapartida")

		comando.Parameters.Add("@Ic_PermitirLancamentoManualCaixaGeral", System.Data.SqlDbType.Bit, 6, "Ic_PermitirLancamentoManualCaixaGeral")

		comando.Parameters.Add("@Ic_PermitirLancamentoManualContaBanco", System.Data.SqlDbType.Bit, 6, "Ic_PermitirLancamentoManualContaBanco")

		comando.Parameters.Add("@Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa", System.Data.SqlDbType.Bit, 6, "Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa")

		comando.Parameters.Add("@Ic_PermitirTransferenciaAbastecimento", System.Data.SqlDbType.Bit, 6, "Ic_PermitirTransferenciaAbastecimento")

		comando.Parameters.Add("@Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom", System.Data.SqlDbType.Bit, 6, "Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom")

		comando.Parameters.Add("@Ic_Sincronizado", System.Data.SqlDbType.Bit, 6, "Ic_Sincronizado")

		comando.Parameters.Add("@Ic_UtilizaCartaoIdentificarCliente", System.Data.SqlDbType.Bit, 6, "Ic_UtilizaCartaoIdentificarCliente")

		comando.Parameters.Add("@Ic_UtilizaColetaDeSangria", System.Data.SqlDbType.Bit, 6, "Ic_UtilizaColetaDeSangria")

		comando.Parameters.Add("@Ic_UtilizaTransferenciaEmbalagem", System.Data.SqlDbType.Bit, 6, "Ic_UtilizaTransferenciaEmbalagem")

		comando.Parameters.Add("@Ic_VerificarCheckSumNoFechamento", System.Data.SqlDbType.Bit, 6, "Ic_VerificarCheckSumNoFechamento")

		comando.Parameters.Add("@Ic_PermitirConciliacaoSeDiaFechado", System.Data.SqlDbType.Bit, 6, "Ic_PermitirConciliacaoSeDiaFechado")

		comando.Parameters.Add("@Ic_PerguntarEmitirReducaoZNoFechamentoCaixa", System.Data.SqlDbType.Bit, 6, "Ic_PerguntarEmitirReducaoZNoFechamentoCaixa")

		' Limited to 50 characters. Longer boleta messages are cut off in the same way as the
		' other VarChar parameters.
		comando.Parameters.Add("@Nm_MensagemBoleta", System.Data.SqlDbType.VarChar, 50, "Nm_MensagemBoleta")

		' Sent as a plain Int, so the whole range of a 32-bit integer passes unchanged.
		comando.Parameters.Add("@No_ChecksumPAF", System.Data.SqlDbType.Int, 10, "No_ChecksumPAF")

		comando.Parameters.Add("@No_MetodoApropriacaoCreditoPisCofins", System.Data.SqlDbType.Int, 10, "No_MetodoApropriacaoCreditoPisCofins")

		comando.Parameters.Add("@No_ModoControleVendaCartao", System.Data.SqlDbType.Int, 10, "No_ModoControleVendaCartao")

		comando.Parameters.Add("@No_OpcaoGeracaoMFeMFDNaAberturaDoMes", System.Data.SqlDbType.Int, 10, "No_OpcaoGeracaoMFeMFDNaAberturaDoMes")

		comando.Parameters.Add("@No_RegimeEscrituracao", System.Data.SqlDbType.Int, 10, "No_RegimeEscrituracao")

		comando.Parameters.Add("@No_TipoDescontoPadraoCF", System.Data.SqlDbType.Int, 10, "No_TipoDescontoPadraoCF")

		comando.Parameters.Add("@No_TipoImpressaoBoleta", System.Data.SqlDbType.Int, 10, "No_TipoImpressaoBoleta")

		comando.Parameters.Add("@No_TipoRegistroICMS", System.Data.SqlDbType.Int, 10, "No_TipoRegistroICMS")

		comando.Parameters.Add("@No_TipoRelatorioAnaliticoDoCaixa", System.Data.SqlDbType.Int, 10, "No_TipoRelatorioAnaliticoDoCaixa")

		comando.Parameters.Add("@No_TipoSpedPisCofins", System.Data.SqlDbType.Int, 10, "No_TipoSpedPisCofins")

		comando.Parameters.Add("@No_TipoTelaInicialDeVendas", System.Data.SqlDbType.Int, 10, "No_TipoTelaInicialDeVendas")

		comando.Parameters.Add("@No_TipoTributacaoFederal", System.Data.SqlDbType.Int, 10, "No_TipoTributacaoFederal")

		' This is the only BigInt parameter, so it accepts 64-bit values beyond the Int range,
		' such as 3,000,000,000. The Size of 15 is ignored.
		comando.Parameters.Add("@No_UltimoNsuDeNfe", System.Data.SqlDbType.BigInt, 15, "No_UltimoNsuDeNfe")

		comando.Parameters.Add("@Qt_BloqAutCredito", System.Data.SqlDbType.Int, 10, "Qt_BloqAutCredito")

		comando.Parameters.Add("@Qt_CanCredito", System.Data.SqlDbType.Int, 10, "Qt_CanCredito")

		' These counts are all sent as Int, so zero or a negative number in the row passes to the
		' server unchanged. Nothing here checks their range.
		comando.Parameters.Add("@Qt_CaracterPesoBalanca", System.Data.SqlDbType.Int, 10, "Qt_CaracterPesoBalanca")

		comando.Parameters.Add("@Qt_CaractersCodigoProdutoBalanca", System.Data.SqlDbType.Int, 10, "Qt_CaractersCodigoProdutoBalanca")

		comando.Parameters.Add("@Qt_CaracterValorTotalBalanca", System.Data.SqlDbType.Int, 10, "Qt_CaracterValorTotalBalanca")

		comando.Parameters.Add("@Qt_CarCob1", System.Data.SqlDbType.Int, 10, "Qt_CarCob1")

		comando.Parameters.Add("@Qt_CarCob2", System.Data.SqlDbType.Int, 10, "Qt_CarCob2")

		comando.Parameters.Add("@Qt_CarCob3", System.Data.SqlDbType.Int, 10, "Qt_CarCob3")

		' Day counts are sent as Int with no range check. A negative number of days reaches the
		' INSERT as it stands.
		comando.Parameters.Add("@Qt_DiasAtrasoPermitirLibCredito", System.Data.SqlDbType.Int, 10, "Qt_DiasAtrasoPermitirLibCredito")

		comando.Parameters.Add("@Qt_DiasCompensacaoChequeLimiteCredito", System.Data.SqlDbType.Int, 10, "Qt_DiasCompensacaoChequeLimiteCredito")

		comando.Parameters.Add("@Qt_DiasConCobIns", System.Data.SqlDbType.Int, 10, "Qt_DiasConCobIns")

		comando.Parameters.Add("@Qt_DiasPermitidoAbrirCaixaAntigo", System.Data.SqlDbType.Int, 10, "Qt_DiasPermitidoAbrirCaixaAntigo")

		comando.Parameters.Add("@Qt_DiasPermitirMovimentoAposUltimoFechamento", System.Data.SqlDbType.Int, 10, "Qt_DiasPermitirMovimentoAposUltimoFechamento")

		comando.Parameters.Add("@Qt_DiasSemCobrarJuros", System.Data.SqlDbType.Int, 10, "Qt_DiasSemCobrarJuros")

		comando.Parameters.Add("@Qt_MaximaMostrarAbastecimentosPendentes", System.Data.SqlDbType.Int, 10, "Qt_MaximaMostrarAbastecimentosPendentes")

		comando.Parameters.Add("@Qt_MaximaTransfEmbalagem", System.Data.SqlDbType.Int, 10, "Qt_MaximaTransfEmbalagem")

		comando.Parameters.Add("@Qt_MaximoAbastecimentoPorCupom", System.Data.SqlDbType.Int, 10, "Qt_MaximoAbastecimentoPorCupom")

		comando.Parameters.Add("@Qt_ProAdmCobranca", System.Data.SqlDbType.Int, 10, "Qt_ProAdmCobranca")

		' Like the other Qt_ parameters, this one is sent as an Int with no limit applied here.
		comando.Parameters.Add("@Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica", System.Data.SqlDbType.Int, 10, "Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica")

		' For Decimal, Size does not set Precision or Scale. Both stay at 0, so SqlClient infers
		' them from each value: 7.6 is sent with precision 2 and scale 1. The server then converts
		' the value to the column's own decimal type and rounds extra decimal places.
		comando.Parameters.Add("@Tx_Cofins", System.Data.SqlDbType.Decimal, 15, "Tx_Cofins")

		comando.Parameters.Add("@Tx_ComissaoPadrao", System.Data.SqlDbType.Decimal, 15, "Tx_ComissaoPadrao")

		comando.Parameters.Add("@Tx_Iss", System.Data.SqlDbType.Decimal, 15, "Tx_Iss")

		comando.Parameters.Add("@Tx_MargemTransferenciaEmbalagemMaxima", System.Data.SqlDbType.Decimal, 15, "Tx_MargemTransferenciaEmbalagemMaxima")

		comando.Parameters.Add("@Tx_MargemTransferenciaEmbalagemMinima", System.Data.SqlDbType.Decimal, 15, "Tx_MargemTransferenciaEmbalagemMinima")

		comando.Parameters.Add("@Tx_MaxPerdaSobra", System.Data.SqlDbType.Decimal, 15, "Tx_MaxPerdaSobra")

		comando.Parameters.Add("@Tx_Mora", System.Data.SqlDbType.Decimal, 15, "Tx_Mora")

		comando.Parameters.Add("@Tx_Pis", System.Data.SqlDbType.Decimal, 15, "Tx_Pis")

		' The Vl_ amounts here are also Decimal, with precision and scale inferred from each
		' value. A value with more decimal places than the column allows is rounded by the server,
		' or the insert fails if the integer part does not fit.
		comando.Parameters.Add("@Vl_ChequeMaior", System.Data.SqlDbType.Decimal, 15, "Vl_ChequeMaior")

		comando.Parameters.Add("@Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta", System.Data.SqlDbType.Decimal, 15, "Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta")

		comando.Parameters.Add("@Vl_DespesaBoleta", System.Data.SqlDbType.Decimal, 15, "Vl_DespesaBoleta")

		comando.Parameters.Add("@Vl_PadraoLimiteCreditoCliente", System.Data.SqlDbType.Decimal, 15, "Vl_PadraoLimiteCreditoCliente")

		' This parameter and those after it come after the Vl_ block, outside the grouping above.
		' Each one still binds only by its name.
		comando.Parameters.Add("@No_ModoMostrarPendenciaNoAcertoAbastecimento", System.Data.SqlDbType.Int, 10, "No_ModoMostrarPendenciaNoAcertoAbastecimento")

		' Limited to 8 characters. Longer values are cut to 8 before they are sent.
		comando.Parameters.Add("@Ds_RNTRC", System.Data.SqlDbType.VarChar, 8, "Ds_RNTRC")

		comando.Parameters.Add("@Ic_UtilizaFluxoDeCaixa", System.Data.SqlDbType.Bit, 6, "Ic_UtilizaFluxoDeCaixa")

		comando.Parameters.Add("@Ic_ValidarFechamentoCartaoComCaixasNoFechamento", System.Data.SqlDbType.Bit, 6, "Ic_ValidarFechamentoCartaoComCaixasNoFechamento")

		comando.Parameters.Add("@Ic_PermitirAlterarNotaFaturamento", System.Data.SqlDbType.Bit, 6, "Ic_PermitirAlterarNotaFaturamento")

		comando.Parameters.Add("@Ic_PermitirSomenteCaixaSequencial1", System.Data.SqlDbType.Bit, 6, "Ic_PermitirSomenteCaixaSequencial1")

		comando.Parameters.Add("@Ic_ExportarNotaDeEntradaSemCredito", System.Data.SqlDbType.Bit, 6, "Ic_ExportarNotaDeEntradaSemCredito")

		comando.Parameters.Add("@Ic_PermitirCupomAcertadoParaClienteBloqueado", System.Data.SqlDbType.Bit, 6, "Ic_PermitirCupomAcertadoParaClienteBloqueado")

		' Sent as Int. It is read from the row column of the same name, like every other
		' parameter.
		comando.Parameters.Add("@Cd_TipoApuracaoPisCofins", System.Data.SqlDbType.Int, 10, "Cd_TipoApuracaoPisCofins")

		' Up to 100 characters of the certificate series are sent. Anything past that is cut off.
		comando.Parameters.Add("@Ds_SerieCertificadoNfe", System.Data.SqlDbType.VarChar, 100, "Ds_SerieCertificadoNfe")

		' This Fl_ flag is declared Bit, unlike the earlier Fl_ flags, which are Int. Nonzero
		' values therefore arrive as 1.
		comando.Parameters.Add("@Fl_ControlarLimiteCreditoVendaCheque", System.Data.SqlDbType.Bit, 6, "Fl_ControlarLimiteCreditoVendaCheque")

		comando.Parameters.Add("@Qt_AbastecimentoPorCupomEmEmissaoAutomatica", System.Data.SqlDbType.Int, 10, "Qt_AbastecimentoPorCupomEmEmissaoAutomatica")

		comando.Parameters.Add("@No_ModoAjusteKardexComLmc", System.Data.SqlDbType.Int, 10, "No_ModoAjusteKardexComLmc")

		' Bit parameters in this final group follow the same rule: True or a nonzero value is sent
		' as 1.
		comando.Parameters.Add("@Ic_PermitirIncluirChequeTrocoNoTroco", System.Data.SqlDbType.Bit, 6, "Ic_PermitirIncluirChequeTrocoNoTroco")

		comando.Parameters.Add("@Ic_ExigirDataAbastecimentoIgualDataDoCaixa", System.Data.SqlDbType.Bit, 6, "Ic_ExigirDataAbastecimentoIgualDataDoCaixa")

		comando.Parameters.Add("@Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral", System.Data.SqlDbType.Bit, 6, "Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral")

		' A new column should be added here or anywhere before the Return, together with its
		' placeholder in the INSERT text and a source column with the same name in the DataRow.
		comando.Parameters.Add("@No_ModoCalcularAcumuloVeiculo", System.Data.SqlDbType.Int, 10, "No_ModoCalcularAcumuloVeiculo")

		' The command is returned without being run. The caller owns it and should dispose of it.
		' Disposing of the command does not close the connection, which stays under the caller's
		' control.
		Return comando
	End Function

End Class
