' Builds the C100 lines of the COFINS SPED block C, one per invoice, and appends them to a
' caller's StringBuilder. Each line is followed by its C110 note lines and by item lines from
' _geraRegistroC170 or _geraRegistroC175. The invoice query is read fully into a list and its
' reader is closed before any other query runs. Then, for each invoice, a second query supplies
' the ICMS base and value, and the line is assembled field by field. Class-level counters go up
' with every line written, so the block totals stay consistent with the text.
Imports System.Text
Imports BriviLio.Valor.Comum
Imports System.Transactions

Partial Public Class SpedCofinsBP

#Region "Atributos"

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Writes the C100 lines for one company and period, and under each one its notes and items.
    ''' The builder is shared with the other block C generators, so lines land in the order they are
    ''' called. NoSituacao decides how many fields are filled: 0 fills all of them, 8 fills only the
    ''' identification and dates, and any other value leaves those fields blank.
    ''' </summary>
    Private Sub _geraRegistroC100(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal NoTipoSped As Integer,
                                  ByVal DtInicio As Date,
                                  ByVal DtFinal As Date)

        ' Both readers start as Nothing so the Finally block can tell whether each one was ever
        ' opened before it tries to close it.
        Dim _spedCOFINSDAL = FabricaDeDados.FabricarSpedCofinsDAL, _
            DbDataReader As System.Data.Common.DbDataReader = Nothing, _
            DbDataReaderIcms As System.Data.Common.DbDataReader = Nothing
        ' Holds every invoice row in memory, so the first reader can be closed before the
        ' per-invoice ICMS queries start.
        Dim ListaRegistroC100CofinsVO As New List(Of RegistroC100CofinsVO)
        ' One instance is reused for every invoice. Its two values are overwritten by each ICMS
        ' read before they are formatted, so nothing carries over from one invoice to the next.
        Dim ICMSNormalVO As New ICMSNormalVO
        Dim Conteudo As String

        Try
            'O registro C100 armazena os dados de identificação e informações fiscais das notas fiscais 
            'modelos 01 (Nota Fiscal – Mod. 01 (NF), modelº 1A (Nota Fiscal Avulsa – Mode. 1A), 02 (Nota 
            'Fiscal de Venda a Consumidor), 06 (Nota Fiscal/Conta de Energia Elétrica) e 29 (Nota Fiscal de 
            'Serviço de Comunicação e 22 (Nota Fiscal de Serviço de Transporte), quer sejam de emissão própria ou 
            'de terceiro, por estabelecimento da pessoa jurídica.            
            DbDataReader = _spedCOFINSDAL._registroSpedC100(BDados, _
                                                             CdPessoaUsuaria, _
                                                             DtInicio, _
                                                             DtFinal, _
                                                             NoTipoSped)
            ' The With block covers both the reading loop and the later For Each. Inside the For
            ' Each, the inner With on DbDataReaderIcms takes over the member-access shorthand.
            With DbDataReader

                ' Copies each row into a new VO. Every DBNull column becomes a neutral value: 0
                ' for numbers and codes, String.Empty for text, Nothing for dates. A missing
                ' column therefore never stops the export, but it shows up as 0, 0.00 or an empty
                ' field in the output.
                Do While .Read = True
                    Dim RegistroC100CofinsVO As New RegistroC100CofinsVO
                    'NoOperacao
                    If Not .Item("NoOperacao") Is DBNull.Value Then
                        RegistroC100CofinsVO.NoOperacao = .Item("NoOperacao")
                    Else
                        RegistroC100CofinsVO.NoOperacao = 0
                    End If
                    'NoEmitente
                    If Not .Item("NoEmitente") Is DBNull.Value Then
                        RegistroC100CofinsVO.NoEmitente = .Item("NoEmitente")
                    Else
                        RegistroC100CofinsVO.NoEmitente = 0
                    End If
                    'NoSituacao
                    If Not .Item("NoSituacao") Is DBNull.Value Then
                        RegistroC100CofinsVO.NoSituacao = .Item("NoSituacao")
                    Else
                        RegistroC100CofinsVO.NoSituacao = 0
                    End If
                    'CdPessoa
                    If Not .Item("CdPessoa") Is DBNull.Value Then
                        RegistroC100CofinsVO.CdPessoa = .Item("CdPessoa")
                    Else
                        ' With an empty participant code, the output line later gets an empty
                        ' participant field even for situations 0 and 8.
                        RegistroC100CofinsVO.CdPessoa = String.Empty
                    End If
                    'DsModeloNF
                    If Not .Item("DsModeloNF") Is DBNull.Value Then
                        RegistroC100CofinsVO.DsModeloNF = .Item("DsModeloNF")
                    Else
                        RegistroC100CofinsVO.DsModeloNF = String.Empty
                    End If
                    'DsChaveNfe
                    If Not .Item("DsChaveNfe") Is DBNull.Value Then
                        RegistroC100CofinsVO.DsChaveNfe = .Item("DsChaveNfe")
                    Else
                        RegistroC100CofinsVO.DsChaveNfe = String.Empty
                    End If
                    'DsSerie
                    If Not .Item("DsSerie") Is DBNull.Value Then
                        RegistroC100CofinsVO.DsSerie = .Item("DsSerie")
                    Else
                        RegistroC100CofinsVO.DsSerie = String.Empty
                    End If
                    'NoNotaFiscal
                    If Not .Item("NoNotaFiscal") Is DBNull.Value Then
                        RegistroC100CofinsVO.NoNotaFiscal = .Item("NoNotaFiscal")
                    Else
                        RegistroC100CofinsVO.NoNotaFiscal = 0
                    End If
                    'DtEmissao
                    If Not .Item("DtEmissao") Is DBNull.Value Then
                        RegistroC100CofinsVO.DtEmissao = .Item("DtEmissao")
                    Else
                        ' A null date becomes Nothing. It is later formatted with ddMMyyyy for
                        ' situations 0 and 8, and it also feeds the payment-type comparison.
                        RegistroC100CofinsVO.DtEmissao = Nothing
                    End If
                    'DtEntradaOuSaida
                    If Not .Item("DtEntradaOuSaida") Is DBNull.Value Then
                        RegistroC100CofinsVO.DtEntradaOuSaida = .Item("DtEntradaOuSaida")
                    Else
                        RegistroC100CofinsVO.DtEntradaOuSaida = Nothing
                    End If
                    'VlNotaFiscal
                    If Not .Item("VlNotaFiscal") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlNotaFiscal = .Item("VlNotaFiscal")
                    Else
                        RegistroC100CofinsVO.VlNotaFiscal = 0
                    End If
                    'VlDesconto
                    If Not .Item("VlDesconto") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlDesconto = .Item("VlDesconto")
                    Else
                        RegistroC100CofinsVO.VlDesconto = 0
                    End If
                    'DtPrimeiroVencimento
                    If Not .Item("DtPrimeiroVencimento") Is DBNull.Value Then
                        RegistroC100CofinsVO.DtPrimeiroVencimento = .Item("DtPrimeiroVencimento")
                    Else
                        RegistroC100CofinsVO.DtPrimeiroVencimento = Nothing
                    End If
                    'VlAbatimento
                    If Not .Item("VlAbatimento") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlAbatimento = .Item("VlAbatimento")
                    Else
                        RegistroC100CofinsVO.VlAbatimento = 0
                    End If
                    'VlMercadoria
                    If Not .Item("VlMercadoria") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlMercadoria = .Item("VlMercadoria")
                    Else
                        RegistroC100CofinsVO.VlMercadoria = 0
                    End If
                    'NoCobrancaFrete
                    If Not .Item("NoCobrancaFrete") Is DBNull.Value Then
                        RegistroC100CofinsVO.NoCobrancaFrete = .Item("NoCobrancaFrete")
                    Else
                        RegistroC100CofinsVO.NoCobrancaFrete = 0
                    End If
                    'VlFrete
                    If Not .Item("VlFrete") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlFrete = .Item("VlFrete")
                    Else
                        RegistroC100CofinsVO.VlFrete = 0
                    End If
                    'VlSeguro
                    If Not .Item("VlSeguro") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlSeguro = .Item("VlSeguro")
                    Else
                        RegistroC100CofinsVO.VlSeguro = 0
                    End If
                    'VlOutrasDespesas
                    If Not .Item("VlOutrasDespesas") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlOutrasDespesas = .Item("VlOutrasDespesas")
                    Else
                        RegistroC100CofinsVO.VlOutrasDespesas = 0
                    End If
                    'VlPis
                    If Not .Item("VlPis") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlPis = .Item("VlPis")
                    Else
                        RegistroC100CofinsVO.VlPis = 0
                    End If
                    'VlCofins
                    If Not .Item("VlCofins") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlCofins = .Item("VlCofins")
                    Else
                        RegistroC100CofinsVO.VlCofins = 0
                    End If
                    'VlPisST
                    If Not .Item("VlPisST") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlPisST = .Item("VlPisST")
                    Else
                        RegistroC100CofinsVO.VlPisST = 0
                    End If
                    'VlCofinsST
                    If Not .Item("VlCofinsST") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlCofinsST = .Item("VlCofinsST")
                    Else
                        RegistroC100CofinsVO.VlCofinsST = 0
                    End If
                    'NmIdCliente
                    If Not .Item("NmIdCliente") Is DBNull.Value Then
                        RegistroC100CofinsVO.NmIdCliente = .Item("NmIdCliente")
                    Else
                        RegistroC100CofinsVO.NmIdCliente = String.Empty
                    End If
                    'NmObservacao
                    If Not .Item("NmObservacao") Is DBNull.Value Then
                        ' The observation is read into a String first and then stored; later it is
                        ' trimmed, cut to 200 characters and stripped of line breaks before it
                        ' becomes a C110 line.
                        Dim NmObservacao As String = .Item("NmObservacao")
                        RegistroC100CofinsVO.NmObservacao = NmObservacao
                    Else
                        RegistroC100CofinsVO.NmObservacao = String.Empty
                    End If


                    'VlBaseCalculoDiferencaAliquotaICMS
                    If Not .Item("VlBaseCalculoDiferencaAliquotaICMS") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlBaseCalculoDiferencaAliquotaICMS = .Item("VlBaseCalculoDiferencaAliquotaICMS")
                    Else
                        RegistroC100CofinsVO.VlBaseCalculoDiferencaAliquotaICMS = 0
                    End If
                    'CdSequencialNota
                    If Not .Item("CdSequencialNota") Is DBNull.Value Then
                        RegistroC100CofinsVO.CdSequencialNota = .Item("CdSequencialNota")
                    Else
                        RegistroC100CofinsVO.CdSequencialNota = 0
                    End If
                    'CdContaAReceber
                    If Not .Item("CdContaAReceber") Is DBNull.Value Then
                        RegistroC100CofinsVO.CdContaAReceber = .Item("CdContaAReceber")
                    Else
                        RegistroC100CofinsVO.CdContaAReceber = 0
                    End If
                    'DtVencimento
                    If Not .Item("DtVencimento") Is DBNull.Value Then
                        RegistroC100CofinsVO.DtVencimento = .Item("DtVencimento")
                    Else
                        RegistroC100CofinsVO.DtVencimento = Nothing
                    End If

                    'VlIPI'
                    If Not .Item("VlIPI") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlIPI = .Item("VlIPI")
                    Else
                        RegistroC100CofinsVO.VlIPI = 0
                    End If
                    'VlIcmsST'
                    If Not .Item("VlIcmsST") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlIcmsST = .Item("VlIcmsST")
                    Else
                        RegistroC100CofinsVO.VlIcmsST = 0
                    End If

                    'VlBaseCalculoIcmsSt'
                    If Not .Item("VlBaseCalculoIcmsSt") Is DBNull.Value Then
                        RegistroC100CofinsVO.VlBaseCalculoIcmsSt = .Item("VlBaseCalculoIcmsSt")
                    Else
                        RegistroC100CofinsVO.VlBaseCalculoIcmsSt = 0
                    End If

                    ' Only complete VOs are added; the row index plays no part, so the output
                    ' follows the order in which the query returned the rows.
                    ListaRegistroC100CofinsVO.Add(RegistroC100CofinsVO)

                Loop

                ' Closes the main reader before the loop below opens one ICMS reader per invoice,
                ' so only one reader is open at a time.
                If Not DbDataReader Is Nothing Then DbDataReader.Close()

                ' Writes, per invoice and in this order: the C100 line, then up to two C110 lines,
                ' then the C170 or C175 lines for that invoice.
                For Each ITen As RegistroC100CofinsVO In ListaRegistroC100CofinsVO
                    ' Reports progress to subscribers with the issue date of the invoice being
                    ' written.
                    RaiseEvent AndamentoDetalheRegistro("INCLUINDO REGISTRO C100: NOTAS FISCAIS - EMISSÃO: " + ITen.DtEmissao.ToString("dd/MM/yyyy"))
                    ' Looks up the ICMS base and ICMS value for this invoice, keyed by operation
                    ' number and the invoice's sequential code.
                    DbDataReaderIcms = _spedCOFINSDAL._ICMSNormal(BDados, _
                                                                   CdPessoaUsuaria, _
                                                                   ITen.NoOperacao, _
                                                                   ITen.CdSequencialNota)
                    With DbDataReaderIcms

                        ' Only the first row returned is used. A DBNull column becomes 0, which
                        ' prints as 0.00 when the ICMS fields are written.
                        .Read()
                        'VlBaseCalculoIcms
                        If Not .Item("VlBaseCalculoIcms") Is DBNull.Value Then
                            ICMSNormalVO.VlBaseCalculoIcms = .Item("VlBaseCalculoIcms")
                        Else
                            ICMSNormalVO.VlBaseCalculoIcms = 0
                        End If
                        'VlIcms
                        If Not .Item("VlIcms") Is DBNull.Value Then
                            ICMSNormalVO.VlIcms = .Item("VlIcms")
                        Else
                            ICMSNormalVO.VlIcms = 0
                        End If

                    End With

                    If Not DbDataReaderIcms Is Nothing Then DbDataReaderIcms.Close()

                    ' Builds the line as a pipe-delimited string that starts and ends with a pipe,
                    ' so each field adds its value plus one pipe, and a blank field is just "|".
                    Conteudo = String.Empty
                    Conteudo = Conteudo & "|C100|"
                    Conteudo = Conteudo & ITen.NoOperacao & "|"
                    Conteudo = Conteudo & ITen.NoEmitente & "|"
                    ' The participant code is written only for situations 0 and 8; every other
                    ' situation gets an empty field.
                    If ITen.NoSituacao = 0 OrElse ITen.NoSituacao = 8 Then
                        If ITen.CdPessoa.ToString() <> String.Empty Then
                            Conteudo = Conteudo & ITen.CdPessoa & "|"
                        Else
                            Conteudo = Conteudo & "|"
                        End If
                    Else
                        Conteudo = Conteudo & "|"
                    End If
                    ' Pads the model code to two digits: "1" becomes "01", and "55" stays "55".
                    Conteudo = Conteudo & ITen.DsModeloNF.ToString().PadLeft(2, "0"c) & "|"
                    ' The format "00" already gives at least two digits, for example 2 becomes
                    ' "02" and 0 becomes "00", so PadRight only matters if Format returns
                    ' something shorter.
                    Conteudo = Conteudo & Format(ITen.NoSituacao, "00").PadRight(2, "0"c) & "|"
                    ' Series, issue date and entry/exit date follow the same rule as the
                    ' participant code: written for situations 0 and 8, blank otherwise.
                    If ITen.NoSituacao = 0 OrElse ITen.NoSituacao = 8 Then
                        Conteudo = Conteudo & Trim(ITen.DsSerie) & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If
                    ' The invoice number and the access key are written for every situation.
                    Conteudo = Conteudo & ITen.NoNotaFiscal & "|"
                    'Chave de Acesso da Nota
                    Conteudo = Conteudo & Trim(ITen.DsChaveNfe) & "|"

                    If ITen.NoSituacao = 0 OrElse ITen.NoSituacao = 8 Then
                        Conteudo = Conteudo & Format(ITen.DtEmissao, "ddMMyyyy") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If
                    If ITen.NoSituacao = 0 OrElse ITen.NoSituacao = 8 Then
                        Conteudo = Conteudo & Format(ITen.DtEntradaOuSaida, "ddMMyyyy") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If
                    ' From the invoice total on, all value fields are filled only for situation 0,
                    ' except the two ICMS fields further down, which also allow situation 8.
                    If ITen.NoSituacao = 0 Then
                        ' "########0.00" always gives two decimals and at least one integer digit,
                        ' with no grouping: 1234.5 becomes "1234.50" and 0 becomes "0.00". The
                        ' decimal separator comes from the current culture.
                        Conteudo = Conteudo & Format(ITen.VlNotaFiscal, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        ' Payment indicator: "1" when the first due date is after the issue date,
                        ' otherwise "0". For example, an issue date equal to the due date gives
                        ' "0". A first due date that was null and set to Nothing also gives "0".
                        If ITen.DtEmissao < ITen.DtPrimeiroVencimento Then
                            Conteudo = Conteudo & "1|"
                        Else
                            Conteudo = Conteudo & "0|"
                        End If
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlDesconto, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If
                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlAbatimento, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlMercadoria, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & ITen.NoCobrancaFrete & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlFrete, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlSeguro, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlOutrasDespesas, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If
                    ' The ICMS base and ICMS fields come from the second query. They are filled
                    ' for situation 0, and for situation 8 only when the company's setting for
                    ' exporting model 55 billing items is on. Because And does not short-circuit,
                    ' that setting is read for every invoice that is not situation 0.
                    If (ITen.NoSituacao = 0 OrElse (ITen.NoSituacao = 8 And Contexto.EmpresaUsuariaBO.IcExportarItemNfeModelo55DeFaturamentoParaSped = True)) Then
                        'VlBaseCalculoIcms
                        Conteudo = Conteudo & Format(ICMSNormalVO.VlBaseCalculoIcms, "########0.00") & "|"
                        'VlIcms
                        Conteudo = Conteudo & Format(ICMSNormalVO.VlIcms, "########0.00") & "|"
                    Else
                        ' Two pipes keep the field count the same when both ICMS fields are blank,
                        ' so every later field stays in its position.
                        Conteudo = Conteudo & "|"
                        Conteudo = Conteudo & "|"
                    End If
                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlBaseCalculoIcmsSt, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlIcmsST, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlIPI, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlPis, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlCofins, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlPisST, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    If ITen.NoSituacao = 0 Then
                        Conteudo = Conteudo & Format(ITen.VlCofinsST, "########0.00") & "|"
                    Else
                        Conteudo = Conteudo & "|"
                    End If

                    ' Both counters go up once per C100 line; QtLinhasBlocoC counts every block C
                    ' line, and _geraRegistroC110 raises it as well.
                    QtLinhasBlocoC += 1
                    QtRegistroC100 += 1

                    ' The C100 line must come before its C110, C170 or C175 lines, since they
                    ' belong to it in the output.
                    ConteudoArquivoStringBuilder.AppendLine(Conteudo)

                    'C110 - OBSERVAÇÕES DA NOTA FISCAL (código 110)
                    If Not (ITen.NoSituacao = 2 Or ITen.NoSituacao = 4 Or ITen.NoSituacao = 5) Then
                        ' 1
                        If Trim(ITen.NmIdCliente) <> Nothing Then
                            ' Trim(...) <> Nothing is False for empty or whitespace-only text,
                            ' because VB compares a Nothing string as empty. The text is cut to
                            ' its first 200 characters, then CR and LF are removed, so the result
                            ' can be shorter than 200 characters. Its note code is "01".
                            _geraRegistroC110(ConteudoArquivoStringBuilder, "01", Replace((Replace(Mid(Trim(ITen.NmIdCliente), 1, 200), Chr(13), "")), Chr(10), ""))
                        End If
                        ' 2
                        If Trim(ITen.NmObservacao) <> Nothing Then
                            ' Same handling for the observation text, written as note code "02".
                            ' Situations 2, 4 and 5 get no C110 lines, while situation 8 does.
                            _geraRegistroC110(ConteudoArquivoStringBuilder, "02", Replace((Replace(Mid(Trim(ITen.NmObservacao), 1, 200), Chr(13), "")), Chr(10), ""))
                        End If
                    End If

                    'Para os cancelados e denegados não deverá exportar os itens            
                    If Not ITen.NoSituacao = 8 And Not ITen.NoSituacao = 2 And Not ITen.NoSituacao = 4 And Not ITen.NoSituacao = 5 Then

                        If ITen.DsModeloNF <> "65" Then  'Não cupom fiscal
                            ' Every model other than "65" goes to _geraRegistroC170, which gets
                            ' the invoice keys, the SPED type, the situation and the constant 2.
                            _geraRegistroC170(ConteudoArquivoStringBuilder, CdPessoaUsuaria, ITen.NoOperacao, ITen.CdSequencialNota, NoTipoSped, ITen.NoSituacao, 2)
                        End If

                        ' Model "65" produces C175 lines only when NoOperacao is 1. A model 65
                        ' invoice with any other operation number gets no item lines.
                        If ITen.DsModeloNF = "65" And ITen.NoOperacao = 1 Then
                            _geraRegistroC175(ConteudoArquivoStringBuilder,
                                             CdPessoaUsuaria,
                                             ITen.CdSequencialNota)
                        End If

                    End If

                Next

            End With

        Catch ex As Exception
            ' Any failure, including one inside C110, C170 or C175, is rethrown as a new
            ' Exception. Only the original message is carried, after a prefix that names the C100
            ' step.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C100 (Documento - Nota Fiscal); " & ex.Message)
        Finally
            ' Runs on success and on failure, and closes whichever reader is still open; the
            ' checks skip readers that were never opened or are already closed.
            If Not DbDataReader Is Nothing AndAlso Not DbDataReader.IsClosed Then DbDataReader.Close()
            If Not DbDataReaderIcms Is Nothing AndAlso Not DbDataReaderIcms.IsClosed Then DbDataReaderIcms.Close()
        End Try

    End Sub

    'Informação Complementar da Nota Fiscal
    Private Sub _geraRegistroC110(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal IdObservacao As String, _
                                  ByVal DsObservacao As String)
        ' Writes one C110 line with a note code and its text, both taken as given; the caller does
        ' the trimming, truncation and line-break removal.
        Try

            Dim Conteudo As String = String.Empty
            Conteudo = Conteudo & "|C110|"
            Conteudo = Conteudo & IdObservacao & "|"
            ' For example, code "01" and text "ABC" give the line "|C110|01|ABC|".
            Conteudo = Conteudo & DsObservacao & "|"

            ' Raises the block C line total and the C110 count together, so both include this
            ' line.
            QtLinhasBlocoC += 1
            QtRegistroC110 += 1

            ConteudoArquivoStringBuilder.AppendLine(Conteudo)

        Catch ex As Exception
            ' Errors are rethrown with a C110-specific prefix; when called from _geraRegistroC100,
            ' they are wrapped once more with the C100 prefix.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C110; " & ex.Message)
        End Try

    End Sub

    Private Sub _geraRegistroC111(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroC120(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer)

    End Sub

#End Region

End Class
