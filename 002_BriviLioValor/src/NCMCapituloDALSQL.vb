' Builds SQL Server command text for the NCMCapitulo table, whose rows are keyed by Cd_NCMCapitulo
' alone and carry Ic_Sincronizado. The select builders add at most one criterion, on the chapter
' code, and skip it when the code is -1. Insert, update and delete address a single chapter code.
' The PAF methods store and verify a per-row checksum in No_CheckSumPAF and keep the table's row
' count in CheckSumTabela under the name 'NCMCapitulo'.
Imports System.Text


Friend Class NCMCapituloDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String


        Dim sql As New StringBuilder


        Return sql.ToString


    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdNCMCapitulo As Integer = -1) As String


        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMCapitulo.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMCapitulo.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMCapitulo")

        ' Only one filter exists here, so this flag never reaches its And branch. It keeps the
        ' text in the same shape as the multi-key builders.
        Dim criterioJaRealizado As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapitulo.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect with a required argument. ByRef is used only
    ''' for reading, and the value decides whether the WHERE line is emitted.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdNCMCapitulo As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMCapitulo.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMCapitulo.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMCapitulo")

        Dim criterioJaRealizado As Boolean


        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapitulo.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the same rows as the select but without the checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdNCMCapitulo As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMCapitulo.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMCapitulo.Ic_Sincronizado")
        sql.AppendLine("FROM   NCMCapitulo")

        Dim criterioJaRealizado As Boolean


        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapitulo.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns just the BINARY_CHECKSUM(*) of the selected rows. With -1 it returns one value for
    ''' every chapter.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNCMCapitulo As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMCapitulo")

        Dim criterioJaRealizado As Boolean


        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapitulo.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO NCMCapitulo")
        sql.AppendLine("           (Cd_NCMCapitulo")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_NCMCapitulo")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Rewrites only Ic_Sincronizado for one chapter code. An unknown code updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update NCMCapitulo")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   NCMCapitulo")
        sql.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")

        Return sql.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    
        Dim sql As New StringBuilder

        sql.AppendLine("Update NCMCapitulo")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Puts the current row count of NCMCapitulo into CheckSumTabela.No_CheckSum for the
    ''' 'NCMCapitulo' row. Nothing changes if that row is absent.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMCapitulo)")
        sql.AppendLine("WHERE  Nm_Tabela = 'NCMCapitulo'")


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the live count minus the stored count. For example, 40 stored and 41 present gives
    ''' 1, and zero means no net change in the number of rows since the last update.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'NCMCapitulo') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   NCMCapitulo")

        Return sql.ToString


    End Function

    ''' <summary>
    ''' ABS is applied only to the stored value, so the result is zero when the absolute value of
    ''' No_ChecksumPAF (NULL read as 0) equals the recomputed checksum of the literal and
    ''' Ic_Sincronizado.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
        sql.AppendLine("FROM   NCMCapitulo")
        sql.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")

        Return sql.ToString

    End Function


End Class
