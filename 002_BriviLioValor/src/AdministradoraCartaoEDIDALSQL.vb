Friend Class AdministradoraCartaoEDIDALSQL

    ''' <summary>
    ''' Returns a batch that, in one transaction, reads the counter under an update lock and then
    ''' advances it, so the value returned is the one not yet handed out and no other session can
    ''' read the same value before the increment. The counter row is 'Cd_Pessoa', so
    ''' these numbers share that sequence with anything else keyed on the same attribute.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        _consultarSQLSelectIdentificador = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)
        bld.AppendLine("BEGIN TRAN")
        ' The number is the counter's digits followed by the digits of Parametro.No_BD, read back
        ' as an integer: a counter of 57 with No_BD 3 gives '57' + '3' = '573', which becomes 573.
        ' If the joined digits exceed the integer range, the Convert fails inside the transaction.
        ' Parametro is joined with no condition, so each of its rows yields one result row.
        bld.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        bld.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        bld.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")

        ' The increment runs even when the select found no counter row, and in that case it
        ' updates nothing.
        bld.AppendLine("UPDATE SequenciadorGeral ")
        bld.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        bld.AppendLine("WHERE  Nm_Atributo = 'Cd_Pessoa'")
        bld.AppendLine("COMMIT TRAN")

        _consultarSQLSelectIdentificador = bld.ToString()
    End Function

    ''' <summary>
    ''' Every filter is optional: a zero code or a name that is blank after Trim adds no condition,
    ''' and with neither the query returns all rows. bExisteWhere makes the first active filter open
    ''' the WHERE and any later one join with And. For example, code 5 with name 'VI%' gives WHERE,
    ''' the code clause, And, then the name clause. Passing Nothing as the name makes Trim throw.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdAdministradoraCartaoEDI As Integer = 0, Optional NmAdministradoraCartaoEDI As String = "") As String
        _consultarSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI,")
        bld.AppendLine("       AdministradoraCartaoEDI.Ic_Sincronizado,")
        bld.AppendLine("       AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row, including any not listed
        ' above, so No_CheckSum can change when those columns change.
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraCartaoEDI")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraCartaoEDI = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
            End If

            If Not NmAdministradoraCartaoEDI.Trim() = "" Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                ' Only the column is upper-cased. The caller supplies the pattern in
                ' @NmAdministradoraCartaoEDI, including any wildcards, and must upper-case it too
                ' for the match to ignore case.
                bld.AppendLine("Upper(AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI) Like @NmAdministradoraCartaoEDI")
            End If


        _consultarSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Builds the same query as _consultarSQLSelect, filtered by code only. The argument is read
    ''' but never changed despite ByRef, and zero yields no WHERE, so every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer) As String
        _obterSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI,")
        bld.AppendLine("       AdministradoraCartaoEDI.Ic_Sincronizado,")
        bld.AppendLine("       AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI,")
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraCartaoEDI")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraCartaoEDI = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
            End If

        _obterSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Returns the row's plain columns without the checksum, for a presence check by code; zero
    ''' again removes the filter.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer) As String
        _existeSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI,")
        bld.AppendLine("       AdministradoraCartaoEDI.Ic_Sincronizado,")
        bld.AppendLine("       AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI")
        bld.AppendLine("FROM   AdministradoraCartaoEDI")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraCartaoEDI = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
            End If

        _existeSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Selects only BINARY_CHECKSUM(*), the same value the full selects alias as No_CheckSum, so a
    ''' caller can compare a value read earlier with the current one without rereading the whole
    ''' row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraCartaoEDI As Integer) As String
        _obterNoCheckSumSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraCartaoEDI")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraCartaoEDI = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI=@CdAdministradoraCartaoEDI")
            End If

        _obterNoCheckSumSQLSelect = bld.ToString()
    End Function


    Friend Shared Function _consultarSQLInsert() As String
        _consultarSQLInsert = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("INSERT INTO AdministradoraCartaoEDI")
        bld.AppendLine("           (Cd_AdministradoraCartaoEDI")
        bld.AppendLine("           ,Ic_Sincronizado")
        bld.AppendLine("           ,Nm_AdministradoraCartaoEDI)")
        bld.AppendLine("VALUES")
        bld.AppendLine("           (@Cd_AdministradoraCartaoEDI")
        bld.AppendLine("           ,@Ic_Sincronizado")
        bld.AppendLine("           ,@Nm_AdministradoraCartaoEDI)")

        _consultarSQLInsert = bld.ToString()
    End Function

    ''' <summary>
    ''' Rewrites only Ic_Sincronizado and the name. The key is only matched, so an unknown code
    ''' updates zero rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        _consultarSQLUpdate = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("Update AdministradoraCartaoEDI")
        bld.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        bld.AppendLine("      ,Nm_AdministradoraCartaoEDI = @Nm_AdministradoraCartaoEDI")
        bld.AppendLine("WHERE  Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")

        _consultarSQLUpdate = bld.ToString()
    End Function

    ''' <summary>
    ''' Removes at most the one row whose key matches; an unknown code deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        _consultarSQLDelete = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("DELETE ")
        bld.AppendLine("FROM   AdministradoraCartaoEDI")
        bld.AppendLine("WHERE  Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")

        _consultarSQLDelete = bld.ToString()
    End Function

End Class
