Friend Class GrupoContaAReceberDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the stored columns plus BINARY_CHECKSUM(*), which is computed over every column of
    ''' the row, so a change to any stored value normally changes No_CheckSum. With
    ''' CdGrupoContaAReceber = 7 the text ends with WHERE and the key condition. With 0 there is no
    ''' WHERE and every row is listed.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdGrupoContaAReceber As Integer = 0) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoContaAReceber.Cd_GrupoContaAReceber,")
        SQL.AppendLine("       GrupoContaAReceber.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoContaAReceber.Nm_GrupoContaAReceber,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoContaAReceber")

        ' Existewhere starts False and this builder has only one filter, so the first branch
        ' always runs and the "And" branch is never taken. The flag keeps the same shape as the
        ' builders that have several filters.
        Dim Existewhere As Boolean

        If CdGrupoContaAReceber <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaAReceber.Cd_GrupoContaAReceber=@CdGrupoContaAReceber")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect for the same key. The ByRef key is only read
    ''' and never assigned, so the caller's variable is left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdGrupoContaAReceber As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoContaAReceber.Cd_GrupoContaAReceber,")
        SQL.AppendLine("       GrupoContaAReceber.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoContaAReceber.Nm_GrupoContaAReceber,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoContaAReceber")

        Dim Existewhere As Boolean

        If CdGrupoContaAReceber <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaAReceber.Cd_GrupoContaAReceber=@CdGrupoContaAReceber")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Lists the same stored columns as the other selects but leaves out the checksum, so it
    ''' carries only what is needed to see whether rows exist for the key. A key of 0 returns every
    ''' row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdGrupoContaAReceber As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       GrupoContaAReceber.Cd_GrupoContaAReceber,")
        SQL.AppendLine("       GrupoContaAReceber.Ic_Sincronizado,")
        SQL.AppendLine("       GrupoContaAReceber.Nm_GrupoContaAReceber")
        SQL.AppendLine("FROM   GrupoContaAReceber")

        Dim Existewhere As Boolean

        If CdGrupoContaAReceber <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaAReceber.Cd_GrupoContaAReceber=@CdGrupoContaAReceber")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Uses the same checksum expression and filter as _obterSQLSelect but returns only
    ''' No_CheckSum. A value read earlier with the row can be compared with a fresh one to see
    ''' whether the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdGrupoContaAReceber As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   GrupoContaAReceber")

        Dim Existewhere As Boolean

        If CdGrupoContaAReceber <> 0 Then
            If Existewhere = False Then
                SQL.AppendLine("WHERE    ")
                Existewhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("GrupoContaAReceber.Cd_GrupoContaAReceber=@CdGrupoContaAReceber")
        End If

        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO GrupoContaAReceber")
        SQL.AppendLine("           (Cd_GrupoContaAReceber")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_GrupoContaAReceber)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_GrupoContaAReceber")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_GrupoContaAReceber)")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Only the flag and the name are set, and the key appears only in the WHERE. This statement
    ''' never alters a key, and an unknown key updates no rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoContaAReceber")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoContaAReceber = @Nm_GrupoContaAReceber")
        SQL.AppendLine("WHERE  Cd_GrupoContaAReceber = @Cd_GrupoContaAReceber")

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Removing rows does not touch CheckSumTabela, so the table-level update must run afterwards
    ''' for the validation query to return 0 again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   GrupoContaAReceber")
        SQL.AppendLine("WHERE  Cd_GrupoContaAReceber = @Cd_GrupoContaAReceber")

        Return SQL.ToString()
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update GrupoContaAReceber")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoContaAReceber")
        SQL.AppendLine("WHERE  Cd_GrupoContaAReceber = @Cd_GrupoContaAReceber")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Stores the table's current row count, not a hash, as No_CheckSum in the CheckSumTabela row
    ''' named 'GrupoContaAReceber'. If that row doesn't exist, the statement changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM GrupoContaAReceber)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'GrupoContaAReceber'")

        Return SQL.ToString()

    End Function
    ''' <summary>
    ''' Returns the current count minus the stored count. With 12 rows now and 10 stored,
    ''' Qt_DiferencaCheckSum is 2, and 0 means the counts agree. With no CheckSumTabela row for this
    ''' table, the subquery is NULL and so is the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'GrupoContaAReceber') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   GrupoContaAReceber")

        Return SQL.ToString()

    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_GrupoContaAReceber")
        SQL.AppendLine("WHERE  Cd_GrupoContaAReceber = @Cd_GrupoContaAReceber")

        Return SQL.ToString

    End Function
End Class
