' Builds the T-SQL text that upgrades the database schema and seed data for versions 1436, 1437
' and 1442. Each version has a pair of shared functions that return a string built in a
' StringBuilder. The first function of a pair adds columns or tables. The second creates indexes
' and foreign keys and fills data that refer to those new objects, so the first text must run
' before the second. Most statements sit behind IF NOT EXISTS or IF EXISTS checks against
' INFORMATION_SCHEMA or sys catalog views, so they can be re-run on a database that already has
' the change.
Imports System.Text

Partial Class ParametroDALSQL

#Region "AtualizarEstruturaDoBanco [1436 a 1442]"

    ''' <summary>
    ''' Adds three nullable varchar(30) columns to ParametroSpedPisCofins and two nullable
    ''' varchar(200) columns to ResgateFidelidadeAdministradora. Each ALTER is the single statement
    ''' governed by the IF before it, and the blank lines only separate statements. Because the
    ''' columns are nullable, existing rows get NULL and the ALTER succeeds on a populated table.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte1Sql() As String
        Dim cmSql As New StringBuilder
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ParametroSpedPisCofins' AND  COLUMN_NAME = 'Ds_IdentificacaoContaContabilD101')")
        cmSql.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        cmSql.AppendLine("ADD	Ds_IdentificacaoContaContabilD101 varchar(30)  NULL ")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ParametroSpedPisCofins' AND  COLUMN_NAME = 'Ds_IdentificacaoContaContabilD105')")
        cmSql.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        cmSql.AppendLine("ADD	Ds_IdentificacaoContaContabilD105 varchar(30)  NULL ")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ParametroSpedPisCofins' AND  COLUMN_NAME = 'Ds_IdentificacaoContaContabilD100')")
        cmSql.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        cmSql.AppendLine("ADD	Ds_IdentificacaoContaContabilD100 varchar(30)  NULL ")
        cmSql.AppendLine("")

        cmSql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS ")
        cmSql.AppendLine("              Where  TABLE_NAME = 'ResgateFidelidadeAdministradora'")
        cmSql.AppendLine("			         And COLUMN_NAME = 'Ds_StringEnviada')")
        cmSql.AppendLine("Alter Table ResgateFidelidadeAdministradora")
        cmSql.AppendLine("Add Ds_StringEnviada varchar(200) NULL")
        cmSql.AppendLine("")
        cmSql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS ")
        cmSql.AppendLine("              Where  TABLE_NAME = 'ResgateFidelidadeAdministradora'")
        cmSql.AppendLine("			         And COLUMN_NAME = 'Ds_StringRecebida')")
        cmSql.AppendLine("Alter Table ResgateFidelidadeAdministradora")
        cmSql.AppendLine("Add Ds_StringRecebida varchar(200) NULL")
        cmSql.AppendLine("")

        Return cmSql.ToString
    End Function

    ''' <summary>
    ''' Indexes, keys and updates here use the columns added by the 1436 Part 1 text. SQL Server
    ''' resolves the columns of existing tables when a batch compiles, so this text fails if
    ''' submitted before Part 1 or in the same batch.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1436Parte2Sql() As String
        Dim cmSql As New StringBuilder
        ' Index checks look up sys.indexes by name only, so an index with the same name on any
        ' table also skips the CREATE.
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF26ParametroSpedPisCofins')")
        cmSql.AppendLine("CREATE INDEX XIF26ParametroSpedPisCofins ON ParametroSpedPisCofins ( ")
        cmSql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        cmSql.AppendLine("	Ds_IdentificacaoContaContabilD100  ASC)")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF24ParametroSpedPisCofins')")
        cmSql.AppendLine("CREATE INDEX XIF24ParametroSpedPisCofins ON ParametroSpedPisCofins( ")
        cmSql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        cmSql.AppendLine("	Ds_IdentificacaoContaContabilD101  ASC)")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF25ParametroSpedPisCofins')")
        cmSql.AppendLine("CREATE INDEX XIF25ParametroSpedPisCofins ON ParametroSpedPisCofins( ")
        cmSql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        cmSql.AppendLine("	Ds_IdentificacaoContaContabilD105  ASC)")
        cmSql.AppendLine("")
        ' These keys are created without names, so the guard matches on column instead. It looks
        ' for any key on the table whose parent column id equals the new column's id, found
        ' through COLUMNPROPERTY.
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_key_columns WHERE parent_object_id = OBJECT_ID('ParametroSpedPisCofins') AND parent_column_id = COLUMNPROPERTY(OBJECT_ID('ParametroSpedPisCofins'), 'Ds_IdentificacaoContaContabilD100', 'ColumnId'))")
        cmSql.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        ' Each key pairs the company code with the account column. A non-NULL account must
        ' therefore exist in ContaContabil for the same Cd_PessoaUsuaria, while rows whose account
        ' is NULL are not checked.
        cmSql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD100) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_key_columns WHERE parent_object_id = OBJECT_ID('ParametroSpedPisCofins') AND parent_column_id = COLUMNPROPERTY(OBJECT_ID('ParametroSpedPisCofins'), 'Ds_IdentificacaoContaContabilD101', 'ColumnId'))")
        cmSql.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        cmSql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD101) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_key_columns WHERE parent_object_id = OBJECT_ID('ParametroSpedPisCofins') AND parent_column_id = COLUMNPROPERTY(OBJECT_ID('ParametroSpedPisCofins'), 'Ds_IdentificacaoContaContabilD105', 'ColumnId'))")
        cmSql.AppendLine("ALTER TABLE ParametroSpedPisCofins")
        cmSql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Ds_IdentificacaoContaContabilD105) REFERENCES ContaContabil(Cd_PessoaUsuaria,Ds_IdentificacaoContaContabil)")
        cmSql.AppendLine("")
        ' Fills D101 from the company's ParametroSpedPisCofinscfop row with Cd_Cfop 1102. The
        ' scalar subquery yields NULL when no such row exists, and the whole UPDATE raises an
        ' error if a company has more than one. Only NULL values are touched, so a re-run keeps
        ' accounts already set. The keys above already exist at this point, so the copied account
        ' must be in ContaContabil for that company.
        cmSql.AppendLine("UPDATE ParametroSpedPisCofins")
        cmSql.AppendLine("SET    Ds_IdentificacaoContaContabilD101 = (SELECT Ds_IdentificacaoContaContabil FROM ParametroSpedPisCofinscfop WHERE ParametroSpedPisCofinscfop.Cd_PessoaUsuaria = ParametroSpedPisCofins.Cd_PessoaUsuaria And Cd_Cfop = 1102)")
        cmSql.AppendLine("WHERE  Ds_IdentificacaoContaContabilD101 IS NULL")
        cmSql.AppendLine("")
        cmSql.AppendLine("UPDATE ParametroSpedPisCofins")
        cmSql.AppendLine("SET    Ds_IdentificacaoContaContabilD105 = (SELECT Ds_IdentificacaoContaContabil FROM ParametroSpedPisCofinscfop WHERE ParametroSpedPisCofinscfop.Cd_PessoaUsuaria = ParametroSpedPisCofins.Cd_PessoaUsuaria And Cd_Cfop = 1102)")
        cmSql.AppendLine("WHERE  Ds_IdentificacaoContaContabilD105 IS NULL")
        cmSql.AppendLine("")
        ' There is no WHERE clause, so every Parametro row gets 1436 in all three
        ' No_VersaoMinimaPermitida columns.
        cmSql.AppendLine("UpDate Parametro")
        cmSql.AppendLine("Set    No_VersaoMinimaPermitidaPDV = 1436")
        cmSql.AppendLine("      ,No_VersaoMinimaPermitidaRetFiscal = 1436")
        cmSql.AppendLine("	  ,No_VersaoMinimaPermitidaRetGerencial = 1436")

        Return cmSql.ToString
    End Function

    ''' <summary>
    ''' Adds Relatorio.Ic_ExigirSincronizacao as nullable bit and creates ParametroEMail, holding
    ''' one row per company keyed by Cd_PessoaUsuaria.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte1Sql() As String
        Dim cmSql As New StringBuilder
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Relatorio' AND  COLUMN_NAME = 'Ic_ExigirSincronizacao')")
        cmSql.AppendLine("ALTER Table Relatorio")
        cmSql.AppendLine("ADD Ic_ExigirSincronizacao bit NULL")
        cmSql.AppendLine("")
        ' sys.all_objects is searched by name only, so an existing object of any type named
        ' ParametroEMail skips the CREATE.
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM Sys.all_objects WHERE name = 'ParametroEMail')")
        cmSql.AppendLine("CREATE TABLE ParametroEMail( ")
        cmSql.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        cmSql.AppendLine("	Ds_EmailEnvioNfe     varchar(50)  NOT NULL ,")
        cmSql.AppendLine("	PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC))")
        cmSql.AppendLine("")
        ' Adds a unique nonclustered index on the same single column that already forms the
        ' clustered primary key.
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1ParametroEMail')")
        cmSql.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX XIF1ParametroEMail ON ParametroEMail( ")
        cmSql.AppendLine("	Cd_PessoaUsuaria      ASC)")
        cmSql.AppendLine("")
        cmSql.AppendLine("ALTER TABLE ParametroEMail")
        cmSql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        cmSql.AppendLine("")
        Return cmSql.ToString
    End Function

    ''' <summary>
    ''' Seeds the column and table created by 1437 Part 1, links TransacaoPosSitef to
    ''' ResgateFidelidadeAdministradora and registers report 274.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1437Parte2Sql() As String
        Dim cmSql As New StringBuilder
        ' The two updates must run in this order: first every report is set to 0, then only the
        ' listed codes are set to 1. For example, report 170 ends at 1 and report 200 ends at 0.
        ' Swapping them would leave every row at 0.
        cmSql.AppendLine("IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Relatorio' AND  COLUMN_NAME = 'Ic_ExigirSincronizacao')")
        cmSql.AppendLine("UPDATE Relatorio")
        cmSql.AppendLine("SET    Ic_ExigirSincronizacao = 0")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Relatorio' AND  COLUMN_NAME = 'Ic_ExigirSincronizacao')")
        cmSql.AppendLine("UPDATE Relatorio")
        cmSql.AppendLine("SET    Ic_ExigirSincronizacao = 1")
        cmSql.AppendLine("WHERE  Cd_Relatorio IN (170,171,172,196,253,265,266)")
        cmSql.AppendLine("")
        cmSql.AppendLine(" IF Not Exists (Select *")
        cmSql.AppendLine("                From   INFORMATION_SCHEMA.COLUMNS")
        cmSql.AppendLine("			    Where  TABLE_NAME = 'TransacaoPosSitef'")
        cmSql.AppendLine("			           And COLUMN_NAME = 'Cd_ResgateFidelidadeAdministradora')")
        cmSql.AppendLine("Alter Table TransacaoPosSitef")
        cmSql.AppendLine("Add Cd_ResgateFidelidadeAdministradora Int NULL")
        cmSql.AppendLine("")
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_key_columns WHERE parent_object_id = OBJECT_ID('TransacaoPosSitef') AND parent_column_id = COLUMNPROPERTY(OBJECT_ID('TransacaoPosSitef'), 'Cd_ResgateFidelidadeAdministradora', 'ColumnId'))")
        cmSql.AppendLine("ALTER TABLE TransacaoPosSitef")
        ' The key is composite, so a transaction's redemption must belong to the same company;
        ' rows with NULL Cd_ResgateFidelidadeAdministradora are not checked.
        cmSql.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ResgateFidelidadeAdministradora) REFERENCES ResgateFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_ResgateFidelidadeAdministradora)")
        cmSql.AppendLine("")
        ' The guard checks for code 274 under any company, so one existing row stops the insert
        ' for all of them. Otherwise one row per EmpresaUsuaria is inserted; with three companies,
        ' three rows with Cd_Relatorio 274 appear.
        cmSql.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 274)")
        cmSql.AppendLine("INSERT INTO Relatorio (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        cmSql.AppendLine("                       Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,")
        cmSql.AppendLine("                       No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        cmSql.AppendLine("SELECT Cd_PessoaUsuaria,")
        cmSql.AppendLine("       274 As Cd_Relatorio,")
        cmSql.AppendLine("       1 As Cd_FiltroRelatorio,")
        cmSql.AppendLine("       'Margem de contribuicao' As Ds_LocalRelatorio,")
        cmSql.AppendLine("       'RelKardex23.rpt' As Nm_ArquivoRelatorio, ")
        cmSql.AppendLine("       'Margem de Contribuição (venda bruta / venda líquida),por período de emissão' As Ds_Relatorio, ")
        cmSql.AppendLine("       'Grupo de produto' As Ds_Agrupamento, ")
        cmSql.AppendLine("       NULL As Ds_Aplicacao, ")
        cmSql.AppendLine("       1 As Ic_Ativo,")
        cmSql.AppendLine("       1 As No_ExecutarAntesChamadaRelatorio,")
        cmSql.AppendLine("       0 As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        cmSql.AppendLine("       1 As No_LocalChamada,")
        cmSql.AppendLine("       1 As Ic_UtilizadoSistema01,")
        cmSql.AppendLine("       0 As Ic_UtilizadoSistema02,")
        cmSql.AppendLine("       0 As Ic_UtilizadoSistema03,")
        cmSql.AppendLine("       0 As Ic_UtilizadoSistema04,")
        cmSql.AppendLine("       0 As Ic_UtilizadoSistema05")
        cmSql.AppendLine("FROM   EmpresaUsuaria")
        cmSql.AppendLine("")
        ' The LEFT JOIN with the IS NULL filter inserts the default address only for companies
        ' without a ParametroEMail row, so a re-run adds nothing. The INSERT lists no columns and
        ' relies on the table's column order: company code, then address.
        cmSql.AppendLine("INSERT INTO ParametroEMail")
        cmSql.AppendLine("SELECT EmpresaUsuaria.Cd_PessoaUsuaria,")
        cmSql.AppendLine("       'nfe@emissor.example' As Ds_EmailEnvioNfe")
        cmSql.AppendLine("FROM   EmpresaUsuaria")
        cmSql.AppendLine("       LEFT JOIN ParametroEMail ON ParametroEMail.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        cmSql.AppendLine("WHERE  ParametroEMail.Cd_PessoaUsuaria IS NULL")
        cmSql.AppendLine("")
        ' Replaces the default address for the company whose Pessoa record has the given document
        ' number. This must follow the insert so that the ParametroEMail row exists. If no company
        ' matches the joins, no row changes.
        cmSql.AppendLine("UPDATE ParametroEMail")
        cmSql.AppendLine("SET    Ds_EmailEnvioNfe = 'fiscal@cliente-posto.example'")
        cmSql.AppendLine("FROM   EmpresaUsuaria")
        cmSql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        cmSql.AppendLine("	   INNER JOIN ParametroEMail ON ParametroEMail.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        cmSql.AppendLine("WHERE  Pessoa.Cd_CgcCpf = '23.314.933/0001-59'")
        cmSql.AppendLine("")
        Return cmSql.ToString
    End Function


    ''' <summary>
    ''' Adds No_RegraAcumulo as a nullable int. The inline SQL comment records the two accepted
    ''' values, 1 and 2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte1Sql() As String
        Dim cmSql As New StringBuilder
        cmSql.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
        cmSql.AppendLine("              WHERE TABLE_NAME = 'ParametroProgramaFidelidadeAdministradora'")
        cmSql.AppendLine("                    And COLUMN_NAME = 'No_RegraAcumulo')")
        cmSql.AppendLine("ALTER TABLE ParametroProgramaFidelidadeAdministradora")
        cmSql.AppendLine("ADD No_RegraAcumulo Int NULL -- [1=ParcialSeAlgumTipoRecebimentoPermitir | 2=TotalSomenteSeTodosRecebimentoPermitir]")
        cmSql.AppendLine("")
        Return cmSql.ToString
    End Function

    ''' <summary>
    ''' Sets rule 2 on every row still NULL, which covers each row that existed when Part 1 added
    ''' the column. Rows already holding 1 or 2 are left alone, so a re-run changes nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1442Parte2Sql() As String
        Dim cmSql As New StringBuilder

        cmSql.AppendLine("UPDATE ParametroProgramaFidelidadeAdministradora")
        cmSql.AppendLine("SET    No_RegraAcumulo = 2")
        cmSql.AppendLine("WHERE  No_RegraAcumulo Is NULL")

        Return cmSql.ToString
    End Function

#End Region

End Class
