' Builds the SQL text for reading and writing rows of the CreditoPIS table, and for keeping and
' checking its stored checksums in SQL Server. Every function only assembles a string and returns
' it, so the caller opens the connection, adds the parameters and runs the command. The select
' builders add a filter only for each nonzero argument and name their parameters without
' underscores, such as @CdPessoaUsuaria. The insert, update, delete and checksum statements name
' theirs with underscores, such as @Cd_PessoaUsuaria, and match one row on the five key columns.
' The PAF statements store a row count per table and a per-row checksum, and the validation
' queries compare those stored values with recomputed ones.
Imports System.Text

Friend Class CreditoPISDALSQL

#Region " SQL "

#Region " SELECT "

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New StringBuilder

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Zero in any argument means "do not filter on this column", so a real value of 0 can never be
    ''' searched for, and with all five at zero the query returns every row. Each nonzero argument
    ''' adds one condition, and the caller must add a matching parameter only for those columns,
    ''' named without underscores. For example, CdPessoaUsuaria = 7 and NoMesCredito = 3 give FROM,
    ''' then WHERE, the person condition, And, and the month condition. The checksum column is
    ''' BINARY_CHECKSUM over every column of the row, not only the listed ones.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoAnoApuracao As Int32 = 0, Optional ByVal NoAnoCredito As Int32 = 0, Optional ByVal NoMesApuracao As Int32 = 0, Optional ByVal NoMesCredito As Int32 = 0) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       CreditoPIS.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       CreditoPIS.Ic_Sincronizado,")
        strSQL.AppendLine("       CreditoPIS.No_AnoApuracao,")
        strSQL.AppendLine("       CreditoPIS.No_AnoCredito,")
        strSQL.AppendLine("       CreditoPIS.No_MesApuracao,")
        strSQL.AppendLine("       CreditoPIS.No_MesCredito,")
        strSQL.AppendLine("       CreditoPIS.Vl_Credito,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoDisponivelParaUtilizacao,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoExtemporaneo,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoPeriodoFuturo,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoUtilizadoNessePeriodo,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   CreditoPIS")

        ' Starts False, so the first condition added gets WHERE and each later one gets And. The
        ' conditions therefore always appear in the fixed order of the If blocks below, whatever
        ' order the caller thinks of them in.
        Dim flgWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If flgWhere = False Then

                ' The keyword and its condition land on separate lines because AppendLine ends
                ' each piece with a line break. SQL treats that break as ordinary whitespace.
                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoAnoApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoApuracao=@NoAnoApuracao")

        End If

        If NoAnoCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoCredito=@NoAnoCredito")

        End If

        If NoMesApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesApuracao=@NoMesApuracao")

        End If

        If NoMesCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesCredito=@NoMesCredito")

        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Builds exactly the same text as _consultarSQLSelect for the same values, with the same rule
    ''' that zero leaves a column unfiltered. The arguments are ByRef but are only read here, so the
    ''' caller's variables are left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       CreditoPIS.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       CreditoPIS.Ic_Sincronizado,")
        strSQL.AppendLine("       CreditoPIS.No_AnoApuracao,")
        strSQL.AppendLine("       CreditoPIS.No_AnoCredito,")
        strSQL.AppendLine("       CreditoPIS.No_MesApuracao,")
        strSQL.AppendLine("       CreditoPIS.No_MesCredito,")
        strSQL.AppendLine("       CreditoPIS.Vl_Credito,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoDisponivelParaUtilizacao,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoExtemporaneo,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoPeriodoFuturo,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoUtilizadoNessePeriodo,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   CreditoPIS")

        Dim flgWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoAnoApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoApuracao=@NoAnoApuracao")

        End If

        If NoAnoCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoCredito=@NoAnoCredito")

        End If

        If NoMesApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesApuracao=@NoMesApuracao")

        End If

        If NoMesCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesCredito=@NoMesCredito")

        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Same columns and same optional filters as _obterSQLSelect, but without the BINARY_CHECKSUM
    ''' column. Use it where only the stored values are needed.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       CreditoPIS.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       CreditoPIS.Ic_Sincronizado,")
        strSQL.AppendLine("       CreditoPIS.No_AnoApuracao,")
        strSQL.AppendLine("       CreditoPIS.No_AnoCredito,")
        strSQL.AppendLine("       CreditoPIS.No_MesApuracao,")
        strSQL.AppendLine("       CreditoPIS.No_MesCredito,")
        strSQL.AppendLine("       CreditoPIS.Vl_Credito,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoDisponivelParaUtilizacao,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoExtemporaneo,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoPeriodoFuturo,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        strSQL.AppendLine("       CreditoPIS.Vl_CreditoUtilizadoNessePeriodo")
        strSQL.AppendLine("FROM   CreditoPIS")

        Dim flgWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoAnoApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoApuracao=@NoAnoApuracao")

        End If

        If NoAnoCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoCredito=@NoAnoCredito")

        End If

        If NoMesApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesApuracao=@NoMesApuracao")

        End If

        If NoMesCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesCredito=@NoMesCredito")

        End If

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the BINARY_CHECKSUM of each matching row, with the same zero-means-no-filter
    ''' rule as the other selects. The checksum covers every column of the row, so a change to any
    ''' column, key or not, changes the result.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoAnoApuracao As Int32, ByRef NoAnoCredito As Int32, ByRef NoMesApuracao As Int32, ByRef NoMesCredito As Int32) As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   CreditoPIS")

        Dim flgWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoAnoApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoApuracao=@NoAnoApuracao")

        End If

        If NoAnoCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_AnoCredito=@NoAnoCredito")

        End If

        If NoMesApuracao <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesApuracao=@NoMesApuracao")

        End If

        If NoMesCredito <> 0 Then

            If flgWhere = False Then

                strSQL.AppendLine("WHERE    ")

                flgWhere = True

            Else

                strSQL.AppendLine("         And ")

            End If

            strSQL.AppendLine("CreditoPIS.No_MesCredito=@NoMesCredito")

        End If

        Return strSQL.ToString

    End Function

