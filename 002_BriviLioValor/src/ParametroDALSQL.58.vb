' Builds SQL scripts as plain strings that bring the database structure up to later states. One
' long script redefines a stored procedure that reconciles card-closing parcels with card
' receivables, and two short scripts add a client flag column and then switch it on. Each shared
' function appends lines to a StringBuilder and returns the text, and nothing here executes it.
' The two client-flag scripts must run in order, because the column has to exist before the update
' that fills it can compile. The procedure script is T-SQL and uses temporary tables, TRY/CATCH
' blocks and labels to commit or roll back a single transaction.
Imports System.Text
Imports FirebirdSql.Data
Imports System.Text.RegularExpressions
Imports BriviLio.Valor.Comum
Imports System.Linq
Partial Friend Class ParametroDALSQL

#Region "Script Parâmetro "

#Region "Script Consulta"

   ''' <summary>
   ''' Returns an ALTER PROCEDURE script, so it only succeeds where a procedure of that name already
   ''' exists. When the procedure runs, it does five steps in one transaction. It creates
   ''' receivables for parcels that have none, refreshes receivables whose parcel data changed, and
   ''' deletes type-1 receivables that no parcel points to. It then recomputes settled amounts and
   ''' balances for flagged receivables and drops the temporary tables.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1588Parte2SQL() As String
      Dim stSQL As New StringBuilder

      stSQL.AppendLine("-- ============================================================")
      stSQL.AppendLine("-- Author:" & vbTab & vbTab & "Pedro Almeida Silva")
      stSQL.AppendLine("-- Create date: 04/08/2020")
      stSQL.AppendLine("-- Description:" & vbTab & "Alterada")
      stSQL.AppendLine("-- ============================================================")
      stSQL.AppendLine("ALTER PROCEDURE RecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira")
      ' @Cd_PessoaUsuaria filters the parcel and receivable rows the steps touch, but the
      ' sequencer update in step 1.5 is not filtered by it and reads all receivables. @No_Retorno
      ' ends as 0 on commit and 1 on rollback, and @Ds_Erro holds the failing step's message, or
      ' '' on success.
      stSQL.AppendLine("    @Cd_PessoaUsuaria As integer,")
      stSQL.AppendLine("    @No_Retorno as integer OUTPUT,")
      stSQL.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
      stSQL.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
      stSQL.AppendLine("AS  ")
      ' All steps share this one transaction, so a failure in any TRY block jumps to ERROS and
      ' rolls back every insert, update and delete made before it.
      stSQL.AppendLine("    BEGIN TRANSACTION")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    DECLARE @Dt_InicioControle As Date")
      ' Takes the start date of the latest open mode-2 parameter row for the user (Dt_Final NULL),
      ' truncated to a date. If no such row exists, the variable stays NULL and the >= test in
      ' step 1.1 is never true, so no receivables are created. Steps 2 to 4 do not use this date
      ' and still run.
      stSQL.AppendLine("    SET @Dt_InicioControle = (SELECT   TOP 1")
      stSQL.AppendLine("                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)")
      stSQL.AppendLine("                              FROM     ParametroModoControleVendaCartao")
      stSQL.AppendLine("                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      stSQL.AppendLine("                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão")
      stSQL.AppendLine("                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL")
      stSQL.AppendLine("                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)")
      stSQL.AppendLine("        ")
      stSQL.AppendLine("    -- 1) Inclue registros na tabela ParcelaFechamentoCartaoBandeira, sem correspondencia na tabela RecebivelCartao")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    -- 1.1) Grava em tabela temporária, os registros de venda, da tabela ParcelaFechamentoCartaoBandeira")
      stSQL.AppendLine("    --      que não existe na tabela RecebivelCartao")
      stSQL.AppendLine("    BEGIN TRY")
      stSQL.AppendLine("       SELECT   ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
      ' Each new code is the current sequence plus the row's position in Cd_FechamentoCartao
      ' order, with Parametro.No_BD appended as text. Example: No_Sequencial 500, No_BD 3 and
      ' three parcels give '501'+'3', '502'+'3' and '503'+'3', that is 5013, 5023 and 5033.
      stSQL.AppendLine("                Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao ASC)) + Convert(Varchar,Parametro.No_BD) As Cd_RecebivelCartao,")
      stSQL.AppendLine("                1 As No_TipoRecebivelCartao,")
      stSQL.AppendLine("                FechamentoCartao.Cd_AdministradoraCartao,")
      stSQL.AppendLine("                ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
      stSQL.AppendLine("                FechamentoCartao.Dt_FechamentoCartao As Dt_Venda,")
      stSQL.AppendLine("                ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco As Dt_Vencimento,")
      stSQL.AppendLine("                ParcelaFechamentoCartaoBandeira.Vl_Venda As Vl_AReceber,")
      stSQL.AppendLine("                0 As Vl_Recebido,")
      ' A parcel with no matching fee item gets a 0 discount, so its balance equals the sale
      ' value. With a fee, sale 100 and fee 2.5 give Vl_Saldo 97.5.
      stSQL.AppendLine("                IsNull(ItemDespesa.Vl_Lancamento,0) Vl_Desconto,")
      stSQL.AppendLine("                0 As Vl_JurosAntecipacao,")
      stSQL.AppendLine("                0 As Vl_Ajuste,")
      stSQL.AppendLine("                ParcelaFechamentoCartaoBandeira.Vl_Venda - IsNull(ItemDespesa.Vl_Lancamento,0) As Vl_Saldo,")
      stSQL.AppendLine("                ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
      stSQL.AppendLine("                ParcelaFechamentoCartaoBandeira.No_Parcela")
      ' SELECT INTO creates the temporary table. It keeps Cd_FechamentoCartao and No_Parcela,
      ' which are not inserted into RecebivelCartao, so that step 1.4 can find the source parcel
      ' again.
      stSQL.AppendLine("       INTO     #NovoRecebivelCartao")
      stSQL.AppendLine("       FROM     ParcelaFechamentoCartaoBandeira")
      stSQL.AppendLine("                INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
      stSQL.AppendLine("                           And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
      stSQL.AppendLine("                           And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
      stSQL.AppendLine("                INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
      stSQL.AppendLine("                           And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
      stSQL.AppendLine("                LEFT  JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
      stSQL.AppendLine("                           And ItemDespesa.No_ItemDespesa = ParcelaFechamentoCartaoBandeira.No_ItemDespesa")
      stSQL.AppendLine("                           And ItemDespesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")
      ' Parametro is cross joined, so each of its rows yields its own copy of every selected
      ' parcel, each carrying that row's No_BD.
      stSQL.AppendLine("                CROSS JOIN Parametro")
      ' This is an inner join, so the sequencer row named 'Cd_RecebivelCartao' must exist. If it
      ' is missing, no parcels are selected and nothing is inserted.
      stSQL.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_RecebivelCartao'")
      stSQL.AppendLine("       WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      ' Only parcels not yet linked to a receivable are picked up. Together with step 1.4, this
      ' keeps repeated runs from creating a second receivable for the same parcel.
      stSQL.AppendLine("                And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
      stSQL.AppendLine("                And FechamentoCartao.Dt_FechamentoCartao >= @Dt_InicioControle")
      stSQL.AppendLine("       ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    -- 1.2) Apaga registros da tabela temporária que esteja sem informações de administradora e bandeira")
      stSQL.AppendLine("    BEGIN TRY")
      ' Rows are dropped here when the closing lacks an administrator or the parcel lacks a brand.
      ' This happens after numbering, so the codes actually inserted can skip values. Step 1.5
      ' reads the real maximum, so such gaps do not disturb later numbering.
      stSQL.AppendLine("       DELETE   #NovoRecebivelCartao")
      stSQL.AppendLine("       WHERE    Cd_AdministradoraCartao IS NULL")
      stSQL.AppendLine("                Or Cd_BandeiraCartao IS NULL")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao excluir registros sem administradora ou bandeira(' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH       ")
      stSQL.AppendLine("       ")
      stSQL.AppendLine("    -- 1.3) Insere os registros na tabela RecebivelCartao")
      stSQL.AppendLine("    BEGIN TRY")
      stSQL.AppendLine("        INSERT   INTO RecebivelCartao (")
      stSQL.AppendLine("                 Cd_PessoaUsuaria,")
      stSQL.AppendLine("                 Cd_RecebivelCartao,")
      stSQL.AppendLine("                 No_TipoRecebivelCartao,")
      stSQL.AppendLine("                 Cd_AdministradoraCartao,")
      stSQL.AppendLine("                 Cd_BandeiraCartao,")
      stSQL.AppendLine("                 Dt_Venda,")
      stSQL.AppendLine("                 Dt_Vencimento,")
      stSQL.AppendLine("                 Vl_AReceber,")
      stSQL.AppendLine("                 Vl_Recebido,")
      stSQL.AppendLine("                 Vl_Desconto,")
      stSQL.AppendLine("                 Vl_JurosAntecipacao,")
      stSQL.AppendLine("                 Vl_Ajuste,")
      stSQL.AppendLine("                 Vl_Saldo,")
      stSQL.AppendLine("                 Ic_Atualizar)")
      stSQL.AppendLine("        SELECT   Cd_PessoaUsuaria,")
      stSQL.AppendLine("                 Cd_RecebivelCartao,")
      stSQL.AppendLine("                 No_TipoRecebivelCartao,")
      stSQL.AppendLine("                 Cd_AdministradoraCartao,")
      stSQL.AppendLine("                 Cd_BandeiraCartao,")
      stSQL.AppendLine("                 Dt_Venda,")
      stSQL.AppendLine("                 Dt_Vencimento,")
      stSQL.AppendLine("                 Vl_AReceber,")
      stSQL.AppendLine("                 Vl_Recebido,")
      stSQL.AppendLine("                 Vl_Desconto,")
      stSQL.AppendLine("                 Vl_JurosAntecipacao,")
      stSQL.AppendLine("                 Vl_Ajuste,")
      stSQL.AppendLine("                 Vl_Saldo,")
      ' Ic_Atualizar starts as 1 on every new receivable, which marks it for the balance
      ' recalculation in step 4.
      stSQL.AppendLine("                 1")
      stSQL.AppendLine("        FROM     #NovoRecebivelCartao")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH       ")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    -- 1.4) Atualizar o valor do campo: Cd_RecebivelCartao")
      stSQL.AppendLine("    --      esse campo relaciona as tabelas: ParcelaFechamentoCartaoBandeira e RecebivelCartao ")
      stSQL.AppendLine("    BEGIN TRY")
      ' Writes each new code back into its parcel, matched on user, closing, brand and parcel
      ' number. Steps 2 and 3 join on this link, and it also excludes the parcel from step 1.1 on
      ' later runs.
      stSQL.AppendLine("        UPDATE   ParcelaFechamentoCartaoBandeira")
      stSQL.AppendLine("        SET      Cd_RecebivelCartao = #NovoRecebivelCartao.Cd_RecebivelCartao")
      stSQL.AppendLine("        FROM     #NovoRecebivelCartao")
      stSQL.AppendLine("                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = #NovoRecebivelCartao.Cd_PessoaUsuaria")
      stSQL.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = #NovoRecebivelCartao.Cd_FechamentoCartao")
      stSQL.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = #NovoRecebivelCartao.Cd_BandeiraCartao")
      stSQL.AppendLine("                            And ParcelaFechamentoCartaoBandeira.No_Parcela = #NovoRecebivelCartao.No_Parcela")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    -- 1.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
      stSQL.AppendLine("    BEGIN TRY")
      stSQL.AppendLine("        UPDATE   SequenciadorGeral")
      ' Recovers the sequence part from the stored codes: for codes whose last digit equals No_BD,
      ' dividing by 10 drops that digit. Continuing the example, max(5033 / 10) = 503 becomes the
      ' new No_Sequencial, so the next run numbers from 504. The maximum is taken over all users'
      ' receivables. If no code ends in No_BD, IsNull sets the sequence to 1.
      stSQL.AppendLine("        SET      No_Sequencial = IsNull((SELECT   Max(Cd_RecebivelCartao / 10)")
      stSQL.AppendLine("                                         FROM     RecebivelCartao")
      stSQL.AppendLine("                                                  CROSS JOIN Parametro")
      stSQL.AppendLine("                                         WHERE    Cd_RecebivelCartao % 10 = Parametro.No_BD),1)")
      stSQL.AppendLine("        WHERE    Nm_Atributo = 'Cd_RecebivelCartao'")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH")
      stSQL.AppendLine("    ")
      ' Only receivables already linked to a parcel are compared. When a parcel has no fee
      ' item, Vl_Lancamento counts as 0 in the discount test, as it does in the SET.
      stSQL.AppendLine("    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Parcela e Recebível")
      stSQL.AppendLine("    BEGIN TRY")
      ' Refreshes receivables already linked to a parcel when the closing date, credit date, sale
      ' value or fee differs. It recomputes Vl_Saldo as sale minus fee, treating a missing sale
      ' value as 0.
      stSQL.AppendLine("        UPDATE   RecebivelCartao")
      stSQL.AppendLine("        SET      Dt_Venda = FechamentoCartao.Dt_FechamentoCartao,")
      stSQL.AppendLine("                 Dt_Vencimento = ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
      stSQL.AppendLine("                 Vl_AReceber = ParcelaFechamentoCartaoBandeira.Vl_Venda,")
      stSQL.AppendLine("                 Vl_Desconto = IsNull(ItemDespesa.Vl_Lancamento,0),")
      stSQL.AppendLine("                 Vl_Saldo = IsNull(ParcelaFechamentoCartaoBandeira.Vl_Venda,0) - IsNull(ItemDespesa.Vl_Lancamento,0),")
      ' Setting Ic_Atualizar to 1 marks each refreshed receivable so that step 4 re-derives its
      ' amounts from its settlements.
      stSQL.AppendLine("                 Ic_Atualizar = 1")
      stSQL.AppendLine("        FROM     RecebivelCartao")
      stSQL.AppendLine("                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
      stSQL.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
      stSQL.AppendLine("                 INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
      stSQL.AppendLine("                            And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
      stSQL.AppendLine("                            And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
      stSQL.AppendLine("                 INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
      stSQL.AppendLine("                            And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
      stSQL.AppendLine("                 LEFT  JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
      stSQL.AppendLine("                            And ItemDespesa.No_ItemDespesa = ParcelaFechamentoCartaoBandeira.No_ItemDespesa")
      stSQL.AppendLine("                             And ItemDespesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")
      stSQL.AppendLine("        WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      ' If either side of a <> comparison is NULL, that test is unknown rather than true. A change
      ' to or from NULL alone therefore does not trigger the refresh.
      stSQL.AppendLine("                 And (FechamentoCartao.Dt_FechamentoCartao <> RecebivelCartao.Dt_Venda")
      stSQL.AppendLine("                      Or ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco <> RecebivelCartao.Dt_Vencimento")
      stSQL.AppendLine("                      Or ParcelaFechamentoCartaoBandeira.Vl_Venda <> RecebivelCartao.Vl_AReceber")
      stSQL.AppendLine("                      Or IsNull(ItemDespesa.Vl_Lancamento,0) <> RecebivelCartao.Vl_Desconto)")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH        ")
      stSQL.AppendLine("                ")
      stSQL.AppendLine("    -- 3) Excluir recebível sem correspondencia resumo")
      stSQL.AppendLine("    BEGIN TRY")
      ' Settlements are deleted before their receivables, so none is left pointing at a removed
      ' receivable. The LEFT JOIN with IS NULL selects the receivables that no parcel references
      ' any more.
      stSQL.AppendLine("        DELETE   BaixaRecebivelCartao")
      stSQL.AppendLine("        FROM     RecebivelCartao")
      stSQL.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
      stSQL.AppendLine("                            And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
      stSQL.AppendLine("                 LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
      stSQL.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
      stSQL.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      ' Only type 1, the type created in step 1.1, is removed. Receivables of other types are kept
      ' even when no parcel references them.
      stSQL.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 1")
      stSQL.AppendLine("                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
      stSQL.AppendLine("        ")
      ' Uses the same filter as the statement above, now deleting the receivables themselves.
      stSQL.AppendLine("        DELETE   RecebivelCartao")
      stSQL.AppendLine("        FROM     RecebivelCartao")
      stSQL.AppendLine("                 LEFT JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
      stSQL.AppendLine("                           And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
      stSQL.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      stSQL.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 1")
      stSQL.AppendLine("                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao")
      stSQL.AppendLine("    BEGIN TRY")
      ' Totals the settlements of each receivable that is flagged itself or has any flagged
      ' settlement. Because this is an inner join, receivables without settlements never enter
      ' #SomaRecebido. They keep the values from steps 1 and 2, and their Ic_Atualizar stays 1.
      stSQL.AppendLine("       SELECT   Recebivelcartao.Cd_PessoaUsuaria,")
      stSQL.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
      stSQL.AppendLine("                Recebivelcartao.Vl_AReceber,")
      stSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,")
      stSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,")
      stSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,")
      stSQL.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste")
      stSQL.AppendLine("       INTO     #SomaRecebido")
      stSQL.AppendLine("       FROM     Recebivelcartao ")
      stSQL.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
      stSQL.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
      stSQL.AppendLine("       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
      stSQL.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0")
      stSQL.AppendLine("                     Or EXISTS (SELECT 1")
      stSQL.AppendLine("                                FROM   BaixaRecebivelCartao BaixaAtualizar")
      stSQL.AppendLine("                                WHERE  BaixaAtualizar.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
      stSQL.AppendLine("                                       And BaixaAtualizar.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
      stSQL.AppendLine("                                       And BaixaAtualizar.Ic_Atualizar <> 0))")
      stSQL.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
      stSQL.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
      stSQL.AppendLine("                Recebivelcartao.Vl_AReceber")
      stSQL.AppendLine("       ")
      stSQL.AppendLine("       UPDATE   RecebivelCartao")
      stSQL.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
      stSQL.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
      stSQL.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
      stSQL.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
      ' The balance is the amount due minus every settled total: 100 due, 90 received, 5 discount,
      ' 2 anticipation interest and 0 adjustment leave 3. These sums also overwrite Vl_Desconto,
      ' so the settlements' discounts replace the fee set in steps 1 and 2.
      stSQL.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
      stSQL.AppendLine("                Ic_Atualizar = 0")
      stSQL.AppendLine("       FROM     #SomaRecebido")
      stSQL.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
      stSQL.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
      stSQL.AppendLine("       ")
      ' Clears the flag on every settlement of the recalculated receivables, not only the flagged
      ' ones. The next run then revisits only receivables changed since this one.
      stSQL.AppendLine("       UPDATE   BaixaRecebivelCartao")
      stSQL.AppendLine("       SET      Ic_Atualizar = 0")
      stSQL.AppendLine("       FROM     #SomaRecebido")
      stSQL.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
      stSQL.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH")
      stSQL.AppendLine("    ")
      stSQL.AppendLine("    -- 5) Apaga a tabela temporária")
      stSQL.AppendLine("    BEGIN TRY")
      ' object_id makes each DROP conditional on the temporary table existing, so this step works
      ' whichever tables were actually created.
      stSQL.AppendLine("        If object_id('tempdb..#NovoRecebivelCartao') is not null")
      stSQL.AppendLine("           DROP TABLE #NovoRecebivelCartao")
      stSQL.AppendLine("        ")
      stSQL.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
      stSQL.AppendLine("           DROP TABLE #SomaRecebido")
      stSQL.AppendLine("    END TRY")
      stSQL.AppendLine("    BEGIN CATCH")
      stSQL.AppendLine("        SET @Ds_Erro = 'Erro ao apagar tabela temporária (' + ERROR_MESSAGE() + ')'")
      stSQL.AppendLine("        GOTO Erros")
      stSQL.AppendLine("    END CATCH        ")
      stSQL.AppendLine("    ")
      ' Reached only when no CATCH block fired. It commits and reports success with an empty error
      ' message and a return of 0.
      stSQL.AppendLine("    COMMIT TRANSACTION")
      stSQL.AppendLine("    SET @Ds_Erro = ''")
      stSQL.AppendLine("    SET @No_Retorno = 0")
      ' No step writes @Ds_Aviso. On both paths it is only turned from NULL into ''.
      stSQL.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
      ' Jumps past the error block, so a successful run never reaches the ROLLBACK.
      stSQL.AppendLine(" GOTO FIM")
      stSQL.AppendLine(" ")
      ' Every CATCH block jumps here with @Ds_Erro already set. The rollback undoes all steps, and
      ' a return of 1 signals that @Ds_Erro holds the reason.
      stSQL.AppendLine(" ERROS:")
      stSQL.AppendLine("    ROLLBACK")
      stSQL.AppendLine("    SET @No_Retorno = 1")
      stSQL.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
      stSQL.AppendLine(" FIM:")
      stSQL.AppendLine("")

      Return stSQL.ToString
   End Function


   ''' <summary>
   ''' Returns the guarded column addition. The next function fills the new column, so this script
   ''' must run first.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte1SQL() As String
      Dim stSQL As New StringBuilder

      ' Adds the nullable bit column only when INFORMATION_SCHEMA shows it is missing, so running
      ' the script again does nothing.
      stSQL.AppendLine("If Not Exists(Select * From   INFORMATION_SCHEMA.COLUMNS Where  TABLE_NAME = 'Cliente' And COLUMN_NAME = 'Ic_MostrarLimiteDisponivelNaNfce')")
      stSQL.AppendLine("Alter Table Cliente")
      stSQL.AppendLine("Add Ic_MostrarLimiteDisponivelNaNfce bit NULL")
      stSQL.AppendLine("")

      Return stSQL.ToString
   End Function

   ''' <summary>
   ''' Must run after the column-adding script. In SQL Server, a batch that names a column which
   ''' does not exist yet fails to compile, which is why this update is kept in its own script.
   ''' </summary>
   Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1590Parte2SQL() As String
      Dim stSQL As New StringBuilder

      ' There is no WHERE clause, so every existing client gets the flag set to 1, including any
      ' already set. The column has no default, so clients inserted later without a value get
      ' NULL.
      stSQL.AppendLine("UpDate Cliente")
      stSQL.AppendLine("Set    Ic_MostrarLimiteDisponivelNaNfce = 1")
      stSQL.AppendLine("")

      Return stSQL.ToString
   End Function


#End Region

#End Region

End Class
