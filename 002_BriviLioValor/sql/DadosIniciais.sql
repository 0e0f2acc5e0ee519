-- First rows the program needs to start: the SequenciadorGeral counters the DAL code reads and the
-- Parametro row whose No_VersaoBD the upgrade check reads (database version 1674).

INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Abastecimento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_AcumuloFidelidadeAdministradora', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_AdiantamentoCliente', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_AdministradoraFidelidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Almoxarifado', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ArquivoCNAB240', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Bairro', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_BaixaRecebivelCartao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_BandeiraCartao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Brinde', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_BrindeFidelidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Caixa', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_CaixaVenda', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Cancelamento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Cartao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Cidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ComboProduto', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ConciliacaoOFX', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ConPag', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ContaAReceber', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ContaDRE', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ContaFidelidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ContaGerencial', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_CorrecaoCte', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_DepositoCCBancaria', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_DescontinuidadeEncerranteBico', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_DescontoFidelidadeAdministradora', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Devolucao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Emprestimo', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_EventoFolhaDePagamento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ExtratoOFX', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ExtratoTef', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_FechamentoCartao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_FiltroRelatorio', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_FolhaDePagamento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_GrupoCliente', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_GrupoContaDRE', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_GrupoProduto', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Haver', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Inutilizacao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_InventarioDeEstoque', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Kardex', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_LacreBomba', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_LancamentoFluxoCaixa', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_LiberacaoBico', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_LoteArquivoCNAB240', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_MedicaoDeTanque', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Natureza', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_NegociacaoDePreco', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Pagamento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_PerdaComunicacaoBico', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Pessoa', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_PonVen', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ProducaoProduto', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Produto', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ProdutoInsumo', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Promocao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ReceberAEnviar', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_RecebivelCartao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ReducaoZ', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ReducaoZAliq', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ReducaoZPgto', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_RegraProgramaFidelidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Relatorio', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Remessa', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ResgateDeCheque', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ResgateFidelidadeAdministradora', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Sangria', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_SeqDespesa', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_SeqReceita', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_SequencialCartaFrete', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_SequencialNota', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_ServicoTransporte', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_SubGrupoContaDRE', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_TipoKardex', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_TipoMovimentoKardex', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_TipoRecebimento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_TipoVenda', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_TransferenciaAlmoxarifado', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_TransferenciaBanco', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_UF', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Usuario', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Vale', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_VeiculoTransportador', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_Venda', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Cd_VendaCartao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('CdProdutoTransportador', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Id_Integracao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Id_Sincronizacao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Id_SincronizacaoAdministradoraFidelidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('Nm_Funcao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_AcertoAbastecimento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_ColetaDeSangria', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_ComandaEletronica', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_ConsumoComandaEletronica', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_ContasAPagar', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_CTe', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_Despesa', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_Entrada', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_Lancamento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LancamentoCaixaGeral', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LancamentoCcPessoa', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LancamentoPontoProgramaFidelidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LanCcBancaria', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LogNtkConvencional', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LogNtkPosWeb', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LogSitefConvencional', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LogSitefPos', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LoteChequeTroco', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_LoteLanContaGerencial', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_ModoControleVendaCartao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_Recebimento', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_RecebimentoPeloECF', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_Receita', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_RegistroLoteArquivoCNAB240', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_ResgateProgramaFidelidade', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_SangriaNaoRegistrada', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_SaqueConBan', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_SequenciaDeEncerrante', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_TarefaIdentificacaoRFIDAutomacao', 1, 0, 0, 0);
INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES ('No_TransacaoTEF', 1, 0, 0, 0);

-- No_UltimaAtualizacao: the version the database was last brought to; the No_VersaoMinimaPermitida* values
-- are the ones the upgrade scripts up to 1674 set; No_UltimaAtualizacaoRecebida: the last sync update received, none yet.
INSERT INTO Parametro (No_BD, No_VersaoBD, No_UltimaAtualizacao, No_VersaoMinimaPermitidaPDV, No_VersaoMinimaPermitidaRetFiscal, No_VersaoMinimaPermitidaRetGerencial,
  No_VersaoMinimaPermitidaSincronizador, No_VersaoMinimaPermitidaPDV5, No_VersaoMinimaPermitidaRetGerencial5, No_VersaoMinimaPermitidaGAB, No_UltimaAtualizacaoRecebida)
  VALUES (1, 1674, 1674, 1637, 1637, 1663, 1655, 1655, 1655, 1655, 0);

-- Receipt-type groups, as Enumerador.NoGrupoTipoRecebimento numbers them (TipoRecebimento's listing joins them).
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (1, 'CARTA FRETE', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (2, 'CARTAO DE CREDITO', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (3, 'CARTAO DEBITO', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (4, 'CHEQUES A PRAZO', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (5, 'CHEQUE A VISTA', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (6, 'MOEDAS', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (7, 'OUTROS RECEBIMENTOS', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (8, 'VALE', 0);
INSERT INTO GrupoTipoRecebimento (Cd_GrupoTipoRecebimento, Ds_GrupoTipoRecebimento, Ic_Sincronizado) VALUES (9, 'DINHEIRO', 0);

-- Bank-entry types the code writes with fixed codes (a bank account's entry lists join TipoLanCCBancaria),
-- named from what writes them: 8 a bill paid from the bank statement, 49 a debit in the account (an expense
-- from the statement, a returned cheque, a loan, a withdrawal shortfall), 51 a deposit, 97 a card statement's
-- credit, 98 a transfer, 99 a credit in the account (a slip paid, a shift's transfer receipt, a withdrawal
-- surplus, a cheque presented again); the flags give the sign they are written with.
INSERT INTO TipoLanCCBancaria (Cd_TipoLanCCBancaria, Nm_TipoLanCCBancaria, Fl_PermitirValorNegativo, Fl_PermitirValorPositivo, Ic_Sincronizado) VALUES (8, 'PAGAMENTO CONTA', 1, 0, 0);
INSERT INTO TipoLanCCBancaria (Cd_TipoLanCCBancaria, Nm_TipoLanCCBancaria, Fl_PermitirValorNegativo, Fl_PermitirValorPositivo, Ic_Sincronizado) VALUES (49, 'DEBITO EM CONTA', 1, 0, 0);
INSERT INTO TipoLanCCBancaria (Cd_TipoLanCCBancaria, Nm_TipoLanCCBancaria, Fl_PermitirValorNegativo, Fl_PermitirValorPositivo, Ic_Sincronizado) VALUES (51, 'DEPOSITO', 0, 1, 0);
INSERT INTO TipoLanCCBancaria (Cd_TipoLanCCBancaria, Nm_TipoLanCCBancaria, Fl_PermitirValorNegativo, Fl_PermitirValorPositivo, Ic_Sincronizado) VALUES (97, 'RECEB. CARTAO', 0, 1, 0);
INSERT INTO TipoLanCCBancaria (Cd_TipoLanCCBancaria, Nm_TipoLanCCBancaria, Fl_PermitirValorNegativo, Fl_PermitirValorPositivo, Ic_Sincronizado) VALUES (98, 'TRANSFERENCIA', 1, 1, 0);
INSERT INTO TipoLanCCBancaria (Cd_TipoLanCCBancaria, Nm_TipoLanCCBancaria, Fl_PermitirValorNegativo, Fl_PermitirValorPositivo, Ic_Sincronizado) VALUES (99, 'CRED. EM CONTA', 0, 1, 0);

-- The rows the upgrade scripts up to 1674 (ParametroDALSQL.*.vb) insert, as they come out of running them in
-- order on an empty database: receipt types (192-200 with the Sitef 197 and Beblue cashback 198), authorisation
-- modes, the loyalty administrator the 1655 script adds (person 2: person 1 is left to the station, as the
-- scripts' rows for Cd_PessoaUsuaria 1 expect), CFOPs, report entries, ANP products and other reference tables.
-- Rows a script inserts once per existing station (FROM EmpresaUsuaria) are not here: a new database has none.
INSERT INTO AdministradoraCartaoEDI (Cd_AdministradoraCartaoEDI, Ic_Sincronizado, Nm_AdministradoraCartaoEDI) VALUES (6, 0, 'SAFRAPAY');

INSERT INTO AdministradoraFidelidade (Cd_AdministradoraFidelidade, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao) VALUES (2, 1, 1, 1);

INSERT INTO BandeiraCartaoEDI (Cd_BandeiraCartaoEDI, Ic_Sincronizado, Nm_BandeiraCartaoEDI) VALUES (501, 0, 'ALELO VOUCHER');
INSERT INTO BandeiraCartaoEDI (Cd_BandeiraCartaoEDI, Ic_Sincronizado, Nm_BandeiraCartaoEDI) VALUES (502, 0, 'SOROCRED DEBITO');

INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (1603, '1603 - RESSARCIMENTO DE ICMS RETIDO POR SUBSTITUIÇÃO TRIBUTÁRIA', 0, 0, 0, 0, 0, 0);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5603, '5603 - RESSARCIMENTO DE ICMS RETIDO POR SUBSTITUIÇÃO TRIBUTÁRIA', 0, 0, 0, 0, 0, 0);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6603, '6603 - RESSARCIMENTO DE ICMS RETIDO POR SUBSTITUIÇÃO TRIBUTÁRIA', 0, 0, 0, 0, 0, 0);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5908, 'REMESSA DE BEM POR CONTA DE CONTRATO DE COMODATO', 0, 0, 0, 0, 0, 0);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5350, 'PRESTAÇÕES DE SERVIÇOS DE TRANSPORTE', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5351, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE PARA EXECUÇÃO DE SERVIÇO DA MESMA NATUREZA', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5352, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO INDUSTRIAL', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5353, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO COMERCIAL', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5354, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRESTADOR DE SERVIÇO DE COMUNICAÇÃO', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5355, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE GERADORA OU DE DISTRIBUIDORA DE ENERGIA ELÉTRICA', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5356, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRODUTOR RURAL', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5357, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A NÃO CONTRIBUINTE', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5359, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A CONTRIBUINTE OU A NÃO CONTRIBUINTE QUANDO A MERCADORIA TRANSPORTADA ESTÁ DISPENSADA DE EMISSÃO DE NOTA FISCAL', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (5360, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A CONTRIBUINTE SUBSTITUTO EM RELAÇÃO AO SERVIÇO DE TRANSPORTE', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6350, 'PRESTAÇÕES DE SERVIÇOS DE TRANSPORTE', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6351, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE PARA EXECUÇÃO DE SERVIÇO DA MESMA NATUREZA', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6352, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO INDUSTRIAL', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6353, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO COMERCIAL', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6354, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRESTADOR DE SERVIÇO DE COMUNICAÇÃO', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6355, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE GERADORA OU DE DISTRIBUIDORA DE ENERGIA ELÉTRICA', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6356, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A ESTABELECIMENTO DE PRODUTOR RURAL', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6357, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A NÃO CONTRIBUINTE', NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, Ic_Sincronizado, No_NaturezaPisCofins, No_Atualizacao, No_BDFezAtualizacao) VALUES (6359, 'PRESTAÇÃO DE SERVIÇO DE TRANSPORTE A CONTRIBUINTE OU A NÃO CONTRIBUINTE QUANDO A MERCADORIA TRANSPORTADA ESTÁ DISPENSADA DE EMISSÃO DE NOTA FISCAL', NULL, NULL, NULL, NULL, NULL, NULL);

INSERT INTO CondicaoDeUsoCorrecaoCte (Cd_CondecaoDeUsoCorrecaoCte, Cd_PessoaUsuaria, Ds_CondicaoDeUsoCorrecaoCte, Ic_Sincronizado) VALUES (1, 1, 'Condições de uso da Carta de Correção,informar a literal: A Carta de Correção é disciplinada pelo Art. 58-B do CONVÊNIO/SINIEF 06/89: Fica permitida a utilização de carta de correção,
para regularização de erro ocorrido na emissão de documentos fiscais relativos à prestação de serviço de transporte, desde que o erro não esteja relacionado com: I - as
variáveis que determinam o valor do imposto tais como: base de cálculo, alíquota, diferença de preço, quantidade, Valor da prestação;II - a correção de dados cadastrais que implique mudança do
emitente, tomador, remetente ou do destinatário;III - a data de emissão ou de saída. Ou A Carta de Correcao e disciplinada pelo Art. 58-B do CONVENIO/SINIEF 06/89: Fica permitida a utilizacao de carta de correcao,
para regularizacao de erro ocorrido na emissao de documentos fiscais relativos a prestacao de servico de transporte, desde que o erro nao esteja relacionado com: I - as variaveis que determinam o valor do imposto
tais como: base de calculo, aliquota, diferenca de preco, quantidade, Valor da prestacao;II - a correcao de dados cadastrais que implique mudanca Do emitente, tomador, remetente ou do
destinatario;III - a data de emissao ou de saida.', 0);

INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (41, 'Data Inicial e final, Hora Inicial e final, bico e situação', 'DataInicialEFinalEHorarioInicialEFinalBicoSituacao');
INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (42, 'Clíente, data de emissao, data de vencimento e tipos de recebimentos', 'ClienteDataEmissaoDataVencimentoTipoRecebimento');
INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (43, 'Data inicial e final,Clíente, recebimento de conta ou venda', 'DataInicialEFinalClienteRecebimentoContaOuVenda');
INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (44, 'Tipo de nota, numero da nota, fornecedor, data de emissao e data de entrega', 'TipoNotaNumeroNotaFornecedorDataEmissaoDataEntrega');
INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (45, 'Resumo dos caixas, Débitos, Créditos e informações adicionais', 'ResumoCaixasDebitosCreditosEInformacoesAdicionais');
INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (46, 'Numero da folha de pagamento Ano referente e mês referente', 'FolhaDePagamentoAnoEMes');
INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (47, 'Data inicial, data final e situacao da conta', 'DataInicialFinalESituacaoConta');
INSERT INTO FiltroRelatorio (Cd_FiltroRelatorio, Ds_FiltroRelatorio, Nm_FiltroRelatorio) VALUES (48, 'Historico de cheque troco', 'HistoricoChequeTroco');

INSERT INTO FonteIncidenciaImposto (Cd_FonteIncidenciaImposto, Nm_FonteIncidenciaImposto) VALUES (1, 'IBPT');
INSERT INTO FonteIncidenciaImposto (Cd_FonteIncidenciaImposto, Nm_FonteIncidenciaImposto) VALUES (2, 'FECOMBUSTIVEIS');

INSERT INTO GrupoProduto (Cd_GrupoProduto, Ic_Sincronizado, Nm_GrupoProduto, Tx_Despesa, Tx_Margem, Vl_Despesa, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, 0, 'APURAÇÃO ICMS ST', 0, 0, 0, 0, 0);

INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (1, 'DIESEL COMUM');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (2, 'DIESEL ADITIVADO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (3, 'DIESEL S10');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (4, 'DIESEL S10 ADITIVADO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (5, 'GASOLINA COMUM');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (6, 'GASOLINA ADITIVADA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (7, 'ETANOL');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (8, 'ETANOL ADITIVADO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (9, 'GASOLINA PREMMIUM');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (10, 'ARLA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (11, 'QUEROSENE');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (12, 'GNV');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (13, 'OLEO DE MOTOR');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (14, 'LUBRIFICANTE');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (15, 'OLEO 2T');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (16, 'OLEO DE DIFERENCIAL');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (17, 'OLEO HIDRAULICO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (18, 'OLEO DE FREIO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (19, 'OLEO DE CAMBIO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (20, 'FILTRO DE AR');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (21, 'FILTRO DE AR CONDICIONADO AUTOMOVEL');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (22, 'FILTRO DE OLEO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (23, 'FILTRO DE COMBUSTIVEL');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (24, 'FILTRO DE AGUA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (25, 'FILTRO HIDRAULICO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (26, 'FILTRO DE TRANSMISSAO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (27, 'FLUIDO DE FREIO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (28, 'FLUIDO DE RADIADOR');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (29, 'ADITIVO RADIADOR');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (30, 'ADITIVO COMBUSTIVEL');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (31, 'ADITIVO PARABRISA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (32, 'LAVAGEM EXPRESSA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (33, 'LAVAGEM COMPLETA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (34, 'EXTINTOR');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (35, 'GRAXA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (36, 'MANUTENCAO GERAL');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (37, 'MAO DE OBRA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (38, 'TROCA DE OLEO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (39, 'PALHETA');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (40, 'PECAS');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (41, 'PULVERIZACAO ANTI-FERRUGEM');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (42, 'POLIMENTO CRISTALIZADO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (43, 'BALANCEAMENTO');
INSERT INTO GrupoProdutoTef (Cd_GrupoProdutoTef, Nm_GrupoProdutoTef) VALUES (44, 'OUTROS');

INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 320102001, 0.6869, 1.851);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 320102002, 0.6869, 1.851);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 320102003, 0.7021, 2.3611);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 320102005, 0.7021, 2.3611);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 810101001, 0.2418, 0.6938);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 810101002, 0.2418, 0.6938);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 820101033, 0.0192, 0.6682);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 820101034, 0.0192, 0.6682);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 820101012, 0.0192, 0.6594);
INSERT INTO ImpostoFecombustiveis (Cd_UF, Cd_ProdutoANP, Vl_FederalSeProdutoNacional, Vl_EstadualSeProdutoNacional) VALUES (14, 820101013, 0.0192, 0.6594);

INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 270, 'Caixa venda', 'Venda de Combustível Caixa X LMC', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 271, 'Apuracao ST', 'ICMS ST do estoque Inicial (valores e origem)', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 272, 'Apuracao ST', 'ICMS ST Nota Entrada', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 273, 'Nota fiscal de saida', 'Nota de saída, por período de emissão', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 274, 'Margem de contribuicao', 'Margem de Contribuição (venda bruta / venda líquida),por período de emissão', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 276, 'Recebimento', 'Posição da Carteira - Sintético', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 277, 'Transacao TEF', 'Transacao TEF por caixa - Analítico', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 278, 'Conta a receber', 'Nfce não faturadas - Analítico', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 279, 'Conta a receber', 'Nfce não faturadas - Sintético', 1, 5);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 18, 'PDV', 'Resultado de Caixas', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 186, 'PDV', 'Estoque de Combustíveis - Físico', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 187, 'PDV', 'Estoque de Combustíveis - Sistema', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 205, 'PDV', 'Lançamento Pontoprograma Fidelidade', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 221, 'PDV', 'Combustíveis vendidos', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 222, 'PDV', 'Combustiveis vendidos', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 223, 'PDV', 'Encerrantes Caixa', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 226, 'PDV', 'Produtos Vendidos - Sintético', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 227, 'PDV', 'Recebimentos - Analítico', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 228, 'PDV', 'Recebimentos - Sintético', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 230, 'PDV', 'Serviços vendidos - Sintético', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 231, 'PDV', 'Veículos bloqueados', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 232, 'PDV', 'Vendas a Crédito - Analítico', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 261, 'PDV', 'Transação TEF', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 100, 'Bico', 'Abastecimentos (Todos em um periodo)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 100, 'BicoInterno', 'Abastecimentos (Todos em um periodo)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 140, 'Bico', 'Abastecimentos e NFC-e (Todos em um periodo)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 166, 'kardex', 'Histórico do Custo Médio', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 167, 'kardex', 'Kardex - Analítico', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 168, 'kardex', 'Kardex - Sintético', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 140, 'BicoInterno', 'Abastecimentos e NFC-e (Todos em um periodo)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 166, 'ProdutoInterno', 'Histórico do Custo Médio', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 167, 'ProdutoInterno', 'Kardex - Analítico', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 168, 'ProdutoInterno', 'Kardex - Sintético', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 169, 'ProdutoInterno', 'Venda de produtos, por período de emissão (Cupom Fiscal e Nfce)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 169, 'Itens vendidos', 'Venda de produtos, por período de emissão (Cupom Fiscal e Nfce)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 224, 'PDV', 'Combustiveis vendidos', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 72, 'ClienteInterno', 'Conta a receber pendente - faturado e não faturado - todos', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 73, 'ClienteInterno', 'Conta a receber pendente - faturado e não faturado - todos', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 108, 'ClienteInterno', 'Contas a receber liquidada', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 122, 'ClienteInterno', 'Conta a receber pendente - faturado e não faturado - todos', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 174, 'ClienteInterno', 'Itens com venda proibida', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 218, 'ClienteInterno', 'Relação de abastecimentos e produtos, por período de emissão', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 219, 'ClienteInterno', 'Vendas, por período de emissão (Cupom fiscal e Nfce)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 225, 'ClienteInterno', 'Vendas com preço diferenciado, por período de emissão (Cupom fiscal e Nfce)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 72, 'Conta a receber', 'Conta a receber pendente - faturado e não faturado - todos', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 73, 'Conta a receber', 'Conta a receber pendente - faturado e não faturado - todos', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 225, 'Venda com desconto', 'Vendas com preço diferenciado, por período de emissão (Cupom fiscal e Nfce)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 229, 'ClienteInterno', 'Produtos com preço negociado', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 264, 'Recebimento', 'Recebimentos de contas (TODOS), por período de recebimento', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 275, 'Transacao Beblue', 'Resgate cashback beblue', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 89, 'ClienteInterno', 'Veículo (TODOS)', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 141, 'ClienteInterno', 'Identificação do cliente', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 255, 'ClienteInterno', 'Recebimentos de contas (TODOS), por período de recebimento', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 260, 'Nota fiscal de saida', 'Notas de saída somada por tipo de recebimento, por período de emissão, totalizado por dia', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 266, 'ClienteInterno', 'Margem de Contribuição,por período de emissão', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 259, 'Nota fiscal de entrada', 'Relação de custos e margens', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 259, 'NotaEntradaInterno', 'Relação de custos e margens', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 142, 'ClienteInterno', 'Cheque em carteira', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 234, 'CaixaInterno', 'Resumo dos caixas', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 233, 'Recebimento', 'Recebiveis Cartões -  Analítico', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 251, 'FaturamentoNfceInterno', 'Nfce agrupado por produto', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 252, 'FaturamentoNfceInterno', 'Nfce agrupado por veiculo', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 280, 'FaturamentoNfceInterno', 'Fatura', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 281, 'FaturamentoNfceInterno', 'Produtos e serviços adquiridos', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 282, 'FaturamentoNfceInterno', 'Protocolo de entrega de Nfce', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 283, 'FaturamentoCartaFreteInterno', 'Fatura', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 284, 'FaturamentoCartaFreteInterno', 'Relação carta frete', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 285, 'FolhaDePagamentoInterno', 'Folha', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 286, 'Transacao TEF', 'Transacao TEF por caixa - Sintético', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 287, 'FaturamentoCartaoCreditoInterno', 'Cartões', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 288, 'FaturamentoValeInterno', 'Fatura', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 289, 'FaturamentoValeInterno', 'Vales', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 290, 'FaturamentoFidelidadeInterno', 'Fatura', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 63, 'FaturamentoCupomInterno', 'Protocolo de entrega de cupons', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 285, 'Folha De Pagamento', 'Folha de pagamento por ano e mes de referencia', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 291, 'FaturamentoOutrasReceitasInterno', 'Fatura', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 292, 'FaturamentoCupomInterno', 'Fatura', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 293, 'FaturamentoCupomInterno', 'Relacao de cupons com valor burto e desconto', 1, 0);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 299, 'Transacao Beblue', 'Acúmulos Beblue sintético, totalizado por Operador de caixa', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 300, 'Transacao Beblue', 'Resgate Beblue sintético, totalizado por Operador de caixa', 1, 1);
INSERT INTO LocalRelatorioMostrado (Cd_PessoaUsuaria, Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01, Ic_UtilizadoSistema05) VALUES (1, 301, 'Transacao Beblue', '1000 CPF com maiores acúmulos Beblue com relatório detalhando por operador', 1, 1);

INSERT INTO ModeloMedidorDeTanque (Cd_ModeloMedidorDeTanque, Ds_ModeloMedidorDeTanque) VALUES (2, 'EZETEC');

INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (8, NULL, NULL, 'CASHBACKBEBLUE', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (1, NULL, NULL, 'CARTAO TEF - TROCA ARQUIVOS', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (2, NULL, NULL, 'CHEQUE TEF - TROCA ARQUIVOS', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (3, NULL, NULL, 'CARTAO TECBAN - TROCA ARQUIVOS', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (4, NULL, NULL, 'CHEQUE TECBAN - TROCA ARQUIVOS', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (5, NULL, NULL, 'CARTAO SITEF - TROCA ARQUIVOS', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (6, NULL, NULL, 'CHEQUE SITEF - TROCA ARQUIVOS', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (7, NULL, NULL, 'CARTAO SITEF COMBUSTIVEL - TROCA ARQUIVOS', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (9, NULL, NULL, 'SAGE', NULL);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (10, 'C:\CLIENT\REQ', 'C:\CLIENT\RESP', 'SITEF CARTEIRA DIGITAL', 0);
INSERT INTO ModoAutorizacaoRecebimento (Cd_ModoAutorizacaoRecebimento, Ds_CaminhoRequisicao, Ds_CaminhoResposta, Ds_ModoAutorizacaoRecebimento, Ic_Sincronizado) VALUES (11, NULL, NULL, 'POSTOAKI', 0);

INSERT INTO NCMCapitulo (Cd_NCMCapitulo, Ic_Sincronizado) VALUES (39, 0);

INSERT INTO NCMCapituloCEST (Cd_CEST, Cd_NCMCapitulo, Ic_Sincronizado) VALUES ('2806100', 39, 0);

INSERT INTO NCMItem (Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubPosicao, Ic_Sincronizado) VALUES (39, 9, 23, 30, 0);

INSERT INTO NCMItemCEST (Cd_CEST, Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubPosicao, Ic_Sincronizado) VALUES ('2806100', 39, 9, 23, 30, 0);

INSERT INTO NCMPosicao (Cd_NCMCapitulo, Cd_NCMPosicao, Ic_Sincronizado) VALUES (39, 23, 0);

INSERT INTO NCMPosicaoCEST (Cd_CEST, Cd_NCMCapitulo, Cd_NCMPosicao, Ic_Sincronizado) VALUES ('2806100', 39, 23, 0);

INSERT INTO NCMSubItem (Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubItem, Cd_NCMSubPosicao, Ds_NCM, Ic_Sincronizado, Nm_NCMSubItem, Dt_Inicio) VALUES (39, 9, 23, 0, 30, '39233090', 0, 'GARRAFOES, GARRAFAS, FRASCOS E ARTIGOS SEMELHANTES', '2016-01-01 00:00:00.000');

INSERT INTO NCMSubItemCEST (Cd_CEST, Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubItem, Cd_NCMSubPosicao, Ic_Sincronizado) VALUES ('2806100', 39, 9, 23, 0, 30, 0);

INSERT INTO NCMSubPosicao (Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Ic_Sincronizado) VALUES (39, 23, 30, 0);

INSERT INTO NCMSubPosicaoCEST (Cd_CEST, Cd_NCMCapitulo, Cd_NCMPosicao, Cd_NCMSubPosicao, Ic_Sincronizado) VALUES ('2806100', 39, 23, 30, 0);

INSERT INTO ParametroBoleto (Cd_PessoaUsuaria, Cd_TipoRecebimentoBaixaBoleto) VALUES (1, 3);

INSERT INTO ParametroProgramaFidelidadeAdministradora (Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora, Ic_AceitoEmRecebimentoCartaoPOS, Ic_AceitoEmRecebimentoCartaoTEF, Ic_AceitoEmRecebimentoCheque, Ic_AceitoEmRecebimentoDinheiro, No_RegraAcumulo, Ic_Sincronizado, No_BDFezAtualizacao) VALUES (1, 1, 1, 0, 0, 0, 2, 0, 0);

INSERT INTO Pessoa (Cd_Bairro, Cd_BairroCob, Cd_CgcCpf, Cd_Cidade, Cd_CidadeCob, Cd_Ep, Cd_EpCob, Cd_IMunicipal, Cd_Pessoa, Cd_Telefone, Cd_TipoLogradouro, Cd_TipoLogradouroCob, Cd_UF, Cd_UfCob, Ds_Complemento, Dt_Inclusao, Ic_Sincronizado, Nm_Fantasia, Nm_Logradouro, Nm_LogradouroCob, Nm_Pessoa, No_ChecksumPAF, No_Imovel, No_ImovelCob, No_TipoPessoa, Nm_EMail, No_Atualizacao, No_BDFezAtualizacao) VALUES (2281, 2281, '34.057.171/0001-79', 2174, 2174, '74690-540', '74690-540', '5208707', 2, '(62) 5555-0100/ (62) 5555-0101/(   )     -    -', 81, 81, 10, 10, 'QUADRA28 LOTE 21', '2019-06-28 00:00:00.000', 0, 'POSTO AKI', 'R29', 'R29', 'POSTOAKI DESENVOLVIMENTO TECNOLOGICO LTDA', 0, 122, 122, 2, 'contato@fidelidade.example', 0, 0);

INSERT INTO PrecoProduto (Cd_PessoaUsuaria, Cd_Produto, Vl_Preco, Dt_UltimaEdicao) VALUES (1, 2147483647, 1, '2026-12-14 18:09:42.214');
INSERT INTO PrecoProduto (Cd_PessoaUsuaria, Cd_Produto, Vl_Preco, Dt_UltimaEdicao) VALUES (1, 2147483646, 1, '2026-12-14 18:09:42.217');

INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Cd_ContaMargemContribuicao, Cd_GrupoProduto, Cd_Natureza, Cd_Origem, Cd_Unidade, Fl_Complemento, Fl_VendBomba, Ic_Ativo, Ic_PermitidoVenderFracaoDeUnidade, Nm_Produto, No_PresIcms, No_SitTributaria, No_Tipo, No_TribIcms, Qt_DiferencaInventarioEstoque, Qt_Emitir, Qt_Estoque, Qt_Venda, Tx_BaseCalculo, Tx_Icms, Tx_IcmsStAnterior, Tx_IcmsSub, Vl_BaseCalculoIcmsStAnterior, Vl_CredIcmsMedio, Vl_CredIcmsMedioInicial, Vl_CustoMedio, Vl_PresIcms) VALUES (1, 2147483647, 6, 1, 4, '0', 'UN', 1, 0, 1, 0, 'RESTITUIÇÃO DE ICMS ST - ASPECTO QUANTITATIVO', '0', '060', 2, '0', 0, 0, 1, 1, 0, 0, 0, 0, 0, 0, 0, 1, 0);
INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Cd_ContaMargemContribuicao, Cd_GrupoProduto, Cd_Natureza, Cd_Origem, Cd_Unidade, Fl_Complemento, Fl_VendBomba, Ic_Ativo, Ic_PermitidoVenderFracaoDeUnidade, Nm_Produto, No_PresIcms, No_SitTributaria, No_Tipo, No_TribIcms, Qt_DiferencaInventarioEstoque, Qt_Emitir, Qt_Estoque, Qt_Venda, Tx_BaseCalculo, Tx_Icms, Tx_IcmsStAnterior, Tx_IcmsSub, Vl_BaseCalculoIcmsStAnterior, Vl_CredIcmsMedio, Vl_CredIcmsMedioInicial, Vl_CustoMedio, Vl_PresIcms) VALUES (1, 2147483646, 6, 1, 4, '0', 'UN', 1, 0, 1, 0, 'COMPLEMENTO DE ICMS ST - ASPECTO QUANTITATIVO', '0', '060', 2, '0', 0, 0, 1, 1, 0, 0, 0, 0, 0, 0, 0, 1, 0);

INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (740101008, 'ADITIVO ANTIOXIDANTE PARA BIODIESEL');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (740101005, 'ADITIVOS PARA BIODIESEL');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (740101004, 'ADITIVOS PARA ETANOL HIDRATADO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (740101001, 'ADITIVOS PARA GASOLINA');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (740101006, 'ADITIVOS PARA LUBRIFICANTES');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (740101002, 'ADITIVOS PARA OLEO DIESEL');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810102001, 'ETANOL ANIDRO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810102004, 'ETANOL ANIDRO COM CORANTE');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810102003, 'ETANOL ANIDRO DE REFERENCIA - EAR');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810102002, 'ETANOL ANIDRO FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (130201002, 'ETANOL ANIDRO INSUMO PARA BIODIESEL');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810103001, 'ETANOL FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810101002, 'ETANOL HIDRATADO ADITIVADO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810101001, 'ETANOL HIDRATADO COMUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810101006, 'ETANOL HIDRATADO DE REFERENCIA - EHR');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810101003, 'ETANOL HIDRATADO FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810101004, 'ETANOL HIDRATADO PREMIUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810101005, 'ETANOL HIDRATADO PREMIUM ADITIVADO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (210101001, 'GAS COMBUSTIVEL');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320101001, 'GASOLINA A COMUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320101003, 'GASOLINA A FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320101002, 'GASOLINA A PREMIUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320102001, 'GASOLINA C COMUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320102002, 'GASOLINA C COMUM ADITIVADA');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320102004, 'GASOLINA C FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320102003, 'GASOLINA C PREMIUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320102005, 'GASOLINA C PREMIUM ADITIVADA');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320201001, 'GASOLINA DE AVIACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320201002, 'GASOLINA DE AVIACAO FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320103001, 'GASOLINA DE REFERENCIA - NBR 16038');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320103003, 'GASOLINA DE REFERENCIA - PROCONVE L-6');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (220102001, 'GASOLINA NATURAL (C5+)');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320301002, 'GASOLINA PARA EXPORTACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (650101004, 'GRAXAS DE CALCIO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (650101003, 'GRAXAS DE LITIO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (650101001, 'GRAXAS MINERAIS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620101001, 'HIDRAULICO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510101003, 'OLEO COMBUSTIVEL A FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510101001, 'OLEO COMBUSTIVEL A1');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510101002, 'OLEO COMBUSTIVEL A2');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510102003, 'OLEO COMBUSTIVEL B FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510102001, 'OLEO COMBUSTIVEL B1');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510102002, 'OLEO COMBUSTIVEL B2');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510103001, 'OLEO COMBUSTIVEL 3 (OC3)');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420301003, 'OLEO DIESEL A FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420105001, 'OLEO DIESEL A S10');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420102004, 'OLEO DIESEL A S500');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420102005, 'OLEO DIESEL A S500 - ADITIVADO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420102003, 'OLEO DIESEL A S500 - FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420104001, 'OLEO DIESEL AUTOMOTIVO ESPECIAL - ENXOFRE 200 PPM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420301005, 'OLEO DIESEL B FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101033, 'OLEO DIESEL B S10 - ADITIVADO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101034, 'OLEO DIESEL B S10 - COMUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420106001, 'OLEO DIESEL B S10 AMD 10');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101011, 'OLEO DIESEL B S1800 NAO RODOVIARIO - ADITIVADO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101003, 'OLEO DIESEL B S1800 NAO RODOVIARIO - COMUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101013, 'OLEO DIESEL B S500 - ADITIVADO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101012, 'OLEO DIESEL B S500 - COMUM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420106002, 'OLEO DIESEL B S500 AMD 10');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (830101001, 'OLEO DIESEL DE CANA AMD 100');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420301001, 'OLEO DIESEL DE REFERENCIA - L-6 E P-7');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420301004, 'OLEO DIESEL DE REFERENCIA - MAR-I');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420203001, 'OLEO DIESEL MARITIMO A2 ou DMA2');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420203002, 'OLEO DIESEL MARITIMO B2 ou DMB2');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420201002, 'OLEO DIESEL MARITIMO FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420202001, 'OLEO DIESEL NAUTICO ESPECIAL - ENXOFRE 200 PPM');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101030, 'OLEO DIESEL S10 B20 AUTORIZATIVO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101025, 'OLEO DIESEL S10 B30 AUTORIZATIVO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101006, 'OLEO DIESEL S1800 NAO RODOVIARIO B20 AUTORIZATIVO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101036, 'OLEO DIESEL S1800 NAO RODOVIARIO B30 AUTORIZATIVO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101015, 'OLEO DIESEL S500 B20 AUTORIZATIVO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (820101035, 'OLEO DIESEL S500 B30 AUTORIZATIVO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (611207002, 'OLEO MINERAL BRANCO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (611301001, 'OLEOS BASICOS - GRUPO I');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (610601001, 'OLEOS BASICOS - GRUPO II');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (610701001, 'OLEOS BASICOS - GRUPO III');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510301002, 'OLEOS COMBUSTIVEIS PARA EXPORTACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620601001, 'OLEOS EXTENSORES E PLASTIFICANTES');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (660101001, 'OLEOS LUB. PARAF E GRAXAS INTERMEDIARIOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620401001, 'OLEOS LUBRIFICANTES FERROVIARIOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620301001, 'OLEOS LUBRIFICANTES MARITIMOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620201001, 'OLEOS LUBRIFICANTES PARA AVIACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (630101001, 'OLEOS LUBRIFICANTES USADOS OU CONTAMINADOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (611207004, 'OLEOS VEGETAIS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320301001, 'OUTRAS GASOLINAS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (320103002, 'OUTRAS GASOLINAS AUTOMOTIVAS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (650101002, 'OUTRAS GRAXAS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (140201004, 'OUTRAS MATERIAS - PRIMAS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (310102002, 'OUTRAS NAFTAS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (640401001, 'OUTRAS PARAFINAS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (140101029, 'OUTROS ACIDOS GRAXOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (740101003, 'OUTROS ADITIVOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (810201002, 'OUTROS ALCOOIS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (340101003, 'OUTROS DERIVADOS LEVES');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (430101003, 'OUTROS DERIVADOS MEDIOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (560101003, 'OUTROS DERIVADOS PESADOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (611207001, 'OUTROS ESTERES SINTETICOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (210302001, 'OUTROS GASES');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (210204002, 'OUTROS GASES LIQUEFEITOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (130201001, 'OUTROS INSUMOS BRUTOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (530104001, 'OUTROS INSUMOS PARA ASFALTOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (140101022, 'OUTROS MATERIAIS GRAXOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (510301001, 'OUTROS OLEOS COMBUSTIVEIS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (420301002, 'OUTROS OLEOS DIESEL');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620601004, 'OUTROS OLEOS LUBRIFICANTES ACABADOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620505001, 'OUTROS OLEOS LUBRIFICANTES AUTOMOTIVOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (610501001, 'OUTROS OLEOS LUBRIFICANTES BASICOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (620101008, 'OUTROS OLEOS LUBRIFICANTES INDUSTRIAIS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (610101010, 'OUTROS PARAFINICOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (110208002, 'OUTROS PETROLEOS IMPORTADOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (110110002, 'OUTROS PETROLEOS NACIONAIS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (130202008, 'OUTROS PRODUTOS PARA REPROCESSAMENTO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (410103001, 'OUTROS QUEROSENES');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (610302001, 'OUTROS SINTETICOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (330101007, 'OUTROS SOLVENTES ALIFATICOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (330201009, 'OUTROS SOLVENTES AROMATICOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (730101001, 'OUTROS SUB-PRODUTOS');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (410101001, 'QUEROSENE DE AVIACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (410101002, 'QUEROSENE DE AVIACAO FORA DE ESPECIFICACAO');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (410102001, 'QUEROSENE ILUMINANTE');
INSERT INTO ProdutoANP (Cd_ProdutoANP, Nm_ProdutoANP) VALUES (410102002, 'QUEROSENE ILUMINANTE FORA DE ESPECIFICACAO');

INSERT INTO ProgramaFidelidadeAdministradora (Cd_AdministradoraFidelidade, Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora, Cd_TipoRecebimento, Ic_Sincronizado, Ic_UtilizaAcumulo, Ic_UtilizaResgateComoRecebimento, Nm_ProgramaFidelidadeAdministradora, No_BDFezAtualizacao, No_ProtocoloAutorizacao, Tx_CustoAcumuloFidelidadeAdministradora, Tx_CustoResgateFidelidadeAdministradora, Qt_AcumuloPermitidoPorDia, Qt_AcumuloPermitidoPorMes, Qt_MaximaDeItemPermitido, No_Atualizacao) VALUES (2, 1, 1, 193, 1, 0, 0, 'POSTOAKI', 1, 3, 0, 0, 2, 20, 2, 1);

INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 270, '-', NULL, 1, 0, 'RelVendaLmcXVendaCaixa.rpt', 0, 0, NULL, 0, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 271, '-', NULL, 1, 0, 'IcmsStdoEstoqueInicial01.rpt', 256, 0, NULL, 0, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 272, '-', NULL, 1, 0, 'IcmsStdoEstoque03.rpt', 256, 0, NULL, 0, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 273, '-', NULL, 1, 0, 'RelNotaSaida10.rpt', 0, 0, NULL, 0, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 274, 'Grupo de produto', NULL, 1, 0, 'RelKardex23.rpt', 1, 0, NULL, 0, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 276, '-', NULL, 1, 0, 'RelContaAReceber10Sintetico.rpt', 0, 0, NULL, 0, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 277, '-', NULL, 1, 0, 'TransacaoTEF03.rpt', 0, 0, NULL, 0, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (7, 1, 278, 'Cliente', NULL, 0, 0, 'RelNotaSaida7.rpt', 0, 0, NULL, 0, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (7, 1, 279, '-', NULL, 0, 0, 'RelNotaSaida8.rpt', 0, 0, NULL, 0, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (41, 1, 100, 'Bico', NULL, 1, NULL, 'RelAbastecimento01.rpt', NULL, NULL, NULL, NULL, 'DtInicial,DtFinal', NULL, 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (41, 1, 140, 'Produto', NULL, 1, NULL, 'RelAbastecimento17.rpt', NULL, NULL, 'IcAfericao,IcBaixado', NULL, 'DtInicial,DtFinal', 'IcAfericao,IcBaixado', 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (26, 1, 166, '-', NULL, 1, NULL, 'RelKardex12.rpt', 1, NULL, 'CdGrupoProduto', NULL, 'DtInicial,DtFinal,CdProduto', 'CdGrupoProduto', 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (26, 1, 167, '-', NULL, 1, NULL, 'RelKardex2.rpt', 1, NULL, 'CdGrupoProduto', NULL, 'DtInicial,DtFinal,CdProduto', 'CdGrupoProduto', 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (26, 1, 168, '-', NULL, 1, NULL, 'RelKardex1.rpt', 1, NULL, 'CdGrupoProduto', NULL, 'DtInicial,DtFinal,CdProduto', 'CdGrupoProduto', 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (26, 1, 169, 'Produto', NULL, 1, NULL, 'RelItemNotaSaida05.rpt', 0, NULL, 'CdGrupoProduto', NULL, 'DtInicial,DtFinal', 'CdGrupoProduto', 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (32, 1, 224, 'Funcionário', NULL, 1, NULL, 'RelAbastecimento16PDV5.rpt', NULL, NULL, NULL, NULL, NULL, NULL, 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (42, 1, 72, 'Cliente e Vencimento', NULL, 1, NULL, 'RelContaAReceber1.rpt', 0, NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (42, 1, 73, 'Cliente e Identificação', NULL, 1, NULL, 'RelContaAReceber2.rpt', 0, NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (11, 1, 174, 'Cliente', NULL, 1, NULL, 'RelRestricaoDeVenda.rpt', 0, NULL, 'NoSituacaoCredito', NULL, NULL, 'NoSituacaoCredito', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (28, 1, 219, 'Produto', NULL, 1, NULL, 'RelCupomFiscal22.rpt', 0, NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (28, 1, 225, 'Cliente e Produto', NULL, 1, NULL, 'RelCupomFiscal30.rpt', 0, NULL, 'IcMostrarVendaAcertada,IcMostrarVendaAPrazo', NULL, NULL, 'IcMostrarVendaAcertada,IcMostrarVendaAPrazo', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (28, 1, 229, 'Produto', NULL, 1, NULL, 'RelNegociacaoDePreco03.rpt', 0, NULL, 'DtInicial,DtFinal,CdCliente,IcMostrarVendaAcertada,IcMostrarVendaAPrazo', NULL, NULL, 'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (43, 1, 264, 'Caixa', NULL, 1, NULL, 'RelRecebimento11C.rpt', 0, NULL, NULL, NULL, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 275, '-', NULL, 1, NULL, 'RelResgateFidelidadeAdministradora04.rpt', 0, NULL, NULL, NULL, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (28, 1, 141, '-', NULL, 1, NULL, 'RelIdentificacaoDoCliente.rpt', 0, NULL, 'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo', NULL, NULL, 'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 260, '-', NULL, 1, NULL, 'RelRecebimento18.rpt', 0, NULL, NULL, NULL, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (44, 1, 259, '-', NULL, 1, NULL, 'RelItemNotaEntrada2.rpt', 0, NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (11, 1, 142, 'Situação do caixa + data de depósito', NULL, 1, NULL, 'RelRecebimento10.rpt', 0, NULL, 'NoSituacaoCredito', NULL, 'CdCliente', 'NoSituacaoCredito', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (45, 1, 234, '-', NULL, 1, NULL, 'RelCaixa16.rpt', 0, NULL, NULL, NULL, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 233, 'Bandeira', NULL, 1, NULL, 'MovimentoDiarioRecebivelCartao01.rpt', 64, 64, NULL, NULL, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 251, 'Produto', NULL, 1, NULL, 'RelItemNotaSaida03.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 252, 'Veiculo', NULL, 1, NULL, 'RelItemNotaSaida04.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 280, 'Veiculo', NULL, 1, NULL, 'RelContaAReceber15.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 281, 'Produto', NULL, 1, NULL, 'RelItemNotaSaida02.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 282, '-', NULL, 1, NULL, 'RelNotaSaida11.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 283, '-', NULL, 1, NULL, 'RelCartaFrete03.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 284, '-', NULL, 1, NULL, 'RelCartaFrete1.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (46, 1, 285, '-', NULL, 1, NULL, 'RelFolhaDePagamentoFuncionario.rpt', 0, NULL, 'CdFolhaDePagamento,NoAnoReferencia,NoMesReferencia', NULL, NULL, NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 286, '-', NULL, 1, NULL, 'TransacaoTEF04.rpt', 0, NULL, NULL, NULL, 'DtInicial,DtFinal', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 287, '-', NULL, 1, NULL, 'RelVendaCartao1.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 288, '-', NULL, 1, NULL, 'RelVale03.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 289, '-', NULL, 1, NULL, 'RelVale02.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 290, '-', NULL, 1, NULL, 'RelResgateFidelidadeAdministradora03.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 291, '-', NULL, 1, NULL, 'RelReceita01.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', 'CdContaAReceberFinal', NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 292, '-', NULL, 1, NULL, 'RelCupomFiscal25.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (3, 1, 293, '-', NULL, 1, NULL, 'RelCupomFiscal43.rpt', 0, NULL, 'CdContaAReceberInicial,CdContaAReceberFinal', NULL, 'CdContaAReceberInicial', NULL, NULL);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 299, '-', 'Analisar acumulos de cashback Beblue', 1, 0, 'RelAcumuloBeblue02.rpt', 0, 0, '', 0, 'DtInicial,DtFinal', '', 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 300, '-', 'Analisar resgate de cashback Beblue', 1, 0, 'RelResgateBeblue.rpt', 0, 0, '', 0, 'DtInicial,DtFinal', '', 0);
INSERT INTO Relatorio (Cd_FiltroRelatorio, Cd_PessoaUsuaria, Cd_Relatorio, Ds_Agrupamento, Ds_Aplicacao, Ic_Ativo, Ic_Sincronizado, Nm_ArquivoRelatorio, No_ExecutarAntesChamadaRelatorio, Ic_AlertarSobreFechamentoDiarioAtrasado, Ds_CamposFiltrosDesabilitar, Ic_ExigirSincronizacao, Ds_CamposFiltrosObrigatorio, Ds_CampoFiltroNaoAtribuirParametro, No_BDFezAtualizacao) VALUES (1, 1, 301, '-', 'Analisar acumulos de cashback Beblu', 1, 0, 'RelAcumuloBeblue03.rpt', 0, 0, '', 0, 'DtInicial,DtFinal', '', 0);

INSERT INTO TipoCTe (Cd_PessoaUsuaria, Cd_TipoCTe, Ds_TipoCte, Ic_Sincronizado, No_Modelo, No_Serie) VALUES (1, 1, 'TRANSPORTE DE CARGAS', 1, 57, 1);
INSERT INTO TipoCTe (Cd_PessoaUsuaria, Cd_TipoCTe, Ds_TipoCte, Ic_Sincronizado, No_Modelo, No_Serie) VALUES (1, 2, 'OUTROS SERVIÇOS', 1, 67, 1);

INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (1, 'CSRF', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (2, 'IRRF 0561', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (3, 'IRRF 1708', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (4, 'FGTS', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (5, 'GRRF', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (6, 'FERIAS', 1);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (7, 'FOLHA(SALARIOS)', 1);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (8, 'FOLHA(RESCISÃO)', 1);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (9, 'INSS', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (10, 'NOTA FISCAL', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (999, 'RECIBO', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (11, 'TARIFA BANCARIA', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (13, 'ISSQN RETIDO', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (14, 'VALE TRANSPORTE', 0);
INSERT INTO TipoDocumentoDespesa (Cd_TipoDocumentoDespesa, Nm_TipoDocumentoDespesa, Ic_UtilizadoEmFolha) VALUES (12, 'DAE ICMS', 0);

INSERT INTO TipoLancamentoFluxoCaixa (Cd_PessoaUsuaria, Cd_TipoLancamentoFluxoCaixa, Ds_TipoLancamentoFluxoCaixa) VALUES (1, 23, 'OUTRAS LANCAMENTOS BANCARIOS');

INSERT INTO TipoParametroEmpresaUsuaria (Cd_TipoParametroEmpresaUsuaria, Nm_TipoParametroEmpresaUsuaria) VALUES (1, 'APURAR RESSARCIMENTO E COMPLEMENTAÇÃO DE ICMS ST');
INSERT INTO TipoParametroEmpresaUsuaria (Cd_TipoParametroEmpresaUsuaria, Nm_TipoParametroEmpresaUsuaria) VALUES (2, 'DT_ULTIMOCARGAIMPOSTOIBPT');
INSERT INTO TipoParametroEmpresaUsuaria (Cd_TipoParametroEmpresaUsuaria, Nm_TipoParametroEmpresaUsuaria) VALUES (3, 'UtilizaJetOil');
INSERT INTO TipoParametroEmpresaUsuaria (Cd_TipoParametroEmpresaUsuaria, Nm_TipoParametroEmpresaUsuaria) VALUES (4, 'UtilizaInforlube');
INSERT INTO TipoParametroEmpresaUsuaria (Cd_TipoParametroEmpresaUsuaria, Nm_TipoParametroEmpresaUsuaria) VALUES (5, 'NO_DIA_FINAL_DIFERENCA_CAIXA_FOLHA_PAGAMENTO');

INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, NULL, NULL, 7, 195, 'SAGE', 1, 1, 1, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 9, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, NULL, 'SAGE', 0, 4, 0, 2, 0, 99, 2, 0, 1, 0);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, NULL, NULL, 7, 196, 'CARTÃO', 1, 1, 1, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 6, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, NULL, 'SITEF COMBUSTIVEL', 0, 4, 0, 2, 0, 99, 2, 0, 1, 0);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, NULL, NULL, 7, 197, 'CARTAO', 1, 1, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 5, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0, NULL, 'SITEF', 1, 3, 4, 2, 0, 3, 2, 1, NULL, NULL);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, 0, NULL, 7, 198, 'CASHBACK', 1, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 8, 0, 0, 0, 0, 1, 0, 0, 0, 1, 0, 1, 0, NULL, 'CASHBACK BEBLUE', 0, 4, 4, 2, 0, 99, 2, 0, NULL, NULL);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, 1, 7, 0, 199, NULL, 1, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 'VENDA A PRAZO', NULL, 0, 0, 3, 0, 0, 0, 0, 0, 1, 0, 0, 1, '4', 'PROGRAMA LITRUS', 0, 0, 2, 0, 0, 99, 2, NULL, 1, 1);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, NULL, NULL, 7, 200, 'BAIXA FOLHA DE PGTO', 1, 1, 1, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, NULL, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, NULL, 'BAIXA FOLHA DE PGTO', 0, 4, 0, 2, 0, 99, 2, 0, 1, 0);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, NULL, NULL, 7, 194, 'CARTEIRA', 1, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 10, 0, 0, 0, 1, 1, 0, 0, 0, 0, 0, 0, 0, NULL, 'SITEF CARTEIRA DIGITAL', 0, 3, 4, 2, 0, 3, 1, 1, NULL, NULL);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, 2, NULL, 7, 193, 'FIDELIDADE', 1, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 11, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0, 1, 0, '0', 'POSTOAKI', 0, 4, 4, 2, 0, 99, 2, 0, 0, 0);
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_AdministradoraFidelidade, Cd_BandeiraCartao, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Ds_CadastroECF, Fl_AceitarDataAtual, Fl_AceitarDataFutura, Fl_AceitarDataPassada, Fl_AceitarDuplicidade, Fl_AceitarValorNegativo, Fl_AceitarValorPositivo, Fl_AvisarParaAnotaNumero, Fl_DigAgencia, Fl_DigBanco, Fl_DigCmc7, Fl_DigConta, Fl_DigNumero, Fl_DigOperacao, Fl_DisCobranca, Fl_DisParaSuprimento, Fl_eCartaFrete, Fl_eCheque, Fl_eChequeTroco, Fl_eChequeTrocoRetornado, Cd_ModoAutorizacaoRecebimento, Fl_eTransferenciaBanco, Fl_eValeTrocoCartaFrete, Fl_PermitidoTroco, Fl_PermitirTrocoNaVenda, Fl_SomarNoFaturamento, Ic_eGeradoDeTefOuTecban, Ic_EHaverEmitido, Ic_EHaverRecebido, Ic_EResgateFidelidade, Ic_ExigirRecebimentoMesmoValorCompra, Ic_PermitirSomenteUmCombustivelPorCupom, Ic_Sincronizado, Nm_Mensagem, Nm_TipoRecebimento, No_ChecksumPAF, No_SequenciaColunaRelatorioRecebimentos, No_TipoPagamento, No_TipoVencimento, Vl_AdmitidoDiferencaValorCompraERecebimento, No_FormaPagamentoNfe, No_TipoIntegracaoRecebimento, Ic_AceitoPOS, No_Atualizacao, No_BDFezAtualizacao) VALUES (1, NULL, NULL, 7, 192, '-', 1, 0, 1, 1, 0, 1, 0, 1, 1, 0, 1, 0, 0, 1, 0, 0, 0, 0, 0, NULL, 1, 0, 0, 0, 1, 0, 0, 0, 0, 0, 0, 0, '', 'PIX', 0, 3, 0, 0, 0, 99, 0, NULL, 0, 0);
-- The NFC-e invoice type 105 that script 1642 adds (its INSERT names no columns, so the table's own order
-- is needed there; a database at 1674 already has the row).
INSERT INTO TipoNF (Cd_PessoaUsuaria, Cd_TipoNF, Ds_TipoNF, Ds_ModeloNF) VALUES (1, 105, 'NFC-e(EMISSAO PROPRIA) JET OIL', '65');
