' Builds the SQL Server batches that move a database schema and its seed data to later versions.
' Each method only assembles text in a StringBuilder and returns it; the caller runs it. Most
' statements sit behind IF NOT EXISTS checks against INFORMATION_SCHEMA, sys.sysindexes,
' sys.foreign_keys or the target rows, so most steps add nothing when rerun. A version is split
' into numbered parts because SQL Server resolves column names when a batch compiles. A batch that
' reads or writes a new column must therefore run after the batch that adds it. Per-company data
' is seeded by walking EmpresaUsuaria with a cursor.
Imports System.Text

Partial Friend Class ParametroDALSQL

   ''' <summary>
   ''' Returns a batch that, for each company, adds filter 47 and report 296 by cloning rows that
   ''' already exist for filter 46 and reports 295 and 242.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte1SQL() As String
      Dim comandoSQL As New StringBuilder

      comandoSQL.AppendLine("DECLARE @Cd_PessoaUsuaria int")
      comandoSQL.AppendLine("-- Cursor para percorrer os registros")
      ' With the default global cursor scope, the name cursor1 stays taken on the connection until
      ' DEALLOCATE runs. That is why the batch ends by freeing it: the version 1618 batch declares
      ' cursor1 again.
      comandoSQL.AppendLine("DECLARE cursor1 CURSOR FOR")
      comandoSQL.AppendLine("SELECT Cd_PessoaUsuaria FROM EmpresaUsuaria ")
      comandoSQL.AppendLine("--Abrindo Cursor")
      comandoSQL.AppendLine("OPEN cursor1")
      comandoSQL.AppendLine("-- Lendo a próxima linha")
      comandoSQL.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
      comandoSQL.AppendLine("-- Percorrendo linhas do cursor (enquanto houverem)")
      ' A status of 0 means the fetch returned a row. If EmpresaUsuaria is empty, the body never
      ' runs and nothing is inserted, not even the company-independent filter 47.
      comandoSQL.AppendLine("WHILE @@FETCH_STATUS = 0")
      comandoSQL.AppendLine("BEGIN")
      comandoSQL.AppendLine("--- Executando as rotinas desejadas manipulando o registro")
      ' Filter 47 does not depend on the company, so only the first loop pass can insert it. The
      ' select returns only constants, but its FROM gates the row count. With no filter 46 row, no
      ' filter 47 is created, and report 296 would then point at a missing filter.
      comandoSQL.AppendLine("If Not Exists( SELECT * FROM   FiltroRelatorio WHERE Cd_FiltroRelatorio = 47)")
      comandoSQL.AppendLine("INSERT INTO FiltroRelatorio")
      comandoSQL.AppendLine("SELECT 47 As Cd_FiltroRelatorio")
      comandoSQL.AppendLine("      ,'DataInicialFinalESituacaoConta' As Nm_FiltroRelatorio")
      comandoSQL.AppendLine("      ,'Data inicial, data final e situacao da conta' As Ds_FiltroRelatorio")
      comandoSQL.AppendLine("      ,0 As Ic_Sincronizado")
      comandoSQL.AppendLine("      ,0 As No_Atualizacao")
      comandoSQL.AppendLine("      ,0 As No_BDFezAtualizacao")
      comandoSQL.AppendLine("FROM  FiltroRelatorio")
      comandoSQL.AppendLine("WHERE Cd_FiltroRelatorio = 46")
      comandoSQL.AppendLine("")
      ' Clones the company's report 295 with a new code, filter 47 and file name, keeping its
      ' other columns. No column list is given, so the select list must match Relatorio's column
      ' order and count. A company without report 295 gets no report 296.
      comandoSQL.AppendLine("If Not Exists(SELECT * FROM   Relatorio WHERE  Cd_Relatorio = 296 And Cd_PessoaUsuaria = @Cd_PessoaUsuaria)")
      comandoSQL.AppendLine("INSERT INTO Relatorio")
      comandoSQL.AppendLine("SELECT @Cd_PessoaUsuaria As Cd_PessoaUsuaria")
      comandoSQL.AppendLine("      ,296 As Cd_Relatorio")
      comandoSQL.AppendLine("      ,47 As Cd_FiltroRelatorio")
      comandoSQL.AppendLine("      ,'RelContaAPagar10.rpt' As Nm_ArquivoRelatorio")
      comandoSQL.AppendLine("      ,Ds_Agrupamento")
      comandoSQL.AppendLine("      ,Ds_Aplicacao")
      comandoSQL.AppendLine("      ,Ic_Ativo")
      comandoSQL.AppendLine("      ,Ic_Sincronizado")
      comandoSQL.AppendLine("      ,No_Atualizacao")
      comandoSQL.AppendLine("      ,No_BDFezAtualizacao")
      comandoSQL.AppendLine("      ,No_ExecutarAntesChamadaRelatorio")
      comandoSQL.AppendLine("      ,Ic_AlertarSobreFechamentoDiarioAtrasado")
      comandoSQL.AppendLine("      ,Ic_ExigirSincronizacao")
      comandoSQL.AppendLine("      ,Ds_CamposFiltrosDesabilitar")
      comandoSQL.AppendLine("      ,Ds_CamposFiltrosObrigatorio")
      comandoSQL.AppendLine("      ,Ds_CampoFiltroNaoAtribuirParametro")
      comandoSQL.AppendLine("FROM  Relatorio")
      comandoSQL.AppendLine("WHERE Cd_Relatorio = 295")
      comandoSQL.AppendLine("      And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      comandoSQL.AppendLine("")
      ' Takes the two system flags from the company's report 242 rows. One row is inserted for
      ' each matching 242 row, all with the same fixed location and description. A company with no
      ' 242 row gets nothing.
      comandoSQL.AppendLine("If Not Exists(SELECT * FROM   LocalRelatorioMostrado WHERE Cd_Relatorio = 296 And Cd_PessoaUsuaria = @Cd_PessoaUsuaria)")
      comandoSQL.AppendLine("INSERT INTO LocalRelatorioMostrado")
      comandoSQL.AppendLine("SELECT @Cd_PessoaUsuaria As Cd_PessoaUsuaria")
      comandoSQL.AppendLine("      ,296 As Cd_Relatorio")
      comandoSQL.AppendLine("      ,'Conta a pagar'As Ds_LocalRelatorio")
      comandoSQL.AppendLine("      ,'Relação das contas a pagar, por período de vencimento' As Ds_Relatorio")
      comandoSQL.AppendLine("      ,Ic_UtilizadoSistema01")
      comandoSQL.AppendLine("      ,Ic_UtilizadoSistema05")
      comandoSQL.AppendLine("FROM  LocalRelatorioMostrado")
      comandoSQL.AppendLine("WHERE Cd_Relatorio = 242")
      comandoSQL.AppendLine("      And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      comandoSQL.AppendLine(" ")
      comandoSQL.AppendLine("-- Lendo a próxima linha")
      ' This second fetch advances the cursor. Without it, @@FETCH_STATUS would stay 0 and the
      ' loop would repeat the same company forever.
      comandoSQL.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
      comandoSQL.AppendLine("END")
      comandoSQL.AppendLine("-- Fechando Cursor para leitura")
      ' Closing and deallocating release the cursor so the connection can declare cursor1 again
      ' later.
      comandoSQL.AppendLine("CLOSE cursor1")
      comandoSQL.AppendLine("-- Finalizado o cursor")
      comandoSQL.AppendLine("DEALLOCATE cursor1")
      comandoSQL.AppendLine(" ")

      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' The new column is nullable, so existing Parametro rows hold NULL in it until a value is
   ''' written.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1603Parte2SQL() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Parametro' And COLUMN_NAME = 'Ic_PermitirSomenteCaixaSequencial1')")
      comandoSQL.AppendLine("Alter Table Parametro")
      comandoSQL.AppendLine("Add Ic_PermitirSomenteCaixaSequencial1 Bit NULL")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Extends MDFe and NfeMDFe. The index and foreign key on Cd_CidadeDescarga are added after the
   ''' column, in the same batch.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1606Parte1SQL() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("If Not Exists(Select * From   INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'MDFe' And COLUMN_NAME = 'No_UnidadeDeMedidaDoPeso')")
      comandoSQL.AppendLine("Alter Table MDFe")
      comandoSQL.AppendLine("Add No_UnidadeDeMedidaDoPeso Int NULL")
      comandoSQL.AppendLine("")
      ' Adding the column as NULL lets the ALTER succeed on a populated table. Every existing row
      ' starts NULL, which the foreign key accepts.
      comandoSQL.AppendLine("If Not Exists(Select * From   INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'NfeMDFe' And COLUMN_NAME = 'Cd_CidadeDescarga')")
      comandoSQL.AppendLine("ALTER TABLE NfeMDFe")
      ' The foreign key added below requires every non-NULL Cd_CidadeDescarga to match a
      ' Cd_Cidade in Cidade.
      comandoSQL.AppendLine("ADD Cd_CidadeDescarga int NULL")
      comandoSQL.AppendLine("")
      ' The index guard looks up the name in sys.sysindexes without filtering by table. An index
      ' with this name on any table suppresses the creation.
      comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2NfeMDFe')")
      comandoSQL.AppendLine("CREATE INDEX XIF2NfeMDFe ON NfeMDFe ( ")
      comandoSQL.AppendLine("	Cd_CidadeDescarga     ASC)")
      comandoSQL.AppendLine("")
      ' The guard matches any foreign key from NfeMDFe to Cidade, whatever its column. An existing
      ' key of that pair stops this one from being added.
      comandoSQL.AppendLine("If Not Exists(SELECT * FROM sys.foreign_keys WHERE parent_object_id = OBJECT_ID('NfeMDFe') And referenced_object_id = OBJECT_ID('Cidade'))")
      comandoSQL.AppendLine("ALTER TABLE NfeMDFe")
      comandoSQL.AppendLine("	ADD  FOREIGN KEY (Cd_CidadeDescarga) REFERENCES Cidade(Cd_Cidade)")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'MDFe' And COLUMN_NAME = 'Ds_ProtocoloEncerramento')")
      comandoSQL.AppendLine("Alter Table MDFe")
      ' Holds up to 30 characters; existing rows start NULL.
      comandoSQL.AppendLine("Add Ds_ProtocoloEncerramento varchar(30) NULL")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Adds a nullable Image column to Pessoa, left NULL for existing rows.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1607Parte1() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Pessoa' And COLUMN_NAME = 'Im_Pessoa')")
      comandoSQL.AppendLine("ALTER TABLE Pessoa")
      comandoSQL.AppendLine("ADD Im_Pessoa Image NULL")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Adds Cd_PessoaTomador to CTe and a foreign key from it to Pessoa.Cd_Pessoa. Both statements
   ''' are guarded by the same check on whether that column exists.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1613Parte1() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CTe' AND COLUMN_NAME = 'Cd_PessoaTomador')")
      comandoSQL.AppendLine("ALTER TABLE CTe")
      comandoSQL.AppendLine("ADD Cd_PessoaTomador int NULL")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CTe' AND COLUMN_NAME = 'Cd_PessoaTomador')")
      comandoSQL.AppendLine("ALTER TABLE CTe")
      comandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaTomador) REFERENCES Pessoa(Cd_Pessoa)")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Creates the monthly ICMS ST summary table, then its primary key and a unique index on the
   ''' same three columns. Each step has its own guard, so a partly applied run can be completed.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte1() As String
      Dim comandoSQL As New StringBuilder
      ' Table existence is tested through INFORMATION_SCHEMA.COLUMNS: any column recorded under
      ' that table name counts as the table being present.
      comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ApuracaoICMSST')")
      comandoSQL.AppendLine("CREATE TABLE ApuracaoICMSST (")
      comandoSQL.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
      comandoSQL.AppendLine("	No_Ano               int  NOT NULL ,")
      comandoSQL.AppendLine("	No_Mes               int  NOT NULL ,")
      ' Every money column up to Vl_SaldoCreditoSTTransportar is NOT NULL, so an insert must
      ' supply each of them. Only Vl_DebitoRecolherST and Ic_Sincronizado may be left out.
      comandoSQL.AppendLine("	Vl_SaldoCredorSTMesAnterior money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_DevolucaoST       money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_RessarcimentoST   money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_OutrosCreditosST  money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_AjusteCreditoST   money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_RetidoST          money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_OutrosDebitosST   money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_AjusteDebitoST    money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_SaldoDevedorAnteriorST money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_DeducoesST        money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_ARecolherST       money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_SaldoCreditoSTTransportar money  NOT NULL ,")
      comandoSQL.AppendLine("	Vl_DebitoRecolherST  money  NULL ,")
      comandoSQL.AppendLine("	Ic_Sincronizado      bit  NULL )")
      comandoSQL.AppendLine("")
      ' The key check is limited to the dbo schema and looks for any primary key on the table.
      ' BEGIN/END wraps the single ALTER.
      comandoSQL.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
      comandoSQL.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ApuracaoICMSST'")
      comandoSQL.AppendLine("                     And TABLE_SCHEMA ='dbo')")
      comandoSQL.AppendLine("BEGIN")
      comandoSQL.AppendLine("   ALTER TABLE ApuracaoICMSST")
      ' The composite key allows one row per company per year and month. A second insert with the
      ' same three values is rejected.
      comandoSQL.AppendLine("   ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC, No_Ano ASC, No_Mes ASC)")
      comandoSQL.AppendLine("End")
      comandoSQL.AppendLine("")
      ' Guarded by index name, like the other index steps. The index covers the same three columns
      ' as the primary key.
      comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XPKApuracaoICMS')")
      comandoSQL.AppendLine("CREATE UNIQUE INDEX XPKApuracaoICMS ON ApuracaoICMSST(")
      comandoSQL.AppendLine("Cd_PessoaUsuaria      ASC,")
      comandoSQL.AppendLine("No_Ano                Asc,")
      comandoSQL.AppendLine("No_Mes                ASC)")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Builds the same statements as the version 1613 part 1 method. Once either batch has added
   ''' Cd_PessoaTomador, the add here is skipped.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte2() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CTe' AND COLUMN_NAME = 'Cd_PessoaTomador')")
      comandoSQL.AppendLine("ALTER TABLE CTe")
      comandoSQL.AppendLine("ADD Cd_PessoaTomador int NULL")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CTe' AND COLUMN_NAME = 'Cd_PessoaTomador')")
      comandoSQL.AppendLine("ALTER TABLE CTe")
      comandoSQL.AppendLine("ADD  FOREIGN KEY (Cd_PessoaTomador) REFERENCES Pessoa(Cd_Pessoa)")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Must run in a later batch than the one that adds Cd_PessoaTomador. The UPDATEs name that
   ''' column, and SQL Server rejects unknown columns of an existing table when the batch compiles.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1614Parte3() As String
      Dim comandoSQL As New StringBuilder
      ' Fills the new column from the person column selected by No_Tomador: 0 takes Remetente, 1
      ' Expedidor, 2 Recebedor, 3 Destinatario. For example, a row with No_Tomador = 2 and a NULL
      ' tomador gets its Cd_PessoaRecebedor.
      comandoSQL.AppendLine("UPDATE CTe")
      comandoSQL.AppendLine("SET Cd_PessoaTomador = Cd_PessoaRemetente")
      ' The IS NULL filter keeps values already set, so a rerun changes no filled row. Rows with
      ' No_Tomador outside 0 to 3 stay NULL, as do rows whose chosen source column is NULL.
      comandoSQL.AppendLine("WHERE Cd_PessoaTomador Is NULL")
      comandoSQL.AppendLine("And No_Tomador = 0")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("UPDATE CTe")
      comandoSQL.AppendLine("SET Cd_PessoaTomador = Cd_PessoaExpedidor")
      comandoSQL.AppendLine("WHERE Cd_PessoaTomador Is NULL")
      comandoSQL.AppendLine("And No_Tomador = 1")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("UPDATE CTe")
      comandoSQL.AppendLine("SET Cd_PessoaTomador = Cd_PessoaRecebedor")
      comandoSQL.AppendLine("WHERE Cd_PessoaTomador Is NULL")
      comandoSQL.AppendLine("And No_Tomador = 2")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("UPDATE CTe")
      comandoSQL.AppendLine("SET Cd_PessoaTomador = Cd_PessoaDestinatario")
      comandoSQL.AppendLine("WHERE Cd_PessoaTomador Is NULL")
      comandoSQL.AppendLine("And No_Tomador = 3")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Adds a nullable table-price column to Abastecimento, then a foreign key from
   ''' CTe.Cd_PessoaTomador to Pessoa.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte1() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Abastecimento' AND COLUMN_NAME = 'Vl_UnitTabela')")
      comandoSQL.AppendLine("ALTER TABLE Abastecimento")
      comandoSQL.AppendLine("ADD Vl_UnitTabela money NULL")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("ALTER TABLE CTe")
      comandoSQL.AppendLine("ADD FOREIGN KEY (Cd_PessoaTomador) REFERENCES Pessoa(Cd_Pessoa)")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Runs as its own batch after part 1, because it references Vl_UnitTabela and the column must
   ''' exist when this batch compiles.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte2() As String
      Dim comandoSQL As New StringBuilder
      ' Style 103 reads the literal as day/month/year. Converting both sides to Date drops the
      ' time, and the test is strictly greater, so rows ending on that day itself are left out.
      ' Rows with a NULL Dt_Termino never match.
      comandoSQL.AppendLine("WHILE EXISTS(SELECT * FROM Abastecimento WHERE Vl_UnitTabela Is NULL And Convert(Date,Dt_Termino) > Convert(Date,'01/06/2019',103))")
      comandoSQL.AppendLine("   BEGIN")
      comandoSQL.AppendLine("      UPDATE Abastecimento")
      comandoSQL.AppendLine("	  SET    Vl_UnitTabela = Vl_Preco")
      ' Each UPDATE touches at most 1000 rows, which keeps each statement's locks and log small.
      ' For example, 2500 matching rows with prices present are filled in passes of 1000, 1000 and
      ' 500, after which EXISTS is false and the loop ends.
      comandoSQL.AppendLine("	  WHERE  Cd_Abastecimento IN (SELECT TOP 1000")
      comandoSQL.AppendLine("	                                     B.Cd_Abastecimento  ")
      comandoSQL.AppendLine("	                              FROM   Abastecimento As B")
      comandoSQL.AppendLine("                                  WHERE  B.Vl_UnitTabela Is NULL")
      comandoSQL.AppendLine("                                         And Convert(Date,B.Dt_Termino) > Convert(Date,'01/06/2019',103))")
      comandoSQL.AppendLine("   END")
      comandoSQL.AppendLine("")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Builds the same batch as part 2. Once part 2 has filled every qualifying row that has a
   ''' price, this loop's condition is false at once and no update runs.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1617Parte3() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("WHILE EXISTS(SELECT * FROM Abastecimento WHERE Vl_UnitTabela Is NULL And Convert(Date,Dt_Termino) > Convert(Date,'01/06/2019',103))")
      comandoSQL.AppendLine("   BEGIN")
      comandoSQL.AppendLine("      UPDATE Abastecimento")
      comandoSQL.AppendLine("	  SET    Vl_UnitTabela = Vl_Preco")
      comandoSQL.AppendLine("	  WHERE  Cd_Abastecimento IN (SELECT TOP 1000")
      comandoSQL.AppendLine("	                                     B.Cd_Abastecimento  ")
      comandoSQL.AppendLine("	                              FROM   Abastecimento As B")
      comandoSQL.AppendLine("                                  WHERE  B.Vl_UnitTabela Is NULL")
      comandoSQL.AppendLine("                                         And Convert(Date,B.Dt_Termino) > Convert(Date,'01/06/2019',103))")
      comandoSQL.AppendLine("   END")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' For each company, registers report 297 and the places where reports 297, 237 and 250 are
   ''' shown. Every insert is guarded on the company and its key values.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte1() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("DECLARE @Cd_PessoaUsuaria int")
      comandoSQL.AppendLine("-- Cursor para percorrer os registros")
      comandoSQL.AppendLine("DECLARE cursor1 CURSOR FOR")
      comandoSQL.AppendLine("SELECT Cd_PessoaUsuaria FROM EmpresaUsuaria ")
      comandoSQL.AppendLine("--Abrindo Cursor")
      comandoSQL.AppendLine("OPEN cursor1")
      comandoSQL.AppendLine("-- Lendo a próxima linha")
      comandoSQL.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
      comandoSQL.AppendLine("-- Percorrendo linhas do cursor (enquanto houverem)")
      comandoSQL.AppendLine("WHILE @@FETCH_STATUS = 0")
      comandoSQL.AppendLine("BEGIN")
      ' Uses an explicit column list with VALUES, so this insert does not depend on Relatorio's
      ' column order. Report 297 is tied to filter 28 with fixed defaults.
      comandoSQL.AppendLine("         If Not Exists(Select * From Relatorio  Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 297)")
      comandoSQL.AppendLine("         INSERT INTO Relatorio")
      comandoSQL.AppendLine("                    (Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,Cd_Relatorio")
      comandoSQL.AppendLine("                    ,Cd_FiltroRelatorio")
      comandoSQL.AppendLine("                    ,Nm_ArquivoRelatorio")
      comandoSQL.AppendLine("                    ,Ds_Agrupamento")
      comandoSQL.AppendLine("                    ,Ds_Aplicacao")
      comandoSQL.AppendLine("                    ,Ic_Ativo")
      comandoSQL.AppendLine("                    ,Ic_Sincronizado")
      comandoSQL.AppendLine("                    ,No_Atualizacao")
      comandoSQL.AppendLine("                    ,No_BDFezAtualizacao")
      comandoSQL.AppendLine("                    ,No_ExecutarAntesChamadaRelatorio")
      comandoSQL.AppendLine("                    ,Ic_AlertarSobreFechamentoDiarioAtrasado")
      comandoSQL.AppendLine("                    ,Ic_ExigirSincronizacao")
      comandoSQL.AppendLine("                    ,Ds_CamposFiltrosDesabilitar")
      comandoSQL.AppendLine("                    ,Ds_CamposFiltrosObrigatorio")
      comandoSQL.AppendLine("                    ,Ds_CampoFiltroNaoAtribuirParametro)")
      comandoSQL.AppendLine("              VALUES")
      comandoSQL.AppendLine("                    (@Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,297")
      comandoSQL.AppendLine("                    ,28")
      comandoSQL.AppendLine("                    ,'RelControleVendas3.rpt'")
      comandoSQL.AppendLine("                    ,''")
      comandoSQL.AppendLine("                    ,''")
      comandoSQL.AppendLine("                    ,1")
      comandoSQL.AppendLine("                    ,0")
      comandoSQL.AppendLine("                    ,NULL")
      comandoSQL.AppendLine("                    ,NULL")
      comandoSQL.AppendLine("                    ,0")
      comandoSQL.AppendLine("                    ,0")
      comandoSQL.AppendLine("                    ,0")
      comandoSQL.AppendLine("                    ,'DtInicial,DtFinal'")
      comandoSQL.AppendLine("                    ,NULL")
      comandoSQL.AppendLine("                    ,'DtInicial,DtFinal')")
      comandoSQL.AppendLine("         ")
      ' The guard includes Ds_LocalRelatorio, so one report can be listed under several locations.
      ' Report 297 gets both 'Cliente' and 'Itens vendidos' rows.
      comandoSQL.AppendLine("		 If Not Exists(Select * From LocalRelatorioMostrado  Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 297 And Ds_LocalRelatorio = 'Cliente')")
      comandoSQL.AppendLine("         INSERT INTO LocalRelatorioMostrado")
      comandoSQL.AppendLine("                    (Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,Cd_Relatorio")
      comandoSQL.AppendLine("                    ,Ds_LocalRelatorio")
      comandoSQL.AppendLine("                    ,Ds_Relatorio")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema01")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema05)")
      comandoSQL.AppendLine("              VALUES")
      comandoSQL.AppendLine("                    (@Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,297")
      comandoSQL.AppendLine("                    ,'Cliente'")
      comandoSQL.AppendLine("                    ,'Relação de clientes a X dias sem comprar'")
      comandoSQL.AppendLine("                    ,1")
      comandoSQL.AppendLine("                    ,1)")
      comandoSQL.AppendLine("         ")
      comandoSQL.AppendLine("		 If Not Exists(Select * From LocalRelatorioMostrado  Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 297 And Ds_LocalRelatorio = 'Itens vendidos')")
      comandoSQL.AppendLine("         INSERT INTO LocalRelatorioMostrado")
      comandoSQL.AppendLine("                    (Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,Cd_Relatorio")
      comandoSQL.AppendLine("                    ,Ds_LocalRelatorio")
      comandoSQL.AppendLine("                    ,Ds_Relatorio")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema01")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema05)")
      comandoSQL.AppendLine("              VALUES")
      comandoSQL.AppendLine("                    (@Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,297")
      comandoSQL.AppendLine("                    ,'Itens vendidos'")
      comandoSQL.AppendLine("                    ,'Relação de clientes a X dias sem comprar'")
      comandoSQL.AppendLine("                    ,1")
      comandoSQL.AppendLine("                    ,1)")
      comandoSQL.AppendLine("         		   ")
      ' Adds a 'Cliente' location to reports 237 and 250. It does not check that the company
      ' actually has those reports in Relatorio.
      comandoSQL.AppendLine("         If Not Exists(Select * From LocalRelatorioMostrado  Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 237 And Ds_LocalRelatorio = 'Cliente')")
      comandoSQL.AppendLine("         INSERT INTO LocalRelatorioMostrado")
      comandoSQL.AppendLine("                    (Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,Cd_Relatorio")
      comandoSQL.AppendLine("                    ,Ds_LocalRelatorio")
      comandoSQL.AppendLine("                    ,Ds_Relatorio")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema01")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema05)")
      comandoSQL.AppendLine("              VALUES")
      comandoSQL.AppendLine("                    (@Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,237")
      comandoSQL.AppendLine("                    ,'Cliente'")
      comandoSQL.AppendLine("                    ,'Análise das Vendas, por período'")
      comandoSQL.AppendLine("                    ,1")
      comandoSQL.AppendLine("                    ,1)")
      comandoSQL.AppendLine("         ")
      comandoSQL.AppendLine("		 If Not Exists(Select * From LocalRelatorioMostrado  Where Cd_PessoaUsuaria = @Cd_PessoaUsuaria And Cd_Relatorio = 250 And Ds_LocalRelatorio = 'Cliente')")
      comandoSQL.AppendLine("         INSERT INTO LocalRelatorioMostrado")
      comandoSQL.AppendLine("                    (Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,Cd_Relatorio")
      comandoSQL.AppendLine("                    ,Ds_LocalRelatorio")
      comandoSQL.AppendLine("                    ,Ds_Relatorio")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema01")
      comandoSQL.AppendLine("                    ,Ic_UtilizadoSistema05)")
      comandoSQL.AppendLine("              VALUES")
      comandoSQL.AppendLine("                    (@Cd_PessoaUsuaria")
      comandoSQL.AppendLine("                    ,250")
      comandoSQL.AppendLine("                    ,'Cliente'")
      comandoSQL.AppendLine("                    ,'Análise das Vendas, por período'")
      comandoSQL.AppendLine("                    ,1")
      comandoSQL.AppendLine("                    ,1)")
      comandoSQL.AppendLine("                ")
      comandoSQL.AppendLine("-- Lendo a próxima linha")
      ' Advances to the next company. Without this fetch the loop would not end.
      comandoSQL.AppendLine("FETCH NEXT FROM cursor1 INTO @Cd_PessoaUsuaria")
      comandoSQL.AppendLine("END")
      comandoSQL.AppendLine("-- Fechando Cursor para leitura")
      comandoSQL.AppendLine("CLOSE cursor1")
      comandoSQL.AppendLine("-- Finalizado o cursor")
      ' Frees the cursor name so cursor1 can be declared again on this connection.
      comandoSQL.AppendLine("DEALLOCATE cursor1")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

   ''' <summary>
   ''' Adds a nonclustered index on ItemNotaSaida keyed by company and Cd_TipoNF, carrying No_Nota
   ''' as an included column. Queries that filter on those two columns and read No_Nota can then be
   ''' answered from the index alone. The guard checks only the index name.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1618Parte2() As String
      Dim comandoSQL As New StringBuilder
      comandoSQL.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'ItemNotaSaidaFaturamento')")
      comandoSQL.AppendLine("CREATE NONCLUSTERED INDEX ItemNotaSaidaFaturamento")
      comandoSQL.AppendLine("On ItemNotaSaida (Cd_PessoaUsuaria,Cd_TipoNF)")
      comandoSQL.AppendLine("INCLUDE(No_Nota)")
      comandoSQL.AppendLine("")
      Return comandoSQL.ToString
   End Function

End Class
