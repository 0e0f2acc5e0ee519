Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Atualização de estrutura do banco"

  ''' <summary>
  ''' Returns the text of an ALTER PROCEDURE for IcmsStDoEstoque_Atualizar. The procedure must
  ''' already exist, and the text must run as its own batch, because SQL Server requires ALTER
  ''' PROCEDURE to be the first statement of a batch.
  ''' </summary>
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1372Sql() As String
    Dim strComando As New StringBuilder
    strComando.AppendLine("ALTER PROCEDURE IcmsStDoEstoque_Atualizar")
    strComando.AppendLine("   @Cd_PessoaUsuaria As integer,")
    strComando.AppendLine("   @Dt_Inicio As Date,")
    strComando.AppendLine("   @No_Retorno as integer OUTPUT,")
    strComando.AppendLine("   @Ds_Erro as Varchar(300) OUTPUT")
    strComando.AppendLine("AS")
    strComando.AppendLine("   BEGIN TRAN")
    strComando.AppendLine("   DECLARE @Cd_Produto As integer")
    strComando.AppendLine("   DECLARE @Cd_TipoKardex As integer")
    strComando.AppendLine("   DECLARE @Qt_EstoqueInicial As Numeric(15,3)")
    strComando.AppendLine("   DECLARE @Qt_Entradas As Numeric(15,3)")
    ' Per-unit values are held with 6 decimal places and quantities with 3, so averages of small
    ' tax amounts do not collapse to zero.
    strComando.AppendLine("   DECLARE @Vl_IcmsStEntradaPorUnidade As decimal(15,6)")
    strComando.AppendLine("   DECLARE @Vl_IcmsStInicialCalculado As decimal(15,6)")
    strComando.AppendLine("   DECLARE @Vl_IcmsStFinalCalculado As  decimal(15,6)")
    strComando.AppendLine("   DECLARE @Qt_EstoqueFinal As Numeric(15,3)")
    strComando.AppendLine("   DECLARE @Dt_Movimento As Date")
    strComando.AppendLine("")
    strComando.AppendLine("   -- **********************************************************************************************************************************")
    strComando.AppendLine("   -- INICIO Tranferencia dos dados entre a tabela Kardex e IcmsStDoEstoque, os dados são transferidos somados por dia e tipo de estoque")
    strComando.AppendLine("   ")
    ' A row is removed when its Estoque day has no Kardex line, or when any Kardex line of that
    ' day has no IcmsStDoKardex match. The insert step below rebuilds the row from every Kardex
    ' line of that day that still exists. Only rows from @Dt_Inicio onward that have a matching
    ' Estoque row are affected.
    strComando.AppendLine("   -- Excluir os 'IcmsStDoEstoque' sem 'IcmsStDoKardex'")
    strComando.AppendLine("   BEGIN TRY")
    strComando.AppendLine("      DELETE   IcmsStDoEstoque")
    strComando.AppendLine("      FROM     Estoque")
    strComando.AppendLine("               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
    strComando.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
    strComando.AppendLine("               LEFT JOIN  Kardex ON Kardex.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And Kardex.Cd_Produto = Estoque.Cd_Produto")
    strComando.AppendLine("                          And Kardex.Dt_Movimento = Estoque.Dt_Movimento")
    strComando.AppendLine("                          And Kardex.Cd_TipoKardex = Estoque.Cd_TipoKardex")
    strComando.AppendLine("               LEFT JOIN  IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
    strComando.AppendLine("      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("               And Estoque.Dt_Movimento >= @Dt_Inicio")
    strComando.AppendLine("               And IcmsStDoKardex.Cd_Kardex IS NULL")
    strComando.AppendLine("   END TRY")
    strComando.AppendLine("   BEGIN CATCH")
    strComando.AppendLine("      SET @Ds_Erro = 'Erro ao excluir IcmsStDoEstoque sem IcmsStDoKardex (' + ERROR_MESSAGE() + ')'")
    strComando.AppendLine("      GOTO Erros")
    strComando.AppendLine("   END CATCH")
    strComando.AppendLine("       ")
    strComando.AppendLine("   -- Alterar o 'IcmsStDoEstoque', nos casos em que já existe a linha no 'IcmsStDoEstoque'")
    strComando.AppendLine("   BEGIN TRY")
    strComando.AppendLine("      SELECT   Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("              ,Kardex.Cd_Produto")
    strComando.AppendLine("              ,Kardex.Dt_Movimento")
    strComando.AppendLine("              ,Kardex.Cd_TipoKardex")
    ' Movement types 10 to 19 count as entries and type 20 as sales. The ST of each line is
    ' rounded to 2 places before summing. Example: 12.345 rounds to 12.35; with 7.65 more, that is
    ' 20.00 over 20 units = 1.000000. With no entry quantity the value is 0, which avoids dividing
    ' by zero.
    strComando.AppendLine("              ,Convert(decimal(15,6),IsNull(Case When IsNull(Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End),0) > 0 Then ")
    strComando.AppendLine("                                                      Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Vl_IcmsST,2) Else 0 End) /")
    strComando.AppendLine("                                                      Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End)")
    strComando.AppendLine("                                                 Else 0")
    strComando.AppendLine("                                            End,0)) As Vl_IcmsStEntradaPorUnidade,")
    strComando.AppendLine("			   Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Kardex.Qt_Unidade")
    strComando.AppendLine("			            Else 0")
    strComando.AppendLine("			       End) As Qt_UnidadeVendida,")
    ' Each sale line is rounded before summing. Example: 3 units at 1.335 gives 4.005, which
    ' rounds to 4.01.
    strComando.AppendLine("			   Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)")
    strComando.AppendLine("			            Else 0")
    strComando.AppendLine("			       End) As Vl_TotalVendido")
    strComando.AppendLine("      INTO     #EstoqueAlterar")
    strComando.AppendLine("      FROM     Kardex")
    strComando.AppendLine("               INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
    strComando.AppendLine("               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And Estoque.Cd_Produto = Kardex.Cd_Produto")
    strComando.AppendLine("                          And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
    strComando.AppendLine("                          And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
    strComando.AppendLine("               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
    strComando.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
    strComando.AppendLine("      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("               And Kardex.Dt_Movimento >= @Dt_Inicio")
    strComando.AppendLine("      GROUP BY Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("              ,Kardex.Cd_Produto")
    strComando.AppendLine("              ,Kardex.Dt_Movimento")
    strComando.AppendLine("              ,Kardex.Cd_TipoKardex")
    strComando.AppendLine("              ,IcmsStDoEstoque.Vl_IcmsStEntradaPorUnidade")
    strComando.AppendLine("			  ,IcmsStDoEstoque.Vl_TotalVendido")
    strComando.AppendLine("			  ,IcmsStDoEstoque.Qt_UnidadeVendida")
    ' IcmsStDoEstoque columns are in the GROUP BY so that HAVING can compare them with the
    ' recalculated sums. Only groups where at least one value changed reach #EstoqueAlterar, so
    ' the UPDATE below rewrites changed rows only.
    strComando.AppendLine("      HAVING   Convert(Decimal(15,6),IsNull(Case When IsNull(Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End),0) > 0 Then ")
    strComando.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Vl_IcmsST,2) Else 0 End) /")
    strComando.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End)")
    strComando.AppendLine("                                          Else 0")
    strComando.AppendLine("                                     End,0)) <> IcmsStDoEstoque.Vl_IcmsStEntradaPorUnidade")
    strComando.AppendLine("			   Or Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Kardex.Qt_Unidade")
    strComando.AppendLine("			               Else 0")
    strComando.AppendLine("			          End) <> Qt_UnidadeVendida")
    strComando.AppendLine("			   Or Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)")
    strComando.AppendLine("			               Else 0")
    strComando.AppendLine("			          End) <> Vl_TotalVendido")
    strComando.AppendLine("        ")
    strComando.AppendLine("      UPDATE   IcmsStDoEstoque")
    strComando.AppendLine("      SET      Vl_IcmsStEntradaPorUnidade = #EstoqueAlterar.Vl_IcmsStEntradaPorUnidade,")
    strComando.AppendLine("	           Qt_UnidadeVendida = #EstoqueAlterar.Qt_UnidadeVendida,")
    strComando.AppendLine("	           Vl_TotalVendido = #EstoqueAlterar.Vl_TotalVendido")
    strComando.AppendLine("      FROM     #EstoqueAlterar")
    strComando.AppendLine("               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = #EstoqueAlterar.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = #EstoqueAlterar.Cd_Produto")
    strComando.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = #EstoqueAlterar.Dt_Movimento")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = #EstoqueAlterar.Cd_TipoKardex")
    strComando.AppendLine("   END TRY")
    strComando.AppendLine("   BEGIN CATCH")
    strComando.AppendLine("      SET @Ds_Erro = 'Erro ao alterar o IcmsStDoEstoque (' + ERROR_MESSAGE() + ')'")
    strComando.AppendLine("      GOTO Erros")
    strComando.AppendLine("   END CATCH")
    strComando.AppendLine("      ")
    strComando.AppendLine("   -- Incluir o que não existe em 'IcmsStDoEstoque'")
    strComando.AppendLine("   BEGIN TRY")
    strComando.AppendLine("      INSERT INTO IcmsStDoEstoque (")
    strComando.AppendLine("               Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("              ,Cd_Produto")
    strComando.AppendLine("              ,Dt_Movimento")
    strComando.AppendLine("              ,Cd_TipoKardex")
    strComando.AppendLine("              ,Vl_IcmsStInicialPorUnidade")
    strComando.AppendLine("              ,Vl_IcmsStEntradaPorUnidade")
    strComando.AppendLine("              ,Vl_IcmsStFinalPorUnidade")
    strComando.AppendLine("			  ,Qt_UnidadeVendida")
    strComando.AppendLine("			  ,Vl_TotalVendido)")
    strComando.AppendLine("      SELECT   Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("              ,Kardex.Cd_Produto")
    strComando.AppendLine("              ,Kardex.Dt_Movimento")
    strComando.AppendLine("              ,Kardex.Cd_TipoKardex")
    ' Initial and final per-unit values start at 0 here. They are filled by the cursor loop below,
    ' but only for Cd_TipoKardex 1 and only for products that have Kardex lines linked to
    ' IcmsStDoKardex.
    strComando.AppendLine("              ,0 As Vl_IcmsStInicialPorUnidade")
    strComando.AppendLine("              ,Convert(Decimal(15,6),IsNull(Case When IsNull(Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End),0) > 0 Then ")
    strComando.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Vl_IcmsST,2) Else 0 End) /")
    strComando.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End)")
    strComando.AppendLine("                                         Else 0")
    strComando.AppendLine("                                    End,0)) As Vl_IcmsStEntradaPorUnidade")
    strComando.AppendLine("              ,0 As Vl_IcmsStFinalPorUnidade")
    strComando.AppendLine("			  ,Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Kardex.Qt_Unidade")
    strComando.AppendLine("			            Else 0")
    strComando.AppendLine("			       End) As Qt_UnidadeVendida")
    strComando.AppendLine("			  ,Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)")
    strComando.AppendLine("			            Else 0")
    strComando.AppendLine("			       End)")
    strComando.AppendLine("      FROM     Kardex")
    strComando.AppendLine("               INNER JOIN Estoque On Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And Estoque.Cd_Produto = Kardex.Cd_Produto")
    strComando.AppendLine("                          And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
    strComando.AppendLine("                          And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
    strComando.AppendLine("               LEFT JOIN  IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
    strComando.AppendLine("               LEFT JOIN  IcmsStDoEstoque On IcmsStDoEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = Kardex.Cd_Produto")
    strComando.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = Kardex.Dt_Movimento")
    strComando.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
    strComando.AppendLine("      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("               And Kardex.Dt_Movimento >= @Dt_Inicio")
    ' A NULL here means no IcmsStDoEstoque row exists yet for that user, product, day and Kardex
    ' type. This keeps the insert from duplicating rows that the update step already handled.
    strComando.AppendLine("               And IcmsStDoEstoque.Dt_Movimento Is NULL")
    strComando.AppendLine("      GROUP BY Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("              ,Kardex.Cd_Produto")
    strComando.AppendLine("              ,Kardex.Dt_Movimento")
    strComando.AppendLine("              ,Kardex.Cd_TipoKardex")
    strComando.AppendLine("      ")
    strComando.AppendLine("      DROP TABLE #EstoqueAlterar")
    strComando.AppendLine("   End Try")
    strComando.AppendLine("   BEGIN Catch")
    strComando.AppendLine("      Set @Ds_Erro = 'Erro ao incluir IcmsStDoEstoque (' + ERROR_MESSAGE() + ')'")
    strComando.AppendLine("      GOTO Erros")
    strComando.AppendLine("   END CATCH")
    strComando.AppendLine("   ")
    strComando.AppendLine("   -- FIM Tranferencia dos dados entre a tabela Kardex e IcmsStDoEstoque, os dados são transferidos somados por dia e tipo de estoque")
    strComando.AppendLine("   -- *******************************************************************************************************************************")
    strComando.AppendLine("")
    strComando.AppendLine("   -- *******************************************************************************************************************************")
    ' This calculation must run after the transfer above. It reads Vl_IcmsStEntradaPorUnidade from
    ' IcmsStDoEstoque, and it only visits days that have both an Estoque row and an
    ' IcmsStDoEstoque row.
    strComando.AppendLine("   -- INICIO Calculo do estoque e do custo médio")
    strComando.AppendLine("   BEGIN TRY")
    strComando.AppendLine("")
    strComando.AppendLine("      -- Obtém um combinação de produto e tipo Kardex que existe no banco de dados, mais abaixo vai ter um laço onde vai varrer")
    strComando.AppendLine("      -- cada uma dessas linhas para atualizar o estoque")
    ' Db_Cursor01 is deliberately left open after its loop ends; it is closed here at FIM. The
    ' empty CATCH blocks keep CLOSE and DEALLOCATE from raising a second error on the failure
    ' path, where the cursor may not have been declared or opened yet.
    strComando.AppendLine("      DECLARE Db_Cursor01 CURSOR FOR")
    strComando.AppendLine("                SELECT   Kardex.Cd_Produto,")
    strComando.AppendLine("                         Kardex.Cd_TipoKardex")
    strComando.AppendLine("                FROM     Kardex")
    strComando.AppendLine("                         INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
    strComando.AppendLine("                                    And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
    strComando.AppendLine("                WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("                         And Kardex.Dt_Movimento >= @Dt_Inicio")
    ' Only Kardex type 1 is recalculated. Rows of other types keep whatever initial and final
    ' values they already hold.
    strComando.AppendLine("                         And Kardex.Cd_TipoKardex = 1 -- Produto para revenda")
    strComando.AppendLine("                GROUP BY Kardex.Cd_PessoaUsuaria,")
    strComando.AppendLine("                         Kardex.Cd_Produto,")
    strComando.AppendLine("                         Kardex.Cd_TipoKardex")
    ' The sort is by select-list position, so products are visited by Cd_Produto, then
    ' Cd_TipoKardex.
    strComando.AppendLine("                ORDER BY 1,2")
    strComando.AppendLine("      ")
    strComando.AppendLine("      OPEN Db_Cursor01")
    strComando.AppendLine("      ")
    strComando.AppendLine("      FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex")
    strComando.AppendLine("      WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
    strComando.AppendLine("          BEGIN")
    strComando.AppendLine("			  SET @Vl_IcmsStInicialCalculado = 0")
    ' The seed is the final per-unit value of the latest IcmsStDoEstoque day before @Dt_Inicio. If
    ' that day holds 0, or no earlier day exists, the invoice fallback below is used.
    strComando.AppendLine("              SET @Vl_IcmsStFinalCalculado = IsNull((SELECT   TOP 1")
    strComando.AppendLine("			                                                  IcmsStDoEstoque.Vl_IcmsStFinalPorUnidade")
    strComando.AppendLine("			                                         FROM     IcmsStDoEstoque")
    strComando.AppendLine("			                                         WHERE    IcmsStDoEstoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("			                                                  And IcmsStDoEstoque.Cd_Produto = @Cd_Produto")
    strComando.AppendLine("			                                                  And IcmsStDoEstoque.Dt_Movimento < @Dt_Inicio")
    strComando.AppendLine("			                                                  And IcmsStDoEstoque.Cd_TipoKardex = @Cd_TipoKardex")
    strComando.AppendLine("			                                         ORDER BY IcmsStDoEstoque.Dt_Movimento Desc),0)")
    strComando.AppendLine("")
    strComando.AppendLine("			  If @Vl_IcmsStFinalCalculado <= 0")
    strComando.AppendLine("			     BEGIN")
    strComando.AppendLine("                    SET @Vl_IcmsStFinalCalculado = IsNull((SELECT   TOP 1 ")
    ' The fallback is the latest purchase invoice delivered before @Dt_Inicio whose item has tax
    ' situation 060, 010 or 030. Example: 4.50 previous ST + 3.00 item ST + 100 base at 18%
    ' (18.00) = 25.50; divided by 10 units and rounded to 6 places, that gives 2.550000. If no
    ' invoice matches, the seed is 0.
    strComando.AppendLine("                                                                    Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / ItemNotaEntrada.Qt_UnidadeItem,6) As Vl_IcmsSTPorUnidade")
    strComando.AppendLine("                                                           FROM     NotaEntrada")
    strComando.AppendLine("                                                                    INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
    strComando.AppendLine("                                                                               And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
    strComando.AppendLine("	                                                                INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
    strComando.AppendLine("	                                                                           And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
    strComando.AppendLine("                                                           WHERE    NotaEntrada.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("                                                                    And NotaEntrada.Dt_Entrega < @Dt_Inicio")
    strComando.AppendLine("					                                        	    And Kardex.Cd_TipoKardex = @Cd_TipoKardex")
    strComando.AppendLine("					                                        	    And ItemNotaEntrada.Cd_ProdutoItem = @Cd_Produto")
    strComando.AppendLine("                                                            	    And ItemNotaEntrada.No_SitTributaria IN ('060','010','030')")
    strComando.AppendLine("																And (ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + Vl_BaseCalculoIcms) > 0")
    strComando.AppendLine("					                                       ORDER BY NotaEntrada.Dt_Emissao Desc),0)")
    strComando.AppendLine("				 END")
    strComando.AppendLine("			  ")
    strComando.AppendLine("              DECLARE Db_Cursor02 CURSOR FOR")
    strComando.AppendLine("                      SELECT   Estoque.Dt_Movimento,")
    strComando.AppendLine("                               Estoque.Qt_EstoqueInicial,")
    strComando.AppendLine("                               Estoque.Qt_Entradas,")
    strComando.AppendLine("                               IcmsStDoEstoque.Vl_IcmsStEntradaPorUnidade,")
    strComando.AppendLine("                               Estoque.Qt_EstoqueFinal")
    strComando.AppendLine("                      FROM     Estoque")
    strComando.AppendLine("                               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
    strComando.AppendLine("                                          And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
    strComando.AppendLine("                                          And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
    strComando.AppendLine("                                          And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
    strComando.AppendLine("                      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("                               And Estoque.Cd_Produto = @Cd_Produto")
    strComando.AppendLine("                               And Estoque.Cd_TipoKardex = @Cd_TipoKardex")
    strComando.AppendLine("                               And Estoque.Dt_Movimento >= @Dt_Inicio")
    strComando.AppendLine("                      ORDER BY Estoque.Dt_Movimento")
    strComando.AppendLine("              ")
    strComando.AppendLine("              OPEN Db_Cursor02")
    strComando.AppendLine("              ")
    strComando.AppendLine("              FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento,@Qt_EstoqueInicial, @Qt_Entradas, @Vl_IcmsStEntradaPorUnidade, @Qt_EstoqueFinal")
    strComando.AppendLine("                  WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
    strComando.AppendLine("                      BEGIN")
    ' Each day starts from the previous day's final per-unit value, so Db_Cursor02 must run in
    ' ascending Dt_Movimento order. The first day starts from the seed value found above.
    strComando.AppendLine("                          SET @Vl_IcmsStInicialCalculado = @Vl_IcmsStFinalCalculado ")
    strComando.AppendLine("")
    strComando.AppendLine("                          If (@Qt_EstoqueInicial + @Qt_Entradas) > 0 ")
    ' This is a weighted average of the stock held at the start of the day and the stock that came
    ' in. Example: 10 units at 2.000000 plus 30 entering at 3.000000 gives (20 + 90) / 40 =
    ' 2.750000.
    strComando.AppendLine("                                SET @Vl_IcmsStFinalCalculado = ((@Qt_EstoqueInicial * @Vl_IcmsStInicialCalculado) + (@Qt_Entradas * @Vl_IcmsStEntradaPorUnidade)) / (@Qt_EstoqueInicial + @Qt_Entradas)")
    strComando.AppendLine("                          Else")
    ' When opening stock plus entries is zero or negative there is nothing to weight, so the day's
    ' entry value per unit becomes the final value. That entry value is 0 on days with no entries.
    strComando.AppendLine("                                SET @Vl_IcmsStFinalCalculado = @Vl_IcmsStEntradaPorUnidade")
    strComando.AppendLine("                          ")
    strComando.AppendLine("                          UPDATE IcmsStDoEstoque")
    strComando.AppendLine("                          SET    Vl_IcmsStInicialPorUnidade = @Vl_IcmsStInicialCalculado,")
    strComando.AppendLine("                                 Vl_IcmsStFinalPorUnidade = @Vl_IcmsStFinalCalculado")
    strComando.AppendLine("                          WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strComando.AppendLine("                                 And Cd_Produto = @Cd_Produto")
    strComando.AppendLine("                                 And Dt_Movimento = @Dt_Movimento")
    strComando.AppendLine("                                 And Cd_TipoKardex = @Cd_TipoKardex")
    ' Rows whose stored values already match are skipped, so unchanged days are not rewritten.
    strComando.AppendLine("                                 And (Vl_IcmsStInicialPorUnidade <> @Vl_IcmsStInicialCalculado")
    strComando.AppendLine("                                      Or Vl_IcmsStFinalPorUnidade <> @Vl_IcmsStFinalCalculado)")
    strComando.AppendLine("                 ")
    strComando.AppendLine("                          FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento,@Qt_EstoqueInicial, @Qt_Entradas, @Vl_IcmsStEntradaPorUnidade, @Qt_EstoqueFinal")
    strComando.AppendLine("                      END")
    strComando.AppendLine("           ")
    strComando.AppendLine("             CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.")
    ' Db_Cursor02 is declared again for every product. It must be closed and deallocated before
    ' the next product, or the next DECLARE fails because a cursor with that name already exists.
    strComando.AppendLine("             DEALLOCATE Db_Cursor02")
    strComando.AppendLine("           ")
    strComando.AppendLine("             FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex")
    strComando.AppendLine("          END   ")
    strComando.AppendLine("   END TRY")
    strComando.AppendLine("   BEGIN CATCH")
    strComando.AppendLine("      Set @Ds_Erro = 'Erro ao calcular o ICMS ST do estoque (' + ERROR_MESSAGE() + ')'")
    strComando.AppendLine("      GOTO Erros")
    strComando.AppendLine("   END CATCH")
    strComando.AppendLine("   -- FIM Calculo do estoque e do custo médio")
    strComando.AppendLine("   -- **************************************************************************************************************************")
    strComando.AppendLine("   ")
    ' All steps share one transaction. A failure in any TRY block jumps to ERROS and rolls back
    ' every change made since BEGIN TRAN.
    strComando.AppendLine("   COMMIT")
    ' On success the procedure returns @No_Retorno 0 and an empty @Ds_Erro. On failure it returns
    ' 1 and @Ds_Erro names the step that failed together with the SQL Server message.
    strComando.AppendLine("   SET @Ds_Erro = ''")
    strComando.AppendLine("   SET @No_Retorno = 0")
    strComando.AppendLine("   GOTO FIM")
    strComando.AppendLine("ERROS:")
    strComando.AppendLine("   ROLLBACK")
    strComando.AppendLine("   SET @No_Retorno = 1")
    strComando.AppendLine("")
    strComando.AppendLine("FIM:")
    strComando.AppendLine("   BEGIN TRY")
    strComando.AppendLine("      CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.")
    strComando.AppendLine("   END TRY")
    strComando.AppendLine("   BEGIN CATCH")
    strComando.AppendLine("      ")
    strComando.AppendLine("   END CATCH")
    strComando.AppendLine("")
    strComando.AppendLine("   BEGIN TRY")
    strComando.AppendLine("      DEALLOCATE Db_Cursor01")
    strComando.AppendLine("   END TRY")
    strComando.AppendLine("   BEGIN CATCH")
    strComando.AppendLine("      ")
    strComando.AppendLine("   END CATCH ")

    Return strComando.ToString()
  End Function


  '[TFS - 1373]
  Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1373Parte1Sql() As String
    Dim strComando As New StringBuilder

    ' The key columns match the filter columns, and the INCLUDE columns let queries that read only
    ' these fields be answered from the index without reading the table.
    strComando.AppendLine("CREATE NONCLUSTERED INDEX ExtratoTEF01")
    strComando.AppendLine("ON ExtratoTEF (Cd_PessoaUsuaria,Ic_Duplicado)")
    strComando.AppendLine("INCLUDE (Cd_ExtratoTef,Vl_Transacao,No_DocumentoFiscal)")
    strComando.AppendLine("")
    strComando.AppendLine("CREATE NONCLUSTERED INDEX TransacaoTEF01")
    strComando.AppendLine("ON TransacaoTEF (Cd_PessoaUsuaria,No_OrigemTransacao)")
    strComando.AppendLine("INCLUDE (No_TransacaoTEF,No_Transacao,Vl_Transacao,Cd_Abastecimento)")
    strComando.AppendLine("")
    strComando.AppendLine("CREATE NONCLUSTERED INDEX ExtratoTEF02")
    strComando.AppendLine("ON ExtratoTEF (Cd_PessoaUsuaria,Vl_Transacao,No_DocumentoFiscal,Ic_Duplicado)")
    strComando.AppendLine("INCLUDE (Cd_ExtratoTef)")
    strComando.AppendLine("")
    ' There is no WHERE clause, so both flags are set to '1' for every user row.
    strComando.AppendLine("UpDate Usuario")
    strComando.AppendLine("Set    FlCCliente_C = '1'")
    strComando.AppendLine("      ,FlCCliente_I = '1'")
    strComando.AppendLine("")
    ' Each statement changes only the row with that exact Cd_TipoRecebimento. If the code does not
    ' exist, nothing is updated and no error is raised.
    strComando.AppendLine("UpDate TipoRecebimento")
    strComando.AppendLine("Set    Cd_ModoAutorizacaoRecebimento = 6")
    strComando.AppendLine("Where  Cd_TipoRecebimento = 196")
    strComando.AppendLine("")
    strComando.AppendLine("UpDate TipoRecebimento")
    strComando.AppendLine("Set    Cd_ModoAutorizacaoRecebimento = 5")
    strComando.AppendLine("Where  Cd_TipoRecebimento = 197")
    strComando.AppendLine("")


    Return strComando.ToString()
  End Function

#End Region

End Class
