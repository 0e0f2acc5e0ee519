' Builds SQL Server statement text for the TipoContaAPagar table. Every function is Shared,
' returns a string and runs nothing, so the caller supplies the connection and binds each @
' parameter. The read builders share one shape: a fixed column list from TipoContaAPagar, plus a
' filter on Cd_TipoContaAPagar when the given code is nonzero. Insert, update and delete key on
' @Cd_TipoContaAPagar, but the read builders use @CdTipoContaAPagar, so the bound parameter name
' must match the builder chosen. A table-level count check pairs an update of CheckSumTabela with
' a select that compares the stored count against the live one.
Imports System.Text

Friend Class TipoContaAPagarDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim oStringBuilder As New StringBuilder()
        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Lists the table's rows together with BINARY_CHECKSUM(*), a checksum over every column of the
    ''' row. A caller can compare this No_CheckSum with a later read to see whether the row changed.
    ''' The default of 0 leaves out the filter, so the query returns the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoContaAPagar As Int32 = 0) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoContaAPagar.Cd_TipoContaAPagar,")
        oStringBuilder.AppendLine("       TipoContaAPagar.Ds_ContaAPagar,")
        oStringBuilder.AppendLine("       TipoContaAPagar.Ic_Sincronizado,")
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAPagar")

        ' For an Int32, a comparison with Nothing is a comparison with 0. A code of 5 therefore
        ' appends "WHERE" and the key predicate, while 0 appends nothing and returns all rows.
        If CdTipoContaAPagar <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            ' The placeholder has no underscore (@CdTipoContaAPagar), so the command must carry a
            ' parameter of exactly that name whenever a nonzero code was passed.
            oStringBuilder.AppendLine("TipoContaAPagar.Cd_TipoContaAPagar=@CdTipoContaAPagar")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same code, but the code is required.
    ''' It is taken ByRef yet only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoContaAPagar As Int32) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoContaAPagar.Cd_TipoContaAPagar,")
        oStringBuilder.AppendLine("       TipoContaAPagar.Ds_ContaAPagar,")
        oStringBuilder.AppendLine("       TipoContaAPagar.Ic_Sincronizado,")
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAPagar")

        If CdTipoContaAPagar <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoContaAPagar.Cd_TipoContaAPagar=@CdTipoContaAPagar")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Same filter rules as the other reads, but the column list has no checksum. The caller can
    ''' decide existence from whether any row comes back, without computing BINARY_CHECKSUM.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoContaAPagar As Int32) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       TipoContaAPagar.Cd_TipoContaAPagar,")
        oStringBuilder.AppendLine("       TipoContaAPagar.Ds_ContaAPagar,")
        oStringBuilder.AppendLine("       TipoContaAPagar.Ic_Sincronizado")
        oStringBuilder.AppendLine("FROM   TipoContaAPagar")

        If CdTipoContaAPagar <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoContaAPagar.Cd_TipoContaAPagar=@CdTipoContaAPagar")
        End If

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Returns only No_CheckSum for the selected row. With code 0 it returns one checksum per row
    ''' of the table, so a single-value read would see just the first.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoContaAPagar As Int32) As String

        Dim oStringBuilder As New StringBuilder()
        Dim _del As Boolean
        oStringBuilder.AppendLine("SELECT ")
        oStringBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAPagar")

        If CdTipoContaAPagar <> Nothing Then
            If Not _del Then
                oStringBuilder.AppendLine("WHERE    ")
                _del = True
            Else
                oStringBuilder.AppendLine("         And ")
            End If
            oStringBuilder.AppendLine("TipoContaAPagar.Cd_TipoContaAPagar=@CdTipoContaAPagar")
        End If

        Return oStringBuilder.ToString()
    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim oStringBuilder As New StringBuilder

        oStringBuilder.AppendLine("INSERT INTO TipoContaAPagar")
        oStringBuilder.AppendLine("           (Cd_TipoContaAPagar")
        oStringBuilder.AppendLine("           ,Ds_ContaAPagar")
        oStringBuilder.AppendLine("           ,Ic_Sincronizado)")
        oStringBuilder.AppendLine("VALUES")
        oStringBuilder.AppendLine("           (@Cd_TipoContaAPagar")
        oStringBuilder.AppendLine("           ,@Ds_ContaAPagar")
        oStringBuilder.AppendLine("           ,@Ic_Sincronizado)")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Rewrites the description and Ic_Sincronizado for one key. The key itself is never changed,
    ''' and an unknown key updates zero rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("Update TipoContaAPagar")
        oStringBuilder.AppendLine("SET    Ds_ContaAPagar = @Ds_ContaAPagar")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAPagar = @Cd_TipoContaAPagar")

        Return oStringBuilder.ToString()
    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("DELETE ")
        oStringBuilder.AppendLine("FROM   TipoContaAPagar")
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAPagar = @Cd_TipoContaAPagar")

        Return oStringBuilder.ToString()
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("Update TipoContaAPagar")
        oStringBuilder.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_ContaAPagar")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado")
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAPagar = @Cd_TipoContaAPagar")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Stores the table's current row count in CheckSumTabela under the name 'TipoContaAPagar'. If
    ''' no row with that name exists, the UPDATE affects nothing and no count is kept.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("UPDATE CheckSumTabela")
        oStringBuilder.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoContaAPagar)")
        oStringBuilder.AppendLine("WHERE  Nm_Tabela = 'TipoContaAPagar'")

        Return oStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Yields the live row count minus the stored count as Qt_DiferencaCheckSum. For example, 12
    ''' rows stored and 13 present gives 1, while 0 means the counts agree.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        ' If CheckSumTabela has no 'TipoContaAPagar' row, the subquery yields NULL, so the
        ' difference is NULL rather than a number.
        oStringBuilder.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        oStringBuilder.AppendLine("                             FROM   CheckSumTabela")
        oStringBuilder.AppendLine("                            WHERE  Nm_Tabela = 'TipoContaAPagar') As Qt_DiferencaCheckSum")
        oStringBuilder.AppendLine("FROM   TipoContaAPagar")

        Return oStringBuilder.ToString()
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim oStringBuilder As New StringBuilder()

        oStringBuilder.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_ContaAPagar")
        oStringBuilder.AppendLine("      ,Ic_Sincronizado")
        oStringBuilder.AppendLine("WHERE  Cd_TipoContaAPagar = @Cd_TipoContaAPagar")

        Return oStringBuilder.ToString()
    End Function
End Class
