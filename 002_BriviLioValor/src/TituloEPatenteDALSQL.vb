Friend Class TituloEPatenteDALSQL

#Region "Selects"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New System.Text.StringBuilder

        Return sql.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTituloEPatente As Integer = Nothing) As String

        Dim sql As New System.Text.StringBuilder
        ' And_Where starts False and only one condition can be added, so the WHERE branch is the
        ' one taken and the "And" branch is not reached with this single filter.
        Dim And_Where As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       TituloEPatente.Cd_TituloEPatente,")
        sql.AppendLine("       TituloEPatente.Ic_Sincronizado,")
        sql.AppendLine("       TituloEPatente.Nm_AbreviacaoTituloEPatente,")
        sql.AppendLine("       TituloEPatente.Nm_TituloEPatente,")
        ' BINARY_CHECKSUM(*) is computed over all columns of each row and returned as No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TituloEPatente")
        If Not (CdTituloEPatente = Nothing) Then
            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TituloEPatente.Cd_TituloEPatente=@CdTituloEPatente")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Same text as _consultarSQLSelect; the key is passed ByRef but never assigned here, and a key
    ''' of 0 still drops the filter.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTituloEPatente As Int32) As String

        Dim sql As New System.Text.StringBuilder
        Dim And_Where As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       TituloEPatente.Cd_TituloEPatente,")
        sql.AppendLine("       TituloEPatente.Ic_Sincronizado,")
        sql.AppendLine("       TituloEPatente.Nm_AbreviacaoTituloEPatente,")
        sql.AppendLine("       TituloEPatente.Nm_TituloEPatente,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TituloEPatente")
        If Not (CdTituloEPatente = Nothing) Then
            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TituloEPatente.Cd_TituloEPatente=@CdTituloEPatente")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Unlike the other selects, this omits the checksum column and returns only the four table
    ''' columns; a key of 0 again selects all rows.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTituloEPatente As Int32) As String

        Dim sql As New System.Text.StringBuilder
        Dim And_Where As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       TituloEPatente.Cd_TituloEPatente,")
        sql.AppendLine("       TituloEPatente.Ic_Sincronizado,")
        sql.AppendLine("       TituloEPatente.Nm_AbreviacaoTituloEPatente,")
        sql.AppendLine("       TituloEPatente.Nm_TituloEPatente")
        sql.AppendLine("FROM   TituloEPatente")
        If Not (CdTituloEPatente = Nothing) Then
            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TituloEPatente.Cd_TituloEPatente=@CdTituloEPatente")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Returns only the checksum column; with a nonzero key that is at most one value for the
    ''' matching row, otherwise one value per row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTituloEPatente As Int32) As String

        Dim sql As New System.Text.StringBuilder
        Dim And_Where As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   TituloEPatente")
        If Not (CdTituloEPatente = Nothing) Then
            If Not And_Where Then
                sql.AppendLine("WHERE    ")
                And_Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("TituloEPatente.Cd_TituloEPatente=@CdTituloEPatente")
        End If

        Return sql.ToString()

    End Function

#End Region

#Region "Insert/Update/Delete"

    ''' <summary>
    ''' Cd_TituloEPatente is listed among the inserted columns, so the caller provides the key value
    ''' rather than the database generating it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("INSERT INTO TituloEPatente")
        sql.AppendLine("           (Cd_TituloEPatente")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_AbreviacaoTituloEPatente")
        sql.AppendLine("           ,Nm_TituloEPatente)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_TituloEPatente")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_AbreviacaoTituloEPatente")
        sql.AppendLine("           ,@Nm_TituloEPatente)")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' The key appears only in the WHERE, so an update never changes Cd_TituloEPatente; a key
    ''' matching no row updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update TituloEPatente")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_AbreviacaoTituloEPatente = @Nm_AbreviacaoTituloEPatente")
        sql.AppendLine("      ,Nm_TituloEPatente = @Nm_TituloEPatente")
        sql.AppendLine("WHERE  Cd_TituloEPatente = @Cd_TituloEPatente")

        Return sql.ToString()

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   TituloEPatente")
        sql.AppendLine("WHERE  Cd_TituloEPatente = @Cd_TituloEPatente")

        Return sql.ToString()

    End Function

#End Region

#Region "Paf"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update TituloEPatente")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_AbreviacaoTituloEPatente")
        sql.AppendLine("      ,Nm_TituloEPatente")
        sql.AppendLine("WHERE  Cd_TituloEPatente = @Cd_TituloEPatente")

        Return sql.ToString()

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        ' Stores the current row count as this table's checksum; Count(*) yields 0 on an empty
        ' table. If CheckSumTabela has no row named 'TituloEPatente', nothing is updated.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TituloEPatente)")
        sql.AppendLine("WHERE  Nm_Tabela = 'TituloEPatente'")

        Return sql.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        ' Returns current count minus stored count: a stored 10 with 12 rows now gives 2, and 0
        ' means the count matches. If CheckSumTabela has no 'TituloEPatente' row, the subquery is
        ' NULL and so is the result.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'TituloEPatente') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   TituloEPatente")

        Return sql.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_AbreviacaoTituloEPatente")
        sql.AppendLine("      ,Nm_TituloEPatente")
        sql.AppendLine("WHERE  Cd_TituloEPatente = @Cd_TituloEPatente")

        Return sql.ToString()

    End Function


#End Region

End Class
