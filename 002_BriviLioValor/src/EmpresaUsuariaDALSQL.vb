' Builds the text of SQL queries for business-user settings as strings; neither method opens a
' connection or runs anything. _consultarSQLSelect adds lines to a StringBuilder in order and
' returns one SELECT that reads the EmpresaUsuaria settings. The same statement also reads name
' and document fields from Pessoa, a flag from AtividadeEconomica and a row checksum. When it gets
' a nonzero code, it adds a WHERE clause that refers to the @CdPessoaUsuaria placeholder, so
' whoever runs the text must bind a parameter with that name. With code 0 the text has no
' placeholder and returns every business that has a match in both joins. Importing System.Text
' makes StringBuilder available unqualified in both methods.
Imports System.Text

Partial Friend Class EmpresaUsuariaDALSQL

#Region "Métodos Private"

    ''' <summary>
    ''' Always returns an empty string, because nothing is appended to the builder before it is
    ''' read.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' Any SQL this method should produce has to be appended between this declaration and the
        ' assignment below, because the builder is read only once, at that assignment.
        Dim criterios As New StringBuilder

        ' Assigning to the function name sets the return value in VB, so this line is the result.
        _consultarSQLSelectIdentificador = criterios.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0) As String

        ' The order of the Append calls is the order of the SQL, so the column list must be
        ' complete before From and the joins are written, and any filter must come after the
        ' joins.
        Dim criterios As New StringBuilder
        ' Starts False and records whether WHERE has already been written, so that any later
        ' criterion is joined with And instead of a second WHERE.
        Dim innerJoinWhere As Boolean

        ' Each column line ends in a comma except the last item before From. A column added at the
        ' end must add a comma to the line before it.
        criterios.AppendLine("SELECT ")
        ' Every column is qualified with its table name. This one shows why: Cd_AtividadeEconomica
        ' exists both here and in AtividadeEconomica, which the join below compares on, so an
        ' unqualified name would be ambiguous and the statement would fail. The order of these
        ' lines also sets the order of fields in the result set.
        criterios.AppendLine("       EmpresaUsuaria.Cd_AtividadeEconomica,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_BancoEmissaoBoleta, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_ContaContAcreFatura,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_ContaContDesFatura, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_ContaContJurosRecebidos,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialEstoque, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialInadiplencia,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialTaxaVendaComCartao, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_ContaPerdaEvaporacao,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_Crc, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_FornecedorContador,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_FornecedorEscritorioContabilidade, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_GrupoClientePadrao,")
        ' This is the value the join matches against Pessoa.Cd_Pessoa and the one the optional
        ' filter compares with @CdPessoaUsuaria, so it identifies both the business row and its
        ' person row.
        criterios.AppendLine("       EmpresaUsuaria.Cd_PessoaUsuaria, ")
        criterios.AppendLine("       EmpresaUsuaria.No_OpcaoTributacaoReceitaFederal,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoCartaFrete, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoVale,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoVendaCartao, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_TipoLanCCBancariaDeposito,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_TipoNfFaturamento, ")
        criterios.AppendLine("       EmpresaUsuaria.Cd_TipoRecebimentoChequeTroco,")
        criterios.AppendLine("       EmpresaUsuaria.Ds_MensagemFatura, ")
        criterios.AppendLine("       EmpresaUsuaria.Ds_MensagemPDV,")
        criterios.AppendLine("       EmpresaUsuaria.Ds_ObservacaoChequeEmitido, ")
        criterios.AppendLine("       EmpresaUsuaria.Ds_PerfilSped,")
        criterios.AppendLine("       EmpresaUsuaria.Ds_ReceitaPadraoCofinsM605, ")
        criterios.AppendLine("       EmpresaUsuaria.Ds_ReceitaPadraoPisM205,")
        criterios.AppendLine("       EmpresaUsuaria.Ds_TextoFinalCF, ")
        criterios.AppendLine("       EmpresaUsuaria.Ds_TituloColunaResumoRecebimentosCaixa,")
        criterios.AppendLine("       EmpresaUsuaria.Dt_InicialContEstoque, ")
        criterios.AppendLine("       EmpresaUsuaria.Dt_InicioControleAtivoPassivoEmContaGerencial,")
        criterios.AppendLine("       EmpresaUsuaria.Dt_UltimaRotinaDiaria, ")
        criterios.AppendLine("       EmpresaUsuaria.Dt_UltimoFechamento,")
        criterios.AppendLine("       EmpresaUsuaria.Dt_UltimoFechamentoFiscal, ")
        criterios.AppendLine("       EmpresaUsuaria.Dt_UltimoVerificacaoAbastecimentoRemanescente,")
        criterios.AppendLine("       EmpresaUsuaria.Fl_BloqAutCredito, ")
        criterios.AppendLine("       EmpresaUsuaria.Fl_CanCredito,")
        criterios.AppendLine("       EmpresaUsuaria.Fl_CarCob1, ")
        criterios.AppendLine("       EmpresaUsuaria.Fl_CarCob2,")
        criterios.AppendLine("       EmpresaUsuaria.Fl_CarCob3, ")
        criterios.AppendLine("       EmpresaUsuaria.Fl_EmitirNfServicosDeCupom,")
        criterios.AppendLine("       EmpresaUsuaria.Fl_ImpNfFechamento, ")
        criterios.AppendLine("       EmpresaUsuaria.Fl_ProAdmCobranca,")
        criterios.AppendLine("       EmpresaUsuaria.Fl_SempreConsultarCheque, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_AceitarChClienteCreditoADefinir,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_AceitarChClienteNaoAutorizado, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_AceitarChPreClienteNaoCadastrado,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_AceitarClienteSemCpfOuCnpj, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_AceitarEstoqueNegativoNoFechamentoFiscal,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_AutoConciliarLancamentoCaixaGeralNaInclusao, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_AvisarQuandoBaixarAbastAntesAberCaixa,")
        criterios.AppendLine("       EmpresaUsuaria.No_ModoSangriaEmAcertoAbastecimento, ")
        criterios.AppendLine("       EmpresaUsuaria.No_ModoEmissaoAutomaticaAbastecimentoPendente,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_BaixarAbastecimentosPafEcf, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_BloquearVendaQuandoEstoqueForNegativo,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_BucarClienteQuandoInformarPlaca, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ConcederBrindeSomente1VezParaVeiculoNoDia,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ConfirmarAntesEmitirSegundaViaCupom, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ConfirmarDiferencaGtEcfEmCupons,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ControlarAtivoPassivoEmContaGerencial, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_DetalharRecebimentosFechamentoCaixa,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_EmitirNotaFiscalComValorLiquido, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_EmpresaPagaComissao,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExigidoPAFECF, ")
        criterios.AppendLine("       EmpresaUsuaria.No_RegraEmissaoVendaCaixa,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExigirDigitacaoContasAPagarNotaEntrada, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExigirDigitacaoContrapartidaDespesa,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExigirHodometroNaVenda, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExigirInclusaoDeDespesaCompraConsumo,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExportaNotaConsumoPisCofins, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExportarItemNfeModelo55DeFaturamentoParaSped,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_FazerSangriaDeDinheiroPorLancamento, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_FecharCaixaAposReducaoZ,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ForcarEanProdutoQuandoCadastrado, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ImprimirCFComPrecoLiquido,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_IncluirSTNoRegistro54DoSintegra, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_LancarInadiplenciaPerdidaNoFechamentoDiario,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_MostrarOpcaoLiberacaoBicoNoPDV,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_MostrarVencimentoImpressaoCF, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitidoAjustarRecebimentoPorValor, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirAjusteEstoquePorInventario,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirDataFuturaCaixaGeral, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirDescontoCF,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirDescontoItemCF, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirGerarSintegraSemFechamentoDiario,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoContaAPagarSemContrapartida, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoManualCaixaGeral,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoManualContaBanco, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirTransferenciaAbastecimento, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_Sincronizado, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_UtilizaCartaoIdentificarCliente,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_UtilizaColetaDeSangria, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_UtilizaTransferenciaEmbalagem,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_VerificarCheckSumNoFechamento, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirConciliacaoSeDiaFechado,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PerguntarEmitirReducaoZNoFechamentoCaixa, ")
        criterios.AppendLine("       EmpresaUsuaria.Nm_MensagemBoleta,")
        criterios.AppendLine("       EmpresaUsuaria.No_ChecksumPAF, ")
        criterios.AppendLine("       EmpresaUsuaria.No_MetodoApropriacaoCreditoPisCofins,")
        criterios.AppendLine("       EmpresaUsuaria.No_ModoControleVendaCartao, ")
        criterios.AppendLine("       EmpresaUsuaria.No_OpcaoGeracaoMFeMFDNaAberturaDoMes,")
        criterios.AppendLine("       EmpresaUsuaria.No_RegimeEscrituracao, ")
        criterios.AppendLine("       EmpresaUsuaria.No_TipoDescontoPadraoCF,")
        criterios.AppendLine("       EmpresaUsuaria.No_TipoImpressaoBoleta, ")
        criterios.AppendLine("       EmpresaUsuaria.No_TipoRegistroICMS,")
        criterios.AppendLine("       EmpresaUsuaria.No_TipoRelatorioAnaliticoDoCaixa, ")
        criterios.AppendLine("       EmpresaUsuaria.No_TipoSpedPisCofins,")
        criterios.AppendLine("       EmpresaUsuaria.No_TipoTelaInicialDeVendas, ")
        criterios.AppendLine("       EmpresaUsuaria.No_TipoTributacaoFederal,")
        criterios.AppendLine("       EmpresaUsuaria.No_UltimoNsuDeNfe, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_BloqAutCredito,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_CanCredito, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_CaracterPesoBalanca,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_CaractersCodigoProdutoBalanca, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_CaracterValorTotalBalanca,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_CarCob1, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_CarCob2,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_CarCob3, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_DiasAtrasoPermitirLibCredito,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_DiasCompensacaoChequeLimiteCredito, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_DiasConCobIns,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_DiasPermitidoAbrirCaixaAntigo, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_DiasPermitirMovimentoAposUltimoFechamento,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_DiasSemCobrarJuros, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_MaximaMostrarAbastecimentosPendentes,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_MaximaTransfEmbalagem, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_MaximoAbastecimentoPorCupom,")
        criterios.AppendLine("       EmpresaUsuaria.Qt_ProAdmCobranca, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica,")
        criterios.AppendLine("       EmpresaUsuaria.Tx_Cofins, ")
        criterios.AppendLine("       EmpresaUsuaria.Tx_ComissaoPadrao,")
        criterios.AppendLine("       EmpresaUsuaria.Tx_Iss, ")
        criterios.AppendLine("       EmpresaUsuaria.Tx_MargemTransferenciaEmbalagemMaxima,")
        criterios.AppendLine("       EmpresaUsuaria.Tx_MargemTransferenciaEmbalagemMinima, ")
        criterios.AppendLine("       EmpresaUsuaria.Tx_MaxPerdaSobra,")
        criterios.AppendLine("       EmpresaUsuaria.Tx_Mora, ")
        criterios.AppendLine("       EmpresaUsuaria.Tx_Pis,")
        criterios.AppendLine("       EmpresaUsuaria.Vl_ChequeMaior, ")
        criterios.AppendLine("       EmpresaUsuaria.Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta,")
        criterios.AppendLine("       EmpresaUsuaria.Vl_DespesaBoleta, ")
        criterios.AppendLine("       EmpresaUsuaria.Vl_PadraoLimiteCreditoCliente,")
        criterios.AppendLine("       EmpresaUsuaria.No_ModoMostrarPendenciaNoAcertoAbastecimento, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_UtilizaFluxoDeCaixa,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ValidarFechamentoCartaoComCaixasNoFechamento, ")
        criterios.AppendLine("       EmpresaUsuaria.Ds_RNTRC,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirAlterarNotaFaturamento, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirSomenteCaixaSequencial1,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExportarNotaDeEntradaSemCredito, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirCupomAcertadoParaClienteBloqueado,")
        criterios.AppendLine("       EmpresaUsuaria.Cd_TipoApuracaoPisCofins, ")
        criterios.AppendLine("       EmpresaUsuaria.Ds_SerieCertificadoNfe,")
        criterios.AppendLine("       EmpresaUsuaria.Fl_ControlarLimiteCreditoVendaCheque, ")
        criterios.AppendLine("       EmpresaUsuaria.No_ModoAjusteKardexComLmc,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_PermitirIncluirChequeTrocoNoTroco, ")
        criterios.AppendLine("       EmpresaUsuaria.Ic_ExigirDataAbastecimentoIgualDataDoCaixa,")
        criterios.AppendLine("       EmpresaUsuaria.Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral, ")
        criterios.AppendLine("       EmpresaUsuaria.Qt_AbastecimentoPorCupomEmEmissaoAutomatica,")
        ' These three lines end in a comma with no trailing space, unlike many above. Only the
        ' commas between items matter to SQL, and the spaces change nothing.
        criterios.AppendLine("       EmpresaUsuaria.No_ModoCalcularAcumuloVeiculo,")
        criterios.AppendLine("       EmpresaUsuaria.No_Atualizacao,")
        ' The comma here is needed because the list continues with the Pessoa columns. If those
        ' columns were removed, this line would still need its comma, because the
        ' AtividadeEconomica column and the checksum follow.
        criterios.AppendLine("       EmpresaUsuaria.No_BDFezAtualizacao,")
        ' These columns come from the Pessoa row whose Cd_Pessoa equals the business's
        ' Cd_PessoaUsuaria.
        criterios.AppendLine("       Pessoa.Nm_Fantasia, ")
        ' The join to Pessoa is INNER, so each returned row has a matching Pessoa row. These
        ' fields can still be NULL when the Pessoa columns themselves hold NULL.
        criterios.AppendLine("       Pessoa.Nm_Pessoa,")
        criterios.AppendLine("       Pessoa.Cd_CgcCpf, ")
        criterios.AppendLine("       Pessoa.Cd_IEstRg,")
        criterios.AppendLine("       Pessoa.Nm_EMail,")
        ' This flag belongs to the business's economic activity, not to the EmpresaUsuaria row.
        criterios.AppendLine("       AtividadeEconomica.Ic_VendeCombustiveis,")
        ' Must stay last in the list and without a trailing comma, because From follows.
        ' BINARY_CHECKSUM(*) hashes the row over the FROM tables, so a column added to a joined
        ' table also changes the value. A different checksum shows that something changed, but an
        ' equal one does not prove nothing did: collisions are possible, and columns of
        ' noncomparable types such as text, ntext, image or xml are ignored.
        criterios.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock does not wait on other transactions' locks and can return uncommitted values. The
        ' settings and the checksum may therefore reflect a change that is later rolled back.
        criterios.AppendLine("From EmpresaUsuaria With (NoLock)")
        ' INNER JOIN drops any business with no matching Pessoa row. With a code filter the result
        ' is then empty instead of a row with null name fields.
        criterios.AppendLine("       INNER JOIN Pessoa With (NoLock) On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        ' Also an INNER JOIN. A business whose Cd_AtividadeEconomica is NULL, or points to a
        ' missing activity, is left out of the result.
        criterios.AppendLine("       INNER JOIN AtividadeEconomica With (NoLock) On AtividadeEconomica.Cd_AtividadeEconomica = EmpresaUsuaria.Cd_AtividadeEconomica")

        ' 0 is the "no filter" value, so a business whose code really is 0 can never be selected
        ' on its own.
        If CdPessoaUsuaria <> 0 Then
            ' Nothing above this point sets innerJoinWhere, so on this path it is still False and
            ' WHERE is written. The flag and the And branch exist so that a criterion added before
            ' this block can change the flag, and this filter then joins with And instead of
            ' writing a second WHERE.
            If Not innerJoinWhere Then
                ' WHERE is written on its own line after the last join, so the condition filters
                ' the joined row. The condition itself follows on the next line because of the
                ' AppendLine break.
                criterios.AppendLine("WHERE    ")
                ' The flag is set right after WHERE is written, so any criterion appended later in
                ' this method takes the And branch below.
                innerJoinWhere = True
            Else
                ' Criteria joined with And must all hold, so adding one here can only narrow the
                ' result, never widen it.
                criterios.AppendLine("         And ")
            End If
            ' The placeholder binds as a parameter, so the code value is never concatenated into
            ' the SQL text.
            criterios.AppendLine("EmpresaUsuaria.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If

        ' The returned text ends with the line break from the last AppendLine, which SQL treats as
        ' whitespace. With code 0 the last clause is the AtividadeEconomica join. With any other
        ' code it is the comparison with the placeholder, so a parameter must be bound only in
        ' that case.
        Return criterios.ToString()

    End Function

#End Region

End Class
