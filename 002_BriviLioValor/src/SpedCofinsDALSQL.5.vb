' Builds SQL Server query text for SPED block 0 records 0175, 0190, 0200 and 0205 and returns it
' as strings with named parameters, which callers must bind before running; no method here opens a
' connection or runs anything. The record 0190 and 0200 batches follow one pattern. First they
' fill a temporary #ProdutoTemp table with product codes taken from some of these sources: entry
' notes, fiscal coupons, exit notes, pumps, LMC and, when an inventory date is given, stock on
' hand. Then they select units or product rows whose codes appear in that table. Method arguments
' only add or swap WHERE clauses and optional blocks, while every query is limited to one company
' or person and a period bounded by date parameters.
Imports System.Text

Partial Class SpedCofinsDALSQL

#Region " Bloco 0 "

#Region " Registro 0175 "

   Friend Shared Function _registroSped0175SQL() As String

      Dim strSQL As New StringBuilder

      strSQL.AppendLine("")
      strSQL.AppendLine("SELECT   A.*,")
      strSQL.AppendLine("         G.No_TipoPessoa,")
      ' Cd_CgcCpf holds either kind of id, and the two CASEs route it by person type: type 2 fills
      ' Cd_Cnpj and leaves Cd_Cpf as '', types 1 and 3 fill Cd_Cpf and leave Cd_Cnpj as '', and
      ' any other type gives '' in both.
      strSQL.AppendLine("         Case G.No_TipoPessoa")
      strSQL.AppendLine("              When 2 Then A.Cd_CgcCpf")
      strSQL.AppendLine("              Else ''")
      strSQL.AppendLine("         End As Cd_Cnpj,")
      strSQL.AppendLine("         Case G.No_TipoPessoa")
      strSQL.AppendLine("              When 1 Then A.Cd_CgcCpf")
      strSQL.AppendLine("              When 3 Then A.Cd_CgcCpf")
      strSQL.AppendLine("              Else ''")
      strSQL.AppendLine("         End As Cd_Cpf,")
      ' State registration is emitted only for types 2 and 3, with the literal 'ISENTO' replaced
      ' by ''; every other type gives ''. Example: type 3 with Cd_IEstRg 'ISENTO' gives '', and
      ' type 1 gives '' whatever the column holds.
      strSQL.AppendLine("         Case G.No_TipoPessoa")
      strSQL.AppendLine("              When 2 Then")
      strSQL.AppendLine("                     Case IsNull(A.Cd_IEstRg,'')")
      strSQL.AppendLine("                          When 'ISENTO' Then ''")
      strSQL.AppendLine("                          Else A.Cd_IEstRg")
      strSQL.AppendLine("                     End")
      strSQL.AppendLine("              When 3 Then")
      strSQL.AppendLine("                     Case IsNull(A.Cd_IEstRg,'')")
      strSQL.AppendLine("                          When 'ISENTO' Then ''")
      strSQL.AppendLine("                          Else A.Cd_IEstRg")
      strSQL.AppendLine("                     End")
      strSQL.AppendLine("              Else ''")
      strSQL.AppendLine("         End As Cd_IEst2,")
      ' Cd_CidadeIBGE comes through a LEFT JOIN, so it is NULL when A.Cd_Cidade has no Cidade row.
      strSQL.AppendLine("         B.Cd_CidadeIBGE,")
      ' Each part is wrapped in IsNull before RTrim because + on a NULL string yields NULL in SQL
      ' Server. The single space is always inserted, so a row with no street type gives a leading
      ' space before the street name.
      strSQL.AppendLine("         RTrim(IsNull(E.Ds_AbreviadoTipoLogradouro,'')) + ' ' + RTrim(IsNull(A.Nm_Logradouro,'')) As Ds_Endereco,")
      ' A missing or zero house number is reported as 'S/N', and any other number is cast to text
      ' (125 becomes '125'), so the column is always a string.
      strSQL.AppendLine("         Case IsNull(A.No_Imovel, 0)")
      strSQL.AppendLine("              When 0 Then 'S/N'")
      strSQL.AppendLine("              Else CAST(A.No_Imovel As Varchar)")
      strSQL.AppendLine("         End As No_Imovel2,")
      strSQL.AppendLine("         IsNull(A.Ds_Complemento,'') As Ds_Complemento2,")
      strSQL.AppendLine("         IsNull(F.Nm_Bairro,'') As Nm_Bairro")
      strSQL.AppendLine("FROM     HistoricoPessoa A")
      strSQL.AppendLine("         LEFT JOIN Cidade B On B.Cd_Cidade = A.Cd_Cidade")
      strSQL.AppendLine("         LEFT JOIN UF As C On C.Cd_UF = A.Cd_UF")
      strSQL.AppendLine("         LEFT JOIN TipoLogradouro As E On E.Cd_TipoLogradouro = A.Cd_TipoLogradouro")
      strSQL.AppendLine("         LEFT JOIN Bairro as F On F.Cd_Bairro = A.Cd_Bairro")
      strSQL.AppendLine("         INNER JOIN Pessoa G On G.Cd_Pessoa = A.Cd_Pessoa")
      ' Rows are picked by change date only, so a person changed several times in the period
      ' returns several rows, and an unchanged person returns none.
      strSQL.AppendLine("WHERE    A.Cd_Pessoa = @CdPessoa")
      strSQL.AppendLine("         And A.Dt_Alteracao Between @DtInicio And @DtFinal")

      Return strSQL.ToString()

   End Function

