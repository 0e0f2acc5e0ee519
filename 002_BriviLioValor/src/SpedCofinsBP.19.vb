' Turns the per-record-type counters kept by the rest of this partial class into the 9900 lines of
' block 9, appending one pipe-delimited line per positive counter to the caller's StringBuilder
' and closing with the self-count, 9990 and 9999 entries. The method holds 154 counter tests, and
' each adds at most one line. The self-count adds at most one more, and the 9990 and 9999 lines
' are always added, so one call appends between 2 and 157 lines. QtLinhasBloco9 and QtRegistro9900
' are shared class state: both rise by exactly the number of lines appended, and the self-count
' value is derived from QtRegistro9900. Neither is reset here, so whatever they hold on entry
' carries into the results.
Imports System.Text
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient
Imports FusionClass.Fusion

Partial Public Class SpedCofinsBP

#Region "Spedfiles"

#Region "BLOCO 9"

    ''' <summary>
    ''' Writes one 9900 line for every record type whose counter is above zero, in the order the
    ''' tests appear. After those come the 9900 lines for 9900, 9990 and 9999. Every line has
    ''' the form |9900|REG|count|; for example, a C100 counter of 12 gives "|9900|C100|12|".
    ''' Every record counted here must already have been written and counted before this runs.
    ''' Each counter is read once, so records added later are not reported. Every line appended
    ''' raises both QtLinhasBloco9 and QtRegistro9900 by one. The builder is passed ByRef but is
    ''' only appended to, never replaced, so the caller's builder receives the lines.
    ''' </summary>
    Private Sub _geraRegistro9900(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        ' The whole body is one Try block. A failure at any record type stops all remaining
        ' lines, including the closing 9900, 9990 and 9999 entries.
        Try

            ' Holds the whole text of the line being built. Every block resets it to "|"
            ' before adding fields, so nothing from the previous line carries over.
            Dim strSeparador As String
            'GERAR REGISTRO 9900
            'Gerar somente se houver a respectiva linha neste bloco, e que seja gerado no Bloco 9.
            'Qtde de Linhas encontradas no arquivo
            If QtRegistro0000 > 0 Then
                ' Every block below follows this pattern: the leading pipe, the code 9900, the
                ' code of the counted record, then its count, each field ending in a pipe. The
                ' result always starts and ends with "|". Example: a QtRegistro0000 of 1 gives
                ' "|9900|0000|1|".
                strSeparador = "|"
                ' The second field is always the code 9900 itself, so every line this method
                ' appends begins with the same six characters, "|9900|". Only the record code and
                ' the count after them differ from one block to the next.
                strSeparador = strSeparador & "9900|"
                ' The record code is a four-character literal typed separately from the counter
                ' read on the next line. When a block is copied for a new record type, both the
                ' literal and the counter name must be changed, or one type's count would be
                ' printed under another type's code.
                strSeparador = strSeparador & "0000|"
                ' The count is joined as text with &, so no zero padding is added: a count of
                ' 7 is written as "7".
                strSeparador = strSeparador & QtRegistro0000 & "|"
                ' QtLinhasBloco9 counts every line this method adds to block 9. A line
                ' appended without this increment would leave the block's line total one
                ' short.
                QtLinhasBloco9 += 1
                ' QtRegistro9900 counts the 9900 lines themselves. Its value at the end of the
                ' list feeds the self-count line, so each line appended here must raise it
                ' exactly once.
                QtRegistro9900 += 1
                ' AppendLine ends each line with Environment.NewLine, which is CR LF on
                ' Windows. Both counters are raised before the append, so if the append fails
                ' they already include this line.
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' When this test runs, at most one line has been appended. A positive QtRegistro0001
            ' therefore makes this either the first or the second line of the list, depending only
            ' on whether QtRegistro0000 was above zero.
            If QtRegistro0001 > 0 Then
                ' Starting again from the bare pipe discards the text of the previous line. A
                ' block whose test fails never touches strSeparador, so after a skipped block the
                ' variable still holds the last line built, but nothing reads it before the next
                ' reset.
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0001|"
                ' Each line has 12 characters plus the digits of the count before the newline: 6
                ' for "|9900|", 5 for the code and its pipe, and 1 for the final pipe. A count of
                ' 1 gives a 13-character line.
                strSeparador = strSeparador & QtRegistro0001 & "|"
                ' The increment is per line written, not per record counted. A QtRegistro0001 of 1
                ' and one of 500 both move QtLinhasBloco9 by exactly one.
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ' Each finished line reaches the builder in a single call, so the builder never
                ' holds a half-built line from this method, even when a later block throws.
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' QtRegistro0100 and the other per-type counters are only read here and never
            ' assigned. Whatever value the code that wrote those records left in them is printed
            ' unchanged.
            If QtRegistro0100 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0100|"
                ' More records only lengthen the last field. A QtRegistro0100 of 1234 gives
                ' "|9900|0100|1234|", which is 16 characters.
                strSeparador = strSeparador & QtRegistro0100 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' A counter of zero or below leaves strSeparador, the builder and both running totals
            ' as they were. Whether a record type appears therefore changes the output by exactly
            ' one line and nothing else.
            If QtRegistro0110 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0110|"
                strSeparador = strSeparador & QtRegistro0110 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' 0111 is tested on its own, not nested under 0110. A positive QtRegistro0111 with a
            ' zero QtRegistro0110 still writes a 0111 line, with no 0110 line before it.
            If QtRegistro0111 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0111|"
                strSeparador = strSeparador & QtRegistro0111 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Each test inspects a single counter, and no test depends on whether an earlier one
            ' wrote a line. Apart from their position in the output, the blocks can be reasoned
            ' about one at a time.
            If QtRegistro0140 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0140|"
                strSeparador = strSeparador & QtRegistro0140 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Example: with QtRegistro0000, 0001, 0100 and 0150 at 1, 1, 1 and 40, and every other
            ' block 0 counter at zero, this is the fourth line appended, "|9900|0150|40|". By then
            ' QtRegistro9900 has risen by four since entry.
            If QtRegistro0150 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0150|"
                strSeparador = strSeparador & QtRegistro0150 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' The tests in this group run in ascending code order, 0000 up to 0990. The output is
            ' sorted that way only because the tests are written that way; nothing in the method
            ' sorts or checks the lines.
            If QtRegistro0190 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0190|"
                strSeparador = strSeparador & QtRegistro0190 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' A skipped type leaves no gap. If QtRegistro0190 is zero, the 0200 line is appended
            ' directly after whatever line came before it, since lines have no slot or index of
            ' their own.
            If QtRegistro0200 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0200|"
                strSeparador = strSeparador & QtRegistro0200 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' 0205, 0206 and 0208 each have their own counter and their own line. Their counts are
            ' never added into the 0200 line, which reports only QtRegistro0200.
            If QtRegistro0205 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0205|"
                strSeparador = strSeparador & QtRegistro0205 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistro0206 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0206|"
                strSeparador = strSeparador & QtRegistro0206 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' When its test passes, this block, like every other one, changes three things in a
            ' fixed order: strSeparador is rebuilt, the two running totals rise, and only then is
            ' the line appended.
            If QtRegistro0208 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0208|"
                strSeparador = strSeparador & QtRegistro0208 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Nothing in this method changes QtRegistro0400 between the comparison and the
            ' concatenation, so the number compared with zero is the number printed.
            If QtRegistro0400 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0400|"
                strSeparador = strSeparador & QtRegistro0400 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' 0450 is tested right after 0400 but independently of it. With QtRegistro0400 at zero
            ' and QtRegistro0450 at 2, the output carries "|9900|0450|2|" with no 0400 line.
            If QtRegistro0450 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0450|"
                strSeparador = strSeparador & QtRegistro0450 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' The 0500 and 0600 tests are consecutive, so when both pass their lines are adjacent
            ' in the output, with no other block 0 line between them.
            If QtRegistro0500 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0500|"
                strSeparador = strSeparador & QtRegistro0500 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' The 0600 test is the last detail test of block 0. Only the 0990 test follows before
            ' the block A tests begin.
            If QtRegistro0600 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0600|"
                strSeparador = strSeparador & QtRegistro0600 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' A zero or negative counter produces no line, the same as for any other type
            ' here. The block's closing record, here 0990, is tested after all of the block's
            ' detail records. The same holds for A990, C990, D990, F990, M990 and 1990 below.
            ' Lines come out in test order, so moving a test moves its line.
            If QtRegistro0990 > 0 Then
                ' Block 0 has 17 tests, 0000 through 0990, so it adds between 0 and 17 lines. Over
                ' the group, QtRegistro9900 rises by the same number as QtLinhasBloco9.
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "0990|"
                ' The 0990 count is printed as its counter holds it. This method does not compare
                ' it with the block 0 lines it has just written or with any other counter.
                strSeparador = strSeparador & QtRegistro0990 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            'Bloco A
            If QtRegistroA001 > 0 Then
                ' Block A lines follow block 0. A record type that has no test in this list
                ' gets no 9900 line, whatever its counter holds.
                strSeparador = "|"
                ' Block A holds 8 tests, A001 through A990, so it adds at most 8 lines. If every
                ' counter in blocks 0 and A is positive, QtRegistro9900 stands 25 above its entry
                ' value after A990.
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A001|"
                ' Example: a QtRegistroA001 of 1 gives "|9900|A001|1|". The letter belongs to the
                ' literal code; the count field is still just the counter's digits.
                strSeparador = strSeparador & QtRegistroA001 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' A001 and A010 are tested on their own. When A001's counter is zero, no A001 line
            ' is written, even if A100 or later records of the block were counted.
            If QtRegistroA010 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A010|"
                ' Example: a QtRegistroA010 of 3 gives "|9900|A010|3|", 13 characters. That is the
                ' same length as a line for a numeric code with a one-digit count.
                strSeparador = strSeparador & QtRegistroA010 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Counts of different types are reported separately and never compared. A
            ' QtRegistroA100 of 2 and a QtRegistroA170 of 9 give two lines, carrying 2 and 9.
            If QtRegistroA100 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A100|"
                strSeparador = strSeparador & QtRegistroA100 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroA110 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A110|"
                strSeparador = strSeparador & QtRegistroA110 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroA111 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A111|"
                strSeparador = strSeparador & QtRegistroA111 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' A111, A120 and A170 are consecutive tests. When all three pass, their lines appear
            ' adjacent and in that order.
            If QtRegistroA120 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A120|"
                strSeparador = strSeparador & QtRegistroA120 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroA170 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A170|"
                strSeparador = strSeparador & QtRegistroA170 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' When written, the A990 line is always the last block A line and comes after every
            ' block 0 line, because no block 0 test appears after this point.
            If QtRegistroA990 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "A990|"
                strSeparador = strSeparador & QtRegistroA990 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            'Bloco C
            If QtRegistroC001 > 0 Then
                ' Block C follows block A and has the most record types. As everywhere else,
                ' the order of the tests is the order of the output lines.
                strSeparador = "|"
                ' Block C has 40 tests, C001 through C990, the largest group in the method. It
                ' alone can add up to 40 lines and raise both running totals by 40.
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C001|"
                strSeparador = strSeparador & QtRegistroC001 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC010 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C010|"
                strSeparador = strSeparador & QtRegistroC010 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Example: a QtRegistroC100 of 12 and a QtRegistroC170 of 30 give "|9900|C100|12|"
            ' here and "|9900|C170|30|" later, with any C110, C111 or C120 lines between them.
            If QtRegistroC100 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C100|"
                strSeparador = strSeparador & QtRegistroC100 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC110 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C110|"
                strSeparador = strSeparador & QtRegistroC110 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC111 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C111|"
                strSeparador = strSeparador & QtRegistroC111 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC120 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C120|"
                strSeparador = strSeparador & QtRegistroC120 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC170 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C170|"
                strSeparador = strSeparador & QtRegistroC170 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' The blank line before this test is layout only. The C175 test still runs right after
            ' C170 and before C180.
            If QtRegistroC175 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C175|"
                strSeparador = strSeparador & QtRegistroC175 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC180 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C180|"
                strSeparador = strSeparador & QtRegistroC180 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC181 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C181|"
                strSeparador = strSeparador & QtRegistroC181 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' C180, C181, C185 and C188 are four consecutive tests. Positive counters for all four
            ' give four adjacent lines in that order.
            If QtRegistroC185 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C185|"
                strSeparador = strSeparador & QtRegistroC185 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC188 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C188|"
                strSeparador = strSeparador & QtRegistroC188 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Example: if the only block C counters above zero are C001, C010, C100, C190 and
            ' C990, this C190 line is the fourth line of the block and C990 the fifth.
            If QtRegistroC190 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C190|"
                strSeparador = strSeparador & QtRegistroC190 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC191 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C191|"
                strSeparador = strSeparador & QtRegistroC191 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC195 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C195|"
                strSeparador = strSeparador & QtRegistroC195 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC198 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C198|"
                strSeparador = strSeparador & QtRegistroC198 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' C199 ends its run, and the next test jumps to C380. Any line for those later types
            ' therefore comes after every C1xx line.
            If QtRegistroC199 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C199|"
                strSeparador = strSeparador & QtRegistroC199 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC380 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C380|"
                strSeparador = strSeparador & QtRegistroC380 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC381 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C381|"
                strSeparador = strSeparador & QtRegistroC381 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' C385 sits between C381 and C395. Taking this test out would drop only the C385 line:
            ' the later lines would move up by one, and both running totals would end one lower.
            If QtRegistroC385 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C385|"
                strSeparador = strSeparador & QtRegistroC385 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC395 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C395|"
                strSeparador = strSeparador & QtRegistroC395 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC396 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C396|"
                strSeparador = strSeparador & QtRegistroC396 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' C400 and C405 come next, each with its own counter. A C400 of 1 and a C405 of 31
            ' give "|9900|C400|1|" and "|9900|C405|31|".
            If QtRegistroC400 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C400|"
                strSeparador = strSeparador & QtRegistroC400 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC405 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C405|"
                strSeparador = strSeparador & QtRegistroC405 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC481 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C481|"
                strSeparador = strSeparador & QtRegistroC481 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' C481, C485 and C489 are consecutive tests, followed by C490, C491, C495 and C499.
            ' Together they give at most seven separate lines.
            If QtRegistroC485 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C485|"
                strSeparador = strSeparador & QtRegistroC485 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC489 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C489|"
                strSeparador = strSeparador & QtRegistroC489 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC490 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C490|"
                strSeparador = strSeparador & QtRegistroC490 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' The blank line above is again layout only; C491 is still tested directly after C490.
            If QtRegistroC491 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C491|"
                strSeparador = strSeparador & QtRegistroC491 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC495 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C495|"
                strSeparador = strSeparador & QtRegistroC495 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC499 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C499|"
                strSeparador = strSeparador & QtRegistroC499 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' C500, C501, C505 and C509 follow the C4xx tests. Each is counted and printed on its
            ' own, so four positive counters give four lines.
            If QtRegistroC500 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C500|"
                strSeparador = strSeparador & QtRegistroC500 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC501 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C501|"
                strSeparador = strSeparador & QtRegistroC501 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC505 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C505|"
                strSeparador = strSeparador & QtRegistroC505 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC509 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C509|"
                strSeparador = strSeparador & QtRegistroC509 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' The C600 group repeats the shape of the C500 group: C600, C601, C605 and C609, each
            ' a separate test with a separate line.
            If QtRegistroC600 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C600|"
                strSeparador = strSeparador & QtRegistroC600 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC601 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C601|"
                strSeparador = strSeparador & QtRegistroC601 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC605 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C605|"
                strSeparador = strSeparador & QtRegistroC605 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroC609 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C609|"
                strSeparador = strSeparador & QtRegistroC609 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' With all 40 block C counters positive, this C990 line is the 40th line of the block.
            ' A QtRegistro9900 that started at zero stands at 65 after it: 17 block 0 lines, 8
            ' block A lines and 40 block C lines.
            If QtRegistroC990 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "C990|"
                strSeparador = strSeparador & QtRegistroC990 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            'BLOCO D
            If QtRegistroD001 > 0 Then
                ' Block D follows block C. If none of this block's counters is above zero, the
                ' block contributes no line here, including its D001 and D990 entries.
                strSeparador = "|"
                ' Block D has 24 tests, D001 through D990, so it adds 0 to 24 lines.
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D001|"
                strSeparador = strSeparador & QtRegistroD001 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD010 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D010|"
                strSeparador = strSeparador & QtRegistroD010 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Example: a QtRegistroD100 of 5 gives "|9900|D100|5|". D101, D105 and D111 follow as
            ' separate tests, so their counts never add into the D100 line.
            If QtRegistroD100 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D100|"
                strSeparador = strSeparador & QtRegistroD100 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD101 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D101|"
                strSeparador = strSeparador & QtRegistroD101 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD105 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D105|"
                strSeparador = strSeparador & QtRegistroD105 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD111 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D111|"
                strSeparador = strSeparador & QtRegistroD111 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD190 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D190|"
                strSeparador = strSeparador & QtRegistroD190 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' D200 begins the next run: D200, D201, D205 and D209, written in that order when
            ' their counters are positive.
            If QtRegistroD200 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D200|"
                strSeparador = strSeparador & QtRegistroD200 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD201 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D201|"
                strSeparador = strSeparador & QtRegistroD201 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD205 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D205|"
                strSeparador = strSeparador & QtRegistroD205 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD209 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D209|"
                strSeparador = strSeparador & QtRegistroD209 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' D300 and D309, then D350 and D359, are tested as two pairs, and each of the four
            ' types gets its own line.
            If QtRegistroD300 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D300|"
                strSeparador = strSeparador & QtRegistroD300 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD309 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D309|"
                strSeparador = strSeparador & QtRegistroD309 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD350 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D350|"
                strSeparador = strSeparador & QtRegistroD350 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD359 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D359|"
                strSeparador = strSeparador & QtRegistroD359 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' D500 through D509 and D600 through D609 follow the same four-test pattern, each type
            ' read from its own counter.
            If QtRegistroD500 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D500|"
                strSeparador = strSeparador & QtRegistroD500 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD501 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D501|"
                strSeparador = strSeparador & QtRegistroD501 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD505 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D505|"
                strSeparador = strSeparador & QtRegistroD505 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD509 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D509|"
                strSeparador = strSeparador & QtRegistroD509 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD600 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D600|"
                strSeparador = strSeparador & QtRegistroD600 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD601 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D601|"
                strSeparador = strSeparador & QtRegistroD601 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD605 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D605|"
                strSeparador = strSeparador & QtRegistroD605 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroD609 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D609|"
                strSeparador = strSeparador & QtRegistroD609 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' With every counter from 0000 through D990 positive, this is the 89th line the method
            ' appends: 17 + 8 + 40 + 24.
            If QtRegistroD990 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "D990|"
                strSeparador = strSeparador & QtRegistroD990 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            'BLOCO F
            If QtRegistroF001 > 0 Then
                ' Block F follows block D. Each F record type is reported only through its own
                ' counter. Types sharing a prefix, such as F500 and F509, are counted
                ' separately and get separate lines.
                strSeparador = "|"
                ' Block F has 26 tests, F001 through F990, so it adds 0 to 26 lines.
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F001|"
                strSeparador = strSeparador & QtRegistroF001 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF010 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F010|"
                strSeparador = strSeparador & QtRegistroF010 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Example: a QtRegistroF100 of 48 gives "|9900|F100|48|", 14 characters before the
            ' newline.
            If QtRegistroF100 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F100|"
                strSeparador = strSeparador & QtRegistroF100 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF111 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F111|"
                strSeparador = strSeparador & QtRegistroF111 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF120 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F120|"
                strSeparador = strSeparador & QtRegistroF120 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' F120 and F129, then F130 and F139, are tested as pairs, with each type getting its
            ' own line.
            If QtRegistroF129 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F129|"
                strSeparador = strSeparador & QtRegistroF129 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF130 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F130|"
                strSeparador = strSeparador & QtRegistroF130 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF139 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F139|"
                strSeparador = strSeparador & QtRegistroF139 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' F150 is the last of the F1xx tests. The next test, F200, starts a run of F200, F205,
            ' F210 and F211.
            If QtRegistroF150 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F150|"
                strSeparador = strSeparador & QtRegistroF150 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF200 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F200|"
                strSeparador = strSeparador & QtRegistroF200 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF205 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F205|"
                strSeparador = strSeparador & QtRegistroF205 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF210 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F210|"
                strSeparador = strSeparador & QtRegistroF210 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF211 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F211|"
                strSeparador = strSeparador & QtRegistroF211 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' F500 through F569 are nine consecutive tests, and each type's line comes from its
            ' own counter alone.
            If QtRegistroF500 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F500|"
                strSeparador = strSeparador & QtRegistroF500 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF509 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F509|"
                strSeparador = strSeparador & QtRegistroF509 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF510 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F510|"
                strSeparador = strSeparador & QtRegistroF510 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF519 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F519|"
                strSeparador = strSeparador & QtRegistroF519 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF525 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F525|"
                strSeparador = strSeparador & QtRegistroF525 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF550 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F550|"
                strSeparador = strSeparador & QtRegistroF550 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF559 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F559|"
                strSeparador = strSeparador & QtRegistroF559 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF560 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F560|"
                strSeparador = strSeparador & QtRegistroF560 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF569 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F569|"
                strSeparador = strSeparador & QtRegistroF569 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' F600, F700 and F800 are single tests placed one after another, just before F990.
            If QtRegistroF600 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F600|"
                strSeparador = strSeparador & QtRegistroF600 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF700 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F700|"
                strSeparador = strSeparador & QtRegistroF700 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF800 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F800|"
                strSeparador = strSeparador & QtRegistroF800 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroF990 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "F990|"
                strSeparador = strSeparador & QtRegistroF990 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            'BLOCO M
            If QtRegistroM001 > 0 Then
                ' Block M follows block F. Only the M record types tested here are reported. A
                ' counter for any other type is never read by this method.
                strSeparador = "|"
                ' Block M has 27 tests, M001 through M990, so it adds 0 to 27 lines.
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M001|"
                strSeparador = strSeparador & QtRegistroM001 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' Example: a QtRegistroM100 of 2 and a QtRegistroM105 of 6 give "|9900|M100|2|"
            ' followed directly by "|9900|M105|6|", since the two tests are adjacent.
            If QtRegistroM100 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M100|"
                strSeparador = strSeparador & QtRegistroM100 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM105 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M105|"
                strSeparador = strSeparador & QtRegistroM105 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM110 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M110|"
                strSeparador = strSeparador & QtRegistroM110 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' The blank line above is layout only. M200 is tested directly after M110 and starts a
            ' run that ends at M230.
            If QtRegistroM200 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M200|"
                strSeparador = strSeparador & QtRegistroM200 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM205 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M205|"
                strSeparador = strSeparador & QtRegistroM205 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM210 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M210|"
                strSeparador = strSeparador & QtRegistroM210 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' M210 and M211 are separate tests. A positive M211 counter writes a line even when
            ' M210 is zero, and the reverse also holds.
            If QtRegistroM211 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M211|"
                strSeparador = strSeparador & QtRegistroM211 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM220 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M220|"
                strSeparador = strSeparador & QtRegistroM220 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM230 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M230|"
                strSeparador = strSeparador & QtRegistroM230 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' M300 and M350 are tested one after the other, then M400 and M410, each with its own
            ' line.
            If QtRegistroM300 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M300|"
                strSeparador = strSeparador & QtRegistroM300 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM350 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M350|"
                strSeparador = strSeparador & QtRegistroM350 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM400 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M400|"
                strSeparador = strSeparador & QtRegistroM400 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM410 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M410|"
                strSeparador = strSeparador & QtRegistroM410 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' M500, M505 and M510 are three consecutive tests, so when all three counters are
            ' positive their lines are adjacent.
            If QtRegistroM500 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M500|"
                strSeparador = strSeparador & QtRegistroM500 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM505 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M505|"
                strSeparador = strSeparador & QtRegistroM505 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM510 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M510|"
                strSeparador = strSeparador & QtRegistroM510 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' Despite the blank lines among them, M600, M605, M610, M611, M620 and M630 form six
            ' consecutive tests.
            If QtRegistroM600 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M600|"
                strSeparador = strSeparador & QtRegistroM600 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            If QtRegistroM605 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M605|"
                strSeparador = strSeparador & QtRegistroM605 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM610 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M610|"
                strSeparador = strSeparador & QtRegistroM610 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' M611 is tested between M610 and M620. A count of 1 here gives "|9900|M611|1|".
            If QtRegistroM611 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M611|"
                strSeparador = strSeparador & QtRegistroM611 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM620 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M620|"
                strSeparador = strSeparador & QtRegistroM620 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistroM630 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M630|"
                strSeparador = strSeparador & QtRegistroM630 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' M700, M800 and M810 are single tests separated only by blank lines, and M810 is the
            ' last one before M990.
            If QtRegistroM700 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M700|"
                strSeparador = strSeparador & QtRegistroM700 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            If QtRegistroM800 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M800|"
                strSeparador = strSeparador & QtRegistroM800 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            If QtRegistroM810 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M810|"
                strSeparador = strSeparador & QtRegistroM810 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            If QtRegistroM990 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "M990|"
                strSeparador = strSeparador & QtRegistroM990 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            'BLOCO 1
            If QtRegistro1001 > 0 Then
                ' Block 1 is the last data block. Its lines come before the block 9 entries
                ' that start with 9001.
                strSeparador = "|"
                ' Block 1 has 11 tests, 1001 through 1990, so it adds 0 to 11 lines.
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1001|"
                strSeparador = strSeparador & QtRegistro1001 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' These codes are all digits, like those of block 0, but they are tested after block
            ' M. Their lines therefore appear after every M line and not next to the 0xxx lines.
            If QtRegistro1100 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1100|"
                strSeparador = strSeparador & QtRegistro1100 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' 1300, 1310 and 1320 are separate tests, so a 1310 count is never folded into the
            ' 1300 line.
            If QtRegistro1300 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1300|"
                strSeparador = strSeparador & QtRegistro1300 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistro1310 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1310|"
                strSeparador = strSeparador & QtRegistro1310 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If


            If QtRegistro1320 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1320|"
                strSeparador = strSeparador & QtRegistro1320 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' 1350, 1360 and 1370 follow the 1320 test. The blank lines between them do not affect
            ' their order.
            If QtRegistro1350 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1350|"
                strSeparador = strSeparador & QtRegistro1350 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            If QtRegistro1360 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1360|"
                strSeparador = strSeparador & QtRegistro1360 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            If QtRegistro1370 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1370|"
                strSeparador = strSeparador & QtRegistro1370 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' 1500 and 1900 are the last detail types tested before 1990.
            If QtRegistro1500 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1500|"
                strSeparador = strSeparador & QtRegistro1500 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            If QtRegistro1900 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1900|"
                strSeparador = strSeparador & QtRegistro1900 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' 1990 is the last data-block record tested. Everything after it belongs to block
            ' 9, and all of it is counted in the same QtLinhasBloco9 total.
            If QtRegistro1990 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "1990|"
                strSeparador = strSeparador & QtRegistro1990 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' 9001 is the only record of block 9 reported through its own counter. The 9900,
            ' 9990 and 9999 entries below come from the running total and from literals. Its
            ' line is written before the self-count, so it is already included in
            ' QtRegistro9900 when the +3 total is formed.
            If QtRegistro9001 > 0 Then
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                strSeparador = strSeparador & "9001|"
                strSeparador = strSeparador & QtRegistro9001 & "|"
                QtLinhasBloco9 += 1
                QtRegistro9900 += 1
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If

            ' This line must come after every other record type's line, because its count is
            ' built from how many of those were written. A test moved below it would be left
            ' out of the total. QtRegistro9900 is read before this block adds to it, so the
            ' test only asks whether at least one line was written above. When none was, this
            ' self-count line is skipped, but the 9990 and 9999 lines are still written. In
            ' that case this method adds only 2 to QtRegistro9900.
            If QtRegistro9900 > 0 Then
                ' The test reads the whole of QtRegistro9900, which includes whatever it held on
                ' entry as well as the lines from this call. A nonzero entry value alone is
                ' therefore enough for the self-count line to be written.
                strSeparador = "|"
                strSeparador = strSeparador & "9900|"
                ' Here the code field is 9900 itself, so this line reads "|9900|9900|" before its
                ' count. It is the only line in which both fields carry the same code.
                strSeparador = strSeparador & "9900|"
                ' The count written for 9900 must include lines that do not exist yet: this
                ' line and the two fixed lines for 9990 and 9999 below. That is why 3 is added
                ' to the running total. Three more increments of QtRegistro9900 follow, one
                ' here and one in each fixed block. So when this branch runs, the number
                ' written equals the value QtRegistro9900 holds when the method returns.
                ' Example: if both counters start at zero and only 0000, 0001, 0990 and 9001
                ' were counted, four lines are written first. This line then reads
                ' "|9900|9900|7|" (4 + 3), and QtRegistro9900 and QtLinhasBloco9 both end at
                ' 7. If a line is added after this point, or one of the two fixed lines is
                ' removed, the 3 has to change with it. Otherwise the declared count no longer
                ' matches the lines in the file.
                strSeparador = strSeparador & CStr(QtRegistro9900 + 3) & "|"
                ' The self-count line counts toward QtLinhasBloco9 like any other, so the block 9
                ' line total includes this line too.
                QtLinhasBloco9 += 1
                ' This increment counts the self-count line itself, which is why the +3
                ' includes it.
                QtRegistro9900 += 1
                ' Once this append is done, the self-count line is in the builder and
                ' QtRegistro9900 has already been raised for it. Two of the three lines the 3
                ' allowed for are still to come.
                ConteudoArquivoStringBuilder.AppendLine(strSeparador)
            End If
            ' The 9990 and 9999 entries have no counter here. Their count is the literal 1, so
            ' these lines are right only while the file carries exactly one line of each type.
            ' Both fixed entries are written whatever the other counters hold, even when every
            ' test above failed.
            strSeparador = "|"
            ' This block always appends "|9900|9990|1|", exactly 13 characters before the newline,
            ' on every call that reaches it.
            strSeparador = strSeparador & "9900|"
            strSeparador = strSeparador & "9990|"
            ' The counters move before the count text is added. The order does not matter
            ' here, because the count is a literal and neither counter is read again in this
            ' block. This is the second of the three lines the +3 above anticipates.
            QtLinhasBloco9 += 1
            QtRegistro9900 += 1
            ' The count is the literal text "1|" appended directly, not a converted number, so
            ' this line's text is the same on every call.
            strSeparador = strSeparador & "1|"
            ' If this append throws, the catch receives the exception with both running totals
            ' already raised for this line, and the 9999 line is never written.
            ConteudoArquivoStringBuilder.AppendLine(strSeparador)

            ' This is the last line of the method. Like the 9990 entry, it adds one to
            ' QtLinhasBloco9 and QtRegistro9900, and it is the third line the +3 anticipates.
            ' Nothing is appended after it, so a new record type must be tested above the
            ' self-count, not after this block.
            strSeparador = "|"
            ' This block always appends "|9900|9999|1|", so on every successful call the last two
            ' lines are the two fixed lines, in this order.
            strSeparador = strSeparador & "9900|"
            strSeparador = strSeparador & "9999|"
            ' On a successful call, QtLinhasBloco9 ends exactly as many lines above its entry
            ' value as were appended, between 2 and 157.
            QtLinhasBloco9 += 1
            ' This is the third and last of the lines the +3 in the self-count anticipates.
            QtRegistro9900 += 1
            strSeparador = strSeparador & "1|"
            ' After this append the method returns. The builder holds all of this call's lines in
            ' order, and nothing already written is removed or rewritten.
            ConteudoArquivoStringBuilder.AppendLine(strSeparador)

        Catch ex As Exception
            ' Only the message of the caught exception is kept. Its type, stack trace and
            ' inner exception are not passed on. Lines already appended to the builder stay
            ' there, and increments already made to the counters are not undone. After a
            ' failure the builder holds a partial block 9, and calling the method again from
            ' that state would append and count those lines a second time.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 9900; " & ex.Message)
        End Try

    End Sub

#End Region

#End Region

End Class
