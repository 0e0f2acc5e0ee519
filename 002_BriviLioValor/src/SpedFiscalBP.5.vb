' Builds the C100 invoice-header lines of block C, plus the child records that hang under each
' invoice, and appends them to a shared StringBuilder. Header rows for the period come from one
' data-layer reader. Each row is mapped into a RegistroC100VO with database nulls replaced by
' defaults, and the whole result set is buffered in a list before that reader is closed. A second
' pass then handles each buffered invoice. It queries that invoice's ICMS totals, writes its
' pipe-delimited line, and calls the other _geraRegistro methods for C110, C113, C114, C140, C170,
' C185, C190, C195 and C197, depending on operation, situation and model. The class counters
' QtLinhasBlocoC, QtRegistroC100 and QtRegistroC110 are incremented here alongside the lines they
' count.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Partial Public Class SpedFiscalBP

#Region "Registro C100 - Notas fiscais (código 01), 1B, 04 e 55"

    ''' <summary>
    ''' Appends one C100 line per invoice to ConteudoArquivoStringBuilder, each followed by its
    ''' child records. DtInicio, DtFinal and NoTipoSped select the invoices and are passed on to
    ''' child generators. IcGerarRegistroC170 and NoLeiaute decide whether C170 is written when
    ''' NoOperacao = 1. A non-null DtInventarioApuracaoST enables C185 for model "65".
    ''' </summary>
    Private Sub _geraRegistroC100(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, _
                                 ByVal IcGerarRegistroC170 As Boolean,
                                 ByRef NoLeiaute As Integer, _
                                 ByRef DtInventarioApuracaoST As DateTime?, _
                                 ByVal DtInicio As Date, _
                                 ByVal DtFinal As Date,
                                 ByRef NoTipoSped As Integer)
        ' Both readers used below come from this data-layer object, obtained from the factory on
        ' every call.
        Dim _spedFiscalDal As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        ' Both readers are declared outside the Try so the Finally block can close whichever one
        ' is still open when an exception escapes.
        Dim drC100 As DbDataReader = Nothing
        Dim drICMS As DbDataReader = Nothing
        ' Holds every mapped header row so the header reader can be closed before any per-invoice
        ' query or child generator runs.
        Dim _lstRegistroC100VOCollection As New List(Of RegistroC100VO)
        ' One instance is reused for every invoice; each iteration overwrites both of its fields
        ' before they are written, so no ICMS value carries over from the previous invoice.
        Dim _ICMSNormalVO As New ICMSNormalVO
        ' Tracks the invoice currently being processed, so the rethrown error message can name it;
        ' it is set while reading rows and again for each buffered item.
        Dim NoNotaFiscalLog As Integer

        Try
            ' Returns the invoice headers for the user company, period and SPED type; the column
            ' names read below must exist in this result set.
            drC100 = _spedFiscalDal._registroSpedC100(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal, NoTipoSped)
            Dim sRegistroC100 As RegistroC100VO
            Dim sLinhaRegistroC100 As String

            ' Each row becomes a new VO; every column is checked for DBNull and replaced by 0,
            ' 0.0, an empty string or Nothing, so the formatting pass never meets a database null.
            While drC100.Read
                sRegistroC100 = New RegistroC100VO

                With sRegistroC100
                    If Not drC100.Item("NoOperacao") Is DBNull.Value Then
                        .NoOperacao = drC100.Item("NoOperacao")
                    Else
                        .NoOperacao = 0
                    End If

                    If Not drC100.Item("CdOperacao") Is DBNull.Value Then
                        .CdOperacao = drC100.Item("CdOperacao")
                    Else
                        .CdOperacao = 0
                    End If

                    If Not drC100.Item("NoEmitente") Is DBNull.Value Then
                        .NoEmitente = drC100.Item("NoEmitente")
                    Else
                        .NoEmitente = 0
                    End If

                    If Not drC100.Item("NoSituacao") Is DBNull.Value Then
                        .NoSituacao = drC100.Item("NoSituacao")
                    Else
                        .NoSituacao = 0
                    End If

                    If Not drC100.Item("CdPessoa") Is DBNull.Value Then
                        .CdPessoa = drC100.Item("CdPessoa")
                    Else
                        .CdPessoa = 0
                    End If

                    If Not drC100.Item("DsModeloNF") Is DBNull.Value Then
                        .DsModeloNF = drC100.Item("DsModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If

                    If Not drC100.Item("DsChaveNfe") Is DBNull.Value Then
                        .DsChaveNfe = drC100.Item("DsChaveNfe")
                    Else
                        .DsChaveNfe = String.Empty
                    End If

                    If Not drC100.Item("DsSerie") Is DBNull.Value Then
                        .DsSerie = drC100.Item("DsSerie")
                    Else
                        .DsSerie = String.Empty
                    End If

                    If Not drC100.Item("NoNotaFiscal") Is DBNull.Value Then
                        .NoNotaFiscal = drC100.Item("NoNotaFiscal")
                        ' Recorded while mapping so that a failure on a later column of the same
                        ' row reports this invoice number.
                        NoNotaFiscalLog = CInt(drC100.Item("NoNotaFiscal"))
                    Else
                        .NoNotaFiscal = 0
                    End If

                    If Not drC100.Item("DtEmissao") Is DBNull.Value Then
                        .DtEmissao = drC100.Item("DtEmissao")
                    Else
                        .DtEmissao = Nothing
                    End If

                    If Not drC100.Item("DtEntradaOuSaida") Is DBNull.Value Then
                        .DtEntradaOuSaida = drC100.Item("DtEntradaOuSaida")
                    Else
                        .DtEntradaOuSaida = Nothing
                    End If

                    If Not drC100.Item("VlNotaFiscal") Is DBNull.Value Then
                        .VlNotaFiscal = drC100.Item("VlNotaFiscal")
                    Else
                        .VlNotaFiscal = 0.0
                    End If

                    If Not drC100.Item("VlDesconto") Is DBNull.Value Then
                        .VlDesconto = drC100.Item("VlDesconto")
                    Else
                        .VlDesconto = 0.0
                    End If

                    If Not drC100.Item("DtPrimeiroVencimento") Is DBNull.Value Then
                        .DtPrimeiroVencimento = drC100.Item("DtPrimeiroVencimento")
                    Else
                        .DtPrimeiroVencimento = Nothing
                    End If

                    If Not drC100.Item("VlAbatimento") Is DBNull.Value Then
                        .VlAbatimento = drC100.Item("VlAbatimento")
                    Else
                        .VlAbatimento = 0.0
                    End If

                    If Not drC100.Item("VlMercadoria") Is DBNull.Value Then
                        .VlMercadoria = drC100.Item("VlMercadoria")
                    Else
                        .VlMercadoria = 0.0
                    End If

                    If Not drC100.Item("NoCobrancaFrete") Is DBNull.Value Then
                        .NoCobrancaFrete = drC100.Item("NoCobrancaFrete")
                    Else
                        .NoCobrancaFrete = 0
                    End If

                    If Not drC100.Item("VlFrete") Is DBNull.Value Then
                        .VlFrete = drC100.Item("VlFrete")
                    Else
                        .VlFrete = 0.0
                    End If

                    If Not drC100.Item("VlSeguro") Is DBNull.Value Then
                        .VlSeguro = drC100.Item("VlSeguro")
                    Else
                        .VlSeguro = 0.0
                    End If

                    If Not drC100.Item("VlOutrasDespesas") Is DBNull.Value Then
                        .VlOutrasDespesas = drC100.Item("VlOutrasDespesas")
                    Else
                        .VlOutrasDespesas = 0.0
                    End If

                    If Not drC100.Item("VlPis") Is DBNull.Value Then
                        .VlPis = drC100.Item("VlPis")
                    Else
                        .VlPis = 0.0
                    End If

                    If Not drC100.Item("VlCofins") Is DBNull.Value Then
                        .VlCofins = drC100.Item("VlCofins")
                    Else
                        .VlCofins = 0.0
                    End If

                    If Not drC100.Item("VlPisST") Is DBNull.Value Then
                        .VlPisST = drC100.Item("VlPisST")
                    Else
                        .VlPisST = 0.0
                    End If

                    If Not drC100.Item("VlCofinsST") Is DBNull.Value Then
                        .VlCofinsST = drC100.Item("VlCofinsST")
                    Else
                        .VlCofinsST = 0.0
                    End If
                    If Not drC100.Item("NmIdCliente") Is DBNull.Value Then
                        .NmIdCliente = drC100.Item("NmIdCliente")
                    Else
                        .NmIdCliente = String.Empty
                    End If
                    If Not drC100.Item("NmObservacao") Is DBNull.Value Then
                        ' Carriage-return/line-feed pairs and tabs are removed and the text
                        ' trimmed, because the value is later written inside a single output line.
                        .NmObservacao = Trim(CStr(drC100.Item("NmObservacao")).Replace(vbCrLf, "").Replace(vbTab, ""))
                    Else
                        .NmObservacao = String.Empty
                    End If
                    If Not drC100.Item("VlBaseCalculoDiferencaAliquotaICMS") Is DBNull.Value Then
                        .VlBaseCalculoDiferencaAliquotaICMS = drC100.Item("VlBaseCalculoDiferencaAliquotaICMS")
                    Else
                        .VlBaseCalculoDiferencaAliquotaICMS = 0.0
                    End If
                    If Not drC100.Item("CdSequencialNota") Is DBNull.Value Then
                        .CdSequencialNota = drC100.Item("CdSequencialNota")
                    Else
                        .CdSequencialNota = 0
                    End If
                    If Not drC100.Item("CdContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = drC100.Item("CdContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Not drC100.Item("DtVencimento") Is DBNull.Value Then
                        .DtVencimento = drC100.Item("DtVencimento")
                    Else
                        .DtVencimento = Nothing
                    End If
                    If Not drC100.Item("DsMesAnoReferencia") Is DBNull.Value Then
                        .DsMesAnoReferencia = drC100.Item("DsMesAnoReferencia")
                    Else
                        .DsMesAnoReferencia = String.Empty
                    End If
                End With

                ' Rows are only buffered here; nothing is written to the file until the reader has
                ' been fully consumed.
                _lstRegistroC100VOCollection.Add(sRegistroC100)
            End While

            ' Closing the header reader here means that, during the loop below, the only reader
            ' this method opens is the per-invoice ICMS one.
            If Not drC100 Is Nothing Then
                drC100.Close()
            End If

            ' Second pass: one C100 line, then its children, per buffered invoice, in the order
            ' the header query returned them.
            For Each item In _lstRegistroC100VOCollection
                ' Refreshes the number reported by the Catch block so an error in this iteration
                ' names this invoice.
                NoNotaFiscalLog = item.NoNotaFiscal

                ' Progress notification for the caller, showing the emission date in dd/MM/yyyy
                ' form.
                RaiseEvent AndamentoDetalheRegistro("Incluindo registro C100: Notas fiscais emitidas " & item.DtEmissao.ToString("dd/MM/yyyy"))

                ' ICMS base and value are fetched per invoice by operation and sequential key;
                ' only the first row of the result is read.
                drICMS = _spedFiscalDal._ICMSNormal(BDados, Contexto.CdPessoaUsuaria, item.NoOperacao, item.CdSequencialNota)
                drICMS.Read()

                If Not drICMS.Item("VlBaseCalculoIcms") Is DBNull.Value Then
                    _ICMSNormalVO.VlBaseCalculoIcms = drICMS.Item("VlBaseCalculoIcms")
                Else
                    _ICMSNormalVO.VlBaseCalculoIcms = 0.0
                End If

                If Not drICMS.Item("VlIcms") Is DBNull.Value Then
                    _ICMSNormalVO.VlIcms = drICMS.Item("VlIcms")
                Else
                    _ICMSNormalVO.VlIcms = 0.0
                End If

                ' The ICMS reader is closed before any child generator is called, so at most one
                ' reader from this method is open at a time.
                If Not drICMS Is Nothing Then
                    drICMS.Close()
                End If

                ' Each field is appended followed by "|", and the line starts with "|", so the
                ' finished line reads like "|C100|<operation>|<emitter>|…|" with delimiters at
                ' both ends.
                sLinhaRegistroC100 = String.Empty

                sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                sLinhaRegistroC100 = sLinhaRegistroC100 & "C100" & "|"
                sLinhaRegistroC100 = sLinhaRegistroC100 & item.NoOperacao.ToString & "|"

                sLinhaRegistroC100 = sLinhaRegistroC100 & item.NoEmitente.ToString & "|"
                ' The participant code is filled only for situations 0 and 8 and only when the
                ' model is not "65"; otherwise the field is empty, e.g. a model 65 invoice in
                ' situation 0 writes "||" here.
                If item.NoSituacao = 0 OrElse item.NoSituacao = 8 Then
                    If Not item.CdPessoa.ToString Is DBNull.Value Then
                        If item.DsModeloNF <> "65" Then
                            sLinhaRegistroC100 = sLinhaRegistroC100 & item.CdPessoa.ToString & "|"
                        Else
                            sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                        End If
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                Dim DsModeloNF As String
                If item.DsModeloNF Is DBNull.Value Then
                    DsModeloNF = Format("", "00").PadLeft(2, "0") & "|"
                    sLinhaRegistroC100 = sLinhaRegistroC100 & DsModeloNF
                Else
                    ' Model codes are left-padded to two characters: "1" becomes "01", while "55"
                    ' and "1A" are unchanged.
                    DsModeloNF = item.DsModeloNF.ToString.PadLeft(2, "0")
                    sLinhaRegistroC100 = sLinhaRegistroC100 & DsModeloNF & "|"
                End If

                ' The situation is formatted with "00", so 8 becomes "08"; the PadRight has no
                ' effect on a two-character result.
                sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.NoSituacao, "00").PadRight(2, "0") & "|"
                ' In Visual Basic, comparing a string with Nothing treats Nothing as "", so an
                ' empty key takes the Else branch. With a key, the series is characters 23 to 25
                ' of the trimmed key (Mid is 1-based); without one, it is the trimmed DsSerie
                ' column.
                If item.DsChaveNfe <> Nothing Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Mid(Trim(item.DsChaveNfe), 23, 3) & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Trim(item.DsSerie) & "|"
                End If
                ' Equals item.NoNotaFiscal, since NoNotaFiscalLog was set from it at the top of
                ' this iteration.
                sLinhaRegistroC100 = sLinhaRegistroC100 & NoNotaFiscalLog & "|"

                ' The access key is written for situations 0, 2, 4 and 8 and left empty for every
                ' other situation.
                If item.NoSituacao = 0 OrElse item.NoSituacao = 2 OrElse item.NoSituacao = 8 OrElse item.NoSituacao = 4 Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & item.DsChaveNfe.ToString.Trim & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' Emission and entry/exit dates are written as ddMMyyyy only for situations 0 and
                ' 8; other situations get empty fields.
                If item.NoSituacao = 0 OrElse item.NoSituacao = 8 Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.DtEmissao, "ddMMyyyy") & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If item.NoSituacao = 0 OrElse item.NoSituacao = 8 Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.DtEntradaOuSaida, "ddMMyyyy") & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' From here on, most value fields are filled only for situation 0, or for
                ' situation 8 when the company flag IcExportarItemNfeModelo55DeFaturamentoParaSped
                ' is on. Otherwise they are left empty. When NoOperacao is not 1, the discount is
                ' added back to the document value, e.g. 900.00 + 100.00 is written as "1000.00".
                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    If item.NoOperacao = 1 Then
                        'Tratativa do deduzido. Caso seja nota de entrada, não é para deduzir o desconto.
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlNotaFiscal, "########0.00") & "|"
                    Else
                        ' The "########0.00" mask gives at least one integer digit, exactly two
                        ' decimals and no grouping; Format takes the decimal separator from the
                        ' current culture.
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlNotaFiscal + item.VlDesconto, "########0.00") & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    ' Writes "1" when the emission date precedes the first due date and "0"
                    ' otherwise.
                    If item.DtEmissao < item.DtPrimeiroVencimento.ToString Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "1|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "0|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' The discount field stays empty when NoOperacao = 1. This matches the document
                ' value above, which has the discount added back only for other operations.
                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    If item.NoOperacao = 1 Then
                        'Tratativa do deduzido. Caso seja nota de entrada, não é para deduzir o desconto.
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlDesconto, "########0.00") & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlAbatimento, "########0.00") & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' When NoOperacao is 0, the goods-value field repeats VlNotaFiscal; for other
                ' operations it uses VlMercadoria.
                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    If NoTipoSped = NoTipoSped And item.NoOperacao.ToString = 0 Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlNotaFiscal, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlMercadoria, "########0.00") & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' Freight indicator as stored, followed by the freight, insurance and
                ' other-expense amounts under the same situation rule.
                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & item.NoCobrancaFrete.ToString & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlFrete, "########0.00") & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlSeguro, "########0.00") & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlOutrasDespesas, "########0.00") & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' The ICMS base and ICMS value come from the per-invoice query above; when the
                ' situation rule fails, both fields are written empty so the field count stays the
                ' same.
                If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(_ICMSNormalVO.VlBaseCalculoIcms, "########0.00") & "|"
                    sLinhaRegistroC100 = sLinhaRegistroC100 & Format(_ICMSNormalVO.VlIcms, "########0.00") & "|"
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' This field and the next two are always "0.00" for non-"65" invoices that pass
                ' the situation rule, and empty otherwise; they do not read any invoice data.
                If Not item.DsModeloNF = "65" Then
                    If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(0, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If Not item.DsModeloNF = "65" Then
                    If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(0, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If Not item.DsModeloNF = "65" Then
                    If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(0, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If


                ' The PIS field is empty for model "65" and for situations 2, 4 and 5. Otherwise
                ' it holds VlPis when positive and the situation rule passes, or a literal "0,00".
                ' For example, model 55 in situation 0 with VlPis 12.5 gives "12.50", while
                ' situation 3 gives "0,00".
                If Not (item.DsModeloNF <> "65" AndAlso item.NoSituacao <> 2 AndAlso item.NoSituacao <> 5) OrElse item.NoSituacao = 4 Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                Else

                    If item.VlPis > 0 AndAlso (item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped)) Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlPis, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "0,00|"
                    End If
                End If

                ' COFINS follows exactly the same three-way choice as PIS above: empty, the
                ' formatted value, or the literal "0,00".
                If Not (item.DsModeloNF <> "65" AndAlso item.NoSituacao <> 2 AndAlso item.NoSituacao <> 5) OrElse item.NoSituacao = 4 Then
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                Else
                    If item.VlCofins > 0 AndAlso (item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped)) Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlCofins, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "0,00|"
                    End If
                End If

                ' PIS-ST and the following COFINS-ST are empty for model "65"; otherwise they
                ' follow the usual situation rule.
                If Not item.DsModeloNF = "65" Then
                    If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlPisST, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                If Not item.DsModeloNF = "65" Then
                    If item.NoSituacao = 0 OrElse (item.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped) Then
                        sLinhaRegistroC100 = sLinhaRegistroC100 & Format(item.VlCofinsST, "########0.00") & "|"
                    Else
                        sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                    End If
                Else
                    sLinhaRegistroC100 = sLinhaRegistroC100 & "|"
                End If

                ' The block line counter and the C100 counter are incremented once per header
                ' line; child lines written below update QtLinhasBlocoC themselves or inside their
                ' own generators.
                QtLinhasBlocoC += 1
                QtRegistroC100 += 1
                ConteudoArquivoStringBuilder.AppendLine(sLinhaRegistroC100)

                ' Child records are chosen separately for NoOperacao = 1 and for every other
                ' operation; in both branches nothing is emitted for situations other than 0 and
                ' 8.
                If item.NoOperacao = 1 Then
                    If item.NoSituacao = 8 OrElse item.NoSituacao = 0 Then
                        If item.DsModeloNF = "55" Then
                            ' For model "55", a C110 line with code "01" carrying NmIdCliente is
                            ' written only when that column is not empty, and only then are C113
                            ' and C114 generated for the invoice.
                            If item.NmIdCliente <> String.Empty Then
                                sLinhaRegistroC100 = String.Empty

                                sLinhaRegistroC100 = sLinhaRegistroC100 & "|" & "C110" & "|"
                                sLinhaRegistroC100 = sLinhaRegistroC100 & "01" & "|"
                                sLinhaRegistroC100 = sLinhaRegistroC100 & Trim(item.NmIdCliente.ToString) & "|"

                                ConteudoArquivoStringBuilder.AppendLine(sLinhaRegistroC100)
                                QtLinhasBlocoC += 1
                                QtRegistroC110 += 1

                                _geraRegistroC113(ConteudoArquivoStringBuilder, item.NoNotaFiscal, item.CdPessoa)
                                _geraRegistroC114(ConteudoArquivoStringBuilder, DtInicio, DtFinal, item.CdSequencialNota)
                            End If

                            ' A second C110 line, with code "02", carries the cleaned observation
                            ' text whenever it is not empty; it does not depend on NmIdCliente.
                            If item.NmObservacao <> String.Empty Then
                                sLinhaRegistroC100 = String.Empty

                                sLinhaRegistroC100 = sLinhaRegistroC100 & "|" & "C110" & "|"
                                sLinhaRegistroC100 = sLinhaRegistroC100 & "02" & "|"
                                sLinhaRegistroC100 = sLinhaRegistroC100 & Trim(item.NmObservacao) & "|"

                                ConteudoArquivoStringBuilder.AppendLine(sLinhaRegistroC100)
                                QtLinhasBlocoC += 1
                                QtRegistroC110 += 1
                            End If
                        End If

                        ' In this branch, item lines are produced when the caller asks for C170 or
                        ' when NoLeiaute is below 12.
                        If IcGerarRegistroC170 OrElse NoLeiaute < 12 Then
                            _geraRegistroC170(ConteudoArquivoStringBuilder, NoLeiaute, DtInventarioApuracaoST, item.NoSituacao, item.NoOperacao, item.CdSequencialNota, NoTipoSped)
                        End If

                        ' C185 is generated only for model "65" invoices in situation 0 or 8 and
                        ' only when an inventory/ST date was supplied. A DtFinal in year 2020 or
                        ' earlier uses the older generator; year 2021 or later uses the current
                        ' one.
                        If DtInventarioApuracaoST IsNot Nothing AndAlso item.DsModeloNF = "65" AndAlso (item.NoSituacao = 0 OrElse item.NoSituacao = 8) Then
                            If DtFinal.Year <= 2020 Then
                                _geraRegistroC185Ate2020(ConteudoArquivoStringBuilder, item.CdSequencialNota)
                            Else
                                _geraRegistroC185(ConteudoArquivoStringBuilder, item.CdSequencialNota)
                            End If
                        End If

                        ' C190 is written for every invoice that reaches this point, after its
                        ' C170 and C185 lines.
                        _geraRegistroC190(ConteudoArquivoStringBuilder, item.CdSequencialNota, item.NoOperacao, item.NoSituacao)

                        ' CdOperacao 97 with NoEmitente 0 adds the C195 and C197 pair. It uses
                        ' `And`, which evaluates both sides.
                        If item.CdOperacao = 97 And item.NoEmitente = 0 Then
                            _geraRegistroC195(ConteudoArquivoStringBuilder, item.CdOperacao, item.VlBaseCalculoDiferencaAliquotaICMS, item.DsMesAnoReferencia)
                            _geraRegistroC197(ConteudoArquivoStringBuilder, item.CdOperacao, DtInicio, DtFinal, item.CdSequencialNota)
                        End If
                    End If

                Else
                    ' For every operation other than 1, model "1" and "1A" invoices get C140
                    ' first. Models "55", "1" and "1A" always get C170 here, regardless of
                    ' IcGerarRegistroC170 or NoLeiaute.
                    If item.NoSituacao = 0 OrElse item.NoSituacao = 8 Then
                        If item.DsModeloNF = "55" OrElse item.DsModeloNF = "1" OrElse item.DsModeloNF = "1A" Then
                            If item.DsModeloNF = "1" OrElse item.DsModeloNF = "1A" Then
                                _geraRegistroC140(ConteudoArquivoStringBuilder, item.CdSequencialNota)
                            End If
                            _geraRegistroC170(ConteudoArquivoStringBuilder, NoLeiaute, DtInventarioApuracaoST, item.NoSituacao, item.NoOperacao, item.CdSequencialNota, NoTipoSped)
                        End If

                        _geraRegistroC190(ConteudoArquivoStringBuilder, item.CdSequencialNota, item.NoOperacao, item.NoSituacao)

                        ' `And` binds tighter than `OrElse`, so this reads as
                        ' VlBaseCalculoDiferencaAliquotaICMS > 0 OrElse (DsMesAnoReferencia not
                        ' empty And NoEmitente = 0). A positive base alone is enough to emit C195
                        ' and C197.
                        If item.VlBaseCalculoDiferencaAliquotaICMS > 0 OrElse item.DsMesAnoReferencia <> String.Empty And item.NoEmitente = 0 Then
                            _geraRegistroC195(ConteudoArquivoStringBuilder, item.CdOperacao, item.VlBaseCalculoDiferencaAliquotaICMS, item.DsMesAnoReferencia)
                            _geraRegistroC197(ConteudoArquivoStringBuilder, item.CdOperacao, DtInicio, DtFinal, item.CdSequencialNota)
                        End If

                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure is rethrown as a new exception whose message names the last invoice
            ' number seen. Only the original message text is carried over, not the original
            ' exception object.
            Throw New Exception("Houve erro ao gerar os registros C100 (Notas fiscais); Nota número " & NoNotaFiscalLog & ". " & ex.Message)
        Finally
            ' Runs on success and failure alike; on the normal path both readers were already
            ' closed inside the Try, so these calls close them again.
            If Not drC100 Is Nothing Then
                drC100.Close()
            End If
            If Not drICMS Is Nothing Then
                drICMS.Close()
            End If
        End Try
    End Sub

#End Region
End Class
