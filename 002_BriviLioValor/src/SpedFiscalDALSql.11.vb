' Builds SQL Server query text, one query per function, over entry notes and their items, ICMS and
' ICMS ST apuration rows, sales items and stock. No function runs a query: each one only returns a
' string built with StringBuilder.AppendLine, with named parameters that the caller must bind. The
' parameter names differ between functions, for example @CdPessoaUsuaria in most and
' @Cd_PessoaUsuaria in RegistroSpedF550. The D500 query returns each note's NoEntrada, which is
' the key the per-item D501, D505 and D590 queries filter on through their own entry parameters.
' RegistroSpedF550 and _registroSpedH005SQL are multi-statement scripts that use session temporary
' tables and return their result from the last SELECT.
Imports System.Text
Imports BriviLio.Valor.Comum

Partial Class SpedFiscalDALSQL

    Friend Shared Function _registroSpedD500SQL() As String

        Dim opcaoTributacao As Enumerador.NoOpcaoTributacaoReceitaFederal
        Dim sql As New StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   NotaEntrada.Cd_Fornecedor As CdFornecedor,")
        sql.AppendLine("         NotaEntrada.No_Entrada As NoEntrada,")
        sql.AppendLine("         TipoNF.Ds_ModeloNF As DsModeloNF,")
        sql.AppendLine("         NotaEntrada.Ds_Serie As DsSerie,")
        sql.AppendLine("         TipoNF.Cd_SubSerie As CdSubSerie,")
        sql.AppendLine("         NotaEntrada.No_Nota As NoNota,")
        sql.AppendLine("         NotaEntrada.Dt_Emissao As DtEmissao,")
        sql.AppendLine("         NotaEntrada.Dt_Saida As DtSaida,")
        sql.AppendLine("         NotaEntrada.Vl_Total As VlTotal,")
        ' Several values are constants rather than columns. VlDesconto, VlNaoTributado,
        ' VlCobradoNomeTerceiros, VlBasCalIcms and VlIcms are the literal 0, and VlTotalConsumido
        ' repeats NotaEntrada.Vl_Total, so these result columns do not depend on the note's own
        ' data.
        sql.AppendLine("         0 As VlDesconto,")
        sql.AppendLine("         NotaEntrada.Vl_Total As VlTotalConsumido,")
        sql.AppendLine("         0 As VlNaoTributado,")
        sql.AppendLine("         0 As VlCobradoNomeTerceiros,")
        sql.AppendLine("         NotaEntrada.Vl_OutrasDespesas As VlOutrasDespesas,")
        sql.AppendLine("         0 As VlBasCalIcms,")
        sql.AppendLine("         0 As VlIcms,")
        ' These two columns carry no alias, so the result names them Vl_BasCalIcmsST and
        ' Vl_IcmsST, with underscores unlike the other columns; code that reads the result by name
        ' must use those spellings.
        sql.AppendLine("         NotaEntrada.Vl_BasCalIcmsST,")
        sql.AppendLine("         NotaEntrada.Vl_IcmsST,")
        ' When opcaoTributacao equals PRESUMIDO, VlPis and VlCofins are the literal 0; in any
        ' other case they are summed from the note's items. Each branch ends its last column
        ' without a trailing comma because FROM follows directly, so a column added after the
        ' Select Case needs a comma on the last line of both branches.
        Select Case opcaoTributacao
            Case Enumerador.NoOpcaoTributacaoReceitaFederal.PRESUMIDO
                sql.AppendLine("       0 As VlPis,")
                sql.AppendLine("       0 As VlCofins")
            Case Else
                ' Correlated on company and No_Entrada, this sums each item's PIS rounded to
                ' cents, using the rate from EmpresaUsuaria; a base of 123.45 at 1.65 gives
                ' 2.036925, rounded to 2.04. Items whose product has no GrupoTributacaoPIS row
                ' drop out through the inner join. A note with no matching items yields NULL
                ' rather than 0, because SUM over no rows is NULL.
                sql.AppendLine("       (SELECT  Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2))")
                sql.AppendLine("        FROM    ItemNotaEntrada")
                sql.AppendLine("        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                sql.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                sql.AppendLine("                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
                sql.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
                sql.AppendLine("        WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                sql.AppendLine("        And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlPis,")
                ' COFINS repeats the PIS subquery with Vl_BCCofins and Tx_Cofins, so a base of
                ' 123.45 at 7.6 gives 9.3822, rounded to 9.38. It still joins GrupoTributacaoPIS,
                ' so it takes in the same items as VlPis.
                sql.AppendLine("       (SELECT  Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2))")
                sql.AppendLine("        FROM    ItemNotaEntrada")
                sql.AppendLine("        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                sql.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
                sql.AppendLine("                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
                sql.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
                sql.AppendLine("        WHERE   ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
                sql.AppendLine("        And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada) As VlCofins")
        End Select

        sql.AppendLine("FROM     NotaEntrada")
        sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("            And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        ' No Fornecedor column is selected; the join only keeps notes whose supplier row exists
        ' for the same company.
        sql.AppendLine("         INNER JOIN Fornecedor On Fornecedor.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("            And Fornecedor.Cd_Fornecedor = NotaEntrada.Cd_Fornecedor")
        ' Between is inclusive at both ends. If Dt_Entrega holds a time of day, a delivery after
        ' midnight on @DtFinal falls outside the range when @DtFinal carries no time.
        sql.AppendLine("WHERE    (NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        sql.AppendLine("         And NotaEntrada.Cd_TipoNF = 21)")
        ' Rows come out by emission date and then note number, even though the period filter uses
        ' the delivery date.
        sql.AppendLine("ORDER BY NotaEntrada.Dt_Emissao,")
        sql.AppendLine("         NotaEntrada.No_Nota")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns one row per item of a single entry, with no grouping. Each row holds the CST from
    ''' the product's PIS tax group, the item total, a fixed '03' code, the rounded base and the
    ''' company PIS rate.
    ''' </summary>
    Friend Shared Function _registroSpedD501(No_Entrada As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("")
        sql.AppendLine("Select GrupoTributacaoPIS.No_CstEntrada,")
        ' The apportioned general discount and surcharge adjust the unit price before it is
        ' multiplied by quantity. For example, 3 units at 10.00 with 0.50 discount and 0.20
        ' surcharge give 3 × 9.70 = 29.10.
        sql.AppendLine("       Round(ItemNotaEntrada.Qt_UnidadeItem * (ItemNotaEntrada.Vl_UnitNota - ItemNotaEntrada.Vl_RateioDescontoGeral + ItemNotaEntrada.Vl_RateioAcrescimoGeral),2) As Vl_Total,")
        sql.AppendLine("       '03' As Cd_NaturezaBaseCalculo,")
        sql.AppendLine("       Round(ItemNotaEntrada.Vl_BCPis,2) As Vl_BaseCalculo,")
        sql.AppendLine("       EmpresaUsuaria.Tx_Pis,")
        ' The D500 VlPis subquery applies the rate to the unrounded Vl_BCPis, so when bases carry
        ' more than two decimals, the sum of these rows can differ by a cent from that note-level
        ' figure.
        sql.AppendLine("       Round(Round(ItemNotaEntrada.Vl_BCPis, 2) * EmpresaUsuaria.Tx_Pis / 100, 2) As Vl_Pis")
        sql.AppendLine("FROM   ItemNotaEntrada")
        sql.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("       INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("          And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        ' TipoNF and NotaEntrada supply no columns; these joins only require that the item's entry
        ' and its note type exist for the company.
        sql.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("          And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        sql.AppendLine("       INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("WHERE  ItemNotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("       And ItemNotaEntrada.No_Entrada = @No_Entrada")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Gives the same item rows as _registroSpedD501, but for COFINS. Unlike the other builders it
    ''' is an instance member, so it is called on a SpedFiscalDALSQL object, and the CST still comes
    ''' through GrupoTributacaoPIS.
    ''' </summary>
    Public Function RegistroSpedD505(No_Entrada As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT GrupoTributacaoPIS.No_CstEntrada, ")
        sql.AppendLine("       Round(ItemNotaEntrada.Qt_UnidadeItem * (ItemNotaEntrada.Vl_UnitNota - ItemNotaEntrada.Vl_RateioDescontoGeral + ItemNotaEntrada.Vl_RateioAcrescimoGeral),2) As Vl_Total,")
        sql.AppendLine("       '03' As Cd_NaturezaBaseCalculo,")
        sql.AppendLine("       Round(ItemNotaEntrada.Vl_BCCofins,2) As Vl_BaseCalculo,")
        sql.AppendLine("       EmpresaUsuaria.Tx_Cofins,")
        ' The base is rounded before the rate is applied, so Vl_Cofins is Vl_BaseCalculo times
        ' Tx_Cofins, rounded, as in _registroSpedD501.
        sql.AppendLine("       Round(Round(ItemNotaEntrada.Vl_BCCofins, 2) * EmpresaUsuaria.Tx_Cofins / 100, 2) As Vl_Cofins")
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
        sql.AppendLine("       And ItemNotaEntrada.No_Entrada = @No_Entrada")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Summarizes one entry's items into one row per item CFOP, each holding the total of
    ''' Vl_TotalItem. The situation '090' and every ICMS figure are constants, so only the CFOP and
    ''' the sum vary between rows.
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
        ' This query's entry parameter is @NoEntrada, whereas D501 and D505 use @No_Entrada, so
        ' the caller must bind the name each query expects.
        sql.AppendLine("         And NotaEntrada.No_Entrada = @NoEntrada")
        ' Grouping is by CFOP only, since situation and ICMS rate are output as constants.
        sql.AppendLine("GROUP BY ItemNotaEntrada.Cd_CfopItem")

        Return sql.ToString
    End Function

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

    ''' <summary>
    ''' Pairs the company's ICMS Imposto entry, with its due day and revenue code, with the month's
    ''' amount to pay and related values from ApuracaoICMS.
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
        ' Imposto and ApuracaoICMS both join only on the company, so every Imposto row of type 1
        ' pairs with the month's apuration row; two such tax rows would return two rows with the
        ' same amounts.
        sql.AppendLine("         INNER JOIN ApuracaoICMS On ApuracaoICMS.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE    ApuracaoICMS.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And ApuracaoICMS.No_Ano = @NoAno")
        sql.AppendLine(" And ApuracaoICMS.No_Mes = @NoMes")
        sql.AppendLine("         And Imposto.Cd_TipoImposto = 1") 'Apenas Icms

        Return sql.ToString
    End Function

    Friend Shared Function _registroSpedE210SQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("")
        sql.AppendLine("Select Vl_SaldoCredorSTMesAnterior")
        sql.AppendLine("      ,Vl_DevolucaoST")
        sql.AppendLine("      ,Vl_RessarcimentoST")
        sql.AppendLine("      ,Vl_OutrosCreditosST")
        sql.AppendLine("      ,Vl_AjusteCreditoST")
        sql.AppendLine("      ,Vl_RetidoST")
        sql.AppendLine("      ,Vl_OutrosDebitosST")
        sql.AppendLine("      ,Vl_AjusteDebitoST")
        sql.AppendLine("      ,Vl_SaldoDevedorAnteriorST")
        sql.AppendLine("      ,Vl_DeducoesST")
        sql.AppendLine("      ,Vl_ARecolherST")
        sql.AppendLine("      ,Vl_SaldoCreditoSTTransportar")
        sql.AppendLine("      ,Vl_DebitoRecolherST")
        sql.AppendLine("      ,Ic_Sincronizado")
        sql.AppendLine("From ApuracaoICMSST")
        sql.AppendLine("Where Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' When @DtInicial is the first day of a month, the day before falls in the previous month,
        ' and for the first day of a year it falls in the last month of the previous year. A
        ' @DtInicial later in the month selects its own month instead.
        sql.AppendLine("      And No_Ano = Year(DateAdd(day,-1,@DtInicial))")
        sql.AppendLine("      And No_Mes = Month(DateAdd(day,-1,@DtInicial))")

        Return sql.ToString
    End Function

    Public Function RegistroSpedF550(Cd_PessoaUsuaria As Integer, Dt_Inicial As Date, Dt_Final As Date) As String

        Dim sql As New StringBuilder
        sql.AppendLine("")
        ' Each coupon item's value is quantity times unit price less Vl_AltFinalCupom, rounded to
        ' cents before summing; 2 units at 5.00 less 0.25 give 9.50.
        sql.AppendLine("SELECT   IsNull(Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2),0) As Vl_Total,")
        sql.AppendLine("         ItemCupomFiscal.No_CstPisCofins As No_CstSaida,")
        ' The Case gives the base for CST 1 and 0 for CST 4 to 9. Any other CST yields NULL, which
        ' SUM skips, and IsNull turns an all-NULL group into 0, so such groups report base, PIS
        ' and COFINS as 0 while still counting in Vl_Total.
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
        ' The column types of #F550 are fixed by this SELECT INTO, so Cd_Modelo takes the width of
        ' the literal '2D', and the Ds_ModeloNF values inserted later must fit in it.
        sql.AppendLine("         '2D' As Cd_Modelo,")
        sql.AppendLine("         ItemCupomFiscal.Cd_CFOP As Cd_CFOP")
        ' SELECT INTO fails if #F550 already exists on the connection, so the DROP at the end must
        ' have run before the script executes again in the same session.
        sql.AppendLine("INTO     #F550")
        sql.AppendLine("FROM     EmpresaUsuaria")
        sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria= ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' Vl_BCPis is part of this grouping, so items with different bases form separate rows
        ' here. The final SELECT merges them: two CST 1 items with bases 10 and 20 and the same
        ' CFOP become one row with base 30.
        sql.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
        sql.AppendLine("         ItemCupomFiscal.Vl_BCPis,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        sql.AppendLine("         ItemCupomFiscal.Cd_Cfop")
        sql.AppendLine("")
        ' The insert has no column list, so its select list must keep the order of the SELECT INTO
        ' above: total, CST, base, PIS rate, PIS, COFINS rate, COFINS, model, CFOP.
        sql.AppendLine("INSERT INTO #F550")
        ' Note items use quantity times unit price with no adjustment, rounded per item before
        ' summing.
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
        sql.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Converting Dt_Emissao to Date drops the time, so notes issued at any hour of @DtFinal
        ' fall inside the range.
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        sql.AppendLine("         And NotaSaida.Cd_Operacao IN (10,30)")
        ' Rows whose No_StatusNFe is NULL are also excluded, since NULL IN (2,5) is unknown and
        ' NOT keeps it unknown.
        sql.AppendLine("         And (NOT NotaSaida.No_StatusNFe IN (2,5))")
        sql.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
        sql.AppendLine("         ItemNotaSaida.Vl_BCPis,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        sql.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        sql.AppendLine("         TipoNF.Ds_ModeloNF,")
        sql.AppendLine("         ItemNotaSaida.Cd_CfopItem")
        sql.AppendLine("")
        ' Coupon and note rows that share CST, rates, model and CFOP add up here. Coupon rows
        ' carry model '2D', so they merge only with note rows whose Ds_ModeloNF is '2D'.
        sql.AppendLine("SELECT   SUM(Vl_Total) As Vl_Total,")
        sql.AppendLine("         No_CstSaida,")
        sql.AppendLine("         SUM(Vl_BaseCalculo) As Vl_BaseCalculo,")
        sql.AppendLine("         Tx_Pis,")
        sql.AppendLine("         SUM(Vl_Pis) As Vl_Pis,")
        sql.AppendLine("         Tx_Cofins,")
        sql.AppendLine("         SUM(Vl_Cofins) As Vl_Cofins,")
        sql.AppendLine("         Cd_Modelo,")
        sql.AppendLine("         Cd_Cfop")
        sql.AppendLine("FROM     #F550")
        sql.AppendLine("GROUP BY No_CstSaida,")
        sql.AppendLine("         Tx_Pis,")
        sql.AppendLine("         Tx_Cofins,")
        sql.AppendLine("         Cd_Modelo,")
        sql.AppendLine("         Cd_Cfop")
        sql.AppendLine("")
        sql.AppendLine("DROP TABLE #F550")

        Return sql.ToString
    End Function

    Friend Shared Function _registroSpedH005SQL() As String

        Dim sql As New StringBuilder

        ' The script does not drop the table at its end, so this check removes the copy left by an
        ' earlier run on the same connection before SELECT INTO recreates it.
        sql.AppendLine("If object_id('tempdb..#TempInventarioH005') is not null")
        sql.AppendLine("   drop table #TempInventarioH005")
        sql.AppendLine("SELECT   (SELECT Top 1 ")
        sql.AppendLine("                 Cd_CodBarras ")
        sql.AppendLine("          FROM   EAN13 ")
        sql.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        sql.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        ' Both subqueries take the latest Estoque row whose movement date, without time, is on or
        ' before @DtReferencia. A product with no such row gets 0 quantity and 0 cost through
        ' IsNull.
        sql.AppendLine("         IsNull((SELECT   TOP 1")
        sql.AppendLine("                          Estoque.Qt_EstoqueFinal")
        sql.AppendLine("                 FROM     Estoque")
        sql.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtReferencia")
        sql.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Qt_Estoque,")
        sql.AppendLine("         IsNull((Select   TOP 1")
        sql.AppendLine("                          Estoque.Vl_CustoMedioFinal")
        sql.AppendLine("                 FROM     Estoque")
        sql.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        sql.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtReferencia ")
        sql.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio")
        sql.AppendLine("INTO     #TempInventarioH005")
        sql.AppendLine("FROM     Produto")
        ' The inner joins keep only products that have a GrupoProduto row and whose company has an
        ' EmpresaUsuaria row.
        sql.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And Produto.No_Tipo In (1, 4)")
        sql.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("         Produto.Cd_Unidade,")
        sql.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")
        ' Each product's value is rounded to cents before summing, so 3 units at 2.334 give 7.002,
        ' counted as 7.00. Products with zero or negative stock are left out, and ISNULL yields 0
        ' when none remain.
        sql.AppendLine("Select   ISNULL(Sum(Round(Qt_Estoque * Vl_CustoMedio,2)), 0) As VlTotalEstoque")
        sql.AppendLine("FROM     #TempInventarioH005")
        sql.AppendLine("WHERE    Qt_Estoque > 0")

        Return sql.ToString
    End Function

End Class
