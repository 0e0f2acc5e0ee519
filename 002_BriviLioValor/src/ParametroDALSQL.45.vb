' Builds the text of a SQL Server script that redefines the stored procedure
' BaixaRecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira, and returns it to the caller.
' For one user, the procedure does four things: it creates settlement rows in BaixaRecebivelCartao
' for card-closing parcels not yet linked to one, and it rewrites linked settlements whose values
' no longer match the parcel and its bank entry. It also deletes type-1 receivables that no parcel
' references, with their settlements, and it recomputes totals and balance on flagged receivables.
' All steps share one transaction; any failing step jumps to a common label that rolls everything
' back. Order matters: the sequencer is advanced after the inserts that used it, and step 4 reads
' and clears the Ic_Atualizar flags set earlier.
Imports System.Text

Partial Friend Class ParametroDALSQL

#Region "Atualizar Estrutura de Banco de Dados"

    Friend Shared Function _obterComandoAtualizarEstruturaDoBancoParaVersao1541Parte2SQL() As String

        ' Each AppendLine ends its SQL line with a line break, so every inline -- comment stops at
        ' the end of its own line instead of swallowing the statements that follow.
        Dim sql As New StringBuilder

        ' The header lines are SQL comments, so ALTER PROCEDURE is still the first statement of
        ' the batch, as SQL Server requires. ALTER also fails if the procedure does not exist yet.
        sql.AppendLine("-- ============================================================")
        sql.AppendLine("-- Author:" & vbTab & vbTab & "Joana Ribeiro Prado")
        sql.AppendLine("-- Create date: 30/03/2020")
        sql.AppendLine("-- Description:" & vbTab & "Alterada")
        sql.AppendLine("-- ============================================================")
        sql.AppendLine("ALTER PROCEDURE BaixaRecebivelCartao_AtualizarDeParcelaFechamentoCartaoBandeira")
        ' Only @Cd_PessoaUsuaria is an input, and every query below filters on it. The OUTPUT
        ' parameters report the result: @No_Retorno is 0 or 1, @Ds_Erro holds the failing step's
        ' message, and @Ds_Aviso is returned as passed but never as NULL.
        sql.AppendLine("    @Cd_PessoaUsuaria As integer,")
        sql.AppendLine("    @No_Retorno as integer OUTPUT,")
        sql.AppendLine("    @Ds_Erro as Varchar(300) OUTPUT,")
        sql.AppendLine("    @Ds_Aviso As Varchar(5000) OUTPUT")
        sql.AppendLine("AS  ")
        ' The transaction opened here ends either at the COMMIT near the end or at the ROLLBACK
        ' under ERROS, so a failure in a later step also undoes the earlier ones.
        sql.AppendLine("    BEGIN TRANSACTION")
        sql.AppendLine("    ")
        sql.AppendLine("    DECLARE @Dt_InicioControle As Date")
        ' Takes the start of the newest open period (Dt_Final NULL) in control mode 2. If the user
        ' has no such period, the variable stays NULL and the >= test in step 1.1 is never true.
        ' Step 1 then inserts nothing, while steps 2 to 4 still run.
        sql.AppendLine("    SET @Dt_InicioControle = (SELECT   TOP 1")
        sql.AppendLine("                                       Convert(Date,ParametroModoControleVendaCartao.Dt_Inicial)")
        sql.AppendLine("                              FROM     ParametroModoControleVendaCartao")
        sql.AppendLine("                              WHERE    ParametroModoControleVendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                                       And ParametroModoControleVendaCartao.No_ModoControleVendaCartao = 2 -- Nesse modo controla os recebiveis pelo ResumoEletronicoCartaoEDI e Fechamento Cartão")
        sql.AppendLine("                                       And ParametroModoControleVendaCartao.Dt_Final Is NULL")
        sql.AppendLine("                              ORDER BY ParametroModoControleVendaCartao.Dt_Inicial Desc)")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 1) Inclue registros na tabela ParcelaFechamentoCartaoBandeira (recebido), sem correspondencia na tabela RecebivelCartao")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 1.1) Grava em tabela temporária, os registros de recebimento, da tabela ParcelaFechamentoCartaoBandeira")
        sql.AppendLine("    --      que não existe na tabela RecebivelCartao")
        sql.AppendLine("    BEGIN TRY")
        sql.AppendLine("       SELECT   ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        ' The new key is the sequencer value plus the row's rank, written as text and followed by
        ' the database number No_BD. With No_Sequencial 120, No_BD 3 and rank 1, the key is '121'
        ' then '3', i.e. 1213; rank 2 gives 1223.
        sql.AppendLine("                Convert(Varchar,SequenciadorGeral.No_Sequencial + ROW_NUMBER() OVER(ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao ASC)) + Convert(Varchar,Parametro.No_BD) As Cd_BaixaRecebivelCartao,")
        sql.AppendLine("                1 As No_TipoBaixaRecebivelCartao,")
        sql.AppendLine("                RecebivelCartao.Cd_RecebivelCartao,")
        sql.AppendLine("                ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco As Dt_Recebimento,")
        sql.AppendLine("                LanCcBancaria.Vl_Lancamento As Vl_Recebido,")
        ' The discount is the sale value minus what reached the bank. A 100.00 sale credited as
        ' 97.50 gives 2.50.
        sql.AppendLine("                ParcelaFechamentoCartaoBandeira.Vl_Venda - LanCcBancaria.Vl_Lancamento As Vl_Desconto,")
        sql.AppendLine("                0 As Vl_JurosAntecipacao,")
        sql.AppendLine("                0 As Vl_Ajuste,")
        ' Ic_Atualizar = 1 marks the new settlement, so step 4 recomputes its receivable.
        sql.AppendLine("                1 As Ic_Atualizar,")
        sql.AppendLine("                ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao,")
        sql.AppendLine("                ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao,")
        sql.AppendLine("                ParcelaFechamentoCartaoBandeira.No_Parcela")
        ' SELECT INTO creates the temporary table from this result. It is still needed after step
        ' 1.2 because step 1.3 uses its Cd_FechamentoCartao, Cd_BandeiraCartao and No_Parcela to
        ' find each source parcel again.
        sql.AppendLine("       INTO     #BaixaRecebivelCartao")
        sql.AppendLine("       FROM     ParcelaFechamentoCartaoBandeira")
        sql.AppendLine("                INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                           And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
        sql.AppendLine("                           And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        sql.AppendLine("                INNER JOIN FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                           And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        ' The LEFT JOIN keeps parcels whose Cd_RecebivelCartao has no receivable row. For those
        ' parcels, the new settlement gets a NULL Cd_RecebivelCartao.
        sql.AppendLine("                LEFT  JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao")
        ' This INNER JOIN drops parcels with no matching bank entry, so a parcel is settled only
        ' once its bank credit is recorded.
        sql.AppendLine("                INNER JOIN LanCCBancaria ON LanCCBancaria.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                           And LanCCBancaria.No_LanCcBancaria = ParcelaFechamentoCartaoBandeira.No_LanCcBancaria")
        ' Parametro supplies No_BD. Each of its rows is paired with each parcel.
        sql.AppendLine("                CROSS JOIN Parametro")
        sql.AppendLine("                INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        sql.AppendLine("       WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                And ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco >= @Dt_InicioControle")
        ' Only parcels not yet linked to a settlement are taken. Step 1.3 fills this link, so
        ' running the procedure again does not insert the same parcel twice.
        sql.AppendLine("                And ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao IS NULL")
        sql.AppendLine("       ORDER BY ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao    ")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao obter os registros de parcela fechamento cartao, sem correspondencia em recebível cartão(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 1.2) Insere os registros na tabela BaixaRecebivelCartao")
        sql.AppendLine("    BEGIN TRY")
        sql.AppendLine("        INSERT INTO BaixaRecebivelCartao (")
        sql.AppendLine("                 Cd_PessoaUsuaria,")
        sql.AppendLine("                 Cd_BaixaRecebivelCartao,")
        sql.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        sql.AppendLine("                 Cd_RecebivelCartao,")
        sql.AppendLine("                 Dt_Recebimento,")
        sql.AppendLine("                 Vl_Recebido,")
        sql.AppendLine("                 Vl_Desconto,")
        sql.AppendLine("                 Vl_JurosAntecipacao,")
        sql.AppendLine("                 Vl_Ajuste,")
        sql.AppendLine("                 Ic_Atualizar)")
        sql.AppendLine("        SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("                 Cd_BaixaRecebivelCartao,")
        sql.AppendLine("                 No_TipoBaixaRecebivelCartao,")
        sql.AppendLine("                 Cd_RecebivelCartao,")
        sql.AppendLine("                 Dt_Recebimento,")
        sql.AppendLine("                 Vl_Recebido,")
        sql.AppendLine("                 Vl_Desconto,")
        sql.AppendLine("                 Vl_JurosAntecipacao,")
        sql.AppendLine("                 Vl_Ajuste,")
        sql.AppendLine("                 Ic_Atualizar")
        sql.AppendLine("        FROM     #BaixaRecebivelCartao")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao incluir os recebíveis cartão(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH       ")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 1.3) Atualizar o valor do campo: Cd_BaixaRecebivelCartao")
        sql.AppendLine("    --      esse campo relaciona as tabelas: ParcelaFechamentoCartaoBandeira e BaixaRecebivelCartao ")
        sql.AppendLine("    BEGIN TRY")
        ' Writes each new key back onto its parcel, matched on the four parcel key columns. Step 2
        ' joins on this link, and the IS NULL filter in step 1.1 tests it.
        sql.AppendLine("        UPDATE   ParcelaFechamentoCartaoBandeira")
        sql.AppendLine("        SET      Cd_BaixaRecebivelCartao = #BaixaRecebivelCartao.Cd_BaixaRecebivelCartao")
        sql.AppendLine("        FROM     #BaixaRecebivelCartao")
        sql.AppendLine("                 INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = #BaixaRecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = #BaixaRecebivelCartao.Cd_FechamentoCartao")
        sql.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = #BaixaRecebivelCartao.Cd_BandeiraCartao")
        sql.AppendLine("                            And ParcelaFechamentoCartaoBandeira.No_Parcela = #BaixaRecebivelCartao.No_Parcela")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 1.4) Atualizar o sequenciador geral, para considerar os registros que foram incluídos")
        sql.AppendLine("    BEGIN TRY")
        sql.AppendLine("        UPDATE   SequenciadorGeral")
        ' Rebuilds the sequencer from the stored keys rather than adding a row count. Keys whose
        ' last digit equals No_BD belong to this database, and integer division by 10 drops that
        ' digit: from 1213 and 1223 the maximum is 122, so the next run starts at 123. The split
        ' assumes No_BD is one digit. With no such key the sequencer becomes 1.
        sql.AppendLine("        SET      No_Sequencial = IsNull((SELECT   Max(Cd_BaixaRecebivelCartao / 10)")
        sql.AppendLine("                                         FROM     BaixaRecebivelCartao")
        sql.AppendLine("                                                  CROSS JOIN Parametro")
        sql.AppendLine("                                         WHERE    Cd_BaixaRecebivelCartao % 10 = Parametro.No_BD),1)")
        sql.AppendLine("        WHERE    Nm_Atributo = 'Cd_BaixaRecebivelCartao'")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        ' Only settlements already linked to a parcel are rewritten, and only when a stored field
        ' differs from what the parcel and bank entry give now. The WHERE list mirrors the data
        ' fields of the SET list, so a field added to one must be added to the other.
        sql.AppendLine("    -- 2) Atualiza registros caso data de venda, data de recebimento, ou valor esteja diferente entre Parcela e Recebível")
        sql.AppendLine("    BEGIN TRY")
        ' Rows just inserted by step 1 already hold the values this SET would write, so they fail
        ' the WHERE test and are not rewritten. Every rewritten row gets Ic_Atualizar = 1 so step
        ' 4 picks up its receivable.
        sql.AppendLine("       UPDATE   BaixaRecebivelCartao")
        sql.AppendLine("       SET      No_TipoBaixaRecebivelCartao = 1,")
        sql.AppendLine("                Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao,")
        sql.AppendLine("                Dt_Recebimento = ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco,")
        sql.AppendLine("                Vl_Recebido = LanCcBancaria.Vl_Lancamento,")
        sql.AppendLine("                Vl_Desconto = ParcelaFechamentoCartaoBandeira.Vl_Venda - LanCcBancaria.Vl_Lancamento,")
        sql.AppendLine("                Vl_JurosAntecipacao = 0,")
        sql.AppendLine("                Vl_Ajuste = 0,")
        sql.AppendLine("                Ic_Atualizar = 1")
        sql.AppendLine("       FROM     ParcelaFechamentoCartaoBandeira")
        sql.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao")
        sql.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                           And BaixaRecebivelCartao.Cd_BaixaRecebivelCartao = ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao")
        sql.AppendLine("                INNER JOIN LanCCBancaria ON LanCCBancaria.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        sql.AppendLine("                           And LanCCBancaria.No_LanCcBancaria = ParcelaFechamentoCartaoBandeira.No_LanCcBancaria")
        sql.AppendLine("       WHERE    ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                And ParcelaFechamentoCartaoBandeira.Cd_BaixaRecebivelCartao IS NOT NULL")
        sql.AppendLine("                And (BaixaRecebivelCartao.No_TipoBaixaRecebivelCartao <> 1")
        sql.AppendLine("                     Or BaixaRecebivelCartao.Cd_RecebivelCartao <> RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                     Or BaixaRecebivelCartao.Dt_Recebimento <> ParcelaFechamentoCartaoBandeira.Dt_CreditoBanco")
        sql.AppendLine("                     Or BaixaRecebivelCartao.Vl_Recebido <> LanCcBancaria.Vl_Lancamento")
        sql.AppendLine("                     Or BaixaRecebivelCartao.Vl_Desconto <> (ParcelaFechamentoCartaoBandeira.Vl_Venda - LanCcBancaria.Vl_Lancamento)")
        sql.AppendLine("                     Or BaixaRecebivelCartao.Vl_JurosAntecipacao <> 0")
        sql.AppendLine("                     Or BaixaRecebivelCartao.Vl_Ajuste <> 0)")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualizar recebível cartão (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH        ")
        sql.AppendLine("                ")
        sql.AppendLine("    -- 3) Excluir recebível sem correspondencia resumo")
        sql.AppendLine("    BEGIN TRY")
        ' The settlements of orphaned receivables are deleted first, with the same filter as the
        ' receivable delete below, so no settlement is left pointing at a removed receivable. Only
        ' type-1 receivables that no parcel references are affected.
        sql.AppendLine("        DELETE   BaixaRecebivelCartao")
        sql.AppendLine("        FROM     RecebivelCartao")
        sql.AppendLine("                 INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                            And BaixaRecebivelCartao.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("                 LEFT  JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                            And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 1")
        sql.AppendLine("                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
        sql.AppendLine("        ")
        ' This delete shares the TRY with the settlement delete. If it fails, the CATCH rolls back
        ' both.
        sql.AppendLine("        DELETE   RecebivelCartao")
        sql.AppendLine("        FROM     RecebivelCartao")
        sql.AppendLine("                 LEFT JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                           And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao = RecebivelCartao.Cd_RecebivelCartao")
        sql.AppendLine("        WHERE    RecebivelCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("                 And RecebivelCartao.No_TipoRecebivelCartao = 1")
        sql.AppendLine("                 And ParcelaFechamentoCartaoBandeira.Cd_RecebivelCartao IS NULL")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao excluir recebível cartão (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 4) Atualizar o Vl_Saldo da tabela RecebivelCartao")
        sql.AppendLine("    BEGIN TRY")
        ' Sums all settlements of each receivable that is flagged itself or has a flagged
        ' settlement, so one changed settlement makes the whole receivable be recomputed from
        ' every settlement. The inner join leaves out receivables with no settlements, and their
        ' stored totals stay as they are.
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
        sql.AppendLine("                And (Recebivelcartao.Ic_Atualizar <> 0")
        sql.AppendLine("                     Or EXISTS (SELECT 1")
        sql.AppendLine("                                FROM   BaixaRecebivelCartao BaixaAtualizar")
        sql.AppendLine("                                WHERE  BaixaAtualizar.Cd_PessoaUsuaria = Recebivelcartao.Cd_PessoaUsuaria")
        sql.AppendLine("                                       And BaixaAtualizar.Cd_RecebivelCartao = Recebivelcartao.Cd_RecebivelCartao")
        sql.AppendLine("                                       And BaixaAtualizar.Ic_Atualizar <> 0))")
        ' Vl_AReceber is grouped along with the keys, which carries it into #SomaRecebido for the
        ' balance below.
        sql.AppendLine("       GROUP BY Recebivelcartao.Cd_PessoaUsuaria,")
        sql.AppendLine("                Recebivelcartao.Cd_RecebivelCartao,")
        sql.AppendLine("                Recebivelcartao.Vl_AReceber")
        sql.AppendLine("       ")
        sql.AppendLine("       UPDATE   RecebivelCartao")
        sql.AppendLine("       SET      Vl_Recebido = #SomaRecebido.Vl_Recebido,")
        sql.AppendLine("                Vl_Desconto = #SomaRecebido.Vl_Desconto,")
        sql.AppendLine("                Vl_JurosAntecipacao = #SomaRecebido.Vl_JurosAntecipacao,")
        sql.AppendLine("                Vl_Ajuste = #SomaRecebido.Vl_Ajuste,")
        ' The balance is the amount due minus everything accounted for. With 100.00 due, 97.50
        ' received, 2.50 discount, and 0 interest and adjustment, the balance is 0.
        sql.AppendLine("                Vl_Saldo = #SomaRecebido.Vl_AReceber - #SomaRecebido.Vl_Recebido - #SomaRecebido.Vl_Desconto - #SomaRecebido.Vl_JurosAntecipacao - #SomaRecebido.Vl_Ajuste,")
        ' Flags are cleared here and in the next update, so a later run recomputes only
        ' receivables changed in between.
        sql.AppendLine("                Ic_Atualizar = 0")
        sql.AppendLine("       FROM     #SomaRecebido")
        sql.AppendLine("                INNER JOIN RecebivelCartao ON RecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And RecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        sql.AppendLine("       ")
        ' Clears the flag on every settlement of each recomputed receivable, including settlements
        ' that were never flagged.
        sql.AppendLine("       UPDATE   BaixaRecebivelCartao")
        sql.AppendLine("       SET      Ic_Atualizar = 0")
        sql.AppendLine("       FROM     #SomaRecebido")
        sql.AppendLine("                INNER JOIN BaixaRecebivelCartao ON BaixaRecebivelCartao.Cd_PessoaUsuaria = #SomaRecebido.Cd_PessoaUsuaria")
        sql.AppendLine("                           And BaixaRecebivelCartao.Cd_RecebivelCartao = #SomaRecebido.Cd_RecebivelCartao")
        sql.AppendLine("    ")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao associar o resumo eletrônico ao recebível cartão(' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH")
        sql.AppendLine("    ")
        sql.AppendLine("    -- 5) Apaga a tabela temporária")
        sql.AppendLine("    BEGIN TRY")
        ' The object_id checks keep each DROP from failing when its temporary table is absent.
        sql.AppendLine("        If object_id('tempdb..#BaixaRecebivelCartao') is not null")
        sql.AppendLine("           DROP TABLE #BaixaRecebivelCartao")
        sql.AppendLine("        ")
        sql.AppendLine("        If object_id('tempdb..#SomaRecebido') is not null")
        sql.AppendLine("           DROP TABLE #SomaRecebido")
        sql.AppendLine("    END TRY")
        sql.AppendLine("    BEGIN CATCH")
        sql.AppendLine("        SET @Ds_Erro = 'Erro ao atualziar o sequenciador geral (' + ERROR_MESSAGE() + ')'")
        sql.AppendLine("        GOTO Erros")
        sql.AppendLine("    END CATCH        ")
        sql.AppendLine("    ")
        ' Reached only when every step succeeded. The output values are set after the commit.
        sql.AppendLine("    COMMIT TRANSACTION")
        sql.AppendLine("    SET @Ds_Erro = ''")
        sql.AppendLine("    SET @No_Retorno = 0")
        sql.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        ' Jumps past the error block, so a successful run is not rolled back.
        sql.AppendLine(" GOTO FIM")
        sql.AppendLine("    ")
        ' Every CATCH sets @Ds_Erro and then jumps here. ROLLBACK undoes all work since BEGIN
        ' TRANSACTION, and @No_Retorno 1 tells the caller to read @Ds_Erro.
        sql.AppendLine(" ERROS:")
        sql.AppendLine("    ROLLBACK")
        sql.AppendLine("    SET @No_Retorno = 1")
        sql.AppendLine("    If @Ds_Aviso IS NULL SET @Ds_Aviso = ''")
        sql.AppendLine(" FIM:")
        sql.AppendLine("")


        ' Returns the whole script as one string. Nothing in this method runs it.
        Return sql.ToString

    End Function

#End Region

End Class
