' Builds SQL Server SELECT statements as text for the EmpresaUsuaria table: one reads a long fixed
' list of setting columns, the other reads a row checksum over EmpresaUsuaria joined to Pessoa and
' AtividadeEconomica. Both functions follow the same steps. They append fixed text line by line to
' a StringBuilder, then add a WHERE on Cd_PessoaUsuaria only when the passed code is non-zero, and
' return the string. The code value never enters the SQL text; the statement names the
' @CdPessoaUsuaria parameter instead, so whoever executes it must bind that parameter when the
' code is non-zero. Neither function opens a connection or runs anything.
Partial Class EmpresaUsuariaDALSQL
    Friend Shared Function _existeSQLSelect(byRef CdPessoaUsuaria as Integer) as String
        ' AppendLine ends each fragment with a newline. That keeps keywords such as From and WHERE
        ' apart from the text before them, so no fragment needs its own leading space.
        Dim _fmtSQL = New System.Text.StringBuilder()

        ' Columns are emitted in the order appended, each one followed by a comma. The trailing
        ' spaces on alternate lines do not change the SQL. A column inserted anywhere except after
        ' the last one only needs its own trailing comma.
        _fmtSQL.AppendLine("SELECT ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_PessoaUsuaria,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_AtividadeEconomica, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_BancoEmissaoBoleta,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_ContaContAcreFatura, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_ContaContDesFatura,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_ContaContJurosRecebidos, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialEstoque,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialInadiplencia, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialTaxaVendaComCartao,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_ContaPerdaEvaporacao, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_Crc,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_FornecedorContador, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_FornecedorEscritorioContabilidade,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_GrupoClientePadrao, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_OpcaoTributacaoReceitaFederal,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoCartaFrete, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoVale,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoVendaCartao, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_TipoLanCCBancariaDeposito,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_TipoNfFaturamento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_TipoRecebimentoChequeTroco,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_MensagemFatura, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_MensagemPDV,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_ObservacaoChequeEmitido, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_PerfilSped,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_ReceitaPadraoCofinsM605, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_ReceitaPadraoPisM205,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_TextoFinalCF, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_TituloColunaResumoRecebimentosCaixa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Dt_InicialContEstoque, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Dt_InicioControleAtivoPassivoEmContaGerencial,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Dt_UltimaRotinaDiaria, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Dt_UltimoFechamento,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Dt_UltimoFechamentoFiscal, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Dt_UltimoVerificacaoAbastecimentoRemanescente,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_BloqAutCredito, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_CanCredito,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_CarCob1, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_CarCob2,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_CarCob3, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_EmitirNfServicosDeCupom,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_ImpNfFechamento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_ProAdmCobranca,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_SempreConsultarCheque, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_AceitarChClienteCreditoADefinir,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_AceitarChClienteNaoAutorizado, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_AceitarChPreClienteNaoCadastrado,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_AceitarClienteSemCpfOuCnpj, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_AceitarEstoqueNegativoNoFechamentoFiscal,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_AutoConciliarLancamentoCaixaGeralNaInclusao, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_AvisarQuandoBaixarAbastAntesAberCaixa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_ModoSangriaEmAcertoAbastecimento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_ModoEmissaoAutomaticaAbastecimentoPendente,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_BaixarAbastecimentosPafEcf, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_BloquearVendaQuandoEstoqueForNegativo,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_BucarClienteQuandoInformarPlaca, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ConcederBrindeSomente1VezParaVeiculoNoDia,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ConfirmarAntesEmitirSegundaViaCupom, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ConfirmarDiferencaGtEcfEmCupons,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ControlarAtivoPassivoEmContaGerencial, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_DetalharRecebimentosFechamentoCaixa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_EmitirNotaFiscalComValorLiquido, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_EmpresaPagaComissao,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExigidoPAFECF, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_RegraEmissaoVendaCaixa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExigirDigitacaoContasAPagarNotaEntrada, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExigirDigitacaoContrapartidaDespesa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExigirHodometroNaVenda, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExigirInclusaoDeDespesaCompraConsumo,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExportaNotaConsumoPisCofins, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExportarItemNfeModelo55DeFaturamentoParaSped,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_FazerSangriaDeDinheiroPorLancamento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_FecharCaixaAposReducaoZ,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ForcarEanProdutoQuandoCadastrado, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ImprimirCFComPrecoLiquido,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_IncluirSTNoRegistro54DoSintegra, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_LancarInadiplenciaPerdidaNoFechamentoDiario,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_MostrarOpcaoLiberacaoBicoNoPDV,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_MostrarVencimentoImpressaoCF, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitidoAjustarRecebimentoPorValor, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirAjusteEstoquePorInventario,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirDataFuturaCaixaGeral, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirDescontoCF,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirDescontoItemCF, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirGerarSintegraSemFechamentoDiario,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoContaAPagarSemContrapartida, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoManualCaixaGeral,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoManualContaBanco, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirTransferenciaAbastecimento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_Sincronizado, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_UtilizaCartaoIdentificarCliente,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirConciliacaoSeDiaFechado, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_UtilizaColetaDeSangria,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_UtilizaTransferenciaEmbalagem, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_VerificarCheckSumNoFechamento,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PerguntarEmitirReducaoZNoFechamentoCaixa, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Nm_MensagemBoleta,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_ChecksumPAF, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_MetodoApropriacaoCreditoPisCofins,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_ModoControleVendaCartao, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_OpcaoGeracaoMFeMFDNaAberturaDoMes,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_RegimeEscrituracao, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_TipoDescontoPadraoCF,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_TipoImpressaoBoleta, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_TipoRegistroICMS,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_TipoRelatorioAnaliticoDoCaixa, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_TipoSpedPisCofins,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_TipoTelaInicialDeVendas, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_TipoTributacaoFederal,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_UltimoNsuDeNfe, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_BloqAutCredito,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_CanCredito, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_CaracterPesoBalanca,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_CaractersCodigoProdutoBalanca, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_CaracterValorTotalBalanca,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_CarCob1, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_CarCob2,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_CarCob3, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_DiasAtrasoPermitirLibCredito,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_DiasCompensacaoChequeLimiteCredito, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_DiasConCobIns,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_DiasPermitidoAbrirCaixaAntigo, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_DiasPermitirMovimentoAposUltimoFechamento,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_DiasSemCobrarJuros, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_MaximaMostrarAbastecimentosPendentes,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_MaximaTransfEmbalagem, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_MaximoAbastecimentoPorCupom,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_ProAdmCobranca, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_Cofins, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_ComissaoPadrao,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_Iss, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_MargemTransferenciaEmbalagemMaxima,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_MargemTransferenciaEmbalagemMinima, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_MaxPerdaSobra,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_Mora, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Tx_Pis,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Vl_ChequeMaior, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Vl_DespesaBoleta, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Vl_PadraoLimiteCreditoCliente,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_ModoMostrarPendenciaNoAcertoAbastecimento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_UtilizaFluxoDeCaixa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ValidarFechamentoCartaoComCaixasNoFechamento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_RNTRC,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirAlterarNotaFaturamento, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirSomenteCaixaSequencial1,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExportarNotaDeEntradaSemCredito, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirCupomAcertadoParaClienteBloqueado,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Cd_TipoApuracaoPisCofins, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ds_SerieCertificadoNfe,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Fl_ControlarLimiteCreditoVendaCheque, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_ModoAjusteKardexComLmc,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_PermitirIncluirChequeTrocoNoTroco, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_ExigirDataAbastecimentoIgualDataDoCaixa,")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral, ")
        _fmtSQL.AppendLine("       EmpresaUsuaria.Qt_AbastecimentoPorCupomEmEmissaoAutomatica,")
        ' The final column has no comma because From comes next. A column added after it needs a
        ' comma put on this line, or the statement will not parse.
        _fmtSQL.AppendLine("       EmpresaUsuaria.No_ModoCalcularAcumuloVeiculo")
        ' The NoLock table hint reads without taking shared locks, so the query does not wait on
        ' concurrent writers. It can also return changes that were never committed.
        _fmtSQL.AppendLine("From   EmpresaUsuaria With (NoLock)")

        ' JaTemWhere starts False, the Boolean default. It records whether WHERE has already been
        ' written, so that a later condition would be joined with And instead of a second WHERE.
        ' With the single condition here, the first branch is the one taken.
        Dim JaTemWhere As Boolean
        ' Zero acts as "no filter". Passing 0 leaves the statement without a WHERE, so a row whose
        ' Cd_PessoaUsuaria really is 0 cannot be picked out by itself through this function.
        If (CdPessoaUsuaria <> 0) Then
            If Not (JaTemWhere) Then
                _fmtSQL.AppendLine("WHERE    ")
                JaTemWhere = True
            Else
                _fmtSQL.AppendLine("         And ")
            End If
            ' The placeholder name must match the parameter the caller adds to the command. If the
            ' code is non-zero and no @CdPessoaUsuaria parameter is bound, execution fails because
            ' the variable is undeclared.
            _fmtSQL.AppendLine("EmpresaUsuaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        ' The returned text ends with the newline from the last AppendLine. Text appended to it
        ' later starts on a fresh line.
        Return _fmtSQL.ToString()
    End Function
    ''' <summary>
    ''' Returns a statement that yields one No_CheckSum value per joined row. Comparing that value
    ''' between two executions shows whether any column in the row's data has changed. The parameter
    ''' rules are the same as in _existeSQLSelect: ByRef but only read, and 0 means no filter.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(byRef CdPessoaUsuaria as Integer) as String
        Dim _fmtSQL = New System.Text.StringBuilder()

        _fmtSQL.AppendLine("SELECT ")
        ' BINARY_CHECKSUM(*) covers the columns of every table in the FROM clause, not only
        ' EmpresaUsuaria. An edit to the linked Pessoa or AtividadeEconomica row therefore also
        ' changes the value. Matching checksums do not prove identical data, because different
        ' contents can produce the same checksum.
        _fmtSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _fmtSQL.AppendLine("FROM   EmpresaUsuaria With (NoLock)")
        ' The inner joins drop any EmpresaUsuaria row whose Cd_PessoaUsuaria has no Pessoa row.
        ' They also drop rows whose Cd_AtividadeEconomica is null or absent from
        ' AtividadeEconomica. An empty result can therefore come from a missing linked row as well
        ' as from a missing company.
        _fmtSQL.AppendLine("       INNER JOIN Pessoa With (NoLock) On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        _fmtSQL.AppendLine("       INNER JOIN AtividadeEconomica With (NoLock) On AtividadeEconomica.Cd_AtividadeEconomica = EmpresaUsuaria.Cd_AtividadeEconomica")

        ' Same WHERE construction as in _existeSQLSelect. With 0, the statement returns one
        ' checksum per joined row for the whole table instead of a single filtered value.
        Dim JaTemWhere As Boolean
        If (CdPessoaUsuaria <> 0) Then
            If Not (JaTemWhere) Then
                _fmtSQL.AppendLine("WHERE    ")
                JaTemWhere = True
            Else
                _fmtSQL.AppendLine("         And ")
            End If
            ' The filter refers to the EmpresaUsuaria column by its table-qualified name. That
            ' keeps it unambiguous now that Pessoa and AtividadeEconomica are also in the FROM
            ' clause, and the caller must bind @CdPessoaUsuaria just as for the other statement.
            _fmtSQL.AppendLine("EmpresaUsuaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' As with the first function, the caller gets back only the SQL text, ending in a newline.
        ' Building the command, binding the parameter and reading No_CheckSum are left to the
        ' caller.
        Return _fmtSQL.ToString()
    End Function
End Class
