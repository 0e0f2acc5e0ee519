Friend Class UFDALSQLPostGreSql

    Friend Overloads Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New Text.StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Each filter applies only when its argument is non-zero or non-blank. With all defaults,
    ''' every UF row is returned.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLSelect(Optional CdUF As Integer = 0, Optional CdUfIBGE As Integer = 0, Optional DsSiglaUF As String = "", Optional NmUF As String = "") As String
        Dim SQL As New Text.StringBuilder
        ' For example, CdUfIBGE = 35 with NmUF "S%" yields "WHERE UF.Cd_UfIBGE=@CdUfIBGE And
        ' Upper(UF.Nm_UF) Like @NmUF".
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       UF.Cd_UF,")
        SQL.AppendLine("       UF.Cd_UfIBGE,")
        SQL.AppendLine("       UF.Ds_PerfilPAF,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       UF.Ic_Sincronizado,")
        SQL.AppendLine("       UF.Nm_UF")
        SQL.AppendLine("FROM   UF")
        If CdUF <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("UF.Cd_UF=@CdUF")
        End If
        If CdUfIBGE <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("UF.Cd_UfIBGE=@CdUfIBGE")
        End If
        ' A Nothing string raises NullReferenceException on Trim. Because only the column is
        ' upper-cased, the bound values must already be upper case and carry their own wildcards.
        If DsSiglaUF.Trim <> "" Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(UF.Ds_SiglaUF) Like @DsSiglaUF")
        End If
        If NmUF.Trim <> "" Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(UF.Nm_UF) Like @NmUF")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Filters by key only. CdUF is ByRef but is not modified, and 0 returns every row.
    ''' </summary>
    Friend Overloads Shared Function _obterSQLSelect(ByRef CdUF As Integer) As String
        Dim SQL As New Text.StringBuilder
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       UF.Cd_UF,")
        SQL.AppendLine("       UF.Cd_UfIBGE,")
        SQL.AppendLine("       UF.Ds_PerfilPAF,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       UF.Ic_Sincronizado,")
        SQL.AppendLine("       UF.Nm_UF")
        SQL.AppendLine("FROM   UF")
        If CdUF <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("UF.Cd_UF=@CdUF")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Builds the same text as _obterSQLSelect, so callers judge existence by whether any row comes
    ''' back.
    ''' </summary>
    Friend Overloads Shared Function _existeSQLSelect(ByRef CdUF As Integer) As String
        Dim SQL As New Text.StringBuilder
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       UF.Cd_UF,")
        SQL.AppendLine("       UF.Cd_UfIBGE,")
        SQL.AppendLine("       UF.Ds_PerfilPAF,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       UF.Ic_Sincronizado,")
        SQL.AppendLine("       UF.Nm_UF")
        SQL.AppendLine("FROM   UF")
        If CdUF <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("UF.Cd_UF=@CdUF")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns a single No_CheckSum column computed over all columns of the keyed UF row.
    ''' </summary>
    Friend Overloads Shared Function _obterNoCheckSumSQLSelect(ByRef CdUF As Integer) As String
        Dim SQL As New Text.StringBuilder
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   UF")
        If CdUF <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("UF.Cd_UF=@CdUF")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Cd_UF is inserted explicitly, so the caller must provide a key value.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLInsert() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("INSERT INTO UF")
        SQL.AppendLine("           (Cd_UF")
        SQL.AppendLine("           ,Cd_UfIBGE")
        SQL.AppendLine("           ,Ds_PerfilPAF")
        SQL.AppendLine("           ,Ds_SiglaUF")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_UF)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_UF")
        SQL.AppendLine("           ,@Cd_UfIBGE")
        SQL.AppendLine("           ,@Ds_PerfilPAF")
        SQL.AppendLine("           ,@Ds_SiglaUF")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_UF)")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarSQLUpdate() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("Update UF")
        SQL.AppendLine("SET    Cd_UfIBGE = @Cd_UfIBGE")
        SQL.AppendLine("      ,Ds_PerfilPAF = @Ds_PerfilPAF")
        SQL.AppendLine("      ,Ds_SiglaUF = @Ds_SiglaUF")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_UF = @Nm_UF")
        SQL.AppendLine("WHERE  Cd_UF = @Cd_UF")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarSQLDelete() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   UF")
        SQL.AppendLine("WHERE  Cd_UF = @Cd_UF")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of the fixed literal plus the five non-key columns.
    ''' _selectValidarCheckSumDeRegistroPAFSQL repeats exactly this argument list, so changing one
    ''' requires changing the other or every row will validate as altered.
    ''' </summary>
    Friend Overloads Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("Update UF")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_UfIBGE")
        SQL.AppendLine("      ,Ds_PerfilPAF")
        SQL.AppendLine("      ,Ds_SiglaUF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_UF)")
        SQL.AppendLine("WHERE  Cd_UF = @Cd_UF")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Stores the current UF row count under 'UF'. It must be re-run after each insert or delete
    ''' for the validation query to return zero.
    ''' </summary>
    Friend Overloads Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM UF)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'UF'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns Qt_DiferencaCheckSum as the live count minus the stored count. For example, 27
    ''' stored and 27 present gives 0, while a row deleted without refreshing gives -1.
    ''' </summary>
    Friend Overloads Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'UF') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM UF")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_UfIBGE")
        SQL.AppendLine("      ,Ds_PerfilPAF")
        SQL.AppendLine("      ,Ds_SiglaUF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_UF)")
        SQL.AppendLine("FROM   UF")
        SQL.AppendLine("WHERE  Cd_UF = @Cd_UF")

        Return SQL.ToString

    End Function

End Class
