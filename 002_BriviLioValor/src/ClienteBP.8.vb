' Internal client routines that get data-access objects from FabricaDeDados and run them against
' this instance's BDados. Reader rows become value objects, with null columns mapped to zero,
' False or empty strings. Two credit checks load a ClienteBO, and for plate sales also a
' VeiculoBO. They reject on credit situation or missing setup, compute remaining limits, and
' report through ByRef outputs and a comma-separated message. The remaining routines save, delete
' or fetch sales restrictions per client and product through RestricaoDeVendaBO, binding each
' object to BDados first, and every method that opens a reader closes it in a Finally block.
Imports BriviLio.Valor.Comum
Partial Public Class ClienteBP

#Region " MÉTODOS INTERNOS "

    ''' <summary>
    ''' Returns whatever integer the client DAL yields for the given employee code, run on BDados;
    ''' no validation or mapping happens here.
    ''' </summary>
    Friend Function _obterCarCobDocliente(ByVal CdFuncionario As String) As Integer
        Dim DAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL
        Return DAL._obterCarCobDocliente(BDados, CdFuncionario)
    End Function

    ''' <summary>
    ''' Lists clients matching the user, name, CdCgcCpf and credit-situation filters, all passed
    ''' straight to the DAL, with one CreditoClienteVO per reader row. An empty result gives an
    ''' empty list, never Nothing.
    ''' </summary>
    Friend Function _consultarCliente(ByVal CdPessoaUsuaria As Integer, ByVal NmCliente As String, ByVal CdCgcCpf As String, ByVal NoSituacaoCredito As Integer) As System.Collections.Generic.List(Of BriviLio.Valor.Comum.CreditoClienteVO)
        Dim DAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Dim r As System.Data.Common.DbDataReader = Nothing
        Dim retorno As System.Collections.Generic.List(Of BriviLio.Valor.Comum.CreditoClienteVO) = New System.Collections.Generic.List(Of BriviLio.Valor.Comum.CreditoClienteVO)()

        Try
            ' r starts as Nothing so the Finally block can tell whether the DAL call returned a
            ' reader before trying to close it.
            r = DAL._consultarCliente(BDados, CdPessoaUsuaria, NmCliente, CdCgcCpf, NoSituacaoCredito)

            While r.Read()

                Dim ClienteVO As BriviLio.Valor.Comum.CreditoClienteVO = New BriviLio.Valor.Comum.CreditoClienteVO()
                With ClienteVO

                    ' Every column is tested for DBNull before conversion; nulls become 0 or
                    ' String.Empty so no VO field ever receives DBNull.
                    If Not r.Item("Cd_Cliente") Is DBNull.Value Then

                        .CdCliente = CType(r.Item("Cd_Cliente"), Integer)

                    Else

                        .CdCliente = 0

                    End If

                    If Not r.Item("Nm_Pessoa") Is DBNull.Value Then

                        .NmPessoa = CType(r.Item("Nm_Pessoa"), String)

                    Else

                        .NmPessoa = String.Empty

                    End If

                    If Not r.Item("Cd_CgcCpf") Is DBNull.Value Then

                        .CdCgcCpf = CType(r.Item("Cd_CgcCpf"), String)

                    Else

                        .CdCgcCpf = String.Empty

                    End If

                    If Not r.Item("Vl_Limite") Is DBNull.Value Then

                        ' VlLimite receives the output of Format, e.g. 1234567.5 becomes
                        ' "1,234,567.50" under a culture with comma grouping and dot decimals; the
                        ' separators follow the current culture.
                        .VlLimite = Format(r.Item("Vl_Limite"), "###,###,##0.00")

                    Else

                        .VlLimite = 0

                    End If

                    If Not r.Item("No_SituacaoCredito") Is DBNull.Value Then

                        .NoSituacaoCredito = CType(r.Item("No_SituacaoCredito"), Integer)

                    Else

                        .NoSituacaoCredito = 0

                    End If

                    If Not r.Item("Ds_SituacaoCredito") Is DBNull.Value Then

                        .DsSituacaoCredito = CType(r.Item("Ds_SituacaoCredito"), String)

                    Else

                        .DsSituacaoCredito = String.Empty

                    End If

                End With

                retorno.Add(ClienteVO)

            End While
        Catch ex As Exception

            ' The exception propagates to the caller, and the Finally block below still runs
            ' first.
            Throw ex

        Finally

            ' Closing here releases the reader on both success and failure, so a later command on
            ' the same BDados is not left behind an open reader.
            If r IsNot Nothing Then

                r.Close()

            End If

        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Same row mapping as _consultarCliente, but filtered by a client code and adding six
    ''' accumulated amounts per row. CdCgcCpf is used only as a DAL filter; the rows' document
    ''' column is never read, so that VO field keeps its default.
    ''' </summary>
    Friend Function _consultarCreditoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdCgcCpf As String, ByVal NoSituacaoCredito As Integer) As System.Collections.Generic.List(Of BriviLio.Valor.Comum.CreditoClienteVO)
        Dim DAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Dim r As System.Data.Common.DbDataReader = Nothing
        Dim retorno As System.Collections.Generic.List(Of BriviLio.Valor.Comum.CreditoClienteVO) = New System.Collections.Generic.List(Of BriviLio.Valor.Comum.CreditoClienteVO)()

        Try
            r = DAL._consultarCreditoCliente(BDados, CdPessoaUsuaria, CdCliente, CdCgcCpf, NoSituacaoCredito)

            While r.Read()

                Dim ClienteVO As BriviLio.Valor.Comum.CreditoClienteVO = New BriviLio.Valor.Comum.CreditoClienteVO()
                With ClienteVO

                    If Not r.Item("Cd_Cliente") Is DBNull.Value Then

                        .CdCliente = CType(r.Item("Cd_Cliente"), Integer)

                    Else

                        .CdCliente = 0

                    End If

                    If Not r.Item("Nm_Pessoa") Is DBNull.Value Then

                        .NmPessoa = CType(r.Item("Nm_Pessoa"), String)

                    Else

                        .NmPessoa = String.Empty

                    End If

                    If Not r.Item("Vl_Limite") Is DBNull.Value Then

                        .VlLimite = Format(r.Item("Vl_Limite"), "###,###,##0.00")

                    Else

                        .VlLimite = 0

                    End If

                    If Not r.Item("No_SituacaoCredito") Is DBNull.Value Then

                        .NoSituacaoCredito = CType(r.Item("No_SituacaoCredito"), Integer)

                    Else

                        .NoSituacaoCredito = 0

                    End If

                    If Not r.Item("Ds_SituacaoCredito") Is DBNull.Value Then

                        .DsSituacaoCredito = CType(r.Item("Ds_SituacaoCredito"), String)

                    Else

                        .DsSituacaoCredito = String.Empty

                    End If

                    ' Accumulated amounts use the same two-decimal formatting as VlLimite, and a
                    ' null column yields 0.
                    If Not r.Item("Vl_AcmuloChequeEmitente") Is DBNull.Value Then

                        .VlAcmuloChequeEmitente = Format(r.Item("Vl_AcmuloChequeEmitente"), "###,###,##0.00")

                    Else

                        .VlAcmuloChequeEmitente = 0

                    End If

                    If Not r.Item("Vl_AcmuloChequeTerceiro") Is DBNull.Value Then

                        .VlAcmuloChequeTerceiro = Format(r.Item("Vl_AcmuloChequeTerceiro"), "###,###,##0.00")

                    Else

                        .VlAcmuloChequeTerceiro = 0

                    End If

                    If Not r.Item("Vl_CupomNaoFaturado") Is DBNull.Value Then

                        .VlCupomNaoFaturado = Format(r.Item("Vl_CupomNaoFaturado"), "###,###,##0.00")

                    Else

                        .VlCupomNaoFaturado = 0

                    End If

                    If Not r.Item("Vl_CartaFreteAFaturar") Is DBNull.Value Then

                        .VlCartaFreteAFaturar = Format(r.Item("Vl_CartaFreteAFaturar"), "###,###,##0.00")

                    Else

                        .VlCartaFreteAFaturar = 0

                    End If

                    If Not r.Item("Vl_ValeAFaturar") Is DBNull.Value Then

                        .VlValeAFaturar = Format(r.Item("Vl_ValeAFaturar"), "###,###,##0.00")

                    Else

                        .VlValeAFaturar = 0

                    End If

                    If Not r.Item("Vl_ContaAReceber") Is DBNull.Value Then

                        .VlContaAReceber = Format(r.Item("Vl_ContaAReceber"), "###,###,##0.00")

                    Else

                        .VlContaAReceber = 0

                    End If

                End With

                retorno.Add(ClienteVO)

            End While
        Catch ex As Exception

            Throw ex

        Finally

            If r IsNot Nothing Then

                r.Close()

            End If

        End Try

        Return retorno
    End Function

    ''' <summary>
    ''' Forwards the new credit situation and limit to the DAL on BDados; no range or existence
    ''' check is done here.
    ''' </summary>
    Friend Sub _alterarCreditoDoCliente(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal NoSituacaoCredito As Integer, ByVal VlLimite As Decimal)
        Dim DAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        DAL._alterarCreditoDoCliente(Me.BDados, CdPessoaUsuaria, CdCliente, NoSituacaoCredito, VlLimite)
    End Sub

    ''' <summary>
    ''' The integer result comes unchanged from the DAL.
    ''' </summary>
    Friend Function _VerificarSeClientePodeReceberBrinde(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer) As Integer
        Dim DAL As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Return DAL._VerificarSeClientePodeReceberBrinde(Me.BDados, CdPessoaUsuaria, CdCliente)
    End Function

    ''' <summary>
    ''' Approves a plate-based credit sale. It returns False as soon as one rule fails, leaving the
    ''' reason in DsResultado, and otherwise returns True. VlLimiteDisponivel receives the tighter
    ''' of the vehicle and client remaining limits. IcSemControleDeLimite is True only when neither
    ''' side has a positive limit.
    ''' </summary>
    Friend Function _verificarCredito(ByVal CdPessoaUsuaria As Integer, ByVal CdVeiculo As String, ByVal CdCliente As Integer, ByVal QtUnidade As Decimal, ByRef DsResultado As String, ByRef VlLimiteDisponivel As Decimal, ByRef IcMostrarLimiteDisponivelNaNfce As Boolean, ByRef IcSemControleDeLimite As Boolean) As Boolean

        Dim erro As Boolean = True
        ' Reset first so a True left in the caller's variable from an earlier call cannot survive
        ' an early return.
        IcSemControleDeLimite = False

        Dim IcSemControleDeLimiteVeiculo As Boolean = False
        Dim IcSemControleDeLimiteCliente As Boolean = False

        Dim DtAtual As DateTime = DateTime.Parse(Now)
        Dim DtFaturamento As DateTime, DtVencimento As DateTime

        Dim BO As ClienteBO = New ClienteBO(Me.BDados)
        With BO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            ' _consultar must run before any BO property is read. IcMostrarLimiteDisponivelNaNfce
            ' is copied right away, so it is set even when a later check returns False.
            ._consultar()

            IcMostrarLimiteDisponivelNaNfce = .IcMostrarLimiteDisponivelNaNfce

            ' Produces DtVencimento, which the vehicle accumulation below uses as its cut-off
            ' date.
            ._verificarFaturamentoEVencimento(DtAtual, DtFaturamento, DtVencimento)
        End With

        Dim VlLimiteVeiculo As Decimal = 0
        Dim BOVeiculo As VeiculoBO = New VeiculoBO(Me.BDados)
        With BOVeiculo

            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdVeiculo = CdVeiculo
            ._consultar()

            ' Any vehicle situation other than 2 ends the check immediately. DsResultado is
            ' assigned, not appended, so any text the caller passed in is discarded.
            If Not .NoSituacaoCredito = 2 Then
                DsResultado = "O VEÍCULO :" + CdVeiculo.ToString() + " VEÍCULO NÃO ESTÁ LIBERADO"
                Return False
            End If

            If .VlLimite > 0 Then
                ' Messages are joined with ", ", and the caller's starting value counts. Pass an
                ' empty string or Nothing, which VB compares as equal to "".
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                ' Vehicle remaining equals its limit minus the amount accumulated up to
                ' DtVencimento, using the vehicle's own CdCliente as loaded by _consultar.
                ' Example: limit 500 with 450 accumulated gives 50; with 600 accumulated it gives
                ' -100, which is not rejected at this point.
                VlLimiteVeiculo = .VlLimite - ._obterAcumulo(.CdPessoaUsuaria, .CdCliente, .CdVeiculo, DtVencimento)
                DsResultado = DsResultado + "LIMITE VEÍCULO DISPONIVEL: R$ " + Format(VlLimiteVeiculo, "###,###,##0.00")
            Else
                ' A vehicle limit of zero or less means the vehicle side is not limit-controlled,
                ' and VlLimiteVeiculo stays 0.
                IcSemControleDeLimiteVeiculo = True
            End If

            If Not .NmInfFreAba = String.Empty Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "INF.VEÍCULO: " + .NmInfFreAba
            End If

        End With


        Dim VlLimiteCliente As Decimal = 0
        With BO

            ' Client rules are checked in this order and the first match returns False: situation
            ' 1, Bloqueado, 4, 5, then FlCupomAssinado 0, then CdPag 0. Vehicle text already in
            ' DsResultado stays ahead of the reason.
            If .NoSituacaoCredito = 1 Then   ''a Definir
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é a Definir"
                Return False
            ElseIf .NoSituacaoCredito = Enumerador.SituacaoCredito.Bloqueado Then   ''bloqueado
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é a bloqueado"
                Return False
            ElseIf .NoSituacaoCredito = 4 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é bloqueada"
                Return False
            ElseIf .NoSituacaoCredito = 5 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é insolvente"
                Return False
            ElseIf .FlCupomAssinado = 0 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "Este Cliente não esta habilitado para tipo de venda 'Credito Com Placa'"
                Return False
            ElseIf .CdPag = 0 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "Não foi definido forma de pagamento para o Cliente cód : " + CdCliente.ToString()
                Return False
            End If

            If .VlLimite > 0 Then
                ' Client remaining equals (limit + total advance) minus the six accumulations.
                ' Example: 1000 + 200 − (300 + 100 + 0 + 250 + 150 + 100) = 300. A result of 0 or
                ' less returns False after the message is appended.
                VlLimiteCliente = Conversor.ConverterStringParaDecimal.ConverterParaDecimal((BO.VlLimite + BO.VlTotalAdiantamento)) - Conversor.ConverterStringParaDecimal.ConverterParaDecimal(BO.VlAcumuloChequeEmitente + BO.VlAcumulosChequeTerceiro + BO.VlAcumulosAFaturarCartaFrete + BO.VlAcumulosFaturados + BO.VlAcumulosAFaturar + BO.VlAcumulosVales)
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "LIMITE CLIENTE: R$ " + Format(VlLimiteCliente, "###,###,##0.00")
                If Not VlLimiteCliente > 0 Then
                    Return False
                End If
            Else        'Controle Por Cupom
                ' When the client limit is not positive, VlLimiteCliente stays 0 and the client
                ' side counts as uncontrolled.
                IcSemControleDeLimiteCliente = True
            End If

            If Not .NmInfFreAba = String.Empty Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "INF.CLIENTE: " + .NmInfFreAba
            End If

        End With

        ' When neither side is controlled, VlLimiteDisponivel is left as the caller passed it.
        If IcSemControleDeLimiteVeiculo = True And IcSemControleDeLimiteCliente = True Then
            IcSemControleDeLimite = True    'SEM CONTROLE POR NENHUMA DAS PARTES
        Else
            ' Otherwise the smaller nonzero remaining limit wins, and 0 is read as "no limit".
            ' Example: vehicle 50 and client 300 give 50; an uncontrolled vehicle (0) and client
            ' 300 give 300. A vehicle that has exactly 0 left is treated like an uncontrolled one.
            If Not VlLimiteVeiculo = 0 And Not VlLimiteCliente = 0 Then

                If VlLimiteVeiculo < VlLimiteCliente Then
                    ' Formatting and converting back rounds to two decimals, e.g. 49.996 → "50.00"
                    ' → 50; the round trip depends on the current culture parsing its own group
                    ' separator.
                    VlLimiteDisponivel = CType(Format(VlLimiteVeiculo, "###,###,##0.00"), Decimal)
                Else
                    VlLimiteDisponivel = CType(Format(VlLimiteCliente, "###,###,##0.00"), Decimal)
                End If
            ElseIf Not VlLimiteVeiculo = 0 Then
                VlLimiteDisponivel = CType(Format(VlLimiteVeiculo, "###,###,##0.00"), Decimal)
            ElseIf Not VlLimiteCliente = 0 Then
                VlLimiteDisponivel = CType(Format(VlLimiteCliente, "###,###,##0.00"), Decimal)
            Else
                VlLimiteDisponivel = 0
            End If

        End If

        ' erro is never reassigned, so reaching this line always returns True.
        Return erro

    End Function

    ''' <summary>
    ''' Client-only check for vouchers, with no vehicle involved. IcVale True skips the
    ''' FlCupomAssinado rule and enables the voucher-permission rule. The outputs follow the same
    ''' contract as _verificarCredito.
    ''' </summary>
    Friend Function _verificarCreditoParaFazerVale(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal IcVale As Boolean, ByRef DsResultado As String, ByRef VlLimiteDisponivel As Decimal, ByRef IcSemControleDeLimite As Boolean) As Boolean
        Dim erro As Boolean = True
        IcSemControleDeLimite = False
        Dim IcSemControleDeLimiteCliente As Boolean = False

        Dim DtAtual As DateTime = DateTime.Parse(Now)
        Dim DtFaturamento As DateTime, DtVencimento As DateTime

        Dim BO As ClienteBO = New ClienteBO(Me.BDados)
        With BO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            ._consultar()

            ' These first two checks append without returning, so both messages can accumulate
            ' before the single return further down.
            If .CdPag = 0 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "No cadastro do clinte não tem condição de pagamento cadastrada"
            End If

            If .IcPermitidoVale = 1 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "O Cliente não tem permissão para fazer vale"
            End If

            ' Any nonempty DsResultado returns False here, including text the caller passed in.
            ' Start it empty or as Nothing.
            If Not DsResultado = String.Empty Then Return False

            ._verificarFaturamentoEVencimento(DtAtual, DtFaturamento, DtVencimento)
        End With

        Dim VlLimiteCliente As Decimal = 0
        With BO

            ' Same situation chain and messages as in _verificarCredito, evaluated in the same
            ' order.
            If .NoSituacaoCredito = 1 Then   ''a Definir
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é a Definir"
                Return False
            ElseIf .NoSituacaoCredito = Enumerador.SituacaoCredito.Bloqueado Then   ''bloqueado
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é a bloqueado"
                Return False
            ElseIf .NoSituacaoCredito = 4 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é bloqueada"
                Return False
            ElseIf .NoSituacaoCredito = 5 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "A situação atual do credito do cliente é insolvente"
                Return False
            ElseIf .FlCupomAssinado = 0 AndAlso IcVale = False Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "Este Cliente não esta habilitado para tipo de venda 'Credito Com Placa' o FlCupomAssinado esta como false"
                Return False
            ElseIf .CdPag = 0 Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "Não foi definido forma de pagamento para o Cliente cód : " + CdCliente.ToString()
                Return False
            ElseIf Not .IcPermitidoVale AndAlso IcVale = True Then
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "O Cliente cód : " + CdCliente.ToString() + " não tem permissão para fazer vale"
                Return False
            End If

            If .VlLimite > 0 Then
                ' Same remaining-limit formula as the plate check, e.g. 1000 + 200 − 900 = 300; a
                ' result of 0 or less returns False below.
                VlLimiteCliente = Conversor.ConverterStringParaDecimal.ConverterParaDecimal((BO.VlLimite + BO.VlTotalAdiantamento)) - Conversor.ConverterStringParaDecimal.ConverterParaDecimal(BO.VlAcumuloChequeEmitente + BO.VlAcumulosChequeTerceiro + BO.VlAcumulosAFaturarCartaFrete + BO.VlAcumulosFaturados + BO.VlAcumulosAFaturar + BO.VlAcumulosVales)
                If Not DsResultado = "" Then DsResultado = DsResultado + ", "
                DsResultado = DsResultado + "LIMITE CLIENTE: R$ " + Format(VlLimiteCliente, "###,###,##0.00")
                If Not VlLimiteCliente > 0 Then
                    Return False
                End If
            Else        'Controle Por Cupom
                IcSemControleDeLimiteCliente = True
            End If

        End With

        ' With no client limit, VlLimiteDisponivel is left untouched. Otherwise it gets the client
        ' remaining rounded to two decimals, which is positive because non-positive results
        ' already returned.
        If IcSemControleDeLimiteCliente = True Then
            IcSemControleDeLimite = True    'SEM CONTROLE POR NENHUMA DAS PARTES
        Else

            If Not VlLimiteCliente = 0 Then
                VlLimiteDisponivel = CType(Format(VlLimiteCliente, "###,###,##0.00"), Decimal)
            ElseIf Not VlLimiteCliente = 0 Then
                VlLimiteDisponivel = CType(Format(VlLimiteCliente, "###,###,##0.00"), Decimal)
            Else
                VlLimiteDisponivel = 0
            End If

        End If

        Return erro

    End Function

    ''' <summary>
    ''' Re-saves every restriction returned by _consultarRestricaoDeVenda for this client; an empty
    ''' list does nothing.
    ''' </summary>
    Friend Sub _salvarRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        '
        ' Salvar
        '
        Dim BPs As System.Collections.Generic.List(Of RestricaoDeVendaBO) = _consultarRestricaoDeVenda(CdPessoaUsuaria, CdCliente)

        For Each BP As RestricaoDeVendaBO In BPs

            With BP

                ' Each listed BO is bound to this instance's BDados before _salvar, so its save
                ' runs on the same data context as the rest of this class.
                .DefinirBDados(Me.BDados)
                ._salvar()

            End With

        Next BP

    End Sub

    ''' <summary>
    ''' Builds a new restriction BO on BDados from the three keys and the permission value, saves
    ''' it, and returns the saved object to the caller.
    ''' </summary>
    Friend Function _salvarRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer, ByVal NoPermitirVenda As Integer) As RestricaoDeVendaBO
        '
        ' Inserir ou atualizar uma vinculação de RestricaoDeVenda
        '
        Dim r As RestricaoDeVendaBO = New RestricaoDeVendaBO(Me.BDados)

        With r

            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            .CdProduto = CdProduto
            .NoPermitirVenda = NoPermitirVenda
            ._salvar()

        End With

        Return r

    End Function

    ''' <summary>
    ''' _consultar loads the restriction by its three keys on the same BO, and _excluir runs
    ''' afterwards; keep that order.
    ''' </summary>
    Friend Sub _excluirRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer)
        '
        ' Excluir uma vinculação de RestricaoDeVenda
        '
        Dim r As RestricaoDeVendaBO = New RestricaoDeVendaBO(Me.BDados)

        With r

            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCliente = CdCliente
            .CdProduto = CdProduto
            ._consultar()
            ._excluir()

        End With

    End Sub

    ''' <summary>
    ''' Deletes every restriction listed for the client, binding each BO to BDados and reloading it
    ''' before deletion. An empty list does nothing.
    ''' </summary>
    Friend Sub _excluirRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer)
        '
        ' Excluir
        '
        Dim BPs As System.Collections.Generic.List(Of RestricaoDeVendaBO) = _consultarRestricaoDeVenda(CdPessoaUsuaria, CdCliente)

        For Each BP As RestricaoDeVendaBO In BPs

            With BP

                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()

            End With

        Next BP

    End Sub

    ''' <summary>
    ''' Returns one restriction for the three keys. When no row exists, the caller gets the freshly
    ''' constructed BO with nothing copied from the database, not Nothing.
    ''' </summary>
    Friend Function _obterRestricaoDeVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdCliente As Integer, ByVal CdProduto As Integer) As RestricaoDeVendaBO
        '
        ' Obter um(a) RestricaoDeVenda
        '
        Dim DAL As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL()
        Dim r As System.Data.Common.DbDataReader = Nothing
        Dim BO As New RestricaoDeVendaBO(BDados)

        ' A zero in any key throws before the DAL is called, so no reader is opened.
        If CdPessoaUsuaria = 0 OrElse CdCliente = 0 OrElse CdProduto = 0 Then

            Throw New System.Exception("Erro na consulta da RestricaoDeVenda, não foi informado o código para pesquisa")

        End If

        Try

            ' The DAL takes CdCliente before CdPessoaUsuaria, the reverse of this method's
            ' parameter order.
            r = DAL._consultar(BDados, CdCliente, CdPessoaUsuaria, CdProduto)

            ' Only the first row is mapped; any further rows are ignored.
            If r.Read() Then

                With BO

                    If Not r.Item("Cd_Cliente") Is DBNull.Value Then

                        .CdCliente = CType(r.Item("Cd_Cliente"), Integer)

                    Else

                        .CdCliente = 0

                    End If

                    If Not r.Item("Cd_PessoaUsuaria") Is DBNull.Value Then

                        .CdPessoaUsuaria = CType(r.Item("Cd_PessoaUsuaria"), Integer)

                    Else

                        .CdPessoaUsuaria = 0

                    End If

                    If Not r.Item("Cd_Produto") Is DBNull.Value Then

                        .CdProduto = CType(r.Item("Cd_Produto"), Integer)

                    Else

                        .CdProduto = 0

                    End If

                    If Not r.Item("Ic_Sincronizado") Is DBNull.Value Then

                        ' Ic_Sincronizado is converted with CType to Boolean, and null gives
                        ' False.
                        .IcSincronizado = CType(r.Item("Ic_Sincronizado"), Boolean)

                    Else

                        .IcSincronizado = False

                    End If

                    If Not r.Item("No_PermitirVenda") Is DBNull.Value Then

                        .NoPermitirVenda = CType(r.Item("No_PermitirVenda"), Integer)

                    Else

                        .NoPermitirVenda = 0

                    End If

                    If Not r.Item("No_CheckSum") Is DBNull.Value Then

                        .NoCheckSum = CType(r.Item("No_CheckSum"), Integer)

                    Else

                        .NoCheckSum = 0

                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            ' The reader is closed whether mapping succeeded, threw, or found no row.
            If r IsNot Nothing Then

                r.Close()

            End If

        End Try

        Return BO

    End Function

#End Region

End Class