#End Region

#Region " INSERT "

    ''' <summary>
    ''' Supplies all twelve data columns, so each @ parameter with an underscored name must be
    ''' added, including the five key columns. No_CheckSumPAF is not written here; it is set
    ''' separately by _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("INSERT INTO CreditoPIS")
        strSQL.AppendLine("           (Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,No_AnoApuracao")
        strSQL.AppendLine("           ,No_AnoCredito")
        strSQL.AppendLine("           ,No_MesApuracao")
        strSQL.AppendLine("           ,No_MesCredito")
        strSQL.AppendLine("           ,Vl_Credito")
        strSQL.AppendLine("           ,Vl_CreditoDisponivelParaUtilizacao")
        strSQL.AppendLine("           ,Vl_CreditoExtemporaneo")
        strSQL.AppendLine("           ,Vl_CreditoPeriodoFuturo")
        strSQL.AppendLine("           ,Vl_CreditoUtilizadoEmPeriodosAnteriores")
        strSQL.AppendLine("           ,Vl_CreditoUtilizadoNessePeriodo)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@No_AnoApuracao")
        strSQL.AppendLine("           ,@No_AnoCredito")
        strSQL.AppendLine("           ,@No_MesApuracao")
        strSQL.AppendLine("           ,@No_MesCredito")
        strSQL.AppendLine("           ,@Vl_Credito")
        strSQL.AppendLine("           ,@Vl_CreditoDisponivelParaUtilizacao")
        strSQL.AppendLine("           ,@Vl_CreditoExtemporaneo")
        strSQL.AppendLine("           ,@Vl_CreditoPeriodoFuturo")
        strSQL.AppendLine("           ,@Vl_CreditoUtilizadoEmPeriodosAnteriores")
        strSQL.AppendLine("           ,@Vl_CreditoUtilizadoNessePeriodo)")


        Return strSQL.ToString
    End Function

#End Region