#End Region

#Region " Registro 0190 "

   Friend Shared Function _registroSped0190SQL(ByRef NoTipoSped As Integer, ByVal DtInventarioEstoque As Date?) As String

      Dim strSQL As New StringBuilder

      strSQL.AppendLine("")
      ' Dropping a leftover #ProdutoTemp first lets the batch run again on a session where an
      ' earlier run left the table, which would otherwise make CREATE TABLE fail.
      strSQL.AppendLine("If object_id('tempdb..#ProdutoTemp') is not NULL")
      strSQL.AppendLine("DROP TABLE #ProdutoTemp")
      strSQL.AppendLine("")
      strSQL.AppendLine("CREATE TABLE #ProdutoTemp (Cd_Produto int Not NULL)")
      strSQL.AppendLine("")
      ' DISTINCT works only within each INSERT, so a product moved in several sources lands in
      ' #ProdutoTemp more than once. The final IN test makes those duplicates harmless.
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        A.Cd_ProdutoItem")
      strSQL.AppendLine("FROM    ItemNotaEntrada A")
      strSQL.AppendLine("        INNER JOIN NotaEntrada B On B.No_Entrada = a.No_Entrada")
      strSQL.AppendLine("        INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And C.Cd_TipoNF = B.Cd_TipoNF")
      ' Joining Produto on both company and code keeps only items that exist as products of the
      ' same company.
      strSQL.AppendLine("        INNER JOIN Produto D ON D.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And D.Cd_Produto = A.Cd_ProdutoItem")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("        And B.Dt_Entrega Between @DtInicio And @DtFinal")
      ' With NoTipoSped 1, only entry notes of types 1, 3 and 103 count; any other value leaves
      ' every entry type in, so NoTipoSped 2 with a type 50 note includes that note's items.
      If NoTipoSped = 1 Then
         strSQL.AppendLine(" And C.Cd_TipoNF In (1, 3, 103)")
      End If

      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("Select  Distinct")
      strSQL.AppendLine("        A.Cd_Produto")
      strSQL.AppendLine("From    ItemCupomFiscal A")
      ' The coupon header is matched on all four key columns, and both item and header must have
      ' Ic_Excluido 0, so an excluded coupon or an excluded item adds no product.
      strSQL.AppendLine("        INNER JOIN CupomFiscal B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And B.No_Impressora = A.No_Impressora")
      strSQL.AppendLine("                   And B.No_CupomFiscal = A.No_CupomFiscal")
      strSQL.AppendLine("                   And B.Dt_Emissao = A.Dt_Emissao")
      strSQL.AppendLine("INNER JOIN Produto C On C.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And C.Cd_Produto = A.Cd_Produto")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("        And B.Dt_Movimento Between @DtInicio And @DtFinal")
      strSQL.AppendLine("        And A.Ic_Excluido = 0")
      strSQL.AppendLine("        And B.Ic_Excluido = 0")
      ' Coupon products count only when their No_Tipo is 1, 3 or 103, whatever NoTipoSped holds.
      strSQL.AppendLine("        And C.No_Tipo In (1, 3, 103)")
      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        A.Cd_Produto")
      strSQL.AppendLine("From ItemNotaSaida A")
      strSQL.AppendLine("        INNER JOIN NotaSaida B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And B.Cd_TipoNF = A.Cd_TipoNF")
      strSQL.AppendLine("                   And B.No_Nota = A.No_Nota")
      strSQL.AppendLine("INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And C.Cd_TipoNF = B.Cd_TipoNF")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      ' Convert(Date, ...) drops the time of Dt_Emissao, so a note issued late on the @DtFinal day
      ' still falls inside Between when the bounds are plain dates.
      strSQL.AppendLine("        And Convert(Date,B.Dt_Emissao) Between @DtInicio and @DtFinal")
      ' Notes with No_StatusNFe 2 or 5 are left out, and a note counts unless it is both model
      ' '55' and operation 10. For example, a model '55' note with operation 10 is skipped, while
      ' the same operation on a model '65' note is kept.
      strSQL.AppendLine(" And B.No_StatusNFe Not In (2, 5)")
      strSQL.AppendLine("        And (C.Ds_ModeloNF <> '55'")
      strSQL.AppendLine("             Or B.Cd_Operacao <> 10)")
      strSQL.AppendLine("")
      ' Every product linked to a pump of the company is added with no date filter, so these codes
      ' appear whatever the period.
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("Bico.Cd_Produto")
      strSQL.AppendLine("From Bico")
      strSQL.AppendLine("WHERE   Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")

      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT Distinct")
      strSQL.AppendLine("Cd_Produto")
      strSQL.AppendLine("FROM   Lmc")
      strSQL.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("       And Lmc.Dt_Lmc Between @DtInicio and @DtFinal")

      ' The inventory block is emitted only when a date is given, and only then must the caller
      ' bind @DtInventarioEstoque.
      If DtInventarioEstoque IsNot Nothing Then

         strSQL.AppendLine("")
         strSQL.AppendLine("If object_id('tempdb..#CalculoEstoque') is not NULL")
         strSQL.AppendLine("DROP TABLE #CalculoEstoque")
         strSQL.AppendLine("")
         strSQL.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto, ")
         strSQL.AppendLine("Produto.Cd_PessoaUsuaria, ")
         strSQL.AppendLine("Produto.Cd_Produto, ")
         strSQL.AppendLine("Produto.Nm_Produto, ")
         strSQL.AppendLine("(SELECT Top 1 ")
         strSQL.AppendLine("Cd_CodBarras ")
         strSQL.AppendLine("From EAN13 ")
         strSQL.AppendLine("WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
         strSQL.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As CdCodBarras,")
         ' Stock quantity and cost come from the product's latest Estoque row dated on or before
         ' @DtInventarioEstoque, chosen by TOP 1 with a descending Dt_Movimento sort. When no such
         ' row exists, IsNull makes both 0.
         strSQL.AppendLine("IsNull((SELECT   TOP 1")
         strSQL.AppendLine("Estoque.Qt_EstoqueFinal")
         strSQL.AppendLine("From Estoque")
         strSQL.AppendLine("WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
         strSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
         strSQL.AppendLine("                          And Estoque.Dt_Movimento <=  @DtInventarioEstoque")
         strSQL.AppendLine("ORDER BY Dt_Movimento Desc),0) As Qt_Estoque,")
         strSQL.AppendLine("IsNull((SELECT   TOP 1")
         strSQL.AppendLine("Estoque.Vl_CustoMedioFinal")
         strSQL.AppendLine("From Estoque")
         strSQL.AppendLine("WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
         strSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
         strSQL.AppendLine("                          And Estoque.Dt_Movimento <=  @DtInventarioEstoque")
         strSQL.AppendLine("ORDER BY Dt_Movimento Desc),0) As Vl_CustoMedio")
         strSQL.AppendLine("INTO     #CalculoEstoque")
         strSQL.AppendLine("From Produto")
         strSQL.AppendLine("INNER JOIN GrupoProduto On GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
         strSQL.AppendLine("WHERE    Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
         ' Only products with No_Tipo 1 or 4 are measured, so other types never enter #ProdutoTemp
         ' through this path.
         strSQL.AppendLine("         And Produto.No_Tipo In (1, 4)")
         strSQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
         strSQL.AppendLine("Produto.Nm_Produto")
         strSQL.AppendLine("")
         ' Worked example: with a movement on the 5th leaving stock 10, one on the 20th leaving 0,
         ' and an inventory date of the 25th, the row from the 20th wins. Qt_Estoque is then 0 and
         ' the product is not added.
         strSQL.AppendLine("INSERT INTO #ProdutoTemp")
         strSQL.AppendLine("SELECT   Cd_Produto")
         strSQL.AppendLine("FROM     #CalculoEstoque")
         strSQL.AppendLine("where    Qt_Estoque > 0")
         strSQL.AppendLine("")
         ' Temporary table names in tempdb carry a padded suffix, so this test matches by prefix
         ' with LIKE rather than by exact name before dropping #CalculoEstoque.
         strSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#CalculoEstoque%')")
         strSQL.AppendLine("DROP TABLE #CalculoEstoque")

      End If

      strSQL.AppendLine("")
      ' Output is one row per distinct trimmed unit code and description, limited to units used by
      ' the company's products that are listed in #ProdutoTemp.
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        RTrim(A.Cd_Unidade) As CdUnidade,")
      strSQL.AppendLine("A.Ds_UnidadeMedida As DsUnidadeMedida")
      strSQL.AppendLine("From Unidade A")
      strSQL.AppendLine("INNER JOIN Produto B On B.Cd_Unidade = A.Cd_Unidade")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("        And B.Cd_Produto In (Select  Cd_Produto")
      strSQL.AppendLine("FROM    #ProdutoTemp)")

      Return strSQL.ToString()

   End Function

#End Region

#Region " Registro 0200 "

   Friend Shared Function _registroSped0200SQL(ByVal DtInventarioEstoque As Date?) As String

      Dim strSQL As New StringBuilder

      strSQL.AppendLine("")
      ' Clears a #ProdutoTemp left on the session so the CREATE TABLE below can succeed.
      strSQL.AppendLine("if object_id('tempdb..#ProdutoTemp') is not NULL")
      strSQL.AppendLine("DROP TABLE #ProdutoTemp")
      strSQL.AppendLine("")
      strSQL.AppendLine("CREATE TABLE #ProdutoTemp (Cd_Produto int NOT NULL)")
      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp                                                    ")
      strSQL.AppendLine("SELECT  Distinct                                                            ")
      strSQL.AppendLine("        A.Cd_ProdutoItem                                                    ")
      strSQL.AppendLine("FROM    ItemNotaEntrada A                                                   ")
      strSQL.AppendLine("        INNER JOIN NotaEntrada B On B.No_Entrada = a.No_Entrada             ")
      strSQL.AppendLine("        INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria      ")
      strSQL.AppendLine("                   And C.Cd_TipoNF = B.Cd_TipoNF                            ")
      strSQL.AppendLine("        INNER JOIN Produto D ON D.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria     ")
      strSQL.AppendLine("                   And D.Cd_Produto = A.Cd_ProdutoItem                      ")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria                               ")
      strSQL.AppendLine("        And B.Dt_Entrega Between @DtInicial and @DtFim                      ")
      ' Entry notes are limited to types 1, 3 and 103 unconditionally, since this method takes no
      ' type flag.
      strSQL.AppendLine("        And C.Cd_TipoNF in (1,3,103)                                        ")
      strSQL.AppendLine("                                                                            ")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp                                                    ")
      strSQL.AppendLine("SELECT  Distinct                                                            ")
      strSQL.AppendLine("        A.Cd_Produto                                                        ")
      strSQL.AppendLine("FROM    ItemCupomFiscal A                                                   ")
      strSQL.AppendLine("        INNER JOIN CupomFiscal B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria ")
      strSQL.AppendLine("                   And B.No_Impressora = A.No_Impressora                    ")
      strSQL.AppendLine("                   And B.No_CupomFiscal = A.No_CupomFiscal                  ")
      strSQL.AppendLine("                   And B.Dt_Emissao = A.Dt_Emissao                          ")
      strSQL.AppendLine("        INNER JOIN Produto C ON C.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria     ")
      strSQL.AppendLine("                   And C.Cd_Produto = A.Cd_Produto                          ")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria                               ")
      strSQL.AppendLine("        And B.Dt_Movimento Between @DtInicial and @DtFim                    ")
      strSQL.AppendLine("        And A.Ic_Excluido = 0                                               ")
      strSQL.AppendLine("        And B.Ic_Excluido = 0                                               ")
      ' Coupon products count only for No_Tipo 1, 3 or 103, and only when neither item nor header
      ' is excluded.
      strSQL.AppendLine("        And C.No_Tipo IN (1,3,103)                                          ")
      strSQL.AppendLine("")
      ' Pump products are added for the company with no date filter.
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        Bico.Cd_Produto")
      strSQL.AppendLine("FROM    Bico")
      strSQL.AppendLine("WHERE   Bico.Cd_PessoaUsuaria =  @CdPessoaUsuaria")

      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT Distinct")
      strSQL.AppendLine("       Cd_Produto")
      strSQL.AppendLine("FROM   Lmc")
      strSQL.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria =  @CdPessoaUsuaria")
      strSQL.AppendLine("       And Lmc.Dt_Lmc Between  @DtInicio And @DtFinal")

      If DtInventarioEstoque IsNot Nothing Then

         strSQL.AppendLine("")
         ' Clears a #CalculoEstoque left from an earlier run, matching by prefix because tempdb
         ' stores the name with a padded suffix.
         strSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#CalculoEstoque%')")
         strSQL.AppendLine("DROP TABLE #CalculoEstoque")
         strSQL.AppendLine("")
         strSQL.AppendLine("SELECT   GrupoProduto.Nm_GrupoProduto,")
         strSQL.AppendLine("         Produto.Cd_PessoaUsuaria,")
         strSQL.AppendLine("         Produto.Cd_Produto,")
         strSQL.AppendLine("         Produto.Nm_Produto,")
         strSQL.AppendLine("         (SELECT Top 1 ")
         strSQL.AppendLine("                 Cd_CodBarras ")
         strSQL.AppendLine("          FROM   EAN13 ")
         strSQL.AppendLine("          WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria ")
         strSQL.AppendLine("                 And EAN13.Cd_Produto = Produto.Cd_Produto) As Cd_CodBarras,")
         ' QtEstoque and VlCustoMedio are the final quantity and average cost of the latest
         ' Estoque row on or before @DtInventarioEstoque, or 0 when no such row exists. The filter
         ' below depends on the QtEstoque name used here.
         strSQL.AppendLine("         IsNull((SELECT   TOP 1")
         strSQL.AppendLine("                          Estoque.Qt_EstoqueFinal")
         strSQL.AppendLine("                 FROM     Estoque")
         strSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
         strSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
         strSQL.AppendLine("                          And Estoque.Dt_Movimento <= @DtInventarioEstoque")
         strSQL.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As QtEstoque,")
         strSQL.AppendLine("         IsNull((SELECT   TOP 1")
         strSQL.AppendLine("                          Estoque.Vl_CustoMedioFinal")
         strSQL.AppendLine("                 FROM     Estoque")
         strSQL.AppendLine("                 WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
         strSQL.AppendLine("                          And Estoque.Cd_Produto = Produto.Cd_Produto")
         strSQL.AppendLine("                          And Estoque.Dt_Movimento <= @DtInventarioEstoque")
         strSQL.AppendLine("                 ORDER BY Dt_Movimento Desc),0) As VlCustoMedio")
         strSQL.AppendLine("INTO     #CalculoEstoque")
         strSQL.AppendLine("FROM     Produto")
         strSQL.AppendLine("         INNER JOIN GrupoProduto ON GrupoProduto.Cd_GrupoProduto = Produto.Cd_GrupoProduto")
         strSQL.AppendLine("WHERE    Produto.Cd_PessoaUsuaria =  @CdPessoaUsuaria")
         strSQL.AppendLine("         And Produto.No_Tipo IN (1,4)")
         strSQL.AppendLine("ORDER BY GrupoProduto.Nm_GrupoProduto,")
         strSQL.AppendLine("         Produto.Nm_Produto")
         strSQL.AppendLine("")
         ' Only products with positive stock at that date are added, so zero or negative stock, or
         ' no Estoque row at all, keeps a product out unless another source lists it.
         strSQL.AppendLine("INSERT INTO #ProdutoTemp")
         strSQL.AppendLine("SELECT   Cd_Produto")
         strSQL.AppendLine("FROM     #CalculoEstoque")
         strSQL.AppendLine("where    QtEstoque > 0")
         strSQL.AppendLine("")
         strSQL.AppendLine("If Exists( Select * from Tempdb ..SysObjects Where Name Like '#CalculoEstoque%')")
         strSQL.AppendLine("DROP TABLE #CalculoEstoque")

      End If

      strSQL.AppendLine("")
      ' DISTINCT makes each product appear once even when #ProdutoTemp lists it several times. The
      ' IN test on #ProdutoTemp is the only link between the sources above and this output.
      strSQL.AppendLine(" SELECT  Distinct")
      strSQL.AppendLine("        A.Cd_Produto As CdProduto,")
      strSQL.AppendLine("        A.Nm_Produto As NmProduto,")
      ' The barcode is the lowest Cd_CodBarras of the product, made deterministic by the ORDER BY,
      ' and a product without an Ean13 row gets ''.
      strSQL.AppendLine("         IsNull((SELECT  TOP 1 ")
      strSQL.AppendLine("                         Ean13.Cd_CodBarras")
      strSQL.AppendLine("                 FROM    Ean13")
      strSQL.AppendLine("                 WHERE   Ean13.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                         And Ean13.Cd_Produto = A.Cd_Produto")
      strSQL.AppendLine("                 ORDER BY Ean13.Cd_CodBarras),'') As CdCodBarras,")
      strSQL.AppendLine("         A.Cd_Unidade As CdUnidade,")
      ' Only No_Tipo 1, 3, 2 and 4 are mapped. Any other value comes out as NULL in CdTipo.
      strSQL.AppendLine("         Case A.No_Tipo")
      strSQL.AppendLine("              When 1 Then '00' -- Produto Revenda")
      strSQL.AppendLine("              When 3 Then '07' -- Produto para consumo")
      strSQL.AppendLine("              When 2 Then '09' -- Serviço")
      strSQL.AppendLine("              When 4 Then '01' -- Materia prima")
      strSQL.AppendLine("         End AS CdTipo,")
      ' IsNull turns a missing classification, ANP code or CEST into '' or 0, while Tx_Icms is
      ' passed through with no default.
      strSQL.AppendLine("         IsNull(A.Ds_ClassificacaoFiscal,'') As DsClassificacaoFiscal,")
      strSQL.AppendLine("         A.Tx_Icms as TxIcms,")
      strSQL.AppendLine("         IsNull(A.Cd_ProdutoANP,0) As CdProdutoANP,")
      strSQL.AppendLine("         IsNull(A.Cd_CEST,'') As CdCEST")
      strSQL.AppendLine(" FROM    Produto A")
      strSQL.AppendLine(" WHERE   A.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
      strSQL.AppendLine("         And A.Cd_Produto IN (SELECT  Cd_Produto")
      strSQL.AppendLine("                              FROM    #ProdutoTemp)")

      Return strSQL.ToString()

   End Function

   Friend Shared Function _registroSped0200SpedPisCofinsSQL(ByVal NoTipoSped As Integer, ByVal DtInventarioEstoque As Date?) As String

      Dim strSQL As New StringBuilder

      strSQL.AppendLine("")
      strSQL.AppendLine("If object_id('tempdb..#ProdutoTemp') is not NULL")
      strSQL.AppendLine("DROP TABLE #ProdutoTemp")
      strSQL.AppendLine("")
      strSQL.AppendLine("CREATE TABLE #ProdutoTemp (Cd_Produto int NOT NULL)")
      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        A.Cd_ProdutoItem")
      strSQL.AppendLine("FROM    ItemNotaEntrada A")
      strSQL.AppendLine("        INNER JOIN NotaEntrada B On B.No_Entrada = a.No_Entrada")
      strSQL.AppendLine("        INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And C.Cd_TipoNF = B.Cd_TipoNF")
      strSQL.AppendLine("        INNER JOIN Produto D ON D.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And D.Cd_Produto = A.Cd_ProdutoItem")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("        And B.Dt_Entrega Between  @DtInicio And @DtFinal")
      ' NoTipoSped 1 keeps entry types 1, 3 and 103, and any other value swaps 103 for 255, so
      ' NoTipoSped 0 admits types 1, 3 and 255.
      If NoTipoSped = 1 Then
         strSQL.AppendLine("        And C.Cd_TipoNF in (1,3,103)")
      Else
         strSQL.AppendLine("        And C.Cd_TipoNF in (1,3,255)")
      End If
      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        A.Cd_Produto")
      strSQL.AppendLine("FROM    ItemCupomFiscal A")
      strSQL.AppendLine("        INNER JOIN CupomFiscal B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And B.No_Impressora = A.No_Impressora")
      strSQL.AppendLine("                   And B.No_CupomFiscal = A.No_CupomFiscal")
      strSQL.AppendLine("                   And B.Dt_Emissao = A.Dt_Emissao")
      strSQL.AppendLine("        INNER JOIN Produto C ON C.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And C.Cd_Produto = A.Cd_Produto")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("        And B.Dt_Movimento Between  @DtInicio And @DtFinal")
      strSQL.AppendLine("        And A.Ic_Excluido = 0")
      strSQL.AppendLine("        And B.Ic_Excluido = 0")
      ' Coupon items of No_Tipo 2 are included here and type 103 is not, the reverse of the coupon
      ' filters in the two methods above.
      strSQL.AppendLine("        And C.No_Tipo IN (1,2,3)")
      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        A.Cd_Produto")
      strSQL.AppendLine("FROM    ItemNotaSaida A")
      strSQL.AppendLine("        INNER JOIN NotaSaida B On B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And B.Cd_TipoNF = A.Cd_TipoNF")
      strSQL.AppendLine("                   And B.No_Nota = A.No_Nota")
      strSQL.AppendLine("        INNER JOIN TipoNF C On C.Cd_PessoaUsuaria = B.Cd_PessoaUsuaria")
      strSQL.AppendLine("                   And C.Cd_TipoNF = B.Cd_TipoNF")
      strSQL.AppendLine("WHERE   B.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      ' Exit notes are filtered only by company, emission day and a No_StatusNFe other than 2 and
      ' 5, with no model or operation test as in record 0190.
      strSQL.AppendLine("        And Convert(Date,B.Dt_Emissao) Between  @DtInicio And @DtFinal")
      strSQL.AppendLine("        And B.No_StatusNFe NOT IN (2,5)")

      strSQL.AppendLine("")
      strSQL.AppendLine("INSERT INTO #ProdutoTemp")
      strSQL.AppendLine("SELECT Distinct")
      strSQL.AppendLine("       Cd_Produto")
      strSQL.AppendLine("FROM   Lmc")
      strSQL.AppendLine("WHERE  Lmc.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("       And Lmc.Dt_Lmc Between  @DtInicio And @DtFinal")

      If DtInventarioEstoque IsNot Nothing Then
         strSQL.AppendLine("")
         ' Stock comes from the EstoqueConsolidado row whose Dt_Referencia equals the inventory
         ' date exactly, so a date with no consolidated row adds nothing. The INNER JOINs also
         ' require matching Produto, GrupoProduto and EmpresaUsuaria rows, or the stock row is
         ' ignored.
         strSQL.AppendLine("INSERT INTO #ProdutoTemp")
         strSQL.AppendLine("SELECT    Distinct")
         strSQL.AppendLine("          EstoqueConsolidado.Cd_Produto")
         strSQL.AppendLine("FROM      EstoqueConsolidado")
         strSQL.AppendLine("          INNER JOIN Produto On EstoqueConsolidado.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria And EstoqueConsolidado.Cd_Produto = Produto.Cd_Produto")
         strSQL.AppendLine("          INNER JOIN GrupoProduto On Produto.Cd_GrupoProduto = GrupoProduto.Cd_GrupoProduto")
         strSQL.AppendLine("          INNER JOIN EmpresaUsuaria On EmpresaUsuaria.Cd_PessoaUsuaria = EstoqueConsolidado.Cd_PessoaUsuaria")
         strSQL.AppendLine("WHERE     EstoqueConsolidado.Cd_PessoaUsuaria = @CdPessoaUsuaria")
         strSQL.AppendLine("          And EstoqueConsolidado.Dt_Referencia = @DtInventarioEstoque")
         strSQL.AppendLine("          And EstoqueConsolidado.Qt_Estoque > 0")

      End If

      strSQL.AppendLine("")
      strSQL.AppendLine("SELECT  Distinct")
      strSQL.AppendLine("        A.Cd_Produto as CdProduto,")
      strSQL.AppendLine("        A.Nm_Produto as NmProduto,")
      strSQL.AppendLine("        IsNull((SELECT  TOP 1 ")
      strSQL.AppendLine("                        Ean13.Cd_CodBarras")
      strSQL.AppendLine("                FROM    Ean13")
      strSQL.AppendLine("                WHERE   Ean13.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
      strSQL.AppendLine("                        And Ean13.Cd_Produto = A.Cd_Produto")
      strSQL.AppendLine("                ORDER BY Ean13.Cd_CodBarras),'') As CdCodBarras,")
      strSQL.AppendLine("        A.Cd_Unidade as CdUnidade,")
      ' Every No_Tipo maps to a code: any value other than 2, 3 and 4, including NULL, falls to
      ' '00' through Else, so No_Tipo 7 gives '00'.
      strSQL.AppendLine("        Case A.No_Tipo")
      strSQL.AppendLine("             When 1 Then '00' -- Produto Revenda")
      strSQL.AppendLine("             When 2 Then '09' -- Serviço")
      strSQL.AppendLine("             When 3 Then '07' -- Produto para consumo")
      strSQL.AppendLine("             When 4 Then '01' -- Materia prima")
      strSQL.AppendLine("             Else '00' -- Produto Revenda")
      strSQL.AppendLine("        End AS CdTipo,")
      strSQL.AppendLine("        IsNull(A.Ds_ClassificacaoFiscal,'') As DsClassificacaoFiscal,")
      strSQL.AppendLine("        A.Tx_Icms as TxIcms,")
      strSQL.AppendLine("        IsNull(A.Cd_ProdutoANP,0) As CdProdutoANP")
      strSQL.AppendLine("FROM    Produto A")
      strSQL.AppendLine("WHERE   A.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("        And A.Cd_Produto IN (SELECT  Cd_Produto")
      strSQL.AppendLine("                     FROM    #ProdutoTemp)")

      Return strSQL.ToString()

   End Function

#End Region

#Region " Registro 0205 "

   Friend Shared Function _registroSped0205SQL() As String

      Dim strSQL As New StringBuilder

      strSQL.AppendLine("")
      strSQL.AppendLine("SELECT   Cd_PessoaUsuaria as CdPessoaUsuaria,")
      strSQL.AppendLine("         Cd_Produto as CdProduto,")
      strSQL.AppendLine("         Max(Nm_Produto) As NmProduto,")
      strSQL.AppendLine("         Min(Convert(Date, Dt_InicioAlteracao)) As DtInicioAlteracao,")
      strSQL.AppendLine("         Max(Convert(Date, Dt_FimAlteracao)) As DtFimAlteracao")
      strSQL.AppendLine("FROM     HistoricoProduto")
      strSQL.AppendLine("WHERE    HistoricoProduto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
      strSQL.AppendLine("         And HistoricoProduto.Dt_FimAlteracao Between  @DtInicio And @DtFinal")
      strSQL.AppendLine("         And HistoricoProduto.Cd_Produto = @CdProduto")
      strSQL.AppendLine("GROUP BY Cd_PessoaUsuaria,")
      strSQL.AppendLine("         Cd_Produto")

      Return strSQL.ToString()

   End Function

#End Region

#End Region

End Class
