' Drives a Fusion forecourt controller over IP for the IAutomacaoHO contract. Each pump operation
' creates a new FusionClass.Fusion and connects to AutomacaoBombaBO.NoIP. It throws
' FalhaComunicacaoAutomacaoException when the IP is empty or the connection check fails, then
' sends commands and turns the numeric reply into a ResultadoBooleanVO. ObterStatus polls the
' whole forecourt, writes nozzle states to the database through a lazily built BicoBO, and keeps
' the last status string between calls so a repeat is skipped. ObterAbastecimento reads the sale
' after the stored counter and maps it onto an AbastecimentoBO, while contract members with no
' Fusion work return fixed values or Nothing.
Imports BriviLio.Valor.Comum
''' <summary>
''' Instances carry state between calls (DsUltimoStatus and the cached BicoBO/BicoBP), so repeated
''' status polls only skip unchanged forecourt strings when the same instance is reused.
''' </summary>
Public Class AutomacaoFusion
    Implements IAutomacaoHO


    ''' <summary>
    ''' Source of the controller IP, the last processed sale counter, the automation model and
    ''' CdPessoaUsuaria; it is only set by the constructor.
    ''' </summary>
    Private ReadOnly Property AutomacaoBombaBO() As AutomacaoBombaBO
        Get
            Return _boAutomacaobombaBO
        End Get
    End Property
    Private ReadOnly Property NoTipoPorta() As Enumerador.TipoPortaAutomacao
        Get
            ' Decided once and cached: a nonzero NoPortaAutomacao selects SerialPort, zero selects
            ' Socket, so a later change to the port number is not picked up by this instance.
            If _noTipoPorta = Enumerador.TipoPortaAutomacao.NaoInformado Then

                If AutomacaoBombaBO.NoPortaAutomacao <> 0 Then
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.SerialPort
                Else
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.Socket
                End If
            End If
            Return _noTipoPorta
        End Get

    End Property

    Public Property BicoBP() As BicoBP
        Get
            ' Built on first read from BDados and usuarioVO; the setter lets callers replace the
            ' cached instance.
            If _BicoBP Is Nothing Then
                _BicoBP = New BicoBP(BDados, usuarioVO)
            End If
            Return _BicoBP
        End Get
        Set(value As BicoBP)
            _BicoBP = value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Private SerialPort As New IO.Ports.SerialPort
    ''' <summary>
    ''' Last forecourt status string already processed by ObterStatus; it is overwritten only after
    ''' both passes over a new status complete.
    ''' </summary>
    Private DsUltimoStatus As String = "IIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIII"

    Private _boAutomacaobombaBO As AutomacaoBombaBO
    Private _noTipoPorta As Enumerador.TipoPortaAutomacao = Enumerador.TipoPortaAutomacao.NaoInformado
    Private _BicoBP As BicoBP
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    Private _bicoBO As BicoBO
    ''' <summary>
    ''' Keeps the given database connection and automation settings; every Fusion call later reads
    ''' NoIP and related fields from boAutomacao.
    ''' </summary>
    Public Sub New(ByRef BDados As BancoDeDados, ByRef boAutomacao As AutomacaoBombaBO)

        _BDados = BDados

        _boAutomacaobombaBO = boAutomacao
    End Sub

    Public Function BicoBO() As BicoBO

        ' Lazily creates one BicoBO per instance, shared by ObterStatus and ObterAbastecimento for
        ' their database lookups and updates.
        If _bicoBO Is Nothing Then
            _bicoBO = New BicoBO(BDados)
        End If
        Return _bicoBO

    End Function

    Public Function AbrirPorta() As Boolean Implements IAutomacaoHO.AbrirPorta

        ' Reports success without opening anything, since every Fusion operation below opens its
        ' own connection.
        Return True

    End Function

    Public Function FecharSocket() As Boolean Implements IAutomacaoHO.FecharSocket

        Return True

    End Function


    ''' <summary>
    ''' Alterar data e hora no totem
    ''' </summary>
    Public Function AlterarDataEHora() As ResultadoBooleanVO Implements IAutomacaoHO.AlterarDataEHora

        Dim retorno As New ResultadoBooleanVO


        ' Reports success without contacting the controller.
        retorno.IcResultado = True

        Return retorno


    End Function


    ''' <summary>
    ''' Alterar preço do bico selecionado
    ''' </summary>
    Public Function AlterarPreco(Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AlterarPreco


        ' Every controller operation starts with this check, so an empty IP fails before any
        ' connection is attempted.
        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion22 As New FusionClass.Fusion()

        Dim DsStatusRetornado As String = String.Empty
        ' Price and price level come from the database before connecting, so a database failure
        ' raises before any network traffic.
        Dim Preco As Decimal = Bico.ObterPreco(BDados)
        Dim nivel As Integer = Bico.ObterNivelDePreco(BDados)

        ''Conecta no servidor da Fusion
        Fusion22.Connection(AutomacaoBombaBO.NoIP)



        If Not Fusion22.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        Dim retorno As New ResultadoBooleanVO
        Dim Erro As String = String.Empty
        Dim CodErro As Integer = 0
        ' The price is formatted to three decimals and any comma becomes a dot, e.g. 5.4987
        ' formats as "5,499" under a comma culture and is sent as "5.499"; the product code and
        ' level select which price to change.
        DsStatusRetornado = Fusion22.SetPrice(Bico.CdProduto, nivel, Replace(Format(Preco, "####0.000"), ",", "."), Erro, CodErro)

        ' Only the reply "1" counts as success; any other reply returns False with the sent price
        ' in the error text.
        If DsStatusRetornado = "1" Then

            retorno.IcResultado = True

        Else
            retorno.IcResultado = False
            retorno.DsResultadoErro = "Foi enviado o preço para a bomba " + Preco.ToString() + "'Mais o preço não foi alterado'"

        End If

        Return retorno

    End Function

    ''' <summary>
    ''' Consulta da situação do bico selecionado conectando com o Fusion 
    ''' </summary>
    Public Function ObterStatus(ByRef BDados As BancoDeDados) As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) Implements IAutomacaoHO.ObterStatus

        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion As New FusionClass.Fusion()

        Fusion.Connection(AutomacaoBombaBO.NoIP)


        If Not Fusion.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        Dim DsStatusRetornado As String = String.Empty
        Try
            ' ForecourtStatus fills DsStatusRetornado by reference; a failure here is rethrown as
            ' a plain Exception, not as FalhaComunicacaoAutomacaoException.
            Fusion.ForecourtStatus(DsStatusRetornado)
        Catch ex As Exception
            Throw New Exception("A bomba não esta repondendo a solicitação do status")
        End Try

        ''Verifica se já foi processado o ultimo status retornado, caso positivo não perde tempo reprocessando
        If DsUltimoStatus = DsStatusRetornado Then
            Return Nothing
        Else

            ''Separa o retorno para poder capturar qual bico que foi disparado pelo Fusion
            Dim DsRetornoBico As String = String.Empty
            Dim DsRetorno As String = String.Empty
            ' Each character of the status string is one position, numbered i + 1 when stored, so
            ' a string of length n updates positions 1 to n.
            For i As Integer = 0 To Len(DsStatusRetornado) - 1
                DsRetorno = DsStatusRetornado.Substring(i, 1)

                ' Maps the controller's per-position code to the stored letter, e.g. status "019"
                ' gives position 1 "F", position 2 "L" and position 3 "B"; any code other than "0"
                ' or "1" is stored as "B".
                Select Case DsRetorno
                    Case "0"
                        DsRetornoBico = "F"
                    Case "1"
                        DsRetornoBico = "L"
                    Case "9"
                        DsRetornoBico = "B"
                    Case Else
                        DsRetornoBico = "B"
                End Select

                Select Case DsRetorno
                    Case String.Empty
                        Exit Select
                    Case Else
                        ' Writes the mapped letter for this position to the database for the
                        ' automation's CdPessoaUsuaria, using the shared BicoBO instance.
                        BicoBO().AtualizarStatusPeloNumeroDaBico(BDados, AutomacaoBombaBO.CdPessoaUsuaria, (i + 1), DsRetornoBico)
                End Select

            Next

            ''verifica se o bico que foi disparado esta em abastecimento
            Dim BicoEmAbastecimento As String = "0"
            Dim BicoAutorizado As String = "0"
            Dim VoluneAbastecido As String = "0"
            Dim DsStatusBicoRetornado As String = "0"
            Dim ContadorDeLoop As Integer = 1

            For i As Integer = 0 To Len(DsStatusRetornado) - 1
                DsRetorno = DsStatusRetornado.Substring(i, 1)

                ' Second pass: only positions reporting "9" are probed further to find which hose
                ' is actually delivering.
                If DsRetorno = "9" Then

                    ' Tries hoses 1 to 4 in order and stops at the first one found delivering.
                    For B As Integer = 1 To 4

                        Try

                            ' Fills the four strings by reference for position i + 1 and hose B;
                            ' an exception on one probe is swallowed and the next hose is tried.
                            Fusion.GetDeliveryProgress(i + 1, BicoEmAbastecimento, BicoAutorizado, VoluneAbastecido, DsStatusBicoRetornado, B)


                            ' The first out value must be nonzero by Val and, after swapping "."
                            ' for ",", parse as a positive decimal before the hose is marked.
                            If Val(BicoEmAbastecimento) <> 0 Then
                                If CDec(BicoEmAbastecimento.Replace(".", ",")) > 0 Then
                                    ' Marks position i + 1, hose B with "A", overriding the "B"
                                    ' written in the first pass for that position.
                                    BicoBO().AtualizarStatusPeloNumeroDaBico(BDados, AutomacaoBombaBO.CdPessoaUsuaria, i + 1, B, "A")
                                    Exit For
                                End If
                            End If


                        Catch ex As Exception

                        End Try

                    Next

                End If

            Next
            ' Recorded only after both passes succeed, so an exception thrown in either pass
            ' leaves the old value and the same status is processed again next call.
            DsUltimoStatus = DsStatusRetornado
        End If

        ' Both the skipped and the processed paths return Nothing; the result of a poll is the
        ' database updates made above.
        Return Nothing

    End Function

    Public Function AutorizarAbastecimento(Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion As New FusionClass.Fusion()
        Dim RetornoBooleano As New ResultadoBooleanVO
        Dim Erro As String = ""

        Fusion.Connection(AutomacaoBombaBO.NoIP)

        If Not Fusion.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        ' Clears any previous authorisation on the pump, waits 100 ms, then authorises the given
        ' pump and hose; only a reply of 1 is success.
        Fusion.PumpDeAuthorization(Bico.NoBomba)
        Threading.Thread.Sleep(100)
        Dim sts As Integer = Fusion.PumpAuthorization(Bico.NoBomba, Bico.NoMangueira, Erro)

        If sts = 1 Then
            RetornoBooleano.IcResultado = True
        Else

            RetornoBooleano.IcResultado = False
            RetornoBooleano.DsResultadoErro = "Erro ao autorizar o abastecimento"
        End If

        Return RetornoBooleano


    End Function
    Public Function AutorizarAbastecimento(Bico As BicoBO, VlAbastecimento As Decimal) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento
        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion As New FusionClass.Fusion()
        Dim Sts As Integer
        Dim RetornoBooleano As New ResultadoBooleanVO

        Fusion.Connection(AutomacaoBombaBO.NoIP)

        If Not Fusion.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        ' Clears any existing preset and waits 100 ms so the new money preset is not sent on top
        ' of an old one.
        Fusion.PumpClearPreset(Bico.NoBomba)
        Threading.Thread.Sleep(100)

        ' The preset is a money amount. VlAbastecimento is formatted with the invariant culture, so
        ' a dot is always the decimal separator, as with SetPrice.
        Sts = Fusion.PumpPreset(Int(Bico.NoBomba), "MONEY".ToString(), VlAbastecimento.ToString(Globalization.CultureInfo.InvariantCulture), Int(Bico.NoMangueira), Int(Bico.CdCaixa))

        ' Int drops fractions from pump, hose and CdCaixa before the preset; only a reply of 1 is
        ' reported as success.
        If Sts = 1 Then
            RetornoBooleano.IcResultado = True
        Else

            RetornoBooleano.IcResultado = False
            RetornoBooleano.DsResultadoErro = "Erro ao autorizar o abastecimento"
        End If
        Return RetornoBooleano

    End Function
    ''' <summary>
    ''' Interface utilizada nas bombas MST e Digitron, IBM4690
    ''' </summary>
    Friend Function IncluirIdentificadorNaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.IncluirIdentificadorNaListaNegra
        ' No blacklist command is sent to the controller; callers receive Nothing rather than a
        ' result object.
        Return Nothing
    End Function
    ''' <summary>
    ''' Interface utilizada nas bombas MST e Digitron IBM4690
    ''' </summary>
    Friend Function ExcluirIdentificadorDaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDaListaNegra
        ' Returns Nothing without contacting the controller, like the other blacklist members.
        Return Nothing
    End Function

    ''' <summary>
    ''' Interface utilizada no totem IBM4690
    ''' </summary>
    Friend Function LimparListaNegra() As ResultadoBooleanVO Implements IAutomacaoHO.LimparListaNegra
        ' Returns Nothing without contacting the controller.
        Return Nothing
    End Function
    ''' <summary>
    ''' Bloqueia o bico conectando com o fusion
    ''' </summary>
    Public Function BloquearBico(Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.BloquearBico

        ' Same sequence as PararBico: clear preset, wait 100 ms, then deauthorise the pump; only a
        ' reply of 1 is success.
        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion As New FusionClass.Fusion()
        Dim Sts As Integer

        Fusion.Connection(AutomacaoBombaBO.NoIP)

        If Not Fusion.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        Fusion.PumpClearPreset(Bico.NoBomba)
        Threading.Thread.Sleep(100)


        Sts = Fusion.PumpDeAuthorization(Int(Bico.NoBomba))
        Dim RetornoBooleano As New ResultadoBooleanVO

        If Sts = 1 Then
            RetornoBooleano.IcResultado = True
        Else
            RetornoBooleano.IcResultado = False
            RetornoBooleano.DsResultadoErro = "Erro na solicitação do bloqueio do bico"
        End If
        Dim st As New StackTrace(True)
        Dim Step1 As String = st.GetFrame(2).GetMethod().Name + " - " + st.GetFrame(3).GetMethod().Name + " - " + st.GetFrame(4).GetMethod().Name + " - " + st.GetFrame(5).GetMethod().Name + " - " + st.GetFrame(6).GetMethod().Name
        Return RetornoBooleano

    End Function
    ''' <summary>
    ''' Utilizado apenas no totem IBM4690 para habilitar o leitor de cartão
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns>Retorna Verdadeiro</returns>
    ''' <remarks></remarks>
    Public Function HabilitaSensorDeIdentificao(Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.HabilitaSensorDeIdentificao
        Dim retorno As New ResultadoBooleanVO
        ' Always reports success without contacting the controller.
        retorno.IcResultado = True
        Return retorno
    End Function
    ''' <summary>
    ''' Utilizado apenas no totem IBM4690 para desabilitar o leitor de cartão
    ''' </summary>
    Public Function DesabilitaSensorDeIdentificacao(Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.DesabilitaSensorDeIdentificacao
        Dim retorno As New ResultadoBooleanVO
        ' Always reports success without contacting the controller.
        retorno.IcResultado = True
        Return retorno
    End Function
    ''' <summary>
    ''' Para o bico conectando com Fusion
    ''' </summary>
    Public Function PararBico(Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.PararBico

        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion As New FusionClass.Fusion()
        Dim Sts As Integer


        Fusion.Connection(AutomacaoBombaBO.NoIP)

        If Not Fusion.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        ' The preset is cleared before deauthorising, so a pending money preset does not remain on
        ' the pump.
        Fusion.PumpClearPreset(Bico.NoBomba)
        Threading.Thread.Sleep(100)

        Sts = Fusion.PumpDeAuthorization(Int(Bico.NoBomba))
        Dim RetornoBooleano As New ResultadoBooleanVO

        If Sts = 1 Then
            RetornoBooleano.IcResultado = True
        Else
            RetornoBooleano.IcResultado = False
            RetornoBooleano.DsResultadoErro = "Erro na solicitação de parar do bico"

        End If

        Return RetornoBooleano


    End Function
    ''' <summary>
    ''' Libera o abastecimento no fusion
    ''' </summary>
    Public Function LiberarBico(Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.LiberarBico

        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion As New FusionClass.Fusion()
        Dim Sts As Integer
        Dim Erro As String = String.Empty


        Fusion.Connection(AutomacaoBombaBO.NoIP)

        If Not Fusion.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        ' Clears any preset first so the authorisation that follows is not limited by an old
        ' amount.
        Fusion.PumpClearPreset(Int(Bico.NoBomba))
        Threading.Thread.Sleep(100)

        Sts = Fusion.PumpAuthorization(Int(Bico.NoBomba), Int(Bico.NoMangueira), Erro)
        Dim RetornoBooleano As New ResultadoBooleanVO

        If Sts = 1 Then
            RetornoBooleano.IcResultado = True
        Else
            RetornoBooleano.IcResultado = False
            RetornoBooleano.DsResultadoErro = "Erro na solicitação do liberar bico abastecer"
        End If

        Return RetornoBooleano

    End Function

    Public Function ExcluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDeFrentista
        Dim Retorno As ResultadoBooleanVO = New ResultadoBooleanVO()
        ' Reports success without contacting the controller.
        Retorno.IcResultado = True
        Return Retorno

    End Function

    Public Function FecharPorta() As Boolean Implements IAutomacaoHO.FecharPorta

        ' Nothing is held open between calls, so closing always succeeds.
        Return True

    End Function
    Public Function IncluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As ResultadoIntegerVO Implements IAutomacaoHO.IncluirIdentificadorDeFrentista
        Dim Retorno As ResultadoIntegerVO = New ResultadoIntegerVO()
        ' Returns -1 without contacting the controller.
        Retorno.NoResultado = -1
        Return Retorno

    End Function

    ''' <summary>
    ''' Função necessária para que alguns controladores desta camada possa solicitar um append na fila de abastecimento
    ''' e permitir que apenas o gerencia de fila possa entrar neste contexto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IncrementarContadorNaAutomacao() As ResultadoIntegerVO Implements IAutomacaoHO.IncrementarContadorNaAutomacao
        Dim Retorno As ResultadoIntegerVO = New ResultadoIntegerVO()
        ' Returns -1 without contacting the controller; no counter is changed here.
        Retorno.NoResultado = -1
        Return Retorno
    End Function
    Public Function LerEncerrante(Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.LerEncerrante
        Dim Retorno As ResultadoDecimalVO = New ResultadoDecimalVO()
        ' Returns -1 as the totaliser reading; nothing is read from the pump.
        Retorno.NoResultado = -1
        Return Retorno

    End Function

    ''' <summary>
    ''' Apresentar o preço do bico no display da bomba a partir desta operação 
    ''' </summary>
    ''' <returns>Nesta automação retorna sempre -1 no atributo NoResultado</returns>
    ''' <remarks></remarks>
    Public Function ConsultarPrecoDoBico(Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.ConsultarPrecoDoBico

        Dim Retorno As ResultadoDecimalVO = New ResultadoDecimalVO()
        Retorno.NoResultado = -1
        Return Retorno


    End Function


    ''' <summary>
    ''' Limpar todos os identificadores de frentista
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LimparTodosIdentificadoresDeFrentista() As ResultadoBooleanVO Implements IAutomacaoHO.LimparTodosIdentificadoresDeFrentista
        Dim Retorno As ResultadoBooleanVO = New ResultadoBooleanVO()
        ' Reports success without contacting the controller.
        Retorno.IcResultado = True
        Return Retorno
    End Function

    ''' <summary>
    ''' Lê o último abastecimento executado na bomba
    ''' </summary>
    ''' <param name="BDados">Conexão com banco de dados</param>
    ''' <returns>Retorna um objeto AbastecimentoBO</returns>
    Public Function ObterAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, UsuarioVO As UsuarioVO) As AbastecimentoBO Implements IAutomacaoHO.ObterAbastecimento

        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não existe IP cadastrado para esta automação")
        End If

        Dim Fusion As New FusionClass.Fusion()

        ''Conecta no servidor da Fusion
        Fusion.Connection(AutomacaoBombaBO.NoIP)

        Dim abastecimento As New AbastecimentoBO(BDados)

        Dim BicoExiste As String = String.Empty


        If Not Fusion.ConnectionStatus() Then
            Throw New FalhaComunicacaoAutomacaoException("Erro na conexão com o Fusion, verifique o endereço IP")

        End If

        Dim Venda As New FusionClass.FusionSale()

        Try
            ' Requests the sale right after the last counter stored for this automation; a failure
            ' of the call returns Nothing so the caller can poll again.
            Fusion.GetSale(AutomacaoBombaBO.NoContadorAutomacaoBombas + 1, Venda)
        Catch ex As Exception
            Return Nothing
        End Try

        ' A sale id of 0 means nothing is ready, and Nothing is returned without touching the
        ' database.
        If Venda.GetSaleID() = 0 Then
            ''Inclusão efetuada para tratar caso a venda sendo gravada na bomba seja 0  
            ''caso contrário acaba o abastecimento na bomba e não é processado no sistema
            Return Nothing
        Else

            Try

                With abastecimento

                    .CdPessoaUsuaria = CdPessoaUsuaria

                    .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao

                    .NoContador = Venda.GetSaleID()

                    'Quando o numero do contador passa de 10000 são descontados os milhares excedentes para tratar o contador 
                    'que recomeça quando atinge o limite do contador na bomba
                    If .NoContador > 10000 Then
                        ' Wraps the counter back below 10000, e.g. 23456 becomes 23456 - 2 * 10000
                        ' = 3456; exactly 10000 is left unchanged because the test is strictly
                        ' greater.
                        .NoContador -= Math.Truncate(abastecimento.NoContador / 10000) * 10000
                    End If

                    ' Date text is read as year at 0-3, month at 4-5 and day at 6-7, and time text
                    ' as hour at 0-1, minute at 2-3 and second at 4-5; short or non-numeric text
                    ' throws and is wrapped below.
                    .DtTermino = New Date(Venda.GetDateOfTransaction().Substring(0, 4), Venda.GetDateOfTransaction().Substring(4, 2), _
                                          Venda.GetDateOfTransaction().Substring(6, 2), Venda.GetTimeOfTransaction().Substring(0, 2), _
                                          Venda.GetTimeOfTransaction().Substring(2, 2), Venda.GetTimeOfTransaction().Substring(4, 2))

                    .QtTempoSegundos = 0

                    ' CDec parses with the current culture, pt-BR as the program runs (001's
                    ' Web.config), whose decimal separator is the comma "." is swapped for:
                    ' "12.34" becomes "12,34", read as 12.34.
                    .VlTotal = CDec(Venda.GetAmount().Replace(".", ","))

                    .VlPreco = CDec(Venda.GetPPU().Replace(".", ","))

                    If (.VlPreco > 0) Then
                        ' With a positive price the litres are derived as total divided by price
                        ' to five decimals, e.g. 100 / 5.49 gives 18.21494; with no price the
                        ' pump's volume is used.
                        .QtLitros = Convert.ToDouble(Math.Round(CDec(.VlTotal / .VlPreco), 5))
                    Else
                        .QtLitros = Convert.ToDouble(Math.Round(CDec(Venda.GetVolume().Replace(".", ",")), 5))
                    End If


                    ''Quando o totem autoriza o valor do abastecimento e pode ser que não autorize por falta de validação no banco de dados
                    ''Nestes casos a retaguarda solicita que não seja debitado este valor no crédito do cliente assim não imprimindo um saldo negativo
                    ''Neste caso está sendo obtido o preço da bomba e seja calculado o valor do abastecimento
                    If abastecimento.VlPreco = 0 Then
                        ' Zero price falls back to ObterPreco on the shared BicoBO instance and
                        ' recomputes the total to two decimals, e.g. 20 litres at 5.49 gives
                        ' 109.80.
                        abastecimento.VlPreco = BicoBO().ObterPreco(BDados)
                        abastecimento.VlTotal = Math.Round(abastecimento.QtLitros * abastecimento.VlPreco, 2)

                    End If
                    ' Marked as settled only when the total, after the fallback above, is zero.
                    If .VlTotal = 0 Then
                        .IcBaixado = True
                    Else
                        .IcBaixado = False

                    End If


                    ' Keeps the pump's own volume separately from QtLitros, which may have been
                    ' derived from total and price.
                    .QtLitrosAutomacao = CDec(Venda.GetVolume().Replace(".", ","))

                    .DeEnderecoLogicoBico = String.Empty

                    .NoEncerranteInicial = CDec(Venda.GetInitialVolume().Replace(".", ","))

                    ' Closing totaliser is the initial reading plus the pump volume, e.g. 1000.000
                    ' + 20.500 gives 1020.500.
                    .NoEncerranteFechamento = CDec(Venda.GetInitialVolume().Replace(".", ",")) + .QtLitrosAutomacao

                    .IcBaixaAutomatica = False

                    .CdAbastecimento = 0

                    .FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoOProximo

                    .NoTipoVencimento = 0

                    .IcAfericao = False

                    .NoHodometro = 0

                    .DsIdentificadorCartao = String.Empty


                    .DsPosicaoDosDadosDeIdentificacao = String.Empty

                    .IcMarcado = False

                    .NoBomba = Venda.GetPumpNr()

                    .NoMangueira = Venda.GetHoseNr()


                    ' CdBico must be resolved before the tank lookup below, which takes it as
                    ' input.
                    .CdBico = BicoBO().ObterBicoPorBombaEMangueira(BDados, CdPessoaUsuaria, .NoBomba, .NoMangueira)

                    .DeEnderecoLogicoBico = BicoBO().ObterEnderecoLogicoPorBombaEMangueira(BDados, CdPessoaUsuaria, .NoBomba, .NoMangueira)

                    ' CByte requires a tank number from 0 to 255; a larger value raises an
                    ' overflow that is wrapped below.
                    .NoTanque = CByte(BicoBO().ObterTanqueDoBico(BDados, .CdPessoaUsuaria, .CdBico))

                    ' Only the identifier-reading Fusion model extracts a card tag from the
                    ' payment info; other models leave it empty.
                    If AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.FusionUsandoDLLComIdentifid Then

                        Dim DsRetornoDaInformacaoDoPagamento As String = Venda.GetPaymentInfo()

                        ''Buscando o TAG eletronico do abastecimento
                        If DsRetornoDaInformacaoDoPagamento.Split("~"c).Length > 2 Then
                            ' With more than two "~"-separated fields, the tag is 16 characters
                            ' from offset 4 of the second field.
                            Dim IdentificadorCartao As String = DsRetornoDaInformacaoDoPagamento.Split("~"c)(1).Substring(4, 16)
                            ''Retira sinal de igual caso aconteça na bomba
                            .DsIdentificadorCartao = IdentificadorCartao.Replace("=", "")

                        ElseIf InStr(DsRetornoDaInformacaoDoPagamento, "~TAG=", vbTextCompare) > 0 Then
                            ' InStr is 1-based, so its result plus 4 is the 0-based index just
                            ' past "~TAG=", e.g. "X~TAG=..." gives 2 + 4 = 6; fewer than 16
                            ' remaining characters throws.
                            Dim IdentificadorCartao As String = DsRetornoDaInformacaoDoPagamento.Substring(InStr(DsRetornoDaInformacaoDoPagamento, "~TAG=", vbTextCompare) + 4, 16)
                            ''Retira sinal de igual caso aconteça na bomba
                            .DsIdentificadorCartao = IdentificadorCartao.Replace("=", "")
                        End If

                    Else
                        ''Identificação do frentista passou a ocorrer na bomba nos demais modelos
                        .DsIdentificadorCartao = String.Empty
                    End If


                End With


            Catch ex As Exception

                ' Any mapping or lookup failure is reported as a communication failure, keeping
                ' the original exception as inner exception.
                Throw New FalhaComunicacaoAutomacaoException("Erro na leitura do abastecimento", ex)

            End Try

            ' The counter is not advanced here; the caller is left to persist NoContador so the
            ' next read asks for the following sale.
            Return abastecimento
        End If

    End Function



End Class
