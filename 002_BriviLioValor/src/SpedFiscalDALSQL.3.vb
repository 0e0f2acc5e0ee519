' Builds SQL Server batch texts for product queries and returns them as strings; nothing here
' opens a connection or runs a command. The first batch collects candidate product codes in the
' session temp table #ProdutoTemp from several sources: entry notes, fiscal coupon items, Bico,
' Lmc and, depending on the two optional dates, exit notes and stock snapshots. It then reads the
' product details for every collected code in one final SELECT. The optional dates decide which
' blocks are appended, so the caller must always bind @CdPessoaUsuaria, @DtInicio and @DtFinal,
' and must bind @DtEstoque or @DtInventarioApuracaoST only when the matching argument is passed.
' The second batch is independent and reads the grouped change history of one product.
Imports System.Text

Partial Friend Class SpedFiscalDALSQL


    ''' <summary>
    ''' Returns a multi-statement batch in which only the last SELECT yields a result set, with
    ''' columns CdProduto, NmProduto, CdCodBarras, CdUnidade, CdTipo, DsClassificacaoFiscal, TxIcms,
    ''' CdProdutoANP and CdCEST. The earlier INSERT and SELECT INTO statements only fill temp
    ''' tables. With both arguments Nothing, the codes come from entry notes, coupon items, Bico and
    ''' Lmc. DtEstoque adds products with valued stock on that date, plus exit notes for dates
    ''' before the cutoff. DtInventarioApuracaoST adds products tied to the ST stock and kardex
    ''' tables.
    ''' </summary>
    Friend Shared Function _registroSped0200SQL(Optional ByVal DtEstoque As Date? = Nothing,
                                                Optional ByVal DtInventarioApuracaoST As Date? = Nothing) As String
        ' Every fragment goes through AppendLine, so a line break separates fragments; a fragment
        ' ending in a column name would otherwise run straight into the next fragment's keyword,
        ' as "A.Cd_ProdutoItem" and "FROM" would.
        Dim Comando As New StringBuilder
        ' #ProdutoTemp lives as long as the connection's session. Dropping it first lets the batch
        ' run again on the same connection, where CREATE TABLE would otherwise fail because the
        ' table still exists.
        Comando.AppendLine("    if object_id('tempdb..#ProdutoTemp') is not NULL")
        Comando.AppendLine("    DROP TABLE #ProdutoTemp")
        ' The single column has no key, so several blocks below can insert the same code. The
        ' final query reads it through IN, so repeated codes change nothing in the result.
        Comando.AppendLine("    CREATE TABLE #ProdutoTemp (Cd_Produto int NOT NULL)")

        ' Adds items of entry notes delivered in the period whose note type is 1 or 3 and whose
        ' cancellation protocol is null or empty. The inner join to Produto keeps only codes that
        ' exist as products of the same company.
        Comando.AppendLine("    INSERT INTO #ProdutoTemp")
        Comando.AppendLine("    SELECT  Distinct")
        Comando.AppendLine("            A.Cd_ProdutoItem")
        Comando.AppendLine("    FROM    ItemNotaEntrada A")
        Comando.AppendLine("            INNER JOIN NotaEntrada B On B.No_Entrada = a.No_Entrada")
        Comando.AppendLine("            INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        Comando.AppendLine("                       And C.Cd_TipoNF = B.Cd_TipoNF")
        Comando.AppendLine("            INNER JOIN Produto D ON D.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        Comando.AppendLine("                       And D.Cd_Produto = A.Cd_ProdutoItem")
        Comando.AppendLine("    WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Convert(Date, ...) drops the time part, so a delivery in the afternoon of the @DtFinal
        ' day still falls inside Between; the same pattern is used for every period filter in this
        ' batch.
        Comando.AppendLine("            And Convert(Date, B.Dt_Entrega) Between @DtInicio and @DtFinal")
        Comando.AppendLine("            And C.Cd_TipoNF in (1,3)")
        Comando.AppendLine("            And IsNull(B.Ds_ProtocoloCancelamento,'') = ''")

        ' Adds items of fiscal coupons whose movement date falls in the period. The join matches
        ' the header on company, printer, coupon number and issue date, and both the item and the
        ' header must have Ic_Excluido = 0.
        Comando.AppendLine("    INSERT INTO #ProdutoTemp")
        Comando.AppendLine("    SELECT  Distinct")
        Comando.AppendLine("            A.Cd_Produto")
        Comando.AppendLine("    FROM    ItemCupomFiscal A")
        Comando.AppendLine("            INNER JOIN CupomFiscal B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        Comando.AppendLine("                       And B.No_Impressora = A.No_Impressora")
        Comando.AppendLine("                       And B.No_CupomFiscal = A.No_CupomFiscal")
        Comando.AppendLine("                       And B.Dt_Emissao = A.Dt_Emissao")
        Comando.AppendLine("            INNER JOIN Produto C ON C.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        Comando.AppendLine("                       And C.Cd_Produto = A.Cd_Produto")
        Comando.AppendLine("    WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Comando.AppendLine("            And CONVERT(Date, B.Dt_Movimento) Between @DtInicio and @DtFinal")
        Comando.AppendLine("            And A.Ic_Excluido = 0")
        Comando.AppendLine("            And B.Ic_Excluido = 0")

        ' Exit notes are appended only when DtEstoque is given and earlier than the fixed cutoff
        ' literal. A DtEstoque from an earlier year adds this block, one on or after the cutoff
        ' skips it, and Nothing skips it because AndAlso stops before the comparison.
        If DtEstoque IsNot Nothing AndAlso DtEstoque < Convert.ToDateTime("01/01/2019") Then
            Comando.AppendLine("        INSERT INTO #ProdutoTemp")
            Comando.AppendLine("        SELECT  Distinct")
            Comando.AppendLine("                A.Cd_Produto")
            Comando.AppendLine("        FROM    ItemNotaSaida A")
            Comando.AppendLine("                INNER JOIN NotaSaida B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            Comando.AppendLine("                           And B.Cd_TipoNF = A.Cd_TipoNF")
            Comando.AppendLine("                           And B.No_Nota = A.No_Nota")
            Comando.AppendLine("                INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
            Comando.AppendLine("                           And C.Cd_TipoNF = B.Cd_TipoNF")
            Comando.AppendLine("                INNER JOIN EmpresaUsuaria D ON D.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
            ' A note counts only with status 1 or 4 and a model other than '65'. A model '55' note
            ' counts only when its operation is 91 and the company's
            ' Ic_ExportarItemNfeModelo55DeFaturamentoParaSped flag is nonzero; any other model
            ' passes on status alone.
            Comando.AppendLine("        WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Comando.AppendLine("                And Convert(Date,B.Dt_Emissao) Between @DtInicio and @DtFinal")
            Comando.AppendLine("                And B.No_StatusNFe NOT IN (2,5)")
            Comando.AppendLine("                And B.No_StatusNFe IN (1,4)")
            Comando.AppendLine("                And C.Ds_ModeloNF <> '65' ")
            Comando.AppendLine("                And (C.Ds_ModeloNF <> '55'")
            Comando.AppendLine("                     Or (B.Cd_Operacao = 91")
            Comando.AppendLine("                     And IsNull(D.Ic_ExportarItemNfeModelo55DeFaturamentoParaSped,0) <> 0))        ")
        End If

        ' Bico rows carry no date filter, so every product referenced by any Bico row of the
        ' company is listed for every period.
        Comando.AppendLine("    INSERT INTO #ProdutoTemp")
        Comando.AppendLine("    SELECT  Distinct")
        Comando.AppendLine("            Bico.Cd_Produto")
        Comando.AppendLine("    FROM    Bico")
        Comando.AppendLine("    WHERE   Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria    ")
        Comando.AppendLine("    ")
        ' Adds products with Lmc rows dated inside the period.
        Comando.AppendLine("    INSERT INTO #ProdutoTemp")
        Comando.AppendLine("    SELECT Distinct")
        Comando.AppendLine("           Cd_Produto")
        Comando.AppendLine("    FROM   Lmc")
        Comando.AppendLine("    WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Comando.AppendLine("           And Convert(Date, Lmc.Dt_Lmc) Between @DtInicio and @DtFinal")

        ' DtEstoque é passando no caso de 0200, 
        ' Já no caso de estoque inicial (0210) e final (0240) caso esteja NULL retorna 0200 todos os Produtos considerados, pois evita lista produto que não tem estoque físico e/ou valor de estoque para o período apresentado.
        If DtEstoque IsNot Nothing Then
            ' Builds #H010 with one row per product of No_Tipo 1. Quantity and average cost come
            ' from the latest Estoque row dated on or before @DtEstoque, because each TOP 1
            ' subquery is ordered by Dt_Movimento descending. IsNull turns "no such row" into 0.
            Comando.AppendLine("         if object_id('tempdb..#H010') is not null")
            Comando.AppendLine("            drop table #H010")
            Comando.AppendLine("         SELECT   GrupoProduto.Nm_GrupoProduto,")
            Comando.AppendLine("                  Produto.Cd_PessoaUsuaria,")
            Comando.AppendLine("                  Produto.Cd_Produto,")
            Comando.AppendLine("                  Produto.Nm_Produto,")
            Comando.AppendLine("                  Produto.Cd_Unidade,")
            Comando.AppendLine("                  EmpresaUsuaria.Cd_ContaGerencialEstoque,")
            Comando.AppendLine("                  (SELECT Top 1 ")
            Comando.AppendLine("                          Cd_CodBarras ")
            Comando.AppendLine("                   FROM   EAN13 ")
            Comando.AppendLine("                   WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
            Comando.AppendLine("                          And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
            Comando.AppendLine("                  IsNull((SELECT   TOP 1")
            Comando.AppendLine("                                   Estoque.Qt_EstoqueFinal")
            Comando.AppendLine("                          FROM     Estoque")
            Comando.AppendLine("                          WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                                   And Estoque.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                                   And Convert(Date, Estoque.Dt_Movimento) <= @DtEstoque")
            Comando.AppendLine("                          ORDER BY Estoque.Dt_Movimento Desc),0) As Qt_Estoque,")
            Comando.AppendLine("         --'Custo médio final")
            Comando.AppendLine("                  IsNull((SELECT   TOP 1")
            Comando.AppendLine("                                   Estoque.Vl_CustoMedioFinal")
            Comando.AppendLine("                          FROM     Estoque")
            Comando.AppendLine("                          WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                                   And Estoque.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                                   And Convert(Date, Estoque.Dt_Movimento) <= @DtEstoque")
            Comando.AppendLine("                          ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,")
            ' Takes Tx_IcmsStAnterior from the classification of the month and year of that latest
            ' Estoque row. The row must also have an IcmsStDoEstoque match; without one, or with
            ' no classification for that month, the value is 0.
            Comando.AppendLine("                  IsNull((SELECT   TOP 1")
            Comando.AppendLine("                                   ClassificacaoFiscalProduto.Tx_IcmsStAnterior")
            Comando.AppendLine("                          FROM     Estoque")
            Comando.AppendLine("                                   INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
            Comando.AppendLine("                                              And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
            Comando.AppendLine("                                              And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
            Comando.AppendLine("                                              And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
            Comando.AppendLine("                                   LEFT JOIN  ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
            Comando.AppendLine("                                              And ClassificacaoFiscalProduto.No_Mes = Month(Estoque.Dt_Movimento)")
            Comando.AppendLine("                                              And ClassificacaoFiscalProduto.No_Ano = Year(Estoque.Dt_Movimento)")
            Comando.AppendLine("                                              And ClassificacaoFiscalProduto.Cd_Produto = Estoque.Cd_Produto")
            Comando.AppendLine("                          WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                                   And Estoque.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                                   And Convert(Date, Estoque.Dt_Movimento) <= @DtEstoque")
            Comando.AppendLine("                          ORDER BY Estoque.Dt_Movimento Desc),0) As Tx_IcmsStAnterior,")

            ' QtEntradaMaisSaida adds up Kardex.Qt_Unidade over the period for the product, or 0
            ' when it has no Kardex rows there.
            Comando.AppendLine("                  IsNull((SELECT   Sum(Kardex.Qt_Unidade)")
            Comando.AppendLine("                          FROM     Kardex")
            Comando.AppendLine("                          WHERE     Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                                    And Kardex.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                                    And Convert(Date, Kardex.Dt_Movimento) Between @DtInicio and @DtFinal),0) As QtEntradaMaisSaida")
            Comando.AppendLine("         --'Insere na tabela temporária")
            Comando.AppendLine("         INTO     #H010")
            Comando.AppendLine("         FROM     Produto")
            Comando.AppendLine("                  INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            Comando.AppendLine("                  INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("         WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' Only products with No_Tipo 1 are valued here; products of other types can still
            ' enter #ProdutoTemp through the document, Bico and Lmc blocks.
            Comando.AppendLine("                  And Produto.No_Tipo = 1 --IN (1,2,3)")
            Comando.AppendLine("         ORDER BY GrupoProduto.Nm_GrupoProduto,")
            Comando.AppendLine("                  Produto.Nm_Produto,")
            Comando.AppendLine("                  Produto.Cd_Unidade,")
            Comando.AppendLine("                  EmpresaUsuaria.Cd_ContaGerencialEstoque")

            ' A product is added only when both its quantity and its rounded value are positive.
            ' Quantity 10 at cost 2.5 gives 25.00 and is kept. Quantity 3 at cost 0.001 gives
            ' 0.003, which rounds to 0.00, so the product is left out. Negative or zero stock is
            ' always left out.
            Comando.AppendLine("         INSERT INTO #ProdutoTemp")
            Comando.AppendLine("         SELECT   Distinct")
            Comando.AppendLine("                  Cd_Produto")
            Comando.AppendLine("         FROM     #H010")
            Comando.AppendLine("         WHERE    (Qt_Estoque > 0 And Round(Qt_Estoque * Vl_CustoMedio,2) > 0)")
            ' SELECT INTO fails if the target already exists, so #H010 is dropped as soon as its
            ' codes are copied; a later run in the same session can then rebuild it.
            Comando.AppendLine("         if object_id('tempdb..#H010') is not null")
            Comando.AppendLine("            drop table #H010")
        End If

        ' Builds a second snapshot, #H010ApuracaoST, as of @DtInventarioApuracaoST. Unlike #H010,
        ' quantity and average cost come only from Estoque rows that have a matching
        ' IcmsStDoEstoque row, so a product whose latest stock row lacks that match falls back to
        ' an earlier matched row, or to 0.
        If DtInventarioApuracaoST IsNot Nothing Then
            Comando.AppendLine("if object_id('tempdb..#H010ApuracaoST') is not null")
            Comando.AppendLine("   drop table #H010ApuracaoST")
            Comando.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto,")
            Comando.AppendLine("         Produto.Cd_PessoaUsuaria,")
            Comando.AppendLine("         Produto.Cd_Produto,")
            Comando.AppendLine("         Produto.Nm_Produto,")
            Comando.AppendLine("         Produto.Cd_Unidade,")
            Comando.AppendLine("         EmpresaUsuaria.Cd_ContaGerencialEstoque,")
            Comando.AppendLine("         (SELECT Top 1 ")
            Comando.AppendLine("                 Cd_CodBarras ")
            Comando.AppendLine("          FROM   EAN13 ")
            Comando.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
            Comando.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
            Comando.AppendLine("         IsNull((SELECT   TOP 1")
            Comando.AppendLine("                          Estoque.Qt_EstoqueFinal")
            Comando.AppendLine("                 FROM     Estoque")
            Comando.AppendLine("             INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
            Comando.AppendLine("                        And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
            Comando.AppendLine("                        And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
            Comando.AppendLine("                        And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
            Comando.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtInventarioApuracaoST")
            Comando.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Qt_Estoque,")
            Comando.AppendLine("--'Custo médio final")
            Comando.AppendLine("         IsNull((SELECT   TOP 1")
            Comando.AppendLine("                          Estoque.Vl_CustoMedioFinal")
            Comando.AppendLine("                 FROM     Estoque")
            Comando.AppendLine("             INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
            Comando.AppendLine("                        And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
            Comando.AppendLine("                        And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
            Comando.AppendLine("                        And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
            Comando.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtInventarioApuracaoST")
            Comando.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,")
            Comando.AppendLine("         IsNull((SELECT   TOP 1")
            Comando.AppendLine("                          ClassificacaoFiscalProduto.Tx_IcmsStAnterior")
            Comando.AppendLine("                 FROM     Estoque")
            Comando.AppendLine("                          INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
            Comando.AppendLine("                                     And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
            Comando.AppendLine("                                     And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
            Comando.AppendLine("                                     And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
            Comando.AppendLine("                          LEFT JOIN  ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
            Comando.AppendLine("                                     And ClassificacaoFiscalProduto.No_Mes = Month(Estoque.Dt_Movimento)")
            Comando.AppendLine("                                     And ClassificacaoFiscalProduto.No_Ano = Year(Estoque.Dt_Movimento)")
            Comando.AppendLine("                                     And ClassificacaoFiscalProduto.Cd_Produto = Estoque.Cd_Produto")
            Comando.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                          And Convert(Date, Estoque.Dt_Movimento) <= @DtInventarioApuracaoST")
            Comando.AppendLine("                 ORDER BY Estoque.Dt_Movimento Desc),0) As Tx_IcmsStAnterior,")
            ' The period total counts only Kardex rows that have an IcmsStDoKardex row for the
            ' same company and Cd_Kardex.
            Comando.AppendLine("         IsNull((SELECT   Sum(Kardex.Qt_Unidade)")
            Comando.AppendLine("                 FROM     Kardex")
            Comando.AppendLine("                              INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
            Comando.AppendLine("                                         And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
            Comando.AppendLine("                 WHERE     Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("                           And Kardex.Cd_Produto = Produto.Cd_Produto")
            Comando.AppendLine("                           And Convert(Date, Kardex.Dt_Movimento) Between @DtInicio and @DtFinal),0) As QtEntradaMaisSaida")
            Comando.AppendLine("--'Insere na tabela temporária")
            Comando.AppendLine("INTO     #H010ApuracaoST")
            Comando.AppendLine("FROM     Produto")
            Comando.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            Comando.AppendLine("         INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            Comando.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Comando.AppendLine("         And Produto.No_Tipo = 1 --IN (1,2,3)")
            Comando.AppendLine("         ORDER BY GrupoProduto.Nm_GrupoProduto,")
            Comando.AppendLine("                  Produto.Nm_Produto,")
            Comando.AppendLine("                  Produto.Cd_Unidade,")
            Comando.AppendLine("                  EmpresaUsuaria.Cd_ContaGerencialEstoque")
            ' Here a product also qualifies on movement alone: zero stock with QtEntradaMaisSaida
            ' of 5 is added through the Or branch. Stock 4 at cost 1.5 (value 6.00) is added even
            ' when the period total is 0.
            Comando.AppendLine("INSERT INTO #ProdutoTemp")
            Comando.AppendLine("SELECT   Distinct")
            Comando.AppendLine("         Cd_Produto")
            Comando.AppendLine("FROM     #H010ApuracaoST")
            Comando.AppendLine("WHERE    (Qt_Estoque > 0 And Round(Qt_Estoque * Vl_CustoMedio, 2) > 0)")
            Comando.AppendLine("          Or (QtEntradaMaisSaida > 0) ")
            Comando.AppendLine("")
            ' Dropped for the same reason as #H010, so that SELECT INTO can create it again on the
            ' next run in this session.
            Comando.AppendLine("         If object_id('tempdb..#H010ApuracaoST') is not null")
            Comando.AppendLine("            drop table #H010ApuracaoST")

            ' Adds items of entry notes of types 1, 3 or 103 delivered in the period whose tax
            ' situation code is '060', '010' or '030'. Products must exist for the company because
            ' of the inner join to Produto.
            Comando.AppendLine("        INSERT INTO #ProdutoTemp")
            Comando.AppendLine("        SELECT Distinct")
            Comando.AppendLine("               ItemNotaEntrada.Cd_ProdutoItem")
            Comando.AppendLine("        FROM   NotaEntrada")
            Comando.AppendLine("               INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
            Comando.AppendLine("                          And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
            Comando.AppendLine("               INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            Comando.AppendLine("                          And Produto.Cd_Produto = ItemNotaEntrada.Cd_ProdutoItem")
            Comando.AppendLine("               LEFT JOIN  IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
            Comando.AppendLine("                          And IcmsStDoKardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
            Comando.AppendLine("        WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Comando.AppendLine("               And NotaEntrada.Cd_TipoNF IN (1, 3, 103)")
            Comando.AppendLine("               And Convert(Date, NotaEntrada.Dt_Entrega) Between @DtInicio and @DtFinal")
            Comando.AppendLine("               And ItemNotaEntrada.No_SitTributaria IN ('060','010', '030')")
            ' Adds items of exit notes issued in the period with status 1 or 4, a note type other
            ' than 104 or 105, and tax situation '060'. This block depends only on
            ' DtInventarioApuracaoST, not on the DtEstoque cutoff above.
            Comando.AppendLine("        INSERT INTO #ProdutoTemp")
            Comando.AppendLine("        SELECT   Distinct")
            Comando.AppendLine("                 ItemNotaSaida.Cd_Produto")
            Comando.AppendLine("        FROM     NotaSaida")
            Comando.AppendLine("                 INNER JOIN ItemNotaSaida On NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            Comando.AppendLine("                            And NotaSaida.Cd_TipoNF = ItemNotaSaida.Cd_TipoNF")
            Comando.AppendLine("                            And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
            Comando.AppendLine("                 LEFT JOIN  IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
            Comando.AppendLine("                            And IcmsStDoKardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
            Comando.AppendLine("        WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            Comando.AppendLine("                 And NotaSaida.No_StatusNFe IN (1, 4)")
            Comando.AppendLine("                 And NotaSaida.Cd_TipoNF NOT IN (104, 105)")
            Comando.AppendLine("                 And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio and @DtFinal")
            Comando.AppendLine("                 And ItemNotaSaida.No_SitTributaria = '060'")
        End If


        ' Distinct and the IN filter give one row per collected product. CdCodBarras is the lowest
        ' Ean13 code in ascending order, or '' when there is none. CdTipo maps No_Tipo 1, 3 and 2
        ' to the codes noted inline, and any other value to '99'.
        Comando.AppendLine("    SELECT  Distinct")
        Comando.AppendLine("            Produto.Cd_Produto As CdProduto,")
        Comando.AppendLine("            Produto.Nm_Produto As NmProduto,")
        Comando.AppendLine("            IsNull((SELECT  TOP 1")
        Comando.AppendLine("                            Ean13.Cd_CodBarras")
        Comando.AppendLine("                    FROM    Ean13")
        Comando.AppendLine("                    WHERE   Ean13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        Comando.AppendLine("                            And Ean13.Cd_Produto = Produto.Cd_Produto")
        Comando.AppendLine("                    ORDER BY Ean13.Cd_CodBarras),'') As CdCodBarras,")
        Comando.AppendLine("            Produto.Cd_Unidade As CdUnidade,")
        Comando.AppendLine("            Case Produto.No_Tipo")
        Comando.AppendLine("                 When 1 Then '00' -- Produto Revenda")
        Comando.AppendLine("                 When 3 Then '07' -- Produto para consumo")
        Comando.AppendLine("                 When 2 Then '09' -- Serviço")
        Comando.AppendLine("                 Else '99'")
        Comando.AppendLine("            End As CdTipo,")
        Comando.AppendLine("            IsNull(Produto.Ds_ClassificacaoFiscal,'') As DsClassificacaoFiscal,")
        ' The rate is the first nonzero of the product's Tx_Icms, the classification's
        ' Tx_IcmsStAnterior, and the product's Tx_IcmsStAnterior, with 18 when all are null or
        ' zero. For example, 0, null and 12 give 12, and 0, 0 and 0 give 18.
        Comando.AppendLine("            Case When IsNull(Produto.Tx_Icms,0) <> 0 Then Produto.Tx_Icms")
        Comando.AppendLine("                 When IsNull(ClassificacaoFiscalProduto.Tx_IcmsStAnterior,0) <> 0 Then ClassificacaoFiscalProduto.Tx_IcmsStAnterior")
        Comando.AppendLine("                 When IsNull(Produto.Tx_IcmsStAnterior,0) <> 0 Then Produto.Tx_IcmsStAnterior")
        Comando.AppendLine("                 Else 18")
        Comando.AppendLine("            End As TxIcms,")
        ' Null ANP codes come back as 0 and null CEST codes as '', so the reader of this result
        ' never sees nulls in these columns.
        Comando.AppendLine("            IsNull(Produto.Cd_ProdutoANP,0) As CdProdutoANP,")
        Comando.AppendLine("            IsNull(Produto.Cd_CEST,'') As CdCEST")
        Comando.AppendLine("    FROM    Produto")
        ' The LEFT JOIN keeps products that have no classification row; their classification rate
        ' is then null and the CASE above moves on to the next source.
        Comando.AppendLine("            LEFT JOIN  ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        ' The classification is matched on the month and year of @DtInicio only. A period starting
        ' in March therefore uses the March classification, even when @DtFinal falls in a later
        ' month.
        Comando.AppendLine("                       And ClassificacaoFiscalProduto.No_Mes = Month(@DtInicio)")
        Comando.AppendLine("                       And ClassificacaoFiscalProduto.No_Ano = Year(@DtInicio)")
        Comando.AppendLine("                       And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        Comando.AppendLine("    WHERE   Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Products are read for the same company only. If no block inserted any code, #ProdutoTemp
        ' is empty and the query returns no rows.
        Comando.AppendLine("            And Produto.Cd_Produto IN (SELECT  Cd_Produto")
        Comando.AppendLine("                                       FROM    #ProdutoTemp)")

        ' #ProdutoTemp is not dropped at the end; it stays in the session until the connection
        ' closes or the next run of this batch drops it at the start.
        Return Comando.ToString
    End Function

    Friend Shared Function _registroSped0205SQL() As String
        Dim Comando As New StringBuilder
        Comando.AppendLine("")

        ' All history rows of the product are folded into one row. It holds the earliest start
        ' date, the latest end date and the alphabetically greatest Nm_Produto among the rows that
        ' matched.
        Comando.AppendLine("SELECT   Cd_PessoaUsuaria, ")
        Comando.AppendLine("Cd_Produto as CdProduto, ")
        Comando.AppendLine("         Max(Nm_Produto) As NmProduto,")
        Comando.AppendLine("         Min(Convert(Date, Dt_InicioAlteracao)) As DtInicioAlteracao,")
        Comando.AppendLine("Max(Convert(Date, Dt_FimAlteracao)) As DtFimAlteracao")
        Comando.AppendLine("From HistoricoProduto")
        Comando.AppendLine("WHERE    HistoricoProduto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' A history row counts when its end of change falls in the period. Unlike the 0200
        ' filters, Dt_FimAlteracao is compared as stored, without Convert(Date).
        Comando.AppendLine("         And HistoricoProduto.Dt_FimAlteracao Between  @DtInicio And @DtFinal")
        ' Company and product are both fixed by parameters, so the GROUP BY yields at most one
        ' row, and none when no change of that product ended in the period.
        Comando.AppendLine("         And HistoricoProduto.Cd_Produto = @CdProduto ")
        Comando.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        Comando.AppendLine("Cd_Produto")

        Return Comando.ToString
    End Function
End Class
