''' <summary>
''' Builds SQL strings for the AdministradoraFidelidade table: drawing a new identifier from
''' SequenciadorGeral, selecting by an optional code, inserting, updating and deleting rows, and
''' keeping a table-level row count in CheckSumTabela. Each method only returns text; the caller
''' binds the @-parameters and runs it. The table check works as a pair.
''' _selectUpDateCheckSumDeTabelaPAFSQL records the current row count, and
''' _selectValidarCheckSumDeTabelaPAFSQL later returns the live count minus that record. A caller
''' that refreshes the record after each insert or delete therefore reads 0 while nothing else has
''' changed the table.
''' </summary>
Friend Class AdministradoraFidelidadeDALSQL

    ''' <summary>
    ''' The number returned is the counter's digits followed by the digits of Parametro.No_BD, read
    ''' as an integer: a counter of 8 with No_BD 2 gives 82. Here the select and the increment are
    ''' two statements with no transaction or lock hint, and the value read is the one before the
    ''' increment. This counter row is keyed on 'Cd_AdministradoraFidelidade', and Parametro is
    ''' joined with no condition, so each Parametro row yields one result row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        _consultarSQLSelectIdentificador = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)
        bld.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        bld.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        bld.AppendLine("WHERE  Nm_Atributo = 'Cd_AdministradoraFidelidade'")

        bld.AppendLine("UPDATE SequenciadorGeral ")
        bld.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        bld.AppendLine("WHERE  Nm_Atributo = 'Cd_AdministradoraFidelidade'")

        _consultarSQLSelectIdentificador = bld.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdAdministradoraFidelidade As Integer = 0) As String
        _consultarSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraFidelidade.Cd_AdministradoraFidelidade,")
        bld.AppendLine("       AdministradoraFidelidade.Ic_Sincronizado,")
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraFidelidade")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraFidelidade = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraFidelidade.Cd_AdministradoraFidelidade=@CdAdministradoraFidelidade")
            End If


        _consultarSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Produces text identical to _consultarSQLSelect for the same code; the ByRef argument is only
    ''' read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAdministradoraFidelidade As Integer) As String
        _obterSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraFidelidade.Cd_AdministradoraFidelidade,")
        bld.AppendLine("       AdministradoraFidelidade.Ic_Sincronizado,")
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraFidelidade")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraFidelidade = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraFidelidade.Cd_AdministradoraFidelidade=@CdAdministradoraFidelidade")
            End If

        _obterSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Uses the same optional code filter but leaves out the checksum column, so the result carries
    ''' only the row's own columns.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAdministradoraFidelidade As Integer) As String
        _existeSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       AdministradoraFidelidade.Cd_AdministradoraFidelidade,")
        bld.AppendLine("       AdministradoraFidelidade.Ic_Sincronizado")
        bld.AppendLine("FROM   AdministradoraFidelidade")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraFidelidade = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraFidelidade.Cd_AdministradoraFidelidade=@CdAdministradoraFidelidade")
            End If

        _existeSQLSelect = bld.ToString()
    End Function

    ''' <summary>
    ''' Returns only the per-row BINARY_CHECKSUM(*), which matches No_CheckSum from the full
    ''' selects, so it can be compared with a value read earlier to see whether the row changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAdministradoraFidelidade As Integer) As String
        _obterNoCheckSumSQLSelect = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT ")
        bld.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        bld.AppendLine("FROM   AdministradoraFidelidade")

        Dim bExisteWhere As Boolean = False

            If Not CdAdministradoraFidelidade = 0 Then
                If Not bExisteWhere Then
                    bld.AppendLine("WHERE    ")
                    bExisteWhere = True
                Else
                    bld.AppendLine("         And ")
                End If
                bld.AppendLine("AdministradoraFidelidade.Cd_AdministradoraFidelidade=@CdAdministradoraFidelidade")
            End If

        _obterNoCheckSumSQLSelect = bld.ToString()
    End Function


    Friend Shared Function _consultarSQLInsert() As String
        _consultarSQLInsert = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("INSERT INTO AdministradoraFidelidade")
        bld.AppendLine("           (Cd_AdministradoraFidelidade")
        bld.AppendLine("           ,Ic_Sincronizado)")
        bld.AppendLine("VALUES")
        bld.AppendLine("           (@Cd_AdministradoraFidelidade")
        bld.AppendLine("           ,@Ic_Sincronizado)")

        _consultarSQLInsert = bld.ToString()
    End Function

    ''' <summary>
    ''' Ic_Sincronizado is the only column changed; a key that does not exist matches no row and
    ''' nothing is updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        _consultarSQLUpdate = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("Update AdministradoraFidelidade")
        bld.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        bld.AppendLine("WHERE  Cd_AdministradoraFidelidade = @Cd_AdministradoraFidelidade")

        _consultarSQLUpdate = bld.ToString()
    End Function

    ''' <summary>
    ''' Deletes the row with the given key. After a delete, the count recorded in CheckSumTabela no
    ''' longer matches the table until it is recorded again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        _consultarSQLDelete = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("DELETE ")
        bld.AppendLine("FROM   AdministradoraFidelidade")
        bld.AppendLine("WHERE  Cd_AdministradoraFidelidade = @Cd_AdministradoraFidelidade")

        _consultarSQLDelete = bld.ToString()
    End Function


    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        _selectUpDateCheckSumDeRegistroPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("Update AdministradoraFidelidade")
        bld.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        bld.AppendLine("WHERE  Cd_AdministradoraFidelidade = @Cd_AdministradoraFidelidade")


        _selectUpDateCheckSumDeRegistroPAFSQL = bld.ToString()
    End Function

    ''' <summary>
    ''' Stores the current row count of AdministradoraFidelidade, not a hash, in the CheckSumTabela
    ''' row named 'AdministradoraFidelidade'; an empty table records 0. If that CheckSumTabela row
    ''' does not exist, the update changes nothing, so the row has to be present beforehand.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        _selectUpDateCheckSumDeTabelaPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("UPDATE CheckSumTabela")
        bld.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM AdministradoraFidelidade)")
        bld.AppendLine("WHERE  Nm_Tabela = 'AdministradoraFidelidade'")


        _selectUpDateCheckSumDeTabelaPAFSQL = bld.ToString()
    End Function

    ''' <summary>
    ''' Returns the live count minus the recorded count as Qt_DiferencaCheckSum: 12 rows against a
    ''' record of 10 gives 2, and against a record of 12 gives 0. With no CheckSumTabela row for the
    ''' name, the subquery is NULL and so is the result. More than one such row makes the subquery
    ''' raise an error.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        _selectValidarCheckSumDeTabelaPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)

        bld.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        bld.AppendLine("                             FROM   CheckSumTabela")
        bld.AppendLine("                            WHERE  Nm_Tabela = 'AdministradoraFidelidade') As Qt_DiferencaCheckSum")
        bld.AppendLine("FROM   AdministradoraFidelidade")


        _selectValidarCheckSumDeTabelaPAFSQL = bld.ToString()
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        _selectValidarCheckSumDeRegistroPAFSQL = ""

        Dim bld As System.Text.StringBuilder = New System.Text.StringBuilder(vbNullString)


        bld.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        bld.AppendLine("WHERE  Cd_AdministradoraFidelidade = @Cd_AdministradoraFidelidade")

        _selectValidarCheckSumDeRegistroPAFSQL = bld.ToString()

    End Function

End Class
