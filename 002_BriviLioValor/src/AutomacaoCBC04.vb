' Drives a fuel-pump automation unit over a serial line. It builds short bracketed ASCII commands,
' sends them and turns the bracketed replies into results for the IAutomacaoHO interface. Each
' public operation builds a command string, often with a two-hex-digit checksum from CalcularCheck
' appended, and passes it to EnviarComando. That method routes it to EnviarComandoSerial, which
' opens the shared SerialPort through AbrirPorta on first use. Replies are accepted or rejected by
' their length, their bracket positions, error codes such as "(M?t)" and, for data records, a
' recomputed checksum. ObterStatus keeps the previous status reply so that only changed positions
' are reported, and ObterAbastecimento checks each fill-up's record counter against the stored
' counter plus one, asking again by number when they differ.
Imports System.IO

Imports DFe.Classes.Flags
Imports BriviLio.Valor.Comum
Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' Each instance keeps one SerialPort, one lazily built BicoBO and the last status reply, so all of
''' its calls share them. The port stays open between commands until FecharPorta closes it.
''' </summary>
Public Class AutomacaoCBC04
    Implements IAutomacaoHO

    ''' <summary>
    ''' Created once with the instance. AbrirPortaSerial configures and opens it on first use and
    ''' then leaves it open, so later commands reuse the same connection until FecharPortaSerial
    ''' closes it.
    ''' </summary>
    Private SerialPort As System.IO.Ports.SerialPort = New System.IO.Ports.SerialPort

    ''' <summary>
    ''' Holds the last raw "(&amp;S)" reply. ObterStatus compares its first 48 characters, and
    ''' ConverterStringStatusEmObjeto compares positions 2-33 one by one. The starting run of "I"
    ''' characters is long enough for both comparisons, so the first real reply counts as a change
    ''' at every position where it differs from that run.
    ''' </summary>
    Private DsUltimoStatus As String = "IIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIIII"

    ''' <summary>
    ''' Supplies the port number, model, stored record counter and quantity mode. It is read on each
    ''' call and never replaced after construction.
    ''' </summary>
    Private _boAutomacaobombaBO As AutomacaoBombaBO
    ''' <summary>
    ''' NaoInformado means the port type has not been decided yet; NoTipoPorta fills this field on
    ''' its first read.
    ''' </summary>
    Private _noTipoPorta As Enumerador.TipoPortaAutomacao = Enumerador.TipoPortaAutomacao.NaoInformado
    Private _BDados As BancoDeDados
    Private _bicoBO As BicoBO

    ''' <summary>
    ''' Only stores both references. No port is opened here, so building the object never touches
    ''' the hardware.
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
    ''' Decided once per instance from NoPortaAutomacao: a nonzero port number means serial, zero
    ''' means network. The result is cached in _noTipoPorta, so a port number changed on
    ''' AutomacaoBombaBO after the first read does not switch the mode.
    ''' </summary>
    Private ReadOnly Property NoTipoPorta As Enumerador.TipoPortaAutomacao
        Get

            If (_noTipoPorta = Enumerador.TipoPortaAutomacao.NaoInformado) Then

                If (Me.AutomacaoBombaBO.NoPortaAutomacao <> 0) Then
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.PortaSerial
                Else
                    _noTipoPorta = Enumerador.TipoPortaAutomacao.PortaRede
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
    ''' Created on the first call with BDados and reused afterwards. ObterAbastecimento uses it to
    ''' turn a logical nozzle address into a nozzle code and a tank.
    ''' </summary>
    Public Function BicoBO() As BicoBO

        If (_bicoBO Is Nothing) Then
            _bicoBO = New BicoBO(Me.BDados)
        End If

        Return _bicoBO

    End Function


    ''' <summary>
    ''' Opens COM&lt;n&gt; from NoPortaAutomacao, so port 3 gives "COM3". A port that is already
    ''' open is returned as it is, so these settings are applied only on the first open after
    ''' creation or after FecharPortaSerial. Throws ErroGenericoException when no port number is
    ''' set. Exceptions from SerialPort.Open, such as for a missing or busy port, go up to the
    ''' caller unchanged.
    ''' </summary>
    Private Function AbrirPortaSerial() As Boolean

        If (Me.AutomacaoBombaBO.NoPortaAutomacao = 0) Then

            Throw New ErroGenericoException("Não existe Porta cadastrada para esta automação")

        End If

        With SerialPort

            If .IsOpen Then

                Return True

            Else

                .PortName = "COM" & Me.AutomacaoBombaBO.NoPortaAutomacao.ToString

                'Essas configurações seguem a documentação da CBC e da PerfilMaster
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
                ' These timeouts bound WriteLine in EnviarComandoSerial. ReadExisting, which that
                ' method uses to read, returns at once with whatever has arrived, so the wait for
                ' a reply is set by that method's polling loop instead.
                .WriteTimeout = 2000
                .ReadTimeout = 2000

                .Open()

            End If

        End With

        Return True

    End Function

    ''' <summary>
    ''' Closes the port and reports True. The next AbrirPortaSerial call reapplies every setting
    ''' before reopening.
    ''' </summary>
    Private Function FecharPortaSerial() As Boolean

        With SerialPort
            .Close()
        End With

        Return True

    End Function


    ' Calcula o 'Check Sum' do comando
    Private Function CalcularCheck(ByRef str As String, ByRef NoPosicaoInicial As Byte, ByRef NoTamanho As Byte) As String
        ' Adds the character codes of NoTamanho characters starting at NoPosicaoInicial, keeps the
        ' sum in 0-255 and returns it as two upper-case hex digits. Example for "&M04A" from 0
        ' over 5 characters: 38+77+48+52+65 = 280, minus 256 is 24, giving "18". The range must
        ' lie inside str or Substring throws. Callers that include the opening "(" start at 1, and
        ' those that build the body without it start at 0, so both sum the text from "&" onward.
        Dim i As Int32
        Dim Resultado As String = String.Empty
        Dim CheckSum As Int32 = 0
        Dim CaracterASC As String

        For i = NoPosicaoInicial To NoPosicaoInicial + NoTamanho - 1
            CaracterASC = str.Substring(i, 1)
            CheckSum = CheckSum + Asc(CaracterASC)
            ' Subtracting 256 whenever the sum passes 255 keeps only the low byte of the running
            ' total, which is the same as taking the total modulo 256.
            If CheckSum > 255 Then
                CheckSum = CheckSum - 256
            End If
        Next

        Resultado = Hex(CheckSum)

        ' Hex drops leading zeros, so 10 becomes "A". It is padded to "0A" to fill the
        ' two-character field that replies are compared against.
        If Len(Resultado) = 1 Then
            Resultado = "0" & Resultado
        End If

        Return Resultado
    End Function

    ''' <summary>
    ''' Uses the serial path when a port number is set. Otherwise the network path is taken, and for
    ''' the CBC04 model that path raises an exception before anything is sent.
    ''' </summary>
    Private Function EnviarComando(ByRef DsComando As String) As String

        If (Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.PortaSerial) Then
            Return Me.EnviarComandoSerial(DsComando)
        Else

            If (Me.AutomacaoBombaBO.CdModeloAutomacaoBombas = Enumerador.ModeloAutomacaoBombas.CBC04) Then
                Throw New Exception("O modelo de bomba CBC-04 não comunica pela rede")
            Else
                Return Me.EnviarComandoSocket(DsComando)
            End If

        End If


    End Function

    ''' <summary>
    ''' Opens the port if needed and clears both buffers, so a late reply to an earlier command
    ''' cannot be read as this one's answer. It then writes the command followed by the port's
    ''' NewLine and polls ReadExisting up to five times with 500 ms pauses, about 2.5 seconds in
    ''' all. The first non-empty read is returned as it is. A reply split across reads therefore
    ''' arrives partial, and the callers' length and bracket checks reject it. An empty string means
    ''' nothing arrived in the polling window.
    ''' </summary>
    Private Function EnviarComandoSerial(ByRef DsComando As String) As String

        Dim StrResultado As String = String.Empty

        Try

            If (Me.AbrirPorta()) Then

                Me.SerialPort.DiscardInBuffer()
                Me.SerialPort.DiscardOutBuffer()

                Me.SerialPort.WriteLine(DsComando)

                ' The loop stops at the first non-empty read, so a fast unit costs no pause at
                ' all, while a silent one costs five pauses before String.Empty is returned.
                For NrTentativa As Integer = 1 To 5

                    StrResultado = Me.SerialPort.ReadExisting

                    If (StrResultado <> String.Empty) Then
                        Exit For
                    Else
                        System.Threading.Thread.Sleep(500)
                    End If

                Next

            Else
                Return String.Empty
            End If

        Catch ex As System.IO.IOException
            ' An IOException from the port is rethrown as FalhaComunicacaoAutomacaoException, the
            ' same type ObterAbastecimento throws when the unit stays silent. Other exceptions go
            ' up unchanged.
            Throw New FalhaComunicacaoAutomacaoException(ex.Message & " ou a automação esta desconectada")
        Catch ex As Exception
            Throw ex
        End Try

        Return StrResultado

    End Function

    Private Function EnviarComandoSocket(ByRef DsComando As String) As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the four-digit record counter at positions 33-36 of a 52-character "(&amp;A)" reply,
    ''' so "0042" gives 42. Any other length gives -1. The text is converted to Int32 implicitly, so
    ''' non-digit characters in that field throw.
    ''' </summary>
    Private Function ObterContador(ByRef strDaAutomacao As String) As Int32

        Dim NoRetorno As Int32 = -1

        If ((strDaAutomacao.Length = 52)) Then
            NoRetorno = strDaAutomacao.Substring(33, 4)
        End If

        Return NoRetorno

    End Function

    ''' <summary>
    ''' Turns a 52-character fill-up record into an AbastecimentoBO after checking its integrity
    ''' field and its checksum; either mismatch throws. Field positions: total 1-6, volume 7-12,
    ''' unit price 13-16, price scale flag 17, total and volume scale flag 18, duration in hex
    ''' 19-22, nozzle address 23-24, day, hour and minute 25-30, counter 33-36, totalizer 37-46,
    ''' integrity 47-48 and checksum 49-50.
    ''' </summary>
    Private Function InterpretarAbastecimento(ByRef BDados As BancoDeDados, ByRef strDaAutomacao As String) As AbastecimentoBO

        Dim oAbastecimento As New AbastecimentoBO(BDados)
        Dim i As Int32

        ' "(0)" is the unit's empty reply. It is tested before any Substring call, because a
        ' three-character string would make the later positions throw.
        If (strDaAutomacao = "(0)") Then
            Throw New FalhaComunicacaoAutomacaoException("A automação esta retornando a string vazia '(0)'")
        End If

        'Checa integridade do Registro
        If (strDaAutomacao.Substring(47, 2) <> "00") Then
            Throw New Exception("Status de integridade de memória de abastecimentos posição (47, 2) ,valor encontrado : " & strDaAutomacao.Substring(47, 2) & " e o valor esperado é : '00' ,string de retorno :" & strDaAutomacao)
        End If


        ' The checksum covers positions 1-48, everything between the opening bracket and the
        ' checksum field, including the integrity characters just checked.
        Dim CheckSum As String = CalcularCheck(strDaAutomacao, 1, 48)

        If (CheckSum <> strDaAutomacao.Substring(49, 2)) Then
            Throw New Exception("Verifica se o registro e valido (atraves do check sum) posição (49,2)  o valor calculado é : " & CheckSum & " e o valor esperado é : " & strDaAutomacao.Substring(49, 2) & " ,string de retorno : " & strDaAutomacao)
        End If

        'Origem do Registro Enviada pela Bomba
        oAbastecimento.TpOrigemRegistro = Enumerador.TpOrigemRegistro.Automacao

        'Obtem o valor total
        If (strDaAutomacao.Substring(18, 1) = "A") Then
            ' The flag at position 18 sets the divisor for the six-digit total: "A" and "E" divide
            ' by 100, "F" and "B" by 1000, and "5" by 10. For example, "001234" with "A" is 12.34.
            ' Any other flag leaves VlTotal unassigned here. CDec throws on non-numeric text.
            oAbastecimento.VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
        ElseIf (strDaAutomacao.Substring(18, 1) = "E") Then
            oAbastecimento.VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 100
        ElseIf (strDaAutomacao.Substring(18, 1) = "F") Then
            oAbastecimento.VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
        ElseIf (strDaAutomacao.Substring(18, 1) = "5") Then
            oAbastecimento.VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 10
        ElseIf (strDaAutomacao.Substring(18, 1) = "B") Then
            oAbastecimento.VlTotal = CDec(strDaAutomacao.Substring(1, 6)) / 1000
        End If

        'Obtem o preco unitario
        If (strDaAutomacao.Substring(17, 1) = "3") Then
            ' The flag at position 17 scales the four-digit price: "3" divides by 1000, "2" by 100
            ' and "1" by 10000, so "4599" with "3" is 4.599. Unlike CDec, Val gives 0 for text
            ' that does not start with digits instead of throwing.
            oAbastecimento.VlPreco = Val(strDaAutomacao.Substring(13, 4)) / 1000
        ElseIf (strDaAutomacao.Substring(17, 1) = "2") Then
            oAbastecimento.VlPreco = Val(strDaAutomacao.Substring(13, 4)) / 100
        ElseIf (strDaAutomacao.Substring(17, 1) = "1") Then
            oAbastecimento.VlPreco = Val(strDaAutomacao.Substring(13, 4)) / 10000
        End If

        'Obtem o volume (notação S.sem ES)
        Dim DcQtLitros As Decimal

        ' Volume uses the same position-18 flag, but not always the same divisor as the total. "E"
        ' divides the total by 100 and the volume by 1000, and "B" divides the total by 1000 and
        ' the volume by 100. "A" divides both by 100, "F" both by 1000 and "5" both by 10. An
        ' unknown flag leaves the volume at 0.
        If (strDaAutomacao.Substring(18, 1) = "A") Then
            DcQtLitros = Val(strDaAutomacao.Substring(7, 6)) / 100
        ElseIf (strDaAutomacao.Substring(18, 1) = "E") Then
            DcQtLitros = Val(strDaAutomacao.Substring(7, 6)) / 1000
        ElseIf (strDaAutomacao.Substring(18, 1) = "F") Then ' C_SIMPLE_1000
            DcQtLitros = Val(strDaAutomacao.Substring(7, 6)) / 1000
        ElseIf (strDaAutomacao.Substring(18, 1) = "5") Then ' C_SIMPLE_10
            DcQtLitros = Val(strDaAutomacao.Substring(7, 6)) / 10
        ElseIf (strDaAutomacao.Substring(18, 1) = "B") Then
            DcQtLitros = Val(strDaAutomacao.Substring(7, 6)) / 100
        End If

        oAbastecimento.QtLitrosAutomacao = DcQtLitros

        ' When the unit reports a volume but a zero total, the total is rebuilt as volume times
        ' price rounded to cents, so 2.00 L at 4.500 gives 9.00.
        If (oAbastecimento.QtLitrosAutomacao > 0 And oAbastecimento.VlTotal = 0) Then

            oAbastecimento.VlTotal = Math.Round(DcQtLitros * oAbastecimento.VlPreco, 2)

        End If

        ' QuantidadeRecebidaAutomacao trusts the reported volume and recomputes the total from it.
        ' The other mode derives the volume as total divided by price to five places, for example
        ' 12.34 / 4.5 = 2.74222. It sets the volume to 0 when the price is 0, so that division
        ' never runs on zero.
        If (Me.AutomacaoBombaBO.NoModoEncontrarQuantidade = Enumerador.ModoEncontrarQuantidade.QuantidadeRecebidaAutomacao) Then

            oAbastecimento.QtLitros = DcQtLitros
            oAbastecimento.VlTotal = Math.Round(DcQtLitros * oAbastecimento.VlPreco, 2)

        Else

            If (oAbastecimento.VlPreco > 0) Then

                oAbastecimento.QtLitros = Math.Round(oAbastecimento.VlTotal / oAbastecimento.VlPreco, 5)

            Else

                oAbastecimento.QtLitros = 0

            End If

        End If

        ' When the price is known and the current volume is within one litre of total divided by
        ' price, the volume is replaced by that quotient. In either mode the stored volume then
        ' agrees with total and price to five places. A difference of one litre or more leaves the
        ' earlier value as it was.
        If (oAbastecimento.VlPreco > 0) Then

            If (Math.Abs(oAbastecimento.QtLitros - Math.Round(oAbastecimento.VlTotal / oAbastecimento.VlPreco, 5)) < 1) Then

                oAbastecimento.QtLitros = Math.Round(oAbastecimento.VlTotal / oAbastecimento.VlPreco, 5)

            End If

        End If

        ' A zero total, whether reported or rebuilt as zero above, sets IcBaixado on the record.
        If (oAbastecimento.VlTotal = 0) Then
            oAbastecimento.IcBaixado = True
        End If


        'Obtem a duracao
        oAbastecimento.QtTempoSegundos = Val("&H" & strDaAutomacao.Substring(19, 4))
        ' The duration just above is read as hex, so "003C" is 60 seconds. The nozzle address is
        ' kept as its raw two characters, the form later passed to ObterBicoPorEnderecoLogico. The
        ' ten-digit totalizer is divided by 100, so "0000123456" is 1234.56.
        oAbastecimento.DeEnderecoLogicoBico = strDaAutomacao.Substring(23, 2)
        oAbastecimento.NoContador = Val(strDaAutomacao.Substring(33, 4))
        oAbastecimento.NoEncerranteFechamento = Val(strDaAutomacao.Substring(37, 10)) / 100

        ' The date is used only when day, hour and minute together form a number above zero.
        ' "000000" or non-numeric text leaves the end time at the current moment.
        Dim MaDataCorreta As Boolean = False

        If IsNumeric(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) Then

            If CLng(strDaAutomacao.Substring(25, 2) & strDaAutomacao.Substring(27, 2) & strDaAutomacao.Substring(29, 2)) > 0 Then
                MaDataCorreta = True
            End If

        End If

        If (MaDataCorreta) Then

            ' The record carries only day of month, hour and minute, so month and year are found
            ' by stepping back from today one day at a time, up to 365 days, until the day of
            ' month matches. On the 3rd, a record for day 28 resolves to the 28th of the previous
            ' month, and a record for today's day resolves to today. The date text plus hh:mm:00
            ' is then assigned to the Date property by implicit conversion, which follows the
            ' current culture's date format.
            oAbastecimento.DtTermino = Now

            For i = 1 To 365

                ' Int32.Parse throws on a non-numeric day. The IsNumeric test above checks the six
                ' characters together before this loop is reached.
                If (Day(oAbastecimento.DtTermino) = Int32.Parse(strDaAutomacao.Substring(25, 2))) Then
                    ' Formata e encerra o loop
                    oAbastecimento.DtTermino = Format(oAbastecimento.DtTermino, "dd/MM/yyyy") & "  " & strDaAutomacao.Substring(27, 2) & ":" & strDaAutomacao.Substring(29, 2) & ":00"
                    Exit For
                Else
                    oAbastecimento.DtTermino = oAbastecimento.DtTermino.AddDays(-1)
                End If

            Next i

        Else
            oAbastecimento.DtTermino = Now
        End If

        Return oAbastecimento

    End Function

    ''' <summary>
    ''' Compares positions 2-33 of a new 51-character "(&amp;S)" reply with DsUltimoStatus. For each
    ''' position whose character changed, it appends four entries carrying that character as status,
    ''' one in each address band: position i gives the hex addresses i+2, i+66, i+130 and i+194.
    ''' Position 2 gives "04", "44", "84" and "C4", and position 33 gives "23", "63", "A3" and "E3".
    ''' Unchanged positions add nothing.
    ''' </summary>
    Private Sub ConverterStringStatusEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))

        Dim i As Int32
        Dim ResultadoAtualizarStatusBicoStruct As New AutomacaoBombaBP.ResultadoAtualizarStatusBico
        Dim DeEnderecoLogicoBico As String

        For i = 2 To 33

            If (strDaAutomacao.Substring(i, 1) <> DsUltimoStatus.Substring(i, 1)) Then

                ' gravar status para os 4 bicos
                DeEnderecoLogicoBico = Hex(i + 2).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = strDaAutomacao.Substring(i, 1)

                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(i + 66).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = strDaAutomacao.Substring(i, 1)

                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(i + 130).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = strDaAutomacao.Substring(i, 1)

                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(i + 194).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = strDaAutomacao.Substring(i, 1)

                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

            End If

        Next

    End Sub


    ''' <summary>
    ''' The "(&amp;V)" reply, without brackets, is a run of 8-character records. The first two
    ''' characters of each are a hex logical address. For an address in the band 4-35, 68-99, 132-163
    ''' or 196-227, the addresses at the same place in the other three bands are reported as "B", not
    ''' the address itself.
    ''' </summary>
    Private Sub ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(ByRef strDaAutomacao As String, ByRef ResultadoAtualizarStatusBico As List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico))

        Dim i As Int32
        Dim ResultadoAtualizarStatusBicoStruct As New AutomacaoBombaBP.ResultadoAtualizarStatusBico
        Dim DeEnderecoLogicoBico As String
        Dim StrResultado As String = String.Empty

        ' Se a automação retornar uma String vazia, aborta o procedimento
        If (strDaAutomacao = "" Or strDaAutomacao = "(0)") Then
            ' An empty or "(0)" reply leaves the list exactly as ConverterStringStatusEmObjeto
            ' left it.
            Exit Sub
        End If

        ' Corta os parenteses inicial e final
        Dim DsStatus As String = strDaAutomacao.Substring(1, Len(strDaAutomacao) - 2)
        ' DsStatus has no brackets, so its length must be a multiple of 8, or Substring(i, 8)
        ' throws on a trailing partial record. Only the first two characters of each record are
        ' read; the other six are skipped.
        Dim DsBicoLogico As String
        Dim DsNumeroDoBico As Int32

        ' A cada registro existente na resposta da automacao
        For i = 0 To DsStatus.Length - 1 Step 8

            ' Corta o status dele e o endereço lógico
            DsBicoLogico = DsStatus.Substring(i, 8).Substring(0, 2)
            ' The address is parsed as hex, so "44" is 68, which lies in the second band and
            ' reports "04", "84" and "C4" as "B". Addresses outside the four bands, such as 0-3 or
            ' 36-67, add nothing.
            DsNumeroDoBico = Val("&H" & DsBicoLogico)

            'considera o endereço lógico 4 ao 35 como a bomba 1
            If (DsNumeroDoBico >= 4 And DsNumeroDoBico <= 35) Then

                ' Neste caso retorna um conjunto de 3 bicos

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico + 64).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico + 128).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico + 192).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)


                '  Verifica se é um numero logica da segunda tela (68 ate 99) do NrLogicoBico da bomba
                'considera o endereço lógico 68 ao 99 como a bomba 18
            ElseIf (DsNumeroDoBico >= 68 And DsNumeroDoBico <= 99) Then

                ' Neste caso retorna um conjunto de 3 bicos

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico - 64).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico + 64).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico + 128).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)


                ' Verifica se é um numero logica da terceira tela (132 ate 163) do NrLogicoBico da bomba
                'considera o endereço lógico 132 ao 163 como a bomba 33
            ElseIf (DsNumeroDoBico >= 132 And DsNumeroDoBico <= 163) Then

                ' Neste caso retorna um conjunto de 3 bicos

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico - 128).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico - 64).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico + 64).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status como braking
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                ' Verifica se é um numero logica da quarta tela (196 ate 227) do NrLogicoBico da bomba
            ElseIf (DsNumeroDoBico >= 196 And DsNumeroDoBico <= 227) Then

                ' Neste caso retorna um conjunto de 3 bicos

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico - 192).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status B
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico - 128).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status B
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

                DeEnderecoLogicoBico = Hex(DsNumeroDoBico - 64).PadLeft(2, "0")
                ResultadoAtualizarStatusBicoStruct.DeEnderecoLogicoBico = DeEnderecoLogicoBico
                ResultadoAtualizarStatusBicoStruct.DeStatus = "B"

                ' Grava o status B
                ResultadoAtualizarStatusBico.Add(ResultadoAtualizarStatusBicoStruct)

            End If

        Next

    End Sub


#Region "Conjunto de métodos abstratos de AutomacaoBombaBase"

    ''' <summary>
    ''' Trims the text and cuts it to at most TamanhoARetornar characters. "  ABCDEF " with 4 gives
    ''' "ABCD", and "AB" with 4 stays "AB" with no padding. strString is ByRef, so the caller's
    ''' variable also receives the trimmed and possibly shortened text.
    ''' </summary>
    Public Function FixaTamanhoVariavel(ByRef strString As String, ByRef TamanhoARetornar As Int32, Optional ByVal Complemento As String = " ") As String

        Dim strResult As String
        Dim intEspacos As Int32
        Dim intTamanhoString As Int32
        Dim intLow As Int32 = 0
        Dim intHigh As Int32 = 0

        strString = Trim(strString)
        intTamanhoString = Len(strString)

        strResult = ""


        ' Ajusta a string, para que ela seja do comprimento especificado.
        If intTamanhoString > TamanhoARetornar Then
            strString = strString.Substring(0, TamanhoARetornar)
            strResult = strString
        Else
            strResult = strString
        End If

        Return strResult

    End Function

    ''' <summary>
    ''' Only the serial type needs opening; the network type reports True without doing anything.
    ''' EnviarComandoSerial calls this before every command, and exceptions from AbrirPortaSerial
    ''' pass through.
    ''' </summary>
    Public Function AbrirPorta() As Boolean Implements IAutomacaoHO.AbrirPorta

        Dim BoRetorno As Boolean = False

        If (Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.PortaSerial) Then
            BoRetorno = Me.AbrirPortaSerial()
        Else

            BoRetorno = True

        End If

        Return BoRetorno

    End Function

    ' Não é necessário a exigencia de abrir ou fechar o socket
    Public Function FecharSocket() As Boolean Implements IAutomacaoHO.FecharSocket

        Return False

    End Function


    ''' <summary>
    ''' Sends "(&amp;H" with the local day, hour and minute, so the 5th at 14:30 gives
    ''' "(&amp;H051430)", with no checksum. Success needs a four-character reply framed by brackets.
    ''' The three passes test the one reply already received, so a reply that does not match costs
    ''' three 500 ms pauses and leaves IcResultado False.
    ''' </summary>
    Public Function AlterarDataEHora() As ResultadoBooleanVO Implements IAutomacaoHO.AlterarDataEHora

        Dim StrComando As String = "(&H" & Format(Now, "ddHHmm") & ")"
        Dim StrResultado As String
        Dim StrTamanho As Byte
        Dim BoLoop As Boolean = False
        Dim NoContadorTentativasComunicacao As Integer

        StrResultado = Me.EnviarComando(StrComando)
        Dim ResultadoBooleanTemp As New ResultadoBooleanVO

        For NoContadorTentativasComunicacao = 1 To 3

            StrTamanho = Len(StrResultado)

            If (StrTamanho = 4 AndAlso StrResultado.Substring(0, 1) = "(" AndAlso StrResultado.Substring(3, 1) = ")") Then
                ResultadoBooleanTemp.IcResultado = True
                Exit For
            Else
                System.Threading.Thread.Sleep(500)
            End If

        Next

        Return ResultadoBooleanTemp

    End Function

    Public Function AlterarPreco(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AlterarPreco

        '-------------------------------------------------------------------------------
        '|Códigos do Sistema                                                            |
        '|&Ubb777PPPP(cs)                                                               |
        '|Variáveis                                                                     |
        '|&U - codigo que identifica que o comando é para alterar o preço               |
        '|bb - endereço lógico do bico                                                  |
        '|777 - este campo corresponde ao modo de leitura das teclas e campo de bits    |
        '|      bouncer, a progameção é automaticamente feita no momento da autorização  |
        '|PPPP - preço + 000/100                                                        |
        '|(cs) - Check Sum, ver tabela de calculo do Check Sum                          |
        '-------------------------------------------------------------------------------

        Dim decPrecoDoBicoNaBomba As Decimal = Bico.ObterPreco(Me.BDados)
        Dim ResultadoBoolean As New ResultadoBooleanVO
        Dim DsComando As String
        Dim DsComandoComCheck As String
        Dim DsResultadoComando As String

        ' Prices above 9.999 do not fit the four-digit field scaled by 1000, so they are refused
        ' before anything is sent.
        If decPrecoDoBicoNaBomba > 9.999 Then
            ResultadoBoolean.IcResultado = False
            ResultadoBoolean.DsResultadoErro = " para " & decPrecoDoBicoNaBomba.ToString & " e não é permitido valor maior que 9,999"
            Return ResultadoBoolean
        End If

        ' With address "04" and price 4.599 this builds "(&U04004599". The checksum covers
        ' positions 1-10, "&U04004599", and ")" closes the command. Only the first two characters
        ' of DeEnderecoLogicoBico are used.
        DsComando = "(&U" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "00" & Format(decPrecoDoBicoNaBomba * 1000, "0000")
        DsComandoComCheck = DsComando & CalcularCheck(DsComando, 1, 10) & ")"

        DsResultadoComando = Me.EnviarComando(DsComandoComCheck)

        'Vamos veriricar ja que a automação não translada o comando, conforme manual.
        Dim NrTentativa As Integer


        ' An empty reply means no answer. "(U?t)", "(U?b)" and "(U?r)" are timeout, invalid nozzle
        ' and no response from the pump. Any other five-character framed reply must echo the
        ' nozzle address at positions 2-3. The price is then read back with ConsultarPrecoDoBico
        ' and must equal the price sent. Every one of these branches exits the loop, so only a
        ' non-empty reply that is not five framed characters reaches the one-second pause and the
        ' next pass.
        For NrTentativa = 1 To 3

            If (DsResultadoComando <> String.Empty) Then

                If (Len(DsResultadoComando) = 5 AndAlso DsResultadoComando.Substring(0, 1) = "(" AndAlso DsResultadoComando.Substring(4, 1) = ")") Then

                    If (DsResultadoComando = "(U?t)") Then

                        ResultadoBoolean.IcResultado = False
                        ResultadoBoolean.DsResultadoErro = " Erro de timeout da bomba ao alterar o preço"

                        Exit For

                    ElseIf (DsResultadoComando = "(U?b)") Then

                        ResultadoBoolean.IcResultado = False
                        ResultadoBoolean.DsResultadoErro = " Erro do código de bico inválido ao alterar o preço"

                        Exit For

                    ElseIf (DsResultadoComando = "(U?r)") Then

                        ResultadoBoolean.IcResultado = False
                        ResultadoBoolean.DsResultadoErro = " Erro de resposta da bomba ao alterar o preço"

                        Exit For

                    ElseIf DsResultadoComando.Substring(2, 2) = Bico.DeEnderecoLogicoBico.Substring(0, 2) Then

                        ' The read-back checks the value the pump actually holds.
                        ' ConsultarPrecoDoBico throws on a checksum mismatch and returns -1 on its
                        ' other errors, and -1 then fails the equality test below.
                        Dim decPrecoLido As Decimal = Me.ConsultarPrecoDoBico(Bico).NoResultado

                        If (decPrecoLido = decPrecoDoBicoNaBomba) Then
                            ResultadoBoolean.IcResultado = True
                            Exit For
                        Else
                            ResultadoBoolean.IcResultado = False
                            ResultadoBoolean.DsResultadoErro = " Foi enviado o preço para a bomba " & decPrecoDoBicoNaBomba.ToString & "'Mais o preço não foi alterado para '" & decPrecoLido.ToString
                            Exit For
                        End If

                    Else
                        ResultadoBoolean.IcResultado = False
                        ResultadoBoolean.DsResultadoErro = " 0 ; A automação retornou o número lógico " & DsResultadoComando.Substring(2, 2) & " e o endereço lógico do sistema é " & Bico.DeEnderecoLogicoBico.Substring(0, 2)
                        Exit For
                    End If
                End If
            Else

                ResultadoBoolean.IcResultado = False
                ResultadoBoolean.DsResultadoErro = " 0 ; A automação não retornou nenhuma resposta para a mudança do preço " & decPrecoDoBicoNaBomba.ToString
                Exit For

            End If

            Thread.Sleep(1000)

        Next

        Return ResultadoBoolean

    End Function


    ''' <summary>
    ''' Returns Nothing, not an empty list, when the "(&amp;S)" reply is shorter than 48 characters
    ''' or its first 48 characters match the previous reply, so callers must treat Nothing as no
    ''' change. Otherwise a 51-character framed reply gives four entries per changed position, the
    ''' "(&amp;V)" reply then appends "B" entries, and the new status reply becomes DsUltimoStatus.
    ''' </summary>
    Public Function ObterStatus(ByRef BDados As BancoDeDados) As System.Collections.Generic.List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico) Implements IAutomacaoHO.ObterStatus

        Dim DsComando As String = "(&S)"
        Dim DsComandoTemp As String = String.Empty
        Dim DsResultadoComando As String
        Dim DsResultadoComando2 As String = String.Empty
        Dim i As Integer

        DsResultadoComando = Me.EnviarComando(DsComando)

        ' Verifica se o Status foi modificado
        ' ou seja, os últimos bytes podem variar (data/hora)
        ' então, consideramos apenas uma parte da string
        '
        If DsResultadoComando.Length < 48 OrElse Me.DsUltimoStatus.Substring(0, 48) = DsResultadoComando.Substring(0, 48) Then
            Return Nothing
        End If

        Dim ResultadoAtualizarStatusBico As New List(Of AutomacaoBombaBP.ResultadoAtualizarStatusBico)

        'Vamos veriricar ja que a automação não translada o comando, conforme manual.
        For i = 1 To 5
            ' Only the 51-character framed form is converted. A reply of at least 48 characters in
            ' any other form produces no status entries, but it still replaces DsUltimoStatus
            ' below.
            If (DsResultadoComando.Length = 51 AndAlso DsResultadoComando.Substring(0, 1) = "(" AndAlso DsResultadoComando.Substring(50, 1) = ")") Then
                ConverterStringStatusEmObjeto(DsResultadoComando, ResultadoAtualizarStatusBico)
                Exit For
            End If
            System.Threading.Thread.Sleep(100)
        Next

        ' A "(&V)" reply of "(0)" or one not framed by brackets adds nothing, and the list keeps
        ' only the status entries.
        DsComando = "(&V)"

        DsResultadoComando2 = Me.EnviarComando(DsComando)

        For i = 1 To 5

            If (DsResultadoComando2 <> "(0)") Then

                If (Len(DsResultadoComando2) > 0 AndAlso DsResultadoComando2.Substring(0, 1) = "(" AndAlso DsResultadoComando2.Substring(Len(DsResultadoComando2) - 1, 1) = ")") Then
                    ConverterStringCorrecaoStatusComandoDeVisualizacaoEmObjeto(DsResultadoComando2, ResultadoAtualizarStatusBico)
                    Exit For
                End If

            End If

            System.Threading.Thread.Sleep(100)

        Next

        ' Saved after both commands, so the next call reports only the positions that change from
        ' this reply.
        Me.DsUltimoStatus = DsResultadoComando

        Return ResultadoAtualizarStatusBico

    End Function


    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        ' os resultados de leitura serial são a liberação, não quer dizer que abasteceu
        '(cs) Check sum, ver tabela
        ' & abertura do comando
        ' A autorização de abastecimento é dada da seguinte maneira:
        ' &MbbA(cs)

        ' S exemplo (&M00A(cs))

        Dim DsCommando As String
        Dim DsCommandoComCheck As String
        Dim DsResultadoComando As String
        Dim AbastecimentoAberto As Boolean = False

        ' The checksum covers "&MbbA" without the bracket, positions 0-4. "&M04A" gives "18", so
        ' the command sent is "(&M04A18)".
        DsCommando = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "A"
        DsCommandoComCheck = "(" & DsCommando & CalcularCheck(DsCommando, 0, 5) & ")"
        DsResultadoComando = Me.EnviarComando(DsCommandoComCheck)

        Dim oResultadoBoolean As New ResultadoBooleanVO

        For i As Integer = 1 To 3

            ' Any five-character bracketed reply other than the error codes counts as an authorization.
            If (Len(DsResultadoComando) = 5 AndAlso DsResultadoComando.Substring(0, 1) = "(" AndAlso DsResultadoComando.Substring(4, 1) = ")") Then

                ' The letters t, b, m and r after "M?" are the codes that BloquearBico, PararBico
                ' and LiberarBico spell out as timeout, invalid nozzle code, invalid mode
                ' character and no response from the pump.
                oResultadoBoolean.IcResultado = Not (DsResultadoComando = "(M?t)" Or DsResultadoComando = "(M?b)" Or DsResultadoComando = "(M?m)" Or DsResultadoComando = "(M?r)")
                If Not oResultadoBoolean.IcResultado Then oResultadoBoolean.DsResultadoErro = "Erro ao autorizar o abastecimento"
                Exit For

            Else
                oResultadoBoolean.IcResultado = False
                oResultadoBoolean.DsResultadoErro = "Erro ao autorizar o abastecimento"
                System.Threading.Thread.Sleep(500)
            End If

        Next

        Return oResultadoBoolean

    End Function


    Public Function AutorizarAbastecimento(ByVal Bico As BicoBO, ByVal VlAbastecimento As Decimal) As ResultadoBooleanVO Implements IAutomacaoHO.AutorizarAbastecimento

        ' Os resultados de leitura serial são a liberação, não quer dizer que abasteceu
        '(cs) Check sum, ver tabela
        ' & abertura do comando
        ' A autorização de abastecimento valor é dada da seguinte maneira:
        '&PnnPPPPPPcs ou &PnnVVVVVVcs

        ' S exemplo (&P00003244?)      

        Dim DsCommando As String
        Dim DsCommandoComCheck As String
        Dim DsResultadoComando As String
        Dim AbastecimentoAberto As Boolean = False

        ' The amount is sent in cents as six digits, so 50.00 gives "005000". Nozzle "04" then
        ' yields "&P04005000", followed by its checksum over positions 0-9.
        DsCommando = "&P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & Format(Math.Round(VlAbastecimento * 100, 0), "000000")
        DsCommandoComCheck = "(" & DsCommando & CalcularCheck(DsCommando, 0, 10) & ")"

        DsResultadoComando = Me.EnviarComando(DsCommandoComCheck)

        Dim oResultadoBoolean As New ResultadoBooleanVO

        For i As Integer = 1 To 3

            ' Success needs the exact echo "(Pbb)", such as "(P04)" for nozzle 04. Error codes and
            ' any other text count as failure.
            If (DsResultadoComando = "(P" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & ")") Then

                oResultadoBoolean.IcResultado = True
                Exit For

            Else

                oResultadoBoolean.IcResultado = False
                oResultadoBoolean.DsResultadoErro = "Erro ao autorizar o abastecimento"
                System.Threading.Thread.Sleep(500)

            End If

        Next

        Return oResultadoBoolean

    End Function


    Public Function BloquearBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.BloquearBico

        '*********************************************************************
        '| Códigos do Sistema                                               |
        '| &Mbbx(cs)                                                        |
        '| Variáveis                                                        |
        '| &M - Comando para enviar para a bomba modificar o estado atual  |
        '| bb - Endereço lógico do bico                                   |
        '| x - mode (modo) que é um {B / S / L}                          |
        '  Onde B é o Breaking (freio), S é o Stop (pare) e L é Liberar o bico|
        '| (cs) - Check Sum calculo ver tabela                              |
        '*********************************************************************

        Dim DsComando As String
        Dim DsComandoComCheck As String
        Dim DsResultadoComando As String
        Dim oResultadoBoolean As New ResultadoBooleanVO

        DsComando = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "B"
        DsComandoComCheck = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"

        DsResultadoComando = Me.EnviarComando(DsComandoComCheck)

        ' Mode "B" is sent once and its reply checked once, with no further passes. Any
        ' five-character framed reply other than the four error codes counts as success.
        If (Len(DsResultadoComando) = 5 AndAlso DsResultadoComando.Substring(0, 1) = "(" AndAlso DsResultadoComando.Substring(4, 1) = ")") Then

            If (DsResultadoComando = "(M?t)") Then

                oResultadoBoolean.IcResultado = False
                oResultadoBoolean.DsResultadoErro = " Timeout da bomba"

            ElseIf (DsResultadoComando = "(M?b)") Then

                oResultadoBoolean.IcResultado = False
                oResultadoBoolean.DsResultadoErro = " Código de bico inválido"

            ElseIf (DsResultadoComando = "(M?m)") Then

                oResultadoBoolean.IcResultado = False
                oResultadoBoolean.DsResultadoErro = " Caractere de modo inválido"

            ElseIf (DsResultadoComando = "(M?r)") Then

                oResultadoBoolean.IcResultado = False
                oResultadoBoolean.DsResultadoErro = " Erro de resposta da bomba"

            Else

                oResultadoBoolean.IcResultado = True

            End If

        Else

            oResultadoBoolean.IcResultado = False
            oResultadoBoolean.DsResultadoErro = "Não foi possivel bloquear o bico a messagem de retorno é :" & DsResultadoComando.ToString

        End If

        Return oResultadoBoolean

    End Function


    Public Function PararBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.PararBico

        '*********************************************************************
        '| Códigos do Sistema                                               |
        '| &Mbbx(cs)                                                        |
        '| Variáveis                                                        |
        '| &M - Comando para enviar para a bomba modificar o estado atual  |
        '| bb - Endereço lógico do bico                                   |
        '| x - mode (modo) que é um {B / S / L}                          |
        '  Onde B é o Breaking (freio), S é o Stop (pare) e L é Liberar o bico|
        '| (cs) - Check Sum calculo ver tabela                              |
        '*********************************************************************

        Dim DsComando As String
        Dim DsComandoComCheck As String
        Dim DsResultadoComando As String
        Dim AbastecimentoAberto As Boolean = False

        ' Same frame as BloquearBico, with mode "S", and the same reply rules. A reply that is not
        ' five framed characters goes through three 500 ms pauses before the call reports failure.
        DsComando = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "S"
        DsComandoComCheck = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"

        DsResultadoComando = Me.EnviarComando(DsComandoComCheck)

        Dim ResultadoBoolean As New ResultadoBooleanVO

        For i As Integer = 1 To 3

            If (Len(DsResultadoComando) = 5 AndAlso DsResultadoComando.Substring(0, 1) = "(" AndAlso DsResultadoComando.Substring(4, 1) = ")") Then

                If (DsResultadoComando = "(M?t)") Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Timeout da bomba"

                    Exit For

                ElseIf (DsResultadoComando = "(M?b)") Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Código de bico inválido"

                    Exit For

                ElseIf (DsResultadoComando = "(M?m)") Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Caractere de modo inválido"

                    Exit For

                ElseIf (DsResultadoComando = "(M?r)") Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Erro de resposta da bomba"

                    Exit For

                Else
                    ResultadoBoolean.IcResultado = True
                    Exit For
                End If

            Else

                ResultadoBoolean.IcResultado = False
                ResultadoBoolean.DsResultadoErro = "Erro ao parar o bico"
                System.Threading.Thread.Sleep(500)

            End If

        Next

        Return ResultadoBoolean

    End Function


    Public Function LiberarBico(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.LiberarBico

        Dim DsComando As String
        Dim DsComandoComCheck As String
        Dim DsResultadoComando As String
        Dim i As Int32
        Dim ResultadoBoolean As New ResultadoBooleanVO

        ' Mode "L" uses the same command frame and error codes as BloquearBico and PararBico.
        DsComando = "&M" & Bico.DeEnderecoLogicoBico.Substring(0, 2) & "L"
        DsComandoComCheck = "(" & DsComando & CalcularCheck(DsComando, 0, 5) & ")"

        DsResultadoComando = Me.EnviarComando(DsComandoComCheck)

        For i = 1 To 3

            ' Mid is 1-based, so positions 1 and 5 are the characters the other methods read with
            ' Substring(0, 1) and Substring(4, 1). Mid returns an empty string instead of throwing
            ' on a short reply, which matters here because And evaluates every operand.
            If (Len(DsResultadoComando) = 5 And Mid(DsResultadoComando, 1, 1) = "(" And Mid(DsResultadoComando, 5, 1) = ")") Then

                If DsResultadoComando = "(M?t)" Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Timeout da bomba"
                    Exit For

                ElseIf DsResultadoComando = "(M?b)" Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Código de bico inválido"
                    Exit For

                ElseIf DsResultadoComando = "(M?m)" Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Caractere de modo inválido"
                    Exit For

                ElseIf DsResultadoComando = "(M?r)" Then

                    ResultadoBoolean.IcResultado = False
                    ResultadoBoolean.DsResultadoErro = " Erro de resposta da bomba"
                    Exit For

                Else

                    ResultadoBoolean.IcResultado = True
                    Exit For

                End If

            Else

                ResultadoBoolean.IcResultado = False
                ResultadoBoolean.DsResultadoErro = "Erro ao liberar o bico"
                System.Threading.Thread.Sleep(500)

            End If

        Next

        Return ResultadoBoolean

    End Function


    Public Function HabilitaSensorDeIdentificao(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.HabilitaSensorDeIdentificao

        Dim ResultadoBoolean As New ResultadoBooleanVO

        Return ResultadoBoolean


    End Function


    Public Function DesabilitaSensorDeIdentificacao(ByVal Bico As BicoBO) As ResultadoBooleanVO Implements IAutomacaoHO.DesabilitaSensorDeIdentificacao

        Dim ResultadoBoolean As New ResultadoBooleanVO

        ResultadoBoolean.IcResultado = True

        Return ResultadoBoolean

    End Function


    Public Function ExcluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDeFrentista

        Dim ResultadoBoolean As New ResultadoBooleanVO

        ResultadoBoolean.IcResultado = True

        Return ResultadoBoolean

    End Function


    ''' <summary>
    ''' Mirrors AbrirPorta: it closes only a serial port and reports True for the network type.
    ''' </summary>
    Public Function FecharPorta() As Boolean Implements IAutomacaoHO.FecharPorta

        Dim BoRetorno As Boolean = False

        If Me.NoTipoPorta = Enumerador.TipoPortaAutomacao.PortaSerial Then
            BoRetorno = Me.FecharPortaSerial()
        Else
            BoRetorno = True
        End If

        Return BoRetorno

    End Function


    Public Function IncluirIdentificadorDeFrentista(ByVal CartaoRFId As CartaoRfIdBO) As ResultadoIntegerVO Implements IAutomacaoHO.IncluirIdentificadorDeFrentista

        Dim ResultadoInteger As New ResultadoIntegerVO
        ResultadoInteger.NoResultado = -1

        Return ResultadoInteger

    End Function

    Friend Function IncluirIdentificadorNaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.IncluirIdentificadorNaListaNegra

        Return Nothing

    End Function

    Friend Function ExcluirIdentificadorDaListaNegra(ByVal CartaoRfIdBO As CartaoRfIdBO) As ResultadoBooleanVO Implements IAutomacaoHO.ExcluirIdentificadorDaListaNegra

        Return Nothing

    End Function

    Friend Function LimparListaNegra() As ResultadoBooleanVO Implements IAutomacaoHO.LimparListaNegra

        Return Nothing

    End Function


