' Builds SQL text for the BandeiraCartaoEDI table, keyed by Cd_BandeiraCartaoEDI alone with no
' user column. Filters use -1 instead of 0 as the "no filter" value, so code 0 can itself be
' searched for. The selects bind @CdBandeiraCartaoEDI, while insert, update and delete bind
' @Cd_BandeiraCartaoEDI.
Imports System.Text
Imports System.Data.SqlClient

Friend Class BandeiraCartaoEDIDALSQL
#Region" Consulta "

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim lcStrBuilder As New StringBuilder


        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Listing query: the default -1 skips the code filter and a blank name skips the name filter,
    ''' so a call with no arguments returns the whole table. The name is matched with Like against
    ''' the upper-cased column, so the pattern should be upper case and carry its own wildcards.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBandeiraCartaoEDI As Int32 = -1, _
                                               Optional ByVal NmBandeiraCartaoEDI As String = "") As String

        Dim lcStrBuilder As New StringBuilder
        ' Set after the first condition is written, so a second condition gets And instead of
        ' another WHERE.
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Cd_BandeiraCartaoEDI,")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Nm_BandeiraCartaoEDI,")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Ic_Sincronizado,")
        ' Checksum over all three columns; _obterNoCheckSumSQLSelect computes it over the same
        ' table, so a fresh value can be compared with one read here.
        lcStrBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcStrBuilder.AppendLine("FROM   BandeiraCartaoEDI")

        If CdBandeiraCartaoEDI <> -1 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartaoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If


        If NmBandeiraCartaoEDI.Trim <> "" Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("Upper(BandeiraCartaoEDI.Nm_BandeiraCartaoEDI) Like @NmBandeiraCartaoEDI")
        End If

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Same columns as _consultarSQLSelect, filtered only by code; the argument is only read, so
    ''' ByRef changes nothing for the caller.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBandeiraCartaoEDI As Int32) As String
        Dim lcStrBuilder As New StringBuilder
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Cd_BandeiraCartaoEDI,")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Nm_BandeiraCartaoEDI,")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Ic_Sincronizado,")
        lcStrBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcStrBuilder.AppendLine("FROM   BandeiraCartaoEDI")

        If CdBandeiraCartaoEDI <> -1 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartaoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Existence probe without the checksum column; passing -1 returns every row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBandeiraCartaoEDI As Int32) As String
        Dim lcStrBuilder As New StringBuilder
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Cd_BandeiraCartaoEDI,")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Nm_BandeiraCartaoEDI,")
        lcStrBuilder.AppendLine("       BandeiraCartaoEDI.Ic_Sincronizado")
        lcStrBuilder.AppendLine("FROM   BandeiraCartaoEDI")

        If CdBandeiraCartaoEDI <> -1 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartaoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the code, or one row per table row when the code is -1.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBandeiraCartaoEDI As Int32) As String
        Dim lcStrBuilder As New StringBuilder
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcStrBuilder.AppendLine("FROM   BandeiraCartaoEDI")

        If CdBandeiraCartaoEDI <> -1 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartaoEDI.Cd_BandeiraCartaoEDI=@CdBandeiraCartaoEDI")
        End If

        Return lcStrBuilder.ToString
    End Function

#End Region

#Region" Manipulação "

    ''' <summary>
    ''' The statement generates no key, so Cd_BandeiraCartaoEDI must be bound by the caller.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("INSERT INTO BandeiraCartaoEDI")
        lcStrBuilder.AppendLine("           (Cd_BandeiraCartaoEDI")
        lcStrBuilder.AppendLine("           ,Ic_Sincronizado")
        lcStrBuilder.AppendLine("           ,Nm_BandeiraCartaoEDI)")
        lcStrBuilder.AppendLine("VALUES")
        lcStrBuilder.AppendLine("           (@Cd_BandeiraCartaoEDI")
        lcStrBuilder.AppendLine("           ,@Ic_Sincronizado")
        lcStrBuilder.AppendLine("           ,@Nm_BandeiraCartaoEDI)")

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Only the name and the sync flag change; the code is the sole key, so it cannot be altered
    ''' through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("Update BandeiraCartaoEDI")
        lcStrBuilder.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        lcStrBuilder.AppendLine("      ,Nm_BandeiraCartaoEDI = @Nm_BandeiraCartaoEDI")
        lcStrBuilder.AppendLine("WHERE  Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Deletes by code alone, so at most the rows with that one code are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("DELETE ")
        lcStrBuilder.AppendLine("FROM   BandeiraCartaoEDI")
        lcStrBuilder.AppendLine("WHERE  Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")

        Return lcStrBuilder.ToString
    End Function

#End Region

End Class
