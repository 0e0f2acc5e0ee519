' Supports an outgoing-invoice business object with four kinds of work: working out billing and
' due dates, assembling the observation text used as additional information, thin calls into
' data-access objects, and mapping internal enumerations to the XML payment and card-brand codes.
' Each data call gets a DAL from FabricaDeDados and passes the shared BDados together with the
' object's own CdPessoaUsuaria, CdTipoNF or NoNota, so those properties must be set before
' calling. Observation text flows from _obterInformacaoAdicionarl into _obterObservacoes, which
' can append coupon lists built by _obterRelacaoDeCupons or _obterRelacaoDeCuponsXML.
Imports BriviLio.Valor.Comum.Excecao
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.FabricaDeDados
Imports BriviLio.Valor.DFe
Imports BriviLio.ValorNFe.XML
Imports BriviLio.ValorNFe
Imports System.Transactions
Imports BriviLio.ValorCTe
Imports BriviLio.Valor.Controlador
Partial Public Class NotaSaidaBO

    ''' <summary>
    ''' Sets the billing and due dates from the customer's payment condition. NoTipoFaturamento 2
    ''' matches the day of the month of dtEmissao against five ranges (QtDeN to QtAN). Type 1
    ''' matches Weekday the same way. Type 3 ignores the ranges and counts QtDiasPrazo from today.
    ''' Any other type leaves DtFaturamento and DtVencimento unchanged.
    ''' </summary>
    Friend Sub _verificarFaturamentoEVencimento()
        Dim ClienteBO As New ClienteBO(BDados) With {.CdPessoaUsuaria = Me.CdPessoaUsuaria, .CdCliente = Me.CdPessoa}
        ClienteBO._consultar()

        ' CdPag is only known after ClienteBO._consultar has loaded the customer for CdPessoa, so
        ' this lookup must come second.
        Dim ConPag As New ConPagBO(BDados) With {.CdPessoaUsuaria = Me.CdPessoaUsuaria, .CdConPag = ClienteBO.CdPag}
        ConPag._consultar()

        If ConPag.NoTipoFaturamento = 2 Then

            ' Ranges are tried from 5 down to 1 and the first match wins, so overlapping ranges go
            ' to the higher-numbered set. Example: emission on day 12 with set 1 = 1–10 and set 2
            ' = 11–20 passes QtA2, QtFechamento2 and QtPagamento2 with mode "D". If no range holds
            ' the day, no call is made.
            If Day(dtEmissao) >= ConPag.QtDe5 And Day(Date.Parse(dtEmissao)) <= ConPag.QtA5 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA5, ConPag.QtFechamento5, "D", ConPag.QtPagamento5, ConPag.NoTipoFaturamento)

            ElseIf Day(dtEmissao) >= ConPag.QtDe4 And Day(dtEmissao) <= ConPag.QtA4 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA4, ConPag.QtFechamento4, "D", ConPag.QtPagamento4, ConPag.NoTipoFaturamento)

            ElseIf Day(dtEmissao) >= ConPag.QtDe3 And Day(dtEmissao) <= ConPag.QtA3 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA3, ConPag.QtFechamento3, "D", ConPag.QtPagamento3, ConPag.NoTipoFaturamento)

            ElseIf Day(dtEmissao) >= ConPag.QtDe2 And Day(dtEmissao) <= ConPag.QtA2 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA2, ConPag.QtFechamento2, "D", ConPag.QtPagamento2, ConPag.NoTipoFaturamento)

            ElseIf Day(dtEmissao) >= ConPag.QtDe1 And Day(dtEmissao) <= ConPag.QtA1 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA1, ConPag.QtFechamento1, "D", ConPag.QtPagamento1, ConPag.NoTipoFaturamento)

            End If
        ElseIf ConPag.NoTipoFaturamento = 1 Then

            ' Weekday uses VB's default week start, so it returns 1 for Sunday through 7 for
            ' Saturday; the range values for this type must use that scale. The mode passed is "S"
            ' instead of "D".
            If Weekday(dtEmissao) >= ConPag.QtDe5 And Weekday(dtEmissao) <= ConPag.QtA5 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA5, ConPag.QtFechamento5, "S", ConPag.QtPagamento5, ConPag.NoTipoFaturamento)

            ElseIf Weekday(dtEmissao) >= ConPag.QtDe4 And Weekday(dtEmissao) <= ConPag.QtA4 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA4, ConPag.QtFechamento4, "S", ConPag.QtPagamento4, ConPag.NoTipoFaturamento)

            ElseIf Weekday(dtEmissao) >= ConPag.QtDe3 And Weekday(dtEmissao) <= ConPag.QtA3 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA3, ConPag.QtFechamento3, "S", ConPag.QtPagamento3, ConPag.NoTipoFaturamento)

            ElseIf Weekday(dtEmissao) >= ConPag.QtDe2 And Weekday(dtEmissao) <= ConPag.QtA2 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA2, ConPag.QtFechamento2, "S", ConPag.QtPagamento2, ConPag.NoTipoFaturamento)

            ElseIf Weekday(dtEmissao) >= ConPag.QtDe1 And Weekday(dtEmissao) <= ConPag.QtA1 Then
                _encontrarDataFaturamentoEVencimento(Date.Parse(dtEmissao), ConPag.QtA1, ConPag.QtFechamento1, "S", ConPag.QtPagamento1, ConPag.NoTipoFaturamento)

            End If
        ElseIf ConPag.NoTipoFaturamento = 3 Then
            ' The billing date is always one day before the due date. Example: QtDiasPrazo 30
            ' gives today+29 and today+30. Both dates count from the current date, not from
            ' dtEmissao.
            DtFaturamento = Date.Parse(Now.Date.AddDays(ConPag.QtDiasPrazo - 1))
            DtVencimento = Date.Parse(Now.Date.AddDays(ConPag.QtDiasPrazo))
        End If

    End Sub

    ''' <summary>
    ''' Reads the coupon-relation rows for NoNota and joins the non-empty DsObservacao values with
    ''' ";" and no trailing separator, so rows A, B, C give "A;B;C". When no row qualifies, the
    ''' function returns Nothing because Observacao is never assigned; _obterObservacoes checks for
    ''' that.
    ''' </summary>
    Private Function _obterRelacaoDeCuponsXML() As String
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim DataReader As Common.DbDataReader = Nothing
        Dim Observacoes As New List(Of Comum.ObservacaoVO)
        Dim Observacao As String
        Dim indice As Integer

        Try
            DataReader = NotaSaidaDAL._obterRelacaoDeCuponsXML(BDados, CdPessoaUsuaria, NoNota)

            Do While DataReader.Read = True
                Dim oObservacao = New Comum.ObservacaoVO()
                With oObservacao
                    If DataReader.Item("DsObservacao") IsNot DBNull.Value Then
                        If Not DataReader.Item("DsObservacao") = String.Empty Then
                            If .DsObservacao Is Nothing Then
                                .DsObservacao = DataReader.Item("DsObservacao")
                            Else
                                .DsObservacao = DataReader.Item("DsObservacao")
                            End If
                            Observacoes.Add(oObservacao)
                        End If
                    End If
                End With
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether reading finishes or throws, which frees the connection
            ' for the next query on BDados.
            If DataReader IsNot Nothing Then
                DataReader.Close()
            End If
        End Try

        ' indice counts 1-based, so only the item where indice equals Observacoes.Count is added
        ' without a separator.
        For Each oObservacao As Comum.ObservacaoVO In Observacoes
            indice = indice + 1
            If indice < Observacoes.Count Then
                If Not oObservacao.DsObservacao = String.Empty Then
                    Observacao = Observacao & oObservacao.DsObservacao & ";"
                End If
            Else
                If Not oObservacao.DsObservacao = String.Empty Then
                    Observacao = Observacao & oObservacao.DsObservacao
                End If
            End If
        Next
        Return Observacao
    End Function


    ''' <summary>
    ''' Uses the passed person, type and note number rather than the object's properties; only
    ''' BDados comes from the object.
    ''' </summary>
    Friend Sub _desvincularNotaFaturadas(CdPessoa As Integer, CdTipoNF As Integer, NoNota As Integer)
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        NotaSaidaDAL._desvincularNotaFaturadas(BDados, CdPessoa, CdTipoNF, NoNota)

    End Sub

    ''' <summary>
    ''' Identifies the coupons by NoNota alone, with no user or invoice type.
    ''' </summary>
    Friend Sub _desvincularCupomFiscal(NoNota As Integer)
        Dim CupomFiscalDAL As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL
        CupomFiscalDAL._desvincularCupomFiscal(BDados, NoNota)

    End Sub

    ''' <summary>
    ''' The DAL takes NoNota before CdTipoNF, which is the reverse of this method's parameter order.
    ''' </summary>
    Friend Sub _desvincularAbastecimentoEKardexDoItemNotaSaida(CdTipoNF As Integer, NoNota As Integer)
        Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()
        ItemNotaSaidaDAL._desvincularAbastecimentoEKardexDoItemNotaSaida(BDados, CdPessoaUsuaria, NoNota, CdTipoNF)

    End Sub

    ''' <summary>
    ''' Passes the object's CdPessoaUsuaria along with the given type and number; the DAL again
    ''' takes NoNota before CdTipoNF.
    ''' </summary>
    Friend Sub _excluirRecebimentoDeNFCeCancelada(CdTipoNF As Integer, NoNota As Integer)
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        NotaSaidaDAL._excluirRecebimentoDeNFCeCancelada(BDados, CdPessoaUsuaria, NoNota, CdTipoNF)

    End Sub

    ''' <summary>
    ''' The CdPessoaUsuaria parameter shadows the property of the same name, so the caller's value
    ''' is the one sent.
    ''' </summary>
    Friend Sub _atualizarDestinatarioComValorQueEstaEmCdPessoa(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        NotaSaidaDAL._atualizarDestinatarioComValorQueEstaEmCdPessoa(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

    End Sub

    ''' <summary>
    ''' Uses the object's own CdPessoaUsuaria, CdTipoNF and NoNota, so these must be loaded first.
    ''' </summary>
    Friend Sub _corrigirErroRecebimentoTEFQueEstaComo197()
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        NotaSaidaDAL._corrigirErroRecebimentoTEFQueEstaComo197(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

    End Sub

    Friend Function _HouveAcumuloCashbackBeblue() As Boolean

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Return NotaSaidaDAL._houveAcumuloCashbackBeblue(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

    End Function

    ''' <summary>
    ''' Delegates to _obterVlPermitidoPorNota using the note's user, type and number.
    ''' </summary>
    Friend Function _obterVlPermitidoParaAcumuloBeBlue() As Decimal

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Return NotaSaidaDAL._obterVlPermitidoPorNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

    End Function

    ''' <summary>
    ''' Returns the DAL's answer for whether the note exists for this user, type and number.
    ''' </summary>
    Friend Function _existe() As Boolean
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Return NotaSaidaDAL._existe(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Function

    ''' <summary>
    ''' Falls back to " Nota : " plus the number, for example " Nota : 1520", when there are no
    ''' observations. A VB string compared with = Nothing is also True for an empty string, which is
    ''' what _obterObservacoes returns when nothing qualifies.
    ''' </summary>
    Private Function _obterInformacaoAdicionarl() As String

        Dim InformacoesAdicionarl As String = String.Empty
        InformacoesAdicionarl = _obterObservacoes()
        If InformacoesAdicionarl = Nothing Then
            InformacoesAdicionarl = " Nota : " & NoNota.ToString
        End If
        Return InformacoesAdicionarl
    End Function

    ''' <summary>
    ''' Scans the file line by line until a line starts with "N2". It then compares the four
    ''' characters at index 68 of that line with characters 6 to 9 of the running application's
    ''' version string. It returns True when they differ and False when they match.
    ''' </summary>
    Private Function _verificaVersaoDoArquvivo(DsCaminhoDoArquivo As String) As Boolean
        Dim objReader As New System.IO.StreamReader(DsCaminhoDoArquivo)

        Dim strline As String = String.Empty

        Dim CorrigiuPrevisaoEntrega As Boolean = False
        Do
            strline = objReader.ReadLine

            If strline.Substring(0, 2) = "N2" Then
                Dim Versao As String = My.Application.Info.Version.ToString
                If Not strline.Substring(68, 4) = Versao.Substring(6, 4) Then
                    CorrigiuPrevisaoEntrega = True
                End If
                objReader.Close()
                Exit Do
            End If
        Loop

        Return CorrigiuPrevisaoEntrega
    End Function

    ''' <summary>
    ''' Builds the observation text for CdTipoNF and NoNota. Values are trimmed as they are read,
    ''' and every item except the last ends with " ;". Runs of spaces are shortened by the chained
    ''' Replace calls. Only the last item also turns tabs into spaces.
    ''' </summary>
    Private Function _obterObservacoes() As String
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim DataReader As Common.DbDataReader = Nothing
        Dim Observacoes As New List(Of Comum.ObservacaoVO)

        Dim Observacao As String = String.Empty
        Dim indice As Integer
        Try
            DataReader = NotaSaidaDAL._obterObservacoes(BDados, CdTipoNF, NoNota)
            Do While DataReader.Read = True
                Dim oObservacao = New Comum.ObservacaoVO()
                With oObservacao
                    If DataReader.Item("DsObservacao") IsNot DBNull.Value Then
                        If Not DataReader.Item("DsObservacao") = String.Empty Then
                            .DsObservacao = DataReader.Item("DsObservacao").ToString.Trim
                            Observacoes.Add(oObservacao)
                        End If
                    End If
                End With
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If DataReader IsNot Nothing Then
                DataReader.Close()
            End If
        End Try

        For Each oObservacao As Comum.ObservacaoVO In Observacoes
            indice = indice + 1
            If indice < Observacoes.Count Then
                If Not oObservacao.DsObservacao = String.Empty Then

                    Observacao = Observacao & oObservacao.DsObservacao.Trim.Replace("  ", " ").Replace("   ", " ").Replace("    ", " ") & " ;"

                    ' The marker check compares the trimmed stored value before the space
                    ' replacement, so it must match the text exactly. The coupon list is appended
                    ' after the observation's own " ;", which gives for example "TRIBUTADO PELOS
                    ' CUPONS FISCAIS ; ;L1 ; L2".
                    If oObservacao.DsObservacao = "TRIBUTADO PELOS CUPONS FISCAIS" Then
                        Dim RelacaoDeCupons As String = _obterRelacaoDeCupons()
                        If RelacaoDeCupons IsNot Nothing Then
                            Observacao = Observacao & " ;" & RelacaoDeCupons
                        End If
                    ElseIf oObservacao.DsObservacao = "TRIBUTADO POR NFCE" Then
                        Dim RelacaoDeCupons As String = _obterRelacaoDeCuponsXML()
                        If RelacaoDeCupons IsNot Nothing Then
                            Observacao = Observacao & RelacaoDeCupons & " ;"
                        End If
                    End If
                End If
            Else
                If Not oObservacao.DsObservacao = String.Empty Then
                    ' Last item: with a prior "OBS1" and the NFC-e marker whose list is "10;11",
                    ' the result is "OBS1 ;TRIBUTADO POR NFCE : 10;11 ;". Here the list is
                    ' introduced with " : " instead of following directly.
                    Observacao = Observacao & oObservacao.DsObservacao.Trim.Replace(vbTab, " ").Replace("  ", " ").Replace("   ", " ").Replace("    ", " ")

                    If oObservacao.DsObservacao = "TRIBUTADO PELOS CUPONS FISCAIS" Then
                        Dim RelacaoDeCupons As String = _obterRelacaoDeCupons()
                        If RelacaoDeCupons IsNot Nothing Then
                            Observacao = Observacao & " ;" & RelacaoDeCupons
                        End If
                    ElseIf oObservacao.DsObservacao = "TRIBUTADO POR NFCE" Then
                        Dim RelacaoDeCupons As String = _obterRelacaoDeCuponsXML()
                        If RelacaoDeCupons IsNot Nothing Then
                            Observacao = Observacao & " : " & RelacaoDeCupons & " ;"
                        End If
                    End If

                End If
            End If
        Next
        Return Observacao
    End Function

    ''' <summary>
    ''' Same reading and joining as _obterRelacaoDeCuponsXML, but it queries by NoNota only and
    ''' separates items with " ; ". It returns Nothing when no row has a non-empty DsObservacao.
    ''' </summary>
    Private Function _obterRelacaoDeCupons() As String

        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim DataReader As Common.DbDataReader = Nothing
        Dim Observacoes As New List(Of Comum.ObservacaoVO)
        Dim Observacao As String
        Dim indice As Integer

        Try
            DataReader = NotaSaidaDAL._obterRelacaoDeCupons(BDados, NoNota)

            Do While DataReader.Read = True
                Dim oObservacao = New Comum.ObservacaoVO()
                With oObservacao
                    If DataReader.Item("DsObservacao") IsNot DBNull.Value Then
                        If Not DataReader.Item("DsObservacao") = String.Empty Then
                            .DsObservacao = DataReader.Item("DsObservacao")
                            Observacoes.Add(oObservacao)
                        End If
                    End If
                End With
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If DataReader IsNot Nothing Then
                DataReader.Close()
            End If
        End Try

        For Each oObservacao As Comum.ObservacaoVO In Observacoes
            indice = indice + 1
            If indice < Observacoes.Count Then
                If Not oObservacao.DsObservacao = String.Empty Then
                    Observacao = Observacao & oObservacao.DsObservacao & " ; "
                End If
            Else
                If Not oObservacao.DsObservacao = String.Empty Then
                    Observacao = Observacao & oObservacao.DsObservacao
                End If
            End If
        Next
        Return Observacao

    End Function


    ''' <summary>
    ''' Returns 7 for the first group of state abbreviations and 12 for the second. Any other value,
    ''' including lowercase or empty text, throws with the given abbreviation in the message.
    ''' </summary>
    Private Function _obterPorcentualDoEstado(DsSinglaUF As String) As Integer

        Select Case DsSinglaUF
            Case "AC", "AP", "AM", "PA", "RO", "RR", "TO", "AL", "BA", "CE", "MA", "PB", "PE", "PI", "RN", "SE", "DF", "GO", "MT"
                Return 7
            Case "RJ", "PR", "RS", "MG", "MS", "SC", "SP", "ES"
                Return 12
            Case Else
                Throw New Exception("Não foi configurado porcentagem para esta " & DsSinglaUF)
        End Select

    End Function


    ''' <summary>
    ''' Maps the internal payment kind to the tPag enumeration of the NF-e XML classes. The codes
    ''' are not in enumeration order: ValeAlimentação gives _10, ValeCombustivel gives _15 and
    ''' SemPagamento gives _90. An unmapped value throws, with its numeric value in the message.
    ''' </summary>
    Private Function _obterTipoPagamentoNFC(NoTipoPagamentoNFC As Comum.Enumerador.NoTipoPagamentoNfC) As TNFeInfNFePagTPag

        Select Case NoTipoPagamentoNFC
            Case Comum.Enumerador.NoTipoPagamentoNfC.Dinheiro
                Return TNFeInfNFePagTPag._01
            Case Comum.Enumerador.NoTipoPagamentoNfC.Cheque
                Return TNFeInfNFePagTPag._02
            Case Comum.Enumerador.NoTipoPagamentoNfC.CartaoDeCredito
                Return TNFeInfNFePagTPag._03
            Case Comum.Enumerador.NoTipoPagamentoNfC.CartaoDeDebito
                Return TNFeInfNFePagTPag._04
            Case Comum.Enumerador.NoTipoPagamentoNfC.JãPago
                Return TNFeInfNFePagTPag._05
            Case Comum.Enumerador.NoTipoPagamentoNfC.Pix
                Return TNFeInfNFePagTPag._11
            Case Comum.Enumerador.NoTipoPagamentoNfC.CréditoLoja
                Return TNFeInfNFePagTPag._12
            Case Comum.Enumerador.NoTipoPagamentoNfC.ValeAlimentação
                Return TNFeInfNFePagTPag._10
            Case Comum.Enumerador.NoTipoPagamentoNfC.ValePresente
                Return TNFeInfNFePagTPag._13
            Case Comum.Enumerador.NoTipoPagamentoNfC.ValeCombustivel
                Return TNFeInfNFePagTPag._15
            Case Comum.Enumerador.NoTipoPagamentoNfC.SemPagamento
                Return TNFeInfNFePagTPag._90
            Case Comum.Enumerador.NoTipoPagamentoNfC.Outros
                Return TNFeInfNFePagTPag._99
            Case Else
                Throw New Exception("O tipo de pagamento :" & NoTipoPagamentoNFC & ", não válido")
        End Select

    End Function

    ''' <summary>
    ''' Maps the stored card brand to the XML tBand enumeration member, from _01 to _04, or _99 for
    ''' Outros. Any other stored value throws, and the message names the NoTipoBandeiraNfe field and
    ''' the value read.
    ''' </summary>
    Private Function _obterBandeiraCartaoNFC(NoBandeiraOperadoraCartaoNFe As Comum.Enumerador.NoBandeiraOperadoraCartaoNFe) As TNFeInfNFePagCardTBand

        Select Case NoBandeiraOperadoraCartaoNFe
            Case Comum.Enumerador.NoBandeiraOperadoraCartaoNFe.Visa
                Return TNFeInfNFePagCardTBand._01
            Case Comum.Enumerador.NoBandeiraOperadoraCartaoNFe.Mastercard
                Return TNFeInfNFePagCardTBand._02
            Case Comum.Enumerador.NoBandeiraOperadoraCartaoNFe.American_Express
                Return TNFeInfNFePagCardTBand._03
            Case Comum.Enumerador.NoBandeiraOperadoraCartaoNFe.Sorocred
                Return TNFeInfNFePagCardTBand._04
            Case Comum.Enumerador.NoBandeiraOperadoraCartaoNFe.Outros
                Return TNFeInfNFePagCardTBand._99
            Case Else
                Throw New Exception("O valor do campo NoTipoBandeiraNfe na tabela Bandeira Cartão é : " & NoBandeiraOperadoraCartaoNFe & " ,e esse valor não é válido")
        End Select

    End Function

End Class
