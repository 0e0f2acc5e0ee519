-- A database at version 1600 for the upgrade test: the schema (version 1674) without what the scripts
-- of 1601 to 1674 create or change without first asking whether it is there (on SQL Server too they
-- fail on a database that already has it).
DROP TABLE NfeMDFe
DROP TABLE ProdutoTransportador
DROP TABLE PercursoMDFe
ALTER TABLE MDFe DROP COLUMN Cd_PessoaContratante, Cd_PessoaSeguradora, No_ResponsavelSeguro, Ds_Apolice, Ds_Averbacao, Cd_ProdutoTransportador
-- 1655 moves the price to PrecoProduto and drops this column.
ALTER TABLE Produto ADD Vl_Preco decimal(13,3) NULL
-- 1655 creates it with Cd_AcumuloFidelidadeAdministradora, 1658 builds it again without.
DROP TABLE DescontoFidelidadeAdministradoraAbastecimento
-- 1649 copies ExtratoOFX into a table of the old layout, 1663 adds this column.
ALTER TABLE ExtratoOFX DROP COLUMN Cd_ConciliacaoOFX
-- 1603 fills Relatorio and FiltroRelatorio with INSERT ... SELECT naming no columns: the columns after the
-- ones it fills came later.
ALTER TABLE Relatorio DROP COLUMN Ds_Relatorio, Ds_LocalRelatorio, No_CheckSumPAF
ALTER TABLE FiltroRelatorio DROP COLUMN No_CheckSumPAF
