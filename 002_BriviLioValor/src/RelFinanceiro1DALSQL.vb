' Builds the SQL text that reads, writes and checks rows of the RelFinanceiro1 table. Each shared
' function only returns a new string and runs nothing itself. The select, insert and update
' statements use the same five columns, and the caller binds parameters named after them, such as
' @Vl_Soma1. Two pairs of statements handle integrity checks. In each pair, one statement stores a
' value, either a per-row BINARY_CHECKSUM or the table's row count, and the other recomputes that
' value and subtracts the stored one, so the check gives zero only when it runs after the store
' and nothing has changed in between.
Imports System.Text

Friend Class RelFinanceiro1DALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder
        Return sql.ToString

    End Function


    ''' <summary>
    ''' Each select builds its text with AppendLine, so every clause ends with a line break and the
    ''' keywords stay apart without explicit spaces; this one returns all rows, unfiltered and in no
    ''' set order.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RelFinanceiro1.Ds_Observacao,")
        sql.AppendLine("       RelFinanceiro1.Ic_Sincronizado,")
        sql.AppendLine("       RelFinanceiro1.Nm_Descricao,")
        sql.AppendLine("       RelFinanceiro1.Nm_Grupo,")
        sql.AppendLine("       RelFinanceiro1.Vl_Soma1")
        sql.AppendLine("FROM   RelFinanceiro1")
        Return sql.ToString

    End Function

    Friend Shared Function _obterSQLSelect() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RelFinanceiro1.Ds_Observacao,")
        sql.AppendLine("       RelFinanceiro1.Ic_Sincronizado,")
        sql.AppendLine("       RelFinanceiro1.Nm_Descricao,")
        sql.AppendLine("       RelFinanceiro1.Nm_Grupo,")
        sql.AppendLine("       RelFinanceiro1.Vl_Soma1")
        sql.AppendLine("FROM   RelFinanceiro1")

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Returns the same five columns as the two selects above but puts Nm_Descricao first, so code
    ''' that reads columns by position instead of by name gets a different order here.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RelFinanceiro1.Nm_Descricao,")
        sql.AppendLine("       RelFinanceiro1.Ds_Observacao,")
        sql.AppendLine("       RelFinanceiro1.Ic_Sincronizado,")
        sql.AppendLine("       RelFinanceiro1.Nm_Grupo,")
        sql.AppendLine("       RelFinanceiro1.Vl_Soma1")
        sql.AppendLine("FROM   RelFinanceiro1")

        Return sql.ToString

    End Function

    Friend Shared Function _obterNoAtualizacaoSQLSelect() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("FROM   RelFinanceiro1")

        Return sql.ToString

    End Function


    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO RelFinanceiro1")
        sql.AppendLine("           (Ds_Observacao")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_Descricao")
        sql.AppendLine("           ,Nm_Grupo")
        sql.AppendLine("           ,Vl_Soma1)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Ds_Observacao")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_Descricao")
        sql.AppendLine("           ,@Nm_Grupo")
        sql.AppendLine("           ,@Vl_Soma1)")
        Return sql.ToString

    End Function


    ''' <summary>
    ''' No WHERE clause is appended, so the statement writes the same bound values to every row of
    ''' RelFinanceiro1.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update RelFinanceiro1")
        sql.AppendLine("SET    Ds_Observacao = @Ds_Observacao")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Descricao = @Nm_Descricao")
        sql.AppendLine("      ,Nm_Grupo = @Nm_Grupo")
        sql.AppendLine("      ,Vl_Soma1 = @Vl_Soma1")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' With no WHERE clause this removes every row in the table.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   RelFinanceiro1")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Recomputes No_CheckSumPAF for every row as BINARY_CHECKSUM of a fixed literal followed by
    ''' the five data columns; running it after any insert or update lets the row validation below
    ''' return zero for rows untouched since then.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update RelFinanceiro1")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ds_Observacao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Descricao")
        sql.AppendLine("      ,Nm_Grupo")
        sql.AppendLine("      ,Vl_Soma1)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count, not a hash, in the CheckSumTabela entry whose Nm_Tabela is
    ''' 'RelFinanceiro1'; if that entry is missing, the UPDATE affects zero rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RelFinanceiro1)")
        sql.AppendLine("WHERE  Nm_Tabela = 'RelFinanceiro1'")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Gives the current count minus the stored count: with 10 stored and 12 rows now the result is
    ''' 2, and 0 means the counts match. Count(*) is never null, so IsNull changes nothing, while a
    ''' missing CheckSumTabela entry makes the subquery and the difference null.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'RelFinanceiro1') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   RelFinanceiro1")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Gives one value per row: zero where the stored No_CheckSumPAF equals the checksum of the
    ''' current columns, nonzero where a column changed after the store step last ran. The literal
    ''' and column list must stay identical to the update above, or every row differs.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ds_Observacao")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Descricao")
        sql.AppendLine("      ,Nm_Grupo")
        sql.AppendLine("      ,Vl_Soma1)")
        sql.AppendLine("FROM   RelFinanceiro1")

        Return sql.ToString

    End Function

End Class
