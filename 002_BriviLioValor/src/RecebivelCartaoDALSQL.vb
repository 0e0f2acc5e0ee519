' Builds SQL Server command text for the RecebivelCartao table and for a reconciliation report
' that also reads BaixaRecebivelCartao; nothing here opens a connection or runs a query. Callers
' must bind the @ parameters themselves, and the names differ by builder. The select builders use
' @CdPessoaUsuaria and @CdRecebivelCartao and add a WHERE condition only for keys that are
' nonzero. The insert, update and delete builders use the column-style names @Cd_PessoaUsuaria and
' @Cd_RecebivelCartao. The reconciliation batch creates temporary tables, fills them, returns one
' row per date and then drops them, so it must run as one batch on one connection.
Imports System.Text

''' <summary>
''' Holds only Shared functions and no fields, so every call returns fresh text and no state is kept
''' between calls.
''' </summary>
Friend Class RecebivelCartaoDALSQL

#Region "Select"
    ''' <summary>
    ''' The builder is never appended to, so this always returns an empty string.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' With both keys at their default of 0, the query reads the whole table. The checksum column
    ''' is computed from the row's columns at query time and is not stored. Example:
    ''' CdPessoaUsuaria=5 and CdRecebivelCartao=0 yields "WHERE" followed by only the
    ''' Cd_PessoaUsuaria condition.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0, Optional CdRecebivelCartao As Integer = 0) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RecebivelCartao.Cd_AdministradoraCartao,")
        SQL.AppendLine("       RecebivelCartao.Cd_BandeiraCartao,")
        SQL.AppendLine("       RecebivelCartao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RecebivelCartao.Cd_RecebivelCartao,")
        SQL.AppendLine("       RecebivelCartao.Dt_Vencimento,")
        SQL.AppendLine("       RecebivelCartao.Dt_Venda,")
        SQL.AppendLine("       RecebivelCartao.Ic_Atualizar,")
        SQL.AppendLine("       RecebivelCartao.Ic_Sincronizado,")
        SQL.AppendLine("       RecebivelCartao.No_TipoRecebivelCartao,")
        SQL.AppendLine("       RecebivelCartao.Vl_Ajuste,")
        SQL.AppendLine("       RecebivelCartao.Vl_AReceber,")
        SQL.AppendLine("       RecebivelCartao.Vl_Desconto,")
        SQL.AppendLine("       RecebivelCartao.Vl_JurosAntecipacao,")
        SQL.AppendLine("       RecebivelCartao.Vl_Recebido,")
        SQL.AppendLine("       RecebivelCartao.Vl_Saldo,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RecebivelCartao")

        ' The flag starts False, so the first nonzero key writes WHERE and any later key writes
        ' And. This keeps the text valid whichever subset of keys is given.
        Dim bWhere As Boolean
        ' A key of 0 adds no condition. The caller then needs no parameter for it, because the
        ' text never mentions it.
        If CdPessoaUsuaria <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRecebivelCartao <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_RecebivelCartao=@CdRecebivelCartao")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' The ByRef arguments are only read, never assigned. The text produced matches
    ''' _consultarSQLSelect for the same key values.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                           ByRef CdRecebivelCartao As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RecebivelCartao.Cd_AdministradoraCartao,")
        SQL.AppendLine("       RecebivelCartao.Cd_BandeiraCartao,")
        SQL.AppendLine("       RecebivelCartao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RecebivelCartao.Cd_RecebivelCartao,")
        SQL.AppendLine("       RecebivelCartao.Dt_Vencimento,")
        SQL.AppendLine("       RecebivelCartao.Dt_Venda,")
        SQL.AppendLine("       RecebivelCartao.Ic_Atualizar,")
        SQL.AppendLine("       RecebivelCartao.Ic_Sincronizado,")
        SQL.AppendLine("       RecebivelCartao.No_TipoRecebivelCartao,")
        SQL.AppendLine("       RecebivelCartao.Vl_Ajuste,")
        SQL.AppendLine("       RecebivelCartao.Vl_AReceber,")
        SQL.AppendLine("       RecebivelCartao.Vl_Desconto,")
        SQL.AppendLine("       RecebivelCartao.Vl_JurosAntecipacao,")
        SQL.AppendLine("       RecebivelCartao.Vl_Recebido,")
        SQL.AppendLine("       RecebivelCartao.Vl_Saldo,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RecebivelCartao")

        Dim bWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRecebivelCartao <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_RecebivelCartao=@CdRecebivelCartao")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Lists the same data columns as the other selects but leaves out the checksum column. The
    ''' WHERE rules are the same, with 0 meaning no filter.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                            ByRef CdRecebivelCartao As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RecebivelCartao.Cd_AdministradoraCartao,")
        SQL.AppendLine("       RecebivelCartao.Cd_BandeiraCartao,")
        SQL.AppendLine("       RecebivelCartao.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RecebivelCartao.Cd_RecebivelCartao,")
        SQL.AppendLine("       RecebivelCartao.Dt_Vencimento,")
        SQL.AppendLine("       RecebivelCartao.Dt_Venda,")
        SQL.AppendLine("       RecebivelCartao.Ic_Atualizar,")
        SQL.AppendLine("       RecebivelCartao.Ic_Sincronizado,")
        SQL.AppendLine("       RecebivelCartao.No_TipoRecebivelCartao,")
        SQL.AppendLine("       RecebivelCartao.Vl_Ajuste,")
        SQL.AppendLine("       RecebivelCartao.Vl_AReceber,")
        SQL.AppendLine("       RecebivelCartao.Vl_Desconto,")
        SQL.AppendLine("       RecebivelCartao.Vl_JurosAntecipacao,")
        SQL.AppendLine("       RecebivelCartao.Vl_Recebido,")
        SQL.AppendLine("       RecebivelCartao.Vl_Saldo")
        SQL.AppendLine("FROM   RecebivelCartao")

        Dim bWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRecebivelCartao <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_RecebivelCartao=@CdRecebivelCartao")
        End If

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Returns only the checksum column, so a caller can read a row's checksum without fetching its
    ''' data. With both keys at 0 it returns one checksum per row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef CdRecebivelCartao As Integer) As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RecebivelCartao")

        Dim bWhere As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdRecebivelCartao <> 0 Then
            If Not bWhere Then
                SQL.AppendLine("WHERE    ")
                bWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RecebivelCartao.Cd_RecebivelCartao=@CdRecebivelCartao")
        End If

        Return SQL.ToString
    End Function
