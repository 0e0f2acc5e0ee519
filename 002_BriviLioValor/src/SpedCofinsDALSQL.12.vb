' Builds the SQL text for the PIS/COFINS SPED records C495, C500, C501, C505, C590, D100, D101,
' D105 and D190; each shared function only assembles and returns a parameterized query string and
' opens no connection itself. Every query filters on @CdPessoaUsuaria, so each result belongs to
' one user company. The period-level queries (C495, C500, D100) take @DtInicio and @DtFinal. The
' detail queries take keys that the period queries return: NoEntrada from C500 matches the
' @NoEntrada of C501, C505 and C590, and the CdTipoCtrc, CdFornecedor and NoCtrc columns of D100
' match the parameters of D101, D105 and D190.
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports System.Text

Partial Class SpedCofinsDALSQL


    ''' <summary>
    ''' Summarizes fiscal-receipt items for the period, one row per combination of ICMS rate,
    ''' product and unit. Each item is rounded to two decimals before it is summed, so a total can
    ''' differ by cents from rounding the sum. Worked item: Qt 3, table price 10, sale price 9,
    ''' end-of-receipt change 0.5 gives net unit 8.5, gross 30, net 25.5, discount 3 * (10 - 9 +
    ''' 0.5) = 4.5 and surcharge 0. With situation '000' and rate 18, VlBaseCalculoIcms is 25.5 and
    ''' VlIcms is Round(25.5 * 18 / 100, 2) = 4.59.
    ''' </summary>
    Friend Shared Function _registroSpedC495SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT   Itemcupomfiscal.Tx_Icms as TxIcms,")
        SQL.AppendLine("         ItemCupomFiscal.Cd_Produto as CdProduto,")
        ' Ic_Excluido splits every item's quantity between QtUnidade (0) and QtUnidadeCancelada
        ' (any other value), so the two columns together account for the whole quantity.
        SQL.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        SQL.AppendLine("          When 0 Then Round(ItemCupomFiscal.Qt_Unidade ,2)")
        SQL.AppendLine("          Else 0")
        SQL.AppendLine("             End) As QtUnidade,")
        SQL.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        SQL.AppendLine("          When 0 Then 0")
        SQL.AppendLine("          Else Round(ItemCupomFiscal.Qt_Unidade ,2)")
        SQL.AppendLine("             End) As QtUnidadeCancelada,")
        SQL.AppendLine("         Produto.Cd_Unidade as CdUnidade,")
        ' This CASE has no Else, so excluded items yield NULL, which SUM ignores; if every item in
        ' a group is excluded, the column comes back NULL rather than 0, and the caller's reader
        ' has to cope with that.
        SQL.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        SQL.AppendLine("          When 0 Then Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitTabela ,2)")
        SQL.AppendLine("             End) As Vl_VendaBrutaItem,")
        SQL.AppendLine("         Sum(Case ItemCupomFiscal.Ic_Excluido")
        SQL.AppendLine("          When 0 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        SQL.AppendLine("             End) As VlVendaLiquidaItem,")
        ' A discount counts only when the table price is above the net sale price (sale price
        ' minus end-of-receipt change); equal prices give 0 in both this column and VlAcrescimo.
        SQL.AppendLine("         Sum(Case When ItemCupomFiscal.Ic_Excluido = 0 Then")
        SQL.AppendLine("          Case When ItemCupomFiscal.Vl_UnitTabela > (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) Then")
        SQL.AppendLine("               Round(ItemCupomFiscal.Qt_Unidade  * (ItemCupomFiscal.Vl_UnitTabela - ItemCupomFiscal.Vl_UnitVenda + ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        SQL.AppendLine("          Else 0")
        SQL.AppendLine("          End")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlDesconto,")
        ' Only excluded items feed this column, using the price difference exactly as written
        ' here; items that are not excluded add 0.
        SQL.AppendLine("         Sum(Case When ItemCupomFiscal.Ic_Excluido <> 0 Then")
        SQL.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade  * (ItemCupomFiscal.Vl_UnitTabela - ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlCancelamentoItem,")
        ' Mirror of VlDesconto: a surcharge counts only when the net sale price is above the table
        ' price, so for any single item at most one of the two columns is nonzero.
        SQL.AppendLine("         Sum(Case When ItemCupomFiscal.Ic_Excluido = 0 Then")
        SQL.AppendLine("          Case When ItemCupomFiscal.Vl_UnitTabela < (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) Then")
        SQL.AppendLine("               Round(ItemCupomFiscal.Qt_Unidade  * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom - ItemCupomFiscal.Vl_UnitTabela ) ,2)")
        SQL.AppendLine("          Else 0")
        SQL.AppendLine("          End")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlAcrescimo,")
        ' The ICMS base and value draw only on items with situation '000'; items with '040', '041'
        ' and '060' go to VlIsentas, VlNaoTributado and VlIcmsST below, and an item with any other
        ' situation adds to none of these columns.
        SQL.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '000' Then")
        SQL.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) ,2)")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlBaseCalculoIcms,")
        SQL.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '000' Then")
        SQL.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom) * ItemCupomFiscal.Tx_Icms / 100,2)")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlIcms,")
        SQL.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '040' Then")
        SQL.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlIsentas,")
        SQL.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '041' Then")
        SQL.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlNaoTributado,")
        SQL.AppendLine("         SUM(Case When ItemCupomFiscal.Ic_Excluido = 0 And ItemCupomFiscal.No_SitTributaria = '060' Then")
        SQL.AppendLine("          Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        SQL.AppendLine("             Else 0")
        SQL.AppendLine("             End) As VlIcmsST")
        SQL.AppendLine("FROM     ItemCupomFiscal")
        ' The receipt join needs all four key columns (user, printer, issue date, receipt number)
        ' so that items attach only to their own receipt.
        SQL.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        SQL.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        SQL.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        SQL.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("            And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        SQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        SQL.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        ' Filtering on the receipt's movement date and its own Ic_Excluido drops every item of an
        ' excluded receipt, whatever each item's own flag says.
        SQL.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
        SQL.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        ' The product's unit is in the grouping only so it can be selected; product and rate alone
        ' decide the rows, and a product sold at two ICMS rates gives two rows.
        SQL.AppendLine("GROUP BY Itemcupomfiscal.Tx_Icms,")
        SQL.AppendLine("         ItemCupomFiscal.Cd_Produto,")
        SQL.AppendLine("         Produto.Cd_Unidade")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Lists the incoming notes of types 6, 28 and 29 whose delivery date falls in the period, one
    ''' row per note. Several tax columns are fixed at 0, while PIS and COFINS are worked out from
    ''' the note's own bases and the company's rates.
    ''' </summary>
    Friend Shared Function _registroSpedC500SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT")
        ' The subquery repeats the outer filter, so every row carries the total count of matching
        ' notes; an empty period returns no rows at all rather than a row with 0.
        SQL.AppendLine("      (Select  Count(*) As QtRegistroRetornado")
        SQL.AppendLine("       From    NotaEntrada As QtRegistroRetornado")
        SQL.AppendLine("               WHERE    QtRegistroRetornado.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("                        And QtRegistroRetornado.Dt_Entrega Between  @DtInicio And @DtFinal")
        SQL.AppendLine("                        And QtRegistroRetornado.Cd_TipoNF In (6,28,29)) As QtRegistroRetornado,")
        SQL.AppendLine("         NotaEntrada.Cd_Fornecedor as CdFornecedor,")
        SQL.AppendLine("         NotaEntrada.No_Entrada as NoEntrada,")
        SQL.AppendLine("         TipoNF.Ds_ModeloNF as DsModeloNF,")
        SQL.AppendLine("         NotaEntrada.Ds_Serie as DsSerie,")
        SQL.AppendLine("         TipoNF.Cd_SubSerie as CdSubSerie,")
        SQL.AppendLine("         NotaEntrada.No_Nota as NoNota,")
        SQL.AppendLine("         NotaEntrada.Dt_Emissao as DtEmissao,")
        SQL.AppendLine("         NotaEntrada.Dt_Saida as DtSaida,")
        SQL.AppendLine("         NotaEntrada.Vl_Total as VlTotal,")
        SQL.AppendLine("         0 As VlDesconto,")
        ' Consumed total is the products total minus the general discount, so the freight and
        ' other charges in Vl_Total are left out.
        SQL.AppendLine("         NotaEntrada.Vl_TotProd - Vl_DescontoGeral As VlTotalConsumido,")
        SQL.AppendLine("         0 As VlNaoTributado,")
        SQL.AppendLine("         0 As VlCobradoNomeTerceiros,")
        SQL.AppendLine("         NotaEntrada.Vl_OutrasDespesas as VlOutrasDespesas,")
        SQL.AppendLine("         0 As VlBasCalIcms,")
        SQL.AppendLine("         0 As VlIcms,")
        SQL.AppendLine("         NotaEntrada.Vl_BasCalIcmsST as VlBasCalIcmsST,")
        SQL.AppendLine("         NotaEntrada.Vl_IcmsST as VlIcmsST,")
        ' Example: Vl_BCPis 1000 at a Tx_Pis of 1.65 gives Round(1000 * 1.65 / 100, 2) = 16.5; the
        ' COFINS line works the same way with its own base and rate.
        SQL.AppendLine("         Round(NotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2) As VlPis,")
        SQL.AppendLine("         Round(NotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2)  As VlCofins,")
        SQL.AppendLine("         NotaEntrada.Ds_ChaveNfe As DsChave")
        SQL.AppendLine("FROM     NotaEntrada")
        ' Inner joins drop a note whose type, supplier or user-company row is missing, and the
        ' count in the subquery above, which has none of these joins, would then be higher than
        ' the rows returned.
        SQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("            And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        SQL.AppendLine("         INNER JOIN Fornecedor On Fornecedor.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("            And Fornecedor.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
        SQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        SQL.AppendLine("         And NotaEntrada.Cd_TipoNF In (6,28,29)")
        ' Ordering by issue date, then note number, fixes the order in which the rows are read
        ' back.
        SQL.AppendLine("ORDER BY NotaEntrada.Dt_Emissao,")
        SQL.AppendLine("         NotaEntrada.No_Nota")
        Return SQL.ToString()

    End Function

    Friend Shared Function _registroSpedC501SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT GrupoTributacaoPIS.No_CstEntrada as NoCstEntrada,")
        ' Item total is quantity times the unit price after taking off the item's share of the
        ' general discount and adding its share of the general surcharge; for example 4 * (25 - 1
        ' + 0.5) = 98.
        SQL.AppendLine("       Round(ItemNotaEntrada.Qt_UnidadeItem * (ItemNotaEntrada.Vl_UnitNota - ItemNotaEntrada.Vl_RateioDescontoGeral + ItemNotaEntrada.Vl_RateioAcrescimoGeral),2) As VlTotal,")
        ' The branches are checked in order: model '6' gives '04' even when the type is 255, type
        ' 255 gives '03', and otherwise the CFOP's PIS/COFINS nature is used; IsNull returns 0
        ' when that CFOP column is NULL.
        SQL.AppendLine("       IsNull(Case When TipoNF.Ds_ModeloNF = '6' Then '04'")
        SQL.AppendLine("                   When TipoNF.Cd_TipoNF = 255 Then '03'")
        SQL.AppendLine("                   Else CFOP.No_NaturezaPisCofins")
        SQL.AppendLine("              End,0) As CdNaturezaBaseCalculo,")
        SQL.AppendLine("       Round(ItemNotaEntrada.Vl_BCPis,2) As VlBaseCalculo,")
        SQL.AppendLine("       EmpresaUsuaria.Tx_Pis as TxPis,")
        ' The PIS value multiplies the unrounded base and rounds only the product, whereas
        ' VlBaseCalculo reports the base rounded on its own.
        SQL.AppendLine("       Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100, 2) As VlPis")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        SQL.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TipoNf.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        ' Items whose product has no PIS tax group, or whose CFOP is not in the CFOP table, are
        ' dropped by these inner joins.
        SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("       INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Same item rows as the PIS query above but with the COFINS base and rate; the joins, nature
    ''' rule and filter are the same.
    ''' </summary>
    Friend Shared Function _registroSpedC505SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT GrupoTributacaoPIS.No_CstEntrada as NoCstEntrada,")
        SQL.AppendLine("       Round(ItemNotaEntrada.Qt_UnidadeItem * (ItemNotaEntrada.Vl_UnitNota - ItemNotaEntrada.Vl_RateioDescontoGeral + ItemNotaEntrada.Vl_RateioAcrescimoGeral),2) As VlTotal,")
        SQL.AppendLine("       IsNull(Case When TipoNF.Ds_ModeloNF = '6' Then '04'")
        SQL.AppendLine("                   When TipoNF.Cd_TipoNF = 255 Then '03'")
        SQL.AppendLine("                   Else CFOP.No_NaturezaPisCofins")
        SQL.AppendLine("              End,0) As CdNaturezaBaseCalculo,")
        SQL.AppendLine("       Round(ItemNotaEntrada.Vl_BCCofins,2) As VlBaseCalculo,")
        SQL.AppendLine("       EmpresaUsuaria.Tx_Cofins as TxCofins,")
        ' Unlike the PIS query, the base is rounded to two decimals before it is multiplied, so
        ' VlCofins is always computed from the same base that VlBaseCalculo reports.
        SQL.AppendLine("       Round(Round(ItemNotaEntrada.Vl_BCCofins, 2) * EmpresaUsuaria.Tx_Cofins / 100, 2) As VlCofins")
        SQL.AppendLine("FROM   ItemNotaEntrada")
        SQL.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        SQL.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        SQL.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        ' The CST is taken from the PIS tax group here as well, so both queries report the same
        ' CST for an item.
        SQL.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("       INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
        SQL.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And ItemNotaEntrada.No_Entrada = @NoEntrada")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Totals the items of one incoming note by tax situation and CFOP. Only the item total is
    ''' summed; every ICMS figure is returned as a fixed 0.
    ''' </summary>
    Friend Shared Function _registroSpedC590SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT   ItemNotaEntrada.No_SitTributaria as NoSitTributaria,")
        SQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem as CdCfopItem,")
        SQL.AppendLine("         0 As TxIcms,")
        ' Example: two items with situation '090' and CFOP 1556, totaling 40 and 60, give one row
        ' with VlSomaDeTotalItem 100, provided they share the same Tx_Icms.
        SQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem) As VlSomaDeTotalItem,")
        SQL.AppendLine("         0 As VlBaseCalculo,")
        SQL.AppendLine("         0 As VlIcms,")
        SQL.AppendLine("         0 As VlBaseCalculoImcsSt,")
        SQL.AppendLine("         0 As VlIcmsSt,")
        SQL.AppendLine("         0 As VlReducaoBaseCalculo")
        SQL.AppendLine("FROM     NotaEntrada")
        SQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("            And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        SQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("            And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        SQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        SQL.AppendLine("         And NotaEntrada.No_Entrada = @NoEntrada")
        ' Tx_Icms is also a grouping key, so items that differ only in rate come back as separate
        ' rows, each with TxIcms 0.
        SQL.AppendLine("GROUP BY ItemNotaEntrada.No_SitTributaria, ")
        SQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem, ")
        SQL.AppendLine("         ItemNotaEntrada.Tx_Icms")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Lists the freight documents (CTRC) issued in the period for the user company, with the
    ''' values, payer code, cities and account id needed for D100.
    ''' </summary>
    Friend Shared Function _registroSpedD100SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT CTRC.Cd_Fornecedor as CdFornecedor, ")
        SQL.AppendLine("       TipoCtrc.Cd_Modelo as CdModelo,")
        SQL.AppendLine("       CTRC.Cd_TipoCtrc as CdTipoCtrc,")
        SQL.AppendLine("       TipoCtrc.Ds_Serie as DsSerie,")
        SQL.AppendLine("       TipoCtrc.Cd_SubSerie as CdSubSerie,")
        SQL.AppendLine("       CTRC.No_Ctrc as NoCtrc,")
        SQL.AppendLine("       CTRC.Ds_ChaveCte as DsChaveCte,")
        SQL.AppendLine("       CTRC.Dt_EmissaoCtrc as DtEmissaoCtrc,")
        SQL.AppendLine("       CTRC.Vl_Frete as VlFrete,")
        SQL.AppendLine("       CTRC.Vl_BaseCalculoIcms as VlBaseCalculoIcms,")
        SQL.AppendLine("       CTRC.Vl_Icms as VlIcms,")
        SQL.AppendLine("       CTRC.Vl_Isenta as VlIsenta,")
        SQL.AppendLine("       CTRC.Vl_Outras as VlOutras,")
        ' There is no Else: mode 1 maps to 0, mode 2 to 1, and any other mode, including NULL,
        ' gives NULL.
        SQL.AppendLine("       Case CTRC.No_ModalidadeFrete When 1 Then 0")
        SQL.AppendLine("                                    When 2 Then 1")
        SQL.AppendLine("       End As NoPagadorFrete,")
        ' The sender city comes from the invoice supplier when CTRC.Cd_FornecedorNF points to one
        ' with a city; otherwise it falls back to the city of the CTRC's own supplier.
        SQL.AppendLine("       IsNull(CidadeFornecedorNF.Cd_CidadeIBGE,CidadeRemetente.Cd_CidadeIBGE) As CdCidadeRemetente,")
        SQL.AppendLine("       CidadeDestinatario.Cd_CidadeIBGE As CdCidadeDestinatario,")
        SQL.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD100 As DsIdentificacaoContaContabilD100")
        SQL.AppendLine("FROM   CTRC")
        ' The inner join on the SPED parameters means a user company without a
        ' ParametroSpedPisCofins row gets no D100 rows at all.
        SQL.AppendLine("       INNER JOIN ParametroSpedPisCofins ON ParametroSpedPisCofins.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN TipoCtrc ON TipoCtrc.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TipoCtrc.Cd_TipoCtrc = CTRC.Cd_TipoCtrc")
        SQL.AppendLine("       INNER JOIN Pessoa As Remetente ON Remetente.Cd_Pessoa = CTRC.Cd_Fornecedor")
        SQL.AppendLine("       INNER JOIN Cidade As CidadeRemetente ON CidadeRemetente.Cd_Cidade = Remetente.Cd_Cidade")
        ' The recipient is the user company itself, found as the person whose code equals
        ' Cd_PessoaUsuaria; without a matching person and city, the CTRC rows are dropped.
        SQL.AppendLine("       INNER JOIN Pessoa As Destinatario ON Destinatario.Cd_Pessoa = CTRC.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Cidade As CidadeDestinatario ON CidadeDestinatario.Cd_Cidade = Destinatario.Cd_Cidade")
        ' These two joins are LEFT so that a CTRC with no invoice supplier, or one without a city,
        ' is kept and falls back to the sender city.
        SQL.AppendLine("       LEFT JOIN Pessoa As FornecedorNF ON FornecedorNF.Cd_Pessoa = CTRC.Cd_FornecedorNF")
        SQL.AppendLine("       LEFT JOIN Cidade As CidadeFornecedorNF ON CidadeFornecedorNF.Cd_Cidade = FornecedorNF.Cd_Cidade")
        ' The period is checked against the CTRC issue date, not a delivery date as in the
        ' incoming-note query.
        SQL.AppendLine("WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And CTRC.Dt_EmissaoCtrc Between  @DtInicio And @DtFinal")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Fetches one CTRC's invoice and freight values together with the company's PIS and COFINS
    ''' rates and both accounting ids, using the key of a D100 row.
    ''' </summary>
    Friend Shared Function _registroSpedD101SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT CTRC.Vl_Nf as VlNf,")
        SQL.AppendLine("       CTRC.Vl_Frete as VlFrete,")
        SQL.AppendLine("       EmpresaUsuaria.Tx_Pis as TxPis,")
        SQL.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD101 as DsIdentificacaoContaContabilD101,")
        SQL.AppendLine("       EmpresaUsuaria.Tx_Cofins as TxCofins,")
        SQL.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD105 as DsIdentificacaoContaContabilD105")
        SQL.AppendLine("FROM   CTRC")
        SQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ParametroSpedPisCofins ON ParametroSpedPisCofins.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Type, supplier and CTRC number together with the user company make the lookup key; if
        ' they match more than one CTRC, one row comes back for each.
        SQL.AppendLine("       And CTRC.Cd_TipoCtrc = @CdTipoCtrc")
        SQL.AppendLine(" And CTRC.Cd_Fornecedor = @CdFornecedor")
        SQL.AppendLine("       And CTRC.No_Ctrc = @NoCtrc")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns exactly the same query text as the D101 function, so a change to one does not carry
    ''' over to the other.
    ''' </summary>
    Friend Shared Function _registroSpedD105SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT CTRC.Vl_Nf as VlNf,")
        SQL.AppendLine("       CTRC.Vl_Frete as VlFrete,")
        SQL.AppendLine("       EmpresaUsuaria.Tx_Pis as TxPis,")
        SQL.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD101 as DsIdentificacaoContaContabilD101,")
        SQL.AppendLine("       EmpresaUsuaria.Tx_Cofins as TxCofins,")
        SQL.AppendLine("       ParametroSpedPisCofins.Ds_IdentificacaoContaContabilD105 as DsIdentificacaoContaContabilD105")
        SQL.AppendLine("FROM   CTRC")
        SQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN ParametroSpedPisCofins ON ParametroSpedPisCofins.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And CTRC.Cd_TipoCtrc = @CdTipoCtrc")
        SQL.AppendLine(" And CTRC.Cd_Fornecedor = @CdFornecedor")
        SQL.AppendLine("       And CTRC.No_Ctrc = @NoCtrc")
        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the CFOP and ICMS values of one CTRC, found by the same key as D101, with the ICMS
    ''' rate worked out from the amounts.
    ''' </summary>
    Friend Shared Function _registroSpedD190SQL() As String

        Dim SQL As New StringBuilder
        SQL.AppendLine("")
        SQL.AppendLine("SELECT CTRC.Cd_Cfop as CdCfop,")
        ' The rate is derived as ICMS over base times 100, for example 12 / 100 * 100 = 12; a NULL
        ' or zero base gives 0, and the check also keeps the division from running on a zero base.
        SQL.AppendLine("       Case When ISNULL(CTRC.Vl_BaseCalculoIcms,0) > 0 THEN CTRC.Vl_Icms / CTRC.Vl_BaseCalculoIcms * 100")
        SQL.AppendLine("            Else 0")
        SQL.AppendLine("       End As TxIcms,")
        SQL.AppendLine("       CTRC.Vl_Frete as VlFrete,")
        SQL.AppendLine("       CTRC.Vl_BaseCalculoIcms as VlBaseCalculoIcms,")
        SQL.AppendLine("       CTRC.Vl_Icms as VlIcms ")
        SQL.AppendLine("FROM   CTRC")
        ' The inner join on TipoCtrc adds no columns but drops a CTRC whose type is not registered
        ' for the user company.
        SQL.AppendLine("       INNER JOIN TipoCtrc ON TipoCtrc.Cd_PessoaUsuaria = CTRC.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And TipoCtrc.Cd_TipoCtrc = CTRC.Cd_TipoCtrc")
        SQL.AppendLine("WHERE  CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And CTRC.Cd_TipoCtrc = @CdTipoCtrc")
        SQL.AppendLine(" And CTRC.Cd_Fornecedor = @CdFornecedor")
        SQL.AppendLine("       And CTRC.No_Ctrc = @NoCtrc")
        Return SQL.ToString()

    End Function

End Class
