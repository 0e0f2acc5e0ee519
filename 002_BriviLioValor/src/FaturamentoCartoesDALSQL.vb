Friend Class FaturamentoCartoesDALSQL
#Region "Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Both arguments default to Nothing, which is 0 for Int32; for example (3, 0) filters on
    ''' Cd_ContaAReceber only, (0, 8) on Cd_PessoaUsuaria only, (3, 8) on both joined with And, and
    ''' (0, 0) returns every joined row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaAReceber As Int32 = Nothing, Optional ByVal CdPessoaUsuaria As Int32 = Nothing) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       FaturamentoCartoes.Cd_ContaAReceber,")
        sql.AppendLine("       FaturamentoCartoes.Cd_PessoaUsuaria,")
        sql.AppendLine("       FaturamentoCartoes.Ic_Sincronizado,")
        sql.AppendLine("       FaturamentoCartoes.No_Despesa,")
        sql.AppendLine("       Despesa.Ds_Despesa,")
        ' Because of the join, BINARY_CHECKSUM(*) covers columns of both FaturamentoCartoes and
        ' Despesa, so a change to the matching Despesa row also changes No_CheckSum.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FaturamentoCartoes")
        ' As an inner join on both Cd_PessoaUsuaria and No_Despesa, it drops any
        ' FaturamentoCartoes row whose pair has no Despesa row.
        sql.AppendLine("       INNER JOIN Despesa On Despesa.Cd_PessoaUsuaria = FaturamentoCartoes.Cd_PessoaUsuaria")
        sql.AppendLine("       And  Despesa.No_Despesa = FaturamentoCartoes.No_Despesa")

        ' The first filter that applies writes WHERE and sets the flag, and any later one writes
        ' And, so the order of the If blocks decides which condition comes first in the text.
        Dim Where As Boolean

        If CdContaAReceber <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_ContaAReceber=@CdContaAReceber")
        End If

        ' Checked after the Cd_ContaAReceber filter, so this is the only block that can take the
        ' And branch, and only when both keys are nonzero.
        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The keys are passed ByRef but only read; as in _consultarSQLSelect, only two nonzero keys
    ''' restrict the result to one record, and a zero key drops its condition.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       FaturamentoCartoes.Cd_ContaAReceber,")
        sql.AppendLine("       FaturamentoCartoes.Cd_PessoaUsuaria,")
        sql.AppendLine("       FaturamentoCartoes.Ic_Sincronizado,")
        sql.AppendLine("       FaturamentoCartoes.No_Despesa,")
        sql.AppendLine("       Despesa.Ds_Despesa,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FaturamentoCartoes")
        sql.AppendLine("       INNER JOIN Despesa On Despesa.Cd_PessoaUsuaria = FaturamentoCartoes.Cd_PessoaUsuaria")
        sql.AppendLine("       And  Despesa.No_Despesa = FaturamentoCartoes.No_Despesa")

        Dim Where As Boolean

        If CdContaAReceber <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Without the Despesa join a record is found even when its Despesa row is missing, unlike
    ''' _obterSQLSelect; the column order also differs, with Cd_PessoaUsuaria first, which matters
    ''' to readers that use column positions.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       FaturamentoCartoes.Cd_PessoaUsuaria,")
        sql.AppendLine("       FaturamentoCartoes.Cd_ContaAReceber,")
        sql.AppendLine("       FaturamentoCartoes.Ic_Sincronizado,")
        sql.AppendLine("       FaturamentoCartoes.No_Despesa")
        sql.AppendLine("FROM   FaturamentoCartoes")

        Dim Where As Boolean

        If CdContaAReceber <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Keeps the same join as _consultarSQLSelect so the checksum covers the same columns and can
    ''' be compared with a No_CheckSum read earlier for the same keys.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaAReceber As Int32, ByRef CdPessoaUsuaria As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   FaturamentoCartoes")
        sql.AppendLine("       INNER JOIN Despesa On Despesa.Cd_PessoaUsuaria = FaturamentoCartoes.Cd_PessoaUsuaria")
        sql.AppendLine("       And  Despesa.No_Despesa = FaturamentoCartoes.No_Despesa")

        Dim Where As Boolean

        If CdContaAReceber <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_ContaAReceber=@CdContaAReceber")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If Where = False Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("FaturamentoCartoes.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sql.ToString

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' All four columns come from the caller; the record appears in the joined selects only if
    ''' Cd_PessoaUsuaria and No_Despesa match an existing Despesa row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("INSERT INTO FaturamentoCartoes")
        sql.AppendLine("           (Cd_ContaAReceber")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Despesa)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_ContaAReceber")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Despesa)")

        Return sql.ToString

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Both keys appear only in WHERE, so only Ic_Sincronizado and No_Despesa can change; a key
    ''' pair with no match affects zero rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update FaturamentoCartoes")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_Despesa = @No_Despesa")
        sql.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Both keys are always required here; binding 0 for one of them matches only rows whose key is
    ''' 0 and does not act as a wildcard.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   FaturamentoCartoes")
        sql.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

#End Region

#Region "CheckSum PAF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update FaturamentoCartoes")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,No_Despesa")
        sql.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count of FaturamentoCartoes, not a content checksum, so the
    ''' validation query returns 0 only while that count is unchanged.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM FaturamentoCartoes)")
        sql.AppendLine("WHERE  Nm_Tabela = 'FaturamentoCartoes'")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Live count minus stored count: stored 5 with 4 rows now gives -1; if CheckSumTabela has no
    ''' 'FaturamentoCartoes' row the subquery is empty and the result is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'FaturamentoCartoes') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   FaturamentoCartoes")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Subtracts a checksum computed now over the literal first argument, Ic_Sincronizado and
    ''' No_Despesa from the stored No_ChecksumPAF of the one record; 0 means the two agree, and a
    ''' key pair with no match returns no row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        sql.AppendLine("      ,No_Despesa)")
        sql.AppendLine("FROM   FaturamentoCartoes")
        sql.AppendLine("WHERE  Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sql.ToString

    End Function

#End Region

End Class
