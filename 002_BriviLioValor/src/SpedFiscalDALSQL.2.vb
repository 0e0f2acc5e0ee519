' Builds, as text, one T-SQL batch that gathers product codes into the temporary table
' #ProdutoTemp and then returns the distinct units of measure of those products. The function
' appends the statements in a fixed order: recreate the temp table, insert codes from entry notes,
' fiscal coupons, exit notes, active Bico rows and Lmc rows, optionally insert codes with positive
' stock at one or two dates, and finally select units. The batch references @CdPessoaUsuaria,
' @DtInicio and @DtFinal, plus @DtEstoque or @DtInventarioApuracaoST when the matching date
' argument has a value, so whoever executes it must bind those parameters.
Partial Class SpedFiscalDALSQL

    ''' <summary>
    ''' Only reads NoTipoSped, and the two nullable dates only decide which SQL fragments are
    ''' appended. The result is one string, so all statements run in the same session and share
    ''' #ProdutoTemp.
    ''' </summary>
    Friend Shared Function _registroSped0190SQL(ByRef NoTipoSped As Integer, DtEstoque As Date?, DtInventarioApuracaoST As Date?) As String

        Dim sb As New System.Text.StringBuilder

        ' Dropping first lets the batch run again on a connection where an earlier run left
        ' #ProdutoTemp behind, instead of failing on CREATE TABLE.
        sb.AppendLine("If object_id('tempdb..#ProdutoTemp') is not NULL")
        sb.AppendLine("DROP TABLE #ProdutoTemp")

        ' The table has no key, so the same code can be inserted by several sources. DISTINCT in
        ' each insert only removes repeats within that source, and the final IN filter absorbs the
        ' rest.
        sb.AppendLine("CREATE TABLE #ProdutoTemp (Cd_Produto int Not NULL)")

        'Utilização de insert na tabela temporária para garantir a criação antes do BulkCopy
        sb.AppendLine("INSERT INTO #ProdutoTemp")

        ' Products on entry notes of this user whose delivery date falls inside the period.
        sb.AppendLine("SELECT  Distinct")
        sb.AppendLine("        A.Cd_ProdutoItem")
        sb.AppendLine("FROM    ItemNotaEntrada A")
        sb.AppendLine("        INNER JOIN NotaEntrada B On B.No_Entrada = a.No_Entrada")
        sb.AppendLine("        INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sb.AppendLine("                   And C.Cd_TipoNF = B.Cd_TipoNF")
        sb.AppendLine("        INNER JOIN Produto D ON D.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sb.AppendLine("                   And D.Cd_Produto = A.Cd_ProdutoItem")
        sb.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting to Date drops the time part, so a delivery late on @DtFinal still passes the
        ' inclusive BETWEEN.
        sb.AppendLine("        And Convert(Date, B.Dt_Entrega) Between @DtInicio And @DtFinal")
        ' Only NoTipoSped = 1 restricts the note types; any other value keeps entry notes of every
        ' type.
        If NoTipoSped = 1 Then    ' Sped Fiscal
            sb.AppendLine(" And C.Cd_TipoNF In (1, 3, 6, 21, 22, 103)")
        End If

        'Utilização de insert na tabela temporária para garantir a criação antes do BulkCopy
        sb.AppendLine("INSERT INTO #ProdutoTemp")

        ' Products sold on fiscal coupons in the period. The coupon is matched on all four shared
        ' columns, and deleted items or coupons (Ic_Excluido = 1) and products outside types 1, 3
        ' and 103 are left out.
        sb.AppendLine("Select Distinct")
        sb.AppendLine("       A.Cd_Produto")
        sb.AppendLine("From   ItemCupomFiscal A")
        sb.AppendLine("       INNER JOIN CupomFiscal B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sb.AppendLine("             And B.No_Impressora = A.No_Impressora")
        sb.AppendLine("             And B.No_CupomFiscal = A.No_CupomFiscal")
        sb.AppendLine("             And B.Dt_Emissao = A.Dt_Emissao")
        sb.AppendLine("       INNER JOIN Produto C On C.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sb.AppendLine("             And C.Cd_Produto = A.Cd_Produto")
        sb.AppendLine("WHERE  B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sb.AppendLine("       And B.Dt_Movimento Between @DtInicio And @DtFinal")
        sb.AppendLine("       And A.Ic_Excluido = 0")
        sb.AppendLine("       And B.Ic_Excluido = 0")
        sb.AppendLine("       And C.No_Tipo In (1, 3, 103)")
        sb.AppendLine("")

        'Utilização de insert na tabela temporária para garantir a criação antes do BulkCopy
        sb.AppendLine("INSERT INTO #ProdutoTemp")

        ' Products on exit notes issued in the period, leaving out status values 2, 3 and 5.
        sb.AppendLine("SELECT  Distinct")
        sb.AppendLine("        A.Cd_Produto")
        sb.AppendLine("From ItemNotaSaida A")
        sb.AppendLine("        INNER JOIN NotaSaida B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sb.AppendLine("                   And B.Cd_TipoNF = A.Cd_TipoNF")
        sb.AppendLine("                   And B.No_Nota = A.No_Nota")
        sb.AppendLine("        INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
        sb.AppendLine("                   And C.Cd_TipoNF = B.Cd_TipoNF")
        sb.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sb.AppendLine("        And Convert(Date,B.Dt_Emissao) Between @DtInicio and @DtFinal")
        sb.AppendLine("        And B.No_StatusNFe Not In (2,3, 5)")
        ' A model '55' note only counts when its Cd_Operacao is 91; notes of any other model pass
        ' this test.
        sb.AppendLine("        And (C.Ds_ModeloNF <> '55'")
        sb.AppendLine("             Or B.Cd_Operacao = 91)")
        ' Model '65' notes are kept only when DtInventarioApuracaoST has a value; with Nothing
        ' they are excluded.
        If DtInventarioApuracaoST Is Nothing Then
            sb.AppendLine("        And C.Ds_ModeloNF <> '65'")
        End If
        sb.AppendLine("")

        'Utilização de insert na tabela temporária para garantir a criação antes do BulkCopy
        sb.AppendLine("INSERT INTO #ProdutoTemp")

        ' Active Bico rows have no date filter, so their products are included whatever the
        ' period.
        sb.AppendLine("SELECT Distinct")
        sb.AppendLine("       Bico.Cd_Produto")
        sb.AppendLine("From   Bico")
        sb.AppendLine("WHERE  Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sb.AppendLine("       And Bico.Ic_Ativo = 1")
        sb.AppendLine("")

        'Utilização de insert na tabela temporária para garantir a criação antes do BulkCopy
        sb.AppendLine("INSERT INTO #ProdutoTemp")

        ' Products with Lmc rows dated inside the period.
        sb.AppendLine("SELECT Distinct")
        sb.AppendLine("Cd_Produto")
        sb.AppendLine("FROM   Lmc")
        sb.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sb.AppendLine("       And Lmc.Dt_Lmc Between @DtInicio and @DtFinal")

        ' With DtEstoque set, products holding stock at that date are also added.
        If DtEstoque IsNot Nothing Then

            sb.AppendLine("If object_id('tempdb..#CalculoEstoque') is not NULL")
            sb.AppendLine("DROP TABLE #CalculoEstoque")

            sb.AppendLine("SELECT GrupoProduto.Nm_GrupoProduto, ")
            sb.AppendLine("       Produto.Cd_PessoaUsuaria, ")
            sb.AppendLine("       Produto.Cd_Produto, ")
            sb.AppendLine("       Produto.Nm_Produto, ")
            sb.AppendLine("       (SELECT Top 1 ")
            sb.AppendLine("               Cd_CodBarras ")
            sb.AppendLine("        From    EAN13 ")
            sb.AppendLine("        WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
            sb.AppendLine("                        And EAN13.Cd_Produto = Produto.Cd_Produto) As CdCodBarras,")
            ' Takes the final quantity of the latest Estoque row on or before @DtEstoque. A
            ' product with no such row gets 0 through IsNull and so fails the Qt_Estoque > 0 test
            ' below.
            sb.AppendLine("       IsNull((SELECT   TOP 1")
            sb.AppendLine("               Estoque.Qt_EstoqueFinal")
            sb.AppendLine("               From Estoque")
            sb.AppendLine("               WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            sb.AppendLine("                        And Estoque.Cd_Produto = Produto.Cd_Produto")
            sb.AppendLine("                        And Estoque.Dt_Movimento <=  @DtEstoque")
            sb.AppendLine("               ORDER BY Dt_Movimento Desc),0) As Qt_Estoque,")
            sb.AppendLine("       IsNull((SELECT   TOP 1")
            sb.AppendLine("                        Estoque.Vl_CustoMedioFinal")
            sb.AppendLine("               From Estoque")
            sb.AppendLine("               WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            sb.AppendLine("                        And Estoque.Cd_Produto = Produto.Cd_Produto")
            sb.AppendLine("                        And Estoque.Dt_Movimento <=  @DtEstoque")
            sb.AppendLine("               ORDER BY Dt_Movimento Desc),0) As Vl_CustoMedio")
            sb.AppendLine("INTO   #CalculoEstoque")
            sb.AppendLine("From   Produto")
            sb.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sb.AppendLine("       WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            ' Only products of types 1 and 4 of this user are evaluated.
            sb.AppendLine("                And Produto.No_Tipo In (1, 4)")
            sb.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
            sb.AppendLine("         Produto.Nm_Produto")

            'Utilização de insert na tabela temporária para garantir a criação antes do BulkCopy
            sb.AppendLine("INSERT INTO #ProdutoTemp")

            ' Only codes with a positive quantity go into #ProdutoTemp; zero or negative stock is
            ' skipped.
            sb.AppendLine("SELECT   Cd_Produto")
            sb.AppendLine("FROM     #CalculoEstoque")
            sb.AppendLine("where    Qt_Estoque > 0")

            ' Local temp tables are stored in tempdb under a longer, suffixed name, so the
            ' existence check matches the name with LIKE.
            sb.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#CalculoEstoque%')")
            sb.AppendLine("DROP TABLE #CalculoEstoque")

        End If

        ' With DtInventarioApuracaoST set, the same stock calculation runs at that date, limited
        ' to products whose No_SitTributaria is '060'.
        If DtInventarioApuracaoST IsNot Nothing Then

            ' The # prefix makes this a local temporary table, visible only to this connection.
            sb.AppendLine("If object_id('tempdb..#CalculoEstApuracaoST') is not NULL")
            sb.AppendLine("DROP TABLE #CalculoEstApuracaoST")

            sb.AppendLine("SELECT GrupoProduto.Nm_GrupoProduto, ")
            sb.AppendLine("       Produto.Cd_PessoaUsuaria, ")
            sb.AppendLine("       Produto.Cd_Produto, ")
            sb.AppendLine("       Produto.Nm_Produto, ")
            sb.AppendLine("       (SELECT Top 1 ")
            sb.AppendLine("               Cd_CodBarras ")
            sb.AppendLine("        From    EAN13 ")
            sb.AppendLine("        WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
            sb.AppendLine("                        And EAN13.Cd_Produto = Produto.Cd_Produto) As CdCodBarras,")
            sb.AppendLine("       IsNull((SELECT   TOP 1")
            sb.AppendLine("               Estoque.Qt_EstoqueFinal")
            sb.AppendLine("               From Estoque")
            sb.AppendLine("               WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            sb.AppendLine("                        And Estoque.Cd_Produto = Produto.Cd_Produto")
            ' Both subqueries use the same date and the same descending order, so quantity and
            ' average cost come from the same latest movement date.
            sb.AppendLine("                        And Estoque.Dt_Movimento <=  @DtInventarioApuracaoST")
            sb.AppendLine("               ORDER BY Dt_Movimento Desc),0) As Qt_Estoque,")
            sb.AppendLine("       IsNull((SELECT   TOP 1")
            sb.AppendLine("                        Estoque.Vl_CustoMedioFinal")
            sb.AppendLine("               From Estoque")
            sb.AppendLine("               WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
            sb.AppendLine("                        And Estoque.Cd_Produto = Produto.Cd_Produto")
            sb.AppendLine("                        And Estoque.Dt_Movimento <=  @DtInventarioApuracaoST")
            sb.AppendLine("               ORDER BY Dt_Movimento Desc),0) As Vl_CustoMedio")
            sb.AppendLine("INTO   #CalculoEstApuracaoST")
            sb.AppendLine("From   Produto")
            sb.AppendLine("       INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
            sb.AppendLine("       WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            sb.AppendLine("                And Produto.No_Tipo In (1, 4)")
            sb.AppendLine("                And No_SitTributaria = '060'")
            sb.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
            sb.AppendLine("         Produto.Nm_Produto")

            'Utilização de insert na tabela temporária para garantir a criação antes do BulkCopy
            sb.AppendLine("INSERT INTO #ProdutoTemp")

            sb.AppendLine("SELECT   Cd_Produto")
            sb.AppendLine("FROM     #CalculoEstApuracaoST")
            ' A product needs a positive quantity and a positive stock value after rounding to two
            ' decimals; for example Qt_Estoque 0.001 with Vl_CustoMedio 1.00 gives 0.001, which
            ' rounds to 0.00 and is excluded.
            sb.AppendLine("WHERE    (Qt_Estoque > 0 And Round(Qt_Estoque * Vl_CustoMedio,2) > 0)")

            ' Dropping here keeps the session from holding the intermediate table after the batch
            ' ends.
            sb.AppendLine("If object_id('tempdb..#CalculoEstApuracaoST') is not NULL")
            sb.AppendLine("DROP TABLE #CalculoEstApuracaoST")

        End If
        ' This is the only statement in the batch that returns rows: one row per unit code
        ' (trailing spaces trimmed) and description used by any collected product.
        sb.AppendLine("SELECT Distinct")
        sb.AppendLine("       RTrim(A.Cd_Unidade) As CdUnidade,")
        sb.AppendLine("       A.Ds_UnidadeMedida As DsUnidadeMedida")
        sb.AppendLine("From   Unidade A")
        ' Unidade is joined by Cd_Unidade alone; the user filter applies to Produto, and DISTINCT
        ' merges units shared by several products.
        sb.AppendLine("       INNER JOIN Produto B On B.Cd_Unidade = A.Cd_Unidade")
        sb.AppendLine("WHERE  B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sb.AppendLine("       And B.Cd_Produto In (Select  Cd_Produto")
        sb.AppendLine("                            FROM   #ProdutoTemp)")

        ' Only the SQL text is returned; executing it and binding its parameters happen elsewhere.
        Return sb.ToString

    End Function

End Class
