' Each shared function builds the text of one T-SQL batch with a StringBuilder and returns it
' without running it, so the caller must execute the text and bind the named parameters it uses:
' @CdPessoaUsuaria plus period parameters such as @NoAno and @NoMes, @DtInicial and @DtFinal,
' @DtInicio and @DtFinal, or @DtReferencia. Only _registroSpedM210SQL takes arguments, and it
' writes its two dates into the SQL as literals. _registroSpedM105SQL reads a flag from Contexto
' when it is called, so its text can differ between calls. Three batches stage rows in a temp
' table before a final SELECT, and that SELECT is the result set the caller reads. The functions
' share no fields.
Partial Friend Class SpedCofinsDALSQL

  Friend Shared Function _registroSpedH010SQL() As String

    Dim Retorno As New System.Text.StringBuilder
    ' The suffix comes from Rnd. Commas and minus signs are stripped so the number reads as part
    ' of a plain identifier, for example "0,7055475" becomes "07055475" and the name becomes
    ' "#CalculoEstoque207055475".
    Dim NoTabelaTemp As String = "#CalculoEstoque2" + Replace(Replace(CStr(Rnd(1000)), ",", ""), "-", "")
    Retorno.AppendLine("")
    ' Temp table names in tempdb carry a padded suffix, so the name is resolved with object_id,
    ' which finds only the temp table of the current session.
    Retorno.AppendLine("If object_id('tempdb.." + NoTabelaTemp + "') is not NULL")
    Retorno.AppendLine("DROP TABLE " + NoTabelaTemp + "")
    Retorno.AppendLine("")
    Retorno.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto,")
    Retorno.AppendLine("         Produto.Cd_PessoaUsuaria,")
    Retorno.AppendLine("         Produto.Cd_Produto,")
    Retorno.AppendLine("         Produto.Nm_Produto,")
    Retorno.AppendLine("         Produto.Cd_Unidade,")
    Retorno.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque,")
    ' Correlated subquery that yields NULL when the product has no EAN13 row, so the product is
    ' still listed.
    Retorno.AppendLine("         (SELECT Top 1 ")
    Retorno.AppendLine("                 Cd_CodBarras ")
    Retorno.AppendLine("          FROM   EAN13 ")
    Retorno.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
    Retorno.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
    ' Takes the Estoque row with the newest Dt_Movimento not later than @DtReferencia. IsNull
    ' turns "no movement yet" into 0, which the final WHERE later drops.
    Retorno.AppendLine("         IsNull((SELECT   TOP 1")
    Retorno.AppendLine("                          Estoque.Qt_EstoqueFinal")
    Retorno.AppendLine("                 FROM     Estoque")
    Retorno.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    Retorno.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
    Retorno.AppendLine("                          And Estoque.Dt_Movimento<= @DtReferencia")
    Retorno.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As Qt_Estoque,")
    ' Same lookup as the quantity above, on the same ordering, so both values normally come from
    ' the same Estoque row; 0 when no row qualifies.
    Retorno.AppendLine("         IsNull((SELECT   TOP 1")
    Retorno.AppendLine("                          Estoque.Vl_CustoMedioFinal")
    Retorno.AppendLine("                 FROM     Estoque")
    Retorno.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    Retorno.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
    Retorno.AppendLine("                          And Estoque.Dt_Movimento <= @DtReferencia")
    Retorno.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As Vl_CustoMedio")
    ' SELECT INTO creates the temp table from this column list, so any column added here is also
    ' available to the second statement.
    Retorno.AppendLine("INTO     " + NoTabelaTemp + "")
    ' 2012 06 07
    Retorno.AppendLine("FROM     Produto")
    Retorno.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
    Retorno.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
    Retorno.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Only products whose No_Tipo is 1 or 4 are staged; widening this list changes which products
    ' can reach the result.
    Retorno.AppendLine("         And Produto.No_Tipo IN (1,4)")
    Retorno.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
    Retorno.AppendLine("         Produto.Nm_Produto,")
    Retorno.AppendLine("         Produto.Cd_Unidade,")
    Retorno.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")
    Retorno.AppendLine("")

    ' The returned columns are renamed without underscores, so readers of this result must use the
    ' new names.
    Retorno.AppendLine("SELECT   Cd_ContaGerencialEstoque As CdContaGerencialEstoque,")
    Retorno.AppendLine("         Nm_GrupoProduto As NmGrupoProduto,")
    Retorno.AppendLine("         Cd_Produto As CdProduto,")
    Retorno.AppendLine("         Nm_Produto As NmProduto,")
    Retorno.AppendLine("         Cd_Unidade As CdUnidade,")
    Retorno.AppendLine("         Cd_CodBarras As CdCodBarras,")
    Retorno.AppendLine("         Qt_Estoque As QtEstoque,")
    Retorno.AppendLine("         Vl_CustoMedio As VlCustoMedio,")
    ' Line value is rounded to two decimals per product, for example 3 × 12.3456 = 37.0368 becomes
    ' 37.04.
    Retorno.AppendLine("         Round(Qt_Estoque * Vl_CustoMedio,2) As VlTotalItem")
    Retorno.AppendLine("FROM     " + NoTabelaTemp + "")
    ' Products with zero stock, including those with no Estoque row at all, and products with
    ' negative stock are left out.
    Retorno.AppendLine("where    Qt_Estoque > 0")
    Retorno.AppendLine("ORDER BY Nm_GrupoProduto,")
    Retorno.AppendLine("         Nm_Produto")
    Return Retorno.ToString
  End Function

  Friend Shared Function _registroSpedM100SQL() As String

    Dim Retorno As New System.Text.StringBuilder

    Retorno.AppendLine("")
    Retorno.AppendLine("SELECT  ApuracaoPIS.Vl_CreditoPeriodoAnterior as VlCreditoPeriodoAnterior,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_OperacoesSemIncidencia as VlOperacoesSemIncidencia,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_OperacoesMonofasicas   as VlOperacoesMonofasicas,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_BCCreditoOperacoesPropriasComercializacao as VlBCCreditoOperacoesPropriasComercializacao,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_CreditoOperacoesPropriasComercializacao   as VlCreditoOperacoesPropriasComercializacao,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_BCCreditoOperacoesPropriasDespesa as  VlBCCreditoOperacoesPropriasDespesa,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_CreditoOperacoesPropriasDespesa as  VlCreditoOperacoesPropriasDespesa,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_BcDebitoOperacoesProprias as  VlBcDebitoOperacoesProprias,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_DebitoOperacoesProprias as  VlDebitoOperacoesProprias,")
    Retorno.AppendLine("        ApuracaoPIS.Vl_ARecolher as VlARecolher,")
    ' Both credit columns fall back to 0 when the LEFT JOIN finds no matching CreditoPIS row, so
    ' the apuration row is still returned.
    Retorno.AppendLine("        IsNull(CreditoPIS.Vl_CreditoUtilizadoNessePeriodo,0) As VlCreditoUtilizadoNessePeriodo,")
    Retorno.AppendLine("        IsNull(CreditoPIS.Vl_CreditoPeriodoFuturo,0) As VlCreditoPeriodoFuturo")
    Retorno.AppendLine("FROM    ApuracaoPIS")
    ' The join requires the credit year and month to equal the apuration year and month, so only
    ' the credit born in the period being calculated is joined. Credits from earlier periods are
    ' not joined here.
    Retorno.AppendLine("        LEFT JOIN  CreditoPIS ON CreditoPIS.Cd_PessoaUsuaria = ApuracaoPIS.Cd_PessoaUsuaria")
    Retorno.AppendLine("                   And CreditoPIS.No_AnoApuracao = ApuracaoPIS.No_Ano")
    Retorno.AppendLine("                   And CreditoPIS.No_MesApuracao = ApuracaoPIS.No_Mes")
    Retorno.AppendLine("                   And CreditoPIS.No_AnoCredito = ApuracaoPIS.No_Ano")
    Retorno.AppendLine("                   And CreditoPIS.No_MesCredito = ApuracaoPIS.No_Mes")
    Retorno.AppendLine("WHERE   ApuracaoPIS.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    Retorno.AppendLine("        And ApuracaoPIS.No_Ano = @NoAno")
    Retorno.AppendLine("        And ApuracaoPIS.No_Mes = @NoMes")

    Return Retorno.ToString

  End Function
  Friend Shared Function _registroSpedM105SQL() As String

    Dim Retorno As New System.Text.StringBuilder
    Retorno.AppendLine("")
    ' The nature code is chosen in order: model '6' gives '04', otherwise TipoNF 255 gives '03',
    ' otherwise the CFOP's own nature. This is repeated verbatim in GROUP BY, so the two must be
    ' changed together.
    Retorno.AppendLine("SELECT   IsNull(Case When TipoNF.Ds_ModeloNF = '6' Then '04'")
    Retorno.AppendLine("                     When TipoNF.Cd_TipoNF = 255 Then '03'")
    Retorno.AppendLine("                     Else CFOP.No_NaturezaPisCofins")
    Retorno.AppendLine("                End,0) As CdNaturezaCredito,")
    ' The item's own CST takes precedence, and the product group's entry CST is used only when the
    ' item has none.
    Retorno.AppendLine("         ISNULL(ItemNotaEntrada.No_CstPisCofins, GrupoTributacaoPis.No_CstEntrada) As NoCstEntrada,")
    ' Sums Vl_BCCofins, so this block's base comes from the COFINS base field of each item.
    Retorno.AppendLine("         IsNull(Sum(ItemNotaEntrada.Vl_BCCofins),0) As VlBaseCalculo")
    Retorno.AppendLine("FROM     NotaEntrada")
    Retorno.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And TipoNF.Cd_TipoNF = NotaEntrada.Cd_TipoNF")
    Retorno.AppendLine("         INNER JOIN ItemNotaEntrada On ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
    Retorno.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
    Retorno.AppendLine("         INNER JOIN GrupoTributacaoPis On GrupoTributacaoPis.Cd_GrupoTributacaoPis = Produto.Cd_GrupoTributacaoPis")
    Retorno.AppendLine("         INNER JOIN CFOP On CFOP.Cd_Cfop = ItemNotaEntrada.Cd_CfopItem")
    Retorno.AppendLine("WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    Retorno.AppendLine("         And NotaEntrada.Dt_Entrega Between @DtInicial And @DtFinal")
    ' The range filter is applied to the group's CST, not to the item's CST chosen above, so an
    ' item with its own CST is still admitted by its group's value.
    Retorno.AppendLine("         And GrupoTributacaoPis.No_CstEntrada  Between 50 And 66")
    Retorno.AppendLine("         And CFOP.Ic_GeraCreditoPisCofins = 1")
    Retorno.AppendLine("         And TipoNF.Cd_TipoNF <> 22")
    ' When the company flag is off, items with Cd_Operacao 40 on TipoNF 1, 3 or 103 are excluded.
    ' When it is on, no clause is added and they count.
    If Not Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins Then
      Retorno.AppendLine("         And (Not (ItemNotaEntrada.Cd_Operacao In(40) And TipoNF.Cd_TipoNF In (1,3,103)))")
    End If
    Retorno.AppendLine("GROUP BY Case When TipoNF.Ds_ModeloNF = '6' Then '04'")
    Retorno.AppendLine("              When TipoNF.Cd_TipoNF = 255 Then '03'")
    Retorno.AppendLine("              Else CFOP.No_NaturezaPisCofins")
    Retorno.AppendLine("         End,")
    Retorno.AppendLine("         ISNULL(ItemNotaEntrada.No_CstPisCofins, GrupoTributacaoPis.No_CstEntrada)")
    Retorno.AppendLine("")
    Retorno.AppendLine("UNION ALL")
    Retorno.AppendLine("")
    ' The freight branch has constant nature and CST values and no GROUP BY, so its aggregate
    ' always forms a single row over all matching CTRC rows.
    Retorno.AppendLine("SELECT   '14' As CdNaturezaCredito,")
    Retorno.AppendLine("         50 As NoCstEntrada,")
    Retorno.AppendLine("         IsNull(Sum(CTRC.Vl_Frete),0) As VlBaseCalculo")
    Retorno.AppendLine("FROM     CTRC")
    Retorno.AppendLine("WHERE    CTRC.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    Retorno.AppendLine("         And CTRC.Dt_EmissaoCtrc Between @DtInicial And @DtFinal")
    ' With no matching CTRC rows Sum is NULL, IsNull makes it 0 and HAVING removes the row, so
    ' this branch adds either one row or none.
    Retorno.AppendLine("HAVING   IsNull(Sum(CTRC.Vl_Frete), 0) > 0") 'Alterado para não trazer valor zerado. 2013 11 07
    Return Retorno.ToString

  End Function

  Friend Shared Function _registroSpedM200SQL() As String
    Dim Retorno As New System.Text.StringBuilder
    Retorno.AppendLine("")
    Retorno.AppendLine("SELECT ApuracaoPIS.Vl_DebitoOperacoesProprias as VlDebitoOperacoesProprias,")
    Retorno.AppendLine("       IsNull(CreditoPIS.Vl_CreditoUtilizadoNessePeriodo,0) As VlCreditoUtilizadoNessePeriodo,")
    ' The subquery sums CreditoPIS rows applied in this apuration month whose credit year or month
    ' differs from it, so credits carried from any earlier period are totaled here. The result is
    ' 0 when there are none.
    Retorno.AppendLine("       IsNull((SELECT Sum(CreditoPIS.Vl_CreditoUtilizadoNessePeriodo) as VlCreditoUtilizadoNessePeriodo")
    Retorno.AppendLine("               FROM   CreditoPIS")
    Retorno.AppendLine("               WHERE  CreditoPIS.Cd_PessoaUsuaria = ApuracaoPIS.Cd_PessoaUsuaria")
    Retorno.AppendLine("                      And CreditoPIS.No_AnoApuracao = ApuracaoPIS.No_Ano")
    Retorno.AppendLine("                      And CreditoPIS.No_MesApuracao = ApuracaoPIS.No_Mes")
    Retorno.AppendLine("                      And (CreditoPIS.No_AnoCredito <> ApuracaoPIS.No_Ano Or CreditoPIS.No_MesCredito <> ApuracaoPIS.No_Mes)),0) As VlCreditoDescontadoPeriodoAnterior,")
    Retorno.AppendLine("       ApuracaoPIS.Vl_ARecolher as VlARecolher")
    Retorno.AppendLine("FROM   ApuracaoPIS")
    Retorno.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = ApuracaoPIS.Cd_PessoaUsuaria")
    Retorno.AppendLine("       INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = EmpresaUsuaria.Cd_PessoaUsuaria")
    ' Same-period credit only: the credit year and month must equal the apuration year and month,
    ' which keeps it apart from the subquery total above.
    Retorno.AppendLine("       LEFT JOIN CreditoPIS ON ApuracaoPIS.Cd_PessoaUsuaria = CreditoPIS.Cd_PessoaUsuaria")
    Retorno.AppendLine("                               And ApuracaoPIS.No_Ano = CreditoPis.No_AnoApuracao")
    Retorno.AppendLine("                               And ApuracaoPIS.No_Mes = CreditoPis.No_MesApuracao")
    Retorno.AppendLine("                               And ApuracaoPIS.No_Ano = CreditoPis.No_AnoCredito")
    Retorno.AppendLine("                               And ApuracaoPIS.No_Mes = CreditoPis.No_MesCredito")
    Retorno.AppendLine("WHERE  ApuracaoPIS.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    Retorno.AppendLine("       And ApuracaoPIS.No_Ano = @NoAno")
    Retorno.AppendLine("       And ApuracaoPIS.No_Mes = @NoMes")
    Return Retorno.ToString

  End Function

  ''' <summary>
  ''' DtInicio and DtFinal are written into the SQL text through CStr and converted with style 103,
  ''' which reads the text as day/month/year. The string CStr produces must therefore be in that
  ''' order, or the period will be read wrongly or fail to convert.
  ''' </summary>
  Friend Shared Function _registroSpedM210SQL(ByVal DtInicio As Date, ByVal DtFinal As Date) As String
    Dim Retorno As New System.Text.StringBuilder
    Retorno.AppendLine("")
    ' Dropping the table first lets the batch run again in the same session without CREATE failing
    ' on an existing #M210.
    Retorno.AppendLine("If object_id('tempdb..#M210') is not NULL")
    Retorno.AppendLine("DROP TABLE #M210")
    Retorno.AppendLine("CREATE Table #M210 (No_CstSaida int NOT NULL,")
    Retorno.AppendLine("            Vl_ReceitaBruta money NOT NULL,")
    Retorno.AppendLine("            Vl_BaseCalculo money NOT NULL,")
    Retorno.AppendLine("            Vl_Pis money NOT NULL)")
    Retorno.AppendLine("")
    Retorno.AppendLine("INSERT INTO #M210")
    Retorno.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As NoCstSaida,")
    ' Each line value is rounded to two decimals before summing, so the gross revenue can differ
    ' by cents from rounding the total once.
    Retorno.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)) As VlReceitaBruta,")
    Retorno.AppendLine("         SUM(IsNull(ItemNotaSaida.Vl_BCPis,0)) As VlBaseCalculo,")
    ' Tax is the summed base times the company rate, rounded to four decimals, for example base
    ' 1000 at Tx_Pis 1.65 gives 16.5000. Grouping by Tx_Pis keeps the rate a single value per
    ' group.
    Retorno.AppendLine("         Round(Sum(IsNull(ItemNotaSaida.Vl_BCPis,0)) * EmpresaUsuaria.Tx_Pis / 100, 4) As VlPis")
    Retorno.AppendLine("FROM     ItemNotaSaida")
    Retorno.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    Retorno.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    Retorno.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    Retorno.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    Retorno.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    Retorno.AppendLine("WHERE    ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Dt_Emissao is converted to date so that a time of day on DtFinal does not exclude that day's
    ' notes.
    Retorno.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between Convert(Date,'" & CStr(DtInicio) & "'," & CStr(103) & ") And Convert(Date,'" & CStr(DtFinal) & "'," & CStr(103) & ")")
    Retorno.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
    Retorno.AppendLine("         And ItemNotaSaida.Cd_TipoNF IN (101,103,104,105,6,21,28,29,255)") 'CTe não incluída
    Retorno.AppendLine("         And NotaSaida.No_StatusNFe NOT IN (2,3,5)")
    ' Rows are grouped by CST here, and again in the final SELECT, because notes and receipts can
    ' each add a row for the same CST.
    Retorno.AppendLine("GROUP BY ItemNotaSaida.No_CstPisCofins,")
    Retorno.AppendLine("         EmpresaUsuaria.Tx_Pis")
    Retorno.AppendLine("")
    ' Second source: fiscal-receipt items. Both deleted flags must be 0, so removing either the
    ' receipt or the item keeps it out of the totals.
    Retorno.AppendLine("INSERT INTO #M210")
    Retorno.AppendLine("SELECT   ItemCupomFiscal.No_CstPisCofins As NoCstSaida,")
    Retorno.AppendLine("         Sum(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2)) As VlReceitaBruta,")
    Retorno.AppendLine("         SUM(IsNull(ItemCupomFiscal.Vl_BCPis,0)) As VlBaseCalculo,")
    Retorno.AppendLine("         Round(Sum(IsNull(ItemCupomFiscal.Vl_BCPis,0)) * EmpresaUsuaria.Tx_Pis / 100, 4) As VlPis")
    Retorno.AppendLine("FROM     ItemCupomFiscal")
    Retorno.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
    Retorno.AppendLine("                    And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
    Retorno.AppendLine("                    And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
    Retorno.AppendLine("         INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
    Retorno.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    Retorno.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    Retorno.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Receipts are filtered by Dt_Movimento, not by Dt_Emissao, which is used only in the join
    ' keys.
    Retorno.AppendLine("         And CupomFiscal.Dt_Movimento Between Convert(Date,'" & CStr(DtInicio) & "'," & CStr(103) & ") And Convert(Date,'" & CStr(DtFinal) & "'," & CStr(103) & ")")
    Retorno.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
    Retorno.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
    Retorno.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins,")
    Retorno.AppendLine("         EmpresaUsuaria.Tx_Pis")
    Retorno.AppendLine("")
    ' Final result merges the two staged sources into one row per CST. Only CST 1, 2, 3 and 5 are
    ' returned, although #M210 stores every CST found.
    Retorno.AppendLine("SELECT   No_CstSaida As NoCstSaida,")
    Retorno.AppendLine("         SUM(Vl_ReceitaBruta) As VlReceitaBruta,")
    Retorno.AppendLine("         SUM(Vl_BaseCalculo) As VlBaseCalculo,")
    Retorno.AppendLine("         SUM(Vl_Pis) As VlPis")
    Retorno.AppendLine("FROM     #M210")
    ' Rows with any other CST are dropped here rather than in the inserts.
    Retorno.AppendLine("WHERE    No_CstSaida IN (1,2,3,5)")
    Retorno.AppendLine("GROUP BY No_CstSaida")
    Return Retorno.ToString

  End Function

  Friend Shared Function _registroSpedM400SQL() As String

    Dim Retorno As New System.Text.StringBuilder

    Retorno.AppendLine("")
    ' Same drop-then-create pattern as #M210, so repeated runs in one session start from an empty
    ' table.
    Retorno.AppendLine("If object_id('tempdb..#M400') is not NULL")
    Retorno.AppendLine("DROP TABLE #M400")
    Retorno.AppendLine("")
    Retorno.AppendLine("Create Table #M400 (")
    Retorno.AppendLine("       No_CstSaida int NOT NULL,")
    Retorno.AppendLine("       Vl_Total Money NOT NULL)")
    Retorno.AppendLine("")
    Retorno.AppendLine("INSERT INTO #M400")
    Retorno.AppendLine("SELECT   ItemNotaSaida.No_CstPisCofins As NoCstSaida,")
    Retorno.AppendLine("         Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2)) As VlTotal")
    Retorno.AppendLine("FROM     ItemNotaSaida")
    Retorno.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    Retorno.AppendLine("         INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
    Retorno.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
    Retorno.AppendLine("         INNER JOIN TipoNF On TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
    Retorno.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
    Retorno.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
    Retorno.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    Retorno.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    ' Unlike the M210 batch, the dates here are bound parameters, and Dt_Emissao is converted to
    ' date before the comparison.
    Retorno.AppendLine("         And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
    Retorno.AppendLine("         And ItemNotaSaida.No_CstPisCofins In (4,5,6,7,8,9,49)")
    Retorno.AppendLine("         And NotaSaida.Cd_Operacao <> 91")
    Retorno.AppendLine("         And NotaSaida.No_StatusNFe Not In (2,5)")
    Retorno.AppendLine("         And NotaSaida.No_StatusNFe In (1,4)")
    ' Grouping also by Cd_Operacao can insert several rows for the same CST; the final SELECT adds
    ' them back together.
    Retorno.AppendLine("GROUP BY NotaSaida.Cd_Operacao,")
    Retorno.AppendLine("         ItemNotaSaida.No_CstPisCofins")
    Retorno.AppendLine("")
    Retorno.AppendLine("INSERT INTO #M400")
    Retorno.AppendLine("Select   ItemCupomFiscal.No_CstPisCofins As NoCstSaida,")
    ' For receipts, Vl_AltFinalCupom is subtracted from the unit price before multiplying, for
    ' example 2 × (10.00 − 0.50) = 19.00. Each line is rounded to two decimals and the sum is
    ' rounded again.
    Retorno.AppendLine("         Round(Sum(Round(ItemCupomFiscal.Qt_Unidade * (ItemCupomFiscal.Vl_UnitVenda - ItemCupomFiscal.Vl_AltFinalCupom),2)),2) As VlTotal")
    Retorno.AppendLine("FROM     ItemCupomFiscal")
    Retorno.AppendLine("         INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    Retorno.AppendLine("         INNER JOIN CupomFiscal On CupomFiscal.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    Retorno.AppendLine("            And CupomFiscal.No_Impressora = ItemCupomFiscal.No_Impressora")
    Retorno.AppendLine("            And CupomFiscal.No_CupomFiscal = ItemCupomFiscal.No_CupomFiscal")
    Retorno.AppendLine("            And CupomFiscal.Dt_Emissao = ItemCupomFiscal.Dt_Emissao")
    Retorno.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
    Retorno.AppendLine("            And Produto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
    Retorno.AppendLine("         INNER JOIN GrupoTributacaoPIS On GrupoTributacaoPIS.Cd_GrupoTributacaoPIS = Produto.Cd_GrupoTributacaoPIS")
    Retorno.AppendLine("WHERE    CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
    Retorno.AppendLine("         And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
    Retorno.AppendLine("         And ItemCupomFiscal.No_CstPisCofins In (4,5,6,7,8,9,49)")
    Retorno.AppendLine("         And ItemCupomFiscal.Ic_Excluido = 0")
    Retorno.AppendLine("         And CupomFiscal.Ic_Excluido = 0")
    Retorno.AppendLine("GROUP BY ItemCupomFiscal.No_CstPisCofins")
    Retorno.AppendLine("")
    ' One row per CST that appears in either source, with note and receipt totals added together.
    ' A CST found in neither returns no row.
    Retorno.AppendLine("Select   #M400.No_CstSaida As NoCstSaida,")
    Retorno.AppendLine("         SUM(#M400.Vl_Total) As VlTotal")
    Retorno.AppendLine("FROM     #M400")
    Retorno.AppendLine("GROUP BY #M400.No_CstSaida")
    Return Retorno.ToString

  End Function

End Class
