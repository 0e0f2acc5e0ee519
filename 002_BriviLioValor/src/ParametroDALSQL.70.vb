' Builds T-SQL scripts, returned as strings, that bring the database up through versions 1647 to
' 1651, one shared function per version part; none of them runs SQL, so the caller executes each
' string it gets. Most statements are guarded by an existence test (INFORMATION_SCHEMA.COLUMNS,
' SYS.SYSINDEXES or a NOT EXISTS on the target row), so rerunning a part does not repeat those
' changes; the FOREIGN KEY additions and the plain UPDATEs carry no guard. The 1649 parts 5, 6 and
' 7 form one sequence over ExtratoOFX: part 5 copies the rows to TempExtratoOFX and drops the
' table, part 6 rebuilds it with keys and the LanCcBancaria link, and part 7 copies the rows back,
' seeds its sequencer and drops the copy, so they must run in that order. Report seed scripts add
' rows per EmpresaUsuaria company through a LEFT JOIN that keeps only companies still lacking the
' row.
Partial Friend Class ParametroDALSQL


#Region "Atualização de Versão"

    ''' <summary>
    ''' Redefines the delete trigger on ItemNotaSaida so each deleted item is queued in
    ''' Sincronizacao and copied to LogSincronizacao with an 'E' event, numbered from the shared
    ''' sequencer.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1647Parte1SQL() As String
        Dim Sql As New System.Text.StringBuilder

        ' T-SQL requires ALTER TRIGGER to be the first statement of its batch, so this script
        ' holds only the trigger body; the trigger must already exist or the ALTER fails.
        Sql.AppendLine("ALTER TRIGGER TriggerItemNotaSaida_E")
        Sql.AppendLine("   ON  ItemNotaSaida")
        Sql.AppendLine("   AFTER DELETE")
        Sql.AppendLine("AS")
        ' Counts the rows in deleted once, so the sequencer can later be advanced by exactly the
        ' number of ids handed out in one statement.
        Sql.AppendLine("   DECLARE @QtLinhas int")
        Sql.AppendLine("   BEGIN")
        Sql.AppendLine("      SET @QtLinhas = (SELECT COUNT(*) FROM deleted)")
        Sql.AppendLine("      BEGIN")
        Sql.AppendLine("         INSERT INTO Sincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
        ' Each id is the current sequencer value plus the row's position in key order; with
        ' No_Sequencial at 100 and three deleted items the rows get 101, 102 and 103. UPDLOCK with
        ' HOLDLOCK keeps the sequencer row locked until the deleting transaction ends, so a
        ' concurrent delete cannot read the same base value.
        Sql.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK, HOLDLOCK) WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Item,No_Nota) As Id_Sincronizacao,")
        Sql.AppendLine("                 'E' As Ds_Evento, ")
        Sql.AppendLine("                 'ItemNotaSaida' As Nm_Tabela,")
        ' The key is the four primary columns joined by semicolons, for example company 1, type
        ' 104, item 2, note 5530 gives "1;104;2;5530"; the later DELETE rebuilds it the same way,
        ' so both expressions must stay identical.
        Sql.AppendLine("                 CONVERT(VarChar, deleted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, deleted.Cd_TipoNF) + ';' + CONVERT(VarChar, deleted.No_Item) + ';' + CONVERT(VarChar, deleted.No_Nota) As Ds_Chave,")
        ' INSERT ... SELECT maps columns by position, so this value lands in Hr_Sincronizacao
        ' whatever its alias says.
        Sql.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
        Sql.AppendLine("                 System_User As Nm_UsuarioDB,")
        Sql.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
        Sql.AppendLine("         FROM    deleted")
        ' No row is queued when the session login is 'sAtualizacao5' or when the first Parametro
        ' row has the synchronization flag zero or NULL; IsNull turns a missing Parametro table
        ' row into 0, which also skips the insert.
        Sql.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        Sql.AppendLine("         ")
        ' Writes the same events to LogSincronizacao with the same ids as the Sincronizacao rows
        ' just inserted.
        Sql.AppendLine("         INSERT INTO LogSincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
        Sql.AppendLine("         SELECT Distinct")
        ' This read has no lock hint, but it runs in the same transaction before the UPDATE below,
        ' so it sees the same base value as the locked read above and yields matching ids.
        Sql.AppendLine("                (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Item,No_Nota) As Id_Sincronizacao,")
        Sql.AppendLine("                'E' As Ds_Evento, ")
        Sql.AppendLine("                'ItemNotaSaida' As Nm_Tabela,")
        Sql.AppendLine("                 CONVERT(VarChar, deleted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, deleted.Cd_TipoNF) + ';' + CONVERT(VarChar, deleted.No_Item) + ';' + CONVERT(VarChar, deleted.No_Nota) As Ds_Chave,")
        Sql.AppendLine("                GETDATE() As Dt_ExclusaoRegistro,")
        Sql.AppendLine("                System_User As Nm_UsuarioDB,")
        Sql.AppendLine("                BINARY_CHECKSUM (*) As No_BinaryChecksum")
        Sql.AppendLine("         FROM   deleted")
        Sql.AppendLine("         WHERE  (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        Sql.AppendLine("         ")
        Sql.AppendLine("         --Incrementa o campo Id_Sincronizacao na tabela SequenciadorGeral          ")
        Sql.AppendLine("         UPDATE SequenciadorGeral")
        ' Advances the sequencer by the full deleted count, so in the example 100 becomes 103 and
        ' the next trigger starts at 104.
        Sql.AppendLine("         SET    No_Sequencial = No_Sequencial + @QtLinhas")
        Sql.AppendLine("         WHERE  Nm_Atributo = 'Id_Sincronizacao'")
        ' Repeats the queuing condition, so when no events were inserted the sequencer is left
        ' unchanged.
        Sql.AppendLine("                And  (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        Sql.AppendLine("         --Exclui registros antigos, que não são 'Exclusão' com a mesma chave")
        ' Removes any older pending inclusion or change entries for the same item key, leaving
        ' only the new 'E' entry; this step runs without the login and Parametro conditions.
        Sql.AppendLine("         DELETE Sincronizacao")
        Sql.AppendLine("         FROM deleted")
        Sql.AppendLine("         INNER JOIN Sincronizacao ON Sincronizacao.Nm_Tabela = 'ItemNotaSaida'")
        Sql.AppendLine("         				         AND Sincronizacao.Ds_Chave = CONVERT(VarChar, deleted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, deleted.Cd_TipoNF) + ';' + CONVERT(VarChar, deleted.No_Item) + ';' + CONVERT(VarChar, deleted.No_Nota)")
        Sql.AppendLine("         WHERE  Sincronizacao.Ds_Evento <> 'E'")
        Sql.AppendLine("      END")
        Sql.AppendLine("   END")
        Sql.AppendLine("")


        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Adds two nullable 80-character text columns to ChequeTroco when each is missing; each check
    ''' is by table and column name only.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte1SQL() As String
        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ChequeTroco' And COLUMN_NAME ='Ds_Extenso1')")
        Sql.AppendLine("ALTER TABLE ChequeTroco")
        Sql.AppendLine("ADD Ds_Extenso1 varchar(80)  NULL")
        Sql.AppendLine("")
        Sql.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ChequeTroco' And COLUMN_NAME ='Ds_Extenso2')")
        Sql.AppendLine("ALTER TABLE ChequeTroco")
        Sql.AppendLine("ADD Ds_Extenso2 varchar(80)  NULL")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Registers report 29 under the 'ChequeTrocoInterno' display location for companies.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1648Parte2SQL() As String
        Dim Sql As New System.Text.StringBuilder

        ' This outer guard skips the whole INSERT when any company already has this row; the LEFT
        ' JOIN below then limits the insert to companies without it.
        Sql.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 29 And Ds_LocalRelatorio ='ChequeTrocoInterno')")
        Sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Relatorio")
        Sql.AppendLine("           ,Ds_LocalRelatorio")
        Sql.AppendLine("           ,Ds_Relatorio")
        Sql.AppendLine("           ,Ic_UtilizadoSistema01")
        Sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        Sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("           29,'ChequeTrocoInterno','Cheque troco por numero de Lote ',1,1")
        Sql.AppendLine("FROM       EmpresaUsuaria")
        Sql.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("                     And Cd_Relatorio = 29")
        Sql.AppendLine("		     And Ds_LocalRelatorio ='ChequeTrocoInterno'")
        ' A NULL on the right side of the LEFT JOIN means the company has no matching row yet,
        ' which is what keeps the insert from duplicating rows.
        Sql.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Adds card brand codes 501 and 502 when absent, both marked as not yet synchronized
    ''' (Ic_Sincronizado 0).
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte1SQL() As String
        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("If Not Exists(Select * From   BandeiraCartaoEDI Where  Cd_BandeiraCartaoEDI = 501)")
        Sql.AppendLine("INSERT INTO BandeiraCartaoEDI (Cd_BandeiraCartaoEDI, Nm_BandeiraCartaoEDI, Ic_Sincronizado) VALUES (501, 'ALELO VOUCHER', 0)")
        Sql.AppendLine("")
        Sql.AppendLine("If Not Exists(Select * From   BandeiraCartaoEDI Where  Cd_BandeiraCartaoEDI = 502)")
        Sql.AppendLine("INSERT INTO BandeiraCartaoEDI (Cd_BandeiraCartaoEDI, Nm_BandeiraCartaoEDI, Ic_Sincronizado) VALUES (502, 'SOROCRED DEBITO', 0)")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Registers report 310, a check print layout, per company, shows it under two display
    ''' locations, and raises the minimum version in Parametro.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte2SQL() As String
        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 310)")
        Sql.AppendLine("INSERT INTO Relatorio")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Relatorio")
        Sql.AppendLine("           ,Cd_FiltroRelatorio")
        Sql.AppendLine("           ,Nm_ArquivoRelatorio")
        Sql.AppendLine("           ,Ds_Agrupamento")
        Sql.AppendLine("           ,Ds_Aplicacao")
        Sql.AppendLine("           ,Ic_Ativo")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,No_Atualizacao")
        Sql.AppendLine("           ,No_BDFezAtualizacao")
        Sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        Sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        Sql.AppendLine("           ,Ic_ExigirSincronizacao")
        Sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        Sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        Sql.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        Sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Values map by position onto the column list above: filter 8, the .rpt file, grouping
        ' '-', description, active 1, not synchronized, and NULL for the three filter-field lists.
        Sql.AppendLine("           310,8,'RelChequeTrocoBancoBrasil.rpt','-','Impressao cheque troco',1,0,NULL,0,0,0,0,NULL,NULL,NULL")
        Sql.AppendLine("FROM       EmpresaUsuaria")
        Sql.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Cd_Relatorio = 310")
        Sql.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        Sql.AppendLine("")
        ' Same guard pattern as the report row: skip entirely if any 'Cheque Troco' row for 310
        ' exists, otherwise insert for each company lacking one.
        Sql.AppendLine(" If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 310 And Ds_LocalRelatorio ='Cheque Troco')")
        Sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Relatorio")
        Sql.AppendLine("           ,Ds_LocalRelatorio")
        Sql.AppendLine("           ,Ds_Relatorio")
        Sql.AppendLine("           ,Ic_UtilizadoSistema01")
        Sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        Sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("           310,'Cheque Troco','Reimpressão cheque Troco',1,1")
        Sql.AppendLine("FROM       EmpresaUsuaria")
        Sql.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Cd_Relatorio = 310")
        Sql.AppendLine("                    And Ds_LocalRelatorio = 'Cheque Troco'")
        Sql.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        Sql.AppendLine("")
        ' A second location for report 310 with its own description, guarded the same way as the
        ' first.
        Sql.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 310 And Ds_LocalRelatorio ='ChequeTrocoInterno')")
        Sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Relatorio")
        Sql.AppendLine("           ,Ds_LocalRelatorio")
        Sql.AppendLine("           ,Ds_Relatorio")
        Sql.AppendLine("           ,Ic_UtilizadoSistema01")
        Sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        Sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("           310,'ChequeTrocoInterno','Impressão cheque Troco',1,1")
        Sql.AppendLine("FROM       EmpresaUsuaria")
        Sql.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Cd_Relatorio = 310")
        Sql.AppendLine("                    And Ds_LocalRelatorio = 'ChequeTrocoInterno'")
        Sql.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        Sql.AppendLine("")
        ' No WHERE clause, so every Parametro row gets 1649, and this runs again each time the
        ' script runs.
        Sql.AppendLine("UpDate Parametro")
        Sql.AppendLine("Set No_VersaoMinimaPermitidaRetGerencial = 1649")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Inserts usage-conditions record 1 for company 1 when absent, holding the statutory
    ''' correction-letter text.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte3SQL() As String
        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("If Not Exists(Select * From CondicaoDeUsoCorrecaoCte Where Cd_CondecaoDeUsoCorrecaoCte = 1)")
        Sql.AppendLine("INSERT INTO CondicaoDeUsoCorrecaoCte(Cd_PessoaUsuaria, Cd_CondecaoDeUsoCorrecaoCte, Ds_CondicaoDeUsoCorrecaoCte, Ic_Sincronizado)")
        ' The quoted literal spans several AppendLine calls, so the line breaks between them
        ' become part of the stored text; the text appears twice, first with accents and then
        ' without.
        Sql.AppendLine("VALUES(1, 1,'Condições de uso da Carta de Correção,informar a literal: A Carta de Correção é disciplinada pelo Art. 58-B do CONVÊNIO/SINIEF 06/89: Fica permitida a utilização de carta de correção,")
        Sql.AppendLine("para regularização de erro ocorrido na emissão de documentos fiscais relativos à prestação de serviço de transporte, desde que o erro não esteja relacionado com: I - as")
        Sql.AppendLine("variáveis que determinam o valor do imposto tais como: base de cálculo, alíquota, diferença de preço, quantidade, Valor da prestação;II - a correção de dados cadastrais que implique mudança do")
        Sql.AppendLine("emitente, tomador, remetente ou do destinatário;III - a data de emissão ou de saída. Ou A Carta de Correcao e disciplinada pelo Art. 58-B do CONVENIO/SINIEF 06/89: Fica permitida a utilizacao de carta de correcao,")
        Sql.AppendLine("para regularizacao de erro ocorrido na emissao de documentos fiscais relativos a prestacao de servico de transporte, desde que o erro nao esteja relacionado com: I - as variaveis que determinam o valor do imposto")
        Sql.AppendLine("tais como: base de calculo, aliquota, diferenca de preco, quantidade, Valor da prestacao;II - a correcao de dados cadastrais que implique mudanca Do emitente, tomador, remetente ou do")
        Sql.AppendLine("destinatario;III - a data de emissao ou de saida.',0)")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' First step of the ExtratoOFX rebuild: keeps a copy of its rows, then removes the
    ''' LanCcBancaria link and the table itself.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte5SQL() As String
        Dim Sql As New System.Text.StringBuilder

        ' SELECT INTO creates TempExtratoOFX, so this fails if that table already exists; part 7
        ' drops it at the end of the sequence.
        Sql.AppendLine("SELECT *")
        Sql.AppendLine("INTO  TempExtratoOFX")
        Sql.AppendLine("FROM ExtratoOFX")
        Sql.AppendLine("")
        ' The index has Cd_ExtratoOFX as a key column, so it is dropped before the column, because
        ' SQL Server refuses to drop a column an index still uses.
        Sql.AppendLine("If EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF4LanCcBancaria')")
        Sql.AppendLine("DROP Index XIF4LanCcBancaria ON LanCcBancaria")
        Sql.AppendLine("")
        Sql.AppendLine("If EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'LanCcBancaria' And COLUMN_NAME = 'Cd_ExtratoOFX')")
        Sql.AppendLine("ALTER TABLE LanCcBancaria")
        Sql.AppendLine("DROP COLUMN Cd_ExtratoOFX")
        ' An If governs only the next statement, so this DROP TABLE runs whether or not the column
        ' existed.
        Sql.AppendLine("DROP TABLE ExtratoOFX")
        Sql.AppendLine("")


        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Second step: recreates ExtratoOFX with a composite primary key, indexes and foreign keys,
    ''' then restores the nullable Cd_ExtratoOFX column on LanCcBancaria with its index and foreign
    ''' key.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte6SQL() As String
        Dim Sql As New System.Text.StringBuilder

        ' Existence is tested through INFORMATION_SCHEMA.COLUMNS by table name, which finds any
        ' table with at least one column under that name.
        Sql.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'ExtratoOFX')")
        Sql.AppendLine("CREATE TABLE ExtratoOFX( ")
        Sql.AppendLine("	Cd_PessoaUsuaria     int  NOT NULL ,")
        Sql.AppendLine("	Cd_ExtratoOFX        bigint NOT NULL ,")
        Sql.AppendLine("	Cd_Banco             smallint  NOT NULL ,")
        Sql.AppendLine("	Cd_Agencia           smallint  NOT NULL ,")
        Sql.AppendLine("	Cd_Conta             int  NOT NULL ,")
        Sql.AppendLine("	Ds_TipoTransacao     varchar(15)  NULL ,")
        Sql.AppendLine("	Dt_Transacao         datetime  NOT NULL ,")
        Sql.AppendLine("	Vl_Transacao         decimal(10,2)  NOT NULL ,")
        Sql.AppendLine("	Ds_IdentificacaoTransacao varchar(150)  NOT NULL ,")
        Sql.AppendLine("	No_Documento         bigint  NULL ,")
        Sql.AppendLine("	Ds_Historico         varchar(200)  NULL )")
        Sql.AppendLine("")
        ' The primary key check is limited to the dbo schema, while the table and index checks
        ' elsewhere match by name only.
        Sql.AppendLine("If Not EXISTS(SELECT * FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS")
        Sql.AppendLine("                   WHERE  CONSTRAINT_TYPE = 'PRIMARY KEY' AND TABLE_NAME = 'ExtratoOFX'")
        Sql.AppendLine("                          And TABLE_SCHEMA ='dbo')")
        Sql.AppendLine("BEGIN")
        Sql.AppendLine("    ALTER TABLE ExtratoOFX")
        Sql.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_ExtratoOFX ASC)")
        Sql.AppendLine("End")
        Sql.AppendLine("")
        ' Index XIF1 covers the four columns of the ConBan foreign key added below, and XIF2
        ' covers the company column alone.
        Sql.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF1ExtratoOFX')")
        Sql.AppendLine("CREATE INDEX XIF1ExtratoOFX ON ExtratoOFX( ")
        Sql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        Sql.AppendLine("	Cd_Banco              ASC,")
        Sql.AppendLine("	Cd_Agencia            ASC,")
        Sql.AppendLine("	Cd_Conta              ASC)")
        Sql.AppendLine("")
        Sql.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF2ExtratoOFX')")
        Sql.AppendLine("CREATE INDEX XIF2ExtratoOFX ON ExtratoOFX( ")
        Sql.AppendLine("	Cd_PessoaUsuaria      ASC)")
        Sql.AppendLine("")
        ' These foreign keys have no existence check, so each run of this script adds another
        ' constraint.
        Sql.AppendLine("ALTER TABLE ExtratoOFX")
        Sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_Banco,Cd_Agencia,Cd_Conta) REFERENCES ConBan(Cd_PessoaUsuaria,Cd_Banco,Cd_Agencia,Cd_Conta)")
        Sql.AppendLine("")
        Sql.AppendLine("ALTER TABLE ExtratoOFX")
        Sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria)")
        Sql.AppendLine("")
        ' The column comes back with NULL on every existing LanCcBancaria row, since part 5
        ' dropped it with its values.
        Sql.AppendLine("If Not Exists(Select * From  INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'LanCcBancaria' And COLUMN_NAME ='Cd_ExtratoOFX')")
        Sql.AppendLine("ALTER TABLE LanCcBancaria")
        Sql.AppendLine("    ADD Cd_ExtratoOFX bigint  NULL")
        Sql.AppendLine("")
        Sql.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF4LanCcBancaria')")
        Sql.AppendLine("CREATE INDEX XIF4LanCcBancaria ON LanCcBancaria( ")
        Sql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        Sql.AppendLine("	Cd_ExtratoOFX         ASC)")
        Sql.AppendLine("")
        ' References the composite primary key created above, so ExtratoOFX and its key must exist
        ' before this statement.
        Sql.AppendLine("ALTER TABLE LanCcBancaria")
        Sql.AppendLine("	ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ExtratoOFX) REFERENCES ExtratoOFX(Cd_PessoaUsuaria,Cd_ExtratoOFX)")
        Sql.AppendLine("")


        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Third step: restores the saved rows, seeds the ExtratoOFX sequencer when missing and drops
    ''' the temporary copy.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1649Parte7SQL() As String
        Dim Sql As New System.Text.StringBuilder

        ' The insert matches columns by position, so the rebuilt table must keep the same column
        ' count and order as the one copied in part 5.
        Sql.AppendLine("Insert Into ExtratoOFX")
        Sql.AppendLine("Select *")
        Sql.AppendLine("From   TempExtratoOFX")
        Sql.AppendLine("")
        Sql.AppendLine("If Not Exists(Select * From SequenciadorGeral Where Nm_Atributo = 'Cd_ExtratoOFX')")
        Sql.AppendLine("INSERT INTO SequenciadorGeral (Nm_Atributo, No_Sequencial, Ic_Sincronizado, No_Atualizacao, No_BDFezAtualizacao)")
        ' Seeds the next code as the highest restored code plus one; with a highest code of 57 it
        ' stores 58, and with an empty table Max is NULL, IsNull turns it into 0 and the seed is
        ' 1.
        Sql.AppendLine("VALUES('Cd_ExtratoOFX',IsNull((SELECT IsNull(Max(Cd_ExtratoOFX),0) + 1 FROM ExtratoOFX),1),0,0,0)")
        Sql.AppendLine("")
        ' Dropped only after the copy and the seed, which both read from the restored data.
        Sql.AppendLine("If Exists(Select * From INFORMATION_SCHEMA.COLUMNS  Where TABLE_NAME = 'TempExtratoOFX')")
        Sql.AppendLine("DROP TABLE TempExtratoOFX")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Sets the sale progress code to 3 on type 104 notes whose NF-e status is nonzero and that are
    ''' not at 3 already; the last condition makes a rerun touch no rows.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte1SQL() As String
        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("UpDate NotaSaida")
        Sql.AppendLine("Set    No_AndamentoVenda =").Append(3)
        Sql.AppendLine("Where  No_StatusNFe <> 0")
        Sql.AppendLine("       And Cd_TipoNF = 104")
        Sql.AppendLine("       And No_AndamentoVenda <> 3")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Renames a report display location, rewords the description of report 305, and registers
    ''' report 311 per company under two locations.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte2SQL() As String
        Dim Sql As New System.Text.StringBuilder

        ' This rename covers rows of every report, and runs before the 311 inserts, so existing
        ' and new entries share the name 'Conciliacao'.
        Sql.AppendLine("Update LocalRelatorioMostrado")
        Sql.AppendLine("set    Ds_LocalRelatorio = 'Conciliacao'")
        Sql.AppendLine("where  Ds_LocalRelatorio = 'Conciliacao Vendas'")
        Sql.AppendLine("")
        Sql.AppendLine("Update LocalRelatorioMostrado")
        Sql.AppendLine("set    Ds_Relatorio = 'Conciliação venda cartão (venda caixa X extrato eletronico + fechamento cartão)'")
        Sql.AppendLine("where  Cd_Relatorio = 305")
        Sql.AppendLine("")
        Sql.AppendLine("If Not Exists(Select * From  Relatorio Where Cd_Relatorio = 311)")
        Sql.AppendLine("INSERT INTO Relatorio")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Relatorio")
        Sql.AppendLine("           ,Cd_FiltroRelatorio")
        Sql.AppendLine("           ,Nm_ArquivoRelatorio")
        Sql.AppendLine("           ,Ds_Agrupamento")
        Sql.AppendLine("           ,Ds_Aplicacao")
        Sql.AppendLine("           ,Ic_Ativo")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,No_Atualizacao")
        Sql.AppendLine("           ,No_BDFezAtualizacao")
        Sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
        Sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
        Sql.AppendLine("           ,Ic_ExigirSincronizacao")
        Sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
        Sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
        Sql.AppendLine("           ,Ds_CampoFiltroNaoAtribuirParametro)")
        Sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        ' Positional values for report 311: filter 1, the .rpt file, grouping '-', no description,
        ' active, not synchronized, and 'DtInicial,DtFinal' as both the disabled and the mandatory
        ' filter-field lists.
        Sql.AppendLine("           311,1,'RelRecebivelCartao.rpt','-',NULL,1,0,NULL,0,0,0,0,'DtInicial,DtFinal','DtInicial,DtFinal',NULL")
        Sql.AppendLine("FROM       EmpresaUsuaria")
        Sql.AppendLine("           LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Cd_Relatorio = 311")
        Sql.AppendLine(" WHERE      Relatorio.Cd_Relatorio IS NULL")
        Sql.AppendLine("")
        ' Checks for report 311 under the name set by the rename above, so the rename must run
        ' first for this guard to see renamed rows.
        Sql.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 311 And Ds_LocalRelatorio ='Conciliacao')")
        Sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Relatorio")
        Sql.AppendLine("           ,Ds_LocalRelatorio")
        Sql.AppendLine("           ,Ds_Relatorio")
        Sql.AppendLine("           ,Ic_UtilizadoSistema01")
        Sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        Sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("           311,'Conciliacao','Conciliação recebimento cartão',1,1")
        Sql.AppendLine("FROM       EmpresaUsuaria")
        Sql.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Cd_Relatorio = 311")
        Sql.AppendLine("                    And Ds_LocalRelatorio = 'Conciliacao'")
        Sql.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        Sql.AppendLine("")
        ' Second location for report 311 under an internal name, with the same description as the
        ' first.
        Sql.AppendLine("If Not Exists(Select * From  LocalRelatorioMostrado Where Cd_Relatorio = 311 And Ds_LocalRelatorio ='ConciliacaoRecebimentosInterno')")
        Sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
        Sql.AppendLine("           (Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Relatorio")
        Sql.AppendLine("           ,Ds_LocalRelatorio")
        Sql.AppendLine("           ,Ds_Relatorio")
        Sql.AppendLine("           ,Ic_UtilizadoSistema01")
        Sql.AppendLine("           ,Ic_UtilizadoSistema05)")
        Sql.AppendLine("SELECT     EmpresaUsuaria.Cd_PessoaUsuaria,")
        Sql.AppendLine("           311,'ConciliacaoRecebimentosInterno','Conciliação recebimento cartão',1,1")
        Sql.AppendLine("FROM       EmpresaUsuaria")
        Sql.AppendLine("           LEFT JOIN LocalRelatorioMostrado ON LocalRelatorioMostrado.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        Sql.AppendLine("                     And Cd_Relatorio = 311")
        Sql.AppendLine("		     And Ds_LocalRelatorio ='ConciliacaoRecebimentosInterno'")
        Sql.AppendLine(" WHERE      LocalRelatorioMostrado.Cd_Relatorio IS NULL")
        Sql.AppendLine("")


        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Links CTe to ContaAReceber: adds the nullable column, indexes it with the company code, and
    ''' adds a composite foreign key.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1651Parte3SQL() As String
        Dim Sql As New System.Text.StringBuilder

        Sql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'CTe' And  COLUMN_NAME = 'Cd_ContaAReceber')")
        Sql.AppendLine("ALTER TABLE CTe")
        Sql.AppendLine("ADD Cd_ContaAReceber int NULL")
        Sql.AppendLine("")
        ' The index name is checked in SYS.SYSINDEXES across all tables, not for CTe alone.
        Sql.AppendLine("If Not EXISTS(SELECT NULL FROM SYS.SYSINDEXES WHERE NAME = 'XIF12CTe')")
        Sql.AppendLine("CREATE INDEX XIF12CTe ON CTe (")
        Sql.AppendLine("	Cd_PessoaUsuaria      ASC,")
        Sql.AppendLine("	Cd_ContaAReceber      ASC)")
        Sql.AppendLine("")
        ' No existence check, so each run adds another foreign key; the referenced composite key
        ' must exist in ContaAReceber.
        Sql.AppendLine("ALTER TABLE CTe")
        Sql.AppendLine("ADD  FOREIGN KEY (Cd_PessoaUsuaria,Cd_ContaAReceber) REFERENCES ContaAReceber(Cd_PessoaUsuaria,Cd_ContaAReceber)")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

#End Region

End Class
