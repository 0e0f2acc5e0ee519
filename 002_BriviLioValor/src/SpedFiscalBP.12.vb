' Builds the pipe-delimited lines of a fiscal text file and appends them to a shared
' StringBuilder. It covers utility-bill notes (C500 with their C590 rows), the block C closing
' line (C990), the block D opening line (D001) and transport documents (D100). Each generator gets
' a DAL from FabricaDeDados and runs a query scoped by BDados, the user in Contexto and a date
' range or entry number, then formats each row as "|code|field|...|". Parent lines are written
' before their child lines: each C500 line is followed at once by its C590 lines, and each D100
' line by a call to _geraRegistroD190. Class-level line and record counters grow as lines are
' written, and C990 reports QtLinhasBlocoC, so it has to run after every other block C line.
Imports System.Text
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Partial Public Class SpedFiscalBP
#Region "ATRIBUTOS"

#End Region 'ATRIBUTOS

#Region " PROPRIEDADES "

#End Region 'PROPRIEDADES

#Region " MÉTODOS PRIVADOS "
    ''' <summary>
    ''' Reads every C500 row for the period into a list, closes the reader, then writes one line per
    ''' row followed by that row's C590 lines. Null numeric and text columns become 0, 0.0 or an
    ''' empty string before formatting.
    ''' </summary>
    Private Sub _geraRegistroC500(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicio As Date, DtFinal As Date)
        Dim Dao As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim dr As DbDataReader = Nothing
        Dim ListaRegistroC500 As List(Of RegistroC500VO) = New List(Of RegistroC500VO)
        Dim Linha As String
        Try

            ' The query is filtered by the current database, the user's CdPessoaUsuaria and the
            ' DtInicio/DtFinal range passed in.
            dr = Dao._registroSpedC500(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            Dim RegistroC500 As RegistroC500VO

            While dr.Read()

                RegistroC500 = New RegistroC500VO
                With RegistroC500
                    If dr("CdFornecedor") IsNot DBNull.Value Then
                        .CdFornecedor = CInt(dr("CdFornecedor"))
                    Else
                        .CdFornecedor = 0
                    End If

                    If dr("NoEntrada") IsNot DBNull.Value Then
                        .NoEntrada = CInt(dr("NoEntrada"))
                    Else
                        .NoEntrada = 0
                    End If

                    If dr("DsModeloNF") IsNot DBNull.Value Then
                        .DsModeloNF = CStr(dr("DsModeloNF"))
                    Else
                        .DsModeloNF = String.Empty
                    End If

                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = String.Empty
                    End If

                    If dr("CdSubSerie") IsNot DBNull.Value Then
                        .CdSubSerie = CStr(dr("CdSubSerie"))
                    Else
                        .CdSubSerie = String.Empty
                    End If

                    If dr("NoNota") IsNot DBNull.Value Then
                        .NoNota = CInt(dr("NoNota"))
                    Else
                        .NoNota = 0
                    End If

                    If dr("DtEmissao") IsNot DBNull.Value Then
                        .DtEmissao = CDate(dr("DtEmissao"))
                    Else
                        .DtEmissao = CDate(String.Empty)
                    End If

                    If dr("DtSaida") IsNot DBNull.Value Then
                        .DtSaida = CDate(dr("DtSaida"))
                    Else
                        .DtSaida = CDate(String.Empty)
                    End If

                    If dr("VlTotal") IsNot DBNull.Value Then
                        .VlTotal = CDec(dr("VlTotal"))
                    Else
                        .VlTotal = 0.0
                    End If

                    If dr("VlTotalConsumido") IsNot DBNull.Value Then
                        .VlTotalConsumido = CDec(dr("VlTotalConsumido"))
                    Else
                        .VlTotalConsumido = 0.0
                    End If

                    If dr("VlDesconto") IsNot DBNull.Value Then
                        .VlDesconto = CDec(dr("VlDesconto"))
                    Else
                        .VlDesconto = 0.0
                    End If

                    If dr("VlNaoTributado") IsNot DBNull.Value Then
                        .VlNaoTributado = CDec(dr("VlNaoTributado"))
                    Else
                        .VlNaoTributado = 0.0
                    End If

                    If dr("VlCobradoNomeTerceiros") IsNot DBNull.Value Then
                        .VlCobradoNomeTerceiros = CDec(dr("VlCobradoNomeTerceiros"))
                    Else
                        .VlCobradoNomeTerceiros = 0.0
                    End If

                    If dr("VlOutrasDespesas") IsNot DBNull.Value Then
                        .VlOutrasDespesas = CDec(dr("VlOutrasDespesas"))
                    Else
                        .VlOutrasDespesas = 0.0
                    End If

                    If dr("VlBasCalIcms") IsNot DBNull.Value Then
                        .VlBasCalIcms = CDec(dr("VlBasCalIcms"))
                    Else
                        .VlBasCalIcms = 0.0
                    End If

                    If dr("VlIcms") IsNot DBNull.Value Then
                        .VlIcms = CDec(dr("VlIcms"))
                    Else
                        .VlIcms = 0.0
                    End If

                    If dr("VlBasCalIcmsST") IsNot DBNull.Value Then
                        .VlBasCalIcmsST = CDec(dr("VlBasCalIcmsST"))
                    Else
                        .VlBasCalIcmsST = 0.0
                    End If

                    If dr("VlIcmsST") IsNot DBNull.Value Then
                        .VlIcmsST = CDec(dr("VlIcmsST"))
                    Else
                        .VlIcmsST = 0.0
                    End If

                    If dr("VlPis") IsNot DBNull.Value Then
                        .VlPis = CDec(dr("VlPis"))
                    Else
                        .VlPis = 0.0
                    End If

                    If dr("VlCofins") IsNot DBNull.Value Then
                        .VlCofins = CDec(dr("VlCofins"))
                    Else
                        .VlCofins = 0.0
                    End If
                End With
                ListaRegistroC500.Add(RegistroC500)
            End While

            ' Closing here, before the write loop, means this query's reader is not left open
            ' while _geraRegistroC590 opens its own reader on BDados for each item; the Finally
            ' close covers paths where an exception stops the method earlier.
            If Not dr Is Nothing Then dr.Close()

            For Each item As RegistroC500VO In ListaRegistroC500

                Linha = String.Empty
                ' Fields so far are the leading pipe, the record code, two fixed values 0 and 1,
                ' the supplier code and the model padded to two digits, so "6" becomes "06" while
                ' "29" stays "29".
                Linha += "|"
                Linha += "C500|"
                Linha += "0|"
                Linha += "1|"
                Linha += item.CdFornecedor.ToString & "|"
                Linha += item.DsModeloNF.ToString.PadLeft(2, "0"c) & "|"

                ' The situation field is "01" when the exit date falls outside DtInicio..DtFinal,
                ' for example one day before DtInicio, and "00" when it lies inside the period,
                ' both bounds included.
                If item.DtSaida < DtInicio Or item.DtSaida > DtFinal Then
                    Linha += "01|"
                Else
                    Linha += "00|"
                End If

                ' The series and subseries are written as read, so a null column, stored above as
                ' an empty string, yields an empty field.
                If item.DsSerie Is DBNull.Value Then
                    Linha += "|"
                Else
                    Linha += item.DsSerie.ToString & "|"
                End If

                If item.CdSubSerie Is DBNull.Value Then
                    Linha += "|"
                Else
                    Linha += item.CdSubSerie.ToString & "|"
                End If

                ' A fixed "01" precedes the note number; both dates are written as day, month and
                ' four-digit year with no separators.
                Linha += "01|"
                Linha += item.NoNota & "|"
                Linha += Format(item.DtEmissao, "ddMMyyyy") & "|"
                Linha += Format(item.DtSaida, "ddMMyyyy") & "|"
                ' The pattern "########0.00" keeps at least one integer digit and exactly two
                ' decimals with no grouping: 1234.5 becomes "1234.50" and 0.3 becomes "0.30".
                Linha += Format(item.VlTotal, "########0.00") & "|"

                ' Optional amounts are written only when greater than zero, and zero or negative
                ' values leave just the separator. VlTotal and VlTotalConsumido, by contrast, are
                ' always written, even as "0.00".
                If item.VlDesconto > 0 Then
                    Linha += Format(item.VlDesconto, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                Linha += Format(item.VlTotalConsumido, "########0.00") & "|"

                If item.VlNaoTributado > 0 Then
                    Linha += Format(item.VlNaoTributado, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If item.VlCobradoNomeTerceiros > 0 Then
                    Linha += Format(item.VlCobradoNomeTerceiros, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If item.VlOutrasDespesas > 0 Then
                    Linha += Format(item.VlOutrasDespesas, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If item.VlBasCalIcms > 0 Then
                    Linha += Format(item.VlBasCalIcms, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If item.VlIcms > 0 Then
                    Linha += Format(item.VlIcms, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If item.VlBasCalIcmsST > 0 Then
                    Linha += Format(item.VlBasCalIcmsST, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If item.VlIcmsST > 0 Then
                    Linha += Format(item.VlIcmsST, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                ' This position never carries a value; the empty field keeps PIS and COFINS in
                ' their places after ICMS ST.
                Linha += "|"

                If item.VlPis > 0 Then
                    Linha += Format(item.VlPis, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If item.VlCofins > 0 Then
                    Linha += Format(item.VlCofins, "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                ' Eight more separators close the line with its trailing fields empty; their
                ' number fixes how many fields the line has.
                Linha += "|"
                Linha += "|"
                Linha += "|"
                Linha += "|"
                Linha += "|"
                Linha += "|"
                Linha += "|"
                Linha += "|"
                ConteudoArquivoStringBuilder.AppendLine(Linha)

                ' The C590 lines go directly after their C500 line and are looked up by NoEntrada,
                ' not by NoNota.
                _geraRegistroC590(ConteudoArquivoStringBuilder, item.NoEntrada)

                ' The C500 counters grow only after the child lines are written. _geraRegistroC590
                ' adds to QtLinhasBlocoC for each of its own lines, so the block total counts both
                ' kinds.
                QtLinhasBlocoC += 1
                QtRegistroC500 += 1
            Next
        Catch ex As Exception
            ' Only the original message is carried into the new exception, prefixed with the
            ' record being generated.
            Throw New Exception("Houve erro ao gerar os registros C500 (NF energia elétrica, água e gás); " & ex.Message)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one C590 line per row returned for the given entry number. It is called once per C500
    ''' item, so one query runs per note.
    ''' </summary>
    Private Sub _geraRegistroC590(ByRef ConteudoArquivoStringBuilder As StringBuilder, NoEntrada As Integer)
        Dim Dao As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim dr As DbDataReader = Nothing
        Try

            dr = Dao._registroSpedC590(BDados, Contexto.CdPessoaUsuaria, NoEntrada)

            Dim Linha As String

            While dr.Read()
                Linha = String.Empty
                Linha += "|"
                Linha += "C590|"
                ' This pads on the left to three characters, so "0" becomes "000" and "10"
                ' becomes "010".
                Linha += dr("NoSitTributaria").ToString.PadLeft(3, "0"c) & "|"
                Linha += dr("CdCfopItem").ToString & "|"

                ' Column values are compared and formatted as Object. The rate uses "##0.00", so
                ' 18 gives "18.00" and 7.5 gives "7.50", while a zero rate leaves the field empty.
                If dr("TxIcms") > 0 Then
                    Linha += Format(dr("TxIcms"), "##0.00") & "|"
                Else
                    Linha += "|"
                End If

                ' The rule matches the C500 amounts: values above zero use "########0.00", and
                ' zero or less leave the field empty.
                If dr("VlSomaDeTotalItem") > 0 Then
                    Linha += Format(dr("VlSomaDeTotalItem"), "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If dr("VlBaseCalculo") > 0 Then
                    Linha += Format(dr("VlBaseCalculo"), "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If dr("VlIcms") > 0 Then
                    Linha += Format(dr("VlIcms"), "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If dr("VlBaseCalculoImcsSt") > 0 Then
                    Linha += Format(dr("VlBaseCalculoImcsSt"), "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If dr("VlIcmsST") > 0 Then
                    Linha += Format(dr("VlIcmsST"), "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                If dr("VlReducaoBaseCalculo") > 0 Then
                    Linha += Format(dr("VlReducaoBaseCalculo"), "########0.00") & "|"
                Else
                    Linha += "|"
                End If

                ' The closing separator leaves the last field of every C590 line empty.
                Linha += "|"
                ConteudoArquivoStringBuilder.AppendLine(Linha)
                ' Every C590 line counts toward the block C total that C990 reports.
                QtLinhasBlocoC += 1
                QtRegistroC590 += 1
            End While
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros C590 (Registro análitico de NF de energia, água e gás); " & ex.Message)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Closes block C with its line count. The counter is raised before the line is built, so the
    ''' total includes the C990 line itself: if 4 block C lines were counted before the call, it
    ''' writes "|C990|5|". It must therefore be the last block C line written.
    ''' </summary>
    Private Sub _geraRegistroC990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            Dim Linha As String
            QtLinhasBlocoC += 1
            QtRegistroC990 += 1
            Linha = String.Empty
            Linha += "|"
            Linha += "C990|"
            Linha += QtLinhasBlocoC.ToString & "|"
            ConteudoArquivoStringBuilder.AppendLine(Linha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro C990 (Encerramento do bloco C); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens block D with a movement indicator: "0" when the period has D100 or D500 rows, "1" when
    ''' it has neither.
    ''' </summary>
    Private Sub _geraRegistroD001(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicio As Date, DtFinal As Date)

        Dim Linha As String
        Dim IndMovimento As Boolean

        ' These checks run outside the Try, so their exceptions reach the caller with their own
        ' D100/D500 messages instead of the D001 one. The D500 query runs only when no D100 rows
        ' exist. IndMovimento starts False, so with no rows in either query the Else branch below
        ' writes "1|".
        If _existeRegistroD100(DtInicio, DtFinal) Then
            IndMovimento = True
        ElseIf _existeRegistroD500(DtInicio, DtFinal) Then
            IndMovimento = True
        End If

        Try
            Linha = String.Empty
            Linha += "|"
            Linha += "D001|"

            If IndMovimento Then
                Linha += "0|"
            Else
                Linha += "1|"
            End If

            ' The counters are raised before the line is appended.
            QtLinhasBlocoD += 1
            QtRegistroD001 += 1

            ConteudoArquivoStringBuilder.AppendLine(Linha)

        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro D001 (Abertura do bloco D); " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same DAL query that _geraRegistroD100 uses and reports only whether it returned any
    ''' row. The Finally closes the reader after HasRows has been read for the Return.
    ''' </summary>
    Private Function _existeRegistroD100(DtInicio As Date, DtFinal As Date) As Boolean

        Dim Dao As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim dr As DbDataReader = Nothing

        Try
            dr = Dao._registroSpedD100(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)
            Return dr.HasRows

        Catch ex As Exception
            Throw New Exception("Houve erro ao verificar se existe registro D100 (Conhecimento de transporte); " & ex.Message)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Function
    ''' <summary>
    ''' Mirrors _existeRegistroD100 for the D500 query; _geraRegistroD001 uses the result only to
    ''' set its indicator.
    ''' </summary>
    Private Function _existeRegistroD500(DtInicio As Date, DtFinal As Date) As Boolean

        Dim Dao As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim dr As DbDataReader = Nothing

        Try
            dr = Dao._registroSpedD500(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)
            Return dr.HasRows

        Catch ex As Exception
            Throw New Exception("Houve erro ao verificar se existe registros D500 (NF comunicação e telecomunicação); " & ex.Message)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Function
    ''' <summary>
    ''' Loads all D100 rows for the period into a list, closes the reader, then writes one D100 line
    ''' per row and calls _geraRegistroD190 after each. Null columns get zero-like defaults, and a
    ''' null DsSerie becomes 0, which is written as "0" when there is no key.
    ''' </summary>
    Private Sub _geraRegistroD100(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicio As Date, DtFinal As Date)

        Dim Dao As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()
        Dim dr As DbDataReader = Nothing
        Dim ListaRegistroD100 As List(Of RegistroD100VO) = New List(Of RegistroD100VO)
        Dim Linha As String
        Try

            dr = Dao._registroSpedD100(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            Dim RegistroD100 As RegistroD100VO

            While dr.Read()

                RegistroD100 = New RegistroD100VO
                With RegistroD100
                    If dr("CdFornecedor") IsNot DBNull.Value Then
                        .CdFornecedor = CInt(dr("CdFornecedor"))
                    Else
                        .CdFornecedor = 0
                    End If

                    If dr("CdModelo") IsNot DBNull.Value Then
                        .CdModelo = CInt(dr("CdModelo"))
                    Else
                        .CdModelo = 0
                    End If

                    If dr("DsChaveCte") IsNot DBNull.Value Then
                        .DsChaveCte = CStr(dr("DsChaveCte"))
                    Else
                        .DsChaveCte = String.Empty
                    End If

                    If dr("DsSerie") IsNot DBNull.Value Then
                        .DsSerie = CStr(dr("DsSerie"))
                    Else
                        .DsSerie = 0
                    End If

                    If dr("CdSubSerie") IsNot DBNull.Value Then
                        .CdSubSerie = CInt(dr("CdSubSerie"))
                    Else
                        .CdSubSerie = 0
                    End If

                    If dr("NoCtrc") IsNot DBNull.Value Then
                        .NoCtrc = CInt(dr("NoCtrc"))
                    Else
                        .NoCtrc = 0
                    End If

                    If dr("DtEmissaoCtrc") IsNot DBNull.Value Then
                        .DtEmissaoCtrc = CDate(dr("DtEmissaoCtrc"))
                    Else
                        .DtEmissaoCtrc = "0"
                    End If

                    If dr("VlFrete") IsNot DBNull.Value Then
                        .VlFrete = CDec(dr("VlFrete"))
                    Else
                        .VlFrete = 0.0
                    End If

                    If dr("NoPagadorFrete") IsNot DBNull.Value Then
                        .NoPagadorFrete = CInt(dr("NoPagadorFrete"))
                    Else
                        .NoPagadorFrete = 0
                    End If

                    If dr("VlBaseCalculoIcms") IsNot DBNull.Value Then
                        .VlBaseCalculoIcms = CDec(dr("VlBaseCalculoIcms"))
                    Else
                        .VlBaseCalculoIcms = 0.0
                    End If

                    If dr("VlIcms") IsNot DBNull.Value Then
                        .VlIcms = CDec(dr("VlIcms"))
                    Else
                        .VlIcms = 0.0
                    End If

                    If dr("VlIsenta") IsNot DBNull.Value Then
                        .VlIsenta = CDec(dr("VlIsenta"))
                    Else
                        .VlIsenta = 0.0
                    End If

                    If dr("VlOutras") IsNot DBNull.Value Then
                        .VlOutras = CDec(dr("VlOutras"))
                    Else
                        .VlOutras = 0.0
                    End If

                    If dr("CdCidadeRemetente") IsNot DBNull.Value Then
                        .CdCidadeRemetente = CInt(dr("CdCidadeRemetente"))
                    Else
                        .CdCidadeRemetente = 0
                    End If

                    If dr("CdCidadeDestinatario") IsNot DBNull.Value Then
                        .CdCidadeDestinatario = CInt(dr("CdCidadeDestinatario"))
                    Else
                        .CdCidadeDestinatario = 0
                    End If

                    If dr("CdTipoCtrc") IsNot DBNull.Value Then
                        .CdTipoCtrc = CInt(dr("CdTipoCtrc"))
                    Else
                        .CdTipoCtrc = 0
                    End If
                End With
                ListaRegistroD100.Add(RegistroD100)
            End While

            ' Closed before the loop so no reader from this query remains open while
            ' _geraRegistroD190 runs for each item.
            If Not dr Is Nothing Then dr.Close()

            For Each item As RegistroD100VO In ListaRegistroD100

                Linha = String.Empty
                Linha += "|"
                Linha += "D100|"
                ' Fixed "0" and "1" come first, then the supplier code and the model through
                ' Format "00" (8 gives "08", 57 stays "57"). A fixed "00" situation follows.
                Linha += "0|"
                Linha += "1|"
                Linha += item.CdFornecedor.ToString & "|"
                Linha += Format(item.CdModelo, "00") & "|"
                Linha += "00|"

                ' In Visual Basic, comparing a String with Nothing treats Nothing as "", so an
                ' empty key (the null default) takes the DsSerie branch. Otherwise the series is
                ' the three characters starting at position 23 of the key, since Mid counts from
                ' 1.
                If item.DsChaveCte <> Nothing Then
                    Linha += Mid(item.DsChaveCte, 23, 3) & "|"
                Else
                    Linha += item.DsSerie.ToString & "|"
                End If

                ' A subseries of 0, which is also the null default, leaves the field empty.
                If item.CdSubSerie = 0 Then
                    Linha += "|"
                Else
                    Linha += item.CdSubSerie.ToString & "|"
                End If

                Linha += item.NoCtrc.ToString & "|"

                ' The key is written in full when present and left empty otherwise, under the same
                ' Nothing/"" rule as above.
                If item.DsChaveCte = Nothing Then
                    Linha += "|"
                Else
                    Linha += item.DsChaveCte.ToString & "|"
                End If

                ' The emission date fills both date fields.
                Linha += Format(item.DtEmissaoCtrc, "ddMMyyyy") & "|"
                Linha += Format(item.DtEmissaoCtrc, "ddMMyyyy") & "|"
                Linha += "|"
                Linha += "|"
                ' The amount fields, in order, are: freight, a fixed 0.00, the payer indicator,
                ' freight again, ICMS base, ICMS, and exempt plus other values. For example,
                ' VlIsenta 10 and VlOutras 5.5 give "15.50". Unlike the optional C500 fields,
                ' zeros here are written as "0.00".
                Linha += Format(item.VlFrete, "########0.00") & "|"
                Linha += Format(0, "########0.00") & "|"
                Linha += item.NoPagadorFrete.ToString & "|"
                Linha += Format(item.VlFrete, "########0.00") & "|"
                Linha += Format(item.VlBaseCalculoIcms, "########0.00") & "|"
                Linha += Format(item.VlIcms, "########0.00") & "|"
                Linha += Format(item.VlIsenta + item.VlOutras, "########0.00") & "|"
                Linha += "|"
                Linha += "|"

                ' The sender and recipient city codes, zero-padded to seven digits (1234 becomes
                ' "0001234"), are added only when DtInicio is not before the cutoff in this
                ' comparison. Otherwise the line ends after the two empty fields above, with two
                ' fewer fields.
                If Not DtInicio < "01/01/2018" Then
                    Linha += Format(item.CdCidadeRemetente, "0000000") & "|"
                    Linha += Format(item.CdCidadeDestinatario, "0000000") & "|"
                End If

                ' Each D100 line counts toward the block D total before it is appended.
                QtLinhasBlocoD += 1
                QtRegistroD100 += 1

                ConteudoArquivoStringBuilder.AppendLine(Linha)

                ' Called right after the D100 line is appended, so whatever it writes follows that
                ' line. It receives CdTipoCtrc, the supplier and the CTRC number.
                _geraRegistroD190(ConteudoArquivoStringBuilder, item.CdTipoCtrc, item.CdFornecedor, item.NoCtrc)

            Next
        Catch ex As Exception
            ' Only the original message is kept, prefixed with the D100 record name.
            Throw New Exception("Houve erro ao gerar os registros D100 (Conhecimento de transporte); " & ex.Message)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try

    End Sub
#End Region 'MÉTODOS PRIVADOS

#Region " MÉTODOS PROTEGIDOS "
#End Region 'MÉTODOS PROTEGIDOS

#Region " MÉTODOS PUBLICOS "
#End Region 'MÉTODOS PUBLICOS

#Region " DESTRUTORES "
#End Region 'DESTRUTORES

End Class
