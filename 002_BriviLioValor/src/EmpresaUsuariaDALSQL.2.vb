' Builds, as text, a SQL Server query that reads rows of EmpresaUsuaria together with identity
' columns of the matching Pessoa row, one column of the matching AtividadeEconomica row, and a
' checksum over the joined row. The single function assembles the statement line by line in a
' StringBuilder: a fixed column list, then two inner joins, then an optional WHERE clause chosen
' by its one argument. A zero argument leaves the query unfiltered, and any other value adds a
' condition on Cd_PessoaUsuaria. That condition refers to the parameter @CdPessoaUsuaria instead
' of embedding the number. The function only returns the text, so the code that executes it must
' supply that parameter whenever the filter is present.
Partial Class EmpresaUsuariaDALSQL

    ''' <summary>
    ''' Returns SQL text only and runs nothing. CdPessoaUsuaria is passed ByRef but only read. For
    ''' an Integer, comparing with Nothing is the same as comparing with 0, so 0 selects every row
    ''' and any other value, negatives included, becomes a filter. Being Shared and Friend, the
    ''' function is called without an instance from code in the same assembly.
    ''' </summary>
    Friend Overloads Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        ' AppendLine ends every fragment with a line break, and that break is what separates the
        ' SQL tokens. Fragments therefore need no leading spaces of their own, and the indentation
        ' inside them is cosmetic.
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        ' Every select item up to the checksum must end in a comma and the checksum must not, so
        ' keep that pattern when inserting or removing a column or the statement will fail to
        ' parse. Columns come back in the order listed, so this list, not the table, fixes the
        ' shape of the result.
        sql.AppendLine("       EmpresaUsuaria.Cd_AtividadeEconomica, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_BancoEmissaoBoleta,")
        sql.AppendLine("       EmpresaUsuaria.Cd_ContaContAcreFatura, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_ContaContDesFatura,")
        sql.AppendLine("       EmpresaUsuaria.Cd_ContaContJurosRecebidos, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialEstoque,")
        sql.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialInadiplencia, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_ContaGerencialTaxaVendaComCartao,")
        sql.AppendLine("       EmpresaUsuaria.Cd_ContaPerdaEvaporacao, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_Crc,")
        sql.AppendLine("       EmpresaUsuaria.Cd_FornecedorContador, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_FornecedorEscritorioContabilidade,")
        sql.AppendLine("       EmpresaUsuaria.Cd_GrupoClientePadrao, ")
        ' Cd_PessoaUsuaria is returned here and is also the column used by the join on Pessoa and
        ' by the optional filter below.
        sql.AppendLine("       EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       EmpresaUsuaria.No_OpcaoTributacaoReceitaFederal, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoCartaFrete,")
        sql.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoVale, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_TipoContaAReceberFaturamentoVendaCartao,")
        sql.AppendLine("       EmpresaUsuaria.Cd_TipoLanCCBancariaDeposito, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_TipoNfFaturamento,")
        sql.AppendLine("       EmpresaUsuaria.Cd_TipoRecebimentoChequeTroco, ")
        sql.AppendLine("       EmpresaUsuaria.Ds_MensagemFatura,")
        sql.AppendLine("       EmpresaUsuaria.Ds_MensagemPDV, ")
        sql.AppendLine("       EmpresaUsuaria.Ds_ObservacaoChequeEmitido,")
        sql.AppendLine("       EmpresaUsuaria.Ds_PerfilSped, ")
        sql.AppendLine("       EmpresaUsuaria.Ds_ReceitaPadraoCofinsM605,")
        sql.AppendLine("       EmpresaUsuaria.Ds_ReceitaPadraoPisM205, ")
        sql.AppendLine("       EmpresaUsuaria.Ds_TextoFinalCF,")
        sql.AppendLine("       EmpresaUsuaria.Ds_TituloColunaResumoRecebimentosCaixa, ")
        sql.AppendLine("       EmpresaUsuaria.Dt_InicialContEstoque,")
        sql.AppendLine("       EmpresaUsuaria.Dt_InicioControleAtivoPassivoEmContaGerencial, ")
        sql.AppendLine("       EmpresaUsuaria.Dt_UltimaRotinaDiaria,")
        sql.AppendLine("       EmpresaUsuaria.Dt_UltimoFechamento, ")
        sql.AppendLine("       EmpresaUsuaria.Dt_UltimoFechamentoFiscal,")
        sql.AppendLine("       EmpresaUsuaria.Dt_UltimoVerificacaoAbastecimentoRemanescente, ")
        sql.AppendLine("       EmpresaUsuaria.Fl_BloqAutCredito,")
        sql.AppendLine("       EmpresaUsuaria.Fl_CanCredito, ")
        sql.AppendLine("       EmpresaUsuaria.Fl_CarCob1,")
        sql.AppendLine("       EmpresaUsuaria.Fl_CarCob2, ")
        sql.AppendLine("       EmpresaUsuaria.Fl_CarCob3,")
        sql.AppendLine("       EmpresaUsuaria.Fl_EmitirNfServicosDeCupom, ")
        sql.AppendLine("       EmpresaUsuaria.Fl_ImpNfFechamento,")
        sql.AppendLine("       EmpresaUsuaria.Fl_ProAdmCobranca, ")
        sql.AppendLine("       EmpresaUsuaria.Fl_SempreConsultarCheque,")
        sql.AppendLine("       EmpresaUsuaria.Ic_AceitarChClienteCreditoADefinir, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_AceitarChClienteNaoAutorizado,")
        sql.AppendLine("       EmpresaUsuaria.Ic_AceitarChPreClienteNaoCadastrado, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_AceitarClienteSemCpfOuCnpj,")
        sql.AppendLine("       EmpresaUsuaria.Ic_AceitarEstoqueNegativoNoFechamentoFiscal, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_AutoConciliarLancamentoCaixaGeralNaInclusao,")
        sql.AppendLine("       EmpresaUsuaria.Ic_AvisarQuandoBaixarAbastAntesAberCaixa, ")
        sql.AppendLine("       EmpresaUsuaria.No_ModoSangriaEmAcertoAbastecimento,")
        sql.AppendLine("       EmpresaUsuaria.No_ModoEmissaoAutomaticaAbastecimentoPendente, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_BaixarAbastecimentosPafEcf,")
        sql.AppendLine("       EmpresaUsuaria.Ic_BloquearVendaQuandoEstoqueForNegativo, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_BucarClienteQuandoInformarPlaca,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ConcederBrindeSomente1VezParaVeiculoNoDia, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ConfirmarAntesEmitirSegundaViaCupom,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ConfirmarDiferencaGtEcfEmCupons, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ControlarAtivoPassivoEmContaGerencial,")
        sql.AppendLine("       EmpresaUsuaria.Ic_DetalharRecebimentosFechamentoCaixa, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_EmitirNotaFiscalComValorLiquido,")
        sql.AppendLine("       EmpresaUsuaria.Ic_EmpresaPagaComissao, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExigidoPAFECF,")
        sql.AppendLine("       EmpresaUsuaria.No_RegraEmissaoVendaCaixa, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExigirDigitacaoContasAPagarNotaEntrada,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExigirDigitacaoContrapartidaDespesa, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExigirHodometroNaVenda,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExigirInclusaoDeDespesaCompraConsumo, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExportaNotaConsumoPisCofins,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExportarItemNfeModelo55DeFaturamentoParaSped, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_FazerSangriaDeDinheiroPorLancamento,")
        sql.AppendLine("       EmpresaUsuaria.Ic_FecharCaixaAposReducaoZ, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ForcarEanProdutoQuandoCadastrado,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ImprimirCFComPrecoLiquido, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_IncluirSTNoRegistro54DoSintegra,")
        sql.AppendLine("       EmpresaUsuaria.Ic_LancarInadiplenciaPerdidaNoFechamentoDiario, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro,")
        sql.AppendLine("       EmpresaUsuaria.Ic_MostrarOpcaoLiberacaoBicoNoPDV, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_MostrarVencimentoImpressaoCF,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitidoAjustarRecebimentoPorValor,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirAjusteEstoquePorInventario, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirDataFuturaCaixaGeral,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirDescontoCF, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirDescontoItemCF,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirGerarSintegraSemFechamentoDiario, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoContaAPagarSemContrapartida,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoManualCaixaGeral, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirLancamentoManualContaBanco,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirTransferenciaAbastecimento,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_Sincronizado,")
        sql.AppendLine("       EmpresaUsuaria.Ic_UtilizaCartaoIdentificarCliente, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_UtilizaColetaDeSangria,")
        sql.AppendLine("       EmpresaUsuaria.Ic_UtilizaTransferenciaEmbalagem, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_VerificarCheckSumNoFechamento,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirConciliacaoSeDiaFechado, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PerguntarEmitirReducaoZNoFechamentoCaixa,")
        sql.AppendLine("       EmpresaUsuaria.Nm_MensagemBoleta, ")
        sql.AppendLine("       EmpresaUsuaria.No_ChecksumPAF,")
        sql.AppendLine("       EmpresaUsuaria.No_MetodoApropriacaoCreditoPisCofins, ")
        sql.AppendLine("       EmpresaUsuaria.No_ModoControleVendaCartao,")
        sql.AppendLine("       EmpresaUsuaria.No_OpcaoGeracaoMFeMFDNaAberturaDoMes, ")
        sql.AppendLine("       EmpresaUsuaria.No_RegimeEscrituracao,")
        sql.AppendLine("       EmpresaUsuaria.No_TipoDescontoPadraoCF, ")
        sql.AppendLine("       EmpresaUsuaria.No_TipoImpressaoBoleta,")
        sql.AppendLine("       EmpresaUsuaria.No_TipoRegistroICMS, ")
        sql.AppendLine("       EmpresaUsuaria.No_TipoRelatorioAnaliticoDoCaixa,")
        sql.AppendLine("       EmpresaUsuaria.No_TipoSpedPisCofins, ")
        sql.AppendLine("       EmpresaUsuaria.No_TipoTelaInicialDeVendas,")
        sql.AppendLine("       EmpresaUsuaria.No_TipoTributacaoFederal, ")
        sql.AppendLine("       EmpresaUsuaria.No_UltimoNsuDeNfe,")
        sql.AppendLine("       EmpresaUsuaria.Qt_BloqAutCredito, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_CanCredito,")
        sql.AppendLine("       EmpresaUsuaria.Qt_CaracterPesoBalanca, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_CaractersCodigoProdutoBalanca,")
        sql.AppendLine("       EmpresaUsuaria.Qt_CaracterValorTotalBalanca, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_CarCob1,")
        sql.AppendLine("       EmpresaUsuaria.Qt_CarCob2, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_CarCob3,")
        sql.AppendLine("       EmpresaUsuaria.Qt_DiasAtrasoPermitirLibCredito, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_DiasCompensacaoChequeLimiteCredito,")
        sql.AppendLine("       EmpresaUsuaria.Qt_DiasConCobIns, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_DiasPermitidoAbrirCaixaAntigo,")
        sql.AppendLine("       EmpresaUsuaria.Qt_DiasPermitirMovimentoAposUltimoFechamento, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_DiasSemCobrarJuros,")
        sql.AppendLine("       EmpresaUsuaria.Qt_MaximaMostrarAbastecimentosPendentes, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_MaximaTransfEmbalagem,")
        sql.AppendLine("       EmpresaUsuaria.Qt_MaximoAbastecimentoPorCupom, ")
        sql.AppendLine("       EmpresaUsuaria.Qt_ProAdmCobranca,")
        sql.AppendLine("       EmpresaUsuaria.Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica, ")
        sql.AppendLine("       EmpresaUsuaria.Tx_Cofins,")
        sql.AppendLine("       EmpresaUsuaria.Tx_ComissaoPadrao, ")
        sql.AppendLine("       EmpresaUsuaria.Tx_Iss,")
        sql.AppendLine("       EmpresaUsuaria.Tx_MargemTransferenciaEmbalagemMaxima, ")
        sql.AppendLine("       EmpresaUsuaria.Tx_MargemTransferenciaEmbalagemMinima,")
        sql.AppendLine("       EmpresaUsuaria.Tx_MaxPerdaSobra, ")
        sql.AppendLine("       EmpresaUsuaria.Tx_Mora,")
        sql.AppendLine("       EmpresaUsuaria.Tx_Pis, ")
        sql.AppendLine("       EmpresaUsuaria.Vl_ChequeMaior,")
        sql.AppendLine("       EmpresaUsuaria.Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta, ")
        sql.AppendLine("       EmpresaUsuaria.Vl_DespesaBoleta,")
        sql.AppendLine("       EmpresaUsuaria.Vl_PadraoLimiteCreditoCliente, ")
        sql.AppendLine("       EmpresaUsuaria.No_ModoMostrarPendenciaNoAcertoAbastecimento,")
        sql.AppendLine("       EmpresaUsuaria.Ic_UtilizaFluxoDeCaixa, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ValidarFechamentoCartaoComCaixasNoFechamento,")
        sql.AppendLine("       EmpresaUsuaria.Ds_RNTRC, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirAlterarNotaFaturamento,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirSomenteCaixaSequencial1, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExportarNotaDeEntradaSemCredito,")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirCupomAcertadoParaClienteBloqueado, ")
        sql.AppendLine("       EmpresaUsuaria.Cd_TipoApuracaoPisCofins,")
        sql.AppendLine("       EmpresaUsuaria.Ds_SerieCertificadoNfe, ")
        sql.AppendLine("       EmpresaUsuaria.Fl_ControlarLimiteCreditoVendaCheque,")
        sql.AppendLine("       EmpresaUsuaria.No_ModoAjusteKardexComLmc, ")
        sql.AppendLine("       EmpresaUsuaria.Ic_PermitirIncluirChequeTrocoNoTroco,")
        sql.AppendLine("       EmpresaUsuaria.Ic_ExigirDataAbastecimentoIgualDataDoCaixa,")
        sql.AppendLine("       EmpresaUsuaria.Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral,")
        sql.AppendLine("       EmpresaUsuaria.Qt_AbastecimentoPorCupomEmEmissaoAutomatica,")
        sql.AppendLine("       EmpresaUsuaria.No_ModoCalcularAcumuloVeiculo,")
        sql.AppendLine("       EmpresaUsuaria.No_Atualizacao,")
        sql.AppendLine("       EmpresaUsuaria.No_BDFezAtualizacao,")

        ' Pessoa columns are unqualified in the result, so their names must stay distinct from the
        ' EmpresaUsuaria names above. A clash would produce two result columns with the same name.
        sql.AppendLine("       Pessoa.Nm_Fantasia,")
        sql.AppendLine("       Pessoa.Nm_Pessoa, ")
        sql.AppendLine("       Pessoa.Cd_CgcCpf,")
        sql.AppendLine("       Pessoa.Cd_IEstRg, ")
        sql.AppendLine("       Pessoa.Nm_EMail,")
        ' Ic_VendeCombustiveis is the only column taken from AtividadeEconomica. Because the join
        ' is inner, that join also drops any row whose activity code has no match.
        sql.AppendLine("       AtividadeEconomica.Ic_VendeCombustiveis,")
        ' BINARY_CHECKSUM(*) is computed over every column of all three joined tables, not only
        ' the listed ones. A change to any such column therefore normally changes No_CheckSum.
        ' Equal checksums do not prove equal rows, because different data can collide, and columns
        ' of noncomparable types are skipped.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        ' The NoLock hints read without taking shared locks. This query therefore does not wait
        ' for open writes, and it can return data from transactions that are not yet committed.
        sql.AppendLine("FROM   EmpresaUsuaria With (NoLock)")
        ' Inner join: an EmpresaUsuaria row appears only if its Cd_PessoaUsuaria matches an
        ' existing Pessoa.Cd_Pessoa. Otherwise the row is silently absent from the result, even
        ' when the filter names it.
        sql.AppendLine("       INNER JOIN Pessoa With (NoLock) On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        ' Likewise, a row whose Cd_AtividadeEconomica is null or unmatched is excluded. A filtered
        ' query can thus return zero rows for a code that does exist in EmpresaUsuaria.
        sql.AppendLine("       INNER JOIN AtividadeEconomica With (NoLock) On AtividadeEconomica.Cd_AtividadeEconomica = EmpresaUsuaria.Cd_AtividadeEconomica")

        ' filtroRealizado starts False and records whether WHERE has been written. The first
        ' condition opens with WHERE and any condition appended after it is joined with And. With
        ' the single condition here, the WHERE branch is the one taken.
        Dim filtroRealizado As Boolean
        ' Worked example: an argument of 0 skips this block, leaving only the SELECT and FROM
        ' lines. Every joined row is then returned, in no guaranteed order because there is no
        ' ORDER BY. An argument of 15 enters the block and appends the WHERE line and the
        ' condition.
        If CdPessoaUsuaria <> Nothing Then
            If Not filtroRealizado Then
                sql.AppendLine("WHERE    ")
                filtroRealizado = True
            Else
                ' Reached only when an earlier condition has already opened the WHERE clause.
                sql.AppendLine("         And ")
            End If
            ' The value is not concatenated into the text. The condition refers to
            ' @CdPessoaUsuaria, so the caller must add a parameter of exactly that name carrying
            ' the same value, or execution fails because the variable is undeclared. For 15, the
            ' final text ends with WHERE followed by this line, and 15 itself appears only in the
            ' parameter.
            sql.AppendLine("EmpresaUsuaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The result ends with the line break from the last AppendLine, which SQL Server ignores.
        ' Further clauses such as ORDER BY can be appended to it without adding a separator.
        Return sql.ToString
    End Function
End Class
