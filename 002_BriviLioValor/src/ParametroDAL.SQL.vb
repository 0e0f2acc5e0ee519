' Builds, as one text, the T-SQL for an ALTER PROCEDURE that reconciles one user's electronic card
' summaries with card receivable settlements (BaixaRecebivelCartao) inside a single transaction.
' The procedure first requires an open control-mode-2 parameter. It then creates a type 2
' settlement for each eligible summary that has none and links every unlinked settlement to a sale
' receivable through three progressively looser matches. After that it writes the new codes back
' to the summaries, advances the shared sequencer, resyncs changed values, deletes orphaned
' settlements and recomputes receivable totals and balances. Any failing step jumps to one
' rollback block that sets @No_Retorno to 1.
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Controlador.Types
Imports System
Imports System.Text

Partial Friend Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte3SQL() As String

        ' Every fragment goes through AppendLine, so each SQL line ends in a line break. The break
        ' is required because the embedded '--' comments, such as the one after '= 2' in the
        ' control-mode filter or after the WHILE test, would otherwise swallow the text that
        ' follows them.
        Dim sql As StringBuilder = New StringBuilder

        sql.AppendLine("-- ============================================================")
        sql.AppendLine("-- Author:		Fulano Exemplo Tal")
        sql.AppendLine("-- Create date: 30/03/2020")
        sql.AppendLine("-- Description:	Alterada")
        sql.AppendLine("-- ============================================================")
        ' ALTER rather than CREATE, so running the script assumes the procedure already exists on
        ' the server.
        sql.AppendLine("ALTER PROCEDURE BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI")
        ' On success @No_Retorno is 0 and @Ds_Erro is empty. On failure @No_Retorno is 1 and
        ' @Ds_Erro holds a step-specific message, usually with ERROR_MESSAGE() appended. @Ds_Aviso
        ' is only normalized from NULL to an empty string and is not otherwise filled here.
        sql.AppendLine("    @Cd_PessoaUsuaria As integer,")
        sql.AppendLine("    @No_Retorno as integer OUTPUT,")
        sql.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
        sql.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
        sql.AppendLine("AS  ")
        ' One transaction spans every step. A failure in any later step therefore also undoes the
        ' settlements inserted and the links made by earlier steps.
        sql.AppendLine("    BEGIN TRANSACTION")
        sql.AppendLine("    ")
        sql.AppendLine("    -- Declara as variaveis")
        sql.AppendLine("    DECLARE @Cd_AdministradoraCartaoEDI As Integer")
        sql.AppendLine("    DECLARE @Cd_BandeiraCartaoEDI As Integer")
        sql.AppendLine("    DECLARE @No_ResumoDeVenda As Integer")
        sql.AppendLine("    DECLARE @Vl_Liquido As Money")
        sql.AppendLine("    DECLARE @Vl_Bruto As Money")
        sql.AppendLine("    DECLARE @Dt_Credito As Date")
        sql.AppendLine("    DECLARE @Cd_BaixaRecebivelCartao As Integer")
        sql.AppendLine("    DECLARE @Cd_RecebivelCartao As Integer")
        sql.AppendLine("    DECLARE @Dt_InicioControle As Date")
        sql.AppendLine("    ")
        sql.AppendLine("	-- 1) Obtem a data de inicio do controle")
        ' Takes the user's open parameter (Dt_Final NULL) in mode 2, truncated to a date. If
        ' several open rows exist, the one with the latest Dt_Inicial wins. The date becomes the
        ' lower bound on the credit date in 3.1 and on the sale date in 3.3.1.
        sql.AppendLine("    SET @Dt_InicioControle = (SELECT   TOP 1")
        sql.AppendLine("                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)")
        sql.AppendLine("                              FROM     ParametroModoControleVendaCartao")
        sql.AppendLine("                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão")
        sql.AppendLine("                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL")
        sql.AppendLine("                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)")
        sql.AppendLine("    ")
        sql.AppendLine("	-- 2) Verifica se o modo de controle configurado correponde a ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2")
        ' With no such row the subquery yields NULL. The procedure then fails instead of
        ' continuing, because comparisons against a NULL bound in 3.1 and 3.3.1 would match no
        ' rows.
        sql.AppendLine("	IF @Dt_InicioControle IS NULL")
        sql.AppendLine("	   BEGIN")
        sql.AppendLine("          SET @Ds_Erro = 'Não encontrada ParametroModoControleVendaCartao com No_ModoControleVendaCartao = 2'")
        sql.AppendLine("          GOTO Erros")
        sql.AppendLine("	   END")
        sql.AppendLine("")
        sql.AppendLine("    -- 3) Inclue registros, são casos em tabela ResumoEletronicoCartaoEDI não tem associação a tabela BaixaRecebivelCartao")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 3.1) Grava em tabela temporária, os registros de venda, da tabela ResumoEletronicoCartaoEDI")
        sql.AppendLine("    --      que não existe na tabela BaixaRecebivelCartao")
        ' Each step below pairs TRY with a CATCH that records a message and jumps to ERROS. Any
        ' new step needs the same pattern so that its failure also reaches the rollback.
        sql.AppendLine("    BEGIN TRY")
        sql.AppendLine("       SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        ' The new code is built from text: the sequencer value plus the row number, followed by
        ' the digits of No_BD, then converted back to integer. Example with No_Sequencial 1500 and
        ' No_BD 3: the first row gives '1501' + '3' = 15013 and the second gives 15023. Row
        ' numbers follow the summary's Cd_RecebivelCartao, not the credit-date ORDER BY.
        sql.AppendLine("                Convert(Integer,Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ResumoEletronicoCartaoEDI.Cd_RecebivelCartao ASC)) + Convert(Varchar,Parametro.No_BD)) As Cd_BaixaRecebivelCartao,")
        ' Every settlement this procedure inserts has type 2. Step 5 deletes only rows of that
        ' type, so settlements of other types are left alone.
        sql.AppendLine("                2 As No_TipoBaixaRecebivelCartao,")
        ' The receivable starts as NULL. Step 3.3 fills it when a matching sale is found.
        sql.AppendLine("                NULL As Cd_RecebivelCartao,")
        sql.AppendLine("                ResumoEletronicoCartaoEDI.Dt_Credito As Dt_Recebimento,")
        ' Type 3 summaries post their net value as an adjustment instead of a receipt. Example
        ' with Bruto 100 and Liquido 97: type 2 gives Recebido 97, Desconto 3 and Ajuste 0, while
        ' type 3 gives Recebido 0, Desconto 3 and Ajuste 97. Step 4 repeats these formulas, so the
        ' two places must change together.
        sql.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0")
        sql.AppendLine("                     Else ResumoEletronicoCartaoEDI.Vl_Liquido")
        sql.AppendLine("                End As Vl_Recebido,")
        sql.AppendLine("                ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Desconto,")
        sql.AppendLine("                Convert(Money,0) As Vl_JurosAntecipacao,")
        sql.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then Convert(Money,ResumoEletronicoCartaoEDI.Vl_Liquido)")
        sql.AppendLine("                     Else Convert(Money,0)")
        sql.AppendLine("                End As Vl_Ajuste,")
        sql.AppendLine("                ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI")
        ' The temp table keeps each summary's Id_ResumoEletronicoCartaoEDI next to its new code.
        ' Step 3.4 reads it to write the codes back to the summaries, so it must survive until
        ' then; step 7 drops it.
        sql.AppendLine("       INTO     #NovoBaixaRecebivelCartao")
        sql.AppendLine("       FROM     ResumoEletronicoCartaoEDI")
        ' Parametro supplies No_BD for the code suffix. Because SequenciadorGeral is an inner
        ' join, no rows are selected and nothing is inserted when the sequencer row named
        ' 'Cd_BaixaRecebivelCartao' is missing.
        sql.AppendLine("                CROSS JOIN Parametro")
        sql.AppendLine("                INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        sql.AppendLine("                           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        sql.AppendLine("                           And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        sql.AppendLine("                LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        sql.AppendLine("                           And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        sql.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        sql.AppendLine("       WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' A summary qualifies only if all of these hold: type 2 or 3; not flagged as duplicate
        ' (NULL counts as not duplicated); not yet linked to a settlement; credited on or after
        ' the control start; and credited on or after the contract's EDI start when one is set.
        ' The inner join to ContratoEDI also requires a contract for the same administrator and
        ' brand.
        sql.AppendLine("                And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        sql.AppendLine("                And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        sql.AppendLine("                And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        sql.AppendLine("                And ResumoEletronicoCartaoEDI.Dt_Credito >= @Dt_InicioControle")
        sql.AppendLine("                And (ResumoEletronicoCartaoEDI.Dt_Credito >= ContratoEDI.Dt_InicioUtilizacaoEDI")
        sql.AppendLine("                     Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)")
        sql.AppendLine("       ORDER BY ResumoEletronicoCartaoEDI.Dt_Credito")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 3.2) Insere os registros na tabela BaixaRecebivelCartao")
        sql.AppendLine("    BEGIN TRY")
        ' Rows are inserted with Ic_Atualizar 1 so that step 6 includes them when it recomputes
        ' receivable totals once they are linked.
        sql.AppendLine("        INSERT   INTO BaixaRecebivelCartao (")
        sql.AppendLine("                 Cd_PessoaUsuaria,")
        sql.AppendLine("                 Cd_BaixaRecebivelCartao,")
        sql.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        sql.AppendLine("                 Cd_RecebivelCartao,")
        sql.AppendLine("                 Dt_Recebimento,")
        sql.AppendLine("                 Vl_Recebido,")
        sql.AppendLine("                 Vl_Desconto,")
        sql.AppendLine("                 Vl_JurosAntecipacao,")
        sql.AppendLine("                 Vl_Ajuste,")
        sql.AppendLine("                 Ic_Atualizar,")
        sql.AppendLine("                 Id_ResumoEletronicoCartaoEDI)")
        sql.AppendLine("        SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("                 Cd_BaixaRecebivelCartao,")
        sql.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        sql.AppendLine("                 Cd_RecebivelCartao,")
        sql.AppendLine("                 Dt_Recebimento,")
        sql.AppendLine("                 Vl_Recebido,")
        sql.AppendLine("                 Vl_Desconto,")
        sql.AppendLine("                 Vl_JurosAntecipacao,")
        sql.AppendLine("                 Vl_Ajuste,")
        sql.AppendLine("                 1,")
        sql.AppendLine("                 Id_ResumoEletronicoCartaoEDI")
        sql.AppendLine("        FROM     #NovoBaixaRecebivelCartao")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH       ")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 3.3) Faz associação do BaixaRecebivelCartao ao RecebivelCartao corespondente")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 3.3.1) Obterm todas as baixas de recebivel cartão que ainda não foi associada a um recebibel cartão")
        sql.AppendLine("    BEGIN TRY")
        ' The cursor selects every still-unlinked settlement of the user, not only those just
        ' inserted, so settlements left unmatched by earlier runs are tried again. Ordering by
        ' credit date lets earlier credits claim receivables first.
        sql.AppendLine("        DECLARE DbCursorBaixaRecebivelCartao CURSOR LOCAL FOR")
        sql.AppendLine("                SELECT    BaixaRecebivelCartao.Cd_BaixaRecebivelCartao,")
        sql.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,")
        sql.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,")
        sql.AppendLine("                          ResumoEletronicoCartaoEDI.No_ResumoDeVenda,")
        sql.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Liquido,")
        sql.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Bruto,")
        sql.AppendLine("                          ResumoEletronicoCartaoEDI.Dt_Credito")
        sql.AppendLine("                FROM      BaixaRecebivelCartao")
        sql.AppendLine("                          INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = BaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        sql.AppendLine("                WHERE     BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("				          And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        sql.AppendLine("				          And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        sql.AppendLine("				          And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        ' Here the lower bound applies to the summary's sale date (Dt_ResumoVenda), whereas 3.1
        ' applied it to the credit date.
        sql.AppendLine("						  And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= @Dt_InicioControle")
        sql.AppendLine("                ORDER BY  ResumoEletronicoCartaoEDI.Dt_Credito")
        sql.AppendLine("                ")
        ' OPEN sits inside the TRY so that a failure to open is reported through the same error
        ' path.
        sql.AppendLine("                OPEN DbCursorBaixaRecebivelCartao")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao obter os resumos de pagamento que ainda não foram processados(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH        ")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 3.3.2) Varre todas as baixas sem associacao")
        ' The loop needs both the priming FETCH here and the FETCH at its end. @@FETCH_STATUS
        ' becomes nonzero after the last row, which ends the WHILE.
        sql.AppendLine("    FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        sql.AppendLine("        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        sql.AppendLine("            BEGIN")
        sql.AppendLine("                -- 3.3.2.1 Como está varendo os recebimentos, para cada recebimento tenta encontra a venda correspondente")
        sql.AppendLine("				--         Inicialmente tenta com todos os campos de comparação")
        ' Attempt 1 is the strictest. It needs the same administrator, brand, summary number,
        ' gross value and credit date on a type 1 summary whose receivable still has a balance.
        ' The LEFT JOIN with the IS NULL test keeps only receivables that no settlement references
        ' yet. IsNull(...,0) turns "not found" into 0, which the If blocks below test.
        sql.AppendLine("                SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        sql.AppendLine("                                                            RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                                                  FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        sql.AppendLine("                                                            INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                       And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        sql.AppendLine("                                                            LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                       And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                                                  WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                                                            And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        sql.AppendLine("                                                            And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        sql.AppendLine("                                                            And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        sql.AppendLine("                                                            And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        ' Vl_Saldo > 0 keeps out receivables that are already fully settled.
        sql.AppendLine("                                                            And RecebivelCartao.Vl_Saldo > 0")
        sql.AppendLine("                                                            And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        sql.AppendLine("                                                            And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        sql.AppendLine("                                                            And ResumoVenda.Dt_Credito = @Dt_Credito")
        ' The link UPDATE runs before the next FETCH, inside the same transaction. A receivable
        ' linked in one iteration therefore fails this anti-join in every later iteration, so the
        ' loop cannot hand the same receivable to two settlements.
        sql.AppendLine("                                                            And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        sql.AppendLine("                                                  ORDER BY  ResumoVenda.Dt_Credito),0)")
        sql.AppendLine("                                               ")
        sql.AppendLine("                -- 3.3.2.2 Se não econtrou acima, que seria com a mesma data de crédito, tenta abaixo onde é ")
        sql.AppendLine("				--         admitido diferente de 10 dias entre a data de crédito")
        ' Runs only when attempt 1 found nothing. Attempt 2 keeps the exact gross value but allows
        ' credit dates up to 10 days apart in either direction. Example: a sale credited on day 5
        ' matches a settlement on day 14 (9 days) but not one on day 16 (11 days).
        sql.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        sql.AppendLine("                BEGIN                                         ")
        sql.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        sql.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        sql.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        sql.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        sql.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        sql.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        sql.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        sql.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        sql.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        sql.AppendLine("                                                               And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        sql.AppendLine("                                                               And Abs(DateDiff(day,ResumoVenda.Dt_Credito,@Dt_Credito)) <= 10")
        sql.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        sql.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        sql.AppendLine("                END")
        sql.AppendLine("")
        sql.AppendLine("                -- 3.3.2.3 Se não econtrou acima, faz uma nova tentativa onde não exige a mesma data de crédito e")
        sql.AppendLine("				--         aceita diferença no valor de até 0.02")
        ' Attempt 3 drops the date test entirely and accepts gross values up to 0.03 apart,
        ' inclusive: 100.00 against 100.03 matches, 100.04 does not. All three attempts are TOP 1
        ' ordered by credit date, so the earliest candidate wins when several qualify.
        sql.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        sql.AppendLine("                BEGIN                                         ")
        sql.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        sql.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        sql.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        sql.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        sql.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        sql.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        sql.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        sql.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        sql.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        sql.AppendLine("                                                               And Abs(ResumoVenda.Vl_Bruto - @Vl_Bruto) <= 0.03")
        sql.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        sql.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        sql.AppendLine("                END")
        sql.AppendLine("                                ")
        sql.AppendLine("                -- 3.3.2.2 Grava o código do recebível ")
        ' When all three attempts return 0, the settlement stays unlinked and remains a candidate
        ' for this cursor on a later run. When a link is made, Ic_Atualizar is raised so that step
        ' 6 recomputes the receivable.
        sql.AppendLine("                If @Cd_RecebivelCartao > 0 ")
        sql.AppendLine("                BEGIN")
        sql.AppendLine("                    --3.3.2.2.1 - Faz associação entre BaixaRecebivelCartao e RecebivelCartao")
        sql.AppendLine("                    BEGIN TRY")
        ' Targets the settlement fetched in this iteration, identified by user and settlement
        ' code.
        sql.AppendLine("                       UPDATE BaixaRecebivelCartao")
        sql.AppendLine("                       SET    Cd_RecebivelCartao = @Cd_RecebivelCartao,")
        sql.AppendLine("                              Ic_Atualizar = 1")
        sql.AppendLine("                       WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                              And Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao")
        sql.AppendLine("                    END TRY")
        sql.AppendLine("                    BEGIN CATCH")
        sql.AppendLine("                       SET @Ds_Erro = 'Erro associar baixa recebivel e recebivel (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("                       GOTO Erros")
        sql.AppendLine("                    END CATCH")
        sql.AppendLine("                END")
        sql.AppendLine("                ")
        sql.AppendLine("                FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        sql.AppendLine("            END")
        ' These statements are reached only when the loop ends normally. A GOTO Erros from inside
        ' the loop skips them, and the LOCAL cursor is then released when the procedure ends.
        sql.AppendLine("    CLOSE DbCursorBaixaRecebivelCartao ")
        sql.AppendLine("    DEALLOCATE DbCursorBaixaRecebivelCartao")
        sql.AppendLine("    ")
        sql.AppendLine("    --3.4 Faz associação entre BaixaRecebivelCartao e ResumoEletronicoCartaoEDI")
        sql.AppendLine("    BEGIN TRY")
        ' Writes each new settlement code back to its source summary, using the id kept in the
        ' temp table. Steps 4 and 5 join through
        ' ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao, so without this step, step 5 would
        ' delete the settlements just inserted.
        sql.AppendLine("       UPDATE ResumoEletronicoCartaoEDI")
        sql.AppendLine("       SET    Cd_BaixaRecebivelCartao = #NovoBaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        sql.AppendLine("       FROM   #NovoBaixaRecebivelCartao")
        sql.AppendLine("              INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoBaixaRecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                         And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoBaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("       SET @Ds_Erro = 'Erro associar baixa recebivel e resumo (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("       GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 3.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
        sql.AppendLine("    BEGIN TRY")
        sql.AppendLine("        UPDATE   SequenciadorGeral")
        ' Resets the sequencer to the highest code carrying this database's suffix, divided by 10;
        ' integer division drops the suffix digit. Continuing the example, codes 15013 and 15023
        ' give 1502, so the next run starts at 1503 and produces 15033. The % 10 test compares
        ' only the last digit with No_BD.
        sql.AppendLine("        SET      No_Sequencial = (SELECT   Max(Cd_BaixaRecebivelCartao / 10)")
        sql.AppendLine("                                  FROM     BaixaRecebivelCartao")
        sql.AppendLine("                                           CROSS JOIN Parametro")
        sql.AppendLine("                                  WHERE    Cd_BaixaRecebivelCartao % 10 = Parametro.No_BD)")
        sql.AppendLine("        WHERE    Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    --4) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Resumo e Recebível")
        sql.AppendLine("    BEGIN TRY")
        ' Re-applies the 3.1 formulas to each settlement whose credit date, received value or
        ' discount differs from its summary, and flags it for step 6. Only summaries with a
        ' matching ContratoEDI row take part.
        sql.AppendLine("        UPDATE   BaixaRecebivelCartao")
        sql.AppendLine("        SET      Dt_Recebimento = ResumoEletronicoCartaoEDI.Dt_Credito,")
        sql.AppendLine("                 Vl_Recebido = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End,")
        sql.AppendLine("                 Vl_Desconto = (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido),")
        sql.AppendLine("                 Vl_JurosAntecipacao = 0,")
        sql.AppendLine("                 Vl_Ajuste = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then ResumoEletronicoCartaoEDI.Vl_Liquido Else 0 End,")
        sql.AppendLine("                 Ic_Atualizar = 1")
        sql.AppendLine("        FROM     ResumoEletronicoCartaoEDI")
        sql.AppendLine("                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        sql.AppendLine("                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        sql.AppendLine("                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        sql.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        sql.AppendLine("                            And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        sql.AppendLine("       WHERE     ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                 And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        sql.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        ' Rows that already match are not touched, so their Ic_Atualizar is not raised by this
        ' step.
        sql.AppendLine("                 And (BaixaRecebivelCartao.Dt_Recebimento <> ResumoEletronicoCartaoEDI.Dt_Credito")
        sql.AppendLine("                      Or BaixaRecebivelCartao.Vl_Recebido <> Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End")
        sql.AppendLine("                      Or BaixaRecebivelCartao.Vl_Desconto <> ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido)")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH        ")
        sql.AppendLine("                ")
        sql.AppendLine("    --5) Excluir recebível sem correspondencia resumo")
        sql.AppendLine("    BEGIN TRY")
        ' Removes type 2 settlements that no summary references any more; the LEFT JOIN with the
        ' IS NULL test acts as the anti-join. On those unmatched rows Ic_Duplicado is NULL, so the
        ' IsNull(...,0) = 0 test evaluates to true.
        sql.AppendLine("        DELETE   BaixaRecebivelCartao")
        sql.AppendLine("        FROM     BaixaRecebivelCartao")
        sql.AppendLine("                 LEFT JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                           And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        sql.AppendLine("        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                 And BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao = 2")
        sql.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0         ")
        sql.AppendLine("                 And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH        ")
        sql.AppendLine("        ")
        sql.AppendLine("    --6) Atualizar o Vl_Saldo da tabela RecebivelCartao")
        sql.AppendLine("    BEGIN TRY")
        ' Sums the settlement values per receivable into #SomaRecebido. A joined row is counted
        ' when the receivable is flagged, when the receivable's Vl_Recebido is zero, or when that
        ' settlement itself is flagged. Because of the inner join, only receivables with at least
        ' one settlement appear.
        sql.AppendLine("       SELECT   Recebivelcartao.Cd_PessoaUsuaria,")
        sql.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        sql.AppendLine("                Recebivelcartao.Vl_AReceber,")
        sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,")
        sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,")
        sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,")
        sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste")
        sql.AppendLine("       INTO     #SomaRecebido")
        sql.AppendLine("       FROM     Recebivelcartao ")
        sql.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
        sql.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
        sql.AppendLine("       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0 ")
        sql.AppendLine("                     Or BaixaRecebivelCartao.Ic_Atualizar <> 0")
        sql.AppendLine("                     Or Recebivelcartao.Vl_Recebido = 0)")
        sql.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
        sql.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        sql.AppendLine("                Recebivelcartao.Vl_AReceber")
        sql.AppendLine("       ")
        ' The receivable flag is cleared here and the settlement flags in the next statement. The
        ' next run therefore recomputes only what has been flagged again.
        sql.AppendLine("       UPDATE   RecebivelCartao")
        sql.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
        sql.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
        sql.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
        sql.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
        ' The balance is the amount due minus every summed component. Example: Vl_AReceber 100,
        ' Recebido 97, Desconto 3, Juros 0 and Ajuste 0 give Vl_Saldo 0. That receivable then
        ' drops out of later matching, because 3.3.2 requires Vl_Saldo > 0.
        sql.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
        sql.AppendLine("                Ic_Atualizar = 0")
        sql.AppendLine("       FROM     #SomaRecebido")
        sql.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        sql.AppendLine("       ")
        ' Only settlements linked to a recomputed receivable are cleared. Settlements still
        ' without a receivable keep Ic_Atualizar 1.
        sql.AppendLine("       UPDATE   BaixaRecebivelCartao")
        sql.AppendLine("       SET      Ic_Atualizar = 0")
        sql.AppendLine("       FROM     #SomaRecebido")
        sql.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 7) Apaga a tabela temporária")
        sql.AppendLine("    BEGIN TRY")
        ' The object_id checks stop the DROP statements from failing when a temp table does not
        ' exist.
        sql.AppendLine("        If object_id('tempdb..#NovoBaixaRecebivelCartao') is not null")
        sql.AppendLine("           DROP TABLE #NovoBaixaRecebivelCartao")
        sql.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
        sql.AppendLine("           DROP TABLE #SomaRecebido")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH        ")
        sql.AppendLine("    ")
        ' On the success path the procedure commits, clears the error text and returns 0, then
        ' GOTO FIM jumps over the error block.
        sql.AppendLine("    COMMIT TRANSACTION")
        sql.AppendLine("    SET @Ds_Erro = ''")
        sql.AppendLine("    SET @No_Retorno = 0")

        ' Both paths normalize @Ds_Aviso from NULL to an empty string, so it is never returned as
        ' NULL.
        sql.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")

        sql.AppendLine(" GOTO FIM")
        sql.AppendLine(" ")
        ' Every failure arrives here through GOTO. ROLLBACK undoes all changes made since BEGIN
        ' TRANSACTION, and @Ds_Erro keeps the message set by the failing step.
        sql.AppendLine(" ERROS:")
        sql.AppendLine("    ROLLBACK")

        ' No error is re-raised. The caller learns of failure only through @No_Retorno being 1 and
        ' the text in @Ds_Erro.
        sql.AppendLine("    SET @No_Retorno = 1")

        sql.AppendLine("     If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")

        sql.AppendLine(" FIM:")
        sql.AppendLine("")

        ' Returns the accumulated script; each call builds a new string.
        Return sql.ToString()

    End Function

End Class
