' Builds the SQL text for a series of SPED fiscal records from coupon items, coupons, products and
' the ECF summary map, one shared function per record. Each function appends fixed T-SQL lines to
' a StringBuilder and returns the text without running it, so the caller must bind every
' @-parameter the text names before executing it. Most queries work out an item's value the same
' way, as Qt_Unidade × (Vl_UnitVenda − Vl_AltFinalCupom) rounded to 2 decimals per item, so totals
' from different records add up alike. They share the same key set of user, printer, movement date
' and reduction counter.
Imports System.Text

Partial Friend Class SpedFiscalDALSQL

    Friend Shared Function _registroSpedC410SQL() As String
        Dim instrucao As New StringBuilder

        ' Every function starts the text with an empty line, so the returned SQL opens with a line
        ' break.
        instrucao.AppendLine("")
        ' Each item is rounded to 2 decimals before summing: Qt 3, Vl_UnitVenda 4.99,
        ' Vl_AltFinalCupom 0.50 gives 3 × 4.49 = 13.47. Two items of Qt 0.333 at 1.00 each add
        ' 0.33 + 0.33 = 0.66, where rounding the total would give 0.67.
        instrucao.AppendLine("SELECT Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        ' This branch and the Else both yield 0, so only items whose No_CstPisCofins is 1 add to
        ' the sum. Any other value, NULL included, contributes nothing.
        instrucao.AppendLine("                When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        instrucao.AppendLine("                Else 0")
        instrucao.AppendLine("           End) AS VlVendaTributadaPorPis,")
        ' Same expression as the PIS column, so the two returned values are always equal.
        instrucao.AppendLine("       Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        instrucao.AppendLine("                When ItemCupomFiscal.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        instrucao.AppendLine("                Else 0")
        instrucao.AppendLine("           End) AS VlVendaTributadaPorCofins")
        instrucao.AppendLine("FROM   ItemCupomFiscal")
        ' Items join their coupon on all four key columns (user, printer, emission date, coupon
        ' number), so an item is matched only to the coupon with those exact keys.
        instrucao.AppendLine("       INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                  And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        instrucao.AppendLine("                  And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        instrucao.AppendLine("                  And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        instrucao.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                  And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' Inner joins drop any item whose product or PIS tax group row is missing. Items of a user
        ' with no EmpresaUsuaria row are dropped as well, so those items add nothing to either
        ' sum.
        instrucao.AppendLine("       INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        instrucao.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        instrucao.AppendLine("       And CupomFiscal.No_Impressora = @NoImpressora")
        ' Coupons are picked by movement date and reduction counter, while the join uses emission
        ' date. Items therefore follow their coupon into the reduction whatever their own
        ' Dt_Emissao.
        instrucao.AppendLine("       And CupomFiscal.Dt_Movimento = @DtMovimento")
        instrucao.AppendLine("       And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        instrucao.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        instrucao.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")

        Return instrucao.ToString
    End Function

    ''' <summary>
    ''' Reads the summary map row or rows for one reduction together with the 20 rate slots (type,
    ''' value, rate per slot T01 to T20). The ICMS/ISS split values come from ReducaoZ. Needs the
    ''' same four parameters as the C410 query.
    ''' </summary>
    Friend Shared Function _registroSpedC420SQL() As String
        Dim instrucao As New StringBuilder

        instrucao.AppendLine("")
        ' Aliases drop the underscores of the column names, and callers read the result by these
        ' alias names, so renaming an alias changes what they must look up.
        instrucao.AppendLine("SELECT MapaResumoECF.Dt_Movimento as  DtMovimento  ")
        instrucao.AppendLine("      ,MapaResumoECF.No_Impressora as NoImpressora ")
        instrucao.AppendLine("      ,MapaResumoECF.Qt_ContReducoes       as QtContReducoes      ")
        instrucao.AppendLine("      ,MapaResumoECF.Qt_ContOperacoes      as QtContOperacoes     ")
        instrucao.AppendLine("      ,MapaResumoECF.No_CupomFiscalInicial as NoCupomFiscalInicial")
        instrucao.AppendLine("      ,MapaResumoECF.No_CupomFiscalFinal   as NoCupomFiscalFinal  ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_GTotalFinal        as VlGTotalFinal       ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_GTotalInicial      as VlGTotalInicial     ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_Cancelamentos      as VlCancelamentos     ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_Descontos          as VlDescontos         ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_Servicos           as VlServicos          ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_SubTrib            as VlSubTrib           ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_Isentas            as VlIsentas           ")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_NaoIncidencia      as VlNaoIncidencia     ")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T01 as TpT01")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T01 as VlT01")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T01 as AlT01")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T02 as TpT02")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T02 as VlT02")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T02 as AlT02")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T03 as TpT03")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T03 as VlT03")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T03 as AlT03")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T04 as TpT04")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T04 as VlT04")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T04 as AlT04")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T05 as TpT05")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T05 as VlT05")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T05 as AlT05")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T06 as TpT06")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T06 as VlT06")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T06 as AlT06")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T07 as TpT07")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T07 as VlT07")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T07 as AlT07")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T08 as TpT08")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T08 as VlT08")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T08 as AlT08")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T09 as TpT09")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T09 as VlT09")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T09 as AlT09")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T10 as TpT10")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T10 as VlT10")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T10 as AlT10")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T11 as TpT11")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T11 as VlT11")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T11 as AlT11")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T12 as TpT12")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T12 as VlT12")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T12 as AlT12")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T13 as TpT13")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T13 as VlT13")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T13 as AlT13")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T14 as TpT14")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T14 as VlT14")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T14 as AlT14")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T15 as TpT15")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T15 as VlT15")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T15 as AlT15")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T16 as TpT16")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T16 as VlT16")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T16 as AlT16")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T17 as TpT17")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T17 as VlT17")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T17 as AlT17")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T18 as TpT18")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T18 as VlT18")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T18 as AlT18")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T19 as TpT19")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T19 as VlT19")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T19 as AlT19")
        instrucao.AppendLine("      ,MapaResumoECF.Tp_T20 as TpT20")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_T20 as VlT20")
        instrucao.AppendLine("      ,MapaResumoECF.Al_T20 as AlT20")
        instrucao.AppendLine("      ,MapaResumoECF.Vl_Acrescimos as VlAcrescimos")
        instrucao.AppendLine("      ,MapaResumoECF.No_ContadorReinicioDeOperacao as NoContadorReinicioDeOperacao")
        instrucao.AppendLine("      ,MapaResumoECF.Dt_EmissaoReducaoZ as DtEmissaoReducaoZ")
        instrucao.AppendLine("      ,MapaResumoECF.No_OrdemUsuario as NoOrdemUsuario")
        ' T-SQL IsNull falls back to the map's own totals when no ReducaoZ row matched or the
        ' ReducaoZ value is NULL. The map totals are then reported entirely as ICMS.
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_IsentasICMS, MapaResumoECF.Vl_Isentas) As VlIsentasICMS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_NaoIncidenciaICMS, MapaResumoECF.Vl_NaoIncidencia) As VlNaoIncidenciaICMS ")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_SubTribICMS, MapaResumoECF.Vl_SubTrib) As VlSubTribICMS")
        ' ISS fields have no map counterpart, so a missing ReducaoZ value becomes 0 here.
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_IsentasISS, 0) As VlIsentasISS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_NaoIncidenciaISS, 0) As VlNaoIncidenciaISS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_SubTribISS, 0) As VlSubTribISS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_DescontosICMS, MapaResumoECF.Vl_Descontos) As VlDescontosICMS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_DescontosISS, 0) As VlDescontosISS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_AcrescimosICMS, MapaResumoECF.Vl_Acrescimos) As VlAcrescimosICMS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_AcrescimosISS, 0) As VlAcrescimosISS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_CancelamentosICMS, MapaResumoECF.Vl_Cancelamentos) As VlCancelamentosICMS")
        instrucao.AppendLine("      ,IsNull(ReducaoZ.Vl_CancelamentosISS, 0) As VlCancelamentosISS")
        instrucao.AppendLine("FROM   MapaResumoECF")
        ' LEFT JOIN keeps the map row even with no ReducaoZ row. If several ReducaoZ rows match
        ' the four keys, the map row is repeated once per match.
        instrucao.AppendLine("       LEFT JOIN ReducaoZ On ReducaoZ.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        instrucao.AppendLine("                 And ReducaoZ.No_Impressora = MapaResumoECF.No_Impressora")
        instrucao.AppendLine("                 And ReducaoZ.Dt_Movimento = MapaResumoECF.Dt_Movimento")
        ' The ReducaoZ counter column is matched to the map's Qt_ContReducoes, so both tables must
        ' count reductions the same way for the join to find a row.
        instrucao.AppendLine("                 And ReducaoZ.No_ContadorReducaoZ = MapaResumoECF.Qt_ContReducoes")
        instrucao.AppendLine("WHERE  MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        instrucao.AppendLine("       And MapaResumoECF.No_Impressora = @NoImpressora")
        instrucao.AppendLine(" And MapaResumoECF.Dt_Movimento = @DtMovimento")
        instrucao.AppendLine(" And MapaResumoECF.Qt_ContReducoes = @QtContReducoes")

        Return instrucao.ToString
    End Function

    Friend Shared Function _registroSpedC425SQL(ByVal NoSitTributaria As Integer) As String
        Dim instrucao As New StringBuilder

        instrucao.AppendLine("")
        instrucao.AppendLine("SELECT   ItemCupomFiscal.Cd_Produto as CdProduto,")
        instrucao.AppendLine("         Produto.Nm_Produto as NmProduto,")
        instrucao.AppendLine("         Sum(ItemCupomFiscal.Qt_Unidade) As SomaDeQtUnidade,")
        instrucao.AppendLine("         Produto.Cd_Unidade as CdUnidade,")
        ' VlVenda counts every item regardless of No_CstPisCofins. The two columns below count
        ' only items whose No_CstPisCofins is 1.
        instrucao.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)) As VlVenda,")
        instrucao.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        instrucao.AppendLine("                  Else 0")
        instrucao.AppendLine("             End) AS VlVendaTributadaPorPis,")
        instrucao.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        instrucao.AppendLine("                  Else 0")
        instrucao.AppendLine("             End) AS VlVendaTributadaPorCofins")
        instrucao.AppendLine("FROM     ItemCupomFiscal")
        instrucao.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        instrucao.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        instrucao.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        instrucao.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        instrucao.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        instrucao.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instrucao.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        instrucao.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        instrucao.AppendLine("         And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        ' When the argument compares equal to "000", both the '000' and '020' situations are
        ' written into the SQL as literals. @NoSitTributaria is then absent from the text.
        If NoSitTributaria = "000" Then
            instrucao.AppendLine("         And (ItemCupomFiscal.No_SitTributaria = '000' Or ItemCupomFiscal.No_SitTributaria = '020')")
        Else
            ' In this branch the situation comes from the bound parameter, not from the
            ' NoSitTributaria argument itself.
            instrucao.AppendLine("         And ItemCupomFiscal.No_SitTributaria = @NoSitTributaria")

        End If
        instrucao.AppendLine("         And ItemCupomFiscal.Tx_Icms = @TxIcms")
        instrucao.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        instrucao.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' Products whose No_Tipo is 2 are left out of this record only; the C410 totals still
        ' include them.
        instrucao.AppendLine("         And Produto.No_Tipo <> 2")
        instrucao.AppendLine("GROUP BY ItemCupomFiscal.Cd_Produto,")
        instrucao.AppendLine("         Produto.Nm_Produto,")
        instrucao.AppendLine("         Produto.Cd_Unidade")
        ' Sorts by the second selected column, NmProduto; adding or moving a column ahead of it
        ' changes the sort.
        instrucao.AppendLine("ORDER BY 2")

        Return instrucao.ToString
    End Function

    ''' <summary>
    ''' Returns one row per coupon in the reduction with the buyer's document and name and the
    ''' coupon's item totals. Needs the four reduction parameters.
    ''' </summary>
    Friend Shared Function _registroSpedC460SQL() As String
        Dim instrucao As New StringBuilder

        instrucao.AppendLine("")
        instrucao.AppendLine("SELECT   ItemCupomFiscal.No_CupomFiscal as NoCupomFiscal,")
        instrucao.AppendLine("         CupomFiscal.Dt_Emissao as DtEmissao,")
        ' There is no filter on CupomFiscal.Ic_Excluido here, unlike the C410 query. Flagged
        ' coupons are therefore still returned, and their flag is passed out in this column for
        ' the caller to act on.
        instrucao.AppendLine("         CupomFiscal.Ic_Excluido as IcExcluido,")
        ' When the coupon has no client or no matching Pessoa row, IsNull turns the missing
        ' document and name into empty strings instead of NULL.
        instrucao.AppendLine("         IsNull(Pessoa.Cd_CgcCpf,'') As CdCgcCpf,")
        instrucao.AppendLine("         IsNull(Pessoa.Nm_Pessoa,'') As NmPessoa,")
        instrucao.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)) As VlVenda,")
        instrucao.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        instrucao.AppendLine("                  Else 0")
        instrucao.AppendLine("             End) AS VlVendaTributadaPorPis,")
        instrucao.AppendLine("         Sum(Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)")
        instrucao.AppendLine("                  Else 0")
        instrucao.AppendLine("             End) AS VlVendaTributadaPorCofins")
        instrucao.AppendLine("FROM     ItemCupomFiscal")
        instrucao.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        instrucao.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        instrucao.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        instrucao.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        instrucao.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        instrucao.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        ' LEFT JOIN keeps coupons without a client; it joins on Cd_Pessoa alone, without the user
        ' key.
        instrucao.AppendLine("         LEFT JOIN Pessoa On Pessoa.Cd_Pessoa = CupomFiscal.Cd_Cliente")
        instrucao.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        instrucao.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        instrucao.AppendLine(" And CupomFiscal.Dt_Movimento = @DtMovimento")
        instrucao.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        ' Only deleted items are left out. A coupon whose every item is flagged produces no group
        ' and so does not appear.
        instrucao.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' Grouping keeps the raw Pessoa columns; rows without a client group together under NULL
        ' while the select shows them as ''.
        instrucao.AppendLine("GROUP BY ItemCupomFiscal.No_CupomFiscal,")
        instrucao.AppendLine("         CupomFiscal.Dt_Emissao,")
        instrucao.AppendLine("         CupomFiscal.Ic_Excluido,")
        instrucao.AppendLine("         Pessoa.Cd_CgcCpf,")
        instrucao.AppendLine("         Pessoa.Nm_Pessoa")

        Return instrucao.ToString
    End Function

    Friend Shared Function _registroSpedC470SQL() As String
        Dim instrucao As New StringBuilder

        instrucao.AppendLine("")
        instrucao.AppendLine("SELECT   ItemCupomFiscal.Cd_Produto as CdProduto,")
        ' The quantity returned is Qt_UnidadeECF, while VlTotal and the tax values below are
        ' computed from Qt_Unidade.
        instrucao.AppendLine("         ItemCupomFiscal.Qt_UnidadeECF as QtUnidadeECF,")
        instrucao.AppendLine("         Produto.Cd_Unidade as CdUnidade,")
        instrucao.AppendLine("         Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) As VlTotal,")
        instrucao.AppendLine("         ItemCupomFiscal.No_SitTributaria as NoSitTributaria,")
        instrucao.AppendLine("         ItemCupomFiscal.Cd_CFOP as CdCfop,")
        instrucao.AppendLine("         ItemCupomFiscal.Tx_Icms as TxIcms,")
        ' Tax here is the item total (VlTotal) × rate / 100, rounded to 2 decimals. With Qt 2,
        ' unit price 10.00 and Tx_PIS 1.65, that is 0.33. With Tx_Cofins 7.6, it is 1.52. Items
        ' with CST other than 1 get 0.
        instrucao.AppendLine("         Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) * EmpresaUsuaria.Tx_PIS / 100,2)")
        instrucao.AppendLine("                  Else 0")
        instrucao.AppendLine("         End As VlPis,")
        instrucao.AppendLine("         Case When ItemCupomFiscal.No_CstPisCofins = 1 Then Round(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2) * EmpresaUsuaria.Tx_Cofins / 100,2)")
        instrucao.AppendLine("                  Else 0")
        instrucao.AppendLine("         End As VlCofins")
        instrucao.AppendLine("FROM     ItemCupomFiscal")
        ' The PIS and COFINS rates come from EmpresaUsuaria per user, so every item of the user is
        ' taxed at the same rates.
        instrucao.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        instrucao.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' CupomFiscal is not joined, so the coupon's own Ic_Excluido flag and reduction counter
        ' play no part here. Only the item keys and item flag filter the rows.
        instrucao.AppendLine("WHERE    ItemCupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        instrucao.AppendLine("         And ItemCupomFiscal.No_Impressora = @NoImpressora")
        instrucao.AppendLine(" And ItemCupomFiscal.No_CupomFiscal = @NoCupomFiscal")
        instrucao.AppendLine("         And ItemCupomFiscal.Dt_Emissao = @DtEmissao")
        instrucao.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")

        Return instrucao.ToString
    End Function
    ''' <summary>
    ''' Groups the reduction's unflagged items by No_CstPisCofins and product, returning the line
    ''' total and the summed Vl_BCPis base. Needs the four reduction parameters.
    ''' </summary>
    Friend Shared Function RegistroSpedC481() As String
        Dim instrucao As New StringBuilder

        instrucao.AppendLine("")
        instrucao.AppendLine("SELECT   ItemCupomFiscal.No_CstPisCofins As No_CstSaida,")
        instrucao.AppendLine("         ItemCupomFiscal.Cd_Produto,")
        ' Line totals are rounded per item, summed, then rounded again. Qt 2 at 1.255 gives
        ' Round(2.51, 2) = 2.51 per item, so two such items give 5.02.
        instrucao.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As Vl_Total,")
        ' A NULL base counts as 0, so a group whose items all lack Vl_BCPis returns 0 rather than
        ' NULL.
        instrucao.AppendLine("         Round(Sum(IsNull(ItemCupomFiscal.Vl_BCPis, 0)),2) As Vl_BaseCalculo")
        instrucao.AppendLine("FROM     ItemCupomFiscal")
        instrucao.AppendLine("         INNER JOIN CupomFiscal ON ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        instrucao.AppendLine("                    And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        instrucao.AppendLine("                    And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        instrucao.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        ' Unlike the C485 query, this one does not join EmpresaUsuaria, so items of a user without
        ' that row are still counted here.
        instrucao.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        instrucao.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instrucao.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        instrucao.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        instrucao.AppendLine("         And CupomFiscal.Dt_Movimento = @DtMovimento")
        instrucao.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        instrucao.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        ' A product sold under two different No_CstPisCofins values in the same reduction yields
        ' two rows.
        instrucao.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
        instrucao.AppendLine("         ItemCupomFiscal.Cd_Produto")

        Return instrucao.ToString
    End Function

    ''' <summary>
    ''' Same grouping and line totals as the C481 query, but the base is summed from Vl_BCCofins.
    ''' Needs the four reduction parameters.
    ''' </summary>
    Friend Shared Function RegistroSpedC485() As String
        Dim instrucao As New StringBuilder

        instrucao.AppendLine("")
        instrucao.AppendLine("SELECT   ItemCupomFiscal.No_CstPisCofins As No_CstSaida,")
        instrucao.AppendLine("         ItemCupomFiscal.Cd_Produto,")
        instrucao.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As Vl_Total,")
        ' A NULL base counts as 0, so a group whose items all lack Vl_BCCofins returns 0 rather
        ' than NULL.
        instrucao.AppendLine("         Round(Sum(IsNull(ItemCupomFiscal.Vl_BCCofins, 0)),2) As Vl_BaseCalculo")
        instrucao.AppendLine("FROM     ItemCupomFiscal")
        instrucao.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        instrucao.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        instrucao.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        instrucao.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        instrucao.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' This inner join drops items of a user without an EmpresaUsuaria row, which the C481
        ' query keeps. The two results can therefore differ in rows for such data.
        instrucao.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        instrucao.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        instrucao.AppendLine("         And CupomFiscal.No_Impressora = @NoImpressora")
        instrucao.AppendLine(" And CupomFiscal.Dt_Movimento = @DtMovimento")
        instrucao.AppendLine(" And CupomFiscal.Qt_ContReducoes = @QtContReducoes")
        instrucao.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        instrucao.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        instrucao.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
        instrucao.AppendLine("         ItemCupomFiscal.Cd_Produto")

        Return instrucao.ToString
    End Function

End Class
