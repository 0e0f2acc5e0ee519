' Builds SQL Server query text for reports on a single cash register (Caixa), one shared function
' per query. Each function assembles its statement line by line in a StringBuilder and returns it
' with named placeholders (@CdPessoaUsuaria, @CdCaixa and, in the first query, @CdAfericao) that
' the caller must bind before running it. The queries cover fuelings settled through or still
' pending on the register, coupon-level and item-level discounts, supply receipts, debit and
' credit divergences, and receipts tied to receivable accounts. The last function returns a
' multi-statement batch that fills a temporary table to build a grouped receipts summary ending in
' a total row. The functions share no state and can be called in any order.
Imports System.Text

Partial Friend Class CaixaDALSQL

    ''' <summary>
    ''' Returns two SELECTs joined by UNION. The first half takes fuelings settled through a fiscal
    ''' coupon item, and the second half takes fuelings settled through an output-note item. Both
    ''' halves filter on the register that issued the document, not on the register stored on the
    ''' fueling itself. Both halves must keep the same column count and order.
    ''' </summary>
    Friend Shared Function _consultarVendaCaixaCombustiveisPorAbastecimentoSQL() As String
        Dim sql As New StringBuilder()

        ' AppendLine ends every fragment with a newline, so adjacent keywords and identifiers
        ' never run together when the pieces are concatenated.
        sql.AppendLine("SELECT Bico.Cd_Bico,")
        sql.AppendLine("       Produto.Nm_Produto,")
        sql.AppendLine("       Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("       Abastecimento.Tp_OrigemRegistro,")
        sql.AppendLine("       Abastecimento.Dt_Termino,")
        sql.AppendLine("       Abastecimento.No_Contador,")
        sql.AppendLine("       Abastecimento.Qt_Litros,")
        sql.AppendLine("       Abastecimento.Vl_Preco,")
        sql.AppendLine("       Abastecimento.Vl_Total,")
        sql.AppendLine("       Abastecimento.No_EncerranteFechamento,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        ' Cd_CaixaBaixa and PessoaBaixa come from the register that issued the coupon. Nm_Pessoa
        ' above comes from the register referenced by the fueling row, so the two names can
        ' differ.
        sql.AppendLine("       CaixaBaixa.Cd_Caixa As Cd_CaixaBaixa,")
        sql.AppendLine("       PessoaBaixa.Nm_Pessoa As PessoaBaixa,")
        sql.AppendLine("       FuncionarioAfericao.Nm_Pessoa As Nm_FuncionarioAfericao,")
        ' The label joins the printer and coupon numbers. CONVERT to Varchar without a length
        ' allows up to 30 characters. For example, printer 2 and coupon 1540 give 'ECF:2
        ' COO:1540'.
        sql.AppendLine("       'ECF:' + Convert(Varchar,ItemCupomFiscal.No_Impressora) + ' COO:' + Convert(Varchar,ItemCupomFiscal.No_CupomFiscal) As Ds_DocumentoFiscal,")
        sql.AppendLine("       ItemCupomFiscal.Dt_Emissao,")
        sql.AppendLine("       Frentista.Nm_Pessoa As Nm_Frentista")
        sql.AppendLine("FROM   Bico")
        sql.AppendLine("       INNER JOIN Abastecimento On Bico.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                               And Bico.Cd_Bico = Abastecimento.Cd_Bico")
        sql.AppendLine("       INNER JOIN Caixa On Abastecimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sql.AppendLine("                       And Abastecimento.Cd_Caixa = Caixa.Cd_Caixa")
        sql.AppendLine("       INNER JOIN Pessoa On Caixa.Cd_Funcionario = Pessoa.Cd_Pessoa")
        sql.AppendLine("       LEFT JOIN ItemCupomFiscal On Abastecimento.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                                And Abastecimento.Cd_Abastecimento = ItemCupomFiscal.Cd_Abastecimento")
        ' Ic_Excluido = 0 sits in the ON clause, so deleted coupon items are simply not matched,
        ' rather than filtering out the fueling row at this point.
        sql.AppendLine("                                And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("       LEFT JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("                            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("                            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                            And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("       LEFT JOIN ItemNotaSaida On Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        sql.AppendLine("                              And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        sql.AppendLine("       LEFT JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                         And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                         And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' This inner join on CupomFiscal.Cd_Caixa follows the left joins. A fueling whose coupon
        ' lookup found nothing has NULL here and is dropped, so this half returns only fuelings
        ' with a non-deleted coupon and item.
        sql.AppendLine("       INNER JOIN Caixa As CaixaBaixa On CupomFiscal.Cd_Caixa = CaixaBaixa.Cd_Caixa")
        sql.AppendLine("       INNER JOIN Pessoa As PessoaBaixa On CaixaBaixa.Cd_Funcionario = PessoaBaixa.Cd_Pessoa")
        sql.AppendLine("       INNER JOIN Produto On Abastecimento.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria And Bico.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("       LEFT JOIN Pessoa As Frentista ON Frentista.Cd_Pessoa = Abastecimento.Cd_FuncionarioAbasteceu")
        sql.AppendLine("       LEFT JOIN Pessoa As FuncionarioAfericao ON FuncionarioAfericao.Cd_Pessoa  = Abastecimento.Cd_FuncionarioFezAfericao")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And CaixaBaixa.Cd_Caixa = @CdCaixa")
        ' IsNull turns a NULL flag into 0, so only fuelings marked settled pass. @CdAfericao
        ' selects calibration or ordinary fuelings: passing 0 keeps rows whose Ic_Afericao is 0 or
        ' NULL.
        sql.AppendLine("       And IsNull(Abastecimento.Ic_Baixado,0) <> 0")
        sql.AppendLine("       And IsNull(Abastecimento.Ic_Afericao,0) = @CdAfericao")
        sql.AppendLine("")
        ' UNION, unlike UNION ALL, merges rows that are identical across all seventeen columns. A
        ' fueling with both a coupon and a note still appears twice, because Ds_DocumentoFiscal
        ' differs between the halves.
        sql.AppendLine("UNION")
        sql.AppendLine("")
        sql.AppendLine("SELECT  Bico.Cd_Bico,")
        sql.AppendLine("        Produto.Nm_Produto,")
        sql.AppendLine("        Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("        Abastecimento.Tp_OrigemRegistro,")
        sql.AppendLine("        Abastecimento.Dt_Termino,")
        sql.AppendLine("        Abastecimento.No_Contador,")
        sql.AppendLine("        Abastecimento.Qt_Litros,")
        sql.AppendLine("        Abastecimento.Vl_Preco,")
        sql.AppendLine("        Abastecimento.Vl_Total,")
        sql.AppendLine("        Abastecimento.No_EncerranteFechamento,")
        sql.AppendLine("        Pessoa.Nm_Pessoa,")
        sql.AppendLine("        CaixaBaixa.Cd_Caixa As Cd_CaixaBaixa,")
        sql.AppendLine("        PessoaBaixa.Nm_Pessoa As PessoaBaixa,")
        sql.AppendLine("        FuncionarioAfericao.Nm_Pessoa As Nm_FuncionarioAfericao,")
        ' For example, note 321 gives 'NFCE:321'. NotaSaida.Dt_Emissao fills the same column
        ' position that the coupon's emission date fills in the first half.
        sql.AppendLine("        'NFCE:' + Convert(Varchar,NotaSaida.No_Nota) As Ds_DocumentoFiscal,")
        sql.AppendLine("        NotaSaida.Dt_Emissao,")
        sql.AppendLine("        Frentista.Nm_Pessoa As Nm_Frentista")
        sql.AppendLine("FROM    Bico")
        sql.AppendLine("        INNER JOIN Abastecimento On Bico.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                And Bico.Cd_Bico = Abastecimento.Cd_Bico")
        sql.AppendLine("        INNER JOIN Caixa On Abastecimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sql.AppendLine("                        And Abastecimento.Cd_Caixa = Caixa.Cd_Caixa")
        sql.AppendLine("        INNER JOIN Pessoa On Caixa.Cd_Funcionario = Pessoa.Cd_Pessoa")
        ' Here the note joins are inner, so only fuelings linked to an output-note item reach this
        ' half.
        sql.AppendLine("        INNER JOIN ItemNotaSaida On Abastecimento.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                And Abastecimento.Cd_Abastecimento = ItemNotaSaida.Cd_Abastecimento")
        sql.AppendLine("        INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                            And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("        INNER JOIN Caixa As CaixaBaixa On NotaSaida.Cd_Caixa = CaixaBaixa.Cd_Caixa")
        sql.AppendLine("        INNER JOIN Pessoa As PessoaBaixa On CaixaBaixa.Cd_Funcionario = PessoaBaixa.Cd_Pessoa")
        sql.AppendLine("        INNER JOIN Produto On Abastecimento.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria And Bico.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("        LEFT JOIN Pessoa As Frentista ON Frentista.Cd_Pessoa = Abastecimento.Cd_FuncionarioAbasteceu")
        sql.AppendLine("        LEFT JOIN Pessoa As FuncionarioAfericao ON FuncionarioAfericao.Cd_Pessoa  = Abastecimento.Cd_FuncionarioFezAfericao")
        sql.AppendLine("WHERE   Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("        And CaixaBaixa.Cd_Caixa = @CdCaixa")
        sql.AppendLine("        And IsNull(Abastecimento.Ic_Baixado,0) <> 0")
        sql.AppendLine("        And IsNull(Abastecimento.Ic_Afericao,0) = @CdAfericao")
        ' This ORDER BY follows the last SELECT, so it sorts the whole union result by nozzle,
        ' then end time, then counter.
        sql.AppendLine("ORDER BY Bico.Cd_Bico,")
        sql.AppendLine("      Abastecimento.Dt_Termino,")
        sql.AppendLine("      Abastecimento.No_Contador")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Lists the non-deleted coupons of one register that carry a coupon-level discount. Coupons
    ''' with a zero or negative Vl_DescontoCF are left out.
    ''' </summary>
    Friend Shared Function _consultarCaixaDescontoNoCupomFiscalSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT CupomFiscal.No_Impressora,")
        sql.AppendLine("       CupomFiscal.No_CupomFiscal,")
        sql.AppendLine("       CupomFiscal.Dt_Emissao,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       CupomFiscal.Vl_TotalLiquido,")
        sql.AppendLine("       CupomFiscal.Vl_DescontoCF")
        sql.AppendLine("FROM   CupomFiscal")
        ' The LEFT JOIN keeps coupons that have no client, in which case Nm_Pessoa comes back
        ' NULL.
        sql.AppendLine("       LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        sql.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And CupomFiscal.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("       And CupomFiscal.Vl_DescontoCF > 0")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Gives one row per coupon, summing quantity times Vl_AltDig over its items. Each product is
    ''' rounded to two decimals before summing. For example, items 3 × 0.333 (rounded to 1.00) and 1
    ''' × 0.50 total 1.50. Vl_TotalLiquido is in the GROUP BY so it can be returned alongside the
    ''' sum.
    ''' </summary>
    Friend Shared Function _consultarCaixaDescontoNoItemCupomFiscalSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT A.No_Impressora,")
        sql.AppendLine("       A.No_CupomFiscal,")
        sql.AppendLine("       A.Dt_Emissao,")
        sql.AppendLine("       B.Vl_TotalLiquido,")
        sql.AppendLine("       Sum(Round(A.Qt_Unidade * A.Vl_AltDig,2)) As Vl_TotalAltDig")
        sql.AppendLine("FROM   ItemCupomFiscal A")
        sql.AppendLine("       INNER JOIN CupomFiscal B On A.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sql.AppendLine("                            And A.No_Impressora = B.No_Impressora")
        sql.AppendLine("                            And A.No_CupomFiscal = B.No_CupomFiscal")
        sql.AppendLine("                            And A.Dt_Emissao = B.Dt_Emissao")
        sql.AppendLine("                            And B.Ic_Excluido = 0")
        ' Although indented with the ON lines, this WHERE applies to the whole query. Together
        ' with the ON condition, it requires both the coupon and the item to be non-deleted.
        sql.AppendLine("                            WHERE B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("                            And B.Cd_Caixa = @CdCaixa")
        sql.AppendLine("                            And A.Ic_Excluido = 0")
        sql.AppendLine("GROUP BY A.No_Impressora,")
        sql.AppendLine("         A.No_CupomFiscal,")
        sql.AppendLine("         A.Dt_Emissao,")
        sql.AppendLine("         B.Vl_TotalLiquido")
        ' HAVING drops coupons whose rounded sum is zero or negative, including coupons whose
        ' items all have Vl_AltDig of 0.
        sql.AppendLine("HAVING Sum(Round(A.Qt_Unidade * A.Vl_AltDig,2)) > 0")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Lists fuelings recorded against the register that are still unsettled and have a positive
    ''' total, ordered like the settled-fuelings query.
    ''' </summary>
    Friend Shared Function _consultarCaixaAbastecimentoPendenteSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT Produto.Nm_Produto,")
        sql.AppendLine("       Bico.Cd_Bico,")
        sql.AppendLine("       Abastecimento.Cd_Abastecimento,")
        sql.AppendLine("       Abastecimento.Tp_OrigemRegistro,")
        sql.AppendLine("       Abastecimento.Dt_Termino,")
        sql.AppendLine("       Abastecimento.No_Contador,")
        sql.AppendLine("       Abastecimento.Qt_Litros,")
        sql.AppendLine("       Abastecimento.Vl_Preco,")
        sql.AppendLine("       Abastecimento.Vl_Total,")
        sql.AppendLine("       Abastecimento.No_EncerranteFechamento,")
        sql.AppendLine("       Abastecimento.Cd_Caixa,")
        sql.AppendLine("       Abastecimento.Cd_Veiculo,")
        sql.AppendLine("       Pessoa.Nm_Pessoa")
        sql.AppendLine("FROM   Bico")
        ' Starting from Bico with a LEFT JOIN does not keep nozzles without fuelings. The WHERE
        ' conditions on Abastecimento and the inner join to Produto on
        ' Abastecimento.Cd_PessoaUsuaria discard the NULL rows. The Caixa and Pessoa left joins
        ' still let a fueling appear with Nm_Pessoa NULL.
        sql.AppendLine("       LEFT JOIN Abastecimento On Bico.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                              And Bico.Cd_Bico = Abastecimento.Cd_Bico")
        sql.AppendLine("       LEFT JOIN Caixa On Abastecimento.Cd_Caixa = Caixa.Cd_Caixa")
        sql.AppendLine("       LEFT JOIN Pessoa On Caixa.Cd_Funcionario = Pessoa.Cd_Pessoa")
        sql.AppendLine("       INNER JOIN Produto On Abastecimento.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria And Bico.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("WHERE Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Abastecimento.Cd_Caixa = @CdCaixa")
        ' Fuelings with a zero or negative total are excluded.
        sql.AppendLine("      And Vl_Total > 0")
        ' This compares without IsNull, so a NULL Ic_Baixado does not equal 0 and such rows are
        ' left out. The first query, by contrast, maps NULL to 0.
        sql.AppendLine("      And Abastecimento.Ic_Baixado = 0")
        sql.AppendLine("ORDER BY Bico.Cd_Bico,")
        sql.AppendLine("      Abastecimento.Dt_Termino,")
        sql.AppendLine("      Abastecimento.No_Contador")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Lists the register's supply receipts, those with a nonzero Ic_Suprimento, with their type
    ''' names. When one exists, it also includes the change cheque whose No_RecebimentoSuprimento
    ''' points at the receipt.
    ''' </summary>
    Friend Shared Function _consultarCaixaSuprimentosSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT Recebimento.Cd_PessoaUsuaria,")
        sql.AppendLine("       Recebimento.No_Recebimento,")
        sql.AppendLine("       Recebimento.Cd_TipoRecebimento,")
        sql.AppendLine("       Recebimento.No_LanCcBancaria,")
        sql.AppendLine("       Recebimento.Cd_BancoRec,")
        sql.AppendLine("       Recebimento.Cd_AgenciaRec,")
        sql.AppendLine("       Recebimento.Cd_ContaRec,")
        sql.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        sql.AppendLine("       Recebimento.Vl_Recebimento,")
        sql.AppendLine("       TipoRecebimento.Fl_eChequeTroco,")
        sql.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        ' When no ChequeTroco row matches the receipt, IsNull makes this column 0.
        sql.AppendLine("       IsNull(ChequeTroco.No_Estado,0) As No_Estado,")
        ' Turns state codes 0 to 5 into text. The CASE reads the No_Estado column, not the IsNull
        ' alias, because a SELECT alias cannot be referenced in the same SELECT list. With no
        ' cheque joined, No_Estado comes back 0 while Ds_Estado falls to the Else ''.
        sql.AppendLine("       Case No_Estado When 0 Then 'INDEFINIDO' When 1 Then 'DEVOLVIDO PELO CAIXA' When 2 Then 'GERADO' When 3 Then 'FEITO SUPRIMENTO' When 4 Then 'ENTREGUE COMO TROCO AO CLIENTE' When 5 Then 'RECEBIDO DE VOLTADO CLIENTE' Else '' End As Ds_Estado")
        sql.AppendLine("FROM   Recebimento")
        sql.AppendLine("       INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("       LEFT JOIN ChequeTroco On ChequeTroco.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                            And ChequeTroco.No_RecebimentoSuprimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("      And IsNull(Recebimento.Ic_Suprimento,0) <> 0")
        ' Sorting by type name, then bank, branch, account and document keeps receipts of the same
        ' kind and origin together, with No_Recebimento as the final tiebreak.
        sql.AppendLine("ORDER BY TipoRecebimento.Nm_TipoRecebimento,")
        sql.AppendLine("      Recebimento.Cd_BancoRec,")
        sql.AppendLine("      Recebimento.Cd_AgenciaRec,")
        sql.AppendLine("      Recebimento.Cd_ContaRec,")
        sql.AppendLine("      Recebimento.Nm_IdDocumentoRec,")
        sql.AppendLine("      Recebimento.No_Recebimento")

        Return sql.ToString()
    End Function

    Friend Shared Function _consultarCaixaOutrosDebitosSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT ")
        sql.AppendLine("       DivergenciaCaixa.Cd_Caixa,")
        sql.AppendLine("       DivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        sql.AppendLine("       TipoDivergenciaCaixa.Ds_DivergenciaCaixa,")
        sql.AppendLine("       DivergenciaCaixa.Ds_Divergencia,")
        sql.AppendLine("       DivergenciaCaixa.Vl_Divergencia,")
        sql.AppendLine("       DivergenciaCaixa.Cd_CaixaOrigem,")
        sql.AppendLine("       TipoDivergenciaCaixa.No_NaturezaDivergencia")
        sql.AppendLine("FROM   DivergenciaCaixa")
        sql.AppendLine("       INNER JOIN TipoDivergenciaCaixa On TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa = DivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        sql.AppendLine("WHERE  DivergenciaCaixa.Cd_Caixa = @CdCaixa")
        ' Append, not AppendLine, places the literal right after the equals sign, producing '=2'.
        ' This last line has no trailing newline, so any SQL appended later would need its own
        ' leading separator.
        sql.Append("      And TipoDivergenciaCaixa.No_NaturezaDivergencia =").Append(2)

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Identical to the debits query except that the nature code is 1. Changing the column list in
    ''' one query without the other would make their result shapes differ.
    ''' </summary>
    Friend Shared Function _consultarCaixaOutrosCreditosSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT ")
        sql.AppendLine("       DivergenciaCaixa.Cd_Caixa,")
        sql.AppendLine("       DivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        sql.AppendLine("       TipoDivergenciaCaixa.Ds_DivergenciaCaixa,")
        sql.AppendLine("       DivergenciaCaixa.Ds_Divergencia,")
        sql.AppendLine("       DivergenciaCaixa.Vl_Divergencia,")
        sql.AppendLine("       DivergenciaCaixa.Cd_CaixaOrigem,")
        sql.AppendLine("       TipoDivergenciaCaixa.No_NaturezaDivergencia")
        sql.AppendLine("FROM   DivergenciaCaixa")
        sql.AppendLine("       INNER JOIN TipoDivergenciaCaixa On TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa = DivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        sql.AppendLine("WHERE  DivergenciaCaixa.Cd_Caixa = @CdCaixa")
        sql.Append("      And TipoDivergenciaCaixa.No_NaturezaDivergencia =").Append(1)

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Lists the register's receipts that are tied to a receivable account. The inner joins leave
    ''' out receipts with no ContaAReceber, and accounts whose Pessoa row is missing. Nm_Pessoa here
    ''' is the account's person, not the register operator.
    ''' </summary>
    Friend Shared Function _consultarCaixaContasRecebidasSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("SELECT Recebimento.No_Sangria,")
        sql.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        sql.AppendLine("       Recebimento.No_Recebimento,")
        sql.AppendLine("       Recebimento.Nm_IdDocumentoRec,")
        sql.AppendLine("       Recebimento.Dt_Recebimento,")
        sql.AppendLine("       Recebimento.Vl_Recebimento,")
        sql.AppendLine("       Recebimento.Cd_ContaAReceber,")
        sql.AppendLine("       Pessoa.Nm_Pessoa,")
        sql.AppendLine("       Recebimento.Cd_Caixa")
        sql.AppendLine("FROM  Recebimento")
        sql.AppendLine("      INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("      INNER JOIN ContaAReceber On ContaAReceber.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                              And ContaAReceber.Cd_ContaAReceber = Recebimento.Cd_ContaAReceber")
        sql.AppendLine("      INNER JOIN Pessoa On Pessoa.Cd_Pessoa = ContaAReceber.Cd_Pessoa")
        sql.AppendLine("WHERE Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("      And Recebimento.Cd_Caixa= @CdCaixa")
        ' Sorting by No_Sangria first groups receipts by the withdrawal they belong to, then by
        ' type name and receipt number.
        sql.AppendLine("ORDER BY Recebimento.No_Sangria,")
        sql.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        sql.AppendLine("         Recebimento.No_Recebimento")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Returns a batch that recreates a temporary table and fills it from up to three detail
    ''' inserts. It then adds a total row computed from those rows, selects everything in display
    ''' order, and drops the table. All statements must run as one command on one connection,
    ''' because the # table lives only in that session.
    ''' </summary>
    Friend Shared Function _consultarRecebimentoCaixaSinteticoN1SQL() As String
        Dim sql As New StringBuilder()

        ' Dropping any leftover table first lets the batch run again in the same session without
        ' CREATE TABLE failing.
        sql.AppendLine("if object_id('tempdb..#RecebimentoCaixaN1') is not null")
        sql.AppendLine("   drop table #RecebimentoCaixaN1")
        sql.AppendLine("")
        sql.AppendLine("CREATE TABLE #RecebimentoCaixaN1(")
        ' Ds_Orgem is used only for sorting: 'A' marks detail rows and 'Z' the total.
        ' Nm_GrupoRecebimento is NOT NULL, so every insert must supply a group name.
        sql.AppendLine("	Ds_Orgem Varchar(1),")
        sql.AppendLine("	No_TipoPagamento int NULL,")
        sql.AppendLine("	Nm_GrupoRecebimento varchar(100) NOT NULL,")
        sql.AppendLine("	Qt_Lancamentos int NULL,")
        sql.AppendLine("	Vl_RecebimentoNaoTEF money NULL,")
        sql.AppendLine("	Vl_RecebimentoTEF money NULL,")
        sql.AppendLine("	Vl_TotalRecebimento money NULL) ")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #RecebimentoCaixaN1")
        sql.AppendLine("SELECT   'A' As Ds_Orgem,")
        sql.AppendLine("         TipoRecebimento.No_TipoPagamento,")
        ' Maps payment codes 0 to 5 to group names. Any other code gets the empty string, and all
        ' such codes share that group.
        sql.AppendLine("         Case when TipoRecebimento.No_TipoPagamento = 0 then 'OUTROS'")
        sql.AppendLine("              when TipoRecebimento.No_TipoPagamento = 1 then 'CRÉDITO'")
        sql.AppendLine("              when TipoRecebimento.No_TipoPagamento = 2 then 'CHEQUE'")
        sql.AppendLine("              when TipoRecebimento.No_TipoPagamento = 3 then 'DINHEIRO'")
        sql.AppendLine("              when TipoRecebimento.No_TipoPagamento = 4 then 'CARTAO CREDITO'")
        sql.AppendLine("              when TipoRecebimento.No_TipoPagamento = 5 then 'CARTAO DEBITO'")
        sql.AppendLine("              Else ''")
        sql.AppendLine("         End As Nm_GrupoRecebimento,")
        ' Count(1) runs after the TEF left join, so it counts one row for each receipt and
        ' matching TEF transaction pair.
        sql.AppendLine("		 Count(1) As Qt_Lancamentos,")
        ' Splits each receipt's value by whether a TEF row matched it. For example, receipts of
        ' 50, 30 and 20, where only the 30 has a TEF row, give 70 non-TEF, 30 TEF and 100 in
        ' total.
        sql.AppendLine("         SUM(Case When TransacaOTEF.No_Recebimento IS NULL Then Recebimento.Vl_Recebimento")
        sql.AppendLine("		          Else 0")
        sql.AppendLine("			 End ) Vl_RecebimentoNaoTEF,")
        sql.AppendLine("         SUM(Case When TransacaOTEF.No_Recebimento IS NOT NULL Then Recebimento.Vl_Recebimento")
        sql.AppendLine("		          Else 0")
        sql.AppendLine("			 End ) Vl_RecebimentoTEF,")
        sql.AppendLine("		 Sum(Recebimento.Vl_Recebimento) As Vl_TotalRecebimento")
        sql.AppendLine("FROM     Caixa")
        sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        sql.AppendLine("		 LEFT JOIN  TransacaOTEF ON TransacaOTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("		            And TransacaOTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        ' Receipt type 5 is excluded here. It is counted only by the third insert, and only when
        ' the register's mode is 1.
        sql.AppendLine("         And Recebimento.Cd_TipoRecebimento <> 5")
        sql.AppendLine("GROUP BY TipoRecebimento.No_TipoPagamento")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #RecebimentoCaixaN1")
        sql.AppendLine("SELECT   'A' As Ds_Orgem,")
        ' 998 is a fixed code for withdrawal rows. The final ordering uses Ds_Orgem and the group
        ' name, not this code.
        sql.AppendLine("         998 As No_TipoPagamento,")
        sql.AppendLine("         'SANGRIA '+ Nm_TipoSangria As Nm_GrupoRecebimento,")
        sql.AppendLine("         Count(1) As Qt_Lancamentos,")
        sql.AppendLine("         SUM(Sangria.Vl_Sangria) As Vl_RecebimentoNaoTEF,")
        sql.AppendLine("		 0 As Vl_RecebimentoTEF,")
        sql.AppendLine("		 SUM(Sangria.Vl_Sangria) As Vl_TotalRecebimento")
        sql.AppendLine("FROM     Caixa")
        sql.AppendLine("         INNER JOIN Sangria ON Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Sangria.Cd_Caixa = Caixa.Cd_Caixa")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        sql.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
        sql.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        ' Withdrawal rows are added only for mode 2, and the type-5 cash row only for mode 1. A
        ' register with any other mode gets neither, so its type-5 receipts appear nowhere in the
        ' summary.
        sql.AppendLine("		 And Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 2")
        ' Grouping by the withdrawal type name yields one row per type, labelled with a 'SANGRIA '
        ' prefix.
        sql.AppendLine("GROUP BY Nm_TipoSangria")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #RecebimentoCaixaN1")
        sql.AppendLine("SELECT   'A' As Ds_Orgem,")
        sql.AppendLine("         TipoRecebimento.No_TipoPagamento,")
        sql.AppendLine("         'DINHEIRO' As Nm_GrupoRecebimento,")
        sql.AppendLine("         Count(1) As Qt_Lancamentos,")
        ' The cash row adds the register's surplus and subtracts its shortfall. For example,
        ' receipts of 100 with Vl_SobraSangria 5 and Vl_FaltaSangria 2 give 103. Both register
        ' columns are in the GROUP BY so they can be used unaggregated, and a single register
        ' yields one value each.
        sql.AppendLine("         IsNull(SUM(Recebimento.Vl_Recebimento),0) + Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria As Vl_RecebimentoNaoTEF,")
        sql.AppendLine("		 0 As Vl_RecebimentoTEF,")
        sql.AppendLine("		 IsNull(SUM(Recebimento.Vl_Recebimento),0) + Caixa.Vl_SobraSangria - Caixa.Vl_FaltaSangria As Vl_TotalRecebimento")
        sql.AppendLine("FROM     Caixa")
        sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Recebimento.Cd_TipoRecebimento")
        sql.AppendLine("WHERE    Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        sql.AppendLine("		 And Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 1")
        sql.AppendLine("         And Recebimento.Cd_TipoRecebimento = 5")
        sql.AppendLine("GROUP BY TipoRecebimento.No_TipoPagamento,")
        sql.AppendLine("         Caixa.Vl_SobraSangria,")
        sql.AppendLine("		 Caixa.Vl_FaltaSangria")
        sql.AppendLine("")
        sql.AppendLine("INSERT INTO #RecebimentoCaixaN1")
        ' An aggregate without GROUP BY always produces exactly one row, so the total row exists
        ' even when no detail rows were inserted; its sums are then NULL. It must run after the
        ' detail inserts because it reads the table they fill.
        sql.AppendLine("SELECT 	 'Z' As Ds_Orgem,")
        sql.AppendLine("         0 As No_TipoPagamento,")
        sql.AppendLine("	     'TOTAL' As Nm_GrupoRecebimento,")
        sql.AppendLine("	     Sum(Qt_Lancamentos) As Qt_Lancamentos,")
        sql.AppendLine("	     Sum(Vl_RecebimentoNaoTEF) As Vl_RecebimentoNaoTEF,")
        sql.AppendLine("	     Sum(Vl_RecebimentoTEF) As Vl_RecebimentoTEF,")
        sql.AppendLine("	     Sum(Vl_TotalRecebimento) As Vl_TotalRecebimento")
        sql.AppendLine("FROM     #RecebimentoCaixaN1")
        sql.AppendLine("")
        sql.AppendLine("SELECT 	 No_TipoPagamento,")
        sql.AppendLine("	     Nm_GrupoRecebimento,")
        sql.AppendLine("	     Qt_Lancamentos,")
        sql.AppendLine("	     Vl_RecebimentoNaoTEF,")
        sql.AppendLine("	     Vl_RecebimentoTEF,")
        sql.AppendLine("	     Vl_TotalRecebimento")
        sql.AppendLine("FROM     #RecebimentoCaixaN1")
        ' 'Z' sorts after 'A', so the total row comes last, and detail rows appear alphabetically
        ' by group name.
        sql.AppendLine("ORDER BY Ds_Orgem,")
        sql.AppendLine("         Nm_GrupoRecebimento")
        sql.AppendLine("")
        ' Dropping the table at the end frees it before the session runs anything else, mirroring
        ' the drop at the start.
        sql.AppendLine("if object_id('tempdb..#RecebimentoCaixaN1') is not null")
        sql.AppendLine("   drop table #RecebimentoCaixaN1")
        sql.AppendLine("")

        Return sql.ToString()
    End Function

End Class
