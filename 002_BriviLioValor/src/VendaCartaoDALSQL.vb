' Builds the SQL text for card sales (VendaCartao) and returns it as strings, with no database
' access of its own. A caller runs each text with matching parameters: a new code from the
' sequence table, optional-filter reads that join the card brand, an existence read, insert,
' update and delete by the key pair Cd_PessoaUsuaria plus Cd_VendaCartao, and per-row and
' per-table checksum maintenance. The read filters share one pattern: a zero argument drops its
' condition, and a flag decides whether each condition opens with WHERE or joins with And. A
' separate batch reconciles card totals per day across cash receipts, card closings and electronic
' statements.
Imports System.Text

Friend Class VendaCartaoDALSQL


#Region " Declarações "
#End Region

#Region " Consultar "

#Region " SQL"

    ''' <summary>
    ''' Returns a two-statement batch. It first reads the current counter for Cd_VendaCartao, then
    ''' increments it, so the value returned is the one from before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        ' Joins the counter and No_BD as text, then converts the result to integer. For example,
        ' counter 123 and No_BD 7 give "1237", which becomes 1237. If the joined digits exceed the
        ' integer range, the conversion raises an error. The tables are listed with no join
        ' condition, so one row comes back for each Parametro row.
        mcSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        mcSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        mcSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_VendaCartao'")
        ' Runs after the SELECT in the same batch, so the next call reads a counter one higher.
        ' Swapping the two statements would hand out codes starting one higher.
        mcSQL.AppendLine("UPDATE SequenciadorGeral ")
        mcSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        mcSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_VendaCartao'")
        Return mcSQL.ToString()
    End Function

#End Region

#End Region

#Region " ConsultarTodosFiltrado "

#Region " SQL"

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdVendaCartao As Int32 = 0) As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("SELECT ")
        mcSQL.AppendLine("       VendaCartao.Cd_PessoaUsuaria,")
        mcSQL.AppendLine("       VendaCartao.Cd_VendaCartao,")
        mcSQL.AppendLine("       VendaCartao.Cd_BandeiraCartao,")
        mcSQL.AppendLine("       VendaCartao.Cd_ContaAReceber,")
        mcSQL.AppendLine("       VendaCartao.Dt_Fechamento,")
        mcSQL.AppendLine("       VendaCartao.Dt_Vencimento,")
        mcSQL.AppendLine("       VendaCartao.Ic_Fechada,")
        mcSQL.AppendLine("       VendaCartao.Ic_Sincronizado,")
        mcSQL.AppendLine("       VendaCartao.No_Parcela,")
        mcSQL.AppendLine("       VendaCartao.No_Recebimento,")
        mcSQL.AppendLine("       VendaCartao.Vl_VendaCartao,")
        mcSQL.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        ' BINARY_CHECKSUM(*) covers every column of both joined tables for the row.
        ' _obterSQLSelect and _obterNoCheckSumSQLSelect use the same FROM and join, so their
        ' values for the same row and data are comparable.
        mcSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mcSQL.AppendLine("FROM   VendaCartao")
        ' The INNER JOIN drops any sale whose Cd_BandeiraCartao has no row in BandeiraCartao.
        mcSQL.AppendLine("       INNER JOIN BandeiraCartao On BandeiraCartao.Cd_BandeiraCartao = VendaCartao.Cd_BandeiraCartao")
        ' Starts False. It is set when the first condition writes WHERE, so every later condition
        ' is prefixed with And instead. This keeps the text valid for any mix of zero and non-zero
        ' filters.
        Dim mcOndeJaFoiUsado As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            ' Only the parameter name is emitted, never the value. The caller must add
            ' @CdPessoaUsuaria whenever this argument is non-zero.
            mcSQL.AppendLine("VendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Same rule as above for the second key. If it is the only non-zero argument, it gets the
        ' WHERE.
        If CdVendaCartao <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            mcSQL.AppendLine("VendaCartao.Cd_VendaCartao=@CdVendaCartao")
        End If
        Return mcSQL.ToString()
    End Function

#End Region

#End Region

#Region " Obter "

#Region " SQL "

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, including the brand join and No_CheckSum. The
    ''' arguments are ByRef but are only read. To limit the result to one sale, both must be
    ''' non-zero.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("SELECT ")
        mcSQL.AppendLine("       VendaCartao.Cd_PessoaUsuaria,")
        mcSQL.AppendLine("       VendaCartao.Cd_VendaCartao,")
        mcSQL.AppendLine("       VendaCartao.Cd_BandeiraCartao,")
        mcSQL.AppendLine("       VendaCartao.Cd_ContaAReceber,")
        mcSQL.AppendLine("       VendaCartao.Dt_Fechamento,")
        mcSQL.AppendLine("       VendaCartao.Dt_Vencimento,")
        mcSQL.AppendLine("       VendaCartao.Ic_Fechada,")
        mcSQL.AppendLine("       VendaCartao.Ic_Sincronizado,")
        mcSQL.AppendLine("       VendaCartao.No_Parcela,")
        mcSQL.AppendLine("       VendaCartao.No_Recebimento,")
        mcSQL.AppendLine("       VendaCartao.Vl_VendaCartao,")
        mcSQL.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        mcSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mcSQL.AppendLine("FROM   VendaCartao")
        mcSQL.AppendLine("       INNER JOIN BandeiraCartao On BandeiraCartao.Cd_BandeiraCartao = VendaCartao.Cd_BandeiraCartao")
        Dim mcOndeJaFoiUsado As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            mcSQL.AppendLine("VendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdVendaCartao <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            mcSQL.AppendLine("VendaCartao.Cd_VendaCartao=@CdVendaCartao")
        End If
        Return mcSQL.ToString()
    End Function

#End Region

#End Region

#Region " Existe "

#Region " SQL "

    ''' <summary>
    ''' Lists only VendaCartao columns and has no brand join, so a sale counts as existing even when
    ''' its brand row is missing. There is also no checksum column. If both arguments are zero, the
    ''' text matches every row in the table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("SELECT ")
        mcSQL.AppendLine("       VendaCartao.Cd_PessoaUsuaria,")
        mcSQL.AppendLine("       VendaCartao.Cd_BandeiraCartao,")
        mcSQL.AppendLine("       VendaCartao.Cd_ContaAReceber,")
        mcSQL.AppendLine("       VendaCartao.Cd_VendaCartao,")
        mcSQL.AppendLine("       VendaCartao.Dt_Fechamento,")
        mcSQL.AppendLine("       VendaCartao.Dt_Vencimento,")
        mcSQL.AppendLine("       VendaCartao.Ic_Fechada,")
        mcSQL.AppendLine("       VendaCartao.Ic_Sincronizado,")
        mcSQL.AppendLine("       VendaCartao.No_Parcela,")
        mcSQL.AppendLine("       VendaCartao.No_Recebimento,")
        mcSQL.AppendLine("       VendaCartao.Vl_VendaCartao")
        ' Without the join, this FROM reads VendaCartao alone, which is why the column list above
        ' has no Nm_BandeiraCartao.
        mcSQL.AppendLine("FROM   VendaCartao")
        Dim mcOndeJaFoiUsado As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            mcSQL.AppendLine("VendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdVendaCartao <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            mcSQL.AppendLine("VendaCartao.Cd_VendaCartao=@CdVendaCartao")
        End If
        Return mcSQL.ToString()
    End Function

#End Region

#End Region

#Region " ObterNoCheckSum "

#Region " SQL "

    ''' <summary>
    ''' Returns only the checksum, computed over the same joined row as the read queries. The caller
    ''' can compare it with No_CheckSum from an earlier read: a different value means some column in
    ''' either table changed for that row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef CdVendaCartao As Int32) As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("SELECT ")
        mcSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        mcSQL.AppendLine("FROM   VendaCartao")
        mcSQL.AppendLine("       INNER JOIN BandeiraCartao On BandeiraCartao.Cd_BandeiraCartao = VendaCartao.Cd_BandeiraCartao")
        ' Same WHERE/And construction as the other reads. A zero argument leaves its key out,
        ' which can return one checksum per matching row instead of one.
        Dim mcOndeJaFoiUsado As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            mcSQL.AppendLine("VendaCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdVendaCartao <> 0 Then
            If Not mcOndeJaFoiUsado Then
                mcSQL.AppendLine("WHERE    ")
                mcOndeJaFoiUsado = True
            Else
                mcSQL.AppendLine("         And ")
            End If
            mcSQL.AppendLine("VendaCartao.Cd_VendaCartao=@CdVendaCartao")
        End If
        Return mcSQL.ToString()
    End Function

#End Region

#End Region

#Region " Inserir "

#Region " SQL "

    ''' <summary>
    ''' Inserts all eleven columns, including the key pair. Cd_VendaCartao must be supplied by the
    ''' caller because nothing here generates it. No_CheckSumPAF is not set by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("INSERT INTO VendaCartao")
        mcSQL.AppendLine("           (Cd_BandeiraCartao")
        mcSQL.AppendLine("           ,Cd_ContaAReceber")
        mcSQL.AppendLine("           ,Cd_PessoaUsuaria")
        ' Both key columns come from parameters, so the insert fails if the pair already exists,
        ' as long as the table enforces that key.
        mcSQL.AppendLine("           ,Cd_VendaCartao")
        mcSQL.AppendLine("           ,Dt_Fechamento")
        mcSQL.AppendLine("           ,Dt_Vencimento")
        mcSQL.AppendLine("           ,Ic_Fechada")
        mcSQL.AppendLine("           ,Ic_Sincronizado")
        mcSQL.AppendLine("           ,No_Parcela")
        mcSQL.AppendLine("           ,No_Recebimento")
        mcSQL.AppendLine("           ,Vl_VendaCartao)")
        mcSQL.AppendLine("VALUES")
        mcSQL.AppendLine("           (@Cd_BandeiraCartao")
        mcSQL.AppendLine("           ,@Cd_ContaAReceber")
        mcSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        mcSQL.AppendLine("           ,@Cd_VendaCartao")
        mcSQL.AppendLine("           ,@Dt_Fechamento")
        mcSQL.AppendLine("           ,@Dt_Vencimento")
        mcSQL.AppendLine("           ,@Ic_Fechada")
        mcSQL.AppendLine("           ,@Ic_Sincronizado")
        mcSQL.AppendLine("           ,@No_Parcela")
        mcSQL.AppendLine("           ,@No_Recebimento")
        mcSQL.AppendLine("           ,@Vl_VendaCartao)")
        Return mcSQL.ToString()
    End Function

