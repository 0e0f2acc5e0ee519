' Fills the daily fuel-book (LMC) record with its price list, day and month sales totals and
' closing stock per pipe system. The price and sales methods each run one AbastecimentoBP query
' and write one field of the LmcBO passed in. The closing-stock routine walks the product's pipe
' systems in order and numbers them 1, 2, ... to choose LmcBO's numbered tank properties. For each
' system it either saves a pending LmcEmAndamentoBO record for later confirmation, or posts a
' Kardex loss or gain and lowers the system's stored difference. It then totals the per-tank
' closing stocks, and its Boolean result depends on how the last system was handled.
Imports BriviLio.Valor.Controlador
Imports System.Transactions
Imports BriviLio.Valor.Comum.Formularios
Imports System.Data.OleDb

Partial Public Class LmcBP

    ''' <summary>
    ''' Joins the prices returned for the user, product and LMC date with "; " and wraps them in
    ''' parentheses. The format gives two or three decimals with culture separators, so 5.5 and
    ''' 5.599 become "(5.50; 5.599)" under a dot-decimal culture. An empty list leaves DsPrecos as
    ''' "()".
    ''' </summary>
    Friend Sub _obterPrecos(ByRef LmcBO As LmcBO)
        Dim Precos As String = String.Empty
        Dim Abastecimento As New List(Of AbastecimentoBO)
        Abastecimento = AbastecimentoBP._precosCombustivel(LmcBO.CdPessoaUsuaria, LmcBO.CdProduto, LmcBO.DtLmc)

        For Each item In Abastecimento
            ' The separator is added only once Precos already holds a price, so the result never
            ' starts with "; ".
            If Precos <> "" Then
                Precos = Precos & "; "
            End If
            Precos = Precos & Trim(Format(item.VlPreco, "###,###,#0.00#"))
        Next

        LmcBO.DsPrecos = "(" & Precos & ")"

    End Sub

    ''' <summary>
    ''' Only row 0 of the aggregate query is read, and its SomaDeVlVenda becomes the day's sales
    ''' value. Every path returns True.
    ''' </summary>
    Friend Function _calculaVendaEmMoedaNoDia(ByRef LmcBO As LmcBO) As Boolean
        Dim TotalVendasNoDia As New List(Of AbastecimentoBO)

        TotalVendasNoDia = AbastecimentoBP._somaDosValoresVendidosDoProdutoNoDiaEmMoeda(LmcBO.CdPessoaUsuaria, LmcBO.CdProduto, LmcBO.DtLmc)

        ' With no rows, the value is set to zero instead of reading index 0, which would throw on
        ' an empty list.
        If TotalVendasNoDia.Count = 0 Then
            LmcBO.VlVendasDia = 0
            Return True
        End If

        LmcBO.VlVendasDia = TotalVendasNoDia(0).SomaDeVlVenda

        Return True

    End Function

    ''' <summary>
    ''' Same pattern as the day total, applied to the month-to-date sales in VlVendasAcuMes. No rows
    ''' gives 0, and every path returns True.
    ''' </summary>
    Friend Function _calculaVendaEmMoedaNoMes(ByRef LmcBO As LmcBO) As Boolean


        Dim TotalVendasNoMes As New List(Of AbastecimentoBO)

        TotalVendasNoMes = AbastecimentoBP._somaDosValoresVendidosDoProdutoNoMesEmMoeda(LmcBO.CdPessoaUsuaria, LmcBO.CdProduto, LmcBO.DtLmc)

        If TotalVendasNoMes.Count = 0 Then
            LmcBO.VlVendasAcuMes = 0
            Return True
        End If

        LmcBO.VlVendasAcuMes = TotalVendasNoMes(0).SomaDeVlVenda

        Return True
    End Function

    ''' <summary>
    ''' Runs once per pipe system of the product on the LMC date. It derives an allowed difference,
    ''' finds a closing stock through _buscarEstoque and checks it against tank capacity. It then
    ''' either records a pending LmcEmAndamentoBO or posts the adjustment to Kardex and the pipe
    ''' system. It returns False when the last system ends with an existing or newly saved pending
    ''' record, and True otherwise, including when the list is empty.
    ''' </summary>
    Friend Function _calcularEstoqueDeFechamento(ByRef LmcBO As LmcBO, ByRef IcIgnorarEstoqueAcimaCapacidade As Boolean, ByRef IcPerguntarDiferencaAcimaPermitido As Boolean) As Boolean

        ' One-based position of the current system. It builds the numbered property names and
        ' detects the last system by comparison with the list count.
        Dim _contaTubulacao As Integer = 0
        ' Starts each pass as a fraction of book stock and may be narrowed to the system's own
        ' difference.
        Dim _tmpDiferencaPermitida As Double
        Dim _tmpEstoqueEscritural As Double
        Dim _tmpEstoqueProurado As Double
        Dim _tmpEstoqueEncontrado As Double
        ' Declared outside the loop, but both branches assign it on every pass before it is read,
        ' so no value carries over.
        Dim _tmpIcDiferencaMenorQuePermitido As Boolean
        Dim _tmpDiferencaTotal As Double

        ' A single Kardex object and a single pipe-system object serve every pass. Their fields
        ' are reassigned each time before _incluir or _consultar.
        Dim _kardex As New KardexBO(BDados)
        Dim _lstSisTubulacao As New List(Of SisTubulacaoBO)
        Dim _sisTubulacao As New SisTubulacaoBO(BDados)
        Dim _lmcEmAberto As New LmcEmAndamentoBO(BDados)

        _lstSisTubulacao = SisTubulacaoBP._sistemasDeTubulacaoDoProduto(LmcBO.CdPessoaUsuaria, LmcBO.CdProduto, LmcBO.DtLmc, 0)

        For Each _Itens In _lstSisTubulacao

            _contaTubulacao = _contaTubulacao + 1
            _tmpEstoqueEscritural = 0
            _tmpDiferencaPermitida = 0
            _tmpEstoqueEncontrado = 0
            _tmpDiferencaTotal = 0

            ' Format(1, "##") yields "1", so the names run NmEstFecTanq1, NmEstFecTanq2 and so on.
            ' Each suffix must name an existing LmcBO property for CallByName to succeed.
            CallByName(LmcBO, "NmEstFecTanq" & Format(_contaTubulacao, "##"), CallType.Let, _tanquesLigadosAoSistemaDeTubulacao(_Itens.CdPessoaUsuaria, _Itens.CdSisTubulacao))

            _tmpEstoqueEscritural = _buscarEstoqueParaSistemaDeTubulacao(_Itens.CdPessoaUsuaria, _Itens.CdSisTubulacao, LmcBO.DtLmc)
            ' Example: book stock 10000 and TxMaxPerdaSobra 0.6 give 10000 * 0.006 - 1 = 59. A
            ' book stock of 0 gives -1, which no Math.Abs value is smaller than, so the flag is
            ' then False.
            _tmpDiferencaPermitida = _tmpEstoqueEscritural * (Contexto.EmpresaUsuariaBO.TxMaxPerdaSobra / 100) - 1

            If _Itens.QtDiferenca >= 0 Then

                ' Example with 59 allowed: QtDiferenca 20 narrows the allowance to 20 and sets the
                ' flag, so the search target is 10020. QtDiferenca 100 keeps 59 and clears the
                ' flag, so the target is 10059.
                If Math.Abs(_Itens.QtDiferenca) < _tmpDiferencaPermitida Then
                    _tmpDiferencaPermitida = _Itens.QtDiferenca
                    _tmpIcDiferencaMenorQuePermitido = True
                Else
                    _tmpIcDiferencaMenorQuePermitido = False
                End If

                _tmpEstoqueProurado = _tmpEstoqueEscritural + _tmpDiferencaPermitida
                ' The target goes in the first argument for a positive difference and in the
                ' second for a negative one.
                _tmpEstoqueEncontrado = _buscarEstoque(_tmpEstoqueProurado, 0)

            Else

                ' Negative difference: the allowance is compared and stored as a magnitude, then
                ' subtracted from book stock. With -20 and 59 allowed, the target is 9980.
                If Math.Abs(_Itens.QtDiferenca) < _tmpDiferencaPermitida Then
                    _tmpDiferencaPermitida = Math.Abs(_Itens.QtDiferenca)
                    _tmpIcDiferencaMenorQuePermitido = True
                Else
                    _tmpIcDiferencaMenorQuePermitido = False
                End If

                _tmpEstoqueProurado = _tmpEstoqueEscritural - _tmpDiferencaPermitida
                _tmpEstoqueEncontrado = _buscarEstoque(0, _tmpEstoqueProurado)

            End If

            ' The capacity check is skipped when the caller chose to ignore it or when the system
            ' reports no capacity (zero or less). Otherwise a found stock above capacity aborts
            ' with a message naming the tanks.
            If IcIgnorarEstoqueAcimaCapacidade = False Then
                If _Itens.SomaDeQtCapacidade > 0 Then

                    If _tmpEstoqueEncontrado > _Itens.SomaDeQtCapacidade Then
                        Throw New Exception("A quantidade de combustível em estoque ultrapassou a capacidade do :" & _tanquesLigadosAoSistemaDeTubulacao(_Itens.CdPessoaUsuaria, _Itens.CdSisTubulacao) & ". Estoque:" & Format(_tmpEstoqueEncontrado, "###,###,##0") & ", capacidade:" & Format(_Itens.SomaDeQtCapacidade, "###,###,##0") & ".")
                    End If

                End If
            End If

            ' A fresh copy of the LMC header is built on every pass, so fields set for one system
            ' do not leak into the next.
            _lmcEmAberto = _passarParamentoLmcEmAndamentoBO(LmcBO)
            ' CdSisTubulacao is not among the copied fields, so it is set here before _existe is
            ' consulted.
            _lmcEmAberto.CdSisTubulacao = _Itens.CdSisTubulacao

            ' When a pending record already exists, nothing is posted for this system. Reaching it
            ' on the last system makes the method return False without totalling.
            If _lmcEmAberto._existe = True Then
                If _contaTubulacao = _lstSisTubulacao.Count Then
                    Return False
                End If
            Else

                ' caso positivo = entrada
                ' caso negativo = saida 

                If IcPerguntarDiferencaAcimaPermitido = True Then

                    ' The five observation lines are concatenated with no separator to form the
                    ' justification, and Trim later strips only the outer spaces.
                    Dim _tmpObservacao As String = ""
                    _tmpObservacao = _tmpObservacao & LmcBO.DsObservacao1
                    _tmpObservacao = _tmpObservacao & LmcBO.DsObservacao2
                    _tmpObservacao = _tmpObservacao & LmcBO.DsObservacao3
                    _tmpObservacao = _tmpObservacao & LmcBO.DsObservacao4
                    _tmpObservacao = _tmpObservacao & LmcBO.DsObservacao5

                    With _lmcEmAberto
                        .CdPessoaUsuaria = LmcBO.CdPessoaUsuaria
                        .DtLmc = LmcBO.DtLmc
                        .CdSisTubulacao = _Itens.CdSisTubulacao
                        .NmProduto = _Itens.NmProduto
                        .QtEstoqueEscritural = Format(_tmpEstoqueEscritural, "###,###,##0.000")
                        ' Shows the closing stock that would result if the full reconciliation
                        ' difference were applied, which is not necessarily the stock that was
                        ' found.
                        .QtEstoqueFechamento = Format(_tmpEstoqueEscritural + _Itens.QtDiferenca, "###,###,##0.000")
                        .DsTanques = _tanquesLigadosAoSistemaDeTubulacao(_Itens.CdPessoaUsuaria, _Itens.CdSisTubulacao)
                        .QtEstoqueSisTubulacaoAntesAlteracao = _tmpEstoqueEscritural
                        ' Within the allowance, the permitted figure equals the difference itself.
                        ' Otherwise it shows found minus book stock, for example 10059 - 10000 =
                        ' 59 against a difference of 100.
                        If _tmpIcDiferencaMenorQuePermitido = True Then
                            .QtDiferencaConstatada = Format(_Itens.QtDiferenca, "###,###,##0.0##")
                            .QtDifrencaPermitida = Format(_Itens.QtDiferenca, "###,###,##0.0##")
                            .IcDiferencaMenorQuePermitido = True
                        Else
                            .QtDiferencaConstatada = Format(_Itens.QtDiferenca, "###,###,##0.0##")
                            .QtDifrencaPermitida = Format(_tmpEstoqueEncontrado - _tmpEstoqueEscritural, "###,###,##0.0##")
                            .IcDiferencaMenorQuePermitido = False
                        End If
                        .QtDiferencaAConsiderar = Format(_Itens.QtDiferenca, "###,###,##0.0##")
                        ' Unlike the formatted text fields, this one holds the numeric adjustment
                        ' that would be applied.
                        .QtDiferenca = _tmpEstoqueEncontrado - _tmpEstoqueEscritural
                        ' Every system except the last is marked so the pending set is not treated
                        ' as complete, and IcNaoConcluir is left unset on the last one.
                        If _contaTubulacao < _lstSisTubulacao.Count Then
                            .IcNaoConcluir = True
                        End If
                        .DsJustificativa = Trim(_tmpObservacao)
                        ._salvar()
                    End With


                    ' After the last system's record is saved the method returns False. Earlier
                    ' systems continue the loop, so later systems may still be posted directly.
                    If _contaTubulacao = _lstSisTubulacao.Count Then
                        Return False
                    End If

                Else

                    ' This is the adjustment actually applied, and its sign decides between a gain
                    ' and a loss entry.
                    _tmpDiferencaTotal = _tmpEstoqueEncontrado - _tmpEstoqueEscritural

                    ' The prompt appears only when the signs disagree, the applied amount exceeds
                    ' 30 and the two magnitudes differ by more than 30. For example, a difference
                    ' of 50 with a total of -40 passes silently (|50 - 40| = 10), while 80 with
                    ' -40 prompts. The default button is No, and No aborts.
                    If _Itens.QtDiferenca > 0 And (_tmpDiferencaTotal) < 0 And Math.Abs(_tmpDiferencaTotal) > 30 And Math.Abs(Math.Abs(_Itens.QtDiferenca) - Math.Abs(_tmpDiferencaTotal)) > 30 Then
                        If MsgBox("Na conciliação foi identificado diferença positiva, o LMC está sendo fechado com uma diferença negativa, deseja continuar?", MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Continuar?") = MsgBoxResult.No Then
                            Throw New Exception("Na conciliação foi identificado diferença positiva, o LMC está sendo fechado com uma diferença negativa, tente novamente, se o problema persistir solicite orientação ao suporte técnico")

                        End If
                    ElseIf _Itens.QtDiferenca < 0 And (_tmpDiferencaTotal) > 0 And Math.Abs(_tmpDiferencaTotal) > 30 And Math.Abs(Math.Abs(_Itens.QtDiferenca) - Math.Abs(_tmpDiferencaTotal)) > 30 Then
                        If MsgBox("Na conciliação foi identificado diferença negativa, o LMC está sendo fechado com uma diferença positiva, deseja continuar?", MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Continuar?") = MsgBoxResult.No Then
                            Throw New Exception("Na conciliação foi identificado diferença negativa, o LMC está sendo fechado com uma diferença positiva, tente novamente, se o problema persistir solicite orientação ao suporte técnico")
                        End If
                    End If

                    ' A zero total posts no Kardex movement, but the pipe-system update and the
                    ' tank quantity below still run.
                    If _tmpDiferencaTotal > 0 Then
                        With _kardex
                            .CdPessoaUsuaria = _Itens.CdPessoaUsuaria
                            .CdProduto = _Itens.CdProduto
                            .CdAlmoxarifado = 1
                            .CdSisTubulacao = _Itens.CdSisTubulacao
                            .DtMovimento = LmcBO.DtLmc
                            .CdTipoMovimentoKardex = Enumerador.TipoMovimentoKardex.Sobra 'lmc ajuste sobra
                            .QtUnidade = _tmpDiferencaTotal
                            .VlUnitario = 0
                            .CdTipoKardex = Enumerador.TipoKardex.ProdutoPVenda
                            ._incluir()
                        End With

                    ElseIf _tmpDiferencaTotal < 0 Then
                        With _kardex
                            .CdPessoaUsuaria = _Itens.CdPessoaUsuaria
                            .CdProduto = _Itens.CdProduto
                            .CdAlmoxarifado = 1
                            .CdSisTubulacao = _Itens.CdSisTubulacao
                            .DtMovimento = LmcBO.DtLmc
                            .CdTipoMovimentoKardex = Enumerador.TipoMovimentoKardex.Perda 'lmc ajuste perda
                            ' The loss is recorded as a positive quantity, with its direction
                            ' carried by the Perda movement type.
                            .QtUnidade = _tmpDiferencaTotal * -1
                            .VlUnitario = 0
                            .CdTipoKardex = Enumerador.TipoKardex.ProdutoPVenda
                            ._incluir()
                        End With
                    End If

                    ' The stored record is reloaded before the applied amount is subtracted from
                    ' it. A stored difference of 100 with 59 applied leaves 41 for later days.
                    With _sisTubulacao
                        .CdPessoaUsuaria = _Itens.CdPessoaUsuaria
                        .CdSisTubulacao = _Itens.CdSisTubulacao
                        ._consultar()
                        .QtDiferenca = .QtDiferenca - _tmpDiferencaTotal
                        ._alterar()
                    End With

                    ' The closing quantity is written only in the direct-posting path. Systems
                    ' left pending keep whatever value LmcBO already had.
                    CallByName(LmcBO, "QtEstFecTanq" & Format(_contaTubulacao, "##"), CallType.Let, _tmpEstoqueEncontrado)

                End If

            End If

        Next

        ' Only tank properties 1 to 6 are summed. Example: 4000 + 6000 gives 10000, and with book
        ' stock 10050 the losses and gains come to -50.
        LmcBO.QtTotEstFechamento = LmcBO.QtEstFecTanq1 + LmcBO.QtEstFecTanq2 + LmcBO.QtEstFecTanq3 + LmcBO.QtEstFecTanq4 + LmcBO.QtEstFecTanq5 + LmcBO.QtEstFecTanq6
        LmcBO.QtEstoqueFechamento = LmcBO.QtTotEstFechamento
        LmcBO.QtPerdasSobras = LmcBO.QtEstoqueFechamento - LmcBO.QtEstoqueEscritural

        Return True
    End Function

    ''' <summary>
    ''' Builds a new pending-LMC object by copying the LmcBO header, nozzle, tank, invoice and stock
    ''' fields. It takes LmcBO by value and does not modify it.
    ''' </summary>
    Private Function _passarParamentoLmcEmAndamentoBO(ByVal LmcBO As LmcBO) As LmcEmAndamentoBO
        Dim _lmcEmAberto As New LmcEmAndamentoBO(BDados)

        ' The copy leaves CdSisTubulacao and the pending-only fields unset, so the caller fills
        ' those in for each system.
        With _lmcEmAberto
            .CdPessoaUsuaria = LmcBO.CdPessoaUsuaria
            .CdProduto = LmcBO.CdProduto
            .DsObservacao1 = LmcBO.DsObservacao1
            .DsObservacao2 = LmcBO.DsObservacao2
            .DsObservacao3 = LmcBO.DsObservacao3
            .DsObservacao4 = LmcBO.DsObservacao4
            .DsObservacao5 = LmcBO.DsObservacao5
            .DsPrecos = LmcBO.DsPrecos
            .DtLmc = LmcBO.DtLmc
            .DtNF1 = LmcBO.DtNF1
            .DtNF2 = LmcBO.DtNF2
            .DtNF3 = LmcBO.DtNF3
            .DtNF4 = LmcBO.DtNF4
            .DtNF5 = LmcBO.DtNF5
            .DtNF6 = LmcBO.DtNF6
            .IcSincronizado = LmcBO.IcSincronizado
            .NmEstAbeTanq1 = LmcBO.NmEstAbeTanq1
            .NmEstAbeTanq2 = LmcBO.NmEstAbeTanq2
            .NmEstAbeTanq3 = LmcBO.NmEstAbeTanq3
            .NmEstAbeTanq4 = LmcBO.NmEstAbeTanq4
            .NmEstAbeTanq5 = LmcBO.NmEstAbeTanq5
            .NmEstAbeTanq6 = LmcBO.NmEstAbeTanq6
            .NmEstFecTanq1 = LmcBO.NmEstFecTanq1
            .NmEstFecTanq2 = LmcBO.NmEstFecTanq2
            .NmEstFecTanq3 = LmcBO.NmEstFecTanq3
            .NmEstFecTanq4 = LmcBO.NmEstFecTanq4
            .NmEstFecTanq5 = LmcBO.NmEstFecTanq5
            .NmEstFecTanq6 = LmcBO.NmEstFecTanq6
            .NoBico1 = LmcBO.NoBico1
            .NoBico10 = LmcBO.NoBico10
            .NoBico11 = LmcBO.NoBico11
            .NoBico12 = LmcBO.NoBico12
            .NoBico13 = LmcBO.NoBico13
            .NoBico14 = LmcBO.NoBico14
            .NoBico15 = LmcBO.NoBico15
            .NoBico16 = LmcBO.NoBico16
            .NoBico17 = LmcBO.NoBico17
            .NoBico18 = LmcBO.NoBico18
            .NoBico19 = LmcBO.NoBico19
            .NoBico2 = LmcBO.NoBico2
            .NoBico20 = LmcBO.NoBico20
            .NoBico3 = LmcBO.NoBico3
            .NoBico4 = LmcBO.NoBico4
            .NoBico5 = LmcBO.NoBico5
            .NoBico6 = LmcBO.NoBico6
            .NoBico7 = LmcBO.NoBico7
            .NoBico8 = LmcBO.NoBico8
            .NoBico9 = LmcBO.NoBico9
            .NoEncAbe1 = LmcBO.NoEncAbe1
            .NoEncAbe10 = LmcBO.NoEncAbe10
            .NoEncAbe11 = LmcBO.NoEncAbe11
            .NoEncAbe12 = LmcBO.NoEncAbe12
            .NoEncAbe13 = LmcBO.NoEncAbe13
            .NoEncAbe14 = LmcBO.NoEncAbe14
            .NoEncAbe15 = LmcBO.NoEncAbe15
            .NoEncAbe16 = LmcBO.NoEncAbe16
            .NoEncAbe17 = LmcBO.NoEncAbe17
            .NoEncAbe18 = LmcBO.NoEncAbe18
            .NoEncAbe19 = LmcBO.NoEncAbe19
            .NoEncAbe2 = LmcBO.NoEncAbe2
            .NoEncAbe20 = LmcBO.NoEncAbe20
            .NoEncAbe3 = LmcBO.NoEncAbe3
            .NoEncAbe4 = LmcBO.NoEncAbe4
            .NoEncAbe5 = LmcBO.NoEncAbe5
            .NoEncAbe6 = LmcBO.NoEncAbe6
            .NoEncAbe7 = LmcBO.NoEncAbe7
            .NoEncAbe8 = LmcBO.NoEncAbe8
            .NoEncAbe9 = LmcBO.NoEncAbe9
            .NoEncFec1 = LmcBO.NoEncFec1
            .NoEncFec10 = LmcBO.NoEncFec10
            .NoEncFec11 = LmcBO.NoEncFec11
            .NoEncFec12 = LmcBO.NoEncFec12
            .NoEncFec13 = LmcBO.NoEncFec13
            .NoEncFec14 = LmcBO.NoEncFec14
            .NoEncFec15 = LmcBO.NoEncFec15
            .NoEncFec16 = LmcBO.NoEncFec16
            .NoEncFec17 = LmcBO.NoEncFec17
            .NoEncFec18 = LmcBO.NoEncFec18
            .NoEncFec19 = LmcBO.NoEncFec19
            .NoEncFec2 = LmcBO.NoEncFec2
            .NoEncFec20 = LmcBO.NoEncFec20
            .NoEncFec3 = LmcBO.NoEncFec3
            .NoEncFec4 = LmcBO.NoEncFec4
            .NoEncFec5 = LmcBO.NoEncFec5
            .NoEncFec6 = LmcBO.NoEncFec6
            .NoEncFec7 = LmcBO.NoEncFec7
            .NoEncFec8 = LmcBO.NoEncFec8
            .NoEncFec9 = LmcBO.NoEncFec9
            .NoNF1 = LmcBO.NoNF1
            .NoNF2 = LmcBO.NoNF2
            .NoNF3 = LmcBO.NoNF3
            .NoNF4 = LmcBO.NoNF4
            .NoNF5 = LmcBO.NoNF5
            .NoNF6 = LmcBO.NoNF6
            .NoPagina = LmcBO.NoPagina
            .NoTanqDes1 = LmcBO.NoTanqDes1
            .NoTanqDes2 = LmcBO.NoTanqDes2
            .NoTanqDes3 = LmcBO.NoTanqDes3
            .NoTanqDes4 = LmcBO.NoTanqDes4
            .NoTanqDes5 = LmcBO.NoTanqDes5
            .NoTanqDes6 = LmcBO.NoTanqDes6
            .NoTanque1 = LmcBO.NoTanque1
            .NoTanque10 = LmcBO.NoTanque10
            .NoTanque11 = LmcBO.NoTanque11
            .NoTanque12 = LmcBO.NoTanque12
            .NoTanque13 = LmcBO.NoTanque13
            .NoTanque14 = LmcBO.NoTanque14
            .NoTanque15 = LmcBO.NoTanque15
            .NoTanque16 = LmcBO.NoTanque16
            .NoTanque17 = LmcBO.NoTanque17
            .NoTanque18 = LmcBO.NoTanque18
            .NoTanque19 = LmcBO.NoTanque19
            .NoTanque2 = LmcBO.NoTanque2
            .NoTanque20 = LmcBO.NoTanque20
            .NoTanque3 = LmcBO.NoTanque3
            .NoTanque4 = LmcBO.NoTanque4
            .NoTanque5 = LmcBO.NoTanque5
            .NoTanque6 = LmcBO.NoTanque6
            .NoTanque7 = LmcBO.NoTanque7
            .NoTanque8 = LmcBO.NoTanque8
            .NoTanque9 = LmcBO.NoTanque9
            .QtAfericoes1 = LmcBO.QtAfericoes1
            .QtAfericoes10 = LmcBO.QtAfericoes10
            .QtAfericoes11 = LmcBO.QtAfericoes11
            .QtAfericoes12 = LmcBO.QtAfericoes12
            .QtAfericoes13 = LmcBO.QtAfericoes13
            .QtAfericoes14 = LmcBO.QtAfericoes14
            .QtAfericoes15 = LmcBO.QtAfericoes15
            .QtAfericoes16 = LmcBO.QtAfericoes16
            .QtAfericoes17 = LmcBO.QtAfericoes17
            .QtAfericoes18 = LmcBO.QtAfericoes18
            .QtAfericoes19 = LmcBO.QtAfericoes19
            .QtAfericoes2 = LmcBO.QtAfericoes2
            .QtAfericoes20 = LmcBO.QtAfericoes20
            .QtAfericoes3 = LmcBO.QtAfericoes3
            .QtAfericoes4 = LmcBO.QtAfericoes4
            .QtAfericoes5 = LmcBO.QtAfericoes5
            .QtAfericoes6 = LmcBO.QtAfericoes6
            .QtAfericoes7 = LmcBO.QtAfericoes7
            .QtAfericoes8 = LmcBO.QtAfericoes8
            .QtAfericoes9 = LmcBO.QtAfericoes9
            .QtEstAbeTanq1 = LmcBO.QtEstAbeTanq1
            .QtEstAbeTanq2 = LmcBO.QtEstAbeTanq2
            .QtEstAbeTanq3 = LmcBO.QtEstAbeTanq3
            .QtEstAbeTanq4 = LmcBO.QtEstAbeTanq4
            .QtEstAbeTanq5 = LmcBO.QtEstAbeTanq5
            .QtEstAbeTanq6 = LmcBO.QtEstAbeTanq6
            .QtEstFecTanq1 = LmcBO.QtEstFecTanq1
            .QtEstFecTanq2 = LmcBO.QtEstFecTanq2
            .QtEstFecTanq3 = LmcBO.QtEstFecTanq3
            .QtEstFecTanq4 = LmcBO.QtEstFecTanq4
            .QtEstFecTanq5 = LmcBO.QtEstFecTanq5
            .QtEstFecTanq6 = LmcBO.QtEstFecTanq6
            .QtEstoqueEscritural = LmcBO.QtEstoqueEscritural
            .QtEstoqueFechamento = LmcBO.QtEstoqueFechamento
            .QtPerdasSobras = LmcBO.QtPerdasSobras
            .QtTotEstAbertura = LmcBO.QtTotEstAbertura
            .QtTotEstFechamento = LmcBO.QtTotEstFechamento
            .QtTotVolumeRec = LmcBO.QtTotVolumeRec
            .QtVenda1 = LmcBO.QtVenda1
            .QtVenda10 = LmcBO.QtVenda10
            .QtVenda11 = LmcBO.QtVenda11
            .QtVenda12 = LmcBO.QtVenda12
            .QtVenda13 = LmcBO.QtVenda13
            .QtVenda14 = LmcBO.QtVenda14
            .QtVenda15 = LmcBO.QtVenda15
            .QtVenda16 = LmcBO.QtVenda16
            .QtVenda17 = LmcBO.QtVenda17
            .QtVenda18 = LmcBO.QtVenda18
            .QtVenda19 = LmcBO.QtVenda19
            .QtVenda2 = LmcBO.QtVenda2
            .QtVenda20 = LmcBO.QtVenda20
            .QtVenda3 = LmcBO.QtVenda3
            .QtVenda4 = LmcBO.QtVenda4
            .QtVenda5 = LmcBO.QtVenda5
            .QtVenda6 = LmcBO.QtVenda6
            .QtVenda7 = LmcBO.QtVenda7
            .QtVenda8 = LmcBO.QtVenda8
            .QtVenda9 = LmcBO.QtVenda9
            .QtVendaDia = LmcBO.QtVendaDia
            .QtVolumeDisp = LmcBO.QtVolumeDisp
            .QtVolumeRec1 = LmcBO.QtVolumeRec1
            .QtVolumeRec2 = LmcBO.QtVolumeRec2
            .QtVolumeRec3 = LmcBO.QtVolumeRec3
            .QtVolumeRec4 = LmcBO.QtVolumeRec4
            .QtVolumeRec5 = LmcBO.QtVolumeRec5
            .QtVolumeRec6 = LmcBO.QtVolumeRec6
            .VlVendasAcuMes = LmcBO.VlVendasAcuMes
            .VlVendasDia = LmcBO.VlVendasDia
        End With
        Return _lmcEmAberto
    End Function

End Class
