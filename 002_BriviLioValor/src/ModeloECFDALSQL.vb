' Builds SQL Server command text for the single-table ModeloECF as strings that callers execute
' with their own parameters. Reads filter on the model code only when it is nonzero, and writes
' bind @Cd_ModeloECF. The PAF queries keep, and later verify, a per-row checksum of Ds_ModeloECF
' and Ic_Sincronizado plus a row count held in CheckSumTabela.
Imports BriviLio.Valor.Comum

Friend Class ModeloECFDALSQL


#Region "Estrutura SQL"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' There is no join here, so BINARY_CHECKSUM(*) covers the columns of the ModeloECF row alone.
    ''' That includes No_CheckSumPAF, so restamping a row also changes this No_CheckSum. Passing 0
    ''' returns every model.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect( _
                Optional ByVal CdModeloECF As Integer = 0) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloECF.Cd_ModeloECF,")
        sql.AppendLine("       ModeloECF.Ds_ModeloECF,")
        sql.AppendLine("       ModeloECF.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloECF")

        Dim _cdModeloECF As Boolean
        If CdModeloECF <> 0 Then
            If Not _cdModeloECF Then
                sql.AppendLine("WHERE    ")
                _cdModeloECF = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Bound as @CdModeloECF, whereas the write and PAF commands use @Cd_ModeloECF, so one
            ' parameter name cannot serve both.
            sql.AppendLine("ModeloECF.Cd_ModeloECF=@CdModeloECF")
        End If

        Return sql.ToString

    End Function

    Friend Shared Function _obterSQLSelect(ByRef CdModeloECF As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloECF.Cd_ModeloECF,")
        sql.AppendLine("       ModeloECF.Ds_ModeloECF,")
        sql.AppendLine("       ModeloECF.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloECF")

        Dim _cdModeloECF As Boolean
        If CdModeloECF <> 0 Then
            If Not _cdModeloECF Then
                sql.AppendLine("WHERE    ")
                _cdModeloECF = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloECF.Cd_ModeloECF=@CdModeloECF")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the three plain columns without No_CheckSum. With code 0 there is no filter, so any
    ''' row in the table satisfies the query.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdModeloECF As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ModeloECF.Cd_ModeloECF,")
        sql.AppendLine("       ModeloECF.Ds_ModeloECF,")
        sql.AppendLine("       ModeloECF.Ic_Sincronizado")
        sql.AppendLine("FROM   ModeloECF")

        Dim _cdModeloECF As Boolean
        If CdModeloECF <> 0 Then
            If Not _cdModeloECF Then
                sql.AppendLine("WHERE    ")
                _cdModeloECF = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloECF.Cd_ModeloECF=@CdModeloECF")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The FROM matches the reads above, so for an unchanged row this equals the No_CheckSum they
    ''' returned. A differing value means the row changed in between, though distinct rows can also
    ''' share a checksum.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdModeloECF As Integer) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ModeloECF")

        Dim _cdModeloECF As Boolean
        If CdModeloECF <> 0 Then
            If Not _cdModeloECF Then
                sql.AppendLine("WHERE    ")
                _cdModeloECF = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ModeloECF.Cd_ModeloECF=@CdModeloECF")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "Insert - MSSQL"

    ''' <summary>
    ''' The key is bound by the caller along with the description and sync flag. No_CheckSumPAF is
    ''' not written here; it is set by the registro PAF update for this code.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New Text.StringBuilder


        sql.AppendLine("INSERT INTO ModeloECF")
        sql.AppendLine("           (Cd_ModeloECF")
        sql.AppendLine("           ,Ds_ModeloECF")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_ModeloECF")
        sql.AppendLine("           ,@Ds_ModeloECF")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function

#End Region

#Region "Update - MSSQL"

    ''' <summary>
    ''' Only the description and sync flag change. The key is the match condition, and a key with no
    ''' matching row updates zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update ModeloECF")
        sql.AppendLine("SET    Ds_ModeloECF = @Ds_ModeloECF")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_ModeloECF = @Cd_ModeloECF")

        Return sql.ToString

    End Function

#End Region

#Region "Delete - MSSQL"

    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ModeloECF")
        sql.AppendLine("WHERE  Cd_ModeloECF = @Cd_ModeloECF")

        Return sql.ToString

    End Function

#End Region

#Region "CheckSum PAF"

    ''' <summary>
    ''' Only Ds_ModeloECF and Ic_Sincronizado, after a fixed literal, feed the stored checksum; the
    ''' key does not. The validation query must use the identical argument list.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        xsql.AppendLine("Update ModeloECF")
        xsql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_ModeloECF")
        xsql.AppendLine("      ,Ic_Sincronizado)")
        xsql.AppendLine("WHERE  Cd_ModeloECF = @Cd_ModeloECF")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        xsql.AppendLine("UPDATE CheckSumTabela")
        ' Overwrites the stored count with the current one, for example 8 after an insert into a
        ' 7-row table. If no 'ModeloECF' row exists in CheckSumTabela, nothing is updated.
        xsql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ModeloECF)")
        xsql.AppendLine("WHERE  Nm_Tabela = 'ModeloECF'")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        ' A result of 0 means the count matches the last stamp, and -2 means two rows were removed
        ' since then. NULL means CheckSumTabela has no entry for the table.
        xsql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        xsql.AppendLine("                             FROM   CheckSumTabela")
        xsql.AppendLine("                            WHERE  Nm_Tabela = 'ModeloECF') As Qt_DiferencaCheckSum")
        xsql.AppendLine("FROM   ModeloECF")

        Return xsql.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim xsql As New Text.StringBuilder

        ' Yields 0 for a row whose two hashed columns match the stamp and nonzero for a row edited
        ' without restamping. It yields NULL when No_ChecksumPAF was never set.
        xsql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_ModeloECF")
        xsql.AppendLine("      ,Ic_Sincronizado)")
        xsql.AppendLine("FROM   ModeloECF")
        xsql.AppendLine("WHERE  Cd_ModeloECF = @Cd_ModeloECF")

        Return xsql.ToString
    End Function

#End Region

End Class
