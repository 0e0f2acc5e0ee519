-- The rows an NF-e (type 103, note 321) and an NFC-e (type 104, note 322) of the station need before
-- NotaSaidaBP sends them (test NotaSaidaSefazTestes): the company with its address, city and state
-- registration, its tax regime, the note types (model and series), a customer, a product with its
-- fiscal fields (NCM, CEST, ANP code, no GTIN, PIS group), the notes with their items, and for the
-- NFC-e an open cash desk and a cash payment. The company and the note types may already be there.
IF NOT EXISTS (SELECT * FROM UF WHERE Cd_UF = 31) INSERT INTO UF (Cd_UF) VALUES (31)
UPDATE UF SET Cd_UfIBGE = 31, Ds_SiglaUF = 'MG', Nm_UF = 'MINAS GERAIS' WHERE Cd_UF = 31
INSERT INTO Cidade (Cd_Cidade, Cd_CidadeIBGE, Cd_UF, Nm_Cidade) VALUES (3106200, 3106200, 31, 'BELO HORIZONTE')
INSERT INTO Bairro (Cd_Bairro, Cd_Cidade, Nm_Bairro) VALUES (31, 3106200, 'CENTRO')
IF NOT EXISTS (SELECT * FROM Pessoa WHERE Cd_Pessoa = 1) INSERT INTO Pessoa (Cd_Pessoa) VALUES (1)
UPDATE Pessoa SET Nm_Pessoa = 'POSTO DE TESTE LTDA', Nm_Fantasia = 'POSTO TESTE', Cd_CgcCpf = '11222333000181', Cd_IEstRg = '0623079040081',
       Nm_Logradouro = 'AVENIDA AFONSO PENA', No_Imovel = 100, Cd_Cidade = 3106200, Cd_UF = 31, Cd_Ep = '30130-000', Cd_Telefone = '(31)3333-4444',
       No_TipoPessoa = 2, Cd_Bairro = 31 WHERE Cd_Pessoa = 1
INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Nm_Fantasia, Cd_CgcCpf, Cd_IEstRg, Nm_Logradouro, No_Imovel, Cd_Cidade, Cd_UF, Cd_Ep, No_TipoPessoa, Cd_Bairro)
VALUES (31, 'TRANSPORTADORA CLIENTE SA', 'CLIENTE', '33.000.167/0001-01', '0010020030040', 'RUA DOS ANDRADAS', 50, 3106200, 31, '30120-000', 2, 31)
IF NOT EXISTS (SELECT * FROM AtividadeEconomica WHERE Cd_AtividadeEconomica = '4731800')
    INSERT INTO AtividadeEconomica (Cd_AtividadeEconomica, Nm_AtividadeEconomica, Ic_VendeCombustiveis) VALUES ('4731800', 'COMERCIO DE COMBUSTIVEIS', 1)
IF NOT EXISTS (SELECT * FROM EmpresaUsuaria WHERE Cd_PessoaUsuaria = 1) INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica) VALUES (1, '4731800')
UPDATE EmpresaUsuaria SET No_OpcaoTributacaoReceitaFederal = 3 WHERE Cd_PessoaUsuaria = 1
IF NOT EXISTS (SELECT * FROM TipoNF WHERE Cd_PessoaUsuaria = 1 AND Cd_TipoNF = 103) INSERT INTO TipoNF (Cd_PessoaUsuaria, Cd_TipoNF, Ds_TipoNF) VALUES (1, 103, 'NF-E')
IF NOT EXISTS (SELECT * FROM TipoNF WHERE Cd_PessoaUsuaria = 1 AND Cd_TipoNF = 104) INSERT INTO TipoNF (Cd_PessoaUsuaria, Cd_TipoNF, Ds_TipoNF) VALUES (1, 104, 'NFC-E')
UPDATE TipoNF SET Ds_ModeloNF = CASE Cd_TipoNF WHEN 103 THEN '55' ELSE '65' END, Ds_Serie = '1' WHERE Cd_PessoaUsuaria = 1 AND Cd_TipoNF IN (103, 104)
INSERT INTO GrupoTributacaoPIS (Cd_GrupoTributacaoPIS, Nm_GrupoTributacaoPIS, No_CstSaida) VALUES (4, 'MONOFASICO', 4)
INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Cd_Unidade, Ds_ClassificacaoFiscal, Cd_CEST, Cd_ProdutoANP, Ic_SemGTIN, Cd_GrupoTributacaoPIS, No_SitTributaria)
VALUES (1, 40, 'OLEO DIESEL S10', 'L', '27101921', '0600600', 820101034, 1, 4, '060')
INSERT INTO Caixa (Cd_Caixa, Cd_Funcionario, Cd_PessoaUsuaria, Cd_Situacao, Cd_TipoCaixa, Dt_Abertura, Hr_Abertura, No_Sequencial) VALUES (71, 71, 1, 1, 1, CAST(GETDATE() AS date), '06:00:00', 1)
INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Cd_Pessoa, Cd_Destinatario, Cd_Caixa, Cd_Operacao, Cd_SequencialNota, Dt_Emissao, Hr_Emissao, Dt_Vencimento,
                       Vl_Total, Vl_TotalLiquido, Vl_TotProd, Vl_OutrasDespesas, Vl_Frete, Ds_ImpostoIBPT)
VALUES (1, 103, 321, 31, 31, NULL, 10, 87654321, GETDATE(), '08:00:00', GETDATE(), 540, 540, 540, 0, 0, 'Trib aprox R$ 21,60 Federal e R$ 75,60 Estadual Fonte: IBPT'),
       (1, 104, 322, 0, 0, 71, 10, 87654322, GETDATE(), '08:00:00', GETDATE(), 54, 54, 54, 0, 0, 'Trib aprox R$ 2,16 Federal e R$ 7,56 Estadual Fonte: IBPT')
INSERT INTO ItemNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Item, Cd_Produto, Qt_Unidade, Vl_UnitVenda, Vl_UnitTabela, Vl_DescontoItem, Vl_IcmsSTItem, Vl_IPIItem, Cd_CfopItem, No_SitTributaria, Tx_BaseCalculo)
VALUES (1, 103, 321, 1, 40, 100, 5.40, 5.40, 0, 0, 0, '5656', '060', 100),
       (1, 104, 322, 1, 40, 10, 5.40, 5.40, 0, 0, 0, '5656', '060', 100)
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_TipoRecebimento, Nm_TipoRecebimento, No_FormaPagamentoNfe) VALUES (1, 71, 'DINHEIRO', 1)
INSERT INTO Recebimento (Cd_PessoaUsuaria, No_Recebimento, Cd_TipoRecebimento, Cd_Caixa, Dt_Recebimento, Vl_Recebimento) VALUES (1, 7101, 71, 71, GETDATE(), 54)
INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Recebimento) VALUES (1, 104, 322, 7101)
