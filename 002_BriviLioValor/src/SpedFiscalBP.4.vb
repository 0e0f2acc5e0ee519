' Builds lines of the fiscal file for registers 0450, 0460, 0990, B001, B990 and C001, appending
' each pipe-delimited line to the shared StringBuilder passed in by reference. Every line written
' also bumps instance counters such as QtLinhasBloco0 and the per-register totals, which the
' closing registers later print. Because of that, call order matters: 0990 must run after every
' other block 0 line, and B990 after B001. Data-driven registers query an ISpedFiscalDAL for the
' user in Contexto and the given date range. Any failure is rethrown as a new Exception whose
' message names the register.
Imports System.Math
Imports System.Text
Imports Newtonsoft
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class SpedFiscalBP

    ' contadores internos

    Private Sub _geraRegistro0450(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date,
                                  ByVal NoTipoSped As Comum.Enumerador.tipoSped,
                                  ByVal NoOpcaoTributacaoReceitaFederal As Comum.Enumerador.NoOpcaoTributacaoReceitaFederal,
                                  ByVal NaoCumulativoLucroReal As Boolean,
                                  ByVal IcExportaNotaConsumoPisCofins As Boolean,
                                  ByVal IcExportarNotaDeEntradaSemCredito As Boolean)

        ' The reader starts as Nothing so the Finally block can tell whether the query ever
        ' returned one.
        Dim Dados As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim RsDados As Common.DbDataReader = Nothing
        Dim RegLinha As String
        Dim ExisteConteudoNoProduto As Boolean = False
        Dim ExisteConteudoDadosAdicionais As Boolean = False
        Dim ExisteConteudoObservacao As Boolean = False
        Dim ContaRecConteudoNoProduto As Integer = 0
        Dim ContaRecConteudoDadosAdicionais As Integer = 0
        Dim ContaRecConteudoObservacao As Integer = 0

        Try
            RsDados = Dados._registroSped0450(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal, NoTipoSped, NoOpcaoTributacaoReceitaFederal,
                                              NaoCumulativoLucroReal, IcExportaNotaConsumoPisCofins, IcExportarNotaDeEntradaSemCredito)
            While RsDados.Read
                ' Only rows whose NoSituacao is 0 or 8 can produce output. All other rows are read
                ' and skipped.
                If RsDados.Item("NoSituacao") = 0 OrElse RsDados.Item("NoSituacao") = 8 Then
                    ' The flag limits the 01 line to one per call. For example, 50 qualifying rows
                    ' with a client id still yield a single 01 line.
                    If Not ExisteConteudoNoProduto Then
                        ' The DBNull test comes first, and AndAlso stops there on null. The
                        ' comparison with String.Empty therefore never receives DBNull.
                        If RsDados.Item("NmIdCliente") IsNot DBNull.Value AndAlso RsDados.Item("NmIdCliente") <> String.Empty Then
                            RegLinha = String.Empty
                            RegLinha &= "|"
                            RegLinha &= "0450|"
                            RegLinha &= "01|"
                            RegLinha &= "Observacao 1|"
                            ExisteConteudoNoProduto = True
                            ' Each written line counts toward both block 0 and register 0450.
                            ' _geraRegistro0990 later prints QtLinhasBloco0 as the block total.
                            Me.QtLinhasBloco0 += 1
                            Me.QtRegistro0450 += 1
                            ContaRecConteudoNoProduto += 1
                            ConteudoArquivoStringBuilder.AppendLine(RegLinha)
                        End If
                    End If
                    ' Rows with CdTipoNF 104 or 105 can still trigger the 01 line but never the 02
                    ' line.
                    If RsDados.Item("CdTipoNF") <> 104 AndAlso RsDados.Item("CdTipoNF") <> 105 Then
                        If Not ExisteConteudoDadosAdicionais Then
                            If RsDados.Item("NmObservacao") IsNot DBNull.Value AndAlso RsDados.Item("NmObservacao") <> String.Empty Then
                                RegLinha = String.Empty
                                RegLinha &= "|"
                                RegLinha &= "0450|"
                                RegLinha &= "02|"
                                RegLinha &= "Observacao 2|"
                                ExisteConteudoDadosAdicionais = True
                                Me.QtLinhasBloco0 += 1
                                Me.QtRegistro0450 += 1
                                ContaRecConteudoDadosAdicionais += 1
                                ConteudoArquivoStringBuilder.AppendLine(RegLinha)
                            End If
                        End If
                    End If
                End If
            End While
        Catch ex As Exception
            ' The new exception carries the original message text appended after the register
            ' description.
            Throw New Exception("Houve erro ao gerar os registros 0450 (informações complementares de NF); " & ex.Message)
        Finally
            ' Runs whether the loop finished or threw, so the reader is closed in both cases.
            If RsDados IsNot Nothing Then
                RsDados.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Emits up to three independent fixed lines, 01, 02 and 03. Each one depends on a separate
    ''' existence check, and all of them update the block 0 and 0460 counters.
    ''' </summary>
    Private Sub _geraRegistro0460(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim Dados As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim RsDados As Common.DbDataReader = Nothing
        Dim RegLinha As String

        Try

            '-- verifica se existe diferença de aliquotas para ST (operação própria)
            If Dados._existeDiferencaDeAliquota(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal) Then
                RegLinha = String.Empty
                RegLinha &= "|"
                RegLinha &= "0460|"
                RegLinha &= "01|"
                RegLinha &= "Diferencial de Aliquota (operacao propria) a apurar|"
                Me.QtLinhasBloco0 += 1
                Me.QtRegistro0460 += 1
                ConteudoArquivoStringBuilder.AppendLine(RegLinha)
            End If

            '-- verifica se existe restituição de ICMS ST - entrada
            RsDados = Dados._existeNotaEntradaApuracaoST(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            ' HasRows only tests whether the query returned anything. No row is actually read.
            If RsDados.HasRows Then
                RegLinha = String.Empty
                RegLinha &= "|"
                RegLinha &= "0460|"
                RegLinha &= "02|"
                RegLinha &= "Restituicao de ICMS ST|"
                Me.QtLinhasBloco0 += 1
                Me.QtRegistro0460 += 1
                ConteudoArquivoStringBuilder.AppendLine(RegLinha)
            End If

            ' fecha o cursor anterior
            If RsDados IsNot Nothing Then
                ' The first reader has to be closed before the variable is reassigned. Otherwise
                ' only the second reader would reach the Finally block.
                RsDados.Close()
            End If

            '-- verifica se existe complemento de ICMS ST - saída
            RsDados = Dados._existeNotaSaidaApuracaoST(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            If RsDados.HasRows Then
                RegLinha = String.Empty
                RegLinha &= "|"
                RegLinha &= "0460|"
                RegLinha &= "03|"
                RegLinha &= "Complemento de ICMS ST|"
                Me.QtLinhasBloco0 += 1
                Me.QtRegistro0460 += 1
                ConteudoArquivoStringBuilder.AppendLine(RegLinha)
            End If

        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registros0460 (observações do lançamento fiscal); " & ex.Message)
        Finally
            ' Closes whichever reader the variable holds last, including when an exception
            ' interrupted the steps above.
            If RsDados IsNot Nothing Then
                RsDados.Close()
            End If
        End Try

    End Sub

    Private Sub _geraRegistro0990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try

            Dim RegLinha As String
            ' The counter is incremented before it is formatted, so the printed total includes
            ' this 0990 line itself. For example, 10 earlier block 0 lines make it print 11.
            Me.QtLinhasBloco0 += 1 'Registro 0990
            Me.QtRegistro0990 += 1
            RegLinha = String.Empty
            RegLinha &= "|"
            RegLinha &= "0990|"
            RegLinha &= Me.QtLinhasBloco0.ToString & "|"
            ConteudoArquivoStringBuilder.AppendLine(RegLinha)

        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro 0990 (fechamento bloco 0); " & ex.Message)
        End Try
    End Sub

    Private Sub _geraRegistroB001(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try

            Dim RegLinha As String
            Me.QtLinhasBloco0 += 1
            ' QtRegistroB001 is the value that _geraRegistroB990 later adds into its count.
            Me.QtRegistroB001 += 1
            RegLinha = String.Empty
            RegLinha &= "|"
            RegLinha &= "B001|"
            RegLinha &= "1|"
            ConteudoArquivoStringBuilder.AppendLine(RegLinha)

        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro B001 (escrituração e apuração ISS); " & ex.Message)
        End Try
    End Sub

    Private Sub _geraRegistroB990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try

            Dim RegLinha As String
            Me.QtLinhasBloco0 += 1
            Me.QtRegistroB990 += 1
            RegLinha = String.Empty
            RegLinha &= "|"
            RegLinha &= "B990|"
            ' The sum is taken after this method's own increment. With one B001 line and this B990
            ' line, it prints 2.
            RegLinha &= (QtRegistroB001 + QtRegistroB990).ToString & "|"
            ConteudoArquivoStringBuilder.AppendLine(RegLinha)

        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro B990 (encerramento bloco B); " & ex.Message)
        End Try
    End Sub

    Private Sub _geraRegistroC001(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            Dim RegLinha As String
            RegLinha = String.Empty
            RegLinha &= "|"
            RegLinha &= "C001|"
            RegLinha &= "0|"
            ' This is the first increment of QtLinhasBlocoC in this code, so block C line counting
            ' begins with this opening line.
            Me.QtLinhasBlocoC += 1
            Me.QtRegistroC001 += 1
            ConteudoArquivoStringBuilder.AppendLine(RegLinha)

        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registrosC001 (abertura do bloco C); " & ex.Message)
        End Try
    End Sub

End Class
