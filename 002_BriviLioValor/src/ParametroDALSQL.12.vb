' Builds the T-SQL text of an ALTER PROCEDURE for IcmsStDoEstoque_Atualizar, one line at a time,
' and returns it without running anything. The procedure works inside a single transaction for one
' user from @Dt_Inicio onward. It first reconciles IcmsStDoEstoque with Kardex by deleting,
' updating and inserting daily totals per product and Cd_TipoKardex. It then walks each product
' with Cd_TipoKardex 1 through its days in date order. Each day's final ICMS ST per unit becomes
' the next day's initial value, giving a chained weighted average. Every step reports failure
' through @Ds_Erro and a jump to one shared rollback label, and success commits with @No_Retorno
' set to 0.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte2"

    ''' <summary>
    ''' The function returns the whole script as one string. T-SQL requires ALTER PROCEDURE to open
    ''' its batch, so only SQL comment lines may come before it. The text holds no GO separator, so
    ''' the procedure body runs to the very end of the string, including the cursor cleanup after
    ''' the FIM label.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1386Parte2Sql() As String

        Dim Criterio As StringBuilder

        ' Each SQL line gets its own AppendLine so that a trailing line comment, such as the one
        ' after Cd_TipoKardex = 1, ends at the line break. If the lines were joined without
        ' breaks, the rest of that statement would be commented out.
        Criterio = New StringBuilder
        ' The header block is made only of SQL comments and has no effect on the procedure itself.
        Criterio.AppendLine("-- ============================================================")
        Criterio.AppendLine("-- Author:		Joao Exemplo")
        Criterio.AppendLine("-- Create date: 17/05/2019")
        Criterio.AppendLine("-- Description:	Alterada")
        Criterio.AppendLine("-- ============================================================")
        Criterio.AppendLine("")
        Criterio.AppendLine("ALTER PROCEDURE IcmsStDoEstoque_Atualizar")
        ' The caller passes the user and the first day to recalculate. Results come back through
        ' the two OUTPUT parameters: @No_Retorno is 0 after commit and 1 after rollback. @Ds_Erro
        ' is empty on success, or holds the failing step's message with ERROR_MESSAGE appended.
        Criterio.AppendLine("   @Cd_PessoaUsuaria As integer,")
        Criterio.AppendLine("   @Dt_Inicio As Date,")
        Criterio.AppendLine("   @No_Retorno as integer OUTPUT,")
        Criterio.AppendLine("   @Ds_Erro as Varchar(300) OUTPUT")
        Criterio.AppendLine("AS")
        ' Every change from here to COMMIT belongs to this one transaction, so a failure in any
        ' later step also undoes the deletes, updates and inserts made by earlier steps.
        Criterio.AppendLine("   BEGIN TRAN")
        ' Quantities use Numeric(15,3) and per-unit ICMS ST values use decimal(15,6). The cursor
        ' fetches below assign into these variables by position, so their order and types must
        ' stay in step with the cursor select lists.
        Criterio.AppendLine("   DECLARE @Cd_Produto As integer")
        Criterio.AppendLine("   DECLARE @Cd_TipoKardex As integer")
        Criterio.AppendLine("   DECLARE @Qt_EstoqueInicial As Numeric(15,3)")
        Criterio.AppendLine("   DECLARE @Qt_Compras As Numeric(15,3)")
        Criterio.AppendLine("   DECLARE @Vl_IcmsStEntradaPorUnidade As decimal(15,6)")
        Criterio.AppendLine("   DECLARE @Vl_IcmsStInicialCalculado As decimal(15,6)")
        Criterio.AppendLine("   DECLARE @Vl_IcmsStFinalCalculado As  decimal(15,6)")
        Criterio.AppendLine("   DECLARE @Qt_EstoqueFinal As Numeric(15,3)")
        Criterio.AppendLine("   DECLARE @Dt_Movimento As Date")
        Criterio.AppendLine("")
        Criterio.AppendLine("   -- **********************************************************************************************************************************")
        Criterio.AppendLine("   -- INICIO Tranferencia dos dados entre a tabela Kardex e IcmsStDoEstoque, os dados são transferidos somados por dia e tipo de estoque")
        Criterio.AppendLine("   ")
        Criterio.AppendLine("   -- Excluir os 'IcmsStDoEstoque' sem 'IcmsStDoKardex'")
        Criterio.AppendLine("   BEGIN TRY")
        ' Deletes daily IcmsStDoEstoque rows for the user on or after @Dt_Inicio. The two LEFT
        ' JOINs leave IcmsStDoKardex.Cd_Kardex NULL exactly when the matching Estoque day has no
        ' Kardex row linked to IcmsStDoKardex, and such days lose their stored totals here.
        Criterio.AppendLine("      DELETE   IcmsStDoEstoque")
        Criterio.AppendLine("      FROM     Estoque")
        Criterio.AppendLine("               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        Criterio.AppendLine("			   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        Criterio.AppendLine("			              And Produto.Cd_Produto = Estoque.Cd_Produto")
        Criterio.AppendLine("               LEFT JOIN  Kardex ON Kardex.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And Kardex.Cd_Produto = Estoque.Cd_Produto")
        Criterio.AppendLine("                          And Kardex.Dt_Movimento = Estoque.Dt_Movimento")
        Criterio.AppendLine("                          And Kardex.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        Criterio.AppendLine("               LEFT JOIN  IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        Criterio.AppendLine("      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("               And Estoque.Dt_Movimento >= @Dt_Inicio")
        ' The second branch of the OR also matches any row whose product has No_SitTributaria
        ' '060', whatever its Kardex links are.
        Criterio.AppendLine("               And (IcmsStDoKardex.Cd_Kardex IS NULL Or Produto.No_SitTributaria = '060')")
        Criterio.AppendLine("   END TRY")
        Criterio.AppendLine("   BEGIN CATCH")
        ' Each CATCH records which step failed and jumps to ERROS, so no later step runs.
        Criterio.AppendLine("      SET @Ds_Erro = 'Erro ao excluir IcmsStDoEstoque sem IcmsStDoKardex (' + ERROR_MESSAGE() + ')'")
        Criterio.AppendLine("      GOTO Erros")
        Criterio.AppendLine("   END CATCH")
        Criterio.AppendLine("       ")
        Criterio.AppendLine("   -- Alterar o 'IcmsStDoEstoque', nos casos em que já existe a linha no 'IcmsStDoEstoque'")
        Criterio.AppendLine("   BEGIN TRY")
        ' Aggregates Kardex rows linked to IcmsStDoKardex per user, product, day and
        ' Cd_TipoKardex. Only keys that already have an IcmsStDoEstoque row are included, and only
        ' groups whose totals differ from the stored ones are kept.
        Criterio.AppendLine("      SELECT   Kardex.Cd_PessoaUsuaria,")
        Criterio.AppendLine("               Kardex.Cd_Produto,")
        Criterio.AppendLine("               Kardex.Dt_Movimento,")
        Criterio.AppendLine("               Kardex.Cd_TipoKardex,")
        ' Qt_Compras sums only movements of type 10, while the per-unit entry value below averages
        ' over types 10 to 19. The two figures can therefore draw on different rows.
        Criterio.AppendLine("			   Sum(Case When Kardex.Cd_TipoMovimentoKardex = 10 Then Kardex.Qt_Unidade")
        Criterio.AppendLine("			            Else 0")
        Criterio.AppendLine("			       End) As Qt_Compras,")
        ' The per-unit entry value is the sum of Vl_IcmsST, each rounded to cents, divided by the
        ' quantity of types 10 to 19. The CASE yields 0 when that quantity is not positive, so
        ' there is no division by zero. Example: 4 units with 10.004 and 6 units with 15.00 give
        ' (10.00 + 15.00) / 10 = 2.500000.
        Criterio.AppendLine("               Convert(decimal(15,6),IsNull(Case When IsNull(Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End),0) > 0 Then ")
        Criterio.AppendLine("                                                      Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Vl_IcmsST,2) Else 0 End) /")
        Criterio.AppendLine("                                                      Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End)")
        Criterio.AppendLine("                                                 Else 0")
        Criterio.AppendLine("                                            End,0)) As Vl_IcmsStEntradaPorUnidade,")
        Criterio.AppendLine("			   Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Kardex.Qt_Unidade")
        Criterio.AppendLine("			            Else 0")
        Criterio.AppendLine("			       End) As Qt_UnidadeVendida,")
        ' The sold value rounds each movement's quantity times unit price to cents before summing,
        ' so it matches the sum of rounded line totals rather than one rounded grand total.
        Criterio.AppendLine("			   Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)")
        Criterio.AppendLine("			            Else 0")
        Criterio.AppendLine("			       End) As Vl_TotalVendido")
        ' SELECT INTO creates #EstoqueAlterar with the columns and types of this select list. The
        ' table must not already exist in the session, or the statement fails into the CATCH.
        Criterio.AppendLine("      INTO     #EstoqueAlterar")
        Criterio.AppendLine("      FROM     Kardex")
        Criterio.AppendLine("               INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        Criterio.AppendLine("               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And Estoque.Cd_Produto = Kardex.Cd_Produto")
        Criterio.AppendLine("                          And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
        Criterio.AppendLine("                          And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        Criterio.AppendLine("			   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        Criterio.AppendLine("			              And Produto.Cd_Produto = Estoque.Cd_Produto")
        Criterio.AppendLine("               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        Criterio.AppendLine("      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("               And Kardex.Dt_Movimento >= @Dt_Inicio")
        Criterio.AppendLine("			   And Produto.No_SitTributaria = '060'")
        ' The stored IcmsStDoEstoque columns are added to the grouping so that HAVING can compare
        ' them with the fresh aggregates.
        Criterio.AppendLine("      GROUP BY Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("              ,Kardex.Cd_Produto")
        Criterio.AppendLine("              ,Kardex.Dt_Movimento")
        Criterio.AppendLine("              ,Kardex.Cd_TipoKardex")
        Criterio.AppendLine("			  ,IcmsStDoEstoque.Qt_Compras")
        Criterio.AppendLine("              ,IcmsStDoEstoque.Vl_IcmsStEntradaPorUnidade")
        Criterio.AppendLine("			  ,IcmsStDoEstoque.Vl_TotalVendido")
        Criterio.AppendLine("			  ,IcmsStDoEstoque.Qt_UnidadeVendida")
        ' HAVING keeps a group only when at least one of the four aggregates differs from the
        ' stored value, so rows whose totals already match are not updated. The per-unit
        ' expression is repeated in full because HAVING cannot refer to a SELECT alias.
        Criterio.AppendLine("      HAVING   Convert(Decimal(15,6),IsNull(Case When IsNull(Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End),0) > 0 Then ")
        Criterio.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Vl_IcmsST,2) Else 0 End) /")
        Criterio.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End)")
        Criterio.AppendLine("                                          Else 0")
        Criterio.AppendLine("                                     End,0)) <> IcmsStDoEstoque.Vl_IcmsStEntradaPorUnidade")
        Criterio.AppendLine("			   Or Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Kardex.Qt_Unidade")
        Criterio.AppendLine("			               Else 0")
        Criterio.AppendLine("			          End) <> Qt_UnidadeVendida")
        Criterio.AppendLine("			   Or Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)")
        Criterio.AppendLine("			               Else 0")
        Criterio.AppendLine("			          End) <> Vl_TotalVendido")
        Criterio.AppendLine("			   Or Sum(Case When Kardex.Cd_TipoMovimentoKardex = 10 Then Kardex.Qt_Unidade")
        Criterio.AppendLine("			               Else 0")
        Criterio.AppendLine("			          End) <> Qt_Compras")
        Criterio.AppendLine("        ")
        ' Copies the changed totals back by matching all four key columns. The initial and final
        ' per-unit values are left for the calculation loop further down.
        Criterio.AppendLine("      UPDATE   IcmsStDoEstoque")
        Criterio.AppendLine("      SET      Qt_Compras = #EstoqueAlterar.Qt_Compras,")
        Criterio.AppendLine("	           Vl_IcmsStEntradaPorUnidade = #EstoqueAlterar.Vl_IcmsStEntradaPorUnidade,")
        Criterio.AppendLine("	           Qt_UnidadeVendida = #EstoqueAlterar.Qt_UnidadeVendida,")
        Criterio.AppendLine("	           Vl_TotalVendido = #EstoqueAlterar.Vl_TotalVendido")
        Criterio.AppendLine("      FROM     #EstoqueAlterar")
        Criterio.AppendLine("               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = #EstoqueAlterar.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = #EstoqueAlterar.Cd_Produto")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = #EstoqueAlterar.Dt_Movimento")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = #EstoqueAlterar.Cd_TipoKardex")
        Criterio.AppendLine("   END TRY")
        Criterio.AppendLine("   BEGIN CATCH")
        Criterio.AppendLine("      SET @Ds_Erro = 'Erro ao alterar o IcmsStDoEstoque (' + ERROR_MESSAGE() + ')'")
        Criterio.AppendLine("      GOTO Erros")
        Criterio.AppendLine("   END CATCH")
        Criterio.AppendLine("      ")
        Criterio.AppendLine("   -- Incluir o que não existe em 'IcmsStDoEstoque'")
        Criterio.AppendLine("   BEGIN TRY")
        ' Inserts one row for each user, product, day and Cd_TipoKardex that has Kardex movements
        ' but no IcmsStDoEstoque row yet.
        Criterio.AppendLine("      INSERT INTO IcmsStDoEstoque (")
        Criterio.AppendLine("               Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("              ,Cd_Produto")
        Criterio.AppendLine("              ,Dt_Movimento")
        Criterio.AppendLine("              ,Cd_TipoKardex")
        Criterio.AppendLine("			  ,Qt_Compras")
        Criterio.AppendLine("              ,Vl_IcmsStInicialPorUnidade")
        Criterio.AppendLine("              ,Vl_IcmsStEntradaPorUnidade")
        Criterio.AppendLine("              ,Vl_IcmsStFinalPorUnidade")
        Criterio.AppendLine("			  ,Qt_UnidadeVendida")
        Criterio.AppendLine("			  ,Vl_TotalVendido)")
        ' Values are matched to the column list by position, so this SELECT must keep the same
        ' order. The last, unaliased SUM fills Vl_TotalVendido.
        Criterio.AppendLine("      SELECT   Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("              ,Kardex.Cd_Produto")
        Criterio.AppendLine("              ,Kardex.Dt_Movimento")
        Criterio.AppendLine("              ,Kardex.Cd_TipoKardex")
        Criterio.AppendLine("			  ,Sum(Case When Kardex.Cd_TipoMovimentoKardex = 10 Then Kardex.Qt_Unidade")
        Criterio.AppendLine("			            Else 0")
        Criterio.AppendLine("			       End) As Qt_Compras")
        ' Initial and final per-unit values start at 0 and are filled in by the calculation loop
        ' in the next section.
        Criterio.AppendLine("              ,0 As Vl_IcmsStInicialPorUnidade")
        Criterio.AppendLine("              ,Convert(Decimal(15,6),IsNull(Case When IsNull(Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End),0) > 0 Then ")
        Criterio.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Vl_IcmsST,2) Else 0 End) /")
        Criterio.AppendLine("                                              Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End)")
        Criterio.AppendLine("                                         Else 0")
        Criterio.AppendLine("                                    End,0)) As Vl_IcmsStEntradaPorUnidade")
        Criterio.AppendLine("              ,0 As Vl_IcmsStFinalPorUnidade")
        Criterio.AppendLine("			  ,Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Kardex.Qt_Unidade")
        Criterio.AppendLine("			            Else 0")
        Criterio.AppendLine("			       End) As Qt_UnidadeVendida")
        Criterio.AppendLine("			  ,Sum(Case When Kardex.Cd_TipoMovimentoKardex = 20 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,2)")
        Criterio.AppendLine("			            Else 0")
        Criterio.AppendLine("			       End)")
        Criterio.AppendLine("      FROM     Kardex")
        Criterio.AppendLine("               INNER JOIN Estoque On Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And Estoque.Cd_Produto = Kardex.Cd_Produto")
        Criterio.AppendLine("                          And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
        Criterio.AppendLine("                          And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        Criterio.AppendLine("			   INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        Criterio.AppendLine("			              And Produto.Cd_Produto = Estoque.Cd_Produto")
        ' IcmsStDoKardex is joined here with no filter on it, so every Kardex row in the group
        ' counts, linked or not.
        Criterio.AppendLine("               LEFT JOIN  IcmsStDoKardex On IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        Criterio.AppendLine("               LEFT JOIN  IcmsStDoEstoque On IcmsStDoEstoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_Produto = Kardex.Cd_Produto")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Dt_Movimento = Kardex.Dt_Movimento")
        Criterio.AppendLine("                          And IcmsStDoEstoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        Criterio.AppendLine("      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("               And Kardex.Dt_Movimento >= @Dt_Inicio")
        Criterio.AppendLine("			   And Produto.No_SitTributaria = '060'")
        ' The LEFT JOIN to IcmsStDoEstoque combined with this IS NULL test keeps only keys that
        ' have no stored row. This stops the insert from duplicating a row that the update step
        ' handled.
        Criterio.AppendLine("               And IcmsStDoEstoque.Dt_Movimento Is NULL")
        Criterio.AppendLine("      GROUP BY Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("              ,Kardex.Cd_Produto")
        Criterio.AppendLine("              ,Kardex.Dt_Movimento")
        Criterio.AppendLine("              ,Kardex.Cd_TipoKardex")
        Criterio.AppendLine("      ")
        ' #EstoqueAlterar is needed only until the update above has run. If this block fails
        ' before the DROP, the local temporary table is removed when the procedure finishes.
        Criterio.AppendLine("      DROP TABLE #EstoqueAlterar")
        Criterio.AppendLine("   End Try")
        Criterio.AppendLine("   BEGIN Catch")
        Criterio.AppendLine("      Set @Ds_Erro = 'Erro ao incluir IcmsStDoEstoque (' + ERROR_MESSAGE() + ')'")
        Criterio.AppendLine("      GOTO Erros")
        Criterio.AppendLine("   END CATCH")
        Criterio.AppendLine("   ")
        Criterio.AppendLine("   -- FIM Tranferencia dos dados entre a tabela Kardex e IcmsStDoEstoque, os dados são transferidos somados por dia e tipo de estoque")
        Criterio.AppendLine("   -- *******************************************************************************************************************************")
        Criterio.AppendLine("")
        Criterio.AppendLine("   -- *******************************************************************************************************************************")
        Criterio.AppendLine("   -- INICIO Calculo do estoque e do custo médio")
        Criterio.AppendLine("   BEGIN TRY")
        Criterio.AppendLine("")
        Criterio.AppendLine("      -- Obtém um combinação de produto e tipo Kardex que existe no banco de dados, mais abaixo vai ter um laço onde vai varrer")
        Criterio.AppendLine("      -- cada uma dessas linhas para atualizar o estoque")
        ' Lists each product with Cd_TipoKardex 1 that has Kardex rows linked to IcmsStDoKardex
        ' from @Dt_Inicio on. Grouping makes each product appear once, and ORDER BY 1,2 visits
        ' them by product code.
        Criterio.AppendLine("      DECLARE Db_Cursor01 CURSOR FOR")
        Criterio.AppendLine("                SELECT   Kardex.Cd_Produto,")
        Criterio.AppendLine("                         Kardex.Cd_TipoKardex")
        Criterio.AppendLine("                FROM     Kardex")
        Criterio.AppendLine("                         INNER JOIN IcmsStDoKardex ON IcmsStDoKardex.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        Criterio.AppendLine("                                    And IcmsStDoKardex.Cd_Kardex = Kardex.Cd_Kardex")
        Criterio.AppendLine("                WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("                         And Kardex.Dt_Movimento >= @Dt_Inicio")
        Criterio.AppendLine("                         And Kardex.Cd_TipoKardex = 1 -- Produto para revenda")
        Criterio.AppendLine("                GROUP BY Kardex.Cd_PessoaUsuaria,")
        Criterio.AppendLine("                         Kardex.Cd_Produto,")
        Criterio.AppendLine("                         Kardex.Cd_TipoKardex")
        Criterio.AppendLine("                ORDER BY 1,2")
        Criterio.AppendLine("      ")
        Criterio.AppendLine("      OPEN Db_Cursor01")
        Criterio.AppendLine("      ")
        ' Standard cursor loop: one FETCH before the WHILE and another as the last statement of
        ' the body. Without that second fetch, @@FETCH_STATUS would stay 0 and the loop would
        ' never end.
        Criterio.AppendLine("      FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex")
        Criterio.AppendLine("      WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        Criterio.AppendLine("          BEGIN")
        Criterio.AppendLine("		      -- Obtem os valores iniciais")
        Criterio.AppendLine("			  SET @Vl_IcmsStInicialCalculado = 0")
        ' The starting value is the final per-unit value of the latest IcmsStDoEstoque day before
        ' @Dt_Inicio for this product and Cd_TipoKardex. ISNULL turns "no such day" into 0.
        Criterio.AppendLine("              SET @Vl_IcmsStFinalCalculado = IsNull((SELECT   TOP 1")
        Criterio.AppendLine("			                                                  IcmsStDoEstoque.Vl_IcmsStFinalPorUnidade")
        Criterio.AppendLine("			                                         FROM     IcmsStDoEstoque")
        Criterio.AppendLine("			                                         WHERE    IcmsStDoEstoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("			                                                  And IcmsStDoEstoque.Cd_Produto = @Cd_Produto")
        Criterio.AppendLine("			                                                  And IcmsStDoEstoque.Dt_Movimento < @Dt_Inicio")
        Criterio.AppendLine("			                                                  And IcmsStDoEstoque.Cd_TipoKardex = @Cd_TipoKardex")
        Criterio.AppendLine("			                                         ORDER BY IcmsStDoEstoque.Dt_Movimento Desc),0)")
        Criterio.AppendLine("")
        ' When the stored value is missing or not positive, the code falls back to the most recent
        ' qualifying entry-note item. If none qualifies, the chain starts from 0.
        Criterio.AppendLine("			  If @Vl_IcmsStFinalCalculado <= 0")
        Criterio.AppendLine("			     BEGIN")
        Criterio.AppendLine("                    SET @Vl_IcmsStFinalCalculado = IsNull((SELECT   TOP 1 ")
        ' The per-unit value of one note item is prior ST, plus item ST, plus base times rate over
        ' 100, all divided by the item quantity and rounded to six places. Example: 0 + 12 + 100 *
        ' 18 / 100 = 30 over 10 units gives 3.000000.
        Criterio.AppendLine("                                                                    Round((ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + (Vl_BaseCalculoIcms * Tx_Icms / 100)) / ItemNotaEntrada.Qt_UnidadeItem,6) As Vl_IcmsSTPorUnidade")
        Criterio.AppendLine("                                                           FROM     NotaEntrada")
        Criterio.AppendLine("                                                                    INNER JOIN ItemNotaEntrada ON ItemNotaEntrada.Cd_PessoaUsuaria = NotaEntrada.Cd_PessoaUsuaria")
        Criterio.AppendLine("                                                                               And ItemNotaEntrada.No_Entrada = NotaEntrada.No_Entrada")
        Criterio.AppendLine("	                                                                INNER JOIN Kardex ON Kardex.Cd_PessoaUsuaria = ItemNotaEntrada.Cd_PessoaUsuaria")
        Criterio.AppendLine("	                                                                           And Kardex.Cd_Kardex = ItemNotaEntrada.Cd_Kardex")
        Criterio.AppendLine("                                                           WHERE    NotaEntrada.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("                                                                    And NotaEntrada.Dt_Entrega < @Dt_Inicio")
        Criterio.AppendLine("					                                        	    And Kardex.Cd_TipoKardex = @Cd_TipoKardex")
        Criterio.AppendLine("					                                        	    And ItemNotaEntrada.Cd_ProdutoItem = @Cd_Produto")
        ' Only items with tax situation '060', '010' or '030' and a positive sum of the three
        ' amounts qualify. TOP 1 with ORDER BY Dt_Emissao Desc picks the latest issue date among
        ' notes delivered before @Dt_Inicio.
        Criterio.AppendLine("                                                            	    And ItemNotaEntrada.No_SitTributaria IN ('060','010','030')")
        Criterio.AppendLine("																	And (ItemNotaEntrada.Vl_IcmsStAnterior + ItemNotaEntrada.Vl_IcmsSTItem + Vl_BaseCalculoIcms) > 0")
        Criterio.AppendLine("					                                       ORDER BY NotaEntrada.Dt_Emissao Desc),0)")
        Criterio.AppendLine("				 END")
        Criterio.AppendLine("			  ")
        Criterio.AppendLine("			  --Varre as linhas para ir calculando")
        ' Reads this product's days from @Dt_Inicio on, in date order. The INNER JOIN skips
        ' Estoque days that have no IcmsStDoEstoque row. Date order is required because each day
        ' starts from the previous day's result.
        Criterio.AppendLine("              DECLARE Db_Cursor02 CURSOR FOR")
        Criterio.AppendLine("                      SELECT   Estoque.Dt_Movimento,")
        Criterio.AppendLine("                               Estoque.Qt_EstoqueInicial,")
        Criterio.AppendLine("							   IcmsStDoEstoque.Qt_Compras,")
        Criterio.AppendLine("                               --Estoque.Qt_Entradas,")
        Criterio.AppendLine("                               IcmsStDoEstoque.Vl_IcmsStEntradaPorUnidade,")
        Criterio.AppendLine("                               Estoque.Qt_EstoqueFinal")
        Criterio.AppendLine("                      FROM     Estoque")
        Criterio.AppendLine("                               INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        Criterio.AppendLine("                                          And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        Criterio.AppendLine("                                          And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        Criterio.AppendLine("                                          And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        Criterio.AppendLine("                      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("                               And Estoque.Cd_Produto = @Cd_Produto")
        Criterio.AppendLine("                               And Estoque.Cd_TipoKardex = @Cd_TipoKardex")
        Criterio.AppendLine("                               And Estoque.Dt_Movimento >= @Dt_Inicio")
        Criterio.AppendLine("                      ORDER BY Estoque.Dt_Movimento")
        Criterio.AppendLine("              ")
        Criterio.AppendLine("              OPEN Db_Cursor02")
        Criterio.AppendLine("              ")
        ' The fetch targets must follow the cursor's select list: date, opening stock, purchases,
        ' entry value and closing stock.
        Criterio.AppendLine("              FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento,@Qt_EstoqueInicial, @Qt_Compras, @Vl_IcmsStEntradaPorUnidade, @Qt_EstoqueFinal")
        Criterio.AppendLine("                  WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        Criterio.AppendLine("                      BEGIN")
        ' Each day opens at the previous day's final value. For the first day, that is the
        ' starting value found above.
        Criterio.AppendLine("                          SET @Vl_IcmsStInicialCalculado = @Vl_IcmsStFinalCalculado ")
        Criterio.AppendLine("")
        ' Takes a weighted average of the opening stock at the opening value and the day's
        ' purchases at the entry value. Example: 10 units at 2.000000 plus 5 units at 3.500000
        ' give (20 + 17.5) / 15 = 2.500000, stored with six decimals.
        Criterio.AppendLine("                          If (@Qt_EstoqueInicial + @Qt_Compras) > 0 ")
        Criterio.AppendLine("                                SET @Vl_IcmsStFinalCalculado = ((@Qt_EstoqueInicial * @Vl_IcmsStInicialCalculado) + (@Qt_Compras * @Vl_IcmsStEntradaPorUnidade)) / (@Qt_EstoqueInicial + @Qt_Compras)")
        Criterio.AppendLine("                          Else")
        ' When opening stock plus purchases is not positive there is nothing to average, so the
        ' day's entry value is carried forward. That value is 0 on days with no type 10 to 19
        ' quantity.
        Criterio.AppendLine("                                SET @Vl_IcmsStFinalCalculado = @Vl_IcmsStEntradaPorUnidade")
        Criterio.AppendLine("                          ")
        ' Writes both per-unit values for the day. The extra condition skips rows that already
        ' hold these values, so repeated runs only touch days that changed.
        Criterio.AppendLine("                          UPDATE IcmsStDoEstoque")
        Criterio.AppendLine("                          SET    Vl_IcmsStInicialPorUnidade = @Vl_IcmsStInicialCalculado,")
        Criterio.AppendLine("                                 Vl_IcmsStFinalPorUnidade = @Vl_IcmsStFinalCalculado")
        Criterio.AppendLine("                          WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Criterio.AppendLine("                                 And Cd_Produto = @Cd_Produto")
        Criterio.AppendLine("                                 And Dt_Movimento = @Dt_Movimento")
        Criterio.AppendLine("                                 And Cd_TipoKardex = @Cd_TipoKardex")
        Criterio.AppendLine("                                 And (Vl_IcmsStInicialPorUnidade <> @Vl_IcmsStInicialCalculado")
        Criterio.AppendLine("                                      Or Vl_IcmsStFinalPorUnidade <> @Vl_IcmsStFinalCalculado)")
        Criterio.AppendLine("                 ")
        Criterio.AppendLine("                          FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento,@Qt_EstoqueInicial, @Qt_Compras, @Vl_IcmsStEntradaPorUnidade, @Qt_EstoqueFinal")
        Criterio.AppendLine("                      END")
        Criterio.AppendLine("           ")
        ' Db_Cursor02 is closed and deallocated on every pass so that the DECLARE with the same
        ' name can succeed for the next product.
        Criterio.AppendLine("             CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.")
        Criterio.AppendLine("             DEALLOCATE Db_Cursor02")
        Criterio.AppendLine("           ")
        ' Advances the outer cursor. Db_Cursor01 itself is closed only in the cleanup after FIM.
        Criterio.AppendLine("             FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex")
        Criterio.AppendLine("          END   ")
        Criterio.AppendLine("   END TRY")
        ' An error anywhere in the nested loops lands here with both cursors possibly still open.
        ' The cleanup after FIM releases them.
        Criterio.AppendLine("   BEGIN CATCH")
        Criterio.AppendLine("      Set @Ds_Erro = 'Erro ao calcular o ICMS ST do estoque (' + ERROR_MESSAGE() + ')'")
        Criterio.AppendLine("      GOTO Erros")
        Criterio.AppendLine("   END CATCH")
        Criterio.AppendLine("   -- FIM Calculo do estoque e do custo médio")
        Criterio.AppendLine("   -- **************************************************************************************************************************")
        Criterio.AppendLine("   ")
        ' Reached only when every step succeeded. The output parameters are set before the jump
        ' past the rollback.
        Criterio.AppendLine("   COMMIT")
        Criterio.AppendLine("   SET @Ds_Erro = ''")
        Criterio.AppendLine("   SET @No_Retorno = 0")
        Criterio.AppendLine("   GOTO FIM")
        ' Shared target of every CATCH: it undoes all work in the transaction, flags failure, and
        ' then falls through into FIM for cursor cleanup.
        Criterio.AppendLine("ERROS:")
        Criterio.AppendLine("   ROLLBACK")
        Criterio.AppendLine("   SET @No_Retorno = 1")
        Criterio.AppendLine("")
        ' Runs on both the success and error paths. Each CLOSE and DEALLOCATE sits in its own TRY
        ' with an empty CATCH because the cursor may never have been declared, or may already be
        ' gone, as Db_Cursor02 is after a normal run. The error is swallowed and the next cleanup
        ' step still runs.
        Criterio.AppendLine("FIM:")
        Criterio.AppendLine("   BEGIN TRY")
        Criterio.AppendLine("      CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.")
        Criterio.AppendLine("   END TRY")
        Criterio.AppendLine("   BEGIN CATCH")
        Criterio.AppendLine("      ")
        Criterio.AppendLine("   END CATCH")
        Criterio.AppendLine("")
        Criterio.AppendLine("   BEGIN TRY")
        Criterio.AppendLine("      DEALLOCATE Db_Cursor01")
        Criterio.AppendLine("   END TRY")
        Criterio.AppendLine("   BEGIN CATCH")
        Criterio.AppendLine("      ")
        Criterio.AppendLine("   END CATCH ")
        Criterio.AppendLine("")
        ' Db_Cursor02 can still be open here only when an error left the inner loop early.
        ' Otherwise these two statements fail quietly.
        Criterio.AppendLine("   BEGIN TRY")
        Criterio.AppendLine("      CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.")
        Criterio.AppendLine("   END TRY")
        Criterio.AppendLine("   BEGIN CATCH")
        Criterio.AppendLine("      ")
        Criterio.AppendLine("   END CATCH")
        Criterio.AppendLine("")
        Criterio.AppendLine("   BEGIN TRY")
        Criterio.AppendLine("      DEALLOCATE Db_Cursor02")
        Criterio.AppendLine("   END TRY")
        Criterio.AppendLine("   BEGIN CATCH")
        Criterio.AppendLine("      ")
        Criterio.AppendLine("   END CATCH")
        Criterio.AppendLine("")

        ' The result is the full script text. Building it has no side effects, so the function can
        ' be called any number of times.
        Return Criterio.ToString()

    End Function

#End Region

End Class
