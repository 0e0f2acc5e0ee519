' Builds the T-SQL batches that feed the COFINS ledger records M410, M500, M505, M600, M610 and
' M800; each shared function only assembles and returns text, and the caller runs it and binds the
' named parameters it uses (@CdPessoaUsuaria plus @DtInicio/@DtFinal, @NoCstSaida or
' @NoAno/@NoMes, depending on the query). The M410, M610 and M800 batches follow one pattern: drop
' and recreate a session temp table, insert totals from outgoing notes, insert totals from fiscal
' coupons, then re-aggregate the temp table in a final SELECT, which is the only statement that
' returns rows. M500 and M600 read stored tax and credit figures for one year and month. M505 is
' the only builder that takes arguments: it writes its dates into the text and also reads a
' company flag from Contexto at build time, so the SQL it returns can differ between calls.
Imports System.Globalization
Imports System.Text

Imports BriviLio.Valor.Comum

Friend Partial Class SpedCofinsDALSQL

  Friend Shared Function _registroSpedM410SQL() As String

    Dim sSQL As StringBuilder = New StringBuilder

    sSQL.AppendLine("")
    ' The temp table lives for the whole connection, so a second run on the same session would
    ' fail at CREATE TABLE if the table left by the earlier run were not dropped first.
    sSQL.AppendLine("If object_id('tempdb..#M410') is not NULL")
    sSQL.AppendLine("DROP TABLE #M410")
    sSQL.AppendLine("")
    sSQL.AppendLine("Create Table #M410 (")
    ' Nullable so items without a nature can still be inserted; the final SELECT reports them
    ' under 0.
    sSQL.AppendLine("       No_NaturezaReceita int NULL,")
    sSQL.AppendLine("       Vl_Total Money NULL)")
    sSQL.AppendLine("")
    sSQL.AppendLine("INSERT INTO #M410")
    sSQL.AppendLine("SELECT   ItemNotaSaida.No_NaturezaReceita,")
    ' Each item is rounded to two decimals before summing, so the total matches the sum of the
    ' printed line values: two lines of 1.005 become 1.01 each and total 2.02, while rounding the
    ' raw sum 2.010 would give 2.01.
    sSQL.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) As Vl_Total")
    sSQL.AppendLine("FROM     ItemNotaSaida")
    sSQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    sSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    sSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    sSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    sSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria  = @CdPessoaUsuaria")
    ' Emission date is cut to a date, so a note issued at any hour of @DtFinal is still inside the
    ' range.
    sSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
    sSQL.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
    ' Only notes with status 1 or 4 are counted; together with the exclusion of operation 91 this
    ' decides which outgoing notes make up the total.
    sSQL.AppendLine("         And NotaSaida.No_StatusNFe IN (1,4)")
    sSQL.AppendLine("         And ItemNotaSaida.No_CstPisCofins = @NoCstSaida")
    sSQL.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (2,3,5)")
    ' Grouping also by operation can put several rows for the same nature into #M410; the final
    ' SELECT sums them again, so the extra split does not change the reported totals.
    sSQL.AppendLine("GROUP BY NotaSaida.Cd_Operacao,")
    sSQL.AppendLine("         ItemNotaSaida.No_NaturezaReceita")
    sSQL.AppendLine("")
    sSQL.AppendLine("INSERT INTO #M410")
    sSQL.AppendLine("SELECT   ItemCupomFiscal.No_NaturezaReceita,")
    ' Coupon lines are valued net of Vl_AltFinalCupom per unit, rounded per line and the sum
    ' rounded again: quantity 2, unit 10.00, adjustment 0.50 gives 2 x 9.50 = 19.00.
    sSQL.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As Vl_Total")
    sSQL.AppendLine("FROM     ItemCupomFiscal")
    sSQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("               And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
    sSQL.AppendLine("               And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
    sSQL.AppendLine("               And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
    sSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("               And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
    sSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS ON GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sSQL.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria  = @CdPessoaUsuaria")
    ' Coupons are filtered by their movement date, compared without conversion, while notes use
    ' the emission date.
    sSQL.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
    sSQL.AppendLine("         And ItemCupomFiscal.No_CstPisCofins = @NoCstSaida")
    ' A coupon is skipped when either its header or the item itself is flagged as excluded.
    sSQL.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
    sSQL.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
    sSQL.AppendLine("GROUP BY ItemCupomFiscal.No_NaturezaReceita")

    sSQL.AppendLine("")

    ' Merges the note and coupon rows per nature; because grouping is on the raw column, items
    ' with no nature form their own group and are shown as 0, apart from any rows whose nature is
    ' really 0.
    sSQL.AppendLine("SELECT   IsNull(#M410.No_NaturezaReceita,0) As NoNaturezaReceita,")
    sSQL.AppendLine("         SUM(#M410.Vl_Total) As VlTotal")
    sSQL.AppendLine("FROM     #M410")
    sSQL.AppendLine("GROUP BY #M410.No_NaturezaReceita")

    Return sSQL.ToString

  End Function

  Friend Shared Function _registroSpedM500SQL() As String

    Dim sSQL As StringBuilder = New StringBuilder

    sSQL.AppendLine("")
    sSQL.AppendLine("SELECT  ApuracaoCofins.Vl_CreditoPeriodoAnterior as VlCreditoPeriodoAnterior,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_OperacoesSemIncidencia as VlOperacoesSemIncidencia,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_OperacoesMonofasicas as VlOperacoesMonofasicas,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_BCCreditoOperacoesPropriasComercializacao as VlBCCreditoOperacoesPropriasComercializacao,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_CreditoOperacoesPropriasComercializacao as VlCreditoOperacoesPropriasComercializacao,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_BCCreditoOperacoesPropriasDespesa as VlBCCreditoOperacoesPropriasDespesa,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_CreditoOperacoesPropriasDespesa as VlCreditoOperacoesPropriasDespesa,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_BcDebitoOperacoesProprias as VlBcDebitoOperacoesProprias,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_DebitoOperacoesProprias as VlDebitoOperacoesProprias,")
    sSQL.AppendLine("        ApuracaoCofins.Vl_ARecolher as VlARecolher,")
    sSQL.AppendLine("        IsNull(CreditoCofins.Vl_CreditoUtilizadoNessePeriodo,0) As VlCreditoUtilizadoNessePeriodo,")
    sSQL.AppendLine("        IsNull(CreditoCofins.Vl_CreditoPeriodoFuturo,0) As VlCreditoPeriodoFuturo")
    sSQL.AppendLine("FROM    ApuracaoCofins")
    ' The join requires the credit's origin year and month to equal the calculation period, so
    ' credits carried from earlier periods are left out here (M600 reports those separately).
    sSQL.AppendLine("        LEFT JOIN  CreditoCofins ON CreditoCofins.Cd_PessoaUsuaria = ApuracaoCofins.Cd_PessoaUsuaria")
    sSQL.AppendLine("                   And CreditoCofins.No_AnoApuracao = ApuracaoCofins.No_Ano")
    sSQL.AppendLine("                   And CreditoCofins.No_MesApuracao = ApuracaoCofins.No_Mes")
    sSQL.AppendLine("                   And CreditoCofins.No_AnoCredito = ApuracaoCofins.No_Ano")
    sSQL.AppendLine("                   And CreditoCofins.No_MesCredito = ApuracaoCofins.No_Mes")
    sSQL.AppendLine("WHERE   ApuracaoCofins.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sSQL.AppendLine("        And ApuracaoCofins.No_Ano = @NoAno")
    sSQL.AppendLine("        And ApuracaoCofins.No_Mes = @NoMes")

    Return sSQL.ToString

  End Function

  ''' <summary>
  ''' Returns base amounts that give rise to credit, grouped by credit nature and entry CST, from
  ''' incoming notes plus a single freight line from CTRC.
  ''' </summary>
  Friend Shared Function _registroSpedM505SQL(ByVal DtInicio As Date, _
                                              ByVal DtFinal As Date) As String

    Dim sSQL As StringBuilder = New StringBuilder

    sSQL.AppendLine("")
    ' Nature code: model '6' gives '04', note type 255 gives '03', otherwise the CFOP's nature; a
    ' missing value becomes 0. SQL Server cannot group by the output alias, so the identical CASE
    ' is repeated in GROUP BY and both copies must be changed together.
    sSQL.AppendLine("SELECT   IsNull(Case When TipoNF.Ds_ModeloNF = '6' Then '04'")
    sSQL.AppendLine("                     When TipoNF.Cd_TipoNF = 255 Then '03'")
    sSQL.AppendLine("                     Else CFOP.No_NaturezaPisCofins")
    sSQL.AppendLine("                End,0) As CdNaturezaCredito,")
    ' The item's own CST is used when present, else the product group's entry CST; this expression
    ' is likewise repeated in GROUP BY.
    sSQL.AppendLine("         ISNULL(ItemNotaEntrada.No_CstPisCofins, GrupoTributacaoPis.No_CstEntrada) As NoCstEntrada,")
    sSQL.AppendLine("         IsNull(Sum(ItemNotaEntrada.Vl_BCCofins),0) As VlBaseCalculo")
    sSQL.AppendLine("FROM     NotaEntrada")
    sSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    sSQL.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
    sSQL.AppendLine("         INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
    sSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    sSQL.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
    sSQL.AppendLine("         INNER JOIN GrupoTributacaoPis On GrupoTributacaoPis.Cd_GrupoTributacaoPis = Produto.Cd_GrupoTributacaoPis")
    sSQL.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
    sSQL.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria  = @CdPessoaUsuaria")
    ' Dates are written as dd/MM/yyyy with the invariant culture and read back with Convert style
    ' 103, which expects day/month/year, so the fifth of March stays March whatever the server's
    ' language or date format.
    sSQL.AppendLine("         And NotaEntrada.Dt_Entrega Between Convert(Date,'" & DtInicio.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'," & CStr(103) & ") And Convert(Date,'" & DtFinal.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'," & CStr(103) & ")")
    ' The 50 to 66 range (inclusive) is checked on the group's entry CST, even though the reported
    ' CST may come from the item.
    sSQL.AppendLine("         And GrupoTributacaoPis.No_CstEntrada  Between 50 And 66")
    ' Only CFOPs marked as generating PIS/COFINS credit contribute, and note type 22 is never
    ' included.
    sSQL.AppendLine("         And CFOP.Ic_GeraCreditoPisCofins = 1")
    sSQL.AppendLine("         And TipoNF.Cd_TipoNF <> 22")
    ' When the company flag is off, items with operation 40 on note types 1, 3 or 103 are dropped;
    ' the flag is read when the text is built, not when it runs.
    If (Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins = False) Then
      sSQL.AppendLine("         And (Not (ItemNotaEntrada.Cd_Operacao IN(40) And TipoNF.Cd_TipoNF in (1,3,103)))")
    End If
    sSQL.AppendLine("GROUP BY Case When TipoNF.Ds_ModeloNF = '6' Then '04'")
    sSQL.AppendLine("              When TipoNF.Cd_TipoNF = 255 Then '03'")
    sSQL.AppendLine("              Else CFOP.No_NaturezaPisCofins")
    sSQL.AppendLine("         End,")
    sSQL.AppendLine("         ISNULL(ItemNotaEntrada.No_CstPisCofins, GrupoTributacaoPis.No_CstEntrada)")

    sSQL.AppendLine("")
    ' UNION ALL appends the freight row without removing duplicates; the second SELECT must keep
    ' the same three columns in the same order.
    sSQL.AppendLine("UNION ALL")
    sSQL.AppendLine("")


    ' All freight in the period is reported under nature '14' and CST 50, whatever the individual
    ' CTRC records hold.
    sSQL.AppendLine("SELECT   '14' As CdNaturezaCredito,")
    sSQL.AppendLine("         50 As NoCstEntrada,")
    sSQL.AppendLine("         IsNull(Sum(CTRC.Vl_Frete),0) As VlBaseCalculo")
    sSQL.AppendLine("FROM     CTRC")
    sSQL.AppendLine("WHERE    CTRC.Cd_PessoaUsuaria  = @CdPessoaUsuaria")
    sSQL.AppendLine("         And CTRC.Dt_EmissaoCtrc Between Convert(Date,'" & DtInicio.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'," & CStr(103) & ") And Convert(Date,'" & DtFinal.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'," & CStr(103) & ")")
    ' An aggregate without GROUP BY always yields one row even when no CTRC matches; the HAVING
    ' drops that row when the freight total is 0 or there is none.
    sSQL.AppendLine("HAVING   IsNull(Sum(CTRC.Vl_Frete), 0) > 0")

    Return sSQL.ToString

  End Function

  Friend Shared Function _registroSpedM600SQL() As String

    Dim sSQL As StringBuilder = New StringBuilder

    sSQL.AppendLine("")
    sSQL.AppendLine("SELECT ApuracaoCofins.Vl_DebitoOperacoesProprias as VlDebitoOperacoesProprias,")
    sSQL.AppendLine("       IsNull(CreditoCofins.Vl_CreditoUtilizadoNessePeriodo,0) As VlCreditoUtilizadoNessePeriodo,")
    ' The subquery sums credits applied in this period whose origin year or month differs: with
    ' rows of 100 from this month and 40 and 10 from earlier months, the joined column is 100 and
    ' this one is 50.
    sSQL.AppendLine("       IsNull((SELECT Sum(CreditoCofins.Vl_CreditoUtilizadoNessePeriodo)")
    sSQL.AppendLine("               FROM   CreditoCofins")
    sSQL.AppendLine("               WHERE  CreditoCofins.Cd_PessoaUsuaria = ApuracaoCofins.Cd_PessoaUsuaria")
    sSQL.AppendLine("                      And CreditoCofins.No_AnoApuracao = ApuracaoCofins.No_Ano")
    sSQL.AppendLine("                      And CreditoCofins.No_MesApuracao = ApuracaoCofins.No_Mes")
    sSQL.AppendLine("                      And (CreditoCofins.No_AnoCredito <> ApuracaoCofins.No_Ano Or CreditoCofins.No_MesCredito <> ApuracaoCofins.No_Mes)),0) As VlCreditoDescontadoPeriodoAnterior,")
    sSQL.AppendLine("       ApuracaoCofins.Vl_ARecolher as VlARecolher")
    sSQL.AppendLine("FROM   ApuracaoCofins")
    ' These inner joins only require the company and its person row to exist; a calculation
    ' without them is not returned.
    sSQL.AppendLine("       INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ApuracaoCofins.Cd_PessoaUsuaria")
    sSQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
    sSQL.AppendLine("       LEFT JOIN CreditoCofins On ApuracaoCofins.Cd_PessoaUsuaria = CreditoCofins.Cd_PessoaUsuaria")
    sSQL.AppendLine("                               And ApuracaoCofins.No_Ano = CreditoCofins.No_AnoApuracao")
    sSQL.AppendLine("                               And ApuracaoCofins.No_Mes = CreditoCofins.No_MesApuracao")
    sSQL.AppendLine("                               And ApuracaoCofins.No_Ano = CreditoCofins.No_AnoCredito")
    sSQL.AppendLine("                               And ApuracaoCofins.No_Mes = CreditoCofins.No_MesCredito")
    sSQL.AppendLine("WHERE  ApuracaoCofins.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sSQL.AppendLine("       And ApuracaoCofins.No_Ano = @NoAno")
    sSQL.AppendLine("       And ApuracaoCofins.No_Mes = @NoMes")

    Return sSQL.ToString

  End Function

  ''' <summary>
  ''' Returns gross revenue, base and COFINS per output CST, summing notes and coupons and keeping
  ''' only CSTs 1, 2, 3 and 5.
  ''' </summary>
  Friend Shared Function _registroSpedM610SQL() As String

    Dim sSQL As StringBuilder = New StringBuilder

    sSQL.AppendLine("")
    sSQL.AppendLine("If object_id('tempdb..#M610') is not NULL")
    sSQL.AppendLine("DROP TABLE #M610")
    sSQL.AppendLine("")
    ' All columns are NOT NULL, so an item with no CST makes the INSERT fail; the base is wrapped
    ' in IsNull for the same reason.
    sSQL.AppendLine("CREATE Table #M610 (No_CstSaida int Not NULL,")
    sSQL.AppendLine("            Vl_ReceitaBruta money Not NULL,")
    sSQL.AppendLine("            Vl_BaseCalculo money Not NULL,")
    sSQL.AppendLine("            Vl_Cofins money Not NULL)")
    sSQL.AppendLine("")
    sSQL.AppendLine("")
    sSQL.AppendLine("INSERT INTO #M610")
    sSQL.AppendLine("Select   ItemNotaSaida.No_CstPisCofins As NoCstSaida,")
    sSQL.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlReceitaBruta,")
    ' The base is taken from the Vl_BCPis column, with items lacking it counted as 0.
    sSQL.AppendLine("         SUM(IsNull(ItemNotaSaida.Vl_BCPis,0)) As VlBaseCalculo,")
    ' Tax is the summed base times Tx_Cofins over 100, rounded to four places per CST: a base of
    ' 1000.00 at a rate of 7.6 gives 76.0000. Tx_Cofins has to be in GROUP BY because it is used
    ' outside an aggregate.
    sSQL.AppendLine("         Round(Sum(IsNull(ItemNotaSaida.Vl_BCPis,0)) * EmpresaUsuaria.Tx_Cofins / 100, 4) As VlImposto")
    sSQL.AppendLine("FROM     ItemNotaSaida")
    sSQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    sSQL.AppendLine("            And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    sSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    sSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sSQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("WHERE    ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between  @DtInicio And @DtFinal")
    sSQL.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
    ' Note types are filtered on the item's own code; this query has no join to TipoNF.
    sSQL.AppendLine("         And ItemNotaSaida.Cd_TipoNF In (101,103,104,105,6,21,28,29,255)")
    ' Only statuses 2 and 5 are excluded here, so notes with other statuses count, unlike M410 and
    ' M800 which require status 1 or 4.
    sSQL.AppendLine("         And NotaSaida.No_StatusNFe Not In (2,5)")
    sSQL.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
    sSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins")

    sSQL.AppendLine("")
    sSQL.AppendLine("INSERT INTO #M610")
    sSQL.AppendLine("Select   ItemCupomFiscal.No_CstPisCofins As NoCstSaida,")
    ' Coupon revenue here uses the full unit price, not the price less Vl_AltFinalCupom used in
    ' M410 and M800.
    sSQL.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)) As VlReceitaBruta,")
    sSQL.AppendLine("         SUM(IsNull(ItemCupomFiscal.Vl_BCPis,0)) As VlBaseCalculo,")
    sSQL.AppendLine("         Round(Sum(IsNull(ItemCupomFiscal.Vl_BCPis,0)) * EmpresaUsuaria.Tx_Cofins / 100, 4) As VlImposto")
    sSQL.AppendLine("FROM     ItemCupomFiscal")
    sSQL.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
    sSQL.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
    sSQL.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
    sSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
    sSQL.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    sSQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sSQL.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio and @DtFinal")
    sSQL.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
    sSQL.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
    sSQL.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
    sSQL.AppendLine("         EmpresaUsuaria.Tx_Cofins")

    sSQL.AppendLine("")
    ' Rows for every CST are inserted above, but only CSTs 1, 2, 3 and 5 reach the result; the
    ' grouping merges note and coupon rows for the same CST.
    sSQL.AppendLine("Select   No_CstSaida as NoCstSaida,")
    sSQL.AppendLine("         SUM(Vl_ReceitaBruta) As VlReceitaBruta,")
    sSQL.AppendLine("         SUM(Vl_BaseCalculo) As VlBaseCalculo,")
    sSQL.AppendLine("         SUM(Vl_Cofins) As VlCofins")
    sSQL.AppendLine("FROM     #M610")
    sSQL.AppendLine("WHERE    No_CstSaida In (1,2,3,5)")
    sSQL.AppendLine("GROUP BY No_CstSaida")

    Return sSQL.ToString

  End Function

  Friend Shared Function _registroSpedM800SQL() As String

    Dim sSQL As StringBuilder = New StringBuilder

    sSQL.AppendLine("")
    sSQL.AppendLine("If object_id('tempdb..#M800') is not NULL")
    sSQL.AppendLine("DROP TABLE #M800")
    sSQL.AppendLine("")
    sSQL.AppendLine("Create Table #M800 (")
    ' The IN list on CST excludes NULL, so the NOT NULL key never rejects a row from these
    ' inserts.
    sSQL.AppendLine("       No_CstSaida int Not NULL,")
    sSQL.AppendLine("       Vl_Total Money Not NULL)")
    sSQL.AppendLine("")
    sSQL.AppendLine("INSERT INTO #M800")
    sSQL.AppendLine("Select   ItemNotaSaida.No_CstPisCofins As NoCstSaida,")
    sSQL.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) As VlTotal")
    sSQL.AppendLine("FROM     ItemNotaSaida")
    sSQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("               And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    sSQL.AppendLine("               And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    sSQL.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("               And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    sSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    sSQL.AppendLine("               And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    sSQL.AppendLine("         INNER JOIN GrupoTributacaoPis On GrupoTributacaoPis.Cd_GrupoTributacaoPis = Produto.Cd_GrupoTributacaoPis")
    sSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sSQL.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
    sSQL.AppendLine("         And ItemNotaSaida.No_CstPisCofins In (4,5,6,7,8,9,49)")
    sSQL.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
    ' As in M410, only notes with status 1 or 4 are counted, and operation 91 is excluded.
    sSQL.AppendLine("         And NotaSaida.No_StatusNFe In (1,4)")
    sSQL.AppendLine("         And NotaSaida.No_StatusNFe Not In (2,5)")
    ' Splitting by operation can leave several rows per CST; the final SELECT adds them back
    ' together.
    sSQL.AppendLine("GROUP BY NotaSaida.Cd_Operacao,")
    sSQL.AppendLine("         ItemNotaSaida.No_CstPisCofins")

    'cupom fiscal

    sSQL.AppendLine("")
    sSQL.AppendLine("INSERT INTO #M800")
    sSQL.AppendLine("Select   ItemCupomFiscal.No_CstPisCofins As NoCstSaida,")
    ' Same net coupon value as M410: quantity times (unit price minus Vl_AltFinalCupom), rounded
    ' per line and again after summing.
    sSQL.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As VlTotal")
    sSQL.AppendLine("FROM     ItemCupomFiscal")
    sSQL.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
    sSQL.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
    sSQL.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
    sSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    sSQL.AppendLine("            And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
    sSQL.AppendLine("         INNER JOIN GrupoTributacaoPis On GrupoTributacaoPis.Cd_GrupoTributacaoPis = Produto.Cd_GrupoTributacaoPis")
    sSQL.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    sSQL.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
    sSQL.AppendLine("         And ItemCupomFiscal.No_CstPisCofins In (4,5,6,7,8,9,49)")
    sSQL.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
    sSQL.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
    sSQL.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins")

    sSQL.AppendLine("")
    ' Produces one row per CST combining the note and coupon totals.
    sSQL.AppendLine("Select   #M800.No_CstSaida as NoCstSaida,")
    sSQL.AppendLine("         SUM(#M800.Vl_Total) As VlTotal")
    sSQL.AppendLine("FROM     #M800")
    sSQL.AppendLine("GROUP BY #M800.No_CstSaida")

    Return sSQL.ToString

  End Function

End Class
