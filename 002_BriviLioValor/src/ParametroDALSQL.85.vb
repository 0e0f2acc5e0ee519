' Builds, as one string, the T-SQL text of an ALTER PROCEDURE that reconciles the
' BaixaRecebivelCartao rows of one user against ResumoEletronicoCartaoEDI summaries. The script
' first creates a BaixaRecebivelCartao row for each unlinked type 2 or 3 summary. It then links
' each unlinked row to an open RecebivelCartao through up to four progressively looser searches,
' writes the new codes back to the summaries and advances the shared sequencer. Finally it
' refreshes or deletes stale rows and recomputes the totals and balance of every flagged
' RecebivelCartao. Every caught error jumps to ERROS, which rolls back and returns 1 in
' @No_Retorno, while the success path commits and returns 0; the function itself only assembles
' the text and runs nothing.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient
Imports System.Text

Partial Friend Class ParametroDALSQL


    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1671Parte1SQL() As String
        ' AppendLine ends every fragment with a line break, and the script depends on that:
        ' several lines carry trailing -- comments, such as the mode filter in step 1, and without
        ' the break each comment would swallow the SQL appended after it.
        Dim comando = New StringBuilder

        comando.AppendLine("-- ============================================================")
        comando.AppendLine("-- Author:		Fulano de Tal")
        comando.AppendLine("-- UPDATE date: 16/04/2021")
        comando.AppendLine("-- Description:	Alterada")
        comando.AppendLine("-- ============================================================")
        ' ALTER rather than CREATE, so the procedure must already exist in the database when this
        ' script runs, otherwise the statement fails.
        comando.AppendLine("ALTER PROCEDURE BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI")
        ' @Cd_PessoaUsuaria scopes every read and write of the card tables to one user; only the
        ' sequencer in step 3.5 is shared, and it is computed from the BaixaRecebivelCartao codes
        ' of all users.
        comando.AppendLine("    @Cd_PessoaUsuaria As integer,")
        ' @No_Retorno is 0 after commit and 1 after rollback; @Ds_Erro holds the message of
        ' whichever step failed and is cleared on success; @Ds_Aviso is only turned from NULL into
        ' an empty string at either exit.
        comando.AppendLine("    @No_Retorno as integer OUTPUT,")
        comando.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
        comando.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
        comando.AppendLine("AS  ")
        ' The transaction opened here spans every step, and each GOTO Erros path ends it with
        ' ROLLBACK, so a failure in a late step also discards the rows inserted and updated by the
        ' earlier ones.
        comando.AppendLine("    BEGIN TRANSACTION")
        comando.AppendLine("    ")
        comando.AppendLine("    -- Declara as variaveis")
        ' These variables receive the cursor columns in step 3.3.2, and @Cd_RecebivelCartao holds
        ' the match found for the current row, 0 when there is none.
        comando.AppendLine("    DECLARE @Cd_AdministradoraCartaoEDI As Integer")
        comando.AppendLine("    DECLARE @Cd_BandeiraCartaoEDI As Integer")
        comando.AppendLine("    DECLARE @No_ResumoDeVenda As Bigint")
        comando.AppendLine("    DECLARE @Vl_Liquido As Money")
        comando.AppendLine("    DECLARE @Vl_Bruto As Money")
        comando.AppendLine("    DECLARE @Dt_Credito As Date")
        comando.AppendLine("    DECLARE @Cd_BaixaRecebivelCartao As Integer")
        comando.AppendLine("    DECLARE @Cd_RecebivelCartao As Integer")
        comando.AppendLine("    DECLARE @Dt_InicioControle As Date")
        comando.AppendLine("    ")
        comando.AppendLine("	-- 1) Obtem a data de inicio do controle")
        ' TOP 1 with ORDER BY Dt_Inicial DESC picks the most recent still-open period (Dt_Final IS
        ' NULL) of mode 2 for this user, and Convert to Date drops any time part of Dt_Inicial.
        ' When no such row exists, the subquery yields NULL.
        comando.AppendLine("    SET @Dt_InicioControle = (SELECT   TOP 1")
        comando.AppendLine("                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)")
        comando.AppendLine("                              FROM     ParametroModoControleVendaCartao")
        comando.AppendLine("                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão")
        comando.AppendLine("                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL")
        comando.AppendLine("                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)")
        comando.AppendLine("    ")
        comando.AppendLine("	-- 2) Verifica se o modo de controle configurado correponde a ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2")
        ' A NULL start date means the user has no open mode 2 period; the procedure leaves through
        ' ERROS before any table is written, so the rollback has nothing to undo.
        comando.AppendLine("	IF @Dt_InicioControle IS NULL")
        comando.AppendLine("	   BEGIN")
        comando.AppendLine("          SET @Ds_Erro = 'Não encontrada ParametroModoControleVendaCartao com No_ModoControleVendaCartao = 2'")
        comando.AppendLine("          GOTO Erros")
        comando.AppendLine("	   END")
        comando.AppendLine("")
        comando.AppendLine("    -- 3) Inclue registros, são casos em tabela ResumoEletronicoCartaoEDI não tem associação a tabela BaixaRecebivelCartao")
        comando.AppendLine("    ")
        comando.AppendLine("    -- 3.1) Grava em tabela temporária, os registros de venda, da tabela ResumoEletronicoCartaoEDI")
        comando.AppendLine("    --      que não existe na tabela BaixaRecebivelCartao")
        comando.AppendLine("    BEGIN TRY")
        ' Stages the payment (2) and adjustment (3) summaries of this user that are not
        ' duplicates, have no Cd_BaixaRecebivelCartao yet and are dated on or after the control
        ' start; the INNER JOIN to ContratoEDI keeps only summaries whose administrator and brand
        ' have a contract row.
        comando.AppendLine("       SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        ' Each new code is the sequencer value plus the row position, with Parametro.No_BD
        ' appended as text and the result converted back to integer. For example, No_Sequencial
        ' 500, the third row and No_BD 7 give '503' + '7' = 5037. Parametro and the sequencer row
        ' must each hold one row, or every summary is repeated; a result beyond the int range
        ' raises an error that the CATCH reports.
        comando.AppendLine("                Convert(Integer,Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ResumoEletronicoCartaoEDI.Cd_RecebivelCartao ASC)) + Convert(Varchar,Parametro.No_BD)) As Cd_BaixaRecebivelCartao,")
        ' Type 2 marks rows created by this step, and step 5 deletes only rows of this type.
        comando.AppendLine("                2 As No_TipoBaixaRecebivelCartao,")
        ' Left NULL so that the cursor in step 3.3.1, which selects rows with no
        ' Cd_RecebivelCartao, picks the new row up for matching.
        comando.AppendLine("                NULL As Cd_RecebivelCartao,")
        comando.AppendLine("                ResumoEletronicoCartaoEDI.Dt_Credito As Dt_Recebimento,")
        ' Type 3 summaries are recorded as an adjustment: Vl_Recebido is 0 and Vl_Ajuste carries
        ' the net amount, while type 2 records the net amount as received. Example: gross 100 and
        ' net 97 give received 97, discount 3 for type 2, but received 0, discount 3 and ajuste 97
        ' for type 3.
        comando.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0")
        comando.AppendLine("                     Else ResumoEletronicoCartaoEDI.Vl_Liquido")
        comando.AppendLine("                End As Vl_Recebido,")
        comando.AppendLine("                ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Desconto,")
        comando.AppendLine("                Convert(Money,0) As Vl_JurosAntecipacao,")
        comando.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then Convert(Money,ResumoEletronicoCartaoEDI.Vl_Liquido)")
        comando.AppendLine("                     Else Convert(Money,0)")
        comando.AppendLine("                End As Vl_Ajuste,")
        ' The summary Id is kept because the summary is not yet linked to the new code; the cursor
        ' and step 3.4 both use this Id to find the summary again.
        comando.AppendLine("                ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI")
        ' #NovoBaixaRecebivelCartao stays alive for the rest of the procedure, since step 3.4
        ' reads it after the cursor loop, and step 7 drops it.
        comando.AppendLine("       INTO     #NovoBaixaRecebivelCartao")
        comando.AppendLine("       FROM     ResumoEletronicoCartaoEDI")
        comando.AppendLine("                CROSS JOIN Parametro")
        comando.AppendLine("                INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comando.AppendLine("                           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        comando.AppendLine("                           And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        comando.AppendLine("                LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comando.AppendLine("                           And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        ' The SequenciadorGeral row for Cd_BaixaRecebivelCartao supplies the numbering base, and
        ' step 3.5 rewrites that same row once the inserts are done.
        comando.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        comando.AppendLine("       WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        ' IsNull treats a missing duplicate flag as not duplicated, here and in every later filter
        ' on Ic_Duplicado.
        comando.AppendLine("                And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        comando.AppendLine("                And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        comando.AppendLine("                And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= @Dt_InicioControle")
        ' A NULL Dt_InicioUtilizacaoEDI sets no lower bound from the contract; otherwise the
        ' summary date must reach both the control start and the contract start.
        comando.AppendLine("                And (ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= ContratoEDI.Dt_InicioUtilizacaoEDI")
        comando.AppendLine("                     Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)")
        ' The codes are numbered by the ORDER BY inside OVER on Cd_RecebivelCartao, so this ORDER
        ' BY does not change which code any summary receives.
        comando.AppendLine("       ORDER BY ResumoEletronicoCartaoEDI.Dt_Credito")
        comando.AppendLine("    END TRY")
        ' Each CATCH embeds ERROR_MESSAGE in @Ds_Erro before jumping to ERROS, so the returned
        ' message names the failing step and carries the server's own error text.
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH")
        comando.AppendLine("    ")
        comando.AppendLine("    -- 3.2) Insere os registros na tabela BaixaRecebivelCartao")
        comando.AppendLine("    BEGIN TRY")
        ' Copies every staged row into BaixaRecebivelCartao with Ic_Atualizar = 1, so that step 6
        ' recomputes the receivable once the row has been linked to one.
        comando.AppendLine("        INSERT   INTO BaixaRecebivelCartao (")
        comando.AppendLine("                 Cd_PessoaUsuaria,")
        comando.AppendLine("                 Cd_BaixaRecebivelCartao,")
        comando.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        comando.AppendLine("                 Cd_RecebivelCartao,")
        comando.AppendLine("                 Dt_Recebimento,")
        comando.AppendLine("                 Vl_Recebido,")
        comando.AppendLine("                 Vl_Desconto,")
        comando.AppendLine("                 Vl_JurosAntecipacao,")
        comando.AppendLine("                 Vl_Ajuste,")
        comando.AppendLine("                 Ic_Atualizar,")
        comando.AppendLine("                 Id_ResumoEletronicoCartaoEDI)")
        comando.AppendLine("        SELECT   Cd_PessoaUsuaria,")
        comando.AppendLine("                 Cd_BaixaRecebivelCartao,")
        comando.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        comando.AppendLine("                 Cd_RecebivelCartao,")
        comando.AppendLine("                 Dt_Recebimento,")
        comando.AppendLine("                 Vl_Recebido,")
        comando.AppendLine("                 Vl_Desconto,")
        comando.AppendLine("                 Vl_JurosAntecipacao,")
        comando.AppendLine("                 Vl_Ajuste,")
        comando.AppendLine("                 1,")
        comando.AppendLine("                 Id_ResumoEletronicoCartaoEDI")
        comando.AppendLine("        FROM     #NovoBaixaRecebivelCartao")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH       ")
        comando.AppendLine("    ")
        comando.AppendLine("    -- 3.3) Faz associação do BaixaRecebivelCartao ao RecebivelCartao corespondente")
        comando.AppendLine("    ")
        comando.AppendLine("    -- 3.3.1) Obterm todas as baixas de recebivel cartão que ainda não foi associada a um recebibel cartão")
        comando.AppendLine("    BEGIN TRY")
        ' Reads every unlinked BaixaRecebivelCartao of this user, whether older or just inserted,
        ' joined to its summary by Id rather than by Cd_BaixaRecebivelCartao; that is why this
        ' works before step 3.4 links the summaries. Rows come earliest credit date first, so
        ' earlier payments claim receivables before later ones.
        comando.AppendLine("        DECLARE DbCursorBaixaRecebivelCartao CURSOR FOR")
        comando.AppendLine("                SELECT    BaixaRecebivelCartao.Cd_BaixaRecebivelCartao,")
        comando.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,")
        comando.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,")
        comando.AppendLine("                          ResumoEletronicoCartaoEDI.No_ResumoDeVenda,")
        comando.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Liquido,")
        comando.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Bruto,")
        comando.AppendLine("                          ResumoEletronicoCartaoEDI.Dt_Credito")
        comando.AppendLine("                FROM      BaixaRecebivelCartao")
        comando.AppendLine("                          INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        comando.AppendLine("                                     And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = BaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        comando.AppendLine("                WHERE     BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("				          And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        comando.AppendLine("				          And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        comando.AppendLine("				          And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        comando.AppendLine("						  And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= @Dt_InicioControle")
        comando.AppendLine("                ORDER BY  ResumoEletronicoCartaoEDI.Dt_Credito")
        comando.AppendLine("                ")
        ' OPEN sits inside the TRY, so a failing cursor query is reported with this step's own
        ' message.
        comando.AppendLine("                OPEN DbCursorBaixaRecebivelCartao")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao obter os resumos de pagamento que ainda não foram processados(' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH        ")
        comando.AppendLine("    ")
        comando.AppendLine("    -- 3.3.2) Varre todas as baixas sem associacao")
        ' The priming FETCH and the one at the end of the loop fill the same seven variables in
        ' column order, so any change to the cursor SELECT needs both INTO lists changed with it.
        comando.AppendLine("    FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        ' @@FETCH_STATUS is 0 only after a successful fetch, so the loop ends after the last row
        ' and is never entered when the cursor is empty.
        comando.AppendLine("        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        comando.AppendLine("            BEGIN")
        comando.AppendLine("                -- 3.3.2.1 Como está varendo os recebimentos, para cada recebimento tenta encontra a venda correspondente")
        comando.AppendLine("				--         Inicialmente tenta com todos os campos de comparação")
        ' This first search always assigns @Cd_RecebivelCartao, with IsNull turning no row into 0,
        ' so a match from a previous iteration never carries over. It wants a non-duplicate sale
        ' summary (type 1) with the same administrator, brand, resumo number, gross amount and
        ' credit date.
        comando.AppendLine("                SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        comando.AppendLine("                                                            RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                  FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        comando.AppendLine("                                                            INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                       And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        ' The LEFT JOIN together with the IS NULL test below keeps only receivables that no
        ' BaixaRecebivelCartao points to yet. The UPDATE inside the loop links each match at once,
        ' so a receivable claimed in one iteration is excluded from every later search.
        comando.AppendLine("                                                            LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                       And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                  WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                                                            And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        comando.AppendLine("                                                            And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        comando.AppendLine("                                                            And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        comando.AppendLine("                                                            And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        ' Receivables with a balance of 0 or less are never candidates. Balances are refreshed
        ' only in step 6, so a receivable matched during this run still shows its old balance here
        ' and is excluded instead by the link check.
        comando.AppendLine("                                                            And RecebivelCartao.Vl_Saldo > 0")
        comando.AppendLine("                                                            And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        comando.AppendLine("                                                            And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        comando.AppendLine("                                                            And ResumoVenda.Dt_Credito = @Dt_Credito")
        comando.AppendLine("                                                            And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        ' Among several candidates the earliest credit date wins; the 0 produced by IsNull is what
        ' the later checks read as not found, so receivable codes are expected to be positive.
        comando.AppendLine("                                                  ORDER BY  ResumoVenda.Dt_Credito),0)")
        comando.AppendLine("                                               ")
        comando.AppendLine("                -- 3.3.2.2 Se não econtrou acima, que seria com a mesma data de crédito, tenta abaixo onde é ")
        comando.AppendLine("				--         admitido diferente de 10 dias entre a data de crédito")
        ' The second search runs only when the first found nothing and keeps every filter except
        ' the credit date, which may now differ by up to 10 days either way. Example: a payment
        ' credited on day 15 matches a sale credited on day 5 or day 25, but not on day 26.
        comando.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        comando.AppendLine("                BEGIN                                         ")
        comando.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        comando.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        comando.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        comando.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        comando.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        comando.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        comando.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        comando.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        comando.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        comando.AppendLine("                                                               And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        ' DateDiff with day counts calendar-day boundaries, and Abs makes the window the same size
        ' before and after the payment date.
        comando.AppendLine("                                                               And Abs(DateDiff(day,ResumoVenda.Dt_Credito,@Dt_Credito)) <= 10")
        comando.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        comando.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        comando.AppendLine("                END")
        comando.AppendLine("")
        comando.AppendLine("                -- 3.3.2.3 Se não econtrou acima, faz uma nova tentativa onde não exige a mesma data de crédito e")
        comando.AppendLine("				--         aceita diferença no valor de até 0.02")
        ' The third search drops the credit date entirely and lets the gross amounts differ by up
        ' to 0.03 in either direction. Example: a payment with gross 100.00 matches a sale of
        ' 100.03 or 99.97, but not 100.04.
        comando.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        comando.AppendLine("                BEGIN                                         ")
        comando.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        comando.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        comando.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        comando.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        comando.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        comando.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        comando.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        comando.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        comando.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        comando.AppendLine("                                                               And Abs(ResumoVenda.Vl_Bruto - @Vl_Bruto) <= 0.03")
        comando.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        comando.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        comando.AppendLine("                END")
        comando.AppendLine("")
        comando.AppendLine("                -- 3.3.2.4 Se não econtrou acima, faz uma nova tentativa onde não ao inves de olhar o valor bruto, ")
        comando.AppendLine("				--         olha pelo valor líquido")
        ' The last search compares net amounts exactly instead of gross, again without any date
        ' condition, so it pairs summaries whose gross amounts differ by more than 0.03 but whose
        ' net amounts agree.
        comando.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        comando.AppendLine("                BEGIN                                         ")
        comando.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        comando.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        comando.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        comando.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        comando.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        comando.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        comando.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        comando.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        comando.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        comando.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        comando.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        comando.AppendLine("                                                               And ResumoVenda.Vl_Liquido = @Vl_Liquido")
        comando.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        comando.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        comando.AppendLine("                END")
        comando.AppendLine("                                ")
        comando.AppendLine("                -- 3.3.2.2 Grava o código do recebível ")
        ' A match links the row and flags it so that step 6 recomputes that receivable. With no
        ' match the row keeps a NULL Cd_RecebivelCartao and is offered to the cursor again the
        ' next time the procedure runs.
        comando.AppendLine("                If @Cd_RecebivelCartao > 0 ")
        comando.AppendLine("                BEGIN")
        comando.AppendLine("                    --3.3.2.2.1 - Faz associação entre BaixaRecebivelCartao e RecebivelCartao")
        comando.AppendLine("                    BEGIN TRY")
        comando.AppendLine("                       UPDATE BaixaRecebivelCartao")
        comando.AppendLine("                       SET    Cd_RecebivelCartao = @Cd_RecebivelCartao,")
        comando.AppendLine("                              Ic_Atualizar = 1")
        comando.AppendLine("                       WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("              And Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao")
        comando.AppendLine("                    END TRY")
        comando.AppendLine("                    BEGIN CATCH")
        ' On an error during linking, the cursor is closed and deallocated before the jump, so the
        ' ERROS path does not leave it allocated.
        comando.AppendLine("                       SET @Ds_Erro = 'Erro associar baixa recebivel e recebivel (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("                       CLOSE DbCursorBaixaRecebivelCartao")
        comando.AppendLine("                       DEALLOCATE DbCursorBaixaRecebivelCartao")
        comando.AppendLine("                       GOTO Erros")
        comando.AppendLine("                    END CATCH")
        comando.AppendLine("                END")
        comando.AppendLine("                ")
        comando.AppendLine("                FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        comando.AppendLine("            END")
        ' Deallocating frees the cursor name; if the database default makes cursors global, a
        ' cursor left over would make the next DECLARE of this name fail in the same connection.
        comando.AppendLine("    CLOSE DbCursorBaixaRecebivelCartao ")
        comando.AppendLine("    DEALLOCATE DbCursorBaixaRecebivelCartao")
        comando.AppendLine("    ")
        comando.AppendLine("    --3.4 Faz associação entre BaixaRecebivelCartao e ResumoEletronicoCartaoEDI")
        comando.AppendLine("    BEGIN TRY")
        ' Writes each new code back to its summary by the staged Id, and both step 4 and step 5
        ' join on this column. Without this step, step 5 would find no summary pointing to the new
        ' rows and would delete them.
        comando.AppendLine("       UPDATE ResumoEletronicoCartaoEDI")
        comando.AppendLine("       SET    Cd_BaixaRecebivelCartao = #NovoBaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        comando.AppendLine("       FROM   #NovoBaixaRecebivelCartao")
        comando.AppendLine("              INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoBaixaRecebivelCartao.Cd_PessoaUsuaria")
        comando.AppendLine("                         And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoBaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("       SET @Ds_Erro = 'Erro associar baixa recebivel e resumo (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("       GOTO Erros")
        comando.AppendLine("    END CATCH")
        comando.AppendLine("    ")
        comando.AppendLine("    -- 3.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
        comando.AppendLine("    BEGIN TRY")
        comando.AppendLine("        UPDATE   SequenciadorGeral")
        ' Recovers the counter from the highest code ending in this database's No_BD digit, with
        ' integer division by 10 stripping that digit. Example: codes 5037 and 5047 with No_BD 7
        ' give Max(503, 504) = 504, so the next run numbers from 505. With no such code the
        ' counter becomes 1; the reverse matches step 3.1 only while No_BD is a single digit.
        comando.AppendLine("        SET      No_Sequencial = IsNull((SELECT   Max(Cd_BaixaRecebivelCartao / 10)")
        comando.AppendLine("                                         FROM     BaixaRecebivelCartao")
        comando.AppendLine("                                                  CROSS JOIN Parametro")
        comando.AppendLine("                                         WHERE    Cd_BaixaRecebivelCartao % 10 = Parametro.No_BD),1)")
        comando.AppendLine("        WHERE    Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH")
        comando.AppendLine("    ")
        comando.AppendLine("    --4) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Resumo e Recebível")
        comando.AppendLine("    BEGIN TRY")
        ' Brings existing settlements in line with their resumo when the date, net amount or
        ' discount has changed. Juros is reset to 0 and ajuste to 0 (the net amount for type
        ' 3, whose received amount stays 0), and the row is flagged so
        ' step 6 recalculates its receivable. Rows that already match are left untouched,
        ' including their flag.
        comando.AppendLine("        UPDATE   BaixaRecebivelCartao")
        comando.AppendLine("        SET      Dt_Recebimento = ResumoEletronicoCartaoEDI.Dt_Credito,")
        comando.AppendLine("                 Vl_Recebido = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End,")
        comando.AppendLine("                 Vl_Desconto = (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido),")
        comando.AppendLine("                 Vl_JurosAntecipacao = 0,")
        comando.AppendLine("                 Vl_Ajuste = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then ResumoEletronicoCartaoEDI.Vl_Liquido Else 0 End,")
        comando.AppendLine("                 Ic_Atualizar = 1")
        comando.AppendLine("        FROM     ResumoEletronicoCartaoEDI")
        ' Only summaries already linked to a BaixaRecebivelCartao and having a contract row are
        ' considered, and unlike steps 3.1 and 3.3.1 there is no control-start date filter here.
        comando.AppendLine("                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comando.AppendLine("                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        comando.AppendLine("                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        comando.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        comando.AppendLine("                            And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        comando.AppendLine("       WHERE     ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                 And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        comando.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        ' The three comparisons mirror the SET list, so once updated a row no longer qualifies and
        ' a repeated run changes nothing; a NULL on either side makes the comparison unknown and
        ' the row is skipped.
        comando.AppendLine("                 And (BaixaRecebivelCartao.Dt_Recebimento <> ResumoEletronicoCartaoEDI.Dt_Credito")
        comando.AppendLine("                      Or BaixaRecebivelCartao.Vl_Recebido <> Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End")
        comando.AppendLine("                      Or BaixaRecebivelCartao.Vl_Desconto <> ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido)")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH        ")
        comando.AppendLine("           ")
        comando.AppendLine("    --5) Excluir recebível sem correspondencia resumo")
        comando.AppendLine("    BEGIN TRY")
        ' Deletes this user's type 2 rows that no summary references any more. For such rows the
        ' LEFT JOIN yields NULL summary columns, so the IsNull on Ic_Duplicado passes and the IS
        ' NULL test selects them, while a row still referenced by a summary is kept.
        comando.AppendLine("        DELETE   BaixaRecebivelCartao")
        comando.AppendLine("        FROM     BaixaRecebivelCartao")
        comando.AppendLine("                 LEFT JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        comando.AppendLine("                           And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        comando.AppendLine("        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                 And BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao = 2")
        comando.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0         ")
        comando.AppendLine("                 And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH        ")
        comando.AppendLine("        ")
        comando.AppendLine("    --6) Atualizar o Vl_Saldo da tabela RecebivelCartao")
        comando.AppendLine("    BEGIN TRY")
        ' Totals the rows of each receivable that is itself flagged, has a flagged
        ' BaixaRecebivelCartao, or still has Vl_Recebido 0. The condition is tested per joined row
        ' before grouping, so a receivable picked only through flagged rows sums just those rows.
        ' The INNER JOIN leaves out receivables that have no linked row at all.
        comando.AppendLine("       SELECT   Recebivelcartao.Cd_PessoaUsuaria,")
        comando.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        comando.AppendLine("                Recebivelcartao.Vl_AReceber,")
        comando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,")
        comando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,")
        comando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,")
        comando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste")
        comando.AppendLine("       INTO     #SomaRecebido")
        comando.AppendLine("       FROM     Recebivelcartao ")
        comando.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
        comando.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
        comando.AppendLine("       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        comando.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0 ")
        comando.AppendLine("                     Or BaixaRecebivelCartao.Ic_Atualizar <> 0")
        comando.AppendLine("                     Or Recebivelcartao.Vl_Recebido = 0)")
        comando.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
        comando.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        comando.AppendLine("                Recebivelcartao.Vl_AReceber")
        comando.AppendLine("       ")
        ' Overwrites the receivable totals with the sums instead of adding to them, so repeating
        ' the recalculation on unchanged data yields the same values, and it clears the receivable
        ' flag.
        comando.AppendLine("       UPDATE   RecebivelCartao")
        comando.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
        comando.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
        comando.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
        comando.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
        ' The balance is what remains after received, discount, advance interest and adjustment.
        ' Example: Vl_AReceber 100 with one type 2 row of received 97 and discount 3 gives 100 -
        ' 97 - 3 - 0 - 0 = 0. A type 3 row of net 97 contributes received 0 and ajuste 97 instead,
        ' which also leaves 0.
        comando.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
        comando.AppendLine("                Ic_Atualizar = 0")
        comando.AppendLine("       FROM     #SomaRecebido")
        comando.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        comando.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        comando.AppendLine("       ")
        ' Clears the flag on every row of each recalculated receivable; flagged rows that still
        ' have no receivable are absent from #SomaRecebido and keep Ic_Atualizar = 1.
        comando.AppendLine("       UPDATE   BaixaRecebivelCartao")
        comando.AppendLine("       SET      Ic_Atualizar = 0")
        comando.AppendLine("       FROM     #SomaRecebido")
        comando.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        comando.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH")
        comando.AppendLine("    ")
        comando.AppendLine("    -- 7) Apaga a tabela temporária")
        comando.AppendLine("    BEGIN TRY")
        ' Each DROP is guarded by object_id, so it runs only when that temporary table exists.
        comando.AppendLine("        If object_id('tempdb..#NovoBaixaRecebivelCartao') is not null")
        comando.AppendLine("           DROP TABLE #NovoBaixaRecebivelCartao")
        comando.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
        comando.AppendLine("           DROP TABLE #SomaRecebido")
        comando.AppendLine("    END TRY")
        comando.AppendLine("    BEGIN CATCH")
        comando.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        comando.AppendLine("        GOTO Erros")
        comando.AppendLine("    END CATCH        ")
        comando.AppendLine("    ")
        ' On the success path the script commits, clears @Ds_Erro, returns 0 and jumps over the
        ' ERROS block to FIM.
        comando.AppendLine("    COMMIT TRANSACTION")
        comando.AppendLine("    SET @Ds_Erro = ''")
        comando.AppendLine("    SET @No_Retorno = 0")
        comando.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        comando.AppendLine(" GOTO FIM")
        comando.AppendLine(" ")
        comando.AppendLine(" ERROS:")
        ' This block is reached only through GOTO Erros, with @Ds_Erro already set. ROLLBACK
        ' undoes every write since BEGIN TRANSACTION, including the inserted rows and the
        ' sequencer update.
        comando.AppendLine("    ROLLBACK")
        comando.AppendLine("    SET @No_Retorno = 1")
        comando.AppendLine("     If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        comando.AppendLine(" FIM:")
        comando.AppendLine("")

        ' The returned text is one ALTER PROCEDURE statement with no batch separators, so it has
        ' to be executed as a batch of its own, as ALTER PROCEDURE requires.
        Return comando.ToString
    End Function

End Class
