-- May 2024 of station 22 (LivrosFiscaisTestes.vb): what its users enter before the month's tax books and
-- files are made (README, Database). Its own codes, so the other tests' station 1 is left as it is.
INSERT INTO UF (Cd_UF, Cd_UfIBGE, Ds_SiglaUF, Nm_UF) VALUES (22, 52, 'GO', 'GOIAS');
INSERT INTO Cidade (Cd_Cidade, Cd_CidadeIBGE, Cd_UF, Nm_Cidade) VALUES (2200, 5208707, 22, 'GOIANIA');
INSERT INTO Bairro (Cd_Bairro, Cd_Cidade, Nm_Bairro) VALUES (2200, 2200, 'CENTRO');
INSERT INTO TipoLogradouro (Cd_TipoLogradouro, Ds_AbreviadoTipoLogradouro, Nm_TipoLogradouro) VALUES (22, 'R', 'RUA');
INSERT INTO AtividadeEconomica (Cd_AtividadeEconomica, Ic_VendeCombustiveis, Nm_AtividadeEconomica) VALUES ('4731-8/00', 1, 'COMERCIO VAREJISTA DE COMBUSTIVEIS');
INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Nm_Fantasia, Cd_CgcCpf, Cd_IEstRg, No_TipoPessoa, Cd_Cidade, Cd_UF, Cd_Bairro, Cd_TipoLogradouro, Nm_Logradouro, No_Imovel, Cd_Ep, Cd_Telefone) VALUES
  (22, 'POSTO VINTE E DOIS LTDA', 'POSTO 22', '44.666.777/0001-65', '101234567', 2, 2200, 22, 2200, 22, 'DAS PALMEIRAS', 100, '74000-000', '(62) 3333-4444/(   )     -    -/(   )     -    -'),
  (2201, 'CONTADOR DE TESTE', NULL, '123.456.789-09', NULL, 1, 2200, 22, 2200, 22, 'DOS CONTADORES', 1, '74000-000', '(62) 3222-0000/(   )     -    -/(   )     -    -'),
  (2202, 'ESCRITORIO CONTABIL LTDA', NULL, '22.333.444/0001-81', NULL, 2, 2200, 22, 2200, 22, 'DOS CONTADORES', 2, '74000-000', NULL),
  (2203, 'DISTRIBUIDORA DE COMBUSTIVEIS SA', NULL, '33.444.555/0001-81', '102345678', 2, 2200, 22, 2200, 22, 'DA INDUSTRIA', 500, '74000-000', NULL),
  (2204, 'TRANSPORTADORA CLIENTE LTDA', NULL, '55.666.777/0001-81', '103456789', 2, 2200, 22, 2200, 22, 'DO TRANSPORTE', 40, '74000-000', NULL),
  (2205, 'FRENTISTA DE TESTE', NULL, '987.654.321-00', NULL, 1, 2200, 22, 2200, 22, 'DOS FRENTISTAS', 5, '74000-000', NULL);
INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica, Cd_FornecedorContador, Cd_FornecedorEscritorioContabilidade, Cd_Crc, Dt_UltimoFechamentoFiscal,
  Tx_Pis, Tx_Cofins, No_TipoSpedPisCofins, No_OpcaoTributacaoReceitaFederal, Ic_ExportarNotaDeEntradaSemCredito) VALUES (22, '4731-8/00', 2201, 2202, 'GO012345', '2024-05-31', 1.65, 7.6, 1, 3, 1);
INSERT INTO ParametroSpedPisCofins (Cd_PessoaUsuaria, Ds_IdentificacaoContaContabilM400, Ds_IdentificacaoContaContabilM410, Ds_IdentificacaoContaContabilM800, Ds_IdentificacaoContaContabilM810)
  VALUES (22, '3.1.01', '3.1.01', '3.1.01', '3.1.01');
