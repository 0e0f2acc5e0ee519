' Each shared function returns one T-SQL batch as text, built line by line in a StringBuilder, for
' one numbered part of a database upgrade step; nothing is executed here and no state is shared
' between the functions. Most statements are guarded by existence checks so the DDL and seed data
' can be applied to databases that already have some of it. Parts of one version depend on one
' another: a column added in a Parte1 batch is written by a later Parte2 batch, and SQL Server
' compiles a whole batch at once, so a column added and then referenced in the same batch would
' not resolve. The caller must therefore run the parts as separate batches, in ascending order.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Builds the batch that creates the product price table and its edit log, with keys, indexes
    ''' and foreign keys. Both tables are created before any foreign key is added, because a foreign
    ''' key can only reference columns that already carry a primary key or unique constraint.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte1SQL() As String
        Dim SQL As New StringBuilder

        ' Table existence is tested through INFORMATION_SCHEMA.COLUMNS by table name alone, in any
        ' schema. If the table already exists, CREATE TABLE is skipped and the existing column
        ' layout is kept as it is.
        SQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'LogPrecoProduto')")
        SQL.AppendLine("CREATE TABLE LogPrecoProduto( ")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        SQL.AppendLine("	Cd_Produto           int  NOT NULL ,")
        SQL.AppendLine("	Dt_Edicao            datetime  NOT NULL ,")
        SQL.AppendLine("	Vl_Preco             numeric(13,3)  NULL ,")
        SQL.AppendLine("	Cd_UsuarioEdicao     int  NOT NULL )")
        SQL.AppendLine("")
        ' The primary key guard checks the dbo schema only. A key on a same-named table in another
        ' schema does not satisfy it.
        SQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        SQL.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'LogPrecoProduto'")
        SQL.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        SQL.AppendLine("BEGIN")
        SQL.AppendLine("    ALTER TABLE LogPrecoProduto")
        ' The key includes the edit datetime, so one user company and product can hold many log
        ' rows. Two edits of the same product that carry the same Dt_Edicao value collide on this
        ' key.
        SQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_Produto ASC,Dt_Edicao ASC)")
        SQL.AppendLine("End")
        SQL.AppendLine("")
        ' SYS.SYSINDEXES is searched by index name only, across every table. The guard therefore
        ' relies on each index name being unique in the database.
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1LogPrecoProduto')")
        SQL.AppendLine("CREATE INDEX XIF1LogPrecoProduto ON LogPrecoProduto( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_Produto            ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2LogPrecoProduto')")
        SQL.AppendLine("CREATE INDEX XIF2LogPrecoProduto ON LogPrecoProduto( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_UsuarioEdicao      ASC)")
        SQL.AppendLine("")
        ' The current price table holds one row per user company and product, while
        ' LogPrecoProduto keeps the history of edits to that row.
        SQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'PrecoProduto')")
        SQL.AppendLine("CREATE TABLE PrecoProduto( ")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        SQL.AppendLine("	Cd_Produto           int  NOT NULL ,")
        ' decimal(13,3) holds up to 10 digits before the point and 3 after, for example
        ' 9999999999.999. Here the price is NOT NULL, whereas the log allows NULL.
        SQL.AppendLine("	Vl_Preco             decimal(13,3)  NOT NULL ,")
        SQL.AppendLine("	Dt_UltimaEdicao      datetime  NOT NULL ,")
        SQL.AppendLine("	Cd_UsuarioUltimaEdicao int  NOT NULL )")
        SQL.AppendLine("")
        SQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        SQL.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'PrecoProduto'")
        SQL.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        SQL.AppendLine("BEGIN")
        SQL.AppendLine("    ALTER TABLE PrecoProduto")
        SQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_Produto ASC)")
        SQL.AppendLine("End")
        SQL.AppendLine("")
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1PrecoProduto')")
        ' This unique index repeats the primary key columns, so each company and product pair can
        ' appear only once.
        SQL.AppendLine("CREATE UNIQUE INDEX XIF1PrecoProduto ON PrecoProduto( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_Produto            ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2PrecoProduto')")
        SQL.AppendLine("CREATE INDEX XIF2PrecoProduto ON PrecoProduto( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_UsuarioUltimaEdicao  ASC)")
        SQL.AppendLine("")
        ' None of the foreign key statements has an existence guard, unlike the statements above,
        ' so each one runs every time the batch runs. This first key makes every log row point at
        ' an existing current price row.
        SQL.AppendLine("ALTER TABLE LogPrecoProduto")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Produto) REFERENCES PrecoProduto(Cd_PessoaUsuaria,Cd_Produto)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE LogPrecoProduto")
        ' Both editor references pair the company with the user code, so an editor must be a user
        ' of the same company as the row.
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_UsuarioEdicao) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE PrecoProduto")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Produto) REFERENCES Produto(Cd_PessoaUsuaria,Cd_Produto)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE PrecoProduto")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_UsuarioUltimaEdicao) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Registers report 305 for every user company and makes it visible in two screen locations.
    ''' Each insert selects from EmpresaUsuaria, so the number of rows added equals the number of
    ''' companies that lack the row.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1634Parte2SQL() As String
        Dim SQL As New StringBuilder

        ' The outer guard looks for code 305 under any company. If even one company already has
        ' it, the insert below is skipped for all companies.
        SQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 305)")
        SQL.AppendLine("INSERT INTO Relatorio")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Cd_FiltroRelatorio")
        SQL.AppendLine("           ,Nm_ArquivoRelatorio")
        SQL.AppendLine("           ,Ds_Agrupamento")
        SQL.AppendLine("           ,Ds_Aplicacao")
        SQL.AppendLine("           ,Ic_Ativo")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Atualizacao")
        SQL.AppendLine("           ,No_BDFezAtualizacao")
        SQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        SQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        SQL.AppendLine("           ,Ic_ExigirSincronizacao")
        SQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        SQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        SQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        ' Values are positional against the 16 listed columns: the company, then 305 as the report
        ' code, 1 as the filter, the report file, '-' as grouping, NULL application, active 1, not
        ' synchronized 0, NULL update number, four zero flags, then the filter fields to disable
        ' and to require, and a NULL list of fields not to pass as parameters.
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("           305,1,'RelExtratoEletronicoEDI.rpt','-',NULL,1,0,NULL,0,0,0,0,'DtInicial,DtFinal','DtInicial,DtFinal',NULL")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        ' The LEFT JOIN with the IS NULL test keeps only companies with no matching row. Example:
        ' with companies 1, 2 and 3, of which only 2 already has report 305, rows are produced for
        ' 1 and 3 only.
        SQL.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Cd_Relatorio = 305")
        SQL.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        SQL.AppendLine("")
        ' The location label is matched exactly, so the differently spelled
        ' 'ConciliacaoVendasInterno' below is a separate row with its own guard.
        SQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 305 And Ds_LocalRelatorio ='Conciliacao Vendas')")
        SQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Ds_LocalRelatorio")
        SQL.AppendLine("           ,Ds_Relatorio")
        SQL.AppendLine("           ,Ic_UtilizadoSistema01")
        SQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("           305,'Conciliacao Vendas','Conferencia venda cartões no caixa com fechamento cartão + extrato eletronico ',1,1")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        SQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Cd_Relatorio = 305")
        SQL.AppendLine("                    And Ds_LocalRelatorio = 'Conciliacao Vendas'")
        SQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        SQL.AppendLine("")
        ' This second location uses the same description and the same two system flags as the
        ' first one and differs only in its label.
        SQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 305 And Ds_LocalRelatorio ='ConciliacaoVendasInterno')")
        SQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Ds_LocalRelatorio")
        SQL.AppendLine("           ,Ds_Relatorio")
        SQL.AppendLine("           ,Ic_UtilizadoSistema01")
        SQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("           305,'ConciliacaoVendasInterno','Conferencia venda cartões no caixa com fechamento cartão + extrato eletronico ',1,1")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        SQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                     And Cd_Relatorio = 305")
        SQL.AppendLine("		     And Ds_LocalRelatorio ='ConciliacaoVendasInterno'")
        SQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Adds a nullable maximum item count to the loyalty program table. The column is left NULL
    ''' here and filled by the separate Parte2 batch.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte1SQL() As String
        Dim SQL As New StringBuilder

        ' The check matches both table and column name, so running this again adds nothing.
        SQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS")
        SQL.AppendLine("              Where  TABLE_NAME = 'ProgramaFidelidadeAdministradora'")
        SQL.AppendLine("			         And COLUMN_NAME = 'Qt_MaximaDeItemPermitido')")
        SQL.AppendLine("ALTER TABLE ProgramaFidelidadeAdministradora")
        SQL.AppendLine("ADD Qt_MaximaDeItemPermitido integer  NULL")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Must run after Parte1 in a separate batch, since it writes the column that Parte1 adds.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1635Parte2SQL() As String
        Dim SQL As New StringBuilder

        ' There is no WHERE clause: every row, including any that were already set, receives 2
        ' each time this batch runs.
        SQL.AppendLine("UPDATE ProgramaFidelidadeAdministradora")
        SQL.AppendLine("SET    Qt_MaximaDeItemPermitido = 2")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Raises the minimum accepted client version for several applications in one statement.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte1SQL() As String
        Dim SQL As New StringBuilder

        ' Parametro is updated without a filter, so all of its rows receive the same six values.
        SQL.AppendLine("UpDate Parametro")
        SQL.AppendLine("Set    No_VersaoMinimaPermitidaPDV = 1637")
        SQL.AppendLine("      ,No_VersaoMinimaPermitidaRetFiscal = 1637")
        SQL.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial = 1637")
        SQL.AppendLine("	  ,No_VersaoMinimaPermitidaPDV5 = 1637")
        SQL.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial5 = 1637")
        SQL.AppendLine("      ,No_VersaoMinimaPermitidaGAB = 1637")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Seeds a general sequence entry for bank account deposit codes if it does not exist yet.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte2SQL() As String
        Dim SQL As New StringBuilder

        ' The guard makes this a one-time seed. Once the row exists, a later run does not reset
        ' No_Sequencial back to 1.
        SQL.AppendLine("If Not Exists (Select * From SequenciadorGeral Where Nm_Atributo  = 'Cd_DepositoCCBancaria' )")
        SQL.AppendLine("INSERT INTO SequenciadorGeral")
        SQL.AppendLine("           (Nm_Atributo")
        SQL.AppendLine("           ,No_Sequencial")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Atualizacao")
        SQL.AppendLine("           ,No_BDFezAtualizacao)")
        SQL.AppendLine("     VALUES")
        SQL.AppendLine("           ('Cd_DepositoCCBancaria'")
        SQL.AppendLine("           ,1")
        SQL.AppendLine("           ,0")
        SQL.AppendLine("           ,0")
        SQL.AppendLine("           ,0)")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Registers report 306 for every user company and makes it visible in two screen locations,
    ''' using the same per-company LEFT JOIN pattern as report 305.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1636Parte3SQL() As String
        Dim SQL As New StringBuilder

        ' As with 305, the existence of code 306 for any single company skips this insert for all
        ' companies.
        SQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 306)")
        SQL.AppendLine("INSERT INTO Relatorio")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Cd_FiltroRelatorio")
        SQL.AppendLine("           ,Nm_ArquivoRelatorio")
        SQL.AppendLine("           ,Ds_Agrupamento")
        SQL.AppendLine("           ,Ds_Aplicacao")
        SQL.AppendLine("           ,Ic_Ativo")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Atualizacao")
        SQL.AppendLine("           ,No_BDFezAtualizacao")
        SQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        SQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        SQL.AppendLine("           ,Ic_ExigirSincronizacao")
        SQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        SQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        SQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Filter 28 and grouping 'Nfe e Nfce' apply here. The same two fields are both disabled
        ' and excluded from parameter passing, while no field is made mandatory.
        SQL.AppendLine("           306,28,'RelNotaSaida11.rpt','Nfe e Nfce',NULL,1,0,NULL,0,0,0,0,'IcMostrarVendaAcertada,IcMostrarVendaAPrazo',NULL,'IcMostrarVendaAcertada,IcMostrarVendaAPrazo'")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        SQL.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                     And Cd_Relatorio = 306")
        SQL.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        SQL.AppendLine("")
        SQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 306 And Ds_LocalRelatorio ='Nota fiscal de saida')")
        SQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Ds_LocalRelatorio")
        SQL.AppendLine("           ,Ds_Relatorio")
        SQL.AppendLine("           ,Ic_UtilizadoSistema01")
        SQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("           306,'Nota fiscal de saida','Nfe de Faturamento com respectivas Nfce da venda e itens ',1,1")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        SQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                     And Cd_Relatorio = 306")
        SQL.AppendLine("                     And Ds_LocalRelatorio = 'Conciliacao Vendas'")
        SQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        SQL.AppendLine("")
        ' The second location row carries the same description as the first and is guarded and
        ' joined on its own label.
        SQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 306 And Ds_LocalRelatorio ='ClienteInterno')")
        SQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Ds_LocalRelatorio")
        SQL.AppendLine("           ,Ds_Relatorio")
        SQL.AppendLine("           ,Ic_UtilizadoSistema01")
        SQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("           306,'ClienteInterno','Nfe de Faturamento com respectivas Nfce da venda e itens ',1,1")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        SQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                     And Cd_Relatorio = 306")
        SQL.AppendLine("		                 And Ds_LocalRelatorio ='ClienteInterno'")
        SQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Adds a nonclustered index on the transaction progress column of TransacaoTEF, guarded by
    ''' index name.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1637Parte1SQL() As String
        Dim SQL As New StringBuilder

        ' If an index with this name already exists on any table, CREATE INDEX is skipped.
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'TransacaoTEF02')")
        SQL.AppendLine("CREATE NONCLUSTERED INDEX TransacaoTEF02")
        SQL.AppendLine("On TransacaoTEF (No_AndamentoTransacaoTEF)")
        SQL.AppendLine("")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Creates the bank statement import table and links bank account entries to it through a new
    ''' optional column. The order matters: the table and its primary key come first, then the
    ''' foreign keys that point at them.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte1SQL() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ExtratoOFX')")
        SQL.AppendLine("CREATE TABLE ExtratoOFX( ")
        SQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        ' Cd_ExtratoOFX is an IDENTITY column starting at 1 with step 1 and is numbered across the
        ' whole table. Together with the company code it forms the primary key.
        SQL.AppendLine("	Cd_ExtratoOFX        bigint IDENTITY ( 1,1 ) ,")
        SQL.AppendLine("	Cd_Banco             smallint  NOT NULL ,")
        SQL.AppendLine("	Cd_Agencia           smallint  NOT NULL ,")
        SQL.AppendLine("	Cd_Conta             int  NOT NULL ,")
        SQL.AppendLine("	Ds_TipoTransacao     varchar(15)  NULL ,")
        SQL.AppendLine("	Dt_Transacao         datetime  NOT NULL ,")
        ' decimal(10,2) allows values up to 99999999.99. An imported amount with more integer
        ' digits would fail to insert.
        SQL.AppendLine("	Vl_Transacao         decimal(10,2)  NOT NULL ,")
        SQL.AppendLine("	Ds_IdentificacaoTransacao varchar(150)  NOT NULL ,")
        SQL.AppendLine("	No_Documento         bigint  NULL ,")
        SQL.AppendLine("	Ds_Historico         varchar(200)  NULL )")
        SQL.AppendLine("")
        ' Same dbo-only primary key guard as used for the price tables.
        SQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        SQL.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ExtratoOFX'")
        SQL.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        SQL.AppendLine("BEGIN")
        SQL.AppendLine("    ALTER TABLE ExtratoOFX")
        SQL.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_ExtratoOFX ASC)")
        SQL.AppendLine("End")
        SQL.AppendLine("")
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1ExtratoOFX')")
        SQL.AppendLine("CREATE INDEX XIF1ExtratoOFX ON ExtratoOFX( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_Banco              ASC,")
        SQL.AppendLine("	Cd_Agencia            ASC,")
        SQL.AppendLine("	Cd_Conta              ASC)")
        SQL.AppendLine("")
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2ExtratoOFX')")
        SQL.AppendLine("CREATE INDEX XIF2ExtratoOFX ON ExtratoOFX( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC)")
        SQL.AppendLine("")
        ' Statement rows must belong to an existing bank account of the same company, identified
        ' by bank, agency and account. Like the other foreign keys here, this one has no guard.
        SQL.AppendLine("ALTER TABLE ExtratoOFX")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Banco,Cd_Agencia,Cd_Conta) REFERENCES ConBan(Cd_PessoaUsuaria,Cd_Banco,Cd_Agencia,Cd_Conta)")
        SQL.AppendLine("")
        SQL.AppendLine("ALTER TABLE ExtratoOFX")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        SQL.AppendLine("")

        ' The new column is nullable, so existing entries stay unlinked. A composite foreign key
        ' that has a NULL column is not checked, so those rows pass the constraint added below.
        SQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'LanCcBancaria' And COLUMN_NAME ='Cd_ExtratoOFX')")
        SQL.AppendLine("ALTER TABLE LanCcBancaria")
        SQL.AppendLine("    ADD Cd_ExtratoOFX bigint  NULL")
        SQL.AppendLine("")
        ' The index leads with the company and then the statement code, matching the column order
        ' of the foreign key added below.
        SQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF4LanCcBancaria')")
        SQL.AppendLine("CREATE INDEX XIF4LanCcBancaria ON LanCcBancaria( ")
        SQL.AppendLine("	Cd_PessoaUsuaria      ASC,")
        SQL.AppendLine("	Cd_ExtratoOFX         ASC)")
        SQL.AppendLine("")
        ' This key can only be added after the ExtratoOFX primary key above exists, since it
        ' references those two columns.
        SQL.AppendLine("ALTER TABLE LanCcBancaria")
        SQL.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ExtratoOFX) REFERENCES ExtratoOFX(Cd_PessoaUsuaria,Cd_ExtratoOFX)")
        SQL.AppendLine("")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Registers report 307 for every user company and shows it in one screen location, with the
    ''' same all-or-nothing outer guard and per-company join as the earlier reports.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte2SQL() As String
        Dim SQL As New StringBuilder

        ' The check is on code 307 under any company, not per company.
        SQL.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 307)")
        SQL.AppendLine("INSERT INTO Relatorio")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Cd_FiltroRelatorio")
        SQL.AppendLine("           ,Nm_ArquivoRelatorio")
        SQL.AppendLine("           ,Ds_Agrupamento")
        SQL.AppendLine("           ,Ds_Aplicacao")
        SQL.AppendLine("           ,Ic_Ativo")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Atualizacao")
        SQL.AppendLine("           ,No_BDFezAtualizacao")
        SQL.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        SQL.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        SQL.AppendLine("           ,Ic_ExigirSincronizacao")
        SQL.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        SQL.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        SQL.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Unlike 305, this row fills Ds_Aplicacao with a descriptive text. The date filters are
        ' both disabled and required, and the last positional value is NULL.
        SQL.AppendLine("           307,1,'RelAcumuloBeblue04.rpt','-','Analisar acumulos de cashback Beblue',1,0,NULL,0,0,0,0,'DtInicial,DtFinal','DtInicial,DtFinal',NULL")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        SQL.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Cd_Relatorio = 307")
        SQL.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        SQL.AppendLine("")
        ' A single location is registered for this report, matched by its exact label.
        SQL.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 307 And Ds_LocalRelatorio ='Transacao Beblue')")
        SQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Relatorio")
        SQL.AppendLine("           ,Ds_LocalRelatorio")
        SQL.AppendLine("           ,Ds_Relatorio")
        SQL.AppendLine("           ,Ic_UtilizadoSistema01")
        SQL.AppendLine("           ,Ic_UtilizadoSistema05)")
        SQL.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        SQL.AppendLine("           307,'Transacao Beblue','Acúmulos Beblue Analítico',1,1")
        SQL.AppendLine("FROM       EmpresaUsuaria")
        SQL.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Cd_Relatorio = 307")
        SQL.AppendLine("                    And Ds_LocalRelatorio = 'Transacao Beblue'")
        SQL.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Sets the pre-call value of six report rows. Each UPDATE matches both the report code and the
    ''' file name, so a row whose file name differs is left unchanged.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1639Parte3SQL() As String
        Dim SQL As New StringBuilder

        ' Four cash report rows receive 512.
        SQL.AppendLine("UPDATE RELATORIO")
        SQL.AppendLine("set    No_ExecutarAntesChamadaRelatorio = 512")
        SQL.AppendLine("where  Cd_Relatorio = 15")
        SQL.AppendLine("       and Nm_ArquivoRelatorio ='RelLanCaixaGeral1.rpt'")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE RELATORIO")
        SQL.AppendLine("set    No_ExecutarAntesChamadaRelatorio = 512")
        SQL.AppendLine("where  Cd_Relatorio = 16")
        SQL.AppendLine("       and Nm_ArquivoRelatorio = 'RelLanCaixaGeral04.rpt'")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE RELATORIO")
        SQL.AppendLine("set    No_ExecutarAntesChamadaRelatorio = 512")
        SQL.AppendLine("where  Cd_Relatorio = 210")
        SQL.AppendLine("       and Nm_ArquivoRelatorio = 'RelLanCaixaGeral06.rpt'")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE RELATORIO")
        SQL.AppendLine("set    No_ExecutarAntesChamadaRelatorio = 512")
        SQL.AppendLine("where  Cd_Relatorio = 235")
        SQL.AppendLine("       and Nm_ArquivoRelatorio = 'RelLanCaixaGeral07.rpt'")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE RELATORIO")
        ' Report 180 receives 1536. The statement that follows repeats this one exactly, so the
        ' row ends with the same value either way.
        SQL.AppendLine("set    No_ExecutarAntesChamadaRelatorio = 1536")
        SQL.AppendLine("where  Cd_Relatorio = 180")
        SQL.AppendLine("       and Nm_ArquivoRelatorio = 'RelFinanceiro1.rpt'")
        SQL.AppendLine("")
        SQL.AppendLine("UPDATE RELATORIO")
        SQL.AppendLine("set    No_ExecutarAntesChamadaRelatorio = 1536")
        SQL.AppendLine("where  Cd_Relatorio = 180")
        SQL.AppendLine("       and Nm_ArquivoRelatorio = 'RelFinanceiro1.rpt'")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

End Class
