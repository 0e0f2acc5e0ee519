' Builds SQL Server query texts for fiscal report records; each function only appends lines to a
' StringBuilder and returns the text without running it, so the caller must bind the named
' parameters and read columns by their aliases. Coupon queries share one join chain from
' ItemCupomFiscal to CupomFiscal, Produto and EmpresaUsuaria. They compute an item's net sale as
' quantity times (Vl_UnitVenda minus Vl_AltFinalCupom), rounded to two places per item before
' summing. The per-printer queries share the same four keys (user, printer, movement date,
' reduction counter), so their totals can be compared for one reduction. The entry-note and CTRC
' queries are keyed instead by user with a date range or one document's key, and the only session
' state any of them leaves is the #C490 temp table.
Partial Class SpedFiscalDALSQL

    Friend Shared Function _registroSpedC490SQL() As String
        Dim query As New Text.StringBuilder

        query.AppendLine("")
        ' The temp table is dropped first because SELECT INTO fails if #C490 already exists, which
        ' happens when the same connection runs this batch a second time.
        query.AppendLine("if object_id('tempdb..#C490') is not null drop table #C490")
        query.AppendLine("")
        query.AppendLine("SELECT")
        query.AppendLine("         ItemCupomFiscal.No_SitTributaria as NoSitTributaria,")
        query.AppendLine("         ItemCupomFiscal.Cd_CFOP as CdCFOP,")
        query.AppendLine("         Itemcupomfiscal.Tx_Icms as TxIcms,")
        ' Each item is rounded before the sum: 3 units at a net 0.333 give 0.999, stored as 1.00,
        ' so the group total is a sum of already rounded item values.
        query.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)) As VlVenda,")
        ' Only items whose No_SitTributaria is '000' or '020' add to the ICMS base; any other
        ' value adds 0, so such groups report a base and an ICMS of zero.
        query.AppendLine("         Sum(Case ItemCupomFiscal.No_SitTributaria")
        query.AppendLine("                  When '000' Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        query.AppendLine("                  When '020' Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        query.AppendLine("                  Else  0")
        query.AppendLine("             End) AS VlBaseCalculoIcms")
        query.AppendLine("INTO     #C490")
        query.AppendLine("FROM     Itemcupomfiscal")
        query.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        query.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        query.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        query.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        query.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("         LEFT JOIN  Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        ' The four parameters pin the query to one printer's coupons for one movement date and one
        ' reduction counter; _ObterValorVendaNoItemSQL and _ObterValorVendaNaReducaoZSQL use the
        ' same four names and values.
        query.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        query.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        query.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        query.AppendLine("         And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        ' Both the coupon and the item must be non-excluded, so cancelled coupons and cancelled
        ' items add nothing to any total here.
        query.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        query.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' Products with No_Tipo equal to 2 are left out, and because <> is never true against
        ' NULL, products with a NULL No_Tipo are left out as well.
        query.AppendLine("         And Produto.No_Tipo <> 2")
        query.AppendLine("GROUP BY ItemCupomFiscal.No_SitTributaria,")
        query.AppendLine("         ItemCupomFiscal.Cd_CFOP,")
        query.AppendLine("         Itemcupomfiscal.Tx_Icms")
        query.AppendLine("")
        query.AppendLine("SELECT   NoSitTributaria,")
        query.AppendLine("         CdCFOP,")
        query.AppendLine("         TxIcms,")
        query.AppendLine("         VlVenda,")
        query.AppendLine("         VlBaseCalculoIcms,")
        ' The third argument of Round set to 1 truncates rather than rounds: a base of 33.33 at 18
        ' gives 5.9994, returned as 5.99, while a base of 100.00 at 17.5 gives 17.50.
        query.AppendLine("         Round(VlBaseCalculoIcms * TxIcms / 100, 2, 1) As VlIcms")
        query.AppendLine("FROM     #C490")
        ' Rows come back in ascending order of net sale, not grouped by code.
        query.AppendLine("ORDER BY VlVenda")

        Return query.ToString

    End Function

    Friend Shared Function _ObterValorVendaNoItemSQL() As String

        Dim retorno As Decimal = 0

        Dim query As New Text.StringBuilder

        Dim dr As Data.Common.DbDataReader = Nothing

        query.AppendLine("")
        ' SUM over no matching rows yields NULL, so IsNull turns an empty selection into 0 and the
        ' caller always gets a number; the outer Round leaves an already two-place sum unchanged.
        query.AppendLine("SELECT   IsNull(Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2),0) As VlVenda")
        query.AppendLine("FROM     ItemCupomFiscal")
        query.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        query.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        query.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        query.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("            And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        query.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        query.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        query.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        query.AppendLine(" And CupomFiscal.Dt_Movimento = @DtMovimento")
        query.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        query.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        query.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        query.AppendLine("         And Produto.No_Tipo <> 2")
        ' The rate is compared for equality, so @TxIcms must carry the same value and scale stored
        ' in ItemCupomFiscal.Tx_Icms for any row to match.
        query.AppendLine("         And ItemCupomFiscal.Tx_Icms = @TxIcms")

        Return query.ToString

    End Function

    ''' <summary>
    ''' Reads the MapaResumoECF row of one reduction, keyed by the same four parameters as the C490
    ''' and per-rate queries, and exposes its twenty Tp, Vl and Al column triples numbered T01 to
    ''' T20.
    ''' </summary>
    Friend Shared Function _ObterValorVendaNaReducaoZSQL() As String

        Dim query As New Text.StringBuilder

        query.AppendLine("")
        ' Each alias is the column name with the underscore removed (Tp_T01 becomes TpT01), and
        ' callers read the values by these aliases, so renaming one breaks the reader.
        query.AppendLine("SELECT MapaResumoECF.Tp_T01 as TpT01")
        query.AppendLine("      ,MapaResumoECF.Vl_T01 as VlT01")
        query.AppendLine("      ,MapaResumoECF.Al_T01 as AlT01")
        query.AppendLine("      ,MapaResumoECF.Tp_T02 as TpT02")
        query.AppendLine("      ,MapaResumoECF.Vl_T02 as VlT02")
        query.AppendLine("      ,MapaResumoECF.Al_T02 as AlT02")
        query.AppendLine("      ,MapaResumoECF.Tp_T03 as TpT03")
        query.AppendLine("      ,MapaResumoECF.Vl_T03 as VlT03")
        query.AppendLine("      ,MapaResumoECF.Al_T03 as AlT03")
        query.AppendLine("      ,MapaResumoECF.Tp_T04 as TpT04")
        query.AppendLine("      ,MapaResumoECF.Vl_T04 as VlT04")
        query.AppendLine("      ,MapaResumoECF.Al_T04 as AlT04")
        query.AppendLine("      ,MapaResumoECF.Tp_T05 as TpT05")
        query.AppendLine("      ,MapaResumoECF.Vl_T05 as VlT05")
        query.AppendLine("      ,MapaResumoECF.Al_T05 as AlT05")
        query.AppendLine("      ,MapaResumoECF.Tp_T06 as TpT06")
        query.AppendLine("      ,MapaResumoECF.Vl_T06 as VlT06")
        query.AppendLine("      ,MapaResumoECF.Al_T06 as AlT06")
        query.AppendLine("      ,MapaResumoECF.Tp_T07 as TpT07")
        query.AppendLine("      ,MapaResumoECF.Vl_T07 as VlT07")
        query.AppendLine("      ,MapaResumoECF.Al_T07 as AlT07")
        query.AppendLine("      ,MapaResumoECF.Tp_T08 as TpT08")
        query.AppendLine("      ,MapaResumoECF.Vl_T08 as VlT08")
        query.AppendLine("      ,MapaResumoECF.Al_T08 as AlT08")
        query.AppendLine("      ,MapaResumoECF.Tp_T09 as TpT09")
        query.AppendLine("      ,MapaResumoECF.Vl_T09 as VlT09")
        query.AppendLine("      ,MapaResumoECF.Al_T09 as AlT09")
        query.AppendLine("      ,MapaResumoECF.Tp_T10 as TpT10")
        query.AppendLine("      ,MapaResumoECF.Vl_T10 as VlT10")
        query.AppendLine("      ,MapaResumoECF.Al_T10 as AlT10")
        query.AppendLine("      ,MapaResumoECF.Tp_T11 as TpT11")
        query.AppendLine("      ,MapaResumoECF.Vl_T11 as VlT11")
        query.AppendLine("      ,MapaResumoECF.Al_T11 as AlT11")
        query.AppendLine("      ,MapaResumoECF.Tp_T12 as TpT12")
        query.AppendLine("      ,MapaResumoECF.Vl_T12 as VlT12")
        query.AppendLine("      ,MapaResumoECF.Al_T12 as AlT12")
        query.AppendLine("      ,MapaResumoECF.Tp_T13 as TpT13")
        query.AppendLine("      ,MapaResumoECF.Vl_T13 as VlT13")
        query.AppendLine("      ,MapaResumoECF.Al_T13 as AlT13")
        query.AppendLine("      ,MapaResumoECF.Tp_T14 as TpT14")
        query.AppendLine("      ,MapaResumoECF.Vl_T14 as VlT14")
        query.AppendLine("      ,MapaResumoECF.Al_T14 as AlT14")
        query.AppendLine("      ,MapaResumoECF.Tp_T15 as TpT15")
        query.AppendLine("      ,MapaResumoECF.Vl_T15 as VlT15")
        query.AppendLine("      ,MapaResumoECF.Al_T15 as AlT15")
        query.AppendLine("      ,MapaResumoECF.Tp_T16 as TpT16")
        query.AppendLine("      ,MapaResumoECF.Vl_T16 as VlT16")
        query.AppendLine("      ,MapaResumoECF.Al_T16 as AlT16")
        query.AppendLine("      ,MapaResumoECF.Tp_T17 as TpT17")
        query.AppendLine("      ,MapaResumoECF.Vl_T17 as VlT17")
        query.AppendLine("      ,MapaResumoECF.Al_T17 as AlT17")
        query.AppendLine("      ,MapaResumoECF.Tp_T18 as TpT18")
        query.AppendLine("      ,MapaResumoECF.Vl_T18 as VlT18")
        query.AppendLine("      ,MapaResumoECF.Al_T18 as AlT18")
        query.AppendLine("      ,MapaResumoECF.Tp_T19 as TpT19")
        query.AppendLine("      ,MapaResumoECF.Vl_T19 as VlT19")
        query.AppendLine("      ,MapaResumoECF.Al_T19 as AlT19")
        query.AppendLine("      ,MapaResumoECF.Tp_T20 as TpT20")
        query.AppendLine("      ,MapaResumoECF.Vl_T20 as VlT20")
        query.AppendLine("      ,MapaResumoECF.Al_T20 as AlT20")
        query.AppendLine("FROM   MapaResumoECF")
        ' If no row matches the four keys the reader returns no rows rather than a row of zeros,
        ' and the caller has to handle that case.
        query.AppendLine("WHERE    MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        query.AppendLine("         And MapaResumoECF.No_Impressora = @NoImpressora")
        query.AppendLine(" And MapaResumoECF.Dt_Movimento = @DtMovimento")
        query.AppendLine(" And MapaResumoECF.Qt_ContReducoes = @QtContReducoes")

        Return query.ToString

    End Function

    Friend Shared Function _registroSpedC495SQL() As String
        Dim query As New Text.StringBuilder

        query.AppendLine("")
        query.AppendLine("SELECT   Itemcupomfiscal.Tx_Icms as TxIcms,")
        query.AppendLine("         ItemCupomFiscal.Cd_Produto as CdProduto,")
        ' Because excluded items are not filtered out in WHERE, each CASE on Ic_Excluido decides
        ' which half of the split an item goes to: non-excluded quantity goes here, excluded
        ' quantity goes to QtUnidadeCancelada.
        query.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        query.AppendLine("          When 0 Then Round(ItemCupomFiscal.Qt_Unidade ,2)")
        query.AppendLine("          Else 0")
        query.AppendLine("             End) As QtUnidade,")
        query.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        query.AppendLine("          When 0 Then 0")
        query.AppendLine("          Else Round(ItemCupomFiscal.Qt_Unidade ,2)")
        query.AppendLine("             End) As QtUnidadeCancelada,")
        query.AppendLine("         Produto.Cd_Unidade as CdUnidade,")
        ' This CASE has no Else, so excluded items give NULL, which SUM skips; a group made only
        ' of excluded items returns NULL here instead of 0, and the same holds for
        ' VlVendaLiquidaItem.
        query.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        query.AppendLine("          When 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitTabela ,2)")
        query.AppendLine("             End) As Vl_VendaBrutaItem,")
        query.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        query.AppendLine("          When 0 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        query.AppendLine("             End) As VlVendaLiquidaItem,")
        ' A discount is counted only when the table price exceeds the net price: 2 units at table
        ' 10.00, sale 9.50 and Vl_AltFinalCupom 0.00 give 2 × 0.50 = 1.00; a net price equal to or
        ' above the table price adds 0.
        query.AppendLine("         Sum(Case When ItemCupomFiscal.Ic_Excluido = 0 Then")
        query.AppendLine("          Case When ItemCupomFiscal.Vl_UnitTabela > (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) Then")
        query.AppendLine("               Round(ItemCupomFiscal.Qt_Unidade  * (ItemCupomFiscal.Vl_UnitTabela - ItemCupomFiscal.Vl_UnitVenda + ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        query.AppendLine("          Else 0")
        query.AppendLine("          End")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlDesconto,")
        ' Sums only over excluded items, the opposite filter of the other value columns, so
        ' cancelled items never add to sales, discount, increase or tax columns.
        query.AppendLine("         Sum(Case When ItemCupomFiscal.Ic_Excluido <> 0 Then")
        query.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade  * (ItemCupomFiscal.Vl_UnitTabela - ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlCancelamentoItem,")
        ' Mirror of the discount case: when the net price is above the table price, the difference
        ' times quantity is counted as an increase, so one item adds to either VlDesconto or
        ' VlAcrescimo but never both.
        query.AppendLine("         Sum(Case When ItemCupomFiscal.Ic_Excluido = 0 Then")
        query.AppendLine("          Case When ItemCupomFiscal.Vl_UnitTabela < (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) Then")
        query.AppendLine("               Round(ItemCupomFiscal.Qt_Unidade  * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom - ItemCupomFiscal.Vl_UnitTabela ) ,2)")
        query.AppendLine("          Else 0")
        query.AppendLine("          End")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlAcrescimo,")
        query.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '000' Then")
        query.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlBaseCalculoIcms,")
        ' ICMS here is rounded per item, computed from each item's unrounded net value times the
        ' rate, and only for No_SitTributaria '000'. By contrast, C490 truncates once on the
        ' aggregated base and also includes '020', so the two totals may differ by cents.
        query.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '000' Then")
        query.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) * ItemCupomFiscal.Tx_Icms / 100,2)")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlIcms,")
        ' The last three sums split the remaining non-excluded net sales by the No_SitTributaria
        ' values '040', '041' and '060'; items with any other value fall into none of these
        ' columns.
        query.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '040' Then")
        query.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlIsentas,")
        query.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '041' Then")
        query.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlNaoTributado,")
        query.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '060' Then")
        query.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        query.AppendLine("             Else 0")
        query.AppendLine("             End) As VlIcmsST")
        query.AppendLine("FROM     ItemCupomFiscal")
        query.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        query.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        query.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        query.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("            And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        query.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        query.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        query.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Between includes both ends, so coupons dated on @DtInicio and on @DtFinal are both
        ' counted.
        query.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
        query.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        query.AppendLine("GROUP BY Itemcupomfiscal.Tx_Icms,")
        query.AppendLine("         ItemCupomFiscal.Cd_Produto,")
        query.AppendLine("         Produto.Cd_Unidade")

        Return query.ToString
    End Function

    ''' <summary>
    ''' Returns the header data of entry notes whose Cd_TipoNF is 6, 28 or 29 and whose Dt_Entrega
    ''' falls in the range. Every row also carries the total count of such notes in the first
    ''' column, so the caller can learn the record count from any row before reading on. Several
    ''' columns are the literal 0 so the result always has the same column layout.
    ''' </summary>
    Friend Shared Function _registroSpedC500SQL() As String
        Dim query As New Text.StringBuilder

        query.AppendLine("SELECT")
        ' The scalar subquery repeats the outer WHERE on NotaEntrada alone and returns the same
        ' count on every row; it ignores the inner joins, so a note without a matching TipoNF or
        ' Fornecedor row is counted but not returned. The two type lists must be changed together.
        query.AppendLine("      (Select  Count(*) As QtRegistroRetornado")
        query.AppendLine("       From    NotaEntrada As QtRegistroRetornado")
        query.AppendLine("               WHERE    QtRegistroRetornado.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        query.AppendLine("                        And QtRegistroRetornado.Dt_Entrega Between  @DtInicio And @DtFinal")
        query.AppendLine("                        And QtRegistroRetornado.Cd_TipoNF In (6,28,29)) As QtRegistroRetornado,")
        query.AppendLine("         NotaEntrada.Cd_Fornecedor as CdFornecedor,")
        query.AppendLine("         NotaEntrada.No_Entrada as NoEntrada,")
        query.AppendLine("         TipoNF.Ds_ModeloNF as DsModeloNF,")
        query.AppendLine("         NotaEntrada.Ds_Serie as DsSerie,")
        query.AppendLine("         TipoNF.Cd_SubSerie as CdSubSerie,")
        query.AppendLine("         NotaEntrada.No_Nota as NoNota,")
        query.AppendLine("         NotaEntrada.Dt_Emissao as DtEmissao,")
        query.AppendLine("         NotaEntrada.Dt_Saida as DtSaida,")
        query.AppendLine("         NotaEntrada.Vl_Total as VlTotal,")
        query.AppendLine("         0 As VlDesconto,")
        ' The consumed total is the note's product total minus its general discount, for example
        ' 500.00 − 20.00 = 480.00.
        query.AppendLine("         NotaEntrada.Vl_TotProd - Vl_DescontoGeral As VlTotalConsumido,")
        query.AppendLine("         0 As VlNaoTributado,")
        query.AppendLine("         0 As VlCobradoNomeTerceiros,")
        query.AppendLine("         NotaEntrada.Vl_OutrasDespesas as VlOutrasDespesas,")
        query.AppendLine("         0 As VlBasCalIcms,")
        query.AppendLine("         0 As VlIcms,")
        query.AppendLine("         NotaEntrada.Vl_BasCalIcmsST as VlBasCalIcmsST,")
        query.AppendLine("         NotaEntrada.Vl_IcmsST as VlIcmsST,")
        ' PIS and COFINS are derived from the note's own bases and the user company's rates,
        ' rounded to two places: a base of 1000.00 at 1.65 gives 16.50.
        query.AppendLine("         Round(NotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2) As VlPis,")
        query.AppendLine("         Round(NotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2)  As VlCofins")
        query.AppendLine("FROM     NotaEntrada")
        query.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        query.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        query.AppendLine("            And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        query.AppendLine("         INNER JOIN Fornecedor On Fornecedor.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        query.AppendLine("            And Fornecedor.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
        query.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The date filter uses the delivery date, while the ordering below uses the emission date
        ' then the note number.
        query.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        query.AppendLine("         And NotaEntrada.Cd_TipoNF In (6,28,29)")
        query.AppendLine("ORDER BY NotaEntrada.Dt_Emissao,")
        query.AppendLine("         NotaEntrada.No_Nota")

        Return query.ToString
    End Function

    Friend Shared Function _registroSpedC590SQL() As String
        Dim query As New Text.StringBuilder

        query.AppendLine("")
        query.AppendLine("SELECT   ItemNotaEntrada.No_SitTributaria as NoSitTributaria,")
        query.AppendLine("         ItemNotaEntrada.Cd_CfopItem as CdCfopItem,")
        ' TxIcms is always reported as 0 even though Tx_Icms is a grouping column below.
        query.AppendLine("         0 As TxIcms,")
        query.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem) As VlSomaDeTotalItem,")
        query.AppendLine("         0 As VlBaseCalculo,")
        query.AppendLine("         0 As VlIcms,")
        query.AppendLine("         0 As VlBaseCalculoImcsSt,")
        query.AppendLine("         0 As VlIcmsSt,")
        query.AppendLine("         0 As VlReducaoBaseCalculo")
        query.AppendLine("FROM     NotaEntrada")
        query.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        query.AppendLine("            And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        query.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        query.AppendLine("            And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        query.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        query.AppendLine("         And NotaEntrada.No_Entrada = @NoEntrada")
        ' Grouping also by Tx_Icms means items with the same situation and CFOP but different
        ' rates come back as separate rows, each still showing TxIcms 0.
        query.AppendLine("GROUP BY ItemNotaEntrada.No_SitTributaria, ")
        query.AppendLine("         ItemNotaEntrada.Cd_CfopItem, ")
        query.AppendLine("         ItemNotaEntrada.Tx_Icms")

        Return query.ToString
    End Function

    Friend Shared Function _registroSpedD100SQL() As String

        Dim query As New Text.StringBuilder

        query.AppendLine("")
        query.AppendLine("SELECT CTRC.Cd_Fornecedor as CdFornecedor, ")
        query.AppendLine("       TipoCtrc.Cd_Modelo as CdModelo,")
        query.AppendLine("       CTRC.Cd_TipoCtrc as CdTipoCtrc,")
        query.AppendLine("       TipoCtrc.Ds_Serie as DsSerie,")
        query.AppendLine("       TipoCtrc.Cd_SubSerie as CdSubSerie,")
        query.AppendLine("       CTRC.No_Ctrc as NoCtrc,")
        query.AppendLine("       CTRC.Ds_ChaveCte as DsChaveCte,")
        query.AppendLine("       CTRC.Dt_EmissaoCtrc as DtEmissaoCtrc,")
        query.AppendLine("       CTRC.Vl_Frete as VlFrete,")
        query.AppendLine("       CTRC.Vl_BaseCalculoIcms as VlBaseCalculoIcms,")
        query.AppendLine("       CTRC.Vl_Icms as VlIcms,")
        query.AppendLine("       CTRC.Vl_Isenta as VlIsenta,")
        query.AppendLine("       CTRC.Vl_Outras as VlOutras,")
        ' Modality 1 maps to 0 and 2 maps to 1; there is no Else, so any other modality, including
        ' NULL, yields NULL.
        query.AppendLine("       Case CTRC.No_ModalidadeFrete When 1 Then 0")
        query.AppendLine("                                    When 2 Then 1")
        query.AppendLine("       End As NoPagadorFrete,")
        ' The origin city comes from the person in Cd_FornecedorNF when that person and its city
        ' exist through the left joins; otherwise it falls back to the city of the CTRC supplier.
        query.AppendLine("       IsNull(CidadeFornecedorNF.Cd_CidadeIBGE,CidadeRemetente.Cd_CidadeIBGE) As CdCidadeRemetente,")
        query.AppendLine("       CidadeDestinatario.Cd_CidadeIBGE As CdCidadeDestinatario")
        query.AppendLine("FROM   CTRC")
        query.AppendLine("       INNER JOIN TipoCtrc ON TipoCtrc.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        query.AppendLine("                  And TipoCtrc.Cd_TipoCtrc = CTRC.Cd_TipoCtrc")
        query.AppendLine("       INNER JOIN Pessoa As Remetente ON Remetente.Cd_Pessoa = CTRC.Cd_Fornecedor")
        query.AppendLine("       INNER JOIN Cidade As CidadeRemetente ON CidadeRemetente.Cd_Cidade = Remetente.Cd_Cidade")
        ' The destination is the user company's own person record, looked up by Cd_PessoaUsuaria,
        ' not a party named on the CTRC.
        query.AppendLine("       INNER JOIN Pessoa As Destinatario ON Destinatario.Cd_Pessoa = CTRC.Cd_PessoaUsuaria")
        query.AppendLine("       INNER JOIN Cidade As CidadeDestinatario ON CidadeDestinatario.Cd_Cidade = Destinatario.Cd_Cidade")
        query.AppendLine("       LEFT JOIN Pessoa As FornecedorNF ON FornecedorNF.Cd_Pessoa = CTRC.Cd_FornecedorNF")
        query.AppendLine("       LEFT JOIN Cidade As CidadeFornecedorNF ON CidadeFornecedorNF.Cd_Cidade = FornecedorNF.Cd_Cidade")
        query.AppendLine("WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        query.AppendLine("       And CTRC.Dt_EmissaoCtrc Between  @DtInicio And @DtFinal")

        Return query.ToString

    End Function

    ''' <summary>
    ''' Returns the CFOP, values and an effective ICMS rate for a single CTRC, identified by user,
    ''' CTRC type, supplier and number, so the caller binds all four parameters of the document it
    ''' is processing.
    ''' </summary>
    Friend Shared Function _registroSpedD190SQL() As String

        Dim query As New Text.StringBuilder

        query.AppendLine("")
        query.AppendLine("SELECT CTRC.Cd_Cfop as CdCfop,")
        ' The rate is derived as ICMS over base times 100 and is not rounded: 12.00 over 100.00
        ' gives 12. A NULL or zero base yields 0 instead of a division by zero.
        query.AppendLine("       Case When ISNULL(CTRC.Vl_BaseCalculoIcms,0) > 0 THEN CTRC.Vl_Icms / CTRC.Vl_BaseCalculoIcms * 100")
        query.AppendLine("            Else 0")
        query.AppendLine("       End As TxIcms,")
        query.AppendLine("       CTRC.Vl_Frete as VlFrete,")
        query.AppendLine("       CTRC.Vl_BaseCalculoIcms as VlBaseCalculoIcms,")
        query.AppendLine("       CTRC.Vl_Icms as VlIcms ")
        query.AppendLine("FROM   CTRC")
        ' TipoCtrc adds no columns; the inner join only keeps the row when a matching CTRC type
        ' exists for the user.
        query.AppendLine("       INNER JOIN TipoCtrc ON TipoCtrc.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        query.AppendLine("                  And TipoCtrc.Cd_TipoCtrc = CTRC.Cd_TipoCtrc")
        query.AppendLine("WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        query.AppendLine("       And CTRC.Cd_TipoCtrc = @CdTipoCtrc")
        query.AppendLine(" And CTRC.Cd_Fornecedor = @CdFornecedor")
        query.AppendLine("       And CTRC.No_Ctrc = @NoCtrc")

        Return query.ToString

    End Function
End Class
