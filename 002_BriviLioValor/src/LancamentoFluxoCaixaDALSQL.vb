' Builds T-SQL text for SQL Server around the LancamentoFluxoCaixa cash-flow table and returns it
' as a string; no function here opens a connection or runs a command. The read builders share one
' pattern: a local Where flag makes the first active filter write WHERE and later ones And. Values
' are referenced as @ parameters that the caller binds with matching names, while the insert is a
' fixed text and the update and delete match on id and user.
' _consultarPosicaoFinanceiraSinteticaSQL fills CacheResumoFinanceiro rows keyed by @DsSerieHD and
' totals them, and _consultarPosicaoFinanceiraAnaliticaSQL reads those same rows back, so the
' summary must run first. _gerarLancamentoFluxoDeCaixaSQL normalises its transaction list through
' _formatarListaNoLancamentos and splices it into every IN clause. It relies on its statement
' order: delete old entries, reset the sequencer, stage rows block by block in a temp table, then
' copy them with new ids and advance the sequencer.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

''' <summary>
''' Holds no fields, so nothing is shared between calls and the text each function returns depends
''' only on its arguments. The order that matters is the order in which the caller executes the
''' returned statements against the database.
''' </summary>
Friend Class LancamentoFluxoCaixaDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql = New StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Any argument left at 0, or a date left at Nothing, adds no condition. All defaults read the
    ''' whole table for every user. Active conditions are joined with And.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdLancamentoFluxoCaixa As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0, Optional ByVal DtLancamentoFluxoCaixaInicial As Date = Nothing, Optional ByVal DtLancamentoFluxoCaixaFinal As Date = Nothing, Optional ByVal NoLancamentoCaixaGeral As Integer = 0, Optional ByVal NoLanCcBancaria As Integer = 0, Optional ByVal NoOrigemLancamentoFluxoCaixa As Integer = 0) As String

        ' The text is built top to bottom: the fixed column list and FROM first, then one optional
        ' condition per non-default argument, in the fixed order of the checks below. Two calls
        ' with the same set of active filters therefore give the same text.
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        ' The column order here is what a reader that goes by ordinal sees. _obterSQLSelect
        ' repeats this order exactly, so one row-mapping routine can serve both results.
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_ContaGerencial,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_PessoaUsuaria,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa,")
        ' Ic_Sincronizado is returned by the reads but no builder in this class filters on it.
        sql.AppendLine("       LancamentoFluxoCaixa.Ic_Sincronizado,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_LancamentoCaixaGeral,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_LanCcBancaria,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_OrigemLancamentoFluxoCaixa,")
        ' Vl_LancamentoFluxoCaixa carries the sign of the money movement; the summary batch counts
        ' values below zero as paid and values above zero as received.
        sql.AppendLine("       LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa,")
        ' BINARY_CHECKSUM(*) covers every column of the row, which allows comparison with the
        ' value returned later by _obterNoCheckSumSQLSelect. A different checksum means the row
        ' changed; an equal checksum does not prove it is unchanged.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' No ORDER BY follows in any branch, so callers get rows in whatever order SQL Server
        ' returns them and must sort themselves if order matters.
        sql.AppendLine("FROM   LancamentoFluxoCaixa")

        ' This flag records whether WHERE has been written yet, so the first active filter opens
        ' the clause and every later one is prefixed with And.
        Dim Where As Boolean

        ' The test is on the argument, not on the column, so a row whose stored Cd_ContaGerencial
        ' is 0 cannot be singled out; passing 0 widens the query instead of matching that value.
        If CdContaGerencial <> 0 Then

            If Not Where Then
                ' Only the first active filter reaches this branch. It writes the keyword on its
                ' own line, and the condition appended after the If block completes the clause on
                ' the next line.
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                ' Later filters reach this branch and write And on a line of its own. The result
                ' reads WHERE, condition, And, condition, with line breaks between the pieces,
                ' which T-SQL treats as plain whitespace.
                sql.AppendLine("         And ")
            End If
            ' The parameter is named @CdContaGerencial, without underscores, while the insert and
            ' update use @Cd_ContaGerencial. The caller therefore binds different parameter names
            ' for reads than for writes of the same column.
            sql.AppendLine("LancamentoFluxoCaixa.Cd_ContaGerencial=@CdContaGerencial")

        End If

        ' Example: CdLancamentoFluxoCaixa 42 as the only non-zero argument gives FROM
        ' LancamentoFluxoCaixa, then WHERE, then the id condition, and the caller binds only
        ' @CdLancamentoFluxoCaixa.
        If CdLancamentoFluxoCaixa <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_LancamentoFluxoCaixa=@CdLancamentoFluxoCaixa")

        End If

        ' Example: CdPessoaUsuaria 7 together with CdTipoLancamentoFluxoCaixa 3, all else at
        ' default, writes WHERE before the user condition and And before the type condition. The
        ' caller must then bind both @CdPessoaUsuaria and @CdTipoLancamentoFluxoCaixa.
        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' The type filter is independent of the user filter, so passing only a type reads entries
        ' of that type for every user in the table.
        If CdTipoLancamentoFluxoCaixa <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa=@CdTipoLancamentoFluxoCaixa")

        End If

        ' The date range applies only when both bounds are set. A Date left at Nothing equals
        ' Date.MinValue, so a single bound on its own is ignored. Between includes both ends.
        If DtLancamentoFluxoCaixaInicial <> Nothing And DtLancamentoFluxoCaixaFinal <> Nothing Then

            ' When the date range is the first active condition it opens the WHERE clause;
            ' otherwise it is joined with And like the other filters.
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Entries written by _gerarLancamentoFluxoDeCaixaSQL carry dates cut to midnight by
            ' Convert(Date, ...), so a final bound at midnight of the last day still includes that
            ' day's regenerated entries. The caller binds both date parameters whenever this line
            ' is present.
            sql.AppendLine("LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtLancamentoFluxoCaixaInicial AND @DtLancamentoFluxoCaixaFinal")

        End If

        ' The regeneration batch in this class always writes No_LancamentoCaixaGeral as NULL, and
        ' a NULL column never equals the parameter. This filter therefore finds only entries
        ' stored with a value there, such as those written through the insert below.
        If NoLancamentoCaixaGeral <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        ' Example: NoLanCcBancaria 900 alone returns every entry staged from that bank
        ' transaction. That can be several rows when the regeneration split the value across
        ' revenue or expense items.
        If NoLanCcBancaria <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.No_LanCcBancaria=@NoLanCcBancaria")

        End If

        ' The regeneration batch writes 1 as the origin for every entry it creates, so
        ' NoOrigemLancamentoFluxoCaixa 1 selects those entries together with any others stored
        ' with that origin.
        If NoOrigemLancamentoFluxoCaixa <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.No_OrigemLancamentoFluxoCaixa=@NoOrigemLancamentoFluxoCaixa")

        End If

        ' With every argument at its default the text ends right after FROM, with no WHERE at all.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Reads by key. A 0 drops that condition, so both at 0 reads every row in the table. The
    ''' values only decide which conditions appear; the caller must still bind them.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As String

        ' Both keys are declared ByRef but only read here, so the caller's variables come back
        ' unchanged. The text is built as in _consultarSQLSelect, restricted to the two key
        ' columns.
        Dim sql = New StringBuilder
        ' The column list repeats _consultarSQLSelect column for column, so the same reader
        ' mapping fits this result.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_ContaGerencial,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_PessoaUsuaria,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Ic_Sincronizado,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_LancamentoCaixaGeral,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_LanCcBancaria,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_OrigemLancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa,")
        ' BINARY_CHECKSUM(*) takes every column of the table in its stored order, including any
        ' not listed above. A change to a column this query does not return therefore still
        ' changes the checksum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LancamentoFluxoCaixa")

        ' Same local flag as in _consultarSQLSelect. It starts False, so whichever key condition
        ' comes first writes WHERE.
        Dim Where As Boolean

        ' Example: key 42 with user 0 writes only the id condition, and the result can hold rows
        ' of several users that share id 42. Key 42 with user 7 narrows it to rows matching both.
        If CdLancamentoFluxoCaixa <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_LancamentoFluxoCaixa=@CdLancamentoFluxoCaixa")

        End If

        ' When only CdPessoaUsuaria is non-zero, the query returns all entries of that user, each
        ' with its checksum.
        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' With both keys at 0 the text has no WHERE.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Same rows as _obterSQLSelect but without the checksum. The columns start with
    ''' Cd_PessoaUsuaria, so a reader that goes by position sees a different order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As String

        ' This is a separate text from _obterSQLSelect, with the same filters but its own column
        ' list, so an edit to one is not carried to the other.
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_PessoaUsuaria,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_ContaGerencial,")
        sql.AppendLine("       LancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa,")
        sql.AppendLine("       LancamentoFluxoCaixa.Ic_Sincronizado,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_LancamentoCaixaGeral,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_LanCcBancaria,")
        sql.AppendLine("       LancamentoFluxoCaixa.No_OrigemLancamentoFluxoCaixa,")
        ' Vl_LancamentoFluxoCaixa is the last column and so has no trailing comma, since no
        ' checksum column follows it.
        sql.AppendLine("       LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LancamentoFluxoCaixa")

        Dim Where As Boolean

        ' Same key handling as _obterSQLSelect: a 0 key drops its condition, so a non-empty result
        ' only tells something about the keys that were non-zero.
        If CdLancamentoFluxoCaixa <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_LancamentoFluxoCaixa=@CdLancamentoFluxoCaixa")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' There is no ORDER BY and no TOP, so with loose keys the result can hold many rows.
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum, for comparison with the No_CheckSum read earlier. With both keys
    ''' at 0 it returns one checksum per row of the whole table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdLancamentoFluxoCaixa As Integer, ByRef CdPessoaUsuaria As Integer) As String

        ' Example: another session updates entry 42 of user 7 between the first read and this
        ' query, and the checksum returned here differs from the one read. If that session deletes
        ' the entry instead, no row comes back at all.
        Dim sql = New StringBuilder
        sql.AppendLine("SELECT ")

        ' The expression matches the checksum column of the two full reads, so an untouched row
        ' gives the same number in both.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LancamentoFluxoCaixa")

        Dim Where As Boolean

        ' The filters mirror _obterSQLSelect, so the caller binds the same @CdLancamentoFluxoCaixa
        ' and @CdPessoaUsuaria values it used for the first read.
        If CdLancamentoFluxoCaixa <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_LancamentoFluxoCaixa=@CdLancamentoFluxoCaixa")

        End If

        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LancamentoFluxoCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The key Cd_LancamentoFluxoCaixa is in the column list, so the caller supplies it; it is not
    ''' generated by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' A fixed text with no conditions. The caller binds all ten @ parameters on every insert,
        ' including Ic_Sincronizado, for which this text gives no default.
        Dim sql = New StringBuilder
        ' The column list is explicit, so the table's physical column order plays no part; only
        ' the pairing with VALUES below does.
        sql.AppendLine("INSERT INTO LancamentoFluxoCaixa")
        ' Cd_ContaGerencial is written from the caller's value. The summary cash-flow totals only
        ' count entries whose account exists in ContaGerencial for the same user.
        sql.AppendLine("           (Cd_ContaGerencial")
        sql.AppendLine("           ,Cd_LancamentoFluxoCaixa")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_TipoLancamentoFluxoCaixa")
        sql.AppendLine("           ,Dt_LancamentoFluxoCaixa")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_LancamentoCaixaGeral")
        sql.AppendLine("           ,No_LanCcBancaria")
        sql.AppendLine("           ,No_OrigemLancamentoFluxoCaixa")
        sql.AppendLine("           ,Vl_LancamentoFluxoCaixa)")
        sql.AppendLine("VALUES")
        ' VALUES pairs with the column list by position, so a column added or moved in one list
        ' must be added or moved at the same position in the other.
        sql.AppendLine("           (@Cd_ContaGerencial")
        sql.AppendLine("           ,@Cd_LancamentoFluxoCaixa")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_TipoLancamentoFluxoCaixa")
        sql.AppendLine("           ,@Dt_LancamentoFluxoCaixa")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_LancamentoCaixaGeral")
        sql.AppendLine("           ,@No_LanCcBancaria")
        sql.AppendLine("           ,@No_OrigemLancamentoFluxoCaixa")
        ' The regeneration batch resets the 'Cd_LancamentoFluxoCaixa' sequencer from
        ' Max(Cd_LancamentoFluxoCaixa). An id inserted here above the sequencer value is therefore
        ' taken into account the next time that batch runs.
        sql.AppendLine("           ,@Vl_LancamentoFluxoCaixa)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The key columns appear only in the WHERE clause, so an update can never move an entry to
    ''' another id or user. It matches only when both key values agree.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' All eight non-key columns are overwritten on every call, so the caller must bind current
        ' values for every one of them, not just those that changed.
        Dim sql = New StringBuilder

        sql.AppendLine("Update LancamentoFluxoCaixa")
        sql.AppendLine("SET    Cd_ContaGerencial = @Cd_ContaGerencial")
        sql.AppendLine("      ,Cd_TipoLancamentoFluxoCaixa = @Cd_TipoLancamentoFluxoCaixa")
        sql.AppendLine("      ,Dt_LancamentoFluxoCaixa = @Dt_LancamentoFluxoCaixa")
        ' Ic_Sincronizado takes whatever value the caller binds, so this statement itself neither
        ' sets nor clears it.
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        sql.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        sql.AppendLine("      ,No_OrigemLancamentoFluxoCaixa = @No_OrigemLancamentoFluxoCaixa")
        sql.AppendLine("      ,Vl_LancamentoFluxoCaixa = @Vl_LancamentoFluxoCaixa")
        ' An update that matches no row still succeeds and reports zero affected rows; the caller
        ' has to check that count to notice a missing entry.
        sql.AppendLine("WHERE  Cd_LancamentoFluxoCaixa = @Cd_LancamentoFluxoCaixa")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes at most the entry with this id for this user; a wrong user value deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql = New StringBuilder

        ' Both parameters of this delete use the underscore names of the insert and update, not
        ' the names of the read filters.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LancamentoFluxoCaixa")
        sql.AppendLine("WHERE  Cd_LancamentoFluxoCaixa = @Cd_LancamentoFluxoCaixa")
        ' Example: id 42 with user 7 removes that entry, while id 42 with user 8 removes nothing
        ' and raises no error. The caller reads the affected-row count to tell the two apart.
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarPosicaoFinanceiraSinteticaSQL(ByVal CdPessoaUsuaria As Integer, ByVal DsSerieHD As String, ByVal DtInicial As Date, ByVal DtFinal As Date) As String

        ' The batch order is: wipe the cache rows of this DsSerieHD, then fourteen inserts, then
        ' the grouped SELECT whose rows the caller reads. The inserts fall into receivables (group
        ' 1), payables (2), available balances (3), this month's flow (4) and yesterday's flow
        ' (5).
        Dim sql = New StringBuilder
        ' The '--' lines are T-SQL comments inside the batch. Each ends at the line break
        ' AppendLine supplies, so it does not swallow the statement that follows.
        sql.AppendLine("--Limpa registro antigos, se existir")
        ' Cache rows are keyed by Id_SerieHD only, not by user. A later run with the same
        ' DsSerieHD, even for another user, replaces these rows.
        sql.AppendLine("DELETE")
        sql.AppendLine("FROM   CacheResumoFinanceiro")
        ' @DsSerieHD is both the delete key here and the Id_SerieHD of every row inserted below.
        ' That lets the final SELECT and _consultarPosicaoFinanceiraAnaliticaSQL find exactly this
        ' run's rows.
        sql.AppendLine("WHERE  Id_SerieHD = @DsSerieHD")
        sql.AppendLine("")
        sql.AppendLine("-- Cupom Fiscal Não Faturado")
        ' None of the inserts in this batch lists its columns, so every SELECT must yield values
        ' in this order: Id_SerieHD, No_Grupo, Ds_Grupo, No_Item, Ds_Item, Cd_Pessoa, Nm_Pessoa,
        ' Dt_Vencimento, Vl_Total. Column aliases play no part in the match.
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        ' The first three values are the same constant triple in all seven receivable blocks: the
        ' run key, group 1 and its label.
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         1 As No_Grupo,")
        ' The summary groups by this literal label, so a spelling difference in one block would
        ' split group 1 into two lines.
        sql.AppendLine("         'CONTA A RECEBER' As Ds_Grupo,")
        ' Aging bucket: DATEDIFF is positive once the due date has passed. Over 10 gives 1, 6–10
        ' gives 2, 1–5 gives 3, 0 gives 4, -5 to -1 gives 5, and -6 or less gives 6. A NULL due
        ' date fails every WHEN and falls to 7. Example: due 3 days ago gives 3 and bucket 3; due
        ' in 8 days gives -8 and bucket 6. DATEDIFF counts day boundaries, so a due time of 23:59
        ' yesterday checked at 00:01 today already gives 1.
        sql.AppendLine("		 Case When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) > 10 Then 1")
        ' Each INSERT in the batch reads Getdate() on its own, so a batch that runs across
        ' midnight can age earlier and later blocks against different days.
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        ' This CASE must mirror the No_Item CASE branch for branch. The final summary groups by
        ' both No_Item and Ds_Item, so any mismatch splits one bucket into two lines. The leading
        ' digit of each label makes the labels sort in bucket order.
        sql.AppendLine("		 Case When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        ' Example: a DATEDIFF of 7 fails the first WHEN and matches Between 6 And 10. It gives the
        ' label '2-VENCIDA ENTRE 6 E 10 DIAS' alongside No_Item 2.
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,CupomFiscal.Dt_Vencimento,Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        ' Cd_Cliente fills the position the cache uses for Cd_Pessoa; the alias states that,
        ' though the positional insert would place it there anyway.
        sql.AppendLine("         CupomFiscal.Cd_Cliente As Cd_Pessoa,")
        ' Nm_Pessoa also appears in the GROUP BY, as every selected column outside the aggregate
        ' must.
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        ' A NULL due date is stored as today so the drill-down shows a date, but the bucket is
        ' still 7 because the CASE reads the raw column. Only this block substitutes a date.
        sql.AppendLine("         IsNull(CupomFiscal.Dt_Vencimento, Convert(Date,Getdate())) As Dt_Vencimento,")
        ' Decimal(15,2) rounds the sum to cents. A sum with more than 13 integer digits raises an
        ' overflow error.
        sql.AppendLine("         Convert(Decimal(15,2),Sum(CupomFiscal.Vl_TotalLiquido)) As Vl_Total")
        ' Only coupons whose customer exists in Cliente for the same user and in Pessoa survive
        ' the two inner joins; the Cliente join adds no selected column.
        sql.AppendLine("FROM     CupomFiscal")
        sql.AppendLine("         INNER JOIN Cliente On CupomFiscal.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CupomFiscal.Cd_Cliente = Cliente.Cd_Cliente")
        ' Pessoa is joined on the customer code alone, without the user, so the name comes from
        ' the person record with that code.
        sql.AppendLine("         INNER JOIN Pessoa On CupomFiscal.Cd_Cliente = Pessoa.Cd_Pessoa")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Fl_Fechada is a character flag compared with 'N', while later blocks test numeric Ic_
        ' flags against 0.
        sql.AppendLine("         And CupomFiscal.Fl_Fechada = 'N'")
        ' Only coupons with sale types 10 to 19 that are open and not deleted count.
        sql.AppendLine("         And CupomFiscal.Cd_TipoVenda Between 10 And 19 ")
        ' Ic_Excluido = 0 leaves out coupons marked as deleted.
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        ' One cache row per customer and raw due date. Coupons with a NULL due date form one group
        ' per customer, which IsNull above stores under today's date.
        sql.AppendLine("GROUP BY CupomFiscal.Cd_Cliente,")
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        sql.AppendLine("         CupomFiscal.Dt_Vencimento")
        ' Clients whose open coupons add up to zero or less are left out.
        sql.AppendLine("HAVING   Sum(CupomFiscal.Vl_TotalLiquido) > 0")
        ' The blank lines between statements only make the batch readable; SQL Server separates
        ' the statements without them.
        sql.AppendLine("")
        sql.AppendLine("-- Carta frete não faturada")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         1 As No_Grupo,")
        sql.AppendLine("         'CONTA A RECEBER' As Ds_Grupo,")
        ' Same bucket rules as the coupon block, on CartaFrete.Dt_Vencimento. A NULL due date goes
        ' to bucket 7 and, unlike the coupon block, is stored as NULL.
        sql.AppendLine("		 Case When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) > 10 Then 1")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        sql.AppendLine("		 Case When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,CartaFrete.Dt_Vencimento,Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        ' The column is named Cd_Cliente, but the insert is positional, so it lands in Cd_Pessoa.
        sql.AppendLine("         CartaFrete.Cd_Cliente,")
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        sql.AppendLine("		 CartaFrete.Dt_Vencimento,")
        sql.AppendLine("		 Convert(Decimal(15,2),Sum(CartaFrete.Vl_CartaFrete)) As Vl_Total")
        sql.AppendLine("FROM     CartaFrete")
        ' An inner join, so freight letters whose customer has no Pessoa row are left out of the
        ' cache.
        sql.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = CartaFrete.Cd_Cliente")
        sql.AppendLine("WHERE    CartaFrete.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only freight letters in situation 2 count.
        sql.AppendLine("         And CartaFrete.No_SituacaoCartaFrete = 2")
        ' There is no HAVING in this block, so groups summing to zero or less are cached too. They
        ' only disappear if the whole summary line sums to zero.
        sql.AppendLine("GROUP BY CartaFrete.Cd_Cliente,")
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        sql.AppendLine("		 CartaFrete.Dt_Vencimento")
        sql.AppendLine("")
        sql.AppendLine("-- Venda em cartão não faturada")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         1 As No_Grupo,")
        sql.AppendLine("         'CONTA A RECEBER' As Ds_Grupo,")
        ' Same bucket rules, on the card sale's due date. Example: a sale due in 3 days gives
        ' DATEDIFF -3 and bucket 5.
        sql.AppendLine("		 Case When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) > 10 Then 1")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        sql.AppendLine("		 Case When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,VendaCartao.Dt_Vencimento,Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        ' Pessoa is reached here through BandeiraCartao.Cd_AdministradoraCartao, so both person
        ' columns describe the card administrator.
        sql.AppendLine("         Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        sql.AppendLine("		 VendaCartao.Dt_Vencimento,")
        ' The net amount is the sale minus the administration fee, with the fee rounded to cents
        ' per sale. Example: 200.00 at a rate of 2.5 gives a fee of 5.00 and a net of 195.00;
        ' 99.99 at 3 gives 2.9997, rounded to 3.00, and a net of 96.99. Rows are grouped under the
        ' card administrator, not the buyer.
        sql.AppendLine("		 Convert(Decimal(15,2),Sum(VendaCartao.Vl_VendaCartao - Round(VendaCartao.Vl_VendaCartao * BandeiraCartao.Tx_Administracao / 100,2))) As Vl_Total")
        sql.AppendLine("FROM     VendaCartao")
        ' BandeiraCartao supplies Tx_Administracao for the fee; a sale whose brand has no
        ' BandeiraCartao row is dropped by this inner join.
        sql.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_BandeiraCartao = VendaCartao.Cd_BandeiraCartao")
        sql.AppendLine("		 INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")
        sql.AppendLine("WHERE    VendaCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Ic_Fechada = 0 keeps only card sales still open.
        sql.AppendLine("         And VendaCartao.Ic_Fechada = 0")
        sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        ' Grouping by administrator and due date collapses all open card sales of one
        ' administrator on one date into a single cache row.
        sql.AppendLine("		 VendaCartao.Dt_Vencimento")
        sql.AppendLine("")
        sql.AppendLine("-- Vale não faturado")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT  @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("        1 As No_Grupo,")
        sql.AppendLine("        'CONTA A RECEBER' As Ds_Grupo,")
        ' A voucher has no due date, so it is aged as if due 10 days after Dt_Vale. Example: a
        ' voucher from 25 days ago gives DATEDIFF 15 and bucket 1; a voucher from today gives -10
        ' and bucket 6. The stored Dt_Vencimento is Dt_Vale itself, without the 10-day shift.
        sql.AppendLine("		 Case When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) > 10 Then 1")
        ' Example: a voucher dated exactly 10 days ago gives DATEDIFF 0 after the 10-day shift and
        ' lands in bucket 4. One dated 11 to 15 days ago gives 1 to 5 and bucket 3.
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        sql.AppendLine("		 Case When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,DateAdd(day,10,Vale.Dt_Vale),Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        sql.AppendLine("         Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        sql.AppendLine("	     Vale.Dt_Vale As Dt_Vencimento,")
        sql.AppendLine("	     Convert(Decimal(15,2),Sum(Vale.Vl_Vale)) As Vl_Total")
        sql.AppendLine("FROM     Vale")
        ' The voucher's customer must exist in Pessoa; the join uses Cd_Cliente alone.
        sql.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Vale.Cd_Cliente")
        sql.AppendLine("WHERE    Vale.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only vouchers not yet tied to a ContaAReceber count.
        sql.AppendLine("         And Vale.Cd_ContaAReceber Is Null")
        ' Grouping is by person and the raw Dt_Vale, not the shifted date, so vouchers of one
        ' person on one date form one cache row.
        sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        sql.AppendLine("		 Vale.Dt_Vale")
        sql.AppendLine("")
        sql.AppendLine("-- Resgate fidelidade não faturado")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         1 As No_Grupo,")
        sql.AppendLine("         'CONTA A RECEBER' As Ds_Grupo,")
        ' Same bucket rules, on the redemption's due date.
        sql.AppendLine("		 Case When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) > 10 Then 1")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        sql.AppendLine("		 Case When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ResgateFidelidadeAdministradora.Dt_Vencimento,Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        sql.AppendLine("         Pessoa.Cd_Pessoa,")
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        sql.AppendLine("         ResgateFidelidadeAdministradora.Dt_Vencimento,")
        sql.AppendLine("         Convert(Decimal(15,2),Sum(ResgateFidelidadeAdministradora.Vl_ResgateFidelidadeAdministradora)) As Vl_Total")
        sql.AppendLine("FROM     ResgateFidelidadeAdministradora")
        ' The program row is matched by user and program code. It supplies the loyalty
        ' administrator, whose Pessoa row gives Cd_Pessoa and Nm_Pessoa.
        sql.AppendLine("         INNER JOIN ProgramaFidelidadeAdministradora ON ProgramaFidelidadeAdministradora.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora = ResgateFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora")
        sql.AppendLine("		 INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = ProgramaFidelidadeAdministradora.Cd_AdministradoraFidelidade")
        ' Because this is an inner join, redemptions without a matching RecebimentoCupom row are
        ' left out.
        sql.AppendLine("		 INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = ResgateFidelidadeAdministradora.Cd_PessoaUsuaria")
        sql.AppendLine("		            And RecebimentoCupom.No_Recebimento = ResgateFidelidadeAdministradora.No_Recebimento")
        sql.AppendLine("WHERE    ResgateFidelidadeAdministradora.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Ic_Fechada = 0 keeps only redemptions not yet closed.
        sql.AppendLine("         And ResgateFidelidadeAdministradora.Ic_Fechada = 0")
        sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
        sql.AppendLine("         Pessoa.Nm_Pessoa,")
        ' One cache row per loyalty administrator and due date.
        sql.AppendLine("         ResgateFidelidadeAdministradora.Dt_Vencimento")
        sql.AppendLine("")
        sql.AppendLine("-- Fechamento cartão não creditado no banco")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         1 As No_Grupo,")
        sql.AppendLine("         'CONTA A RECEBER' As Ds_Grupo,")
        ' Same bucket rules, but on Dt_CreditoBanco, the expected bank credit date of each parcel.
        sql.AppendLine("		 Case When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) > 10 Then 1")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        sql.AppendLine("		 Case When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        sql.AppendLine("         Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        ' The credit date fills the Dt_Vencimento position of the cache, so the drill-down lists
        ' it as the due date.
        sql.AppendLine("		 ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        ' Each parcel is taken net of the administration fee, with the fee rounded to cents, as in
        ' the card-sale block.
        sql.AppendLine("		 Convert(Decimal(15,2),Sum(ParcelaFechamentoCartaoBandeira.Vl_Venda - (Round(ParcelaFechamentoCartaoBandeira.Vl_Venda * (BandeiraCartao.Tx_Administracao / 100),2)))) As Vl_Total")
        ' Example: a parcel with Vl_Venda 1,000.00 and a rate of 1.99 gives a fee of 19.90 and a
        ' net of 980.10. Two such parcels of one administrator on one credit date give one cache
        ' row of 1,960.20.
        sql.AppendLine("FROM     FechamentoCartao")
        ' The join chain runs from the closing to the closing per brand (user and closing), then
        ' to the parcels (user, closing and brand). BandeiraCartao then supplies the fee rate by
        ' administrator and brand, and Pessoa the administrator's name.
        sql.AppendLine("         INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                    And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao        ")
        sql.AppendLine("         INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        sql.AppendLine("					And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        sql.AppendLine("         INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        sql.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        sql.AppendLine("         LEFT JOIN  ContratoAdministradoraCartao ON ContratoAdministradoraCartao.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ContratoAdministradoraCartao.Cd_AdministradoraCartao = FechamentoCartao.Cd_AdministradoraCartao")
        ' Unlike the other receivable blocks, there is no closed flag here; the date test below
        ' alone decides which parcels count.
        sql.AppendLine("WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only parcels with a credit date after today count, so DATEDIFF is always negative here
        ' and only buckets 5 and 6 can occur. Both sides are cut to dates, so the time of day
        ' plays no part.
        sql.AppendLine("         And Convert(Date,ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco) > Convert(Date,Getdate())")
        sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        sql.AppendLine("		 ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco")
        sql.AppendLine("")
        sql.AppendLine("-- Conta a receber (faturas ou cheques devolvidos)")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT  @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("        1 As No_Grupo,")
        sql.AppendLine("         'CONTA A RECEBER' As Ds_Grupo,")
        ' Same bucket rules, on Dt_VencPro of each open receivable.
        sql.AppendLine("		 Case When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) > 10 Then 1")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        sql.AppendLine("		 Case When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAReceber.Dt_VencPro,Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        sql.AppendLine("         Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        sql.AppendLine("         ContaAReceber.Dt_VencPro, ")
        ' Vl_Saldo is the remaining balance, so partly received accounts count only for what is
        ' still open.
        sql.AppendLine("         Convert(Decimal(15,2),Sum(ContaAReceber.Vl_Saldo)) As Vl_Total")
        sql.AppendLine("FROM     ContaAReceber  ")
        sql.AppendLine("         LEFT JOIN TipoContaAReceber On ContaAReceber.Cd_TipoContaAReceber = TipoContaAReceber.Cd_TipoContaAReceber")
        sql.AppendLine("         LEFT JOIN CarCob On CarCob.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("                   And CarCob.Cd_CarCob = ContaAReceber.Cd_CarCob")
        sql.AppendLine("         LEFT JOIN Pessoa On ContaAReceber.Cd_Pessoa = Pessoa.Cd_Pessoa  ")
        sql.AppendLine("         LEFT JOIN Cliente On ContaAReceber.Cd_PessoaUsuaria = Cliente.Cd_PessoaUsuaria")
        sql.AppendLine("                   And ContaAReceber.Cd_Pessoa = Cliente.Cd_Cliente    ")
        sql.AppendLine("WHERE    ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only accounts with a positive balance and a payment situation other than 3 count. The
        ' LEFT JOIN to Pessoa keeps accounts without a person, and those group under a NULL
        ' person.
        sql.AppendLine("         And Vl_Saldo > 0 ")
        sql.AppendLine("         And No_SituacaoPagamento <> 3")
        ' One cache row per person and Dt_VencPro. Example: two open accounts of one person due
        ' the same day, with balances of 80.00 and 45.50, give one row of 125.50.
        sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        sql.AppendLine("         ContaAReceber.Dt_VencPro")
        sql.AppendLine("")
        sql.AppendLine("-- Conta a pagar")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        ' Group 2 reuses the seven bucket labels of the receivables, so the final summary tells
        ' payables from receivables only by No_Grupo and Ds_Grupo.
        sql.AppendLine("         2 As No_Grupo,")
        sql.AppendLine("         'CONTA A PAGAR' As Ds_Grupo,")
        ' Same bucket rules, on ContaAPagar.Dt_Vencimento. Example: a bill due yesterday gives
        ' DATEDIFF 1 and bucket 3.
        sql.AppendLine("		 Case When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) > 10 Then 1")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) Between 6 And 10 Then 2")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) Between 1 And 5  Then 3")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) = 0  Then 4")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) Between -5 And -1  Then 5")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) <= -6  Then 6")
        sql.AppendLine("			  Else 7")
        sql.AppendLine("		 End As No_Item,")
        sql.AppendLine("		 Case When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) > 10 Then '1-VENCIDA A MAIS DE 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) Between 6 And 10 Then '2-VENCIDA ENTRE 6 E 10 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) Between 1 And 5  Then '3-VENCIDA ENTRE 1 E 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) = 0  Then '4-VENCENDO HOJE'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) Between -5 And -1  Then '5-A VENCER EM 5 DIAS'")
        sql.AppendLine("			  When DATEDIFF(day,ContaAPagar.Dt_Vencimento,Getdate()) <= -6  Then '6-A VENCER A PARTIR DE 6 DIAS'")
        sql.AppendLine("			  Else '7-SEM VENCIMENTO'")
        sql.AppendLine("		 End As Ds_Item,")
        sql.AppendLine("         Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        sql.AppendLine("         ContaAPagar.Dt_Vencimento, ")
        ' Vl_SaldoDebito is summed as stored, so payables keep whatever sign the table gives them.
        sql.AppendLine("         Convert(Decimal(15,2),Sum(ContaAPagar.Vl_SaldoDebito)) As Vl_Total")
        sql.AppendLine("FROM     ContaAPagar")
        ' An inner join, so payables without a Pessoa row are left out, unlike the ContaAReceber
        ' block above, which reaches Pessoa through a LEFT JOIN.
        sql.AppendLine("         INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAPagar.Cd_Pessoa")
        sql.AppendLine("WHERE    ContaAPagar.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only payables with a situation of 2 or less count.
        sql.AppendLine("         And ContaAPagar.No_Situacao <= 2")
        sql.AppendLine("GROUP BY Pessoa.Cd_Pessoa,")
        sql.AppendLine("		 Pessoa.Nm_Pessoa,")
        ' One cache row per supplier and due date.
        sql.AppendLine("         ContaAPagar.Dt_Vencimento")
        sql.AppendLine("")
        sql.AppendLine("-- Saldo caixa geral")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT  @DsSerieHD As Id_SerieHD,")
        ' Group 3 lines carry no person or date, and each line is told apart only by Ds_Item.
        sql.AppendLine("        3 As No_Grupo,")
        sql.AppendLine("         'DISPONÍVEL' As Ds_Grupo,")
        ' Every available-balance line uses No_Item 0. The summary keeps them apart by Ds_Item,
        ' but drill-down by NoItem 0 returns them all together, with NULL person and date.
        sql.AppendLine("		 0 As No_Item,")
        ' The cash line is labelled 'CAIXA'; together with the bank lines below it forms group 3.
        sql.AppendLine("         'CAIXA' As Ds_Item,")
        sql.AppendLine("         NULL As Cd_Pessoa,")
        sql.AppendLine("		 NULL As Nm_Pessoa,")
        sql.AppendLine("         NULL As Dt_Vencimento, ")
        ' This SELECT has no FROM, so exactly one row is inserted. The latest unreconciled balance
        ' is preferred, and the latest reconciled one is the fallback. If neither exists, Vl_Total
        ' is NULL and the final HAVING drops the line.
        sql.AppendLine("         IsNull((SELECT   TOP 1 ")
        sql.AppendLine("	                      Vl_Saldo")
        sql.AppendLine("                 FROM     LANCAIXAGERAL")
        sql.AppendLine("                 WHERE    Cd_PessoaUsuaria = 1")
        sql.AppendLine("                          AND Ic_Conciliado = 0")
        ' Descending date, then descending transaction number, picks the balance left after the
        ' newest unreconciled entry. Among entries on the same date, the highest number wins.
        sql.AppendLine("                 ORDER BY DT_LANCAMENTO Desc,")
        sql.AppendLine("                          NO_LANCAMENTOCAIXAGERAL Desc),")
        sql.AppendLine("                (SELECT   TOP 1")
        sql.AppendLine("	                      Vl_Saldo")
        sql.AppendLine("                 FROM     LANCAIXAGERAL")
        sql.AppendLine("                 WHERE    Cd_PessoaUsuaria = 1")
        sql.AppendLine("                          AND Ic_Conciliado <> 0")
        ' The reconciled fallback is ordered by DT_CONCILIACAO, the reconciliation date, instead
        ' of the entry date.
        sql.AppendLine("                 ORDER BY DT_CONCILIACAO Desc,")
        sql.AppendLine("                          NO_LANCAMENTOCAIXAGERAL Desc)) As Vl_Total")
        sql.AppendLine("")
        sql.AppendLine("-- Saldo conta banco")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         3 As No_Grupo,")
        sql.AppendLine("         'DISPONÍVEL' As Ds_Grupo,")
        ' Example: bank 1, agency 1234 and account 56789 give 'BCO:1-AG:1234-CONTA:56789 ' plus
        ' the holder's name, cut at 50 characters. Convert(Varchar, ...) without a length allows
        ' up to 30 characters. Under the default CONCAT_NULL_YIELDS_NULL setting, a NULL holder
        ' name makes the whole label NULL.
        sql.AppendLine("		 0 As No_Item,")
        ' The label is built from bank, agency, account and holder, and cut to its first 50
        ' characters.
        sql.AppendLine("         Substring('BCO:' + Convert(Varchar,ConBan.Cd_Banco) + '-AG:' + Convert(Varchar,ConBan.Cd_Agencia) + '-CONTA:' + Convert(Varchar,ConBan.Cd_Conta)  + ' ' + ConBan.Nm_Correntista,1,50) As Ds_Item,")
        sql.AppendLine("         NULL As Cd_Pessoa,")
        sql.AppendLine("		 NULL As Nm_Pessoa,")
        sql.AppendLine("         NULL As Dt_Vencimento, ")
        ' One row is inserted per ConBan row, with the same unreconciled-then-reconciled
        ' preference per account. Ties on the date are broken by the smaller value first, then by
        ' the higher transaction number.
        sql.AppendLine("         IsNull((SELECT   TOP 1 ")
        sql.AppendLine("		                  Vl_Saldo")
        sql.AppendLine("                 FROM     LanCcBancaria")
        sql.AppendLine("                 WHERE    Cd_PessoaUsuaria = ConBan.Cd_PessoaUsuaria")
        sql.AppendLine("                          AND Cd_Banco = ConBan.Cd_Banco")
        sql.AppendLine("                          AND Cd_Agencia = ConBan.Cd_Agencia")
        sql.AppendLine("                          AND Cd_Conta = ConBan.Cd_Conta")
        sql.AppendLine("                          AND Ic_Conciliado = 0")
        ' Unreconciled lines are ordered by their expected date DT_LANPREVISTO, while the
        ' reconciled fallback below uses Dt_LanRealizado, the realised date.
        sql.AppendLine("                 ORDER BY DT_LANPREVISTO DESC,")
        sql.AppendLine("                          VL_LANCAMENTO ASC,")
        sql.AppendLine("                          NO_LanCcBancaria DESC),")
        sql.AppendLine("                (SELECT   TOP 1")
        sql.AppendLine("				          Vl_Saldo")
        sql.AppendLine("                 FROM     LanCcBancaria")
        sql.AppendLine("                 WHERE    Cd_PessoaUsuaria = ConBan.Cd_PessoaUsuaria")
        sql.AppendLine("                          AND Cd_Banco = ConBan.Cd_Banco")
        sql.AppendLine("                          AND Cd_Agencia = ConBan.Cd_Agencia")
        sql.AppendLine("                          AND Cd_Conta = ConBan.Cd_Conta ")
        sql.AppendLine("                          AND Ic_Conciliado <> 0")
        sql.AppendLine("                 ORDER BY Dt_LanRealizado DESC,")
        sql.AppendLine("                          Vl_Lancamento ASC,")
        sql.AppendLine("                          NO_LanCcBancaria DESC)) As Vl_Total")
        sql.AppendLine("FROM     ConBan")
        sql.AppendLine("")
        sql.AppendLine("-- Fluxo de caixa mês - Pago")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT  @DsSerieHD As Id_SerieHD,")
        ' Group 4 holds two lines, PAGO and RECEBIDO. Each is a single sum over this user's
        ' entries dated between @DtInicial and @DtFinal.
        sql.AppendLine("        4 As No_Grupo,")
        sql.AppendLine("         'FLUXO CAIXA DESSE MÊS' As Ds_Grupo,")
        sql.AppendLine("		 0 As No_Item,")
        sql.AppendLine("         'PAGO' As Ds_Item,")
        sql.AppendLine("         NULL As Cd_Pessoa,")
        sql.AppendLine("		 NULL As Nm_Pessoa,")
        sql.AppendLine("         NULL As Dt_Vencimento, ")
        ' A sum over no rows is NULL, but the row is still inserted and is later dropped by the
        ' final HAVING. Because of the INNER JOIN to ContaGerencial, entries with a NULL or
        ' unmatched account are not counted; the regeneration above writes NULL accounts for most
        ' types.
        sql.AppendLine("         Sum(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa)")
        ' Example: entries of -150.00, -50.00 and 300.00 in the range, all with a registered
        ' account, give PAGO -200.00 here and RECEBIDO 300.00 in the next block.
        sql.AppendLine("FROM     LancamentoFluxoCaixa")
        ' ContaGerencial is aliased B and matched on user and account, so an entry only counts if
        ' its account is registered for the same user.
        sql.AppendLine("         INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        sql.AppendLine("	                And B.Cd_ContaGerencial = LancamentoFluxoCaixa.Cd_ContaGerencial")
        sql.AppendLine("WHERE    LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Between includes both bounds. If @DtFinal carries midnight, entries with a later time on
        ' that day fall outside.
        sql.AppendLine("         And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtInicial And @DtFinal")
        ' Paid means a value below zero and received means above zero, so paid totals are negative
        ' and zero-value entries fall in neither.
        sql.AppendLine("	     And LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa < 0")
        sql.AppendLine("")
        sql.AppendLine("-- Fluxo de caixa mês - recebido")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         4 As No_Grupo,")
        sql.AppendLine("         'FLUXO CAIXA DESSE MÊS' As Ds_Grupo,")
        sql.AppendLine("		 0 As No_Item,")
        sql.AppendLine("         'RECEBIDO' As Ds_Item,")
        sql.AppendLine("         NULL As Cd_Pessoa,")
        sql.AppendLine("		 NULL As Nm_Pessoa,")
        sql.AppendLine("         NULL As Dt_Vencimento, ")
        ' Unlike the receivable blocks, these sums are not converted to Decimal(15,2); the value
        ' goes into the cache column as that column's type allows.
        sql.AppendLine("         Sum(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa)")
        sql.AppendLine("FROM     LancamentoFluxoCaixa")
        sql.AppendLine("         INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        sql.AppendLine("	                And B.Cd_ContaGerencial = LancamentoFluxoCaixa.Cd_ContaGerencial")
        sql.AppendLine("WHERE    LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa Between @DtInicial And @DtFinal")
        sql.AppendLine("	     And LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa > 0")
        sql.AppendLine("")
        sql.AppendLine("-- Fluxo de caixa Hoje - Pago")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        sql.AppendLine("         5 As No_Grupo,")
        ' The filter below uses the day before the server's current date, which matches the group
        ' label.
        sql.AppendLine("         'FLUXO DE CAIXA DE ONTEM' As Ds_Grupo,")
        sql.AppendLine("		 0 As No_Item,")
        sql.AppendLine("         'PAGO' As Ds_Item,")
        sql.AppendLine("         NULL As Cd_Pessoa,")
        sql.AppendLine("		 NULL As Nm_Pessoa,")
        sql.AppendLine("         NULL As Dt_Vencimento, ")
        ' Example: with a server date of the 15th, only entries dated exactly the 14th at 00:00
        ' count. The regeneration batch writes dates at midnight, so its entries match.
        sql.AppendLine("         Sum(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa)")
        sql.AppendLine("FROM     LancamentoFluxoCaixa")
        sql.AppendLine("         INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        sql.AppendLine("	                And B.Cd_ContaGerencial = LancamentoFluxoCaixa.Cd_ContaGerencial")
        sql.AppendLine("WHERE    LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' This is an equality test against a date with no time, so an entry whose date carries a
        ' time of day does not match.
        sql.AppendLine("         And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa = DateAdd(day,-1,Convert(Date,Getdate()))")
        sql.AppendLine("	     And LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa < 0")
        sql.AppendLine("")
        sql.AppendLine("-- Fluxo de caixa mês - recebido")
        sql.AppendLine("INSERT INTO CacheResumoFinanceiro")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        ' Group 5 repeats the two lines of group 4 for the single day before the server's date.
        sql.AppendLine("         5 As No_Grupo,")
        sql.AppendLine("         'FLUXO DE CAIXA DE ONTEM' As Ds_Grupo,")
        sql.AppendLine("		 0 As No_Item,")
        sql.AppendLine("         'RECEBIDO' As Ds_Item,")
        sql.AppendLine("         NULL As Cd_Pessoa,")
        sql.AppendLine("		 NULL As Nm_Pessoa,")
        sql.AppendLine("         NULL As Dt_Vencimento, ")
        sql.AppendLine("         Sum(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa)")
        sql.AppendLine("FROM     LancamentoFluxoCaixa")
        sql.AppendLine("         INNER JOIN ContaGerencial As B ON B.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        sql.AppendLine("	                And B.Cd_ContaGerencial = LancamentoFluxoCaixa.Cd_ContaGerencial")
        sql.AppendLine("WHERE    LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Same date test as the PAGO line above, with the sign test reversed.
        sql.AppendLine("         And LancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa = DateAdd(day,-1,Convert(Date,Getdate()))")
        sql.AppendLine("	     And LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa > 0")
        sql.AppendLine("")
        ' The result is totals per group and item for this DsSerieHD. HAVING drops zero and NULL
        ' totals, so empty sections vanish. There is no ORDER BY, so the row order is not fixed.
        sql.AppendLine("SELECT   No_Grupo,")
        sql.AppendLine("         Ds_Grupo,")
        sql.AppendLine("		 No_Item,")
        sql.AppendLine("         Ds_Item,")
        ' Example: three cache rows of group 1, bucket 3, with 100.00, 50.00 and -20.00 give one
        ' line of 130.00.
        sql.AppendLine("		 Sum(Vl_Total) As Vl_Total")
        sql.AppendLine("FROM     CacheResumoFinanceiro")
        ' Only rows of this run's key are totalled, so cache rows of other DsSerieHD values in the
        ' same table do not mix in.
        sql.AppendLine("Where    Id_SerieHD =@DsSerieHD")
        ' Ds_Item is part of the grouping, so each bank account in group 3 stays a separate line
        ' even though all share No_Item 0.
        sql.AppendLine("GROUP BY No_Grupo,")
        sql.AppendLine("         Ds_Grupo,")
        sql.AppendLine("		 No_Item,")
        sql.AppendLine("         Ds_Item")
        sql.AppendLine("HAVING   Sum(Vl_Total) <> 0")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Drill-down into the cache rows written by the summary query with the same DsSerieHD. It
    ''' returns nothing until that query has run, and it returns the old rows until that query runs
    ''' again. DsSerieHD alone scopes the rows; there is no user filter.
    ''' </summary>
    Friend Shared Function _consultarPosicaoFinanceiraAnaliticaSQL(ByVal DsSerieHD As String, ByVal NoGrupo As Integer, ByVal NoItem As Integer) As String

        Dim sql = New StringBuilder
        ' Only person, date and value come back, since the caller already knows the group and item
        ' of the summary line it drilled into.
        sql.AppendLine("SELECT  Cd_Pessoa,")
        sql.AppendLine("        Nm_Pessoa,")
        sql.AppendLine("        Dt_Vencimento,")
        sql.AppendLine("        Vl_Total")
        sql.AppendLine("FROM    CacheResumoFinanceiro")
        ' Example: @NoGrupo 1 and @NoItem 3 return the receivable rows aged 1 to 5 days overdue.
        ' There is one row per source block, person and due date, not summed across blocks.
        sql.AppendLine("WHERE   No_Grupo = @NoGrupo")
        sql.AppendLine("        And No_Item = @NoItem")
        sql.AppendLine("        And Id_SerieHD = @DsSerieHD")
        ' In SQL Server, NULL names sort first in ascending order, which puts the balance and
        ' cash-flow rows without a person at the top.
        sql.AppendLine("ORDER BY Nm_Pessoa,")
        ' Rows with the same name are ordered by date; rows equal on both come back in no fixed
        ' order.
        sql.AppendLine("         Dt_Vencimento")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Turns "(1,2,3)" or "1, 2,3" into "(1,2,3)" for splicing after IN. An empty or Nothing input
    ''' gives "()", which SQL Server rejects inside IN, so at least one number is required. A
    ''' non-numeric item throws FormatException, and a value beyond the Int64 range throws
    ''' OverflowException, both before any SQL is built.
    ''' </summary>
    Private Shared Function _formatarListaNoLancamentos(ByVal DsListNoLancamentos As String) As String

        ' Nothing is treated as an empty string.
        Dim lista = If(DsListNoLancamentos, String.Empty).Trim
        ' Only one outer pair of parentheses is stripped, so "((1))" leaves "(1)" and the parse
        ' fails.
        If lista.StartsWith("(", StringComparison.Ordinal) AndAlso lista.EndsWith(")", StringComparison.Ordinal) Then
            ' Example: '(4, 5)' becomes '4, 5' here and '(4,5)' after the loop. '4, 5)' keeps its
            ' ')' because the start does not match, and its last item then fails to parse.
            lista = lista.Substring(1, lista.Length - 2)
        End If

        ' The normalised numbers are collected here so they can be joined with bare commas.
        Dim numeros = New List(Of String)
        ' Split keeps empty pieces and the spaces around each number, and a list with no commas
        ' yields a single piece.
        For Each item In lista.Split(","c)
            ' Empty items from doubled or trailing commas are skipped, so "1,,2," gives "(1,2)".
            If item.Trim.Length = 0 Then Continue For
            ' Each item is parsed and written back, so only digits and an optional minus sign
            ' reach the SQL text. For example, "+7" and "007" both become "7". AllowLeadingSign
            ' alone rejects inner spaces, decimal points and currency symbols, so "1 2" fails;
            ' Trim already removed the outer spaces.
            numeros.Add(Long.Parse(item.Trim, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
        Next

        ' Example: ' 10 , -3 ' gives '(10,-3)'.
        Return "(" & String.Join(",", numeros) & ")"

    End Function

    Friend Shared Function _gerarLancamentoFluxoDeCaixaSQL(ByVal DsListNoLancamentos As String) As String

        ' The list is normalised once, and every IN clause below splices this same string, so all
        ' blocks work on the same set of transactions.
        DsListNoLancamentos = _formatarListaNoLancamentos(DsListNoLancamentos)

        ' The batch opens with a blank line and separates its statements with blank lines; only
        ' the statement order matters to SQL Server.
        Dim sql = New StringBuilder
        sql.AppendLine("")
        ' Existing entries for the listed transactions are removed first, so running again for the
        ' same list replaces entries instead of adding a second copy. Only entries tied through
        ' No_LanCcBancaria are touched; entries tied to the general cash book stay. IN followed by
        ' a line break and then the list is still valid T-SQL.
        sql.AppendLine("DELETE")
        sql.AppendLine("FROM   LancamentoFluxoCaixa")
        sql.AppendLine("WHERE  LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only this user's entries are removed, so another user's entries tied to the same
        ' transaction numbers stay in place.
        sql.AppendLine("       And LancamentoFluxoCaixa.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("")
        ' This removes a staging table left by an earlier run in the same session; CREATE TABLE
        ' would fail while the name still exists.
        sql.AppendLine("if object_id('tempdb..#tempLancamentoFluxoCaixa') is not null")
        ' The drop runs only when the temp table exists, so a first run in a session skips it.
        sql.AppendLine("   drop table #tempLancamentoFluxoCaixa")
        sql.AppendLine("")
        ' The sequencer is reset to the current maximum after the delete, so new ids continue from
        ' whatever is left. If the deleted entries held the highest ids, those numbers are handed
        ' out again. The maximum is taken over every user's entries, so ids stay unique across the
        ' whole table.
        sql.AppendLine("UPDATE  SequenciadorGeral ")
        ' IsNull gives 0 when the table is empty, so the first entry issued afterwards gets id 1.
        sql.AppendLine("SET     No_Sequencial = IsNull((SELECT Max(Cd_LancamentoFluxoCaixa) FROM LancamentoFluxoCaixa),0)")
        ' Only the 'Cd_LancamentoFluxoCaixa' row of SequenciadorGeral changes here, and the final
        ' insert reads the value back from that same row.
        sql.AppendLine("WHERE   Nm_Atributo = 'Cd_LancamentoFluxoCaixa'")
        sql.AppendLine("")
        ' Staging rows carry 0 as a placeholder id; the real ids are assigned in the final insert.
        ' The inserts below name no columns, so every SELECT must list its values in this column
        ' order. The money type keeps four decimals, which matches the Round(...,4) used in the
        ' split blocks.
        sql.AppendLine("CREATE TABLE #tempLancamentoFluxoCaixa(")
        sql.AppendLine("   Cd_PessoaUsuaria              int NOT NULL,")
        ' Declared NOT NULL, which is why every block writes the literal 0 instead of leaving the
        ' id out.
        sql.AppendLine("   Cd_LancamentoFluxoCaixa       int NOT NULL,")
        sql.AppendLine("   Cd_TipoLancamentoFluxoCaixa   int NOT NULL,")
        ' Nullable because most blocks have no account to give; the expense blocks fill it from
        ' ItemDespesa and the resale block from Produto.
        sql.AppendLine("   Cd_ContaGerencial             int NULL,")
        sql.AppendLine("   No_OrigemLancamentoFluxoCaixa int NOT NULL,")
        sql.AppendLine("   No_LanCcBancaria              int NULL,")
        sql.AppendLine("   No_LancamentoCaixaGeral       int NULL,")
        ' A datetime column, so the Convert(Date, ...) values staged by the blocks are stored at
        ' midnight and later copied unchanged.
        sql.AppendLine("   Dt_LancamentoFluxoCaixa       datetime NOT NULL,")
        ' Nullable, so a NULL source value is staged as NULL rather than rejected.
        sql.AppendLine("   Vl_LancamentoFluxoCaixa       money NULL)")
        sql.AppendLine("")
        ' The blocks run in this order, and each one skips any transaction already staged by an
        ' earlier block (the Not Exists at its end), so the first block that matches decides the
        ' type. Within a single INSERT, Not Exists sees the table as it was before that statement,
        ' so all item rows of one transaction from the same block are kept. Moving a block changes
        ' which type wins when a transaction matches several blocks.
        sql.AppendLine("-- OUTRAS RECEITAS")
        sql.AppendLine("-- 3 - OUTRAS RECEITAS - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        ' Every block's SELECT lists its values in the temp table's column order: user,
        ' placeholder id, type, account, origin, transaction, cash-book number, date and value.
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       3 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        ' Every block in this batch writes origin 1 and a NULL cash-book number, so all
        ' regenerated entries are tied to a bank transaction.
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        ' Convert(Date, ...) drops the time of day, so each entry is dated by the calendar day of
        ' Dt_LanRealizado.
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' The bank value is split across the revenue items in proportion to each item. Example: a
        ' bank value of 300.00, a Receita total of 1,000.00 and an item of 250.00 give
        ' 300/1000*250 = 75.0000. The parts add back up to the bank value only up to the rounding
        ' to 4 places. Receita.Vl_Total must be non-zero for the division.
        sql.AppendLine("       Round((Convert(Float,LanCcBancaria.Vl_Lancamento) / Convert(Float,Receita.Vl_Total)) * Convert(Float,ItemReceita.Vl_Lancamento),4) As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        ' Joining TipoLancamentoFluxoCaixa on a literal type means a block yields nothing unless
        ' the user has that type registered. The type-19 and type-20 blocks have no such join.
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        ' Only user and literal type are matched, so this join adds one row per matching
        ' TipoLancamentoFluxoCaixa row; a user with exactly one such row leaves the row count
        ' unchanged.
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 3")
        ' The chain runs bank line, RecebimentoPorLanCcBancaria, Recebimento,
        ' RecebimentoDeReceita, Receita, ItemReceita. It yields one row per revenue item, so one
        ' bank line can stage several entries.
        sql.AppendLine("       INNER JOIN RecebimentoPorLanCcBancaria ON RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoPorLanCcBancaria.No_Recebimento")
        sql.AppendLine("       INNER JOIN RecebimentoDeReceita ON RecebimentoDeReceita.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoDeReceita.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("       INNER JOIN Receita ON Receita.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Receita.No_Receita = RecebimentoDeReceita.No_Receita")
        sql.AppendLine("       INNER JOIN ItemReceita ON ItemReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        sql.AppendLine("                 And ItemReceita.Cd_SeqReceita = Receita.Cd_SeqReceita")
        ' All blocks filter on the bank line's user, and their joins carry that same user through
        ' every linked table.
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only reconciled transactions produce entries. A listed transaction that is not
        ' reconciled loses its entries in the delete above and gets none back.
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        ' Every block repeats the same three filters: this user, reconciled, and in the spliced
        ' list. The list text is identical in all of them.
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        ' Not Exists matches on the transaction number only. Staged rows all belong to
        ' @CdPessoaUsuaria, so the user needs no separate test.
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- OUTRAS RECEITAS")
        sql.AppendLine("-- 4 - CONTA A RECEBER DE OUTRAS RECEITAS - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Every row this block can find also satisfies block 3's joins and filters, so it stages
        ' entries only for a user that has type 4 registered but not type 3.
        sql.AppendLine("       4 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       Round((Convert(Float,LanCcBancaria.Vl_Lancamento) / Convert(Float,Receita.Vl_Total)) * Convert(Float,ItemReceita.Vl_Lancamento),4)  As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 4")
        sql.AppendLine("       INNER JOIN RecebimentoPorLanCcBancaria ON RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoPorLanCcBancaria.No_Recebimento")
        sql.AppendLine("       INNER JOIN RecebimentoDeReceita ON RecebimentoDeReceita.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoDeReceita.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("       INNER JOIN Receita ON Receita.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Receita.No_Receita = RecebimentoDeReceita.No_Receita")
        sql.AppendLine("       INNER JOIN ItemReceita ON ItemReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemReceita.Cd_SeqReceita = Receita.Cd_SeqReceita")
        sql.AppendLine("       INNER JOIN ContaAReceberDeReceita ON ContaAReceberDeReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAReceberDeReceita.Cd_ContaAReceber = Receita.No_Receita")
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = ContaAReceberDeReceita.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAReceber.Cd_ContaAReceber = ContaAReceberDeReceita.Cd_ContaAReceber")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- DESPESAS")
        sql.AppendLine("-- 5 - DESPESA - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 Cd_LancamentoFluxoCaixa,")
        ' Covers expenses paid directly. The chain runs bank line, PagamentoPorLanCcBancaria,
        ' Pagamento, PagamentoDeDespesa, Despesa, ItemDespesa, with one staged row per expense
        ' item.
        sql.AppendLine("       5 As Cd_TipoLancamentoFluxoCaixa,")
        ' Expense entries take their management account from the expense item. Most other blocks
        ' leave it NULL.
        sql.AppendLine("       ItemDespesa.Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' This is the same proportional split, applied to expense items. Example: a bank value of
        ' -120.00, a Despesa total of 400.00 and an item of 100.00 give -30.0000; the sign follows
        ' the bank value. Despesa.Vl_Total must be non-zero.
        sql.AppendLine("       Round((Convert(Float,LanCcBancaria.Vl_Lancamento) / Convert(Float,Despesa.Vl_Total)) * Convert(Float,ItemDespesa.Vl_Lancamento),4)  As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 5")
        sql.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoPorLanCcBancaria.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoDeDespesa ON PagamentoDeDespesa.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoDeDespesa.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN Despesa ON Despesa.Cd_PessoaUsuaria = PagamentoDeDespesa.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Despesa.No_Despesa = PagamentoDeDespesa.No_Despesa")
        sql.AppendLine("       INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- DESPESAS")
        sql.AppendLine("-- 6 - CONTA A PAGAR DE DESPESA - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Reached only for transactions block 5 did not claim. It follows the payment to a
        ' ContaAPagar and from there through ContaAPagarDeDespesa to the expense items.
        sql.AppendLine("       6 As Cd_TipoLancamentoFluxoCaixa,")
        ' The account again comes from the expense item, so the split entries of one payment can
        ' land on different accounts.
        sql.AppendLine("       ItemDespesa.Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' The split works as in block 5. Example: a payment of -60.00 on a payable whose expense
        ' totals 240.00, with items of 200.00 and 40.00, stages -50.0000 and -10.0000.
        sql.AppendLine("       Round((Convert(Float,LanCcBancaria.Vl_Lancamento) / Convert(Float,Despesa.Vl_Total)) * Convert(Float,ItemDespesa.Vl_Lancamento),4)  As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 6")
        sql.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoPorLanCcBancaria.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoDeConta ON PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagar.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN ContaAPagarDeDespesa ON ContaAPagarDeDespesa.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagarDeDespesa.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN Despesa ON Despesa.Cd_PessoaUsuaria = ContaAPagarDeDespesa.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Despesa.No_Despesa = ContaAPagarDeDespesa.No_Despesa")
        sql.AppendLine("       INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- DESPESAS")
        sql.AppendLine("-- 7 - CONTA A PAGAR DE PRODUTOS PARA REVENDA - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Payables that came from an incoming note reach this block. The chain runs payment,
        ' PagamentoDeConta, ContaAPagar, ContaAPagarDeNotaEntrada, then NotaEntrada by supplier,
        ' note type and number, then its items and products.
        sql.AppendLine("       7 As Cd_TipoLancamentoFluxoCaixa,")
        ' For goods bought for resale, the account comes from the product's
        ' Cd_ContaMargemContribuicao, not from a ContaGerencial link.
        sql.AppendLine("       Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' Each item value is qty × final unit price rounded to cents, and that value is then
        ' prorated like the blocks above. Example: a note total of 200.00, a payment of 50.00 and
        ' an item of 4 × 2.50 = 10.00 give 50/200*10 = 2.5000. NotaEntrada.Vl_Total must be
        ' non-zero.
        sql.AppendLine("       Round((Convert(Float,LanCCBancaria.Vl_Lancamento) / Convert(Float,NotaEntrada.Vl_Total)) * Convert(Float,Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitFinal,2)),4)  As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 7")
        sql.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoPorLanCcBancaria.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoDeConta ON PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagar.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN ContaAPagarDeNotaEntrada ON ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagarDeNotaEntrada.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN NotaEntrada ON NotaEntrada.Cd_PessoaUsuaria = ContaAPagarDeNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaEntrada.Cd_Fornecedor = ContaAPagarDeNotaEntrada.Cd_Fornecedor")
        sql.AppendLine("                  And NotaEntrada.Cd_TipoNF = ContaAPagarDeNotaEntrada.Cd_TipoNF")
        sql.AppendLine("                  And NotaEntrada.No_Nota = ContaAPagarDeNotaEntrada.No_Nota")
        ' Items are matched to the note through No_Entrada, and each item needs its Produto row,
        ' whose Cd_ContaMargemContribuicao becomes the account.
        sql.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- DESPESAS")
        sql.AppendLine("-- 8 - CONTA A RECEBER - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Receipts of a ContaAReceber reach this block through Recebimento.Cd_ContaAReceber, and
        ' no item split is applied.
        sql.AppendLine("       8 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' The full bank value is used here with no split, so each matching ContaAReceber row
        ' stages the whole amount.
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 8")
        sql.AppendLine("       INNER JOIN RecebimentoPorLanCcBancaria ON RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Recebimento.No_Recebimento =  RecebimentoPorLanCcBancaria.No_Recebimento")
        ' Example: a reconciled bank line of 500.00 tied to one receipt of one account stages a
        ' single entry of 500.00.
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAReceber.Cd_ContaAReceber = Recebimento.Cd_ContaAReceber")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- DESPESA DE EMPRESTIMO")
        sql.AppendLine("-- 9 - EMPRESA EMPRESTA - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Loan lines are matched through Emprestimo.No_LanCcBancaria, where the loan row points
        ' straight at the bank line.
        sql.AppendLine("       9 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' The whole bank value is staged, with the sign it has on the bank line.
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 9")
        sql.AppendLine("       INNER JOIN Emprestimo ON Emprestimo.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Emprestimo.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        ' Only operation 1 loans land here, and operation 2 lands in the next block. A transaction
        ' tied to a loan with any other operation number gets no entry, because the catch-all
        ' block at the end excludes every transaction that has an Emprestimo row.
        sql.AppendLine("       And Emprestimo.No_Operacao = 1")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- RECEITA DE EMPRESTIMO")
        sql.AppendLine("-- 10 - EMPRESTIMO OBTIDO - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Same direct loan match as block 9, with operation 2 instead of 1.
        sql.AppendLine("       10 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento Bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 10")
        sql.AppendLine("       INNER JOIN Emprestimo ON Emprestimo.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Emprestimo.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The operation test comes before the reconciled test here, and the order of conditions
        ' inside the WHERE does not change the result.
        sql.AppendLine("       And Emprestimo.No_Operacao = 2")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("--DEPÓSITO BANCÁRIO EM DINHEIRO")
        sql.AppendLine("--11 - DEPOSITO - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Deposits are driven from DepositoCCBancaria and joined back to the bank line, giving one
        ' staged row per deposit row.
        sql.AppendLine("       11 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' The value is the cash part of the deposit, not the bank line value.
        sql.AppendLine("       DepositoCCBancaria.Vl_DepositoEmDinheiro As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   DepositoCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = DepositoCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 11")
        sql.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = DepositoCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = DepositoCCBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        ' Deposits with a zero cash amount are left for the cheque block that follows.
        sql.AppendLine("       And DepositoCCBancaria.Vl_DepositoEmDinheiro <> 0")
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("--DEPÓSITO BANCÁRIO EM CHEQUE")
        sql.AppendLine("--12 - DEPOSITO - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       12 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' This block reaches only deposits that the cash block did not claim, which are those
        ' whose cash amount is zero.
        sql.AppendLine("       DepositoCCBancaria.Vl_DepositoEmCheque As Vl_LancamentoFluxoCaixa")
        ' Example: a deposit with 0.00 in cash and 350.00 in cheques fails the cash block's test
        ' and stages 350.00 here.
        sql.AppendLine("FROM   DepositoCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = DepositoCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 12")
        sql.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = DepositoCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And LanCcBancaria.No_LanCcBancaria = DepositoCCBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("--TRANSFERENCIA BANCO")
        sql.AppendLine("--13 - TRANSFERENCIA BANCARIA (SAIDA)")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCCBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Bank transfers are staged with their own bank value, so the sign shows which way the
        ' money moved.
        sql.AppendLine("       13 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento Bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCCBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 13")
        ' This matches the origin leg of a transfer, and the next block matches the destination
        ' leg. Both legs become separate type-13 entries, each with the sign of its own bank
        ' value.
        sql.AppendLine("       INNER JOIN TransferenciaBanco ON TransferenciaBanco.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        ' Origin leg, matched on No_LanCcBancariaOrigem.
        sql.AppendLine("                  And TransferenciaBanco.No_LanCcBancariaOrigem = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("--TRANSFERENCIA BANCO")
        sql.AppendLine("--13 - TRANSFERENCIA BANCARIA (ENTRADA)")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCCBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       13 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento Bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCCBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 13")
        sql.AppendLine("       INNER JOIN TransferenciaBanco ON TransferenciaBanco.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        ' Example: a transfer recorded as -1,000.00 on the origin line and +1,000.00 on the
        ' destination line, both listed, stages two type-13 entries that cancel in any total.
        sql.AppendLine("                  And TransferenciaBanco.No_LanCcBancariaDestino = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- RECEITA")
        sql.AppendLine("-- 14 - COLETA DE SANGRIA")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Type 14 takes the whole bank value of lines tied to a ColetaDeSangria row.
        sql.AppendLine("       14 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 14")
        sql.AppendLine("       INNER JOIN ColetaDeSangria ON ColetaDeSangria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ColetaDeSangria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- RECEITA")
        sql.AppendLine("-- 15 - AJUSTE NA COLETA DE SANGRIA")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Type 15 matches lines tied to ConferenciaDeColetaDeSangria; block 14 runs first, so a
        ' line tied to both tables becomes type 14.
        sql.AppendLine("       15 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 15")
        sql.AppendLine("       INNER JOIN ConferenciaDeColetaDeSangria ON ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ConferenciaDeColetaDeSangria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- RECEITA")
        sql.AppendLine("-- 16 - RECEBIMENTO DE VENDA EM CARTAO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' First of two type-16 blocks, both of which stage the whole bank value.
        sql.AppendLine("       16 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 16")
        ' Card credits tied to a closing parcel are claimed here. The EDI block below sees only
        ' transactions this block did not claim.
        sql.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- RECEITA")
        sql.AppendLine("-- 16 - RECEBIMENTO DE VENDA EM CARTAO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        ' Every selected column comes from LanCcBancaria or a constant, so several EDI rows
        ' pointing at the same transaction give identical rows. Distinct collapses them; without
        ' it the full value would be staged once per EDI row.
        sql.AppendLine("SELECT Distinct")
        sql.AppendLine("       LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       16 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 16")
        ' A bank line tied to EDI rows but claimed by no earlier block reaches this block; the EDI
        ' table adds no selected column.
        sql.AppendLine("       INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ResumoEletronicoCartaoEDI.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- DESPESAS")
        sql.AppendLine("-- 17 - CONTA A PAGAR DE FOLHA DE PAGAMENTO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Payroll payments follow the payment chain to ContaAPagar and then to
        ' FolhaDePagamentoFuncionario, and the whole bank value is staged.
        sql.AppendLine("       17 As Cd_TipoLancamentoFluxoCaixa,")
        ' Payroll entries carry no management account.
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCcBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 17")
        sql.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoPorLanCcBancaria.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoDeConta ON PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagar.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN FolhaDePagamentoFuncionario ON FolhaDePagamentoFuncionario.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sql.AppendLine("                  And FolhaDePagamentoFuncionario.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- CHEQUE DEVOLVIDO")
        sql.AppendLine("-- 19 - CHEQUE DEVOLVIDO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' First of three type-19 blocks, matching bank lines referenced from
        ' ContaAReceber.No_LanCcBancaria.
        sql.AppendLine("       19 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        ' The type-19 blocks and the type-20 block have no TipoLancamentoFluxoCaixa join, so they
        ' produce entries even if the user has no row for that type.
        sql.AppendLine("       INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("               And ContaAReceber.No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        ' Only the ContaAReceber types listed here count as this kind of entry. A type missing
        ' from the list is not picked up by this block.
        sql.AppendLine("       And ContaAReceber.Cd_TipoContaAReceber IN (11,12,13,14,21,22,23,24,25,26,27,28,29,30,31,32,33,34,35,36,")
        ' The IN list continues on this line. Numbers up to 10, 15 to 20, 38, 39 and values above
        ' 51 are not in it.
        sql.AppendLine("                                                  37,40,41,42,43,44,45,46,47,48,49,50,51)")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- CHEQUE DEVOLVIDO")
        sql.AppendLine("-- 19 - CHEQUE DEVOLVIDO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' The three type-19 blocks run one after another, so a line already staged by the first is
        ' not staged again by the cheque blocks.
        sql.AppendLine("       19 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        ' This matches the debit leg of a re-presented cheque, and the next block matches its
        ' deposit leg.
        sql.AppendLine("       INNER JOIN ChequeReapresentado ON ChequeReapresentado.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("               And ChequeReapresentado.No_LanCcBancariaDebito = LanCCBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- CHEQUE DEVOLVIDO")
        sql.AppendLine("-- 19 - CHEQUE DEVOLVIDO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       19 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        sql.AppendLine("       INNER JOIN ChequeReapresentado ON ChequeReapresentado.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        ' Deposit leg of the re-presented cheque, matched on No_LanCcBancariaDeposito.
        sql.AppendLine("               And ChequeReapresentado.No_LanCcBancariaDeposito = LanCCBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- SAQUE CONTA BANCO")
        sql.AppendLine("-- 20 - SAQUE")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Withdrawals are matched through SaqueConBan.No_LanCcBancaria and staged at the full bank
        ' value.
        sql.AppendLine("       20 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCCBancaria")
        ' Like the type-19 blocks, this block has no TipoLancamentoFluxoCaixa join.
        sql.AppendLine("       INNER JOIN SaqueConBan ON SaqueConBan.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("               And SaqueConBan.No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- CONTA A PAGAR DE EMPRESTIMO")
        sql.AppendLine("-- 21 - CONTA A PAGAR DE EMPRESTIMO - BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Covers payments of a payable that belongs to a loan. The chain runs payment,
        ' PagamentoDeConta, ContaAPagar, then Emprestimo by No_ContasAPagar.
        sql.AppendLine("       21 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        ' The value comes from the payment, not from the bank line. Several payments on one
        ' transaction stage one row each.
        sql.AppendLine("       Pagamento.Vl_Pagamento  As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 21")
        sql.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Pagamento.Cd_Pagamento = PagamentoPorLanCcBancaria.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN PagamentoDeConta ON PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        sql.AppendLine("       INNER JOIN ContaAPagar ON ContaAPagar.Cd_PessoaUsuaria = PagamentoDeConta.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAPagar.No_ContasAPagar = PagamentoDeConta.No_ContasAPagar")
        sql.AppendLine("       INNER JOIN Emprestimo ON Emprestimo.Cd_PessoaUsuaria = ContaAPagar.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Emprestimo.No_ContasAPagar = ContaAPagar.No_ContasAPagar")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- EMPRESTIMO ENTRADA NO BANCO")
        sql.AppendLine("-- 22 - ADIANTAMENTO PELO BANCO")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Lines tied to an AdiantamentoCliente row are staged at the full bank value as type 22.
        sql.AppendLine("       22 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 22")
        sql.AppendLine("       INNER JOIN AdiantamentoCliente ON AdiantamentoCliente.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And AdiantamentoCliente.No_LanCCBancaria = LanCCBancaria.No_LanCCBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        sql.AppendLine("-- OUTRAS LANCAMENTOS BANCARIOS")
        sql.AppendLine("-- 23 - OUTRAS LANCAMENTOS BANCARIOS")
        sql.AppendLine("INSERT INTO #tempLancamentoFluxoCaixa")
        ' This is a catch-all for reconciled transactions that have no row in any of the tables
        ' joined below. A transaction tied to one of those tables never reaches this block, even
        ' when no earlier block claimed it.
        sql.AppendLine("SELECT LanCcBancaria.Cd_PessoaUsuaria,")
        sql.AppendLine("       0 As Cd_LancamentoFluxoCaixa,")
        ' Type 23 still needs the user to have type 23 registered, so without it the unclaimed
        ' lines stage nothing.
        sql.AppendLine("       23 As Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       NULL As Cd_ContaGerencial,")
        sql.AppendLine("       1 As No_OrigemLancamentoFluxoCaixa, -- Origem Lançamento bancário")
        sql.AppendLine("       LanCCBancaria.No_LanCcBancaria,")
        sql.AppendLine("       NULL As No_LancamentoCaixaGeral,")
        sql.AppendLine("       Convert(Date,LanCcBancaria.Dt_LanRealizado) As Dt_LanRealizado,")
        sql.AppendLine("       LanCCBancaria.Vl_Lancamento As Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   LanCcBancaria")
        sql.AppendLine("       INNER JOIN TipoLancamentoFluxoCaixa ON TipoLancamentoFluxoCaixa.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TipoLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa = 23")
        ' Each LEFT JOIN, paired with its IS NULL test below, keeps a line only if that table does
        ' not reference it. A table with several matching rows would repeat the line, but any line
        ' that matches is filtered out anyway.
        sql.AppendLine("       LEFT JOIN  RecebimentoPorLanCcBancaria ON RecebimentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And RecebimentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And PagamentoPorLanCcBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  Emprestimo ON Emprestimo.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Emprestimo.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  DepositoCCBancaria ON DepositoCCBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And DepositoCCBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  TransferenciaBanco ON TransferenciaBanco.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransferenciaBanco.No_LanCcBancariaOrigem = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  ColetaDeSangria ON ColetaDeSangria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ColetaDeSangria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  ConferenciaDeColetaDeSangria ON ConferenciaDeColetaDeSangria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ConferenciaDeColetaDeSangria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ResumoEletronicoCartaoEDI.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ContaAReceber.No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  ChequeReapresentado ON ChequeReapresentado.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And ChequeReapresentado.No_LanCcBancariaDebito = LanCCBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  SaqueConBan ON SaqueConBan.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And SaqueConBan.No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria")
        sql.AppendLine("       LEFT JOIN  AdiantamentoCliente ON AdiantamentoCliente.Cd_PessoaUsuaria = LanCCBancaria.Cd_PessoaUsuaria")
        sql.AppendLine("                  And AdiantamentoCliente.No_LanCCBancaria = LanCCBancaria.No_LanCCBancaria")
        sql.AppendLine("WHERE  LanCCBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        sql.AppendLine("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(DsListNoLancamentos)
        ' Each IS NULL keeps only rows where that LEFT JOIN found no match, which turns the joins
        ' into an exclusion list.
        sql.AppendLine("       And RecebimentoPorLanCcBancaria.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And PagamentoPorLanCcBancaria.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And Emprestimo.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And DepositoCCBancaria.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And TransferenciaBanco.No_LanCcBancariaOrigem IS NULL")
        sql.AppendLine("       And ColetaDeSangria.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And ConferenciaDeColetaDeSangria.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And ResumoEletronicoCartaoEDI.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And ContaAReceber.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And ChequeReapresentado.No_LanCcBancariaDebito IS NULL")
        sql.AppendLine("       And SaqueConBan.No_LanCcBancaria IS NULL")
        sql.AppendLine("       And AdiantamentoCliente.No_LanCCBancaria IS NULL")
        ' This is the same Not Exists guard as in every block; together with the exclusions above,
        ' it makes this block the last chance for an unclaimed line.
        sql.AppendLine("       And Not Exists(SELECT * FROM #tempLancamentoFluxoCaixa WHERE No_LanCcBancaria = LanCCBancaria.No_LanCcBancaria)")
        sql.AppendLine("")
        ' Staged rows are copied into the real table with fresh ids. The column list is explicit
        ' here, so the temp table's order does not matter for this statement.
        sql.AppendLine("INSERT INTO LancamentoFluxoCaixa")
        sql.AppendLine("      (Cd_PessoaUsuaria,")
        sql.AppendLine("       Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       Cd_ContaGerencial,")
        sql.AppendLine("       No_OrigemLancamentoFluxoCaixa,")
        sql.AppendLine("       No_LanCcBancaria,")
        sql.AppendLine("       No_LancamentoCaixaGeral,")
        sql.AppendLine("       Dt_LancamentoFluxoCaixa,")
        sql.AppendLine("       Vl_LancamentoFluxoCaixa)")
        ' Every staged row is copied, including split parts, and rows are not merged, so one bank
        ' line can yield several entries.
        sql.AppendLine("SELECT #tempLancamentoFluxoCaixa.Cd_PessoaUsuaria,")
        ' New id = current sequencer value + row number, with the newest dates numbered first.
        ' Example: with the sequencer at 500 and rows dated the 10th, 11th and 12th, the 12th gets
        ' 501, the 11th 502 and the 10th 503. Rows with the same date get numbers in no fixed
        ' order. The sequencer subquery returns the same value for every row of this statement.
        sql.AppendLine("       (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'Cd_LancamentoFluxoCaixa') + ROW_NUMBER() OVER(ORDER BY Dt_LancamentoFluxoCaixa DESC) Cd_LancamentoFluxoCaixa,")
        sql.AppendLine("       #tempLancamentoFluxoCaixa.Cd_TipoLancamentoFluxoCaixa,")
        sql.AppendLine("       #tempLancamentoFluxoCaixa.Cd_ContaGerencial,")
        sql.AppendLine("       #tempLancamentoFluxoCaixa.No_OrigemLancamentoFluxoCaixa,")
        sql.AppendLine("       #tempLancamentoFluxoCaixa.No_LanCcBancaria,")
        sql.AppendLine("       #tempLancamentoFluxoCaixa.No_LancamentoCaixaGeral,")
        sql.AppendLine("       #tempLancamentoFluxoCaixa.Dt_LancamentoFluxoCaixa,")
        sql.AppendLine("       #tempLancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa")
        sql.AppendLine("FROM   #tempLancamentoFluxoCaixa")
        sql.AppendLine("       LEFT JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = #tempLancamentoFluxoCaixa.Cd_PessoaUsuaria")
        sql.AppendLine("                 And ContaGerencial.Cd_ContaGerencial = #tempLancamentoFluxoCaixa.Cd_ContaGerencial")
        sql.AppendLine("       LEFT JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = #tempLancamentoFluxoCaixa.Cd_PessoaUsuaria")
        sql.AppendLine("                 And LanCcBancaria.No_LanCcBancaria = #tempLancamentoFluxoCaixa.No_LanCcBancaria")
        sql.AppendLine("")
        ' This moves the sequencer up to the new maximum, so the next use of
        ' 'Cd_LancamentoFluxoCaixa' continues after the ids just issued.
        sql.AppendLine("UPDATE SequenciadorGeral ")
        ' IsNull keeps the sequencer at 0 when the table has no entries left for any user.
        sql.AppendLine("SET    No_Sequencial = IsNull((SELECT Max(Cd_LancamentoFluxoCaixa) FROM LancamentoFluxoCaixa),0)")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_LancamentoFluxoCaixa'")

        Return sql.ToString
    End Function

End Class
