' Builds T-SQL scripts that upgrade a SQL Server schema in numbered parts. Each shared function
' appends statements to a StringBuilder and returns the text without running it. Most statements
' sit behind existence checks against INFORMATION_SCHEMA or sys.indexes, so a rerun skips tables,
' columns, keys and indexes already present. Within a part, tables come first, then their primary
' keys and indexes, then foreign keys. A foreign key to a table created in the same part therefore
' follows that table's primary key. Referenced tables from earlier upgrades, such as
' Abastecimento, NotaSaida, TransacaoTEF, Usuario and Despesa, must already exist when a part
' runs.
Imports System.Text
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient


Partial Friend Class ParametroDALSQL

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte10SQL"
    ''' <summary>
    ''' Creates three related tables. The discount table is keyed by (Cd_PessoaUsuaria,
    ''' Cd_DescontoFidelidadeAdministradora). Two link tables tie that discount to
    ''' fuelings/accumulations and to outgoing notes. Every key and index leads with
    ''' Cd_PessoaUsuaria, so data is always partitioned by that column first.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte10SQL() As String
        Dim str As New StringBuilder

        ' A T-SQL IF without BEGIN/END guards only the next statement, the CREATE TABLE. The check
        ' matches a table name in any schema, because INFORMATION_SCHEMA.COLUMNS is not filtered
        ' by schema here.
        str.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='DescontoFidelidadeAdministradora')")
        str.AppendLine("CREATE TABLE DescontoFidelidadeAdministradora")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	Cd_DescontoFidelidadeAdministradora integer  NOT NULL ,")
        str.AppendLine("	Cd_ProgramaFidelidadeAdministradora int  NOT NULL ,")
        str.AppendLine("	Dt_DescontoFidelidadeAdministradora datetime  NOT NULL ,")
        str.AppendLine("	No_Status            integer  NULL ,")
        str.AppendLine("	Ds_IdentificacaoVenda varchar(200)  NULL ,")
        str.AppendLine("	Ds_CPFCliente        varchar(11)  NOT NULL ,")
        str.AppendLine("	Vl_Compra            money  NULL ,")
        str.AppendLine("	Vl_Desconto          money  NOT NULL ,")
        str.AppendLine("	Ic_Sincronizado      bit  NULL ,")
        str.AppendLine("	No_BDFezAtualizacao  integer  NULL ,")
        str.AppendLine("	Ds_JSon              varchar(max)  NULL ")
        str.AppendLine(")")
        str.AppendLine("")
        ' The primary key is added separately, and only when dbo's table has none. A table that
        ' existed before this part, with or without a key, is therefore handled without error.
        str.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        str.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'DescontoFidelidadeAdministradora'")
        str.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        str.AppendLine("BEGIN")
        str.AppendLine("    ALTER TABLE DescontoFidelidadeAdministradora")
        str.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_DescontoFidelidadeAdministradora ASC)")
        str.AppendLine("End")
        str.AppendLine("")
        ' The index name is searched across all tables in sys.indexes. Any index with this name
        ' elsewhere would suppress creation here. The columns match the foreign key to
        ' ProgramaFidelidadeAdministradora added at the end of this part.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1DescontoFidelidadeAdministradora')")
        str.AppendLine("CREATE INDEX XIF1DescontoFidelidadeAdministradora ON DescontoFidelidadeAdministradora")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_ProgramaFidelidadeAdministradora  ASC")
        str.AppendLine(")")
        str.AppendLine("")
        ' Each row carries a per-unit discount for one fueling within one discount. The key
        ' (Cd_PessoaUsuaria, Cd_AcumuloFidelidadeAdministradora) lets an accumulation appear once
        ' per user. For example, user 1 with accumulation 10 allows one row, while discount 7 may
        ' appear on rows for accumulations 10, 11 and 12.
        str.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='DescontoFidelidadeAdministradoraAbastecimento')")
        str.AppendLine("CREATE TABLE DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	Cd_AcumuloFidelidadeAdministradora integer  NOT NULL ,")
        str.AppendLine("	Cd_Abastecimento     int  NOT NULL ,")
        str.AppendLine("	Cd_DescontoFidelidadeAdministradora integer  NOT NULL ,")
        str.AppendLine("	Vl_DescontoPorUnidade money  NOT NULL ")
        str.AppendLine(")")
        str.AppendLine("")
        str.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        str.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'DescontoFidelidadeAdministradoraAbastecimento'")
        str.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        str.AppendLine("BEGIN")
        str.AppendLine("    ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_AcumuloFidelidadeAdministradora ASC)")
        str.AppendLine("End")
        str.AppendLine("")
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1DescontoFidelidadeAdministradoraAbastecimento')")
        str.AppendLine("CREATE INDEX XIF1DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_Abastecimento      ASC")
        str.AppendLine(")")
        str.AppendLine("")
        ' This unique index covers exactly the primary key columns. Inserting a second row for the
        ' same user and accumulation fails on either constraint.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2DescontoFidelidadeAdministradoraAbastecimento')")
        str.AppendLine("CREATE UNIQUE INDEX XIF2DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_AcumuloFidelidadeAdministradora  ASC")
        str.AppendLine(")")
        str.AppendLine("")
        ' Supports lookups and the foreign key from this link table back to
        ' DescontoFidelidadeAdministradora.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF3DescontoFidelidadeAdministradoraAbastecimento')")
        str.AppendLine("CREATE INDEX XIF3DescontoFidelidadeAdministradoraAbastecimento ON DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_DescontoFidelidadeAdministradora  ASC")
        str.AppendLine(")")
        str.AppendLine("")
        ' The primary key (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota) ties each note to at most one
        ' discount, while a discount may have several notes. For example, user 1's note type 2
        ' number 100 can point only to discount 7, but discount 7 can also own note 101.
        str.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='DescontoFidelidadeAdministradoraNotaSaida')")
        str.AppendLine("CREATE TABLE DescontoFidelidadeAdministradoraNotaSaida")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	Cd_TipoNF            tinyint  NOT NULL ,")
        str.AppendLine("	No_Nota              int  NOT NULL ,")
        str.AppendLine("	Cd_DescontoFidelidadeAdministradora integer  NOT NULL ")
        str.AppendLine(")")
        str.AppendLine("")
        str.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        str.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'DescontoFidelidadeAdministradoraNotaSaida'")
        str.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        str.AppendLine("BEGIN")
        str.AppendLine("    ALTER TABLE DescontoFidelidadeAdministradoraNotaSaida")
        str.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_TipoNF ASC,No_Nota ASC)")
        str.AppendLine("End")
        str.AppendLine("")
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2DescontoFidelidadeAdministradoraNotaSaida')")
        str.AppendLine("CREATE INDEX XIF2DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_DescontoFidelidadeAdministradora  ASC")
        str.AppendLine(")")
        str.AppendLine("")
        ' Unique on the same three columns as the primary key. It enforces the
        ' one-discount-per-note rule a second time.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF3DescontoFidelidadeAdministradoraNotaSaida')")
        str.AppendLine("CREATE UNIQUE INDEX XIF3DescontoFidelidadeAdministradoraNotaSaida ON DescontoFidelidadeAdministradoraNotaSaida")
        str.AppendLine("( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_TipoNF             ASC,")
        str.AppendLine("	No_Nota               ASC")
        str.AppendLine(")")
        str.AppendLine("")
        ' Foreign keys come last, so both ends exist with primary keys in place. SQL Server
        ' requires a primary or unique key on the referenced columns. These ALTER statements carry
        ' no existence guard and run on every execution of the part.
        str.AppendLine("ALTER TABLE DescontoFidelidadeAdministradora")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora) REFERENCES ProgramaFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_ProgramaFidelidadeAdministradora)")
        str.AppendLine("")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Abastecimento) REFERENCES Abastecimento(Cd_PessoaUsuaria,Cd_Abastecimento)")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_AcumuloFidelidadeAdministradora) REFERENCES AcumuloFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_AcumuloFidelidadeAdministradora)")
        str.AppendLine("")
        ' Depends on the primary key of DescontoFidelidadeAdministradora added earlier in this
        ' same text. Moving this statement above that ALTER would make it fail.
        str.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraAbastecimento")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora) REFERENCES DescontoFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora)")
        str.AppendLine("")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraNotaSaida")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora) REFERENCES DescontoFidelidadeAdministradora(Cd_PessoaUsuaria,Cd_DescontoFidelidadeAdministradora)")
        str.AppendLine("")
        ' Links the note to NotaSaida by its full three-part key. The referenced table must
        ' already have a key on (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota).
        str.AppendLine("ALTER TABLE DescontoFidelidadeAdministradoraNotaSaida")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) REFERENCES NotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota)")
        str.AppendLine("")

        ' AppendLine separates statements with line breaks only. With no GO separators, the whole
        ' text is a single batch when sent to the server.
        Return str.ToString

    End Function
#End Region

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte11SQL"
    ''' <summary>
    ''' Raises the minimum allowed client versions and then adds a nullable column to
    ''' DepositoCCBancaria. The two steps are independent of each other.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte11SQL() As String
        Dim str As New StringBuilder

        ' No WHERE clause, so every row of Parametro gets all five minimums set to 1655 on each
        ' run.
        str.AppendLine("UpDate Parametro")
        str.AppendLine("Set    No_VersaoMinimaPermitidaRetGerencial = 1655")
        str.AppendLine("      ,No_VersaoMinimaPermitidaRetGerencial5 = 1655")
        str.AppendLine("	  ,No_VersaoMinimaPermitidaGAB = 1655")
        str.AppendLine("	  ,No_VersaoMinimaPermitidaPDV5 = 1655")
        str.AppendLine("	  ,No_VersaoMinimaPermitidaSincronizador = 1655")
        str.AppendLine("")
        ' Filters by both table and column name, so the ALTER runs only while Id_Lancamento is
        ' absent. Existing rows receive NULL.
        str.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='DepositoCCBancaria' And COLUMN_NAME ='Id_Lancamento')")
        str.AppendLine("ALTER TABLE DepositoCCBancaria")
        str.AppendLine("ADD Id_Lancamento varchar(10) NULL")
        str.AppendLine("")

        Return str.ToString

    End Function
