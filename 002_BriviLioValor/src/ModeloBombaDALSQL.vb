' Builds SQL Server command text for the ModeloBomba table as strings, which callers execute and
' bind parameters for themselves. The reads share one key filter that is added only when the model
' code is nonzero. The listing, fetch and checksum-only reads join FabricanteBomba and compute a
' BINARY_CHECKSUM. Writes bind underscored names such as @Cd_ModeloBomba, while reads bind
' @CdModeloBomba. The PAF region stamps a per-row checksum into No_CheckSumPAF and a row count
' into CheckSumTabela, and its two validation queries recompute those values so that a nonzero
' difference shows changes made without restamping.
Imports BriviLio.Valor.Comum

Friend Class ModeloBombaDALSQL


#Region "Estrutura SQL"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' A nonzero CdModeloBomba adds a WHERE on the key, while the default 0 adds nothing, so all
    ''' models come back. The INNER JOIN leaves out any model whose Cd_FabricanteBomba has no
    ''' matching FabricanteBomba row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect( _
                Optional ByVal CdModeloBomba As Integer = 0) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloBomba.Cd_ModeloBomba,")
        sql.AppendLine("       ModeloBomba.Cd_FabricanteBomba,")
        sql.AppendLine("       ModeloBomba.Ds_ModeloBomba,")
        sql.AppendLine("       ModeloBomba.Ic_Sincronizado,")
        sql.AppendLine("       ModeloBomba.No_TipoBomba,")
        sql.AppendLine("       FabricanteBomba.Nm_FabricanteBomba,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloBomba")
        sql.AppendLine("       INNER JOIN FabricanteBomba On FabricanteBomba.Cd_FabricanteBomba = ModeloBomba.Cd_FabricanteBomba")

        Dim _cdModeloBomba As Boolean
        If CdModeloBomba <> 0 Then
            If Not _cdModeloBomba Then
                sql.AppendLine("WHERE    ")
                _cdModeloBomba = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Reads bind @CdModeloBomba, unlike the @Cd_ModeloBomba used by insert, update and
            ' delete, so the caller must name the parameter to match this text.
            sql.AppendLine("ModeloBomba.Cd_ModeloBomba=@CdModeloBomba")
        End If

        Return sql.ToString

    End Function

    Friend Shared Function _obterSQLSelect(ByRef CdModeloBomba As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloBomba.Cd_ModeloBomba,")
        sql.AppendLine("       ModeloBomba.Cd_FabricanteBomba,")
        sql.AppendLine("       ModeloBomba.Ds_ModeloBomba,")
        sql.AppendLine("       ModeloBomba.Ic_Sincronizado,")
        sql.AppendLine("       ModeloBomba.No_TipoBomba,")
        sql.AppendLine("       FabricanteBomba.Nm_FabricanteBomba,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloBomba")
        sql.AppendLine("       INNER JOIN FabricanteBomba On FabricanteBomba.Cd_FabricanteBomba = ModeloBomba.Cd_FabricanteBomba")

        Dim _cdModeloBomba As Boolean
        If CdModeloBomba <> 0 Then
            If Not _cdModeloBomba Then
                sql.AppendLine("WHERE    ")
                _cdModeloBomba = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloBomba.Cd_ModeloBomba=@CdModeloBomba")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Skips the join and the checksum, so this query finds a model even when its manufacturer row
    ''' is missing, though the joined reads would not return that model.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdModeloBomba As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloBomba.Cd_ModeloBomba,")
        sql.AppendLine("       ModeloBomba.Cd_FabricanteBomba,")
        sql.AppendLine("       ModeloBomba.Ds_ModeloBomba,")
        sql.AppendLine("       ModeloBomba.Ic_Sincronizado,")
        sql.AppendLine("       ModeloBomba.No_TipoBomba")
        sql.AppendLine("FROM   ModeloBomba")

        Dim _cdModeloBomba As Boolean
        If CdModeloBomba <> 0 Then
            If Not _cdModeloBomba Then
                sql.AppendLine("WHERE    ")
                _cdModeloBomba = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloBomba.Cd_ModeloBomba=@CdModeloBomba")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Keeps the same FROM and JOIN as the joined reads, so for an unchanged row this value equals
    ''' the No_CheckSum they returned. Altering one FROM without the other breaks that comparison,
    ''' and equal checksums can still come from different data.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdModeloBomba As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloBomba")
        sql.AppendLine("       INNER JOIN FabricanteBomba On FabricanteBomba.Cd_FabricanteBomba = ModeloBomba.Cd_FabricanteBomba")

        Dim _cdModeloBomba As Boolean
        If CdModeloBomba <> 0 Then
            If Not _cdModeloBomba Then
                sql.AppendLine("WHERE    ")
                _cdModeloBomba = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloBomba.Cd_ModeloBomba=@CdModeloBomba")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "Insert - MSSQL"

    ''' <summary>
    ''' The caller supplies Cd_ModeloBomba. No_CheckSumPAF is not written here, and among these
    ''' commands only the registro PAF update sets it.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New Text.StringBuilder


        sql.AppendLine("INSERT INTO ModeloBomba")
        sql.AppendLine("           (Cd_FabricanteBomba")
        sql.AppendLine("           ,Cd_ModeloBomba")
        sql.AppendLine("           ,Ds_ModeloBomba")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_TipoBomba)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_FabricanteBomba")
        sql.AppendLine("           ,@Cd_ModeloBomba")
        sql.AppendLine("           ,@Ds_ModeloBomba")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_TipoBomba)")

        Return sql.ToString

    End Function