#End Region

#Region "C.R.U.D"
    ''' <summary>
    ''' Cd_RecebivelCartao is listed among the inserted columns, so the caller supplies the key
    ''' value. All fifteen parameters use the underscore names, not the names the select builders
    ''' use.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO RecebivelCartao")
        SQL.AppendLine("           (Cd_AdministradoraCartao")
        SQL.AppendLine("           ,Cd_BandeiraCartao")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_RecebivelCartao")
        SQL.AppendLine("           ,Dt_Vencimento")
        SQL.AppendLine("           ,Dt_Venda")
        SQL.AppendLine("           ,Ic_Atualizar")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_TipoRecebivelCartao")
        SQL.AppendLine("           ,Vl_Ajuste")
        SQL.AppendLine("           ,Vl_AReceber")
        SQL.AppendLine("           ,Vl_Desconto")
        SQL.AppendLine("           ,Vl_JurosAntecipacao")
        SQL.AppendLine("           ,Vl_Recebido")
        SQL.AppendLine("           ,Vl_Saldo)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_AdministradoraCartao")
        SQL.AppendLine("           ,@Cd_BandeiraCartao")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_RecebivelCartao")
        SQL.AppendLine("           ,@Dt_Vencimento")
        SQL.AppendLine("           ,@Dt_Venda")
        SQL.AppendLine("           ,@Ic_Atualizar")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_TipoRecebivelCartao")
        SQL.AppendLine("           ,@Vl_Ajuste")
        SQL.AppendLine("           ,@Vl_AReceber")
        SQL.AppendLine("           ,@Vl_Desconto")
        SQL.AppendLine("           ,@Vl_JurosAntecipacao")
        SQL.AppendLine("           ,@Vl_Recebido")
        SQL.AppendLine("           ,@Vl_Saldo)")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Neither key appears in SET, so an update never changes a row's identity. Both keys must
    ''' match in WHERE; if no row matches, the statement affects zero rows without raising an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update RecebivelCartao")
        SQL.AppendLine("SET    Cd_AdministradoraCartao = @Cd_AdministradoraCartao")
        SQL.AppendLine("      ,Cd_BandeiraCartao = @Cd_BandeiraCartao")
        SQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        SQL.AppendLine("      ,Dt_Venda = @Dt_Venda")
        SQL.AppendLine("      ,Ic_Atualizar = @Ic_Atualizar")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_TipoRecebivelCartao = @No_TipoRecebivelCartao")
        SQL.AppendLine("      ,Vl_Ajuste = @Vl_Ajuste")
        SQL.AppendLine("      ,Vl_AReceber = @Vl_AReceber")
        SQL.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        SQL.AppendLine("      ,Vl_JurosAntecipacao = @Vl_JurosAntecipacao")
        SQL.AppendLine("      ,Vl_Recebido = @Vl_Recebido")
        SQL.AppendLine("      ,Vl_Saldo = @Vl_Saldo")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_RecebivelCartao = @Cd_RecebivelCartao")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Both keys are required here, unlike the selects. A row is removed only when Cd_PessoaUsuaria
    ''' and Cd_RecebivelCartao both match.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   RecebivelCartao")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_RecebivelCartao = @Cd_RecebivelCartao")

        Return SQL.ToString()
    End Function
