' Builds the COFINS Block M lines of a pipe-delimited fiscal text file, appending each line to the
' caller's StringBuilder. M400 lines are grouped by exit CST, and each is followed by its M410
' lines grouped by revenue nature. A single M500 credit line may be followed by M505 detail lines.
' The M400, M410 and M505 builders read every branch in ListConexaoEmpresasBO through the shared
' BDados connection, switched by _controlarConexaoFiliais, and reconnect to DsConexaoMatriz before
' writing. Every written line increments QtLinhasBlocoM and the counter for its own record.
Imports BriviLio.Valor.Controlador

Partial Public Class SpedCofinsBP

#Region "Atributos"

#End Region

#Region "Métodos"

#Region "Bloco M"

    ''' <summary>
    ''' Sums rows from all branch connections per exit CST and writes one M400 line per CST, each
    ''' immediately followed by its M410 children.
    ''' </summary>
    Private Sub _geraRegistroM400(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, ByVal DtInicio As DateTime, ByVal DtFinal As DateTime)

        Dim dr As Data.Common.DbDataReader = Nothing
        Dim dal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try

            Dim DsLinha As String
            Dim ListaM400 As New List(Of RegistroM400CofinsVO)

            ' Points BDados at each branch in turn so the same query collects that branch's rows
            ' into one shared list.
            For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                _controlarConexaoFiliais(ConexaoBO, String.Empty)
                BDados.AbrirConexao()
                dr = dal._registroSpedM400(BDados, ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal)

                While dr.Read
                    Dim RegistroM400Cofins As New RegistroM400CofinsVO
                    With RegistroM400Cofins
                        ' A null column becomes 0, so a row with no CST is grouped under CST 0.
                        If (dr("NoCstSaida") IsNot DBNull.Value) Then
                            .NoCstSaida = dr("NoCstSaida")
                        Else
                            .NoCstSaida = 0
                        End If
                        If (dr("VlTotal") IsNot DBNull.Value) Then
                            .VlTotal = dr("VlTotal")
                        Else
                            .VlTotal = 0
                        End If

                    End With
                    ListaM400.Add(RegistroM400Cofins)
                End While
                ' The reader is closed before the next iteration reopens BDados for another
                ' branch.
                If Not dr Is Nothing Then dr.Close()

            Next

            ' Restores the matrix connection after the branch loop, which leaves BDados pointing
            ' at the last branch.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            ' Merges branches by CST, e.g. rows (1, 100.00), (1, 50.00), (2, 30.00) become (1,
            ' 150.00) and (2, 30.00), ordered by CST.
            Dim ListaAgrupada = (From M400 As RegistroM400CofinsVO In ListaM400 Order By M400.NoCstSaida
                                 Group M400 By M400.NoCstSaida Into Group
                                 Select NoCstSaida, VlTotal = Group.Sum(Function(m) m.VlTotal)).ToList


            For Each M400 In ListaAgrupada
                ' CSTs 5 and 49 produce neither an M400 line nor any M410 lines.
                If M400.NoCstSaida <> 5 And M400.NoCstSaida <> 49 Then
                    DsLinha = String.Empty
                    DsLinha += "|M400|" '01 a 03
                    ' The "00" format pads to two digits, e.g. 1 becomes "01". The PadRight
                    ' changes nothing because the result is already at least two characters.
                    DsLinha += Format(Val(M400.NoCstSaida), "00").PadRight(2, "0"c) & "|" '04
                    ' This format has no thousands grouping and always shows two decimals, e.g.
                    ' 1234.5 becomes "1234.50". The decimal separator follows the current culture.
                    DsLinha += Format(M400.VlTotal, "########0.00") & "|" '06 VLTOTAL
                    DsLinha += Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilM400 & "|" '08
                    DsLinha += "|" '09

                    Me.QtLinhasBlocoM += 1
                    Me.QtRegistroM400 += 1

                    ConteudoArquivoStringBuilder.AppendLine(DsLinha)

                    ' Called only after this M400 line is appended, so the M410 lines for this CST
                    ' follow it directly in the file.
                    Me._geraRegistroM410(ConteudoArquivoStringBuilder, M400.NoCstSaida, DtInicio, DtFinal)
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM400; " & ex.Message)
        Finally
            ' Also closes the reader when an exception escapes the loop before the per-branch
            ' close.
            If Not dr Is Nothing Then dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Collects rows for a single exit CST across all branch connections, sums them per revenue
    ''' nature and writes M410 lines.
    ''' </summary>
    Private Sub _geraRegistroM410(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, ByVal NoCstSaida As Integer, ByVal DtInicio As DateTime, ByVal DtFinal As DateTime)

        Dim dr As Data.Common.DbDataReader = Nothing
        Dim dal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try

            Dim DsLinha As String
            Dim ListaM410 As New List(Of RegistroM410CofinsVO)

            For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                _controlarConexaoFiliais(ConexaoBO, String.Empty)
                BDados.AbrirConexao()
                ' The query is filtered by the CST passed in from the M400 loop.
                dr = dal._registroSpedM410(BDados, ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal, NoCstSaida)

                While dr.Read
                    Dim RegistroM410Cofins As New RegistroM410CofinsVO
                    With RegistroM410Cofins
                        If (dr("NoNaturezaReceita") IsNot DBNull.Value) Then
                            .NoNaturezaReceita = dr("NoNaturezaReceita")
                        Else
                            ' A null revenue nature is written as 000 and grouped with other
                            ' nulls.
                            .NoNaturezaReceita = 0
                        End If
                        If (dr("VlTotal") IsNot DBNull.Value) Then
                            .VlTotal = dr("VlTotal")
                        Else
                            .VlTotal = 0
                        End If

                    End With
                    ListaM410.Add(RegistroM410Cofins)
                End While
                If Not dr Is Nothing Then dr.Close()

            Next

            ' Ends on the matrix connection, which leaves BDados in the state the caller's loop
            ' had before the call.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            Dim ListaAgrupada = (From M410 As RegistroM410CofinsVO In ListaM410 Order By M410.NoNaturezaReceita
                                 Group M410 By M410.NoNaturezaReceita Into Group
                                 Select NoNaturezaReceita, VlTotal = Group.Sum(Function(m) m.VlTotal)).ToList

            For Each M410 In ListaAgrupada
                DsLinha = String.Empty
                DsLinha += "|M410|" '01 a 03
                ' Three-digit zero padding, e.g. 5 becomes "005".
                DsLinha += Format(M410.NoNaturezaReceita, "000") & "|" '04
                DsLinha += Format(M410.VlTotal, "########0.00") & "|" '06 VLTOTAL
                DsLinha += Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilM410 & "|" '08
                DsLinha += "|" ' 09

                Me.QtLinhasBlocoM += 1
                Me.QtRegistroM410 += 1

                ConteudoArquivoStringBuilder.AppendLine(DsLinha)
            Next

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM410; " & ex.Message)
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Reads credit totals with one query and writes a single M500 line, then its M505 details,
    ''' only when a positive base exists.
    ''' </summary>
    Private Sub _geraRegistroM500(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, ByVal DtInicio As DateTime, ByVal DtFinal As DateTime, ByVal NaoCumulativoLucroReal As Integer)

        Dim dr As Data.Common.DbDataReader = Nothing
        Dim dal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try

            Dim DsLinha As String
            Dim Ano As Integer = DtFinal.Year
            Dim Mes As Integer = DtFinal.Month
            Dim VlBCCreditoOperacoesPropriasComercializacao As Decimal
            Dim VlCreditoOperacoesPropriasComercializacao As Decimal
            Dim VlBCCreditoOperacoesPropriasDespesa As Decimal
            Dim VlCreditoOperacoesPropriasDespesa As Decimal
            Dim VlCreditoUtilizadoNessePeriodo As Decimal
            Dim VlCreditoPeriodoFuturo As Decimal


            ' Unlike the other builders, this queries only the connection BDados currently holds,
            ' for Contexto.CdPessoaUsuaria, without looping over branches.
            dr = dal._registroSpedM500(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            ' Each row overwrites the variables, so only the last row's values are used. With no
            ' rows they stay 0 and no M500 line is written.
            Do While dr.Read
                VlBCCreditoOperacoesPropriasComercializacao = dr("VlBCCreditoOperacoesPropriasComercializacao")
                VlCreditoOperacoesPropriasComercializacao = dr("VlCreditoOperacoesPropriasComercializacao")
                VlBCCreditoOperacoesPropriasDespesa = dr("VlBCCreditoOperacoesPropriasDespesa")
                VlCreditoOperacoesPropriasDespesa = dr("VlCreditoOperacoesPropriasDespesa")
                VlCreditoUtilizadoNessePeriodo = dr("VlCreditoUtilizadoNessePeriodo")
                VlCreditoPeriodoFuturo = dr("VlCreditoPeriodoFuturo")
            Loop

            If Not dr Is Nothing Then dr.Close()


            ' Either base being positive is enough to emit the record.
            If VlBCCreditoOperacoesPropriasComercializacao > 0 OrElse VlBCCreditoOperacoesPropriasDespesa > 0 Then
                DsLinha = String.Empty
                DsLinha += "|M500|"
                DsLinha += "101|" 'NoCstEntrada
                DsLinha += "0|"
                ' The base is the sum of both origins, e.g. 1000.00 + 200.00 gives "1200.00".
                DsLinha += Format(VlBCCreditoOperacoesPropriasComercializacao + VlBCCreditoOperacoesPropriasDespesa, "########0.00") & "|" 'VlBaseCalculo
                ' Rate taken from the company settings, e.g. 7.6 becomes "7.60".
                DsLinha += Format(Contexto.EmpresaUsuariaBO.TxCofins, "##0.00") & "|" 'Aliquota
                DsLinha += "|"
                DsLinha += "|"
                ' The combined credit fills both this field and the total field, while the three
                ' breakdown fields below are written as zero.
                DsLinha += Format(VlCreditoOperacoesPropriasComercializacao + VlCreditoOperacoesPropriasDespesa, "########0.00") & "|" 'VlCreditoOperacoesProprias
                DsLinha += Format(0, "########0.00") & "|" 'VlCreditoOperacoesPropriasComercializacao
                DsLinha += Format(0, "########0.00") & "|" 'VlCreditoOperacoesPropriasDespesa
                DsLinha += Format(0, "########0.00") & "|" 'VlCreditoOutrasOperacoes
                DsLinha += Format(VlCreditoOperacoesPropriasComercializacao + VlCreditoOperacoesPropriasDespesa, "########0.00") & "|" 'VlTotalCredito
                ' Writes 1 when less credit is used than was generated, e.g. total 500 and used
                ' 300 gives "1", while used 500 gives "0".
                If VlCreditoUtilizadoNessePeriodo < (VlCreditoOperacoesPropriasComercializacao + VlCreditoOperacoesPropriasDespesa) Then
                    DsLinha += "1|"
                Else
                    DsLinha += "0|" 'TipoCreditoRateio
                End If
                DsLinha += Format(VlCreditoUtilizadoNessePeriodo, "########0.00") & "|"
                DsLinha += Format(VlCreditoPeriodoFuturo, "########0.00") & "|"

                Me.QtLinhasBlocoM += 1
                Me.QtRegistroM500 += 1

                ConteudoArquivoStringBuilder.AppendLine(DsLinha)

                ' M505 lines are produced only inside this branch, so they always directly follow
                ' an M500 line.
                Me._geraRegistroM505(ConteudoArquivoStringBuilder, DtInicio, DtFinal, NaoCumulativoLucroReal)

            End If
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM500; " & ex.Message)

        Finally
            If Not dr Is Nothing Then dr.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Gathers credit bases from every branch, keeps positive ones and writes one M505 line per
    ''' credit nature and entry CST pair.
    ''' </summary>
    Private Sub _geraRegistroM505(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder, ByVal DtInicio As DateTime, ByVal DtFinal As DateTime, ByVal NaoCumulativoLucroReal As Integer)

        Dim dr As Data.Common.DbDataReader = Nothing
        Dim dal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try

            Dim DsLinha As String
            Dim ListaM505 As New List(Of RegistroM505CofinsVO)
            Dim Ano As Integer = DtFinal.Year
            Dim Mes As Integer = DtFinal.Month


            For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO
                _controlarConexaoFiliais(ConexaoBO, String.Empty)
                BDados.AbrirConexao()
                dr = dal._registroSpedM505(BDados, ConexaoBO.CdPessoaUsuaria, DtInicio, DtFinal)

                While dr.Read
                    Dim RegistroM505Cofins As New RegistroM505CofinsVO
                    With RegistroM505Cofins
                        If (dr("CdNaturezaCredito") IsNot DBNull.Value) Then
                            .CdNaturezaCredito = dr("CdNaturezaCredito")
                        Else
                            .CdNaturezaCredito = 0
                        End If
                        '''' 02 - NoCstEntrada
                        If (dr("NoCstEntrada") IsNot DBNull.Value) Then
                            .NoCstEntrada = dr("NoCstEntrada")
                        Else
                            .NoCstEntrada = 0
                        End If
                        '''' 07 VlBaseCalculo
                        If (dr("VlBaseCalculo") IsNot DBNull.Value) Then
                            .VlBaseCalculo = dr("VlBaseCalculo")
                        Else
                            .VlBaseCalculo = 0
                        End If
                    End With
                    ' Rows with a zero or negative base are dropped before grouping.
                    If RegistroM505Cofins.VlBaseCalculo > 0 Then
                        ListaM505.Add(RegistroM505Cofins)
                    End If
                End While
                If Not dr Is Nothing Then dr.Close()

            Next

            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)
            BDados.AbrirConexao()

            ' Groups by the pair, e.g. (3, 50, 100.00) and (3, 50, 40.00) merge into (3, 50,
            ' 140.00). The output is ordered by nature, then CST.
            Dim ListaAgrupada = (From M505 As RegistroM505CofinsVO In ListaM505 Where M505.VlBaseCalculo > 0 Order By M505.CdNaturezaCredito, M505.NoCstEntrada
                                 Group M505 By M505.CdNaturezaCredito, M505.NoCstEntrada Into Group
                                 Select CdNaturezaCredito, NoCstEntrada, VlBaseCalculo = Group.Sum(Function(m) m.VlBaseCalculo)).ToList

            For Each M505 In ListaAgrupada
                DsLinha = String.Empty
                DsLinha += "|M505|"
                ' Credit natures up to 18 are written with two digits, e.g. 7 becomes "07". Any
                ' higher code is written as "13".
                If M505.CdNaturezaCredito <= 18 Then
                    DsLinha += Format(M505.CdNaturezaCredito, "00") & "|"
                Else
                    DsLinha += "13|"
                End If
                DsLinha += Format(M505.NoCstEntrada, "00") & "|" 'NoCstEntrada
                DsLinha += Format(M505.VlBaseCalculo, "########0.00") & "|" 'VlBaseCalculo
                ' Under the NaoCumulativoLucroReal option the base goes into the
                ' differentiated-rate field below and this field stays empty. Otherwise the two
                ' fields are swapped.
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    DsLinha += "|"
                Else
                    DsLinha += Format(M505.VlBaseCalculo, "########0.00") & "|" 'VlBaseCalculoAa
                End If
                If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                    DsLinha += Format(M505.VlBaseCalculo, "########0.00") & "|" 'VL_BC_ALIQ_DIF
                Else
                    DsLinha += "|"
                End If

                ' The credit field repeats the summed base rather than applying a rate.
                DsLinha += Format(M505.VlBaseCalculo, "########0.00") & "|" 'VL_CRED
                DsLinha += "|" 'INF_COMP

                ' The credit type is fixed at 0 for every line.
                DsLinha += "0|" 'TIPO_CRED
                DsLinha += "|" 'COD_CONTA

                Me.QtLinhasBlocoM += 1
                Me.QtRegistroM505 += 1

                ConteudoArquivoStringBuilder.AppendLine(DsLinha)
            Next

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registrosM505; " & ex.Message)

        Finally
            If Not dr Is Nothing Then dr.Close()

        End Try

    End Sub

    Private Sub _geraRegistroM510(ByRef ConteudoArquivoStringBuilder As Text.StringBuilder)

    End Sub

#End Region

#End Region

End Class
