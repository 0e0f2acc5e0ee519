Friend Class FeriadoDALSQL

#Region "Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _strSQLSelect As New Text.StringBuilder

        Return _strSQLSelect.ToString()


    End Function
    ''' <summary>
    ''' CDate(Nothing) is the default Date; passing it, or omitting the argument, leaves the query
    ''' without WHERE and returns all holidays with their row checksums.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal DtFeriado As Date = CDate(Nothing)) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       Feriado.Ds_Feriado,")
        _strSQLSelect.AppendLine("       Feriado.Dt_Feriado,")
        _strSQLSelect.AppendLine("       Feriado.Ic_Sincronizado,")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   Feriado")
        'Monta a cláusula Where
        If DtFeriado <> Nothing Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("Feriado.Dt_Feriado=@DtFeriado")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect; the date is ByRef but only read, and a
    ''' default Date again removes the filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef DtFeriado As Date) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       Feriado.Ds_Feriado,")
        _strSQLSelect.AppendLine("       Feriado.Dt_Feriado,")
        _strSQLSelect.AppendLine("       Feriado.Ic_Sincronizado,")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   Feriado")
        'Monta a cláusula Where
        If DtFeriado <> Nothing Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("Feriado.Dt_Feriado=@DtFeriado")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Lists the same three fields in a different order and without the checksum, which is enough
    ''' to tell whether a holiday exists for the date.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef DtFeriado As Date) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       Feriado.Dt_Feriado,")
        _strSQLSelect.AppendLine("       Feriado.Ds_Feriado,")
        _strSQLSelect.AppendLine("       Feriado.Ic_Sincronizado")
        _strSQLSelect.AppendLine("FROM   Feriado")
        'Monta a cláusula Where
        If DtFeriado <> Nothing Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("Feriado.Dt_Feriado=@DtFeriado")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Returns just the checksum for one date. Both this and the select builders compute it over
    ''' the same single table, so it matches their No_CheckSum for an unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef DtFeriado As Date) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   Feriado")
        'Monta a cláusula Where
        If DtFeriado <> Nothing Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("Feriado.Dt_Feriado=@DtFeriado")
        End If

        Return _strSQLSelect.ToString()

    End Function

#End Region

#Region "Insert"

    Friend Shared Function _consultarSQLInsert() As String

        Dim _strSQLInsert As New Text.StringBuilder

        'Gerando consulta que será satisfeita

        _strSQLInsert.AppendLine("INSERT INTO Feriado")
        _strSQLInsert.AppendLine("           (Ds_Feriado")
        _strSQLInsert.AppendLine("           ,Dt_Feriado")
        _strSQLInsert.AppendLine("           ,Ic_Sincronizado)")
        _strSQLInsert.AppendLine("VALUES")
        _strSQLInsert.AppendLine("           (@Ds_Feriado")
        _strSQLInsert.AppendLine("           ,@Dt_Feriado")
        _strSQLInsert.AppendLine("           ,@Ic_Sincronizado)")

        Return _strSQLInsert.ToString()

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Dt_Feriado is the key and appears only in WHERE, so this statement edits a holiday's
    ''' description and sync flag but cannot change its date.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _strSQLUpdate As New Text.StringBuilder

        'Gerando consulta que será satisfeita
        _strSQLUpdate.AppendLine("Update Feriado")
        _strSQLUpdate.AppendLine("SET    Ds_Feriado = @Ds_Feriado")
        _strSQLUpdate.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _strSQLUpdate.AppendLine("WHERE  Dt_Feriado = @Dt_Feriado")

        Return _strSQLUpdate.ToString()

    End Function

#End Region

#Region "Delete"
    Friend Shared Function _consultarSQLDelete() As String

        Dim _strSQLDelete As New Text.StringBuilder

        'Gerando consulta que será satisfeita
        _strSQLDelete.AppendLine("DELETE ")
        _strSQLDelete.AppendLine("FROM   Feriado")
        _strSQLDelete.AppendLine("WHERE  Dt_Feriado = @Dt_Feriado")

        Return _strSQLDelete.ToString()

    End Function

#End Region

#Region "PAF"
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _strSQLUpdate As New Text.StringBuilder

        _strSQLUpdate.AppendLine("Update Feriado")
        _strSQLUpdate.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_Feriado")
        _strSQLUpdate.AppendLine("      ,Ic_Sincronizado")
        _strSQLUpdate.AppendLine("WHERE  Dt_Feriado = @Dt_Feriado")

        Return _strSQLUpdate.ToString()

    End Function
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _strSQLUpdate As New Text.StringBuilder

        ' Stores the current row count of Feriado as the table checksum in the CheckSumTabela row
        ' named 'Feriado'; if that row is missing, nothing is updated. Example: with 12 holidays
        ' the stored value becomes 12.
        _strSQLUpdate.AppendLine("UPDATE CheckSumTabela")
        _strSQLUpdate.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Feriado)")
        _strSQLUpdate.AppendLine("WHERE  Nm_Tabela = 'Feriado'")

        Return _strSQLUpdate.ToString()

    End Function

    ''' <summary>
    ''' Returns the row count minus the stored checksum as Qt_DiferencaCheckSum. Example: a stored
    ''' 12 plus one holiday inserted without a refresh gives 13 - 12 = 1. Zero means the count
    ''' matches the last refresh, so the refresh must follow every insert or delete.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _strSQLSelect As New Text.StringBuilder

        _strSQLSelect.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _strSQLSelect.AppendLine("                             FROM   CheckSumTabela")
        _strSQLSelect.AppendLine("                            WHERE  Nm_Tabela = 'Feriado') As Qt_DiferencaCheckSum")
        _strSQLSelect.AppendLine("FROM   Feriado")

        Return _strSQLSelect.ToString()

    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _strSQLSelect As New Text.StringBuilder

        _strSQLSelect.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_Feriado")
        _strSQLSelect.AppendLine("      ,Ic_Sincronizado")
        _strSQLSelect.AppendLine("WHERE  Dt_Feriado = @Dt_Feriado")

        Return _strSQLSelect.ToString()

    End Function

#End Region

End Class
