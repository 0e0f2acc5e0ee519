' Builds the SQL text for the LanBancoHoras table as plain strings for callers to run with bound
' parameters. The strings cover reading rows, with optional filters and a row checksum, plus
' insert, update and delete by the four-column key, and keeping two integrity values current. One
' value is a per-row checksum in No_CheckSumPAF. The other is a row count stored in
' CheckSumTabela. After any insert, update or delete, callers must rerun the matching refresh
' statements, or the validation queries will report a difference. The SELECT builders name their
' parameters without underscores (@CdFuncionario). The write statements use underscored names
' (@Cd_Funcionario), so the two groups need differently named bindings.
Imports System.Text

''' <summary>
''' Shared builder functions only: no instance state is kept, and each call builds a fresh
''' StringBuilder, so calls can happen in any order.
''' </summary>
Friend Class LanBancoHorasDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim str As New StringBuilder
        Return str.ToString
    End Function

    ''' <summary>
    ''' Builds a SELECT of every column plus BINARY_CHECKSUM(*) over the whole row. Only the filters
    ''' whose argument differs from its default are added to the WHERE clause, so a call with no
    ''' arguments selects the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFuncionario As Integer = 0, _
                                               Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                               Optional ByVal DtLancamento As Date = #12:00:00 AM#, _
                                               Optional ByVal NoLancamentoBancoHoras As Integer = 0) As String
        Dim str As New StringBuilder
        str.AppendLine("SELECT ")
        str.AppendLine("       LanBancoHoras.Cd_Funcionario,")
        str.AppendLine("       LanBancoHoras.Cd_PessoaUsuaria,")
        str.AppendLine("       LanBancoHoras.Dt_Lancamento,")
        str.AppendLine("       LanBancoHoras.Fl_Digitado,")
        str.AppendLine("       LanBancoHoras.Ic_Sincronizado,")
        str.AppendLine("       LanBancoHoras.Nm_Historico,")
        str.AppendLine("       LanBancoHoras.No_LancamentoBancoHoras,")
        str.AppendLine("       LanBancoHoras.Qt_Minutos,")
        str.AppendLine("       LanBancoHoras.Qt_Saldo,")
        str.AppendLine("       LanBancoHoras.Tp_Lancamento,")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   LanBancoHoras")
        ' Where starts False and records whether the WHERE keyword has been written, so the first
        ' active filter opens the clause and each later one is joined with And.
        Dim Where As Boolean
        ' Example: CdFuncionario = 5 and NoLancamentoBancoHoras = 3, others left at default,
        ' yields "WHERE", the Cd_Funcionario test, "And", then the No_LancamentoBancoHoras test.
        ' The caller must then bind @CdFuncionario and @NoLancamentoBancoHoras.
        If CdFuncionario <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' #12:00:00 AM# is the default value of a Date, so an unset date adds no date filter. A
        ' real date at exactly midnight of that same default day cannot be filtered on.
        If DtLancamento <> #12:00:00 AM# Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoBancoHoras <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.No_LancamentoBancoHoras=@NoLancamentoBancoHoras")
        End If
        Return str.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all four arguments are required; they are
    ''' passed ByRef and only read here. A zero code or the default date still drops that filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFuncionario As Integer, _
                                           ByRef CdPessoaUsuaria As Integer, _
                                           ByRef DtLancamento As Date, _
                                           ByRef NoLancamentoBancoHoras As Integer) As String
        Dim str As New StringBuilder
        str.AppendLine("SELECT ")
        str.AppendLine("       LanBancoHoras.Cd_Funcionario,")
        str.AppendLine("       LanBancoHoras.Cd_PessoaUsuaria,")
        str.AppendLine("       LanBancoHoras.Dt_Lancamento,")
        str.AppendLine("       LanBancoHoras.Fl_Digitado,")
        str.AppendLine("       LanBancoHoras.Ic_Sincronizado,")
        str.AppendLine("       LanBancoHoras.Nm_Historico,")
        str.AppendLine("       LanBancoHoras.No_LancamentoBancoHoras,")
        str.AppendLine("       LanBancoHoras.Qt_Minutos,")
        str.AppendLine("       LanBancoHoras.Qt_Saldo,")
        str.AppendLine("       LanBancoHoras.Tp_Lancamento,")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   LanBancoHoras")
        Dim Where As Boolean
        If CdFuncionario <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> #12:00:00 AM# Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoBancoHoras <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.No_LancamentoBancoHoras=@NoLancamentoBancoHoras")
        End If
        Return str.ToString
    End Function

    ''' <summary>
    ''' Builds a row-existence query with the same filters as the other SELECT builders. It returns
    ''' the data columns without the checksum column, and lists Cd_PessoaUsuaria before
    ''' Cd_Funcionario. Readers that pick columns by position must follow this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFuncionario As Integer, _
                                            ByRef CdPessoaUsuaria As Integer, _
                                            ByRef DtLancamento As Date, _
                                            ByRef NoLancamentoBancoHoras As Integer) As String
        Dim str As New StringBuilder
        str.AppendLine("SELECT ")
        str.AppendLine("       LanBancoHoras.Cd_PessoaUsuaria,")
        str.AppendLine("       LanBancoHoras.Cd_Funcionario,")
        str.AppendLine("       LanBancoHoras.Dt_Lancamento,")
        str.AppendLine("       LanBancoHoras.Fl_Digitado,")
        str.AppendLine("       LanBancoHoras.Ic_Sincronizado,")
        str.AppendLine("       LanBancoHoras.Nm_Historico,")
        str.AppendLine("       LanBancoHoras.No_LancamentoBancoHoras,")
        str.AppendLine("       LanBancoHoras.Qt_Minutos,")
        str.AppendLine("       LanBancoHoras.Qt_Saldo,")
        str.AppendLine("       LanBancoHoras.Tp_Lancamento")
        str.AppendLine("FROM   LanBancoHoras")
        Dim Where As Boolean
        If CdFuncionario <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> #12:00:00 AM# Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoBancoHoras <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.No_LancamentoBancoHoras=@NoLancamentoBancoHoras")
        End If
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the filtered rows, so a caller can compare it with the
    ''' No_CheckSum read earlier and see whether any column of the row has changed since.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFuncionario As Integer, _
                                                     ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef DtLancamento As Date, _
                                                     ByRef NoLancamentoBancoHoras As Integer) As String
        Dim str As New StringBuilder
        str.AppendLine("SELECT ")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   LanBancoHoras")
        Dim Where As Boolean
        If CdFuncionario <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_Funcionario=@CdFuncionario")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> #12:00:00 AM# Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoBancoHoras <> 0 Then
            If Where = False Then
                str.AppendLine("WHERE    ")
                Where = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("LanBancoHoras.No_LancamentoBancoHoras=@NoLancamentoBancoHoras")
        End If
        Return str.ToString
    End Function

    ''' <summary>
    ''' Inserts one row with all ten columns from underscored parameters. No_CheckSumPAF is not set
    ''' here, so the row and table checksum refreshes must follow before validation.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim str As New StringBuilder
        str.AppendLine("INSERT INTO LanBancoHoras")
        str.AppendLine("           (Cd_Funcionario")
        str.AppendLine("           ,Cd_PessoaUsuaria")
        str.AppendLine("           ,Dt_Lancamento")
        str.AppendLine("           ,Fl_Digitado")
        str.AppendLine("           ,Ic_Sincronizado")
        str.AppendLine("           ,Nm_Historico")
        str.AppendLine("           ,No_LancamentoBancoHoras")
        str.AppendLine("           ,Qt_Minutos")
        str.AppendLine("           ,Qt_Saldo")
        str.AppendLine("           ,Tp_Lancamento)")
        str.AppendLine("VALUES")
        str.AppendLine("           (@Cd_Funcionario")
        str.AppendLine("           ,@Cd_PessoaUsuaria")
        str.AppendLine("           ,@Dt_Lancamento")
        str.AppendLine("           ,@Fl_Digitado")
        str.AppendLine("           ,@Ic_Sincronizado")
        str.AppendLine("           ,@Nm_Historico")
        str.AppendLine("           ,@No_LancamentoBancoHoras")
        str.AppendLine("           ,@Qt_Minutos")
        str.AppendLine("           ,@Qt_Saldo")
        str.AppendLine("           ,@Tp_Lancamento)")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Updates only the non-key columns. The four key columns appear solely in the WHERE clause, so
    ''' changing a key needs a delete followed by an insert. No_CheckSumPAF is left untouched and
    ''' must be refreshed afterwards.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim str As New StringBuilder
        str.AppendLine("Update LanBancoHoras")
        str.AppendLine("SET    Fl_Digitado = @Fl_Digitado")
        str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        str.AppendLine("      ,Nm_Historico = @Nm_Historico")
        str.AppendLine("      ,Qt_Minutos = @Qt_Minutos")
        str.AppendLine("      ,Qt_Saldo = @Qt_Saldo")
        str.AppendLine("      ,Tp_Lancamento = @Tp_Lancamento")
        str.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        str.AppendLine("       And No_LancamentoBancoHoras = @No_LancamentoBancoHoras")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Deletes by the full four-column key, so at most the rows matching all four values are
    ''' removed. The row count in CheckSumTabela then needs refreshing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim str As New StringBuilder
        str.AppendLine("DELETE ")
        str.AppendLine("FROM   LanBancoHoras")
        str.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        str.AppendLine("       And No_LancamentoBancoHoras = @No_LancamentoBancoHoras")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Stores a checksum of the editable columns into No_CheckSumPAF for the row matching the full
    ''' key. The key columns themselves are not part of the checksum.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim str As New StringBuilder
        str.AppendLine("Update LanBancoHoras")
        ' The constant literal is the first input to the checksum.
        ' _selectValidarCheckSumDeRegistroPAFSQL must list the same literal and the same columns
        ' in the same order, or every row will fail validation.
        str.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Fl_Digitado")
        str.AppendLine("      ,Ic_Sincronizado")
        str.AppendLine("      ,Nm_Historico")
        str.AppendLine("      ,Qt_Minutos")
        str.AppendLine("      ,Qt_Saldo")
        str.AppendLine("      ,Tp_Lancamento)")
        str.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        str.AppendLine("       And No_LancamentoBancoHoras = @No_LancamentoBancoHoras")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Records the current number of LanBancoHoras rows in CheckSumTabela. This is the table-level
    ''' value that _selectValidarCheckSumDeTabelaPAFSQL compares against.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim str As New StringBuilder
        str.AppendLine("UPDATE CheckSumTabela")
        ' The count is taken at run time by the subquery. If CheckSumTabela has no row named
        ' LanBancoHoras, the update changes nothing.
        str.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LanBancoHoras)")
        str.AppendLine("WHERE  Nm_Tabela = 'LanBancoHoras'")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns one value, Qt_DiferencaCheckSum: the live row count minus the stored count. Zero
    ''' means the count matches what the last refresh recorded.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim str As New StringBuilder
        ' Example: 120 rows now with 118 stored gives 2, meaning two more rows than recorded. If
        ' the subquery finds no CheckSumTabela row, it yields NULL, and so does the difference.
        str.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        str.AppendLine("                             FROM   CheckSumTabela")
        str.AppendLine("                            WHERE  Nm_Tabela = 'LanBancoHoras') As Qt_DiferencaCheckSum")
        str.AppendLine("FROM   LanBancoHoras")
        Return str.ToString
    End Function

    ''' <summary>
    ''' Recomputes the per-row checksum for the row matching the full key and subtracts it from the
    ''' stored No_CheckSumPAF. A result of zero means the checksums match. A non-zero result means
    ''' the editable columns no longer give the stored value. No row is returned when the key does
    ''' not exist.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim str As New StringBuilder
        ' The column list and the constant literal here mirror
        ' _selectUpDateCheckSumDeRegistroPAFSQL exactly. Both must be changed together whenever a
        ' column is added to or removed from the checksum.
        str.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Fl_Digitado")
        str.AppendLine("      ,Ic_Sincronizado")
        str.AppendLine("      ,Nm_Historico")
        str.AppendLine("      ,Qt_Minutos")
        str.AppendLine("      ,Qt_Saldo")
        str.AppendLine("      ,Tp_Lancamento)")
        str.AppendLine("FROM   LanBancoHoras")
        str.AppendLine("WHERE  Cd_Funcionario = @Cd_Funcionario")
        str.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        str.AppendLine("       And No_LancamentoBancoHoras = @No_LancamentoBancoHoras")
        Return str.ToString
    End Function

End Class
