' Drives a pump automation unit over either a serial port or a TCP socket by exchanging ASCII
' commands framed in parentheses, most of which carry a two-hex-digit checksum from CalcularCheck.
' Each public operation builds its command and sends it through EnviarComando, which picks serial
' or socket from NoTipoPorta and opens the connection on demand through AbrirPorta. The operation
' then checks the reply's length and brackets before deciding success. ObterAbastecimento fetches
' one dispensing record, either live or replayed from a daily log file, and one of three
' Interpretar parsers, chosen by record length, cuts that fixed-width text into an
' AbastecimentoBO. ObterStatus keeps the previous status reply in DsUltimoStatus, so each poll
' reports only the positions whose status character changed.
Imports BriviLio.Valor.Comum.Rotina
Imports System.Text
Imports BriviLio.Valor.Comum

Public Class AutomacaoCESNAIdentifid
    Implements IAutomacaoHO

    ''' <summary>
    ''' Shared by AbrirPortaSerial, EnviarComandoSerial and FecharPortaSerial. Once opened it stays
    ''' open between commands, so only the first serial command of a session pays the cost of Open.
    ''' </summary>
    Friend WithEvents SerialPort As New System.IO.Ports.SerialPort
    ''' <summary>
    ''' Holds the previous status reply from ObterStatus and starts as a run of 'I' characters, so
    ''' the first poll reports every position whose character differs from 'I'.
    ''' ConverterStringStatusEmObjeto reads positions 2 to 33 of it and ObterStatus compares its
    ''' first 48 characters, so any replacement must be at least 48 characters long.
    ''' </summary>
    Private DsUltimoStatus As String = "IIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIII"

    ''' <summary>
    ''' Replaced by a new TcpClient whenever the connection is closed, either by DesconectarSocket
    ''' or after an IOException in EnviarComandoSocket, because a closed TcpClient cannot be
    ''' connected again.
    ''' </summary>
    Private clientSocket As New System.Net.Sockets.TcpClient()
    Private serverStream As System.Net.Sockets.NetworkStream = Nothing
    Private _boAutomacaobombaBO As AutomacaoBombaBO
    ''' <summary>
    ''' Cached transport choice for NoTipoPorta; Nothing means it has not been decided yet.
    ''' </summary>
    Private _noTipoPorta As BriviLio.Valor.Comum.Enumerador.TipoPortaAutomacao = Nothing
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Created on first use by BicoBO() and then reused.
    ''' </summary>
    Private _bicoBO As BicoBO

    ''' <summary>
    ''' Only stores the two references; no port or socket is opened here, and the connection is made
    ''' by the first command sent. AutomacaoBombaBO supplies the port number, IP address, TCP port,
    ''' stored counter and quantity mode read throughout the class.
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

    Private ReadOnly Property NoTipoPorta As Enumerador.TipoPortaAutomacao
        Get

            ' The transport is decided once and cached: a nonzero NoPortaAutomacao selects serial
            ' port COMn, and zero selects a socket to NoIP and NoPorta. Once a value is stored,
            ' later changes to NoPortaAutomacao are not seen by this instance.
            If _noTipoPorta = Nothing Then

                If (Me.AutomacaoBombaBO.NoPortaAutomacao <> 0) Then
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.Serial

                Else
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.Socket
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
    ''' Lazily builds one BicoBO on BDados and reuses it. ObterAbastecimento relies on it to map a
    ''' nozzle address to its code and to its tank.
    ''' </summary>
    Public Function BicoBO() As BicoBO

        If _bicoBO Is Nothing Then
            _bicoBO = New BicoBO(BDados)

        End If

        Return _bicoBO

    End Function

    ''' <summary>
    ''' Opens the serial port with fixed settings, or returns True at once if it is already open. It
    ''' throws ErroGenericoException when NoPortaAutomacao equals Nothing, its default value.
    ''' Otherwise it either returns True or throws from Open, so failure always reaches the caller
    ''' as an exception.
    ''' </summary>
    Private Function AbrirPortaSerial() As Boolean
        If Me.AutomacaoBombaBO.NoPortaAutomacao = Nothing Then
            Throw New ErroGenericoException("Não existe Porta cadastrada para esta automação")

        End If

        Dim objSerialPort As System.IO.Ports.SerialPort

        objSerialPort = Me.SerialPort

        If objSerialPort.IsOpen Then
            'Evitar que a porta seja aberta duas vezes
            Return True

        Else
            ' Port number 3 becomes "COM3".
            objSerialPort.PortName = String.Concat("COM", Me.AutomacaoBombaBO.NoPortaAutomacao.ToString)
            ' The settings are 9600 baud, 8 data bits, no parity, one stop bit and no handshake,
            ' with DTR raised and RTS left low. Both timeouts are 2000 ms, so a blocked Write
            ' raises TimeoutException after two seconds.
            objSerialPort.BaudRate = 9600
            objSerialPort.Parity = System.IO.Ports.Parity.None
            objSerialPort.StopBits = System.IO.Ports.StopBits.One
            objSerialPort.Handshake = System.IO.Ports.Handshake.None
            objSerialPort.StopBits = System.IO.Ports.StopBits.One
            objSerialPort.DataBits = 8
            objSerialPort.DtrEnable = True
            objSerialPort.RtsEnable = False
            objSerialPort.ReadBufferSize = 2024
            objSerialPort.WriteBufferSize = 512
            objSerialPort.WriteTimeout = 2000
            objSerialPort.ReadTimeout = 2000
            objSerialPort.Open()

            ' Only the local reference is dropped here; the port stays open through the SerialPort
            ' field until FecharPortaSerial closes it.
            objSerialPort = Nothing

            Return True

        End If

    End Function

    Private Function FecharPortaSerial() As Boolean

        With Me.SerialPort
            .Close()

        End With

        Return True

    End Function

    ''' <summary>
    ''' Connects the shared TcpClient to NoIP:NoPorta unless it already reports Connected. A failed
    ''' Connect raises SocketException, which is not an IOException, so the senders below pass it to
    ''' the caller unchanged rather than as FalhaComunicacaoAutomacaoException.
    ''' </summary>
    Private Function ConectarSocket() As Boolean

        ' The = comparison treats Nothing and the empty string alike in Visual Basic, so an unset
        ' IP also throws here.
        If Me.AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New ErroGenericoException("Não existe IP cadastrado para esta automação")

        End If

        With Me.clientSocket

            ' Connected reflects the outcome of the last I/O operation, so a peer that dropped
            ' since then is only noticed when the next Write or Read fails.
            If .Connected Then
                Return True

            Else
                .Connect(Me.AutomacaoBombaBO.NoIP, Me.AutomacaoBombaBO.NoPorta)

                Return True
            End If

        End With

    End Function

    ''' <summary>
    ''' Closes the stream and the client, then installs a fresh TcpClient so the next AbrirPorta can
    ''' connect again. GetStream throws InvalidOperationException on a client that is not connected,
    ''' so this must only be called while a connection is open.
    ''' </summary>
    Private Function DesconectarSocket() As Boolean

        With Me.clientSocket
            .GetStream().Close()
            .Close()

        End With
        Me.clientSocket = New System.Net.Sockets.TcpClient()


        Return True

    End Function

    ''' <summary>
    ''' Computes the checksum used by every framed command and by the replies that carry one. The
    ''' ASCII codes of NoTamanho characters starting at NoPosicaoInicial are summed modulo 256 and
    ''' returned as two uppercase hex digits. Example for "&amp;M01A": 38+77+48+49+65 = 277, which
    ''' wraps to 21 and is returned as "15". Callers checksumming a string that already starts with
    ''' "(" pass 1 as the start so the bracket is excluded; callers that build the body first pass
    ''' 0.
    ''' </summary>
    Private Function CalcularCheck(ByRef str As String, ByRef NoPosicaoInicial As Byte, ByRef NoTamanho As Byte) As String

        Dim i As Integer
        Dim strTemp As String
        Dim numTemp As Integer
        Dim strRetorno As String

        strRetorno = String.Empty
        numTemp = 0

        For i = NoPosicaoInicial To NoPosicaoInicial + NoTamanho - 1
            strTemp = str.Substring(i, 1)

            numTemp += Asc(strTemp)

            ' A single subtraction is enough, because the running sum was below 256 and each added
            ' code is at most 255 for single-byte characters.
            If numTemp > 255 Then
                numTemp -= 256
            End If

        Next

        strRetorno = Hex(numTemp)

        ' Hex drops leading zeros, so a sum of 10 gives "A", which is padded to "0A".
        If Len(strRetorno) = 1 Then
            strRetorno = "0" & strRetorno
        End If

        Return strRetorno

    End Function


    ''' <summary>
    ''' Single entry point for all commands, routing to the serial or socket sender according to
    ''' NoTipoPorta. AguardarRepostaDaAutomacao only affects the socket path, because the serial
    ''' sender always reads. Exceptions pass through to the caller.
    ''' </summary>
    Private Function EnviarComando(ByRef DsComando As String, Optional ByVal AguardarRepostaDaAutomacao As Boolean = True) As String

        Try
            If Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.Serial Then
                Return EnviarComandoSerial(DsComando)

            Else
                Return EnviarComandoSocket(DsComando, AguardarRepostaDaAutomacao)

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Opens the port if needed, writes the command, waits a fixed 500 ms and returns whatever
    ''' characters have arrived by then. A reply that arrives later stays in the driver buffer and
    ''' is returned by the next ReadExisting, mixed into the next command's reply. An IOException is
    ''' rethrown as FalhaComunicacaoAutomacaoException with its message extended.
    ''' </summary>
    Private Function EnviarComandoSerial(ByRef DsComando As String) As String
        Dim strRetorno As String = String.Empty

        Try

            If AbrirPorta() Then

                SerialPort.Write(DsComando)
                System.Threading.Thread.Sleep(500)
                strRetorno = SerialPort.ReadExisting()


            Else
                Return String.Empty

            End If

        Catch ioEx As System.IO.IOException
            Throw New FalhaComunicacaoAutomacaoException(ioEx.Message & " ou a automação esta desconectada")

        Catch ex As Exception
            Throw ex

        End Try

        Return strRetorno

    End Function

    ''' <summary>
    ''' Sends the command as ASCII bytes over the shared TcpClient and, when asked, performs one
    ''' Read of up to ReceiveBufferSize bytes. Both directions time out after
    ''' Comum.Constante.TIMEOUTSOCKET, and a timed-out read surfaces as an IOException handled
    ''' below.
    ''' </summary>
    Private Function EnviarComandoSocket(ByRef DsComando As String, Optional ByVal AguardarRepostaDaAutomacao As Boolean = True) As String

        Dim strRetorno As String = String.Empty

        Try

            If Me.AbrirPorta Then
                Dim serverStream As System.Net.Sockets.NetworkStream = Me.clientSocket.GetStream()

                If (serverStream.CanWrite And serverStream.CanRead) Then
                    Dim outStream As Byte() = System.Text.Encoding.ASCII.GetBytes(DsComando.ToString())

                    serverStream.WriteTimeout = Comum.Constante.TIMEOUTSOCKET
                    serverStream.Write(outStream, 0, outStream.Length)

                    If AguardarRepostaDaAutomacao Then

                        ' New Byte(n) {} allocates n+1 elements. The bytes not filled by Read stay
                        ' zero and decode as NUL characters, which the final trim removes.
                        Dim inStream As Byte() = New Byte(Me.clientSocket.ReceiveBufferSize) {}
                        serverStream.ReadTimeout = Comum.Constante.TIMEOUTSOCKET
                        serverStream.Read(inStream, 0, Me.clientSocket.ReceiveBufferSize)
                        strRetorno = Encoding.ASCII.GetString(inStream)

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

        Catch ioEx As System.IO.IOException
            ' After an I/O failure the connection is discarded and a fresh client installed, so
            ' the next command reconnects from scratch.
            Me.clientSocket.Close()
            Me.clientSocket = New System.Net.Sockets.TcpClient()
            Throw New FalhaComunicacaoAutomacaoException(ioEx.Message & " ou a automação esta desconectada")

        Catch ex As Exception
            Throw ex

        End Try

        ' Keeps the reply up to and including the first ")". For "(0)" followed by NUL padding,
        ' IndexOf gives 2 and three characters are kept. When no ")" is present, including when
        ' the reply was not awaited, IndexOf gives -1 and the result is the empty string.
        Return strRetorno.Substring(0, strRetorno.Substring(0, strRetorno.IndexOf(")") + 1).Length)

    End Function

    ''' <summary>
    ''' Returns the 4-character counter field of a dispensing record, located by the record length.
    ''' The field starts at offset 33 for lengths 52, 74 and 82, and at offset 34 for length 75,
    ''' where every field sits one position further right. The substring is converted to Integer
    ''' implicitly, so non-digits throw InvalidCastException; any other length returns -1.
    ''' </summary>
    Private Function ObterContador(ByRef strDaAutomacao As String) As Integer

        Dim NoRetorno As Integer = -1

        If strDaAutomacao.Length = 52 Then
            'abastecimento manual
            NoRetorno = strDaAutomacao.Substring(33, 4)

        ElseIf strDaAutomacao.Length = 74 Then
            'Versão do ACTC que não envia a informaçao do cartão de Identificação
            NoRetorno = strDaAutomacao.Substring(33, 4)

        ElseIf strDaAutomacao.Length = 75 Then
            'Versão do ACTC que não envia envia a informaçao do cartão de Identificação
            NoRetorno = strDaAutomacao.Substring(34, 4)

        ElseIf strDaAutomacao.Length = 82 Then
            'Versão do ACTC que não envia a informaçao do cartão de Identificação
            NoRetorno = strDaAutomacao.Substring(33, 4)

        End If

        Return NoRetorno

    End Function


    ''' <summary>
    ''' Parses a 74-character record whose fields, by index, are: 1-6 amount, 7-12 quantity, 13-16
    ''' unit price, 17 price-decimals code, 18 unit code, 19-22 duration in hex, 23-24 nozzle
    ''' address, 25-30 day, hour and minute, 33-36 counter, 37-46 totalizer, 49-64 card identifier,
    ''' 65-68 identification position, 69-70 memory status and 71-72 checksum. It throws before
    ''' reading any field if the reply is "(0)", the status is not "00" or the checksum differs.
    ''' </summary>
    Private Function InterpretarAbastecimento74(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        Dim AbastecimentoBO As New AbastecimentoBO(BDados)

        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")

        ElseIf strDaAutomacao.Substring(69, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (69, 2) ,valor encontrado : " & strDaAutomacao.Substring(69, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)

        End If

        ' The checksum covers indexes 1 to 70, so it includes the status digits and excludes the
        ' opening bracket and the checksum itself.
        Dim strCheck As String = CalcularCheck(strDaAutomacao, 1, 70)

        If strCheck <> strDaAutomacao.Substring(71, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (71,2)  o valor calculado é : " & strCheck & " e o valor esperado é : " & strDaAutomacao.Substring(71, 2) & " ,string de retorno : " & strDaAutomacao)

        End If

        With AbastecimentoBO
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao 'Registro de Abastecimento / 1 - Obtido pelo Consolidador

            'Pega o valor em (A) (cedula) de 6 digitos com 2 decimais
            If strDaAutomacao.Substring(18, 1) = "A" Then
                ' The unit code at index 18 sets the scale of both the amount and the quantity: A
                ' divides them by 100 and 100, E by 100 and 1000, F by 1000 and 1000, 5 by 10 and
                ' 10, and B by 1000 and 100. Example: amount "005000" with code A is 50.00. An
                ' unknown code leaves VlTotal untouched and NuLitros at 0.
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 100 'Valor Abastecido $

            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 100 'Valor Abastecido (cedula) (moeda estrangeira)

            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 1000 'Valor Abastecido (filtro) (moeda estrangeira)

            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 10 'Valor Abastecido Litros

            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 1000 'Valor Abastecido (filtro)

            End If

            'verifica a quantidade de casas decimais do preço
            If strDaAutomacao.Substring(17, 1) = "3" Then
                ' The code at index 17 gives the decimal places of the 4-digit price: 3 divides by
                ' 1000, 2 by 100 and 1 by 10000. Example: "4599" with code 3 is 4.599. Any other
                ' code leaves VlPreco untouched.
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(13, 4))) / 1000 'Preço por Litro (3 casas decimais)

            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(13, 4))) / 100 'Preço por Litro (2 casas decimais)

            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(13, 4))) / 10000 'Preço por Litro (4 casas decimais)

            End If

            Dim NuLitros As Decimal

            'verifica a quantidade de casa decimais da quantidade de litros
            If strDaAutomacao.Substring(18, 1) = "A" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 100 'Quantidade Litros (cedula)

            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 1000 'Quantidade Litros (moeda estrangeira)

            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 1000 'Quantidade Litros (moeda estrangeira)

            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 10 'Quantidade abastecida em litros 1 casa decimal

            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 100

            End If

            ' The unit's own quantity is kept as reported, separately from QtLitros, which may be
            ' recalculated below.
            .QtLitrosAutomacao = NuLitros

            ' A record that has a quantity but a zero amount gets its amount from quantity times
            ' price, rounded to cents.
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Decimal.Round(NuLitros * .VlPreco, 2)
            End If

            'Verifica se o modo do bico é pra encontrar a Qtde ou o Valor do Abastecimento
            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                ' In QuantidadeRecebidaAutomacao mode the reported quantity is authoritative and
                ' the amount is recomputed from it, overriding the parsed amount. Example: 10.87
                ' litres at 4.599 gives 49.99113, stored as 49.99. In any other mode the amount is
                ' authoritative, and the quantity is the amount divided by the price to five
                ' places, or 0 when the price is 0 or unknown.
                .QtLitros = NuLitros
                .VlTotal = Decimal.Round(NuLitros * .VlPreco, 2)

            Else
                If .VlPreco > 0 Then
                    .QtLitros = Decimal.Round(.VlTotal / .VlPreco, 5)
                Else
                    .QtLitros = 0
                End If

            End If

            If .VlPreco > 0 Then
                'Testa o preço e difereça
                If (System.Math.Abs(.QtLitros - Decimal.Round(.VlTotal / .VlPreco, 5))) < 1 Then
                    ' When a price is known and QtLitros lies within one unit of amount divided by
                    ' price, QtLitros is replaced by that quotient. Continuing the example, 49.99
                    ' / 4.599 = 10.8697543, rounded to 10.86975; this differs from 10.87 by
                    ' 0.00025 and so replaces it. In the other mode this step recomputes the value
                    ' already stored.
                    .QtLitros = Decimal.Round(.VlTotal / .VlPreco, 5)
                Else

                End If

            End If

            'Caso o abastecimento já esteja cadastrado e esteja pendente de consolidação
            'então não retorna para a api
            If .VlTotal = 0 Then
                ' A zero amount marks the record as already settled through IcBaixado. This
                ' includes a record whose unknown unit code left both amount and quantity at zero.
                .IcBaixado = True

            End If

            ' The duration is four hex digits read with Val and the &H prefix, so "003C" gives 60.
            .QtTempoSegundos = Val("&H" & strDaAutomacao.Substring(19, 4))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
            ' Val stops at the first non-digit and yields 0 when there are none, so a malformed
            ' counter or totalizer becomes 0 instead of throwing. Totalizer example: "0001234567"
            ' / 100 = 12345.67.
            .NoContador = Val(strDaAutomacao.Substring(33, 4))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            'Correçao do formato de data para dd/MM/yyyy
            Dim icDataFechamento As Boolean

            ' The six characters at 25-30 are day, hour and minute. The date is rebuilt only when
            ' they are numeric and not all zero; otherwise the current moment is used.
            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    icDataFechamento = True
                End If
            End If

            If icDataFechamento Then

                ' Starting from today at midnight, the loop steps back one day at a time, for at
                ' most 365 steps, until the day of the month equals the record's day, and then
                ' attaches the record's hour and minute. Example: a record day of 28 read on the
                ' 10th resolves to the 28th of the previous month. If no day matches, as with day
                ' 00, DtTermino ends 365 days back.
                .DtTermino = Now.Date

                For i As Integer = 1 To 365

                    If Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(25, 2)) Then
                        ' Date.Parse reads the built "dd/MM/yyyy  HH:mm:00" text with the current
                        ' culture, so the day-first order has to match the machine's date
                        ' settings.
                        .DtTermino = Date.Parse(Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00")
                        Exit For

                    End If

                    .DtTermino = .DtTermino.AddDays(-1)

                Next

            Else
                .DtTermino = Now
            End If

            ' The 16-character card identifier and the 4-character position are copied as text,
            ' without trimming or validation.
            .DsIdentificadorCartao = strDaAutomacao.Substring(49, 16)
            .DsPosicaoDosDadosDeIdentificacao = strDaAutomacao.Substring(65, 4)

        End With

        Return AbastecimentoBO

    End Function

    ''' <summary>
    ''' Uses the same parsing as the 74-character record with every field one index further right:
    ''' amount at 2, unit code at 19, nozzle at 24, counter at 34 and so on. The memory status is at
    ''' 70-71, and the checksum over indexes 1-71 is compared with 72-73.
    ''' </summary>
    Private Function InterpretarAbastecimento75(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        Dim AbastecimentoBO As New AbastecimentoBO(BDados)

        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")

        ElseIf strDaAutomacao.Substring(70, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (70, 2) ,valor encontrado : " & strDaAutomacao.Substring(70, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)

        End If

        Dim strCheck As String = CalcularCheck(strDaAutomacao, 1, 71)

        If strCheck <> strDaAutomacao.Substring(72, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (72,2)  o valor calculado é : " & strCheck & " e o valor esperado é : " & strDaAutomacao.Substring(72, 2) & " ,string de retorno : " & strDaAutomacao)

        End If

        With AbastecimentoBO
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao 'Registro de Abastecimento / 1 - Obtido pelo Consolidador

            'Pega o valor em (A) (cedula) de 6 digitos com 2 decimais
            If strDaAutomacao.Substring(19, 1) = "A" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(2, 6))) / 100

            ElseIf strDaAutomacao.Substring(19, 1) = "E" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(2, 6))) / 100

            ElseIf strDaAutomacao.Substring(19, 1) = "F" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(2, 6))) / 1000

            ElseIf strDaAutomacao.Substring(19, 1) = "5" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(2, 6))) / 10

            ElseIf strDaAutomacao.Substring(19, 1) = "B" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(2, 6))) / 1000

            End If

            'verifica a quantidade de casas decimais do preço
            If strDaAutomacao.Substring(18, 1) = "3" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(14, 4))) / 1000

            ElseIf strDaAutomacao.Substring(18, 1) = "2" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(14, 4))) / 100

            ElseIf strDaAutomacao.Substring(18, 1) = "1" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(14, 4))) / 10000

            End If

            'verifica a quantidade de casa decimais da quantidade de litros
            Dim NuLitros As Decimal

            'verifica a quantidade de casa decimais
            If strDaAutomacao.Substring(19, 1) = "A" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(8, 6))) / 100

            ElseIf strDaAutomacao.Substring(19, 1) = "E" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(8, 6))) / 1000

            ElseIf strDaAutomacao.Substring(19, 1) = "F" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(8, 6))) / 1000

            ElseIf strDaAutomacao.Substring(19, 1) = "5" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(8, 6))) / 10

            ElseIf strDaAutomacao.Substring(19, 1) = "B" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(8, 6))) / 100

            End If

            .QtLitrosAutomacao = NuLitros

            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Decimal.Round(NuLitros * .VlPreco, 2)

            End If

            'Verifica se o modo do bico é pra encontrar a Qtde ou o Valor do Abastecimento
            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = NuLitros
                .VlTotal = Decimal.Round(NuLitros * .VlPreco, 2)

            Else
                If .VlPreco > 0 Then
                    .QtLitros = Decimal.Round(.VlTotal / .VlPreco, 5)
                Else
                    .QtLitros = 0
                End If

            End If

            If .VlPreco > 0 Then
                'Testa o preço e difereça
                If (System.Math.Abs(.QtLitros - Decimal.Round(.VlTotal / .VlPreco, 5))) < 1 Then
                    .QtLitros = Decimal.Round(.VlTotal / .VlPreco, 5)
                Else

                End If

            End If

            'Caso o abastecimento já esteja cadastrado e esteja pendente de consolidação
            'então não retorna para a api
            If .VlTotal = 0 Then
                .IcBaixado = True

            End If

            .QtTempoSegundos = Val("&H" & strDaAutomacao.Substring(20, 4))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(24, 2)
            .NoContador = Val(strDaAutomacao.Substring(34, 4))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(38, 10)) / 100

            'Correçao do formato de data para dd/MM/yyyy
            Dim icDataFechamento As Boolean

            If IsNumeric(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) > 0 Then
                    icDataFechamento = True
                End If
            End If

            If icDataFechamento Then
                ' Unlike the 74-character parser, the search starts from the current time. When a
                ' day matches, the dd/MM/yyyy formatting drops that time, so the outcome is the
                ' same.
                .DtTermino = Now

                For i As Integer = 1 To 365

                    If Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(26, 2)) Then
                        ' CDate, like Date.Parse, reads the dd/MM/yyyy text using the current
                        ' culture.
                        .DtTermino = CDate(Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(28, 2) & ":" & strDaAutomacao.Substring(30, 2) & ":00")
                        Exit For

                    End If

                    .DtTermino = .DtTermino.AddDays(-1)

                Next

            Else
                .DtTermino = Now
            End If

            .DsIdentificadorCartao = strDaAutomacao.Substring(50, 16)
            .DsPosicaoDosDadosDeIdentificacao = strDaAutomacao.Substring(66, 4)

        End With

        Return AbastecimentoBO

    End Function

    ''' <summary>
    ''' Uses the same field positions as the 74-character record up to the identification position.
    ''' The record is longer: the memory status sits at 77-78, the checksum over indexes 1-78 is
    ''' compared with 79-80, and indexes 69-76 are not read.
    ''' </summary>
    Private Function InterpretarAbastecimento82(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        Dim AbastecimentoBO As New AbastecimentoBO(BDados)

        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")

        ElseIf strDaAutomacao.Substring(77, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (77, 2) ,valor encontrado : " & strDaAutomacao.Substring(77, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)

        End If

        Dim strCheck As String = CalcularCheck(strDaAutomacao, 1, 78)

        If strCheck <> strDaAutomacao.Substring(79, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (79,2)  o valor calculado é : " & strCheck & " e o valor esperado é : " & strDaAutomacao.Substring(79, 2) & " ,string de retorno : " & strDaAutomacao)

        End If

        With AbastecimentoBO
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao 'Registro de Abastecimento / 1 - Obtido pelo Consolidador

            'Pega o valor em (A) (cedula) de 6 digitos com 2 decimais
            If strDaAutomacao.Substring(18, 1) = "A" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 100

            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 100

            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 1000

            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 10

            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                .VlTotal = (Decimal.Parse(strDaAutomacao.Substring(1, 6))) / 1000

            End If

            'verifica a quantidade de casas decimais do preço
            If strDaAutomacao.Substring(17, 1) = "3" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(13, 4))) / 1000

            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(13, 4))) / 100

            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = (Decimal.Parse(strDaAutomacao.Substring(13, 4))) / 10000

            End If

            'verifica a quantidade de casa decimais da quantidade de litros
            Dim NuLitros As Decimal

            'verifica a quantidade de casa decimais
            If strDaAutomacao.Substring(18, 1) = "A" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 100

            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 1000

            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 1000

            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 10

            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                NuLitros = (Decimal.Parse(strDaAutomacao.Substring(7, 6))) / 100

            End If

            .QtLitrosAutomacao = NuLitros

            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Decimal.Round(NuLitros * .VlPreco, 2)

            End If

            'Verifica se o modo do bico é pra encontrar a Qtde ou o Valor do Abastecimento
            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = NuLitros
                .VlTotal = Decimal.Round(NuLitros * .VlPreco, 2)

            Else
                If .VlPreco > 0 Then
                    .QtLitros = Decimal.Round(.VlTotal / .VlPreco, 5)
                Else
                    .QtLitros = 0
                End If

            End If

            If .VlPreco > 0 Then
                'Testa o preço e difereça
                If (System.Math.Abs(.QtLitros - Decimal.Round(.VlTotal / .VlPreco, 5))) < 1 Then
                    .QtLitros = Decimal.Round(.VlTotal / .VlPreco, 5)
                Else

                End If

            End If

            'Caso o abastecimento já esteja cadastrado e esteja pendente de consolidação
            'então não retorna para a api
            If .VlTotal = 0 Then
                .IcBaixado = True

            End If

            .QtTempoSegundos = Val("&H" & strDaAutomacao.Substring(19, 4))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
            .NoContador = Val(strDaAutomacao.Substring(33, 4))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            'Correçao do formato de data para dd/MM/yyyy
            Dim icDataFechamento As Boolean

            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    icDataFechamento = True
                End If
            End If

            If icDataFechamento Then

                .DtTermino = Now

                For i As Integer = 1 To 365
                    If Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(25, 2)) Then
                        .DtTermino = CDate(Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00")
                        Exit For
                    End If

                    .DtTermino = .DtTermino.AddDays(-1)
                Next

            Else
                .DtTermino = Now
            End If

            .DsIdentificadorCartao = strDaAutomacao.Substring(49, 16)
            .DsPosicaoDosDadosDeIdentificacao = strDaAutomacao.Substring(65, 4)

        End With

        Return AbastecimentoBO

    End Function

    ''' <summary>
    ''' Compares positions 2 to 33 of a 51-character status reply with the previous reply. For each
    ''' position whose character changed, it adds four entries carrying the new character, one per
    ''' address band: position i maps to hex i+2, i+66, i+130 and i+194. Example: a change at
    ''' position 2 yields addresses 04, 44, 84 and C4, and position 33 yields 23, 63, A3 and E3.
    ''' Unchanged positions produce nothing.
    ''' </summary>
    Private Sub ConverterStringStatusEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))

        '********************************************************************************************
        '    Começa a ler o status de pos ição 2 ate pos ição 33 
        '    pois a informação da equipaçao de aceleraçao
        '    começa a partir do terceiro digito, com o codigo do bico começando do 0 ate o 31
        '       Cod.Bico     H.Exad     Val.Int
        '       00           40         64
        '       01           41         65
        '       02           42         66
        '       03           43         67
        '       04           44         68
        '       05           45         69
        '       06           46         70
        '       07           47         71
        '       08           48         72
        '       09           49         73
        '       10           4A         74
        '       11           4B         75
        '       12           4C         76
        '       13           4D         77
        '       14           4E         78
        '       15           4F         79
        '       16           50         80
        '       17           51         81
        '       18           52         82
        '       19           53         83
        '       20           54         84
        '       21           55         85
        '       22           56         86
        '       23           57         87
        '       24           58         88
        '       25           59         89
        '       26           5A         90
        '       27           5B         91
        '       28           5C         92
        '       29           5D         93
        '       30           5E         94
        '       31           5F         95
        '
        '       BALCAO A     60         96
        '       BALCAO B     61         97
        '       BALCAO C     62         98
        '       BALCAO D     63         99
        '*******************************************************************************************

        Dim i As Integer
        ' Starts as the type's default value and is reused for every entry; only its two fields
        ' are set before each Add.
        Dim objResultadoAtualizarStatusBico As AutomacaoBombaBP.ResultadoAtualizarStatusBico = Nothing


        For i = 2 To 33
            If strDaAutomacao.Substring(i, 1) <> DsUltimoStatus.Substring(i, 1) Then

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 2).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 66).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 130).PadLeft(2, "0") 'BALCÃO A
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(i + 194).PadLeft(2, "0") 'BALCÃO D
                objResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Reads the "(&amp;V)" reply by stripping its first and last characters, taking 8-character
    ''' blocks and parsing the first two characters of each as a hex address. An address in one of
    ''' the bands 4-35, 68-99, 132-163 or 196-227 marks the same offset in the other three bands as
    ''' "B", without adding the address itself. Example: a block starting "44" gives 68, so 04, 84
    ''' and C4 are added. The inner length must be a multiple of 8, or Substring throws.
    ''' </summary>
    Private Sub ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))

        Dim i As Integer
        Dim objResultadoAtualizarStatusBico As AutomacaoBombaBP.ResultadoAtualizarStatusBico = Nothing

        'Tratamento do equipo de aceleração
        Dim strSB As String = String.Empty

        ' An empty reply or "(0)" means there is nothing to report, so the list is left as it is.
        If strDaAutomacao = "" Or strDaAutomacao = "(0)" Then
            Exit Sub

        End If

        Dim Parte2 As String = strDaAutomacao.Substring(1, Len(strDaAutomacao) - 2)
        Dim BytesOriginal As String
        Dim byteValor As Integer

        For i = 0 To Parte2.Length - 1 Step 8

            BytesOriginal = Parte2.Substring(i, 8).Substring(0, 2)

            ' Val with &H returns 0 for text that is not hex, which falls outside every band and
            ' is therefore ignored.
            byteValor = Val("&H" & BytesOriginal)

            'Quando um bico é bloqueado ele bloqueio sua malha com os  detro
            'ou seja se o bloco de detro esta bloqueado entao o bico tambem esta bloqueado

            If byteValor >= 4 And byteValor <= 35 Then
                '64+4=68
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor + 64).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '128+4=132
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor + 128).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '192+4=196
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor + 192).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


            ElseIf byteValor >= 68 And byteValor <= 99 Then
                '68-4=64
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor - 64).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '68+64=132
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor + 64).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '68+128=196
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor + 128).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

            ElseIf byteValor >= 132 And byteValor <= 163 Then
                '128-64=64
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor - 128).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '132-128=68
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor - 64).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '132+64=196
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor + 64).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)


            ElseIf byteValor >= 196 And byteValor <= 227 Then
                '196-192=4
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor - 192).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '196-128=68
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor - 128).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)

                '196-64=132
                objResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex(byteValor - 64).PadLeft(2, "0")
                objResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(objResultadoAtualizarStatusBico)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Appends one entry for a dispensing record to the day's log file, creating the folder if
    ''' needed. It then deletes every file in that folder last written more than 20 days ago. The
    ''' "Contador: n =&gt; StrAutomacao:text" line is the exact shape _lerLinhaArquivoAbastecimento
    ''' parses, so the two methods must change together.
    ''' </summary>
    Private Sub _escreverArquivoAbastecimento(ByVal NoContadorDaAutomacao As Integer, ByVal Mensagem As String)
        Dim objStringBuilder As New StringBuilder
        Dim DsCaminho As String = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Abastecimento"

        If My.Computer.FileSystem.DirectoryExists(DsCaminho) = False Then
            My.Computer.FileSystem.CreateDirectory(DsCaminho)

        End If

        ' The file is opened in append mode, and its name carries the current day as dd-MM-yyyy,
        ' so a new file starts each day.
        Dim objStreamWriter As New System.IO.StreamWriter(DsCaminho & "\LogAutomacao" & "-" & Format(Now, "dd-MM-yyyy") & ".txt", True)

        'Monta o texto
        objStringBuilder.AppendLine("====================================================================================================================")
        objStringBuilder.AppendLine(String.Format("Data    : {0}", Format(Now, "dd/MM/yyyy HH:mm:ss")))
        objStringBuilder.AppendLine("--------------------------------------------------------------------------------------------------------------------")
        objStringBuilder.AppendLine("Contador: " & NoContadorDaAutomacao.ToString & " => StrAutomacao:" & Mensagem)
        objStringBuilder.AppendLine("====================================================================================================================")
        objStringBuilder.AppendLine("")
        objStreamWriter.WriteLine(objStringBuilder.ToString)
        objStreamWriter.Flush()
        objStreamWriter.Dispose()

        Dim di As New System.IO.DirectoryInfo(DsCaminho)
        Dim arquivos() As System.IO.FileInfo = di.GetFiles()
        'Remove arquivos com data superior a 20 Dias
        For Each Item As System.IO.FileInfo In arquivos
            ' DateDiff counts calendar-day boundaries between the last write and now, so a file is
            ' removed from the 21st day after it was last written, whatever its name.
            If DateDiff(DateInterval.Day, Item.LastWriteTime, Now) > 20 Then
                My.Computer.FileSystem.DeleteFile(DsCaminho & "\" & Item.Name)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Searches only today's log for the line whose counter equals NoContadorDaAutomacao and hands
    ''' the stored record back through the ByRef Mensagem. The function's own return value is the
    ''' empty DsLinha, which ObterAbastecimento ignores. Mensagem is left untouched when the file or
    ''' the line is absent.
    ''' </summary>
    Private Function _lerLinhaArquivoAbastecimento(ByVal NoContadorDaAutomacao As Integer, ByRef Mensagem As String)
        Dim DsCaminho As String = Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Abastecimento\LogAutomacao" & "-" & Format(Now, "dd-MM-yyyy") & ".txt"
        Dim DsLinha, DsLinhaLida As String
        DsLinha = String.Empty

        If System.IO.File.Exists(DsCaminho) Then
            Using objStreamReader As New System.IO.StreamReader(DsCaminho)
                DsLinhaLida = String.Empty
                ' The loop ends when ReadLine returns Nothing at end of file, or at the first
                ' matching counter.
                While Not DsLinhaLida Is Nothing

                    DsLinhaLida = objStreamReader.ReadLine()
                    If DsLinhaLida IsNot Nothing AndAlso DsLinhaLida.Contains("Contador:") Then
                        ' Splitting on "=" turns "Contador: 12 => StrAutomacao:(...)" into
                        ' "Contador: 12 " and "> StrAutomacao:(...)". Only the second piece is
                        ' kept, so any text after a further "=" inside a record is not recovered.
                        Dim objAux() As String = DsLinhaLida.Split("=")

                        ' Int32.Parse throws FormatException if a line containing "Contador:"
                        ' carries a counter that is not numeric.
                        If Int32.Parse(objAux(0).Replace("Contador:", "").Trim) = NoContadorDaAutomacao Then
                            Mensagem = objAux(1).Replace("> StrAutomacao:", "").Trim
                            Exit While

                        Else
                            'Nada faz continua o processo

                        End If

                    End If

                End While

                'Finaliza
                objStreamReader.Close()

            End Using
        End If

        Return DsLinha

    End Function

    ''' <summary>
    ''' Reads an external INI file and returns the integer after the first line containing
    ''' "IndexLeitura" followed by that exact run of spaces and "=". It returns 0 if the file or the
    ''' line is missing. ObterAbastecimento compares this index with the next expected counter to
    ''' choose between asking the unit and replaying the log.
    ''' </summary>
    Private Function _lerLinhaArquivoCesna() As Integer
        Dim DsCaminho As String = "C:\ProgramData\Cesna\emulador_protocolo.ini"
        Dim DsLinha, DsLinhaLida As String
        Dim NuRetorno As Integer = 0
        DsLinha = String.Empty

        If System.IO.File.Exists(DsCaminho) Then
            ' The True argument lets the reader detect the file's encoding from a byte-order mark.
            Using objStreamReader As New System.IO.StreamReader(DsCaminho, True)
                DsLinhaLida = String.Empty
                While Not DsLinhaLida Is Nothing

                    DsLinhaLida = objStreamReader.ReadLine()

                    If DsLinhaLida IsNot Nothing AndAlso DsLinhaLida.Contains("IndexLeitura         =") Then

                        ' The trimmed text is converted to Integer implicitly, so a non-numeric
                        ' value throws InvalidCastException.
                        NuRetorno = DsLinhaLida.Replace("IndexLeitura         =", "").Trim()
                        Exit While

                    End If

                End While

                'Finaliza
                objStreamReader.Close()

            End Using
        End If

        Return NuRetorno
    End Function

    ''' <summary>
    ''' Opens the serial port or connects the socket according to NoTipoPorta. Both paths return
    ''' True or throw, so the caller sees any failure as an exception.
    ''' </summary>
    Public Function AbrirPorta() As Boolean Implements IAutomacaoHO.AbrirPorta

        Dim isPortaAberta As Boolean = False

        If Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.Serial Then
            isPortaAberta = Me.AbrirPortaSerial()

        Else
            isPortaAberta = Me.ConectarSocket()

        End If

        Return isPortaAberta

    End Function

    ''' <summary>
    ''' Always tears down the socket, whatever NoTipoPorta says.
    ''' </summary>
    Public Function FecharSocket() As Boolean Implements IAutomacaoHO.FecharSocket
        Return DesconectarSocket()
    End Function

    ''' <summary>
    ''' Sends the current day, hour and minute as "(&amp;H" + ddHHmm + ")" without a checksum. Any
    ''' 4-character reply framed by parentheses counts as success, whatever its two middle
    ''' characters are.
    ''' </summary>
    Public Function AlterarDataEHora() As BriviLio.Valor.Comum.ResultadoBooleanVO Implements IAutomacaoHO.AlterarDataEHora
        Dim DsComando As String = "(&H" & Format(Now, "ddHHmm") & ")"
        Dim strRetorno As String
        Dim NoTamanhoRetorno As Byte
        Dim Retorno As Boolean = False
        strRetorno = EnviarComando(DsComando)

        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        For i As Integer = 1 To 3
            NoTamanhoRetorno = Len(strRetorno)
            If NoTamanhoRetorno = 4 AndAlso strRetorno.Substring(0, 1) = "(" AndAlso strRetorno.Substring(3, 1) = ")" Then
                'No Laser original retorna (H+) mas no MED 23
                'tambem ta retornando (H?) e funciona
                ResultadoBooleanVO.IcResultado = True
                Exit For

            End If
            System.Threading.Thread.Sleep(500)
        Next

        Return ResultadoBooleanVO

    End Function


    ''' <summary>
    ''' Builds "(&amp;U" + the two-character nozzle address + "00" + the price in thousandths as
    ''' four digits, appends the checksum of the ten characters after "(" and sends it. An
    ''' acknowledgement naming this nozzle is confirmed by reading the price back through
    ''' ConsultarPrecoDoBico, and success requires the read-back value to equal the requested price.
    ''' </summary>
    Public Function AlterarPreco(ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AlterarPreco

        Dim Preco As Decimal = Bico.ObterPreco(Me.BDados)

        Dim strRetorno As String

        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        ' Four digits in thousandths cap the price at 9.999, so 4.599 is sent as "4599". A larger
        ' price is rejected before anything is sent.
        If Preco > 9.999 Then
            ResultadoBooleanVO.IcResultado = False

            ResultadoBooleanVO.DsResultadoErro = " para " & Preco.ToString & " e não é permitido valor maior que 9,999"
            Return ResultadoBooleanVO

        End If

        ' Format rounds the thousandths to a whole number, so a price with more than three
        ' decimals is sent rounded.
        Dim RAutomacao As String = "(&U" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "00" & Format(Preco * 1000, "0000")
        Dim strErro As String = "0"
        Dim strCheck As String = CalcularCheck(RAutomacao, 1, 10)

        Dim comandoMontado As String = String.Concat(RAutomacao, strCheck, ")")

        strRetorno = EnviarComando(comandoMontado)

        For i As Integer = 1 To 3

            If strRetorno <> String.Empty Then


                ' Only a 5-character reply framed by parentheses is examined; a reply of any other
                ' shape goes straight to the one-second pause.
                If Len(strRetorno) = 5 And strRetorno.Substring(0, 1) = "(" And strRetorno.Substring(4, 1) = ")" Then

                    If strRetorno = "(U?t)" Then
                        ' MsgBox opens a modal dialog, so this path waits until someone dismisses
                        ' it before returning.
                        MsgBox("Preço consultado : (U?t)")
                        ResultadoBooleanVO.IcResultado = False
                        ResultadoBooleanVO.DsResultadoErro = " Erro de Timeout da bomba"
                        Exit For

                    ElseIf strRetorno = "(U?b)" Then
                        MsgBox("Preço consultado : (U?b)")
                        ResultadoBooleanVO.IcResultado = False
                        ResultadoBooleanVO.DsResultadoErro = " Erro do código de bico " + Bico.DeEnderecoLogicoBico.Substring(0, 2) + " inválido"
                        Exit For

                    ElseIf strRetorno = "(U?r)" Then
                        MsgBox("Preço consultado : (U?r)")
                        ResultadoBooleanVO.IcResultado = False
                        ResultadoBooleanVO.DsResultadoErro = " Erro de resposta da bomba"
                        Exit For

                    ElseIf strRetorno.Substring(2, 2) = Bico.DeEnderecoLogicoBico.Substring(0, 2) Then
                        ' ConsultarPrecoDoBico reports the price on the same thousandths scale
                        ' that was sent, so the two values can be compared directly.
                        Dim PrecoBicoRetorno As Decimal = ConsultarPrecoDoBico(Bico).NoResultado

                        ' A read-back of -1 means ConsultarPrecoDoBico failed. It is retried once
                        ' after one second, and that second value alone decides the result.
                        If PrecoBicoRetorno < 0 Then
                            System.Threading.Thread.Sleep(1000)
                            PrecoBicoRetorno = ConsultarPrecoDoBico(Bico).NoResultado
                            ResultadoBooleanVO.IcResultado = (PrecoBicoRetorno = Preco)
                            If Not ResultadoBooleanVO.IcResultado Then
                                ResultadoBooleanVO.DsResultadoErro = " Foi enviado o preço para a bomba " + Preco.ToString + "'Mais o preço não foi alterado para '" + PrecoBicoRetorno.ToString
                            End If
                            Exit For

                        ElseIf PrecoBicoRetorno = Preco Then
                            ResultadoBooleanVO.IcResultado = True
                            Exit For

                        Else
                            ResultadoBooleanVO.IcResultado = False
                            ResultadoBooleanVO.DsResultadoErro = " Foi enviado o preço para a bomba " + Preco.ToString + "'Mais o preço não foi alterado para '" + PrecoBicoRetorno.ToString
                            Exit For

                        End If

                    Else
                        ' An acknowledgement naming a different nozzle address fails, with both
                        ' addresses given in the message.
                        ResultadoBooleanVO.IcResultado = False
                        ResultadoBooleanVO.DsResultadoErro = " A automação retornou o número lógico " & strRetorno.Substring(2, 2) & " e o endereço lógico do sistema é " & Bico.DeEnderecoLogicoBico.Substring(0, 2)
                        Exit For

                    End If

                End If

            Else
                ' An empty reply ends the loop with an error message; IcResultado is not set here.
                strErro = " 0; A automação não retornou nenhuma resposta para a mudança do preço " & Preco.ToString()
                ResultadoBooleanVO.DsResultadoErro = strErro
                Exit For

            End If

            System.Threading.Thread.Sleep(1000)

        Next

        Return ResultadoBooleanVO

    End Function

    ''' <summary>
    ''' Polls the status with "(&amp;S)". If the first 48 characters of the reply equal those stored
    ''' in DsUltimoStatus, nothing changed and Nothing is returned, so callers must handle Nothing.
    ''' Otherwise a 51-character framed reply is converted into change entries, then "(&amp;V)" is
    ''' sent and any blocked addresses it reports are appended to the same list.
    ''' </summary>
    Public Function ObterStatus(ByRef BDados As BancoDeDados) As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) Implements IAutomacaoHO.ObterStatus
        Dim DsComando As String = "(&S)"
        Dim strRetorno As String = String.Empty
        Dim strRetorno2 As String
        Dim DsResultado As String = String.Empty

        strRetorno = EnviarComando(DsComando)

        'Sinal de ocupado = BBB...
        If strRetorno.Length >= 48 AndAlso DsUltimoStatus.Substring(0, 48) = strRetorno.Substring(0, 48) Then
            Return Nothing

        End If


        Dim ResultadoAtualizarStatusBico As New List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)

        For i As Integer = 1 To 5

            ' A reply of any other length adds no status entries, but the blocked-address step
            ' below still runs.
            If strRetorno.Length = 51 AndAlso strRetorno.Substring(0, 1) = "(" AndAlso strRetorno.Substring(50, 1) = ")" Then
                Call ConverterStringStatusEmObjeto(strRetorno, ResultadoAtualizarStatusBico)
                Exit For

            End If

            System.Threading.Thread.Sleep(100)
        Next

        'Tratamento do equipamento de aceleração
        DsComando = "(&V)"
        strRetorno2 = EnviarComando(DsComando)

        For i As Integer = 1 To 5
            ' The "(&V)" reply is used only when it is non-empty, is not "(0)" and is framed by
            ' parentheses.
            If strRetorno2 <> "(0)" AndAlso strRetorno2.Length > 0 Then
                If (strRetorno2.Substring(0, 1) = "(") And (strRetorno2.Substring(Len(strRetorno2) - 1, 1) = ")") Then
                    ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(strRetorno2, ResultadoAtualizarStatusBico)
                    Exit For

                End If
            End If

            System.Threading.Thread.Sleep(100)

        Next

        ' Stored when at least 48 characters long, so the next call reports changes against this reply.
        If strRetorno.Length >= 48 Then
            Me.DsUltimoStatus = strRetorno
        End If
        Return ResultadoAtualizarStatusBico

    End Function

    ''' <summary>
    ''' Authorises dispensing on a nozzle with mode letter A, sending "&amp;M" + address + "A"
    ''' checksummed over those five characters and wrapped in parentheses. Any 5-character reply
    ''' framed by parentheses counts as success, including the "?" error replies that BloquearBico
    ''' rejects.
    ''' </summary>
    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        Dim ComandoSemCheckSum As String = "&M#A"
        ComandoSemCheckSum = ComandoSemCheckSum.Replace("#", Bico.DeEnderecoLogicoBico.Substring(0, 2))

        Dim ResultadoAutomacao As String
        Dim AutorizacaoPreenchida As Boolean = False

        ' The start is 0 because the body has no "(" yet, so all five characters are summed.
        Dim strCheck As String = CalcularCheck(ComandoSemCheckSum, 0, 5)
        Dim comandoMontado As String = String.Concat("(", ComandoSemCheckSum, strCheck, ")")

        ResultadoAutomacao = EnviarComando(comandoMontado)

        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        For i As Integer = 1 To 3
            If Len(ResultadoAutomacao) = 5 AndAlso ResultadoAutomacao.Substring(0, 1) = "(" AndAlso ResultadoAutomacao.Substring(4, 1) = ")" Then
                ResultadoBooleanVO.IcResultado = True
                Exit For

            End If

            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = "Erro ao autorizar o abastecimento"

            System.Threading.Thread.Sleep(500)

        Next

        Return ResultadoBooleanVO
    End Function

    ''' <summary>
    ''' Authorises a preset amount by sending "&amp;P" + address + the amount in hundredths as six
    ''' digits; for example 50.00 becomes "005000". Success requires the reply to be exactly "(P" +
    ''' address + ")".
    ''' </summary>
    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO, ByVal VlAbastecimento As Decimal) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento
        ' Math.Round uses banker's rounding by default, so 0.125 becomes 12 hundredths, not 13.
        Dim ComandoSemCheckSum As String = "&P#" & Format(System.Math.Round(VlAbastecimento * 100, 0), "000000")
        ComandoSemCheckSum = ComandoSemCheckSum.Replace("#", Bico.DeEnderecoLogicoBico.Substring(0, 2))

        Dim ResultadoAutomacao As String
        Dim AutorizacaoPreenchida As Boolean = False

        Dim strCheck As String = CalcularCheck(ComandoSemCheckSum, 0, 10)
        Dim comandoMontado As String = String.Concat("(", ComandoSemCheckSum, strCheck, ")")

        ResultadoAutomacao = EnviarComando(comandoMontado)
        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        For i As Integer = 1 To 3

            If ResultadoAutomacao = "(P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & ")" Then
                ResultadoBooleanVO.IcResultado = True
                Exit For

            End If
            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = "Erro ao autorizar o abastecimento"

            System.Threading.Thread.Sleep(500)
        Next

        Return ResultadoBooleanVO
    End Function

    ''' <summary>
    ''' Blocks a nozzle by first disabling its identification sensor, whose result is ignored, and
    ''' then sending mode letter B. The reply is checked once: the four "(M?x)" codes map to error
    ''' texts, and any other framed 5-character reply counts as blocked.
    ''' </summary>
    Public Function BloquearBico(ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.BloquearBico

        'Desabilita o sensor e Identificação
        Call DesabilitaSensorDeIdentificacao(Bico)

        Dim ComandoSemCheckSum = "&M#B"
        Dim ResultadoAutomacao As String
        ComandoSemCheckSum = ComandoSemCheckSum.Replace("#", Bico.DeEnderecoLogicoBico.Substring(0, 2))

        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO
        'Validaçao da mensagem de retorno da automação com relação aos erros
        Dim strCheck As String = CalcularCheck(ComandoSemCheckSum, 0, 5)

        Dim comandoMontado As String = String.Concat("(", ComandoSemCheckSum, strCheck, ")")

        ResultadoAutomacao = EnviarComando(comandoMontado)

        If Len(ResultadoAutomacao) = 5 AndAlso ResultadoAutomacao.Substring(0, 1) = "(" AndAlso ResultadoAutomacao.Substring(4, 1) = ")" Then
            If ResultadoAutomacao = "(M?t)" Then
                ResultadoBooleanVO.IcResultado = False
                ResultadoBooleanVO.DsResultadoErro = " Timeout da bomba"

            ElseIf ResultadoAutomacao = "(M?b)" Then
                ResultadoBooleanVO.IcResultado = False
                ResultadoBooleanVO.DsResultadoErro = " Código de bico inválido"

            ElseIf ResultadoAutomacao = "(M?m)" Then
                ResultadoBooleanVO.IcResultado = False
                ResultadoBooleanVO.DsResultadoErro = " Caractere de modo inválido"


            ElseIf ResultadoAutomacao = "(M?r)" Then
                ResultadoBooleanVO.IcResultado = False
                ResultadoBooleanVO.DsResultadoErro = " Erro de resposta da bomba"

            Else
                ResultadoBooleanVO.IcResultado = True

            End If

        Else
            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = "Não foi possivel bloquear o bico a messagem de retorno é :" & ResultadoAutomacao.ToString

        End If

        Return ResultadoBooleanVO
    End Function

    ''' <summary>
    ''' Stops a nozzle with mode letter S. The four "(M?x)" replies are errors and any other framed
    ''' 5-character reply counts as success.
    ''' </summary>
    Public Function PararBico(ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.PararBico

        Dim ComandoSemCheckSum = "&M#S"
        ComandoSemCheckSum = ComandoSemCheckSum.Replace("#", Bico.DeEnderecoLogicoBico.Substring(0, 2))

        Dim ResultadoAutomacao As String
        Dim BicoParado As Boolean = False

        Dim strCheck As String = CalcularCheck(ComandoSemCheckSum, 0, 5)
        Dim comandoMontado As String = String.Concat("(", ComandoSemCheckSum, strCheck, ")")
        ResultadoAutomacao = EnviarComando(comandoMontado)
        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO


        For i As Integer = 1 To 3
            If Len(ResultadoAutomacao) = 5 And ResultadoAutomacao.Substring(0, 1) = "(" And ResultadoAutomacao.Substring(4, 1) = ")" Then
                If ResultadoAutomacao = "(M?t)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf ResultadoAutomacao = "(M?b)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf ResultadoAutomacao = "(M?m)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf ResultadoAutomacao = "(M?r)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                Else
                    ResultadoBooleanVO.IcResultado = True
                    Exit For
                End If
            End If
            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = " Erro ao parar o bico"
            System.Threading.Thread.Sleep(500)
        Next

        Return ResultadoBooleanVO
    End Function

    ''' <summary>
    ''' Releases a nozzle by first enabling its identification sensor, whose result is ignored, and
    ''' then sending mode letter L. Replies are judged as in PararBico.
    ''' </summary>
    Public Function LiberarBico(ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LiberarBico

        'Habilita o sensor de entrada de chave
        Call HabilitaSensorDeIdentificao(Bico)
        Dim ComandoSemCheckSum As String = "&M#L"

        ComandoSemCheckSum = ComandoSemCheckSum.Replace("#", Bico.DeEnderecoLogicoBico.Substring(0, 2))

        Dim ResultadoAutomacao As String
        Dim BicoLiberado As Boolean = False

        Dim strCheck As String = CalcularCheck(ComandoSemCheckSum, 0, 5)

        Dim comandoMontado As String = String.Concat("(", ComandoSemCheckSum, strCheck, ")")

        ResultadoAutomacao = EnviarComando(comandoMontado)

        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        For i As Integer = 1 To 3
            If Len(ResultadoAutomacao) = 5 And Mid(ResultadoAutomacao, 1, 1) = "(" And Mid(ResultadoAutomacao, 5, 1) = ")" Then
                If ResultadoAutomacao = "(M?t)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Timeout da bomba"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?b)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Código de bico inválido"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?m)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Caractere de modo inválido"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?r)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For

                Else
                    ResultadoBooleanVO.IcResultado = True
                    Exit For
                End If
            End If

            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = " Erro ao liberar o bico"
            System.Threading.Thread.Sleep(500)
        Next

        Return ResultadoBooleanVO

    End Function

    ''' <summary>
    ''' Enables the nozzle's identification sensor with mode letter H. Replies are judged as in
    ''' PararBico.
    ''' </summary>
    Public Function HabilitaSensorDeIdentificao(ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.HabilitaSensorDeIdentificao

        Dim ComandoSemCheckSum As String = "&M#H"
        ComandoSemCheckSum = ComandoSemCheckSum.Replace("#", Bico.DeEnderecoLogicoBico.Substring(0, 2))

        Dim ResultadoAutomacao As String
        Dim BicoHabilitado As Boolean = False

        Dim strCheck As String = CalcularCheck(ComandoSemCheckSum, 0, 5)

        Dim ComandoMontado As String = String.Concat("(", ComandoSemCheckSum, strCheck, ")")

        ResultadoAutomacao = EnviarComando(ComandoMontado)
        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        For i As Integer = 1 To 3
            If Len(ResultadoAutomacao) = 5 And Mid(ResultadoAutomacao, 1, 1) = "(" And Mid(ResultadoAutomacao, 5, 1) = ")" Then

                If ResultadoAutomacao = "(M?t)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Timeout da bomba"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?b)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Código de bico inválido"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?m)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Caractere de modo inválido"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?r)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For

                Else
                    ResultadoBooleanVO.IcResultado = True
                    Exit For

                End If
            End If
            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = " Erro ao habilitar sensor de identifição"
            System.Threading.Thread.Sleep(500)

        Next

        Return ResultadoBooleanVO

    End Function

    ''' <summary>
    ''' Disables the nozzle's identification sensor with mode letter I. Replies are judged as in
    ''' PararBico.
    ''' </summary>
    Public Function DesabilitaSensorDeIdentificacao(ByVal Bico As BicoBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.DesabilitaSensorDeIdentificacao

        Dim ComandoSemCheckSum As String = "&M#I"
        ComandoSemCheckSum = ComandoSemCheckSum.Replace("#", Bico.DeEnderecoLogicoBico.Substring(0, 2))

        Dim ResultadoAutomacao As String
        Dim BicoDesabilitado As Boolean = False

        Dim strCheck As String = CalcularCheck(ComandoSemCheckSum, 0, 5)

        Dim ComandoMontado As String = String.Concat("(", ComandoSemCheckSum, strCheck, ")")
        ResultadoAutomacao = EnviarComando(ComandoMontado)
        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        For i As Integer = 1 To 3
            'No Laser original retorna (I+) mais no MED23 tambem esta retornando (I?)
            If Len(ResultadoAutomacao) = 5 And Mid(ResultadoAutomacao, 1, 1) = "(" And Mid(ResultadoAutomacao, 5, 1) = ")" Then

                If ResultadoAutomacao = "(M?t)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Timeout da bomba"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?b)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Código de bico inválido"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?m)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Caractere de modo inválido"
                    Exit For

                ElseIf ResultadoAutomacao = "(M?r)" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For

                Else
                    ResultadoBooleanVO.IcResultado = True
                    Exit For

                End If
            End If
            ResultadoBooleanVO.IcResultado = False
            ResultadoBooleanVO.DsResultadoErro = " Erro ao desabilitar sensor de identificação"
            System.Threading.Thread.Sleep(500)
        Next

        Return ResultadoBooleanVO

    End Function

    ''' <summary>
    ''' Deletes a card from the slot given by NoPosicaoRegistro. The body is "?F0FA" + the
    ''' 16-character card + "00" + the slot as six digits + eight zeros, 37 characters checksummed
    ''' from index 0. A 52-character framed reply succeeds only when its slot field at 3-8 is
    ''' nonzero and its card field at 15-30 is all zeros, meaning the slot is now empty.
    ''' </summary>
    Public Function ExcluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDeFrentista

        Dim DsComando, ResultadoAutomacao As String
        Dim NoTamanhoRetorno As Int64
        Dim ResultadoExcluido As Boolean = False

        ' Invalid input throws ExceptionExclusaoCartaoAutomacao, whereas
        ' IncluirIdentificadorDeFrentista returns an error result instead.
        If Len(CartaoRFId.DsIdentificadorCartao) <> 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")

        ElseIf CartaoRFId.NoPosicaoRegistro < 0 Then

            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a posição do cartao deve ser maior que zero")

        End If

        DsComando = ""
        DsComando = DsComando & "?F"
        DsComando = DsComando & "0F"
        DsComando = DsComando & "A"
        DsComando = DsComando & CartaoRFId.DsIdentificadorCartao
        DsComando = DsComando & "00"
        ' Slot 25 becomes "000025".
        DsComando = DsComando & CartaoRFId.NoPosicaoRegistro.ToString.PadLeft(6, "0")
        DsComando = DsComando & "00000000"

        DsComando = DsComando & CalcularCheck(DsComando, 0, 37)
        DsComando = "(" & DsComando & ")"

        ResultadoAutomacao = EnviarComando(DsComando)

        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO

        For i As Integer = 1 To 3

            NoTamanhoRetorno = Len(ResultadoAutomacao)
            If NoTamanhoRetorno = 52 And ResultadoAutomacao.Substring(0, 1) = "(" And ResultadoAutomacao.Substring(51, 1) = ")" Then
                If Val(ResultadoAutomacao.Substring(3, 6)) = 0 Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = "Erro na exclusao do cartao, verifique se o cartão  " & CartaoRFId.DsIdentificadorCartao & " está gravado na posição  " & CartaoRFId.NoPosicaoRegistro
                    Exit For

                End If

                If ResultadoAutomacao.Substring(15, 16) <> "0000000000000000" Then
                    ResultadoBooleanVO.IcResultado = False
                    ResultadoBooleanVO.DsResultadoErro = "Erro na exclusao do cartao, na posição  " & CartaoRFId.NoPosicaoRegistro & " está gravado o cartao  " & ResultadoAutomacao.Substring(15, 16) & " "
                    Exit For

                End If

                ResultadoBooleanVO.IcResultado = True
                Exit For

            End If
            System.Threading.Thread.Sleep(500)

        Next

        Return ResultadoBooleanVO

    End Function


    ''' <summary>
    ''' Closes whichever transport NoTipoPorta selects.
    ''' </summary>
    Public Function FecharPorta() As Boolean Implements IAutomacaoHO.FecharPorta

        Dim isPortaFechada As Boolean = False

        If Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.Serial Then
            isPortaFechada = FecharPortaSerial()

        Else
            isPortaFechada = DesconectarSocket()

        End If

        Return isPortaFechada

    End Function

    ''' <summary>
    ''' Registers a 16-character card by sending "?F27G" + card + sixteen zeros, 37 characters
    ''' checksummed from index 0, after a fixed three-second pause. A 52-character framed reply
    ''' returns the slot number from characters 3-8 in NoResultado. Any other outcome returns -1,
    ''' with the command and the reply in DsResultadoErro.
    ''' </summary>
    Public Function IncluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As Comum.ResultadoIntegerVO Implements IAutomacaoHO.IncluirIdentificadorDeFrentista

        Dim DsComando, ResultadoAutomacao, ErrMessage As String
        ErrMessage = String.Empty

        Dim NoTamanhoRetorno As Int64


        Dim rAutomacao As New Comum.ResultadoIntegerVO

        If Len(CartaoRFId.DsIdentificadorCartao) <> 16 Then
            rAutomacao.NoResultado = -1
            rAutomacao.DsResultadoErro = "Erro na inclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres"

            Return rAutomacao

        Else

            DsComando = ""
            DsComando = DsComando & "?F"
            DsComando = DsComando & "27"
            DsComando = DsComando & "G"
            DsComando = DsComando & CartaoRFId.DsIdentificadorCartao
            DsComando = DsComando & "0000"
            DsComando = DsComando & "0000"
            DsComando = DsComando & "0000"
            DsComando = DsComando & "0000"
            DsComando = DsComando & CalcularCheck(DsComando, 0, 37)
            DsComando = "(" & DsComando & ")"

            System.Threading.Thread.Sleep(3000)

            ResultadoAutomacao = EnviarComando(DsComando)

            For i As Integer = 1 To 3

                NoTamanhoRetorno = Len(ResultadoAutomacao)

                ' A zero-length reply records an error, but the loop still continues to the pause;
                ' the block after the loop sets the final failure.
                If NoTamanhoRetorno = 0 Then
                    rAutomacao.NoResultado = -1
                    rAutomacao.DsResultadoErro = "o cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & DsComando & " -> retorno: " & ResultadoAutomacao

                End If
                If NoTamanhoRetorno = 52 And ResultadoAutomacao.Substring(0, 1) = "(" And ResultadoAutomacao.Substring(51, 1) = ")" Then
                    ' The string is converted to Integer implicitly, so "000025" gives 25 and
                    ' non-digits throw InvalidCastException.
                    rAutomacao.NoResultado = ResultadoAutomacao.Substring(3, 6)
                    Return rAutomacao

                End If
                System.Threading.Thread.Sleep(500)
            Next

            If ErrMessage.Length = 0 Then
                rAutomacao.NoResultado = -1
                rAutomacao.DsResultadoErro = "O cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & DsComando & " -> retorno: " & ResultadoAutomacao

            End If

            Return rAutomacao

        End If

    End Function

    'Lista negra
    Friend Function IncluirIdentificadorNaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.IncluirIdentificadorNaListaNegra
        Return Nothing
    End Function

    'Lista negra
    Friend Function ExcluirIdentificadorDaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As Comum.ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDaListaNegra
        Return Nothing
    End Function

    Friend Function LimparListaNegra() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LimparListaNegra
        Return Nothing
    End Function

    Public Function IncrementarContadorNaAutomacao() As Comum.ResultadoIntegerVO Implements IAutomacaoHO.IncrementarContadorNaAutomacao
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a nozzle's totalizer with mode letter L, sending "(&amp;T" + address + "L" plus the
    ''' checksum of the five characters after "(". A valid reply has 16 characters and a checksum
    ''' over 1-12 that matches 13-14. Every failure returns -1 with a message instead of throwing.
    ''' </summary>
    Public Function LerEncerrante(ByVal Bico As BicoBO) As Comum.ResultadoDecimalVO Implements IAutomacaoHO.LerEncerrante

        ' The whole DeEnderecoLogicoBico is used here, not just its first two characters, so the
        ' five-character checksum span fits only a two-character address.
        Dim DsComando As String = "(&T" & Bico.DeEnderecoLogicoBico & "L"
        Dim ResultadoAutomacao As String
        'A sequencia padrão do checksum depende do que é enviado no Buffer

        DsComando = DsComando & CalcularCheck(DsComando, 1, 5) & ")"

        ResultadoAutomacao = EnviarComando(DsComando)

        'Checa o comprimento da string
        If Len(ResultadoAutomacao) = 16 Then
            For i As Integer = 1 To 10
                If Len(ResultadoAutomacao) = 16 And ResultadoAutomacao.Substring(0, 1) = "(" And ResultadoAutomacao.Substring(15, 1) = ")" Then
                    ' Resposta está completa: sai do loop
                    Exit For

                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Next

        Else
            ' Se o tamanho da resposta não corresponder ao formato esperado, existe um erro no aplicativo
        End If

        ' Verifica o primeiro erro possível
        Dim noRetornoBO As New Comum.ResultadoDecimalVO

        If ResultadoAutomacao = "(T?b)" Then
            ' Erro: código de bico inválido
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do encerrante 'Código do Bico'"
            Return noRetornoBO

        ElseIf ResultadoAutomacao = "(T?m)" Then
            'Erro: Caractere modo inválido
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do encerrante 'Caractere Modo'"
            Return noRetornoBO

        ElseIf ResultadoAutomacao = "(T?t)" Then
            ' Erro: Tempo limite esgotado (Timeout)
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do encerrante 'TimeOut'"
            Return noRetornoBO

        ElseIf ResultadoAutomacao = "(T?r)" Then
            ' Erro: Sem resposta
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do encerrante 'Não Houve Resposta'"
            Return noRetornoBO

        ElseIf Len(ResultadoAutomacao) <> 16 OrElse ResultadoAutomacao.Substring(0, 1) <> "(" OrElse ResultadoAutomacao.Substring(15, 1) <> ")" Then
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do encerrante"
            Return noRetornoBO

        ElseIf CalcularCheck(ResultadoAutomacao, 1, 12) <> ResultadoAutomacao.Substring(13, 2) Then
            'ERRO: O valor falhou a verificação do checksum
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro no calculo do 'Check Sum'"
            Return noRetornoBO

        End If

        ' Characters 5-12 divided by 100 give the totalizer, so "12345678" gives 123456.78. The
        ' value is also copied into Bico.NoUltEncerrante.
        noRetornoBO.NoResultado = CDec(ResultadoAutomacao.Substring(5, 8)) / 100
        Bico.NoUltEncerrante = noRetornoBO.NoResultado

        Return noRetornoBO


    End Function

    ''' <summary>
    ''' Reads a nozzle's current price with mode letter U, using the same request and validation as
    ''' LerEncerrante. Characters 9-12 divided by 1000 give the price, so "4599" is 4.599, the scale
    ''' AlterarPreco sends.
    ''' </summary>
    Public Function ConsultarPrecoDoBico(ByVal Bico As BicoBO) As Comum.ResultadoDecimalVO Implements IAutomacaoHO.ConsultarPrecoDoBico

        Dim DsComando As String = "(&T" & Bico.DeEnderecoLogicoBico & "U"
        Dim ResultadoAutomacao As String
        Dim PrP As Decimal = 0

        'A sequencia padrão do checksum depende do que é enviado no Buffer
        DsComando = DsComando & CalcularCheck(DsComando, 1, 5) & ")"

        ResultadoAutomacao = EnviarComando(DsComando)

        Dim noRetornoBO As New Comum.ResultadoDecimalVO

        ' The = comparison with Nothing is also true for the empty string, so a missing reply is
        ' reported together with the nozzle code.
        If ResultadoAutomacao = Nothing Then
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do preço 'Código do Bico :' " & Bico.CdBico.ToString

            Return noRetornoBO


        End If


        'Checa o comprimento da string
        If Len(ResultadoAutomacao) = 16 Then
            For i As Integer = 1 To 10
                If Len(ResultadoAutomacao) = 16 And ResultadoAutomacao.Substring(0, 1) = "(" And ResultadoAutomacao.Substring(15, 1) = ")" Then
                    ' Resposta está completa: sai do loop
                    Exit For

                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Next

        Else
            ' Se o tamanho da resposta não corresponde ao formato esperado, existe um erro no aplicativo"
        End If

        ' Verifica o primeiro erro possível
        If ResultadoAutomacao = "(T?b)" Then
            ' Erro: código de bico inválido
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do preço 'Código do Bico'"
            Return noRetornoBO

        ElseIf ResultadoAutomacao = "(T?m)" Then
            ' Erro: Caractere modo inválido
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do preço 'Caractere Modo"
            Return noRetornoBO

        ElseIf ResultadoAutomacao = "(T?t)" Then
            ' Erro: Tempo limite esgotado (Timeout)
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do preço 'TimeOut'"
            Return noRetornoBO

        ElseIf ResultadoAutomacao = "(T?r)" Then
            ' Erro: Sem resposta
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do preço 'Não Houve Resposta'"
            Return noRetornoBO

        ElseIf Len(ResultadoAutomacao) <> 16 OrElse ResultadoAutomacao.Substring(0, 1) <> "(" OrElse ResultadoAutomacao.Substring(15, 1) <> ")" Then
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro na leitura do preço do bico"
            Return noRetornoBO

        ElseIf CalcularCheck(ResultadoAutomacao, 1, 12) <> ResultadoAutomacao.Substring(13, 2) Then
            ' Erro: o valor retornado falhou no testo do checksum
            noRetornoBO.NoResultado = -1
            noRetornoBO.DsResultadoErro = "Erro no calculo do 'Check Sum'"
            Return noRetornoBO

        End If

        noRetornoBO.NoResultado = CDec(ResultadoAutomacao.Substring(9, 4)) / 1000
        Return noRetornoBO

    End Function


    ''' <summary>
    ''' Sends a fixed, already checksummed clearing command without waiting for a socket reply, and
    ''' reports success whatever comes back. On a serial port the reply is still read, then
    ''' discarded.
    ''' </summary>
    Public Function LimparTodosIdentificadoresDeFrentista() As Comum.ResultadoBooleanVO Implements IAutomacaoHO.LimparTodosIdentificadoresDeFrentista

        Dim DsComando As String = "(?F00L0000000000000000000000010000000032)"
        Dim ResultadoAutomacao As String

        Dim ResultadoBooleanVO As New Comum.ResultadoBooleanVO
        ResultadoAutomacao = Me.EnviarComando(DsComando, False)
        ResultadoBooleanVO.IcResultado = True

        Return ResultadoBooleanVO

    End Function

    ''' <summary>
    ''' Fetches the next dispensing record, whose expected counter is the stored
    ''' NoContadorAutomacaoBombas plus one. When the external read index equals that counter, the
    ''' record is requested live; otherwise the record with that counter is replayed from today's
    ''' log. The reply is logged, parsed by length (74, 75 or 82) and completed with the user, the
    ''' nozzle code and its tank. A "(0)" reply returns Nothing, and every other failure throws.
    ''' </summary>
    Public Function ObterAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal UsuarioVO As BriviLio.Valor.Comum.UsuarioVO) As AbastecimentoBO Implements IAutomacaoHO.ObterAbastecimento

        ' 67 is the checksum of "&A": 38 + 65 = 103, which is hex 67.
        Dim DsComando As String = "(&A67)"

        Dim strRetorno As String = String.Empty
        'Desenvolvimento para ler varios ciclos de abastecimentos na automaçao para não perder nenhum abastecimento
        Dim NoProximoContador As Integer = Me.AutomacaoBombaBO.NoContadorAutomacaoBombas + 1
        Dim NoContadorCesna As Integer = 0
        Dim NoContadorRetorno As Long
        Dim BicoBP As BicoBP
        Dim AbastecimentoBO As AbastecimentoBO
        Dim DsMensagem As String

        NoContadorCesna = _lerLinhaArquivoCesna()

        ' Equality means the unit is positioned at the expected record, so the record is read
        ' live.
        If NoContadorCesna = NoProximoContador Then
            strRetorno = EnviarComando(DsComando)

            If strRetorno = "(0)" Then
                Return Nothing

            ElseIf strRetorno = String.Empty Then
                Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")

            End If
        Else
            DsMensagem = String.Empty
            _lerLinhaArquivoAbastecimento(NoProximoContador, DsMensagem)

            ' A counter found neither live nor in today's log is treated as lost, and the
            ' exception message carries both counters.
            If DsMensagem = String.Empty Then
                'Erro de contador
                Throw New Exception("Contador esperado é : " & NoProximoContador.ToString & " ,Contador da automação do arquivo Cesna C:\ProgramData\Cesna\emulador_protocolo.ini: " & NoContadorCesna.ToString)

            Else
                strRetorno = DsMensagem
            End If

        End If

        ' Records shorter than 74 characters, including the 52-character length that ObterContador
        ' recognises, are rejected here.
        If strRetorno.Length < 74 Then
            Throw New FalhaComunicacaoAutomacaoException("O tamanho da string de resposta da Automação esta menor que 74 caracteres")

        End If

        NoContadorRetorno = ObterContador(strRetorno)

        ' Wraps the expected counter from 1000 to 0; the value is used only in the later error
        ' messages.
        If NoProximoContador = 1000 Then
            NoProximoContador = 0
        End If

        If strRetorno <> Nothing Then
            ' Every record is appended to the log, including one just replayed from it, so the
            ' same counter can appear twice in a day's file; the reader stops at the first match.
            _escreverArquivoAbastecimento(NoContadorRetorno, strRetorno)

        End If

        BicoBP = New BicoBP(BDados, UsuarioVO)
        AbastecimentoBO = Nothing
        ' Records are dispatched by length and brackets. The three parsers throw on a bad status
        ' or checksum, and any other length throws here with the reply in the message.
        If strRetorno.Length = 74 And strRetorno.Substring(0, 1) = "(" And strRetorno.Substring(73, 1) = ")" Then
            AbastecimentoBO = Me.InterpretarAbastecimento74(BDados, strRetorno)

        ElseIf strRetorno.Length = 75 And strRetorno.Substring(0, 1) = "(" And strRetorno.Substring(74, 1) = ")" Then
            AbastecimentoBO = Me.InterpretarAbastecimento75(BDados, strRetorno)

        ElseIf strRetorno.Length = 82 And strRetorno.Substring(0, 1) = "(" And strRetorno.Substring(81, 1) = ")" Then
            AbastecimentoBO = Me.InterpretarAbastecimento82(BDados, strRetorno)

        Else
            Throw New System.Exception("A automação esta retornando uma string : " & strRetorno & " e o sistema não preparado para tamanho de : " & strRetorno.Length.ToString)

        End If

        If Not AbastecimentoBO Is Nothing Then


            AbastecimentoBO.CdPessoaUsuaria = CdPessoaUsuaria
            ' The nozzle address parsed from the record is mapped to the registered nozzle for
            ' this user, and an address with no match throws.
            AbastecimentoBO.CdBico = Me.BicoBO.ObterBicoPorEnderecoLogico(BDados, AbastecimentoBO.CdPessoaUsuaria, AbastecimentoBO.DeEnderecoLogicoBico)

            If AbastecimentoBO.CdBico = Nothing Then
                Throw New System.Exception("Não foi possivel encontrar o bico com o numero logico : " & AbastecimentoBO.DeEnderecoLogicoBico.ToString & " , Contadodor : " & NoProximoContador.ToString & " , " & strRetorno)
            End If

            ' The tank is looked up from the resolved nozzle code and throws if none is found, so
            ' a record is only returned with both its nozzle and its tank set.
            AbastecimentoBO.NoTanque = Me.BicoBO.ObterTanqueDoBico(BDados, AbastecimentoBO.CdPessoaUsuaria, AbastecimentoBO.CdBico)

            If AbastecimentoBO.NoTanque = Nothing Then
                Throw New System.Exception("Não foi possivel encontrar o tanque para o bico : " & AbastecimentoBO.CdBico.ToString & " , Contadodor : " & NoProximoContador.ToString & " , " & strRetorno)

            End If

        End If

        Return AbastecimentoBO
    End Function

End Class
