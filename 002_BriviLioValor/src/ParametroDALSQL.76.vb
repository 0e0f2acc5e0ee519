' Builds the T-SQL text for parts 11 through 16 of the upgrade to structure version 1658. Each
' part is a Shared function with no parameters that appends lines to a StringBuilder and returns
' the result, so the functions share no state. Each returned string contains no GO separators and
' is therefore sent as a single batch. Most statements sit behind IF NOT EXISTS checks on
' INFORMATION_SCHEMA or sys.indexes, so a rerun skips objects that already exist; the ALTER TABLE
' ... ADD FOREIGN KEY statements carry no guard. Part 15 drops and rebuilds
' DescontoFidelidadeAdministradoraAbastecimento, which part 11 also creates, so running it
' discards any rows already stored there.
Partial Friend Class ParametroDALSQL

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao1658()"

    ''' <summary>
    ''' Creates DescontoFidelidadeAdministradora along with its two child tables,
    ''' DescontoFidelidadeAdministradoraAbastecimento and DescontoFidelidadeAdministradoraNotaSaida,
    ''' then links all three with foreign keys. Statements are ordered so that each table and its
    ''' primary key exist before a foreign key points at them. Every referenced parent table
    ''' (Abastecimento, ProgramaFidelidadeAdministradora, NotaSaida) must already exist, or the
    ''' batch fails at that ALTER TABLE.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte11SQL() As String

        Dim sqlstr As New System.Text.StringBuilder

        ' Matching on TABLE_NAME in INFORMATION_SCHEMA.COLUMNS is true once any column of the
        ' table exists, so this works as a table-exists test. It does not filter on schema, so a
        ' table with the same name in another schema also suppresses the CREATE.
        sqlstr.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='DescontoFidelidadeAdministradora')")
        sqlstr.AppendLine("CREATE TABLE DescontoFidelidadeAdministradora")
        sqlstr.AppendLine("( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        ' In T-SQL, integer is a synonym for int, so this key column has the same type as
        ' Cd_PessoaUsuaria.
        sqlstr.AppendLine("	Cd_DescontoFidelidadeAdministradora integer  NOT NULL ,")
        sqlstr.AppendLine("	Cd_ProgramaFidelidadeAdministradora int  NOT NULL ,")
        sqlstr.AppendLine("	Dt_DescontoFidelidadeAdministradora datetime  NOT NULL ,")
        sqlstr.AppendLine("	No_Status            integer  NULL ,")
        sqlstr.AppendLine("	Ds_IdentificacaoVenda varchar(200)  NULL ,")
        ' The column is NOT NULL and holds at most 11 characters, so an insert that omits it, or
        ' that supplies a longer value, is rejected.
        sqlstr.AppendLine("	Ds_CPFCliente        varchar(11)  NOT NULL ,")
        sqlstr.AppendLine("	Vl_Compra            money  NULL ,")
        sqlstr.AppendLine("	Vl_Desconto          money  NOT NULL ,")
        sqlstr.AppendLine("	Ic_Sincronizado      bit  NULL ,")
        sqlstr.AppendLine("	No_BDFezAtualizacao  integer  NULL ,")
        sqlstr.AppendLine("	Ds_JSon              varchar(max)  NULL ")
        sqlstr.AppendLine(")")
        sqlstr.AppendLine("")
        ' The primary key is added in a separate, guarded step, so a table that already exists
        ' without one still receives it. Both key columns are declared NOT NULL above, which SQL
        ' Server requires for a primary key.
        sqlstr.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        sqlstr.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'DescontoFidelidadeAdministradora'")
        sqlstr.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        sqlstr.AppendLine("BEGIN")
        sqlstr.AppendLine("    ALTER TABLE DescontoFidelidadeAdministradora")
        sqlstr.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_DescontoFidelidadeAdministradora ASC)")
        sqlstr.AppendLine("End")
        sqlstr.AppendLine("")
        ' sys.indexes is searched by name only, so an index with this name on any table in the
        ' database causes the CREATE to be skipped.
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1DescontoFidelidadeAdministradora')")
        sqlstr.AppendLine("CREATE INDEX XIF1DescontoFidelidadeAdministradora ON DescontoFidelidadeAdministradora")
        sqlstr.AppendLine("( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_ProgramaFidelidadeAdministradora  ASC")
        sqlstr.AppendLine(")")
        sqlstr.AppendLine("")
        ' Unlike the parent table, this table declares its clustered primary key inline, so the
        ' key exists only when the CREATE itself runs.
        sqlstr.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'DescontoFidelidadeAdministradoraAbastecimento')")
        sqlstr.AppendLine("CREATE TABLE DescontoFidelidadeAdministradoraAbastecimento( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sqlstr.AppendLine("	Cd_Abastecimento     int  NOT NULL ,")
        sqlstr.AppendLine("	Cd_DescontoFidelidadeAdministradora integer  NOT NULL ,")
        sqlstr.AppendLine("	Vl_DescontoPorUnidade money  NOT NULL ,")
        sqlstr.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Abastecimento ASC))")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1DescontoFidelidadeAdministradoraAbastecimento')")
        sqlstr.AppendLine("CREATE NONCLUSTERED INDEX XIF1DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_Abastecimento      ASC)")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF3DescontoFidelidadeAdministradoraAbastecimento')")
        sqlstr.AppendLine("CREATE NONCLUSTERED INDEX XIF3DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_DescontoFidelidadeAdministradora  ASC)")
        sqlstr.AppendLine("")
        ' Foreign keys are added without a constraint name or existence check, so SQL Server
        ' generates a name and adds a further constraint each time the script runs. The referenced
        ' columns in Abastecimento must form its primary key or a unique key.
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Abastecimento) REFERENCES Abastecimento(Cd_PessoaUsuaria,Cd_Abastecimento)")
        sqlstr.AppendLine("")
        ' This statement relies on the primary key on (Cd_PessoaUsuaria,
        ' Cd_DescontoFidelidadeAdministradora) having been added earlier in this batch, because a
        ' foreign key can only reference a primary or unique key.
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora) REFERENCES DescontoFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora)")
        sqlstr.AppendLine("")

        ' Each row links a note, identified by (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota), to one
        ' discount. All four columns are NOT NULL, so every link is complete.
        sqlstr.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='DescontoFidelidadeAdministradoraNotaSaida')")
        sqlstr.AppendLine("CREATE TABLE DescontoFidelidadeAdministradoraNotaSaida")
        sqlstr.AppendLine("( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sqlstr.AppendLine("	Cd_TipoNF            tinyint  NOT NULL ,")
        sqlstr.AppendLine("	No_Nota              int  NOT NULL ,")
        sqlstr.AppendLine("	Cd_DescontoFidelidadeAdministradora integer  NOT NULL ")
        sqlstr.AppendLine(")")
        sqlstr.AppendLine("")
        ' As with the parent table, the primary key is created after the table and only when no
        ' dbo primary key exists, so a rerun leaves the existing key in place.
        sqlstr.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        sqlstr.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'DescontoFidelidadeAdministradoraNotaSaida'")
        sqlstr.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        sqlstr.AppendLine("BEGIN")
        sqlstr.AppendLine("    ALTER TABLE DescontoFidelidadeAdministradoraNotaSaida")
        sqlstr.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_TipoNF ASC,No_Nota ASC)")
        sqlstr.AppendLine("End")
        sqlstr.AppendLine("")
        ' Gives the foreign key to DescontoFidelidadeAdministradora (added below) an index on its
        ' columns for lookups and deletes that check the parent.
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2DescontoFidelidadeAdministradoraNotaSaida')")
        sqlstr.AppendLine("CREATE INDEX XIF2DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida")
        sqlstr.AppendLine("( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_DescontoFidelidadeAdministradora  ASC")
        sqlstr.AppendLine(")")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF3DescontoFidelidadeAdministradoraNotaSaida')")
        sqlstr.AppendLine("CREATE UNIQUE INDEX XIF3DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida")
        sqlstr.AppendLine("( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_TipoNF             ASC,")
        sqlstr.AppendLine("	No_Nota               ASC")
        sqlstr.AppendLine(")")
        sqlstr.AppendLine("")
        ' Issued only after both child tables exist, this adds the parent table's own link to
        ' ProgramaFidelidadeAdministradora. It matches the XIF1 index created on the same two
        ' columns.
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradora")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora) REFERENCES ProgramaFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora)")

        sqlstr.AppendLine("")
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora) REFERENCES DescontoFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora)")

        sqlstr.AppendLine("")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraNotaSaida")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora) REFERENCES DescontoFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora)")
        sqlstr.AppendLine("")
        ' The referencing and referenced columns must have matching data types, so this tinyint
        ' Cd_TipoNF must agree with the Cd_TipoNF column in NotaSaida.
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraNotaSaida")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) REFERENCES NotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota)")
        sqlstr.AppendLine("")
        Return sqlstr.ToString
    End Function

    ''' <summary>
    ''' Updates settings in Parametro and adds one nullable column to DepositoCCBancaria.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte12SQL() As String

        Dim sqlstr As New System.Text.StringBuilder

        ' There is no WHERE clause, so every row of Parametro receives 1655 in all five columns,
        ' overwriting whatever they held before.
        sqlstr.AppendLine("UpDate Parametro")
        sqlstr.AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial = 1655")
        sqlstr.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial5 = 1655")
        sqlstr.AppendLine("	  ,No_VersaoMinimaPermitidaGAB = 1655")
        sqlstr.AppendLine("	  ,No_VersaoMinimaPermitidaPDV5 = 1655")
        sqlstr.AppendLine("	  ,No_VersaoMinimaPermitidaSincronizador = 1655")

        sqlstr.AppendLine("")
        ' This check tests the specific column rather than just the table, so the ALTER runs only
        ' when Id_Lancamento is missing. Because the column is NULL-able, existing rows simply
        ' receive NULL.
        sqlstr.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='DepositoCCBancaria' And COLUMN_NAME ='Id_Lancamento')")
        sqlstr.AppendLine("ALTER TABLE DepositoCCBancaria")
        sqlstr.AppendLine("ADD Id_Lancamento varchar(10) NULL")
        sqlstr.AppendLine("")

        Return sqlstr.ToString

    End Function

    ''' <summary>
    ''' Creates LogSmartTEF, keyed by (Cd_PessoaUsuaria, No_TransacaoTEF), and ties it to
    ''' TransacaoTEF with a foreign key.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte13SQL() As String

        Dim sqlstr As New System.Text.StringBuilder

        sqlstr.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='LogSmartTEF')")
        sqlstr.AppendLine("CREATE TABLE LogSmartTEF( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sqlstr.AppendLine("	No_TransacaoTEF      integer  NOT NULL ,")
        sqlstr.AppendLine("	Ds_Retorno           varchar(max)  NULL )")
        sqlstr.AppendLine("")
        ' The column list is declared NOT NULL in the CREATE above, which lets this guarded step
        ' add the two-column primary key.
        sqlstr.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        sqlstr.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'LogSmartTEF'")
        sqlstr.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        sqlstr.AppendLine("BEGIN")
        sqlstr.AppendLine("    ALTER TABLE LogSmartTEF")
        sqlstr.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_TransacaoTEF ASC)")
        sqlstr.AppendLine("End")
        sqlstr.AppendLine("")
        ' This unique index spans the same two columns as the primary key, so it enforces the same
        ' uniqueness rule a second time.
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1LogSmartTEF')")
        sqlstr.AppendLine("CREATE UNIQUE INDEX XIF1LogSmartTEF ON LogSmartTEF( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	No_TransacaoTEF       ASC)")
        sqlstr.AppendLine("")
        ' Since the foreign key uses the full primary key of this table, each TransacaoTEF row can
        ' have at most one LogSmartTEF row. The TransacaoTEF table must already exist with a key
        ' on those two columns.
        sqlstr.AppendLine("ALTER TABLE LogSmartTEF")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_TransacaoTEF) REFERENCES TransacaoTEF(Cd_PessoaUsuaria,No_TransacaoTEF)")
        sqlstr.AppendLine("")


        Return sqlstr.ToString
    End Function

    ''' <summary>
    ''' Adds Cd_TipoSangria to ColetaDeSangria, indexes it, and ties it to TipoSangria.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte14SQL() As String

        Dim sqlstr As New System.Text.StringBuilder

        ' The new column is NULL-able, so existing ColetaDeSangria rows keep a NULL value. A
        ' composite foreign key is not checked for rows where any of its columns is NULL, so those
        ' rows pass the constraint added below.
        sqlstr.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ColetaDeSangria' AND COLUMN_NAME ='Cd_TipoSangria')")
        sqlstr.AppendLine("ALTER TABLE ColetaDeSangria")
        sqlstr.AppendLine("ADD Cd_TipoSangria int NULL")
        sqlstr.AppendLine("")

        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF3ColetaDeSangria')")
        sqlstr.AppendLine("CREATE NONCLUSTERED INDEX XIF3ColetaDeSangria ON ColetaDeSangria( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_TipoSangria        ASC)")
        sqlstr.AppendLine("")
        ' The foreign key is unguarded, so each run adds another constraint with a generated name.
        ' The TipoSangria table must exist with a key on (Cd_PessoaUsuaria, Cd_TipoSangria).
        sqlstr.AppendLine("ALTER TABLE ColetaDeSangria")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoSangria) REFERENCES TipoSangria(Cd_PessoaUsuaria,Cd_TipoSangria)")
        sqlstr.AppendLine("")

        Return sqlstr.ToString

    End Function

    ''' <summary>
    ''' Drops DescontoFidelidadeAdministradoraAbastecimento and rebuilds it with the same definition
    ''' that part 11 uses. Every row stored in the table is lost.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte15SQL() As String

        Dim sqlstr As New System.Text.StringBuilder

        ' DROP TABLE fails if another table's foreign key references this one. Dropping also
        ' removes this table's own indexes and foreign keys, which is why the index checks and
        ' ALTER statements below can recreate them without leaving duplicates.
        sqlstr.AppendLine("IF EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'DescontoFidelidadeAdministradoraAbastecimento')")
        sqlstr.AppendLine("DROP TABLE DescontoFidelidadeAdministradoraAbastecimento")
        sqlstr.AppendLine("")

        ' Right after a successful drop this condition is true, so the CREATE always runs. The
        ' guard only matters if the same text is run with the DROP removed.
        sqlstr.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'DescontoFidelidadeAdministradoraAbastecimento')")
        sqlstr.AppendLine("CREATE TABLE DescontoFidelidadeAdministradoraAbastecimento( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sqlstr.AppendLine("	Cd_Abastecimento     int  NOT NULL ,")
        sqlstr.AppendLine("	Cd_DescontoFidelidadeAdministradora integer  NOT NULL ,")
        sqlstr.AppendLine("	Vl_DescontoPorUnidade money  NOT NULL ,")
        sqlstr.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Abastecimento ASC))")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1DescontoFidelidadeAdministradoraAbastecimento')")
        sqlstr.AppendLine("CREATE NONCLUSTERED INDEX XIF1DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_Abastecimento      ASC)")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF3DescontoFidelidadeAdministradoraAbastecimento')")
        sqlstr.AppendLine("CREATE NONCLUSTERED INDEX XIF3DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento( ")
        sqlstr.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sqlstr.AppendLine("	Cd_DescontoFidelidadeAdministradora  ASC)")
        sqlstr.AppendLine("")
        ' The referenced table DescontoFidelidadeAdministradora is not dropped, so its primary key
        ' from part 11 is still available for the second foreign key below.
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Abastecimento) REFERENCES Abastecimento(Cd_PessoaUsuaria,Cd_Abastecimento)")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        sqlstr.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora) REFERENCES DescontoFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora)")
        sqlstr.AppendLine("")


        Return sqlstr.ToString

    End Function

    ''' <summary>
    ''' Registers reports 315, 316 and 317 in Relatorio and LocalRelatorioMostrado, one row per
    ''' EmpresaUsuaria row. All three blocks share the same shape and differ only in the code, file
    ''' name, grouping text and description.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte16SQL() As String

        Dim sqlstr As New System.Text.StringBuilder

        ' This outer check looks at all companies together. The LEFT JOIN then selects each
        ' EmpresaUsuaria row that has no report 315. For example, with companies 1 and 2 and no
        ' 315 rows, two rows are inserted. If company 1 already has 315, the whole INSERT is
        ' skipped, and company 2 receives nothing.
        sqlstr.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 315)")
        sqlstr.AppendLine("INSERT INTO Relatorio")
        sqlstr.AppendLine("           (Cd_PessoaUsuaria")
        sqlstr.AppendLine("           ,Cd_Relatorio")
        sqlstr.AppendLine("           ,Cd_FiltroRelatorio")
        sqlstr.AppendLine("           ,Nm_ArquivoRelatorio")
        sqlstr.AppendLine("           ,Ds_Agrupamento")
        sqlstr.AppendLine("           ,Ds_Aplicacao")
        sqlstr.AppendLine("           ,Ic_Ativo")
        sqlstr.AppendLine("           ,Ic_Sincronizado")
        sqlstr.AppendLine("           ,No_Atualizacao")
        sqlstr.AppendLine("           ,No_BDFezAtualizacao")
        sqlstr.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sqlstr.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sqlstr.AppendLine("           ,Ic_ExigirSincronizacao")
        sqlstr.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sqlstr.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sqlstr.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        sqlstr.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' The values map by position onto the column list above: 315 goes to Cd_Relatorio, 7 to
        ' Cd_FiltroRelatorio, the .rpt name to Nm_ArquivoRelatorio, '-' to Ds_Agrupamento, NULL to
        ' Ds_Aplicacao, 1 to Ic_Ativo, 0 to Ic_Sincronizado, NULL to No_Atualizacao, four zeros to
        ' the next four columns, and the three trailing NULLs to the filter columns.
        sqlstr.AppendLine("           315,7,'RelSangria4.rpt','-',NULL,1,0,NULL,0,0,0,0,NULL,NULL,NULL")
        sqlstr.AppendLine("FROM       EmpresaUsuaria")
        sqlstr.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sqlstr.AppendLine("                    And Cd_Relatorio = 315")
        sqlstr.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        sqlstr.AppendLine("")
        ' This uses the same two-level guard as the Relatorio insert, but keyed on both the report
        ' code and the location 'ColetaSangriaInterno', so the same report can still be placed at
        ' other locations.
        sqlstr.AppendLine(" If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 315 And Ds_LocalRelatorio ='ColetaSangriaInterno')")
        sqlstr.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sqlstr.AppendLine("           (Cd_PessoaUsuaria")
        sqlstr.AppendLine("           ,Cd_Relatorio")
        sqlstr.AppendLine("           ,Ds_LocalRelatorio")
        sqlstr.AppendLine("           ,Ds_Relatorio")
        sqlstr.AppendLine("           ,Ic_UtilizadoSistema01")
        sqlstr.AppendLine("           ,Ic_UtilizadoSistema05)")
        sqlstr.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Maps to Cd_Relatorio, Ds_LocalRelatorio, Ds_Relatorio, Ic_UtilizadoSistema01 and
        ' Ic_UtilizadoSistema05, in that order. The accented description text is passed through
        ' the VB string into the SQL literal unchanged.
        sqlstr.AppendLine("           315,'ColetaSangriaInterno','Relação das sangrias, ordenado por cápsula ',1,1")
        sqlstr.AppendLine("FROM       EmpresaUsuaria")
        sqlstr.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sqlstr.AppendLine("                     And Cd_Relatorio = 315")
        sqlstr.AppendLine("		     And Ds_LocalRelatorio ='ColetaSangriaInterno'")
        sqlstr.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")

        sqlstr.AppendLine("")
        ' The dashed line starts with --, so SQL Server reads it as a comment that only separates
        ' the blocks in the script text.
        sqlstr.AppendLine("----------------------------------------------------------------------------------------------------------------------------------------------------------------------")
        sqlstr.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 316)")
        sqlstr.AppendLine("INSERT INTO Relatorio")
        sqlstr.AppendLine("           (Cd_PessoaUsuaria")
        sqlstr.AppendLine("           ,Cd_Relatorio")
        sqlstr.AppendLine("           ,Cd_FiltroRelatorio")
        sqlstr.AppendLine("           ,Nm_ArquivoRelatorio")
        sqlstr.AppendLine("           ,Ds_Agrupamento")
        sqlstr.AppendLine("           ,Ds_Aplicacao")
        sqlstr.AppendLine("           ,Ic_Ativo")
        sqlstr.AppendLine("           ,Ic_Sincronizado")
        sqlstr.AppendLine("           ,No_Atualizacao")
        sqlstr.AppendLine("           ,No_BDFezAtualizacao")
        sqlstr.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sqlstr.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sqlstr.AppendLine("           ,Ic_ExigirSincronizacao")
        sqlstr.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sqlstr.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sqlstr.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        sqlstr.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' The row differs from report 315 only in its code, its file name and the 'Funcionário'
        ' grouping text; the flags are the same.
        sqlstr.AppendLine("           316,7,'RelSangria5.rpt','Funcionário',NULL,1,0,NULL,0,0,0,0,NULL,NULL,NULL")
        sqlstr.AppendLine("FROM       EmpresaUsuaria")
        sqlstr.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sqlstr.AppendLine("                    And Cd_Relatorio = 316")
        sqlstr.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        sqlstr.AppendLine("")
        sqlstr.AppendLine(" If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 316 And Ds_LocalRelatorio ='ColetaSangriaInterno')")
        sqlstr.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sqlstr.AppendLine("           (Cd_PessoaUsuaria")
        sqlstr.AppendLine("           ,Cd_Relatorio")
        sqlstr.AppendLine("           ,Ds_LocalRelatorio")
        sqlstr.AppendLine("           ,Ds_Relatorio")
        sqlstr.AppendLine("           ,Ic_UtilizadoSistema01")
        sqlstr.AppendLine("           ,Ic_UtilizadoSistema05)")
        sqlstr.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        sqlstr.AppendLine("           316,'ColetaSangriaInterno','Relação das sangrias, por funcionário',1,1")
        sqlstr.AppendLine("FROM       EmpresaUsuaria")
        sqlstr.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sqlstr.AppendLine("                     And Cd_Relatorio = 316")
        sqlstr.AppendLine("		     And Ds_LocalRelatorio ='ColetaSangriaInterno'")
        sqlstr.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        sqlstr.AppendLine("")
        sqlstr.AppendLine("-----------------------------------------------------------------------------------------------------------------------------------------------------------------------")
        sqlstr.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 317)")
        sqlstr.AppendLine("INSERT INTO Relatorio")
        sqlstr.AppendLine("           (Cd_PessoaUsuaria")
        sqlstr.AppendLine("           ,Cd_Relatorio")
        sqlstr.AppendLine("           ,Cd_FiltroRelatorio")
        sqlstr.AppendLine("           ,Nm_ArquivoRelatorio")
        sqlstr.AppendLine("           ,Ds_Agrupamento")
        sqlstr.AppendLine("           ,Ds_Aplicacao")
        sqlstr.AppendLine("           ,Ic_Ativo")
        sqlstr.AppendLine("           ,Ic_Sincronizado")
        sqlstr.AppendLine("           ,No_Atualizacao")
        sqlstr.AppendLine("           ,No_BDFezAtualizacao")
        sqlstr.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        sqlstr.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        sqlstr.AppendLine("           ,Ic_ExigirSincronizacao")
        sqlstr.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        sqlstr.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        sqlstr.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        sqlstr.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Report 317 follows the same pattern, with the 'Data Coleta' grouping text and its own
        ' .rpt file name.
        sqlstr.AppendLine("           317,7,'RelSangria7.rpt','Data Coleta',NULL,1,0,NULL,0,0,0,0,NULL,NULL,NULL")
        sqlstr.AppendLine("FROM       EmpresaUsuaria")
        sqlstr.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sqlstr.AppendLine("                    And Cd_Relatorio = 317")
        sqlstr.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        sqlstr.AppendLine("")
        sqlstr.AppendLine(" If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 317 And Ds_LocalRelatorio ='ColetaSangriaInterno')")
        sqlstr.AppendLine("INSERT INTO LocalRelatorioMostrado")
        sqlstr.AppendLine("           (Cd_PessoaUsuaria")
        sqlstr.AppendLine("           ,Cd_Relatorio")
        sqlstr.AppendLine("           ,Ds_LocalRelatorio")
        sqlstr.AppendLine("           ,Ds_Relatorio")
        sqlstr.AppendLine("           ,Ic_UtilizadoSistema01")
        sqlstr.AppendLine("           ,Ic_UtilizadoSistema05)")
        sqlstr.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' The location 'ColetaSangriaInterno' is again the same, so all three reports end up at
        ' one shared location, told apart by their description text.
        sqlstr.AppendLine("           317,'ColetaSangriaInterno','Relação das sangrias, por data de coleta',1,1")
        sqlstr.AppendLine("FROM       EmpresaUsuaria")
        sqlstr.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sqlstr.AppendLine("                     And Cd_Relatorio = 317")
        sqlstr.AppendLine("		     And Ds_LocalRelatorio ='ColetaSangriaInterno'")
        sqlstr.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        sqlstr.AppendLine("")

        Return sqlstr.ToString

    End Function


#End Region


End Class
