' Builds the SQL text for the SPED PIS/COFINS registers read from fiscal-printer coupons (C460 to
' C495), plus two helper totals; every function only assembles and returns a parameterised query
' string and runs nothing itself. The caller binds the named parameters, and most queries are
' scoped to one company, printer, movement date and reduction counter (@CdPessoaUsuaria,
' @NoImpressora, @DtMovimento, @QtContReducoes). The C470 query takes @NoCupomFiscal and
' @DtEmissao, which the C460 query returns as NoCupomFiscal and DtEmissao. One line value is used
' throughout: Round(Qt_Unidade * (Vl_UnitVenda - Vl_AltFinalCupom), 2), rounded per item before
' any sum. Deleted rows are excluded through Ic_Excluido = 0.
Imports System.Text

Partial Friend Class SpedCofinsDALSQL

    ''' <summary>
    ''' Returns one row per coupon in the reduction, with its issue date, its deletion flag and the
    ''' customer document and name, plus three money totals summed over the coupon's non-deleted
    ''' items.
    ''' </summary>
    Friend Shared Function _registroSpedC460SQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemCupomFiscal.No_CupomFiscal as NoCupomFiscal,")
        sql.AppendLine("         CupomFiscal.Dt_Emissao as DtEmissao,")
        sql.AppendLine("         CupomFiscal.Ic_Excluido as IcExcluido,")
        sql.AppendLine("         IsNull(Pessoa.Cd_CgcCpf,'') As CdCgcCpf,")
        sql.AppendLine("         IsNull(Pessoa.Nm_Pessoa,'') As NmPessoa,")
        ' Rounding each item before summing keeps the total equal to the sum of the printed item
        ' values. For example, Qt 3 at 2.499 with no final adjustment gives 7.497, which rounds to
        ' 7.50 before it is added.
        sql.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)) As VlVenda,")
        ' Items with CST 1 add their item value, and CST 4 to 9 add 0. Any other CST yields NULL,
        ' which SUM skips; a coupon whose items all fall outside those codes gets NULL rather than
        ' 0.
        sql.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        sql.AppendLine("                  When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("             End) AS VlVendaTributadaPorPis,")
        ' This expression is identical to the PIS one above, so both taxed totals in this query
        ' always come out equal.
        sql.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        sql.AppendLine("                  When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("             End) AS VlVendaTributadaPorCofins")
        sql.AppendLine("FROM     ItemCupomFiscal")
        ' Items are paired with their coupon on the four-part key of company, printer, issue date
        ' and coupon number. All four must match, or items from another printer or day would be
        ' summed into the coupon.
        sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' No column is read from GrupoTributacaoPIS or EmpresaUsuaria here, but as inner joins
        ' they drop items whose product has no matching tax group or whose company has no
        ' EmpresaUsuaria row.
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        ' The left join keeps coupons with no customer, and the IsNull calls above turn the
        ' missing document and name into empty strings.
        sql.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        ' The coupon's movement date and reduction counter pick the set of coupons, not the item's
        ' own dates.
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine(" And CupomFiscal.Dt_Movimento = @DtMovimento")
        sql.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        ' Only item deletion is filtered here. The coupon's own Ic_Excluido is returned and
        ' grouped on instead, so deleted coupons still produce rows carrying the flag.
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' The grouping uses the raw Pessoa columns, so coupons without a customer group under NULL
        ' while the select shows them as empty strings.
        sql.AppendLine("GROUP BY ItemCupomFiscal.No_CupomFiscal,")
        sql.AppendLine("         CupomFiscal.Dt_Emissao,")
        sql.AppendLine("         CupomFiscal.Ic_Excluido,")
        sql.AppendLine("         Pessoa.Cd_CgcCpf,")
        sql.AppendLine("         Pessoa.Nm_Pessoa")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns every non-deleted item of one coupon as its own row, with no grouping: product, ECF
    ''' quantity, unit, line total, ICMS situation, CFOP, ICMS rate, and PIS and COFINS amounts.
    ''' </summary>
    Friend Shared Function _registroSpedC470SQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemCupomFiscal.Cd_Produto as CdProduto,")
        sql.AppendLine("         ItemCupomFiscal.Qt_UnidadeECF as QtUnidadeECF,")
        sql.AppendLine("         Produto.Cd_Unidade as CdUnidade,")
        ' This is the same per-item value that the C460 query sums, so the VlTotal rows of one
        ' coupon add up to that coupon's VlVenda.
        sql.AppendLine("         Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) As VlTotal,")
        sql.AppendLine("         ItemCupomFiscal.No_SitTributaria as NoSitTributaria,")
        sql.AppendLine("         ItemCupomFiscal.Cd_CFOP as CdCfop,")
        sql.AppendLine("         ItemCupomFiscal.Tx_Icms as TxIcms,")
        ' PIS is taken from the item total (VlTotal) at the company rate. Qt 2 at 10.00 with
        ' Tx_PIS 1.65 gives 0.33. CSTs outside 1 and 4 to 9 return NULL.
        sql.AppendLine("         Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) * EmpresaUsuaria.Tx_PIS / 100,2)")
        sql.AppendLine("              When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("         End As VlPis,")
        ' COFINS follows the PIS pattern with Tx_Cofins. For example, a VlTotal of 20.00 at a rate
        ' of 7.6 gives 1.52, rounded to two places after the inner two-place rounding of the line
        ' value.
        sql.AppendLine("         Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) * EmpresaUsuaria.Tx_Cofins / 100,2)")
        sql.AppendLine("              When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("         End As VlCofins")
        sql.AppendLine("FROM     ItemCupomFiscal")
        ' EmpresaUsuaria supplies the Tx_PIS and Tx_Cofins rates used above, one rate per company
        ' and not per product.
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' The filter works on ItemCupomFiscal columns alone, with no join to CupomFiscal, so the
        ' coupon is identified only by these four parameters.
        sql.AppendLine("WHERE    ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And ItemCupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine(" And ItemCupomFiscal.No_CupomFiscal = @NoCupomFiscal")
        sql.AppendLine("         And ItemCupomFiscal.Dt_Emissao = @DtEmissao")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns one row per PIS/COFINS CST and product for the reduction, with the summed line value
    ''' and the summed stored PIS base. Coupons and items that are marked deleted are both excluded.
    ''' </summary>
    Friend Shared Function _registroSpedC481SQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemCupomFiscal.No_CstPisCofins As NoCstSaida,")
        sql.AppendLine("         ItemCupomFiscal.Cd_Produto as CdProduto,")
        ' Summing values that are already rounded can differ from rounding the raw sum. For
        ' example, two items of 1.234 each give 1.23 + 1.23 = 2.46, while rounding 2.468 would
        ' give 2.47. The outer Round leaves a sum of two-place values unchanged.
        sql.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As VlTotal,")
        ' IsNull inside the sum counts items with no stored PIS base as 0. A CST and product pair
        ' with no items produces no row at all.
        sql.AppendLine("         Round(Sum(IsNull(ItemCupomFiscal.Vl_BCPis, 0)),2) As VlBaseCalculo")
        sql.AppendLine("FROM     ItemCupomFiscal")
        sql.AppendLine("         INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sql.AppendLine("                    And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                    And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' The filters on the coupon mirror C460, so these rows cover the same coupons as C460,
        ' except for coupons marked deleted.
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        sql.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
        sql.AppendLine("         ItemCupomFiscal.Cd_Produto")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Same grouping and filters as the C481 query, but the base is summed from Vl_BCCofins. As a
    ''' result, the C481 and C485 rows for one reduction line up by CST and product.
    ''' </summary>
    Friend Shared Function _registroSpedC485SQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemCupomFiscal.No_CstPisCofins As NoCstSaida,")
        sql.AppendLine("         ItemCupomFiscal.Cd_Produto as CdProduto,")
        sql.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As VlTotal,")
        ' A NULL COFINS base on an item counts as 0 in the sum.
        sql.AppendLine("         Round(Sum(IsNull(ItemCupomFiscal.Vl_BCCofins, 0)),2) As VlBaseCalculo")
        sql.AppendLine("FROM     ItemCupomFiscal")
        sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' EmpresaUsuaria adds no column here; as an inner join it only requires the company to
        ' have a row.
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine(" And CupomFiscal.Dt_Movimento = @DtMovimento")
        sql.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
        sql.AppendLine("         ItemCupomFiscal.Cd_Produto")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Sends a batch of two statements. The first aggregates the reduction's items into the temp
    ''' table #C490 by ICMS situation, CFOP and rate. The second reads those totals back and derives
    ''' the ICMS amount, so the caller receives the result of the final SELECT.
    ''' </summary>
    Friend Shared Function _registroSpedC490SQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("")
        'Drop table para garantir que não será utilizado uma tabela gerada pelas 
        'análises de aliquotas diferentes que podem ser iguais para alguns totalizdores
        sql.AppendLine("if object_id('tempdb..#C490') is not null drop table #C490")
        sql.AppendLine("")

        sql.AppendLine("SELECT")
        ' The grouping keys are returned as they are stored, so each distinct situation, CFOP and
        ' rate triple becomes one output row.
        sql.AppendLine("         ItemCupomFiscal.No_SitTributaria as NoSitTributaria,")
        sql.AppendLine("         ItemCupomFiscal.Cd_CFOP as CdCFOP,")
        sql.AppendLine("         Itemcupomfiscal.Tx_Icms as TxIcms,")
        sql.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)) As VlVenda,")
        ' Only situations '000' and '020' put their line value into the ICMS base; every other
        ' situation adds 0, so the base here is never NULL. For example, a '040' item of 50.00
        ' raises VlVenda by 50.00 and leaves the base unchanged.
        sql.AppendLine("         Sum(Case ItemCupomFiscal.No_SitTributaria")
        sql.AppendLine("                  When '000' Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        sql.AppendLine("                  When '020' Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        sql.AppendLine("                  Else  0")
        sql.AppendLine("             End) AS VlBaseCalculoIcms")
        ' SELECT INTO creates the temp table and fails if it already exists, which is why the
        ' conditional drop runs first in the same batch.
        sql.AppendLine("INTO     #C490")
        sql.AppendLine("FROM     Itemcupomfiscal")
        sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("         LEFT JOIN  Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        sql.AppendLine("         And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' Products with No_Tipo 2 are left out of both the sales and the base totals. The same
        ' rule is applied in _ObterValorVendaNoItemSQL.
        sql.AppendLine("         And Produto.No_Tipo <> 2")
        sql.AppendLine("GROUP BY ItemCupomFiscal.No_SitTributaria,")
        sql.AppendLine("         ItemCupomFiscal.Cd_CFOP,")
        sql.AppendLine("         Itemcupomfiscal.Tx_Icms")

        sql.AppendLine("")
        ' The second statement reads only from #C490, so its rows are exactly the groups built
        ' above.
        sql.AppendLine("SELECT   NoSitTributaria,")
        sql.AppendLine("         CdCFOP,")
        sql.AppendLine("         TxIcms,")
        sql.AppendLine("         VlVenda,")
        sql.AppendLine("         VlBaseCalculoIcms,")
        ' A third argument of 1 makes SQL Server's ROUND truncate instead of round. For example, a
        ' base of 10.05 at rate 18 gives 1.809, which is returned as 1.80, not 1.81.
        sql.AppendLine("         Round(VlBaseCalculoIcms * TxIcms / 100, 2, 1) As VlIcms")
        sql.AppendLine("FROM     #C490")
        ' Rows come back in ascending order of sales value.
        sql.AppendLine("ORDER BY VlVenda")

        Return sql.ToString

    End Function

    Friend Shared Function _ObterValorVendaNoItemSQL() As String
        Dim VlVenda As Decimal = 0


        Dim sql As New StringBuilder()
        Dim dr As Common.DbDataReader = Nothing

        sql.AppendLine("")
        ' The outer IsNull turns "no matching items" into 0, so the query always yields one row
        ' holding a number.
        sql.AppendLine("SELECT   IsNull(Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2),0) As VlVenda")
        sql.AppendLine("FROM     ItemCupomFiscal")
        sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("            And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine(" And CupomFiscal.Dt_Movimento = @DtMovimento")
        sql.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And Produto.No_Tipo <> 2")
        ' Matching on the rate with equality means a NULL Tx_Icms on an item never matches any
        ' parameter value.
        sql.AppendLine("         And ItemCupomFiscal.Tx_Icms = @TxIcms")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns the MapaResumoECF columns for one reduction: twenty slots T01 to T20, each read as a
    ''' type, a value and a rate, and keyed by the same four parameters as the coupon queries.
    ''' </summary>
    Friend Shared Function _ObterValorVendaNaReducaoZSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("")
        ' Each alias drops the underscores from the column name, such as Tp_T01 becoming TpT01,
        ' following the same rule for all sixty columns.
        sql.AppendLine("SELECT MapaResumoECF.Tp_T01 as TpT01")
        sql.AppendLine("      ,MapaResumoECF.Vl_T01 as VlT01")
        sql.AppendLine("      ,MapaResumoECF.Al_T01 as AlT01")
        sql.AppendLine("      ,MapaResumoECF.Tp_T02 as TpT02")
        sql.AppendLine("      ,MapaResumoECF.Vl_T02 as VlT02")
        sql.AppendLine("      ,MapaResumoECF.Al_T02 as AlT02")
        sql.AppendLine("      ,MapaResumoECF.Tp_T03 as TpT03")
        sql.AppendLine("      ,MapaResumoECF.Vl_T03 as VlT03")
        sql.AppendLine("      ,MapaResumoECF.Al_T03 as AlT03")
        sql.AppendLine("      ,MapaResumoECF.Tp_T04 as TpT04")
        sql.AppendLine("      ,MapaResumoECF.Vl_T04 as VlT04")
        sql.AppendLine("      ,MapaResumoECF.Al_T04 as AlT04")
        sql.AppendLine("      ,MapaResumoECF.Tp_T05 as TpT05")
        sql.AppendLine("      ,MapaResumoECF.Vl_T05 as VlT05")
        sql.AppendLine("      ,MapaResumoECF.Al_T05 as AlT05")
        sql.AppendLine("      ,MapaResumoECF.Tp_T06 as TpT06")
        sql.AppendLine("      ,MapaResumoECF.Vl_T06 as VlT06")
        sql.AppendLine("      ,MapaResumoECF.Al_T06 as AlT06")
        sql.AppendLine("      ,MapaResumoECF.Tp_T07 as TpT07")
        sql.AppendLine("      ,MapaResumoECF.Vl_T07 as VlT07")
        sql.AppendLine("      ,MapaResumoECF.Al_T07 as AlT07")
        sql.AppendLine("      ,MapaResumoECF.Tp_T08 as TpT08")
        sql.AppendLine("      ,MapaResumoECF.Vl_T08 as VlT08")
        sql.AppendLine("      ,MapaResumoECF.Al_T08 as AlT08")
        sql.AppendLine("      ,MapaResumoECF.Tp_T09 as TpT09")
        sql.AppendLine("      ,MapaResumoECF.Vl_T09 as VlT09")
        sql.AppendLine("      ,MapaResumoECF.Al_T09 as AlT09")
        sql.AppendLine("      ,MapaResumoECF.Tp_T10 as TpT10")
        sql.AppendLine("      ,MapaResumoECF.Vl_T10 as VlT10")
        sql.AppendLine("      ,MapaResumoECF.Al_T10 as AlT10")
        sql.AppendLine("      ,MapaResumoECF.Tp_T11 as TpT11")
        sql.AppendLine("      ,MapaResumoECF.Vl_T11 as VlT11")
        sql.AppendLine("      ,MapaResumoECF.Al_T11 as AlT11")
        sql.AppendLine("      ,MapaResumoECF.Tp_T12 as TpT12")
        sql.AppendLine("      ,MapaResumoECF.Vl_T12 as VlT12")
        sql.AppendLine("      ,MapaResumoECF.Al_T12 as AlT12")
        sql.AppendLine("      ,MapaResumoECF.Tp_T13 as TpT13")
        sql.AppendLine("      ,MapaResumoECF.Vl_T13 as VlT13")
        sql.AppendLine("      ,MapaResumoECF.Al_T13 as AlT13")
        sql.AppendLine("      ,MapaResumoECF.Tp_T14 as TpT14")
        sql.AppendLine("      ,MapaResumoECF.Vl_T14 as VlT14")
        sql.AppendLine("      ,MapaResumoECF.Al_T14 as AlT14")
        sql.AppendLine("      ,MapaResumoECF.Tp_T15 as TpT15")
        sql.AppendLine("      ,MapaResumoECF.Vl_T15 as VlT15")
        sql.AppendLine("      ,MapaResumoECF.Al_T15 as AlT15")
        sql.AppendLine("      ,MapaResumoECF.Tp_T16 as TpT16")
        sql.AppendLine("      ,MapaResumoECF.Vl_T16 as VlT16")
        sql.AppendLine("      ,MapaResumoECF.Al_T16 as AlT16")
        sql.AppendLine("      ,MapaResumoECF.Tp_T17 as TpT17")
        sql.AppendLine("      ,MapaResumoECF.Vl_T17 as VlT17")
        sql.AppendLine("      ,MapaResumoECF.Al_T17 as AlT17")
        sql.AppendLine("      ,MapaResumoECF.Tp_T18 as TpT18")
        sql.AppendLine("      ,MapaResumoECF.Vl_T18 as VlT18")
        sql.AppendLine("      ,MapaResumoECF.Al_T18 as AlT18")
        sql.AppendLine("      ,MapaResumoECF.Tp_T19 as TpT19")
        sql.AppendLine("      ,MapaResumoECF.Vl_T19 as VlT19")
        sql.AppendLine("      ,MapaResumoECF.Al_T19 as AlT19")
        sql.AppendLine("      ,MapaResumoECF.Tp_T20 as TpT20")
        sql.AppendLine("      ,MapaResumoECF.Vl_T20 as VlT20")
        sql.AppendLine("      ,MapaResumoECF.Al_T20 as AlT20")
        sql.AppendLine("FROM   MapaResumoECF")
        ' No grouping or aggregation is done, so every MapaResumoECF row matching the four keys is
        ' returned as it is stored.
        sql.AppendLine("WHERE    MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And MapaResumoECF.No_Impressora = @NoImpressora")
        sql.AppendLine(" And MapaResumoECF.Dt_Movimento = @DtMovimento")
        sql.AppendLine(" And MapaResumoECF.Qt_ContReducoes = @QtContReducoes")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Aggregates a whole period rather than one reduction. It returns one row per product, CFOP
    ''' and CST with quantity, line total, taxable base, PIS and COFINS amounts at the company
    ''' rates, and the account identifier configured for the CFOP.
    ''' </summary>
    Friend Shared Function _registroSpedC491e495SpedPisCofinsSQL() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("")
        sql.AppendLine("SELECT   Produto.Cd_Produto,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
        sql.AppendLine("         ItemcupomFiscal.Cd_CFOP,")
        sql.AppendLine("         ItemCupomFiscal.No_CstPisCofins As No_CstSaida,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        ' This sums the raw Qt_Unidade, not Qt_UnidadeECF, which is the column the C470 query
        ' returns.
        sql.AppendLine("         Sum(ItemCupomFiscal.Qt_Unidade) As Qt_Unidade,")
        sql.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As Vl_Total,")
        sql.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        ' Here CST 49 also maps to 0, while in the C460 and C470 queries CST 49 falls through to
        ' NULL.
        sql.AppendLine("                  When ItemCupomFiscal.No_CstPisCofins IN(4,5,6,7,8,9,49) then 0")
        sql.AppendLine("             End) As Vl_BaseCalculo,")
        ' Each item's tax is rounded before summing. For example, two items of 10.00 at a PIS rate
        ' of 1.65 give 0.17 each, so the row shows 0.34, where taxing the 20.00 total would give
        ' 0.33.
        sql.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 then Round(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) * EmpresaUsuaria.Tx_Pis / 100,2)")
        sql.AppendLine("                  When ItemCupomFiscal.No_CstPisCofins IN(4,5,6,7,8,9,49) then 0")
        sql.AppendLine("             End) As Vl_Pis,")
        sql.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 then Round(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) * EmpresaUsuaria.Tx_Cofins / 100,2)")
        sql.AppendLine("                  When ItemCupomFiscal.No_CstPisCofins IN(4,5,6,7,8,9,49) then 0")
        sql.AppendLine("             End) As Vl_Cofins,")
        ' When no parameter row exists for the company and CFOP, the identifier comes back as an
        ' empty string and not NULL.
        sql.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        sql.AppendLine("FROM     EmpresaUsuaria")
        sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria= ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' The left join keeps items whose CFOP has no ParametroSpedPisCofinsCfop entry for the
        ' company.
        sql.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemcupomFiscal.Cd_CFOP")
        sql.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' BETWEEN includes both ends, so coupons on @DtInicio and on @DtFinal are both counted.
        sql.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' The grouping also includes the tax group name, which is not selected. The rates are
        ' grouped as well, so a company rate appears once per row.
        sql.AppendLine("GROUP BY GrupoTributacaoPIS.Nm_GrupoTributacaoPIS,")
        sql.AppendLine("         Produto.Cd_Produto,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
        sql.AppendLine("         ItemcupomFiscal.Cd_CFOP,")
        sql.AppendLine("         ItemCupomFiscal.No_CstPisCofins,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Cofins")

        Return sql.ToString

    End Function

End Class
