' Builds SQL Server command text for the NCMItemCEST table, whose rows carry a five-part key of
' Cd_CEST, Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao and Cd_NCMSubPosicao plus Ic_Sincronizado.
' The select builders emit the column list and then up to five optional criteria, always in that
' fixed key order, with the first opening WHERE and the rest joined by And. Insert, update, delete
' and the per-row PAF statements all require the whole five-part key. The table-level PAF pair
' records the row count in CheckSumTabela under 'NCMItemCEST' and later reports how far the live
' count has drifted from it.
Imports System.Text


Friend Class NCMItemCESTDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String


        Dim sql As New StringBuilder


        Return sql.ToString


    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCEST As String = "", Optional ByVal CdNCMCapitulo As Integer = -1,Optional ByVal CdNCMItem As Integer = -1,Optional ByVal CdNCMPosicao As Integer = -1,Optional ByVal CdNCMSubPosicao As Integer = -1) As String


        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMItemCEST.Cd_CEST,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMItem,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMPosicao,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMSubPosicao,")
        sql.AppendLine("       NCMItemCEST.Ic_Sincronizado,")
        ' Computed over every column of the row. Any column added to the table therefore changes
        ' every value returned here.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMItemCEST")

        ' Shared by all five blocks below. It is set by whichever block fires first, so the WHERE
        ' keyword is written once no matter which keys are present.
        Dim criterioJaRealizado As Boolean

        ' A whitespace-only CdCEST is treated as absent. A CdCEST of Nothing fails on Trim, so
        ' pass a string even when the code is not filtered.
        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Only the column is upper-cased. The caller's @CdCEST value sets the case and any %
            ' or _ wildcards, and with none LIKE behaves as equality.
            sql.AppendLine("Upper(NCMItemCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        ' Cd_NCMItem is checked before position and subposition. Criterion order affects only the
        ' text, not the rows matched.
        If CdNCMItem <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMItem=@CdNCMItem")
        End If

        If CdNCMPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        ' This is the last of the five checks. When it is the only key given, it still opens with
        ' WHERE because the flag is still False.
        If CdNCMSubPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all five arguments must be supplied;
    ''' passing -1 or a blank still drops that criterion. The ByRef parameters are only read and are
    ''' never written back.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer,ByRef CdNCMItem As Integer,ByRef CdNCMPosicao As Integer,ByRef CdNCMSubPosicao As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMItemCEST.Cd_CEST,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMItem,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMPosicao,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMSubPosicao,")
        sql.AppendLine("       NCMItemCEST.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMItemCEST")

        Dim criterioJaRealizado As Boolean

        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NCMItemCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        If CdNCMItem <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMItem=@CdNCMItem")
        End If

        If CdNCMPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        If CdNCMSubPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Applies the same five optional criteria as the select, but the column list stops at
    ''' Ic_Sincronizado and has no checksum. The result is the matching rows without a
    ''' BINARY_CHECKSUM computation.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer,ByRef CdNCMItem As Integer,ByRef CdNCMPosicao As Integer,ByRef CdNCMSubPosicao As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       NCMItemCEST.Cd_CEST,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMCapitulo,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMItem,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMPosicao,")
        sql.AppendLine("       NCMItemCEST.Cd_NCMSubPosicao,")
        sql.AppendLine("       NCMItemCEST.Ic_Sincronizado")
        sql.AppendLine("FROM   NCMItemCEST")

        Dim criterioJaRealizado As Boolean

        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NCMItemCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        If CdNCMItem <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMItem=@CdNCMItem")
        End If

        If CdNCMPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        If CdNCMSubPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Selects only BINARY_CHECKSUM(*) as No_CheckSum for the rows that the optional criteria
    ''' match. With every argument at its no-filter value, it returns one checksum for each row in
    ''' the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer,ByRef CdNCMItem As Integer,ByRef CdNCMPosicao As Integer,ByRef CdNCMSubPosicao As Integer) As String

        Dim sql As New StringBuilder


        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NCMItemCEST")

        Dim criterioJaRealizado As Boolean

        If CdCEST.Trim <> "" Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NCMItemCEST.Cd_CEST) Like @CdCEST")
        End If

        If CdNCMCapitulo <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        If CdNCMItem <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMItem=@CdNCMItem")
        End If

        If CdNCMPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        If CdNCMSubPosicao <> -1 Then
            If Not criterioJaRealizado Then
                sql.AppendLine("WHERE    ")
                criterioJaRealizado = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NCMItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If


        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO NCMItemCEST")
        sql.AppendLine("           (Cd_CEST")
        sql.AppendLine("           ,Cd_NCMCapitulo")
        sql.AppendLine("           ,Cd_NCMItem")
        sql.AppendLine("           ,Cd_NCMPosicao")
        sql.AppendLine("           ,Cd_NCMSubPosicao")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_CEST")
        sql.AppendLine("           ,@Cd_NCMCapitulo")
        sql.AppendLine("           ,@Cd_NCMItem")
        sql.AppendLine("           ,@Cd_NCMPosicao")
        sql.AppendLine("           ,@Cd_NCMSubPosicao")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado is changed. All five key parts must match, so leaving one parameter
    ''' unbound or NULL makes the update touch zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update NCMItemCEST")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        sql.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        sql.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        sql.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Removes the row identified by all five key parts. A partial key cannot be used here, because
    ''' every equality test must hold.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   NCMItemCEST")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        sql.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        sql.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        sql.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores a per-row checksum built from the fixed literal and the row's Ic_Sincronizado into
    ''' No_CheckSumPAF. The validation statement below recomputes the same expression, so both must
    ''' change together.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
    
        Dim sql As New StringBuilder

        sql.AppendLine("Update NCMItemCEST")
        ' Only Ic_Sincronizado and the constant feed the checksum. Key columns are not included,
        ' so two rows with the same Ic_Sincronizado get the same stored value.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado)")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        sql.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        sql.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        sql.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Writes the current NCMItemCEST row count into the CheckSumTabela row named 'NCMItemCEST'.
    ''' Without that row, the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMItemCEST)")
        sql.AppendLine("WHERE  Nm_Tabela = 'NCMItemCEST'")


        Return sql.ToString

    End Function

    ''' <summary>
    ''' Subtracts the stored count from the live count and names the result Qt_DiferencaCheckSum.
    ''' Example: 500 stored, then two inserts and one delete gives 501 - 500 = 1. A missing
    ''' CheckSumTabela row makes the result NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
    
        Dim sql As New StringBuilder


        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'NCMItemCEST') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   NCMItemCEST")


        Return sql.ToString


    End Function

    ''' <summary>
    ''' Checks one keyed row and returns its stored checksum minus the recomputed one. No row comes
    ''' back when the five-part key matches nothing.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
    
        Dim sql As New StringBuilder


        ' ABS is applied on both sides, so a stored value of -N and a recomputed N still give
        ' zero. A NULL No_ChecksumPAF counts as 0, so a row never stamped returns minus the
        ' absolute recomputed checksum.
        sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Ic_Sincronizado))")
        sql.AppendLine("FROM   NCMItemCEST")
        sql.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
        sql.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
        sql.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
        sql.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        sql.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")


        Return sql.ToString

    End Function

End Class