INSERT INTO Usuario (Cd_PessoaUsuaria, Cd_Usuario, Nm_Usuario, Ds_CriptoSenha, FlMCupomFiscal_C, FlMCupomFiscal_I, FlMCupomFiscal_A, FlMCupomFiscal_E) VALUES (22, 1, 'POS', 'SENHA', '1', '1', '1', '1');
INSERT INTO Fornecedor (Cd_Fornecedor, Cd_PessoaUsuaria, Ds_EMail) VALUES (2201, 22, 'contador@teste.example'), (2202, 22, 'escritorio@teste.example'), (2203, 22, 'nfe@distribuidora.example');
INSERT INTO Cliente (Cd_Cliente, Cd_PessoaUsuaria) VALUES (2204, 22);
INSERT INTO Funcionario (Cd_Funcionario, Cd_PessoaUsuaria) VALUES (2205, 22);
INSERT INTO Unidade (Cd_Unidade, Ds_UnidadeMedida) SELECT 'LT', 'LITRO' WHERE NOT EXISTS (SELECT * FROM Unidade WHERE Cd_Unidade = 'LT');
INSERT INTO GrupoTributacaoPIS (Cd_GrupoTributacaoPIS, Nm_GrupoTributacaoPIS, No_CstEntrada, No_CstSaida, No_NaturezaReceita) VALUES (22, 'COMBUSTIVEIS MONOFASICO', 70, 4, 101);
INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Cd_Unidade, Cd_GrupoTributacaoPIS, Ds_ClassificacaoFiscal, No_SitTributaria, No_TribIcms, Cd_Origem, No_Tipo, Ic_Ativo, Fl_VendBomba)
  VALUES (22, 2210, 'GASOLINA COMUM', 'LT', 22, '27101259', '060', 'F', '0', 1, 1, 1);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, No_NaturezaPisCofins) SELECT 1652, 'COMPRA DE COMBUSTÍVEL OU LUBRIFICANTE PARA COMERCIALIZAÇÃO', 1, 0, 0
  WHERE NOT EXISTS (SELECT * FROM CFOP WHERE Cd_Cfop = 1652);
INSERT INTO CFOP (Cd_Cfop, Ds_Cfop, Ic_GeraCreditoIcms, Ic_GeraCreditoPisCofins, No_NaturezaPisCofins) SELECT 5656, 'VENDA DE COMBUSTÍVEL OU LUBRIFICANTE ADQUIRIDO DE TERCEIROS A CONSUMIDOR FINAL', 0, 0, 0
  WHERE NOT EXISTS (SELECT * FROM CFOP WHERE Cd_Cfop = 5656);
INSERT INTO TipoNF (Cd_PessoaUsuaria, Cd_TipoNF, Ds_TipoNF, Ds_ModeloNF, Ds_Serie, Ic_DisponivelNaEntrada, Ic_DisponivelNaSaida) VALUES
  (22, 3, 'NF-E DE TERCEIROS', '55', '1', 1, 0), (22, 103, 'NF-E', '55', '1', 0, 1);
