' Writes the two closing records of block 9 into the caller's StringBuilder, each as one
' pipe-delimited line holding a record code and a count. Both methods raise the class-level
' QtLinhasBloco9 counter. The 9990 count comes from that counter. The 9999 count is the sum of the
' class's per-record counters, read when the method runs, so those counters must already hold
' their final values by then.
Imports System.Text
Partial Public Class SpedFiscalBP

    ''' <summary>
    ''' Callback signatures declared on the class; the per-record one passes a done count and a
    ''' total count along with the description text.
    ''' </summary>
    Public Delegate Sub AndamentoDetalheRegistroEventHandler(ByVal DsDescricao As String)
    Public Delegate Sub AndamentoRegistroEventHandler(ByVal QtRegistroFeito As Integer, ByVal QtRegistroTotal As Integer, ByVal DsDescricao As String)
    Public Delegate Sub AndamentoSpedFiscalEventHandler(ByVal DsAndamento As String)

#Region "Bloco 9"

    ''' <summary>
    ''' The builder is passed ByRef, which would let the method replace the caller's instance, but
    ''' it only appends one line to it.
    ''' </summary>
    Private Sub _geraRegistro9990(ByRef ConteudoArquivoStringBuilder As StringBuilder)

        Try

            'Incrementa o contador de linhas
            QtLinhasBloco9 += 1

            Dim strLinha As String = String.Empty
            strLinha &= "|"
            strLinha &= "9990|"                                                     'REG 
            ' The value written is one above the counter after its increment: with QtLinhasBloco9
            ' at 3 on entry, it becomes 4 and the line is |9990|5|.
            strLinha = strLinha & (QtLinhasBloco9 + 1) & "|"                        'QTD_LIN_9

            'Grava a linha no arquivo
            ConteudoArquivoStringBuilder.AppendLine(strLinha)

        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message is the fixed prefix
            ' followed by the inner message.
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros9990 :    " & ex.Message)
        End Try

    End Sub

    Private Sub _geraRegistro9999(ByRef ConteudoArquivoStringBuilder As StringBuilder)

        Try

            Dim strLinha As String

            'Incrementa o contador de linhas
            Dim QT_LIN_BLOCO_5 As Integer = QtRegistro0000 + QtRegistro0001 + QtRegistro0005 + QtRegistro0100 + QtRegistroC110 + QtRegistroC140 + QtRegistroC141 _
                + QtRegistro0150 + QtRegistro0175 + QtRegistro0190 + QtRegistro0200 + QtRegistro0205 + QtRegistro0206 + QtRegistro0450 _
                + QtRegistro0460 + QtRegistro0990 + QtRegistroB001 + QtRegistroB990 + QtRegistroC001 + QtRegistroC100 + QtRegistroC113 + QtRegistroC114 _
                + QtRegistroC170 + QtRegistroC171 + QtRegistroC180 + QtRegistroC185 + QtRegistroC190 + QtRegistroC195 + QtRegistroC197 + QtRegistroC300 _
                + QtRegistroC310 + QtRegistroC320 + QtRegistroC321 + QtRegistroC400 + QtRegistroC405 + QtRegistroC410 + QtRegistroC420 + QtRegistroC425 _
                + QtRegistroC460 + QtRegistroC470 + QtRegistroC490 + QtRegistroC495 + QtRegistroC500 + QtRegistroC590 + QtRegistroC990 + QtRegistroD001 _
                + QtRegistroD100 + QtRegistroD190 + QtRegistroD500 + QtRegistroD590 + QtRegistroD990 + QtRegistroE001 + QtRegistroE100 + QtRegistroE110 _
                + QtRegistroE116 + QtRegistroE200 + QtRegistroE210 + QtRegistroE990 + QtRegistroG001 + QtRegistroG990 + QtRegistroH001 + QtRegistroH005 _
                + QtRegistroH010 + QtRegistroH030 + QtRegistroH990 + QtRegistroK001 + QtRegistroK990 + QtRegistro1001 + QtRegistro1010 + QtRegistro1250 _
                + QtRegistro1255 + QtRegistro1300 + QtRegistro1310 + QtRegistro1320 + QtRegistro1350 + QtRegistro1360 + QtRegistro1370 + QtRegistro1600 _
                + QtRegistro1990 + QtRegistro9001 + QtRegistro9900 + QtRegistro9999

            ' The total above is a snapshot of the per-record counters, so a counter raised after
            ' this call is not reflected in it; QtLinhasBloco9 is raised here but is not part of
            ' that total.
            QtLinhasBloco9 += 1

            strLinha = String.Empty
            strLinha &= "|"
            strLinha &= "9999|"                                                     'REG 
            ' Writes the summed total plus 2: a total of 120 produces the line |9999|122|.
            strLinha = strLinha & (QT_LIN_BLOCO_5 + 2).ToString & "|"               'QTD_LIN_9

            'Grava a linha no arquivo
            ConteudoArquivoStringBuilder.AppendLine(strLinha)

        Catch ex As Exception
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros1990 :    " & ex.Message)
        End Try

    End Sub

#End Region

End Class
