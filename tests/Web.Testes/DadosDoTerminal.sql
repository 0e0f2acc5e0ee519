-- Test data for the POS Sitef web app (001): one fuel station (EmpresaUsuaria 1) with the rows the
-- terminal's actions read. Loaded by ./start after the schema and its first rows (SQL_CARGA).
-- The system user's password is md5('POSSITEF') (start with SENHAUSUARIOSISTEMA set to it); the
-- attendant 10 logs in with '1234' (SENHA_HASH empty). The terminal's files go to /tmp/PosSitef (an
-- absolute folder: under Mono a relative one with backslashes is not found by File.Exists). The Beblue
-- stand-in answers on 127.0.0.1:8091.

INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Nm_Fantasia, Cd_CgcCpf, No_TipoPessoa) VALUES (1, 'POSTO DE TESTE LTDA', 'POSTO DE TESTE', '11222333000181', 2);
INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Cd_CgcCpf, No_TipoPessoa) VALUES (10, 'JOAO FRENTISTA', '52998224725', 1);
INSERT INTO AtividadeEconomica (Cd_AtividadeEconomica, Nm_AtividadeEconomica, Ic_VendeCombustiveis) VALUES ('4731800', 'COMERCIO VAREJISTA DE COMBUSTIVEIS', 1);
INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica, Dt_UltimoFechamento) VALUES (1, '4731800', '2020-01-01');
INSERT INTO Funcionario (Cd_Funcionario, Cd_PessoaUsuaria, Dt_Admissao) VALUES (10, 1, '2020-01-01');
-- FlCProdutos_C: the users may look products up (ProdutoBP's permission check, reached by Index).
INSERT INTO Usuario (Cd_PessoaUsuaria, Cd_Usuario, Nm_Usuario, Ds_CriptoSenha, FlCProdutos_C) VALUES (1, 1, 'SISTEMA', '795a08e336a7d64a93c798a0e2abd914', '1');
INSERT INTO Usuario (Cd_PessoaUsuaria, Cd_Usuario, Nm_Usuario, Ds_CriptoSenha, Cd_Funcionario, FlCProdutos_C) VALUES (1, 2, 'JOAO', '81dc9bdb52d04dc20036dbd8313ed055', 10, '1');

INSERT INTO ParametroTerminalTEF (Cd_PessoaUsuaria, Ds_CaminhoArquivosTerminalTEF, Ds_MensgaemInicialTerminalTEF, No_PortaServidorDeTerminalTEF, No_TimeOutTerminalTEF, Qt_MaximoConexoesSimultaneas, Ic_PermitidoPreAbastecimento, No_ModoIdentificarFrentista, No_ModoIdentificarCaixa, Qt_TempoMaximoMinutosMostrarAbastecimento, Qt_MaximaDeParcelas, No_TipoParcelamento, No_TipoRecebimentoAceito, Ds_Loja)
  VALUES (1, '/tmp/PosSitef/TerminaisTEF', 'POSTO DE TESTE', 4096, 60, 5, 1, 3, 1, 600, 3, 1, 0, '00000001');
INSERT INTO TerminalTEF (Cd_PessoaUsuaria, Cd_TerminalTEF, Ds_IdentificadorTerminalTEF, Ds_ModeloTerminal, Ds_SerialTerminalTEF) VALUES (1, 7, 'T1', 'POS', '123456');
INSERT INTO TerminalTEF (Cd_PessoaUsuaria, Cd_TerminalTEF, Ds_IdentificadorTerminalTEF, Ds_ModeloTerminal, Ds_SerialTerminalTEF) VALUES (1, 8, 'T2', 'POS', '123457');
INSERT INTO TerminalTEF (Cd_PessoaUsuaria, Cd_TerminalTEF, Ds_IdentificadorTerminalTEF, Ds_ModeloTerminal, Ds_SerialTerminalTEF) VALUES (1, 9, 'T3', 'POS', '123458');

INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Cd_Unidade, Ic_Ativo, No_Tipo, Fl_VendBomba) VALUES (1, 1, 'GASOLINA COMUM', 'LT', 1, 2, 1);
INSERT INTO Bomba (Cd_Bomba, Cd_PessoaUsuaria, Cd_ModeloBomba, Ds_SerieBomba) VALUES (1, 1, 1, 'B1');
INSERT INTO AutomacaoBomba (Cd_AutomacaoBomba, Cd_PessoaUsuaria, Cd_ModeloAutomacaoBombas) VALUES (1, 1, 1);
INSERT INTO Bico (Cd_Bico, Cd_PessoaUsuaria, Cd_Bomba, Cd_Produto, Cd_Caixa, Cd_AutomacaoBomba, Ds_Bico, No_Bomba, No_Mangueira, No_TipoControleResponsabilidade, Fl_BloquearBico, De_EnderecoLogicoBico)
  VALUES (1, 1, 1, 1, 1, 1, '01', 1, 1, 1, 0, '01');

