' Builds SQL Server batch text for SPED fiscal queries. Each Friend Shared function returns a
' string, and the caller binds the named parameters before running it. The register 1900 batch
' uses @Cd_PessoaUsuaria, while the other functions use @CdPessoaUsuaria, so binding must follow
' the function chosen. The 1900 batch stages fiscal-receipt sales and outgoing-invoice sales in
' one temporary table, then regroups them so both sources share one total per key. _ICMSNormalSQL
' picks an entry-invoice or an exit-invoice ICMS sum from a flag. The other functions return a sum
' or a list of note numbers for one person and period.
Partial Class SpedFiscalDALSQL

#Region "Select"

    Friend Shared Function _registroSped1900SQL() As String
        Dim strQuery As New System.Text.StringBuilder

        strQuery.AppendLine("")
        strQuery.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        ' Top 0 makes each subquery return no row, so Cd_Modelo, Cd_Serie and Cd_SubSerie always
        ' take their Coalesce fallback literal for receipt rows, and all receipts group under that
        ' one fixed model code.
        strQuery.AppendLine("         Coalesce((Select Top 0 TipoNF.Ds_ModeloNF From TipoNF),'2D') As Cd_Modelo,")
        strQuery.AppendLine("         Coalesce((Select Top 0 TipoNF.Ds_Serie From TipoNF),'') As Cd_Serie,")
        ' Cd_SubSerie is text here, and #1900 takes its column types from this first SELECT, so
        ' invoice subseries values inserted later are converted to that type.
        strQuery.AppendLine("         Coalesce((Select Top 0 Convert(Varchar(11), TipoNF.Cd_SubSerie) From TipoNF),'') As Cd_SubSerie,")
        strQuery.AppendLine("         '00' As Cd_Situacao,")
        ' Each item is rounded to cents before summing, with Vl_AltFinalCupom taken off the unit
        ' price first, and the sum is rounded again. Example: 3 units at 10.005 with 0.005 off
        ' give 3 * 10.000 = 30.00. IsNull turns an all-NULL sum into 0.
        strQuery.AppendLine("         IsNull(Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2),0) As Vl_Total,")
        ' Counts distinct receipts (printer, number and issue date) within each group, so several
        ' items on one receipt count as one document.
        strQuery.AppendLine("         Count(Distinct Convert(Varchar(Max), CupomFiscal.No_Impressora) + '|' + Convert(Varchar(Max), Cupomfiscal.No_Cupomfiscal) + '|' + Convert(Varchar(Max), CupomFiscal.Dt_Emissao, 121)) As Qt_Documentos,")
        strQuery.AppendLine("         ItemCupomFiscal.No_CstPisCofins As No_CstSaida,")
        strQuery.AppendLine("         ItemCupomFiscal.Cd_CFOP As Cd_CFOP,")
        ' A CFOP without a ParametroSpedPisCofinsCfop row comes back NULL from the LEFT JOIN, and
        ' IsNull replaces it with the fallback literal so the column is never NULL in #1900.
        strQuery.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        strQuery.AppendLine("INTO     #1900")
        strQuery.AppendLine("FROM     EmpresaUsuaria")
        strQuery.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        strQuery.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        strQuery.AppendLine("         INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strQuery.AppendLine("                    And ItemCupomFiscal.Cd_Produto = Produto.Cd_Produto")
        strQuery.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria= ItemCupomFiscal.Cd_PessoaUsuaria")
        strQuery.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
        strQuery.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
        strQuery.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
        ' This inner join adds no columns; it only drops items whose product has no matching
        ' GrupoTributacaoPIS row, so they add neither value nor count.
        strQuery.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        strQuery.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        strQuery.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemCupomFiscal.Cd_Cfop")
        strQuery.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Receipts are filtered by movement date, while the invoice part below filters by issue
        ' date.
        strQuery.AppendLine("         And CupomFiscal.Dt_Movimento Between  @DtInicio And @DtFinal")
        ' The receipt header and each of its items must both be unflagged, so an item removed from
        ' a kept receipt is left out of the total and of the count.
        strQuery.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
        strQuery.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
        strQuery.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        strQuery.AppendLine("         ItemCupomFiscal.No_CstPisCofins,")
        strQuery.AppendLine("         ItemCupomFiscal.Cd_CFOP,")
        strQuery.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")
        strQuery.AppendLine("")
        ' INSERT INTO without a column list fills #1900 by position, so this select list must keep
        ' exactly the order of the first SELECT.
        strQuery.AppendLine("INSERT INTO #1900")
        strQuery.AppendLine("SELECT   Pessoa.Cd_CgcCpf,")
        strQuery.AppendLine("         TipoNF.Ds_ModeloNF As Cd_Modelo,")
        strQuery.AppendLine("         TipoNF.Ds_Serie As Cd_Serie,")
        strQuery.AppendLine("         TipoNF.Cd_SubSerie,")
        strQuery.AppendLine("         '00' As Cd_Situacao,")
        strQuery.AppendLine("         IsNull(Round(Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)),2),0) As Vl_Total,")
        ' Counts distinct note numbers per group. One note can hold items with different CST or
        ' CFOP, so it counts once in each such group, and the final SUM adds those counts.
        strQuery.AppendLine("         COUNT(Distinct NotaSaida.No_Nota) As Qt_Documentos,")
        strQuery.AppendLine("         ItemNotaSaida.No_CstPisCofins AS No_CstSaida,")
        strQuery.AppendLine("         ItemNotaSaida.Cd_CfopItem As Cd_Cfop,")
        strQuery.AppendLine("         IsNull(ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil,'') As Ds_IdentificacaoContaContabil")
        strQuery.AppendLine("FROM     EmpresaUsuaria")
        strQuery.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
        strQuery.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        strQuery.AppendLine("         INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        strQuery.AppendLine("                    And ItemNotaSaida.Cd_Produto = Produto.Cd_Produto")
        strQuery.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strQuery.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        strQuery.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        strQuery.AppendLine("         INNER JOIN TipoNF ON TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        strQuery.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        strQuery.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
        strQuery.AppendLine("         LEFT  JOIN ParametroSpedPisCofinsCfop ON ParametroSpedPisCofinsCfop.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        strQuery.AppendLine("                    And ParametroSpedPisCofinsCfop.Cd_Cfop = ItemNotaSaida.Cd_CfopItem")
        strQuery.AppendLine("WHERE    EmpresaUsuaria.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Converting to Date drops the time part, so a note issued at 23:59 on @DtFinal still
        ' falls inside the range.
        strQuery.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
        ' Only notes with operation code 10 and an NF-e status other than 2 or 5 are counted. A
        ' NULL status also drops the note, because NOT (NULL IN (...)) is not true.
        strQuery.AppendLine("         And NotaSaida.Cd_Operacao IN (10)")
        strQuery.AppendLine("         And (NOT NotaSaida.No_StatusNFe IN (2,5))")
        strQuery.AppendLine("GROUP BY Pessoa.Cd_CgcCpf,")
        strQuery.AppendLine("         TipoNF.Ds_ModeloNF,")
        strQuery.AppendLine("         TipoNF.Ds_Serie,")
        strQuery.AppendLine("         TipoNF.Cd_SubSerie,")
        strQuery.AppendLine("         ItemNotaSaida.No_CstPisCofins,")
        strQuery.AppendLine("         ItemNotaSaida.Cd_CfopItem,")
        strQuery.AppendLine("         ParametroSpedPisCofinsCfop.Ds_IdentificacaoContaContabil")
        strQuery.AppendLine("")
        ' Rows from both sources with the same model, series, subseries, CST, CFOP and account are
        ' merged here by summing totals and document counts. Example: receipts giving 100.00 over
        ' 4 documents and invoices giving 50.00 over 2 in one group yield one row of 150.00 and 6.
        strQuery.AppendLine("SELECT   Cd_CgcCpf,")
        strQuery.AppendLine("         Cd_Modelo,")
        strQuery.AppendLine("         Cd_Serie,")
        strQuery.AppendLine("         Cd_SubSerie,")
        strQuery.AppendLine("         Cd_Situacao,")
        strQuery.AppendLine("         SUM(Vl_Total) As Vl_Total,")
        strQuery.AppendLine("         SUM(Qt_Documentos) As Qt_Documentos,")
        strQuery.AppendLine("         No_CstSaida,")
        strQuery.AppendLine("         Cd_Cfop,")
        strQuery.AppendLine("         Ds_IdentificacaoContaContabil")
        strQuery.AppendLine("FROM     #1900")
        strQuery.AppendLine("GROUP BY Cd_CgcCpf,")
        strQuery.AppendLine("         Cd_Modelo,")
        strQuery.AppendLine("         Cd_Serie,")
        strQuery.AppendLine("         Cd_SubSerie,")
        strQuery.AppendLine("         Cd_Situacao,")
        strQuery.AppendLine("         No_CstSaida,")
        strQuery.AppendLine("         Cd_Cfop,")
        strQuery.AppendLine("         Ds_IdentificacaoContaContabil")
        strQuery.AppendLine("")
        ' Dropping #1900 at the end lets the batch run again on the same connection, where SELECT
        ' INTO would otherwise fail because the table already exists.
        strQuery.AppendLine("DROP TABLE #1900")

        Return strQuery.ToString

    End Function

    Friend Shared Function _ICMSNormalSQL(ByVal NoOperacao As Int32) As String

        Dim strQuery As New System.Text.StringBuilder

        If NoOperacao = 0 Then

            strQuery.AppendLine("")
            strQuery.AppendLine("SELECT   Sum(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada) As VlBaseCalculoIcms,")
            ' ICMS is rounded per item from the recorded base and rate and then summed; for
            ' example, a base of 200.00 at 18 gives 36.00. QtICMSCont counts the item rows that
            ' survive the joins, not invoices.
            strQuery.AppendLine("         Sum(Round(ItemNotaEntrada.Vl_BaseCalculoICMSRegistroEntrada * ItemNotaEntrada.Tx_IcmsRegistroEntrada / 100, 2)) As VlIcms,")
            strQuery.AppendLine("         Count(*) as QtICMSCont")
            strQuery.AppendLine("FROM     NotaEntrada")
            strQuery.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            strQuery.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
            strQuery.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            strQuery.AppendLine("                    And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            strQuery.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            strQuery.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            ' The inner joins to Produto and CFOP drop items whose product or CFOP has no matching
            ' row, so those items add neither value nor count.
            strQuery.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
            strQuery.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            strQuery.AppendLine("         And NotaEntrada.No_Entrada = @CdSequencialNota")

        ElseIf NoOperacao = 1 Then

            strQuery.AppendLine("")
            ' Items on operations 90 to 93 and items with a NULL or zero rate add nothing to the
            ' base or the tax. Other items use quantity times unit price, rounded to cents.
            ' Example: 4 units at 12.50 and 18 percent give a base of 50.00 and ICMS of 9.00.
            strQuery.AppendLine("SELECT   Sum(CASE Cd_Operacao")
            strQuery.AppendLine("          When 90 then 0")
            strQuery.AppendLine("          When 91 then 0")
            strQuery.AppendLine("          When 92 then 0")
            strQuery.AppendLine("          When 93 then 0")
            strQuery.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            strQuery.AppendLine("                    When 0 Then 0")
            strQuery.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
            strQuery.AppendLine("               End")
            strQuery.AppendLine("          End) As VlBaseCalculoIcms,")
            strQuery.AppendLine("         Sum(CASE Cd_Operacao")
            strQuery.AppendLine("          When 90 then 0")
            strQuery.AppendLine("          When 91 then 0")
            strQuery.AppendLine("          When 92 then 0")
            strQuery.AppendLine("          When 93 then 0")
            strQuery.AppendLine("          Else Case IsNull(ItemNotaSaida.Tx_Icms, 0)")
            strQuery.AppendLine("                    When 0 Then 0")
            ' The tax is rounded once from the unrounded product rather than from the rounded
            ' base, so it can differ by a cent from the rounded base times the rate.
            strQuery.AppendLine("                    Else Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda * ItemNotaSaida.Tx_Icms / 100,2)")
            strQuery.AppendLine("               End")
            strQuery.AppendLine("          End) As VlIcms,")
            ' Counts every joined item row, including the ones that added zero to the sums above.
            strQuery.AppendLine("           count(*) as QtICMSCont")
            strQuery.AppendLine("FROM     NotaSaida")
            strQuery.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
            strQuery.AppendLine("            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
            strQuery.AppendLine("         INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            strQuery.AppendLine("            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            strQuery.AppendLine("             And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            strQuery.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            strQuery.AppendLine("            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
            strQuery.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
            strQuery.AppendLine("         And NotaSaida.Cd_SequencialNota = @CdSequencialNota")

        End If

        Return strQuery.ToString

    End Function

    ''' <summary>
    ''' Sums the differential-rate base over entry invoices of note types 1, 3 or 103 delivered in
    ''' the period. IsNull turns the no-row case into 0, so the result is always a number.
    ''' </summary>
    Friend Shared Function _existeDiferencaDeAliquotaSQL() As String

        Dim strQuery As New System.Text.StringBuilder

        strQuery.AppendLine("SELECT IsNull(SUM(ItemNotaEntrada.Vl_BaseCalculoDiferencaAliquotaICMS),0) As SomaDeVlBaseCalculoDiferencaAliquotaICMS")
        strQuery.AppendLine("FROM   NotaEntrada")
        strQuery.AppendLine("       INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strQuery.AppendLine("             And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
        strQuery.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strQuery.AppendLine("             And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        strQuery.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Filters on delivery date with the time part dropped, while the other queries here filter
        ' on emission or movement date.
        strQuery.AppendLine(" And CONVERT(Date, NotaEntrada.Dt_Entrega) Between  @DtInicio And @DtFinal")
        strQuery.AppendLine("       And TipoNF.Cd_TipoNF in (1,3,103)")
        strQuery.AppendLine("")

        Return strQuery.ToString

    End Function

    ''' <summary>
    ''' Lists the number of each entry invoice of type 103, with NF-e status 1 or 4 and issued in
    ''' the period, that has an item on CFOP 1603. The join returns one row per matching item, so a
    ''' note with two such items appears twice.
    ''' </summary>
    Friend Shared Function _existeNotaEntradaApuracaoSTSQL() As String

        Dim strQuery As New System.Text.StringBuilder

        strQuery.AppendLine("")
        strQuery.AppendLine("Select No_Nota")
        strQuery.AppendLine("From   NotaEntrada")
        strQuery.AppendLine("       INNER Join ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        strQuery.AppendLine("	              And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        strQuery.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strQuery.AppendLine("       And CONVERT(Date, NotaEntrada.Dt_Emissao) Between @DtInicio And @DtFinal")
        ' AppendLine after the literal puts 103 on its own line. SQL treats the line break as
        ' whitespace, so the condition still reads Cd_TipoNF = 103.
        strQuery.AppendLine("       And NotaEntrada.Cd_TipoNF = ").AppendLine(CStr(103))
        strQuery.AppendLine("	   And NotaEntrada.No_StatusNFe IN (1, 4)")
        strQuery.AppendLine("	   And ItemNotaEntrada.Cd_CfopItem = '1603'")
        strQuery.AppendLine("")

        Return strQuery.ToString

    End Function

    ''' <summary>
    ''' Lists outgoing notes of type 103 with NF-e status 1 or 4 and operation code 97, issued in
    ''' the period. No item table is joined, so nothing repeats a row per item.
    ''' </summary>
    Friend Shared Function _existeNotaSaidaApuracaoSTSQL() As String

        Dim strQuery As New System.Text.StringBuilder

        strQuery.AppendLine("")
        strQuery.AppendLine("Select No_Nota")
        strQuery.AppendLine("From   NotaSaida")
        strQuery.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strQuery.AppendLine("       And CONVERT(Date, Dt_Emissao) Between @DtInicio And @DtFinal")
        ' Append, not AppendLine, keeps the type code on the same line as the comparison.
        strQuery.Append("       And Cd_TipoNF = ").AppendLine(CStr(103))
        strQuery.AppendLine("	   And No_StatusNFe IN (1, 4)")
        strQuery.Append("	   And Cd_Operacao = ").AppendLine(CStr(97))
        strQuery.AppendLine("")

        Return strQuery.ToString

    End Function

#End Region

End Class
