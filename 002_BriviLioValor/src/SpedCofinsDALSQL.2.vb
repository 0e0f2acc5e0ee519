' Builds, as plain strings, two T-SQL statements that each return a single row of five period
' totals for one @CdPessoaUsuaria. The totals are: sales not subject to the tax, sales under
' certain tax-situation codes, credit bases from purchases plus freight, credit bases from expense
' entries, and debit bases from sales notes plus coupons. _ObterApuracaoPis reads the Vl_BCPis
' columns and _ObterApuracaoCofins reads Vl_BCCofins; apart from that the texts match clause for
' clause, so an edit to one total usually belongs in both. Neither method touches the database:
' whoever runs the text must bind @CdPessoaUsuaria, @DtInicial and @DtFinal, and each subquery
' reuses the same three names. The Boolean argument only decides whether one extra filter joins
' the expense-credit total.
Imports System.Text

Partial Friend Class SpedCofinsDALSQL
    ''' <summary>
    ''' Returns the PIS statement as text. The result row's column names are the aliases
    ''' VlOperacoesSemIncidencia, VlOperacoesMonofasicas,
    ''' VlBCCreditoOperacoesPropriasComercializacao, VlBCCreditoOperacoesPropriasDespesa and
    ''' VlBcDebitoOperacoesProprias, so renaming an alias changes what a reader of the row must ask
    ''' for. A SELECT with no FROM yields exactly one row even when every table is empty.
    ''' </summary>
    Friend Shared Function _ObterApuracaoPis(IcExportaNotaConsumoPisCofins As Boolean) As String
        ' AppendLine ends each fragment with a line break, which keeps keywords from running
        ' together across fragments and also ends the inline SQL comment further down.
        Dim _strSQL As New StringBuilder

        ' First total: quantity times unit price, rounded to two decimals per item before summing.
        ' For example, 3 × 2.333 = 6.999 becomes 7.00. Two items of 1 × 0.004 each round to 0.00
        ' and add nothing, where summing first would give 0.01.
        _strSQL.AppendLine("SELECT ISNULL((SELECT   IsNull(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),0) As Vl_BaseCalculo")
        _strSQL.AppendLine("               FROM     NotaSaida")
        _strSQL.AppendLine("                        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        _strSQL.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting Dt_Emissao to date drops the time, and Between includes both ends, so a note
        ' issued late on the day of @DtFinal still counts.
        _strSQL.AppendLine("                        And Convert(Date,NotaSaida.Dt_Emissao) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        ' Only items whose PIS base is NULL or zero count here; an item with Vl_BCPis of 0.01 is
        ' left out of this total.
        _strSQL.AppendLine("                        And IsNull(ItemNotaSaida.Vl_BCPis,0) = 0")
        ' Notes with No_StatusNFe 2 or 5 are excluded here and in every other NotaSaida subquery
        ' below.
        _strSQL.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN (2,5)")
        ' Only the listed operation codes qualify. The outer ISNULL turns a NULL subquery result
        ' into 0, so the column is never NULL.
        _strSQL.AppendLine("                        And NotaSaida.Cd_Operacao IN (11,12,31,32,35,81,90,91)), 0) As VlOperacoesSemIncidencia,")
        _strSQL.AppendLine("")
        ' Second total is the sum of two scalar subqueries. Each carries its own IsNull because
        ' NULL plus a number is NULL in SQL. With notes at 100.00 and no coupons, the result is
        ' 100.00 + 0 = 100.00 rather than NULL.
        _strSQL.AppendLine(vbTab & "   ISNULL((SELECT (SELECT   IsNull(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)), 0) As Vl_BaseCalculoNota")
        _strSQL.AppendLine("               FROM     NotaSaida")
        _strSQL.AppendLine("                        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        _strSQL.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                        And Convert(Date,NotaSaida.Dt_Emissao) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        ' Items with No_CstPisCofins 1, 2 or 3 are excluded from this part and from the coupon
        ' part; only operations 10 and 30 are taken.
        _strSQL.AppendLine("                        And ItemNotaSaida.No_CstPisCofins NOT IN(1,2,3)")
        _strSQL.AppendLine("                        And IsNull(ItemNotaSaida.Vl_BCPis,0) = 0")
        _strSQL.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN (2,5)")
        _strSQL.AppendLine("                        And NotaSaida.Cd_Operacao IN (10,30))")
        _strSQL.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "+")
        ' Coupon part: each item gives Round(quantity × price, 2) minus Vl_AltFinalCupom. For
        ' example, 2 × 5.00 = 10.00, less 1.50, gives 8.50. When Vl_AltFinalCupom is NULL the
        ' item's expression is NULL, and SUM skips it.
        _strSQL.AppendLine("              (SELECT   IsNull(Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2) - ItemCupomFiscal.Vl_AltFinalCupom),0) As Vl_BaseCalculoCupom")
        _strSQL.AppendLine("               FROM     ItemCupomFiscal")
        _strSQL.AppendLine("                        INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        _strSQL.AppendLine("                                   And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        _strSQL.AppendLine("                                   And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        ' The joins to Produto and GrupoTributacaoPIS add no columns. As INNER JOINs they drop any
        ' coupon item whose product, or whose product's group, has no matching row.
        _strSQL.AppendLine("                        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        _strSQL.AppendLine("                        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE    ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Coupons are picked by Dt_Movimento, not by the Dt_Emissao used in the join, so a coupon
        ' falls in the period of its movement date.
        _strSQL.AppendLine("                        And CupomFiscal.Dt_Movimento Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                        And ItemCupomFiscal.No_CstPisCofins NOT IN(1,2,3)")
        ' Both the coupon header and the item must have Ic_Excluido = 0; a deleted flag on either
        ' removes the item.
        _strSQL.AppendLine("                        And CupomFiscal.Ic_Excluido = 0")
        _strSQL.AppendLine("                        And ItemCupomFiscal.Ic_Excluido = 0) As Vl_BaseCalculo), 0) As VlOperacoesMonofasicas,")
        _strSQL.AppendLine("")
        ' Third total: the PIS base of entry-note items with operation 10, plus all freight values
        ' from CTRC in the same period.
        _strSQL.AppendLine(vbTab & "   ISNULL((SELECT ((SELECT IsNull(Sum(IsNull(ItemNotaEntrada.Vl_BCPis,0)),0) AS Vl_BaseCalculoNota")
        _strSQL.AppendLine("               FROM   NotaEntrada")
        _strSQL.AppendLine("                      INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        ' ItemNotaEntrada is matched to NotaEntrada by No_Entrada alone. The TipoNF, CFOP, Produto
        ' and GrupoTributacaoPIS joins only filter: an item without a matching row in any of them
        ' is not summed.
        _strSQL.AppendLine("                      INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        _strSQL.AppendLine("                      INNER JOIN CFOP ON CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        _strSQL.AppendLine("                      INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        _strSQL.AppendLine("                      INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Entry notes are filtered by the converted delivery date Dt_Entrega, not by an emission
        ' date.
        _strSQL.AppendLine("                      And CONVERT(date, NotaEntrada.Dt_Entrega) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                      And ItemNotaEntrada.Cd_Operacao IN (10))")
        _strSQL.AppendLine("       " & vbTab & vbTab & vbTab & "   +")
        ' Freight comes straight from CTRC with no joins; only the user code and Dt_EmissaoCtrc
        ' restrict it. The triple closing parenthesis at the end closes the freight subquery, the
        ' sum and the outer SELECT before ISNULL.
        _strSQL.AppendLine("              (SELECT IsNull(Sum(IsNull(CTRC.Vl_Frete,0)),0) AS Vl_BaseCalculoCtrc")
        _strSQL.AppendLine("               FROM   CTRC")
        _strSQL.AppendLine("               WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                      And CTRC.Dt_EmissaoCtrc Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)))), 0) As VlBCCreditoOperacoesPropriasComercializacao,")
        _strSQL.AppendLine("")
        ' Fourth total: the PIS base of entry-note items whose operation is 20, 32, 40, 50 or 90,
        ' using the same joins and delivery-date filter as the third total.
        _strSQL.AppendLine(vbTab & "   ISNULL((SELECT   IsNull(Sum(IsNull(ItemNotaEntrada.Vl_BCPis,0)),0) AS Vl_BaseCalculo")
        _strSQL.AppendLine("               FROM     NotaEntrada")
        _strSQL.AppendLine("                        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        _strSQL.AppendLine("                        INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        _strSQL.AppendLine("                        INNER JOIN CFOP ON CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        _strSQL.AppendLine("                        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        _strSQL.AppendLine("                        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                        And CONVERT(date, NotaEntrada.Dt_Entrega) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                        And ItemNotaEntrada.Cd_Operacao IN (20,32,40,50,90)")
        _strSQL.AppendLine("")
        ' When the flag is False, items with operation 40 on note types 1, 3 or 103 are removed;
        ' when True, they stay. For example, such an item with a base of 200.00 adds 200.00 to
        ' this column only when the flag is True.
        If IcExportaNotaConsumoPisCofins = False Then
            _strSQL.AppendLine("                                 And (Not (ItemNotaEntrada.Cd_Operacao IN(40) And TipoNF.Cd_TipoNF in (1,3,103)))")
        End If
        ' The closing parenthesis stands on its own line so that the optional clause above lands
        ' inside this subquery's WHERE and not after it.
        _strSQL.AppendLine("               ), 0) As VlBCCreditoOperacoesPropriasDespesa,")
        _strSQL.AppendLine("")
        ' Fifth total: the PIS base of sales-note items plus the PIS base of coupon items, each
        ' inner sum guarded by IsNull so an empty side counts as 0.
        _strSQL.AppendLine("       ISNULL((SELECT ((SELECT IsNull(Sum(IsNull(ItemNotaSaida.Vl_BCPis,0)),0) AS Vl_BaseCalculoNota")
        _strSQL.AppendLine("               FROM   NotaSaida")
        _strSQL.AppendLine("                      INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                      INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                                 And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        _strSQL.AppendLine("                      INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        _strSQL.AppendLine("                      INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                      And Convert(Date,NotaSaida.Dt_Emissao) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        ' The trailing -- comment lasts only to the end of its line. If this fragment were joined
        ' to the next without a line break, the remaining filters would become part of the
        ' comment.
        _strSQL.AppendLine("                      And NotaSaida.Cd_Operacao <> 91 -- Venda para REVENDA")
        ' Only the listed note types count. Operation 91 is excluded here even though the first
        ' total includes it.
        _strSQL.AppendLine("                      And NotaSaida.Cd_TipoNF IN (101,103,104,6,21,28,29,255)")
        _strSQL.AppendLine("                      And NotaSaida.No_StatusNFe NOT IN (2,5))")
        _strSQL.AppendLine("                +")
        ' There is no per-item IsNull here. SUM already skips NULL bases, and the IsNull around
        ' Sum covers the case where no coupon matches.
        _strSQL.AppendLine("              (SELECT IsNull(Sum(ItemCupomFiscal.Vl_BCPis),0) As Vl_BaseCalculo")
        _strSQL.AppendLine("               FROM   ItemCupomFiscal")
        _strSQL.AppendLine("                      INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        _strSQL.AppendLine("                                 And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        _strSQL.AppendLine("                                 And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        _strSQL.AppendLine("                      INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        _strSQL.AppendLine("                      INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE  ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                      And CupomFiscal.Dt_Movimento Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
        _strSQL.AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0))), 0) As VlBcDebitoOperacoesProprias")

        ' Returns the finished text; nothing is bound or executed here.
        Return _strSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the COFINS statement as text. It has the same five aliases, filters and flag
    ''' handling as _ObterApuracaoPis, but every base column is Vl_BCCofins. It still joins
    ''' GrupoTributacaoPIS, so products must have a row there to count.
    ''' </summary>
    Friend Shared Function _ObterApuracaoCofins(IcExportaNotaConsumoPisCofins As Boolean) As String
        Dim _strSQL As New StringBuilder

        ' As in the PIS statement, quantity × price is rounded per item to two decimals before
        ' summing.
        _strSQL.AppendLine("SELECT ISNULL((SELECT   IsNull(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),0) As Vl_BaseCalculo")
        _strSQL.AppendLine("               FROM     NotaSaida")
        _strSQL.AppendLine("                        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        _strSQL.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                        And Convert(Date,NotaSaida.Dt_Emissao) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        ' The condition is on the COFINS base: an item with a zero COFINS base counts here
        ' whatever its PIS base is.
        _strSQL.AppendLine("                        And IsNull(ItemNotaSaida.Vl_BCCofins,0) = 0")
        _strSQL.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN (2,5)")
        _strSQL.AppendLine("                        And NotaSaida.Cd_Operacao IN (11,12,31,32,35,81,90,91)), 0) As VlOperacoesSemIncidencia,")
        _strSQL.AppendLine("")
        _strSQL.AppendLine(vbTab & "   ISNULL((SELECT (SELECT   IsNull(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)), 0) As Vl_BaseCalculoNota")
        _strSQL.AppendLine("               FROM     NotaSaida")
        _strSQL.AppendLine("                        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                                   And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        _strSQL.AppendLine("               WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                        And Convert(Date,NotaSaida.Dt_Emissao) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                        And ItemNotaSaida.No_CstPisCofins NOT IN(1,2,3)")
        ' Items with tax-situation code 1, 2 or 3, or with a nonzero COFINS base, stay out of the
        ' note part of the second total.
        _strSQL.AppendLine("                        And IsNull(ItemNotaSaida.Vl_BCCofins,0) = 0")
        _strSQL.AppendLine("                        And NotaSaida.No_StatusNFe NOT IN (2,5)")
        _strSQL.AppendLine("                        And NotaSaida.Cd_Operacao IN (10,30))")
        _strSQL.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "+")
        ' Same coupon arithmetic as the PIS statement: rounded quantity × price minus
        ' Vl_AltFinalCupom, and a NULL adjustment removes that item from the sum.
        _strSQL.AppendLine("              (SELECT   IsNull(Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2) - ItemCupomFiscal.Vl_AltFinalCupom),0) As Vl_BaseCalculoCupom")
        _strSQL.AppendLine("               FROM     ItemCupomFiscal")
        _strSQL.AppendLine("                        INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        _strSQL.AppendLine("                                   And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        _strSQL.AppendLine("                                   And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        _strSQL.AppendLine("                        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        _strSQL.AppendLine("                        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE    ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                        And CupomFiscal.Dt_Movimento Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                        And ItemCupomFiscal.No_CstPisCofins NOT IN(1,2,3)")
        _strSQL.AppendLine("                        And CupomFiscal.Ic_Excluido = 0")
        _strSQL.AppendLine("                        And ItemCupomFiscal.Ic_Excluido = 0) As Vl_BaseCalculo), 0) As VlOperacoesMonofasicas,")
        _strSQL.AppendLine("")
        ' Third total for COFINS: the entry-item Vl_BCCofins for operation 10. The CTRC freight
        ' added below is the same figure the PIS statement uses.
        _strSQL.AppendLine(vbTab & "   ISNULL((SELECT ((SELECT IsNull(Sum(IsNull(ItemNotaEntrada.Vl_BCCofins,0)),0) AS Vl_BaseCalculoNota")
        _strSQL.AppendLine("               FROM   NotaEntrada")
        _strSQL.AppendLine("                      INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        _strSQL.AppendLine("                      INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        _strSQL.AppendLine("                      INNER JOIN CFOP ON CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        _strSQL.AppendLine("                      INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        _strSQL.AppendLine("                      INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                      And CONVERT(date, NotaEntrada.Dt_Entrega) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                      And ItemNotaEntrada.Cd_Operacao IN (10))")
        ' The + between the two parenthesised subqueries adds their scalar results. Both sides are
        ' wrapped in IsNull, so a period without freight still returns the entry sum.
        _strSQL.AppendLine("       " & vbTab & vbTab & vbTab & "   +")
        _strSQL.AppendLine("              (SELECT IsNull(Sum(IsNull(CTRC.Vl_Frete,0)),0) AS Vl_BaseCalculoCtrc")
        _strSQL.AppendLine("               FROM   CTRC")
        _strSQL.AppendLine("               WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                      And CTRC.Dt_EmissaoCtrc Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)))), 0) As VlBCCreditoOperacoesPropriasComercializacao,")
        _strSQL.AppendLine("")
        ' Fourth total for COFINS, over the same operation list 20, 32, 40, 50 and 90.
        _strSQL.AppendLine(vbTab & "   ISNULL((SELECT   IsNull(Sum(IsNull(ItemNotaEntrada.Vl_BCCofins,0)),0) AS Vl_BaseCalculo")
        _strSQL.AppendLine("               FROM     NotaEntrada")
        _strSQL.AppendLine("                        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        _strSQL.AppendLine("                        INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        _strSQL.AppendLine("                        INNER JOIN CFOP ON CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        _strSQL.AppendLine("                        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        _strSQL.AppendLine("                        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                        And CONVERT(date, NotaEntrada.Dt_Entrega) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                        And ItemNotaEntrada.Cd_Operacao IN (20,32,40,50,90)")
        _strSQL.AppendLine("")
        ' The same flag test as in the PIS method. Keeping both in step ensures that one call pair
        ' with the same flag excludes the same items from both taxes.
        If IcExportaNotaConsumoPisCofins = False Then
            _strSQL.AppendLine("                                 And (Not (ItemNotaEntrada.Cd_Operacao IN(40) And TipoNF.Cd_TipoNF in (1,3,103)))")
        End If
        ' Closes the expense subquery after the optional clause, as in the PIS method.
        _strSQL.AppendLine("               ), 0) As VlBCCreditoOperacoesPropriasDespesa,")
        _strSQL.AppendLine("")
        ' Fifth total for COFINS: sales-note item bases plus coupon item bases, each taken from
        ' Vl_BCCofins.
        _strSQL.AppendLine("       ISNULL((SELECT ((SELECT IsNull(Sum(IsNull(ItemNotaSaida.Vl_BCCofins,0)),0) AS Vl_BaseCalculoNota")
        _strSQL.AppendLine("               FROM   NotaSaida")
        _strSQL.AppendLine("                      INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                      INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _strSQL.AppendLine("                                 And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        _strSQL.AppendLine("                      INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        _strSQL.AppendLine("                      INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                      And Convert(Date,NotaSaida.Dt_Emissao) Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        ' The same line-break dependency applies to this inline comment as in the PIS method.
        _strSQL.AppendLine("                      And NotaSaida.Cd_Operacao <> 91 -- Venda para REVENDA")
        ' The same note-type list as the PIS debit total; adding a type here without adding it
        ' there makes the two taxes diverge.
        _strSQL.AppendLine("                      And NotaSaida.Cd_TipoNF IN (101,103,104,6,21,28,29,255)")
        _strSQL.AppendLine("                      And NotaSaida.No_StatusNFe NOT IN (2,5))")
        _strSQL.AppendLine("                +")
        ' SUM skips NULL Vl_BCCofins values; the surrounding IsNull yields 0 when no coupon item
        ' matches.
        _strSQL.AppendLine("              (SELECT IsNull(Sum(ItemCupomFiscal.Vl_BCCofins),0) As Vl_BaseCalculo")
        _strSQL.AppendLine("               FROM   ItemCupomFiscal")
        _strSQL.AppendLine("                      INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        _strSQL.AppendLine("                                 And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        _strSQL.AppendLine("                                 And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        _strSQL.AppendLine("                      INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        _strSQL.AppendLine("                                 And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        _strSQL.AppendLine("                      INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        _strSQL.AppendLine("               WHERE  ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _strSQL.AppendLine("                      And CupomFiscal.Dt_Movimento Between CONVERT(date, @DtInicial) And CONVERT(date, @DtFinal)")
        _strSQL.AppendLine("                      And CupomFiscal.Ic_Excluido = 0")
        _strSQL.AppendLine("                      And ItemCupomFiscal.Ic_Excluido = 0))), 0) As VlBcDebitoOperacoesProprias")

        ' Returns the text only; the caller binds the three parameters and runs it.
        Return _strSQL.ToString
    End Function

End Class
