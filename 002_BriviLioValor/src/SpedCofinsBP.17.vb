' Writes pipe-delimited M610, M800, M810, M990 and 1001 lines into a shared StringBuilder. The
' M610, M800 and M810 generators follow one pattern: for each entry in ListConexaoEmpresasBO they
' switch the connection with _controlarConexaoFiliais, open BDados and collect one VO per DAL row.
' They then restore the matrix connection, group the rows by a key with summed values, and append
' one line per group. Every appended line increments QtLinhasBlocoM or QtLinhasBloco1 plus a
' per-record counter, and M990 prints QtLinhasBlocoM, so it must run after every other M line.
' M800 calls M810 once per line it writes, so each group of M810 lines follows its M800 line.
Imports System.Data.Common
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum


Partial Public Class SpedCofinsBP


    ''' <summary>
    ''' Builds one M610 line per distinct NoCstSaida, summed across the matrix and all companies in
    ''' ListConexaoEmpresasBO. VlContribuicaoRecolherM600 is used only to absorb a one-cent rounding
    ''' gap in the CST 1 contribution value. NaoCumulativoLucroReal is compared with the matrix tax
    ''' option to choose how the CST field is written.
    ''' </summary>
    Private Sub _geraRegistroM610APartirDe01012019(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal VlContribuicaoRecolherM600 As Decimal,
                              ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal NaoCumulativoLucroReal As Integer)

        Dim LinhaComSeparador As String, ISpedCofinsDAL As ISpedCofinsDAL, DataReader As DbDataReader

        ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim ListaM610SaidaMatriz As New List(Of RegistroM610CofinsVO)

        Dim VlM610 As Decimal

        Try
            'dados da Matriz e Filiais
            For Each EmpresaBO As ConexaoBO In ListConexaoEmpresasBO
                'configurando o objeto Contexto.EmpresaUsuariaBO
                _controlarConexaoFiliais(EmpresaBO, String.Empty)

                ' The connection must be opened after _controlarConexaoFiliais has switched
                ' BDados, so that the query runs against this company's database.
                BDados.AbrirConexao()
                DataReader = ISpedCofinsDAL._registroSpedM610(BDados, EmpresaBO.CdPessoaUsuaria, DtInicio, DtFinal)

                Do While DataReader.Read
                    Dim objRegistroM610SaidaVO As New RegistroM610CofinsVO()
                    With objRegistroM610SaidaVO

                        ' Columns are read by position: 0 is the CST, 1 the gross revenue, 2 the
                        ' base and 3 the contribution. The DAL query must keep that order. A NULL
                        ' in any column becomes 0.
                        If Not DataReader(0) Is DBNull.Value Then
                            .NoCstSaida = DataReader(0)
                        Else
                            .NoCstSaida = 0
                        End If

                        If Not DataReader(1) Is DBNull.Value Then
                            .VlReceitaBruta = DataReader(1)
                        Else
                            .VlReceitaBruta = 0
                        End If

                        If Not DataReader(2) Is DBNull.Value Then
                            .VlBaseCalculo = DataReader(2)
                        Else
                            .VlBaseCalculo = 0
                        End If

                        If Not DataReader(3) Is DBNull.Value Then
                            .VlCofins = DataReader(3)
                        Else
                            .VlCofins = 0
                        End If


                    End With


                    ListaM610SaidaMatriz.Add(objRegistroM610SaidaVO)
                Loop

                ' Each reader is closed before the next company's connection is set up.
                If Not DataReader Is Nothing Then DataReader.Close()
            Next

            ' This restores the matrix connection and context, so later reads of
            ' Contexto.EmpresaUsuariaBO (tax option, TxCofins) use the matrix's values and not
            ' those of the last company in the loop.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            ' Rows are grouped across all companies into one entry per CST, and lines come out in
            ' ascending CST order. Example: company A has CST 1 with revenue 100, and company B
            ' has CST 1 with 50 and CST 6 with 30. This gives two groups, (1, 150) and (6, 30).
            Dim groupBy = From e In ListaM610SaidaMatriz
                          Order By e.NoCstSaida
                          Group e By e.NoCstSaida Into Group Select NoCstSaida, VlReceitaBruta = Group.Sum(Function(m) m.VlReceitaBruta), VlBaseCalculo = Group.Sum(Function(m) m.VlBaseCalculo), VlCofins = Group.Sum(Function(m) m.VlCofins)

            Dim ListaM610SaidaSumarizada = groupBy.ToList()

            For Each objRegistroM610SaidaVO In ListaM610SaidaSumarizada
                LinhaComSeparador = String.Empty

                LinhaComSeparador &= "|M610|"

                ' Under the NaoCumulativoLucroReal option, the CST is written as two digits (6
                ' gives "06"). Under any other option, every CST except 5 is written as "51". CST
                ' 5 becomes "31" in both cases.
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    If objRegistroM610SaidaVO.NoCstSaida = 5 Then
                        LinhaComSeparador &= "31|"
                    Else
                        LinhaComSeparador &= Format(objRegistroM610SaidaVO.NoCstSaida, "00") & "|"
                    End If
                Else
                    If objRegistroM610SaidaVO.NoCstSaida = 5 Then
                        LinhaComSeparador &= "31|"
                    Else
                        LinhaComSeparador &= "51|"
                    End If
                End If

                LinhaComSeparador &= Format(objRegistroM610SaidaVO.VlReceitaBruta, "########0.00") & "|"

                ' For CST 5 the revenue is still written, but both base fields are forced to 0.00.
                If objRegistroM610SaidaVO.NoCstSaida = 5 Then
                    LinhaComSeparador &= Format(0, "########0.00") & "|"
                Else
                    LinhaComSeparador &= Format(objRegistroM610SaidaVO.VlBaseCalculo, "########0.00") & "|"
                End If

                LinhaComSeparador &= "0|"
                LinhaComSeparador &= "0|"

                If objRegistroM610SaidaVO.NoCstSaida = 5 Then
                    LinhaComSeparador &= Format(0, "########0.00") & "|"
                Else
                    LinhaComSeparador &= Format(objRegistroM610SaidaVO.VlBaseCalculo, "########0.00") & "|"
                End If

                ' The rate field uses the matrix TxCofins for CST 1 (7.6 prints as "7.60"), the
                ' literal 3 for CST 5, and 0 for any other CST.
                If objRegistroM610SaidaVO.NoCstSaida = 1 Then
                    LinhaComSeparador &= Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|"
                ElseIf objRegistroM610SaidaVO.NoCstSaida = 5 Then
                    LinhaComSeparador &= "3|"
                Else
                    LinhaComSeparador &= "0|"
                End If

                LinhaComSeparador &= Format(0, "########0.00") & "|"

                ' This appends an empty field.
                LinhaComSeparador &= "|"

                ' Only CST 1 carries a contribution value. It is rounded by formatting to two
                ' decimals and converting back, so 150.004 becomes 150.00.
                If objRegistroM610SaidaVO.NoCstSaida = 1 Then
                    VlM610 = CDec(Format(objRegistroM610SaidaVO.VlCofins, "########0.00"))
                Else
                    VlM610 = 0
                End If

                ' If the rounded CST 1 value differs from the M600 total by exactly one cent, the
                ' M600 total is used instead. Example: 150.00 against 150.01 gives 150.01. A gap
                ' of two cents or more leaves the value unchanged.
                If objRegistroM610SaidaVO.NoCstSaida = 1 AndAlso Math.Abs(VlM610 - VlContribuicaoRecolherM600) = 0.01 Then
                    VlM610 = VlContribuicaoRecolherM600
                End If

                ' VlM610 is written here and again in the last field, with four zero fields
                ' between the two.
                LinhaComSeparador &= Format(VlM610, "########0.00") & "|"

                LinhaComSeparador &= Format(0, "########0.00") & "|"
                LinhaComSeparador &= Format(0, "########0.00") & "|"
                LinhaComSeparador &= Format(0, "########0.00") & "|"
                LinhaComSeparador &= Format(0, "########0.00") & "|"
                LinhaComSeparador &= Format(VlM610, "########0.00") & "|"

                ' M990 later writes QtLinhasBlocoM as the block's line count.
                QtLinhasBlocoM += 1

                QtRegistroM610 += 1

                ConteudoArquivoStringBuilder.AppendLine(LinhaComSeparador)

            Next

        Catch Excpt As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM610B; " & Excpt.Message)
        Finally
            ' This closes the current reader if an exception left it open partway through a
            ' company's loop.
            If Not DataReader Is Nothing Then DataReader.Close()
        End Try
    End Sub


    Private Sub _geraRegistroM611(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    Private Sub _geraRegistroM620(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    Private Sub _geraRegistroM630(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    Private Sub _geraRegistroM700(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    Private Sub _geraRegistroM750(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

    End Sub

    ''' <summary>
    ''' Builds one M800 line per distinct NoCstSaida, summed across all companies. Right after each
    ''' line it emits that CST's M810 detail lines. Columns here are read by name, not by position.
    ''' </summary>
    Private Sub _geraRegistroM800(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date)

        Dim LinhaComSeparador As String, ISpedCofinsDAL As ISpedCofinsDAL, DataReader As DbDataReader

        ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim ListaM800SaidaMatriz As New List(Of RegistroM800CofinsVO)

        Try

            'dados da Matriz e Filiais
            For Each EmpresaBO As ConexaoBO In ListConexaoEmpresasBO
                'configurando o objeto Contexto.EmpresaUsuariaBO
                _controlarConexaoFiliais(EmpresaBO, String.Empty)

                BDados.AbrirConexao()
                DataReader = ISpedCofinsDAL._registroSpedM800(BDados, EmpresaBO.CdPessoaUsuaria, DtInicio, DtFinal)

                Do While DataReader.Read
                    Dim objRegistroM800SaidaVO As New RegistroM800CofinsVO()
                    With objRegistroM800SaidaVO

                        If Not DataReader("NoCstSaida") Is DBNull.Value Then
                            .NoCstSaida = DataReader("NoCstSaida")
                        Else
                            .NoCstSaida = 0
                        End If

                        If Not DataReader("VlTotal") Is DBNull.Value Then
                            .VlTotal = DataReader("VlTotal")
                        Else
                            .VlTotal = 0
                        End If

                    End With

                    ListaM800SaidaMatriz.Add(objRegistroM800SaidaVO)
                Loop

                If Not DataReader Is Nothing Then DataReader.Close()
            Next

            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            Dim groupBy = From M800 In ListaM800SaidaMatriz
                          Order By M800.NoCstSaida
                          Group M800 By M800.NoCstSaida Into Group Select NoCstSaida, VlTotal = Group.Sum(Function(m) m.VlTotal)

            Dim ListaM800SaidaSumarizada = groupBy.ToList()

            For Each objRegistroM800SaidaVO In ListaM800SaidaSumarizada
                ' CST 5 and 49 are still summed, but they produce neither M800 nor M810 lines.
                If objRegistroM800SaidaVO.NoCstSaida <> 5 And objRegistroM800SaidaVO.NoCstSaida <> 49 Then
                    LinhaComSeparador = String.Empty

                    LinhaComSeparador &= "|M800|"

                    ' A CST of 6 is written as "06".
                    LinhaComSeparador &= Format(Val(objRegistroM800SaidaVO.NoCstSaida), "00").PadRight(2, "0"c) & "|"

                    LinhaComSeparador &= Format(objRegistroM800SaidaVO.VlTotal, "########0.00") & "|"

                    ' Every M800 line uses the same account identification from the SPED
                    ' parameters.
                    LinhaComSeparador &= Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilM800 & "|"

                    LinhaComSeparador &= "|"

                    QtLinhasBlocoM += 1

                    QtRegistroM800 += 1

                    ConteudoArquivoStringBuilder.AppendLine(LinhaComSeparador)

                    ' This is called after the M800 line has been appended, so the detail lines
                    ' follow their parent. M810 re-queries every company for this CST and finishes
                    ' by restoring the matrix connection, so the loop continues in the matrix
                    ' context.
                    _geraRegistroM810(ConteudoArquivoStringBuilder, CInt(objRegistroM800SaidaVO.NoCstSaida), DtInicio, DtFinal)

                End If
            Next

        Catch Excpt As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros M800; " & Excpt.Message)
        Finally
            If Not DataReader Is Nothing Then DataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Queries every company for the given CST, groups the rows by NoNaturezaReceita with summed
    ''' totals, and appends one M810 line per nature code in ascending order. Column 0 is the nature
    ''' code and column 1 the value, and NULLs become 0.
    ''' </summary>
    Private Sub _geraRegistroM810(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal NoCstSaida As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim LinhaComSeparador As String, ISpedCofinsDAL As ISpedCofinsDAL, DataReader As DbDataReader

        ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim ListaM810SaidaMatriz As New List(Of RegistroM810CofinsVO)

        Try

            'dados da Matriz e Filiais
            For Each EmpresaBO As ConexaoBO In ListConexaoEmpresasBO
                'configurando o objeto Contexto.EmpresaUsuariaBO
                _controlarConexaoFiliais(EmpresaBO, String.Empty)

                ' Opening must follow the connection switch, as in the M610 and M800 generators.
                BDados.AbrirConexao()
                DataReader = ISpedCofinsDAL._registroSpedM810(BDados, EmpresaBO.CdPessoaUsuaria, DtInicio, DtFinal, NoCstSaida)

                Do While DataReader.Read
                    Dim objRegistroM810SaidaVO As New RegistroM810CofinsVO()
                    With objRegistroM810SaidaVO

                        If Not DataReader(0) Is DBNull.Value Then
                            .NoNaturezaReceita = DataReader(0)
                        Else
                            .NoNaturezaReceita = 0
                        End If

                        If Not DataReader(1) Is DBNull.Value Then
                            .VlTotal = DataReader(1)
                        Else
                            .VlTotal = 0
                        End If

                    End With

                    ListaM810SaidaMatriz.Add(objRegistroM810SaidaVO)
                Loop

                If Not DataReader Is Nothing Then DataReader.Close()
            Next

            ' The matrix connection is restored here so the calling M800 loop continues with the
            ' matrix context.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            Dim groupBy = From e In ListaM810SaidaMatriz
                          Order By e.NoNaturezaReceita
                          Group e By e.NoNaturezaReceita Into Group Select NoNaturezaReceita, VlTotal = Group.Sum(Function(m) m.VlTotal)

            Dim ListaM810SaidaSumarizada = groupBy.ToList()

            For Each objRegistroM810SaidaVO In ListaM810SaidaSumarizada
                LinhaComSeparador = String.Empty

                LinhaComSeparador &= "|M810|"

                ' The nature code is padded to three digits, so 7 prints as "007".
                LinhaComSeparador &= Format(objRegistroM810SaidaVO.NoNaturezaReceita, "000") & "|"

                LinhaComSeparador &= Format(objRegistroM810SaidaVO.VlTotal, "########0.00") & "|"

                ' The account identification comes from the parameters and is the same for every
                ' M810 line.
                LinhaComSeparador &= Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilM810 & "|"

                LinhaComSeparador &= "|"

                QtLinhasBlocoM += 1

                QtRegistroM810 += 1

                ConteudoArquivoStringBuilder.AppendLine(LinhaComSeparador)
            Next
        Catch Excpt As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros M810; " & Excpt.Message)
        Finally
            If Not DataReader Is Nothing Then DataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the closing line of block M. It must be called after every other M generator, because
    ''' it prints the running QtLinhasBlocoM.
    ''' </summary>
    Private Sub _geraRegistroM990(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

        Dim LinhaSeparada As String = String.Empty

        Try

            ' The counter is incremented before it is written, so the total includes this M990
            ' line. If 12 M lines came before, it writes 13.
            QtLinhasBlocoM += 1

            QtRegistroM990 += 1

            LinhaSeparada &= "|M990|"
            'QtLinhas: Campo 02 - Quantidade total de linhas do Bloco M
            LinhaSeparada = LinhaSeparada & QtLinhasBlocoM & "|"

            ConteudoArquivoStringBuilder.AppendLine(LinhaSeparada)
        Catch Excpt As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros M990; " & Excpt.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the 1001 line. Its flag field is "0" when _ExisteRegistrosBloco1 reports block 1 data
    ''' for the period under the CumulativoLucroPresumido option, and "1" otherwise.
    ''' </summary>
    Private Sub _geraRegistro1001(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal CumulativoLucroPresumido As Integer)
        Dim LinhaSeparada As String = String.Empty


        Try

            LinhaSeparada = String.Empty
            LinhaSeparada &= "|1001|"

            ' The period and tax option are passed through unchanged, so the flag reflects the
            ' same dates as the rest of the file.
            If _ExisteRegistrosBloco1(DtInicio, DtFinal, CumulativoLucroPresumido) Then
                LinhaSeparada = LinhaSeparada & "0|"
            Else
                LinhaSeparada = LinhaSeparada & "1|"
            End If

            ' The 1001 line counts toward the block 1 line total in QtLinhasBloco1, not toward
            ' block M.
            QtLinhasBloco1 += 1

            QtRegistro1001 += 1

            ConteudoArquivoStringBuilder.AppendLine(LinhaSeparada)
        Catch Excpt As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 1001; " & Excpt.Message)
        Finally

        End Try


    End Sub
End Class
