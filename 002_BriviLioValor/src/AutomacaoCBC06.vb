' Drives a fuel-pump automation unit over a serial port or a TCP socket. It sends short ASCII
' commands wrapped in parentheses and decodes fixed-position text replies. Each public operation
' builds a command, often with a two-hex-digit checksum from CalcularCheck, and passes it through
' EnviarComando, which opens the link on demand via AbrirPorta and picks the transport from the
' cached NoTipoPorta; the operation then checks the reply's length, brackets and error codes.
' ObterStatus keeps the last valid status reply in DsUltimoStatus and reports only changed
' positions, each fanned out to four logical nozzle addresses 0x40 apart. ObterAbastecimento
' fetches a fueling record, re-requests it by counter number when the unit's counter and the
' stored counter disagree, and hands it to one of four parsers chosen by reply length (52, 74, 75
' or 82 characters).
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.ServiceModel
Imports System.Threading.Thread
Imports System.Text.Encoding
Imports System.Threading

''' <summary>
''' Implements IAutomacaoHO for one automation unit. Its port, IP, counters and quantity mode come
''' from the AutomacaoBombaBO given to the constructor, and database lookups go through the
''' BancoDeDados passed with it.
''' </summary>
Public Class AutomacaoCBC06
    Implements IAutomacaoHO

#Region "Atributos"

    ''' <summary>
    ''' Reused across commands. AbrirPortaSerial applies settings and opens it only while it is
    ''' closed, and FecharPortaSerial closes it, so new settings take effect once per open.
    ''' </summary>
    Private SerialPort As New System.IO.Ports.SerialPort
    ''' <summary>
    ''' Baseline for ObterStatus. The next reply's first 48 characters are compared with it, and
    ''' positions 2 to 33 are diffed against it one character at a time. It starts as a run of one
    ''' repeated letter and is replaced only by a valid 51-character status reply.
    ''' </summary>
    Private DsUltimoStatus As String = "IIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIII"
    ''' <summary>
    ''' Replaced with a new TcpClient after DesconectarSocket and after an IOException in
    ''' EnviarComandoSocket, because a closed TcpClient cannot connect again. ConectarSocket
    ''' connects it lazily.
    ''' </summary>
    Private clientSocket As New System.Net.Sockets.TcpClient
    Private serverStream As NetworkStream = Nothing
    Private _boAutomacaobombaBO As AutomacaoBombaBO
    ''' <summary>
    ''' Cached transport chosen by NoTipoPorta; the enum's zero value means not decided yet.
    ''' </summary>
    Private _noTipoPorta As TipoPortaAutomacao
    Private _BDados As BriviLio.Valor.Comum.BancoDeDados


    ''' <summary>
    ''' Created on the first call to BicoBO() and reused afterwards.
    ''' </summary>
    Private _bicoBO As BicoBO

#End Region 'Fim dos atributos

#Region "Construtor"
    ''' <summary>
    ''' Only stores the two references. No port is opened here; the first command opens the link
    ''' through AbrirPorta.
    ''' </summary>
    Public Sub New(ByRef BDados As BancoDeDados, ByRef boAutomacao As AutomacaoBombaBO)
        _BDados = BDados
        _boAutomacaobombaBO = boAutomacao
    End Sub
#End Region 'Fim dos construtores"

#Region "Propriedades"
    ''' <summary>
    ''' Read-only access to the constructor's AutomacaoBombaBO, which supplies port number, IP and
    ''' port, counters and the quantity mode used by the parsers.
    ''' </summary>
    Private ReadOnly Property AutomacaoBombaBO() As AutomacaoBombaBO
        Get
            Return _boAutomacaobombaBO
        End Get
    End Property

    ''' <summary>
    ''' Decides which transport EnviarComando, AbrirPorta and FecharPorta use: a configured serial
    ''' port number selects SERIAL, otherwise SOCKET with NoIP and NoPorta.
    ''' </summary>
    Private ReadOnly Property NoTipoPorta As Valor.Comum.Enumerador.TipoPortaAutomacao
        Get

            ' Comparing with Nothing tests for the enum's zero value, so the choice is made on
            ' first read and reused afterwards whenever the chosen value is non-zero.
            If _noTipoPorta = Nothing Then
                ' A port number of zero counts as not configured and falls to the socket branch.
                If AutomacaoBombaBO.NoPortaAutomacao <> Nothing Then
                    _noTipoPorta = TipoPortaAutomacao.SERIAL
                Else
                    _noTipoPorta = TipoPortaAutomacao.SOCKET
                End If
            End If

            Return _noTipoPorta
        End Get
    End Property

#End Region

#Region "Regras do negócio"

    ''' <summary>
    ''' Database handle passed to BicoBO() and used by the public methods that reach the database.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds a BicoBO over the same database and returns the same instance on later calls.
    ''' </summary>
    Public Function BicoBO() As BicoBO
        If _bicoBO Is Nothing Then _bicoBO = New BicoBO(BDados)
        Return _bicoBO
    End Function

    ''' <summary>
    ''' Returns True or throws; it never returns False. The settings are 9600 baud, 8 data bits, no
    ''' parity, one stop bit and no handshake, with DTR raised, RTS low and 2-second read and write
    ''' timeouts.
    ''' </summary>
    Private Function AbrirPortaSerial() As Boolean


        ' A missing port number raises ErroGenericoException before the port is touched.
        If AutomacaoBombaBO.NoPortaAutomacao = Nothing Then
            Throw New ErroGenericoException("Não existe Porta cadastrada para esta automação")
        End If

        With SerialPort
            ' An already-open port is returned unchanged, so changed settings only apply after
            ' FecharPortaSerial.
            If SerialPort.IsOpen = True Then
                Return True
            Else
                ' A stored port number of 3, for example, gives the name COM3.
                .PortName = "COM" & AutomacaoBombaBO.NoPortaAutomacao.ToString()
                .BaudRate = 9600
                .Parity = System.IO.Ports.Parity.None
                .StopBits = System.IO.Ports.StopBits.One
                .Handshake = System.IO.Ports.Handshake.None
                .StopBits = System.IO.Ports.StopBits.One
                .DataBits = 8
                .DtrEnable = True
                .RtsEnable = False
                .ReadBufferSize = 2024
                .WriteBufferSize = 512
                .WriteTimeout = 2000
                .ReadTimeout = 2000

                ' Open throws if the port does not exist or another process holds it, and the
                ' exception reaches the caller of AbrirPorta.
                .Open()
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Closes the serial port. FecharPorta calls it only for the serial transport.
    ''' </summary>
    Private Function FecharPortaSerial() As Boolean


        With SerialPort
            .Close()
        End With

        Return True

    End Function

    ''' <summary>
    ''' Returns True or throws. An empty NoIP raises ErroGenericoException, and Connect raises
    ''' SocketException when the unit cannot be reached.
    ''' </summary>
    Private Function ConectarSocket() As Boolean

        If AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New ErroGenericoException("Não existe IP cadastrado para esta automação")
        End If

        With clientSocket


            ' Skipping Connect on a live connection lets every command call AbrirPorta without
            ' reconnecting.
            If .Connected = True Then
                Return True
            Else
                .Connect(AutomacaoBombaBO.NoIP, AutomacaoBombaBO.NoPorta)
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Closes the stream and client and leaves a fresh, unconnected TcpClient in clientSocket, so
    ''' the next AbrirPorta can connect again. GetStream throws on a client that is not connected,
    ''' so this expects an open connection.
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
    ''' Checksum used by the commands and replies in this class. It adds the ASCII code of each of
    ''' NoTamanho characters from index NoPosicaoInicial, keeps the running total below 256 and
    ''' returns it as two uppercase hex digits. Example for "&amp;M26A" from index 0, length 5:
    ''' 38+77+50+54 = 219, plus 65 = 284, wrapped to 28, returned as "1C". The string must hold at
    ''' least NoPosicaoInicial + NoTamanho characters, or Substring throws.
    ''' </summary>
    Private Function CalcularCheck(ByRef str As String, _
                                   ByRef NoPosicaoInicial As Byte,
                                   ByRef NoTamanho As Byte) As String

        Dim I As Integer
        Dim Total As Integer
        Dim Ch As String = String.Empty
        Dim StrParcial As String

        Total = 0

        For I = NoPosicaoInicial To (NoPosicaoInicial + NoTamanho) - 1
            StrParcial = str.Substring(I, 1)
            Total = Total + Asc(StrParcial)

            ' Each single-byte character code is below 256, so one subtraction keeps the sum in 0
            ' to 255, which is the sum modulo 256.
            If Total > 255 Then Total = Total - 256
        Next

        Ch = Hex(Total)

        ' Hex drops leading zeros, so small values are padded: 3 becomes "03".
        If Len(Ch) = 1 Then Ch = "0" & Ch

        Return Ch

    End Function

    ''' <summary>
    ''' Single entry point for all device traffic; it routes by NoTipoPorta.
    ''' AguardarRepostaDaAutomacao only affects the socket path, because the serial path always
    ''' polls for a reply.
    ''' </summary>
    Private Function EnviarComando(ByRef DsComando As String, _
                                   Optional ByVal AguardarRepostaDaAutomacao As Boolean = True) As String

        Try
            If NoTipoPorta = TipoPortaAutomacao.SERIAL Then
                Return EnviarComandoSerial(DsComando)
            Else
                Return EnviarComandoSocket(DsComando, AguardarRepostaDaAutomacao)
            End If
        Catch ex As Exception
            Throw (ex)
        End Try


    End Function

    ''' <summary>
    ''' Opens the port if needed, clears both buffers and writes the command followed by the port's
    ''' NewLine. It then polls ReadExisting up to five times, sleeping 500 ms after each empty read,
    ''' so it waits about 2.5 s at most. It returns the first non-empty chunk as received, or an
    ''' empty string if nothing arrived.
    ''' </summary>
    Private Function EnviarComandoSerial(ByRef DsComando As String) As String

        Dim DsRetono As String = String.Empty
        Dim I As Integer

        Try

            If (AbrirPorta()) Then
                With SerialPort
                    ' Discarding both buffers first keeps bytes left over from an earlier exchange
                    ' from being read as this command's reply.
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .WriteLine(DsComando)

                    For I = 1 To 5

                        DsRetono = .ReadExisting()

                        If DsRetono <> String.Empty Then
                            Exit For
                        Else
                            Sleep(500)

                        End If

                    Next

                End With

            Else
                Return String.Empty
            End If

        Catch ex As IO.IOException
            ' IO failures are rethrown as FalhaComunicacaoAutomacaoException, so callers can tell
            ' a link failure from a bad reply.
            Throw New FalhaComunicacaoAutomacaoException(ex.Message & " ou a automação esta desconectada")
        Catch ex As System.Exception
            Throw ex
        End Try

        Return DsRetono

    End Function

    ''' <summary>
    ''' Sends the command as ASCII bytes over the TCP stream with the TIMEOUTSOCKET write timeout.
    ''' When a reply is wanted, it performs one Read of up to ReceiveBufferSize bytes with the same
    ''' read timeout. The returned text is cut after the first ")".
    ''' </summary>
    Private Function EnviarComandoSocket(ByRef DsComando As String, _
                                         Optional ByVal AguardarRepostaDaAutomacao As Boolean = True)

        Dim DsRetono As String = String.Empty


        Try
            If (AbrirPorta()) Then


                With clientSocket.GetStream


                    ' Both directions must be available; otherwise an exception is thrown and
                    ' nothing is written.
                    If .CanWrite And .CanRead Then

                        Dim outStream() As Byte = System.Text.Encoding.ASCII.GetBytes(DsComando.ToString)

                        .WriteTimeout = Constante.TIMEOUTSOCKET

                        .Write(outStream, 0, outStream.Length)

                        ' Without a reply request, DsRetono stays empty and the trim at the end
                        ' returns an empty string.
                        If AguardarRepostaDaAutomacao = True Then
                            'note hay ASCIIEncoding.ASCII y   UTF8Encoding.UTF8 que convierten cadenas
                            Dim inStream(clientSocket.ReceiveBufferSize) As Byte
                            .ReadTimeout = Constante.TIMEOUTSOCKET
                            ' One Read returns whatever has arrived so far. The untouched tail of
                            ' the buffer stays zero and decodes as NUL characters, which the trim
                            ' after the first ")" removes.
                            .Read(inStream, 0, clientSocket.ReceiveBufferSize)
                            DsRetono = System.Text.Encoding.ASCII.GetString(inStream)

                        End If

                    Else

                        If Not .CanRead Then
                            Throw New Exception("Não é possível enviar dados para este stream na porta sockete")
                        ElseIf Not .CanWrite Then
                            Throw New Exception("Não é possivel ler dados deste stream na porta sockete")
                        End If

                    End If


                End With
            Else
                Return String.Empty
            End If

        Catch ex As IO.IOException
            ' The broken client is closed and replaced, so the next command reconnects through
            ' ConectarSocket instead of reusing a dead connection.
            clientSocket.Close()
            clientSocket = New TcpClient
            Throw New FalhaComunicacaoAutomacaoException(ex.Message & " ou a automação esta desconectada")
        Catch ex As System.Exception
            Throw ex
        End Try

        ' Keeps the text up to and including the first ")". Example: a buffer decoding to "(P26)"
        ' followed by NULs gives IndexOf 4, length 5, result "(P26)". With no ")" at all, IndexOf
        ' is -1 and the result is empty.
        Return DsRetono.Substring(0, DsRetono.Substring(0, CInt(DsRetono.IndexOf(")") + 1)).Length)



    End Function

    ''' <summary>
    ''' Reads the four-digit fueling counter. It sits at index 33 in 52-, 74- and 82-character
    ''' records and at index 34 in 75-character ones, whose fields are all shifted one place right.
    ''' Any other length returns -1, which ObterAbastecimento then treats as a mismatch with the
    ''' expected counter.
    ''' </summary>
    Private Function ObterContador(ByRef strDaAutomacao As String) As Integer

        Dim NoContador As Integer = -1

        If strDaAutomacao.Length = 52 Then
            NoContador = CInt(strDaAutomacao.Substring(33, 4))
        ElseIf strDaAutomacao.Length = 74 Then
            NoContador = CInt(strDaAutomacao.Substring(33, 4))
        ElseIf strDaAutomacao.Length = 75 Then
            NoContador = CInt(strDaAutomacao.Substring(34, 4))
        ElseIf strDaAutomacao.Length = 82 Then
            NoContador = CInt(strDaAutomacao.Substring(33, 4))
        End If

        Return NoContador

    End Function

    ''' <summary>
    ''' Parses a 52-character fueling record. Index 0 is "(", indexes 1 to 48 hold the data, 49-50
    ''' the checksum and 51 ")". The checks run first: the empty "(0)" reply, a memory status other
    ''' than "00" at 47-48, and a checksum mismatch each throw. Then the amount, price and volume
    ''' are scaled by the format characters at 17 and 18, reconciled under the automation's quantity
    ''' mode, and time, nozzle address, counter, totalizer and end date are decoded.
    ''' </summary>
    Private Function InterpretarAbastecimento52(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO

        Dim ChSumResult As String
        Dim boAbastecimento As New AbastecimentoBO(BDados)


        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If

        ' The memory-integrity field must be "00"; anything else throws with the whole reply in
        ' the message.
        If strDaAutomacao.Substring(47, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (47, 2) ,valor encontrado : " & strDaAutomacao.Substring(47, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If

        ' The checksum covers the 48 data characters at indexes 1 to 48 and is compared with the
        ' two characters at 49-50.
        ChSumResult = CalcularCheck(strDaAutomacao, 1, 48)

        If ChSumResult <> strDaAutomacao.Substring(49, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (49,2)  o valor calculado é : " & _
                                       ChSumResult & " e o valor esperado é : " & strDaAutomacao.Substring(49, 2) & " ,string de retorno : " & _
                                            strDaAutomacao)
        End If

        With boAbastecimento

            'O sistema é preparado para receber somente pedidos de abastecimentos mannuais
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Digitado


            ' The character at index 18 sets the decimal places of the six-digit amount at 1-6: A
            ' and E divide by 100, F and B by 1000, 5 by 10. Example: "001234" with A gives 12.34.
            ' Any other character leaves VlTotal at its initial value.
            If strDaAutomacao.Substring(18, 1) = "A" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
            End If

            ' The character at 17 sets the decimal places of the four-digit unit price at 13-16: 3
            ' divides by 1000, 2 by 100, 1 by 10000. Example: "4599" with 3 gives 4.599.
            If strDaAutomacao.Substring(17, 1) = "3" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 1000
            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 100
            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 10000
            End If

            Dim QtLitros As Decimal

            ' The volume at 7-12 uses the same index-18 character with its own divisors: A and B
            ' by 100, E and F by 1000, 5 by 10. So A and B scale the volume alike but the amount
            ' differently. Example: "000268" with A gives 2.68.
            If strDaAutomacao.Substring(18, 1) = "A" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 100
            End If

            .QtLitrosAutomacao = QtLitros

            ' When the record carries a volume but no amount, the amount is rebuilt as volume
            ' times price, rounded to cents.
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            End If

            'Grava o numero de litros conforme
            'A flag é setada para 1 usar a a quantidade lida  na bomba e calcular o valor do abastecimento
            'Para fazer este calculo deve multiplicar a quantidade lida pela preço então arredondar para 2 casas 
            'decimas
            If AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                ' In this mode the pump's volume is kept and the amount is always recomputed from
                ' it. Example: 2.68 at 4.599 gives 12.32532, rounded to 12.33.
                .QtLitros = QtLitros
                'Quando estão em modo venda inteira os dados de quantidade cheio de zeros
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            Else
                'A Flag é setada para zero ou este valor estiver invalido o sistema usa a quantidade em litros 
                'e o valor do abastecimento para calcular a quantidade por litros
                'Para fazer este calculo deve-se divir o valor do abastecimento bico pela preço do bico e arredondar para 5 casas decimais
                If .VlPreco > Decimal.Zero Then
                    ' In the other mode the volume is amount divided by price at five decimals. A
                    ' zero price leaves the volume at zero instead of dividing by zero.
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                Else
                    .QtLitros = Decimal.Zero
                End If

            End If


            ' In either mode, a volume within one unit of amount divided by price is replaced by
            ' that quotient, so volume and amount agree. Continuing the example, 12.33 / 4.599
            ' rounds to 2.68102, which replaces 2.68.
            If .VlPreco > Decimal.Zero Then
                If Math.Abs(.QtLitros - Math.Round(.VlTotal / .VlPreco, 5)) < 1 Then
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                End If
            End If

            ' A zero amount marks the record IcBaixado.
            If .VlTotal = Decimal.Zero Then
                .IcBaixado = True
            End If

            ' The duration is four hex digits at 19-22, so "003C" gives 60 seconds.
            .QtTempoSegundos = CInt(Val("&H" & strDaAutomacao.Substring(19, 4)))
            ' The two-character logical nozzle address; ObterAbastecimento uses it to look up
            ' CdBico.
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)


            ' The counter at 33-36 is the same field ObterContador reads. The totalizer follows at
            ' 37-46 with two implied decimals.
            .NoContador = CInt(Val(strDaAutomacao.Substring(33, 4)))
            'Valor do encerrante embutido no abastecimento

            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            Dim FlBemFormada As Boolean = False

            ' The day, hour and minute fields at 25-26, 27-28 and 29-30 count as present only
            ' when, joined, they are numeric and not all zero.
            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) = True Then
                If CLng(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    FlBemFormada = True
                End If
            End If

            If FlBemFormada = True Then

                ' The record carries only a day of month, so the loop steps back from today, for
                ' at most 365 days, to the latest date with that day. It then sets the time to the
                ' record's hour and minute with zero seconds. Example: a day field of 28 read on
                ' the 3rd of a month resolves to the 28th of the previous month.
                .DtTermino = Now.Date

                For I As Integer = 1 To 365

                    If Day(.DtTermino) = CInt(strDaAutomacao.Substring(25, 2)) Then
                        .DtTermino = Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00"
                        Exit For
                    Else
                        .DtTermino = .DtTermino.AddDays(-1)
                    End If

                Next

            Else

                ' Without a usable time, the end date is today at midnight.
                .DtTermino = Now.Date

            End If
        End With


        Return boAbastecimento

    End Function

    ''' <summary>
    ''' Parses a 74-character record with the 52-character field positions for indexes 1 to 46. The
    ''' memory status moves to 69-70, and the checksum over indexes 1 to 70 moves to 71-72. Unlike
    ''' the 52-character parser, it sets DtTermino through Date.Parse, falls back to the current
    ''' date and time, and clears the two card-identification fields.
    ''' </summary>
    Private Function InterpretarAbastecimento74(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO

        Dim ChSumResult As String
        Dim boAbastecimento As New AbastecimentoBO(BDados)


        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If

        ' The memory status at 69-70 must be "00".
        If strDaAutomacao.Substring(69, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (69, 2) ,valor encontrado : " & strDaAutomacao.Substring(69, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If

        ' The checksum covers the 70 data characters at 1-70 and is compared with 71-72.
        ChSumResult = CalcularCheck(strDaAutomacao, 1, 70)

        If ChSumResult <> strDaAutomacao.Substring(71, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (71,2)  o valor calculado é : " & _
                                       ChSumResult & " e o valor esperado é : " & strDaAutomacao.Substring(71, 2) & " ,string de retorno : " & _
                                            strDaAutomacao)
        End If

        With boAbastecimento
            'O sistema é preparado para receber somente pedidos de abastecimentos mannuais
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Digitado


            ' Same scaling table as the 52-character parser: index 18 sets the amount and volume
            ' divisors, index 17 the price divisor.
            If strDaAutomacao.Substring(18, 1) = "A" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
            End If

            If strDaAutomacao.Substring(17, 1) = "3" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 1000
            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 100
            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 10000
            End If

            Dim QtLitros As Decimal

            If strDaAutomacao.Substring(18, 1) = "A" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 100
            End If

            .QtLitrosAutomacao = QtLitros

            ' Same reconciliation as the 52-character parser: a missing amount is rebuilt first,
            ' then the quantity mode decides whether volume or amount is derived from the other.
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            End If

            'Grava o numero de litros conforme
            'A flag é setada para 1 usar a a quantidade lida  na bomba e calcular o valor do abastecimento
            'Para fazer este calculo deve multiplicar a quantidade lida pela preço então arredondar para 2 casas 
            'decimas
            If AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = QtLitros
                'Quando estão em modo venda inteira os dados de quantidade cheio de zeros
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            Else
                'A Flag é setada para zero ou este valor estiver invalido o sistema usa a quantidade em litros 
                'e o valor do abastecimento para calcular a quantidade por litros
                'Para fazer este calculo deve-se divir o valor do abastecimento bico pela preço do bico e arredondar para 5 casas decimais
                If .VlPreco > Decimal.Zero Then
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                Else
                    .QtLitros = Decimal.Zero
                End If
            End If

            If .VlPreco > Decimal.Zero Then
                If Math.Abs(.QtLitros - Math.Round(.VlTotal / .VlPreco, 5)) < 1 Then
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                End If
            End If

            If .VlTotal = Decimal.Zero Then
                .IcBaixado = True
            End If

            ' Time, nozzle address, counter and totalizer sit at the same indexes as in the
            ' 52-character record.
            .QtTempoSegundos = CInt(Val("&H" & strDaAutomacao.Substring(19, 4)))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
            .NoContador = CInt(Val(strDaAutomacao.Substring(33, 4)))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            Dim FlBemFormada As Boolean = False

            ' The day, hour and minute at 25-30 are validated and resolved against today the same
            ' way as in the 52-character parser.
            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) = True Then
                If Long.Parse(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    FlBemFormada = True
                End If
            End If

            If FlBemFormada = True Then

                .DtTermino = Now.Date

                For I As Integer = 1 To 365

                    If Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(25, 2)) Then
                        .DtTermino = Date.Parse(Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00")
                        Exit For
                    Else
                        .DtTermino = .DtTermino.AddDays(-1)
                    End If

                Next

            Else

                ' Without a usable time, the current date and time are used rather than midnight.
                .DtTermino = Date.Now

            End If

            ' Both card-identification fields are set to empty strings for every record from this
            ' parser.
            .DsIdentificadorCartao = ""
            .DsPosicaoDosDadosDeIdentificacao = ""

        End With


        Return boAbastecimento

    End Function

    ''' <summary>
    ''' Parses a 75-character record whose fields all sit one index right of the 52-character
    ''' layout. Amount is at 2-7, volume 8-13, price 14-17, price format 18, amount/volume format
    ''' 19, duration 20-23, nozzle 24-25, day-hour-minute 26-31, counter 34-37, totalizer 38-47. The
    ''' memory status is at 70-71, and the checksum over indexes 1 to 71 is at 72-73.
    ''' </summary>
    Private Function InterpretarAbastecimento75(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO

        Dim ChSumResult As String
        Dim boAbastecimento As New AbastecimentoBO(BDados)


        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If

        If strDaAutomacao.Substring(70, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (70, 2) ,valor encontrado : " & strDaAutomacao.Substring(70, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If

        ChSumResult = CalcularCheck(strDaAutomacao, 1, 71)

        If ChSumResult <> strDaAutomacao.Substring(72, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (72,2)  o valor calculado é : " & _
                                       ChSumResult & " e o valor esperado é : " & strDaAutomacao.Substring(72, 2) & " ,string de retorno : " & _
                                            strDaAutomacao)
        End If

        With boAbastecimento
            'O sistema é preparado para receber somente pedidos de abastecimentos mannuais
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Digitado


            ' The amount and volume format character is at index 19 here, not 18.
            If strDaAutomacao.Substring(19, 1) = "A" Then
                .VlTotal = CDec(strDaAutomacao.Substring(2, 6)) / 100
            ElseIf strDaAutomacao.Substring(19, 1) = "E" Then
                .VlTotal = CDec(strDaAutomacao.Substring(2, 6)) / 100
            ElseIf strDaAutomacao.Substring(19, 1) = "F" Then
                .VlTotal = CDec(strDaAutomacao.Substring(2, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "5" Then
                .VlTotal = CDec(strDaAutomacao.Substring(2, 6)) / 10
            ElseIf strDaAutomacao.Substring(19, 1) = "B" Then
                .VlTotal = CDec(strDaAutomacao.Substring(2, 6)) / 1000
            End If

            ' The price format is at 18 and the price at 14-17.
            If strDaAutomacao.Substring(18, 1) = "3" Then
                .VlPreco = CDec(strDaAutomacao.Substring(14, 4)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "2" Then
                .VlPreco = CDec(strDaAutomacao.Substring(14, 4)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "1" Then
                .VlPreco = CDec(strDaAutomacao.Substring(14, 4)) / 10000
            End If

            Dim QtLitros As Decimal

            If strDaAutomacao.Substring(19, 1) = "A" Then
                QtLitros = CDec(strDaAutomacao.Substring(8, 6)) / 100
            ElseIf strDaAutomacao.Substring(19, 1) = "E" Then
                QtLitros = CDec(strDaAutomacao.Substring(8, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "F" Then
                QtLitros = CDec(strDaAutomacao.Substring(8, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "5" Then
                QtLitros = CDec(strDaAutomacao.Substring(8, 6)) / 10
            ElseIf strDaAutomacao.Substring(19, 1) = "B" Then
                QtLitros = CDec(strDaAutomacao.Substring(8, 6)) / 100
            End If

            .QtLitrosAutomacao = QtLitros

            ' The missing-amount rebuild, quantity-mode rules and one-unit reconciliation match
            ' the other parsers.
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            End If

            'Grava o numero de litros conforme
            'A flag é setada para 1 usar a a quantidade lida  na bomba e calcular o valor do abastecimento
            'Para fazer este calculo deve multiplicar a quantidade lida pela preço então arredondar para 2 casas 
            'decimas
            If AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = QtLitros
                'Quando estão em modo venda inteira os dados de quantidade cheio de zeros
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            Else
                'A Flag é setada para zero ou este valor estiver invalido o sistema usa a quantidade em litros 
                'e o valor do abastecimento para calcular a quantidade por litros
                'Para fazer este calculo deve-se divir o valor do abastecimento bico pela preço do bico e arredondar para 5 casas decimais
                If .VlPreco > Decimal.Zero Then
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                Else
                    .QtLitros = Decimal.Zero
                End If
            End If

            If .VlPreco > Decimal.Zero Then
                If Math.Abs(.QtLitros - Math.Round(.VlTotal / .VlPreco, 5)) < 1 Then
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                End If
            End If

            If .VlTotal = Decimal.Zero Then
                .IcBaixado = True
            End If

            ' Shifted positions: duration 20-23, nozzle 24-25, counter 34-37, totalizer 38-47.
            .QtTempoSegundos = CInt(Val("&H" & strDaAutomacao.Substring(20, 4)))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(24, 2)
            .NoContador = CInt(Val(strDaAutomacao.Substring(34, 4)))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(38, 10)) / 100

            Dim FlBemFormada As Boolean = False

            If IsNumeric(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) = True Then
                If Long.Parse(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) > 0 Then
                    FlBemFormada = True
                End If
            End If

            If FlBemFormada = True Then

                ' The search starts from Now, so the matched day keeps the current time until the
                ' record's hour and minute replace it.
                .DtTermino = Now

                For I As Integer = 1 To 365

                    If Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(26, 2)) Then
                        .DtTermino = Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(28, 2) & ":" & strDaAutomacao.Substring(30, 2) & ":00"
                        Exit For
                    Else
                        .DtTermino = .DtTermino.AddDays(-1)
                    End If

                Next

            Else

                ' Without a usable time, the current date and time are used.
                .DtTermino = Now

            End If

            .DsIdentificadorCartao = ""
            .DsPosicaoDosDadosDeIdentificacao = ""

        End With


        Return boAbastecimento

    End Function

    ''' <summary>
    ''' Parses an 82-character record with the 52-character field positions for indexes 1 to 46. The
    ''' memory status is at 77-78, and the checksum over indexes 1 to 78 is compared with 79-80.
    ''' Like the 74- and 75-character parsers, it clears the card-identification fields and falls
    ''' back to the current date and time.
    ''' </summary>
    Private Function InterpretarAbastecimento82(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO

        Dim ChSumResult As String
        Dim boAbastecimento As New AbastecimentoBO(BDados)

        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If

        ' The memory status at 77-78 must be "00".
        If strDaAutomacao.Substring(77, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (77, 2) ,valor encontrado : " & strDaAutomacao.Substring(77, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If


        ' The checksum covers the 78 data characters at 1-78.
        ChSumResult = CalcularCheck(strDaAutomacao, 1, 78)


        If ChSumResult <> strDaAutomacao.Substring(79, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (79,2)  o valor calculado é : " & _
                                       ChSumResult & " e o valor esperado é : " & strDaAutomacao.Substring(79, 2) & " ,string de retorno : " & _
                                            strDaAutomacao)
        End If

        With boAbastecimento
            'O sistema é preparado para receber somente pedidos de abastecimentos mannuais
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Digitado


            ' Same format characters as the 52-character layout: 18 for amount and volume, 17 for
            ' price.
            If strDaAutomacao.Substring(18, 1) = "A" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                .VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
            End If

            If strDaAutomacao.Substring(17, 1) = "3" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 1000
            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 100
            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = CDec(strDaAutomacao.Substring(13, 4)) / 10000
            End If

            Dim QtLitros As Decimal

            If strDaAutomacao.Substring(18, 1) = "A" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                QtLitros = CDec(strDaAutomacao.Substring(7, 6)) / 100
            End If

            .QtLitrosAutomacao = QtLitros

            ' Same missing-amount rebuild and quantity-mode reconciliation as the other parsers.
            If .QtLitrosAutomacao > 0 And .VlTotal = 0 Then
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            End If

            'Grava o numero de litros conforme
            'A flag é setada para 1 usar a a quantidade lida  na bomba e calcular o valor do abastecimento
            'Para fazer este calculo deve multiplicar a quantidade lida pela preço então arredondar para 2 casas 
            'decimas
            If AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = QtLitros
                'Quando estão em modo venda inteira os dados de quantidade cheio de zeros
                .VlTotal = Math.Round(QtLitros * .VlPreco, 2)
            Else
                'A Flag é setada para zero ou este valor estiver invalido o sistema usa a quantidade em litros 
                'e o valor do abastecimento para calcular a quantidade por litros
                'Para fazer este calculo deve-se divir o valor do abastecimento bico pela preço do bico e arredondar para 5 casas decimais
                If .VlPreco > Decimal.Zero Then
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                Else
                    .QtLitros = Decimal.Zero
                End If

            End If


            If .VlPreco > Decimal.Zero Then
                If Math.Abs(.QtLitros - Math.Round(.VlTotal / .VlPreco, 5)) < 1 Then
                    .QtLitros = Math.Round(.VlTotal / .VlPreco, 5)
                End If
            End If

            If .VlTotal = Decimal.Zero Then
                .IcBaixado = True
            End If

            ' Time, nozzle, counter and totalizer sit at the 52-character positions.
            .QtTempoSegundos = CInt(Val("&H" & strDaAutomacao.Substring(19, 4)))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
            .NoContador = CInt(Val(strDaAutomacao.Substring(33, 4)))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            Dim FlBemFormada As Boolean = False

            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) = True Then
                If Long.Parse(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    FlBemFormada = True
                End If
            End If


            If FlBemFormada = True Then

                ' As in the 75-character parser, the day search starts from Now.
                .DtTermino = Now

                For I As Integer = 1 To 365

                    If Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(25, 2)) Then
                        .DtTermino = Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00"
                        Exit For
                    Else
                        .DtTermino = .DtTermino.AddDays(-1)
                    End If

                Next

            Else

                .DtTermino = Date.Now

            End If

            ' The card-identification fields are cleared for every record from this parser.
            .DsIdentificadorCartao = ""
            .DsPosicaoDosDadosDeIdentificacao = ""

        End With


        Return boAbastecimento

    End Function

    ''' <summary>
    ''' Diffs a status reply against DsUltimoStatus at positions 2 to 33. For each changed position
    ''' it appends four entries carrying the new status character. Their addresses are the position
    ''' plus 2, 66, 130 and 194 in two-digit hex: one base address from 4 to 35 and its copies 0x40,
    ''' 0x80 and 0xC0 higher. Example: a change at position 2 adds 04, 44, 84 and C4. Positions 0, 1
    ''' and 34 onward are not examined.
    ''' </summary>
    Private Sub ConverterStringStatusEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))

        Dim I As Integer
        Dim Result As New AutomacaoBombaBP.ResultadoAtualizarStatusBico

        For I = 2 To 33
            ' The diff reads DsUltimoStatus, so it must still hold the previous poll's reply when
            ' this runs.
            If strDaAutomacao.Substring(I, 1) <> DsUltimoStatus.Substring(I, 1) Then

                'Mapeamento, Endereço lógico é sempre somado a 2 ( 0x26 é o endereço logico da bomba que aparece pricipalmente no log ) porem como acontece isso
                'para u stanque a quantidade de bombas é diferente como um tanque 3 bicos então o sistema novamente vai somando a quantidade de bicos por causa disso o
                'bico de numero logico 68 (0x44) é a mesmo que o 26 (0x26) mas atraves de outro tanque


                Result.DeEnderecoLogicoBico = Hex(I + 2).PadLeft(2, "0")
                Result.DeStatus = strDaAutomacao.Substring(I, 1)
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(I + 66).PadLeft(2, "0")
                Result.DeStatus = strDaAutomacao.Substring(I, 1)
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(I + 130).PadLeft(2, "0")
                Result.DeStatus = strDaAutomacao.Substring(I, 1)
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(I + 194).PadLeft(2, "0")
                Result.DeStatus = strDaAutomacao.Substring(I, 1)
                ResultadoAtualizarStatusBico.Add(Result)

            End If

        Next


    End Sub

    ''' <summary>
    ''' Turns the reply to "(&amp;V)" into entries with status B. After dropping the outer
    ''' parentheses, it reads 8-character records and takes each record's first two characters as a
    ''' hex nozzle address. An address in one of the bands 4-35, 68-99, 132-163 or 196-227 adds the
    ''' three addresses at the same offset in the other bands, not the address itself. Example: a
    ''' record starting with 44 (68) adds 04, 84 and C4.
    ''' </summary>
    Private Sub ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))

        Dim I As Integer
        Dim Result As New AutomacaoBombaBP.ResultadoAtualizarStatusBico
        Dim DsAcionamento As String = String.Empty

        ' An empty reply or "(0)" yields no entries.
        If strDaAutomacao = "" Or strDaAutomacao = "(0)" Then
            Return
        End If

        ' The inner text length is expected to be a multiple of 8; a shorter final record makes
        ' Substring throw.
        Dim strResultadoFinal As String = strDaAutomacao.Substring(1, Len(strDaAutomacao) - 2)
        Dim strParcial As String
        Dim NoBico As Integer

        For I = 0 To strResultadoFinal.Length - 1 Step 8

            strParcial = strResultadoFinal.Substring(I, 8).Substring(0, 2)
            ' Val stops at the first non-hex character, so an unreadable pair gives 0, which lies
            ' outside every band and is skipped.
            NoBico = Val("&H" & strParcial)

            ' The bands are 0x40 apart, matching the four copies ConverterStringStatusEmObjeto
            ' writes for each status position.
            If NoBico >= 4 And NoBico <= 35 Then

                Result.DeEnderecoLogicoBico = Hex(NoBico + &H40).PadLeft(2, "0")
                Result.DeStatus = "B"

                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico + &H80).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico + &HC0).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

            ElseIf NoBico >= 68 And NoBico <= 99 Then

                Result.DeEnderecoLogicoBico = Hex(NoBico - &H40).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico + &H40).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico + &H80).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

            ElseIf NoBico >= 132 And NoBico <= 163 Then

                Result.DeEnderecoLogicoBico = Hex(NoBico - &H80).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico - &H40).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico + &H40).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

            ElseIf NoBico >= 196 And NoBico <= 227 Then

                Result.DeEnderecoLogicoBico = Hex(NoBico - &HC0).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico - &H80).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)

                Result.DeEnderecoLogicoBico = Hex(NoBico - &H40).PadLeft(2, "0")
                Result.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(Result)


            End If


        Next


    End Sub

#End Region

#Region "Interfaces"

    ''' <summary>
    ''' Trims the text, then cuts it or right-pads it with Complemento to TamanhoARetornar
    ''' characters. Example: " AB " with length 5 gives "AB" plus three spaces, and "ABCDEFG" with
    ''' length 3 gives "ABC". Because strString is ByRef, the caller's variable is left trimmed and,
    ''' when too long, truncated. A Complemento longer than one character is appended once per
    ''' missing position, so the result can exceed the requested length.
    ''' </summary>
    Public Function FixaTamanhoVariavel(ByRef strString As String, ByRef TamanhoARetornar As Integer, Optional ByVal Complemento As String = " ") As String

        Dim StrTotaial As String
        Dim intTamanhoString As Integer
        Dim ContadorI As Integer = 0
        Dim ContadorJ As Integer = 0

        strString = Trim(strString)
        intTamanhoString = Len(strString)
        StrTotaial = ""

        If intTamanhoString > TamanhoARetornar Then
            strString = strString.Substring(0, TamanhoARetornar)
            StrTotaial = strString
        Else
            StrTotaial = strString
            For ContadorI = intTamanhoString + 1 To TamanhoARetornar
                StrTotaial = StrTotaial & Complemento
            Next
        End If


        Return StrTotaial

    End Function

    ''' <summary>
    ''' Opens whichever link NoTipoPorta selects. Both helpers return True or throw, so a failed
    ''' open surfaces as an exception rather than False.
    ''' </summary>
    Public Function AbrirPorta() As Boolean Implements IAutomacaoHO.AbrirPorta


        Dim Retorno As Boolean = False

        If NoTipoPorta = TipoPortaAutomacao.SERIAL Then
            Retorno = AbrirPortaSerial()
        Else
            Retorno = ConectarSocket()
        End If

        Return Retorno

    End Function


    ''' <summary>
    ''' Closes and recreates the TCP client. FecharPorta leaves a socket open, so this is the only
    ''' method here that closes it.
    ''' </summary>
    Public Function FecharSocket() As Boolean Implements IAutomacaoHO.FecharSocket

        Return DesconectarSocket()

    End Function


    ''' <summary>
    ''' Sets the unit's clock from the PC with "(&amp;H", then day, hour and minute as ddHHmm, then
    ''' ")". For the 5th at 14:07 that is "(&amp;H051407)". A four-character reply in parentheses
    ''' counts as success.
    ''' </summary>
    Public Function AlterarDataEHora() As ResultadoBooleanVO Implements IAutomacaoHO.AlterarDataEHora

        Dim DsComando As String
        Dim Resultado As String = String.Empty
        Dim Finalizou As Boolean = False
        Dim Tamanho As Byte
        Dim i As Integer

        DsComando = "(&H" & Format(Now(), "ddHHmm") & ")"

        Resultado = EnviarComando(DsComando)

        Dim result As New ResultadoBooleanVO

        ' Resultado is taken once before the loop, so every pass tests the same reply. A
        ' non-matching reply costs three 500 ms pauses and leaves IcResultado at its initial
        ' value.
        For i = 1 To 3 'Tentar 3 Vezes enviar ao comando

            Tamanho = Len(Resultado)

            If Tamanho = 4 And Resultado.Substring(0, 1) = "(" And Resultado.Substring(3, 1) = ")" Then
                result.IcResultado = True
                Exit For
            Else

                Sleep(500)

            End If

        Next

        Return result

    End Function

    '''<summary>
    ''' Description : Para Esta automacao como não é possível alterar o preço usando Eletronicamente   este método não altera efetivamente
    '''                o preço para o preço passado via parâmetro e sim  "Altera o preço bloqueando a bomba"
    '''</summary>
    Public Function AlterarPreco(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AlterarPreco

        Dim DePrecoBomba As Decimal
        Dim DsComandoSaida As String
        Dim DsComandoRetorno As String
        Dim DsEndereco As String
        Dim I As Integer

        ' The price comes from the nozzle through ObterPreco. Prices above 9.999 are rejected
        ' because the command carries the price as four digits in thousandths.
        DePrecoBomba = Bico.ObterPreco(BDados)

        Dim result As New ResultadoBooleanVO

        If CDbl(DePrecoBomba) > 9.999 Then

            result.IcResultado = False
            result.DsResultadoErro = " para " & DePrecoBomba.ToString & " e não é permitido valor maior que 9,999"

            Return result

        Else

            ' The command is "(&U", the first two address characters, "00" and the price in
            ' thousandths as four digits, then a checksum over the 10 characters after "(".
            ' Example: address 26 and price 4.599 give "(&U26004599", whose sum wraps to 30, hex
            ' 1E, so "(&U260045991E)" is sent.
            DsComandoSaida = "(&U" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "00" & Format(DePrecoBomba * 1000, "0000")
            DsEndereco = "0"

            'Calcula o Check Sum
            DsComandoSaida = DsComandoSaida & CalcularCheck(DsComandoSaida, 1, 10) & ")"

            'Emviar comando para Programar o Preco
            DsComandoRetorno = EnviarComando(DsComandoSaida)

            ' The reply is read once before the loop. An empty reply, one of the three error
            ' codes, an address mismatch or the read-back ends the loop on the first pass. A
            ' non-empty reply of any other shape goes through three one-second pauses and leaves
            ' IcResultado at its initial value.
            For I = 1 To 3

                If DsComandoRetorno <> String.Empty Then

                    If Len(DsComandoRetorno) = 5 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(4, 1) = ")" Then

                        If DsComandoRetorno = "(U?t)" Then
                            result.IcResultado = False
                            result.DsResultadoErro = " Timeout da bomba"
                            Exit For
                        End If

                        If DsComandoRetorno = "(U?b)" Then
                            result.IcResultado = False
                            result.DsResultadoErro = " Código de bico inválido"
                            Exit For
                        End If

                        If DsComandoRetorno = "(U?r)" Then
                            result.IcResultado = False
                            result.DsResultadoErro = " Erro de resposta da bomba"
                            Exit For
                        End If

                        ' Characters 2-3 of the reply echo the nozzle address. On a match, the
                        ' price is read back with ConsultarPrecoDoBico and must equal the price
                        ' sent; a "(T?t)" timeout in that read-back throws out of this method.
                        If DsComandoRetorno.Substring(2, 2) = Bico.DeEnderecoLogicoBico.Substring(0, 2) Then 'Verifica se é o bico que esta sendo pedido

                            Dim objResultPreco As Decimal = ConsultarPrecoDoBico(Bico).NoResultado

                            If objResultPreco = DePrecoBomba Then
                                result.IcResultado = True
                                Exit For
                            Else
                                result.IcResultado = False
                                result.DsResultadoErro = " Foi enviado o preço para a bomba " & DePrecoBomba.ToString & "'Mais o preço não foi alterado para '" & objResultPreco.ToString
                                Exit For
                            End If
                        Else
                            result.IcResultado = False
                            result.DsResultadoErro = " A automação retornou o número lógico " & DsComandoRetorno.Substring(2, 2) & " e o endereço lógico do sistema é " & Bico.DeEnderecoLogicoBico.Substring(0, 2)
                            Exit For
                        End If

                    End If


                Else
                    result.IcResultado = False
                    result.DsResultadoErro = " A automação não retornou nenhuma resposta para a mudança do preço " & DePrecoBomba.ToString
                    Exit For
                End If

                System.Threading.Thread.Sleep(1000)

            Next

            Return result

        End If

    End Function


    ''' <summary>
    ''' Description : Método que obtem o status dos bicos gerenciados por uma automação especifica de bomba, e retorna o status para os bicos filhos (são bicos com o mesmo foco)
    '''                Quebra : CF ,LF , Preset
    '''                Autorização : AF , Niveis maior ou iguais a 5
    '''                Disponivel : F0 com teste elétrico (ISTUAF0 S/ANALIZACO DE IDENTI) , Niveis maior ou iguais a 5
    '''                Parada: 80, atualização
    '''                CorrecaoError:
    '''                     Este status não será tratado como fazem com outras versões da boutique 
    '''                     pois os demais sistemas (enabler, nautilus) é reportado como quebra,pois o equipamento "Não Esta disponivel", porem
    '''                     esta versão reporta o estado (STOP_ERROR) cujo a descrição é "A automação retornou algum codigo ESC e não existe uma tratativo para
    '''                     este estado sendo assim pode continuar o abastecimento". A automação retorna um ESC é nas situações de :
    '''                        Quando é acionado uma identificação de televisão 
    '''                        Quando é acionado uma identificação como quando usamos os cartões Magnéticos(Cartões, Multi Cartão , Rede Petrobras)
    '''                        Despreso, Caso precisar interpretar o ESC retornar ao código comando CF,LF,Preset,CF,AF,Disponivel,parada,atualização 
    '''                        Este tipo de retorno também inativa qualquer aplicativo sendo executado como um identificação de television
    '''                        Quando o eletronico é utilizando informações multicard, provavelmente este Screen foi setado para os eletronicos bypassarem um erro
    '''
    '''</summary>
    Public Function ObterStatus(ByRef BDados As BancoDeDados) As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) Implements IAutomacaoHO.ObterStatus

        Dim DsComandoSaida As String = "(&S)"
        Dim DsComandoRetorno As String = String.Empty
        Dim strDaAutomacaoStatus As String
        Dim strDaAutomacaoVerificarErros As String
        Dim DsEndereco As String = String.Empty


        ' "(&S)" returns a status snapshot; a valid one is 51 characters with parentheses at 0 and
        ' 50.
        DsComandoRetorno = EnviarComando(DsComandoSaida)   ' --- Foto do status retorna vários caracteres Acionamento de objetos D100 = aciona Bico 10

        strDaAutomacaoStatus = DsComandoRetorno


        ' If the first 48 characters are unchanged, no nozzle changed: Nothing is returned instead
        ' of an empty list, and the "(&V)" query is skipped. The reply must be at least 48
        ' characters long for this comparison.
        If DsUltimoStatus.Substring(0, 48) = strDaAutomacaoStatus.Substring(0, 48) Then
            Return Nothing

            'Transforma o retorno da automação em uma lista de "ResultadoAtualizarStatusBico"
        Else

            Dim ResultadoAtualizarStatusBico As New List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)

            Dim I As Integer

            ' The reply is not re-read inside the loop. A malformed one is tested five times with
            ' 100 ms pauses and then skipped, leaving the list without status entries.
            For I = 1 To 5

                If DsComandoRetorno.Length = 51 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(50, 1) = ")" Then

                    'Transforma o retorno da automação em uma lista de "ResultadoAtualizarStatusBico" 
                    ConverterStringStatusEmObjeto(DsComandoRetorno, ResultadoAtualizarStatusBico)

                    Exit For

                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Next

            ' The "(&V)" query lists nozzles with errors, and each one gives its sibling addresses
            ' status B through ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto.
            DsComandoSaida = "(&V)"

            ' LI AND L5 are the error checking messages for the ADD ON BOARD. The status of each nuzzle number is indicated by a specific code sent back to the
            ' control pad. if is "B" then have trobules in the machine. This code consist of two digits which are represent the nuzzle
            ' number of the most significant digit High digit) and the least significant digit (LOW digit). Both digit are in HEX format.
            ' the two characters "LI" (ASCII code 4C and 49) are sent as a serial command. The order in wich the possible errors occur
            ' is alphabetical. This means that if there are 3 errors, B and 11 and C5 the order in wich these errors will be sent is C5,B,11
            'the description of the possible eror checks and their associated codes are:
            'C5 = FC Machine Bus Timeout.
            'B  = Encoder Simulator Communication Error.
            ' 11 = Pad-Machine Communication Timeout.

            DsComandoRetorno = EnviarComando(DsComandoSaida)
            strDaAutomacaoVerificarErros = DsComandoRetorno


            ' Same single-reply pattern: a "(0)" or malformed reply costs five 100 ms pauses and
            ' adds no B entries.
            For I = 1 To 5

                If strDaAutomacaoVerificarErros <> "(0)" Then
                    If strDaAutomacaoVerificarErros.Substring(0, 1) = "(" And strDaAutomacaoVerificarErros.Substring(Len(strDaAutomacaoVerificarErros) - 1, 1) = ")" Then

                        'Transforma o retorno da automação em uma lista de "ResultadoAtualizarStatusBico" 
                        ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(strDaAutomacaoVerificarErros, ResultadoAtualizarStatusBico)

                        Exit For
                    End If
                End If

                Sleep(100)
            Next

            ' A valid 51-character "&S" reply becomes the new baseline only after the "&V" query, so the next
            ' poll reports changes against this reply.
            If strDaAutomacaoStatus.Length = 51 AndAlso strDaAutomacaoStatus.Substring(0, 1) = "(" AndAlso strDaAutomacaoStatus.Substring(50, 1) = ")" Then DsUltimoStatus = strDaAutomacaoStatus

            ' The list may be empty when neither reply was usable.
            Return ResultadoAtualizarStatusBico

        End If

    End Function

    ''' <summary>
    ''' Authorizes fueling with "&amp;M", the address and "A". The checksum covers all five
    ''' characters from index 0, including "&amp;", and the whole is then wrapped in parentheses.
    ''' Example: address 26 gives checksum 1C and sends "(&amp;M26A1C)".
    ''' </summary>
    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        Dim DsComandoSaida As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "A"
        Dim DsComandoRetorno As String
        Dim FoiMonitorado As Boolean = False
        Dim I As Integer

        DsComandoRetorno = EnviarComando("(" & DsComandoSaida & CalcularCheck(DsComandoSaida, 0, 5) & ")")

        Dim result As New ResultadoBooleanVO

        For I = 1 To 3 ' --- 3 tentativas de envio do comando em 1,5 segundos

            ' Any five-character reply in parentheses counts as success. The error codes that
            ' BloquearBico distinguishes are not examined here, and the same reply is retested on
            ' each pass.
            If Len(DsComandoRetorno) = 5 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(4, 1) = ")" Then
                result.IcResultado = True
                Exit For
            Else
                result.IcResultado = False
                result.DsResultadoErro = "Erro ao autorizar o abastecimento"
                System.Threading.Thread.Sleep(500)
            End If


        Next

        Return result

    End Function

    ''' <summary>
    ''' Preset authorization: "&amp;P", the address and the amount in cents as six digits, with a
    ''' checksum over those 10 characters. Example: address 26 and 50.00 give "&amp;P26005000",
    ''' whose sum wraps to 3, so "(&amp;P2600500003)" is sent.
    ''' </summary>
    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO, _
                                           ByVal VlAbastecimento As Decimal) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        Dim DsComandoSaida As String = "&P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & Format(Math.Round(VlAbastecimento * 100, 0), "000000")
        Dim DsComandoRetorno As String
        Dim FoiMonitorado As Boolean = False
        Dim I As Integer

        DsComandoRetorno = EnviarComando("(" & DsComandoSaida & CalcularCheck(DsComandoSaida, 0, 10) & ")")

        Dim result As New ResultadoBooleanVO

        For I = 1 To 3 ' --- 3 tentativas de envio do comando em 1,5 segundos

            ' Success requires the exact echo of the address, such as "(P26)" for address 26.
            If DsComandoRetorno = "(P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & ")" Then
                result.IcResultado = True
                Exit For
            Else
                result.IcResultado = False
                result.DsResultadoErro = "Erro ao autorizar o abastecimento"
                System.Threading.Thread.Sleep(500)
            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' Blocks the nozzle with mode B and checks the reply once, without pauses. A five-character
    ''' reply that is not one of the four listed error codes counts as success. Any other length
    ''' fails with the raw reply in the message.
    ''' </summary>
    Public Function BloquearBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.BloquearBico

        Dim DsComandoSaida As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "B"
        Dim DsComandoRetorno As String

        DsComandoRetorno = EnviarComando("(" & DsComandoSaida & CalcularCheck(DsComandoSaida, 0, 5) & ")")

        Dim result As New ResultadoBooleanVO

        If Len(DsComandoRetorno) = 5 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(4, 1) = ")" Then

            If DsComandoRetorno = "(M?t)" Then
                result.IcResultado = False
                result.DsResultadoErro = "Timeout da bomba"
            ElseIf DsComandoRetorno = "(M?b)" Then
                result.IcResultado = False
                result.DsResultadoErro = "Código de bico inválido"
            ElseIf DsComandoRetorno = "(M?m)" Then
                result.IcResultado = False
                result.DsResultadoErro = "Caractere de modo inválido"
            ElseIf DsComandoRetorno = "(M?r)" Then
                result.IcResultado = False
                result.DsResultadoErro = "Erro de resposta da bomba"
            Else
                result.IcResultado = True
            End If

        Else

            result.IcResultado = False
            result.DsResultadoErro = "Não foi possivel bloquear o bico a messagem de retorno é :" & DsComandoRetorno

        End If

        Return result

    End Function

    ''' <summary>
    ''' Stops the nozzle with mode S and reads the reply like BloquearBico. A reply of the wrong
    ''' shape is retested three times with 500 ms pauses but not resent.
    ''' </summary>
    Public Function PararBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.PararBico


        Dim DsComandoSaida As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "S"
        Dim DsComandoRetorno As String
        Dim FoiMonitorado As Boolean = False
        Dim I As Integer

        DsComandoRetorno = EnviarComando("(" & DsComandoSaida & CalcularCheck(DsComandoSaida, 0, 5) & ")")


        Dim result As New ResultadoBooleanVO

        For I = 1 To 3 ' --- 3 tentativas de envio do comando em 1,5 segundos

            If Len(DsComandoRetorno) = 5 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(4, 1) = ")" Then

                If DsComandoRetorno = "(M?t)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Timeout da bomba"
                ElseIf DsComandoRetorno = "(M?b)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Código de bico inválido"
                ElseIf DsComandoRetorno = "(M?m)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Caractere de modo inválido"
                ElseIf DsComandoRetorno = "(M?r)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Erro de resposta da bomba"
                Else
                    result.IcResultado = True
                End If

                Exit For
            Else
                result.IcResultado = False
                result.DsResultadoErro = "Erro ao parar o bico"
                System.Threading.Thread.Sleep(500)
            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' Releases the nozzle with mode L. It handles the reply like PararBico, using 1-based Mid for
    ''' the bracket checks.
    ''' </summary>
    Public Function LiberarBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.LiberarBico

        Dim DsComandoSaida As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "L"
        Dim DsComandoRetorno As String
        Dim FoiMonitorado As Boolean = False
        Dim I As Integer

        DsComandoRetorno = EnviarComando("(" & DsComandoSaida & CalcularCheck(DsComandoSaida, 0, 5) & ")")

        Dim result As New ResultadoBooleanVO

        For I = 1 To 3 ' --- 3 tentativas de envio do comando em 1,5 segundos

            If Len(DsComandoRetorno) = 5 And Mid(DsComandoRetorno, 1, 1) = "(" And Mid(DsComandoRetorno, 5, 1) = ")" Then

                If DsComandoRetorno = "(M?t)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Timeout da bomba"
                ElseIf DsComandoRetorno = "(M?b)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Código de bico inválido"
                ElseIf DsComandoRetorno = "(M?m)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Caractere de modo inválido"
                ElseIf DsComandoRetorno = "(M?r)" Then
                    result.IcResultado = False
                    result.DsResultadoErro = "Erro de resposta da bomba"
                Else
                    result.IcResultado = True
                End If

                Exit For
            Else
                result.IcResultado = False
                result.DsResultadoErro = "Erro ao liberar o bico"
                System.Threading.Thread.Sleep(500)
            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' Sends nothing to the unit and always reports success. DesabilitaSensorDeIdentificacao,
    ''' ExcluirIdentificadorDeFrentista and LimparTodosIdentificadoresDeFrentista behave the same
    ''' way.
    ''' </summary>
    Public Function HabilitaSensorDeIdentificao(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.HabilitaSensorDeIdentificao

        Dim result As New ResultadoBooleanVO

        result.IcResultado = True

        Return result
    End Function
    Public Function DesabilitaSensorDeIdentificacao(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.DesabilitaSensorDeIdentificacao

        Dim result As New ResultadoBooleanVO

        result.IcResultado = True

        Return result
    End Function

    Public Function ExcluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDeFrentista

        Dim result As New ResultadoBooleanVO

        result.IcResultado = True

        Return result

    End Function

    ''' <summary>
    ''' Closes only the serial port. For sockets it returns True and leaves the connection open for
    ''' FecharSocket to close.
    ''' </summary>
    Public Function FecharPorta() As Boolean Implements IAutomacaoHO.FecharPorta

        Dim Certo As Boolean = False

        If (NoTipoPorta = TipoPortaAutomacao.SERIAL) Then
            Certo = FecharPortaSerial()
        Else
            Certo = True
        End If

        Return Certo

    End Function

    ''' <summary>
    ''' Sends nothing and returns -1; per the note below, identifiers are added at the pump itself.
    ''' </summary>
    Public Function IncluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As ResultadoIntegerVO Implements IAutomacaoHO.IncluirIdentificadorDeFrentista

        ' note: Não é possível incluir e excluir rapidamente um novo identificador de frentista , pois o motivo é a necessidade da bomba em processar 
        'este comando de inclusão.
        'A inclusão de um identificador deve ser feita manualmente. Você deve ir até a bomba e descobrir qual é o maior 
        'Identificador na bomba então passar o proximo

        Dim result As New ResultadoIntegerVO
        result.NoResultado = -1

        Return result

    End Function

    ''' <summary>
    ''' Sends "(&amp;I)" and always returns 1. On the socket path no reply is read. On the serial
    ''' path EnviarComandoSerial still polls for a reply, which is discarded.
    ''' </summary>
    Public Function IncrementarContadorNaAutomacao() As ResultadoIntegerVO Implements IAutomacaoHO.IncrementarContadorNaAutomacao

        Dim DsComandoSaida As String = "(&I)"
        Dim DsComandoRetorno As String = String.Empty

        Dim result As New ResultadoIntegerVO


        DsComandoRetorno = EnviarComando(DsComandoSaida, False) 'Fire & Forget

        result.NoResultado = 1

        Return result

    End Function

    ''' <summary>
    ''' This and the next two blacklist methods send nothing and return Nothing, not a
    ''' ResultadoBooleanVO.
    ''' </summary>
    Friend Function IncluirIdentificadorNaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.IncluirIdentificadorNaListaNegra

        Return Nothing

    End Function

    Friend Function ExcluirIdentificadorDaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDaListaNegra

        Return Nothing

    End Function

    Friend Function LimparListaNegra() As ResultadoBooleanVO Implements IAutomacaoHO.LimparListaNegra

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads the nozzle's totalizer with "(&amp;T", the address and "L", a checksum over the five
    ''' characters after "(" (which assumes a two-character address), and ")". A valid reply has 16
    ''' characters: parentheses at 0 and 15, the value at 5-12 in hundredths, and a checksum at
    ''' 13-14 over indexes 1-12. Example: "00123456" at 5-12 gives 1234.56, which is also written to
    ''' Bico.NoUltEncerrante.
    ''' </summary>
    Public Function LerEncerrante(ByVal Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.LerEncerrante

        Dim DsComandoSaida As String = "(&T" & Bico.DeEnderecoLogicoBico & "L"
        Dim DsComandoRetorno As String
        Dim NoEncerrante As Decimal = 0
        Dim I As Integer

        DsComandoRetorno = EnviarComando(DsComandoSaida & CalcularCheck(DsComandoSaida, 1, 5) & ")")

        ' The reply is not re-read, so this loop only adds pauses when a 16-character reply lacks
        ' its brackets. Validation happens below.
        If Len(DsComandoRetorno) = 16 Then
            For I = 1 To 10
                If Len(DsComandoRetorno) = 16 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(15, 1) = ")" Then
                    Exit For
                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Next
        End If

        Dim result As New ResultadoDecimalVO

        ' Error replies become -1 with a message; only a fully valid reply updates the nozzle.
        If DsComandoRetorno = "(T?b)" Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do encerrante 'Código do Bico'"
            Return result
        ElseIf DsComandoRetorno = "(T?m)" Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do encerrante 'Caractere Modo'"
            Return result
        ElseIf DsComandoRetorno = "(T?t)" Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do encerrante 'TimeOut'"
            Return result
        ElseIf DsComandoRetorno = "(T?r)" Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do encerrante 'Não Houve Resposta'"
            Return result
        ElseIf Not (Len(DsComandoRetorno) = 16 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(15, 1) = ")") Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do encerrante"
            Return result
        ElseIf CalcularCheck(DsComandoRetorno, 1, 12) <> DsComandoRetorno.Substring(13, 2) Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro no calculo do 'Check Sum'"
            Return result
        Else
            result.NoResultado = CDec(DsComandoRetorno.Substring(5, 8)) / 100
            Bico.NoUltEncerrante = CDbl(result.NoResultado) 'Atualiza o Encerrante no Bico
            Return result
        End If

    End Function

    ''' <summary>
    ''' Reads the nozzle's price with mode U, using the same framing and checks as LerEncerrante.
    ''' The price is the four digits at 9-12 in thousandths, so "4599" gives 4.599, matching the
    ''' four-digit format AlterarPreco sends.
    ''' </summary>
    Public Function ConsultarPrecoDoBico(ByVal Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.ConsultarPrecoDoBico

        Dim DsComandoSaida As String = "(&T" & Bico.DeEnderecoLogicoBico & "U"
        Dim DsComandoRetorno As String
        Dim NoEncerrante As Decimal = 0
        Dim I As Integer

        DsComandoRetorno = EnviarComando(DsComandoSaida & CalcularCheck(DsComandoSaida, 1, 5) & ")")

        If Len(DsComandoRetorno) = 16 Then
            For I = 1 To 10
                If Len(DsComandoRetorno) = 16 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(15, 1) = ")" Then
                    Exit For
                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Next
        End If

        Dim result As New ResultadoDecimalVO

        If DsComandoRetorno = "(T?b)" Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do preço 'Código do Bico'"
            Return result
        ElseIf DsComandoRetorno = "(T?m)" Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do preço 'Caractere Modo"
            Return result
        ElseIf DsComandoRetorno = "(T?t)" Then
            ' Unlike LerEncerrante, a timeout reply throws instead of returning -1, so it
            ' propagates through AlterarPreco's read-back.
            Throw New Exception("Erro na leitura do preço 'TimeOut'")
        ElseIf DsComandoRetorno = "(T?r)" Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do preço 'Não Houve Resposta'"
            Return result
        ElseIf Not (Len(DsComandoRetorno) = 16 And DsComandoRetorno.Substring(0, 1) = "(" And DsComandoRetorno.Substring(15, 1) = ")") Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro na leitura do preço"
            Return result
        ElseIf CalcularCheck(DsComandoRetorno, 1, 12) <> DsComandoRetorno.Substring(13, 2) Then
            result.NoResultado = -1
            result.DsResultadoErro = "Erro no calculo do 'Check Sum'"
            Return result
        Else
            result.NoResultado = CDec(DsComandoRetorno.Substring(9, 4)) / 1000
            Return result
        End If
    End Function

    Public Function LimparTodosIdentificadoresDeFrentista() As ResultadoBooleanVO Implements IAutomacaoHO.LimparTodosIdentificadoresDeFrentista

        Dim result As New ResultadoBooleanVO

        result.IcResultado = True

        Return result

    End Function

    ''' <summary>
    ''' Fetches one fueling record. "(&amp;A67)" asks for the next record; "(0)" means none and
    ''' returns Nothing, and an empty reply throws. The record's counter is compared with the stored
    ''' counter plus one, and on a mismatch the record with the expected number is requested with
    ''' "(&amp;LR". The reply is parsed by length, the nozzle and tank are looked up in the
    ''' database, and the record is flagged as fetched by number or as the next one.
    ''' </summary>
    Public Function ObterAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal UsuarioVO As Comum.UsuarioVO) As AbastecimentoBO Implements IAutomacaoHO.ObterAbastecimento

        Dim DsComandoSaida As String = "(&A67)"
        Dim DsComandoRetorno As String = String.Empty
        ' The expected counter is one past the last one stored for this automation. With 9999
        ' stored it becomes 10000, which is wrapped to 0 below.
        Dim NoContadorSistema As Integer = AutomacaoBombaBO.NoContadorAutomacaoBombas + 1
        Dim NoContador As Long
        Dim FlSincronizou As Boolean = False

        ' --- 1 tentativas para enviar o comando da automação do tipo

        DsComandoRetorno = EnviarComando(DsComandoSaida)

        If DsComandoRetorno = "(0)" Then

            ' --- Não existe abastecimento
            Return Nothing

        Else

            If DsComandoRetorno = String.Empty Then

                Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")

            ElseIf DsComandoRetorno = "(AFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF013A)" Then

                'Obriga a enviar mais um abastecimento para o sistema 
                Do
                    ' While the unit keeps sending this exact literal reply, the counter is
                    ' incremented through AutomacaoBombaBO and the request is resent after a
                    ' one-second pause. The loop ends only when the reply changes or a call
                    ' throws.
                    AutomacaoBombaBO._incrementarContadorNaAutomacao()

                    Thread.Sleep(1000)
                    DsComandoRetorno = EnviarComando(DsComandoSaida)

                Loop While DsComandoRetorno = "(AFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF013A)"

                ' After the loop, a "(0)" reply still means there is no record.
                If DsComandoRetorno = "(0)" Then Return Nothing

            End If


        End If


        Dim strDaAutomacao As String = DsComandoRetorno


        ' --- Verifica se os contadores são iguais

        NoContador = ObterContador(strDaAutomacao)

        'Verifica se o contador já esta no final 
        If NoContadorSistema = 10000 Then
            ' The unit's counter has four digits, 0000 to 9999, so 10000 wraps to 0.
            NoContadorSistema = 0
        End If

        ' This check runs after ObterContador, which returns -1 for unknown lengths without
        ' indexing into the string.
        If strDaAutomacao.Length < 52 Then
            Throw New FalhaComunicacaoAutomacaoException("O tamanho da string de resposta da Automação esta menor que 52 caracteres")
        End If

        'Verifica se o contador da automação for diferente do contador do sistema
        If NoContador <> NoContadorSistema Then
            'Enviar comando "Consulta Transação" , quando passa o primeiro numero da string "0" ou "1" retornar uma pedido de abastecimento
            strDaAutomacao = String.Empty
            DsComandoSaida = String.Empty
            ' FlSincronizou marks the record as fetched by number; it sets the flag chosen at the
            ' end.
            FlSincronizou = True
            'Quando passado as letra "L" e o numero da automação em "R0900 o comando retorna o abastecimento do contador 900
            'se o status do registro for finalizado "0" o abastecimento nunca foi autorizado em abastecimentos anteriores 
            DsComandoSaida = DsComandoSaida & "(&LR" & Format(NoContadorSistema, "0000")


            ' Example: expected counter 900 gives "(&LR0900". Its checksum over the 7 characters
            ' after "(" wraps to 141, hex 8D, so "(&LR09008D)" is sent.
            DsComandoSaida = DsComandoSaida & CalcularCheck(DsComandoSaida, 1, 7) & ")"

            strDaAutomacao = EnviarComando(DsComandoSaida)

            If strDaAutomacao = String.Empty Then
                Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")
            ElseIf strDaAutomacao = "(FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF01F9)" Then
                ' These two literal replies are treated as no record for the requested number and
                ' return Nothing.
                Return Nothing
            ElseIf strDaAutomacao = "(FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF0129)" Then
                Return Nothing  'Não existe abastecimento 
            End If

        End If


        Dim BO As New BicoBP(BDados, UsuarioVO)


        Dim BoAbastecimento As AbastecimentoBO = Nothing

        ' Checar a quantidade de caracteres 
        ' Tratar o monte de registros de acordo

        If strDaAutomacao.Length = 52 And strDaAutomacao.Substring(0, 1) = "(" And strDaAutomacao.Substring(51, 1) = ")" Then
            ' Length together with both brackets picks the parser; any other shape throws with the
            ' reply and its length.
            BoAbastecimento = InterpretarAbastecimento52(BDados, strDaAutomacao)
        ElseIf strDaAutomacao.Length = 74 And strDaAutomacao.Substring(0, 1) = "(" And strDaAutomacao.Substring(73, 1) = ")" Then
            BoAbastecimento = InterpretarAbastecimento74(BDados, strDaAutomacao)
        ElseIf strDaAutomacao.Length = 75 And strDaAutomacao.Substring(0, 1) = "(" And strDaAutomacao.Substring(74, 1) = ")" Then
            BoAbastecimento = InterpretarAbastecimento75(BDados, strDaAutomacao)
        ElseIf strDaAutomacao.Length = 82 And strDaAutomacao.Substring(0, 1) = "(" And strDaAutomacao.Substring(81, 1) = ")" Then
            BoAbastecimento = InterpretarAbastecimento82(BDados, strDaAutomacao)
        Else
            Throw New Exception("A automação esta retornando uma string : " & strDaAutomacao & " e o sistema não preparado para tamanho de : " & strDaAutomacao.Length.ToString)
        End If

        If BoAbastecimento IsNot Nothing Then

            BoAbastecimento.CdPessoaUsuaria = CdPessoaUsuaria
            ' The nozzle is looked up from the record's two-character logical address for this
            ' user. A zero result means not found and throws with the counter and reply.
            BoAbastecimento.CdBico = BicoBO.ObterBicoPorEnderecoLogico(BDados, BoAbastecimento.CdPessoaUsuaria, BoAbastecimento.DeEnderecoLogicoBico)


            If BoAbastecimento.CdBico = Nothing Then
                Throw New Exception("Não foi possivel encontrar o bico com o numero logico : " & BoAbastecimento.DeEnderecoLogicoBico.ToString & " , Contadodor : " & _
                                     NoContadorSistema.ToString & " , " & strDaAutomacao)

            End If

            ' The tank comes from the nozzle and is narrowed to a Byte; zero throws with the
            ' nozzle, counter and reply.
            BoAbastecimento.NoTanque = CByte(BicoBO.ObterTanqueDoBico(BDados, BoAbastecimento.CdPessoaUsuaria, BoAbastecimento.CdBico))

            If BoAbastecimento.NoTanque = Nothing Then

                Throw New Exception("Não foi possivel encontrar o tanque para o bico : " & BoAbastecimento.CdBico.ToString & _
                                     " , Contadodor : " & NoContadorSistema.ToString & " , " & strDaAutomacao)
            End If

            ' Records fetched with "(&LR" are flagged FoiPedidoPorNumero, and the rest
            ' FoiPedidoOProximo.
            If FlSincronizou = True Then
                BoAbastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoPorNumero
            Else
                BoAbastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoOProximo
            End If

        End If

        Return BoAbastecimento


    End Function

#End Region

End Class
