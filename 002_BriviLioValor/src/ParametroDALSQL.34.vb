' Builds the T-SQL batches that bring the database up to later structure levels, returning them as
' plain strings: report registrations, the TrocaDeCheque table with its synchronization triggers,
' a vehicle view, a client view, and small column and data adjustments. Each shared function only
' assembles text in a StringBuilder and returns it, so the caller decides when and in what order
' the batches run. Many statements are wrapped in IF EXISTS or IF NOT EXISTS guards so a second
' run adds nothing. CREATE TRIGGER, CREATE VIEW and ALTER VIEW each sit alone in their own
' function because SQL Server requires such a statement to be the only one in its batch. The order
' matters: TrocaDeCheque must exist before its triggers are created, and vVeiculo is dropped
' before it is created again.
Partial Friend Class ParametroDALSQL

#Region "Métodos auxiliares"

#Region "_obterComandoAtualizarEstruturaDoBancoParaVersao"

	''' <summary>
	''' Returns one batch that registers reports 141 and 260 for Cd_PessoaUsuaria 1, lists four
	''' reports under display locations, and adjusts existing report rows. The inserts are guarded
	''' and the updates write constant values, so running the batch twice gives the same end state.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1519Parte3SQL() As String
		Dim sql As New System.Text.StringBuilder

		' The NOT EXISTS guard is keyed on the same pair the insert writes (user 1, report 141),
		' so a repeat run skips the insert instead of adding a duplicate row.
		sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 141)")
		sql.AppendLine("INSERT INTO Relatorio")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_Relatorio")
		sql.AppendLine("           ,Cd_FiltroRelatorio")
		sql.AppendLine("           ,Nm_ArquivoRelatorio")
		sql.AppendLine("           ,Ds_Agrupamento")
		sql.AppendLine("           ,Ds_Aplicacao")
		sql.AppendLine("           ,Ic_Ativo")
		sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
		sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
		sql.AppendLine("           ,Ic_ExigirSincronizacao")
		sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
		sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
		sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
		sql.AppendLine("VALUES")
		' Values map to the column list by position: filter 28, file
		' RelIdentificacaoDoCliente.rpt, grouping '-', Ds_Aplicacao NULL, Ic_Ativo 1,
		' No_ExecutarAntesChamadaRelatorio 0, the two flags NULL. The same four filter names are
		' then given as both the disabled list and the not-assigned list, and the mandatory list
		' is NULL.
		sql.AppendLine("	      (1,141,28,'RelIdentificacaoDoCliente.rpt', '-',NULL,1,0,NULL,NULL,'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo',NULL,'DtInicial,DtFinal,IcMostrarVendaAcertada,IcMostrarVendaAPrazo')")
		sql.AppendLine("")
		sql.AppendLine("IF NOT Exists(SELECT * FROM Relatorio WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 260)")
		sql.AppendLine("INSERT INTO Relatorio")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_Relatorio")
		sql.AppendLine("           ,Cd_FiltroRelatorio")
		sql.AppendLine("           ,Nm_ArquivoRelatorio")
		sql.AppendLine("           ,Ds_Agrupamento")
		sql.AppendLine("           ,Ds_Aplicacao")
		sql.AppendLine("           ,Ic_Ativo")
		sql.AppendLine("           ,No_ExecutarAntesChamadaRelatorio")
		sql.AppendLine("           ,Ic_AlertarSobreFechamentoDiarioAtrasado")
		sql.AppendLine("           ,Ic_ExigirSincronizacao")
		sql.AppendLine("           ,Ds_CamposFiltrosDesabilitar")
		sql.AppendLine("           ,Ds_CamposFiltrosObrigatorio")
		sql.AppendLine("		   ,Ds_CampoFiltroNaoAtribuirParametro)")
		sql.AppendLine("VALUES")
		' For report 260 the layout differs from 141: filter 1, no disabled or not-assigned
		' fields, and 'DtInicial,DtFinal' in the mandatory-fields column.
		sql.AppendLine("	      (1,260,1,'RelRecebimento18.rpt','-',NULL,1,0,NULL,NULL,NULL,'DtInicial,DtFinal',NULL)")
		sql.AppendLine("")
		sql.AppendLine("--INSET TABELA LOCALRELATORIOMOSTRADO")
		' Each LocalRelatorioMostrado guard also tests Ds_LocalRelatorio, so the same report code
		' can appear once per display location. Here 141 goes under 'ClienteInterno' with flag 1
		' for Ic_UtilizadoSistema01 and 0 for Ic_UtilizadoSistema05.
		sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 141 And Ds_LocalRelatorio = 'ClienteInterno')")
		sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_Relatorio")
		sql.AppendLine("           ,Ds_LocalRelatorio")
		sql.AppendLine("           ,Ds_Relatorio")
		sql.AppendLine("           ,Ic_UtilizadoSistema01")
		sql.AppendLine("           ,Ic_UtilizadoSistema05)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (1,141,'ClienteInterno','Identificação do cliente',1,0)")
		sql.AppendLine("")
		' Report codes 255 and 266 are not inserted into Relatorio by this batch, so these display
		' rows rely on those report rows being created somewhere else.
		sql.AppendLine("iF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 255 And Ds_LocalRelatorio = 'ClienteInterno')")
		sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_Relatorio")
		sql.AppendLine("           ,Ds_LocalRelatorio")
		sql.AppendLine("           ,Ds_Relatorio")
		sql.AppendLine("           ,Ic_UtilizadoSistema01")
		sql.AppendLine("           ,Ic_UtilizadoSistema05)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (1,255,'ClienteInterno','Recebimentos de contas (TODOS), por período de recebimento',1,0)")
		sql.AppendLine("")
		sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 260 And Ds_LocalRelatorio = 'Nota fiscal de saida')")
		sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_Relatorio")
		sql.AppendLine("           ,Ds_LocalRelatorio")
		sql.AppendLine("           ,Ds_Relatorio")
		sql.AppendLine("           ,Ic_UtilizadoSistema01")
		sql.AppendLine("           ,Ic_UtilizadoSistema05)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (1,260,'Nota fiscal de saida','Notas de saída somada por tipo de recebimento, por período de emissão, totalizado por dia',1,0)")
		sql.AppendLine("")
		sql.AppendLine("IF NOT Exists(SELECT * FROM LocalRelatorioMostrado WHERE Cd_PessoaUsuaria = 1 And Cd_Relatorio = 266 And Ds_LocalRelatorio = 'ClienteInterno')")
		sql.AppendLine("INSERT INTO LocalRelatorioMostrado")
		sql.AppendLine("           (Cd_PessoaUsuaria")
		sql.AppendLine("           ,Cd_Relatorio")
		sql.AppendLine("           ,Ds_LocalRelatorio")
		sql.AppendLine("           ,Ds_Relatorio")
		sql.AppendLine("           ,Ic_UtilizadoSistema01")
		sql.AppendLine("           ,Ic_UtilizadoSistema05)")
		sql.AppendLine("VALUES")
		sql.AppendLine("           (1,266,'ClienteInterno','Margem de Contribuição,por período de emissão',1,0)")
		sql.AppendLine("")
		' Unlike the inserts above, this update filters only by report code, so it sets the flag
		' for reports 265, 266 and 274 on every Cd_PessoaUsuaria, not just user 1.
		sql.AppendLine("UPDATE Relatorio")
		sql.AppendLine("SET    No_ExecutarAntesChamadaRelatorio = 1")
		sql.AppendLine("where  Cd_Relatorio in (265,266,274)")
		sql.AppendLine("")
		' Report 188 gets a new file name and grouping text in Relatorio, and the statement that
		' follows changes its location and description text in LocalRelatorioMostrado, again for
		' every user row with that code.
		sql.AppendLine("UPDATE RELATORIO")
		sql.AppendLine("SET    Nm_ArquivoRelatorio = 'RelRecebimento9.rpt',")
		sql.AppendLine("       Ds_Agrupamento = 'Data de abertura do caixa'")
		sql.AppendLine("WHERE  Cd_Relatorio = 188")
		sql.AppendLine("")
		sql.AppendLine("UPDATE LocalRelatorioMostrado")
		sql.AppendLine("SET    Ds_LocalRelatorio = 'Recebimento',")
		sql.AppendLine("       Ds_Relatorio = 'Recebimentos,por periodo de abertura do caixa'")
		sql.AppendLine("WHERE  Cd_Relatorio = 188")
		sql.AppendLine("")

		Return sql.ToString
	End Function

	''' <summary>
	''' Returns one batch that creates the TrocaDeCheque table with its keys and indexes if it is
	''' missing, then seeds two SequenciadorGeral counters. This must run before Parte3 and Parte4,
	''' whose triggers attach to this table.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte2SQL() As String
			Dim sql As New System.Text.StringBuilder

			' The table, primary key, indexes and foreign keys all sit in one BEGIN...END block
			' under this test, so they are created together only on the run that first finds the
			' table missing.
			sql.AppendLine("IF NOT (EXISTS (SELECT * FROM   INFORMATION_SCHEMA.TABLES WHERE  TABLE_NAME = 'TrocaDeCheque'))")
			sql.AppendLine("BEGIN")
			sql.AppendLine("   CREATE TABLE TrocaDeCheque ( ")
			sql.AppendLine("   	Cd_PessoaUsuaria     int  NOT NULL ,")
			sql.AppendLine("   	Cd_TrocaDeCheque     integer  NOT NULL ,")
			sql.AppendLine("   	Dt_TrocaDeCheque     datetime  NOT NULL ,")
			sql.AppendLine("   	No_RecebimentoCheque int  NOT NULL ,")
			sql.AppendLine("   	No_LancamentoCaixaGeral int  NOT NULL ,")
			sql.AppendLine("   	Ic_Sincronizado      char(18)  NULL )")
			sql.AppendLine("")
			sql.AppendLine("    ALTER TABLE TrocaDeCheque")
			' The primary key is the pair (Cd_PessoaUsuaria, Cd_TrocaDeCheque). The triggers build
			' their Ds_Chave text from exactly these two columns, joined with ';'.
			sql.AppendLine("	ADD  PRIMARY KEY (Cd_PessoaUsuaria ASC,Cd_TrocaDeCheque ASC)")
			sql.AppendLine("   ")
			sql.AppendLine("   CREATE INDEX XIF1TrocaDeCheque ON TrocaDeCheque( ")
			sql.AppendLine("   	Cd_PessoaUsuaria      ASC) ")
			sql.AppendLine("   ")
			sql.AppendLine("   CREATE INDEX XIF2TrocaDeCheque ON TrocaDeCheque( ")
			sql.AppendLine("   	Cd_PessoaUsuaria      ASC,")
			sql.AppendLine("   	No_RecebimentoCheque  ASC) ")
			sql.AppendLine("   	")
			sql.AppendLine("   CREATE INDEX XIF4TrocaDeCheque ON TrocaDeCheque( ")
			sql.AppendLine("   	Cd_PessoaUsuaria      ASC,")
			sql.AppendLine("   	No_LancamentoCaixaGeral  ASC) ")
			sql.AppendLine("   	")
			' The three foreign keys tie each row to its EmpresaUsuaria, to a Recebimento through
			' No_RecebimentoCheque, and to a LanCaixaGeral entry. All three parent tables must
			' already exist for this block to succeed.
			sql.AppendLine("   ALTER TABLE TrocaDeCheque")
			sql.AppendLine("   	ADD  FOREIGN KEY (Cd_PessoaUsuaria) REFERENCES EmpresaUsuaria(Cd_PessoaUsuaria) ")
			sql.AppendLine("   ")
			sql.AppendLine("   ALTER TABLE TrocaDeCheque")
			sql.AppendLine("   	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_RecebimentoCheque) REFERENCES Recebimento(Cd_PessoaUsuaria,No_Recebimento)")
			sql.AppendLine("   ")
			sql.AppendLine("   ALTER TABLE TrocaDeCheque")
			sql.AppendLine("   	ADD  FOREIGN KEY (Cd_PessoaUsuaria,No_LancamentoCaixaGeral) REFERENCES LanCaixaGeral(Cd_PessoaUsuaria,No_LancamentoCaixaGeral)")
			sql.AppendLine("END")
			' The insert has no column list, so the five values fill SequenciadorGeral's columns
			' in table order. The guard on Nm_Atributo keeps each counter name from being seeded
			' twice.
			sql.AppendLine("If Not Exists(Select * From SequenciadorGeral Where  Nm_Atributo = 'Cd_Cartao')")
			sql.AppendLine("Insert Into SequenciadorGeral Values('Cd_Cartao',1,0,0,0)")
			sql.AppendLine("")

			sql.AppendLine("If Not Exists(Select * From SequenciadorGeral Where  Nm_Atributo = 'Cd_ComboProduto')")
			sql.AppendLine("Insert Into SequenciadorGeral Values('Cd_ComboProduto',1,0,0,0)")
			sql.AppendLine("")

			Return sql.ToString
	End Function

	''' <summary>
	''' Returns the CREATE TRIGGER batch for deletions on TrocaDeCheque. It must run as its own
	''' batch, after Parte2 has created the table, and it has no existence guard of its own.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte3SQL() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("CREATE TRIGGER TriggerTrocaDeCheque_E")
		sql.AppendLine("   ON  TrocaDeCheque")
		sql.AppendLine("   AFTER DELETE")
		sql.AppendLine("AS")
		sql.AppendLine("   DECLARE @QtLinhas int")
		sql.AppendLine("   BEGIN")
		' @QtLinhas holds the number of deleted rows. At the end it advances the shared
		' Id_Sincronizacao counter by that amount.
		sql.AppendLine("      SET @QtLinhas = (SELECT COUNT(*) FROM deleted)")
		sql.AppendLine("      BEGIN")
		sql.AppendLine("         INSERT INTO Sincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
		' Ids are the current counter plus each row's position in key order. For example, with
		' No_Sequencial at 100 and three rows deleted, the rows get 101, 102 and 103, and the
		' final UPDATE moves the counter to 103.
		sql.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TrocaDeCheque) As Id_Sincronizacao,")
		sql.AppendLine("                 'E' As Ds_Evento, ")
		sql.AppendLine("                 'TrocaDeCheque' As Nm_Tabela,")
		sql.AppendLine("                 CONVERT(VarChar, deleted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, deleted.Cd_TrocaDeCheque) As Ds_Chave,")
		' INSERT...SELECT matches columns by position, so this value lands in Hr_Sincronizacao
		' whatever its alias says.
		sql.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
		sql.AppendLine("                 System_User As Nm_UsuarioDB,")
		sql.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
		sql.AppendLine("         FROM    deleted")
		' Nothing is recorded when the session login is the one named here, or when Parametro has
		' no row or a NULL or zero Ic_UtilizaSinconizacaoDoBancoDeDados, because IsNull turns
		' those cases into 0.
		sql.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
		sql.AppendLine("         ")
		' LogSincronizacao gets the same rows, ids and filter as Sincronizacao, so the two tables
		' record each deletion under matching ids.
		sql.AppendLine("         INSERT INTO LogSincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
		sql.AppendLine("         SELECT Distinct")
		sql.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TrocaDeCheque) As Id_Sincronizacao,")
		sql.AppendLine("                 'E' As Ds_Evento, ")
		sql.AppendLine("                 'TrocaDeCheque' As Nm_Tabela,")
		sql.AppendLine("                 CONVERT(VarChar, deleted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, deleted.Cd_TrocaDeCheque) As Ds_Chave,")
		sql.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
		sql.AppendLine("                 System_User As Nm_UsuarioDB,")
		sql.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
		sql.AppendLine("         FROM    deleted")
		sql.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
		sql.AppendLine("         ")
		sql.AppendLine("         --Incrementa o campo Id_Sincronizacao na tabela SequenciadorGeral          ")
		' The counter update repeats the login and Parametro filter, so the counter moves only
		' when rows were actually eligible to be recorded.
		sql.AppendLine("         UPDATE SequenciadorGeral")
		sql.AppendLine("         SET    No_Sequencial = No_Sequencial + @QtLinhas")
		sql.AppendLine("         WHERE  Nm_Atributo = 'Id_Sincronizacao'")
		sql.AppendLine("                And  (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
		sql.AppendLine("      END")
		sql.AppendLine("   END")
		sql.AppendLine("")
		sql.AppendLine("")

		Return sql.ToString
	End Function

	''' <summary>
	''' Returns the CREATE TRIGGER batch for inserts and updates on TrocaDeCheque. Like Parte3, it
	''' must run alone, after the table exists. Every change is recorded under event 'AI', with the
	''' id scheme and filters of the delete trigger.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte4SQL() As String
		Dim sql As New System.Text.StringBuilder

		' One trigger covers both UPDATE and INSERT. During an update, the inserted pseudo-table
		' holds the new row values, so both events produce the same kind of record.
		sql.AppendLine("CREATE TRIGGER TriggerTrocaDeCheque_AI")
		sql.AppendLine("   ON  TrocaDeCheque")
		sql.AppendLine("   AFTER UPDATE,INSERT")
		sql.AppendLine("AS")
		sql.AppendLine("   DECLARE @QtLinhas int")
		sql.AppendLine("   BEGIN")
		' The count comes from all of inserted, before the duplicate filter below. So the counter
		' advances by every changed row, even those the filter keeps out of Sincronizacao.
		sql.AppendLine("      SET @QtLinhas = (SELECT COUNT(*) FROM inserted)")
		sql.AppendLine("      BEGIN")
		sql.AppendLine("         INSERT INTO Sincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
		sql.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TrocaDeCheque) As Id_Sincronizacao,")
		sql.AppendLine("                 'AI' As Ds_Evento, ")
		sql.AppendLine("                 'TrocaDeCheque' As Nm_Tabela,")
		sql.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TrocaDeCheque) As Ds_Chave,")
		sql.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
		sql.AppendLine("                 System_User As Nm_UsuarioDB,")
		sql.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
		sql.AppendLine("         FROM    Inserted")
		sql.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
		' A row is queued in Sincronizacao only if its key has no pending 'AI' entry yet, or if an
		' 'E' entry exists for it. Repeated edits to a row already queued therefore add no second
		' entry unless a deletion was recorded.
		sql.AppendLine("                 And ((NOT EXISTS(SELECT B.* FROM Sincronizacao As B WHERE B.Ds_Evento = 'AI' And B.Nm_Tabela = 'TrocaDeCheque' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TrocaDeCheque)))")
		sql.AppendLine("                       Or EXISTS(SELECT B.* FROM Sincronizacao As B WHERE B.Ds_Evento = 'E'  And B.Nm_Tabela = 'TrocaDeCheque' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TrocaDeCheque)))")
		sql.AppendLine("         ")
		' The log insert lacks the pending-entry filter, so every changed row is logged. With
		' counter 100 and three updated rows, one already pending, Sincronizacao receives 101 and
		' 102 for the two kept rows while the log receives 101 to 103 in key order, so the same
		' key can carry different ids in the two tables.
		sql.AppendLine("         INSERT INTO LogSincronizacao (Id_Sincronizacao,Ds_Evento,Nm_Tabela,Ds_Chave,Hr_Sincronizacao,Nm_UsuarioDB,No_BinaryChecksum)")
		sql.AppendLine("         SELECT  Distinct")
		sql.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Sincronizacao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TrocaDeCheque) As Id_Sincronizacao,")
		sql.AppendLine("                 'AI' As Ds_Evento, ")
		sql.AppendLine("                 'TrocaDeCheque' As Nm_Tabela,")
		sql.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TrocaDeCheque) As Ds_Chave,")
		sql.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro,")
		sql.AppendLine("                 System_User As Nm_UsuarioDB,")
		sql.AppendLine("                 BINARY_CHECKSUM (*) As No_BinaryChecksum")
		sql.AppendLine("         FROM    Inserted")
		sql.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
		sql.AppendLine("         ")
		sql.AppendLine("         --Incrementa o campo Id_Sincronizacao na tabela SequenciadorGeral          ")
		' Moves the counter past every id handed out above, using @QtLinhas taken from the whole
		' inserted set.
		sql.AppendLine("         UPDATE  SequenciadorGeral")
		sql.AppendLine("         SET     No_Sequencial = No_Sequencial + @QtLinhas")
		sql.AppendLine("         WHERE   Nm_Atributo = 'Id_Sincronizacao'")
		sql.AppendLine("                 And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
		sql.AppendLine("      END")
		sql.AppendLine("   END")
		sql.AppendLine("")

		Return sql.ToString
	End Function

	''' <summary>
	''' Returns a batch that drops two stored procedures if found, adds
	''' Usuario.Ds_VariavelDeAmbiente if absent, and flags certain TEF transactions. The 1521 Parte1
	''' batch repeats these statements, and its guards and filters make the repetition harmless.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1520Parte5SQL() As String
		Dim sql As New System.Text.StringBuilder

		' The existence test searches the definition text of any module in syscomments, not object
		' names, so it matches any stored definition containing this text.
		sql.AppendLine("If Exists(Select object_name(id) From syscomments where text Like '%TransacaoTEF_DeCupomFiscal_DePOSSITEF_AjustarAPartirDeExtratoTEF%')")
		sql.AppendLine("DROP PROCEDURE TransacaoTEF_DeCupomFiscal_DePOSSITEF_AjustarAPartirDeExtratoTEF")
		sql.AppendLine("")
		sql.AppendLine("If Exists(Select object_name(id) From syscomments where text Like 'TransacaoTEF_DeNFCe_DePOSSITEF_AjustarAPartirDeExtratoTEF')")
		sql.AppendLine("DROP PROCEDURE TransacaoTEF_DeNFCe_DePOSSITEF_AjustarAPartirDeExtratoTEF")
		sql.AppendLine("")
		' Checking INFORMATION_SCHEMA.COLUMNS first keeps the ALTER from failing when the column
		' is already there.
		sql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ds_VariavelDeAmbiente')")
		sql.AppendLine("Alter Table Usuario")
		sql.AppendLine("Add Ds_VariavelDeAmbiente Varchar(5000) NULL")
		sql.AppendLine("")
		' The IsNull(Ic_PreRecebimento,0) = 0 condition means rows already set to 1 are skipped,
		' so a second run updates nothing.
		sql.AppendLine("UPDATE TransacaoTEF")
		sql.AppendLine("SET    Ic_PreRecebimento = 1")
		sql.AppendLine("WHERE  No_AndamentoTransacaoTEF In (11, 12)")
		sql.AppendLine("       And Cd_Abastecimento Is NULL")
		sql.AppendLine("       And No_OrigemTransacao = 4")
		sql.AppendLine("       And IsNull(Ic_PreRecebimento,0) = 0")
		sql.AppendLine("")

		Return sql.ToString
	End Function

	''' <summary>
	''' Drops vVeiculo before Parte2 recreates it, then repeats the procedure drops, column addition
	''' and TEF update from 1520 Parte5. The drop has to run in an earlier batch because CREATE VIEW
	''' fails if the view still exists.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte1SQL() As String
		Dim sql As New System.Text.StringBuilder

		' The match is on definition text containing 'vVeiculo', so any module whose source
		' mentions that name triggers the DROP VIEW.
		sql.AppendLine("If Exists(Select object_name(id) From syscomments where text Like '%vVeiculo%')")
		sql.AppendLine("DROP VIEW vVeiculo")
		sql.AppendLine("")

		sql.AppendLine("If Exists(Select object_name(id) From syscomments where text Like '%TransacaoTEF_DeCupomFiscal_DePOSSITEF_AjustarAPartirDeExtratoTEF%')")
		sql.AppendLine("DROP PROCEDURE TransacaoTEF_DeCupomFiscal_DePOSSITEF_AjustarAPartirDeExtratoTEF")
		sql.AppendLine("")
		sql.AppendLine("If Exists(Select object_name(id) From syscomments where text Like 'TransacaoTEF_DeNFCe_DePOSSITEF_AjustarAPartirDeExtratoTEF')")
		sql.AppendLine("DROP PROCEDURE TransacaoTEF_DeNFCe_DePOSSITEF_AjustarAPartirDeExtratoTEF")
		sql.AppendLine("")
		sql.AppendLine("If Not Exists(Select * From INFORMATION_SCHEMA.COLUMNS Where TABLE_NAME = 'Usuario' And COLUMN_NAME = 'Ds_VariavelDeAmbiente')")
		sql.AppendLine("Alter Table Usuario")
		sql.AppendLine("Add Ds_VariavelDeAmbiente Varchar(5000) NULL")
		sql.AppendLine("")
		sql.AppendLine("UPDATE TransacaoTEF")
		sql.AppendLine("SET    Ic_PreRecebimento = 1")
		sql.AppendLine("WHERE  No_AndamentoTransacaoTEF In (11, 12)")
		sql.AppendLine("       And Cd_Abastecimento Is NULL")
		sql.AppendLine("       And No_OrigemTransacao = 4")
		sql.AppendLine("       And IsNull(Ic_PreRecebimento,0) = 0")

		Return sql.ToString
	End Function

	''' <summary>
	''' Returns the CREATE VIEW batch for vVeiculo. It assumes Parte1 has already removed any
	''' earlier version.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1521Parte2SQL() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("CREATE View vVeiculo As")
		' Id is a row number over code, user and client order, recomputed on every query, so a
		' given vehicle's Id can change when Veiculo rows are added or removed.
		sql.AppendLine("Select ROW_NUMBER() OVER(order by Veiculo.Cd_Veiculo,Veiculo.Cd_PessoaUsuaria,Veiculo.Cd_Cliente) Id,")
		sql.AppendLine("       Veiculo.Cd_Veiculo,")
		sql.AppendLine("       Veiculo.Cd_PessoaUsuaria,")
		sql.AppendLine("       Veiculo.Cd_Cliente,")
		sql.AppendLine("       Veiculo.No_SituacaoCredito,")
		' Credit status 2 reads 'LIBERADO' and 3 reads 'BLOQUEADO'. Any other code, including
		' NULL, falls to the Else branch and yields an empty text.
		sql.AppendLine("       Case Veiculo.No_SituacaoCredito")
		sql.AppendLine("            When 2 Then 'LIBERADO'")
		sql.AppendLine("            When 3 Then 'BLOQUEADO'")
		sql.AppendLine("            Else ''")
		sql.AppendLine("            End As Ds_SituacaoCredito,")
		sql.AppendLine("       Veiculo.Nm_Marca,")
		sql.AppendLine("       Veiculo.Nm_Cor,")
		sql.AppendLine("       Veiculo.Nm_IdCliente")
		sql.AppendLine("From   Veiculo")
		sql.AppendLine("")

		Return sql.ToString
	End Function

	''' <summary>
	''' Returns an ALTER VIEW batch, so vCliente must already exist. It redefines the view with
	''' bracketed column names that contain spaces, which queries must quote the same way.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte1SQL() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("ALTER View vCliente As")
		sql.AppendLine("SELECT UsuarioCliente.Cd_PessoaUsuaria As [Cod Empresa],")
		sql.AppendLine("       UsuarioCliente.Ds_Email As Email,")
		sql.AppendLine("       UsuarioCliente.Cd_Cliente As [Cod Cliente],")
		sql.AppendLine("       Pessoa.Nm_Pessoa As Cliente,")
		sql.AppendLine("	   Cliente.No_RestricaoDeVenda As [Cod Rest Venda]")
		sql.AppendLine("FROM   UsuarioCliente")
		' Both joins are INNER, so a UsuarioCliente row appears only when a matching Cliente row
		' exists for the same user and client, and a Pessoa row exists whose Cd_Pessoa equals the
		' client code.
		sql.AppendLine("       INNER JOIN Cliente ON Cliente.Cd_PessoaUsuaria = UsuarioCliente.Cd_PessoaUsuaria")
		sql.AppendLine("	              And Cliente.Cd_Cliente = UsuarioCliente.Cd_Cliente")
		sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = UsuarioCliente.Cd_Cliente")
		sql.AppendLine("")

		Return sql.ToString
	End Function

	''' <summary>
	''' Produces text identical to 1523 Parte1. Running it after Parte1 redefines vCliente with the
	''' same definition.
	''' </summary>
	Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1523Parte11SQL() As String
		Dim sql As New System.Text.StringBuilder

		sql.AppendLine("ALTER View vCliente As")
		sql.AppendLine("SELECT UsuarioCliente.Cd_PessoaUsuaria As [Cod Empresa],")
		sql.AppendLine("       UsuarioCliente.Ds_Email As Email,")
		sql.AppendLine("       UsuarioCliente.Cd_Cliente As [Cod Cliente],")
		sql.AppendLine("       Pessoa.Nm_Pessoa As Cliente,")
		sql.AppendLine("	   Cliente.No_RestricaoDeVenda As [Cod Rest Venda]")
		sql.AppendLine("FROM   UsuarioCliente")
		sql.AppendLine("       INNER JOIN Cliente ON Cliente.Cd_PessoaUsuaria = UsuarioCliente.Cd_PessoaUsuaria")
		sql.AppendLine("	              And Cliente.Cd_Cliente = UsuarioCliente.Cd_Cliente")
		sql.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = UsuarioCliente.Cd_Cliente")
		sql.AppendLine("")

		Return sql.ToString
	End Function

#End Region

#End Region

End Class
