' Builds the SQL text for the TipoParametroEmpresaUsuaria table: a filtered list query, a lookup
' by code, an existence query, a checksum-only query, and insert, update and delete statements.
' Every function only returns text with named placeholders, so the caller must bind parameters
' whose names match exactly. The select filters use @CdTipoParametroEmpresaUsuaria, while the
' write statements use @Cd_TipoParametroEmpresaUsuaria with an underscore. BINARY_CHECKSUM(*) is
' taken over the same table in the list, lookup and checksum queries, so an unchanged row gives
' the same No_CheckSum in each of them.
Imports System.Text

Friend Class TipoParametroEmpresaUsuariaDALSQL
#Region "Identificadores"
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New StringBuilder

        Return strSQL.ToString
    End Function


#End Region

#Region "Select"
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoParametroEmpresaUsuaria As Int32 = 0, Optional ByVal NmTipoParametroEmpresaUsuaria As String = "") As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TipoParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria,")
        strSQL.AppendLine("       TipoParametroEmpresaUsuaria.Nm_TipoParametroEmpresaUsuaria,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TipoParametroEmpresaUsuaria")

        Dim booFoiWhere As Boolean

        If CdTipoParametroEmpresaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria=@CdTipoParametroEmpresaUsuaria")
        End If

        ' The column is upper-cased but the parameter is not, and no wildcards are added here, so
        ' the caller must pass an upper-case pattern that already has any % it needs. Passing
        ' Nothing instead of "" makes Trim throw before any SQL is built.
        If NmTipoParametroEmpresaUsuaria.Trim <> "" Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Upper(TipoParametroEmpresaUsuaria.Nm_TipoParametroEmpresaUsuaria) Like @NmTipoParametroEmpresaUsuaria")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns as the list query but filters only on the code. A code of 0 emits
    ''' no WHERE, so only a nonzero code narrows the result to one row. The ByRef argument is read
    ''' and never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdTipoParametroEmpresaUsuaria As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TipoParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria,")
        strSQL.AppendLine("       TipoParametroEmpresaUsuaria.Nm_TipoParametroEmpresaUsuaria,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TipoParametroEmpresaUsuaria")

        Dim booFoiWhere As Boolean
        If CdTipoParametroEmpresaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria=@CdTipoParametroEmpresaUsuaria")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Has no checksum column, so the result only shows whether a row with that code is present.
    ''' The rule for a zero code is the same as in the lookup.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdTipoParametroEmpresaUsuaria As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       TipoParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria,")
        strSQL.AppendLine("       TipoParametroEmpresaUsuaria.Nm_TipoParametroEmpresaUsuaria")
        strSQL.AppendLine("FROM   TipoParametroEmpresaUsuaria")

        Dim booFoiWhere As Boolean
        If CdTipoParametroEmpresaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria=@CdTipoParametroEmpresaUsuaria")
        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the row's current BINARY_CHECKSUM(*). The caller can compare it with the
    ''' No_CheckSum read earlier to see whether any column changed in the meantime.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoParametroEmpresaUsuaria As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   TipoParametroEmpresaUsuaria")

        Dim booFoiWhere As Boolean
        If CdTipoParametroEmpresaUsuaria <> 0 Then
            If Not booFoiWhere Then
                strSQL.AppendLine("WHERE    ")
                booFoiWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("TipoParametroEmpresaUsuaria.Cd_TipoParametroEmpresaUsuaria=@CdTipoParametroEmpresaUsuaria")
        End If

        Return strSQL.ToString

    End Function

#End Region

#Region "Insert"
    ''' <summary>
    ''' The code is supplied by the caller rather than generated by this statement, so a duplicate
    ''' code reaches the database as-is.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("INSERT INTO TipoParametroEmpresaUsuaria")
        strSQL.AppendLine("           (Cd_TipoParametroEmpresaUsuaria")
        strSQL.AppendLine("           ,Nm_TipoParametroEmpresaUsuaria)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_TipoParametroEmpresaUsuaria")
        strSQL.AppendLine("           ,@Nm_TipoParametroEmpresaUsuaria)")

        Return strSQL.ToString

    End Function

#End Region

#Region "Update"
    ''' <summary>
    ''' Only the name can change, and the code is used purely as the key. If no row has that code,
    ''' the statement affects zero rows and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update TipoParametroEmpresaUsuaria")
        strSQL.AppendLine("SET    Nm_TipoParametroEmpresaUsuaria = @Nm_TipoParametroEmpresaUsuaria")
        strSQL.AppendLine("WHERE  Cd_TipoParametroEmpresaUsuaria = @Cd_TipoParametroEmpresaUsuaria")

        Return strSQL.ToString

    End Function
#End Region

#Region "Delete"

    Friend Shared Function _consultarSQLDelete() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   TipoParametroEmpresaUsuaria")
        strSQL.AppendLine("WHERE  Cd_TipoParametroEmpresaUsuaria = @Cd_TipoParametroEmpresaUsuaria")

        Return strSQL.ToString

    End Function

#End Region

End Class
