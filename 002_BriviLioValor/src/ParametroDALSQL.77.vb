' Builds T-SQL upgrade scripts as plain strings, one per Friend Shared function, each collecting
' its statements in a StringBuilder and returning the text without running it. The functions share
' no state and can be called in any order, but several scripts add foreign keys to tables such as
' EmpresaUsuaria, Usuario, Produto and Despesa, so those tables and their keys must already exist
' when the text is run. Most statements sit behind an IF NOT EXISTS check so that a rerun skips
' objects that are already there. No GO separators appear, so each returned string is one batch.
Imports System.Text

Partial Class ParametroDALSQL

    ''' <summary>
    ''' Returns a script that creates FechamentoDiario and LogFechamentoDiario with their indexes,
    ''' then adds four foreign keys from both tables to EmpresaUsuaria and Usuario.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte17SQL() As String

        ' AppendLine puts a newline after every fragment, so the line breaks inside the script
        ' come from these calls.
        Dim sCmd As StringBuilder = New StringBuilder

        ' In T-SQL an IF without BEGIN/END covers only the next statement, so this check guards
        ' just the CREATE TABLE. It looks for any column under that table name, which is true
        ' exactly when a table or view with that name exists.
        sCmd.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'FechamentoDiario')")
        sCmd.AppendLine("CREATE TABLE FechamentoDiario( ")
        sCmd.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sCmd.AppendLine("	Dt_FechamentoFiscal  datetime  NOT NULL ,")
        sCmd.AppendLine("	Dt_FechamentoGerencial datetime  NOT NULL ,")
        sCmd.AppendLine("	Dt_FechamentoCaixa   datetime  NOT NULL ,")
        sCmd.AppendLine("	Dt_UltimaEdicao      datetime  NOT NULL ,")
        sCmd.AppendLine("	Cd_UsuarioUltimaEdicao int  NULL ,")
        ' The key is the single column Cd_PessoaUsuaria, so the table holds at most one row per
        ' company code.
        sCmd.AppendLine("PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC))")
        sCmd.AppendLine("")
        ' sys.indexes is searched by index name only, so an index with this name on any table also
        ' makes the check skip the CREATE.
        sCmd.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1FechamentoDiario')")
        sCmd.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX XIF1FechamentoDiario ON FechamentoDiario( ")
        sCmd.AppendLine("	Cd_PessoaUsuaria      ASC)")
        sCmd.AppendLine("")
        ' Each CREATE INDEX has its own IF check, so one index that already exists does not stop
        ' the others from being created.
        sCmd.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2FechamentoDiario')")
        sCmd.AppendLine("CREATE NONCLUSTERED INDEX XIF2FechamentoDiario ON FechamentoDiario( ")
        sCmd.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sCmd.AppendLine("	Cd_UsuarioUltimaEdicao  ASC)")
        sCmd.AppendLine("")
        ' The log table is checked on its own, so it is still created when FechamentoDiario
        ' already existed.
        sCmd.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'LogFechamentoDiario')")
        sCmd.AppendLine("CREATE TABLE LogFechamentoDiario( ")
        sCmd.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sCmd.AppendLine("	Dt_Edicao            datetime  NOT NULL ,")
        sCmd.AppendLine("	Cd_UsuarioEdicao     int  NULL ,")
        sCmd.AppendLine("	Dt_FechamentoFiscal  datetime  NOT NULL ,")
        sCmd.AppendLine("	Dt_FechamentoGerencial datetime  NOT NULL ,")
        sCmd.AppendLine("	Dt_FechamentoCaixa   datetime  NOT NULL ,")
        ' The key is (Cd_PessoaUsuaria, Dt_Edicao), so two log rows for one company must differ in
        ' Dt_Edicao; a second insert with the same edit time fails with a key violation.
        sCmd.AppendLine("	PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Dt_Edicao ASC))")
        sCmd.AppendLine("")
        sCmd.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1LogFechamentoDiario')")
        sCmd.AppendLine("CREATE NONCLUSTERED INDEX XIF1LogFechamentoDiario ON LogFechamentoDiario( ")
        sCmd.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sCmd.AppendLine("	Cd_UsuarioEdicao      ASC)")
        sCmd.AppendLine("")
        sCmd.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2LogFechamentoDiario')")
        sCmd.AppendLine("CREATE NONCLUSTERED INDEX XIF2LogFechamentoDiario ON LogFechamentoDiario( ")
        sCmd.AppendLine("	Cd_PessoaUsuaria      ASC)")
        sCmd.AppendLine("")
        ' From here on, no IF checks come before the ALTER TABLE statements, so each one runs
        ' every time the script runs. They come after both CREATE TABLE blocks because the
        ' constrained columns have to exist first.
        sCmd.AppendLine("ALTER TABLE FechamentoDiario")
        sCmd.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        sCmd.AppendLine("")
        sCmd.AppendLine("ALTER TABLE FechamentoDiario")
        ' This is a composite key into Usuario's (Cd_PessoaUsuaria, Cd_Usuario).
        ' Cd_UsuarioUltimaEdicao allows NULL, and SQL Server does not check a composite foreign
        ' key when any of its columns is NULL, so rows with no editing user are accepted.
        sCmd.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_UsuarioUltimaEdicao) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        sCmd.AppendLine("")
        sCmd.AppendLine("ALTER TABLE LogFechamentoDiario")
        sCmd.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_UsuarioEdicao) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        sCmd.AppendLine("")
        sCmd.AppendLine("ALTER TABLE LogFechamentoDiario")
        sCmd.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        sCmd.AppendLine("")

        Return sCmd.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that adds the nullable column No_Despesa to CTRC, indexes it together with
    ''' the company code, and links the pair to Despesa.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte18SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder

        ' This check tests for the column, not just the table, so a second run skips the ALTER
        ' once No_Despesa exists.
        sCmd.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'CTRC' And COLUMN_NAME ='No_Despesa')")
        sCmd.AppendLine("ALTER TABLE CTRC")
        sCmd.AppendLine("ADD No_Despesa int NULL")
        sCmd.AppendLine("")
        ' The index and the foreign key below both name No_Despesa, so they depend on the ALTER
        ' above having added that column first.
        sCmd.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF6CTRC')")
        sCmd.AppendLine("CREATE NONCLUSTERED INDEX XIF6CTRC ON CTRC( ")
        sCmd.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sCmd.AppendLine("	No_Despesa            ASC)")
        sCmd.AppendLine("")
        ' New rows get NULL in No_Despesa, so existing CTRC rows pass the composite foreign key
        ' check when it is added.
        sCmd.AppendLine("ALTER TABLE CTRC")
        sCmd.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_Despesa) REFERENCES Despesa(Cd_PessoaUsuaria,No_Despesa)")
        sCmd.AppendLine("")

        Return sCmd.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that creates LmcEmAndamento, a wide table with repeated groups of columns
    ''' numbered 1 to 6 and 1 to 20, and ties it to Produto and EmpresaUsuaria.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte19SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder

        ' Only the CREATE TABLE is guarded by this check; the two ALTER statements at the end run
        ' whether or not the table already existed.
        sCmd.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'LmcEmAndamento')")
        sCmd.AppendLine("CREATE TABLE LmcEmAndamento(")
        sCmd.AppendLine("	Cd_PessoaUsuaria int NOT NULL,")
        sCmd.AppendLine("	Dt_Lmc datetime NOT NULL,")
        sCmd.AppendLine("	Cd_Produto int NOT NULL,")
        sCmd.AppendLine("	No_Pagina smallint NULL,")
        sCmd.AppendLine("	Nm_EstAbeTanq1 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstAbeTanq2 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstAbeTanq3 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstAbeTanq4 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstAbeTanq5 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstAbeTanq6 varchar(10) NULL,")
        sCmd.AppendLine("	Qt_EstAbeTanq1 float NULL,")
        sCmd.AppendLine("	Qt_EstAbeTanq2 float NULL,")
        sCmd.AppendLine("	Qt_EstAbeTanq3 float NULL,")
        sCmd.AppendLine("	Qt_EstAbeTanq4 float NULL,")
        sCmd.AppendLine("	Qt_EstAbeTanq5 float NULL,")
        sCmd.AppendLine("	Qt_EstAbeTanq6 float NULL,")
        sCmd.AppendLine("	Qt_TotEstAbertura float NULL,")
        sCmd.AppendLine("	No_NF1 int NULL,")
        sCmd.AppendLine("	No_NF2 int NULL,")
        sCmd.AppendLine("	No_NF3 int NULL,")
        sCmd.AppendLine("	No_NF4 int NULL,")
        sCmd.AppendLine("	No_NF5 int NULL,")
        sCmd.AppendLine("	No_NF6 int NULL,")
        sCmd.AppendLine("	Dt_NF1 datetime NULL,")
        sCmd.AppendLine("	Dt_NF2 datetime NULL,")
        sCmd.AppendLine("	Dt_NF3 datetime NULL,")
        sCmd.AppendLine("	Dt_NF4 datetime NULL,")
        sCmd.AppendLine("	Dt_NF5 datetime NULL,")
        sCmd.AppendLine("	Dt_NF6 datetime NULL,")
        sCmd.AppendLine("	No_TanqDes1 tinyint NULL,")
        sCmd.AppendLine("	No_TanqDes2 tinyint NULL,")
        sCmd.AppendLine("	No_TanqDes3 tinyint NULL,")
        sCmd.AppendLine("	No_TanqDes4 tinyint NULL,")
        sCmd.AppendLine("	No_TanqDes5 tinyint NULL,")
        sCmd.AppendLine("	No_TanqDes6 tinyint NULL,")
        sCmd.AppendLine("	Qt_VolumeRec1 float NULL,")
        sCmd.AppendLine("	Qt_VolumeRec2 float NULL,")
        sCmd.AppendLine("	Qt_VolumeRec3 float NULL,")
        sCmd.AppendLine("	Qt_VolumeRec4 float NULL,")
        sCmd.AppendLine("	Qt_VolumeRec5 float NULL,")
        sCmd.AppendLine("	Qt_VolumeRec6 float NULL,")
        sCmd.AppendLine("	Qt_TotVolumeRec float NULL,")
        sCmd.AppendLine("	Qt_VolumeDisp float NULL,")
        sCmd.AppendLine("	No_Tanque1 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque2 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque3 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque4 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque5 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque6 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque7 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque8 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque9 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque10 varchar(10) NULL,")
        sCmd.AppendLine("	No_Tanque11 varchar(11) NULL,")
        sCmd.AppendLine("	No_Tanque12 varchar(12) NULL,")
        sCmd.AppendLine("	No_Tanque13 varchar(13) NULL,")
        sCmd.AppendLine("	No_Tanque14 varchar(14) NULL,")
        sCmd.AppendLine("	No_Tanque15 varchar(15) NULL,")
        sCmd.AppendLine("	No_Tanque16 varchar(16) NULL,")
        sCmd.AppendLine("	No_Tanque17 varchar(17) NULL,")
        sCmd.AppendLine("	No_Tanque18 varchar(18) NULL,")
        sCmd.AppendLine("	No_Tanque19 varchar(19) NULL,")
        sCmd.AppendLine("	No_Tanque20 varchar(20) NULL,")
        sCmd.AppendLine("	No_Bico1 tinyint NULL,")
        sCmd.AppendLine("	No_Bico2 tinyint NULL,")
        sCmd.AppendLine("	No_Bico3 tinyint NULL,")
        sCmd.AppendLine("	No_Bico4 tinyint NULL,")
        sCmd.AppendLine("	No_Bico5 tinyint NULL,")
        sCmd.AppendLine("	No_Bico6 tinyint NULL,")
        sCmd.AppendLine("	No_Bico7 tinyint NULL,")
        sCmd.AppendLine("	No_Bico8 tinyint NULL,")
        sCmd.AppendLine("	No_Bico9 tinyint NULL,")
        sCmd.AppendLine("	No_Bico10 tinyint NULL,")
        sCmd.AppendLine("	No_Bico11 tinyint NULL,")
        sCmd.AppendLine("	No_Bico12 tinyint NULL,")
        sCmd.AppendLine("	No_Bico13 tinyint NULL,")
        sCmd.AppendLine("	No_Bico14 tinyint NULL,")
        sCmd.AppendLine("	No_Bico15 tinyint NULL,")
        sCmd.AppendLine("	No_Bico16 tinyint NULL,")
        sCmd.AppendLine("	No_Bico17 tinyint NULL,")
        sCmd.AppendLine("	No_Bico18 tinyint NULL,")
        sCmd.AppendLine("	No_Bico19 tinyint NULL,")
        sCmd.AppendLine("	No_Bico20 tinyint NULL,")
        sCmd.AppendLine("	No_EncFec1 float NULL,")
        sCmd.AppendLine("	No_EncFec2 float NULL,")
        sCmd.AppendLine("	No_EncFec3 float NULL,")
        sCmd.AppendLine("	No_EncFec4 float NULL,")
        sCmd.AppendLine("	No_EncFec5 float NULL,")
        sCmd.AppendLine("	No_EncFec6 float NULL,")
        sCmd.AppendLine("	No_EncFec7 float NULL,")
        sCmd.AppendLine("	No_EncFec8 float NULL,")
        sCmd.AppendLine("	No_EncFec9 float NULL,")
        sCmd.AppendLine("	No_EncFec10 float NULL,")
        sCmd.AppendLine("	No_EncFec11 float NULL,")
        sCmd.AppendLine("	No_EncFec12 float NULL,")
        sCmd.AppendLine("	No_EncFec13 float NULL,")
        sCmd.AppendLine("	No_EncFec14 float NULL,")
        sCmd.AppendLine("	No_EncFec15 float NULL,")
        sCmd.AppendLine("	No_EncFec16 float NULL,")
        sCmd.AppendLine("	No_EncFec17 float NULL,")
        sCmd.AppendLine("	No_EncFec18 float NULL,")
        sCmd.AppendLine("	No_EncFec19 float NULL,")
        sCmd.AppendLine("	No_EncFec20 float NULL,")
        sCmd.AppendLine("	No_EncAbe1 float NULL,")
        sCmd.AppendLine("	No_EncAbe2 float NULL,")
        sCmd.AppendLine("	No_EncAbe3 float NULL,")
        sCmd.AppendLine("	No_EncAbe4 float NULL,")
        sCmd.AppendLine("	No_EncAbe5 float NULL,")
        sCmd.AppendLine("	No_EncAbe6 float NULL,")
        sCmd.AppendLine("	No_EncAbe7 float NULL,")
        sCmd.AppendLine("	No_EncAbe8 float NULL,")
        sCmd.AppendLine("	No_EncAbe9 float NULL,")
        sCmd.AppendLine("	No_EncAbe10 float NULL,")
        sCmd.AppendLine("	No_EncAbe11 float NULL,")
        sCmd.AppendLine("	No_EncAbe12 float NULL,")
        sCmd.AppendLine("	No_EncAbe13 float NULL,")
        sCmd.AppendLine("	No_EncAbe14 float NULL,")
        sCmd.AppendLine("	No_EncAbe15 float NULL,")
        sCmd.AppendLine("	No_EncAbe16 float NULL,")
        sCmd.AppendLine("	No_EncAbe17 float NULL,")
        sCmd.AppendLine("	No_EncAbe18 float NULL,")
        sCmd.AppendLine("	No_EncAbe19 float NULL,")
        sCmd.AppendLine("	No_EncAbe20 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes1 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes2 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes3 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes4 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes5 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes6 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes7 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes8 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes9 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes10 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes11 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes12 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes13 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes14 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes15 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes16 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes17 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes18 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes19 float NULL,")
        sCmd.AppendLine("	Qt_Afericoes20 float NULL,")
        sCmd.AppendLine("	Qt_Venda1 float NULL,")
        sCmd.AppendLine("	Qt_Venda2 float NULL,")
        sCmd.AppendLine("	Qt_Venda3 float NULL,")
        sCmd.AppendLine("	Qt_Venda4 float NULL,")
        sCmd.AppendLine("	Qt_Venda5 float NULL,")
        sCmd.AppendLine("	Qt_Venda6 float NULL,")
        sCmd.AppendLine("	Qt_Venda7 float NULL,")
        sCmd.AppendLine("	Qt_Venda8 float NULL,")
        sCmd.AppendLine("	Qt_Venda9 float NULL,")
        sCmd.AppendLine("	Qt_Venda10 float NULL,")
        sCmd.AppendLine("	Qt_Venda11 float NULL,")
        sCmd.AppendLine("	Qt_Venda12 float NULL,")
        sCmd.AppendLine("	Qt_Venda13 float NULL,")
        sCmd.AppendLine("	Qt_Venda14 float NULL,")
        sCmd.AppendLine("	Qt_Venda15 float NULL,")
        sCmd.AppendLine("	Qt_Venda16 float NULL,")
        sCmd.AppendLine("	Qt_Venda17 float NULL,")
        sCmd.AppendLine("	Qt_Venda18 float NULL,")
        sCmd.AppendLine("	Qt_Venda19 float NULL,")
        sCmd.AppendLine("	Qt_Venda20 float NULL,")
        sCmd.AppendLine("	Qt_VendaDia float NULL,")
        sCmd.AppendLine("	Qt_EstoqueEscritural float NULL,")
        sCmd.AppendLine("	Qt_EstoqueFechamento float NULL,")
        sCmd.AppendLine("	Qt_PerdasSobras float NULL,")
        sCmd.AppendLine("	Vl_VendasDia money NULL,")
        sCmd.AppendLine("	Vl_VendasAcuMes money NULL,")
        sCmd.AppendLine("	Nm_EstFecTanq1 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstFecTanq2 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstFecTanq3 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstFecTanq4 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstFecTanq5 varchar(10) NULL,")
        sCmd.AppendLine("	Nm_EstFecTanq6 varchar(10) NULL,")
        sCmd.AppendLine("	Qt_EstFecTanq1 float NULL,")
        sCmd.AppendLine("	Qt_EstFecTanq2 float NULL,")
        sCmd.AppendLine("	Qt_EstFecTanq3 float NULL,")
        sCmd.AppendLine("	Qt_EstFecTanq4 float NULL,")
        sCmd.AppendLine("	Qt_EstFecTanq5 float NULL,")
        sCmd.AppendLine("	Qt_EstFecTanq6 float NULL,")
        sCmd.AppendLine("	Qt_TotEstFechamento float NULL,")
        sCmd.AppendLine("	Ds_Observacao1 varchar(50) NULL,")
        sCmd.AppendLine("	Ds_Observacao2 varchar(50) NULL,")
        sCmd.AppendLine("	Ds_Observacao3 varchar(50) NULL,")
        sCmd.AppendLine("	Ds_Observacao4 varchar(50) NULL,")
        sCmd.AppendLine("	Ds_Observacao5 varchar(50) NULL,")
        sCmd.AppendLine("	Ds_Precos varchar(40) NULL,")
        ' Most columns say NULL explicitly; the two justification columns further down give no
        ' nullability, so they take the session's ANSI null default setting.
        sCmd.AppendLine("	Ic_AjustarDiferencaLMC bit NULL, ")
        sCmd.AppendLine("	Nm_Produto varchar(120) NULL,")
        sCmd.AppendLine("    Cd_SisTubulacao  int NULL,")
        sCmd.AppendLine("    Ds_Tanques varchar(120) NULL,")
        sCmd.AppendLine("    Qt_Diferenca float NULL,")
        sCmd.AppendLine("    Qt_Estoque float NULL,")
        sCmd.AppendLine("    Qt_DiferencaConstatada float NULL,")
        sCmd.AppendLine("    Qt_DifrencaPermitida float NULL,")
        sCmd.AppendLine("    Qt_DiferencaAConsiderar float NULL,")
        sCmd.AppendLine("    Qt_EstoqueSisTubulacaoAntesAlteracao float NULL,")
        sCmd.AppendLine("    Ic_DiferencaMenorQuePermitido bit NULL,")
        sCmd.AppendLine("    Ic_IgnorarEstoqueAcimaCapacidadeTanque bit NULL,")
        sCmd.AppendLine("    Ic_PerguntarDiferencaAcimaPermitido bit NULL,")
        sCmd.AppendLine("    Ds_JustifivativaQueJaExistia varchar(500),")
        sCmd.AppendLine("    Ds_Justificativa varchar(500),")
        sCmd.AppendLine("	Ic_Sincronizado bit NULL,")
        sCmd.AppendLine("	No_Atualizacao bigint NULL,")
        sCmd.AppendLine("	No_BDFezAtualizacao int NULL,")
        ' The key (Cd_PessoaUsuaria, Cd_Produto, Dt_Lmc) allows one row per company, product and
        ' Dt_Lmc value; a second row for that same combination is rejected.
        sCmd.AppendLine("PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_Produto ASC,Dt_Lmc ASC))")
        sCmd.AppendLine("")
        ' WITH CHECK makes SQL Server validate existing rows when the constraint is added. On a
        ' newly created, empty table there is nothing to check, but on a table that already exists
        ' every row must match a Produto row.
        sCmd.AppendLine("ALTER TABLE LmcEmAndamento  WITH CHECK ADD FOREIGN KEY(Cd_PessoaUsuaria, Cd_Produto)")
        sCmd.AppendLine("REFERENCES Produto (Cd_PessoaUsuaria, Cd_Produto)")
        sCmd.AppendLine("")
        ' The company column takes part in two foreign keys: the composite one to Produto above
        ' and this single-column one to EmpresaUsuaria.
        sCmd.AppendLine("ALTER TABLE LmcEmAndamento  WITH CHECK ADD FOREIGN KEY(Cd_PessoaUsuaria)")
        sCmd.AppendLine("REFERENCES  EmpresaUsuaria (Cd_PessoaUsuaria)")
        sCmd.AppendLine("")

        Return sCmd.ToString()

    End Function

    ''' <summary>
    ''' Returns a data-only script that sets the administration rate and the receiving period to
    ''' zero on matching card brand rows.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte20SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder

        ' Running it again gives the same result because it only sets fixed values. It has no
        ' existence check, so it finishes without error even when no row matches.
        sCmd.AppendLine("UpDate BandeiraCartao")
        sCmd.AppendLine("Set    Tx_Administracao = 0")
        sCmd.AppendLine("      ,Qt_PrazoRecebimento = 0")
        sCmd.AppendLine("FROM   BandeiraCartao")
        ' LIKE with a trailing % matches names that begin with the given prefix; the match is
        ' case-sensitive only if the column collation is.
        sCmd.AppendLine("Where  Nm_BandeiraCartao LIKE ('PIX%')")
        sCmd.AppendLine("")

        Return sCmd.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that seeds the SequenciadorGeral row for the attribute named in the script.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte21SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder

        ' The IF checks the attribute name, so the INSERT runs at most once; a later run leaves an
        ' existing counter value unchanged.
        sCmd.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo = 'Cd_DescontoFidelidadeAdministradora')")
        sCmd.AppendLine("INSERT INTO SequenciadorGeral")
        sCmd.AppendLine("           (Nm_Atributo")
        sCmd.AppendLine("           ,No_Sequencial")
        sCmd.AppendLine("           ,Ic_Sincronizado")
        sCmd.AppendLine("           ,No_Atualizacao")
        sCmd.AppendLine("           ,No_BDFezAtualizacao)")
        sCmd.AppendLine("     VALUES")
        sCmd.AppendLine("           ('Cd_DescontoFidelidadeAdministradora'")
        ' The counter starts at the fixed value 1, unlike the ExtratoOFX seed below, which is
        ' computed from existing data.
        sCmd.AppendLine("           ,1")
        sCmd.AppendLine("           ,0")
        sCmd.AppendLine("           ,0")
        sCmd.AppendLine("           ,0)")
        sCmd.AppendLine("")

        Return sCmd.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that adds two nullable columns to DescontoFidelidadeAdministradora.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte22SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder

        ' Each of the two ALTERs has its own column check, so the script can add just the missing
        ' one when the other already exists.
        sCmd.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'DescontoFidelidadeAdministradora' And COLUMN_NAME = 'Ds_JSonConfirmacao')")
        sCmd.AppendLine("Alter Table DescontoFidelidadeAdministradora")
        ' varchar(max) has no fixed length limit, while the second column added below is capped at
        ' 200 characters.
        sCmd.AppendLine("Add   Ds_JSonConfirmacao varchar(max) NULL")
        sCmd.AppendLine("")
        sCmd.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'DescontoFidelidadeAdministradora' And COLUMN_NAME = 'Ds_IdentificacaoVendaConfirmacao')")
        sCmd.AppendLine("Alter Table DescontoFidelidadeAdministradora")
        sCmd.AppendLine("Add   Ds_IdentificacaoVendaConfirmacao varchar(200) NULL")
        sCmd.AppendLine("")

        Return sCmd.ToString()

    End Function

    ''' <summary>
    ''' Returns a data correction script that copies Vl_Preco into Vl_UnitTabela on Abastecimento
    ''' rows where the two differ.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1658Parte23SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder

        sCmd.AppendLine("UPDATE Abastecimento")
        ' The correlated subquery joins the table to itself on the same (Cd_PessoaUsuaria,
        ' Cd_Abastecimento) pair, so for each updated row it reads back that row's own Vl_Preco. A
        ' row with price 5.10 and table price 4.90 ends with 5.10 in both columns.
        sCmd.AppendLine("SET    Vl_UnitTabela = (SELECT Vl_Preco FROM Abastecimento AS AbastecimentoPreco")
        sCmd.AppendLine("                        WHERE  AbastecimentoPreco.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sCmd.AppendLine("						       AND AbastecimentoPreco.Cd_Abastecimento = Abastecimento.Cd_Abastecimento)")
        sCmd.AppendLine("FROM   Abastecimento")
        ' Convert(Date, ...) drops the time part before the comparison. The text literal is turned
        ' into a date using the session's date format and language settings, so the cutoff it
        ' gives depends on them.
        sCmd.AppendLine("WHERE  Convert(Date,Dt_Termino) > '01/06/2019'")
        ' Rows where the two values are already equal are left out. If either value is NULL, the
        ' <> test is not true, so those rows are not updated either.
        sCmd.AppendLine("       AND Vl_Preco <> Vl_UnitTabela ")
        sCmd.AppendLine("")

        Return sCmd.ToString()

    End Function

    ''' <summary>
    ''' Returns a script that registers the SequenciadorGeral counter for ExtratoOFX and seeds it
    ''' from the codes already in use.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte1SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder
        ' As with the other seed, the IF checks the attribute name, so a counter already in place
        ' is never reset.
        sCmd.AppendLine("IF NOT EXISTS(Select * From  SequenciadorGeral Where Nm_Atributo = 'Cd_ExtratoOFX')")
        sCmd.AppendLine("INSERT INTO SequenciadorGeral")
        sCmd.AppendLine("(Nm_Atributo")
        sCmd.AppendLine(" ,No_Sequencial")
        sCmd.AppendLine(" ,Ic_Sincronizado")
        sCmd.AppendLine(" ,No_Atualizacao")
        sCmd.AppendLine(" ,No_BDFezAtualizacao)")
        sCmd.AppendLine("VALUES")
        sCmd.AppendLine("('Cd_ExtratoOFX'")
        ' The start value is one above the highest existing code: with codes up to 41 it seeds 42,
        ' and on an empty ExtratoOFX MAX returns NULL, ISNULL turns that into 0, and the seed
        ' becomes 1.
        sCmd.AppendLine(" ,(SELECT ISNULL(MAX(Cd_ExtratoOFX), 0) FROM ExtratoOFX) + 1")
        sCmd.AppendLine(" ,0")
        sCmd.AppendLine(" ,0")
        sCmd.AppendLine(" ,0)")
        Return sCmd.ToString()

    End Function
    ''' <summary>
    ''' Returns a script that inserts one fixed TipoRecebimento row with code 192 if no row with
    ''' that code exists yet.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1659Parte2SQL() As String

        Dim sCmd As StringBuilder = New StringBuilder
        ' The check uses only Cd_TipoRecebimento, so an existing row with code 192 keeps its
        ' current values even if they differ from the ones below.
        sCmd.AppendLine("IF NOT EXISTS(SELECT * FROM TipoRecebimento WHERE Cd_TipoRecebimento = 192)")
        sCmd.AppendLine("INSERT INTO TipoRecebimento")
        sCmd.AppendLine("           (Cd_TipoRecebimento")
        sCmd.AppendLine("           ,Nm_TipoRecebimento")
        sCmd.AppendLine("           ,Fl_DigCmc7")
        sCmd.AppendLine("           ,Fl_DigBanco")
        sCmd.AppendLine("           ,Fl_DigAgencia")
        sCmd.AppendLine("           ,Fl_DigConta")
        sCmd.AppendLine("           ,Fl_DigNumero")
        sCmd.AppendLine("           ,Fl_DigOperacao")
        sCmd.AppendLine("           ,Fl_AceitarValorNegativo")
        sCmd.AppendLine("           ,Fl_AceitarValorPositivo")
        sCmd.AppendLine("           ,Fl_AceitarDataFutura")
        sCmd.AppendLine("           ,Fl_AceitarDataAtual")
        sCmd.AppendLine("           ,Fl_AceitarDataPassada")
        sCmd.AppendLine("           ,Fl_AceitarDuplicidade")
        sCmd.AppendLine("           ,Fl_AvisarParaAnotaNumero")
        sCmd.AppendLine("           ,Fl_DisCobranca")
        sCmd.AppendLine("           ,Fl_DisParaSuprimento")
        sCmd.AppendLine("           ,Fl_eCheque")
        sCmd.AppendLine("           ,Fl_SomarNoFaturamento")
        sCmd.AppendLine("           ,Nm_Mensagem")
        sCmd.AppendLine("           ,No_TipoPagamento")
        sCmd.AppendLine("           ,No_TipoVencimento")
        sCmd.AppendLine("           ,Fl_PermitirTrocoNaVenda")
        sCmd.AppendLine("           ,Ic_ExigirRecebimentoMesmoValorCompra")
        sCmd.AppendLine("           ,Vl_AdmitidoDiferencaValorCompraERecebimento")
        sCmd.AppendLine("           ,Fl_eCartaFrete")
        sCmd.AppendLine("           ,Fl_eValeTrocoCartaFrete")
        sCmd.AppendLine("           ,Fl_eChequeTroco")
        sCmd.AppendLine("           ,Fl_PermitidoTroco")
        sCmd.AppendLine("           ,No_SequenciaColunaRelatorioRecebimentos")
        sCmd.AppendLine("           ,Fl_eTransferenciaBanco")
        sCmd.AppendLine("           ,Fl_eChequeTrocoRetornado")
        sCmd.AppendLine("           ,Ds_CadastroECF")
        sCmd.AppendLine("           ,Cd_BandeiraCartao")
        sCmd.AppendLine("           ,Cd_GrupoTipoRecebimento")
        sCmd.AppendLine("           ,Ic_EHaverEmitido")
        sCmd.AppendLine("           ,Ic_EHaverRecebido")
        sCmd.AppendLine("           ,Ic_eGeradoDeTefOuTecban")
        sCmd.AppendLine("           ,No_ChecksumPAF")
        sCmd.AppendLine("           ,Ic_Sincronizado")
        sCmd.AppendLine("           ,No_Atualizacao")
        sCmd.AppendLine("           ,Ic_PermitirSomenteUmCombustivelPorCupom")
        sCmd.AppendLine("           ,No_BDFezAtualizacao")
        sCmd.AppendLine("           ,Ic_EResgateFidelidade")
        sCmd.AppendLine("           ,Cd_AdministradoraFidelidade")
        sCmd.AppendLine("           ,No_FormaPagamentoNfe")
        sCmd.AppendLine("           ,No_TipoIntegracaoRecebimento")
        sCmd.AppendLine("           ,Cd_ModoAutorizacaoRecebimento")
        sCmd.AppendLine("           ,Ic_AceitoPOS")
        sCmd.AppendLine("           ,Cd_PessoaUsuaria)")
        sCmd.AppendLine("     VALUES")
        ' The values are matched to the column list by position: 50 columns and 50 values. Adding
        ' or removing a column above means changing the value at the same position here, or every
        ' later value lands in the wrong column.
        sCmd.AppendLine("           (192, 'PIX', 0, 1, 1, 1, 0, 0, 0, 1, 0, 1, 1, 1, 0, 1, 0, 0, 1, '', 0, 0, 0, 0, 0, 0, 0, 0, 0, 3, 1, 0, '-', NULL, 7, 0, 0, 0, 0, 0, 0, 0, 0, 0, NULL, 99, 0, NULL, NULL, 1)")
        sCmd.AppendLine("")
        Return sCmd.ToString()

    End Function
End Class
