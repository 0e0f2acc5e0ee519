' Builds, as one string, the T-SQL text of an ALTER PROCEDURE that reconciles card receivables
' with card-closing installments for a single user. The function only assembles text; a caller
' must run the returned script against the database to replace the stored procedure. Inside the
' procedure everything runs in one transaction, in this order: create receivables for unlinked
' installments, link them back, and advance the key counter; then realign changed receivables,
' remove orphaned ones with their write-offs, and recompute balances from write-offs. Every step
' sits in TRY/CATCH, fills @Ds_Erro and jumps to a shared error label that rolls back and returns
' 1. Success commits and returns 0 with an empty @Ds_Erro.
Imports System.Text

Friend Partial Class ParametroDALSQL

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte6SQL() As String
        ' Each AppendLine ends its piece with a line terminator, so the script keeps its line
        ' structure. Without it, every inline "--" SQL comment would run on and swallow the SQL
        ' that follows it.
        Dim Commando As New StringBuilder()

        Commando.AppendLine("-- ============================================================")
        Commando.AppendLine("-- Author:" & vbTab & vbTab & "Carlos Pereira Lima")
        Commando.AppendLine("-- Create date: 30/03/2020")
        Commando.AppendLine("-- Description:" & vbTab & "Alterada")
        Commando.AppendLine("-- ============================================================")
        ' ALTER only replaces the body of a procedure that already exists under this name.
        ' @Cd_PessoaUsuaria scopes the reads and writes of each step to one user; the three OUTPUT
        ' parameters carry the status code, the error text and the warning text back to the
        ' caller.
        Commando.AppendLine("ALTER PROCEDURE RecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira")
        Commando.AppendLine("    @Cd_PessoaUsuaria As integer,")
        Commando.AppendLine("    @No_Retorno as integer OUTPUT,")
        Commando.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
        Commando.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
        Commando.AppendLine("AS  ")
        ' The transaction opens before any step, so the ROLLBACK under the ERROS label undoes
        ' whatever earlier steps already wrote.
        Commando.AppendLine("    BEGIN TRANSACTION")
        Commando.AppendLine("    ")
        Commando.AppendLine("    DECLARE @Dt_InicioControle As Date")
        ' Takes the newest still-open period (Dt_Final IS NULL) of control mode 2 for this user,
        ' ordered by Dt_Inicial descending. If no such row exists the variable stays NULL; a
        ' comparison with NULL is never true, so step 1.1 then selects nothing, while steps 2 to 4
        ' still run.
        Commando.AppendLine("    SET @Dt_InicioControle = (SELECT   TOP 1")
        Commando.AppendLine("                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)")
        Commando.AppendLine("                              FROM     ParametroModoControleVendaCartao")
        Commando.AppendLine("                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Commando.AppendLine("                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão")
        Commando.AppendLine("                                       And ParametroModoControleVendaCartao.Dt_Final IS NULL")
        Commando.AppendLine("                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)")
        Commando.AppendLine("        ")
        Commando.AppendLine("    -- 1) Inclue registros na tabela ParcelaFechamentoCartaoBandeira, sem correspondencia na tabela RecebivelCartao")
        Commando.AppendLine("    ")
        Commando.AppendLine("    -- 1.1) Grava em tabela temporária, os registros de venda, da tabela ParcelaFechamentoCartaoBandeira")
        Commando.AppendLine("    --      que não existe na tabela RecebivelCartao")
        Commando.AppendLine("    BEGIN TRY")
        Commando.AppendLine("       SELECT   ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        ' The new key is the text of the counter plus the row number, followed by the text of
        ' Parametro.No_BD. For example, with No_Sequencial 500 and No_BD 3, three parcels get
        ' '5013', '5023' and '5033'. Row numbers follow Cd_FechamentoCartao, so parcels of the
        ' same closing are numbered in no fixed order among themselves.
        Commando.AppendLine("                Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao ASC)) + Convert(Varchar,Parametro.No_BD) As Cd_RecebivelCartao,")
        ' Type 1 is the only receivable type this procedure creates, and steps 3 deletes only type
        ' 1, so other types are left alone.
        Commando.AppendLine("                1 As No_TipoRecebivelCartao,")
        Commando.AppendLine("                FechamentoCartao.Cd_AdministradoraCartao,")
        Commando.AppendLine("                ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        Commando.AppendLine("                FechamentoCartao.Dt_FechamentoCartao As Dt_Venda,")
        Commando.AppendLine("                ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco As Dt_Vencimento,")
        Commando.AppendLine("                ParcelaFechamentoCartaoBandeira.Vl_Venda As Vl_AReceber,")
        Commando.AppendLine("                0 As Vl_Recebido,")
        ' The LEFT JOIN to ItemDespesa makes the discount optional. With Vl_Venda 100 and a linked
        ' Vl_Lancamento of 3, the row gets Vl_Desconto 3 and Vl_Saldo 97. With no linked expense,
        ' it gets 0 and 100.
        Commando.AppendLine("                IsNull(ItemDespesa.Vl_Lancamento,0) Vl_Desconto,")
        Commando.AppendLine("                0 As Vl_JurosAntecipacao,")
        Commando.AppendLine("                0 As Vl_Ajuste,")
        Commando.AppendLine("                ParcelaFechamentoCartaoBandeira.Vl_Venda - IsNull(ItemDespesa.Vl_Lancamento,0) As Vl_Saldo,")
        Commando.AppendLine("                ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        Commando.AppendLine("                ParcelaFechamentoCartaoBandeira.No_Parcela")
        Commando.AppendLine("       INTO     #NovoRecebivelCartao")
        Commando.AppendLine("       FROM     ParcelaFechamentoCartaoBandeira")
        Commando.AppendLine("                INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        Commando.AppendLine("                           And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
        Commando.AppendLine("                           And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        Commando.AppendLine("                INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        Commando.AppendLine("                           And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        Commando.AppendLine("                LEFT  JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        Commando.AppendLine("                           And ItemDespesa.No_ItemDespesa = ParcelaFechamentoCartaoBandeira.No_ItemDespesa")
        Commando.AppendLine("                           And ItemDespesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")
        Commando.AppendLine("                CROSS JOIN Parametro")
        Commando.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_RecebivelCartao'")
        Commando.AppendLine("       WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Only parcels not yet linked to a receivable are picked. Step 1.4 fills the link
        ' afterwards, so a rerun does not create a second receivable for the same parcel.
        Commando.AppendLine("                And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
        ' Closings dated before the start of the current control period never produce new
        ' receivables.
        Commando.AppendLine("                And FechamentoCartao.Dt_FechamentoCartao >= @Dt_InicioControle")
        Commando.AppendLine("       ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de resumo eletronico sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH")
        Commando.AppendLine("    ")
        Commando.AppendLine("    -- 1.2) Apaga registros da tabela temporária que esteja sem informações de administradora e bandeira")
        Commando.AppendLine("    BEGIN TRY")
        ' Rows removed here are never inserted or linked, so their parcels keep a NULL
        ' Cd_RecebivelCartao and are picked again on the next run. The row numbers they already
        ' drew in step 1.1 stay unused as keys.
        Commando.AppendLine("       DELETE   #NovoRecebivelCartao")
        Commando.AppendLine("       WHERE    Cd_AdministradoraCartao IS NULL")
        Commando.AppendLine("                Or Cd_BandeiraCartao IS NULL")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao excluir registros sem administradora ou bandeira(' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH       ")
        Commando.AppendLine("       ")
        Commando.AppendLine("    -- 1.3) Insere os registros na tabela RecebivelCartao")
        Commando.AppendLine("    BEGIN TRY")
        Commando.AppendLine("        INSERT   INTO RecebivelCartao (")
        Commando.AppendLine("                 Cd_PessoaUsuaria,")
        Commando.AppendLine("                 Cd_RecebivelCartao,")
        Commando.AppendLine("                 No_TipoRecebivelCartao,")
        Commando.AppendLine("                 Cd_AdministradoraCartao,")
        Commando.AppendLine("                 Cd_BandeiraCartao,")
        Commando.AppendLine("                 Dt_Venda,")
        Commando.AppendLine("                 Dt_Vencimento,")
        Commando.AppendLine("                 Vl_AReceber,")
        Commando.AppendLine("                 Vl_Recebido,")
        Commando.AppendLine("                 Vl_Desconto,")
        Commando.AppendLine("                 Vl_JurosAntecipacao,")
        Commando.AppendLine("                 Vl_Ajuste,")
        Commando.AppendLine("                 Vl_Saldo,")
        Commando.AppendLine("                 Ic_Atualizar)")
        Commando.AppendLine("        SELECT   Cd_PessoaUsuaria,")
        Commando.AppendLine("                 Cd_RecebivelCartao,")
        Commando.AppendLine("                 No_TipoRecebivelCartao,")
        Commando.AppendLine("                 Cd_AdministradoraCartao,")
        Commando.AppendLine("                 Cd_BandeiraCartao,")
        Commando.AppendLine("                 Dt_Venda,")
        Commando.AppendLine("                 Dt_Vencimento,")
        Commando.AppendLine("                 Vl_AReceber,")
        Commando.AppendLine("                 Vl_Recebido,")
        Commando.AppendLine("                 Vl_Desconto,")
        Commando.AppendLine("                 Vl_JurosAntecipacao,")
        Commando.AppendLine("                 Vl_Ajuste,")
        Commando.AppendLine("                 Vl_Saldo,")
        ' The literal 1 fills Ic_Atualizar, flagging each new receivable so step 4 can select it
        ' when it has write-offs.
        Commando.AppendLine("                 1")
        Commando.AppendLine("        FROM     #NovoRecebivelCartao")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH       ")
        Commando.AppendLine("    ")
        Commando.AppendLine("    -- 1.4) Atualizar o valor do campo: Cd_RecebivelCartao")
        Commando.AppendLine("    --      esse campo relaciona as tabelas: ParcelaFechamentoCartaoBandeira e RecebivelCartao ")
        Commando.AppendLine("    BEGIN TRY")
        Commando.AppendLine("        UPDATE   ParcelaFechamentoCartaoBandeira")
        ' Writes the generated key back onto the source parcel. This link is what step 2 joins on,
        ' what step 3 tests for orphans and what step 1.1 checks to skip already handled parcels.
        Commando.AppendLine("        SET      Cd_RecebivelCartao = #NovoRecebivelCartao.Cd_RecebivelCartao")
        Commando.AppendLine("        FROM     #NovoRecebivelCartao")
        ' The join matches on user, closing, brand and installment number. Those four columns lead
        ' each temp row back to the one parcel it was built from.
        Commando.AppendLine("                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = #NovoRecebivelCartao.Cd_PessoaUsuaria")
        Commando.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = #NovoRecebivelCartao.Cd_FechamentoCartao")
        Commando.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = #NovoRecebivelCartao.Cd_BandeiraCartao")
        Commando.AppendLine("                            And ParcelaFechamentoCartaoBandeira.No_Parcela = #NovoRecebivelCartao.No_Parcela")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH")
        Commando.AppendLine("    ")
        Commando.AppendLine("    -- 1.5) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
        Commando.AppendLine("    BEGIN TRY")
        Commando.AppendLine("        UPDATE   SequenciadorGeral")
        ' Recovers the highest sequence number used on this database. The % 10 test keeps keys
        ' whose last digit equals No_BD, and the division drops that digit. With the keys from
        ' step 1.1, 5033 % 10 = 3 matches and 5033 / 10 gives 503, so the next run starts
        ' numbering after 503. When no key matches, the counter is set to 1.
        Commando.AppendLine("        SET      No_Sequencial = IsNull((SELECT   Max(Cd_RecebivelCartao / 10)")
        Commando.AppendLine("                                         FROM     RecebivelCartao")
        Commando.AppendLine("                                                  CROSS JOIN Parametro")
        Commando.AppendLine("                                         WHERE    Cd_RecebivelCartao % 10 = Parametro.No_BD),1)")
        Commando.AppendLine("        WHERE    Nm_Atributo = 'Cd_RecebivelCartao'")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH")
        Commando.AppendLine("    ")
        Commando.AppendLine("    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Parcela e Recebível")
        Commando.AppendLine("    BEGIN TRY")
        ' Realigns already linked receivables whose sale date, due date, amount or discount no
        ' longer match the parcel. It rewrites those values and the derived Vl_Saldo, and sets
        ' Ic_Atualizar = 1 so step 4 can recompute the balance against the write-offs.
        ' Vl_Recebido, Vl_JurosAntecipacao and Vl_Ajuste are not touched here.
        Commando.AppendLine("        UPDATE   RecebivelCartao")
        Commando.AppendLine("        SET      Dt_Venda = FechamentoCartao.Dt_FechamentoCartao,")
        Commando.AppendLine("                 Dt_Vencimento = ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        Commando.AppendLine("                 Vl_AReceber = ParcelaFechamentoCartaoBandeira.Vl_Venda,")
        Commando.AppendLine("                 Vl_Desconto = IsNull(ItemDespesa.Vl_Lancamento,0),")
        Commando.AppendLine("                 Vl_Saldo = ParcelaFechamentoCartaoBandeira.Vl_Venda - IsNull(ItemDespesa.Vl_Lancamento,0),")
        Commando.AppendLine("                 Ic_Atualizar = 1")
        Commando.AppendLine("        FROM     RecebivelCartao")
        Commando.AppendLine("                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        Commando.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        Commando.AppendLine("                 INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        Commando.AppendLine("                            And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
        Commando.AppendLine("                            And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        Commando.AppendLine("                 INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        Commando.AppendLine("                            And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        Commando.AppendLine("                 LEFT  JOIN ItemDespesa ON ItemDespesa.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        Commando.AppendLine("                            And ItemDespesa.No_ItemDespesa = ParcelaFechamentoCartaoBandeira.No_ItemDespesa")
        Commando.AppendLine("                             And ItemDespesa.Cd_SeqDespesa = ParcelaFechamentoCartaoBandeira.Cd_SeqDespesa")
        Commando.AppendLine("        WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' Receivables whose four values already match are left out, so an unchanged receivable
        ' keeps its current flag and balance.
        Commando.AppendLine("                 And (FechamentoCartao.Dt_FechamentoCartao <> RecebivelCartao.Dt_Venda")
        Commando.AppendLine("                      Or ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco <> RecebivelCartao.Dt_Vencimento")
        Commando.AppendLine("                      Or ParcelaFechamentoCartaoBandeira.Vl_Venda <> RecebivelCartao.Vl_AReceber")
        Commando.AppendLine("                      Or IsNull(ItemDespesa.Vl_Lancamento,0) <> RecebivelCartao.Vl_Desconto)")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH        ")
        Commando.AppendLine("                ")
        Commando.AppendLine("    -- 3) Excluir recebível sem correspondencia resumo")
        Commando.AppendLine("    BEGIN TRY")
        ' Write-offs of orphaned receivables are deleted before the receivables themselves.
        ' Afterwards, no BaixaRecebivelCartao row still points at a receivable the second DELETE
        ' removes. Both statements use the same filter, so they target the same receivables.
        Commando.AppendLine("        DELETE   BaixaRecebivelCartao")
        Commando.AppendLine("        FROM     RecebivelCartao")
        Commando.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        Commando.AppendLine("                            And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        Commando.AppendLine("                 LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        Commando.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        Commando.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Commando.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 1")
        ' After the LEFT JOIN, a NULL parcel key means no parcel is linked to this receivable any
        ' more, for example because its parcel was deleted.
        Commando.AppendLine("                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
        Commando.AppendLine("        ")
        Commando.AppendLine("        DELETE   RecebivelCartao")
        Commando.AppendLine("        FROM     RecebivelCartao")
        Commando.AppendLine("                 LEFT JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        Commando.AppendLine("                           And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        Commando.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Commando.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 1")
        Commando.AppendLine("                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH")
        Commando.AppendLine("    ")
        Commando.AppendLine("    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao")
        Commando.AppendLine("    BEGIN TRY")
        ' Sums the write-offs of each flagged receivable into #SomaRecebido. Because the join is
        ' INNER, a receivable with no write-offs is absent. It keeps the Vl_Saldo from step 1 or
        ' step 2 and keeps its Ic_Atualizar flag.
        Commando.AppendLine("       SELECT   Recebivelcartao.Cd_PessoaUsuaria,")
        Commando.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        Commando.AppendLine("                Recebivelcartao.Vl_AReceber,")
        Commando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Recebido) As Vl_Recebido,")
        Commando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Desconto) As Vl_Desconto,")
        Commando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_JurosAntecipacao) As Vl_JurosAntecipacao,")
        Commando.AppendLine("                Sum(BaixaRecebivelCartao.Vl_Ajuste) As Vl_Ajuste")
        Commando.AppendLine("       INTO     #SomaRecebido")
        Commando.AppendLine("       FROM     Recebivelcartao ")
        Commando.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
        Commando.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
        Commando.AppendLine("       WHERE    Recebivelcartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' A receivable qualifies when it is flagged itself (by step 1.3 or step 2) or when one of
        ' its write-offs carries a flag.
        Commando.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0 Or BaixaRecebivelCartao.Ic_Atualizar <> 0)")
        Commando.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
        Commando.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        Commando.AppendLine("                Recebivelcartao.Vl_AReceber")
        Commando.AppendLine("       ")
        Commando.AppendLine("       UPDATE   RecebivelCartao")
        Commando.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
        Commando.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
        Commando.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
        Commando.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
        ' The balance is the amount due minus every write-off component. For example, Vl_AReceber
        ' 100 with write-offs received 60 and 35, discounts 2 and 1, interest 1 and 0, and
        ' adjustment 0 gives 100 - 95 - 3 - 1 - 0 = 1.
        Commando.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
        ' Clearing the flag keeps the next run from recomputing this receivable unless step 2 or a
        ' write-off flags it again.
        Commando.AppendLine("                Ic_Atualizar = 0")
        Commando.AppendLine("       FROM     #SomaRecebido")
        Commando.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        Commando.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        Commando.AppendLine("       ")
        ' Clears the flag on every write-off of the receivables just recomputed, so they do not
        ' pull the receivable into step 4 on the next run.
        Commando.AppendLine("       UPDATE   BaixaRecebivelCartao")
        Commando.AppendLine("       SET      Ic_Atualizar = 0")
        Commando.AppendLine("       FROM     #SomaRecebido")
        Commando.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        Commando.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        Commando.AppendLine("    ")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH")
        Commando.AppendLine("    ")
        Commando.AppendLine("    -- 5) Apaga a tabela temporária")
        Commando.AppendLine("    BEGIN TRY")
        ' Each DROP is guarded by object_id, so it does not raise an error when the temp table was
        ' never created in this execution.
        Commando.AppendLine("        If object_id('tempdb..#NovoRecebivelCartao') is not null")
        Commando.AppendLine("           DROP TABLE #NovoRecebivelCartao")
        Commando.AppendLine("        ")
        Commando.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
        Commando.AppendLine("           DROP TABLE #SomaRecebido")
        Commando.AppendLine("    END TRY")
        Commando.AppendLine("    BEGIN CATCH")
        Commando.AppendLine("        SET @Ds_Erro = 'Erro ao apagar tabela temporária (' + ERROR_MESSAGE() + ')'")
        Commando.AppendLine("        GOTO Erros")
        Commando.AppendLine("    END CATCH        ")
        Commando.AppendLine("    ")
        ' COMMIT is reached only when no CATCH block has jumped to ERROS, so all steps are saved
        ' together or not at all.
        Commando.AppendLine("    COMMIT TRANSACTION")
        Commando.AppendLine("    SET @Ds_Erro = ''")
        Commando.AppendLine("    SET @No_Retorno = 0")
        ' @Ds_Aviso is only normalized from NULL to an empty string here and under ERROS; no step
        ' writes a warning into it.
        Commando.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        ' Jumps past the error block so the success path skips the ROLLBACK and the failure code.
        Commando.AppendLine(" GOTO FIM")
        Commando.AppendLine(" ")
        ' Shared error exit: by the time control arrives here, @Ds_Erro already holds the message
        ' of the step that failed together with ERROR_MESSAGE(). The rollback discards the whole
        ' run, and @No_Retorno = 1 tells the caller to read @Ds_Erro.
        Commando.AppendLine(" ERROS:")
        Commando.AppendLine("    ROLLBACK")
        Commando.AppendLine("    SET @No_Retorno = 1")
        Commando.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        ' FIM is the common end point of both paths and runs no statements after the label.
        Commando.AppendLine(" FIM:")
        Commando.AppendLine("")

        ' Returns the whole procedure script; nothing has been executed at this point.
        Return Commando.ToString()
    End Function

End Class
