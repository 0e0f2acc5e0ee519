' Drives a fuelling controller over either a serial COM port or a TCP socket for the IAutomacaoHO
' interface, building text command frames, sending them and parsing the text replies by character
' position. Most commands share one frame: ">?", the payload length as four hex digits, the
' payload, then a two-hex-digit check from CalcularCheck, sent through EnviarComando, which opens
' the transport on demand through AbrirPorta and picks serial or socket through NoTipoPorta. A
' 12-character reply starting with ">!" is an acknowledgement whose flag characters report status
' or error codes, while longer replies carry nozzle status or a fuelling record with litres,
' price, totals, date and card. State shared between calls is the SerialPort or TcpClient, the
' cached transport choice, a lazily built BicoBO and DsUltimoStatus, which ObterStatus uses to
' report only nozzles whose status changed. The three blacklist commands use a separate
' parenthesised frame checked from its first character.
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.Enumerador
Imports System.IO.Ports
Imports System.Net.Sockets

''' <summary>
''' Holds one serial port and one TCP client for its whole life; the first command opens whichever
''' transport NoTipoPorta selects, and later commands reuse it until FecharPorta, or an IOException
''' on the socket, closes it.
''' </summary>
Public Class AutomacaoHorustechIdentifid
    Implements IAutomacaoHO

    ''' <summary>
    ''' Configured only when opened in AbrirPortaSerial; while it stays open the same settings and
    ''' connection are reused by every command.
    ''' </summary>
    Private SerialPort As New System.IO.Ports.SerialPort

    'Essa variável guarda a ultima resposta da automação. Inicializada com o tamanho máximo de um retorno
    Private DsUltimoStatus As String = "IIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIII"

    ''' <summary>
    ''' Replaced with a new TcpClient by DesconectarSocket and by the IOException handler in
    ''' EnviarComandoSocket, so the next ConectarSocket always works on a client that has not been
    ''' closed.
    ''' </summary>
    Private clientSocket As New System.Net.Sockets.TcpClient
    Private serverStream As NetworkStream = Nothing
    ''' <summary>
    ''' Configuration read on each use: COM port number, IP and TCP port, the stored record counter
    ''' and the quantity mode used when parsing records.
    ''' </summary>
    Private _boAutomacaobombaBO As AutomacaoBombaBO

    ''' <summary>
    ''' Cached transport choice filled by NoTipoPorta on first read.
    ''' </summary>
    Private _noTipoPorta As TipoPortaAutomacao
    Private _BDados As BancoDeDados

    Private _bicoBO As BicoBO


    ''' <summary>
    ''' Only keeps the database and configuration references; no port or socket is opened until a
    ''' command goes through AbrirPorta.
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

    Private ReadOnly Property NoTipoPorta() As TipoPortaAutomacao
        Get
            ' A COM port number that is not Nothing selects Serial, otherwise Socket. The
            ' comparison with Nothing tests the enum's zero value, so the choice is cached after
            ' the first read unless the chosen member is that zero value, in which case it is
            ' worked out again on each read.
            If _noTipoPorta = Nothing Then
                If AutomacaoBombaBO.NoPortaAutomacao <> Nothing Then
                    _noTipoPorta = TipoPortaAutomacao.Serial
                Else
                    _noTipoPorta = TipoPortaAutomacao.Socket
                End If
            End If

            Return _noTipoPorta
        End Get
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public Function BicoBO() As BicoBO
        ' Created on first call with the current BDados and reused; ObterAbastecimento uses it to
        ' map a logical nozzle address to a nozzle and then to its tank.
        If _bicoBO Is Nothing Then
            _bicoBO = New BicoBO(BDados)
        End If
        Return _bicoBO
    End Function

#Region "Portas"
    ''' <summary>
    ''' abre uma porta serial .
    ''' </summary>
    Private Function AbrirPortaSerial() As Boolean
        'Abre e configura a porta de comunicação com a bomba.

        If AutomacaoBombaBO.NoPortaAutomacao = Nothing Then
            ' A missing port number stops here with ErroGenericoException, before the SerialPort
            ' is touched.
            Throw New ErroGenericoException("Não existe Porta cadastrada para esta automação")
        End If

        With SerialPort
            ' Returning early on an open port means the settings below are applied only on the
            ' first open after a close; changing them has no effect on a port that is already
            ' open.
            If .IsOpen Then
                Return True
            End If

            ' The port name is COM followed by the configured number, e.g. 3 gives COM3.
            .PortName = "COM" & AutomacaoBombaBO.NoPortaAutomacao.ToString ' Name of the COM port.
            .BaudRate = 9600 '  Baud Rate (Velocidade em bits por segundo).
            .Parity = System.IO.Ports.Parity.None ' Paridade.
            .StopBits = StopBits.One ' Stop Bits.
            .Handshake = Handshake.None ' Handshake.
            .StopBits = System.IO.Ports.StopBits.One
            .DataBits = 8 ' Data Bits.
            .DtrEnable = True
            .RtsEnable = False

            .ReadBufferSize = 2024
            .WriteBufferSize = 512

            ' Both directions time out after 2000 ms; a write timeout raises TimeoutException,
            ' which EnviarComandoSerial passes on unchanged because it only wraps IOException.
            .WriteTimeout = 2000
            .ReadTimeout = 2000
            ' Open throws when the port cannot be opened, and that exception reaches whoever
            ' called AbrirPorta; otherwise the function reports True.
            .Open()
        End With
        Return True

    End Function

    ''' <summary>
    ''' Fecha a porta Serial.
    ''' </summary>
    Private Function FecharPortaSerial() As Boolean
        'Esta função fecha a porta serial.

        With SerialPort
            ' The instance is kept, so the next command reapplies the settings in AbrirPortaSerial
            ' and opens it again.
            .Close()

        End With
        Return True
    End Function

    Private Function ConectarSocket() As Boolean
        Dim i As Integer
        ' An empty IP stops here with ErroGenericoException before any connection attempt.
        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New ErroGenericoException("Não existe IP cadastrado para esta automação")
        End If

        With clientSocket
            ' Connected reflects the last socket operation, so a peer that dropped silently still
            ' counts as connected until a read or write fails; EnviarComandoSocket then replaces
            ' the client.
            If .Connected Then
                Return True
            End If
            ' Connect blocks until the connection is made or fails, throwing SocketException on
            ' failure, which propagates out of AbrirPorta.
            .Connect(AutomacaoBombaBO.NoIP, AutomacaoBombaBO.NoPorta)
        End With
        Return True


    End Function
    Private Function DesconectarSocket() As Boolean

        With clientSocket
            ' GetStream throws InvalidOperationException when the client is not connected. A
            ' closed TcpClient cannot connect again, so a new one replaces it.
            If .Connected Then
                .GetStream().Close()
            End If
            .Close()

        End With

        Me.clientSocket = New TcpClient

        ' Always reports True; a failure while closing surfaces as an exception instead.
        Return True

    End Function


#End Region

