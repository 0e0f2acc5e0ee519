' Builds SQL Server statement text for the ApuracaoICMS table, which is keyed by Cd_PessoaUsuaria,
' No_Ano and No_Mes. Each shared function only returns a string; callers execute it and must bind
' every named parameter the text contains. The select builders add one equality filter per nonzero
' argument. Insert, update and delete always address a single key. A separate group writes and
' checks a per-row checksum (No_CheckSumPAF) and a table-wide row count kept in CheckSumTabela, so
' each validation query is only meaningful after its matching update query has run.
Imports System.Text
''' <summary>
''' Holds no state: every member is Shared and builds a fresh StringBuilder, so the functions can be
''' called in any order and from any thread.
''' </summary>
Friend Class ApuracaoICMSDALSQL

    ''' -----------------------------------------------------------------------------
    ''' Project	 : BriviLio.Valor
    ''' Class	 : ApuracaoICMS.vb
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Camada de acesso a dados para ApuracaoICMS
    ''' </summary>
    ''' <history>
    ''' 	[suporte]	08/07/2011	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------


    ''' <summary>Procedimento interno para consultar registro no dicionário</summary>
    ''' <history>  [suporte]	08/07/2011	Created</history>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim strSQL As New StringBuilder

        Return strSQL.ToString

    End Function

    ''' <summary>Procedimento interno para consultar registro no dicionário</summary>
    ''' <history>  [suporte]	08/07/2011	Created</history>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0, Optional NoAno As Integer = 0, Optional NoMes As Integer = 0) As String

        ' Each zero argument means that column is not filtered. With all three at zero no WHERE is
        ' emitted and every row of the table is returned.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       ApuracaoICMS.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       ApuracaoICMS.Ic_Sincronizado,")
        strSQL.AppendLine("       ApuracaoICMS.No_Ano,")
        strSQL.AppendLine("       ApuracaoICMS.No_FolhaInicialRegistroEntrada,")
        strSQL.AppendLine("       ApuracaoICMS.No_FolhaInicialRegistroSaida,")
        strSQL.AppendLine("       ApuracaoICMS.No_Mes,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteCredito2ICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteCreditoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteDebito2ICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteDebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_ARecolherICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DebitoEspecialICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DeducoesICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_EstornoCreditoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_EstornoDebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMSATransportar,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMSMesAnterior,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_TotalCreditoICMS,")
        ' BINARY_CHECKSUM(*) hashes every column of the row, including columns not listed above
        ' such as No_CheckSumPAF. Comparing No_CheckSum between two reads shows whether anything
        ' in the row changed.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   ApuracaoICMS")
        ' IcOperador starts False by VB default and flips on the first active filter. Only that
        ' filter gets WHERE, and each later one gets And. Example: CdPessoaUsuaria=5, NoAno=0,
        ' NoMes=3 yields "WHERE / ApuracaoICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria / And /
        ' ApuracaoICMS.No_Mes=@NoMes".
        Dim IcOperador As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            ' The select builders name parameters without underscores (@CdPessoaUsuaria, @NoAno,
            ' @NoMes). The insert, update and delete texts use @Cd_PessoaUsuaria, @No_Ano and
            ' @No_Mes, so the caller's bindings must match the statement being run.
            strSQL.AppendLine("ApuracaoICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Mes=@NoMes")
        End If
        ' The values themselves never enter the text, only placeholders for the filters that were
        ' switched on. The caller must add exactly those parameters, or the server rejects the
        ' undeclared variable.
        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Procedimento interno para obter um ApuracaoICMS do banco de dados e formulario de DADOS
    ''' </summary>
    ''' <history>  [suporte]	08/07/2011	Created</history>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String

        ' Produces the same text as _consultarSQLSelect. The ByRef arguments are only read to
        ' decide which filters to emit and are never assigned, so the caller's variables come back
        ' unchanged.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       ApuracaoICMS.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       ApuracaoICMS.Ic_Sincronizado,")
        strSQL.AppendLine("       ApuracaoICMS.No_Ano,")
        strSQL.AppendLine("       ApuracaoICMS.No_FolhaInicialRegistroEntrada,")
        strSQL.AppendLine("       ApuracaoICMS.No_FolhaInicialRegistroSaida,")
        strSQL.AppendLine("       ApuracaoICMS.No_Mes,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteCredito2ICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteCreditoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteDebito2ICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteDebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_ARecolherICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DebitoEspecialICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DeducoesICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_EstornoCreditoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_EstornoDebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMSATransportar,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMSMesAnterior,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_TotalCreditoICMS,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   ApuracaoICMS")
        ' Same WHERE/And chaining as above. Passing all three nonzero key parts narrows the result
        ' to at most one row.
        Dim IcOperador As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Mes=@NoMes")
        End If
        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Procedimento interno para obter um ApuracaoICMS do banco de dados e formulario de DADOS
    ''' </summary>
    ''' <history>  [suporte]	08/07/2011	Created</history>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String

        ' Returns the same column list but without the No_CheckSum column. A caller only needs to
        ' see whether any row comes back for the given key.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       ApuracaoICMS.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       ApuracaoICMS.Ic_Sincronizado,")
        strSQL.AppendLine("       ApuracaoICMS.No_Ano,")
        strSQL.AppendLine("       ApuracaoICMS.No_FolhaInicialRegistroEntrada,")
        strSQL.AppendLine("       ApuracaoICMS.No_FolhaInicialRegistroSaida,")
        strSQL.AppendLine("       ApuracaoICMS.No_Mes,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteCredito2ICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteCreditoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteDebito2ICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_AjusteDebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_ARecolherICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DebitoEspecialICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_DeducoesICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_EstornoCreditoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_EstornoDebitoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMS,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMSATransportar,")
        strSQL.AppendLine("       ApuracaoICMS.Vl_SaldoICMSMesAnterior,")
        ' Unlike the other selects, the list ends here without a trailing comma because no
        ' checksum column follows.
        strSQL.AppendLine("       ApuracaoICMS.Vl_TotalCreditoICMS")
        strSQL.AppendLine("FROM   ApuracaoICMS")
        Dim IcOperador As Boolean
        ' The filters are built exactly as in the other selects. A zero argument drops that
        ' condition, which widens what counts as existing.
        If CdPessoaUsuaria <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Mes=@NoMes")
        End If
        Return strSQL.ToString

    End Function

    ''' <summary>
    ''' Procedimento na teoria, para retorna apenas o NoCheckSum. Pode ser usado para verificar se algum dado
    ''' do registro foi alterado, alterando-se assim o NoCheckSum
    ''' </summary>
    ''' <history>  2012-09-04  Criado</history>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String

        ' Selects only BINARY_CHECKSUM(*) so a caller can cheaply compare the current value with
        ' one read earlier. A difference means at least one column of the row changed in between.
        Dim strSQL As New StringBuilder
        strSQL.AppendLine("SELECT ")
        ' The checksum covers all columns of the table. Because of that, running the record-level
        ' PAF update, which rewrites No_CheckSumPAF, also changes this value.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   ApuracaoICMS")
        Dim IcOperador As Boolean
        ' Same optional filter chain as the full selects. If all arguments are zero, one checksum
        ' per row of the table is returned.
        If CdPessoaUsuaria <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not IcOperador Then
                strSQL.AppendLine("WHERE    ")
                IcOperador = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("ApuracaoICMS.No_Mes=@NoMes")
        End If
        Return strSQL.ToString

    End Function

    ''' <summary>Procedimento interno para gerar SQL Insert</summary>
    ''' <history>  [suporte]	08/07/2011	Created</history>
    Friend Shared Function _consultarSQLInsert() As String

        ' The column list and the VALUES list are in the same order, 20 entries each. Adding a
        ' column means adding it at the same position in both lists.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("INSERT INTO ApuracaoICMS")
        strSQL.AppendLine("           (Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,No_Ano")
        strSQL.AppendLine("           ,No_FolhaInicialRegistroEntrada")
        strSQL.AppendLine("           ,No_FolhaInicialRegistroSaida")
        strSQL.AppendLine("           ,No_Mes")
        strSQL.AppendLine("           ,Vl_AjusteCredito2ICMS")
        strSQL.AppendLine("           ,Vl_AjusteCreditoICMS")
        strSQL.AppendLine("           ,Vl_AjusteDebito2ICMS")
        strSQL.AppendLine("           ,Vl_AjusteDebitoICMS")
        strSQL.AppendLine("           ,Vl_ARecolherICMS")
        strSQL.AppendLine("           ,Vl_DebitoEspecialICMS")
        strSQL.AppendLine("           ,Vl_DebitoICMS")
        strSQL.AppendLine("           ,Vl_DeducoesICMS")
        strSQL.AppendLine("           ,Vl_EstornoCreditoICMS")
        strSQL.AppendLine("           ,Vl_EstornoDebitoICMS")
        strSQL.AppendLine("           ,Vl_SaldoICMS")
        strSQL.AppendLine("           ,Vl_SaldoICMSATransportar")
        strSQL.AppendLine("           ,Vl_SaldoICMSMesAnterior")
        strSQL.AppendLine("           ,Vl_TotalCreditoICMS)")
        strSQL.AppendLine("VALUES")
        ' The parameter names here carry underscores and mirror the column names. The caller binds
        ' every one of them, including the three key parts.
        strSQL.AppendLine("           (@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@No_Ano")
        strSQL.AppendLine("           ,@No_FolhaInicialRegistroEntrada")
        strSQL.AppendLine("           ,@No_FolhaInicialRegistroSaida")
        strSQL.AppendLine("           ,@No_Mes")
        strSQL.AppendLine("           ,@Vl_AjusteCredito2ICMS")
        strSQL.AppendLine("           ,@Vl_AjusteCreditoICMS")
        strSQL.AppendLine("           ,@Vl_AjusteDebito2ICMS")
        strSQL.AppendLine("           ,@Vl_AjusteDebitoICMS")
        strSQL.AppendLine("           ,@Vl_ARecolherICMS")
        strSQL.AppendLine("           ,@Vl_DebitoEspecialICMS")
        strSQL.AppendLine("           ,@Vl_DebitoICMS")
        strSQL.AppendLine("           ,@Vl_DeducoesICMS")
        strSQL.AppendLine("           ,@Vl_EstornoCreditoICMS")
        strSQL.AppendLine("           ,@Vl_EstornoDebitoICMS")
        strSQL.AppendLine("           ,@Vl_SaldoICMS")
        strSQL.AppendLine("           ,@Vl_SaldoICMSATransportar")
        strSQL.AppendLine("           ,@Vl_SaldoICMSMesAnterior")
        strSQL.AppendLine("           ,@Vl_TotalCreditoICMS)")
        Return strSQL.ToString

    End Function

    ''' <summary>Procedimento interno para gerar SQL Update</summary>
    ''' <history>  [suporte]	08/07/2011	Created</history>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Updates the row identified by the full three-part key. Zero rows change when that key
        ' does not exist.
        Dim strSQL As New StringBuilder

        ' The key columns appear only in the WHERE clause, never in SET. Moving a record to
        ' another user, year or month therefore takes a delete plus an insert.
        strSQL.AppendLine("Update ApuracaoICMS")
        strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,No_FolhaInicialRegistroEntrada = @No_FolhaInicialRegistroEntrada")
        strSQL.AppendLine("      ,No_FolhaInicialRegistroSaida = @No_FolhaInicialRegistroSaida")
        strSQL.AppendLine("      ,Vl_AjusteCredito2ICMS = @Vl_AjusteCredito2ICMS")
        strSQL.AppendLine("      ,Vl_AjusteCreditoICMS = @Vl_AjusteCreditoICMS")
        strSQL.AppendLine("      ,Vl_AjusteDebito2ICMS = @Vl_AjusteDebito2ICMS")
        strSQL.AppendLine("      ,Vl_AjusteDebitoICMS = @Vl_AjusteDebitoICMS")
        strSQL.AppendLine("      ,Vl_ARecolherICMS = @Vl_ARecolherICMS")
        strSQL.AppendLine("      ,Vl_DebitoEspecialICMS = @Vl_DebitoEspecialICMS")
        strSQL.AppendLine("      ,Vl_DebitoICMS = @Vl_DebitoICMS")
        strSQL.AppendLine("      ,Vl_DeducoesICMS = @Vl_DeducoesICMS")
        strSQL.AppendLine("      ,Vl_EstornoCreditoICMS = @Vl_EstornoCreditoICMS")
        strSQL.AppendLine("      ,Vl_EstornoDebitoICMS = @Vl_EstornoDebitoICMS")
        strSQL.AppendLine("      ,Vl_SaldoICMS = @Vl_SaldoICMS")
        strSQL.AppendLine("      ,Vl_SaldoICMSATransportar = @Vl_SaldoICMSATransportar")
        strSQL.AppendLine("      ,Vl_SaldoICMSMesAnterior = @Vl_SaldoICMSMesAnterior")
        strSQL.AppendLine("      ,Vl_TotalCreditoICMS = @Vl_TotalCreditoICMS")
        ' All three key conditions are required together. Leaving one out would widen the update
        ' to every month or year of the user.
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_Ano = @No_Ano")
        strSQL.AppendLine("       And No_Mes = @No_Mes")
        Return strSQL.ToString

    End Function

    ''' <summary>Procedimento interno para gerar SQL Delete</summary>
    ''' <history>  [suporte]	08/07/2011	Created</history>
    Friend Shared Function _consultarSQLDelete() As String

        ' Removes at most the one row matching the full key. A missing key deletes nothing and
        ' raises no error.
        Dim strSQL As New StringBuilder

        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   ApuracaoICMS")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_Ano = @No_Ano")
        strSQL.AppendLine("       And No_Mes = @No_Mes")
        Return strSQL.ToString

    End Function
    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum of a fixed literal plus the non-key columns of one row.
    ''' Running this after each insert or update of that row keeps
    ''' _selectValidarCheckSumDeRegistroPAFSQL returning zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("Update ApuracaoICMS")
        ' The literal and the exact column order must stay identical to the list in
        ' _selectValidarCheckSumDeRegistroPAFSQL. Any difference makes the two checksums disagree
        ' even for an unchanged row.
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        strSQL.AppendLine("      ,No_FolhaInicialRegistroEntrada")
        strSQL.AppendLine("      ,No_FolhaInicialRegistroSaida")
        strSQL.AppendLine("      ,Vl_AjusteCredito2ICMS")
        strSQL.AppendLine("      ,Vl_AjusteCreditoICMS")
        strSQL.AppendLine("      ,Vl_AjusteDebito2ICMS")
        strSQL.AppendLine("      ,Vl_AjusteDebitoICMS")
        strSQL.AppendLine("      ,Vl_ARecolherICMS")
        strSQL.AppendLine("      ,Vl_DebitoEspecialICMS")
        strSQL.AppendLine("      ,Vl_DebitoICMS")
        strSQL.AppendLine("      ,Vl_DeducoesICMS")
        strSQL.AppendLine("      ,Vl_EstornoCreditoICMS")
        strSQL.AppendLine("      ,Vl_EstornoDebitoICMS")
        strSQL.AppendLine("      ,Vl_SaldoICMS")
        strSQL.AppendLine("      ,Vl_SaldoICMSATransportar")
        strSQL.AppendLine("      ,Vl_SaldoICMSMesAnterior")
        strSQL.AppendLine("      ,Vl_TotalCreditoICMS)")
        ' The key columns are not part of the checksum but select which row's No_CheckSumPAF is
        ' rewritten.
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_Ano = @No_Ano")
        strSQL.AppendLine("       And No_Mes = @No_Mes")
        Return strSQL.ToString

    End Function
    ''' <summary>
    ''' Records the current number of ApuracaoICMS rows in the CheckSumTabela row named
    ''' 'ApuracaoICMS'. If that row does not exist the update affects nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        strSQL.AppendLine("UPDATE CheckSumTabela")
        ' The subquery is evaluated at execution time. To keep the stored count equal to the live
        ' count, run this after every insert or delete in the table.
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ApuracaoICMS)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'ApuracaoICMS'")
        Return strSQL.ToString

    End Function
    ''' <summary>
    ''' Returns one value: the live row count minus the count stored by
    ''' _selectUpDateCheckSumDeTabelaPAFSQL. Example: with 12 stored and 13 rows now present the
    ''' result is 1, and with 11 rows it is -1.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' When CheckSumTabela has no 'ApuracaoICMS' row, the subquery yields NULL and the whole
        ' difference becomes NULL rather than a number.
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'ApuracaoICMS') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   ApuracaoICMS")
        Return strSQL.ToString

    End Function
    ''' <summary>
    ''' Recomputes the same checksum written by _selectUpDateCheckSumDeRegistroPAFSQL and subtracts
    ''' it from the stored one. Zero means no listed column changed since the last store, and any
    ''' other value means a listed column was changed without refreshing No_CheckSumPAF.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim strSQL As New StringBuilder

        ' The column spelled No_ChecksumPAF here is the same one written as No_CheckSumPAF above.
        ' If it was never set for the row, it is NULL, and the subtraction then gives NULL.
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        strSQL.AppendLine("      ,No_FolhaInicialRegistroEntrada")
        strSQL.AppendLine("      ,No_FolhaInicialRegistroSaida")
        strSQL.AppendLine("      ,Vl_AjusteCredito2ICMS")
        strSQL.AppendLine("      ,Vl_AjusteCreditoICMS")
        strSQL.AppendLine("      ,Vl_AjusteDebito2ICMS")
        strSQL.AppendLine("      ,Vl_AjusteDebitoICMS")
        strSQL.AppendLine("      ,Vl_ARecolherICMS")
        strSQL.AppendLine("      ,Vl_DebitoEspecialICMS")
        strSQL.AppendLine("      ,Vl_DebitoICMS")
        strSQL.AppendLine("      ,Vl_DeducoesICMS")
        strSQL.AppendLine("      ,Vl_EstornoCreditoICMS")
        strSQL.AppendLine("      ,Vl_EstornoDebitoICMS")
        strSQL.AppendLine("      ,Vl_SaldoICMS")
        strSQL.AppendLine("      ,Vl_SaldoICMSATransportar")
        strSQL.AppendLine("      ,Vl_SaldoICMSMesAnterior")
        strSQL.AppendLine("      ,Vl_TotalCreditoICMS)")
        strSQL.AppendLine("FROM   ApuracaoICMS")
        ' Filters on the full key, so the query returns one value for an existing row. It returns
        ' an empty result, not zero, when the key does not exist.
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_Ano = @No_Ano")
        strSQL.AppendLine("       And No_Mes = @No_Mes")
        Return strSQL.ToString

    End Function
End Class
