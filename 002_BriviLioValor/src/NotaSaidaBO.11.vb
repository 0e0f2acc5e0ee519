' Loads the payment forms of one outgoing invoice and works out its billing and due dates.
' _obterFormaDePagamento turns each row the data layer returns for a user, invoice type and number
' into a FormaDePagamentoVO. _encontrarDataFaturamentoEVencimento returns nothing; it writes its
' results into DtFaturamento and DtVencimento, using either a day-of-month rule ("D") or a
' day-of-week rule ("S"). _salvarXmlComErro writes an XML document to disk.
Partial Public Class NotaSaidaBO


#Region "IMPLEMENTAÇÂO DA REGRA DE NEGÓCIO"


    Private Function _obterFormaDePagamento(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of Comum.FormaDePagamentoVO)
        Dim NotaSaidaFormaDePagamentoDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        Dim reader As Common.DbDataReader = Nothing
        Dim ListaDeFormaDePagamento As New List(Of Comum.FormaDePagamentoVO)

        Try

            ' The reader opened here is closed in the Finally block, so it is released whether
            ' mapping succeeds or fails. A query with no rows gives an empty list.
            reader = NotaSaidaFormaDePagamentoDAL._ObterFormaDePagamento(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            While reader.Read()


                Dim nota As New Comum.FormaDePagamentoVO
                With nota

                    ' Each column is null-checked on its own: a null amount or code becomes 0 and
                    ' null text becomes String.Empty, so callers never receive DBNull.
                    If reader("Vl_Recebimento") IsNot DBNull.Value Then
                        .VlPagamento = CDec(reader("Vl_Recebimento"))
                    Else
                        .VlPagamento = CDec(0)
                    End If
                    If reader("Ds_Autorizacao") IsNot DBNull.Value Then
                        .DsAutorizacao = CStr(reader("Ds_Autorizacao"))
                    Else
                        .DsAutorizacao = String.Empty
                    End If
                    If reader("No_TipoBandeiraNfe") IsNot DBNull.Value Then
                        .NoTipoBandeiraNfe = CInt(reader("No_TipoBandeiraNfe"))
                    Else
                        .NoTipoBandeiraNfe = 0
                    End If
                    If reader("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = CInt(reader("Cd_AdministradoraCartao"))
                    Else
                        .CdAdministradoraCartao = 0
                    End If
                    If reader("No_FormaPagamentoNfe") IsNot DBNull.Value Then
                        .NoFormaPagamentoNfe = CInt(reader("No_FormaPagamentoNfe"))
                    Else
                        .NoFormaPagamentoNfe = 0
                    End If
                    If reader("No_TipoIntegracaoRecebimento") IsNot DBNull.Value Then
                        .NoTipoIntegracaoRecebimento = CInt(reader("No_TipoIntegracaoRecebimento"))
                    Else
                        .NoTipoIntegracaoRecebimento = 0
                    End If
                    If reader("Cd_CgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = CStr(reader("Cd_CgcCpf"))
                    Else
                        .CdCgcCpf = String.Empty
                    End If
                    If reader("Nm_TipoRecebimento") IsNot DBNull.Value Then
                        .NmTipoRecebimento = CStr(reader("Nm_TipoRecebimento"))
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If

                End With

                ListaDeFormaDePagamento.Add(nota)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try

        Return ListaDeFormaDePagamento

    End Function

    Private Sub _encontrarDataFaturamentoEVencimento(ByVal DtEmissao As Date,
                                    ByVal NoUltimoDiaPeriodo As Integer,
                                    ByVal NoDiaFaturamento As Integer,
                                    ByVal TpFechamento As String,
                                    ByVal NoDiaVencimento As Integer,
                                    ByVal NoTipoFaturamento As Integer)

        ' Cursor for the end of the closing period, starting on the emission date itself. If
        ' TpFechamento is neither "D" nor "S", both branches are skipped and DtFaturamento and
        ' DtVencimento keep their previous values.
        Dim dtAssistenteDaultimaVenda As Date = DtEmissao
        Dim CurrentMonth As Byte

        'Encontrar data de faturamento da última venda
        If TpFechamento = "D" Then

            ' Monthly rule: walk forward while the day is within NoUltimoDiaPeriodo and still in
            ' the emission month, then step back one day. Example: emission 10 March with limit 15
            ' reaches 16 March and settles on 15 March; with limit 31 it reaches 1 April and
            ' settles on 31 March. If the emission day is already past the limit, the first check
            ' fails and the cursor lands on the day before emission.
            CurrentMonth = Month(DtEmissao)
            Do

                If Microsoft.VisualBasic.DateAndTime.Day(dtAssistenteDaultimaVenda) <= NoUltimoDiaPeriodo _
                    And Microsoft.VisualBasic.DateAndTime.Month(dtAssistenteDaultimaVenda) = CurrentMonth Then
                    dtAssistenteDaultimaVenda = dtAssistenteDaultimaVenda.AddDays(+1)
                Else
                    dtAssistenteDaultimaVenda = dtAssistenteDaultimaVenda.AddDays(-1)
                    Exit Do
                End If

            Loop

            ' Billing starts the day after the period end and uses the same walk-then-step-back
            ' pattern up to NoDiaFaturamento. Example: start 16 March with billing day 20 gives 20
            ' March; with billing day 5 the first check fails and the result is 15 March.
            DtFaturamento = dtAssistenteDaultimaVenda.AddDays(+1)

            CurrentMonth = Month(DtFaturamento)
            Do

                If Microsoft.VisualBasic.DateAndTime.Day(DtFaturamento) <= NoDiaFaturamento _
                    And Microsoft.VisualBasic.DateAndTime.Month(DtFaturamento) = CurrentMonth Then
                    DtFaturamento = Date.Parse(CStr(DtFaturamento.AddDays(+1)))
                Else
                    DtFaturamento = Date.Parse(CStr(DtFaturamento.AddDays(-1)))
                    Exit Do
                End If

            Loop

            DtVencimento = DtFaturamento

            ' Advance from the billing date until the day equals NoDiaVencimento. A due day not
            ' after the billing day rolls into the next month: billing 20 March with due day 10
            ' gives 10 April. A later due day stays in the billing month. If that month is too
            ' short, leaving it causes a one-day step back: billing 20 April with due day 31 gives
            ' 30 April.
            Do Until Microsoft.VisualBasic.DateAndTime.Day(DtVencimento) = NoDiaVencimento

                If NoDiaVencimento <= Microsoft.VisualBasic.DateAndTime.Day(DtFaturamento) _
                    Or Microsoft.VisualBasic.DateAndTime.Month(DtFaturamento) = Microsoft.VisualBasic.DateAndTime.Month(DtVencimento) Then
                    DtVencimento = DtVencimento.AddDays(+1)
                Else
                    DtVencimento = Date.Parse(CStr(DtVencimento.AddDays(-1)))
                    Exit Do
                End If

            Loop


        ElseIf TpFechamento = "S" Then

            ' Weekly rule: Weekday counts Sunday as 1 through Saturday as 7, so NoUltimoDiaPeriodo
            ' must be 1 to 7; no other value ever matches and the loop does not end. The emission
            ' date itself counts, so an emission on the closing weekday ends the period that day.
            Do
                'Enquanto o Número do dia da semana 1 é Domingo e 7 é Sábado for diferente o definido pelo usuário
                If Microsoft.VisualBasic.DateAndTime.Weekday(dtAssistenteDaultimaVenda,
                                                             FirstDayOfWeek.Sunday) = NoUltimoDiaPeriodo Then

                    Exit Do
                Else
                    dtAssistenteDaultimaVenda = dtAssistenteDaultimaVenda.AddDays(1)
                End If

            Loop

            ' Billing is the first NoDiaFaturamento weekday strictly after the period end; this
            ' value must also be 1 to 7.
            DtFaturamento = dtAssistenteDaultimaVenda.AddDays(+1)


            Do

                If Microsoft.VisualBasic.DateAndTime.Weekday(DtFaturamento,
                                                             FirstDayOfWeek.Sunday) = NoDiaFaturamento Then

                    Exit Do
                Else
                    DtFaturamento = DtFaturamento.AddDays(1)
                End If

            Loop

            DtVencimento = DtFaturamento

            ' Here NoDiaVencimento is a number of days added, not a day of the month. Example:
            ' emission Wednesday, period end Saturday (7), billing Monday (2) and due value 10
            ' give the Thursday ten days after that Monday.
            DtVencimento = DtVencimento.AddDays(NoDiaVencimento)

        End If

    End Sub

    Private Sub _salvarXmlComErro(ByVal path As String, ByVal Xml As System.Xml.Linq.XDocument)
        ' WriteAllText creates the file or overwrites an existing one. XDocument.ToString writes
        ' the XML without its declaration.
        System.IO.File.WriteAllText(path, Xml.ToString)
    End Sub


#End Region

End Class