#Region "Funções de apoio"

    ''' <summary>
    ''' Sums the character codes of NoTamanho characters starting at index NoPosicaoInicial, keeps
    ''' the sum modulo 256 and returns it as two uppercase hex digits. For "&gt;?" frames callers
    ''' pass 1 and the frame length minus one, so every character after the leading '&gt;' is
    ''' covered. Example: "&gt;?000201" with 1 and 7 sums "?000201": 63+48+48+48+50 = 257, wrapped
    ''' to 1, then +48+49 = 98, giving "62".
    ''' </summary>
    Private Function CalcularCheck(ByRef str As String, ByRef NoPosicaoInicial As Byte, ByRef NoTamanho As Byte) As String
        'Essa função responde a soma hexadecimal da string recebida de acordo com o tamanho e posição inicial passados como parametro.

        Dim i, NoTotalSoma As Integer
        Dim CommandHex As String = String.Empty
        Dim Car As String

        NoTotalSoma = 0

        ' The range must lie inside str: NoPosicaoInicial + NoTamanho may not exceed str.Length,
        ' or Substring throws ArgumentOutOfRangeException.
        For i = NoPosicaoInicial To NoPosicaoInicial + NoTamanho - 1

            Car = str.Substring(i, 1)
            NoTotalSoma += Asc(Car)

            ' Each added code is at most 255, so a single subtraction brings the running sum back
            ' into 0..255.
            If NoTotalSoma > 255 Then
                NoTotalSoma = NoTotalSoma - 256
            End If


        Next


        ' Hex gives uppercase digits with no padding, e.g. 10 becomes "A"; the step below pads it
        ' to "0A" so the check is always two characters.
        CommandHex = Hex(NoTotalSoma)

        'caso a somatoria seja menor que 10 , coloca um "0" esquerda
        If Len(CommandHex) = 1 Then
            CommandHex = "0" & CommandHex
        End If

        Return CommandHex

    End Function
    Private Function EnviarComando(ByRef DsComando As String, Optional ByVal AguardarRepostaDaAutomacao As Boolean = True) As String


        Try
            ' AguardarRepostaDaAutomacao only affects the socket path; the serial path always
            ' polls for a reply. Exceptions from either path are rethrown as they are.
            If NoTipoPorta = TipoPortaAutomacao.Serial Then
                Return EnviarComandoSerial(DsComando)
            Else
                Return EnviarComandoSocket(DsComando, AguardarRepostaDaAutomacao)
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function EnviarComandoSerial(ByRef DsComando As String) As String
        Dim strTempRetorno As String = String.Empty

        Try

            ' AbrirPorta opens whichever transport is configured and throws if it cannot, so the
            ' write below only runs on an open port.
            If AbrirPorta() Then

                ' Discarding both buffers first keeps bytes left from an earlier exchange from
                ' being read as this command's reply.
                SerialPort.DiscardInBuffer()
                SerialPort.DiscardOutBuffer()

                ' WriteLine sends the port's NewLine after the frame, a line feed unless changed,
                ' whereas the socket path sends the frame with no terminator.
                SerialPort.WriteLine(DsComando)

                'Aguarda o recebimento dos dados
                Dim i As Integer

                ' Polls up to five times with 500 ms sleeps after each empty read, so a silent
                ' device yields an empty string after about 2.5 s; the first non-empty
                ' ReadExisting is returned as received, with no check of its framing or length
                ' here.
                For i = 1 To 5
                    strTempRetorno = SerialPort.ReadExisting
                    If strTempRetorno <> String.Empty Then
                        Exit For
                    End If

                    System.Threading.Thread.Sleep(500)

                Next
            Else
                Return String.Empty
            End If

        Catch ex As System.IO.IOException
            ' IOException becomes FalhaComunicacaoAutomacaoException carrying the original message
            ' plus a note that the device may be disconnected; other exceptions pass through.
            Throw New FalhaComunicacaoAutomacaoException(ex.Message & " ou a automação esta desconectada")
        Catch ex As Exception
            Throw ex
        End Try

        Return strTempRetorno

    End Function
    Private Function EnviarComandoSocket(ByRef DsComando As String, Optional ByVal AguardarRepostaDaAutomacao As Boolean = True) As String
        Dim strTempRetorno As String = String.Empty
        Dim strTempRetorno2 As String = String.Empty

        Try

            If AbrirPorta() Then

                ' The stream belongs to clientSocket and is closed together with it in
                ' DesconectarSocket or in the handler below.
                Dim serverStream As NetworkStream = clientSocket.GetStream()


                If serverStream.CanWrite And serverStream.CanRead Then

                    Dim inStream As Byte() = Nothing
                    ' The frame goes out as ASCII bytes with no line ending.
                    Dim outStream As Byte() = System.Text.Encoding.ASCII.GetBytes(DsComando.ToString())
                    ' TIMEOUTSOCKET is used for both the write and the read; a timed-out Read
                    ' surfaces as IOException and lands in the handler below.
                    serverStream.WriteTimeout = TIMEOUTSOCKET
                    serverStream.Write(outStream, 0, outStream.Length)
                    serverStream.Flush()

                    ' With AguardarRepostaDaAutomacao False nothing is read and the method returns
                    ' an empty string.
                    If AguardarRepostaDaAutomacao Then
                        ' VB array bounds are inclusive, so the buffer holds ReceiveBufferSize + 1
                        ' bytes; a single Read fills it with whatever has arrived and the unused
                        ' bytes stay zero.
                        inStream = New [Byte](clientSocket.ReceiveBufferSize) {}
                        serverStream.ReadTimeout = TIMEOUTSOCKET
                        serverStream.Read(inStream, 0, clientSocket.ReceiveBufferSize)
                        serverStream.Flush()
                        ' Decoding the whole buffer leaves trailing NUL characters. The first two
                        ' characters are kept and the cleaned text appended: ">!0208KK" followed
                        ' by NULs becomes ">!" & "0208KK" = ">!0208KK", because the cleaning drops
                        ' '>', '!' and the NULs.
                        strTempRetorno = System.Text.Encoding.ASCII.GetString(inStream)
                        strTempRetorno2 = strTempRetorno.Substring(0, 2)
                        strTempRetorno2 = strTempRetorno2 & LimparRespostaDaPortaSocket(strTempRetorno)
                    End If

                Else
                    ' Reached only when the stream cannot both read and write; one of the two
                    ' exceptions below is raised.
                    If Not serverStream.CanRead Then
                        Throw New Exception("Não é possível enviar dados para este stream na porta sockete")
                    ElseIf Not serverStream.CanWrite Then
                        Throw New Exception("Não é possivel ler dados deste stream na porta sockete")
                    End If

                End If

            Else
                Return String.Empty
            End If

        Catch ex As System.IO.IOException
            ' After an IOException the client is closed and replaced, so the next AbrirPorta
            ' connects afresh instead of reusing a broken connection.
            clientSocket.Close()

            Me.clientSocket = New TcpClient

            Throw New FalhaComunicacaoAutomacaoException(ex.Message & " ou a automação esta desconectada")
        Catch ex As Exception
            Throw ex
        End Try

        ' Returns the rebuilt reply, or an empty string when no reply was awaited.
        Return strTempRetorno2

    End Function

    Public Function LimparRespostaDaPortaSocket(ByVal DsTexto As String) As String
        Try
            ' Keeps only word characters, dots, '@' and '-'; everything else, including '>', '!',
            ' '?', parentheses and NULs, is removed, e.g. ">!0004AB" followed by NULs becomes
            ' "0004AB".
            Return System.Text.RegularExpressions.Regex.Replace(DsTexto, "[^\w\.@-]", "")
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function ObterContador(ByRef strDaAutomacao As String) As Integer

        'Retorna o último número do contador do cabeçote 
        Dim noContador As Long = -1

        ' Only a 115-character reply yields a counter, read from the six characters at index 8,
        ' the same field InterpretarAbastecimento115 stores in NoContador; any other length gives
        ' -1, and "000123" gives 123.
        If strDaAutomacao.Length = 115 Then
            ' The string-to-Long conversion is implicit, so non-digit text at that position throws
            ' InvalidCastException.
            noContador = strDaAutomacao.Substring(8, 6)
        End If

        ObterContador = noContador
    End Function

    Private Function InterpretarAbastecimento74(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO

        'b. Não possui valor (significa que está em venda)
        'Letra "A" = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "E" = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "F" = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "5"  = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "B" ou "3" = existe valor V1 bomba
        Dim abastecimento As New AbastecimentoBO(BDados)

        Dim vlRetorno As Decimal

        ' "(0)" means no record. Otherwise the two characters at 47 and at 69 must both be "00"
        ' and the check over indexes 1..70 must equal the two characters at 71, or Nothing is
        ' returned; a reply shorter than 73 characters makes Substring throw.
        If strDaAutomacao = "(0)" Then Return Nothing ' Se não possui nenhum abastecimento ja retorno direto vazio
        If strDaAutomacao.Substring(47, 2) <> "00" Or strDaAutomacao.Substring(69, 2) <> "00" Then 'Verifica de a msg tem "00" e"00"
            Return Nothing
        End If
        If CalcularCheck(strDaAutomacao, 1, 70) <> strDaAutomacao.Substring(71, 2) Then 'se o check da automação não bater retorna vazio
            Return Nothing
        End If

        With abastecimento
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao

            'o valor total da transação esta na 2ª posição na string 
            'o primeiro caracter referencia o valor
            If strDaAutomacao.Substring(18, 1) = "A" Then
                ' The letter at index 18 sets the decimals of the six-digit total at index 1: A
                ' and E divide by 100, F and B by 1000, 5 by 10, so "A" with "001250" gives 12.50.
                ' Any other letter leaves VlTotal as initialised.
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(1, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(1, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(1, 6)) / 1000
            End If

            ' The digit at index 17 sets the decimals of the four-digit price at index 13: 3 gives
            ' thousandths, 2 hundredths, 1 ten-thousandths, so "3" with "2500" gives 2.500.
            If strDaAutomacao.Substring(17, 1) = "3" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 1000
            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 100
            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 10000
            End If

            'Adicionado para mostrar a Qt_litros que vem da automacao para o Buscando via Tcp
            If strDaAutomacao.Substring(18, 1) = "A" Then
                ' The same letter scales the six-digit quantity at index 7 with its own divisors:
                ' A and B by 100, E and F by 1000, 5 by 10, so "A" with "000500" gives 5.00
                ' litres.
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 100 'Trata a 99 normal da Automacao
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 100
            End If


            .QtLitrosAutomacao = Convert.ToDouble(vlRetorno)
            ' A record with a quantity but no total gets total = quantity × price rounded to two
            ' decimals, e.g. 5.00 at 2.500 gives 12.50.
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Math.Round((vlRetorno) * .VlPreco, 2)
            End If
            'verifica se a automação é do tipo venda por quantidade
            'caso seja a quantidade de litros abastecido é a mesmo da automação 
            'agora se for a valor a bomba já grava a quantidade certa de acordo com o valor

            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                ' In QuantidadeRecebidaAutomacao mode the device quantity becomes the litres and
                ' the total is recomputed from it; otherwise litres come from total / price, or
                ' stay Nothing (zero) when no price was read.
                .QtLitros = Convert.ToDouble(vlRetorno)
                .VlTotal = Math.Round((vlRetorno) * .VlPreco, 2)
            Else
                If .VlPreco > 0 Then
                    .QtLitros = Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))
                Else
                    .QtLitros = Nothing
                End If
            End If
            If .VlPreco > 0 Then
                ' Litres within one unit of total / price are replaced by that ratio rounded to
                ' five places, tying them to the two-decimal total. Example: quantity 2.000 at
                ' 4.567 gives total round(9.134, 2) = 9.13, so litres become 1.99912 rather than
                ' 2.
                If (Math.Abs(.QtLitros - Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))) < 1) Then
                    .QtLitros = Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))
                End If
            End If

            If .VlTotal = 0 Then .IcBaixado = True

            ' Duration is four hex digits, e.g. "003C" gives 60 seconds; Val stops at the first
            ' character that is not a hex digit.
            .QtTempoSegundos = Val("&H" & strDaAutomacao.Substring(19, 4))

            ' Logical nozzle address as two characters; ObterAbastecimento uses it to look up the
            ' nozzle and tank.
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
            .NoContador = Val(strDaAutomacao.Substring(33, 4))
            ' The closing totaliser is ten digits with two implied decimals, e.g. "0000123456"
            ' gives 1234.56.
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            Dim icDataValida As Boolean = False
            ' The three two-character fields hold day, hour and minute; they count as valid only
            ' when all six characters are digits and not all zero.
            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    icDataValida = True
                End If
            End If

            If icDataValida Then
                .DtTermino = Now.Date
                ' The record has no month or year, so the loop walks back from today's midnight up
                ' to 365 days to the latest date whose day of month matches. Example: on the 10th,
                ' day 28 resolves to the 28th of the previous month. A day that never matches,
                ' such as 32, leaves the date 365 days back at midnight.
                For i = 1 To 365
                    If DateAndTime.Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(25, 2)) Then
                        ' Date.Parse reads the dd/MM/yyyy text, with hour, minute and zero
                        ' seconds, under the current culture's rules.
                        .DtTermino = Date.Parse(Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00")
                        Exit For
                    Else
                        .DtTermino = .DtTermino.AddDays(-1)
                    End If

                Next
            Else
                .DtTermino = Now
            End If

            ' Card identifier is the 16 characters at index 49, and its storage position the four
            ' characters at index 65.
            .DsIdentificadorCartao = strDaAutomacao.Substring(49, 16)
            .DsPosicaoDosDadosDeIdentificacao = strDaAutomacao.Substring(65, 4)

        End With

        Return abastecimento

    End Function

    Private Function InterpretarAbastecimento75(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        'b. Não possui valor (significa que está em venda)
        'Letra "A" = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "E" = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "F" = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "5"  = existe valor por causa da bomba reflex.(bomba antiga)
        'Letra "B" ou "3" = existe valor V1 bomba

        Dim abastecimento As New AbastecimentoBO(BDados)

        Dim vlRetorno As Decimal

        ' Same layout as InterpretarAbastecimento74 shifted one character to the right: the "00"
        ' fields at 48 and 70, the check over indexes 1..71 compared with the two characters at
        ' 72, and every field below starting one index later.
        If strDaAutomacao = "(0)" Then Return Nothing ' Se não possui nenhum abastecimento ja retorno direto vazio
        If strDaAutomacao.Substring(48, 2) <> "00" Or strDaAutomacao.Substring(70, 2) <> "00" Then 'Verifica de a msg tem "00" e"00"
            Return Nothing
        End If
        If CalcularCheck(strDaAutomacao, 1, 71) <> strDaAutomacao.Substring(72, 2) Then 'se o check da automação não bater retorna vazio
            Return Nothing
        End If
        With abastecimento

            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao

            'o valor total da transação esta na 2ª posição na string 
            'o primeiro caracter referencia o valor
            If strDaAutomacao.Substring(19, 1) = "A" Then
                ' Scale letter now at index 19 and total at index 2, with the same divisors as the
                ' 74 layout.
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(2, 6)) / 100
            ElseIf strDaAutomacao.Substring(19, 1) = "E" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(2, 6)) / 100
            ElseIf strDaAutomacao.Substring(19, 1) = "F" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(2, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "5" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(2, 6)) / 10
            ElseIf strDaAutomacao.Substring(19, 1) = "B" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(2, 6)) / 1000
            End If

            If strDaAutomacao.Substring(18, 1) = "3" Then
                ' Price decimal digit at index 18 and four-digit price at index 14.
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(14, 4)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "2" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(14, 4)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "1" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(14, 4)) / 10000
            End If

            'Adicionado para mostrar a Qt_litros que vem da automacao para o Buscando via Tcp
            If strDaAutomacao.Substring(19, 1) = "A" Then
                ' Quantity at index 8, scaled by the letter at 19 exactly as in the 74 layout.
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 100 'Trata a 99 normal da Automacao
            ElseIf strDaAutomacao.Substring(19, 1) = "E" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "F" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "5" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 10
            ElseIf strDaAutomacao.Substring(19, 1) = "B" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 100
            End If

            ' From here litres, total and IcBaixado are derived exactly as in
            ' InterpretarAbastecimento74.
            .QtLitrosAutomacao = Convert.ToDouble(vlRetorno)
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Math.Round((vlRetorno) * .VlPreco, 2)
            End If
            'verifica se a automação é do tipo venda por quantidade
            'caso seja a quantidade de litros abastecido é a mesmo da automação 
            'agora se for a valor a bomba já grava a quantidade certa de acordo com o valor
            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = Convert.ToDouble(vlRetorno)
                .VlTotal = Math.Round((vlRetorno) * .VlPreco, 2)
            Else
                If .VlPreco > 0 Then
                    .QtLitros = Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))
                Else
                    .QtLitros = Nothing
                End If
            End If
            If .VlPreco > 0 Then
                If (Math.Abs(.QtLitros - Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))) < 1) Then
                    .QtLitros = Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))
                End If
            End If

            If .VlTotal = 0 Then .IcBaixado = True

            ' Hex duration at index 20, nozzle address at 24, counter at 34 and totaliser at 38.
            .QtTempoSegundos = Val("&H" & strDaAutomacao.Substring(20, 4))

            .DeEnderecoLogicoBico = strDaAutomacao.Substring(24, 2)
            .NoContador = Val(strDaAutomacao.Substring(34, 4))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(38, 10)) / 100

            Dim icDataValida As Boolean = False
            If IsNumeric(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) > 0 Then
                    icDataValida = True
                End If
            End If

            If icDataValida Then
                ' This walk starts from Now rather than midnight, so a day that never matches
                ' leaves the current time of day, 365 days back.
                .DtTermino = Now
                For i = 1 To 365
                    If DateAndTime.Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(26, 2)) Then
                        ' The formatted text is assigned directly and converted to a date
                        ' implicitly instead of through Date.Parse.
                        .DtTermino = Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(28, 2) & ":" & strDaAutomacao.Substring(30, 2) & ":00"
                        Exit For
                    Else
                        .DtTermino = .DtTermino.AddDays(-1)
                    End If

                Next
            Else
                .DtTermino = Now
            End If

            ' Card identifier at index 50 and storage position at 66.
            .DsIdentificadorCartao = strDaAutomacao.Substring(50, 16)
            .DsPosicaoDosDadosDeIdentificacao = strDaAutomacao.Substring(66, 4)
        End With

        Return abastecimento

    End Function

    Private Function InterpretarAbastecimento115(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        Dim abastecimento As New AbastecimentoBO(BDados)

        Dim vlRetorno As Decimal
        Dim icDataValida As Boolean

        ' Only the exact reply ">!0208KK" means no record; this layout has no "00" fields or
        ' checksum verified here, so a malformed 115-character reply is parsed as it is.
        If strDaAutomacao = ">!0208KK" Then Return Nothing ' Se não possui nenhum abastecimento ja retorno direto vazio

        With abastecimento

            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao

            'o primeiro caracter referencia o valor
            If strDaAutomacao.Substring(36, 1) = "6" Then
                ' The digit at index 36 is the number of decimal places of the six-digit total at
                ' index 20, so the divisor is ten to that power: "2" with "012345" gives 123.45. A
                ' digit outside 1..6 leaves VlTotal as initialised.
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(20, 6)) / 1000000
            ElseIf strDaAutomacao.Substring(36, 1) = "5" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(20, 6)) / 100000
            ElseIf strDaAutomacao.Substring(36, 1) = "4" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(20, 6)) / 10000
            ElseIf strDaAutomacao.Substring(36, 1) = "3" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(20, 6)) / 1000
            ElseIf strDaAutomacao.Substring(36, 1) = "2" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(20, 6)) / 100
            ElseIf strDaAutomacao.Substring(36, 1) = "1" Then
                .VlTotal = Decimal.Parse(strDaAutomacao.Substring(20, 6)) / 10
            End If

            'Adicionado para mostrar a Qt_litros que vem da automacao para o Buscando via Tcp
            If strDaAutomacao.Substring(37, 1) = "6" Then
                ' Quantity follows the same rule with its digit at 37 and six digits at 26, e.g.
                ' "3" with "005000" gives 5.000 litres.
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(26, 6)) / 1000000
            ElseIf strDaAutomacao.Substring(37, 1) = "5" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(26, 6)) / 100000
            ElseIf strDaAutomacao.Substring(37, 1) = "4" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(26, 6)) / 10000
            ElseIf strDaAutomacao.Substring(37, 1) = "3" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(26, 6)) / 1000
            ElseIf strDaAutomacao.Substring(37, 1) = "2" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(26, 6)) / 100
            ElseIf strDaAutomacao.Substring(37, 1) = "1" Then
                vlRetorno = Decimal.Parse(strDaAutomacao.Substring(26, 6)) / 10
            End If

            .QtLitrosAutomacao = Convert.ToDouble(vlRetorno)

            ' Price takes its decimals (1 to 4) from index 38 and four digits from index 32, e.g.
            ' "3" with "5499" gives 5.499.
            If strDaAutomacao.Substring(38, 1) = "4" Then
                '4casas + check
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(32, 4)) / 10000
            ElseIf strDaAutomacao.Substring(38, 1) = "3" Then
                '3casas + check
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(32, 4)) / 1000
            ElseIf strDaAutomacao.Substring(38, 1) = "2" Then
                '2casas + check
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(32, 4)) / 100
            ElseIf strDaAutomacao.Substring(38, 1) = "1" Then
                '1casas + check
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(32, 4)) / 10
            End If

            ' The total is derived from quantity × price only when the device sent a quantity but
            ' no total; the mode and consistency steps below work as in the 74 layout.
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Math.Round((vlRetorno) * .VlPreco, 2)
            End If

            'verifica se a automação é do tipo venda por quantidade
            'caso seja a quantidade de litros abastecido é a mesmo da automação 
            'agora se for a valor a bomba já grava a quantidade certa de acordo com o valor
            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = Convert.ToDouble(vlRetorno)
                .VlTotal = Math.Round((vlRetorno) * .VlPreco, 2)
            Else
                If .VlPreco > 0 Then
                    .QtLitros = Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))
                Else
                    .QtLitros = Nothing
                End If
            End If
            If .VlPreco > 0 Then
                If (Math.Abs(.QtLitros - Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))) < 1) Then
                    .QtLitros = Convert.ToDouble(Math.Round(.VlTotal / .VlPreco, 5))
                End If
            End If

            If .VlTotal = 0 Then .IcBaixado = True


            ' Duration is four characters at 39 converted implicitly as decimal text, whereas the
            ' 74 and 75 layouts read it as hex.
            .QtTempoSegundos = strDaAutomacao.Substring(39, 4)
            ' Logical nozzle address at 14, the six-digit counter at 8 that ObterContador also
            ' reads, and the ten-digit totaliser at 65 with two implied decimals.
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(14, 2)
            .NoContador = Val(strDaAutomacao.Substring(8, 6))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(65, 10)) / 100

            icDataValida = False
            ' Validity is judged from the six characters at 43..48, while the date is built from
            ' the day at 43 and the hour and minute at 49 and 51.
            If IsNumeric(strDaAutomacao.Substring(43, 2) & strDaAutomacao.Substring(45, 2) & strDaAutomacao.Substring(47, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(43, 2) & strDaAutomacao.Substring(45, 2) & strDaAutomacao.Substring(47, 2)) > 0 Then
                    icDataValida = True
                End If
            End If

            If icDataValida Then
                .DtTermino = Now.Date
                ' Same backwards day-of-month search as in InterpretarAbastecimento74, starting at
                ' today's midnight.
                For i = 1 To 365
                    If DateAndTime.Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(43, 2)) Then
                        'Valido so para dd
                        .DtTermino = Date.Parse(Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(49, 2) & ":" & strDaAutomacao.Substring(51, 2) & ":00")
                        Exit For
                    Else
                        .DtTermino = .DtTermino.AddDays(-1)
                    End If
                Next
            Else
                .DtTermino = Now
            End If

            'identificacao do cartao, 
            If Not IsNumeric(strDaAutomacao.Substring(73, 2)) Then
                ' When the two characters at 73 are not numeric the 16-character card identifier
                ' starts there; otherwise it starts two characters later, at 75.
                .DsIdentificadorCartao = strDaAutomacao.Substring(73, 16)
            Else
                .DsIdentificadorCartao = strDaAutomacao.Substring(75, 16)
            End If

            ' This layout carries no storage position, so -1 is stored.
            .DsPosicaoDosDadosDeIdentificacao = -1

        End With

        Return abastecimento

    End Function

    Private Sub ConverterStringStatusEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))
        Dim i As Integer
        Dim obj As New AutomacaoBombaBP.ResultadoAtualizarStatusBico
        Dim str As String = String.Empty
        Dim strUltimo As String = String.Empty
        ' Strips the eight leading characters (">!", four-digit length, two-character code) and
        ' the two check characters from both the new reply and DsUltimoStatus, leaving one status
        ' character per position. A string shorter than 10 characters makes Right or Left throw.
        str = Right(strDaAutomacao, Len(strDaAutomacao) - 8)
        str = Left(str, Len(str) - 2)
        strUltimo = Right(Me.DsUltimoStatus, Len(Me.DsUltimoStatus) - 8)
        strUltimo = Left(strUltimo, Len(strUltimo) - 2)

        ' Only positions whose character changed since the last processed reply produce entries;
        ' reading strUltimo at i requires the stored payload to be at least as long as the new
        ' one.
        For i = 0 To str.Length - 1

            If str.Substring(i, 1) <> strUltimo.Substring(i, 1) Then

                ' Each changed position i fans out to five addresses with the same status: i+1,
                ' i+2, i+66, i+130 and i+194 as two hex digits, e.g. i = 0 gives 01, 02, 42, 82
                ' and C2.
                obj.DeEnderecoLogicoBico = Hex((i + 1)).PadLeft(2, "0")
                obj.DeStatus = str.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex((i + 2)).PadLeft(2, "0")
                obj.DeStatus = str.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex((i + 66)).PadLeft(2, "0")
                obj.DeStatus = str.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex((i + 130)).PadLeft(2, "0")
                obj.DeStatus = str.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex((i + 194)).PadLeft(2, "0")
                obj.DeStatus = str.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(obj)

            End If
        Next

    End Sub

    Private Sub ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))
        Dim obj As New AutomacaoBombaBP.ResultadoAtualizarStatusBico
        Dim str As String = String.Empty

        ' An empty or "(0)" reply adds nothing.
        If strDaAutomacao = "" Or strDaAutomacao = "(0)" Then
            Return
        End If

        ' Header and check are removed as in ConverterStringStatusEmObjeto.
        str = Right(strDaAutomacao, Len(strDaAutomacao) - 8)
        str = Left(str, Len(str) - 2)

        Dim strTempCodigo As String
        Dim codigo As Integer

        For I = 1 To str.Length

            strTempCodigo = Hex(I).PadLeft(2, "0")

            codigo = Val("&H" & strTempCodigo)

            ' Codes fall into four blocks 64 apart (4-35, 68-99, 132-163, 196-227); for a code in
            ' one block, the address at the same offset in each of the other three blocks is
            ' marked "B". Code 4 gives 44, 84 and C4; code 70 gives 06, 86 and C6. Codes outside
            ' the blocks add nothing.
            If codigo >= 4 And codigo <= 35 Then

                obj.DeEnderecoLogicoBico = Hex(codigo + 64).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo + 128).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo + 192).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

            ElseIf codigo >= 68 And codigo <= 99 Then


                obj.DeEnderecoLogicoBico = Hex(codigo - 64).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo + 64).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo + 128).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

            ElseIf codigo >= 132 And codigo <= 163 Then

                obj.DeEnderecoLogicoBico = Hex(codigo - 128).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo - 64).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo + 64).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)


            ElseIf codigo >= 196 And codigo <= 227 Then


                obj.DeEnderecoLogicoBico = Hex(codigo - 192).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo - 128).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)

                obj.DeEnderecoLogicoBico = Hex(codigo - 64).PadLeft(2, "0")
                obj.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(obj)


            End If

        Next

    End Sub

    ''' <summary>
    ''' converte uma string em sua equivalente em hexadecimal .
    ''' </summary>
    ''' <param name="DsValor" value="string a ser convertida.  ">Valor a ser convertido.</param>
    ''' <value></value>
    Private Function ConverterParaHexadecimal(ByVal DsValor As String) As String
        'Converte uma string em sua equivalente em hexadecimal.

        Dim Retorno As String

        ' The parameter is a String, so a caller's integer count arrives as decimal text and Hex
        ' converts it back to a number; a count of 20 returns "14". Callers pad the result to four
        ' digits to form the frame's length field.
        Retorno = Hex(DsValor)

        Return Retorno

    End Function

