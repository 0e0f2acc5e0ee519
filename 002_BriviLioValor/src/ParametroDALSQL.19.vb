' Builds the text of several SQL Server batches for a schema upgrade and returns each as a string;
' nothing here opens a connection or runs the SQL. The steps are: list the foreign keys that make
' NotaSaida point at itself; copy two billing columns from NotaSaida down to ItemNotaSaida and
' then drop them; add nullable columns to four tables; create GrupoProdutoTef and link Produto to
' it; seed its groups and classify products into them. Almost every statement is guarded by an
' existence check, so a batch can run again on a database that already has the change. The Parte6
' batch writes to the table and column that the Parte5 batch creates, so it can only succeed after
' Parte5 has run.
Imports System.Text

Partial Friend Class ParametroDALSQL


        ''' <summary>
        ''' Returns a query that builds DROP CONSTRAINT commands as rows instead of executing them.
        ''' Something must run each returned DsComando value before any constraint is actually
        ''' removed.
        ''' </summary>
        Friend Shared Function _ObterComandoExcluirTabelaParaVersao1432Parte2Sql() As String
            Dim sql As New StringBuilder

            ' Each key name is concatenated onto the fixed prefix, so each result row holds one
            ' complete command. For example, a key named FK1 gives 'ALTER TABLE NotaSaida DROP
            ' CONSTRAINT FK1' in the DsComando column.
            sql.AppendLine("SELECT 'ALTER TABLE NotaSaida DROP CONSTRAINT ' + name As DsComando")
            sql.AppendLine("FROM   sys.foreign_keys ")
            ' Both the parent and the referenced object must be dbo.NotaSaida, so only
            ' self-referencing keys are listed. When there are none, the result set is empty and
            ' there is nothing to run.
            sql.AppendLine("WHERE  sys.foreign_keys.parent_object_id = OBJECT_ID(N'dbo.NotaSaida') ")
            sql.AppendLine("       And sys.foreign_keys.referenced_object_id = OBJECT_ID(N'dbo.NotaSaida')")
            sql.AppendLine("")

            Return sql.ToString

        End Function

        ''' <summary>
        ''' Moves Cd_TipoNFFaturamento and No_NotaFaturamento from the NotaSaida header onto its
        ''' ItemNotaSaida rows and then removes both columns from the header. After that, it
        ''' normalises zero billing numbers on the items to NULL.
        ''' </summary>
        Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte3Sql() As String

            Dim sql As New StringBuilder

            ' The copy runs only while the header still has No_NotaFaturamento. On a rerun after
            ' the drop below, this block is skipped.
            sql.AppendLine("IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
            sql.AppendLine("          WHERE    TABLE_NAME = 'NotaSaida'")
            sql.AppendLine("		           AND  COLUMN_NAME = 'No_NotaFaturamento')")
            ' The UPDATE is passed to EXEC as a string, so it is compiled only when this branch
            ' runs. If it were written directly, a NotaSaida without the column would make the
            ' whole batch fail to compile, even with the IF guard in place.
            sql.AppendLine("EXEC('UPDATE ItemNotaSaida")
            sql.AppendLine("SET    Cd_TipoNFFaturamento = NotaSaida.Cd_TipoNFFaturamento,")
            sql.AppendLine("	   No_NotaFaturamento = NotaSaida.No_NotaFaturamento")
            sql.AppendLine("FROM   NotaSaida")
            ' Items are matched to their header on Cd_PessoaUsuaria, Cd_TipoNF and No_Nota
            ' together. All three must agree for a row to be copied.
            sql.AppendLine("	   INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            sql.AppendLine("				  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            sql.AppendLine("				  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
            ' Only notes with Cd_TipoNF 104 are copied. Items under any other type keep whatever
            ' billing values they already had.
            sql.AppendLine("WHERE  NotaSaida.Cd_TipoNF = 104")
            ' IsNull turns a missing item value into 0 before the comparison. For example, an item
            ' with NULL under a header with 55 gives 0 <> 55, so the item is updated. A header
            ' whose No_NotaFaturamento is NULL compares as unknown, so its items are skipped.
            sql.AppendLine("	   And IsNull(ItemNotaSaida.No_NotaFaturamento,0) <> NotaSaida.No_NotaFaturamento')")
            sql.AppendLine("")
            ' The drop has to come after the copy above, or the source values would be gone before
            ' they reached the items. The guard tests only No_NotaFaturamento, while the DROP
            ' names both columns.
            sql.AppendLine("IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'NotaSaida' AND  COLUMN_NAME = 'No_NotaFaturamento')")
            sql.AppendLine("ALTER TABLE NotaSaida")
            sql.AppendLine("DROP COLUMN Cd_TipoNFFaturamento,No_NotaFaturamento")
            sql.AppendLine("")
            ' This step has no guard and runs every time. A 0 copied from a header, or one already
            ' on an item, ends up as NULL, and running it again changes nothing.
            sql.AppendLine("UPDATE ItemNotaSaida")
            sql.AppendLine("SET    No_NotaFaturamento = NULL")
            sql.AppendLine("WHERE  No_NotaFaturamento = 0")

            Return sql.ToString

        End Function

        ''' <summary>
        ''' Adds four columns, each only if it is missing. All are NULL-able, so existing rows need
        ''' no default value and simply read NULL.
        ''' </summary>
        Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte4Sql() As String

            Dim sql As New StringBuilder

            ' Each IF tests INFORMATION_SCHEMA.COLUMNS by table and column name. A second run
            ' finds the column and skips the ALTER.
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
            sql.AppendLine("              WHERE  TABLE_NAME = 'ParametroTerminalTEF'")
            sql.AppendLine("	                 AND COLUMN_NAME = 'Ic_PermitidoPreAbastecimento')")
            sql.AppendLine("ALTER TABLE ParametroTerminalTEF")
            sql.AppendLine("ADD Ic_PermitidoPreAbastecimento bit NULL")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
            sql.AppendLine("              WHERE  TABLE_NAME = 'ItemNotaSaida'")
            sql.AppendLine("	                 AND COLUMN_NAME = 'Vl_Comissao')")
            sql.AppendLine("ALTER TABLE ItemNotaSaida")
            sql.AppendLine("ADD Vl_Comissao Money NULL")
            sql.AppendLine("")

            ' ResgateFidelidadeAdministradora and AcumuloFidelidadeAdministradora both get the
            ' same Nm_Usuario varchar(20) column, each with its own guard.
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
            sql.AppendLine("              WHERE  TABLE_NAME = 'ResgateFidelidadeAdministradora'")
            sql.AppendLine("			         AND COLUMN_NAME = 'Nm_Usuario')")
            sql.AppendLine("Alter Table ResgateFidelidadeAdministradora")
            sql.AppendLine("Add   Nm_Usuario Varchar(20) NULL")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS")
            sql.AppendLine("              WHERE  TABLE_NAME = 'AcumuloFidelidadeAdministradora'")
            sql.AppendLine("			         AND COLUMN_NAME = 'Nm_Usuario')")
            sql.AppendLine("Alter Table AcumuloFidelidadeAdministradora")
            sql.AppendLine("Add   Nm_Usuario Varchar(20) NULL")
            sql.AppendLine("")

            Return sql.ToString

        End Function

        ''' <summary>
        ''' Creates the GrupoProdutoTef lookup table, adds a nullable Cd_GrupoProdutoTef column to
        ''' Produto and ties the two with a foreign key. The order matters: the table and the column
        ''' must both exist before the key can be added.
        ''' </summary>
        Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte5Sql() As String

            Dim sql As New StringBuilder

            ' The guard looks in sys.all_objects by name alone. Any object already called
            ' GrupoProdutoTef, of whatever type, prevents the CREATE.
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM Sys.all_objects WHERE name = 'GrupoProdutoTef')")
            sql.AppendLine("CREATE TABLE GrupoProdutoTef ( ")
            sql.AppendLine("Cd_GrupoProdutoTef   integer  NOT NULL ,")
            sql.AppendLine("Nm_GrupoProdutoTef   varchar(50)  NOT NULL ,")
            ' Cd_GrupoProdutoTef is the clustered primary key, so each group code can appear only
            ' once. The seed batch relies on this by testing one code per insert.
            sql.AppendLine("PRIMARY KEY  CLUSTERED (Cd_GrupoProdutoTef ASC))")
            sql.AppendLine("")
            ' The Produto column is nullable, so existing products stay valid with no group until
            ' the seed batch classifies them.
            sql.AppendLine("IF NOT EXISTS( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Produto' AND COLUMN_NAME = 'Cd_GrupoProdutoTef')")
            sql.AppendLine("ALTER TABLE Produto")
            sql.AppendLine("ADD Cd_GrupoProdutoTef integer NULL")
            sql.AppendLine("")
            ' The key is detected by the pair of tables rather than by a constraint name. Any
            ' existing key from Produto to GrupoProdutoTef counts as already present.
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.foreign_keys WHERE parent_object_id = OBJECT_ID(N'Produto') AND referenced_object_id = OBJECT_ID(N'GrupoProdutoTef'))")
            sql.AppendLine("ALTER TABLE Produto")
            ' The constraint is declared without a name, so SQL Server generates one. That is why
            ' the guard above cannot look it up by name.
            sql.AppendLine("ADD  FOREIGN KEY (Cd_GrupoProdutoTef) REFERENCES GrupoProdutoTef(Cd_GrupoProdutoTef)")
            sql.AppendLine("")
            Return sql.ToString

        End Function

        ''' <summary>
        ''' Seeds the 44 groups with codes 1 to 44, then assigns a group to existing products from
        ''' their names, codes and GrupoProduto. The final catch-all puts the remaining products of
        ''' No_Tipo 1 into group 44.
        ''' </summary>
        Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1432Parte6Sql() As String

            Dim sql As New StringBuilder

            ' Each insert is skipped when its code already exists. A row already present under
            ' that code keeps its current name, even if the name differs from the one given here.
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 1)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (1,'DIESEL COMUM')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 2)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (2,'DIESEL ADITIVADO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 3)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (3,'DIESEL S10')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 4)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (4,'DIESEL S10 ADITIVADO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 5)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (5,'GASOLINA COMUM')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 6)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (6,'GASOLINA ADITIVADA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 7)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (7,'ALCOOL')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 8)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (8,'ALCOOL ADITIVADO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 9)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (9,'GASOLINA PREMMIUM')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 10)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (10,'ARLA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 11)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (11,'QUEROSENE')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 12)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (12,'GNV')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 13)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (13,'OLEO DE MOTOR')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 14)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (14,'LUBRIFICANTE')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 15)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (15,'OLEO 2T')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 16)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (16,'OLEO DE DIFERENCIAL')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 17)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (17,'OLEO HIDRAULICO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 18)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (18,'OLEO DE FREIO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 19)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (19,'OLEO DE CAMBIO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 20)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (20,'FILTRO DE AR')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 21)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (21,'FILTRO DE AR CONDICIONADO AUTOMOVEL')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 22)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (22,'FILTRO DE OLEO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 23)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (23,'FILTRO DE COMBUSTIVEL')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 24)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (24,'FILTRO DE AGUA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 25)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (25,'FILTRO HIDRAULICO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 26)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (26,'FILTRO DE TRANSMISSAO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 27)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (27,'FLUIDO DE FREIO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 28)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (28,'FLUIDO DE RADIADOR')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 29)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (29,'ADITIVO RADIADOR')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 30)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (30,'ADITIVO COMBUSTIVEL')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 31)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (31,'ADITIVO PARABRISA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 32)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (32,'LAVAGEM EXPRESSA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 33)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (33,'LAVAGEM COMPLETA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 34)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (34,'EXTINTOR')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 35)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (35,'GRAXA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 36)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (36,'MANUTENCAO GERAL')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 37)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (37,'MAO DE OBRA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 38)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (38,'TROCA DE OLEO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 39)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (39,'PALHETA')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 40)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (40,'PECAS')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 41)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (41,'PULVERIZACAO ANTI-FERRUGEM')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 42)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (42,'POLIMENTO CRISTALIZADO')")
            sql.AppendLine("")
            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 43)")
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (43,'BALANCEAMENTO')")
            sql.AppendLine("")

            sql.AppendLine("IF NOT EXISTS(SELECT * FROM GrupoProdutoTef WHERE Cd_GrupoProdutoTef = 44)")
            ' Code 44 must be seeded before the final UPDATE below sets products to 44, because
            ' the foreign key from Produto requires the code to exist.
            sql.AppendLine("INSERT GrupoProdutoTef (Cd_GrupoProdutoTef,Nm_GrupoProdutoTef) VALUES (44,'OUTROS')")
            sql.AppendLine("")

            ' The product updates run in order and a later match overwrites an earlier one. For
            ' example, a pump product named 'DIESEL S10' is first set to 1 by 'DIESEL%' and then
            ' to 3 by '%S10%', so it ends at 3.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 1")
            sql.AppendLine("WHERE  Fl_VendBomba <> 0")
            sql.AppendLine("       And Nm_Produto Like 'DIESEL%'")
            sql.AppendLine("")
            ' The pattern needs a space before S500, so it matches names where S500 is a separate
            ' word after other text. Those products are set to 1, the same as the 'DIESEL%' rule.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 1")
            sql.AppendLine("WHERE  Fl_VendBomba <> 0")
            sql.AppendLine("       And Nm_Produto Like '% S500%'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 3")
            sql.AppendLine("WHERE  Fl_VendBomba <> 0")
            sql.AppendLine("       And Nm_Produto Like '%S10%'")
            sql.AppendLine("")
            ' Three fixed product codes are mapped directly, unlike the name-based rules:
            ' Cd_Produto 3 goes to group 5, 4 to 6, and 5 to 7. Each applies only when
            ' Fl_VendBomba is nonzero.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 5")
            sql.AppendLine("WHERE  Fl_VendBomba <> 0")
            sql.AppendLine("       And Cd_Produto = 3")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 6")
            sql.AppendLine("WHERE  Fl_VendBomba <> 0")
            sql.AppendLine("       And Cd_Produto = 4")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 7")
            sql.AppendLine("WHERE  Fl_VendBomba <> 0")
            sql.AppendLine("       And Cd_Produto = 5")
            sql.AppendLine("")
            ' This rule has no Fl_VendBomba condition, so a matching product is set to 10 whether
            ' the flag is zero or not. The pattern needs a space after ARLA.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 10")
            sql.AppendLine("WHERE  Nm_Produto Like '%ARLA %'")
            sql.AppendLine("")
            ' From here on the rules require Fl_VendBomba = 0, the opposite of the rules above.
            ' The joined rules also require the product's GrupoProduto name to start with the
            ' given word.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Produto.Cd_GrupoProdutoTef = 14")
            sql.AppendLine("FROM   Produto")
            sql.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sql.AppendLine("WHERE  Produto.Fl_VendBomba = 0")
            sql.AppendLine("       And GrupoProduto.Nm_GrupoProduto LIKE 'LUBRIFICANTE%'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Produto.Cd_GrupoProdutoTef = 20")
            sql.AppendLine("FROM   Produto")
            sql.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sql.AppendLine("WHERE  Produto.Fl_VendBomba = 0")
            sql.AppendLine("       And GrupoProduto.Nm_GrupoProduto LIKE 'FILTRO%'")
            ' '%AR %' also matches air-conditioning filters, so those are first set to 20 here.
            ' The next rule then moves them on, which is why it must stay after this one.
            sql.AppendLine("	   And Produto.Nm_Produto LIKE 'FILTRO %AR %'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Produto.Cd_GrupoProdutoTef = 21")
            sql.AppendLine("FROM   Produto")
            sql.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sql.AppendLine("WHERE  Produto.Fl_VendBomba = 0")
            sql.AppendLine("       And GrupoProduto.Nm_GrupoProduto LIKE 'FILTRO%'")
            ' For example, 'FILTRO DE AR CONDICIONADO' matches both this pattern and the previous
            ' one. It is set to 20 and then to 21, and ends as 21.
            sql.AppendLine("	   And Produto.Nm_Produto LIKE 'FILTRO %AR %CONDIC%'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Produto.Cd_GrupoProdutoTef = 22")
            sql.AppendLine("FROM   Produto")
            sql.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sql.AppendLine("WHERE  Produto.Fl_VendBomba = 0")
            sql.AppendLine("       And GrupoProduto.Nm_GrupoProduto LIKE 'FILTRO%'")
            sql.AppendLine("	   And Produto.Nm_Produto LIKE 'FILTRO %OLEO%'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Produto.Cd_GrupoProdutoTef = 23")
            sql.AppendLine("FROM   Produto")
            sql.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sql.AppendLine("WHERE  Produto.Fl_VendBomba = 0")
            sql.AppendLine("       And GrupoProduto.Nm_GrupoProduto LIKE 'FILTRO%'")
            sql.AppendLine("	   And Produto.Nm_Produto LIKE 'FILTRO %COMBUST%'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Produto.Cd_GrupoProdutoTef = 24")
            sql.AppendLine("FROM   Produto")
            sql.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sql.AppendLine("WHERE  Produto.Fl_VendBomba = 0")
            sql.AppendLine("       And GrupoProduto.Nm_GrupoProduto LIKE 'FILTRO%'")
            sql.AppendLine("	   And Produto.Nm_Produto LIKE 'FILTRO %AGUA%'")
            sql.AppendLine("")
            ' The brake and radiator fluid rules test only the product name and flag, without a
            ' join to GrupoProduto.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 27")
            sql.AppendLine("WHERE  Fl_VendBomba = 0")
            sql.AppendLine("       And Nm_Produto LIKE 'FLUIDO%FREIO%'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 28")
            sql.AppendLine("WHERE  Fl_VendBomba = 0")
            sql.AppendLine("       And Nm_Produto LIKE 'FLUIDO%RADIADOR%'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 32")
            sql.AppendLine("WHERE  Fl_VendBomba = 0")
            ' Names beginning with 'DUCHA ' are set to group 32.
            sql.AppendLine("       And Nm_Produto LIKE 'DUCHA %'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 34")
            sql.AppendLine("WHERE  Fl_VendBomba = 0")
            sql.AppendLine("       And Nm_Produto LIKE 'EXTINTOR %'")
            sql.AppendLine("")
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 35")
            sql.AppendLine("WHERE  Fl_VendBomba = 0")
            sql.AppendLine("       And Nm_Produto LIKE 'GRAXA %'")
            sql.AppendLine("	   ")
            ' 'PALHETA%' has no trailing space, so any name that merely starts with those letters
            ' is set to 39.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 39")
            sql.AppendLine("WHERE  Fl_VendBomba = 0")
            sql.AppendLine("       And Nm_Produto LIKE 'PALHETA%'")
            sql.AppendLine("")
            ' This must stay last, since it only fills rows still NULL after every rule above. A
            ' product with No_Tipo 1 that matched nothing gets 44; products of other types that
            ' matched nothing stay NULL.
            sql.AppendLine("UPDATE Produto")
            sql.AppendLine("SET    Cd_GrupoProdutoTef = 44")
            sql.AppendLine("WHERE  Cd_GrupoProdutoTef IS NULL")
            sql.AppendLine("       And No_Tipo = 1")
            sql.AppendLine("")

            Return sql.ToString


        End Function


    End Class
