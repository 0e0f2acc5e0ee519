''' <summary>
''' Builds SQL Server command text for the LanContaGerencial table and returns it as strings.
''' Nothing here opens a connection or runs anything, so the caller executes each string and binds
''' every @-named parameter it contains. The single-entry read, check, insert, update and delete
''' texts all identify an entry by Cd_ContaGerencial, Cd_PessoaUsuaria and No_Lancamento. The SELECT
''' builders name those parameters without underscores and the write builders with them. Two long
''' batches generate entries, one for a user's daily closing over a date range and one for a single
''' receivable; both stage rows in a session temp table and number them from SequenciadorGeral.
''' </summary>
Friend Class LanContaGerencialDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New Text.StringBuilder

        Return sql.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdContaGerencial As Int32 = 0,
                                               Optional CdPessoaUsuaria As Int32 = 0,
                                               Optional NoLancamento As Int32 = 0) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LanContaGerencial.Cd_PessoaUsuaria,")
        sql.AppendLine("       LanContaGerencial.Cd_Caixa,")
        sql.AppendLine("       LanContaGerencial.Cd_CentroDeResultado,")
        sql.AppendLine("       LanContaGerencial.Cd_ConBan,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaAReceber,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaDRE,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaGerencial,")
        sql.AppendLine("       LanContaGerencial.Cd_DepositoCCBancaria,")
        sql.AppendLine("       LanContaGerencial.Cd_Devolucao,")
        sql.AppendLine("       LanContaGerencial.Cd_Emprestimo,")
        sql.AppendLine("       LanContaGerencial.Cd_Pagamento,")
        sql.AppendLine("       LanContaGerencial.Cd_Pessoa,")
        sql.AppendLine("       LanContaGerencial.Cd_ProcessoContaGerencial,")
        sql.AppendLine("       LanContaGerencial.Cd_Produto,")
        sql.AppendLine("       LanContaGerencial.Cd_ResgateDeCheque,")
        sql.AppendLine("       LanContaGerencial.Cd_SequencialNota,")
        sql.AppendLine("       LanContaGerencial.Cd_TransferenciaBanco,")
        sql.AppendLine("       LanContaGerencial.Dt_Lancamento,")
        sql.AppendLine("       LanContaGerencial.Fl_IncluidoPorFecDiario,")
        sql.AppendLine("       LanContaGerencial.Ic_Sincronizado,")
        sql.AppendLine("       LanContaGerencial.Nm_Historico,")
        sql.AppendLine("       LanContaGerencial.No_ContasAPagar,")
        sql.AppendLine("       LanContaGerencial.No_Despesa,")
        sql.AppendLine("       LanContaGerencial.No_Entrada,")
        sql.AppendLine("       LanContaGerencial.No_LaCcBancariaChequeTroco,")
        sql.AppendLine("       LanContaGerencial.No_Lancamento,")
        sql.AppendLine("       LanContaGerencial.No_LoteChequeTroco,")
        sql.AppendLine("       LanContaGerencial.No_LoteLanContaGerencial,")
        sql.AppendLine("       LanContaGerencial.No_OrdemLancFecDiario,")
        sql.AppendLine("       LanContaGerencial.No_Recebimento,")
        sql.AppendLine("       LanContaGerencial.No_Receita,")
        sql.AppendLine("       LanContaGerencial.No_SaqueConBan,")
        sql.AppendLine("       LanContaGerencial.Vl_Lancamento,")
        sql.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")
        ' BINARY_CHECKSUM(*) hashes all columns of the joined row, so the value changes when any
        ' column of either table changes. _obterNoCheckSumSQLSelect emits the same expression over
        ' the same join and filters, which lets a caller compare a checksum read here with a fresh
        ' one.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LanContaGerencial")
        ' The INNER JOIN keeps only entries whose Cd_CentroDeResultado exists in
        ' CentroDeResultado. An entry without a match is not returned here, while
        ' _existeSQLSelect, which has no join, still finds it.
        sql.AppendLine("       INNER JOIN CentroDeResultado On CentroDeResultado.Cd_CentroDeResultado = LanContaGerencial.Cd_CentroDeResultado")
        ' Where starts False and flips on the first emitted term, so the first term gets 'WHERE'
        ' and each later one 'And'. Example: (0, 5, 7) emits WHERE, the Cd_PessoaUsuaria term,
        ' And, then the No_Lancamento term. (0, 0, 0) emits no WHERE at all.
        Dim Where As Boolean

        If CdContaGerencial <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Each keyword and each term sit on separate lines, which SQL accepts because line
            ' breaks are whitespace. These parameter names have no underscore, unlike
            ' @Cd_ContaGerencial in the insert, update and delete texts, so one parameter set
            ' cannot serve both kinds of statement.
            sql.AppendLine("LanContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLancamento <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.No_Lancamento=@NoLancamento")
        End If
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but all three keys are required arguments.
    ''' The ByRef arguments are only read and never assigned, so the caller's variables come back
    ''' unchanged. Zero still drops a term rather than matching zero, so only a full nonzero key
    ''' narrows the result to that key.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdContaGerencial As Int32,
                                           ByRef CdPessoaUsuaria As Int32,
                                           ByRef NoLancamento As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LanContaGerencial.Cd_PessoaUsuaria,")
        sql.AppendLine("       LanContaGerencial.Cd_Caixa,")
        sql.AppendLine("       LanContaGerencial.Cd_CentroDeResultado,")
        sql.AppendLine("       LanContaGerencial.Cd_ConBan,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaAReceber,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaDRE,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaGerencial,")
        sql.AppendLine("       LanContaGerencial.Cd_DepositoCCBancaria,")
        sql.AppendLine("       LanContaGerencial.Cd_Devolucao,")
        sql.AppendLine("       LanContaGerencial.Cd_Emprestimo,")
        sql.AppendLine("       LanContaGerencial.Cd_Pagamento,")
        sql.AppendLine("       LanContaGerencial.Cd_Pessoa,")
        sql.AppendLine("       LanContaGerencial.Cd_ProcessoContaGerencial,")
        sql.AppendLine("       LanContaGerencial.Cd_Produto,")
        sql.AppendLine("       LanContaGerencial.Cd_ResgateDeCheque,")
        sql.AppendLine("       LanContaGerencial.Cd_SequencialNota,")
        sql.AppendLine("       LanContaGerencial.Cd_TransferenciaBanco,")
        sql.AppendLine("       LanContaGerencial.Dt_Lancamento,")
        sql.AppendLine("       LanContaGerencial.Fl_IncluidoPorFecDiario,")
        sql.AppendLine("       LanContaGerencial.Ic_Sincronizado,")
        sql.AppendLine("       LanContaGerencial.Nm_Historico,")
        sql.AppendLine("       LanContaGerencial.No_ContasAPagar,")
        sql.AppendLine("       LanContaGerencial.No_Despesa,")
        sql.AppendLine("       LanContaGerencial.No_Entrada,")
        sql.AppendLine("       LanContaGerencial.No_LaCcBancariaChequeTroco,")
        sql.AppendLine("       LanContaGerencial.No_Lancamento,")
        sql.AppendLine("       LanContaGerencial.No_LoteChequeTroco,")
        sql.AppendLine("       LanContaGerencial.No_LoteLanContaGerencial,")
        sql.AppendLine("       LanContaGerencial.No_OrdemLancFecDiario,")
        sql.AppendLine("       LanContaGerencial.No_Recebimento,")
        sql.AppendLine("       LanContaGerencial.No_Receita,")
        sql.AppendLine("       LanContaGerencial.No_SaqueConBan,")
        sql.AppendLine("       LanContaGerencial.Vl_Lancamento,")
        sql.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("       INNER JOIN CentroDeResultado On CentroDeResultado.Cd_CentroDeResultado = LanContaGerencial.Cd_CentroDeResultado")
        Dim Where As Boolean

        If CdContaGerencial <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLancamento <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.No_Lancamento=@NoLancamento")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the same filtered column list as the other SELECT builders, but without the
    ''' CentroDeResultado join and without the checksum column. An entry whose result centre has no
    ''' row in CentroDeResultado is therefore still returned. The WHERE construction, the
    ''' zero-means-no-filter rule and the parameter names without underscores are the same as in
    ''' _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdContaGerencial As Int32,
                                            ByRef CdPessoaUsuaria As Int32,
                                            ByRef NoLancamento As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LanContaGerencial.Cd_PessoaUsuaria,")
        sql.AppendLine("       LanContaGerencial.Cd_Caixa,")
        sql.AppendLine("       LanContaGerencial.Cd_CentroDeResultado,")
        sql.AppendLine("       LanContaGerencial.Cd_ConBan,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaAReceber,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaDRE,")
        sql.AppendLine("       LanContaGerencial.Cd_ContaGerencial,")
        sql.AppendLine("       LanContaGerencial.Cd_DepositoCCBancaria,")
        sql.AppendLine("       LanContaGerencial.Cd_Devolucao,")
        sql.AppendLine("       LanContaGerencial.Cd_Emprestimo,")
        sql.AppendLine("       LanContaGerencial.Cd_Pagamento,")
        sql.AppendLine("       LanContaGerencial.Cd_Pessoa,")
        sql.AppendLine("       LanContaGerencial.Cd_ProcessoContaGerencial,")
        sql.AppendLine("       LanContaGerencial.Cd_Produto,")
        sql.AppendLine("       LanContaGerencial.Cd_ResgateDeCheque,")
        sql.AppendLine("       LanContaGerencial.Cd_SequencialNota,")
        sql.AppendLine("       LanContaGerencial.Cd_TransferenciaBanco,")
        sql.AppendLine("       LanContaGerencial.Dt_Lancamento,")
        sql.AppendLine("       LanContaGerencial.Fl_IncluidoPorFecDiario,")
        sql.AppendLine("       LanContaGerencial.Ic_Sincronizado,")
        sql.AppendLine("       LanContaGerencial.Nm_Historico,")
        sql.AppendLine("       LanContaGerencial.No_ContasAPagar,")
        sql.AppendLine("       LanContaGerencial.No_Despesa,")
        sql.AppendLine("       LanContaGerencial.No_Entrada,")
        sql.AppendLine("       LanContaGerencial.No_LaCcBancariaChequeTroco,")
        sql.AppendLine("       LanContaGerencial.No_Lancamento,")
        sql.AppendLine("       LanContaGerencial.No_LoteChequeTroco,")
        sql.AppendLine("       LanContaGerencial.No_LoteLanContaGerencial,")
        sql.AppendLine("       LanContaGerencial.No_OrdemLancFecDiario,")
        sql.AppendLine("       LanContaGerencial.No_Recebimento,")
        sql.AppendLine("       LanContaGerencial.No_Receita,")
        sql.AppendLine("       LanContaGerencial.No_SaqueConBan,")
        ' Vl_Lancamento closes the list with no trailing comma, because the checksum column that
        ' follows it in the other builders is absent here.
        sql.AppendLine("       LanContaGerencial.Vl_Lancamento")
        sql.AppendLine("FROM   LanContaGerencial")
        Dim Where As Boolean

        If CdContaGerencial <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLancamento <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.No_Lancamento=@NoLancamento")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum column, computed over the same join and the same optional filters
    ''' as _consultarSQLSelect. For a full key it yields the value to compare with a No_CheckSum
    ''' read earlier. With a partial key it returns one checksum per matching row, and with no match
    ''' it returns an empty result rather than zero.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdContaGerencial As Int32,
                                                     ByRef CdPessoaUsuaria As Int32,
                                                     ByRef NoLancamento As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LanContaGerencial")
        ' This join must stay identical to the one in _consultarSQLSelect. BINARY_CHECKSUM(*)
        ' covers the columns of both tables, so changing the join on one side only would make the
        ' two checksums differ for an unchanged row.
        sql.AppendLine("       INNER JOIN CentroDeResultado On CentroDeResultado.Cd_CentroDeResultado = LanContaGerencial.Cd_CentroDeResultado")
        Dim Where As Boolean

        If CdContaGerencial <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoLancamento <> 0 Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LanContaGerencial.No_Lancamento=@NoLancamento")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns a parameterised INSERT of the 33 listed columns. No_Lancamento is among them, so the
    ''' caller supplies the entry number instead of the statement generating one.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("INSERT INTO LanContaGerencial")
        sql.AppendLine("           (Cd_Caixa")
        sql.AppendLine("           ,Cd_CentroDeResultado")
        sql.AppendLine("           ,Cd_ConBan")
        sql.AppendLine("           ,Cd_ContaAReceber")
        sql.AppendLine("           ,Cd_ContaDRE")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Cd_DepositoCCBancaria")
        sql.AppendLine("           ,Cd_Devolucao")
        sql.AppendLine("           ,Cd_Emprestimo")
        sql.AppendLine("           ,Cd_Pagamento")
        sql.AppendLine("           ,Cd_Pessoa")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_ProcessoContaGerencial")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Cd_ResgateDeCheque")
        sql.AppendLine("           ,Cd_SequencialNota")
        sql.AppendLine("           ,Cd_TransferenciaBanco")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,No_ContasAPagar")
        sql.AppendLine("           ,No_Despesa")
        sql.AppendLine("           ,No_Entrada")
        sql.AppendLine("           ,No_LaCcBancariaChequeTroco")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,No_LoteChequeTroco")
        sql.AppendLine("           ,No_LoteLanContaGerencial")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,No_Recebimento")
        sql.AppendLine("           ,No_Receita")
        sql.AppendLine("           ,No_SaqueConBan")
        sql.AppendLine("           ,Vl_Lancamento)")
        sql.AppendLine("VALUES")
        ' The VALUES list follows the column list position by position, and each parameter is the
        ' column name with its underscore. A column added to one list must be added at the same
        ' position in the other.
        sql.AppendLine("           (@Cd_Caixa")
        sql.AppendLine("           ,@Cd_CentroDeResultado")
        sql.AppendLine("           ,@Cd_ConBan")
        sql.AppendLine("           ,@Cd_ContaAReceber")
        sql.AppendLine("           ,@Cd_ContaDRE")
        sql.AppendLine("           ,@Cd_ContaGerencial")
        sql.AppendLine("           ,@Cd_DepositoCCBancaria")
        sql.AppendLine("           ,@Cd_Devolucao")
        sql.AppendLine("           ,@Cd_Emprestimo")
        sql.AppendLine("           ,@Cd_Pagamento")
        sql.AppendLine("           ,@Cd_Pessoa")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_ProcessoContaGerencial")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Cd_ResgateDeCheque")
        sql.AppendLine("           ,@Cd_SequencialNota")
        sql.AppendLine("           ,@Cd_TransferenciaBanco")
        sql.AppendLine("           ,@Dt_Lancamento")
        sql.AppendLine("           ,@Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_Historico")
        sql.AppendLine("           ,@No_ContasAPagar")
        sql.AppendLine("           ,@No_Despesa")
        sql.AppendLine("           ,@No_Entrada")
        sql.AppendLine("           ,@No_LaCcBancariaChequeTroco")
        sql.AppendLine("           ,@No_Lancamento")
        sql.AppendLine("           ,@No_LoteChequeTroco")
        sql.AppendLine("           ,@No_LoteLanContaGerencial")
        sql.AppendLine("           ,@No_OrdemLancFecDiario")
        sql.AppendLine("           ,@No_Recebimento")
        sql.AppendLine("           ,@No_Receita")
        sql.AppendLine("           ,@No_SaqueConBan")
        sql.AppendLine("           ,@Vl_Lancamento)")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns an UPDATE that overwrites each non-key column of one entry. Cd_ContaGerencial,
    ''' Cd_PessoaUsuaria and No_Lancamento appear only in the WHERE clause, so this statement cannot
    ''' change them; moving an entry to another account or number takes a delete and an insert. If
    ''' no row matches the three values, nothing changes and no error is raised.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update LanContaGerencial")
        sql.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        sql.AppendLine("      ,Cd_CentroDeResultado = @Cd_CentroDeResultado")
        sql.AppendLine("      ,Cd_ConBan = @Cd_ConBan")
        sql.AppendLine("      ,Cd_ContaAReceber = @Cd_ContaAReceber")
        sql.AppendLine("      ,Cd_ContaDRE = @Cd_ContaDRE")
        sql.AppendLine("      ,Cd_DepositoCCBancaria = @Cd_DepositoCCBancaria")
        sql.AppendLine("      ,Cd_Devolucao = @Cd_Devolucao")
        sql.AppendLine("      ,Cd_Emprestimo = @Cd_Emprestimo")
        sql.AppendLine("      ,Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("      ,Cd_Pessoa = @Cd_Pessoa")
        sql.AppendLine("      ,Cd_ProcessoContaGerencial = @Cd_ProcessoContaGerencial")
        sql.AppendLine("      ,Cd_Produto = @Cd_Produto")
        sql.AppendLine("      ,Cd_ResgateDeCheque = @Cd_ResgateDeCheque")
        sql.AppendLine("      ,Cd_SequencialNota = @Cd_SequencialNota")
        sql.AppendLine("      ,Cd_TransferenciaBanco = @Cd_TransferenciaBanco")
        sql.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
        sql.AppendLine("      ,Fl_IncluidoPorFecDiario = @Fl_IncluidoPorFecDiario")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Historico = @Nm_Historico")
        sql.AppendLine("      ,No_ContasAPagar = @No_ContasAPagar")
        sql.AppendLine("      ,No_Despesa = @No_Despesa")
        sql.AppendLine("      ,No_Entrada = @No_Entrada")
        sql.AppendLine("      ,No_LaCcBancariaChequeTroco = @No_LaCcBancariaChequeTroco")
        sql.AppendLine("      ,No_LoteChequeTroco = @No_LoteChequeTroco")
        sql.AppendLine("      ,No_LoteLanContaGerencial = @No_LoteLanContaGerencial")
        sql.AppendLine("      ,No_OrdemLancFecDiario = @No_OrdemLancFecDiario")
        sql.AppendLine("      ,No_Recebimento = @No_Recebimento")
        sql.AppendLine("      ,No_Receita = @No_Receita")
        sql.AppendLine("      ,No_SaqueConBan = @No_SaqueConBan")
        sql.AppendLine("      ,Vl_Lancamento = @Vl_Lancamento")
        ' All three tests are always present, unlike the optional terms of the SELECT builders.
        ' Each of the three parameters must be bound, even when its value is zero.
        sql.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Lancamento = @No_Lancamento")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes by the same full key and the same underscored parameter names as
    ''' _consultarSQLUpdate. A key that matches no row deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Lancamento = @No_Lancamento")

        Return sql.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Update LanContaGerencial")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_CentroDeResultado")
        sql.AppendLine("      ,Dt_Lancamento")
        sql.AppendLine("      ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Historico")
        sql.AppendLine("      ,No_OrdemLancFecDiario")
        sql.AppendLine("      ,Vl_Lancamento")
        ' The row is chosen by the same three underscored key parameters as the update and delete
        ' statements.
        sql.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Lancamento = @No_Lancamento")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Stores the current row count of LanContaGerencial in CheckSumTabela, on the row named
    ''' 'LanContaGerencial'. _selectValidarCheckSumDeTabelaPAFSQL later compares the live count
    ''' against this stored number. If CheckSumTabela has no row with that name, the UPDATE affects
    ''' nothing and no count is kept.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LanContaGerencial)")
        sql.AppendLine("WHERE  Nm_Tabela = 'LanContaGerencial'")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the live row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL, as
    ''' Qt_DiferencaCheckSum. Example: a stored 120 and 123 rows now give 3. Zero means only that
    ''' the count is unchanged; rows edited in place do not affect it. When CheckSumTabela has no
    ''' row for the table, the subquery yields NULL, so the difference is NULL too.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'LanContaGerencial') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   LanContaGerencial")

        Return sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_CentroDeResultado")
        sql.AppendLine("      ,Dt_Lancamento")
        sql.AppendLine("      ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Historico")
        sql.AppendLine("      ,No_OrdemLancFecDiario")
        sql.AppendLine("      ,Vl_Lancamento")
        sql.AppendLine("WHERE  Cd_ContaGerencial = @Cd_ContaGerencial")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_Lancamento = @No_Lancamento")

        Return sql.ToString

    End Function

    Friend Shared Function _atualizarLancamentosEmContaGerencialSQL(CdPessoaUsuaria As Int32,
                                                                    DtInicial As Date,
                                                                    DtFinal As Date) As String

        Dim sql As New Text.StringBuilder

        ' OBJECT_ID resolves only this session's local temp table, so a table of the same
        ' name held by another session is not seen.
        sql.AppendLine("If OBJECT_ID('tempdb..#TempLanContaGerencial') IS NOT NULL")
        sql.AppendLine("DROP TABLE #TempLanContaGerencial")
        sql.AppendLine("")
        ' The staging table holds only the nine columns the closing fills, so the other columns of
        ' LanContaGerencial stay NULL in the final insert. Nm_Historico is varchar(80), which is
        ' why each history text built below is cut with Substring(...,1,80).
        sql.AppendLine("CREATE TABLE #TempLanContaGerencial(")
        sql.AppendLine("      Cd_PessoaUsuaria int NOT NULL,")
        sql.AppendLine("      No_Lancamento int NOT NULL,")
        sql.AppendLine("      Cd_ContaGerencial int NOT NULL,")
        sql.AppendLine("      Dt_Lancamento datetime NOT NULL,")
        sql.AppendLine("      Nm_Historico varchar(80) NULL,")
        sql.AppendLine("      Vl_Lancamento money NULL,")
        sql.AppendLine("      Fl_IncluidoPorFecDiario bit NULL,")
        sql.AppendLine("      No_OrdemLancFecDiario tinyint NULL,")
        sql.AppendLine("      Cd_CentroDeResultado int NOT NULL)")
        sql.AppendLine("")
        ' Order 1 posts interest received to the user's Cd_ContaContJurosRecebidos account as
        ' summed Vl_JurosRec. The range test converts to Date, so receipts at any hour of @DtFinal
        ' are included.
        sql.AppendLine("-- Incluir juros recebidos")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaContJurosRecebidos As Cd_ContaGerencial")
        sql.AppendLine("           ,Convert(Date,Recebimento.Dt_Lancamento) As Dt_Lancamento")
        sql.AppendLine("           ,'JURO RECEBIDO' As Nm_Historico")
        sql.AppendLine("           ,Sum(Vl_JurosRec) As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,1 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        EmpresaUsuaria")
        sql.AppendLine("            INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Convert(Date,Recebimento.Dt_Lancamento) Between @DtInicial And @DtFinal")
        sql.AppendLine("GROUP BY    EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaContJurosRecebidos")
        ' Grouping uses the full Recebimento.Dt_Lancamento, while the output keeps only its date
        ' part. Receipts of one day recorded at different times therefore give separate rows that
        ' carry the same date.
        sql.AppendLine("          ,Recebimento.Dt_Lancamento")
        ' HAVING <> 0 keeps negative sums as well as positive ones. The two ContaAReceber blocks
        ' below keep only sums above zero.
        sql.AppendLine("HAVING      Sum(Vl_JurosRec) <> 0")
        sql.AppendLine("")
        sql.AppendLine("-- Acrescimo na fatura")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaContAcreFatura As Cd_ContaGerencial")
        sql.AppendLine("           ,Convert(Date,ContaAReceber.Dt_Lanc) As Dt_Lancamento")
        sql.AppendLine("           ,'ACRESCIMO NO FATURAMENTO' As Nm_Historico")
        ' Order 2 sums Vl_AcrPag per ContaAReceber launch date-time into Cd_ContaContAcreFatura
        ' and keeps only positive totals.
        sql.AppendLine("           ,Sum(ContaAReceber.Vl_AcrPag) As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,2 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        EmpresaUsuaria")
        sql.AppendLine("            INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Convert(Date,ContaAReceber.Dt_Lanc) Between @DtInicial And @DtFinal")
        sql.AppendLine("GROUP BY    EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaContAcreFatura")
        sql.AppendLine("          ,ContaAReceber.Dt_Lanc")
        sql.AppendLine("HAVING      Sum(ContaAReceber.Vl_AcrPag) > 0")
        sql.AppendLine("")
        sql.AppendLine("-- Desconto na fatura")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaContAcreFatura As Cd_ContaGerencial")
        sql.AppendLine("           ,Convert(Date,ContaAReceber.Dt_Lanc) As Dt_Lancamento")
        sql.AppendLine("           ,'ACRESCIMO NO FATURAMENTO' As Nm_Historico")
        ' Order 3 sums Vl_DesPag and flips the sign. Because the HAVING tests the raw sum for > 0,
        ' every amount this block stages is negative. Example: 4.00 and 1.50 in one group give
        ' -5.50.
        sql.AppendLine("           ,Sum(ContaAReceber.Vl_DesPag) * -1 As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,3 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        EmpresaUsuaria")
        sql.AppendLine("            INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Convert(Date,ContaAReceber.Dt_Lanc) Between @DtInicial And @DtFinal")
        sql.AppendLine("GROUP BY    EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaContAcreFatura")
        sql.AppendLine("          ,ContaAReceber.Dt_Lanc")
        sql.AppendLine("HAVING      Sum(ContaAReceber.Vl_DesPag) > 0")
        sql.AppendLine("")
        sql.AppendLine("-- Incluir Insolvencia")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaGerencialInadiplencia As Cd_ContaGerencial")
        ' Order 4 runs only when the user's Ic_LancarInadiplenciaPerdidaNoFechamentoDiario is
        ' nonzero. It adds one row per receivable whose Dt_IncInsoluvel falls in the range, dated
        ' that day and posted to Cd_ContaGerencialInadiplencia.
        sql.AppendLine("           ,Convert(Date,ContaAReceber.Dt_IncInsoluvel) As Dt_Lancamento")
        ' When Pessoa has no match, Nm_Pessoa is NULL. Under the default CONCAT_NULL_YIELDS_NULL
        ' setting the whole concatenation is then NULL, which the nullable staging column accepts.
        sql.AppendLine("           ,Substring('INADIPLENCIA ' + RTrim(TipoContaAReceber.Nm_ContaReceber) + ' CONTA:' + Convert(Varchar,ContaAReceber.Cd_ContaAReceber) + ' - ' + RTrim(Pessoa.Nm_Pessoa),1,80) As Nm_Historico")
        ' The amount is the unpaid balance: Vl_Debito minus the summed Vl_Amortizacao of the
        ' receivable's receipts, with IsNull giving 0 when the LEFT JOIN found none. Example: a
        ' debit of 500.00 with receipts of 120.00 and 80.00 gives 300.00. A fully paid receivable
        ' gives 0 and is dropped by the HAVING.
        sql.AppendLine("           ,ContaAReceber.Vl_Debito - IsNull(Sum(Recebimento.Vl_Amortizacao),0) As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,4 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN EmpresaUsuaria    ON EmpresaUsuaria.Cd_PessoaUsuaria        = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN TipoContaAReceber ON TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        sql.AppendLine("            LEFT JOIN Pessoa             ON Pessoa.Cd_Pessoa                       = ContaAReceber.Cd_Pessoa")
        sql.AppendLine("            LEFT JOIN Recebimento        ON Recebimento.Cd_PessoaUsuaria           = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("                                            And Recebimento.Cd_ContaAReceber       = ContaAReceber.Cd_ContaAReceber")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And EmpresaUsuaria.Ic_LancarInadiplenciaPerdidaNoFechamentoDiario <> 0")
        sql.AppendLine("            And Convert(Date,ContaAReceber.Dt_IncInsoluvel) Between @DtInicial And @DtFinal")
        ' Cd_ContaAReceber is among the grouping keys, so each group is one receivable. Vl_Debito
        ' is grouped so it can be used outside the aggregate.
        sql.AppendLine("GROUP BY    EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            EmpresaUsuaria.Cd_ContaGerencialInadiplencia,")
        sql.AppendLine("            ContaAReceber.Dt_IncInsoluvel,")
        sql.AppendLine("            TipoContaAReceber.Nm_ContaReceber,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber,")
        sql.AppendLine("            Pessoa.Nm_Pessoa,")
        sql.AppendLine("            ContaAReceber.Vl_Debito,")
        sql.AppendLine("            ContaAReceber.Dt_IncInsoluvel")
        sql.AppendLine("HAVING      ContaAReceber.Vl_Debito - IsNull(Sum(Recebimento.Vl_Amortizacao),0) <> 0")
        sql.AppendLine("")
        sql.AppendLine("-- Incluir Insolvencia Recuperada")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaGerencialInadiplencia As Cd_ContaGerencial")
        ' Order 5 sums the receipts recorded after the receivable was declared insolvent and dates
        ' the row by the latest of those receipts.
        sql.AppendLine("           ,Convert(Date,Max(Recebimento.Dt_Lancamento)) As Dt_Lancamento")
        sql.AppendLine("           ,Substring('INADIPLENCIA RECUPERADA ' + RTrim(TipoContaAReceber.Nm_ContaReceber) + ' CONTA:' + Convert(Varchar,ContaAReceber.Cd_ContaAReceber) + ' - ' + RTrim(Pessoa.Nm_Pessoa),1,80) As Nm_Historico")
        sql.AppendLine("           ,Sum(Recebimento.Vl_Amortizacao) As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,5 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN EmpresaUsuaria    ON EmpresaUsuaria.Cd_PessoaUsuaria        = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN TipoContaAReceber ON TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        sql.AppendLine("            LEFT  JOIN Pessoa            ON Pessoa.Cd_Pessoa                       = ContaAReceber.Cd_Pessoa")
        sql.AppendLine("            LEFT  JOIN Recebimento       ON Recebimento.Cd_PessoaUsuaria           = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Recebimento.Cd_ContaAReceber       = ContaAReceber.Cd_ContaAReceber")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And EmpresaUsuaria.Ic_LancarInadiplenciaPerdidaNoFechamentoDiario <> 0")
        ' This WHERE test on Recebimento removes rows where the LEFT JOIN found no receipt,
        ' because NULL fails the comparison. Only receivables with a qualifying receipt produce a
        ' row. The test compares full date-times, while the range test that follows uses only the
        ' date part.
        sql.AppendLine("            And Recebimento.Dt_Lancamento > ContaAReceber.Dt_IncInsoluvel")
        sql.AppendLine("            And Convert(Date,Recebimento.Dt_Lancamento) Between @DtInicial And @DtFinal")
        ' This block has no HAVING; a zero sum is removed later by the DELETE of zero-value rows.
        sql.AppendLine("GROUP BY    EmpresaUsuaria.Cd_PessoaUsuaria,")
        sql.AppendLine("            EmpresaUsuaria.Cd_ContaGerencialInadiplencia,           ")
        sql.AppendLine("            ContaAReceber.Dt_IncInsoluvel,")
        sql.AppendLine("            TipoContaAReceber.Nm_ContaReceber,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber,")
        sql.AppendLine("            Pessoa.Nm_Pessoa,")
        sql.AppendLine("            ContaAReceber.Vl_Debito,")
        sql.AppendLine("            ContaAReceber.Dt_IncInsoluvel")
        sql.AppendLine("")
        sql.AppendLine("-- Incluir valor da venda")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("          ,Produto.Cd_ContaMargemContribuicao As Cd_ContaGerencial")
        ' Order 6 adds one row per product, posted to the product's Cd_ContaMargemContribuicao. A
        ' kardex line linked to a coupon through ItemCupomFiscal takes the coupon's movement date;
        ' otherwise it takes its own kardex date. The same IsNull choice decides whether the line
        ' falls in the range.
        sql.AppendLine("          ,IsNull(Max(CupomFiscal.Dt_Movimento),Max(Kardex.Dt_Movimento)) As Dt_Lancamento")
        sql.AppendLine("          ,Substring('VENDA ' + Produto.Nm_Produto,1,80) As Nm_Historico")
        ' Each line's quantity × unit price is rounded to cents before summing, and the total is
        ' rounded again. Example: 2.5 × 3.999 = 9.9975 → 10.00, and 1.2 × 5.00 = 6.00, so the row
        ' carries 16.00.
        sql.AppendLine("           ,Round(Sum(Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)),2) As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,6 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        Kardex")
        sql.AppendLine("            INNER JOIN Produto On Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Kardex.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("            INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        sql.AppendLine("            LEFT JOIN  ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ItemCupomFiscal.Cd_Kardex = Kardex.Cd_Kardex")
        sql.AppendLine("            LEFT JOIN  CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                       And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                       And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("                       And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("WHERE       Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And IsNull(CupomFiscal.Dt_Movimento,Kardex.Dt_Movimento) Between @DtInicial And @DtFinal")
        ' This block and the cost block after it both take only kardex movement type 20, with the
        ' same joins and date rule, so they cover the same lines.
        sql.AppendLine("            And Kardex.Cd_TipoMovimentoKardex = 20")
        sql.AppendLine("GROUP BY    Kardex.Cd_PessoaUsuaria,")
        sql.AppendLine("            Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("            Produto.Nm_Produto,")
        sql.AppendLine("            Kardex.Cd_Produto")
        sql.AppendLine("ORDER BY    Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("            Produto.Nm_Produto,")
        sql.AppendLine("            Kardex.Cd_Produto")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,Produto.Cd_ContaMargemContribuicao As Cd_ContaGerencial")
        sql.AppendLine("           ,IsNull(Max(CupomFiscal.Dt_Movimento),Max(Kardex.Dt_Movimento)) As Dt_Lancamento")
        sql.AppendLine("           ,Substring('CUSTO ' + Produto.Nm_Produto,1,80) As Nm_Historico")
        ' Order 7 values the same lines at the product's Vl_CustoMedio as read when the batch
        ' runs, negated, in the same margin account. Sale and cost therefore net to the margin in
        ' that account. Example: 2.5 units at an average cost of 3.20 give -8.00 against the
        ' +10.00 sale for that line.
        sql.AppendLine("           ,Round(Sum(Round(Kardex.Qt_Unidade * Produto.Vl_CustoMedio,2)),2) * -1 As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,7 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        Kardex")
        sql.AppendLine("            INNER JOIN Produto On Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Kardex.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("            INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
        sql.AppendLine("            LEFT JOIN  ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ItemCupomFiscal.Cd_Kardex = Kardex.Cd_Kardex")
        sql.AppendLine("            LEFT JOIN  CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                       And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                       And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("                       And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("WHERE       Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And IsNull(CupomFiscal.Dt_Movimento,Kardex.Dt_Movimento) Between @DtInicial And @DtFinal")
        sql.AppendLine("            And Kardex.Cd_TipoMovimentoKardex = 20")
        sql.AppendLine("GROUP BY    Kardex.Cd_PessoaUsuaria,")
        sql.AppendLine("            Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("            Produto.Nm_Produto,")
        sql.AppendLine("            Kardex.Cd_Produto")
        sql.AppendLine("ORDER BY    Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("            Produto.Nm_Produto,")
        sql.AppendLine("            Kardex.Cd_Produto")
        sql.AppendLine("")
        sql.AppendLine("--Devolução de vendas")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("          ,Produto.Cd_ContaMargemContribuicao As Cd_ContaGerencial")
        sql.AppendLine("          ,Kardex.Dt_Movimento As Dt_Lancamento")
        sql.AppendLine("          ,Substring('DEVOLUCAO ' +  Produto.Nm_Produto,1,80) As Nm_Historico")
        ' The block labelled Devolução de vendas takes kardex type 12, values it at average cost,
        ' negates it and also uses order 7. Produto is LEFT JOINed, but the staging
        ' Cd_ContaGerencial is NOT NULL. A line whose product has no row would therefore make this
        ' insert fail.
        sql.AppendLine("           ,Round(Sum(Round(Kardex.Qt_Unidade * Produto.Vl_CustoMedio,2)),2) * -1 As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,7 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        Kardex")
        sql.AppendLine("            LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria ")
        sql.AppendLine("                     And Produto.Cd_Produto = Kardex.Cd_Produto")
        sql.AppendLine("WHERE       Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Kardex.Cd_TipoMovimentoKardex=12")
        sql.AppendLine("            And Kardex.Dt_Movimento Between @DtInicial And @DtFinal")
        sql.AppendLine("GROUP BY    Kardex.Cd_PessoaUsuaria,")
        ' Grouping includes the kardex date, so a product returned on several days gives one row
        ' per day. The sales blocks give one row per product for the whole range.
        sql.AppendLine("            Kardex.Dt_Movimento,")
        sql.AppendLine("            Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("            Produto.Nm_Produto")
        sql.AppendLine("")
        sql.AppendLine("--Sobras")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaPerdaEvaporacao As Cd_ContaGerencial")
        sql.AppendLine("           ,Kardex.Dt_Movimento As Dt_Lancamento")
        sql.AppendLine("           ,Substring('SOBRA ' + ' - ' + Produto.Nm_Produto,1,80) As Nm_Historico")
        ' The Sobras block takes kardex type 11 at average cost, positive, into the user's
        ' Cd_ContaPerdaEvaporacao with order 8. The Perdas block below takes type 21 into the same
        ' account, negated, so both net in one account.
        sql.AppendLine("           ,Round(Sum(Round(Kardex.Qt_Unidade * Produto.Vl_CustoMedio,2)),2) As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,8 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        Kardex")
        sql.AppendLine("            INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("            LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria ")
        sql.AppendLine("                     And Produto.Cd_Produto = Kardex.Cd_Produto")
        sql.AppendLine("WHERE       Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Kardex.Cd_TipoMovimentoKardex=11")
        sql.AppendLine("            And Kardex.Dt_Movimento Between @DtInicial And @DtFinal")
        sql.AppendLine("GROUP BY    Kardex.Cd_PessoaUsuaria,")
        sql.AppendLine("            EmpresaUsuaria.Cd_ContaPerdaEvaporacao,")
        sql.AppendLine("            Kardex.Dt_Movimento,")
        sql.AppendLine("            Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("            Produto.Nm_Produto")
        sql.AppendLine("")
        sql.AppendLine("--Perdas")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,EmpresaUsuaria.Cd_ContaPerdaEvaporacao As Cd_ContaGerencial")
        sql.AppendLine("           ,Kardex.Dt_Movimento As Dt_Lancamento")
        sql.AppendLine("           ,Substring('PERDA ' + ' - ' + Produto.Nm_Produto,1,80) As Nm_Historico")
        sql.AppendLine("           ,Round(Sum(Round(Kardex.Qt_Unidade * Produto.Vl_CustoMedio,2)),2) * -1 As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,8 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        Kardex")
        sql.AppendLine("            INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sql.AppendLine("            LEFT JOIN Produto On Produto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria ")
        sql.AppendLine("                     And Produto.Cd_Produto = Kardex.Cd_Produto")
        sql.AppendLine("WHERE       Kardex.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Kardex.Cd_TipoMovimentoKardex=21")
        sql.AppendLine("            And Kardex.Dt_Movimento Between @DtInicial And @DtFinal")
        sql.AppendLine("GROUP BY    Kardex.Cd_PessoaUsuaria,")
        sql.AppendLine("            EmpresaUsuaria.Cd_ContaPerdaEvaporacao,")
        sql.AppendLine("            Kardex.Dt_Movimento,")
        sql.AppendLine("            Produto.Cd_ContaMargemContribuicao,")
        sql.AppendLine("            Produto.Nm_Produto")
        sql.AppendLine("")
        sql.AppendLine("--Diferença de caixa")
        sql.AppendLine("If OBJECT_ID('tempdb..#DiferencaCaixa') IS NOT NULL")
        sql.AppendLine("DROP TABLE #DiferencaCaixa")
        sql.AppendLine("")
        ' Cash differences are first computed per register into #DiferencaCaixa, then totalled per
        ' operator. Only registers opened in the range with Cd_Situacao 4 are included.
        sql.AppendLine("SELECT      Caixa.Cd_PessoaUsuaria,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaDiferencaCaixa,")
        sql.AppendLine("            Max(Caixa.Dt_Abertura) As Dt_Lancamento,")
        sql.AppendLine("            Caixa.Cd_Funcionario,")
        sql.AppendLine("            Pessoa.Nm_Pessoa,")
        ' Each register's difference is Vl_Diferenca plus the sum of (checked − recorded)
        ' withdrawals plus the unrecorded withdrawals, with each subquery giving 0 when empty.
        ' Example: a difference of -10.00, a withdrawal recorded as 100.00 but checked as 95.00
        ' (-5.00), and 20.00 unrecorded give 5.00.
        sql.AppendLine("            Caixa.Vl_Diferenca + ")
        sql.AppendLine("               (SELECT IsNull(SUM(Vl_ConferenciaDeSangria - Vl_Sangria),0) FROM Sangria WHERE Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And Sangria.Cd_Caixa = Caixa.Cd_Caixa) + ")
        sql.AppendLine("               (SELECT IsNull(SUM(Vl_Sangria),0) FROM SangriaNaoRegistrada WHERE SangriaNaoRegistrada.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria And SangriaNaoRegistrada.Cd_Caixa = Caixa.Cd_Caixa) As Vl_Diferenca")
        sql.AppendLine("INTO        #DiferencaCaixa")
        sql.AppendLine("FROM        Caixa")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sql.AppendLine("            LEFT JOIN TipoCaixa On Caixa.Cd_TipoCaixa = TipoCaixa.Cd_TipoCaixa")
        sql.AppendLine("            INNER JOIN Pessoa On Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        ' The LEFT JOIN with Abastecimento can repeat a register's row. Vl_Diferenca is a grouping
        ' column and the withdrawal sums are correlated subqueries, so grouping by Cd_Caixa folds
        ' the copies into one row without multiplying the amount.
        sql.AppendLine("            LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Abastecimento.Cd_Caixa = Caixa.Cd_Caixa")
        sql.AppendLine("WHERE       Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Caixa.Dt_Abertura Between @DtInicial And @DtFinal")
        sql.AppendLine("            And Caixa.Cd_Situacao = 4")
        sql.AppendLine("GROUP BY    Caixa.Cd_PessoaUsuaria,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaDiferencaCaixa,")
        sql.AppendLine("            Caixa.Cd_Funcionario,")
        sql.AppendLine("            Pessoa.Nm_Pessoa,")
        sql.AppendLine("            Caixa.Vl_Diferenca,")
        ' Cd_Caixa is grouped but not selected, so each register stays a separate row of
        ' #DiferencaCaixa, even when two registers share an operator and a difference value.
        sql.AppendLine("            Caixa.Cd_Caixa")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("           ,Cd_ContaDiferencaCaixa As Cd_ContaGerencial")
        sql.AppendLine("           ,Max(Dt_Lancamento) As Dt_Lancamento")
        sql.AppendLine("           ,Substring('DIF.CAIXA ' + ' - ' + Nm_Pessoa,1,80) As Nm_Historico")
        ' Order 9 sums the per-register differences per operator name and dates the row by the
        ' latest opening. Example: one operator's registers at 5.00 and -3.00 give 2.00. Negative
        ' totals are kept; only exact zeros are removed later.
        sql.AppendLine("           ,Sum(Vl_Diferenca) As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,9 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,1 As Cd_CentroDeResultado")
        sql.AppendLine("FROM        #DiferencaCaixa")
        sql.AppendLine("GROUP BY    Cd_PessoaUsuaria,")
        sql.AppendLine("            Cd_ContaDiferencaCaixa,")
        sql.AppendLine("            Nm_Pessoa")
        sql.AppendLine("")
        ' The temp table is dropped as soon as it has been consumed. The OBJECT_ID test before its
        ' creation clears any copy an earlier run left in the session.
        sql.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#DiferencaCaixa%')")
        sql.AppendLine("DROP TABLE #DiferencaCaixa")
        sql.AppendLine("")
        sql.AppendLine("--Despesa")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Despesa.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("          ,ItemDespesa.Cd_ContaGerencial As Cd_ContaGerencial")
        sql.AppendLine("          ,Despesa.Dt_Lancamento As Dt_Lancamento")
        sql.AppendLine("          ,Substring(ItemDespesa.Nm_HistoricoComplementar,1,80) As Nm_Historico")
        ' Order 10 adds one row per expense item, negated and posted to the item's own account.
        ' This block and Receitas Outras take the item's result centre; every other block fixes it
        ' at 1.
        sql.AppendLine("           ,ItemDespesa.Vl_Lancamento * -1 As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,10 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,ItemDespesa.Cd_CentroDeResultado")
        sql.AppendLine("FROM        Despesa")
        sql.AppendLine("            LEFT  JOIN Pessoa On Despesa.Cd_Fornecedor = Pessoa.Cd_Pessoa")
        sql.AppendLine("            LEFT  JOIN TipoDespesa On Despesa.Cd_Despesa = TipoDespesa.Cd_Despesa")
        ' The INNER JOIN with ContaGerencial drops items whose account has no row for the same
        ' user. The LEFT JOINs with Pessoa and TipoDespesa add no selected column and do not
        ' remove rows.
        sql.AppendLine("            INNER JOIN ItemDespesa On ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        sql.AppendLine("                      And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa")
        sql.AppendLine("            INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ContaGerencial.Cd_ContaGerencial = ItemDespesa.Cd_ContaGerencial")
        sql.AppendLine("WHERE       Despesa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Despesa.Dt_Lancamento Between @DtInicial And @DtFinal")
        sql.AppendLine("")
        sql.AppendLine("--Receitas Outras")
        sql.AppendLine("INSERT INTO #TempLanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Receita.Cd_PessoaUsuaria")
        sql.AppendLine("           ,0 As No_Lancamento")
        sql.AppendLine("          ,ItemReceita.Cd_ContaGerencial As Cd_ContaGerencial")
        sql.AppendLine("          ,Receita.Dt_Lancamento As Dt_Lancamento")
        sql.AppendLine("          ,Substring(ItemReceita.Nm_HistoricoComplementar,1,80) As Nm_Historico")
        ' Other revenue mirrors the expense block with positive values and also uses order 10.
        sql.AppendLine("           ,ItemReceita.Vl_Lancamento  As Vl_Lancamento")
        sql.AppendLine("           ,1 As Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,10 As No_OrdemLancFecDiario")
        sql.AppendLine("           ,ItemReceita.Cd_CentroDeResultado")
        sql.AppendLine("FROM        Receita")
        sql.AppendLine("            LEFT  JOIN Pessoa On Receita.Cd_Cliente = Pessoa.Cd_Pessoa")
        sql.AppendLine("            INNER JOIN ItemReceita On ItemReceita.Cd_PessoaUsuaria = Receita.Cd_PessoaUsuaria")
        sql.AppendLine("                      And ItemReceita.Cd_SeqReceita = Receita.Cd_SeqReceita")
        sql.AppendLine("            INNER JOIN ContaGerencial ON ContaGerencial.Cd_PessoaUsuaria = ItemReceita.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ContaGerencial.Cd_ContaGerencial = ItemReceita.Cd_ContaGerencial")
        sql.AppendLine("WHERE       Receita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And Receita.Dt_Lancamento Between @DtInicial And @DtFinal")
        sql.AppendLine("")
        sql.AppendLine("--Excluir os lançamentos zerados da tabela temporária")
        ' Zero amounts are removed only after all blocks have run. This also covers the expense,
        ' revenue and recovered-insolvency blocks, which have no HAVING of their own.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   #TempLanContaGerencial")
        sql.AppendLine("WHERE  Vl_Lancamento = 0")
        sql.AppendLine("")
        sql.AppendLine("--Excluir todos lançamento que já existem na conta gerencial")
        ' Only the user's entries flagged as closing-generated and dated in the range are deleted,
        ' so a rerun for the same range replaces them instead of duplicating them. Entries whose
        ' flag is NULL or 0 are kept.
        sql.AppendLine("Delete LanContaGerencial")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  LanContaGerencial.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And IsNull(LanContaGerencial.Fl_IncluidoPorFecDiario,0) <> 0")
        sql.AppendLine("       And Convert(Date,Dt_Lancamento) Between @DtInicial And @DtFinal")
        sql.AppendLine("")
        sql.AppendLine("--Atualiza o valor do sequenciador geral")
        ' The sequencer is reset from the highest stored number whose last digit equals
        ' Parametro.No_BD, and the int division by 10 drops that digit. Example: a highest number
        ' of 423 with No_BD 3 gives 42 + 1 = 43; with no such row, 0 + 1 = 1. The reset runs after
        ' the delete, so numbers of deleted entries above the remaining ones can be issued again.
        sql.AppendLine("UPDATE   SequenciadorGeral")
        sql.AppendLine("SET      No_Sequencial = IsNull((SELECT   TOP 1")
        sql.AppendLine("                                          Round(No_Lancamento / 10,0)")
        sql.AppendLine("                                 FROM     LanContaGerencial, Parametro")
        ' Rows of every user are searched, because the 'No_Lancamento' counter is shared by all
        ' users, so the numbers handed out stay above every stored number.
        sql.AppendLine("                                 WHERE    (No_Lancamento % 10) = Parametro.No_BD")
        sql.AppendLine("                                 ORDER BY No_Lancamento desc),0) + 1")
        sql.AppendLine("WHERE    Nm_Atributo = 'No_Lancamento'")
        sql.AppendLine("")
        sql.AppendLine("--Transferir da tabela #TempLanContaGerencial para LanContaGerencial")
        sql.AppendLine("INSERT INTO LanContaGerencial")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado)")
        sql.AppendLine("SELECT      Cd_PessoaUsuaria")
        ' Each new number is the text of (sequencer + row number) followed by the text of No_BD,
        ' and the insert converts it back to int. Example: sequencer 43 and No_BD 3 give rows 1
        ' and 2 the numbers '44'+'3' = 443 and '45'+'3' = 453. ROW_NUMBER orders by
        ' Cd_PessoaUsuaria, which is the same for every staged row, so which row gets which number
        ' is not fixed.
        sql.AppendLine("           ,Convert(Varchar,(SELECT SequenciadorGeral.No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'No_Lancamento') + ROW_NUMBER() OVER(ORDER BY Cd_PessoaUsuaria)) + Convert(Varchar,(SELECT TOP 1 Parametro.No_BD FROM Parametro)) No_Lancamento")
        sql.AppendLine("           ,Cd_ContaGerencial")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Nm_Historico")
        sql.AppendLine("           ,Vl_Lancamento")
        sql.AppendLine("           ,Fl_IncluidoPorFecDiario")
        sql.AppendLine("           ,No_OrdemLancFecDiario")
        sql.AppendLine("           ,Cd_CentroDeResultado")
        sql.AppendLine("FROM        #TempLanContaGerencial")
        sql.AppendLine("")
        sql.AppendLine("--Incrementa o sequenciador geral")
        sql.AppendLine("UPDATE     SequenciadorGeral")
        ' The sequencer advances by the number of staged rows, after the insert has read its old
        ' value. Example: 43 with two rows becomes 45, the last prefix just issued.
        sql.AppendLine("SET        No_Sequencial = No_Sequencial + (SELECT Count(*) FROM #TempLanContaGerencial)")
        sql.AppendLine("WHERE      Nm_Atributo = 'No_Lancamento'")
        sql.AppendLine("")
        ' The staging table is dropped at the end. The name-pattern test in tempdb's sysobjects
        ' matches the suffixed internal name SQL Server gives a local temp table.
        sql.AppendLine("If EXISTS( SELECT * from Tempdb ..SysObjects Where Name Like '#TempLanContaGerencial%')")
        sql.AppendLine("DROP TABLE #TempLanContaGerencial")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarDespesasSinteticaSQL(CdPessoaUsuaria As Int32,
                                                          DsSerieHD As String,
                                                          DtInicial As Date,
                                                          DtFinal As Date) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("Delete   FROM  CacheLanContaGerencial")
        sql.AppendLine("WHERE    Id_SerieHD = @DsSerieHD")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO CacheLanContaGerencial (Id_SerieHD,Ds_Titulo,Ds_ContaGerencial,Cd_ContaGerencial,Dt_Lancamento,Nm_Historico,Vl_Lancamento)")
        sql.AppendLine("SELECT   @DsSerieHD As Id_SerieHD,")
        ' REPLICATE pads the level-2 code to two digits and the level-3 code to three, so the text
        ' sorts in code order. Example: Cd_Nivel2 3 with name X gives '03 - X', and Cd_Nivel3 7
        ' gives '007 - …'. A code wider than its width makes the count negative; REPLICATE then
        ' returns NULL, and the whole description becomes NULL.
        sql.AppendLine("         REPLICATE('0',2 - LEN(Convert(Varchar,Nivel3.Cd_Nivel2))) + Convert(Varchar,Nivel3.Cd_Nivel2) + ' - ' + RTrim(Nivel2.Nm_ContaGerencial) As Ds_Titulo,")
        sql.AppendLine("		 REPLICATE('0',3 - LEN(Convert(Varchar,Nivel3.Cd_Nivel3))) + Convert(Varchar,Nivel3.Cd_Nivel3) + ' - ' + RTrim(Nivel3.Nm_ContaGerencial) As Ds_ContaGerencial,")
        sql.AppendLine("         LanContaGerencial.Cd_ContaGerencial,")
        sql.AppendLine("		 LanContaGerencial.Dt_Lancamento,")
        sql.AppendLine("		 LanContaGerencial.Nm_Historico,")
        sql.AppendLine("		 LanContaGerencial.Vl_Lancamento")
        sql.AppendLine("FROM     LanContaGerencial ")
        sql.AppendLine("         INNER JOIN ContaGerencial As Nivel3 ON Nivel3.Cd_PessoaUsuaria = LanContaGerencial.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Nivel3.Cd_ContaGerencial = LanContaGerencial.Cd_ContaGerencial")
        ' Nivel2 is the parent row: same user, same Cd_Nivel1 and Cd_Nivel2, and Cd_Nivel3 NULL.
        ' Entries whose account has no such parent are left out of the cache.
        sql.AppendLine("		 INNER JOIN ContaGerencial as Nivel2 ON Nivel2.Cd_PessoaUsuaria = LanContaGerencial.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Nivel2.Cd_Nivel1 = Nivel3.Cd_Nivel1")
        sql.AppendLine("					And Nivel2.Cd_Nivel2 = Nivel3.Cd_Nivel2")
        sql.AppendLine("					And Nivel2.Cd_Nivel3 IS NULL")
        sql.AppendLine("WHERE    LanContaGerencial.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("		 And LanContaGerencial.Dt_Lancamento Between @DtInicial And @DtFinal")
        sql.AppendLine("		 And Nivel2.Cd_Nivel1 = 4")
        sql.AppendLine("")
        sql.AppendLine("-- Sintético")
        ' Totals are grouped by account together with its two descriptions. ORDER BY 2,3 sorts by
        ' title, then by account description, which the zero padding keeps in code order.
        sql.AppendLine("SELECT   Cd_ContaGerencial,")
        sql.AppendLine("         Ds_Titulo,")
        sql.AppendLine("         Ds_ContaGerencial,")
        sql.AppendLine("		 Sum(Vl_Lancamento) As Vl_Lancamento")
        sql.AppendLine("FROM     CacheLanContaGerencial")
        sql.AppendLine("WHERE    Id_SerieHD = @DsSerieHD")
        sql.AppendLine("GROUP BY Cd_ContaGerencial,")
        sql.AppendLine("         Ds_Titulo,")
        sql.AppendLine("         Ds_ContaGerencial")
        sql.AppendLine("ORDER BY 2,3")

        Return sql.ToString

    End Function

    Friend Shared Function _consultarDespesasAnaliticaSQL(DsSerieHD As String,
                                                          CdContaGerencial As Int32) As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("-- Analítico")
        sql.AppendLine("SELECT  Convert(Varchar,Dt_Lancamento,103) As Dt_Lancamento,")
        sql.AppendLine("        Nm_Historico,")
        sql.AppendLine("        Vl_Lancamento")
        sql.AppendLine("FROM    CacheLanContaGerencial")
        sql.AppendLine("WHERE   Id_SerieHD = @DsSerieHD")
        sql.AppendLine("        And Cd_ContaGerencial = @CdContaGerencial")

        Return sql.ToString

    End Function

    Friend Shared Function _excluirLancamentoContaGerencialSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_ProcessoContaGerencial IN(18,19,20)")
        sql.AppendLine("       And No_Entrada = @NoEntrada")
        sql.AppendLine("")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Deletes one receivable's entries whose process code is in the list. The list holds each code
    ''' that _incluirLancamentoContaGerencialContaAReceberSQL writes (27, 28, 29, 21, 30 and 42).
    ''' Running this first and then the include batch therefore rebuilds that receivable's entries
    ''' instead of adding a second set.
    ''' </summary>
    Friend Shared Function _excluirLancamentoContaGerencialContaAReceberSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("DELETE")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_ProcessoContaGerencial IN(27,28,29,21,29,30,42)")
        sql.AppendLine("       And Cd_ContaAReceber = @CdContaAReceber")

        Return sql.ToString

    End Function

    Friend Shared Function _incluirLancamentoContaGerencialContaAReceberSQL() As String

        Dim sql As New Text.StringBuilder

        ' No existence test guards this CREATE TABLE, so the session must not already hold a
        ' #tempLanContaGerencial. The DROP at the end clears it only if the batch runs that far.
        sql.AppendLine("CREATE TABLE #tempLanContaGerencial(")
        sql.AppendLine("    Cd_PessoaUsuaria int NOT NULL,")
        sql.AppendLine("    No_Lancamento int NOT NULL,")
        sql.AppendLine("    Cd_ContaGerencial int NOT NULL,")
        sql.AppendLine("    Dt_Lancamento datetime NOT NULL,")
        sql.AppendLine("    Nm_Historico varchar(80) NULL,")
        sql.AppendLine("    Vl_Lancamento money NULL,")
        sql.AppendLine("    Fl_IncluidoPorFecDiario bit NULL,")
        sql.AppendLine("    No_OrdemLancFecDiario tinyint NULL,")
        sql.AppendLine("    Cd_CentroDeResultado int NOT NULL,")
        sql.AppendLine("    Cd_Pessoa int NULL,")
        sql.AppendLine("    Cd_Caixa int NULL,")
        sql.AppendLine("    Cd_Produto int NULL,")
        sql.AppendLine("    Cd_ConBan int NULL,")
        sql.AppendLine("    Cd_ContaAReceber int NULL,")
        sql.AppendLine("    No_Despesa int NULL,")
        ' The INSERTs below have no column list and fill these 16 columns by position. Each SELECT
        ' must list its values in exactly this order, and a column added here must be added at the
        ' same position in all of them.
        sql.AppendLine("    Cd_ProcessoContaGerencial int NULL)")
        sql.AppendLine("")
        'ValorAFaturar -> Lançamento
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaAReceber As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        ' Process 27 applies only when a fiscal coupon points at the receivable. It puts the
        ' debit, negated, on the user's Cd_ContaAReceber account, and the next block puts the same
        ' amount, positive, on Cd_ContaAReceberAFaturar. Example: a Vl_Debito of 150.00 gives
        ' -150.00 and +150.00.
        sql.AppendLine("            ContaAReceber.Vl_Debito * -1 As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            27 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And Exists(SELECT * FROM CupomFiscal WHERE CupomFiscal.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria And CupomFiscal.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber)")
        sql.AppendLine("")
        'ValorAFaturar -> Estorno
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaAReceberAFaturar As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            ContaAReceber.Vl_Debito As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            27 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And Exists(SELECT * FROM CupomFiscal WHERE CupomFiscal.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria And CupomFiscal.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber)")
        sql.AppendLine("")
        'ValorAReceberComNFSTomadaPorFornecedor -> Lançamento 1
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaAReceber As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        ' Process 28 follows the same pattern when a CartaFrete row points at the receivable, with
        ' the positive side on Cd_ContaCartaFreteAFaturar.
        sql.AppendLine("            ContaAReceber.Vl_Debito * -1 As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            28 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And Exists(SELECT * FROM CartaFrete WHERE CartaFrete.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria And CartaFrete.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber)")
        sql.AppendLine("")
        'ValorAReceberComNFSTomadaPorFornecedor -> Lançamento 2
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("Select      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaCartaFreteAFaturar As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            ContaAReceber.Vl_Debito As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            28 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And Exists(SELECT * FROM CartaFrete WHERE CartaFrete.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria And CartaFrete.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber)")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("Select      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        ' For card sales, process 29 puts the receivable's debit, negated, on each brand's
        ' Cd_ContaGerencialAFaturar. The grouping folds a brand account's several VendaCartao rows
        ' into one, so the debit is taken once per account, not once per sale.
        sql.AppendLine("            BandeiraCartao.Cd_ContaGerencialAFaturar As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            ContaAReceber.Vl_Debito * -1 As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            29 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("                       And VendaCartao.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        sql.AppendLine("            INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                       And BandeiraCartao.Cd_BandeiraCartao = VendaCartao.Cd_BandeiraCartao")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("GROUP BY    ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            BandeiraCartao.Cd_ContaGerencialAFaturar,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber,")
        sql.AppendLine("            ContaAReceber.Vl_Debito")
        sql.AppendLine("")
        'ValorLancamentoTitulo -> Despesa
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        ' Process 21 takes the expense items linked to this receivable through FaturamentoCartoes.
        ' Each item is negated on its own account, and its expense number is carried in
        ' No_Despesa.
        sql.AppendLine("SELECT      Despesa.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ItemDespesa.Cd_ContaGerencial As Cd_ContaGerencial,")
        sql.AppendLine("            Despesa.Dt_Lancamento As Dt_Lancamento,")
        sql.AppendLine("            ItemDespesa.Nm_HistoricoComplementar As Nm_Historico,")
        sql.AppendLine("            ItemDespesa.Vl_Lancamento * -1 As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            Despesa.No_Despesa,")
        sql.AppendLine("            21 As Cd_ProcessoContaGerencial --DESPESA")
        sql.AppendLine("FROM        FaturamentoCartoes")
        sql.AppendLine("            INNER JOIN Despesa ON Despesa.Cd_PessoaUsuaria = FaturamentoCartoes.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Despesa.No_Despesa = FaturamentoCartoes.No_Despesa")
        sql.AppendLine("            INNER JOIN ContaAReceber ON ContaAReceber.Cd_PessoaUsuaria = FaturamentoCartoes.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ContaAReceber.Cd_ContaAReceber = FaturamentoCartoes.Cd_ContaAReceber")
        ' ParametroContaGerencial supplies no column here, but as an INNER JOIN it removes every
        ' row when the user has no parameter row.
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ItemDespesa.Cd_SeqDespesa = Despesa.Cd_SeqDespesa")
        sql.AppendLine("WHERE       FaturamentoCartoes.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And FaturamentoCartoes.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("")
        'ValorAReceberComCartaoValido
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            BandeiraCartao.Cd_ContaGerencialAFaturar As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        ' This second process-29 block adds the card sales, summed per brand account and positive.
        ' Example: one brand with sales of 100.00 and 200.00 on a 300.00 receivable gives +300.00
        ' here, against -300.00 from the earlier block.
        sql.AppendLine("            Sum(VendaCartao.Vl_VendaCartao) As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            29 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("                       And VendaCartao.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber")
        sql.AppendLine("            INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                       And BandeiraCartao.Cd_BandeiraCartao = VendaCartao.Cd_BandeiraCartao")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("GROUP BY    ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            BandeiraCartao.Cd_ContaGerencialAFaturar,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber")
        sql.AppendLine("")
        '(D) ValeDevolvido
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        ' Process 30 applies only when a Vale row points at the receivable. It puts the debit,
        ' negated, and then in the next block the same amount, positive, both on the
        ' Cd_ContaAReceber account.
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaAReceber As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            ContaAReceber.Vl_Debito * -1 As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            30 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And Exists(SELECT * FROM Vale WHERE Vale.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria And Vale.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber)")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaAReceber As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            ContaAReceber.Vl_Debito As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            30 As Cd_ProcessoContaGerencial --ContaAReceber")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And Exists(SELECT * FROM Vale WHERE Vale.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria And Vale.Cd_ContaAReceber = ContaAReceber.Cd_ContaAReceber)")
        sql.AppendLine("")
        'ValorAReceberComChequeDevolvidoDebitaContaAReceber
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        sql.AppendLine("            ParametroContaGerencial.Cd_ContaAReceber As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        ' Process 42 applies only when the receivable's type has Ic_GeraDebitoContaBanco = 1 and
        ' ConBan holds the bank, agency and account stored as the receivable's counterpart. This
        ' block puts the debit, negated, on Cd_ContaAReceber, and the next block supplies the
        ' positive side.
        sql.AppendLine("            ContaAReceber.Vl_Debito * -1 As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            42 As Cd_ProcessoContaGerencial --42 - CHEQUE DE CLIENTE DEVOLVIDO (DEBITA CONTA A RECEBER)")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN TipoContaAReceber ON TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        sql.AppendLine("            INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ConBan.Cd_Banco = ContaAReceber.Cd_BancoContrapartida")
        sql.AppendLine("                       And ConBan.Cd_Agencia = ContaAReceber.Cd_AgenciaContrapartida")
        sql.AppendLine("                       And ConBan.Cd_Conta = ContaAReceber.Cd_ContaContrapartida")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And TipoContaAReceber.Ic_GeraDebitoContaBanco = 1")
        sql.AppendLine("")
        'ValorAReceberComChequeDevolvidoCreditaContaBanco
        sql.AppendLine("INSERT INTO #tempLanContaGerencial")
        sql.AppendLine("SELECT      ContaAReceber.Cd_PessoaUsuaria,")
        sql.AppendLine("            0 As No_Lancamento,")
        ' The positive side goes to the bank account's Cd_ContaGerencialAtivo, while Cd_ConBan
        ' itself is still written as NULL.
        sql.AppendLine("            ConBan.Cd_ContaGerencialAtivo As Cd_ContaGerencial,")
        sql.AppendLine("            ContaAReceber.Dt_Lanc As Dt_Lancamento,")
        sql.AppendLine("            '' As Nm_Historico,")
        sql.AppendLine("            ContaAReceber.Vl_Debito As Vl_Lancamento,")
        sql.AppendLine("            0 As Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            0 As No_OrdemLancFecDiario,")
        sql.AppendLine("            1 As Cd_CentroDeResultado,")
        sql.AppendLine("            ContaAReceber.Cd_Pessoa As Cd_Pessoa,")
        sql.AppendLine("            NULL As Cd_Caixa,")
        sql.AppendLine("            NULL As Cd_Produto,")
        sql.AppendLine("            NULL As Cd_ConBan,")
        sql.AppendLine("            ContaAReceber.Cd_ContaAReceber As Cd_ContaAReceber,")
        sql.AppendLine("            NULL As No_Despesa,")
        sql.AppendLine("            42 As Cd_ProcessoContaGerencial --42 - CHEQUE DE CLIENTE DEVOLVIDO (CREDITA CONTA BANCO)")
        sql.AppendLine("FROM        ContaAReceber")
        sql.AppendLine("            INNER JOIN ParametroContaGerencial ON ParametroContaGerencial.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("            INNER JOIN TipoContaAReceber ON TipoContaAReceber.Cd_TipoContaAReceber = ContaAReceber.Cd_TipoContaAReceber")
        sql.AppendLine("            INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = ContaAReceber.Cd_PessoaUsuaria")
        sql.AppendLine("                       And ConBan.Cd_Banco = ContaAReceber.Cd_BancoContrapartida")
        sql.AppendLine("                       And ConBan.Cd_Agencia = ContaAReceber.Cd_AgenciaContrapartida")
        sql.AppendLine("                       And ConBan.Cd_Conta = ContaAReceber.Cd_ContaContrapartida")
        sql.AppendLine("WHERE       ContaAReceber.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("            And ContaAReceber.Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("            And TipoContaAReceber.Ic_GeraDebitoContaBanco = 1")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO LanContaGerencial(")
        sql.AppendLine("            Cd_PessoaUsuaria,")
        sql.AppendLine("            No_Lancamento,")
        sql.AppendLine("            Cd_ContaGerencial,")
        sql.AppendLine("            No_LoteLanContaGerencial,")
        sql.AppendLine("            Dt_Lancamento,")
        sql.AppendLine("            Nm_Historico,")
        sql.AppendLine("            Vl_Lancamento,")
        sql.AppendLine("            Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            No_OrdemLancFecDiario,")
        sql.AppendLine("            Cd_CentroDeResultado,")
        sql.AppendLine("            Cd_Pessoa,")
        sql.AppendLine("            Cd_Caixa,")
        sql.AppendLine("            Cd_Produto,")
        sql.AppendLine("            Cd_ConBan,")
        sql.AppendLine("            Cd_ContaAReceber,")
        sql.AppendLine("            No_Despesa,")
        sql.AppendLine("            Cd_ProcessoContaGerencial)")
        sql.AppendLine("SELECT      Cd_PessoaUsuaria,")
        ' Each number is the sequencer value plus the row number, ordered by process code.
        ' Example: a No_Sequencial of 1000 and four nonzero rows give 1001 to 1004. Unlike the
        ' closing batch, no Parametro.No_BD digit is appended.
        sql.AppendLine("            SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY Cd_ProcessoContaGerencial) As No_Lancamento,")
        sql.AppendLine("            Cd_ContaGerencial,")
        ' Every row of one call gets the same No_LoteLanContaGerencial, read before the lot
        ' counter is advanced at the end.
        sql.AppendLine("            (SELECT No_Sequencial FROM SequenciadorGeral WHERE Nm_Atributo = 'No_LoteLanContaGerencial') As No_LoteLanContaGerencial,")
        sql.AppendLine("            Dt_Lancamento,")
        sql.AppendLine("            Nm_Historico,")
        sql.AppendLine("            Vl_Lancamento,")
        sql.AppendLine("            Fl_IncluidoPorFecDiario,")
        sql.AppendLine("            No_OrdemLancFecDiario,")
        sql.AppendLine("            Cd_CentroDeResultado,")
        sql.AppendLine("            Cd_Pessoa,")
        sql.AppendLine("            Cd_Caixa,")
        sql.AppendLine("            Cd_Produto,")
        sql.AppendLine("            Cd_ConBan,")
        sql.AppendLine("            Cd_ContaAReceber,")
        sql.AppendLine("            No_Despesa,")
        sql.AppendLine("            Cd_ProcessoContaGerencial")
        ' The comma join with SequenciadorGeral, narrowed by the WHERE to the No_Lancamento row,
        ' gives each staged row that row's No_Sequencial. If that sequencer row is missing,
        ' nothing is inserted.
        sql.AppendLine("FROM        #tempLanContaGerencial,SequenciadorGeral")
        sql.AppendLine("WHERE       SequenciadorGeral.Nm_Atributo = 'No_Lancamento'")
        ' Zero amounts are skipped here rather than deleted from the staging table, so a block
        ' that matched with a zero debit adds no entry.
        sql.AppendLine("            And Vl_Lancamento <> 0")
        sql.AppendLine("")
        sql.AppendLine("Update      SequenciadorGeral")
        ' The sequencer is set to the highest No_Lancamento in the whole table rather than
        ' advanced by a count, so it also covers numbers written by other paths.
        sql.AppendLine("SET         No_Sequencial = (SELECT MAX(No_Lancamento) FROM LanContaGerencial)")
        sql.AppendLine("WHERE       Nm_Atributo = 'No_Lancamento'")
        sql.AppendLine("")
        sql.AppendLine("Update      SequenciadorGeral")
        ' The lot counter advances by one on every call, even when no row was inserted.
        sql.AppendLine("SET         No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE       Nm_Atributo = 'No_LoteLanContaGerencial'")
        sql.AppendLine("")
        sql.AppendLine("DROP TABLE #tempLanContaGerencial")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the total of one receivable's entries across all process codes. It is an instance
    ''' member rather than Shared, so it is called on an object of this class. IsNull turns the NULL
    ''' sum of an empty set into 0.
    ''' </summary>
    Public Function _somarLancamentoContaGerencialSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("SELECT IsNull(Sum(Vl_Lancamento),0) As Vl_Lancamento")
        sql.AppendLine("FROM   LanContaGerencial")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Cd_ContaAReceber = @CdContaAReceber")
        sql.AppendLine("")

        Return sql.ToString

    End Function


End Class
