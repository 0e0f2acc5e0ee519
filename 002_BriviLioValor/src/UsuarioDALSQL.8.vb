' Builds the SQL text for queries and one update against the Usuario table, each as a Friend
' Shared function that returns a fresh string and keeps no shared state. Callers run the text
' themselves and must bind the named parameters it uses, and the spelling differs by query: the
' checksum query expects @Cd_PessoaUsuaria and @Cd_Usuario, while the others expect
' @CdPessoaUsuaria, @CdUsuario, @CdFuncionario, @CdCaixa or @DsVariavelDeAmbiente. AppendLine ends
' each fragment with a line break, which keeps keywords and column names from running together
' when the fragments are joined. The queries cover a row integrity check, a lookup of the employee
' and user behind a Caixa, a permission count, and a read/write pair for a per-user environment
' text.
Imports BriviLio.Valor.Comum

Partial Class UsuarioDALSQL

      ''' <summary>
      ''' Returns one unnamed column per matching user: the stored No_ChecksumPAF minus a
      ''' BINARY_CHECKSUM that SQL Server computes over a constant plus the listed columns of the
      ''' same row. The value is zero only when the stored number equals the recomputed checksum. A
      ''' change to any listed column, including Ds_CriptoSenha, Nm_Usuario or Ic_Sincronizado,
      ''' usually gives a nonzero result. If No_ChecksumPAF is NULL, the result is NULL, and if no
      ''' user matches, no row comes back.
      ''' </summary>
      Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
            Dim vSql As New System.Text.StringBuilder
            ' The quoted literal is the first argument of BINARY_CHECKSUM, so it enters every
            ' checksum. BINARY_CHECKSUM depends on its arguments and their order, so adding,
            ' removing, reordering or renaming any argument from here to the closing parenthesis
            ' changes the result for every row.
            vSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Funcionario")
            vSql.AppendLine("      ,Ds_CriptoSenha")
            vSql.AppendLine("      ,Fl_DescontoAbastecimento")
            vSql.AppendLine("      ,FlCBancos_A")
            vSql.AppendLine("      ,FlcBancos_C")
            vSql.AppendLine("      ,FlcBancos_E")
            vSql.AppendLine("      ,FlCBancos_I")
            vSql.AppendLine("      ,FlCBicos_A")
            vSql.AppendLine("      ,FlCBicos_C")
            vSql.AppendLine("      ,FlCBicos_E")
            vSql.AppendLine("      ,FlCBicos_I")
            vSql.AppendLine("      ,FlcCarCob_A")
            vSql.AppendLine("      ,FlcCarCob_C")
            vSql.AppendLine("      ,FlcCarCob_E")
            vSql.AppendLine("      ,FlcCarCob_I")
            vSql.AppendLine("      ,FlCCartao_A")
            vSql.AppendLine("      ,FlCCartao_C")
            vSql.AppendLine("      ,FlCCartao_E")
            vSql.AppendLine("      ,FlCCartao_I")
            vSql.AppendLine("      ,FlCCliente_A")
            vSql.AppendLine("      ,FlCCliente_C")
            vSql.AppendLine("      ,FlCCliente_E")
            vSql.AppendLine("      ,FlCCliente_I")
            vSql.AppendLine("      ,FlcClienteCobBloq_I")
            vSql.AppendLine("      ,FlcClienteCom_I")
            vSql.AppendLine("      ,FlCClienteCred_I")
            vSql.AppendLine("      ,FlCClienteLibCredito_I")
            vSql.AppendLine("      ,FlCClienteLibVendaCupomAssinado_I")
            vSql.AppendLine("      ,FlCConBan_A")
            vSql.AppendLine("      ,FlCConBan_C")
            vSql.AppendLine("      ,FlCConBan_E")
            vSql.AppendLine("      ,FlCConBan_I")
            vSql.AppendLine("      ,FlcCondEspecialPreco_U")
            vSql.AppendLine("      ,FlCFornecedor_A")
            vSql.AppendLine("      ,FlCFornecedor_C")
            vSql.AppendLine("      ,FlCFornecedor_E")
            vSql.AppendLine("      ,FlCFornecedor_I")
            vSql.AppendLine("      ,FlCFuncionario_A")
            vSql.AppendLine("      ,FlCFuncionario_C")
            vSql.AppendLine("      ,FlCFuncionario_E")
            vSql.AppendLine("      ,FlCFuncionario_I")
            vSql.AppendLine("      ,FlCLiberarLimiteCreditoAcimaValorPadrao_I")
            vSql.AppendLine("      ,FlCPonVen_A")
            vSql.AppendLine("      ,FlCPonVen_C")
            vSql.AppendLine("      ,FlCPonVen_E")
            vSql.AppendLine("      ,FlCPonVen_I")
            vSql.AppendLine("      ,FlCProdutos_A")
            vSql.AppendLine("      ,FlCProdutos_C")
            vSql.AppendLine("      ,FlCProdutos_E")
            vSql.AppendLine("      ,FlCProdutos_I")
            vSql.AppendLine("      ,FlCSecoes_A")
            vSql.AppendLine("      ,FlCSecoes_C")
            vSql.AppendLine("      ,FlCSecoes_E")
            vSql.AppendLine("      ,FlCSecoes_I")
            vSql.AppendLine("      ,FlCUsuarios_A")
            vSql.AppendLine("      ,FlCUsuarios_C")
            vSql.AppendLine("      ,FlCUsuarios_E")
            vSql.AppendLine("      ,FlCUsuarios_I")
            vSql.AppendLine("      ,FlCVeiculos_A")
            vSql.AppendLine("      ,FlCVeiculos_C")
            vSql.AppendLine("      ,FlCVeiculos_E")
            vSql.AppendLine("      ,FlCVeiculos_I")
            vSql.AppendLine("      ,FlEFaturamento_U")
            vSql.AppendLine("      ,FlEFecDiario_A")
            vSql.AppendLine("      ,FlEFecDiario_C")
            vSql.AppendLine("      ,FlEFecDiario_E")
            vSql.AppendLine("      ,FlEFecDiario_I")
            vSql.AppendLine("      ,FlmCaixaConferencia_U")
            vSql.AppendLine("      ,FlMCobrancas_A")
            vSql.AppendLine("      ,FlMCobrancas_C")
            vSql.AppendLine("      ,FlMCobrancas_E")
            vSql.AppendLine("      ,FlMCobrancas_I")
            vSql.AppendLine("      ,FlMConCor_A")
            vSql.AppendLine("      ,FlMConCor_C")
            vSql.AppendLine("      ,FlMConCor_E")
            vSql.AppendLine("      ,FlMConCor_I")
            vSql.AppendLine("      ,FlMConPag_A")
            vSql.AppendLine("      ,FlMConPag_C")
            vSql.AppendLine("      ,FlMConPag_E")
            vSql.AppendLine("      ,FlMConPag_I")
            vSql.AppendLine("      ,FlMContasAPagar_A")
            vSql.AppendLine("      ,FlMContasAPagar_C")
            vSql.AppendLine("      ,FlMContasAPagar_E")
            vSql.AppendLine("      ,FlMContasAPagar_I")
            vSql.AppendLine("      ,FlMContasReceberLibJuros_I")
            vSql.AppendLine("      ,FlMCupomFiscal_A")
            vSql.AppendLine("      ,FlMCupomFiscal_C")
            vSql.AppendLine("      ,FlMCupomFiscal_E")
            vSql.AppendLine("      ,FlMCupomFiscal_I")
            vSql.AppendLine("      ,FlMDespesas_A")
            vSql.AppendLine("      ,FlMDespesas_C")
            vSql.AppendLine("      ,FlMDespesas_E")
            vSql.AppendLine("      ,FlMDespesas_I")
            vSql.AppendLine("      ,FlMEmprestimo_A")
            vSql.AppendLine("      ,FlMEmprestimo_C")
            vSql.AppendLine("      ,FlMEmprestimo_E")
            vSql.AppendLine("      ,FlMEmprestimo_I")
            vSql.AppendLine("      ,FlMFecCai_A")
            vSql.AppendLine("      ,FlMFecCai_C")
            vSql.AppendLine("      ,FlMFecCai_E")
            vSql.AppendLine("      ,FlMFecCai_I")
            vSql.AppendLine("      ,FlMLanBan_A")
            vSql.AppendLine("      ,FlMLanBan_C")
            vSql.AppendLine("      ,FlMLanBan_E")
            vSql.AppendLine("      ,FlMLanBan_I")
            ' Most permission columns come in sets ending _A, _C, _E and _I, but some, such as
            ' this one, have no suffix. Each name has to be written exactly as the table column,
            ' or the statement fails to compile on the server.
            vSql.AppendLine("      ,FlMLiberarChequeRestricao")
            vSql.AppendLine("      ,FlMNotaEntrada_A")
            vSql.AppendLine("      ,FlMNotaEntrada_C")
            vSql.AppendLine("      ,FlMNotaEntrada_E")
            vSql.AppendLine("      ,FlMNotaEntrada_I")
            vSql.AppendLine("      ,FlMNotaSaida_A")
            vSql.AppendLine("      ,FlMNotaSaida_C")
            vSql.AppendLine("      ,FlMNotaSaida_E")
            vSql.AppendLine("      ,FlMNotaSaida_I")
            vSql.AppendLine("      ,FlMOS_A")
            vSql.AppendLine("      ,FlMOS_C")
            vSql.AppendLine("      ,FlMOS_E")
            vSql.AppendLine("      ,FlMOS_I")
            vSql.AppendLine("      ,FlMPagamentos_I")
            vSql.AppendLine("      ,FlMPermitidoAfericoes")
            vSql.AppendLine("      ,FlMPosFin_I")
            vSql.AppendLine("      ,FlMTraEst_A")
            vSql.AppendLine("      ,FlMTraEst_C")
            vSql.AppendLine("      ,FlMTraEst_E")
            vSql.AppendLine("      ,FlMTraEst_I")
            vSql.AppendLine("      ,FlPermitidoRelAbastecimentos")
            vSql.AppendLine("      ,FlPermitidoRelAfericoes")
            vSql.AppendLine("      ,FlPermitidoRelCaixaGeral")
            vSql.AppendLine("      ,FlPermitidoRelCaixasVendasRecebimentos")
            vSql.AppendLine("      ,FlPermitidoRelCapitalDeGiro")
            vSql.AppendLine("      ,FlPermitidoRelCheques")
            vSql.AppendLine("      ,FlPermitidoRelClientes")
            vSql.AppendLine("      ,FlPermitidoRelCompras")
            vSql.AppendLine("      ,FlPermitidoRelConciliacaoDosTanques")
            vSql.AppendLine("      ,FlPermitidoRelContasAPagar")
            vSql.AppendLine("      ,FlPermitidoRelContasAReceber")
            vSql.AppendLine("      ,FlPermitidoRelControleDeentradas")
            vSql.AppendLine("      ,FlPermitidoRelCuponsFiscais")
            vSql.AppendLine("      ,FlPermitidoRelDespesas")
            vSql.AppendLine("      ,FlPermitidoRelEstoque")
            vSql.AppendLine("      ,FlPermitidoRelEstoqueDeCombustiveis")
            vSql.AppendLine("      ,FlPermitidoRelFaturamento")
            vSql.AppendLine("      ,FlPermitidoRelHistoricoPrecosCombustiveis")
            vSql.AppendLine("      ,FlPermitidoRelInadimplencia")
            vSql.AppendLine("      ,FlPermitidoRelLMC")
            vSql.AppendLine("      ,FlPermitidoRelMovimentoDeCombustiveis")
            vSql.AppendLine("      ,FlPermitidoRelNotasDeEntrada")
            vSql.AppendLine("      ,FlPermitidoRelNotasDeSaida")
            vSql.AppendLine("      ,FlPermitidoRelPagamentos")
            vSql.AppendLine("      ,FlPermitidoRelPrecoNegociado")
            vSql.AppendLine("      ,FlPermitidoRelPrecos")
            vSql.AppendLine("      ,FlPermitidoRelPrecoVendaMargem")
            vSql.AppendLine("      ,FlPermitidoRelRecebimentoVendas")
            vSql.AppendLine("      ,FlPermitidoRelSugestaoDeCompra")
            vSql.AppendLine("      ,FlPermitidoRelVeiculos")
            vSql.AppendLine("      ,FlPermitidoRelVendas")
            vSql.AppendLine("      ,FlRBalancete_I")
            vSql.AppendLine("      ,Ic_AlterarCaixaGeral")
            vSql.AppendLine("      ,Ic_AlterarCartaFrete")
            vSql.AppendLine("      ,Ic_ConsultarCaixaGeral")
            vSql.AppendLine("      ,Ic_ConsultarCartaFrete")
            vSql.AppendLine("      ,Ic_DefinirLimiteCredito")
            vSql.AppendLine("      ,Ic_ExcluirCaixaGeral")
            vSql.AppendLine("      ,Ic_ExcluirCartaFrete")
            vSql.AppendLine("      ,Ic_IncluirCaixaGeral")
            vSql.AppendLine("      ,Ic_IncluirCartaFrete")
            vSql.AppendLine("      ,Ic_PermitidoVisualizarEstoqueNoInventario")
            vSql.AppendLine("      ,Ic_PermitirConciliarTanques")
            vSql.AppendLine("      ,Ic_PermitirTransferirEmbalagem")
            vSql.AppendLine("      ,Ic_PermitirVerAbastecimentoOutrosNoPDV")
            ' Ic_Sincronizado is part of the checksum input, so changing only this flag on a row
            ' also makes the difference nonzero unless No_ChecksumPAF is updated with it.
            vSql.AppendLine("      ,Ic_Sincronizado")
            vSql.AppendLine("      ,Nm_Usuario")
            vSql.AppendLine("      ,Tx_MaximoDescontoCF")
            vSql.AppendLine("      ,Tx_MaximoDescontoItemCF")
            vSql.AppendLine("      ,Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv")
            vSql.AppendLine("      ,Ic_ParametroFidelidade")
            vSql.AppendLine("      ,Ic_RegraPontuacao_I")
            vSql.AppendLine("      ,Ic_RegraPontuacao_A")
            vSql.AppendLine("      ,Ic_RegraPontuacao_C")
            vSql.AppendLine("      ,Ic_RegraPontuacao_E")
            vSql.AppendLine("      ,Ic_ClienteFidelidade_I")
            vSql.AppendLine("      ,Ic_ClienteFidelidade_A")
            vSql.AppendLine("      ,Ic_ClienteFidelidade_C")
            vSql.AppendLine("      ,Ic_ClienteFidelidade_E")
            vSql.AppendLine("      ,Ic_EtiquetaRFID_I")
            vSql.AppendLine("      ,Ic_EtiquetaRFID_A")
            vSql.AppendLine("      ,Ic_EtiquetaRFID_C")
            vSql.AppendLine("      ,Ic_EtiquetaRFID_E")
            vSql.AppendLine("      ,Ic_PontosFidelidade_I")
            vSql.AppendLine("      ,Ic_PontosFidelidade_A")
            vSql.AppendLine("      ,Ic_PontosFidelidade_C")
            vSql.AppendLine("      ,Ic_PontosFidelidade_E")
            vSql.AppendLine("      ,Ic_ResgateFidelidade_I")
            vSql.AppendLine("      ,Ic_ResgateFidelidade_A")
            vSql.AppendLine("      ,Ic_ResgateFidelidade_C")
            vSql.AppendLine("      ,Ic_ResgateFidelidade_E")
            vSql.AppendLine("      ,Ic_Brinde_I")
            vSql.AppendLine("      ,Ic_Brinde_A")
            vSql.AppendLine("      ,Ic_Brinde_C")
            vSql.AppendLine("      ,Ic_Brinde_E")
            vSql.AppendLine("      ,Ic_Abastecimento_C")
            vSql.AppendLine("      ,Ic_Adquirente_A")
            vSql.AppendLine("      ,Ic_Adquirente_C")
            vSql.AppendLine("      ,Ic_Adquirente_E")
            vSql.AppendLine("      ,Ic_Adquirente_I")
            vSql.AppendLine("      ,Ic_ChequeTroco_A")
            vSql.AppendLine("      ,Ic_ChequeTroco_C")
            vSql.AppendLine("      ,Ic_ChequeTroco_E")
            vSql.AppendLine("      ,Ic_ChequeTroco_I")
            vSql.AppendLine("      ,Ic_ConciliacaoCartao_A")
            vSql.AppendLine("      ,Ic_ConciliacaoCartao_C")
            vSql.AppendLine("      ,Ic_Ctrc_A")
            vSql.AppendLine("      ,Ic_Ctrc_C")
            vSql.AppendLine("      ,Ic_Ctrc_E")
            vSql.AppendLine("      ,Ic_Ctrc_I")
            vSql.AppendLine("      ,Ic_Deposito_A")
            vSql.AppendLine("      ,Ic_Deposito_C")
            vSql.AppendLine("      ,Ic_Deposito_E")
            vSql.AppendLine("      ,Ic_Deposito_I")
            vSql.AppendLine("      ,Ic_Estoque_C")
            vSql.AppendLine("      ,Ic_EventoFolhaPagamento_A")
            vSql.AppendLine("      ,Ic_EventoFolhaPagamento_C")
            vSql.AppendLine("      ,Ic_EventoFolhaPagamento_E")
            vSql.AppendLine("      ,Ic_EventoFolhaPagamento_I")
            vSql.AppendLine("      ,Ic_ExportacaoArquivoFiscal")
            ' The trailing spaces inside this and a few later fragments are ignored by SQL, so
            ' they do not affect the checksum.
            vSql.AppendLine("      ,Ic_FolhaPagamento_A ")
            vSql.AppendLine("      ,Ic_FolhaPagamento_C ")
            vSql.AppendLine("      ,Ic_FolhaPagamento_E")
            vSql.AppendLine("      ,Ic_FolhaPagamento_I ")
            vSql.AppendLine("      ,Ic_GradeComissao_A ")
            vSql.AppendLine("      ,Ic_GradeComissao_C")
            vSql.AppendLine("      ,Ic_Haver_C")
            vSql.AppendLine("      ,Ic_Inadimplencia_C")
            vSql.AppendLine("      ,Ic_InformacoesGerenciaisEResultado")
            vSql.AppendLine("      ,Ic_LancamentoPontoProgramaFidelidade_A")
            vSql.AppendLine("      ,Ic_LancamentoPontoProgramaFidelidade_C")
            vSql.AppendLine("      ,Ic_LancamentoPontoProgramaFidelidade_E")
            vSql.AppendLine("      ,Ic_LancamentoPontoProgramaFidelidade_I")
            vSql.AppendLine("      ,Ic_MovimentoCombustivel_C")
            vSql.AppendLine("      ,Ic_NegociacaoPreco_A ")
            vSql.AppendLine("      ,Ic_NegociacaoPreco_C ")
            vSql.AppendLine("      ,Ic_NegociacaoPreco_E")
            vSql.AppendLine("      ,Ic_NegociacaoPreco_I")
            vSql.AppendLine("      ,Ic_Pagamento_C")
            vSql.AppendLine("      ,Ic_Preco_C")
            vSql.AppendLine("      ,Ic_Recebimento_C")
            vSql.AppendLine("      ,Ic_Receita_A")
            vSql.AppendLine("      ,Ic_Receita_C")
            vSql.AppendLine("      ,Ic_Receita_E")
            vSql.AppendLine("      ,Ic_Receita_I")
            vSql.AppendLine("      ,Ic_ResgateCheque_A")
            vSql.AppendLine("      ,Ic_ResgateCheque_C")
            vSql.AppendLine("      ,Ic_ResgateCheque_E")
            vSql.AppendLine("      ,Ic_ResgateCheque_I")
            vSql.AppendLine("      ,Ic_Resultado_C")
            vSql.AppendLine("      ,Ic_Saque_A")
            vSql.AppendLine("      ,Ic_Saque_C")
            vSql.AppendLine("      ,Ic_Saque_E")
            vSql.AppendLine("      ,Ic_Saque_I")
            vSql.AppendLine("      ,Ic_IncluirFechamentoCartao")
            vSql.AppendLine("      ,Ic_AlterarFechamentoCartao")
            vSql.AppendLine("      ,Ic_ConsultarFechamentoCartao")
            vSql.AppendLine("      ,Ic_ExcluirFechamentoCartao")
            vSql.AppendLine("      ,Ic_ExcluirItemDeNfce")
            vSql.AppendLine("      ,Ic_CancelarNfce")
            vSql.AppendLine("      ,Ic_InutilizarNfce")
            ' This parenthesis closes the BINARY_CHECKSUM call and not a column list.
            ' Ds_VariavelDeAmbiente is not among the arguments, so saving it with
            ' _salvarVariavelDeAmbienteDoUsuarioSQL leaves this result unchanged.
            vSql.AppendLine("      ,Ic_PermitidoInformarDataAberturaCaixaNoGerencial)")
            vSql.AppendLine("FROM   Usuario")
            ' Both keys are bound with underscore names here, unlike the other queries in this
            ' class, so the same parameter objects cannot be reused for them without renaming.
            vSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
            vSql.AppendLine("       And Cd_Usuario = @Cd_Usuario")

            Return vSql.ToString
      End Function

      ''' <summary>
      ''' Finds who is tied to a given Caixa. It returns the Pessoa code and name under the aliases
      ''' Cd_Funcionario and Nm_Funcionario, plus the code and name of each Usuario linked to that
      ''' employee under the same Cd_PessoaUsuaria.
      ''' </summary>
      Friend Shared Function _obterNomeEUsuarioAtravesDoCaixaSQL() As String
            Dim vSQL As New System.Text.StringBuilder
            vSQL.AppendLine("Select Cd_Pessoa As Cd_Funcionario,")
            vSQL.AppendLine("       Nm_Pessoa As Nm_Funcionario,")
            vSQL.AppendLine("       Usuario.Cd_Usuario,")
            vSQL.AppendLine("       Usuario.Nm_Usuario")
            vSQL.AppendLine("From   Usuario")
            ' Matching on both Cd_PessoaUsuaria and Cd_Funcionario limits the join to users of the
            ' same owning pessoa. If two Usuario rows share that employee, the query returns two
            ' rows for one Caixa, and the caller has to choose which one to use.
            vSQL.AppendLine("       INNER Join Caixa On Caixa.Cd_PessoaUsuaria = Usuario.Cd_PessoaUsuaria")
            vSQL.AppendLine("                        And CAixa.Cd_Funcionario = Usuario.Cd_Funcionario")
      ' Pessoa is joined only on Cd_Pessoa. Because all three joins are INNER, a Caixa whose
      ' employee has no Usuario row, or no Pessoa row, yields no result at all rather than a row
      ' with nulls.
      vSQL.AppendLine("      INNER Join Pessoa On Pessoa.Cd_Pessoa = caixa.Cd_Funcionario")
      ' Unlike the Usuario keys, the Caixa is identified by @CdPessoaUsuaria together with
      ' @CdCaixa, so the same Cd_Caixa under another owner is not returned.
      vSQL.AppendLine("Where Caixa.Cd_PessoaUsuaria =@CdPessoaUsuaria")
      vSQL.AppendLine("      And Caixa.Cd_Caixa =@CdCaixa")
      Return vSQL.ToString
      End Function

      ''' <summary>
      ''' Returns a single count and no rows or names. A result greater than zero means that at
      ''' least one user linked to the employee may change the general cash register. For example,
      ''' if an employee has two users with the flag set to 1 and NULL, the count is 1, which grants
      ''' permission.
      ''' </summary>
      Friend Shared Function _verificarSeUsuarioTemPermisaoDeAlterarCaixaSQL() As String
            Dim vSQL As New System.Text.StringBuilder
            vSQL.AppendLine("Select Count(*)")
      vSQL.AppendLine("From   Usuario")
      vSQL.AppendLine("Where  Usuario.Cd_PessoaUsuaria =@CdPessoaUsuaria")
      vSQL.AppendLine("       And Usuario.Cd_Funcionario =@CdFuncionario")
      ' IsNull turns a missing flag into 0, so NULL counts as no permission. Only the exact value
      ' 1 is counted, and any other nonzero value is excluded.
      vSQL.AppendLine("       And IsNull(Ic_AlterarCaixaGeral,0) = 1")
      Return vSQL.ToString
      End Function

      Friend Shared Function _obterVariavelDeAmbienteDoUsuarioSQL() As String
            Dim vSQL As New System.Text.StringBuilder
            ' A NULL column comes back as an empty string, so a caller cannot tell a NULL value
            ' from a stored empty text. It can still tell an unknown user, because then no row is
            ' returned at all.
            vSQL.AppendLine("Select IsNull(Ds_VariavelDeAmbiente,'') As Ds_VariavelDeAmbiente")
      vSQL.AppendLine("From   Usuario")
      vSQL.AppendLine("Where  Usuario.Cd_PessoaUsuaria =@CdPessoaUsuaria")
      vSQL.AppendLine("       And Usuario.Cd_Usuario =@CdUsuario")

      Return vSQL.ToString
      End Function

      ''' <summary>
      ''' Writes the environment text of one user. It is the counterpart of
      ''' _obterVariavelDeAmbienteDoUsuarioSQL and uses the same two key parameters, so a value
      ''' saved here is the one that query reads back.
      ''' </summary>
      Friend Shared Function _salvarVariavelDeAmbienteDoUsuarioSQL() As String
            Dim vSQL As New System.Text.StringBuilder
            ' This is SQL Server's UPDATE ... FROM form, with the FROM naming the target table
            ' itself, so the WHERE below selects the rows that get updated. If no row matches,
            ' nothing is changed and no row is inserted, so the caller must check the affected
            ' count to detect an unknown user.
            vSQL.AppendLine("UpDate Usuario")
      ' Binding NULL to @DsVariavelDeAmbiente stores NULL, which the read query then returns as an
      ' empty string. This column is outside the checksum list, so this update does not affect the
      ' checksum query.
      vSQL.AppendLine("Set    Ds_VariavelDeAmbiente =@DsVariavelDeAmbiente")
      vSQL.AppendLine("From   Usuario")
      vSQL.AppendLine("Where  Usuario.Cd_PessoaUsuaria =@CdPessoaUsuaria")
      vSQL.AppendLine("       And Usuario.Cd_Usuario =@CdUsuario")
      Return vSQL.ToString
      End Function

End Class
