' Builds the SQL text for the C380 to C425 record queries; each shared function only assembles and
' returns a string, and running it and binding its parameters is left to the caller. The texts use
' named parameters such as @CdPessoaUsuaria, @DtInicio, @DtFinal, @NoImpressora, @DtMovimento,
' @QtContReducoes, @TxIcms and sometimes @NoSitTributaria, and the caller must bind every one a
' given text names. The C400 query yields printers, and its NoImpressora value fits the
' @NoImpressora filter of the C405 query. The C405 rows carry DtMovimento and QtContReducoes,
' which match the C410, C420 and C425 filters.
Imports Npgsql
Imports BriviLio.Valor.Comum

Partial Friend Class SpedCofinsDALSQL

#Region "Registro C380"

    ''' <summary>
    ''' Returns one summary row per Ds_ModeloNF for the outgoing notes of one company in a date
    ''' range, restricted to Cd_TipoNF 102 and excluding Cd_Operacao 91. Because of GROUP BY, a
    ''' period with no matching notes gives zero rows, not a row of nulls.
    ''' </summary>
    Friend Shared Function _registroSpedC380SQL() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT   TipoNF.Ds_ModeloNF,")
        ' The min and max of the date and of the note number are taken independently, so the first
        ' note number need not belong to the earliest date.
        sql.AppendLine("         Min(NotaSaida.Dt_Emissao) As Dt_Inicial,")
        sql.AppendLine("         Max(NotaSaida.Dt_Emissao) As Dt_Final,")
        sql.AppendLine("         Min(NotaSaida.No_Nota) As No_NotaInicial,")
        sql.AppendLine("         Max(NotaSaida.No_Nota) As No_NotaFinal,")
        ' Notes whose No_StatusNFe is 2 or 5 add 0 here but still count in the date and number
        ' ranges above.
        sql.AppendLine("         SUM(Case When NotaSaida.No_StatusNFe NOT IN (2,5) Then NotaSaida.Vl_TotalLiquido")
        sql.AppendLine("          Else 0")
        sql.AppendLine("             End) As Vl_Total,")
        ' This sum is independent of the status test above, so a note with Ic_Cancelada nonzero
        ' and a status other than 2 or 5 is added to both Vl_Total and Vl_TotalCancelado.
        sql.AppendLine("         SUM(Case When NotaSaida.Ic_Cancelada <> 0 Then NotaSaida.Vl_TotalLiquido")
        sql.AppendLine("          Else 0")
        sql.AppendLine("             End) As Vl_TotalCancelado")
        sql.AppendLine("FROM     NotaSaida")
        ' This join adds no columns; it only drops notes whose Cd_PessoaUsuaria has no
        ' EmpresaUsuaria row.
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting to Date drops the time part, so the inclusive range covers the whole last
        ' day; a note issued at 23:30 on @DtFinal is still counted.
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        sql.AppendLine("         And TipoNF.Cd_TipoNF = 102")
        sql.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
        sql.AppendLine("GROUP BY TipoNF.Ds_ModeloNF")

        Return sql.ToString

    End Function


    ''' <summary>
    ''' Returns one row per CST and product for the items of qualifying outgoing notes, using the
    ''' same note filters as the C380 query plus the exclusion of No_StatusNFe 2 and 5. Totals are
    ''' computed per item and then summed.
    ''' </summary>
    Friend Shared Function _registroSpedC381SQL() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As No_CstSaida,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        ' Each item is rounded to two decimals before summing, so 3 × 2.335 is taken as the
        ' rounded item value and not carried with three decimals into the sum.
        sql.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) As Vl_Total,")
        ' The CASE has no Else, so a CST outside 1 and the listed codes yields NULL, which SUM
        ' skips; a group made only of such items gets a NULL Vl_BaseCalculo rather than 0.
        sql.AppendLine("         Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)")
        sql.AppendLine("          When ItemNotaSaida.No_CstPisCofins IN(4,5,6,7,8,9,49) Then 0")
        sql.AppendLine("             End) As Vl_BaseCalculo")
        sql.AppendLine("FROM     ItemNotaSaida")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("            And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' No column from GrupoTributacaoPIS is selected; the inner join only removes items whose
        ' product has no matching tax group row.
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        sql.AppendLine("         And TipoNF.Cd_TipoNF = 102")
        sql.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
        sql.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (2,5)")
        sql.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Builds exactly the same text as the C381 query, so a change made to one is not seen by the
    ''' other.
    ''' </summary>
    Friend Shared Function _registroSpedC385SQL() As String

        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As No_CstSaida,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) As Vl_Total,")
        sql.AppendLine("         Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)")
        sql.AppendLine("          When ItemNotaSaida.No_CstPisCofins IN(4,5,6,7,8,9,49) Then 0")
        sql.AppendLine("             End) As Vl_BaseCalculo")
        sql.AppendLine("FROM     ItemNotaSaida")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("            And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        sql.AppendLine("         And TipoNF.Cd_TipoNF = 102")
        sql.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
        sql.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (2,5)")
        sql.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto")

        Return sql.ToString

    End Function

#End Region

#Region "Registro C400"

    ''' <summary>
    ''' Returns each printer of the company that has at least one summary map day in the range, with
    ''' its serial number and model description.
    ''' </summary>
    Friend Shared Function _registroSpedC400SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        ' The join to MapaResumoECF gives one row per movement day of a printer, and DISTINCT
        ' collapses these to one row per printer, serial and model.
        sql.AppendLine("SELECT   Distinct")
        sql.AppendLine("         ECF.No_Serie as NoSerie,")
        sql.AppendLine("         ECF.No_Impressora as NoImpressora,")
        sql.AppendLine("         ModeloECF.Ds_ModeloECF as DsModeloECF")
        sql.AppendLine("FROM     ECF")
        sql.AppendLine("         INNER JOIN ModeloECF ON ModeloECF.Cd_ModeloECF = ECF.Cd_ModeloECF")
        sql.AppendLine("         INNER JOIN MapaResumoECF On MapaResumoECF.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        sql.AppendLine("                    And MapaResumoECF.No_Impressora = ECF.No_Impressora")
        sql.AppendLine("WHERE    ECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Dt_Movimento is compared without a Date conversion, unlike the note queries, so any time
        ' part it holds takes part in the range test.
        sql.AppendLine("         And MapaResumoECF.Dt_Movimento Between  @DtInicio And @DtFinal")
        sql.AppendLine("ORDER BY ECF.No_Impressora")

        Return sql.ToString

    End Function

#End Region

#Region "Registro C405"

    ''' <summary>
    ''' Returns one row per movement day for one printer in the range, ordered by date, with gross
    ''' and net sales derived from the grand-total counters.
    ''' </summary>
    Friend Shared Function _registroSpedC405SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   MapaResumoECF.Dt_Movimento as DtMovimento ,")
        sql.AppendLine("         MapaResumoECF.No_Impressora as NoImpressora ,")
        sql.AppendLine("         MapaResumoECF.No_ContadorReinicioDeOperacao as NoContadorReinicioDeOperacao ,")
        sql.AppendLine("         MapaResumoECF.Qt_ContReducoes as QtContReducoes ,")
        sql.AppendLine("         MapaResumoECF.No_CupomFiscalFinal as NoCupomFiscalFinal,")
        sql.AppendLine("         MapaResumoECF.Vl_GTotalFinal as VlGTotalFinal,")
        ' Gross sale is the grand-total difference: with Vl_GTotalInicial 1000 and Vl_GTotalFinal
        ' 1500 it is 500.
        sql.AppendLine("         MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial As VlVendaBruta,")
        ' Net sale also subtracts cancellations and discounts: continuing the example with 20 and
        ' 30, it is 500 − 20 − 30 = 450.
        sql.AppendLine("         MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial - MapaResumoECF.Vl_Cancelamentos - MapaResumoECF.Vl_Descontos As VlVendaLiquida,")
        ' When no ReducaoZ row matches, the left join leaves Qt_ContOperacoes NULL and the final
        ' coupon number plus 3 is used instead, so a final coupon 120 gives 123.
        sql.AppendLine("         IsNull(ReducaoZ.Qt_ContOperacoes,MapaResumoECF.No_CupomFiscalFinal + 3) As QtContOperacoes")
        sql.AppendLine("FROM     MapaResumoECF")
        ' The left join keeps days that have no ReducaoZ row; it matches on company, printer and
        ' date only, without a reduction counter.
        sql.AppendLine("         LEFT JOIN ReducaoZ On ReducaoZ.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        sql.AppendLine("                 And ReducaoZ.No_Impressora = MapaResumoECF.No_Impressora")
        sql.AppendLine("                 And ReducaoZ.Dt_Movimento = MapaResumoECF.Dt_Movimento")
        sql.AppendLine("WHERE    MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And MapaResumoECF.No_Impressora = @NoImpressora")
        sql.AppendLine(" And MapaResumoECF.Dt_Movimento Between  @DtInicio And @DtFinal")
        ' Days whose net sale, computed as in VlVendaLiquida, is zero or negative are dropped, so
        ' a day with 450 stays and a day with 0 does not.
        sql.AppendLine("         And (MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial - MapaResumoECF.Vl_Cancelamentos - MapaResumoECF.Vl_Descontos > 0)")
        sql.AppendLine("ORDER BY MapaResumoECF.Dt_Movimento")

        Return sql.ToString

    End Function

#End Region

#Region "Registro C410"

    ''' <summary>
    ''' Returns one row with the PIS and COFINS taxed sales of the non-excluded coupons of one
    ''' movement date and reduction count. The two columns use the same expression and always hold
    ''' the same value.
    ''' </summary>
    Friend Shared Function _registroSpedC410SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        ' Each item is valued at quantity times unit price less Vl_AltFinalCupom, rounded to two
        ' decimals; 2 × (10.00 − 0.50) gives 19.00.
        sql.AppendLine("SELECT Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        ' Both this branch and Else give 0, so any CST other than 1 adds nothing; with no matching
        ' items at all, the aggregate still returns one row whose sums are NULL.
        sql.AppendLine("                When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("                Else 0")
        sql.AppendLine("           End) AS VlVendaTributadaPorPis,")
        sql.AppendLine("       Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        sql.AppendLine("                When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("                Else 0")
        sql.AppendLine("           End) AS VlVendaTributadaPorCofins")
        sql.AppendLine("FROM   ItemCupomFiscal")
        sql.AppendLine("       INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sql.AppendLine("       INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        ' The filter binds @CdPessoaUsuaria, @DtMovimento and @QtContReducoes; this text has no
        ' printer parameter.
        sql.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("       And CupomFiscal.Dt_Movimento = @DtMovimento")
        sql.AppendLine("       And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        ' Excluded coupons and excluded items are both filtered out, so an item survives only when
        ' it and its coupon both have Ic_Excluido 0.
        sql.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")

        Return sql.ToString

    End Function

#End Region

#Region "Registro C420"

    ''' <summary>
    ''' Returns the summary map row of one printer, date and reduction count, with its counters,
    ''' totals and twenty rate slots, filling the ICMS and ISS breakdowns from ReducaoZ when a match
    ''' exists.
    ''' </summary>
    Friend Shared Function _registroSpedC420SQL() As String

        Dim sql As New System.Text.StringBuilder


        sql.AppendLine("")
        sql.AppendLine("SELECT MapaResumoECF.Dt_Movimento as  DtMovimento  ")
        sql.AppendLine("      ,MapaResumoECF.No_Impressora as NoImpressora ")
        sql.AppendLine("      ,MapaResumoECF.Qt_ContReducoes       as QtContReducoes      ")
        sql.AppendLine("      ,MapaResumoECF.Qt_ContOperacoes      as QtContOperacoes     ")
        sql.AppendLine("      ,MapaResumoECF.No_CupomFiscalInicial as NoCupomFiscalInicial")
        sql.AppendLine("      ,MapaResumoECF.No_CupomFiscalFinal   as NoCupomFiscalFinal  ")
        sql.AppendLine("      ,MapaResumoECF.Vl_GTotalFinal        as VlGTotalFinal       ")
        sql.AppendLine("      ,MapaResumoECF.Vl_GTotalInicial      as VlGTotalInicial     ")
        sql.AppendLine("      ,MapaResumoECF.Vl_Cancelamentos      as VlCancelamentos     ")
        sql.AppendLine("      ,MapaResumoECF.Vl_Descontos          as VlDescontos         ")
        sql.AppendLine("      ,MapaResumoECF.Vl_Servicos           as VlServicos          ")
        sql.AppendLine("      ,MapaResumoECF.Vl_SubTrib            as VlSubTrib           ")
        sql.AppendLine("      ,MapaResumoECF.Vl_Isentas            as VlIsentas           ")
        sql.AppendLine("      ,MapaResumoECF.Vl_NaoIncidencia      as VlNaoIncidencia     ")
        ' The twenty Tp, Vl and Al triplets, T01 to T20, are passed through unchanged under names
        ' without the underscore.
        sql.AppendLine("      ,MapaResumoECF.Tp_T01 as TpT01")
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
        sql.AppendLine("      ,MapaResumoECF.Vl_Acrescimos as VlAcrescimos")
        sql.AppendLine("      ,MapaResumoECF.No_ContadorReinicioDeOperacao as NoContadorReinicioDeOperacao")
        sql.AppendLine("      ,MapaResumoECF.Dt_EmissaoReducaoZ as DtEmissaoReducaoZ")
        sql.AppendLine("      ,MapaResumoECF.No_OrdemUsuario as NoOrdemUsuario")
        ' The ICMS columns fall back to the matching MapaResumoECF total when ReducaoZ has no row
        ' or a NULL value, so they are never left NULL by a missing ReducaoZ row alone.
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_IsentasICMS, MapaResumoECF.Vl_Isentas) As VlIsentasICMS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_NaoIncidenciaICMS, MapaResumoECF.Vl_NaoIncidencia) As VlNaoIncidenciaICMS ")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_SubTribICMS, MapaResumoECF.Vl_SubTrib) As VlSubTribICMS")
        ' The ISS columns have no map total to fall back on and become 0 when ReducaoZ gives NULL.
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_IsentasISS, 0) As VlIsentasISS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_NaoIncidenciaISS, 0) As VlNaoIncidenciaISS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_SubTribISS, 0) As VlSubTribISS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_DescontosICMS, MapaResumoECF.Vl_Descontos) As VlDescontosICMS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_DescontosISS, 0) As VlDescontosISS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_AcrescimosICMS, MapaResumoECF.Vl_Acrescimos) As VlAcrescimosICMS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_AcrescimosISS, 0) As VlAcrescimosISS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_CancelamentosICMS, MapaResumoECF.Vl_Cancelamentos) As VlCancelamentosICMS")
        sql.AppendLine("      ,IsNull(ReducaoZ.Vl_CancelamentosISS, 0) As VlCancelamentosISS")
        sql.AppendLine("FROM   MapaResumoECF")
        sql.AppendLine("       LEFT JOIN ReducaoZ On ReducaoZ.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        sql.AppendLine("                 And ReducaoZ.No_Impressora = MapaResumoECF.No_Impressora")
        sql.AppendLine("                 And ReducaoZ.Dt_Movimento = MapaResumoECF.Dt_Movimento")
        ' Unlike the C405 join, this one also matches the reduction counter, so a ReducaoZ row
        ' with a different No_ContadorReducaoZ on the same day is not used.
        sql.AppendLine("                 And ReducaoZ.No_ContadorReducaoZ = MapaResumoECF.Qt_ContReducoes")
        sql.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("       And MapaResumoECF.No_Impressora = @NoImpressora")
        sql.AppendLine(" And MapaResumoECF.Dt_Movimento = @DtMovimento")
        sql.AppendLine(" And MapaResumoECF.Qt_ContReducoes = @QtContReducoes")

        Return sql.ToString


    End Function

#End Region

#Region "Registro C425"

    ''' <summary>
    ''' Returns one row per product for the non-excluded coupon items of one printer, date,
    ''' reduction count, situation and ICMS rate, excluding products with No_Tipo 2, with quantity,
    ''' sale value and PIS and COFINS taxed values.
    ''' </summary>
    Friend Shared Function _registroSpedC425SQL(NoSitTributaria As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemCupomFiscal.Cd_Produto as CdProduto,")
        sql.AppendLine("         Produto.Nm_Produto as NmProduto,")
        sql.AppendLine("         Sum(ItemCupomFiscal.Qt_Unidade) As SomaDeQtUnidade,")
        sql.AppendLine("         Produto.Cd_Unidade as CdUnidade,")
        ' VlVenda sums every item regardless of CST, each rounded to two decimals after
        ' subtracting Vl_AltFinalCupom from the unit price.
        sql.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)) As VlVenda,")
        ' With no Else, a CST outside 1 and 4 to 9 gives NULL and is skipped by SUM, so a product
        ' sold only under such CSTs gets NULL taxed values while its VlVenda is still filled.
        sql.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        sql.AppendLine("         When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) Then 0")
        sql.AppendLine("              End) AS VlVendaTributadaPorPis,")
        sql.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        sql.AppendLine("         When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) Then 0")
        sql.AppendLine("              End) AS VlVendaTributadaPorCofins")
        sql.AppendLine("FROM     ItemCupomFiscal")
        sql.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        sql.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        sql.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        sql.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        sql.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        sql.AppendLine("         And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        ' The Integer argument is compared with the string "000", which converts to 0, so passing
        ' 0 selects items with situation '000' or '020' and the text does not mention
        ' @NoSitTributaria.
        If NoSitTributaria = "000" Then
            sql.AppendLine("         And (ItemCupomFiscal.No_SitTributaria = '000' Or ItemCupomFiscal.No_SitTributaria = '020')")
        Else
            ' For any other value the text uses @NoSitTributaria, so the caller must bind that
            ' parameter in this case and must not rely on the argument value being written into
            ' the SQL.
            sql.AppendLine("         And ItemCupomFiscal.No_SitTributaria = @NoSitTributaria")
        End If
        ' @TxIcms is required in both branches.
        sql.AppendLine("         And ItemCupomFiscal.Tx_Icms = @TxIcms")
        sql.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        sql.AppendLine("         And Produto.No_Tipo <> 2")
        sql.AppendLine("GROUP BY ItemCupomFiscal.Cd_Produto,")
        sql.AppendLine("         Produto.Nm_Produto,")
        sql.AppendLine("         Produto.Cd_Unidade")
        ' Sorts by the second selected column, Produto.Nm_Produto, so adding or reordering select
        ' columns changes the sort order.
        sql.AppendLine("ORDER BY 2")

        Return sql.ToString

    End Function

#End Region

End Class
