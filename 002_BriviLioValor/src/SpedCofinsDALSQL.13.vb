' Builds the T-SQL text for a set of tax-report queries and returns it as strings; nothing here
' opens a connection or runs a query. Callers must bind the named parameters each query uses:
' @CdPessoaUsuaria in all of them, plus @DtInicio/@DtFinal, @NoEntrada, @NoAno/@NoMes or
' @DtReferencia. The D500 header query returns NoEntrada for each entry note, and that value is
' the key the item-level D501, D505 and D590 queries expect as @NoEntrada. F550 and H005 are
' multi-statement batches built around temporary tables, so each must run as one batch on one
' connection, and the caller reads the last result set.
Imports System.Text

Partial Friend Class SpedCofinsDALSQL

#Region "D500"
  ''' <summary>
  ''' Returns one header row per entry note of type 21 or 22 whose delivery date falls in the
  ''' period, ordered by emission date and then note number. Discount, non-taxed, third-party and
  ''' ICMS columns are literal zeros, and VlTotalConsumido repeats Vl_Total. The shape of the
  ''' PIS/COFINS columns depends on the company setting read while the string is built, so the text
  ''' reflects the context at the time of the call.
  ''' </summary>
  Friend Shared Function _registroSpedD500SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("")
    sql.AppendLine("Select   NotaEntrada.Cd_Fornecedor As CdFornecedor,")
    sql.AppendLine("         NotaEntrada.No_Entrada As NoEntrada,")
    sql.AppendLine("         TipoNF.Ds_ModeloNF As DsModeloNF,")
    sql.AppendLine("         NotaEntrada.Ds_Serie As DsSerie,")
    sql.AppendLine("         TipoNF.Cd_SubSerie As CdSubSerie,")
    sql.AppendLine("         NotaEntrada.No_Nota As NoNota,")
    sql.AppendLine("         NotaEntrada.Dt_Emissao As DtEmissao,")
    sql.AppendLine("         NotaEntrada.Dt_Saida As DtSaida,")
    sql.AppendLine("         NotaEntrada.Vl_Total As VlTotal,")
    sql.AppendLine("         0 As VlDesconto,")
    sql.AppendLine("         NotaEntrada.Vl_Total As VlTotalConsumido,")
    sql.AppendLine("         0 As VlNaoTributado,")
    sql.AppendLine("         0 As VlCobradoNomeTerceiros,")
    sql.AppendLine("         NotaEntrada.Vl_OutrasDespesas As VlOutrasDespesas,")
    sql.AppendLine("         0 As VlBasCalIcms,")
    sql.AppendLine("         0 As VlIcms,")
    sql.AppendLine("         NotaEntrada.Vl_BasCalIcmsST As VlBasCalIcmsST,")
    sql.AppendLine("         NotaEntrada.Vl_IcmsST As VlIcmsST,")
    ' When the option is 2, both tax columns are zero. Otherwise correlated subqueries add up item
    ' taxes, rounding each item before summing. For example, two items with base 10.05 at rate
    ' 1.65 give 0.17 each, 0.34 in total, where rounding the total 0.33165 would give 0.33. If a
    ' note has no matching items, SUM yields NULL rather than 0.
    If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = 2 Then
      sql.AppendLine("       0 As VlPis,")
      ' Neither branch puts a comma after its last column, because FROM follows directly. Both
      ' branches must keep the aliases VlPis and VlCofins so readers of the result see the same
      ' columns either way.
      sql.AppendLine("       0 As VlCofins")
    Else
      sql.AppendLine("       (Select  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
      sql.AppendLine("        FROM    ItemNotaEntrada")
      sql.AppendLine("        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
      ' The inner joins to Produto and the tax group mean that items whose product or tax-group
      ' row is absent are left out of the sum.
      sql.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
      sql.AppendLine("                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
      sql.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
      sql.AppendLine("        WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
      sql.AppendLine("        And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlPis,")
      sql.AppendLine("       (Select  Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2))")
      sql.AppendLine("        FROM    ItemNotaEntrada")
      sql.AppendLine("        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
      sql.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
      sql.AppendLine("                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
      sql.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
      sql.AppendLine("        WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
      sql.AppendLine("        And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlCofins")
    End If

    sql.AppendLine("FROM     NotaEntrada")
    ' The Fornecedor join adds no columns, but notes without a matching supplier row drop out of
    ' the result.
    sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("            And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
    sql.AppendLine("         INNER JOIN Fornecedor On Fornecedor.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("            And Fornecedor.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
    sql.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria =  @CdPessoaUsuaria")
    ' The period filter uses the delivery date, while the ordering uses the emission date. BETWEEN
    ' includes both ends.
    sql.AppendLine("         And NotaEntrada.Dt_Entrega Between @DtInicio And @DtFinal ")
    sql.AppendLine("         And NotaEntrada.Cd_TipoNF In (21, 22)")
    sql.AppendLine("ORDER BY NotaEntrada.Dt_Emissao,")
    sql.AppendLine("         NotaEntrada.No_Nota")

    Return sql.ToString

  End Function


#End Region

#Region "D501"
  ''' <summary>
  ''' Returns one PIS row per item of a single entry note. VlTotal is quantity times the unit price
  ''' less the item's share of the general discount plus its share of the general surcharge. For
  ''' example, 3 × (10.00 − 0.50 + 0.10) = 28.80. The NotaEntrada and TipoNF joins add no columns
  ''' but require those rows to exist. Without ORDER BY, row order is not fixed.
  ''' </summary>
  Friend Shared Function _registroSpedD501SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("")
    sql.AppendLine("Select GrupoTributacaoPIS.No_CstEntrada As NoCstEntrada,")
    sql.AppendLine("       Round(ItemNotaEntrada.Qt_UnidadeItem * (ItemNotaEntrada.Vl_UnitNota - ItemNotaEntrada.Vl_RateioDescontoGeral + ItemNotaEntrada.Vl_RateioAcrescimoGeral),2) As VlTotal,")
    ' Every row carries the same base-nature code '03', whatever the item.
    sql.AppendLine("       '03' As CdNaturezaBaseCalculo,")
    sql.AppendLine("       Round(ItemNotaEntrada.Vl_BCPis,2) As VlBaseCalculo,")
    sql.AppendLine("       EmpresaUsuaria.Tx_Pis as TxPis,")
    ' The base is rounded to two places before the rate is applied, so VlPis always equals
    ' VlBaseCalculo × TxPis / 100 rounded. For example, base 100.004 becomes 100.00, which at 1.65
    ' gives 1.65.
    sql.AppendLine("       Round(Round(ItemNotaEntrada.Vl_BCPis, 2) * EmpresaUsuaria.Tx_Pis / 100, 2) As VlPis")
    sql.AppendLine("FROM   ItemNotaEntrada")
    sql.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("          And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
    sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("          And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
    sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
    sql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
    sql.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")

    Return sql.ToString
  End Function
#End Region

#Region "D505"
  ''' <summary>
  ''' Mirrors the D501 query for COFINS, with the same item filter, the same joins, the same total
  ''' formula and the same constant '03'.
  ''' </summary>
  Friend Shared Function _registroSpedD505SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("")
    sql.AppendLine("SELECT GrupoTributacaoPIS.No_CstEntrada as NoCstEntrada, ")
    sql.AppendLine("       Round(ItemNotaEntrada.Qt_UnidadeItem * (ItemNotaEntrada.Vl_UnitNota - ItemNotaEntrada.Vl_RateioDescontoGeral + ItemNotaEntrada.Vl_RateioAcrescimoGeral),2) As VlTotal,")
    sql.AppendLine("       '03' As CdNaturezaBaseCalculo,")
    sql.AppendLine("       Round(ItemNotaEntrada.Vl_BCCofins,2) As VlBaseCalculo,")
    sql.AppendLine("       EmpresaUsuaria.Tx_Cofins as TxCofins,")
    ' The rate is applied to the unrounded Vl_BCCofins, while VlBaseCalculo is the rounded value.
    ' Near a half-cent boundary, recomputing from the returned base can therefore differ by one
    ' cent from VlCofins.
    sql.AppendLine("       Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100, 2) As VlCofins")
    sql.AppendLine("FROM   ItemNotaEntrada")
    sql.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("          And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
    sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("          And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
    sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
    sql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
    sql.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")

    Return sql.ToString
  End Function
#End Region

#Region "D590"
  ''' <summary>
  ''' Aggregates the items of one entry note by CFOP. The situation code is always '090', and every
  ''' ICMS figure is a literal zero; only the item total sum comes from data. A note with no items
  ''' returns no rows because of the inner join.
  ''' </summary>
  Friend Shared Function _registroSpedD590SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("")
    sql.AppendLine("SELECT   '090' As NoSitTributaria,")
    sql.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
    sql.AppendLine("         0 As TxIcms,")
    sql.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem) As VlSomaDeTotalItem,")
    sql.AppendLine("         0 As VlBaseCalculo,")
    sql.AppendLine("         0 As VlIcms,")
    sql.AppendLine("         0 As VlBaseCalculoImcsSt,")
    sql.AppendLine("         0 As VlIcmsSt,")
    sql.AppendLine("         0 As VlReducaoBaseCalculo")
    sql.AppendLine("FROM     NotaEntrada")
    sql.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("            And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
    sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    sql.AppendLine("            And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
    sql.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
    sql.AppendLine("         And NotaEntrada.No_Entrada = @NoEntrada")
    ' Grouping also uses the situation code and the ICMS rate, which are not selected. Items with
    ' the same CFOP but different rates, such as 12 and 18, therefore come back as two rows that
    ' look identical apart from their sums.
    sql.AppendLine("GROUP BY ItemNotaEntrada.No_SitTributaria,")
    sql.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
    sql.AppendLine("         ItemNotaEntrada.Tx_Icms")

    Return sql.ToString
  End Function
#End Region

#Region "E110"
  ''' <summary>
  ''' Reads the stored ICMS assessment for one company, year and month, passing the values through
  ''' under new aliases. If no row exists for that month, the result is empty rather than zeros.
  ''' </summary>
  Friend Shared Function _registroSpedE110SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("")
    sql.AppendLine("SELECT   ApuracaoICMS.Vl_DebitoICMS as VlDebitoICMS, ")
    sql.AppendLine("         ApuracaoICMS.Vl_AjusteDebitoICMS as VlAjusteDebitoICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_AjusteDebito2ICMS as VlAjusteDebito2ICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_EstornoCreditoICMS as VlEstornoCreditoICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_TotalCreditoICMS as VlTotalCreditoICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_AjusteCreditoICMS as VlAjusteCreditoICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_AjusteCredito2ICMS as VlAjusteCredito2ICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_EstornoDebitoICMS as VlEstornoDebitoICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_SaldoICMSMesAnterior as VlSaldoICMSMesAnterior,")
    sql.AppendLine("         ApuracaoICMS.Vl_SaldoICMS as VlSaldoICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_DeducoesICMS as VlDeducoesICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_ARecolherICMS as VlARecolherICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_SaldoICMSATransportar as VlSaldoICMSATransportar,")
    sql.AppendLine("         ApuracaoICMS.Vl_DebitoEspecialICMS as VlDebitoEspecialICMS ")
    sql.AppendLine("FROM     ApuracaoICMS")
    sql.AppendLine("WHERE    ApuracaoICMS.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
    sql.AppendLine("         And ApuracaoICMS.No_Ano = @NoAno")
    sql.AppendLine(" And ApuracaoICMS.No_Mes = @NoMes")

    Return sql.ToString
  End Function
#End Region

#Region "E116"
  ''' <summary>
  ''' Joins the company to its type-1 tax definitions and to the assessment for the month. Each
  ''' type-1 Imposto row for the company yields its own row, repeating the same assessment values,
  ''' and no row comes back if either side is missing.
  ''' </summary>
  Friend Shared Function _registroSpedE116SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("")
    sql.AppendLine("SELECT   Imposto.No_DiaVencimento as NoDiaVencimento,")
    sql.AppendLine("         Imposto.Cd_ReceitaParaFisco as CdReceitaParaFisco,")
    sql.AppendLine("         ApuracaoICMS.Vl_ARecolherICMS as VlARecolherICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_DebitoEspecialICMS as VlDebitoEspecialICMS,")
    sql.AppendLine("         ApuracaoICMS.Vl_AjusteDebitoICMS as VlAjusteDebitoICMS")
    sql.AppendLine("FROM     EmpresaUsuaria")
    sql.AppendLine("         INNER JOIN Imposto On Imposto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
    sql.AppendLine("         INNER JOIN ApuracaoICMS On ApuracaoICMS.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
    sql.AppendLine("WHERE    ApuracaoICMS.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
    sql.AppendLine("         And ApuracaoICMS.No_Ano = @NoAno")
    sql.AppendLine(" And ApuracaoICMS.No_Mes = @NoMes")
    sql.AppendLine("         And Imposto.Cd_TipoImposto = 1")

    Return sql.ToString
  End Function
#End Region

#Region "F550"
  ''' <summary>
  ''' Runs as three steps in one batch. Coupon items fill #F550, output-note items are appended, and
  ''' a final SELECT re-aggregates across both sources before the table is dropped. Only the last
  ''' SELECT returns rows to a reader; SELECT INTO and INSERT produce row counts only.
  ''' </summary>
  Friend Shared Function _registroSpedF550SQL() As String
    Dim sql As New StringBuilder

    sql.AppendLine("")
    ' Each coupon item line is quantity × (unit price − Vl_AltFinalCupom), rounded to cents before
    ' summing. The sum is rounded again, and an empty sum becomes 0.
    sql.AppendLine("SELECT   IsNull(Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2),0) As Vl_Total,")
    sql.AppendLine("         ItemCupomFiscal.No_CstPisCofins As No_CstSaida,")
    ' CST 1 contributes its base, CST 4 to 9 contribute 0, and any other CST falls through the
    ' CASE as NULL. SUM ignores that NULL, and IsNull turns an all-NULL group into 0.
    sql.AppendLine("         IsNull(Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 then ItemCupomFiscal.Vl_BCPis")
    sql.AppendLine("                         When ItemCupomFiscal.No_CstPisCofins IN(4,5,6,7,8,9) then 0")
    sql.AppendLine("                    End),0) As Vl_BaseCalculo,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
    sql.AppendLine("         IsNull(Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 then Round(ItemCupomFiscal.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2)")
    sql.AppendLine("                         When ItemCupomFiscal.No_CstPisCofins IN(4,5,6,7,8,9) then 0")
    sql.AppendLine("                    End),0) As Vl_Pis,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
    sql.AppendLine("         IsNull(Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 then Round(ItemCupomFiscal.Vl_BCPis * EmpresaUsuaria.Tx_Cofins / 100,2)")
    sql.AppendLine("                         When ItemCupomFiscal.No_CstPisCofins IN(4,5,6,7,8,9) then 0")
    sql.AppendLine("                    End),0) As Vl_Cofins,")
    ' Coupon rows are labelled with the fixed model '2D'. Note rows take their model from TipoNF,
    ' so the two sources stay in separate final groups.
    sql.AppendLine("         '2D' As Cd_Modelo,")
    sql.AppendLine("         ItemCupomFiscal.Cd_CFOP As Cd_CFOP")
    ' SELECT INTO creates #F550 with column types taken from this statement. The later INSERT has
    ' no column list, so its SELECT must keep exactly this column order.
    sql.AppendLine("INTO     #F550")
    sql.AppendLine("FROM     EmpresaUsuaria")
    sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
    sql.AppendLine("         INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    sql.AppendLine("                    And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
    sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria= ItemCupomFiscal.Cd_PessoaUsuaria")
    sql.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
    sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
    ' The emission date is part of the key joining a coupon to its items, alongside the printer
    ' and coupon number.
    sql.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
    sql.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sql.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Coupons are filtered by movement date. Both the coupon and each of its items must be flagged
    ' as not excluded.
    sql.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
    sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
    sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
    ' The base value is part of the grouping, so #F550 holds one row per distinct base. The final
    ' SELECT drops it from the grouping and merges those rows. For example, two CST-1 items on
    ' CFOP 5102 with bases 10 and 20 end up as one row with base 30.
    sql.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
    sql.AppendLine("         ItemCupomFiscal.Vl_BCPis,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
    sql.AppendLine("         ItemCupomFiscal.Cd_Cfop")
    sql.AppendLine("")
    sql.AppendLine("INSERT INTO #F550")
    ' Note item lines use quantity × unit price, with no adjustment term, unlike coupon items.
    sql.AppendLine("SELECT   IsNull(Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),2),0) As Vl_Total,")
    sql.AppendLine("         ItemNotaSaida.No_CstPisCofins As No_CstSaida,")
    sql.AppendLine("         IsNull(Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 then ItemNotaSaida.Vl_BCPis")
    sql.AppendLine("                         When ItemNotaSaida.No_CstPisCofins IN(4,5,6,7,8,9) then 0")
    sql.AppendLine("                    End),0) As Vl_BaseCalculo,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
    sql.AppendLine("         IsNull(Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 then Round(ItemNotaSaida.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2)")
    sql.AppendLine("                         When ItemNotaSaida.No_CstPisCofins IN(4,5,6,7,8,9) then 0")
    sql.AppendLine("                    End),0) As Vl_Pis,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
    sql.AppendLine("         IsNull(Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 then Round(ItemNotaSaida.Vl_BCPis * EmpresaUsuaria.Tx_Cofins / 100,2)")
    sql.AppendLine("                         When ItemNotaSaida.No_CstPisCofins IN(4,5,6,7,8,9) then 0")
    sql.AppendLine("                    End),0) As Vl_Cofins,")
    sql.AppendLine("         TipoNF.Ds_ModeloNF As Cd_Modelo,")
    sql.AppendLine("         ItemNotaSaida.Cd_CfopItem As Cd_Cfop")
    sql.AppendLine("FROM     EmpresaUsuaria")
    sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
    sql.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    sql.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
    sql.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sql.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    sql.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    sql.AppendLine("         INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    sql.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    sql.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sql.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Converting the emission timestamp to a date means any time on @DtFinal still falls inside
    ' the period.
    sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
    sql.AppendLine("         And NotaSaida.Cd_Operacao IN (10,30)")
    ' A NULL status makes NOT IN unknown, so notes with no NFe status are excluded along with
    ' statuses 2 and 5.
    sql.AppendLine("         And (NOT NotaSaida.No_StatusNFe IN (2,5))")
    sql.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
    sql.AppendLine("         ItemNotaSaida.Vl_BCPis,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
    sql.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
    sql.AppendLine("         TipoNF.Ds_ModeloNF,")
    sql.AppendLine("         ItemNotaSaida.Cd_CfopItem")
    sql.AppendLine("")
    sql.AppendLine("SELECT   SUM(Vl_Total) As VlTotal,")
    sql.AppendLine("         No_CstSaida as NoCstSaida,")
    sql.AppendLine("         SUM(Vl_BaseCalculo) As VlBaseCalculo,")
    sql.AppendLine("         Tx_Pis as TxPis,")
    sql.AppendLine("         SUM(Vl_Pis) As VlPis,")
    sql.AppendLine("         Tx_Cofins as TxCofins,")
    sql.AppendLine("         SUM(Vl_Cofins) As VlCofins,")
    sql.AppendLine("         Cd_Modelo as CdModelo,")
    sql.AppendLine("         Cd_Cfop as CdCfop")
    sql.AppendLine("FROM     #F550")
    sql.AppendLine("GROUP BY No_CstSaida,")
    sql.AppendLine("         Tx_Pis,")
    sql.AppendLine("         Tx_Cofins,")
    sql.AppendLine("         Cd_Modelo,")
    sql.AppendLine("         Cd_Cfop")
    sql.AppendLine("")
    ' #F550 has a fixed name, so it must not already exist in the session when the batch starts.
    ' Dropping it at the end lets the same connection run the batch again; if an earlier statement
    ' fails, the table remains and the next SELECT INTO fails.
    sql.AppendLine("DROP TABLE #F550")

    Return sql.ToString
  End Function
#End Region

#Region "H005"
  Friend Shared Function _registroSpedH005SQL() As String
    Dim sql As New StringBuilder
    ' The suffix is a Rnd value turned into text with commas and minus signs removed, so separate
    ' calls normally get different table names.
    Dim noTabelaTempCalculoEstoque As String = "#CalculoEstoque2" & Replace(Replace(Rnd(1000), ",", ""), "-", "")

    sql.AppendLine("")
    ' Temp table names in tempdb carry an internal suffix, so the existence check matches with
    ' LIKE on the name as a prefix before dropping.
    sql.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '" & noTabelaTempCalculoEstoque & "%')")
    sql.AppendLine("DROP TABLE " + noTabelaTempCalculoEstoque & "")
    sql.AppendLine("")
    ' TOP 1 without ORDER BY picks any one of the product's barcodes.
    sql.AppendLine("SELECT   (SELECT Top 1 ")
    sql.AppendLine("                 Cd_CodBarras ")
    sql.AppendLine("          FROM   EAN13 ")
    sql.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
    sql.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
    ' Takes the quantity from the latest stock movement on or before the reference date. A product
    ' with no such movement gets 0.
    sql.AppendLine("         IsNull((SELECT   TOP 1")
    sql.AppendLine("                          Estoque.Qt_EstoqueFinal")
    sql.AppendLine("                 FROM     Estoque")
    sql.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    sql.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
    sql.AppendLine("                          And Estoque.Dt_Movimento <= @DtReferencia")
    sql.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As Qt_Estoque,")
    ' The cost comes from a separate subquery with the same filter and ordering, so both values
    ' come from the same latest movement date.
    sql.AppendLine("         IsNull((SELECT   TOP 1")
    sql.AppendLine("                          Estoque.Vl_CustoMedioFinal")
    sql.AppendLine("                 FROM     Estoque")
    sql.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    sql.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
    sql.AppendLine("                          And Estoque.Dt_Movimento <= @DtReferencia")
    sql.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As Vl_CustoMedio")
    sql.AppendLine("INTO     " + noTabelaTempCalculoEstoque & "")
    sql.AppendLine("FROM     Produto")
    sql.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
    sql.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sql.AppendLine("         And Produto.No_Tipo IN (1,4)")
    ' ORDER BY on an INSERT INTO target does not affect the sum computed afterwards.
    sql.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
    sql.AppendLine("         Produto.Nm_Produto,")
    sql.AppendLine("         Produto.Cd_Unidade,")
    sql.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")
    sql.AppendLine("")
    ' Each product's value is rounded to cents before summing; for example, 3 × 2.335 = 7.005,
    ' which rounds to 7.01. Products with zero or negative stock are left out, and an empty table
    ' yields NULL.
    sql.AppendLine("SELECT   Sum(Round(Qt_Estoque * Vl_CustoMedio,2)) As VlTotalEstoque")
    sql.AppendLine("FROM     " + noTabelaTempCalculoEstoque & "")
    sql.AppendLine("WHERE    Qt_Estoque > 0")
    Return sql.ToString
  End Function
#End Region

End Class
