Friend Class FabricanteBombaDALSQL
#Region "Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFabricanteBomba As Int32 = Nothing) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       FabricanteBomba.Cd_FabricanteBomba,")
        sql.AppendLine("       FabricanteBomba.Ic_Sincronizado,")
        sql.AppendLine("       FabricanteBomba.Nm_FabricanteBomba,")
        ' BINARY_CHECKSUM(*) is taken over every column of the row, including columns not listed
        ' here, so a stored No_CheckSum can be compared later to detect any change to that row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FabricanteBomba")

        ' Where starts False, so with this single filter the And branch is never reached; the flag
        ' only matters in builders with several filters.
        Dim Where As Boolean

        If CdFabricanteBomba <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FabricanteBomba.Cd_FabricanteBomba=@CdFabricanteBomba")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The key is passed ByRef but only read; the text matches _consultarSQLSelect, so a zero key
    ''' still produces no WHERE clause and returns every row rather than one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFabricanteBomba As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       FabricanteBomba.Cd_FabricanteBomba,")
        sql.AppendLine("       FabricanteBomba.Ic_Sincronizado,")
        sql.AppendLine("       FabricanteBomba.Nm_FabricanteBomba,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FabricanteBomba")

        Dim Where As Boolean

        If CdFabricanteBomba <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FabricanteBomba.Cd_FabricanteBomba=@CdFabricanteBomba")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Same filter as the other selects but without the checksum column, so callers can only test
    ''' whether a row comes back and read its three fields.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFabricanteBomba As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       FabricanteBomba.Cd_FabricanteBomba,")
        sql.AppendLine("       FabricanteBomba.Ic_Sincronizado,")
        sql.AppendLine("       FabricanteBomba.Nm_FabricanteBomba")
        sql.AppendLine("FROM   FabricanteBomba")

        Dim Where As Boolean

        If CdFabricanteBomba <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FabricanteBomba.Cd_FabricanteBomba=@CdFabricanteBomba")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the row checksum over the same table as _consultarSQLSelect, so the value can
    ''' be compared with a No_CheckSum read earlier for the same key.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFabricanteBomba As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FabricanteBomba")

        Dim Where As Boolean

        If CdFabricanteBomba <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FabricanteBomba.Cd_FabricanteBomba=@CdFabricanteBomba")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "Insert"

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("INSERT INTO FabricanteBomba")
        sql.AppendLine("           (Cd_FabricanteBomba")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_FabricanteBomba)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_FabricanteBomba")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_FabricanteBomba)")

        Return sql.ToString

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' The key appears only in WHERE, never in SET, so a record's key cannot be changed here; a key
    ''' with no match affects zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update FabricanteBomba")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_FabricanteBomba = @Nm_FabricanteBomba")
        sql.AppendLine("WHERE  Cd_FabricanteBomba = @Cd_FabricanteBomba")

        Return sql.ToString

    End Function

#End Region

#Region "Delete"

    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   FabricanteBomba")
        sql.AppendLine("WHERE  Cd_FabricanteBomba = @Cd_FabricanteBomba")

        Return sql.ToString

    End Function

#End Region

#Region "CheckSum PAF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update FabricanteBomba")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_FabricanteBomba")
        sql.AppendLine("WHERE  Cd_FabricanteBomba = @Cd_FabricanteBomba")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count, not a content checksum, so it has to run after inserts or
    ''' deletes for the validation query to return 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM FabricanteBomba)")
        sql.AppendLine("WHERE  Nm_Tabela = 'FabricanteBomba'")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns live count minus stored count: stored 10 with 12 rows now gives 2, and 0 means the
    ''' count is unchanged; with no CheckSumTabela row named FabricanteBomba the subquery is empty
    ''' and the result is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'FabricanteBomba') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   FabricanteBomba")

        Return sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_FabricanteBomba")
        sql.AppendLine("WHERE  Cd_FabricanteBomba = @Cd_FabricanteBomba")

        Return sql.ToString

    End Function

#End Region

End Class