INSERT INTO Caixa (Cd_Caixa, Cd_Funcionario, Cd_PessoaUsuaria, Cd_Situacao, Cd_TipoCaixa, Dt_Abertura, Hr_Abertura, No_Sequencial)
  VALUES (1, 10, 1, 1, 1, CAST(GETDATE() AS date), '06:00:00', 1);

INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Bico, Cd_Caixa, Cd_Produto, Cd_FuncionarioAbasteceu, No_Bomba, No_Mangueira, Qt_Litros, Vl_Preco, Vl_Total, Dt_Termino, Ic_Baixado, Ic_Afericao, Ic_MarcadoPOS, Tp_OrigemRegistro)
  VALUES (101, 1, 1, 1, 1, 10, 1, 1, 10, 5.50, 55.00, GETDATE(), 0, 0, 0, 1);
INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Bico, Cd_Caixa, Cd_Produto, Cd_FuncionarioAbasteceu, No_Bomba, No_Mangueira, Qt_Litros, Vl_Preco, Vl_Total, Dt_Termino, Ic_Baixado, Ic_Afericao, Ic_MarcadoPOS, Tp_OrigemRegistro)
  VALUES (102, 1, 1, 1, 1, 10, 1, 1, 20, 5.50, 110.00, GETDATE(), 0, 0, 0, 1);
INSERT INTO Abastecimento (Cd_Abastecimento, Cd_PessoaUsuaria, Cd_Bico, Cd_Caixa, Cd_Produto, Cd_FuncionarioAbasteceu, No_Bomba, No_Mangueira, Qt_Litros, Vl_Preco, Vl_Total, Dt_Termino, Ic_Baixado, Ic_Afericao, Ic_MarcadoPOS, Tp_OrigemRegistro)
  VALUES (103, 1, 1, 1, 1, 10, 1, 1, 5, 5.50, 27.50, GETDATE(), 0, 0, 0, 1);

-- 5 cash; 197 (SITEF: the card type, also the pre-receipt the terminal opens before it is paid) and 198 (Beblue cashback)
-- come with the first rows (DadosIniciais.sql), as the upgrade scripts insert them.
INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Nm_TipoRecebimento, Ic_AceitoPOS, Fl_AceitarValorPositivo, Fl_AceitarDataAtual, Fl_PermitidoTroco) VALUES (1, 9, 5, 'DINHEIRO', 1, 1, 1, 1);

-- Program 2: program 1 is the POSTOAKI one the 1655 upgrade script adds (first rows).
INSERT INTO ProgramaFidelidadeAdministradora (Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora, Nm_ProgramaFidelidadeAdministradora, Ds_Url, Ds_ChaveLoja, Cd_TipoRecebimento, Ic_UtilizaAcumulo, Ic_UtilizaResgateComoRecebimento, Qt_AcumuloPermitidoPorDia, Qt_AcumuloPermitidoPorMes, Qt_MaximaDeItemPermitido)
  VALUES (1, 2, 'BEBLUE', 'http://127.0.0.1:8091', 'loja-posto-de-teste', 5, 1, 1, 2, 10, 5);
INSERT INTO ParametroProgramaFidelidadeAdministradora (Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora, Ic_AceitoEmRecebimentoCartaoPOS, Ic_AceitoEmRecebimentoDinheiro, No_RegraAcumulo) VALUES (1, 2, 1, 1, 1);

-- A customer who already had two Beblue accumulations today (the BEBLUE row above allows two a day).
INSERT INTO AcumuloFidelidadeAdministradora (Cd_AcumuloFidelidadeAdministradora, Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora, Ds_CPFCliente, Ds_IdentificacaoVenda, Dt_AcumuloFidelidadeAdministradora, No_Andamento, Vl_Compra)
  VALUES (9001, 1, 2, '11144477735', 'venda-anterior-1', GETDATE(), 2, 40.00);
INSERT INTO AcumuloFidelidadeAdministradora (Cd_AcumuloFidelidadeAdministradora, Cd_PessoaUsuaria, Cd_ProgramaFidelidadeAdministradora, Ds_CPFCliente, Ds_IdentificacaoVenda, Dt_AcumuloFidelidadeAdministradora, No_Andamento, Vl_Compra)
  VALUES (9002, 1, 2, '11144477735', 'venda-anterior-2', GETDATE(), 2, 60.00);
