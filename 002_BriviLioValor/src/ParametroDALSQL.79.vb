' Builds the T-SQL text for the database upgrade to version 1663 as two separate scripts, each
' returned as one string with statements separated by blank lines and no GO separators. The first
' script adds a column to Usuario, renames a loyalty product modality, and registers and seeds the
' UtilizaJetOil and UtilizaInforlube company parameters. The second script creates ConciliacaoOFX
' and links ExtratoOFX and LanCcBancaria to it. It then moves the pairings from
' ExtratoOFXLanCcBancaria into the new structure, drops that table, seeds the Cd_ConciliacaoOFX
' sequencer and raises the minimum allowed version to 1663.
Imports System.Text

Partial Class ParametroDALSQL

    ''' <summary>
    ''' Returns the first part of the 1663 script. Most statements are guarded by existence checks
    ''' so the script can run again without duplicating data.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte1SQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'Usuario' And COLUMN_NAME = 'Ic_PermitidoInformarDataAberturaCaixaNoGerencial')")
        sql.AppendLine("ALTER TABLE Usuario")
        sql.AppendLine("ADD Ic_PermitidoInformarDataAberturaCaixaNoGerencial varchar(1) NULL")
        sql.AppendLine("")
        ' Has no guard, but it writes a fixed value, so running it again leaves the row unchanged.
        sql.AppendLine("UpDate ProdutoProgramaFidelidadeAdministradora")
        sql.AppendLine("Set    Ds_ModalidadeProduto = 'DIESEL_S10_ADITIVADO'")
        sql.AppendLine("Where  Cd_Produto = 2")
        sql.AppendLine("")
        ' A new type code is the current maximum plus one, and IsNULL makes it 1 on an empty
        ' table. For example, with a maximum of 7, UtilizaJetOil gets 8. The UtilizaInforlube
        ' insert below reads the maximum again and gets 9.
        sql.AppendLine("IF Not Exists(Select * From TipoParametroEmpresaUsuaria Where  Nm_TipoParametroEmpresaUsuaria = 'UtilizaJetOil')")
        sql.AppendLine("INSERT INTO  TipoParametroEmpresaUsuaria")
        sql.AppendLine("           (Cd_TipoParametroEmpresaUsuaria")
        sql.AppendLine("           ,Nm_TipoParametroEmpresaUsuaria)")
        sql.AppendLine("     VALUES")
        sql.AppendLine("           ((Select IsNULL(Max(Cd_TipoParametroEmpresaUsuaria),0) + 1 From TipoParametroEmpresaUsuaria)")
        sql.AppendLine("           ,'UtilizaJetOil')")
        sql.AppendLine("")
        sql.AppendLine("IF Not Exists(Select * From TipoParametroEmpresaUsuaria Where  Nm_TipoParametroEmpresaUsuaria = 'UtilizaInforlube')")
        sql.AppendLine("INSERT INTO  TipoParametroEmpresaUsuaria")
        sql.AppendLine("           (Cd_TipoParametroEmpresaUsuaria")
        sql.AppendLine("           ,Nm_TipoParametroEmpresaUsuaria)")
        sql.AppendLine("     VALUES")
        sql.AppendLine("           ((Select IsNULL(Max(Cd_TipoParametroEmpresaUsuaria),0) + 1 From TipoParametroEmpresaUsuaria)")
        sql.AppendLine("           ,'UtilizaInforlube')")
        sql.AppendLine("")
        ' Inserts one row per EmpresaUsuaria, with the type code looked up by name from the row
        ' inserted above, so these statements must follow the type inserts. The guard skips the
        ' whole statement once any row with this value exists, regardless of which company owns
        ' it. The start and end validity dates are both the current moment.
        sql.AppendLine("IF Not Exists(Select * From ParametroEmpresaUsuaria Where  Ds_ValorParametroEmpresaUsuaria = 'UtilizaJetOil')")
        sql.AppendLine("INSERT INTO ParametroEmpresaUsuaria(Cd_PessoaUsuaria,Cd_TipoParametroEmpresaUsuaria,Ds_ValorParametroEmpresaUsuaria,Dt_InicioVigencia,Dt_FinalVigencia)")
        sql.AppendLine("Select Cd_PessoaUsuaria,")
        sql.AppendLine("       (Select Cd_TipoParametroEmpresaUsuaria From TipoParametroEmpresaUsuaria Where Nm_TipoParametroEmpresaUsuaria = 'UtilizaJetOil') As Cd_TipoParametroEmpresaUsuaria,")
        sql.AppendLine("	   'UtilizaJetOil' As Ds_ValorParametroEmpresaUsuaria,")
        sql.AppendLine("	   GetDate() As Dt_InicioVigencia,")
        sql.AppendLine("	   GetDate() As Dt_FinalVigencia")
        sql.AppendLine("From   EmpresaUsuaria ")
        sql.AppendLine("")
        ' Same seeding as the UtilizaJetOil block above, applied to UtilizaInforlube.
        sql.AppendLine("IF Not Exists(Select * From ParametroEmpresaUsuaria Where  Ds_ValorParametroEmpresaUsuaria = 'UtilizaInforlube')")
        sql.AppendLine("INSERT INTO ParametroEmpresaUsuaria(Cd_PessoaUsuaria,Cd_TipoParametroEmpresaUsuaria,Ds_ValorParametroEmpresaUsuaria,Dt_InicioVigencia,Dt_FinalVigencia)")
        sql.AppendLine("Select Cd_PessoaUsuaria,")
        sql.AppendLine("       (Select Cd_TipoParametroEmpresaUsuaria From TipoParametroEmpresaUsuaria Where Nm_TipoParametroEmpresaUsuaria = 'UtilizaInforlube') As Cd_TipoParametroEmpresaUsuaria,")
        sql.AppendLine("	   'UtilizaInforlube' As Ds_ValorParametroEmpresaUsuaria,")
        sql.AppendLine("	    GetDate() As Dt_InicioVigencia,")
        sql.AppendLine("	    GetDate() As Dt_FinalVigencia")
        sql.AppendLine("From   EmpresaUsuaria")
        sql.AppendLine("")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Returns the second part of the 1663 script. Its steps run in order: create the table, add
    ''' the link columns and keys, migrate the old pairings, drop the old table, then seed the
    ''' sequencer.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1663Parte2SQL() As String
        Dim sql As New StringBuilder

        ' With no column filter, this check is true whenever ConciliacaoOFX has any column, so it
        ' acts as a table-exists test. The dash comment on the next line does not break the IF
        ' from its CREATE TABLE.
        sql.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'ConciliacaoOFX')")
        sql.AppendLine("--1) Cria tabela ConciliacaoOFX")
        sql.AppendLine("CREATE TABLE ConciliacaoOFX( ")
        sql.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        sql.AppendLine("	Cd_ConciliacaoOFX    bigint  NOT NULL ,")
        sql.AppendLine("	Cd_Usuario           int  NULL ,")
        sql.AppendLine("	Dt_Atualizacao       datetime  NOT NULL ,")
        ' The key pairs the company with the reconciliation code, so codes only need to be unique
        ' within one Cd_PessoaUsuaria.
        sql.AppendLine("	 PRIMARY KEY  CLUSTERED (Cd_PessoaUsuaria ASC,Cd_ConciliacaoOFX ASC))")
        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF1ConciliacaoOFX')")
        sql.AppendLine("CREATE NONCLUSTERED INDEX XIF1ConciliacaoOFX ON ConciliacaoOFX( ")
        sql.AppendLine("	Cd_PessoaUsuaria      ASC)")
        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF2ConciliacaoOFX')")
        sql.AppendLine("CREATE NONCLUSTERED INDEX XIF2ConciliacaoOFX ON ConciliacaoOFX( ")
        sql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sql.AppendLine("	Cd_Usuario            ASC)")
        sql.AppendLine("")
        sql.AppendLine("ALTER TABLE ConciliacaoOFX")
        sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        sql.AppendLine("")
        sql.AppendLine("ALTER TABLE ConciliacaoOFX")
        sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Usuario) REFERENCES Usuario(Cd_PessoaUsuaria,Cd_Usuario)")
        sql.AppendLine("")
        sql.AppendLine("--2) Criar relação Cd_ConciliacaoOFX com ExtratoOFX e LanCcBancaria")
        ' Both link columns are nullable, so existing statement lines and bank entries stay valid
        ' until the migration fills them.
        sql.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'ExtratoOFX' And COLUMN_NAME = 'Cd_ConciliacaoOFX')")
        sql.AppendLine("ALTER TABLE ExtratoOFX")
        sql.AppendLine("ADD Cd_ConciliacaoOFX bigint NULL")
        sql.AppendLine("")
        sql.AppendLine("IF Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'LanCCBancaria' And COLUMN_NAME = 'Cd_ConciliacaoOFX')")
        sql.AppendLine("ALTER TABLE LanCCBancaria")
        sql.AppendLine("ADD Cd_ConciliacaoOFX bigint NULL")
        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF43ExtratoOFX')")
        sql.AppendLine("CREATE NONCLUSTERED INDEX XIF43ExtratoOFX ON ExtratoOFX( ")
        sql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sql.AppendLine("	Cd_ConciliacaoOFX     ASC)")
        sql.AppendLine("")
        sql.AppendLine("IF NOT EXISTS(SELECT * FROM sys.indexes WHERE name = 'XIF44LanCcBancaria')")
        sql.AppendLine("CREATE NONCLUSTERED INDEX XIF44LanCcBancaria ON LanCcBancaria( ")
        sql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        sql.AppendLine("	Cd_ConciliacaoOFX     ASC)")
        sql.AppendLine("")
        sql.AppendLine("ALTER TABLE ExtratoOFX")
        sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ConciliacaoOFX) REFERENCES ConciliacaoOFX(Cd_PessoaUsuaria,Cd_ConciliacaoOFX)")
        sql.AppendLine("")
        sql.AppendLine("ALTER TABLE LanCcBancaria")
        sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ConciliacaoOFX) REFERENCES ConciliacaoOFX(Cd_PessoaUsuaria,Cd_ConciliacaoOFX)")
        sql.AppendLine("")
        sql.AppendLine("--3) Transferir dados da estrutura antiga")
        ' Drops any leftover temp table from the same session first, because SELECT INTO fails if
        ' the target already exists.
        sql.AppendLine("if object_id('tempdb..#TempExtratoOFXLanCcBancaria') is not null")
        sql.AppendLine("drop table #TempExtratoOFXLanCcBancaria")
        sql.AppendLine("")
        ' Runs only when the old link table still exists. Grouping by company and statement entry
        ' gives one row per entry, even when the entry was paired with several bank entries.
        ' ROW_NUMBER orders by Cd_ExtratoOFX alone across all companies. For example, entries
        ' (company 1, 10), (company 2, 5) and (company 1, 12) receive codes 2, 1 and 3.
        sql.AppendLine("IF Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'ExtratoOFXLanCcBancaria')")
        sql.AppendLine("SELECT   ExtratoOFXLanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("         ExtratoOFXLanCcBancaria.Cd_ExtratoOFX,")
        sql.AppendLine("         ROW_NUMBER() OVER(ORDER BY Cd_ExtratoOFX ASC) AS Cd_ConciliacaoOFX")
        sql.AppendLine("INTO     #TempExtratoOFXLanCcBancaria")
        sql.AppendLine("FROM     ExtratoOFXLanCcBancaria")
        sql.AppendLine("GROUP BY ExtratoOFXLanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("         ExtratoOFXLanCcBancaria.Cd_ExtratoOFX")
        sql.AppendLine("")
        ' Each later step checks for the temp table, so every migration statement is skipped when
        ' the old table was absent and the temp table was never created.
        sql.AppendLine("IF object_id('tempdb..#TempExtratoOFXLanCcBancaria') is not null")
        ' Migrated reconciliations have no responsible user, which the nullable Cd_Usuario allows.
        ' The update time is set to the moment of migration.
        sql.AppendLine("INSERT INTO ConciliacaoOFX (Cd_PessoaUsuaria,Cd_ConciliacaoOFX,Cd_Usuario,Dt_Atualizacao)")
        sql.AppendLine("SELECT Cd_PessoaUsuaria,")
        sql.AppendLine("       Cd_ConciliacaoOFX,")
        sql.AppendLine("       NULL As Cd_Usuario,")
        sql.AppendLine("       GetDate() As Dt_Atualizacao")
        sql.AppendLine("FROM   #TempExtratoOFXLanCcBancaria")
        sql.AppendLine("")
        ' Gives every bank entry that was paired with a statement entry that entry's new code,
        ' joining through the old link table. This is why the old table is dropped only afterward.
        sql.AppendLine("IF object_id('tempdb..#TempExtratoOFXLanCcBancaria') is not null")
        sql.AppendLine("UPDATE LanCcBancaria")
        sql.AppendLine("SET    Cd_ConciliacaoOFX = #TempExtratoOFXLanCcBancaria.Cd_ConciliacaoOFX")
        sql.AppendLine("FROM   #TempExtratoOFXLanCcBancaria")
        sql.AppendLine("       INNER JOIN ExtratoOFXLanCcBancaria ON ExtratoOFXLanCcBancaria.Cd_PessoaUsuaria = #TempExtratoOFXLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ExtratoOFXLanCcBancaria.Cd_ExtratoOFX = #TempExtratoOFXLanCcBancaria.Cd_ExtratoOFX")
        sql.AppendLine("	   INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ExtratoOFXLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	              And LanCcBancaria.No_LanCcBancaria = ExtratoOFXLanCcBancaria.No_LanCCBancaria")
        sql.AppendLine("")
        ' Writes the same code onto the statement entry itself, so the entry and its bank entries
        ' share one ConciliacaoOFX row.
        sql.AppendLine("IF object_id('tempdb..#TempExtratoOFXLanCcBancaria') is not null")
        sql.AppendLine("UPDATE ExtratoOFX")
        sql.AppendLine("SET    Cd_ConciliacaoOFX = #TempExtratoOFXLanCcBancaria.Cd_ConciliacaoOFX")
        sql.AppendLine("FROM   #TempExtratoOFXLanCcBancaria")
        sql.AppendLine("       INNER JOIN ExtratoOFX ON ExtratoOFX.Cd_PessoaUsuaria = #TempExtratoOFXLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("	              And ExtratoOFX.Cd_ExtratoOFX = #TempExtratoOFXLanCcBancaria.Cd_ExtratoOFX")
        sql.AppendLine("")
        sql.AppendLine("-- Apaga a tabela temporária")
        sql.AppendLine("if object_id('tempdb..#TempExtratoOFXLanCcBancaria') is not null")
        sql.AppendLine("drop table #TempExtratoOFXLanCcBancaria")
        sql.AppendLine("")
        sql.AppendLine("-- Apagar a tabela antiga")
        ' Runs after both updates, which still need the old pairings.
        sql.AppendLine("IF Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where  Table_Name = 'ExtratoOFXLanCcBancaria')")
        sql.AppendLine("DROP TABLE ExtratoOFXLanCcBancaria")
        sql.AppendLine("")
        sql.AppendLine("-- Insere o sequenciador geral")
        ' Seeds the sequencer with one past the highest migrated code. For example, three migrated
        ' reconciliations give 4, and an empty table gives 1. An existing sequencer row is left
        ' untouched.
        sql.AppendLine("IF Not Exists(Select * From SequenciadorGeral Where  Nm_Atributo = 'Cd_ConciliacaoOFX')")
        sql.AppendLine("INSERT INTO SequenciadorGeral")
        sql.AppendLine("           (Nm_Atributo")
        sql.AppendLine("           ,No_Sequencial)")
        sql.AppendLine("     VALUES")
        sql.AppendLine("           ('Cd_ConciliacaoOFX',")
        sql.AppendLine("           (SELECT IsNULL(Max(Cd_ConciliacaoOFX),0) + 1 FROM ConciliacaoOFX))")
        sql.AppendLine("")
        ' Runs on every execution, with no guard or filter.
        sql.AppendLine("UPDATE Parametro")
        sql.AppendLine("SET    No_VersaoMinimaPermitidaRetGerencial = 1663")
        sql.AppendLine("")

        Return sql.ToString()


    End Function


End Class
