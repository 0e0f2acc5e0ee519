' Builds part of block M of a pipe-delimited SPED contributions file by appending one text line
' per record to a shared StringBuilder. The M100 generator reads credit totals for the user
' company and, only when a credit base is positive, writes its line and then the M105 detail
' lines. M105 queries every branch connection, sums bases by nature code and CST, and restores the
' matrix connection before returning. The M200 generator writes the contribution summary,
' optionally adds one M205 line, and always hands its payable total to the M210 generator, which
' picks a routine by start date. All of them increment the class counters QtLinhasBlocoM and the
' matching per-record counter, and they share BDados and Contexto.
Imports BriviLio.Valor.Comum
Imports System.Security.Cryptography.X509Certificates

Imports System.Net.Security
Imports BriviLio.Valor.Controlador
Imports System.Transactions
Partial Public Class SpedCofinsBP



    ''' <summary>
    ''' Appends at most one M100 line plus its M105 children. NaoCumulativoLucroReal is not used
    ''' here; it is passed on to M105.
    ''' </summary>
    Private Sub _geraRegistroM100(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, ByVal DtInicial As DateTime, ByVal DtFinal As DateTime, ByVal NaoCumulativoLucroReal As Integer)

        Dim LinhaArquivoM100 As String
        Dim ISpedDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Dim drSpedM100 As Common.DbDataReader
        Dim VlBCCreditoOperaPropriaDespesa As Decimal
        Dim VlBCCreditoOperaPropriaMercCompra As Decimal
        Dim VlCreditoOperaPropriaMercCompra As Decimal
        Dim VlCreditoOperaPropriaDespesa As Decimal
        Dim VlCreditoUtilizadoNessePeriodo As Decimal
        Dim VlCreditoPeriodoFuturo As Decimal
        Try

            ' Runs on whatever connection BDados holds at call time, filtered by the context
            ' company and the date range.
            drSpedM100 = ISpedDAL._registroSpedM100(BDados, Contexto.CdPessoaUsuaria, DtInicial, DtFinal)

            ' If several rows come back, only the last row's values remain. If none come back,
            ' every value stays zero and nothing is written. Values are assigned without DBNull
            ' checks, unlike M105, so a null column raises an exception that the Catch below
            ' rewraps.
            While drSpedM100.Read
                VlBCCreditoOperaPropriaMercCompra = drSpedM100("VlBCCreditoOperacoesPropriasComercializacao")
                VlBCCreditoOperaPropriaDespesa = drSpedM100("VlBCCreditoOperacoesPropriasDespesa")
                VlCreditoOperaPropriaMercCompra = drSpedM100("VlCreditoOperacoesPropriasComercializacao")
                VlCreditoOperaPropriaDespesa = drSpedM100("VlCreditoOperacoesPropriasDespesa")
                VlCreditoUtilizadoNessePeriodo = drSpedM100("VlCreditoUtilizadoNessePeriodo")
                VlCreditoPeriodoFuturo = drSpedM100("VlCreditoPeriodoFuturo")
            End While

            ' The reader is closed before M105 switches and reopens BDados. The Finally block
            ' closes it again, which DbDataReader.Close permits.
            If Not drSpedM100 Is Nothing Then
                drSpedM100.Close()
            End If

            ' Example: a purchase base of 1000 and an expense base of 0 still emit the line with
            ' VL_BC_PIS 1000.00. Both at zero skips M100 and M105 entirely.
            If VlBCCreditoOperaPropriaMercCompra > 0 OrElse VlBCCreditoOperaPropriaDespesa > 0 Then

                LinhaArquivoM100 = String.Empty

                LinhaArquivoM100 = LinhaArquivoM100 & "|M100|" 'REG
                LinhaArquivoM100 = LinhaArquivoM100 & "101|" 'COD_CRED
                LinhaArquivoM100 = LinhaArquivoM100 & "0|" 'IND_CRED_ORI
                ' The format gives no thousands grouping, at least one integer digit and two
                ' rounded decimals. The decimal separator comes from the current culture, because
                ' Format is culture-aware.
                LinhaArquivoM100 = LinhaArquivoM100 & Format(VlBCCreditoOperaPropriaMercCompra + VlBCCreditoOperaPropriaDespesa, "########0.00") & "|" 'VL_BC_PIS
                LinhaArquivoM100 = LinhaArquivoM100 & Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|" 'ALIQ_PIS
                LinhaArquivoM100 = LinhaArquivoM100 & "" & "|" 'QUANT_BC_PIS
                LinhaArquivoM100 = LinhaArquivoM100 & "" & "|" 'ALIQ_PIS
                ' The summed own-operation credit is written both here and in the later total
                ' field.
                LinhaArquivoM100 = LinhaArquivoM100 & Format(VlCreditoOperaPropriaMercCompra + VlCreditoOperaPropriaDespesa, "########0.00") & "|" 'VL_CRED_DIF
                LinhaArquivoM100 = LinhaArquivoM100 & Format(0, "########0.00") & "|" 'VL_CRED_OUT
                LinhaArquivoM100 = LinhaArquivoM100 & Format(0, "########0.00") & "|" 'VL_TOT_CRED_DESC
                LinhaArquivoM100 = LinhaArquivoM100 & Format(0, "########0.00") & "|" 'VL_CRED_DESC_ANT
                LinhaArquivoM100 = LinhaArquivoM100 & Format(VlCreditoOperaPropriaMercCompra + VlCreditoOperaPropriaDespesa, "########0.00") & "|" 'VL_TOT_CRED_DESC
                ' Example: total credit 120 and used credit 80 gives "1", meaning credit is left
                ' over. Used credit of 120 or more gives "0".
                If VlCreditoUtilizadoNessePeriodo < VlCreditoOperaPropriaMercCompra + VlCreditoOperaPropriaDespesa Then
                    LinhaArquivoM100 = LinhaArquivoM100 & "1|" 'IND_DESC_CRED
                Else
                    LinhaArquivoM100 = LinhaArquivoM100 & "0|" 'IND_DESC_CRED
                End If

                LinhaArquivoM100 = LinhaArquivoM100 & Format((VlCreditoUtilizadoNessePeriodo), "########0.00") & "|" 'VL_CRED_DESC_EFD
                ' The credit carried to future periods goes last, right after the credit used in
                ' this period.
                LinhaArquivoM100 = LinhaArquivoM100 & Format(VlCreditoPeriodoFuturo, "########0.00") & "|" 'VL_CRED_DESC_EFD

                ' These counters are class state, so every line written must increment both of
                ' them.
                QtLinhasBlocoM += 1
                QtRegistroM100 += 1

                ConteudoArquivoStringBuilder.AppendLine(LinhaArquivoM100)

                ' Called only after the M100 line is appended, so the M105 lines appear directly
                ' beneath their parent.
                _geraRegistroM105(ConteudoArquivoStringBuilder, DtInicial, DtFinal, NaoCumulativoLucroReal)

            End If

        Catch ex As Exception
            ' Only the inner message is carried over; the original exception is not attached as
            ' InnerException.
            Throw New Exception("Houve um erro quando estava sendo gerado o registro M100 (Crédito de PIS/Pasep Relativo ao Período); " & ex.Message)
        Finally

            If Not drSpedM100 Is Nothing Then
                drSpedM100.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Collects base rows from every branch connection, merges them and writes one M105 line per
    ''' nature/CST pair.
    ''' </summary>
    Private Sub _geraRegistroM105(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal DtInicio As DateTime,
                                  ByVal DtFinal As DateTime,
                                  ByVal NaoCumulativoLucroReal As Integer)

        Dim LinhaArquivoM105 As String
        Dim drSpedM105 As Common.DbDataReader
        Dim ISpedDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Dim AnoApuracao As Integer = DtFinal.Year
        Dim MesApuracao As Integer = DtFinal.Month

        Dim ListRegistroM105Cofins As New List(Of RegistroM105CofinsVO)

        Try

            ' For each branch, BDados is repointed and reopened, then queried with that branch's
            ' own CdPessoaUsuaria, so every branch contributes rows.
            For Each ConexaoEmpresasBO As ConexaoBO In Me.ListConexaoEmpresasBO

                Me._controlarConexaoFiliais(ConexaoEmpresasBO, String.Empty)

                Me.BDados.AbrirConexao()

                drSpedM105 = ISpedDAL._registroSpedM105(BDados, ConexaoEmpresasBO.CdPessoaUsuaria, DtInicio, DtFinal)

                While drSpedM105.Read

                    Dim RegistroM105CofinsVO As New RegistroM105CofinsVO
                    With RegistroM105CofinsVO
                        ' A DBNull nature code, CST or base becomes 0, so rows with a missing code
                        ' are grouped under 0 and written as "00".
                        If Not drSpedM105("CdNaturezaCredito") Is DBNull.Value Then
                            .CdNaturezaCredito = drSpedM105("CdNaturezaCredito")
                        Else
                            .CdNaturezaCredito = 0
                        End If
                        If Not drSpedM105("NoCstEntrada") Is DBNull.Value Then
                            .NoCstEntrada = drSpedM105("NoCstEntrada")
                        Else
                            .NoCstEntrada = 0
                        End If
                        If Not drSpedM105("VlBaseCalculo") Is DBNull.Value Then
                            .VlBaseCalculo = drSpedM105("VlBaseCalculo")
                        Else
                            .VlBaseCalculo = 0
                        End If
                    End With

                    ' Rows with a zero or negative base are dropped before grouping.
                    If RegistroM105CofinsVO.VlBaseCalculo > 0 Then
                        ListRegistroM105Cofins.Add(RegistroM105CofinsVO)
                    End If

                End While

                ' Each branch's reader is closed before the next iteration replaces drSpedM105.
                ' The Finally block only sees the last one.
                If Not drSpedM105 Is Nothing Then
                    drSpedM105.Close()
                End If

            Next

            ' Restores the matrix connection on the shared BDados. Later generators such as M200
            ' query through BDados, so skipping this would leave them on the last branch.
            Me._controlarConexaoFiliais(Nothing, Me.DsConexaoMatriz)
            Me.BDados.AbrirConexao()

            ' Example: nature 1, CST 50, with bases 100 from one branch and 250 from another
            ' yields one entry with base 350. Sorting before grouping makes the groups come out
            ' ordered by nature code, then CST.
            Dim ListaRegistroM105Cofins = (From r As RegistroM105CofinsVO In ListRegistroM105Cofins
                                      Order By
                                        r.CdNaturezaCredito,
                                        r.NoCstEntrada
                                           Group By
                                        CdNaturezaCredito = r.CdNaturezaCredito,
                                        NoCstEntrada = r.NoCstEntrada Into
                                           Group
                                      Select New With {
                                            .CdNaturezaCredito = CdNaturezaCredito,
                                            .NoCstEntrada = NoCstEntrada,
                                            .VlBaseCalculo = Group.Sum(Function(r) r.VlBaseCalculo)
                                       }).ToList

            For Each RegistroM105Cofins In ListaRegistroM105Cofins

                LinhaArquivoM105 = String.Empty
                LinhaArquivoM105 = LinhaArquivoM105 & "|M105|" 'REG
                ' Codes up to 18 are written as two digits. Higher codes are written as "13".
                ' Grouping has already happened, so two different codes above 18 with the same CST
                ' produce two separate "13" lines.
                If RegistroM105Cofins.CdNaturezaCredito <= 18 Then
                    LinhaArquivoM105 = LinhaArquivoM105 & Format(RegistroM105Cofins.CdNaturezaCredito, "00") & "|" 'NAT_BC_CRED
                Else
                    LinhaArquivoM105 = LinhaArquivoM105 & "13|" 'NAT_BC_CRED - Outras/Outros
                End If
                LinhaArquivoM105 = LinhaArquivoM105 & Format(RegistroM105Cofins.NoCstEntrada, "00") & "|" 'CST_PIS
                LinhaArquivoM105 = LinhaArquivoM105 & Format(RegistroM105Cofins.VlBaseCalculo, "########0.00") & "|" 'VL_BC_PIS_TOT

                ' When the company's tax option equals NaoCumulativoLucroReal, the base goes in
                ' the non-cumulative field and the cumulative field stays empty. Otherwise it is
                ' the reverse. The total field always carries the base.
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    LinhaArquivoM105 = LinhaArquivoM105 & "|" 'VL_BC_COFINS_CUM
                Else
                    LinhaArquivoM105 = LinhaArquivoM105 & Format(RegistroM105Cofins.VlBaseCalculo, "########0.00") & "|" 'VL_BC_COFINS_CUM
                End If

                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    LinhaArquivoM105 = LinhaArquivoM105 & Format(RegistroM105Cofins.VlBaseCalculo, "########0.00") & "|" 'VL_BC_COFINS_NC
                Else
                    LinhaArquivoM105 = LinhaArquivoM105 & "|" 'VL_BC_COFINS_NC
                End If

                LinhaArquivoM105 = LinhaArquivoM105 & Format(RegistroM105Cofins.VlBaseCalculo, "########0.00") & "|" 'VL_BC_COFINS_TOT

                ' The three trailing adjustment fields are fixed: empty, "0" and empty.
                LinhaArquivoM105 = LinhaArquivoM105 & "|" 'VL_AJUS_ACRES_BC_PIS
                LinhaArquivoM105 = LinhaArquivoM105 & "0|" 'VL_AJUS_REDUC_COFINS
                LinhaArquivoM105 = LinhaArquivoM105 & "|" 'VL_AJUS_ACRES_BC_COFINS

                QtLinhasBlocoM += 1
                QtRegistroM105 += 1

                ConteudoArquivoStringBuilder.AppendLine(LinhaArquivoM105)
            Next

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM105; " & ex.Message)
        Finally

            ' Only reaches the reader from the last query; earlier ones were already closed inside
            ' the loop.
            If Not drSpedM105 Is Nothing Then
                drSpedM105.Close()
            End If
        End Try

    End Sub

    Private Sub _geraRegistroM110(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, ByVal CdPessoaUsuaria As Integer)

    End Sub

    ''' <summary>
    ''' Writes exactly one M200 line, even when no data row exists, and then the dependent M205 and
    ''' M210 records.
    ''' </summary>
    Private Sub _geraRegistroM200(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal DtInicio As DateTime,
                                  ByVal DtFinal As DateTime,
                                  ByVal NaoCumulativoLucroReal As Integer)

        Dim LinhaArquivoM200 As String
        Dim drSpedM200 As Common.DbDataReader
        Dim ISpedDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Dim AnoApuracao As Integer = DtFinal.Year
        Dim MesApuracao As Integer = DtFinal.Month

        Dim VlDebitosOperacoesPropria As Decimal
        Dim VlCreditoUtilizadoNessePeriodo As Decimal
        Dim VlCreditoDescontadoPeriodoAnterior As Decimal
        Dim VlARecolher As Decimal

        Try

            Dim VlTotalRecolhimentoNaoCumulativoPeriodo As Decimal
            Dim VlTotalRecolhimentoCumulativoPeriodo As Decimal

            ' Filtered by the year and month of DtFinal rather than by the range. DtInicio only
            ' steers the M205 and M210 decisions below.
            drSpedM200 = ISpedDAL._registroSpedM200(BDados, Contexto.CdPessoaUsuaria, AnoApuracao, MesApuracao)

            ' The last row wins. With no rows, every amount stays zero and the line is still
            ' written with zeros.
            While drSpedM200.Read
                VlDebitosOperacoesPropria = drSpedM200("VlDebitoOperacoesProprias")
                VlCreditoUtilizadoNessePeriodo = drSpedM200("VlCreditoUtilizadoNessePeriodo")
                VlCreditoDescontadoPeriodoAnterior = drSpedM200("VlCreditoDescontadoPeriodoAnterior")
                VlARecolher = drSpedM200("VlARecolher")
            End While

            If Not drSpedM200 Is Nothing Then
                drSpedM200.Close()
            End If

            LinhaArquivoM200 = String.Empty
            LinhaArquivoM200 = LinhaArquivoM200 & "|M200|" 'REG

            ' In non-cumulative mode, fields 02 to 05 carry the debit, used credit, prior-period
            ' credit and payable amount. In any other mode they are the literal "0,00", which
            ' always uses a comma regardless of culture, unlike Format.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                LinhaArquivoM200 = LinhaArquivoM200 & Format(VlDebitosOperacoesPropria, "########0.00") & "|" 'VL_TOT_CONT_NC_PER
            Else
                LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_TOT_CRED_DESC
            End If

            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                LinhaArquivoM200 = LinhaArquivoM200 & Format(VlCreditoUtilizadoNessePeriodo, "########0.00") & "|" 'VL_TOT_CRED_DESC
            Else
                LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_TOT_CRED_DESC
            End If

            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                LinhaArquivoM200 = LinhaArquivoM200 & Format(VlCreditoDescontadoPeriodoAnterior, "########0.00") & "|" 'VL_TOT_CRED_DESC_ANT
            Else
                LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_TOT_CRED_DESC_ANT
            End If

            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                LinhaArquivoM200 = LinhaArquivoM200 & Format(VlARecolher, "########0.00") & "|" 'VL_COFINS_REC_NC_PER
            Else
                LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_COFINS_REC_NC_PER
            End If

            LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_TOT_COFINS_REC_NC
            LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_TOT_COFINS_REC_NC

            ' Example in non-cumulative mode: VlARecolher 1234.567 rounds to 1234.57 for field 08,
            ' and the cumulative total is 0. In cumulative mode, a debit of 800.004 gives a
            ' cumulative total of 800.00, and field 08 is 0.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                VlTotalRecolhimentoNaoCumulativoPeriodo = Math.Round(VlARecolher, 2)
            Else
                VlTotalRecolhimentoNaoCumulativoPeriodo = 0
            End If
            LinhaArquivoM200 = LinhaArquivoM200 & Format(VlTotalRecolhimentoNaoCumulativoPeriodo, "########0.00") & "|" 'VL_RECOLHER

            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_COFINS_REC_NC_PER
            Else
                ' Field 09 carries the debit only in cumulative mode.
                LinhaArquivoM200 = LinhaArquivoM200 & Format(VlDebitosOperacoesPropria, "########0.00") & "|" 'VL_COFINS_REC_NC_PER
            End If

            LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_TOT_COFINS_REC_NC
            LinhaArquivoM200 = LinhaArquivoM200 & "0,00|" 'VL_TOT_COFINS_REC_NC

            ' Exactly one of the two totals can be non-zero, and that total decides whether M205
            ' is written.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                VlTotalRecolhimentoCumulativoPeriodo = 0
            Else
                VlTotalRecolhimentoCumulativoPeriodo = Math.Round(VlDebitosOperacoesPropria, 2)
            End If
            LinhaArquivoM200 = LinhaArquivoM200 & Format(VlTotalRecolhimentoCumulativoPeriodo, "########0.00") & "|" 'VL_RECOLHER

            ' The final field repeats the mode's total. In cumulative mode it uses the unrounded
            ' debit, which Format still shows with two decimals.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                LinhaArquivoM200 = LinhaArquivoM200 & Format(VlTotalRecolhimentoNaoCumulativoPeriodo, "########0.00") & "|" 'VL_RECOLHER
            Else
                LinhaArquivoM200 = LinhaArquivoM200 & Format(VlDebitosOperacoesPropria, "########0.00") & "|" 'VL_RECOLHER
            End If

            QtLinhasBlocoM += 1
            QtRegistroM200 += 1

            ConteudoArquivoStringBuilder.AppendLine(LinhaArquivoM200)

            ' M205 is written only when DtInicio is later than a fixed cutoff literal, and only
            ' when the total for the current mode is positive. CDate parses that literal with the
            ' current culture.
            If DtInicio > CDate("01/04/2014") Then
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    If VlTotalRecolhimentoNaoCumulativoPeriodo > 0 Then
                        _geraRegistroM205(ConteudoArquivoStringBuilder, NaoCumulativoLucroReal, VlTotalRecolhimentoNaoCumulativoPeriodo)
                    End If
                Else
                    If VlTotalRecolhimentoCumulativoPeriodo > 0 Then
                        _geraRegistroM205(ConteudoArquivoStringBuilder, NaoCumulativoLucroReal, VlTotalRecolhimentoCumulativoPeriodo)
                    End If
                End If
            End If

            ' M210 always runs, receiving the non-cumulative or cumulative total to match the mode
            ' used in the M200 line.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                _geraRegistroM210(ConteudoArquivoStringBuilder, DtInicio, DtFinal, NaoCumulativoLucroReal, VlTotalRecolhimentoNaoCumulativoPeriodo)
            Else
                _geraRegistroM210(ConteudoArquivoStringBuilder, DtInicio, DtFinal, NaoCumulativoLucroReal, VlTotalRecolhimentoCumulativoPeriodo)
            End If

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro M200; " & ex.Message)
        Finally

            If Not drSpedM200 Is Nothing Then
                drSpedM200.Close()
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Writes a single M205 line that points back to the M200 field holding the amount to collect.
    ''' </summary>
    Private Sub _geraRegistroM205(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal NaoCumulativoLucroReal As Integer,
                                  ByVal VlContribuicaoRecolher As Decimal)

        Dim LinhaArquivoM205 As String


        Try

            LinhaArquivoM205 = "|"
            LinhaArquivoM205 = LinhaArquivoM205 & "M205|" 'REG
            ' Counting REG as field 01 of M200, the non-cumulative total sits in field 08 and the
            ' cumulative total in field 12, hence "08" or "12".
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                LinhaArquivoM205 = LinhaArquivoM205 & "08|" 'NUM_CAMPO
            Else
                LinhaArquivoM205 = LinhaArquivoM205 & "12|" 'NUM_CAMPO
            End If

            ' The collection code is taken verbatim from the company setting
            ' DsReceitaPadraoPisM205, with no formatting.
            LinhaArquivoM205 = LinhaArquivoM205 & Contexto.EmpresaUsuariaBO.DsReceitaPadraoPisM205 & "|" 'COD_REC
            LinhaArquivoM205 = LinhaArquivoM205 & Format(VlContribuicaoRecolher, "########0.00") & "|" 'VL_CONTRI_REC

            QtLinhasBlocoM += 1
            QtRegistroM205 += 1

            ConteudoArquivoStringBuilder.AppendLine(LinhaArquivoM205)

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM205; " & ex.Message)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Chooses between two M210 routines based on how DtInicio compares with a fixed cutoff date
    ''' literal. The two routines take the same arguments in a different order, with the amount
    ''' first.
    ''' </summary>
    Private Sub _geraRegistroM210(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder,
                                  ByVal DtInicio As DateTime, ByVal DtFinal As DateTime, ByVal NaoCumulativoLucroReal As Integer,
                                  ByVal VlContribuicaoRecolherM200 As Decimal)

        Try

            ' CDate parses the literal with the current culture, and the comparison uses only
            ' DtInicio, not DtFinal.
            If DtInicio < CDate("01/01/2019") Then
                _geraRegistroM210Ate31122018(ConteudoArquivoStringBuilder, VlContribuicaoRecolherM200, DtInicio, DtFinal, NaoCumulativoLucroReal)
            Else
                _geraRegistroM210APartirDe01012019(ConteudoArquivoStringBuilder, VlContribuicaoRecolherM200, DtInicio, DtFinal, NaoCumulativoLucroReal)
            End If

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros M210; " & ex.Message)
        Finally

        End Try

    End Sub

End Class
