' Builds SQL Server query text for reading user rows from Usuario, but does not run it. Each row
' comes with its permission columns, the linked employee's name and a BINARY_CHECKSUM.
' _existeSQLSelect gives the full column list, while _obterNoCheckSumSQLSelect gives only the
' checksum over the same FROM, LEFT JOIN and filters, so a checksum taken later can be set against
' the No_CheckSum read with the row. In both, a nonzero code adds its condition and a zero code
' drops it. The text holds only the @CdPessoaUsuaria and @CdUsuario placeholders, never the
' values. The two functions share no state and may be called in any order, but their join and
' filter logic has to stay the same.
Imports FirebirdSql.Data.FirebirdClient
Imports Npgsql

Imports BriviLio.Valor.Comum
Imports System.Text

Partial Class UsuarioDALSQL
	''' <summary>
	''' The result is a plain string, and the caller must run it with a parameter bound for each
	''' nonzero code. Both codes are only read here, never assigned, so passing them ByRef leaves
	''' the caller's variables as they were. With (0, 0) there is no WHERE clause and every Usuario
	''' row comes back with all these columns.
	''' </summary>
	Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdUsuario As Int32) As String
		' Every fragment is added with AppendLine, so each piece ends with a line break and the
		' built text keeps one select item or condition per line.
		Dim ComandoSQL As New System.Text.StringBuilder
		' The trailing space after Select does nothing for the parse, since AppendLine already
		' puts a line break after it.
		ComandoSQL.AppendLine("Select ")
		' Cd_PessoaUsuaria and Cd_Usuario are the two columns tested by the optional filters at
		' the end of this function, and they come first in the result.
		ComandoSQL.AppendLine("       Usuario.Cd_PessoaUsuaria,")
		ComandoSQL.AppendLine("       Usuario.Cd_Usuario,")
		' Cd_Funcionario is the column the LEFT JOIN matches against Pessoa.Cd_Pessoa to fill
		' Nm_Funcionario.
		ComandoSQL.AppendLine("       Usuario.Cd_Funcionario,")
		ComandoSQL.AppendLine("       Usuario.Ds_CriptoSenha,")
		' Columns with the Fl, Ic, Tx, Qt, Ds and Nm prefixes are returned exactly as stored. The
		' query neither converts them nor replaces NULL, so a NULL in any of them reaches the
		' reader as NULL.
		ComandoSQL.AppendLine("       Usuario.Fl_DescontoAbastecimento,")
		' From here many columns come in sets of four that share a stem and end in _A, _C, _E and
		' _I. Some stems appear with only one or two of these suffixes.
		ComandoSQL.AppendLine("       Usuario.FlCBancos_A,")
		ComandoSQL.AppendLine("       Usuario.FlcBancos_C,")
		ComandoSQL.AppendLine("       Usuario.FlcBancos_E,")
		ComandoSQL.AppendLine("       Usuario.FlCBancos_I,")
		ComandoSQL.AppendLine("       Usuario.FlMColetaDeSangria_A,")
		ComandoSQL.AppendLine("       Usuario.FlMColetaDeSangria_C,")
		ComandoSQL.AppendLine("       Usuario.FlMColetaDeSangria_E,")
		ComandoSQL.AppendLine("       Usuario.FlMColetaDeSangria_I,")
		ComandoSQL.AppendLine("       Usuario.FlCBicos_A,")
		ComandoSQL.AppendLine("       Usuario.FlCBicos_C,")
		ComandoSQL.AppendLine("       Usuario.FlCBicos_E,")
		ComandoSQL.AppendLine("       Usuario.FlCBicos_I,")
		ComandoSQL.AppendLine("       Usuario.FlcCarCob_A,")
		ComandoSQL.AppendLine("       Usuario.FlcCarCob_C,")
		ComandoSQL.AppendLine("       Usuario.FlcCarCob_E,")
		ComandoSQL.AppendLine("       Usuario.FlcCarCob_I,")
		ComandoSQL.AppendLine("       Usuario.FlCCartao_A,")
		ComandoSQL.AppendLine("       Usuario.FlCCartao_C,")
		ComandoSQL.AppendLine("       Usuario.FlCCartao_E,")
		ComandoSQL.AppendLine("       Usuario.FlCCartao_I,")
		ComandoSQL.AppendLine("       Usuario.FlCCliente_A,")
		ComandoSQL.AppendLine("       Usuario.FlCCliente_C,")
		ComandoSQL.AppendLine("       Usuario.FlCCliente_E,")
		ComandoSQL.AppendLine("       Usuario.FlCCliente_I,")
		' These single-suffix columns have no _A, _C or _E partner in this list, so a reader
		' cannot expect the full set of four for every stem.
		ComandoSQL.AppendLine("       Usuario.FlcClienteCobBloq_I,")
		ComandoSQL.AppendLine("       Usuario.FlcClienteCom_I,")
		ComandoSQL.AppendLine("       Usuario.FlCClienteCred_I,")
		ComandoSQL.AppendLine("       Usuario.FlCClienteLibCredito_I,")
		ComandoSQL.AppendLine("       Usuario.FlCClienteLibVendaCupomAssinado_I,")
		ComandoSQL.AppendLine("       Usuario.FlCConBan_A,")
		ComandoSQL.AppendLine("       Usuario.FlCConBan_C,")
		ComandoSQL.AppendLine("       Usuario.FlCConBan_E,")
		ComandoSQL.AppendLine("       Usuario.FlCConBan_I,")
		' This is one of three _U columns in the list, along with FlEFaturamento_U and
		' FlmCaixaConferencia_U. None of them has a partner under the other suffixes.
		ComandoSQL.AppendLine("       Usuario.FlcCondEspecialPreco_U,")
		ComandoSQL.AppendLine("       Usuario.FlCFornecedor_A,")
		ComandoSQL.AppendLine("       Usuario.FlCFornecedor_C,")
		ComandoSQL.AppendLine("       Usuario.FlCFornecedor_E,")
		ComandoSQL.AppendLine("       Usuario.FlCFornecedor_I,")
		ComandoSQL.AppendLine("       Usuario.FlCFuncionario_A,")
		ComandoSQL.AppendLine("       Usuario.FlCFuncionario_C,")
		ComandoSQL.AppendLine("       Usuario.FlCFuncionario_E,")
		ComandoSQL.AppendLine("       Usuario.FlCFuncionario_I,")
		ComandoSQL.AppendLine("       Usuario.FlCLiberarLimiteCreditoAcimaValorPadrao_I,")
		ComandoSQL.AppendLine("       Usuario.FlCPonVen_A,")
		ComandoSQL.AppendLine("       Usuario.FlCPonVen_C,")
		ComandoSQL.AppendLine("       Usuario.FlCPonVen_E,")
		ComandoSQL.AppendLine("       Usuario.FlCPonVen_I,")
		ComandoSQL.AppendLine("       Usuario.FlCProdutos_A,")
		ComandoSQL.AppendLine("       Usuario.FlCProdutos_C,")
		ComandoSQL.AppendLine("       Usuario.FlCProdutos_E,")
		ComandoSQL.AppendLine("       Usuario.FlCProdutos_I,")
		ComandoSQL.AppendLine("       Usuario.FlCSecoes_A,")
		ComandoSQL.AppendLine("       Usuario.FlCSecoes_C,")
		ComandoSQL.AppendLine("       Usuario.FlCSecoes_E,")
		ComandoSQL.AppendLine("       Usuario.FlCSecoes_I,")
		ComandoSQL.AppendLine("       Usuario.FlCUsuarios_A,")
		ComandoSQL.AppendLine("       Usuario.FlCUsuarios_C,")
		ComandoSQL.AppendLine("       Usuario.FlCUsuarios_E,")
		ComandoSQL.AppendLine("       Usuario.FlCUsuarios_I,")
		ComandoSQL.AppendLine("       Usuario.FlCVeiculos_A,")
		ComandoSQL.AppendLine("       Usuario.FlCVeiculos_C,")
		ComandoSQL.AppendLine("       Usuario.FlCVeiculos_E,")
		ComandoSQL.AppendLine("       Usuario.FlCVeiculos_I,")
		ComandoSQL.AppendLine("       Usuario.FlEFaturamento_U,")
		ComandoSQL.AppendLine("       Usuario.FlEFecDiario_A,")
		ComandoSQL.AppendLine("       Usuario.FlEFecDiario_C,")
		ComandoSQL.AppendLine("       Usuario.FlEFecDiario_E,")
		ComandoSQL.AppendLine("       Usuario.FlEFecDiario_I,")
		ComandoSQL.AppendLine("       Usuario.FlmCaixaConferencia_U,")
		ComandoSQL.AppendLine("       Usuario.FlMCobrancas_A,")
		ComandoSQL.AppendLine("       Usuario.FlMCobrancas_C,")
		ComandoSQL.AppendLine("       Usuario.FlMCobrancas_E,")
		ComandoSQL.AppendLine("       Usuario.FlMCobrancas_I,")
		ComandoSQL.AppendLine("       Usuario.FlMConCor_A,")
		ComandoSQL.AppendLine("       Usuario.FlMConCor_C,")
		ComandoSQL.AppendLine("       Usuario.FlMConCor_E,")
		ComandoSQL.AppendLine("       Usuario.FlMConCor_I,")
		ComandoSQL.AppendLine("       Usuario.FlMConPag_A,")
		ComandoSQL.AppendLine("       Usuario.FlMConPag_C,")
		ComandoSQL.AppendLine("       Usuario.FlMConPag_E,")
		ComandoSQL.AppendLine("       Usuario.FlMConPag_I,")
		ComandoSQL.AppendLine("       Usuario.FlMContasAPagar_A,")
		ComandoSQL.AppendLine("       Usuario.FlMContasAPagar_C,")
		ComandoSQL.AppendLine("       Usuario.FlMContasAPagar_E,")
		ComandoSQL.AppendLine("       Usuario.FlMContasAPagar_I,")
		ComandoSQL.AppendLine("       Usuario.FlMContasReceberLibJuros_I,")
		ComandoSQL.AppendLine("       Usuario.FlMCupomFiscal_A,")
		ComandoSQL.AppendLine("       Usuario.FlMCupomFiscal_C,")
		ComandoSQL.AppendLine("       Usuario.FlMCupomFiscal_E,")
		ComandoSQL.AppendLine("       Usuario.FlMCupomFiscal_I,")
		ComandoSQL.AppendLine("       Usuario.FlMDespesas_A,")
		ComandoSQL.AppendLine("       Usuario.FlMDespesas_C,")
		ComandoSQL.AppendLine("       Usuario.FlMDespesas_E,")
		ComandoSQL.AppendLine("       Usuario.FlMDespesas_I,")
		ComandoSQL.AppendLine("       Usuario.FlMEmprestimo_A,")
		ComandoSQL.AppendLine("       Usuario.FlMEmprestimo_C,")
		ComandoSQL.AppendLine("       Usuario.FlMEmprestimo_E,")
		ComandoSQL.AppendLine("       Usuario.FlMEmprestimo_I,")
		ComandoSQL.AppendLine("       Usuario.FlMFecCai_A,")
		ComandoSQL.AppendLine("       Usuario.FlMFecCai_C,")
		ComandoSQL.AppendLine("       Usuario.FlMFecCai_E,")
		ComandoSQL.AppendLine("       Usuario.FlMFecCai_I,")
		ComandoSQL.AppendLine("       Usuario.FlMLanBan_A,")
		ComandoSQL.AppendLine("       Usuario.FlMLanBan_C,")
		ComandoSQL.AppendLine("       Usuario.FlMLanBan_E,")
		ComandoSQL.AppendLine("       Usuario.FlMLanBan_I,")
		' FlMLiberarChequeRestricao, like FlMPermitidoAfericoes further down, has no suffix at all
		' and is selected under its name as it stands.
		ComandoSQL.AppendLine("       Usuario.FlMLiberarChequeRestricao,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaEntrada_A,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaEntrada_C,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaEntrada_E,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaEntrada_I,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaSaida_A,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaSaida_C,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaSaida_E,")
		ComandoSQL.AppendLine("       Usuario.FlMNotaSaida_I,")
		ComandoSQL.AppendLine("       Usuario.FlMOS_A,")
		ComandoSQL.AppendLine("       Usuario.FlMOS_C,")
		ComandoSQL.AppendLine("       Usuario.FlMOS_E,")
		ComandoSQL.AppendLine("       Usuario.FlMOS_I,")
		ComandoSQL.AppendLine("       Usuario.FlMPagamentos_I,")
		ComandoSQL.AppendLine("       Usuario.FlMPermitidoAfericoes,")
		ComandoSQL.AppendLine("       Usuario.FlMPosFin_I,")
		ComandoSQL.AppendLine("       Usuario.FlMTraEst_A,")
		ComandoSQL.AppendLine("       Usuario.FlMTraEst_C,")
		ComandoSQL.AppendLine("       Usuario.FlMTraEst_E,")
		ComandoSQL.AppendLine("       Usuario.FlMTraEst_I,")
		' This set is listed C, E, I, A rather than A, C, E, I. The order changes only the column
		' positions in the result, not the names a reader asks for.
		ComandoSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_C,")
		ComandoSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_E,")
		ComandoSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_I,")
		ComandoSQL.AppendLine("       Usuario.FlMConferenciaDeColetaDeSangria_A,")
		' Each FlPermitidoRel column stands alone with no suffix, unlike the sets of four above.
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelAbastecimentos,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelAfericoes,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelCaixaGeral,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelCaixasVendasRecebimentos,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelCapitalDeGiro,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelCheques,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelClientes,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelCompras,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelConciliacaoDosTanques,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelContasAPagar,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelContasAReceber,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelControleDeentradas,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelCuponsFiscais,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelDespesas,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelEstoque,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelEstoqueDeCombustiveis,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelFaturamento,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelHistoricoPrecosCombustiveis,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelInadimplencia,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelLMC,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelMovimentoDeCombustiveis,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelNotasDeEntrada,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelNotasDeSaida,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelPagamentos,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelPrecoNegociado,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelPrecos,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelPrecoVendaMargem,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelRecebimentoVendas,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelSugestaoDeCompra,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelVeiculos,")
		ComandoSQL.AppendLine("       Usuario.FlPermitidoRelVendas,")
		' FlRBalancete_I is the only column with this stem, and no other suffix of it is selected.
		ComandoSQL.AppendLine("       Usuario.FlRBalancete_I,")
		' Like the set further up, these four come in C, E, I, A order.
		ComandoSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_C,")
		ComandoSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_E,")
		ComandoSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_I,")
		ComandoSQL.AppendLine("       Usuario.FlMInventarioDeEstoque_A,")
		' From here the Ic_ prefix is used both for single columns and, further down, for sets of
		' four with the same suffixes as the Fl columns.
		ComandoSQL.AppendLine("       Usuario.Ic_AlterarCaixaGeral,")
		ComandoSQL.AppendLine("       Usuario.Ic_AlterarCartaFrete,")
		ComandoSQL.AppendLine("       Usuario.Ic_ConsultarCaixaGeral,")
		ComandoSQL.AppendLine("       Usuario.Ic_ConsultarCartaFrete,")
		ComandoSQL.AppendLine("       Usuario.Ic_DefinirLimiteCredito,")
		ComandoSQL.AppendLine("       Usuario.Ic_ExcluirCaixaGeral,")
		ComandoSQL.AppendLine("       Usuario.Ic_ExcluirCartaFrete,")
		ComandoSQL.AppendLine("       Usuario.Ic_IncluirCaixaGeral,")
		ComandoSQL.AppendLine("       Usuario.Ic_IncluirCartaFrete,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoVisualizarEstoqueNoInventario,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitirConciliarTanques,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitirTransferirEmbalagem,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitirVerAbastecimentoOutrosNoPDV,")
		ComandoSQL.AppendLine("       Usuario.Ic_Sincronizado,")
		ComandoSQL.AppendLine("       Usuario.Nm_Usuario,")
		ComandoSQL.AppendLine("       Usuario.No_NivelAcessoUsuario,")
		' Two Tx_ columns sit among the flags, and like every other column they pass through this
		' query unchanged.
		ComandoSQL.AppendLine("       Usuario.Tx_MaximoDescontoCF,")
		ComandoSQL.AppendLine("       Usuario.Tx_MaximoDescontoItemCF,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoConciliarCaixaGeral,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoDesconciliarCaixaGeral,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoConciliarBanco,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoDesconciliarBanco,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitirLancarOutrosDebitosEOutrosCreditos,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoCorrigirValorDasSangrias,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoAlterarOpcaoDeEmissaoAutomaticaDeCupom,")
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoConsultaPrecoPorCodigoBarrasNoPdv,")
		' This set is in C, E, I, A order, and the Ic_ sets just below run I, A, C, E. Reordering
		' within the list matters only to a reader that goes by column position.
		ComandoSQL.AppendLine("       Usuario.FlMEntregador_C,")
		ComandoSQL.AppendLine("       Usuario.FlMEntregador_E,")
		ComandoSQL.AppendLine("       Usuario.FlMEntregador_I,")
		ComandoSQL.AppendLine("       Usuario.FlMEntregador_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_AndamentoPedido,")
		ComandoSQL.AppendLine("       Usuario.Ic_ParametroFidelidade,")
		ComandoSQL.AppendLine("       Usuario.Ic_RegraPontuacao_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_RegraPontuacao_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_RegraPontuacao_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_RegraPontuacao_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_ClienteFidelidade_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_EtiquetaRFID_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_PontosFidelidade_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_PontosFidelidade_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_PontosFidelidade_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_PontosFidelidade_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateFidelidade_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_Brinde_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_Brinde_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_Brinde_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Brinde_E,")
		ComandoSQL.AppendLine("       Usuario.Ds_VariavelDeAmbiente,")
		ComandoSQL.AppendLine("       Usuario.Ic_Abastecimento_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Adquirente_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_Adquirente_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Adquirente_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_Adquirente_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_ChequeTroco_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_ChequeTroco_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_ChequeTroco_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_ChequeTroco_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_ConciliacaoCartao_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_ConciliacaoCartao_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Ctrc_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_Ctrc_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Ctrc_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_Ctrc_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_Deposito_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_Deposito_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Deposito_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_Deposito_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_Estoque_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_EventoFolhaPagamento_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_ExportacaoArquivoFiscal,")
		ComandoSQL.AppendLine("       Usuario.Ic_FolhaPagamento_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_FolhaPagamento_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_FolhaPagamento_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_FolhaPagamento_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_GradeComissao_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_GradeComissao_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Haver_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Inadimplencia_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_InformacoesGerenciaisEResultado,")
		ComandoSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_LancamentoPontoProgramaFidelidade_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_MovimentoCombustivel_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_NegociacaoPreco_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_Pagamento_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Preco_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Recebimento_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Receita_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_Receita_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Receita_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_Receita_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateCheque_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateCheque_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateCheque_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_ResgateCheque_I,")
		ComandoSQL.AppendLine("       Usuario.Ic_Resultado_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Saque_A,")
		ComandoSQL.AppendLine("       Usuario.Ic_Saque_C,")
		ComandoSQL.AppendLine("       Usuario.Ic_Saque_E,")
		ComandoSQL.AppendLine("       Usuario.Ic_Saque_I,")
		' These four FechamentoCartao columns carry their distinguishing word before the stem
		' rather than as a suffix, as the CaixaGeral and CartaFrete columns above do.
		ComandoSQL.AppendLine("       Usuario.Ic_IncluirFechamentoCartao,")
		ComandoSQL.AppendLine("       Usuario.Ic_AlterarFechamentoCartao,")
		ComandoSQL.AppendLine("       Usuario.Ic_ConsultarFechamentoCartao,")
		ComandoSQL.AppendLine("       Usuario.Ic_ExcluirFechamentoCartao,")
		' Qt_MaximoDiasPermitidoGerarNfeDeNfce is one of the few columns without an Fl or Ic
		' prefix. Like the Tx_ columns, it is returned as stored.
		ComandoSQL.AppendLine("       Usuario.Qt_MaximoDiasPermitidoGerarNfeDeNfce,")
		ComandoSQL.AppendLine("       Usuario.Ic_ExcluirItemDeNfce,")
		ComandoSQL.AppendLine("       Usuario.Ic_CancelarNfce,")
		ComandoSQL.AppendLine("       Usuario.Ic_InutilizarNfce,")
		' Every select item above ends with a comma. A new column goes before the BINARY_CHECKSUM
		' line, which must stay the last item and the only one without a comma, or the text before
		' FROM will not parse.
		ComandoSQL.AppendLine("       Usuario.Ic_PermitidoInformarDataAberturaCaixaNoGerencial,")
		' Comes back as Nm_Funcionario. It is null when Cd_Funcionario is null or matches no
		' Pessoa row.
		ComandoSQL.AppendLine("       Pessoa.Nm_Pessoa As Nm_Funcionario,")
		' BINARY_CHECKSUM(*) covers every column of the FROM rows, joined Pessoa columns included,
		' not just the list above. Adding or dropping a column in this list leaves the checksum
		' unchanged. A change in any Usuario or linked Pessoa column changes it. It must stay in
		' step with _obterNoCheckSumSQLSelect, which has to give the same value for the same row.
		ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		' Every select item is qualified with Usuario. or Pessoa., which keeps each name
		' unambiguous now that two tables are in the FROM.
		ComandoSQL.AppendLine("FROM   Usuario")
		' A LEFT join keeps users that have no matching employee; an inner join would drop them
		' from the result.
		ComandoSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Usuario.Cd_Funcionario")
		' Stays False until the first condition is written. The first active filter opens the
		' clause with WHERE and any later one is joined with And, so the filters work in any
		' combination without a dangling And. Example: (5, 0) gives "WHERE
		' Usuario.Cd_PessoaUsuaria=@CdPessoaUsuaria". (5, 7) then adds "And
		' Usuario.Cd_Usuario=@CdUsuario" on the following lines.
		Dim PrimeiroAnd As Boolean

		' Zero is the "no filter" value, so a stored code of 0 can never be searched for. Negative
		' codes are filtered like any other nonzero value.
		If Not CdPessoaUsuaria = 0 Then
			If Not PrimeiroAnd Then
				' The trailing spaces are harmless; AppendLine puts the condition on its own line,
				' and the line break separates it from the keyword.
				ComandoSQL.AppendLine("WHERE    ")
				' Set right after WHERE is written. From then on, every further condition is
				' joined with And.
				PrimeiroAnd = True
			Else
				' The leading spaces only line up And in the built text; the SQL parser ignores
				' them.
				ComandoSQL.AppendLine("         And ")
			End If
			' This parameter name must match the one bound to the command. It appears in the text
			' only when the code is nonzero.
			ComandoSQL.AppendLine("Usuario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		' This can be the first or the second condition, so it needs the WHERE/And check rather
		' than always writing And.
		If Not CdUsuario = 0 Then
			' When CdPessoaUsuaria is 0, PrimeiroAnd is still False here, so the CdUsuario
			' condition opens the clause itself. Example: (0, 7) gives "WHERE" followed by
			' "Usuario.Cd_Usuario=@CdUsuario".
			If Not PrimeiroAnd Then
				ComandoSQL.AppendLine("WHERE    ")
				PrimeiroAnd = True
			Else
				' Reached only when CdPessoaUsuaria was nonzero, so a row must meet both
				' conditions to be returned.
				ComandoSQL.AppendLine("         And ")
			End If
			' Given CdUsuario alone, every row with that Cd_Usuario comes back, whatever its
			' Cd_PessoaUsuaria. Giving both codes narrows the result to rows that match both.
			ComandoSQL.AppendLine("Usuario.Cd_Usuario=@CdUsuario")
		End If

		' Each fragment ends with a line break, so keywords and conditions stay separated by
		' whitespace. There is no ORDER BY, so row order is whatever the database returns.
		Return ComandoSQL.ToString
	End Function

	''' <summary>
	''' Returns only the checksum for the rows _existeSQLSelect would read, so it can be compared
	''' with a No_CheckSum read earlier without fetching every column. Zero codes drop their filter
	''' exactly as there, and (0, 0) returns one checksum per user.
	''' </summary>
	Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdUsuario As Int32) As String
		' Builds the text the same way as _existeSQLSelect, one fragment per AppendLine. Both
		' codes are only read and never assigned, so the ByRef arguments come back unchanged.
		Dim ComandoSQL As New System.Text.StringBuilder
		ComandoSQL.AppendLine("Select ")
		' Using the same alias, No_CheckSum, as _existeSQLSelect lets the caller read the value
		' under one column name from either query.
		ComandoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
		' Usuario has no alias here, as in _existeSQLSelect. The condition text below names
		' Usuario directly, so adding an alias would mean changing the conditions too.
		ComandoSQL.AppendLine("FROM   Usuario")
		' Nothing from Pessoa is selected here, but the join must stay. BINARY_CHECKSUM(*) spans
		' the joined columns, and without the join the value would differ from the one
		' _existeSQLSelect returns for the same row.
		ComandoSQL.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = Usuario.Cd_Funcionario")
		' A Boolean local starts as False in Visual Basic, so the first nonzero code below writes
		' WHERE.
		Dim PrimeiroAnd As Boolean

		' This filter block mirrors the one in _existeSQLSelect. A change to one must be made to
		' the other, or the two queries select different rows and their checksums stop lining up.
		If Not CdPessoaUsuaria = 0 Then
			If Not PrimeiroAnd Then
				ComandoSQL.AppendLine("WHERE    ")
				PrimeiroAnd = True
			Else
				ComandoSQL.AppendLine("         And ")
			End If
			' This condition text matches _existeSQLSelect character for character, so a given
			' (CdPessoaUsuaria, CdUsuario) pair picks the same rows in both queries.
			ComandoSQL.AppendLine("Usuario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
		End If

		' Example: (5, 0) yields only the Cd_PessoaUsuaria condition. (5, 7) yields that condition
		' followed by And and the Cd_Usuario condition.
		If Not CdUsuario = 0 Then
			If Not PrimeiroAnd Then
				ComandoSQL.AppendLine("WHERE    ")
				PrimeiroAnd = True
			Else
				' Here the second condition is joined to the first, so a row's checksum is
				' returned only when both codes match it.
				ComandoSQL.AppendLine("         And ")
			End If
			' If both codes are 0, no placeholder appears anywhere in the text, so the command
			' needs no parameters at all.
			ComandoSQL.AppendLine("Usuario.Cd_Usuario=@CdUsuario")
		End If

		' The text ends with the line break of its last fragment. An equal value against an
		' earlier No_CheckSum means BINARY_CHECKSUM saw no difference, though different data can
		' also give the same checksum.
		Return ComandoSQL.ToString
	End Function

End Class
