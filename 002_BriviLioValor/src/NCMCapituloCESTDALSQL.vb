' Builds SQL Server command text for the NCMCapituloCEST table, which holds Cd_CEST and
' Cd_NCMCapitulo pairs, and returns it as strings for a caller to run with bound parameters. The
' select builders share one pattern. Each writes a fixed column list, then adds a WHERE criterion
' only for an argument that differs from its no-filter value, joining later criteria with And.
' Insert, update and delete address one row by the full key pair. The PAF methods store and check
' a per-row checksum in No_CheckSumPAF and a per-table row count in CheckSumTabela.
Imports System.Text


Friend Class NCMCapituloCESTDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String


        Dim sql As New StringBuilder


        Return sql.ToString


    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1) As String


        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMCapituloCEST.Cd_CEST,")
        sql.AppendLine("       NCMCapituloCEST.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMCapituloCEST.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMCapituloCEST")

        ' Starts as False, so the first criterion emitted opens with WHERE and each later one
        ' opens with And. Example: CdCEST "0101%" with CdNCMCapitulo 22 yields WHERE
        ' Upper(NCMCapituloCEST.Cd_CEST) Like @CdCEST And
        ' NCMCapituloCEST.Cd_NCMCapitulo=@CdNCMCapitulo.
        Dim criterioJaRealizado As Boolean

        ' Trim makes a whitespace-only code count as blank. A CdCEST of Nothing raises
        ' NullReferenceException here, so callers must pass a string.
        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Upper applies only to the column side; @CdCEST is used as given, so its case and any
            ' LIKE wildcards come from the caller. Without wildcards, LIKE acts as an equality
            ' test.
            sql.AppendLine("Upper(NCMCapituloCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapituloCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but both arguments are required. They are
    ''' ByRef yet only read, to decide which criteria to emit; their values never enter the SQL.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMCapituloCEST.Cd_CEST,")
        sql.AppendLine("       NCMCapituloCEST.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMCapituloCEST.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMCapituloCEST")

        Dim criterioJaRealizado As Boolean

        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NCMCapituloCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapituloCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same criteria as the select but leaves out the checksum column, so matching rows
    ''' come back without BINARY_CHECKSUM being computed.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMCapituloCEST.Cd_CEST,")
        sql.AppendLine("       NCMCapituloCEST.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMCapituloCEST.Ic_Sincronizado")
        sql.AppendLine("FROM   NCMCapituloCEST")

        Dim criterioJaRealizado As Boolean

        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NCMCapituloCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapituloCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM(*) value of each row that the same optional criteria match.
    ''' With no criteria it returns one value per table row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMCapituloCEST")

        Dim criterioJaRealizado As Boolean

        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NCMCapituloCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMCapituloCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If


        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO NCMCapituloCEST")
        sql.AppendLine("           (Cd_CEST")
        sql.AppendLine("           ,Cd_NCMCapitulo")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_CEST")
        sql.AppendLine("           ,@Cd_NCMCapitulo")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Changes only Ic_Sincronizado. The key pair selects the row, and a pair with no match updates
    ''' zero rows without error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update NCMCapituloCEST")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes by the full key pair. Both parameters must be bound, because a NULL in either one
    ''' matches no row.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   NCMCapituloCEST")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")

        Return sql.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    
        Dim sql As New StringBuilder

        sql.AppendLine("Update NCMCapituloCEST")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the table's current row count, not a hash, in the CheckSumTabela row named
    ''' 'NCMCapituloCEST'. If that row does not exist, the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMCapituloCEST)")
        sql.AppendLine("WHERE  Nm_Tabela = 'NCMCapituloCEST'")


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum. Zero means the
    ''' count matches the last update; for example, 120 stored and 118 present gives -2. If the
    ''' CheckSumTabela row is missing, the subquery is NULL, and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'NCMCapituloCEST') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   NCMCapituloCEST")


        Return sql.ToString


    End Function

    ''' <summary>
    ''' Recomputes the row checksum from the fixed literal and Ic_Sincronizado and subtracts it from
    ''' the stored No_ChecksumPAF, which is read as 0 when NULL. A result of zero means the stored
    ''' value matches. No row comes back when the key pair matches nothing.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT IsNULL(No_ChecksumPAF,0) - BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
        sql.AppendLine("FROM   NCMCapituloCEST")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")


        Return sql.ToString

    End Function

End Class
