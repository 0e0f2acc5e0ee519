' Builds the SQL text for user records, which a data layer sends to SQL Server. One method returns
' a locked batch that hands out the next user code from the SequenciadorGeral counter. The other
' returns a SELECT of the Usuario columns, the linked employee name and a row checksum, narrowed
' by up to four optional filters. Both methods are Shared, start from a new StringBuilder and only
' return a string, so they keep no state between calls and can be called in any order. The caller
' runs the text and, for the SELECT, binds a value for each @ parameter the chosen filters write
' into it.
Partial Friend Class UsuarioDALSQL

#Region "Consultar"

    ''' <summary>
    ''' Retorna SQL para Consultar identificador da Usuario
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        ' The batch runs, in one transaction, a SELECT that reads the code and an UPDATE that advances
        ' the counter. The caller gets the code from the SELECT's result set, and the UPDATE
        ' returns no rows.
        Dim mSQL As New Text.StringBuilder

        ' The two numbers are joined as text, not added. No_Sequencial 42 and No_BD 3 give '42' +
        ' '3' = '423', converted to 423, so No_BD becomes the trailing digits of every code. If
        ' the joined text exceeds the int range (2147483647), Convert raises an error and no code
        ' is returned.
        mSQL.AppendLine("BEGIN TRANSACTION")
        ' The UPDLOCK and HOLDLOCK hints on the counter table take an update lock on the rows read
        ' and keep it until the COMMIT. A second session running this batch at the same time
        ' therefore waits at its SELECT instead of reading the same No_Sequencial. Without the
        ' hints, two callers could both read 42 and get the same code. The result is aliased
        ' No_Sequencial, so the code comes back under the counter's column name even though it is
        ' the joined value and not the raw counter.
        mSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Both tables are listed with no join condition, so each counter row is paired with every
        ' Parametro row. One code row comes back per Parametro row.
        mSQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro")
        ' If no counter row has Nm_Atributo 'Cd_Usuario', the SELECT returns no rows and the
        ' UPDATE changes nothing.
        mSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Usuario'")
        ' The UPDATE comes after the SELECT, so the code is built from the counter's value before
        ' the increment. With 42 stored, this call yields a code from 42 and leaves 43 for the
        ' next call. Putting the UPDATE first would leave 42 unused.
        mSQL.AppendLine("UPDATE SequenciadorGeral ")
        ' The increment uses the value stored in the row when the UPDATE runs, not the value the
        ' SELECT read. The lock from the SELECT is still held, so no other session can have
        ' changed the row in between, and the two values agree.
        mSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        ' This condition repeats the SELECT's filter word for word. If one were changed without
        ' the other, the batch would return a code built from one counter row while advancing a
        ' different one, and the same code could be handed out again on the next call.
        mSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Usuario'")
        ' Committing ends the transaction opened at the start and releases the locks on the
        ' counter row. The next waiting batch then reads the advanced value, 43 in the example
        ' above.
        mSQL.AppendLine("COMMIT TRANSACTION")

        ' The batch takes no parameters, so the returned text can be run as it stands.
        Return mSQL.ToString
    End Function

    ''' <summary>
    ''' Builds a SELECT over Usuario with a LEFT JOIN to Pessoa. Each argument left at its default,
    ''' 0 for the codes and an empty or blank string for the name, adds no condition, so a call with
    ''' no arguments returns every user. The argument values only decide which conditions are
    ''' written and never appear in the text, so the caller must bind the same values to the
    ''' matching parameters. Because 0 means no filter, a row whose code is 0 cannot be searched for
    ''' by that code.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0,
                                               Optional CdUsuario As Int32 = 0,
                                               Optional NmUsuario As String = "",
                                               Optional CdFuncionario As Int32 = 0) As String

        ' A new builder per call keeps one call's filters out of the next call's text.
        Dim mSQL As New Text.StringBuilder

        ' The column list does not depend on the arguments, so every call returns rows of the same
        ' shape and only the number of rows changes with the filters. Each column carries its
        ' table prefix, which keeps names unambiguous once Pessoa is joined in.
        mSQL.AppendLine("SELECT ")
        mSQL.AppendLine("       Usuario.Cd_PessoaUsuaria,")
        mSQL.AppendLine("       Usuario.Cd_Usuario,")
        mSQL.AppendLine("       Usuario.Cd_Funcionario,")
        mSQL.AppendLine("       Usuario.Ds_CriptoSenha,")
        mSQL.AppendLine("       Usuario.Fl_DescontoAbastecimento,")
        mSQL.AppendLine("       Usuario.FlCBancos_A,")
        mSQL.AppendLine("       Usuario.FlcBancos_C,")
        mSQL.AppendLine("       Usuario.FlcBancos_E,")
        mSQL.AppendLine("       Usuario.FlCBancos_I,")
        mSQL.AppendLine("       Usuario.FlMColetaDeSangria_A,")
        mSQL.AppendLine("       Usuario.FlMColetaDeSangria_C,")
        mSQL.AppendLine("       Usuario.FlMColetaDeSangria_E,")
        mSQL.AppendLine("       Usuario.FlMColetaDeSangria_I,")
        mSQL.AppendLine("       Usuario.FlCBicos_A,")
        mSQL.AppendLine("       Usuario.FlCBicos_C,")
        mSQL.AppendLine("       Usuario.FlCBicos_E,")
        mSQL.AppendLine("       Usuario.FlCBicos_I,")
        mSQL.AppendLine("       Usuario.FlcCarCob_A,")
        mSQL.AppendLine("       Usuario.FlcCarCob_C,")
        mSQL.AppendLine("       Usuario.FlcCarCob_E,")
        mSQL.AppendLine("       Usuario.FlcCarCob_I,")
        mSQL.AppendLine("       Usuario.FlCCartao_A,")
        mSQL.AppendLine("       Usuario.FlCCartao_C,")
        mSQL.AppendLine("       Usuario.FlCCartao_E,")
        mSQL.AppendLine("       Usuario.FlCCartao_I,")
        mSQL.AppendLine("       Usuario.FlCCliente_A,")
        mSQL.AppendLine("       Usuario.FlCCliente_C,")
        mSQL.AppendLine("       Usuario.FlCCliente_E,")
        mSQL.AppendLine("       Usuario.FlCCliente_I,")
        mSQL.AppendLine("       Usuario.FlcClienteCobBloq_I,")
        mSQL.AppendLine("       Usuario.FlcClienteCom_I,")
        mSQL.AppendLine("       Usuario.FlCClienteCred_I,")
        mSQL.AppendLine("       Usuario.FlCClienteLibCredito_I,")
        mSQL.AppendLine("       Usuario.FlCClienteLibVendaCupomAssinado_I,")
        mSQL.AppendLine("       Usuario.FlCConBan_A,")
        mSQL.AppendLine("       Usuario.FlCConBan_C,")
        mSQL.AppendLine("       Usuario.FlCConBan_E,")
        mSQL.AppendLine("       Usuario.FlCConBan_I,")
        mSQL.AppendLine("       Usuario.FlcCondEspecialPreco_U,")
        mSQL.AppendLine("       Usuario.FlCFornecedor_A,")
        mSQL.AppendLine("       Usuario.FlCFornecedor_C,")
        mSQL.AppendLine("       Usuario.FlCFornecedor_E,")
        mSQL.AppendLine("       Usuario.FlCFornecedor_I,")
        mSQL.AppendLine("       Usuario.FlCFuncionario_A,")
        mSQL.AppendLine("       Usuario.FlCFuncionario_C,")
        mSQL.AppendLine("       Usuario.FlCFuncionario_E,")
        mSQL.AppendLine("       Usuario.FlCFuncionario_I,")
        mSQL.AppendLine("       Usuario.FlCLiberarLimiteCreditoAcimaValorPadrao_I,")
        mSQL.AppendLine("       Usuario.FlCPonVen_A,")
        mSQL.AppendLine("       Usuario.FlCPonVen_C,")
        mSQL.AppendLine("       Usuario.FlCPonVen_E,")
        mSQL.AppendLine("       Usuario.FlCPonVen_I,")
        mSQL.AppendLine("       Usuario.FlCProdutos_A,")
        mSQL.AppendLine("       Usuario.FlCProdutos_C,")
        mSQL.AppendLine("       Usuario.FlCProdutos_E,")
        mSQL.AppendLine("       Usuario.FlCProdutos_I,")
        mSQL.AppendLine("       Usuario.FlCSecoes_A,")
        mSQL.AppendLine("       Usuario.FlCSecoes_C,")
        mSQL.AppendLine("       Usuario.FlCSecoes_E,")
        mSQL.AppendLine("       Usuario.FlCSecoes_I,")
        mSQL.AppendLine("       Usuario.FlCUsuarios_A,")
        mSQL.AppendLine("       Usuario.FlCUsuarios_C,")
        mSQL.AppendLine("       Usuario.FlCUsuarios_E,")
        mSQL.AppendLine("       Usuario.FlCUsuarios_I,")
        mSQL.AppendLine("       Usuario.FlCVeiculos_A,")
        mSQL.AppendLine("       Usuario.FlCVeiculos_C,")
        mSQL.AppendLine("       Usuario.FlCVeiculos_E,")
        mSQL.AppendLine("       Usuario.FlCVeiculos_I,")
        mSQL.AppendLine("       Usuario.FlEFaturamento_U,")
        mSQL.AppendLine("       Usuario.FlEFecDiario_A,")
        mSQL.AppendLine("       Usuario.FlEFecDiario_C,")
        mSQL.AppendLine("       Usuario.FlEFecDiario_E,")
        mSQL.AppendLine("       Usuario.FlEFecDiario_I,")
        mSQL.AppendLine("       Usuario.FlmCaixaConferencia_U,")
        mSQL.AppendLine("       Usuario.FlMCobrancas_A,")
        mSQL.AppendLine("       Usuario.FlMCobrancas_C,")
        mSQL.AppendLine("       Usuario.FlMCobrancas_E,")
        mSQL.AppendLine("       Usuario.FlMCobrancas_I,")
        mSQL.AppendLine("       Usuario.FlMConCor_A,")
        mSQL.AppendLine("       Usuario.FlMConCor_C,")
        mSQL.AppendLine("       Usuario.FlMConCor_E,")
        mSQL.AppendLine("       Usuario.FlMConCor_I,")
        mSQL.AppendLine("       Usuario.FlMConPag_A,")
        mSQL.AppendLine("       Usuario.FlMConPag_C,")
        mSQL.AppendLine("       Usuario.FlMConPag_E,")
        mSQL.AppendLine("       Usuario.FlMConPag_I,")
        mSQL.AppendLine("       Usuario.FlMContasAPagar_A,")
        mSQL.AppendLine("       Usuario.FlMContasAPagar_C,")
        mSQL.AppendLine("       Usuario.FlMContasAPagar_E,")
        mSQL.AppendLine("       Usuario.FlMContasAPagar_I,")
        mSQL.AppendLine("       Usuario.FlMContasReceberLibJuros_I,")
        mSQL.AppendLine("       Usuario.FlMCupomFiscal_A,")
        mSQL.AppendLine("       Usuario.FlMCupomFiscal_C,")
        mSQL.AppendLine("       Usuario.FlMCupomFiscal_E,")
        mSQL.AppendLine("       Usuario.FlMCupomFiscal_I,")
        mSQL.AppendLine("       Usuario.FlMDespesas_A,")
        mSQL.AppendLine("       Usuario.FlMDespesas_C,")
        mSQL.AppendLine("       Usuario.FlMDespesas_E,")
        mSQL.AppendLine("       Usuario.FlMDespesas_I,")
        mSQL.AppendLine("       Usuario.FlMEmprestimo_A,")
        mSQL.AppendLine("       Usuario.FlMEmprestimo_C,")
        mSQL.AppendLine("       Usuario.FlMEmprestimo_E,")
        mSQL.AppendLine("       Usuario.FlMEmprestimo_I,")
        mSQL.AppendLine("       Usuario.FlMFecCai_A,")
        mSQL.AppendLine("       Usuario.FlMFecCai_C,")
        mSQL.AppendLine("       Usuario.FlMFecCai_E,")
        mSQL.AppendLine("       Usuario.FlMFecCai_I,")
        mSQL.AppendLine("       Usuario.FlMLanBan_A,")
        mSQL.AppendLine("       Usuario.FlMLanBan_C,")
        mSQL.AppendLine("       Usuario.FlMLanBan_E,")
        mSQL.AppendLine("       Usuario.FlMLanBan_I,")
        mSQL.AppendLine("       Usuario.FlMLiberarChequeRestricao,")
        mSQL.AppendLine("       Usuario.FlMNotaEntrada_A,")
        mSQL.AppendLine("       Usuario.FlMNotaEntrada_C,")
        mSQL.AppendLine("       Usuario.FlMNotaEntrada_E,")
        mSQL.AppendLine("       Usuario.FlMNotaEntrada_I,")
        mSQL.AppendLine("       Usuario.FlMNotaSaida_A,")
        mSQL.AppendLine("       Usuario.FlMNotaSaida_C,")
        mSQL.AppendLine("       Usuario.FlMNotaSaida_E,")
        mSQL.AppendLine("       Usuario.FlMNotaSaida_I,")
        mSQL.AppendLine("       Usuario.FlMOS_A,")
        mSQL.AppendLine("       Usuario.FlMOS_C,")
        mSQL.AppendLine("       Usuario.FlMOS_E,")
        mSQL.AppendLine("       Usuario.FlMOS_I,")
        mSQL.AppendLine("       Usuario.FlMPagamentos_I,")
        mSQL.AppendLine("       Usuario.FlMPermitidoAfericoes,")
        mSQL.AppendLine("       Usuario.FlMPosFin_I,")
        mSQL.AppendLine("       Usuario.FlMTraEst_A,")
        mSQL.AppendLine("       Usuario.FlMTraEst_C,")
        mSQL.AppendLine("       Usuario.FlMTraEst_E,")
        mSQL.AppendLine("       Usuario.FlMTraEst_I,")
        mSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_C,")
        mSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_E,")
        mSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_I,")
        mSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_A,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelAbastecimentos,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelAfericoes,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelCaixaGeral,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelCaixasVendasRecebimentos,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelCapitalDeGiro,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelCheques,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelClientes,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelCompras,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelConciliacaoDosTanques,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelContasAPagar,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelContasAReceber,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelControleDeentradas,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelCuponsFiscais,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelDespesas,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelEstoque,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelEstoqueDeCombustiveis,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelFaturamento,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelHistoricoPrecosCombustiveis,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelInadimplencia,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelLMC,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelMovimentoDeCombustiveis,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelNotasDeEntrada,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelNotasDeSaida,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelPagamentos,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelPrecoNegociado,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelPrecos,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelPrecoVendaMargem,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelRecebimentoVendas,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelSugestaoDeCompra,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelVeiculos,")
        mSQL.AppendLine("       Usuario.FlPermitidoRelVendas,")
        mSQL.AppendLine("       Usuario.FlRBalancete_I,")
        mSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_C,")
        mSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_E,")
        mSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_I,")
        mSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_A,")
        mSQL.AppendLine("       Usuario.Ic_AlterarCaixaGeral,")
        mSQL.AppendLine("       Usuario.Ic_AlterarCartaFrete,")
        mSQL.AppendLine("       Usuario.Ic_ConsultarCaixaGeral,")
        mSQL.AppendLine("       Usuario.Ic_ConsultarCartaFrete,")
        mSQL.AppendLine("       Usuario.Ic_DefinirLimiteCredito,")
        mSQL.AppendLine("       Usuario.Ic_ExcluirCaixaGeral,")
        mSQL.AppendLine("       Usuario.Ic_ExcluirCartaFrete,")
        mSQL.AppendLine("       Usuario.Ic_IncluirCaixaGeral,")
        mSQL.AppendLine("       Usuario.Ic_IncluirCartaFrete,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoVisualizarEstoqueNoInventario,")
        mSQL.AppendLine("       Usuario.Ic_PermitirConciliarTanques,")
        mSQL.AppendLine("       Usuario.Ic_PermitirTransferirEmbalagem,")
        mSQL.AppendLine("       Usuario.Ic_PermitirVerAbastecimentoOutrosNoPDV,")
        mSQL.AppendLine("       Usuario.Ic_Sincronizado,")
        ' Nm_Usuario is returned as stored. Only the name filter further down upper-cases it, so
        ' the value the caller receives keeps its original case.
        mSQL.AppendLine("       Usuario.Nm_Usuario,")
        mSQL.AppendLine("       Usuario.No_NivelAcessoUsuario,")
        mSQL.AppendLine("       Usuario.Tx_MaximoDescontoCF,")
        mSQL.AppendLine("       Usuario.Tx_MaximoDescontoItemCF,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoConciliarCaixaGeral,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoDesconciliarCaixaGeral,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoConciliarBanco,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoDesconciliarBanco,")
        mSQL.AppendLine("       Usuario.Ic_PermitirLancarOutrosDebitosEOutrosCreditos,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoCorrigirValorDasSangrias,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv,")
        mSQL.AppendLine("       Usuario.FlMEntregador_C,")
        mSQL.AppendLine("       Usuario.FlMEntregador_E,")
        mSQL.AppendLine("       Usuario.FlMEntregador_I,")
        mSQL.AppendLine("       Usuario.FlMEntregador_A,")
        mSQL.AppendLine("       Usuario.Ic_AndamentoPedido,")
        mSQL.AppendLine("       Usuario.Ic_ParametroFidelidade,")
        mSQL.AppendLine("       Usuario.Ic_RegraPontuacao_I,")
        mSQL.AppendLine("       Usuario.Ic_RegraPontuacao_A,")
        mSQL.AppendLine("       Usuario.Ic_RegraPontuacao_C,")
        mSQL.AppendLine("       Usuario.Ic_RegraPontuacao_E,")
        mSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_I,")
        mSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_A,")
        mSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_C,")
        mSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_E,")
        mSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_I,")
        mSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_A,")
        mSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_C,")
        mSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_E,")
        mSQL.AppendLine("       Usuario.Ic_PontosFidelidade_I,")
        mSQL.AppendLine("       Usuario.Ic_PontosFidelidade_A,")
        mSQL.AppendLine("       Usuario.Ic_PontosFidelidade_C,")
        mSQL.AppendLine("       Usuario.Ic_PontosFidelidade_E,")
        mSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_I,")
        mSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_A,")
        mSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_C,")
        mSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_E,")
        mSQL.AppendLine("       Usuario.Ic_Brinde_I,")
        mSQL.AppendLine("       Usuario.Ic_Brinde_A,")
        mSQL.AppendLine("       Usuario.Ic_Brinde_C,")
        mSQL.AppendLine("       Usuario.Ic_Brinde_E,")
        mSQL.AppendLine("       Usuario.Ds_VariavelDeAmbiente,")
        mSQL.AppendLine("       Usuario.Ic_Abastecimento_C,")
        mSQL.AppendLine("       Usuario.Ic_Adquirente_A,")
        mSQL.AppendLine("       Usuario.Ic_Adquirente_C,")
        mSQL.AppendLine("       Usuario.Ic_Adquirente_E,")
        mSQL.AppendLine("       Usuario.Ic_Adquirente_I,")
        mSQL.AppendLine("       Usuario.Ic_ChequeTroco_A,")
        mSQL.AppendLine("       Usuario.Ic_ChequeTroco_C,")
        mSQL.AppendLine("       Usuario.Ic_ChequeTroco_E,")
        mSQL.AppendLine("       Usuario.Ic_ChequeTroco_I,")
        mSQL.AppendLine("       Usuario.Ic_ConciliacaoCartao_A,")
        mSQL.AppendLine("       Usuario.Ic_ConciliacaoCartao_C,")
        mSQL.AppendLine("       Usuario.Ic_Ctrc_A,")
        mSQL.AppendLine("       Usuario.Ic_Ctrc_C,")
        mSQL.AppendLine("       Usuario.Ic_Ctrc_E,")
        mSQL.AppendLine("       Usuario.Ic_Ctrc_I,")
        mSQL.AppendLine("       Usuario.Ic_Deposito_A,")
        mSQL.AppendLine("       Usuario.Ic_Deposito_C,")
        mSQL.AppendLine("       Usuario.Ic_Deposito_E,")
        mSQL.AppendLine("       Usuario.Ic_Deposito_I,")
        mSQL.AppendLine("       Usuario.Ic_Estoque_C,")
        mSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_A,")
        mSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_C,")
        mSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_E,")
        mSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_I,")
        mSQL.AppendLine("       Usuario.Ic_ExportacaoArquivoFiscal,")
        mSQL.AppendLine("       Usuario.Ic_FolhaPagamento_A,")
        mSQL.AppendLine("       Usuario.Ic_FolhaPagamento_C,")
        mSQL.AppendLine("       Usuario.Ic_FolhaPagamento_E,")
        mSQL.AppendLine("       Usuario.Ic_FolhaPagamento_I,")
        mSQL.AppendLine("       Usuario.Ic_GradeComissao_A,")
        mSQL.AppendLine("       Usuario.Ic_GradeComissao_C,")
        mSQL.AppendLine("       Usuario.Ic_Haver_C,")
        mSQL.AppendLine("       Usuario.Ic_Inadimplencia_C,")
        mSQL.AppendLine("       Usuario.Ic_InformacoesGerenciaisEResultado,")
        mSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_A,")
        mSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_C,")
        mSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_E,")
        mSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_I,")
        mSQL.AppendLine("       Usuario.Ic_MovimentoCombustivel_C,")
        mSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_A,")
        mSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_C,")
        mSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_E,")
        mSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_I,")
        mSQL.AppendLine("       Usuario.Ic_Pagamento_C,")
        mSQL.AppendLine("       Usuario.Ic_Preco_C,")
        mSQL.AppendLine("       Usuario.Ic_Recebimento_C,")
        mSQL.AppendLine("       Usuario.Ic_Receita_A,")
        mSQL.AppendLine("       Usuario.Ic_Receita_C,")
        mSQL.AppendLine("       Usuario.Ic_Receita_E,")
        mSQL.AppendLine("       Usuario.Ic_Receita_I,")
        mSQL.AppendLine("       Usuario.Ic_ResgateCheque_A,")
        mSQL.AppendLine("       Usuario.Ic_ResgateCheque_C,")
        mSQL.AppendLine("       Usuario.Ic_ResgateCheque_E,")
        mSQL.AppendLine("       Usuario.Ic_ResgateCheque_I,")
        mSQL.AppendLine("       Usuario.Ic_Resultado_C,")
        mSQL.AppendLine("       Usuario.Ic_Saque_A,")
        mSQL.AppendLine("       Usuario.Ic_Saque_C,")
        mSQL.AppendLine("       Usuario.Ic_Saque_E,")
        mSQL.AppendLine("       Usuario.Ic_Saque_I,")
        mSQL.AppendLine("       Usuario.Qt_MaximoDiasPermitidoGerarNfeDeNfce,")
        mSQL.AppendLine("       Usuario.Ic_IncluirFechamentoCartao,")
        mSQL.AppendLine("       Usuario.Ic_AlterarFechamentoCartao,")
        mSQL.AppendLine("       Usuario.Ic_ConsultarFechamentoCartao,")
        mSQL.AppendLine("       Usuario.Ic_ExcluirFechamentoCartao,")
        mSQL.AppendLine("       Usuario.Ic_ExcluirItemDeNfce,")
        mSQL.AppendLine("       Usuario.Ic_CancelarNfce,")
        mSQL.AppendLine("       Usuario.Ic_InutilizarNfce,")
        mSQL.AppendLine("       Usuario.Ic_PermitidoInformarDataAberturaCaixaNoGerencial,")
        ' The employee name is taken from the Pessoa row whose Cd_Pessoa equals the user's
        ' Cd_Funcionario and is renamed Nm_Funcionario in the result. Apart from the checksum, it
        ' is the only column not read from Usuario.
        mSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
        ' BINARY_CHECKSUM(*) is computed over the row's columns. A row changed between two reads
        ' will usually give a different No_CheckSum, but different rows can produce the same
        ' value, so equal checksums do not prove equal data.
        mSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' The checksum line above is the only column line without a trailing comma, which is what
        ' lets FROM follow it. A column added after the checksum needs a comma put on that line
        ' first.
        mSQL.AppendLine("FROM   Usuario")
        ' LEFT JOIN keeps users whose Cd_Funcionario matches no Pessoa row. For them
        ' Nm_Funcionario comes back NULL instead of the user being dropped.
        mSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Usuario.Cd_Funcionario")

        ' Starts False. The first active filter writes WHERE and sets it, and each later filter
        ' writes And first. The four blocks can be reordered or extended only if each one keeps
        ' this check.
        Dim mTemFiltro As Boolean

        ' The blocks run in a fixed order, but that order only sets the order of the conditions in
        ' the text, not the result, since they are always joined with And. Every condition names a
        ' Usuario column, so the filters never drop a user because of the LEFT JOIN.
        If CdPessoaUsuaria <> 0 Then
            If Not mTemFiltro Then
                ' WHERE goes on its own line and the condition on the next. The line break from
                ' AppendLine separates them, so the keyword and the condition never run together.
                mSQL.AppendLine("WHERE    ")
                mTemFiltro = True
            Else
                mSQL.AppendLine("         And ")
            End If
            ' Only the placeholder is written. The value reaches the server through the
            ' @CdPessoaUsuaria parameter that the caller binds.
            mSQL.AppendLine("Usuario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' This block is reached whether or not the first one wrote WHERE, so it must check the
        ' flag instead of assuming either keyword.
        If CdUsuario <> 0 Then
            If Not mTemFiltro Then
                mSQL.AppendLine("WHERE    ")
                ' The flag is set here only when CdPessoaUsuaria was 0. This block then opens the
                ' WHERE clause, and any later block adds And.
                mTemFiltro = True
            Else
                ' For example, CdPessoaUsuaria 7 and CdUsuario 12 give the lines WHERE,
                ' Usuario.Cd_PessoaUsuaria=@CdPessoaUsuaria, And, Usuario.Cd_Usuario=@CdUsuario,
                ' so a row must match both codes.
                mSQL.AppendLine("         And ")
            End If
            mSQL.AppendLine("Usuario.Cd_Usuario=@CdUsuario")
        End If

        ' Trim only decides whether a name was given, so a name of spaces alone adds no condition.
        ' NmUsuario must not be Nothing, since Trim is called on it.
        If NmUsuario.Trim <> "" Then
            ' Nothing from NmUsuario goes into the text, so the value bound to @NmUsuario is
            ' matched exactly as given. For example, a user stored as 'Ana Lima' becomes 'ANA
            ' LIMA' in the comparison, so a bound 'ANA%' matches it.
            If Not mTemFiltro Then
                mSQL.AppendLine("WHERE    ")
                mTemFiltro = True
            Else
                mSQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, and the pattern is used as given with no wildcards
            ' added. A lower-case pattern can miss under a case-sensitive collation, and a partial
            ' match needs the caller to include % in @NmUsuario.
            mSQL.AppendLine("Upper(Usuario.Nm_Usuario) Like @NmUsuario")
        End If

        ' A user that passes this filter can still come back with a NULL Nm_Funcionario when no
        ' Pessoa row has that code, since the condition is on Usuario and not on Pessoa.
        If CdFuncionario <> 0 Then
            If Not mTemFiltro Then
                mSQL.AppendLine("WHERE    ")
                ' This branch runs only when all three earlier arguments were at their defaults,
                ' so this filter is the sole condition.
                mTemFiltro = True
            Else
                mSQL.AppendLine("         And ")
            End If
            ' This is the last block, so whatever it appends ends the statement, and nothing
            ' follows the WHERE clause.
            mSQL.AppendLine("Usuario.Cd_Funcionario=@CdFuncionario")
        End If

        ' No ORDER BY is added, so the order of the returned rows is left to the server and can
        ' differ between runs.
        Return mSQL.ToString
    End Function


#End Region

End Class
