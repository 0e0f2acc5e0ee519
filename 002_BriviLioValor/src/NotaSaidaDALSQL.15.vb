' Builds T-SQL batch texts, returned as strings, that repair or undo sale notes: one unlinks and
' deletes the recebimentos tied to a given note, one may delete a trailing item that repeats the
' item before it, one lists a caixa's notes whose recebimentos do not add up to the total, one
' retypes TEF-less recebimentos from 197 to 5, and one reads the latest emission date. No method
' runs SQL, so the command executing a text must bind the @ parameters it names. The batches that
' use temp tables drop them at the start and at the end, so a repeat run on the same connection
' starts empty.
Partial Friend Class NotaSaidaDALSQL

#Region "SQL - REINDETIFICAR VENDA"

    Friend Shared Function _excluirRecebimentosSQL() As String

        Dim _SQL As New System.Text.StringBuilder

        ' SELECT INTO fails if #TempRecebimento already exists in the session, so any copy left by
        ' an earlier run is dropped first.
        _SQL.AppendLine("IF object_id('tempdb..#TempRecebimento') IS NOT NULL")
        _SQL.AppendLine("DROP TABLE #TempRecebimento")
        _SQL.AppendLine("")
        ' The cursor variables use underscored names, which keeps them apart from the bound
        ' parameters (@CdPessoaUsuaria and the others) used in the snapshot query.
        _SQL.AppendLine("DECLARE @Cd_PessoaUsuaria AS INT")
        _SQL.AppendLine("DECLARE @No_Recebimento AS INT")
        _SQL.AppendLine("DECLARE @No_LanCcBancaria AS INT")
        _SQL.AppendLine("DECLARE @No_RecebimentoAbastecimento AS INT")
        _SQL.AppendLine("DECLARE @Cd_TipoNF AS INT")
        _SQL.AppendLine("DECLARE @No_Nota AS INT")
        _SQL.AppendLine("")
        _SQL.AppendLine("SELECT  Recebimento.Cd_PessoaUsuaria,")
        _SQL.AppendLine("        Recebimento.No_Recebimento,")
        ' IsNull turns a missing bank entry or abastecimento link into 0, so those cursor
        ' variables hold 0 rather than NULL.
        _SQL.AppendLine("        IsNull(Recebimento.No_LanCcBancaria,0) As No_LanCcBancaria,")
        _SQL.AppendLine("        IsNull(Abastecimento.No_Recebimento,0) As No_RecebimentoAbastecimento,")
        _SQL.AppendLine("        RecebimentoNotaSaida.Cd_TipoNF,")
        _SQL.AppendLine("		RecebimentoNotaSaida.No_Nota")
        ' The rows are copied first, so the deletes inside the loop change the base tables and not
        ' the set the cursor reads.
        _SQL.AppendLine("INTO   #TempRecebimento")
        _SQL.AppendLine("FROM    RecebimentoNotaSaida")
        ' The INNER JOIN keeps only link rows whose Recebimento row exists.
        _SQL.AppendLine("        INNER JOIN Recebimento ON RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        _SQL.AppendLine("                   And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        ' The LEFT JOIN keeps recebimentos that no abastecimento points at, and those get 0 from
        ' the IsNull above.
        _SQL.AppendLine("        LEFT JOIN  Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        _SQL.AppendLine("                   And Abastecimento.No_Recebimento = Recebimento.No_Recebimento")
        _SQL.AppendLine("WHERE   RecebimentoNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("        AND RecebimentoNotaSaida.Cd_TipoNF = @CdTipoNF")
        _SQL.AppendLine("        AND RecebimentoNotaSaida.No_Nota = @NoNota")
        _SQL.AppendLine("")

        _SQL.AppendLine("DECLARE RecebimentoCursor CURSOR FOR  ")
        _SQL.AppendLine("                          SELECT  Cd_PessoaUsuaria,")
        _SQL.AppendLine("						          No_Recebimento,")
        _SQL.AppendLine("                                  No_LanCcBancaria,")
        _SQL.AppendLine("                                  No_RecebimentoAbastecimento,")
        _SQL.AppendLine("                                  Cd_TipoNF,")
        _SQL.AppendLine("		                          No_Nota")
        _SQL.AppendLine("                          FROM    #TempRecebimento")
        _SQL.AppendLine("")
        _SQL.AppendLine("OPEN RecebimentoCursor  ")
        ' This FETCH before the loop and the one at its end form the usual cursor pattern.
        ' @@FETCH_STATUS turns nonzero once no row is left, which ends the loop, and an empty
        ' snapshot skips the body entirely.
        _SQL.AppendLine("FETCH NEXT FROM RecebimentoCursor INTO @Cd_PessoaUsuaria,@No_Recebimento,@No_LanCcBancaria,@No_RecebimentoAbastecimento,@Cd_TipoNF,@No_Nota")
        _SQL.AppendLine("WHILE @@FETCH_STATUS = 0  ")
        _SQL.AppendLine("   BEGIN  ")
        _SQL.AppendLine("                    --Altera situação da carta frete")
        ' Resets to situation 1 each carta frete referenced by the current recebimento. The
        ' subquery reads the Recebimento row, so this must run before that row is deleted at the
        ' end of the iteration.
        _SQL.AppendLine("                    UPDATE CartaFrete")
        _SQL.AppendLine("                    SET    No_SituacaoCartaFrete = 1")
        _SQL.AppendLine("                    WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                           And Cd_SequencialCartaFrete IN (SELECT Recebimento.Cd_SequencialCartaFrete")
        _SQL.AppendLine("                                                           FROM   Recebimento")
        _SQL.AppendLine("                                                           WHERE  Recebimento.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                                                                  And Recebimento.No_Recebimento = @No_Recebimento)")
        _SQL.AppendLine("")
        _SQL.AppendLine("                    ---Deleta a relação no cheque troco")
        ' Matches through the bank entry captured in the snapshot, so it does not depend on the
        ' Recebimento row still being present.
        _SQL.AppendLine("                    UPDATE ChequeTroco")
        _SQL.AppendLine("                    SET    No_Estado = 3-- EstadoChequeEnum.FeitoSuprimento")
        _SQL.AppendLine("                    WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                           And No_LanCcBancaria = @No_LanCcBancaria")
        _SQL.AppendLine("")
        _SQL.AppendLine("                    --Excluir Haver")
        ' Removes havers this recebimento created. The update further down is different: it only
        ' unsettles havers this recebimento paid off.
        _SQL.AppendLine("                    DELETE")
        _SQL.AppendLine("                    FROM   Haver")
        _SQL.AppendLine("                    WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                           And No_RecebimentoEmitido = @No_Recebimento")
        _SQL.AppendLine("")
        _SQL.AppendLine("                    --Excluir RecebivelCartao")
        ' Card receivables are found through VendaCartao.No_Recebimento, so they must be deleted
        ' before the VendaCartao rows below. If the two steps were reversed, the join would find
        ' nothing and the receivables would remain.
        _SQL.AppendLine("					DELETE RecebivelCartao")
        _SQL.AppendLine("                    FROM   RecebivelCartao")
        _SQL.AppendLine("					       INNER JOIN VendaCartao ON VendaCartao.Cd_PessoaUsuaria = RecebivelCartao.Cd_PessoaUsuaria ")
        _SQL.AppendLine("						                         AND VendaCartao.Cd_VendaCartao = RecebivelCartao.Cd_VendaCartao ")
        _SQL.AppendLine("                    WHERE  VendaCartao.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                           And VendaCartao.No_Recebimento = @No_Recebimento")
        _SQL.AppendLine("")
        _SQL.AppendLine("					--Excluir VendaCartao")
        _SQL.AppendLine("                    DELETE")
        _SQL.AppendLine("                    FROM   VendaCartao")
        _SQL.AppendLine("                    WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                           And No_Recebimento = @No_Recebimento")
        _SQL.AppendLine("")
        _SQL.AppendLine("                    ---Retirar baixa do haver")
        ' Havers settled by this recebimento lose the link and go back to not liquidated; they are
        ' not deleted.
        _SQL.AppendLine("                    UPDATE Haver")
        _SQL.AppendLine("                    SET    No_RecebimentoRecebido = Null,")
        _SQL.AppendLine("                           Ic_HaverLiquidado = 0")
        _SQL.AppendLine("                    WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                           And No_RecebimentoRecebido = @No_Recebimento")
        _SQL.AppendLine("")
        _SQL.AppendLine("                   ---Retirar o recebimento da transacaoTEF")
        ' Clears the recebimento link only on TEF rows that meet three tests:
        ' No_AndamentoTransacaoTEF is not 11 or 12, Ic_PreRecebimento is 0 (with NULL counted as
        ' 0), and no Abastecimento row carries the same recebimento number.
        _SQL.AppendLine("                    UPDATE TransacaoTEF")
        _SQL.AppendLine("                    SET    No_Recebimento = Null")
        _SQL.AppendLine("                    FROM   TransacaoTEF")
        _SQL.AppendLine("                           LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                     And Abastecimento.No_Recebimento = TransacaoTEF.No_Recebimento")
        _SQL.AppendLine("                    WHERE  TransacaoTEF.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("                           AND TransacaoTEF.No_AndamentoTransacaoTEF NOT IN (11,12)")
        _SQL.AppendLine("                           AND IsNull(TransacaoTEF.Ic_PreRecebimento,0) = 0")
        _SQL.AppendLine("                           AND TransacaoTEF.No_Recebimento = @No_Recebimento")
        ' The LEFT JOIN plus IS NULL forms an anti-join that keeps only TEF rows without a
        ' matching abastecimento. It runs before the abastecimento unlink below. If the steps were
        ' swapped, this recebimento's abastecimentos would already be cleared and no TEF row would
        ' be held back by this test.
        _SQL.AppendLine("                           AND Abastecimento.No_Recebimento IS NULL")
        _SQL.AppendLine("")
        _SQL.AppendLine("                    ---Deleta o recebimento abastecimento")
        ' When an abastecimento was found, @No_RecebimentoAbastecimento equals @No_Recebimento, so
        ' this detaches that recebimento's abastecimentos. When IsNull gave 0, it only matches
        ' rows whose No_Recebimento is 0.
        _SQL.AppendLine("                    UPDATE Abastecimento ")
        _SQL.AppendLine("					SET    No_Recebimento = NULL")
        _SQL.AppendLine("					WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria ")
        _SQL.AppendLine("					       And No_Recebimento = @No_RecebimentoAbastecimento ")
        _SQL.AppendLine("")
        _SQL.AppendLine("                    ---Deleta o RecebimentoNotaSaida")
        ' The link row is removed before the Recebimento row. It is keyed by all four snapshot
        ' values, so only this note's link goes.
        _SQL.AppendLine("					DELETE ")
        _SQL.AppendLine("					FROM   RecebimentoNotaSaida ")
        _SQL.AppendLine("					WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria ")
        _SQL.AppendLine("					       AND No_Recebimento = @No_Recebimento  ")
        _SQL.AppendLine("					       AND Cd_TipoNF = @Cd_TipoNF ")
        _SQL.AppendLine("						   AND No_Nota = @No_Nota ")
        _SQL.AppendLine("")
        _SQL.AppendLine("                    ---Deleta o Recebimento")
        _SQL.AppendLine("					DELETE ")
        _SQL.AppendLine("					FROM   Recebimento")
        _SQL.AppendLine("					WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria ")
        _SQL.AppendLine("					       AND No_Recebimento = @No_Recebimento")
        _SQL.AppendLine("            ")
        _SQL.AppendLine("      FETCH NEXT FROM RecebimentoCursor INTO @Cd_PessoaUsuaria,@No_Recebimento,@No_LanCcBancaria,@No_RecebimentoAbastecimento,@Cd_TipoNF,@No_Nota")
        _SQL.AppendLine("   END  ")
        ' CLOSE and DEALLOCATE release the cursor, so a later run can declare RecebimentoCursor
        ' again.
        _SQL.AppendLine("CLOSE RecebimentoCursor")
        _SQL.AppendLine("DEALLOCATE RecebimentoCursor")
        _SQL.AppendLine("")
        _SQL.AppendLine("IF object_id('tempdb..#TempRecebimento') IS NOT NULL")
        _SQL.AppendLine("DROP TABLE #TempRecebimento")

        Return _SQL.ToString

    End Function

    Friend Shared Function _corrigirUltimoItemComoDuplicacaoDoPenultimoSQL() As String

        Dim _SQL As New System.Text.StringBuilder

        _SQL.AppendLine("if object_id('tempdb..#ConferenciaNotaEItem') is not null")
        _SQL.AppendLine("   drop table #ConferenciaNotaEItem")

        _SQL.AppendLine("if object_id('tempdb..#ItemExcluir') is not null")
        _SQL.AppendLine("   drop table #ItemExcluir")

        _SQL.AppendLine("SELECT NotaSaida.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       NotaSaida.Cd_TipoNF,")
        _SQL.AppendLine("       NotaSaida.No_Nota,")
        _SQL.AppendLine("       NotaSaida.Vl_TotalLiquido,")

        ' Each item is rounded to cents before summing, so the sum is at the same precision as the
        ' rounded Vl_TotalLiquido it is compared with.
        _SQL.AppendLine("      (SELECT Sum(Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2))")
        _SQL.AppendLine("       FROM   ItemNotaSaida")
        _SQL.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _SQL.AppendLine("              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As Vl_SomaItens,")

        ' Max(No_Item) gives the last item, and the penultimate item is taken below as
        ' No_UltimoItem - 1. The step therefore only finds the item whose number is exactly one
        ' lower.
        _SQL.AppendLine("      (SELECT Max(No_Item)")
        _SQL.AppendLine("       FROM   ItemNotaSaida")
        _SQL.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("              And ItemNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _SQL.AppendLine("              And ItemNotaSaida.No_Nota = NotaSaida.No_Nota) As No_UltimoItem")

        _SQL.AppendLine("INTO   #ConferenciaNotaEItem")
        _SQL.AppendLine("FROM   Caixa")
        _SQL.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                  And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("WHERE  Caixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And Caixa.Cd_Caixa = @CdCaixa")
        _SQL.AppendLine("")
        ' Notes whose totals already match drop out here. A note with no items has a NULL sum, so
        ' the comparison is unknown and the note stays, but it can never match the delete below.
        _SQL.AppendLine("DELETE")
        _SQL.AppendLine("FROM   #ConferenciaNotaEItem")
        _SQL.AppendLine("WHERE  Round(Vl_TotalLiquido,2) = Round(Vl_SomaItens,2)")
        _SQL.AppendLine("")
        _SQL.AppendLine("")
        _SQL.AppendLine("SELECT Cd_PessoaUsuaria,")
        _SQL.AppendLine("       Cd_TipoNF,")
        _SQL.AppendLine("       No_Nota,")
        _SQL.AppendLine("       No_UltimoItem,")
        ' The difference is positive when the items exceed the note. For example, a total of 20.00
        ' with items 10.00, 10.00 and 10.00 gives 30.00 - 20.00 = 10.00.
        _SQL.AppendLine("       Round(Vl_SomaItens - Vl_TotalLiquido,2) As Vl_Diferenca,")

        _SQL.AppendLine("      (SELECT Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        _SQL.AppendLine("       FROM   ItemNotaSaida")
        _SQL.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
        _SQL.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
        _SQL.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
        _SQL.AppendLine("              And ItemNotaSaida.No_item = No_UltimoItem) As Vl_UltimoItem,")

        ' The CHECKSUM of product and quantity stands for the item's identity when it is compared
        ' with the penultimate item.
        _SQL.AppendLine("      (SELECT CHECKSUM(ItemNotaSaida.Cd_Produto,ItemNotaSaida.Qt_Unidade) ")
        _SQL.AppendLine("       FROM   ItemNotaSaida")
        _SQL.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
        _SQL.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
        _SQL.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
        _SQL.AppendLine("              And ItemNotaSaida.No_item = No_UltimoItem) As No_CheckSumUltimoItem,")

        _SQL.AppendLine("      (SELECT Round(ItemNotaSaida.Qt_Unidade * ItemNotaSaida.Vl_UnitVenda,2)")
        _SQL.AppendLine("       FROM   ItemNotaSaida")
        _SQL.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
        _SQL.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
        _SQL.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
        ' With a single item, No_UltimoItem - 1 is 0 and no row matches. The penultimate columns
        ' then stay NULL, so the equality test below is never true.
        _SQL.AppendLine("              And ItemNotaSaida.No_item = (No_UltimoItem -1)) As Vl_PenultimoItem,")

        _SQL.AppendLine("      (SELECT CHECKSUM(ItemNotaSaida.Cd_Produto,ItemNotaSaida.Qt_Unidade) ")
        _SQL.AppendLine("       FROM   ItemNotaSaida")
        _SQL.AppendLine("       WHERE  ItemNotaSaida.Cd_PessoaUsuaria = #ConferenciaNotaEItem.Cd_PessoaUsuaria")
        _SQL.AppendLine("              And ItemNotaSaida.Cd_TipoNF = #ConferenciaNotaEItem.Cd_TipoNF")
        _SQL.AppendLine("              And ItemNotaSaida.No_Nota = #ConferenciaNotaEItem.No_Nota")
        _SQL.AppendLine("              And ItemNotaSaida.No_item = (No_UltimoItem - 1)) As No_CheckSumPenultimoItem")

        _SQL.AppendLine("INTO   #ItemExcluir")
        _SQL.AppendLine("FROM   #ConferenciaNotaEItem")
        _SQL.AppendLine("")
        ' Continuing the example, the difference 10.00 equals last item 10.00, and items 2 and 3
        ' share product and quantity, so item 3 is deleted. If item 3 were 12.00 or a different
        ' product, nothing would be removed.
        _SQL.AppendLine("DELETE ItemNotaSaida")
        _SQL.AppendLine("FROM   #ItemExcluir")
        _SQL.AppendLine("       INNER JOIN ItemNotaSaida ON ItemNotaSaida.Cd_PessoaUsuaria = #ItemExcluir.Cd_PessoaUsuaria")
        _SQL.AppendLine("                  And ItemNotaSaida.Cd_TipoNF = #ItemExcluir.Cd_TipoNF")
        _SQL.AppendLine("                  And ItemNotaSaida.No_Nota = #ItemExcluir.No_Nota")
        _SQL.AppendLine("                  And ItemNotaSaida.No_Item = #ItemExcluir.No_UltimoItem")
        _SQL.AppendLine("WHERE  #ItemExcluir.Vl_Diferenca = #ItemExcluir.Vl_UltimoItem")
        _SQL.AppendLine("       And #ItemExcluir.No_CheckSumUltimoItem = #ItemExcluir.No_CheckSumPenultimoItem")
        _SQL.AppendLine("")


        _SQL.AppendLine("if object_id('tempdb..#ConferenciaNotaEItem') is not null")
        _SQL.AppendLine("   drop table #ConferenciaNotaEItem")
        _SQL.AppendLine("")
        _SQL.AppendLine("if object_id('tempdb..#ItemExcluir') is not null")
        _SQL.AppendLine("   drop table #ItemExcluir")
        _SQL.AppendLine("")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Lists the caixa's notes whose linked recebimentos do not add up to Vl_TotalLiquido. It only
    ''' considers notes with Cd_Operacao 10, No_StatusNFe 0, 1 or 4, a positive total and
    ''' Cd_TipoVenda from 20 to 59. Each row includes the caixa's Cd_Funcionario, sequence and
    ''' opening date.
    ''' </summary>
    Friend Shared Function _recebimentosETrocoNfceSQL() As String

        Dim _SQL As New System.Text.StringBuilder

        _SQL.AppendLine("SELECT   NotaSaida.Cd_PessoaUsuaria,")
        _SQL.AppendLine("         NotaSaida.Cd_TipoNF,")
        _SQL.AppendLine("         NotaSaida.No_Nota,")
        _SQL.AppendLine("         NotaSaida.Dt_Emissao,")
        _SQL.AppendLine("         NotaSaida.Vl_TotalLiquido,")
        _SQL.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento),0) As SomaVl_Recebimento,")
        _SQL.AppendLine("         Caixa.Cd_Funcionario,")
        _SQL.AppendLine("         Caixa.No_Sequencial,")
        _SQL.AppendLine("         Caixa.Dt_Abertura")
        _SQL.AppendLine("FROM     NotaSaida")
        ' Both joins are LEFT, so a note with no recebimento still forms a group, and IsNull turns
        ' its NULL sum into 0.
        _SQL.AppendLine("         LEFT JOIN  RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("                    And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _SQL.AppendLine("                    And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        _SQL.AppendLine("         LEFT JOIN  Recebimento On RecebimentoNotaSaida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        _SQL.AppendLine("                    And RecebimentoNotaSaida.No_Recebimento = Recebimento.No_Recebimento")
        _SQL.AppendLine("         INNER JOIN Caixa On NotaSaida.Cd_PessoaUsuaria = Caixa.Cd_PessoaUsuaria")
        _SQL.AppendLine("                    And NotaSaida.Cd_Caixa = Caixa.Cd_Caixa")
        _SQL.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("         And Caixa.Cd_Caixa = @CdCaixa")
        _SQL.AppendLine("         And NotaSaida.Cd_Operacao = 10 ")
        _SQL.AppendLine("         And NotaSaida.No_StatusNFe IN (0,1,4)")
        _SQL.AppendLine("GROUP BY NotaSaida.Cd_PessoaUsuaria,")
        _SQL.AppendLine("         NotaSaida.Cd_TipoNF,")
        _SQL.AppendLine("         NotaSaida.No_Nota,")
        _SQL.AppendLine("         NotaSaida.Dt_Emissao,")
        _SQL.AppendLine("         NotaSaida.Vl_TotalLiquido,")
        _SQL.AppendLine("         Caixa.Cd_Funcionario,")
        _SQL.AppendLine("         Caixa.No_Sequencial,")
        _SQL.AppendLine("         Caixa.Dt_Abertura,")
        ' Cd_TipoVenda is grouped only so the HAVING clause can filter on it; it is not returned.
        _SQL.AppendLine("         NotaSaida.Cd_TipoVenda")
        ' For example, a total of 50.00 with recebimentos of 20.00 and 20.00 sums to 40.00, so the
        ' note is listed. Recebimentos of 30.00 and 20.00 equal the total, so that note is not
        ' listed.
        _SQL.AppendLine("Having   (IsNull(Sum(Recebimento.Vl_Recebimento), 0) <> NotaSaida.Vl_TotalLiquido Or Sum(Recebimento.Vl_Recebimento) Is Null)")
        _SQL.AppendLine("         And NotaSaida.Vl_TotalLiquido > 0")
        _SQL.AppendLine("         And NotaSaida.Cd_TipoVenda Between 20 and 59")

        Return _SQL.ToString
    End Function

    Friend Shared Function _corrigirErroRecebimentoTEFQueEstaComo197SQL() As String

        Dim _SQL As New System.Text.StringBuilder

        _SQL.AppendLine("UPDATE Recebimento")
        _SQL.AppendLine("SET    Cd_TipoRecebimento = 5")
        _SQL.AppendLine("FROM   NotaSaida")
        _SQL.AppendLine("       INNER JOIN RecebimentoNotaSaida ON RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                      AND RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        _SQL.AppendLine("                                      AND RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        _SQL.AppendLine("       INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        _SQL.AppendLine("                             AND Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        ' This LEFT JOIN, together with the IS NULL test at the end, is an anti-join, so
        ' recebimentos that do have a TEF transaction stay at 197.
        _SQL.AppendLine("       LEFT JOIN  TransacaoTEF ON TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        _SQL.AppendLine("                              AND TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        _SQL.AppendLine("WHERE  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       AND NotaSaida.Cd_TipoNF = @CdTipoNF")
        _SQL.AppendLine("       AND Recebimento.Cd_TipoRecebimento = 197")
        _SQL.AppendLine("       AND NotaSaida.No_Nota = @NoNota")
        _SQL.AppendLine("       AND TransacaoTEF.No_Recebimento IS NULL")
        _SQL.AppendLine("")

        Return _SQL.ToString

    End Function

#End Region

    ''' <summary>
    ''' Returns one row with the most recent emission day among the user's notes. Convert(Date)
    ''' drops the time part, and when there are no notes, Max yields NULL.
    ''' </summary>
    Friend Shared Function _consultarDataUltimaNotaEmitidaSQL() As String

        Dim _SQL As New System.Text.StringBuilder

        _SQL.AppendLine("SELECT Max(Convert(Date,Dt_Emissao)) As Dt_Emissao")
        _SQL.AppendLine("FROM   NotaSaida")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("")

        Return _SQL.ToString

    End Function

End Class
