' Builds the T-SQL text for several numbered database upgrade steps, one batch string per version
' and part, assembled line by line with StringBuilder and returned without being executed here.
' Most steps guard each statement with an existence check against INFORMATION_SCHEMA,
' sys.foreign_keys or the target table, so running a batch again skips work already done; the
' UPDATE batches and the price copy in version 1658 part 2 have no such guard. The steps depend on
' order: version 1658 part 2 reads Produto.Vl_Preco, which part 3 then drops, so part 2 must run
' first. The sequencer row seeded in version 1656 part 5 and the columns added in 1657 part 1
' belong to DescontoFidelidadeAdministradora, so that table must already exist when 1657 part 1
' runs.
Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Returns one batch that creates LmcEmAndamento with a three-column clustered primary key and
    ''' then links it by foreign keys to Produto and EmpresaUsuaria. The columns form numbered slot
    ''' groups: six per group for opening and closing tank stock, invoices and receipts, and twenty
    ''' per group for tanks, nozzles, meter readings, checks and sales, plus totals and flags stored
    ''' next to them.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte3SQL() As String
        ' AppendLine ends every fragment with a line break, so the generated CREATE TABLE keeps
        ' one column per line and the statements stay separated in the returned batch.
        Dim vSQL As New System.Text.StringBuilder
        ' The check matches any column of LmcEmAndamento, so it skips creation whenever the table
        ' already exists. Without BEGIN/END it covers only the CREATE TABLE, and the two ALTER
        ' TABLE statements below each have their own check for an existing foreign key.
        vSQL.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'LmcEmAndamento')")
        ' Only Cd_PessoaUsuaria, Dt_Lmc and Cd_Produto are NOT NULL because they form the primary
        ' key; every other column defined with an explicit NULL can be left empty when a row is
        ' first inserted.
        vSQL.AppendLine("CREATE TABLE LmcEmAndamento(")
        vSQL.AppendLine("	Cd_PessoaUsuaria int NOT NULL,")
        vSQL.AppendLine("	Dt_Lmc datetime NOT NULL,")
        vSQL.AppendLine("	Cd_Produto int NOT NULL,")
        vSQL.AppendLine("	No_Pagina smallint NULL,")
        vSQL.AppendLine("	Nm_EstAbeTanq1 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstAbeTanq2 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstAbeTanq3 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstAbeTanq4 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstAbeTanq5 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstAbeTanq6 varchar(10) NULL,")
        ' The per-slot quantities and Qt_TotEstAbertura are separate stored columns, so nothing in
        ' the schema makes the total equal the sum of the six slots; any code that writes them has
        ' to keep them consistent itself.
        vSQL.AppendLine("	Qt_EstAbeTanq1 float NULL,")
        vSQL.AppendLine("	Qt_EstAbeTanq2 float NULL,")
        vSQL.AppendLine("	Qt_EstAbeTanq3 float NULL,")
        vSQL.AppendLine("	Qt_EstAbeTanq4 float NULL,")
        vSQL.AppendLine("	Qt_EstAbeTanq5 float NULL,")
        vSQL.AppendLine("	Qt_EstAbeTanq6 float NULL,")
        vSQL.AppendLine("	Qt_TotEstAbertura float NULL,")
        vSQL.AppendLine("	No_NF1 int NULL,")
        vSQL.AppendLine("	No_NF2 int NULL,")
        vSQL.AppendLine("	No_NF3 int NULL,")
        vSQL.AppendLine("	No_NF4 int NULL,")
        vSQL.AppendLine("	No_NF5 int NULL,")
        vSQL.AppendLine("	No_NF6 int NULL,")
        vSQL.AppendLine("	Dt_NF1 datetime NULL,")
        vSQL.AppendLine("	Dt_NF2 datetime NULL,")
        vSQL.AppendLine("	Dt_NF3 datetime NULL,")
        vSQL.AppendLine("	Dt_NF4 datetime NULL,")
        vSQL.AppendLine("	Dt_NF5 datetime NULL,")
        vSQL.AppendLine("	Dt_NF6 datetime NULL,")
        vSQL.AppendLine("	No_TanqDes1 tinyint NULL,")
        vSQL.AppendLine("	No_TanqDes2 tinyint NULL,")
        vSQL.AppendLine("	No_TanqDes3 tinyint NULL,")
        vSQL.AppendLine("	No_TanqDes4 tinyint NULL,")
        vSQL.AppendLine("	No_TanqDes5 tinyint NULL,")
        vSQL.AppendLine("	No_TanqDes6 tinyint NULL,")
        vSQL.AppendLine("	Qt_VolumeRec1 float NULL,")
        vSQL.AppendLine("	Qt_VolumeRec2 float NULL,")
        vSQL.AppendLine("	Qt_VolumeRec3 float NULL,")
        vSQL.AppendLine("	Qt_VolumeRec4 float NULL,")
        vSQL.AppendLine("	Qt_VolumeRec5 float NULL,")
        vSQL.AppendLine("	Qt_VolumeRec6 float NULL,")
        vSQL.AppendLine("	Qt_TotVolumeRec float NULL,")
        vSQL.AppendLine("	Qt_VolumeDisp float NULL,")
        ' Slot groups from No_Tanque1 onward run to 20 entries, while the tank stock, invoice and
        ' receipt groups above stop at 6, so code that maps slots to columns has to use the
        ' matching upper bound for each group.
        vSQL.AppendLine("	No_Tanque1 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque2 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque3 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque4 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque5 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque6 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque7 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque8 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque9 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque10 varchar(10) NULL,")
        vSQL.AppendLine("	No_Tanque11 varchar(11) NULL,")
        vSQL.AppendLine("	No_Tanque12 varchar(12) NULL,")
        vSQL.AppendLine("	No_Tanque13 varchar(13) NULL,")
        vSQL.AppendLine("	No_Tanque14 varchar(14) NULL,")
        vSQL.AppendLine("	No_Tanque15 varchar(15) NULL,")
        vSQL.AppendLine("	No_Tanque16 varchar(16) NULL,")
        vSQL.AppendLine("	No_Tanque17 varchar(17) NULL,")
        vSQL.AppendLine("	No_Tanque18 varchar(18) NULL,")
        vSQL.AppendLine("	No_Tanque19 varchar(19) NULL,")
        vSQL.AppendLine("	No_Tanque20 varchar(20) NULL,")
        vSQL.AppendLine("	No_Bico1 tinyint NULL,")
        vSQL.AppendLine("	No_Bico2 tinyint NULL,")
        vSQL.AppendLine("	No_Bico3 tinyint NULL,")
        vSQL.AppendLine("	No_Bico4 tinyint NULL,")
        vSQL.AppendLine("	No_Bico5 tinyint NULL,")
        vSQL.AppendLine("	No_Bico6 tinyint NULL,")
        vSQL.AppendLine("	No_Bico7 tinyint NULL,")
        vSQL.AppendLine("	No_Bico8 tinyint NULL,")
        vSQL.AppendLine("	No_Bico9 tinyint NULL,")
        vSQL.AppendLine("	No_Bico10 tinyint NULL,")
        vSQL.AppendLine("	No_Bico11 tinyint NULL,")
        vSQL.AppendLine("	No_Bico12 tinyint NULL,")
        vSQL.AppendLine("	No_Bico13 tinyint NULL,")
        vSQL.AppendLine("	No_Bico14 tinyint NULL,")
        vSQL.AppendLine("	No_Bico15 tinyint NULL,")
        vSQL.AppendLine("	No_Bico16 tinyint NULL,")
        vSQL.AppendLine("	No_Bico17 tinyint NULL,")
        vSQL.AppendLine("	No_Bico18 tinyint NULL,")
        vSQL.AppendLine("	No_Bico19 tinyint NULL,")
        vSQL.AppendLine("	No_Bico20 tinyint NULL,")
        vSQL.AppendLine("	No_EncFec1 float NULL,")
        vSQL.AppendLine("	No_EncFec2 float NULL,")
        vSQL.AppendLine("	No_EncFec3 float NULL,")
        vSQL.AppendLine("	No_EncFec4 float NULL,")
        vSQL.AppendLine("	No_EncFec5 float NULL,")
        vSQL.AppendLine("	No_EncFec6 float NULL,")
        vSQL.AppendLine("	No_EncFec7 float NULL,")
        vSQL.AppendLine("	No_EncFec8 float NULL,")
        vSQL.AppendLine("	No_EncFec9 float NULL,")
        vSQL.AppendLine("	No_EncFec10 float NULL,")
        vSQL.AppendLine("	No_EncFec11 float NULL,")
        vSQL.AppendLine("	No_EncFec12 float NULL,")
        vSQL.AppendLine("	No_EncFec13 float NULL,")
        vSQL.AppendLine("	No_EncFec14 float NULL,")
        vSQL.AppendLine("	No_EncFec15 float NULL,")
        vSQL.AppendLine("	No_EncFec16 float NULL,")
        vSQL.AppendLine("	No_EncFec17 float NULL,")
        vSQL.AppendLine("	No_EncFec18 float NULL,")
        vSQL.AppendLine("	No_EncFec19 float NULL,")
        vSQL.AppendLine("	No_EncFec20 float NULL,")
        vSQL.AppendLine("	No_EncAbe1 float NULL,")
        vSQL.AppendLine("	No_EncAbe2 float NULL,")
        vSQL.AppendLine("	No_EncAbe3 float NULL,")
        vSQL.AppendLine("	No_EncAbe4 float NULL,")
        vSQL.AppendLine("	No_EncAbe5 float NULL,")
        vSQL.AppendLine("	No_EncAbe6 float NULL,")
        vSQL.AppendLine("	No_EncAbe7 float NULL,")
        vSQL.AppendLine("	No_EncAbe8 float NULL,")
        vSQL.AppendLine("	No_EncAbe9 float NULL,")
        vSQL.AppendLine("	No_EncAbe10 float NULL,")
        vSQL.AppendLine("	No_EncAbe11 float NULL,")
        vSQL.AppendLine("	No_EncAbe12 float NULL,")
        vSQL.AppendLine("	No_EncAbe13 float NULL,")
        vSQL.AppendLine("	No_EncAbe14 float NULL,")
        vSQL.AppendLine("	No_EncAbe15 float NULL,")
        vSQL.AppendLine("	No_EncAbe16 float NULL,")
        vSQL.AppendLine("	No_EncAbe17 float NULL,")
        vSQL.AppendLine("	No_EncAbe18 float NULL,")
        vSQL.AppendLine("	No_EncAbe19 float NULL,")
        vSQL.AppendLine("	No_EncAbe20 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes1 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes2 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes3 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes4 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes5 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes6 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes7 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes8 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes9 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes10 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes11 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes12 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes13 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes14 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes15 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes16 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes17 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes18 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes19 float NULL,")
        vSQL.AppendLine("	Qt_Afericoes20 float NULL,")
        vSQL.AppendLine("	Qt_Venda1 float NULL,")
        vSQL.AppendLine("	Qt_Venda2 float NULL,")
        vSQL.AppendLine("	Qt_Venda3 float NULL,")
        vSQL.AppendLine("	Qt_Venda4 float NULL,")
        vSQL.AppendLine("	Qt_Venda5 float NULL,")
        vSQL.AppendLine("	Qt_Venda6 float NULL,")
        vSQL.AppendLine("	Qt_Venda7 float NULL,")
        vSQL.AppendLine("	Qt_Venda8 float NULL,")
        vSQL.AppendLine("	Qt_Venda9 float NULL,")
        vSQL.AppendLine("	Qt_Venda10 float NULL,")
        vSQL.AppendLine("	Qt_Venda11 float NULL,")
        vSQL.AppendLine("	Qt_Venda12 float NULL,")
        vSQL.AppendLine("	Qt_Venda13 float NULL,")
        vSQL.AppendLine("	Qt_Venda14 float NULL,")
        vSQL.AppendLine("	Qt_Venda15 float NULL,")
        vSQL.AppendLine("	Qt_Venda16 float NULL,")
        vSQL.AppendLine("	Qt_Venda17 float NULL,")
        vSQL.AppendLine("	Qt_Venda18 float NULL,")
        vSQL.AppendLine("	Qt_Venda19 float NULL,")
        vSQL.AppendLine("	Qt_Venda20 float NULL,")
        vSQL.AppendLine("	Qt_VendaDia float NULL,")
        vSQL.AppendLine("	Qt_EstoqueEscritural float NULL,")
        vSQL.AppendLine("	Qt_EstoqueFechamento float NULL,")
        vSQL.AppendLine("	Qt_PerdasSobras float NULL,")
        ' Sales values use money, which stores exact fixed-point amounts, while the volume and
        ' meter columns around them use float.
        vSQL.AppendLine("	Vl_VendasDia money NULL,")
        vSQL.AppendLine("	Vl_VendasAcuMes money NULL,")
        vSQL.AppendLine("	Nm_EstFecTanq1 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstFecTanq2 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstFecTanq3 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstFecTanq4 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstFecTanq5 varchar(10) NULL,")
        vSQL.AppendLine("	Nm_EstFecTanq6 varchar(10) NULL,")
        vSQL.AppendLine("	Qt_EstFecTanq1 float NULL,")
        vSQL.AppendLine("	Qt_EstFecTanq2 float NULL,")
        vSQL.AppendLine("	Qt_EstFecTanq3 float NULL,")
        vSQL.AppendLine("	Qt_EstFecTanq4 float NULL,")
        vSQL.AppendLine("	Qt_EstFecTanq5 float NULL,")
        vSQL.AppendLine("	Qt_EstFecTanq6 float NULL,")
        vSQL.AppendLine("	Qt_TotEstFechamento float NULL,")
        vSQL.AppendLine("	Ds_Observacao1 varchar(50) NULL,")
        vSQL.AppendLine("	Ds_Observacao2 varchar(50) NULL,")
        vSQL.AppendLine("	Ds_Observacao3 varchar(50) NULL,")
        vSQL.AppendLine("	Ds_Observacao4 varchar(50) NULL,")
        vSQL.AppendLine("	Ds_Observacao5 varchar(50) NULL,")
        vSQL.AppendLine("	Ds_Precos varchar(40) NULL,")
        ' The trailing space inside this string is inside the column list and has no effect on the
        ' statement.
        vSQL.AppendLine("	Ic_AjustarDiferencaLMC bit NULL, ")
        vSQL.AppendLine("	Nm_Produto varchar(120) NULL,")
        vSQL.AppendLine("    Cd_SisTubulacao  int NULL,")
        vSQL.AppendLine("    Ds_Tanques varchar(120) NULL,")
        vSQL.AppendLine("    Qt_Diferenca float NULL,")
        vSQL.AppendLine("    Qt_Estoque float NULL,")
        vSQL.AppendLine("    Qt_DiferencaConstatada float NULL,")
        vSQL.AppendLine("    Qt_DifrencaPermitida float NULL,")
        vSQL.AppendLine("    Qt_DiferencaAConsiderar float NULL,")
        vSQL.AppendLine("    Qt_EstoqueSisTubulacaoAntesAlteracao float NULL,")
        vSQL.AppendLine("    Ic_DiferencaMenorQuePermitido bit NULL,")
        vSQL.AppendLine("    Ic_IgnorarEstoqueAcimaCapacidadeTanque bit NULL,")
        vSQL.AppendLine("    Ic_PerguntarDiferencaAcimaPermitido bit NULL,")
        ' These two varchar(500) columns state neither NULL nor NOT NULL, so their nullability
        ' comes from the connection's ANSI null default settings when the CREATE TABLE runs.
        vSQL.AppendLine("    Ds_JustifivativaQueJaExistia varchar(500),")
        vSQL.AppendLine("    Ds_Justificativa varchar(500),")
        ' Ic_Sincronizado, No_Atualizacao and No_BDFezAtualizacao form the same column trio that
        ' the sequencer insert further down fills with zeros.
        vSQL.AppendLine("	Ic_Sincronizado bit NULL,")
        vSQL.AppendLine("	No_Atualizacao bigint NULL,")
        vSQL.AppendLine("	No_BDFezAtualizacao int NULL,")
        ' The key order Cd_PessoaUsuaria, Cd_Produto, Dt_Lmc makes the clustered index group rows
        ' by company and product first. Dt_Lmc is a datetime, so two rows for the same company and
        ' product whose dates differ only in time of day still count as different keys.
        vSQL.AppendLine("PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Produto ASC,Dt_Lmc ASC))")
        vSQL.AppendLine("")
        ' The constraint is added without a name, so SQL Server generates one. The guard therefore
        ' looks for any foreign key from LmcEmAndamento to Produto by object ids instead of by
        ' name, and it would also skip the ALTER if any other foreign key between these two tables
        ' already existed.
        vSQL.AppendLine("If Not Exists(Select * From sys.foreign_keys Where parent_object_id = OBJECT_ID('LmcEmAndamento') And referenced_object_id = OBJECT_ID('Produto'))")
        ' WITH CHECK validates existing rows, so the ALTER fails if any row's (Cd_PessoaUsuaria,
        ' Cd_Produto) pair has no match in Produto. The referenced pair must also be a primary or
        ' unique key of Produto for the constraint to be accepted.
        vSQL.AppendLine("ALTER TABLE LmcEmAndamento  WITH CHECK ADD FOREIGN KEY(Cd_PessoaUsuaria, Cd_Produto)")
        vSQL.AppendLine("REFERENCES Produto (Cd_PessoaUsuaria, Cd_Produto)")
        vSQL.AppendLine("")
        ' This guard uses the same object-id lookup as the one above, so each of the two foreign
        ' keys is added at most once, even when the batch is run again after the table already
        ' exists.
        vSQL.AppendLine("If Not Exists(Select * From sys.foreign_keys Where parent_object_id = OBJECT_ID('LmcEmAndamento') And referenced_object_id = OBJECT_ID('EmpresaUsuaria'))")
        vSQL.AppendLine("ALTER TABLE LmcEmAndamento  WITH CHECK ADD FOREIGN KEY(Cd_PessoaUsuaria)")
        vSQL.AppendLine("REFERENCES  EmpresaUsuaria (Cd_PessoaUsuaria)")
        vSQL.AppendLine("")
        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' Sets the fee and settlement period to zero for every card brand whose name starts with PIX.
    ''' For example, 'PIX Banco' matches and 'Cartao PIX' does not; whether 'pix' matches depends on
    ''' the column collation. The update has no guard, so running it again simply writes the same
    ''' zeros.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte4SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("UpDate BandeiraCartao")
        vSQL.AppendLine("Set    Tx_Administracao = 0")
        vSQL.AppendLine("      ,Qt_PrazoRecebimento = 0")
        vSQL.AppendLine("FROM   BandeiraCartao")
        vSQL.AppendLine("Where  Nm_BandeiraCartao LIKE ('PIX%')")
        vSQL.AppendLine("")
        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' Seeds the general sequencer with a row for Cd_DescontoFidelidadeAdministradora, starting
    ''' No_Sequencial at 1 and the sync columns at 0. The NOT EXISTS check on Nm_Atributo prevents a
    ''' duplicate row and keeps any counter value already stored when the step runs again.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1656Parte5SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo = 'Cd_DescontoFidelidadeAdministradora')")
        vSQL.AppendLine("INSERT INTO SequenciadorGeral")
        vSQL.AppendLine("           (Nm_Atributo")
        vSQL.AppendLine("           ,No_Sequencial")
        vSQL.AppendLine("           ,Ic_Sincronizado")
        vSQL.AppendLine("           ,No_Atualizacao")
        vSQL.AppendLine("           ,No_BDFezAtualizacao)")
        vSQL.AppendLine("     VALUES")
        vSQL.AppendLine("           ('Cd_DescontoFidelidadeAdministradora'")
        vSQL.AppendLine("           ,1")
        vSQL.AppendLine("           ,0")
        vSQL.AppendLine("           ,0")
        vSQL.AppendLine("           ,0)")
        vSQL.AppendLine("")

        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' Adds two nullable columns to DescontoFidelidadeAdministradora, each under its own column
    ''' check. If a previous run added only the first column, this run adds only the second. Because
    ''' both allow NULL and have no default, existing rows get NULL in them.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte1SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'DescontoFidelidadeAdministradora' And COLUMN_NAME = 'Ds_JSonConfirmacao')")
        vSQL.AppendLine("Alter Table DescontoFidelidadeAdministradora")
        vSQL.AppendLine("Add   Ds_JSonConfirmacao varchar(max) NULL")
        vSQL.AppendLine("")
        vSQL.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'DescontoFidelidadeAdministradora' And COLUMN_NAME = 'Ds_IdentificacaoVendaConfirmacao')")
        vSQL.AppendLine("Alter Table DescontoFidelidadeAdministradora")
        vSQL.AppendLine("Add   Ds_IdentificacaoVendaConfirmacao varchar(200) NULL")
        vSQL.AppendLine("")
        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' Converting Vl_Preco to Decimal(13, 3) NOT NULL fails if any existing row holds NULL or a
    ''' value that needs more than 10 integer digits, since 13 minus a scale of 3 leaves 10. The
    ''' largest value it accepts is 9999999999.999.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1657Parte2SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("Alter Table PrecoProduto")
        vSQL.AppendLine("Alter Column Vl_Preco Decimal(13, 3) Not NULL")
        vSQL.AppendLine("")
        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' Issues the same column change as version 1657 part 2. When that step has already run, the
    ''' column has this type and nullability, and the statement leaves it as it is.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte1SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("Alter Table PrecoProduto")
        vSQL.AppendLine("Alter Column Vl_Preco Decimal(13, 3) Not NULL")
        vSQL.AppendLine("")

        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' Copies each product's current price into PrecoProduto, stamped with the server time from
    ''' GetDate(). Filtering on Vl_Preco IS NOT NULL keeps the inserted values within the NOT NULL
    ''' rule set on PrecoProduto.Vl_Preco by part 1. This must run before part 3, because once part
    ''' 3 drops Produto.Vl_Preco this SELECT can no longer compile. There is no existence check, so
    ''' running it again inserts the prices a second time, or fails if a key on PrecoProduto rejects
    ''' the duplicates.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte2SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("INSERT INTO PrecoProduto (Cd_PessoaUsuaria,Cd_Produto,Vl_Preco,Dt_UltimaEdicao)")
        vSQL.AppendLine("SELECT Cd_PessoaUsuaria,")
        vSQL.AppendLine("       Cd_Produto,")
        vSQL.AppendLine("	   Vl_Preco,")
        vSQL.AppendLine("	   GetDate()")
        vSQL.AppendLine("FROM   Produto")
        vSQL.AppendLine("WHERE  Vl_Preco IS NOT NULL")
        vSQL.AppendLine("")

        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' The first guard matches any column of PrecoProduto, so it only checks that the table exists
    ''' before making Cd_UsuarioUltimaEdicao nullable. The drop is guarded by the column's
    ''' existence, so after the price has been moved and the column removed, running this again does
    ''' nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte3SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("If Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME ='PrecoProduto')")
        vSQL.AppendLine("ALTER TABLE PrecoProduto")
        vSQL.AppendLine("ALTER COLUMN Cd_UsuarioUltimaEdicao int NULL")
        vSQL.AppendLine("")
        vSQL.AppendLine("If Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Produto' And COLUMN_NAME = 'Vl_Preco')")
        vSQL.AppendLine("Alter Table Produto")
        vSQL.AppendLine("Drop Column Vl_Preco")
        vSQL.AppendLine("")

        Return vSQL.ToString
    End Function
    ''' <summary>
    ''' Realigns the table price on outgoing invoice items with the price recorded on their linked
    ''' Abastecimento row, joining on both Cd_PessoaUsuaria and Cd_Abastecimento. For example, an
    ''' item at 5.10 linked to a fueling at 5.20 is set to 5.20, while an item already at 5.20 is
    ''' skipped. Because &lt;&gt; yields unknown when either side is NULL, rows with a NULL price on
    ''' either side are never updated.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte4SQL() As String
        Dim vSQL As New System.Text.StringBuilder
        vSQL.AppendLine("UPDATE ItemNotaSaida")
        vSQL.AppendLine("SET    Vl_UnitTabela = Abastecimento.Vl_Preco")
        vSQL.AppendLine("FROM   ItemNotaSaida")
        vSQL.AppendLine("       INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        vSQL.AppendLine("                               AND Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        vSQL.AppendLine("WHERE  ItemNotaSaida.Vl_UnitTabela <> Abastecimento.Vl_Preco")
        ' Convert(Date, ...) drops the time part of Dt_Termino, and the string literal is
        ' converted to a date using the session's date format settings. The strict > leaves out
        ' fuelings that ended on the cutoff day itself.
        vSQL.AppendLine("       And Convert(Date,Abastecimento.Dt_Termino) > '01/01/2019'")
        vSQL.AppendLine("")
        Return vSQL.ToString
    End Function

End Class
