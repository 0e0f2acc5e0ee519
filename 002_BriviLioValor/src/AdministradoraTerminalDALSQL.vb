''' <summary>
''' Builds SQL strings for AdministradoraTerminal, whose rows are identified by the pair
''' Cd_AdministradoraTerminal and Cd_PessoaUsuaria. The select builders filter on either part of
''' that pair or on both, while update, delete and the per-row checksum commands always match both
''' parts. Two checks sit alongside the plain insert, update and delete text. The first is a per-row
''' value stored in No_CheckSumPAF and later compared against a fresh BINARY_CHECKSUM of the same
''' columns. The second is a table-level row count kept in CheckSumTabela and compared against the
''' live count. Every method only returns text; the caller binds the @-parameters and executes it.
''' </summary>
Friend Class AdministradoraTerminalDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        _consultarSQLSelectIdentificador = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        _consultarSQLSelectIdentificador = bld.ToString()
    End Function

    ''' <summary>
    ''' Each non-zero argument adds one condition. (5, 0) filters by terminal only, (0, 7) opens the
    ''' WHERE with the Cd_PessoaUsuaria clause, and (5, 7) gives WHERE, the terminal clause, And,
    ''' then the pessoa clause. With both zero, every row comes back. The caller binds only the
    ''' parameters whose clauses were added.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdAdministradoraTerminal As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As String
        _consultarSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraTerminal.Cd_AdministradoraTerminal,")
        bld.AppendLine("       AdministradoraTerminal.Cd_PessoaUsuaria,")
        bld.AppendLine("       AdministradoraTerminal.Ic_Sincronizado,")
        bld.AppendLine("       AdministradoraTerminal.Nm_AdministradoraTerminal,")
        ' BINARY_CHECKSUM(*) hashes every column of the row, so it can change because of columns
        ' that are not listed in this select.
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraTerminal")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraTerminal = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_AdministradoraTerminal=@CdAdministradoraTerminal")
            End If

            If Not CdPessoaUsuaria = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If


        _consultarSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same pair, and the ByRef arguments are
    ''' only read. Because either part may be zero, this query can return several rows rather than
    ''' one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraTerminal As Integer, ByRef CdPessoaUsuaria As Integer) As String
        _obterSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraTerminal.Cd_AdministradoraTerminal,")
        bld.AppendLine("       AdministradoraTerminal.Cd_PessoaUsuaria,")
        bld.AppendLine("       AdministradoraTerminal.Ic_Sincronizado,")
        bld.AppendLine("       AdministradoraTerminal.Nm_AdministradoraTerminal,")
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraTerminal")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraTerminal = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_AdministradoraTerminal=@CdAdministradoraTerminal")
            End If

            If Not CdPessoaUsuaria = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

        _obterSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Lists Cd_PessoaUsuaria before Cd_AdministradoraTerminal, unlike the other selects, so a
    ''' caller reading columns by position must follow this order. This query has no checksum
    ''' column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraTerminal As Integer, ByRef CdPessoaUsuaria As Integer) As String
        _existeSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraTerminal.Cd_PessoaUsuaria,")
        bld.AppendLine("       AdministradoraTerminal.Cd_AdministradoraTerminal,")
        bld.AppendLine("       AdministradoraTerminal.Ic_Sincronizado,")
        bld.AppendLine("       AdministradoraTerminal.Nm_AdministradoraTerminal")
        bld.AppendLine("FROM   AdministradoraTerminal")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraTerminal = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_AdministradoraTerminal=@CdAdministradoraTerminal")
            End If

            If Not CdPessoaUsuaria = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

        _existeSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Returns only the row checksum under the same optional filters. It is the same value the full
    ''' selects alias as No_CheckSum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraTerminal As Integer, ByRef CdPessoaUsuaria As Integer) As String
        _obterNoCheckSumSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraTerminal")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraTerminal = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_AdministradoraTerminal=@CdAdministradoraTerminal")
            End If

            If Not CdPessoaUsuaria = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraTerminal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
            End If

        _obterNoCheckSumSQLSelect = bld.ToString()
    End Function


    ''' <summary>
    ''' Writes all four columns, including both parts of the key. The @-names carry underscores,
    ''' unlike the select builders' parameters.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        _consultarSQLInsert = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("INSERT INTO AdministradoraTerminal")
        bld.AppendLine("           (Cd_AdministradoraTerminal")
        bld.AppendLine("           ,Cd_PessoaUsuaria")
        bld.AppendLine("           ,Ic_Sincronizado")
        bld.AppendLine("           ,Nm_AdministradoraTerminal)")
        bld.AppendLine("VALUES")
        bld.AppendLine("           (@Cd_AdministradoraTerminal")
        bld.AppendLine("           ,@Cd_PessoaUsuaria")
        bld.AppendLine("           ,@Ic_Sincronizado")
        bld.AppendLine("           ,@Nm_AdministradoraTerminal)")

        _consultarSQLInsert = bld.ToString()
    End Function

    ''' <summary>
    ''' Changes only Ic_Sincronizado and the name. Both key parts must be bound and must match, so a
    ''' pair that does not exist updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        _consultarSQLUpdate = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("Update AdministradoraTerminal")
        bld.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        bld.AppendLine("      ,Nm_AdministradoraTerminal = @Nm_AdministradoraTerminal")
        bld.AppendLine("WHERE  Cd_AdministradoraTerminal = @Cd_AdministradoraTerminal")
        bld.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        _consultarSQLUpdate = bld.ToString()
    End Function

    ''' <summary>
    ''' Deletes at most the row for the given pair. This leaves the count recorded in CheckSumTabela
    ''' stale until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        _consultarSQLDelete = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("DELETE ")
        bld.AppendLine("FROM   AdministradoraTerminal")
        bld.AppendLine("WHERE  Cd_AdministradoraTerminal = @Cd_AdministradoraTerminal")
        bld.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        _consultarSQLDelete = bld.ToString()
    End Function


    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal, Ic_Sincronizado and
    ''' Nm_AdministradoraTerminal, for the one row that matches the pair. It has to run again after
    ''' any change to those two columns; otherwise the per-row validation below can report a
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        _selectUpDateCheckSumDeRegistroPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("Update AdministradoraTerminal")
        bld.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        bld.AppendLine("      ,Nm_AdministradoraTerminal)")
        bld.AppendLine("WHERE  Cd_AdministradoraTerminal = @Cd_AdministradoraTerminal")
        bld.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        _selectUpDateCheckSumDeRegistroPAFSQL = bld.ToString()
    End Function

    ''' <summary>
    ''' Records the live row count, not a hash, in the CheckSumTabela row named
    ''' 'AdministradoraTerminal'. An empty table records 0, and a missing CheckSumTabela row means
    ''' nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        _selectUpDateCheckSumDeTabelaPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("UPDATE CheckSumTabela")
        bld.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM AdministradoraTerminal)")
        bld.AppendLine("WHERE  Nm_Tabela = 'AdministradoraTerminal'")


        _selectUpDateCheckSumDeTabelaPAFSQL = bld.ToString()
    End Function

    ''' <summary>
    ''' Qt_DiferencaCheckSum is the live count minus the recorded one: 30 rows against a record of
    ''' 30 gives 0, 31 rows give 1, and 29 rows give -1. No CheckSumTabela row for the name yields
    ''' NULL, and more than one such row raises a subquery error.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        _selectValidarCheckSumDeTabelaPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        bld.AppendLine("                             FROM   CheckSumTabela")
        bld.AppendLine("                             WHERE  Nm_Tabela = 'AdministradoraTerminal') As Qt_DiferencaCheckSum")
        bld.AppendLine("FROM   AdministradoraTerminal")


        _selectValidarCheckSumDeTabelaPAFSQL = bld.ToString()
    End Function

    ''' <summary>
    ''' Recomputes the checksum over the same literal and columns as
    ''' _selectUpDateCheckSumDeRegistroPAFSQL and subtracts it from the stored No_ChecksumPAF,
    ''' reading a stored NULL as 0. The pair filter limits this to one row, and a pair with no
    ''' matching row returns no result row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        _selectValidarCheckSumDeRegistroPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)


        bld.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        bld.AppendLine("                                                ,Nm_AdministradoraTerminal)")
        bld.AppendLine("FROM   AdministradoraTerminal")
        bld.AppendLine("WHERE  Cd_AdministradoraTerminal = @Cd_AdministradoraTerminal")
        bld.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        _selectValidarCheckSumDeRegistroPAFSQL = bld.ToString()

    End Function

End Class
