' Turns one cash register session into a fixed-width text report for a receipt printer and returns
' it as a single string. GerarRelatorioDoCaixa opens the BDados connection and picks a 43-column
' or 48-column layout from the printer model. It writes a header and a totals block from the
' CaixaBO fields and the Contexto settings. It then fills each detail section from its own
' CaixaDAL query, read row by row through the shared reader dr, closing each reader before the
' next query runs on the same connection. Many local accumulators are shared by several sections,
' and a printer-model trailer is appended after the chosen layout.
Imports System.Text
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Partial Public Class CaixaBP

    ''' <summary>
    ''' Builds the whole cash register report as one string for the printer model given.
    ''' IcFechamentoDeCaixa changes only the title banner, which reads RELATORIO CAIXA or RELATORIO
    ''' PARCIAL CAIXA; every section and figure is the same either way. All queries run on the
    ''' BDados connection opened inside the Try, and any exception is rethrown after the Finally
    ''' block has run.
    ''' </summary>
    Public Function GerarRelatorioDoCaixa(ByVal NoModeloImpressora As Integer, ByVal CaixaBO As CaixaBO, ByVal IcFechamentoDeCaixa As Boolean) As [String]
        ' Every query below receives BDados, so all of them share the single connection opened
        ' inside the Try.
        Dim CaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()

        ' dr is declared outside the Try so the Finally block can close whichever reader is still
        ' assigned when an error occurs.
        Dim dr As DbDataReader = Nothing

        'início dos campos gerais
        'Formando dados do cabeçalho
        Dim Texto As New System.Text.StringBuilder()

        Try
            ' The connection has to be open before the first CaixaDAL call, because every query
            ' receives BDados. If opening fails, control still passes through the Finally block
            ' with dr still Nothing, so only FecharConexao runs there.
            BDados.AbrirConexao()

            ' NoModeloImpressora = 5 selects the 43-column layout below, and every other value
            ' selects the 48-column layout in the Else branch. The two branches print the same
            ' sections in the same order and differ mainly in field widths, so a change to one
            ' usually has to be repeated in the other.
            If NoModeloImpressora = 5 Then
                ' The trade name is trimmed and cut to at most 36 characters before being passed
                ' to FixaTamanhoVariavel with width 43.
                Texto.Append(Comum.Texto.FixaTamanhoVariavel("Empresa : " & Mid(Trim(Contexto.EmpresaUsuariaBO.NmFantasia), 1, 36), 43, " ", System.Drawing.ContentAlignment.MiddleCenter))
                ' AppendLine(" ") ends the centred company line. The separator and banner below
                ' therefore start on a fresh line instead of continuing after the padded trade
                ' name.
                Texto.AppendLine(" ")
                If IcFechamentoDeCaixa Then
                    ' This separator and the one after the banner are the 43-character rule that
                    ' frames every section in this layout. A new section added here should reuse
                    ' the same string so the report keeps one visual width.
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("***********   RELATORIO CAIXA   ***********")
                    ' The date in the banner is the moment the report is generated, not the
                    ' opening or closing time of the register.
                    Texto.AppendLine("***********" & Format(Now, "dd/MM/yyyy HH:mm") & "  ***********")
                    Texto.AppendLine("-------------------------------------------")
                Else
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("*******   RELATORIO PARCIAL CAIXA   *******")
                    ' The partial banner is 7 stars and 7 spaces, then the 16-character
                    ' "dd/MM/yyyy HH:mm" date, then 6 spaces and 7 stars, which gives 43
                    ' characters and matches the separator width.
                    Texto.AppendLine("*******       " & Format(Now, "dd/MM/yyyy HH:mm") & "      *******")
                    Texto.AppendLine("-------------------------------------------")
                End If
                ' NmFuncionario is appended as stored. It is not trimmed, truncated or passed
                ' through RemoveAcentos, so a long name simply runs past the 43-column width.
                Texto.Append("RESPONSAVEL : ").Append(CaixaBO.NmFuncionario)
                Texto.AppendLine("")
                ' Only the date part goes through Format. HrAbertura is appended after a single
                ' space in whatever text form the object produces. Example: an opening on 3 March
                ' at 08:15 prints "03/03/… 08:15" only if HrAbertura already holds "08:15".
                Texto.Append("ABERTURA    : ").Append(Format(CaixaBO.DtAbertura, "dd/MM/yyyy") & " " & CaixaBO.HrAbertura)
                Texto.AppendLine("")
                ' In VB, comparing a Date to Nothing compares it to Date.MinValue. A register that
                ' has no closing date yet prints an empty FECHAMENTO field.
                If CaixaBO.DtFechamento <> Nothing Then
                    ' The closing date goes through the same "dd/MM/yyyy" format as the opening
                    ' date, and HrFechamento is appended as is after a space.
                    Texto.Append("FECHAMENTO  : ").Append(Format(CaixaBO.DtFechamento, "dd/MM/yyyy") & " " & CaixaBO.HrFechamento)
                Else
                    Texto.Append("FECHAMENTO  : ")
                End If
                Texto.AppendLine("")
                ' NoSequencial and CdCaixa are appended through the StringBuilder overload for
                ' their own type. No padding or formatting is applied, so their width follows the
                ' stored value.
                Texto.Append("SEQUENCIA   : ").Append(CaixaBO.NoSequencial)
                Texto.AppendLine("")
                Texto.Append("CODIGO      : ").Append(CaixaBO.CdCaixa)
                Texto.AppendLine("")
                Texto.AppendLine("-------------------------------------------")
                ' From here to the end of the debit and credit blocks, every figure comes from
                ' properties already loaded on CaixaBO. No query runs until the VENDAS A CREDITO
                ' section.
                Texto.AppendLine("*************** RESULTADO *****************")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("              DESCRICAO VALOR              ")
                Texto.AppendLine("-------------------------------------------")
                ' Math.Round without a MidpointRounding argument rounds halves to even: 0.125
                ' becomes 0.12 and 0.135 becomes 0.14. The number is then formatted with the
                ' current culture's decimal separator.
                Texto.Append("DEBITO    : ").Append(Math.Round(CaixaBO.VlTotDebitos, 2))
                ' The DEBITO value is the same VlTotDebitos that is printed again as the debit
                ' SOMA further down, so the two lines always show the same number.
                Texto.AppendLine("")
                ' When IcUtilizaColetaDeSangria is False, the CREDITO shown is VlTotCreditos plus
                ' VlSobraSangria minus VlFaltaSangria. Example: 1000 + 5 - 2 = 1003. The
                ' RECEBIMENTO and credit SOMA lines below apply the same adjustment, so all three
                ' must change together or the credit block stops matching this line.
                If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                    Texto.Append("CREDITO   : ").Append(Math.Round(CaixaBO.VlTotCreditos, 2))
                Else
                    Texto.Append("CREDITO   : ").Append(Math.Round(CaixaBO.VlTotCreditos + CaixaBO.VlSobraSangria - CaixaBO.VlFaltaSangria, 2))
                End If
                Texto.AppendLine("")
                ' VlDiferenca is printed as stored on CaixaBO. It is not recomputed from the
                ' DEBITO and CREDITO lines above, so the sangria adjustment applied to CREDITO
                ' does not change it here.
                Texto.Append("DIFERENÇA : ").Append(Math.Round(CaixaBO.VlDiferenca, 2))
                Texto.AppendLine("")

                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("*************** DEBITOS (*) ***************")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("               DESCRICAO VALOR             ")
                Texto.AppendLine("-------------------------------------------")

                ' Each debit line prints one CaixaBO property rounded to 2 places. The label text
                ' is padded by hand to 15 characters ("PRODUTOS     : "), so a new label must keep
                ' that length for the values to line up.
                Texto.Append("PRODUTOS     : ").Append(Math.Round(CaixaBO.VlTotProdutosVend, 2))
                Texto.AppendLine("")
                Texto.Append("SERVIÇOS     : ").Append(Math.Round(CaixaBO.VlTotServicos, 2))
                ' Each value line is left open by Append and ended by the next AppendLine(""). An
                ' optional line therefore has to end the previous line itself before appending its
                ' own text.
                If CaixaBO.VlTotCombustiveisVend > 0 Then
                    Texto.AppendLine("")
                    Texto.Append("COMBUSTIVEIS : ").Append(Math.Round(CaixaBO.VlTotCombustiveisVend, 2))
                End If
                Texto.AppendLine("")
                ' DESCONTOS, CONTA RECEB, SUPRIMENTOS and AJUSTES are printed whatever their
                ' value, zero included. Only COMBUSTIVEIS and ABASTEC.PEND are conditional.
                Texto.Append("DESCONTOS    : ").Append(Math.Round(CaixaBO.VlDescontoCF, 2))
                Texto.AppendLine("")
                Texto.Append("CONTA RECEB  : ").Append(Math.Round(CaixaBO.VlTotContasRec, 2))
                ' ABASTEC.PEND is printed only for a positive value, so zero or a negative amount
                ' leaves the line out. As with COMBUSTIVEIS, the optional line closes the CONTA
                ' RECEB line before starting its own.
                If CaixaBO.VlAbastecimentosPendentes > 0 Then
                    Texto.AppendLine("")
                    Texto.Append("ABASTEC.PEND : ").Append(Math.Round(CaixaBO.VlAbastecimentosPendentes, 2))
                End If
                Texto.AppendLine("")
                ' This AppendLine("") closes whichever line was left open last, CONTA RECEB or
                ' ABASTEC.PEND. Removing it would join SUPRIMENTOS onto that line.
                Texto.Append("SUPRIMENTOS  : ").Append(Math.Round(CaixaBO.VlSuprimento, 2))
                Texto.AppendLine("")
                Texto.Append("AJUSTES      : ").Append(Math.Round(CaixaBO.VlOutrosDebitos, 2))
                Texto.AppendLine("")
                Texto.AppendLine("-------------------------------------------")
                ' The debit SOMA prints the stored VlTotDebitos. It is not the sum of the lines
                ' printed above it.
                Texto.Append("SOMA         : ").Append(Math.Round(CaixaBO.VlTotDebitos, 2))
                Texto.AppendLine("")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("*************** CREDITOS (+) **************")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("               DESCRICAO VALOR             ")
                Texto.AppendLine("-------------------------------------------")

                If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                    ' RECEBIMENTO uses the same IcUtilizaColetaDeSangria test as CREDITO and the
                    ' credit SOMA. With the flag off, VlRecebimentos 800, sobra 5 and falta 2
                    ' print 803.
                    Texto.Append("RECEBIMENTO  : ").Append(Math.Round(CaixaBO.VlRecebimentos, 2))
                Else
                    Texto.Append("RECEBIMENTO  : ").Append(Math.Round(CaixaBO.VlRecebimentos + CaixaBO.VlSobraSangria - CaixaBO.VlFaltaSangria, 2))
                End If

                Texto.AppendLine("")
                ' VENDA A CRED is the stored VlVendaCredito. The VENDAS A CREDITO section below
                ' lists rows from its own query and has no SOMA, so nothing on the report checks
                ' the rows against this figure.
                Texto.Append("VENDA A CRED : ").Append(Math.Round(CaixaBO.VlVendaCredito, 2))
                Texto.AppendLine("")
                Texto.Append("VALE         : ").Append(Math.Round(CaixaBO.VlVales, 2))
                Texto.AppendLine("")
                Texto.Append("AJUSTE       : ").Append(Math.Round(CaixaBO.VlOutrosCreditos, 2))
                Texto.AppendLine("")
                Texto.AppendLine("-------------------------------------------")

                If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                    ' The credit SOMA repeats the CREDITO figure from the RESULTADO block under
                    ' the same flag. It is not the sum of the four credit lines above it.
                    Texto.Append("SOMA         : ").Append(Math.Round(CaixaBO.VlTotCreditos, 2))
                Else
                    Texto.Append("SOMA         : ").Append(Math.Round(CaixaBO.VlTotCreditos + CaixaBO.VlSobraSangria - CaixaBO.VlFaltaSangria, 2))
                End If
                Texto.AppendLine("")

                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("************* VENDAS A CREDITO ************")
                Texto.AppendLine("-------------------------------------------")
                ' The header labels are fixed text positioned for the 20 + 1 + 10 + 10 column
                ' layout of the rows below. Changing a column width means re-spacing this header
                ' by hand.
                Texto.AppendLine("CLIENTE                   NOTA      VALOR  ")
                Texto.AppendLine("-------------------------------------------")
                ' Each section's reader is closed before dr is reassigned. The next query runs on
                ' the same BDados connection, and the Finally block can only reach the reader
                ' assigned last.
                dr = CaixaDAL._consultarVendaACreditoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                ' When the query returns no rows, the section prints only its headers and the
                ' closing separator of the next section, with no placeholder line.
                While dr.Read()

                    Dim Nm_Pessoa As String
                    ' A null text column becomes an empty string and a null number becomes 0, so a
                    ' row with missing data still prints one line. No_Nota prints as 0 when null.
                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        Nm_Pessoa = dr("Nm_Pessoa")
                    Else
                        Nm_Pessoa = String.Empty
                    End If

                    ' dr(...) returns Object, and the assignment to Integer relies on Visual
                    ' Basic's implicit conversion. A value that cannot be converted or does not
                    ' fit in an Integer throws, and the exception leaves through the Catch and
                    ' Finally blocks.
                    Dim No_Nota As Integer
                    If Not dr("No_Nota") Is DBNull.Value Then
                        No_Nota = dr("No_Nota")
                    Else
                        No_Nota = 0
                    End If

                    Dim Vl_TotalLiquido As Decimal
                    If Not dr("Vl_TotalLiquido") Is DBNull.Value Then
                        ' The implicit conversion to Decimal accepts any numeric column type the
                        ' provider returns. A non-numeric value throws instead of printing.
                        Vl_TotalLiquido = dr("Vl_TotalLiquido")
                    Else
                        Vl_TotalLiquido = 0
                    End If

                    ' PadRight runs before Substring on purpose. Substring(0, 20) on a name
                    ' shorter than 20 characters would throw. Line width: 20 name + 1 space + 10
                    ' note + 10 value = 41 characters. PadLeft never truncates, so a value longer
                    ' than 10 characters widens the line.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_Pessoa).PadRight(20, " "c).Substring(0, 20) & " " & No_Nota.ToString.PadLeft(10, " "c) & Math.Round(Vl_TotalLiquido, 2).ToString.PadLeft(10, " "c))
                End While
                ' The IsNot Nothing guard protects against a DAL call that returned Nothing. In
                ' that case, though, dr.Read() above would already have thrown.
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("*************** RECEBIMENTOS **************")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("DESCRICAO               VALOR        PERC  ")

                Texto.AppendLine("-------------------------------------------")
                ' This reader replaces the VENDAS A CREDITO reader in dr, which was closed just
                ' above. Only one reader is open on BDados at a time.
                dr = CaixaDAL._consultarTipoRecebimentoDaVendaNoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                ' These variables are declared outside the loop because the sangria, suprimento
                ' and atendimento sections below reuse them.
                Dim Vl_Recebimento As Decimal = 0
                Dim No_Percentual As Decimal = 0
                Dim Vl_TotalRecebimento As Decimal = 0
                ' Vl_TotalRecebimento is overwritten on each row, not added to. The SOMA below
                ' shows the Vl_TotalRecebimento column of the last row read, or 0 when there are
                ' no rows.
                While dr.Read()

                    Dim Ds_GrupoTipoRecebimento As String
                    If Not dr("Ds_GrupoTipoRecebimento") Is DBNull.Value Then
                        Ds_GrupoTipoRecebimento = dr("Ds_GrupoTipoRecebimento")
                    Else
                        Ds_GrupoTipoRecebimento = String.Empty
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        Vl_Recebimento = dr("Vl_Recebimento")
                    Else
                        Vl_Recebimento = 0
                    End If

                    If Not dr("No_Percentual") Is DBNull.Value Then
                        No_Percentual = dr("No_Percentual")
                    Else
                        No_Percentual = 0
                    End If

                    If Not dr("Vl_TotalRecebimento") Is DBNull.Value Then
                        Vl_TotalRecebimento = dr("Vl_TotalRecebimento")
                    Else
                        Vl_TotalRecebimento = 0
                    End If

                    ' Value and percentage are rounded to 3 places, not 2. Line width: 14 + 1 + 12
                    ' + 12 + " %" = 41 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Ds_GrupoTipoRecebimento).PadRight(14, " "c).Substring(0, 14) & " " & Math.Round(Vl_Recebimento, 3).ToString.PadLeft(12, " "c) & Math.Round(No_Percentual, 3).ToString.PadLeft(12, " "c) & " %")
                End While
                Texto.AppendLine("-------------------------------------------")
                ' The SOMA is rounded to 2 places while the rows above use 3. Example: a last-row
                ' total of 152.3456 prints as 152.35 here, while a row value of 12.3456 prints as
                ' 12.346.
                Texto.AppendLine("SOMA :                   " & Math.Round(Vl_TotalRecebimento, 2).ToString)
                Texto.AppendLine("-------------------------------------------")
                ' The reader is closed after the SOMA lines rather than straight after the loop.
                ' Only values already copied into local variables are printed after the loop, so
                ' the order has no effect on the text.
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("*********** RECEBIMENTOS DETALHE **********")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("TIPO RECEBIMENTO    QUANTIDADE     VALOR   ")
                Texto.AppendLine("-------------------------------------------")
                ' False feeds the RECEBIMENTOS DETALHE section. The same query with True feeds the
                ' TEF section that follows.
                dr = CaixaDAL._consultarVendaPorTipoRecebimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, False)
                ' These counters are declared outside both detail loops so the TEF section can
                ' reuse them after resetting them.
                Dim Qt_Recebimento As Integer = 0
                Dim Vl_Valor As Decimal = 0
                Dim Vl_ValorTotal As Decimal = 0

                While dr.Read()
                    Dim Nm_TipoRecebimento As String
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimento = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimento = String.Empty
                    End If

                    ' Qt_Recebimento is an Integer, so a fractional quantity from the query is
                    ' rounded by the implicit conversion rather than printed with decimals.
                    If Not dr("Qt_Recebimento") Is DBNull.Value Then
                        Qt_Recebimento = dr("Qt_Recebimento")
                    Else
                        Qt_Recebimento = 0
                    End If

                    If Not dr("Vl_ValorTotal") Is DBNull.Value Then
                        Vl_Valor = dr("Vl_ValorTotal")
                        ' Vl_ValorTotal is a running sum of the non-null Vl_ValorTotal column.
                        ' Example: rows of 30 and 20 leave 50, and a null row adds nothing and
                        ' prints 0.
                        Vl_ValorTotal += dr("Vl_ValorTotal")
                    Else
                        Vl_Valor = 0
                    End If

                    ' The quantity is left-aligned with PadRight(10), unlike the right-aligned
                    ' value. Line width: 21 + 1 + 10 + 10 = 42 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimento).PadRight(21, " "c).Substring(0, 21) & " " & Qt_Recebimento.ToString.PadRight(10, " "c) & Math.Round(Vl_Valor, 2).ToString.PadLeft(10, " "c))
                End While
                ' In this layout the detail section ends with a separator only. The 48-column
                ' layout prints a SOMA of Vl_ValorTotal at this point.
                Texto.AppendLine("-------------------------------------------")
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("********* RECEBIMENTOS TEF DETALHE ********")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("TIPO RECEBIMENTO    QUANTIDADE     VALOR   ")
                Texto.AppendLine("-------------------------------------------")
                ' The only difference from the previous query is the True flag. The rows are
                ' printed with the same 21 + 1 + 10 + 10 layout.
                dr = CaixaDAL._consultarVendaPorTipoRecebimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, True)
                ' These counters carry over from the previous section and are reset here before
                ' being reused.
                Qt_Recebimento = 0
                Vl_Valor = 0
                Vl_ValorTotal = 0
                While dr.Read()

                    Dim Nm_TipoRecebimento As String
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimento = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimento = String.Empty
                    End If

                    If Not dr("Qt_Recebimento") Is DBNull.Value Then
                        Qt_Recebimento = dr("Qt_Recebimento")
                    Else
                        Qt_Recebimento = 0
                    End If

                    If Not dr("Vl_ValorTotal") Is DBNull.Value Then
                        Vl_Valor = dr("Vl_ValorTotal")
                        Vl_ValorTotal += dr("Vl_ValorTotal")
                    Else
                        Vl_Valor = 0
                    End If

                    ' The TEF rows use the same 42-character layout, so a change to the detail
                    ' line above should be mirrored here.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimento).PadRight(21, " "c).Substring(0, 21) & " " & Qt_Recebimento.ToString.PadRight(10, " "c) & Math.Round(Vl_Valor, 2).ToString.PadLeft(10, " "c))
                End While

                Texto.AppendLine("-------------------------------------------")
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("****************** SANGRIA ****************")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("               DESCRICAO VALOR             ")
                Texto.AppendLine("-------------------------------------------")
                ' VlTotalSangria is overwritten on every row, not summed. SOMA shows the
                ' Vl_TotalSangria of the last row read, or 0 when the query returns no rows.
                dr = CaixaDAL._consultarSangriaDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Dim Nm_TipoRecebimentoSangria As String = String.Empty
                Vl_Recebimento = 0
                Dim VlTotalSangria As Decimal = 0
                While dr.Read()
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimentoSangria = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimentoSangria = String.Empty
                    End If

                    If Not dr("Vl_Sangria") Is DBNull.Value Then
                        ' Vl_Valor, declared for the receipt sections, holds each sangria amount.
                        ' It keeps the last sangria value until the ATENDIMENTO section resets it.
                        Vl_Valor = dr("Vl_Sangria")
                    Else
                        Vl_Valor = 0
                    End If

                    ' Only the last row's value survives this assignment.
                    If Not dr("Vl_TotalSangria") Is DBNull.Value Then
                        VlTotalSangria = dr("Vl_TotalSangria")
                    Else
                        VlTotalSangria = 0
                    End If

                    ' The name is padded to 16 characters but not truncated and not passed through
                    ' RemoveAcentos. A longer name pushes the value further right.
                    Texto.AppendLine(Nm_TipoRecebimentoSangria.PadRight(16, " "c) & " " & Math.Round(Vl_Valor, 2).ToString)
                End While
                Texto.AppendLine("-------------------------------------------")
                ' The SOMA label is padded with spaces so the total starts under the sangria
                ' values, which begin after the 16-character name and a space.
                Texto.AppendLine("SOMA :           " & Math.Round(VlTotalSangria, 2).ToString)
                Texto.AppendLine("-------------------------------------------")
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("***************** SUPRIMENTO **************")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("               DESCRICAO VALOR             ")
                Texto.AppendLine("-------------------------------------------")
                ' VlTotalRecebimento takes Vl_RecebimentoTotal from each row in turn, not a
                ' running sum. SOMA shows the last row's value, or 0 with no rows.
                dr = CaixaDAL._consultarSuprimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                ' The same name variable holds suprimento names here. It is cleared first so a
                ' query with no rows leaves nothing from the sangria section in it.
                Nm_TipoRecebimentoSangria = String.Empty
                Vl_Recebimento = 0
                Dim VlTotalRecebimento As Decimal = 0

                While dr.Read()
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimentoSangria = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimentoSangria = String.Empty
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        Vl_Recebimento = dr("Vl_Recebimento")
                    Else
                        Vl_Recebimento = 0
                    End If

                    If Not dr("Vl_RecebimentoTotal") Is DBNull.Value Then
                        ' Vl_RecebimentoTotal is copied on each row, so it is the query, not this
                        ' loop, that has to supply the complete total on the last row.
                        VlTotalRecebimento = dr("Vl_RecebimentoTotal")
                    Else
                        VlTotalRecebimento = 0
                    End If

                    ' The suprimento line has the same layout as the sangria line: the name is
                    ' padded to 16 characters, not truncated and not passed through RemoveAcentos,
                    ' and the value is rounded to 2 places with no alignment.
                    Texto.AppendLine(Nm_TipoRecebimentoSangria.PadRight(16, " "c) & " " & Math.Round(Vl_Recebimento, 2).ToString)
                End While
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("SOMA :           " & Math.Round(VlTotalRecebimento, 2).ToString)
                Texto.AppendLine("-------------------------------------------")
                If dr IsNot Nothing Then dr.Close()

                ' These are declared here because the fuel, products and group sections all reuse
                ' them.
                Dim Nm_Produto As String = String.Empty
                ' Vl_UnitVenda and Qt_Unidade carry the previous section's values into the next
                ' one unless reset. The products section resets them before its loop.
                Dim Vl_UnitVenda As Decimal = 0
                Dim Qt_Unidade As Decimal = 0
                Dim Vl_Total As Decimal = 0

                ' NoInterface 5 adds the ATENDIMENTO section and NoInterface 1 adds the fuel
                ' sections. The two tests are independent, and any other value prints neither.
                If Contexto.NoInterface = 5 Then
                    Texto.AppendLine("**************** ATENDIMENTO **************")
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("DESCRICAO        VALOR        PERC         ")
                    Texto.AppendLine("-------------------------------------------")
                    ' The last argument is 0 for the first pass and 1 for the second pass at the
                    ' ENTREGA block below. Both passes add to the same VlTotalRecebimento, so the
                    ' SOMA after the second pass covers both.
                    dr = CaixaDAL._consultarAtendimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, 0)
                    ' These resets set the starting values that the loop keeps whenever a column
                    ' is null. Example: a first row with a description but a null Vl_Valor prints
                    ' 0, not the last sangria or suprimento amount.
                    Vl_Valor = 0
                    Vl_Recebimento = 0
                    No_Percentual = 0
                    No_Percentual = 0
                    Qt_Recebimento = 0
                    Nm_TipoRecebimentoSangria = String.Empty
                    Vl_Recebimento = 0
                    Vl_Recebimento = 0
                    Vl_Recebimento = 0
                    VlTotalRecebimento = 0
                    VlTotalRecebimento = 0

                    ' Fields are not reset between rows. When a column is null, the value from the
                    ' previous row is printed again. A row with a null Ds_Descricao prints the
                    ' zero placeholder line instead of data.
                    While dr.Read()
                        If Not dr("Ds_Descricao") Is DBNull.Value Then
                            If Not dr("Vl_Valor") Is DBNull.Value Then
                                Vl_Valor = dr("Vl_Valor")
                            End If

                            If Not dr("Ds_Descricao") Is DBNull.Value Then
                                Nm_TipoRecebimentoSangria = dr("Ds_Descricao")
                            End If

                            If Not dr("No_Percentual") Is DBNull.Value Then
                                No_Percentual = dr("No_Percentual")
                            End If

                            If Not dr("Vl_Entrega") Is DBNull.Value Then
                                Vl_Recebimento = dr("Vl_Entrega")
                            End If

                            ' The value is left-aligned with PadRight(12) and followed directly by
                            ' the percentage. A value of 123.4567 prints as "123.457" plus five
                            ' spaces, then a percentage of 12.5 becomes "12.5 %".
                            Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimentoSangria).PadRight(16, " "c) & " " & Math.Round(Vl_Valor, 3).ToString.PadRight(12, " "c) & Math.Round(No_Percentual, 3).ToString & " %")

                            ' The first pass adds only Vl_Valor. Vl_Entrega is read but neither
                            ' printed nor summed in this pass.
                            VlTotalRecebimento = VlTotalRecebimento + Vl_Valor
                        Else
                            ' Placeholder line printed for a row whose Ds_Descricao is null.
                            Texto.Append("BALCAO  : ".ToString.PadRight(16, " "c)).Append("0".ToString.PadRight(14, " "c)).Append("0")
                            ' The placeholder is 16 + 14 + 1 characters. It prints literal zeros
                            ' and adds nothing to VlTotalRecebimento.
                            Texto.AppendLine("")
                        End If
                    End While
                    If dr IsNot Nothing Then dr.Close()

                    ' The second pass reuses the same variables without resetting them. A first
                    ' row here with a null Vl_Valor prints the last value left from the BALCAO
                    ' pass.
                    dr = CaixaDAL._consultarAtendimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, 1)
                    While dr.Read()
                        If Not dr("Ds_Descricao") Is DBNull.Value Then
                            If Not dr("Vl_Valor") Is DBNull.Value Then
                                Vl_Valor = dr("Vl_Valor")
                            End If

                            If Not dr("Ds_Descricao") Is DBNull.Value Then
                                Nm_TipoRecebimentoSangria = dr("Ds_Descricao")
                            End If

                            If Not dr("No_Percentual") Is DBNull.Value Then
                                No_Percentual = dr("No_Percentual")
                            End If

                            If Not dr("Vl_Entrega") Is DBNull.Value Then
                                Vl_Recebimento = dr("Vl_Entrega")
                            End If

                            ' In this pass the percentage is rounded to 2 places, while the first
                            ' pass rounds it to 3.
                            Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimentoSangria).PadRight(16, " "c) & " " & Math.Round(Vl_Valor, 3).ToString.PadRight(12, " "c) & Math.Round(No_Percentual, 2).ToString & " %")
                            ' "TAXA INTEGRA : " is 15 characters, padded to 16 and followed by a
                            ' space. The Vl_Entrega value, rounded to 3 places, therefore starts
                            ' in the same column as the value on the line above.
                            Texto.AppendLine("TAXA INTEGRA : ".PadRight(16, " "c) & " " & Math.Round(Vl_Recebimento, 3).ToString)
                            ' The second pass adds both the value and its TAXA INTEGRA. Example:
                            ' balcão 100, then entrega 50 with taxa 5, gives a SOMA of 155.
                            VlTotalRecebimento += Vl_Valor
                            VlTotalRecebimento += Vl_Recebimento

                        Else
                            ' Two placeholder lines, ENTREGA and TAXA ENTREGA, are printed for a
                            ' row whose Ds_Descricao is null.
                            Texto.Append("ENTREGA       : ".ToString.PadRight(16, " "c)).Append("0".ToString.PadRight(15, " "c)).Append("0")
                            Texto.AppendLine("")
                            ' Each null-description row in the second pass adds these two zero
                            ' lines, and neither changes the SOMA.
                            Texto.Append("TAXA ENTREGA  : ".ToString.PadRight(16, " "c)).Append("0".ToString.PadRight(15, " "c)).Append("0")
                            Texto.AppendLine("")
                        End If
                    End While

                    Texto.AppendLine("-------------------------------------------")
                    ' The label is padded with spaces to the same column where the ATENDIMENTO
                    ' values start, after a 16-character name and a space. The total is rounded to
                    ' 2 places, although the rows show 3.
                    Texto.AppendLine("SOMA :           " & Math.Round(VlTotalRecebimento, 2).ToString)
                    Texto.AppendLine("-------------------------------------------")
                    If dr IsNot Nothing Then dr.Close()
                End If

                If Contexto.NoInterface = 1 Then
                    ' The fuel sales and aferições sections appear only when Contexto.NoInterface
                    ' is 1, independently of the ATENDIMENTO test above.
                    Texto.AppendLine("************** COMBUSTIVEIS ***************")
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("BI COMBUSTIVEL     QUANT     PRECO   TOTAL ")
                    Texto.AppendLine("-------------------------------------------")
                    dr = CaixaDAL._consultarVendaDosAbastecimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)

                    Dim CdBico As Integer = 0
                    Dim Vl_TotalPorBico As Decimal = 0
                    Vl_Total = 0
                    While dr.Read()
                        If Not dr("Cd_Bico") Is DBNull.Value Then
                            ' CdBico is an Integer, and a null nozzle prints as 0. The nozzle
                            ' column is only 2 characters wide before the separating space.
                            CdBico = dr("Cd_Bico")
                        Else
                            CdBico = 0
                        End If

                        ' Nm_Produto is not passed through RemoveAcentos in the fuel rows, unlike
                        ' the product and top-ten rows further down.
                        If Not dr("Nm_Produto") Is DBNull.Value Then
                            Nm_Produto = dr("Nm_Produto")
                        Else
                            Nm_Produto = String.Empty
                        End If

                        If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                            Vl_UnitVenda = dr("Vl_UnitVenda")
                        Else
                            Vl_UnitVenda = 0
                        End If

                        If Not dr("Qt_Unidade") Is DBNull.Value Then
                            Qt_Unidade = dr("Qt_Unidade")
                        Else
                            Qt_Unidade = 0
                        End If

                        If Not dr("Vl_TotalPorBico") Is DBNull.Value Then
                            Vl_TotalPorBico = dr("Vl_TotalPorBico")
                        Else
                            Vl_TotalPorBico = 0
                        End If

                        ' In this layout the fuel total is the Vl_Total column, the till's grand
                        ' total repeated on every row, not a sum of the per-nozzle column.
                        If Not dr("Vl_Total") Is DBNull.Value Then
                            Vl_Total = dr("Vl_Total")
                        Else
                            Vl_Total = 0
                        End If

                        ' Line width: 2 nozzle + 1 + 13 product + 1 + 9 quantity + 1 + 7 price + 1
                        ' + 7 total = 42 characters. A nozzle code of three or more digits pushes
                        ' the rest of the line right.
                        Texto.AppendLine(CdBico.ToString.PadRight(2, " "c) & " " & Nm_Produto.PadRight(13, " "c).Substring(0, 13) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_UnitVenda, 3).ToString.PadLeft(7, " "c) & " " & Math.Round(Vl_TotalPorBico, 2).ToString.PadLeft(7, " "c))
                    End While
                    Texto.AppendLine("-------------------------------------------")
                    ' "SOMA  :" is 7 characters, and the total is handed to FixaTamanhoVariavel
                    ' with width 35 and right alignment, rounded to 3 places.
                    Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_Total, 3).ToString, 35, " ", System.Drawing.ContentAlignment.MiddleRight))
                    Texto.AppendLine("-------------------------------------------")
                    If dr IsNot Nothing Then dr.Close()
                    Texto.AppendLine("*************** AFERICOES *****************")
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("BI COMBUSTIVEL     QUANT     PRECO   TOTAL ")
                    Texto.AppendLine("-------------------------------------------")
                    ' Aferições use the same columns and per-row reads as fuel sales. Vl_Total is
                    ' reset first and then takes the Vl_Total column of each row, so SOMA shows
                    ' the last row's value, or 0 with no rows.
                    dr = CaixaDAL._consultarAfericoesDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Vl_Total = 0
                    While dr.Read()
                        If Not dr("Cd_Bico") Is DBNull.Value Then
                            CdBico = dr("Cd_Bico")
                        Else
                            CdBico = 0
                        End If

                        If Not dr("Nm_Produto") Is DBNull.Value Then
                            Nm_Produto = dr("Nm_Produto")
                        Else
                            Nm_Produto = String.Empty
                        End If

                        If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                            Vl_UnitVenda = dr("Vl_UnitVenda")
                        Else
                            Vl_UnitVenda = 0
                        End If

                        If Not dr("Qt_Unidade") Is DBNull.Value Then
                            Qt_Unidade = dr("Qt_Unidade")
                        Else
                            Qt_Unidade = 0
                        End If

                        If Not dr("Vl_TotalPorBico") Is DBNull.Value Then
                            Vl_TotalPorBico = dr("Vl_TotalPorBico")
                        Else
                            Vl_TotalPorBico = 0
                        End If

                        If Not dr("Vl_Total") Is DBNull.Value Then
                            Vl_Total = dr("Vl_Total")
                        Else
                            Vl_Total = 0
                        End If

                        ' This is the same 42-character line as in the fuel sales loop, so a width
                        ' change has to be repeated in both.
                        Texto.AppendLine(CdBico.ToString.PadRight(2, " "c) & " " & Nm_Produto.PadRight(13, " "c).Substring(0, 13) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_UnitVenda, 3).ToString.PadLeft(7, " "c) & " " & Math.Round(Vl_TotalPorBico, 2).ToString.PadLeft(7, " "c))
                    End While
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_Total, 3).ToString, 35, " ", System.Drawing.ContentAlignment.MiddleRight))
                    Texto.AppendLine("-------------------------------------------")
                    If dr IsNot Nothing Then dr.Close()
                End If
                ' Products are printed under group headers. The query's row order decides where
                ' headers and group totals fall, as the grouping comments below explain.
                Texto.AppendLine("*********** PRODUTOS / SERVICOS ***********")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("PRODUTO           PRECO     QUANT   TOTAL  ")
                Texto.AppendLine("-------------------------------------------")
                dr = CaixaDAL._consultarVendaAgrupadoPorProdutoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Nm_Produto = String.Empty
                Qt_Unidade = 0
                Vl_UnitVenda = 0
                Vl_Total = 0
                ' Vl_TotalGrupo holds only the total of the group being printed and is reset at
                ' each group change. There is no grand total across groups in this section.
                Dim Vl_TotalGrupo As Decimal = 0
                Dim Nm_GrupoProduto As String = String.Empty
                Dim Nm_GrupoProdutoImpresso As String = String.Empty
                While dr.Read()
                    If Not dr("Nm_GrupoProduto") Is DBNull.Value Then
                        Nm_GrupoProduto = dr("Nm_GrupoProduto")
                    Else
                        Nm_GrupoProduto = String.Empty
                    End If

                    If Not dr("Nm_Produto") Is DBNull.Value Then
                        Nm_Produto = dr("Nm_Produto")
                    Else
                        Nm_Produto = String.Empty
                    End If

                    If Not dr("Qt_Unidade") Is DBNull.Value Then
                        Qt_Unidade = dr("Qt_Unidade")
                    Else
                        Qt_Unidade = 0
                    End If

                    If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                        Vl_UnitVenda = dr("Vl_UnitVenda")
                    Else
                        Vl_UnitVenda = 0
                    End If

                    If Not dr("Vl_Total") Is DBNull.Value Then
                        Vl_Total = dr("Vl_Total")
                    Else
                        Vl_Total = 0
                    End If

                    ' Nm_GrupoProdutoImpresso is empty only before the first row. After that it
                    ' always holds a 19-character padded name, even for a blank group, so this
                    ' branch prints the first header exactly once per section.
                    If Nm_GrupoProdutoImpresso = String.Empty Then
                        ' Groups are compared by their first 19 characters after padding, so two
                        ' group names that agree in those 19 characters merge into one block with
                        ' one SOMA. Rows must arrive ordered by group. A group that shows up again
                        ' after another group gets a second header and a second SOMA.
                        Nm_GrupoProdutoImpresso = Nm_GrupoProduto.PadRight(19, " "c).Substring(0, 19)
                        ' The header is built from the padded 19-character group name, trimmed
                        ' again and cut to 36 characters, then centred to 43 by
                        ' FixaTamanhoVariavel. A blank group name gives a centred empty header.
                        Texto.Append(Comum.Texto.FixaTamanhoVariavel(Mid(Trim(ValidarCampo.RemoveAcentos(Nm_GrupoProduto.PadRight(19, " "c).Substring(0, 19))), 1, 36), 43, " ", System.Drawing.ContentAlignment.MiddleCenter))
                        Texto.AppendLine("")
                    End If
                    ' Order matters here. This equality test runs before the change test below, so
                    ' two kinds of row add to Vl_TotalGrupo here: the first row, whose header was
                    ' just printed, and every later row of the same group. A row that starts a new
                    ' group is skipped here and seeds the new total below instead.
                    If Nm_GrupoProdutoImpresso = Nm_GrupoProduto.PadRight(19, " "c).Substring(0, 19) Then
                        Vl_TotalGrupo += Vl_Total
                    End If
                    ' On a group change the previous group's SOMA is printed before the new
                    ' header. The new total then starts from the current row's value, so that row
                    ' is not lost. Example: rows A 10, A 5, B 7 print SOMA 15 under A, then B's
                    ' header, and B's running total starts at 7.
                    If Nm_GrupoProdutoImpresso <> Nm_GrupoProduto.PadRight(19, " "c).Substring(0, 19) Then
                        Texto.AppendLine("-------------------------------------------")
                        ' The group SOMA uses the 8-character label "SOMA  : " with width 33. The
                        ' final SOMA after the loop uses "SOMA  :" with width 35.
                        Texto.AppendLine("SOMA  : " & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_TotalGrupo, 3).ToString, 33, " ", System.Drawing.ContentAlignment.MiddleRight))
                        Texto.AppendLine("-------------------------------------------")
                        Vl_TotalGrupo = 0
                        Vl_TotalGrupo += Vl_Total
                        Texto.Append(Comum.Texto.FixaTamanhoVariavel(Mid(Trim(ValidarCampo.RemoveAcentos(Nm_GrupoProduto.PadRight(19, " "c).Substring(0, 19))), 1, 36), 43, " ", System.Drawing.ContentAlignment.MiddleCenter))
                        Texto.AppendLine("")
                        Nm_GrupoProdutoImpresso = Nm_GrupoProduto.PadRight(19, " "c).Substring(0, 19)
                    End If
                    ' Truncation to 15 characters applies to the raw product name. RemoveAcentos
                    ' then receives the whole formatted line. Width: 15 + 1 + 6 + 1 + 9 + 1 + 9 =
                    ' 42 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_Produto.PadRight(15, " "c).Substring(0, 15) & " " & Math.Round(Vl_UnitVenda, 3).ToString.PadLeft(6, " "c) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_Total, 2).ToString.PadLeft(9, " "c)))
                End While
                Texto.AppendLine("-------------------------------------------")
                ' This closes the last group. With no rows at all it still prints a SOMA of 0 with
                ' no group header above it.
                Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_TotalGrupo, 3).ToString, 35, " ", System.Drawing.ContentAlignment.MiddleRight))
                ' The product reader is closed only after the final SOMA has been written. The
                ' SOMA reads only Vl_TotalGrupo, so the text does not depend on this order.
                If dr IsNot Nothing Then dr.Close()

                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("******** 10 MAIS VENDIDOS POR VALOR *******")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("PRODUTO             PRECO   QUANT   TOTAL  ")
                Texto.AppendLine("-------------------------------------------")
                ' The order and the ten-row limit come from the query. Every row returned is
                ' printed and added to VlTotalMais10.
                dr = CaixaDAL._consultarOs10ProdutoMaisDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Dim Nm_ProdutoMais10 As String = String.Empty
                Dim Vl_UnitVendaMais10 As Decimal = 0
                Dim Qt_UnidadeMais10 As Decimal = 0
                Dim VlTotalMais10 As Decimal = 0
                ' VlTotalMais10Impresso is the value printed on the current row, and VlTotalMais10
                ' is the running sum used by SOMA. Keeping them separate stops a null row from
                ' adding the previous row's value.
                Dim VlTotalMais10Impresso As Decimal = 0
                While dr.Read()
                    If Not dr("Nm_Produto") Is DBNull.Value Then
                        Nm_ProdutoMais10 = dr("Nm_Produto")
                    Else
                        Nm_ProdutoMais10 = String.Empty
                    End If

                    If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                        Vl_UnitVendaMais10 = dr("Vl_UnitVenda")
                    Else
                        Vl_UnitVendaMais10 = 0
                    End If

                    If Not dr("Qt_Unidade") Is DBNull.Value Then
                        Qt_UnidadeMais10 = dr("Qt_Unidade")
                    Else
                        Qt_UnidadeMais10 = 0
                    End If

                    If Not dr("Vl_Venda") Is DBNull.Value Then
                        VlTotalMais10Impresso = dr("Vl_Venda")
                        ' A null Vl_Venda prints 0 on its row and adds nothing. Example: rows of
                        ' 40, null and 25 give a SOMA of 65.
                        VlTotalMais10 += VlTotalMais10Impresso
                    Else
                        VlTotalMais10Impresso = 0
                    End If

                    ' Width: 19 + 1 + 6 + 1 + 5 + 1 + 7 = 40 characters. A quantity wider than 5
                    ' characters pushes the total right.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_ProdutoMais10.PadRight(19, " "c).Substring(0, 19) & " " & Math.Round(Vl_UnitVendaMais10, 3).ToString.PadLeft(6, " "c) & " " & Math.Round(Qt_UnidadeMais10, 3).ToString.PadLeft(5, " "c) & " " & Math.Round(VlTotalMais10Impresso, 2).ToString.PadLeft(7, " "c)))
                End While
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(VlTotalMais10, 3).ToString, 35, " ", System.Drawing.ContentAlignment.MiddleRight))
                Texto.AppendLine("-------------------------------------------")
                If dr IsNot Nothing Then dr.Close()

                Texto.AppendLine("************* VENDA POR GRUPO *************")
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("PRODUTO                  QUANT      TOTAL  ")
                Texto.AppendLine("-------------------------------------------")
                ' The group sales query is separate from the product grouping above, and this
                ' section prints one line per returned row with no group headers.
                dr = CaixaDAL._consultarVendaPorGrupoDeProdutoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Qt_Unidade = 0
                Vl_UnitVenda = 0
                Vl_Total = 0
                Dim Nm_GrupoProdutoNaoFumado As String = String.Empty
                Dim VlTotalNaoFumado As Decimal = 0
                While dr.Read()
                    If Not dr("Nm_GrupoProduto") Is DBNull.Value Then
                        ' The name variable is reset to an empty string for a null group so that
                        ' row prints a blank name instead of the previous group's name.
                        Nm_GrupoProdutoNaoFumado = dr("Nm_GrupoProduto")
                    Else
                        Nm_GrupoProdutoNaoFumado = String.Empty
                    End If

                    If Not dr("Qt_Unidade") Is DBNull.Value Then
                        Qt_Unidade = dr("Qt_Unidade")
                    Else
                        Qt_Unidade = 0
                    End If

                    If Not dr("Vl_Total") Is DBNull.Value Then
                        Vl_Total = dr("Vl_Total")
                    Else
                        Vl_Total = 0
                    End If

                    ' Every row is summed, so SOMA equals the total of the printed lines before
                    ' rounding.
                    VlTotalNaoFumado += Vl_Total
                    ' Width: 21 + 1 + 9 + 1 + 10 = 42 characters, with the total rounded to 3
                    ' places.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_GrupoProdutoNaoFumado.PadRight(21, " "c).Substring(0, 21) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_Total, 3).ToString.PadLeft(10, " "c)))

                End While
                Texto.AppendLine("-------------------------------------------")
                Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(VlTotalNaoFumado, 3).ToString, 35, " ", System.Drawing.ContentAlignment.MiddleRight))
                ' This separator ends the 43-column branch. Only the printer-model trailer follows
                ' before the Finally block.
                Texto.AppendLine("-------------------------------------------")


            Else

                ' The same header as the 43-column layout, passed to FixaTamanhoVariavel with
                ' width 49.
                Texto.Append(Comum.Texto.FixaTamanhoVariavel("Empresa : " & Mid(Trim(Contexto.EmpresaUsuariaBO.NmFantasia), 1, 36), 49, " ", System.Drawing.ContentAlignment.MiddleCenter))
                Texto.AppendLine(" ")
                ' The 48-column banner follows the same rule as the 43-column one, with
                ' IcFechamentoDeCaixa choosing only the title text.
                If IcFechamentoDeCaixa Then
                    Texto.AppendLine("------------------------------------------------")
                    Texto.AppendLine("*************   RELATORIO CAIXA   **************")
                    ' 13 stars and 3 spaces, the 16-character date, then 2 spaces and 14 stars
                    ' make the 48-character banner line.
                    Texto.AppendLine("*************   " & Format(Now, "dd/MM/yyyy HH:mm") & "  **************")
                    Texto.AppendLine("------------------------------------------------")
                Else
                    Texto.AppendLine("------------------------------------------------")
                    Texto.AppendLine("*********   RELATORIO PARCIAL CAIXA   **********")
                    ' 9 stars and 6 spaces, the 16-character date, then 7 spaces and 10 stars give
                    ' 48 characters, matching the full-report banner.
                    Texto.AppendLine("*********      " & Format(Now, "dd/MM/yyyy HH:mm") & "       **********")
                    Texto.AppendLine("------------------------------------------------")
                End If
                Texto.Append("RESPONSAVEL : ").Append(CaixaBO.NmFuncionario)
                Texto.AppendLine("")
                Texto.Append("ABERTURA    : ").Append(Format(CaixaBO.DtAbertura, "dd/MM/yyyy") & " " & CaixaBO.HrAbertura)
                Texto.AppendLine("")
                ' This is the same Date.MinValue test as in the other layout, so an open register
                ' prints the label with nothing after it.
                If CaixaBO.DtFechamento <> Nothing Then
                    Texto.Append("FECHAMENTO  : ").Append(Format(CaixaBO.DtFechamento, "dd/MM/yyyy") & " " & CaixaBO.HrFechamento)
                Else
                    Texto.Append("FECHAMENTO  : ")
                End If
                Texto.AppendLine("")
                Texto.Append("SEQUENCIA   : ").Append(CaixaBO.NoSequencial)
                Texto.AppendLine("")
                Texto.Append("CODIGO      : ").Append(CaixaBO.CdCaixa)
                Texto.AppendLine("")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("***************** RESULTADO ********************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("                DESCRICAO VALOR                 ")
                Texto.AppendLine("------------------------------------------------")
                ' The RESULTADO and debit and credit blocks print exactly the same CaixaBO figures
                ' as the 43-column layout. Only the separators and section titles are wider.
                Texto.Append("DEBITO    : ").Append(Math.Round(CaixaBO.VlTotDebitos, 2))
                Texto.AppendLine("")
                If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                    Texto.Append("CREDITO   : ").Append(Math.Round(CaixaBO.VlTotCreditos, 2))
                Else
                    ' This is the same sangria adjustment as the other layout. Example:
                    ' VlTotCreditos 1000, VlSobraSangria 5 and VlFaltaSangria 2 print 1003 when
                    ' IcUtilizaColetaDeSangria is False.
                    Texto.Append("CREDITO   : ").Append(Math.Round(CaixaBO.VlTotCreditos + CaixaBO.VlSobraSangria - CaixaBO.VlFaltaSangria, 2))
                End If
                Texto.AppendLine("")
                Texto.Append("DIFERENÇA : ").Append(Math.Round(CaixaBO.VlDiferenca, 2))
                Texto.AppendLine("")

                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("***************** DEBITOS (*) ******************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("                 DESCRICAO VALOR                ")
                Texto.AppendLine("------------------------------------------------")

                Texto.Append("PRODUTOS     : ").Append(Math.Round(CaixaBO.VlTotProdutosVend, 2))
                Texto.AppendLine("")
                Texto.Append("SERVIÇOS     : ").Append(Math.Round(CaixaBO.VlTotServicos, 2))
                ' The optional COMBUSTIVEIS and ABASTEC.PEND lines close the previous open line
                ' themselves, exactly as in the 43-column branch.
                If CaixaBO.VlTotCombustiveisVend > 0 Then
                    Texto.AppendLine("")
                    Texto.Append("COMBUSTIVEIS : ").Append(Math.Round(CaixaBO.VlTotCombustiveisVend, 2))
                End If
                Texto.AppendLine("")
                Texto.Append("DESCONTOS    : ").Append(Math.Round(CaixaBO.VlDescontoCF, 2))
                Texto.AppendLine("")
                Texto.Append("CONTA RECEB  : ").Append(Math.Round(CaixaBO.VlTotContasRec, 2))
                If CaixaBO.VlAbastecimentosPendentes > 0 Then
                    Texto.AppendLine("")
                    Texto.Append("ABASTEC.PEND : ").Append(Math.Round(CaixaBO.VlAbastecimentosPendentes, 2))
                End If
                Texto.AppendLine("")
                Texto.Append("SUPRIMENTOS  : ").Append(Math.Round(CaixaBO.VlSuprimento, 2))
                Texto.AppendLine("")
                Texto.Append("AJUSTES      : ").Append(Math.Round(CaixaBO.VlOutrosDebitos, 2))
                Texto.AppendLine("")
                Texto.AppendLine("------------------------------------------------")
                ' As in the other layout, the debit SOMA is the stored VlTotDebitos and not a sum
                ' of the lines above.
                Texto.Append("SOMA         : ").Append(Math.Round(CaixaBO.VlTotDebitos, 2))
                Texto.AppendLine("")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("***************** CREDITOS (+) *****************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("                 DESCRICAO VALOR                ")
                Texto.AppendLine("------------------------------------------------")
                If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                    Texto.Append("RECEBIMENTO  : ").Append(Math.Round(CaixaBO.VlRecebimentos, 2))
                Else
                    ' RECEBIMENTO, CREDITO and the credit SOMA share the same flag test and the
                    ' same adjustment here as well, so all three have to stay in step.
                    Texto.Append("RECEBIMENTO  : ").Append(Math.Round(CaixaBO.VlRecebimentos + CaixaBO.VlSobraSangria - CaixaBO.VlFaltaSangria, 2))
                End If
                Texto.AppendLine("")
                Texto.Append("VENDA A CRED : ").Append(Math.Round(CaixaBO.VlVendaCredito, 2))
                Texto.AppendLine("")
                Texto.Append("VALE         : ").Append(Math.Round(CaixaBO.VlVales, 2))
                Texto.AppendLine("")
                Texto.Append("AJUSTE       : ").Append(Math.Round(CaixaBO.VlOutrosCreditos, 2))
                Texto.AppendLine("")
                Texto.AppendLine("------------------------------------------------")
                If Contexto.EmpresaUsuariaBO.IcUtilizaColetaDeSangria Then
                    Texto.Append("SOMA         : ").Append(Math.Round(CaixaBO.VlTotCreditos, 2))
                Else
                    Texto.Append("SOMA         : ").Append(Math.Round(CaixaBO.VlTotCreditos + CaixaBO.VlSobraSangria - CaixaBO.VlFaltaSangria, 2))
                End If
                Texto.AppendLine("")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("*************** VENDAS A CREDITO ***************")
                Texto.AppendLine("------------------------------------------------")
                ' This header is spaced for the 25 + 1 + 10 + 10 row layout below.
                Texto.AppendLine("CLIENTE                        NOTA      VALOR  ")
                Texto.AppendLine("------------------------------------------------")
                dr = CaixaDAL._consultarVendaACreditoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                While dr.Read()
                    Dim Nm_Pessoa As String
                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        ' Null handling matches the 43-column loop: an empty name, note 0 and
                        ' value 0 still produce one printed line.
                        Nm_Pessoa = dr("Nm_Pessoa")
                    Else
                        Nm_Pessoa = String.Empty
                    End If

                    Dim No_Nota As Integer
                    If Not dr("No_Nota") Is DBNull.Value Then
                        No_Nota = dr("No_Nota")
                    Else
                        No_Nota = 0
                    End If

                    Dim Vl_TotalLiquido As Decimal
                    If Not dr("Vl_TotalLiquido") Is DBNull.Value Then
                        Vl_TotalLiquido = dr("Vl_TotalLiquido")
                    Else
                        Vl_TotalLiquido = 0
                    End If

                    ' Line width: 25 name + 1 space + 10 note + 10 value = 46 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_Pessoa).PadRight(25, " "c).Substring(0, 25) & " " & No_Nota.ToString.PadLeft(10, " "c) & Math.Round(Vl_TotalLiquido, 2).ToString.PadLeft(10, " "c))

                End While

                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("***************** RECEBIMENTOS *****************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("DESCRICAO                    VALOR        PERC  ")
                Texto.AppendLine("------------------------------------------------")
                ' The variables declared below live only in this Else branch. They have the same
                ' names as those in the other branch but are separate locals.
                dr = CaixaDAL._consultarTipoRecebimentoDaVendaNoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Dim Vl_Recebimento As Decimal = 0
                Dim No_Percentual As Decimal = 0
                Dim Vl_TotalRecebimento As Decimal = 0
                ' As in the 43-column layout, Vl_TotalRecebimento takes each row's column value in
                ' turn. The SOMA shows the last row's total.
                While dr.Read()

                    Dim Ds_GrupoTipoRecebimento As String
                    If Not dr("Ds_GrupoTipoRecebimento") Is DBNull.Value Then
                        Ds_GrupoTipoRecebimento = dr("Ds_GrupoTipoRecebimento")
                    Else
                        Ds_GrupoTipoRecebimento = String.Empty
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        Vl_Recebimento = dr("Vl_Recebimento")
                    Else
                        Vl_Recebimento = 0
                    End If

                    If Not dr("No_Percentual") Is DBNull.Value Then
                        No_Percentual = dr("No_Percentual")
                    Else
                        No_Percentual = 0
                    End If

                    If Not dr("Vl_TotalRecebimento") Is DBNull.Value Then
                        Vl_TotalRecebimento = dr("Vl_TotalRecebimento")
                    Else
                        Vl_TotalRecebimento = 0
                    End If
                    ' Line width: 19 + 1 + 12 + 12 + " %" = 46 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Ds_GrupoTipoRecebimento).PadRight(19, " "c).Substring(0, 19) & " " & Math.Round(Vl_Recebimento, 3).ToString.PadLeft(12, " "c) & Math.Round(No_Percentual, 3).ToString.PadLeft(12, " "c) & " %")

                End While
                Texto.AppendLine("------------------------------------------------")
                ' The SOMA value is rounded to 2 places and padded on the right to 15 characters,
                ' which leaves trailing spaces on the line.
                Texto.AppendLine("SOMA :                  " & Math.Round(Vl_TotalRecebimento, 2).ToString.PadRight(15, " "c))
                Texto.AppendLine("------------------------------------------------")
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("************* RECEBIMENTOS DETALHE *************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("TIPO RECEBIMENTO         QUANTIDADE     VALOR   ")
                Texto.AppendLine("------------------------------------------------")
                ' False selects the non-TEF detail rows, as in the other layout.
                dr = CaixaDAL._consultarVendaPorTipoRecebimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, False)
                Dim Qt_Recebimento As Integer = 0
                Dim Vl_Valor As Decimal = 0
                Dim Vl_ValorTotal As Decimal = 0
                While dr.Read()
                    Dim Nm_TipoRecebimento As String
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimento = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimento = String.Empty
                    End If

                    If Not dr("Qt_Recebimento") Is DBNull.Value Then
                        Qt_Recebimento = dr("Qt_Recebimento")
                    Else
                        Qt_Recebimento = 0
                    End If

                    If Not dr("Vl_ValorTotal") Is DBNull.Value Then
                        Vl_Valor = dr("Vl_ValorTotal")
                        ' Vl_ValorTotal is a running sum of the non-null Vl_ValorTotal column, and
                        ' the SOMA below prints it. Example: 30 and 20 give 50.
                        Vl_ValorTotal += dr("Vl_ValorTotal")
                    Else
                        Vl_Valor = 0
                    End If
                    ' Line width: 26 + 1 + 10 + 10 = 47 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimento).PadRight(26, " "c).Substring(0, 26) & " " & Qt_Recebimento.ToString.PadRight(10, " "c) & Math.Round(Vl_Valor, 2).ToString.PadLeft(10, " "c))
                End While
                Texto.AppendLine("------------------------------------------------")
                ' The label's spaces position the total near the VALOR column. The value is
                ' rounded to 2 places and padded on the right to 15 characters.
                Texto.AppendLine("SOMA :                                  " & Math.Round(Vl_ValorTotal, 2).ToString.PadRight(15, " "c))
                Texto.AppendLine("------------------------------------------------")
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("*********** RECEBIMENTOS TEF DETALHE ***********")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("TIPO RECEBIMENTO         QUANTIDADE     VALOR   ")
                Texto.AppendLine("------------------------------------------------")
                dr = CaixaDAL._consultarVendaPorTipoRecebimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, True)
                ' These resets keep the TEF SOMA limited to TEF rows. Without them, the non-TEF
                ' total above would carry into this sum.
                Qt_Recebimento = 0
                Vl_Valor = 0
                Vl_ValorTotal = 0
                While dr.Read()

                    Dim Nm_TipoRecebimento As String
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimento = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimento = String.Empty
                    End If

                    If Not dr("Qt_Recebimento") Is DBNull.Value Then
                        Qt_Recebimento = dr("Qt_Recebimento")
                    Else
                        Qt_Recebimento = 0
                    End If

                    If Not dr("Vl_ValorTotal") Is DBNull.Value Then
                        Vl_Valor = dr("Vl_ValorTotal")
                        Vl_ValorTotal += dr("Vl_ValorTotal")
                    Else
                        Vl_Valor = 0
                    End If
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimento).PadRight(26, " "c).Substring(0, 26) & " " & Qt_Recebimento.ToString.PadRight(10, " "c) & Math.Round(Vl_Valor, 2).ToString.PadLeft(10, " "c))
                End While

                Texto.AppendLine("------------------------------------------------")
                ' The TEF SOMA is the running sum built only from the True query's rows, printed
                ' in the same way as the detail SOMA above.
                Texto.AppendLine("SOMA :                                  " & Math.Round(Vl_ValorTotal, 2).ToString.PadRight(15, " "c))
                Texto.AppendLine("------------------------------------------------")
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("******************** SANGRIA *******************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("                 DESCRICAO VALOR                ")
                Texto.AppendLine("------------------------------------------------")
                ' This section reuses Vl_Valor for the amount and the separate VlTotalSangria for
                ' the total. The total takes each row's Vl_TotalSangria in turn, so the last row
                ' decides the SOMA.
                dr = CaixaDAL._consultarSangriaDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Dim Nm_TipoRecebimentoSangria As String = String.Empty
                Vl_Recebimento = 0
                Dim VlTotalSangria As Decimal = 0
                While dr.Read()
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimentoSangria = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimentoSangria = String.Empty
                    End If

                    If Not dr("Vl_Sangria") Is DBNull.Value Then
                        Vl_Valor = dr("Vl_Sangria")
                    Else
                        Vl_Valor = 0
                    End If

                    If Not dr("Vl_TotalSangria") Is DBNull.Value Then
                        VlTotalSangria = dr("Vl_TotalSangria")
                    Else
                        VlTotalSangria = 0
                    End If

                    ' The name is padded to 21 characters but not truncated, so a longer name
                    ' pushes the value further right.
                    Texto.AppendLine(Nm_TipoRecebimentoSangria.PadRight(21, " "c) & " " & Math.Round(Vl_Valor, 2).ToString)
                End While
                Texto.AppendLine("------------------------------------------------")
                ' The SOMA label is padded so the total starts after a 21-character name and a
                ' space, matching the sangria rows.
                Texto.AppendLine("SOMA :                " & Math.Round(VlTotalSangria, 2).ToString)
                Texto.AppendLine("------------------------------------------------")
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("******************* SUPRIMENTO *****************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("                 DESCRICAO VALOR                ")
                Texto.AppendLine("------------------------------------------------")
                dr = CaixaDAL._consultarSuprimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Nm_TipoRecebimentoSangria = String.Empty
                Vl_Recebimento = 0
                ' VlTotalRecebimento takes Vl_RecebimentoTotal from each row in turn, so the SOMA
                ' shows the last row's value, or 0 with no rows.
                Dim VlTotalRecebimento As Decimal = 0

                While dr.Read()
                    If Not dr("Nm_TipoRecebimento") Is DBNull.Value Then
                        Nm_TipoRecebimentoSangria = dr("Nm_TipoRecebimento")
                    Else
                        Nm_TipoRecebimentoSangria = String.Empty
                    End If

                    If Not dr("Vl_Recebimento") Is DBNull.Value Then
                        Vl_Recebimento = dr("Vl_Recebimento")
                    Else
                        Vl_Recebimento = 0
                    End If

                    If Not dr("Vl_RecebimentoTotal") Is DBNull.Value Then
                        VlTotalRecebimento = dr("Vl_RecebimentoTotal")
                    Else
                        VlTotalRecebimento = 0
                    End If

                    ' Suprimento names are padded to 21 characters but not truncated, and they are
                    ' not passed through RemoveAcentos.
                    Texto.AppendLine(Nm_TipoRecebimentoSangria.PadRight(21, " "c) & " " & Math.Round(Vl_Recebimento, 2).ToString)
                End While
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("SOMA :                " & Math.Round(VlTotalRecebimento, 2).ToString)
                Texto.AppendLine("------------------------------------------------")
                If dr IsNot Nothing Then dr.Close()

                Dim Nm_Produto As String = String.Empty
                Dim Vl_UnitVenda As Decimal = 0
                Dim Qt_Unidade As Decimal = 0
                Dim Vl_Total As Decimal = 0

                ' The same NoInterface tests as in the 43-column branch decide whether ATENDIMENTO
                ' and the fuel sections are printed.
                If Contexto.NoInterface = 5 Then
                    Texto.AppendLine("****************** ATENDIMENTO *****************")
                    Texto.AppendLine("------------------------------------------------")
                    Texto.AppendLine("DESCRICAO             VALOR        PERC         ")
                    Texto.AppendLine("------------------------------------------------")
                    dr = CaixaDAL._consultarAtendimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, 0)
                    ' The resets make a first row with a null Vl_Valor print 0 rather than a value
                    ' from the sangria or suprimento sections.
                    Vl_Valor = 0
                    Vl_Recebimento = 0
                    No_Percentual = 0
                    No_Percentual = 0
                    Qt_Recebimento = 0
                    Nm_TipoRecebimentoSangria = String.Empty
                    Vl_Recebimento = 0
                    Vl_Recebimento = 0
                    Vl_Recebimento = 0
                    VlTotalRecebimento = 0
                    VlTotalRecebimento = 0
                    ' As in the 43-column branch, fields keep the previous row's value when a
                    ' column is null, and a row with a null Ds_Descricao prints the BALCAO
                    ' placeholder instead.
                    While dr.Read()
                        If Not dr("Ds_Descricao") Is DBNull.Value Then
                            If Not dr("Vl_Valor") Is DBNull.Value Then
                                Vl_Valor = dr("Vl_Valor")
                            End If

                            If Not dr("Ds_Descricao") Is DBNull.Value Then
                                Nm_TipoRecebimentoSangria = dr("Ds_Descricao")
                            End If

                            If Not dr("No_Percentual") Is DBNull.Value Then
                                No_Percentual = dr("No_Percentual")
                            End If

                            If Not dr("Vl_Entrega") Is DBNull.Value Then
                                Vl_Recebimento = dr("Vl_Entrega")
                            End If

                            ' The name is padded to 21 but not truncated, and the value is
                            ' left-aligned in 12 characters with the percentage rounded to 3
                            ' places. The first pass adds only Vl_Valor to the SOMA.
                            Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimentoSangria).PadRight(21, " "c) & " " & Math.Round(Vl_Valor, 3).ToString.PadRight(12, " "c) & Math.Round(No_Percentual, 3).ToString & " %")

                            VlTotalRecebimento = VlTotalRecebimento + Vl_Valor
                        Else
                            ' The placeholder is 21 + 14 + 1 characters of literal text, and it
                            ' does not change VlTotalRecebimento.
                            Texto.Append("BALCAO  : ".ToString.PadRight(21, " "c)).Append("0".ToString.PadRight(14, " "c)).Append("0")
                            Texto.AppendLine("")
                        End If
                    End While
                    If dr IsNot Nothing Then dr.Close()

                    ' The second pass with 1 carries over the variables left by the first pass. It
                    ' prints a value line and a TAXA INTEGRA line for each described row.
                    dr = CaixaDAL._consultarAtendimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa, 1)
                    While dr.Read()
                        If Not dr("Ds_Descricao") Is DBNull.Value Then
                            If Not dr("Vl_Valor") Is DBNull.Value Then
                                Vl_Valor = dr("Vl_Valor")
                            End If

                            If Not dr("Ds_Descricao") Is DBNull.Value Then
                                Nm_TipoRecebimentoSangria = dr("Ds_Descricao")
                            End If

                            If Not dr("No_Percentual") Is DBNull.Value Then
                                No_Percentual = dr("No_Percentual")
                            End If

                            If Not dr("Vl_Entrega") Is DBNull.Value Then
                                Vl_Recebimento = dr("Vl_Entrega")
                            End If

                            Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_TipoRecebimentoSangria).PadRight(21, " "c) & " " & Math.Round(Vl_Valor, 3).ToString.PadRight(12, " "c) & Math.Round(No_Percentual, 2).ToString & " %")
                            Texto.AppendLine("TAXA INTEGRA : ".PadRight(21, " "c) & " " & Math.Round(Vl_Recebimento, 3).ToString)
                            ' The second pass adds both the value and its TAXA INTEGRA, and the
                            ' SOMA covers both passes. Example: 100 + 50 + 5 = 155.
                            VlTotalRecebimento += Vl_Valor
                            VlTotalRecebimento += Vl_Recebimento

                        Else
                            Texto.Append("ENTREGA       : ".ToString.PadRight(21, " "c)).Append("0".ToString.PadRight(15, " "c)).Append("0")
                            Texto.AppendLine("")
                            ' Each null-description row adds both zero lines here, and neither
                            ' changes the SOMA.
                            Texto.Append("TAXA ENTREGA  : ".ToString.PadRight(21, " "c)).Append("0".ToString.PadRight(15, " "c)).Append("0")
                            Texto.AppendLine("")
                        End If
                    End While

                    Texto.AppendLine("------------------------------------------------")
                    ' The label is padded so the SOMA starts in the value column after the
                    ' 21-character name and a space. The total is rounded to 2 places.
                    Texto.AppendLine("SOMA :                " & Math.Round(VlTotalRecebimento, 2).ToString)
                    Texto.AppendLine("------------------------------------------------")
                    If dr IsNot Nothing Then dr.Close()
                End If

                If Contexto.NoInterface = 1 Then
                    Texto.AppendLine("**************** COMBUSTIVEIS ******************")
                    Texto.AppendLine("------------------------------------------------")
                    Texto.AppendLine("BI COMBUSTIVEL          QUANT     PRECO   TOTAL ")
                    Texto.AppendLine("------------------------------------------------")
                    ' The fuel sales query and its column reads match the 43-column branch. Only
                    ' the product width and the way the total is built differ.
                    dr = CaixaDAL._consultarVendaDosAbastecimentoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)

                    Dim CdBico As Integer = 0
                    Dim Vl_TotalPorBico As Decimal = 0
                    Vl_Total = 0
                    While dr.Read()
                        If Not dr("Cd_Bico") Is DBNull.Value Then
                            CdBico = dr("Cd_Bico")
                        Else
                            CdBico = 0
                        End If

                        If Not dr("Nm_Produto") Is DBNull.Value Then
                            Nm_Produto = dr("Nm_Produto")
                        Else
                            Nm_Produto = String.Empty
                        End If

                        If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                            Vl_UnitVenda = dr("Vl_UnitVenda")
                        Else
                            Vl_UnitVenda = 0
                        End If

                        If Not dr("Qt_Unidade") Is DBNull.Value Then
                            Qt_Unidade = dr("Qt_Unidade")
                        Else
                            Qt_Unidade = 0
                        End If

                        ' In this layout the fuel total is the running sum of Vl_TotalPorBico, the
                        ' same figure printed on each line. A null row adds nothing to it.
                        If Not dr("Vl_TotalPorBico") Is DBNull.Value Then
                            Vl_TotalPorBico = dr("Vl_TotalPorBico")
                            ' The running sum adds the column value from dr, not the rounded
                            ' printed value. Example: per-nozzle values of 100.004 and 50.003
                            ' print 100.00 and 50.00, while the SOMA shows 150.007.
                            Vl_Total += dr("Vl_TotalPorBico")
                        Else
                            Vl_TotalPorBico = 0
                        End If

                        ' Line width: 2 + 1 + 18 + 1 + 9 + 1 + 7 + 1 + 7 = 47 characters.
                        Texto.AppendLine(CdBico.ToString.PadRight(2, " "c) & " " & Nm_Produto.PadRight(18, " "c).Substring(0, 18) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_UnitVenda, 3).ToString.PadLeft(7, " "c) & " " & Math.Round(Vl_TotalPorBico, 2).ToString.PadLeft(7, " "c))
                    End While
                    Texto.AppendLine("------------------------------------------------")
                    ' "SOMA  :" is 7 characters, and the total is handed to FixaTamanhoVariavel
                    ' with width 40 and right alignment.
                    Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_Total, 3).ToString, 40, " ", System.Drawing.ContentAlignment.MiddleRight))
                    Texto.AppendLine("------------------------------------------------")
                    If dr IsNot Nothing Then dr.Close()
                    Texto.AppendLine("*************** AFERICOES *****************")
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("BI COMBUSTIVEL     QUANT     PRECO   TOTAL ")
                    Texto.AppendLine("-------------------------------------------")
                    ' Vl_Total is reset, then takes the Vl_Total column from each aferição row in
                    ' turn, so the last row decides the SOMA.
                    dr = CaixaDAL._consultarAfericoesDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                    Vl_Total = 0
                    While dr.Read()
                        If Not dr("Cd_Bico") Is DBNull.Value Then
                            CdBico = dr("Cd_Bico")
                        Else
                            CdBico = 0
                        End If

                        If Not dr("Nm_Produto") Is DBNull.Value Then
                            Nm_Produto = dr("Nm_Produto")
                        Else
                            Nm_Produto = String.Empty
                        End If

                        If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                            Vl_UnitVenda = dr("Vl_UnitVenda")
                        Else
                            Vl_UnitVenda = 0
                        End If

                        If Not dr("Qt_Unidade") Is DBNull.Value Then
                            Qt_Unidade = dr("Qt_Unidade")
                        Else
                            Qt_Unidade = 0
                        End If

                        If Not dr("Vl_TotalPorBico") Is DBNull.Value Then
                            Vl_TotalPorBico = dr("Vl_TotalPorBico")
                        Else
                            Vl_TotalPorBico = 0
                        End If

                        If Not dr("Vl_Total") Is DBNull.Value Then
                            Vl_Total = dr("Vl_Total")
                        Else
                            Vl_Total = 0
                        End If

                        Texto.AppendLine(CdBico.ToString.PadRight(2, " "c) & " " & Nm_Produto.PadRight(13, " "c).Substring(0, 13) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_UnitVenda, 3).ToString.PadLeft(7, " "c) & " " & Math.Round(Vl_TotalPorBico, 2).ToString.PadLeft(7, " "c))
                    End While
                    Texto.AppendLine("-------------------------------------------")
                    Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_Total, 3).ToString, 35, " ", System.Drawing.ContentAlignment.MiddleRight))
                    Texto.AppendLine("-------------------------------------------")
                    If dr IsNot Nothing Then dr.Close()
                End If
                Texto.AppendLine("************* PRODUTOS / SERVICOS **************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("PRODUTO                PRECO     QUANT   TOTAL  ")
                Texto.AppendLine("------------------------------------------------")
                ' The products section follows the same group-by-order logic as the 43-column
                ' branch. The name widths are 24 for groups and 20 for products.
                dr = CaixaDAL._consultarVendaAgrupadoPorProdutoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Dim Nm_GrupoProduto As String = String.Empty
                Dim Nm_GrupoProdutoImpresso As String = String.Empty
                Nm_Produto = String.Empty
                Qt_Unidade = 0
                Vl_UnitVenda = 0
                Vl_Total = 0
                Dim Vl_TotalGrupo As Decimal = 0
                While dr.Read()
                    If Not dr("Nm_GrupoProduto") Is DBNull.Value Then
                        Nm_GrupoProduto = dr("Nm_GrupoProduto")
                    Else
                        Nm_GrupoProduto = String.Empty
                    End If

                    If Not dr("Nm_Produto") Is DBNull.Value Then
                        Nm_Produto = dr("Nm_Produto")
                    Else
                        Nm_Produto = String.Empty
                    End If

                    If Not dr("Qt_Unidade") Is DBNull.Value Then
                        Qt_Unidade = dr("Qt_Unidade")
                    Else
                        Qt_Unidade = 0
                    End If

                    If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                        Vl_UnitVenda = dr("Vl_UnitVenda")
                    Else
                        Vl_UnitVenda = 0
                    End If

                    If Not dr("Vl_Total") Is DBNull.Value Then
                        Vl_Total = dr("Vl_Total")
                    Else
                        Vl_Total = 0
                    End If

                    If Nm_GrupoProdutoImpresso = String.Empty Then
                        ' This is the same grouping rule as the 43-column layout, but names are
                        ' compared by their first 24 characters. Two groups that differ only after
                        ' character 24 are merged.
                        Nm_GrupoProdutoImpresso = Nm_GrupoProduto.PadRight(24, " "c).Substring(0, 24)
                        Texto.Append(Comum.Texto.FixaTamanhoVariavel(Mid(Trim(ValidarCampo.RemoveAcentos(Nm_GrupoProduto.PadRight(24, " "c).Substring(0, 24))), 1, 36), 49, " ", System.Drawing.ContentAlignment.MiddleCenter))
                        Texto.AppendLine("")
                    End If

                    ' As in the other layout, this equality test must come before the change test.
                    ' That way the first row and later rows of the same group add here, while a
                    ' row that starts a new group seeds the new total below.
                    If Nm_GrupoProdutoImpresso = Nm_GrupoProduto.PadRight(24, " "c).Substring(0, 24) Then
                        Vl_TotalGrupo += Vl_Total
                    End If

                    If Nm_GrupoProdutoImpresso <> Nm_GrupoProduto.PadRight(24, " "c).Substring(0, 24) Then
                        Texto.AppendLine("------------------------------------------------")
                        ' Example: rows A 10, A 5 and B 7 print "SOMA  : " with 15 under A, then
                        ' B's header, with B's total starting at 7.
                        Texto.AppendLine("SOMA  : " & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_TotalGrupo, 3).ToString, 38, " ", System.Drawing.ContentAlignment.MiddleRight))
                        Texto.AppendLine("------------------------------------------------")
                        Vl_TotalGrupo = 0
                        Vl_TotalGrupo += Vl_Total
                        Texto.Append(Comum.Texto.FixaTamanhoVariavel(Mid(Trim(ValidarCampo.RemoveAcentos(Nm_GrupoProduto.PadRight(24, " "c).Substring(0, 24))), 1, 36), 49, " ", System.Drawing.ContentAlignment.MiddleCenter))
                        Texto.AppendLine("")
                        Nm_GrupoProdutoImpresso = Nm_GrupoProduto.PadRight(24, " "c).Substring(0, 24)
                    End If
                    ' Width: 20 + 1 + 6 + 1 + 9 + 1 + 9 = 47 characters. RemoveAcentos receives
                    ' the whole formatted line.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_Produto.PadRight(20, " "c).Substring(0, 20) & " " & Math.Round(Vl_UnitVenda, 3).ToString.PadLeft(6, " "c) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_Total, 2).ToString.PadLeft(9, " "c)))
                End While
                Texto.AppendLine("------------------------------------------------")
                ' This closes the last group. With no rows at all, it prints a SOMA of 0 with no
                ' group header above it.
                Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(Vl_TotalGrupo, 3).ToString, 40, " ", System.Drawing.ContentAlignment.MiddleRight))
                If dr IsNot Nothing Then dr.Close()
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("********** 10 MAIS VENDIDOS POR VALOR **********")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("PRODUTO                  PRECO   QUANT   TOTAL  ")
                Texto.AppendLine("------------------------------------------------")
                ' As in the 43-column branch, every row returned is printed and added. The number
                ' of rows and their order come from the query.
                dr = CaixaDAL._consultarOs10ProdutoMaisDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Dim Nm_ProdutoMais10 As String = String.Empty
                Dim Vl_UnitVendaMais10 As Decimal = 0
                Dim Qt_UnidadeMais10 As Decimal = 0
                Dim VlTotalMais10 As Decimal = 0
                Dim VlTotalMais10Impresso As Decimal = 0
                While dr.Read()
                    If Not dr("Nm_Produto") Is DBNull.Value Then
                        Nm_ProdutoMais10 = dr("Nm_Produto")
                    Else
                        Nm_ProdutoMais10 = String.Empty
                    End If

                    If Not dr("Vl_UnitVenda") Is DBNull.Value Then
                        Vl_UnitVendaMais10 = dr("Vl_UnitVenda")
                    Else
                        Vl_UnitVendaMais10 = 0
                    End If

                    If Not dr("Qt_Unidade") Is DBNull.Value Then
                        Qt_UnidadeMais10 = dr("Qt_Unidade")
                    Else
                        Qt_UnidadeMais10 = 0
                    End If

                    If Not dr("Vl_Venda") Is DBNull.Value Then
                        VlTotalMais10Impresso = dr("Vl_Venda")
                        ' A null Vl_Venda prints 0 on its row and adds nothing to VlTotalMais10.
                        VlTotalMais10 += VlTotalMais10Impresso
                    Else
                        VlTotalMais10Impresso = 0
                    End If

                    ' Width: 24 + 1 + 6 + 1 + 5 + 1 + 7 = 45 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_ProdutoMais10.PadRight(24, " "c).Substring(0, 24) & " " & Math.Round(Vl_UnitVendaMais10, 3).ToString.PadLeft(6, " "c) & " " & Math.Round(Qt_UnidadeMais10, 3).ToString.PadLeft(5, " "c) & " " & Math.Round(VlTotalMais10Impresso, 2).ToString.PadLeft(7, " "c)))
                End While
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(VlTotalMais10, 3).ToString, 40, " ", System.Drawing.ContentAlignment.MiddleRight))
                Texto.AppendLine("------------------------------------------------")
                If dr IsNot Nothing Then dr.Close()

                Texto.AppendLine("*************** VENDA POR GRUPO ****************")
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("PRODUTO                       QUANT      TOTAL  ")
                Texto.AppendLine("------------------------------------------------")
                ' One line is printed per returned group row, and each row's Vl_Total is added to
                ' VlTotalNaoFumado for the SOMA.
                dr = CaixaDAL._consultarVendaPorGrupoDeProdutoDoCaixa(BDados, CaixaBO.CdPessoaUsuaria, CaixaBO.CdCaixa)
                Qt_Unidade = 0
                Vl_UnitVenda = 0
                Vl_Total = 0
                Dim VlTotalNaoFumado As Decimal = 0
                Dim Nm_GrupoProdutoNaoFumado As String = String.Empty
                While dr.Read()
                    If Not dr("Nm_GrupoProduto") Is DBNull.Value Then
                        Nm_GrupoProdutoNaoFumado = dr("Nm_GrupoProduto")
                    Else
                        Nm_GrupoProdutoNaoFumado = String.Empty
                    End If

                    If Not dr("Qt_Unidade") Is DBNull.Value Then
                        Qt_Unidade = dr("Qt_Unidade")
                    Else
                        Qt_Unidade = 0
                    End If

                    If Not dr("Vl_Total") Is DBNull.Value Then
                        Vl_Total = dr("Vl_Total")
                    Else
                        Vl_Total = 0
                    End If

                    ' Every row is added, including those with a null total, which count as 0.
                    VlTotalNaoFumado = VlTotalNaoFumado + Vl_Total
                    ' Width: 26 + 1 + 9 + 1 + 10 = 47 characters.
                    Texto.AppendLine(ValidarCampo.RemoveAcentos(Nm_GrupoProdutoNaoFumado.PadRight(26, " "c).Substring(0, 26) & " " & Math.Round(Qt_Unidade, 3).ToString.PadLeft(9, " "c) & " " & Math.Round(Vl_Total, 3).ToString.PadLeft(10, " "c)))
                End While
                Texto.AppendLine("------------------------------------------------")
                Texto.AppendLine("SOMA  :" & Comum.Texto.FixaTamanhoVariavel(Math.Round(VlTotalNaoFumado, 3).ToString, 40, " ", System.Drawing.ContentAlignment.MiddleRight))
                Texto.AppendLine("------------------------------------------------")

            End If

            ' The trailer depends only on NoModeloImpressora and is independent of the 43 or 48
            ' column choice. Model 1 gets these tags appended literally, model 7 gets two blank
            ' lines, and every other model gets nothing.
            If NoModeloImpressora = 1 Then
                ' These tags are added as plain text after the report body. They are not
                ' interpreted here, so the printer path for model 1 has to understand them.
                Texto.AppendLine("<sl>3</sl> ")
                Texto.AppendLine("<gui></gui>")
            ElseIf NoModeloImpressora = 7 Then
                Texto.AppendLine("")
                Texto.AppendLine("")
            End If

        Catch ex As Exception
            Throw ex
        Finally
            'Liberar recursos
            BDados.FecharConexao()
            ' This block runs after both success and failure. It releases the connection opened at
            ' the start of the Try and only the last reader held in dr.
            If dr IsNot Nothing Then dr.Close()
        End Try

        ' Control reaches this Return only when no exception was raised. After a failure, the
        ' rethrown exception leaves the method once the Finally block has run, and no partial text
        ' is returned.
        Return Texto.ToString

    End Function

End Class
