-- The station every test class of Valor.Testes works in, loaded by BancoFixture after the schema and its
-- first rows: the company (Pessoa and EmpresaUsuaria 1, its CNAE and address), the tests' user and the
-- products several classes sell. Each class puts in only its own rows, keyed in its own range (BancoFixture).
INSERT INTO UF (Cd_UF, Cd_UfIBGE, Ds_SiglaUF) VALUES (35, 35, 'SP');
INSERT INTO Cidade (Cd_Cidade, Nm_Cidade, Cd_UF) VALUES (3550308, 'SAO PAULO', 35);
INSERT INTO Bairro (Cd_Bairro, Nm_Bairro, Cd_Cidade) VALUES (1, 'CENTRO', 3550308);
INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Cd_CgcCpf, No_TipoPessoa, Nm_Logradouro, No_Imovel, Cd_Ep, Cd_UF, Cd_Cidade, Cd_Bairro)
  VALUES (1, 'POSTO DE TESTE LTDA', '11222333000181', 2, 'RUA DAS BOMBAS', 100, '01001000', 35, 3550308, 1);
INSERT INTO AtividadeEconomica (Cd_AtividadeEconomica, Nm_AtividadeEconomica, Ic_VendeCombustiveis) VALUES ('4731800', 'COMERCIO VAREJISTA DE COMBUSTIVEIS', 1);
-- Ds_MensagemPDV: the message the PDV prints, which script 1661 makes required.
INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica, Tx_MaxPerdaSobra, Tx_Mora, Dt_UltimoFechamento, Dt_UltimoFechamentoFiscal, Ds_MensagemPDV)
  VALUES (1, '4731800', 0.6, 2, '2024-04-30', '2024-04-30', 'OBRIGADO PELA PREFERENCIA');
-- FlCProdutos_C: the user may look products up (the BPs check it before they read).
INSERT INTO Usuario (Cd_PessoaUsuaria, Cd_Usuario, Nm_Usuario, Ds_CriptoSenha, FlCProdutos_C) VALUES (1, 1, 'POS', 'SENHA', '1');

INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto) VALUES (1, 10, 'GASOLINA COMUM');
INSERT INTO PrecoProduto (Cd_PessoaUsuaria, Cd_Produto, Vl_Preco) VALUES (1, 10, 5.89);
INSERT INTO NaturezaProduto (Cd_Natureza, Cd_CFOPVendaEstadual) VALUES (5, '5656');
INSERT INTO GrupoTributacaoPIS (Cd_GrupoTributacaoPIS, No_CstSaida) VALUES (1, 1);
INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Cd_Unidade, Ic_Ativo, No_Tipo, Ds_ClassificacaoFiscal, Cd_CEST, Cd_Natureza, No_SitTributaria, Ic_SemGTIN, Cd_GrupoTributacaoPIS)
  VALUES (1, 20, 'OLEO 20W50', 'UN', 1, 1, '27101932', '0600500', 5, '060', 1, 1);
INSERT INTO PrecoProduto (Cd_PessoaUsuaria, Cd_Produto, Vl_Preco) VALUES (1, 20, 32.90);
