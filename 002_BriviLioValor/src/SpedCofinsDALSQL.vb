' Builds T-SQL batch texts for PIS and Cofins bookkeeping; each shared function only returns a
' string, and the caller binds its named parameters and runs it. One batch copies CST and nature
' codes from each product's GrupoTributacaoPIS onto coupon, sale and entry items, and another
' recomputes item and entry-header tax bases from those codes for a date range. The credit
' functions form a cycle per period: a query lists carried and own credits, each credit row is
' written back by an update-or-insert batch, and a final update totals those rows onto the
' assessment. Two scalar lookups return the latest earlier carry-forward, and one query lists
' companies sharing a CNPJ root.
Imports System.Text

Partial Class SpedCofinsDALSQL
    Friend Shared Function _prepararBaseCalculoPisECofins(NaoCumulativoLucroReal As Integer) As String
        ' AppendLine ends each fragment with a line break, which is the only separator between
        ' statements; T-SQL accepts consecutive statements in one batch without semicolons.
        Dim lSql As New StringBuilder

        ' The CASE reads ItemNotaSaida.No_CstPisCofins. Bases reflect the codes refreshed by
        ' _atualizarCstENaturezaPisCofins only when that batch runs first.
        lSql.AppendLine("UPDATE   ItemNotaSaida")
        ' Cancelled notes and NF-e status 2, 3 or 5 get a zero base. CST 1, 2 or 3 gets quantity ×
        ' unit price rounded to 2 places, e.g. 3 × 1.999 = 5.997 → 6.00. Any other CST gives 0.
        ' The outer IsNull turns a NULL quantity or price into 0.
        lSql.AppendLine("SET      Vl_BCPis = IsNull(Case When NotaSaida.Ic_Cancelada = 1 Then 0")
        lSql.AppendLine("                                When NotaSaida.No_StatusNFe = 2 Then 0")
        lSql.AppendLine("                                When NotaSaida.No_StatusNFe = 3 Then 0")
        lSql.AppendLine("                                When NotaSaida.No_StatusNFe = 5 Then 0")
        lSql.AppendLine("                                When ItemNotaSaida.No_CstPisCofins IN(1,2,3) Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        lSql.AppendLine("                                Else 0")
        lSql.AppendLine("                           End,0),")
        ' Kept identical to the PIS expression above, so both bases always match for sale items.
        lSql.AppendLine("         Vl_BCCofins = IsNull(Case When NotaSaida.Ic_Cancelada = 1 Then 0")
        lSql.AppendLine("                                   When NotaSaida.No_StatusNFe = 2 Then 0")
        lSql.AppendLine("                                   When NotaSaida.No_StatusNFe = 3 Then 0")
        lSql.AppendLine("                                   When NotaSaida.No_StatusNFe = 5 Then 0")
        lSql.AppendLine("                                   When ItemNotaSaida.No_CstPisCofins IN(1,2,3) Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        lSql.AppendLine("                                   Else 0")
        lSql.AppendLine("                              End,0)")
        ' UPDATE ... FROM with inner joins: an item is written only when its note, company, Pessoa
        ' row, TipoNF, product and product tax group all exist. None of the joined tables' columns
        ' are read by the SET, so these joins act purely as filters, and an item whose product has
        ' no tax group keeps its old bases.
        lSql.AppendLine("FROM     NotaSaida")
        lSql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        lSql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        ' Items link to their note by the three-column key company, note type and number; matching
        ' on No_Nota alone could attach an item to notes of other types or companies.
        lSql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        lSql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        lSql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        lSql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' Converting to Date drops the time part. Without it, a note emitted during the day of
        ' @DtFinal would fall outside the range.
        lSql.AppendLine("WHERE    Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
        ' Only these note types are recalculated; items of any other type keep whatever bases they
        ' already hold.
        lSql.AppendLine("         And NotaSaida.Cd_TipoNF IN (101,103,104,105,6,21,28,29,255)")
        ' Change-only filter: a row is written only when the stored PIS or Cofins base differs
        ' from the recomputed one. Example: stored 6.00 against computed 6.00 is skipped, and
        ' stored NULL against computed 0 is also skipped, because both sides pass through IsNull.
        lSql.AppendLine("         And (IsNull(Vl_BCPis,0) <> IsNull(Case When NotaSaida.Ic_Cancelada <> 0 Then 0")
        lSql.AppendLine("                                                When NotaSaida.No_StatusNFe = 2 Then 0")
        lSql.AppendLine("                                                When NotaSaida.No_StatusNFe = 3 Then 0")
        lSql.AppendLine("                                                When NotaSaida.No_StatusNFe = 5 Then 0")
        lSql.AppendLine("                                                When ItemNotaSaida.No_CstPisCofins IN(1,2,3) Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        lSql.AppendLine("                                                Else 0")
        lSql.AppendLine("                                           End,0) Or ")
        lSql.AppendLine("              IsNull(Vl_BCCofins,0) <> IsNull(Case When NotaSaida.Ic_Cancelada <> 0 Then 0")
        lSql.AppendLine("                                                   When NotaSaida.No_StatusNFe = 2 Then 0")
        lSql.AppendLine("                                                   When NotaSaida.No_StatusNFe = 3 Then 0")
        lSql.AppendLine("                                                   When NotaSaida.No_StatusNFe = 5 Then 0")
        lSql.AppendLine("                                                   When ItemNotaSaida.No_CstPisCofins IN(1,2,3) Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        lSql.AppendLine("                                                   Else 0")
        lSql.AppendLine("                                              End,0))")
        ' Second statement of the batch; it runs after the sale-note update and neither reads the
        ' other's rows.
        lSql.AppendLine("UPDATE   ItemCupomFiscal")
        lSql.AppendLine("SET      Vl_BCPis = IsNull(Case When CupomFiscal.Ic_Excluido <> 0 Or ItemCupomFiscal.Ic_Excluido <> 0 Then 0")
        ' The base uses the unit price less Vl_AltFinalCupom. Example: 2 units × (10.00 − 0.50) =
        ' 19.00. An exclusion flag on either the coupon or the item zeroes the base.
        lSql.AppendLine("                                When ItemCupomFiscal.No_CstPisCofins In(1,2,3) Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        lSql.AppendLine("                                Else 0")
        lSql.AppendLine("                           End,0),")
        ' The coupon Cofins base repeats the PIS expression, including the Vl_AltFinalCupom
        ' deduction, so both must be edited together.
        lSql.AppendLine("         Vl_BCCofins = IsNull(Case When CupomFiscal.Ic_Excluido <> 0 Or ItemCupomFiscal.Ic_Excluido <> 0 Then 0")
        lSql.AppendLine("                                   When ItemCupomFiscal.No_CstPisCofins In(1,2,3) Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        lSql.AppendLine("                                   Else 0")
        lSql.AppendLine("                              End,0)")
        ' Same UPDATE ... FROM pattern: only items with a matching coupon, company, Pessoa row,
        ' product and tax group are written.
        lSql.AppendLine("FROM     ItemCupomFiscal")
        lSql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        ' Item and coupon are matched on all four columns company, printer, emission date and
        ' coupon number. With a partial key an item could match several coupons, and T-SQL UPDATE
        ' ... FROM then takes an arbitrary one of the matches.
        lSql.AppendLine("         INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        lSql.AppendLine("                    And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        lSql.AppendLine("                    And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        lSql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        lSql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' Coupons are assigned to the period by Dt_Movimento, not by their emission date.
        lSql.AppendLine("WHERE    CupomFiscal.Dt_Movimento Between @DtInicial And @DtFinal")
        ' These repeat the SET expressions, so only rows whose stored bases would change are
        ' written. IsNull on both sides makes a NULL stored value compare as 0.
        lSql.AppendLine("         And (IsNull(Vl_BCPis,0) <> IsNull(Case When CupomFiscal.Ic_Excluido <> 0 Or ItemCupomFiscal.Ic_Excluido <> 0 Then 0")
        lSql.AppendLine("                                                When ItemCupomFiscal.No_CstPisCofins In(1,2,3) Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        lSql.AppendLine("                                                Else 0")
        lSql.AppendLine("                                           End,0) Or")
        lSql.AppendLine("              IsNull(Vl_BCCofins,0) <> IsNull(Case When CupomFiscal.Ic_Excluido <> 0 Or ItemCupomFiscal.Ic_Excluido <> 0 Then 0")
        lSql.AppendLine("                                                   When ItemCupomFiscal.No_CstPisCofins In(1,2,3) Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        lSql.AppendLine("                                                   Else 0")
        lSql.AppendLine("                                              End,0))")

        ' Purchase items only carry a credit base under this tax option. Under any other option,
        ' the Else branch zeroes every entry of this company in the period.
        If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
            ' Per-item PIS base for entries of this company in the range; Cofins gets its own
            ' statement below with the same CASE, so the two must be edited together.
            lSql.AppendLine("UPDATE ItemNotaEntrada")
            ' This correlated subquery returns no row when the item's product or tax group is not
            ' found. In that case Vl_BCPis is set to NULL, not 0. The CASE order matters: a CFOP
            ' that generates no credit zeroes the base before the CST is checked.
            lSql.AppendLine("SET    Vl_BCPis = (SELECT Case When ItemNotaEntrada.Cd_CfopItem IN (SELECT CFOP.Cd_Cfop")
            lSql.AppendLine("                                                                    FROM   CFOP")
            lSql.AppendLine("                                                                    WHERE CFOP.Ic_GeraCreditoPisCofins = 0) Then 0")
            lSql.AppendLine("                               When GrupoTributacaoPIS.No_CstEntrada IN(70,71,72,73,74,75,98,99) Then 0")
            ' The base is the item total, minus the discount value, minus the percentage discount,
            ' plus expenses times quantity, plus IPI. Example: total 100.00, discount 5.00, rate
            ' 2% gives 2.00, 10 units × 0.30 expenses gives 3.00, and IPI is 4.00. The base is 100
            ' − 5 − 2 + 3 + 4 = 100.00.
            lSql.AppendLine("                               When GrupoTributacaoPIS.No_CstEntrada IN(50,51,52,60,61,62) Then Round(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round(ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100,2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas,2) + ItemNotaEntrada.Vl_IpiItem,2)")
            ' A CST in neither list, including a NULL No_CstEntrada (NULL IN (...) is not true),
            ' falls to Else and gives 0.
            lSql.AppendLine("                               Else 0")
            lSql.AppendLine("                          End As Vl_BCPis")
            ' Looks up the item's product and tax group by company and product code; the CASE
            ' reads GrupoTributacaoPIS columns from this lookup and ItemNotaEntrada columns from
            ' the outer row being updated.
            lSql.AppendLine("                   FROM   Produto")
            lSql.AppendLine("                          INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            lSql.AppendLine("                   WHERE  Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            lSql.AppendLine("                          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem)")
            ' Entries belong to the period by NotaEntrada.Dt_Entrega; the company test on both
            ' item and header keeps a No_Entrada of another company out.
            lSql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("       And ItemNotaEntrada.No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                                      FROM   NotaEntrada")
            lSql.AppendLine("                                      WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("                                             And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal)")
            ' Cofins twin of the PIS statement above: same CFOP test, CST lists and formula,
            ' writing Vl_BCCofins. Neither statement reads the column the other writes, so their
            ' order between themselves does not matter.
            lSql.AppendLine("UPDATE ItemNotaEntrada")
            lSql.AppendLine("SET    Vl_BCCofins = (SELECT Case When ItemNotaEntrada.Cd_CfopItem IN (SELECT CFOP.Cd_Cfop")
            lSql.AppendLine("                                                                       FROM   CFOP")
            lSql.AppendLine("                                                                       WHERE  CFOP.Ic_GeraCreditoPisCofins = 0) Then 0")
            lSql.AppendLine("                                  When GrupoTributacaoPIS.No_CstEntrada IN(70,71,72,73,74,75,98,99) Then 0")
            lSql.AppendLine("                                  When GrupoTributacaoPIS.No_CstEntrada IN(50,51,52,60,61,62) Then Round(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round(ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100,2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas,2) + ItemNotaEntrada.Vl_IpiItem,2)")
            lSql.AppendLine("                                  Else 0")
            lSql.AppendLine("                             End As Vl_BCCofins")
            lSql.AppendLine("                      FROM   Produto")
            lSql.AppendLine("                             INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            lSql.AppendLine("                      WHERE  Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            lSql.AppendLine("                             And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem)")
            lSql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("       And ItemNotaEntrada.No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                                      FROM   NotaEntrada")
            lSql.AppendLine("                                      WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("                                             And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal)")
            ' Must stay after the two per-item calculations so that entries of note types 1, 3 and
            ' 22 end with a zero base, except items with Cd_Operacao 10. It must also stay before
            ' the header update, so that the header sums include the zeroing.
            lSql.AppendLine("Update ItemNotaEntrada")
            lSql.AppendLine("SET    Vl_BCPis = 0,")
            lSql.AppendLine("       Vl_BCCofins = 0")
            ' Selects entries of types 1, 3 and 22 in the period for this company; TipoNF is
            ' joined on Cd_TipoNF alone and only serves as an existence test for the type.
            lSql.AppendLine("WHERE  No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                      FROM   NotaEntrada")
            lSql.AppendLine("                             INNER JOIN TipoNF ON TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            lSql.AppendLine("                      WHERE  NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
            lSql.AppendLine("                             And NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("                             And NotaEntrada.Cd_TipoNF In (1,3,22))")
            ' An item whose Cd_Operacao is NULL is not zeroed, because NULL <> 10 is not true in
            ' SQL.
            lSql.AppendLine("       And Cd_Operacao <> 10")
            lSql.AppendLine("       And ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' Each header base is the sum of its item bases. IsNull makes an item with a NULL base
            ' count as 0. An entry with no items gets NULL, because SUM over no rows is NULL.
            lSql.AppendLine("Update NotaEntrada")
            lSql.AppendLine("SET    Vl_BCPis = (SELECT SUM(IsNull(Vl_BCPis,0))")
            lSql.AppendLine("                   FROM   ItemNotaEntrada")
            lSql.AppendLine("                   WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            lSql.AppendLine("                          And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada),")
            lSql.AppendLine("       Vl_BCCofins = (SELECT SUM(IsNull(Vl_BCCofins,0))")
            lSql.AppendLine("                      FROM   ItemNotaEntrada")
            lSql.AppendLine("                      WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            lSql.AppendLine("                             And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada)")
            ' Headers are limited to the same company and Dt_Entrega range as the item statements,
            ' so every header whose items were just recalculated is summed again.
            lSql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
        Else
            ' Under other options both bases of every item and header in the period are set to 0
            ' directly, with no CFOP, CST or tax-group lookup.
            lSql.AppendLine("UPDATE ItemNotaEntrada")
            lSql.AppendLine("SET    Vl_BCPis = 0,")
            lSql.AppendLine("       Vl_BCCofins = 0")
            lSql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("       And ItemNotaEntrada.No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                                      FROM   NotaEntrada")
            lSql.AppendLine("                                      WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("                                             And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal)")
            ' Headers get 0 here even when they have no items, unlike the summing branch, where an
            ' entry without items ends up NULL.
            lSql.AppendLine("Update NotaEntrada")
            lSql.AppendLine("SET    Vl_BCPis = 0,")
            lSql.AppendLine("       Vl_BCCofins = 0")
            lSql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            lSql.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
        End If

        Return lSql.ToString()
    End Function
    Friend Shared Function _atualizarCstENaturezaPisCofins() As String
        Dim lSql As New StringBuilder

        ' Coupon items take No_CstSaida, like sale items, and are chosen by the coupon's
        ' Dt_Movimento.
        lSql.AppendLine("Update ItemCupomFiscal")
        lSql.AppendLine("SET    No_CstPisCofins = GrupoTributacaoPIS.No_CstSaida,")
        lSql.AppendLine("       No_NaturezaReceita = GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("FROM   ItemCupomFiscal")
        ' The coupon is joined on the full four-column key, as in the base update; an item with no
        ' matching coupon is skipped.
        lSql.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        lSql.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        lSql.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        lSql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' Inner join: items whose product has no tax group are not touched, so their codes stay as
        ' they were.
        lSql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        lSql.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And CupomFiscal.Dt_Movimento Between  @DtInicial And @DtFinal")
        ' A comparison with NULL is unknown in SQL, so the IS NULL tests are required to refresh
        ' items that have no code yet. When the group's own value is NULL, the <> test never
        ' matches, so an item holding a code is not cleared.
        lSql.AppendLine("       And (ItemCupomFiscal.No_CstPisCofins <> GrupoTributacaoPIS.No_CstSaida")
        lSql.AppendLine("            Or ItemCupomFiscal.No_CstPisCofins IS NULL")
        lSql.AppendLine("            Or ItemCupomFiscal.No_NaturezaReceita <> GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("            Or ItemCupomFiscal.No_NaturezaReceita IS NULL)")
        ' An empty line between statements; it only separates them in the text.
        lSql.AppendLine("")
        ' Sale items take the group's exit CST (No_CstSaida).
        lSql.AppendLine("Update ItemNotaSaida")
        lSql.AppendLine("SET    No_CstPisCofins = GrupoTributacaoPIS.No_CstSaida,")
        lSql.AppendLine("       No_NaturezaReceita = GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("FROM   ItemNotaSaida")
        lSql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        lSql.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        lSql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        lSql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        lSql.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
        ' Same NULL-aware change test as for coupon items, here compared against No_CstSaida.
        lSql.AppendLine("       And (ItemNotaSaida.No_CstPisCofins <> GrupoTributacaoPIS.No_CstSaida")
        lSql.AppendLine("            Or ItemNotaSaida.No_CstPisCofins IS NULL")
        lSql.AppendLine("            Or ItemNotaSaida.No_NaturezaReceita <> GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("            Or ItemNotaSaida.No_NaturezaReceita IS NULL)")
        lSql.AppendLine("")
        lSql.AppendLine("Update ItemNotaEntrada")
        ' Entry items take the group's entry CST (No_CstEntrada), unlike coupon and sale items.
        lSql.AppendLine("SET    No_CstPisCofins = GrupoTributacaoPIS.No_CstEntrada,")
        lSql.AppendLine("       No_NaturezaReceita = GrupoTributacaoPIS.No_NaturezaReceita")
        ' FROM starts at NotaEntrada and joins the items; T-SQL resolves the UPDATE target
        ' ItemNotaEntrada to the joined table, so item rows are what get written.
        lSql.AppendLine("FROM   NotaEntrada")
        lSql.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        lSql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        lSql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        lSql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
        ' The entry base calculation reads No_CstEntrada straight from the tax group rather than
        ' this copied code, so entry bases do not depend on this statement having run.
        lSql.AppendLine("       And (ItemNotaEntrada.No_CstPisCofins <> GrupoTributacaoPIS.No_CstEntrada")
        lSql.AppendLine("            Or ItemNotaEntrada.No_CstPisCofins IS NULL")
        lSql.AppendLine("            Or ItemNotaEntrada.No_NaturezaReceita <> GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("            Or ItemNotaEntrada.No_NaturezaReceita IS NULL)")

        Return lSql.ToString
    End Function

    Friend Shared Function _ObterCreditoPeriodoAnteriorApuracaoPis() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("")
        ' ISNULL turns both "no earlier assessment" and "latest earlier row holds NULL" into 0; in
        ' the second case the query does not fall back to an older period.
        lSql.AppendLine("SELECT ISNULL((SELECT   TOP 1")
        lSql.AppendLine("                       ApuracaoPis.Vl_CreditoPeriodoFuturo")
        lSql.AppendLine("              FROM     ApuracaoPis")
        lSql.AppendLine("              WHERE    ApuracaoPis.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Strictly earlier means the same year with a smaller month, or any earlier year. With
        ' @NoMes = 1, No_Mes < 1 matches nothing, so only earlier years qualify and month 12 of
        ' the year before wins if it exists.
        lSql.AppendLine("                       And ((ApuracaoPis.No_Ano = @NoAno And ApuracaoPis.No_Mes < @NoMes)")
        lSql.AppendLine("                             Or ApuracaoPis.No_Ano < @NoAno)")
        ' Sorting by year and then month, both descending, makes TOP 1 the closest earlier period.
        lSql.AppendLine("              ORDER BY ApuracaoPis.No_Ano Desc,")
        lSql.AppendLine("                       ApuracaoPis.No_Mes Desc), 0) As VlCreditoPeriodoAnterior")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' Same lookup against ApuracaoCofins. Keep the period filter and ordering identical to the PIS
    ''' version so that both credits come from the same period.
    ''' </summary>
    Friend Shared Function _ObterCreditoPeriodoAnteriorApuracaoCofins() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("")
        ' Same scalar shape and 0 fallback as the PIS lookup, reading ApuracaoCofins.
        lSql.AppendLine("SELECT ISNULL((SELECT   TOP 1")
        lSql.AppendLine("                       ApuracaoCofins.Vl_CreditoPeriodoFuturo")
        lSql.AppendLine("              FROM     ApuracaoCofins")
        lSql.AppendLine("              WHERE    ApuracaoCofins.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                       And ((ApuracaoCofins.No_Ano = @NoAno And ApuracaoCofins.No_Mes < @NoMes)")
        lSql.AppendLine("                             Or ApuracaoCofins.No_Ano < @NoAno)")
        lSql.AppendLine("              ORDER BY ApuracaoCofins.No_Ano Desc,")
        lSql.AppendLine("                       ApuracaoCofins.No_Mes Desc), 0) As VlCreditoPeriodoAnterior")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' PIS credits to be spent in the assessment of @NoAno/@NoMes, oldest credit period first: what the
    ''' previous assessment (@NoAnoAnterior/@NoMesAnterior) carried forward, then this period's own
    ''' credit from ApuracaoPIS. Read by SpedCofinsBP into Registro1100CofinsVO.
    ''' </summary>
    Friend Shared Function _ConsultaCreditoPIS() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT   No_AnoCredito, No_MesCredito, Vl_Credito, Vl_CreditoExtemporaneo,")
        lSql.AppendLine("         Vl_CreditoUtilizadoEmPeriodosAnteriores, Vl_CreditoDisponivelParaUtilizacao,")
        lSql.AppendLine("         Vl_CreditoUtilizadoNessePeriodo, Vl_CreditoPeriodoFuturo")
        lSql.AppendLine("FROM     (SELECT   CreditoPIS.No_AnoCredito,")
        lSql.AppendLine("                   CreditoPIS.No_MesCredito,")
        lSql.AppendLine("                   CreditoPIS.Vl_Credito,")
        ' The extemporaneous credit is carried over from the previous row, with NULL read as 0.
        lSql.AppendLine("                   IsNull(CreditoPIS.Vl_CreditoExtemporaneo, 0) As Vl_CreditoExtemporaneo,")
        ' What the previous row had used before, plus what it used in its own period, becomes the
        ' new "used in earlier periods". Example: 30 before and 20 then gives 50.
        lSql.AppendLine("                   IsNull(CreditoPIS.Vl_CreditoUtilizadoEmPeriodosAnteriores, 0) + IsNull(CreditoPIS.Vl_CreditoUtilizadoNessePeriodo, 0) As Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        ' The previous carry-forward is now both the amount available and, until the caller spends
        ' some, the amount to carry forward; usage in this period starts at 0.
        lSql.AppendLine("                   CreditoPIS.Vl_CreditoPeriodoFuturo As Vl_CreditoDisponivelParaUtilizacao,")
        lSql.AppendLine("                   0 As Vl_CreditoUtilizadoNessePeriodo,")
        lSql.AppendLine("                   CreditoPIS.Vl_CreditoPeriodoFuturo")
        lSql.AppendLine("          FROM     CreditoPIS")
        lSql.AppendLine("          WHERE    CreditoPIS.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The previous assessment is given separately by @NoAnoAnterior/@NoMesAnterior, which the
        ' caller must compute; the query does not derive it from @NoAno/@NoMes.
        lSql.AppendLine("                   And CreditoPIS.No_AnoApuracao = @NoAnoAnterior")
        lSql.AppendLine("                   And CreditoPIS.No_MesApuracao = @NoMesAnterior")
        ' Credits whose carry-forward has reached 0 drop out of later periods.
        lSql.AppendLine("                   And CreditoPIS.Vl_CreditoPeriodoFuturo > 0")
        ' A previous-assessment row for the current credit period is excluded, so that period's
        ' credit comes only from the ApuracaoPIS branch and is not listed twice.
        lSql.AppendLine("                   And Not (CreditoPIS.No_AnoCredito = @NoAno And CreditoPIS.No_MesCredito = @NoMes)")
        ' UNION ALL matches columns by position: both branches must keep the same eight columns in
        ' the same order, and the output names come from the first branch.
        lSql.AppendLine("          UNION ALL")
        lSql.AppendLine("          SELECT   ApuracaoPIS.No_Ano,")
        lSql.AppendLine("                   ApuracaoPIS.No_Mes,")
        ' Own credit is the sum of the two ApuracaoPIS credit columns, with NULLs read as 0.
        ' Example: 120 + 30 = 150 is reported as credit, available and carry-forward, with 0
        ' extemporaneous, 0 used before and 0 used now.
        lSql.AppendLine("                   IsNull(ApuracaoPIS.Vl_CreditoOperacoesPropriasComercializacao, 0) + IsNull(ApuracaoPIS.Vl_CreditoOperacoesPropriasDespesa, 0),")
        lSql.AppendLine("                   0,")
        lSql.AppendLine("                   0,")
        lSql.AppendLine("                   IsNull(ApuracaoPIS.Vl_CreditoOperacoesPropriasComercializacao, 0) + IsNull(ApuracaoPIS.Vl_CreditoOperacoesPropriasDespesa, 0),")
        lSql.AppendLine("                   0,")
        lSql.AppendLine("                   IsNull(ApuracaoPIS.Vl_CreditoOperacoesPropriasComercializacao, 0) + IsNull(ApuracaoPIS.Vl_CreditoOperacoesPropriasDespesa, 0)")
        lSql.AppendLine("          FROM     ApuracaoPIS")
        lSql.AppendLine("          WHERE    ApuracaoPIS.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' With no ApuracaoPIS row for the period this branch adds nothing, and only carried
        ' credits are returned.
        lSql.AppendLine("                   And ApuracaoPIS.No_Ano = @NoAno")
        lSql.AppendLine("                   And ApuracaoPIS.No_Mes = @NoMes) Creditos")
        ' The sort applies to the whole union through the derived table Creditos and uses the
        ' first branch's column names.
        lSql.AppendLine("ORDER BY No_AnoCredito, No_MesCredito")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' Records what the assessment of @NoAnoApuracao/@NoMesApuracao used of the credit of
    ''' @NoAnoCredito/@NoMesCredito and what it carries forward: updates that row or inserts it, taking the
    ''' credit's original amount from its earlier rows.
    ''' </summary>
    Friend Shared Function _AtualizarCreditoPIS() As String
        Dim lSql As New StringBuilder

        ' Company, assessment year and month, and credit year and month identify one row; running
        ' again for the same key overwrites that row rather than adding another.
        lSql.AppendLine("IF EXISTS (SELECT 1 FROM CreditoPIS")
        lSql.AppendLine("           WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                  And No_AnoApuracao = @NoAnoApuracao And No_MesApuracao = @NoMesApuracao")
        lSql.AppendLine("                  And No_AnoCredito = @NoAnoCredito And No_MesCredito = @NoMesCredito)")
        lSql.AppendLine("    UPDATE CreditoPIS")
        ' Update path: only usage, carry-forward, availability and Ic_Sincronizado change, and the
        ' flag is reset to 0 on both paths. Vl_Credito, the extemporaneous value and earlier usage
        ' stay as first inserted.
        lSql.AppendLine("    SET    Vl_CreditoUtilizadoNessePeriodo = @VlCreditoUtilizadoNessePeriodo,")
        lSql.AppendLine("           Vl_CreditoPeriodoFuturo = @VlCreditoPeriodoFuturo,")
        ' Availability is rebuilt as used now plus carried forward, e.g. 40 + 110 = 150.
        lSql.AppendLine("           Vl_CreditoDisponivelParaUtilizacao = @VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo,")
        lSql.AppendLine("           Ic_Sincronizado = 0")
        lSql.AppendLine("    WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("           And No_AnoApuracao = @NoAnoApuracao And No_MesApuracao = @NoMesApuracao")
        lSql.AppendLine("           And No_AnoCredito = @NoAnoCredito And No_MesCredito = @NoMesCredito")
        lSql.AppendLine("ELSE")
        lSql.AppendLine("    INSERT INTO CreditoPIS (Cd_PessoaUsuaria, No_AnoApuracao, No_MesApuracao, No_AnoCredito, No_MesCredito,")
        lSql.AppendLine("                Vl_Credito, Vl_CreditoExtemporaneo, Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        lSql.AppendLine("                Vl_CreditoDisponivelParaUtilizacao, Vl_CreditoUtilizadoNessePeriodo, Vl_CreditoPeriodoFuturo, Ic_Sincronizado)")
        lSql.AppendLine("    SELECT @CdPessoaUsuaria, @NoAnoApuracao, @NoMesApuracao, @NoAnoCredito, @NoMesCredito,")
        ' Earlier usage is the original credit minus what is available now. Example: original 200,
        ' used now 40, carried 110 gives 200 − 150 = 50. The extemporaneous value is inserted as
        ' 0.
        lSql.AppendLine("           Credito.Vl_Credito, 0, Credito.Vl_Credito - (@VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo),")
        lSql.AppendLine("           @VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo, @VlCreditoUtilizadoNessePeriodo, @VlCreditoPeriodoFuturo, 0")
        ' The original credit is the Vl_Credito of the earliest existing row for this credit
        ' period, ordered by assessment year and then month. With no such row it falls back to
        ' used plus carried, so a first-seen credit gets earlier usage 0, e.g. 150 − 150 = 0.
        lSql.AppendLine("    FROM   (SELECT IsNull((SELECT TOP 1 Anterior.Vl_Credito FROM CreditoPIS Anterior")
        lSql.AppendLine("                           WHERE  Anterior.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                                  And Anterior.No_AnoCredito = @NoAnoCredito And Anterior.No_MesCredito = @NoMesCredito")
        lSql.AppendLine("                           ORDER BY Anterior.No_AnoApuracao, Anterior.No_MesApuracao),")
        lSql.AppendLine("                          @VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo) As Vl_Credito) Credito")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' Totals on ApuracaoPIS of @NoAno/@NoMes what its CreditoPIS rows used: of this period's own credit and of
    ''' credit from earlier periods.
    ''' </summary>
    Friend Shared Function _AtualizarApuracaoPIS() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("UPDATE ApuracaoPIS")
        ' Usage of this period's own credit: rows whose credit year and month equal the
        ' assessment's. IsNull turns a period with no rows into 0.
        lSql.AppendLine("SET    Vl_CreditoUtilizadoDessePeriodo = IsNull((SELECT Sum(CreditoPIS.Vl_CreditoUtilizadoNessePeriodo) FROM CreditoPIS")
        lSql.AppendLine("                      WHERE CreditoPIS.Cd_PessoaUsuaria = ApuracaoPIS.Cd_PessoaUsuaria")
        lSql.AppendLine("                            And CreditoPIS.No_AnoApuracao = ApuracaoPIS.No_Ano And CreditoPIS.No_MesApuracao = ApuracaoPIS.No_Mes")
        lSql.AppendLine("                            And CreditoPIS.No_AnoCredito = ApuracaoPIS.No_Ano And CreditoPIS.No_MesCredito = ApuracaoPIS.No_Mes), 0),")
        ' Usage of credit from other periods: rows whose credit period differs in year or month.
        ' Example: rows using 40 of the own credit and 25 of an earlier one give 40 and 25. The
        ' totals reflect only CreditoPIS rows already written, so this runs after the
        ' _AtualizarCreditoPIS calls for the period.
        lSql.AppendLine("       Vl_CreditoUtilizadoDePeriodoAnterior = IsNull((SELECT Sum(CreditoPIS.Vl_CreditoUtilizadoNessePeriodo) FROM CreditoPIS")
        lSql.AppendLine("                      WHERE CreditoPIS.Cd_PessoaUsuaria = ApuracaoPIS.Cd_PessoaUsuaria")
        lSql.AppendLine("                            And CreditoPIS.No_AnoApuracao = ApuracaoPIS.No_Ano And CreditoPIS.No_MesApuracao = ApuracaoPIS.No_Mes")
        lSql.AppendLine("                            And (CreditoPIS.No_AnoCredito <> ApuracaoPIS.No_Ano Or CreditoPIS.No_MesCredito <> ApuracaoPIS.No_Mes)), 0),")
        lSql.AppendLine("       Ic_Sincronizado = 0")
        lSql.AppendLine("WHERE  ApuracaoPIS.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And ApuracaoPIS.No_Ano = @NoAno")
        lSql.AppendLine("       And ApuracaoPIS.No_Mes = @NoMes")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' Cofins credits to be spent in the assessment of @NoAno/@NoMes, oldest credit period first: what the
    ''' previous assessment (@NoAnoAnterior/@NoMesAnterior) carried forward, then this period's own
    ''' credit from ApuracaoCofins. Read by SpedCofinsBP into Registro1100CofinsVO.
    ''' </summary>
    Friend Shared Function _ConsultaCreditoCofins() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT   No_AnoCredito, No_MesCredito, Vl_Credito, Vl_CreditoExtemporaneo,")
        lSql.AppendLine("         Vl_CreditoUtilizadoEmPeriodosAnteriores, Vl_CreditoDisponivelParaUtilizacao,")
        lSql.AppendLine("         Vl_CreditoUtilizadoNessePeriodo, Vl_CreditoPeriodoFuturo")
        lSql.AppendLine("FROM     (SELECT   CreditoCofins.No_AnoCredito,")
        lSql.AppendLine("                   CreditoCofins.No_MesCredito,")
        lSql.AppendLine("                   CreditoCofins.Vl_Credito,")
        lSql.AppendLine("                   IsNull(CreditoCofins.Vl_CreditoExtemporaneo, 0) As Vl_CreditoExtemporaneo,")
        lSql.AppendLine("                   IsNull(CreditoCofins.Vl_CreditoUtilizadoEmPeriodosAnteriores, 0) + IsNull(CreditoCofins.Vl_CreditoUtilizadoNessePeriodo, 0) As Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        ' Same carry-over mapping as the PIS query: the previous carry-forward becomes available,
        ' and earlier usage is accumulated.
        lSql.AppendLine("                   CreditoCofins.Vl_CreditoPeriodoFuturo As Vl_CreditoDisponivelParaUtilizacao,")
        lSql.AppendLine("                   0 As Vl_CreditoUtilizadoNessePeriodo,")
        lSql.AppendLine("                   CreditoCofins.Vl_CreditoPeriodoFuturo")
        lSql.AppendLine("          FROM     CreditoCofins")
        lSql.AppendLine("          WHERE    CreditoCofins.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                   And CreditoCofins.No_AnoApuracao = @NoAnoAnterior")
        lSql.AppendLine("                   And CreditoCofins.No_MesApuracao = @NoMesAnterior")
        ' Only credits with a positive carry-forward remain, and the current credit period is left
        ' to the ApuracaoCofins branch.
        lSql.AppendLine("                   And CreditoCofins.Vl_CreditoPeriodoFuturo > 0")
        lSql.AppendLine("                   And Not (CreditoCofins.No_AnoCredito = @NoAno And CreditoCofins.No_MesCredito = @NoMes)")
        lSql.AppendLine("          UNION ALL")
        lSql.AppendLine("          SELECT   ApuracaoCofins.No_Ano,")
        lSql.AppendLine("                   ApuracaoCofins.No_Mes,")
        ' Own credit is the same two-column sum as in the PIS query, taken from ApuracaoCofins
        ' with NULLs read as 0.
        lSql.AppendLine("                   IsNull(ApuracaoCofins.Vl_CreditoOperacoesPropriasComercializacao, 0) + IsNull(ApuracaoCofins.Vl_CreditoOperacoesPropriasDespesa, 0),")
        lSql.AppendLine("                   0,")
        lSql.AppendLine("                   0,")
        lSql.AppendLine("                   IsNull(ApuracaoCofins.Vl_CreditoOperacoesPropriasComercializacao, 0) + IsNull(ApuracaoCofins.Vl_CreditoOperacoesPropriasDespesa, 0),")
        lSql.AppendLine("                   0,")
        lSql.AppendLine("                   IsNull(ApuracaoCofins.Vl_CreditoOperacoesPropriasComercializacao, 0) + IsNull(ApuracaoCofins.Vl_CreditoOperacoesPropriasDespesa, 0)")
        lSql.AppendLine("          FROM     ApuracaoCofins")
        lSql.AppendLine("          WHERE    ApuracaoCofins.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                   And ApuracaoCofins.No_Ano = @NoAno")
        lSql.AppendLine("                   And ApuracaoCofins.No_Mes = @NoMes) Creditos")
        lSql.AppendLine("ORDER BY No_AnoCredito, No_MesCredito")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' Records what the assessment of @NoAnoApuracao/@NoMesApuracao used of the credit of
    ''' @NoAnoCredito/@NoMesCredito and what it carries forward: updates that row or inserts it, taking the
    ''' credit's original amount from its earlier rows.
    ''' </summary>
    Friend Shared Function _AtualizarCreditoCofins() As String
        Dim lSql As New StringBuilder

        ' Same five-column key and update-or-insert choice as the PIS credit batch, against
        ' CreditoCofins.
        lSql.AppendLine("IF EXISTS (SELECT 1 FROM CreditoCofins")
        lSql.AppendLine("           WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                  And No_AnoApuracao = @NoAnoApuracao And No_MesApuracao = @NoMesApuracao")
        lSql.AppendLine("                  And No_AnoCredito = @NoAnoCredito And No_MesCredito = @NoMesCredito)")
        lSql.AppendLine("    UPDATE CreditoCofins")
        lSql.AppendLine("    SET    Vl_CreditoUtilizadoNessePeriodo = @VlCreditoUtilizadoNessePeriodo,")
        lSql.AppendLine("           Vl_CreditoPeriodoFuturo = @VlCreditoPeriodoFuturo,")
        lSql.AppendLine("           Vl_CreditoDisponivelParaUtilizacao = @VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo,")
        lSql.AppendLine("           Ic_Sincronizado = 0")
        lSql.AppendLine("    WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("           And No_AnoApuracao = @NoAnoApuracao And No_MesApuracao = @NoMesApuracao")
        lSql.AppendLine("           And No_AnoCredito = @NoAnoCredito And No_MesCredito = @NoMesCredito")
        lSql.AppendLine("ELSE")
        lSql.AppendLine("    INSERT INTO CreditoCofins (Cd_PessoaUsuaria, No_AnoApuracao, No_MesApuracao, No_AnoCredito, No_MesCredito,")
        ' Earlier usage on insert is the original credit minus used now plus carried, as in the
        ' PIS batch.
        lSql.AppendLine("                Vl_Credito, Vl_CreditoExtemporaneo, Vl_CreditoUtilizadoEmPeriodosAnteriores,")
        lSql.AppendLine("                Vl_CreditoDisponivelParaUtilizacao, Vl_CreditoUtilizadoNessePeriodo, Vl_CreditoPeriodoFuturo, Ic_Sincronizado)")
        lSql.AppendLine("    SELECT @CdPessoaUsuaria, @NoAnoApuracao, @NoMesApuracao, @NoAnoCredito, @NoMesCredito,")
        lSql.AppendLine("           Credito.Vl_Credito, 0, Credito.Vl_Credito - (@VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo),")
        lSql.AppendLine("           @VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo, @VlCreditoUtilizadoNessePeriodo, @VlCreditoPeriodoFuturo, 0")
        ' The original credit comes from the earliest CreditoCofins row for the credit period, or
        ' from used plus carried when there is none.
        lSql.AppendLine("    FROM   (SELECT IsNull((SELECT TOP 1 Anterior.Vl_Credito FROM CreditoCofins Anterior")
        lSql.AppendLine("                           WHERE  Anterior.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("                                  And Anterior.No_AnoCredito = @NoAnoCredito And Anterior.No_MesCredito = @NoMesCredito")
        lSql.AppendLine("                           ORDER BY Anterior.No_AnoApuracao, Anterior.No_MesApuracao),")
        lSql.AppendLine("                          @VlCreditoUtilizadoNessePeriodo + @VlCreditoPeriodoFuturo) As Vl_Credito) Credito")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' Totals on ApuracaoCofins of @NoAno/@NoMes what its CreditoCofins rows used: of this period's own credit and of
    ''' credit from earlier periods.
    ''' </summary>
    Friend Shared Function _AtualizarApuracaoCofins() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("UPDATE ApuracaoCofins")
        ' Own-period usage: CreditoCofins rows whose credit period equals the assessment period,
        ' summed, with 0 when none exist.
        lSql.AppendLine("SET    Vl_CreditoUtilizadoDessePeriodo = IsNull((SELECT Sum(CreditoCofins.Vl_CreditoUtilizadoNessePeriodo) FROM CreditoCofins")
        lSql.AppendLine("                      WHERE CreditoCofins.Cd_PessoaUsuaria = ApuracaoCofins.Cd_PessoaUsuaria")
        lSql.AppendLine("                            And CreditoCofins.No_AnoApuracao = ApuracaoCofins.No_Ano And CreditoCofins.No_MesApuracao = ApuracaoCofins.No_Mes")
        lSql.AppendLine("                            And CreditoCofins.No_AnoCredito = ApuracaoCofins.No_Ano And CreditoCofins.No_MesCredito = ApuracaoCofins.No_Mes), 0),")
        ' Usage of other periods' credit: rows differing in credit year or month. This reads only
        ' rows already written by _AtualizarCreditoCofins.
        lSql.AppendLine("       Vl_CreditoUtilizadoDePeriodoAnterior = IsNull((SELECT Sum(CreditoCofins.Vl_CreditoUtilizadoNessePeriodo) FROM CreditoCofins")
        lSql.AppendLine("                      WHERE CreditoCofins.Cd_PessoaUsuaria = ApuracaoCofins.Cd_PessoaUsuaria")
        lSql.AppendLine("                            And CreditoCofins.No_AnoApuracao = ApuracaoCofins.No_Ano And CreditoCofins.No_MesApuracao = ApuracaoCofins.No_Mes")
        lSql.AppendLine("                            And (CreditoCofins.No_AnoCredito <> ApuracaoCofins.No_Ano Or CreditoCofins.No_MesCredito <> ApuracaoCofins.No_Mes)), 0),")
        lSql.AppendLine("       Ic_Sincronizado = 0")
        lSql.AppendLine("WHERE  ApuracaoCofins.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And ApuracaoCofins.No_Ano = @NoAno")
        lSql.AppendLine("       And ApuracaoCofins.No_Mes = @NoMes")

        Return lSql.ToString
    End Function

    ''' <summary>
    ''' The companies (EmpresaUsuaria) whose CNPJ has the same 8-digit root as @CdCgcCpfMatriz: the head
    ''' office and its branches.
    ''' </summary>
    Friend Shared Function _ObterPessoaUsuariaMesmaEmpresaSQL() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("SELECT   EmpresaUsuaria.Cd_PessoaUsuaria,")
        lSql.AppendLine("         Pessoa.Cd_CgcCpf")
        lSql.AppendLine("FROM     EmpresaUsuaria")
        lSql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        ' Dots, hyphens and slashes are removed on both sides before Left(…, 8), so formatted and
        ' unformatted values compare equal: "12.345.678/0001-90" becomes "12345678000190" and then
        ' "12345678". A NULL on either side gives NULL and no match, and values shorter than eight
        ' characters are compared whole.
        lSql.AppendLine("WHERE    Left(Replace(Replace(Replace(Pessoa.Cd_CgcCpf,'.',''),'-',''),'/',''), 8) =")
        lSql.AppendLine("         Left(Replace(Replace(Replace(@CdCgcCpfMatriz,'.',''),'-',''),'/',''), 8)")
        ' Ordered by company code, so the rows come back in a stable order.
        lSql.AppendLine("ORDER BY EmpresaUsuaria.Cd_PessoaUsuaria")

        Return lSql.ToString
    End Function

End Class
