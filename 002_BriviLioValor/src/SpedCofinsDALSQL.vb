Imports System.Text

Partial Class SpedCofinsDALSQL
    Friend Shared Function _prepararBaseCalculoPisECofins(NaoCumulativoLucroReal As Integer) As String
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
        lSql.AppendLine("FROM     NotaSaida")
        lSql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        lSql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        lSql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        lSql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        lSql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        lSql.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        lSql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' Converting to Date drops the time part. Without it, a note emitted during the day of
        ' @DtFinal would fall outside the range.
        lSql.AppendLine("WHERE    Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
        lSql.AppendLine("         And NotaSaida.Cd_TipoNF IN (101,103,104,105,6,21,28,29,255)")
        lSql.AppendLine("         And (IsNull(Vl_BCPis,0) <> IsNull(Case When NotaSaida.Ic_Cancelada <> 0 Then 0")
        lSql.AppendLine("                                                When NotaSaida.No_StatusNFe = 5 Then 0")
        lSql.AppendLine("                                                When ItemNotaSaida.No_CstPisCofins IN(1,2,3) Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        lSql.AppendLine("                                                Else 0")
        lSql.AppendLine("                                           End,0) Or ")
        lSql.AppendLine("              IsNull(Vl_BCCofins,0) <> IsNull(Case When NotaSaida.Ic_Cancelada <> 0 Then 0")
        lSql.AppendLine("                                                   When NotaSaida.No_StatusNFe = 5 Then 0")
        lSql.AppendLine("                                                   When ItemNotaSaida.No_CstPisCofins IN(1,2,3) Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        lSql.AppendLine("                                                   Else 0")
        lSql.AppendLine("                                              End,0))")
        lSql.AppendLine("UPDATE   ItemCupomFiscal")
        lSql.AppendLine("SET      Vl_BCPis = IsNull(Case When CupomFiscal.Ic_Excluido <> 0 Or ItemCupomFiscal.Ic_Excluido <> 0 Then 0")
        ' The base uses the unit price less Vl_AltFinalCupom. Example: 2 units × (10.00 − 0.50) =
        ' 19.00. An exclusion flag on either the coupon or the item zeroes the base.
        lSql.AppendLine("                                When ItemCupomFiscal.No_CstPisCofins In(1,2,3) Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        lSql.AppendLine("                                Else 0")
        lSql.AppendLine("                           End,0),")
        lSql.AppendLine("         Vl_BCCofins = IsNull(Case When CupomFiscal.Ic_Excluido <> 0 Or ItemCupomFiscal.Ic_Excluido <> 0 Then 0")
        lSql.AppendLine("                                   When ItemCupomFiscal.No_CstPisCofins In(1,2,3) Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        lSql.AppendLine("                                   Else 0")
        lSql.AppendLine("                              End,0)")
        lSql.AppendLine("FROM     ItemCupomFiscal")
        lSql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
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
        ' the Else branch zeroes every entry in the period.
        If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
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
            lSql.AppendLine("                               Else 0")
            lSql.AppendLine("                          End As Vl_BCPis")
            lSql.AppendLine("                   FROM   Produto")
            lSql.AppendLine("                          INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            lSql.AppendLine("                   WHERE  Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            lSql.AppendLine("                          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem)")
            lSql.AppendLine("WHERE  ItemNotaEntrada.No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                                      FROM   NotaEntrada")
            lSql.AppendLine("                                      WHERE  NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal)")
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
            lSql.AppendLine("WHERE  ItemNotaEntrada.No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                                      FROM   NotaEntrada")
            lSql.AppendLine("                                      WHERE  NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal)")
            ' Must stay after the two per-item calculations so that entries of note types 1, 3 and
            ' 22 end with a zero base, except items with Cd_Operacao 10. It must also stay before
            ' the header update, so that the header sums include the zeroing.
            lSql.AppendLine("Update ItemNotaEntrada")
            lSql.AppendLine("SET    Vl_BCPis = 0,")
            lSql.AppendLine("       Vl_BCCofins = 0")
            lSql.AppendLine("WHERE  No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                      FROM   NotaEntrada")
            lSql.AppendLine("                             INNER JOIN TipoNF ON TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            lSql.AppendLine("                      WHERE  NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
            lSql.AppendLine("                             And NotaEntrada.Cd_TipoNF In (1,3,22))")
            lSql.AppendLine("       And Cd_Operacao <> 10")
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
            lSql.AppendLine("WHERE  NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
        Else
            lSql.AppendLine("UPDATE ItemNotaEntrada")
            lSql.AppendLine("SET    Vl_BCPis = 0,")
            lSql.AppendLine("       Vl_BCCofins = 0")
            lSql.AppendLine("WHERE  ItemNotaEntrada.No_Entrada In (SELECT No_Entrada")
            lSql.AppendLine("                                      FROM   NotaEntrada")
            lSql.AppendLine("                                      WHERE  NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal)")
            lSql.AppendLine("Update NotaEntrada")
            lSql.AppendLine("SET    Vl_BCPis = 0,")
            lSql.AppendLine("       Vl_BCCofins = 0")
            lSql.AppendLine("WHERE  NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
        End If

        Return lSql.ToString()
    End Function
    Friend Shared Function _atualizarCstENaturezaPisCofins() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("Update ItemCupomFiscal")
        lSql.AppendLine("SET    No_CstPisCofins = GrupoTributacaoPIS.No_CstSaida,")
        lSql.AppendLine("       No_NaturezaReceita = GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("FROM   ItemCupomFiscal")
        lSql.AppendLine("       INNER JOIN CupomFiscal ON CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        lSql.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        lSql.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        lSql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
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
        lSql.AppendLine("       And (ItemNotaSaida.No_CstPisCofins <> GrupoTributacaoPIS.No_CstSaida")
        lSql.AppendLine("            Or ItemNotaSaida.No_CstPisCofins IS NULL")
        lSql.AppendLine("            Or ItemNotaSaida.No_NaturezaReceita <> GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("            Or ItemNotaSaida.No_NaturezaReceita IS NULL)")
        lSql.AppendLine("")
        lSql.AppendLine("Update ItemNotaEntrada")
        ' Entry items take the group's entry CST (No_CstEntrada), unlike coupon and sale items.
        lSql.AppendLine("SET    No_CstPisCofins = GrupoTributacaoPIS.No_CstEntrada,")
        lSql.AppendLine("       No_NaturezaReceita = GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("FROM   NotaEntrada")
        lSql.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        lSql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        lSql.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        lSql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        lSql.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lSql.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
        lSql.AppendLine("       And (ItemNotaEntrada.No_CstPisCofins <> GrupoTributacaoPIS.No_CstEntrada")
        lSql.AppendLine("            Or ItemNotaEntrada.No_CstPisCofins IS NULL")
        lSql.AppendLine("            Or ItemNotaEntrada.No_NaturezaReceita <> GrupoTributacaoPIS.No_NaturezaReceita")
        lSql.AppendLine("            Or ItemNotaEntrada.No_NaturezaReceita IS NULL)")

        Return lSql.ToString
    End Function

    Friend Shared Function _ObterCreditoPeriodoAnteriorApuracaoPis() As String
        Dim lSql As New StringBuilder

        lSql.AppendLine("")
        lSql.AppendLine("SELECT ISNULL((SELECT   TOP 1")
        lSql.AppendLine("                       ApuracaoPis.Vl_CreditoPeriodoFuturo")
        lSql.AppendLine("              FROM     ApuracaoPis")
        lSql.AppendLine("              WHERE    ApuracaoPis.Cd_PessoaUsuaria = @CdPessoaUsuaria")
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

End Class
