' Builds SQL Server statement texts for the ApuracaoCofins table, keyed by Cd_PessoaUsuaria,
' No_Ano and No_Mes; callers elsewhere run them with bound parameters, and no function here
' touches a database. The select builders share one pattern: each nonzero key adds an equality
' filter, and the filters are joined with And. Insert, update and delete always match the full
' key. Two integrity checks sit beside them, a per-row checksum kept in No_CheckSumPAF and a
' per-table value kept in CheckSumTabela; each has an update statement that refreshes it and a
' select that returns a difference, so the refreshes must follow every write for the validations
' to return zero.
Imports System.Text

Friend Class ApuracaoCofinsDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the listing query. Optional Integer parameters that default to Nothing receive 0, and
    ''' a key adds a filter only when it is nonzero, so an omitted argument drops its filter; with
    ''' all three at 0 there is no WHERE and every row is returned. Example: CdPessoaUsuaria = 5,
    ''' NoAno = 0, NoMes = 3 yields WHERE, the Cd_PessoaUsuaria test, And, then the No_Mes test.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoAno As Integer = Nothing, Optional ByVal NoMes As Integer = Nothing) As String
        Dim sql As New StringBuilder
        ' Every fragment goes through AppendLine, and the trailing line break is what separates
        ' tokens such as FROM from the last column, so switching to Append would need explicit
        ' spaces.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ApuracaoCofins.Cd_PessoaUsuaria,")
        sql.AppendLine("       ApuracaoCofins.Ic_Sincronizado,")
        sql.AppendLine("       ApuracaoCofins.No_Ano,")
        sql.AppendLine("       ApuracaoCofins.No_Mes,")
        sql.AppendLine("       ApuracaoCofins.Vl_ARecolher,")
        sql.AppendLine("       ApuracaoCofins.Vl_BCCreditoOperacoesPropriasComercializacao,")
        sql.AppendLine("       ApuracaoCofins.Vl_BCCreditoOperacoesPropriasDespesa,")
        sql.AppendLine("       ApuracaoCofins.Vl_BcDebitoOperacoesProprias,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoOperacoesPropriasComercializacao,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoOperacoesPropriasDespesa,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoPeriodoAnterior,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoPeriodoFuturo,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoUtilizadoDePeriodoAnterior,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoUtilizadoDessePeriodo,")
        sql.AppendLine("       ApuracaoCofins.Vl_DebitoOperacoesProprias,")
        sql.AppendLine("       ApuracaoCofins.Vl_OperacoesMonofasicas,")
        sql.AppendLine("       ApuracaoCofins.Vl_OperacoesSemIncidencia,")
        ' BINARY_CHECKSUM(*) hashes every column of the row, including No_CheckSumPAF, so
        ' comparing it with a later reading shows whether the row changed; refreshing the PAF
        ' checksum also changes this value.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ApuracaoCofins")
        ' Records whether WHERE has been written, so the first active filter gets WHERE and each
        ' later one gets And.
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' These placeholders have no underscore (@CdPessoaUsuaria, @NoAno, @NoMes), unlike the
            ' insert, update and delete statements, so the caller must bind the names that match
            ' the statement it runs.
            sql.AppendLine("ApuracaoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Mes=@NoMes")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as the listing query, for reading one period's record. The ByRef
    ''' arguments are only read, and a zero still removes its filter, so passing 0 for any key
    ''' widens the match to more than one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ApuracaoCofins.Cd_PessoaUsuaria,")
        sql.AppendLine("       ApuracaoCofins.Ic_Sincronizado,")
        sql.AppendLine("       ApuracaoCofins.No_Ano,")
        sql.AppendLine("       ApuracaoCofins.No_Mes,")
        sql.AppendLine("       ApuracaoCofins.Vl_ARecolher,")
        sql.AppendLine("       ApuracaoCofins.Vl_BCCreditoOperacoesPropriasComercializacao,")
        sql.AppendLine("       ApuracaoCofins.Vl_BCCreditoOperacoesPropriasDespesa,")
        sql.AppendLine("       ApuracaoCofins.Vl_BcDebitoOperacoesProprias,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoOperacoesPropriasComercializacao,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoOperacoesPropriasDespesa,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoPeriodoAnterior,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoPeriodoFuturo,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoUtilizadoDePeriodoAnterior,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoUtilizadoDessePeriodo,")
        sql.AppendLine("       ApuracaoCofins.Vl_DebitoOperacoesProprias,")
        sql.AppendLine("       ApuracaoCofins.Vl_OperacoesMonofasicas,")
        sql.AppendLine("       ApuracaoCofins.Vl_OperacoesSemIncidencia,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ApuracaoCofins")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Mes=@NoMes")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same column list and key filters without the checksum column, so a caller only
    ''' needs to learn whether any rows come back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       ApuracaoCofins.Cd_PessoaUsuaria,")
        sql.AppendLine("       ApuracaoCofins.Ic_Sincronizado,")
        sql.AppendLine("       ApuracaoCofins.No_Ano,")
        sql.AppendLine("       ApuracaoCofins.No_Mes,")
        sql.AppendLine("       ApuracaoCofins.Vl_ARecolher,")
        sql.AppendLine("       ApuracaoCofins.Vl_BCCreditoOperacoesPropriasComercializacao,")
        sql.AppendLine("       ApuracaoCofins.Vl_BCCreditoOperacoesPropriasDespesa,")
        sql.AppendLine("       ApuracaoCofins.Vl_BcDebitoOperacoesProprias,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoOperacoesPropriasComercializacao,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoOperacoesPropriasDespesa,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoPeriodoAnterior,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoPeriodoFuturo,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoUtilizadoDePeriodoAnterior,")
        sql.AppendLine("       ApuracaoCofins.Vl_CreditoUtilizadoDessePeriodo,")
        sql.AppendLine("       ApuracaoCofins.Vl_DebitoOperacoesProprias,")
        sql.AppendLine("       ApuracaoCofins.Vl_OperacoesMonofasicas,")
        sql.AppendLine("       ApuracaoCofins.Vl_OperacoesSemIncidencia")
        sql.AppendLine("FROM   ApuracaoCofins")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Mes=@NoMes")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the whole-row BINARY_CHECKSUM for the matching rows, so a caller can compare it
    ''' with the No_CheckSum read earlier without fetching the values; with any key at 0 it can
    ''' return several rows.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ApuracaoCofins")
        Dim blnWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not blnWhere Then
                sql.AppendLine("WHERE    ")
                blnWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ApuracaoCofins.No_Mes=@NoMes")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Writes a full row from parameters. No_CheckSumPAF is not written here, so the register
    ''' checksum update has to run afterwards before the per-row validation can return zero, and the
    ''' table checksum update has to run before the count check matches.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO ApuracaoCofins")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_Ano")
        sql.AppendLine("           ,No_Mes")
        sql.AppendLine("           ,Vl_ARecolher")
        sql.AppendLine("           ,Vl_BCCreditoOperacoesPropriasComercializacao")
        sql.AppendLine("           ,Vl_BCCreditoOperacoesPropriasDespesa")
        sql.AppendLine("           ,Vl_BcDebitoOperacoesProprias")
        sql.AppendLine("           ,Vl_CreditoOperacoesPropriasComercializacao")
        sql.AppendLine("           ,Vl_CreditoOperacoesPropriasDespesa")
        sql.AppendLine("           ,Vl_CreditoPeriodoAnterior")
        sql.AppendLine("           ,Vl_CreditoPeriodoFuturo")
        sql.AppendLine("           ,Vl_CreditoUtilizadoDePeriodoAnterior")
        sql.AppendLine("           ,Vl_CreditoUtilizadoDessePeriodo")
        sql.AppendLine("           ,Vl_DebitoOperacoesProprias")
        sql.AppendLine("           ,Vl_OperacoesMonofasicas")
        sql.AppendLine("           ,Vl_OperacoesSemIncidencia)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_Ano")
        sql.AppendLine("           ,@No_Mes")
        sql.AppendLine("           ,@Vl_ARecolher")
        sql.AppendLine("           ,@Vl_BCCreditoOperacoesPropriasComercializacao")
        sql.AppendLine("           ,@Vl_BCCreditoOperacoesPropriasDespesa")
        sql.AppendLine("           ,@Vl_BcDebitoOperacoesProprias")
        sql.AppendLine("           ,@Vl_CreditoOperacoesPropriasComercializacao")
        sql.AppendLine("           ,@Vl_CreditoOperacoesPropriasDespesa")
        sql.AppendLine("           ,@Vl_CreditoPeriodoAnterior")
        sql.AppendLine("           ,@Vl_CreditoPeriodoFuturo")
        sql.AppendLine("           ,@Vl_CreditoUtilizadoDePeriodoAnterior")
        sql.AppendLine("           ,@Vl_CreditoUtilizadoDessePeriodo")
        sql.AppendLine("           ,@Vl_DebitoOperacoesProprias")
        sql.AppendLine("           ,@Vl_OperacoesMonofasicas")
        sql.AppendLine("           ,@Vl_OperacoesSemIncidencia)")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Overwrites every non-key column of exactly one period's row. The key columns appear only in
    ''' the WHERE, so this statement cannot move a record to another owner or period, and when no
    ''' row matches nothing changes. A change to columns covered by the register checksum leaves
    ''' No_CheckSumPAF stale until its update runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update ApuracaoCofins")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Vl_ARecolher = @Vl_ARecolher")
        sql.AppendLine("      ,Vl_BCCreditoOperacoesPropriasComercializacao = @Vl_BCCreditoOperacoesPropriasComercializacao")
        sql.AppendLine("      ,Vl_BCCreditoOperacoesPropriasDespesa = @Vl_BCCreditoOperacoesPropriasDespesa")
        sql.AppendLine("      ,Vl_BcDebitoOperacoesProprias = @Vl_BcDebitoOperacoesProprias")
        sql.AppendLine("      ,Vl_CreditoOperacoesPropriasComercializacao = @Vl_CreditoOperacoesPropriasComercializacao")
        sql.AppendLine("      ,Vl_CreditoOperacoesPropriasDespesa = @Vl_CreditoOperacoesPropriasDespesa")
        sql.AppendLine("      ,Vl_CreditoPeriodoAnterior = @Vl_CreditoPeriodoAnterior")
        sql.AppendLine("      ,Vl_CreditoPeriodoFuturo = @Vl_CreditoPeriodoFuturo")
        sql.AppendLine("      ,Vl_CreditoUtilizadoDePeriodoAnterior = @Vl_CreditoUtilizadoDePeriodoAnterior")
        sql.AppendLine("      ,Vl_CreditoUtilizadoDessePeriodo = @Vl_CreditoUtilizadoDessePeriodo")
        sql.AppendLine("      ,Vl_DebitoOperacoesProprias = @Vl_DebitoOperacoesProprias")
        sql.AppendLine("      ,Vl_OperacoesMonofasicas = @Vl_OperacoesMonofasicas")
        sql.AppendLine("      ,Vl_OperacoesSemIncidencia = @Vl_OperacoesSemIncidencia")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Ano = @No_Ano")
        sql.AppendLine("       And No_Mes = @No_Mes")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes a single period's row by its full key. Until the table checksum update runs, the
    ''' stored count exceeds the real count by one, and the validation returns -1.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ApuracaoCofins")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Ano = @No_Ano")
        sql.AppendLine("       And No_Mes = @No_Mes")
        Return sql.ToString

    End Function


    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal followed by Ic_Sincronizado
    ''' and eleven value columns of one row. The key columns and the two Vl_CreditoUtilizado columns
    ''' are not in the list, so changing only those leaves the stored value unchanged. The
    ''' validation statement repeats this exact argument list, and the two must be edited together
    ''' or every row will report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update ApuracaoCofins")
        ' The two concatenated literals reach SQL as a single quoted constant. It is part of the
        ' hash input, so altering it changes every stored value.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('" & "na67ca',Ic_Sincronizado")
        sql.AppendLine("      ,Vl_ARecolher")
        sql.AppendLine("      ,Vl_BCCreditoOperacoesPropriasComercializacao")
        sql.AppendLine("      ,Vl_BCCreditoOperacoesPropriasDespesa")
        sql.AppendLine("      ,Vl_BcDebitoOperacoesProprias")
        sql.AppendLine("      ,Vl_CreditoOperacoesPropriasComercializacao")
        sql.AppendLine("      ,Vl_CreditoOperacoesPropriasDespesa")
        sql.AppendLine("      ,Vl_CreditoPeriodoAnterior")
        sql.AppendLine("      ,Vl_CreditoPeriodoFuturo")
        sql.AppendLine("      ,Vl_DebitoOperacoesProprias")
        sql.AppendLine("      ,Vl_OperacoesMonofasicas")
        sql.AppendLine("      ,Vl_OperacoesSemIncidencia)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Ano = @No_Ano")
        sql.AppendLine("       And No_Mes = @No_Mes")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' The value saved in CheckSumTabela is the current row count of ApuracaoCofins, written to the
    ''' row whose Nm_Tabela is 'ApuracaoCofins'. If that row does not exist, the update affects
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ApuracaoCofins)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ApuracaoCofins'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns one row holding the live row count minus the stored count. Example: with 12 rows and
    ''' 12 stored the result is 0, and after one insert without a refresh it is 1. If CheckSumTabela
    ''' has no 'ApuracaoCofins' row, the subquery yields NULL and so does the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ApuracaoCofins') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ApuracaoCofins")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Recomputes the register checksum with the same literal and column list and subtracts it from
    ''' the stored No_ChecksumPAF. A result of 0 means the covered columns match the last refresh,
    ''' and any other value means they have changed since. A row whose No_ChecksumPAF is NULL
    ''' returns NULL, and a key with no matching row returns no row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('" & "na67ca',Ic_Sincronizado")
        sql.AppendLine("      ,Vl_ARecolher")
        sql.AppendLine("      ,Vl_BCCreditoOperacoesPropriasComercializacao")
        sql.AppendLine("      ,Vl_BCCreditoOperacoesPropriasDespesa")
        sql.AppendLine("      ,Vl_BcDebitoOperacoesProprias")
        sql.AppendLine("      ,Vl_CreditoOperacoesPropriasComercializacao")
        sql.AppendLine("      ,Vl_CreditoOperacoesPropriasDespesa")
        sql.AppendLine("      ,Vl_CreditoPeriodoAnterior")
        sql.AppendLine("      ,Vl_CreditoPeriodoFuturo")
        sql.AppendLine("      ,Vl_DebitoOperacoesProprias")
        sql.AppendLine("      ,Vl_OperacoesMonofasicas")
        sql.AppendLine("      ,Vl_OperacoesSemIncidencia)")
        sql.AppendLine("FROM   ApuracaoCofins")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Ano = @No_Ano")
        sql.AppendLine("       And No_Mes = @No_Mes")
        Return sql.ToString
    End Function

End Class
