Imports System.Data.Common
Imports System.Text

Imports BriviLio.Valor.Controlador

Partial Public Class SpedCofinsBP

#Region "Propriedades da Classe"

#End Region

    ''' <summary>
    ''' Writes one M210 line per CST, in the layout for periods before 2019.
    ''' VlContribuicaoRecolherM200 is the amount due from the M200 record. NaoCumulativoLucroReal is
    ''' the tax option value that keeps the real CST in the line.
    ''' </summary>
    Private Sub _geraRegistroM210Ate31122018(
                                  ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  VlContribuicaoRecolherM200 As Decimal,
                                  DtInicio As Date,
                                  DtFinal As Date,
                                  NaoCumulativoLucroReal As Integer
                                 )
        Dim Linha As String
        Dim vlPis As Decimal
        Dim RghEntrada As DbDataReader = Nothing
        Dim DAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Dim RegistroM210CofinsLst As New List(Of RegistroM210CofinsVO)

        Try
            For Each _ConexaoBO In ListConexaoEmpresasBO
                _controlarConexaoFiliais(_ConexaoBO, String.Empty)
                ' BDados is reopened for every branch before that branch's M210 query runs. All
                ' branch rows are read before any line is written.
                BDados.AbrirConexao()

                RghEntrada = DAL._registroSpedM210(BDados, _ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal)
                While RghEntrada.Read

                    Dim RegistroM210Cofins As New RegistroM210CofinsVO
                    With RegistroM210Cofins
                        ' A null column is read as 0, so a row with missing values still adds
                        ' nothing to the totals. It still creates a CST 0 group when the CST
                        ' itself is null.
                        If Not IsDBNull(RghEntrada("NoCstSaida")) Then
                            .NoCstSaida = CType(RghEntrada("NoCstSaida"), Integer)
                        Else
                            .NoCstSaida = 0
                        End If
                        If Not IsDBNull(RghEntrada("VlReceitaBruta")) Then
                            .VlReceitaBruta = CType(RghEntrada("VlReceitaBruta"), Decimal)
                        Else
                            .VlReceitaBruta = 0
                        End If
                        If Not IsDBNull(RghEntrada("VlBaseCalculo")) Then
                            .VlBaseCalculo = CType(RghEntrada("VlBaseCalculo"), Decimal)
                        Else
                            .VlBaseCalculo = 0
                        End If
                        If Not IsDBNull(RghEntrada("VlPis")) Then
                            .VlPis = CType(RghEntrada("VlPis"), Decimal)
                        Else
                            .VlPis = 0
                        End If
                    End With
                    RegistroM210CofinsLst.Add(RegistroM210Cofins)
                End While
                ' Each branch's reader is closed before the loop moves to the next branch's
                ' connection.
                If Not RghEntrada Is Nothing Then
                    RghEntrada.Close()
                End If
            Next

            ' After the branch loop, BDados is pointed back at the head-office connection and
            ' reopened for the rest of the file.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            ' Rows from all branches are merged into one line per CST, in ascending CST order. For
            ' example, CST 1 with base 100.00 in one branch and 250.00 in another gives a single
            ' line with base 350.00. A null CST was read as 0 and is grouped under code 0.
            Dim RegistroM210GroupByCstLst = (From M210 In RegistroM210CofinsLst Order By M210.NoCstSaida Group By M210.NoCstSaida Into Group).
            Select(Function(e) New With {
                    Key e.NoCstSaida,
                    .VlReceitaBruta = e.Group.Sum(Function(m) m.VlReceitaBruta),
                    .VlBaseCalculo = e.Group.Sum(Function(m) m.VlBaseCalculo),
                    .VlPis = e.Group.Sum(Function(m) m.VlPis)
                }).ToList

            For Each RegistroM210Cofins In RegistroM210GroupByCstLst

                Linha = String.Empty
                Linha &= "|M210|"

                '** Qual é o código de incidência do PIS/PASEP, segundo a Tabela 4.3.3 ?
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    ' Under the non-cumulative Lucro Real option, the CST is written as two
                    ' digits, so 1 becomes "01". Every other company always gets "51".
                    Linha &= Format(RegistroM210Cofins.NoCstSaida, "00") & "|"
                Else
                    Linha &= "51|"
                End If
                '** Qual é o valor acumulado da receita bruta para apuração da Contribuição para o PIS/PASEP no mês, relativo ao Cst em questão?
                Linha &= Format(RegistroM210Cofins.VlReceitaBruta, "########0.00") & "|"
                '** Qual é o valor da base de cálculo da contribuição apurada no mês, decorrente da receita de vendas de produtos, sujeita à alíquota ad rem, referente ao CST 02, relativo ao CST 02, relativo ao CST 02?
                If RegistroM210Cofins.NoCstSaida = 5 Then
                    Linha &= Format(0, "########0.00") & "|"
                Else
                    Linha &= Format(RegistroM210Cofins.VlBaseCalculo, "########0.00") & "|"
                End If
                '** Qual é a alíquota básica da Contribuição para o PIS/PASEP, aplicável aos fatos geradores ocorridos no período em percentual?
                If RegistroM210Cofins.NoCstSaida = 1 Then
                    Linha &= Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|"
                Else
                    Linha &= "0|"
                End If
                '** Qual é a alíquota ad rem da Contribuição PIS/PASEP, referente ao CST 02, aplicável ao fato  gerador ocorrido no período?
                Linha &= Format(0, "########0.00") & "|"
                '** Qual é a quantidade de produto vendido?
                Linha &= "|"
                '** Qual é o valor da contribuição para o PIS/PASEP apurada no mês, relativa ao CST 01 , ou CST 49?
                If RegistroM210Cofins.NoCstSaida = 1 Then
                    vlPis = RegistroM210Cofins.VlPis
                Else
                    vlPis = 0
                End If
                ' Where this CST's amount differs from the M200 amount due by exactly one cent,
                ' the M200 amount is used, so the M210 line agrees with the summary record. For
                ' example, 1234.56 against 1234.57 becomes 1234.57. Any other difference is
                ' written unchanged.
                If RegistroM210Cofins.NoCstSaida = 1 AndAlso System.Convert.ToDouble(Math.Abs(vlPis - VlContribuicaoRecolherM200)) = 0.01 Then
                    vlPis = VlContribuicaoRecolherM200
                End If
                Linha &= Format(vlPis, "########0.00") & "|" 'VL_CONT_PER
                '** Qual é o valor da contribuição para o PIS/PASEP apurada no mês, decorrente da receita de vendas, relativa ao CST 02?
                Linha &= Format(0, "########0.00") & "|"
                '** Qual é o valor da contribuição para o PIS/PASEP retida na fonte em relação ao período?
                Linha &= Format(0, "########0.00") & "|"
                '** Qual é o valor do pis a recolher relativo ao PIS/PASEP apurado no mês?
                Linha &= Format(0, "########0.00") & "|"
                '** Qual é o valor de PIS/PASEP a recolher apurado na Demonstração de Resultados - Regime de Caixa - Escrituração Contábil Fiscal - ECF ?
                Linha &= Format(0, "########0.00") & "|"
                ' The final field repeats the contribution amount, including the one-cent
                ' adjustment.
                Linha &= Format(vlPis, "########0.00") & "|"

                ' Periods starting on or after 1 January 2019 get three more trailing zero fields.
                ' Earlier periods end after the repeated contribution amount.
                If Not DtInicio < "01/01/2019" Then
                    Linha &= Format(0, "########0.00") & "|" 'VL_CRED_DESC
                    Linha &= Format(0, "########0.00") & "|" 'VL_AJUS_ACRES_BC_COFINS
                    Linha &= Format(0, "########0.00") & "|" 'VL_AJUS_RECUO_BC_COFINS
                End If
                ' Each line raises both the block M total and the M210 count. These must stay
                ' equal to the number of lines appended.
                QtLinhasBlocoM += 1
                QtRegistroM210 += 1
                ConteudoArquivoStringBuilder.AppendLine(Linha)

            Next

        Catch ex As Exception
            ' Any failure is rethrown as a new exception that keeps only the original message
            ' text.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros M210A; " & ex.Message)
        Finally
            ' Closes the reader when an exception stops a branch part-way through reading.
            If Not RghEntrada Is Nothing Then
                RghEntrada.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes one M210 line per CST, in the layout used from 2019. It adds the gross revenue field
    ''' and maps CST 5 to code 31.
    ''' </summary>
    Private Sub _geraRegistroM210APartirDe01012019(
                                  ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  VlContribuicaoRecolherM200 As Decimal,
                                  DtInicio As Date,
                                  DtFinal As Date,
                                  NaoCumulativoLucroReal As Integer
                                 )
        Dim Linha As String
        Dim vlPis As Decimal
        Dim RghEntrada As DbDataReader = Nothing
        Dim DAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Dim RegistroM210CofinsLst As New List(Of RegistroM210CofinsVO)

        Try

            For Each _ConexaoBO In ListConexaoEmpresasBO
                _controlarConexaoFiliais(_ConexaoBO, String.Empty)
                BDados.AbrirConexao()

                RghEntrada = DAL._registroSpedM210(BDados, _ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal)
                While RghEntrada.Read
                    Dim RegistroM210Cofins As New RegistroM210CofinsVO
                    With RegistroM210Cofins
                        If Not IsDBNull(RghEntrada("NoCstSaida")) Then
                            .NoCstSaida = CType(RghEntrada("NoCstSaida"), Integer)
                        Else
                            .NoCstSaida = 0
                        End If
                        If Not IsDBNull(RghEntrada("VlReceitaBruta")) Then
                            .VlReceitaBruta = CType(RghEntrada("VlReceitaBruta"), Decimal)
                        Else
                            .VlReceitaBruta = 0
                        End If
                        If Not IsDBNull(RghEntrada("VlBaseCalculo")) Then
                            .VlBaseCalculo = CType(RghEntrada("VlBaseCalculo"), Decimal)
                        Else
                            .VlBaseCalculo = 0
                        End If
                        If Not IsDBNull(RghEntrada("VlPis")) Then
                            .VlPis = CType(RghEntrada("VlPis"), Decimal)
                        Else
                            .VlPis = 0
                        End If
                    End With
                    RegistroM210CofinsLst.Add(RegistroM210Cofins)
                End While
                If Not RghEntrada Is Nothing Then
                    RghEntrada.Close()
                End If
            Next

            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            Dim RegistroM210GroupByCstLst = (From M210 In RegistroM210CofinsLst Order By M210.NoCstSaida Group By M210.NoCstSaida Into Group).
            Select(Function(e) New With {
                    Key e.NoCstSaida,
                    .VlReceitaBruta = e.Group.Sum(Function(m) m.VlReceitaBruta),
                    .VlBaseCalculo = e.Group.Sum(Function(m) m.VlBaseCalculo),
                    .VlPis = e.Group.Sum(Function(m) m.VlPis)
                }).ToList

            For Each RegistroM210Cofins In RegistroM210GroupByCstLst
                Linha = String.Empty
                Linha &= "|M210|"

                '** Qual é o código de incidência do PIS/PASEP, segundo a Tabela 4.3.3
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    ' In the 2019 layout, CST 5 is always written as code 31, whatever the
                    ' company's tax option. Every other CST follows the option.
                    If RegistroM210Cofins.NoCstSaida = 5 Then
                        Linha &= "31|"
                    Else
                        Linha &= Format(RegistroM210Cofins.NoCstSaida, "00") & "|"
                    End If
                Else
                    If RegistroM210Cofins.NoCstSaida = 5 Then
                        Linha &= "31|"
                    Else
                        Linha &= "51|"
                    End If
                End If

                '** Qual é a soma das parcelas compostas por receita bruta para cálculo da contribuição para o
                '** PIS/PASEP no regime não cumulativo e/ou cumulativo relativo ao código de incidência?
                Linha &= Format(RegistroM210Cofins.VlReceitaBruta, "########0.00") & "|" 'VL_REC_BRT
                '** Qual é o valor acumulado da base de cálculo para apuração da Contribuição para o PIS/PASEP no mês?
                If RegistroM210Cofins.NoCstSaida = 5 Then
                    Linha &= Format(0, "########0.00") & "|"
                Else
                    Linha &= Format(RegistroM210Cofins.VlBaseCalculo, "########0.00") & "|" 'VL_BC_CONT
                End If
                '** Qual é a alíquota de Contribuição para o PIS-PASEP?
                Linha &= Format(0, "########0.00") & "|" 'ALIQ_PIS
                '** Qual é a quantidade de produto vendido?
                Linha &= Format(0, "########0.00") & "|" 'QUANT_BC_PIS
                '** Qual é o valor da contribuição para o PIS/PASEP, apurado no mês, relativo ao valor contábil?
                Linha &= Format(RegistroM210Cofins.VlBaseCalculo, "########0.00") & "|" 'VL_BC_CONT
                '** Qual é a alíquota ad rem da Contribuição PIS/PASEP aplicável ao fato gerador ocorrido no período?
                If RegistroM210Cofins.NoCstSaida = 1 Then
                    Linha &= Format(Contexto.EmpresaUsuariaBO.TxPis, "##0.00") & "|" 'ALIQ_PIS_QUANT
                ElseIf RegistroM210Cofins.NoCstSaida = 5 Then
                    ' Written as literal text with a comma separator, not through Format. It does
                    ' not follow the current culture.
                    Linha &= "0,65|" 'ALIQ_PIS_QUANT
                Else
                    Linha &= "0|" 'ALIQ_PIS_QUANT
                End If

                '** Qual é a quantidade de produto
                Linha &= Format(0, "########0.00") & "|" 'QUANT_BC_PIS_TOT
                '** Qual é o valor da contribuição para o PIS/PASEP, apurado no mês?
                Linha &= "|" 'VL_CONT_APUR_DIFER_ANT
                If RegistroM210Cofins.NoCstSaida = 1 Then
                    vlPis = RegistroM210Cofins.VlPis
                Else
                    vlPis = 0
                End If
                ' The same one-cent rule as the pre-2019 layout: a difference of exactly 0.01 from
                ' the M200 amount is replaced by the M200 amount.
                If RegistroM210Cofins.NoCstSaida = 1 AndAlso System.Convert.ToDouble(Math.Abs(vlPis - VlContribuicaoRecolherM200)) = 0.01 Then
                    vlPis = VlContribuicaoRecolherM200
                End If
                Linha &= Format(vlPis, "########0.00") & "|" 'VL_CONT_PER
                '** Qual é o valor da contribuição para o PIS/PASEP, apurada no mês relativa às operações próprias com o CST 02,
                '** operações em conta alheia com CST 09, vendas de produtos monofásicos sujeitos à alíquota ad rem com o CST 04 e
                '** demais ajustes com vendas com o CST 49?
                Linha &= Format(0, "########0.00") & "|" 'VL_CONT_DIFER
                '** Qual é o valor de PIS/PASEP retido na fonte?
                Linha &= Format(0, "########0.00") & "|" 'VL_CONT_DIFER_ANT
                '** Qual é o valor de PIS/PASEP, a recolher, relativo ao mês de competência?
                Linha &= Format(0, "########0.00") & "|"
                Linha &= Format(0, "########0.00") & "|"
                '** Qual é o valor de PIS/PASEP apurado a partir da Demonstração de Resultados no regime de caixa?
                Linha &= Format(vlPis, "########0.00") & "|" 'VL_CONT_PER
                QtLinhasBlocoM += 1
                QtRegistroM210 += 1
                ConteudoArquivoStringBuilder.AppendLine(Linha)

            Next
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM210B; " & ex.Message)
        Finally
            If Not RghEntrada Is Nothing Then
                RghEntrada.Close()
            End If
        End Try

    End Sub

    Private Sub _geraRegistroM211(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistroM220(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistroM230(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistroM300(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistroM350(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

End Class
