' Builds, without running it, one T-SQL batch that tidies the receipt, fuelling and coupon rows of
' a single Caixa and then recomputes that Caixa's stored totals. The caller runs it with
' @CdPessoaUsuaria and @CdCaixa bound, and both together pick out the Caixa. The batch runs in a
' fixed order: correct carta frete amounts, remove unlinked type-20 receipts, mark fuellings as
' baixado, remove receipts tied to excluded coupons, and finally one UPDATE of the Caixa row. Each
' step changes rows that the later totals read, so the final UPDATE has to stay last.
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Text

Partial Friend Class CaixaDALSQL

#Region "Atualização "

    Friend Shared Function _atualizarTotalRecebidoPorCaixaSQL() As String
        ' AppendLine ends each fragment with a line break, so fragments can start with a keyword
        ' and need no leading space. It also keeps the "--" comments inside the SQL from
        ' swallowing the next fragment.
        Dim sqlText As New StringBuilder

        ' Temp tables live for the whole connection session. Dropping any leftover copy first lets
        ' the later SELECT ... INTO statements create them again when the batch is run twice on
        ' the same pooled connection.
        sqlText.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoSemCupom') IS NOT NULL")
        sqlText.AppendLine("DROP TABLE #RecebimentoSemCupom")
        sqlText.AppendLine("")
        ' Same guard for the second temp table. Without it a rerun fails at the SELECT INTO that
        ' fills #TempRecebimentoCupom.
        sqlText.AppendLine("IF OBJECT_ID('tempdb..#TempRecebimentoCupom') IS NOT NULL")
        sqlText.AppendLine("DROP TABLE #TempRecebimentoCupom")
        sqlText.AppendLine("")
        sqlText.AppendLine("--Antes de calcular o caixa, corrige valores dos recebimentos relacionados a carta frete")
        ' Runs first so that Vl_TotContasRec, Vl_Recebimentos and Vl_Suprimento, computed at the
        ' end, sum the corrected Vl_Recebimento values. For example, a receipt stored as 950.00
        ' whose carta frete is 1000.00 is rewritten to 1000.00 before any sum reads it.
        sqlText.AppendLine("Update Recebimento")
        sqlText.AppendLine("Set    Vl_Recebimento = CartaFrete.Vl_CartaFrete")
        sqlText.AppendLine("FROM   Caixa")
        sqlText.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And Recebimento.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("       INNER JOIN CartaFrete ON CartaFrete.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                 And CartaFrete.Cd_SequencialCartaFrete = Recebimento.Cd_SequencialCartaFrete")
        sqlText.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        ' Only rows whose amounts differ are touched, so a receipt that already matches its carta
        ' frete is not rewritten on a rerun.
        sqlText.AppendLine("       And CartaFrete.Vl_CartaFrete <> Recebimento.Vl_Recebimento")
        sqlText.AppendLine("")

        ' Fills #RecebimentoSemCupom with the (Cd_PessoaUsuaria, No_Recebimento) keys that the
        ' next four deletes act on. All joins are LEFT JOINs and the WHERE tests run after them,
        ' so any column of CupomFiscal or NotaSaida reads as NULL for a receipt that has no
        ' matching coupon or note.
        sqlText.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        sqlText.AppendLine("         Recebimento.No_Recebimento")
        sqlText.AppendLine("INTO     #RecebimentoSemCupom")
        sqlText.AppendLine("FROM     Recebimento")
        sqlText.AppendLine("         LEFT JOIN RecebimentoCupom  On Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        sqlText.AppendLine("                   And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        sqlText.AppendLine("         LEFT JOIN CupomFiscal On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlText.AppendLine("                   And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        sqlText.AppendLine("                   And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        sqlText.AppendLine("                   And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        sqlText.AppendLine("         LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sqlText.AppendLine("         LEFT JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sqlText.AppendLine("                   And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        sqlText.AppendLine("                   And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        sqlText.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sqlText.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        sqlText.AppendLine("         And CupomFiscal.No_CupomFiscal IS NULL")
        sqlText.AppendLine("         And NotaSaida.No_Nota IS NULL")
        sqlText.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (2,3)")
        ' IsNull makes a NULL Ic_Suprimento count as zero here, so receipts with no flag set are
        ' treated as non-suprimento.
        sqlText.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        sqlText.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        sqlText.AppendLine("         And Not (Recebimento.Cd_Caixa is null)")
        sqlText.AppendLine("")
        ' The link rows of the keyed receipts are removed before the Recebimento rows themselves,
        ' so no RecebimentoCupom, RecebimentoPeloECF or RecebimentoNotaSaida row is left pointing
        ' at a receipt that no longer exists.
        sqlText.AppendLine("Delete RecebimentoCupom")
        sqlText.AppendLine("FROM   RecebimentoCupom")
        sqlText.AppendLine("       INNER JOIN #RecebimentoSemCupom  ON #RecebimentoSemCupom.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        sqlText.AppendLine("                   And #RecebimentoSemCupom.No_Recebimento = RecebimentoCupom.No_Recebimento")
        sqlText.AppendLine("")

        ' The key is (Cd_PessoaUsuaria, No_Recebimento) only, so every ECF row of a listed receipt
        ' goes, whatever else it refers to.
        sqlText.AppendLine("Delete RecebimentoPeloECF")
        sqlText.AppendLine("FROM   RecebimentoPeloECF")
        sqlText.AppendLine("       INNER JOIN #RecebimentoSemCupom ON #RecebimentoSemCupom.Cd_PessoaUsuaria = RecebimentoPeloECF.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And #RecebimentoSemCupom.No_Recebimento = RecebimentoPeloECF.No_Recebimento")
        sqlText.AppendLine("")

        sqlText.AppendLine("")
        sqlText.AppendLine("Delete RecebimentoNotaSaida")
        sqlText.AppendLine("FROM   RecebimentoNotaSaida")
        sqlText.AppendLine("       INNER JOIN #RecebimentoSemCupom ON #RecebimentoSemCupom.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And #RecebimentoSemCupom.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sqlText.AppendLine("")
        ' Deleted last among the four, after all tables that point to Recebimento by
        ' No_Recebimento have dropped their rows for these keys.
        sqlText.AppendLine("Delete Recebimento")
        sqlText.AppendLine("FROM   Recebimento")
        sqlText.AppendLine("       INNER JOIN #RecebimentoSemCupom ON #RecebimentoSemCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And #RecebimentoSemCupom.No_Recebimento = Recebimento.No_Recebimento")
        sqlText.AppendLine("")

        ' In T-SQL an IF without BEGIN/END governs only the next single statement. This test
        ' therefore guards just the UPDATE below, and the DELETE further down repeats the same
        ' test on its own. Both steps are skipped whenever this Caixa has any Abastecimento row.
        sqlText.AppendLine("IF NOT EXISTS(SELECT * FROM Abastecimento WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria And Cd_Caixa = @CdCaixa)")
        sqlText.AppendLine("Update   RecebimentoPeloECF")
        sqlText.AppendLine("Set      No_Recebimento = Null")
        sqlText.AppendLine("WHERE    RecebimentoPeloECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Detaches ECF rows from type-20 receipts of this Caixa that have no RecebimentoCupom
        ' link. The ECF rows survive with a NULL No_Recebimento. This runs before the DELETE
        ' below, so those rows no longer refer to the receipts that the DELETE may remove.
        sqlText.AppendLine("         And RecebimentoPeloECF.No_Recebimento In (SELECT Recebimento.No_Recebimento")
        sqlText.AppendLine("                                                   FROM   Recebimento")
        sqlText.AppendLine("                                                          LEFT JOIN RecebimentoCupom On Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                    And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        sqlText.AppendLine("                                                   WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("                                                          And Recebimento.Cd_Caixa = @CdCaixa")
        sqlText.AppendLine("                                                          And Recebimento.Tp_DocDebito = 20")
        sqlText.AppendLine("                                                          And RecebimentoCupom.No_Recebimento Is Null")
        ' Unlike the IsNull test used earlier, a plain "= 0" does not match NULL. A receipt whose
        ' Ic_Suprimento is NULL is therefore never selected by this subquery or by the one in the
        ' DELETE below.
        sqlText.AppendLine("                                                          And Ic_Suprimento = 0)")
        sqlText.AppendLine("")

        ' Second statement under the same no-Abastecimento condition. It has to repeat the test
        ' because the previous IF ended with the UPDATE.
        sqlText.AppendLine("IF NOT EXISTS(SELECT * FROM Abastecimento WHERE Cd_PessoaUsuaria = @CdPessoaUsuaria And Cd_Caixa = @CdCaixa)")
        sqlText.AppendLine("DELETE")
        sqlText.AppendLine("FROM     Recebimento")
        sqlText.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Picks type-20 receipts of this Caixa that have no coupon link, no RecebimentoNotaSaida
        ' link and no TransacaoTEF row. The update above did not test note or TEF links, so it can
        ' detach ECF rows from receipts that this DELETE then keeps.
        sqlText.AppendLine("         And Recebimento.No_Recebimento In (SELECT Recebimento.No_Recebimento")
        sqlText.AppendLine("                                            FROM   Recebimento")
        sqlText.AppendLine("                                                   LEFT JOIN RecebimentoCupom ON Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                             AND Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        sqlText.AppendLine("                                                  LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                                AND RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sqlText.AppendLine("                                                  LEFT JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                        AND TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sqlText.AppendLine("                                            WHERE  Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("                                                   And Recebimento.Cd_Caixa = @CdCaixa")
        sqlText.AppendLine("                                                   And Recebimento.Tp_DocDebito = 20")
        sqlText.AppendLine("                                                   And RecebimentoCupom.No_Recebimento Is Null")
        sqlText.AppendLine("                                                  And RecebimentoNotaSaida.No_Recebimento Is Null")
        sqlText.AppendLine("                                                  And TransacaoTEF.No_Recebimento Is Null")
        sqlText.AppendLine("                                                   And Ic_Suprimento = 0)")
        sqlText.AppendLine("")

        ' Marks as baixado the fuellings of this Caixa that appear on a coupon item, where both
        ' item and coupon have Ic_Excluido = 0. This must run before the final UPDATE, because
        ' Vl_AbastecimentosPendentes sums only rows still at Ic_Baixado = 0.
        sqlText.AppendLine("UPDATE Abastecimento")
        sqlText.AppendLine("Set    Ic_Baixado = 1")
        sqlText.AppendLine("FROM   Abastecimento")
        sqlText.AppendLine("       INNER JOIN ItemCupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And ItemCupomFiscal.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sqlText.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sqlText.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sqlText.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sqlText.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        sqlText.AppendLine("       And Ic_Baixado = 0")
        ' No IsNull here, so an item or coupon whose Ic_Excluido is NULL does not mark its
        ' fuelling.
        sqlText.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")
        sqlText.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        sqlText.AppendLine("")

        ' Second way a fuelling counts as baixado: it is listed on a note item whose note has
        ' No_StatusNFe 0, 1 or 4. A fuelling already marked by the coupon step is skipped through
        ' Ic_Baixado = 0.
        sqlText.AppendLine("UPDATE Abastecimento")
        sqlText.AppendLine("Set    Ic_Baixado = 1")
        sqlText.AppendLine("FROM   Abastecimento")
        sqlText.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sqlText.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sqlText.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sqlText.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        sqlText.AppendLine("       And Ic_Baixado = 0")
        ' The next fragment starts a new statement on its own line. That works because AppendLine
        ' already ended this one, and no semicolon is needed between them.
        sqlText.AppendLine("       And NotaSaida.No_StatusNFe IN (0,1,4)")

        ' Copies the RecebimentoCupom rows tied to coupons of this Caixa that are flagged as
        ' excluded. The keys are captured before any delete, because once the RecebimentoCupom
        ' rows are gone these receipts can no longer be reached through the coupon join.
        sqlText.AppendLine("SELECT RecebimentoCupom.*")
        sqlText.AppendLine("INTO   #TempRecebimentoCupom")
        sqlText.AppendLine("FROM   Caixa")
        sqlText.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("       INNER JOIN RecebimentoCupom ON RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And RecebimentoCupom.No_Impressora = CupomFiscal.No_Impressora")
        sqlText.AppendLine("                  And RecebimentoCupom.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sqlText.AppendLine("                  And RecebimentoCupom.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sqlText.AppendLine("       INNER JOIN Recebimento ON  Recebimento.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And Recebimento.No_Recebimento = RecebimentoCupom.No_Recebimento")
        sqlText.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        ' IsNull treats a NULL Ic_Excluido as not excluded, so only coupons with a nonzero flag
        ' feed the deletes below.
        sqlText.AppendLine("       And IsNull(CupomFiscal.Ic_Excluido,0) <> 0")
        sqlText.AppendLine("")

        ' Joins on (Cd_PessoaUsuaria, No_Recebimento) only. A receipt split across an excluded
        ' coupon and another coupon loses all of its coupon links, not just the one to the
        ' excluded coupon.
        sqlText.AppendLine("DELETE RecebimentoCupom")
        sqlText.AppendLine("FROM   RecebimentoCupom")
        sqlText.AppendLine("       INNER JOIN #TempRecebimentoCupom ON #TempRecebimentoCupom.Cd_PessoaUsuaria = RecebimentoCupom.Cd_PessoaUsuaria")
        sqlText.AppendLine("                 And #TempRecebimentoCupom.No_Recebimento = RecebimentoCupom.No_Recebimento")
        sqlText.AppendLine("")

        ' Removes the ECF records of the receipts captured above, again matched by receipt number
        ' alone.
        sqlText.AppendLine("DELETE RecebimentoPeloECF")
        sqlText.AppendLine("FROM   RecebimentoPeloECF")
        sqlText.AppendLine("       INNER JOIN #TempRecebimentoCupom ON #TempRecebimentoCupom.Cd_PessoaUsuaria = RecebimentoPeloECF.Cd_PessoaUsuaria")
        sqlText.AppendLine("                  And #TempRecebimentoCupom.No_Recebimento = RecebimentoPeloECF.No_Recebimento")
        sqlText.AppendLine("")

        ' Card sale rows of those receipts go too, before the receipts themselves.
        sqlText.AppendLine("DELETE VendaCartao")
        sqlText.AppendLine("FROM   VendaCartao")
        sqlText.AppendLine("       INNER JOIN #TempRecebimentoCupom ON #TempRecebimentoCupom.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        sqlText.AppendLine("                 And #TempRecebimentoCupom.No_Recebimento = VendaCartao.No_Recebimento")
        sqlText.AppendLine("")

        ' Deleted last, once every dependent row listed above has been removed for these receipt
        ' keys.
        sqlText.AppendLine("DELETE Recebimento")
        sqlText.AppendLine("FROM   Recebimento")
        sqlText.AppendLine("       INNER JOIN #TempRecebimentoCupom ON #TempRecebimentoCupom.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sqlText.AppendLine("                 And #TempRecebimentoCupom.No_Recebimento = Recebimento.No_Recebimento")
        sqlText.AppendLine("")

        ' One UPDATE rewrites every stored total of the chosen Caixa row from correlated
        ' subqueries. It runs after all the cleanup above, so deleted receipts and newly baixado
        ' fuellings are already reflected. Each subquery is wrapped in IsNull(...,0), so an empty
        ' set stores 0 rather than NULL.
        sqlText.AppendLine("UpDate Caixa ")
        ' Services are items whose product has No_Tipo = 2. Each line is rounded to 2 decimals
        ' before summing, so a 2.5 × 3.999 line adds 10.00 rather than 9.9975, and the total is
        ' the sum of the rounded lines.
        sqlText.AppendLine("Set  Vl_TotServicos = IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 2 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
        sqlText.AppendLine("                                              Else 0")
        sqlText.AppendLine("                                         End),0) ")
        sqlText.AppendLine("                       FROM   ItemCupomFiscal")
        sqlText.AppendLine("                              INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        ' Produto is LEFT JOINed, so an item with no product row reads No_Tipo as NULL. It falls
        ' to Else 0 and adds nothing to this total or to the fuel and product totals below.
        sqlText.AppendLine("                              LEFT JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        sqlText.AppendLine("                       WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                              And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                              And CupomFiscal.Ic_Excluido = 0")
        ' The coupon part uses only coupons and items with Ic_Excluido = 0. The note part added
        ' next has its own filters.
        sqlText.AppendLine("                              And ItemCupomFiscal.Ic_Excluido = 0),0) +")
        sqlText.AppendLine("                       IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 2 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        sqlText.AppendLine("                                                      Else 0")
        sqlText.AppendLine("                                                 End),0) ")
        sqlText.AppendLine("                               FROM   ItemNotaSaida")
        sqlText.AppendLine("                                      INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sqlText.AppendLine("                                                              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sqlText.AppendLine("                                      LEFT JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                           And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        sqlText.AppendLine("                               WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                      And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        ' Note items count only for Cd_Operacao 10 and No_StatusNFe 0, 1 or 4. The same pair of
        ' filters recurs in the fuel and product totals.
        sqlText.AppendLine("                                      And NotaSaida.Cd_Operacao = 10")
        sqlText.AppendLine("                                      And NotaSaida.No_StatusNFe IN(0,1,4)),0)")
        sqlText.AppendLine(vbTab & vbTab & vbTab & "           ")
        sqlText.AppendLine("      --1- Valor dos combustíveis vendidos")
        ' Fuel is No_Tipo = 1 with a nonzero Fl_VendBomba. A type-1 product with Fl_VendBomba = 0
        ' is counted under Vl_TotProdutosVend instead, so the two totals do not overlap.
        sqlText.AppendLine("     ,Vl_TotCombustiveisVend =   IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba <> 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
        sqlText.AppendLine("                                               Else 0")
        sqlText.AppendLine("                                         End),0)")
        sqlText.AppendLine("                                         FROM   ItemCupomFiscal")
        sqlText.AppendLine("                                                INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                       And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sqlText.AppendLine("                                                                       And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sqlText.AppendLine("                                                                       And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sqlText.AppendLine("                                                LEFT JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                       And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        sqlText.AppendLine("                                         WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                                And CupomFiscal.Ic_Excluido = 0")
        sqlText.AppendLine("                                                And ItemCupomFiscal.Ic_Excluido = 0),0) +")
        sqlText.AppendLine("                                         IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo = 1 And Produto.Fl_VendBomba <> 0 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        sqlText.AppendLine("                                                                         Else 0")
        sqlText.AppendLine("                                                                   End),0)")
        sqlText.AppendLine("                                                 FROM   ItemNotaSaida")
        sqlText.AppendLine("                                                        INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                               And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sqlText.AppendLine("                                                                               And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sqlText.AppendLine("                                                        LEFT JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                                               And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        sqlText.AppendLine("                                                 WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                        And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                                        And NotaSaida.Cd_Operacao = 10  -- Venda Comercializacao")
        sqlText.AppendLine("                                                        And NotaSaida.No_StatusNFe IN(0,1,4)),0)")
        sqlText.AppendLine("       -- Valor dos produtos vendidos")
        ' Products are everything that is not a service (No_Tipo <> 2) and has Fl_VendBomba = 0. A
        ' product of another type with a nonzero Fl_VendBomba falls in none of the three totals.
        ' The same is true when Fl_VendBomba is NULL, since both "<> 0" and "= 0" are unknown
        ' then.
        sqlText.AppendLine("       ,Vl_TotProdutosVend  = IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo <> 2 And Produto.Fl_VendBomba = 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)")
        sqlText.AppendLine("                                               Else 0")
        sqlText.AppendLine("                                         End),0)")
        sqlText.AppendLine("                       FROM   ItemCupomFiscal")
        sqlText.AppendLine("                              INNER JOIN CupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sqlText.AppendLine("                              LEFT JOIN Produto On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                     And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        sqlText.AppendLine("                       WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                              And CupomFiscal.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                              And CupomFiscal.Ic_Excluido = 0")
        sqlText.AppendLine("                              And ItemCupomFiscal.Ic_Excluido = 0),0) +")
        sqlText.AppendLine("               IsNull((SELECT IsNull(Sum(Case When Produto.No_Tipo <> 2 And Produto.Fl_VendBomba = 0 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        sqlText.AppendLine("                                               Else 0")
        sqlText.AppendLine("                                         End),0)")
        sqlText.AppendLine("                       FROM   ItemNotaSaida")
        sqlText.AppendLine("                              INNER JOIN NotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                     And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sqlText.AppendLine("                                                     And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sqlText.AppendLine("                              LEFT JOIN Produto On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                     And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        sqlText.AppendLine("                       WHERE  NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                              And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                              And NotaSaida.Cd_Operacao =10")
        ' Only this total also restricts notes to Cd_TipoNF 104 and 105. The service and fuel
        ' totals take note items of any type.
        sqlText.AppendLine("                              And NotaSaida.Cd_TipoNF In (104,105)")
        sqlText.AppendLine("                              And NotaSaida.No_StatusNFe IN(0,1,4)),0)")
        sqlText.AppendLine("        -- Desconto CF")
        ' Sums the coupon-level discount of this Caixa's non-excluded coupons. A Caixa with no
        ' such coupon gets 0.
        sqlText.AppendLine("       ,Vl_DescontoCF = IsNull((SELECT Sum(Vl_DescontoCF) ")
        sqlText.AppendLine("                       FROM   CupomFiscal")
        sqlText.AppendLine("                       WHERE  Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                              And Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                              And Ic_Excluido = 0),0)")
        sqlText.AppendLine("       -- Suprimento")
        ' Receipts flagged as suprimento. A NULL Ic_Suprimento is not "<> 0", so it is left out.
        sqlText.AppendLine("      ,Vl_Suprimento = IsNull((SELECT Sum(Vl_Recebimento)")
        sqlText.AppendLine("                       FROM   Recebimento")
        sqlText.AppendLine("                       WHERE  Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                              And Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                              And Ic_Suprimento <> 0),0)")
        sqlText.AppendLine("              -- Contas recebidas")
        ' Sums only receipts with Tp_DocDebito = 10. The type-20 receipts cleaned up above do not
        ' feed this total.
        sqlText.AppendLine("     ,Vl_TotContasRec = IsNull((SELECT Sum(Vl_Recebimento) ")
        sqlText.AppendLine("                                FROM   Recebimento")
        sqlText.AppendLine("                                WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                       And Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                       And Tp_DocDebito = 10),0)")
        sqlText.AppendLine("               -- Recebimentos")
        ' The Caixa's own No_ModoCalculoDinheiroNoCaixaVendasRecebimentos chooses the formula.
        ' Example: receipts of 100 with type 5 and 50 with type 1, plus type-5 sangrias of 80.
        ' Mode 2 gives 50 + 80 = 130, and any other mode gives 150.
        sqlText.AppendLine("     ,Vl_Recebimentos = Case When Caixa.No_ModoCalculoDinheiroNoCaixaVendasRecebimentos = 2 Then --A partir das sangrias")
        sqlText.AppendLine("                                  IsNull((SELECT Sum(Vl_Recebimento)")
        sqlText.AppendLine("                                          FROM   Recebimento")
        sqlText.AppendLine("                                          WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                 And Cd_Caixa = Caixa.Cd_Caixa")
        ' "<> 5" also drops receipts whose Cd_TipoRecebimento is NULL, so in mode 2 such receipts
        ' are counted nowhere.
        sqlText.AppendLine("                                                 And Cd_TipoRecebimento <> 5),0) +")
        sqlText.AppendLine("                                  IsNull((SELECT Sum(Sangria.Vl_Sangria)")
        sqlText.AppendLine("                                          FROM   Sangria")
        sqlText.AppendLine("                                          WHERE  Sangria.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                 And Sangria.Cd_TipoRecebimento = 5")
        sqlText.AppendLine("                                        And Sangria.Cd_Caixa = Caixa.Cd_Caixa),0)")
        sqlText.AppendLine("                                  Else")
        ' Every other mode, NULL included, sums all receipts of the Caixa with no type filter.
        sqlText.AppendLine("                                       IsNull((SELECT Sum(Vl_Recebimento) ")
        sqlText.AppendLine("                                               FROM   Recebimento")
        sqlText.AppendLine("                                               WHERE  Recebimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                      And Cd_Caixa = Caixa.Cd_Caixa),0)")
        sqlText.AppendLine("                                   End")
        sqlText.AppendLine("       -- Vales ")
        ' Total of every Vale row of this Caixa, with no further filter.
        sqlText.AppendLine("       ,Vl_Vales = IsNull((SELECT SUM(Vl_Vale) ")
        sqlText.AppendLine("                       FROM   Vale")
        sqlText.AppendLine("                       WHERE  Vale.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                              And Cd_Caixa = Caixa.Cd_Caixa),0)")
        sqlText.AppendLine("               -- Venda a crédito")
        ' Credit sales are notes and coupons with Cd_TipoVenda from 10 to 20 inclusive, and
        ' BETWEEN includes both ends. Notes must also have status 0, 1 or 4, and coupons must not
        ' be excluded.
        sqlText.AppendLine("       ,Vl_VendaCredito = IsNull((SELECT Sum(Vl_TotalLiquido)")
        sqlText.AppendLine("                                  FROM NotaSaida")
        sqlText.AppendLine("                                  WHERE NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                         And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                         And NotaSaida.Cd_TipoVenda BETWEEN 10 And 20")
        sqlText.AppendLine("                                         And NotaSaida.No_StatusNFe IN (0,1,4)),0) + ")
        sqlText.AppendLine("                          IsNull((SELECT Sum(Vl_TotalLiquido)")
        sqlText.AppendLine("                                  FROM   CupomFiscal ")
        sqlText.AppendLine("                                  WHERE  CupomFiscal.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                         And Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                         And Cd_TipoVenda BETWEEN 10 And 20 ")
        sqlText.AppendLine("                                         And Ic_Excluido = 0),0)")
        sqlText.AppendLine("               -- Abastecimentos pendentes")
        ' Sums fuellings still at Ic_Baixado = 0. Those are the ones that neither fuelling step
        ' above could match to a valid coupon item or note item.
        sqlText.AppendLine("        ,Vl_AbastecimentosPendentes = IsNull((SELECT Sum(Abastecimento.Vl_Total) ")
        sqlText.AppendLine("                                              FROM   Abastecimento ")
        sqlText.AppendLine("                                              WHERE  Abastecimento.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                                     And Abastecimento.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                                     And Abastecimento.Ic_Baixado = 0),0) ")
        sqlText.AppendLine("              -- Outros débitos")
        ' Divergences whose type has No_NaturezaDivergencia = 2 go to Vl_OutrosDebitos. Nature 1
        ' feeds Vl_OutrosCreditos below, and other natures feed neither.
        sqlText.AppendLine("        ,Vl_OutrosDebitos = IsNull((SELECT Sum(Vl_Divergencia) ")
        sqlText.AppendLine("                                    FROM   DivergenciaCaixa")
        sqlText.AppendLine("                                           INNER JOIN TipoDivergenciaCaixa On DivergenciaCaixa.Cd_TipoDivergenciaCaixa = TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        sqlText.AppendLine("                                    WHERE  DivergenciaCaixa.Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                           And TipoDivergenciaCaixa.No_NaturezaDivergencia = 2),0)")
        sqlText.AppendLine("               -- Outros créditos")
        ' The "As SomaDeVl_Divergencia" alias has no effect inside a scalar subquery, because only
        ' the single value is assigned.
        sqlText.AppendLine("         ,Vl_OutrosCreditos = IsNull((SELECT Sum(DivergenciaCaixa.Vl_Divergencia) As SomaDeVl_Divergencia")
        sqlText.AppendLine("                                      FROM   DivergenciaCaixa")
        sqlText.AppendLine("                                             INNER JOIN TipoDivergenciaCaixa On DivergenciaCaixa.Cd_TipoDivergenciaCaixa = TipoDivergenciaCaixa.Cd_TipoDivergenciaCaixa")
        sqlText.AppendLine("                                      WHERE  Cd_Caixa = Caixa.Cd_Caixa")
        sqlText.AppendLine("                                             And TipoDivergenciaCaixa.No_NaturezaDivergencia = 1),0)")
        ' Sums Vl_Entrega over every note of this Caixa. Unlike the totals above, no status or
        ' operation filter applies.
        sqlText.AppendLine("         ,Vl_TotalEntrega = IsNull((Select Sum(Vl_Entrega)")
        sqlText.AppendLine("                             From   NotaSaida")
        sqlText.AppendLine("                             Where  Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        sqlText.AppendLine("                                    And Cd_Caixa = Caixa.Cd_Caixa),0)")
        ' The FROM/WHERE pair limits the UPDATE to the single Caixa row. Each correlated subquery
        ' above reads that row's Cd_PessoaUsuaria and Cd_Caixa.
        sqlText.AppendLine("FROM   Caixa")
        sqlText.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlText.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")

        ' The returned text is the complete batch, and the statement order built above must be
        ' kept.
        Return sqlText.ToString
    End Function
#End Region

End Class
