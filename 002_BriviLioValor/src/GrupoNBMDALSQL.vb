Friend Class GrupoNBMDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdGrupoNBM As Integer = 0) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoNBM.Cd_GrupoNBM,")
        SQL.AppendLine("       GrupoNBM.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoNBM.Nm_GrupoNBM,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoNBM")

        ' With a single filter the flag is still False when it is tested, so WHERE is always
        ' written and the And branch never runs.
        Dim Existewhere As Boolean

        If CdGrupoNBM <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoNBM.Cd_GrupoNBM=@CdGrupoNBM")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Gives the same text as _consultarSQLSelect for the same key. The ByRef key is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdGrupoNBM As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoNBM.Cd_GrupoNBM,")
        SQL.AppendLine("       GrupoNBM.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoNBM.Nm_GrupoNBM,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoNBM")

        Dim Existewhere As Boolean

        If CdGrupoNBM <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoNBM.Cd_GrupoNBM=@CdGrupoNBM")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Leaves out the checksum and returns only the stored columns for the key, or for every row
    ''' when the key is 0.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdGrupoNBM As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoNBM.Cd_GrupoNBM,")
        SQL.AppendLine("       GrupoNBM.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoNBM.Nm_GrupoNBM")
        SQL.AppendLine("FROM   GrupoNBM")

        Dim Existewhere As Boolean

        If CdGrupoNBM <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoNBM.Cd_GrupoNBM=@CdGrupoNBM")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Uses the same filter and checksum expression as the full selects, so the result equals the
    ''' No_CheckSum read earlier unless some column of the row has changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrupoNBM As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoNBM")

        Dim Existewhere As Boolean

        If CdGrupoNBM <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoNBM.Cd_GrupoNBM=@CdGrupoNBM")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' The caller binds the key value as well as the other columns; this statement does not
    ''' generate a key.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO GrupoNBM")
        SQL.AppendLine("           (Cd_GrupoNBM")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_GrupoNBM)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_GrupoNBM")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_GrupoNBM)")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' The key appears only in the WHERE, so it is never changed, and a key that matches no row
    ''' updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoNBM")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoNBM = @Nm_GrupoNBM")
        SQL.AppendLine("WHERE  Cd_GrupoNBM = @Cd_GrupoNBM")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Deleting rows leaves CheckSumTabela unchanged, so the table-level update must run again
    ''' before validation can return 0.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   GrupoNBM")
        SQL.AppendLine("WHERE  Cd_GrupoNBM = @Cd_GrupoNBM")

        Return SQL.ToString()
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoNBM")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoNBM")
        SQL.AppendLine("WHERE  Cd_GrupoNBM = @Cd_GrupoNBM")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Writes the current row count of GrupoNBM into the CheckSumTabela row named 'GrupoNBM'. If
    ''' that row is absent, nothing changes.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GrupoNBM)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'GrupoNBM'")

        Return SQL.ToString()

    End Function
    ''' <summary>
    ''' Returns the live count minus the stored count. For example, 30 rows with 30 stored gives 0,
    ''' and one insert without a later update gives 1. With no matching CheckSumTabela row, the
    ''' result is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'GrupoNBM') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   GrupoNBM")

        Return SQL.ToString()

    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoNBM")
        SQL.AppendLine("WHERE  Cd_GrupoNBM = @Cd_GrupoNBM")

        Return SQL.ToString

    End Function
End Class