#End Region

    ''' <summary>
    ''' abre a porta de comunicacao com a bomba .
    ''' </summary>
    Public Function AbrirPorta() As Boolean Implements IAutomacaoHO.AbrirPorta
        'abrir porta de comunicação

        Dim BResultado As Boolean = False

        ' Both branches return True or throw, so callers only continue after a successful open or
        ' connect.
        If NoTipoPorta = TipoPortaAutomacao.Serial Then
            BResultado = AbrirPortaSerial()
        Else
            BResultado = ConectarSocket()
        End If

        Return BResultado
    End Function

    Public Function FecharSocket() As Boolean Implements IAutomacaoHO.FecharSocket
        ' Closes and replaces the TCP client whatever transport is configured.
        Return DesconectarSocket()
    End Function

    Public Function AlterarDataEHora() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AlterarDataEHora

        Dim DsCommand As String = ">?"
        Dim CommandHex As String

        ' The length field is taken from "0A" plus a formatted date text; the payload actually
        ' sent is "0A" plus 14 date characters, and the check below covers indexes 1..21, so a
        ' 22-character frame is expected.
        DsCommand &= ConverterParaHexadecimal(("0A" & Format(Now, "YYMMDDddHHNNSS")).Count).PadLeft(4, "0")

        'código +  ano(2) + Mês(2) + Dia(2) + Dia da Semana(2) + Hora(2) +  Minutos(2) + Segundos(2)
        'Código 0A Hex
        DsCommand &= "0A"
        ' Format gives yyMMdd:HHmmss and the ':' is replaced by the weekday as two digits, with
        ' Sunday as 1, e.g. a Wednesday gives yyMMdd04HHmmss.
        DsCommand &= Format(Now, "yyMMdd:HHmmss").Replace(":", Weekday(Now).ToString.PadLeft(2, "0"))

        'calcula o check no Comando (coloca na variável o valor Hexadecimal)
        Dim NoPosicaoInicial As Byte = 1
        Dim NoTamanho As Byte = 21

        CommandHex = CalcularCheck(DsCommand, NoPosicaoInicial, NoTamanho)

        'Atribui o check para o final da string
        Dim DsRetorno As String
        Dim BResultado As Boolean = False
        DsCommand &= CommandHex

        DsRetorno = EnviarComando(DsCommand)


        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        ' A 12-character reply starting with ">!" is an acknowledgement: '1' at index 8 reports
        ' execution status codes, '1' at index 9 an error code, anything else success. Any other
        ' reply, including an empty one, is still reported as success, with the message set in
        ' DsResultadoErro.
        If DsRetorno.Length = 12 AndAlso DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não fo possível identificar

            Resultado.IcResultado = True
            Resultado.DsResultadoErro = "Não houve resposta da automação para a alteração da data"
        End If

        AlterarDataEHora = Resultado

    End Function

    Public Function AlterarPreco(Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.AlterarPreco

        ' The price comes from the nozzle through ObterPreco against this class's BDados.
        Dim vlPreco As Decimal = Bico.ObterPreco(BDados)

        Dim ResultadoBooleanVO As New BriviLio.Valor.Comum.ResultadoBooleanVO
        ' The frame holds the price as four digits in thousandths, so 9.999 is the largest value
        ' that fits; larger prices are refused without contacting the device.
        If vlPreco > 9.999 Then
            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = " para " & vlPreco.ToString() & " e não é permitido valor maior que 9,999"
            Return ResultadoBooleanVO
        End If

        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        ' Payload is "07", the first two address characters and the price × 1000 as four digits,
        ' e.g. 5.499 gives "5499"; that is 8 characters, so the length field is "0008" and the
        ' check covers indexes 1..13 of the 14-character frame.
        DsComando &= ConverterParaHexadecimal(("07" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & Format(vlPreco * 1000, "0000")).Count).PadLeft(4, "0")

        DsComando &= "07"

        'Código do Bico
        DsComando &= Bico.DeEnderecoLogicoBico.Substring(0, 2)

        'Preco a colocar
        DsComando &= Format(vlPreco * 1000, "0000")

        'Caractere de saida
        Dim DsSaida As String = "0"

        DsComandoHex = CalcularCheck(DsComando, 1, 13)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex

        Dim DsRetorno As String = EnviarComando(DsComando)


        Dim i As Integer = 1

        ' Same acknowledgement rule, but here any unrecognised reply is a failure. Because And
        ' evaluates both sides, a reply shorter than two characters makes Substring throw instead
        ' of reaching the Else branch.
        If Len(DsRetorno) = 12 And DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                ResultadoBooleanVO.IcResultado = False
                ResultadoBooleanVO.DsResultadoErro = " O Bico retornou códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                ResultadoBooleanVO.IcResultado = False
                ResultadoBooleanVO.DsResultadoErro = " O Bico retornou código do erro"
            Else
                ResultadoBooleanVO.IcResultado = True
            End If
        Else
            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = " A automação não retornou nenhuma resposta para a mudança do preço " & vlPreco.ToString()
        End If

        Return ResultadoBooleanVO

    End Function

    Public Function ObterStatus(ByRef BDados As BancoDeDados) As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) Implements IAutomacaoHO.ObterStatus

        Dim DsComando As String = ">?"
        Dim DsComandoHex As String
        Dim noTamanhoStatus As New List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)
        Dim DsRetorno As String = String.Empty
        Dim DsRetornoCorrecao As String = String.Empty
        Dim obj As AutomacaoBombaBP.ResultadoAtualizarStatusBico

        ' Command "01" has a two-character payload, so the frame is ">?000201" and the check over
        ' indexes 1..7 is "62", as traced in CalcularCheck.
        DsComando &= ConverterParaHexadecimal(("01").Count).PadLeft(4, "0")
        DsComando &= "01"

        DsComandoHex = CalcularCheck(DsComando, 1, 7)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex

        DsRetorno = EnviarComando(DsComando)

        'Verifica se houve retorno da automação
        If DsRetorno = String.Empty Then
            Return Nothing
        End If

        If DsRetorno.Length > 101 Then
            Return Nothing
        End If

        If DsRetorno = ">!00041300A9" Then
            Return Nothing
        End If

        If Me.DsUltimoStatus = DsRetorno Then
            Return Nothing
        End If


        If DsRetorno = ">!006B0800FFFFFFFFFFFFFFFFFFFFFFFFFF333FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFB2" Then
            ' This one fixed reply raises an exception instead of being parsed.
            Throw New Exception("Todos os bicos estão em falhas")
        End If

        'Interpreta a resposta.

        noTamanhoStatus = New List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)
        ' The reply is not read again inside the loop, so when it does not start with ">!" the
        ' loop only waits five times 100 ms and produces no entries.
        For I = 1 To 5
            If DsRetorno.Substring(0, 2) = ">!" Then

                ConverterStringStatusEmObjeto(DsRetorno, noTamanhoStatus)
                Exit For
            Else
                System.Threading.Thread.Sleep(100)
            End If
        Next

        ' The same status command is sent a second time; its reply feeds the "B" marking, whose
        ' entries are appended after the changed-position entries.
        DsComando = ">?"
        DsComando &= ConverterParaHexadecimal(("01").Count).PadLeft(4, "0")
        DsComando &= "01"

        DsComandoHex = CalcularCheck(DsComando, 1, 7)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex
        DsRetornoCorrecao = EnviarComando(DsComando)


        For I = 1 To 5

            ' The loop tests the first reply's prefix; the second reply's empty or "(0)" values
            ' are filtered inside the called method.
            If DsRetorno.Substring(0, 2) = ">!" Then
                ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(DsRetornoCorrecao, noTamanhoStatus)

                Exit For
            Else
                System.Threading.Thread.Sleep(100)
            End If
        Next


        ' Saved only after both sends, so an exception above or an early return keeps the previous
        ' status as the reference for the next call.
        Me.DsUltimoStatus = DsRetorno

        Return noTamanhoStatus

    End Function

    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento
        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        ' Payload "13", two address characters and sub-code "02" is 6 characters: length "0006", a
        ' 12-character frame, check over indexes 1..11. BloquearBico, PararBico, LiberarBico and
        ' the two sensor methods send the same frame with sub-codes 03, 04, 01, 06 and 07.
        DsComando &= ConverterParaHexadecimal(("13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "02").Count).PadLeft(4, "0")

        DsComando &= "13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "02"

        DsComandoHex = CalcularCheck(DsComando, 1, 11)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex
        Dim DsRetorno As String
        Dim BResultado As Boolean = False

        DsRetorno = EnviarComando(DsComando)

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        ' Acknowledgement rule as in AlterarPreco; the failure message includes the raw reply.
        If DsRetorno.Length = 12 And DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou o códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não fo possível identificar
            'não houve uma resposta da automação

            Resultado.IcResultado = False
            Resultado.DsResultadoErro = "Erro ao autorizar abastecimento do bico " & DsRetorno
        End If

        Return Resultado

    End Function

    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO, ByVal VlAbastecimento As Decimal) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        'manda de inteiro , ou seja 1 real , o envio é mandado as decimais "1" = "0.01 , 2 =  "0.02 , 120" = "1.20"
        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        ' The amount is sent in cents as six digits, so 50.00 becomes "005000". Math.Round on a
        ' Decimal rounds halves to even: 10.005 gives 1000 cents and 10.015 gives 1002.
        DsComando &= ConverterParaHexadecimal(("09" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & Format(Math.Round(VlAbastecimento * 100, 0), "000000")).Count).PadLeft(4, "0")

        DsComando &= "09" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & Format(Math.Round(VlAbastecimento * 100, 0), "000000")

        DsComandoHex = CalcularCheck(DsComando, 1, 17)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex

        Dim DsRetorno As String = EnviarComando(DsComando)
        Dim BResultado As Boolean = False

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        ' AndAlso here lets an empty reply reach the failure branch instead of throwing.
        If DsRetorno.Length = 12 AndAlso DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou o códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não fo possível identificar
            Resultado.IcResultado = False
            Resultado.DsResultadoErro = "Erro ao autorizar o abastecimento do bico " & DsRetorno
        End If

        Return Resultado

    End Function
    Public Function BloquearBico(Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.BloquearBico
        'bloqueia um bico para abastecimento.
        DesabilitaSensorDeIdentificacao(Bico)
        ' The identification sensor was disabled just above in its own exchange with the device,
        ' its result ignored, before sub-code "03" is sent.
        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        DsComando &= ConverterParaHexadecimal(("13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "03").Count).PadLeft(4, "0")

        DsComando &= "13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "03"

        DsComandoHex = CalcularCheck(DsComando, 1, 11)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex
        Dim DsRetorno As String
        Dim BResultado As Boolean = False

        DsRetorno = EnviarComando(DsComando)

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        ' Acknowledgement rule as in AutorizarAbastecimento.
        If DsRetorno.Length = 12 And DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou o códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não foi possível identificar
            Resultado.IcResultado = False
            Resultado.DsResultadoErro = "Erro ao bloquear o bico " & DsRetorno
        End If

        Return Resultado

    End Function
    Public Function PararBico(ByVal Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.PararBico
        'para um bico em processo de abastecimento.

        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        ' Sub-code "04"; unlike blocking and releasing, no sensor command is sent first.
        DsComando &= ConverterParaHexadecimal(("13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "04").Count).PadLeft(4, "0")

        DsComando &= "13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "04"
        DsComandoHex = CalcularCheck(DsComando, 1, 11)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex
        Dim DsRetorno As String
        Dim BResultado As Boolean = False

        DsRetorno = EnviarComando(DsComando)

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        If DsRetorno.Length = 12 And DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou o códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não fo possível identificar

            Resultado.IcResultado = False
            Resultado.DsResultadoErro = "Erro ao parar o bico " & DsRetorno
        End If

        Return Resultado

    End Function
    Public Function LiberarBico(Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.LiberarBico
        'libera um bico para abastecimento.
        HabilitaSensorDeIdentificao(Bico)

        ' The sensor has already been enabled through HabilitaSensorDeIdentificao, whose result is
        ' ignored; sub-code "01" follows.
        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        DsComando &= ConverterParaHexadecimal(("13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "01").Count).PadLeft(4, "0")

        DsComando &= "13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "01"

        DsComandoHex = CalcularCheck(DsComando, 1, 11)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex
        Dim DsRetorno As String
        Dim BResultado As Boolean = False

        DsRetorno = EnviarComando(DsComando)

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        If DsRetorno.Length = 12 And DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou o códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não fo possível identificar
            'não houve uma resposta da automação

            Resultado.IcResultado = False
            Resultado.DsResultadoErro = "Erro ao liberar o bico " & DsRetorno
        End If

        Return Resultado

    End Function

    ''' <summary>
    ''' Habilita o Sensor de Identificador de Cartão de Frentista para um determinado bico.
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    Public Function HabilitaSensorDeIdentificao(ByVal Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.HabilitaSensorDeIdentificao


        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        ' Sub-code "06"; LiberarBico calls this before releasing the nozzle.
        DsComando &= ConverterParaHexadecimal(("13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "06").Count).PadLeft(4, "0")

        DsComando &= "13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "06"

        DsComandoHex = CalcularCheck(DsComando, 1, 11)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex
        Dim DsRetorno As String
        Dim BResultado As Boolean = False

        DsRetorno = EnviarComando(DsComando)

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        If DsRetorno.Length = 12 And DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou o códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não foi possível identificar

            Resultado.IcResultado = False
            Resultado.DsResultadoErro = "Erro ao habilita sensor de identificação " & DsRetorno
        End If

        Return Resultado

    End Function
    ''' <summary>
    ''' Desabilita o Sensor de Identificador de Cartão de Frentista para um determinado Bico.
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    Public Function DesabilitaSensorDeIdentificacao(ByVal Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.DesabilitaSensorDeIdentificacao

        Dim DsComando As String = ">?"
        Dim DsComandoHex As String

        ' Sub-code "07"; BloquearBico calls this before blocking the nozzle.
        DsComando &= ConverterParaHexadecimal(("13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "07").Count).PadLeft(4, "0")

        DsComando &= "13" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "07"
        DsComandoHex = CalcularCheck(DsComando, 1, 11)

        'Atribui o check para o final da string
        DsComando &= DsComandoHex

        Dim DsRetorno As String
        Dim BResultado As Boolean = False

        DsRetorno = EnviarComando(DsComando)

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoBooleanVO
        Dim i As Integer = 1

        If DsRetorno.Length = 12 And DsRetorno.Substring(0, 2) = ">!" Then
            If DsRetorno.Substring(8, 1) = "1" Then
                'códigos de status de execução
                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou o códigos de Status de execução"
            ElseIf DsRetorno.Substring(9, 1) = "1" Then
                'código do erro

                Resultado.IcResultado = False
                Resultado.DsResultadoErro = "O Bico retornou código do erro"
            Else
                Resultado.IcResultado = True
            End If
        Else
            'A automação esta retornando uma string que não foi possível identificar
            'não houve uma resposta da automação

            Resultado.IcResultado = False
            Resultado.DsResultadoErro = "Erro ao desabilitar sensor de identificação " & DsRetorno
        End If

        Return Resultado

    End Function

    Public Function IncluirIdentificadorDeFrentista(CartaoRFId As CartaoRfIdBO) As BriviLio.Valor.Comum.ResultadoIntegerVO Implements IAutomacaoHO.IncluirIdentificadorDeFrentista

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoIntegerVO

        ' The card number must be exactly 16 characters; otherwise -1 is returned with a message
        ' and nothing is sent.
        If Len(CartaoRFId.DsIdentificadorCartao) <> 16 Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na inclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres"
            Return Resultado
        End If

        'Inclui um identificador de frentista.

        'bb = Número  do Logico da Bomba Fareja Cartão (Não usar 00 ou FF).
        'cccccc = 6 dígitos indicando a posição a qual o identificador será armazenado (Não usar 000000).

        'dddddddddddddddd = número de identificação do cartão.

        'Exemplo - Inclui o identificador 12345 (HEX) no cadastro de identificadores de frentista do controlador de sistemas "01", a ser armazenado na posição de cadastro "000001".
        '   Comando Original:                   >!110D000024512345
        '   Hexadecimal:                        >?0D0C4C4C41323334352437
        Dim DsComando As String
        DsComando = ""
        DsComando &= ">?"
        ' Payload "0D", card and "27" is 20 characters, so the length field is Hex(20) = "0014",
        ' the frame is 26 characters and the check covers indexes 1..25.
        DsComando &= ConverterParaHexadecimal(("0D" & CartaoRFId.DsIdentificadorCartao & "27").Count).PadLeft(4, "0")
        DsComando &= "0D"
        DsComando &= CartaoRFId.DsIdentificadorCartao
        DsComando &= "27"

        DsComando &= CalcularCheck(DsComando, 1, 25)

        Dim DsRetorno As String

        System.Threading.Thread.Sleep(1000)

        DsRetorno = EnviarComando(DsComando)
        Dim i As Integer = 1

        ' A 32-character ">!" reply carries the storage position as six digits at index 8,
        ' returned in NoResultado. A 12-character reply with either flag set returns -1; with
        ' neither flag set the same reply is checked three times with 500 ms waits and NoResultado
        ' stays as initialised. Any other reply returns -1 at once.
        For i = 1 To 3

            If DsRetorno.Length = 32 AndAlso DsRetorno.Substring(0, 2) = ">!" Then
                Resultado.NoResultado = CInt(DsRetorno.Substring(8, 6))
                Exit For
            ElseIf DsRetorno.Length = 12 AndAlso DsRetorno.Substring(0, 2) = ">!" Then

                If DsRetorno.Substring(8, 1) = "1" Then
                    'códigos de status de execução
                    Resultado.NoResultado = -1
                    Resultado.DsResultadoErro = "Erro na inclusão do cartão de identificação :" & CartaoRFId.DsIdentificadorCartao & " o bico retornou códigos de Status de execução"
                    Exit For
                ElseIf DsRetorno.Substring(9, 1) = "1" Then
                    'código do erro
                    Resultado.NoResultado = -1
                    Resultado.DsResultadoErro = "Erro na inclusão do cartão de identificação :" & CartaoRFId.DsIdentificadorCartao & " o bico retornou código do erro"
                    Exit For
                End If
            Else
                'Não houve uma resposta da automação
                Resultado.NoResultado = -1
                Resultado.DsResultadoErro = "o cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & DsComando & " -> retorno: " & DsRetorno

                Exit For
            End If

            System.Threading.Thread.Sleep(500)
        Next

        Return Resultado
    End Function

    Public Function ExcluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDeFrentista
        'elimina um identificador de frentista.
        '  bb = Número  do Logico da Bomba Fareja Cartão (Não usar 00 ou FF).
        'cccccc = 6 dígitos indicando a posição a qual o identificador será eliminado (Não usar 000000).
        ' aaaaaaaaaaaaaaaa = número de identificação do cartão.
        ' Exemplo - Com o controlador de sistemas "01", tendo o cartão com o identificador 12345 (HEX) armazenado na posição "000001", executa a eliminação do identificador.
        '   Comando Original    >!110E00000124512345
        '   Hexadecimal:        >?0E104E302C302C302C302C302C303030303031244C4C41323334354637
        Dim DsComando As String
        Dim DsRetorno As String
        Dim i As Integer
        Dim NoTamanhoDaString As Long

        Dim BResultado As Boolean = False

        If Len(CartaoRFId.DsIdentificadorCartao) <> 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If

        ' Position zero passes; only negative positions are refused.
        If CartaoRFId.NoPosicaoRegistro < 0 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a posição do cartao deve ser maior que zero")
        End If

        DsComando = ""
        DsComando &= ">?"

        ' Payload "0E", the position padded to six digits (1 becomes "000001") and the card: 24
        ' characters, length field Hex(24) = "0018", a 30-character frame and the check over
        ' indexes 1..29.
        DsComando &= ConverterParaHexadecimal(("0E" & CartaoRFId.NoPosicaoRegistro.ToString().PadLeft(6, "0") & CartaoRFId.DsIdentificadorCartao).Count).PadLeft(4, "0")
        DsComando &= "0E"
        DsComando &= CartaoRFId.NoPosicaoRegistro.ToString().PadLeft(6, "0")
        DsComando &= CartaoRFId.DsIdentificadorCartao
        DsComando &= CalcularCheck(DsComando, 1, 29)

        DsRetorno = EnviarComando(DsComando)

        ' The reply is read once: a 12-character acknowledgement with a flag set stays a failure
        ' through three 500 ms waits and then raises the exception below, and any reply that is
        ' not a 12-character acknowledgement throws at once.
        For i = 1 To 3
            NoTamanhoDaString = Len(DsRetorno)
            If NoTamanhoDaString = 12 AndAlso DsRetorno.Substring(0, 2) = ">!" Then
                If DsRetorno.Substring(8, 1) = "1" Then
                    'códigos de status de execução
                    BResultado = False
                ElseIf DsRetorno.Substring(9, 1) = "1" Then
                    'código do erro
                    BResultado = False
                Else
                    BResultado = True
                    Exit For
                End If
            Else
                'Não houve uma resposta da automação
                Throw New Exception("O cartao" & CartaoRFId.DsIdentificadorCartao & " nao pode ser excluído, a automaçao nao responde")
            End If

            System.Threading.Thread.Sleep(500)

        Next

        If BResultado = False Then
            'Não houve uma resposta da automação


            Throw New Exception("O cartao nao pode ser excluído, a automaçao nao responde")
        End If

        ' Success returns Nothing rather than a ResultadoBooleanVO, so callers learn the outcome
        ' only from whether an exception was raised.
        Return Nothing

    End Function


    Friend Function IncluirIdentificadorNaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.IncluirIdentificadorNaListaNegra

        Dim DsComando As String
        Dim DsRetorno As String
        Dim resul As New BriviLio.Valor.Comum.ResultadoBooleanVO

        If Len(CartaoRfIdBO.DsIdentificadorCartao) <> 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If

        DsComando = ""
        ' Blacklist frames differ: "&M99", a one-letter operation ("b" here) and the 16-character
        ' card make 21 characters, all covered by the check from index 0, and the whole is wrapped
        ' in parentheses, giving "(&M99b" + card + check + ")".
        DsComando &= "&M99"


        DsComando &= "b"

        DsComando &= CartaoRfIdBO.DsIdentificadorCartao

        DsComando &= CalcularCheck(DsComando, 0, 21)

        DsComando = "(" & DsComando & ")"

        DsRetorno = EnviarComando(DsComando)

        ' No reply is a failure; "(M?f)" reports a full list and "(M99)" success, and any other
        ' reply returns resul with IcResultado left as initialised.
        If DsRetorno = String.Empty Then
            resul.IcResultado = False
            resul.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return resul
        End If

        'if da leitura da resposta
        If DsRetorno = "(M?f)" Then
            resul.IcResultado = False
            resul.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return resul
        ElseIf DsRetorno = "(M99)" Then
            'comando ok
            resul.IcResultado = True
        End If

        Return resul


    End Function

    Friend Function ExcluirIdentificadorDaListaNegra(CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDaListaNegra

        Dim DsComando As String
        Dim DsRetorno As String
        Dim resul As New BriviLio.Valor.Comum.ResultadoBooleanVO

        If Len(CartaoRfIdBO.DsIdentificadorCartao) <> 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If

        '--- comando para excluir o cartao da lista negra

        DsComando = ""
        DsComando &= "&M99"

        ' Operation letter "I" with the same 21 checked characters and parentheses as the
        ' inclusion; replies are read the same way.
        DsComando &= "I"
        DsComando &= CartaoRfIdBO.DsIdentificadorCartao

        DsComando &= CalcularCheck(DsComando, 0, 21)

        DsComando = "(" & DsComando & ")"

        DsRetorno = EnviarComando(DsComando)

        If DsRetorno = String.Empty Then
            resul.IcResultado = False
            resul.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return resul
        End If

        'if da leitura da resposta
        If DsRetorno = "(M?f)" Then
            resul.IcResultado = False
            resul.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return resul
        ElseIf DsRetorno = "(M99)" Then
            'comando ok
            resul.IcResultado = True
        End If

        Return resul

    End Function

    Friend Function limparListaNegra() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LimparListaNegra

        Dim DsComando As String
        Dim DsRetorno As String
        Dim resul As New BriviLio.Valor.Comum.ResultadoBooleanVO

        '--- comando para limpar a lista negra

        DsComando = ""
        DsComando &= "&M99"
        ' Operation "c" carries no card, so the check covers the five characters "&M99c".
        DsComando &= "c"


        DsComando &= CalcularCheck(DsComando, 0, 5)

        DsComando = "(" & DsComando & ")"

        DsRetorno = EnviarComando(DsComando)

        If DsRetorno = String.Empty Then
            resul.IcResultado = False
            resul.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return resul
        End If

        'if da leitura da resposta
        If DsRetorno = "(M?f)" Then
            resul.IcResultado = False
            resul.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return resul
        ElseIf DsRetorno = "(M99)" Then
            'comando ok
            resul.IcResultado = True
        End If

        Return resul

    End Function

    Public Function LimparTodosIdentificadoresDeFrentista() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LimparTodosIdentificadoresDeFrentista

        ' Apaga todos os identificadores de Frentista.

        Dim DsComando As String
        DsComando = ">?"

        ' Fixed payload "175C24" of six characters gives length "0006" and a 12-character frame
        ' with the check over indexes 1..11.
        DsComando &= ConverterParaHexadecimal(("175C24").Count).PadLeft(4, "0")

        DsComando &= "175C24"

        Dim DsRetorno As String = String.Empty
        Dim AtualizarResultado As New BriviLio.Valor.Comum.ResultadoBooleanVO

        DsRetorno = EnviarComando(DsComando & CalcularCheck(DsComando, 1, 11))

        If DsRetorno.Length = 12 AndAlso DsRetorno.Substring(0, 2) = ">!" Then
            ' In this reply the flags are read at indexes 9 and 10, one position later than in the
            ' other acknowledgements.
            If DsRetorno.Substring(9, 1) = "1" Then
                'códigos de status de execução
                AtualizarResultado.IcResultado = False
                AtualizarResultado.DsResultadoErro = " Erro Códigos de Status de execução"
            ElseIf DsRetorno.Substring(10, 1) = "1" Then
                'código do erro
                AtualizarResultado.IcResultado = False
                AtualizarResultado.DsResultadoErro = " Erro Código do erro"
            Else
                AtualizarResultado.IcResultado = True
            End If
        Else
            'não houve uma resposta da automação

            AtualizarResultado.IcResultado = False
            AtualizarResultado.DsResultadoErro = "o cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & DsComando & " -> retorno: " & DsRetorno

        End If


        Return AtualizarResultado

    End Function

    Public Function FecharPorta() As Boolean Implements IAutomacaoHO.FecharPorta

        Dim BResultado As Boolean = False
        If NoTipoPorta = TipoPortaAutomacao.Serial Then
            BResultado = FecharPortaSerial()
        Else
            BResultado = DesconectarSocket()
        End If


        Return BResultado

    End Function

    Public Function IncrementarContadorNaAutomacao() As Comum.ResultadoIntegerVO Implements IAutomacaoHO.IncrementarContadorNaAutomacao
        Dim DsComando As String = ">?"
        ' Command "06" forms ">?000206", checked over indexes 1..7.
        DsComando &= ConverterParaHexadecimal(("06").Count).PadLeft(4, "0")
        DsComando &= "06"
        Dim DsRetorno As String = String.Empty

        Dim i, j As Integer
        Dim BResultado As Boolean = False

        DsRetorno = EnviarComando(DsComando & CalcularCheck(DsComando, 1, 7))

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoIntegerVO

        ' A ">!" reply of 22 or 62 characters carries the counter as six digits at index 9, and
        ' CInt throws on non-digit text there; any other reply gives -1.
        If (DsRetorno.Length = 22 OrElse DsRetorno.Length = 62) AndAlso DsRetorno.Substring(0, 2) = ">!" Then


            Resultado.NoResultado = CInt(DsRetorno.Substring(9, 6))

        Else
            'não houve uma resposta da automação

            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro ao incrementar o contador na automação"

        End If

        Return Resultado

    End Function
    Public Function LerEncerrante(Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoDecimalVO Implements IAutomacaoHO.LerEncerrante

        '"CCCC05nnKK"
        Dim DsComando As String = ">?"
        ' The whole logical address is used here, not its first two characters; the check over
        ' indexes 1..11 matches the frame only for a two-character address.
        DsComando &= ConverterParaHexadecimal(("05" & Bico.DeEnderecoLogicoBico & "01").Count).PadLeft(4, "0")
        DsComando &= "05" & Bico.DeEnderecoLogicoBico & "01"

        Dim DsRetorno As String
        Dim NoEncerrante As Decimal = 0
        DsComando &= CalcularCheck(DsComando, 1, 11)
        DsRetorno = EnviarComando(DsComando)

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoDecimalVO

        ' An empty reply makes Substring throw; a reply not starting with ">!", or equal to one
        ' fixed short reply, gives -1.
        If DsRetorno.Substring(0, 2) <> ">!" OrElse DsRetorno = ">!CCCC05ECKK" Then

            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na resposta de totais"
            Return Resultado

        Else

            ' Ten digits at index 12 with two implied decimals, e.g. "0000123456" is 1234.56.
            NoEncerrante = CDec(DsRetorno.Substring(12, 10)) / 100

        End If

        ' On success the reading is stored on the nozzle and NoResultado is not set, so callers
        ' read Bico.NoUltEncerrante.
        Bico.NoUltEncerrante = NoEncerrante

        Return Resultado

    End Function
    Public Function ConsultarPrecoDoBico(Bico As BicoBO) As BriviLio.Valor.Comum.ResultadoDecimalVO Implements IAutomacaoHO.ConsultarPrecoDoBico

        Dim DsComando As String = ">?"
        ' The length is counted on address + "04" while "03" is sent; both suffixes are two
        ' characters, so a two-character address gives "0004". The check covers indexes 1..5 of
        ' the frame.
        DsComando &= ConverterParaHexadecimal((Bico.DeEnderecoLogicoBico & "04").Count).PadLeft(4, "0")
        DsComando &= Bico.DeEnderecoLogicoBico & "03"
        Dim DsRetorno As String
        Dim vlPreco As Decimal = 0

        DsRetorno = EnviarComando(DsComando & CalcularCheck(DsComando, 1, 5))

        Dim Resultado As New BriviLio.Valor.Comum.ResultadoDecimalVO

        ' For a 16-character reply the loop exits at once if it starts with ">!", otherwise waits
        ' up to ten times 100 ms without reading again; other lengths skip the wait.
        If Len(DsRetorno) = 16 Then
            For i As Integer = 1 To 10
                If Len(DsRetorno) = 16 And DsRetorno.Substring(0, 2) = ">!" Then
                    Exit For
                End If
                System.Threading.Thread.Sleep(100)
            Next

        End If

        ' Four parenthesised error replies each raise their own exception.
        If DsRetorno = "(T?b)" Then

            Throw New Exception("Erro na leitura do preço 'Código do Bico'")

        ElseIf DsRetorno = "(T?m)" Then

            Throw New Exception("Erro na leitura do preço 'Caractere Modo")

        ElseIf DsRetorno = "(T?t)" Then

            Throw New Exception("Erro na leitura do preço 'TimeOut'")

        Else

            If DsRetorno = "(T?r)" Then

                Throw New Exception("Erro na leitura do preço 'Não Houve Resposta'")

            Else

                ' A usable reply is exactly 16 characters inside parentheses; its check over
                ' indexes 1..12 must equal the two characters at 13, and the price is the four
                ' digits at 9 in thousandths, e.g. "2999" gives 2.999.
                If Len(DsRetorno) <> 16 Or DsRetorno.Substring(0, 1) <> "(" Or DsRetorno.Substring(15, 1) <> ")" Then

                    Throw New Exception("Erro na leitura do preço do bico")

                Else

                    'calcula o check na string
                    If CalcularCheck(DsRetorno, 1, 12) <> DsRetorno.Substring(13, 2) Then

                        Throw New Exception("Erro no calculo do 'Check Sum'")

                    Else

                        vlPreco = CDec(DsRetorno.Substring(9, 4)) / 1000
                        Resultado.NoResultado = vlPreco

                    End If

                End If

            End If

        End If


        Return Resultado

    End Function
    Public Function ObterAbastecimento(ByRef BDados As BancoDeDados, CdPessoaUsuaria As Integer, UsuarioVO As Comum.UsuarioVO) As AbastecimentoBO Implements IAutomacaoHO.ObterAbastecimento
        Dim DsComando As String = ">?"
        DsComando &= ConverterParaHexadecimal(("02").Count).PadLeft(4, "0")
        DsComando &= "02"

        Dim DsRetorno As String = String.Empty

        Dim i, j As Integer

        Dim BResultado As Boolean = False

        ' The expected record number is the stored counter plus one, and 10000 wraps to 0 below,
        ' so 9999 is followed by 0.
        Dim NoProximoAutomacaoDoFluxo As Integer = Me.AutomacaoBombaBO.NoContadorAutomacaoBombas + 1

        DsRetorno = EnviarComando(DsComando & CalcularCheck(DsComando, 1, 7))

        ' Two fixed short replies mean no record is waiting, and Nothing is returned.
        If DsRetorno = ">!00020245" OrElse DsRetorno = ">!000301B87" Then

            Return Nothing

        ElseIf DsRetorno = ">!006B0800FFFFFFFFFFFFFFFFFFFFFFFFFF333FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFB2" Then

            ' While the device keeps returning this one fixed reply, the loop increments the
            ' counter through AutomacaoBombaBO, waits one second and asks again; there is no retry
            ' limit, so the call blocks for as long as that reply repeats.
            Do

                Me.AutomacaoBombaBO._incrementarContadorNaAutomacao()
                System.Threading.Thread.Sleep(1000)

                DsRetorno = EnviarComando(DsComando & CalcularCheck(DsComando, 1, 7))

                If DsRetorno <> ">!006B0800FFFFFFFFFFFFFFFFFFFFFFFFFF333FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFB2" Then
                    Exit Do
                End If

            Loop

        End If

        Dim icPedidoArtificial As Boolean = False

        ' ObterContador gives -1 for any reply that is not 115 characters, which differs from any
        ' non-negative expected number, so such replies lead to the request by number below.
        Dim noContadorRetornado As Long = ObterContador(DsRetorno)

        If NoProximoAutomacaoDoFluxo = 10000 Then
            NoProximoAutomacaoDoFluxo = 0
        End If

        ' When the record offered is not the expected one, that record is requested explicitly
        ' with "08" and its six-digit number, 42 becoming "000042"; the frame is 14 characters
        ' with the check over indexes 1..13.
        If (noContadorRetornado - NoProximoAutomacaoDoFluxo) <> 0 Then


            DsRetorno = String.Empty

            DsComando = String.Empty

            icPedidoArtificial = True

            DsComando = ">?"
            DsComando &= ConverterParaHexadecimal(("08" & NoProximoAutomacaoDoFluxo.ToString().PadLeft(6, "0")).Count).PadLeft(4, "0")
            DsComando &= "08"
            DsComando &= NoProximoAutomacaoDoFluxo.ToString().PadLeft(6, "0")
            DsComando &= CalcularCheck(DsComando, 1, 13)

            DsRetorno = EnviarComando(DsComando)

            ' An empty-memory reply raises FalhaComunicacaoAutomacaoException, while the fixed
            ' reply tested next returns Nothing.
            If DsRetorno = ">!0208KK" Then
                Throw New FalhaComunicacaoAutomacaoException("Memória vazia")
            End If

            If DsRetorno = ">!006B0800FFFFFFFFFFFFFFFFFFFFFFFFFF333FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFB2" Then
                'Solicitações de informações não pode ser feita neste momento

                Return Nothing
            End If

        End If

        'Interpreta a resposta.

        Dim bcoBP As New BicoBP(BDados, UsuarioVO)

        Dim abastecimento As AbastecimentoBO = Nothing


        ' Only a 115-character ">!" reply is parsed; anything else throws with the raw reply and
        ' its length. And evaluates both sides, so a reply shorter than two characters throws from
        ' Substring instead.
        If DsRetorno.Length = 115 And DsRetorno.Substring(0, 2) = ">!" Then
            abastecimento = InterpretarAbastecimento115(BDados, DsRetorno)
        Else
            Throw New Exception("A automação esta retornando uma string : " & DsRetorno & " e o sistema não preparado para tamanho de : " & DsRetorno.Length.ToString())
        End If

        If Not abastecimento Is Nothing Then
            abastecimento.CdPessoaUsuaria = CdPessoaUsuaria

            ' The record's logical address is mapped to a nozzle and then to its tank; either
            ' lookup returning Nothing raises an exception naming the counter and the raw reply.
            abastecimento.CdBico = BicoBO().ObterBicoPorEnderecoLogico(BDados, abastecimento.CdPessoaUsuaria, abastecimento.DeEnderecoLogicoBico)

            If abastecimento.CdBico = Nothing Then
                Throw New Exception("Não foi possivel encontrar o bico com o numero logico : " & abastecimento.DeEnderecoLogicoBico.ToString() & " , Contadodor : " & NoProximoAutomacaoDoFluxo.ToString() & " , " & DsRetorno)
            End If

            abastecimento.NoTanque = BicoBO().ObterTanqueDoBico(BDados, abastecimento.CdPessoaUsuaria, abastecimento.CdBico)

            If abastecimento.NoTanque = Nothing Then
                Throw New Exception("Não foi possivel encontrar o tanque para o bico : " & abastecimento.CdBico.ToString() & " , Contadodor : " & NoProximoAutomacaoDoFluxo.ToString() & " , " & DsRetorno)
            End If

            ' Tells callers whether the record came from the explicit request by number or was
            ' taken as the device offered it.
            If icPedidoArtificial Then
                abastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoPorNumero
            Else
                abastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoOProximo
            End If

        End If

        Return abastecimento

    End Function

End Class