#End Region

#End Region

#Region " Alterar "

#Region " SQL "

    ''' <summary>
    ''' Rewrites the nine non-key columns of the single row named by the key pair. The key itself
    ''' cannot be changed through this text.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("Update VendaCartao")
        ' No_CheckSumPAF is not in the SET list. After this update, the record check in
        ' _selectValidarCheckSumDeRegistroPAFSQL gives a non-zero difference until
        ' _selectUpDateCheckSumDeRegistroPAFSQL runs for the same key.
        mcSQL.AppendLine("SET    Cd_BandeiraCartao = @Cd_BandeiraCartao")
        mcSQL.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        mcSQL.AppendLine("      ,Dt_Fechamento = @Dt_Fechamento")
        mcSQL.AppendLine("      ,Dt_Vencimento = @Dt_Vencimento")
        mcSQL.AppendLine("      ,Ic_Fechada = @Ic_Fechada")
        mcSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        mcSQL.AppendLine("      ,No_Parcela = @No_Parcela")
        mcSQL.AppendLine("      ,No_Recebimento = @No_Recebimento")
        mcSQL.AppendLine("      ,Vl_VendaCartao = @Vl_VendaCartao")
        ' If no row matches the key pair, the update changes nothing and raises no error. The
        ' caller has to check the affected-row count.
        mcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mcSQL.AppendLine("       And Cd_VendaCartao = @Cd_VendaCartao")
        Return mcSQL.ToString()
    End Function

#End Region

#End Region

#Region " Deletar "

#Region " SQL "

    ''' <summary>
    ''' Deletes by the full key pair, so at most one sale per pair is removed. The table-level count
    ''' stored in CheckSumTabela is not updated here.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        'Monta textos SQL
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("DELETE ")
        mcSQL.AppendLine("FROM   VendaCartao")
        mcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mcSQL.AppendLine("       And Cd_VendaCartao = @Cd_VendaCartao")
        Return mcSQL.ToString()
    End Function

