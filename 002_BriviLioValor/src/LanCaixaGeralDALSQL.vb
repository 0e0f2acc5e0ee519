Friend Class LanCaixaGeralDALSQL

    ''' <summary>
    ''' Returns one batch that reads the next entry number and advances the counter inside a single
    ''' transaction. UPDLOCK with HOLDLOCK keeps the counter row locked from the read until the
    ''' commit, so two concurrent callers cannot read the same value before either one increments
    ''' it. The value returned is the counter before the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("BEGIN TRANSACTION")
        ' The counter and Parametro.No_BD are joined as text and then converted back to integer.
        ' For example, counter 57 and No_BD 3 give '573' and then 573. A joined value beyond the
        ' integer range makes the conversion fail. Because Parametro is cross joined, one row
        ' comes back for each Parametro row.
        comando.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        comando.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        comando.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoCaixaGeral'")
        ' The increment runs after the select in the same transaction, so the number just read is
        ' spent even if the caller never inserts a row with it.
        comando.AppendLine("UPDATE SequenciadorGeral ")
        comando.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        comando.AppendLine("WHERE  Nm_Atributo = 'No_LancamentoCaixaGeral'")
        comando.AppendLine("COMMIT TRANSACTION")
        Return comando.ToString
    End Function

    ''' <summary>
    ''' Every argument is an optional filter with a sentinel that disables it: 0 for the codes and
    ''' the entry number, Nothing for the dates, and -1 for IcConciliado, which leaves 0 free to
    ''' select entries that are not conciliated. With every sentinel in place, no WHERE is written
    ''' and the whole table is returned. The caller must add only the parameters whose conditions
    ''' were written.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = 0,
                                               Optional CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal DtConciliacaoInicial As Date = Nothing,
                                               Optional ByVal DtConciliacaoFinal As Date = Nothing,
                                               Optional ByVal DtLancamentoInicial As Date = Nothing,
                                               Optional ByVal DtLancamentoFinal As Date = Nothing,
                                               Optional ByVal IcConciliado As Integer = -1,
                                               Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT ")
        comando.AppendLine("       LanCaixaGeral.Cd_Caixa,")
        comando.AppendLine("       LanCaixaGeral.Cd_PessoaUsuaria,")
        comando.AppendLine("       LanCaixaGeral.Ds_Historico,")
        comando.AppendLine("       LanCaixaGeral.Dt_Conciliacao,")
        comando.AppendLine("       LanCaixaGeral.Dt_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Ic_Conciliado,")
        comando.AppendLine("       LanCaixaGeral.Ic_LancamentoFeitoPeloSistema,")
        comando.AppendLine("       LanCaixaGeral.Ic_Sincronizado,")
        comando.AppendLine("       LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("       LanCaixaGeral.No_SequenciaLancamentoCaixa,")
        comando.AppendLine("       LanCaixaGeral.Vl_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Vl_Saldo,")
        ' Date style 103 gives day/month/year and style 114 gives hour:minute:second:millisecond,
        ' so Ds_Abertura is one readable text of the cash register's opening moment. It is null
        ' when no Caixa row matches.
        comando.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' +  Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        comando.AppendLine("       Caixa.No_Sequencial,")
        comando.AppendLine("       Pagamento.Cd_Pagamento,")
        ' The checksum covers every column of the joined row, entry and related rows alike.
        ' _obterNoCheckSumSQLSelect builds the same FROM and joins, so the two No_CheckSum values
        ' for one entry are comparable.
        comando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        comando.AppendLine("FROM   LanCaixaGeral")
        ' Left joins keep entries that have no payment or no Caixa, with nulls in those columns.
        ' If several PagamentoPorCaixa rows match one entry, that entry appears once for each
        ' match.
        comando.AppendLine("       LEFT JOIN PagamentoPorCaixa On PagamentoPorCaixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                                  And PagamentoPorCaixa.Dt_Lancamento = LanCaixaGeral.Dt_Lancamento")
        comando.AppendLine("                                  And PagamentoPorCaixa.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        comando.AppendLine("       LEFT JOIN Pagamento On Pagamento.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
        comando.AppendLine("                          And Pagamento.Cd_Pagamento = PagamentoPorCaixa.Cd_Pagamento")
        comando.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                      And Caixa.Cd_Caixa = LanCaixaGeral.Cd_Caixa")

        ' Starts as False, so the first active filter writes WHERE and each later one writes And.
        ' The same pattern repeats in the other filtered builders below.
        Dim _ja_foi_escrito_where_ As Boolean
        If CdCaixa <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Cd_Caixa=@CdCaixa")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Both ends of a range must be set for its condition to be written. If only one date is
        ' given, that range filter is dropped without notice. The non-short-circuit And makes no
        ' difference here, because both sides are simple comparisons.
        If DtConciliacaoInicial <> Nothing And DtConciliacaoFinal <> Nothing Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Dt_Conciliacao Between @DtConciliacaoInicial AND @DtConciliacaoFinal")
        End If

        If DtLancamentoInicial <> Nothing And DtLancamentoFinal <> Nothing Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Dt_Lancamento Between @DtLancamentoInicial AND @DtLancamentoFinal")
        End If

        ' -1 is the only value that skips this filter. Any other value, 0 included, is matched
        ' exactly against Ic_Conciliado.
        If IcConciliado <> -1 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Ic_Conciliado=@IcConciliado")
        End If

        If NoLancamentoCaixaGeral <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        Return comando.ToString
    End Function


    ''' <summary>
    ''' Same columns, joins and checksum as _consultarSQLSelect, filtered only by user code and
    ''' entry number. With both set, the key narrows the result to one entry, apart from repeats
    ''' caused by several payment matches. A 0 in either argument drops that condition, and 0 in
    ''' both returns every row. The arguments are only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT ")
        comando.AppendLine("       LanCaixaGeral.Cd_Caixa,")
        comando.AppendLine("       LanCaixaGeral.Cd_PessoaUsuaria,")
        comando.AppendLine("       LanCaixaGeral.Ds_Historico,")
        comando.AppendLine("       LanCaixaGeral.Dt_Conciliacao,")
        comando.AppendLine("       LanCaixaGeral.Dt_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Ic_Conciliado,")
        comando.AppendLine("       LanCaixaGeral.Ic_LancamentoFeitoPeloSistema,")
        comando.AppendLine("       LanCaixaGeral.Ic_Sincronizado,")
        comando.AppendLine("       LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("       LanCaixaGeral.No_SequenciaLancamentoCaixa,")
        comando.AppendLine("       LanCaixaGeral.Vl_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Vl_Saldo,")
        comando.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' +  Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        comando.AppendLine("       Caixa.No_Sequencial,")
        comando.AppendLine("       Pagamento.Cd_Pagamento,")
        comando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        comando.AppendLine("FROM   LanCaixaGeral")
        comando.AppendLine("       LEFT JOIN PagamentoPorCaixa On PagamentoPorCaixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                                  And PagamentoPorCaixa.Dt_Lancamento = LanCaixaGeral.Dt_Lancamento")
        comando.AppendLine("                                  And PagamentoPorCaixa.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        comando.AppendLine("       LEFT JOIN Pagamento On Pagamento.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
        comando.AppendLine("                          And Pagamento.Cd_Pagamento = PagamentoPorCaixa.Cd_Pagamento")
        comando.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                      And Caixa.Cd_Caixa = LanCaixaGeral.Cd_Caixa")

        Dim _ja_foi_escrito_where_ As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        If NoLancamentoCaixaGeral <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Reads the bare LanCaixaGeral columns, with no joins and no checksum, so each key matches at
    ''' most the rows of this table alone. The column order differs from the other selects
    ''' (Cd_PessoaUsuaria first), which matters only to readers that use ordinal positions. The zero
    ''' sentinels work as in _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT ")
        comando.AppendLine("       LanCaixaGeral.Cd_PessoaUsuaria,")
        comando.AppendLine("       LanCaixaGeral.Cd_Caixa,")
        comando.AppendLine("       LanCaixaGeral.Ds_Historico,")
        comando.AppendLine("       LanCaixaGeral.Dt_Conciliacao,")
        comando.AppendLine("       LanCaixaGeral.Dt_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Ic_Conciliado,")
        comando.AppendLine("       LanCaixaGeral.Ic_LancamentoFeitoPeloSistema,")
        comando.AppendLine("       LanCaixaGeral.Ic_Sincronizado,")
        comando.AppendLine("       LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("       LanCaixaGeral.No_SequenciaLancamentoCaixa,")
        comando.AppendLine("       LanCaixaGeral.Vl_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Vl_Saldo")
        comando.AppendLine("FROM   LanCaixaGeral")

        Dim _ja_foi_escrito_where_ As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        If NoLancamentoCaixaGeral <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, computed over the same joins as the full selects, so a checksum
    ''' read earlier through those selects can be compared with a fresh one for the same key.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLancamentoCaixaGeral As Integer) As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT ")
        comando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        comando.AppendLine("FROM   LanCaixaGeral")
        comando.AppendLine("       LEFT JOIN PagamentoPorCaixa On PagamentoPorCaixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                                  And PagamentoPorCaixa.Dt_Lancamento = LanCaixaGeral.Dt_Lancamento")
        comando.AppendLine("                                  And PagamentoPorCaixa.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        comando.AppendLine("       LEFT JOIN Pagamento On Pagamento.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
        comando.AppendLine("                          And Pagamento.Cd_Pagamento = PagamentoPorCaixa.Cd_Pagamento")
        comando.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                      And Caixa.Cd_Caixa = LanCaixaGeral.Cd_Caixa")

        Dim _ja_foi_escrito_where_ As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        If NoLancamentoCaixaGeral <> 0 Then
            If Not _ja_foi_escrito_where_ Then
                comando.AppendLine("WHERE    ")
                _ja_foi_escrito_where_ = True
            Else
                comando.AppendLine("         And ")
            End If
            comando.AppendLine("LanCaixaGeral.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")

        End If

        Return comando.ToString
    End Function


    Friend Shared Function _consultarSQLInsert() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("INSERT INTO LanCaixaGeral")
        comando.AppendLine("           (Cd_Caixa")
        comando.AppendLine("           ,Cd_PessoaUsuaria")
        comando.AppendLine("           ,Ds_Historico")
        comando.AppendLine("           ,Dt_Conciliacao")
        comando.AppendLine("           ,Dt_Lancamento")
        comando.AppendLine("           ,Ic_Conciliado")
        comando.AppendLine("           ,Ic_LancamentoFeitoPeloSistema")
        comando.AppendLine("           ,Ic_Sincronizado")
        comando.AppendLine("           ,No_LancamentoCaixaGeral")
        comando.AppendLine("           ,No_SequenciaLancamentoCaixa")
        comando.AppendLine("           ,Vl_Lancamento")
        comando.AppendLine("           ,Vl_Saldo)")
        comando.AppendLine("VALUES")
        comando.AppendLine("           (@Cd_Caixa")
        comando.AppendLine("           ,@Cd_PessoaUsuaria")
        comando.AppendLine("           ,@Ds_Historico")
        comando.AppendLine("           ,@Dt_Conciliacao")
        comando.AppendLine("           ,@Dt_Lancamento")
        comando.AppendLine("           ,@Ic_Conciliado")
        comando.AppendLine("           ,@Ic_LancamentoFeitoPeloSistema")
        comando.AppendLine("           ,@Ic_Sincronizado")
        comando.AppendLine("           ,@No_LancamentoCaixaGeral")
        comando.AppendLine("           ,@No_SequenciaLancamentoCaixa")
        comando.AppendLine("           ,@Vl_Lancamento")
        comando.AppendLine("           ,@Vl_Saldo)")
        Return comando.ToString
    End Function

    ''' <summary>
    ''' Rewrites every column except the key pair Cd_PessoaUsuaria and No_LancamentoCaixaGeral,
    ''' which only locate the row. An entry therefore cannot be moved to another key through this
    ''' statement. A key that matches nothing updates no row and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("Update LanCaixaGeral")
        comando.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        comando.AppendLine("      ,Ds_Historico = @Ds_Historico")
        comando.AppendLine("      ,Dt_Conciliacao = @Dt_Conciliacao")
        comando.AppendLine("      ,Dt_Lancamento = @Dt_Lancamento")
        comando.AppendLine("      ,Ic_Conciliado = @Ic_Conciliado")
        comando.AppendLine("      ,Ic_LancamentoFeitoPeloSistema = @Ic_LancamentoFeitoPeloSistema")
        comando.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        comando.AppendLine("      ,No_SequenciaLancamentoCaixa = @No_SequenciaLancamentoCaixa")
        comando.AppendLine("      ,Vl_Lancamento = @Vl_Lancamento")
        comando.AppendLine("      ,Vl_Saldo = @Vl_Saldo")
        comando.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        Return comando.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same underscore-named key pair as the update. Rows in other tables that point
    ''' to the entry are not touched by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("DELETE ")
        comando.AppendLine("FROM   LanCaixaGeral")
        comando.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        Return comando.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("Update LanCaixaGeral")
        comando.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Caixa")
        comando.AppendLine("      ,Ds_Historico")
        comando.AppendLine("      ,Dt_Lancamento")
        comando.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        comando.AppendLine("      ,Ic_Sincronizado")
        comando.AppendLine("      ,No_SequenciaLancamentoCaixa")
        comando.AppendLine("      ,Vl_Lancamento")
        comando.AppendLine("      ,Vl_Saldo")
        comando.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")

        Return comando.ToString
    End Function


    ''' <summary>
    ''' Stores the table's current row count as its value in CheckSumTabela, so the stored figure is
    ''' a count and not a hash. If no CheckSumTabela row has this table name, nothing is stored.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("UPDATE CheckSumTabela")
        comando.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LanCaixaGeral)")
        comando.AppendLine("WHERE  Nm_Tabela = 'LanCaixaGeral'")
        Return comando.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. For example, stored 120 with 123 rows
    ''' now gives 3, and 0 means the counts agree. If the stored row is missing, the subquery yields
    ''' null and so does the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        comando.AppendLine("                             FROM   CheckSumTabela")
        comando.AppendLine("                            WHERE  Nm_Tabela = 'LanCaixaGeral') As Qt_DiferencaCheckSum")
        comando.AppendLine("FROM LanCaixaGeral")
        Return comando.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Caixa")
        comando.AppendLine("      ,Ds_Historico")
        comando.AppendLine("      ,Dt_Lancamento")
        comando.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        comando.AppendLine("      ,Ic_Sincronizado")
        comando.AppendLine("      ,No_SequenciaLancamentoCaixa")
        comando.AppendLine("      ,Vl_Lancamento")
        comando.AppendLine("      ,Vl_Saldo")
        comando.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Lists a register's entries that no Sangria and no Recebimento row points to. The left joins
    ''' followed by IS NULL on the joined key keep only the rows where each join found no match.
    ''' Both parameters are named in the text but passed as parameters, so the method arguments do
    ''' not change the string.
    ''' </summary>
    Friend Shared Function _lancamentoCaixaGeralSemRelacaoSuprimentoESangriasSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim comando As Text.StringBuilder
        comando = New Text.StringBuilder
        comando.AppendLine("SELECT ")
        comando.AppendLine("       LanCaixaGeral.Cd_Caixa,")
        comando.AppendLine("       LanCaixaGeral.Cd_PessoaUsuaria,")
        comando.AppendLine("       LanCaixaGeral.Ds_Historico,")
        comando.AppendLine("       LanCaixaGeral.Dt_Conciliacao,")
        comando.AppendLine("       LanCaixaGeral.Dt_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Ic_Conciliado,")
        comando.AppendLine("       LanCaixaGeral.Ic_LancamentoFeitoPeloSistema,")
        comando.AppendLine("       LanCaixaGeral.Ic_Sincronizado,")
        comando.AppendLine("       LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("       LanCaixaGeral.No_SequenciaLancamentoCaixa,")
        comando.AppendLine("       LanCaixaGeral.Vl_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Vl_Saldo,")
        comando.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' +  Convert(Varchar,Caixa.Hr_Abertura,114) As Ds_Abertura,")
        comando.AppendLine("       Caixa.No_Sequencial,")
        comando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        comando.AppendLine("FROM   LanCaixaGeral")
        comando.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                       And Caixa.Cd_Caixa = LanCaixaGeral.Cd_Caixa")
        comando.AppendLine("       LEFT JOIN Sangria ON Sangria.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                 And Sangria.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        comando.AppendLine("       LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                 And Recebimento.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        ' These conditions sit in WHERE rather than in the join ON clauses, so the null tests run
        ' after the joins and remove every entry that has a matching row.
        comando.AppendLine("WHERE  LanCaixaGeral.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("       And LanCaixaGeral.Cd_Caixa = @CdCaixa")
        comando.AppendLine("       And Sangria.No_LancamentoCaixaGeral IS NULL")
        comando.AppendLine("       And Recebimento.No_LancamentoCaixaGeral IS NULL")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Unconciliated entries (Ic_Conciliado = 0) are chosen by their entry date. Sorting by date
    ''' and then entry number puts rows from the same day in the order they were numbered.
    ''' </summary>
    Friend Shared Function _lancamentosNaoConciliadoSQL() As String
        Dim comando As Text.StringBuilder
        comando = New Text.StringBuilder
        comando.AppendLine("SELECT   Dt_Lancamento, -- NÃO Conciliado")
        comando.AppendLine("         No_LancamentoCaixaGeral,")
        comando.AppendLine("         Ds_Historico,")
        comando.AppendLine("         Vl_Lancamento,")
        comando.AppendLine("         Vl_Saldo")
        comando.AppendLine("FROM     LanCaixaGeral")
        comando.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("         AND Ic_Conciliado = 0")
        comando.AppendLine("         AND Dt_Lancamento Between @DtInicial And @DtFinal")
        comando.AppendLine("ORDER BY Dt_Lancamento,")
        comando.AppendLine("         No_LancamentoCaixaGeral")
        Return comando.ToString
    End Function

    ''' <summary>
    ''' Conciliated entries are any nonzero Ic_Conciliado and are chosen by conciliation date rather
    ''' than entry date, so one entry can appear here and in the previous query's ranges only at
    ''' different times in its life.
    ''' </summary>
    Friend Shared Function _lancamentosConciliadoSQL() As String
        Dim comando As Text.StringBuilder
        comando = New Text.StringBuilder
        comando.AppendLine("SELECT   Dt_Conciliacao, -- Conciliado")
        comando.AppendLine("         No_LancamentoCaixaGeral,")
        comando.AppendLine("         Ds_Historico,")
        comando.AppendLine("         Vl_Lancamento,")
        comando.AppendLine("         Vl_Saldo")
        comando.AppendLine("FROM     LanCaixaGeral")
        comando.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("         AND Ic_Conciliado <> 0")
        comando.AppendLine("         And Dt_Conciliacao Between @DtInicial And @DtFinal")
        comando.AppendLine("ORDER BY Dt_Conciliacao,")
        comando.AppendLine("         No_LancamentoCaixaGeral")
        Return comando.ToString
    End Function

    ''' <summary>
    ''' Returns the entry only when its value differs from the sum of its LancamentoFluxoCaixa rows
    ''' with origin 2 by at least 0.01. For example, a value of 100.00 against a sum of 99.98
    ''' differs by 0.02 and returns a row, while a sum of 99.995 differs by 0.005 and returns none.
    ''' The inner join means an entry with no such rows returns nothing at all. The sum column has
    ''' no alias, so readers must use its position.
    ''' </summary>
    Friend Shared Function _verificarSeExisteDiferecaoNaLanCaixaGeralSQL() As String

        Dim comando = New Text.StringBuilder
        comando.AppendLine("--Verificar se tem diferença")
        comando.AppendLine("SELECT   LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("         LanCaixaGeral.Vl_Lancamento,")
        comando.AppendLine("         Sum(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa)")
        comando.AppendLine("FROM     LancamentoFluxoCaixa")
        comando.AppendLine("         INNER JOIN LanCaixaGeral ON LanCaixaGeral.Cd_PessoaUsuaria = LancamentoFluxoCaixa.Cd_PessoaUsuaria")
        comando.AppendLine("                    And LanCaixaGeral.No_LancamentoCaixaGeral = LancamentoFluxoCaixa.No_LancamentoCaixaGeral")
        comando.AppendLine("WHERE    LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("         And LancamentoFluxoCaixa.No_OrigemLancamentoFluxoCaixa = 2")
        comando.AppendLine("         And LanCaixaGeral.No_LancamentoCaixaGeral = @NoLancamentoCaixaGeral")
        comando.AppendLine("GROUP BY LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("         LanCaixaGeral.Vl_Lancamento")
        comando.AppendLine("HAVING   Abs(LanCaixaGeral.Vl_Lancamento - Sum(LancamentoFluxoCaixa.Vl_LancamentoFluxoCaixa)) >= 0.01")

        Return comando.ToString

    End Function

    ''' <summary>
    ''' DsLanCaixaGeral is pasted after IN as raw text, so it must already be a parenthesised list
    ''' of entry numbers such as (10, 11, 12). An empty or malformed list makes the statement fail
    ''' on the server. Every listed entry is marked with 1 and the conciliation date.
    ''' </summary>
    Friend Shared Function _incluirConciliacaoEmLoteSQL(ByVal DsLanCaixaGeral As String) As String

        Dim comando As New Text.StringBuilder
        comando.AppendLine("Update LanCaixaGeral")
        comando.AppendLine("SET    Ic_Conciliado = 1,")
        comando.AppendLine("       Dt_Conciliacao = @DtConciliacao")
        comando.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("       And No_LancamentoCaixaGeral IN ").AppendLine(DsLanCaixaGeral)

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Conciliates every entry of one register in one statement, whatever each entry's current
    ''' state, including entries already conciliated, whose date is overwritten.
    ''' </summary>
    Friend Shared Function _incluirConciliacaoDoCaixaSQL() As String

        Dim comando As New Text.StringBuilder
        comando.AppendLine("Update LanCaixaGeral")
        comando.AppendLine("SET    Ic_Conciliado = 1,")
        comando.AppendLine("       Dt_Conciliacao = @DtConciliacao")
        comando.AppendLine("WHERE  LanCaixaGeral.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("       AND LanCaixaGeral.Cd_Caixa = @CdCaixa")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Two statements in one batch. The first undoes conciliation for the listed entries. The
    ''' second deletes their LancamentoFluxoCaixa rows, using the same raw list, which must
    ''' therefore be a parenthesised list of entry numbers. The text contains no transaction, so
    ''' whether both succeed or fail together depends on how the caller runs the batch.
    ''' </summary>
    Friend Shared Function _excluirConciliacaoEmLoteSQL(ByVal DsLanCaixaGeral As String) As String

        Dim comando As New Text.StringBuilder
        comando.AppendLine("Update LanCaixaGeral")
        comando.AppendLine("SET    Ic_Conciliado = 0,")
        comando.AppendLine("       Dt_Conciliacao = NULL")
        comando.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("       And No_LancamentoCaixaGeral IN ").AppendLine(DsLanCaixaGeral)

        comando.AppendLine("Delete")
        comando.AppendLine("FROM   LancamentoFluxoCaixa")
        comando.AppendLine("WHERE  LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("       And No_LancamentoCaixaGeral IN ").AppendLine(DsLanCaixaGeral)
        comando.AppendLine("")


        Return comando.ToString
    End Function


    ''' <summary>
    ''' Follows a receita through its receipts to the cash entries that recorded them. All joins are
    ''' inner, so a receipt without a RecebimentoPorCaixa row or a cash entry is left out. One row
    ''' comes back for each receipt-entry link.
    ''' </summary>
    Friend Shared Function _consultarCaixaGeralPorReceitaSQL() As String


        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("       Recebimento.No_Recebimento,")
        comando.AppendLine("       LanCaixaGeral.Dt_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Ds_Historico,")
        comando.AppendLine("       LanCaixaGeral.Vl_Lancamento")

        comando.AppendLine("FROM   RecebimentoDeReceita")
        comando.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        comando.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        comando.AppendLine("       INNER JOIN RecebimentoPorCaixa On RecebimentoPorCaixa.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        comando.AppendLine("                  And RecebimentoPorCaixa.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        comando.AppendLine("       INNER JOIN LanCaixaGeral On LanCaixaGeral.Cd_PessoaUsuaria = RecebimentoPorCaixa.Cd_PessoaUsuaria")
        comando.AppendLine("                  And LanCaixaGeral.No_LancamentoCaixaGeral = RecebimentoPorCaixa.No_LancamentoCaixaGeral")
        comando.AppendLine("WHERE  RecebimentoDeReceita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("        And RecebimentoDeReceita.No_Receita =  @NoReceita")
        comando.AppendLine("")
        Return comando.ToString
    End Function


    Friend Shared Function _obterLanCaixaGeralSQL() As String

        Dim comando = New Text.StringBuilder
        comando.AppendLine("SELECT LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("       Recebimento.No_Recebimento,")
        comando.AppendLine("       LanCaixaGeral.Dt_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Ds_Historico,")
        comando.AppendLine("       LanCaixaGeral.Vl_Lancamento")
        comando.AppendLine("FROM   RecebimentoDeReceita")
        comando.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        comando.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        comando.AppendLine("       INNER JOIN RecebimentoPorCaixa On RecebimentoPorCaixa.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        comando.AppendLine("                  And RecebimentoPorCaixa.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        comando.AppendLine("       INNER JOIN LanCaixaGeral On LanCaixaGeral.Cd_PessoaUsuaria = RecebimentoPorCaixa.Cd_PessoaUsuaria")
        comando.AppendLine("                  And LanCaixaGeral.No_LancamentoCaixaGeral = RecebimentoPorCaixa.No_LancamentoCaixaGeral")
        comando.AppendLine("WHERE  RecebimentoDeReceita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("       And RecebimentoDeReceita.No_Receita =  @NoReceita")
        comando.AppendLine("       And Recebimento.No_Recebimento =  @NoRecebimento")
        comando.AppendLine("")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Gets the balance of the latest conciliated entry: rows are sorted by newest conciliation
    ''' date and then by highest entry number, and TOP 1 keeps the first. When the user has no entry
    ''' with Ic_Conciliado = 1, no row comes back. Only the value 1 counts here, while the
    ''' conciliated listing above accepts any nonzero value.
    ''' </summary>
    Friend Shared Function _obterSaldoCaixaGeralSQL(ByVal CdPessoaUsuaria As Integer) As String


        Dim comando = New Text.StringBuilder
        comando.AppendLine("")
        comando.AppendLine("SELECT TOP 1 Vl_Saldo")
        comando.AppendLine("FROM   LanCaixaGeral")
        ' The user code is written into the text as a number instead of a parameter, so this
        ' string needs no @CdPessoaUsuaria value and changes with each call.
        comando.Append("WHERE  Cd_PessoaUsuaria = ").AppendLine(CdPessoaUsuaria)
        comando.AppendLine("       And Ic_Conciliado = 1")
        comando.AppendLine("ORDER BY Dt_Conciliacao DESC, No_LancamentoCaixaGeral DESC")

        Return comando.ToString
    End Function

    ''' <summary>
    ''' Lists the cash entries that paid a given account payable, matched through the payment link
    ''' on user, date and entry number. Inner joins drop payments that have no cash entry. The left
    ''' join to Pessoa keeps rows whose Cd_Funcionario matches no person, with a null Nm_Pessoa.
    ''' </summary>
    Friend Shared Function _cosultarLancamentoCaixaGeralPorContaAPagarSQL() As String

        Dim comando = New Text.StringBuilder
        comando.AppendLine("Select LanCaixaGeral.No_LancamentoCaixaGeral,")
        comando.AppendLine("       Pagamento.Cd_Pagamento,")
        comando.AppendLine("       LanCaixaGeral.Dt_Lancamento,")
        comando.AppendLine("       LanCaixaGeral.Ds_Historico,")
        comando.AppendLine("       LanCaixaGeral.Vl_Lancamento,")
        comando.AppendLine("       Pessoa.Nm_Pessoa")
        comando.AppendLine("From   PagamentoDeConta")
        comando.AppendLine("       INNER JOIN Pagamento On PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        comando.AppendLine("                  And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        comando.AppendLine("       INNER JOIN PagamentoPorCaixa On PagamentoDeConta.Cd_PessoaUsuaria = PagamentoPorCaixa.Cd_PessoaUsuaria")
        comando.AppendLine("                  And PagamentoDeConta.Cd_Pagamento = PagamentoPorCaixa.Cd_Pagamento")
        comando.AppendLine("       INNER JOIN LanCaixaGeral On PagamentoPorCaixa.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        comando.AppendLine("                  And PagamentoPorCaixa.Dt_Lancamento = LanCaixaGeral.Dt_Lancamento")
        comando.AppendLine("                  And PagamentoPorCaixa.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        comando.AppendLine("       LEFT  JOIN Pessoa ON Pessoa.Cd_Pessoa = PagamentoDeConta.Cd_Funcionario")
        comando.AppendLine("WHERE  PagamentoDeConta.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comando.AppendLine("       And PagamentoDeConta.No_ContasAPagar = @NoContaAPagar")
        comando.AppendLine("")

        Return comando.ToString
    End Function

End Class
