' Builds the T-SQL text of a stored procedure that reconciles card payment summaries read from EDI
' files with card receivables for one user, and returns it as one string for the caller to
' execute. The procedure runs inside one transaction. It first creates settlement rows for payment
' summaries that have none. It then pairs each unlinked settlement with a sale receivable through
' four progressively looser match tiers, links the summaries to their new settlements and advances
' the shared key counter. Next it resyncs settlements whose summary values changed, deletes
' settlements no summary references, and recomputes receivable totals and balances. Each CATCH
' jumps to a single error label that frees the cursor and rolls back.
Imports System.Text

Partial Class ParametroDALSQL
    ''' <summary>
    ''' Returns the complete procedure text and runs nothing itself. The text holds only comment
    ''' lines before ALTER PROCEDURE, so it must be executed as its own batch. ALTER also requires
    ''' the procedure to exist already in the target database.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1646Parte1SQL() As String
        ' Each AppendLine ends its line with Environment.NewLine, so every inline "--" comment in
        ' the T-SQL stops at that line break and does not swallow the statement that follows.
        Dim strSQL As New StringBuilder
        strSQL.AppendLine("-- ============================================================")
        strSQL.AppendLine("-- Author:		Fulano de Tal")
        strSQL.AppendLine("-- UPDATE date: 21/12/2020")
        strSQL.AppendLine("-- Description:	Alterada")
        strSQL.AppendLine("-- ============================================================")
        ' The three OUTPUT parameters form the result: @No_Retorno is 0 after commit and 1 after
        ' rollback, and @Ds_Erro carries the failing step's message. @Ds_Aviso is only defaulted
        ' to an empty string when NULL; no step writes a message into it.
        strSQL.AppendLine("ALTER PROCEDURE BaixaRecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI")
        strSQL.AppendLine("    @Cd_PessoaUsuaria As integer,")
        strSQL.AppendLine("    @No_Retorno as integer OUTPUT,")
        strSQL.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
        strSQL.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
        strSQL.AppendLine("AS  ")
        ' Everything up to COMMIT runs in this single transaction. Each CATCH below sets @Ds_Erro
        ' and jumps to the Erros label, which rolls back, so inserts, links and counter changes
        ' from earlier steps are undone together.
        strSQL.AppendLine("    BEGIN TRANSACTION")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- Declara as variaveis")
        ' The cursor loads one row into these variables at a time. @Cd_RecebivelCartao holds the
        ' match result, where 0 means no receivable has been found yet.
        strSQL.AppendLine("    DECLARE @Cd_AdministradoraCartaoEDI As Integer")
        strSQL.AppendLine("    DECLARE @Cd_BandeiraCartaoEDI As Integer")
        strSQL.AppendLine("    DECLARE @No_ResumoDeVenda As Integer")
        strSQL.AppendLine("    DECLARE @Vl_Liquido As Money")
        strSQL.AppendLine("    DECLARE @Vl_Bruto As Money")
        strSQL.AppendLine("    DECLARE @Dt_Credito As Date")
        strSQL.AppendLine("    DECLARE @Cd_BaixaRecebivelCartao As Integer")
        strSQL.AppendLine("    DECLARE @Cd_RecebivelCartao As Integer")
        strSQL.AppendLine("    DECLARE @Dt_InicioControle As Date")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("	-- 1) Obtem a data de inicio do controle")
        ' The start date comes from this user's open mode 2 control row (Dt_Final NULL). If
        ' several rows are open, TOP 1 with Dt_Inicial descending picks the latest. Converting to
        ' Date drops the time of day. The value bounds which summaries steps 3.1 and 3.3.1
        ' consider.
        strSQL.AppendLine("    SET @Dt_InicioControle = (SELECT   TOP 1")
        strSQL.AppendLine("                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)")
        strSQL.AppendLine("                              FROM     ParametroModoControleVendaCartao")
        strSQL.AppendLine("                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão")
        strSQL.AppendLine("                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL")
        strSQL.AppendLine("                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("	-- 2) Verifica se o modo de controle configurado correponde a ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2")
        ' Without such a row the subquery yields NULL and the procedure fails before changing any
        ' data. The cursor has not been declared at this point; the Erros handler allows for that
        ' by checking CURSOR_STATUS first.
        strSQL.AppendLine("	IF @Dt_InicioControle IS NULL")
        strSQL.AppendLine("	   BEGIN")
        strSQL.AppendLine("          SET @Ds_Erro = 'Não encontrada ParametroModoControleVendaCartao com No_ModoControleVendaCartao = 2'")
        strSQL.AppendLine("          GOTO Erros")
        strSQL.AppendLine("	   END")
        strSQL.AppendLine("")
        strSQL.AppendLine("    -- 3) Inclue registros, são casos em tabela ResumoEletronicoCartaoEDI não tem associação a tabela BaixaRecebivelCartao")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- 3.1) Grava em tabela temporária, os registros de venda, da tabela ResumoEletronicoCartaoEDI")
        strSQL.AppendLine("    --      que não existe na tabela BaixaRecebivelCartao")
        strSQL.AppendLine("    BEGIN TRY")
        ' Candidates are type 2 and 3 summaries that are not yet linked to a settlement and not
        ' flagged duplicate. They must be credited on or after the control start and, when the
        ' contract sets an EDI start date, on or after that date too. The inner joins to
        ' ContratoEDI and to the 'Cd_BaixaRecebivelCartao' row of SequenciadorGeral drop every row
        ' when either is missing, so nothing is inserted in that case.
        strSQL.AppendLine("       SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        ' The new key is built as text: the counter plus the row number, followed by
        ' Parametro.No_BD, then converted back to an integer. Example: No_Sequencial 500, No_BD 3,
        ' third row gives '503' + '3' = 5033. Numbering follows Cd_RecebivelCartao, not the
        ' credit-date order of the query.
        strSQL.AppendLine("                Convert(Integer,Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ResumoEletronicoCartaoEDI.Cd_RecebivelCartao ASC)) + Convert(Varchar,Parametro.No_BD)) As Cd_BaixaRecebivelCartao,")
        strSQL.AppendLine("                2 As No_TipoBaixaRecebivelCartao,")
        ' Settlements start without a receivable; the cursor in step 3.3 fills this column when it
        ' finds a match.
        strSQL.AppendLine("                NULL As Cd_RecebivelCartao,")
        strSQL.AppendLine("                ResumoEletronicoCartaoEDI.Dt_Credito As Dt_Recebimento,")
        ' Type 3 summaries post their net value as an adjustment with zero received, while type 2
        ' posts it as received. In both cases the discount is gross minus net. Example: gross 100,
        ' net 95 gives received 95, discount 5, adjustment 0 for type 2, and received 0, discount
        ' 5, adjustment 95 for type 3.
        strSQL.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0")
        strSQL.AppendLine("                     Else ResumoEletronicoCartaoEDI.Vl_Liquido")
        strSQL.AppendLine("                End As Vl_Recebido,")
        strSQL.AppendLine("                ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Desconto,")
        strSQL.AppendLine("                Convert(Money,0) As Vl_JurosAntecipacao,")
        strSQL.AppendLine("                Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then Convert(Money,ResumoEletronicoCartaoEDI.Vl_Liquido)")
        strSQL.AppendLine("                     Else Convert(Money,0)")
        strSQL.AppendLine("                End As Vl_Ajuste,")
        strSQL.AppendLine("                ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI")
        ' SELECT INTO creates the temp table here. Step 3.4 reads it again to link summaries to
        ' the rows inserted in step 3.2, so it must last until then.
        strSQL.AppendLine("       INTO     #NovoBaixaRecebivelCartao")
        strSQL.AppendLine("       FROM     ResumoEletronicoCartaoEDI")
        ' CROSS JOIN Parametro supplies No_BD to every row. Each Parametro row multiplies the
        ' result, so the key scheme relies on that table holding a single row.
        strSQL.AppendLine("                CROSS JOIN Parametro")
        strSQL.AppendLine("                INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        strSQL.AppendLine("                           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        strSQL.AppendLine("                           And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        strSQL.AppendLine("                LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        strSQL.AppendLine("                           And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        strSQL.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        strSQL.AppendLine("       WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        strSQL.AppendLine("                And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        strSQL.AppendLine("                And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        strSQL.AppendLine("                And ResumoEletronicoCartaoEDI.Dt_Credito >= @Dt_InicioControle")
        strSQL.AppendLine("                And (ResumoEletronicoCartaoEDI.Dt_Credito >= ContratoEDI.Dt_InicioUtilizacaoEDI")
        strSQL.AppendLine("                     Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)")
        ' The ORDER BY of a SELECT INTO does not fix stored order or the keys; ROW_NUMBER alone
        ' sets the numbering.
        strSQL.AppendLine("       ORDER BY ResumoEletronicoCartaoEDI.Dt_Credito")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- 3.2) Insere os registros na tabela BaixaRecebivelCartao")
        strSQL.AppendLine("    BEGIN TRY")
        ' Every new settlement is inserted with Ic_Atualizar 1. That flag makes step 6 recompute
        ' the totals of whichever receivable the settlement ends up linked to.
        strSQL.AppendLine("        INSERT   INTO BaixaRecebivelCartao (")
        strSQL.AppendLine("                 Cd_PessoaUsuaria,")
        strSQL.AppendLine("                 Cd_BaixaRecebivelCartao,")
        strSQL.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        strSQL.AppendLine("                 Cd_RecebivelCartao,")
        strSQL.AppendLine("                 Dt_Recebimento,")
        strSQL.AppendLine("                 Vl_Recebido,")
        strSQL.AppendLine("                 Vl_Desconto,")
        strSQL.AppendLine("                 Vl_JurosAntecipacao,")
        strSQL.AppendLine("                 Vl_Ajuste,")
        strSQL.AppendLine("                 Ic_Atualizar,")
        strSQL.AppendLine("                 Id_ResumoEletronicoCartaoEDI)")
        strSQL.AppendLine("        SELECT   Cd_PessoaUsuaria,")
        strSQL.AppendLine("                 Cd_BaixaRecebivelCartao,")
        strSQL.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        strSQL.AppendLine("                 Cd_RecebivelCartao,")
        strSQL.AppendLine("                 Dt_Recebimento,")
        strSQL.AppendLine("                 Vl_Recebido,")
        strSQL.AppendLine("                 Vl_Desconto,")
        strSQL.AppendLine("                 Vl_JurosAntecipacao,")
        strSQL.AppendLine("                 Vl_Ajuste,")
        strSQL.AppendLine("                 1,")
        strSQL.AppendLine("                 Id_ResumoEletronicoCartaoEDI")
        strSQL.AppendLine("        FROM     #NovoBaixaRecebivelCartao")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH       ")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- 3.3) Faz associação do BaixaRecebivelCartao ao RecebivelCartao corespondente")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- 3.3.1) Obterm todas as baixas de recebivel cartão que ainda não foi associada a um recebibel cartão")
        strSQL.AppendLine("    BEGIN TRY")
        ' The cursor walks every settlement of this user still without a receivable, not only
        ' those inserted above. Rows come in credit-date order, so earlier credits claim matching
        ' receivables first. This query filters on the summary's sale date against the control
        ' start, whereas step 3.1 filters on credit date.
        strSQL.AppendLine("        DECLARE DbCursorBaixaRecebivelCartao CURSOR FOR")
        strSQL.AppendLine("                SELECT    BaixaRecebivelCartao.Cd_BaixaRecebivelCartao,")
        strSQL.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI,")
        strSQL.AppendLine("                          ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI,")
        strSQL.AppendLine("                          ResumoEletronicoCartaoEDI.No_ResumoDeVenda,")
        strSQL.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Liquido,")
        strSQL.AppendLine("                          ResumoEletronicoCartaoEDI.Vl_Bruto,")
        strSQL.AppendLine("                          ResumoEletronicoCartaoEDI.Dt_Credito")
        strSQL.AppendLine("                FROM      BaixaRecebivelCartao")
        strSQL.AppendLine("                          INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                     And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = BaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        strSQL.AppendLine("                WHERE     BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("				          And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        strSQL.AppendLine("				          And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        strSQL.AppendLine("				          And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        strSQL.AppendLine("						  And ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= @Dt_InicioControle")
        strSQL.AppendLine("                ORDER BY  ResumoEletronicoCartaoEDI.Dt_Credito")
        strSQL.AppendLine("                ")
        ' OPEN sits inside the TRY, so a failure to open also routes to Erros, where CURSOR_STATUS
        ' decides whether to close and deallocate.
        strSQL.AppendLine("                OPEN DbCursorBaixaRecebivelCartao")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao obter os resumos de pagamento que ainda não foram processados(' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH        ")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- 3.3.2) Varre todas as baixas sem associacao")
        ' A priming fetch comes before the loop and another fetch closes each pass. @@FETCH_STATUS
        ' is 0 only while a row was read, so the loop ends when rows run out.
        strSQL.AppendLine("    FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        strSQL.AppendLine("        WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        strSQL.AppendLine("            BEGIN")
        strSQL.AppendLine("                -- 3.3.2.1 Como está varendo os recebimentos, para cada recebimento tenta encontra a venda correspondente")
        strSQL.AppendLine("				--         Inicialmente tenta com todos os campos de comparação")
        ' Every tier searches type 1 (sale) summaries with the same administrator, brand and sale
        ' summary number, not flagged duplicate, whose receivable still has a positive balance.
        ' The LEFT JOIN test drops receivables already referenced by any settlement. Links made
        ' earlier in this loop are visible inside the transaction, so a receivable claimed once is
        ' skipped afterwards. This first tier also requires equal gross value and equal credit
        ' date. IsNull turns "no row" into 0.
        strSQL.AppendLine("                SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        strSQL.AppendLine("                                                            RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                  FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        strSQL.AppendLine("                                                            INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                       And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                            LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                       And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                  WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                            And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        strSQL.AppendLine("                                                            And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        strSQL.AppendLine("                                                            And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        strSQL.AppendLine("                                                            And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        strSQL.AppendLine("                                                            And RecebivelCartao.Vl_Saldo > 0")
        strSQL.AppendLine("                                                            And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        strSQL.AppendLine("                                                            And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        strSQL.AppendLine("                                                            And ResumoVenda.Dt_Credito = @Dt_Credito")
        strSQL.AppendLine("                                                            And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        strSQL.AppendLine("                                                  ORDER BY  ResumoVenda.Dt_Credito),0)")
        strSQL.AppendLine("                                               ")
        strSQL.AppendLine("                -- 3.3.2.2 Se não econtrou acima, que seria com a mesma data de crédito, tenta abaixo onde é ")
        strSQL.AppendLine("				--         admitido diferente de 10 dias entre a data de crédito")
        ' The second tier keeps the gross value test but lets credit dates differ by up to 10 days
        ' either way. Example: a settlement credited on the 20th matches a sale credited on the
        ' 11th (9 days) but not one on the 9th (11 days). Among several candidates, the earliest
        ' credit date wins.
        strSQL.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        strSQL.AppendLine("                BEGIN                                         ")
        strSQL.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        strSQL.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        strSQL.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        strSQL.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        strSQL.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        strSQL.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        strSQL.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        strSQL.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        strSQL.AppendLine("                                                               And ResumoVenda.Vl_Bruto = @Vl_Bruto")
        strSQL.AppendLine("                                                               And Abs(DateDiff(day,ResumoVenda.Dt_Credito,@Dt_Credito)) <= 10")
        strSQL.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        strSQL.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        strSQL.AppendLine("                END")
        strSQL.AppendLine("")
        strSQL.AppendLine("                -- 3.3.2.3 Se não econtrou acima, faz uma nova tentativa onde não exige a mesma data de crédito e")
        strSQL.AppendLine("				--         aceita diferença no valor de até 0.02")
        ' The third tier drops the date test and accepts a gross difference of at most 0.03 in
        ' either direction. Example: a settlement with gross 100.00 matches sales from 99.97 to
        ' 100.03 but not 100.04.
        strSQL.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        strSQL.AppendLine("                BEGIN                                         ")
        strSQL.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        strSQL.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        strSQL.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        strSQL.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        strSQL.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        strSQL.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        strSQL.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        strSQL.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        strSQL.AppendLine("                                                               And Abs(ResumoVenda.Vl_Bruto - @Vl_Bruto) <= 0.03")
        strSQL.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        strSQL.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        strSQL.AppendLine("                END")
        strSQL.AppendLine("")
        strSQL.AppendLine("                -- 3.3.2.4 Se não econtrou acima, faz uma nova tentativa onde não ao inves de olhar o valor bruto, ")
        strSQL.AppendLine("				--         olha pelo valor líquido")
        ' The fourth tier compares net value exactly instead of gross and has no date test. It
        ' runs only when all three earlier tiers returned 0.
        strSQL.AppendLine("                If @Cd_RecebivelCartao = 0 ")
        strSQL.AppendLine("                BEGIN                                         ")
        strSQL.AppendLine("                   SET @Cd_RecebivelCartao = IsNull((SELECT    TOP 1")
        strSQL.AppendLine("                                                               RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                     FROM      ResumoEletronicoCartaoEDI As ResumoVenda")
        strSQL.AppendLine("                                                               INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoVenda.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                          And RecebivelCartao.Cd_RecebivelCartao = ResumoVenda.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                               LEFT  JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                                          And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        strSQL.AppendLine("                                                     WHERE     ResumoVenda.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                                                               And ResumoVenda.Cd_AdministradoraCartaoEDI = @Cd_AdministradoraCartaoEDI")
        strSQL.AppendLine("                                                               And ResumoVenda.Cd_BandeiraCartaoEDI = @Cd_BandeiraCartaoEDI")
        strSQL.AppendLine("                                                               And ResumoVenda.No_TipoResumoVenda = 1 -- Fixo, referente a venda")
        strSQL.AppendLine("                                                               And IsNull(ResumoVenda.Ic_Duplicado,0) = 0")
        strSQL.AppendLine("                                                               And RecebivelCartao.Vl_Saldo > 0")
        strSQL.AppendLine("                                                               And ResumoVenda.No_ResumoDeVenda = @No_ResumoDeVenda")
        strSQL.AppendLine("                                                               And ResumoVenda.Vl_Liquido = @Vl_Liquido")
        strSQL.AppendLine("                                                               And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        strSQL.AppendLine("                                                     ORDER BY  ResumoVenda.Dt_Credito),0)")
        strSQL.AppendLine("                END")
        strSQL.AppendLine("                                ")
        strSQL.AppendLine("                -- 3.3.2.2 Grava o código do recebível ")
        ' The > 0 test treats 0 as "not found", which relies on receivable codes being positive. A
        ' settlement left unmatched keeps a NULL receivable, so the cursor selects it again on the
        ' next run.
        strSQL.AppendLine("                If @Cd_RecebivelCartao > 0 ")
        strSQL.AppendLine("                BEGIN")
        strSQL.AppendLine("                    --3.3.2.2.1 - Faz associação entre BaixaRecebivelCartao e RecebivelCartao")
        strSQL.AppendLine("                    BEGIN TRY")
        ' Setting Ic_Atualizar to 1 marks this settlement, so step 6 includes its receivable in
        ' the recalculation.
        strSQL.AppendLine("                       UPDATE BaixaRecebivelCartao")
        strSQL.AppendLine("                       SET    Cd_RecebivelCartao = @Cd_RecebivelCartao,")
        strSQL.AppendLine("                              Ic_Atualizar = 1")
        strSQL.AppendLine("                       WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("              And Cd_BaixaRecebivelCartao = @Cd_BaixaRecebivelCartao")
        strSQL.AppendLine("                    END TRY")
        strSQL.AppendLine("                    BEGIN CATCH")
        strSQL.AppendLine("                       SET @Ds_Erro = 'Erro associar baixa recebivel e recebivel (' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("                       GOTO Erros")
        strSQL.AppendLine("                    END CATCH")
        strSQL.AppendLine("                END")
        strSQL.AppendLine("                ")
        ' This fetch runs whether or not a match was found, so each settlement is tried once per
        ' run.
        strSQL.AppendLine("                FETCH NEXT FROM DbCursorBaixaRecebivelCartao INTO @Cd_BaixaRecebivelCartao, @Cd_AdministradoraCartaoEDI,@Cd_BandeiraCartaoEDI,@No_ResumoDeVenda,@Vl_Liquido,@Vl_Bruto,@Dt_Credito")
        strSQL.AppendLine("            END")
        ' After close and deallocate, CURSOR_STATUS reports the cursor as absent, so a later jump
        ' to Erros skips the cursor cleanup block.
        strSQL.AppendLine("    CLOSE DbCursorBaixaRecebivelCartao ")
        strSQL.AppendLine("    DEALLOCATE DbCursorBaixaRecebivelCartao")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    --3.4 Faz associação entre BaixaRecebivelCartao e ResumoEletronicoCartaoEDI")
        strSQL.AppendLine("    BEGIN TRY")
        ' Only summaries collected in step 3.1 are linked, matched by user and Id. This must come
        ' before step 5: that step deletes type 2 settlements that no summary references, and
        ' without these links it would remove the rows just inserted.
        strSQL.AppendLine("       UPDATE ResumoEletronicoCartaoEDI")
        strSQL.AppendLine("       SET    Cd_BaixaRecebivelCartao = #NovoBaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        strSQL.AppendLine("       FROM   #NovoBaixaRecebivelCartao")
        strSQL.AppendLine("              INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoBaixaRecebivelCartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                         And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoBaixaRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("       SET @Ds_Erro = 'Erro associar baixa recebivel e resumo (' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("       GOTO Erros")
        strSQL.AppendLine("    END CATCH")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- 3.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
        strSQL.AppendLine("    BEGIN TRY")
        ' The counter is rebuilt from the highest key ending in No_BD. Integer division by 10
        ' drops that last digit and % 10 selects it, which matches the key format of step 3.1 only
        ' while No_BD is a single digit. Example: keys 5013 and 5023 with No_BD 3 give Max(501,
        ' 502) = 502. With no such key the counter becomes 1.
        strSQL.AppendLine("        UPDATE   SequenciadorGeral")
        strSQL.AppendLine("        SET      No_Sequencial = IsNull((SELECT   Max(Cd_BaixaRecebivelCartao / 10)")
        strSQL.AppendLine("                                         FROM     BaixaRecebivelCartao")
        strSQL.AppendLine("                                                  CROSS JOIN Parametro")
        strSQL.AppendLine("                                         WHERE    Cd_BaixaRecebivelCartao % 10 = Parametro.No_BD),1)")
        strSQL.AppendLine("        WHERE    Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    --4) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Resumo e Recebível")
        strSQL.AppendLine("    BEGIN TRY")
        ' This brings settlements already linked to a summary back in line when the date, net
        ' or discount differ. Received and adjustment are set by summary type as in step 3.1,
        ' discount becomes gross minus net, and interest is cleared. A NULL on either side makes a comparison
        ' unknown, so that comparison alone cannot select the row.
        strSQL.AppendLine("        UPDATE   BaixaRecebivelCartao")
        strSQL.AppendLine("        SET      Dt_Recebimento = ResumoEletronicoCartaoEDI.Dt_Credito,")
        strSQL.AppendLine("                 Vl_Recebido = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End,")
        strSQL.AppendLine("                 Vl_Desconto = (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido),")
        strSQL.AppendLine("                 Vl_JurosAntecipacao = 0,")
        strSQL.AppendLine("                 Vl_Ajuste = Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then ResumoEletronicoCartaoEDI.Vl_Liquido Else 0 End,")
        strSQL.AppendLine("                 Ic_Atualizar = 1")
        ' Unlike step 3.1, this update has no control-start or contract-date filter. Any linked,
        ' non-duplicated type 2 or 3 summary of this user that has a contract row is checked.
        strSQL.AppendLine("        FROM     ResumoEletronicoCartaoEDI")
        strSQL.AppendLine("                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        strSQL.AppendLine("                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        strSQL.AppendLine("                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        strSQL.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        strSQL.AppendLine("                            And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao")
        strSQL.AppendLine("       WHERE     ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (2,3)")
        strSQL.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        strSQL.AppendLine("                 And (BaixaRecebivelCartao.Dt_Recebimento <> ResumoEletronicoCartaoEDI.Dt_Credito")
        strSQL.AppendLine("                      Or BaixaRecebivelCartao.Vl_Recebido <> Case When ResumoEletronicoCartaoEDI.No_TipoResumoVenda = 3 Then 0 Else ResumoEletronicoCartaoEDI.Vl_Liquido End")
        strSQL.AppendLine("                      Or BaixaRecebivelCartao.Vl_Desconto <> ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido)")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH        ")
        strSQL.AppendLine("           ")
        strSQL.AppendLine("    --5) Excluir recebível sem correspondencia resumo")
        strSQL.AppendLine("    BEGIN TRY")
        ' Only type 2 settlements are candidates; step 3.1 creates that type for both type 2 and
        ' type 3 summaries. A settlement survives when any summary of this user references its
        ' key. Because step 4 has already run, the surviving settlements carry current summary
        ' values.
        strSQL.AppendLine("        DELETE   BaixaRecebivelCartao")
        strSQL.AppendLine("        FROM     BaixaRecebivelCartao")
        strSQL.AppendLine("                 LEFT JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                           And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        strSQL.AppendLine("        WHERE    BaixaRecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                 And BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao = 2")
        strSQL.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0         ")
        strSQL.AppendLine("                 And ResumoEletronicoCartaoEDI.Cd_BaixaRecebivelCartao IS NULL")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH        ")
        strSQL.AppendLine("        ")
        strSQL.AppendLine("    --6) Atualizar o Vl_Saldo da tabela RecebivelCartao")
        strSQL.AppendLine("    BEGIN TRY")
        ' Totals are summed per receivable from its settlements. Receivables qualify when they are
        ' flagged for update, have a flagged settlement, or still show zero received. The inner
        ' join means a receivable with no settlements produces no row and keeps its stored totals
        ' and balance.
        strSQL.AppendLine("       SELECT   Recebivelcartao.Cd_PessoaUsuaria,")
        strSQL.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        strSQL.AppendLine("                Recebivelcartao.Vl_AReceber,")
        strSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,")
        strSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,")
        strSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,")
        strSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste")
        strSQL.AppendLine("       INTO     #SomaRecebido")
        strSQL.AppendLine("       FROM     Recebivelcartao ")
        strSQL.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
        strSQL.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
        strSQL.AppendLine("       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0 ")
        strSQL.AppendLine("                     Or BaixaRecebivelCartao.Ic_Atualizar <> 0")
        strSQL.AppendLine("                     Or Recebivelcartao.Vl_Recebido = 0)")
        strSQL.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
        strSQL.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        strSQL.AppendLine("                Recebivelcartao.Vl_AReceber")
        strSQL.AppendLine("       ")
        ' The balance is the amount to receive minus received, discount, anticipation interest and
        ' adjustment. Example: to receive 100, received 95, discount 5 gives balance 0. Step 3.3
        ' requires Vl_Saldo > 0, so this receivable drops out of future matching. Clearing
        ' Ic_Atualizar stops recomputation until something flags it again.
        strSQL.AppendLine("       UPDATE   RecebivelCartao")
        strSQL.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
        strSQL.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
        strSQL.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
        strSQL.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
        strSQL.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
        strSQL.AppendLine("                Ic_Atualizar = 0")
        strSQL.AppendLine("       FROM     #SomaRecebido")
        strSQL.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        strSQL.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        strSQL.AppendLine("       ")
        ' Flags are cleared on every settlement of each recomputed receivable. Settlements still
        ' without a receivable keep Ic_Atualizar 1.
        strSQL.AppendLine("       UPDATE   BaixaRecebivelCartao")
        strSQL.AppendLine("       SET      Ic_Atualizar = 0")
        strSQL.AppendLine("       FROM     #SomaRecebido")
        strSQL.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        strSQL.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH")
        strSQL.AppendLine("    ")
        strSQL.AppendLine("    -- 7) Apaga a tabela temporária")
        strSQL.AppendLine("    BEGIN TRY")
        ' The object_id checks guard the drops, so this step succeeds even when a temp table was
        ' never created. Local temp tables created inside a procedure are also dropped
        ' automatically when it ends.
        strSQL.AppendLine("        If object_id('tempdb..#NovoBaixaRecebivelCartao') is not null")
        strSQL.AppendLine("           DROP TABLE #NovoBaixaRecebivelCartao")
        strSQL.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
        strSQL.AppendLine("           DROP TABLE #SomaRecebido")
        strSQL.AppendLine("    END TRY")
        strSQL.AppendLine("    BEGIN CATCH")
        strSQL.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        strSQL.AppendLine("        GOTO Erros")
        strSQL.AppendLine("    END CATCH        ")
        strSQL.AppendLine("    ")
        ' The outputs are set only after the commit succeeds. GOTO FIM then skips the error block,
        ' so a successful run is never rolled back.
        strSQL.AppendLine("    COMMIT TRANSACTION")
        strSQL.AppendLine("    SET @Ds_Erro = ''")
        strSQL.AppendLine("    SET @No_Retorno = 0")
        strSQL.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        strSQL.AppendLine(" GOTO FIM")
        strSQL.AppendLine(" ")
        strSQL.AppendLine(" ERROS:")
        ' For a global cursor name, CURSOR_STATUS returns -3 when it does not exist, -1 when it is
        ' declared but closed, and 0 or 1 when it is open. So the cursor is deallocated whenever
        ' it exists, and closed first only when open. Example: a failure at step 2 finds no cursor
        ' and skips this block; a failure while opening or looping closes and deallocates it.
        strSQL.AppendLine("    IF CURSOR_STATUS('global','DbCursorBaixaRecebivelCartao') >= -1")
        strSQL.AppendLine("    BEGIN")
        strSQL.AppendLine("       IF CURSOR_STATUS('global','DbCursorBaixaRecebivelCartao') > -1 CLOSE DbCursorBaixaRecebivelCartao")
        strSQL.AppendLine("       DEALLOCATE DbCursorBaixaRecebivelCartao")
        strSQL.AppendLine("    END")
        ' ROLLBACK undoes every change made since BEGIN TRANSACTION. @No_Retorno then becomes 1,
        ' while @Ds_Erro keeps the message set just before the jump.
        strSQL.AppendLine("    ROLLBACK")
        strSQL.AppendLine("    SET @No_Retorno = 1")
        strSQL.AppendLine("     If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        ' Both paths reach this label with the outputs already set; it ends the procedure text.
        strSQL.AppendLine(" FIM:")
        strSQL.AppendLine("")

        ' Returns the accumulated text for the caller to execute.
        Return strSQL.ToString()
    End Function

End Class
