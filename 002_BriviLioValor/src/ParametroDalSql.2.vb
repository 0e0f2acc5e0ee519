' Builds the T-SQL text for SQL Server triggers on NotaSaida and Sangria, plus helpers that list
' or drop such triggers and that build key expressions; every function only returns a string and
' runs nothing. Each integration trigger follows one pattern: it exits when ParametroIntegracao
' has no rows, then inserts one row per qualifying changed record into Integracao and
' LogIntegracao, and finally advances the 'Id_Integracao' counter in SequenciadorGeral. The new
' ids are the current counter value plus a row number, so the two inserts must run before the
' counter update. Ds_Chave holds the record's key columns converted to VarChar and joined with
' ';', the same shape the two key helpers build from a column list.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Geração de Triggers"

#Region "Biblioteca"

    ''' <summary>
    ''' Turns a comma-separated list of key columns into a T-SQL expression over the Inserted
    ''' pseudo-table that yields one ';'-joined key string, matching the Ds_Chave shape hard-coded
    ''' in the triggers below. For example, "Cd_PessoaUsuaria,Dt_Movimento" becomes CONVERT(VarChar,
    ''' Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Dt_Movimento,103) + ' ' +
    ''' CONVERT(VarChar, Inserted.Dt_Movimento,108).
    ''' </summary>
    Friend Shared Function _dsCampoChavesParaGeracaoDsChaveDeTriggerInsert(ByVal NmTabelaColunaPK As String) As String

        Dim dadosSplit As String()
        Dim sRetorno As String = String.Empty
        ' Names are not trimmed, so "A, Dt_B" yields " Dt_B", which fails the "Dt_" prefix test
        ' and also keeps the space inside the generated SQL. An empty input gives one empty
        ' element and produces "CONVERT(VarChar, Inserted.)".
        dadosSplit = NmTabelaColunaPK.Split(","c)

        For i As Integer = 0 To dadosSplit.Count - 1
            ' The separator is added only once something is already in sRetorno, so a single
            ' column gives no ';' at all.
            If sRetorno <> "" Then
                sRetorno = sRetorno & " + ';' + "
            End If
            ' Only names that begin with exactly "Dt_" are treated as dates. They are rendered as
            ' SQL Server style 103 (dd/mm/yyyy), then a space, then style 108 (hh:mi:ss), so the
            ' key carries both the date and the time.
            If Mid(dadosSplit(i), 1, 3) = "Dt_" Then
                sRetorno = sRetorno & "CONVERT(VarChar, Inserted." & dadosSplit(i) & ",103) + ' ' + CONVERT(VarChar, Inserted." & dadosSplit(i) & ",108)"
            Else
                sRetorno = sRetorno & "CONVERT(VarChar, Inserted." & dadosSplit(i) & ")"
            End If
        Next

        Return sRetorno

    End Function

    ''' <summary>
    ''' Same construction as the Inserted version, but it reads from the deleted pseudo-table, for
    ''' use in triggers that fire on DELETE. The splitting, the ';' joining and the "Dt_" date
    ''' handling behave the same way, so both helpers give matching key strings for the same column
    ''' list.
    ''' </summary>
    Friend Shared Function _dsCampoChavesParaGeracaoDsChaveDeTriggerDelete(ByVal NmTabelaColunaPK As String) As String

        Dim dadosSplit As String()
        Dim sRetorno As String = String.Empty
        dadosSplit = NmTabelaColunaPK.Split(","c)

        For i As Integer = 0 To dadosSplit.Count - 1
            If sRetorno <> "" Then
                sRetorno = sRetorno & " + ';' + "
            End If
            If Mid(dadosSplit(i), 1, 3) = "Dt_" Then
                sRetorno = sRetorno & "CONVERT(VarChar, deleted." & dadosSplit(i) & ",103) + ' ' + CONVERT(VarChar, deleted." & dadosSplit(i) & ",108)"
            Else
                sRetorno = sRetorno & "CONVERT(VarChar, deleted." & dadosSplit(i) & ")"
            End If
        Next

        Return sRetorno

    End Function
#End Region

    ''' <summary>
    ''' Returns a query that lists the names of every trigger (object type 'TR') whose name starts
    ''' with "Trigger". Every trigger created in this file follows that prefix. Despite the function
    ''' name, it returns trigger names, not table names.
    ''' </summary>
    Friend Shared Function _obterTabelaQuePossuiTriggerSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("Select name")
        _SQL.AppendLine("From   sys.all_objects")
        _SQL.AppendLine("WHERE  TYPE = 'TR'")
        _SQL.AppendLine("       And name like 'Trigger%'")

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' The argument is placed verbatim after DROP TRIGGER, so it must be a trigger name, such as
    ''' one returned by the query above. CREATE TRIGGER fails when the name already exists, so the
    ''' create scripts here can only succeed once the matching trigger has been dropped.
    ''' </summary>
    Friend Shared Function _excluirTriggerDaTabelaSQL(NmTabela As String) As String
        Dim _SQL As New StringBuilder
        ' AppendLine ends the line after "DROP TRIGGER " and the name then follows on the next
        ' line. T-SQL treats the line break as whitespace, so the statement stays valid.
        _SQL.AppendLine("DROP TRIGGER ").Append(NmTabela)

        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' For each inserted or updated NotaSaida row, sets Ic_Cancelada to 1 when No_StatusNfe is 2
    ''' and to 0 otherwise, including when the status is NULL.
    ''' </summary>
    Friend Shared Function _criarTCancelarNotaSaidaSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("CREATE Trigger TriggerCancelarNotaSaida On NotaSaida")
        _SQL.AppendLine("AFTER UPDATE,INSERT")
        _SQL.AppendLine("As")
        _SQL.AppendLine("    Update NotaSaida")
        _SQL.AppendLine("    SET  Ic_Cancelada = (Case When NotaSaida.No_StatusNfe = 2 Then 1")
        _SQL.AppendLine("                              Else 0")
        _SQL.AppendLine("                         End)")
        _SQL.AppendLine("    FROM NotaSaida")
        ' The join on the three columns Cd_PessoaUsuaria, Cd_TipoNF and No_Nota limits the update
        ' to the rows just touched. Those same three columns form the NotaSaida Ds_Chave in the
        ' integration triggers.
        _SQL.AppendLine("         INNER JOIN Inserted ON inserted.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("                    And inserted.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _SQL.AppendLine("                    And inserted.No_Nota = NotaSaida.No_Nota")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Queues NotaSaida rows whose status is 1 or 4 (a NULL status counts as 0) as event 'A'. A row
    ''' is skipped if its key is already queued or logged under 'A', 'C' or 'I'.
    ''' </summary>
    Friend Shared Function _criarTriggerNotaSaidaIntegracaoSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("CREATE TRIGGER TriggerNotaSaida_Integracao")
        _SQL.AppendLine("          ON  NotaSaida")
        _SQL.AppendLine("          AFTER UPDATE,INSERT")
        _SQL.AppendLine("       AS")
        _SQL.AppendLine("          DECLARE @QtLinhas int")
        _SQL.AppendLine("          BEGIN")
        ' With ParametroIntegracao empty, the trigger returns before touching Integracao,
        ' LogIntegracao or the counter.
        _SQL.AppendLine("             If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        _SQL.AppendLine("                BEGIN")
        _SQL.AppendLine("                   Return")
        _SQL.AppendLine("                END")
        _SQL.AppendLine("                ")
        ' The counter is later advanced by this count, so it has to be taken with the same status
        ' filter that the inserts use.
        _SQL.AppendLine("                SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.No_StatusNFe,0) In (1,4))")
        _SQL.AppendLine("                ")
        _SQL.AppendLine("                INSERT INTO Integracao")
        ' The ids continue from the stored counter. For example, with No_Sequencial 100 and three
        ' qualifying rows, they get ids 101, 102 and 103, ordered by the three key columns.
        ' UPDLOCK holds an update lock on that counter row for the rest of the trigger's
        ' transaction.
        _SQL.AppendLine("                SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK) WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        _SQL.AppendLine("                        'A' As Ds_Evento, ")
        _SQL.AppendLine("                        'NotaSaida' As Nm_Tabela,")
        ' These concatenated key values must match, character for character, the Ds_Chave strings
        ' compared in the NOT EXISTS checks below, or the duplicate checks stop finding earlier
        ' rows.
        _SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        ' The INSERT has no column list, so the order of the SELECT columns (id, event, table,
        ' key, date) must match the column order of Integracao and LogIntegracao. The aliases are
        ' not used to map columns.
        _SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("                FROM    Inserted")
        ' Rows are queued only when the session login differs from 'sAtualizacao5' and the flag in
        ' the first Parametro row is non-zero. A missing Parametro row or a NULL flag counts as 0.
        _SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("                         And Not EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'A' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        _SQL.AppendLine("                         And Not EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'C'  And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        _SQL.AppendLine("                         And Not EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'I' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        _SQL.AppendLine("                         And Not EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        _SQL.AppendLine("                         And Not EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'C'  And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        _SQL.AppendLine("                         And Not EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'I'  And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))")
        _SQL.AppendLine("                         And IsNull(inserted.No_StatusNFe,0) In (1,4)")
        _SQL.AppendLine("")
        ' The log insert reads the counter before the UPDATE below runs, so each log row gets the
        ' same id as its Integracao row. Its duplicate check looks only at LogIntegracao rows with
        ' event 'A'.
        _SQL.AppendLine("                INSERT INTO LogIntegracao")
        _SQL.AppendLine("                SELECT  Distinct")
        _SQL.AppendLine("                        (SELECT No_Sequencial FROM SequenciadorGeral WITH (UPDLOCK) WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        _SQL.AppendLine("                        'A' As Ds_Evento, ")
        _SQL.AppendLine("                        'NotaSaida' As Nm_Tabela,")
        _SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        _SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("                FROM    Inserted")
        _SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("                         And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        _SQL.AppendLine("                          And IsNull(inserted.No_StatusNFe,0) In (1,4)")
        _SQL.AppendLine("                ")
        _SQL.AppendLine("                --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' This must run last. Moving it earlier would make the log ids differ from the Integracao
        ' ids. Continuing the example, the counter goes from 100 to 103.
        _SQL.AppendLine("                UPDATE  SequenciadorGeral")
        _SQL.AppendLine("                SET     No_Sequencial = No_Sequencial + @QtLinhas")
        _SQL.AppendLine("                WHERE   Nm_Atributo = 'Id_Integracao'")
        ' The login and Parametro conditions are repeated here, so the counter does not move when
        ' those conditions blocked the inserts.
        _SQL.AppendLine("                        And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("             END")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Same pattern as the 'A' trigger, but for status 2 and event 'C'. Duplicates are checked only
    ''' against existing 'C' rows in Integracao and LogIntegracao.
    ''' </summary>
    Friend Shared Function _criarTriggerNotaSaidaCancelamentoIntegracaoSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("CREATE TRIGGER TriggerNotaSaidaCancelamento_Integracao")
        _SQL.AppendLine("          ON  NotaSaida")
        _SQL.AppendLine("          AFTER UPDATE,INSERT")
        _SQL.AppendLine("       AS")
        _SQL.AppendLine("          DECLARE @QtLinhas int")
        _SQL.AppendLine("          BEGIN")
        _SQL.AppendLine("             If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        _SQL.AppendLine("                BEGIN")
        _SQL.AppendLine("                   Return")
        _SQL.AppendLine("                END")
        _SQL.AppendLine("                ")
        ' Only rows with status 2 are counted, matching the filter on both inserts below.
        _SQL.AppendLine("                SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.No_StatusNFe,0) = 2)")
        _SQL.AppendLine("                ")
        _SQL.AppendLine("                INSERT INTO Integracao")
        ' This counter read has no UPDLOCK hint. The id is the counter plus the row number,
        ' ordered by the three NotaSaida key columns.
        _SQL.AppendLine("                SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        _SQL.AppendLine("                        'C' As Ds_Evento, ")
        _SQL.AppendLine("                        'NotaSaida' As Nm_Tabela,")
        _SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        _SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("                FROM    Inserted")
        _SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("                        And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'C' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                ")
        _SQL.AppendLine("                        And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'C' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        _SQL.AppendLine("                        And IsNull(inserted.No_StatusNFe,0) = 2 ")
        _SQL.AppendLine("                ")
        ' The log ids match the Integracao ids because the counter is only advanced after both
        ' inserts.
        _SQL.AppendLine("                INSERT INTO LogIntegracao")
        _SQL.AppendLine("                SELECT  Distinct")
        _SQL.AppendLine("                        (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        _SQL.AppendLine("                        'C' As Ds_Evento, ")
        _SQL.AppendLine("                        'NotaSaida' As Nm_Tabela,")
        _SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        _SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("                FROM    Inserted")
        _SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("                         And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'C' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        _SQL.AppendLine("                         And IsNull(inserted.No_StatusNFe,0) = 2 ")
        _SQL.AppendLine("                ")
        _SQL.AppendLine("                --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' Advances the shared counter by the number of status-2 rows, under the same login and
        ' Parametro conditions used by the inserts.
        _SQL.AppendLine("                UPDATE  SequenciadorGeral")
        _SQL.AppendLine("                SET     No_Sequencial = No_Sequencial + @QtLinhas")
        _SQL.AppendLine("                WHERE   Nm_Atributo = 'Id_Integracao'")
        _SQL.AppendLine("                        And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("          END")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Same pattern again, for status 5 and event 'I'. Duplicates are checked only against existing
    ''' 'I' rows in both tables.
    ''' </summary>
    Friend Shared Function _criarTriggerNotaSaidaInutilizacaoIntegracaoSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("CREATE TRIGGER TriggerNotaSaidaInutilizacao_Integracao")
        _SQL.AppendLine("          ON  NotaSaida")
        _SQL.AppendLine("          AFTER UPDATE,INSERT")
        _SQL.AppendLine("       AS")
        _SQL.AppendLine("          DECLARE @QtLinhas int")
        _SQL.AppendLine("          BEGIN")
        _SQL.AppendLine("             If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        _SQL.AppendLine("                BEGIN")
        _SQL.AppendLine("                   Return")
        _SQL.AppendLine("                END")
        _SQL.AppendLine("                ")
        ' Only rows with status 5 are counted, matching the filter on the inserts below.
        _SQL.AppendLine("                SET @QtLinhas = (SELECT COUNT(*) FROM inserted Where IsNull(inserted.No_StatusNFe,0) = 5)")
        _SQL.AppendLine("                ")
        _SQL.AppendLine("                INSERT INTO Integracao")
        ' The id is the counter value plus the row number, as in the other triggers, so ids from
        ' several triggers on NotaSaida all come from the single 'Id_Integracao' counter.
        _SQL.AppendLine("                SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        _SQL.AppendLine("                        'I' As Ds_Evento, ")
        _SQL.AppendLine("                        'NotaSaida' As Nm_Tabela,")
        _SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        _SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("                FROM    Inserted")
        _SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("                        And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'I' And B.Nm_Tabela = 'NotaSaida' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                ")
        _SQL.AppendLine("                        And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'I' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        _SQL.AppendLine("                        And IsNull(inserted.No_StatusNFe,0) = 5")
        _SQL.AppendLine("")
        _SQL.AppendLine("                INSERT INTO LogIntegracao")
        _SQL.AppendLine("                SELECT  Distinct")
        _SQL.AppendLine("                        (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_TipoNF,No_Nota) As Id_Integracao,")
        _SQL.AppendLine("                        'I' As Ds_Evento, ")
        _SQL.AppendLine("                        'NotaSaida' As Nm_Tabela,")
        _SQL.AppendLine("                        CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota) As Ds_Chave,")
        _SQL.AppendLine("                        GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("                FROM    Inserted")
        _SQL.AppendLine("                WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("                         And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'I' And C.Nm_Tabela = 'NotaSaida' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_TipoNF) + ';' + CONVERT(VarChar, Inserted.No_Nota))                 ")
        _SQL.AppendLine("                         And IsNull(inserted.No_StatusNFe,0) = 5")
        _SQL.AppendLine("")
        _SQL.AppendLine("                --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' Advances the counter by the number of status-5 rows, but only when the login and
        ' Parametro conditions hold.
        _SQL.AppendLine("                UPDATE  SequenciadorGeral")
        _SQL.AppendLine("                SET     No_Sequencial = No_Sequencial + @QtLinhas")
        _SQL.AppendLine("                WHERE   Nm_Atributo = 'Id_Integracao'")
        _SQL.AppendLine("                        And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("             END")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function

    ''' <summary>
    ''' Queues every inserted or updated Sangria row as event 'A', with no status filter. Its key is
    ''' Cd_PessoaUsuaria and Cd_Sangria joined with ';'.
    ''' </summary>
    Friend Shared Function _criarTriggerSangriaIntegracaoSQL() As String
        Dim _SQL As New StringBuilder
        _SQL.AppendLine("CREATE TRIGGER TriggerSangria_Integracao")
        _SQL.AppendLine("   ON  Sangria")
        _SQL.AppendLine("   AFTER UPDATE,INSERT")
        _SQL.AppendLine("AS")
        _SQL.AppendLine("   DECLARE @QtLinhas int")
        _SQL.AppendLine("   BEGIN")
        _SQL.AppendLine("      If IsNull((SELECT Count(*) FROM ParametroIntegracao),0) = 0 ")
        _SQL.AppendLine("         BEGIN")
        _SQL.AppendLine("            Return")
        _SQL.AppendLine("         END")
        _SQL.AppendLine("         ")
        ' No filter is applied here, so the count is every row in inserted.
        _SQL.AppendLine("      SET @QtLinhas = (SELECT COUNT(*) FROM inserted)")
        _SQL.AppendLine("      ")
        _SQL.AppendLine("      INSERT INTO Integracao")
        ' The row number is ordered by the two Sangria key columns, which also make up its
        ' Ds_Chave.
        _SQL.AppendLine("      SELECT  (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_Sangria) As Id_Integracao,")
        _SQL.AppendLine("              'A' As Ds_Evento, ")
        _SQL.AppendLine("              'Sangria' As Nm_Tabela,")
        _SQL.AppendLine("              CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Sangria) As Ds_Chave,")
        _SQL.AppendLine("              GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("      FROM    Inserted")
        _SQL.AppendLine("      WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        ' A row is not queued if its key already appears in Integracao under 'A' or 'E', or in
        ' LogIntegracao under 'A'.
        _SQL.AppendLine("              And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'A' And B.Nm_Tabela = 'Sangria' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Sangria))")
        _SQL.AppendLine("              And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'E'  And B.Nm_Tabela = 'Sangria' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Sangria))")
        _SQL.AppendLine("              And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'Sangria' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Sangria))")
        _SQL.AppendLine("              And NOT EXISTS(SELECT B.* FROM Integracao As B WHERE B.Ds_Evento = 'E'  And B.Nm_Tabela = 'Sangria' And B.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Sangria))")
        _SQL.AppendLine("")
        ' As in the NotaSaida triggers, the log rows reuse the ids given to Integracao because the
        ' counter has not been updated yet.
        _SQL.AppendLine("      INSERT INTO LogIntegracao")
        _SQL.AppendLine("      SELECT  Distinct")
        _SQL.AppendLine("              (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Id_Integracao') + Row_number() over(Order by Cd_PessoaUsuaria,Cd_Sangria) As Id_Integracao,")
        _SQL.AppendLine("              'A' As Ds_Evento, ")
        _SQL.AppendLine("              'Sangria' As Nm_Tabela,")
        _SQL.AppendLine("              CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Sangria) As Ds_Chave,")
        _SQL.AppendLine("              GETDATE() As Dt_ExclusaoRegistro")
        _SQL.AppendLine("      FROM    Inserted")
        _SQL.AppendLine("      WHERE   (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("              And NOT EXISTS(SELECT C.* FROM LogIntegracao As C WHERE C.Ds_Evento = 'A' And C.Nm_Tabela = 'Sangria' And C.Ds_Chave = CONVERT(VarChar, Inserted.Cd_PessoaUsuaria) + ';' + CONVERT(VarChar, Inserted.Cd_Sangria))                 ")
        _SQL.AppendLine("")
        _SQL.AppendLine("      --Incrementa o campo Id_Integracao na tabela SequenciadorGeral          ")
        ' Runs after both inserts and adds the count of inserted rows to the 'Id_Integracao'
        ' counter, under the same login and Parametro conditions.
        _SQL.AppendLine("      UPDATE  SequenciadorGeral")
        _SQL.AppendLine("      SET     No_Sequencial = No_Sequencial + @QtLinhas")
        _SQL.AppendLine("      WHERE   Nm_Atributo = 'Id_Integracao'")
        _SQL.AppendLine("              And (SYSTEM_USER <> 'sAtualizacao5') And (IsNull((SELECT TOP 1 Ic_UtilizaSinconizacaoDoBancoDeDados FROM Parametro),0) <> 0)")
        _SQL.AppendLine("   END")
        _SQL.AppendLine("")
        Return _SQL.ToString
    End Function
#End Region

End Class
