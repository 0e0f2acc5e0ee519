' Builds SQL Server statements as text for the PagamentoPorCaixa table and runs none of them;
' callers must attach the parameters themselves and execute the result. Each row is keyed by four
' values: Cd_Pagamento, Cd_PessoaUsuaria, Dt_Lancamento and No_LancamentoCaixaGeral. The SELECT
' builders share one pattern: a fixed column list, then one WHERE condition for each key argument
' that is not zero or the default date. Two naming schemes exist for parameters: the SELECT
' builders use @CdPagamento style, while insert, update, delete and checksum statements use
' @Cd_Pagamento style, so the caller's parameter names must match the builder it used.
Imports System.Text

''' <summary>
''' Every member is Shared and returns a freshly built string with no shared state, so the functions
''' can be called in any order and from any thread.
''' </summary>
Friend Class PagamentoPorCaixaDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Every argument is optional, and an argument left at its default adds no condition, so
    ''' calling with no arguments yields an unfiltered SELECT of the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(
                                Optional ByVal CdPagamento As Integer = 0,
                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                Optional ByVal DtLancamento As Date = Nothing,
                                Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As String

        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       PagamentoPorCaixa.Cd_Pagamento,")
        sql.AppendLine("       PagamentoPorCaixa.Cd_PessoaUsuaria,")
        sql.AppendLine("       PagamentoPorCaixa.Dt_Lancamento,")
        sql.AppendLine("       PagamentoPorCaixa.Ic_Sincronizado,")
        sql.AppendLine("       PagamentoPorCaixa.No_LancamentoCaixaGeral,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row, so a caller can compare
        ' this value with the one from _obterNoCheckSumSQLSelect to see whether the row changed
        ' between reads.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   PagamentoPorCaixa")

        ' blnPossuiWhere starts False, so the first active filter writes WHERE and each later one
        ' writes And; e.g. CdPagamento=5 and DtLancamento set yields WHERE
        ' Cd_Pagamento=@CdPagamento And Dt_Lancamento=@DtLancamento.
        Dim blnPossuiWhere As Boolean
        ' For an Integer, comparing with Nothing means comparing with 0, so a real key of 0 can
        ' never be filtered on and instead widens the query to all values of that column.
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' For a Date, Nothing is Date.MinValue (01/01/0001 00:00:00), so only that exact value is
        ' treated as no filter; the comparison includes the time part.
        If DtLancamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The condition uses equality on the full date and time, so a date-only argument
            ' matches only rows stored at midnight.
            sql.AppendLine("PagamentoPorCaixa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The filter logic is the same as in _consultarSQLSelect, but all four arguments are required;
    ''' they are ByRef yet only read here, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef DtLancamento As Date,
                                ByRef NoLancamentoCaixaGeral As Integer) As String

        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       PagamentoPorCaixa.Cd_Pagamento,")
        sql.AppendLine("       PagamentoPorCaixa.Cd_PessoaUsuaria,")
        sql.AppendLine("       PagamentoPorCaixa.Dt_Lancamento,")
        sql.AppendLine("       PagamentoPorCaixa.Ic_Sincronizado,")
        sql.AppendLine("       PagamentoPorCaixa.No_LancamentoCaixaGeral,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   PagamentoPorCaixa")

        Dim blnPossuiWhere As Boolean
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' The filter rules match the other SELECT builders, and no checksum column is returned, so a
    ''' caller can simply test whether any row comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef DtLancamento As Date,
                                ByRef NoLancamentoCaixaGeral As Integer) As String

        Dim sql As New StringBuilder
        ' The first two columns come in a different order than in the other SELECTs
        ' (Cd_PessoaUsuaria before Cd_Pagamento), which matters to any reader that reads columns
        ' by position.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       PagamentoPorCaixa.Cd_PessoaUsuaria,")
        sql.AppendLine("       PagamentoPorCaixa.Cd_Pagamento,")
        sql.AppendLine("       PagamentoPorCaixa.Dt_Lancamento,")
        sql.AppendLine("       PagamentoPorCaixa.Ic_Sincronizado,")
        sql.AppendLine("       PagamentoPorCaixa.No_LancamentoCaixaGeral")
        sql.AppendLine("FROM   PagamentoPorCaixa")

        Dim blnPossuiWhere As Boolean
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same filters as the other builders, but only the row checksum is returned; with all four
    ''' keys set it identifies at most one row's checksum, and with none set it returns one checksum
    ''' per row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(
                                ByRef CdPagamento As Integer,
                                ByRef CdPessoaUsuaria As Integer,
                                ByRef DtLancamento As Date,
                                ByRef NoLancamentoCaixaGeral As Integer) As String

        Dim sql As New StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   PagamentoPorCaixa")

        Dim blnPossuiWhere As Boolean
        If CdPagamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_Pagamento=@CdPagamento")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtLancamento <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.Dt_Lancamento=@DtLancamento")
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            If blnPossuiWhere = False Then
                sql.AppendLine("WHERE    ")
                blnPossuiWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("PagamentoPorCaixa.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder
        sql.AppendLine("INSERT INTO PagamentoPorCaixa")
        sql.AppendLine("           (Cd_Pagamento")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_Lancamento")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_LancamentoCaixaGeral)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Pagamento")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_Lancamento")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_LancamentoCaixaGeral)")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado is changed; the WHERE needs all four keys, so a key value that does not
    ''' match exactly updates no row and raises no error in the SQL itself.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update PagamentoPorCaixa")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        sql.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same four-key match as the update, so at most the rows sharing that exact
    ''' combination are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   PagamentoPorCaixa")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        sql.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        Return sql.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Update PagamentoPorCaixa")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        sql.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of PagamentoPorCaixa in the CheckSumTabela row whose Nm_Tabela
    ''' is 'PagamentoPorCaixa'; if that row is absent, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        ' The scalar subquery is evaluated once for the UPDATE, so the stored value is the table's
        ' row count at the moment the statement runs.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PagamentoPorCaixa)")
        sql.AppendLine("WHERE  Nm_Tabela = 'PagamentoPorCaixa'")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Pairs with _selectUpDateCheckSumDeTabelaPAFSQL: it returns the current row count minus the
    ''' count stored by that update.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sql As New StringBuilder
        ' Worked case: with 12 rows now and 10 stored, Qt_DiferencaCheckSum is 2; with equal
        ' counts it is 0; a missing CheckSumTabela row makes the subquery NULL and so the whole
        ' result NULL.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'PagamentoPorCaixa') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   PagamentoPorCaixa")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds a SELECT that subtracts a freshly computed BINARY_CHECKSUM from the stored
    ''' No_ChecksumPAF, with the row picked by the same four key parameters as
    ''' _selectUpDateCheckSumDeRegistroPAFSQL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_Pagamento = @Cd_Pagamento")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Lancamento = @Dt_Lancamento")
        sql.AppendLine("       And No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        Return sql.ToString
    End Function
End Class
