' Writes the closing lines of a pipe-delimited record file into a caller's StringBuilder. A 9990
' line carries the line count of block 9, and a 9999 line carries a total summed from per-record
' counter fields kept elsewhere in this partial class. Both methods increment the shared
' QtLinhasBloco9 counter and read their counters at call time, so every earlier line must already
' be counted when they run. Three delegate types describe callbacks for reporting generation
' progress.
Imports System.Text
Imports System.Transactions
Imports Newtonsoft.Json
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data

Partial Public Class SpedCofinsBP

#Region "1"


#Region "Bloco M"

    Private Sub _geraRegistro9990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            ' Counts this 9990 line itself before its value is built.
            QtLinhasBloco9 += 1
            Dim LinhaArquivo As String
            LinhaArquivo = String.Empty
            LinhaArquivo &= "|9990|"
            ' The written count is one above the counter, which leaves room for one line beyond
            ' those counted so far; e.g. a counter of 4 becomes 5 above and "|9990|6|" is written.
            LinhaArquivo &= (QtLinhasBloco9 + 1).ToString() & "|"
            ConteudoArquivoStringBuilder.AppendLine(LinhaArquivo)
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message names the record and
            ' keeps only the original message text.
            Throw New Exception("Houve um erro quando estava sendo gerado o registro 9990; " & ex.Message)
        End Try
    End Sub

#End Region


#Region "Bloco 9"


    Private Sub _geraRegistro9999(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            ' Sums the per-record counter fields, including those of 9990 and 9999 themselves, so
            ' those must hold their final values before this runs for them to be included.
            Dim QtRegistros = QtRegistro0000 + QtRegistro0001 + QtRegistro0100 + QtRegistro0110 + QtRegistro0111 + QtRegistro0140 + QtRegistro0150 + QtRegistro0190 +
                    QtRegistro0200 + QtRegistro0205 + QtRegistro0206 + QtRegistro0208 + QtRegistro0400 + QtRegistro0450 + QtRegistro0500 + QtRegistro0600 + QtRegistro0990 +
                    QtRegistroA001 + QtRegistroA010 + QtRegistroA100 + QtRegistroA110 + QtRegistroA111 + QtRegistroA120 + QtRegistroA170 + QtRegistroA990 +
                    QtRegistroC001 + QtRegistroC010 + QtRegistroC100 + QtRegistroC110 + QtRegistroC111 + QtRegistroC120 + QtRegistroC170 + QtRegistroC175 + QtRegistroC180 + QtRegistroC181 + QtRegistroC185 + QtRegistroC188 + QtRegistroC190 + QtRegistroC191 + QtRegistroC195 + QtRegistroC198 + QtRegistroC199 + QtRegistroC380 + QtRegistroC381 + QtRegistroC385 + QtRegistroC395 + QtRegistroC396 + QtRegistroC400 + QtRegistroC405 + QtRegistroC481 + QtRegistroC485 + QtRegistroC489 + QtRegistroC490 + QtRegistroC491 + QtRegistroC495 + QtRegistroC499 + QtRegistroC500 + QtRegistroC501 + QtRegistroC505 + QtRegistroC509 + QtRegistroC600 + QtRegistroC601 + QtRegistroC605 + QtRegistroC609 + QtRegistroC990 +
                    QtRegistroD001 + QtRegistroD010 + QtRegistroD100 + QtRegistroD101 + QtRegistroD105 + QtRegistroD111 + QtRegistroD190 + QtRegistroD200 + QtRegistroD201 + QtRegistroD205 + QtRegistroD209 + QtRegistroD300 +
                    QtRegistroD309 + QtRegistroD350 + QtRegistroD359 + QtRegistroD500 + QtRegistroD501 + QtRegistroD505 + QtRegistroD509 + QtRegistroD600 + QtRegistroD601 + QtRegistroD605 + QtRegistroD609 + QtRegistroD990 +
                    QtRegistroF001 + QtRegistroF010 + QtRegistroF100 + QtRegistroF111 + QtRegistroF120 + QtRegistroF129 + QtRegistroF130 + QtRegistroF139 + QtRegistroF150 + QtRegistroF200 + QtRegistroF205 + QtRegistroF210 +
                    QtRegistroF211 + QtRegistroF500 + QtRegistroF509 + QtRegistroF510 + QtRegistroF519 + QtRegistroF525 + QtRegistroF550 + QtRegistroF559 + QtRegistroF560 + QtRegistroF569 + QtRegistroF600 + QtRegistroF700 +
                    QtRegistroF800 + QtRegistroF990 +
                    QtRegistroM001 + QtRegistroM100 + QtRegistroM105 + QtRegistroM110 + QtRegistroM200 + QtRegistroM205 + QtRegistroM210 + QtRegistroM211 + QtRegistroM220 +
                    QtRegistroM230 + QtRegistroM300 + QtRegistroM350 + QtRegistroM400 + QtRegistroM410 + QtRegistroM500 + QtRegistroM505 + QtRegistroM510 + QtRegistroM600 +
                    QtRegistroM605 + QtRegistroM610 + QtRegistroM611 + QtRegistroM620 + QtRegistroM630 + QtRegistroM700 + QtRegistroM800 +
                    QtRegistroM810 + QtRegistroM990 +
                    QtRegistro1900 + QtRegistro1001 + QtRegistro1100 + QtRegistro1300 +
                    QtRegistro1310 + QtRegistro1320 + QtRegistro1350 + QtRegistro1360 + QtRegistro1370 + QtRegistro1500 + QtRegistro1990 +
                    QtRegistro9001 +
                    QtRegistro9900 + QtRegistro9990 + QtRegistro9999

            ' Adds this 9999 line to the block 9 line counter.
            QtLinhasBloco9 += 1
            Dim LinhaArquivo As String
            LinhaArquivo = String.Empty
            LinhaArquivo &= "|9999|"
            ' Writes two above the sum; for a sum of 100 the line is "|9999|102|".
            LinhaArquivo &= (QtRegistros + 2).ToString() & "|"
            ConteudoArquivoStringBuilder.AppendLine(LinhaArquivo)
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registros 9999; " & ex.Message)
        End Try
    End Sub


#End Region

#End Region

    ''' <summary>
    ''' Callback signature for reporting a general progress message as text.
    ''' </summary>
    Public Delegate Sub AndamentoSpedFiscalEventHandler(DsAndamento As String)

    Public Delegate Sub AndamentoDetalheRegistroEventHandler(DsDescricao As String)

    ''' <summary>
    ''' Callback reporting progress as records done against a total plus a description, e.g. 3 of
    ''' 10.
    ''' </summary>
    Public Delegate Sub AndamentoRegistroEventHandler(QtRegistroFeito As Integer, QtRegistroTotal As Integer, DsDescricao As String)

End Class
