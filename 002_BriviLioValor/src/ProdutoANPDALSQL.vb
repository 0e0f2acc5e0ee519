''' <summary>
''' Builds SQL Server statement text for the ProdutoANP table, addressed by Cd_ProdutoANP, with
''' optional select filters and fixed insert, update and delete parameters. Four further statements
''' keep check values. One stores a per-row checksum in No_CheckSumPAF and another recomputes it and
''' returns the difference. One stores the table's row count in CheckSumTabela and another returns
''' the current count minus that stored count. Each store statement must run after the matching
''' change for its check to return zero.
''' </summary>
Friend Class ProdutoANPDALSQL


    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New System.Text.StringBuilder

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Zero for CdProdutoANP and an empty NmProdutoANP add no filter. VB string comparison treats
    ''' Nothing as empty, so a Nothing name adds no filter either. The name filter is an exact
    ''' match.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdProdutoANP As Integer = 0, Optional ByVal NmProdutoANP As String = "") As String

        Dim _sql As New System.Text.StringBuilder
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ProdutoANP.Cd_ProdutoANP,")
        _sql.AppendLine("       ProdutoANP.Ic_Sincronizado,")
        _sql.AppendLine("       ProdutoANP.Nm_ProdutoANP,")
        ' BINARY_CHECKSUM(*) covers every ProdutoANP column, including No_CheckSumPAF, so storing
        ' a new PAF checksum also changes this No_CheckSum.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ProdutoANP")

        If CdProdutoANP <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProdutoANP.Cd_ProdutoANP=@CdProdutoANP")
        End If

        If NmProdutoANP <> String.Empty Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProdutoANP.Nm_ProdutoANP=@NmProdutoANP")
        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _obterSQLSelect(ByRef CdProdutoANP As Integer) As String

        Dim _sql As New System.Text.StringBuilder
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ProdutoANP.Cd_ProdutoANP,")
        _sql.AppendLine("       ProdutoANP.Ic_Sincronizado,")
        _sql.AppendLine("       ProdutoANP.Nm_ProdutoANP,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ProdutoANP")

        If CdProdutoANP <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProdutoANP.Cd_ProdutoANP=@CdProdutoANP")
        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdProdutoANP As Integer) As String

        Dim _sql As New System.Text.StringBuilder
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ProdutoANP.Cd_ProdutoANP,")
        _sql.AppendLine("       ProdutoANP.Ic_Sincronizado,")
        _sql.AppendLine("       ProdutoANP.Nm_ProdutoANP")
        _sql.AppendLine("FROM   ProdutoANP")

        If CdProdutoANP <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProdutoANP.Cd_ProdutoANP=@CdProdutoANP")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Uses the same table as _obterSQLSelect, with no joins, so both give the same No_CheckSum for
    ''' an unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdProdutoANP As Integer) As String

        Dim _sql As New System.Text.StringBuilder
        Dim temWhere As Boolean

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ProdutoANP")

        If CdProdutoANP <> 0 Then
            If Not (temWhere) Then
                _sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ProdutoANP.Cd_ProdutoANP=@CdProdutoANP")
        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("INSERT INTO ProdutoANP")
        _sql.AppendLine("           (Cd_ProdutoANP")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,Nm_ProdutoANP)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_ProdutoANP")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@Nm_ProdutoANP)")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' After Nm_ProdutoANP or Ic_Sincronizado changes here, No_CheckSumPAF keeps its old value
    ''' until the PAF row update runs, so the row check usually returns a nonzero difference until
    ''' then.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update ProdutoANP")
        _sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_ProdutoANP = @Nm_ProdutoANP")
        _sql.AppendLine("WHERE  Cd_ProdutoANP = @Cd_ProdutoANP")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ProdutoANP")
        _sql.AppendLine("WHERE  Cd_ProdutoANP = @Cd_ProdutoANP")

        Return _sql.ToString

    End Function

    ' Métodos para atender regras da PAF
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        ' Hashes a fixed literal together with Ic_Sincronizado and Nm_ProdutoANP; Cd_ProdutoANP is
        ' not part of the hash. The column list must stay identical to the one in
        ' _selectValidarCheckSumDeRegistroPAFSQL, or the two values stop matching.
        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update ProdutoANP")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_ProdutoANP)")
        _sql.AppendLine("WHERE  Cd_ProdutoANP = @Cd_ProdutoANP")

        Return _sql.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New System.Text.StringBuilder

        ' Stores the row count, not a hash, under Nm_Tabela 'ProdutoANP'. If no CheckSumTabela row
        ' has that name, nothing is stored.
        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ProdutoANP)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'ProdutoANP'")

        Return _sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New System.Text.StringBuilder

        ' Returns the current count minus the stored count. With 12 stored and one row inserted
        ' without rerunning the table update, the result is 13 - 12 = 1. A missing CheckSumTabela
        ' row makes the subquery NULL, and so the difference is NULL too.
        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'ProdutoANP') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   ProdutoANP")

        Return _sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New System.Text.StringBuilder

        ' Zero means the stored and recomputed values agree. BINARY_CHECKSUM can give equal values
        ' for different inputs, so zero does not prove the columns are unchanged. A NULL
        ' No_ChecksumPAF gives NULL, and an unknown Cd_ProdutoANP returns no row.
        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_ProdutoANP)")
        _sql.AppendLine("FROM   ProdutoANP")
        _sql.AppendLine("WHERE  Cd_ProdutoANP = @Cd_ProdutoANP")

        Return _sql.ToString

    End Function

End Class
