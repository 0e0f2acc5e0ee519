' Builds the SQL text for several fiscal record queries: item detail for entry and exit invoices,
' tank discharges per product, ICMS-ST values per entry item, monthly per-product totals of model
' 55 exit invoices with their PIS breakdown, and ICMS-ST restitution or complement per item of
' model 65 invoices. Each shared function only assembles a string and returns it. The caller must
' bind the named parameters (such as @CdPessoaUsuaria, @CdSequencialNota and @NoItem) and run the
' query. Every query is limited to one company through Cd_PessoaUsuaria. The only outside state
' read is Contexto.EmpresaUsuariaBO, and it is read while the C170 text is being built.
Partial Friend Class SpedFiscalDALSQL

#Region " Registro Sped C170 "
    ''' <summary>
    ''' Returns item rows for a single invoice. NoOperacao picks the source: 0 reads entry invoices
    ''' and 1 reads exit invoices. Any other value appends nothing. Both branches give their columns
    ''' the same aliases and order, so one reader can consume either result.
    ''' </summary>
    Friend Shared Function _registroSpedC170SQL(NoOperacao As Integer, ByRef NoTipoSped As Integer) As String
        Dim SQL As New System.Text.StringBuilder()

        ' The leading empty line keeps the query text apart from anything the caller might put in
        ' front of it.
        If NoOperacao = 0 Then ' Entrada
            SQL.AppendLine("")
            SQL.AppendLine("Select  ItemNotaEntrada.No_Item As NoItem,")
            SQL.AppendLine("        ItemNotaEntrada.Cd_ProdutoItem As CdProduto,")
            SQL.AppendLine("        ItemNotaEntrada.Qt_UnidadeItem As QtUnidade,")
            SQL.AppendLine("        Produto.Cd_Unidade As CdUnidade,")
            SQL.AppendLine("        Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_UnitFinal,2) As VlTotal,")
            ' Only NoTipoSped 1 or 2 adds the VlTotalProduto column, and both values add the same
            ' expression. A caller passing another value gets a column list without
            ' VlTotalProduto. The argument is never assigned here.
            If NoTipoSped = 1 Then
                ' Net item value is the item total minus the discount value, the percentage
                ' discount, the quantity times the general discount share, plus the quantity times
                ' expenses, ICMS-ST and IPI. Example: total 100, discount 5, rate 10% (10),
                ' quantity 2 × share 1 (2), quantity 2 × expenses 0.5 (1), ST 3, IPI 4 gives 100 −
                ' 5 − 10 − 2 + 1 + 3 + 4 = 91.
                SQL.AppendLine("        ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2) As VlTotalProduto,")
            ElseIf NoTipoSped = 2 Then
                SQL.AppendLine("        ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2) As VlTotalProduto,")
            End If
            SQL.AppendLine("        ItemNotaEntrada.Vl_DescontoItem As VlDescontoItem,")
            SQL.AppendLine("        ItemNotaEntrada.Tx_DescontoItem As TxDescontoItem,")
            ' Yields 1 when the item has no Kardex link (null or 0) and 0 when it has one, so the
            ' flag is 1 for items not posted to stock.
            SQL.AppendLine("        Case IsNull(ItemNotaEntrada.Cd_Kardex, 0)")
            SQL.AppendLine("             When 0 Then 1")
            SQL.AppendLine("             Else 0")
            SQL.AppendLine("        End As NoLancadoNoEstoque,")
            ' Remaps the stored tax situation. '000' is kept only when the entry type is 10 and
            ' otherwise becomes '060'. '010', '020', '030', '070' and any four-character code also
            ' become '060'. Every other code passes through unchanged.
            SQL.AppendLine("        Case ItemNotaEntrada.No_SitTributaria")
            SQL.AppendLine("              When '000' Then")
            SQL.AppendLine("                   Case When NotaEntrada.No_TipoEntrada = 10 Then ItemNotaEntrada.No_SitTributaria")
            SQL.AppendLine("                        Else '060'")
            SQL.AppendLine("                   End")
            SQL.AppendLine("              Else Case When ItemNotaEntrada.No_SitTributaria = '010' Then '060'")
            SQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '020' Then '060'")
            SQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '030' Then '060'")
            SQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '070' Then '060'")
            SQL.AppendLine("                        When Len(ItemNotaEntrada.No_SitTributaria) = 4 Then '060'")
            SQL.AppendLine("                        Else ItemNotaEntrada.No_SitTributaria")
            SQL.AppendLine("                   End")
            SQL.AppendLine("        End AS NoSitTributaria,")
            SQL.AppendLine("        ItemNotaEntrada.Cd_CfopItem as CdCfopItem,")
            SQL.AppendLine("        ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada As VlBaseCalculoIcms,")
            SQL.AppendLine("        ItemNotaEntrada.Tx_IcmsRegistroEntrada As TxIcms,")
            ' ICMS is the registered base times the rate over 100, rounded to cents. For example,
            ' a base of 250 at 18% gives 45.00.
            SQL.AppendLine("        Round(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada * ItemNotaEntrada.Tx_IcmsRegistroEntrada / 100,2) As VlIcms,")
            SQL.AppendLine("        NotaEntrada.No_TipoEntrada as NoTipoEntrada,")
            SQL.AppendLine("        ItemNotaEntrada.No_CstPisCofins As NoCstPisCofins,")
            ' The check runs in VB while the string is built, so the text follows the company
            ' setting current at that moment. With option 2, the four PIS/COFINS columns are the
            ' constant 0.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = 2 Then
                SQL.AppendLine("        0 As VlPis,")
                SQL.AppendLine("        0 As VlCofins,")
                SQL.AppendLine("        0 As VlBCPis,")
                SQL.AppendLine("        0 As VlBCCofins,")
            Else
                ' Rates come from the joined EmpresaUsuaria row, not from the item. For example, a
                ' base of 100 at 1.65% gives 1.65.
                SQL.AppendLine("        Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100,2) As VlPis,")
                SQL.AppendLine("        Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100,2) As VlCofins,")
                SQL.AppendLine("        ItemNotaEntrada.Vl_BCPis as VlBCPis,")
                SQL.AppendLine("        ItemNotaEntrada.Vl_BCCofins as VlBCCofins,")
            End If
            ' The CFOP parameter table is left-joined, so an item with no matching parameter row
            ' still appears, with an empty account identifier.
            SQL.AppendLine("        IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As DsIdentificacaoContaContabil")
            SQL.AppendLine("FROM    NotaEntrada")
            SQL.AppendLine("        INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            SQL.AppendLine("        INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            SQL.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            ' These inner joins drop any item whose product has no PIS tax group or whose CFOP has
            ' no row in CFOP. TipoNF is joined only as a filter and adds no columns.
            SQL.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("        INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            SQL.AppendLine("        LEFT  JOIN ParametroSpedPisCofinsCfop On ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            ' @CdSequencialNota is matched against No_Entrada in this branch.
            SQL.AppendLine("WHERE   NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            SQL.AppendLine("        And NotaEntrada.No_Entrada = @CdSequencialNota")
        ElseIf NoOperacao = 1 Then
            SQL.AppendLine("")
            SQL.AppendLine("SELECT  ItemNotaSaida.No_Item as NoItem,")
            SQL.AppendLine("        ItemNotaSaida.Cd_Produto as CdProduto,")
            SQL.AppendLine("        ItemNotaSaida.Qt_Unidade as QtUnidade,")
            SQL.AppendLine("        Produto.Cd_Unidade as CdUnidade,")
            SQL.AppendLine("        Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As VlTotal,")
            ' VlTotal and VlTotalProduto share the same expression here: quantity times sale
            ' price, rounded. Discounts are reported only through VlDescontoItem.
            SQL.AppendLine("        Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As VlTotalProduto,")
            SQL.AppendLine("        IsNull(ItemNotaSaida.Vl_DescontoItem,0) As VlDescontoItem,")
            SQL.AppendLine("        0 As TxDescontoItem,")
            SQL.AppendLine("        Case IsNull(ItemNotaSaida.Cd_Kardex, 0)")
            SQL.AppendLine("             When 0 Then 1")
            SQL.AppendLine("             Else 0")
            SQL.AppendLine("        End as NoLancadoNoEstoque,")
            SQL.AppendLine("        ItemNotaSaida.No_SitTributaria as NoSitTributaria,")
            SQL.AppendLine("        ItemNotaSaida.Cd_CfopItem as CdCfopItem,")
            ' When the item rate is null or zero, the ICMS base and ICMS value are both 0.
            ' Otherwise, quantity 3 at 10.00 and 18% gives a base of 30.00 and ICMS of 5.40.
            SQL.AppendLine("        Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            SQL.AppendLine("             When 0 Then 0")
            SQL.AppendLine("             Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            SQL.AppendLine("        End As VlBaseCalculoIcms,")
            SQL.AppendLine("        ItemNotaSaida.Tx_Icms as TxIcms,")
            SQL.AppendLine("        Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            SQL.AppendLine("             When 0 Then 0")
            SQL.AppendLine("             Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2)")
            SQL.AppendLine("        End As VlIcms,")
            SQL.AppendLine("        0 As NoTipoEntrada,")
            SQL.AppendLine("        ItemNotaSaida.No_CstPisCofins As NoCstPisCofins,")
            SQL.AppendLine("        Round(ItemNotaSaida.Vl_BCPis * (EmpresaUsuaria.Tx_Pis / 100), 2) As VlPis,")
            SQL.AppendLine("        Round(ItemNotaSaida.Vl_BCCofins  * (EmpresaUsuaria.Tx_Cofins / 100), 2) As VlCofins,")
            SQL.AppendLine("        ItemNotaSaida.Vl_BCPis As VlBCPis,")
            SQL.AppendLine("        ItemNotaSaida.Vl_BCCofins As VlBCCofins,")
            SQL.AppendLine("        IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As DsIdentificacaoContaContabil")
            SQL.AppendLine("FROM    NotaSaida")
            SQL.AppendLine("        INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("        INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            ' Exit items are keyed by company, invoice type and invoice number, so all three must
            ' match.
            SQL.AppendLine("        INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            SQL.AppendLine("                   And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            SQL.AppendLine("        INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            SQL.AppendLine("        INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
            SQL.AppendLine("        LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            SQL.AppendLine("                   And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
            SQL.AppendLine("WHERE   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' Unlike the entry branch, the same parameter name is matched against
            ' Cd_SequencialNota here.
            SQL.AppendLine("        And NotaSaida.Cd_SequencialNota = @CdSequencialNota")
        End If

        Return SQL.ToString()

    End Function
#End Region

#Region " Registro Sped C171 "
    Friend Shared Function _registroSpedC171SQL() As String
        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("")
        SQL.AppendLine("SELECT No_Tanque as NoTanque,")
        SQL.AppendLine("       Qt_UnidadeDescarga as QtUnidadeDescarga")
        SQL.AppendLine("FROM   Descarga")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And No_Entrada = @NoEntrada")
        SQL.AppendLine("       And Cd_ProdutoDescarga = @CdProduto")

        Return SQL.ToString()

    End Function
#End Region

#Region " Registro Sped C176 "
    ''' <summary>
    ''' Same filter as the C171 query, but the columns keep their table names No_Tanque and
    ''' Qt_UnidadeDescarga. Readers of this result must use those names.
    ''' </summary>
    Friend Shared Function _registroSpedC176SQL() As String
        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("")
        SQL.AppendLine("SELECT No_Tanque,")
        SQL.AppendLine("       Qt_UnidadeDescarga")
        SQL.AppendLine("FROM   Descarga")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        SQL.AppendLine("       And No_Entrada = @NoEntrada")
        SQL.AppendLine("       And Cd_ProdutoDescarga = @CdProduto")

        Return SQL.ToString()

    End Function
#End Region

#Region " Registro Sped C180 - Informações de ICMS-ST do item de entrada "
    Friend Shared Function _registroSpedC180SQL() As String
        Dim SQL As New System.Text.StringBuilder()

        ' Any of the listed situation codes gives 1, and every other code gives 2.
        SQL.AppendLine("       SELECT Case When ItemNotaEntrada.No_SitTributaria IN ('010','030','070','110','130','170','210','230','270') Then 1 --Remetente direto")
        SQL.AppendLine("              Else 2 --Remetente indireto")
        SQL.AppendLine("       End As COD_RESP_RET,")
        SQL.AppendLine("       ItemNotaEntrada.Qt_UnidadeItem As QUANT_CONV,")
        SQL.AppendLine("       Produto.Cd_Unidade As UNID,")
        SQL.AppendLine("       ItemNotaEntrada.Vl_UnitNota As VL_UNIT_CONV,")
        ' Unit price times the ST rate over 100, kept to six places. For example, 10.00 at 18%
        ' gives 1.800000.
        SQL.AppendLine("       Round(ItemNotaEntrada.Vl_UnitNota * IcmsStDoKardex.Tx_AliquotaIcmsST / 100, 6) As VL_UNIT_ICMS_OP_CONV,")
        ' The ST base is spread over the item quantity to three places. For example, 100 over 8
        ' units gives 12.500. A zero quantity makes SQL Server raise a divide-by-zero error.
        SQL.AppendLine("       Round(IcmsStDoKardex.Vl_BaseCalculoIcmsST / ItemNotaEntrada.Qt_UnidadeItem, 3) As VL_UNIT_BC_ICMS_ST_CONV,")
        SQL.AppendLine("       IcmsStDoKardex.Vl_IcmsSTPorUnidade As VL_UNIT_ICMS_ST_CONV,")
        SQL.AppendLine("       0 As VL_UNIT_FCP_ST_CONV")
        SQL.AppendLine("From NotaEntrada")
        SQL.AppendLine("       INNER Join ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        SQL.AppendLine("       INNER Join Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
        SQL.AppendLine("       INNER Join IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        SQL.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And NotaEntrada.No_Entrada = @CdSequencialNota")
        SQL.AppendLine("       And ItemNotaEntrada.No_Item = @NoItem")

        Return SQL.ToString()

    End Function
#End Region

#Region " Registro Sped C180 - Resumo por produto das notas de saída (Código 55) "
    Friend Shared Function RegistroSpedC180() As String
        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("")
        SQL.AppendLine("SELECT   TipoNF.Ds_ModeloNF,")
        SQL.AppendLine("         Min(NotaSaida.Dt_Emissao) As Dt_EmissaoInicial,")
        SQL.AppendLine("         Max(NotaSaida.Dt_Emissao) As Dt_EmissaoFinal,")
        SQL.AppendLine("         Produto.Cd_Produto,")
        SQL.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
        ' Each line is rounded before summing. For example, 3 × 1.335 = 4.005 rounds to 4.01, and
        ' adding 2 × 2.50 gives 9.01.
        SQL.AppendLine("         Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)), 2) As Vl_Total")
        SQL.AppendLine("FROM     EmpresaUsuaria")
        SQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        SQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria= ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting the emission time to Date keeps invoices issued at any hour of the final day
        ' within the range.
        SQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        SQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        SQL.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        SQL.AppendLine("GROUP BY TipoNF.Ds_ModeloNF,")
        SQL.AppendLine("         Produto.Cd_Produto,")
        SQL.AppendLine("         Produto.Ds_ClassificacaoFiscal")

        Return SQL.ToString()

    End Function
#End Region

#Region " Registro Sped C181 - Registro de Detalhamento do Resumo Mensal de PIS/PASEP (Código 55) "
    Friend Shared Function RegistroSpedC181(Cd_PessoaUsuaria As Integer, Dt_Inicial As Date, Dt_Final As Date, Cd_Produto As Integer) As String
        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("")
        SQL.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As No_CstSaida,")
        SQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        SQL.AppendLine("         Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)),2) As Vl_Total,")
        SQL.AppendLine("         IsNull(Sum(ItemNotaSaida.Vl_BCPis),0) As Vl_BaseCalculo,")
        SQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        ' PIS is rounded per line and then summed. For example, bases of 100 and 50.55 at 1.65%
        ' give 1.65 + 0.83 = 2.48. IsNull turns a group whose bases are all null into 0.
        SQL.AppendLine("         IsNull(Sum(Round(ItemNotaSaida.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100, 2)), 0) As Vl_Pis,")
        SQL.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        SQL.AppendLine("FROM     EmpresaUsuaria")
        SQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        SQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria= ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        SQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        SQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        SQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        SQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        SQL.AppendLine("         And ItemNotaSaida.Cd_Produto = @Cd_Produto")
        SQL.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        SQL.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
        SQL.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        SQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        ' Grouping uses the raw left-joined column, so all items without a CFOP parameter row fall
        ' into one group and show an empty identifier.
        SQL.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")

        Return SQL.ToString()

    End Function
#End Region

#Region " Registro Sped C185 - Registro de Detalhamento da Nota Fiscal (Código 65) "
    ''' <summary>
    ''' Computes, for each item of one model 65 exit invoice with situation '060', how the unit ST
    ''' value recorded in stock compares with the unit price times the earlier ST rate. The inner
    ''' query also selects the product name and movement date only to sort the outer result.
    ''' </summary>
    Friend Shared Function _registroSpedC185SQL() As String
        Dim SQL As New System.Text.StringBuilder()

        SQL.AppendLine("SELECT   NUM_ITEM,")
        SQL.AppendLine("         COD_ITEM,")
        SQL.AppendLine("         CST_ICMS,")
        SQL.AppendLine("         CFOP,")
        SQL.AppendLine("         COD_MOT_REST_COMPL,")
        SQL.AppendLine("         QUANT_CONV,")
        SQL.AppendLine("         UNID,")
        SQL.AppendLine("         Convert(Decimal(15,6),VL_UNIT_CONV) As VL_UNIT_CONV,")
        SQL.AppendLine("         Convert(Decimal(15,6),VL_UNIT_ICMS_NA_OPERACAO_CONV) As VL_UNIT_ICMS_NA_OPERACAO_CONV,")
        SQL.AppendLine("         Convert(Decimal(15,6),VL_UNIT_ICMS_OP_ESTOQUE_CONV) As VL_UNIT_ICMS_OP_ESTOQUE_CONV,")
        SQL.AppendLine("         VL_UNIT_FCP_ICMS_ST_ESTOQUE_CONV,")
        SQL.AppendLine("         VL_UNIT_ICMS_ST_CONV_REST,")
        SQL.AppendLine("         VL_UNIT_FCP_ST_CONV_REST,")
        SQL.AppendLine("         VL_UNIT_ICMS_ST_CONV_COMPL,")
        SQL.AppendLine("         VL_UNIT_FCP_ST_CONV_COMPL,")
        ' For MG100 this equals the unit ICMS on the operation minus the unrounded-rate figure,
        ' since the stock value cancels out. For example, a price of 10, a rate of 18% and a stock
        ' value of 2.0 give 0.2 − 2.0 + 1.8 = 0. MG300 always gives 0.
        SQL.AppendLine("		 Case When COD_MOT_REST_COMPL = 'MG100' Then Round(VL_UNIT_ICMS_ST_CONV_REST - VL_UNIT_ICMS_OP_ESTOQUE_CONV + VL_UNIT_ICMS_NA_OPERACAO_CONV,6) ")
        SQL.AppendLine("		      Else 0")
        SQL.AppendLine("		 End As VL_UNIT_ICMS_ST_ESTOQUE_CONV")
        SQL.AppendLine("FROM     (SELECT   Produto.Nm_Produto,")
        SQL.AppendLine("                   IcmsStdoEstoque.Dt_Movimento,")
        SQL.AppendLine("                   ItemNotaSaida.No_Item As NUM_ITEM,")
        SQL.AppendLine("                   ItemNotaSaida.Cd_Produto As COD_ITEM,")
        SQL.AppendLine("                   ItemNotaSaida.No_SitTributaria As CST_ICMS,")
        SQL.AppendLine("                   ItemNotaSaida.Cd_CfopItem As CFOP,")
        ' The invoice is marked MG100 when the stock unit ST exceeds the price times the rate, and
        ' MG300 otherwise, including on a tie. For example, a price of 10 at 18% gives a limit of
        ' 1.8, so a stock value of 2.0 is MG100 and 1.5 is MG300.
        SQL.AppendLine("                   Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        SQL.AppendLine("                             'MG100'")
        SQL.AppendLine("                        Else 'MG300'")
        SQL.AppendLine("                   End As COD_MOT_REST_COMPL,")
        SQL.AppendLine("                   ItemNotaSaida.Qt_Unidade As QUANT_CONV,")
        SQL.AppendLine("                   Produto.Cd_Unidade As UNID,")
        SQL.AppendLine("                   ItemNotaSaida.Vl_UnitVenda As VL_UNIT_CONV,")
        ' Here the rate is rounded to two decimal places of the fraction before multiplying,
        ' unlike the comparison above, which uses the unrounded rate.
        SQL.AppendLine("                   Round(ItemNotaSaida.Vl_UnitVenda * Round(ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2),6) As VL_UNIT_ICMS_NA_OPERACAO_CONV,")
        SQL.AppendLine("          		 --Alterado")
        SQL.AppendLine("          		 Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade, 6) As VL_UNIT_ICMS_OP_ESTOQUE_CONV, --alterou aqui")
        SQL.AppendLine("                   0 As VL_UNIT_FCP_ICMS_ST_ESTOQUE_CONV,")
        ' REST and COMPL split the same difference: exactly one of them is nonzero unless the two
        ' values are equal. With a limit of 1.8, a stock value of 2.0 gives REST 0.2 and COMPL 0,
        ' while 1.5 gives REST 0 and COMPL 0.3.
        SQL.AppendLine("                   Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        SQL.AppendLine("                             Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) - Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6)")
        SQL.AppendLine("                        Else 0")
        SQL.AppendLine("                   End As VL_UNIT_ICMS_ST_CONV_REST,")
        SQL.AppendLine("                   0 As VL_UNIT_FCP_ST_CONV_REST,")
        SQL.AppendLine("                   Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        SQL.AppendLine("                             0")
        SQL.AppendLine("                        Else Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) - Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6)")
        SQL.AppendLine("                   End As VL_UNIT_ICMS_ST_CONV_COMPL,")
        SQL.AppendLine("                   0 As VL_UNIT_FCP_ST_CONV_COMPL")
        SQL.AppendLine("          FROM     NotaSaida")
        SQL.AppendLine("                   INNER JOIN TipoNF on TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("		                      And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        SQL.AppendLine("                   INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        SQL.AppendLine("                              And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        ' IcmsStDoKardex and Estoque add no columns, but as inner joins they drop items that have
        ' no matching rows in them.
        SQL.AppendLine("                   INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And IcmsStDoKardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        SQL.AppendLine("                   INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        SQL.AppendLine("                   INNER JOIN IcmsStDoEstoque On IcmsStDoEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And IcmsStDoEstoque.Cd_Produto = Kardex.Cd_Produto")
        SQL.AppendLine("                              And IcmsStDoEstoque.Dt_Movimento = Kardex.Dt_Movimento")
        SQL.AppendLine("                              And IcmsStDoEstoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        SQL.AppendLine("                   INNER JOIN Estoque On Estoque.Cd_PessoaUsuaria = IcmsStDoEstoque.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And Estoque.Cd_Produto = IcmsStDoEstoque.Cd_Produto")
        SQL.AppendLine("                              And Estoque.Dt_Movimento = IcmsStDoEstoque.Dt_Movimento")
        SQL.AppendLine("                              And Estoque.Cd_TipoKardex = IcmsStDoEstoque.Cd_TipoKardex")
        SQL.AppendLine("                   INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' The fiscal classification rate is taken for the product in the month and year of the
        ' Kardex movement, so an item with no classification for that month is left out.
        SQL.AppendLine("                   INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        SQL.AppendLine("                              And ClassificacaoFiscalProduto.No_Mes = Month(Kardex.Dt_Movimento)")
        SQL.AppendLine("                              And ClassificacaoFiscalProduto.No_Ano = Year(Kardex.Dt_Movimento)")
        SQL.AppendLine("                              And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        SQL.AppendLine("                   WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("                            And TipoNF.Ds_ModeloNF = '65'")
        SQL.AppendLine("                            And NotaSaida.Cd_SequencialNota = @CdSequencialNota")
        SQL.AppendLine("                            And ItemNotaSaida.No_SitTributaria = '060') As Dados")
        SQL.AppendLine("ORDER BY Dados.Nm_Produto,")
        SQL.AppendLine("         Dados.Dt_Movimento")

        Return SQL.ToString()

    End Function
#End Region

End Class
