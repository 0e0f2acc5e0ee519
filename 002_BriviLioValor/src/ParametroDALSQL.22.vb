' Builds T-SQL batch text for database upgrades to versions 1444, 1445, 1448 and 1457; each shared
' function fills a StringBuilder line by line and returns the script, and none of them runs
' anything. The 1444 to 1448 scripts add sequencer and report rows and adjust data. Version 1457
' is split into four strings. Parte1 adds columns and updates data. Parte2 to Parte4 each begin
' with CREATE TRIGGER, which SQL Server requires to be the first statement of its batch, so each
' of those strings has to be sent as a separate batch. The three NotaSaida triggers share one id
' counter, the SequenciadorGeral row named Id_Integracao, and each writes its events to Integracao
' and LogIntegracao.
Imports System.Text

Partial Class ParametroDALSQL

#Region "Criação/alteração de estruturas do banco"

    ''' <summary>
    ''' Returns the 1444 script: two SequenciadorGeral entries, then report 275 for companies in
    ''' EmpresaUsuaria that lack it. Every insert sits behind an existence test, so running the
    ''' script again adds no duplicate rows.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1444Sql() As String
        Dim str As New StringBuilder
        ' In T-SQL, IF without BEGIN/END governs only the next statement, so this test covers just
        ' the Cd_Cancelamento insert below it.
        str.AppendLine("If Not Exists (Select *")
        str.AppendLine("               From   SequenciadorGeral")
        str.AppendLine("			   Where  Nm_Atributo = 'Cd_Cancelamento')")
        ' The insert has no column list, so its five values fill the table's columns in their
        ' declared order. It fails if SequenciadorGeral does not have exactly five insertable
        ' columns.
        str.AppendLine("Insert Into SequenciadorGeral Values('Cd_Cancelamento',1,1,1,1)")
        str.AppendLine("")
        ' Same guarded insert as above, for the Cd_Inutilizacao entry; it is decided independently
        ' of the Cd_Cancelamento test.
        str.AppendLine("If Not Exists (Select *")
        str.AppendLine("               From   SequenciadorGeral")
        str.AppendLine("			   Where  Nm_Atributo = 'Cd_Inutilizacao')")
        str.AppendLine("Insert Into SequenciadorGeral Values('Cd_Inutilizacao',1,1,1,1)")
        str.AppendLine("")
        ' This outer test looks for report 275 under any company. With companies A, B and C and
        ' none of them holding 275, three rows are inserted. If A already has it, the test is
        ' false and B and C get nothing.
        str.AppendLine("If Not Exists (Select *")
        str.AppendLine("               From   Relatorio")
        str.AppendLine("			   Where  Cd_Relatorio = 275)")
        str.AppendLine("INSERT INTO Relatorio")
        str.AppendLine("            (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,Nm_ArquivoRelatorio,Ds_Relatorio,")
        str.AppendLine("            Ds_Agrupamento,Ds_Aplicacao,Ic_Ativo,No_ExecutarAntesChamadaRelatorio,Ic_AlertarSobreFechamentoDiarioAtrasado,No_LocalChamada,Ic_UtilizadoSistema01,Ic_UtilizadoSistema02,Ic_UtilizadoSistema03,Ic_UtilizadoSistema04,Ic_UtilizadoSistema05)")
        str.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria,")
        str.AppendLine("            275 As Cd_Relatorio,")
        str.AppendLine("            1 As Cd_FiltroRelatorio,")
        str.AppendLine("            'PDV' As Ds_LocalRelatorio,")
        str.AppendLine("            'RelLancamentoPontoProgramaFidelidade01.rpt' As Nm_ArquivoRelatorio,")
        str.AppendLine("            'LANÇAMENTO PONTOPROGRAMA FIDELIDADE' As Ds_Relatorio,")
        str.AppendLine("            '-' As Ds_Agrupamento,")
        str.AppendLine("            NULL As Ds_Aplicacao,")
        str.AppendLine("            1 As Ic_Ativo,")
        str.AppendLine("            NULL As No_ExecutarAntesChamadaRelatorio,")
        str.AppendLine("            NULL As Ic_AlertarSobreFechamentoDiarioAtrasado,")
        str.AppendLine("            1 As No_LocalChamada,")
        str.AppendLine("            1 AS Ic_UtilizadoSistema01,")
        str.AppendLine("            NULL AS Ic_UtilizadoSistema02,")
        str.AppendLine("            NULL AS Ic_UtilizadoSistema03,")
        str.AppendLine("            NULL AS Ic_UtilizadoSistema04,")
        str.AppendLine("            NULL As Ic_UtilizadoSistema05")
        str.AppendLine("FROM        EmpresaUsuaria")
        ' The Cd_Relatorio = 275 filter is inside the ON clause, so the join only matches that
        ' report. Unmatched companies then come back with NULL Relatorio columns, and the WHERE
        ' below keeps exactly those. Moved into the WHERE clause, the filter would drop every
        ' unmatched row.
        str.AppendLine("            LEFT JOIN Relatorio ON Relatorio.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        str.AppendLine("                   And Cd_Relatorio = 275")
        str.AppendLine("WHERE       Relatorio.Cd_Relatorio IS NULL")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns the 1445 script: renames report 182, adds report 276 for all companies when no
    ''' company has it yet, and sets one CFOP code on every NaturezaProduto row.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1445Sql() As String
        Dim str As New StringBuilder
        ' Runs on every execution with no guard; repeating it only writes the same description
        ' again.
        str.AppendLine("UPDATE Relatorio")
        str.AppendLine("SET    Ds_Relatorio = 'Posição da Carteira - Analitico'")
        str.AppendLine("WHERE  Cd_Relatorio = 182")
        str.AppendLine("")
        ' The IF covers only the INSERT…SELECT that follows. The UPDATE at the end of the script
        ' runs whether or not the test passes.
        str.AppendLine("If Not EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 276)") 'Posição da carteira de contas a receber - Sintético')
        str.AppendLine("              INSERT INTO Relatorio (Cd_PessoaUsuaria, Cd_Relatorio, Cd_FiltroRelatorio, Ds_LocalRelatorio,")
        str.AppendLine("                                     Nm_ArquivoRelatorio, Ds_Relatorio, Ds_Agrupamento, Ic_Ativo, No_ExecutarAntesChamadaRelatorio,")
        str.AppendLine("                                     No_LocalChamada, Ic_UtilizadoSistema01, Ic_UtilizadoSistema02, Ic_UtilizadoSistema03,")
        str.AppendLine("                                     Ic_UtilizadoSistema04, Ic_UtilizadoSistema05, Ic_ExigirSincronizacao)")
        ' Unlike 1444, this select has no join against Relatorio. Once the guard passes, every
        ' EmpresaUsuaria row receives report 276 in a single statement.
        str.AppendLine("Select Cd_PessoaUsuaria")
        str.AppendLine("      ,276 As Cd_Relatorio")
        str.AppendLine("      ,1 As Cd_FiltroRelatorio")
        str.AppendLine("      ,'Recebimento' As Ds_LocalRelatorio")
        str.AppendLine("      ,'RelContaAReceber10Sintetico.rpt' As Nm_ArquivoRelatorio")
        str.AppendLine("      ,'Posição da Carteira - Sintético' As Ds_Relatorio")
        str.AppendLine("      ,'-' As Ds_Agrupamento")
        str.AppendLine("      ,1 As Ic_Ativo")
        str.AppendLine("      ,0 As No_ExecutarAntesChamadaRelatorio")
        str.AppendLine("      ,1 As No_LocalChamada")
        str.AppendLine("      ,1 As Ic_UtilizadoSistema01")
        str.AppendLine("      ,0 As Ic_UtilizadoSistema02")
        str.AppendLine("      ,0 As Ic_UtilizadoSistema03")
        str.AppendLine("      ,0 As Ic_UtilizadoSistema04")
        str.AppendLine("      ,0 As Ic_UtilizadoSistema05")
        str.AppendLine("      ,0 As Ic_ExigirSincronizacao")
        str.AppendLine("From EmpresaUsuaria")
        str.AppendLine("")
        ' This UPDATE has no WHERE, so every NaturezaProduto row gets 5929 each time the script
        ' runs, overwriting any value set earlier.
        str.AppendLine("UPDATE NaturezaProduto")
        str.AppendLine("SET    Cd_CFOPNotaCupomInterestadual = 5929")
        str.AppendLine("")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns the 1448 script: report 277 for every company, added only when no company has it
    ''' yet. Columns left out of the list take their defaults, or NULL if they have none.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1448Sql() As String
        Dim str As New StringBuilder
        str.AppendLine("IF NOT EXISTS(SELECT * FROM Relatorio WHERE Cd_Relatorio = 277)")
        str.AppendLine("INSERT INTO Relatorio (Cd_PessoaUsuaria,Cd_Relatorio,Cd_FiltroRelatorio,Ds_LocalRelatorio,")
        str.AppendLine("                       Nm_ArquivoRelatorio,Ds_Relatorio,Ds_Agrupamento,Ic_Ativo,No_LocalChamada,")
        str.AppendLine("					   Ic_UtilizadoSistema01,Ic_ExigirSincronizacao)")
        str.AppendLine("SELECT Cd_PessoaUsuaria")
        str.AppendLine("      ,277 As Cd_Relatorio")
        str.AppendLine("      ,1 As Cd_FiltroRelatorio")
        str.AppendLine("      ,'Transacao TEF' As Ds_LocalRelatorio")
        str.AppendLine("      ,'TransacaoTEF03.rpt' As Nm_ArquivoRelatorio")
        str.AppendLine("      ,'Transacao TEF por caixa' As Ds_Relatorio")
        str.AppendLine("      ,'-' As Ds_Agrupamento")
        str.AppendLine("      ,1 As Ic_Ativo")
        str.AppendLine("      ,1 As No_LocalChamada")
        str.AppendLine("      ,1 As Ic_UtilizadoSistema01")
        ' The alias here has no As, which T-SQL accepts; the column is still filled by its
        ' position in the insert list.
        str.AppendLine("      ,0 Ic_ExigirSincronizacao")
        str.AppendLine("FROM   EmpresaUsuaria")
        str.AppendLine("")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns Parte1 of 1457: two nullable columns, each added only if INFORMATION_SCHEMA shows it
    ''' missing, then a data update on TipoRecebimento.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte1Sql() As String
        Dim str As New StringBuilder
        ' Checking INFORMATION_SCHEMA.COLUMNS first lets the script run again without ALTER TABLE
        ' failing on a duplicate column. Because the new column allows NULL, existing rows get
        ' NULL and no default is needed.
        str.AppendLine("If Not Exists(Select *")
        str.AppendLine("              From   INFORMATION_SCHEMA.columns")
        str.AppendLine("              Where  TABLE_NAME = 'ConBan'")
        str.AppendLine("                     And COLUMN_NAME = 'Ic_UtilizaChequeTroco')")
        str.AppendLine("Alter Table ConBan")
        str.AppendLine("Add  Ic_UtilizaChequeTroco Bit NULL")
        str.AppendLine("")
        ' Same guard-then-add pattern as above, here for RegraProgramaFidelidade, again as a
        ' nullable Int.
        str.AppendLine("If Not Exists(Select *")
        str.AppendLine("              From   INFORMATION_SCHEMA.COLUMNS")
        str.AppendLine("	          Where  TABLE_NAME = 'RegraProgramaFidelidade'")
        str.AppendLine("                     And COLUMN_NAME ='Qt_CasaDecimaisParaPontosFidelidade')")
        str.AppendLine("Alter Table RegraProgramaFidelidade")
        str.AppendLine("Add   Qt_CasaDecimaisParaPontosFidelidade Int NULL")
        str.AppendLine("")
        ' The UPDATE…FROM join only touches TipoRecebimento rows that have at least one matching
        ' TipoRecebimentoAceitoEmTipoVenda row and a non-null Cd_BandeiraCartao. A row that
        ' matches several join rows is still set to 1 once. This statement is unguarded and runs
        ' on every execution.
        str.AppendLine("UpDate TipoRecebimento")
        str.AppendLine("Set    Fl_DigNumero  = 1")
        str.AppendLine("From TipoRecebimento")
        str.AppendLine("INNER Join TipoRecebimentoAceitoEmTipoVenda On TipoRecebimentoAceitoEmTipoVenda.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        str.AppendLine("                                           And TipoRecebimentoAceitoEmTipoVenda.Cd_TipoRecebimento = TipoRecebimento.Cd_TipoRecebimento")
        str.AppendLine("Where  Cd_BandeiraCartao Is Not NULL")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns Parte2 of 1457, an AFTER INSERT/UPDATE trigger on NotaSaida. It queues an 'A' event
    ''' for each affected note whose No_StatusNFe is 1 or 4; a NULL status counts as 0 and is
    ''' ignored.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte2Sql() As String
        Dim str As New StringBuilder
        str.AppendLine("CREATE TRIGGER TriggerNotaSaida_Integracao")
        str.AppendLine("   ON  NotaSaida")
        str.AppendLine("   AFTER UPDATE,INSERT")
        str.AppendLine("AS")
        str.AppendLine("   DECLARE @QtLinhas int")
        str.AppendLine("   BEGIN")
        ' With no rows in ParametroIntegracao, the trigger returns at once. Nothing is queued and
        ' the sequencer is left untouched.
        str.AppendLine("      If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        str.AppendLine("         BEGIN")
        str.AppendLine("            Return")
        str.AppendLine("         END")
        str.AppendLine("         ")
        ' @QtLinhas counts every inserted row with status 1 or 4, before the duplicate and login
        ' filters below are applied. This count is how far the sequencer is advanced at the end.
        str.AppendLine("         SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.No_StatusNFe,0) In (1,4))")
        str.AppendLine("         ")
        str.AppendLine("         INSERT INTO Integracao")
        ' Each id is the sequencer's current value plus the row's position among the rows that
        ' pass the WHERE. For example, with No_Sequencial at 100 and three qualifying notes, the
        ' ids are 101, 102 and 103. UPDLOCK keeps the sequencer row locked until the transaction
        ' ends, so concurrent firings wait here for their base value.
        str.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK) WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        str.AppendLine("                 'A' As Ds_Evento, ")
        str.AppendLine("                 'NotaSaida' As Nm_Tabela,")
        ' Ds_Chave joins the three key columns with semicolons, for example 1;2;300. The NOT
        ' EXISTS tests below rebuild the same text to look up earlier events.
        str.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        str.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
        str.AppendLine("         FROM    Inserted")
        ' No event is produced for changes made under the login named here, or when the first
        ' Parametro row's synchronisation flag is NULL or 0.
        str.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        ' Taken together, these six tests skip a note that already has an 'A', 'C' or 'I' event in
        ' either Integracao or LogIntegracao. Only the note's first qualifying change is queued
        ' here.
        str.AppendLine("                  And Not EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'A' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        str.AppendLine("                  And Not EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'C'  And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        str.AppendLine("                  And Not EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'I' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        str.AppendLine("                  And Not EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        str.AppendLine("                  And Not EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'C'  And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        str.AppendLine("                  And Not EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'I'  And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        str.AppendLine("                  And IsNull(inserted.No_StatusNFe,0) In (1,4)")
        str.AppendLine("")
        ' The log copy is checked only against earlier 'A' entries in LogIntegracao, so it can
        ' take notes the Integracao insert skipped. Its ids start from the same base, because the
        ' sequencer has not been advanced yet. Distinct removes identical rows coming from
        ' inserted.
        str.AppendLine("         INSERT INTO LogIntegracao")
        str.AppendLine("         SELECT  Distinct")
        str.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK) WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        str.AppendLine("                 'A' As Ds_Evento, ")
        str.AppendLine("                 'NotaSaida' As Nm_Tabela,")
        str.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        str.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
        str.AppendLine("         FROM    Inserted")
        str.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        str.AppendLine("                  And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        str.AppendLine("                   And IsNull(inserted.No_StatusNFe,0) In (1,4)")
        str.AppendLine("         ")
        str.AppendLine("         --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' Advancing by @QtLinhas only after both inserts keeps their ids below the next firing's
        ' base. For example, 100 plus 3 gives 103. Since the count was taken before filtering, ids
        ' can skip numbers when notes were filtered out.
        str.AppendLine("         UPDATE  SequenciadorGeral")
        str.AppendLine("         SET     No_Sequencial = No_Sequencial + @QtLinhas")
        str.AppendLine("         WHERE   Nm_Atributo = 'Id_Integracao'")
        ' These are the same login and flag conditions as the inserts. When they fail, no event
        ' rows were written and the counter stays where it was.
        str.AppendLine("                 And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        str.AppendLine("      END")
        str.AppendLine("      RETURN")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE NotaSaida ENABLE TRIGGER TriggerNotaSaida_Integracao")

        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns Parte3 of 1457, a second AFTER INSERT/UPDATE trigger on NotaSaida. It follows the
    ''' Parte2 pattern, but queues a 'C' event for notes whose No_StatusNFe is 2.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte3Sql() As String
        Dim str As New StringBuilder
        str.AppendLine("CREATE TRIGGER TriggerNotaSaidaCancelamento_Integracao")
        str.AppendLine("   ON  NotaSaida")
        str.AppendLine("   AFTER UPDATE,INSERT")
        str.AppendLine("AS")
        str.AppendLine("   DECLARE @QtLinhas int")
        str.AppendLine("   BEGIN")
        str.AppendLine("      If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        str.AppendLine("         BEGIN")
        str.AppendLine("            Return")
        str.AppendLine("         END")
        str.AppendLine("         ")
        ' Counts only status-2 rows in inserted, before deduplication; this is the amount added to
        ' the shared sequencer at the end.
        str.AppendLine("         SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.No_StatusNFe,0) = 2)")
        str.AppendLine("         ")
        str.AppendLine("         INSERT INTO Integracao")
        ' Same base-plus-Row_number id scheme as the 'A' trigger, but this read of the sequencer
        ' row carries no lock hint.
        str.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        str.AppendLine("                 'C' As Ds_Evento, ")
        str.AppendLine("                 'NotaSaida' As Nm_Tabela,")
        str.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        str.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
        str.AppendLine("         FROM    Inserted")
        str.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        ' The duplicate checks look only at earlier 'C' events. A note that already has an 'A' or
        ' 'I' event can therefore still get a 'C' event here.
        str.AppendLine("                 And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'C' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                ")
        str.AppendLine("                 And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'C' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        str.AppendLine("                 And IsNull(inserted.No_StatusNFe,0) = 2 ")
        str.AppendLine("         ")
        ' The log copy mirrors the Integracao insert and skips only notes that already have a 'C'
        ' entry in LogIntegracao. Distinct removes identical rows from inserted.
        str.AppendLine("         INSERT INTO LogIntegracao")
        str.AppendLine("         SELECT  Distinct")
        str.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        str.AppendLine("                 'C' As Ds_Evento, ")
        str.AppendLine("                 'NotaSaida' As Nm_Tabela,")
        str.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        str.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
        str.AppendLine("         FROM    Inserted")
        str.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        str.AppendLine("                  And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'C' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        str.AppendLine("                  And IsNull(inserted.No_StatusNFe,0) = 2 ")
        str.AppendLine("         ")
        str.AppendLine("         --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' Moves the shared Id_Integracao counter forward by the status-2 count, so the next firing
        ' of any of the three triggers starts above these ids.
        str.AppendLine("         UPDATE  SequenciadorGeral")
        str.AppendLine("         SET     No_Sequencial = No_Sequencial + @QtLinhas")
        str.AppendLine("         WHERE   Nm_Atributo = 'Id_Integracao'")
        str.AppendLine("                 And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        str.AppendLine("      END")
        str.AppendLine("      RETURN")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE NotaSaida ENABLE TRIGGER TriggerNotaSaidaCancelamento_Integracao")
        str.AppendLine("")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns Parte4 of 1457, a third AFTER INSERT/UPDATE trigger on NotaSaida. It repeats the
    ''' Parte3 pattern for notes whose No_StatusNFe is 5, writing 'I' events.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1457Parte4Sql() As String
        Dim str As New StringBuilder
        str.AppendLine("CREATE TRIGGER TriggerNotaSaidaInutilizacao_Integracao")
        str.AppendLine("   ON  NotaSaida")
        str.AppendLine("   AFTER UPDATE,INSERT")
        str.AppendLine("AS")
        str.AppendLine("   DECLARE @QtLinhas int")
        str.AppendLine("   BEGIN")
        str.AppendLine("      If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        str.AppendLine("         BEGIN")
        str.AppendLine("            Return")
        str.AppendLine("         END")
        str.AppendLine("         ")
        ' Counts status-5 rows in inserted before deduplication; the sequencer advances by this
        ' amount at the end.
        str.AppendLine("         SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.No_StatusNFe,0) = 5)")
        str.AppendLine("         ")
        str.AppendLine("         INSERT INTO Integracao")
        ' Ids come from the shared sequencer value plus Row_number over the key columns, numbered
        ' only across the status-5 rows that pass the filters.
        str.AppendLine("         SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        str.AppendLine("                 'I' As Ds_Evento, ")
        str.AppendLine("                 'NotaSaida' As Nm_Tabela,")
        str.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        str.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
        str.AppendLine("         FROM    Inserted")
        str.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        ' Only earlier 'I' events count as duplicates here. Notes with 'A' or 'C' history can
        ' still receive an 'I' event.
        str.AppendLine("                 And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'I' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                ")
        str.AppendLine("                 And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'I' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        str.AppendLine("                 And IsNull(inserted.No_StatusNFe,0) = 5")
        str.AppendLine("         ")
        ' Writes the same 'I' events to LogIntegracao, skipping notes that already have an 'I'
        ' entry there. Distinct removes identical rows from inserted.
        str.AppendLine("         INSERT INTO LogIntegracao")
        str.AppendLine("         SELECT  Distinct")
        str.AppendLine("                 (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        str.AppendLine("                 'I' As Ds_Evento, ")
        str.AppendLine("                 'NotaSaida' As Nm_Tabela,")
        str.AppendLine("                 CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        str.AppendLine("                 GETDATE() As Dt_ExclusaoRegistro")
        str.AppendLine("         FROM    Inserted")
        str.AppendLine("         WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        str.AppendLine("                  And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'I' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        str.AppendLine("                  And IsNull(inserted.No_StatusNFe,0) = 5")
        str.AppendLine("         ")
        str.AppendLine("         --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' Moves the shared counter forward by the status-5 count under the same login and flag
        ' conditions. This keeps ids from the three triggers from reusing numbers already handed
        ' out.
        str.AppendLine("         UPDATE  SequenciadorGeral")
        str.AppendLine("         SET     No_Sequencial = No_Sequencial + @QtLinhas")
        str.AppendLine("         WHERE   Nm_Atributo = 'Id_Integracao'")
        str.AppendLine("                 And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        str.AppendLine("      END")
        str.AppendLine("      RETURN")
        str.AppendLine("")
        str.AppendLine("ALTER TABLE NotaSaida ENABLE TRIGGER TriggerNotaSaidaInutilizacao_Integracao")
        str.AppendLine("")
        Return str.ToString
    End Function

#End Region

End Class
