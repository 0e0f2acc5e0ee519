''' <summary>
''' Builds the SQL text for the TerminalDescarga table as plain strings. Nothing here opens a
''' connection or binds values, so the caller must supply every @ parameter the returned text names.
''' The select builders share one pattern: each nonzero code or nonblank name adds one condition,
''' and no arguments at all yields every row. Insert, update and delete address a row by the pair
''' Cd_PessoaUsuaria and Cd_TerminalDescarga. Two pairs of statements stamp and later check
''' checksums, one per row in No_CheckSumPAF and one for the whole table in CheckSumTabela; each
''' check compares current data with what its stamp last stored.
''' </summary>
Friend Class TerminalDescargaDALSQL
    ''' <summary>
    ''' Always returns an empty string, because nothing is ever appended to the builder.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        'Identificador nao se aplica para a entidade TerminalDescarga
        Dim lsSql As New Text.StringBuilder

        Return lsSql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdTerminalDescarga As Int32 = 0, Optional ByVal NmTerminal As String = "") As String
        ' Starts False. The first condition written opens the WHERE clause and sets it, so every
        ' later condition is prefixed with And instead.
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       TerminalDescarga.Cd_AdministradoraTerminal,")
        lsSql.AppendLine("       TerminalDescarga.Cd_PessoaUsuaria,")
        lsSql.AppendLine("       TerminalDescarga.Cd_ProdutoTerminal,")
        lsSql.AppendLine("       TerminalDescarga.Cd_TerminalDescarga,")
        lsSql.AppendLine("       TerminalDescarga.Ic_Sincronizado,")
        lsSql.AppendLine("       TerminalDescarga.Nm_Terminal,")
        lsSql.AppendLine("       TerminalDescarga.No_ProximaChamadaFila,")
        ' BINARY_CHECKSUM(*) covers every column of the row, not only the ones listed, so a change
        ' to any column alters No_CheckSum.
        lsSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsSql.AppendLine("FROM   TerminalDescarga")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalDescarga <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_TerminalDescarga=@CdTerminalDescarga")
        End If
        ' NmTerminal must not be Nothing, since Trim is called on it. A string of only spaces
        ' counts as blank and adds no filter.
        If NmTerminal.Trim <> "" Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            ' No wildcard is added here, so a partial match depends on the bound @NmTerminal value
            ' carrying its own pattern characters. The column side is upper-cased before
            ' comparing.
            lsSql.AppendLine("Upper(TerminalDescarga.Nm_Terminal) Like @NmTerminal")
        End If
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Same column list as the filtered select but with only the two code filters. The ByRef
    ''' arguments are read and never assigned. With both codes zero, it returns the whole table
    ''' rather than one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTerminalDescarga As Int32) As String
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       TerminalDescarga.Cd_AdministradoraTerminal,")
        lsSql.AppendLine("       TerminalDescarga.Cd_PessoaUsuaria,")
        lsSql.AppendLine("       TerminalDescarga.Cd_ProdutoTerminal,")
        lsSql.AppendLine("       TerminalDescarga.Cd_TerminalDescarga,")
        lsSql.AppendLine("       TerminalDescarga.Ic_Sincronizado,")
        lsSql.AppendLine("       TerminalDescarga.Nm_Terminal,")
        lsSql.AppendLine("       TerminalDescarga.No_ProximaChamadaFila,")
        lsSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsSql.AppendLine("FROM   TerminalDescarga")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalDescarga <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_TerminalDescarga=@CdTerminalDescarga")
        End If
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Same code filters without the checksum column, and with Cd_PessoaUsuaria listed first, so
    ''' readers of the result should go by column name, not position.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTerminalDescarga As Int32) As String
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       TerminalDescarga.Cd_PessoaUsuaria,")
        lsSql.AppendLine("       TerminalDescarga.Cd_AdministradoraTerminal,")
        lsSql.AppendLine("       TerminalDescarga.Cd_ProdutoTerminal,")
        lsSql.AppendLine("       TerminalDescarga.Cd_TerminalDescarga,")
        lsSql.AppendLine("       TerminalDescarga.Ic_Sincronizado,")
        lsSql.AppendLine("       TerminalDescarga.Nm_Terminal,")
        lsSql.AppendLine("       TerminalDescarga.No_ProximaChamadaFila")
        lsSql.AppendLine("FROM   TerminalDescarga")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalDescarga <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_TerminalDescarga=@CdTerminalDescarga")
        End If
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM(*) expression that the fuller selects expose as
    ''' No_CheckSum, so values from either can be compared directly for the same filters.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdTerminalDescarga As Int32) As String
        Dim lbWhereInserido As Boolean
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("SELECT ")
        lsSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lsSql.AppendLine("FROM   TerminalDescarga")
        If CdPessoaUsuaria <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTerminalDescarga <> 0 Then
            If lbWhereInserido = False Then
                lsSql.AppendLine("WHERE    ")
                lbWhereInserido = True
            Else
                lsSql.AppendLine("         And ")
            End If
            lsSql.AppendLine("TerminalDescarga.Cd_TerminalDescarga=@CdTerminalDescarga")
        End If
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' The key columns are inserted from parameters like the rest, so the caller supplies
    ''' Cd_TerminalDescarga; nothing here generates it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("INSERT INTO TerminalDescarga")
        lsSql.AppendLine("           (Cd_AdministradoraTerminal")
        lsSql.AppendLine("           ,Cd_PessoaUsuaria")
        lsSql.AppendLine("           ,Cd_ProdutoTerminal")
        lsSql.AppendLine("           ,Cd_TerminalDescarga")
        lsSql.AppendLine("           ,Ic_Sincronizado")
        lsSql.AppendLine("           ,Nm_Terminal")
        lsSql.AppendLine("           ,No_ProximaChamadaFila)")
        lsSql.AppendLine("VALUES")
        lsSql.AppendLine("           (@Cd_AdministradoraTerminal")
        lsSql.AppendLine("           ,@Cd_PessoaUsuaria")
        lsSql.AppendLine("           ,@Cd_ProdutoTerminal")
        lsSql.AppendLine("           ,@Cd_TerminalDescarga")
        lsSql.AppendLine("           ,@Ic_Sincronizado")
        lsSql.AppendLine("           ,@Nm_Terminal")
        lsSql.AppendLine("           ,@No_ProximaChamadaFila)")
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' The two key columns appear only in WHERE, so this statement cannot change a row's keys. A
    ''' call with keys that match no row simply updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("Update TerminalDescarga")
        lsSql.AppendLine("SET    Cd_AdministradoraTerminal = @Cd_AdministradoraTerminal")
        lsSql.AppendLine("      ,Cd_ProdutoTerminal = @Cd_ProdutoTerminal")
        lsSql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        lsSql.AppendLine("      ,Nm_Terminal = @Nm_Terminal")
        lsSql.AppendLine("      ,No_ProximaChamadaFila = @No_ProximaChamadaFila")
        lsSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lsSql.AppendLine("       And Cd_TerminalDescarga = @Cd_TerminalDescarga")
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Both key conditions are always present, so only rows matching both bound values are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim lsSql As New Text.StringBuilder
        lsSql.AppendLine("DELETE ")
        lsSql.AppendLine("FROM   TerminalDescarga")
        lsSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lsSql.AppendLine("       And Cd_TerminalDescarga = @Cd_TerminalDescarga")
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Select para Update numa tabela para atualizar o CheckSum
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed leading literal and the five
        ' non-key columns. It has to run after each change to those columns, or
        ' _selectValidarCheckSumDeRegistroPAFSQL will report a difference for that row.
        Dim lsSql As New System.Text.StringBuilder
        lsSql.AppendLine("Update TerminalDescarga")
        ' The literal and the column order must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL, because BINARY_CHECKSUM depends on both. Editing
        ' one side alone makes the stamp and the check disagree.
        lsSql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_AdministradoraTerminal")
        lsSql.AppendLine("      ,Cd_ProdutoTerminal")
        lsSql.AppendLine("      ,Ic_Sincronizado")
        lsSql.AppendLine("      ,Nm_Terminal")
        lsSql.AppendLine("      ,No_ProximaChamadaFila)")
        lsSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lsSql.AppendLine("       And Cd_TerminalDescarga = @Cd_TerminalDescarga")
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Select para Update no CheckSumTabela da tabela para atualizar o CheckSum
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim lsSql As New System.Text.StringBuilder
        ' The table stamp is just a row count: with 12 rows it writes 12. If CheckSumTabela has no
        ' row named TerminalDescarga, zero rows are updated and nothing is stored.
        lsSql.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) never returns NULL, so the IsNull wrapper leaves the value unchanged.
        lsSql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TerminalDescarga)")
        lsSql.AppendLine("WHERE  Nm_Tabela = 'TerminalDescarga'")
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Select para Update na Tabela para verificar a diferença de CheckSum
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim lsSql As New System.Text.StringBuilder
        ' Current count minus stored count: a stored 10 with 12 rows now gives 2, and one deleted
        ' row gives -1. An insert followed by a delete nets 0, so only net changes in row count
        ' show. A missing CheckSumTabela row makes the subquery and the result NULL.
        lsSql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        lsSql.AppendLine("                             FROM   CheckSumTabela")
        lsSql.AppendLine("                            WHERE  Nm_Tabela = 'TerminalDescarga') As Qt_DiferencaCheckSum")
        lsSql.AppendLine("FROM   TerminalDescarga")
        Return lsSql.ToString
    End Function

    ''' <summary>
    ''' Select para Update no registro da tabela para verificar a diferença de CheckSum
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim lsSql As New System.Text.StringBuilder
        ' Stored stamp minus a fresh checksum of the same literal and columns gives 0 when the
        ' covered columns still hold the stamped values. A NULL No_ChecksumPAF makes the result
        ' NULL, and keys matching no row return no row.
        lsSql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_AdministradoraTerminal")
        lsSql.AppendLine("      ,Cd_ProdutoTerminal")
        lsSql.AppendLine("      ,Ic_Sincronizado")
        lsSql.AppendLine("      ,Nm_Terminal")
        lsSql.AppendLine("      ,No_ProximaChamadaFila)")
        lsSql.AppendLine("FROM   TerminalDescarga")
        lsSql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        lsSql.AppendLine("       And Cd_TerminalDescarga = @Cd_TerminalDescarga")
        Return lsSql.ToString
    End Function

End Class
