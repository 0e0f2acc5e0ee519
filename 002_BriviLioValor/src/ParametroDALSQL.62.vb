' Builds T-SQL text for a series of database upgrade steps. Each shared function fills a
' StringBuilder line by line and returns the whole script as one string for a caller to run. Most
' statements sit behind an IF NOT EXISTS check against catalog views or the target rows, so
' running a script again does not duplicate tables, keys, indexes or rows. The parts depend on
' call order: the tables and keys from the first 1619 part must exist before the second part fills
' them. The columns added in the third and fourth parts must exist before the fifth part updates
' them. No function takes arguments or keeps state, so each returns the same text on every call.
Imports System.Text

Partial Friend Class ParametroDALSQL
    ''' <summary>
    ''' Returns the DDL for the two parameter tables, their keys and indexes, then the two foreign
    ''' keys. Each CREATE or ALTER follows its own IF directly, so only that one statement is
    ''' skipped when its object exists. Table existence is tested through
    ''' INFORMATION_SCHEMA.COLUMNS, which has one row per column, so any row means the table exists;
    ''' only TABLE_NAME is matched, so a table of that name in another schema also counts.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte1() As String
        'Tabelas novas:
        '===============
        ' ParametroEmpresaUsuaria
        ' TipoParametroEmpresaUsuaria

        'Relacionamentos Novos:
        ' EmpresaUsuaria x ParametroEmpresaUsuaria
        ' TipoParametroEmpresaUsuaria x ParametroEmpresaUsuaria

        Dim retorno As New StringBuilder

        'Tabela: ParametroEmpresaUsuaria
        retorno.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ParametroEmpresaUsuaria')")
        ' Cd_ParametroEmpresaUsuaria is filled by IDENTITY starting at 1 and stepping by 1, so
        ' inserts must not supply it; Dt_FinalVigencia is the only nullable column.
        retorno.AppendLine("CREATE TABLE ParametroEmpresaUsuaria( ")
        retorno.AppendLine("    Cd_ParametroEmpresaUsuaria integer IDENTITY ( 1,1 ) ,")
        retorno.AppendLine("    Cd_PessoaUsuaria     int  NOT NULL ,")
        retorno.AppendLine("    Cd_TipoParametroEmpresaUsuaria integer  NOT NULL ,")
        retorno.AppendLine("    Ds_ValorParametroEmpresaUsuaria varchar(50)  NOT NULL ,")
        retorno.AppendLine("    Dt_InicioVigencia    datetime  NOT NULL ,")
        retorno.AppendLine("    Dt_FinalVigencia     datetime  NULL )")
        retorno.AppendLine("")
        retorno.AppendLine("")
        ' The primary key is added by a separate guarded ALTER with a server-generated name, so
        ' the check looks for any PRIMARY KEY constraint on the dbo table rather than for a name;
        ' this also covers a table that already existed without a key.
        retorno.AppendLine(" If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        retorno.AppendLine("               WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ParametroEmpresaUsuaria'")
        retorno.AppendLine("                      And TABLE_SCHEMA ='dbo')")
        retorno.AppendLine(" BEGIN")
        retorno.AppendLine("    ALTER TABLE ParametroEmpresaUsuaria")
        retorno.AppendLine("    ADD  PRIMARY KEY (Cd_ParametroEmpresaUsuaria ASC)")
        retorno.AppendLine(" End")
        retorno.AppendLine(" ")
        ' The SYS.SYSINDEXES check matches on the index name alone.
        retorno.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XAK1ParametroEmpresaUsuaria')")
        retorno.AppendLine("CREATE UNIQUE INDEX XAK1ParametroEmpresaUsuaria ON ParametroEmpresaUsuaria( ")
        retorno.AppendLine("    Cd_PessoaUsuaria      ASC,")
        retorno.AppendLine("    Cd_ParametroEmpresaUsuaria  ASC,")
        retorno.AppendLine("    Cd_TipoParametroEmpresaUsuaria  ASC,")
        retorno.AppendLine("    Dt_InicioVigencia     ASC)")
        retorno.AppendLine("")
        ' Indexes the foreign key column that the type relationship at the end of this script
        ' joins on.
        retorno.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2ParametroEmpresaUsuaria')")
        retorno.AppendLine("CREATE INDEX XIF2ParametroEmpresaUsuaria ON ParametroEmpresaUsuaria( ")
        retorno.AppendLine("    Cd_TipoParametroEmpresaUsuaria  ASC)")
        retorno.AppendLine("")

        'Tabela: TipoParametroEmpresaUsuaria
        retorno.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'TipoParametroEmpresaUsuaria')")
        retorno.AppendLine("CREATE TABLE TipoParametroEmpresaUsuaria( ")
        retorno.AppendLine("    Cd_TipoParametroEmpresaUsuaria integer  NOT NULL ,")
        retorno.AppendLine("    Nm_TipoParametroEmpresaUsuaria varchar(50)  NOT NULL )")
        retorno.AppendLine("")
        retorno.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        retorno.AppendLine("               WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'TipoParametroEmpresaUsuaria'")
        retorno.AppendLine("                      And TABLE_SCHEMA ='dbo')")
        retorno.AppendLine(" BEGIN")
        retorno.AppendLine("    ALTER TABLE TipoParametroEmpresaUsuaria")
        retorno.AppendLine("    ADD  PRIMARY KEY (Cd_TipoParametroEmpresaUsuaria ASC)")
        retorno.AppendLine(" End")
        retorno.AppendLine("")
        ' The unique index on the name keeps two type rows from sharing a name.
        retorno.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XAK1TipoParametroEmpresaUsuaria')")
        retorno.AppendLine("CREATE UNIQUE INDEX XAK1TipoParametroEmpresaUsuaria ON TipoParametroEmpresaUsuaria( ")
        retorno.AppendLine("    Nm_TipoParametroEmpresaUsuaria  ASC)")
        retorno.AppendLine("")

        'Relacionamento: EmpresaUsuaria x ParametroEmpresaUsuaria
        retorno.AppendLine("IF Not Exists(SELECT substring(colPK.Name,1,50) as ColunaPK, ")
        retorno.AppendLine("                     substring(tabFK.Name,1,50) as TabelaFK, ")
        retorno.AppendLine("              	     substring(colFK.Name,1,50) as ColunaFK")
        retorno.AppendLine("              FROM   sysforeignkeys FK ")
        retorno.AppendLine("                     INNER JOIN syscolumns colPK on (colPK.id = FK.rkeyid and colPK.colid = FK.rkey)")
        retorno.AppendLine("                     INNER JOIN sysobjects tabFK on (tabFK.id = FK.fkeyid) ")
        retorno.AppendLine("                     INNER JOIN syscolumns colFK on (colFK.id = FK.fkeyid and colFK.colid = FK.fkey)")
        retorno.AppendLine("              where  tabFK.name = 'ParametroEmpresaUsuaria'")
        retorno.AppendLine("                     And colFK.name = 'Cd_PessoaUsuaria')")
        retorno.AppendLine("ALTER TABLE ParametroEmpresaUsuaria")
        ' SQL Server requires EmpresaUsuaria.Cd_PessoaUsuaria to be a primary key or a unique
        ' column before this ALTER can succeed.
        retorno.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        retorno.AppendLine("")

        'Relacionamento: TipoParametroEmpresaUsuaria x ParametroEmpresaUsuaria
        retorno.AppendLine("IF Not Exists(SELECT substring(colPK.Name,1,50) as ColunaPK, ")
        retorno.AppendLine("                     substring(tabFK.Name,1,50) as TabelaFK, ")
        retorno.AppendLine("              	     substring(colFK.Name,1,50) as ColunaFK")
        retorno.AppendLine("              FROM   sysforeignkeys FK ")
        retorno.AppendLine("                     INNER JOIN syscolumns colPK on (colPK.id = FK.rkeyid and colPK.colid = FK.rkey)")
        retorno.AppendLine("                     INNER JOIN sysobjects tabFK on (tabFK.id = FK.fkeyid) ")
        retorno.AppendLine("                     INNER JOIN syscolumns colFK on (colFK.id = FK.fkeyid and colFK.colid = FK.fkey)")
        retorno.AppendLine("              where  tabFK.name = 'ParametroEmpresaUsuaria'")
        retorno.AppendLine("                     And colFK.name = 'Cd_TipoParametroEmpresaUsuaria')")
        retorno.AppendLine("ALTER TABLE ParametroEmpresaUsuaria")
        retorno.AppendLine("    ADD  FOREIGN KEY (Cd_TipoParametroEmpresaUsuaria) REFERENCES TipoParametroEmpresaUsuaria(Cd_TipoParametroEmpresaUsuaria)")
        retorno.AppendLine("")

        ' Assigning to the function name sets the function's return value in VB.
        _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte1 = retorno.ToString
    End Function

    ''' <summary>
    ''' Seeds parameter type 1 and then one row of that type per company; the tables and keys from
    ''' the first 1619 part must already exist.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte2SQL() As String
        Dim retorno As New StringBuilder

        ' The type row goes in first so that the foreign key on Cd_TipoParametroEmpresaUsuaria
        ' accepts the rows inserted below.
        retorno.AppendLine("IF NOT EXISTS(SELECT * FROM TipoParametroEmpresaUsuaria WHERE Cd_TipoParametroEmpresaUsuaria = 1)")
        retorno.AppendLine("INSERT INTO TipoParametroEmpresaUsuaria")
        retorno.AppendLine("           (Cd_TipoParametroEmpresaUsuaria")
        retorno.AppendLine("           ,Nm_TipoParametroEmpresaUsuaria)")
        retorno.AppendLine("     VALUES")
        retorno.AppendLine("           (1")
        retorno.AppendLine("           ,'APURAR RESSARCIMENTO E COMPLEMENTAÇÃO DE ICMS ST')")
        retorno.AppendLine("")
        ' With no column list, the selected values map by position to the non-identity columns in
        ' created order: Cd_PessoaUsuaria, Cd_TipoParametroEmpresaUsuaria,
        ' Ds_ValorParametroEmpresaUsuaria, Dt_InicioVigencia, Dt_FinalVigencia. SQL Server skips
        ' the identity column, so reordering the table's columns would misplace these values.
        retorno.AppendLine("INSERT INTO ParametroEmpresaUsuaria")
        retorno.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria")
        retorno.AppendLine("           ,1 As Cd_TipoParametroEmpresaUsuaria")
        ' The CASE yields integer 1 or 0, which is converted implicitly to the varchar '1' or '0'
        ' in Ds_ValorParametroEmpresaUsuaria. The IN test is an exact string match, punctuation
        ' included, so a Cd_CgcCpf equal to one listed string stores '1' and any other value
        ' stores '0'.
        retorno.AppendLine("           ,Case When Pessoa.Cd_CgcCpf IN ('11.111.111/0001-11',")
        retorno.AppendLine("		                                   '22.222.222/0001-22',")
        retorno.AppendLine("										   '33.333.333/0001-33',")
        retorno.AppendLine("										   '44.444.444/0001-44',")
        retorno.AppendLine("										   '55.555.555/0001-55') Then 1")
        retorno.AppendLine("		             Else 0")
        retorno.AppendLine("		        End As Ds_ValorParametroEmpresaUsuaria")
        ' Style 103 reads the text as day/month/year; the date becomes midnight when stored in the
        ' datetime column.
        retorno.AppendLine("           ,Convert(Date,'01/03/2019',103) As Dt_InicioVigencia")
        retorno.AppendLine("           ,NULL As Dt_FinalVigencia")
        retorno.AppendLine("FROM        EmpresaUsuaria")
        ' The INNER JOIN drops companies that have no Pessoa row. The LEFT JOIN with the IS NULL
        ' filter keeps only companies that lack a type-1 row, so a rerun inserts rows just for
        ' companies added since.
        retorno.AppendLine("            INNER JOIN Pessoa ON Pessoa.Cd_Pessoa =EmpresaUsuaria.Cd_PessoaUsuaria")
        retorno.AppendLine("			      LEFT JOIN ParametroEmpresaUsuaria ON ParametroEmpresaUsuaria.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        retorno.AppendLine("			                And ParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria = 1")
        retorno.AppendLine("WHERE       ParametroEmpresaUsuaria.Cd_PessoaUsuaria IS NULL")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte2SQL = retorno.ToString
    End Function

    ''' <summary>
    ''' The column is nullable, so existing Parametro rows get NULL and no default is needed.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte3SQL() As String
        Dim retorno As New StringBuilder

        retorno.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Parametro' And COLUMN_NAME = 'No_VersaoMinimaPermitidaGAB')")
        retorno.AppendLine("Alter Table Parametro")
        retorno.AppendLine("Add No_VersaoMinimaPermitidaGAB Int NULL")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte3SQL = retorno.ToString
    End Function

    ''' <summary>
    ''' Every ADD is guarded by a table-and-column check, so whichever of the third and fourth parts
    ''' runs first adds No_VersaoMinimaPermitidaGAB and the other skips it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte4SQL() As String
        Dim retorno As New StringBuilder

        retorno.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Parametro' And COLUMN_NAME = 'No_VersaoMinimaPermitidaGAB')")
        retorno.AppendLine("Alter Table Parametro")
        retorno.AppendLine("Add No_VersaoMinimaPermitidaGAB Int NULL")
        retorno.AppendLine("")

        ' Both new limit columns are nullable and stay NULL until the fifth part sets them.
        retorno.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ProgramaFidelidadeAdministradora' And COLUMN_NAME = 'Qt_AcumuloPermitidoPorDia')")
        retorno.AppendLine("ALTER TABLE ProgramaFidelidadeAdministradora")
        retorno.AppendLine("ADD Qt_AcumuloPermitidoPorDia integer  NULL")
        retorno.AppendLine("")

        retorno.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ProgramaFidelidadeAdministradora' And COLUMN_NAME = 'Qt_AcumuloPermitidoPorMes')")
        retorno.AppendLine("ALTER TABLE ProgramaFidelidadeAdministradora")
        retorno.AppendLine("ADD Qt_AcumuloPermitidoPorMes integer  NULL")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte4SQL = retorno.ToString
    End Function

    ''' <summary>
    ''' Has no WHERE clauses, so every Parametro row and every ProgramaFidelidadeAdministradora row
    ''' is overwritten on each run. It is kept apart from the column additions because SQL Server
    ''' resolves column names when a batch compiles. No_VersaoMinimaPermitidaRetGerencial is not
    ''' added here and must already exist.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte5SQL() As String
        Dim retorno As New StringBuilder

        retorno.AppendLine("UpDate Parametro")
        retorno.AppendLine("Set    No_VersaoMinimaPermitidaGAB = 1619")
        retorno.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial = 1618")
        retorno.AppendLine("")
        retorno.AppendLine("UPDATE ProgramaFidelidadeAdministradora")
        ' Every loyalty program gets a limit of 2 per day and 20 per month.
        retorno.AppendLine("SET    Qt_AcumuloPermitidoPorDia = 2,")
        retorno.AppendLine("       Qt_AcumuloPermitidoPorMes = 20")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte5SQL = retorno.ToString
    End Function

    ''' <summary>
    ''' Walks every EmpresaUsuaria with a cursor and gives each company report 298 and its display
    ''' entry, where these are missing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte6SQL() As String
        Dim retorno As New StringBuilder

        retorno.AppendLine("DECLARE @Cd_PessoaUsuaria int")
        retorno.AppendLine("-- Cursor para percorrer os registros")
        ' The cursor selects only the company codes; each fetched code drives the two guarded
        ' inserts in the loop body.
        retorno.AppendLine("DECLARE cursor1 CURSOR FOR")
        retorno.AppendLine("SELECT Cd_PessoaUsuaria FROM EmpresaUsuaria ")
        retorno.AppendLine("--Abrindo Cursor")
        retorno.AppendLine("OPEN cursor1")
        retorno.AppendLine("-- Lendo a próxima linha")
        retorno.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
        retorno.AppendLine("-- Percorrendo linhas do cursor (enquanto houverem)")
        ' @@FETCH_STATUS is 0 only after a row is fetched. On an empty EmpresaUsuaria the first
        ' fetch fails, the body never runs, and the script goes straight to CLOSE.
        retorno.AppendLine("WHILE @@FETCH_STATUS = 0")
        retorno.AppendLine("BEGIN")
        ' Keyed on company and Cd_Relatorio 298, so a rerun or a company that already has the
        ' report is skipped.
        retorno.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 298)")
        retorno.AppendLine("INSERT INTO Relatorio")
        retorno.AppendLine("           (Cd_PessoaUsuaria")
        retorno.AppendLine("           ,Cd_Relatorio")
        retorno.AppendLine("           ,Cd_FiltroRelatorio")
        retorno.AppendLine("           ,Nm_ArquivoRelatorio")
        retorno.AppendLine("           ,Ds_Agrupamento")
        retorno.AppendLine("           ,Ds_Aplicacao")
        retorno.AppendLine("           ,Ic_Ativo")
        retorno.AppendLine("           ,Ic_Sincronizado")
        retorno.AppendLine("           ,No_Atualizacao")
        retorno.AppendLine("           ,No_BDFezAtualizacao")
        retorno.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        retorno.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        retorno.AppendLine("           ,Ic_ExigirSincronizacao")
        retorno.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        retorno.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        retorno.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        retorno.AppendLine("     VALUES")
        ' The values follow the column list by position. No_Atualizacao is the only NULL, and
        ' Ds_CamposFiltrosObrigatorio names the two date filters as required.
        retorno.AppendLine("           (@Cd_PessoaUsuaria")
        retorno.AppendLine("           ,298")
        retorno.AppendLine("           ,1")
        retorno.AppendLine("           ,'RelAcumuloBeblue.rpt'")
        retorno.AppendLine("           ,'CPF Cliente'")
        retorno.AppendLine("           ,'Analisar acumulos de cashback Beblue'")
        retorno.AppendLine("           ,1")
        retorno.AppendLine("           ,0")
        retorno.AppendLine("           ,NULL")
        retorno.AppendLine("           ,0")
        retorno.AppendLine("           ,0")
        retorno.AppendLine("           ,0")
        retorno.AppendLine("           ,0")
        retorno.AppendLine("           ,''")
        retorno.AppendLine("           ,'DtInicial,DtFinal'")
        retorno.AppendLine("           ,'')")
        retorno.AppendLine("")
        ' The check also matches Ds_LocalRelatorio, so the same report can be listed at other
        ' locations without blocking this row.
        retorno.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And  Cd_Relatorio = 298 And Ds_LocalRelatorio ='Transacao Beblue')")
        retorno.AppendLine("INSERT INTO LocalRelatorioMostrado")
        retorno.AppendLine("           (Cd_PessoaUsuaria")
        retorno.AppendLine("           ,Cd_Relatorio")
        retorno.AppendLine("           ,Ds_LocalRelatorio")
        retorno.AppendLine("           ,Ds_Relatorio")
        retorno.AppendLine("           ,Ic_UtilizadoSistema01")
        retorno.AppendLine("           ,Ic_UtilizadoSistema05)")
        retorno.AppendLine("     VALUES")
        retorno.AppendLine("           (@Cd_PessoaUsuaria")
        retorno.AppendLine("           ,298")
        retorno.AppendLine("           ,'Transacao Beblue'")
        retorno.AppendLine("           ,'Acumulo cashback Beblue sintético'")
        retorno.AppendLine("           ,1")
        retorno.AppendLine("           ,1)")
        retorno.AppendLine("")
        retorno.AppendLine("-- Lendo a próxima linha")
        ' This second fetch advances the cursor; without it @@FETCH_STATUS would stay 0 and the
        ' loop would never end.
        retorno.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
        retorno.AppendLine("END")
        retorno.AppendLine("-- Fechando Cursor para leitura")
        ' CLOSE and DEALLOCATE release the cursor name, so a later run on the same connection can
        ' declare cursor1 again.
        retorno.AppendLine("CLOSE cursor1")
        retorno.AppendLine("-- Finalizado o cursor")
        retorno.AppendLine("DEALLOCATE cursor1")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1619Parte6SQL = retorno.ToString
    End Function

    ''' <summary>
    ''' Ensures that the two SequenciadorGeral counters exist, then sets each to one past the
    ''' highest value already used in Receita.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1621Parte1SQL() As String
        Dim retorno As New StringBuilder

        retorno.AppendLine("If Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'No_Receita')")
        ' The insert has no column list, so its five values map by position to SequenciadorGeral's
        ' columns; a new counter starts at 1.
        retorno.AppendLine("Insert Into SequenciadorGeral Values('No_Receita',1,0,0,0)")
        retorno.AppendLine("")
        retorno.AppendLine("if Not Exists(Select * From  SequenciadorGeral Where Nm_Atributo = 'Cd_SeqReceita')")
        retorno.AppendLine("Insert Into SequenciadorGeral Values('Cd_SeqReceita',1,0,0,0)")
        retorno.AppendLine("")
        ' Runs on every call and can move the counter down as well as up. For example, if
        ' Max(No_Receita) is 41 the counter becomes 42; on an empty Receita, Max is NULL, IsNull
        ' turns it into 0, and the counter becomes 1.
        retorno.AppendLine("UpDate SequenciadorGeral")
        retorno.AppendLine("Set   No_Sequencial = (Select IsNull(Max(No_Receita),0) + 1 From Receita)")
        retorno.AppendLine("Where  Nm_Atributo = 'No_Receita'")
        retorno.AppendLine("")
        retorno.AppendLine("UpDate SequenciadorGeral")
        retorno.AppendLine("Set   No_Sequencial = (Select IsNull(Max(Cd_SeqReceita),0) + 1 From Receita)")
        retorno.AppendLine("Where  Nm_Atributo = 'Cd_SeqReceita'")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1621Parte1SQL = retorno.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte1SQL() As String
        Dim retorno As New StringBuilder

        ' Neither UPDATE filters by Cd_PessoaUsuaria, so report 298 is changed for every company
        ' that received it in the sixth 1619 part.
        retorno.AppendLine("Update LocalRelatorioMostrado")
        retorno.AppendLine("Set Ds_Relatorio = 'Acúmulos Beblue sintético, totalizado por CPF'")
        retorno.AppendLine("WHERE  Cd_Relatorio = 298")
        retorno.AppendLine("")
        retorno.AppendLine("Update Relatorio")
        retorno.AppendLine("Set Ds_Agrupamento = '-'")
        retorno.AppendLine("WHERE  Cd_Relatorio = 298 ")
        retorno.AppendLine("")
        ' Reports 299 and 300 are inserted only for Cd_PessoaUsuaria 1, unlike report 298, which
        ' the cursor gave to each company.
        retorno.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = 1 And Cd_Relatorio = 299)")
        retorno.AppendLine("INSERT INTO Relatorio")
        retorno.AppendLine("           (Cd_PessoaUsuaria")
        retorno.AppendLine("           ,Cd_Relatorio")
        retorno.AppendLine("           ,Cd_FiltroRelatorio")
        retorno.AppendLine("           ,Nm_ArquivoRelatorio")
        retorno.AppendLine("           ,Ds_Agrupamento")
        retorno.AppendLine("           ,Ds_Aplicacao")
        retorno.AppendLine("           ,Ic_Ativo")
        retorno.AppendLine("           ,Ic_Sincronizado")
        retorno.AppendLine("           ,No_Atualizacao")
        retorno.AppendLine("           ,No_BDFezAtualizacao")
        retorno.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        retorno.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        retorno.AppendLine("           ,Ic_ExigirSincronizacao")
        retorno.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        retorno.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        retorno.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        retorno.AppendLine("     VALUES")
        ' Positional values in the same column order as the insert of report 298: filter 1,
        ' grouping '-', active, not synchronized, NULL No_Atualizacao, and the two date filters
        ' required.
        retorno.AppendLine("           (1,299,1,'RelAcumuloBeblue02.rpt','-','Analisar acumulos de cashback Beblue',1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        retorno.AppendLine("")
        retorno.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = 1 And  Cd_Relatorio = 299 And Ds_LocalRelatorio ='Transacao Beblue')")
        retorno.AppendLine("INSERT INTO LocalRelatorioMostrado")
        retorno.AppendLine("           (Cd_PessoaUsuaria")
        retorno.AppendLine("           ,Cd_Relatorio")
        retorno.AppendLine("           ,Ds_LocalRelatorio")
        retorno.AppendLine("           ,Ds_Relatorio")
        retorno.AppendLine("           ,Ic_UtilizadoSistema01")
        retorno.AppendLine("           ,Ic_UtilizadoSistema05)")
        retorno.AppendLine("VALUES")
        retorno.AppendLine("           (1,299,'Transacao Beblue','Acúmulos Beblue sintético, totalizado por Operador de caixa',1,1)")
        retorno.AppendLine("")
        retorno.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_PessoaUsuaria = 1 And Cd_Relatorio = 300)")
        retorno.AppendLine("INSERT INTO Relatorio")
        retorno.AppendLine("           (Cd_PessoaUsuaria")
        retorno.AppendLine("           ,Cd_Relatorio")
        retorno.AppendLine("           ,Cd_FiltroRelatorio")
        retorno.AppendLine("           ,Nm_ArquivoRelatorio")
        retorno.AppendLine("           ,Ds_Agrupamento")
        retorno.AppendLine("           ,Ds_Aplicacao")
        retorno.AppendLine("           ,Ic_Ativo")
        retorno.AppendLine("           ,Ic_Sincronizado")
        retorno.AppendLine("           ,No_Atualizacao")
        retorno.AppendLine("           ,No_BDFezAtualizacao")
        retorno.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        retorno.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        retorno.AppendLine("           ,Ic_ExigirSincronizacao")
        retorno.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        retorno.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        retorno.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        retorno.AppendLine("     VALUES")
        retorno.AppendLine("           (1,300,1,'RelResgateBeblue.rpt','-','Analisar resgate de cashback Beblue',1,0,NULL,0,0,0,0,'','DtInicial,DtFinal','')")
        retorno.AppendLine("")
        retorno.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_PessoaUsuaria = 1 And  Cd_Relatorio = 300 And Ds_LocalRelatorio ='Transacao Beblue')")
        retorno.AppendLine("INSERT INTO LocalRelatorioMostrado")
        retorno.AppendLine("           (Cd_PessoaUsuaria")
        retorno.AppendLine("           ,Cd_Relatorio")
        retorno.AppendLine("           ,Ds_LocalRelatorio")
        retorno.AppendLine("           ,Ds_Relatorio")
        retorno.AppendLine("           ,Ic_UtilizadoSistema01")
        retorno.AppendLine("           ,Ic_UtilizadoSistema05)")
        retorno.AppendLine("VALUES")
        retorno.AppendLine("           (1,300,'Transacao Beblue','Resgate Beblue sintético, totalizado por Operador de caixa',1,1)")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte1SQL = retorno.ToString
    End Function

    ''' <summary>
    ''' Adds a nonclustered index keyed on company, Bico and end time. The INCLUDE columns let
    ''' queries that filter on those keys read Tp_OrigemRegistro and No_SequenciaDeEncerrante from
    ''' the index alone; the guard checks sys.indexes by name.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte2SQL() As String
        Dim retorno As New StringBuilder

        retorno.AppendLine("If Not EXISTS(SELECT * FROM Sys.indexes WHERE name = 'Abastecimento_21')")
        retorno.AppendLine("CREATE NONCLUSTERED INDEX Abastecimento_21")
        retorno.AppendLine("On Abastecimento (Cd_PessoaUsuaria,Cd_Bico,Dt_Termino)")
        retorno.AppendLine("INCLUDE(Tp_OrigemRegistro, No_SequenciaDeEncerrante)")
        retorno.AppendLine("")

        _obterComandoAtualizarEstruturaDoBancoParaVersao1622Parte2SQL = retorno.ToString
    End Function

End Class
