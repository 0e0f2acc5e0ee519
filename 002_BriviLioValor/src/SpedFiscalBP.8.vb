' Writes the C-block lines of a SPED Fiscal text file into a shared StringBuilder as
' pipe-delimited lines, one per database row, for records C197, C300, C310, C320/C321, C400/C405
' and C410. Each method gets a data access object from FabricaDeDados and runs one query through
' BDados. It then either formats rows straight from the reader or first copies them into value
' objects, closes the reader and writes afterwards. Parent methods call child methods per row, so
' child lines land right after their parent: C320 calls C321, C400 calls C405, and C405 calls
' C410, C420, C460 and C490. Every written line raises the class-level QtLinhasBlocoC counter and
' the counter of its own record.
Imports System.Text
Imports BriviLio.Valor.DAL

Partial Public Class SpedFiscalBP

    ''' <summary>
    ''' Builds the C197 lines for one note sequence within an operation and date range. All rows are
    ''' first read into RegistroC197VO objects, with DBNull columns replaced by defaults, so the
    ''' text is formatted only after the reader is closed.
    ''' </summary>
    Private Sub _geraRegistroC197(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdOperacao As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal CdSequencialNota As Integer)
        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim RegistrosC197 As New List(Of RegistroC197VO)
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                ' The query is filtered by the user company, operation, period and note sequence.
                ' An empty result writes nothing and leaves the counters unchanged.
                DrSpedFiscal = ._registroSpedC197(BDados, Contexto.CdPessoaUsuaria, CdOperacao, DtInicio, DtFinal,
                                                  CdSequencialNota)
                Do While DrSpedFiscal.Read
                    Dim novoRegistro As New RegistroC197VO
                    With novoRegistro
                        If DrSpedFiscal("CdAjuste") IsNot DBNull.Value Then
                            .CdAjuste = DrSpedFiscal("CdAjuste")
                        Else
                            ' A missing adjustment code falls back to this fixed code instead of a
                            ' blank field, so each C197 line carries a code.
                            .CdAjuste = "MG70000001"
                        End If
                        If DrSpedFiscal("DsComplementar") IsNot DBNull.Value Then
                            .DsComplementar = DrSpedFiscal("DsComplementar")
                        Else
                            .DsComplementar = String.Empty
                        End If
                        If DrSpedFiscal("CdProdutoItem") IsNot DBNull.Value Then
                            .CdProdutoItem = DrSpedFiscal("CdProdutoItem")
                        Else
                            ' Zero here means no item; the writer below turns it into an empty
                            ' field.
                            .CdProdutoItem = 0
                        End If
                        If DrSpedFiscal("VlBaseCalculoDiferencaAliquotaICMS") IsNot DBNull.Value Then
                            .VlBaseCalculoDiferencaAliquotaICMS = DrSpedFiscal("VlBaseCalculoDiferencaAliquotaICMS")
                        Else
                            .VlBaseCalculoDiferencaAliquotaICMS = 0
                        End If
                        If DrSpedFiscal("TxDiferencaAliquotaIcms") IsNot DBNull.Value Then
                            .TxDiferencaAliquotaIcms = DrSpedFiscal("TxDiferencaAliquotaIcms")
                        Else
                            .TxDiferencaAliquotaIcms = 0
                        End If
                        If DrSpedFiscal("VlDiferencaICMS") IsNot DBNull.Value Then
                            .VlDiferencaICMS = DrSpedFiscal("VlDiferencaICMS")
                        Else
                            .VlDiferencaICMS = 0
                        End If
                        If DrSpedFiscal("VlOutrasDiferencaAliquota") IsNot DBNull.Value Then
                            .VlOutrasDiferencaAliquota = DrSpedFiscal("VlOutrasDiferencaAliquota")
                        Else
                            .VlOutrasDiferencaAliquota = 0
                        End If
                    End With
                    RegistrosC197.Add(novoRegistro)
                Loop
                ' Closing here releases the reader before the write loop starts. The Finally block
                ' closes it again, which also covers a failure partway through reading.
                If DrSpedFiscal IsNot Nothing Then DrSpedFiscal.Close()

                'Gera o arquivo
                For Each registroC197 In RegistrosC197
                    ' Each field is followed by a pipe, so the line starts and ends with "|" and a
                    ' blank value shows up as two adjacent pipes.
                    linha = "|C197|"
                    linha &= registroC197.CdAjuste & "|"
                    linha &= registroC197.DsComplementar & "|"
                    ' Only positive item codes are written. A value of 0 or less produces an empty
                    ' field, i.e. two pipes in a row.
                    If registroC197.CdProdutoItem > 0 Then
                        linha &= registroC197.CdProdutoItem.ToString & "|"
                    Else
                        linha &= "|"
                    End If
                    ' The "########0.00" mask gives at least one integer digit, exactly two
                    ' decimals and no grouping, e.g. 1234.5 becomes 1234.50 and 0.256 becomes
                    ' 0.26. The decimal separator comes from the current culture.
                    linha &= Format(registroC197.VlBaseCalculoDiferencaAliquotaICMS, "########0.00") & "|"
                    ' The rate uses the same two decimals with a shorter mask, e.g. 18 becomes
                    ' 18.00 and 4 becomes 4.00.
                    linha &= Format(registroC197.TxDiferencaAliquotaIcms, "##0.00") & "|"
                    linha &= Format(registroC197.VlDiferencaICMS, "########0.00") & "|"
                    linha &= Format(registroC197.VlOutrasDiferencaAliquota, "########0.00") & "|"
                    ' Both counters are class fields shared by all generators of this block and
                    ' rise once per written line.
                    QtLinhasBlocoC += 1
                    QtRegistroC197 += 1
                    ConteudoArquivoStringBuilder.AppendLine(linha)
                Next
            End With
        Catch ex As Exception
            ' Only the message text is carried into the new exception, with the record name as a
            ' prefix. With nested generators the prefixes stack, so a C405 failure that reaches
            ' the C400 handler reads as the C400 prefix, then the C405 prefix, then the original
            ' message.
            Throw New Exception("Houve erro ao gerar os registrosC197 (Ajustes e outras obrigações tributárias); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one C300 line per row returned for the period, straight from the reader, with no
    ''' value-object stage.
    ''' </summary>
    Private Sub _geraRegistroC300(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date,
                                  ByVal DtFinal As Date)

        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                DrSpedFiscal = ._registroSpedC300(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

                Do While DrSpedFiscal.Read

                    linha = String.Empty

                    linha &= "|"
                    linha &= "C300|"
                    ' Forces the model to two characters. A numeric 2 formats as 02, and PadRight
                    ' with Chr(48), the character "0", appends zeros only while the result is
                    ' shorter than two characters.
                    linha &= Format(DrSpedFiscal("DsModeloNF"), "00").PadRight(2, Chr(48)) & "|"

                    ' The series is trimmed of surrounding spaces. A null series or a null
                    ' sub-series each yields an empty field, so the column count stays fixed.
                    If Not IsDBNull(DrSpedFiscal("DsSerie")) Then
                        linha &= Trim(DrSpedFiscal("DsSerie")) & "|"
                    Else
                        linha &= "|"
                    End If

                    If IsDBNull(DrSpedFiscal("CdSubSerie")) Then
                        linha &= "|"
                    Else
                        linha &= DrSpedFiscal("CdSubSerie").ToString & "|"
                    End If

                    linha &= DrSpedFiscal("NoNotaInicial").ToString & "|"
                    linha &= DrSpedFiscal("NoNotaFinal").ToString & "|"
                    ' The date is written as two-digit day, two-digit month and four-digit year,
                    ' with no separators.
                    linha &= Format(DrSpedFiscal("DtEmissao"), "ddMMyyyy") & "|"
                    linha &= Format(DrSpedFiscal("VlTotalLiquido"), "########0.00") & "|"
                    ' These two value fields are written as 0.00 on every line rather than taken
                    ' from the query.
                    linha &= Format(0, "########0.00") & "|"
                    linha &= Format(0, "########0.00") & "|"
                    ' The last field is a fixed literal, the same on each C300 line.
                    linha &= "MG030003|"

                    QtLinhasBlocoC += 1
                    QtRegistroC300 += 1

                    ConteudoArquivoStringBuilder.AppendLine(linha)
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C300 (Resumo diário NF consumidor); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes one C310 line per note number returned for the given emission value and note type.
    ''' Each line holds only the record name and that number.
    ''' </summary>
    Private Sub _geraRegistroC310(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtEmissão As Integer, ByVal CdTipoNF As Integer)

        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                DrSpedFiscal = ._registroSpedC310(BDados, Contexto.CdPessoaUsuaria, DtEmissão, CdTipoNF)

                Do While DrSpedFiscal.Read

                    linha = String.Empty

                    linha &= "|"
                    linha &= "C310|"

                    linha &= DrSpedFiscal("NoNota").ToString & "|"

                    QtLinhasBlocoC += 1
                    QtRegistroC310 += 1

                    ConteudoArquivoStringBuilder.AppendLine(linha)
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C310 (Documento cancelado); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes one C320 summary line per row for the emission date and note type, and right after
    ''' each one calls _geraRegistroC321 so that its item lines sit directly beneath it. The query
    ''' receives only the date and type. The tax situation, CFOP and rate handed to each child call
    ''' come from the current row.
    ''' </summary>
    Private Sub _geraRegistroC320(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtEmissao As Date, ByVal CdTipoNF As Integer, ByVal NoSitTributaria As String, ByVal CdCfopItem As Integer, ByVal TxIcms As Decimal)

        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                DrSpedFiscal = ._registroSpedC320(BDados, Contexto.CdPessoaUsuaria, DtEmissao, CdTipoNF)

                Do While DrSpedFiscal.Read

                    linha = String.Empty

                    linha &= "|"
                    linha &= "C320|"

                    linha &= DrSpedFiscal("NoSitTributaria").ToString & "|"
                    linha &= DrSpedFiscal("CdCfopItem").ToString & "|"
                    linha &= Format(DrSpedFiscal("TxIcms"), "##0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlTotalItem"), "########0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlBaseCalculoIcms"), "########0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlIcms"), "########0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlReducaoBaseCalculo"), "########0.00") & "|"
                    ' The final field is left empty on each C320 line.
                    linha &= "|"

                    ConteudoArquivoStringBuilder.AppendLine(linha)

                    ' The row's situation, CFOP and rate are converted to String, Integer and
                    ' Decimal and passed on, so C321 selects only the items that belong to this
                    ' summary line.
                    _geraRegistroC321(ConteudoArquivoStringBuilder, CdTipoNF, DtEmissao, DrSpedFiscal("NoSitTributaria").ToString, Convert.ToInt32(DrSpedFiscal("CdCfopItem")), Convert.ToDecimal(DrSpedFiscal("TxIcms")))

                    ' The counters rise after the C321 lines are written, so this C320 line is
                    ' counted once no matter how many child lines it has.
                    QtLinhasBlocoC += 1
                    QtRegistroC320 += 1
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C320 ( consolidação diária dos valores das notas fiscais de venda ao consumidor); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes the item lines behind one C320 summary, selected by note type, emission date, tax
    ''' situation, CFOP and rate.
    ''' </summary>
    Private Sub _geraRegistroC321(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdTipoNF As Integer, ByVal DtEmissao As Date, ByVal NoSitTributaria As String, ByVal CdCfopItem As Integer, ByVal TxIcms As Decimal)

        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                ' The rate reaches the query as a whole number. Convert.ToInt32 rounds half to
                ' even, so 18.00 becomes 18, 12.5 becomes 12 and 7.6 becomes 8.
                DrSpedFiscal = ._registroSpedC321(BDados, CdTipoNF, DtEmissao, NoSitTributaria, CdCfopItem,
                                                  Convert.ToInt32(TxIcms))

                Do While DrSpedFiscal.Read

                    linha = String.Empty

                    linha &= "|"
                    linha &= "C321|"
                    linha &= DrSpedFiscal("CdProduto").ToString & "|"
                    ' Quantity keeps three decimals, e.g. 2 becomes 2.000 and 1.5 becomes 1.500.
                    linha &= Format(DrSpedFiscal("QtUnidade"), "##0.000") & "|"
                    linha &= DrSpedFiscal("CdUnidade").ToString & "|"
                    linha &= Format(DrSpedFiscal("VlTotalItem"), "########0.00") & "|"
                    ' This field is written as 0.00 on each line instead of being read from the
                    ' row.
                    linha &= Format(0, "########0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlBaseCalculoIcms"), "########0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlIcms"), "########0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlPis"), "########0.00") & "|"
                    linha &= Format(DrSpedFiscal("VlCofins"), "########0.00") & "|"

                    QtLinhasBlocoC += 1
                    QtRegistroC321 += 1

                    ConteudoArquivoStringBuilder.AppendLine(linha)
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C321 ( detalhamento dos itens da consolidação diária dos valores das NF de venda a consumidor); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reads the period's ECF equipment into RegistroC400CofinsVO objects. Then, for each piece of
    ''' equipment, it writes a C400 line followed by that equipment's C405 lines. DsPerfil is used
    ''' only to pass down to C405.
    ''' </summary>
    Private Sub _geraRegistroC400(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DsPerfil As String, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim RegistrosC400 As New List(Of RegistroC400CofinsVO)
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                DrSpedFiscal = ._registroSpedC400(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

                Do While DrSpedFiscal.Read
                    Dim novoRegistro As New RegistroC400CofinsVO

                    With novoRegistro
                        ' Missing model, serial and printer values fall back to 0. A null printer
                        ' number therefore leads the C405 query to look for printer 0.
                        If DrSpedFiscal("DsModeloECF") IsNot DBNull.Value Then
                            .DsModeloECF = DrSpedFiscal("DsModeloECF")
                        Else
                            .DsModeloECF = 0
                        End If
                        If DrSpedFiscal("NoSerie") IsNot DBNull.Value Then
                            .NoSerie = DrSpedFiscal("NoSerie")
                        Else
                            .NoSerie = 0
                        End If
                        If DrSpedFiscal("NoImpressora") IsNot DBNull.Value Then
                            .NoImpressora = DrSpedFiscal("NoImpressora")
                        Else
                            .NoImpressora = 0
                        End If
                    End With
                    RegistrosC400.Add(novoRegistro)
                Loop
                If DrSpedFiscal IsNot Nothing Then DrSpedFiscal.Close()

                'Gera o arquivo
                For Each registroc400 In RegistrosC400
                    ' Raises a progress event with the serial before each piece of equipment is
                    ' written, so a listener can show which record is being added.
                    RaiseEvent AndamentoDetalheRegistro("Incluindo registro C400 - Nº: " & registroc400.NoSerie.ToString)

                    linha = String.Empty

                    linha &= "|"
                    linha &= "C400|"
                    ' The second field is the same fixed text on each C400 line.
                    linha &= "2D|"
                    linha &= Trim(registroc400.DsModeloECF) & "|"
                    linha &= Trim(registroc400.NoSerie) & "|"
                    linha &= registroc400.NoImpressora.ToString & "|"

                    ConteudoArquivoStringBuilder.AppendLine(linha)

                    ' The printer number ties the C405 query to this equipment, and its lines are
                    ' appended right after this C400 line.
                    _geraRegistroC405(ConteudoArquivoStringBuilder, registroc400.NoImpressora, DtInicio, DtFinal,
                                      DsPerfil)
                    QtLinhasBlocoC += 1
                    QtRegistroC400 += 1
                Next
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C400 (Equipamento ECF); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reads one printer's Z-reduction rows for the period into RegistroC405CofinsVO objects and
    ''' closes the reader. It then writes each C405 line and, on days with sales, that day's child
    ''' records.
    ''' </summary>
    Private Sub _geraRegistroC405(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal NoImpressora As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal DsPerfil As String)

        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim RegistrosC405 As New List(Of RegistroC405CofinsVO)
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                DrSpedFiscal = ._registroSpedC405(BDados, Contexto.CdPessoaUsuaria, NoImpressora, DtInicio, DtFinal)
                Do While DrSpedFiscal.Read
                    Dim novoRegistro As New RegistroC405CofinsVO
                    With novoRegistro
                        If DrSpedFiscal("DtMovimento") IsNot DBNull.Value Then
                            .DtMovimento = DrSpedFiscal("DtMovimento")
                        Else
                            .DtMovimento = "0"
                        End If
                        If DrSpedFiscal("NoContadorReinicioDeOperacao") IsNot DBNull.Value Then
                            .NoContadorReinicioDeOperacao = DrSpedFiscal("NoContadorReinicioDeOperacao")
                        Else
                            .NoContadorReinicioDeOperacao = 0
                        End If
                        If DrSpedFiscal("QtContReducoes") IsNot DBNull.Value Then
                            .QtContReducoes = DrSpedFiscal("QtContReducoes")
                        Else
                            .QtContReducoes = 0
                        End If
                        If DrSpedFiscal("QtContOperacoes") IsNot DBNull.Value Then
                            .QtContOperacoes = DrSpedFiscal("QtContOperacoes")
                        Else
                            .QtContOperacoes = 0
                        End If
                        If DrSpedFiscal("VlGTotalFinal") IsNot DBNull.Value Then
                            .VlGTotalFinal = DrSpedFiscal("VlGTotalFinal")
                        Else
                            .VlGTotalFinal = 0
                        End If
                        If DrSpedFiscal("VlVendaBruta") IsNot DBNull.Value Then
                            .VlVendaBruta = DrSpedFiscal("VlVendaBruta")
                        Else
                            .VlVendaBruta = 0
                        End If
                    End With
                    RegistrosC405.Add(novoRegistro)
                Loop
                If DrSpedFiscal IsNot Nothing Then DrSpedFiscal.Close()

                'Gera o arquivo
                For Each registroc405 In RegistrosC405

                    linha = String.Empty

                    linha &= "|"
                    linha &= "C405|"
                    ' The movement date is written as ddMMyyyy, followed by the restart counter,
                    ' reduction counter, operation counter, final grand total and gross sales.
                    linha &= Format(registroc405.DtMovimento, "ddMMyyyy") & "|"
                    linha &= registroc405.NoContadorReinicioDeOperacao.ToString & "|"
                    linha &= registroc405.QtContReducoes.ToString & "|"
                    linha &= registroc405.QtContOperacoes.ToString & "|"
                    linha &= Format(registroc405.VlGTotalFinal, "########0.00") & "|"
                    linha &= Format(registroc405.VlVendaBruta, "########0.00") & "|"

                    ConteudoArquivoStringBuilder.AppendLine(linha)

                    ' Child records are generated only when gross sales are positive. A day with
                    ' 0.00 gross sales gets its C405 line and nothing beneath it.
                    If registroc405.VlVendaBruta > 0 Then
                        ' The children follow in a fixed order: C410, C420, C460 and C490. Each is
                        ' keyed by the reduction counter, movement date and printer number, so
                        ' their lines appear under this C405 line in that order.
                        _geraRegistroC410(ConteudoArquivoStringBuilder, registroc405.QtContReducoes,
                                          registroc405.DtMovimento, NoImpressora)
                        _geraRegistroC420(ConteudoArquivoStringBuilder, registroc405.QtContReducoes,
                                          registroc405.DtMovimento, NoImpressora, DsPerfil)
                        ' Only profile "A" gets C460 lines; any other profile value, including an
                        ' empty one, skips them.
                        If DsPerfil = "A" Then
                            _geraRegistroC460(ConteudoArquivoStringBuilder, registroc405.QtContReducoes,
                                              registroc405.DtMovimento, NoImpressora)
                        End If
                        _geraRegistroC490(ConteudoArquivoStringBuilder, registroc405.QtContReducoes, registroc405.DtMovimento, NoImpressora)
                    End If

                    QtLinhasBlocoC += 1
                    QtRegistroC405 += 1

                Next
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C405 (Redução Z); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes the PIS and COFINS amounts of one Z-reduction, identified by reduction counter,
    ''' movement date and printer number.
    ''' </summary>
    Private Sub _geraRegistroC410(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal QtContReducoes As Integer,
                                  ByVal DtMovimento As Date, ByVal NoImpressora As Integer)
        Dim ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DrSpedFiscal As Common.DbDataReader = Nothing
        Dim linha As String

        Try

            'Carrega os valores
            With ISpedFiscalDAL
                DrSpedFiscal = ._registroSpedC410(BDados, Contexto.CdPessoaUsuaria, QtContReducoes, DtMovimento,
                                                  NoImpressora)

                Do While DrSpedFiscal.Read

                    linha = String.Empty

                    'C410
                    linha &= "|"
                    linha &= "C410|"
                    ' The amount is the taxed sales value multiplied by the company rate read as a
                    ' percentage. For example, 1000.00 at a PIS rate of 1.65 gives 1000 × 0.0165 =
                    ' 16.50, which is then formatted with two decimals.
                    linha &= Format(DrSpedFiscal("VlVendaTributadaPorPis") * (Contexto.EmpresaUsuariaBO.TxPis / 100),
                                    "########0.00").ToString & "|"
                    ' COFINS follows the same rule with the company COFINS rate, e.g. 1000.00 at
                    ' 7.6 gives 76.00.
                    linha &= Format(DrSpedFiscal("VlVendaTributadaPorCofins") * (Contexto.EmpresaUsuariaBO.TxCofins / 100),
                                    "########0.00").ToString & "|"

                    QtLinhasBlocoC += 1
                    QtRegistroC410 += 1

                    ConteudoArquivoStringBuilder.AppendLine(linha)
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C410 (Pis e Cofins do dia); " & ex.Message)
        Finally
            If DrSpedFiscal IsNot Nothing Then
                DrSpedFiscal.Close()
            End If
        End Try
    End Sub


End Class
