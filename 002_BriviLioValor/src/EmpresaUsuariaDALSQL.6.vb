' Builds the text of three T-SQL batches that keep IcmsStDoKardex (ICMS-ST values per Kardex
' movement) and ClassificacaoFiscalProduto (a monthly ICMS-ST rate per product) in step with
' entry-invoice items and fiscal-coupon items for one user and date range. Each function only
' returns the SQL string, so the caller must bind @CdPessoaUsuaria, @DtInicio and @DtFinal and run
' it. The two IcmsStDoKardex batches follow the same order: insert missing rows, update rows whose
' stored values drifted, then delete rows whose item no longer has an ST code. The data flows from
' one batch to the next. The classification batch reads rates that the entry-invoice batch stores
' in IcmsStDoKardex. The coupon batch uses inner joins to the classification rows for the month of
' @DtInicio, so coupon items only get values once that month's classification rows exist.
Imports System.Text

Partial Friend Class EmpresaUsuariaDALSQL

    ''' <summary>
    ''' Returns the batch that builds IcmsStDoKardex from entry-invoice items delivered in the
    ''' range. The rate is the total ST (previous ST + item ST + own ICMS, where own ICMS is base ×
    ''' rate / 100) divided by the combined ST base, as a percent. For example, with a previous base
    ''' of 0, an ST base of 200, a previous ST of 0, an item ST of 20 and an own ICMS of 100 at 12
    ''' (which gives 12), the rate is 32 / 200 × 100 = 16.0 and Vl_IcmsST is 32.
    ''' </summary>
    Friend Shared Function _atualizarIcmsStDoKardexDeItemNotaEntradaSQL() As String
        ' AppendLine ends every SQL line with a newline, which the "--" SQL comments need, since
        ' without it they would hide the statements that follow on the same physical line.
        Dim sqlSb As New StringBuilder

        sqlSb.AppendLine("-- 1) Atualiza os registros na tabela 'IcmsStDoKardex' com base em 'ItemNotaEntrada'")
        sqlSb.AppendLine("-- 1.1) Insere na tabela 'IcmsStDoKardex', os registros que existem em 'Kardex' e não existe em 'IcmsStDoKardex'")
        ' Only Kardex movements that have no IcmsStDoKardex row yet are inserted here, so running
        ' the batch twice does not duplicate rows.
        sqlSb.AppendLine("INSERT INTO IcmsStDoKardex (Cd_PessoaUsuaria, Cd_Kardex, Vl_BaseCalculoIcmsST, Tx_AliquotaIcmsST, Vl_IcmsST, Vl_IcmsSTPorUnidade, Vl_UnitarioSemIcmsSt)")
        sqlSb.AppendLine("SELECT Kardex.Cd_PessoaUsuaria,")
        sqlSb.AppendLine("       Kardex.Cd_Kardex, ")
        ' The stored base is the sum of the previous-stage ST base and the item's own ST base.
        sqlSb.AppendLine("       ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt  As Vl_BaseCalculoIcmsST,")
        ' The Case guards the division: when the combined base is zero or negative, the rate
        ' becomes 0 instead of raising a divide-by-zero error.
        sqlSb.AppendLine("       Case When (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) > 0 Then ")
        ' The rate is rounded to one decimal, so the 16.0 of the worked example stays 16.0, while
        ' 32 over 300 would give 10.7.
        sqlSb.AppendLine("                  Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) * 100,1) ")
        sqlSb.AppendLine("            Else 0")
        sqlSb.AppendLine("       End As Tx_AliquotaIcmsST,")
        ' Only the own-ICMS term is rounded to two decimals here, while the rate and per-unit
        ' columns use it unrounded, so these columns can differ slightly in their last digits.
        sqlSb.AppendLine("       ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + Round(Vl_BaseCalculoIcms * Tx_Icms / 100,2) As Vl_IcmsST,")
        ' For an item with zero Qt_UnidadeItem NullIf makes the per-unit value null. As an
        ' example, 30 over 4 units gives 7.5.
        sqlSb.AppendLine("       Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / NullIf(ItemNotaEntrada.Qt_UnidadeItem, 0),6) As Vl_IcmsSTPorUnidade,")
        ' The item's invoice unit value is kept as the unit value without ST.
        sqlSb.AppendLine("       ItemNotaEntrada.Vl_UnitNota As Vl_UnitarioSemIcmsSt")
        sqlSb.AppendLine("From   NotaEntrada")
        sqlSb.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sqlSb.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        ' This LEFT JOIN, together with the IS NULL test below, keeps only movements that are
        ' still missing from IcmsStDoKardex.
        sqlSb.AppendLine("       LEFT JOIN  IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sqlSb.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Between includes both @DtInicio and @DtFinal.
        sqlSb.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicio And @DtFinal")
        sqlSb.AppendLine("       And IcmsStDoKardex.Cd_Kardex IS NULL")
        ' These are the 24 ST codes: each of the endings 10, 30 and 60 with a leading digit from 0
        ' to 7. The same list appears in the update and, negated, in the delete, and also in the
        ' coupon batch, so a change to it must be made in every copy or rows would be inserted and
        ' then deleted, or left stale.
        sqlSb.AppendLine("       And ItemNotaEntrada.No_SitTributaria IN ('010','110','210','310','410','510','610','710',")
        sqlSb.AppendLine("                                                '030','130','230','330','430','530','630','730',")
        sqlSb.AppendLine("                                                '060','160','260','360','460','560','660','760')")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("-- 1.2) Atualizar a tabela 'IcmsStDoKardex', com base na tabela 'Kardex'")
        ' Only rows whose stored values differ from the recomputed ones beyond the tolerances in
        ' the WHERE clause are rewritten, which avoids needless writes.
        sqlSb.AppendLine("UPDATE IcmsStDoKardex")
        sqlSb.AppendLine("SET    Vl_BaseCalculoIcmsST = ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt,")
        sqlSb.AppendLine("       Tx_AliquotaIcmsST = Case When (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) > 0 Then ")
        sqlSb.AppendLine("                                     Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) * 100,1) ")
        sqlSb.AppendLine("                                Else 0")
        sqlSb.AppendLine("                           End,")
        sqlSb.AppendLine("       Vl_IcmsST = ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + Round(Vl_BaseCalculoIcms * Tx_Icms / 100, 2), ")
        sqlSb.AppendLine("       Vl_IcmsSTPorUnidade = Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / NullIf(ItemNotaEntrada.Qt_UnidadeItem, 0),6),")
        sqlSb.AppendLine("       Vl_UnitarioSemIcmsSt = ItemNotaEntrada.Vl_UnitNota")
        sqlSb.AppendLine("From   NotaEntrada")
        sqlSb.AppendLine("       INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sqlSb.AppendLine("       INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        ' An INNER JOIN here, unlike the LEFT JOIN of the insert, limits the update to rows that
        ' already exist.
        sqlSb.AppendLine("       INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sqlSb.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlSb.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicio And @DtFinal")
        sqlSb.AppendLine("       And ItemNotaEntrada.No_SitTributaria IN ('010','110','210','310','410','510','610','710',")
        sqlSb.AppendLine("                                                '030','130','230','330','430','530','630','730',")
        sqlSb.AppendLine("                                                '060','160','260','360','460','560','660','760')")
        ' Each stored column is compared with its recomputed value using a small tolerance. For
        ' example, a stored rate of 16.0 against a computed 16.0 triggers nothing. When
        ' Qt_UnidadeItem is zero, the per-unit comparison involves null and is not true, so that
        ' column alone never causes an update.
        sqlSb.AppendLine("       And (Abs(IcmsStDoKardex.Vl_BaseCalculoIcmsST - Round(ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt, 2)) > 0.0001")
        sqlSb.AppendLine("            Or Abs(IcmsStDoKardex.Tx_AliquotaIcmsST - (Case When (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) > 0 Then ")
        sqlSb.AppendLine("                                                                  Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) * 100, 1) ")
        sqlSb.AppendLine("                                                            Else 0")
        sqlSb.AppendLine("                                                       End)) > 0.0001")
        sqlSb.AppendLine("            Or Abs(Round(IcmsStDoKardex.Vl_IcmsST,2) - (ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + Round(Vl_BaseCalculoIcms * Tx_Icms / 100,2))) > 0.0001")
        sqlSb.AppendLine("            Or Abs(IcmsStDoKardex.Vl_IcmsSTPorUnidade - Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / NullIf(ItemNotaEntrada.Qt_UnidadeItem, 0), 6)) > 0.00001")
        ' IsNull treats a null stored unit value as 0, so a null against a nonzero Vl_UnitNota
        ' does trigger an update.
        sqlSb.AppendLine("            Or Abs(IsNull(IcmsStDoKardex.Vl_UnitarioSemIcmsSt,0) - ItemNotaEntrada.Vl_UnitNota) > 0.00001)")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("-- 1.3) Exclui os registros que não são ST, mas exite registro na tabela 'IcmsStDoKardex'")
        ' Rows are deleted for items in the range whose code is outside the ST list. With a null
        ' code, NOT IN evaluates to unknown, so those rows are neither inserted above nor deleted
        ' here.
        sqlSb.AppendLine("DELETE IcmsStDoKardex")
        sqlSb.AppendLine("FROM   NotaEntrada")
        sqlSb.AppendLine("       INNER JOIN ItemNotaEntrada On ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sqlSb.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        sqlSb.AppendLine("       INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sqlSb.AppendLine("WHERE  NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlSb.AppendLine("       And NotaEntrada.Dt_Entrega Between @DtInicio And @DtFinal")
        sqlSb.AppendLine("       And ItemNotaEntrada.No_SitTributaria Not IN ('010','110','210','310','410','510','610','710',")
        sqlSb.AppendLine("                                                    '030','130','230','330','430','530','630','730',")
        sqlSb.AppendLine("                                                    '060','160','260','360','460','560','660','760')")
        sqlSb.AppendLine("")

        ' The three statements are returned as a single batch and run in the order insert, update,
        ' delete.
        Return sqlSb.ToString()

    End Function

    Friend Shared Function _atualizarClassificacaoFiscalProdutoDeIcmsStDoKardexSQL() As String
        Dim sqlSb As New StringBuilder

        ' Dropping any leftover #Classificacao from the same session keeps the SELECT INTO below
        ' from failing because the table already exists.
        sqlSb.AppendLine("if object_id('tempdb..#Classificacao') is not null")
        sqlSb.AppendLine("   drop table #Classificacao")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("SELECT Produto.Cd_PessoaUsuaria, ")
        ' Only the month and year of @DtInicio form the key, so a range that spans several months
        ' still writes a single month's rows.
        sqlSb.AppendLine("       Month(@DtInicio) As No_Mes,")
        sqlSb.AppendLine("       Year(@DtInicio) As No_Ano, ")
        sqlSb.AppendLine("       Produto.Cd_Produto,")
        ' Round(IsNull(first, fallback), 0) uses the fallback subquery only when the first returns
        ' no row. When both are empty, IsNull yields null and the product's rate is stored as
        ' null.
        sqlSb.AppendLine("       Round(IsNull((SELECT TOP 1 ")
        sqlSb.AppendLine("                              IcmsStDoKardex.Tx_AliquotaIcmsST")
        sqlSb.AppendLine("                     FROM     Kardex")
        sqlSb.AppendLine("                              INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                                         And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sqlSb.AppendLine("                     WHERE    Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                              And Kardex.Cd_Produto = Produto.Cd_Produto")
        ' Only Kardex movements of type 10 are considered as the rate source.
        sqlSb.AppendLine("                              And Kardex.Cd_TipoMovimentoKardex = 10")
        sqlSb.AppendLine("                              And Kardex.Dt_Movimento <= @DtFinal")
        ' Ordering by movement date descending and taking TOP 1 picks the latest rate. Ties on the
        ' same date are resolved in no set order.
        sqlSb.AppendLine("                     ORDER BY Kardex.Dt_Movimento Desc),(SELECT   TOP 1")
        sqlSb.AppendLine("                                                                  Case When (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) > 0 Then ")
        ' This fallback rate is computed to two decimals, but the outer Round to zero decimals
        ' still reduces it to a whole percent.
        sqlSb.AppendLine("                                                                               Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / (ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior + ItemNotaEntrada.Vl_BaseCalculoIcmsSt) * 100,2) ")
        sqlSb.AppendLine("                                                                       Else 0")
        sqlSb.AppendLine("                                                                  End As Tx_AliquotaIcmsST")
        sqlSb.AppendLine("                                                         FROM     NotaEntrada")
        sqlSb.AppendLine("                                                                  INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                                                                             And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        sqlSb.AppendLine("                                                         WHERE    NotaEntrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlSb.AppendLine("                                                                  And NotaEntrada.Dt_Entrega < @DtInicio")
        sqlSb.AppendLine("                                                                  And ItemNotaEntrada.Cd_ProdutoItem = Produto.Cd_Produto")
        ' The fallback uses a shorter code list than the IcmsStDoKardex batches, namely only the
        ' three codes with leading digit 0.
        sqlSb.AppendLine("                                                                  And ItemNotaEntrada.No_SitTributaria IN ('060','010','030')")
        sqlSb.AppendLine("                                                                  And ItemNotaEntrada.Vl_BaseCalculoIcmsSt + ItemNotaEntrada.Vl_BaseCalculoIcmsStAnterior > 0")
        sqlSb.AppendLine("                                                         ORDER BY NotaEntrada.Dt_Entrega Desc)),0) As Tx_IcmsStAnterior")
        ' SELECT INTO creates the temp table with one row per product of the user, including
        ' products that have no ST history.
        sqlSb.AppendLine("INTO   #Classificacao")
        sqlSb.AppendLine("FROM   Produto")
        sqlSb.AppendLine("WHERE  Produto.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("--1) Atualizar o percentual de IcmsSt da tabela 'ClassificacaoFiscalProduto'")
        sqlSb.AppendLine("--1.1) Insere As classificação de produto que não existe")
        ' Products that have no classification row for the month yet are inserted, so later
        ' updates and the coupon batch can find them.
        sqlSb.AppendLine("INSERT INTO ClassificacaoFiscalProduto (Cd_PessoaUsuaria,No_Mes,No_Ano,Cd_Produto,Tx_IcmsStAnterior)")
        sqlSb.AppendLine("SELECT #Classificacao.Cd_PessoaUsuaria, ")
        sqlSb.AppendLine("       #Classificacao.No_Mes,")
        sqlSb.AppendLine("       #Classificacao.No_Ano, ")
        sqlSb.AppendLine("       #Classificacao.Cd_Produto,")
        sqlSb.AppendLine("       #Classificacao.Tx_IcmsStAnterior")
        sqlSb.AppendLine("From   #Classificacao")
        ' This LEFT JOIN on user, product, month and year, with the IS NULL test, acts as an
        ' anti-join that keeps only missing keys.
        sqlSb.AppendLine("       LEFT JOIN ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = #Classificacao.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                 And ClassificacaoFiscalProduto.Cd_Produto = #Classificacao.Cd_Produto")
        sqlSb.AppendLine("                 And ClassificacaoFiscalProduto.No_Mes = Month(@DtInicio)")
        sqlSb.AppendLine("                 And ClassificacaoFiscalProduto.No_Ano = Year(@DtInicio)")
        sqlSb.AppendLine("WHERE  ClassificacaoFiscalProduto.Cd_Produto Is NULL")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("-- 1.2) Atualiza a classificação da mercadoria")
        ' Only rows whose rate actually changed are rewritten.
        sqlSb.AppendLine("UPDATE ClassificacaoFiscalProduto")
        sqlSb.AppendLine("SET    Tx_IcmsStAnterior = #Classificacao.Tx_IcmsStAnterior")
        sqlSb.AppendLine("From   #Classificacao")
        sqlSb.AppendLine("       INNER JOIN ClassificacaoFiscalProduto ON ClassificacaoFiscalProduto.Cd_PessoaUsuaria = #Classificacao.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ClassificacaoFiscalProduto.No_Ano = Year(@DtInicio)")
        sqlSb.AppendLine("                  And ClassificacaoFiscalProduto.No_Mes = Month(@DtInicio)")
        sqlSb.AppendLine("                  And ClassificacaoFiscalProduto.Cd_Produto = #Classificacao.Cd_Produto")
        ' IsNull on both sides makes a null and a 0 compare as equal, while a null against 5
        ' counts as a change.
        sqlSb.AppendLine("WHERE  IsNull(#Classificacao.Tx_IcmsStAnterior,0) <> IsNull(ClassificacaoFiscalProduto.Tx_IcmsStAnterior,0)")
        sqlSb.AppendLine("")
        ' Dropping the temp table at the end frees it before the session runs anything else.
        sqlSb.AppendLine("if object_id('tempdb..#Classificacao') is not null")
        sqlSb.AppendLine("   drop table #Classificacao")
        sqlSb.AppendLine("")

        Return sqlSb.ToString()

    End Function

    ''' <summary>
    ''' Returns the batch that builds IcmsStDoKardex from fiscal-coupon items whose coupon moved in
    ''' the range, using the product's monthly rate. For example, 3 units at 9.99 give a base of
    ''' 29.97, and a rate of 18 gives ST = Round(5.3946, 2) = 5.39 and a per-unit value of
    ''' Round(5.39 / 3, 6) = 1.796667.
    ''' </summary>
    Friend Shared Function _atualizarIcmsStDoKardexDeItemCupomFiscalSQL() As String
        Dim sqlSb As New StringBuilder

        sqlSb.AppendLine("--1) Atualiza os registros na tabela 'IcmsStDoKardex' com base em 'ItemCupomFiscal'")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("--1.1) Insere na tabela 'IcmsStDoKardex', os registros que existem em 'Kardex' e não existe em 'IcmsStDoKardex'")
        ' Unlike the entry-invoice insert, this one does not set Vl_UnitarioSemIcmsSt.
        sqlSb.AppendLine("INSERT INTO IcmsStDoKardex (Cd_PessoaUsuaria, Cd_Kardex, Vl_BaseCalculoIcmsST, Tx_AliquotaIcmsST, Vl_IcmsST, Vl_IcmsSTPorUnidade)")
        sqlSb.AppendLine("SELECT Kardex.Cd_PessoaUsuaria,")
        sqlSb.AppendLine("       Kardex.Cd_Kardex, ")
        ' The base is the item total rounded to cents, and the ST and per-unit values are computed
        ' from this rounded base.
        sqlSb.AppendLine("       Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2) As Vl_BaseCalculoIcmsST,")
        sqlSb.AppendLine("       ClassificacaoFiscalProduto.Tx_IcmsStAnterior As Tx_AliquotaIcmsST,")
        sqlSb.AppendLine("       Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2) As Vl_IcmsST,")
        ' For an item with zero Qt_Unidade NullIf makes the per-unit value null.
        sqlSb.AppendLine("       Round(Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100, 2) / NullIf(ItemCupomFiscal.Qt_Unidade, 0), 6) As Vl_IcmsSTPorUnidade")
        sqlSb.AppendLine("FROM   CupomFiscal")
        sqlSb.AppendLine("       INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sqlSb.AppendLine("                  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        ' A coupon item is matched to its coupon on four columns: user, printer, coupon number and
        ' issue date.
        sqlSb.AppendLine("                  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sqlSb.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And Kardex.Cd_Kardex = ItemCupomFiscal.Cd_Kardex")
        ' Because this is an INNER JOIN, items whose product has no classification row for the
        ' month of @DtInicio are skipped by both the insert and the update.
        sqlSb.AppendLine("       INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ClassificacaoFiscalProduto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sqlSb.AppendLine("                  And No_Ano = Year(@DtInicio)")
        sqlSb.AppendLine("                  And No_Mes = Month(@DtInicio)")
        sqlSb.AppendLine("       LEFT JOIN  IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sqlSb.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Coupons are selected by Dt_Movimento within the range, while the classification month
        ' always comes from @DtInicio.
        sqlSb.AppendLine("       And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
        ' Coupons and items flagged as excluded are left out.
        sqlSb.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        sqlSb.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")
        sqlSb.AppendLine("       And IcmsStDoKardex.Cd_Kardex Is NULL")
        sqlSb.AppendLine("       And ItemCupomFiscal.No_SitTributaria IN ('010','110','210','310','410','510','610','710',")
        sqlSb.AppendLine("                                                '030','130','230','330','430','530','630','730',")
        sqlSb.AppendLine("                                                '060','160','260','360','460','560','660','760')")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("----1.2) Atualizar a tabela 'IcmsStDoKardex', com base na tabela 'Kardex'")
        sqlSb.AppendLine("UPDATE IcmsStDoKardex")
        ' The update recomputes the four columns it owns and leaves Vl_UnitarioSemIcmsSt
        ' unchanged.
        sqlSb.AppendLine("SET    Vl_BaseCalculoIcmsST = Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2),")
        sqlSb.AppendLine("       Tx_AliquotaIcmsST = ClassificacaoFiscalProduto.Tx_IcmsStAnterior, ")
        sqlSb.AppendLine("       Vl_IcmsST = Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2),")
        sqlSb.AppendLine("       Vl_IcmsSTPorUnidade = Round(Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100, 2) / NullIf(ItemCupomFiscal.Qt_Unidade, 0), 6)")
        sqlSb.AppendLine("FROM   CupomFiscal")
        sqlSb.AppendLine("       INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sqlSb.AppendLine("                  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sqlSb.AppendLine("                  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sqlSb.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And Kardex.Cd_Kardex = ItemCupomFiscal.Cd_Kardex")
        sqlSb.AppendLine("       INNER JOIN ClassificacaoFiscalProduto On ClassificacaoFiscalProduto.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ClassificacaoFiscalProduto.Cd_Produto = ItemCupomFiscal.Cd_Produto")
        sqlSb.AppendLine("                  And No_Ano = Year(@DtInicio)")
        sqlSb.AppendLine("                  And No_Mes = Month(@DtInicio)")
        sqlSb.AppendLine("       INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sqlSb.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlSb.AppendLine("       And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
        sqlSb.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        sqlSb.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")
        sqlSb.AppendLine("       And ItemCupomFiscal.No_SitTributaria IN ('010','110','210','310','410','510','610','710',")
        sqlSb.AppendLine("                                                '030','130','230','330','430','530','630','730',")
        sqlSb.AppendLine("                                                '060','160','260','360','460','560','660','760')")
        ' The per-unit tolerance here is 0.001, looser than the 0.0001 used for the other columns.
        ' When Qt_Unidade is zero, the per-unit comparison is null and does not trigger an update
        ' by itself.
        sqlSb.AppendLine("       And (Abs(IcmsStDoKardex.Vl_BaseCalculoIcmsST - Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2), 2)) > 0.0001")
        sqlSb.AppendLine("            Or Abs(IcmsStDoKardex.Tx_AliquotaIcmsST - ClassificacaoFiscalProduto.Tx_IcmsStAnterior) > 0.0001")
        sqlSb.AppendLine("            Or Abs(Round(IcmsStDoKardex.Vl_IcmsST, 2) - Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda, 2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100, 2)) > 0.0001")
        sqlSb.AppendLine("            Or Abs(IcmsStDoKardex.Vl_IcmsSTPorUnidade - Round(Round(Round(ItemCupomFiscal.Qt_Unidade * ItemCupomFiscal.Vl_UnitVenda,2) * ClassificacaoFiscalProduto.Tx_IcmsStAnterior / 100,2) / NullIf(ItemCupomFiscal.Qt_Unidade, 0),6)) > 0.001)")
        sqlSb.AppendLine("")
        sqlSb.AppendLine("----1.3) Exclui os registros que não são ST, mas exite registro na tabela 'IcmsStDoKardex'")
        ' The delete has no join to ClassificacaoFiscalProduto, so it also removes rows for
        ' products that have no classification row. It still skips excluded coupons and items,
        ' leaving their IcmsStDoKardex rows in place.
        sqlSb.AppendLine("DELETE IcmsStDoKardex")
        sqlSb.AppendLine("FROM   CupomFiscal")
        sqlSb.AppendLine("       INNER JOIN ItemCupomFiscal On ItemCupomFiscal.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And ItemCupomFiscal.No_Impressora = CupomFiscal.No_Impressora")
        sqlSb.AppendLine("                  And ItemCupomFiscal.No_CupomFiscal = CupomFiscal.No_CupomFiscal")
        sqlSb.AppendLine("                  And ItemCupomFiscal.Dt_Emissao = CupomFiscal.Dt_Emissao")
        sqlSb.AppendLine("       INNER JOIN Kardex On Kardex.Cd_PessoaUsuaria = ItemCupomFiscal.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And Kardex.Cd_Kardex = ItemCupomFiscal.Cd_Kardex")
        sqlSb.AppendLine("       INNER JOIN IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        sqlSb.AppendLine("                  And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        sqlSb.AppendLine("WHERE  CupomFiscal.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sqlSb.AppendLine("       And CupomFiscal.Dt_Movimento Between @DtInicio And @DtFinal")
        sqlSb.AppendLine("       And ItemCupomFiscal.No_SitTributaria Not IN ('010','110','210','310','410','510','610','710',")
        sqlSb.AppendLine("                                                    '030','130','230','330','430','530','630','730',")
        sqlSb.AppendLine("                                                    '060','160','260','360','460','560','660','760')")
        sqlSb.AppendLine("       And CupomFiscal.Ic_Excluido = 0")
        sqlSb.AppendLine("       And ItemCupomFiscal.Ic_Excluido = 0")
        sqlSb.AppendLine("")

        ' The insert, update and delete are returned together as one batch, in that order.
        Return sqlSb.ToString()

    End Function

End Class
