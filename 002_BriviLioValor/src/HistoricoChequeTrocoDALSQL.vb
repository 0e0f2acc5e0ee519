Class HistoricoChequeTrocoDALSQL
    ''' <summary>
    ''' Yields the next sequence number for one user as the highest existing
    ''' No_SequenciaHistoricoChequeTroco plus 1, with ISNULL turning the empty case into 0 + 1. For
    ''' a user whose rows hold 1, 2 and 5 it returns 6; for a user with no rows MAX is NULL and it
    ''' returns 1. Numbering is per user across all of that user's No_LanCcBancaria values, not
    ''' restarted per bank entry.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT Isnull(MAX(No_SequenciaHistoricoChequeTroco),0) + 1")
        SQL.AppendLine("FROM   HistoricoChequeTroco")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the general filtered list query. Each Optional Integer defaults to Nothing, which for
    ''' Integer is 0, so a filter is added only when its argument is nonzero, and passing 0 cannot
    ''' be told apart from omitting it. No ORDER BY is emitted, so row order is left to the server.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoLanCcBancaria As Integer = Nothing, Optional ByVal NoSequenciaHistoricoChequeTroco As Integer = Nothing, Optional ByVal IdLancamento As Integer = Nothing, Optional ByVal CdBanco As Integer = Nothing, Optional ByVal CdAgencia As Integer = Nothing, Optional ByVal CdConta As Integer = Nothing) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       HistoricoChequeTroco.Cd_PessoaUsuaria,")
        SQL.AppendLine("       HistoricoChequeTroco.Ds_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Dt_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Ic_Sincronizado,")
        SQL.AppendLine("       HistoricoChequeTroco.No_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.No_LanCcBancaria,")
        SQL.AppendLine("       HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco,")
        ' Translates the numeric No_HistoricoChequeTroco into a status label; with no ELSE branch,
        ' any value outside 0 to 5 yields NULL in Ds_TipoHistoricoChequeTroco. The same mapping is
        ' repeated in the other full selects and has to be kept identical across them.
        SQL.AppendLine("       Case HistoricoChequeTroco.No_HistoricoChequeTroco")
        SQL.AppendLine("                                When 0 Then 'INDEFINIDO'")
        SQL.AppendLine("                                When 1 Then 'DEVOLVIDO'")
        SQL.AppendLine("                                When 2 Then 'EMITIDO'")
        SQL.AppendLine("                                When 3 Then 'EM SUPRIMENTO'")
        SQL.AppendLine("                                When 4 Then 'FEITO TROCO'")
        SQL.AppendLine("                                When 5 Then 'DEVOLVIDO PELO CLIENTE'")
        SQL.AppendLine("       End As Ds_TipoHistoricoChequeTroco,")
        SQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        SQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        SQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        ' BINARY_CHECKSUM(*) hashes the columns of the joined row; _obterNoCheckSumSQLSelect
        ' recomputes it over the same joins, so a value read here can be compared with that
        ' method's result to detect most changes, although different data can still produce the
        ' same checksum.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM HistoricoChequeTroco")
        ' Inner joins drop any history row lacking a matching ChequeTroco, and any ChequeTroco
        ' lacking a LanCcBancaria, so such rows never appear; the bank, agency, account and
        ' Id_Lancamento columns and their filters all come from LanCcBancaria.
        SQL.AppendLine("     INNER JOIN ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = HistoricoChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("                And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        SQL.AppendLine("     INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("           And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        ' ehWhere records whether WHERE was already written: the first active filter emits WHERE
        ' and every later one emits And. With CdPessoaUsuaria = 7, CdBanco = 3 and all others 0,
        ' the tail reads WHERE HistoricoChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria And
        ' LanCcBancaria.Cd_Banco=@CdBanco; with every argument 0 no WHERE is written and all
        ' joined rows are returned.
        Dim ehWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoSequenciaHistoricoChequeTroco <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco=@NoSequenciaHistoricoChequeTroco")
        End If
        ' From here the filters target LanCcBancaria columns, restricting the result by the linked
        ' bank entry rather than by the history row itself.
        If IdLancamento <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanCcBancaria.Id_Lancamento=@IdLancamento")
        End If
        If CdBanco <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanCcBancaria.Cd_Banco=@CdBanco")
        End If
        If CdAgencia <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanCcBancaria.Cd_Agencia=@CdAgencia")
        End If
        If CdConta <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanCcBancaria.Cd_Conta=@CdConta")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Overload limited to user and No_LanCcBancaria that orders the result by sequence descending,
    ''' so the latest history entry of that bank entry comes first. The zero-means-absent rule still
    ''' applies even though these parameters are not Optional: passing 0 for either drops that
    ''' filter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(ByVal CdPessoaUsuaria As Integer, ByVal NoLanCcBancaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       HistoricoChequeTroco.Cd_PessoaUsuaria,")
        SQL.AppendLine("       HistoricoChequeTroco.Ds_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Dt_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Ic_Sincronizado,")
        SQL.AppendLine("       HistoricoChequeTroco.No_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.No_LanCcBancaria,")
        SQL.AppendLine("       HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco,")
        SQL.AppendLine("       Case HistoricoChequeTroco.No_HistoricoChequeTroco")
        SQL.AppendLine("                                When 0 Then 'INDEFINIDO'")
        SQL.AppendLine("                                When 1 Then 'DEVOLVIDO'")
        SQL.AppendLine("                                When 2 Then 'EMITIDO'")
        SQL.AppendLine("                                When 3 Then 'EM SUPRIMENTO'")
        SQL.AppendLine("                                When 4 Then 'FEITO TROCO'")
        SQL.AppendLine("                                When 5 Then 'DEVOLVIDO PELO CLIENTE'")
        SQL.AppendLine("       End As Ds_TipoHistoricoChequeTroco,")
        SQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        SQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        SQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM HistoricoChequeTroco")
        SQL.AppendLine("     INNER JOIN ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = HistoricoChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("                And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        SQL.AppendLine("     INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("           And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        Dim ehWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        ' ORDER BY is appended after all filters because it must follow the WHERE clause; moving
        ' it before them would produce invalid SQL.
        SQL.AppendLine("Order By HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco desc")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Builds the single-record lookup by the full three-part key, returning the same columns as
    ''' the list query. The parameters are ByRef but only read. A zero in any key part removes that
    ''' condition, so such a call can return several rows instead of one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       HistoricoChequeTroco.Cd_PessoaUsuaria,")
        SQL.AppendLine("       HistoricoChequeTroco.Ds_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Dt_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Ic_Sincronizado,")
        SQL.AppendLine("       HistoricoChequeTroco.No_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.No_LanCcBancaria,")
        SQL.AppendLine("       HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco,")
        SQL.AppendLine("       Case HistoricoChequeTroco.No_HistoricoChequeTroco")
        SQL.AppendLine("                                When 0 Then 'INDEFINIDO'")
        SQL.AppendLine("                                When 1 Then 'DEVOLVIDO'")
        SQL.AppendLine("                                When 2 Then 'EMITIDO'")
        SQL.AppendLine("                                When 3 Then 'EM SUPRIMENTO'")
        SQL.AppendLine("                                When 4 Then 'FEITO TROCO'")
        SQL.AppendLine("                                When 5 Then 'DEVOLVIDO PELO CLIENTE'")
        SQL.AppendLine("       End As Ds_TipoHistoricoChequeTroco,")
        SQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        SQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        SQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM HistoricoChequeTroco")
        SQL.AppendLine("     INNER JOIN ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = HistoricoChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("                And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        SQL.AppendLine("     INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("                And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        Dim ehWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoSequenciaHistoricoChequeTroco <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco=@NoSequenciaHistoricoChequeTroco")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same joins and key filter as _obterSQLSelect but returns only the raw history
    ''' columns, without the status label or checksum. Because the joins still apply, a history row
    ''' whose ChequeTroco or LanCcBancaria is missing yields no rows here.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       HistoricoChequeTroco.Cd_PessoaUsuaria,")
        SQL.AppendLine("       HistoricoChequeTroco.Ds_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Dt_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.Ic_Sincronizado,")
        SQL.AppendLine("       HistoricoChequeTroco.No_HistoricoChequeTroco,")
        SQL.AppendLine("       HistoricoChequeTroco.No_LanCcBancaria,")
        SQL.AppendLine("       HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco")
        SQL.AppendLine("FROM HistoricoChequeTroco")
        SQL.AppendLine("     INNER JOIN ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = HistoricoChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("                And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        SQL.AppendLine("     INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("                And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        Dim ehWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoSequenciaHistoricoChequeTroco <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco=@NoSequenciaHistoricoChequeTroco")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the key, over the same three joined tables as the full
    ''' selects. Keeping this join list identical to theirs keeps the column set, and so the
    ''' checksum, comparable with the No_CheckSum those queries return.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer, ByRef NoSequenciaHistoricoChequeTroco As Integer) As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM HistoricoChequeTroco")
        SQL.AppendLine("     INNER JOIN ChequeTroco ON ChequeTroco.Cd_PessoaUsuaria = HistoricoChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("                And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        SQL.AppendLine("     INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        SQL.AppendLine("           And LanCcBancaria.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria")
        Dim ehWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoLanCcBancaria <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoSequenciaHistoricoChequeTroco <> Nothing Then
            If ehWhere = False Then
                SQL.AppendLine("WHERE    ")
                ehWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco=@NoSequenciaHistoricoChequeTroco")
        End If
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Inserts one history row with all seven columns supplied by parameter, including
    ''' No_SequenciaHistoricoChequeTroco, which nothing in this statement generates, so the caller
    ''' must supply it, for example from _consultarSQLSelectIdentificador. No_CheckSumPAF is not
    ''' written here; only _selectUpDateCheckSumDeRegistroPAFSQL fills it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("INSERT INTO HistoricoChequeTroco")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_HistoricoChequeTroco")
        SQL.AppendLine("           ,Dt_HistoricoChequeTroco")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_HistoricoChequeTroco")
        SQL.AppendLine("           ,No_LanCcBancaria")
        SQL.AppendLine("           ,No_SequenciaHistoricoChequeTroco)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_HistoricoChequeTroco")
        SQL.AppendLine("           ,@Dt_HistoricoChequeTroco")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_HistoricoChequeTroco")
        SQL.AppendLine("           ,@No_LanCcBancaria")
        SQL.AppendLine("           ,@No_SequenciaHistoricoChequeTroco)")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Rewrites the four data columns of one row found by its three-part key; the key columns
    ''' themselves are never changed. Because the PAF record checksum covers these same four
    ''' columns, running this without rerunning _selectUpDateCheckSumDeRegistroPAFSQL normally
    ''' leaves the record validation returning a nonzero difference.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update HistoricoChequeTroco")
        SQL.AppendLine("SET    Ds_HistoricoChequeTroco = @Ds_HistoricoChequeTroco")
        SQL.AppendLine("      ,Dt_HistoricoChequeTroco = @Dt_HistoricoChequeTroco")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_HistoricoChequeTroco = @No_HistoricoChequeTroco")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        SQL.AppendLine("       And No_SequenciaHistoricoChequeTroco = @No_SequenciaHistoricoChequeTroco")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Deletes at most one row, matched on all three key parts. After a delete the count stored in
    ''' CheckSumTabela exceeds the real row count by one until _selectUpDateCheckSumDeTabelaPAFSQL
    ''' runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   HistoricoChequeTroco")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        SQL.AppendLine("       And No_SequenciaHistoricoChequeTroco = @No_SequenciaHistoricoChequeTroco")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed leading literal plus the four data
    ''' columns of one row; the key columns are not part of it.
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes the identical expression, so the literal,
    ''' the column list and the column order must stay the same in both, or rows will stop matching.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update HistoricoChequeTroco")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ds_HistoricoChequeTroco")
        SQL.AppendLine("      ,Dt_HistoricoChequeTroco")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_HistoricoChequeTroco)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        SQL.AppendLine("       And No_SequenciaHistoricoChequeTroco = @No_SequenciaHistoricoChequeTroco")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Records the current row count of HistoricoChequeTroco as the check value in CheckSumTabela.
    ''' It changes only the row whose Nm_Tabela is 'HistoricoChequeTroco' and affects nothing if
    ''' that row does not exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM HistoricoChequeTroco)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'HistoricoChequeTroco'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum, which is 0
    ''' when they agree. With 12 rows and a stored 10 the result is 2; after a delete leaves 9 rows
    ''' it is -1. If CheckSumTabela has no row for this table, the subquery is NULL and so is the
    ''' result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'HistoricoChequeTroco') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM HistoricoChequeTroco")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the stored No_ChecksumPAF minus a fresh checksum of the same literal and columns for
    ''' one row; 0 means the data columns still match what _selectUpDateCheckSumDeRegistroPAFSQL
    ''' recorded. A NULL stored value gives NULL, and a key that matches no row gives an empty
    ''' result rather than a number.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ds_HistoricoChequeTroco")
        SQL.AppendLine("      ,Dt_HistoricoChequeTroco")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,No_HistoricoChequeTroco)")
        SQL.AppendLine("FROM   HistoricoChequeTroco")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")
        SQL.AppendLine("       And No_SequenciaHistoricoChequeTroco = @No_SequenciaHistoricoChequeTroco")
        Return SQL.ToString
    End Function

End Class
