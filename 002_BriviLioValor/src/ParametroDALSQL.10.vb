' Builds, as one string, the T-SQL text of an ALTER PROCEDURE for Estoque_AtualizarEstoque.
' Nothing here runs the SQL, so the caller must send the returned text to the database. The
' procedure works on one @Cd_PessoaUsuaria inside a single transaction. It runs four stages in
' order: reprice some Kardex rows, bring the daily Estoque totals in line with Kardex from
' @Dt_Inicio, recompute running stock and average cost with nested cursors, then copy costs and
' stock into Produto. Each stage reads what the earlier one wrote, and any caught error rolls
' everything back and returns @No_Retorno = 1.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Atualizar Estrutura Do Banco Para Versao 1377"

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1377Parte3Sql() As String
        ' Each AppendLine call adds one SQL line plus a line break. The breaks are needed: several
        ' lines carry a trailing '--' comment, such as the WHILE lines and CLOSE Db_Cursor02.
        ' T-SQL treats everything up to the end of the line as comment, so joining lines without
        ' breaks would comment out the code that follows.
        Dim stbComandoSql As New StringBuilder

        stbComandoSql.AppendLine("-- ============================================================")
        stbComandoSql.AppendLine("-- Author:		Autor Exemplo")
        stbComandoSql.AppendLine("-- Create date: 26/04/2019")
        stbComandoSql.AppendLine("-- Description:	Alterada")
        stbComandoSql.AppendLine("-- ============================================================")
        stbComandoSql.AppendLine("")
        ' ALTER PROCEDURE succeeds only when the procedure already exists, and SQL Server requires
        ' it to be the first statement of its batch, so the returned text has to be sent as a
        ' batch of its own. @Cd_PessoaUsuaria restricts every stage to one user's rows, and
        ' @Dt_Inicio marks the first day whose Estoque rows are rebuilt. The two OUTPUT parameters
        ' are the only results: 0 and a cleared message on success, 1 and a stage-specific message
        ' on failure.
        stbComandoSql.AppendLine("ALTER PROCEDURE Estoque_AtualizarEstoque")
        stbComandoSql.AppendLine("   @Cd_PessoaUsuaria As integer,")
        stbComandoSql.AppendLine("   @Dt_Inicio As Date,")
        stbComandoSql.AppendLine("   @No_Retorno as integer OUTPUT,")
        stbComandoSql.AppendLine("   @Ds_Erro as Varchar(300) OUTPUT")
        stbComandoSql.AppendLine("AS")
        ' The transaction is opened before the first write. Every path through the procedure ends
        ' either at COMMIT or at the ROLLBACK under ERROS, so a failure in a late stage also
        ' undoes the Kardex repricing and the Estoque changes made by earlier stages.
        stbComandoSql.AppendLine("   BEGIN TRAN")
        ' These variables are shared by the two cursor loops of the calculation stage. @Cd_Produto
        ' and @Cd_TipoKardex receive the outer cursor's pair, and @Dt_Movimento with the entry and
        ' exit values receive each inner row. The four *Calculado variables carry the running
        ' stock and average cost from one day to the next.
        stbComandoSql.AppendLine("   DECLARE @Cd_Produto As integer")
        stbComandoSql.AppendLine("   DECLARE @Cd_TipoKardex As integer")
        stbComandoSql.AppendLine("   DECLARE @Qt_Entradas Numeric(15,3)")
        stbComandoSql.AppendLine("   DECLARE @Vl_CustoMedioEntrada Money")
        stbComandoSql.AppendLine("   DECLARE @Qt_Saidas Numeric(15,3)")
        stbComandoSql.AppendLine("   DECLARE @Qt_EstoqueInicialCalculado Numeric(15,3)")
        stbComandoSql.AppendLine("   DECLARE @Vl_CustoMedioInicialCalculado Money")
        stbComandoSql.AppendLine("   DECLARE @Qt_EstoqueFinalCalculado Numeric(15,3)")
        stbComandoSql.AppendLine("   DECLARE @Vl_CustoMedioFinalCalculado Money")
        stbComandoSql.AppendLine("   DECLARE @Dt_Movimento As Date")
        stbComandoSql.AppendLine("   ")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   -- INICIO: Para as sobras e as perdas, atribui ao Vl_Unitário o valor de custo da última compra")
        ' Reprices Kardex rows of movement types 11, 14, 21 and 24 with the Vl_Unitario of the
        ' latest type-10 row for the same user and product, dated on or before the row's own date.
        ' Example: with type-10 rows on day 3 at 5.00 and day 9 at 6.00, a type-21 row on day 12
        ' gets 6.00 and one on day 5 gets 5.00. One on day 1 finds no earlier type-10 row, so
        ' IsNull sets it to 0. Types 11 and 14 fall in the 10 to 19 range summed as entries below,
        ' so their new prices feed the daily entry average.
        stbComandoSql.AppendLine("   Update Kardex")
        stbComandoSql.AppendLine("   SET    Vl_Unitario = IsNull((SELECT   TOP 1")
        stbComandoSql.AppendLine("                                         KardexUltimoCusto.Vl_Unitario")
        stbComandoSql.AppendLine("                                FROM     Kardex As KardexUltimoCusto")
        stbComandoSql.AppendLine("                                Where    KardexUltimoCusto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                         And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10")
        stbComandoSql.AppendLine("                                         And KardexUltimoCusto.Cd_Produto = Kardex.Cd_Produto")
        stbComandoSql.AppendLine("                                         And KardexUltimoCusto.Dt_Movimento <= Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("                                ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0)")
        ' The left join keeps Kardex rows that have no Estoque row with the same key yet, so
        ' they are repriced as well. This step is not bounded by @Dt_Inicio, so it covers the
        ' user's whole history.
        stbComandoSql.AppendLine("   FROM   Kardex")
        stbComandoSql.AppendLine("          LEFT JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                     And Estoque.Cd_Produto = Kardex.Cd_Produto")
        stbComandoSql.AppendLine("                     And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("                     And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        stbComandoSql.AppendLine("   WHERE  Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Rows that already hold the looked-up price are left out, so only real changes are
        ' written. The lookup is repeated here because the WHERE clause cannot refer to the value
        ' computed in SET.
        stbComandoSql.AppendLine("          And Kardex.Cd_TipoMovimentoKardex IN (11,14,21,24)")
        stbComandoSql.AppendLine("          And Kardex.Vl_Unitario <> IsNull((SELECT   TOP 1")
        stbComandoSql.AppendLine("                                                     KardexUltimoCusto.Vl_Unitario")
        stbComandoSql.AppendLine("                                            FROM     Kardex As KardexUltimoCusto")
        stbComandoSql.AppendLine("                                            Where    KardexUltimoCusto.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                                     And KardexUltimoCusto.Cd_TipoMovimentoKardex = 10")
        stbComandoSql.AppendLine("                                                     And KardexUltimoCusto.Cd_Produto = Kardex.Cd_Produto")
        stbComandoSql.AppendLine("                                                     And KardexUltimoCusto.Dt_Movimento <= Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("                                            ORDER BY KardexUltimoCusto.Dt_Movimento Desc),0)")
        stbComandoSql.AppendLine("   -- FIM: Para as sobras e as perdas, atribui ao Vl_Unitário o valor de custo da última compra")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   ")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   -- INICIO Tranferencia dos dados entre a tabela Kardex e Estoque, os dados são transferidos somados por dia e tipo de estoque")
        stbComandoSql.AppendLine("   ")
        stbComandoSql.AppendLine("   -- Excluir os Estoques sem Kardex")
        stbComandoSql.AppendLine("   BEGIN TRY")
        stbComandoSql.AppendLine("")
        ' Dependent IcmsStDoEstoque rows go first. They are reached through their Estoque row, so
        ' if Estoque were deleted first this join would no longer find them and they would stay
        ' behind. Both deletes use the same filter and so target the same keys.
        stbComandoSql.AppendLine("      DELETE IcmsStDoEstoque")
        stbComandoSql.AppendLine("	  FROM     Estoque")
        stbComandoSql.AppendLine("	           INNER JOIN IcmsStDoEstoque ON IcmsStDoEstoque.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("			              And IcmsStDoEstoque.Cd_Produto = Estoque.Cd_Produto")
        stbComandoSql.AppendLine("						  And IcmsStDoEstoque.Dt_Movimento = Estoque.Dt_Movimento")
        stbComandoSql.AppendLine("						  And IcmsStDoEstoque.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        stbComandoSql.AppendLine("               LEFT JOIN Kardex ON Kardex.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                         And Kardex.Cd_Produto = Estoque.Cd_Produto")
        stbComandoSql.AppendLine("                         And Kardex.Dt_Movimento = Estoque.Dt_Movimento")
        stbComandoSql.AppendLine("                         And Kardex.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        stbComandoSql.AppendLine("      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("               And Estoque.Dt_Movimento >= @Dt_Inicio")
        ' The LEFT JOIN together with Kardex.Dt_Movimento IS NULL keeps only Estoque rows from
        ' @Dt_Inicio on whose user, product, day and Kardex type have no Kardex row at all. An
        ' example is a day whose movements were all removed from Kardex.
        stbComandoSql.AppendLine("               And Kardex.Dt_Movimento IS NULL")
        stbComandoSql.AppendLine("")
        stbComandoSql.AppendLine("      DELETE   Estoque")
        stbComandoSql.AppendLine("      FROM     Estoque")
        stbComandoSql.AppendLine("               LEFT JOIN Kardex ON Kardex.Cd_PessoaUsuaria = Estoque.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                         And Kardex.Cd_Produto = Estoque.Cd_Produto")
        stbComandoSql.AppendLine("                         And Kardex.Dt_Movimento = Estoque.Dt_Movimento")
        stbComandoSql.AppendLine("                         And Kardex.Cd_TipoKardex = Estoque.Cd_TipoKardex")
        stbComandoSql.AppendLine("      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("               And Estoque.Dt_Movimento >= @Dt_Inicio")
        stbComandoSql.AppendLine("               And Kardex.Dt_Movimento IS NULL")
        stbComandoSql.AppendLine("   END TRY")
        stbComandoSql.AppendLine("   BEGIN CATCH")
        ' Each stage has its own TRY/CATCH, which records the failing stage together with the
        ' server's message and jumps to the rollback label. The rest of that stage and all later
        ' stages are then skipped.
        stbComandoSql.AppendLine("      SET @Ds_Erro = 'Erro ao excluir estoque sem Kardex (' + ERROR_MESSAGE() + ')'")
        stbComandoSql.AppendLine("      GOTO Erros")
        stbComandoSql.AppendLine("   END CATCH")
        stbComandoSql.AppendLine("       ")
        stbComandoSql.AppendLine("   -- Alterar o estoque, nos casos em que já existe a linha no Estoque")
        stbComandoSql.AppendLine("   BEGIN TRY")
        ' Aggregates Kardex from @Dt_Inicio per user, product, day and Kardex type, keeping only
        ' keys that already have an Estoque row (INNER JOIN). Types 10 to 19 add to Qt_Entradas
        ' and types 20 to 29 add to Qt_Saidas; other types count in neither. The entry average is
        ' the sum of each entry's Round(quantity × price, 6) divided by the entry quantity.
        ' Example: 2 units at 10.00 and 3 units at 15.00 give (20 + 45) / 5 = 13.00.
        stbComandoSql.AppendLine("      SELECT   Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("              ,Kardex.Cd_Produto")
        stbComandoSql.AppendLine("              ,Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("              ,Kardex.Cd_TipoKardex")
        ' Initial and final columns are filled with 0 here and written that way by the UPDATE
        ' below; the calculation stage later recomputes them for every day from @Dt_Inicio.
        stbComandoSql.AppendLine("              ,0 As Qt_EstoqueInicial")
        stbComandoSql.AppendLine("              ,0 As Vl_CustoMedioInicial")
        stbComandoSql.AppendLine("              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                        Else 0")
        stbComandoSql.AppendLine("                   End) As Qt_Entradas")
        ' The outer Case guards the division: a day whose entry quantity is not positive gets an
        ' entry average of 0 instead of a division by zero.
        stbComandoSql.AppendLine("              ,Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then ")
        stbComandoSql.AppendLine("                                       Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)")
        stbComandoSql.AppendLine("                                  Else 0")
        stbComandoSql.AppendLine("                                  End) /")
        stbComandoSql.AppendLine("                             Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                                      Else 0")
        stbComandoSql.AppendLine("                                 End)")
        stbComandoSql.AppendLine("                    Else 0")
        stbComandoSql.AppendLine("               End As Vl_CustoMedioEntrada")
        stbComandoSql.AppendLine("              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                        Else 0")
        stbComandoSql.AppendLine("                   End) As Qt_Saidas")
        stbComandoSql.AppendLine("              ,0 As Qt_EstoqueFinal")
        stbComandoSql.AppendLine("              ,0 As Vl_CustoMedioFinal")
        ' SELECT ... INTO creates #EstoqueAlterar with column types taken from these expressions,
        ' so it needs no separate CREATE TABLE.
        stbComandoSql.AppendLine("      INTO     #EstoqueAlterar")
        stbComandoSql.AppendLine("      FROM     Kardex")
        stbComandoSql.AppendLine("               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                          And Estoque.Cd_Produto = Kardex.Cd_Produto")
        stbComandoSql.AppendLine("                          And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("                          And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        stbComandoSql.AppendLine("      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("               And Kardex.Dt_Movimento >= @Dt_Inicio")
        stbComandoSql.AppendLine("      GROUP BY Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("              ,Kardex.Cd_Produto")
        stbComandoSql.AppendLine("              ,Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("              ,Kardex.Cd_TipoKardex")
        ' The Estoque columns are in GROUP BY only so that HAVING can reference them; a column
        ' outside GROUP BY can't be used there without an aggregate.
        stbComandoSql.AppendLine("              ,Estoque.Qt_Entradas")
        stbComandoSql.AppendLine("              ,Estoque.Vl_CustoMedioEntrada")
        stbComandoSql.AppendLine("              ,Estoque.Qt_Saidas")
        ' Only keys whose entries, entry average or exits differ from what Estoque holds go into
        ' #EstoqueAlterar, so unchanged days are not rewritten. The average is converted to Money
        ' before comparing, which rounds it to four decimals. A difference only in the fifth or
        ' sixth decimal left by Round(..., 6) therefore doesn't count as a change.
        stbComandoSql.AppendLine("      HAVING  (Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                        Else 0")
        stbComandoSql.AppendLine("                   End)) <> Estoque.Qt_Entradas")
        stbComandoSql.AppendLine("                   Or Convert(Money,(Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then ")
        stbComandoSql.AppendLine("                                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)")
        stbComandoSql.AppendLine("                                                           Else 0")
        stbComandoSql.AppendLine("                                                      End) /")
        stbComandoSql.AppendLine("                                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                                                           Else 0")
        stbComandoSql.AppendLine("                                                      End)")
        stbComandoSql.AppendLine("                                          Else 0")
        stbComandoSql.AppendLine("                                     End)) <> Estoque.Vl_CustoMedioEntrada")
        stbComandoSql.AppendLine("                  Or (Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                               Else 0")
        stbComandoSql.AppendLine("                          End)) <> Estoque.Qt_Saidas")
        stbComandoSql.AppendLine("        ")
        ' Writes the new daily totals back on the same four-column key. This also sets the initial
        ' and final values of those rows to 0, and the calculation stage then overwrites them in
        ' the same transaction.
        stbComandoSql.AppendLine("      UPDATE   Estoque")
        stbComandoSql.AppendLine("      SET      Qt_EstoqueInicial = #EstoqueAlterar.Qt_EstoqueInicial,")
        stbComandoSql.AppendLine("               Vl_CustoMedioInicial = #EstoqueAlterar.Vl_CustoMedioInicial,")
        stbComandoSql.AppendLine("               Qt_Entradas = #EstoqueAlterar.Qt_Entradas,")
        stbComandoSql.AppendLine("               Vl_CustoMedioEntrada = #EstoqueAlterar.Vl_CustoMedioEntrada,")
        stbComandoSql.AppendLine("               Qt_Saidas = #EstoqueAlterar.Qt_Saidas,")
        stbComandoSql.AppendLine("               Qt_EstoqueFinal = #EstoqueAlterar.Qt_EstoqueFinal,")
        stbComandoSql.AppendLine("               Vl_CustoMedioFinal = #EstoqueAlterar.Vl_CustoMedioFinal")
        stbComandoSql.AppendLine("      FROM     #EstoqueAlterar")
        stbComandoSql.AppendLine("               INNER JOIN Estoque ON Estoque.Cd_PessoaUsuaria = #EstoqueAlterar.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                          And Estoque.Cd_Produto = #EstoqueAlterar.Cd_Produto")
        stbComandoSql.AppendLine("                          And Estoque.Dt_Movimento = #EstoqueAlterar.Dt_Movimento")
        stbComandoSql.AppendLine("                          And Estoque.Cd_TipoKardex = #EstoqueAlterar.Cd_TipoKardex")
        stbComandoSql.AppendLine("   END TRY")
        stbComandoSql.AppendLine("   BEGIN CATCH")
        stbComandoSql.AppendLine("      SET @Ds_Erro = 'Erro ao alterar o estoque (' + ERROR_MESSAGE() + ')'")
        stbComandoSql.AppendLine("      GOTO Erros")
        stbComandoSql.AppendLine("   END CATCH")
        stbComandoSql.AppendLine("      ")
        stbComandoSql.AppendLine("   -- Incluir o que não existe em Estoque")
        stbComandoSql.AppendLine("   BEGIN TRY")
        ' Adds an Estoque row for each key from @Dt_Inicio that has Kardex rows but no Estoque row
        ' yet (LEFT JOIN with Estoque.Dt_Movimento IS NULL). It uses the same entry, average and
        ' exit formulas as #EstoqueAlterar. After the delete, update and insert, every Kardex key
        ' from @Dt_Inicio has Estoque totals matching its movements, and the calculation stage
        ' relies on those totals.
        stbComandoSql.AppendLine("      INSERT INTO Estoque (")
        stbComandoSql.AppendLine("               Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("              ,Cd_Produto")
        stbComandoSql.AppendLine("              ,Dt_Movimento")
        stbComandoSql.AppendLine("              ,Cd_TipoKardex")
        stbComandoSql.AppendLine("              ,Qt_EstoqueInicial")
        stbComandoSql.AppendLine("              ,Vl_CustoMedioInicial")
        stbComandoSql.AppendLine("              ,Qt_Entradas")
        stbComandoSql.AppendLine("              ,Vl_CustoMedioEntrada")
        stbComandoSql.AppendLine("              ,Qt_Saidas")
        stbComandoSql.AppendLine("              ,Qt_EstoqueFinal")
        stbComandoSql.AppendLine("              ,Vl_CustoMedioFinal)")
        stbComandoSql.AppendLine("      SELECT   Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("              ,Kardex.Cd_Produto")
        stbComandoSql.AppendLine("              ,Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("              ,Kardex.Cd_TipoKardex")
        stbComandoSql.AppendLine("              ,0 As Qt_EstoqueInicial")
        stbComandoSql.AppendLine("              ,0 As Vl_CustoMedioInicial")
        stbComandoSql.AppendLine("              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                        Else 0")
        stbComandoSql.AppendLine("                   End) As Qt_Entradas")
        stbComandoSql.AppendLine("              ,Case When Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade Else 0 End) > 0 Then ")
        stbComandoSql.AppendLine("                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Round(Kardex.Qt_Unidade * Kardex.Vl_Unitario,6)")
        stbComandoSql.AppendLine("                                           Else 0")
        stbComandoSql.AppendLine("                                      End) /")
        stbComandoSql.AppendLine("                                  Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 10 and 19 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                                           Else 0")
        stbComandoSql.AppendLine("                                      End)")
        stbComandoSql.AppendLine("                    Else 0")
        stbComandoSql.AppendLine("               End As Vl_CustoMedioEntrada")
        stbComandoSql.AppendLine("              ,Sum(Case When Kardex.Cd_TipoMovimentoKardex Between 20 and 29 Then Kardex.Qt_Unidade")
        stbComandoSql.AppendLine("                        Else 0")
        stbComandoSql.AppendLine("                   End) As Qt_Saidas")
        stbComandoSql.AppendLine("              ,0 As Qt_EstoqueFinal")
        stbComandoSql.AppendLine("              ,0 As Vl_CustoMedioFinal")
        stbComandoSql.AppendLine("      FROM     Kardex")
        stbComandoSql.AppendLine("               LEFT JOIN Estoque ON Estoque.Cd_PessoaUsuaria = Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                         And Estoque.Cd_Produto = Kardex.Cd_Produto")
        stbComandoSql.AppendLine("                         And Estoque.Dt_Movimento = Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("                         And Estoque.Cd_TipoKardex = Kardex.Cd_TipoKardex")
        stbComandoSql.AppendLine("      WHERE    Kardex.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("               And Kardex.Dt_Movimento >= @Dt_Inicio")
        stbComandoSql.AppendLine("               And Estoque.Dt_Movimento IS NULL")
        stbComandoSql.AppendLine("      GROUP BY Kardex.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("              ,Kardex.Cd_Produto")
        stbComandoSql.AppendLine("              ,Kardex.Dt_Movimento")
        stbComandoSql.AppendLine("              ,Kardex.Cd_TipoKardex")
        stbComandoSql.AppendLine("      ")
        ' This DROP runs only on the success path; when an earlier step fails, the GOTO skips it
        ' and SQL Server removes the temporary table when the procedure ends.
        stbComandoSql.AppendLine("      DROP TABLE #EstoqueAlterar")
        stbComandoSql.AppendLine("   END TRY")
        stbComandoSql.AppendLine("   BEGIN CATCH")
        stbComandoSql.AppendLine("      SET @Ds_Erro = 'Erro ao incluir estoque (' + ERROR_MESSAGE() + ')'")
        stbComandoSql.AppendLine("      GOTO Erros")
        stbComandoSql.AppendLine("   END CATCH")
        stbComandoSql.AppendLine("   ")
        stbComandoSql.AppendLine("   -- FIM Tranferencia dos dados entre a tabela Kardex e Estoque, os dados são transferidos somados por dia e tipo de estoque")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   ")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   -- INICIO Calculo do estoque e do custo médio")
        stbComandoSql.AppendLine("   BEGIN TRY")
        stbComandoSql.AppendLine("")
        stbComandoSql.AppendLine("      -- Obtém um combinação de produto e tipo Kardex que existe no banco de dados, mais abaixo vai ter um laça onde vai varrer")
        stbComandoSql.AppendLine("   -- cada uma dessas linhas para atualizar o estoque")
        ' Db_Cursor01 lists each product and Kardex type pair that has Kardex rows from
        ' @Dt_Inicio, ordered by product and then type. The delete stage removed every Estoque row
        ' in that range without Kardex, so these pairs cover all remaining Estoque rows there. The
        ' cursor is declared without LOCAL, and the cleanup under FIM looks it up as a global
        ' cursor. A global cursor outlives the call, so that cleanup is what lets the next call
        ' declare it again.
        stbComandoSql.AppendLine("      DECLARE Db_Cursor01 CURSOR FOR")
        stbComandoSql.AppendLine("                SELECT   Kardex.Cd_Produto,")
        stbComandoSql.AppendLine("                         Kardex.Cd_TipoKardex")
        stbComandoSql.AppendLine("                FROM     Kardex")
        stbComandoSql.AppendLine("                WHERE    Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                         And Dt_Movimento >= @Dt_Inicio")
        stbComandoSql.AppendLine("                GROUP BY Kardex.Cd_PessoaUsuaria,")
        stbComandoSql.AppendLine("                         Kardex.Cd_Produto,")
        stbComandoSql.AppendLine("                         Kardex.Cd_TipoKardex")
        stbComandoSql.AppendLine("                ORDER BY 1,2")
        stbComandoSql.AppendLine("      ")
        stbComandoSql.AppendLine("      OPEN Db_Cursor01")
        stbComandoSql.AppendLine("      ")
        stbComandoSql.AppendLine("      FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex")
        stbComandoSql.AppendLine("      WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        stbComandoSql.AppendLine("          BEGIN")
        ' Db_Cursor02 walks this pair's Estoque rows from @Dt_Inicio in date order, which is
        ' required because each day's initial stock is the previous day's final. It is LOCAL and
        ' declared inside the loop, so it must be closed and deallocated at the end of each pass
        ' before the next DECLARE of the same name.
        stbComandoSql.AppendLine("              DECLARE Db_Cursor02 CURSOR LOCAL FOR")
        stbComandoSql.AppendLine("                      SELECT   Dt_Movimento,")
        stbComandoSql.AppendLine("                               Qt_Entradas,")
        stbComandoSql.AppendLine("                               Vl_CustoMedioEntrada,")
        stbComandoSql.AppendLine("                               Qt_Saidas")
        stbComandoSql.AppendLine("                      FROM     Estoque")
        stbComandoSql.AppendLine("                      WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                               And Estoque.Cd_Produto = @Cd_Produto")
        stbComandoSql.AppendLine("                               And Estoque.Cd_TipoKardex = @Cd_TipoKardex")
        stbComandoSql.AppendLine("                               And Dt_Movimento >= @Dt_Inicio")
        stbComandoSql.AppendLine("                      ORDER BY Estoque.Dt_Movimento")
        stbComandoSql.AppendLine("      ")
        stbComandoSql.AppendLine("              OPEN Db_Cursor02")
        stbComandoSql.AppendLine("              ")
        ' Resets the running values so that one pair's totals never carry into the next. When no
        ' earlier row exists, the chain starts from zero stock at zero cost.
        stbComandoSql.AppendLine("              SET @Qt_EstoqueInicialCalculado = 0")
        stbComandoSql.AppendLine("              SET @Vl_CustoMedioInicialCalculado = 0")
        stbComandoSql.AppendLine("              SET @Qt_EstoqueFinalCalculado = 0")
        stbComandoSql.AppendLine("              SET @Vl_CustoMedioFinalCalculado = 0")
        stbComandoSql.AppendLine("      ")
        ' Seeds the chain from this pair's latest Estoque row dated before @Dt_Inicio, a row this
        ' procedure never modifies. The Exists check keeps the 0 set above when no such row
        ' exists. Assigning a scalar subquery that returns no row would set the variable to NULL,
        ' and NULL would then spread through every later sum.
        stbComandoSql.AppendLine("              If Exists(SELECT TOP 1 ")
        stbComandoSql.AppendLine("                                 Estoque.Qt_EstoqueFinal")
        stbComandoSql.AppendLine("                        FROM     Estoque")
        stbComandoSql.AppendLine("                        WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                 And Estoque.Cd_Produto = @Cd_Produto")
        stbComandoSql.AppendLine("                                 And Estoque.Cd_TipoKardex = @Cd_TipoKardex")
        stbComandoSql.AppendLine("                                 And Dt_Movimento < @Dt_Inicio")
        stbComandoSql.AppendLine("                        ORDER BY Dt_Movimento Desc)")
        stbComandoSql.AppendLine("                        SET @Qt_EstoqueFinalCalculado = (SELECT TOP 1 ")
        stbComandoSql.AppendLine("                                                                  Estoque.Qt_EstoqueFinal")
        stbComandoSql.AppendLine("                                                         FROM     Estoque")
        stbComandoSql.AppendLine("                                                         WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                                                  And Estoque.Cd_Produto = @Cd_Produto")
        stbComandoSql.AppendLine("                                                                  And Estoque.Cd_TipoKardex = @Cd_TipoKardex")
        stbComandoSql.AppendLine("                                                                  And Dt_Movimento < @Dt_Inicio")
        stbComandoSql.AppendLine("                                                         ORDER BY Dt_Movimento Desc) ")
        stbComandoSql.AppendLine("             ")
        ' The average cost is seeded the same way, from the same latest row before @Dt_Inicio.
        stbComandoSql.AppendLine("             If Exists(SELECT TOP 1 ")
        stbComandoSql.AppendLine("                                Estoque.Vl_CustoMedioFinal")
        stbComandoSql.AppendLine("                       FROM     Estoque")
        stbComandoSql.AppendLine("                       WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                And Estoque.Cd_Produto = @Cd_Produto")
        stbComandoSql.AppendLine("                                And Estoque.Cd_TipoKardex = @Cd_TipoKardex")
        stbComandoSql.AppendLine("                                And Dt_Movimento < @Dt_Inicio")
        stbComandoSql.AppendLine("                       ORDER BY Dt_Movimento Desc)")
        stbComandoSql.AppendLine("                       SET @Vl_CustoMedioFinalCalculado = (SELECT TOP 1 ")
        stbComandoSql.AppendLine("                                                                    Estoque.Vl_CustoMedioFinal")
        stbComandoSql.AppendLine("                                                           FROM     Estoque")
        stbComandoSql.AppendLine("                                                           WHERE    Estoque.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                                                    And Estoque.Cd_Produto = @Cd_Produto")
        stbComandoSql.AppendLine("                                                                    And Estoque.Cd_TipoKardex = @Cd_TipoKardex")
        stbComandoSql.AppendLine("                                                                    And Dt_Movimento < @Dt_Inicio")
        stbComandoSql.AppendLine("                                                           ORDER BY Dt_Movimento Desc) ")
        stbComandoSql.AppendLine("             ")
        ' The priming fetch reads the first day, and the loop body fetches the next one at its
        ' end. @@FETCH_STATUS is 0 only while a row was read, so a pair with no Estoque rows skips
        ' the loop.
        stbComandoSql.AppendLine("             FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento, @Qt_Entradas, @Vl_CustoMedioEntrada, @Qt_Saidas")
        stbComandoSql.AppendLine("                  WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        stbComandoSql.AppendLine("                      BEGIN")
        ' Each day starts from the previous day's final values and then applies its own movements.
        ' Example: previous final 10 units at 4.00, then 5 entries at 7.00 and 3 exits on this
        ' day. That gives an initial of 10 at 4.00 and a final of 10 + 5 − 3 = 12.
        stbComandoSql.AppendLine("                          SET @Qt_EstoqueInicialCalculado    = @Qt_EstoqueFinalCalculado")
        stbComandoSql.AppendLine("                          SET @Vl_CustoMedioInicialCalculado = @Vl_CustoMedioFinalCalculado")
        stbComandoSql.AppendLine("                          SET @Qt_EstoqueFinalCalculado      = @Qt_EstoqueInicialCalculado + @Qt_Entradas - @Qt_Saidas")
        stbComandoSql.AppendLine("                          ")
        ' T-SQL binds the ELSE after the BEGIN...END to the inner 'If @Qt_Entradas > 0', and the
        ' last ELSE to this outer IF. With positive final stock and entries, the cost is the
        ' weighted average of opening stock and entries, and exits don't enter it. In the example:
        ' (10 × 4.00 + 5 × 7.00) / (10 + 5) = 75 / 15 = 5.00. With positive final stock and no
        ' entries, the cost carries over. With final stock zero or below, a day with entries takes
        ' the entry cost; a day without keeps the running cost.
        stbComandoSql.AppendLine("                          IF @Qt_EstoqueFinalCalculado > 0")
        stbComandoSql.AppendLine("                              If @Qt_Entradas > 0")
        stbComandoSql.AppendLine("                                 BEGIN")
        ' Convert to Money rounds the average to four decimals before it becomes the next day's
        ' opening cost. When exits are not negative, a positive final stock means opening stock
        ' plus entries is above zero, so this divisor is not zero here.
        stbComandoSql.AppendLine("                                     SET @Vl_CustoMedioFinalCalculado = Convert(Money,((@Qt_EstoqueInicialCalculado * @Vl_CustoMedioInicialCalculado) + (@Qt_Entradas * @Vl_CustoMedioEntrada)) /  (@Qt_EstoqueInicialCalculado + @Qt_Entradas))")
        ' A negative opening stock or opening value would pull the weighted average off, so the
        ' day's entry cost is used alone. Example: opening −2 at 4.00 and 5 entries at 7.00 leave
        ' 3 units. The weighted form gives (−8 + 35) / 3 = 9.00, while this rule gives 7.00.
        stbComandoSql.AppendLine("                                     IF @Qt_EstoqueInicialCalculado < 0 Or (@Qt_EstoqueInicialCalculado * @Vl_CustoMedioInicialCalculado) < 0")
        stbComandoSql.AppendLine("                                        BEGIN")
        stbComandoSql.AppendLine("                                           SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioEntrada --@Vl_CustoMedioEntrada")
        stbComandoSql.AppendLine("                                        End")
        stbComandoSql.AppendLine("                                 End")
        stbComandoSql.AppendLine("                              Else")
        stbComandoSql.AppendLine("                                  SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioInicialCalculado")
        stbComandoSql.AppendLine("                          Else")
        stbComandoSql.AppendLine("                           If @Qt_Entradas > 0")
        stbComandoSql.AppendLine("                              SET @Vl_CustoMedioFinalCalculado = @Vl_CustoMedioEntrada")
        stbComandoSql.AppendLine("                          ")
        ' Writes the day's computed values and sets Ic_Sincronizado to 0, but only when one of the
        ' four values differs from what the row holds, so unchanged days keep their
        ' Ic_Sincronizado value. Rows updated or inserted earlier carry 0 placeholders and are
        ' rewritten here unless the computed values are also 0.
        stbComandoSql.AppendLine("                          UPDATE Estoque")
        stbComandoSql.AppendLine("                          SET    Qt_EstoqueInicial = @Qt_EstoqueInicialCalculado,")
        stbComandoSql.AppendLine("                                 Vl_CustoMedioInicial = @Vl_CustoMedioInicialCalculado,")
        stbComandoSql.AppendLine("                                 Qt_EstoqueFinal = @Qt_EstoqueFinalCalculado,")
        stbComandoSql.AppendLine("                                 Vl_CustoMedioFinal = @Vl_CustoMedioFinalCalculado,")
        stbComandoSql.AppendLine("                                 Ic_Sincronizado = 0")
        stbComandoSql.AppendLine("                          WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                 And Cd_Produto = @Cd_Produto")
        stbComandoSql.AppendLine("                                 And Dt_Movimento = @Dt_Movimento")
        stbComandoSql.AppendLine("                                 And Cd_TipoKardex = @Cd_TipoKardex")
        stbComandoSql.AppendLine("                                 And (Qt_EstoqueFinal <> @Qt_EstoqueFinalCalculado")
        stbComandoSql.AppendLine("                                      Or Vl_CustoMedioFinal <> @Vl_CustoMedioFinalCalculado")
        stbComandoSql.AppendLine("                                      Or Qt_EstoqueInicial <> @Qt_EstoqueInicialCalculado")
        stbComandoSql.AppendLine("                                      Or Vl_CustoMedioInicial <> @Vl_CustoMedioInicialCalculado)")
        stbComandoSql.AppendLine("                 ")
        stbComandoSql.AppendLine("                          FETCH NEXT FROM Db_Cursor02 INTO @Dt_Movimento, @Qt_Entradas, @Vl_CustoMedioEntrada, @Qt_Saidas")
        stbComandoSql.AppendLine("                      END")
        stbComandoSql.AppendLine("           ")
        ' Closing and deallocating here is what allows the DECLARE at the top of the outer loop to
        ' run again for the next pair.
        stbComandoSql.AppendLine("             CLOSE Db_Cursor02 --FECHA E LIMPA O CURSOR.")
        stbComandoSql.AppendLine("             DEALLOCATE Db_Cursor02")
        stbComandoSql.AppendLine("           ")
        ' This fetch must stay the last one before the outer WHILE test. @@FETCH_STATUS belongs to
        ' the connection, not to a cursor, and after the inner loop it still holds the inner
        ' cursor's end-of-rows status.
        stbComandoSql.AppendLine("             FETCH NEXT FROM Db_Cursor01 INTO @Cd_Produto, @Cd_TipoKardex")
        stbComandoSql.AppendLine("          END   ")
        stbComandoSql.AppendLine("   END TRY")
        stbComandoSql.AppendLine("   BEGIN CATCH")
        stbComandoSql.AppendLine("      SET @Ds_Erro = 'Erro ao calcular o estoque (' + ERROR_MESSAGE() + ')'")
        stbComandoSql.AppendLine("      GOTO Erros")
        stbComandoSql.AppendLine("   END CATCH")
        stbComandoSql.AppendLine("   -- FIM Calculo do estoque e do custo médio")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   ")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   -- INICIO Atualização do custo médio e do último custo no cadastro do produto")
        stbComandoSql.AppendLine("   BEGIN TRY")
        ' Collects cost contributions per product. The first insert adds one row per
        ' InsumoProducao entry, charging Cd_Produto with Qt_Unidade times the costs of its
        ' Cd_ProdutoInsumo. The second insert adds each Produto's own costs, so summing by product
        ' below gives own cost plus component costs. Example: a product with no Cd_TipoKardex 1
        ' Estoque or type-10 Kardex rows of its own contributes 0. With components A, 2 units at
        ' 3.00, and B, 0.5 units at 8.00, it gets 6.00 + 4.00 = 10.00.
        stbComandoSql.AppendLine("      Create Table #Custo(Cd_Produto int NOT NULL,")
        stbComandoSql.AppendLine("                          Vl_CustoMedio Money NOT NULL,")
        stbComandoSql.AppendLine("                          Vl_UltimoCusto Money NOT NULL)")
        stbComandoSql.AppendLine("      ")
        stbComandoSql.AppendLine("      INSERT INTO #Custo")
        stbComandoSql.AppendLine("      SELECT InsumoProducao.Cd_Produto,")
        ' The latest Estoque row of Cd_TipoKardex 1 supplies the average cost: its final average
        ' when positive, otherwise its initial average. The last cost is the latest type-10 Kardex
        ' Vl_Unitario. With no matching row, IsNull makes the contribution 0.
        stbComandoSql.AppendLine("              InsumoProducao.Qt_Unidade * IsNull((SELECT   TOP 1")
        stbComandoSql.AppendLine("                                                           Case When Estoque.Vl_CustoMedioFinal > 0 Then Estoque.Vl_CustoMedioFinal")
        stbComandoSql.AppendLine("                                                                Else Estoque.Vl_CustoMedioInicial")
        stbComandoSql.AppendLine("                                                           End")
        stbComandoSql.AppendLine("                                                  FROM     Estoque")
        stbComandoSql.AppendLine("                                                  WHERE    Estoque.Cd_PessoaUsuaria = InsumoProducao.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                                           And Estoque.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo")
        stbComandoSql.AppendLine("                                                           And Estoque.Cd_TipoKardex = 1")
        stbComandoSql.AppendLine("                                                  ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,")
        stbComandoSql.AppendLine("              InsumoProducao.Qt_Unidade * IsNull((SELECT   TOP 1")
        stbComandoSql.AppendLine("                                                           Kardex.Vl_Unitario")
        stbComandoSql.AppendLine("                                                  FROM     Kardex")
        stbComandoSql.AppendLine("                                                  WHERE    Kardex.Cd_PessoaUsuaria = InsumoProducao.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                                                           And Kardex.Cd_Produto = InsumoProducao.Cd_ProdutoInsumo")
        stbComandoSql.AppendLine("                                                           And Kardex.Cd_TipoKardex = 1")
        stbComandoSql.AppendLine("                                                           And Kardex.Cd_TipoMovimentoKardex = 10")
        stbComandoSql.AppendLine("                                                  ORDER BY Kardex.Dt_Movimento Desc),0) As Vl_UltimoCusto")
        stbComandoSql.AppendLine("      FROM   InsumoProducao")
        stbComandoSql.AppendLine("      WHERE  InsumoProducao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("      ")
        ' Every Produto of the user gets a row here, even with zero costs. Each product in
        ' #CustoSomado therefore has at least one #Custo row, and its cost sums below are never
        ' NULL.
        stbComandoSql.AppendLine("      INSERT INTO #Custo")
        stbComandoSql.AppendLine("      SELECT Produto.Cd_Produto,")
        stbComandoSql.AppendLine("              IsNull((SELECT   TOP 1")
        stbComandoSql.AppendLine("                               Case When Estoque.Vl_CustoMedioFinal > 0 Then Estoque.Vl_CustoMedioFinal")
        stbComandoSql.AppendLine("                                    Else Estoque.Vl_CustoMedioInicial")
        stbComandoSql.AppendLine("                               End")
        stbComandoSql.AppendLine("                      FROM     Estoque")
        stbComandoSql.AppendLine("                      WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                               And Estoque.Cd_Produto = Produto.Cd_Produto")
        stbComandoSql.AppendLine("                               And Estoque.Cd_TipoKardex = 1")
        stbComandoSql.AppendLine("                      ORDER BY Estoque.Dt_Movimento Desc),0) As Vl_CustoMedio,")
        stbComandoSql.AppendLine("              IsNull((SELECT   TOP 1")
        stbComandoSql.AppendLine("                               Kardex.Vl_Unitario")
        stbComandoSql.AppendLine("                      FROM     Kardex")
        stbComandoSql.AppendLine("                      WHERE    Kardex.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                               And Kardex.Cd_Produto = Produto.Cd_Produto")
        stbComandoSql.AppendLine("                               And Kardex.Cd_TipoKardex = 1")
        stbComandoSql.AppendLine("                               And Kardex.Cd_TipoMovimentoKardex = 10")
        stbComandoSql.AppendLine("                      ORDER BY Kardex.Dt_Movimento Desc),0) As Vl_UltimoCusto")
        stbComandoSql.AppendLine("      FROM   Produto")
        stbComandoSql.AppendLine("      WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("      ")
        ' Produces one row per Produto of the user, holding the summed costs from #Custo.
        ' Qt_Estoque is the final quantity of the product's latest Estoque row of Cd_TipoKardex 1,
        ' and it is NULL when no such row exists because the subquery then returns nothing.
        stbComandoSql.AppendLine("      SELECT Cd_Produto,")
        stbComandoSql.AppendLine("             (SELECT   Sum(#Custo.Vl_CustoMedio) ")
        stbComandoSql.AppendLine("              FROM     #Custo")
        stbComandoSql.AppendLine("              WHERE    #Custo.Cd_Produto = Produto.Cd_Produto) As Vl_CustoMedio,")
        stbComandoSql.AppendLine("             (SELECT   Sum(#Custo.Vl_UltimoCusto) ")
        stbComandoSql.AppendLine("              FROM     #Custo")
        stbComandoSql.AppendLine("              WHERE    #Custo.Cd_Produto = Produto.Cd_Produto) As Vl_UltimoCusto,")
        stbComandoSql.AppendLine("             (SELECT   TOP 1 Qt_EstoqueFinal")
        stbComandoSql.AppendLine("              FROM     Estoque")
        stbComandoSql.AppendLine("              WHERE    Estoque.Cd_PessoaUsuaria = Produto.Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("                       And Estoque.Cd_Produto = Produto.Cd_Produto")
        stbComandoSql.AppendLine("                       And Estoque.Cd_TipoKardex = 1")
        stbComandoSql.AppendLine("              ORDER BY Dt_Movimento Desc) As Qt_Estoque")
        stbComandoSql.AppendLine("      INTO   #CustoSomado")
        stbComandoSql.AppendLine("      FROM   Produto")
        stbComandoSql.AppendLine("      WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("      ")
        ' Copies the results into Produto only where a value changed. IsNull on the Produto side
        ' makes a stored NULL compare as 0, so a NULL against a computed 0 is not treated as a
        ' change.
        stbComandoSql.AppendLine("      UPDATE Produto")
        stbComandoSql.AppendLine("      SET    Vl_CustoMedio  =  #CustoSomado.Vl_CustoMedio,")
        stbComandoSql.AppendLine("             Vl_UltimoCusto = #CustoSomado.Vl_UltimoCusto,")
        stbComandoSql.AppendLine("             Qt_Estoque     = #CustoSomado.Qt_Estoque")
        stbComandoSql.AppendLine("      FROM   Produto")
        stbComandoSql.AppendLine("             INNER JOIN #CustoSomado ON #CustoSomado.Cd_Produto = Produto.Cd_Produto")
        stbComandoSql.AppendLine("      WHERE  Produto.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stbComandoSql.AppendLine("             And (IsNull(Produto.Vl_CustoMedio,0) <>  #CustoSomado.Vl_CustoMedio")
        stbComandoSql.AppendLine("                  Or IsNull(Produto.Vl_UltimoCusto,0) <> #CustoSomado.Vl_UltimoCusto")
        stbComandoSql.AppendLine("                  Or IsNull(Produto.Qt_Estoque,0) <> #CustoSomado.Qt_Estoque)")
        stbComandoSql.AppendLine("      ")
        ' Local temporary tables created inside a procedure are also dropped by SQL Server when
        ' the procedure ends, so #CustoSomado needs no explicit DROP to disappear.
        stbComandoSql.AppendLine("      DROP TABLE #Custo")
        stbComandoSql.AppendLine("   END TRY")
        stbComandoSql.AppendLine("   BEGIN CATCH")
        stbComandoSql.AppendLine("      SET @Ds_Erro = 'Erro ao calcular do custo médio (' + ERROR_MESSAGE() + ')'")
        stbComandoSql.AppendLine("      GOTO Erros")
        stbComandoSql.AppendLine("   END CATCH")
        stbComandoSql.AppendLine("   -- FIM Atualização do custo médio e do último custo no cadastro do produto")
        stbComandoSql.AppendLine("   -- **************************************************************************************************************************")
        stbComandoSql.AppendLine("   ")
        ' Reached only when all four stages finished without error. After COMMIT, the outputs
        ' report success and GOTO FIM jumps over the rollback, so the ERROS block runs only for a
        ' caught error.
        stbComandoSql.AppendLine("   COMMIT")
        stbComandoSql.AppendLine("   SET @Ds_Erro = ''")
        stbComandoSql.AppendLine("   SET @No_Retorno = 0")
        stbComandoSql.AppendLine("   GOTO FIM")
        ' Every CATCH lands here with @Ds_Erro already naming the failed stage. ROLLBACK undoes
        ' the whole transaction opened at the start, including the Kardex repricing, and
        ' @No_Retorno = 1 tells the caller to read @Ds_Erro. Execution then falls through into
        ' FIM.
        stbComandoSql.AppendLine("ERROS:")
        stbComandoSql.AppendLine("   ROLLBACK")
        stbComandoSql.AppendLine("   SET @No_Retorno = 1")
        stbComandoSql.AppendLine("")
        stbComandoSql.AppendLine("FIM:")
        ' Db_Cursor01 is never closed inside the loop, so both the success path and the error path
        ' close it here. CURSOR_STATUS returns 0 or 1 for an open cursor and −1 for a closed one.
        ' The first test closes the cursor only when it is open, and the second deallocates it
        ' whenever it still exists. A value below −1 means there is nothing to free, for example
        ' when a stage failed before the cursor was declared.
        stbComandoSql.AppendLine("   IF CURSOR_STATUS('global','Db_Cursor01') >= 0 CLOSE Db_Cursor01 --FECHA E LIMPA O CURSOR.")
        stbComandoSql.AppendLine("   IF CURSOR_STATUS('global','Db_Cursor01') >= -1 DEALLOCATE Db_Cursor01")
        stbComandoSql.AppendLine("")

        ' Returns the assembled text unchanged; the caller is responsible for executing it against
        ' the database.
        Return stbComandoSql.ToString()

    End Function

#End Region

End Class
