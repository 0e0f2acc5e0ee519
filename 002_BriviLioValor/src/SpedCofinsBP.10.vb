' Builds the pipe-delimited lines of block C for the PIS/COFINS SPED file and appends them to a
' shared StringBuilder. Each generator gets a data access object from FabricaDeDados, runs one
' query, and formats each row as one line. For every line it appends, it increments both
' QtLinhasBlocoC and a counter for that record type. _geraRegistroC405 and _geraRegistroC500 first
' copy all rows into value objects and close the reader. Only then do they emit each parent line
' and call its child generators (C481/C485, or C501/C505), so each child's own query runs after
' the parent reader is closed. Every failure is rethrown as a new exception whose message is the
' record's stage text followed by the original message.
Imports BriviLio.Valor.Controlador

Partial Public Class SpedCofinsBP

    'Blocos C


    ' C - Registro C405: Redução Z (código 02, 60M)
    Private Sub _geraRegistroC405(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer, ByVal NoImpressora As Integer,
                                  ByVal DtInicio As Date, ByVal DtFinal As Date)

        ' Every generator in this file creates its own data access object. No reader or connection
        ' object is passed between them.
        Dim ISpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        ' This starts as Nothing so the Finally block can tell whether the query ever returned a
        ' reader, even if _registroSpedC405 itself throws.
        Dim SpedCofinsDr As Common.DbDataReader = Nothing

        ' Z-reduction rows are buffered here first. This lets the reader be closed before any line
        ' is written and before C481/C485 open readers of their own.
        Dim ListaRegistroC405 As New List(Of RegistroC405CofinsVO)

        Dim ConteudoRegistroC405 As String
        ' This is declared outside Try so the Catch message can name the date of the reduction
        ' being formatted. If the failure happens while reading rows, the date is still empty.
        Dim DtMovimento As String = String.Empty

        Try

            ' Rows are limited to one user, one printer number and the inclusive-or-exclusive
            ' period that the DAL applies to DtInicio and DtFinal.
            SpedCofinsDr = ISpedCofinsDAL._registroSpedC405(Me.BDados, CdPessoaUsuaria, NoImpressora, DtInicio, DtFinal)

            ' Each database row becomes one value object. Null numeric columns are replaced with
            ' 0, so the formatting loop below never sees DBNull.
            Do While SpedCofinsDr.Read
                Dim RegistroC405Vo As New RegistroC405CofinsVO

                With RegistroC405Vo

                    If SpedCofinsDr("DtMovimento") IsNot DBNull.Value Then
                        .DtMovimento = SpedCofinsDr("DtMovimento")
                    Else
                        .DtMovimento = "0"
                    End If
                    If SpedCofinsDr("NoContadorReinicioDeOperacao") IsNot DBNull.Value Then
                        .NoContadorReinicioDeOperacao = SpedCofinsDr("NoContadorReinicioDeOperacao")
                    Else
                        .NoContadorReinicioDeOperacao = 0
                    End If
                    If SpedCofinsDr("QtContReducoes") IsNot DBNull.Value Then
                        .QtContReducoes = SpedCofinsDr("QtContReducoes")
                    Else
                        .QtContReducoes = 0
                    End If
                    If SpedCofinsDr("QtContOperacoes") IsNot DBNull.Value Then
                        .QtContOperacoes = SpedCofinsDr("QtContOperacoes")
                    Else
                        .QtContOperacoes = 0
                    End If
                    If SpedCofinsDr("VlGTotalFinal") IsNot DBNull.Value Then
                        .VlGTotalFinal = SpedCofinsDr("VlGTotalFinal")
                    Else
                        .VlGTotalFinal = 0
                    End If
                    If SpedCofinsDr("VlVendaBruta") IsNot DBNull.Value Then
                        .VlVendaBruta = SpedCofinsDr("VlVendaBruta")
                    Else
                        .VlVendaBruta = 0
                    End If
                    If SpedCofinsDr("NoCupomFiscalFinal") IsNot DBNull.Value Then
                        .NoCupomFiscalFinal = SpedCofinsDr("NoCupomFiscalFinal")
                    Else
                        .NoCupomFiscalFinal = 0
                    End If

                End With
                ' List order is the reader's order, which is the order the C405 lines appear in
                ' the file.
                ListaRegistroC405.Add(RegistroC405Vo)

            Loop
            ' The reader is closed as soon as it is exhausted, before the child generators run
            ' their queries. On the failure path, the Finally block performs the same close.
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If

            For Each RegistroC405Vo As RegistroC405CofinsVO In ListaRegistroC405
                ' "ddMMyyyy" gives a two-digit day, a two-digit month and a four-digit year with
                ' no separators. This is the same date format used by C490 and C500.
                DtMovimento = Format(RegistroC405Vo.DtMovimento, "ddMMyyyy")
                ConteudoRegistroC405 = String.Empty

                ' The field order written here is: date, restart counter, reduction counter, final
                ' coupon number, grand total, gross sales. Note that the coupon number comes
                ' before the two amounts, which differs from the order the columns were read in.
                ConteudoRegistroC405 &= "|C405|"
                ConteudoRegistroC405 &= DtMovimento & "|"
                ConteudoRegistroC405 &= RegistroC405Vo.NoContadorReinicioDeOperacao & "|"
                ConteudoRegistroC405 &= RegistroC405Vo.QtContReducoes & "|"
                ConteudoRegistroC405 &= RegistroC405Vo.NoCupomFiscalFinal & "|"
                ' The format "########0.00" always shows at least one integer digit and exactly
                ' two decimals, with no thousands separator. For example, 1234.5 becomes "1234.50"
                ' and 0 becomes "0.00". The decimal mark follows the current culture.
                ConteudoRegistroC405 &= Format(RegistroC405Vo.VlGTotalFinal, "########0.00") & "|"
                ConteudoRegistroC405 &= Format(RegistroC405Vo.VlVendaBruta, "########0.00") & "|"

                ' These class-level counters are shared by every block C generator. Both are
                ' raised once per appended line, keeping the counts equal to the lines actually
                ' written.
                QtLinhasBlocoC += 1
                QtRegistroC405 += 1
                ConteudoArquivoStringBuilder.AppendLine(ConteudoRegistroC405)

                ' Only reductions with positive gross sales get detail lines. Their C481 (PIS)
                ' lines and then C485 (COFINS) lines are written directly under this C405 line.
                ' Each child is found by the same user, printer, reduction counter and movement
                ' date.
                If RegistroC405Vo.VlVendaBruta > 0 Then
                    _geraRegistroC481(ConteudoArquivoStringBuilder, CdPessoaUsuaria, NoImpressora, RegistroC405Vo.QtContReducoes, RegistroC405Vo.DtMovimento)
                    _geraRegistroC485(ConteudoArquivoStringBuilder, CdPessoaUsuaria, NoImpressora, RegistroC405Vo.QtContReducoes, RegistroC405Vo.DtMovimento)
                End If

            Next

        Catch Exception As Exception
            ' The message carries the movement date of the last reduction that reached the
            ' formatting loop, immediately followed by the inner message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C405 (Redução Z)do dia: " & DtMovimento & Exception.Message)
        Finally
            ' This runs on both success and failure. On the success path the reader was already
            ' closed above.
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If

        End Try

    End Sub

    ' C - Registro C481: Resumo Diário de Operações por ECF - PIS/Pasep
    Private Sub _geraRegistroC481(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal NoImpressora As Integer,
                                  ByVal QtContReducoes As Integer,
                                  ByVal DtMovimento As Date)

        Dim ConteudoRegistroC481 As String
        Dim ISpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        ' This stays Nothing until the query returns, so the Finally test skips the close if
        ' _registroSpedC481 throws.
        Dim SpedCofinsDr As Common.DbDataReader

        Try

            ' The query returns the rows of a single Z reduction, identified by user, printer,
            ' reduction counter and movement date.
            SpedCofinsDr = ISpedCofinsDAL._registroSpedC481(Me.BDados, CdPessoaUsuaria, NoImpressora, QtContReducoes, DtMovimento)

            Do While SpedCofinsDr.Read
                ConteudoRegistroC481 = String.Empty

                ConteudoRegistroC481 &= "|C481|"
                ' The CST code is padded to two digits, so 1 becomes "01".
                ConteudoRegistroC481 &= Format(SpedCofinsDr("NoCstSaida"), "00") & "|"
                ConteudoRegistroC481 &= Format(SpedCofinsDr("VlTotal"), "########0.00") & "|"

                ' Only CST 1 rows carry a tax base, the company PIS rate and a computed amount.
                ' The amount is base × rate ÷ 100, rounded to 2 places with Math.Round's default
                ' to-even rule. For example, a base of 1000.00 at 1.65 gives 16.50, and 0.125
                ' rounds to 0.12. The two empty fields between rate and amount are always left
                ' blank.
                If SpedCofinsDr("NoCstSaida") = 1 Then
                    ConteudoRegistroC481 &= Format(SpedCofinsDr("VlBaseCalculo"), "########0.00") & "|"
                    ConteudoRegistroC481 &= Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|"
                    ConteudoRegistroC481 &= "" & "|"
                    ConteudoRegistroC481 &= "" & "|"
                    ConteudoRegistroC481 &= Format(Math.Round(SpedCofinsDr("VlBaseCalculo") * Contexto.EmpresaUsuariaBO.TxPis / 100, 2), "########0.00") & "|"
                    ConteudoRegistroC481 &= CStr(SpedCofinsDr("CdProduto")) & "|"
                Else
                    ' Every other CST writes "0" for the base, rate and amount and leaves the same
                    ' two fields blank, but still writes the product code.
                    ConteudoRegistroC481 &= "0" & "|"
                    ConteudoRegistroC481 &= "0" & "|"
                    ConteudoRegistroC481 &= "" & "|"
                    ConteudoRegistroC481 &= "" & "|"
                    ConteudoRegistroC481 &= "0" & "|"
                    ConteudoRegistroC481 &= CStr(SpedCofinsDr("CdProduto")) & "|"
                End If

                ' The accounting account is a single parameter value, so every C481 line carries
                ' the same account.
                ConteudoRegistroC481 &= Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilC481 & "|"

                QtLinhasBlocoC += 1
                QtRegistroC481 += 1
                ConteudoArquivoStringBuilder.AppendLine(ConteudoRegistroC481)

            Loop

        Catch exception As Exception
            ' Only the original message text is kept in the new exception's message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C481 (Resumo Diário por ECF - PIS/Pasep); " & exception.Message)
        Finally
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If
        End Try

    End Sub

    ' C - Registro C485: Resumo Diário de Operações por ECF - Cofins
    Private Sub _geraRegistroC485(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal NoImpressora As Integer,
                                  ByVal QtContReducoes As Integer,
                                  ByVal DtMovimento As Date)

        Dim ConteudoRegistroC485 As String
        Dim ISpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        ' This stays Nothing until the query returns, so the Finally test skips the close if
        ' _registroSpedC485 throws.
        Dim SpedCofinsDr As Common.DbDataReader

        Try

            ' This is called with the same keys as C481, so both lists describe the same Z
            ' reduction.
            SpedCofinsDr = ISpedCofinsDAL._registroSpedC485(Me.BDados, CdPessoaUsuaria, NoImpressora, QtContReducoes, DtMovimento)

            Do While SpedCofinsDr.Read
                ConteudoRegistroC485 = String.Empty

                ConteudoRegistroC485 &= "|C485|"
                ConteudoRegistroC485 &= Format(SpedCofinsDr("NoCstSaida"), "00") & "|"
                ConteudoRegistroC485 &= Format(SpedCofinsDr("VlTotal"), "########0.00") & "|"

                ' This mirrors C481 but uses the COFINS rate. For example, a base of 1000.00 at
                ' 7.60 gives 1000.00 × 7.60 ÷ 100 = 76.00, rounded to 2 places with Math.Round's
                ' to-even rule.
                If SpedCofinsDr("NoCstSaida") = 1 Then
                    ConteudoRegistroC485 &= Format(SpedCofinsDr("VlBaseCalculo"), "########0.00") & "|"
                    ConteudoRegistroC485 &= Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|"
                    ConteudoRegistroC485 &= "" & "|"
                    ConteudoRegistroC485 &= "" & "|"
                    ConteudoRegistroC485 &= Format(Math.Round(SpedCofinsDr("VlBaseCalculo") * Contexto.EmpresaUsuariaBO.TxCofins / 100, 2), "########0.00") & "|"
                    ConteudoRegistroC485 &= CStr(SpedCofinsDr("CdProduto")) & "|"
                Else
                    ' For a CST other than 1, the base, rate and amount are written as "0", with
                    ' the two middle fields empty.
                    ConteudoRegistroC485 &= "0" & "|"
                    ConteudoRegistroC485 &= "0" & "|"
                    ConteudoRegistroC485 &= "" & "|"
                    ConteudoRegistroC485 &= "" & "|"
                    ConteudoRegistroC485 &= "0" & "|"
                    ConteudoRegistroC485 &= CStr(SpedCofinsDr("CdProduto")) & "|"
                End If

                ' The account comes from the C485 parameter, which is separate from the C481 one.
                ConteudoRegistroC485 &= Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilC485 & "|"

                QtLinhasBlocoC += 1
                QtRegistroC485 += 1
                ConteudoArquivoStringBuilder.AppendLine(ConteudoRegistroC485)

            Loop

        Catch exception As Exception
            ' Only the original message text is kept in the new exception's message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C485 (Resumo Diário por ECF - Cofins); " & exception.Message)
        Finally
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If

        End Try

    End Sub


    ' C - Registro C489: Processamento de Dados Armazenados em Meios Magnéticos
    Private Sub _geraRegistroC489(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder)

    End Sub

    ' C - Registro C490: Consolidação de Documentos Emitidos por ECF
    Private Sub _geraRegistroC490(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                         ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)

        ' No query is made here. Exactly one line is written per call, built from the period
        ' bounds and the fixed value "2D".
        Try
            Dim ConteudoRegistroC490 As String
            ConteudoRegistroC490 = String.Empty

            ConteudoRegistroC490 &= "|C490|"
            ConteudoRegistroC490 &= Format(DtInicio, "ddMMyyyy") & "|"
            ConteudoRegistroC490 &= Format(DtFinal, "ddMMyyyy") & "|"
            ConteudoRegistroC490 &= "2D" & "|"

            ' Even this single line counts toward the block total and the C490 total.
            QtLinhasBlocoC += 1
            QtRegistroC490 += 1
            ConteudoArquivoStringBuilder.AppendLine(ConteudoRegistroC490)

        Catch exception As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C490 (Consolidação de Documentos " &
                       "Emitidos por ECF); " & exception.Message)
        End Try
    End Sub

    ' C - Registro C491: Identificação dos Itens dos Documentos Emitidos por ECF
    Private Sub _geraRegistroC491(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim ConteudoRegistroC491 As String
        Dim ISpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        ' This stays Nothing until the query returns, so the Finally test skips the close if the
        ' query call fails.
        Dim SpedCofinsDr As Common.DbDataReader

        Try
            ' C491 and C495 each run this same query separately. C491 writes the PIS columns of
            ' each row and C495 writes the COFINS columns.
            SpedCofinsDr = ISpedCofinsDAL._registroSpedC491e495SpedPisCofins(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)
            Do While SpedCofinsDr.Read
                ConteudoRegistroC491 = String.Empty

                ConteudoRegistroC491 &= "|C491|"
                ConteudoRegistroC491 &= CStr(SpedCofinsDr("CdProduto")) & "|"
                ' The CST code is padded to two digits. The CFOP that follows is concatenated
                ' exactly as the database returns it.
                ConteudoRegistroC491 &= Format(SpedCofinsDr("NoCstSaida"), "00") & "|"
                ConteudoRegistroC491 &= SpedCofinsDr("CdCfop") & "|"
                ConteudoRegistroC491 &= Format(SpedCofinsDr("VlTotal"), "########0.00") & "|"
                ConteudoRegistroC491 &= Format(SpedCofinsDr("VlBaseCalculo"), "########0.00") & "|"
                ' The PIS rate is written only when the row has a positive base. Otherwise the
                ' rate field becomes "0.00".
                If SpedCofinsDr("VlBaseCalculo") > 0 Then
                    ConteudoRegistroC491 &= Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|"
                Else
                    ConteudoRegistroC491 &= Format(0, "##0.00") & "|"
                End If
                ConteudoRegistroC491 &= "" & "|"
                ConteudoRegistroC491 &= "" & "|"
                ' Unlike C481, the PIS amount is taken from the VlPis column rather than computed
                ' from base and rate.
                ConteudoRegistroC491 &= Format(SpedCofinsDr("VlPis"), "########0.00") & "|"
                ' The account comes from each row, not from the parameter object that C481/C485
                ' use.
                ConteudoRegistroC491 &= SpedCofinsDr("DsIdentificacaoContaContabil") & "|"

                ' Both counters are raised once per line appended.
                QtLinhasBlocoC += 1
                QtRegistroC491 += 1
                ConteudoArquivoStringBuilder.AppendLine(ConteudoRegistroC491)

            Loop

        Catch Exception As Exception
            ' Only the original message text is kept in the new exception's message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C491; " & Exception.Message)
        Finally
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If

        End Try

    End Sub

    ' C - Registro C495: Identificação dos Itens dos Documentos Emitidos por ECF
    Private Sub _geraRegistroC495(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim ConteudoRegistroC495 As String
        Dim ISpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        ' This stays Nothing until the query returns, so the Finally test skips the close if the
        ' query call fails.
        Dim SpedCofinsDr As Common.DbDataReader

        Try
            ' This is the same query as C491, so the two record types list the same items, each
            ' with its own tax's columns.
            SpedCofinsDr = ISpedCofinsDAL._registroSpedC491e495SpedPisCofins(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)
            Do While SpedCofinsDr.Read
                ConteudoRegistroC495 = String.Empty

                ConteudoRegistroC495 &= "|C495|"
                ConteudoRegistroC495 &= CStr(SpedCofinsDr("CdProduto")) & "|"
                ConteudoRegistroC495 &= Format(SpedCofinsDr("NoCstSaida"), "00") & "|"
                ConteudoRegistroC495 &= SpedCofinsDr("CdCfop") & "|"
                ConteudoRegistroC495 &= Format(SpedCofinsDr("VlTotal"), "########0.00") & "|"
                ConteudoRegistroC495 &= Format(SpedCofinsDr("VlBaseCalculo"), "########0.00") & "|"
                ' The COFINS rate is written only for a positive base. A base of zero or less
                ' gives "0.00".
                If SpedCofinsDr("VlBaseCalculo") > 0 Then
                    ConteudoRegistroC495 &= Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|"
                Else
                    ConteudoRegistroC495 &= Format(0, "##0.00") & "|"
                End If
                ConteudoRegistroC495 &= "" & "|"
                ConteudoRegistroC495 &= "" & "|"
                ' The COFINS amount comes from the VlCofins column, not from base × rate.
                ConteudoRegistroC495 &= Format(SpedCofinsDr("VlCofins"), "########0.00") & "|"
                ' The account is read per row, as in C491.
                ConteudoRegistroC495 &= SpedCofinsDr("DsIdentificacaoContaContabil") & "|"

                ' Both counters are raised once per line appended.
                QtLinhasBlocoC += 1
                QtRegistroC495 += 1
                ConteudoArquivoStringBuilder.AppendLine(ConteudoRegistroC495)

            Loop

        Catch Exception As Exception
            ' Only the original message text is kept in the new exception's message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C495; " & Exception.Message)
        Finally
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If

        End Try

    End Sub

    ' C - Registro C499: Processamento de dados Armazenados em Meios Magnéticos
    Private Sub _geraRegistroC499(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer)


    End Sub

    ' C - Registro C500: NF Energia Elétrica, água, Gás. Modelo 06, 22, 28, 29 e Documentos de Entrada/Aquisição com Crédito – Modelos diversos
    Private Sub _geraRegistroC500(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal DtInicio As Date,
                                  ByVal DtFinal As Date)

        Dim ISpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        ' This starts as Nothing so the Finally block can test it even if the query call throws.
        Dim SpedCofinsDr As Common.DbDataReader = Nothing
        Dim ConteudoRegistroC500 As String
        ' Documents are buffered so the reader can be closed before C501/C505 run their own
        ' queries for each document.
        Dim ListaRegistroC500 As New List(Of RegistroC500CofinsVO)

        Try
            ' Rows are selected by user and by the period DtInicio to DtFinal.
            SpedCofinsDr = ISpedCofinsDAL._registroSpedC500(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)

            Do While SpedCofinsDr.Read

                Dim RegistroC500Vo As New RegistroC500CofinsVO

                With RegistroC500Vo

                    ' Null text columns become String.Empty and null amount columns become 0, so
                    ' later concatenation and formatting never see DBNull.
                    If SpedCofinsDr("CdFornecedor") IsNot DBNull.Value Then
                        .CdFornecedor = SpedCofinsDr("CdFornecedor")
                    Else
                        .CdFornecedor = String.Empty
                    End If
                    If SpedCofinsDr("NoEntrada") IsNot DBNull.Value Then
                        .NoEntrada = SpedCofinsDr("NoEntrada")
                    Else
                        .NoEntrada = String.Empty
                    End If
                    If SpedCofinsDr("DsModeloNF") IsNot DBNull.Value Then
                        .DsModeloNF = SpedCofinsDr("DsModeloNF")
                    Else
                        .DsModeloNF = String.Empty
                    End If
                    If SpedCofinsDr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = SpedCofinsDr("DsSerie")
                    Else
                        .DsSerie = String.Empty
                    End If
                    If SpedCofinsDr("CdSubSerie") IsNot DBNull.Value Then
                        .CdSubSerie = SpedCofinsDr("CdSubSerie")
                    Else
                        .CdSubSerie = String.Empty
                    End If
                    If SpedCofinsDr("NoNota") IsNot DBNull.Value Then
                        .NoNota = SpedCofinsDr("NoNota")
                    Else
                        .NoNota = String.Empty
                    End If
                    If SpedCofinsDr("DtEmissao") IsNot DBNull.Value Then
                        .DtEmissao = SpedCofinsDr("DtEmissao")
                    Else
                        .DtEmissao = String.Empty
                    End If
                    If SpedCofinsDr("DtSaida") IsNot DBNull.Value Then
                        .DtSaida = SpedCofinsDr("DtSaida")
                    Else
                        .DtSaida = String.Empty
                    End If
                    If SpedCofinsDr("VlTotal") IsNot DBNull.Value Then
                        .VlTotal = SpedCofinsDr("VlTotal")
                    Else
                        .VlTotal = 0
                    End If
                    If SpedCofinsDr("VlTotalConsumido") IsNot DBNull.Value Then
                        .VlTotalConsumido = SpedCofinsDr("VlTotalConsumido")
                    Else
                        .VlTotalConsumido = 0
                    End If
                    If SpedCofinsDr("VlDesconto") IsNot DBNull.Value Then
                        .VlDesconto = SpedCofinsDr("VlDesconto")
                    Else
                        .VlDesconto = 0
                    End If
                    If SpedCofinsDr("VlNaoTributado") IsNot DBNull.Value Then
                        .VlNaoTributado = SpedCofinsDr("VlNaoTributado")
                    Else
                        .VlNaoTributado = 0
                    End If
                    If SpedCofinsDr("VlCobradoNomeTerceiros") IsNot DBNull.Value Then
                        .VlCobradoNomeTerceiros = SpedCofinsDr("VlCobradoNomeTerceiros")
                    Else
                        .VlCobradoNomeTerceiros = 0
                    End If
                    If SpedCofinsDr("VlOutrasDespesas") IsNot DBNull.Value Then
                        .VlOutrasDespesas = SpedCofinsDr("VlOutrasDespesas")
                    Else
                        .VlOutrasDespesas = 0
                    End If
                    If SpedCofinsDr("VlBasCalIcms") IsNot DBNull.Value Then
                        .VlBasCalIcms = SpedCofinsDr("VlBasCalIcms")
                    Else
                        .VlBasCalIcms = 0
                    End If
                    If SpedCofinsDr("VlIcms") IsNot DBNull.Value Then
                        .VlIcms = SpedCofinsDr("VlIcms")
                    Else
                        .VlIcms = 0
                    End If
                    If SpedCofinsDr("VlBasCalIcmsST") IsNot DBNull.Value Then
                        .VlBasCalIcmsST = SpedCofinsDr("VlBasCalIcmsST")
                    Else
                        .VlBasCalIcmsST = 0
                    End If
                    If SpedCofinsDr("VlIcmsST") IsNot DBNull.Value Then
                        .VlIcmsST = SpedCofinsDr("VlIcmsST")
                    Else
                        .VlIcmsST = 0
                    End If
                    If SpedCofinsDr("VlPis") IsNot DBNull.Value Then
                        .VlPis = SpedCofinsDr("VlPis")
                    Else
                        .VlPis = 0
                    End If
                    If SpedCofinsDr("VlCofins") IsNot DBNull.Value Then
                        .VlCofins = SpedCofinsDr("VlCofins")
                    Else
                        .VlCofins = 0
                    End If
                    If SpedCofinsDr("DsChave") IsNot DBNull.Value Then
                        .DsChave = SpedCofinsDr("DsChave")
                    Else
                        .DsChave = String.Empty
                    End If
                End With
                ' List order is the reader's order, which becomes the order of the C500 lines.
                ListaRegistroC500.Add(RegistroC500Vo)

            Loop
            ' The reader is closed before the emitting loop, because the loop calls generators
            ' that open readers of their own.
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If

            For Each RegistroC500Vo As RegistroC500CofinsVO In ListaRegistroC500

                ConteudoRegistroC500 = String.Empty

                ConteudoRegistroC500 &= "|C500|"
                ConteudoRegistroC500 &= RegistroC500Vo.CdFornecedor & "|"
                ' PadLeft only adds zeros up to two characters. So "1" becomes "01", "" becomes
                ' "00", and longer model codes are unchanged.
                ConteudoRegistroC500 &= RegistroC500Vo.DsModeloNF.PadLeft(2, "0"c) & "|"
                ' This field is always the literal "00", whatever the document data holds.
                ConteudoRegistroC500 &= "00" & "|"
                If RegistroC500Vo.DsSerie Is DBNull.Value Then : ConteudoRegistroC500 &= "|"
                Else : ConteudoRegistroC500 &= Trim(RegistroC500Vo.DsSerie) & "|"
                End If
                If RegistroC500Vo.CdSubSerie Is DBNull.Value Then : ConteudoRegistroC500 &= "|"
                Else : ConteudoRegistroC500 &= RegistroC500Vo.CdSubSerie & "|"
                End If
                ConteudoRegistroC500 &= RegistroC500Vo.NoNota & "|"
                ' Both the emission and exit dates use the same "ddMMyyyy" layout as the other
                ' records.
                ConteudoRegistroC500 &= Format(RegistroC500Vo.DtEmissao, "ddMMyyyy") & "|"
                ConteudoRegistroC500 &= Format(RegistroC500Vo.DtSaida, "ddMMyyyy") & "|"
                ' The amount written is the consumed total (VlTotalConsumido), not VlTotal.
                ' Several other columns read above are not written to this line.
                ConteudoRegistroC500 &= Format(RegistroC500Vo.VlTotalConsumido, "########0.00") & "|"
                ' The ICMS, PIS and COFINS amounts are written only when positive. A value of zero
                ' or less leaves its field empty instead of "0.00".
                If RegistroC500Vo.VlIcms > 0 Then
                    ConteudoRegistroC500 &= Format(RegistroC500Vo.VlIcms, "########0.00") & "|"
                Else
                    ConteudoRegistroC500 &= "" & "|"
                End If
                ' This field is always empty and sits between ICMS and PIS.
                ConteudoRegistroC500 &= "" & "|"
                If RegistroC500Vo.VlPis > 0 Then
                    ConteudoRegistroC500 &= Format(RegistroC500Vo.VlPis, "########0.00") & "|"
                Else
                    ConteudoRegistroC500 &= "" & "|"
                End If
                If RegistroC500Vo.VlCofins > 0 Then
                    ConteudoRegistroC500 &= Format(RegistroC500Vo.VlCofins, "########0.00") & "|"
                Else
                    ConteudoRegistroC500 &= "" & "|"
                End If
                If RegistroC500Vo.DsChave <> String.Empty Then
                    ConteudoRegistroC500 &= RegistroC500Vo.DsChave & "|"
                Else
                    ConteudoRegistroC500 &= "" & "|"
                End If

                ' The counters are raised before the children run, so the C500 line is counted
                ' ahead of its own detail lines.
                QtLinhasBlocoC += 1
                QtRegistroC500 += 1

                ConteudoArquivoStringBuilder.AppendLine(ConteudoRegistroC500)

                ' Each document's C501 lines and then C505 lines are written directly below its
                ' C500 line. They are keyed by the entry number, which is String.Empty when the
                ' column was null.
                _geraRegistroC501(ConteudoArquivoStringBuilder, CdPessoaUsuaria, RegistroC500Vo.NoEntrada)
                _geraRegistroC505(ConteudoArquivoStringBuilder, CdPessoaUsuaria, RegistroC500Vo.NoEntrada)

            Next

        Catch exception As Exception
            ' Only the original message text is kept in the new exception's message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C500 (NF Energia Elétrica, água, " &
                                "Gás e Documentos de Entrada/Aquisição com Crédito); " & exception.Message)
        Finally
            ' This is the failure-path close. On success the reader was already closed before the
            ' emitting loop.
            If SpedCofinsDr IsNot Nothing Then : SpedCofinsDr.Close() : End If
        End Try

    End Sub

End Class
