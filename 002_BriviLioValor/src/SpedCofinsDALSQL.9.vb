' Builds T-SQL command texts and returns them as plain strings for other SpedCofinsDALSQL code to
' run. The queries gather figures for the C-block records: inbound-item totals with PIS and COFINS
' per supplier, entry CST and CFOP; the ICMS breakdown of one inbound or outbound note;
' rate-difference totals; daily summaries of outbound notes, with their cancelled notes and
' per-item detail. None of these functions opens a connection. Each one appends lines to a
' StringBuilder and returns the text, and the caller must bind every @ parameter named in it. The
' net item total and the zeroing rule for operation codes 90 to 93 each appear in more than one
' query, so a change to one copy needs the same change in the others.
Imports System.Text

Partial Class SpedCofinsDALSQL

    Friend Shared Function _registroSpedC191PisCofinsSQL() As String

        Dim lcSQL As New StringBuilder
        lcSQL.AppendLine("")
        lcSQL.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        lcSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        lcSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        ' Net item total is gross minus the flat discount, minus the percent discount, minus
        ' quantity times the general-discount share, plus quantity times expenses, plus ST ICMS
        ' and IPI, with each term rounded to cents. Example: total 100, discount 5, rate 10 %,
        ' quantity 2, share 1.50, expenses 2, ST 6, IPI 3 gives 100 − 5 − 10 − 3 + 4 + 6 + 3 = 95.
        lcSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As Vl_Total,")
        lcSQL.AppendLine("         IsNull(Sum(ItemNotaEntrada.Vl_BCPis),0) As Vl_BaseCalculo,")
        lcSQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        ' PIS is rounded per item and then summed, so it can differ by cents from the summed base
        ' times the rate. Example: a base of 123.45 at 1.65 % gives 2.04 for that item. IsNull
        ' yields 0 when every base in the group is null.
        lcSQL.AppendLine("         IsNull(Sum(Round(ItemNotaEntrada.Vl_BCPis * EmpresaUsuaria.Tx_Pis / 100, 2)), 0) As Vl_Pis,")
        ' The LEFT JOIN keeps items whose CFOP has no parameter row, and those items get an empty
        ' account string instead of being dropped.
        lcSQL.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")

        lcSQL.AppendLine("FROM     EmpresaUsuaria")
        lcSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        lcSQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        lcSQL.AppendLine("         INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria= ItemNotaEntrada.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        lcSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        lcSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        lcSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        ' This join must match at most one parameter row per company and CFOP. A second match
        ' would repeat each item row and double its sums.
        lcSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")

        ' Between includes both @DtInicio and @DtFinal. The literal '55' keeps only note types of
        ' model 55.
        lcSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lcSQL.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        lcSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        ' This query binds @CdProduto, as the COFINS query does.
        lcSQL.AppendLine("         And ItemNotaEntrada.Cd_ProdutoItem = @CdProduto")

        ' Tx_Pis and the account are grouped because they are selected without an aggregate. The
        ' rate splits groups only if the company has more than one EmpresaUsuaria row.
        lcSQL.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        lcSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        lcSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        lcSQL.AppendLine("         EmpresaUsuaria.Tx_Pis,")
        lcSQL.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")

        Return lcSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the same query as the PIS version, with the COFINS base, company COFINS rate and
    ''' COFINS value in place of the PIS ones. Joins, filters and grouping keys are otherwise
    ''' identical, so both results are keyed by supplier, entry CST and CFOP.
    ''' </summary>
    Friend Shared Function _registroSpedC195PisCofinsSQL() As String

        Dim lcSQL As New StringBuilder
        lcSQL.AppendLine("")
        lcSQL.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        lcSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        lcSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        lcSQL.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As Vl_Total,")
        lcSQL.AppendLine("         IsNull(Sum(ItemNotaEntrada.Vl_BCCofins),0) As Vl_BaseCalculo,")
        lcSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        ' Rounding is also per item here. Example: a base of 200.00 at 7.6 % gives 15.20 for that
        ' item.
        lcSQL.AppendLine("         IsNull(Sum(Round(ItemNotaEntrada.Vl_BCCofins * EmpresaUsuaria.Tx_Cofins / 100, 2)), 0) As Vl_Cofins,")
        lcSQL.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")

        lcSQL.AppendLine("FROM     EmpresaUsuaria")
        lcSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        lcSQL.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        lcSQL.AppendLine("         INNER JOIN NotaEntrada On NotaEntrada.Cd_PessoaUsuaria= ItemNotaEntrada.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And NotaEntrada.No_Entrada = ItemNotaEntrada.No_Entrada")
        lcSQL.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = NotaEntrada.Cd_Fornecedor")
        lcSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        lcSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        lcSQL.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        lcSQL.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")

        lcSQL.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lcSQL.AppendLine("         And NotaEntrada.Dt_Entrega Between  @DtInicio And @DtFinal")
        lcSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '55'")
        lcSQL.AppendLine("         And ItemNotaEntrada.Cd_ProdutoItem = @CdProduto")

        lcSQL.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        lcSQL.AppendLine("         GrupoTributacaoPIS.No_CstEntrada,")
        lcSQL.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
        lcSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins,")
        lcSQL.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")

        Return lcSQL.ToString

    End Function

    Friend Shared Function _registroSpedC190SQL(ByVal NoOperacao As Integer) As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        ' Removes a #Temp left in the session by an earlier run. Without this, Create Table fails
        ' when the same connection runs the query twice.
        sql.AppendLine("If object_id('tempdb..#Temp') is not NULL")
        sql.AppendLine("DROP TABLE #Temp")

        If NoOperacao = 0 Then
            sql.AppendLine("")
            ' Four-character situation codes are mapped to '060' before the insert, so the mapped
            ' value always fits this three-character column.
            sql.AppendLine("Create Table #Temp(")
            sql.AppendLine("             No_SitTributaria Varchar(3),")
            sql.AppendLine("             Cd_CfopItem Varchar(4),")
            sql.AppendLine("             Tx_Icms Money,")
            sql.AppendLine("             Vl_Total Money,")
            sql.AppendLine("             Vl_BaseCalculoIcms Money,")
            sql.AppendLine("             Vl_Icms Money,")
            sql.AppendLine("             Vl_BaseCalculoIcmsSt Money,")
            sql.AppendLine("             Vl_IcmsSTItem Money)")
            sql.AppendLine("")
            sql.AppendLine("INSERT INTO #Temp")
            ' Code mapping: '000' stays only when the entry type is 10 and otherwise becomes
            ' '060'. '010', '020', '030', '070' and any four-character code become '060', and all
            ' other codes pass through. Example: '040' stays '040', and '000' on entry type 5
            ' becomes '060'.
            sql.AppendLine("Select Case ItemNotaEntrada.No_SitTributaria")
            sql.AppendLine("              When '000' Then")
            sql.AppendLine("                   Case When NotaEntrada.No_TipoEntrada = 10 Then ItemNotaEntrada.No_SitTributaria")
            sql.AppendLine("                        Else '060'")
            sql.AppendLine("                   End")
            sql.AppendLine("              Else Case When ItemNotaEntrada.No_SitTributaria = '010' Then '060'")
            sql.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '020' Then '060'")
            sql.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '030' Then '060'")
            sql.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '070' Then '060'")
            sql.AppendLine("                        When Len(ItemNotaEntrada.No_SitTributaria) = 4 Then '060'")
            sql.AppendLine("                        Else ItemNotaEntrada.No_SitTributaria")
            sql.AppendLine("                   End")
            sql.AppendLine("         End AS NoSitTributaria,")
            sql.AppendLine("         ItemNotaEntrada.Cd_CfopItem as CdCfopItem,")
            sql.AppendLine("         ItemNotaEntrada.Tx_IcmsRegistroEntrada As TxIcms,")
            sql.AppendLine("         Sum(ItemNotaEntrada.Vl_TotalItem - ItemNotaEntrada.Vl_DescontoItem - Round((ItemNotaEntrada.Vl_TotalItem * ItemNotaEntrada.Tx_DescontoItem / 100), 2) - Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_RateioDescontoGeral, 2) + Round(ItemNotaEntrada.Qt_UnidadeItem * ItemNotaEntrada.Vl_Despesas, 2) + Round(ItemNotaEntrada.Vl_IcmsSTItem, 2) + Round(ItemNotaEntrada.Vl_IpiItem, 2)) As VlTotal,")
            sql.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada) As VlBaseCalculoIcms,")
            ' ICMS is rounded per item from the record base and record rate before summing.
            ' Example: a base of 50.00 at 12 % gives 6.00.
            sql.AppendLine("         Sum(Round(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada * ItemNotaEntrada.Tx_IcmsRegistroEntrada / 100,2)) As VlIcms,")
            sql.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoIcmsSt) As VlBaseCalculoIcmsSt,")
            sql.AppendLine("         Sum(ItemNotaEntrada.Vl_IcmsSTItem) As VlIcmsSTItem")
            sql.AppendLine("FROM     NotaEntrada")
            sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            sql.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            sql.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            sql.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            sql.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            sql.AppendLine("         And NotaEntrada.No_Entrada = @CdSequencialNota")
            ' The CASE is repeated here because SQL Server cannot group by a select alias.
            ' No_TipoEntrada is added because the CASE reads it, which can leave several rows per
            ' mapped code in #Temp.
            sql.AppendLine("GROUP BY Case ItemNotaEntrada.No_SitTributaria")
            sql.AppendLine("              When '000' Then")
            sql.AppendLine("                   Case When NotaEntrada.No_TipoEntrada = 10 Then ItemNotaEntrada.No_SitTributaria")
            sql.AppendLine("                        Else '060'")
            sql.AppendLine("                   End")
            sql.AppendLine("              Else Case When ItemNotaEntrada.No_SitTributaria = '010' Then '060'")
            sql.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '020' Then '060'")
            sql.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '030' Then '060'")
            sql.AppendLine("                        When ItemNotaEntrada.No_SitTributaria = '070' Then '060'")
            sql.AppendLine("                        When Len(ItemNotaEntrada.No_SitTributaria) = 4 Then '060'")
            sql.AppendLine("                        Else ItemNotaEntrada.No_SitTributaria")
            sql.AppendLine("                   End")
            sql.AppendLine("         End,")
            sql.AppendLine("         ItemNotaEntrada.Cd_CfopItem,")
            sql.AppendLine("         ItemNotaEntrada.Tx_IcmsRegistroEntrada,")
            sql.AppendLine("         NotaEntrada.No_TipoEntrada")
            sql.AppendLine("")
            ' This second pass re-sums #Temp by mapped code, CFOP and rate. It merges rows that
            ' differ only in entry type, so each key appears once in the result.
            sql.AppendLine("SELECT   No_SitTributaria as NoSitTributaria,")
            sql.AppendLine("         Cd_CfopItem as CdCfopItem,")
            sql.AppendLine("         Tx_Icms as TxIcms,")
            sql.AppendLine("         Sum(Vl_Total) As VlTotal,")
            sql.AppendLine("         Sum(Vl_BaseCalculoIcms) As VlBaseCalculoIcms,")
            sql.AppendLine("         Sum(Vl_Icms) As VlIcms,")
            sql.AppendLine("         Sum(Vl_BaseCalculoIcmsSt) As VlBaseCalculoIcmsSt,")
            sql.AppendLine("         Sum(Vl_IcmsSTItem) As VlIcmsSTItem")
            sql.AppendLine("FROM     #Temp")
            sql.AppendLine("GROUP BY No_SitTributaria,")
            sql.AppendLine("         Cd_CfopItem,")
            sql.AppendLine("         Tx_Icms")
        ElseIf NoOperacao = 1 Then
            sql.AppendLine("")
            ' The outbound branch groups directly, without a temp table, and reports the situation
            ' code as stored, with no mapping.
            sql.AppendLine("SELECT    ItemNotaSaida.No_SitTributaria as NoSitTributaria,")
            sql.AppendLine("          ItemNotaSaida.Cd_CfopItem as CdCfopItem,")
            sql.AppendLine("          ItemNotaSaida.Tx_Icms as TxIcms,")
            ' This total is quantity times unit price rounded, minus the item discount. Example:
            ' quantity 2, price 12.50 and discount 1 give 24.00.
            sql.AppendLine("          Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) - ItemNotaSaida.Vl_DescontoItem) As VlTotal,")
            ' Operation codes 90 to 93, and a null or zero rate, give zero base and zero ICMS.
            ' Otherwise the base is the rounded undiscounted product. Example: quantity 2, price
            ' 12.50, rate 18 gives a base of 25.00 and ICMS of 4.50.
            sql.AppendLine("          Sum(Case When Cd_Operacao = 90 then 0")
            sql.AppendLine("          When Cd_Operacao = 91 then 0")
            sql.AppendLine("          When Cd_Operacao = 92 then 0")
            sql.AppendLine("          When Cd_Operacao = 93 then 0")
            sql.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            sql.AppendLine("                    When 0 Then 0")
            sql.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            sql.AppendLine("               End")
            sql.AppendLine("             End) As VlBaseCalculoIcms,")
            sql.AppendLine("          Sum(Case When Cd_Operacao = 90 then 0")
            sql.AppendLine("          When Cd_Operacao = 91 then 0")
            sql.AppendLine("          When Cd_Operacao = 92 then 0")
            sql.AppendLine("          When Cd_Operacao = 93 then 0")
            sql.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            sql.AppendLine("                    When 0 Then 0")
            sql.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2)")
            sql.AppendLine("               End")
            sql.AppendLine("             End) As VlIcms,")
            ' The ST columns are constant zeros so this branch exposes the same eight columns as
            ' the inbound one.
            sql.AppendLine("          0 As VlBaseCalculoIcmsSt,")
            sql.AppendLine("          0 As VlIcmsSTItem")
            sql.AppendLine("FROM      NotaSaida")
            sql.AppendLine("          INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            sql.AppendLine("                     And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            sql.AppendLine("          INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            sql.AppendLine("                     And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            sql.AppendLine("                     And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            sql.AppendLine("          INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            sql.AppendLine("                     And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            sql.AppendLine("WHERE     NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            ' The outbound note is matched on Cd_SequencialNota, while the inbound branch matches
            ' No_Entrada. Both compare against @CdSequencialNota.
            sql.AppendLine("                And NotaSaida.Cd_SequencialNota = @CdSequencialNota")
            sql.AppendLine("GROUP BY  ItemNotaSaida.No_SitTributaria,")
            sql.AppendLine("          ItemNotaSaida.Cd_CfopItem,")
            sql.AppendLine("          ItemNotaSaida.Tx_Icms")
        End If

        Return sql.ToString

    End Function

    Friend Shared Function _registroSpedC197SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemNotaEntrada.Cd_ProdutoItem as CdProdutoItem,")
        sql.AppendLine("         Sum(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS) As VlBaseCalculoDiferencaAliquotaICMS,")
        sql.AppendLine("         ItemNotaEntrada.Tx_DiferencaAliquotaIcms as TxDiferencaAliquotaIcms,")
        ' Rounding is per item. Example: a base of 200.00 at 5 % gives 10.00. The rate is a
        ' grouping key, so a product bought at two rates yields two rows.
        sql.AppendLine("         Sum(Round(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS * ItemNotaEntrada.Tx_DiferencaAliquotaIcms / 100,2)) As VlDiferencaICMS,")
        sql.AppendLine("         Sum(ItemNotaEntrada.Vl_OutrasDiferencaAliquota) As VlOutrasDiferencaAliquota")
        sql.AppendLine("FROM     NotaEntrada")
        sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        sql.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sql.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And NotaEntrada.No_Entrada = @CdSequencialNota")
        sql.AppendLine("         And ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS > 0")
        sql.AppendLine("GROUP BY ItemNotaEntrada.Cd_ProdutoItem,")
        sql.AppendLine("         ItemNotaEntrada.Tx_DiferencaAliquotaIcms")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns one row per emission day, model, series and subseries for one company's outbound
    ''' notes of type 102 in a date range. Notes with No_StatusNFe 2 or 5 are excluded. Min and Max
    ''' of the note number give the first and last note in each group.
    ''' </summary>
    Friend Shared Function _registroSpedC300SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        ' The trailing -- remarks stay inside the SQL text. They are harmless only because
        ' AppendLine ends each line; joining these lines with Append would comment out the rest of
        ' the query.
        sql.AppendLine("SELECT   TipoNF.Ds_ModeloNF as DsModeloNF, --02")
        sql.AppendLine("         TipoNF.Ds_Serie as DsSerie, --3")
        sql.AppendLine("         TipoNF.Cd_SubSerie as CdSubSerie, --4")
        sql.AppendLine("         Min (NotaSaida.No_Nota) As NoNotaInicial, --5")
        sql.AppendLine("         Max (NotaSaida.No_Nota) As NoNotaFinal, --6")
        ' The grouping uses only the date part of Dt_Emissao, as the filter does. So rows form
        ' one group per day.
        sql.AppendLine("         Convert(Date,NotaSaida.Dt_Emissao) As Dt_Emissao , --7")
        sql.AppendLine("         SUM(NotaSaida.Vl_TotalLiquido) As VlTotalLiquido, -- 08")
        ' PIS and COFINS are returned as constant zeros.
        sql.AppendLine("         0 As VlPis,")
        sql.AppendLine("         0 As VlCofins")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = 102")
        ' Converting to Date makes the range include every time on the final day. This is also why
        ' the grouping below uses the same conversion.
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
        sql.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (2,5)")
        sql.AppendLine("GROUP BY TipoNF.Ds_ModeloNF,")
        sql.AppendLine("         TipoNF.Ds_Serie,")
        sql.AppendLine("         TipoNF.Cd_SubSerie,")
        sql.AppendLine("         Convert(Date,NotaSaida.Dt_Emissao)")

        Return sql.ToString

    End Function

    Friend Shared Function _registroSpedC310SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   NotaSaida.Cd_TipoNF,")
        sql.AppendLine("         NotaSaida.No_Nota as NoNota")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine(" And Convert(Date, NotaSaida.Dt_Emissao) = @DtEmissao")
        sql.AppendLine(" And NotaSaida.Ic_Cancelada = 1")
        sql.AppendLine("GROUP BY NotaSaida.Cd_TipoNF, ")
        sql.AppendLine("         NotaSaida.No_Nota")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns ICMS totals for one type and emission day, grouped by situation code, CFOP and rate.
    ''' Cd_Operacao is also grouped, so the same code, CFOP and rate produce a separate row for each
    ''' operation code.
    ''' </summary>
    Friend Shared Function _registroSpedC320SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemNotaSaida.No_SitTributaria as NoSitTributaria, ")
        sql.AppendLine("         ItemNotaSaida.Cd_CfopItem as CdCfopItem,")
        sql.AppendLine("         ItemNotaSaida.Tx_Icms as TxIcms,")

        ' The CASE sits outside Sum. That is valid because Cd_Operacao and Tx_Icms are grouping
        ' columns, and it means the whole group is zeroed at once. Example: an operation 91 group
        ' gives base 0 even when its items have a rate.
        sql.AppendLine("         Case When NotaSaida.Cd_Operacao = 90 then 0")
        sql.AppendLine("              When NotaSaida.Cd_Operacao = 91 then 0")
        sql.AppendLine("              When NotaSaida.Cd_Operacao = 92 then 0")
        sql.AppendLine("              When NotaSaida.Cd_Operacao = 93 then 0")
        sql.AppendLine("              Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
        sql.AppendLine("                When 0 Then 0")
        ' In the non-zero branch the base is the sum of per-item rounded totals. Example: items of
        ' 25.00 and 10.00 at rate 18 give a base of 35.00 and ICMS of 4.50 + 1.80 = 6.30.
        sql.AppendLine("                Else Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2))")
        sql.AppendLine("           End")
        sql.AppendLine("         End As VlBaseCalculoIcms,")

        sql.AppendLine("         Case When NotaSaida.Cd_Operacao = 90 then 0")
        sql.AppendLine("              When NotaSaida.Cd_Operacao = 91 then 0")
        sql.AppendLine("              When NotaSaida.Cd_Operacao = 92 then 0")
        sql.AppendLine("              When NotaSaida.Cd_Operacao = 93 then 0")
        sql.AppendLine("              Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
        sql.AppendLine("                When 0 Then 0")
        sql.AppendLine("                Else Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2))")
        sql.AppendLine("           End")
        sql.AppendLine("         End As VlIcms,")
        ' This total ignores discounts, unlike the outbound branch of the C190 query, which
        ' subtracts Vl_DescontoItem.
        sql.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlTotalItem,")
        ' The base reduction is a constant zero.
        sql.AppendLine("         0 As VlReducaoBaseCalculo")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine(" And Convert(Date, NotaSaida.Dt_Emissao) = @DtEmissao")
        sql.AppendLine("GROUP BY ItemNotaSaida.No_SitTributaria, ")
        sql.AppendLine("         ItemNotaSaida.Cd_CfopItem, ")
        sql.AppendLine("         ItemNotaSaida.Tx_Icms, ")
        sql.AppendLine("         NotaSaida.Cd_Operacao")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns per-product detail for one type, emission day, situation code, CFOP and rate, which
    ''' are the keys the C320 query groups on apart from operation code. Each row has quantity,
    ''' total, ICMS on the reduced base, and PIS and COFINS.
    ''' </summary>
    Friend Shared Function _registroSpedC321SQL() As String

        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("")
        sql.AppendLine("SELECT   ItemNotaSaida.Cd_Produto, ")
        sql.AppendLine("         Produto.Cd_Unidade,")
        sql.AppendLine("         ItemNotaSaida.Tx_Icms,")
        sql.AppendLine("         Sum(ItemNotaSaida.Qt_Unidade) As Qt_Unidade,")
        sql.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As Vl_TotalItem,")
        ' The base applies the Tx_BaseCalculo percentage, and ICMS rounds once from the unrounded
        ' base. Example: quantity 4, price 10, base 60 %, rate 18 gives a total of 40.00, a base
        ' of 24.00 and ICMS of 4.32.
        sql.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * (ItemNotaSaida.Tx_BaseCalculo / 100),2)) As Vl_BaseCalculoICMS,")
        sql.AppendLine("         Sum(Round((ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * (ItemNotaSaida.Tx_BaseCalculo / 100)) * ItemNotaSaida.Tx_Icms / 100,2)) As Vl_ICMS,")
        ' Only CST 1 yields PIS. The listed codes and every other code give 0. PIS uses the
        ' undiscounted total, not the reduced base. Example: 40.00 at 1.65 % gives 0.66.
        sql.AppendLine("         Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * EmpresaUsuaria.Tx_Pis / 100,2)")
        sql.AppendLine("         When ItemNotaSaida.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("              Else 0")
        sql.AppendLine("         End) AS Vl_Pis,")
        sql.AppendLine("         Sum(Case When ItemNotaSaida.No_CstPisCofins = 1 Then Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * EmpresaUsuaria.Tx_Cofins / 100,2)")
        sql.AppendLine("                  When ItemNotaSaida.No_CstPisCofins IN (4,5,6,7,8,9) then 0")
        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) AS Vl_Cofins")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("            And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' This join adds no columns, but it drops any item whose product has no matching tax group
        ' row.
        sql.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        sql.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine(" And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) = @DtEmissao")
        sql.AppendLine("         And ItemNotaSaida.No_SitTributaria = @NoSitTributaria")
        sql.AppendLine("         And ItemNotaSaida.Cd_CfopItem = @CdCfopItem")
        ' Equality with a parameter never matches a null rate, so items with a null Tx_Icms are
        ' never returned here.
        sql.AppendLine("         And ItemNotaSaida.Tx_Icms = @TxIcms")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Produto.Cd_Unidade,")
        sql.AppendLine("         ItemNotaSaida.Tx_Icms")

        Return sql.ToString

    End Function

End Class
