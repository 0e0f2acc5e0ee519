' Turns query results into pipe-delimited PIS/Pasep and Cofins block C lines (C181, C185, C190
' with C191/C195, C380 with C381/C385, C400) and appends them to one shared StringBuilder. Each
' generator gets a fresh data-access object from FabricaDeDados and opens a DbDataReader on
' Me.BDados. It formats each row into one line, raises QtLinhasBlocoC and its own per-register
' counter, and appends the line. Parent generators call their child generators right after writing
' each parent line, so children follow their parent in the output. Any error is rethrown with a
' register-specific message, and readers are closed in Finally.
#Region "Imports"

Imports System.Text
Imports Microsoft.VisualBasic.FileIO

Imports BriviLio.Valor.RegistroCF.SpedCofins.ContextoEfdCofins
Imports BriviLio.Valor.Comum
Imports System.Data.Common
#End Region

Partial Public Class SpedCofinsBP

    'A VARIÁVEL ConteudoArquivoStringBuilder É PASSADA PARA AS FUNÇÃO GERADORA DO ARQUIVO. 
    'NO FIM É GRAVADA NO ARQUIVO TEXTO PELA FUNÇÃO GravarConteudoStringBuilderTXT(), PARA 
    'NÃO TER O PROBLEMA DE ALOCAÇÃO DA MEMÓRIA FÍSICA.

    Private Sub _geraRegistroC181(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal CdProduto As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)

        ' The rows come from _registroSpedC181, filtered by company, product and period. Each row
        ' becomes one line in column order: CST, CFOP, total, a fixed zero, base, rate, two empty
        ' fields, PIS value and account.
        Dim cmdSpedCofinsRegistroC185 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC185 As DbDataReader
        Dim Linha As String

        Try
            RegistroC185 = cmdSpedCofinsRegistroC185._registroSpedC181(Me.BDados, CdPessoaUsuaria, CdProduto, DtInicio, DtFinal)

            While RegistroC185.Read()

                Linha = String.Empty

                Linha += ("|C181|")
                ' Format "00" pads the CST to two digits, so 1 becomes "01" and 50 stays "50".
                Linha += Format(RegistroC185("NoCstSaida"), "00") & "|"
                Linha += (RegistroC185("CdCfopItem") & "|")
                ' "########0.00" always keeps at least one integer digit and exactly two decimals,
                ' so 1234.5 becomes "1234.50" and 0.5 becomes "0.50". VB Format takes the decimal
                ' separator from the current culture.
                Linha += Format(RegistroC185("VlTotal"), "########0.00") & "|"

                ' Format(0, ...) writes the fixed text "0.00" (or its culture equivalent) in the
                ' column between total and base, whatever the row holds.
                Linha += Format(0, "########0.00") & "|"
                Linha += Format(RegistroC185("VlBaseCalculo"), "########0.00") & "|"

                If RegistroC185("VlBaseCalculo") > 0 Then
                    Linha += Format(RegistroC185("TxPis"), "##0.00") & "|"
                Else
                    Linha += Format(RegistroC185("TxPis"), "##0.00") & "|"
                End If

                ' The two appends produce two consecutive empty fields between the rate and the
                ' tax value, so later columns keep their positions.
                Linha += "|"
                Linha += "|"

                Linha += (Format(RegistroC185("VlPis"), "########0.00") & "|")

                Linha += (RegistroC185("DsIdentificacaoContaContabil") & "|")

                ' QtLinhasBlocoC is shared by every generator here and counts every block C line.
                ' QtRegistroC181 counts only this register. Both counters rise once per appended
                ' line, so they match what was written.
                QtLinhasBlocoC += 1
                Me.QtRegistroC181 += 1

                ConteudoArquivoStringBuilder.AppendLine(Linha)

            End While

        Catch e As Exception
            ' Only the inner exception's message text is kept in the new exception. Its type and
            ' stack trace are not attached.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C181 (Detalhamento da Consolidação PIS/Pasep - Operações de Vendas); " + e.Message)
        Finally
            ' The reader is closed even when formatting or appending throws partway through, so
            ' the connection is not left with an open reader.
            If RegistroC185 IsNot Nothing Then
                RegistroC185.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors the C181 generator, but takes the rate and tax value from the TxCofins and
    ''' VlCofins columns of _registroSpedC185. The field layout is the same: CST, CFOP, total, fixed
    ''' zero, base, rate, two empty fields, value and account.
    ''' </summary>
    Private Sub _geraRegistroC185(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal CdProduto As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)

        Dim cmdSpedCofinsRegistroC185 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC185 As DbDataReader
        Dim Linha As String

        Try
            RegistroC185 = cmdSpedCofinsRegistroC185._registroSpedC185(Me.BDados, CdPessoaUsuaria, CdProduto, DtInicio, DtFinal)

            While RegistroC185.Read()

                Linha = String.Empty

                Linha += ("|C185|")
                Linha += Format(RegistroC185("NoCstSaida"), "00") & "|"
                Linha += (RegistroC185("CdCfopItem") & "|")
                Linha += Format(RegistroC185("VlTotal"), "########0.00") & "|"

                Linha += Format(0, "########0.00") & "|"
                Linha += Format(RegistroC185("VlBaseCalculo"), "########0.00") & "|"
                ' "##0.00" keeps two decimals for the rate, so 7.6 becomes "7.60".
                Linha += Format(RegistroC185("TxCofins"), "##0.00") & "|"

                Linha += "|"
                Linha += "|"

                Linha += (Format(RegistroC185("VlCofins"), "########0.00") & "|")

                Linha += (RegistroC185("DsIdentificacaoContaContabil") & "|")

                ' This adds to the same shared block C total as the other generators, plus the
                ' separate QtRegistroC185 counter.
                QtLinhasBlocoC += 1
                Me.QtRegistroC185 += 1

                ConteudoArquivoStringBuilder.AppendLine(Linha)

            End While

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C185 (Detalhamento da Consolidação Cofins - Operações de Vendas); " + e.Message)
        Finally
            If RegistroC185 IsNot Nothing Then
                RegistroC185.Close()
            End If
        End Try
    End Sub

    Private Sub _geraRegistroC188(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer)

    End Sub

    ''' <summary>
    ''' Reads one consolidation row per product for the period. Each row is written as a C190 line,
    ''' followed at once by that product's C191 lines and then its C195 lines. The output therefore
    ''' interleaves parent and children.
    ''' </summary>
    Private Sub _geraRegistroC190(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)

        Dim cmdSpedCofinsRegistroC190 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC190 As DbDataReader
        Dim Linha As String

        Try
            RegistroC190 = cmdSpedCofinsRegistroC190._registroSpedC190PisCofins(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)

            While RegistroC190.Read()

                Linha = String.Empty
                Linha += ("|C190|")
                ' The second field is always the literal "55", never read from the row.
                Linha += ("55" & "|")

                ' "ddMMyyyy" writes day, month and four-digit year with no separators.
                Linha += (Format(RegistroC190("DtEntregaInicial"), "ddMMyyyy") & "|")
                Linha += (Format(RegistroC190("DtEntregaFinal"), "ddMMyyyy") & "|")
                Linha += (CStr(RegistroC190("CdProduto")) & "|")

                ' The classification is written trimmed only when it is exactly 8 characters. Any
                ' other length, including empty, leaves that field blank.
                If Len(Trim(RegistroC190("DsClassificacaoFiscal"))) = 8 Then
                    Linha += (Trim(RegistroC190("DsClassificacaoFiscal")) & "|")
                Else
                    Linha += ("|")
                End If

                ' This always leaves an empty field between the classification and the total.
                Linha += ("|")

                Linha += (Format(RegistroC190("VlTotal"), "########0.00") & "|")

                QtLinhasBlocoC += 1
                Me.QtRegistroC190 += 1

                ' The parent line is appended before the child generators run, so C191 and C195
                ' lines land directly under their C190 line.
                ConteudoArquivoStringBuilder.AppendLine(Linha)


                ' The C190 reader stays open while these calls open their own readers on the same
                ' BDados. Each child is filtered by this row's CdProduto and the same period.
                Me._geraRegistroC191(ConteudoArquivoStringBuilder, CdPessoaUsuaria, RegistroC190("CdProduto"), DtInicio, DtFinal)
                Me._geraRegistroC195(ConteudoArquivoStringBuilder, CdPessoaUsuaria, RegistroC190("CdProduto"), DtInicio, DtFinal)

            End While

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C190 (Consolidação de NFe); " + e.Message)
        Finally
            If RegistroC190 IsNot Nothing Then
                RegistroC190.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Detail lines for one product, called from _geraRegistroC190 with its CdProduto. Each row
    ''' carries the counterpart document (after ValidarCampo.RetirarMarcadores), CST, CFOP, amounts,
    ''' PIS rate and value, and account.
    ''' </summary>
    Private Sub _geraRegistroC191(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal CdProduto As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)

        Dim cmdSpedCofinsRegistroC191 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC191 As DbDataReader
        Dim Linha As String

        Try
            RegistroC191 = cmdSpedCofinsRegistroC191._registroSpedC191PisCofins(Me.BDados, CdPessoaUsuaria, CdProduto, DtInicio, DtFinal)

            While RegistroC191.Read()

                Linha = String.Empty

                Linha += ("|C191|")
                Linha += (ValidarCampo.RetirarMarcadores(RegistroC191("CdCgcCpf")) & "|")
                ' A row with CST 50 and a zero base is written as CST "70". For example, CST 50
                ' with base 0 gives "70", CST 50 with base 100 gives "50", and CST 1 gives "01".
                ' `And` evaluates both comparisons.
                If RegistroC191("NoCstEntrada") = 50 And RegistroC191("VlBaseCalculo") = 0 Then
                    Linha += (Format(70, "00") & "|")
                Else
                    Linha += (Format(RegistroC191("NoCstEntrada"), "00") & "|")
                End If

                Linha += (RegistroC191("CdCfopItem") & "|")
                Linha += Format(RegistroC191("VlTotal"), "########0.00") & "|"

                ' As in C181, the column after the total is the fixed "0.00".
                Linha += Format(0, "########0.00") & "|"
                Linha += Format(RegistroC191("VlBaseCalculo"), "########0.00") & "|"
                ' The rate is read per row from TxPis, unlike C381, which uses the company-wide
                ' rate.
                Linha += Format(RegistroC191("TxPis"), "##0.00") & "|"

                Linha += "|"
                Linha += "|"

                Linha += (Format(RegistroC191("VlPis"), "########0.00") & "|")

                Linha += (RegistroC191("DsIdentificacaoContaContabil") & "|")

                QtLinhasBlocoC += 1
                ' This raises both the shared block C total and the C191 counter, once per
                ' appended line.
                Me.QtRegistroC191 += 1

                ConteudoArquivoStringBuilder.AppendLine(Linha)

            End While

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C191 (Detalhamento da Consolidação PIS/Pasep); " + e.Message)
        Finally
            If RegistroC191 IsNot Nothing Then
                RegistroC191.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The Cofins twin of _geraRegistroC191, called after it for the same product. Its layout is
    ''' the same, with TxCofins and VlCofins in place of the PIS columns.
    ''' </summary>
    Private Sub _geraRegistroC195(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal CdProduto As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)

        Dim cmdSpedCofinsRegistroC195 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC195 As DbDataReader
        Dim Linha As String

        Try
            RegistroC195 = cmdSpedCofinsRegistroC195._registroSpedC195PisCofins(Me.BDados, CdPessoaUsuaria, CdProduto, DtInicio, DtFinal)

            While RegistroC195.Read()

                Linha = String.Empty

                Linha += ("|C195|")
                ' ToString is applied to the RetirarMarcadores result before concatenation, which
                ' C191 does not do.
                Linha += (ValidarCampo.RetirarMarcadores(RegistroC195("CdCgcCpf")).ToString & "|")
                ' The same CST substitution as C191 applies: CST 50 with a zero base is written as
                ' "70".
                If RegistroC195("NoCstEntrada") = 50 And RegistroC195("VlBaseCalculo") = 0 Then
                    Linha += (Format(70, "00") & "|")
                Else
                    Linha += (Format(RegistroC195("NoCstEntrada"), "00") & "|")
                End If

                Linha += (RegistroC195("CdCfopItem") & "|")
                Linha += Format(RegistroC195("VlTotal"), "########0.00") & "|"

                Linha += Format(0, "########0.00") & "|"
                Linha += Format(RegistroC195("VlBaseCalculo"), "########0.00") & "|"
                ' Rate and value come from the row's TxCofins and VlCofins columns.
                Linha += Format(RegistroC195("TxCofins"), "##0.00") & "|"

                Linha += "|"
                Linha += "|"

                Linha += (Format(RegistroC195("VlCofins"), "########0.00") & "|")

                Linha += (RegistroC195("DsIdentificacaoContaContabil") & "|")

                QtLinhasBlocoC += 1
                ' Each appended line counts once toward the shared block C total and once toward
                ' QtRegistroC195.
                Me.QtRegistroC195 += 1

                ConteudoArquivoStringBuilder.AppendLine(Linha)

            End While

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C195 (Detalhamento da Consolidação Cofins); " + e.Message)
        Finally
            If RegistroC195 IsNot Nothing Then
                RegistroC195.Close()
            End If
        End Try
    End Sub

    Private Sub _geraRegistroC198(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer)

    End Sub


    Private Sub _geraRegistroC199(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                          ByVal CdPessoaUsuaria As Integer)

    End Sub

    ''' <summary>
    ''' Reads summary rows for the period. Each row is written as a C380 line with model, date
    ''' range, first and last document numbers, total and cancelled total. It then calls the C381
    ''' and C385 generators.
    ''' </summary>
    Private Sub _geraRegistroC380(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)

        Dim cmdSpedCofinsRegistroC380 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC380 As DbDataReader
        Dim Linha As String

        Try
            RegistroC380 = cmdSpedCofinsRegistroC380._registroSpedC380(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)

            While RegistroC380.Read()

                Linha = String.Empty

                Linha += ("|C380|")
                ' The model is left-padded with zeros to two characters, so "2" becomes "02".
                ' Values already two or more characters long are unchanged.
                Linha += (CStr(RegistroC380("DsModeloNF")).PadLeft(2, "0"c) & "|")
                ' Both dates use "ddMMyyyy" with no separators.
                Linha += (Format(RegistroC380("DtInicio"), "ddMMyyyy") & "|")
                Linha += (Format(RegistroC380("DtFinal"), "ddMMyyyy") & "|")

                Linha += (CStr(RegistroC380("NoNotaInicial")) & "|")
                Linha += (CStr(RegistroC380("NoNotaFinal")) & "|")

                Linha += (Format(RegistroC380("VlTotal"), "########0.00") & "|")
                ' The cancelled total uses the same two-decimal format as the total.
                Linha += (Format(RegistroC380("VlTotalCancelado"), "########0.00") & "|")

                QtLinhasBlocoC += 1
                Me.QtRegistroC380 += 1

                ConteudoArquivoStringBuilder.AppendLine(Linha)

                ' The children are passed only company and period, not any field of the current
                ' C380 row. Each C380 row therefore triggers the same C381 and C385 queries over
                ' the whole period.
                Me._geraRegistroC381(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)
                Me._geraRegistroC385(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal)

            End While

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C380 (Nota Fiscal de Venda a Consumidor Código 02); " + e.Message)
        Finally
            If RegistroC380 IsNot Nothing Then
                RegistroC380.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line per product row for the period. Unlike C191, the PIS rate, the PIS value and
    ''' the account come from Contexto rather than from the row.
    ''' </summary>
    Private Sub _geraRegistroC381(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)

        Dim cmdSpedCofinsRegistroC381 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC381 As DbDataReader
        Dim Linha As String

        Try
            RegistroC381 = cmdSpedCofinsRegistroC381._registroSpedC381(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)

            While RegistroC381.Read()

                Linha = String.Empty
                Linha += ("|C381|")
                ' The CST is padded to two digits and the product code is written as text.
                Linha += (Format(RegistroC381("NoCstSaida"), "00") & "|")
                Linha += (CStr(RegistroC381("CdProduto")) & "|")

                Linha += Format(RegistroC381("VlTotal"), "########0.00") & "|"

                Linha += Format(RegistroC381("VlBaseCalculo"), "########0.00") & "|"
                ' Every line uses the company's TxPis from Contexto.EmpresaUsuariaBO, whatever the
                ' row holds.
                Linha += Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|"
                Linha += "|"
                Linha += "|"

                ' PIS equals base times rate over 100, rounded to two decimals. For example, base
                ' 1000 at rate 1.65 gives 16.5, written "16.50". Math.Round with a digit count
                ' rounds midpoints to even.
                Linha += Format(System.Math.Round((RegistroC381("VlBaseCalculo") * Contexto.EmpresaUsuariaBO.TxPis) / 100, 2), "########0.00") & "|"

                ' The account identifier is the fixed value DsIdentificacaoContaContabilC381 from
                ' the parameters, the same on every line.
                Linha += Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilC381 & "|"

                QtLinhasBlocoC += 1
                Me.QtRegistroC381 += 1

                ' Each line raises QtLinhasBlocoC and QtRegistroC381.
                ConteudoArquivoStringBuilder.AppendLine(Linha)

            End While

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C381; " + e.Message)
        Finally
            If RegistroC381 IsNot Nothing Then
                RegistroC381.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' The Cofins counterpart of _geraRegistroC381. It uses the company's TxCofins and the
    ''' parameter account DsIdentificacaoContaContabilC385.
    ''' </summary>
    Private Sub _geraRegistroC385(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                    ByVal CdPessoaUsuaria As Integer, _
                                    ByVal DtInicio As Date, _
                                    ByVal DtFinal As Date)

        Dim cmdSpedCofinsRegistroC385 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim RegistroC385 As DbDataReader
        Dim Linha As String

        Try
            RegistroC385 = cmdSpedCofinsRegistroC385._registroSpedC385(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)

            While RegistroC385.Read()

                Linha = String.Empty
                Linha += ("|C385|")
                Linha += (Format(RegistroC385("NoCstSaida"), "00") & "|")
                Linha += (CStr(RegistroC385("CdProduto")) & "|")

                Linha += Format(RegistroC385("VlTotal"), "########0.00") & "|"

                Linha += Format(RegistroC385("VlBaseCalculo"), "########0.00") & "|"
                Linha += Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|"
                Linha += "|"
                Linha += "|"

                ' Cofins equals base times TxCofins over 100, rounded to two decimals. For
                ' example, base 200 at rate 7.6 gives 15.2, written "15.20".
                Linha += Format(System.Math.Round((RegistroC385("VlBaseCalculo") * Contexto.EmpresaUsuariaBO.TxCofins) / 100, 2), "########0.00") & "|"

                ' Every line carries the same account text from Contexto.ParametroSpedPisCofinsBO.
                Linha += Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilC385 & "|"

                QtLinhasBlocoC += 1
                ' Each line raises the shared block C total and QtRegistroC385.
                Me.QtRegistroC385 += 1

                ConteudoArquivoStringBuilder.AppendLine(Linha)

            End While

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C385; " + e.Message)
        Finally
            If RegistroC385 IsNot Nothing Then
                RegistroC385.Close()
            End If
        End Try
    End Sub

    Private Sub _geraRegistroC395(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer)

    End Sub

    Private Sub _geraRegistroC396(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer)

    End Sub

    ''' <summary>
    ''' Unlike the other parents, this generator reads every equipment row into a list and closes
    ''' the reader first. Only then does it write the C400 lines, each followed by that equipment's
    ''' C405 lines. So no reader from this query is open while C405 queries run.
    ''' </summary>
    Private Sub _geraRegistroC400(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal CdPessoaUsuaria As Integer, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)


        Dim cmdSpedCofinsRegistroC400 As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        ' The reader starts as Nothing, so the Finally check works even if the query call itself
        ' throws.
        Dim RegistroC400 As DbDataReader = Nothing
        Dim ListaRegistroC400Cofins As New List(Of RegistroC400CofinsVO)
        Dim Linha As String

        Try

            'Mudança de leitura do datareader para evitar problemas de acesso a outras tabelas 
            'durante a leitura

            RegistroC400 = cmdSpedCofinsRegistroC400._registroSpedC400(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)

            Dim VO As RegistroC400CofinsVO

            While RegistroC400.Read()

                ' A new VO is created per row, so each list entry holds that row's own values.
                VO = New RegistroC400CofinsVO()

                With VO

                    ' A DBNull model becomes 0, which Trim and Mid later turn into the text "0".
                    If RegistroC400("DsModeloECF") IsNot DBNull.Value Then
                        .DsModeloECF = RegistroC400("DsModeloECF")
                    Else
                        .DsModeloECF = 0
                    End If

                    ' A missing series is also stored as 0.
                    If RegistroC400("NoSerie") IsNot DBNull.Value Then
                        .NoSerie = RegistroC400("NoSerie")
                    Else
                        .NoSerie = 0
                    End If

                    ' A missing device number is stored as 0. That 0 is also what gets passed to
                    ' _geraRegistroC405.
                    If RegistroC400("NoImpressora") IsNot DBNull.Value Then
                        .NoImpressora = RegistroC400("NoImpressora")
                    Else
                        .NoImpressora = 0
                    End If


                End With

                ListaRegistroC400Cofins.Add(VO)
            End While

            ' The reader is closed here, before any C405 call, so child queries run with no open
            ' reader from this method.
            If RegistroC400 IsNot Nothing Then
                RegistroC400.Close()
            End If

            For Each LinhaRegistroC400Cofins As RegistroC400CofinsVO In ListaRegistroC400Cofins

                Linha = String.Empty
                Linha += ("|C400|")
                ' The model field is always the literal "2D".
                Linha += ("2D|")

                ' Trim then Mid(..., 1, 20) keep at most the first 20 characters. A 25-character
                ' model is cut to 20, and shorter values pass through whole.
                Linha += (Mid(Trim(LinhaRegistroC400Cofins.DsModeloECF), 1, 20) & "|")
                Linha += (Mid(Trim(LinhaRegistroC400Cofins.NoSerie), 1, 20) & "|")
                ' The device number is written as stored, without trimming or truncation.
                Linha += (LinhaRegistroC400Cofins.NoImpressora & "|")

                QtLinhasBlocoC += 1
                Me.QtRegistroC400 += 1


                ConteudoArquivoStringBuilder.AppendLine(Linha)

                ' C405 lines for this equipment follow its C400 line, filtered by NoImpressora and
                ' the same period.
                Me._geraRegistroC405(ConteudoArquivoStringBuilder, CdPessoaUsuaria, LinhaRegistroC400Cofins.NoImpressora, DtInicio, DtFinal)

            Next

        Catch e As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C400 (Equipamento ECF); " + e.Message)
        Finally
            ' This close covers failures inside the reading loop, before the explicit close above
            ' is reached.
            If RegistroC400 IsNot Nothing Then
                RegistroC400.Close()
            End If
        End Try
    End Sub


End Class
