' Builds the SQL text the data layer runs against the TEFHouse table, from the next-number query
' through the selects to insert, update and delete. Each method returns text with named
' placeholders such as @IdTefHouse and @DsTefHouse, and no value is written into the text, so the
' caller must bind those parameters itself. The checksum-only select reads the same single table
' as the row selects, so a caller can compare the two checksums to see whether a row changed since
' it was read.
Imports System.Text
Friend Class TEFHouseDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("Select  IsNull(Max(IdTefHouse),0) + 1")
        slSQL.AppendLine("FROM    TEFHouse With (NoLock)")
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' A zero IdTefHouse or an empty DsTefHouse leaves that filter out, and if both are left out
    ''' every row is returned. In Visual Basic a Nothing string compares equal to String.Empty, so
    ''' Nothing also skips the name filter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdTefHouse As Int32 = 0, Optional ByVal DsTefHouse As String = "") As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TEFHouse.IdTefHouse,")
        slSQL.AppendLine("       TEFHouse.DsTefHouse,")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TEFHouse With (NoLock)")
        If IdTefHouse <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TEFHouse.IdTefHouse=@IdTefHouse")
        End If
        ' The first filter added opens the WHERE clause and a later one is joined with And. For
        ' example, (3, "A%") gives "WHERE TEFHouse.IdTefHouse=@IdTefHouse And TEFHouse.DsTefHouse
        ' Like @DsTefHouse".
        If DsTefHouse <> String.Empty Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            ' No wildcards are added, so @DsTefHouse must carry its own % or _ to match more than
            ' the exact text.
            slSQL.AppendLine("TEFHouse.DsTefHouse Like @DsTefHouse")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' The ByRef id is only tested against zero and never changed. A zero id returns the whole
    ''' table instead of one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdTefHouse As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TEFHouse.DsTefHouse,")
        slSQL.AppendLine("       TEFHouse.IdTefHouse,")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TEFHouse With (NoLock)")
        If IdTefHouse <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TEFHouse.IdTefHouse=@IdTefHouse")
        End If
        Return slSQL.ToString
    End Function
    Friend Shared Function _existeSQLSelect(ByRef IdTefHouse As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       TEFHouse.DsTefHouse,")
        slSQL.AppendLine("       TEFHouse.IdTefHouse")
        slSQL.AppendLine("FROM   TEFHouse With (NoLock)")
        If IdTefHouse <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TEFHouse.IdTefHouse=@IdTefHouse")
        End If
        Return slSQL.ToString
    End Function
    ''' <summary>
    ''' Uses the same FROM clause as _obterSQLSelect, so both checksums cover the same columns for
    ''' one id.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdTefHouse As Int32) As String
        Dim icTem As Boolean
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("SELECT ")
        slSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        slSQL.AppendLine("FROM   TEFHouse With (NoLock)")
        If IdTefHouse <> 0 Then
            If icTem = False Then
                slSQL.AppendLine("WHERE    ")
                icTem = True
            Else
                slSQL.AppendLine("         And ")
            End If
            slSQL.AppendLine("TEFHouse.IdTefHouse=@IdTefHouse")
        End If
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("INSERT INTO TEFHouse")
        slSQL.AppendLine("           (DsTefHouse")
        slSQL.AppendLine("           ,IdTefHouse)")
        slSQL.AppendLine("VALUES")
        slSQL.AppendLine("           (@DsTefHouse")
        slSQL.AppendLine("           ,@IdTefHouse)")
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLUpdate() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("Update TEFHouse")
        slSQL.AppendLine("SET    DsTefHouse = @DsTefHouse")
        slSQL.AppendLine("WHERE  IdTefHouse = @IdTefHouse")
        Return slSQL.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim slSQL As New StringBuilder
        slSQL.AppendLine("DELETE ")
        slSQL.AppendLine("FROM   TEFHouse")
        slSQL.AppendLine("WHERE  IdTefHouse = @IdTefHouse")
        Return slSQL.ToString
    End Function
End Class
