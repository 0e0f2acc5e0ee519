''' <summary>
''' Builds SQL Server command text for the ItemTransfEmbalagem table as parameterized strings, which
''' callers run with their own parameter binding. The select builders join Produto twice, once for
''' the Baixa product and once for the Entrada product, both matched on the same Cd_PessoaUsuaria,
''' and add optional filters; the existence query reads the table alone. Insert, update and delete
''' address a row by Cd_PessoaUsuaria plus No_Transferencia. The PAF helpers come in pairs: an
''' update stores a checksum, either per row or as a table row count, and a matching select
''' recomputes it and returns the difference, so a validation only means something after its update
''' has run.
''' </summary>
Friend Class ItemTransfEmbalagemDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New Text.StringBuilder

        Return _sql.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal NoTransferencia As Integer = Nothing) As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_KardexBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_KardexEntrada,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_ProdutoBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_ProdutoEntrada,")
        _sql.AppendLine("       Produto.Nm_Produto As Nm_ProdutoBaixa,")
        _sql.AppendLine("       ProdutoEntrada.Nm_Produto As Nm_ProdutoEntrada,")
        _sql.AppendLine("       ItemTransfEmbalagem.Ic_Sincronizado,")
        _sql.AppendLine("       ItemTransfEmbalagem.No_Transferencia,")
        _sql.AppendLine("       ItemTransfEmbalagem.Qt_UnidadeBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Qt_UnidadeEntrada,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over the columns of the joined row, so a
        ' change in either joined Produto row can also change No_CheckSum, not just a change to
        ' ItemTransfEmbalagem.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemTransfEmbalagem")
        ' Inner joins drop any item whose Baixa or Entrada product has no Produto row for the same
        ' Cd_PessoaUsuaria, so such items never appear in this result.
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemTransfEmbalagem.Cd_PessoaUsuaria")
        _sql.AppendLine("       And Produto.Cd_Produto = ItemTransfEmbalagem.Cd_ProdutoBaixa")
        _sql.AppendLine("       INNER JOIN Produto As ProdutoEntrada On ProdutoEntrada.Cd_PessoaUsuaria = ItemTransfEmbalagem.Cd_PessoaUsuaria")
        _sql.AppendLine("       And ProdutoEntrada.Cd_Produto = ItemTransfEmbalagem.Cd_ProdutoEntrada")

        ' Starts False, so the first active filter emits WHERE and any later one emits And; this
        ' keeps the text valid whichever subset of filters is active.
        Dim _flWhereUtilizada As Boolean

        ' For an Integer, comparing with Nothing compares with 0, so a real value of 0 cannot be
        ' used as a filter and is skipped.
        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Example: CdPessoaUsuaria = 0 and NoTransferencia = 7 gives only "WHERE
        ' ItemTransfEmbalagem.No_Transferencia=@NoTransferencia". Both nonzero gives WHERE, the
        ' first condition, And, then the second. Both 0 gives no WHERE and returns every joined
        ' row.
        If (NoTransferencia <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.No_Transferencia=@NoTransferencia")
        End If

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but both arguments must be passed. Zero
    ''' values still drop their filter, so passing 0 for both returns all rows rather than one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_KardexBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_KardexEntrada,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_ProdutoBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_ProdutoEntrada,")
        _sql.AppendLine("       Produto.Nm_Produto As Nm_ProdutoBaixa,")
        _sql.AppendLine("       ProdutoEntrada.Nm_Produto As Nm_ProdutoEntrada,")
        _sql.AppendLine("       ItemTransfEmbalagem.Ic_Sincronizado,")
        _sql.AppendLine("       ItemTransfEmbalagem.No_Transferencia,")
        _sql.AppendLine("       ItemTransfEmbalagem.Qt_UnidadeBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Qt_UnidadeEntrada,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemTransfEmbalagem")
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemTransfEmbalagem.Cd_PessoaUsuaria")
        _sql.AppendLine("       And Produto.Cd_Produto = ItemTransfEmbalagem.Cd_ProdutoBaixa")
        _sql.AppendLine("       INNER JOIN Produto As ProdutoEntrada On ProdutoEntrada.Cd_PessoaUsuaria = ItemTransfEmbalagem.Cd_PessoaUsuaria")
        _sql.AppendLine("       And ProdutoEntrada.Cd_Produto = ItemTransfEmbalagem.Cd_ProdutoEntrada")

        Dim _flWhereUtilizada As Boolean

        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (NoTransferencia <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.No_Transferencia=@NoTransferencia")
        End If

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Lists only ItemTransfEmbalagem columns, with no joins and no checksum. A row is therefore
    ''' found here even when its Produto rows are missing, while the joined selects would not return
    ''' it.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_PessoaUsuaria,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_KardexBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_KardexEntrada,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_ProdutoBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Cd_ProdutoEntrada,")
        _sql.AppendLine("       ItemTransfEmbalagem.Ic_Sincronizado,")
        _sql.AppendLine("       ItemTransfEmbalagem.No_Transferencia,")
        _sql.AppendLine("       ItemTransfEmbalagem.Qt_UnidadeBaixa,")
        _sql.AppendLine("       ItemTransfEmbalagem.Qt_UnidadeEntrada")
        ' Without the Produto joins, the filters below apply directly to the base table.
        _sql.AppendLine("FROM   ItemTransfEmbalagem")

        Dim _flWhereUtilizada As Boolean

        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (NoTransferencia <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.No_Transferencia=@NoTransferencia")
        End If

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Returns only No_CheckSum, using the same joins and filters as the full select, so its value
    ''' matches the No_CheckSum that _obterSQLSelect returns for the same row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   ItemTransfEmbalagem")
        _sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemTransfEmbalagem.Cd_PessoaUsuaria")
        _sql.AppendLine("       And Produto.Cd_Produto = ItemTransfEmbalagem.Cd_ProdutoBaixa")
        _sql.AppendLine("       INNER JOIN Produto As ProdutoEntrada On ProdutoEntrada.Cd_PessoaUsuaria = ItemTransfEmbalagem.Cd_PessoaUsuaria")
        _sql.AppendLine("       And ProdutoEntrada.Cd_Produto = ItemTransfEmbalagem.Cd_ProdutoEntrada")

        Dim _flWhereUtilizada As Boolean

        If (CdPessoaUsuaria <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If (NoTransferencia <> Nothing) Then
            If (Not _flWhereUtilizada) Then
                _sql.AppendLine("WHERE    ")
                _flWhereUtilizada = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("ItemTransfEmbalagem.No_Transferencia=@NoTransferencia")
        End If

        Return _sql.ToString()

    End Function


    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("INSERT INTO ItemTransfEmbalagem")
        _sql.AppendLine("           (Cd_KardexBaixa")
        _sql.AppendLine("           ,Cd_KardexEntrada")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Cd_ProdutoBaixa")
        _sql.AppendLine("           ,Cd_ProdutoEntrada")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,No_Transferencia")
        _sql.AppendLine("           ,Qt_UnidadeBaixa")
        _sql.AppendLine("           ,Qt_UnidadeEntrada)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_KardexBaixa")
        _sql.AppendLine("           ,@Cd_KardexEntrada")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Cd_ProdutoBaixa")
        _sql.AppendLine("           ,@Cd_ProdutoEntrada")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@No_Transferencia")
        _sql.AppendLine("           ,@Qt_UnidadeBaixa")
        _sql.AppendLine("           ,@Qt_UnidadeEntrada)")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' The key pair, Cd_PessoaUsuaria and No_Transferencia, appears only in WHERE, so an update can
    ''' never move a row to another key. Every other stored column is overwritten, so all of their
    ''' parameters must be supplied.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("Update ItemTransfEmbalagem")
        _sql.AppendLine("SET    Cd_KardexBaixa = @Cd_KardexBaixa")
        _sql.AppendLine("      ,Cd_KardexEntrada = @Cd_KardexEntrada")
        _sql.AppendLine("      ,Cd_ProdutoBaixa = @Cd_ProdutoBaixa")
        _sql.AppendLine("      ,Cd_ProdutoEntrada = @Cd_ProdutoEntrada")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Qt_UnidadeBaixa = @Qt_UnidadeBaixa")
        _sql.AppendLine("      ,Qt_UnidadeEntrada = @Qt_UnidadeEntrada")
        ' Both key parts must match. If no row matches, nothing is updated and no error is raised
        ' by the statement itself.
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Transferencia = @No_Transferencia")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Uses the same two-part key as the update. It does not touch CheckSumTabela, so the
    ''' table-level count stays stale until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   ItemTransfEmbalagem")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Transferencia = @No_Transferencia")

        Return _sql.ToString()

    End Function


    ''' <summary>
    ''' Stores a per-row checksum in No_CheckSumPAF for the keyed row. Its literal and column list
    ''' must stay in the same order as in _selectValidarCheckSumDeRegistroPAFSQL, or every
    ''' validation returns a nonzero difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("Update ItemTransfEmbalagem")
        ' A fixed string literal is hashed together with the non-key columns. Cd_PessoaUsuaria and
        ' No_Transferencia are left out because they identify the row.
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_KardexBaixa")
        _sql.AppendLine("      ,Cd_KardexEntrada")
        _sql.AppendLine("      ,Cd_ProdutoBaixa")
        _sql.AppendLine("      ,Cd_ProdutoEntrada")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Qt_UnidadeBaixa")
        _sql.AppendLine("      ,Qt_UnidadeEntrada)")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Transferencia = @No_Transferencia")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Records the table's current row count as its checksum in CheckSumTabela. If there is no row
    ''' for 'ItemTransfEmbalagem', nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New Text.StringBuilder

        _sql.AppendLine("UPDATE CheckSumTabela")
        ' The subquery counts every row in the table regardless of user, so the stored value
        ' covers the whole table.
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ItemTransfEmbalagem)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'ItemTransfEmbalagem'")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Returns the current row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL;
    ''' 0 means the count is unchanged since that update ran.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New Text.StringBuilder

        ' Example: with 5 rows stored and 6 rows now, Qt_DiferencaCheckSum is 1; after one delete
        ' it is -1. If CheckSumTabela has no matching row, the subquery yields NULL and so does
        ' the difference.
        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'ItemTransfEmbalagem') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   ItemTransfEmbalagem")

        Return _sql.ToString()

    End Function

    ''' <summary>
    ''' Recomputes the row checksum exactly as _selectUpDateCheckSumDeRegistroPAFSQL stores it and
    ''' subtracts it from the stored value; 0 means the listed columns are unchanged since that
    ''' update.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New Text.StringBuilder

        ' Any edit to these columns made without rerunning the row checksum update makes the
        ' result nonzero. If No_CheckSumPAF was never set, the result is NULL. If no row matches
        ' the key, no row is returned.
        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_KardexBaixa")
        _sql.AppendLine("      ,Cd_KardexEntrada")
        _sql.AppendLine("      ,Cd_ProdutoBaixa")
        _sql.AppendLine("      ,Cd_ProdutoEntrada")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Qt_UnidadeBaixa")
        _sql.AppendLine("      ,Qt_UnidadeEntrada)")
        _sql.AppendLine("FROM   ItemTransfEmbalagem")
        _sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       And No_Transferencia = @No_Transferencia")

        Return _sql.ToString()

    End Function

End Class