#Region " UPDATE "

    ''' <summary>
    ''' Rewrites the sync flag and the six value columns of the single row matched by all five key
    ''' columns. Key columns are only matched, never set, so this statement cannot move a row to
    ''' another person or period. A key that matches no row updates nothing and raises no error. The
    ''' stored per-row checksum is not refreshed here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update CreditoPIS")
        strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,Vl_Credito = @Vl_Credito")
        strSQL.AppendLine("      ,Vl_CreditoDisponivelParaUtilizacao = @Vl_CreditoDisponivelParaUtilizacao")
        strSQL.AppendLine("      ,Vl_CreditoExtemporaneo = @Vl_CreditoExtemporaneo")
        strSQL.AppendLine("      ,Vl_CreditoPeriodoFuturo = @Vl_CreditoPeriodoFuturo")
        strSQL.AppendLine("      ,Vl_CreditoUtilizadoEmPeriodosAnteriores = @Vl_CreditoUtilizadoEmPeriodosAnteriores")
        strSQL.AppendLine("      ,Vl_CreditoUtilizadoNessePeriodo = @Vl_CreditoUtilizadoNessePeriodo")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
        strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
        strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
        strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")

        Return strSQL.ToString

    End Function

#End Region

#Region " DELETE "

    ''' <summary>
    ''' Removes only the row whose five key columns all equal the parameters. Afterwards the count
    ''' stored in CheckSumTabela no longer matches until _selectUpDateCheckSumDeTabelaPAFSQL is run
    ''' again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   CreditoPIS")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
        strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
        strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
        strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")

        Return strSQL.ToString

    End Function

#End Region

#Region " PAF "

#Region " UPDATE "

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal, the sync flag and the six
    ''' value columns of one keyed row; the key columns are not part of it. This expression list
    ''' must stay identical, in both content and order, to the one in
    ''' _selectValidarCheckSumDeRegistroPAFSQL. If they differ, the recomputed checksum no longer
    ''' equals the stored one and every row reports a nonzero difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update CreditoPIS")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        strSQL.AppendLine("      ,Vl_Credito")
        strSQL.AppendLine("      ,Vl_CreditoDisponivelParaUtilizacao")
        strSQL.AppendLine("      ,Vl_CreditoExtemporaneo")
        strSQL.AppendLine("      ,Vl_CreditoPeriodoFuturo")
        strSQL.AppendLine("      ,Vl_CreditoUtilizadoEmPeriodosAnteriores")
        strSQL.AppendLine("      ,Vl_CreditoUtilizadoNessePeriodo)")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
        strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
        strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
        strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the current number of CreditoPIS rows as the table's checksum; COUNT(*) gives 0 on an
    ''' empty table. It changes something only if CheckSumTabela already has a row whose Nm_Tabela
    ''' is 'CreditoPIS', because nothing here inserts that row.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CreditoPIS)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'CreditoPIS'")

        Return strSQL.ToString

    End Function

#End Region

#Region " SELECT "

    ''' <summary>
    ''' Returns one row: the current row count minus the count stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL. Zero means the counts agree. For example, a stored 10
    ''' with 12 rows now gives 2, and with 9 rows now gives -1.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' If CheckSumTabela has no 'CreditoPIS' row, the subquery yields NULL and so does the
        ' difference. If it has more than one such row, SQL Server rejects the subquery because it
        ' returns more than one value.
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'CreditoPIS') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   CreditoPIS")

        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the stored No_CheckSumPAF minus a freshly computed checksum for the one keyed row.
    ''' Zero means the sync flag and value columns are unchanged since the checksum was last stored.
    ''' A change to those columns without rerunning _selectUpDateCheckSumDeRegistroPAFSQL gives a
    ''' nonzero result. A NULL stored checksum gives NULL, and a key matching no row gives no result
    ''' row at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        strSQL.AppendLine("      ,Vl_Credito")
        strSQL.AppendLine("      ,Vl_CreditoDisponivelParaUtilizacao")
        strSQL.AppendLine("      ,Vl_CreditoExtemporaneo")
        strSQL.AppendLine("      ,Vl_CreditoPeriodoFuturo")
        strSQL.AppendLine("      ,Vl_CreditoUtilizadoEmPeriodosAnteriores")
        strSQL.AppendLine("      ,Vl_CreditoUtilizadoNessePeriodo)")
        strSQL.AppendLine("FROM   CreditoPIS")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_AnoApuracao = @No_AnoApuracao")
        strSQL.AppendLine("       And No_AnoCredito = @No_AnoCredito")
        strSQL.AppendLine("       And No_MesApuracao = @No_MesApuracao")
        strSQL.AppendLine("       And No_MesCredito = @No_MesCredito")

        Return strSQL.ToString

    End Function

#End Region

#End Region

#End Region

End Class
