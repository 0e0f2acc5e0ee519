' Builds SQL Server command text for the ModuloSistema table, which holds an id and a name, and
' returns it for a caller to execute and bind. Optional filters become WHERE and And clauses,
' single-row statements are keyed by @IdModuloSistema, and a separate query gives the next key.
Imports System.Text

Friend Class ModuloSistemaDALSQL

    ''' <summary>
    ''' Returns Max(IdModuloSistema) + 1, or 1 when the table has no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Select  IsNull(Max(IdModuloSistema),0) + 1")
        sbSql.AppendLine("FROM    ModuloSistema With (NoLock)")

        Return sbSql.ToString
    End Function

    ''' <summary>
    ''' IdModuloSistema 0 or a blank name means no filter, and NmModuloSistema must not be Nothing
    ''' because Trim is called on it. The name is matched with Like against the upper-cased column,
    ''' so any wildcards come from the bound value.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional IdModuloSistema As Integer = 0, Optional NmModuloSistema As String = "") As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       ModuloSistema.IdModuloSistema,")
        sbSql.AppendLine("       ModuloSistema.NmModuloSistema,")
        ' With no joins, the checksum covers only the ModuloSistema columns, the same ones
        ' _obterNoCheckSumSQLSelect checksums.
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   ModuloSistema With (NoLock)")

        Dim bWhere As Boolean
        If IdModuloSistema <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("ModuloSistema.IdModuloSistema=@IdModuloSistema")
        End If
        If NmModuloSistema.Trim <> "" Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("Upper(ModuloSistema.NmModuloSistema) Like @NmModuloSistema")
        End If

        Return sbSql.ToString

    End Function
    ''' <summary>
    ''' An id of 0 writes no WHERE and returns every module.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdModuloSistema As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       ModuloSistema.IdModuloSistema,")
        sbSql.AppendLine("       ModuloSistema.NmModuloSistema,")
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   ModuloSistema With (NoLock)")

        Dim bWhere As Boolean
        If IdModuloSistema <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("ModuloSistema.IdModuloSistema=@IdModuloSistema")
        End If


        Return sbSql.ToString
    End Function
    ''' <summary>
    ''' Omits the checksum; a non-empty result shows the id exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdModuloSistema As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       ModuloSistema.IdModuloSistema,")
        sbSql.AppendLine("       ModuloSistema.NmModuloSistema")
        sbSql.AppendLine("FROM   ModuloSistema With (NoLock)")

        Dim bWhere As Boolean
        If IdModuloSistema <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("ModuloSistema.IdModuloSistema=@IdModuloSistema")
        End If


        Return sbSql.ToString
    End Function
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdModuloSistema As Integer) As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("SELECT ")
        sbSql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbSql.AppendLine("FROM   ModuloSistema With (NoLock)")

        Dim bWhere As Boolean
        If IdModuloSistema <> Nothing Then
            If Not bWhere Then
                sbSql.AppendLine("WHERE    ")
                bWhere = True
            Else
                sbSql.AppendLine("         And ")
            End If
            sbSql.AppendLine("ModuloSistema.IdModuloSistema=@IdModuloSistema")
        End If


        Return sbSql.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("INSERT INTO ModuloSistema")
        sbSql.AppendLine("           (IdModuloSistema")
        sbSql.AppendLine("           ,NmModuloSistema)")
        sbSql.AppendLine("VALUES")
        sbSql.AppendLine("           (@IdModuloSistema")
        sbSql.AppendLine("           ,@NmModuloSistema)")
        Return sbSql.ToString
    End Function
    ''' <summary>
    ''' Only the name changes; the key just locates the row, and an unknown key updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("Update ModuloSistema")
        sbSql.AppendLine("SET    NmModuloSistema = @NmModuloSistema")
        sbSql.AppendLine("WHERE  IdModuloSistema = @IdModuloSistema")
        Return sbSql.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim sbSql As New StringBuilder
        sbSql.AppendLine("DELETE ")
        sbSql.AppendLine("FROM   ModuloSistema")
        sbSql.AppendLine("WHERE  IdModuloSistema = @IdModuloSistema")
        Return sbSql.ToString
    End Function


End Class
