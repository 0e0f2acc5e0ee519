-- Rows the example reads but does not write, loaded after the schema and its first rows: the company
-- (Pessoa and EmpresaUsuaria 1 with its economic activity), the user it signs in as (EXEMPLO, whose
-- password EXEMPLO is kept as its MD5), the customer who owes (Pessoa and Cliente 100), the employee
-- who records it (Pessoa 200), a receivable type (1, DUPLICATA) and a collection portfolio (CarCob 1).
INSERT INTO AtividadeEconomica (Cd_AtividadeEconomica, Nm_AtividadeEconomica, Ic_VendeCombustiveis) VALUES ('4731800', 'COMERCIO VAREJISTA DE COMBUSTIVEIS', 1);
INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (1, 'AUTO POSTO EXEMPLO LTDA');
INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica) VALUES (1, '4731800');
INSERT INTO Usuario (Cd_PessoaUsuaria, Cd_Usuario, Nm_Usuario, Ds_CriptoSenha) VALUES (1, 1, 'EXEMPLO', 'ac631a41ec967e68301264df9ed96baf');
INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (100, 'TRANSPORTADORA BOA VIAGEM LTDA');
INSERT INTO Cliente (Cd_PessoaUsuaria, Cd_Cliente, Fl_BloqAutCredito) VALUES (1, 100, 0);
INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa) VALUES (200, 'OPERADOR DO CAIXA');
INSERT INTO TipoContaAReceber (Cd_TipoContaAReceber, Nm_ContaReceber, Nm_Descricao, Ic_GeraDebitoContaBanco) VALUES (1, 'DUPLICATA', 'DUPLICATA MERCANTIL', 0);
INSERT INTO CarCob (Cd_PessoaUsuaria, Cd_CarCob, Nm_CarCob) VALUES (1, 1, 'CARTEIRA');
