' Builds, as plain text, the SQL Server query that reads rows of the Usuario table with their flag
' and setting columns, the name of the linked Pessoa, and a row checksum. The single shared
' function appends fixed column lines to a StringBuilder. It then adds WHERE conditions only for
' the key arguments that are nonzero, so one routine serves both full listings and lookups by one
' or both keys. Filter values are never placed in the text. The conditions reference
' @CdPessoaUsuaria and @CdUsuario, so whoever executes the string must add parameters with those
' exact names for each nonzero argument. The function reads no shared state and needs no prior
' call.
Imports System.Text
Partial Class UsuarioDALSQL

#Region "SELECT"

    ''' <summary>
    ''' Monta o código do SELECT
    ''' </summary>
    ''' <returns>String com o código do SELECT</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdUsuario As Integer) As String

        ' The builder holds the query as it grows. Every piece is added with AppendLine, so each
        ' column and clause ends with a line break and no spacing has to be managed between
        ' pieces.
        Dim sbSQL As StringBuilder

        sbSQL = New StringBuilder

        ' The With block makes each .AppendLine below target sbSQL. The order of calls is the
        ' order of the text, so SELECT, the column list, FROM, the join and the filters must stay
        ' in this sequence for the statement to parse.
        With sbSQL
            .AppendLine("SELECT ")

            ' Every Usuario column is qualified with the table name because Pessoa is joined
            ' below, and an unqualified name that also exists in Pessoa would make the query
            ' ambiguous. The column order here is the order of fields in each returned row, which
            ' matters to any reader that uses positions rather than names.
            .AppendLine("       Usuario.Cd_PessoaUsuaria,")
            .AppendLine("       Usuario.Cd_Usuario,")
            .AppendLine("       Usuario.Cd_Funcionario,")
            .AppendLine("       Usuario.Ds_CriptoSenha,")
            .AppendLine("       Usuario.Fl_DescontoAbastecimento,")
            ' Many columns come in groups that share a stem and differ only in the suffix _A, _C,
            ' _E or _I. When adding a column to a group, keep the Usuario prefix and the trailing
            ' comma like its neighbours.
            .AppendLine("       Usuario.FlCBancos_A,")
            .AppendLine("       Usuario.FlcBancos_C,")
            .AppendLine("       Usuario.FlcBancos_E,")
            .AppendLine("       Usuario.FlCBancos_I,")
            .AppendLine("       Usuario.FlMColetaDeSangria_A,")
            .AppendLine("       Usuario.FlMColetaDeSangria_C,")
            .AppendLine("       Usuario.FlMColetaDeSangria_E,")
            .AppendLine("       Usuario.FlMColetaDeSangria_I,")
            .AppendLine("       Usuario.FlCBicos_A,")
            .AppendLine("       Usuario.FlCBicos_C,")
            .AppendLine("       Usuario.FlCBicos_E,")
            .AppendLine("       Usuario.FlCBicos_I,")
            .AppendLine("       Usuario.FlcCarCob_A,")
            .AppendLine("       Usuario.FlcCarCob_C,")
            .AppendLine("       Usuario.FlcCarCob_E,")
            .AppendLine("       Usuario.FlcCarCob_I,")
            .AppendLine("       Usuario.FlCCartao_A,")
            .AppendLine("       Usuario.FlCCartao_C,")
            .AppendLine("       Usuario.FlCCartao_E,")
            .AppendLine("       Usuario.FlCCartao_I,")
            .AppendLine("       Usuario.FlCCliente_A,")
            .AppendLine("       Usuario.FlCCliente_C,")
            .AppendLine("       Usuario.FlCCliente_E,")
            .AppendLine("       Usuario.FlCCliente_I,")
            ' Some stems appear here with a single suffix only. Each line is an independent
            ' column, so nothing in the query requires a group to be complete.
            .AppendLine("       Usuario.FlcClienteCobBloq_I,")
            .AppendLine("       Usuario.FlcClienteCom_I,")
            .AppendLine("       Usuario.FlCClienteCred_I,")
            .AppendLine("       Usuario.FlCClienteLibCredito_I,")
            .AppendLine("       Usuario.FlCClienteLibVendaCupomAssinado_I,")
            .AppendLine("       Usuario.FlCConBan_A,")
            .AppendLine("       Usuario.FlCConBan_C,")
            .AppendLine("       Usuario.FlCConBan_E,")
            .AppendLine("       Usuario.FlCConBan_I,")
            .AppendLine("       Usuario.FlcCondEspecialPreco_U,")
            .AppendLine("       Usuario.FlCFornecedor_A,")
            .AppendLine("       Usuario.FlCFornecedor_C,")
            .AppendLine("       Usuario.FlCFornecedor_E,")
            .AppendLine("       Usuario.FlCFornecedor_I,")
            .AppendLine("       Usuario.FlCFuncionario_A,")
            .AppendLine("       Usuario.FlCFuncionario_C,")
            .AppendLine("       Usuario.FlCFuncionario_E,")
            .AppendLine("       Usuario.FlCFuncionario_I,")
            .AppendLine("       Usuario.FlCLiberarLimiteCreditoAcimaValorPadrao_I,")
            .AppendLine("       Usuario.FlCPonVen_A,")
            .AppendLine("       Usuario.FlCPonVen_C,")
            .AppendLine("       Usuario.FlCPonVen_E,")
            .AppendLine("       Usuario.FlCPonVen_I,")
            .AppendLine("       Usuario.FlCProdutos_A,")
            .AppendLine("       Usuario.FlCProdutos_C,")
            .AppendLine("       Usuario.FlCProdutos_E,")
            .AppendLine("       Usuario.FlCProdutos_I,")
            .AppendLine("       Usuario.FlCSecoes_A,")
            .AppendLine("       Usuario.FlCSecoes_C,")
            .AppendLine("       Usuario.FlCSecoes_E,")
            .AppendLine("       Usuario.FlCSecoes_I,")
            .AppendLine("       Usuario.FlCUsuarios_A,")
            .AppendLine("       Usuario.FlCUsuarios_C,")
            .AppendLine("       Usuario.FlCUsuarios_E,")
            .AppendLine("       Usuario.FlCUsuarios_I,")
            .AppendLine("       Usuario.FlCVeiculos_A,")
            .AppendLine("       Usuario.FlCVeiculos_C,")
            .AppendLine("       Usuario.FlCVeiculos_E,")
            .AppendLine("       Usuario.FlCVeiculos_I,")
            .AppendLine("       Usuario.FlEFaturamento_U,")
            .AppendLine("       Usuario.FlEFecDiario_A,")
            .AppendLine("       Usuario.FlEFecDiario_C,")
            .AppendLine("       Usuario.FlEFecDiario_E,")
            .AppendLine("       Usuario.FlEFecDiario_I,")
            .AppendLine("       Usuario.FlmCaixaConferencia_U,")
            .AppendLine("       Usuario.FlMCobrancas_A,")
            .AppendLine("       Usuario.FlMCobrancas_C,")
            .AppendLine("       Usuario.FlMCobrancas_E,")
            .AppendLine("       Usuario.FlMCobrancas_I,")
            .AppendLine("       Usuario.FlMConCor_A,")
            .AppendLine("       Usuario.FlMConCor_C,")
            .AppendLine("       Usuario.FlMConCor_E,")
            .AppendLine("       Usuario.FlMConCor_I,")
            .AppendLine("       Usuario.FlMConPag_A,")
            .AppendLine("       Usuario.FlMConPag_C,")
            .AppendLine("       Usuario.FlMConPag_E,")
            .AppendLine("       Usuario.FlMConPag_I,")
            .AppendLine("       Usuario.FlMContasAPagar_A,")
            .AppendLine("       Usuario.FlMContasAPagar_C,")
            .AppendLine("       Usuario.FlMContasAPagar_E,")
            .AppendLine("       Usuario.FlMContasAPagar_I,")
            .AppendLine("       Usuario.FlMContasReceberLibJuros_I,")
            .AppendLine("       Usuario.FlMCupomFiscal_A,")
            .AppendLine("       Usuario.FlMCupomFiscal_C,")
            .AppendLine("       Usuario.FlMCupomFiscal_E,")
            .AppendLine("       Usuario.FlMCupomFiscal_I,")
            .AppendLine("       Usuario.FlMDespesas_A,")
            .AppendLine("       Usuario.FlMDespesas_C,")
            .AppendLine("       Usuario.FlMDespesas_E,")
            .AppendLine("       Usuario.FlMDespesas_I,")
            .AppendLine("       Usuario.FlMEmprestimo_A,")
            .AppendLine("       Usuario.FlMEmprestimo_C,")
            .AppendLine("       Usuario.FlMEmprestimo_E,")
            .AppendLine("       Usuario.FlMEmprestimo_I,")
            .AppendLine("       Usuario.FlMFecCai_A,")
            .AppendLine("       Usuario.FlMFecCai_C,")
            .AppendLine("       Usuario.FlMFecCai_E,")
            .AppendLine("       Usuario.FlMFecCai_I,")
            .AppendLine("       Usuario.FlMLanBan_A,")
            .AppendLine("       Usuario.FlMLanBan_C,")
            .AppendLine("       Usuario.FlMLanBan_E,")
            .AppendLine("       Usuario.FlMLanBan_I,")
            ' Columns without a suffix, like this one, sit among the grouped ones. Their position
            ' affects only the field order of the result, not the filters or the join.
            .AppendLine("       Usuario.FlMLiberarChequeRestricao,")
            .AppendLine("       Usuario.FlMNotaEntrada_A,")
            .AppendLine("       Usuario.FlMNotaEntrada_C,")
            .AppendLine("       Usuario.FlMNotaEntrada_E,")
            .AppendLine("       Usuario.FlMNotaEntrada_I,")
            .AppendLine("       Usuario.FlMNotaSaida_A,")
            .AppendLine("       Usuario.FlMNotaSaida_C,")
            .AppendLine("       Usuario.FlMNotaSaida_E,")
            .AppendLine("       Usuario.FlMNotaSaida_I,")
            .AppendLine("       Usuario.FlMOS_A,")
            .AppendLine("       Usuario.FlMOS_C,")
            .AppendLine("       Usuario.FlMOS_E,")
            .AppendLine("       Usuario.FlMOS_I,")
            .AppendLine("       Usuario.FlMPagamentos_I,")
            .AppendLine("       Usuario.FlMPermitidoAfericoes,")
            .AppendLine("       Usuario.FlMPosFin_I,")
            .AppendLine("       Usuario.FlMTraEst_A,")
            .AppendLine("       Usuario.FlMTraEst_C,")
            .AppendLine("       Usuario.FlMTraEst_E,")
            .AppendLine("       Usuario.FlMTraEst_I,")
            .AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_C,")
            .AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_E,")
            .AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_I,")
            .AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_A,")
            ' The FlPermitidoRel columns are all single columns. Inserting or removing one only
            ' shifts the positions of the fields after it.
            .AppendLine("       Usuario.FlPermitidoRelAbastecimentos,")
            .AppendLine("       Usuario.FlPermitidoRelAfericoes,")
            .AppendLine("       Usuario.FlPermitidoRelCaixaGeral,")
            .AppendLine("       Usuario.FlPermitidoRelCaixasVendasRecebimentos,")
            .AppendLine("       Usuario.FlPermitidoRelCapitalDeGiro,")
            .AppendLine("       Usuario.FlPermitidoRelCheques,")
            .AppendLine("       Usuario.FlPermitidoRelClientes,")
            .AppendLine("       Usuario.FlPermitidoRelCompras,")
            .AppendLine("       Usuario.FlPermitidoRelConciliacaoDosTanques,")
            .AppendLine("       Usuario.FlPermitidoRelContasAPagar,")
            .AppendLine("       Usuario.FlPermitidoRelContasAReceber,")
            .AppendLine("       Usuario.FlPermitidoRelControleDeentradas,")
            .AppendLine("       Usuario.FlPermitidoRelCuponsFiscais,")
            .AppendLine("       Usuario.FlPermitidoRelDespesas,")
            .AppendLine("       Usuario.FlPermitidoRelEstoque,")
            .AppendLine("       Usuario.FlPermitidoRelEstoqueDeCombustiveis,")
            .AppendLine("       Usuario.FlPermitidoRelFaturamento,")
            .AppendLine("       Usuario.FlPermitidoRelHistoricoPrecosCombustiveis,")
            .AppendLine("       Usuario.FlPermitidoRelInadimplencia,")
            .AppendLine("       Usuario.FlPermitidoRelLMC,")
            .AppendLine("       Usuario.FlPermitidoRelMovimentoDeCombustiveis,")
            .AppendLine("       Usuario.FlPermitidoRelNotasDeEntrada,")
            .AppendLine("       Usuario.FlPermitidoRelNotasDeSaida,")
            .AppendLine("       Usuario.FlPermitidoRelPagamentos,")
            .AppendLine("       Usuario.FlPermitidoRelPrecoNegociado,")
            .AppendLine("       Usuario.FlPermitidoRelPrecos,")
            .AppendLine("       Usuario.FlPermitidoRelPrecoVendaMargem,")
            .AppendLine("       Usuario.FlPermitidoRelRecebimentoVendas,")
            .AppendLine("       Usuario.FlPermitidoRelSugestaoDeCompra,")
            .AppendLine("       Usuario.FlPermitidoRelVeiculos,")
            .AppendLine("       Usuario.FlPermitidoRelVendas,")
            .AppendLine("       Usuario.FlRBalancete_I,")
            .AppendLine("       Usuario.FlMInventarioDeEstoque_C,")
            .AppendLine("       Usuario.FlMInventarioDeEstoque_E,")
            .AppendLine("       Usuario.FlMInventarioDeEstoque_I,")
            .AppendLine("       Usuario.FlMInventarioDeEstoque_A,")
            ' Ic_ columns are read exactly like the Fl columns above. The query applies no
            ' conversion, so each field arrives with whatever type the Usuario table defines for
            ' it.
            .AppendLine("       Usuario.Ic_AlterarCaixaGeral,")
            .AppendLine("       Usuario.Ic_AlterarCartaFrete,")
            .AppendLine("       Usuario.Ic_ConsultarCaixaGeral,")
            .AppendLine("       Usuario.Ic_ConsultarCartaFrete,")
            .AppendLine("       Usuario.Ic_DefinirLimiteCredito,")
            .AppendLine("       Usuario.Ic_ExcluirCaixaGeral,")
            .AppendLine("       Usuario.Ic_ExcluirCartaFrete,")
            .AppendLine("       Usuario.Ic_IncluirCaixaGeral,")
            .AppendLine("       Usuario.Ic_IncluirCartaFrete,")
            .AppendLine("       Usuario.Ic_PermitidoVisualizarEstoqueNoInventario,")
            .AppendLine("       Usuario.Ic_PermitirConciliarTanques,")
            .AppendLine("       Usuario.Ic_PermitirTransferirEmbalagem,")
            .AppendLine("       Usuario.Ic_PermitirVerAbastecimentoOutrosNoPDV,")
            .AppendLine("       Usuario.Ic_Sincronizado,")
            .AppendLine("       Usuario.Nm_Usuario,")
            .AppendLine("       Usuario.No_NivelAcessoUsuario,")
            ' Tx_ and Qt_ columns such as these are also returned as stored. Any range or default
            ' is left to the table definition and to the code that reads the row.
            .AppendLine("       Usuario.Tx_MaximoDescontoCF,")
            .AppendLine("       Usuario.Tx_MaximoDescontoItemCF,")
            .AppendLine("       Usuario.Ic_PermitidoConciliarCaixaGeral,")
            .AppendLine("       Usuario.Ic_PermitidoDesconciliarCaixaGeral,")
            .AppendLine("       Usuario.Ic_PermitidoConciliarBanco,")
            .AppendLine("       Usuario.Ic_PermitidoDesconciliarBanco,")
            .AppendLine("       Usuario.Ic_PermitirLancarOutrosDebitosEOutrosCreditos,")
            .AppendLine("       Usuario.Ic_PermitidoCorrigirValorDasSangrias,")
            .AppendLine("       Usuario.Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom,")
            .AppendLine("       Usuario.Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv,")
            .AppendLine("       Usuario.FlMEntregador_C,")
            .AppendLine("       Usuario.FlMEntregador_E,")
            .AppendLine("       Usuario.FlMEntregador_I,")
            .AppendLine("       Usuario.FlMEntregador_A,")
            .AppendLine("       Usuario.Ic_AndamentoPedido,")
            .AppendLine("       Usuario.Ic_ParametroFidelidade,")
            .AppendLine("       Usuario.Ic_RegraPontuacao_I,")
            .AppendLine("       Usuario.Ic_RegraPontuacao_A,")
            .AppendLine("       Usuario.Ic_RegraPontuacao_C,")
            .AppendLine("       Usuario.Ic_RegraPontuacao_E,")
            .AppendLine("       Usuario.Ic_ClienteFidelidade_I,")
            .AppendLine("       Usuario.Ic_ClienteFidelidade_A,")
            .AppendLine("       Usuario.Ic_ClienteFidelidade_C,")
            .AppendLine("       Usuario.Ic_ClienteFidelidade_E,")
            .AppendLine("       Usuario.Ic_EtiquetaRFID_I,")
            .AppendLine("       Usuario.Ic_EtiquetaRFID_A,")
            .AppendLine("       Usuario.Ic_EtiquetaRFID_C,")
            .AppendLine("       Usuario.Ic_EtiquetaRFID_E,")
            .AppendLine("       Usuario.Ic_PontosFidelidade_I,")
            .AppendLine("       Usuario.Ic_PontosFidelidade_A,")
            .AppendLine("       Usuario.Ic_PontosFidelidade_C,")
            .AppendLine("       Usuario.Ic_PontosFidelidade_E,")
            .AppendLine("       Usuario.Ic_ResgateFidelidade_I,")
            .AppendLine("       Usuario.Ic_ResgateFidelidade_A,")
            .AppendLine("       Usuario.Ic_ResgateFidelidade_C,")
            .AppendLine("       Usuario.Ic_ResgateFidelidade_E,")
            .AppendLine("       Usuario.Ic_Brinde_I,")
            .AppendLine("       Usuario.Ic_Brinde_A,")
            .AppendLine("       Usuario.Ic_Brinde_C,")
            .AppendLine("       Usuario.Ic_Brinde_E,")
            .AppendLine("       Usuario.Ds_VariavelDeAmbiente,")
            .AppendLine("       Usuario.Ic_Abastecimento_C,")
            .AppendLine("       Usuario.Ic_Adquirente_A,")
            .AppendLine("       Usuario.Ic_Adquirente_C,")
            .AppendLine("       Usuario.Ic_Adquirente_E,")
            .AppendLine("       Usuario.Ic_Adquirente_I,")
            .AppendLine("       Usuario.Ic_ChequeTroco_A,")
            .AppendLine("       Usuario.Ic_ChequeTroco_C,")
            .AppendLine("       Usuario.Ic_ChequeTroco_E,")
            .AppendLine("       Usuario.Ic_ChequeTroco_I,")
            .AppendLine("       Usuario.Ic_ConciliacaoCartao_A,")
            .AppendLine("       Usuario.Ic_ConciliacaoCartao_C,")
            .AppendLine("       Usuario.Ic_Ctrc_A,")
            .AppendLine("       Usuario.Ic_Ctrc_C,")
            .AppendLine("       Usuario.Ic_Ctrc_E,")
            .AppendLine("       Usuario.Ic_Ctrc_I,")
            .AppendLine("       Usuario.Ic_Deposito_A,")
            .AppendLine("       Usuario.Ic_Deposito_C,")
            .AppendLine("       Usuario.Ic_Deposito_E,")
            .AppendLine("       Usuario.Ic_Deposito_I,")
            .AppendLine("       Usuario.Ic_Estoque_C,")
            .AppendLine("       Usuario.Ic_EventoFolhaPagamento_A,")
            .AppendLine("       Usuario.Ic_EventoFolhaPagamento_C,")
            .AppendLine("       Usuario.Ic_EventoFolhaPagamento_E,")
            .AppendLine("       Usuario.Ic_EventoFolhaPagamento_I,")
            .AppendLine("       Usuario.Ic_ExportacaoArquivoFiscal,")
            .AppendLine("       Usuario.Ic_FolhaPagamento_A,")
            .AppendLine("       Usuario.Ic_FolhaPagamento_C,")
            .AppendLine("       Usuario.Ic_FolhaPagamento_E,")
            .AppendLine("       Usuario.Ic_FolhaPagamento_I,")
            .AppendLine("       Usuario.Ic_GradeComissao_A,")
            .AppendLine("       Usuario.Ic_GradeComissao_C,")
            .AppendLine("       Usuario.Ic_Haver_C,")
            .AppendLine("       Usuario.Ic_Inadimplencia_C,")
            .AppendLine("       Usuario.Ic_InformacoesGerenciaisEResultado,")
            .AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_A,")
            .AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_C,")
            .AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_E,")
            .AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_I,")
            .AppendLine("       Usuario.Ic_MovimentoCombustivel_C,")
            .AppendLine("       Usuario.Ic_NegociacaoPreco_A,")
            .AppendLine("       Usuario.Ic_NegociacaoPreco_C,")
            .AppendLine("       Usuario.Ic_NegociacaoPreco_E,")
            .AppendLine("       Usuario.Ic_NegociacaoPreco_I,")
            .AppendLine("       Usuario.Ic_Pagamento_C,")
            .AppendLine("       Usuario.Ic_Preco_C,")
            .AppendLine("       Usuario.Ic_Recebimento_C,")
            .AppendLine("       Usuario.Ic_Receita_A,")
            .AppendLine("       Usuario.Ic_Receita_C,")
            .AppendLine("       Usuario.Ic_Receita_E,")
            .AppendLine("       Usuario.Ic_Receita_I,")
            .AppendLine("       Usuario.Ic_ResgateCheque_A,")
            .AppendLine("       Usuario.Ic_ResgateCheque_C,")
            .AppendLine("       Usuario.Ic_ResgateCheque_E,")
            .AppendLine("       Usuario.Ic_ResgateCheque_I,")
            .AppendLine("       Usuario.Ic_Resultado_C,")
            .AppendLine("       Usuario.Ic_Saque_A,")
            .AppendLine("       Usuario.Ic_Saque_C,")
            .AppendLine("       Usuario.Ic_Saque_E,")
            .AppendLine("       Usuario.Ic_Saque_I,")
            .AppendLine("       Usuario.Qt_MaximoDiasPermitidoGerarNfeDeNfce,")
            .AppendLine("       Usuario.Ic_IncluirFechamentoCartao,")
            .AppendLine("       Usuario.Ic_AlterarFechamentoCartao,")
            .AppendLine("       Usuario.Ic_ConsultarFechamentoCartao,")
            .AppendLine("       Usuario.Ic_ExcluirFechamentoCartao,")
            .AppendLine("       Usuario.Ic_ExcluirItemDeNfce,")
            .AppendLine("       Usuario.Ic_CancelarNfce,")
            .AppendLine("       Usuario.Ic_InutilizarNfce,")
            ' This is the last Usuario column. It still ends with a comma because the joined name
            ' and the checksum follow; removing those two items would require dropping this comma.
            .AppendLine("       Usuario.Ic_PermitidoInformarDataAberturaCaixaNoGerencial,")

            ' Pessoa.Nm_Pessoa is renamed Nm_Funcionario, so the result field names the person
            ' matched through Usuario.Cd_Funcionario. Because the join is LEFT, this field is NULL
            ' when Cd_Funcionario is NULL or matches no Pessoa row, while the Usuario row is still
            ' returned.
            .AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
            ' SQL Server computes BINARY_CHECKSUM over the columns that * covers in this FROM
            ' clause and returns the value as No_CheckSum. A change in a covered column usually
            ' changes the value, but different rows can share a checksum, so equal values do not
            ' prove equal data. This is the only select item without a trailing comma because FROM
            ' comes next.
            .AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

            ' FROM and the join come after the full column list and before any WHERE text. The
            ' filter blocks below append to the end of the builder, so they rely on this clause
            ' being the last thing written before them.
            .AppendLine("FROM   Usuario")
            ' A LEFT JOIN keeps users that have no matching Pessoa. An inner join here would
            ' silently drop those users from every listing and lookup.
            .AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Usuario.Cd_Funcionario")

            ' WhereFoiInserido starts as False, the default for a local Boolean in Visual Basic.
            ' It records whether the WHERE keyword has been written, so each later condition is
            ' joined with And instead of a second WHERE.
            Dim WhereFoiInserido As Boolean
            ' A zero key means no filter on that column, so this function cannot look up a row
            ' whose key is actually 0. Negative values are nonzero and do produce a filter. The
            ' ByRef arguments are only read here, never assigned.
            If CdPessoaUsuaria <> 0 Then

                ' The same test appears in each filter block, so the choice between WHERE and And
                ' does not depend on which block runs first.
                If WhereFoiInserido = False Then
                    .AppendLine("WHERE    ")
                    WhereFoiInserido = True
                Else
                    ' The leading spaces only lay out the generated text; SQL Server ignores them.
                    .AppendLine("         And ")
                End If
                ' The value is not written into the text; @CdPessoaUsuaria is a parameter
                ' placeholder. The command that runs this string must supply a parameter of that
                ' name whenever CdPessoaUsuaria is nonzero, and the placeholder is present only in
                ' that case.
                .AppendLine("Usuario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If
            ' Worked example. With CdPessoaUsuaria = 5 and CdUsuario = 0, only the block above
            ' runs and the text ends with WHERE followed by the Cd_PessoaUsuaria condition. With 0
            ' and 7, this block finds the flag False and writes WHERE itself. With 5 and 7, it
            ' finds the flag True and writes And, giving both conditions. With 0 and 0, no WHERE
            ' is written and every Usuario row is returned.
            If CdUsuario <> 0 Then

                ' Setting the flag here keeps the pattern intact if another filter block is
                ' appended after this one.
                If WhereFoiInserido = False Then
                    .AppendLine("WHERE    ")
                    WhereFoiInserido = True
                Else
                    .AppendLine("         And ")
                End If
                ' The caller must likewise bind @CdUsuario whenever CdUsuario is nonzero. When
                ' both keys are given, a row must match both, since the conditions are combined
                ' with And.
                .AppendLine("Usuario.Cd_Usuario=@CdUsuario")
            End If

        End With

        ' The finished text is returned without being executed. No connection is opened, no
        ' parameter is added and no column name is checked here, so a misspelled column surfaces
        ' only when the caller runs the query.
        Return sbSQL.ToString

    End Function

#End Region

End Class