#End Region

#End Region


#Region " Sincronizar DownLoad "

#End Region

#Region " PAF "
    ''' <summary>
    ''' Stores a per-row checksum of the nine non-key columns, with a constant literal mixed in as
    ''' the first argument to BINARY_CHECKSUM. Run it after each insert or update of the row so the
    ''' stored value matches the current data.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim mcSQL As New StringBuilder
        mcSQL.AppendLine("Update VendaCartao")
        ' The argument list, literal included, must stay identical to the one in
        ' _selectValidarCheckSumDeRegistroPAFSQL. Any difference in order or content makes every
        ' row fail validation.
        mcSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_BandeiraCartao")
        mcSQL.AppendLine("      ,Cd_ContaAReceber")
        mcSQL.AppendLine("      ,Dt_Fechamento")
        mcSQL.AppendLine("      ,Dt_Vencimento")
        mcSQL.AppendLine("      ,Ic_Fechada")
        mcSQL.AppendLine("      ,Ic_Sincronizado")
        mcSQL.AppendLine("      ,No_Parcela")
        mcSQL.AppendLine("      ,No_Recebimento")
        mcSQL.AppendLine("      ,Vl_VendaCartao)")
        ' Limits the recomputation to one row. Both key parameters are required.
        mcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mcSQL.AppendLine("       And Cd_VendaCartao = @Cd_VendaCartao")
        Return mcSQL.ToString()
    End Function

    ''' <summary>
    ''' Stores the current row count of VendaCartao as the table's reference value. It updates only
    ''' an existing CheckSumTabela row named 'VendaCartao', so if that row is missing, nothing is
    ''' stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim mcSQL As New StringBuilder

        mcSQL.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) is never NULL, so the IsNull wrapper returns the count unchanged, and an empty
        ' table gives 0.
        mcSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM VendaCartao)")
        mcSQL.AppendLine("WHERE  Nm_Tabela = 'VendaCartao'")
        Return mcSQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count, which is 0 when they agree. For
    ''' example, 12 rows with 11 stored gives 1, and 10 rows with 11 stored gives -1.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim mcSQL As New StringBuilder

        ' If CheckSumTabela has no 'VendaCartao' row, the subquery yields NULL and so does the
        ' difference. If it has more than one such row, the subquery raises an error.
        mcSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        mcSQL.AppendLine("                             FROM   CheckSumTabela")
        mcSQL.AppendLine("                            WHERE  Nm_Tabela = 'VendaCartao') As Qt_DiferencaCheckSum")
        mcSQL.AppendLine("FROM VendaCartao")
        Return mcSQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the stored per-row checksum minus a fresh one built from the same literal and
    ''' columns. The result is 0 when the row is unchanged since the last stored value, and NULL if
    ''' nothing was ever stored. A key with no row returns no result row at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim mcSQL As New StringBuilder
        ' The literal and column order match _selectUpDateCheckSumDeRegistroPAFSQL. Both lists
        ' must change together.
        mcSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_BandeiraCartao")
        mcSQL.AppendLine("      ,Cd_ContaAReceber")
        mcSQL.AppendLine("      ,Dt_Fechamento")
        mcSQL.AppendLine("      ,Dt_Vencimento")
        mcSQL.AppendLine("      ,Ic_Fechada")
        mcSQL.AppendLine("      ,Ic_Sincronizado")
        mcSQL.AppendLine("      ,No_Parcela")
        mcSQL.AppendLine("      ,No_Recebimento")
        mcSQL.AppendLine("      ,Vl_VendaCartao)")
        mcSQL.AppendLine("FROM   VendaCartao")
        mcSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        mcSQL.AppendLine("       And Cd_VendaCartao = @Cd_VendaCartao")
        Return mcSQL.ToString()
    End Function


#End Region

#Region " Conciliação "

    Friend Shared Function _conciliacaoVendaCartaoSQL() As String
        ''Monta textos SQL
        Dim mcSQL As New StringBuilder

        ' Holds the week number of @DtInicial, which anchors the grid position computed below.
        mcSQL.AppendLine("DECLARE @No_Semana As integer")
        mcSQL.AppendLine("--1) Salva em tabela temporário, quais dias houveram movimento")
        mcSQL.AppendLine("")
        mcSQL.AppendLine("--1.1) Apaga Table temporário se existir")
        ' Drops a #DiaComMovimento left by an earlier run on the same connection. Without this,
        ' the CREATE TABLE that follows would fail on the second call.
        mcSQL.AppendLine("if object_id('tempdb..#DiaComMovimento') is not null")
        mcSQL.AppendLine("   drop table #DiaComMovimento")
        mcSQL.AppendLine("")
        mcSQL.AppendLine("--1.2) Cria a tabela temporária")
        mcSQL.AppendLine("CREATE TABLE #DiaComMovimento (Dt_Movimento Date NOT NULL)")
        mcSQL.AppendLine("")
        mcSQL.AppendLine("--1.3) Incluir dados em tabela temporária")
        ' The three SELECTs are combined with UNION, which removes duplicates. A date found in
        ' more than one source appears once, so the final query returns one row per date.
        mcSQL.AppendLine("INSERT INTO #DiaComMovimento")
        mcSQL.AppendLine("--1.3.1 Data em que houve caixa")
        ' For cash receipts, the activity date is the register's opening date (Caixa.Dt_Abertura),
        ' converted to a date, not the receipt's own time.
        mcSQL.AppendLine("SELECT   Distinct Convert(Date,Caixa.Dt_Abertura) As Dt_Movimento")
        mcSQL.AppendLine("FROM     Recebimento")
        ' The LEFT JOIN keeps receipts with no TEF transaction. IsNull below turns their missing
        ' network name into an empty string, so they pass the exclusion test.
        mcSQL.AppendLine("         LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        mcSQL.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        mcSQL.AppendLine("         INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        mcSQL.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        ' These INNER JOINs drop any receipt whose register, employee, receipt type, brand or card
        ' administrator has no matching row.
        mcSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        mcSQL.AppendLine("         INNER JOIN Pessoa As PessoaAdministradora ON PessoaAdministradora.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao ")
        mcSQL.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' BETWEEN includes both ends. The range is applied to the full opening date and time,
        ' before it is converted to a date.
        mcSQL.AppendLine("         And Caixa.Dt_Abertura Between @DtInicial And @DtFinal")
        ' Excludes only receipts whose TEF network name equals this literal. The same test is
        ' repeated in the per-day sum, so the dates and the totals select the same receipts.
        mcSQL.AppendLine("         And IsNull(TransacaoTEF.Nm_Rede,'') <> 'CALU'")
        mcSQL.AppendLine("UNION ")
        mcSQL.AppendLine(" --1.3.2 Data em que houve fechamento cartão")
        ' The column alias here has no effect: with UNION, the temp table columns and the result
        ' names come from the first SELECT.
        mcSQL.AppendLine("SELECT   Distinct Convert(Date,FechamentoCartao.Dt_FechamentoCartao) As Dt_Mpvimento")
        mcSQL.AppendLine("FROM     FechamentoCartao")
        mcSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        mcSQL.AppendLine("         INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        mcSQL.AppendLine("         INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        mcSQL.AppendLine("                    And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        mcSQL.AppendLine("         INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And BandeiraCartao.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        mcSQL.AppendLine("         LEFT  JOIN BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BandeiraCartao.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        mcSQL.AppendLine("         LEFT  JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        mcSQL.AppendLine("                    And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        mcSQL.AppendLine("WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        mcSQL.AppendLine("         And FechamentoCartao.Dt_FechamentoCartao Between @DtInicial And @DtFinal")
        ' Counts a card closing only on or before the EDI start date of its brand's contract. When
        ' there is no contract, IsNull compares the date with itself and the closing always
        ' counts.
        mcSQL.AppendLine("         And FechamentoCartao.Dt_FechamentoCartao <= IsNull(ContratoEDI.Dt_InicioUtilizacaoEDI,FechamentoCartao.Dt_FechamentoCartao)")
        mcSQL.AppendLine("UNION")
        mcSQL.AppendLine("--1.3.3 Data em que houve Extrato Eletrônico")
        ' Statement summaries take over from the EDI start date onward. On the start date itself,
        ' both this source and the card closings can contribute.
        mcSQL.AppendLine("SELECT   Distinct Convert(Date,ResumoEletronicoCartaoEDI.Dt_ResumoVenda) As Dt_Movimento")
        mcSQL.AppendLine("FROM     ResumoEletronicoCartaoEDI")
        mcSQL.AppendLine("         INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                    And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        mcSQL.AppendLine("                    And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        mcSQL.AppendLine("         LEFT  JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI")
        mcSQL.AppendLine("         LEFT  JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI")
        mcSQL.AppendLine("WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        mcSQL.AppendLine("         And ResumoEletronicoCartaoEDI.Dt_ResumoVenda Between @DtInicial And @DtFinal")
        ' Only summaries of type 1 count, with the same restriction repeated in the per-day sum.
        mcSQL.AppendLine("         And ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 1")
        mcSQL.AppendLine("         And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= IsNull(ContratoEDI.Dt_InicioUtilizacaoEDI,ResumoEletronicoCartaoEDI.Dt_ResumoVenda)")
        ' A NULL duplicate flag is treated as 0, so only rows explicitly flagged as duplicates are
        ' left out.
        mcSQL.AppendLine("         And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        mcSQL.AppendLine("")
        mcSQL.AppendLine("--2 - Obtém a semana para data inicial")
        ' The anchor week is taken from @DtInicial. The first week of the range is therefore row 1
        ' of the grid, whether or not that date itself had activity.
        mcSQL.AppendLine("SELECT @No_Semana = Datepart(week,@DtInicial)")
        mcSQL.AppendLine("")
        mcSQL.AppendLine("--2 Consulta os valores para cada dia")
        ' Tens give the week offset from the start, and units give the weekday. For example, with
        ' @DtInicial in week 10, a date in week 11 on weekday 3 gives ((11+1-10)*10)+3 = 23, and a
        ' date in week 10 on weekday 5 gives 15. Both DATEPART values follow the session's
        ' DATEFIRST setting.
        mcSQL.AppendLine("SELECT    ((Datepart(week,Dt_Movimento) + 1 - @No_Semana) * 10) + Datepart(weekday,Dt_Movimento) As No_Posicao,")
        mcSQL.AppendLine("          Datepart(day,Dt_Movimento) As No_Dia,")
        mcSQL.AppendLine("          -- Recebimento cartões pelos caixas")
        ' A correlated subquery sums receipts for the outer row's date. IsNull turns a day with no
        ' receipts into 0 instead of NULL, so a day found only through another source shows 0
        ' here.
        mcSQL.AppendLine("          IsNull((SELECT   SUM(Recebimento.Vl_Recebimento) As Vl_Recebimento")
        mcSQL.AppendLine("                  FROM     Recebimento")
        mcSQL.AppendLine("                           LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        mcSQL.AppendLine("                           INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        mcSQL.AppendLine("                           INNER JOIN BandeiraCartao On BandeiraCartao.Cd_PessoaUsuaria = TipoRecebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And BandeiraCartao.Cd_BandeiraCartao = TipoRecebimento.Cd_BandeiraCartao")
        mcSQL.AppendLine("                           INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And Caixa.Cd_Caixa = Recebimento.Cd_Caixa")
        mcSQL.AppendLine("                           INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        mcSQL.AppendLine("                           INNER JOIN Pessoa As PessoaAdministradora ON PessoaAdministradora.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao ")
        mcSQL.AppendLine("                  WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The comparison is made on the date part of the opening time, so every register opened
        ' that day contributes, regardless of the hour.
        mcSQL.AppendLine("                           And Convert(Date,Caixa.Dt_Abertura) = #DiaComMovimento.Dt_Movimento")
        mcSQL.AppendLine("                           And IsNull(TransacaoTEF.Nm_Rede,'') <> 'CALU'),0) As Vl_SomaRecebimentoCartaoNosCaixa,")
        mcSQL.AppendLine("          -- Fechamento cartão")
        ' Sums the sale value of the closing installments on the outer row's date, applying the
        ' same EDI cutoff as the date collection above.
        mcSQL.AppendLine("          IsNull((SELECT   Sum(ParcelaFechamentoCartaoBandeira.Vl_Venda)")
        mcSQL.AppendLine("                  FROM     FechamentoCartao")
        mcSQL.AppendLine("                           INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        mcSQL.AppendLine("                           INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        mcSQL.AppendLine("                           INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        mcSQL.AppendLine("                                      And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        mcSQL.AppendLine("                           INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And BandeiraCartao.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        mcSQL.AppendLine("                           LEFT  JOIN BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BandeiraCartao.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        mcSQL.AppendLine("                           LEFT  JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        mcSQL.AppendLine("                                      And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        mcSQL.AppendLine("                  WHERE    FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        mcSQL.AppendLine("                           And FechamentoCartao.Dt_FechamentoCartao = #DiaComMovimento.Dt_Movimento")
        ' The closing date is compared to the temp table's Date column without a conversion, so
        ' only closings whose value matches that date exactly are summed.
        mcSQL.AppendLine("                           And FechamentoCartao.Dt_FechamentoCartao <= IsNull(ContratoEDI.Dt_InicioUtilizacaoEDI,FechamentoCartao.Dt_FechamentoCartao)),0) As Vl_SomaFechamentoCartao,")
        mcSQL.AppendLine("          -- Extrato Eletrônico")
        ' Sums the gross value of type-1, non-duplicate summaries on the outer row's date, from
        ' the EDI start date onward. For example, a day with 150.00 in receipts and no closings or
        ' summaries returns 150.00, 0 and 0.
        mcSQL.AppendLine("          IsNull((SELECT   Sum(ResumoEletronicoCartaoEDI.Vl_Bruto) As Vl_Bruto")
        mcSQL.AppendLine("                  FROM     ResumoEletronicoCartaoEDI")
        mcSQL.AppendLine("                           INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        mcSQL.AppendLine("                                      And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        mcSQL.AppendLine("                                      And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        mcSQL.AppendLine("                           LEFT  JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI")
        mcSQL.AppendLine("                           LEFT  JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI")
        mcSQL.AppendLine("                  WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        mcSQL.AppendLine("                           And ResumoEletronicoCartaoEDI.Dt_ResumoVenda = #DiaComMovimento.Dt_Movimento")
        mcSQL.AppendLine("                           And ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 1")
        mcSQL.AppendLine("                           And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= IsNull(ContratoEDI.Dt_InicioUtilizacaoEDI,ResumoEletronicoCartaoEDI.Dt_ResumoVenda)")
        mcSQL.AppendLine("                           And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0),0) As Vl_SomaExtratoEletronico")
        ' Reads from the temp table, so the result has exactly one row per collected date and no
        ' rows for dates without activity.
        mcSQL.AppendLine("FROM      #DiaComMovimento")
        ' Rows come back in date order, and each row's No_Posicao places it in the weekly grid.
        mcSQL.AppendLine("ORDER  BY Dt_Movimento")
        mcSQL.AppendLine("")
        Return mcSQL.ToString()

    End Function

#End Region

End Class
