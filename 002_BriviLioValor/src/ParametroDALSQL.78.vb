' Builds, as plain strings, the T-SQL batches that move a SQL Server database through schema
' versions 1659 to 1662, one shared function per version part. Each function fills a StringBuilder
' line by line and returns the text; nothing here opens a connection or runs SQL, so the caller
' decides when and in what order each batch executes. Most steps guard themselves with IF EXISTS
' or IF NOT EXISTS so they can be rerun, but a T-SQL IF covers only the one statement after it.
' Some parts depend on others, such as 1660 Parte2 reading columns that Parte1 adds, and 1662
' Parte3 recreating the table that Parte2 drops.
Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Returns a batch that adds one loyalty-program parameter row for the program administrator
    ''' found by name. The row has cash, cheque and TEF acceptance off, POS card acceptance on, and
    ''' accumulation rule 2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte3SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        ' The IF guards only the INSERT below it, so the row is added once per administrator. If
        ' no administrator has that name, the subquery yields NULL, the equality matches nothing,
        ' the guard passes and the insert runs with NULL in Cd_ProgramaFidelidadeAdministradora.
        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM ParametroProgramaFidelidadeAdministradora WHERE Cd_ProgramaFidelidadeAdministradora = (Select Cd_ProgramaFidelidadeAdministradora From   ProgramaFidelidadeAdministradora Where  Nm_ProgramaFidelidadeAdministradora = 'POSTOAKI'))")
        stlComando.AppendLine("INSERT INTO ParametroProgramaFidelidadeAdministradora")
        stlComando.AppendLine("           (Cd_PessoaUsuaria")
        stlComando.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        stlComando.AppendLine("           ,Ic_AceitoEmRecebimentoDinheiro")
        stlComando.AppendLine("           ,Ic_AceitoEmRecebimentoCartaoPOS")
        stlComando.AppendLine("           ,Ic_AceitoEmRecebimentoCartaoTEF")
        stlComando.AppendLine("           ,Ic_AceitoEmRecebimentoCheque")
        stlComando.AppendLine("           ,Ic_Sincronizado")
        stlComando.AppendLine("           ,No_BDFezAtualizacao")
        stlComando.AppendLine("           ,No_RegraAcumulo)")
        stlComando.AppendLine("     VALUES")
        ' Cd_PessoaUsuaria is fixed at 1, so the parameter row always belongs to that user
        ' company, however many companies the database holds.
        stlComando.AppendLine("           (1")
        ' This scalar subquery repeats the lookup from the guard. If two administrators share the
        ' name, SQL Server raises a "subquery returned more than 1 value" error and the insert
        ' does not happen.
        stlComando.AppendLine("           ,(Select Cd_ProgramaFidelidadeAdministradora From   ProgramaFidelidadeAdministradora Where  Nm_ProgramaFidelidadeAdministradora = 'POSTOAKI')")
        stlComando.AppendLine("           ,0")
        stlComando.AppendLine("           ,1")
        stlComando.AppendLine("           ,0")
        stlComando.AppendLine("           ,0")
        stlComando.AppendLine("           ,0")
        stlComando.AppendLine("           ,0")
        stlComando.AppendLine("           ,2)")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that sets both federal IBPT rates, imported and national, to zero on every
    ''' ImpostoIBPT row with the given NCM. Cd_NCM is compared as text, so a stored value with extra
    ''' punctuation or padding does not match. Running it again writes the same zeros, so reruns
    ''' change nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte4SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        stlComando.AppendLine("UPDATE ImpostoIBPT")
        stlComando.AppendLine("SET    Tx_AliquotaFederalSeProdutoImportado = 0,")
        stlComando.AppendLine("       Tx_AliquotaFederalSeProdutoNacional = 0")
        stlComando.AppendLine("WHERE  Cd_NCM = '27101921'")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that adds three nullable permission flags to Usuario for NFC-e item
    ''' deletion, cancellation and number voiding. Parte2 reads these columns, so this batch must
    ''' have run, and been committed as its own batch, first. In SQL Server, an UPDATE that names a
    ''' column added earlier in the same batch fails to compile.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte1SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        ' Each column has its own INFORMATION_SCHEMA check, so a database that already has one or
        ' two of the columns gets only the missing ones.
        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Usuario' AND COLUMN_NAME = 'Ic_ExcluirItemDeNfce')")
        stlComando.AppendLine("ALTER TABLE Usuario")
        ' This flag is declared varchar(1), while the other two are char(1). Both hold a single
        ' character, and the copy in Parte2 fits either type.
        stlComando.AppendLine("ADD Ic_ExcluirItemDeNfce varchar(1)  NULL")
        stlComando.AppendLine("")

        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Usuario' AND COLUMN_NAME = 'Ic_CancelarNfce')")
        stlComando.AppendLine("ALTER TABLE Usuario")
        stlComando.AppendLine("ADD Ic_CancelarNfce char(1)  NULL")
        stlComando.AppendLine("")

        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM  INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Usuario' AND COLUMN_NAME = 'Ic_InutilizarNfce')")
        stlComando.AppendLine("ALTER TABLE Usuario")
        stlComando.AppendLine("ADD Ic_InutilizarNfce char(1)  NULL")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that sets the new NFC-e flags and the FlMCupomFiscal_* flags from the
    ''' matching FlMNotaSaida_* permissions. There is no WHERE clause, so every user is rewritten,
    ''' and a rerun overwrites any change made to these columns since the first run.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte2SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        stlComando.AppendLine("UPDATE Usuario")
        ' All three new NFC-e flags come from the same source column, FlMNotaSaida_E. A user whose
        ' FlMNotaSaida_E holds 'N' ends with 'N' in Ic_ExcluirItemDeNfce, Ic_CancelarNfce,
        ' Ic_InutilizarNfce and FlMCupomFiscal_E.
        stlComando.AppendLine("SET    Ic_ExcluirItemDeNfce = FlMNotaSaida_E,")
        stlComando.AppendLine("       Ic_CancelarNfce = FlMNotaSaida_E,")
        stlComando.AppendLine("       Ic_InutilizarNfce = FlMNotaSaida_E,")
        ' Each FlMCupomFiscal flag copies the FlMNotaSaida flag with the same suffix (C, E, I, A),
        ' so fiscal-coupon permissions end up mirroring output-note permissions.
        stlComando.AppendLine("       FlMCupomFiscal_C = FlMNotaSaida_C,")
        stlComando.AppendLine("       FlMCupomFiscal_E = FlMNotaSaida_E,")
        stlComando.AppendLine("       FlMCupomFiscal_I = FlMNotaSaida_I,")
        stlComando.AppendLine("       FlMCupomFiscal_A = FlMNotaSaida_A")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that registers company parameter type 2 and seeds one parameter value per
    ''' user company. The type row is inserted first because the parameter rows that follow use code
    ''' 2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte3SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        ' The type is guarded by its code only. If code 2 already exists under another name, the
        ' insert is skipped and that name stays.
        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM  TipoParametroEmpresaUsuaria WHERE Cd_TipoParametroEmpresaUsuaria = 2)")
        stlComando.AppendLine("INSERT INTO TipoParametroEmpresaUsuaria")
        stlComando.AppendLine("           (Cd_TipoParametroEmpresaUsuaria")
        stlComando.AppendLine("           ,Nm_TipoParametroEmpresaUsuaria)")
        stlComando.AppendLine("     VALUES")
        stlComando.AppendLine("           (2")
        stlComando.AppendLine("           ,'DT_ULTIMOCARGAIMPOSTOIBPT')")
        stlComando.AppendLine("")

        ' This guard is global rather than per company. With companies 1 and 2 and no type-2 rows,
        ' both get a row. If company 1 already has one, the guard fails and company 2 gets none.
        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM  ParametroEmpresaUsuaria WHERE Cd_TipoParametroEmpresaUsuaria = 2)")
        ' INSERT ... SELECT over EmpresaUsuaria gives one row per company. If EmpresaUsuaria is
        ' empty, nothing is inserted and the guard stays open for a later run.
        stlComando.AppendLine("INSERT INTO ParametroEmpresaUsuaria (Cd_PessoaUsuaria,Cd_TipoParametroEmpresaUsuaria,Ds_ValorParametroEmpresaUsuaria")
        stlComando.AppendLine("                                     ,Dt_InicioVigencia,Dt_FinalVigencia)")
        stlComando.AppendLine("Select Cd_PessoaUsuaria,")
        stlComando.AppendLine("       2 As Cd_TipoParametroEmpresaUsuaria,")
        ' The value is stored as a fixed text literal in Ds_ValorParametroEmpresaUsuaria, not as a
        ' datetime. Any code that reads this parameter has to parse that day/month/year text
        ' itself.
        stlComando.AppendLine("	   '31/12/2020' As Ds_ValorParametroEmpresaUsuaria,")
        ' GetDate() stamps the server's current time as the start of validity. A NULL end date
        ' leaves the value open-ended.
        stlComando.AppendLine("	   GetDate() As  Dt_InicioVigencia,")
        stlComando.AppendLine("	   NULL As Dt_FinalVigencia")
        stlComando.AppendLine("From   EmpresaUsuaria")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that zeroes both federal IBPT rates for two NCM codes. It repeats the
    ''' single-code update from 1659 Parte4 and adds the second code. Setting a constant makes
    ''' reruns harmless.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1660Parte4SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        stlComando.AppendLine("UPDATE ImpostoIBPT")
        stlComando.AppendLine("SET    Tx_AliquotaFederalSeProdutoImportado = 0,")
        stlComando.AppendLine("       Tx_AliquotaFederalSeProdutoNacional = 0")
        stlComando.AppendLine("WHERE  Cd_NCM  IN('27102000','27101921')")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that seeds a boleto settlement parameter, moves products from one fiscal
    ''' classification to another, and makes the PDV message column non-nullable. The four
    ''' statements run in the order written, and the column change depends on the update just before
    ''' it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1661Parte1SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        ' The guard looks only at Cd_TipoRecebimentoBaixaBoleto. If any company already has type
        ' 3, no row is inserted for company 1, which is the only company this insert targets.
        stlComando.AppendLine("IF NOT EXISTS(Select * From  ParametroBoleto Where Cd_TipoRecebimentoBaixaBoleto = 3)")
        stlComando.AppendLine("INSERT INTO ParametroBoleto")
        stlComando.AppendLine("           (Cd_PessoaUsuaria")
        stlComando.AppendLine("           ,Cd_TipoRecebimentoBaixaBoleto)")
        stlComando.AppendLine("     VALUES")
        stlComando.AppendLine("           (1")
        stlComando.AppendLine("           ,3)")
        stlComando.AppendLine("")
        ' Products classified under '27102000' are moved to '27101921'. 1660 Parte4 has already
        ' zeroed the federal IBPT rates for both codes, so the tax figures for these products stay
        ' the same after the move.
        stlComando.AppendLine("UPDATE Produto")
        stlComando.AppendLine("SET    Ds_ClassificacaoFiscal = '27101921'")
        stlComando.AppendLine("WHERE  Ds_ClassificacaoFiscal = '27102000'")
        stlComando.AppendLine("")
        ' ALTER COLUMN ... NOT NULL fails if any row still holds NULL, so this update turns every
        ' NULL message into an empty string before the alter runs.
        stlComando.AppendLine("UPDATE EmpresaUsuaria")
        stlComando.AppendLine("SET    Ds_MensagemPDV = ''")
        stlComando.AppendLine("WHERE  Ds_MensagemPDV IS NULL")
        stlComando.AppendLine("")
        ' The alter also sets the length to 200. If any stored message is longer than that, SQL
        ' Server rejects the change and the column keeps its old definition.
        stlComando.AppendLine("ALTER TABLE EmpresaUsuaria")
        stlComando.AppendLine("ALTER COLUMN Ds_MensagemPDV Varchar(200) NOT NULL")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that replaces LanCcBancaria's own Cd_ExtratoOFX column with a separate link
    ''' table, ExtratoOFXLanCcBancaria. The steps must stay in this order: create the table and
    ''' indexes, add the foreign keys, copy the existing links, then drop the index, the constraint
    ''' and finally the old column. The copy reads the column that the last step removes.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte1SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        ' The table's existence is tested by looking for any of its columns in
        ' INFORMATION_SCHEMA.COLUMNS. If the table already exists, only the CREATE TABLE is
        ' skipped, and the rest of the batch still runs.
        stlComando.AppendLine("IF NOT EXISTS(SELECT 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'ExtratoOFXLanCcBancaria' )")
        stlComando.AppendLine("CREATE TABLE ExtratoOFXLanCcBancaria( ")
        stlComando.AppendLine("	 Cd_PessoaUsuaria     int  NOT NULL ,")
        stlComando.AppendLine("	 Cd_ExtratoOFX        bigint  NOT NULL ,")
        stlComando.AppendLine("	 No_LanCcBancaria     int  NOT NULL ,")
        stlComando.AppendLine("	 Cd_Usuario           int  NULL ,")
        stlComando.AppendLine("	 Dt_Atualizacao       datetime  NOT NULL ,")
        ' The composite key allows one row per company, statement and bank entry. The same entry
        ' can link to several statements, and a statement to several entries.
        stlComando.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_ExtratoOFX ASC,No_LanCcBancaria ASC))")
        stlComando.AppendLine("")
        ' Each index is checked by both name and owning table, so an index with the same name on
        ' another table does not block its creation here.
        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name='XIF1ExtratoOFXLanCcBancaria' AND object_id = OBJECT_ID('ExtratoOFXLanCcBancaria'))")
        stlComando.AppendLine("CREATE NONCLUSTERED INDEX XIF1ExtratoOFXLanCcBancaria ON ExtratoOFXLanCcBancaria( ")
        stlComando.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stlComando.AppendLine("	Cd_ExtratoOFX         ASC)")
        stlComando.AppendLine("")
        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name='XIF2ExtratoOFXLanCcBancaria' AND object_id = OBJECT_ID('ExtratoOFXLanCcBancaria'))")
        stlComando.AppendLine("CREATE NONCLUSTERED INDEX XIF2ExtratoOFXLanCcBancaria ON ExtratoOFXLanCcBancaria( ")
        stlComando.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stlComando.AppendLine("	No_LanCcBancaria      ASC)")
        stlComando.AppendLine("")
        stlComando.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name='XIF3ExtratoOFXLanCcBancaria' AND object_id = OBJECT_ID('ExtratoOFXLanCcBancaria'))")
        stlComando.AppendLine("CREATE NONCLUSTERED INDEX XIF3ExtratoOFXLanCcBancaria ON ExtratoOFXLanCcBancaria( ")
        stlComando.AppendLine("	Cd_PessoaUsuaria      ASC,")
        stlComando.AppendLine("	Cd_Usuario            ASC)")
        stlComando.AppendLine("")
        ' The three foreign keys carry no name and no existence check, so SQL Server generates a
        ' name for each one every time this statement runs.
        stlComando.AppendLine("ALTER TABLE ExtratoOFXLanCcBancaria")
        stlComando.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ExtratoOFX) REFERENCES ExtratoOFX(Cd_PessoaUsuaria,Cd_ExtratoOFX)")
        stlComando.AppendLine("")
        stlComando.AppendLine("ALTER TABLE ExtratoOFXLanCcBancaria")
        stlComando.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_LanCcBancaria) REFERENCES LanCcBancaria(Cd_PessoaUsuaria,No_LanCcBancaria)")
        stlComando.AppendLine("")
        stlComando.AppendLine("ALTER TABLE ExtratoOFXLanCcBancaria")
        stlComando.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Usuario) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        stlComando.AppendLine("")
        ' This INSERT has no column list, so the selected values fill the table's columns by
        ' position. The SELECT order must match the CREATE TABLE order above.
        stlComando.AppendLine("INSERT INTO ExtratoOFXLanCcBancaria")
        stlComando.AppendLine("SELECT ExtratoOFX.Cd_PessoaUsuaria,")
        stlComando.AppendLine("       ExtratoOFX.Cd_ExtratoOFX,")
        stlComando.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        ' Migrated links get no user and the current server time as their update date.
        stlComando.AppendLine("       NULL As Cd_Usuario,")
        stlComando.AppendLine("       GetDate() As Dt_Atualizacao")
        stlComando.AppendLine("FROM   ExtratoOFX")
        ' Because this is an inner join, only bank entries whose old Cd_ExtratoOFX matches a
        ' statement are copied. An entry with Cd_ExtratoOFX NULL, for example, gets no link row.
        stlComando.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ExtratoOFX.Cd_PessoaUsuaria")
        stlComando.AppendLine("	              And LanCcBancaria.Cd_ExtratoOFX = ExtratoOFX.Cd_ExtratoOFX")
        stlComando.AppendLine("")
        ' The index is removed before the column drop below, which fails while an index still
        ' refers to the column.
        stlComando.AppendLine("IF Exists(SELECT * FROM sys.indexes WHERE name='XIF4LanCcBancaria' AND object_id = OBJECT_ID('LanCcBancaria'))")
        stlComando.AppendLine("DROP INDEX  XIF4LanCcBancaria ON LanCcBancaria")
        stlComando.AppendLine("")
        ' The constraint's name is looked up at run time and dropped through EXEC, because ALTER
        ' TABLE ... DROP CONSTRAINT takes only a literal name and this one may be
        ' system-generated.
        stlComando.AppendLine("Declare @ConstraintName As Varchar(200)")
        stlComando.AppendLine("IF EXISTS(SELECT 1 FROM INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE where TABLE_NAME = 'LanCcBancaria' AND COLUMN_NAME = 'Cd_ExtratoOFX')")
        stlComando.AppendLine("BEGIN")
        ' SET from a subquery raises an error if more than one constraint uses Cd_ExtratoOFX. This
        ' path handles exactly one.
        stlComando.AppendLine("Set @ConstraintName = (SELECT  CONSTRAINT_NAME FROM INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE where TABLE_NAME = 'LanCcBancaria' AND COLUMN_NAME = 'Cd_ExtratoOFX')")
        stlComando.AppendLine("EXEC('ALTER TABLE LanCcBancaria DROP CONSTRAINT ' + @ConstraintName)")
        stlComando.AppendLine("END")
        stlComando.AppendLine("")
        ' The column is dropped last, after its index and constraint are gone and its values have
        ' been copied into the link table.
        stlComando.AppendLine("IF EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'LanCcBancaria' AND COLUMN_NAME ='Cd_ExtratoOFX')")
        stlComando.AppendLine("ALTER TABLE LanCcBancaria")
        stlComando.AppendLine("DROP COLUMN Cd_ExtratoOFX")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that drops LmcEmAndamento if it exists, with every row it holds. Parte3 then
    ''' creates the table again with the current definition, so running the two in order rebuilds it
    ''' empty.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte2SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        ' Only the DROP is guarded. With no table present, the batch does nothing.
        stlComando.AppendLine("IF Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'LmcEmAndamento')")
        stlComando.AppendLine("DROP TABLE LmcEmAndamento")

        Return stlComando.ToString

    End Function

    ''' <summary>
    ''' Returns a batch that creates LmcEmAndamento and adds foreign keys to Produto, EmpresaUsuaria
    ''' and Kardex. The foreign-key additions have no existence check, so this method relies on
    ''' Parte2 having just dropped the table and its constraints.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1662Parte3SQL() As String

        Dim stlComando As New System.Text.StringBuilder

        ' The guard covers only the CREATE TABLE. If the table still exists, its old definition is
        ' kept.
        stlComando.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'LmcEmAndamento')")
        stlComando.AppendLine("CREATE TABLE LmcEmAndamento(")
        stlComando.AppendLine("	Cd_PessoaUsuaria int NOT NULL,")
        stlComando.AppendLine("	Dt_Lmc datetime NOT NULL,")
        stlComando.AppendLine("	Cd_Produto int NOT NULL,")
        stlComando.AppendLine("	No_Pagina smallint NULL,")
        ' The opening-stock name and quantity columns, the invoice number and date columns, the
        ' unloading-tank columns and the received-volume columns come in groups of six, numbered 1
        ' to 6.
        stlComando.AppendLine("	Nm_EstAbeTanq1 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstAbeTanq2 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstAbeTanq3 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstAbeTanq4 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstAbeTanq5 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstAbeTanq6 varchar(10) NULL,")
        stlComando.AppendLine("	Qt_EstAbeTanq1 float NULL,")
        stlComando.AppendLine("	Qt_EstAbeTanq2 float NULL,")
        stlComando.AppendLine("	Qt_EstAbeTanq3 float NULL,")
        stlComando.AppendLine("	Qt_EstAbeTanq4 float NULL,")
        stlComando.AppendLine("	Qt_EstAbeTanq5 float NULL,")
        stlComando.AppendLine("	Qt_EstAbeTanq6 float NULL,")
        stlComando.AppendLine("	Qt_TotEstAbertura float NULL,")
        stlComando.AppendLine("	No_NF1 int NULL,")
        stlComando.AppendLine("	No_NF2 int NULL,")
        stlComando.AppendLine("	No_NF3 int NULL,")
        stlComando.AppendLine("	No_NF4 int NULL,")
        stlComando.AppendLine("	No_NF5 int NULL,")
        stlComando.AppendLine("	No_NF6 int NULL,")
        stlComando.AppendLine("	Dt_NF1 datetime NULL,")
        stlComando.AppendLine("	Dt_NF2 datetime NULL,")
        stlComando.AppendLine("	Dt_NF3 datetime NULL,")
        stlComando.AppendLine("	Dt_NF4 datetime NULL,")
        stlComando.AppendLine("	Dt_NF5 datetime NULL,")
        stlComando.AppendLine("	Dt_NF6 datetime NULL,")
        stlComando.AppendLine("	No_TanqDes1 tinyint NULL,")
        stlComando.AppendLine("	No_TanqDes2 tinyint NULL,")
        stlComando.AppendLine("	No_TanqDes3 tinyint NULL,")
        stlComando.AppendLine("	No_TanqDes4 tinyint NULL,")
        stlComando.AppendLine("	No_TanqDes5 tinyint NULL,")
        stlComando.AppendLine("	No_TanqDes6 tinyint NULL,")
        stlComando.AppendLine("	Qt_VolumeRec1 float NULL,")
        stlComando.AppendLine("	Qt_VolumeRec2 float NULL,")
        stlComando.AppendLine("	Qt_VolumeRec3 float NULL,")
        stlComando.AppendLine("	Qt_VolumeRec4 float NULL,")
        stlComando.AppendLine("	Qt_VolumeRec5 float NULL,")
        stlComando.AppendLine("	Qt_VolumeRec6 float NULL,")
        stlComando.AppendLine("	Qt_TotVolumeRec float NULL,")
        stlComando.AppendLine("	Qt_VolumeDisp float NULL,")
        ' Tank, nozzle, closing and opening reading, calibration and sales columns come in groups
        ' of twenty, numbered 1 to 20.
        stlComando.AppendLine("	No_Tanque1 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque2 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque3 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque4 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque5 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque6 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque7 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque8 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque9 varchar(10) NULL,")
        stlComando.AppendLine("	No_Tanque10 varchar(10) NULL,")
        ' From No_Tanque11 on, each column's varchar length equals its number, from 11 up to 20.
        stlComando.AppendLine("	No_Tanque11 varchar(11) NULL,")
        stlComando.AppendLine("	No_Tanque12 varchar(12) NULL,")
        stlComando.AppendLine("	No_Tanque13 varchar(13) NULL,")
        stlComando.AppendLine("	No_Tanque14 varchar(14) NULL,")
        stlComando.AppendLine("	No_Tanque15 varchar(15) NULL,")
        stlComando.AppendLine("	No_Tanque16 varchar(16) NULL,")
        stlComando.AppendLine("	No_Tanque17 varchar(17) NULL,")
        stlComando.AppendLine("	No_Tanque18 varchar(18) NULL,")
        stlComando.AppendLine("	No_Tanque19 varchar(19) NULL,")
        stlComando.AppendLine("	No_Tanque20 varchar(20) NULL,")
        stlComando.AppendLine("	No_Bico1 tinyint NULL,")
        stlComando.AppendLine("	No_Bico2 tinyint NULL,")
        stlComando.AppendLine("	No_Bico3 tinyint NULL,")
        stlComando.AppendLine("	No_Bico4 tinyint NULL,")
        stlComando.AppendLine("	No_Bico5 tinyint NULL,")
        stlComando.AppendLine("	No_Bico6 tinyint NULL,")
        stlComando.AppendLine("	No_Bico7 tinyint NULL,")
        stlComando.AppendLine("	No_Bico8 tinyint NULL,")
        stlComando.AppendLine("	No_Bico9 tinyint NULL,")
        stlComando.AppendLine("	No_Bico10 tinyint NULL,")
        stlComando.AppendLine("	No_Bico11 tinyint NULL,")
        stlComando.AppendLine("	No_Bico12 tinyint NULL,")
        stlComando.AppendLine("	No_Bico13 tinyint NULL,")
        stlComando.AppendLine("	No_Bico14 tinyint NULL,")
        stlComando.AppendLine("	No_Bico15 tinyint NULL,")
        stlComando.AppendLine("	No_Bico16 tinyint NULL,")
        stlComando.AppendLine("	No_Bico17 tinyint NULL,")
        stlComando.AppendLine("	No_Bico18 tinyint NULL,")
        stlComando.AppendLine("	No_Bico19 tinyint NULL,")
        stlComando.AppendLine("	No_Bico20 tinyint NULL,")
        stlComando.AppendLine("	No_EncFec1 float NULL,")
        stlComando.AppendLine("	No_EncFec2 float NULL,")
        stlComando.AppendLine("	No_EncFec3 float NULL,")
        stlComando.AppendLine("	No_EncFec4 float NULL,")
        stlComando.AppendLine("	No_EncFec5 float NULL,")
        stlComando.AppendLine("	No_EncFec6 float NULL,")
        stlComando.AppendLine("	No_EncFec7 float NULL,")
        stlComando.AppendLine("	No_EncFec8 float NULL,")
        stlComando.AppendLine("	No_EncFec9 float NULL,")
        stlComando.AppendLine("	No_EncFec10 float NULL,")
        stlComando.AppendLine("	No_EncFec11 float NULL,")
        stlComando.AppendLine("	No_EncFec12 float NULL,")
        stlComando.AppendLine("	No_EncFec13 float NULL,")
        stlComando.AppendLine("	No_EncFec14 float NULL,")
        stlComando.AppendLine("	No_EncFec15 float NULL,")
        stlComando.AppendLine("	No_EncFec16 float NULL,")
        stlComando.AppendLine("	No_EncFec17 float NULL,")
        stlComando.AppendLine("	No_EncFec18 float NULL,")
        stlComando.AppendLine("	No_EncFec19 float NULL,")
        stlComando.AppendLine("	No_EncFec20 float NULL,")
        stlComando.AppendLine("	No_EncAbe1 float NULL,")
        stlComando.AppendLine("	No_EncAbe2 float NULL,")
        stlComando.AppendLine("	No_EncAbe3 float NULL,")
        stlComando.AppendLine("	No_EncAbe4 float NULL,")
        stlComando.AppendLine("	No_EncAbe5 float NULL,")
        stlComando.AppendLine("	No_EncAbe6 float NULL,")
        stlComando.AppendLine("	No_EncAbe7 float NULL,")
        stlComando.AppendLine("	No_EncAbe8 float NULL,")
        stlComando.AppendLine("	No_EncAbe9 float NULL,")
        stlComando.AppendLine("	No_EncAbe10 float NULL,")
        stlComando.AppendLine("	No_EncAbe11 float NULL,")
        stlComando.AppendLine("	No_EncAbe12 float NULL,")
        stlComando.AppendLine("	No_EncAbe13 float NULL,")
        stlComando.AppendLine("	No_EncAbe14 float NULL,")
        stlComando.AppendLine("	No_EncAbe15 float NULL,")
        stlComando.AppendLine("	No_EncAbe16 float NULL,")
        stlComando.AppendLine("	No_EncAbe17 float NULL,")
        stlComando.AppendLine("	No_EncAbe18 float NULL,")
        stlComando.AppendLine("	No_EncAbe19 float NULL,")
        stlComando.AppendLine("	No_EncAbe20 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes1 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes2 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes3 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes4 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes5 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes6 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes7 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes8 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes9 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes10 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes11 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes12 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes13 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes14 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes15 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes16 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes17 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes18 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes19 float NULL,")
        stlComando.AppendLine("	Qt_Afericoes20 float NULL,")
        stlComando.AppendLine("	Qt_Venda1 float NULL,")
        stlComando.AppendLine("	Qt_Venda2 float NULL,")
        stlComando.AppendLine("	Qt_Venda3 float NULL,")
        stlComando.AppendLine("	Qt_Venda4 float NULL,")
        stlComando.AppendLine("	Qt_Venda5 float NULL,")
        stlComando.AppendLine("	Qt_Venda6 float NULL,")
        stlComando.AppendLine("	Qt_Venda7 float NULL,")
        stlComando.AppendLine("	Qt_Venda8 float NULL,")
        stlComando.AppendLine("	Qt_Venda9 float NULL,")
        stlComando.AppendLine("	Qt_Venda10 float NULL,")
        stlComando.AppendLine("	Qt_Venda11 float NULL,")
        stlComando.AppendLine("	Qt_Venda12 float NULL,")
        stlComando.AppendLine("	Qt_Venda13 float NULL,")
        stlComando.AppendLine("	Qt_Venda14 float NULL,")
        stlComando.AppendLine("	Qt_Venda15 float NULL,")
        stlComando.AppendLine("	Qt_Venda16 float NULL,")
        stlComando.AppendLine("	Qt_Venda17 float NULL,")
        stlComando.AppendLine("	Qt_Venda18 float NULL,")
        stlComando.AppendLine("	Qt_Venda19 float NULL,")
        stlComando.AppendLine("	Qt_Venda20 float NULL,")
        stlComando.AppendLine("	Qt_VendaDia float NULL,")
        stlComando.AppendLine("	Qt_EstoqueEscritural float NULL,")
        stlComando.AppendLine("	Qt_EstoqueFechamento float NULL,")
        stlComando.AppendLine("	Qt_PerdasSobras float NULL,")
        stlComando.AppendLine("	Vl_VendasDia money NULL,")
        stlComando.AppendLine("	Vl_VendasAcuMes money NULL,")
        stlComando.AppendLine("	Nm_EstFecTanq1 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstFecTanq2 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstFecTanq3 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstFecTanq4 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstFecTanq5 varchar(10) NULL,")
        stlComando.AppendLine("	Nm_EstFecTanq6 varchar(10) NULL,")
        stlComando.AppendLine("	Qt_EstFecTanq1 float NULL,")
        stlComando.AppendLine("	Qt_EstFecTanq2 float NULL,")
        stlComando.AppendLine("	Qt_EstFecTanq3 float NULL,")
        stlComando.AppendLine("	Qt_EstFecTanq4 float NULL,")
        stlComando.AppendLine("	Qt_EstFecTanq5 float NULL,")
        stlComando.AppendLine("	Qt_EstFecTanq6 float NULL,")
        stlComando.AppendLine("	Qt_TotEstFechamento float NULL,")
        stlComando.AppendLine("	Ds_Observacao1 varchar(50) NULL,")
        stlComando.AppendLine("	Ds_Observacao2 varchar(50) NULL,")
        stlComando.AppendLine("	Ds_Observacao3 varchar(50) NULL,")
        stlComando.AppendLine("	Ds_Observacao4 varchar(50) NULL,")
        stlComando.AppendLine("	Ds_Observacao5 varchar(50) NULL,")
        stlComando.AppendLine("	Ds_Precos varchar(40) NULL,")
        stlComando.AppendLine("	Ic_AjustarDiferencaLMC bit NULL, ")
        stlComando.AppendLine("	Ic_NaoConcluir bit NULL,")
        stlComando.AppendLine("	Nm_Produto varchar(120) NULL,")
        stlComando.AppendLine("    Cd_SisTubulacao  int NULL,")
        stlComando.AppendLine("    Ds_Tanques varchar(120) NULL,")
        stlComando.AppendLine("    Qt_Diferenca float NULL,")
        stlComando.AppendLine("    Qt_Estoque float NULL,")
        stlComando.AppendLine("    Qt_DiferencaConstatada float NULL,")
        stlComando.AppendLine("    Qt_DifrencaPermitida float NULL,")
        stlComando.AppendLine("    Qt_DiferencaAConsiderar float NULL,")
        stlComando.AppendLine("    Qt_EstoqueSisTubulacaoAntesAlteracao float NULL,")
        stlComando.AppendLine("    Ic_DiferencaMenorQuePermitido bit NULL,")
        stlComando.AppendLine("    Ic_IgnorarEstoqueAcimaCapacidadeTanque bit NULL,")
        stlComando.AppendLine("    Ic_PerguntarDiferencaAcimaPermitido bit NULL,")
        ' These two columns have no NULL or NOT NULL clause, so their nullability follows the
        ' connection's ANSI null-default setting when the table is created.
        stlComando.AppendLine("    Ds_JustifivativaQueJaExistia varchar(500),")
        stlComando.AppendLine("    Ds_Justificativa varchar(500),")
        stlComando.AppendLine("    Cd_Kardex Int NULL,")
        stlComando.AppendLine("	Ic_Sincronizado bit NULL,")
        stlComando.AppendLine("	No_Atualizacao bigint NULL,")
        stlComando.AppendLine("	No_BDFezAtualizacao int NULL,")
        ' The key allows one in-progress row per company, product and Dt_Lmc value.
        stlComando.AppendLine("PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Produto ASC,Dt_Lmc ASC))")
        stlComando.AppendLine("")
        ' WITH CHECK validates existing rows when each key is added. The table was just created
        ' and has no rows yet, so this check passes.
        stlComando.AppendLine("ALTER TABLE LmcEmAndamento  WITH CHECK ADD FOREIGN KEY(Cd_PessoaUsuaria, Cd_Produto)")
        stlComando.AppendLine("REFERENCES Produto (Cd_PessoaUsuaria, Cd_Produto)")
        stlComando.AppendLine("")
        stlComando.AppendLine("ALTER TABLE LmcEmAndamento  WITH CHECK ADD FOREIGN KEY(Cd_PessoaUsuaria)")
        stlComando.AppendLine("REFERENCES  EmpresaUsuaria (Cd_PessoaUsuaria)")
        stlComando.AppendLine("")
        ' Cd_Kardex is nullable. SQL Server does not enforce this composite key for a row where
        ' Cd_Kardex is NULL, so such rows need no matching Kardex entry.
        stlComando.AppendLine("ALTER TABLE LmcEmAndamento  With CHECK ADD FOREIGN KEY(Cd_PessoaUsuaria, Cd_Kardex)")
        stlComando.AppendLine("REFERENCES dbo.Kardex(Cd_PessoaUsuaria, Cd_Kardex)")
        stlComando.AppendLine("")

        Return stlComando.ToString

    End Function

End Class
