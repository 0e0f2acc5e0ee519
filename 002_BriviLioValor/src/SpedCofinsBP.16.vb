' Builds the M600, M605 and M610 lines of the COFINS file's block M and appends them to a shared
' StringBuilder. _geraRegistroM600 reads the period totals from the data layer and writes one M600
' line whose columns depend on whether the company's tax option equals NaoCumulativoLucroReal. It
' then passes the applicable total to M605 and M610. M610 is routed by period start to a
' date-specific builder: the one shown collects rows from every connection in
' ListConexaoEmpresasBO, switches BDados back to the matrix connection and writes one line per
' summed CST. Each line written increments QtLinhasBlocoM and a per-register class counter, and
' errors are rethrown with a register-specific message prefix.
Partial Public Class SpedCofinsBP

#Region "Atributos"

#End Region

#Region "Funções"

#Region "Blocos Bloco M"

    Private Sub _geraRegistroM600(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, DtInicio As Date, DtFinal As Date, NaoCumulativoLucroReal As Integer)
        Dim DR As Common.DbDataReader = Nothing
        Dim linha As String
        Dim DAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim ListRegistroM600CofinsVO As New List(Of RegistroM600CofinsVO)

        Dim VlContribuicaoRecolher As Decimal
        Dim VlDebitoOperacoesProprias As Decimal
        Dim VlCreditoUtilizadoNessePeriodo As Decimal
        Dim VlCreditoDescontadoPeriodoAnterior As Decimal

        ' Only the year and month of the final date select the totals, so a period that crosses
        ' months is looked up by its last month.
        Dim NoAno As Integer = DtFinal.Year
        Dim NoMes As Integer = DtFinal.Month

        Try

            DR = DAL._registroSpedM600(BDados, Contexto.CdPessoaUsuaria, NoAno, NoMes)
            ' If the query returns several rows the last one wins, and if it returns none all four
            ' totals stay at zero and the line is written with zeros.
            While DR.Read()
                VlDebitoOperacoesProprias = CDec(DR("VlDebitoOperacoesProprias"))
                VlCreditoUtilizadoNessePeriodo = CDec(DR("VlCreditoUtilizadoNessePeriodo"))
                VlCreditoDescontadoPeriodoAnterior = CDec(DR("VlCreditoDescontadoPeriodoAnterior"))
                VlContribuicaoRecolher = CDec(DR("VlARecolher"))
            End While

            If Not DR Is Nothing Then
                DR.Close()
            End If

            linha = String.Empty

            linha = linha & "|M600|"
            ' Under the non-cumulative option the first four value fields carry the queried
            ' totals. Under any other option each is written as a literal 0,00.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                linha = linha & Format(VlDebitoOperacoesProprias, "########0.00") & "|"
            Else
                linha = linha & "0,00|"
            End If
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                linha = linha & Format(VlCreditoUtilizadoNessePeriodo, "########0.00") & "|"
            Else
                linha = linha & "0,00|"
            End If

            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                linha = linha & Format(VlCreditoDescontadoPeriodoAnterior, "########0.00") & "|"
            Else
                linha = linha & "0,00|"
            End If

            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                linha = linha & Format(VlContribuicaoRecolher, "########0.00") & "|"
            Else
                linha = linha & "0,00|"
            End If
            linha = linha & "0,00|"
            linha = linha & "0,00|"

            Dim VlCofinsNaoCumulativo As Decimal

            ' The non-cumulative total is VlARecolher rounded to two places, for example 1234.567
            ' becomes 1234.57. Under any other option it is zero.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                VlCofinsNaoCumulativo = Math.Round(VlContribuicaoRecolher, 2)
            Else
                VlCofinsNaoCumulativo = 0
            End If
            linha = linha & Format(VlCofinsNaoCumulativo, "########0.00") & "|"

            ' Under the cumulative branch this field repeats the own-operations debit, so both
            ' regimes show their figure in a different column.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                linha = linha & "0,00|"
            Else
                linha = linha & Format(VlDebitoOperacoesProprias, "########0.00") & "|"
            End If
            linha = linha & "0,00|"
            linha = linha & "0,00|"

            Dim VlCofinsCumulativo As Decimal

            ' The cumulative total mirrors the non-cumulative one: it is the rounded
            ' own-operations debit, and zero under the non-cumulative option.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                VlCofinsCumulativo = 0
            Else
                VlCofinsCumulativo = Math.Round(VlDebitoOperacoesProprias, 2)
            End If

            linha = linha & Format(VlCofinsCumulativo, "########0.00") & "|"

            ' The last field is the grand total for the active regime, the same value placed in
            ' that regime's earlier column.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                linha = linha & Format(VlCofinsNaoCumulativo, "########0.00") & "|"
            Else
                linha = linha & Format(VlDebitoOperacoesProprias, "########0.00") & "|"
            End If


            ' These class-level counters are shared with the other block M builders and must rise
            ' once per appended line.
            QtLinhasBlocoM += 1
            QtRegistroM600 += 1

            ConteudoArquivoStringBuilder.AppendLine(linha)

            ' M605 is emitted only for periods starting after this date, and only when the active
            ' regime's total is positive. A zero or negative total yields no M605 line.
            If DtInicio > CDate("01/04/2014") Then
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    If VlCofinsNaoCumulativo > 0 Then
                        _geraRegistroM605(ConteudoArquivoStringBuilder, VlCofinsNaoCumulativo, NaoCumulativoLucroReal)
                    End If
                Else
                    If VlCofinsCumulativo > 0 Then
                        _geraRegistroM605(ConteudoArquivoStringBuilder, VlCofinsCumulativo, NaoCumulativoLucroReal)
                    End If

                End If
            End If
            ' M610 receives the M600 total so that its per-CST value can be aligned with it when
            ' the two differ by one cent.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                _geraRegistroM610(ConteudoArquivoStringBuilder, VlCofinsNaoCumulativo, DtInicio, DtFinal, NaoCumulativoLucroReal)
            Else
                _geraRegistroM610(ConteudoArquivoStringBuilder, VlCofinsCumulativo, DtInicio, DtFinal, NaoCumulativoLucroReal)
            End If

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM500; " & ex.Message)
        Finally
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Writes one M605 line with a regime code, the company's configured revenue code from
    ''' DsReceitaPadraoCofinsM605, and the amount passed by M600.
    ''' </summary>
    Private Sub _geraRegistroM605(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, VlContribuicaoRecolher As Decimal, NaoCumulativoLucroReal As Integer)
        Dim linha As String

        Try
            linha = String.Empty
            linha = linha & "|M605|"

            ' The second field is 08 under the non-cumulative option and 12 otherwise.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                linha = linha & "08|"
            Else
                linha = linha & "12|"
            End If
            linha = linha & Contexto.EmpresaUsuariaBO.DsReceitaPadraoCofinsM605 & "|"
            linha = linha & Format(VlContribuicaoRecolher, "########0.00") & "|"

            QtLinhasBlocoM += 1
            QtRegistroM605 += 1

            ConteudoArquivoStringBuilder.AppendLine(linha)

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro M605; " & ex.Message)

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the builder by comparing the period start with a fixed date. Later starts go to the
    ''' other builder, which receives the same arguments.
    ''' </summary>
    Private Sub _geraRegistroM610(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, VlContribuicaoRecolherM600 As Decimal, DtInicio As Date, DtFinal As Date, NaoCumulativoLucroReal As Integer)
        Try
            If DtInicio < CDate("01/01/2019") Then
                _geraRegistroM610Ate31122018(ConteudoArquivoStringBuilder, VlContribuicaoRecolherM600, DtInicio, DtFinal, NaoCumulativoLucroReal)
            Else
                _geraRegistroM610APartirDe01012019(ConteudoArquivoStringBuilder, VlContribuicaoRecolherM600, DtInicio, DtFinal, NaoCumulativoLucroReal)
            End If

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM610; " & ex.Message)

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Gathers M610 source rows from every company connection, groups them by CST and writes one
    ''' summed M610 line per CST.
    ''' </summary>
    Private Sub _geraRegistroM610Ate31122018(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, VlContribuicaoRecolherM600 As Decimal, DtInicio As Date, DtFinal As Date, NaoCumulativoLucroReal As Integer)
        Dim DR As Common.DbDataReader = Nothing
        Dim linha As String
        Dim DAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim ListRegistroM610CofinsVO As New List(Of RegistroM610CofinsVO)
        Dim VlContribuicaoRecolher As Decimal

        Try
            ' For each connection, _controlarConexaoFiliais repoints BDados and the connection is
            ' opened before querying that branch's rows by its own CdPessoaUsuaria. The reader is
            ' reused across iterations and closed after each branch.
            For Each ConexaoBO As Controlador.ConexaoBO In ListConexaoEmpresasBO
                _controlarConexaoFiliais(ConexaoBO, String.Empty)
                BDados.AbrirConexao()

                DR = DAL._registroSpedM610(BDados, ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal)
                While DR.Read()

                    Dim RegistroM610VO As New RegistroM610CofinsVO
                    With RegistroM610VO
                        ' Null columns become zero, so a row missing values still counts toward
                        ' its CST group without breaking the sums.
                        If Not DR("NoCstSaida") Is DBNull.Value Then
                            .NoCstSaida = CInt(DR("NoCstSaida"))
                        Else
                            .NoCstSaida = 0
                        End If
                        If Not DR("VlReceitaBruta") Is DBNull.Value Then
                            .VlReceitaBruta = CDec(DR("VlReceitaBruta"))
                        Else
                            .VlReceitaBruta = 0
                        End If
                        If Not DR("VlBaseCalculo") Is DBNull.Value Then
                            .VlBaseCalculo = CDec(DR("VlBaseCalculo"))
                        Else
                            .VlBaseCalculo = 0
                        End If
                        If Not DR("VlCofins") Is DBNull.Value Then
                            .VlCofins = CDec(DR("VlCofins"))
                        Else
                            .VlCofins = 0
                        End If
                    End With
                    ListRegistroM610CofinsVO.Add(RegistroM610VO)

                End While
                If Not DR Is Nothing Then
                    DR.Close()
                End If



            Next

            ' After the loop BDados is pointed back at the connection named by DsConexaoMatriz, so
            ' later queries run against the matrix and not the last branch.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            ' Rows from all branches are merged: for example, two rows with CST 1 and bases 100.00
            ' and 50.00 become one CST 1 group with base 150.00. Groups come out in ascending CST
            ' order.
            Dim ListM610AgrupadoCST = (From M610 In ListRegistroM610CofinsVO
                               Order By M610.NoCstSaida
                               Group M610 By M610.NoCstSaida
                                Into Group
                                            Select NoCstSaida,
                                                VlReceitaBruta = Group.Sum(Function(m) m.VlReceitaBruta),
                                                VlBaseCalculo = Group.Sum(Function(m) m.VlBaseCalculo),
                                                VlCofins = Group.Sum(Function(m) m.VlCofins)
                                                    ).ToList()

            For Each Itens In ListM610AgrupadoCST


                linha = String.Empty

                linha = linha & "|M610|"

                ' Under any other option every group is written with CST 51, so each distinct
                ' source CST still produces its own line carrying the same code.
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    linha = linha & Format(Itens.NoCstSaida, "00") & "|"
                Else
                    linha = linha & "51|"
                End If


                linha = linha & Format(Itens.VlReceitaBruta, "########0.00") & "|"


                ' CST 5 groups keep their gross revenue but report a zero base and, below, a zero
                ' contribution.
                If Itens.NoCstSaida = 5 Then 'Não possui escrituração para CST 5
                    linha = linha & Format(0, "########0.00") & "|"
                Else
                    linha = linha & Format(Itens.VlBaseCalculo, "########0.00") & "|"
                End If

                ' Only CST 1 shows the company rate from TxCofins. All other CSTs show 0.
                If Itens.NoCstSaida = 1 Then
                    linha = linha & Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|"
                Else
                    linha = linha & "0|"
                End If


                linha = linha & Format(0, "########0.00") & "|"

                linha = linha & "|"


                If Itens.NoCstSaida = 5 Then 'Não possui escrituração para CST 5
                    VlContribuicaoRecolher = 0
                Else
                    VlContribuicaoRecolher = Itens.VlCofins
                End If

                ' A one-cent gap against the M600 total is absorbed: a grouped 150.24 against an
                ' M600 value of 150.25 is written as 150.25. Larger gaps are left as they are.
                If Itens.NoCstSaida <> 5 AndAlso Math.Abs(VlContribuicaoRecolher - VlContribuicaoRecolherM600) = 0.01 Then
                    VlContribuicaoRecolher = VlContribuicaoRecolherM600
                End If

                linha = linha & Format(VlContribuicaoRecolher, "########0.00") & "|"

                linha = linha & Format(0, "########0.00") & "|"

                linha = linha & Format(0, "########0.00") & "|"

                linha = linha & Format(0, "########0.00") & "|"

                linha = linha & Format(0, "########0.00") & "|"

                ' The final total repeats the contribution, since the adjustment fields before it
                ' are always zero.
                linha = linha & Format(VlContribuicaoRecolher, "########0.00") & "|"


                If DtInicio >= CDate("01/01/2019") Then

                    linha = linha & Format(0, "########0.00") & "|" 'vl_desc_cofins_nc_util_mes

                    linha = linha & Format(0, "########0.00") & "|" 'vl_desc_cofins_nc_util_ant

                    linha = linha & Format(0, "########0.00") & "|" 'vl_desc_cofins_nc_util_prox_mes
                End If

                QtLinhasBlocoM += 1
                QtRegistroM610 += 1
                ConteudoArquivoStringBuilder.AppendLine(linha)


            Next

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM610A; " & ex.Message)
        Finally
            If Not DR Is Nothing Then
                DR.Close()
            End If
        End Try
    End Sub

#End Region

#End Region

End Class
