' Builds two T-SQL batches as strings for the caller to run with the parameters @CdPessoaUsuaria,
' @DtInicio and @DtFinal. The first brings IcmsStDoKardex into line with the outgoing invoice
' items of a date range: it inserts missing rows, then updates rows whose stored values differ
' from a fresh calculation, then deletes rows whose item tax situation is not in the ST list, and
' finally sets a default rate. The second sums IcmsStdoEstoque per product into a temp table and
' returns one text column: a header line followed by pipe-delimited data lines. Both functions are
' Shared, keep no state and build a new string on each call.
Imports System.Text

Partial Friend Class EmpresaUsuariaDALSQL

    ''' <summary>
    ''' The steps run in the order insert, update, delete, default rate. Because the insert comes
    ''' first, rows it creates already match the calculation and the update skips them. The default
    ''' rate is applied last, so it only affects calculations in later runs.
    ''' </summary>
    Friend Shared Function _atualizarIcmsStDoKardexDeItemNotaSaidaSQL() As String
        Dim stb As New StringBuilder

        stb.AppendLine("--1) Atualiza os registros na tabela 'IcmsStDoKardex' com base em 'ItemNotaSaida'")
        stb.AppendLine("")
        stb.AppendLine("--1.1) Insere na tabela 'IcmsStDoKardex', os registros que existem em 'Kardex' e não existe em 'IcmsStDoKardex'")
        stb.AppendLine("INSERT INTO IcmsStDoKardex (Cd_PessoaUsuaria, Cd_Kardex, Vl_BaseCalculoIcmsST, Tx_AliquotaIcmsST, Vl_IcmsST, Vl_IcmsSTPorUnidade)")
        stb.AppendLine("SELECT Kardex.Cd_PessoaUsuaria,")
        stb.AppendLine("       Kardex.Cd_Kardex, ")
        ' Base is quantity times unit price, rounded to cents. Example: Qt_Unidade 3 and
        ' Vl_UnitVenda 10.555 give 31.665, rounded to 31.67. At a rate of 18 the ICMS ST is 31.67
        ' * 18 / 100 = 5.7006, rounded to 5.70. The per-unit value is 5.70 / 3 = 1.900000.
        stb.AppendLine("       Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) As Vl_BaseCalculoIcmsST,")
        stb.AppendLine("       ClassificacaoFiscalProduto.Tx_IcmsStAnterior As Tx_AliquotaIcmsST,")
        stb.AppendLine("       Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2) As Vl_IcmsST,")
        ' Qt_Unidade is the divisor here; for an item with zero quantity NullIf makes the
        ' per-unit value null.
        stb.AppendLine("       Round(Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100, 2) / NullIf(ItemNotaSaida.Qt_Unidade, 0), 6) As Vl_IcmsSTPorUnidade")
        stb.AppendLine("FROM   NotaSaida")
        stb.AppendLine("       INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        stb.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        stb.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        stb.AppendLine("       INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And ClassificacaoFiscalProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        ' The rate row is chosen by the year and month of @DtInicio only. A range that spans
        ' months therefore uses the first month's rate for every invoice.
        stb.AppendLine("                  And No_Ano = Year(@DtInicio)")
        stb.AppendLine("                  And No_Mes = Month(@DtInicio)")
        ' This LEFT JOIN, combined with the Is NULL test below, keeps only Kardex entries that
        ' have no IcmsStDoKardex row yet. As a result, running the batch again does not insert
        ' duplicates.
        stb.AppendLine("       LEFT JOIN  IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        stb.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Converting Dt_Emissao to Date drops the time of day. Invoices issued at any hour on the
        ' @DtFinal day still pass the inclusive Between.
        stb.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
        ' Only invoices with No_StatusNfe 0, 1 or 4 are considered. The insert, update and delete
        ' steps all use the same filter, so they work on the same set of invoices.
        stb.AppendLine("       And NotaSaida.No_StatusNfe IN (0,1,4)")
        stb.AppendLine("       And IcmsStDoKardex.Cd_Kardex Is NULL")
        ' The list is the codes 010, 030 and 060, each preceded by a leading digit from 0 to 7. It
        ' appears three times in this batch, and the delete step uses the same list with Not IN.
        ' All three copies must stay identical, or the delete step will remove rows the insert
        ' step just created.
        stb.AppendLine("       And ItemNotaSaida.No_SitTributaria IN ('010','110','210','310','410','510','610','710',")
        stb.AppendLine("                                              '030','130','230','330','430','530','630','730',")
        stb.AppendLine("                                              '060','160','260','360','460','560','660','760')")
        stb.AppendLine("")
        stb.AppendLine("----1.2) Atualizar a tabela 'IcmsStDoKardex', com base na tabela 'Kardex'")
        ' The INNER JOIN with IcmsStDoKardex limits this step to rows that already exist. The four
        ' SET expressions repeat the insert formulas, so the insert and the update always store
        ' the same values.
        stb.AppendLine("UPDATE IcmsStDoKardex")
        stb.AppendLine("SET    Vl_BaseCalculoIcmsST = Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2),")
        stb.AppendLine("       Tx_AliquotaIcmsST = ClassificacaoFiscalProduto.Tx_IcmsStAnterior, ")
        stb.AppendLine("       Vl_IcmsST = Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2),")
        stb.AppendLine("       Vl_IcmsSTPorUnidade = Round(Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100, 2) / NullIf(ItemNotaSaida.Qt_Unidade, 0), 6)")
        stb.AppendLine("FROM   NotaSaida")
        stb.AppendLine("       INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        stb.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        stb.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        stb.AppendLine("       INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And ClassificacaoFiscalProduto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        stb.AppendLine("                  And No_Ano = Year(@DtInicio)")
        stb.AppendLine("                  And No_Mes = Month(@DtInicio)")
        stb.AppendLine("       INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        stb.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        stb.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
        stb.AppendLine("       And NotaSaida.No_StatusNfe IN (0,1,4)")
        stb.AppendLine("       And ItemNotaSaida.No_SitTributaria IN ('010','110','210','310','410','510','610','710',")
        stb.AppendLine("                                              '030','130','230','330','430','530','630','730',")
        stb.AppendLine("                                              '060','160','260','360','460','560','660','760')")
        ' A row is rewritten only when at least one stored value differs from the recalculated
        ' one. The tolerance is 0.0001 for base, rate and tax, and 0.001 for the six-decimal
        ' per-unit value. If either side of a comparison is null, that term is unknown and cannot
        ' trigger the update on its own.
        stb.AppendLine("       And (Abs(IcmsStDoKardex.Vl_BaseCalculoIcmsST - Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2), 2)) > 0.0001")
        stb.AppendLine("            Or Abs(IcmsStDoKardex.Tx_AliquotaIcmsST - ClassificacaoFiscalProduto.Tx_IcmsStAnterior) > 0.0001")
        stb.AppendLine("            Or Abs(Round(IcmsStDoKardex.Vl_IcmsST, 2) - Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda, 2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100, 2)) > 0.0001")
        stb.AppendLine("            Or Abs(IcmsStDoKardex.Vl_IcmsSTPorUnidade - Round(Round(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2) / NullIf(ItemNotaSaida.Qt_Unidade, 0),6)) > 0.001)")
        stb.AppendLine("")
        stb.AppendLine("----1.3) Exclui os registros que não são ST, mas exite registro na tabela 'IcmsStDoKardex'")
        ' This step has no join with ClassificacaoFiscalProduto. A row is removed whenever its
        ' item's situation leaves the ST list, whether or not a rate exists for the month.
        stb.AppendLine("DELETE IcmsStDoKardex")
        stb.AppendLine("FROM   NotaSaida")
        stb.AppendLine("       INNER JOIN ItemNotaSaida On ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        stb.AppendLine("                  And ItemNotaSaida.No_Nota = NotaSaida.No_Nota")
        stb.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria")
        stb.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaSaida.Cd_Kardex")
        stb.AppendLine("       INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        stb.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        stb.AppendLine("       And Convert(Date,NotaSaida.Dt_Emissao) Between @DtInicio And @DtFinal")
        stb.AppendLine("       And ItemNotaSaida.No_SitTributaria Not IN ('010','110','210','310','410','510','610','710',")
        stb.AppendLine("                                                  '030','130','230','330','430','530','630','730',")
        stb.AppendLine("                                                  '060','160','260','360','460','560','660','760')")
        stb.AppendLine("       And NotaSaida.No_StatusNfe IN (0,1,4)")
        stb.AppendLine("")
        stb.AppendLine("----1.4) Atribui 18% aos produtos que estiverem com alíquota null'")
        ' This update has no filter on @CdPessoaUsuaria or on the dates. It changes every row of
        ' ClassificacaoFiscalProduto whose Tx_IcmsStAnterior is null.
        stb.AppendLine("UPDATE ClassificacaoFiscalProduto")
        stb.AppendLine("SET    Tx_IcmsStAnterior = 18")
        stb.AppendLine("WHERE  Tx_IcmsStAnterior IS NULL")
        stb.AppendLine("")

        Return stb.ToString
    End Function

    ''' <summary>
    ''' The temp table is dropped first. A #arquivocsvst left over in the same session would
    ''' otherwise make the SELECT INTO fail.
    ''' </summary>
    Friend Shared Function _consultarEstoqueCSTSQL() As String
        Dim stb As New StringBuilder

        stb.AppendLine("If object_id('tempdb..#arquivocsvst') is not null")
        stb.AppendLine("drop table #arquivocsvst")
        stb.AppendLine("")
        stb.AppendLine("SELECT   Produto.Cd_Produto, ")
        stb.AppendLine("         Produto.Ds_ClassificacaoFiscal, ")
        ' If a product has several EAN13 rows, one barcode is taken. IsNull turns a missing
        ' barcode into an empty string. This matters later: in the concatenation, a null field
        ' would make the whole output line null.
        stb.AppendLine("         IsNull((SELECT TOP 1 ")
        stb.AppendLine("                        EAN13.Cd_CodBarras")
        stb.AppendLine("                 From   EAN13")
        stb.AppendLine("                 WHERE  EAN13.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        stb.AppendLine("                        And EAN13.Cd_Produto = Produto.Cd_Produto),'') As Cd_CodBarras,")
        stb.AppendLine("         Produto.Nm_Produto + ' - ' + Convert(Varchar,Produto.Cd_Produto) As Nm_Produto,")
        stb.AppendLine("		 Produto.Cd_Unidade,")
        ' Each row compares two amounts. A is Qt_UnidadeVendida * Vl_IcmsStFinalPorUnidade,
        ' rounded to 2 places. B is Vl_TotalVendido * rate / 100, rounded to 2 places. When A < B,
        ' the quantity goes to Qt_APagar and B - A goes to Vl_APagar. When A > B, they go to the
        ' restituir columns instead. When A equals B, the row adds to neither. Example: quantity 2
        ' at 1.90 per unit gives A = 3.80, and total 25.00 at rate 18 gives B = 4.50. So Qt_APagar
        ' grows by 2 and Vl_APagar grows by 0.70.
        stb.AppendLine("         Sum(Case When Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade, 2) < Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100), 2) Then IcmsStdoEstoque.Qt_UnidadeVendida")
        stb.AppendLine("                  Else 0")
        stb.AppendLine("		     End) As Qt_APagar,")
        stb.AppendLine("		 Sum(Case When Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2) > Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) Then ")
        stb.AppendLine("                       Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100), 2) - Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade, 2)")
        stb.AppendLine("			      Else 0")
        stb.AppendLine("             End) As Vl_APagar,")
        ' The FEM columns are fixed at 0 here. The output select also writes literal zeros for
        ' them rather than reading these columns.
        stb.AppendLine("		  0 As Vl_FemPagar,")
        stb.AppendLine("          Sum(Case When Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade, 2) > Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100), 2) Then IcmsStdoEstoque.Qt_UnidadeVendida")
        stb.AppendLine("                   Else 0")
        stb.AppendLine("		      End) As Qt_ARestituir,")
        stb.AppendLine("          Sum(Case When Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade, 2) > Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100), 2) Then ")
        stb.AppendLine("          		        Round(IcmsStdoEstoque.Qt_UnidadeVendida * IcmsStdoEstoque.Vl_IcmsStFinalPorUnidade,2) - Round(IcmsStdoEstoque.Vl_TotalVendido * (ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100),2)")
        stb.AppendLine("                   Else 0")
        stb.AppendLine("          	  End) As Vl_ARestituir,")
        stb.AppendLine("         0 As Vl_FemRestituir")
        stb.AppendLine("INTO     #arquivocsvst")
        stb.AppendLine("From     IcmsStdoEstoque")
        ' The join with Estoque on product, date and Kardex type only filters rows. No Estoque
        ' column is selected.
        stb.AppendLine("         INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
        stb.AppendLine("                    And Estoque.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
        stb.AppendLine("		 			And Estoque.Dt_Movimento = IcmsStdoEstoque.Dt_Movimento")
        stb.AppendLine("                    And Estoque.Cd_TipoKardex = IcmsStdoEstoque.Cd_TipoKardex")
        stb.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = IcmsStdoEstoque.Cd_PessoaUsuaria")
        stb.AppendLine("                    And Produto.Cd_Produto = IcmsStdoEstoque.Cd_Produto")
        stb.AppendLine("         INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        ' As in the Kardex batch, the rate comes from the year and month of @DtInicio.
        stb.AppendLine("                    And ClassificacaoFiscalProduto.No_Mes = Month(@DtInicio)")
        stb.AppendLine("				    And ClassificacaoFiscalProduto.No_Ano = Year(@DtInicio)")
        stb.AppendLine("                    And ClassificacaoFiscalProduto.Cd_Produto = Produto.Cd_Produto")
        stb.AppendLine("WHERE    IcmsStdoEstoque.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        stb.AppendLine("         And IcmsStdoEstoque.Dt_Movimento Between @DtInicio And @DtFinal ")
        ' Tx_IcmsStAnterior and Cd_TipoKardex are grouping keys, so one product can yield more
        ' than one line. ORDER BY 1 sorts the temp table by Cd_Produto.
        stb.AppendLine("GROUP BY Produto.Cd_PessoaUsuaria,")
        stb.AppendLine("         Produto.Cd_Produto, ")
        stb.AppendLine("         Produto.Ds_ClassificacaoFiscal,")
        stb.AppendLine("         Produto.Nm_Produto, ")
        stb.AppendLine("		 Cd_Unidade,")
        stb.AppendLine("         ClassificacaoFiscalProduto.Tx_IcmsStAnterior, ")
        stb.AppendLine("		 IcmsStdoEstoque.Cd_TipoKardex")
        stb.AppendLine("ORDER BY 1")
        stb.AppendLine("")
        ' The header names eleven fields and ends with a pipe, matching the layout of each data
        ' line below. UNION ALL stacks the header and the data rows into the single Ds_Resultado
        ' column.
        stb.AppendLine("Select 'CD_SPED|CD_NCM|CD_EAN13|DS_PRODMERC|TP_UNIDADE|QT_PROD_ST_COMP|VR_ICMS_ST_COMP|VR_FEM_ST_COMP|QT_PROD_ST_REST|VR_ICMS_ST_REST|VR_FEM_ST_REST|' As Ds_Resultado")
        stb.AppendLine("")
        stb.AppendLine("UNION ALL")
        stb.AppendLine("")
        stb.AppendLine("SELECT   Convert(Varchar,Cd_Produto) + '|' + ")
        stb.AppendLine("         Ds_ClassificacaoFiscal + '|' + ")
        stb.AppendLine("         Cd_CodBarras + '|' + ")
        ' The product name already carries the " - code" suffix, so cutting it to 80 characters
        ' can drop part of that suffix on long names.
        stb.AppendLine("         Substring(Nm_Produto, 1, 80) + '|' + ")
        stb.AppendLine("         Cd_Unidade + '|' + ")
        ' With 'de-de', Format uses a comma for decimals and a dot for thousands, and the Replace
        ' removes the dots. Example: amount 1234.5 with 'N' becomes 1.234,50 and then 1234,50.
        ' Quantities use 'G' and amounts use 'N'.
        stb.AppendLine("         Replace(Convert(Varchar, Format(Convert(Money, Qt_APagar),'G','de-de')),'.','') + '|' + ")
        stb.AppendLine("         Replace(Convert(Varchar, Format(Convert(Money, Vl_APagar),'N','de-de')),'.','') + '|' + ")
        stb.AppendLine("         Replace(Convert(Varchar, Format(Convert(Money, 0),'N','de-de')),'.','') + '|' + ")
        stb.AppendLine("         Replace(Convert(Varchar, Format(Convert(Money, Qt_ARestituir),'G','de-de')),'.','') + '|' + ")
        stb.AppendLine("         Replace(Convert(Varchar, Format(Convert(Money, Vl_ARestituir),'N','de-de')),'.','') + '|' + ")
        stb.AppendLine("         Replace(Convert(Varchar, Format(Convert(Money, 0),'N','de-de')),'.','') + '|'  As Ds_Resultado")
        stb.AppendLine("FROM     #arquivocsvst")
        ' Products whose four totals add up to zero are left out of the file.
        stb.AppendLine("WHERE    Qt_APagar + Vl_APagar + Qt_ARestituir + Vl_ARestituir > 0")
        stb.AppendLine("")
        ' The temp table is dropped again so it does not remain in the session after the batch
        ' finishes.
        stb.AppendLine("If object_id('tempdb..#arquivocsvst') is not null")
        stb.AppendLine("drop table #arquivocsvst")
        stb.AppendLine("")

        Return stb.ToString
    End Function

End Class
