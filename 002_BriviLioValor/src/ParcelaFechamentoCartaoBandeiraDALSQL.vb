' Builds the SQL text for reading and writing the ParcelaFechamentoCartaoBandeira table, and
' returns it as strings for other code to run. Four selects share one filter pattern: each key
' argument that is nonzero adds an equality test on a named placeholder, joined with WHERE for the
' first test and And for the rest. The insert, update and delete statements use a fixed
' four-column key. The two listing queries and the delete batch always need the user and closing
' placeholders. The caller must bind a value to every placeholder that ends up in the returned
' text. The selects name placeholders like @CdPessoaUsuaria, while the insert, update and delete
' use @Cd_PessoaUsuaria, so the parameter names must follow the method being called.
Imports System.Text

''' <summary>
''' Holds no state. Every member is a Shared function that builds a fresh StringBuilder, so calls
''' can be made in any order and never affect one another.
''' </summary>
Friend Class ParcelaFechamentoCartaoBandeiraDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New StringBuilder

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Each filter argument is left out of the query when it keeps its default, so a value of 0
    ''' cannot itself be searched for. With CdPessoaUsuaria = 5 and NoParcela = 2 and all else
    ''' default, the text ends with "WHERE", the Cd_PessoaUsuaria test, "And", and the No_Parcela
    ''' test. With no arguments there is no WHERE clause at all and every joined row is returned.
    ''' Argument values are never put into the text; they only decide which placeholders appear.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdBandeiraCartao As Integer = 0,
                                               Optional CdFechamentoCartao As Integer = 0,
                                               Optional CdPessoaUsuaria As Integer = 0,
                                               Optional CdSeqDespesa As Integer = 0,
                                               Optional DtCreditoBancoInicial As Date = Nothing,
                                               Optional DtCreditoBancoFinal As Date = Nothing,
                                               Optional NoItemDespesa As Integer = 0,
                                               Optional NoLanCcBancaria As Integer = 0,
                                               Optional NoParcela As Integer = 0) As String

        Dim _sql As New StringBuilder

        ' The column list and the joins here match _obterSQLSelect, and the joins also match
        ' _obterNoCheckSumSQLSelect. A checksum read here can only be compared with one read there
        ' while those FROM clauses stay the same.
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Ic_Sincronizado,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_ItemDespesa,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_LanCcBancaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Vl_Venda,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao,")
        _sql.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        _sql.AppendLine("       Despesa.No_Despesa,")
        ' BINARY_CHECKSUM(*) is computed over every column of the joined row. A change in the
        ' parcel row or in a joined column changes No_CheckSum, which lets a caller detect that a
        ' row changed since it was read.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        ' The INNER JOIN drops any parcel whose user and brand pair has no BandeiraCartao row. The
        ' LEFT JOIN on Despesa keeps parcels with no matching expense, and for those No_Despesa
        ' comes back NULL.
        _sql.AppendLine("INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                          AND BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        _sql.AppendLine("LEFT JOIN  Despesa ON Despesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                   AND Despesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")

        ' A Boolean starts as False, so the first active filter writes WHERE and sets the flag,
        ' and every later filter writes And. Each block appends its keyword and its condition as
        ' separate lines, so the line breaks from AppendLine keep the tokens apart.
        Dim _flagWhere As Boolean
        If CdBandeiraCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If CdFechamentoCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdSeqDespesa <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa=@CdSeqDespesa")
        End If
        ' The date range is applied only when both ends are set. A single date on its own is
        ' ignored, because CDate(Nothing) is Date.MinValue, the same as an omitted argument.
        ' BETWEEN includes both ends, so passing the same date twice matches that exact value.
        If DtCreditoBancoInicial <> CDate(Nothing) And DtCreditoBancoFinal <> CDate(Nothing) Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            ' One placeholder pair is added for the range, so the caller binds both
            ' @DtCreditoBancoInicial and @DtCreditoBancoFinal whenever this line is present.
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco Between @DtCreditoBancoInicial AND @DtCreditoBancoFinal")
        End If
        If NoItemDespesa <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.No_ItemDespesa=@NoItemDespesa")
        End If
        If NoLanCcBancaria <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoParcela <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.No_Parcela=@NoParcela")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Returns the same columns and joins as _consultarSQLSelect, but only the four key columns can
    ''' filter. When all four are nonzero, the WHERE matches the key used by _consultarSQLUpdate and
    ''' _consultarSQLDelete. The arguments are declared ByRef but are only read; none is assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBandeiraCartao As Integer, _
                                           ByRef CdFechamentoCartao As Integer, _
                                           ByRef CdPessoaUsuaria As Integer, _
                                           ByRef NoParcela As Integer) As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Ic_Sincronizado,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_ItemDespesa,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_LanCcBancaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Vl_Venda,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao,")
        _sql.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        _sql.AppendLine("       Despesa.No_Despesa,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                          AND BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        _sql.AppendLine("LEFT JOIN  Despesa ON Despesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                   AND Despesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")

        ' Follows the same WHERE-then-And rule, in the fixed order brand, closing, user, parcel.
        ' Any subset of nonzero keys gives valid SQL, and if all four are zero the query returns
        ' every joined row.
        Dim _flagWhere As Boolean
        If CdBandeiraCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If CdFechamentoCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoParcela <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.No_Parcela=@NoParcela")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Reads the table with no joins and no checksum. A parcel is therefore found even when no
    ''' BandeiraCartao row matches it, which the joined selects would exclude. Its column list
    ''' starts with Cd_PessoaUsuaria, in a different order from the other selects, so callers
    ''' reading by position must use this order.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBandeiraCartao As Integer, _
                                            ByRef CdFechamentoCartao As Integer, _
                                            ByRef CdPessoaUsuaria As Integer, _
                                            ByRef NoParcela As Integer) As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Ic_Sincronizado,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_ItemDespesa,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_LanCcBancaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Vl_Venda,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao")
        _sql.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")

        ' Uses the same conditional filter chain as the other key-based selects. If every key is
        ' zero, the query returns every row of the table.
        Dim _flagWhere As Boolean
        If CdBandeiraCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If CdFechamentoCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoParcela <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.No_Parcela=@NoParcela")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum column. The FROM clause and joins match the full selects, so for
    ''' the same key the value matches the No_CheckSum those selects return for that row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBandeiraCartao As Integer, _
                                                     ByRef CdFechamentoCartao As Integer, _
                                                     ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef NoParcela As Integer) As String

        Dim _sql As New StringBuilder

        ' BINARY_CHECKSUM(*) here still covers the columns of all joined tables, even though no
        ' other column is selected.
        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                          AND BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        _sql.AppendLine("LEFT JOIN  Despesa ON Despesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                   AND Despesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")

        ' Uses the same four key filters as _obterSQLSelect. With all four set, at most one
        ' checksum per stored key is expected, and none when the row or its brand join is missing.
        Dim _flagWhere As Boolean
        If CdBandeiraCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If CdFechamentoCartao <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoParcela <> 0 Then
            If Not _flagWhere Then
                _sql.AppendLine("WHERE    ")
                _flagWhere = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ParcelaFechamentoCartaoBandeira.No_Parcela=@NoParcela")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Writes all twelve table columns in one statement, so the caller binds all twelve
    ''' underscore-named placeholders, even for values it leaves empty. This text covers no columns
    ''' beyond these twelve.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("INSERT INTO ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("           (Cd_BandeiraCartao")
        _sql.AppendLine("           ,Cd_FechamentoCartao")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_SeqDespesa")
        _sql.AppendLine("           ,Dt_CreditoBanco")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,No_ItemDespesa")
        _sql.AppendLine("           ,No_LanCcBancaria")
        _sql.AppendLine("           ,No_Parcela")
        _sql.AppendLine("           ,Vl_Venda")
        _sql.AppendLine("           ,Cd_RecebivelCartao")
        _sql.AppendLine("           ,Cd_BaixaRecebivelCartao)")
        _sql.AppendLine("VALUES")
        ' The placeholder order matches the column list above one for one. Adding a column means
        ' adding it to both lists at the same position.
        _sql.AppendLine("           (@Cd_BandeiraCartao")
        _sql.AppendLine("           ,@Cd_FechamentoCartao")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_SeqDespesa")
        _sql.AppendLine("           ,@Dt_CreditoBanco")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@No_ItemDespesa")
        _sql.AppendLine("           ,@No_LanCcBancaria")
        _sql.AppendLine("           ,@No_Parcela")
        _sql.AppendLine("           ,@Vl_Venda")
        _sql.AppendLine("           ,@Cd_RecebivelCartao")
        _sql.AppendLine("           ,@Cd_BaixaRecebivelCartao)")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Overwrites every non-key column at once, so a caller changing one field must still bind the
    ''' current values of the other seven. The four key columns are never changed by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("Update ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("SET    Cd_SeqDespesa = @Cd_SeqDespesa")
        _sql.AppendLine("      ,Dt_CreditoBanco = @Dt_CreditoBanco")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,No_ItemDespesa = @No_ItemDespesa")
        _sql.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        _sql.AppendLine("      ,Vl_Venda = @Vl_Venda")
        _sql.AppendLine("      ,Cd_RecebivelCartao = @Cd_RecebivelCartao")
        _sql.AppendLine("      ,Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao")
        ' Targets the same four-column key as _consultarSQLDelete. When the key matches no row,
        ' nothing is updated and no error is raised by the SQL itself.
        _sql.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        _sql.AppendLine("       And Cd_FechamentoCartao = @Cd_FechamentoCartao")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Parcela = @No_Parcela")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Removes a single parcel row by its four-column key. Linked LanCcBancaria, Despesa and
    ''' ItemDespesa rows are left alone; only _excluirParcelaFechamentoCartaoBandeiraSQL removes
    ''' those.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        _sql.AppendLine("       And Cd_FechamentoCartao = @Cd_FechamentoCartao")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Parcela = @No_Parcela")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Lists all parcels of one closing for one user, with the brand name and the expense number.
    ''' Both placeholders always appear, so both must be bound. Parcels whose brand is missing from
    ''' BandeiraCartao are left out by the INNER JOIN.
    ''' </summary>
    Friend Shared Function _consultarParcelaFechamentoCartaoBandeiraSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT   BandeiraCartao.Nm_BandeiraCartao,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.No_Parcela,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.Vl_Venda,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.No_LanCcBancaria,")
        _sql.AppendLine("         Despesa.No_Despesa")
        _sql.AppendLine("FROM     ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("         INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                    AND BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        _sql.AppendLine("         LEFT JOIN  Despesa ON Despesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _sql.AppendLine("                    AND Despesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")
        _sql.AppendLine("WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("         And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = @CdFechamentoCartao")
        ' Groups rows by brand name first, then orders each brand's parcels by number and credit
        ' date. Two brands with the same name would share one group.
        _sql.AppendLine("ORDER BY BandeiraCartao.Nm_BandeiraCartao,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.No_Parcela,")
        _sql.AppendLine("         ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Reads one brand's parcels within one closing, including the No_LanCcBancaria, No_ItemDespesa
    ''' and Cd_SeqDespesa links. These links point to the rows that the delete batch removes. There
    ''' are no joins, so parcels are returned even without a matching brand or expense.
    ''' </summary>
    Friend Shared Function _consultarParcelaFechamentoCartaoBandeiraParaExclusaoSQL() As String

        Dim _sql As New StringBuilder

        _sql.AppendLine("SELECT ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_Parcela,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Vl_Venda,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_LanCcBancaria,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.No_ItemDespesa,")
        _sql.AppendLine("       ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")
        _sql.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("WHERE  ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = @CdFechamentoCartao")
        _sql.AppendLine("       And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = @CdBandeiraCartao")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Returns one multi-statement batch that deletes every parcel of a closing for a user, then
    ''' the bank entries, expense items and expenses they referenced. The parcels are first copied
    ''' to a temp table, because once they are deleted their links to the other tables are gone. The
    ''' temp table is local to the session, so the whole text must run as one batch on one
    ''' connection.
    ''' </summary>
    Friend Shared Function _excluirParcelaFechamentoCartaoBandeiraSQL() As String

        Dim _sql As New StringBuilder

        ' Drops any temp table with this name already in the session. Without this, SELECT INTO
        ' would fail, because it creates the table and cannot write into an existing one.
        _sql.AppendLine("IF object_id('tempdb..#TempParcelaFechamentoCartaoBandeira') IS NOT NULL")
        _sql.AppendLine("DROP TABLE #TempParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("")
        ' Takes a snapshot of the parcels before they are deleted. The three later deletes join to
        ' this copy to find the linked LanCcBancaria and Despesa rows.
        _sql.AppendLine("SELECT *")
        _sql.AppendLine("INTO  #TempParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("FROM  ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("WHERE ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("      And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = @CdFechamentoCartao")

        ' Deletes the parcels before their bank entries and expenses. Parcels that reference rows
        ' no longer present are never left in the table.
        _sql.AppendLine("Delete")
        _sql.AppendLine("FROM   ParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("WHERE  ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _sql.AppendLine("       And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = @CdFechamentoCartao")

        ' Deletes only bank entries whose user and No_LanCcBancaria match a copied parcel. A
        ' parcel with a NULL No_LanCcBancaria matches nothing, because NULL equality is never
        ' true.
        _sql.AppendLine("Delete LanCcBancaria")
        _sql.AppendLine("From   LanCcBancaria")
        _sql.AppendLine("       INNER JOIN #TempParcelaFechamentoCartaoBandeira ON #TempParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        _sql.AppendLine("	                                                  AND #TempParcelaFechamentoCartaoBandeira.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        _sql.AppendLine("")
        ' Deletes expense items through their parent Despesa. This must run before the Despesa
        ' delete below, because once the parent is gone the join finds no rows and the items would
        ' remain.
        _sql.AppendLine("Delete ItemDespesa")
        _sql.AppendLine("From   ItemDespesa")
        _sql.AppendLine("       INNER JOIN Despesa On Despesa.Cd_PessoaUsuaria = ItemDespesa.Cd_PessoaUsuaria")
        _sql.AppendLine("	                      And Despesa.Cd_SeqDespesa = ItemDespesa.Cd_SeqDespesa")
        _sql.AppendLine("       INNER JOIN #TempParcelaFechamentoCartaoBandeira ON #TempParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        _sql.AppendLine("	                                                  AND #TempParcelaFechamentoCartaoBandeira.Cd_SeqDespesa = Despesa.Cd_SeqDespesa")
        _sql.AppendLine("")
        ' Removes the expenses that the copied parcels referenced by user and Cd_SeqDespesa. Each
        ' expense is removed once, even if several parcels point to it, since the join only
        ' selects rows to delete.
        _sql.AppendLine("Delete Despesa")
        _sql.AppendLine("From   Despesa")
        _sql.AppendLine("       INNER JOIN #TempParcelaFechamentoCartaoBandeira ON #TempParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = Despesa.Cd_PessoaUsuaria")
        _sql.AppendLine("	                                                  AND #TempParcelaFechamentoCartaoBandeira.Cd_SeqDespesa = Despesa.Cd_SeqDespesa")
        _sql.AppendLine("")
        ' Drops the temp table at the end, so a later run of this batch on the same connection
        ' starts clean.
        _sql.AppendLine("IF object_id('tempdb..#TempParcelaFechamentoCartaoBandeira') IS NOT NULL")
        _sql.AppendLine("DROP TABLE #TempParcelaFechamentoCartaoBandeira")
        _sql.AppendLine("")


        Return _sql.ToString

    End Function

End Class
