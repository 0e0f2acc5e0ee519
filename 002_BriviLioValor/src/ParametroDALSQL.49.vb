' Builds SQL command text for database structure and data updates, plus a login lookup, and
' returns it as strings without running anything. The largest function produces an ALTER PROCEDURE
' script that reconciles one user's card receivables (RecebivelCartao) against electronic card
' summary records (ResumoEletronicoCartaoEDI) inside a single transaction. Its numbered steps
' share the temp tables #NovoRecebivelCartao and #SomaRecebido and the Ic_Atualizar flags, so they
' must keep their order. Every step's CATCH jumps to one error label that rolls back and sets the
' output codes. The other two functions return a conditional insert of a cash-flow entry type and
' a parameterized count of server logins, which the caller runs with its own parameter values.
Imports System.Text

Partial Friend Class ParametroDALSQL

    ''' <summary>
    ''' Returns the full ALTER PROCEDURE script as one string. The leading lines are SQL comments,
    ''' so ALTER is still the first statement of the batch. Everything appended after it becomes the
    ''' procedure body up to the end of the string, so the caller must send this text as its own
    ''' batch with nothing else after it.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte7SQL() As String

        ' AppendLine ends each piece with a newline, which the script depends on. Inline "--"
        ' comments, such as the one on the mode filter, would otherwise comment out everything
        ' appended after them on the same line.
        Dim _sql As New StringBuilder

        _sql.AppendLine("-- ============================================================")
        _sql.AppendLine("-- Author:		Fulano Beltrano")
        _sql.AppendLine("-- Create date: 30/03/2020")
        _sql.AppendLine("-- Description:	Alterada")
        _sql.AppendLine("-- ============================================================")
        ' @Cd_PessoaUsuaria limits every step to one user. On output, @No_Retorno is 0 on success
        ' and 1 on failure, @Ds_Erro holds the failing step's message, and @Ds_Aviso lists the
        ' brands that were skipped. Assigning with SET to Varchar(300) silently cuts longer error
        ' messages to 300 characters.
        _sql.AppendLine(" ALTER PROCEDURE RecebivelCartao_AtualizarDeResumoEletronicoCartaoEDI")
        _sql.AppendLine("    @Cd_PessoaUsuaria As integer,")
        _sql.AppendLine("    @No_Retorno as integer OUTPUT,")
        _sql.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
        _sql.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
        _sql.AppendLine("AS  ")
        ' The transaction opens before any read or write. Every CATCH block jumps to ERROS, which
        ' rolls back, so the inserts, sequencer change, updates and deletes are all applied
        ' together or not at all.
        _sql.AppendLine("    BEGIN TRANSACTION")
        _sql.AppendLine("    ")
        _sql.AppendLine("    DECLARE @Nm_BandeiraCartaoEDI As Varchar(50)")
        _sql.AppendLine("    DECLARE @Dt_InicioControle As Date")
        _sql.AppendLine("    ")
        ' Takes the Dt_Inicial of the user's open mode-2 control row (Dt_Final NULL), and the
        ' latest one when several are open. If there is none, the variable stays NULL, so the ">=
        ' @Dt_InicioControle" test in step 1.1 is never true and no new receivables are created.
        _sql.AppendLine("    SET @Dt_InicioControle = (SELECT   TOP 1")
        _sql.AppendLine("                                       ParametroModoControleVendaCartao.Dt_Inicial")
        _sql.AppendLine("                              FROM     ParametroModoControleVendaCartao")
        _sql.AppendLine("                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão")
        _sql.AppendLine("                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL")
        _sql.AppendLine("                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)")
        _sql.AppendLine("")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 1) Inclue registros na tabela ResumoEletronicoCartaoEDI, sem correspondencia na tabela RecebivelCartao")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 1.1) Grava em tabela temporária, os registros de venda, da tabela ResumoEletronicoCartaoEDI")
        _sql.AppendLine("    --      que não existe na tabela RecebivelCartao")
        _sql.AppendLine("    BEGIN TRY")
        _sql.AppendLine("       SELECT   ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria,")
        ' The new code joins two number strings: the sequencer value plus the row's position, then
        ' No_BD as a suffix. For example, with No_Sequencial 1200, the third row by Id and No_BD
        ' 5: 1200 + 3 = 1203, giving '12035'. ROW_NUMBER uses the same Id order as the final ORDER
        ' BY, so numbering does not depend on join order.
        _sql.AppendLine("                Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI ASC)) + Convert(Varchar,Parametro.No_BD) As Cd_RecebivelCartao,")
        ' Receivables built here get type 2. Step 3 later deletes type-2 rows only when no summary
        ' and no write-off refers to them, and it treats type 1 differently.
        _sql.AppendLine("                2 As No_TipoRecebivelCartao,")
        ' The correlated subquery returns NULL when no BandeiraCartaoContratoEDI row maps the
        ' contract's EDI administrator and brand codes. Steps 1.2 and 1.3 use that NULL to report
        ' such rows and then drop them.
        _sql.AppendLine("                (SELECT TOP 1 -- Opção por utilizar subquery e não INNER JOIN com a query de fora, ")
        _sql.AppendLine("                              -- porque pode existir duplicidade do campo Cd_BandeiraCartao na tabela BandeiraCartaoContratoEDI")
        _sql.AppendLine("                        BandeiraCartao.Cd_AdministradoraCartao")
        _sql.AppendLine("                 FROM   BandeiraCartaoContratoEDI ")
        _sql.AppendLine("                        INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_BandeiraCartao = BandeiraCartaoContratoEDI.Cd_BandeiraCartao")
        _sql.AppendLine("                 WHERE  BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = ContratoEDI.Cd_PessoaUsuaria")
        _sql.AppendLine("                        And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("                        And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI) As Cd_AdministradoraCartao,")
        ' Uses the same mapping lookup as the administrator column above. A NULL here also routes
        ' the row to the warning list and then to the step 1.3 delete.
        _sql.AppendLine("                (SELECT TOP 1 -- Opção por utilizar subquery e não INNER JOIN com a query de fora, ")
        _sql.AppendLine("                              -- porque pode existir duplicidade do campo Cd_BandeiraCartao na tabela BandeiraCartaoContratoEDI")
        _sql.AppendLine("                        Cd_BandeiraCartao")
        _sql.AppendLine("                 FROM   BandeiraCartaoContratoEDI ")
        _sql.AppendLine("                 WHERE  BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = ContratoEDI.Cd_PessoaUsuaria")
        _sql.AppendLine("                        And BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI = ContratoEDI.Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("                        And BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI = ContratoEDI.Cd_BandeiraCartaoEDI) As Cd_BandeiraCartao,")
        _sql.AppendLine("                ResumoEletronicoCartaoEDI.Dt_CapturaTransacao As Dt_Venda,")
        _sql.AppendLine("                ResumoEletronicoCartaoEDI.Dt_Credito As Dt_Vencimento,")
        ' The summary's values become the starting amounts. For example, with Vl_Bruto 100.00 and
        ' Vl_Liquido 97.00, the receivable has 100.00 to receive, a 3.00 discount and a 97.00
        ' balance. Received, interest and adjustment start at 0 until step 4 totals any
        ' write-offs.
        _sql.AppendLine("                ResumoEletronicoCartaoEDI.Vl_Bruto As Vl_AReceber,")
        _sql.AppendLine("                0 As Vl_Recebido,")
        _sql.AppendLine("                ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Desconto,")
        _sql.AppendLine("                0 As Vl_JurosAntecipacao,")
        _sql.AppendLine("                0 As Vl_Ajuste,")
        _sql.AppendLine("                ResumoEletronicoCartaoEDI.Vl_Liquido As Vl_Saldo,")
        _sql.AppendLine("                ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI")
        _sql.AppendLine("       INTO     #NovoRecebivelCartao")
        _sql.AppendLine("       FROM     ResumoEletronicoCartaoEDI")
        ' CROSS JOIN Parametro supplies No_BD to each row. The INNER JOIN to ContratoEDI silently
        ' drops summaries that have no contract for their administrator and brand codes. Those
        ' rows never reach the step 1.2 warning, which only covers contracts that lack a brand
        ' mapping.
        _sql.AppendLine("                CROSS JOIN Parametro")
        _sql.AppendLine("                INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        _sql.AppendLine("                           And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("                           And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        _sql.AppendLine("                LEFT  JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        _sql.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = ResumoEletronicoCartaoEDI.Cd_RecebivelCartao")
        ' If SequenciadorGeral has no 'Cd_RecebivelCartao' row, this inner join removes every row
        ' and step 1 creates nothing.
        _sql.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_RecebivelCartao'")
        _sql.AppendLine("       WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Only type-1 summaries are taken. A NULL Ic_Duplicado counts as not duplicated. Requiring
        ' Cd_RecebivelCartao to be NULL skips summaries already linked in step 1.5, so running the
        ' procedure again does not create a second receivable for the same summary.
        _sql.AppendLine("                And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (1)")
        _sql.AppendLine("                And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        _sql.AppendLine("                And ResumoEletronicoCartaoEDI.Cd_RecebivelCartao IS NULL")
        _sql.AppendLine("                And ResumoEletronicoCartaoEDI.Dt_CapturaTransacao >= @Dt_InicioControle")
        ' A contract with no Dt_InicioUtilizacaoEDI accepts summaries of any date. Otherwise the
        ' summary date must be on or after that start date.
        _sql.AppendLine("                And (ResumoEletronicoCartaoEDI.Dt_ResumoVenda >= ContratoEDI.Dt_InicioUtilizacaoEDI")
        _sql.AppendLine("                     Or ContratoEDI.Dt_InicioUtilizacaoEDI IS NULL)")
        _sql.AppendLine("       ORDER BY ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 1.2) Verificar se existem registros da tabela temporária que esteja sem informações de administradora e bandeira")
        _sql.AppendLine("    --      caso exista, inclui o nome das bandeiras no campo de avisos (retornado pela procedure)")
        _sql.AppendLine("    BEGIN TRY")
        ' The cursor lists each distinct "administrator - brand" EDI name among the new rows that
        ' lack an administrator or brand. It must run before step 1.3 deletes those rows from the
        ' temp table.
        _sql.AppendLine("       DECLARE DbResumoSemBandeira CURSOR FOR")
        _sql.AppendLine("               SELECT   Distinct ")
        _sql.AppendLine("                        AdministradoraCartaoEDI.Nm_AdministradoraCartaoEDI + ' - ' +")
        _sql.AppendLine("                        BandeiraCartaoEDI.Nm_BandeiraCartaoEDI As Nm_BandeiraCartaoEDI")
        _sql.AppendLine("               FROM     #NovoRecebivelCartao")
        _sql.AppendLine("                        INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoRecebivelCartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                                   And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        _sql.AppendLine("                        INNER JOIN BandeiraCartaoEDI ON BandeiraCartaoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        _sql.AppendLine("                        INNER JOIN AdministradoraCartaoEDI ON AdministradoraCartaoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("               WHERE    Cd_AdministradoraCartao IS NULL")
        _sql.AppendLine("                        Or Cd_BandeiraCartao IS NULL")
        _sql.AppendLine("       OPEN DbResumoSemBandeira")
        _sql.AppendLine("       FETCH NEXT FROM DbResumoSemBandeira INTO @Nm_BandeiraCartaoEDI")
        _sql.AppendLine("           WHILE @@FETCH_STATUS = 0 --PERCORRE ENQUANTO HOUVER REGISTROS")
        _sql.AppendLine("           BEGIN")
        ' The heading is added only while @Ds_Aviso is still NULL, so it appears once. Each name
        ' is then appended with a trailing comma. For two brands the result is the heading
        ' followed by "A - X,B - Y,".
        _sql.AppendLine("               If @Ds_Aviso IS NULL SET @Ds_Aviso = 'Ignorado processamento de algumas vendas, não foi(ram) configurado(s) contrato EDI para a(s) bandeira(s):'")
        _sql.AppendLine("               Set @Ds_Aviso = @Ds_Aviso + @Nm_BandeiraCartaoEDI + ','")
        _sql.AppendLine("               FETCH NEXT FROM DbResumoSemBandeira INTO @Nm_BandeiraCartaoEDI")
        _sql.AppendLine("           END")
        _sql.AppendLine("       CLOSE DbResumoSemBandeira")
        _sql.AppendLine("       DEALLOCATE DbResumoSemBandeira")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao mostrar venda ignoradas (' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        CLOSE DbResumoSemBandeira")
        _sql.AppendLine("        DEALLOCATE DbResumoSemBandeira")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH       ")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 1.3) Apaga registros da tabela temporária que esteja sem informações de administradora e bandeira")
        _sql.AppendLine("    BEGIN TRY")
        ' After the warning is built, the unmapped rows are removed so the insert below never
        ' writes a receivable with a NULL administrator or brand.
        _sql.AppendLine("       DELETE   #NovoRecebivelCartao")
        _sql.AppendLine("       WHERE    Cd_AdministradoraCartao IS NULL")
        _sql.AppendLine("                Or Cd_BandeiraCartao IS NULL")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao excluir registros sem administradora ou bandeira(' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH       ")
        _sql.AppendLine("       ")
        _sql.AppendLine("    -- 1.4) Insere os registros na tabela RecebivelCartao")
        _sql.AppendLine("    BEGIN TRY")
        _sql.AppendLine("        INSERT   INTO RecebivelCartao (")
        _sql.AppendLine("                 Cd_PessoaUsuaria,")
        _sql.AppendLine("                 Cd_RecebivelCartao,")
        _sql.AppendLine("                 No_TipoRecebivelCartao,")
        _sql.AppendLine("                 Cd_AdministradoraCartao,")
        _sql.AppendLine("                 Cd_BandeiraCartao,")
        _sql.AppendLine("                 Dt_Venda,")
        _sql.AppendLine("                 Dt_Vencimento,")
        _sql.AppendLine("                 Vl_AReceber,")
        _sql.AppendLine("                 Vl_Recebido,")
        _sql.AppendLine("                 Vl_Desconto,")
        _sql.AppendLine("                 Vl_JurosAntecipacao,")
        _sql.AppendLine("                 Vl_Ajuste,")
        _sql.AppendLine("                 Vl_Saldo,")
        _sql.AppendLine("                 Ic_Atualizar,")
        _sql.AppendLine("              Id_ResumoEletronicoCartaoEDI)")
        _sql.AppendLine("        SELECT   Cd_PessoaUsuaria,")
        _sql.AppendLine("                 Cd_RecebivelCartao,")
        _sql.AppendLine("                 No_TipoRecebivelCartao,")
        _sql.AppendLine("                 Cd_AdministradoraCartao,")
        _sql.AppendLine("                 Cd_BandeiraCartao,")
        _sql.AppendLine("                 Dt_Venda,")
        _sql.AppendLine("                 Dt_Vencimento,")
        _sql.AppendLine("                 Vl_AReceber,")
        _sql.AppendLine("                 Vl_Recebido,")
        _sql.AppendLine("                 Vl_Desconto,")
        _sql.AppendLine("                 Vl_JurosAntecipacao,")
        _sql.AppendLine("                 Vl_Ajuste,")
        _sql.AppendLine("                 Vl_Saldo,")
        ' The constant 1 fills Ic_Atualizar. This marks each new receivable so step 4 totals its
        ' write-offs, and step 5 later clears the flag.
        _sql.AppendLine("                 1,")
        _sql.AppendLine("              Id_ResumoEletronicoCartaoEDI")
        _sql.AppendLine("        FROM     #NovoRecebivelCartao")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH       ")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 1.5) Atualizar o valor do campo: Cd_RecebivelCartao")
        _sql.AppendLine("    --      esse campo relaciona as tabelas: ResumoEletronicoCartaoEDI e RecebivelCartao ")
        _sql.AppendLine("    BEGIN TRY")
        ' Writes the new code back into each source summary by matching user and Id. This link is
        ' what step 2's inner join and step 3's LEFT JOIN follow, and it excludes the summary from
        ' step 1.1 on later runs.
        _sql.AppendLine("        UPDATE   ResumoEletronicoCartaoEDI")
        _sql.AppendLine("        SET      Cd_RecebivelCartao = #NovoRecebivelCartao.Cd_RecebivelCartao")
        _sql.AppendLine("        FROM     #NovoRecebivelCartao")
        _sql.AppendLine("                 INNER JOIN ResumoEletronicoCartaoEDI ON ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = #NovoRecebivelCartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                            And ResumoEletronicoCartaoEDI.Id_ResumoEletronicoCartaoEDI = #NovoRecebivelCartao.Id_ResumoEletronicoCartaoEDI")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 1.6) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
        _sql.AppendLine("    BEGIN TRY")
        _sql.AppendLine("        UPDATE   SequenciadorGeral")
        ' The sequence is recovered by dropping the last digit, and only codes ending in No_BD
        ' count. With integer division, 12035 / 10 = 1203 and 12035 % 10 = 5. This matches the
        ' codes built in step 1.1 only while No_BD is a single digit. The maximum covers every
        ' user's receivables with that suffix, and the current value is kept when there are none.
        _sql.AppendLine("        SET      No_Sequencial = IsNull((SELECT   Max(Cd_RecebivelCartao / 10)")
        _sql.AppendLine("                                  FROM     RecebivelCartao")
        _sql.AppendLine("                                           CROSS JOIN Parametro")
        _sql.AppendLine("                                  WHERE    Cd_RecebivelCartao % 10 = Parametro.No_BD), No_Sequencial)")
        ' Runs after step 1.4, so the maximum includes the codes just inserted. With new codes up
        ' to 12035, the sequencer becomes 1203 and the next run numbers its rows from 1204.
        _sql.AppendLine("        WHERE    Nm_Atributo = 'Cd_RecebivelCartao'")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Resumo e Recebível")
        _sql.AppendLine("    BEGIN TRY")
        ' Step 2 rewrites the dates, the gross value, the discount and Vl_Saldo. Step 4 recomputes
        ' Vl_Saldo for receivables with write-offs.
        _sql.AppendLine("        UPDATE   RecebivelCartao")
        _sql.AppendLine("        SET      Dt_Venda = ResumoEletronicoCartaoEDI.Dt_CapturaTransacao,")
        _sql.AppendLine("                 Dt_Vencimento = ResumoEletronicoCartaoEDI.Dt_Credito,")
        _sql.AppendLine("                 Vl_AReceber = ResumoEletronicoCartaoEDI.Vl_Bruto,")
        _sql.AppendLine("                 Vl_Desconto = (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido),")
        _sql.AppendLine("                 Vl_Saldo = ResumoEletronicoCartaoEDI.Vl_Liquido,")
        _sql.AppendLine("                 Ic_Atualizar = 1")
        _sql.AppendLine("        FROM     ResumoEletronicoCartaoEDI")
        _sql.AppendLine("                 INNER JOIN ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        _sql.AppendLine("                            And ContratoEDI.Cd_AdministradoraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_AdministradoraCartaoEDI")
        _sql.AppendLine("                            And ContratoEDI.Cd_BandeiraCartaoEDI = ResumoEletronicoCartaoEDI.Cd_BandeiraCartaoEDI")
        _sql.AppendLine("                 INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria")
        _sql.AppendLine("                            And RecebivelCartao.Cd_RecebivelCartao = ResumoEletronicoCartaoEDI.Cd_RecebivelCartao")
        ' Uses the same user, type and duplicate filters as step 1.1, but without the control-date
        ' or contract-start limits. Only receivables already linked to a summary through
        ' Cd_RecebivelCartao are reached. Setting Ic_Atualizar to 1 sends each changed receivable
        ' to step 4.
        _sql.AppendLine("        WHERE    ResumoEletronicoCartaoEDI.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("                 And ResumoEletronicoCartaoEDI.No_TipoResumoVenda IN (1)")
        _sql.AppendLine("                 And IsNull(ResumoEletronicoCartaoEDI.Ic_Duplicado,0) = 0")
        ' A row is rewritten only when the sale date, due date, gross value or derived discount
        ' differs. With <> comparisons, a NULL on either side does not count as a difference, so
        ' such rows are left unchanged.
        _sql.AppendLine("                 And (ResumoEletronicoCartaoEDI.Dt_CapturaTransacao <> RecebivelCartao.Dt_Venda")
        _sql.AppendLine("                      Or ResumoEletronicoCartaoEDI.Dt_Credito <> RecebivelCartao.Dt_Vencimento")
        _sql.AppendLine("                      Or ResumoEletronicoCartaoEDI.Vl_Bruto <> RecebivelCartao.Vl_AReceber")
        _sql.AppendLine("                      Or (ResumoEletronicoCartaoEDI.Vl_Bruto - ResumoEletronicoCartaoEDI.Vl_Liquido) <> RecebivelCartao.Vl_Desconto)")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH        ")
        _sql.AppendLine("                ")
        _sql.AppendLine("    -- 3) Excluir recebível sem correspondencia resumo")
        _sql.AppendLine("    BEGIN TRY")
        ' For the user's type-1 receivables, deletes their write-offs when the LEFT JOIN finds no
        ' ParcelaFechamentoCartaoBandeira row with the same receivable code. The receivables
        ' themselves stay.
        _sql.AppendLine("        DELETE   BaixaRecebivelCartao")
        _sql.AppendLine("        FROM     RecebivelCartao")
        _sql.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                            And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        _sql.AppendLine("                 LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        _sql.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 1")
        _sql.AppendLine("                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
        _sql.AppendLine("        ")
        ' A type-2 receivable is deleted only when no summary points to it and it has no
        ' write-off. When there is no write-off, the ResumoBaixa join is NULL too, and the IsNull
        ' test passes because the missing summary yields NULL.
        _sql.AppendLine("        DELETE   RecebivelCartao")
        _sql.AppendLine("        FROM     RecebivelCartao")
        _sql.AppendLine("                 LEFT JOIN ResumoEletronicoCartaoEDI As ResumoRecebivel ON ResumoRecebivel.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                           And ResumoRecebivel.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        _sql.AppendLine("                 LEFT JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                                And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        _sql.AppendLine("                 LEFT JOIN ResumoEletronicoCartaoEDI As ResumoBaixa ON ResumoBaixa.Cd_PessoaUsuaria = BaixaRecebivelCartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                           And ResumoBaixa.Cd_BaixaRecebivelCartao = BaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        _sql.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 2")
        _sql.AppendLine("                 And IsNull(ResumoRecebivel.Ic_Duplicado,0) = 0         ")
        _sql.AppendLine("                 And ResumoRecebivel.Cd_RecebivelCartao IS NULL")
        _sql.AppendLine("                 And BaixaRecebivelCartao.Cd_RecebivelCartao IS NULL")
        _sql.AppendLine("                 And ResumoBaixa.Cd_BaixaRecebivelCartao IS NULL")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH        ")
        _sql.AppendLine("        ")
        _sql.AppendLine("    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao")
        _sql.AppendLine("    BEGIN TRY")
        ' Sums write-offs per receivable. The WHERE runs before grouping, so a receivable flagged
        ' in step 1.4 or 2 has all its write-offs summed, while an unflagged one sums only its
        ' flagged write-offs. Because of the INNER JOIN, a receivable with no write-offs is not
        ' recomputed and keeps the Vl_Saldo set earlier.
        _sql.AppendLine("       SELECT   Recebivelcartao.Cd_PessoaUsuaria,")
        _sql.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        _sql.AppendLine("                Recebivelcartao.Vl_AReceber,")
        _sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,")
        _sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,")
        _sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,")
        _sql.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste")
        _sql.AppendLine("       INTO     #SomaRecebido")
        _sql.AppendLine("       FROM     Recebivelcartao ")
        _sql.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
        _sql.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
        _sql.AppendLine("       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0 Or BaixaRecebivelCartao.Ic_Atualizar <> 0)")
        _sql.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
        _sql.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        _sql.AppendLine("                Recebivelcartao.Vl_AReceber")
        _sql.AppendLine("       ")
        _sql.AppendLine("       UPDATE   RecebivelCartao")
        _sql.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
        _sql.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
        _sql.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
        _sql.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
        ' The balance is the amount to receive minus every total. For example, 100.00 - 60.00
        ' received - 3.00 discount - 1.00 interest - 0 adjustment = 36.00. The discount total
        ' comes only from write-offs and replaces the summary-based discount set in steps 1 and 2.
        _sql.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
        ' The flag is cleared on each recomputed receivable here. Step 5 then clears any flags
        ' left on receivables and write-offs that this step did not touch.
        _sql.AppendLine("                Ic_Atualizar = 0")
        _sql.AppendLine("       FROM     #SomaRecebido")
        _sql.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        _sql.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 5) Limpa o campo Ic_Atualizar, esse campo é gravado nos registros novos, tem como objetivo marcar os registros que precisam ser totalizados")
        _sql.AppendLine("    BEGIN TRY")
        ' Flags are cleared only for this user, including receivables that step 4 skipped. This
        ' must stay after step 4, which reads the flags.
        _sql.AppendLine("       UPDATE   RecebivelCartao")
        _sql.AppendLine("       SET      Ic_Atualizar = 0")
        _sql.AppendLine("       WHERE    Ic_Atualizar = 1")
        _sql.AppendLine("                And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("       ")
        ' Write-off flags are read only by step 4, so clearing them after it means each flagged
        ' write-off affects exactly one recalculation.
        _sql.AppendLine("       UPDATE   BaixaRecebivelCartao")
        _sql.AppendLine("       SET      Ic_Atualizar = 0")
        _sql.AppendLine("       WHERE    Ic_Atualizar = 1")
        _sql.AppendLine("                And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao limpar o campo atualizar para os registros em baixa (' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH")
        _sql.AppendLine("    ")
        _sql.AppendLine("    -- 6) Apaga a tabela temporária")
        _sql.AppendLine("    BEGIN TRY")
        ' The object_id check keeps DROP from failing when a temp table was never created. Local
        ' temp tables made inside a procedure are also dropped automatically when it ends.
        _sql.AppendLine("        If object_id('tempdb..#NovoRecebivelCartao') is not null")
        _sql.AppendLine("           DROP TABLE #NovoRecebivelCartao")
        _sql.AppendLine("           ")
        _sql.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
        _sql.AppendLine("           DROP TABLE #SomaRecebido")
        _sql.AppendLine("    END TRY")
        _sql.AppendLine("    BEGIN CATCH")
        _sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        _sql.AppendLine("        GOTO Erros")
        _sql.AppendLine("    END CATCH        ")
        _sql.AppendLine("    ")
        ' Commit happens only after every step has succeeded. The outputs are then set to an empty
        ' error message, return code 0 and an empty warning if none was collected. GOTO FIM skips
        ' the error block.
        _sql.AppendLine("    COMMIT TRANSACTION")
        _sql.AppendLine("    SET @Ds_Erro = ''")
        _sql.AppendLine("    SET @No_Retorno = 0")
        _sql.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        _sql.AppendLine(" GOTO FIM")
        _sql.AppendLine(" ")
        ' Every CATCH jumps here after setting @Ds_Erro. ROLLBACK undoes every change since BEGIN
        ' TRANSACTION, including the new receivables and the sequencer update. @No_Retorno becomes
        ' 1.
        _sql.AppendLine(" ERROS:")
        _sql.AppendLine("    ROLLBACK")
        _sql.AppendLine("    SET @No_Retorno = 1")
        _sql.AppendLine("     If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        _sql.AppendLine(" FIM:")
        _sql.AppendLine("")

        Return _sql.ToString()

    End Function


    ''' <summary>
    ''' Inserts cash-flow entry type 23 for user 1 only when no row with code 23 exists for any
    ''' user, so running the script again adds nothing.
    ''' </summary>
    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1548Parte1SQL() As String
        Dim _sql As New StringBuilder

        _sql.AppendLine("If Not EXISTS(SELECT * FROM TipoLancamentoFluxoCaixa WHERE Cd_TipoLancamentoFluxoCaixa = 23)")
        _sql.AppendLine("INSERT INTO TipoLancamentoFluxoCaixa (Cd_PessoaUsuaria, Cd_TipoLancamentoFluxoCaixa, Ds_TipoLancamentoFluxoCaixa)")
        _sql.AppendLine("                               VALUES(1, 23,'OUTRAS LANCAMENTOS BANCARIOS')")
        _sql.AppendLine("")

        Return _sql.ToString()
    End Function


    Friend Shared Function _verificarSeExsisteLoginSQL() As String

        Dim _sql As New StringBuilder

        ' USE master switches the connection's current database, and it stays switched after this
        ' batch. Later commands sent on the same connection without their own USE run against
        ' master.
        _sql.AppendLine("USE master")
        _sql.AppendLine("SELECT COUNT(*) FROM SYS.SYSLOGINS WHERE NAME = @NomeLogin")
        _sql.AppendLine("")

        Return _sql.ToString
    End Function



End Class
