''' <summary>
''' Builds the SQL text for reading and writing rows of LeiauteImportacaoEDI, a table keyed by the
''' pair IdAdministradoraCartao and NoLeiauteImportacaoEDI, with a description and a start-of-use
''' date. Every function returns only a statement string. Its values are supplied through parameters
''' named after the columns, which the caller binds. The keyed selects filter on each key part that
''' is non-zero, so giving only IdAdministradoraCartao returns all layouts for it. The update and
''' delete always require both parts.
''' </summary>
Friend Class LeiauteImportacaoEDIDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal IdAdministradoraCartao As Integer = 0, Optional ByVal NoLeiauteImportacaoEDI As Integer = 0, Optional ByVal DtInicioUtilizacao As Date = Nothing) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       LeiauteImportacaoEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       LeiauteImportacaoEDI.NoLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DsLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DtInicioUtilizacao,")
        ' No_CheckSum covers all four columns and matches what _obterNoCheckSumSQLSelect returns
        ' for the same row.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   LeiauteImportacaoEDI With (NoLock)")

        Dim Where As Boolean
        If IdAdministradoraCartao <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.NoLeiauteImportacaoEDI=@NoLeiauteImportacaoEDI")
        End If
        ' Date is a value type, so Nothing here is the default Date value. Passing that value, or
        ' omitting the argument, means no date filter.
        If DtInicioUtilizacao <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.DtInicioUtilizacao=@DtInicioUtilizacao")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Fetches by composite key, dropping each part that is 0. Both parts 0 returns the whole
    ''' table, and only IdAdministradoraCartao returns every layout number under it. The ByRef
    ''' parameters are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdAdministradoraCartao As Integer, ByRef NoLeiauteImportacaoEDI As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       LeiauteImportacaoEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       LeiauteImportacaoEDI.NoLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DsLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DtInicioUtilizacao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   LeiauteImportacaoEDI With (NoLock)")

        Dim Where As Boolean
        If IdAdministradoraCartao <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.NoLeiauteImportacaoEDI=@NoLeiauteImportacaoEDI")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect without the checksum column. The rows returned, if
    ''' any, show whether the key pair exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdAdministradoraCartao As Integer, ByRef NoLeiauteImportacaoEDI As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       LeiauteImportacaoEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       LeiauteImportacaoEDI.NoLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DsLeiauteImportacaoEDI,")
        SQL.AppendLine("       LeiauteImportacaoEDI.DtInicioUtilizacao")
        SQL.AppendLine("FROM   LeiauteImportacaoEDI With (NoLock)")

        Dim Where As Boolean
        If IdAdministradoraCartao <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.NoLeiauteImportacaoEDI=@NoLeiauteImportacaoEDI")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns just the checksum for the key pair, comparable to No_CheckSum from the other
    ''' selects.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdAdministradoraCartao As Integer, ByRef NoLeiauteImportacaoEDI As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   LeiauteImportacaoEDI With (NoLock)")

        Dim Where As Boolean
        If IdAdministradoraCartao <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If NoLeiauteImportacaoEDI <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LeiauteImportacaoEDI.NoLeiauteImportacaoEDI=@NoLeiauteImportacaoEDI")
        End If

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Both key parts come from parameters, so the caller supplies the full key; nothing is
    ''' generated here.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO LeiauteImportacaoEDI")
        SQL.AppendLine("           (IdAdministradoraCartao")
        SQL.AppendLine("           ,NoLeiauteImportacaoEDI")
        SQL.AppendLine("           ,DsLeiauteImportacaoEDI")
        SQL.AppendLine("           ,DtInicioUtilizacao)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@IdAdministradoraCartao")
        SQL.AppendLine("           ,@NoLeiauteImportacaoEDI")
        SQL.AppendLine("           ,@DsLeiauteImportacaoEDI")
        SQL.AppendLine("           ,@DtInicioUtilizacao)")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Changes only the description and start date. The key pair identifies the row and cannot be
    ''' changed by this statement, and both parts must be bound since neither condition is optional.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update LeiauteImportacaoEDI")
        SQL.AppendLine("SET    DsLeiauteImportacaoEDI = @DsLeiauteImportacaoEDI")
        SQL.AppendLine("      ,DtInicioUtilizacao = @DtInicioUtilizacao")
        SQL.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        SQL.AppendLine("       And NoLeiauteImportacaoEDI = @NoLeiauteImportacaoEDI")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Requires both key parts, so one call removes a single layout number rather than all layouts
    ''' of an administrator.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   LeiauteImportacaoEDI")
        SQL.AppendLine("WHERE  IdAdministradoraCartao = @IdAdministradoraCartao")
        SQL.AppendLine("       And NoLeiauteImportacaoEDI = @NoLeiauteImportacaoEDI")

        Return SQL.ToString
    End Function

End Class
