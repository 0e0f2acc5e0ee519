' Builds T-SQL text for SQL Server; no method runs anything, and the caller binds the @ parameters
' each batch names. One batch merges listed cash sessions into a target session across nine record
' tables, recording each row's previous session in Cd_CaixaOrigem. Two others read that column
' back: one to return rows to their previous sessions, one to list which sessions were merged in.
' LanCaixaGeral has no such column and follows its linked Sangria row in both directions. The
' payroll pair filters sessions identically and should run as sum, then tag, with the same
' parameters, because tagged sessions drop out of the sum.
Imports System.Data.SqlClient

Imports BriviLio.Valor.Comum.Extensoes

Partial Class CaixaDALSQL

    Friend Shared Function _unirCaixasAEsseCaixaSQL(ByVal DsCaixas As String) As String

        Dim Sql As New Text.StringBuilder

        ' The list is pasted into the SQL text rather than bound as a parameter, so each item is
        ' trimmed of spaces and single quotes and kept only if it parses as a Long. For example,
        ' "'12', 7,abc" becomes "12,7".
        If Not String.IsNullOrEmpty(DsCaixas) Then
            Dim Codigos As New List(Of String)
            For Each Item As String In DsCaixas.Split(","c)
                Dim Codigo As Long
                ' Spaces are trimmed before quotes, so " '12' " becomes "12". Long.TryParse also
                ' accepts leading spaces left inside quotes. Re-emitting the parsed number
                ' normalizes the text, so "007" is pasted as 7.
                If Long.TryParse(Item.Trim().Trim("'"c), Codigo) Then Codigos.Add(Codigo.ToString())
            Next
            ' Joined with no spaces. Duplicates are kept, which IN tolerates: "7,7" matches the
            ' same rows as "7".
            DsCaixas = String.Join(",", Codigos)
        End If

        ' Cd_CaixaOrigem is set from Cd_Caixa in the same SET as the reassignment. SQL Server
        ' evaluates the right-hand sides against the row before the update, so it receives the old
        ' session code.
        Sql.AppendLine("UPDATE Abastecimento")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        ' Each IN list is written with Append, so this empty AppendLine ends that line. The next
        ' UPDATE then starts on its own line of the batch.
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE CartaFrete")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE CupomFiscal")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")
        ' DivergenciaCaixa is matched on Cd_Caixa alone, with no Cd_PessoaUsuaria condition. The
        ' undo and listing queries use the same condition.
        Sql.AppendLine("UPDATE DivergenciaCaixa")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.Append("WHERE  Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE NotaSaida")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE Recebimento")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE Sangria")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE SangriaNaoRegistrada")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' String concatenation here yields the same text as the Append chain used by the other
        ' tables.
        Sql.Append("       And Cd_Caixa IN (" + DsCaixas + ")")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE Vale")
        Sql.AppendLine("SET    Cd_CaixaOrigem = Cd_Caixa,")
        Sql.AppendLine("       Cd_Caixa = @CdCaixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")
        ' This statement must run after the Sangria update. It copies Sangria's session code,
        ' which by now is @CdCaixa, onto the general cash entries linked to each withdrawal by
        ' user and No_LancamentoCaixaGeral.
        Sql.AppendLine("Update LanCaixaGeral")
        ' The new session code comes from the joined Sangria row rather than from @CdCaixa.
        ' Entries with no matching Sangria are excluded by the INNER JOIN and keep their session.
        Sql.AppendLine("Set    Cd_Caixa = Sangria.Cd_Caixa")
        Sql.AppendLine("FROM   LanCaixaGeral")
        ' Traced: a withdrawal in session 12 was just moved to 40 above, so its general entry,
        ' still in 12, matches both the IN list and the <> test and becomes 40.
        Sql.AppendLine("       INNER JOIN Sangria ON Sangria.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        Sql.AppendLine("                  And Sangria.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        Sql.AppendLine("WHERE  LanCaixaGeral.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And LanCaixaGeral.Cd_Caixa  IN  (").Append(DsCaixas).Append(")")
        ' Only entries whose session differs from their withdrawal's session are rewritten.
        Sql.Append("       And LanCaixaGeral.Cd_Caixa <> Sangria.Cd_Caixa")
        ' The Append before the <> condition adds no line break, so that condition shares a line
        ' with the IN list. Only whitespace separates them, so the SQL is unchanged.
        Sql.AppendLine("")
        ' The listed sessions' stored totals are set to zero because their records now belong to
        ' @CdCaixa. If @CdCaixa itself is in the list, its totals are zeroed too.
        Sql.AppendLine("Update Caixa")
        ' Only these total columns are reset. The listed Caixa rows themselves remain, and this
        ' batch leaves Ic_UniaoDeCaixa as it finds it.
        Sql.AppendLine("SET    Vl_Recebimentos = 0,")
        Sql.AppendLine("       Vl_VendaCredito = 0,")
        Sql.AppendLine("       Vl_TotContasRec = 0,")
        Sql.AppendLine("       Vl_TotProdutosVend = 0,")
        Sql.AppendLine("       Vl_TotServicos = 0,")
        Sql.AppendLine("       Vl_TotDebitos = 0,")
        Sql.AppendLine("       Vl_Diferenca = 0,")
        Sql.AppendLine("       Vl_CredOutroCaixa = 0,")
        Sql.AppendLine("       Vl_DebOutroCaixa = 0,")
        Sql.AppendLine("       Vl_Resultado = 0,")
        Sql.AppendLine("       Vl_Comissao  = 0,")
        Sql.AppendLine("       Vl_TotCombustiveisVend = 0,")
        Sql.AppendLine("       Vl_AbastecimentosPendentes = 0,")
        Sql.AppendLine("       Vl_TotCreditos = 0,")
        Sql.AppendLine("       Vl_SobraSangria = 0,")
        Sql.AppendLine("       Vl_FaltaSangria = 0,")
        Sql.AppendLine("       Vl_Suprimento = 0,")
        Sql.AppendLine("       Vl_DescontoCF = 0,")
        Sql.AppendLine("       Vl_OutrosDebitos = 0,")
        Sql.AppendLine("       Vl_OutrosCreditos = 0,")
        Sql.AppendLine("       Vl_Vales = 0,")
        Sql.AppendLine("       Vl_TotalEntrega = 0")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.Append("       And Cd_Caixa IN (").Append(DsCaixas).Append(")")
        Sql.AppendLine("")

        Return Sql.ToString()

    End Function

    Friend Shared Function _desfazerUniaoDesseCaixaSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("UPDATE Abastecimento ")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        ' Rows created directly in @CdCaixa have a NULL origin. Without this test they would be
        ' set to NULL instead of staying put.
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE CartaFrete")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE CupomFiscal")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE DivergenciaCaixa")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE NotaSaida")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE Recebimento")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE Sangria")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE SangriaNaoRegistrada")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UPDATE Vale")
        Sql.AppendLine("SET    Cd_Caixa = Cd_CaixaOrigem")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        ' This must follow the Sangria statement so that each general cash entry takes its
        ' withdrawal's restored session.
        Sql.AppendLine("Update LanCaixaGeral")
        Sql.AppendLine("Set    Cd_Caixa = Sangria.Cd_Caixa")
        Sql.AppendLine("FROM   LanCaixaGeral")
        Sql.AppendLine("       INNER JOIN Sangria ON Sangria.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        Sql.AppendLine("                  And Sangria.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        Sql.AppendLine("WHERE  LanCaixaGeral.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Only entries still in @CdCaixa are considered. The <> test skips those whose withdrawal
        ' also stayed in @CdCaixa, either because it had no origin or because it was never moved.
        Sql.AppendLine("       And LanCaixaGeral.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And LanCaixaGeral.Cd_Caixa <> Sangria.Cd_Caixa")
        Sql.AppendLine("")

        Return Sql.ToString()

    End Function

    Friend Shared Function _caixaUnidoAEsseSQL() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   Abastecimento")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        ' UNION without ALL removes duplicates across tables. A session whose sales and
        ' withdrawals were both merged therefore appears once.
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   CartaFrete")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   CupomFiscal")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   DivergenciaCaixa")
        Sql.AppendLine("WHERE  Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   NotaSaida")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   Recebimento")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   Sangria")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   SangriaNaoRegistrada")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT Distinct ")
        Sql.AppendLine("       Cd_CaixaOrigem")
        Sql.AppendLine("FROM   Vale")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Caixa = @CdCaixa")
        Sql.AppendLine("       And Cd_CaixaOrigem IS NOT NULL")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Convert(Date, ...) drops the time of day, so any merged session opened on that calendar day
    ''' for the user matches.
    ''' </summary>
    Friend Shared Function _verificarSeExisteUniaoCaixaParaDataEmQuestaoSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("Select Cd_Caixa")
        Sql.AppendLine("From   Caixa")
        Sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The date side is promoted to datetime at midnight for this comparison. A @DtAbertura
        ' carrying a time of day other than midnight therefore matches no row.
        Sql.AppendLine("       And Convert(Date,Dt_Abertura) = @DtAbertura")
        ' Returns every flagged session code for that user and day, possibly several. The caller
        ' decides by whether any row comes back.
        Sql.AppendLine("       And Ic_UniaoDeCaixa = 1")
        Sql.AppendLine("")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Next sequence number per user, employee and opening day. With sessions 1 and 2 already
    ''' opened that day the result is 3, and with none it is 1 because IsNull turns the empty MAX
    ''' into 0.
    ''' </summary>
    Friend Shared Function _obterSequencialDoCaixaSQL() As String
        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT IsNULL(Max(No_Sequencial), 0) + 1")
        Sql.AppendLine("FROM   Caixa")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Numbering is also per employee. Two employees under the same user each get 1 for their
        ' first session of a day.
        Sql.AppendLine("       AND  Cd_Funcionario = @CdFuncionario")
        ' As with the merge check, @DtAbertura must be a midnight value. Otherwise the MAX sees no
        ' rows and the result falls back to 1.
        Sql.AppendLine("       And Convert(Date,Dt_Abertura) = @DtAbertura")
        Sql.AppendLine("")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Totals the employee's cash differences for sessions not yet linked to a payroll. BETWEEN
    ''' includes both dates, and the time is dropped, so 1st to 31st covers every session opened on
    ''' those days. With no match the result is 0, not NULL.
    ''' </summary>
    Friend Shared Function _obterDiferencaDeCaixaDoFuncionarioSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("SELECT  IsNULL(Sum(Caixa.Vl_Diferenca), 0) As Vl_Diferenca")
        Sql.AppendLine("FROM    Caixa")
        Sql.AppendLine("WHERE   Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("        AND Caixa.Cd_Funcionario = @CdFuncionario")
        ' The dates compare as midnight values. A @DtFinal of 23:59 still includes its day, but a
        ' @DtInicial of 10:00 excludes sessions opened on its own day.
        Sql.AppendLine("        AND Convert(Date,Caixa.Dt_Abertura) BETWEEN @DtInicial And @DtFinal")
        ' Sessions already linked to a payroll are left out. A second run over the same range
        ' after tagging therefore returns 0.
        Sql.AppendLine("        AND Caixa.Cd_FolhaDePagamento Is NULL")
        Sql.AppendLine("")

        Return Sql.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filter as the difference total, so the sessions tagged here are exactly the
    ''' ones that were summed. Once tagged, a session is left out of later totals and later tagging.
    ''' </summary>
    Friend Shared Function _atualizaCaixaComFolhaDePagamentoSQL() As String

        Dim Sql As New Text.StringBuilder

        Sql.AppendLine("UpDate Caixa")
        ' Run this after the difference total with identical parameters. Run first, it would tag
        ' the sessions and make the total 0.
        Sql.AppendLine("SET    Cd_FolhaDePagamento = @CdFolhaDePagamento")
        Sql.AppendLine("FROM   Caixa")
        Sql.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       AND Caixa.Cd_Funcionario = @CdFuncionario")
        Sql.AppendLine("       AND Convert(Date,Caixa.Dt_Abertura) BETWEEN @DtInicial And @DtFinal")
        ' Sessions already tied to another payroll keep their link. Only untagged sessions in the
        ' range are assigned @CdFolhaDePagamento.
        Sql.AppendLine("       AND Caixa.Cd_FolhaDePagamento Is NULL")
        Sql.AppendLine("")

        Return Sql.ToString()

    End Function

End Class
