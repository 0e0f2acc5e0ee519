' Builds the SQL text for the C170, C171, C175, C176, C180, C181, C185 and C190 record queries,
' one Shared function per record, each returning a string the caller must execute with its own
' named parameters. Every query is scoped by @CdPessoaUsuaria. C170 and C175 read the items of one
' note chosen by @CdSequencialNota. C171 and C176 read Descarga rows for one entry and product.
' C180 and C190 summarise model '55' notes per product over a date range, and C181 and C185 split
' one product's exit items by CST, CFOP, rate and account. Only C170 reads outside state:
' Contexto.EmpresaUsuariaBO, at the moment the text is built.
Partial Friend Class SpedCofinsDALSQL

#Region " _registroSpedC170SQL "
    ''' <summary>
    ''' NoOperacao picks the source tables: 0 reads an entry note (NotaEntrada/ItemNotaEntrada) and
    ''' 1 reads an exit note (NotaSaida/ItemNotaSaida). Both branches emit the same column aliases
    ''' in the same order, so one reader can map either result. NoTipoSped is only read, never
    ''' assigned, even though it is ByRef.
    ''' </summary>
    Friend Shared Function _registroSpedC170SQL(NoOperacao As Integer, ByRef NoTipoSped As Integer) As String
        Dim oSQL As New System.Text.StringBuilder

        ' Any NoOperacao other than 0 or 1 appends nothing, so the returned text holds no query.
        If NoOperacao = 0 Then
            oSQL.AppendLine("")
            oSQL.AppendLine("SELECT  ItemNotaEntrada.No_Item as NoItem,")
            oSQL.AppendLine("        ItemNotaEntrada.Cd_ProdutoItem As CdProduto,")
            oSQL.AppendLine("        ItemNotaEntrada.Qt_UnidadeItem As QtUnidade,")
            oSQL.AppendLine("        Produto.Cd_Unidade as CdUnidade,")
            ' Gross line value: quantity times final unit price, rounded to two decimals.
            ' Discounts and additions are applied only in VlTotalProduto.
            oSQL.AppendLine("        Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitFinal,2) As VlTotal,")
            ' VlTotalProduto is emitted only when NoTipoSped is 1 or 2. Any other value leaves the
            ' column out, which drops one column from the result set and shifts every later
            ' ordinal.
            If NoTipoSped = 1 Then
                ' Net item value: total minus the absolute discount, minus the percentage
                ' discount, minus the quantity-weighted share of the general discount, plus
                ' quantity-weighted expenses, ICMS ST and IPI. Example: total 100, discount 5,
                ' rate 10% (10.00), qty 2 with share 0.50 (1.00) and expenses 1.25 (2.50), ST 3,
                ' IPI 4 gives 100-5-10-1+2.5+3+4 = 93.50. C190 repeats this formula, so change
                ' both together.
                oSQL.AppendLine("        ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2) As VlTotalProduto,")
            ElseIf NoTipoSped = 2 Then
                oSQL.AppendLine("        ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2) As VlTotalProduto,")
            End If
            oSQL.AppendLine("        ItemNotaEntrada.Vl_DescontoItem As VlDescontoItem,")
            oSQL.AppendLine("        ItemNotaEntrada.Tx_DescontoItem As TxDescontoItem,")
            ' Yields 1 when the item has no Cd_Kardex (null or 0) and 0 when it has one.
            oSQL.AppendLine("        Case IsNull(ItemNotaEntrada.Cd_Kardex, 0)")
            oSQL.AppendLine("             When 0 Then 1")
            oSQL.AppendLine("             Else 0")
            oSQL.AppendLine("        End As NoLancadoNoEstoque,")
            ' Remaps the item's ICMS situation code. '000' is kept only when the note's
            ' No_TipoEntrada is 10 and otherwise becomes '060'. '010', '020', '030', '070' and any
            ' 4-character code also become '060'. Every other code passes through, so '040' stays
            ' '040'.
            oSQL.AppendLine("        Case ItemNotaEntrada.No_SitTributaria")
            oSQL.AppendLine("              When '000' Then")
            oSQL.AppendLine("                   Case When NotaEntrada.No_TipoEntrada = 10 Then ItemNotaEntrada.No_SitTributaria")
            oSQL.AppendLine("                        Else '060'")
            oSQL.AppendLine("                   End")
            oSQL.AppendLine("              Else Case When ItemNotaEntrada.No_SitTributaria = '010' Then '060'")
            oSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '020' Then '060'")
            oSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '030' Then '060'")
            oSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '070' Then '060'")
            oSQL.AppendLine("                        When Len(ItemNotaEntrada.No_SitTributaria) = 4 Then '060'")
            oSQL.AppendLine("                        Else ItemNotaEntrada.No_SitTributaria")
            oSQL.AppendLine("                   End")
            oSQL.AppendLine("        End AS NoSitTributaria,")
            oSQL.AppendLine("        ItemNotaEntrada.Cd_CfopItem as CdCfopItem,")
            oSQL.AppendLine("        ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada As VlBaseCalculoIcms,")
            oSQL.AppendLine("        ItemNotaEntrada.Tx_IcmsRegistroEntrada As TxIcms,")
            ' ICMS is recomputed from the stored entry base and rate instead of being read from a
            ' stored value. Example: base 200.00 at 18 gives 36.00.
            oSQL.AppendLine("        Round(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada * ItemNotaEntrada.Tx_IcmsRegistroEntrada / 100,2) As VlIcms,")
            oSQL.AppendLine("        NotaEntrada.No_TipoEntrada as NoTipoEntrada,")
            ' When the item's CFOP has Ic_GeraCreditoPisCofins = 0 and the item CST is between 50
            ' and 66, the CST is forced to 70, so 50 becomes 70 but stays 50 when the flag is 1. A
            ' null item CST fails the Between test and falls back to the group's No_CstEntrada
            ' unchanged, even under a flag of 0.
            oSQL.AppendLine("        case")
            oSQL.AppendLine("            When CFOP.Ic_GeraCreditoPisCofins = 0 And (ItemNotaEntrada.No_CstPisCofins Between 50 And 66) Then 70")
            oSQL.AppendLine("            Else ISNULL(ItemNotaEntrada.No_CstPisCofins, GrupoTributacaoPIS.No_CstEntrada)")
            oSQL.AppendLine("        End As NoCstPisCofins,")
            ' When the company setting equals 2, the four PIS/COFINS columns are literal zeros.
            ' Otherwise they come from the item bases and the company rates, e.g. base 1000.00 at
            ' Tx_Pis 1.65 gives 16.50. The setting is read as the text is built, so the query
            ' reflects its value at that call only.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = 2 Then
                oSQL.AppendLine("        0 As VlPis,")
                oSQL.AppendLine("        0 As VlCofins,")
                oSQL.AppendLine("        0 As VlBCPis,")
                oSQL.AppendLine("        0 As VlBCCofins,")
            Else
                oSQL.AppendLine("        Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2) As VlPis,")
                oSQL.AppendLine("        Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2) As VlCofins,")
                oSQL.AppendLine("        ItemNotaEntrada.Vl_BCPis as VlBCPis,")
                oSQL.AppendLine("        ItemNotaEntrada.Vl_BCCofins as VlBCCofins,")
            End If
            ' The LEFT JOIN keeps items whose CFOP has no ParametroSpedPisCofinsCfop row, and
            ' IsNull turns their missing account into a blank string instead of NULL.
            oSQL.AppendLine("        IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As DsIdentificacaoContaContabil")
            ' Every INNER JOIN drops an item with no matching TipoNF, Produto, GrupoTributacaoPIS
            ' or CFOP row, so such items never reach the record.
            oSQL.AppendLine("FROM    NotaEntrada")
            oSQL.AppendLine("        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            oSQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            oSQL.AppendLine("        INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            oSQL.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            oSQL.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            oSQL.AppendLine("        INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            oSQL.AppendLine("        LEFT  JOIN ParametroSpedPisCofinsCfop On ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            ' For entries, @CdSequencialNota is matched against No_Entrada. The exit branch binds
            ' the same parameter name to Cd_SequencialNota.
            oSQL.AppendLine("WHERE   NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            oSQL.AppendLine("        And NotaEntrada.No_Entrada = @CdSequencialNota")
        ElseIf NoOperacao = 1 Then
            oSQL.AppendLine("")
            oSQL.AppendLine("SELECT  ItemNotaSaida.No_Item as NoItem,")
            oSQL.AppendLine("        ItemNotaSaida.Cd_Produto as CdProduto,")
            oSQL.AppendLine("        ItemNotaSaida.Qt_Unidade as QtUnidade,")
            oSQL.AppendLine("        Produto.Cd_Unidade as CdUnidade,")
            ' VlTotal and VlTotalProduto hold the same rounded quantity-times-price value. The
            ' item discount goes into VlDescontoItem separately and is not subtracted.
            oSQL.AppendLine("        Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As VlTotal,")
            oSQL.AppendLine("        Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As VlTotalProduto,")
            oSQL.AppendLine("        IsNull(ItemNotaSaida.Vl_DescontoItem,0) As VlDescontoItem,")
            ' Exit items carry no percentage discount, so a constant 0 fills the column to keep
            ' both branches aligned.
            oSQL.AppendLine("        0 As TxDescontoItem,")
            oSQL.AppendLine("        Case IsNull(ItemNotaSaida.Cd_Kardex, 0)")
            oSQL.AppendLine("             When 0 Then 1")
            oSQL.AppendLine("             Else 0")
            oSQL.AppendLine("        End as NoLancadoNoEstoque,")
            oSQL.AppendLine("        ItemNotaSaida.No_SitTributaria as NoSitTributaria,")
            oSQL.AppendLine("        ItemNotaSaida.Cd_CfopItem as CdCfopItem,")
            ' A null or zero Tx_Icms zeroes both the ICMS base and the value. Otherwise the base
            ' is the rounded line total. Example: qty 3 at 10.005 gives a base of 30.02, and at
            ' rate 12 the value is 3.6018, rounded to 3.60 from the unrounded product.
            oSQL.AppendLine("        Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            oSQL.AppendLine("             When 0 Then 0")
            oSQL.AppendLine("             Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            oSQL.AppendLine("        End As VlBaseCalculoIcms,")
            oSQL.AppendLine("        ItemNotaSaida.Tx_Icms as TxIcms,")
            oSQL.AppendLine("        Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            oSQL.AppendLine("             When 0 Then 0")
            oSQL.AppendLine("             Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2)")
            oSQL.AppendLine("        End As VlIcms,")
            ' A constant placeholder keeps the exit columns matching the entry columns.
            oSQL.AppendLine("        0 As NoTipoEntrada,")
            ' Only a NULL item CST falls back to the group's No_CstSaida. A stored 0 is kept,
            ' unlike C175, which also treats 0 as missing.
            oSQL.AppendLine("        ISNULL(ItemNotaSaida.No_CstPisCofins, GrupoTributacaoPIS.No_CstSaida) As NoCstPisCofins,")
            ' The rate is divided by 100 before the multiply, and the result is rounded per item.
            ' Example: base 250.00 at 1.65 gives 4.125, which rounds to 4.13.
            oSQL.AppendLine("        Round(ItemNotaSaida.Vl_BCPis * (EmpresaUsuaria.Tx_Pis / 100), 2) As VlPis,")
            oSQL.AppendLine("        Round(ItemNotaSaida.Vl_BCCofins  * (EmpresaUsuaria.Tx_Cofins / 100), 2) As VlCofins,")
            oSQL.AppendLine("        ItemNotaSaida.Vl_BCPis As VlBCPis,")
            oSQL.AppendLine("        ItemNotaSaida.Vl_BCCofins As VlBCCofins,")
            oSQL.AppendLine("        IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As DsIdentificacaoContaContabil")
            oSQL.AppendLine("FROM    NotaSaida")
            oSQL.AppendLine("        INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            oSQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            oSQL.AppendLine("        INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            oSQL.AppendLine("                   And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            oSQL.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            oSQL.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            oSQL.AppendLine("        LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            oSQL.AppendLine("                   And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
            oSQL.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            oSQL.AppendLine("        And NotaSaida.Cd_SequencialNota = @CdSequencialNota")
        End If

        Return oSQL.ToString

    End Function
#End Region

#Region " _registroSpedC175SQL "
    ''' <summary>
    ''' Sums the items of one exit note into one row per CFOP, effective CST, company rates and
    ''' account. The rates and account group without splitting anything extra, because they are
    ''' single-valued per company and CFOP.
    ''' </summary>
    Friend Shared Function _registroSpedC175SQL() As String
        Dim oSQL As New System.Text.StringBuilder

        oSQL.AppendLine("")
        oSQL.AppendLine("SELECT   ItemNotaSaida.Cd_CfopItem as CdCfopItem,")
        oSQL.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlTotalProduto,")
        ' Sum skips NULL discounts, and the column is NULL only when every item discount in the
        ' group is NULL.
        oSQL.AppendLine("         Sum(ItemNotaSaida.Vl_DescontoItem) As VlDescontoItem,")
        ' Here a CST that is NULL or 0 both fall back to the group's No_CstSaida.
        oSQL.AppendLine("         CASE When ISNULL(ItemNotaSaida.No_CstPisCofins, 0) = 0 then GrupoTributacaoPIS.No_CstSaida")
        oSQL.AppendLine("               Else ItemNotaSaida.No_CstPisCofins")
        oSQL.AppendLine("          End As NoCstPisCofins,")
        oSQL.AppendLine("         Sum(Round(ItemNotaSaida.Vl_BCPis,2)) As VlBCPis,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Pis as TxPis,")
        ' PIS is rounded per item and then summed, which can differ from rounding the summed base.
        ' Two items with base 10.10 at 1.65 give 0.17 each, so 0.34 in total, whereas 20.20 at
        ' 1.65 would round to 0.33.
        oSQL.AppendLine("         Sum(Round(ItemNotaSaida.Vl_BCPis * (EmpresaUsuaria.Tx_Pis / 100),2)) As VlPis,")
        oSQL.AppendLine("         Sum(Round(ItemNotaSaida.Vl_BCCofins,2)) As VlBCCofins,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins as TxCofins,")
        oSQL.AppendLine("         Sum(Round(ItemNotaSaida.Vl_BCCofins * (EmpresaUsuaria.Tx_Cofins / 100), 2)) As VlCofins,")
        oSQL.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As DsIdentificacaoContaContabil")
        oSQL.AppendLine("FROM     NotaSaida")
        oSQL.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        oSQL.AppendLine("         INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        oSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        oSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        oSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        oSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        oSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        oSQL.AppendLine("         And NotaSaida.Cd_SequencialNota = @CdSequencialNota ")
        ' The CASE must repeat the SELECT expression word for word, because SQL Server cannot
        ' group by the alias. Change both copies together, or the query fails.
        oSQL.AppendLine("GROUP BY ItemNotaSaida.Cd_CfopItem,")
        oSQL.AppendLine("         CASE When ISNULL(ItemNotaSaida.No_CstPisCofins, 0) = 0 then GrupoTributacaoPIS.No_CstSaida")
        oSQL.AppendLine("              Else ItemNotaSaida.No_CstPisCofins")
        oSQL.AppendLine("         End,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        oSQL.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")

        Return oSQL.ToString
    End Function
#End Region

#Region " _registroSpedC171SQL "
    ''' <summary>
    ''' Lists the tank discharges of one product on one entry. Its aliases NoTanque and
    ''' QtUnidadeDescarga are what its reader must use.
    ''' </summary>
    Friend Shared Function _registroSpedC171SQL() As String
        Dim oSQL As New System.Text.StringBuilder

        oSQL.AppendLine("")
        oSQL.AppendLine("Select No_Tanque As NoTanque,")
        oSQL.AppendLine("       Qt_UnidadeDescarga As QtUnidadeDescarga")
        oSQL.AppendLine("FROM   Descarga")
        oSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        oSQL.AppendLine("       And No_Entrada = @NoEntrada")
        oSQL.AppendLine("       And Cd_ProdutoDescarga = @CdProduto")
        Return oSQL.ToString

    End Function
#End Region

#Region " _registroSpedC176SQL "
    ''' <summary>
    ''' Runs the same filter as the C171 query but returns the raw column names No_Tanque and
    ''' Qt_UnidadeDescarga, so readers of the two results cannot share column names.
    ''' </summary>
    Friend Shared Function _registroSpedC176SQL() As String
        Dim oSQL As New System.Text.StringBuilder

        oSQL.AppendLine("")
        oSQL.AppendLine("Select No_Tanque,")
        oSQL.AppendLine("       Qt_UnidadeDescarga")
        oSQL.AppendLine("FROM   Descarga")
        oSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        oSQL.AppendLine("       And No_Entrada = @NoEntrada")
        oSQL.AppendLine("       And Cd_ProdutoDescarga = @CdProduto")

        Return oSQL.ToString

    End Function


#End Region

#Region " _registroSpedC180SQL "
    ''' <summary>
    ''' Summarises model '55' exit notes with Cd_Operacao 10 per product over the period, giving the
    ''' first and last emission dates and the summed item value. Its Cd_Produto column is the value
    ''' that the product filters in C181 and C185 expect.
    ''' </summary>
    Friend Shared Function _registroSpedC180SQL() As String
        Dim oSQL As New System.Text.StringBuilder

        oSQL.AppendLine("")
        oSQL.AppendLine("Select   TipoNF.Ds_ModeloNF,")
        oSQL.AppendLine("         Min(NotaSaida.Dt_Emissao) As Dt_EmissaoInicial,")
        oSQL.AppendLine("         Max(NotaSaida.Dt_Emissao) As Dt_EmissaoFinal,")
        oSQL.AppendLine("         Produto.Cd_Produto,")
        oSQL.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
        ' Each item is rounded to two decimals before summing, so the total equals the sum of the
        ' line values C170 reports for the same items.
        oSQL.AppendLine("         Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)), 2) As Vl_Total")
        oSQL.AppendLine("FROM     EmpresaUsuaria")
        oSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        oSQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        oSQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria= ItemNotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        oSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        oSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        ' No column from GrupoTributacaoPIS is selected, but the INNER JOIN still excludes
        ' products without a matching group row.
        oSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        oSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Convert(Date, ...) drops the time of day, so a note emitted at 23:59 on the @DtFinal day
        ' is included.
        oSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        oSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        oSQL.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        oSQL.AppendLine("GROUP BY TipoNF.Ds_ModeloNF,")
        oSQL.AppendLine("         Produto.Cd_Produto,")
        oSQL.AppendLine("         Produto.Ds_ClassificacaoFiscal")

        Return oSQL.ToString

    End Function
#End Region

#Region " _registroSpedC181SQL "
    Friend Shared Function _registroSpedC181SQL() As String
        Dim oSQL As New System.Text.StringBuilder

        oSQL.AppendLine("")
        ' The item's own No_CstPisCofins is used with no group fallback, so items with a NULL CST
        ' form their own group.
        oSQL.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As No_CstSaida,")
        oSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        oSQL.AppendLine("         Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)),2) As Vl_Total,")
        ' IsNull maps a group whose bases are all NULL to 0 instead of NULL. The PIS value is
        ' rounded per item before summing, as in C175.
        oSQL.AppendLine("         IsNull(Sum(ItemNotaSaida.Vl_BCPis),0) As Vl_BaseCalculo,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        oSQL.AppendLine("         IsNull(Sum(Round(ItemNotaSaida.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100, 2)), 0) As Vl_Pis,")
        oSQL.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        oSQL.AppendLine("FROM     EmpresaUsuaria")
        oSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        oSQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        oSQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria= ItemNotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        oSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        oSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        oSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        oSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        oSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        oSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        oSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        oSQL.AppendLine("         And ItemNotaSaida.Cd_Produto = @Cd_Produto")
        oSQL.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        oSQL.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
        oSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        oSQL.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")

        Return oSQL.ToString

    End Function
#End Region

#Region " _registroSpedC185SQL "
    Friend Shared Function _registroSpedC185SQL() As String
        Dim oSQL As New System.Text.StringBuilder

        oSQL.AppendLine("")
        oSQL.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As No_CstSaida,")
        oSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        oSQL.AppendLine("         Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)),2) As Vl_Total,")
        oSQL.AppendLine("         IsNull(Sum(ItemNotaSaida.Vl_BCCofins),0) As Vl_BaseCalculo,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        ' Per-item rounding before the sum, e.g. base 100.00 at Tx_Cofins 7.6 gives 7.60 per item.
        oSQL.AppendLine("         IsNull(Sum(Round(ItemNotaSaida.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100, 2)), 0) As Vl_Cofins,")
        oSQL.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        oSQL.AppendLine("FROM     EmpresaUsuaria")
        oSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        oSQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        oSQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria= ItemNotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        oSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        oSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        oSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        oSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        oSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' As in C180, the emission time is truncated before the range test, so the whole @DtFinal
        ' day counts.
        oSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicial And @DtFinal")
        oSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        oSQL.AppendLine("         And ItemNotaSaida.Cd_Produto = @CdProduto")
        oSQL.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        oSQL.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
        oSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        oSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        oSQL.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")

        Return oSQL.ToString

    End Function
#End Region

#Region " _registroSpedC190PisCofinsSQL "
    ''' <summary>
    ''' Summarises model '55' entry notes per product by delivery date. It applies the C170
    ''' net-value formula per item and has no Cd_Operacao filter.
    ''' </summary>
    Friend Shared Function _registroSpedC190PisCofinsSQL() As String
        Dim oSQL As New System.Text.StringBuilder

        oSQL.AppendLine("")
        oSQL.AppendLine("SELECT   TipoNF.Ds_ModeloNF,")
        oSQL.AppendLine("         Min(NotaEntrada.Dt_Entrega) As Dt_EntregaInicial,")
        oSQL.AppendLine("         Max(NotaEntrada.Dt_Entrega) As Dt_EntregaFinal,")
        oSQL.AppendLine("         Produto.Cd_Produto,")
        oSQL.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
        ' The sum repeats C170's VlTotalProduto expression per item without an outer Round, so the
        ' total matches the summed C170 values for the same items.
        oSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As Vl_Total")
        oSQL.AppendLine("FROM     EmpresaUsuaria")
        oSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        oSQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        oSQL.AppendLine("         INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria= ItemNotaEntrada.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        oSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        oSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        oSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        oSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Dt_Entrega is compared without Convert(Date, ...), so if it carries a time later than
        ' the time part of @DtFinal, that row falls outside the range.
        oSQL.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        oSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        oSQL.AppendLine("GROUP BY TipoNF.Ds_ModeloNF,")
        oSQL.AppendLine("         Produto.Cd_Produto,")
        oSQL.AppendLine("         Produto.Ds_ClassificacaoFiscal")

        Return oSQL.ToString

    End Function
#End Region

End Class