-- In: 15,000 l of petrol bought from the distributor (CFOP 1652, ICMS already withheld: CST 060, all of it "other").
INSERT INTO NotaEntrada (Cd_PessoaUsuaria, Cd_Fornecedor, Cd_TipoNF, No_Nota, No_Entrada, Ds_Serie, Cd_Cfop, Ds_ChaveNfe, Dt_Emissao, Dt_Entrega, Ic_Concluido, No_StatusNFe, No_TipoFrete,
  Vl_Total, Vl_TotProd, Vl_BasCalIcms, Vl_Icms, Vl_BasCalIcmsST, Vl_IcmsST, Vl_IPI, Vl_Frete, Vl_Seguro, Vl_OutrasDespesas, Vl_DescontoGeral, Vl_AcrescimoGeral)
  VALUES (22, 2203, 3, 4501, 2201, '1', '1652', '52240533444555000181550010000045011000045012', '2024-05-09', '2024-05-10', 1, 1, 0, 78500, 78500, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO ItemNotaEntrada (Cd_PessoaUsuaria, No_Entrada, No_Item, Cd_ProdutoItem, Cd_CfopItem, Cd_Operacao, No_SitTributaria, No_CstPisCofins, Qt_UnidadeItem, Vl_UnitNota, Vl_UnitFinal, Vl_TotalItem,
  Tx_DescontoItem, Vl_DescontoItem, Vl_RateioDescontoGeral, Vl_RateioAcrescimoGeral, Vl_Despesas, Vl_DespesaTotal, Vl_Frete, Vl_IcmsSTItem, Vl_IpiItem, Vl_FCPSTItem, Tx_Icms, Vl_BaseCalculoIcms,
  Tx_IcmsRegistroEntrada, Vl_BaseCalculoICMSRegistroEntrada, Vl_IsentasOuNaoTributadaRegistroEntrada, Vl_OutrasRegistroEntrada, Vl_BCPis, Vl_BCCofins)
  VALUES (22, 2201, 1, 2210, '1652', 1, '060', 70, 15000, 5.2333, 5.2333, 78500, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 78500, 0, 0);
-- In again: 10,000 l more on the 23rd (its C190 is made on the same connection as the first one's).
INSERT INTO NotaEntrada (Cd_PessoaUsuaria, Cd_Fornecedor, Cd_TipoNF, No_Nota, No_Entrada, Ds_Serie, Cd_Cfop, Ds_ChaveNfe, Dt_Emissao, Dt_Entrega, Ic_Concluido, No_StatusNFe, No_TipoFrete,
  Vl_Total, Vl_TotProd, Vl_BasCalIcms, Vl_Icms, Vl_BasCalIcmsST, Vl_IcmsST, Vl_IPI, Vl_Frete, Vl_Seguro, Vl_OutrasDespesas, Vl_DescontoGeral, Vl_AcrescimoGeral)
  VALUES (22, 2203, 3, 4580, 2202, '1', '1652', '52240533444555000181550010000045801000045806', '2024-05-22', '2024-05-23', 1, 1, 0, 53000, 53000, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO ItemNotaEntrada (Cd_PessoaUsuaria, No_Entrada, No_Item, Cd_ProdutoItem, Cd_CfopItem, Cd_Operacao, No_SitTributaria, No_CstPisCofins, Qt_UnidadeItem, Vl_UnitNota, Vl_UnitFinal, Vl_TotalItem,
  Tx_DescontoItem, Vl_DescontoItem, Vl_RateioDescontoGeral, Vl_RateioAcrescimoGeral, Vl_Despesas, Vl_DespesaTotal, Vl_Frete, Vl_IcmsSTItem, Vl_IpiItem, Vl_FCPSTItem, Tx_Icms, Vl_BaseCalculoIcms,
  Tx_IcmsRegistroEntrada, Vl_BaseCalculoICMSRegistroEntrada, Vl_IsentasOuNaoTributadaRegistroEntrada, Vl_OutrasRegistroEntrada, Vl_BCPis, Vl_BCCofins)
  VALUES (22, 2202, 1, 2210, '1652', 1, '060', 70, 10000, 5.3, 5.3, 53000, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 53000, 0, 0);
-- Out: 500 l sold to a carrier on the station's NF-e, and the line of the exit book its saving writes.
INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Cd_SequencialNota, Cd_Pessoa, Cd_Destinatario, Cd_Cfop, Cd_Operacao, Ds_ChaveNfe, Dt_Emissao, No_StatusNFe, Ic_Cancelada,
  Vl_Total, Vl_TotalLiquido, Vl_TotProd, Vl_BasCalIcms, Vl_Icms, Vl_BasCalIcmsST, Vl_IcmsST, Vl_IPI, Vl_OutrasDespesas)
  VALUES (22, 103, 1201, 2201, 2204, 2204, '5656', 1, '52240544666777000165550010000012011000012018', '2024-05-20', 1, 0, 2945, 2945, 2945, 0, 0, 0, 0, 0, 0);
INSERT INTO ItemNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Item, Cd_Produto, Cd_CfopItem, No_SitTributaria, No_CstPisCofins, Qt_Unidade, Vl_UnitVenda, Vl_UnitTabela,
  Vl_DescontoItem, Vl_AcrescimoItem, Vl_OutrasDespesasItem, Tx_Icms, Tx_BaseCalculo, Vl_BCIcmsItem, Vl_IcmsItem, Vl_BCIcmsSTItem, Vl_IcmsSTItem, Vl_IPIItem, Vl_BCPis, Vl_BCCofins)
  VALUES (22, 103, 1201, 1, 2210, '5656', '060', 4, 500, 5.89, 5.89, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO RegistroDeSaidaICMS (Cd_PessoaUsuaria, No_Ano, No_Mes, Cd_TipoNF, No_DocumentoFiscalInicial, No_DocumentoFiscalFinal, Cd_Cfop, Tx_Icms, Dt_Escrituracao,
  Vl_Contabil, Vl_BaseCalculoICMS, Vl_Icms, Vl_IsentasOuNaoTributada, Vl_Outras) VALUES (22, 2024, 5, 103, 1201, 1201, 5656, 0, '2024-05-20', 2945, 0, 0, 0, 2945);
-- The controller's entry of this machine for the back office (module 1) of the station, which SPED Contribuições lists.
INSERT INTO ModuloSistema (IdModuloSistema, NmModuloSistema) SELECT 1, 'VALOR WINDOWS' WHERE NOT EXISTS (SELECT * FROM ModuloSistema WHERE IdModuloSistema = 1);
INSERT INTO Cliente (IdCliente, CdCnpjOucCpf, NmApelido, NmCliente) VALUES (2200, '44666777000165', 'POSTO 22', 'POSTO VINTE E DOIS LTDA');
