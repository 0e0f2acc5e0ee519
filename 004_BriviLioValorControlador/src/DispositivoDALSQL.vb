' Builds the T-SQL command texts for the Dispositivo table as strings, for a caller to run with a
' parameter bound for each @name the text contains. All reads use the NoLock hint, so they take no
' shared locks and can see uncommitted changes. The full reads return NmDispositivo joined to
' DsSerie under the column's own name. Filters, the existence read, the insert and the update all
' use the stored NmDispositivo.
Imports System.Text

Friend Class DispositivoDALSQL
    ''' <summary>
    ''' IsNull maps the NULL Max of an empty table to 0, so the first row gets 1, and a highest key
    ''' of 7 yields 8.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Select  IsNull(Max(IdDispositivo),0) + 1")
        sql.AppendLine("FROM    Dispositivo")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Arguments left at their defaults add nothing, set ones are joined by And with WHERE only
    ''' before the first, and no arguments means all rows. Each string argument is trimmed, so none
    ''' may be Nothing, and a blank one counts as absent.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal IdDispositivo As Int32 = 0,
                                           Optional ByVal NmDispositivo As String = "",
                                           Optional ByVal NmUsuario As String = "",
                                           Optional ByVal DsSerie As String = "") As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Dispositivo.IdDispositivo,")
        sql.AppendLine("       Dispositivo.DsSenha,")
        sql.AppendLine("       Dispositivo.DsSerie,")
        sql.AppendLine("       Dispositivo.IcEServidorBD,")
        ' A row with NmDispositivo A and DsSerie B reads back as A=B. Under the default SQL Server
        ' setting, a NULL in either column makes the whole value NULL. The alias replaces the
        ' plain column, so this result never shows the stored name alone.
        sql.AppendLine("       Dispositivo.NmDispositivo + '=' + DsSerie As NmDispositivo,")
        sql.AppendLine("       Dispositivo.NmUsuario,")
        ' The checksum covers every stored column of the row, DsSenha included, and not the joined
        ' expression above.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   Dispositivo With (NoLock)")
        Dim sqlWhere As Boolean
        If IdDispositivo <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Dispositivo.IdDispositivo=@IdDispositivo")
        End If
        If NmDispositivo.Trim <> "" Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Like compares the upper-cased stored name, not the joined alias, and no wildcards
            ' are added. The bound pattern must include any % it needs, and a match is only
            ' assured when it is in upper case.
            sql.AppendLine("Upper(Dispositivo.NmDispositivo) Like @NmDispositivo")
        End If
        If NmUsuario.Trim <> "" Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(Dispositivo.NmUsuario) Like @NmUsuario")
        End If
        If DsSerie.Trim <> "" Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(Dispositivo.DsSerie) Like @DsSerie")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same columns and checksum as the filtered read, keyed by IdDispositivo alone. A key of 0
    ''' adds no WHERE and returns every row, and the ByRef argument is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdDispositivo As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Dispositivo.IdDispositivo,")
        sql.AppendLine("       Dispositivo.DsSenha,")
        sql.AppendLine("       Dispositivo.DsSerie,")
        sql.AppendLine("       Dispositivo.IcEServidorBD,")
        sql.AppendLine("       Dispositivo.NmDispositivo + '=' + DsSerie As NmDispositivo,")
        sql.AppendLine("       Dispositivo.NmUsuario,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   Dispositivo With (NoLock)")
        Dim sqlWhere As Boolean
        If IdDispositivo <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Dispositivo.IdDispositivo=@IdDispositivo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same key filter, but NmDispositivo comes back as stored and there is no checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdDispositivo As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Dispositivo.IdDispositivo,")
        sql.AppendLine("       Dispositivo.DsSenha,")
        sql.AppendLine("       Dispositivo.DsSerie,")
        sql.AppendLine("       Dispositivo.IcEServidorBD,")
        sql.AppendLine("       Dispositivo.NmDispositivo,")
        sql.AppendLine("       Dispositivo.NmUsuario")

        sql.AppendLine("FROM   Dispositivo With (NoLock)")
        Dim sqlWhere As Boolean
        If IdDispositivo <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Dispositivo.IdDispositivo=@IdDispositivo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the checksum alone, computed like the full reads so the values can be compared. It
    ''' returns no row when the key is not found.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdDispositivo As Int32) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        sql.AppendLine("FROM   Dispositivo With (NoLock)")
        Dim sqlWhere As Boolean
        If IdDispositivo <> 0 Then
            If Not sqlWhere Then
                sql.AppendLine("WHERE    ")
                sqlWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Dispositivo.IdDispositivo=@IdDispositivo")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' The caller supplies the key, such as one from the next-identifier query, and all six
    ''' parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO Dispositivo")
        sql.AppendLine("           (IdDispositivo")
        sql.AppendLine("           ,DsSenha")
        sql.AppendLine("           ,DsSerie")
        sql.AppendLine("           ,IcEServidorBD")
        sql.AppendLine("           ,NmDispositivo")
        sql.AppendLine("           ,NmUsuario)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@IdDispositivo")
        sql.AppendLine("           ,@DsSenha")
        sql.AppendLine("           ,@DsSerie")
        sql.AppendLine("           ,@IcEServidorBD")
        sql.AppendLine("           ,@NmDispositivo")
        sql.AppendLine("           ,@NmUsuario)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' IdDispositivo is left unchanged, all six parameters must be bound, and an unmatched key
    ''' changes no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update Dispositivo")
        sql.AppendLine("SET    DsSenha = @DsSenha")
        sql.AppendLine("      ,DsSerie = @DsSerie")
        sql.AppendLine("      ,IcEServidorBD = @IcEServidorBD")
        sql.AppendLine("      ,NmDispositivo = @NmDispositivo")
        sql.AppendLine("      ,NmUsuario = @NmUsuario")
        sql.AppendLine("WHERE  IdDispositivo = @IdDispositivo")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes at most the one row with that key.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Dispositivo")

        sql.AppendLine("WHERE  IdDispositivo = @IdDispositivo")
        Return sql.ToString
    End Function

End Class