#Region "Métodos Abstratos"

    ''' <summary>
    ''' Any non-empty reply to "(&amp;I)" counts as success with NoResultado 1; the reply text
    ''' itself is not examined. An empty reply means no answer and gives -1.
    ''' </summary>
    Public Function IncrementarContadorNaAutomacao() As ResultadoIntegerVO Implements IAutomacaoHO.IncrementarContadorNaAutomacao

        Dim StrComando As String = "(&I)"
        Dim StrResultado As String = String.Empty
        Dim oResultadoInteger As New ResultadoIntegerVO

        ' (&Icc) -> resposta
        StrResultado = Me.EnviarComando(StrComando)

        If (StrResultado <> String.Empty) Then
            oResultadoInteger.NoResultado = 1
        Else
            oResultadoInteger.NoResultado = -1
            oResultadoInteger.DsResultadoErro = "Erro ao incrementar o contador na automação"
        End If

        Return oResultadoInteger

    End Function

    ''' <summary>
    ''' Sends "(&amp;T" plus the address plus "L", with a checksum over positions 1-5. That span
    ''' holds "&amp;T", the address and "L" only for a two-character address. A valid reply is 16
    ''' characters, with the checksum of positions 1-12 at 13-14 and an eight-digit totalizer at
    ''' 5-12 divided by 100, so "00123456" is 1234.56. On success the value is also written to
    ''' Bico.NoUltEncerrante.
    ''' </summary>
    Public Function LerEncerrante(ByVal Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.LerEncerrante

        Dim DsComando As String = "(&T" & Bico.DeEnderecoLogicoBico & "L"
        Dim DsComandoComCheck As String
        Dim DsResultadoComando As String
        Dim DcEncerrante As Decimal = 0
        Dim i As Int32

        DsComandoComCheck = DsComando & CalcularCheck(DsComando, 1, 5) & ")"

        DsResultadoComando = EnviarComando(DsComandoComCheck)

        ' The pause loop runs only for a 16-character reply, and it exits on its first pass when
        ' the brackets are in place.
        If (Len(DsResultadoComando) = 16) Then

            'Vamos veriricar ja que a automação não translada o comando, conforme manual.
            For i = 1 To 10
                If (Len(DsResultadoComando) = 16 And DsResultadoComando.Substring(0, 1) = "(" And DsResultadoComando.Substring(15, 1) = ")") Then
                    Exit For
                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Next

        End If

        Dim oResultadoDecimal As New ResultadoDecimalVO

        If (DsResultadoComando = "(T?b)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do encerrante 'Código do Bico'"
            Return oResultadoDecimal

        ElseIf (DsResultadoComando = "(T?m)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do encerrante 'Caractere Modo'"
            Return oResultadoDecimal

        ElseIf (DsResultadoComando = "(T?t)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do encerrante 'TimeOut'"
            Return oResultadoDecimal

        ElseIf (DsResultadoComando = "(T?r)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do encerrante 'Não Houve Resposta'"
            Return oResultadoDecimal

        ElseIf (Not Len(DsResultadoComando) = 16) OrElse (Not DsResultadoComando.Substring(0, 1) = "(") OrElse (Not DsResultadoComando.Substring(15, 1) = ")") Then

            ' Reached for replies other than the four error codes. OrElse stops at the length
            ' test, so shorter replies never reach the Substring calls.
            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do encerrante"
            Return oResultadoDecimal

        End If

        ' Unlike ConsultarPrecoDoBico, a checksum mismatch here returns -1 instead of throwing.
        If Not CalcularCheck(DsResultadoComando, 1, 12) = DsResultadoComando.Substring(13, 2) Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro no calculo do 'Check Sum'"
            Return oResultadoDecimal

        End If

        oResultadoDecimal.NoResultado = CDec(DsResultadoComando.Substring(5, 8)) / 100
        Bico.NoUltEncerrante = oResultadoDecimal.NoResultado

        Return oResultadoDecimal

    End Function


    ''' <summary>
    ''' Uses the same command and reply frame as LerEncerrante, with mode "U". The price is the four
    ''' digits at 9-12 divided by 1000, so "4599" is 4.599, the same scale AlterarPreco sends. Error
    ''' codes and bad framing return -1, while a checksum mismatch throws.
    ''' </summary>
    Public Function ConsultarPrecoDoBico(ByVal Bico As BicoBO) As ResultadoDecimalVO Implements IAutomacaoHO.ConsultarPrecoDoBico

        Dim DsComando As String = "(&T" & Bico.DeEnderecoLogicoBico & "U"
        Dim DsComandoComCheck As String
        Dim DsResultadoComando As String
        Dim DcPreco As Decimal = 0
        Dim i As Int32

        DsComandoComCheck = DsComando & CalcularCheck(DsComando, 1, 5) & ")"

        DsResultadoComando = EnviarComando(DsComandoComCheck)

        If (Len(DsResultadoComando) = 16) Then

            'Vamos veriricar ja que a automação não translada o comando, conforme manual.
            For i = 1 To 10
                If (Len(DsResultadoComando) = 16 And DsResultadoComando.Substring(0, 1) = "(" And DsResultadoComando.Substring(15, 1) = ")") Then
                    Exit For
                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Next

        End If

        Dim oResultadoDecimal As New ResultadoDecimalVO

        If (DsResultadoComando = "(T?b)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do preço 'Código do Bico'"
            Return oResultadoDecimal

        ElseIf (DsResultadoComando = "(T?m)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do preço 'Caractere Modo'"
            Return oResultadoDecimal

        ElseIf (DsResultadoComando = "(T?t)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do preço 'TimeOut'"
            Return oResultadoDecimal

        ElseIf (DsResultadoComando = "(T?r)") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do preço 'Não Houve Resposta'"
            Return oResultadoDecimal

        ElseIf (Not Len(DsResultadoComando) = 16) OrElse (Not DsResultadoComando.Substring(0, 1) = "(") OrElse (Not DsResultadoComando.Substring(15, 1) = ")") Then

            oResultadoDecimal.NoResultado = -1
            oResultadoDecimal.DsResultadoErro = "Erro na leitura do preço"
            Return oResultadoDecimal

        End If

        If Not CalcularCheck(DsResultadoComando, 1, 12) = DsResultadoComando.Substring(13, 2) Then

            Throw New Exception("Erro no calculo do 'Check Sum'")

        End If

        oResultadoDecimal.NoResultado = CDec(DsResultadoComando.Substring(9, 4)) / 1000

        Return oResultadoDecimal

    End Function


    Public Function LimparTodosIdentificadoresDeFrentista() As ResultadoBooleanVO Implements IAutomacaoHO.LimparTodosIdentificadoresDeFrentista

        Dim ResultadoBoolean As New ResultadoBooleanVO

        ResultadoBoolean.IcResultado = True

        Return ResultadoBoolean

    End Function


    ''' <summary>
    ''' Returns Nothing when "(&amp;A)" gets the empty reply "(0)". Throws
    ''' FalhaComunicacaoAutomacaoException on silence or on a reply that is not 52 characters.
    ''' Otherwise it returns one fill-up with its nozzle code and tank filled in. The reply's
    ''' counter must equal NoContadorAutomacaoBombas + 1. This method reads that stored counter but
    ''' does not change it.
    ''' </summary>
    Public Function ObterAbastecimento(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Int32, ByVal UsuarioVO As BriviLio.Valor.Comum.UsuarioVO) As AbastecimentoBO Implements IAutomacaoHO.ObterAbastecimento

        Dim StrComando As String = "(&A)"
        Dim StrResultado As String
        Dim decContador As Int64

        ' Você deve incrementar o seu contador para esperar a leitura
        Dim NrContadorEsperadoAutomacao As Int32 = Me.AutomacaoBombaBO.NoContadorAutomacaoBombas + 1

        ' O comando Obter Abastecimento && Baixa
        StrResultado = Me.EnviarComando(StrComando)

        If (StrResultado = "(0)") Then
            ' Quando a automação response com a String vazia "(0)"
            ' Não existe nenhum abastecimento
            Return Nothing

        ElseIf (StrResultado = String.Empty) Then

            ' Quando a automação não responder caracteres o Serviço de Automação deve lançar uma exceção
            Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")

        Else

            ' Possivelmente tenha encontrado algum abastecimento e foi realizado a Baixa da mesma

            Dim BoReenviarComando As Boolean = False

            'O contador da Automação deve estar em sincronismo com o contador do Banco de Dados
            'Desde que ambos incrementem de 1 em 1.

            decContador = ObterContador(StrResultado)

            'Verificar Contador
            '--> Verificações para emitir o alerta que uma baixa foi perdida

            If (NrContadorEsperadoAutomacao = 1000) Then
                ' Quando atinge o contador no valor de 1000 ele 'reseta' para 0
                ' Então não podemos verificar diretamente com o igual      
                NrContadorEsperadoAutomacao = 0
            End If

            ' Verifica se ocorreu uma falha de comunicação ao invés de apenas bater ou não, o contador
            ' Neste caso ele deve lançar uma excessão através do If posterior após a verificação de contador
            If (StrResultado.Length <> 52) Then
                Throw New FalhaComunicacaoAutomacaoException("O tamanho da string de resposta da Automação esta menor que 52 caracteres")
            End If

            ' With a stored counter of 41 the expected value is 42. A reply carrying "0043" at
            ' positions 33-36 differs, so the mismatch is logged and the record is asked for again
            ' by number with "(&LR0042", the checksum of positions 1-7 and ")". With a stored
            ' counter of 999, the expected 1000 was already turned into 0 above, so a reply
            ' counter of 0 matches.
            If (decContador - NrContadorEsperadoAutomacao <> 0) Then
                ' Se o contador esperado não é igual ao contador lido do abastecimento
                ' logo não foi feita a baixa no contador incorretamente
                ' Nós emitimos um erro pois uma baixa será perdida ao sovreescrever o contador com a mesma
                ' informação de abastecimento anterior

                BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("AutomacaoCBC04", "Contador da Automação :" & decContador.ToString & " ;Contador do Esperado :" & NrContadorEsperadoAutomacao & " ;Contador da Automação :" & decContador & " ;Retorno da Automação " & StrResultado, Nothing)

                StrResultado = String.Empty
                StrComando = String.Empty
                BoReenviarComando = True

                StrComando = StrComando & "(&LR" & Format(NrContadorEsperadoAutomacao, "0000")
                StrComando = StrComando & CalcularCheck(StrComando, 1, 7)
                StrComando = StrComando & ")"

                ' The record asked for by number replaces the first reply entirely and is parsed
                ' like any other from here on. BoReenviarComando marks the result as
                ' FoiPedidoPorNumero.
                StrResultado = EnviarComando(StrComando)

                If (StrResultado = String.Empty) Then
                    Throw New FalhaComunicacaoAutomacaoException("Não houver resposta ao pedido de abastecimento")
                End If

            End If

            Dim BicoBO As New BicoBP(BDados, UsuarioVO)

            Dim AbastecimentoBO As AbastecimentoBO = Nothing

            ' Both the first reply and the one asked for by number must be 52 characters framed by
            ' brackets. Anything else throws, so a short answer to "(&LR" is never parsed.
            If Len(StrResultado) = 52 And StrResultado.Substring(0, 1) = "(" And StrResultado.Substring(51, 1) = ")" Then

                AbastecimentoBO = InterpretarAbastecimento(BDados, StrResultado)

            Else
                Throw New Exception("A automação esta retornando uma string : " & StrResultado & " e o sistema não preparado para tamanho de : " & StrResultado.Length.ToString)
            End If

            If Not AbastecimentoBO Is Nothing Then

                AbastecimentoBO.CdPessoaUsuaria = CdPessoaUsuaria

                'Obtem o CdBico
                AbastecimentoBO.CdBico = Me.BicoBO.ObterBicoPorEnderecoLogico(BDados, AbastecimentoBO.CdPessoaUsuaria, AbastecimentoBO.DeEnderecoLogicoBico)

                ' A zero nozzle code means the lookup found no nozzle for the record's address,
                ' and a zero tank means none was found for that nozzle. Both cases throw with the
                ' counter and the raw reply in the message, so no fill-up is returned.
                If AbastecimentoBO.CdBico = 0 Then
                    Throw New Exception("Não foi possivel encontrar o bico com o numero logico : " & AbastecimentoBO.DeEnderecoLogicoBico.ToString & " , Contadodor : " & NrContadorEsperadoAutomacao.ToString & " , " & StrResultado)
                End If

                ' Obtem o NoTanque
                AbastecimentoBO.NoTanque = Me.BicoBO.ObterTanqueDoBico(BDados, AbastecimentoBO.CdPessoaUsuaria, AbastecimentoBO.CdBico)

                If AbastecimentoBO.NoTanque = 0 Then
                    Throw New Exception("Não foi possivel encontrar o tanque para o bico : " & AbastecimentoBO.CdBico.ToString & " , Contadodor : " & NrContadorEsperadoAutomacao.ToString & " , " & StrResultado)
                End If

                ' FoiPedidoPorNumero records that the fill-up came from the "(&LR" request after a
                ' counter mismatch. FoiPedidoOProximo records that it came from the plain "(&A)"
                ' request.
                If (BoReenviarComando) Then
                    ' Forçar a Iserção Manual de um Abastecimento
                    AbastecimentoBO.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoPorNumero
                Else
                    ' Abastecimento Completado normalmente
                    AbastecimentoBO.FlTipoPedidoFeitoAutomacao = Enumerador.FlTipoPedidoFeitoAutomacao.FoiPedidoOProximo

                End If

            End If

            Return AbastecimentoBO


        End If


    End Function

#End Region

#End Region


End Class
