' Builds the C420 lines of a SPED fiscal file for one fiscal printer, one movement date and one
' reduction counter. It first reads every row the data layer returns into RegistroC420VO objects,
' turning each null column into zero, and closes the reader before any output is written. It then
' walks the list and appends pipe-delimited lines to the caller's StringBuilder: one per taxed
' slot 01 to 20, per non-taxed ICMS or ISS total, and per discount or cancellation figure, each
' only when its value calls for a line. When the profile is "B", _geraRegistroC425 is called right
' after the ICMS lines so its output sits under its parent line. Every C420 line written raises
' the counters QtLinhasBlocoC and QtRegistroC420, which are shared with the rest of the partial
' class.
Option Strict Off
Option Explicit On

Imports System
Imports System.Security.Cryptography
Imports System.Text
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json

Partial Public Class SpedFiscalBP


    ''' <summary>
    ''' Nothing is returned; the results are the text appended to ConteudoArquivoStringBuilder and
    ''' the increased class counters. QtContReducoes, DtMovimento and NoImpressora select the rows
    ''' and are passed on to _geraRegistroC425, which takes them in a different order (NoImpressora,
    ''' DtMovimento, QtContReducoes). DsPerfil only decides whether those child calls happen.
    ''' </summary>
    Private Sub _geraRegistroC420(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, ByVal QtContReducoes As Integer, ByVal DtMovimento As Date, ByVal NoImpressora As Integer, ByVal DsPerfil As String)
        ' Obtained from the factory on each call; the reader its query returns is the only
        ' database resource this method closes.
        Dim SpedFiscalBD As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        ' Starts as Nothing so the Finally block can tell whether the query returned a reader
        ' before it tries to close it.
        Dim RegistroC420ReaderVO As Common.DbDataReader = Nothing
        ' Reused for every output line; each block resets it to String.Empty before building, so
        ' no text carries over from the previous line.
        Dim lLinha As String
        ' Holds every row before any line is written, which lets the reader be closed before
        ' _geraRegistroC425 runs. An empty result leaves it empty, and the method then appends
        ' nothing and changes no counter.
        Dim RegistroC420Col As New List(Of RegistroC420VO)
        Try
            ' The query is filtered by the user code taken from Contexto plus the three reduction
            ' keys; BDados and Contexto come from outside this method and are passed through
            ' unchanged.
            RegistroC420ReaderVO = SpedFiscalBD._registroSpedC420(BDados, Contexto.CdPessoaUsuaria, QtContReducoes, DtMovimento, NoImpressora)
            ' Declared once, but a new object is assigned for each row inside the loop, so each
            ' list entry is independent.
            Dim RegistroC420VO As RegistroC420VO
            'REALIZA A COLETA DOS DADOS DO BANCO...
            While RegistroC420ReaderVO.Read
                ' A fresh instance per row is required: reusing one instance would make every list
                ' entry refer to the values of the last row read.
                RegistroC420VO = New RegistroC420VO
                With RegistroC420VO
                    ' Every column follows the same rule: DBNull becomes 0. The TpTnn, VlTnn and
                    ' AlTnn triples are read for slots 01 to 20 in that order, and each name must
                    ' exist in the result set, since Item throws for a column the reader does not
                    ' have and the Catch below then reports it.
                    If Not RegistroC420ReaderVO.Item("TpT01") Is DBNull.Value Then
                        ' Only whether this code equals 0 matters later: 0 writes T in the
                        ' totalizer code and any other value writes S.
                        .TpT01 = CInt(RegistroC420ReaderVO.Item("TpT01"))
                    Else
                        ' Because the null default is 0, a slot whose type column is null is
                        ' written as T when its amount is above zero.
                        .TpT01 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT01") Is DBNull.Value Then
                        ' CDec keeps the amount as Decimal for the two-decimal formatting later;
                        ' an amount of zero or below is treated like a null one and produces no
                        ' line.
                        .VlT01 = CDec(RegistroC420ReaderVO.Item("VlT01"))
                    Else
                        ' A null amount becomes 0 and suppresses this slot's line entirely, along
                        ' with any child call for it.
                        .VlT01 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT01") Is DBNull.Value Then
                        ' CInt rounds to a whole number before the later scaling by 100, using
                        ' round-half-to-even: a stored 17.5 becomes 18 and is written as 1800,
                        ' while 12.5 becomes 12 and is written as 1200.
                        .AlT01 = CInt(RegistroC420ReaderVO.Item("AlT01"))
                    Else
                        ' A null rate becomes 0, which the later Format writes as 0000, so a slot
                        ' with an amount but no rate yields a code such as 01T0000.
                        .AlT01 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT02") Is DBNull.Value Then
                        .TpT02 = CInt(RegistroC420ReaderVO.Item("TpT02"))
                    Else
                        .TpT02 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT02") Is DBNull.Value Then
                        .VlT02 = CDec(RegistroC420ReaderVO.Item("VlT02"))
                    Else
                        .VlT02 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT02") Is DBNull.Value Then
                        .AlT02 = CInt(RegistroC420ReaderVO.Item("AlT02"))
                    Else
                        .AlT02 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT03") Is DBNull.Value Then
                        .TpT03 = CInt(RegistroC420ReaderVO.Item("TpT03"))
                    Else
                        .TpT03 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT03") Is DBNull.Value Then
                        .VlT03 = CDec(RegistroC420ReaderVO.Item("VlT03"))
                    Else
                        .VlT03 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT03") Is DBNull.Value Then
                        .AlT03 = CInt(RegistroC420ReaderVO.Item("AlT03"))
                    Else
                        .AlT03 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT04") Is DBNull.Value Then
                        .TpT04 = CInt(RegistroC420ReaderVO.Item("TpT04"))
                    Else
                        .TpT04 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT04") Is DBNull.Value Then
                        .VlT04 = CDec(RegistroC420ReaderVO.Item("VlT04"))
                    Else
                        .VlT04 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT04") Is DBNull.Value Then
                        .AlT04 = CInt(RegistroC420ReaderVO.Item("AlT04"))
                    Else
                        .AlT04 = 0
                    End If
                    ' From here the slots repeat the slot 01 reading pattern; only the two-digit
                    ' suffix changes, and it must match the suffix used for the same slot in the
                    ' writing loop.
                    If Not RegistroC420ReaderVO.Item("TpT05") Is DBNull.Value Then
                        .TpT05 = CInt(RegistroC420ReaderVO.Item("TpT05"))
                    Else
                        .TpT05 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT05") Is DBNull.Value Then
                        .VlT05 = CDec(RegistroC420ReaderVO.Item("VlT05"))
                    Else
                        .VlT05 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT05") Is DBNull.Value Then
                        .AlT05 = CInt(RegistroC420ReaderVO.Item("AlT05"))
                    Else
                        .AlT05 = 0
                    End If
                    ' Slot 06 columns; as in every slot, the three columns are read independently,
                    ' so a null type with a non-null amount still produces a line.
                    If Not RegistroC420ReaderVO.Item("TpT06") Is DBNull.Value Then
                        .TpT06 = CInt(RegistroC420ReaderVO.Item("TpT06"))
                    Else
                        .TpT06 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT06") Is DBNull.Value Then
                        .VlT06 = CDec(RegistroC420ReaderVO.Item("VlT06"))
                    Else
                        .VlT06 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT06") Is DBNull.Value Then
                        .AlT06 = CInt(RegistroC420ReaderVO.Item("AlT06"))
                    Else
                        .AlT06 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT07") Is DBNull.Value Then
                        .TpT07 = CInt(RegistroC420ReaderVO.Item("TpT07"))
                    Else
                        .TpT07 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT07") Is DBNull.Value Then
                        .VlT07 = CDec(RegistroC420ReaderVO.Item("VlT07"))
                    Else
                        .VlT07 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT07") Is DBNull.Value Then
                        .AlT07 = CInt(RegistroC420ReaderVO.Item("AlT07"))
                    Else
                        .AlT07 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT08") Is DBNull.Value Then
                        .TpT08 = CInt(RegistroC420ReaderVO.Item("TpT08"))
                    Else
                        .TpT08 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT08") Is DBNull.Value Then
                        .VlT08 = CDec(RegistroC420ReaderVO.Item("VlT08"))
                    Else
                        .VlT08 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT08") Is DBNull.Value Then
                        .AlT08 = CInt(RegistroC420ReaderVO.Item("AlT08"))
                    Else
                        .AlT08 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT09") Is DBNull.Value Then
                        .TpT09 = CInt(RegistroC420ReaderVO.Item("TpT09"))
                    Else
                        .TpT09 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT09") Is DBNull.Value Then
                        .VlT09 = CDec(RegistroC420ReaderVO.Item("VlT09"))
                    Else
                        .VlT09 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT09") Is DBNull.Value Then
                        .AlT09 = CInt(RegistroC420ReaderVO.Item("AlT09"))
                    Else
                        .AlT09 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT10") Is DBNull.Value Then
                        .TpT10 = CInt(RegistroC420ReaderVO.Item("TpT10"))
                    Else
                        .TpT10 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT10") Is DBNull.Value Then
                        ' The later test compares this Decimal with 0, so a tiny positive amount
                        ' such as 0.001 still counts as above zero and is then printed rounded as
                        ' 0.00.
                        .VlT10 = CDec(RegistroC420ReaderVO.Item("VlT10"))
                    Else
                        .VlT10 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT10") Is DBNull.Value Then
                        .AlT10 = CInt(RegistroC420ReaderVO.Item("AlT10"))
                    Else
                        .AlT10 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT11") Is DBNull.Value Then
                        .TpT11 = CInt(RegistroC420ReaderVO.Item("TpT11"))
                    Else
                        .TpT11 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT11") Is DBNull.Value Then
                        .VlT11 = CDec(RegistroC420ReaderVO.Item("VlT11"))
                    Else
                        .VlT11 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT11") Is DBNull.Value Then
                        .AlT11 = CInt(RegistroC420ReaderVO.Item("AlT11"))
                    Else
                        .AlT11 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT12") Is DBNull.Value Then
                        .TpT12 = CInt(RegistroC420ReaderVO.Item("TpT12"))
                    Else
                        .TpT12 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT12") Is DBNull.Value Then
                        .VlT12 = CDec(RegistroC420ReaderVO.Item("VlT12"))
                    Else
                        .VlT12 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT12") Is DBNull.Value Then
                        .AlT12 = CInt(RegistroC420ReaderVO.Item("AlT12"))
                    Else
                        .AlT12 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT13") Is DBNull.Value Then
                        .TpT13 = CInt(RegistroC420ReaderVO.Item("TpT13"))
                    Else
                        .TpT13 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT13") Is DBNull.Value Then
                        .VlT13 = CDec(RegistroC420ReaderVO.Item("VlT13"))
                    Else
                        .VlT13 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT13") Is DBNull.Value Then
                        .AlT13 = CInt(RegistroC420ReaderVO.Item("AlT13"))
                    Else
                        .AlT13 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT14") Is DBNull.Value Then
                        .TpT14 = CInt(RegistroC420ReaderVO.Item("TpT14"))
                    Else
                        .TpT14 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT14") Is DBNull.Value Then
                        .VlT14 = CDec(RegistroC420ReaderVO.Item("VlT14"))
                    Else
                        .VlT14 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT14") Is DBNull.Value Then
                        .AlT14 = CInt(RegistroC420ReaderVO.Item("AlT14"))
                    Else
                        .AlT14 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT15") Is DBNull.Value Then
                        .TpT15 = CInt(RegistroC420ReaderVO.Item("TpT15"))
                    Else
                        .TpT15 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT15") Is DBNull.Value Then
                        .VlT15 = CDec(RegistroC420ReaderVO.Item("VlT15"))
                    Else
                        .VlT15 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT15") Is DBNull.Value Then
                        .AlT15 = CInt(RegistroC420ReaderVO.Item("AlT15"))
                    Else
                        .AlT15 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT16") Is DBNull.Value Then
                        .TpT16 = CInt(RegistroC420ReaderVO.Item("TpT16"))
                    Else
                        .TpT16 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT16") Is DBNull.Value Then
                        .VlT16 = CDec(RegistroC420ReaderVO.Item("VlT16"))
                    Else
                        .VlT16 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT16") Is DBNull.Value Then
                        .AlT16 = CInt(RegistroC420ReaderVO.Item("AlT16"))
                    Else
                        .AlT16 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT17") Is DBNull.Value Then
                        .TpT17 = CInt(RegistroC420ReaderVO.Item("TpT17"))
                    Else
                        .TpT17 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT17") Is DBNull.Value Then
                        .VlT17 = CDec(RegistroC420ReaderVO.Item("VlT17"))
                    Else
                        .VlT17 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT17") Is DBNull.Value Then
                        .AlT17 = CInt(RegistroC420ReaderVO.Item("AlT17"))
                    Else
                        .AlT17 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT18") Is DBNull.Value Then
                        .TpT18 = CInt(RegistroC420ReaderVO.Item("TpT18"))
                    Else
                        .TpT18 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT18") Is DBNull.Value Then
                        .VlT18 = CDec(RegistroC420ReaderVO.Item("VlT18"))
                    Else
                        .VlT18 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT18") Is DBNull.Value Then
                        .AlT18 = CInt(RegistroC420ReaderVO.Item("AlT18"))
                    Else
                        .AlT18 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("TpT19") Is DBNull.Value Then
                        .TpT19 = CInt(RegistroC420ReaderVO.Item("TpT19"))
                    Else
                        .TpT19 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT19") Is DBNull.Value Then
                        .VlT19 = CDec(RegistroC420ReaderVO.Item("VlT19"))
                    Else
                        .VlT19 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT19") Is DBNull.Value Then
                        .AlT19 = CInt(RegistroC420ReaderVO.Item("AlT19"))
                    Else
                        .AlT19 = 0
                    End If
                    ' Slot 20 is the last slot read; no TpT21 or similar column is read, so such a
                    ' column would have no effect even if the query returned it.
                    If Not RegistroC420ReaderVO.Item("TpT20") Is DBNull.Value Then
                        .TpT20 = CInt(RegistroC420ReaderVO.Item("TpT20"))
                    Else
                        .TpT20 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlT20") Is DBNull.Value Then
                        .VlT20 = CDec(RegistroC420ReaderVO.Item("VlT20"))
                    Else
                        .VlT20 = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("AlT20") Is DBNull.Value Then
                        .AlT20 = CInt(RegistroC420ReaderVO.Item("AlT20"))
                    Else
                        .AlT20 = 0
                    End If
                    ' From here the totals are read as amounts only, with no type or rate. In the
                    ' writing loop VlSubTribICMS maps to the code F1, VlIsentasICMS to I1 and
                    ' VlNaoIncidenciaICMS to N1.
                    If Not RegistroC420ReaderVO.Item("VlSubTribICMS") Is DBNull.Value Then
                        .VlSubTribICMS = CDec(RegistroC420ReaderVO.Item("VlSubTribICMS"))
                    Else
                        .VlSubTribICMS = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlIsentasICMS") Is DBNull.Value Then
                        .VlIsentasICMS = CDec(RegistroC420ReaderVO.Item("VlIsentasICMS"))
                    Else
                        .VlIsentasICMS = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlNaoIncidenciaICMS") Is DBNull.Value Then
                        .VlNaoIncidenciaICMS = CDec(RegistroC420ReaderVO.Item("VlNaoIncidenciaICMS"))
                    Else
                        .VlNaoIncidenciaICMS = 0
                    End If
                    ' The ISS counterparts map to FS1, Is1 and NS1, and unlike the ICMS ones they
                    ' never trigger _geraRegistroC425.
                    If Not RegistroC420ReaderVO.Item("VlSubTribISS") Is DBNull.Value Then
                        .VlSubTribISS = CDec(RegistroC420ReaderVO.Item("VlSubTribISS"))
                    Else
                        .VlSubTribISS = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlIsentasISS") Is DBNull.Value Then
                        .VlIsentasISS = CDec(RegistroC420ReaderVO.Item("VlIsentasISS"))
                    Else
                        .VlIsentasISS = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlNaoIncidenciaISS") Is DBNull.Value Then
                        .VlNaoIncidenciaISS = CDec(RegistroC420ReaderVO.Item("VlNaoIncidenciaISS"))
                    Else
                        .VlNaoIncidenciaISS = 0
                    End If
                    ' The split discount columns and the overall VlDescontos are all needed: when
                    ' VlDescontosISS is zero, the DS line derives the ISS share as VlDescontos
                    ' minus VlDescontosICMS.
                    If Not RegistroC420ReaderVO.Item("VlDescontosICMS") Is DBNull.Value Then
                        .VlDescontosICMS = CDec(RegistroC420ReaderVO.Item("VlDescontosICMS"))
                    Else
                        .VlDescontosICMS = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlDescontosISS") Is DBNull.Value Then
                        .VlDescontosISS = CDec(RegistroC420ReaderVO.Item("VlDescontosISS"))
                    Else
                        .VlDescontosISS = 0
                    End If
                    ' A null overall discount becomes 0; with a positive VlDescontosICMS this
                    ' makes the DS condition true and the derived DS amount negative.
                    If Not RegistroC420ReaderVO.Item("VlDescontos") Is DBNull.Value Then
                        .VlDescontos = CDec(RegistroC420ReaderVO.Item("VlDescontos"))
                    Else
                        .VlDescontos = 0
                    End If
                    ' Cancellations work the same way: Can-T falls back to VlCancelamentos minus
                    ' VlCancelamentosISS when VlCancelamentosICMS is zero, so all three columns
                    ' must be read.
                    If Not RegistroC420ReaderVO.Item("VlCancelamentosICMS") Is DBNull.Value Then
                        .VlCancelamentosICMS = CDec(RegistroC420ReaderVO.Item("VlCancelamentosICMS"))
                    Else
                        .VlCancelamentosICMS = 0
                    End If
                    If Not RegistroC420ReaderVO.Item("VlCancelamentosISS") Is DBNull.Value Then
                        .VlCancelamentosISS = CDec(RegistroC420ReaderVO.Item("VlCancelamentosISS"))
                    Else
                        .VlCancelamentosISS = 0
                    End If
                    ' With all three cancellation columns null, every figure is 0, 0 + 0 equals 0,
                    ' and neither Can-T nor Can-S is written.
                    If Not RegistroC420ReaderVO.Item("VlCancelamentos") Is DBNull.Value Then
                        .VlCancelamentos = CDec(RegistroC420ReaderVO.Item("VlCancelamentos"))
                    Else
                        .VlCancelamentos = 0
                    End If
                End With
                ' Added only after the With block has set every field, so each entry is complete.
                RegistroC420Col.Add(RegistroC420VO)
            End While
            ' Closed here, before any line is written, so no reader stays open during the
            ' _geraRegistroC425 calls; the Finally block also closes it, which covers the case
            ' where reading throws before this point.
            If Not (RegistroC420ReaderVO Is Nothing) Then
                RegistroC420ReaderVO.Close()
            End If
            'AGORA GERA O REGISTRO COM os DADOS CAPTURADOS
            For Each RegC420VO In RegistroC420Col
                'Para cada taxação é gerado um registro:
                If RegC420VO.VlT01 > 0 Then
                    ' Slot 01 line, built in order: leading pipe, record name, totalizer code,
                    ' amount, then two trailing fields, each followed by a pipe. With TpT01 = 0,
                    ' AlT01 = 18 and VlT01 = 1234.5 the line is |C420|01T1800|1234.50|01|01|, with
                    ' the decimal separator of the current culture.
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    ' The code is the slot number, T or S, and the rate times 100 padded to four
                    ' digits: TpT01 = 1 with AlT01 = 7 gives 01S0700. "0000" only pads on the
                    ' left, so a rate of 100 or more produces five digits.
                    lLinha = lLinha & ("01" & IIf(RegC420VO.TpT01 = 0, "T", "S") & Format(RegC420VO.AlT01 * 100, "0000") & "|")
                    ' "########0.00" keeps at least one integer digit and exactly two decimals,
                    ' with no digit grouping: 0.5 becomes 0.50 and 1234.567 becomes 1234.57.
                    ' Format uses the current culture, so the separator is a comma under a culture
                    ' that uses one.
                    lLinha = lLinha & Format(RegC420VO.VlT01, "########0.00") & "|" 'Valor Acumulado
                    ' Both trailing fields repeat the slot number, so slot 01 ends with 01|01| and
                    ' slot 20 with 20|20|.
                    lLinha = lLinha & "01|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "01|" 'Cód Conta de Contabilidade Analítica
                    ' AppendLine adds Environment.NewLine after the text, so each record ends with
                    ' the platform line break.
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    ' Only the exact value "B" writes child records; any other profile, Nothing
                    ' included, writes the C420 line alone.
                    If DsPerfil = "B" Then
                        ' Called after AppendLine so its lines follow their parent C420 line. It
                        ' gets the literal "000" and this slot's rate, with printer, date and
                        ' counter in its own argument order.
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT01)
                    End If
                    ' Both counters rise once for the C420 line only; this method adds nothing to
                    ' them for whatever _geraRegistroC425 writes.
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e segunda taxação
                If RegC420VO.VlT02 > 0 Then
                    ' Slot 02 repeats the slot 01 layout, with 02 in the code and in both trailing
                    ' fields.
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    ' Here + and & are mixed. Every operand is a String (IIf's Object result is
                    ' turned into text by ToString), so + concatenates just as & does and the text
                    ' matches the slot 01 form.
                    lLinha = lLinha & "02" + (IIf(RegC420VO.TpT02 = 0, "T", "S").ToString) + Format(RegC420VO.AlT02 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT02, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "02|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "02|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        ' Same child call as slot 01, with AlT02 as the rate.
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT02)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e terceira taxação
                If RegC420VO.VlT03 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    ' IIf always evaluates both branch arguments; here both are constant letters,
                    ' so this has no side effect.
                    lLinha = lLinha & "03" + (IIf(RegC420VO.TpT03 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT03 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT03, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "03|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "03|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT03)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 4ª taxação
                If RegC420VO.VlT04 > 0 Then
                    ' Slots 04 to 20 follow the same layout; only the number in the code, in both
                    ' trailing fields and in the field names changes.
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "04" + (IIf(RegC420VO.TpT04 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT04 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT04, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "04|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "04|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT04)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 5ª taxação
                If RegC420VO.VlT05 > 0 Then
                    ' A slot whose amount is zero, negative or was null is skipped with no
                    ' placeholder line, so output codes can have gaps: a row with only VlT01 and
                    ' VlT05 above zero yields a 01 line and a 05 line with nothing between.
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "05" + (IIf(RegC420VO.TpT05 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT05 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT05, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "05|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "05|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        ' Each child call must get the rate of its own slot; a block copied
                        ' without changing the AlTnn argument would attach child records under
                        ' another slot's rate.
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT05)
                    End If
                    ' The counters are shared fields of the partial class; nothing here resets
                    ' them, so running this method twice for the same reduction appends and counts
                    ' its lines twice.
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 6ª taxação
                If RegC420VO.VlT06 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "06" + (IIf(RegC420VO.TpT06 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT06 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT06, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "06|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "06|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT06)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 7ª taxação
                If RegC420VO.VlT07 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "07" + (IIf(RegC420VO.TpT07 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT07 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT07, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "07|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "07|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT07)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 8ª taxação
                If RegC420VO.VlT08 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "08" + (IIf(RegC420VO.TpT08 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT08 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT08, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "08|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "08|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT08)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 9ª taxação
                If RegC420VO.VlT09 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "09" + (IIf(RegC420VO.TpT09 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT09 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT09, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "09|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "09|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT09)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 10ª taxação
                If RegC420VO.VlT10 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    ' From slot 10 the slot number is already two digits, and the code keeps its
                    ' seven-character width, e.g. 10T1200.
                    lLinha = lLinha & "10" + (IIf(RegC420VO.TpT10 = 0, "T", "S").ToString()) + Format(RegC420VO.AlT10 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT10, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "10|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "10|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT10)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 11ª taxação
                If RegC420VO.VlT11 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    ' In this form & and + share one expression; + binds tighter, so the type
                    ' letter and rate are joined first and "11" is prefixed after, which gives the
                    ' same text as the earlier slots.
                    lLinha = lLinha & "11" & IIf(RegC420VO.TpT11 = 0, "T", "S").ToString() + Format(RegC420VO.AlT11 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT11, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "11|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "11|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT11)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 12ª taxação
                If RegC420VO.VlT12 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "12" & IIf(RegC420VO.TpT12 = 0, "T", "S").ToString() + Format(RegC420VO.AlT12 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT12, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "12|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "12|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT12)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 13ª taxação
                If RegC420VO.VlT13 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "13" & IIf(RegC420VO.TpT13 = 0, "T", "S").ToString() + Format(RegC420VO.AlT13 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT13, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "13|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "13|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT13)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 14ª taxação
                If RegC420VO.VlT14 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "14" & IIf(RegC420VO.TpT14 = 0, "T", "S").ToString() + Format(RegC420VO.AlT14 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT14, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "14|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "14|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT14)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 15ª taxação
                If RegC420VO.VlT15 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "15" & IIf(RegC420VO.TpT15 = 0, "T", "S").ToString() + Format(RegC420VO.AlT15 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT15, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "15|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "15|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT15)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 16ª taxação
                If RegC420VO.VlT16 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "16" & IIf(RegC420VO.TpT16 = 0, "T", "S").ToString() + Format(RegC420VO.AlT16 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT16, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "16|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "16|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT16)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 17ª taxação
                If RegC420VO.VlT17 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "17" & IIf(RegC420VO.TpT17 = 0, "T", "S").ToString() + Format(RegC420VO.AlT17 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT17, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "17|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "17|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT17)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 18ª taxação
                If RegC420VO.VlT18 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "18" & IIf(RegC420VO.TpT18 = 0, "T", "S").ToString() + Format(RegC420VO.AlT18 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT18, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "18|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "18|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT18)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 19ª taxação
                If RegC420VO.VlT19 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "19" & IIf(RegC420VO.TpT19 = 0, "T", "S").ToString() + Format(RegC420VO.AlT19 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT19, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "19|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "19|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT19)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                '...e 20ª taxação
                If RegC420VO.VlT20 > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    ' Slot 20 is the last taxed slot written; the non-taxed totals follow it for
                    ' the same row.
                    lLinha = lLinha & "20" & IIf(RegC420VO.TpT20 = 0, "T", "S").ToString() + Format(RegC420VO.AlT20 * 100, "0000") & "|"
                    lLinha = lLinha & Format(RegC420VO.VlT20, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "20|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "20|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "000", RegC420VO.AlT20)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                ' The ICMS substitution total is written with the fixed code F1 and empty trailing
                ' fields, so an amount of 250 gives |C420|F1|250.00|||.
                If RegC420VO.VlSubTribICMS > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "F1|"
                    lLinha = lLinha & Format(RegC420VO.VlSubTribICMS, "########0.00") & "|" 'Valor Acumulado
                    ' The empty trailing fields keep their pipes, so these lines have six pipes,
                    ' the same count as the taxed lines.
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        ' Child records for F1 get the literal "060" and a rate of 0, since no
                        ' rate is read for this total.
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "060", 0)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                ' I1 line for VlIsentasICMS, in the same layout as F1.
                If RegC420VO.VlIsentasICMS > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "I1|"
                    lLinha = lLinha & Format(RegC420VO.VlIsentasICMS, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        ' Child call for I1 uses the literal "040" with rate 0.
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "040", 0)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                ' N1 line for VlNaoIncidenciaICMS, in the same layout as F1.
                If RegC420VO.VlNaoIncidenciaICMS > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "N1|"
                    lLinha = lLinha & Format(RegC420VO.VlNaoIncidenciaICMS, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    If DsPerfil = "B" Then
                        ' Child call for N1 uses the literal "041" with rate 0.
                        _geraRegistroC425(ConteudoArquivoStringBuilder, NoImpressora, DtMovimento, QtContReducoes, "041", 0)
                    End If
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                ' The ISS totals FS1, Is1 and NS1 write only the C420 line; no child call is made
                ' for them whatever the profile.
                If RegC420VO.VlSubTribISS > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "FS1|"
                    lLinha = lLinha & Format(RegC420VO.VlSubTribISS, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                If RegC420VO.VlIsentasISS > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    ' The code is written exactly as "Is1", with a lowercase s, unlike FS1 and
                    ' NS1.
                    lLinha = lLinha & "Is1|"
                    lLinha = lLinha & Format(RegC420VO.VlIsentasISS, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                If RegC420VO.VlNaoIncidenciaISS > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "NS1|"
                    lLinha = lLinha & Format(RegC420VO.VlNaoIncidenciaISS, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                'C420 cont..
                If RegC420VO.VlDescontosICMS > 0 Then
                    ' DT carries VlDescontosICMS alone and is written only when that amount is
                    ' above zero.
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "DT|"
                    lLinha = lLinha & Format(RegC420VO.VlDescontosICMS, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                ' DS is written when there is an ISS discount, or when the ICMS discount differs
                ' from the overall discount. VB Or evaluates both sides, which has no effect here.
                ' Example: VlDescontos = 10, VlDescontosICMS = 7 and VlDescontosISS = 0 give a DS
                ' line with 3.00; with VlDescontosICMS = 10 no DS line is written.
                If RegC420VO.VlDescontosISS > 0 Or RegC420VO.VlDescontosICMS <> RegC420VO.VlDescontos Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "DS|"
                    ' A positive stored ISS discount is used directly; otherwise the amount is the
                    ' overall discount minus the ICMS part, written unchanged even when negative,
                    ' e.g. 5 against 7 gives -2.00.
                    If RegC420VO.VlDescontosISS > 0 Then
                        lLinha = lLinha & Format(RegC420VO.VlDescontosISS, "########0.00") & "|" 'Valor Acumulado
                    Else
                        lLinha = lLinha & Format(RegC420VO.VlDescontos - RegC420VO.VlDescontosICMS, "########0.00") & "|" 'Valor Acumulado
                    End If
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                ' Can-T is written when ICMS cancellations are positive, or when the ICMS and ISS
                ' parts together differ from the total. Example: VlCancelamentos = 50,
                ' VlCancelamentosICMS = 0 and VlCancelamentosISS = 20 make 0 + 20 differ from 50,
                ' so Can-T is written with 30.00.
                If RegC420VO.VlCancelamentosICMS > 0 Or RegC420VO.VlCancelamentosICMS + RegC420VO.VlCancelamentosISS <> RegC420VO.VlCancelamentos Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "Can-T|"
                    ' Mirrors the DS rule: a positive ICMS figure is used directly, otherwise the
                    ' total less the ISS part is used.
                    If RegC420VO.VlCancelamentosICMS > 0 Then
                        lLinha = lLinha & Format(RegC420VO.VlCancelamentosICMS, "########0.00") & "|" 'Valor Acumulado
                    Else
                        lLinha = lLinha & Format(RegC420VO.VlCancelamentos - RegC420VO.VlCancelamentosISS, "########0.00") & "|" 'Valor Acumulado
                    End If
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
                ' Can-S reports only the stored ISS cancellations and only when they are above
                ' zero; it is never derived from the total. With 50 split as 30 and 20, Can-T
                ' shows 30.00 and Can-S 20.00.
                If RegC420VO.VlCancelamentosISS > 0 Then
                    lLinha = String.Empty
                    lLinha = lLinha & "|"
                    lLinha = lLinha & "C420|"
                    lLinha = lLinha & "Can-S|"
                    lLinha = lLinha & Format(RegC420VO.VlCancelamentosISS, "########0.00") & "|" 'Valor Acumulado
                    lLinha = lLinha & "|" 'Nº do Totalizador Parcial
                    lLinha = lLinha & "|" 'Cód Conta de Contabilidade Analítica
                    ConteudoArquivoStringBuilder.AppendLine(lLinha)
                    QtLinhasBlocoC += 1
                    QtRegistroC420 += 1
                End If
            Next
        Catch error_ As Exception
            ' Any failure (query, conversion, formatting or a child call) is rethrown as a plain
            ' Exception whose message is the fixed Portuguese prefix followed by the original
            ' message; the original is not attached as an inner exception. Lines already appended
            ' stay in the StringBuilder, and counters already raised stay raised.
            Throw New Exception("Houve erro ao gerar os registros C420 (Totalizadors da Redução Z); " + error_.Message)
        Finally
            ' Runs on success and on failure; on success the reader was already closed after the
            ' reading loop, and on failure this is what closes it.
            If Not (RegistroC420ReaderVO Is Nothing) Then
                RegistroC420ReaderVO.Close()
            End If
        End Try
    End Sub 'FIM '_geraRegistroC420


End Class
