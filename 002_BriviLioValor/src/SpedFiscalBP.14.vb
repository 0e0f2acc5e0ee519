' Writes the lines of SPED Fiscal blocks E, G, H and K, plus records 1001 and 1010 of block 1,
' into a shared StringBuilder, with one pipe-delimited record per AppendLine. Fixed records are
' built from parameters, while E210, H005, H010 and H030 take their values from ISpedFiscalDAL
' readers obtained from FabricaDeDados for Contexto.CdPessoaUsuaria over Me.BDados. Each writer
' raises a per-block line counter (QtLinhasBlocoE, G, H, K, 1) and a per-record counter kept on
' the class. Each closing record (E990, G990, H990, K990) counts itself and then prints its block
' counter, so callers must run the opener and detail writers before the matching closer. Errors
' are rethrown as a new Exception whose message names the record and appends the original message.
Imports System.Text
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DFe.AcessoDados.DadosDFe

Partial Public Class SpedFiscalBP

#Region " Atributos "

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Writes a single E200 line holding the emitter's state abbreviation and then the period start
    ''' and end, each formatted as ddMMyyyy, which is eight digits with no separators. It runs no
    ''' query, so each call emits exactly one E200.
    ''' </summary>
    Private Sub _geraRegistroE200(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal PessoaEmitenteBO As PessoaBO, _
                                  ByVal DtInicio As Date, _
                                  ByVal DtFinal As Date)
        Try
            Dim _linha As String = String.Empty
            _linha &= "|E200|"
            _linha &= PessoaEmitenteBO.DsSiglaUF.ToString & "|"
            _linha &= Format(DtInicio, "ddMMyyyy") & "|"
            _linha &= Format(DtFinal, "ddMMyyyy") & "|"
            ConteudoArquivoStringBuilder.AppendLine(_linha)
            QtLinhasBlocoE += 1
            QtRegistroE200 += 1
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros E200 (PERÍODO DA APURAÇÃO DO ICMS - SUBSTITUIÇÃO TRIBUTÁRIA); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Emits one E210 line per row returned by _registroSpedE210 for DtInicio; DtFinal is not
    ''' passed to the query. With no rows nothing is appended and both counters stay unchanged.
    ''' </summary>
    Private Sub _geraRegistroE210(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                  ByVal DtInicio As DateTime, _
                                  ByVal DtFinal As DateTime)

        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DbDataReader As DbDataReader = Nothing
        Dim AnoReferencia As Integer = Year(DtInicio)
        Dim MesReferencia As Integer = Month(DtInicio)

        Try

            With SpedFiscalDAL
                ' The DAL receives the connection Me.BDados, the user's company code and the
                ' period start; the returned reader is read forward once, row by row.
                DbDataReader = ._registroSpedE210(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio)
                Do While DbDataReader.Read()
                    Dim _linha As String = "|E210|"
                    ' Read has already returned True at this point, so HasRows is true and the
                    ' second field is always written as 1.
                    If DbDataReader.HasRows Then
                        _linha = _linha & "1" & "|"
                    End If
                    ' Each amount uses "########0.00": two decimals, at least one integer digit
                    ' and no thousands grouping, so 0 prints as 0 followed by the decimal
                    ' separator and 00. The order of these columns fixes the field order of the
                    ' record.
                    _linha = _linha & Format(DbDataReader("Vl_SaldoCredorSTMesAnterior"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_DevolucaoST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_RessarcimentoST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_OutrosCreditosST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_AjusteCreditoST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_RetidoST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_OutrosDebitosST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_AjusteDebitoST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_SaldoDevedorAnteriorST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_DeducoesST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_ARecolherST"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_SaldoCreditoSTTransportar"), "########0.00") & "|"
                    _linha = _linha & Format(DbDataReader("Vl_DebitoRecolherST"), "########0.00") & "|"
                    ConteudoArquivoStringBuilder.AppendLine(_linha)
                    QtLinhasBlocoE += 1
                    QtRegistroE210 += 1
                Loop
            End With

        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros E210 (REGISTRO E210: APURAÇÃO DO ICMS – SUBSTITUIÇÃO TRIBUTÁRIA); " & ex.Message)
        Finally
            ' The Finally closes the reader on both success and error, so a failure while
            ' formatting a row does not leave the DAL's reader open.
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Counting itself before writing makes the printed total include the E990 line. For example,
    ''' if QtLinhasBlocoE is 5 on entry, it becomes 6 and the line reads |E990|6|.
    ''' </summary>
    Private Sub _geraRegistroE990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            QtLinhasBlocoE += 1
            QtRegistroE990 += 1
            Dim _linha As String = String.Empty
            _linha &= "|"
            _linha &= "E990|"
            _linha &= QtLinhasBlocoE.ToString & "|"
            ConteudoArquivoStringBuilder.AppendLine(_linha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro E990 (Encerramento do bloco E); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes G001 with a fixed indicator of 1. No detail records for block G are produced here, so
    ''' a G990 written right after reports 2 when G001 was the only earlier line.
    ''' </summary>
    Private Sub _geraRegistroG001(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            Dim _linha As String = String.Empty
            _linha &= "|"
            _linha &= "G001|"
            _linha &= "1|"
            QtLinhasBlocoG += 1
            QtRegistroG001 += 1
            ConteudoArquivoStringBuilder.AppendLine(_linha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro G001 (Abertura do bloco G); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same self-counting as E990, so G001 followed directly by G990 gives |G990|2|.
    ''' </summary>
    Private Sub _geraRegistroG990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            QtLinhasBlocoG += 1
            QtRegistroG990 += 1
            Dim _linha As String = String.Empty
            _linha &= "|"
            _linha &= "G990|"
            _linha &= QtLinhasBlocoG.ToString & "|"
            ConteudoArquivoStringBuilder.AppendLine(_linha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro G990 (Encerramento do bloco G); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The indicator is 0 when at least one inventory date is supplied and 1 when both are Nothing.
    ''' For example, passing only DtInventarioApuracaoST gives |H001|0|.
    ''' </summary>
    Private Sub _geraRegistroH001(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByVal DtUltimoInventarioEstoque As DateTime?,
                                  ByVal DtInventarioApuracaoST As DateTime?)

        ' REGISTRO H001: ABERTURA DO BLOCO H (OBRIGATÓRIO)
        Try
            Dim _linha As String = String.Empty
            _linha &= "|H001|"
            If DtUltimoInventarioEstoque.HasValue OrElse DtInventarioApuracaoST.HasValue Then
                _linha &= "0|"
            Else
                _linha &= "1|"
            End If
            ConteudoArquivoStringBuilder.AppendLine(_linha)
            QtLinhasBlocoH += 1
            QtRegistroH001 += 1
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro H001 (Abertura do bloco H - Inventário físico); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one H005 per row from _registroSpedH005 for DtReferencia. Each line holds the
    ''' reference date as ddMMyyyy, the row's VlTotalEstoque with two decimals, and the fixed code
    ''' 01.
    ''' </summary>
    Private Sub _geraRegistroH005(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtReferencia As Date)

        ' REGISTRO H005: TOTAIS DO INVENTÁRIO (OBRIGATÓRIO)
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DbDataReader As DbDataReader = Nothing
        Try
            With SpedFiscalDAL
                DbDataReader = ._registroSpedH005(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)
                Do While DbDataReader.Read()
                    Dim _linha As String = String.Empty
                    _linha &= "|H005|"
                    _linha &= Format(DtReferencia, "ddMMyyyy") & "|"
                    _linha &= Format(DbDataReader("VlTotalEstoque"), "########0.00") & "|"
                    _linha &= "01|"
                    ConteudoArquivoStringBuilder.AppendLine(_linha)
                    QtLinhasBlocoH += 1
                    QtRegistroH005 += 1
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros H005 (Totais do inventário); " & ex.Message)
        Finally
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same layout as _geraRegistroH005 but is fed by _registroSpedH005ApST and ends in
    ''' 06. It shares QtRegistroH005, so that counter totals the lines from both methods.
    ''' </summary>
    Private Sub _geraRegistroH005ApST(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtReferencia As Date)

        ' REGISTRO H005: TOTAIS DO INVENTÁRIO (OBRIGATÓRIO)
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DbDataReader As DbDataReader = Nothing
        Try
            With SpedFiscalDAL
                DbDataReader = ._registroSpedH005ApST(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)
                Do While DbDataReader.Read()
                    Dim _linha As String = String.Empty
                    _linha &= "|H005|"
                    _linha &= Format(DtReferencia, "ddMMyyyy") & "|"
                    _linha &= Format(DbDataReader("VlTotalEstoque"), "########0.00") & "|"
                    _linha &= "06|"
                    ConteudoArquivoStringBuilder.AppendLine(_linha)
                    QtLinhasBlocoH += 1
                    QtRegistroH005 += 1
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros H005 (Totais do inventário); " & ex.Message)
        Finally
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Works in two passes. First, every reader row is copied into a RegistroH010VO, with DBNull
    ''' columns replaced by defaults: 0 for the product, Nothing for the unit and account, and zero
    ''' for the amounts. Then the reader is closed and the list is written out in reader order.
    ''' </summary>
    Private Sub _geraRegistroH010(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal DtUltimoInventarioEstoque As Date)

        ' REGISTRO H010: INVENTÁRIO (OBRIGATÓRIO)
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DbDataReader As DbDataReader = Nothing
        Dim ColRegistroH010 As List(Of RegistroH010VO) = New List(Of RegistroH010VO)
        Try
            With SpedFiscalDAL
                DbDataReader = ._registroSpedH010(Me.BDados, Contexto.CdPessoaUsuaria, DtInicial, DtFinal, DtUltimoInventarioEstoque)
                Do While DbDataReader.Read()
                    Dim ObjRegistroH010 As New RegistroH010VO
                    With ObjRegistroH010
                        If Not DbDataReader("CdProduto") Is DBNull.Value Then
                            .CdProduto = DbDataReader("CdProduto")
                        Else
                            .CdProduto = 0
                        End If
                        If Not DbDataReader("CdUnidade") Is DBNull.Value Then
                            .CdUnidade = DbDataReader("CdUnidade")
                        Else
                            .CdUnidade = Nothing
                        End If
                        If Not DbDataReader("QtEstoque") Is DBNull.Value Then
                            .QtEstoque = DbDataReader("QtEstoque")
                        Else
                            .QtEstoque = Decimal.Zero
                        End If
                        If Not DbDataReader("VlCustoMedio") Is DBNull.Value Then
                            .VlCustoMedio = DbDataReader("VlCustoMedio")
                        Else
                            .VlCustoMedio = Decimal.Zero
                        End If
                        If Not DbDataReader("VlTotalItem") Is DBNull.Value Then
                            .VlTotalItem = DbDataReader("VlTotalItem")
                        Else
                            .VlTotalItem = Decimal.Zero
                        End If
                        If Not DbDataReader("CdContaGerencialEstoque") Is DBNull.Value Then
                            .CdContaGerencialEstoque = DbDataReader("CdContaGerencialEstoque")
                        Else
                            .CdContaGerencialEstoque = Nothing
                        End If
                    End With
                    ColRegistroH010.Add(ObjRegistroH010)
                Loop
                ' Closing here ends the reader before output starts; the Finally repeats the null
                ' check for the error path.
                If Not DbDataReader Is Nothing Then
                    DbDataReader.Close()
                End If
                Dim _linha As String
                For Each ObjRegistroH010 As RegistroH010VO In ColRegistroH010
                    _linha = String.Empty
                    _linha &= "|"
                    _linha &= "H010|"
                    ' A CdUnidade of Nothing concatenates as an empty string, so a missing unit
                    ' leaves two adjacent pipes.
                    _linha &= ObjRegistroH010.CdProduto & "|"
                    _linha &= ObjRegistroH010.CdUnidade & "|"
                    ' A quantity of zero or below is written as the literal text 0,000 instead of
                    ' being formatted, so negative quantities never reach the file. Positive
                    ' quantities get three decimals; for example, 12.5 prints as 12 followed by
                    ' the separator and 500.
                    If ObjRegistroH010.QtEstoque > 0 Then
                        _linha &= Format(ObjRegistroH010.QtEstoque, "###########0.000") & "|"
                    Else
                        _linha &= "0,000" & "|"
                    End If
                    ' Unit cost keeps six decimals and the item total two. After these come a
                    ' fixed 0, two empty fields and the trimmed account code.
                    _linha &= Format(ObjRegistroH010.VlCustoMedio, "###########0.000000") & "|"
                    _linha &= Format(ObjRegistroH010.VlTotalItem, "###########0.00") & "|"
                    _linha &= "0" & "|"
                    _linha &= "" & "|"
                    _linha &= "" & "|"
                    _linha &= Trim(ObjRegistroH010.CdContaGerencialEstoque) & "|"
                    ' The string literal is converted to a Date for this comparison. When the
                    ' period ends on or after that cutoff, an extra field repeating VlTotalItem is
                    ' appended, which gives the record one more column.
                    If DtFinal >= "01/01/2015" Then _linha &= Format(ObjRegistroH010.VlTotalItem, "###########0.00") & "|"
                    ConteudoArquivoStringBuilder.AppendLine(_linha)
                    QtLinhasBlocoH += 1
                    QtRegistroH010 += 1
                Next
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros H010 (Inventário - itens existentes no estoque); " & ex.Message)
        Finally
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Variant of _geraRegistroH010 that is fed by _registroSpedH010ApuracaoST and also reads
    ''' NoSitTributaria, defaulting it to 060 on DBNull. After each H010 line it writes that
    ''' product's H030 lines, so every H030 directly follows its parent H010.
    ''' </summary>
    Private Sub _geraRegistroH010ApuracaoST(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicial As Date, ByVal DtFinal As Date, ByVal DtInventarioApuracaoST As Date)

        ' REGISTRO H010: INVENTÁRIO (OBRIGATÓRIO)
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DbDataReader As DbDataReader = Nothing
        Dim ColRegistroH010 As List(Of RegistroH010VO) = New List(Of RegistroH010VO)
        Try
            With SpedFiscalDAL
                DbDataReader = ._registroSpedH010ApuracaoST(Me.BDados, Contexto.CdPessoaUsuaria, DtInicial, DtFinal, DtInventarioApuracaoST)
                Do While DbDataReader.Read()
                    Dim ObjRegistroH010 As New RegistroH010VO
                    With ObjRegistroH010
                        If Not DbDataReader("CdProduto") Is DBNull.Value Then
                            .CdProduto = DbDataReader("CdProduto")
                        Else
                            .CdProduto = 0
                        End If
                        If Not DbDataReader("CdUnidade") Is DBNull.Value Then
                            .CdUnidade = DbDataReader("CdUnidade")
                        Else
                            .CdUnidade = Nothing
                        End If
                        If Not DbDataReader("QtEstoque") Is DBNull.Value Then
                            .QtEstoque = DbDataReader("QtEstoque")
                        Else
                            .QtEstoque = Decimal.Zero
                        End If
                        If Not DbDataReader("VlCustoMedio") Is DBNull.Value Then
                            .VlCustoMedio = DbDataReader("VlCustoMedio")
                        Else
                            .VlCustoMedio = Decimal.Zero
                        End If
                        If Not DbDataReader("VlTotalItem") Is DBNull.Value Then
                            .VlTotalItem = DbDataReader("VlTotalItem")
                        Else
                            .VlTotalItem = Decimal.Zero
                        End If
                        If Not DbDataReader("CdContaGerencialEstoque") Is DBNull.Value Then
                            .CdContaGerencialEstoque = DbDataReader("CdContaGerencialEstoque")
                        Else
                            .CdContaGerencialEstoque = Nothing
                        End If
                        If Not DbDataReader("NoSitTributaria") Is DBNull.Value Then
                            .NoSitTributaria = DbDataReader("NoSitTributaria")
                        Else
                            .NoSitTributaria = "060"
                        End If

                    End With
                    ColRegistroH010.Add(ObjRegistroH010)
                Loop
                ' The item reader is closed before the output loop because each iteration opens
                ' another reader through _geraRegistroH030. This way only one reader from this
                ' method is open at a time.
                If Not DbDataReader Is Nothing Then
                    DbDataReader.Close()
                End If
                Dim _linha As String
                For Each ObjRegistroH010 As RegistroH010VO In ColRegistroH010
                    _linha = "|H010|"
                    _linha &= ObjRegistroH010.CdProduto & "|"
                    _linha &= ObjRegistroH010.CdUnidade & "|"
                    If ObjRegistroH010.QtEstoque > 0 Then
                        _linha &= Format(ObjRegistroH010.QtEstoque, "###########0.000") & "|"
                    Else
                        _linha &= "0,000" & "|"
                    End If
                    ' Unlike _geraRegistroH010, unit cost and total also fall back to literal zero
                    ' text when they are not positive. For example, a total of -3 is written as
                    ' 0,00.
                    If ObjRegistroH010.VlCustoMedio > 0 Then
                        _linha &= Format(ObjRegistroH010.VlCustoMedio, "###########0.000000") & "|"
                    Else
                        _linha &= "0,000000" & "|"
                    End If

                    If ObjRegistroH010.VlTotalItem > 0 Then
                        _linha &= Format(ObjRegistroH010.VlTotalItem, "###########0.00") & "|"
                    Else
                        _linha &= "0,00" & "|"
                    End If

                    _linha &= "0" & "|"
                    _linha &= "" & "|"
                    _linha &= "" & "|"
                    _linha &= Trim(ObjRegistroH010.CdContaGerencialEstoque) & "|"
                    ' Applies the same date cutoff as _geraRegistroH010, and the extra total field
                    ' gets the same zero fallback as the earlier total.
                    If DtFinal >= "01/01/2015" Then
                        If ObjRegistroH010.VlTotalItem > 0 Then
                            _linha &= Format(ObjRegistroH010.VlTotalItem, "###########0.00") & "|"
                        Else
                            _linha &= "0,00" & "|"
                        End If
                    End If

                    ConteudoArquivoStringBuilder.AppendLine(_linha)
                    QtLinhasBlocoH += 1
                    QtRegistroH010 += 1
                    ' Called once per item with the inventory date. A product with two H030 rows
                    ' therefore produces H010, H030, H030 in sequence, and QtLinhasBlocoH rises by
                    ' three.
                    _geraRegistroH030(ConteudoArquivoStringBuilder, ObjRegistroH010.CdProduto, DtInventarioApuracaoST)
                Next
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros H010 (Inventário - itens existentes no estoque); " & ex.Message)
        Finally
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes one H030 per row from _registroSpedH030 for the given product and inventory date,
    ''' with all four amounts at six decimals in the field order shown in the comment below.
    ''' </summary>
    Private Sub _geraRegistroH030(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdProduto As Integer, ByVal DtInventarioApuracaoST As Date)
        '|H030|VL_ICMS_OP|VL_BC_ICMS_ST|VL_ICMS_ST|VL_FCP|
        Dim SpedFiscalDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim DbDataReader As DbDataReader = Nothing
        Try
            With SpedFiscalDAL
                DbDataReader = ._registroSpedH030(Me.BDados, Contexto.CdPessoaUsuaria, CdProduto, DtInventarioApuracaoST)
                Do While DbDataReader.Read()
                    Dim _linha As String = String.Empty
                    _linha &= "|H030|"
                    ' Only the first amount is guarded: values of zero or below are replaced by a
                    ' formatted 0. The other three amounts are formatted exactly as read.
                    If DbDataReader("VL_ICMS_OP") > 0 Then
                        _linha &= Format(DbDataReader("VL_ICMS_OP"), "###########0.000000") & "|"
                    Else
                        _linha &= Format(0, "###########0.000000") & "|"
                    End If
                    _linha &= Format(DbDataReader("VL_BC_ICMS_ST"), "###########0.000000") & "|"
                    _linha &= Format(DbDataReader("VL_ICMS_ST"), "###########0.000000") & "|"
                    _linha &= Format(DbDataReader("Vl_FCP"), "###########0.000000") & "|"
                    ConteudoArquivoStringBuilder.AppendLine(_linha)
                    QtLinhasBlocoH += 1
                    QtRegistroH030 += 1
                Loop
            End With
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros H030 (INFORMAÇÕES COMPLEMENTARES DO INVENTÁRIO DAS MERCADORIAS SUJEITAS AO REGIME DE SUBSTITUIÇÃO TRIBUTÁRIA); " & ex.Message)
        Finally
            If Not DbDataReader Is Nothing Then
                DbDataReader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Self-counting closer like E990. Its total covers every H001, H005, H010 and H030 line
    ''' counted by the methods above, plus this line.
    ''' </summary>
    Private Sub _geraRegistroH990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            QtLinhasBlocoH += 1
            QtRegistroH990 += 1
            Dim _linha As String = String.Empty
            _linha &= "|"
            _linha &= "H990|"
            _linha &= QtLinhasBlocoH.ToString & "|"
            ConteudoArquivoStringBuilder.AppendLine(_linha)
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro H990 (Encerramento do bloco H - inventário); " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Emits K001 only when DtInicio is on or after the cutoff converted from the string literal.
    ''' For an earlier start nothing is written and no counter moves.
    ''' </summary>
    Private Sub _geraRegistroK001(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date)
        Try
            If DtInicio >= "01/01/2016" Then
                Dim _linha As String = String.Empty
                _linha &= "|"
                _linha &= "K001|"
                _linha &= "1|"
                QtLinhasBlocoK += 1
                QtRegistroK001 += 1
                ConteudoArquivoStringBuilder.AppendLine(_linha)
            End If
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro K001 (Abertura do bloco K - controle produção)   " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same cutoff test as K001, so with the same DtInicio both K lines are written or
    ''' neither is. K990 written right after K001 alone reads |K990|2|.
    ''' </summary>
    Private Sub _geraRegistroK990(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date)
        Try
            If DtInicio >= "01/01/2016" Then
                QtLinhasBlocoK += 1
                QtRegistroK990 += 1
                Dim _linha As String = String.Empty
                _linha &= "|"
                _linha &= "K990|"
                _linha &= QtLinhasBlocoK.ToString & "|"
                ConteudoArquivoStringBuilder.AppendLine(_linha)
            End If
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro K990 (Encerramento do bloco K)   " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The counters are raised before the line is built. No Try surrounds this method, so errors
    ''' from the existence checks reach the caller without a record-specific message.
    ''' </summary>
    Private Sub _geraRegistro1001(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoLeiaute As Integer)

        ' REGISTRO 1001
        QtLinhasBloco1 += 1
        QtRegistro1001 += 1
        Dim _linha As String = String.Empty
        _linha &= "|"
        _linha &= "1001|"
        ' The indicator is 0 when ExisteRegistrosBloco1 returns True and 1 otherwise.
        If ExisteRegistrosBloco1(ConteudoArquivoStringBuilder, DtInicio, DtFinal, NoLeiaute) Then
            _linha &= "0|"
        Else
            _linha &= "1|"
        End If
        ConteudoArquivoStringBuilder.AppendLine(_linha)

    End Sub

    Private Function ExisteRegistrosBloco1(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoLeiaute As Integer) As Boolean

        ' REGISTRO 1001
        Dim _NaoExisteRegistro As Boolean = False
        ' This returns True if NoLeiaute is 6 or more, or if any of the three checks returns
        ' True. So for NoLeiaute 6 and above, the 1001 line always carries 0.
        If NoLeiaute >= 6 Then _NaoExisteRegistro = True
        ' Each check runs even when an earlier one has already set the flag, so all three
        ' existence queries execute on every call.
        If _existeRegistro1300(DtInicio, DtFinal) Then _NaoExisteRegistro = True
        If _existeRegistro1350() Then _NaoExisteRegistro = True
        If _existeRegistro1600(DtInicio, DtFinal) Then _NaoExisteRegistro = True
        Return _NaoExisteRegistro

    End Function

    ''' <summary>
    ''' Builds the 1010 line field by field. The base line has REG plus nine indicators; leiaute 13
    ''' and above adds three fixed N fields, and leiaute 14 and above adds one more. NoLeiaute 12
    ''' therefore gives 10 fields, 13 gives 13, and 14 gives 14.
    ''' </summary>
    Private Sub _geraRegistro1010(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByRef NoLeiaute As Integer, ByRef DtInventarioApuracaoST As Date?, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Try
            Dim _linha As String = String.Empty
            _linha &= "|1010|" ' REG
            _linha &= "N|" ' IND_EXP
            _linha &= "N|" ' IND_CCRF
            ' IND_COMB follows the company's IcVendeCombustiveis flag: S when it is True and N
            ' otherwise.
            If Contexto.EmpresaUsuariaBO.IcVendeCombustiveis = True Then
                _linha &= "S|" ' IND_COMB
            Else
                _linha &= "N|" ' IND_COMB
            End If
            _linha &= "N|" ' IND_USINA   - texto informativo (N = não há informação; S = existe informações)
            _linha &= "N|" ' IND_VA
            _linha &= "N|" ' IND_EE   - texto informativo (N = não há informação; S = existe informações)
            ' This runs the same _existeRegistro1600 query used by ExisteRegistrosBloco1. With the
            ' same dates, IND_CART agrees with the result of that check behind record 1001.
            If _existeRegistro1600(DtInicio, DtFinal) Then
                _linha &= "S|" ' IND_CART
            Else
                _linha &= "N|" ' IND_CART
            End If
            _linha &= "N|" ' IND_FORM
            _linha &= "N|" ' IND_AER
            'Leiaute 12 a 13
            If NoLeiaute >= 13 Then
                _linha &= "N|"
                _linha &= "N|"
                _linha &= "N|"
            End If

            'Leiaute 14
            If NoLeiaute >= 14 Then
                ' The last field is S when DtInventarioApuracaoST has a value and N when it is
                ' Nothing.
                If DtInventarioApuracaoST.HasValue Then
                    _linha &= "S|"
                Else
                    _linha &= "N|"
                End If
            End If
            ConteudoArquivoStringBuilder.AppendLine(_linha)
            QtLinhasBloco1 += 1
            QtRegistro1010 += 1
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros 1010 (Obrigatoriedade de registros); " & ex.Message)
        End Try
    End Sub

#End Region

End Class
