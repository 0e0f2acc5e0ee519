' Builds T-SQL batches, returned as text and never run here, that repair the links between
' TransacaoTEF, Abastecimento, Recebimento, RecebimentoNotaSaida and NotaSaida rows for one
' @CdPessoaUsuaria and @CdCaixa, which the caller must bind before executing. Each function fixes
' one kind of mismatch. Inside each batch, earlier UPDATE statements change the flags and keys
' that the later SELECT ... INTO steps filter on, so the statements must keep their order.
' Temporary tables only pass rows between statements of the same batch, and each batch drops them
' at its start and again at its end.
Partial Class CaixaDALSQL

    ''' <summary>
    ''' Returns one batch in two phases. Three UPDATEs first reset TransacaoTEF flags and supply
    ''' links. A temp-table script then attaches TEF-paid receipts that have no invoice to the
    ''' latest qualifying NotaSaida of the same Cd_Caixa, and lowers that invoice's type-5 receipt
    ''' by the same total, so the amounts on the invoice stay balanced.
    ''' </summary>
    Friend Shared Function _vincularPreRecebimentoTefNaoUtilizadoSQL() As String

        Dim sql As New Text.StringBuilder

        ' For transactions already flagged as pre-receipts, detaches them from any Abastecimento
        ' of this Cd_Caixa. Step 2 below requires Abastecimento.No_Recebimento to be null, so a
        ' supply link left in place would keep the receipt out of the linking.
        sql.AppendLine("Update TransacaoTEF")
        sql.AppendLine("SET    Cd_Abastecimento = Null,")
        sql.AppendLine("       Ic_PreRecebimento = 1")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        ' IsNull treats a NULL flag as 0, so unflagged rows are left alone by this statement.
        sql.AppendLine("       And IsNull(TransacaoTEF.Ic_PreRecebimento,0) <> 0")

        sql.AppendLine("")

        ' Flags as pre-receipts the transactions of this Cd_Caixa that are in progress state 11 or
        ' 12, have no Abastecimento and whose receipt is not on any invoice. Only these flagged
        ' rows can pass the Ic_PreRecebimento filter in step 2.
        sql.AppendLine("Update TransacaoTEF")
        sql.AppendLine("SET    Ic_PreRecebimento = 1")
        sql.AppendLine("FROM   TransacaoTEF")
        sql.AppendLine("       LEFT JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("	             And RecebimentoNotaSaida.No_Recebimento = TransacaoTEF.No_Recebimento")
        sql.AppendLine("WHERE  TransacaoTEF.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And TransacaoTEF.Cd_Caixa = @CdCaixa")
        sql.AppendLine("       And IsNull(TransacaoTEF.Ic_PreRecebimento,0) = 0")
        sql.AppendLine("	   And TransacaoTEF.Cd_Abastecimento IS NULL")
        sql.AppendLine("	   And TransacaoTEF.No_AndamentoTransacaoTEF IN (11,12)")
        ' With the LEFT JOIN, a NULL here means no RecebimentoNotaSaida row exists for the
        ' receipt. This works as an anti-join.
        sql.AppendLine("	   And RecebimentoNotaSaida.No_Recebimento IS NULL")
        sql.AppendLine("")

        ' Handles a supply referenced by more than one TEF transaction. Every such transaction
        ' whose receipt differs from the supply's own No_Recebimento is detached and flagged as a
        ' pre-receipt. When exactly one transaction references the supply, the second function
        ' links the receipt instead.
        sql.AppendLine("Update TransacaoTEF")
        sql.AppendLine("SET    Cd_Abastecimento = Null,")
        sql.AppendLine("       Ic_PreRecebimento = 1")
        sql.AppendLine("FROM Abastecimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("WHERE Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        ' If TransacaoTEF.No_Recebimento is NULL, the comparison is unknown and the row is not
        ' updated. A NULL on the Abastecimento side counts as 0, so it still differs from a real
        ' receipt number.
        sql.AppendLine("       And IsNull(Abastecimento.No_Recebimento,0) <> TransacaoTEF.No_Recebimento")
        sql.AppendLine("       And (SELECT Count(1)")
        sql.AppendLine("            FROM   TransacaoTEF As B")
        sql.AppendLine("            WHERE   B.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                   And B.Cd_Abastecimento = Abastecimento.Cd_Abastecimento) > 1")
        sql.AppendLine("")

        '*** Script para vincular os abastecimentos com recebimento TEF que não foram vinculados a nota
        sql.AppendLine("-- 1) Apaga as tabelas temporárias")
        ' Drops tables that a previous run on the same connection may have left behind. Without
        ' this, the SELECT ... INTO statements below would fail because the tables already exist.
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoAVincular') IS NOT NULL")
        sql.AppendLine("   DROP TABLE #RecebimentoAVincular")

        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDinheiroAlterar') IS NOT NULL")
        sql.AppendLine("   DROP TABLE #RecebimentoDinheiroAlterar   ")

        sql.AppendLine("")
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDinheiroAlterar2') IS NOT NULL")
        sql.AppendLine("   DROP TABLE #RecebimentoDinheiroAlterar2")

        sql.AppendLine("")
        sql.AppendLine("-- 2) Guarda em tabela temporário os abastecimentos que estão sem vinculo e deverão ser vinculados a 1 nota fiscal")
        ' Gathers one row per matching join combination: a receipt with Tp_DocDebito 20, paid
        ' through a flagged TEF transaction, not on a non-excluded fiscal coupon, not on any
        ' invoice, not tied to an Abastecimento, and not a supply movement. The target invoice is
        ' the highest No_Nota of type 104 or 105 on the same Cd_Caixa that already carries a
        ' type-5 receipt.
        sql.AppendLine("SELECT   Recebimento.Cd_PessoaUsuaria,")
        ' Cd_TipoNF is taken from the chosen invoice, by the same search as No_Nota below.
        sql.AppendLine("         (SELECT   TOP 1")
        sql.AppendLine("                   NotaSaida.Cd_TipoNF")
        sql.AppendLine("          FROM     NotaSaida")
        sql.AppendLine("          WHERE    NotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                   And NotaSaida.Cd_TipoNF In (104,105)")
        sql.AppendLine("                   And NotaSaida.Cd_TipoVenda >= 21")
        sql.AppendLine("                   And NotaSaida.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                   And Exists(SELECT * ")
        sql.AppendLine("                              FROM   RecebimentoNotaSaida As A")
        sql.AppendLine("                                     INNER JOIN Recebimento As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                                             And B.No_Recebimento = A.No_Recebimento")
        sql.AppendLine("                              WHERE  A.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And A.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                     And A.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("                                     And B.Cd_TipoRecebimento = 5)")
        sql.AppendLine("          ORDER BY NotaSaida.No_Nota Desc, NotaSaida.Cd_TipoNF Desc) As Cd_TipoNF,")
        sql.AppendLine("         (SELECT   TOP 1")
        sql.AppendLine("                   NotaSaida.No_Nota")
        sql.AppendLine("          FROM     NotaSaida")
        sql.AppendLine("          WHERE    NotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                   And NotaSaida.Cd_TipoNF In (104,105)")
        sql.AppendLine("                   And NotaSaida.Cd_TipoVenda >= 21")
        sql.AppendLine("                   And NotaSaida.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                   And Exists(SELECT * ")
        sql.AppendLine("                              FROM   RecebimentoNotaSaida As A")
        sql.AppendLine("                                     INNER JOIN Recebimento As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                                             And B.No_Recebimento = A.No_Recebimento")
        sql.AppendLine("                              WHERE  A.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                     And A.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                     And A.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("                                     And B.Cd_TipoRecebimento = 5)")
        sql.AppendLine("          ORDER BY NotaSaida.No_Nota Desc, NotaSaida.Cd_TipoNF Desc) As No_Nota,")
        sql.AppendLine("         Recebimento.No_Recebimento,")
        sql.AppendLine("         Recebimento.Vl_Recebimento")
        sql.AppendLine("INTO     #RecebimentoAVincular")
        sql.AppendLine("FROM     Recebimento")
        ' The INNER JOIN keeps only receipts that have a TransacaoTEF row. A receipt with two such
        ' transactions appears twice and would be inserted and subtracted twice.
        sql.AppendLine("         INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("         LEFT JOIN  RecebimentoCupom  On Recebimento.Cd_PessoaUsuaria      = RecebimentoCupom.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Recebimento.No_Recebimento       = RecebimentoCupom.No_Recebimento")
        sql.AppendLine("         LEFT JOIN  CupomFiscal On RecebimentoCupom.Cd_PessoaUsuaria = CupomFiscal.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RecebimentoCupom.No_Impressora   = CupomFiscal.No_Impressora")
        sql.AppendLine("                    And RecebimentoCupom.No_CupomFiscal  = CupomFiscal.No_CupomFiscal")
        sql.AppendLine("                    And RecebimentoCupom.Dt_Emissao      = CupomFiscal.Dt_Emissao")
        sql.AppendLine("         LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("         LEFT JOIN  NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                    And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        sql.AppendLine("                    And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        sql.AppendLine("         LEFT JOIN  Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE    Recebimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And Recebimento.Cd_Caixa = @CdCaixa")
        sql.AppendLine("         And Recebimento.Tp_DocDebito = 20")
        ' This filter reads the flags set by the three UPDATEs above. Running this step before
        ' them would skip the receipts they just flagged.
        sql.AppendLine("         And TransacaoTEF.Ic_PreRecebimento <> 0")
        ' Together with the LEFT JOINs, these IS NULL tests exclude receipts that already have a
        ' coupon, an invoice or a supply attached.
        sql.AppendLine("         And CupomFiscal.No_CupomFiscal Is Null")
        sql.AppendLine("         And Abastecimento.No_Recebimento IS NULL")
        sql.AppendLine("         And IsNull(Recebimento.Ic_Suprimento,0) = 0")
        sql.AppendLine("         And Isnull(CupomFiscal.Ic_Excluido,0) = 0")
        sql.AppendLine("         And NotaSaida.No_Nota IS NULL")
        sql.AppendLine("         And Not (Recebimento.Cd_Caixa is null)")
        ' Repeats the invoice search and requires that same invoice to have No_AndamentoVenda 3.
        ' If no invoice qualifies, the subquery yields NULL and the comparison drops the receipt.
        sql.AppendLine("         And (SELECT   TOP 1")
        sql.AppendLine("                       NotaSaida.No_AndamentoVenda")
        sql.AppendLine("              FROM     NotaSaida")
        sql.AppendLine("              WHERE    NotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                       And NotaSaida.Cd_TipoNF In (104,105)")
        sql.AppendLine("                       And NotaSaida.Cd_TipoVenda >= 21")
        sql.AppendLine("                       And NotaSaida.Cd_Caixa = Recebimento.Cd_Caixa")
        sql.AppendLine("                       And Exists(SELECT * ")
        sql.AppendLine("                                  FROM   RecebimentoNotaSaida As A")
        sql.AppendLine("                                         INNER JOIN Recebimento As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                                                 And B.No_Recebimento = A.No_Recebimento")
        sql.AppendLine("                                  WHERE  A.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                         And A.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                         And A.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("                                         And B.Cd_TipoRecebimento = 5)")
        sql.AppendLine("              ORDER BY NotaSaida.No_Nota Desc, NotaSaida.Cd_TipoNF Desc) = 3")

        sql.AppendLine("")
        sql.AppendLine("-- 3) Guarda em tabela temporário o recebimento em dinheiro que deverá ser alterado para compensar os novo vinculos que serão feitos")
        ' For each receipt to link, records which type-5 receipt on the chosen invoice will absorb
        ' its value. If the invoice has several type-5 receipts, TOP 1 returns just one of them.
        sql.AppendLine("SELECT   #RecebimentoAVincular.Cd_PessoaUsuaria,")
        sql.AppendLine("         #RecebimentoAVincular.Cd_TipoNF,")
        sql.AppendLine("         #RecebimentoAVincular.No_Nota,")
        sql.AppendLine("         #RecebimentoAVincular.Vl_Recebimento,")
        sql.AppendLine("         (SELECT TOP 1")
        sql.AppendLine("                 A.No_Recebimento")
        sql.AppendLine("          FROM   RecebimentoNotaSaida As A")
        sql.AppendLine("                 INNER JOIN Recebimento As B ON B.Cd_PessoaUsuaria = A.Cd_PessoaUsuaria")
        sql.AppendLine("                           And B.No_Recebimento = A.No_Recebimento")
        sql.AppendLine("          WHERE  A.Cd_PessoaUsuaria = #RecebimentoAVincular.Cd_PessoaUsuaria")
        sql.AppendLine("                 And A.Cd_TipoNF = #RecebimentoAVincular.Cd_TipoNF")
        sql.AppendLine("                 And A.No_Nota = #RecebimentoAVincular.No_Nota")
        sql.AppendLine("                 And B.Cd_TipoRecebimento = 5) As No_RecebimentoDinheiroAAlterar")
        sql.AppendLine("INTO     #RecebimentoDinheiroAlterar")
        sql.AppendLine("FROM     #RecebimentoAVincular")
        sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = #RecebimentoAVincular.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Recebimento.No_Recebimento = #RecebimentoAVincular.No_Recebimento")

        sql.AppendLine("")
        sql.AppendLine("--4) Faz o vinculo dos recebimento")
        ' Creates the invoice links from step 2. Each temp row becomes one RecebimentoNotaSaida
        ' row pointing at the invoice chosen there.
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida(Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento)")
        sql.AppendLine("SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_TipoNF,")
        sql.AppendLine("         No_Nota,")
        sql.AppendLine("         No_Recebimento")
        sql.AppendLine("FROM     #RecebimentoAVincular")

        sql.AppendLine("")
        sql.AppendLine("--5) Altera o recibmento em dinheiro")

        sql.AppendLine("")
        sql.AppendLine("--5.1) Faz uma soma por nota, e guarda em tabela temporária")
        ' Totals the linked values per invoice and per absorbing receipt, so each absorbing
        ' receipt is reduced once. Example: receipts of 30 and 20 go to the same invoice, so one
        ' row totals 50.
        sql.AppendLine("SELECT   Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_TipoNF,")
        sql.AppendLine("         No_Nota,")
        sql.AppendLine("         Sum(Vl_Recebimento) As Vl_Recebimento,")
        sql.AppendLine("         No_RecebimentoDinheiroAAlterar")
        sql.AppendLine("INTO     #RecebimentoDinheiroAlterar2")
        sql.AppendLine("FROM     #RecebimentoDinheiroAlterar")
        sql.AppendLine("GROUP BY Cd_PessoaUsuaria,")
        sql.AppendLine("         Cd_TipoNF,")
        sql.AppendLine("         No_Nota,")
        sql.AppendLine("         No_RecebimentoDinheiroAAlterar")

        sql.AppendLine("")
        sql.AppendLine("--5.2) Faz uma soma por nota, e guarda em tabela temporária")
        ' Continuing the example, a type-5 receipt of 80 becomes 30, and Vl_Amortizacao drops by
        ' the same 50. A group whose absorbing receipt number is NULL matches no Recebimento row
        ' and changes nothing.
        sql.AppendLine("UPDATE   Recebimento")
        sql.AppendLine("SET      Vl_Recebimento = Recebimento.Vl_Recebimento - #RecebimentoDinheiroAlterar2.Vl_Recebimento,")
        sql.AppendLine("         Vl_Amortizacao = Recebimento.Vl_Amortizacao - #RecebimentoDinheiroAlterar2.Vl_Recebimento")
        sql.AppendLine("FROM     #RecebimentoDinheiroAlterar2")
        sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = #RecebimentoDinheiroAlterar2.Cd_PessoaUsuaria")
        sql.AppendLine("                    And Recebimento.No_Recebimento = #RecebimentoDinheiroAlterar2.No_RecebimentoDinheiroAAlterar")

        sql.AppendLine("")
        ' Final cleanup, so that a later batch on the same connection starts without these tables.
        sql.AppendLine("if object_id('tempdb..#RecebimentoAVincular') is not null")
        sql.AppendLine("   drop table #RecebimentoAVincular")

        sql.AppendLine("")
        sql.AppendLine("if object_id('tempdb..#RecebimentoDinheiroAlterar') is not null")
        sql.AppendLine("   drop table #RecebimentoDinheiroAlterar")

        sql.AppendLine("")
        sql.AppendLine("if object_id('tempdb..#RecebimentoDinheiroAlterar2') is not null")
        sql.AppendLine("   drop table #RecebimentoDinheiroAlterar2")

        sql.AppendLine("")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns one batch in two phases. It first copies the receipt number from a TEF transaction
    ''' onto its Abastecimento. It then finds supplies sold on invoices whose receipt is not linked
    ''' to that invoice, links the receipt, and adds an equal negative type-5 receipt on the same
    ''' invoice.
    ''' </summary>
    Friend Shared Function _corrigeRecebimentoPosSitefNaoVinculadoANfceSQL() As String

        Dim sql As New Text.StringBuilder

        ' Applies only when exactly one TEF transaction references the supply, which is the
        ' complement of the "> 1" case in the first function. In that case the supply takes that
        ' transaction's receipt.
        sql.AppendLine("Update Abastecimento")
        sql.AppendLine("Set    No_Recebimento = TransacaoTEF.No_Recebimento")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.Cd_Abastecimento = Abastecimento.Cd_Abastecimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        ' As in the first function, a NULL receipt on the TransacaoTEF side makes the test
        ' unknown, so that supply is not updated.
        sql.AppendLine("       And IsNull(Abastecimento.No_Recebimento,0) <> TransacaoTEF.No_Recebimento")
        sql.AppendLine("       And (SELECT Count(1)")
        sql.AppendLine("            FROM   TransacaoTEF As B")
        sql.AppendLine("            WHERE  B.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                   And B.Cd_Abastecimento = Abastecimento.Cd_Abastecimento) = 1")

        sql.AppendLine("")
        sql.AppendLine("--1) Apaga a tabela temporaria")
        sql.AppendLine("if object_id('tempdb..#RecebimentoNaoVinculado') is not null ")
        sql.AppendLine("        drop table #RecebimentoNaoVinculado ")

        sql.AppendLine("")
        sql.AppendLine("--2) Pesquisa os recebimento de abastecimento que não foram utilizados ")
        ' Collects one row per invoice item that carries a settled supply whose TEF-paid receipt
        ' is not linked to any invoice. The invoice must be on this Cd_Caixa with Cd_TipoVenda of
        ' at least 20 and No_AndamentoVenda 3, and the receipt must not be type 5.
        sql.AppendLine("SELECT ItemNotaSaida.Cd_PessoaUsuaria, ")
        sql.AppendLine("       ItemNotaSaida.Cd_TipoNF, ")
        sql.AppendLine("       ItemNotaSaida.No_Nota, ")
        sql.AppendLine("       Abastecimento.No_Recebimento, ")
        sql.AppendLine("       Recebimento.Vl_Recebimento, ")
        sql.AppendLine("       NotaSaida.Cd_Caixa ")
        sql.AppendLine("INTO   #RecebimentoNaoVinculado ")
        sql.AppendLine("FROM   Abastecimento ")
        sql.AppendLine("       INNER JOIN TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria ")
        sql.AppendLine("                  And TransacaoTEF.No_Recebimento = Abastecimento.No_Recebimento ")
        ' A supply that appears on several invoice items produces one temp row per item, and each
        ' of those rows is linked and offset on its own.
        sql.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria ")
        sql.AppendLine("                  And ItemNotaSaida.Cd_Abastecimento = Abastecimento.Cd_Abastecimento ")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = ItemNotaSaida.Cd_PessoaUsuaria ")
        sql.AppendLine("                  And NotaSaida.Cd_TipoNF   = ItemNotaSaida.Cd_TipoNF  ")
        sql.AppendLine("                  And NotaSaida.No_Nota = ItemNotaSaida.No_Nota  ")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria ")
        sql.AppendLine("                  And Recebimento.No_Recebimento = Abastecimento.No_Recebimento ")
        sql.AppendLine("       LEFT JOIN  RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria ")
        sql.AppendLine("                  And RecebimentoNotaSaida.No_Recebimento = Abastecimento.No_Recebimento ")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria =  @CdPessoaUsuaria")
        ' The register filter applies to the invoice, not to Abastecimento.Cd_Caixa as in the
        ' other statements. NotaSaida.Cd_Caixa is also saved so that the offsetting receipts carry
        ' the invoice's register.
        sql.AppendLine("       And NotaSaida.Cd_Caixa =  @CdCaixa")
        sql.AppendLine("       And NotaSaida.Cd_TipoVenda >= 20 ")
        sql.AppendLine("       And Abastecimento.Ic_Baixado <> 0 ")
        sql.AppendLine("       And Recebimento.Cd_TipoRecebimento <> 5 ")
        sql.AppendLine("       And NotaSaida.No_AndamentoVenda = 3 ")
        sql.AppendLine("       And Abastecimento.No_Recebimento IS NOT NULL ")
        ' LEFT JOIN plus IS NULL keeps only receipts with no RecebimentoNotaSaida row at all.
        sql.AppendLine("       And RecebimentoNotaSaida.No_Recebimento IS NULL ")

        sql.AppendLine("")
        sql.AppendLine("--3) Vincula os recebimentos que não foram vinculados ")
        ' Links each found receipt to the invoice of its item.
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento) ")
        sql.AppendLine("SELECT Cd_PessoaUsuaria, ")
        sql.AppendLine("       Cd_TipoNF, ")
        sql.AppendLine("       No_Nota, ")
        sql.AppendLine("       No_Recebimento ")
        sql.AppendLine("FROM   #RecebimentoNaoVinculado ")

        sql.AppendLine("")
        sql.AppendLine("--4) Insere os recebimentos negativo ")
        ' Adds one offsetting receipt per temp row, with Tp_DocDebito 20, type 5 and the negated
        ' value, so the invoice's receipts still net to the same total. Example: a linked receipt
        ' of 45.00 gets a partner of -45.00.
        sql.AppendLine("INSERT INTO Recebimento(Cd_PessoaUsuaria,No_Recebimento,Tp_DocDebito,Cd_TipoRecebimento,Dt_Recebimento,Vl_Recebimento,Vl_Amortizacao,Dt_Lancamento,Cd_Caixa) ")
        sql.AppendLine("SELECT   Cd_PessoaUsuaria, ")
        ' The new number is the sequencer value minus 1 plus the row number, with Parametro.No_BD
        ' appended as digits. Example: No_Sequencial 100, No_BD 7 and two rows give "100"+"7" =
        ' 1007 and "101"+"7" = 1017.
        sql.AppendLine("         Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial -1 + ROW_NUMBER() OVER(ORDER BY No_Recebimento ASC)) + Convert(Varchar,Parametro.No_BD)) As No_Recebimento, ")
        sql.AppendLine("         20 As Tp_DocDebito, ")
        sql.AppendLine("         5 As Cd_TipoRecebimento, ")
        sql.AppendLine("         GetDate() As Dt_Recebimento, ")
        sql.AppendLine("         Vl_Recebimento * -1 As Vl_Recebimento, ")
        sql.AppendLine("         Vl_Recebimento * -1 As Vl_Amortizacao, ")
        sql.AppendLine("         GetDate() As Dt_Lancamento, ")
        sql.AppendLine("         Cd_Caixa ")
        ' The comma makes Parametro a cross join. Each temp row is therefore produced once per
        ' Parametro row, and the number formula reads No_BD from that row.
        sql.AppendLine("FROM     #RecebimentoNaoVinculado,Parametro ")
        sql.AppendLine("         INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'No_Recebimento' ")
        sql.AppendLine("ORDER BY #RecebimentoNaoVinculado.No_Recebimento ")

        sql.AppendLine("")
        sql.AppendLine("--5) Vincula os recebimentos negativos ")
        ' Recomputes the same numbers as step 4 to link the negative receipts. The two steps only
        ' match because the sequencer has not changed yet and both number rows by No_Recebimento
        ' ascending.
        sql.AppendLine("INSERT INTO RecebimentoNotaSaida (Cd_PessoaUsuaria,Cd_TipoNF,No_Nota,No_Recebimento) ")
        sql.AppendLine("SELECT   Cd_PessoaUsuaria, ")
        sql.AppendLine("         Cd_TipoNF, ")
        sql.AppendLine("         No_Nota, ")
        sql.AppendLine("         Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial -1 + ROW_NUMBER() OVER(ORDER BY No_Recebimento ASC)) + Convert(Varchar,Parametro.No_BD)) As No_Recebimento ")
        sql.AppendLine("FROM     #RecebimentoNaoVinculado,Parametro ")
        sql.AppendLine("         INNER JOIN SequenciadorGeral ON SequenciadorGeral.Nm_Atributo = 'No_Recebimento' ")

        sql.AppendLine("")
        sql.AppendLine("--6) Incrementa o sequenciador geral ")
        ' Must run after steps 4 and 5. Moving the sequencer past the numbers used, one per temp
        ' row, keeps later numbering from reusing them, and running it earlier would break the
        ' match between steps 4 and 5. With the example above, 100 becomes 102.
        sql.AppendLine("UPDATE SequenciadorGeral  ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + IsNull((SELECT Count(1) FROM #RecebimentoNaoVinculado),0) ")
        sql.AppendLine("WHERE  Nm_Atributo = 'No_Recebimento' ")

        sql.AppendLine("")
        sql.AppendLine("")
        sql.AppendLine("--7) Apaga a tabela temporária ")
        ' Removes the temp table so the next run on this connection can recreate it.
        sql.AppendLine("if object_id('tempdb..#RecebimentoNaoVinculado') is not null ")
        sql.AppendLine("drop table #RecebimentoNaoVinculado ")

        sql.AppendLine("")

        Return sql.ToString

    End Function


    ''' <summary>
    ''' Returns one UPDATE that detaches Abastecimento rows of this Cd_Caixa from receipts of type 5
    ''' that have no TEF transaction. The Recebimento rows themselves are left unchanged.
    ''' </summary>
    Friend Shared Function _corrigeAbastecimentoVinculadoRecebimentoEmDinheiroSQL() As String

        Dim sql As New Text.StringBuilder

        sql.AppendLine("UPDATE Abastecimento")
        sql.AppendLine("SET    No_Recebimento = NULL")
        sql.AppendLine("FROM   Abastecimento")
        sql.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Recebimento.No_Recebimento = Abastecimento.No_Recebimento")
        sql.AppendLine("       LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                  And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And Abastecimento.Cd_Caixa = @CdCaixa")
        ' The LEFT JOIN together with the IS NULL test on No_TransacaoTEF keeps only receipts that
        ' no TransacaoTEF row points to. A type-5 receipt paid through TEF keeps its supply link.
        sql.AppendLine("       And Recebimento.Cd_TipoRecebimento = 5")
        sql.AppendLine("       And TransacaoTEF.No_TransacaoTEF IS NULL")

        sql.AppendLine("")


        Return sql.ToString

    End Function


End Class