#End Region

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte12SQL"
    ''' <summary>
    ''' Creates a log table keyed exactly like TransacaoTEF. This allows at most one log row per
    ''' transaction, and only for a transaction that exists once the foreign key is in place.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1655Parte12SQL() As String
        Dim str As New StringBuilder

        str.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='LogSmartTEF')")
        str.AppendLine("CREATE TABLE LogSmartTEF( ")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	No_TransacaoTEF      integer  NOT NULL ,")
        str.AppendLine("	Ds_Retorno           varchar(max)  NULL )")
        str.AppendLine("")
        str.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        str.AppendLine("              WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'LogSmartTEF'")
        str.AppendLine("                     And TABLE_SCHEMA ='dbo')")
        str.AppendLine("BEGIN")
        str.AppendLine("    ALTER TABLE LogSmartTEF")
        str.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,No_TransacaoTEF ASC)")
        str.AppendLine("End")
        str.AppendLine("")
        ' Same columns as the primary key, so uniqueness is enforced twice.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1LogSmartTEF')")
        str.AppendLine("CREATE UNIQUE INDEX XIF1LogSmartTEF ON LogSmartTEF( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	No_TransacaoTEF       ASC)")
        str.AppendLine("")
        ' This foreign key uses the full primary key columns. Deleting a TransacaoTEF row with a
        ' log entry would be rejected.
        str.AppendLine("ALTER TABLE LogSmartTEF")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_TransacaoTEF) REFERENCES TransacaoTEF(Cd_PessoaUsuaria,No_TransacaoTEF)")
        str.AppendLine("")

        Return str.ToString

    End Function
#End Region

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte1SQL"
    ''' <summary>
    ''' Creates a per-user closing-dates table and a history log of edits to those dates. Both are
    ''' linked to EmpresaUsuaria and Usuario.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte1SQL() As String
        Dim str As New StringBuilder

        str.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'FechamentoDiario')")
        ' The key is declared inline on Cd_PessoaUsuaria alone, so each user holds one row of
        ' fiscal, managerial and cash closing dates. All three dates are NOT NULL and must be
        ' supplied on insert.
        str.AppendLine("CREATE TABLE FechamentoDiario( ")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	Dt_FechamentoFiscal  datetime  NOT NULL ,")
        str.AppendLine("	Dt_FechamentoGerencial datetime  NOT NULL ,")
        str.AppendLine("	Dt_FechamentoCaixa   datetime  NOT NULL ,")
        str.AppendLine("	Dt_UltimaEdicao      datetime  NOT NULL ,")
        str.AppendLine("	Cd_UsuarioUltimaEdicao int  NULL ,")
        str.AppendLine("PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC))")
        str.AppendLine("")
        ' Single-column unique index on the primary key column.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1FechamentoDiario')")
        str.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX XIF1FechamentoDiario ON FechamentoDiario( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC)")
        str.AppendLine("")
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2FechamentoDiario')")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF2FechamentoDiario ON FechamentoDiario( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_UsuarioUltimaEdicao  ASC)")
        str.AppendLine("")
        ' History is keyed by (Cd_PessoaUsuaria, Dt_Edicao). Two edits for the same user recorded
        ' with the same datetime value would collide. For example, user 1 at the same instant
        ' twice fails the second insert.
        str.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'LogFechamentoDiario')")
        str.AppendLine("CREATE TABLE LogFechamentoDiario( ")
        str.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        str.AppendLine("	Dt_Edicao            datetime  NOT NULL ,")
        str.AppendLine("	Cd_UsuarioEdicao     int  NULL ,")
        str.AppendLine("	Dt_FechamentoFiscal  datetime  NOT NULL ,")
        str.AppendLine("	Dt_FechamentoGerencial datetime  NOT NULL ,")
        str.AppendLine("	Dt_FechamentoCaixa   datetime  NOT NULL ,")
        str.AppendLine("	PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Dt_Edicao ASC))")
        str.AppendLine("")
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1LogFechamentoDiario')")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF1LogFechamentoDiario ON LogFechamentoDiario( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	Cd_UsuarioEdicao      ASC)")
        str.AppendLine("")
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2LogFechamentoDiario')")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF2LogFechamentoDiario ON LogFechamentoDiario( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC)")
        str.AppendLine("")
        ' FechamentoDiario may only hold rows for users present in EmpresaUsuaria.
        str.AppendLine("ALTER TABLE FechamentoDiario")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        str.AppendLine("")
        ' Cd_UsuarioUltimaEdicao is nullable. SQL Server does not check a composite foreign key
        ' when any of its columns is NULL, so rows without an editor pass.
        str.AppendLine("ALTER TABLE FechamentoDiario")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_UsuarioUltimaEdicao) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        str.AppendLine("")
        ' Same NULL rule as above for Cd_UsuarioEdicao in the log.
        str.AppendLine("ALTER TABLE LogFechamentoDiario")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_UsuarioEdicao) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE LogFechamentoDiario")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        str.AppendLine("")

        Return str.ToString

    End Function
