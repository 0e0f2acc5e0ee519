' Builds T-SQL command texts for outgoing invoices (NotaSaida) and returns them as strings,
' without opening a connection or running anything. The text uses named placeholders such as
' @CdPessoaUsuaria, @CdTipoNF and @NoNota, which the caller must bind when it runs the command.
' The Visual Basic arguments therefore mostly decide which clauses are emitted rather than
' supplying values, and zero, Nothing or empty-string arguments generally mean "leave this clause
' out". The two receipt-removal scripts stage the affected receipt numbers in a session temp table
' and then run ordered statements against it. The three checking queries return rows only when
' they find a mismatch, so an empty result means the invoice passed.
Imports System.Text

Partial Class NotaSaidaDALSQL

#Region " Atualizar "

    Friend Shared Function _atualizarAndamentoNotaDeSaidaSQL(
        CdPessoaUsuaria As Int32,
        CdTipoNF As Int32,
        NoNota As Int32,
        DsMotivoRejeicao As String,
        IcCancelada As Boolean,
        NoAndamentoVenda As Int32,
        Optional DsChaveNfe As String = "",
        Optional DsProtocoloNfe As String = "",
        Optional NoStatusNFe As Comum.Enumerador.StatusNFE = Nothing,
        Optional CdContaAReceber As Int32 = -1,
        Optional DtLimiteTransmissaoNf As Date = Nothing,
        Optional IcLimparDtLimiteTransmissaoNf As Boolean = False,
        Optional DsProtocoloCancelamento As String = ""
        ) As String

        Dim sql As New StringBuilder

        sql.AppendLine("UpDate NotaSaida")
        sql.AppendLine("Set    Ds_MotivoRejeicao =@DsMotivoRejeicao")

        ' An empty argument leaves the stored key untouched. Visual Basic string comparison treats
        ' Nothing as equal to String.Empty, so Nothing is skipped too. The same rule applies to
        ' the protocol and cancellation-protocol clauses below.
        If (DsChaveNfe <> String.Empty) Then
            sql.AppendLine("      ,Ds_ChaveNfe =@DsChaveNfe")
        End If
        If (DsProtocoloNfe <> String.Empty) Then
            sql.AppendLine("      ,Ds_ProtocoloNfe =@DsProtocoloNfe")
        End If
        If (DsProtocoloCancelamento <> String.Empty) Then
            sql.AppendLine("      ,Ds_ProtocoloCancelamento =@DsProtocoloCancelamento")
        End If
        ' The default Nothing for the enum is its zero value, so CInt gives 0 and the column is
        ' not written. As a result, a status whose numeric value is 0 can never be stored by this
        ' method.
        If Not CInt(NoStatusNFe) = Nothing Then
            sql.AppendLine("       ,No_StatusNFe =@NoStatusNFe")
        End If
        ' The account number acts only as a flag. Any value other than the default -1 clears
        ' Cd_ContaAReceber to NULL, and the number itself is never bound.
        If Not CdContaAReceber = -1 Then
            sql.AppendLine("       ,Cd_ContaAReceber = NULL")
        End If
        ' Nothing for a Date is the type's default value, so leaving the argument out keeps the
        ' stored limit date.
        If Not DtLimiteTransmissaoNf = Nothing Then
            sql.AppendLine("       ,Dt_LimiteTransmissaoNf = @DtLimiteTransmissaoNf")
        End If
        ' Clearing the limit date is a separate switch from setting it, because a Date argument
        ' cannot carry NULL.
        If IcLimparDtLimiteTransmissaoNf Then
            sql.AppendLine("       ,Dt_LimiteTransmissaoNf = NULL")
        End If
        ' The invoice is marked cancelled when the caller says so or when the status is Cancelado,
        ' Denegado or Rejeitado. For example, IcCancelada False with status Rejeitado still emits
        ' Ic_Cancelada = 1. This method never writes 0 back to that column.
        If (IcCancelada Or (NoStatusNFe = Comum.Enumerador.StatusNFE.Cancelado Or NoStatusNFe = Comum.Enumerador.StatusNFE.Denegado)) Or NoStatusNFe = Comum.Enumerador.StatusNFE.Rejeitado Then
            sql.AppendLine("       ,Ic_Cancelada = 1")
        End If

        ' Nothing for Int32 is 0, so a progress value of 0 leaves No_AndamentoVenda as it is.
        If NoAndamentoVenda <> Nothing Then
            sql.AppendLine("       ,No_AndamentoVenda = @NoAndamentoVenda")
        End If

        ' The WHERE clause is always emitted, so the UPDATE touches at most the one invoice with
        ' this tenant, type and number.
        sql.AppendLine("Where      Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("           And Cd_TipoNF =@CdTipoNF")
        sql.AppendLine("           And No_Nota =@NoNota")

        ' This must stay the same expression as the one at 50, so that every invoice flagged
        ' cancelled also has its items' billing-invoice link cleared. The second UPDATE follows
        ' the first in the same batch with no separator, which T-SQL accepts.
        If (IcCancelada Or (NoStatusNFe = Comum.Enumerador.StatusNFE.Cancelado Or NoStatusNFe = Comum.Enumerador.StatusNFE.Denegado)) Or NoStatusNFe = Comum.Enumerador.StatusNFE.Rejeitado Then
            sql.AppendLine("UpDate ItemNotaSaida")
            sql.AppendLine("Set     Cd_TipoNFFaturamento = NULL")
            sql.AppendLine("       ,No_NotaFaturamento = NULL")
            sql.AppendLine("Where  ItemNotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
            sql.AppendLine("       And ItemNotaSaida.Cd_TipoNF =@CdTipoNF")
            sql.AppendLine("       And ItemNotaSaida.No_Nota =@NoNota")
        End If

        Return sql.ToString

    End Function

#End Region 'Atualizar

#Region "Outros"

    ''' <summary>
    ''' Returns a SELECT of invoice numbers, narrowed only by the filters whose arguments are
    ''' non-zero or non-empty, and sorted ascending.
    ''' </summary>
    Friend Shared Function _consultaNoSaidaPendenteSQL(CdPessoaUsuaria As Int32, CdTipoNF As Int32, CdCaixa As Int32, DsSerieComputador As String, NmComputador As String, NoAndamentoVenda As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("Select No_Nota")
        sql.AppendLine("From   NotaSaida")

        ' Tracks whether WHERE has already been written, so the first active filter gets WHERE and
        ' every later one gets And.
        Dim Where As Boolean

        ' Zero disables a numeric filter. For example, tenant 5, type 0 and register 2 yield
        ' "WHERE NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria And NotaSaida.Cd_Caixa=@CdCaixa".
        If (CdPessoaUsuaria) <> Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_PessoaUsuaria=@CdPessoaUsuaria")


        End If
        If (CdTipoNF) <> Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_TipoNF=@CdTipoNF")


        End If
        If (CdCaixa) <> Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Cd_Caixa=@CdCaixa")


        End If
        ' String filters are skipped when empty. Because of Visual Basic comparison rules, Nothing
        ' is also treated as empty.
        If (DsSerieComputador) <> String.Empty Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Ds_SerieComputador=@DsSerieComputador")


        End If
        If (NmComputador) <> String.Empty Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NotaSaida.Nm_Computador=@NmComputador")


        End If
        If NoAndamentoVenda <> Nothing Then
            If Not Where Then
                sql.AppendLine("WHERE    ")
                Where = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Rows whose progress is NULL are read as 0 when compared with the bound value.
            sql.AppendLine("IsNull(NotaSaida.No_AndamentoVenda, 0) =@NoAndamentoVenda")
        End If

        ' If every argument is zero or empty, no WHERE is written and all NotaSaida rows are
        ' returned.
        sql.AppendLine("Order By No_Nota")

        Return sql.ToString
    End Function

    Friend Shared Function _excluirRecebimentoDeNFCeCanceladaSQL(NoNota As Int32) As String
        Dim sql As New StringBuilder

        ' SELECT INTO fails if the temp table already exists in the session, so any copy left from
        ' an earlier run is dropped first.
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDeNFCeCancelada') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDeNFCeCancelada")
        ' Each tenant and receipt-number pair stored here is the key that every later statement
        ' joins on.
        sql.AppendLine("Select RecebimentoNotaSaida.No_Recebimento")
        sql.AppendLine("      ,RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("INTO   #RecebimentoDeNFCeCancelada")
        sql.AppendLine("From   RecebimentoNotaSaida")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                           AND NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        sql.AppendLine("                           AND NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        ' The invoice join matches on tenant, type and number, and only invoices whose NFe status is
        ' 2, 3 or 5 count. For any other status the temp table is empty, and every step joined
        ' to it changes nothing.
        sql.AppendLine("                           AND NotaSaida.No_StatusNFe In(2,3,5)")
        sql.AppendLine("Where  RecebimentoNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And RecebimentoNotaSaida.No_Nota = @NoNota")
        sql.AppendLine("       And RecebimentoNotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("")

        'aqui atualizaremos o estado dos cheques troco CASO A NOTA FISCAL FOI CANCELADA

        sql.AppendLine("Insert Into HistoricoChequeTroco (Cd_PessoaUsuaria,No_LanCcBancaria,No_SequenciaHistoricoChequeTroco,No_HistoricoChequeTroco,Dt_HistoricoChequeTroco,Ds_HistoricoChequeTroco)")
        ' Writes one history row for each change check that was paid out through one of the
        ' collected receipts.
        sql.AppendLine("Select  ChequeTroco.Cd_PessoaUsuaria")
        sql.AppendLine("       ,ChequeTroco.No_LanCcBancaria")
        ' Each new sequence is the check's current maximum plus one; for example, existing
        ' sequences 1 to 4 give 5. A check with no history yet gets MAX of nothing, which is NULL,
        ' so the sum is NULL too.
        sql.AppendLine("       ,(Select MAX(HistoricoChequeTroco.No_SequenciaHistoricoChequeTroco) + 1")
        sql.AppendLine("         From HistoricoChequeTroco")
        sql.AppendLine("         Where HistoricoChequeTroco.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        sql.AppendLine("               And HistoricoChequeTroco.No_LanCcBancaria = ChequeTroco.No_LanCcBancaria) As No_SequenciaHistoricoChequeTroco")
        sql.AppendLine("       ,3 As No_HistoricoChequeTroco--Volta o cheque para Em suprimento")
        sql.AppendLine("       ,GetDate() As Dt_HistoricoChequeTroco")
        ' The invoice number is spliced in as literal text, and the check's receipt is converted
        ' to varchar at run time. Invoice 123 with receipt 45 gives "...NOTA : 123 ,RECEBIMENTO
        ' TROCO : 45".
        sql.Append("       ,'VOLTOU O CHEQUE TROCO PARA PENDENTE PELO CANCELAMENTO DA NOTA : ").Append(NoNota.ToString).Append(" ,RECEBIMENTO TROCO : ' + Convert(varchar,ChequeTroco.No_RecebimentoTroco) As Ds_HistoricoChequeTroco")
        sql.AppendLine("")
        sql.AppendLine("From    ChequeTroco")
        sql.AppendLine("        INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        sql.AppendLine("                                              AND #RecebimentoDeNFCeCancelada.No_Recebimento  = ChequeTroco.No_RecebimentoTroco ")
        sql.AppendLine("")

        ' This must run after the history insert, because it clears No_RecebimentoTroco, the very
        ' column the insert joins on. Afterwards the checks can no longer be found through the
        ' temp table. State 3 matches history code 3 written above.
        sql.AppendLine("Update  ChequeTroco")
        sql.AppendLine("Set     No_RecebimentoTroco = NULL")
        sql.AppendLine("       ,No_Estado =").Append(3)
        sql.AppendLine("From    ChequeTroco")
        sql.AppendLine("        INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = ChequeTroco.Cd_PessoaUsuaria")
        sql.AppendLine("                  AND #RecebimentoDeNFCeCancelada.No_Recebimento  = ChequeTroco.No_RecebimentoTroco")
        sql.AppendLine("")

        ' Only the links between receipts and this invoice are removed here; the Recebimento rows
        ' themselves are deleted near the end of the script.
        sql.AppendLine("Delete RecebimentoNotaSaida")
        sql.AppendLine("From   RecebimentoNotaSaida")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  AND #RecebimentoDeNFCeCancelada.No_Recebimento  = RecebimentoNotaSaida.No_Recebimento")
        sql.AppendLine("")

        ''No caso de cartão, precisamos excluir a forma de recebimento 
        sql.AppendLine("Delete VendaCartao")
        sql.AppendLine("From   VendaCartao")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                                             AND #RecebimentoDeNFCeCancelada.No_Recebimento  = VendaCartao.No_Recebimento")
        sql.AppendLine("")

        ''Não queremos deletar se estiver vindo um Recebimento no Haver porque no estorno vamos nos basear no Recebimento
        sql.AppendLine("Delete Haver")
        ' Only credits issued by these receipts and never redeemed are deleted. This runs before
        ' the reopening update below, so a credit both issued and redeemed within these receipts
        ' is kept and only reopened.
        sql.AppendLine("From   Haver")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        sql.AppendLine("                                             AND #RecebimentoDeNFCeCancelada.No_Recebimento  = Haver.No_RecebimentoEmitido")
        sql.AppendLine("Where  Haver.No_RecebimentoRecebido Is Null")
        sql.AppendLine("")

        'se existir quitação de haver, devolveremos o estado do haver para A receber 
        sql.AppendLine("UpDate Haver")
        ' Credits that were settled by one of these receipts go back to unsettled, and their
        ' redeeming-receipt link is cleared.
        sql.AppendLine("Set    Ic_HaverLiquidado = 0")
        sql.AppendLine("      ,No_RecebimentoRecebido = NULL")
        sql.AppendLine("From   Haver")
        sql.AppendLine("       INNER Join #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        sql.AppendLine("                                              AND #RecebimentoDeNFCeCancelada.No_Recebimento  = Haver.No_RecebimentoRecebido")
        sql.AppendLine("Where  Haver.Ic_HaverLiquidado = 1")
        sql.AppendLine("")
        sql.AppendLine("UpDate Haver")
        sql.AppendLine("Set    Ic_HaverLiquidado = 0")
        sql.AppendLine("From   Haver")
        sql.AppendLine("       INNER Join #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = Haver.Cd_PessoaUsuaria")
        sql.AppendLine("                                              AND #RecebimentoDeNFCeCancelada.No_Recebimento  = Haver.No_RecebimentoEmitido")
        sql.AppendLine("Where  Haver.Ic_HaverLiquidado = 1")
        sql.AppendLine("       And No_RecebimentoRecebido Is NULL")
        sql.AppendLine("")

        'se exitir abastecimento retirar o número do recebimento para não ficar sujeira no relatório 
        sql.AppendLine("UpDate Abastecimento")
        ' Every fueling linked to these receipts is unlinked, whether or not its receipt
        ' has a TEF transaction.
        sql.AppendLine("Set    No_Recebimento = NULL")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                             AND #RecebimentoDeNFCeCancelada.No_Recebimento  = Abastecimento.No_Recebimento")
        ''As transações de TEF não podem ser apagadas permanentemente pois são autorizações de pagamentos.
        ''No caso de Troca, não terá cancelamento do pagamento e sim uma nova Venda que a crédito será efetivada com uma nova autorização.
        ''Sendo assim, a transação que tiver o abstecimento que teve a NotaFiscal cancelada deve voltar para o pré-recebimento 
        sql.AppendLine("       LEFT JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                              And TransacaoTEF.No_Recebimento = Abastecimento.No_Recebimento")
        ' TEF transactions of these receipts return to pre-receipt state, detached from invoice
        ' and fueling. Their No_Recebimento is kept, so the receipt delete below leaves those
        ' receipts in place.
        sql.AppendLine("UpDate TransacaoTEF")
        sql.AppendLine("Set    Cd_TipoNF = NULL")
        sql.AppendLine("      ,No_Nota = NULL")
        sql.AppendLine("	  ,Cd_Abastecimento = NULL")
        sql.AppendLine("	  ,Ic_PreRecebimento = 1")
        sql.AppendLine("From   TransacaoTEF")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("                                             AND #RecebimentoDeNFCeCancelada.No_Recebimento  = TransacaoTEF.No_Recebimento")
        sql.AppendLine("")

        ' The left join with the IS NULL filter keeps every receipt that still has a TEF
        ' transaction. Only receipts without one are deleted.
        sql.AppendLine("Delete Recebimento")
        sql.AppendLine("From   Recebimento")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeCancelada ON #RecebimentoDeNFCeCancelada.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                             AND #RecebimentoDeNFCeCancelada.No_Recebimento  = Recebimento.No_Recebimento")
        sql.AppendLine("       LEFT JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                             And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("Where  TransacaoTEF.No_Recebimento Is NULL")
        sql.AppendLine("")

        ' Dropping the temp table at the end frees its name for the next run in the same session.
        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDeNFCeCancelada') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDeNFCeCancelada")
        sql.AppendLine("")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Like the cancellation script, but it takes every receipt linked to the invoice whatever its
    ''' NFe status. It leaves change checks and credits alone and finally zeroes the invoice's
    ''' freight, delivery and progress fields. The three arguments are not spliced into the text;
    ''' the caller must bind the matching placeholders.
    ''' </summary>
    Friend Shared Function _excluirRecebimentoDeNFCeAlteradaOuExcluidaSQL(CdPessoaUsuaria As Int32, CdTipoNF As Int32, NoNota As Int32) As String
        Dim sql As New StringBuilder

        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDeNFCeAlteradaOuExcluida') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDeNFCeAlteradaOuExcluida")
        ' With no status filter, the temp table holds every receipt linked to this invoice.
        sql.AppendLine("Select RecebimentoNotaSaida.No_Recebimento")
        sql.AppendLine("      ,RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("INTO   #RecebimentoDeNFCeAlteradaOuExcluida")
        sql.AppendLine("From   RecebimentoNotaSaida")
        sql.AppendLine("       INNER JOIN NotaSaida ON NotaSaida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And NotaSaida.Cd_TipoNF = RecebimentoNotaSaida.Cd_TipoNF")
        sql.AppendLine("                  And NotaSaida.No_Nota = RecebimentoNotaSaida.No_Nota")
        sql.AppendLine("Where  RecebimentoNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And RecebimentoNotaSaida.No_Nota = @NoNota")
        sql.AppendLine("       And RecebimentoNotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("")

        sql.AppendLine("Delete RecebimentoNotaSaida")
        sql.AppendLine("From   RecebimentoNotaSaida")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeAlteradaOuExcluida ON #RecebimentoDeNFCeAlteradaOuExcluida.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  AND #RecebimentoDeNFCeAlteradaOuExcluida.No_Recebimento  = RecebimentoNotaSaida.No_Recebimento")
        sql.AppendLine("")

        sql.AppendLine("Delete VendaCartao")
        sql.AppendLine("From   VendaCartao")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeAlteradaOuExcluida ON #RecebimentoDeNFCeAlteradaOuExcluida.Cd_PessoaUsuaria = VendaCartao.Cd_PessoaUsuaria")
        sql.AppendLine("                  AND #RecebimentoDeNFCeAlteradaOuExcluida.No_Recebimento  = VendaCartao.No_Recebimento")
        sql.AppendLine("")

        'Importante apagar a RecebimentoNotaSaida antes do Recebimento para que o Recebimento só exista no banco enquanto a Recebimento Nota saida existir 

        sql.AppendLine("UpDate TransacaoTEF")
        ' The receipt number is left in place here, so the fueling update below can still join TEF
        ' transactions on No_Recebimento.
        sql.AppendLine("Set    Cd_TipoNF = NULL")
        sql.AppendLine("      ,No_Nota = NULL")
        sql.AppendLine("	  ,Cd_Abastecimento = NULL")
        sql.AppendLine("	  ,Ic_PreRecebimento = 1")
        sql.AppendLine("From   TransacaoTEF")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeAlteradaOuExcluida ON #RecebimentoDeNFCeAlteradaOuExcluida.Cd_PessoaUsuaria = TransacaoTEF.Cd_PessoaUsuaria")
        sql.AppendLine("                                                      AND #RecebimentoDeNFCeAlteradaOuExcluida.No_Recebimento  = TransacaoTEF.No_Recebimento")

        ' Unlike the cancellation script, the INNER JOIN with TransacaoTEF unlinks only fuelings
        ' whose receipt has a TEF transaction. A receipt with several transactions still just sets
        ' the same field to NULL.
        sql.AppendLine("UpDate Abastecimento")
        sql.AppendLine("Set    No_Recebimento = NULL")
        sql.AppendLine("From   Abastecimento")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeAlteradaOuExcluida ON #RecebimentoDeNFCeAlteradaOuExcluida.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                                      AND #RecebimentoDeNFCeAlteradaOuExcluida.No_Recebimento  = Abastecimento.No_Recebimento")
        sql.AppendLine("       INNER JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Abastecimento.Cd_PessoaUsuaria")
        sql.AppendLine("                              And TransacaoTEF.No_Recebimento = Abastecimento.No_Recebimento")
        ' Receipts that still have a TEF transaction survive, just as in the cancellation script,
        ' though their invoice links are already gone.
        sql.AppendLine("Delete Recebimento")
        sql.AppendLine("From   Recebimento")
        sql.AppendLine("       INNER JOIN #RecebimentoDeNFCeAlteradaOuExcluida ON #RecebimentoDeNFCeAlteradaOuExcluida.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                                                      AND #RecebimentoDeNFCeAlteradaOuExcluida.No_Recebimento  = Recebimento.No_Recebimento")
        sql.AppendLine("       LEFT JOIN TransacaoTEF On TransacaoTEF.Cd_PessoaUsuaria = Recebimento.Cd_PessoaUsuaria")
        sql.AppendLine("                             And TransacaoTEF.No_Recebimento = Recebimento.No_Recebimento")
        sql.AppendLine("Where  TransacaoTEF.No_Recebimento Is NULL")
        sql.AppendLine("")
        ' This reset does not depend on the temp table, so it runs even when the invoice had no
        ' receipts.
        sql.AppendLine("UpDate NotaSaida")
        sql.AppendLine("Set    Vl_Frete = 0")
        sql.AppendLine("      ,Vl_Entrega = 0")
        sql.AppendLine("      ,Ic_FazerEntrega = 0")
        sql.AppendLine("      ,No_AndamentoVenda = 0")
        sql.AppendLine("      ,No_AndamentoEntrega = 0")
        sql.AppendLine("Where  NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("       And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("")

        sql.AppendLine("IF OBJECT_ID('tempdb..#RecebimentoDeNFCeAlteradaOuExcluida') IS NOT NULL")
        sql.AppendLine("DROP TABLE #RecebimentoDeNFCeAlteradaOuExcluida")
        sql.AppendLine("")

        Return sql.ToString

    End Function

#End Region

#Region "verificar caixa nota fiscal de venda"

    ''' <summary>
    ''' Returns a row only when the invoice total differs from the sum of its receipts. Freight is
    ''' in GROUP BY but is never added to the total.
    ''' </summary>
    Friend Shared Function _verificaSeValorDoRecebimentoComValorDaNotaFiscalSQL(CdPessoaUsuaria As Int32, CdTipoNF As Int32, NoNota As Int32) As String

        'Verifica divergência entre valor do recebimento com o valor da nota fiscal
        Dim sql As New StringBuilder

        sql.AppendLine("-- Conferencia valor do recebimento com valor da nota fiscal")
        sql.AppendLine("SELECT   NotaSaida.No_Nota,")
        sql.AppendLine("         (NotaSaida.Vl_TotalLiquido + NotaSaida.Vl_Entrega) As Vl_TotalLiquidoDaNota,")
        ' The LEFT JOINs keep an invoice with no receipts, and IsNull turns its empty sum into 0.
        sql.AppendLine("         IsNull(Sum(Recebimento.Vl_Recebimento),0) As Vl_TotalDoRecebimento")
        sql.AppendLine("FROM     NotaSaida")
        sql.AppendLine("         LEFT JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                         And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                         And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         LEFT JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        sql.AppendLine("         And Cd_TipoVenda <>").Append(12)
        sql.AppendLine("GROUP BY NotaSaida.No_Nota,")
        sql.AppendLine("         NotaSaida.Vl_TotalLiquido,")
        sql.AppendLine("         NotaSaida.Vl_Frete,")
        sql.AppendLine("         NotaSaida.Vl_Entrega")
        ' Any nonzero difference counts. For example, net 100 plus delivery 10 against receipts of
        ' 50 and 50 leaves 10, so the invoice is returned. An exact match yields an empty result.
        sql.AppendLine("HAVING Abs((NotaSaida.Vl_TotalLiquido +  NotaSaida.Vl_Entrega) - IsNull(Sum(Recebimento.Vl_Recebimento), 0)) > 0")
        sql.AppendLine("ORDER BY 1")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Lists the cash registers of receipts that differ from the invoice's own register.
    ''' </summary>
    Friend Shared Function _VerificaSeCaixaDoRecebimentoEDiferenteDoCaixaDaNotaDeSaidaSQL(CdPessoaUsuaria As Int32, CdTipoNF As Int32, NoNota As Int32) As String

        'Verifica divergência caixa do recebimento diferente do caixa da nota de saída 
        Dim sql As New StringBuilder

        sql.AppendLine("-- Identifica caixa do recebimento diferente do caixa da nota de saída")
        sql.AppendLine("SELECT   NotaSaida.No_Nota,")
        sql.AppendLine("         NotaSaida.Cd_Caixa As Cd_CaixaNotaSaida,")
        sql.AppendLine("         Recebimento.Cd_Caixa As Cd_CaixaRecebimento")
        sql.AppendLine("FROM     NotaSaida")
        ' The INNER JOINs mean an invoice with no receipts returns nothing.
        sql.AppendLine("         INNER JOIN RecebimentoNotaSaida On RecebimentoNotaSaida.Cd_PessoaUsuaria = NotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                         And RecebimentoNotaSaida.Cd_TipoNF = NotaSaida.Cd_TipoNF")
        sql.AppendLine("                                         And RecebimentoNotaSaida.No_Nota = NotaSaida.No_Nota")
        sql.AppendLine("         INNER JOIN Recebimento ON Recebimento.Cd_PessoaUsuaria = RecebimentoNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                                And Recebimento.No_Recebimento = RecebimentoNotaSaida.No_Recebimento")
        sql.AppendLine("WHERE    NotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("         And NotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("         And NotaSaida.No_Nota = @NoNota")
        ' A NULL register on either side makes <> unknown, so that pair is not reported.
        sql.AppendLine("         And Recebimento.Cd_Caixa <> NotaSaida.Cd_Caixa")
        ' Grouping collapses receipts from the same register into one row. For example, receipts
        ' at registers 2, 2 and 3 against an invoice on register 1 give two rows.
        sql.AppendLine("GROUP BY NotaSaida.No_Nota,")
        sql.AppendLine("         NotaSaida.Cd_Caixa,")
        sql.AppendLine("         Recebimento.Cd_Caixa")
        sql.AppendLine("ORDER BY 1")

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns one row per item of the invoice that sells a pump product but has no fueling code.
    ''' The query is limited to NFe statuses 0, 1 and 4, and no ORDER BY is applied.
    ''' </summary>
    Friend Shared Function _VerificaSeExisteVendaDeAbastecimentoSemCdAbastecimentoNoItemNotaSaidaSQL(CdPessoaUsuaria As Int32, CdTipoNF As Int32, NoNota As Int32) As String

        'Verifica se existe relação de venda com produto de bomba porém sem código de abastecimento
        Dim sql As New StringBuilder

        sql.AppendLine("-- Identifica venda de abastecimento que não existe o código do bastecimento no ItemNotaSaida")
        sql.AppendLine("Select  ItemNotaSaida.No_Nota,")
        sql.AppendLine("        ItemNotaSaida.Cd_Produto,")
        sql.AppendLine("        ItemNotaSaida.No_Item")
        sql.AppendLine("From    ItemNotaSaida")
        sql.AppendLine("        INNER JOIN NotaSaida On NotaSaida.Cd_PessoaUsuaria =ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                   And NotaSaida.Cd_TipoNF  = ItemNotaSaida.Cd_TipoNF")
        sql.AppendLine("                   And NotaSaida.No_Nota = ItemNotaSaida.No_Nota")
        sql.AppendLine("       INNER JOIN Produto On Produto.Cd_PessoaUsuaria =ItemNotaSaida.Cd_PessoaUsuaria")
        sql.AppendLine("                  And Produto.Cd_Produto = ItemNotaSaida.Cd_Produto")
        sql.AppendLine("Where  ItemNotaSaida.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sql.AppendLine("       And ItemNotaSaida.Cd_TipoNF = @CdTipoNF")
        sql.AppendLine("       And ItemNotaSaida.No_Nota = @NoNota")
        ' Items are checked only while the invoice's NFe status is one of these three values; any
        ' other status returns nothing.
        sql.AppendLine("       And NotaSaida.No_StatusNFe IN (0,1,4)")
        sql.AppendLine("       And ItemNotaSaida.Cd_Abastecimento Is NULL")
        sql.AppendLine("       And Produto.Fl_VendBomba = 1")

        Return sql.ToString

    End Function

#End Region 'verificar caixa nota fiscal de venda

End Class
