' Builds the record-count summary lines of a pipe-delimited text file and appends them to a
' StringBuilder that the caller passes in. Control runs straight down one guarded block per record
' type, then the self-count line, then two closing lines that have no guard. Each guarded block
' reads one counter on the instance and writes a line only when that counter is positive. Blocks
' also raise the shared totals QtLinhasBloco9 and QtRegistro9900, which the later self-count line
' depends on. Because of this, the order of the blocks and the order of steps inside each block
' both matter. The layout number passed in changes only the offset added in the self-count line.
Imports BriviLio.Valor.Comum
Imports System.Text

Partial Public Class SpedFiscalBP

#Region "Private SPEDfiscal "

#Region "Private SPEDfiscal Registro 9900"
    ''' <summary>
    ''' Appends one "|9900|REG|count|" line for each record type whose counter is above zero. It
    ''' then appends the self-count for 9900 and the fixed entries for 9990 and 9999. The entries
    ''' follow the block order of the body: 0, B, C, D, E, G, H, K, 1, then 9. Nothing is reset
    ''' first. Every counter read here must already hold its final total, and QtRegistro9900 and
    ''' QtLinhasBloco9 carry on from whatever value they had on entry. Running the method twice on
    ''' the same instance would append a second set of lines and raise both counters again. Lines
    ''' are appended in place to ConteudoArquivoStringBuilder. NoLeiaute is only read, to choose the
    ''' offset used in the 9900 self-count.
    ''' </summary>
    Private Function _geraRegistro9900(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByRef NoLeiaute As Integer)

        ' Every append and increment sits inside this Try, so the first exception stops the whole
        ' run and goes to the single Catch at the bottom. No entry after the failing one is
        ' attempted.
        Try
            ' One buffer serves every entry. Each block restarts it from String.Empty, or from
            ' "|9900|", so no text from one entry carries into the next.
            Dim strSPEDLinha As String
            'AC 0000
            If Me.QtRegistro0000 > 0 Then
                ' A counter of zero produces no line, so a record type that never occurred is left
                ' out of the summary instead of being listed with 0. For example, QtRegistro0000 =
                ' 1 gives "|9900|0000|1|".
                strSPEDLinha = String.Empty
                ' Each entry is built field by field: an opening pipe, the summary record name,
                ' the counted type, then the count. For QtRegistro0000 = 1 the pieces join into
                ' |9900|0000|1|.
                strSPEDLinha += "|"
                ' The summary record name sits right after the opening pipe, and its own trailing
                ' pipe separates it from the counted type.
                strSPEDLinha += "9900|"
                ' This is the counted record type, and it is the only literal that differs from
                ' block to block. Its pipe separates it from the count.
                strSPEDLinha += "0000|"
                ' Integer.ToString gives plain digits here, and the trailing "|" closes the last
                ' field, as it does in every entry.
                strSPEDLinha += Me.QtRegistro0000.ToString & "|"
                ' Both counters rise with each entry. QtLinhasBloco9 counts the lines this method
                ' adds to the closing block. QtRegistro9900 counts the 9900 entries, and the
                ' self-count entry at the end relies on it. A new record type needs its own block
                ' in the matching position with both increments, or the self-count comes out
                ' short.
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ' The counters are raised before the append. If AppendLine fails, they are already
                ' one ahead, and the Catch below does not undo them.
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0001
            If Me.QtRegistro0001 > 0 Then
                ' The 0001 entry follows 0000 in the fixed sequence. With a count of 1 the line is
                ' |9900|0001|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0001|"
                ' Only this value changes from run to run. The three literal fields before it are
                ' fixed for this block.
                strSPEDLinha += Me.QtRegistro0001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ' The builder is passed ByRef but is never reassigned, so each AppendLine lands in
                ' the same object the caller passed in.
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0005
            If Me.QtRegistro0005 > 0 Then
                ' 0005 entry. A counter of 0 skips the whole block, both increments included, so a
                ' type that never occurred adds nothing to either running total.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0005|"
                strSPEDLinha += Me.QtRegistro0005.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0100
            If Me.QtRegistro0100 > 0 Then
                ' 0100 entry. A count of 1 gives |9900|0100|1| and a count of 12 gives
                ' |9900|0100|12|, because no padding is added to the number.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0100|"
                strSPEDLinha += Me.QtRegistro0100.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0150
            If Me.QtRegistro0150 > 0 Then
                ' 0150 entry. A count of 37 gives |9900|0150|37| and still raises QtRegistro9900
                ' by exactly one, since the totals count summary lines, not records.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0150|"
                strSPEDLinha += Me.QtRegistro0150.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0175
            If Me.QtRegistro0175 > 0 Then
                ' 0175 entry. A negative counter fails the > 0 test and is left out in the same
                ' way as zero.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0175|"
                strSPEDLinha += Me.QtRegistro0175.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0190
            If Me.QtRegistro0190 > 0 Then
                ' 0190 entry. It comes after 0175 and before 0200, so these lines keep the same
                ' order as the body's 0 block.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0190|"
                strSPEDLinha += Me.QtRegistro0190.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0200
            If Me.QtRegistro0200 > 0 Then
                ' 0200 entry. The reset here discards whatever the buffer held from the 0190
                ' block, even when that block was skipped.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0200|"
                strSPEDLinha += Me.QtRegistro0200.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0205
            If Me.QtRegistro0205 > 0 Then
                ' 0205 entry. With a count of 4 the line reads |9900|0205|4| and QtLinhasBloco9
                ' grows by one.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0205|"
                strSPEDLinha += Me.QtRegistro0205.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0206
            If Me.QtRegistro0206 > 0 Then
                ' 0206 entry. If this counter is 0, the next line written comes from the first
                ' later block whose counter is positive.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0206|"
                strSPEDLinha += Me.QtRegistro0206.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0450
            If Me.QtRegistro0450 > 0 Then
                ' 0450 entry. For example, a count of 3 gives |9900|0450|3|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0450|"
                strSPEDLinha += Me.QtRegistro0450.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0460
            If Me.QtRegistro0460 > 0 Then
                ' 0460 entry. It is the last detail type of the 0 block, and 0990 is read right
                ' after it.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0460|"
                strSPEDLinha += Me.QtRegistro0460.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC 0990
            If Me.QtRegistro0990 > 0 Then
                ' 0990 entry. It ends the 0 block's thirteen guarded entries, and every later
                ' entry in the builder comes after it.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "0990|"
                strSPEDLinha += Me.QtRegistro0990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            ''AC B001
            If Me.QtRegistroB001 > 0 Then
                ' B001 entry opens the B block's part of the sequence. A count of 1 gives
                ' |9900|B001|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "B001|"
                strSPEDLinha += Me.QtRegistroB001.ToString & "|"
                ' QtLinhasBloco9 rises here as in the other blocks, so this line counts toward the
                ' closing block's line total.
                Me.QtLinhasBloco9 += 1
                Me.QtRegistroB001 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '    'AC B990
            If Me.QtRegistroB990 > 0 Then
                ' B990 entry. It is the last of the B types, and C001 is read next.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "B990|"
                strSPEDLinha += Me.QtRegistroB990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistroB001 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC C001
            If Me.QtRegistroC001 > 0 Then
                ' C001 entry opens the C block. The C block runs for thirty guarded entries
                ' through C990, the longest stretch in the method.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C001|"
                strSPEDLinha += Me.QtRegistroC001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C100
            If Me.QtRegistroC100 > 0 Then
                ' C100 entry. A count of 250 gives |9900|C100|250|, yet QtRegistro9900 and
                ' QtLinhasBloco9 each rise by only one.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C100|"
                strSPEDLinha += Me.QtRegistroC100.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C110
            If Me.QtRegistroC110 > 0 Then
                ' C110 entry, placed after C100. With a count of 6 it writes |9900|C110|6|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C110|"
                strSPEDLinha += Me.QtRegistroC110.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            ' C113 entry, between C110 and C140. Its test reads its own counter like every guarded
            ' block in the method.
            If Me.QtRegistroC113 > 0 Then
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C113|"
                strSPEDLinha += Me.QtRegistroC113.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            ' C114 entry, read directly after C113. A count of 2 gives |9900|C114|2|.
            If Me.QtRegistroC114 > 0 Then
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C114|"
                strSPEDLinha += Me.QtRegistroC114.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C140
            If Me.QtRegistroC140 > 0 Then
                ' C140 entry. If both C113 and C114 are 0, this line follows the C110 line
                ' directly.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C140|"
                strSPEDLinha += Me.QtRegistroC140.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C141
            If Me.QtRegistroC141 > 0 Then
                ' C141 entry follows C140 in the fixed sequence. For example, a count of 5 gives
                ' |9900|C141|5|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C141|"
                strSPEDLinha += Me.QtRegistroC141.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C170
            If Me.QtRegistroC170 > 0 Then
                ' C170 entry. The count here may be large, but it is still written as plain digits
                ' and adds one line, not its count, to QtLinhasBloco9.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C170|"
                strSPEDLinha += Me.QtRegistroC170.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C171
            If Me.QtRegistroC171 > 0 Then
                ' C171 entry. If it is 0, no C171 line appears, and the next line comes from the
                ' first later positive counter.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C171|"
                strSPEDLinha += Me.QtRegistroC171.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C180
            If Me.QtRegistroC180 > 0 Then
                ' C180 entry. Starting from 0 with four earlier lines written, QtRegistro9900 goes
                ' from 4 to 5 here.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C180|"
                strSPEDLinha += Me.QtRegistroC180.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C185
            If Me.QtRegistroC185 > 0 Then
                ' C185 entry, read right after C180. With a count of 9 the line is |9900|C185|9|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C185|"
                strSPEDLinha += Me.QtRegistroC185.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C190
            If Me.QtRegistroC190 > 0 Then
                ' C190 entry. For example, a count of 8 gives |9900|C190|8|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C190|"
                strSPEDLinha += Me.QtRegistroC190.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' AC C195
            If Me.QtRegistroC195 > 0 Then
                ' C195 entry. This block only reads QtRegistroC195 and never changes it.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C195|"
                strSPEDLinha += Me.QtRegistroC195.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' AC C197
            If Me.QtRegistroC197 > 0 Then
                ' C197 entry. A counter of 1 is enough to produce the line |9900|C197|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C197|"
                strSPEDLinha += Me.QtRegistroC197.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' AC C300
            If Me.QtRegistroC300 > 0 Then
                ' C300 entry. It starts a later group of C types, and the reset keeps the C197
                ' text out of it.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C300|"
                strSPEDLinha += Me.QtRegistroC300.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C310
            If Me.QtRegistroC310 > 0 Then
                ' C310 entry, which depends only on its own counter and not on whether C300 was
                ' written.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C310|"
                strSPEDLinha += Me.QtRegistroC310.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C320
            If Me.QtRegistroC320 > 0 Then
                ' C320 entry. With a count of 11 it writes |9900|C320|11|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C320|"
                strSPEDLinha += Me.QtRegistroC320.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C321
            If Me.QtRegistroC321 > 0 Then
                ' C321 entry, read immediately after C320 so the two stay next to each other
                ' whenever both are positive.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C321|"
                strSPEDLinha += Me.QtRegistroC321.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C400
            If Me.QtRegistroC400 > 0 Then
                ' C400 entry. A count of 1 gives |9900|C400|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C400|"
                strSPEDLinha += Me.QtRegistroC400.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' AC C405
            If Me.QtRegistroC405 > 0 Then
                ' C405 entry. If it is skipped, QtLinhasBloco9 keeps the value it had after the
                ' C400 block.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C405|"
                strSPEDLinha += Me.QtRegistroC405.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' AC C410
            If Me.QtRegistroC410 > 0 Then
                ' C410 entry. A count of 2 gives |9900|C410|2|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C410|"
                strSPEDLinha += Me.QtRegistroC410.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C420
            If Me.QtRegistroC420 > 0 Then
                ' C420 entry, guarded by its own counter like the rest.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C420|"
                strSPEDLinha += Me.QtRegistroC420.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''''AC C425
            If Me.QtRegistroC425 > 0 Then
                ' C425 entry. With a count of 14 it writes |9900|C425|14| and raises each total by
                ' one.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C425|"
                strSPEDLinha += Me.QtRegistroC425.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''AC C460
            If Me.QtRegistroC460 > 0 Then
                ' C460 entry. A counter of 0 leaves no trace of C460 in the summary.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C460|"
                strSPEDLinha += Me.QtRegistroC460.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '   ''AC C470
            If Me.QtRegistroC470 > 0 Then
                ' C470 entry, read after C460. A count of 3 gives |9900|C470|3|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C470|"
                strSPEDLinha += Me.QtRegistroC470.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ' AC C490
            If Me.QtRegistroC490 > 0 Then
                ' C490 entry. Each positive counter from here to C590 adds one more summary line.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C490|"
                strSPEDLinha += Me.QtRegistroC490.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            'AC C495 
            If Me.QtRegistroC495 > 0 Then
                ' C495 entry. With a count of 1 the line is |9900|C495|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C495|"
                strSPEDLinha += Me.QtRegistroC495.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '   ''AC C500
            If Me.QtRegistroC500 > 0 Then
                ' C500 entry. The reset keeps any text from the skipped or written C495 block out
                ' of this line.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C500|"
                strSPEDLinha += Me.QtRegistroC500.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '' '''AC C590
            If Me.QtRegistroC590 > 0 Then
                ' C590 entry. A count of 7 gives |9900|C590|7|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C590|"
                strSPEDLinha += Me.QtRegistroC590.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If


            '' '''AC C990
            If Me.Qtregistroc990 > 0 Then
                ' Visual Basic matches member names without regard to case, so this spelling
                ' reaches the same member whatever casing it was declared with.
                strSPEDLinha = String.Empty
                ' C990 entry closes the C block's thirty guarded entries, and D001 is read next.
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "C990|"
                strSPEDLinha += Me.Qtregistroc990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''AC D001
            If Me.QtRegistroD001 > 0 Then
                ' D001 entry opens the D block. With a count of 1 the line is |9900|D001|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "D001|"
                strSPEDLinha += Me.QtRegistroD001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''AC D100
            If Me.QtRegistroD100 > 0 Then
                ' D100 entry. A count of 40 writes |9900|D100|40| but adds only one to each total.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "D100|"
                strSPEDLinha += Me.QtRegistroD100.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC D190
            If Me.QtRegistroD190 > 0 Then
                ' D190 entry, read directly after D100.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "D190|"
                strSPEDLinha += Me.QtRegistroD190.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''AC D500
            If Me.QtRegistroD500 > 0 Then
                ' D500 entry. If D100 and D190 are both 0, this line follows D001 directly.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "D500|"
                strSPEDLinha += Me.QtRegistroD500.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC D590
            If Me.QtRegistroD590 > 0 Then
                ' D590 entry. A count of 2 gives |9900|D590|2|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "D590|"
                strSPEDLinha += Me.QtRegistroD590.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC D990
            If Me.QtRegistroD990 > 0 Then
                ' D990 entry closes the D block, and E001 is read next.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "D990|"
                strSPEDLinha += Me.QtRegistroD990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''' AC E001
            If Me.QtRegistroE001 > 0 Then
                ' E001 entry opens the E block. With a count of 1 it writes |9900|E001|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "E001|"
                strSPEDLinha += Me.QtRegistroE001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''''AC E100
            If Me.QtRegistroE100 > 0 Then
                ' E100 entry. A count of 3 gives |9900|E100|3|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "E100|"
                strSPEDLinha += Me.QtRegistroE100.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''''AC E110
            If Me.QtRegistroE110 > 0 Then
                ' E110 entry, read directly after E100.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "E110|"
                strSPEDLinha += Me.QtRegistroE110.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            ' E116 entry, between E110 and E200, guarded in the same way as the others.
            If Me.QtRegistroE116 > 0 Then
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "E116|"
                strSPEDLinha += Me.QtRegistroE116.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''''AC E200

            If Me.QtRegistroE200 > 0 Then
                ' This block starts the buffer at "|9900|" directly instead of building it in two
                ' steps. The line it produces has the same shape as the other entries, for example
                ' "|9900|E200|1|".
                strSPEDLinha = "|9900|"
                ' Only the counted type and the count remain to be added after the combined start.
                ' A count of 2 gives |9900|E200|2|.
                strSPEDLinha += "E200|"
                strSPEDLinha += Me.QtRegistroE200.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            ' E210 entry uses the same one-step start as E200 and stays directly after it in the
            ' sequence.
            If Me.QtRegistroE210 > 0 Then
                strSPEDLinha = "|9900|"
                strSPEDLinha += "E210|"
                strSPEDLinha += Me.QtRegistroE210.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '''''AC E990
            If Me.QtRegistroE990 > 0 Then
                ' E990 entry closes the E block. A count of 1 gives |9900|E990|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "E990|"
                strSPEDLinha += Me.QtRegistroE990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If


            '' '''AC G001

            If Me.QtRegistroG001 > 0 Then
                ' G001 entry opens the G block, which has just this entry and G990.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "G001|"
                strSPEDLinha += Me.QtRegistroG001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''''AC G990

            If Me.QtRegistroG990 > 0 Then
                ' G990 entry. With both G counters at 0, no G line appears and H001 is read next.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "G990|"
                strSPEDLinha += Me.QtRegistroG990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If


            ' H001 entry opens the H block. A count of 1 writes |9900|H001|1|.
            If Me.QtRegistroH001 > 0 Then
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "H001|"
                strSPEDLinha += Me.QtRegistroH001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''''AC  H005
            If Me.QtRegistroH005 > 0 Then
                ' H005 entry, read after H001.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "H005|"
                strSPEDLinha += Me.QtRegistroH005.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''''AC H010
            If Me.QtRegistroH010 > 0 Then
                ' H010 entry. A count of 120 gives |9900|H010|120| and one more line in each
                ' total.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "H010|"
                strSPEDLinha += Me.QtRegistroH010.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''''''AC H030
            If Me.QtRegistroH030 > 0 Then
                ' H030 entry, the last H detail type before H990.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "H030|"
                strSPEDLinha += Me.QtRegistroH030.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If


            ' '   ''' AC H990
            If Me.QtRegistroH990 > 0 Then
                ' H990 entry closes the H block, and K001 is read next.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "H990|"
                strSPEDLinha += Me.QtRegistroH990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''' ''''AC  k001
            If Me.QtRegistroK001 > 0 Then
                ' K001 entry opens the K block, which has just this entry and K990.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "K001|"
                strSPEDLinha += Me.QtRegistroK001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            ''  '''AC k990
            If Me.QtRegistroK990 > 0 Then
                ' K990 entry. A count of 1 gives |9900|K990|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "K990|"
                strSPEDLinha += Me.QtRegistroK990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '' '''AC 1001

            If Me.QtRegistro1001 > 0 Then
                ' 1001 entry opens the 1 block's twelve guarded entries. With a count of 1 the
                ' line is |9900|1001|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1001|"
                strSPEDLinha += Me.QtRegistro1001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC 1010
            If Me.QtRegistro1010 > 0 Then
                ' 1010 entry, read directly after 1001.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1010|"
                strSPEDLinha += Me.QtRegistro1010.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '' '''AC 1250
            If Me.QtRegistro1250 > 0 Then
                ' 1250 entry. A count of 2 writes |9900|1250|2|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1250|"
                strSPEDLinha += Me.QtRegistro1250.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '' '''AC 1255
            If Me.QtRegistro1255 > 0 Then
                ' 1255 entry, placed right after 1250 in the sequence.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1255|"
                strSPEDLinha += Me.QtRegistro1255.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC 1300
            If Me.QtRegistro1300 > 0 Then
                ' 1300 entry. A count of 30 gives |9900|1300|30| and adds one line to each total.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1300|"
                strSPEDLinha += Me.QtRegistro1300.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC1310 
            If Me.QtRegistro1310 > 0 Then
                ' 1310 entry, which depends only on its own counter.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1310|"
                strSPEDLinha += Me.QtRegistro1310.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '''AC 1320
            If Me.QtRegistro1320 > 0 Then
                ' 1320 entry. A count of 1 writes |9900|1320|1|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1320|"
                strSPEDLinha += Me.QtRegistro1320.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''AC 1350
            If Me.QtRegistro1350 > 0 Then
                ' 1350 entry. If it is 0, the next line comes from the first later positive
                ' counter.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1350|"
                strSPEDLinha += Me.QtRegistro1350.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC1360
            If Me.QtRegistro1360 > 0 Then
                ' 1360 entry, read after 1350.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1360|"
                strSPEDLinha += Me.QtRegistro1360.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''AC 1370
            If Me.QtRegistro1370 > 0 Then
                ' 1370 entry. A count of 4 gives |9900|1370|4|.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1370|"
                strSPEDLinha += Me.QtRegistro1370.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If


            '' '''AC 1600
            If Me.QtRegistro1600 > 0 Then
                ' 1600 entry, the last 1 detail type before 1990.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1600|"
                strSPEDLinha += Me.QtRegistro1600.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''AC 1990
            If Me.QtRegistro1990 > 0 Then
                ' 1990 entry closes the 1 block, and the closing block's own types follow.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "1990|"
                strSPEDLinha += Me.QtRegistro1990.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' ''' AC 9001
            If Me.QtRegistro9001 > 0 Then
                ' The 9001 count is read from its counter like the entries above. 9990 and 9999
                ' have no counter check and are written further down regardless.
                strSPEDLinha = String.Empty
                ' 9001 opens the closing block's own part of the sequence. A count of 1 gives
                ' |9900|9001|1|.
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                strSPEDLinha += "9001|"
                strSPEDLinha += Me.QtRegistro9001.ToString & "|"
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If
            '' '''AC 9900

            If Me.QtRegistro9900 > 0 Then
                ' This entry is written only when QtRegistro9900 is above zero at this point. With
                ' no earlier 9900 entry and a zero starting value, it is skipped, yet the 9990 and
                ' 9999 entries below are still appended.
                strSPEDLinha = String.Empty
                strSPEDLinha += "|"
                strSPEDLinha += "9900|"
                ' Here the counted type is 9900 itself, so both name fields in this line read
                ' 9900.
                strSPEDLinha += "9900|"
                ' The counter is raised before the count is formed, so the value written includes
                ' this entry itself.
                Me.QtLinhasBloco9 += 1
                Me.QtRegistro9900 += 1
                ' Worked example: 20 entries above make QtRegistro9900 = 20 on arrival, and 21
                ' after the increment. Below layout 13 the line reads "|9900|9900|23|". From 13 on
                ' the offset is 4 and the line reads "|9900|9900|25|".
                If NoLeiaute < 13 Then
                    ' The +2 matches the 9990 and 9999 entries appended next, which are not yet in
                    ' the counter. After both, QtRegistro9900 equals the value written here.
                    strSPEDLinha += (Me.QtRegistro9900 + 2).ToString & "|"
                Else
                    ' The boundary is exclusive: NoLeiaute = 12 uses +2 and NoLeiaute = 13 uses
                    ' +4. With 21 in the counter, this branch writes 25.
                    strSPEDLinha += (Me.QtRegistro9900 + 4).ToString & "|"
                End If
                ' This self-count line is the last entry that depends on a counter check.
                ' Everything after it is written unconditionally.
                ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)
            End If

            '' '''AC 9990
            strSPEDLinha = String.Empty
            ' The 9990 entry is always appended, whatever the counters hold. Its count is fixed at
            ' 1, not read from a counter.
            strSPEDLinha += "|"
            ' The fields come in the same order as in the guarded entries: the summary record
            ' name, then the counted type.
            strSPEDLinha += "9900|"
            strSPEDLinha += "9990|"
            ' The totals rise before the count text is added, but that count is the literal 1, so
            ' the order does not change this line.
            Me.QtLinhasBloco9 += 1
            ' At this point QtRegistro9900 is one below the value written in the self-count line
            ' when the layout is below 13. For example, after 20 earlier entries it holds 22
            ' against a written 23.
            Me.QtRegistro9900 += 1
            ' The & operator turns the integer 1 into text, so the line reads "|9900|9990|1|".
            strSPEDLinha += 1 & "|"
            ' This line is appended after the self-count line, so it is the second-to-last line
            ' this method adds to the builder.
            ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)

            '''AC 9999
            strSPEDLinha = String.Empty
            ' The 9999 entry works the same way: always written, count fixed at 1. It is the last
            ' line this method appends.
            strSPEDLinha += "|"
            ' 9999 is the final type in the fixed sequence and is counted exactly once.
            strSPEDLinha += "9900|"
            strSPEDLinha += "9999|"
            ' After this increment, QtLinhasBloco9 includes every line this method appended, this
            ' last line among them.
            Me.QtLinhasBloco9 += 1
            ' When the layout is below 13, this increment brings QtRegistro9900 level with the
            ' self-count value. For example, 20 earlier entries lead to 23 in both.
            Me.QtRegistro9900 += 1
            ' The & operator turns the integer 1 into text, so the line reads "|9900|9999|1|".
            strSPEDLinha += 1 & "|"
            ' The method's effects are the lines now in the builder and the raised counters, and a
            ' caller reads its results from those.
            ConteudoArquivoStringBuilder.AppendLine(strSPEDLinha)

            '-----------------------------------------------------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            ' Any exception is rethrown as a new plain Exception whose message is the Portuguese
            ' prefix followed by the original message. The original is not attached as
            ' InnerException, so its type and stack trace do not reach the caller. Lines already
            ' appended and counters already raised stay as they are.
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros9900 :    " & ex.Message)
        End Try

    End Function
#End Region
#End Region

End Class
