' Manages the stored entry data of an inbound invoice (nota de entrada) and checks it for
' consistency. The public methods open the shared BDados connection, delegate to an underscored
' internal method, and close the connection in Finally. The internal methods assume the connection
' is already open and either read through the DAL from FabricaDeDados or load and save item,
' discharge and Kardex objects bound to the same BDados. The validation routines gather every
' divergence into one message and throw a single exception, and the calculation routines
' accumulate totals over the invoice items.
Imports System.Math
Imports BriviLio.Valor.Comum

Partial Public Class NotaEntradaBP

#Region "Metodos Públicos"

    Public Function ExcluirRegistroDeEntradaICMS(RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO) As RegistroDeEntradaICMSBO
        Try
            ' The connection opens before delegating, and the Finally block closes it even when
            ' the internal call throws or after Return has picked its value.
            BDados.AbrirConexao()
            Return _excluirRegistroDeEntradaICMS(RegistroDeEntradaICMSBO)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The parameters have no declared type, so they reach _consultarRegistroDeEntradaICMS as
    ''' Object and are converted there.
    ''' </summary>
    Public Function ConsultarRegistroDeEntradaICMS(CdPessoaUsuaria, NoEntrada) As List(Of RegistroDeEntradaICMSBO)
        Try
            BDados.AbrirConexao()
            Return _consultarRegistroDeEntradaICMS(CdPessoaUsuaria, NoEntrada)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The eight arguments together pick one ICMS entry record: CFOP, person, user company, invoice
    ''' type, year, document number, month and ICMS rate.
    ''' </summary>
    Public Function ObterRegistroDeEntradaICMS(ByVal CdCfop As Integer, ByVal CdPessoa As Integer, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Byte, ByVal NoAno As Integer, ByVal NoDocumentoFiscal As Integer, ByVal NoMes As Integer, ByVal TxIcms As Decimal) As RegistroDeEntradaICMSBO
        Try
            BDados.AbrirConexao()
            Return _obterRegistroDeEntradaICMS(CdCfop, CdPessoa, CdPessoaUsuaria, CdTipoNF, NoAno, NoDocumentoFiscal, NoMes, TxIcms)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Metodos Internos"

    Friend Sub _validarRegistroDeEntrada(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        ' For an Integer parameter, comparing with Nothing is the same as comparing with 0, so
        ' both checks reject a zero key.
        If CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
        If NoEntrada = 0 Then Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código NoEntrada para pesquisa")
        Dim _itens As New List(Of ItemNotaEntradaBO)
        Dim _Erros As String = String.Empty
        Dim _totalDiversos As Integer = 0
        ' The rows come from _registroDeSaidaInconsistente, and the difference is tested here with
        ' a tolerance of 0.01, so cent-level rounding is not reported.
        _itens = _registroDeSaidaInconsistente(CdPessoaUsuaria, NoEntrada)
        For Each Item In _itens
            If System.Math.Abs(Item.VlContabil - Item.VlContrapartida) > 0.01 Then
                ' Entries are separated by a comma and a carriage return and numbered with two
                ' digits, for example "01) ..." then ",\r02) ...".
                If _Erros <> "" Then _Erros = _Erros & "," & Chr(13)
                _totalDiversos = _totalDiversos + 1
                _Erros = _Erros & Format(_totalDiversos, "00") & ") " & "Erro na nos dados do registro de saída, Item:" & Item.NoItem & ", Valor Contábil:" & Format(Item.VlContabil, "###,###,##0.00") & ", Contrapartida:" & Format(Item.VlContrapartida, "###,###,##0.00")
            End If
        Next
        ' One error throws as "Erro : ..." and several throw as "Erros:" followed by a carriage
        ' return and the list. When nothing diverges, the method returns normally.
        If _totalDiversos = 1 Then
            Throw New Exception("Erro : " & _Erros)
        ElseIf _totalDiversos > 1 Then
            Throw New Exception("Erros:" & Chr(13) & _Erros)
        End If

    End Sub

    Friend Sub _conferirDescargaComItens(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        Dim _item As New List(Of ItemNotaEntradaBO)
        Dim _descarga As New List(Of DescargaBO)
        Dim _mensagem As String = String.Empty
        Dim _produto As Long
        Dim _somaQuantidadeItem As Single
        Dim _somaQuantidadeDescarga As Single

        ' Conferência de divergencia no combustivel
        ' Avaliar se nota possuir combustiveis no item
        _item = Me.ItemNotaEntradaBP()._itensAgrupadoPorCombustivel(CdPessoaUsuaria, NoEntrada)
        ' If the invoice has no fuel items, there is nothing to compare and no exception is
        ' raised.
        If _item.Count = 0 Then Exit Sub
        For Each I As ItemNotaEntradaBO In _item
            _produto = I.CdProdutoItem
            _somaQuantidadeItem = I.SomaQtUnidadeItem
            _somaQuantidadeDescarga = 0
            _descarga = Me.DescargaBP()._somaDescargaDeUmProduto(CdPessoaUsuaria, NoEntrada, I.CdProdutoItem)
            ' This first pass uses only the first row that _somaDescargaDeUmProduto returns. If no
            ' discharge exists, the discharge total stays 0, so every fuel item with a quantity is
            ' reported.
            If _descarga.Count > 0 Then _somaQuantidadeDescarga = _descarga(0).SomaDeQtUnidadeDescarga

            ' The quantities are Single and are compared exactly, so any difference at all,
            ' however small, adds a line to the message.
            If _somaQuantidadeItem <> _somaQuantidadeDescarga Then
                If _mensagem <> "" Then _mensagem &= vbCr
                _mensagem &= "Divergencia entre item e descarga do produto:" & Format(_produto, "") & ", quantidade somada no(s) item(ns):" & Format(_somaQuantidadeItem, "") & ", na(s) descarga(s):" & Format(_somaQuantidadeDescarga, "")
            End If

        Next

        ' The second pass reloads the grouped items and adds up every discharge row of each
        ' product, so it also catches a mismatch that the first pass, reading only row 0, would
        ' not see.
        _item = Me.ItemNotaEntradaBP()._itensAgrupadoPorCombustivel(CdPessoaUsuaria, NoEntrada)
        _somaQuantidadeItem = 0
        For Each I As ItemNotaEntradaBO In _item
            _somaQuantidadeItem = I.SomaQtUnidadeItem
            _descarga = Me.DescargaBP()._somaDescargaDeUmProduto(CdPessoaUsuaria, NoEntrada, I.CdProdutoItem)
            _somaQuantidadeDescarga = 0
            For Each D As DescargaBO In _descarga
                _somaQuantidadeDescarga = _somaQuantidadeDescarga + D.SomaDeQtUnidadeDescarga
            Next
            If _somaQuantidadeItem <> _somaQuantidadeDescarga Then
                If _mensagem <> "" Then _mensagem &= vbCr
                _mensagem &= "Divergencia entre a soma dos itens e das descargas, quantidade somada no(s) item(ns):" & Format(_somaQuantidadeItem, "") & ", na(s) descarga(s):" & Format(_somaQuantidadeDescarga, "")
            End If
        Next

        ' The messages from both passes are joined with vbCr and raised as one exception, so the
        ' caller sees every divergence at once.
        If _mensagem <> "" Then
            Throw New Exception(_mensagem)
        End If
    End Sub

    ''' <summary>
    ''' This function only reads the item number, book value and counterpart value, and stores 0 for
    ''' any NULL column. _validarRegistroDeEntrada then compares the two values.
    ''' </summary>
    Friend Function _registroDeSaidaInconsistente(CdPessoaUsuaria, NoEntrada) As List(Of ItemNotaEntradaBO)
        Dim _dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        Dim _dr As Data.Common.DbDataReader = Nothing
        Dim _lista As New List(Of ItemNotaEntradaBO)
        Try
            _dr = _dal._registroDeSaidaInconsistente(BDados, CdPessoaUsuaria, NoEntrada)
            Do While (_dr.Read())
                Dim _Obj As New ItemNotaEntradaBO(BDados)
                With _Obj
                    ' Nao foi incluido o campo CdProduto, para que nao atrapalhe as consultas
                    If _dr("No_Item") Is DBNull.Value Then
                        .NoItem = 0
                    Else
                        .NoItem = _dr("No_Item")
                    End If
                    If _dr("Vl_Contabil") Is DBNull.Value Then
                        .VlContabil = 0
                    Else
                        .VlContabil = _dr("Vl_Contabil")
                    End If
                    If _dr("Vl_Contrapartida") Is DBNull.Value Then
                        .VlContrapartida = 0
                    Else
                        .VlContrapartida = _dr("Vl_Contrapartida")
                    End If
                End With
                _lista.Add(_Obj)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally whether reading succeeds or fails. The check for
            ' Nothing covers a DAL call that threw before it assigned the reader.
            If _dr IsNot Nothing Then _dr.Close()
        End Try
        Return _lista
    End Function

    ''' <summary>
    ''' The result is built by summing over every item from _consultarItemNotaEntrada. An invoice
    ''' with no items returns all totals at 0.
    ''' </summary>
    Friend Function _calcularValoresNota(CdPessoaUsuaria As Integer, NoEntrada As Integer) As ValoresCalculadosVO
        Dim _item As New List(Of ItemNotaEntradaBO)
        Dim _totalSemDesconto As Decimal = 0

        _item = _consultarItemNotaEntrada(CdPessoaUsuaria, NoEntrada)

        Dim _Retorno As New ValoresCalculadosVO

        With _Retorno
            .VlBasCalIcms = 0
            .VlIcms = 0
            .VlBaseCalculoIcmsSt = 0
            .VlIcmsST = 0
            .VlIcmsSTAnterior = 0
            .VlIPI = 0
            .VlTotal = 0
            .VlTotProd = 0

            For Each _nota In _item
                ' Net item value. It is the item total, minus the share of the general discount,
                ' plus the share of the general surcharge, minus the item discount, minus the
                ' percent discount. With total 100, quantity 2, discount share 1, surcharge share
                ' 0.5, item discount 4 and 10%: 100 - 2 + 1 - 4 - 10 = 85. The CDec term keeps the
                ' item discount at full precision instead of rounding it to Single.
                _totalSemDesconto = _nota.VlTotalItem - ( _
                        _nota.QtUnidadeItem * _nota.VlRateioDescontoGeral) + ( _
                        _nota.QtUnidadeItem * _nota.VlRateioAcrescimoGeral) - ( _
                        _nota.QtUnidadeItem * CDec(CDbl(_nota.VlDescontoItem) / _nota.QtUnidadeItem)) - (( _
                        _nota.VlTotalItem * _nota.TxDescontoItem) / 100)

                ' ST base, ST ICMS, previous ST, IPI and the net product total add up for every
                ' item, whatever its tax situation code.
                .VlBaseCalculoIcmsSt += _nota.VlBaseCalculoIcmsSt
                .VlIcmsST += _nota.VlIcmsSTItem
                .VlIcmsSTAnterior += _nota.VlIcmsStAnterior
                .VlTotProd += _totalSemDesconto
                .VlIPI += _nota.VlIpiItem

                ' Only the codes 000, 010, 020, 070, 100, 110, 120, 170, 200, 210, 220 and 270 add
                ' the net value to the ICMS base and net times TxIcms / 100 to VlIcms. For
                ' example, a net of 85 at a rate of 18 adds 85 to the base and 15.3 to VlIcms. The
                ' listed empty cases and any code not listed add nothing to the ICMS base.
                Select Case _nota.NoSitTributaria
                    Case "000"
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "010"
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "020"
                        ' Codes 020, 070, 120, 170, 220 and 270 also set
                        ' IcTemItemComReducaoBaseCalculo. The net value still goes into the base
                        ' unchanged here.
                        .IcTemItemComReducaoBaseCalculo = True
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "030"

                    Case "040"

                    Case "041"

                    Case "050"

                    Case "051"

                    Case "060"

                    Case "070"
                        .IcTemItemComReducaoBaseCalculo = True
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "090"

                    Case "100"
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "110"
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "120"
                        .IcTemItemComReducaoBaseCalculo = True
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "130"

                    Case "140"

                    Case "141"

                    Case "150"

                    Case "151"

                    Case "160"

                    Case "170"
                        .IcTemItemComReducaoBaseCalculo = True
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "190"

                    Case "200"
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "210"
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "220"
                        .IcTemItemComReducaoBaseCalculo = True
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "230"

                    Case "240"

                    Case "241"

                    Case "250"

                    Case "251"

                    Case "260"

                    Case "270"
                        .IcTemItemComReducaoBaseCalculo = True
                        .VlBasCalIcms = .VlBasCalIcms + _totalSemDesconto
                        .VlIcms = .VlIcms + ((_totalSemDesconto * _nota.TxIcms) / 100)
                    Case "290"

                End Select

            Next
        End With

        Return _Retorno
    End Function

    ''' <summary>
    ''' Confere o lançamento no Kardex usado na nota de entrada
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoEntrada"></param>
    ''' <remarks></remarks>
    ''' 
    ''' Utilizada na Finalização do registro de entrada (Assistente de lançãento)
    ''' 
    Friend Function _conferirLancamentoKardex(CdPessoaUsuaria As Integer, NoEntrada As Integer) As Boolean
        Dim lista As New List(Of ItemNotaEntradaBO)
        ' Each item is reloaded in full with _consultar before its own Kardex check runs, so the
        ' check works on the stored row and not on the partial list entry.
        lista = Me.ItemNotaEntradaBP()._itens(CdPessoaUsuaria, NoEntrada)

        For Each Item As ItemNotaEntradaBO In lista

            With Item
                .CdPessoaUsuaria = Item.CdPessoaUsuaria
                .NoEntrada = Item.NoEntrada
                .NoItem = Item.NoItem
                ._consultar()
                ._conferirLancamentoKardex()            ' Confere o lançamento no Kardex
            End With

        Next

        ' The result is always True. A problem found by an item check can only reach the caller as
        ' an exception thrown from inside the loop.
        Return True

    End Function

    Friend Function _rateioFreteCRTC(NotaEntradaBO As NotaEntradaBO) As Boolean
        Dim _Itens As List(Of ItemNotaEntradaBO)
        Dim _TodosOsItens As Decimal = 0
        Dim _total As Decimal = 0
        Dim _meio As Decimal = 0
        Dim _RateioPendente As Decimal = 0

        ' Caso o valor do frete seja zero e nao tenha rateioFreteCRTC não faz nada
        If NotaEntradaBO.VlFreteCTRC = 0 AndAlso Me.ItemNotaEntradaBP()._existeRateioFreteCRTCNosItens(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada) = False Then Return True

        _Itens = Me.ItemNotaEntradaBP()._itens(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.NoEntrada)

        ' The split weight is the sum of VlTotalItem over all items, taken before any item
        ' changes.
        For Each _Item In _Itens
            _TodosOsItens = _TodosOsItens + _Item.VlTotalItem
        Next

        _total = _TodosOsItens
        _meio = NotaEntradaBO.VlFreteCTRC
        _RateioPendente = 0
        For Each Item In _Itens
            With Item
                .CdPessoaUsuaria = Item.CdPessoaUsuaria
                .NoEntrada = Item.NoEntrada
                .NoItem = Item.NoItem
                ._consultar()
                ' This reduces to VlUnitNota * remaining freight / remaining total. Both
                ' remainders shrink after each item, so the last item absorbs the rounding left
                ' over. For example, with freight 10 and items of (unit 15, qty 2, total 30) and
                ' (unit 70, qty 1, total 70): item 1 gets 1.5 and the remainder becomes 10 - 3.00
                ' = 7 over 70, so item 2 gets 7.
                .VlFrete = Round(Item.VlUnitNota - (Item.VlUnitNota * (1 - (_meio / _total))), 6)
                _total -= Item.VlTotalItem
                ' The amount subtracted is rounded to 2 decimals, the money actually given to the
                ' item, while the unit freight keeps 6 decimals.
                _meio -= Round(.VlFrete * Item.QtUnidadeItem, 2)
                ._alterar()
            End With
        Next
        Return True
    End Function

    ''' <summary>
    ''' Caso Detecte problema de sequencia na numeração
    ''' dos itens, irá ajustar, colocando em sequencia.
    ''' </summary>
    Friend Sub _verificarSequenciaDeItens(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        Dim _detectouProblema As Boolean

        ' The renumbering query only runs when the item count and the item numbers disagree.
        _detectouProblema = Me.ItemNotaEntradaBP()._quantidadeItemENumeroItemEstaoDiferente(CdPessoaUsuaria, NoEntrada)

        If _detectouProblema = True Then
            Dim _Item As List(Of ItemNotaEntradaBO)
            _Item = Me.ItemNotaEntradaBP()._consultarNotaComItemForaDaSequencia(CdPessoaUsuaria, NoEntrada)
            For Each IT As ItemNotaEntradaBO In _Item
                ' Only items whose current number differs from the number proposed by
                ' _consultarNotaComItemForaDaSequencia are renumbered. Items already in place are
                ' not touched.
                If IT.NoItem <> IT.NoItemNovo Then
                    Me.ItemNotaEntradaBP()._corrigirNumeroDoItem(IT.CdPessoaUsuaria, IT.NoEntrada, IT.NoItem, IT.NoItemNovo)
                End If
            Next
        End If
    End Sub

    Private Sub _verificarCFOP(NotaEntradaBO As NotaEntradaBO)
        Dim ret As Boolean = Me.ItemNotaEntradaBP()._verificarCFOP(NotaEntradaBO)

        ' The error text depends on whether the note's person has the same UF as the user company:
        ' same UF gives the state message, a different UF gives the interstate message.
        If ret = False Then
            If NotaEntradaBO._obterPessoa(False).CdUF = Contexto.EmpresaUsuariaBO._obterPessoa(False).CdUF Then
                Throw New Exception("Exite Item com CFOP incorreto para operação estadual")
            Else
                Throw New Exception("Exite Item com CFOP incorreto para operação interestadual")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The recalculation of the final unit value happens entirely in the DAL call, on the open
    ''' BDados connection.
    ''' </summary>
    Private Sub _atualizarValorUnitarioFinal(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        Dim _dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        With _dal
            ._atualizarValorUnitarioFinal(BDados, CdPessoaUsuaria, NoEntrada)
        End With
    End Sub

    Private Sub _corrigirDataKardex(NotaEntradaBO As NotaEntradaBO)
        ' Only the Kardex entries that _ItemNotaEntradaKardexDivergente returns for this note and
        ' supplier are rewritten.
        Dim itens As List(Of ItemNotaEntradaBO) = _ItemNotaEntradaKardexDivergente(NotaEntradaBO.CdPessoaUsuaria, NotaEntradaBO.CdTipoNF, NotaEntradaBO.NoEntrada, NotaEntradaBO.CdFornecedor)
        ' One KardexBO is reused for every entry. Setting its keys and calling _consultar in each
        ' pass reloads it, so no data carries over from the previous entry.
        Dim _Kardex As New KardexBO(BDados)
        For Each Item As ItemNotaEntradaBO In itens
            With _Kardex
                .CdPessoaUsuaria = Item.CdPessoaUsuaria
                .CdKardex = Item.CdKardex
                ._consultar()
                ' The movement date is set to the note's delivery date, which keeps the stock
                ' ledger aligned with the entry.
                .DtMovimento = NotaEntradaBO.DtEntrega
                ._alterar()
            End With
        Next

    End Sub

    Friend Function _ItemNotaEntradaKardexDivergente(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoEntrada As Integer, CdFornecedor As Integer) As List(Of ItemNotaEntradaBO)
        Dim _dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        Dim _dr As Data.Common.DbDataReader = Nothing
        Dim _lista As New List(Of ItemNotaEntradaBO)
        Try
            ' Only the user company code and Kardex code are read. NULL columns become 0, so a row
            ' with a NULL Kardex code produces an object with CdKardex 0.
            _dr = _dal._ItemNotaEntradaKardexDivergente(BDados, CdPessoaUsuaria, CdTipoNF, NoEntrada, CdFornecedor)
            Do While (_dr.Read())
                Dim _Obj As New ItemNotaEntradaBO(BDados)
                With _Obj
                    ' Nao foi incluido o campo CdProduto, para que nao atrapalhe as consultas
                    If _dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")
                    End If
                    If _dr("Cd_Kardex") Is DBNull.Value Then
                        .CdKardex = 0
                    Else
                        .CdKardex = _dr("Cd_Kardex")
                    End If
                End With
                _lista.Add(_Obj)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then _dr.Close()
        End Try
        Return _lista
    End Function

    Friend Sub _atualizarIcmsStNoProduto(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoEntrada As Integer, CdFornecedor As Integer)
        Dim _dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        With _dal
            ._atualizarIcmsStNoProduto(BDados, CdPessoaUsuaria, CdTipoNF, NoEntrada, CdFornecedor)
        End With
    End Sub

    Friend Sub _incluirLancamentoContaGerencial(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        Dim _dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        With _dal
            ._incluirLancamentoContaGerencial(BDados, CdPessoaUsuaria, NoEntrada)
        End With
    End Sub

    ''' <summary>
    ''' The sum is computed by the DAL and returned unchanged, with no conversion or rounding here.
    ''' </summary>
    Friend Function _somarLancamentoContaGerencial(CdPessoaUsuaria As Integer, NoEntrada As Integer) As Decimal
        Dim _dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        With _dal
            Return ._somarLancamentoContaGerencial(BDados, CdPessoaUsuaria, NoEntrada)
        End With
    End Function

    Private Sub _excluirLancamentoContaGerencial(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        Dim _dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        With _dal
            ._excluirLancamentoContaGerencial(BDados, CdPessoaUsuaria, NoEntrada)
        End With
    End Sub

#End Region

#Region "ItemNotaEntrada"

    Friend Function _salvarItemNotaEntradaObjeto(ItemNotaEntradaBO As ItemNotaEntradaBO) As ItemNotaEntradaBO
        ' Modificação:              Alterado para atualizar cod cst PIS na gravação
        With ItemNotaEntradaBO
            ' Alterado para corrigir erro do computador do parceiro, se for transf produto não tem que gravar CstPISCofins
            ' pois não terá grupo tributário nem FECP
            If Not .CdOperacao = 96 Then     ' Código Transf entre locais
                ' A CST that is already set is kept. Only an empty value is filled from the entry
                ' CST of the product's PIS tax group.
                If .NoCstPisCofins = Nothing Then
                    .NoCstPisCofins = ._obterProdutoBO(False)._obterGrupoTributacaoPis(False).NoCstEntrada
                End If
            End If
            ' _salvar runs for every item, including transfers (operation 96), which skip only the
            ' CST lookup.
            ._salvar()
            Return ItemNotaEntradaBO
        End With
    End Function

    ''' <summary>
    ''' The item is read with _consultar before _excluir, so the object being deleted holds the full
    ''' stored row for the given three keys.
    ''' </summary>
    Friend Sub _excluirItemNotaEntrada(CdPessoaUsuaria As Integer, NoEntrada As Integer, NoItem As Integer)
        Dim _ItemNotaEntrada As New ItemNotaEntradaBO(BDados)
        With _ItemNotaEntrada
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoEntrada = NoEntrada
            .NoItem = NoItem
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' This overload removes every item of the entry. Each listed item is bound to the current
    ''' BDados and reloaded before it is deleted. An entry with no items does nothing.
    ''' </summary>
    Friend Sub _excluirItemNotaEntrada(CdPessoaUsuaria As Integer, NoEntrada As Integer)
        Dim _ItemNotaEntrada As List(Of ItemNotaEntradaBO)
        _ItemNotaEntrada = Me._consultarItemNotaEntrada(CdPessoaUsuaria, NoEntrada)
        For Each _Item As ItemNotaEntradaBO In _ItemNotaEntrada
            With _Item
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub
#End Region

End Class
