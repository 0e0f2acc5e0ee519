' Builds and returns, as one T-SQL batch, an ALTER PROCEDURE statement for
' BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI; the VB code only appends lines to a
' StringBuilder and returns the text. The procedure runs inside one transaction for one
' @Cd_PessoaUsuaria. It creates settlement rows in BaixaRecebivelCartao for summary rows in
' ResumoEletronicoCartaoEDI that have none, links them to receivables in RecebivelCartao through
' matching sale summaries, and writes the settlement codes back to the summaries. It then advances
' SequenciadorGeral, resynchronises changed settlements, deletes orphaned ones and recomputes
' receivable balances. The steps share the #NovoBaixaRecebivelCartao and #SomaRecebido temp tables
' and the Ic_Atualizar flags, so their order matters, and any failure jumps to ERROS, rolls
' everything back and returns 1.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Takes no input and builds the same text on every call. The procedure name, parameters and
    ''' every step are fixed literals. Each AppendLine adds a line break, which the T-SQL needs
    ''' because the comments opened with -- must end at their own line.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1537Parte2SQL() As String

        Dim comandoPrincipal As New StringBuilder

        ' ALTER rather than CREATE, so running the text fails unless the procedure already exists.
        ' It is the first statement of the string, as a procedure definition must begin its batch.
        comandoPrincipal.AppendLine("ALTER PROCEDURE BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI")
        ' Every step except the sequencer update in 1.5 filters on @Cd_PessoaUsuaria, directly or
        ' through the temp table, so one call works on one user's summaries, settlements and
        ' receivables.
        comandoPrincipal.AppendLine("    @Cd_PessoaUsuaria As integer,")
        ' @No_Retorno ends as 0 after the commit and 1 after the rollback. @Ds_Erro is emptied on
        ' success and on failure holds the failing step's message plus ERROR_MESSAGE().
        comandoPrincipal.AppendLine("    @No_Retorno as integer OUTPUT,")
        comandoPrincipal.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
        ' The body never fills @Ds_Aviso: it returns what the caller passed in, or an empty string
        ' when that was NULL.
        comandoPrincipal.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
        comandoPrincipal.AppendLine("AS  ")
        ' One transaction wraps all steps, so a failure in a later step also undoes the
        ' settlements inserted and the sequencer value written by earlier steps.
        comandoPrincipal.AppendLine("    BEGIN TRANSACTION")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- Declara as variaveis")
        ' The first seven variables receive the columns of each cursor row in 1.3.2, and
        ' @Cd_RecebivelCartao receives the receivable matched for that row.
        comandoPrincipal.AppendLine("    DECLARE @Cd_AdministradoraCartaoEDI As Integer")
        comandoPrincipal.AppendLine("    DECLARE @Cd_BandeiraCartaoEDI As Integer")
        comandoPrincipal.AppendLine("    DECLARE @No_ResumoDeVenda As Integer")
        comandoPrincipal.AppendLine("    DECLARE @Vl_Liquido As Money")
        comandoPrincipal.AppendLine("    DECLARE @Vl_Bruto As Money")
        comandoPrincipal.AppendLine("    DECLARE @Dt_Credito As Date")
        comandoPrincipal.AppendLine("    DECLARE @Cd_BaixaRecebivelCartao As Integer")
        comandoPrincipal.AppendLine("    DECLARE @Cd_RecebivelCartao As Integer")
        comandoPrincipal.AppendLine("    DECLARE @Dt_InicioControle As Date")
        comandoPrincipal.AppendLine("    ")
        ' Style 103 reads the literal as day/month/year. Summaries credited before this cut-off
        ' never get a settlement from step 1.
        comandoPrincipal.AppendLine("    SET @Dt_InicioControle = Convert(Date,'01/06/2017',103)")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 1) Inclue registros na tabela ResumoEletronicoCartaoEDI, sem correspondencia na tabela BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 1.1) Grava em tabela temporária, os registros de venda, da tabela ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("    --      que não existe na tabela BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        comandoPrincipal.AppendLine("       SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        ' Each new code is the next sequence number with Parametro.No_BD appended as text. With
        ' No_Sequencial 1200, No_BD 3 and three rows, ROW_NUMBER gives 1 to 3 and the codes become
        ' 12013, 12023 and 12033.
        comandoPrincipal.AppendLine("                Convert(Integer,Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ResumoEletronicoCartaoEDI.Cd_RecebivelCartao ASC)) + Convert(Varchar,Parametro.No_BD)) As Cd_BaixaRecebivelCartao,")
        ' Rows created here are type 2, and step 3 only deletes type 2 settlements, so it can
        ' remove rows of this kind once they lose their summary.
        comandoPrincipal.AppendLine("                2 As No_TipoBaixaRecebivelCartao,")
        ' Left NULL here; step 1.3 fills it when a matching sale receivable is found.
        comandoPrincipal.AppendLine("                NULL As Cd_RecebivelCartao,")
        comandoPrincipal.AppendLine("                ResumoEletronicoCartaoEDI.Dt_Credito As Dt_Recebimento,")
        ' Type 3 records 0 received and puts its net value into Vl_Ajuste, while other types
        ' record the net value as received and 0 adjustment. The discount below is gross minus net
        ' for every type.
        comandoPrincipal.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0")
        comandoPrincipal.AppendLine("                     Else ResumoEletronicoCartaoEDI.Vl_Liquido ")
        comandoPrincipal.AppendLine("                End As Vl_Recebido,")
        comandoPrincipal.AppendLine("                ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Desconto,")
        comandoPrincipal.AppendLine("                Convert(Money,0) As Vl_JurosAntecipacao,")
        comandoPrincipal.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then Convert(Money,ResumoEletronicoCartaoEDI.Vl_Liquido)")
        comandoPrincipal.AppendLine("                     Else Convert(Money,0)")
        comandoPrincipal.AppendLine("                End As Vl_Ajuste,")
        ' Kept so that 1.3 and 1.4 can join each new settlement back to its summary, whose
        ' Cd_BaixaRecebivelCartao is still NULL at this point.
        comandoPrincipal.AppendLine("                ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("       INTO     #NovoBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("       FROM     ResumoEletronicoCartaoEDI")
        ' Parametro supplies No_BD for the code. Each of its rows repeats every summary, so a
        ' single row gives one settlement per summary.
        comandoPrincipal.AppendLine("                CROSS JOIN Parametro")
        ' Summaries are skipped when the user has no ContratoEDI row for their administrator and
        ' brand.
        comandoPrincipal.AppendLine("                INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        comandoPrincipal.AppendLine("                           And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        comandoPrincipal.AppendLine("                LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        ' The sequencer row for Cd_BaixaRecebivelCartao must exist. Without it the inner join
        ' yields no rows, and the step creates nothing.
        comandoPrincipal.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        comandoPrincipal.AppendLine("       WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Types 2, 3 and 5 get settlements, but only types 2 and 3 are later matched to a
        ' receivable in 1.3 and resynchronised in step 2.
        comandoPrincipal.AppendLine("                And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3,5)")
        ' A NULL Ic_Duplicado counts as not duplicated.
        comandoPrincipal.AppendLine("                And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        ' Only summaries without a settlement are taken. Step 1.4 fills this column, so a later
        ' run does not settle the same summary again.
        comandoPrincipal.AppendLine("                And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        comandoPrincipal.AppendLine("                And ResumoEletronicoCartaoEDI.Dt_Credito >= @Dt_InicioControle")
        ' A NULL contract start date removes the contract limit, leaving only the fixed cut-off.
        comandoPrincipal.AppendLine("                And (ResumoEletronicoCartaoEDI.Dt_Credito >= ContratoEDI.Dt_InicioUtilizacaoEDI")
        comandoPrincipal.AppendLine("                     Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)")
        comandoPrincipal.AppendLine("       ORDER BY ResumoEletronicoCartaoEDI.Dt_Credito")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        ' The message names the step and adds the server error. GOTO Erros skips all remaining
        ' steps, and the cursor does not exist yet at this point.
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 1.2) Insere os registros na tabela BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' Copies every temp row unchanged, except that Ic_Atualizar is set to 1, which step 4
        ' reads when choosing what to recalculate.
        comandoPrincipal.AppendLine("        INSERT   INTO BaixaRecebivelCartao (")
        comandoPrincipal.AppendLine("                 Cd_PessoaUsuaria,")
        comandoPrincipal.AppendLine("                 Cd_BaixaRecebivelCartao,")
        comandoPrincipal.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        comandoPrincipal.AppendLine("                 Cd_RecebivelCartao,")
        comandoPrincipal.AppendLine("                 Dt_Recebimento,")
        comandoPrincipal.AppendLine("                 Vl_Recebido,")
        comandoPrincipal.AppendLine("                 Vl_Desconto,")
        comandoPrincipal.AppendLine("                 Vl_JurosAntecipacao,")
        comandoPrincipal.AppendLine("                 Vl_Ajuste,")
        comandoPrincipal.AppendLine("                 Ic_Atualizar,")
        comandoPrincipal.AppendLine("                 Id_ResumoEletronicoCartaoEDI)")
        comandoPrincipal.AppendLine("        SELECT   Cd_PessoaUsuaria,")
        comandoPrincipal.AppendLine("                 Cd_BaixaRecebivelCartao,")
        comandoPrincipal.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        comandoPrincipal.AppendLine("                 Cd_RecebivelCartao,")
        comandoPrincipal.AppendLine("                 Dt_Recebimento,")
        comandoPrincipal.AppendLine("                 Vl_Recebido,")
        comandoPrincipal.AppendLine("                 Vl_Desconto,")
        comandoPrincipal.AppendLine("                 Vl_JurosAntecipacao,")
        comandoPrincipal.AppendLine("                 Vl_Ajuste,")
        comandoPrincipal.AppendLine("                 1,")
        comandoPrincipal.AppendLine("                 Id_ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("        FROM     #NovoBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH       ")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 1.3) Faz associação do BaixaRecebivelCartao ao RecebivelCartao corespondente")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 1.3.1) Obterm todas as baixas que estão acontecendo agora")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' Walks only the settlements created in this call, by joining the temp table to their
        ' summaries, and reads the summary fields used for matching. Type 5 rows are left out, so
        ' they stay without a receivable.
        comandoPrincipal.AppendLine("        DECLARE DbCursorBaixaRecebivelCartao CURSOR FOR")
        comandoPrincipal.AppendLine("                SELECT    #NovoBaixaRecebivelCartao.Cd_BaixaRecebivelCartao,")
        comandoPrincipal.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,")
        comandoPrincipal.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,")
        comandoPrincipal.AppendLine("                          ResumoEletronicoCartaoEDI.No_ResumoDeVenda,")
        comandoPrincipal.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Liquido,")
        comandoPrincipal.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Bruto,")
        comandoPrincipal.AppendLine("                          ResumoEletronicoCartaoEDI.Dt_Credito")
        comandoPrincipal.AppendLine("                FROM      #NovoBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                          INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoBaixaRecebivelCartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                                     And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoBaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("                WHERE     ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        ' Earlier credit dates are handled first, so when two new settlements could match the same
        ' receivable, the one credited earlier gets it.
        comandoPrincipal.AppendLine("                ORDER BY  ResumoEletronicoCartaoEDI.Dt_Credito")
        comandoPrincipal.AppendLine("                ")
        ' OPEN is inside the TRY, so a failure while running the cursor query is caught together
        ' with the declaration.
        comandoPrincipal.AppendLine("                OPEN DbCursorBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao obter os resumos de pagamento que ainda não foram processados(' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH        ")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 1.3.2) Varre todas as baixas sem associacao")
        ' This priming fetch loads the first row, and the same fetch at the bottom of the loop
        ' advances it. @@FETCH_STATUS becomes nonzero when rows run out, so an empty cursor skips
        ' the loop entirely.
        comandoPrincipal.AppendLine("    FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        comandoPrincipal.AppendLine("        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        comandoPrincipal.AppendLine("            BEGIN")
        comandoPrincipal.AppendLine("                -- 1.3.2.1 Como está varendo os recebimentos, para cada recebimento tenta encontra a venda correspondente")
        ' Looks for a receivable reached through a non-duplicated type 1 summary that matches the
        ' user, administrator, brand, sale summary number, gross value and exact credit date. The
        ' receivable must have Vl_Saldo above zero and no settlement pointing at it yet. IsNull
        ' turns no match into 0.
        comandoPrincipal.AppendLine("                SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        comandoPrincipal.AppendLine("                                                            RecebivelCartao.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("                                                  FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        comandoPrincipal.AppendLine("                                                            INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                                                                       And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("                                                            LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                                                                       And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("                                                  WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                                                            And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        comandoPrincipal.AppendLine("                                                            And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        comandoPrincipal.AppendLine("                                                            And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        comandoPrincipal.AppendLine("                                                            And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        comandoPrincipal.AppendLine("                                                            And RecebivelCartao.Vl_Saldo > 0")
        comandoPrincipal.AppendLine("                                                            And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        comandoPrincipal.AppendLine("                                                            And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        comandoPrincipal.AppendLine("                                                            And ResumoVenda.Dt_Credito = @Dt_Credito")
        comandoPrincipal.AppendLine("                                                            And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        comandoPrincipal.AppendLine("                                                  ORDER BY  ResumoVenda.Dt_Credito),0)")
        comandoPrincipal.AppendLine("                                               ")
        comandoPrincipal.AppendLine("                -- Se não econtrou acima, que seria com a mesma data de crédito, tenta abaixo onde é admitido diferente de 10 dias entre a data de crédito")
        ' The second pass runs only when there was no exact match. It uses the same filters, but
        ' the credit dates may differ by up to 10 days either way: a sale summary credited 7 days
        ' earlier or later matches, one 11 days away does not. ORDER BY picks the earliest credit
        ' date among the candidates.
        comandoPrincipal.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        comandoPrincipal.AppendLine("                BEGIN                                         ")
        comandoPrincipal.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        comandoPrincipal.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        comandoPrincipal.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        comandoPrincipal.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        comandoPrincipal.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        comandoPrincipal.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        comandoPrincipal.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        comandoPrincipal.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        comandoPrincipal.AppendLine("                                                               And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        comandoPrincipal.AppendLine("                                                               And Abs(DateDiff(day,ResumoVenda.Dt_Credito,@Dt_Credito)) <= 10")
        comandoPrincipal.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        comandoPrincipal.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        comandoPrincipal.AppendLine("                END")
        comandoPrincipal.AppendLine("                ")
        comandoPrincipal.AppendLine("                -- 1.3.2.2 Grava o código do recebível ")
        ' Zero means neither pass found a receivable. The settlement then keeps a NULL
        ' Cd_RecebivelCartao and is counted in no balance in step 4.
        comandoPrincipal.AppendLine("                If @Cd_RecebivelCartao > 0 ")
        comandoPrincipal.AppendLine("                BEGIN")
        comandoPrincipal.AppendLine("                    --1.3.2.2.1 - Faz associação entre BaixaRecebivelCartao e RecebivelCartao")
        comandoPrincipal.AppendLine("                    BEGIN TRY")
        ' Links the settlement through its full key and sets Ic_Atualizar again, so step 4
        ' recalculates the newly linked receivable.
        comandoPrincipal.AppendLine("                       UPDATE BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                       SET    Cd_RecebivelCartao = @Cd_RecebivelCartao,")
        comandoPrincipal.AppendLine("                              Ic_Atualizar = 1")
        comandoPrincipal.AppendLine("                       WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                              And Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                    END TRY")
        comandoPrincipal.AppendLine("                    BEGIN CATCH")
        comandoPrincipal.AppendLine("                       SET @Ds_Erro = 'Erro associar baixa recebivel e recebivel (' + ERROR_MESSAGE() + ')'")
        ' The cursor is open here, so it is closed and released before the jump, because the error
        ' path never reaches the normal CLOSE and DEALLOCATE after the loop.
        comandoPrincipal.AppendLine("                       CLOSE DbCursorBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                       DEALLOCATE DbCursorBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                       GOTO Erros")
        comandoPrincipal.AppendLine("                    END CATCH")
        comandoPrincipal.AppendLine("                END")
        comandoPrincipal.AppendLine("                ")
        ' Must stay the last statement of the loop. Without it @@FETCH_STATUS never changes and
        ' the loop keeps processing the same row.
        comandoPrincipal.AppendLine("                FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        comandoPrincipal.AppendLine("            END")
        ' Runs once the loop ends and releases the cursor before the remaining steps.
        comandoPrincipal.AppendLine("    CLOSE DbCursorBaixaRecebivelCartao ")
        comandoPrincipal.AppendLine("    DEALLOCATE DbCursorBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    --1.4 Faz associação entre BaixaRecebivelCartao e ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' Writes each new settlement code into its summary, matched by user and
        ' Id_ResumoEletronicoCartaoEDI. The IS NULL filter in 1.1 checks this column, and steps 2
        ' and 3 join on it, so without this update step 3 would delete the settlements just
        ' created.
        comandoPrincipal.AppendLine("       UPDATE ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("       SET    Cd_BaixaRecebivelCartao = #NovoBaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("       FROM   #NovoBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("              INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoBaixaRecebivelCartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                         And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoBaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("       SET @Ds_Erro = 'Erro associar baixa recebivel e resumo (' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("       GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 1.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' Sets No_Sequencial to the highest sequence part among all codes ending in
        ' Parametro.No_BD, for every user. For example, 12033 / 10 is 1203 in integer division and
        ' 12033 % 10 is 3, so the next call numbers from 1204. The split by 10 matches codes built
        ' with a one-digit No_BD, and when no code matches, IsNull keeps the current value.
        comandoPrincipal.AppendLine("        UPDATE   SequenciadorGeral")
        comandoPrincipal.AppendLine("        SET      No_Sequencial = IsNull((SELECT   Max(Cd_BaixaRecebivelCartao / 10)")
        comandoPrincipal.AppendLine("                                  FROM     BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                                           CROSS JOIN Parametro")
        comandoPrincipal.AppendLine("                                  WHERE    Cd_BaixaRecebivelCartao % 10 = Parametro.No_BD), No_Sequencial)")
        comandoPrincipal.AppendLine("        WHERE    Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Resumo e Recebível")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' For type 2 and 3 summaries that have a contract and are already linked to a settlement,
        ' rewrites the settlement from the summary, with interest and adjustment zeroed, and flags
        ' it for step 4.
        comandoPrincipal.AppendLine("        UPDATE   BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("        SET      Dt_Recebimento = ResumoEletronicoCartaoEDI.Dt_Credito,")
        comandoPrincipal.AppendLine("                 Vl_Recebido = ResumoEletronicoCartaoEDI.Vl_Liquido,")
        comandoPrincipal.AppendLine("                 Vl_Desconto = (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido),")
        comandoPrincipal.AppendLine("                 Vl_JurosAntecipacao = 0,")
        comandoPrincipal.AppendLine("                 Vl_Ajuste = 0,")
        comandoPrincipal.AppendLine("                 Ic_Atualizar = 1")
        comandoPrincipal.AppendLine("        FROM     ResumoEletronicoCartaoEDI")
        comandoPrincipal.AppendLine("                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        comandoPrincipal.AppendLine("                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        comandoPrincipal.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                            And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("       WHERE     ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                 And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        comandoPrincipal.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        ' A settlement whose date, received value and discount already match is left untouched and
        ' keeps its current flag.
        comandoPrincipal.AppendLine("                 And (BaixaRecebivelCartao.Dt_Recebimento <> ResumoEletronicoCartaoEDI.Dt_Credito")
        comandoPrincipal.AppendLine("                      Or BaixaRecebivelCartao.Vl_Recebido <> ResumoEletronicoCartaoEDI.Vl_Liquido")
        comandoPrincipal.AppendLine("                      Or BaixaRecebivelCartao.Vl_Desconto <> ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido)")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH        ")
        comandoPrincipal.AppendLine("                ")
        comandoPrincipal.AppendLine("    -- 3) Excluir recebível sem correspondencia resumo")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' A type 2 settlement is removed when the LEFT JOIN finds no summary pointing at it.
        ' Receivables linked to those settlements are flagged first so step 4 recalculates them.
        comandoPrincipal.AppendLine("        UPDATE   RecebivelCartao")
        comandoPrincipal.AppendLine("        SET      Ic_Atualizar = 1")
        comandoPrincipal.AppendLine("        FROM     BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                 INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = BaixaRecebivelCartao.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("                 LEFT JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                 And BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao = 2")
        comandoPrincipal.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        comandoPrincipal.AppendLine("                 And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        comandoPrincipal.AppendLine("        ")
        ' Uses the same filters as the UPDATE above and must run after it, because once a
        ' settlement is deleted its receivable can no longer be found through it to be flagged.
        ' When the LEFT JOIN finds no summary, Ic_Duplicado is NULL and IsNull lets that test
        ' pass.
        comandoPrincipal.AppendLine("        DELETE   BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("        FROM     BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("                 LEFT JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                 And BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao = 2")
        comandoPrincipal.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0         ")
        comandoPrincipal.AppendLine("                 And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH        ")
        comandoPrincipal.AppendLine("        ")
        comandoPrincipal.AppendLine("    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' Settlements are summed per receivable when the receivable or the settlement is
        ' flagged, or when the receivable has nothing recorded as received. A flagged
        ' receivable without any settlement gets zero sums; other receivables without any
        ' settlement keep their stored values.
        comandoPrincipal.AppendLine("       SELECT   Recebivelcartao.Cd_PessoaUsuaria,")
        ' Vl_AReceber is grouped with the keys so that it reaches the balance formula through the
        ' temp table.
        comandoPrincipal.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        comandoPrincipal.AppendLine("                Recebivelcartao.Vl_AReceber,")
        comandoPrincipal.AppendLine("                IsNull(Sum(BaixaRecebivelCartao.Vl_Recebido),0) As Vl_Recebido,")
        comandoPrincipal.AppendLine("                IsNull(Sum(BaixaRecebivelCartao.Vl_Desconto),0) As Vl_Desconto,")
        comandoPrincipal.AppendLine("                IsNull(Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao),0) As Vl_JurosAntecipacao,")
        comandoPrincipal.AppendLine("                IsNull(Sum(BaixaRecebivelCartao.Vl_Ajuste),0) As Vl_Ajuste")
        ' #SomaRecebido holds one row per selected receivable, and both updates below read it, so
        ' they act on the same set of receivables.
        comandoPrincipal.AppendLine("       INTO     #SomaRecebido")
        comandoPrincipal.AppendLine("       FROM     Recebivelcartao ")
        comandoPrincipal.AppendLine("                LEFT JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0 ")
        comandoPrincipal.AppendLine("                     Or BaixaRecebivelCartao.Ic_Atualizar <> 0")
        comandoPrincipal.AppendLine("                     Or (Recebivelcartao.Vl_Recebido = 0 And BaixaRecebivelCartao.Cd_RecebivelCartao IS NOT NULL))")
        comandoPrincipal.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
        comandoPrincipal.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        comandoPrincipal.AppendLine("                Recebivelcartao.Vl_AReceber")
        comandoPrincipal.AppendLine("       ")
        ' The balance is the amount to receive minus everything settled. With Vl_AReceber 100,
        ' gross 100 and net 97, a type 2 settlement gives 100 - 97 - 3 - 0 - 0 = 0, and a type 3
        ' settlement gives 100 - 0 - 3 - 0 - 97 = 0. The flag is cleared, so the receivable is
        ' recalculated again only when something new flags it.
        comandoPrincipal.AppendLine("       UPDATE   RecebivelCartao")
        comandoPrincipal.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
        comandoPrincipal.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
        comandoPrincipal.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
        comandoPrincipal.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
        comandoPrincipal.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
        comandoPrincipal.AppendLine("                Ic_Atualizar = 0")
        comandoPrincipal.AppendLine("       FROM     #SomaRecebido")
        comandoPrincipal.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("       ")
        ' Clears the flag only on settlements linked to a recalculated receivable; settlements
        ' without a receivable keep Ic_Atualizar = 1.
        comandoPrincipal.AppendLine("       UPDATE   BaixaRecebivelCartao")
        comandoPrincipal.AppendLine("       SET      Ic_Atualizar = 0")
        comandoPrincipal.AppendLine("       FROM     #SomaRecebido")
        comandoPrincipal.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        comandoPrincipal.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH")
        comandoPrincipal.AppendLine("    ")
        comandoPrincipal.AppendLine("    -- 5) Apaga a tabela temporária")
        comandoPrincipal.AppendLine("    BEGIN TRY")
        ' object_id on tempdb checks that each temp table exists before it is dropped, so the drop
        ' does not raise an error for a table that is absent.
        comandoPrincipal.AppendLine("        If object_id('tempdb..#NovoBaixaRecebivelCartao') is not null")
        comandoPrincipal.AppendLine("           DROP TABLE #NovoBaixaRecebivelCartao")
        comandoPrincipal.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
        comandoPrincipal.AppendLine("           DROP TABLE #SomaRecebido")
        comandoPrincipal.AppendLine("    END TRY")
        comandoPrincipal.AppendLine("    BEGIN CATCH")
        comandoPrincipal.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        comandoPrincipal.AppendLine("        GOTO Erros")
        comandoPrincipal.AppendLine("    END CATCH        ")
        comandoPrincipal.AppendLine("    ")
        ' Reached only when every step succeeded. It commits, then reports success with an empty
        ' error text and 0, and GOTO FIM jumps over the rollback block.
        comandoPrincipal.AppendLine("    COMMIT TRANSACTION")
        comandoPrincipal.AppendLine("    SET @Ds_Erro = ''")
        comandoPrincipal.AppendLine("    SET @No_Retorno = 0")
        comandoPrincipal.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        comandoPrincipal.AppendLine(" GOTO FIM")
        comandoPrincipal.AppendLine(" ")
        ' Every CATCH block jumps here. ROLLBACK undoes all work since BEGIN TRANSACTION, and
        ' @Ds_Erro keeps the message set by the failing step.
        comandoPrincipal.AppendLine(" ERROS:")
        comandoPrincipal.AppendLine("    ROLLBACK")
        comandoPrincipal.AppendLine("    SET @No_Retorno = 1")
        comandoPrincipal.AppendLine("     If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        ' Both paths end here with no RETURN value, so the caller learns the outcome only through
        ' the output parameters.
        comandoPrincipal.AppendLine(" FIM:")
        comandoPrincipal.AppendLine("")
        ' Returns only the procedure definition. This method does not execute it, so the new body
        ' takes effect only once the text is run against the database.
        Return comandoPrincipal.ToString
    End Function

End Class
