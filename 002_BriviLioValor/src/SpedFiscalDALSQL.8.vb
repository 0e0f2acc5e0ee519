' Builds the T-SQL text for a set of fiscal register records and returns it as a string without
' running anything. Each shared function reads notes, items, products and printer summaries from a
' fixed set of tables. Each query uses named parameters such as @CdPessoaUsuaria,
' @CdSequencialNota, @DtInicio, @DtFinal, @CdTipoNF, @DtEmissao and @NoImpressora, and the caller
' must bind them before executing the text. Some queries line up with each other: C321 filters on
' the three columns that C320 groups by, and C405 filters on the No_Impressora values that C400
' lists. C190 and C197 pick their query shape from an integer argument.
Imports System.Text

Partial Friend Class SpedFiscalDALSQL

#Region " Registro C190 "

    ''' <summary>
    ''' Builds the C190 summary for one note, grouped by tax situation, CFOP and ICMS rate.
    ''' NoOperacao 0 reads an entry note from NotaEntrada and NoOperacao 1 reads an exit note from
    ''' NotaSaida. Any other value appends nothing, so the function returns an empty string.
    ''' </summary>
    Friend Shared Function _registroSpedC190SQL(NoOperacao As Integer) As String
        Dim cSQL As New StringBuilder

        ' The entry branch is a batch of three statements: it creates #Temp, fills it, then reads
        ' it. All three must run in one command on one session. If #Temp still exists in that
        ' session, the Create Table fails.
        If NoOperacao = 0 Then
            cSQL.AppendLine("")
            cSQL.AppendLine("Create Table #Temp(")
            cSQL.AppendLine("             No_SitTributaria Varchar(3),")
            cSQL.AppendLine("             Cd_CfopItem Varchar(4),")
            cSQL.AppendLine("             Tx_Icms Money,")
            cSQL.AppendLine("             Vl_Total Money,")
            cSQL.AppendLine("             Vl_BaseCalculoIcms Money,")
            cSQL.AppendLine("             Vl_Icms Money,")
            cSQL.AppendLine("             Vl_BaseCalculoIcmsSt Money,")
            cSQL.AppendLine("             Vl_IcmsSTItem Money)")
            cSQL.AppendLine("")
            cSQL.AppendLine("INSERT INTO #Temp")
            ' Remaps the item's tax situation before grouping. '000' is kept only when
            ' No_TipoEntrada is 10 and otherwise becomes '060'. '010', '020', '030', '070' and any
            ' 4-character value become '060', and any other value passes through unchanged. For
            ' example, an item with '020' and an item with '000' on a note whose No_TipoEntrada is
            ' 5 both land in the '060' group.
            cSQL.AppendLine("Select Case ItemNotaEntrada.No_SitTributaria")
            cSQL.AppendLine("              When '000' Then")
            cSQL.AppendLine("                   Case When NotaEntrada.No_TipoEntrada = 10 Then ItemNotaEntrada.No_SitTributaria")
            cSQL.AppendLine("                        Else '060'")
            cSQL.AppendLine("                   End")
            cSQL.AppendLine("              Else Case When ItemNotaEntrada.No_SitTributaria = '010' Then '060'")
            cSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '020' Then '060'")
            cSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '030' Then '060'")
            cSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '070' Then '060'")
            cSQL.AppendLine("                        When Len(ItemNotaEntrada.No_SitTributaria) = 4 Then '060'")
            cSQL.AppendLine("                        Else ItemNotaEntrada.No_SitTributaria")
            cSQL.AppendLine("                   End")
            cSQL.AppendLine("         End AS NoSitTributaria,")
            cSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem as CdCfopItem,")
            cSQL.AppendLine("         ItemNotaEntrada.Tx_IcmsRegistroEntrada As TxIcms,")
            ' Item total is the gross value minus the flat discount, the percentage discount and
            ' the per-unit share of the general discount, plus per-unit expenses, ST and IPI, each
            ' rounded to 2 places. For example, 100 - 5 - round(100*10/100) - round(2*1.5) +
            ' round(2*0.25) + 4 + 6 = 100 - 5 - 10 - 3 + 0.50 + 4 + 6 = 92.50.
            cSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As VlTotal,")
            cSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada) As VlBaseCalculoIcms,")
            ' ICMS is recomputed from the entry base and rate instead of being read from a stored
            ' value. It is rounded per item before summing, so a base of 92.50 at 18 gives 16.65.
            cSQL.AppendLine("         Sum(Round(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada * ItemNotaEntrada.Tx_IcmsRegistroEntrada / 100,2)) As VlIcms,")
            cSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoIcmsSt) As VlBaseCalculoIcmsSt,")
            cSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_IcmsSTItem) As VlIcmsSTItem")
            cSQL.AppendLine("FROM     NotaEntrada")
            ' The joins are inner, so an item with no matching TipoNF, Produto or CFOP row adds
            ' nothing to any total.
            cSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            cSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            cSQL.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            cSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            cSQL.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            cSQL.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            cSQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            cSQL.AppendLine("         And NotaEntrada.No_Entrada = @CdSequencialNota")
            ' Only notes whose No_StatusNFe is outside 2, 3 and 5 are summed.
            cSQL.AppendLine("         And No_StatusNFe Not IN (2, 3, 5)")
            ' The GROUP BY must repeat the SELECT's CASE expression exactly, or the query fails.
            ' Any edit to the mapping has to be made in both places.
            cSQL.AppendLine("GROUP BY Case ItemNotaEntrada.No_SitTributaria")
            cSQL.AppendLine("              When '000' Then")
            cSQL.AppendLine("                   Case When NotaEntrada.No_TipoEntrada = 10 Then ItemNotaEntrada.No_SitTributaria")
            cSQL.AppendLine("                        Else '060'")
            cSQL.AppendLine("                   End")
            cSQL.AppendLine("              Else Case When ItemNotaEntrada.No_SitTributaria = '010' Then '060'")
            cSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '020' Then '060'")
            cSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '030' Then '060'")
            cSQL.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '070' Then '060'")
            cSQL.AppendLine("                        When Len(ItemNotaEntrada.No_SitTributaria) = 4 Then '060'")
            cSQL.AppendLine("                        Else ItemNotaEntrada.No_SitTributaria")
            cSQL.AppendLine("                   End")
            cSQL.AppendLine("         End,")
            cSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
            cSQL.AppendLine("         ItemNotaEntrada.Tx_IcmsRegistroEntrada,")
            cSQL.AppendLine("         NotaEntrada.No_TipoEntrada")
            cSQL.AppendLine("")
            ' The second pass regroups #Temp by the three output columns only. Rows that the first
            ' pass kept apart because they had different No_TipoEntrada values are merged into
            ' one.
            cSQL.AppendLine("SELECT   No_SitTributaria as NoSitTributaria,")
            cSQL.AppendLine("         Cd_CfopItem as CdCfopItem,")
            cSQL.AppendLine("         Tx_Icms as TxIcms,")
            cSQL.AppendLine("         Sum(Vl_Total) As VlTotal,")
            cSQL.AppendLine("         Sum(Vl_BaseCalculoIcms) As VlBaseCalculoIcms,")
            cSQL.AppendLine("         Sum(Vl_Icms) As VlIcms,")
            cSQL.AppendLine("         Sum(Vl_BaseCalculoIcmsSt) As VlBaseCalculoIcmsSt,")
            cSQL.AppendLine("         Sum(Vl_IcmsSTItem) As VlIcmsSTItem")
            cSQL.AppendLine("FROM     #Temp")
            cSQL.AppendLine("GROUP BY No_SitTributaria,")
            cSQL.AppendLine("         Cd_CfopItem,")
            cSQL.AppendLine("         Tx_Icms")
        ElseIf NoOperacao = 1 Then
            ' The exit branch needs no temporary table and returns the same eight column names as
            ' the entry branch.
            cSQL.AppendLine("")
            cSQL.AppendLine("SELECT    ItemNotaSaida.No_SitTributaria as NoSitTributaria,")
            cSQL.AppendLine("          ItemNotaSaida.Cd_CfopItem as CdCfopItem,")
            cSQL.AppendLine("          ItemNotaSaida.Tx_Icms as TxIcms,")
            ' Item total is the rounded quantity times unit price minus the item discount. For
            ' example, 3 * 10.333 = 30.999 rounds to 31.00, and minus a 1.00 discount gives 30.00.
            cSQL.AppendLine("          Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) - ItemNotaSaida.Vl_DescontoItem) As VlTotal,")
            ' Base and ICMS are 0 when Cd_Operacao is 90, 91, 92 or 93, or when the rate is null
            ' or 0. Otherwise the base is the rounded gross value without the discount. ICMS is
            ' taken from the unrounded product, so 3 * 10.333 at 12 gives round(3.71988, 2) =
            ' 3.72.
            cSQL.AppendLine("          Sum(Case When Cd_Operacao = 90 then 0")
            cSQL.AppendLine("          When Cd_Operacao = 91 then 0")
            cSQL.AppendLine("          When Cd_Operacao = 92 then 0")
            cSQL.AppendLine("          When Cd_Operacao = 93 then 0")
            cSQL.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            cSQL.AppendLine("                    When 0 Then 0")
            cSQL.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            cSQL.AppendLine("               End")
            cSQL.AppendLine("             End) As VlBaseCalculoIcms,")
            cSQL.AppendLine("          Sum(Case When Cd_Operacao = 90 then 0")
            cSQL.AppendLine("          When Cd_Operacao = 91 then 0")
            cSQL.AppendLine("          When Cd_Operacao = 92 then 0")
            cSQL.AppendLine("          When Cd_Operacao = 93 then 0")
            cSQL.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            cSQL.AppendLine("                    When 0 Then 0")
            cSQL.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2)")
            cSQL.AppendLine("               End")
            cSQL.AppendLine("             End) As VlIcms,")
            ' The ST columns are constant zeros so that both branches return the same column set.
            cSQL.AppendLine("          0 As VlBaseCalculoIcmsSt,")
            cSQL.AppendLine("          0 As VlIcmsSTItem")
            cSQL.AppendLine("FROM      NotaSaida")
            cSQL.AppendLine("          INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            cSQL.AppendLine("                     And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            cSQL.AppendLine("          INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            cSQL.AppendLine("                     And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            cSQL.AppendLine("                     And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            cSQL.AppendLine("          INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            cSQL.AppendLine("                     And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            cSQL.AppendLine("WHERE     NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' This branch matches @CdSequencialNota against Cd_SequencialNota, while the entry
            ' branch matches the same parameter against No_Entrada.
            cSQL.AppendLine("                And NotaSaida.Cd_SequencialNota = @CdSequencialNota")
            cSQL.AppendLine("GROUP BY  ItemNotaSaida.No_SitTributaria,")
            cSQL.AppendLine("          ItemNotaSaida.Cd_CfopItem,")
            cSQL.AppendLine("          ItemNotaSaida.Tx_Icms")
        End If

        Return cSQL.ToString

    End Function

#End Region

#Region " Registro C197 "

    ''' <summary>
    ''' Builds the C197 adjustment rows for one note. CdOperacao 97 reads an exit note from
    ''' NotaSaida. Any other value builds a UNION ALL of two queries over the entry note.
    ''' </summary>
    Friend Shared Function _registroSpedC197SQL(CdOperacao As Integer) As String
        Dim cSQL As New StringBuilder

        If CdOperacao = 97 Then
            ' In this branch the note's Vl_TotalLiquido fills both the base and the difference
            ' columns, and the rate and product are 0.
            cSQL.AppendLine("Select 'MG41000015' As CdAjuste,")
            cSQL.AppendLine("        '' As DsComplementar,")
            cSQL.AppendLine("        0 as CdProdutoItem,")
            cSQL.AppendLine("        NotaSaida.Vl_TotalLiquido As VlBaseCalculoDiferencaAliquotaICMS,")
            cSQL.AppendLine("        0 As TxDiferencaAliquotaIcms,")
            cSQL.AppendLine("        NotaSaida.Vl_TotalLiquido As VlDiferencaICMS,")
            cSQL.AppendLine("        0 As VlOutrasDiferencaAliquota")
            cSQL.AppendLine("From    NotaSaida")
            cSQL.AppendLine("Where   NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' The argument is written into the text as a literal, so in this branch the filter
            ' always reads Cd_Operacao = 97.
            cSQL.Append("        And NotaSaida.Cd_Operacao = ").AppendLine(CdOperacao.ToString())
            ' Only notes whose No_StatusNFe is 1 or 4 qualify.
            cSQL.AppendLine(vbTab & vbTab & "And No_StatusNFe IN (1,4)")
            cSQL.AppendLine(vbTab & vbTab & "And NotaSaida.Cd_SequencialNota = @CdSequencialNota")
        Else
            cSQL.AppendLine("")

            ' The first half returns one row per product and differential rate. Items whose
            ' product code is Integer.MaxValue, or whose differential base is not positive, are
            ' skipped. The difference is rounded per item, so a base of 200 at 6 gives 12.00.
            cSQL.AppendLine("        Select 'MG70000001' As CdAjuste,")
            cSQL.AppendLine("        'Diferencial de Aliquota (operacao propria) a apurar' As DsComplementar,")
            cSQL.AppendLine("         ItemNotaEntrada.Cd_ProdutoItem as CdProdutoItem,")
            cSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS) As VlBaseCalculoDiferencaAliquotaICMS,")
            cSQL.AppendLine("         ItemNotaEntrada.Tx_DiferencaAliquotaIcms as TxDiferencaAliquotaIcms,")
            cSQL.AppendLine("         Sum(Round(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS * ItemNotaEntrada.Tx_DiferencaAliquotaIcms / 100, 2)) As VlDiferencaICMS,")
            cSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_OutrasDiferencaAliquota) As VlOutrasDiferencaAliquota")
            cSQL.AppendLine("From NotaEntrada")
            cSQL.AppendLine("         INNER Join TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            cSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            cSQL.AppendLine("         INNER Join ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            cSQL.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            cSQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            cSQL.AppendLine("         And NotaEntrada.No_Entrada = @CdSequencialNota")
            ' Integer.MaxValue is concatenated as the text 2147483647. This half excludes exactly
            ' the product code that the second half requires.
            cSQL.AppendLine(vbTab & vbTab & " And ItemNotaEntrada.Cd_ProdutoItem <> " & Integer.MaxValue)
            cSQL.AppendLine("         And ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS > 0")
            cSQL.AppendLine("GROUP BY ItemNotaEntrada.Cd_ProdutoItem,")
            cSQL.AppendLine("         ItemNotaEntrada.Tx_DiferencaAliquotaIcms")

            cSQL.AppendLine("")
            ' UNION ALL keeps duplicates and matches columns by position. Both halves must keep
            ' the same seven columns in the same order with compatible types.
            cSQL.AppendLine("            UNION ALL")
            cSQL.AppendLine("")

            ' The second half has no GROUP BY, so it yields one row per item with product code
            ' Integer.MaxValue and CFOP '1603'. Each row repeats the note's Vl_Total, so two such
            ' items give two identical rows.
            cSQL.AppendLine("Select 'MG11000015' As CdAjuste,")
            cSQL.AppendLine("        '' As DsComplementar,")
            cSQL.AppendLine("        0 as CdProdutoItem,")
            cSQL.AppendLine("        NotaEntrada.Vl_Total As VlBaseCalculoDiferencaAliquotaICMS,")
            cSQL.AppendLine("        0 as TxDiferencaAliquotaIcms,")
            cSQL.AppendLine("        NotaEntrada.Vl_Total As VlDiferencaICMS,")
            cSQL.AppendLine("        0 As VlOutrasDiferencaAliquota")
            cSQL.AppendLine("From NotaEntrada")
            cSQL.AppendLine("         INNER Join TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            cSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            cSQL.AppendLine("         INNER Join ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            cSQL.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            cSQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            cSQL.AppendLine("         And NotaEntrada.No_Entrada = @CdSequencialNota")
            cSQL.AppendLine("         And NotaEntrada.No_StatusNFe IN (1,4)")
            cSQL.AppendLine("         And ItemNotaEntrada.Cd_ProdutoItem = " & Integer.MaxValue)
            cSQL.AppendLine(vbTab & vbTab & " And ItemNotaEntrada.Cd_CfopItem = '1603'")
        End If

        Return cSQL.ToString

    End Function

#End Region

#Region " Registro C300 "

    ''' <summary>
    ''' Builds the C300 rows: exit notes of Cd_TipoNF 102 in the period, one row per model, series,
    ''' subseries and emission day. Each row carries the note-number range and the net total. PIS
    ''' and COFINS are constant zeros.
    ''' </summary>
    Friend Shared Function _registroSpedC300SQL() As String

        Dim cSQL As New StringBuilder
        cSQL.AppendLine("")
        cSQL.AppendLine("SELECT   TipoNF.Ds_ModeloNF as DsModeloNF, --02")
        cSQL.AppendLine("         TipoNF.Ds_Serie as DsSerie, --3")
        cSQL.AppendLine("         TipoNF.Cd_SubSerie as CdSubSerie, --4")
        ' Min and Max give the first and last number in the group whether or not numbers are
        ' missing in between. Notes 10, 11 and 14 on one day give 10 and 14.
        cSQL.AppendLine("         Min (NotaSaida.No_Nota) As NoNotaInicial, --5")
        cSQL.AppendLine("         Max (NotaSaida.No_Nota) As NoNotaFinal, --6")
        cSQL.AppendLine("         Convert(Date, NotaSaida.Dt_Emissao) As DtEmissao , --7")
        cSQL.AppendLine("         SUM(NotaSaida.Vl_TotalLiquido) As VlTotalLiquido, -- 08")
        cSQL.AppendLine("         0 As VlPis,")
        cSQL.AppendLine("         0 As VlCofins")
        cSQL.AppendLine("FROM     NotaSaida")
        cSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        cSQL.AppendLine("            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        cSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        cSQL.AppendLine("         And NotaSaida.Cd_TipoNF = 102")
        ' Between includes both ends, and converting to Date drops the time. A note issued late on
        ' @DtFinal is therefore still included.
        cSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
        ' Only statuses 2 and 5 are excluded here, so status 3 notes count in this register
        ' although C190 leaves them out.
        cSQL.AppendLine("         And NotaSaida.No_StatusNFe Not In (2,5)")
        cSQL.AppendLine("GROUP BY TipoNF.Ds_ModeloNF,")
        cSQL.AppendLine("         TipoNF.Ds_Serie,")
        cSQL.AppendLine("         TipoNF.Cd_SubSerie,")
        ' The group uses the date part of Dt_Emissao, so all notes of the same day share one
        ' row.
        cSQL.AppendLine("         Convert(Date, NotaSaida.Dt_Emissao)")

        Return cSQL.ToString
    End Function

#End Region

#Region " Registro C310 "

    ''' <summary>
    ''' Builds the C310 list of notes flagged Ic_Cancelada = 1 for one note type and one emission
    ''' day. The GROUP BY has no aggregate, so it returns each type and number pair once.
    ''' </summary>
    Friend Shared Function _registroSpedC310SQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("")
        cSQL.AppendLine("Select   NotaSaida.Cd_TipoNF,")
        cSQL.AppendLine("         NotaSaida.No_Nota As NoNota")
        cSQL.AppendLine("FROM     NotaSaida")
        cSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        cSQL.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        ' The comparison uses the date part only, so a day-level @DtEmissao matches notes issued
        ' at any time that day.
        cSQL.AppendLine(" And Convert(Date, NotaSaida.Dt_Emissao) = @DtEmissao")
        cSQL.AppendLine(" And NotaSaida.Ic_Cancelada = 1")
        cSQL.AppendLine("GROUP BY NotaSaida.Cd_TipoNF, ")
        cSQL.AppendLine("         NotaSaida.No_Nota")

        Return cSQL.ToString
    End Function

#End Region

#Region " Registro C320 "

    ''' <summary>
    ''' Builds the C320 totals for one note type and day, grouped by tax situation, CFOP and rate.
    ''' Cd_Operacao is also in the GROUP BY because the CASE reads it outside the aggregate. As a
    ''' result, the same situation, CFOP and rate can come back as several rows, one per operation.
    ''' </summary>
    Friend Shared Function _registroSpedC320SQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("")
        cSQL.AppendLine("Select   ItemNotaSaida.No_SitTributaria As NoSitTributaria, ")
        cSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem As CdCfopItem,")
        cSQL.AppendLine("         ItemNotaSaida.Tx_Icms As TxIcms,")

        ' Base and ICMS are 0 for operations 90 to 93 and for a null or 0 rate. Otherwise the
        ' per-item rounded values are summed inside the group.
        cSQL.AppendLine("         Case When NotaSaida.Cd_Operacao = 90 Then 0")
        cSQL.AppendLine("              When NotaSaida.Cd_Operacao = 91 Then 0")
        cSQL.AppendLine("              When NotaSaida.Cd_Operacao = 92 Then 0")
        cSQL.AppendLine("              When NotaSaida.Cd_Operacao = 93 Then 0")
        cSQL.AppendLine("              Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
        cSQL.AppendLine("                When 0 Then 0")
        cSQL.AppendLine("                Else Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2))")
        cSQL.AppendLine("           End")
        cSQL.AppendLine("         End As VlBaseCalculoIcms,")

        cSQL.AppendLine("         Case When NotaSaida.Cd_Operacao = 90 Then 0")
        cSQL.AppendLine("              When NotaSaida.Cd_Operacao = 91 Then 0")
        cSQL.AppendLine("              When NotaSaida.Cd_Operacao = 92 Then 0")
        cSQL.AppendLine("              When NotaSaida.Cd_Operacao = 93 Then 0")
        cSQL.AppendLine("              Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
        cSQL.AppendLine("                When 0 Then 0")
        cSQL.AppendLine("                Else Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2))")
        cSQL.AppendLine("           End")
        cSQL.AppendLine("         End As VlIcms,")

        ' VlTotalItem is the rounded gross value with no discount subtracted, unlike the exit
        ' branch of C190.
        cSQL.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlTotalItem,")
        cSQL.AppendLine("         0 As VlReducaoBaseCalculo")
        cSQL.AppendLine("FROM     NotaSaida")
        cSQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        cSQL.AppendLine("            And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        cSQL.AppendLine("            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        cSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        cSQL.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        cSQL.AppendLine(" And Convert(Date, NotaSaida.Dt_Emissao) = @DtEmissao")
        cSQL.AppendLine("GROUP BY ItemNotaSaida.No_SitTributaria, ")
        cSQL.AppendLine("         ItemNotaSaida.Cd_CfopItem, ")
        cSQL.AppendLine("         ItemNotaSaida.Tx_Icms, ")
        cSQL.AppendLine("         NotaSaida.Cd_Operacao")

        Return cSQL.ToString
    End Function

#End Region

#Region " Registro C321 "

    ''' <summary>
    ''' Builds the C321 per-product detail for one note type, day, tax situation, CFOP and rate,
    ''' summing quantity, value, ICMS, PIS and COFINS. The base applies the item's Tx_BaseCalculo
    ''' percentage: 2 * 50 = 100 at 80 gives 80.00. ICMS is rounded once from the unrounded base, so
    ''' at 18 that gives 14.40.
    ''' </summary>
    Friend Shared Function _registroSpedC321SQL() As String
        Dim cSQL As New StringBuilder

        cSQL.AppendLine("")
        cSQL.AppendLine("Select   ItemNotaSaida.Cd_Produto, ")
        cSQL.AppendLine("         Produto.Cd_Unidade,")
        cSQL.AppendLine("         ItemNotaSaida.Tx_Icms,")
        cSQL.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade) As Qt_Unidade,")
        cSQL.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As Vl_TotalItem,")
        cSQL.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * (ItemNotaSaida.Tx_BaseCalculo / 100),2)) As Vl_BaseCalculoICMS,")
        cSQL.AppendLine("         Sum(Round((ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * (ItemNotaSaida.Tx_BaseCalculo / 100)) * ItemNotaSaida.Tx_Icms / 100,2)) As Vl_ICMS,")

        ' PIS and COFINS are computed only when No_CstPisCofins is 1, using the company-wide rates
        ' in EmpresaUsuaria rather than any item rate. Every other code gives 0, so 100 at a 1.65
        ' PIS rate gives 1.65.
        cSQL.AppendLine("         Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * EmpresaUsuaria.Tx_Pis / 100,2)")
        cSQL.AppendLine("         When ItemNotaSaida.No_CstPisCofins In (4,5,6,7,8,9) Then 0")
        cSQL.AppendLine("              Else 0")
        cSQL.AppendLine("         End) As Vl_Pis,")

        cSQL.AppendLine("         Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * EmpresaUsuaria.Tx_Cofins / 100,2)")
        cSQL.AppendLine("                  When ItemNotaSaida.No_CstPisCofins In (4,5,6,7,8,9) Then 0")
        cSQL.AppendLine("                  Else 0")
        cSQL.AppendLine("             End) As Vl_Cofins")

        cSQL.AppendLine("FROM     NotaSaida")
        cSQL.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        cSQL.AppendLine("            And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        cSQL.AppendLine("            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        cSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        cSQL.AppendLine("            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' No columns are read from GrupoTributacaoPIS. The inner join only drops products without
        ' a matching group, and a missing EmpresaUsuaria row drops every item.
        cSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        cSQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        cSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        cSQL.AppendLine(" And NotaSaida.Cd_TipoNF = @CdTipoNF")
        cSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) = @DtEmissao")
        cSQL.AppendLine("         And ItemNotaSaida.No_SitTributaria = @NoSitTributaria")
        cSQL.AppendLine("         And ItemNotaSaida.Cd_CfopItem = @CdCfopItem")
        ' The rate is matched with plain equality. Under standard null comparison, a group whose
        ' rate is null gets no detail rows.
        cSQL.AppendLine("         And ItemNotaSaida.Tx_Icms = @TxIcms")
        cSQL.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto,")
        cSQL.AppendLine("         Produto.Cd_Unidade,")
        cSQL.AppendLine("         ItemNotaSaida.Tx_Icms")

        Return cSQL.ToString
    End Function

#End Region

#Region " Registro C400 "

    ''' <summary>
    ''' Builds the C400 list of printers that have at least one MapaResumoECF row in the period,
    ''' with their model description. Distinct collapses the one row per day into one per printer,
    ''' ordered by No_Impressora.
    ''' </summary>
    Friend Shared Function _registroSpedC400SQL() As String
        Dim cSQL As New StringBuilder

        cSQL.AppendLine("")
        cSQL.AppendLine("Select   Distinct")
        cSQL.AppendLine("         ECF.No_Serie As NoSerie,")
        cSQL.AppendLine("         ECF.No_Impressora As NoImpressora,")
        cSQL.AppendLine("         ModeloECF.Ds_ModeloECF As DsModeloECF")
        cSQL.AppendLine("FROM     ECF")
        cSQL.AppendLine("         INNER JOIN ModeloECF On ModeloECF.Cd_ModeloECF = ECF.Cd_ModeloECF")
        cSQL.AppendLine("         INNER JOIN MapaResumoECF On MapaResumoECF.Cd_PessoaUsuaria = ECF.Cd_PessoaUsuaria")
        cSQL.AppendLine("                    And MapaResumoECF.No_Impressora = ECF.No_Impressora")
        cSQL.AppendLine("WHERE    ECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        cSQL.AppendLine("         And MapaResumoECF.Dt_Movimento Between  @DtInicio And @DtFinal")
        cSQL.AppendLine("ORDER BY ECF.No_Impressora")

        Return cSQL.ToString

    End Function

#End Region

#Region " Registro C405 "

    ''' <summary>
    ''' Builds the C405 rows for one printer, one per summary day in the period. Gross sales is the
    ''' final grand total minus the initial one, and net sales also subtracts cancellations and
    ''' discounts. For example, 10500 - 10000 = 500 gross, and 500 - 20 - 30 = 450 net.
    ''' </summary>
    Friend Shared Function _registroSpedC405SQL() As String
        Dim cSQL As New StringBuilder

        cSQL.AppendLine("")
        cSQL.AppendLine("SELECT   MapaResumoECF.Dt_Movimento as DtMovimento ,")
        cSQL.AppendLine("         MapaResumoECF.No_Impressora as NoImpressora ,")
        cSQL.AppendLine("         MapaResumoECF.No_ContadorReinicioDeOperacao as NoContadorReinicioDeOperacao ,")
        cSQL.AppendLine("         MapaResumoECF.Qt_ContReducoes as QtContReducoes ,")
        cSQL.AppendLine("         MapaResumoECF.No_CupomFiscalFinal as NoCupomFiscalFinal,")
        cSQL.AppendLine("         MapaResumoECF.Vl_GTotalFinal as VlGTotalFinal,")
        cSQL.AppendLine("         MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial As VlVendaBruta,")
        cSQL.AppendLine("         MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial - MapaResumoECF.Vl_Cancelamentos - MapaResumoECF.Vl_Descontos As VlVendaLiquida,")
        ' ReducaoZ is left-joined so days without a reading still appear. Their operation count
        ' falls back to the final coupon number plus 3, so coupon 120 gives 123.
        cSQL.AppendLine("         IsNull(ReducaoZ.Qt_ContOperacoes,MapaResumoECF.No_CupomFiscalFinal + 3) As QtContOperacoes")
        cSQL.AppendLine("FROM     MapaResumoECF")
        cSQL.AppendLine("         LEFT JOIN ReducaoZ On ReducaoZ.Cd_PessoaUsuaria = MapaResumoECF.Cd_PessoaUsuaria")
        cSQL.AppendLine("                 And ReducaoZ.No_Impressora = MapaResumoECF.No_Impressora")
        cSQL.AppendLine("                 And ReducaoZ.Dt_Movimento = MapaResumoECF.Dt_Movimento")
        cSQL.AppendLine("WHERE    MapaResumoECF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        cSQL.AppendLine("         And MapaResumoECF.No_Impressora = @NoImpressora")
        cSQL.AppendLine(" And MapaResumoECF.Dt_Movimento Between  @DtInicio And @DtFinal")
        ' The net expression is repeated because WHERE cannot use a SELECT alias. Days whose net
        ' is zero or negative are dropped.
        cSQL.AppendLine("         And (MapaResumoECF.Vl_GTotalFinal - MapaResumoECF.Vl_GTotalInicial - MapaResumoECF.Vl_Cancelamentos - MapaResumoECF.Vl_Descontos > 0)")
        cSQL.AppendLine("ORDER BY MapaResumoECF.Dt_Movimento")

        Return cSQL.ToString
    End Function

#End Region

End Class
