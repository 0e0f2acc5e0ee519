' Builds SQL Server batch texts for inventory and ICMS ST figures. Each shared function returns a
' new string and keeps no state, so the caller must run it on a command that binds every @
' parameter that batch names. Every batch follows the same path: drop a session temp table if an
' earlier run on the same connection left it, fill that table using correlated subqueries over
' Estoque, Kardex and the ICMS ST tables, then read the final result set from it. The stock
' lookups share one rule: the latest Estoque row on or before a cut-off date supplies quantity and
' average cost, with 0 when there is no such row. The variants differ in whether they count only
' stock and movement rows that have ICMS ST records.
Imports System.Text

Partial Class SpedFiscalDALSQL

    Friend Shared Function _registroSpedH005ApSTSQL() As String

        Dim comandoSQL As New StringBuilder

        ' SELECT INTO fails if the target table already exists, so a table left over in the same
        ' session is dropped first.
        comandoSQL.AppendLine("If object_id('tempdb..#TempInventarioH005') is not null")
        comandoSQL.AppendLine("   drop table #TempInventarioH005")
        ' The barcode is null when the product has no EAN13 row. It is kept in the temp table but
        ' plays no part in the total below.
        comandoSQL.AppendLine("SELECT   (SELECT Top 1 ")
        comandoSQL.AppendLine("                 Cd_CodBarras ")
        comandoSQL.AppendLine("          FROM   EAN13 ")
        comandoSQL.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        comandoSQL.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        ' Takes the quantity from the most recent stock row dated on or before the reference day.
        ' The inner join skips stock rows that have no IcmsStDoEstoque record on all four key
        ' columns. Convert(Date, ...) drops the time, so a movement at 15:00 on the reference day
        ' still counts. IsNull turns "no row found" into 0.
        comandoSQL.AppendLine("         IsNull((SELECT   TOP 1")
        comandoSQL.AppendLine("                          Estoque.Qt_EstoqueFinal")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                          INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtReferencia")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Qt_Estoque,")
        ' Uses the same filter and ordering as the quantity lookup, so the cost normally comes
        ' from the same movement as the quantity.
        comandoSQL.AppendLine("         IsNull((Select   TOP 1")
        comandoSQL.AppendLine("                          Estoque.Vl_CustoMedioFinal")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                          INNER JOIN IcmsStDoEstoque On IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtReferencia ")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio")
        comandoSQL.AppendLine("INTO     #TempInventarioH005")
        comandoSQL.AppendLine("FROM     Produto")
        comandoSQL.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        comandoSQL.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        ' Only No_Tipo = 1 products are valued here. The commented-out list after the -- is inside
        ' the SQL text, so SQL Server ignores it.
        comandoSQL.AppendLine("         And Produto.No_Tipo = 1 --IN (1,2,3)")
        ' The sort order has no effect on the SUM that follows, because the final statement
        ' aggregates the whole temp table.
        comandoSQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        comandoSQL.AppendLine("         Produto.Nm_Produto,")
        comandoSQL.AppendLine("         Produto.Cd_Unidade,")
        comandoSQL.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")

        ' Each product's value is rounded to 2 places before it is summed. For example, qty 3 at
        ' cost 2.3333 gives 6.9999, which rounds to 7.00, and two such products total 14.00.
        ' Products with zero or negative stock are left out. SUM over no rows gives null, which
        ' ISNULL turns into 0.
        comandoSQL.AppendLine("Select   ISNULL(Sum(Round(Qt_Estoque * Vl_CustoMedio,2)), 0) As VlTotalEstoque")
        comandoSQL.AppendLine("FROM     #TempInventarioH005")
        comandoSQL.AppendLine("WHERE    Qt_Estoque > 0")

        Return comandoSQL.ToString

    End Function

    Friend Shared Function _registroSpedH010SQL() As String

        Dim comandoSQL As New StringBuilder

        comandoSQL.AppendLine("if object_id('tempdb..#H010') is not null")
        comandoSQL.AppendLine("   drop table #H010")
        comandoSQL.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto,")
        comandoSQL.AppendLine("         Produto.Cd_PessoaUsuaria,")
        comandoSQL.AppendLine("         Produto.Cd_Produto,")
        comandoSQL.AppendLine("         Produto.Nm_Produto,")
        comandoSQL.AppendLine("         Produto.Cd_Unidade,")
        comandoSQL.AppendLine("         Produto.No_SitTributaria,")
        comandoSQL.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque,")
        comandoSQL.AppendLine("    --'Código de barras")
        comandoSQL.AppendLine("         (SELECT Top 1 ")
        comandoSQL.AppendLine("                 Cd_CodBarras ")
        comandoSQL.AppendLine("          FROM   EAN13 ")
        comandoSQL.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        comandoSQL.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        comandoSQL.AppendLine("    --'Quantidade em estoque")
        ' Takes the latest stock row dated on or before the inventory date, of any Kardex type,
        ' with 0 when there is none.
        comandoSQL.AppendLine("         IsNull((SELECT   TOP 1")
        comandoSQL.AppendLine("                          Estoque.Qt_EstoqueFinal")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtUltimoInventarioEstoque")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Qt_Estoque,")
        comandoSQL.AppendLine("    --'Custo médio final")
        comandoSQL.AppendLine("         IsNull((SELECT   TOP 1")
        comandoSQL.AppendLine("                          Estoque.Vl_CustoMedioFinal")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtUltimoInventarioEstoque")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,")
        comandoSQL.AppendLine("    --'Percentual ICMS ST anterior")
        ' Takes the rate from the classification row for the month and year of the latest stock
        ' row that has an ST record. That row can be older than the one used for the quantity. For
        ' example, with stock rows on Jan 10 (with ST) and Feb 5 (without ST), the quantity comes
        ' from Feb 5 and the rate from January. The LEFT JOIN gives a null rate when no
        ' classification row exists, and IsNull turns it into 0.
        comandoSQL.AppendLine("         IsNull((SELECT   TOP 1")
        comandoSQL.AppendLine("                          ClassificacaoFiscalProduto.Tx_IcmsStAnterior")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                          INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        comandoSQL.AppendLine("                          LEFT JOIN  ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                     And ClassificacaoFiscalProduto.No_Mes = Month(Estoque.Dt_Movimento)")
        comandoSQL.AppendLine("                                     And ClassificacaoFiscalProduto.No_Ano = Year(Estoque.Dt_Movimento)")
        comandoSQL.AppendLine("                                     And ClassificacaoFiscalProduto.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtUltimoInventarioEstoque")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Tx_IcmsStAnterior,")
        comandoSQL.AppendLine("    --'Quantidade movimento, entrada + saida")
        ' Adds up all Kardex quantities in the period, with both ends included by Between. Unlike
        ' the stock filters, Dt_Movimento is compared here without Convert(Date), so any time part
        ' counts against the bounds.
        comandoSQL.AppendLine("         IsNull((SELECT   Sum(Kardex.Qt_Unidade)")
        comandoSQL.AppendLine("                 FROM     Kardex")
        comandoSQL.AppendLine("                 WHERE     Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                           And Kardex.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                           And Kardex.Dt_Movimento Between @DtInicial And @DtFinal),0) As QtEntradaMaisSaida")
        comandoSQL.AppendLine("")
        comandoSQL.AppendLine("    --'Insere na tabela temporária")
        comandoSQL.AppendLine("INTO     #H010")
        comandoSQL.AppendLine("FROM     Produto")
        comandoSQL.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        comandoSQL.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comandoSQL.AppendLine("         And Produto.No_Tipo IN (1,4)")
        comandoSQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        comandoSQL.AppendLine("         Produto.Nm_Produto,")
        comandoSQL.AppendLine("         Produto.Cd_Unidade,")
        comandoSQL.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")
        ' Only the listed columns reach the caller. VlTotalItem uses the same 2-place rounding as
        ' the filter below.
        comandoSQL.AppendLine("SELECT   Cd_ContaGerencialEstoque As CdContaGerencialEstoque,")
        comandoSQL.AppendLine("         Nm_GrupoProduto As NmGrupoProduto,")
        comandoSQL.AppendLine("         Cd_Produto As CdProduto,")
        comandoSQL.AppendLine("         Nm_Produto As NmProduto,")
        comandoSQL.AppendLine("         Cd_Unidade As CdUnidade,")
        comandoSQL.AppendLine("         Cd_CodBarras As CdCodBarras,")
        comandoSQL.AppendLine("         Qt_Estoque As QtEstoque,")
        comandoSQL.AppendLine("         Vl_CustoMedio As VlCustoMedio,")
        comandoSQL.AppendLine("         Round(Qt_Estoque * Vl_CustoMedio,2) As VlTotalItem")
        comandoSQL.AppendLine("FROM     #H010")
        ' A row is listed only if both its stock and its rounded value are positive. For example,
        ' qty 2 at cost 0.002 gives 0.004, which rounds to 0.00, so that row is dropped.
        comandoSQL.AppendLine("WHERE    (Qt_Estoque > 0 And Round(Qt_Estoque * Vl_CustoMedio,2) > 0)")
        ' ORDER BY can use the output alias NmProduto because it runs after the select list.
        comandoSQL.AppendLine("ORDER BY NmProduto")

        Return comandoSQL.ToString

    End Function

    Friend Shared Function _registroSpedH010ApuracaoSTSQL() As String

        Dim comandoSQL As New StringBuilder

        comandoSQL.AppendLine("if object_id('tempdb..#H010') is not null")
        comandoSQL.AppendLine("   drop table #H010")
        comandoSQL.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto,")
        comandoSQL.AppendLine("         Produto.Cd_PessoaUsuaria,")
        comandoSQL.AppendLine("         Produto.Cd_Produto,")
        comandoSQL.AppendLine("         Produto.Nm_Produto,")
        comandoSQL.AppendLine("         Produto.Cd_Unidade,")
        comandoSQL.AppendLine("         Produto.No_SitTributaria,")
        comandoSQL.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque,")
        comandoSQL.AppendLine("    --'Código de barras")
        comandoSQL.AppendLine("         (SELECT Top 1 ")
        comandoSQL.AppendLine("                 Cd_CodBarras ")
        comandoSQL.AppendLine("          FROM   EAN13 ")
        comandoSQL.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
        comandoSQL.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
        comandoSQL.AppendLine("    --'Quantidade em estoque")
        ' The inner join to IcmsStDoEstoque means the latest stock row that has an ST record
        ' supplies the quantity. Later stock rows without ST are ignored.
        comandoSQL.AppendLine("         IsNull((SELECT   TOP 1")
        comandoSQL.AppendLine("                          Estoque.Qt_EstoqueFinal")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                              INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                         And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                                         And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        comandoSQL.AppendLine("                                         And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtInventarioApuracaoST")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Qt_Estoque,")
        comandoSQL.AppendLine("    --'Custo médio final")
        ' Uses the same ST-restricted lookup as the quantity, so the cost and the quantity follow
        ' the same latest ST movement.
        comandoSQL.AppendLine("         IsNull((SELECT   TOP 1")
        comandoSQL.AppendLine("                          Estoque.Vl_CustoMedioFinal")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                              INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                         And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                                         And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        comandoSQL.AppendLine("                                         And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtInventarioApuracaoST")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,")
        comandoSQL.AppendLine("    --'Percentual ICMS ST anterior")
        ' The rate lookup matches the one in the non-ST list, but it is cut off at
        ' @DtInventarioApuracaoST.
        comandoSQL.AppendLine("         IsNull((SELECT   TOP 1")
        comandoSQL.AppendLine("                          ClassificacaoFiscalProduto.Tx_IcmsStAnterior")
        comandoSQL.AppendLine("                 FROM     Estoque")
        comandoSQL.AppendLine("                          INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        comandoSQL.AppendLine("                                     And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        comandoSQL.AppendLine("                          LEFT JOIN  ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                     And ClassificacaoFiscalProduto.No_Mes = Month(Estoque.Dt_Movimento)")
        comandoSQL.AppendLine("                                     And ClassificacaoFiscalProduto.No_Ano = Year(Estoque.Dt_Movimento)")
        comandoSQL.AppendLine("                                     And ClassificacaoFiscalProduto.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtInventarioApuracaoST")
        comandoSQL.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Tx_IcmsStAnterior,")
        comandoSQL.AppendLine("    --'Quantidade movimento, entrada + saida")
        ' The inner join to IcmsStDoKardex counts only Kardex entries that have an ST record.
        ' Entries without one add nothing to QtEntradaMaisSaida.
        comandoSQL.AppendLine("         IsNull((SELECT   Sum(Kardex.Qt_Unidade)")
        comandoSQL.AppendLine("                 FROM     Kardex")
        comandoSQL.AppendLine("                              INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                                         And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        comandoSQL.AppendLine("                 WHERE     Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                           And Kardex.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("                           And Kardex.Dt_Movimento Between @DtInicial And @DtFinal),0) As QtEntradaMaisSaida")
        comandoSQL.AppendLine("    --'Insere na tabela temporária")
        comandoSQL.AppendLine("INTO     #H010")
        comandoSQL.AppendLine("FROM     Produto")
        comandoSQL.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        comandoSQL.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comandoSQL.AppendLine("         And Produto.No_Tipo = 1 --IN (1,2,3)")
        comandoSQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
        comandoSQL.AppendLine("         Produto.Nm_Produto,")
        comandoSQL.AppendLine("         Produto.Cd_Unidade,")
        comandoSQL.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque")
        ' Returns the same columns as the plain H010 list, plus the tax situation code taken from
        ' the product.
        comandoSQL.AppendLine("SELECT   Cd_ContaGerencialEstoque As CdContaGerencialEstoque,")
        comandoSQL.AppendLine("         Nm_GrupoProduto As NmGrupoProduto,")
        comandoSQL.AppendLine("         No_SitTributaria As NoSitTributaria,")
        comandoSQL.AppendLine("         Cd_Produto As CdProduto,")
        comandoSQL.AppendLine("         Nm_Produto As NmProduto,")
        comandoSQL.AppendLine("         Cd_Unidade As CdUnidade,")
        comandoSQL.AppendLine("         Cd_CodBarras As CdCodBarras,")
        comandoSQL.AppendLine("         Qt_Estoque As QtEstoque,")
        comandoSQL.AppendLine("         Vl_CustoMedio As VlCustoMedio,")
        comandoSQL.AppendLine("         Round(Qt_Estoque * Vl_CustoMedio,2) As VlTotalItem")
        comandoSQL.AppendLine("FROM     #H010")
        ' AND binds tighter than OR, so a product is listed if it has positive stock and value, or
        ' if it had any net movement in the period. For example, Qt_Estoque 0 with
        ' QtEntradaMaisSaida 5 is listed with VlTotalItem 0. A negative movement sum alone does
        ' not qualify a product.
        comandoSQL.AppendLine("WHERE    (Qt_Estoque > 0 And Round(Qt_Estoque * Vl_CustoMedio,2) > 0)")
        comandoSQL.AppendLine("             Or QtEntradaMaisSaida > 0")
        comandoSQL.AppendLine("ORDER BY NmProduto")

        Return comandoSQL.ToString

    End Function

    Friend Shared Function _registroSpedH030SQL() As String

        Dim comandoSQL As New StringBuilder

        comandoSQL.AppendLine("if object_id('tempdb..#H030') is not null")
        comandoSQL.AppendLine("   drop table #H030")
        ' Declaring the columns up front fixes the types, so both INSERTs below write the same
        ' shape whichever one supplies the row.
        comandoSQL.AppendLine("CREATE TABLE #H030(")
        comandoSQL.AppendLine("   VL_ICMS_OP decimal(25, 12) NOT NULL,")
        comandoSQL.AppendLine("   VL_BC_ICMS_ST decimal(31, 16) NOT NULL,")
        comandoSQL.AppendLine("   VL_ICMS_ST decimal(15, 6) NOT NULL,")
        comandoSQL.AppendLine("   VL_FCP int NOT NULL)")
        comandoSQL.AppendLine("INSERT INTO #H030")
        ' TOP 1 with the descending date order picks the latest stock row of any kind. The LEFT
        ' JOINs keep that row even without ST or classification data, and IsNull then gives zeros.
        ' VL_ICMS_OP is the unit value without ST times rate/100, rounded to 6 places. For
        ' example, a unit value of 10.00 at rate 18 gives 1.800000.
        comandoSQL.AppendLine("SELECT   TOP 1")
        comandoSQL.AppendLine("         IsNull(Round(IcmsStDoEstoque.Vl_UnitarioFinalSemIcmsSt * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6),0) As VL_ICMS_OP,")
        ' Divides the per-unit ST amount by rate/100, rounded to 3 places. For example, 0.90 at
        ' rate 18 gives 0.90 / 0.18 = 5.000. A zero rate takes the Else branch and avoids dividing
        ' by zero. A null rate makes the test unknown, which also gives 0.
        comandoSQL.AppendLine("         IsNull(Case When ClassificacaoFiscalProduto.Tx_IcmsStAnterior > 0 Then")
        comandoSQL.AppendLine("                          Round(IcmsStDoEstoque.Vl_IcmsStFinalPorUnidade / (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),3)")
        comandoSQL.AppendLine("                     Else 0")
        comandoSQL.AppendLine("                End,0) As VL_BC_ICMS_ST,")
        comandoSQL.AppendLine("         IsNull(IcmsStDoEstoque.Vl_IcmsStFinalPorUnidade,0) As VL_ICMS_ST,")
        comandoSQL.AppendLine("         0 As VL_FCP")
        comandoSQL.AppendLine("FROM     Estoque")
        comandoSQL.AppendLine("         LEFT JOIN  IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("                    And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        comandoSQL.AppendLine("                    And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        comandoSQL.AppendLine("         LEFT JOIN  ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And ClassificacaoFiscalProduto.No_Mes = Month(Estoque.Dt_Movimento)")
        comandoSQL.AppendLine("                    And ClassificacaoFiscalProduto.No_Ano = Year(Estoque.Dt_Movimento)")
        comandoSQL.AppendLine("                    And ClassificacaoFiscalProduto.Cd_Produto = Estoque.Cd_Produto")
        comandoSQL.AppendLine("WHERE    Estoque.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comandoSQL.AppendLine("         And Estoque.Cd_Produto = @CdProduto")
        comandoSQL.AppendLine("         And Convert(Date, Estoque.Dt_Movimento) <= @DtReferencia")
        comandoSQL.AppendLine("ORDER BY Estoque.Dt_Movimento Desc")
        ' Fallback when the product has no stock row on or before the date. Not Exists reads #H030
        ' after the first INSERT, so the all-zero row is added only if that INSERT wrote nothing
        ' and the product exists.
        comandoSQL.AppendLine("INSERT INTO #H030")
        comandoSQL.AppendLine("SELECT   0 As VL_ICMS_OP,")
        comandoSQL.AppendLine("         0 As VL_BC_ICMS_ST,")
        comandoSQL.AppendLine("         0 As VL_ICMS_ST,")
        comandoSQL.AppendLine("         0 As VL_FCP")
        comandoSQL.AppendLine("FROM     Produto")
        comandoSQL.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        comandoSQL.AppendLine("         And Produto.Cd_Produto = @CdProduto")
        comandoSQL.AppendLine("         And Not Exists(SELECT * FROM #H030)")
        ' The result is the single row from one of the two INSERTs, or no row if the product is
        ' missing.
        comandoSQL.AppendLine("SELECT   *")
        comandoSQL.AppendLine("FROM     #H030")

        Return comandoSQL.ToString

    End Function

    Friend Shared Function _registroSped1250SQL() As String

        Dim comandoSQL As New StringBuilder

        comandoSQL.AppendLine("if object_id('tempdb..#RegistroC185') is not null")
        comandoSQL.AppendLine("   drop table #RegistroC185")
        comandoSQL.AppendLine("")
        ' Compares the stored ST per unit with the sale price times rate/100, both rounded to 6
        ' places. A higher stored amount gives 'MG100', and an equal or lower one gives 'MG300'. A
        ' null in either side makes the test unknown, which also falls to 'MG300'.
        comandoSQL.AppendLine("SELECT   Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        comandoSQL.AppendLine("                   'MG100'")
        comandoSQL.AppendLine("              Else 'MG300'")
        comandoSQL.AppendLine("         End As COD_MOT_REST_COMP,")
        comandoSQL.AppendLine("         ItemNotaSaida.Qt_Unidade As QUANT_CONV,")
        ' The difference goes to exactly one of the two columns, and the other gets 0. For
        ' example, stored 2.00 against a sale of 10.00 at rate 18 (1.80) gives REST 0.20 and COMPL
        ' 0. A sale of 12.00 gives 2.16, so REST is 0 and COMPL is 0.16.
        comandoSQL.AppendLine("         Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        comandoSQL.AppendLine("                   Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade, 6) - Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6)")
        comandoSQL.AppendLine("              Else 0")
        comandoSQL.AppendLine("         End As VL_UNIT_ICMS_ST_CONV_REST,")
        comandoSQL.AppendLine("         Case When Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6) > Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) Then ")
        comandoSQL.AppendLine("                   0")
        comandoSQL.AppendLine("              Else Round(Round(ItemNotaSaida.Vl_UnitVenda,6) * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),6) - Round(IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,6)")
        comandoSQL.AppendLine("         End As VL_UNIT_ICMS_ST_CONV_COMPL")
        comandoSQL.AppendLine("INTO     #RegistroC185")
        ' The inner joins go from note to note type, item, Kardex and its ST record, then stock
        ' ST, stock, product, and the classification for the Kardex month and year. An item
        ' missing any link in this chain is dropped from both totals.
        comandoSQL.AppendLine("FROM     NotaSaida")
        comandoSQL.AppendLine("         INNER JOIN TipoNF on TipoNF.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("" & vbTab & vbTab & "            And TipoNF.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        comandoSQL.AppendLine("         INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
        comandoSQL.AppendLine("                    And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        comandoSQL.AppendLine("         INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And IcmsStDoKardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        comandoSQL.AppendLine("         INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        comandoSQL.AppendLine("         INNER JOIN IcmsStDoEstoque On IcmsStDoEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And IcmsStDoEstoque.Cd_Produto = Kardex.Cd_Produto")
        comandoSQL.AppendLine("                    And IcmsStDoEstoque.Dt_Movimento = Kardex.Dt_Movimento")
        comandoSQL.AppendLine("                    And IcmsStDoEstoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        comandoSQL.AppendLine("         INNER JOIN Estoque On Estoque.Cd_PessoaUsuaria = IcmsStDoEstoque.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And Estoque.Cd_Produto = IcmsStDoEstoque.Cd_Produto")
        comandoSQL.AppendLine("                    And Estoque.Dt_Movimento = IcmsStDoEstoque.Dt_Movimento")
        comandoSQL.AppendLine("                    And Estoque.Cd_TipoKardex = IcmsStDoEstoque.Cd_TipoKardex")
        comandoSQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        comandoSQL.AppendLine("         INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        comandoSQL.AppendLine("                    And ClassificacaoFiscalProduto.No_Mes = Month(Kardex.Dt_Movimento)")
        comandoSQL.AppendLine("                    And ClassificacaoFiscalProduto.No_Ano = Year(Kardex.Dt_Movimento)")
        comandoSQL.AppendLine("                    And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        comandoSQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' The model and tax situation are compared as text codes. The emission date is cut to a
        ' day so that both ends of the period are included.
        comandoSQL.AppendLine("         And TipoNF.Ds_ModeloNF = '65'")
        comandoSQL.AppendLine("         And ItemNotaSaida.No_SitTributaria = '060'")
        comandoSQL.AppendLine("" & vbTab & vbTab & " And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicial And @DtFinal")
        comandoSQL.AppendLine("")
        ' Each item's quantity is multiplied by its per-unit difference, then the products are
        ' summed and rounded to 2 places. For example, qty 3 × 0.20 plus qty 2 × 0.155 gives 0.60
        ' + 0.31 = 0.91. Null differences are skipped by SUM, and an empty period gives 0 for both
        ' totals.
        comandoSQL.AppendLine("SELECT   ISNULL(Round(Sum(QUANT_CONV * Round(VL_UNIT_ICMS_ST_CONV_REST,6)),2), 0) As VL_ICMS_ST_REST,")
        comandoSQL.AppendLine("         ISNULL(Round(Sum(QUANT_CONV * Round(VL_UNIT_ICMS_ST_CONV_COMPL,6)),2), 0) As VL_ICMS_ST_COMPL")
        comandoSQL.AppendLine("FROM     #RegistroC185")

        comandoSQL.AppendLine("")
        ' Unlike the other batches, this one also drops its temp table once the totals have been
        ' read, so the table does not stay in the session.
        comandoSQL.AppendLine("if object_id('tempdb..#RegistroC185') is not null")
        comandoSQL.AppendLine("   drop table #RegistroC185")

        Return comandoSQL.ToString

    End Function

End Class
