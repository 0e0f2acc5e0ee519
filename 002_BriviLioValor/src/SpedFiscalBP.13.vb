' Builds the block D lines for transport and communication documents and the block E lines for
' ICMS apportionment of a SPED fiscal file, appending each one to a StringBuilder that the caller
' shares across all generators. Most generators open a data reader through the DAL from
' FabricaDeDados and write one pipe-delimited line per row, with every field closed by "|". Each
' line also increments shared class counters: one per register, plus QtLinhasBlocoD or
' QtLinhasBlocoE for the block line count. Each D500 line is followed at once by its own D590
' lines, and D990 must come last in block D because it writes the block's final line count.
' Failures are rethrown with a Portuguese message that names the register.
Imports System.Text
Imports System.ServiceModel
Imports System.Transactions
Imports BriviLio.Valor.Comum.AcessoDados
Imports BriviLio.Valor.Comum.Servicos.SpedFiscalDAL
Imports FusionClass.FGEncript
Imports BriviLio.Valor.Comum.Constantes
Imports System.globalization
Imports System.text.RegularExpressions


Partial Public Class SpedFiscalBP

    ''' <summary>
    ''' Writes the D190 analytic lines for a single transport document, identified by its type,
    ''' supplier and number, with one line per row the query returns; CST_ICMS is the fixed "000"
    ''' and VL_RED_BC is always zero.
    ''' </summary>
    Private Sub _geraRegistroD190(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdTipoCtrc As Integer, _
                                  ByVal CdFornecedor As Integer, _
                                  ByVal NoCtrc As Integer)
        Dim SpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drNotas As System.Data.Common.DbDataReader = Nothing
        Dim CONTEUDO As String

        Try
            ' The query is also scoped by the user person code held in Contexto, so only that
            ' user's data is read.
            drNotas = SpedFiscalDAL._registroSpedD190(BDados, Contexto.CdPessoaUsuaria, CdTipoCtrc, CdFornecedor, NoCtrc)

            Do While drNotas.Read()
                CONTEUDO = String.Empty
                CONTEUDO &= "|"
                CONTEUDO &= "D190|" '|REG|
                CONTEUDO &= "000|" '|CST_ICMS|
                CONTEUDO &= drNotas("CdCfop").ToString & "|" '|CFOP|
                ' A rate of zero or less leaves ALIQ_ICMS empty. Otherwise "##0.00" gives two
                ' decimals, e.g. 12 becomes "12.00", with the decimal sign taken from the current
                ' culture.
                If drNotas("TxIcms") > 0 Then '|ALIQ_ICMS|
                    CONTEUDO &= Format(drNotas("TxIcms"), "##0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                ' "########0.00" keeps at least one integer digit and exactly two decimals, with
                ' no thousands separator, e.g. 1234.5 becomes "1234.50"; these three amounts are
                ' written even when they are zero.
                CONTEUDO &= Format(drNotas("VlFrete"), "########0.00") & "|" '|VL_OPR|
                CONTEUDO &= Format(drNotas("VlBaseCalculoIcms"), "########0.00") & "|" '|VL_BC_ICMS|
                CONTEUDO &= Format(drNotas("VlIcms"), "########0.00") & "|" '|VL_ICMS|
                CONTEUDO &= Format(0, "########0.00") & "|" '|VL_RED_BC|
                CONTEUDO &= "|" '|COD_OBS|
                ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
                ' QtLinhasBlocoD counts every line written in block D so that D990 can report the
                ' total.
                QtLinhasBlocoD += 1
                QtRegistroD190 += 1
            Loop
        Catch ex As Exception
            ' Only the inner message is carried over, behind a prefix that names the register
            ' being generated.
            Throw New Exception("Houve erro ao gerar os registros D190 (registro analítico do Conhecimento de transporte) " & ex.Message)
        Finally
            ' Runs on success and on error, so the reader is closed on both paths.
            If drNotas IsNot Nothing Then drNotas.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one D500 line for each communication or telecommunication invoice in the period, each
    ''' one followed directly by its D590 analytic lines.
    ''' </summary>
    Private Sub _geraRegistroD500(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim SpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drNotas As System.Data.Common.DbDataReader = Nothing
        Dim CONTEUDO As String
        ' All rows are buffered into value objects first, so this reader can be closed before
        ' _geraRegistroD590 opens its own reader for each invoice.
        Dim listaRegistroD500 As New List(Of RegistroD500VO)
        Dim VO As RegistroD500VO

        Try
            drNotas = SpedFiscalDAL._registroSpedD500(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            Do While drNotas.Read()
                VO = New RegistroD500VO
                With VO
                    ' Each column that arrives as DBNull is replaced by a default: an empty string
                    ' for text, zero for numbers and Nothing for dates. The formatting loop below
                    ' relies on these defaults.
                    If Not drNotas("CdFornecedor") Is DBNull.Value Then
                        .CdFornecedor = drNotas("CdFornecedor")
                    Else
                        .CdFornecedor = String.Empty
                    End If
                    If Not drNotas("DsModeloNF") Is DBNull.Value Then
                        .DsModeloNF = drNotas("DsModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If
                    If Not drNotas("DtSaida") Is DBNull.Value Then
                        .DtSaida = drNotas("DtSaida")
                    Else
                        .DtSaida = Nothing
                    End If
                    If Not drNotas("DsSerie") Is DBNull.Value Then
                        .DsSerie = drNotas("DsSerie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If Not drNotas("CdSubSerie") Is DBNull.Value Then
                        .CdSubSerie = drNotas("CdSubSerie")
                    Else
                        .CdSubSerie = 0
                    End If
                    If Not drNotas("NoNota") Is DBNull.Value Then
                        .NoNota = drNotas("NoNota")
                    Else
                        .NoNota = String.Empty
                    End If
                    If Not drNotas("DtEmissao") Is DBNull.Value Then
                        .DtEmissao = drNotas("DtEmissao")
                    Else
                        .DtEmissao = Nothing
                    End If
                    If Not drNotas("VlTotal") Is DBNull.Value Then
                        .VlTotal = drNotas("VlTotal")
                    Else
                        .VlTotal = 0
                    End If
                    If Not drNotas("VlDesconto") Is DBNull.Value Then
                        .VlDesconto = drNotas("VlDesconto")
                    Else
                        .VlDesconto = 0
                    End If
                    If Not drNotas("VlTotalConsumido") Is DBNull.Value Then
                        .VlTotalConsumido = drNotas("VlTotalConsumido")
                    Else
                        .VlTotalConsumido = 0
                    End If
                    If Not drNotas("VlIcms") Is DBNull.Value Then
                        .VlIcms = drNotas("VlIcms")
                    Else
                        .VlIcms = 0
                    End If
                    If Not drNotas("VlNaoTributado") Is DBNull.Value Then
                        .VlNaoTributado = drNotas("VlNaoTributado")
                    Else
                        .VlNaoTributado = 0
                    End If
                    If Not drNotas("VlCobradoNomeTerceiros") Is DBNull.Value Then
                        .VlCobradoNomeTerceiros = drNotas("VlCobradoNomeTerceiros")
                    Else
                        .VlCobradoNomeTerceiros = 0
                    End If
                    If Not drNotas("VlOutrasDespesas") Is DBNull.Value Then
                        .VlOutrasDespesas = drNotas("VlOutrasDespesas")
                    Else
                        .VlOutrasDespesas = 0
                    End If
                    If Not drNotas("VlBasCalIcms") Is DBNull.Value Then
                        .VlBasCalIcms = drNotas("VlBasCalIcms")
                    Else
                        .VlBasCalIcms = 0
                    End If
                    If Not drNotas("VlPis") Is DBNull.Value Then
                        .VlPis = drNotas("VlPis")
                    Else
                        .VlPis = 0
                    End If
                    If Not drNotas("VlCofins") Is DBNull.Value Then
                        .VlCofins = drNotas("VlCofins")
                    Else
                        .VlCofins = 0
                    End If
                    If Not drNotas("NoEntrada") Is DBNull.Value Then
                        .NoEntrada = drNotas("NoEntrada")
                    Else
                        .NoEntrada = String.Empty
                    End If
                End With
                listaRegistroD500.Add(VO)
            Loop

            ' Closed here so that no reader stays open while the D590 queries run; the Finally
            ' block calls Close again on the same reader.
            If drNotas IsNot Nothing Then drNotas.Close()

            For Each voRegistroD500 As RegistroD500VO In listaRegistroD500
                CONTEUDO = String.Empty
                CONTEUDO &= "|"
                CONTEUDO &= "D500|" '|REG|
                ' IND_OPER "0" and IND_EMIT "1" are constants, so every D500 line carries the same
                ' operation and issuer indicators.
                CONTEUDO &= "0|" '|IND_OPER|
                CONTEUDO &= "1|" '|IND_EMIT|
                CONTEUDO &= voRegistroD500.CdFornecedor.ToString & "|" '|COD_PART|
                CONTEUDO &= voRegistroD500.DsModeloNF & "|" '|COD_MOD|
                ' COD_SIT becomes "01" when the exit date falls before the period start and "00"
                ' otherwise. For example, a document dated in the previous month but reported now
                ' gets "01".
                If voRegistroD500.DtSaida < DtInicio Then '|COD_SIT|
                    CONTEUDO &= "01|"
                Else
                    CONTEUDO &= "00|"
                End If
                ' A null series was already turned into an empty string above, so in that case the
                ' field ends up empty either way.
                If voRegistroD500.DsSerie Is DBNull.Value Then '|SER|
                    CONTEUDO &= "|"
                Else
                    CONTEUDO &= voRegistroD500.DsSerie.ToString & "|"
                End If
                ' A subseries of zero, which is also the default for a null, is written as an
                ' empty field rather than "0".
                If voRegistroD500.CdSubSerie = 0 Then '|SUB|
                    CONTEUDO &= "|"
                Else
                    CONTEUDO &= voRegistroD500.CdSubSerie.ToString & "|"
                End If
                CONTEUDO &= voRegistroD500.NoNota.ToString & "|" '|NUM_DOC|
                ' Dates are written as eight digits in ddMMyyyy form, with no separators.
                CONTEUDO &= Format(voRegistroD500.DtEmissao, "ddMMyyyy") & "|" '|DT_DOC|
                CONTEUDO &= Format(voRegistroD500.DtSaida, "ddMMyyyy") & "|" '|DT_A_P|
                CONTEUDO &= Format(voRegistroD500.VlTotal, "########0.00") & "|" '|VL_DOC|
                ' From here on, optional amounts are written only when they are positive and are
                ' left empty otherwise. VL_DOC and VL_SERV, by contrast, are always written, even
                ' when they are zero.
                If voRegistroD500.VlDesconto > 0 Then '|VL_DESC|
                    CONTEUDO &= Format(voRegistroD500.VlDesconto, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                CONTEUDO &= Format(voRegistroD500.VlTotalConsumido, "########0.00") & "|" '|VL_SERV|
                If voRegistroD500.VlNaoTributado > 0 Then '|VL_SERV_NT|
                    CONTEUDO &= Format(voRegistroD500.VlNaoTributado, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                If voRegistroD500.VlCobradoNomeTerceiros > 0 Then '|VL_TERC|
                    CONTEUDO &= Format(voRegistroD500.VlCobradoNomeTerceiros, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                If voRegistroD500.VlOutrasDespesas > 0 Then '|VL_DA|
                    CONTEUDO &= Format(voRegistroD500.VlOutrasDespesas, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                If voRegistroD500.VlBasCalIcms > 0 Then '|VL_BC_ICMS|
                    CONTEUDO &= Format(voRegistroD500.VlBasCalIcms, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                If voRegistroD500.VlIcms > 0 Then '|VL_ICMS|
                    CONTEUDO &= Format(voRegistroD500.VlIcms, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                ' COD_INF and COD_CTA are always empty, and TP_ASSINANTE is the constant "1".
                CONTEUDO &= "|" '|COD_INF|
                If voRegistroD500.VlPis > 0 Then '|VL_PIS|
                    CONTEUDO &= Format(voRegistroD500.VlPis, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                If voRegistroD500.VlCofins > 0 Then '|VL_COFINS|
                    CONTEUDO &= Format(voRegistroD500.VlCofins, "########0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                CONTEUDO &= "|" '|COD_CTA|
                CONTEUDO &= "1|" '|TP_ASSINANTE|
                ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
                ' The child D590 lines are appended right after their parent line, which keeps
                ' each parent and its children in order. D590 updates the block D line counter on
                ' its own.
                _geraRegistroD590(ConteudoArquivoStringBuilder, voRegistroD500.NoEntrada)
                ' This adds only the D500 line itself; the D590 lines were already counted inside
                ' _geraRegistroD590.
                QtLinhasBlocoD += 1
                QtRegistroD500 += 1
            Next
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros D500 (NF de comunicação e telecomunicção); " & ex.Message)
        Finally
            If drNotas IsNot Nothing Then drNotas.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the D590 analytic lines that belong to one incoming invoice, given by its entry
    ''' number, with one line per row the query returns.
    ''' </summary>
    Private Sub _geraRegistroD590(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal NoEntrada As Integer)
        Dim SpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drNotas As System.Data.Common.DbDataReader = Nothing
        Dim CONTEUDO As String

        Try
            drNotas = SpedFiscalDAL._registroSpedD590(BDados, Contexto.CdPessoaUsuaria, NoEntrada)

            Do While drNotas.Read()
                CONTEUDO = String.Empty
                CONTEUDO &= "|"
                CONTEUDO &= "D590|" '|REG|
                ' CST_ICMS and CFOP are copied exactly as the row holds them, with no padding or
                ' validation.
                CONTEUDO &= drNotas("NoSitTributaria").ToString & "|" '|CST_ICMS|
                CONTEUDO &= drNotas("CdCfopItem").ToString & "|" '|CFOP|
                ' Only the rate is made optional. The six amounts that follow are always written,
                ' zero included, using the same two-decimal format.
                If drNotas("TxIcms") > 0 Then '|ALIQ_ICMS|
                    CONTEUDO &= Format(drNotas("TxIcms"), "##0.00") & "|"
                Else
                    CONTEUDO &= "|"
                End If
                CONTEUDO &= Format(drNotas("VlSomaDeTotalItem"), "########0.00") & "|" '|VL_OPR|
                CONTEUDO &= Format(drNotas("VlBaseCalculo"), "########0.00") & "|" '|VL_BC|
                CONTEUDO &= Format(drNotas("VlIcms"), "########0.00") & "|" '|VL_ICMS|
                CONTEUDO &= Format(drNotas("VlBaseCalculoImcsSt"), "########0.00") & "|" '|VL_BC_ICMS_ST|
                CONTEUDO &= Format(drNotas("VlIcmsST"), "########0.00") & "|" '|VL_ICMS_ST|
                CONTEUDO &= Format(drNotas("VlReducaoBaseCalculo"), "########0.00") & "|" '|VL_RED_BC|
                CONTEUDO &= "|" '|COD_OBS|
                ' Here the counters are updated before the append, unlike in D190; the order has
                ' no effect because nothing between the two steps reads the counters.
                QtLinhasBlocoD += 1
                QtRegistroD590 += 1
                ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
            Loop
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros D590 (Registro analítico das NF de comunicação e telecomunicação); " & ex.Message)
        Finally
            If drNotas IsNot Nothing Then drNotas.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the closing line of block D, which holds the total number of lines in the block.
    ''' </summary>
    Private Sub _geraRegistroD990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            Dim CONTEUDO As String
            ' The counter is incremented before it is written, so the count includes this closing
            ' line. For example, if nine block D lines were written before, QTD_LIN_D is 10.
            QtLinhasBlocoD += 1
            QtRegistroD990 += 1
            CONTEUDO = String.Empty
            CONTEUDO &= "|"
            CONTEUDO &= "D990|" '|REG|
            CONTEUDO &= QtLinhasBlocoD.ToString() & "|" '|QTD_LIN_D|
            ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro D990 (Encerramento do bloco D); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the opening line of block E. IND_MOV is "0" when ICMS apportionment data exists and
    ''' "1" when it does not.
    ''' </summary>
    Private Sub _geraRegistroE001(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal IcExisteApuracaoICMS As Boolean)
        Dim CONTEUDO As String = String.Empty
        CONTEUDO &= "|"
        CONTEUDO &= "E001|" '|REG|
        If IcExisteApuracaoICMS Then '|IND_MOV|
            CONTEUDO &= "0|"
        Else
            CONTEUDO &= "1|"
        End If
        ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
        QtLinhasBlocoE += 1
        QtRegistroE001 += 1
    End Sub

    ''' <summary>
    ''' Writes the period line of block E, with both dates in ddMMyyyy form.
    ''' </summary>
    Private Sub _geraRegistroE100(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim CONTEUDO As String = String.Empty
        CONTEUDO &= "|"
        CONTEUDO &= "E100|" '|REG|
        CONTEUDO &= Format(DtInicio, "ddMMyyyy") & "|" '|DT_INI|
        CONTEUDO &= Format(DtFinal, "ddMMyyyy") & "|" '|DT_FIN|
        ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
        QtLinhasBlocoE += 1
        QtRegistroE100 += 1
    End Sub

    ''' <summary>
    ''' Only the year and month of DtInicio choose the apportionment rows, so any day within the
    ''' same month gives the same output.
    ''' </summary>
    Private Sub _geraRegistroE110(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date)
        Dim AnoReferencia As Integer = Year(DtInicio)
        Dim MesReferencia As Integer = Month(DtInicio)

        Dim SpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drIcms As System.Data.Common.DbDataReader = Nothing
        Dim CONTEUDO As String
        Try
            drIcms = SpedFiscalDAL._registroSpedE110(BDados, Contexto.CdPessoaUsuaria, AnoReferencia, MesReferencia)

            Do While drIcms.Read()
                CONTEUDO = String.Empty
                CONTEUDO &= "|"
                CONTEUDO &= "E110|" '|REG|
                ' This field uses a shorter pattern than the others. Format still prints every
                ' integer digit, so 1234567.8 becomes "1234567.80" under either pattern.
                CONTEUDO &= Format(drIcms("VlDebitoICMS"), "#####0.00") & "|" '|VL_TOT_DEBITOS|
                CONTEUDO &= Format(drIcms("VlDebitoEspecialICMS"), "########0.00") & "|" '|VL_AJ_DEBITOS|
                CONTEUDO &= Format(drIcms("VlAjusteDebito2ICMS"), "########0.00") & "|" '|VL_TOT_AJ_DEBITOS|
                CONTEUDO &= Format(drIcms("VlEstornoCreditoICMS"), "########0.00") & "|" '|VL_ESTR_CREDITOS|
                CONTEUDO &= Format(drIcms("VlTotalCreditoICMS"), "########0.00") & "|" '|VL_TOT_CREDITOS|
                CONTEUDO &= Format(drIcms("VlAjusteCreditoICMS"), "########0.00") & "|" '|VL_AJ_CREDITOS|
                CONTEUDO &= Format(drIcms("VlAjusteCredito2ICMS"), "########0.00") & "|" '|VL_TOT_AJ_CREDITOS|
                CONTEUDO &= Format(drIcms("VlEstornoDebitoICMS"), "########0.00") & "|" '|VL_ESTR_DEBITOS|
                CONTEUDO &= Format(drIcms("VlSaldoICMSMesAnterior"), "########0.00") & "|" '|VL_SLD_CREDOR_ANT|
                ' VL_SLD_APURADO holds only a balance due. A negative VlSaldoICMS is written as
                ' its absolute value, e.g. -150.25 becomes "150.25", while zero or a positive
                ' balance becomes "0.00".
                If drIcms("VlSaldoICMS") < 0 Then '|VL_SLD_APURADO|
                    CONTEUDO &= Format(drIcms("VlSaldoICMS") * (-1), "########0.00") & "|"
                Else
                    CONTEUDO &= Format(0, "########0.00") & "|"
                End If
                CONTEUDO &= Format(drIcms("VlDeducoesICMS"), "########0.00") & "|" '|NUM_DEBITOS|
                CONTEUDO &= Format(drIcms("VlARecolherICMS"), "########0.00") & "|" '|VL_ICMS_RECOLHER|
                CONTEUDO &= Format(drIcms("VlSaldoICMSATransportar"), "########0.00") & "|" '|VL_SLD_CREDOR_TRANSPORTAR|
                CONTEUDO &= Format(drIcms("VlAjusteDebitoICMS"), "########0.00") & "|" '|DEB_ESP|
                QtLinhasBlocoE += 1
                QtRegistroE110 += 1
                ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
            Loop
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros E110 (Apuração ICMS); " & ex.Message)
        Finally
            If drIcms IsNot Nothing Then drIcms.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same E110 query as _geraRegistroE110 for the month of DtInicio and returns True
    ''' when any row exists, without reading the rows.
    ''' </summary>
    Private Function _existeRegistroE110(ByVal DtInicio As Date) As Boolean
        Dim AnoReferencia As Integer = Year(DtInicio)
        Dim MesReferencia As Integer = Month(DtInicio)

        Dim SpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drIcms As System.Data.Common.DbDataReader = Nothing

        Try
            drIcms = SpedFiscalDAL._registroSpedE110(BDados, Contexto.CdPessoaUsuaria, AnoReferencia, MesReferencia)
            ' HasRows is read before the Finally block closes the reader, so the returned value is
            ' already fixed when Close runs.
            Return drIcms.HasRows
        Catch ex As Exception
            Throw New Exception("Houve erro ao verificar se existe registro E110 (Apuração ICMS); " & ex.Message)
        Finally
            If drIcms IsNot Nothing Then drIcms.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes the E116 ICMS obligation lines for the month of DtInicio. Each row can produce up to
    ''' three lines: the regular amount due, the special debit and the debit adjustment. The
    ''' emitter's state decides COD_REC on the last two.
    ''' </summary>
    Private Sub _geraRegistroE116(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal DtInicio As Date, _
                                  ByVal PessoaEmitenteBO As PessoaBO)

        Dim SpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim drObrigacoesRecolherICMS As System.Data.Common.DbDataReader = Nothing
        Dim CONTEUDO As String
        Dim AnoReferencia As Integer = Year(DtInicio)
        Dim MesReferencia As Integer = Month(DtInicio)
        Try
            drObrigacoesRecolherICMS = SpedFiscalDAL._registroSpedE116(BDados, Contexto.CdPessoaUsuaria, AnoReferencia, MesReferencia)

            Do While drObrigacoesRecolherICMS.Read
                ' The regular obligation excludes the special debit, which gets its own line
                ' below. For example, 1000.00 due with a special debit of 200.00 gives one line of
                ' 800.00 and one line of 200.00. VlAjusteDebitoICMS is not subtracted here.
                If drObrigacoesRecolherICMS("VlARecolherICMS") - drObrigacoesRecolherICMS("VlDebitoEspecialICMS") > 0 Then
                    CONTEUDO = String.Empty
                    CONTEUDO &= "|"
                    CONTEUDO &= "E116|" '|REG|
                    CONTEUDO &= "000|" '|COD_OR|
                    CONTEUDO &= Format(drObrigacoesRecolherICMS("VlARecolherICMS") - drObrigacoesRecolherICMS("VlDebitoEspecialICMS"), "########0.00") & "|" '|VL_OR|
                    ' DT_VCTO joins the due day, padded to two digits, with the month and year of
                    ' DtInicio plus 33 days. For a period that starts on day 1, that lands in the
                    ' following month, so due day 9 with a start in a 31-day month gives "09"
                    ' followed by the next month's MMyyyy.
                    CONTEUDO &= Format(drObrigacoesRecolherICMS("NoDiaVencimento"), "00") & Format(DtInicio.AddDays(33), "MMyyyy") & "|" '|DT_VCTO|
                    ' On the regular line, COD_REC comes straight from the row.
                    CONTEUDO &= drObrigacoesRecolherICMS("CdReceitaParaFisco") & "|" '|COD_REC|
                    CONTEUDO &= "|" '|NUM_PROC|
                    CONTEUDO &= "|" '|IND_PROC|
                    CONTEUDO &= "|" '|PROC|
                    CONTEUDO &= "|" '|TXT_COMPL|
                    ' MES_REF is the reference month of the period in MMyyyy form; NUM_PROC,
                    ' IND_PROC, PROC and TXT_COMPL are left empty on this line.
                    CONTEUDO &= Format(DtInicio, "MMyyyy") & "|" '|MES_REF|
                    ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
                    QtLinhasBlocoE += 1
                    QtRegistroE116 += 1
                End If

                ' A special debit greater than zero produces a separate obligation line for that
                ' amount alone.
                If drObrigacoesRecolherICMS("VlDebitoEspecialICMS") > 0 Then
                    CONTEUDO = String.Empty
                    CONTEUDO &= "|"
                    CONTEUDO &= "E116|" '|REG|
                    CONTEUDO &= "000|" '|COD_OR|
                    CONTEUDO &= Format(drObrigacoesRecolherICMS("VlDebitoEspecialICMS"), "########0.00") & "|" '|VL_OR|
                    CONTEUDO &= Format(drObrigacoesRecolherICMS("NoDiaVencimento"), "00") & Format(DtInicio.AddDays(33), "MMyyyy") & "|" '|DT_VCTO|
                    ' COD_REC depends on the emitter's state: "MG" and "GO" each map to a fixed
                    ' code, and any other state leaves the field empty. _obterCidade can be called
                    ' twice here, once for each comparison.
                    If PessoaEmitenteBO._obterCidade(False).DsSiglaUF = "MG" Then
                        CONTEUDO &= "3178|" '|COD_REC|
                    ElseIf PessoaEmitenteBO._obterCidade(False).DsSiglaUF = "GO" Then
                        CONTEUDO &= "4405|" '|COD_REC|
                    Else
                        CONTEUDO &= "|" '|COD_REC|
                    End If
                    CONTEUDO &= "|" '|NUM_PROC|
                    CONTEUDO &= "|" '|IND_PROC|
                    CONTEUDO &= "|" '|PROC|
                    ' The same fixed complementary text is used for both the special debit line
                    ' and the adjustment line.
                    CONTEUDO &= "Diferenca de Aliquota Aquisicao Interestadual Mercadoria Ativo/Consumo|" '|TXT_COMPL|
                    CONTEUDO &= Format(DtInicio, "MMyyyy") & "|" '|MES_REF|
                    ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
                    QtLinhasBlocoE += 1
                    QtRegistroE116 += 1
                End If

                ' A positive debit adjustment produces a third line. Its layout, due date, COD_REC
                ' rule and text are the same as the special debit line; only the amount differs.
                If drObrigacoesRecolherICMS("VlAjusteDebitoICMS") > 0 Then
                    CONTEUDO = String.Empty
                    CONTEUDO &= "|"
                    CONTEUDO &= "E116|" '|REG|
                    CONTEUDO &= "000|" '|COD_OR|
                    CONTEUDO &= Format(drObrigacoesRecolherICMS("VlAjusteDebitoICMS"), "########0.00") & "|" '|VL_OR|
                    CONTEUDO &= Format(drObrigacoesRecolherICMS("NoDiaVencimento"), "00") & Format(DtInicio.AddDays(33), "MMyyyy") & "|" '|DT_VCTO|
                    If PessoaEmitenteBO._obterCidade(False).DsSiglaUF = "MG" Then
                        CONTEUDO &= "3178|" '|COD_REC|
                    ElseIf PessoaEmitenteBO._obterCidade(False).DsSiglaUF = "GO" Then
                        CONTEUDO &= "4405|" '|COD_REC|
                    Else
                        CONTEUDO &= "|" '|COD_REC|
                    End If
                    CONTEUDO &= "|" '|NUM_PROC|
                    CONTEUDO &= "|" '|IND_PROC|
                    CONTEUDO &= "|" '|PROC|
                    CONTEUDO &= "Diferenca de Aliquota Aquisicao Interestadual Mercadoria Ativo/Consumo|" '|TXT_COMPL|
                    CONTEUDO &= Format(DtInicio, "MMyyyy") & "|" '|MES_REF|
                    ConteudoArquivoStringBuilder.AppendLine(CONTEUDO)
                    QtLinhasBlocoE += 1
                    QtRegistroE116 += 1
                End If
            Loop
        Catch ex As Exception
            ' Any failure in the query, the column reads or the emitter's city lookup ends up with
            ' this prefix.
            Throw New Exception("Houve erro ao gerar os registros E116 (Obrigações do ICMS recolhido ou a recolher); " & ex.Message)
        Finally
            If drObrigacoesRecolherICMS IsNot Nothing Then drObrigacoesRecolherICMS.Close()
        End Try
    End Sub
End Class
