' Helpers of the SpedFiscalBP class that read sales figures through the data-access object from
' FabricaDeDados, always passing BDados and Contexto.CdPessoaUsuaria. Two functions return sales
' totals for one reduction count, date, printer and ICMS rate: one adds up rate slots from C420
' rows read here, the other hands the work to the data layer. The third method turns each row of a
' date range into a pipe-delimited C495 line, appends it to the caller's StringBuilder and raises
' the class-level counters QtLinhasBlocoC and QtRegistroC495. Every failure is rethrown as a plain
' Exception with a Portuguese prefix followed by the original message.
Imports System.Text
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DataConverter
Imports BriviLio.Valor.Registros
Imports BriviLio.Valor.Exceptions


Partial Public Class SpedFiscalBP

#Region "Métodos privados"
    ''' <summary>
    ''' Reads every C420 row for the given reduction count, date and printer, and returns the sum of
    ''' each slot value whose type code is 0 and whose integer rate equals TxIcms. Up to twenty
    ''' slots per row are checked, and matches from all rows are added together.
    ''' </summary>
    Private Function _ObterValorVendaNaReducaoZ(QtContReducoes As Integer, DtMovimento As Date, NoImpressora As Integer, TxIcms As Decimal) As Decimal
        ' Decimal starts at 0, so the result is 0 when the reader returns no rows or no slot
        ' matches.
        Dim Icms As Decimal
        ' Set to Nothing first so the Finally block can tell whether the reader was ever opened.
        Dim rdr As System.Data.Common.DbDataReader = Nothing
        ' The list shares its name with the element type, and the For Each below walks this local
        ' list. All rows are loaded before any summing starts.
        Dim RegistroC420VO As New List(Of RegistroC420VO)

        With FabricaDeDados.FabricarSpedFiscalDAL
            Try
                ' The reader comes from the data layer, and the Finally block below closes it.
                rdr = ._registroSpedC420(BDados, Contexto.CdPessoaUsuaria, QtContReducoes, DtMovimento, NoImpressora)
                Dim obj As RegistroC420VO

                ' Each row becomes one RegistroC420VO holding twenty triplets: type code (Tp),
                ' value (Vl) and rate (Al).
                While rdr.Read
                    obj = New RegistroC420VO

                    With obj
                        ' A null column becomes 0. Because type code 0 is the one summed below, a
                        ' slot with a null type and a rate equal to TxIcms still counts. When
                        ' TxIcms is 0, slots with null rates match too.
                        If rdr("TpT01") IsNot DBNull.Value Then .TpT01 = CInt(rdr("TpT01")) Else .TpT01 = 0
                        If rdr("VlT01") IsNot DBNull.Value Then .VlT01 = CDec(rdr("VlT01")) Else .VlT01 = 0
                        ' CInt rounds the rate to the nearest integer, with halves going to the
                        ' even number. A stored 17.5 becomes 18 and 12.5 becomes 12, so a
                        ' fractional TxIcms can never equal any Al field.
                        If rdr("AlT01") IsNot DBNull.Value Then .AlT01 = CInt(rdr("AlT01")) Else .AlT01 = 0

                        If rdr("TpT02") IsNot DBNull.Value Then .TpT02 = CInt(rdr("TpT02")) Else .TpT02 = 0
                        If rdr("VlT02") IsNot DBNull.Value Then .VlT02 = CDec(rdr("VlT02")) Else .VlT02 = 0
                        If rdr("AlT02") IsNot DBNull.Value Then .AlT02 = CInt(rdr("AlT02")) Else .AlT02 = 0

                        If rdr("TpT03") IsNot DBNull.Value Then .TpT03 = CInt(rdr("TpT03")) Else .TpT03 = 0
                        If rdr("VlT03") IsNot DBNull.Value Then .VlT03 = CDec(rdr("VlT03")) Else .VlT03 = 0
                        If rdr("AlT03") IsNot DBNull.Value Then .AlT03 = CInt(rdr("AlT03")) Else .AlT03 = 0

                        If rdr("TpT04") IsNot DBNull.Value Then .TpT04 = CInt(rdr("TpT04")) Else .TpT04 = 0
                        If rdr("VlT04") IsNot DBNull.Value Then .VlT04 = CDec(rdr("VlT04")) Else .VlT04 = 0
                        If rdr("AlT04") IsNot DBNull.Value Then .AlT04 = CInt(rdr("AlT04")) Else .AlT04 = 0

                        If rdr("TpT05") IsNot DBNull.Value Then .TpT05 = CInt(rdr("TpT05")) Else .TpT05 = 0
                        If rdr("VlT05") IsNot DBNull.Value Then .VlT05 = CDec(rdr("VlT05")) Else .VlT05 = 0
                        If rdr("AlT05") IsNot DBNull.Value Then .AlT05 = CInt(rdr("AlT05")) Else .AlT05 = 0

                        If rdr("TpT06") IsNot DBNull.Value Then .TpT06 = CInt(rdr("TpT06")) Else .TpT06 = 0
                        If rdr("VlT06") IsNot DBNull.Value Then .VlT06 = CDec(rdr("VlT06")) Else .VlT06 = 0
                        If rdr("AlT06") IsNot DBNull.Value Then .AlT06 = CInt(rdr("AlT06")) Else .AlT06 = 0

                        If rdr("TpT07") IsNot DBNull.Value Then .TpT07 = CInt(rdr("TpT07")) Else .TpT07 = 0
                        If rdr("VlT07") IsNot DBNull.Value Then .VlT07 = CDec(rdr("VlT07")) Else .VlT07 = 0
                        If rdr("AlT07") IsNot DBNull.Value Then .AlT07 = CInt(rdr("AlT07")) Else .AlT07 = 0

                        If rdr("TpT08") IsNot DBNull.Value Then .TpT08 = CInt(rdr("TpT08")) Else .TpT08 = 0
                        If rdr("VlT08") IsNot DBNull.Value Then .VlT08 = CDec(rdr("VlT08")) Else .VlT08 = 0
                        If rdr("AlT08") IsNot DBNull.Value Then .AlT08 = CInt(rdr("AlT08")) Else .AlT08 = 0

                        If rdr("TpT09") IsNot DBNull.Value Then .TpT09 = CInt(rdr("TpT09")) Else .TpT09 = 0
                        If rdr("VlT09") IsNot DBNull.Value Then .VlT09 = CDec(rdr("VlT09")) Else .VlT09 = 0
                        If rdr("AlT09") IsNot DBNull.Value Then .AlT09 = CInt(rdr("AlT09")) Else .AlT09 = 0

                        If rdr("TpT10") IsNot DBNull.Value Then .TpT10 = CInt(rdr("TpT10")) Else .TpT10 = 0
                        If rdr("VlT10") IsNot DBNull.Value Then .VlT10 = CDec(rdr("VlT10")) Else .VlT10 = 0
                        If rdr("AlT10") IsNot DBNull.Value Then .AlT10 = CInt(rdr("AlT10")) Else .AlT10 = 0

                        If rdr("TpT11") IsNot DBNull.Value Then .TpT11 = CInt(rdr("TpT11")) Else .TpT11 = 0
                        If rdr("VlT11") IsNot DBNull.Value Then .VlT11 = CDec(rdr("VlT11")) Else .VlT11 = 0
                        If rdr("AlT11") IsNot DBNull.Value Then .AlT11 = CInt(rdr("AlT11")) Else .AlT11 = 0

                        If rdr("TpT12") IsNot DBNull.Value Then .TpT12 = CInt(rdr("TpT12")) Else .TpT12 = 0
                        If rdr("VlT12") IsNot DBNull.Value Then .VlT12 = CDec(rdr("VlT12")) Else .VlT12 = 0
                        If rdr("AlT12") IsNot DBNull.Value Then .AlT12 = CInt(rdr("AlT12")) Else .AlT12 = 0

                        If rdr("TpT13") IsNot DBNull.Value Then .TpT13 = CInt(rdr("TpT13")) Else .TpT13 = 0
                        If rdr("VlT13") IsNot DBNull.Value Then .VlT13 = CDec(rdr("VlT13")) Else .VlT13 = 0
                        If rdr("AlT13") IsNot DBNull.Value Then .AlT13 = CInt(rdr("AlT13")) Else .AlT13 = 0

                        If rdr("TpT14") IsNot DBNull.Value Then .TpT14 = CInt(rdr("TpT14")) Else .TpT14 = 0
                        If rdr("VlT14") IsNot DBNull.Value Then .VlT14 = CDec(rdr("VlT14")) Else .VlT14 = 0
                        If rdr("AlT14") IsNot DBNull.Value Then .AlT14 = CInt(rdr("AlT14")) Else .AlT14 = 0

                        If rdr("TpT15") IsNot DBNull.Value Then .TpT15 = CInt(rdr("TpT15")) Else .TpT15 = 0
                        If rdr("VlT15") IsNot DBNull.Value Then .VlT15 = CDec(rdr("VlT15")) Else .VlT15 = 0
                        If rdr("AlT15") IsNot DBNull.Value Then .AlT15 = CInt(rdr("AlT15")) Else .AlT15 = 0

                        If rdr("TpT16") IsNot DBNull.Value Then .TpT16 = CInt(rdr("TpT16")) Else .TpT16 = 0
                        If rdr("VlT16") IsNot DBNull.Value Then .VlT16 = CDec(rdr("VlT16")) Else .VlT16 = 0
                        If rdr("AlT16") IsNot DBNull.Value Then .AlT16 = CInt(rdr("AlT16")) Else .AlT16 = 0

                        If rdr("TpT17") IsNot DBNull.Value Then .TpT17 = CInt(rdr("TpT17")) Else .TpT17 = 0
                        If rdr("VlT17") IsNot DBNull.Value Then .VlT17 = CDec(rdr("VlT17")) Else .VlT17 = 0
                        If rdr("AlT17") IsNot DBNull.Value Then .AlT17 = CInt(rdr("AlT17")) Else .AlT17 = 0

                        If rdr("TpT18") IsNot DBNull.Value Then .TpT18 = CInt(rdr("TpT18")) Else .TpT18 = 0
                        If rdr("VlT18") IsNot DBNull.Value Then .VlT18 = CDec(rdr("VlT18")) Else .VlT18 = 0
                        If rdr("AlT18") IsNot DBNull.Value Then .AlT18 = CInt(rdr("AlT18")) Else .AlT18 = 0

                        If rdr("TpT19") IsNot DBNull.Value Then .TpT19 = CInt(rdr("TpT19")) Else .TpT19 = 0
                        If rdr("VlT19") IsNot DBNull.Value Then .VlT19 = CDec(rdr("VlT19")) Else .VlT19 = 0
                        If rdr("AlT19") IsNot DBNull.Value Then .AlT19 = CInt(rdr("AlT19")) Else .AlT19 = 0

                        If rdr("TpT20") IsNot DBNull.Value Then .TpT20 = CInt(rdr("TpT20")) Else .TpT20 = 0
                        If rdr("VlT20") IsNot DBNull.Value Then .VlT20 = CDec(rdr("VlT20")) Else .VlT20 = 0
                        If rdr("AlT20") IsNot DBNull.Value Then .AlT20 = CInt(rdr("AlT20")) Else .AlT20 = 0

                    End With
                    RegistroC420VO.Add(obj)
                End While

                ' Example with TxIcms 18: slot 1 (Tp 0, Al 18, Vl 100) is added, slot 2 (Tp 0, Al
                ' 12, Vl 50) is skipped for its rate, and slot 3 (Tp 1, Al 18, Vl 30) is skipped
                ' for its type. This row adds 100.
                For Each item As RegistroC420VO In RegistroC420VO
                    ' Every slot uses the same two-part test: the type code must be 0 and the rate
                    ' must equal TxIcms. Integer-to-Decimal comparison makes 18 equal 18.00.
                    If item.TpT01 = 0 Then
                        If item.AlT01 = TxIcms Then
                            Icms = Icms + item.VlT01
                        End If
                    End If
                    If item.TpT02 = 0 Then
                        If item.AlT02 = TxIcms Then
                            Icms = Icms + item.VlT02
                        End If
                    End If
                    If item.TpT03 = 0 Then
                        If item.AlT03 = TxIcms Then
                            Icms = Icms + item.VlT03
                        End If
                    End If
                    If item.TpT04 = 0 Then
                        If item.AlT04 = TxIcms Then
                            Icms = Icms + item.VlT04
                        End If
                    End If
                    If item.TpT05 = 0 Then
                        If item.AlT05 = TxIcms Then
                            Icms = Icms + item.VlT05
                        End If
                    End If
                    If item.TpT06 = 0 Then
                        If item.AlT06 = TxIcms Then
                            Icms = Icms + item.VlT06
                        End If
                    End If
                    If item.TpT07 = 0 Then
                        If item.AlT07 = TxIcms Then
                            Icms = Icms + item.VlT07
                        End If
                    End If
                    If item.TpT08 = 0 Then
                        If item.AlT08 = TxIcms Then
                            Icms = Icms + item.VlT08
                        End If
                    End If
                    If item.TpT09 = 0 Then
                        If item.AlT09 = TxIcms Then
                            Icms = Icms + item.VlT09
                        End If
                    End If
                    If item.TpT10 = 0 Then
                        If item.AlT10 = TxIcms Then
                            Icms = Icms + item.VlT10
                        End If
                    End If
                    If item.TpT11 = 0 Then
                        If item.AlT11 = TxIcms Then
                            Icms = Icms + item.VlT11
                        End If
                    End If

                    ' Slots 12 to 20 follow the same rule as slots 1 to 11.
                    If item.TpT12 = 0 Then
                        If item.AlT12 = TxIcms Then

                            Icms = Icms + item.VlT12
                        End If
                    End If

                    If item.TpT13 = 0 Then
                        If item.AlT13 = TxIcms Then
                            Icms = Icms + item.VlT13
                        End If

                    End If

                    If item.TpT14 = 0 Then
                        If item.AlT14 = TxIcms Then
                            Icms = Icms + item.VlT14
                        End If
                    End If
                    If item.TpT15 = 0 Then
                        If item.AlT15 = TxIcms Then
                            Icms = Icms + item.VlT15
                        End If
                    End If
                    If item.TpT16 = 0 Then
                        If item.AlT16 = TxIcms Then
                            Icms = Icms + item.VlT16
                        End If
                    End If
                    If item.TpT17 = 0 Then
                        If item.AlT17 = TxIcms Then

                            Icms = Icms + item.VlT17
                        End If
                    End If

                    If item.TpT18 = 0 Then
                        If item.AlT18 = TxIcms Then
                            Icms = Icms + item.VlT18
                        End If
                    End If

                    If item.TpT19 = 0 Then
                        If item.AlT19 = TxIcms Then

                            Icms = Icms + item.VlT19
                        End If
                    End If

                    If item.TpT20 = 0 Then
                        If item.AlT20 = TxIcms Then

                            Icms = Icms + item.VlT20
                        End If
                    End If
                Next

            Catch ex As Exception
                ' Only the message text of the caught exception is kept in the new exception. Its
                ' type and stack trace are not attached.
                Throw New Exception("Houve erro ao gerar os valores vendidos pela Redução Z (ObterValorVendaNaReducaoZ); " & ex.Message)
            Finally
                ' Closes the reader whether the loop finished or threw, so the connection resource
                ' is released before the result or exception leaves the method.
                If Not rdr Is Nothing Then rdr.Close()
            End Try

        End With

        ' The accumulated total from all rows and slots is returned.
        Return Icms
    End Function

    ''' <summary>
    ''' Gets the item-level sales total for the same filters straight from the data layer; no
    ''' summing happens here.
    ''' </summary>
    Private Function _ObterValorVendaNoItem(QtContReducoes As Integer, DtMovimento As Date, NoImpressora As Integer, TxIcms As Decimal) As Decimal
        Dim ValorVenda As Decimal

        With FabricaDeDados.FabricarSpedFiscalDAL()
            ' Convert.ToInt32 rounds TxIcms to the nearest integer, with halves going to the even
            ' number, before the data layer sees it. For example, 17.5 becomes 18 and 12.5 becomes
            ' 12, so 12.5 and 12 select the same rows.
            ValorVenda = ._ObterValorVendaNoItem(BDados, Contexto.CdPessoaUsuaria, QtContReducoes, DtMovimento, NoImpressora, Convert.ToInt32(TxIcms))
        End With

        Return ValorVenda
    End Function

    ''' <summary>
    ''' Writes one C495 line per row from the data layer for the period and appends it to
    ''' ConteudoArquivoStringBuilder. Note the parameter order: the end date comes first here, but
    ''' the data layer receives DtInicio before DtFinal, so callers must pass DtFinal first.
    ''' </summary>
    Private Sub _geraRegistroC495(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtFinal As Date, DtInicio As Date)
        Dim rdr As System.Data.Common.DbDataReader = Nothing

        With FabricaDeDados.FabricarSpedFiscalDAL()

            Try
                ' The row order, and so the order of the lines in the file, is whatever the data
                ' layer returns.
                rdr = ._registroSpedC495(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)
                ' Despite its name, this string builds a C495 line. It is reset for each row.
                Dim RegC470 As String

                While rdr.Read
                    RegC470 = String.Empty

                    ' The line has the form |C495|field|...|field|, with a leading pipe and a pipe
                    ' after every field. That gives fourteen data fields after the record code.
                    RegC470 = RegC470 & "|"
                    RegC470 = RegC470 & "C495|"
                    ' The rate has two decimals, so 18 becomes 18.00. Format uses the current
                    ' culture's decimal separator.
                    RegC470 = RegC470 & Format(rdr("TxIcms"), "##0.00") & "|"
                    ' Product code and unit code are written as returned, without formatting.
                    RegC470 = RegC470 & rdr("CdProduto") & "|"
                    ' Quantities and amounts have three decimals, so 2.5 becomes 2.500.
                    RegC470 = RegC470 & Format(rdr("QtUnidade"), "########0.000") & "|"
                    RegC470 = RegC470 & Format(rdr("QtUnidadeCancelada"), "########0.000") & "|"
                    RegC470 = RegC470 & rdr("CdUnidade") & "|"
                    RegC470 = RegC470 & Format(rdr("VlVendaLiquidaItem"), "########0.000") & "|"

                    ' Each optional amount that is exactly zero leaves its field empty, producing
                    ' two adjacent pipes. Any other value is written with three decimals, so a
                    ' discount of 1.5 gives 1.500|.
                    If rdr("VlDesconto") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlDesconto"), "########0.000") & "|"
                    End If

                    ' Cancelled amount, surcharge, ICMS base, ICMS, exempt, non-taxed and ICMS ST
                    ' fields all follow the same zero-means-empty rule, in that fixed order.
                    If rdr("VlCancelamentoItem") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlCancelamentoItem"), "########0.000") & "|"
                    End If

                    If rdr("VlAcrescimo") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlAcrescimo"), "########0.000") & "|"
                    End If

                    If rdr("VlBaseCalculoIcms") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlBaseCalculoIcms"), "########0.000") & "|"
                    End If

                    If rdr("VlIcms") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlIcms"), "########0.000") & "|"
                    End If

                    If rdr("VlIsentas") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlIsentas"), "########0.000") & "|"
                    End If

                    If rdr("VlNaoTributado") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlNaoTributado"), "########0.000") & "|"
                    End If

                    If rdr("VlIcmsST") = 0 Then
                        RegC470 = RegC470 & "|"
                    Else
                        RegC470 = RegC470 & Format(rdr("VlIcmsST"), "########0.000") & "|"
                    End If


                    ' These counters are class fields that keep growing across calls. Each line
                    ' written here adds one to the block C line count and one to the C495 count.
                    QtLinhasBlocoC += 1
                    QtRegistroC495 += 1
                    ' AppendLine ends each record with Environment.NewLine.
                    ConteudoArquivoStringBuilder.AppendLine(RegC470)

                End While

            Catch ex As Exception
                ' As in the other method, only the original message text is carried into the new
                ' exception.
                Throw New Exception("Houve erro ao gerar os registros C495 (Resumo mensal de itens no ECF); " & ex.Message)
            Finally
                ' The reader is closed on both normal and error paths, after any line already
                ' appended stays in the builder.
                If rdr IsNot Nothing Then rdr.Close()
            End Try

        End With
    End Sub
#End Region

End Class