#End Region

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte2SQL"
    ''' <summary>
    ''' Adds a nullable No_Despesa to CTRC, indexes it, then links it to Despesa.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte2SQL() As String
        Dim str As New StringBuilder

        ' The new column starts as NULL on every existing CTRC row. That is why the foreign key
        ' below can be added without failing on old data.
        str.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'CTRC' And COLUMN_NAME ='No_Despesa')")
        str.AppendLine("ALTER TABLE CTRC")
        str.AppendLine("ADD No_Despesa int NULL")
        str.AppendLine("")
        ' Leads with Cd_PessoaUsuaria to match the composite foreign key columns that follow.
        str.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF6CTRC')")
        str.AppendLine("CREATE NONCLUSTERED INDEX XIF6CTRC ON CTRC( ")
        str.AppendLine("	Cd_PessoaUsuaria      ASC,")
        str.AppendLine("	No_Despesa            ASC)")
        str.AppendLine("")
        ' No existence guard here. Despesa must already have a key on (Cd_PessoaUsuaria,
        ' No_Despesa) for this statement to succeed.
        str.AppendLine("ALTER TABLE CTRC")
        str.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_Despesa) REFERENCES Despesa(Cd_PessoaUsuaria,No_Despesa)")
        str.AppendLine("")

        Return str.ToString

    End Function
#End Region


End Class
