' Builds the T-SQL text for cash-register (Caixa) queries and returns it as a string without
' running anything, so the caller must bind the named parameters each query uses. @CdPessoaUsuaria
' and @CdCaixa are used by every query except the sequence check, which takes @CdPessoaUsuaria,
' @CdFuncionario and @DtAbertura. Every function starts a new StringBuilder, so the functions
' share no state and can be called in any order. The queries cover four jobs: totals of receipts
' by payment type, the employee of a register, the sequence numbers used before opening a
' register, and a batch of consistency checks. Every join and filter matches on Cd_PessoaUsuaria
' as well as on the row's own key.
Imports System.Text

Partial Friend Class CaixaDALSQL

#Region "_consultarVendaPorTipoRecebimentoDoCaixaSQL"

    ''' <summary>
    ''' Returns one of two queries, depending on the flag. Together they split a register's receipts
    ''' into those that have a TransacaoTEF row and those that have none.
    ''' </summary>
    Friend Shared Function _consultarVendaPorTipoRecebimentoDoCaixaSQL(IcTransacaoTEF As Boolean) As String

        Dim Sql As New StringBuilder

        ' TEF branch: nothing is grouped, so each joined receipt is its own row with a quantity of
        ' 1. A receipt that matches several TransacaoTEF rows appears once for each of them.
        If IcTransacaoTEF Then
            Sql.AppendLine("Select   TipoRecebimento.Nm_TipoRecebimento,")
            Sql.AppendLine("         1 As Qt_Recebimento,")
            Sql.AppendLine("         Recebimento.Vl_Recebimento As Vl_ValorTotal")
            Sql.AppendLine("FROM     Recebimento")
            Sql.AppendLine("         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            Sql.AppendLine("                                   And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            ' The INNER JOIN keeps only receipts that have a matching TransacaoTEF row on the same
            ' Cd_PessoaUsuaria and No_Recebimento.
            Sql.AppendLine("         INNER JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            Sql.AppendLine("                                   And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
            Sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            Sql.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento")
        Else
            Sql.AppendLine("Select   TipoRecebimento.Nm_TipoRecebimento,")
            ' Non-TEF branch: counts and sums the receipts of each payment type. For example,
            ' three cash receipts of 10, 20 and 30 become one row with Qt_Recebimento 3 and
            ' Vl_ValorTotal 60.
            Sql.AppendLine("         COUNT(Recebimento.No_Recebimento) As Qt_Recebimento,")
            Sql.AppendLine("         Case When Recebimento.Cd_TipoRecebimento = 5 Then SUM(Recebimento.Vl_Recebimento)")
            Sql.AppendLine("              Else Sum (Recebimento.Vl_Recebimento)")
            Sql.AppendLine("         End As Vl_ValorTotal")
            Sql.AppendLine("FROM     Recebimento")
            Sql.AppendLine("         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            Sql.AppendLine("                                   And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
            ' LEFT JOIN combined with the IS NULL filter below is an anti-join. It drops every
            ' receipt that has a TEF transaction, so no receipt is counted in both branches.
            Sql.AppendLine("         LEFT JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
            Sql.AppendLine("                                   And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
            Sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
            Sql.AppendLine("         And TransacaoTEF.No_Recebimento Is NULL")
            ' The grouping uses the type code as well as the name, so two types with the same name
            ' still give separate rows. Both of those rows sort together under that name.
            Sql.AppendLine("GROUP BY TipoRecebimento.Nm_TipoRecebimento,")
            Sql.AppendLine("         Recebimento.Cd_TipoRecebimento")
            Sql.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento")
        End If

        Return Sql.ToString

    End Function
#End Region

#Region "_obterNomeEUsuarioDoCaixaSQL"

    ''' <summary>
    ''' Returns the name and code of the employee linked to one register. Because of the INNER JOIN,
    ''' the result is empty when the register does not exist or its Cd_Funcionario has no Pessoa
    ''' row.
    ''' </summary>
    Friend Shared Function _obterNomeEUsuarioDoCaixaSQL() As String

        Dim Sql As New StringBuilder

        Sql.AppendLine("Select Nm_Pessoa As Nm_Funcionario,")
        Sql.AppendLine("       Cd_Pessoa As Cd_Funcionario")
        Sql.AppendLine("From   Caixa")
        ' Pessoa is matched on Cd_Pessoa alone, with no Cd_PessoaUsuaria condition, unlike the
        ' other joins in this class.
        Sql.AppendLine("       INNER Join Pessoa On Pessoa.Cd_Pessoa = caixa.Cd_Funcionario")
        Sql.AppendLine("Where  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")

        Return Sql.ToString

    End Function
#End Region

#Region "_validarInclusaoDeCaixaSQL"

    Friend Shared Function _validarInclusaoDeCaixaSQL() As String

        Dim Sql As New StringBuilder

        ' The subqueries do not depend on the outer row, so Top 1 over Caixa only makes the result
        ' a single row. If Caixa has no rows at all, the query returns no row.
        Sql.AppendLine("Select Top 1")
        ' Highest No_Sequencial of the employee on that calendar day. Convert(Date, ...) drops the
        ' time, so any opening at any hour of the same day counts. IsNull turns "no register that
        ' day" into 0.
        Sql.AppendLine("       (Select IsNull(Max(No_Sequencial),0)")
        Sql.AppendLine("        From   Caixa")
        Sql.AppendLine("        Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("               And Cd_Funcionario = @CdFuncionario")
        Sql.AppendLine("               And Convert(Date,Dt_Abertura) = Convert(Date,@DtAbertura)) As No_UltimoSequencial,")
        ' Lowest No_Sequencial among that day's registers with Cd_Situacao = 1. For example,
        ' sequences 1, 2 and 3 where only 2 and 3 have situation 1 give 3 and 2. A day with no
        ' registers gives 0 and 0.
        Sql.AppendLine("       (Select IsNull(Min(No_Sequencial),0) ")
        Sql.AppendLine("        From   Caixa")
        Sql.AppendLine("        Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("               And Cd_Funcionario = @CdFuncionario")
        Sql.AppendLine("               And Convert(Date,Dt_Abertura) = Convert(Date,@DtAbertura)")
        Sql.AppendLine("               And Cd_Situacao = 1) As No_UltimoSequencialAberto")
        Sql.AppendLine("From Caixa")
        Sql.AppendLine("Order By Cd_Caixa Desc")

        Return Sql.ToString

    End Function
#End Region

#Region "_validacaoCaixaSQL"

    ''' <summary>
    ''' Returns a single batch that runs a series of checks on one register. Each check inserts text
    ''' messages into #ValidacaoCaixa, and the last SELECT returns them as one column,
    ''' Ds_Divergencia. An empty result means no check found anything.
    ''' </summary>
    Friend Shared Function _validacaoCaixaSQL() As String

        Dim Sql As New StringBuilder
        ' Drops any #ValidacaoCaixa left on the same connection by an earlier run. Without this,
        ' the CREATE TABLE below would fail because the table already exists.
        Sql.AppendLine("IF OBJECT_ID('tempdb..#ValidacaoCaixa') IS NOT NULL")
        Sql.AppendLine("   DROP TABLE #ValidacaoCaixa")
        Sql.AppendLine("")
        ' Messages can be up to 1000 characters. Convert(Varchar, x) with no length produces at
        ' most 30 characters in SQL Server, which is enough for the numbers and dates built below.
        Sql.AppendLine("CREATE Table #ValidacaoCaixa (Ds_Divergencia Varchar(1000))")
        Sql.AppendLine("")
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        ' Check: fuel items without a fueling code. Distinct gives one message per note, even when
        ' the note has several such items.
        Sql.AppendLine("SELECT   Distinct ")
        Sql.AppendLine("         'Nfce:' + Convert(Varchar,NotaSaida.No_Nota) + ' COM VENDA DE COMBUSTIVEL SEM CODIGO DO ABASTECIMENTO' As Ds_Divergencia")
        Sql.AppendLine("FROM     ItemNotaSaida")
        Sql.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        Sql.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        Sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        Sql.AppendLine("WHERE    ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And ItemNotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe IN(0,1,4)")
        Sql.AppendLine("         And Produto.Fl_VendBomba <> 0")
        ' Only notes with status 0, 1 or 4 are checked here. Notes outside that set are covered by
        ' the checks further down that use NOT IN.
        Sql.AppendLine("         And ItemNotaSaida.Cd_Abastecimento IS NULL")
        Sql.AppendLine("")
        ' Check: fuelings marked as settled that no note item and no coupon item references.
        ' Styles 103 and 108 format Dt_Termino as dd/mm/yyyy and hh:mi:ss.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'ABASTECIMENTO:' + Convert(Varchar,Abastecimento.Cd_Abastecimento) + ' ' +")
        Sql.AppendLine("         'DE:' + Convert(Varchar,Abastecimento.Dt_Termino,103) + ' ' + Convert(Varchar,Abastecimento.Dt_Termino,108) + ' ' +")
        Sql.AppendLine("         'BAIXADO SEM NOTA OU CUPOM FISCAL' As Ds_Divergencia")
        Sql.AppendLine("FROM     Abastecimento")
        Sql.AppendLine("         LEFT JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                   And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        Sql.AppendLine("         LEFT JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                   And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        Sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And Abastecimento.Cd_Caixa = @CdCaixa")
        ' IsNull makes a NULL Ic_Baixado count as not settled and a NULL Ic_Afericao count as not
        ' a calibration. Fuelings with a total of zero or less are skipped.
        Sql.AppendLine("         And IsNull(Abastecimento.Ic_Baixado,0) = 1")
        Sql.AppendLine("         And IsNull(Abastecimento.Ic_Afericao,0) = 0")
        Sql.AppendLine("         And Abastecimento.Vl_Total > 0")
        ' Both LEFT JOINs must find nothing. A fueling referenced by either a note item or a
        ' coupon item is not reported.
        Sql.AppendLine("         And ItemNotaSaida.Cd_Abastecimento IS NULL")
        Sql.AppendLine("         And ItemCupomFiscal.Cd_Abastecimento IS NULL")
        Sql.AppendLine("ORDER BY Abastecimento.Dt_Termino")
        Sql.AppendLine("")
        ' Check: fuelings settled through a note whose status is outside 0, 1 and 4, reported with
        ' the note number.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'ABASTECIMENTO:' + Convert(Varchar,Abastecimento.Cd_Abastecimento) + ' ' +")
        Sql.AppendLine("         'DE:' + Convert(Varchar,Abastecimento.Dt_Termino,103) + ' ' + Convert(Varchar,Abastecimento.Dt_Termino,108) + ' ' +")
        Sql.AppendLine("         'BAIXADO EM Nfce:' + Convert(Varchar,NotaSaida.No_Nota) + ' CANCELADA OU INUTILIZADA' As Ds_Divergencia")
        Sql.AppendLine("FROM     ItemNotaSaida")
        Sql.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        Sql.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        Sql.AppendLine("         INNER JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        Sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe NOT IN(0,1,4)")
        Sql.AppendLine("")
        ' Check: notes with a status outside 0, 1 and 4 that are still linked to a receipt through
        ' RecebimentoNotaSaida. A note linked to several receipts gives one message per receipt.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'Nfce:' + Convert(Varchar,RecebimentoNotaSaida.No_Nota) + ' FOI CANCELADA OU INUTILIZADA MAS ESTÁ RELACIONADA AO RECEBIMENTO:' + Convert(Varchar,RecebimentoNotaSaida.No_Recebimento) As Ds_Divergencia")
        Sql.AppendLine("FROM     NotaSaida")
        Sql.AppendLine("         INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                    And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        Sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (0,1,4)")
        Sql.AppendLine("")
        ' Check: register receipts with Tp_DocDebito 20 that are tied to no coupon, note, fueling
        ' or Haver row and are not supply entries. The LEFT JOINs can repeat a receipt, and the
        ' final Distinct folds those repeats into one message.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'O RECEBIMENTO:' + Convert(Varchar,Recebimento.No_Recebimento) + ' NAO ESTÁ RELACIONADO A NFce OU CF' As Ds_Divergencia")
        Sql.AppendLine("FROM     Recebimento")
        ' CupomFiscal is reached only through RecebimentoCupom, so CupomFiscal.No_CupomFiscal is
        ' NULL both when there is no link row and when the link has no matching coupon.
        Sql.AppendLine("         LEFT JOIN RecebimentoCupom  On Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        Sql.AppendLine("                                     And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        Sql.AppendLine("         LEFT JOIN CupomFiscal       On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        Sql.AppendLine("                                     And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        Sql.AppendLine("                                     And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        Sql.AppendLine("                                     And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        Sql.AppendLine("         LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        Sql.AppendLine("         LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                   And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        Sql.AppendLine("                   And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        Sql.AppendLine("         LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                   And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        Sql.AppendLine("         LEFT JOIN Haver As HaverEmitido ON HaverEmitido.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                   And HaverEmitido.No_RecebimentoEmitido = Recebimento.No_Recebimento")
        Sql.AppendLine("         LEFT JOIN Haver As HaverRecebido ON HaverRecebido.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                   And HaverRecebido.No_RecebimentoEmitido = Recebimento.No_Recebimento")
        Sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        Sql.AppendLine("         And CupomFiscal.No_CupomFiscal Is Null")
        Sql.AppendLine("         And Abastecimento.No_Recebimento IS NULL")
        Sql.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        Sql.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        Sql.AppendLine("         And NotaSaida.No_Nota IS NULL")
        Sql.AppendLine("         And Not (Recebimento.Cd_Caixa is null)")
        Sql.AppendLine("         And HaverEmitido.Cd_Haver IS NULL")
        Sql.AppendLine("         And HaverRecebido.Cd_Haver IS NULL")
        Sql.AppendLine("")
        ' Check: fuelings that appear in more than one item of a valid note. For example, a
        ' fueling found in two NFC-e items produces "FOI BAIXADO 2 VEZES".
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'ABASTECIMENTO: ' + Convert(Varchar,Abastecimento.Cd_Abastecimento) + ' FOI BAIXADO ' + Convert(Varchar,Count(1)) + ' VEZES'  As Ds_Divergencia")
        Sql.AppendLine("FROM     Abastecimento")
        Sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        Sql.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        Sql.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        Sql.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Caixa.Cd_Caixa = NotaSaida.Cd_Caixa")
        Sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Sql.AppendLine("WHERE    Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe in (0,1,4)")
        Sql.AppendLine("         And Abastecimento.Cd_Caixa = @CdCaixa")
        ' The count is taken per group. Duplicates add up only when their notes belong to
        ' registers with the same employee name, opening time and sequence. Only the fueling
        ' itself has to belong to @CdCaixa.
        Sql.AppendLine("GROUP BY Pessoa.Nm_Pessoa,")
        Sql.AppendLine("         Caixa.Dt_Abertura,")
        Sql.AppendLine("         Caixa.No_Sequencial,")
        Sql.AppendLine("         Abastecimento.Cd_Abastecimento,")
        Sql.AppendLine("         Abastecimento.Vl_Total")
        Sql.AppendLine("HAVING   Count(1) > 1")
        Sql.AppendLine("")
        ' Check: notes with operation 10 and sale type above 20 whose linked receipts do not add
        ' up to the note total. Notes with no linked receipt never reach this check because of the
        ' INNER JOINs.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'PARA NOTA: ' + Convert(Varchar,NotaSaida.No_Nota) + ' NO VALOR DE: ' + Convert(Varchar,NotaSaida.Vl_TotalLiquido) + ' FOI LANCADO:' + Convert(Varchar,Sum(Recebimento.Vl_Recebimento)) + ' EM RECEBIMENTOS.' As Ds_Divergencia")
        Sql.AppendLine("FROM     Caixa")
        Sql.AppendLine("         INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        Sql.AppendLine("         INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                    And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        Sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        Sql.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And NotaSaida.Cd_Operacao = 10")
        Sql.AppendLine("         And NotaSaida.Cd_TipoVenda > 20")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe in (0,1,4)")
        Sql.AppendLine("GROUP BY NotaSaida.Cd_TipoNF,")
        Sql.AppendLine("         NotaSaida.No_Nota,")
        Sql.AppendLine("         NotaSaida.Vl_TotalLiquido")
        ' The comparison is exact. For example, a note of 100.00 with receipts of 60.00 and 30.00
        ' sums to 90.00 and is reported.
        Sql.AppendLine("Having   NotaSaida.Vl_TotalLiquido <> Sum(Recebimento.Vl_Recebimento)")
        Sql.AppendLine("")
        ' Check: notes whose item total differs from Vl_TotalLiquido. The figure shown in the
        ' message rounds quantity times unit price to cents, divides by the unit price, rounds,
        ' multiplies back and rounds again.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'A NOTA FISCAL:' + Convert(Varchar,NotaSaida.No_Nota) + ', NO VALOR DE:' + Convert(Varchar,NotaSaida.Vl_TotalLiquido) + ', SOMA DOS ITENS:' + Convert(Varchar,Convert(Money,Sum(Round(Round((Round((ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda),2) / Vl_UnitVenda),2) * Vl_UnitVenda,2))))")
        Sql.AppendLine("FROM     NotaSaida")
        Sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        Sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        Sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe IN (0,1,4)")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria,")
        Sql.AppendLine("         NotaSaida.Cd_TipoNF,")
        Sql.AppendLine("         NotaSaida.No_Nota,")
        Sql.AppendLine("         NotaSaida.Vl_TotalLiquido")
        ' The test rounds each item to cents and allows a difference of up to 0.01. For example, a
        ' note of 25.00 whose items sum to 24.99 passes, while one whose items sum to 24.98 is
        ' reported.
        Sql.AppendLine("Having   Abs(NotaSaida.Vl_TotalLiquido - Convert(Money,Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)))) > 0.01")
        Sql.AppendLine("")
        ' Check: valid notes that have no stored XML. Such notes are excluded from the two XML
        ' comparisons that follow, which require Ds_XML IS NOT NULL.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'NÃO ENCONTRADO XML PARA NOTA FISCAL:' + Convert(Varchar,NotaSaida.No_Nota) + ', NO VALOR DE:' + Convert(Varchar,NotaSaida.Vl_TotalLiquido)  As Ds_Divergencia")
        Sql.AppendLine("FROM     NotaSaida")
        Sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe in (0,1,4)")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And NotaSaida.Ds_XML IS NULL")
        Sql.AppendLine("")
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        ' Reads the text between the first <vNF> and </vNF>, where 5 is the length of "<vNF>". For
        ' example, "<vNF>" at position 10 and "</vNF>" at 21 give a start of 15 and a length of 21
        ' - 15 = 6, so "123.45". If neither tag is present, the length is -5, which Substring
        ' rejects, and the batch fails.
        Sql.AppendLine("SELECT   'A NOTA FISCAL:' + Convert(Varchar,NotaSaida.No_Nota) + ', NO VALOR DE:' + Convert(Varchar,NotaSaida.Vl_TotalLiquido) + ', ESTÁ DIVERGENTE DO XML, VALOR XML:' + Substring(Convert(Varchar(max),Ds_Xml),CharIndex('<vNF>',Convert(Varchar(max),Ds_Xml))+5,CharIndex('</vNF>',Convert(Varchar(max),Ds_Xml)) - (CharIndex('<vNF>',Convert(Varchar(max),Ds_Xml)) + 5)) As Ds_Divergencia")
        Sql.AppendLine("FROM     NotaSaida")
        Sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe in (0,1,4)")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And NotaSaida.Ds_XML IS NOT NULL")
        ' The extracted text is converted to Money before the comparison. Text that cannot be
        ' converted raises an error instead of producing a message.
        Sql.AppendLine("         And NotaSaida.Vl_TotalLiquido <> Convert(Money,Substring(Convert(Varchar(max),Ds_Xml),CharIndex('<vNF>',Convert(Varchar(max),Ds_Xml))+5,CharIndex('</vNF>',Convert(Varchar(max),Ds_Xml)) - (CharIndex('<vNF>',Convert(Varchar(max),Ds_Xml)) + 5)))")
        Sql.AppendLine("")
        ' Same extraction as the vNF check, applied to the <nNF> tag (also 5 characters). The
        ' value is converted to Integer and compared with No_Nota.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'A NOTA FISCAL:' + Convert(Varchar,NotaSaida.No_Nota) + ', NO VALOR DE:' + Convert(Varchar,NotaSaida.Vl_TotalLiquido) + ', ESTÁ DIVERGENTE DO XML, NO XML CONSTA NÚMERO:' + Substring(Convert(Varchar(max),Ds_Xml),CharIndex('<nNF>',Convert(Varchar(max),Ds_Xml))+5,CharIndex('</nNF>',Convert(Varchar(max),Ds_Xml)) - (CharIndex('<nNF>',Convert(Varchar(max),Ds_Xml)) + 5)) As Ds_Divergencia")
        Sql.AppendLine("FROM     NotaSaida")
        Sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe in (0,1,4)")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And NotaSaida.Ds_XML IS NOT NULL")
        Sql.AppendLine("         And NotaSaida.No_Nota <> Convert(Integer,Substring(Convert(Varchar(max),Ds_Xml),CharIndex('<nNF>',Convert(Varchar(max),Ds_Xml))+5,CharIndex('</nNF>',Convert(Varchar(max),Ds_Xml)) - (CharIndex('<nNF>',Convert(Varchar(max),Ds_Xml)) + 5)))")
        Sql.AppendLine("")
        ' Check: notes with status 0 whose access key does not have '9' at character 35. Substring
        ' counts from 1.
        Sql.AppendLine("INSERT INTO #ValidacaoCaixa")
        Sql.AppendLine("SELECT   'A NOTA FISCAL:' + Convert(Varchar,NotaSaida.No_Nota) + ', NO VALOR DE:' + Convert(Varchar,NotaSaida.Vl_TotalLiquido) + ', NÃO FOI ENVIADA E NÃO FOI GERADA OFFLINE' As Ds_Divergencia")
        Sql.AppendLine("FROM     NotaSaida")
        Sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And NotaSaida.Cd_TipoNF In (104,105)")
        Sql.AppendLine("         And NotaSaida.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("         And NotaSaida.No_StatusNFe = 0")
        Sql.AppendLine("         And Substring(Ds_ChaveNfe,35,1) <> '9'")
        Sql.AppendLine("")
        ' Distinct removes messages repeated within a check or across checks.
        Sql.AppendLine("SELECT   Distinct ")
        Sql.AppendLine("         Ds_Divergencia")
        Sql.AppendLine("FROM     #ValidacaoCaixa")
        ' Under SQL Server's default null-concatenation setting, a message with any NULL part
        ' becomes NULL, and this filter drops it from the result.
        Sql.AppendLine("WHERE    Ds_Divergencia IS NOT NULL")
        ' Drops the temporary table after the result is read, so a later run on the same
        ' connection starts empty. The drop at the top covers a run that stopped before reaching
        ' this point.
        Sql.AppendLine("IF OBJECT_ID('tempdb..#ValidacaoCaixa') IS NOT NULL")
        Sql.AppendLine("   DROP TABLE #ValidacaoCaixa")

        Return Sql.ToString

    End Function
#End Region

End Class
