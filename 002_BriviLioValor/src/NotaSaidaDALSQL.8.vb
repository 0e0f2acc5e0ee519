' Builds the text of one T-SQL batch that works out how many loyalty points a single sales invoice
' earns, for a caller to run with @CdPessoaUsuaria, @CdTipoNF and @NoNota bound. The batch creates
' #Pontos and fills it with eighteen INSERT ... SELECT blocks, one for each pair of rule audience
' 1 to 6 and product scope 1 to 3. Each block adds at most one points row per matched product. It
' then removes NULL rows, reduces #Pontos to one value per product in #PontoPorProduto, returns
' the grand total as its only result row, and drops both tables. Each step reads what the steps
' before it left in the temp tables, so the appended statements must keep their order.
Imports System.Text

Partial Class NotaSaidaDALSQL

    ''' <summary>
    ''' Friend and Shared, so code in the same assembly calls it on the class without an instance.
    ''' The temp tables it creates are visible only to the session that created them. Running the
    ''' whole string as one command keeps every statement in that session.
    ''' </summary>
    Friend Shared Function _obterQuantidadePontosFidelidadeSQL() As String
        ' AppendLine ends every piece with a line break. The trailing -- remarks inside several
        ' SQL lines, such as the audience labels after the No_PublicoAlvo filters, rely on that
        ' break. Without it, a remark would turn everything appended after it into comment text,
        ' up to the next break.
        Dim sql As New StringBuilder

        ' SELECT ... INTO further down creates #PontoPorProduto and fails if it already exists. A
        ' run on the same connection that stopped before its closing drops would leave the table
        ' behind, so it is dropped first.
        sql.AppendLine("If object_id('tempdb..#PontoPorProduto') is not null")
        ' object_id with the tempdb.. prefix resolves the current session's own #PontoPorProduto.
        ' The check and drop therefore act only on a table left by this connection.
        sql.AppendLine("DROP TABLE #PontoPorProduto")


        ' The empty lines only separate statements in the generated text, and the server ignores
        ' them. None of the statements in this batch needs a terminating semicolon to be parsed.
        sql.AppendLine("")
        ' Create Table fails if #Pontos is left over from an earlier run on the same connection,
        ' so it is dropped before being rebuilt.
        sql.AppendLine("If object_id('tempdb..#Pontos') is not null")
        ' #PontoPorProduto is filled by SELECT INTO and keeps no link to #Pontos, so these two
        ' drop checks could run in either order.
        sql.AppendLine("DROP TABLE #Pontos")

        sql.AppendLine("")
        ' This table holds one row per product per insert block that matched. Because Qt_Pontos is
        ' Numeric(12,2), points are rounded to 2 decimals on insert even when a rule keeps more
        ' decimal places. A sum with more than 10 integer digits makes the insert fail.
        sql.AppendLine("Create Table #Pontos (")
        ' No_PreValencia is the weight that the reduction step orders by when it picks one row per
        ' product. NOT NULL means every block must supply a value, and each one writes the literal
        ' 1.
        sql.AppendLine("         No_PreValencia int NOT NULL, ")
        ' Cd_Produto repeats once for each block that matched the product, so it is not a key
        ' here. Duplicates are expected and are resolved when #PontoPorProduto is built.
        sql.AppendLine("         Cd_Produto INT NOT NULL,")
        ' NULL is allowed so that a block whose Sum comes out NULL can still insert its row. A NOT
        ' NULL column would make that INSERT, and with it the batch, fail.
        sql.AppendLine("         Qt_Pontos Numeric(12,2) NULL)")

        sql.AppendLine("")
        sql.AppendLine("DELETE")
        sql.AppendLine("FROM     #Pontos")


        sql.AppendLine("")
        ' Audience 1: the rule is matched only by Cd_PessoaUsuaria. Every rule of that user with
        ' No_PublicoAlvo 1 applies to every qualifying invoice. The following blocks repeat one
        ' shape for each audience and scope pair. Only the joins that tie the rule to the invoice,
        ' and the two code filters, differ between them.
        sql.AppendLine("--------------------------------------------------------- 1 = TODAS AS VENDAS  --------------------------------------------------------------------------------------")
        ' The insert gives no column list, so the three selected values land by position as
        ' No_PreValencia, Cd_Produto and Qt_Pontos. Reordering the Create Table columns or any
        ' block's select list would put values in the wrong columns or fail the conversion. This
        ' holds for all eighteen inserts.
        sql.AppendLine("INSERT INTO #Pontos")
        ' Every block tags its rows with 1. The per-product step at the end keeps the row with the
        ' highest No_PreValencia, so a block given a larger value would override the others for
        ' the products it covers.
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        ' The product comes from the invoice line, not from the rule row. Scope 2 and scope 3
        ' matches therefore still record the product actually sold, which lets rows from different
        ' blocks meet on the same Cd_Produto later.
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        ' Sum adds the points of every invoice line of the product and every matching rule row
        ' joined to it. Within one block, several rules for the same product are added together.
        ' NULL terms are skipped by Sum, and the sum is NULL only when every term is NULL.
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' Reference type 1 is points per unit. The quantity is widened to Decimal(18,10) so that
        ' its decimals survive the multiply. A quantity with more than 8 integer digits fails that
        ' conversion. Round's third argument, 1, truncates instead of rounding. Example: 3 units ×
        ' 1.5 points = 4.5, which becomes 4 with 0 decimal places.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        ' Reference type 2 is points per money value. The line value is first rounded normally to
        ' 2 decimals, then multiplied by the points and truncated to the rule's decimal places.
        ' Example: 3 × 10.333 = 30.999, which rounds to 31.00. Then 31.00 × 0.1 = 3.1, which
        ' truncates to 3 with 0 decimal places. A NULL decimal-places value makes the term NULL.
        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        ' Any other reference type adds 0 points but still produces a row for the product.
        sql.AppendLine("                  Else 0")
        ' The alias only names the summed value. The INSERT ignores it and places the value by
        ' position.
        sql.AppendLine("             End) As Qt_Pontos")
        ' NotaSaida is the invoice header. The WHERE filters on it narrow each block to the single
        ' invoice named by the parameters, and then to the allowed statuses.
        sql.AppendLine("FROM     NotaSaida")
        ' Lines are tied to the header by the three-part key of user code, invoice type and
        ' invoice number. An invoice with no lines yields no rows in any block, so the returned
        ' total is 0.
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' Only the user code ties the rule to the invoice here, so each audience 1 rule joins to
        ' every line of the invoice.
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        ' A rule's product rows are tied to it by the user code and the rule code together, so
        ' rows of one rule do not mix with another rule's rows of the same user.
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        ' Scope 1: the rule row names the exact product, so only lines of that product match it.
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' The three parameters pin a single invoice. The caller has to bind all three, because the
        ' server rejects the batch if a variable it uses is not declared.
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        ' Only invoices whose No_StatusNFe is 0, 1 or 4 earn points. Any other status yields no
        ' rows in any block, so the total is 0.
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        ' Each block accepts exactly one No_PublicoAlvo value, and the blocks cover only 1 to 6. A
        ' rule with any other audience value is matched by no block and earns nothing.
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 1 --Todas As vendas")
        ' No_Escopo sits on the rule product row, not on the rule itself. One rule can hold rows
        ' of different scopes, and each row is handled by its own block. Points from such rows for
        ' the same product therefore end up in separate #Pontos rows instead of one sum.
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 1 -- PRODUTO OU SERVIÇO A SER ESPECIFICADO")
        ' Grouping by product makes each block insert at most one row per product.
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 1, scope 2: the same shape as the block above, but the rule row names a product
        ' group. Example: a group rule of 2 points per unit, with lines of 3 and 1 units of two
        ' products in that group, inserts rows of 6 and 2 points.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' With 2 decimal places, 3 units at 1.255 points per unit make 3.765, which truncates to
        ' 3.76.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        ' Example with 1 decimal place: 2 units at 4.995 make 9.99 after the inner rounding. Then
        ' 9.99 × 0.15 = 1.4985, which truncates to 1.4.
        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' Produto is joined only to reach Cd_GrupoProduto. A line whose product has no Produto row
        ' for this user is dropped from the scope 2 blocks.
        sql.AppendLine("		 INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        ' The product row is looked up with the same user code as the invoice line, so product
        ' rows of other users are not used to find the group.
        sql.AppendLine("		            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        ' Scope 2: the rule row names a product group, and every line whose product belongs to
        ' that group matches it. A NULL group on either side never matches.
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 1 --Todas As vendas")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 2 -- TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO")
        ' Several products of one group each get their own row, because grouping is by the product
        ' and not by the group.
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 1, scope 3: every line of the invoice earns from each scope 3 rule row of an
        ' audience 1 rule. Example: one such row of type 2 with 0.05 points per money value, and
        ' lines worth 100.00 and 40.00, insert 5 and 2 points, one row per product.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' When a rule row's points are 0, the term is 0 and not NULL. The product still gets a row
        ' holding 0 points, and that row can later be the one picked for the product.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        ' The inner Round rounds halves away from zero: 0.5 units at 4.01 make 2.005, which
        ' becomes 2.01 before the points are applied.
        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' Scope 3 puts no product condition on the rule row, so each such rule row applies to
        ' every line of the invoice.
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        ' Nothing here compares the rule row's Cd_Produto or Cd_GrupoProduto, so whatever those
        ' columns hold on a scope 3 row has no effect on which lines match.
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 1 --Todas As vendas")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 3 -- TODOS OS PRODUTOS")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 2: the rule must carry the invoice's sale type. A NULL Cd_TipoVenda on either
        ' side matches nothing.
        sql.AppendLine("------------------------------------------------------------------------ 2 = TIPO DE VENDA -------------------------------------------------------------------")
        sql.AppendLine("")
        ' Audience 2, scope 1: the rule names the product and must carry the invoice's sale type.
        ' Example: an invoice of sale type 7 matches only rules whose Cd_TipoVenda is 7. A rule
        ' for type 8 adds nothing to it, even for the same product.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' A NULL quantity or NULL rule points make the term NULL for that line only. Other lines
        ' of the same product in this block still count.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        ' Vl_UnitVenda is read per invoice line. Two lines of the same product at different prices
        ' are each valued at their own price before being added together.
        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        ' The sale type condition is in the join, so with inner joins it filters exactly as it
        ' would in WHERE.
        sql.AppendLine("                                            And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        ' For audience 2, the rule's Cd_GrupoCliente and Cd_ClienteFidelidade are not read, so
        ' they do not narrow the match.
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  2 --TipoVenda")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 1 -- PRODUTO OU SERVIÇO A SER ESPECIFICADO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 2, scope 2: the rule needs the invoice's sale type and a product group that
        ' holds the line's product. Both conditions must hold for a line to earn from it.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 2 --TipoVenda")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 2 -- TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 2, scope 3: every line of an invoice whose sale type matches the rule earns.
        ' Example: 2.5 units at 1 point per unit give 2.5 with 1 decimal place, and 2 with 0
        ' decimal places.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' With 3 decimal places and 0.333 points per unit, 2 units give 0.666. The 2-decimal
        ' Qt_Pontos column of #Pontos then stores it as 0.67.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  2 --TipoVenda")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 3 -- TODOS OS PRODUTOS")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 3: the rule must carry the customer group of the invoice's customer.
        sql.AppendLine("--------------------------------------------------------------------------- 3 = GRUPO DE CLIENTE ------------------------------------------------------")
        ' Audience 3, scope 1: the rule names the product, and its customer group must equal the
        ' group of the invoice's customer.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' The decimal places come from the rule, not from the rule product row, so every product
        ' row of one rule is cut to the same number of places.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' The invoice's Cd_Pessoa must have a ClienteFidelidade row, or the invoice earns nothing
        ' from this audience. The join does not filter ClienteFidelidade by Cd_PessoaUsuaria.
        sql.AppendLine("         INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        ' This join comes after ClienteFidelidade because its ON clause reads
        ' ClienteFidelidade.Cd_GrupoCliente. An ON clause can refer only to tables joined before
        ' it, so moving ClienteFidelidade below this join would stop the batch from compiling.
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        ' The customer's group comes from ClienteFidelidade, not from the invoice. A NULL group
        ' matches no rule.
        sql.AppendLine("                                            And RegraProgramaFidelidade.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  3 --GRUPO DE CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 1 -- PRODUTO OU SERVIÇO A SER ESPECIFICADO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 3, scope 2: both the customer group and the product group must match. Example:
        ' a customer of group G buying P1 and P2, both in product group H, earns on both lines
        ' from a rule for G that has a row for H, with one #Pontos row per product.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa  ")
        ' Produto has to be joined before RegraProgramaFidelidadeProduto, whose ON clause reads
        ' Produto.Cd_GrupoProduto. The same ordering rule applies in every scope 2 block.
        sql.AppendLine("		 INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                            And RegraProgramaFidelidade.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 3 --GRUPO DE CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 2 -- TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 3, scope 3: every line earns when the customer's group matches the rule. Two
        ' such rules for the same group add up within this block. For example, 1 and 0.5 points
        ' per unit on 4 units give 4 + 2 = 6 for that product.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                            And RegraProgramaFidelidade.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  3 --GRUPO DE CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 3 -- TODOS OS PRODUTOS")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")


        sql.AppendLine("")
        ' Audience 4: the rule names the customer directly by Cd_ClienteFidelidade.
        sql.AppendLine("-------------------------------------------------------------------- 4 = Cliente --------------------------------------------------------------------------------")
        ' Audience 4, scope 1: the rule names both the customer and the product, so only that
        ' customer's lines of that product earn from it.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' Example with 0 decimal places: 7 units at 0.3 points per unit make 2.1, which truncates
        ' to 2.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' No ClienteFidelidade column is read in these blocks. The join only requires the customer
        ' to have a ClienteFidelidade row, and a customer without one earns nothing here, even
        ' when a rule names that customer.
        sql.AppendLine("         INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        ' The rule is matched against the invoice's Cd_Pessoa, so the customer code and the
        ' loyalty customer code must share the same values.
        sql.AppendLine("                                            And RegraProgramaFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  4 --CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 1 -- PRODUTO OU SERVIÇO A SER ESPECIFICADO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 4, scope 2: the rule names the customer and a product group. ClienteFidelidade
        ' is still joined, and its group plays no part in the match.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        ' ClienteFidelidade is joined before Produto here, but neither ON clause refers to the
        ' other, so their relative order does not change the rows produced.
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa  ")
        sql.AppendLine("		 INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                            And RegraProgramaFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 4 --CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 2 -- TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 4, scope 3: every line of the named customer's invoice earns. Example of type
        ' 2: 3 units at 9.99 make 29.97. With 0.1 points per money value and 1 decimal place,
        ' 2.997 truncates to 2.9, stored as 2.90.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                            And RegraProgramaFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  4 --CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 3 -- TODOS OS PRODUTOS")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 5: the rule must match both the invoice's sale type and the customer's group.
        sql.AppendLine("--------------------------------------------------------------------------------- 5  = TIPO DE VENDA E GRUPO CLIENTE ---------------------------------------------------")
        ' Audience 5, scope 1: sale type, customer group and product must all match for a line to
        ' earn from the rule.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        ' All joins are inner, so the sale type and customer group conditions filter the same way
        ' here as they would in the rule's own join.
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                                                  And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("                                                  And RegraProgramaFidelidade.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  5 --TIPO DE VENDA E GRUPO CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 1 -- PRODUTO OU SERVIÇO A SER ESPECIFICADO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 5, scope 2: sale type, customer group and product group must all match. Failing
        ' any one of them leaves the line out of this block.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa  ")
        sql.AppendLine("		 INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 5 --TIPO DE VENDA E GRUPO CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 2 -- TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 5, scope 3: every line earns once the sale type and the customer group match
        ' the rule, whatever product it carries.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' A negative decimal-places value truncates to the left of the decimal point. For example,
        ' Round(1234.5, -2, 1) gives 1200.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_GrupoCliente = ClienteFidelidade.Cd_GrupoCliente")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  5 --TIPO DE VENDA E GRUPO CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 3 -- TODOS OS PRODUTOS")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        sql.AppendLine("")
        ' Audience 6: the rule must match both the invoice's sale type and the customer code. The
        ' customer also needs a ClienteFidelidade row.
        sql.AppendLine("----------------------------------------------------------------------------------- 6 = TIPO DE VENDA E CLIENTE ---------------------------------------------------")
        sql.AppendLine("")
        ' Audience 6, scope 1: sale type, customer code and product must all match for a line to
        ' earn from the rule.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        ' Truncation moves toward zero. A negative product such as -4.5 with 0 decimal places
        ' becomes -4, not -5.
        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        ' Both conditions must hold. A rule with the right customer but another sale type adds
        ' nothing.
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  6 -- TIPO DE VENDA E CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 1 -- PRODUTO OU SERVIÇO A SER ESPECIFICADO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 6, scope 2: the customer code and sale type are compared on the rule, while the
        ' product group is compared on the rule product row. All three must match.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa  ")
        sql.AppendLine("		 INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("		            And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo = 6 -- TIPO DE VENDA E CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 2 -- TODOS OS PRODUTOS/SERVIÇOS DE UM GRUPO")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")

        sql.AppendLine("")
        ' Audience 6, scope 3, the last insert: every line earns once the sale type and the
        ' customer code match the rule. A new audience or scope needs its own insert before the
        ' NULL cleanup below in order to be counted.
        sql.AppendLine("INSERT INTO #Pontos")
        sql.AppendLine("SELECT   1 As No_PreValencia,")
        sql.AppendLine("         ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("         Sum(Case No_TipoReferenciaPontuacao ")

        sql.AppendLine("                  When 1 Then Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  When 2 Then Round(Round(Convert(Decimal(18,10),ItemNotaSaida.Qt_Unidade) * ItemNotaSaida.Vl_UnitVenda,2) * RegraProgramaFidelidadeProduto.Qt_Pontos,RegraProgramaFidelidade.Qt_CasaDecimaisParaPontosFidelidade,1)")

        sql.AppendLine("                  Else 0")
        sql.AppendLine("             End) As Qt_Pontos")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("        INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("		 INNER JOIN ClienteFidelidade On ClienteFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa ")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidade ON RegraProgramaFidelidade.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_TipoVenda = NotaSaida.Cd_TipoVenda")
        sql.AppendLine("                                           And RegraProgramaFidelidade.Cd_ClienteFidelidade = NotaSaida.Cd_Pessoa")
        sql.AppendLine("         INNER JOIN RegraProgramaFidelidadeProduto ON RegraProgramaFidelidadeProduto.Cd_PessoaUsuaria = RegraProgramaFidelidade.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RegraProgramaFidelidadeProduto.Cd_RegraProgramaFidelidade = RegraProgramaFidelidade.Cd_RegraProgramaFidelidade")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And NotaSaida.No_StatusNFe In (0, 1, 4)")
        sql.AppendLine("         And RegraProgramaFidelidade.No_PublicoAlvo =  6 -- TIPO DE VENDA E CLIENTE")
        sql.AppendLine("		 And RegraProgramaFidelidadeProduto.No_Escopo = 3 -- TODOS OS PRODUTOS")
        sql.AppendLine("GROUP BY ItemNotaSaida.Cd_Produto")
        ' A block leaves NULL points for a product when every term of its sum was NULL. Removing
        ' those rows keeps them from being picked as that product's value in the next step.
        sql.AppendLine("DELETE   #Pontos")
        sql.AppendLine("FROM     #Pontos")
        sql.AppendLine("WHERE    Qt_Pontos Is NULL")

        sql.AppendLine("")
        ' This collapses #Pontos to one value per product. Points from different blocks for the
        ' same product are not added. A single row's value is kept.
        sql.AppendLine("Select   Cd_Produto,")
        ' Every row carries No_PreValencia 1, so the ORDER BY ranks the rows of one product as
        ' equal. The statement does not fix which of them TOP 1 returns.
        sql.AppendLine("         IsNull((Select   TOP 1")
        sql.AppendLine("                          #Pontos2.Qt_Pontos")
        sql.AppendLine("                 FROM     #Pontos As #Pontos2")
        ' The correlated condition ties the subquery to the product of the current group. Without
        ' it, every product would receive the same single value.
        sql.AppendLine("                 WHERE    #Pontos2.Cd_Produto = #Pontos.Cd_Produto")
        ' The product comes from #Pontos itself, so the subquery always finds a row, and NULLs
        ' were already removed. IsNull only guards against a NULL slipping through.
        sql.AppendLine("                 ORDER BY #Pontos2.No_PreValencia Desc),0) As Qt_Pontos")
        ' SELECT INTO creates #PontoPorProduto here, which is why it must not exist when the batch
        ' starts.
        sql.AppendLine("INTO     #PontoPorProduto")
        sql.AppendLine("FROM     #Pontos")
        ' Grouping by Cd_Produto gives #PontoPorProduto exactly one row per product, so the final
        ' Sum counts each product once.
        sql.AppendLine("GROUP BY Cd_Produto")

        sql.AppendLine("")
        ' This is the only statement that returns rows, so the caller reads the total from it. Sum
        ' over an empty table is NULL, and IsNull turns that into 0 when nothing matched.
        sql.AppendLine("Select   IsNull(Sum(Qt_Pontos),0) As Qt_Pontos")
        ' Example: #PontoPorProduto holding 10.00 and 3.50 returns one row with 13.50.
        sql.AppendLine("FROM     #PontoPorProduto")

        sql.AppendLine("")
        ' Temporary tables last as long as the connection. Dropping them here lets the same
        ' connection run the batch again without relying on the drops at the top.
        sql.AppendLine("If object_id('tempdb..#PontoPorProduto') is not null")
        sql.AppendLine("DROP TABLE #PontoPorProduto")

        sql.AppendLine("If object_id('tempdb..#Pontos') is not null")
        ' These drops come after the SELECT of the total, so the result row has already been
        ' produced when the tables are removed.
        sql.AppendLine("DROP TABLE #Pontos")

        ' The text is rebuilt on every call and holds no state. Running it and binding the three
        ' parameters are left to the caller.
        Return sql.ToString()
    End Function

End Class
