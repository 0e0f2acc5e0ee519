''' <summary>
''' Builds SQL text for the TerminalTEF table as strings only; the caller binds each @ parameter and
''' runs the statement. The selects grow their WHERE clause one condition at a time, with nonzero
''' codes as equality tests and nonblank text as upper-cased LIKE tests. Unset arguments simply drop
''' out, and no arguments return the whole table. Update and delete address a row by
''' Cd_PessoaUsuaria with Cd_TerminalTEF. Ds_OTP and No_TipoApiTEF are read and written but cannot
''' be filtered on.
''' </summary>
Friend Class TerminalTEFDALSQL
    ''' <summary>
    ''' Always returns an empty string, because nothing is appended to the builder.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        'Identificador nao se aplica para a entidade TerminalTEF
        Dim lsSql As New Text.StringBuilder

        Return lsSql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTerminalTEF As Int32 = 0, Optional ByVal DsIdentificadorTerminalTEF As String = "", Optional ByVal DsMACTerminalTEF As String = "", Optional ByVal DsModeloTerminal As String = "", Optional ByVal DsSerialTerminalTEF As String = "") As String
        ' Records whether WHERE has been written, so each later condition gets And instead.
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       TerminalTEF.Cd_PessoaUsuaria,")
        lsSql.AppendLine("       TerminalTEF.Cd_TerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_IdentificadorTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_MACTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_ModeloTerminal,")
        lsSql.AppendLine("       TerminalTEF.Ds_SerialTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_OTP,")
        lsSql.AppendLine("       TerminalTEF.No_TipoApiTEF,")
        ' The checksum spans every column of the row, Ds_OTP included, so any column change alters
        ' No_CheckSum.
        lsSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsSql.AppendLine("FROM   TerminalTEF")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalTEF <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_TerminalTEF=@CdTerminalTEF")
        End If
        If DsIdentificadorTerminalTEF.Trim <> "" Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            ' No wildcard is added, so partial matching depends on the pattern in the bound value,
            ' which is compared against the upper-cased column.
            lsSql.AppendLine("Upper(TerminalTEF.Ds_IdentificadorTerminalTEF) Like @DsIdentificadorTerminalTEF")
        End If

        ' Each text filter is independent, so identifier, MAC, model and serial patterns can all
        ' narrow the same query at once.
        If DsMACTerminalTEF.Trim <> "" Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("Upper(TerminalTEF.Ds_MACTerminalTEF) Like @DsMACTerminalTEF")
        End If

        If DsModeloTerminal.Trim <> "" Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("Upper(TerminalTEF.Ds_ModeloTerminal) Like @DsModeloTerminal")
        End If

        If DsSerialTerminalTEF.Trim <> "" Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("Upper(TerminalTEF.Ds_SerialTerminalTEF) Like @DsSerialTerminalTEF")
        End If
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Key-only variant of the select with the same columns and checksum. The ByRef arguments are
    ''' read and never assigned, and zero for both returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTerminalTEF As Int32) As String
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       TerminalTEF.Cd_PessoaUsuaria,")
        lsSql.AppendLine("       TerminalTEF.Cd_TerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_IdentificadorTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_MACTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_ModeloTerminal,")
        lsSql.AppendLine("       TerminalTEF.Ds_SerialTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_OTP,")
        lsSql.AppendLine("       TerminalTEF.No_TipoApiTEF,")
        lsSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsSql.AppendLine("FROM   TerminalTEF")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalTEF <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_TerminalTEF=@CdTerminalTEF")
        End If

        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Same code filters as the key-only select but without No_CheckSum, so it returns only the
    ''' stored column values.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTerminalTEF As Int32) As String
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       TerminalTEF.Cd_PessoaUsuaria,")
        lsSql.AppendLine("       TerminalTEF.Cd_TerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_IdentificadorTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_MACTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_ModeloTerminal,")
        lsSql.AppendLine("       TerminalTEF.Ds_SerialTerminalTEF,")
        lsSql.AppendLine("       TerminalTEF.Ds_OTP,")
        lsSql.AppendLine("       TerminalTEF.No_TipoApiTEF")
        lsSql.AppendLine("FROM   TerminalTEF")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalTEF <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_TerminalTEF=@CdTerminalTEF")
        End If
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Returns just the BINARY_CHECKSUM(*) expression that the fuller selects expose as
    ''' No_CheckSum, so values from either can be compared directly for the same codes.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTerminalTEF As Int32) As String
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsSql.AppendLine("FROM   TerminalTEF")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalTEF <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalTEF.Cd_TerminalTEF=@CdTerminalTEF")
        End If
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Both key columns come from parameters, so the caller provides Cd_TerminalTEF. All eight
    ''' parameters, named with underscores, must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("INSERT INTO TerminalTEF")
        lsSql.AppendLine("           (Cd_PessoaUsuaria")
        lsSql.AppendLine("           ,Cd_TerminalTEF")
        lsSql.AppendLine("           ,Ds_IdentificadorTerminalTEF")
        lsSql.AppendLine("           ,Ds_MACTerminalTEF")
        lsSql.AppendLine("           ,Ds_ModeloTerminal")
        lsSql.AppendLine("           ,Ds_SerialTerminalTEF")
        lsSql.AppendLine("           ,Ds_OTP")
        lsSql.AppendLine("           ,No_TipoApiTEF)")
        lsSql.AppendLine("VALUES")
        lsSql.AppendLine("           (@Cd_PessoaUsuaria")
        lsSql.AppendLine("           ,@Cd_TerminalTEF")
        lsSql.AppendLine("           ,@Ds_IdentificadorTerminalTEF")
        lsSql.AppendLine("           ,@Ds_MACTerminalTEF")
        lsSql.AppendLine("           ,@Ds_ModeloTerminal")
        lsSql.AppendLine("           ,@Ds_SerialTerminalTEF")
        lsSql.AppendLine("           ,@Ds_OTP")
        lsSql.AppendLine("           ,@No_TipoApiTEF)")

        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Keys appear only in WHERE, so they cannot be changed here. All six other columns are
    ''' overwritten, so the caller must bind current values even for fields it does not mean to
    ''' change.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("Update TerminalTEF")
        lsSql.AppendLine("SET    Ds_IdentificadorTerminalTEF = @Ds_IdentificadorTerminalTEF")
        lsSql.AppendLine("      ,Ds_MACTerminalTEF = @Ds_MACTerminalTEF")
        lsSql.AppendLine("      ,Ds_ModeloTerminal = @Ds_ModeloTerminal")
        lsSql.AppendLine("      ,Ds_SerialTerminalTEF = @Ds_SerialTerminalTEF")
        lsSql.AppendLine("      ,Ds_OTP = @Ds_OTP")
        lsSql.AppendLine("      ,No_TipoApiTEF = @No_TipoApiTEF")
        lsSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lsSql.AppendLine("       And Cd_TerminalTEF = @Cd_TerminalTEF")
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Both key conditions are always present, so only rows matching both bound values are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("DELETE ")
        lsSql.AppendLine("FROM   TerminalTEF")
        lsSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lsSql.AppendLine("       And Cd_TerminalTEF = @Cd_TerminalTEF")
        Return lsSql.ToString
    End Function

End Class