#End Region

#Region "Update - MSSQL"

    ''' <summary>
    ''' Changes every listed column except the key. A key with no matching row affects zero rows and
    ''' raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update ModeloBomba")
        sql.AppendLine("SET    Cd_FabricanteBomba = @Cd_FabricanteBomba")
        sql.AppendLine("      ,Ds_ModeloBomba = @Ds_ModeloBomba")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_TipoBomba = @No_TipoBomba")
        sql.AppendLine("WHERE  Cd_ModeloBomba = @Cd_ModeloBomba")

        Return sql.ToString

    End Function

#End Region

#Region "Delete - MSSQL"

    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ModeloBomba")
        sql.AppendLine("WHERE  Cd_ModeloBomba = @Cd_ModeloBomba")

        Return sql.ToString

    End Function

#End Region

#Region "CheckSum PAF"

    ''' <summary>
    ''' Hashes a fixed literal plus the four data columns, but not the key, into No_CheckSumPAF.
    ''' _selectValidarCheckSumDeRegistroPAFSQL repeats this expression, so both column lists and the
    ''' literal must change together.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        xsql.AppendLine("Update ModeloBomba")
        xsql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_FabricanteBomba")
        xsql.AppendLine("      ,Ds_ModeloBomba")
        xsql.AppendLine("      ,Ic_Sincronizado")
        xsql.AppendLine("      ,No_TipoBomba)")
        xsql.AppendLine("WHERE  Cd_ModeloBomba = @Cd_ModeloBomba")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        xsql.AppendLine("UPDATE CheckSumTabela")
        ' The table value is just the row count. This only updates an existing 'ModeloBomba' row
        ' in CheckSumTabela and inserts none when that row is absent.
        xsql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ModeloBomba)")
        xsql.AppendLine("WHERE  Nm_Tabela = 'ModeloBomba'")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        ' Returns live count minus stored count: 6 rows against a stored 5 gives 1, 4 rows gives
        ' -1, and 0 means they match. A missing CheckSumTabela row makes the result NULL.
        xsql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        xsql.AppendLine("                             FROM   CheckSumTabela")
        xsql.AppendLine("                            WHERE  Nm_Tabela = 'ModeloBomba') As Qt_DiferencaCheckSum")
        xsql.AppendLine("FROM   ModeloBomba")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        ' Returns stored minus fresh checksum. The result is 0 if the hashed columns are unchanged
        ' since the last stamp, nonzero after an unstamped edit, and NULL if the row was never
        ' stamped; an unknown key returns no row.
        xsql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_FabricanteBomba")
        xsql.AppendLine("      ,Ds_ModeloBomba")
        xsql.AppendLine("      ,Ic_Sincronizado")
        xsql.AppendLine("      ,No_TipoBomba)")
        xsql.AppendLine("FROM   ModeloBomba")
        xsql.AppendLine("WHERE  Cd_ModeloBomba = @Cd_ModeloBomba")

        Return xsql.ToString
    End Function

#End Region

End Class
