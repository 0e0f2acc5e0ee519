' Drives a fuel-dispenser automation unit over either a serial COM port or a TCP socket,
' exchanging ASCII commands framed in parentheses and, for most commands, closed by the
' two-hex-digit additive checksum from CalcularCheck. Each operation that talks to the unit builds
' its command text and passes it through EnviarComando. EnviarComando picks the transport from
' NoTipoPorta and opens the port or connection on demand. The caller then matches the reply
' against fixed lengths, brackets and error codes to fill a result object. ObterAbastecimento
' compares the unit's record counter with the stored one, asks for a specific record when they
' differ, and decodes a 74-, 75- or 82-character reply into an AbastecimentoBO. ObterStatus keeps
' the previous status reply in DsUltimoStatus so that only nozzles whose status character changed
' are reported.
Imports System.Threading
Imports System.ServiceModel.Description
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.IO

Imports System.Text

Imports System.Collections.Generic
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe que implementa todas as funções da classe AutomacaoCBC06.
''' </summary>
''' <remarks></remarks>
Public Class AutomacaoCBC06Identifid
    Implements IAutomacaoHO

    ''' <summary>
    ''' Serial port object reused by every serial exchange; AbrirPortaSerial applies the line
    ''' settings and opens it only when it is not already open.
    ''' </summary>
    Dim SerialPort As New System.IO.Ports.SerialPort
    ''' <summary>
    ''' Last reply to the "(&amp;S)" status command. ObterStatus compares its first 48 characters
    ''' with a new reply to detect that nothing changed, and ConverterStringStatusEmObjeto compares
    ''' characters 2 to 33 with the new reply to report only changed nozzles. The initial text is
    ''' just the baseline used before the first reply is stored.
    ''' </summary>
    Dim DsUltimoStatus As String = "IIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIII"
    ''' <summary>
    ''' TCP connection reused across commands; DesconectarSocket and the IOException handler in
    ''' EnviarComandoSocket replace it with a new TcpClient, because a closed TcpClient cannot be
    ''' connected again.
    ''' </summary>
    Dim clientSocket As New System.Net.Sockets.TcpClient()
    Dim serverStream As NetworkStream = Nothing
    ''' <summary>
    ''' Configuration of this automation unit: COM port number, IP address and port, record counter
    ''' and quantity mode are all read from it.
    ''' </summary>
    Private _boAutomacaobombaBO As AutomacaoBombaBO
    Private _noTipoPorta As BriviLio.Valor.Comum.Enumerador.TipoPortaAutomacao
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Only stores the database and configuration references; no port is opened and nothing is sent
    ''' until the first command.
    ''' </summary>
    Sub New(ByRef BDados As BancoDeDados, ByRef boAutomacao As AutomacaoBombaBO)
        _BDados = BDados
        _boAutomacaobombaBO = boAutomacao
    End Sub
    Private ReadOnly Property AutomacaoBombaBO() As AutomacaoBombaBO
        Get
            Return _boAutomacaobombaBO
        End Get
    End Property
    ''' <summary>
    ''' Chooses the transport on first use: a non-zero NoPortaAutomacao means serial (3 opens COM3),
    ''' otherwise socket using NoIP and NoPorta. The choice is cached in _noTipoPorta, but the cache
    ''' test compares against the enum's default value, so while the field holds that value the
    ''' choice is worked out again on every read.
    ''' </summary>
    Private ReadOnly Property NoTipoPorta() As BriviLio.Valor.Comum.Enumerador.TipoPortaAutomacao
        Get
            If _noTipoPorta = Nothing Then
                If Me.AutomacaoBombaBO.NoPortaAutomacao <> 0 Then
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.SERIAL
                Else
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.SOCKET
                End If
            End If
            Return _noTipoPorta
        End Get
    End Property
    ''' <summary>
    ''' Banco de dados em uso.
    ''' </summary>
    ''' <value></value>
    ''' <returns>BancoDeDados</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Private _bicoBO As BicoBO
    ''' <summary>
    ''' Created on first call with the same BancoDeDados and reused afterwards; ObterAbastecimento
    ''' uses it to map a nozzle address to its code and tank.
    ''' </summary>
    Public Function BicoBO() As BicoBO
        If _bicoBO Is Nothing Then
            _bicoBO = New BicoBO(BDados)
        End If
        Return _bicoBO
    End Function

    ''' <summary>
    ''' Opens the COM port named from NoPortaAutomacao at 9600 baud, 8 data bits, no parity, one
    ''' stop bit, no handshake, DTR on, and read and write timeouts of 2 seconds. It throws
    ''' ErroGenericoException when no port number is configured, and returns True at once when the
    ''' port is already open, so the senders can call it before every command.
    ''' </summary>
    Private Function AbrirPortaSerial() As Boolean
        ' For a numeric port number, comparing with Nothing is comparing with zero, the same value
        ' NoTipoPorta reads as "use the socket".
        If Me.AutomacaoBombaBO.NoPortaAutomacao = Nothing Then
            Throw New ErroGenericoException("Não existe Porta cadastrada para esta automação")
        End If

        With Me.SerialPort
            If .IsOpen Then Return True

            .PortName = "COM" & Me.AutomacaoBombaBO.NoPortaAutomacao.ToString
            .BaudRate = 9600
            .Parity = Parity.None
            .StopBits = StopBits.One
            .Handshake = Handshake.None

            .StopBits = StopBits.One
            .DataBits = 8
            .DtrEnable = True
            .RtsEnable = False
            .ReadBufferSize = 2024
            .WriteBufferSize = 512
            .WriteTimeout = 2000
            .ReadTimeout = 2000
            .Open()

        End With

        Return True
    End Function
    Private Function FecharPortaSerial() As Boolean
        With Me.SerialPort
            .Close()
        End With

        Return True
    End Function
    ''' <summary>
    ''' Connects to NoIP on NoPorta unless the client is already connected, and throws
    ''' ErroGenericoException when no IP is configured. Connect blocks until the connection is made
    ''' or throws a SocketException, which EnviarComandoSocket passes on to the caller unchanged.
    ''' </summary>
    Private Function ConectarSocket() As Boolean

        If Me.AutomacaoBombaBO.NoIP = String.Empty Then
            Throw New ErroGenericoException("Não existe IP cadastrado para esta automação")
        End If

        With Me.clientSocket

            If .Connected Then
                Return True
            End If

            .Connect(Me.AutomacaoBombaBO.NoIP, Me.AutomacaoBombaBO.NoPorta)

        End With
        Return True
    End Function

    ''' <summary>
    ''' Closes the stream and the client, then installs a new TcpClient so the next AbrirPorta can
    ''' connect again. GetStream throws when the client is not connected, so this needs an open
    ''' connection.
    ''' </summary>
    Private Function DesconectarSocket() As Boolean
        With Me.clientSocket
            .GetStream.Close()
            .Close()
        End With
        Me.clientSocket = New System.Net.Sockets.TcpClient
        Return True
    End Function
    ''' <summary>
    ''' Este método pode ser usado para calcular o CheckSum que compõe o final de qualquer campo retornado da Bomba.
    ''' </summary>
    ''' <param name="str">ture.If o último digito da string de comando não representar o fim da mesma é obrigatório enviar um instante da classe string.</param>
    ''' <param name="NoPosicaoInicial">’ O primeiro digito da string após início ‘(‘.</param>
    ''' <param name="NoTamanho">O N.º de dígitos que se deseja incluir no cálculo do check sum.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalcularCheck(ByRef str As String, ByRef NoPosicaoInicial As Byte, ByRef NoTamanho As Byte) As String
        ' Adds the character codes of NoTamanho characters starting at index NoPosicaoInicial. The
        ' sum is kept in 0 to 255 by subtracting 256 whenever it passes 255, and it is returned as
        ' two uppercase hex digits. Example: "AB" gives 65+66=131, returned as "83"; three "~"
        ' give 126, then 252, then 378−256=122, returned as "7A". Callers pass index 1 when the
        ' text already starts with "(" so the bracket is left out, and index 0 when the bracket is
        ' added afterwards.
        Dim Conta As Integer
        Dim letra As String
        Dim Soma As Integer
        Dim resultado As String = String.Empty

        Soma = 0
        ' For ASCII text a single subtraction per step keeps the sum in range, since the running
        ' sum is at most 255 and each character adds at most 127. A range that runs past the end
        ' of str makes Substring throw.
        For Conta = NoPosicaoInicial To NoPosicaoInicial + NoTamanho - 1
            letra = str.Substring(Conta, 1)

            Soma = Soma + Strings.Asc(letra)
            If Soma > 255 Then
                Soma = Soma - 256
            End If

        Next Conta

        resultado = Hex(Soma)
        ' Hex drops leading zeros, so small sums are padded: 10 becomes "A" and then "0A". This
        ' keeps the checksum two characters wide, as the reply checks that compare it with a
        ' two-character Substring require.
        If Len(resultado) = 1 Then
            resultado = "0" & resultado
        End If

        Return resultado
    End Function
    ''' <summary>
    ''' Este método encaminha o comando do produto para automação por meio da porta serial ou porta socket.
    ''' </summary>
    ''' <param name="DsComando">Comando a ser eviado, o comando ja deve vir com o check sum calculado e formatado.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EnviarComando(ByRef DsComando As String, Optional ByVal AguardarRepostaDaAutomacao As Boolean = True) As String

        ' Routes the command to the serial or socket sender according to NoTipoPorta.
        ' AguardarRepostaDaAutomacao only reaches the socket path; the serial sender always polls
        ' for a reply.
        Try
            If NoTipoPorta = Enumerador.TipoPortaAutomacao.SERIAL Then
                Return EnviarComandoSerial(DsComando)
            Else
                Return EnviarComandoSocket(DsComando, AguardarRepostaDaAutomacao)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Este método encaminha o comando do produto para automação por meio da porta serial.
    ''' </summary>
    ''' <param name="DsComando">Comando a ser eviado, o comando ja deve vir com o check sum calculado e formatado.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EnviarComandoSerial(ByRef DsComando As String) As String
        ' Clears both buffers so leftover bytes from an earlier exchange are not taken as this
        ' reply. It then writes the command with WriteLine, which appends the port's NewLine text,
        ' and polls ReadExisting up to five times with a 500 ms pause after each empty read, about
        ' 2.5 seconds at most. The result is whatever text had arrived at the first non-empty
        ' poll, or empty text when nothing came.
        Dim strDaAutomacao As String = String.Empty
        Try
            If Me.AbrirPorta Then
                Me.SerialPort.DiscardInBuffer()
                Me.SerialPort.DiscardOutBuffer()
                Me.SerialPort.WriteLine(DsComando)

                For i As Integer = 1 To 5
                    strDaAutomacao = Me.SerialPort.ReadExisting()
                    If strDaAutomacao <> String.Empty Then
                        Exit For
                    End If
                    Threading.Thread.Sleep(500)
                Next i
            Else
                Return String.Empty
            End If
        Catch exIO As System.IO.IOException
            ' A port I/O error is turned into FalhaComunicacaoAutomacaoException, with a note that
            ' the unit may be disconnected.
            Throw New FalhaComunicacaoAutomacaoException(exIO.Message & " ou a automação esta desconectada")
        Catch ex As Exception
            Throw ex
        End Try


        Return strDaAutomacao
    End Function
    ''' <summary>
    ''' Este método encaminha o comando do produto para automação por meio da porta socket.
    ''' </summary>
    ''' <param name="DsComando">Comando a ser eviado, o comando ja deve vir com o check sum calculado e formatado.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EnviarComandoSocket(ByRef DsComando As String, Optional ByVal AguardarRepostaDaAutomacao As Boolean = True) As String
        ' Encodes the command as ASCII and writes it with the TIMEOUTSOCKET write timeout. When a
        ' reply is wanted, it makes one Read into a buffer sized from ReceiveBufferSize and
        ' decodes the whole buffer, so unused bytes come back as NUL characters. The last line
        ' keeps only the text up to and including the first ")".
        Dim retorno As String = String.Empty

        Try
            If Me.AbrirPorta Then
                Dim serverStream As NetworkStream = Me.clientSocket.GetStream()
                If (serverStream.CanWrite And serverStream.CanRead) Then
                    ' ASCII encoding turns any non-ASCII character in the command into "?", so
                    ' commands must stay within ASCII to keep their checksum meaningful.
                    Dim outStream As Byte() = System.Text.Encoding.ASCII.GetBytes(DsComando.ToString())
                    serverStream.WriteTimeout = Constante.TIMEOUTSOCKET
                    serverStream.Write(outStream, 0, outStream.Length)
                    If AguardarRepostaDaAutomacao Then
                        ' The buffer is allocated for each reply, and a single Read returns
                        ' whatever bytes are available at that moment.
                        Dim inStream(Me.clientSocket.ReceiveBufferSize) As Byte
                        serverStream.ReadTimeout = Constante.TIMEOUTSOCKET
                        serverStream.Read(inStream, 0, Me.clientSocket.ReceiveBufferSize)
                        retorno = System.Text.Encoding.ASCII.GetString(inStream)
                    End If

                Else
                    If Not serverStream.CanRead Then
                        Throw New Exception("Não é possível enviar dados para este stream na porta sockete")
                    ElseIf Not serverStream.CanWrite Then
                        Throw New Exception("Não é possivel ler dados deste stream na porta sockete")
                    End If
                End If
            Else
                Return String.Empty
            End If
        Catch exio As IO.IOException
            ' On an IOException, which includes read and write timeouts on the stream, the client
            ' is closed and replaced so the next command reconnects from scratch.
            Me.clientSocket.Close()
            Me.clientSocket = New System.Net.Sockets.TcpClient
            Throw New FalhaComunicacaoAutomacaoException(exio.Message & " ou a automação esta desconectada")
        Catch ex As Exception
            Throw ex
        End Try

        ' Equivalent to taking retorno up to and including the first ")": "(M05)" followed by NUL
        ' padding gives "(M05)". When no reply was awaited, or the reply has no ")", IndexOf gives
        ' −1, the length becomes 0 and empty text is returned. Several callers read empty text as
        ' "the unit did not answer".
        Return retorno.Substring(0, retorno.Substring(0, retorno.IndexOf(")") + 1).Length)
    End Function
    ''' <summary>
    ''' Este método verifica se a string retornada da automação possui o contador o obtem.
    ''' </summary>
    ''' <param name="strDaAutomacao">String retornada pela automação</param>
    ''' <returns>Contador ou -1 em caso de erro.</returns>
    ''' <remarks></remarks>
    Private Function ObterContador(ByRef strDaAutomacao As String) As Integer
        ' Reads the four-digit record counter, whose position depends on the reply length. It is
        ' at index 33 for 52-, 74- and 82-character replies and at index 34 for the 75-character
        ' layout, where every field sits one place later. Any other length gives −1, and CInt
        ' throws when those four characters are not numeric.
        Dim retorno As Integer = -1
        If strDaAutomacao.Length = 52 Then
            retorno = CInt(strDaAutomacao.Substring(33, 4))
        ElseIf strDaAutomacao.Length = 74 Then
            retorno = CInt(strDaAutomacao.Substring(33, 4))
        ElseIf strDaAutomacao.Length = 75 Then
            retorno = CInt(strDaAutomacao.Substring(34, 4))
        ElseIf strDaAutomacao.Length = 82 Then
            retorno = CInt(strDaAutomacao.Substring(33, 4))
        End If
        Return retorno
    End Function
    Private Function InterpretarAbastecimento74(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        ' Decodes a 74-character record reply. Layout by index: 0 "(", 1–6 total, 7–12 volume,
        ' 13–16 unit price, 17 price decimal code, 18 total/volume decimal code, 19–22 duration in
        ' hex seconds, 23–24 nozzle address, 25–30 end day, hour and minute, 33–36 record counter,
        ' 37–46 closing meter, 49–64 card identifier, 65–68 identification data position, 69–70
        ' memory status, 71–72 checksum, 73 ")". Both checks run before any field is read, so a
        ' record that fails them produces an exception rather than an object.
        Dim objAbastecimento As New AbastecimentoBO(BDados)

        ' Guards against the three-character no-record reply, which would otherwise fail on the
        ' Substring calls below.
        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If
        ' The status pair at 69–70 must be "00"; any other value makes the method throw, with the
        ' full reply in the message for diagnosis.
        If strDaAutomacao.Substring(69, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (69, 2) ,valor encontrado : " & strDaAutomacao.Substring(69, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If


        ' The checksum covers indexes 1 through 70, everything between "(" and the checksum
        ' itself, including the status pair just checked.
        Dim strComando As String = CalcularCheck(strDaAutomacao, 1, 70)
        If strComando <> strDaAutomacao.Substring(71, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (71,2)  o valor calculado é : " & strComando & " e o valor esperado é : " & strDaAutomacao.Substring(71, 2) & " ,string de retorno : " & strDaAutomacao)
        End If

        Dim VlLitrosTemp As Decimal
        With objAbastecimento
            ' The code at index 18 scales both total and volume: A gives total/100 and volume/100,
            ' E total/100 and volume/1000, F both /1000, 5 both /10, B total/1000 and volume/100.
            ' Example: total digits "004599" with code A give 45.99. With an unknown code VlTotal
            ' is not assigned here and VlLitrosTemp stays 0.
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao
            'posição total D8,D7,D6,D5,D4,D3, algumas vezes o retorno tem o ponto e outras não
            If strDaAutomacao.Substring(18, 1) = "A" Then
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

            'posição preço D13, D12, D11, D10
            If strDaAutomacao.Substring(17, 1) = "3" Then
                ' Index 17 selects the price scale: 3 divides by 1000, 2 by 100 and 1 by 10000.
                ' Example: "4599" with code 3 gives 4.599, and with code 2 gives 45.99. Any other
                ' code leaves VlPreco unassigned here.
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 1000
            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 100
            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 10000
            End If
            'posição volume D14,D13,D12,D11,D10 e  algumas retornam com 1 ponto  e outras não, 
            If strDaAutomacao.Substring(18, 1) = "A" Then
                ' Example: volume digits "001000" give 10.00 litres with code A and 1.000 with
                ' code E.
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 100
            End If
            ' The unit's own volume is kept in QtLitrosAutomacao whatever quantity mode is chosen
            ' below, so it remains available after QtLitros is recalculated.
            .QtLitrosAutomacao = Convert.ToDouble(VlLitrosTemp)

            ' When a volume is present but the total is zero, the total is rebuilt from volume ×
            ' price: 10.00 litres at 4.599 gives 45.99.
            If objAbastecimento.QtLitrosAutomacao > 0 And objAbastecimento.VlTotal = 0 Then
                objAbastecimento.VlTotal = System.Math.Round(VlLitrosTemp * .VlPreco, 2)
            End If

            ' In QuantidadeRecebidaAutomacao mode the volume is kept and the total is recalculated
            ' as round(volume × price, 2). Otherwise the total is kept and litres come from total
            ' ÷ price to five places, with 0 when no price was decoded, so the division never runs
            ' with a zero price.
            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = Convert.ToDouble(VlLitrosTemp)
                .VlTotal = System.Math.Round(VlLitrosTemp * .VlPreco, 2)
            Else
                If .VlPreco > 0 Then
                    .QtLitros = Convert.ToDouble(System.Math.Round((.VlTotal / .VlPreco), 5))
                Else
                    .QtLitros = 0
                End If
            End If


            ' Brings litres into line with total ÷ price whenever they differ by less than one
            ' litre. Example: 10.50 litres at 4.599 make the total 48.29, and QtLitros becomes
            ' 48.29 ÷ 4.599 = 10.50011. A difference of one litre or more leaves the earlier value
            ' in place.
            If .VlPreco > 0 Then
                'não tem como ser maior que 1 decimal de diferença 
                If (Math.Abs(.QtLitros - System.Math.Round((.VlTotal / .VlPreco), 5))) < 1 Then
                    .QtLitros = System.Math.Round((.VlTotal / .VlPreco), 5)
                End If
            End If

            ' A record whose total is still zero after the steps above is flagged with IcBaixado =
            ' 1.
            If .VlTotal = 0 Then
                'se o valor total for zero ao Baixamos este registro 
                .IcBaixado = 1
            End If

            ' The duration is four hex digits: "003C" gives 60 seconds. Val with the "&H" prefix
            ' parses the text as hexadecimal.
            .QtTempoSegundos = CInt(Val("&H" & strDaAutomacao.Substring(19, 4)))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
            ' The counter at 33–36 is the same field ObterContador reads. The closing meter is ten
            ' digits in hundredths: "0000123456" gives 1234.56.
            .NoContador = CInt(Val(strDaAutomacao.Substring(33, 4)))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            ' The end time is taken from the reply only when the six characters holding day, hour
            ' and minute are numeric and not all zero; otherwise the current time is used.
            Dim Icterminou As Boolean = False
            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    Icterminou = True
                End If
            End If

            ' The reply holds only day, hour and minute, so month and year are found by stepping
            ' back from today, at most 365 days, until the day of the month matches. Example: on
            ' the 3rd, a reported day "28" gives the 28th of the previous month at the reported
            ' hour and minute. When no date matches, such as day "32", the loop ends 365 days back
            ' with no time applied.
            If Icterminou Then
                .DtTermino = Now.Date
                For i As Integer = 1 To 365
                    If Global.Microsoft.VisualBasic.DateAndTime.Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(25, 2)) Then
                        .DtTermino = DateTime.Parse(Format(.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00")
                        Exit For
                    End If
                    .DtTermino = .DtTermino.AddDays(-1)
                Next
            Else
                .DtTermino = Now()
            End If
            ' The 16-character identifier of the card read at the pump, followed by the
            ' 4-character position of its identification data.
            .DsIdentificadorCartao = strDaAutomacao.Substring(49, 16)

            .DsPosicaoDosDadosDeIdentificacao = strDaAutomacao.Substring(65, 4)
        End With

        Return objAbastecimento
    End Function
    Private Function InterpretarAbastecimento75(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        ' Same decoding as InterpretarAbastecimento74 with every field one index later: status at
        ' 70–71, checksum at 72–73 over indexes 1–71, total 2–7, volume 8–13, price 14–17, decimal
        ' codes at 18 and 19, duration 20–23, nozzle 24–25, end time 26–31, counter 34–37, closing
        ' meter 38–47, card 50–65 and position 66–69.
        Dim objAbastecimento As New AbastecimentoBO(BDados)

        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If
        If strDaAutomacao.Substring(70, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (70, 2) ,valor encontrado : " & strDaAutomacao.Substring(70, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If

        ' The checksum covers indexes 1 through 71, so it includes the status pair at 70–71.
        Dim strComando As String = CalcularCheck(strDaAutomacao, 1, 71)
        If strComando <> strDaAutomacao.Substring(72, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (72,2)  o valor calculado é : " & strComando & " e o valor esperado é : " & strDaAutomacao.Substring(72, 2) & " ,string de retorno : " & strDaAutomacao)
        End If

        Dim VlLitrosTemp As Decimal
        With objAbastecimento
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao
            'posição total D8,D7,D6,D5,D4,D3, algumas vezes o retorno tem o ponto e outras não
            If strDaAutomacao.Substring(19, 1) = "A" Then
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

            'posição preço D13, D12, D11, D10
            If strDaAutomacao.Substring(18, 1) = "3" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(14, 4)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "2" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(14, 4)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "1" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(14, 4)) / 10000
            End If

            'posição volume D14,D13,D12,D11,D10 e  algumas retornam com 1 ponto  e outras não, 
            If strDaAutomacao.Substring(19, 1) = "A" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 100
            ElseIf strDaAutomacao.Substring(19, 1) = "E" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "F" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 1000
            ElseIf strDaAutomacao.Substring(19, 1) = "5" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 10
            ElseIf strDaAutomacao.Substring(19, 1) = "B" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(8, 6)) / 100
            End If
            .QtLitrosAutomacao = Convert.ToDouble(VlLitrosTemp)

            If objAbastecimento.QtLitrosAutomacao > 0 And objAbastecimento.VlTotal = 0 Then
                objAbastecimento.VlTotal = System.Math.Round(VlLitrosTemp * .VlPreco, 2)
            End If

            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = Convert.ToDouble(VlLitrosTemp)
                .VlTotal = System.Math.Round(VlLitrosTemp * .VlPreco, 2)
            Else
                If .VlPreco > 0 Then
                    .QtLitros = Convert.ToDouble(System.Math.Round((.VlTotal / .VlPreco), 5))
                Else
                    .QtLitros = 0
                End If
            End If

            If .VlPreco > 0 Then
                'não tem como ser maior que 1 decimal de diferença 
                If (Math.Abs(.QtLitros - System.Math.Round((.VlTotal / .VlPreco), 5))) < 1 Then
                    .QtLitros = System.Math.Round((.VlTotal / .VlPreco), 5)
                End If
            End If

            If .VlTotal = 0 Then
                'se o valor total for zero ao Baixamos este registro 
                .IcBaixado = 1
            End If

            .QtTempoSegundos = CInt(Val("&H" & strDaAutomacao.Substring(20, 4)))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(24, 2)
            .NoContador = CInt(Val(strDaAutomacao.Substring(34, 4)))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(38, 10)) / 100

            Dim Icterminou As Boolean = False
            If IsNumeric(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(26, 2) & strDaAutomacao.Substring(28, 2) & strDaAutomacao.Substring(30, 2)) > 0 Then
                    Icterminou = True
                End If
            End If
            If Icterminou Then
                ' The search for the end date starts from Now rather than from midnight; when a
                ' day matches, the time of day is replaced by the reported hour and minute.
                .DtTermino = Now
                For i As Integer = 1 To 365
                    If Global.Microsoft.VisualBasic.DateAndTime.Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(26, 2)) Then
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

        Return objAbastecimento
    End Function
    Private Function InterpretarAbastecimento82(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO
        ' Uses the same data positions as the 74-character record (total at 1, price at 13, codes
        ' at 17–18, duration at 19, nozzle at 23, end time at 25–30, counter at 33, meter at 37,
        ' card at 49, position at 65). Only the status pair moves to 77–78, and the checksum to
        ' 79–80, covering indexes 1–78, with ")" at 81.
        Dim objAbastecimento As New AbastecimentoBO(BDados)

        If strDaAutomacao = "(0)" Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If
        If strDaAutomacao.Substring(77, 2) <> "00" Then
            Throw New System.Exception("Status de integridade de memória de abastecimentos posição (77, 2) ,valor encontrado : " & strDaAutomacao.Substring(77, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If

        ' The checksum spans indexes 1 through 78, which includes the status pair and the fields
        ' between the position data and the status.
        Dim strComando As String = CalcularCheck(strDaAutomacao, 1, 78)
        If strComando <> strDaAutomacao.Substring(79, 2) Then
            Throw New System.Exception("Verifica se o registro e valido (atraves do check sum) posição (79,2)  o valor calculado é : " & strComando & " e o valor esperado é : " & strDaAutomacao.Substring(79, 2) & " ,string de retorno : " & strDaAutomacao)
        End If

        Dim VlLitrosTemp As Decimal
        With objAbastecimento
            .TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao
            'posição total D8,D7,D6,D5,D4,D3, algumas vezes o retorno tem o ponto e outras não
            If strDaAutomacao.Substring(18, 1) = "A" Then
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

            'posição preço D13, D12, D11, D10
            If strDaAutomacao.Substring(17, 1) = "3" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 1000
            ElseIf strDaAutomacao.Substring(17, 1) = "2" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 100
            ElseIf strDaAutomacao.Substring(17, 1) = "1" Then
                .VlPreco = Decimal.Parse(strDaAutomacao.Substring(13, 4)) / 10000
            End If
            'posição volume D14,D13,D12,D11,D10 e  algumas retornam com 1 ponto  e outras não, 
            If strDaAutomacao.Substring(18, 1) = "A" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 100
            ElseIf strDaAutomacao.Substring(18, 1) = "E" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "F" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 1000
            ElseIf strDaAutomacao.Substring(18, 1) = "5" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 10
            ElseIf strDaAutomacao.Substring(18, 1) = "B" Then
                VlLitrosTemp = Decimal.Parse(strDaAutomacao.Substring(7, 6)) / 100
            End If
            .QtLitrosAutomacao = Convert.ToDouble(VlLitrosTemp)

            If objAbastecimento.QtLitrosAutomacao > 0 And objAbastecimento.VlTotal = 0 Then
                objAbastecimento.VlTotal = System.Math.Round(VlLitrosTemp * .VlPreco, 2)
            End If

            If Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao Then
                .QtLitros = Convert.ToDouble(VlLitrosTemp)
                .VlTotal = System.Math.Round(VlLitrosTemp * .VlPreco, 2)
            Else
                If .VlPreco > 0 Then
                    .QtLitros = Convert.ToDouble(System.Math.Round((.VlTotal / .VlPreco), 5))
                Else
                    .QtLitros = 0
                End If
            End If


            If .VlPreco > 0 Then
                'não tem como ser maior que 1 decimal de diferença 
                If (Math.Abs(.QtLitros - System.Math.Round((.VlTotal / .VlPreco), 5))) < 1 Then
                    .QtLitros = System.Math.Round((.VlTotal / .VlPreco), 5)
                End If
            End If

            If .VlTotal = 0 Then
                'se o valor total for zero ao Baixamos este registro 
                .IcBaixado = 1
            End If

            .QtTempoSegundos = CInt(Val("&H" & strDaAutomacao.Substring(19, 4)))
            .DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
            .NoContador = CInt(Val(strDaAutomacao.Substring(33, 4)))
            .NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

            Dim Icterminou As Boolean = False
            If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) Then
                If Long.Parse(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                    Icterminou = True
                End If
            End If
            If Icterminou Then
                ' As in the 75-character version, the search for the end date starts from Now.
                .DtTermino = Now
                For i As Integer = 1 To 365
                    If Global.Microsoft.VisualBasic.DateAndTime.Day(.DtTermino) = Integer.Parse(strDaAutomacao.Substring(25, 2)) Then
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

        Return objAbastecimento
    End Function
    ''' <summary>
    ''' Este método recolher e armazenar um único abastecimento que tenha ocorrido ou ocorra entre o último pedido de abastecimento e a entrega da string ”(0)” da Bomba.
    ''' </summary>
    ''' <param name="strDaAutomacao">String retorna pela automação</param>
    ''' <param name="ResultadoAtualizarStatusBico">Parâmetro de retorno list</param>
    ''' <remarks></remarks>
    Private Sub ConverterStringStatusEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))
        ' Compares each status character at indexes 2–33 of the new "(&S)" reply with the same
        ' position in DsUltimoStatus. For every change it adds four entries carrying the new
        ' character, with addresses i+2, i+66, i+130 and i+194 written as two hex digits. Example:
        ' a change at index 2 yields "04", "44", "84" and "C4", and one at index 33 yields "23",
        ' "63", "A3" and "E3". One status character therefore stands for a group of four addresses
        ' spaced 64 apart.
        Dim vResultadoAtualizarStatusBico As AutomacaoBombaBP.ResultadoAtualizarStatusBico
        For i As Integer = 2 To 33
            If strDaAutomacao.Substring(i, 1) <> DsUltimoStatus.Substring(i, 1) Then
                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(i + 2).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(i + 66).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(i + 130).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(i + 194).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = strDaAutomacao.Substring(i, 1)
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Este método faz o processo de interpretação das strings de retornos da bomba
    ''' </summary>
    ''' <param name="strDaAutomacao">String da Automação no formato original, ‘(n0n1n2n3......nN)’.</param>
    ''' <param name="ResultadoAtualizarStatusBico">Parâmetro de retorno list</param>
    ''' <remarks></remarks>
    Private Sub ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))
        ' Walks the reply to "(&V)" in blocks of eight characters, whose first two are a hex
        ' nozzle address. It marks the other three addresses in that address's group of four
        ' (spaced 64 apart, the grouping used for the status reply) with status "B", without
        ' adding the reported address itself. Example: "05" (5) adds "45", "85" and "C5"; "45"
        ' (69) adds "05", "85" and "C5". Addresses outside 04–23, 44–63, 84–A3 and C4–E3 add
        ' nothing.
        Dim vResultadoAtualizarStatusBico As AutomacaoBombaBP.ResultadoAtualizarStatusBico
        Dim strFlag As String = String.Empty
        Dim strStringDeTrabalho As String

        ' Empty and "(0)" replies carry no blocks, so the list is left as it is.
        If strDaAutomacao = "" Or strDaAutomacao = "(0)" Then
            Exit Sub
        End If

        'Retira os parenteses
        strStringDeTrabalho = strDaAutomacao.Substring(1, Len(strDaAutomacao) - 2)

        Dim q1 As String
        Dim q1Pos As Integer

        ' The text between the brackets must be a multiple of eight characters long; a shorter
        ' final block makes Substring throw.
        For i As Integer = 0 To strStringDeTrabalho.Length - 1 Step 8
            q1 = strStringDeTrabalho.Substring(i, 8).Substring(0, 2)
            q1Pos = CInt(Val("&H" & q1))

            If q1Pos >= 4 And q1Pos <= 35 Then 'Verifica se o bico pertence a brinca
                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos + 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos + 128).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos + 192).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

            ElseIf q1Pos >= 68 And q1Pos <= 99 Then 'Verifica se o bico pertence a brinca1
                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos - 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos + 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos + 64 + 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

            ElseIf q1Pos >= 132 And q1Pos <= 163 Then 'Verifica se o bico pertence a brinca2
                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos - 64 - 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos - 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos + 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

            ElseIf q1Pos >= 196 And q1Pos <= 227 Then 'Verifica se o bico pertence a boxe
                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos - 64 - 64 - 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos - 64 - 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)

                vResultadoAtualizarStatusBico.DeEnderecoLogicoBico = Hex$(q1Pos - 64).ToString.PadLeft(2, "0"c)
                vResultadoAtualizarStatusBico.DeStatus = "B"
                ResultadoAtualizarStatusBico.Add(vResultadoAtualizarStatusBico)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Este método faz duas coisas, primeiro conecta a Bomba, e depois verifica se tem algum problema de conexão com a Bomba. Se não conectou, a função retorna valor nulo (-1).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AbrirPorta() As Boolean Implements IAutomacaoHO.AbrirPorta
        ' Opens the serial port or connects the socket according to NoTipoPorta. Both paths return
        ' True on success and throw on failure, so the shown code never returns False. The senders
        ' call it before every exchange and rely on it returning at once when the port or
        ' connection is already open.
        Dim result As Boolean = False
        If Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.SERIAL Then
            result = Me.AbrirPortaSerial()
        Else
            result = Me.ConectarSocket()
        End If
        Return result
    End Function
    ''' <summary>
    ''' Desconectar
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FecharSocket() As Boolean Implements IAutomacaoHO.FecharSocket
        'Fecha a socket de comunicação, utilizada na funçao de desconectar (comando origem = 2 no form principal)
        Return Me.DesconectarSocket()
    End Function
    ''' <summary>
    ''' Este método ajusta a data e hora de forma a corresponder com o sistema.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AlterarDataEHora() As ResultadoBooleanVO Implements IAutomacaoHO.AlterarDataEHora
        ' Sends "(&H" followed by the computer's day, hour and minute as ddHHmm and a closing
        ' bracket, with no checksum; day 7 at 14:05 gives "(&H071405)". Success is a
        ' four-character reply framed by "(" and ")".
        Dim Comando As String
        Comando = "(" & "&H" & Format(Now, "ddHHmm") & ")"

        Dim retorno As String
        Dim NoTamanhoString As Byte
        Dim IcRepetir As Boolean = False

        retorno = Me.EnviarComando(Comando)

        Dim resultado As New ResultadoBooleanVO

        ' The reply is read once, and the three passes test it with 500 ms pauses between them.
        ' Any other reply leaves IcResultado at the value the new ResultadoBooleanVO starts with.
        For i As Integer = 1 To 3
            NoTamanhoString = CByte(Len(retorno))
            '012345
            '(?H4C5EE)
            If NoTamanhoString = 4 AndAlso retorno.Substring(0, 1) = "(" AndAlso retorno.Substring(3, 1) = ")" Then
                resultado.IcResultado = True
                Exit For
            End If
            Thread.Sleep(500)
        Next

        Return resultado

    End Function
    ''' <summary>
    ''' Este método faz o processo de envio de uma string de mudança de preço e o consequente acerto de preço. Quando o preço é alterado, a função retorna valor nulo (-1). 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AlterarPreco(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AlterarPreco
        ' Prices above 9.999 are refused before anything is sent, because the command carries the
        ' price as four digits in thousandths.
        Dim noPrecoBico As Decimal = Bico.ObterPreco(Me.BDados())
        Dim resultado As New ResultadoBooleanVO

        If Convert.ToDouble(noPrecoBico) > 9.999 Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = " para " & noPrecoBico.ToString & " e não é permitido valor maior que 9,999"
            Return resultado
        End If


        Dim Comando As String
        Dim strDeRetorno As String
        Dim Log As String

        Dim Repeticao As Integer

        ' The command is "(&U", the two-character nozzle address, "00" and price × 1000 as four
        ' digits, followed by the checksum over the ten characters after "(". Example: nozzle "05"
        ' at 4.599 gives "(&U05004599", then the checksum and ")".
        Comando = "(&U" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "00" & Format(noPrecoBico * 1000, "0000")
        Log = "0"
        Comando = Comando & CalcularCheck(Comando, 1, 10) & ")"

        strDeRetorno = Me.EnviarComando(Comando)

        ' A five-character framed reply is either an error code (t timeout, b invalid nozzle, r
        ' response error) or an echo whose characters 2–3 should be the nozzle address, as in
        ' "(U05)". Any other shape of reply only pauses one second per pass.
        For Repeticao = 1 To 3
            If strDeRetorno <> String.Empty Then
                If Len(strDeRetorno) = 5 And strDeRetorno.Substring(0, 1) = "(" And strDeRetorno.Substring(4, 1) = ")" Then
                    If strDeRetorno = "(U?t)" Then
                        resultado.IcResultado = False
                        resultado.DsResultadoErro = " Erro de Timeout da bomba"
                        Exit For
                    ElseIf strDeRetorno = "(U?b)" Then
                        resultado.IcResultado = False
                        resultado.DsResultadoErro = " Erro do código de bico " & Bico.DeEnderecoLogicoBico.Substring(0, 2) & " inválido"
                        Exit For
                    ElseIf strDeRetorno = "(U?r)" Then
                        resultado.IcResultado = False
                        resultado.DsResultadoErro = " Erro de resposta da bomba"
                        Exit For
                    End If


                    ' An echo with the right address is confirmed by reading the price back with
                    ' ConsultarPrecoDoBico and comparing it with the price sent. A failed
                    ' read-back returns −1, which appears as a mismatch.
                    If strDeRetorno.Substring(2, 2) = Bico.DeEnderecoLogicoBico.Substring(0, 2) Then
                        'Só retornaria o preço caso a bomba não seja eletrônica, do contrário retorna nulo
                        Dim noPrecoBicoAtual As Decimal = Me.ConsultarPrecoDoBico(Bico).NoResultado
                        If noPrecoBicoAtual = noPrecoBico Then
                            resultado.IcResultado = True
                        Else
                            resultado.IcResultado = False
                            resultado.DsResultadoErro = " Foi enviado o preço para a bomba " & noPrecoBico.ToString & "'Mais o preço não foi alterado para '" & noPrecoBicoAtual.ToString
                        End If
                    Else
                        resultado.IcResultado = False
                        resultado.DsResultadoErro = " A automação retornou o número lógico " & strDeRetorno.Substring(2, 2) & " e o endereço lógico do sistema é " & Bico.DeEnderecoLogicoBico.Substring(0, 2)
                    End If
                    Exit For
                End If
            Else
                ' An empty reply ends the attempt without setting IcResultado, so the result keeps
                ' the value it started with.
                Log = " 0; A automação não retornou nenhuma resposta para a mudança do preço " & noPrecoBico.ToString
                Exit For
            End If
            Thread.Sleep(1000)
        Next Repeticao

        Return resultado

    End Function
    ''' <summary>
    ''' Solicita o status da bomba
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterStatus(ByRef BDados As BancoDeDados) As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) Implements IAutomacaoHO.ObterStatus
        'Método usado no form principal (comando de origem = 3)

        Dim Comando As String = "(&S)"
        ' Sends "(&S)" and returns Nothing when the first 48 characters match the previous reply,
        ' meaning no nozzle changed. Otherwise it decodes a 51-character framed reply into
        ' per-address changes, then sends "(&V)" and adds "B" entries for the group siblings of
        ' each reported address. Finally it stores the new reply in DsUltimoStatus. The store must
        ' come after decoding, because ConverterStringStatusEmObjeto compares against the old
        ' value.
        Dim strDaAutomacaoStatus As String = String.Empty
        Dim strDaAutomacaoCorrecaoStatus As String
        Dim ComandoDesemulado As String = String.Empty
        strDaAutomacaoStatus = Me.EnviarComando(Comando)

        ' The reply must be at least 48 characters long; a shorter or empty reply makes Substring
        ' throw here.
        If (Me.DsUltimoStatus.Substring(0, 48) = strDaAutomacaoStatus.Substring(0, 48)) Then
            Return Nothing
        End If

        Dim listaAutomacao As New List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)
        Dim Conta As Integer
        ' The reply is not requested again inside this loop; only a 51-character reply framed by
        ' "(" and ")" is decoded, and any other reply adds nothing to the list.
        For Conta = 1 To 5
            If strDaAutomacaoStatus.Length = 51 And strDaAutomacaoStatus.Substring(0, 1) = "(" And strDaAutomacaoStatus.Substring(50, 1) = ")" Then
                ConverterStringStatusEmObjeto(strDaAutomacaoStatus, listaAutomacao)
                Exit For
            End If
            Thread.Sleep(100)
        Next Conta

        Comando = "(&V)"
        ' The "(&V)" reply is decoded only when it is not "(0)" and is framed by brackets; its
        ' entries are appended to the same list as the status changes.
        strDaAutomacaoCorrecaoStatus = Me.EnviarComando(Comando)
        For Conta = 1 To 5
            If strDaAutomacaoCorrecaoStatus <> "(0)" Then
                If Len(strDaAutomacaoCorrecaoStatus) > 0 AndAlso strDaAutomacaoCorrecaoStatus.Substring(0, 1) = "(" AndAlso strDaAutomacaoCorrecaoStatus.Substring(Len(strDaAutomacaoCorrecaoStatus) - 1, 1) = ")" Then
                    ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(strDaAutomacaoCorrecaoStatus, listaAutomacao)
                    Exit For
                End If
            End If
            Thread.Sleep(100)
        Next
        Me.DsUltimoStatus = strDaAutomacaoStatus

        Return listaAutomacao

    End Function
    ''' <summary>
    ''' Este método faz duas coisas, primeiro faz o envio da string de liberação, e depois verifica se houve problema durante a liberação da bomba. 
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        ' The command is "&M", the address and "A", with the checksum over all five characters,
        ' then wrapped in brackets: "(&M05A" plus checksum and ")". A five-character framed reply
        ' counts as success; otherwise the result carries "Erro ao autorizar o abastecimento"
        ' after the pauses.
        Dim Comando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "A"
        Dim strDeRetorno As String
        Dim insereSomenteLog As Boolean = False

        strDeRetorno = Me.EnviarComando("(" & Comando & CalcularCheck(Comando, 0, 5) & ")")

        Dim resultado As New ResultadoBooleanVO

        For i As Integer = 1 To 3
            If Len(strDeRetorno) = 5 AndAlso strDeRetorno.Substring(0, 1) = "(" AndAlso strDeRetorno.Substring(4, 1) = ")" Then
                resultado.IcResultado = True
                Exit For
            End If
            resultado.IcResultado = False
            resultado.DsResultadoErro = "Erro ao autorizar o abastecimento"
            Thread.Sleep(500)
        Next
        Return resultado


    End Function
    ''' <summary>
    ''' Autorizar Abastecimento Porcentagem
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <param name="VlAbastecimento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO, ByVal VlAbastecimento As Decimal) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento
        'Evita que a pessoa que não foi autorizada retire combustível gratis mesmo assim
        'Implementação do abastecimento limite
        'O que acontecia e a pessoa abasteci e saia sem registro -  não autorizado
        Dim Comando As String = "&P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & Format(Math.Round(VlAbastecimento * 100, 0), "000000")
        ' The command is "&P", the address and the amount in cents as six digits (123.45 becomes
        ' "012345"), with the checksum over those ten characters. Amounts up to 9999.99 fit the
        ' six digits. Success requires exactly "(P" plus the address plus ")", as in "(P05)".
        Dim strDeRetorno As String
        Dim insereSomenteLog As Boolean = False

        strDeRetorno = Me.EnviarComando("(" & Comando & CalcularCheck(Comando, 0, 10) & ")")

        Dim resultado As New ResultadoBooleanVO

        For i As Integer = 1 To 3
            If strDeRetorno = "(P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & ")" Then
                resultado.IcResultado = True
                Exit For
            End If
            resultado.IcResultado = False
            resultado.DsResultadoErro = "Erro ao autorizar o abastecimento"
            Thread.Sleep(500)
        Next
        Return resultado
    End Function
    ''' <summary>
    ''' Este método faz duas coisas, primeiro faz o envio da string de Bloqueio, e depois verifica se houve problema durante o Bloqueio da bomba.
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BloquearBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.BloquearBico

        ' Disables the identification sensor before blocking and ignores that call's result; the
        ' block itself is mode "B".
        Me.DesabilitaSensorDeIdentificacao(Bico)

        Dim Comando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "B"
        Dim strDeRetorno As String

        Dim resultado As New ResultadoBooleanVO
        strDeRetorno = Me.EnviarComando("(" & Comando & CalcularCheck(Comando, 0, 5) & ")")

        ' Codes ?t, ?b, ?m and ?r in a five-character framed reply map to timeout, invalid nozzle,
        ' invalid mode character and response error. Any other framed reply is success, and an
        ' unframed reply is reported with the text received. This method makes a single check with
        ' no pauses.
        If Len(strDeRetorno) = 5 AndAlso strDeRetorno.Substring(0, 1) = "(" AndAlso strDeRetorno.Substring(4, 1) = ")" Then
            If strDeRetorno = "(M?t)" Then
                resultado.IcResultado = False
                resultado.DsResultadoErro = " Timeout da bomba"

            ElseIf strDeRetorno = "(M?b)" Then
                resultado.IcResultado = False
                resultado.DsResultadoErro = " Código de bico inválido"
            ElseIf strDeRetorno = "(M?m)" Then
                resultado.IcResultado = False
                resultado.DsResultadoErro = " Caractere de modo inválido"
            ElseIf strDeRetorno = "(M?r)" Then
                resultado.IcResultado = False
                resultado.DsResultadoErro = " Erro de resposta da bomba"
            Else
                resultado.IcResultado = True
            End If
        Else
            resultado.IcResultado = False
            resultado.DsResultadoErro = "Não foi possivel bloquear o bico a messagem de retorno é :" & strDeRetorno.ToString()
        End If

        Return resultado

    End Function
    ''' <summary>
    ''' Este método faz duas coisas, primeiro faz o envio da string de parada, e depois verifica se houve problema durante a parada da bomba.
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PararBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.PararBico

        ' Stop command, mode "S". It uses the same error codes as BloquearBico; an unframed reply
        ' ends, after the pauses, with " Erro ao parar o bico".
        Dim Comando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "S"
        Dim strDeRetorno As String
        Dim insereSomenteLog As Boolean = False

        strDeRetorno = Me.EnviarComando("(" & Comando & CalcularCheck(Comando, 0, 5) & ")")

        Dim resultado As New ResultadoBooleanVO
        For i As Integer = 1 To 3
            If Len(strDeRetorno) = 5 AndAlso strDeRetorno.Substring(0, 1) = "(" AndAlso strDeRetorno.Substring(4, 1) = ")" Then
                If strDeRetorno = "(M?t)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf strDeRetorno = "(M?b)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?m)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?r)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                End If
                resultado.IcResultado = True
                Exit For
            End If
            resultado.IcResultado = False
            resultado.DsResultadoErro = " Erro ao parar o bico"
            Thread.Sleep(500)
        Next
        Return resultado

    End Function
    ''' <summary>
    ''' Este método faz duas coisas, primeiro faz o envio da string de liberação, e depois verifica se houve problema durante a liberação da bomba.
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LiberarBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.LiberarBico

        ' Enables the identification sensor before releasing with mode "L", the reverse of
        ' BloquearBico, which disables it before blocking. The sensor call's result is ignored.
        Me.HabilitaSensorDeIdentificao(Bico)

        Dim Comando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "L"
        Dim strDeRetorno As String
        Dim insereSomenteLog As Boolean = False

        strDeRetorno = Me.EnviarComando("(" & Comando & CalcularCheck(Comando, 0, 5) & ")")

        Dim resultado As New ResultadoBooleanVO

        For i As Integer = 1 To 3
            ' Mid uses 1-based positions, so Mid(…,1,1) and Mid(…,5,1) are the same characters
            ' Substring(0,1) and Substring(4,1) read elsewhere. Mid returns empty text instead of
            ' throwing on short replies, so the non-short-circuit And does not fail on them.
            If Len(strDeRetorno) = 5 And Mid(strDeRetorno, 1, 1) = "(" And Mid(strDeRetorno, 5, 1) = ")" Then
                If strDeRetorno = "(M?t)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf strDeRetorno = "(M?b)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?m)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?r)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                End If
                resultado.IcResultado = True
                Exit For
            End If
            resultado.IcResultado = False
            resultado.DsResultadoErro = " Erro ao liberar o bico"
            Thread.Sleep(500)
        Next
        Return resultado

    End Function
    ''' <summary>
    ''' Habilita Sensor de Identificação
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HabilitaSensorDeIdentificao(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.HabilitaSensorDeIdentificao
        Dim resultado As New ResultadoBooleanVO
        ' Mode "H" turns the identification sensor on; the reply handling matches LiberarBico.
        Dim Comando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "H"
        Dim strDeRetorno As String
        Dim insereSomenteLog As Boolean = False

        strDeRetorno = Me.EnviarComando("(" & Comando & CalcularCheck(Comando, 0, 5) & ")")
        For i As Integer = 1 To 3
            If Len(strDeRetorno) = 5 And Mid(strDeRetorno, 1, 1) = "(" And Mid(strDeRetorno, 5, 1) = ")" Then
                If strDeRetorno = "(M?t)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf strDeRetorno = "(M?b)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?m)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?r)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                End If
                resultado.IcResultado = True
                Exit For
            End If
            resultado.IcResultado = False
            resultado.DsResultadoErro = " Erro ao habilitar sensor de identifição"
            Thread.Sleep(500)
        Next
        Return resultado
    End Function
    ''' <summary>
    ''' Desabilita Sensor de Identificação
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DesabilitaSensorDeIdentificacao(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.DesabilitaSensorDeIdentificacao
        'Explicação
        'De modo que o uso dos cartões possam ser usados  e rastremos os frentistas que usaram cartões extraviados é que
        'que esta opção foi implantada porque o registro do idetificador sempre será cadastrado
        'através deste comando desativado.

        '"?M" & Bico & "I" - Desativa Sensor de Identificação (EVITE A ATIVAÇÃO NO CAMPO)
        Dim resultado As New ResultadoBooleanVO
        ' Mode "I" with only a nozzle address turns the sensor off; the blacklist removal uses the
        ' same letter, but after address "99" and followed by a card.
        Dim Comando As String = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "I"
        Dim strDeRetorno As String
        Dim insereSomenteLog As Boolean = False

        strDeRetorno = Me.EnviarComando("(" & Comando & CalcularCheck(Comando, 0, 5) & ")")

        For i As Integer = 1 To 3
            If Len(strDeRetorno) = 5 And Mid(strDeRetorno, 1, 1) = "(" And Mid(strDeRetorno, 5, 1) = ")" Then
                If strDeRetorno = "(M?t)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Timeout da bomba"
                    Exit For
                ElseIf strDeRetorno = "(M?b)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Código de bico inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?m)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Caractere de modo inválido"
                    Exit For
                ElseIf strDeRetorno = "(M?r)" Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For
                End If
                resultado.IcResultado = True
                Exit For
            End If
            resultado.IcResultado = False
            resultado.DsResultadoErro = " Erro ao desabilitar sensor de identificação"
            Thread.Sleep(500)
        Next
        Return resultado
    End Function
    ''' <summary>
    ''' Excluir Identificador De Frentista
    ''' </summary>
    ''' <param name="CartaoRFId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExcluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDeFrentista
        Dim Comando As String
        Dim strDeRetorno As String
        Dim Tamanho As Long
        Dim resultado As New ResultadoBooleanVO

        'RESPOSTAS
        'Excluido     (?F001FA00000000000000000000000000FE04)    


        If Not Len(CartaoRFId.DsIdentificadorCartao) = 16 Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = "Erro na inclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres"
            Return resultado
        End If

        ' The fixed-width command is "?F", "0F", "A", the 16-character card, "00", the register
        ' position as six digits (145 becomes "000145") and eight zeros: 37 characters. The
        ' checksum covers all 37, and the brackets are added last.
        Comando = ""
        Comando = Comando & "?F" '2   
        Comando = Comando & "0F" '2
        Comando = Comando & "A" '1
        Comando = Comando & CartaoRFId.DsIdentificadorCartao  '16
        Comando = Comando & "00" '2
        Comando = Comando & CartaoRFId.NoPosicaoRegistro.ToString.PadLeft(6, "0"c) '6 tem que ter 6 digitos  000145
        Comando = Comando & "00000000" ' 8
        Comando = Comando & CalcularCheck(Comando, 0, 37)
        Comando = "(" & Comando & ")"

        strDeRetorno = Me.EnviarComando(Comando)

        For i As Integer = 1 To 3
            Tamanho = Len(strDeRetorno)
            ' Only a 52-character framed reply is accepted. Zero in digits 3–8 means the unit did
            ' not delete the card, and a non-zero card at 15–30 means that position still holds a
            ' card, shown in the message. Otherwise the deletion succeeded.
            If Tamanho = 52 AndAlso strDeRetorno.Substring(0, 1) = "(" AndAlso strDeRetorno.Substring(51, 1) = ")" Then
                If Val(strDeRetorno.Substring(3, 6)) = 0 Then
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = "Erro na exclusao do cartao, verifique se o cartão  " & CartaoRFId.DsIdentificadorCartao & " está gravado na posição  " & CartaoRFId.NoPosicaoRegistro
                    Exit For
                ElseIf strDeRetorno.Substring(15, 16) <> "0000000000000000" Then
                    'Como no delphi 
                    resultado.IcResultado = False
                    resultado.DsResultadoErro = "Erro na exclusao do cartao, na posição  " & CartaoRFId.NoPosicaoRegistro & " está gravado o cartao  " & strDeRetorno.Substring(15, 16) & " "
                    Exit For
                End If
                resultado.IcResultado = True
                Exit For
            End If
            Thread.Sleep(500)
        Next

        Return resultado

    End Function
    ''' <summary>
    ''' Este método faz o fechamento da porta da automação, seja socket ou COM.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FecharPorta() As Boolean Implements IAutomacaoHO.FecharPorta
        ' Closes whichever transport NoTipoPorta selects; the socket path needs an open
        ' connection, because DesconectarSocket calls GetStream.
        Dim result As Boolean = False
        If Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.SERIAL Then
            result = Me.FecharPortaSerial
        Else
            result = Me.DesconectarSocket
        End If

        Return result
    End Function
    ''' <summary>
    ''' Este método inclui um identificador de frentista na automação, de forma a permitir as 3 forma de acesso.
    ''' </summary>
    ''' <param name="CartaoRFId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IncluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As ResultadoIntegerVO Implements IAutomacaoHO.IncluirIdentificadorDeFrentista

        Dim Comando As String
        Dim strDeRetorno As String
        Dim Tamanho As Long
        Dim strPosicaoGravada As String = String.Empty
        Dim resultado As New ResultadoIntegerVO
        'da para inserir 1023 cartões na B0

        'RESPOSTAS
        'Sem trilha    (?F00G456000000000000000000000000000000008C)
        'Com trilha    (?F01G030030000000000000000000003000100026)
        'Excluido     (?F001FA00000000000000000000000000FE04)    
        '//Com trilha operador de caixa
        '//Trilha no formato: 123.456.789-12=7012098765432=AB90
        'Com trilha operador de caixa   (?F00G45600001420000000000000000000000002E)
        'Apagar todos  (?F00L0000000000000000000000010000000032) 

        'Lista negra comandos
        '(&M99bNSEI - LIBERAR
        '(&M99IDADOS DO CARTÃO DE 16 BYTES A EXCLUIR DA LISTA NEGRA) - EXCLUIR

        'automação fica apagando o cartão da posição que foi gravado
        'verifica qual posição está o cartão que está num determinada posição
        'Se já existir no banco não insere novamente

        If Not Len(CartaoRFId.DsIdentificadorCartao) = 16 Then
            resultado.NoResultado = -1
            resultado.DsResultadoErro = "Erro na inclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres"
            Return resultado
        End If

        ' The command is "?F", "27", "G", the 16-character card and sixteen zeros: 37 characters,
        ' followed by the checksum over all of them. The card must be exactly 16 characters long,
        ' or the method returns −1 without sending anything.
        Comando = ""
        Comando = Comando & "?F" '2   
        Comando = Comando & "27" '2
        Comando = Comando & "G" '1
        Comando = Comando & CartaoRFId.DsIdentificadorCartao  '16
        Comando = Comando & "0000" '4
        Comando = Comando & "0000" '4
        Comando = Comando & "0000" '4
        Comando = Comando & "0000" '4
        Comando = Comando & CalcularCheck(Comando, 0, 37) '2
        Comando = "(" & Comando & ")"

        ' Every inclusion waits three seconds before sending, so loading 20 cards one after
        ' another takes at least 60 seconds.
        Thread.Sleep(3000)
        strDeRetorno = Me.EnviarComando(Comando)

        For i As Integer = 1 To 3
            Tamanho = Len(strDeRetorno)
            If Tamanho = 0 Then
                resultado.NoResultado = -1
                resultado.DsResultadoErro = "o cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & Comando & " -> retorno: " & strDeRetorno
            End If
            ' A 52-character framed reply carries, at 3–8, the position where the unit stored the
            ' card, returned in NoResultado. CInt throws when those six characters are not
            ' numeric.
            If Tamanho = 52 AndAlso strDeRetorno.Substring(0, 1) = "(" AndAlso strDeRetorno.Substring(51, 1) = ")" Then
                resultado.NoResultado = CInt(strDeRetorno.Substring(3, 6))
                Return resultado
            End If
            Thread.Sleep(500)
        Next
        ' Reaching this point means no reply was accepted. strPosicaoGravada is still empty, so
        ' NoResultado becomes −1, with the command and the last reply in the message.
        If strPosicaoGravada.Length = 0 Then
            resultado.NoResultado = -1
            resultado.DsResultadoErro = "O cadastro do cartao de identificaçao nao pode ser incluído, a automaçao nao responde, comando: " & Comando & " -> retorno: " & strDeRetorno
        End If

        Return resultado
    End Function

    Friend Function IncluirIdentificadorNaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.IncluirIdentificadorNaListaNegra
        ' Unlike the frentista card methods, a card of the wrong length throws
        ' ExceptionExclusaoCartaoAutomacao here instead of returning a failed result.
        If Not Len(CartaoRfIdBO.DsIdentificadorCartao) = 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If

        ' The command is "&M", the fixed register "99", "b" and the 16-character card: 21
        ' characters, with the checksum over all 21, then brackets.
        Dim Comando As String = ""
        Comando = Comando & "&M" '2   
        Comando = Comando & "99" '2 //número lógico do registro, nao são utilizados
        Comando = Comando & "b" '1
        Comando = Comando & CartaoRfIdBO.DsIdentificadorCartao  '16
        Comando = Comando & CalcularCheck(Comando, 0, 21) '2
        Comando = "(" & Comando & ")"

        ' "(M99)" means success, "(M?f)" means the list is full, and empty text means no answer.
        ' Any other reply returns the result with IcResultado unset.
        Dim strDeRetorno As String = Me.EnviarComando(Comando)
        Dim resultado As New ResultadoBooleanVO
        'O comandos equivalentes são:
        '?Mbdados do cartão de 16 bytes de não utiliza.(Bloqueiar o cartão / registro de identificador do usuário.

        If strDeRetorno = String.Empty Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return resultado
        ElseIf strDeRetorno = "(M?f)" Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return resultado
        ElseIf strDeRetorno = "(M99)" Then
            resultado.IcResultado = True
        End If
        Return resultado


    End Function

    Friend Function ExcluirIdentificadorDaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDaListaNegra
        If Not Len(CartaoRfIdBO.DsIdentificadorCartao) = 16 Then
            Throw New ExceptionExclusaoCartaoAutomacao("Erro na exclusão do cartão de identificação, a número do cartão informado não possui 16 caracteres")
        End If

        ' Same layout and reply handling as IncluirIdentificadorNaListaNegra with mode "I", which
        ' removes the card from the list; the messages are shared with the inclusion.
        Dim Comando As String = ""
        Comando = Comando & "&M" '2   
        Comando = Comando & "99" '2 //número lógico do registro, nao são utilizados
        Comando = Comando & "I" '1
        Comando = Comando & CartaoRfIdBO.DsIdentificadorCartao  '16
        Comando = Comando & CalcularCheck(Comando, 0, 21) '2
        Comando = "(" & Comando & ")"

        Dim resultado As New ResultadoBooleanVO
        Dim strDeRetorno As String = Me.EnviarComando(Comando)

        If strDeRetorno = String.Empty Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return resultado
        ElseIf strDeRetorno = "(M?f)" Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return resultado
        ElseIf strDeRetorno = "(M99)" Then
            resultado.IcResultado = True
        End If
        Return resultado

    End Function

    Friend Function LimparListaNegra() As ResultadoBooleanVO Implements IAutomacaoHO.LimparListaNegra
        ' The command is "&M99c" with the checksum over its five characters and no card data; the
        ' replies are read as in the other blacklist commands.
        Dim Comando As String = ""
        Comando = Comando & "&M" '2   
        Comando = Comando & "99" '2 //número lógico do registro, nao são utilizados
        Comando = Comando & "c" '1
        Comando = Comando & CalcularCheck(Comando, 0, 5) '2
        Comando = "(" & Comando & ")"

        Dim resultado As New ResultadoBooleanVO
        Dim strDeRetorno As String = Me.EnviarComando(Comando)

        If strDeRetorno = String.Empty Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = "O cartao nao pode ser incluido na lista negra, a automaçao nao responde"
            Return resultado
        ElseIf strDeRetorno = "(M?f)" Then
            resultado.IcResultado = False
            resultado.DsResultadoErro = "Erro quando é mandado bloqueio e a lista está cheia"
            Return resultado
        ElseIf strDeRetorno = "(M99)" Then
            resultado.IcResultado = True
        End If
        Return resultado
    End Function
    ''' <summary>
    ''' Este método faz o processo de incremento do contador da automação.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IncrementarContadorNaAutomacao() As ResultadoIntegerVO Implements IAutomacaoHO.IncrementarContadorNaAutomacao
        Dim retorno As String
        ' Sends "(&I)" without waiting for a reply: the socket sender then returns empty text,
        ' while the serial sender still polls. NoResultado is always 1, whatever the unit does.
        Dim Comando As String = "(&I)"
        retorno = String.Empty


        Dim Quantidade As New ResultadoIntegerVO
        retorno = Me.EnviarComando(Comando, False)
        Quantidade.NoResultado = 1

        Return Quantidade
    End Function
    ''' <summary>
    ''' Essa Função parecer me inoperante para a automacao utilizada.
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LerEncerrante(ByVal Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.LerEncerrante
        ' The command is "(&T", the whole DeEnderecoLogicoBico and "L", with the checksum over the
        ' five characters after "(", so a two-character address is assumed. The reply has 16
        ' characters with brackets at 0 and 15, a checksum at 13–14 over 1–12, and meter digits at
        ' 5–12 in hundredths. Example: "00123456" gives 1234.56, which is also written to
        ' Bico.NoUltEncerrante.
        Dim Comando As String = "(&T" & Bico.DeEnderecoLogicoBico & "L"
        Dim strDeRetorno As String

        Dim Conta As Integer

        Comando += CalcularCheck(Comando, 1, 5) & ")"
        strDeRetorno = Me.EnviarComando(Comando)

        ' The reply is not requested again inside this loop; the length, bracket and checksum
        ' tests below decide the result.
        If Len(strDeRetorno) = 16 Then
            For Conta = 1 To 10
                If Len(strDeRetorno) = 16 And strDeRetorno.Substring(0, 1) = "(" And strDeRetorno.Substring(15, 1) = ")" Then
                    Exit For
                End If
                Thread.Sleep(100)
            Next
        End If

        Dim Resultado As New ResultadoDecimalVO

        ' Error replies: ?b invalid nozzle code, ?m invalid mode character, ?t timeout, ?r no
        ' response. Each returns −1 with a message, as do an unframed reply and a checksum
        ' mismatch.
        If strDeRetorno = "(T?b)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do encerrante 'Código do Bico'"
            Return Resultado
        ElseIf strDeRetorno = "(T?m)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do encerrante 'Caractere Modo'"
            Return Resultado
        ElseIf strDeRetorno = "(T?t)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do encerrante 'TimeOut'"
            Return Resultado
        ElseIf strDeRetorno = "(T?r)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do encerrante 'Não Houve Resposta'"
            Return Resultado
        ElseIf Not Len(strDeRetorno) = 16 OrElse Not strDeRetorno.Substring(0, 1) = "(" OrElse Not strDeRetorno.Substring(15, 1) = ")" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do encerrante"
            Return Resultado
        End If

        If Not CalcularCheck(strDeRetorno, 1, 12) = strDeRetorno.Substring(13, 2) Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro no calculo do 'Check Sum'"
            Return Resultado
        End If
        'Obting the meter value and converting it to a decimal, dividing it by 100 because the meter value is sent without any point in it
        Resultado.NoResultado = CDec(strDeRetorno.Substring(5, 8)) / 100
        Bico.NoUltEncerrante = Resultado.NoResultado
        Return Resultado

    End Function
    ''' <summary>
    ''' Esta função consulta na automação o preço atual do bico.
    ''' </summary>
    ''' <param name="Bico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConsultarPrecoDoBico(ByVal Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.ConsultarPrecoDoBico
        ' The command is "(&T", the address and "U", with the checksum over the five characters
        ' after "("; the reply layout is the same as in LerEncerrante. The price is four digits at
        ' 9–12 in thousandths: "4599" gives 4.599. AlterarPreco relies on this read-back to
        ' confirm a price change.
        Dim Comando As String = "(&T" & Bico.DeEnderecoLogicoBico & "U"
        Dim strDeRetorno As String
        Dim Preco As Decimal = 0
        Dim Conta As Integer


        Comando += CalcularCheck(Comando, 1, 5) & ")"
        strDeRetorno = Me.EnviarComando(Comando)

        If Len(strDeRetorno) = 16 Then
            For Conta = 1 To 10
                If Len(strDeRetorno) = 16 And strDeRetorno.Substring(0, 1) = "(" And strDeRetorno.Substring(15, 1) = ")" Then
                    Exit For
                End If
                Thread.Sleep(100)
            Next
        End If

        Dim Resultado As New ResultadoDecimalVO

        If strDeRetorno = "(T?b)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do preço 'Código do Bico'"

            Return Resultado
        ElseIf strDeRetorno = "(T?m)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do preço 'Caractere Modo"
            Return Resultado
        ElseIf strDeRetorno = "(T?t)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do preço 'TimeOut'"
            Return Resultado
        ElseIf strDeRetorno = "(T?r)" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do preço 'Não Houve Resposta'"
            Return Resultado
        ElseIf Not Len(strDeRetorno) = 16 OrElse Not strDeRetorno.Substring(0, 1) = "(" OrElse Not strDeRetorno.Substring(15, 1) = ")" Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro na leitura do preço do bico"
            Return Resultado
        End If

        ' The checksum covers indexes 1–12, the data between "(" and the checksum itself.
        If Not CalcularCheck(strDeRetorno, 1, 12) = strDeRetorno.Substring(13, 2) Then
            Resultado.NoResultado = -1
            Resultado.DsResultadoErro = "Erro no calculo do 'Check Sum'"
            Return Resultado
        End If

        'Obtendo o valor do preço
        Resultado.NoResultado = CDec(strDeRetorno.Substring(9, 4)) / 1000

        Return Resultado

    End Function
    ''' <summary>
    ''' Limpa o cadastro de todos os identificadores de frentistas.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LimparTodosIdentificadoresDeFrentista() As ResultadoBooleanVO Implements IAutomacaoHO.LimparTodosIdentificadoresDeFrentista
        ' Fixed command, sent without waiting for a reply; the result always reports True.
        Dim Comando As String = "(?F00L0000000000000000000000010000000032)"
        Dim retorno As String

        retorno = Me.EnviarComando(Comando, False)

        Dim resultado As New ResultadoBooleanVO
        resultado.IcResultado = True

        Return resultado

    End Function
    ''' <summary>
    ''' Encaminha o comando que solicita um registro de abastecimento e faz o processo de interpretação das strings de retornos da bomba. Processo de interpretação das strings de retornos da bomba. Controle do contador dos abastecimentos, caso não seja o abastecimento esperado. Recolhimento e armazenamento de um único abastecimento que tenha ocorrido ou ocorra entre o último pedido de abastecimento e a entrega da string ”(0)” da Bomba.
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="UsuarioVO"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ObterAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal UsuarioVO As UsuarioVO) As AbastecimentoBO Implements IAutomacaoHO.ObterAbastecimento
        ' Asks for the next record with "(&A67)" and expects its counter to be the stored
        ' NoContadorAutomacaoBombas + 1. "(0)" means no record and returns Nothing, while empty
        ' text throws. When the counters differ, the record is requested again by the expected
        ' number. The reply is decoded by its length and then completed with the nozzle code, tank
        ' and request type.
        Dim comando As String = "(&A67)"
        Dim strDaAutomacao As String = String.Empty
        Dim contadorApi As Integer
        Dim contadorAutomacao As Long

        ' Example: a stored counter of 41 means the next record should be 42; a stored 9999 gives
        ' 10000, which is reset to 0 below.
        contadorApi = Me.AutomacaoBombaBO().NoContadorAutomacaoBombas + 1

        strDaAutomacao = Me.EnviarComando(comando)

        If strDaAutomacao = "(0)" Then
            Return Nothing
        ElseIf strDaAutomacao = String.Empty Then
            Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")
        ElseIf strDaAutomacao = "(AFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF013A)" Then
            ' For this fixed reply the loop asks AutomacaoBombaBO to advance the counter and
            ' resends the request once per second until the reply differs; there is no attempt
            ' limit.
            Do
                Me.AutomacaoBombaBO()._incrementarContadorNaAutomacao()
                Thread.Sleep(1000)
                strDaAutomacao = Me.EnviarComando(comando)
                If strDaAutomacao <> "(AFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF013A)" Then
                    Exit Do
                End If
            Loop
        End If

        Dim FornecerStringDeComandoParaLerArrecadacao_atualizarContador As Boolean = False
        contadorAutomacao = Me.ObterContador(strDaAutomacao)
        ' The counter has four digits, so 10000 wraps to 0.
        If contadorApi = 10000 Then
            contadorApi = 0
        End If
        ' Replies shorter than 74 characters, including the 52-character layout that ObterContador
        ' also reads, are not records and throw.
        If strDaAutomacao.Length < 74 Then
            Throw New FalhaComunicacaoAutomacaoException("O tamanho da string de resposta da Automação esta menor que 74 caracteres")
        End If


        ' On a mismatch the record is requested by number: "(&LR", the expected counter as four
        ' digits, and the checksum over the seven characters after "(". Example: expecting 42
        ' while the unit reports 45 sends "(&LR0042" plus checksum and ")". The flag set here
        ' marks the record as fetched by number.
        If contadorAutomacao - contadorApi <> 0 Then
            strDaAutomacao = String.Empty
            comando = String.Empty
            FornecerStringDeComandoParaLerArrecadacao_atualizarContador = True
            comando += "(&LR" & Format(contadorApi, "0000")
            comando += CalcularCheck(comando, 1, 7)
            comando += ")"
            strDaAutomacao = Me.EnviarComando(comando)
            If strDaAutomacao = String.Empty Then
                Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")
            End If

            ' These two fixed replies to the numbered request end the call with Nothing instead of
            ' being decoded.
            If strDaAutomacao = "(FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF01F9)" Then
                Return Nothing
            ElseIf strDaAutomacao = "(FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF0129)" Then
                Return Nothing
            End If
        End If

        Dim boBico As New BicoBP(BDados, UsuarioVO)

        Dim objAbastecimento As AbastecimentoBO = Nothing
        ' Dispatches on the length and bracketing of the reply; any other shape throws with the
        ' reply text and its length.
        If strDaAutomacao.Length = 74 And strDaAutomacao.Substring(0, 1) = "(" And strDaAutomacao.Substring(73, 1) = ")" Then
            objAbastecimento = Me.InterpretarAbastecimento74(BDados, strDaAutomacao)
        ElseIf strDaAutomacao.Length = 75 And strDaAutomacao.Substring(0, 1) = "(" And strDaAutomacao.Substring(74, 1) = ")" Then
            objAbastecimento = Me.InterpretarAbastecimento75(BDados, strDaAutomacao)
        ElseIf strDaAutomacao.Length = 82 And strDaAutomacao.Substring(0, 1) = "(" And strDaAutomacao.Substring(81, 1) = ")" Then
            objAbastecimento = Me.InterpretarAbastecimento82(BDados, strDaAutomacao)
        Else
            Throw New System.Exception("A automação esta retornando uma string : " & strDaAutomacao & " e o sistema não preparado para tamanho de : " & strDaAutomacao.Length.ToString)
        End If

        If objAbastecimento IsNot Nothing Then
            objAbastecimento.CdPessoaUsuaria = CdPessoaUsuaria

            ' Maps the decoded nozzle address to the nozzle code for this user; a missing match
            ' throws, with the address, the expected counter and the reply in the message.
            objAbastecimento.CdBico = Me.BicoBO.ObterBicoPorEnderecoLogico(BDados, objAbastecimento.CdPessoaUsuaria, objAbastecimento.DeEnderecoLogicoBico)

            If objAbastecimento.CdBico = Nothing Then
                Throw New System.Exception("Não foi possivel encontrar o bico com o numero logico : " & objAbastecimento.DeEnderecoLogicoBico.ToString & " , Contadodor : " & contadorApi.ToString & " , " & strDaAutomacao)
            End If

            ' The tank is looked up from the nozzle code, and a missing tank throws in the same
            ' way, so a returned record always carries both codes.
            objAbastecimento.NoTanque = Me.BicoBO.ObterTanqueDoBico(BDados, objAbastecimento.CdPessoaUsuaria, objAbastecimento.CdBico)
            If objAbastecimento.NoTanque = Nothing Then
                Throw New System.Exception("Não foi possivel encontrar o tanque para o bico : " & objAbastecimento.CdBico.ToString & " , Contadodor : " & contadorApi.ToString & " , " & strDaAutomacao)
            End If

            ' FoiPedidoPorNumero marks a record that was fetched by counter number rather than by the plain
            ' next-record request.
            If FornecerStringDeComandoParaLerArrecadacao_atualizarContador Then
                objAbastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoPorNumero
            Else
                objAbastecimento.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoOProximo
            End If
        End If

        Return objAbastecimento

    End Function


End Class
