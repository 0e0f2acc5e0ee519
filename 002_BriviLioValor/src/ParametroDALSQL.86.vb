' Builds the database changes for structure version 1674 as three separate T-SQL scripts. Part 1
' drops IncidenciaImposto and creates ImpostoFecombustiveis with its key, indexes and foreign
' keys. Part 2 removes one FonteIncidenciaImposto row and reshapes that table's columns. Part 3
' seeds ImpostoFecombustiveis and makes further column and data changes. Each part only returns
' text for the caller to run against SQL Server, and part 3 depends on both earlier ones: its
' inserts need the table from part 1, and its Ds_Referencia update needs the column part 2 adds.
' Most steps carry an existence check, so a script can run again on a database it has already
' changed.
Imports System.Text

Partial Friend Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte1SQL() As String
        Dim Texto As New StringBuilder
        
        Texto.AppendLine("--1) Excluir tabela Incidencia Imposto")
        ' INFORMATION_SCHEMA.COLUMNS has a row for each column of each table, so any table with a
        ' column is found here and the DROP runs only when IncidenciaImposto exists.
        Texto.AppendLine("IF EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='IncidenciaImposto')")
        Texto.AppendLine("DROP TABLE IncidenciaImposto")
        Texto.AppendLine("")

        Texto.AppendLine("--2) Criar tablea Imposto Fecombustiveis")
        ' When the table already exists the CREATE is skipped, and the existing table keeps its
        ' old definition.
        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='ImpostoFecombustiveis')")
        Texto.AppendLine("CREATE TABLE ImpostoFecombustiveis(")
        Texto.AppendLine("	Cd_UF                int  NOT NULL ,")
        Texto.AppendLine("	Cd_ProdutoANP        int  NOT NULL ,")
        Texto.AppendLine("	Vl_FederalSeProdutoNacional money  NOT NULL ,")
        Texto.AppendLine("	Vl_EstadualSeProdutoNacional money  NOT NULL ,")
        Texto.AppendLine("	Ic_Sincronizado      bit  NULL ,")
        ' The primary key allows one row per (Cd_UF, Cd_ProdutoANP) pair, and every insert in part
        ' 3 checks exactly that pair first.
        Texto.AppendLine("	 PRIMARY KEY  NONCLUSTERED (Cd_UF ASC,Cd_ProdutoANP ASC))")
        Texto.AppendLine("")

        ' Indexes are looked up by name, so a rerun skips them; an index of another name on the
        ' same column would not stop this one being created.
        Texto.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1ImpostoFecombustiveis')")
        Texto.AppendLine("CREATE NONCLUSTERED INDEX XIF1ImpostoFecombustiveis ON ImpostoFecombustiveis( ")
        Texto.AppendLine("	Cd_UF                 ASC)")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2ImpostoFecombustiveis')")
        Texto.AppendLine("CREATE NONCLUSTERED INDEX XIF2ImpostoFecombustiveis ON ImpostoFecombustiveis(")
        Texto.AppendLine("	Cd_ProdutoANP         ASC)")
        Texto.AppendLine("")

        ' These foreign keys require UF and ProdutoANP to exist with those key columns, and every
        ' row inserted into ImpostoFecombustiveis must match existing rows in both.
        Texto.AppendLine("ALTER TABLE ImpostoFecombustiveis")
        Texto.AppendLine("	ADD  FOREIGN KEY (Cd_UF) REFERENCES UF(Cd_UF)")
        Texto.AppendLine("")

        Texto.AppendLine("ALTER TABLE ImpostoFecombustiveis")
        Texto.AppendLine("	ADD  FOREIGN KEY (Cd_ProdutoANP) REFERENCES ProdutoANP(Cd_ProdutoANP)")
        Texto.AppendLine("")

        Return Texto.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte2SQL() As String
        ' Must run before part 3, which writes Ds_Referencia. SQL Server compiles a whole batch
        ' before running it and rejects a reference to a column that an existing table lacks, so
        ' the column has to be added by an earlier batch.
        Dim Texto As New StringBuilder

        ' Guarded only by the table's existence; when row 9 is already gone, the DELETE affects no
        ' rows and succeeds.
        Texto.AppendLine("--3) Excluir Fonte incidencia do imposto = 9")
        Texto.AppendLine("IF EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='FonteIncidenciaImposto')")
        Texto.AppendLine("DELETE ")
        Texto.AppendLine("FROM   FonteIncidenciaImposto")
        Texto.AppendLine("WHERE  Cd_FonteIncidenciaImposto = 9")
        Texto.AppendLine("")

        Texto.AppendLine("--5) Autaliza a tabela FonteIncidenciaImposto")
        ' Table and column are checked together, so the DROP COLUMN runs only while No_Prioridade
        ' is present, and a second run does nothing.
        Texto.AppendLine("IF EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='FonteIncidenciaImposto' And COLUMN_NAME = 'No_Prioridade')")
        Texto.AppendLine("ALTER TABLE FonteIncidenciaImposto")
        Texto.AppendLine("DROP COLUMN No_Prioridade")
        Texto.AppendLine("")

        ' The new column is nullable, so existing rows receive NULL until part 3 fills row 1.
        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='FonteIncidenciaimposto' And COLUMN_NAME = 'Ds_Referencia')")
        Texto.AppendLine("ALTER TABLE FonteIncidenciaimposto")
        Texto.AppendLine("ADD   Ds_Referencia Varchar(20) NULL")
        Texto.AppendLine("")

        Return Texto.ToString
    End Function

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1674Parte3SQL() As String
        Dim Texto As New StringBuilder
        
        ' Each insert first checks its primary-key pair, so a rerun skips pairs already present
        ' and never overwrites values edited since. The column list names the state value before
        ' the federal one, so (14,320102001, 1.8510, 0.6869) stores 1.8510 in
        ' Vl_EstadualSeProdutoNacional and 0.6869 in Vl_FederalSeProdutoNacional. Ic_Sincronizado
        ' is left out and is stored as NULL.
        Texto.AppendLine("--4) Carga registro na tabela Imposto Fecombustiveis")
        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 320102001)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,320102001, 1.8510, 0.6869);--GASOLINA C COMUM")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 320102002)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,320102002, 1.8510, 0.6869); --GASOLINA C ADITIVADA")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 320102003)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,320102003, 2.3611, 0.7021); --GASOLINA C PREMIUM")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 320102005)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,320102005, 2.3611, 0.7021); --GASOLINA C PREMIUM ADITIVADA")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 810101001)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,810101001, 0.6938, 0.2418); --ETANOL HIDRATADO COMUM")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 810101002)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,810101002, 0.6938, 0.2418);--ETANOL HIDRATADO ADITIVADO")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 820101033)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,820101033, 0.6682, 0.0192); --OLEO DIESEL B S10 - ADITIVADO")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM  ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 820101034)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,820101034, 0.6682, 0.0192); --OLEO DIESEL B S10 - COMUM")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 820101012)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,820101012, 0.6594, 0.0192); --OLEO DIESEL B S500 - COMUM")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS (SELECT * FROM ImpostoFecombustiveis WHERE Cd_UF = 14 And Cd_ProdutoANP = 820101013)")
        Texto.AppendLine("INSERT INTO ImpostoFecombustiveis (Cd_UF,Cd_ProdutoANP,Vl_EstadualSeProdutoNacional,Vl_FederalSeProdutoNacional) VALUES")
        Texto.AppendLine("(14,820101013, 0.6594, 0.0192); --OLEO DIESEL B S500 - ADITIVADO")
        Texto.AppendLine("")

        ' On a database without Ds_Referencia this step does nothing; otherwise it sets the
        ' reference for row 1 only.
        Texto.AppendLine("IF EXISTS (SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE  TABLE_NAME ='FonteIncidenciaimposto'And COLUMN_NAME = 'Ds_Referencia')")
        Texto.AppendLine("UPDATE FonteIncidenciaimposto")
        Texto.AppendLine("SET    Ds_Referencia = '42CA6E'")
        Texto.AppendLine("WHERE  Cd_FonteIncidenciaImposto = 1")
        Texto.AppendLine("")

        Texto.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'AcumuloFidelidadeAdministradora' AND COLUMN_NAME = 'Ds_Json')")
        Texto.AppendLine("Alter Table AcumuloFidelidadeAdministradora")
        Texto.AppendLine("Add Ds_Json Varchar(Max) NULL")
        Texto.AppendLine("")

        ' These two updates have no guard, but they set fixed names, so running them again gives
        ' the same result.
        Texto.AppendLine("UPDATE GrupoProdutoTef")
        Texto.AppendLine("SET    Nm_GrupoProdutoTef = 'ETANOL'")
        Texto.AppendLine("WHERE  Cd_GrupoProdutoTef = 7")
        Texto.AppendLine("")

        Texto.AppendLine("UPDATE GrupoProdutoTef")
        Texto.AppendLine("SET    Nm_GrupoProdutoTef = 'ETANOL ADITIVADO'")
        Texto.AppendLine("WHERE  Cd_GrupoProdutoTef = 8")
        Texto.AppendLine("")

        ' Recomputes the balance from the stored amounts instead of adjusting it, so repeated runs
        ' agree. For example, Vl_Debito 100, Vl_Acrescimo 5, Vl_MoraMulta 2, Vl_Descontos 10 and
        ' Vl_Pagamentos 50 give 100 + 5 + 2 - 10 - 50 = 47. A NULL in any of the five columns
        ' makes the balance NULL. Only rows with No_Situacao below 3 whose Cd_PessoaUsuaria
        ' appears in EmpresaUsuaria change.
        Texto.AppendLine("UPDATE ContaAPagar")
        Texto.AppendLine("SET    Vl_SaldoDebito = (Vl_Debito + Vl_Acrescimo + Vl_MoraMulta - Vl_Descontos - Vl_Pagamentos )")
        Texto.AppendLine("WHERE  No_Situacao < 3")
        Texto.AppendLine("And Cd_PessoaUsuaria IN (Select Cd_PessoaUsuaria")
        Texto.AppendLine("                          From EmpresaUsuaria)")
        Texto.AppendLine("")


        Return Texto.ToString
    End Function

End Class
