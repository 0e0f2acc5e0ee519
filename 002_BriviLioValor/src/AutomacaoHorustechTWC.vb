' Drives a fuel-pump automation controller over a serial port or a TCP socket, turning operations
' on nozzles, RFID cards and fuelling records into short parenthesised ASCII commands and parsing
' the fixed-width replies. Each public operation builds a command, usually appends a two-hex-digit
' checksum from CalcularCheck, and sends it through EnviarComando, which picks the transport once
' through NoTipoPorta and opens or connects on demand through AbrirPorta. Replies are matched by
' length, framing parentheses and fixed error codes and returned as result objects or
' AbastecimentoBO records. Shared state is the open port or socket, the cached transport type,
' lazily built helpers and the last status snapshot.
Imports BriviLio.Valor.Comum
Imports System.Math
Imports System.Threading
Imports System.Net.Sockets
Imports System.Text

Public Class AutomacaoHorustechTWC
    Implements IAutomacaoHO


    ''' <summary>
    ''' A single SerialPort instance is kept for the object's lifetime; AbrirPortaSerial configures
    ''' it only while it is closed, so settings take effect on the next open after a close.
    ''' </summary>
    Private SerialPort As IO.Ports.SerialPort = New IO.Ports.SerialPort
    ''' <summary>
    ''' Status snapshot that ObterStatus compares its first 48 characters against; a real reply
    ''' starts with "(", so the first status reply always differs from this initial value and
    ''' produces a full diff.
    ''' </summary>
    Private DsUltimoStatus As String = "IIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIII"
    ''' <summary>
    ''' Replaced with a new TcpClient after every disconnect or socket IO error, because a closed
    ''' TcpClient cannot connect again.
    ''' </summary>
    Private clientSocket As TcpClient = New TcpClient
    Private serverStream As NetworkStream = Nothing
    Private _boAutomacaobombaBO As AutomacaoBombaBO
    ''' <summary>
    ''' Cached transport choice; it stays at its default until the NoTipoPorta property first
    ''' resolves it.
    ''' </summary>
    Private _noTipoPorta As Comum.Enumerador.TipoPortaAutomacao = Nothing
    Private _BDados As BancoDeDados
    Private _bicoBO As BicoBO
    Private _clienteFidelidadeBO As ClienteFidelidadeBO

    ''' <summary>
    ''' Only stores the references; no port is opened and no socket is connected until AbrirPorta or
    ''' the first EnviarComando.
    ''' </summary>
    Public Sub New(ByRef BDados As BancoDeDados, ByRef boAutomacao As AutomacaoBombaBO)
        _BDados = BDados
        _boAutomacaobombaBO = boAutomacao
    End Sub
    Private ReadOnly Property AutomacaoBombaBO As AutomacaoBombaBO
        Get
            Return _boAutomacaobombaBO
        End Get
    End Property
    ''' <summary>
    ''' Decides the transport once and caches it: a non-default NoPortaAutomacao means serial,
    ''' otherwise the socket is used with NoIP and NoPorta, so a later change to the porta number
    ''' does not switch transports for this instance.
    ''' </summary>
    Private ReadOnly Property NoTipoPorta As Comum.Enumerador.TipoPortaAutomacao
        Get
            If _noTipoPorta = Nothing Then
                If Me.AutomacaoBombaBO.NoPortaAutomacao <> Nothing Then
                    _noTipoPorta = Comum.Enumerador.TipoPortaAutomacao.toSerial
                Else
                    _noTipoPorta = Comum.Enumerador.TipoPortaAutomacao.toSocket
                End If
            End If
            Return _noTipoPorta
        End Get
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the nozzle helper on first use and returns the same instance afterwards,
    ''' sharing this object's BancoDeDados.
    ''' </summary>
    Public Function BicoBO() As BicoBO
        If _bicoBO Is Nothing Then
            _bicoBO = New BicoBO(BDados)
        End If
        Return _bicoBO
    End Function
    ''' <summary>
    ''' Lazily creates the loyalty-client helper on first use; ObterAbastecimento relies on it to
    ''' resolve RFID identifiers.
    ''' </summary>
    Public Function ClienteFidelidadeBO() As ClienteFidelidadeBO
        If _clienteFidelidadeBO Is Nothing Then
            _clienteFidelidadeBO = New ClienteFidelidadeBO(BDados)
        End If
        Return _clienteFidelidadeBO
    End Function
    ''' <summary>
    ''' Returns True both when the port was already open and after a successful Open; a failure to
    ''' open surfaces as an exception from Open rather than a False result.
    ''' </summary>
    Private Function AbrirPortaSerial() As Boolean
        If Me.AutomacaoBombaBO.NoPortaAutomacao = Nothing Then
            Throw New ErroGenericoException("Não existe Porta cadastrada para esta automação")
        End If
        With SerialPort
            If .IsOpen = True Then
                Return True
            Else
                ' The configured number becomes the device name, so a stored 3 opens COM3.
                .PortName = "COM" & Me.AutomacaoBombaBO.NoPortaAutomacao.ToString
                .BaudRate = 9600        ' define 9600 baud
                .Parity = IO.Ports.Parity.None
                .StopBits = IO.Ports.StopBits.One
                .Handshake = IO.Ports.Handshake.None
                .StopBits = IO.Ports.StopBits.One
                .DataBits = 8
                ' Line settings are 9600 baud, 8 data bits, no parity, one stop bit, no handshake,
                ' DTR raised and RTS low; reads and writes time out after 2 seconds.
                .DtrEnable = True
                .RtsEnable = False
                .ReadBufferSize = 2024
                .WriteBufferSize = 512
                .WriteTimeout = 2000
                .ReadTimeout = 2000
                .Open()
                Return True
            End If
        End With
    End Function
    ''' <summary>
    ''' Closes the port; the same SerialPort instance is reopened later by AbrirPortaSerial.
    ''' </summary>
    Private Function FecharPortaSerial() As Boolean
        With SerialPort
            .Close()

        End With
        Return True
    End Function
    ''' <summary>
    ''' Connects only when not yet connected, so repeated calls from EnviarComandoSocket reuse the
    ''' open connection; Connect throws if the controller cannot be reached.
    ''' </summary>
    Private Function ConectarSocket() As Boolean
        If Me.AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New ErroGenericoException("Não existe IP cadastrado para esta automação")
        End If
        With clientSocket
            If .Connected = True Then
                Return True
            Else
                .Connect(Me.AutomacaoBombaBO.NoIP, Me.AutomacaoBombaBO.NoPorta)
                Return True
            End If
        End With

    End Function
    ''' <summary>
    ''' GetStream throws when the client is not connected. After Close the disposed TcpClient
    ''' is replaced with a fresh one, so the next ConectarSocket connects again.
    ''' </summary>
    Private Function DesconectarSocket() As Boolean
        With clientSocket
            .GetStream.Close()
            .Close()
        End With
        clientSocket = New TcpClient
        Return True
    End Function
    ''' <summary>
    ''' Checksum over NoTamanho characters starting at NoPosicaoInicial: character codes are summed
    ''' and wrapped into 0..255 by subtracting 256 whenever the total passes 255, then written as
    ''' two uppercase hex digits. Example for "&amp;M01A" from 0 over 5: 38+77+48+49=212, +65=277,
    ''' wraps to 21, giving "15", so the frame is "(&amp;M01A15)". Callers pass a start of 1 when
    ''' the "(" is already in the string and 0 when it is added afterwards.
    ''' </summary>
    Private Function CalcularCheck(ByRef str As String, ByRef NoPosicaoInicial As Byte, ByRef NoTamanho As Byte) As String
        Dim i As Integer
        Dim DsLetra As String
        Dim NoTotalAsc As Integer

        CalcularCheck = String.Empty
        NoTotalAsc = 0
        ' The range must lie inside str; an index past its end makes Substring throw.
        For i = NoPosicaoInicial To (NoPosicaoInicial + NoTamanho) - 1
            DsLetra = str.Substring(i, 1)
            NoTotalAsc = NoTotalAsc + Asc(DsLetra)
            If NoTotalAsc > 255 Then
                NoTotalAsc = NoTotalAsc - 256
            End If
        Next
        ' Hex gives no leading zero, so a one-digit result is padded below; a sum of 10 becomes
        ' "0A".
        CalcularCheck = Hex(NoTotalAsc)
        If Len(CalcularCheck) = 1 Then
            CalcularCheck = "0" & CalcularCheck
        End If
    End Function
    ''' <summary>
    ''' Single entry point for every command; the transport chosen by NoTipoPorta decides whether
    ''' the wait flag is used, because the serial path always polls for a reply.
    ''' </summary>
    Private Function EnviarComando(ByRef DsComando As String, Optional AguardarRepostaDaAutomacao As Boolean = True) As String
        Try
            If NoTipoPorta = Comum.Enumerador.TipoPortaAutomacao.toSerial Then
                Return EnviarComandoSerial(DsComando)
            Else
                Return EnviarComandoSocket(DsComando, AguardarRepostaDaAutomacao)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Clears both buffers first so a stale reply from an earlier command is not read as this
    ''' command's answer.
    ''' </summary>
    Private Function EnviarComandoSerial(ByRef DsComando As String) As String
        Dim DsRetorno As String = String.Empty
        Dim i As Integer
        Try
            If Me.AbrirPorta = True Then
                SerialPort.DiscardInBuffer()
                SerialPort.DiscardOutBuffer()

                ' WriteLine appends the port's NewLine after the command text.
                SerialPort.WriteLine(DsComando)
                ' Polls up to five times with 500 ms pauses, about 2.5 seconds at most, and keeps
                ' only the first non-empty chunk; if nothing arrives the empty string is returned
                ' and callers treat it as no response.
                For i = 1 To 5
                    DsRetorno = SerialPort.ReadExisting
                    If DsRetorno <> String.Empty Then
                        Exit For
                    Else
                        Threading.Thread.Sleep(500)
                    End If
                Next
            Else
                Return String.Empty
            End If
        Catch ex As System.IO.IOException
            ' IO errors become FalhaComunicacaoAutomacaoException so callers can tell a
            ' communication failure from a bad reply.
            Throw New FalhaComunicacaoAutomacaoException(ex.Message & " ou a automação esta desconectada")
        Catch ex As Exception
            Throw ex
        End Try
        Return DsRetorno
    End Function
    ''' <summary>
    ''' Sends the command as ASCII bytes and, when asked to wait, does one Read into a buffer one
    ''' byte longer than ReceiveBufferSize (a VB array bound is its last index); the reply is then
    ''' cut just after the first ")".
    ''' </summary>
    Private Function EnviarComandoSocket(ByRef DsComando As String, Optional AguardarRepostaDaAutomacao As Boolean = True) As String
        Dim DsRetorno As String = String.Empty
        Try
            If Me.AbrirPorta = True Then
                ' This local stream hides the class field of the same name; each call takes the
                ' stream of the current clientSocket.
                Dim serverStream As NetworkStream = clientSocket.GetStream()
                If serverStream.CanWrite And serverStream.CanRead Then
                    Dim DsComandoEmBytes As Byte() = Encoding.ASCII.GetBytes(DsComando.ToString())
                    serverStream.WriteTimeout = Constante.TIMEOUTSOCKET
                    serverStream.Write(DsComandoEmBytes, 0, DsComandoEmBytes.Length)
                    If AguardarRepostaDaAutomacao = True Then
                        ' Unfilled bytes stay zero and decode to NUL characters, which the final
                        ' Substring removes.
                        Dim RetornoEmBytes As Byte() = New [Byte](clientSocket.ReceiveBufferSize) {}
                        serverStream.ReadTimeout = Constante.TIMEOUTSOCKET
                        ' A single Read returns whatever has arrived so far; a reply that comes in
                        ' several packets is not joined here.
                        serverStream.Read(RetornoEmBytes, 0, clientSocket.ReceiveBufferSize)
                        DsRetorno = Encoding.ASCII.GetString(RetornoEmBytes)
                    End If
                Else
                    If serverStream.CanRead = False Then
                        Throw New Exception("Não é possível enviar dados para este stream na porta sockete")
                    ElseIf serverStream.CanWrite = False Then
                        Throw New Exception("Não é possivel ler dados deste stream na porta sockete")
                    End If
                End If

            Else
                Return String.Empty
            End If
        Catch ex As System.IO.IOException
            ' After an IO error the socket is closed and replaced so that the next AbrirPorta
            ' makes a fresh connection.
            clientSocket.Close()
            clientSocket = New TcpClient
            Throw New FalhaComunicacaoAutomacaoException(ex.Message & " ou a automação esta desconectada")

        Catch ex As Exception
            Throw ex
        End Try
        ' Keeps everything up to and including the first ")". Example: a buffer holding "(M01)"
        ' followed by NULs gives IndexOf 4 and returns "(M01)". With no ")" IndexOf is -1, the
        ' length becomes 0 and the empty string is returned, which is also the result when no
        ' reply was awaited.
        Return DsRetorno.Substring(0, DsRetorno.Substring(0, DsRetorno.IndexOf(")") + 1).Length)
    End Function
    ''' <summary>
    ''' Reads the six-digit record counter at characters 46..51 of a 123-character fuelling record;
    ''' any other length gives -1.
    ''' </summary>
    Private Function ObterContador(ByRef strDaAutomacao As String) As Integer
        ObterContador = -1
        If strDaAutomacao.Length = 123 Then
            ObterContador = CInt(strDaAutomacao.Substring(46, 6))
        End If
    End Function
    ''' <summary>
    ''' Decodes a 123-character fuelling record. Layout by zero-based index: 12..17 total, 18..23
    ''' quantity, 24..27 unit price, 28 price-scale code, 29 total/quantity-scale code, 30..33
    ''' duration in hex seconds, 34..35 logical nozzle, 36..45 day, hour, minute, month and
    ''' two-digit year, 46..51 counter, 52..61 closing totaliser, 65..68 identification position,
    ''' 86..101 card, 102..117 client RFID, 118..119 memory status, 120..121 checksum.
    ''' </summary>
    Private Function InterpretarAbastecimento123(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        Dim AbastecimentoBO As New AbastecimentoBO(BDados)
        Dim VlPreco1 As Decimal
        Dim DsCheck As String


        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If

        ' Memory status must be "00" before anything else is trusted; the checksum is only checked
        ' after that.
        If strDaAutomacao.Substring(118, 2) <> "00" Then
            Throw New Exception("Status de integridade de memória de abastecimentos posição (118, 2) ,valor encontrado : " & strDaAutomacao.Substring(118, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        Else
            ' Covers 119 characters from index 1, everything after "(" up to and including the
            ' status pair, and is compared with the two hex digits at 120..121.
            DsCheck = CalcularCheck(strDaAutomacao, 1, 119)
            If DsCheck <> strDaAutomacao.Substring(120, 2) Then
                Throw New Exception("Verifica se o registro e valido (atraves do check sum) posição (120,2)  o valor calculado é : " & DsCheck & " e o valor esperado é : " & strDaAutomacao.Substring(120, 2) & " ,string de retorno : " & strDaAutomacao)
            Else
                With AbastecimentoBO
                    .TpOrigemRegistro = Comum.Enumerador.TpOrigemRegistro.Automacao
                    ' The code at 29 sets the decimal scale of the six-digit total: A and E divide
                    ' by 100, F and B by 1000, 5 by 10. Example: code A with "001234" gives 12.34.
                    ' Any other code leaves VlTotal unset, which the fallback below and IcBaixado
                    ' handle.
                    If strDaAutomacao.Substring(29, 1) = "A" Then
                        .VlTotal = Decimal.Parse(strDaAutomacao.Substring(12, 6)) / 100 '"$99990.99"
                    ElseIf strDaAutomacao.Substring(29, 1) = "E" Then
                        .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(12, 6)) / 100)
                    ElseIf strDaAutomacao.Substring(29, 1) = "F" Then
                        .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(12, 6)) / 1000)
                    ElseIf strDaAutomacao.Substring(29, 1) = "5" Then
                        .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(12, 6)) / 10) '"$999999.9"
                    ElseIf strDaAutomacao.Substring(29, 1) = "B" Then
                        .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(12, 6)) / 1000) '"$99999.999"
                    End If
                    ' The code at 28 scales the four-digit unit price: 3 divides by 1000, 2 by
                    ' 100, 1 by 10. Example: code 3 with "5479" gives 5.479.
                    If strDaAutomacao.Substring(28, 1) = "3" Then
                        .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(24, 4)) / 1000) '"$99.999"
                    ElseIf strDaAutomacao.Substring(28, 1) = "2" Then
                        .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(24, 4)) / 100) '"$999.99"
                    ElseIf strDaAutomacao.Substring(28, 1) = "1" Then
                        .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(24, 4)) / 10) '"$9999.9"

                    End If

                    ' The same code at 29 scales the quantity with its own divisors: A and B by
                    ' 100, E and F by 1000, 5 by 10; code A with "000225" gives 2.25.
                    If strDaAutomacao.Substring(29, 1) = "A" Then
                        VlPreco1 = (Decimal.Parse(strDaAutomacao.Substring(18, 6)) / 100) '"99999.99"
                    ElseIf strDaAutomacao.Substring(29, 1) = "E" Then
                        VlPreco1 = (Decimal.Parse(strDaAutomacao.Substring(18, 6)) / 1000) '"999.999"
                    ElseIf strDaAutomacao.Substring(29, 1) = "F" Then
                        VlPreco1 = (Decimal.Parse(strDaAutomacao.Substring(18, 6)) / 1000) '"999999.999"
                    ElseIf strDaAutomacao.Substring(29, 1) = "5" Then
                        VlPreco1 = (Decimal.Parse(strDaAutomacao.Substring(18, 6)) / 10) '"99999999.9"
                    ElseIf strDaAutomacao.Substring(29, 1) = "B" Then
                        VlPreco1 = (Decimal.Parse(strDaAutomacao.Substring(18, 6)) / 100) '"999.99"
                    End If
                    ' The raw quantity reported by the controller is kept apart from QtLitros,
                    ' which may be recomputed below.
                    .QtLitrosAutomacao = VlPreco1
                    ' When the total field decoded to zero or was not set but a quantity exists,
                    ' the total is rebuilt from quantity times price, rounded to cents.
                    If AbastecimentoBO.QtLitrosAutomacao > 0 And AbastecimentoBO.VlTotal = Nothing Then
                        .VlTotal = Math.Round(VlPreco1 * AbastecimentoBO.VlPreco, 2)
                    End If

                    ' The configured mode decides the source of litres: the controller's quantity
                    ' (with the total recomputed from it) or total divided by price, five
                    ' decimals, with zero litres when the price is zero.
                    If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                        .QtLitros = VlPreco1
                        .VlTotal = Math.Round((VlPreco1 * .VlPreco), 2)
                    Else
                        If .VlPreco > 0 Then
                            .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                        Else
                            .QtLitros = 0
                        End If
                    End If

                    ' Whenever the stored litres are within 1 of total divided by price, total
                    ' over price wins, even in the controller-quantity mode. Example: price 5.479
                    ' and quantity 2.25 give total 12.33, and 12.33 / 5.479 rounds to 2.25041,
                    ' which replaces 2.25.
                    If .VlPreco > 0 Then
                        If Abs(.QtLitros - (Math.Round(.VlTotal / .VlPreco, 5))) < 1 Then
                            .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                        End If
                    End If

                    ' A record whose total is still zero is flagged with IcBaixado.
                    If .VlTotal = Nothing Then
                        .IcBaixado = True
                    End If
                    ' Duration is four hex digits, so "003C" becomes 60 seconds.
                    AbastecimentoBO.QtTempoSegundos = Integer.Parse(strDaAutomacao.Substring(30, 4), Globalization.NumberStyles.HexNumber)


                    ' Two-character logical address; ObterAbastecimento uses it to find the nozzle
                    ' in the database.
                    .DeEnderecoLogicoBico = strDaAutomacao.Substring(34, 2)
                    .NoContador = Val(strDaAutomacao.Substring(46, 6))
                    ' Ten digits with two implied decimals, so "0000123456" becomes 1234.56.
                    .NoEncerranteFechamento = CDbl(Val(strDaAutomacao.Substring(52, 10)) / 100)
                    .DsIdentificadorRfidCliente = strDaAutomacao.Substring(102, 16)
                    .DsIdentificadorCartao = strDaAutomacao.Substring(86, 16)
                    .DsPosicaoDosDadosDeIdentificacao = strDaAutomacao.Substring(65, 4)

                    ' The record carries only a two-digit year; the century is taken from the
                    ' first two digits of the current year, and seconds are always zero. A field
                    ' out of range makes the Date constructor throw.
                    .DtTermino = New Date(CInt(Now.Year.ToString.Substring(0, 2) & strDaAutomacao.Substring(44, 2)), CInt(strDaAutomacao.Substring(42, 2)), CInt(strDaAutomacao.Substring(36, 2)), CInt(strDaAutomacao.Substring(38, 2)), CInt(strDaAutomacao.Substring(40, 2)), CInt("00"))

                End With
            End If
        End If
        InterpretarAbastecimento123 = AbastecimentoBO


    End Function
    ''' <summary>
    ''' Diffs the status reply against DsUltimoStatus at indexes 2..33; each changed character
    ''' yields four entries carrying that character as status, for addresses 64 apart. Example: a
    ''' change at index 2 produces 04, 44, 84 and C4; at index 33 it produces 23, 63, A3 and E3.
    ''' </summary>
    Private Sub ConverterStringStatusEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))
        Dim i As Integer

        Dim objResultadoAtualizarStatusBico As AutomacaoBombaBP.ResultadoAtualizarStatusBico

        For i = 2 To 33
            If strDaAutomacao.Substring(i, 1) <> DsUltimoStatus.Substring(i, 1) Then
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 2).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 66).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 130).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 194).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads the reply to the visualisation command as 8-character records whose first two
    ''' characters are a hex nozzle address, and for each known address adds its three sibling
    ''' addresses in the same 64-apart group with status "B". A body whose length is not a multiple
    ''' of 8 makes the last Substring throw.
    ''' </summary>
    Private Sub ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))
        Dim i As Integer
        Dim objResultadoAtualizarStatusBico As AutomacaoBombaBP.ResultadoAtualizarStatusBico
        Dim DsIdentificadorCartao As String = String.Empty

        ' An empty reply or "(0)" adds nothing.
        If strDaAutomacao = "" Or strDaAutomacao = "(0)" Then
            Exit Sub
        End If
        ' Drops the opening and closing characters, so "(0A000000)" becomes "0A000000".
        Dim DsTratado As String = strDaAutomacao.Substring(1, Len(strDaAutomacao) - 2)

        For i = 0 To DsTratado.Length - 1 Step 8
            Dim DsNumeroDoBico As String = DsTratado.Substring(i, 8).Substring(0, 2)
            ' Parsed as hex: "0A" is 10, "44" is 68.
            Dim NoBico As Integer = Val("&H" & DsNumeroDoBico)

            ' Four bands, 04..23, 44..63, 84..A3 and C4..E3 in hex, match the address groups used
            ' by ConverterStringStatusEmObjeto; addresses outside them are skipped. Example: 0A
            ' (10) adds 4A, 8A and CA.
            If NoBico >= 4 And NoBico <= 35 Then
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico + 64).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico + 128).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico + 192).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


            ElseIf NoBico >= 68 And NoBico <= 99 Then
                ' Second band: 4A (74) adds 0A, 8A and CA.
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico - 64).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico + 64).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico + 128).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


            ElseIf NoBico >= 132 And NoBico <= 163 Then
                ' Third band: 8A (138) adds 0A, 4A and CA.
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico - 128).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico - 64).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico + 64).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)
            ElseIf NoBico >= 196 And NoBico <= 227 Then

                ' Fourth band: CA (202) adds 0A, 4A and 8A.
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico - 192).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico - 128).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(NoBico - 64).PadLeft(2, CChar("0"))
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Opens or connects according to the cached transport; EnviarComandoSerial and
    ''' EnviarComandoSocket call this before every command.
    ''' </summary>
    Public Function AbrirPorta() As Boolean Implements IAutomacaoHO.AbrirPorta
        Dim bRetorno As Boolean = False
        If NoTipoPorta = Comum.Enumerador.TipoPortaAutomacao.toSerial Then
            bRetorno = AbrirPortaSerial()
        Else
            bRetorno = ConectarSocket()
        End If
        Return bRetorno
    End Function
    ''' <summary>
    ''' Socket teardown only; it does not check the transport type, unlike FecharPorta.
    ''' </summary>
    Public Function FecharSocket() As Boolean Implements IAutomacaoHO.FecharSocket
        Return DesconectarSocket()
    End Function
    ''' <summary>
    ''' Sends "(&amp;H" plus day, hour and minute in ddHHmm form plus ")"; success is a 4-character
    ''' reply framed by parentheses.
    ''' </summary>
    Public Function AlterarDataEHora() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AlterarDataEHora
        Dim DsComando As String
        Dim DsRetorno As String
        Dim NoTamanho As Byte
        Dim Encontrou As Boolean = False
        DsComando = "(&H" & Format(Now, "ddHHmm") & ")"
        DsRetorno = EnviarComando(DsComando)
        AlterarDataEHora = New Comum.ResultadoBooleanVO
        ' DsRetorno is not re-read inside the loop, so each pass tests the same reply and a
        ' mismatch only adds 3 × 500 ms before returning.
        For NoCont As Integer = 1 To 3
            NoTamanho = Len(DsRetorno)
            If NoTamanho = 4 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(3, 1) = ")" Then
                AlterarDataEHora.IcResultado = True
                Exit For
            Else
                Threading.Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno

    End Function
    ''' <summary>
    ''' Sends the nozzle's stored price, then verifies it by reading the price back with
    ''' ConsultarPrecoDoBico.
    ''' </summary>
    Public Function AlterarPreco(Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AlterarPreco
        Dim VlPreco As Decimal = Bico.ObterPreco(BDados)

        Dim DsComando As String
        Dim DsRetorno As String
        Dim DsErro As String
        Dim NoCont As Integer
        Dim retorno As New Comum.ResultadoBooleanVO()

        ' The command has four price digits with three implied decimals, so 9.999 is the largest
        ' price it can carry.
        If Convert.ToDouble(VlPreco) > 9.999 Then
            retorno.IcResultado = False
            retorno.DsResultadoErro = " para " + VlPreco.ToString() + " e não é permitido valor maior que 9,999"
            Return retorno
        End If

        ' Layout "(&U", two-character address, "00", price × 1000 in four digits; 5.479 becomes
        ' "5479".
        DsComando = "(&U" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "00" & Format(VlPreco * 1000, "0000")
        DsErro = "0"
        ' Starting at 1 skips "(" and covers the 10 characters "&U", address, "00" and price.
        DsComando &= CalcularCheck(DsComando, 1, 10) & ")"
        DsRetorno = EnviarComando(DsComando)

        ' The reply is not re-read between passes; a non-empty reply of another shape makes all
        ' three passes pause one second each and return retorno unchanged.
        For NoCont = 1 To 3
            If DsRetorno <> String.Empty Then
                If Len(DsRetorno) = 5 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(4, 1) = ")" Then
                    ' Fixed error replies: "t" timeout, "b" invalid nozzle code, "r" pump response
                    ' error.
                    If DsRetorno = "(U?t)" Then
                        retorno.IcResultado = False
                        retorno.DsResultadoErro = " Erro de Timeout da bomba"
                        Exit For
                    ElseIf DsRetorno = "(U?b)" Then
                        retorno.IcResultado = False
                        retorno.DsResultadoErro = " Erro do código de bico " & Bico.DeEnderecoLogicoBico.Substring(0, 2) & " inválido"
                        Exit For
                    ElseIf DsRetorno = "(U?r)" Then
                        retorno.IcResultado = False
                        retorno.DsResultadoErro = " Erro de resposta da bomba"
                        Exit For
                    ElseIf DsRetorno.Substring(2, 2) = Bico.DeEnderecoLogicoBico.Substring(0, 2) Then
                        Dim novoPrecoDaAutomacao As Decimal = ConsultarPrecoDoBico(Bico).NoResultado
                        If novoPrecoDaAutomacao = VlPreco Then
                            retorno.IcResultado = True
                            Exit For
                        Else
                            retorno.IcResultado = False
                            retorno.DsResultadoErro = " Foi enviado o preço para a bomba " + VlPreco.ToString + "'Mais o preço não foi alterado para '" + novoPrecoDaAutomacao.ToString
                            Exit For
                        End If
                    Else
                        retorno.IcResultado = False
                        retorno.DsResultadoErro = " A automação retornou o número lógico " & DsRetorno.Substring(2, 2) & " e o endereço lógico do sistema é " & Bico.DeEnderecoLogicoBico.Substring(0, 2)
                        Exit For
                    End If
                End If
            Else
                retorno.IcResultado = False
                retorno.DsResultadoErro = " 0; A automação não retornou nenhuma resposta para a mudança do preço " + VlPreco.ToString()
                Exit For
            End If
            Thread.Sleep(1000)
        Next

        Return retorno
    End Function
    ''' <summary>
    ''' Returns Nothing when the first 48 characters of the "(&amp;S)" reply match the snapshot,
    ''' otherwise a list built from the diff followed by corrections from the "(&amp;V)" command.
    ''' </summary>
    Public Function ObterStatus(ByRef BDados As BancoDeDados) As System.Collections.Generic.List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) Implements IAutomacaoHO.ObterStatus

        ' BDados is not used by this method.
        Dim DsComando As String = "(&S)"
        Dim DsComando2 As String
        Dim DsRetorno As String = String.Empty
        Dim DsRetorno2 As String
        Dim DsErro As String = String.Empty

        DsRetorno = EnviarComando(DsComando)


        ' The reply must have at least 48 characters before the comparison below.
        If DsRetorno.Length < 48 Then
            Throw New FalhaComunicacaoAutomacaoException("A automação retornou uma resposta de status incompleta: " & DsRetorno)
        End If
        ' Only the first 48 characters decide whether anything changed; the diff itself looks at
        ' indexes 2..33.
        If DsUltimoStatus.Substring(0, 48) = DsRetorno.Substring(0, 48) Then
            Return Nothing
        Else
            Dim ResultadoAtualizarStatusBico As New List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)
            ' The diff runs only for a 51-character framed reply; other lengths still go on to the
            ' "(&V)" step with an empty list.
            For NoCont As Integer = 1 To 5
                If DsRetorno.Length = 51 AndAlso DsRetorno.Substring(0, 1) = "(" AndAlso DsRetorno.Substring(50, 1) = ")" Then
                    ConverterStringStatusEmObjeto(DsRetorno, ResultadoAtualizarStatusBico)
                    Exit For
                Else
                    Thread.Sleep(100)
                End If
            Next
            DsComando2 = "(&V)"
            DsRetorno2 = EnviarComando(DsComando2)
            For NoCont As Integer = 1 To 5
                ' Neither loop re-reads its reply, so the passes only repeat the same test with
                ' 100 ms pauses.
                If DsRetorno2 <> "(0)" Then
                    If DsRetorno2.Substring(0, 1) = "(" And DsRetorno2.Substring(Len(DsRetorno2) - 1, 1) = ")" Then
                        ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(DsRetorno2, ResultadoAtualizarStatusBico)
                        Exit For
                    Else
                        Thread.Sleep(100)
                    End If
                Else
                    Thread.Sleep(100)
                End If
            Next
            ' The snapshot is stored only after both commands and only for a well-formed
            ' reply, so the next comparison is against this full reply, parentheses included.
            If DsRetorno.Length = 51 AndAlso DsRetorno.Substring(0, 1) = "(" AndAlso DsRetorno.Substring(50, 1) = ")" Then
                Me.DsUltimoStatus = DsRetorno
            End If
            Return ResultadoAtualizarStatusBico
        End If
    End Function
    ''' <summary>
    ''' Authorises the nozzle with mode "A"; any 5-character framed reply counts as success, error
    ''' codes included.
    ''' </summary>
    Public Function AutorizarAbastecimento(Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        ' The checksum is taken before the parentheses are added, so start 0 and length 5 cover
        ' "&M", the two-character address and the mode letter.
        Dim DsComando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "A"
        Dim DsRetorno As String
        Dim Encontrou As Boolean = False
        AutorizarAbastecimento = New Comum.ResultadoBooleanVO

        DsComando = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"
        DsRetorno = EnviarComando(DsComando)

        ' DsRetorno is fixed for all three passes; the pauses only delay the failure result.
        For NoCont As Integer = 1 To 3
            If Len(DsRetorno) = 5 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(4, 1) = ")" Then
                AutorizarAbastecimento.IcResultado = True
                Exit For
            Else
                AutorizarAbastecimento.IcResultado = False
                AutorizarAbastecimento.DsResultadoErro = "Erro ao autorizar o abastecimento"
                Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno

    End Function
    ''' <summary>
    ''' Preset authorisation by money value: "&amp;P", address and the value in cents as six digits,
    ''' checksum over those 10 characters.
    ''' </summary>
    Public Function AutorizarAbastecimento(Bico As BicoBO, VlAbastecimento As Decimal) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento
        ' 50.00 becomes "005000"; the six-digit field holds up to 9999.99.
        Dim DsComando As String = "&P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & Format(Math.Round(VlAbastecimento * 100, 0), "000000")
        Dim DsRetorno As String
        Dim Encontrou As Boolean = False
        AutorizarAbastecimento = New Comum.ResultadoBooleanVO

        DsComando = "(" & DsComando & CalcularCheck(DsComando, 0, 10) & ")"
        DsRetorno = EnviarComando(DsComando)

        For NoCont As Integer = 1 To 3
            ' Success only when the controller echoes "(P" plus the same address plus ")".
            If DsRetorno = "(P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & ")" Then
                AutorizarAbastecimento.IcResultado = True
                Exit For
            Else
                AutorizarAbastecimento.IcResultado = False
                AutorizarAbastecimento.DsResultadoErro = "Erro ao autorizar o abastecimento"
                Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno

    End Function

    ''' <summary>
    ''' Disables the identification sensor before blocking; that call's result is not checked and
    ''' does not affect the returned result.
    ''' </summary>
    Public Function BloquearBico(Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.BloquearBico
        DesabilitaSensorDeIdentificacao(Bico)
        Dim DsComando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "B"
        Dim DsRetorno As String
        BloquearBico = New Comum.ResultadoBooleanVO
        ' CByte("0") and CByte("5") are the same 0 and 5 used by the other mode commands.
        DsComando = "(" & DsComando & CalcularCheck(DsComando, CByte("0"), CByte("5")) & ")"
        DsRetorno = EnviarComando(DsComando)

        ' Error replies are "(M?t)" timeout, "(M?b)" bad nozzle code, "(M?m)" bad mode character
        ' and "(M?r)" pump response error; any other framed 5-character reply counts as success.
        If Len(DsRetorno) = 5 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(4, 1) = ")" Then
            If DsRetorno = "(M?t)" Then
                BloquearBico.IcResultado = False
                BloquearBico.DsResultadoErro = " Timeout da bomba"
            ElseIf DsRetorno = "(M?b)" Then
                BloquearBico.IcResultado = False
                BloquearBico.DsResultadoErro = " Código de bico inválido"
            ElseIf DsRetorno = "(M?m)" Then
                BloquearBico.IcResultado = False
                BloquearBico.DsResultadoErro = " Caractere de modo inválido"
            ElseIf DsRetorno = "(M?r)" Then
                BloquearBico.IcResultado = False
                BloquearBico.DsResultadoErro = " Erro de resposta da bomba"
            Else
                BloquearBico.IcResultado = True
            End If
        Else
            BloquearBico.IcResultado = False
            BloquearBico.DsResultadoErro = "Não foi possivel bloquear o bico a messagem de retorno é :" & DsRetorno
        End If

    End Function
    ''' <summary>
    ''' Same mode command as BloquearBico with letter "S" and the same error codes, inside a loop
    ''' that never re-reads the reply.
    ''' </summary>
    Public Function PararBico(Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.PararBico
        Dim DsComando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "S"
        Dim DsRetorno As String
        Dim Encontrou As Boolean = False
        PararBico = New Comum.ResultadoBooleanVO

        DsComando = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"
        DsRetorno = EnviarComando(DsComando)

        For NoCont As Integer = 1 To 3
            If Len(DsRetorno) = 5 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(4, 1) = ")" Then
                If DsRetorno = "(M?t)" Then
                    PararBico.IcResultado = False
                    PararBico.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf DsRetorno = "(M?b)" Then
                    PararBico.IcResultado = False
                    PararBico.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf DsRetorno = "(M?m)" Then
                    PararBico.IcResultado = False
                    PararBico.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf DsRetorno = "(M?r)" Then
                    PararBico.IcResultado = False
                    PararBico.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                Else
                    PararBico.IcResultado = True
                    Exit For
                End If

            Else
                PararBico.IcResultado = False
                PararBico.DsResultadoErro = " Erro ao parar o bico"
                Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno

    End Function
    ''' <summary>
    ''' Enables the identification sensor first, its result ignored, then sends mode "L" with the
    ''' same reply handling as PararBico.
    ''' </summary>
    Public Function LiberarBico(Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LiberarBico
        HabilitaSensorDeIdentificao(Bico)
        Dim DsComando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "L"
        Dim DsRetorno As String
        Dim Encontrou As Boolean = False
        LiberarBico = New Comum.ResultadoBooleanVO

        DsComando = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"
        DsRetorno = EnviarComando(DsComando)

        For NoCont As Integer = 1 To 3
            If Len(DsRetorno) = 5 And Mid(DsRetorno, 1, 1) = "(" And Mid(DsRetorno, 5, 1) = ")" Then
                If DsRetorno = "(M?t)" Then
                    LiberarBico.IcResultado = False
                    LiberarBico.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf DsRetorno = "(M?b)" Then
                    LiberarBico.IcResultado = False
                    LiberarBico.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf DsRetorno = "(M?m)" Then
                    LiberarBico.IcResultado = False
                    LiberarBico.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf DsRetorno = "(M?r)" Then
                    LiberarBico.IcResultado = False
                    LiberarBico.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                Else
                    LiberarBico.IcResultado = True
                    Exit For
                End If

            Else
                LiberarBico.IcResultado = False
                LiberarBico.DsResultadoErro = " Erro ao liberar o bico"
                Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno

    End Function
    ''' <summary>
    ''' Mode "H"; a new result object is returned explicitly instead of through the function name.
    ''' </summary>
    Public Function HabilitaSensorDeIdentificao(Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.HabilitaSensorDeIdentificao
        Dim DsComando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "H"
        Dim DsRetorno As String
        Dim Encontrou As Boolean = False
        Dim obj As New Comum.ResultadoBooleanVO

        DsComando = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"
        DsRetorno = EnviarComando(DsComando)

        For NoCont As Integer = 1 To 3
            If Len(DsRetorno) = 5 And Mid(DsRetorno, 1, 1) = "(" And Mid(DsRetorno, 5, 1) = ")" Then
                If DsRetorno = "(M?t)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf DsRetorno = "(M?b)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf DsRetorno = "(M?m)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf DsRetorno = "(M?r)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                Else
                    obj.IcResultado = True
                    Exit For
                End If

            Else
                obj.IcResultado = False
                obj.DsResultadoErro = " Erro ao habilitar sensor de identifição"
                Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno
        Return obj
    End Function
    ''' <summary>
    ''' Mode "I" with the same reply handling as HabilitaSensorDeIdentificao.
    ''' </summary>
    Public Function DesabilitaSensorDeIdentificacao(Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.DesabilitaSensorDeIdentificacao
        Dim DsComando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "I"
        Dim DsRetorno As String
        Dim Encontrou As Boolean = False
        Dim obj As New Comum.ResultadoBooleanVO

        DsComando = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"
        DsRetorno = EnviarComando(DsComando)

        For NoCont As Integer = 1 To 3
            If Len(DsRetorno) = 5 And Mid(DsRetorno, 1, 1) = "(" And Mid(DsRetorno, 5, 1) = ")" Then
                If DsRetorno = "(M?t)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf DsRetorno = "(M?b)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf DsRetorno = "(M?m)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf DsRetorno = "(M?r)" Then
                    obj.IcResultado = False
                    obj.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                Else
                    obj.IcResultado = True
                    Exit For
                End If


            Else
                obj.IcResultado = False
                obj.DsResultadoErro = " Erro ao desabilitar sensor de identificação"
                Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno
        Return obj
    End Function
    ''' <summary>
    ''' Removes an attendant card by sending a 37-character "?F" record with the card in the
    ''' deletion slot and the stored position, then checks that the controller reports an empty card
    ''' at that position.
    ''' </summary>
    Public Function ExcluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDeFrentista
        Dim DsComando As String
        Dim DsRetorno As String
        Dim NoTamanho As Long
        Dim Encontrou As Boolean = False

        ' Identifiers must be exactly 16 characters because the record layout has a fixed
        ' 16-character field.
        If Len(CartaoRFId.DsIdentificadorCartao) <> 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If
        If CartaoRFId.NoPosicaoRegistro < 0 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a posição do cartao deve ser maior que zero")
        End If

        ' Layout: "?F", "0F", "A", 16-character card, "00", position padded to 6 digits, 8 zeros,
        ' 37 characters in all, which the checksum below covers from index 0.
        DsComando = ""
        DsComando &= "?F" 'Comando Para Excluir Cartao Teclado
        DsComando &= "0F" 'ID Da Tecalo
        DsComando &= "A" 'Número Do Bico
        DsComando &= CartaoRFId.DsIdentificadorCartao 'Número Do Cartão
        DsComando &= "00" 'Posição Do Cartão
        DsComando &= CartaoRFId.NoPosicaoRegistro.ToString.PadLeft(6, CChar("0")) 'ID Do Frentista
        DsComando &= "00000000"
        DsComando &= CalcularCheck(DsComando, 0, 37)
        DsComando = "(" & DsComando & ")"
        DsRetorno = EnviarComando(DsComando)
        ExcluirIdentificadorDeFrentista = New Comum.ResultadoBooleanVO
        For NoCont As Integer = 1 To 3
            NoTamanho = Len(DsRetorno)
            ' Only a 52-character framed reply is read; since DsRetorno is not re-read, any other
            ' reply falls through to the not-responding message after about 1.5 seconds.
            If NoTamanho = 52 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(51, 1) = ")" Then
                Encontrou = True
                ' Val gives 0 for "000000" or non-numeric text, so a zero position in characters
                ' 3..8 counts as failure.
                If Val(DsRetorno.Substring(3, 6)) = Nothing Then
                    ExcluirIdentificadorDeFrentista.IcResultado = False
                    ExcluirIdentificadorDeFrentista.DsResultadoErro = "Erro na exclusao do cartao, verifique se o cartão  " & CartaoRFId.DsIdentificadorCartao & " está gravado na posição  " & CartaoRFId.NoPosicaoRegistro
                    Exit For
                ElseIf DsRetorno.Substring(15, 16) <> "0000000000000000" Then
                    ExcluirIdentificadorDeFrentista.IcResultado = False
                    ExcluirIdentificadorDeFrentista.DsResultadoErro = "Erro na exclusao do cartao, na posição  " & CartaoRFId.NoPosicaoRegistro & " está gravado o cartao  " & DsRetorno.Substring(15, 16) & " "
                    Exit For
                Else
                    ExcluirIdentificadorDeFrentista.IcResultado = True
                    Exit For
                End If
            Else
                Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno

        If Encontrou = False Then
            ExcluirIdentificadorDeFrentista.IcResultado = False
            ExcluirIdentificadorDeFrentista.DsResultadoErro = "O cartao nao pode ser excluído, a automaçao nao responde"
        End If
    End Function
    ''' <summary>
    ''' Closes whichever transport NoTipoPorta selected.
    ''' </summary>
    Public Function FecharPorta() As Boolean Implements IAutomacaoHO.FecharPorta
        Dim bRetorno As Boolean = False
        If NoTipoPorta = Comum.Enumerador.TipoPortaAutomacao.toSerial Then
            bRetorno = FecharPortaSerial()
        Else
            bRetorno = DesconectarSocket()
        End If
        Return bRetorno

    End Function
    ''' <summary>
    ''' Registers a card and returns the controller's storage position in NoResultado, or -1 with an
    ''' error text.
    ''' </summary>
    Public Function IncluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As Comum.ResultadoIntegerVO Implements IAutomacaoHO.IncluirIdentificadorDeFrentista
        Dim DsComando As String
        Dim DsRetorno As String
        Dim NoTamanho As Long
        Dim Encontrou As Boolean = False
        Dim DsErro As String = String.Empty
        Dim DsTpIdentificacao As String
        IncluirIdentificadorDeFrentista = New Comum.ResultadoIntegerVO

        If Len(CartaoRFId.DsIdentificadorCartao) <> 16 Then

            IncluirIdentificadorDeFrentista.NoResultado = -1
            IncluirIdentificadorDeFrentista.DsResultadoErro = "Erro na inclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres"

            Return IncluirIdentificadorDeFrentista
        End If


        DsComando = ""
        DsComando &= "?F"
        ' The code after "?F" depends on the card type: "27" for an attendant, "04" for a loyalty
        ' client; any other type throws.
        If CartaoRFId.NoTipoIdentificacao = Enumerador.NoTipoIdentificacaoRfid.Frentista Then

            DsComando &= "27"

        ElseIf CartaoRFId.NoTipoIdentificacao = Enumerador.NoTipoIdentificacaoRfid.ClienteFidelidade Then

            DsComando &= "04"
        Else
            Throw New Exception("Não existe veiculo e nem usuário vinculado na IdentificacaoRFID : " & CartaoRFId.DsIdentificadorCartao & " ,Numero da etiqueta :" & CartaoRFId.DsEtiqueta)
        End If
        DsComando &= "G"
        DsComando &= CartaoRFId.DsIdentificadorCartao 'Número Do Cartão
        DsComando &= "0000"
        DsComando &= "0000"
        DsComando &= "0000"
        DsComando &= "0000"
        ' Record is "?F", type code, "G", 16-character card and 16 zeros, 37 characters, all
        ' covered by the checksum.
        DsComando &= CalcularCheck(DsComando, 0, 37)
        DsComando = "(" & DsComando & ")"

        ' Fixed 3-second pause before every inclusion command.
        Thread.Sleep(3000)
        DsRetorno = EnviarComando(DsComando)
        For NoCont As Integer = 1 To 3
            NoTamanho = Len(DsRetorno)
            If NoTamanho = 0 Then
                IncluirIdentificadorDeFrentista.NoResultado = -1
                IncluirIdentificadorDeFrentista.DsResultadoErro = "o cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & DsComando & " -> retorno: " & DsRetorno
            End If
            ' The position comes from characters 3..8 of a 52-character framed reply and is
            ' converted implicitly to Integer; "000042" gives 42.
            If NoTamanho = 52 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(51, 1) = ")" Then
                IncluirIdentificadorDeFrentista.NoResultado = DsRetorno.Substring(3, 6)
                Encontrou = True
                Exit For
            Else

                Threading.Thread.Sleep(500)
            End If
        Next 'Fim Do Trecho onde procura a string de retorno
        ' DsErro is never set in this method, so this check always passes and only Encontrou
        ' decides the fallback message.
        If DsErro.Length = 0 Then
            If Encontrou = False Then
                IncluirIdentificadorDeFrentista.NoResultado = -1
                IncluirIdentificadorDeFrentista.DsResultadoErro = "O cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & DsComando & " -> retorno: " & DsRetorno

            End If
        End If
    End Function
    ''' <summary>
    ''' Adds a card to the controller's block list with "&amp;M99", "b" and the 16-character card,
    ''' checksum over those 21 characters.
    ''' </summary>
    Friend Function IncluirIdentificadorNaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.IncluirIdentificadorNaListaNegra
        If Len(CartaoRfIdBO.DsIdentificadorCartao) <> 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If
        Dim DsComando As String = ""
        Dim DsRetorno As String
        DsComando &= "&M99"
        DsComando &= "b"
        DsComando &= CartaoRfIdBO.DsIdentificadorCartao 'Número Do Cartão
        DsComando &= CalcularCheck(DsComando, 0, 21)
        DsComando = "(" & DsComando & ")"
        DsRetorno = EnviarComando(DsComando)
        Dim obj = New Comum.ResultadoBooleanVO
        ' Empty reply or "(M?f)" fails, "(M99)" succeeds; any other reply returns the result
        ' object without setting IcResultado.
        If DsRetorno = String.Empty Then
            obj.IcResultado = False
            obj.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return obj
        ElseIf DsRetorno = "(M?f)" Then
            obj.IcResultado = False
            obj.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return obj
        ElseIf DsRetorno = "(M99)" Then
            obj.IcResultado = True
        End If
        Return obj

    End Function
    ''' <summary>
    ''' Same frame as IncluirIdentificadorNaListaNegra with letter "I" and the same reply handling
    ''' and messages.
    ''' </summary>
    Friend Function ExcluirIdentificadorDaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDaListaNegra
        If Len(CartaoRfIdBO.DsIdentificadorCartao) <> 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If
        Dim DsComando As String = ""
        Dim DsRetorno As String
        DsComando &= "&M99"
        DsComando &= "I"
        DsComando &= CartaoRfIdBO.DsIdentificadorCartao 'Número Do Cartão
        DsComando &= CalcularCheck(DsComando, 0, 21)
        DsComando = "(" & DsComando & ")"
        DsRetorno = EnviarComando(DsComando)
        Dim obj = New Comum.ResultadoBooleanVO
        If DsRetorno = String.Empty Then
            obj.IcResultado = False
            obj.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return obj
        ElseIf DsRetorno = "(M?f)" Then
            obj.IcResultado = False
            obj.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return obj
        ElseIf DsRetorno = "(M99)" Then
            obj.IcResultado = True
        End If
        Return obj
    End Function
    ''' <summary>
    ''' "&amp;M99c" has no card field, so the checksum covers only those 5 characters.
    ''' </summary>
    Friend Function LimparListaNegra() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LimparListaNegra
        Dim DsComando As String = ""
        Dim DsRetorno As String
        DsComando &= "&M99"
        DsComando &= "c"
        DsComando &= CalcularCheck(DsComando, 0, 5)
        DsComando = "(" & DsComando & ")"
        DsRetorno = EnviarComando(DsComando)
        Dim obj = New Comum.ResultadoBooleanVO
        If DsRetorno = String.Empty Then
            obj.IcResultado = False
            obj.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return obj
        ElseIf DsRetorno = "(M?f)" Then
            obj.IcResultado = False
            obj.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return obj
        ElseIf DsRetorno = "(M99)" Then
            obj.IcResultado = True
        End If
        Return obj
    End Function
    ''' <summary>
    ''' Sends "(&amp;I)" without waiting for a reply and always reports 1; ObterAbastecimento calls
    ''' it while the controller keeps returning its fixed all-F reply.
    ''' </summary>
    Public Function IncrementarContadorNaAutomacao() As Comum.ResultadoIntegerVO Implements IAutomacaoHO.IncrementarContadorNaAutomacao
        Dim DsComando As String = "(&I)"
        Dim DsRetorno As String = String.Empty
        IncrementarContadorNaAutomacao = New Comum.ResultadoIntegerVO
        DsRetorno = EnviarComando(DsComando, False)
        IncrementarContadorNaAutomacao.NoResultado = 1
    End Function
    ''' <summary>
    ''' Reads a nozzle's totaliser: "(&amp;T", address, "L" and a checksum from index 1 over 5
    ''' characters, which assumes a two-character address since the whole DeEnderecoLogicoBico is
    ''' appended here.
    ''' </summary>
    Public Function LerEncerrante(Bico As BicoBO) As Comum.ResultadoDecimalVO Implements IAutomacaoHO.LerEncerrante
        Dim DsComando As String = "(&T" & Bico.DeEnderecoLogicoBico & "L"
        Dim DsRetorno As String
        Dim i As Integer
        DsComando = DsComando & CalcularCheck(DsComando, 1, 5) & ")"
        DsRetorno = EnviarComando(DsComando)

        ' Runs only when the reply is already 16 characters, and the reply is never re-read, so at
        ' most it adds 100 ms pauses while the framing test fails.
        If Len(DsRetorno) = 16 Then 'trecho para escutar a bomba
            For i = 1 To 10
                If Len(DsRetorno) = 16 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(15, 1) = ")" Then
                    Exit For
                Else
                    Threading.Thread.Sleep(100)
                End If
            Next
        End If

        LerEncerrante = New Comum.ResultadoDecimalVO
        If DsRetorno = "(T?b)" Then
            LerEncerrante.NoResultado = -1
            LerEncerrante.DsResultadoErro = "Erro na leitura do encerrante 'Código do Bico'"
        ElseIf DsRetorno = "(T?m)" Then
            LerEncerrante.NoResultado = -1
            LerEncerrante.DsResultadoErro = "Erro na leitura do encerrante 'Caractere Modo'"
        ElseIf DsRetorno = "(T?t)" Then
            LerEncerrante.NoResultado = -1
            LerEncerrante.DsResultadoErro = "Erro na leitura do encerrante 'TimeOut'"
        ElseIf DsRetorno = "(T?r)" Then
            LerEncerrante.NoResultado = -1
            LerEncerrante.DsResultadoErro = "Erro na leitura do encerrante 'Não Houve Resposta'"
        ElseIf Not Len(DsRetorno) = 16 Or Not DsRetorno.Substring(0, 1) = "(" Or Not DsRetorno.Substring(15, 1) = ")" Then
            LerEncerrante.NoResultado = -1
            LerEncerrante.DsResultadoErro = "Erro na leitura do encerrante"
        ElseIf Not CalcularCheck(DsRetorno, 1, 12) = DsRetorno.Substring(13, 2) Then
            LerEncerrante.NoResultado = -1
            LerEncerrante.DsResultadoErro = "Erro no calculo do 'Check Sum'"
        Else
            ' Eight digits at 5..12 with two implied decimals: "00123456" becomes 1234.56, which
            ' is also stored on the nozzle as its last totaliser reading.
            LerEncerrante.NoResultado = CDec(DsRetorno.Substring(5, 8)) / 100
            Bico.NoUltEncerrante = LerEncerrante.NoResultado
        End If
    End Function
    ''' <summary>
    ''' Same request and reply checks as LerEncerrante with mode "U"; AlterarPreco uses this to
    ''' confirm a price change.
    ''' </summary>
    Public Function ConsultarPrecoDoBico(Bico As BicoBO) As Comum.ResultadoDecimalVO Implements IAutomacaoHO.ConsultarPrecoDoBico
        Dim DsComando As String = "(&T" & Bico.DeEnderecoLogicoBico & "U"
        Dim DsRetorno As String
        Dim i As Integer
        Dim VlPreco As Decimal = 0
        DsComando = DsComando & CalcularCheck(DsComando, 1, 5) & ")"
        DsRetorno = EnviarComando(DsComando)

        If Len(DsRetorno) = 16 Then 'trecho para escutar a bomba
            For i = 1 To 10
                If Len(DsRetorno) = 16 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(15, 1) = ")" Then
                    Exit For
                Else
                    Threading.Thread.Sleep(100)
                End If
            Next
        End If

        ConsultarPrecoDoBico = New Comum.ResultadoDecimalVO
        If DsRetorno = "(T?b)" Then
            ConsultarPrecoDoBico.NoResultado = -1
            ConsultarPrecoDoBico.DsResultadoErro = "Erro na leitura do preço 'Código do Bico'"
        ElseIf DsRetorno = "(T?m)" Then
            ConsultarPrecoDoBico.NoResultado = -1
            ConsultarPrecoDoBico.DsResultadoErro = "Erro na leitura do preço 'Caractere Modo"
        ElseIf DsRetorno = "(T?t)" Then
            ConsultarPrecoDoBico.NoResultado = -1
            ConsultarPrecoDoBico.DsResultadoErro = "Erro na leitura do preço 'TimeOut'"
        ElseIf DsRetorno = "(T?r)" Then
            ConsultarPrecoDoBico.NoResultado = -1
            ConsultarPrecoDoBico.DsResultadoErro = "Erro na leitura do preço 'Não Houve Resposta'"
        ElseIf Not Len(DsRetorno) = 16 Or Not DsRetorno.Substring(0, 1) = "(" Or Not DsRetorno.Substring(15, 1) = ")" Then
            ConsultarPrecoDoBico.NoResultado = -1
            ConsultarPrecoDoBico.DsResultadoErro = "Erro na leitura do preço do bico"
        ElseIf Not CalcularCheck(DsRetorno, 1, 12) = DsRetorno.Substring(13, 2) Then
            ConsultarPrecoDoBico.NoResultado = -1
            ConsultarPrecoDoBico.DsResultadoErro = "Erro no calculo do 'Check Sum'"
        Else
            ' Four digits at 9..12 with three implied decimals, so "5479" becomes 5.479, matching
            ' the scale used by AlterarPreco.
            ConsultarPrecoDoBico.NoResultado = CDec(DsRetorno.Substring(9, 4)) / 1000
        End If
    End Function
    ''' <summary>
    ''' Sends a fixed clear-all command without waiting and reports success without any reply check.
    ''' </summary>
    Public Function LimparTodosIdentificadoresDeFrentista() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LimparTodosIdentificadoresDeFrentista

        Dim DsRetorno As String
        Dim DsComando As String = "(?F00L0000000000000000000000010000000032)"
        LimparTodosIdentificadoresDeFrentista = New Comum.ResultadoBooleanVO
        DsRetorno = EnviarComando(DsComando, False)
        LimparTodosIdentificadoresDeFrentista.IcResultado = True

    End Function
    ''' <summary>
    ''' Fetches the next fuelling record with "(&amp;A299)", forces a request by number when the
    ''' controller's counter is not the expected one, decodes the 123-character record and resolves
    ''' nozzle, tank and loyalty client from the database.
    ''' </summary>
    Public Function ObterAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, UsuarioVO As Comum.UsuarioVO) As AbastecimentoBO Implements IAutomacaoHO.ObterAbastecimento
        Dim DsComando As String = "(&A299)"
        Dim DsRetorno As String = String.Empty
        ' Expected counter is the last stored counter plus one; it wraps from 10000 to 0 below, so
        ' it stays within 0..9999.
        Dim NoContador As Integer = Me.AutomacaoBombaBO.NoContadorAutomacaoBombas + 1
        Dim AbastecimentoBO As AbastecimentoBO
        Dim BicoBP As BicoBP
        Dim IcMudouContador As Boolean = False
        DsRetorno = EnviarComando(DsComando)

        ' "(0)" means no record is waiting and yields Nothing instead of an error.
        If DsRetorno = "(0)" Then
            Return Nothing
        End If

        If DsRetorno = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")
        ElseIf DsRetorno.Length >= 48 AndAlso DsRetorno.Substring(12, 36) = "FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF00" Then
            Throw New ExceptionAutomacao("Foi pedido o abastecimento especifico a automação retornou a : " + DsRetorno)
        ElseIf DsRetorno = "(AFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF013A)" Then
            ' As long as the controller returns exactly this fixed reply, the counter is
            ' incremented, a second passes and the record is requested again, with no limit on the
            ' number of rounds.
            While (DsRetorno = "(AFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF013A)")
                IncrementarContadorNaAutomacao()
                Threading.Thread.Sleep(1000)
                DsRetorno = EnviarComando(DsComando)
            End While
        End If
        ' A reply that is not 123 characters gives -1, which differs from any expected counter and
        ' so forces the request by number.
        Dim NoContadorDaAutomacao As Long = ObterContador(DsRetorno)
        If NoContador = 10000 Then
            NoContador = 0
        End If
        ' Example: stored counter 41 makes 42 expected; if the record carries another counter,
        ' "(&LC0042" plus a checksum over the 7 characters after "(" and ")" requests record 42
        ' directly.
        If NoContadorDaAutomacao - NoContador <> 0 Then
            DsRetorno = String.Empty
            DsComando = String.Empty
            IcMudouContador = True
            DsComando += "(&LC" & Format(NoContador, "0000")
            DsComando &= CalcularCheck(DsComando, 1, 7)
            DsComando = DsComando & ")"
            DsRetorno = EnviarComando(DsComando)
            If DsRetorno = String.Empty Then
                Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")
            End If
            ' Substring(12, 36) needs a reply of at least 48 characters here; shorter replies make
            ' it throw.
            If DsRetorno.Substring(12, 36) = "FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF00" Then
                Return Nothing
            End If
        End If
        BicoBP = New BicoBP(BDados, UsuarioVO)
        AbastecimentoBO = Nothing
        ' Only a 123-character framed record is decoded; every other shape throws with the reply
        ' and its length.
        If DsRetorno.Length = 123 And DsRetorno.Substring(0, 1) = "(" And DsRetorno.Substring(122, 1) = ")" Then
            AbastecimentoBO = InterpretarAbastecimento123(BDados, DsRetorno)
        Else
            Throw New Exception("A automação esta retornando uma string : " & DsRetorno & " e o sistema não preparado para tamanho de : " & DsRetorno.Length.ToString)
        End If
        If AbastecimentoBO Is Nothing Then
            Return Nothing
        Else
            AbastecimentoBO.CdPessoaUsuaria = CdPessoaUsuaria
            ' BicoBO here goes through this class's lazily created helper; a logical address with
            ' no matching nozzle or tank stops the import with an exception.
            AbastecimentoBO.CdBico = BicoBO.ObterBicoPorEnderecoLogico(BDados, AbastecimentoBO.CdPessoaUsuaria, AbastecimentoBO.DeEnderecoLogicoBico)
            If AbastecimentoBO.CdBico = Nothing Then
                Throw New Exception("Não foi possivel encontrar o bico com o numero logico : " & AbastecimentoBO.DeEnderecoLogicoBico.ToString & " , Contadodor : " & NoContador.ToString & " , " & DsRetorno)
            End If
            AbastecimentoBO.NoTanque = BicoBO.ObterTanqueDoBico(BDados, AbastecimentoBO.CdPessoaUsuaria, AbastecimentoBO.CdBico)
            If AbastecimentoBO.NoTanque = Nothing Then
                Throw New Exception("Não foi possivel encontrar o tanque para o bico : " & AbastecimentoBO.CdBico.ToString & " , Contadodor : " & NoContador.ToString & " , " & DsRetorno)
            End If
            ' All-zero and all-F RFID fields are treated as no client; any other identifier must
            ' resolve to a loyalty client or the import fails.
            If AbastecimentoBO.DsIdentificadorRfidCliente <> "0000000000000000" AndAlso AbastecimentoBO.DsIdentificadorRfidCliente <> "FFFFFFFFFFFFFFFF" Then
                AbastecimentoBO.CdClienteFidelidade = ClienteFidelidadeBO._obterClienteFidelidade(BDados, AbastecimentoBO.DsIdentificadorRfidCliente)
                If AbastecimentoBO.CdClienteFidelidade = Nothing Then
                    Throw New Exception("Não foi possivel encontrar o clienteFidelidade :" & AbastecimentoBO.DsIdentificadorRfidCliente.ToString & " , Contadodor : " & NoContador.ToString & " , " & DsRetorno)
                End If
            End If
            ' Records whether the counter mismatch led to a request by number or the record came
            ' from the plain next-record request.
            If IcMudouContador = True Then
                AbastecimentoBO.FlTipoPedidoFeitoAutomacao = Enumerador.TipoPedidoFeitoAutomacao.FoiPedidoPorNumero
            Else
                AbastecimentoBO.FlTipoPedidoFeitoAutomacao = Enumerador.TipoPedidoFeitoAutomacao.FoiPedidoOProximo
            End If
        End If


        Return AbastecimentoBO
    End Function

End Class