#End Region

#Region "SQLs Complexas"
    ''' <summary>
    ''' <para>Passo 1: <see cref="M:BriviLio.Valor.BaixaRecebivelCartaoDAL.ObterRecebimentosEfetuados(System.Int32,System.DateTime,System.DateTime,System.Boolean)"/></para>
    ''' <para>Passo 2: <see cref="M:BriviLio.Valor.RecebivelCartaoDAL.ObterRecebimentos(System.Int32,System.DateTime,System.DateTime,System.Boolean)"/></para>
    ''' </summary>
    Friend Shared Function _conciliacaoRecebimentoSQL() As String
        ' Expects @CdPessoaUsuaria, @DtInicial and @DtFinal. Between includes both ends, so
        ' movements dated on @DtInicial or @DtFinal are counted.
        Dim SQL As New StringBuilder

        'Select para conciliacao
        SQL.AppendLine("--1) Apaga tabela temporária")
        ' Dropping any leftover temp tables first lets the batch run again on the same session,
        ' for example after an earlier run stopped midway, without the SELECT INTO failing because
        ' the table already exists.
        SQL.AppendLine("If object_id('tempdb..#DataComMovimento') is not null")
        SQL.AppendLine("   drop table #DataComMovimento")
        SQL.AppendLine("")
        SQL.AppendLine("If object_id('tempdb..#Recebivel') is not null")
        SQL.AppendLine("   drop table #Recebivel")
        SQL.AppendLine("")
        SQL.AppendLine("If object_id('tempdb..#BaixaRecebivel') is not null")
        SQL.AppendLine("   drop table #BaixaRecebivel")
        SQL.AppendLine("")
        SQL.AppendLine("--2) Obtem o valores dos recebiveis recebidos e não recebidos")
        SQL.AppendLine("SELECT RecebivelCartao.Dt_Vencimento As Dt_Movimento,")
        ' Net receivable per due date is Vl_AReceber minus discount, anticipation interest and
        ' adjustment. Example: 100 - 3 - 2 - 1 = 94 for one receivable; receivables sharing a due
        ' date are summed.
        SQL.AppendLine("         Sum(RecebivelCartao.Vl_AReceber - RecebivelCartao.Vl_Desconto - RecebivelCartao.Vl_JurosAntecipacao - RecebivelCartao.Vl_Ajuste) As Vl_Recebivel,")
        ' A receivable with at least one payment row counts 0 here whatever its Vl_Saldo is. Only
        ' receivables with no payment at all add their Vl_Saldo to the not-received total.
        SQL.AppendLine("         Sum(Case When BaixaRecebivelCartao.Cd_BaixaRecebivelCartao Is NULL Then RecebivelCartao.Vl_Saldo")
        SQL.AppendLine("                  Else 0")
        SQL.AppendLine("             End) As Vl_RecebivelNaoRecebido")
        SQL.AppendLine("INTO     #Recebivel")
        SQL.AppendLine("FROM     RecebivelCartao")
        ' Payments are grouped to one row per receivable so the join cannot repeat a receivable.
        SQL.AppendLine("         LEFT JOIN (SELECT   Cd_PessoaUsuaria, Cd_RecebivelCartao,")
        ' Min is only a presence marker: any non-NULL result means the receivable has some
        ' payment. The smallest id has no other use in the query.
        SQL.AppendLine("                             Min(Cd_BaixaRecebivelCartao) As Cd_BaixaRecebivelCartao")
        SQL.AppendLine("                    FROM     BaixaRecebivelCartao")
        SQL.AppendLine("                    GROUP BY Cd_PessoaUsuaria, Cd_RecebivelCartao) As BaixaRecebivelCartao")
        SQL.AppendLine("                   On BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        SQL.AppendLine("WHERE    RecebivelCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And RecebivelCartao.Dt_Vencimento Between @DtInicial And @DtFinal")
        SQL.AppendLine("GROUP BY RecebivelCartao.Dt_Vencimento")
        ' The order of a temp table filled by SELECT INTO is not relied on later; the ordering of
        ' the output comes only from step 6.
        SQL.AppendLine("ORDER BY 1")
        SQL.AppendLine("")
        SQL.AppendLine("--3) Obterm os recebimento sem recebível")
        ' Step 3 collects only payments whose Cd_RecebivelCartao is NULL, summed per receipt date
        ' within the same person and date range. Payments linked to a receivable are counted
        ' through step 2 instead.
        SQL.AppendLine("SELECT BaixaRecebivelCartao.Dt_Recebimento As Dt_Movimento,")
        SQL.AppendLine("         Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_RecebimentoSemRecebivel")
        SQL.AppendLine("INTO     #BaixaRecebivel")
        SQL.AppendLine("FROM     BaixaRecebivelCartao")
        SQL.AppendLine("WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And BaixaRecebivelCartao.Dt_Recebimento Between @DtInicial And @DtFinal")
        SQL.AppendLine("         And BaixaRecebivelCartao.Cd_RecebivelCartao Is NULL")
        SQL.AppendLine("GROUP BY BaixaRecebivelCartao.Dt_Recebimento")
        SQL.AppendLine("")
        SQL.AppendLine("--4) Cria as datas com movimento")
        SQL.AppendLine("CREATE Table #DataComMovimento (Dt_Movimento Date NULL)")
        SQL.AppendLine("")
        SQL.AppendLine("--5) Guarda em tabela temporária, todas as datas com movimento")
        ' Dates copied from #Recebivel are already distinct, because step 2 grouped by due date.
        SQL.AppendLine("INSERT INTO #DataComMovimento")
        SQL.AppendLine("SELECT Dt_Movimento")
        SQL.AppendLine("FROM   #Recebivel")
        SQL.AppendLine("")
        ' The anti-join adds only payment dates not already present, so each date appears once and
        ' the final joins cannot duplicate rows. Example: receivables due on the 1st and 3rd plus
        ' unlinked payments on the 3rd and 5th leave 1, 3 and 5.
        SQL.AppendLine("INSERT INTO #DataComMovimento")
        SQL.AppendLine("SELECT #BaixaRecebivel.Dt_Movimento")
        SQL.AppendLine("FROM   #BaixaRecebivel")
        SQL.AppendLine("       LEFT JOIN #DataComMovimento On #DataComMovimento.Dt_Movimento = #BaixaRecebivel.Dt_Movimento")
        SQL.AppendLine("WHERE  #DataComMovimento.Dt_Movimento Is NULL")
        SQL.AppendLine("")
        SQL.AppendLine("--6) Prepara a query final")
        ' Each output row is one movement date, with its day of the month in No_Dia. IsNull turns
        ' a side with no data into 0. Example: a date with only unlinked payments gives
        ' Vl_Recebivel 0, Vl_RecebivelNaoRecebido 0 and Vl_RecebimentoSemRecebivel equal to that
        ' day's payment sum.
        SQL.AppendLine("SELECT   #DataComMovimento.Dt_Movimento,")
        SQL.AppendLine("         DATEPART(DAY, #DataComMovimento.Dt_Movimento) as No_Dia,")
        SQL.AppendLine("         IsNull(#Recebivel.Vl_Recebivel,0) As Vl_Recebivel,")
        SQL.AppendLine("         IsNull(#Recebivel.Vl_RecebivelNaoRecebido,0) As Vl_RecebivelNaoRecebido,")
        SQL.AppendLine("         IsNull(#BaixaRecebivel.Vl_RecebimentoSemRecebivel,0) As Vl_RecebimentoSemRecebivel")
        SQL.AppendLine("FROM     #DataComMovimento")
        SQL.AppendLine("         LEFT JOIN #Recebivel On #Recebivel.Dt_Movimento = #DataComMovimento.Dt_Movimento")
        SQL.AppendLine("         left JOIN #BaixaRecebivel On #BaixaRecebivel.Dt_Movimento = #DataComMovimento.Dt_Movimento")
        SQL.AppendLine("ORDER BY Dt_Movimento")
        SQL.AppendLine("")
        SQL.AppendLine("--7) Apaga tabela temporária")
        ' Dropping the temp tables again after the final SELECT keeps them from staying on the
        ' session until the connection closes. The final result set has already been produced by
        ' then.
        SQL.AppendLine("If object_id('tempdb..#DataComMovimento') is not null")
        SQL.AppendLine("   drop table #DataComMovimento")
        SQL.AppendLine("")
        SQL.AppendLine("If object_id('tempdb..#Recebivel') is not null")
        SQL.AppendLine("   drop table #Recebivel")
        SQL.AppendLine("")
        SQL.AppendLine("If object_id('tempdb..#BaixaRecebivel') is not null")
        SQL.AppendLine("   drop table #BaixaRecebivel")

        Return SQL.ToString
    End Function
#End Region

End Class
