' Keeps one tank gauge's record (keys, model, computer name, IP and ports) and loads, validates,
' saves and deletes it through a data-access object from FabricaDeDados over a shared
' BancoDeDados. It also sends commands to the gauge itself over a serial port or a TCP socket.
' Change-tracked property setters mark the object dirty, and _consultar clears that mark after
' loading. _salvar picks insert or update from NoEdicaoObjeto; each validates first, and an update
' writes only when a fresh copy read from the database differs. On the device side, NoTipoPorta
' fixes the transport once, AbrirPorta opens it, and EnviarComando routes a text command and
' returns the reply text, which ObterMedicaoDoTanque uses to request one tank's measurement.
Imports BriviLio.Valor.Comum.Constante
Imports System.Data.Common
Imports System.IO
Imports BriviLio.Valor.Comum.Enumerador
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Threading

Public Class MedidorDeTanqueBO

    Public Property CdMedidorDeTanque As Integer
        Get
            Return _cdMedidorDeTanque
        End Get
        Set(ByVal value As Integer)
            ' Assigns and raises _icFoiAtualizado only when the value actually differs, so setting
            ' the same value again keeps the object clean; the other tracked setters follow the
            ' same rule.
            If _cdMedidorDeTanque <> value Then
                _cdMedidorDeTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdModeloMedidorDeTanque As Integer
        Get
            Return _cdModeloMedidorDeTanque
        End Get
        Set(ByVal value As Integer)
            If _cdModeloMedidorDeTanque <> value Then
                _cdModeloMedidorDeTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmComputador As String
        Get
            Return _nmComputador
        End Get
        Set(ByVal value As String)
            If _nmComputador <> value Then
                _nmComputador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoIP As String
        Get
            Return _noIP
        End Get
        Set(ByVal value As String)
            If _noIP <> value Then
                _noIP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoPortaMedidor As String
        Get
            Return _noPortaMedidor
        End Get
        Set(ByVal value As String)
            If _noPortaMedidor <> value Then
                _noPortaMedidor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoPortaAutomacao As Integer
        Get
            Return _noPortaAutomacao
        End Get
        Set(ByVal value As Integer)
            If _noPortaAutomacao <> value Then
                _noPortaAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The NoCheckSum, NoEdicaoObjeto and IcSincronizando setters never touch _icFoiAtualizado, so
    ''' changing them does not mark the record dirty.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    ''' <summary>
    ''' Every DAL call in this class receives this connection object, set by the constructor or by
    ''' DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Private _cdMedidorDeTanque As Integer
    Private _cdModeloMedidorDeTanque As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _nmComputador As String
    Private _noIP As String
    Private _noPortaMedidor As Integer
    Private _noPortaAutomacao As Integer
    Private _noCheckSum As Integer

    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Resets the record fields directly, bypassing the setters, so the dirty mark, edit mode, sync
    ''' flags and cached port type keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdMedidorDeTanque = 0
        _cdModeloMedidorDeTanque = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _nmComputador = String.Empty
        _noIP = String.Empty
        _noPortaAutomacao = 0
        _noPortaMedidor = 0
        _noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the connection object used by all later DAL calls and by clones made afterwards.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' Both keys form the lookup; with either one at 0 the method throws before any database
        ' access.
        If Me.CdMedidorDeTanque = 0 Or Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da MedidorDeTanque, não foi informado o código para pesquisa")
        End If

        Dim dal As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL()
        Dim dr As DbDataReader = Nothing

        Try

            dr = dal._consultar(BDados, Me.CdMedidorDeTanque, Me.CdPessoaUsuaria)

            ' Only the first row is read; if none comes back, the fields keep their current
            ' values.
            If dr.Read Then
                ' Loading goes through the property setters, which raise the dirty mark on every
                ' changed value; the mark is cleared once loading ends.
                If dr("Cd_MedidorDeTanque") IsNot DBNull.Value Then Me.CdMedidorDeTanque = dr("Cd_MedidorDeTanque") Else Me.CdMedidorDeTanque = 0
                If dr("Cd_ModeloMedidorDeTanque") IsNot DBNull.Value Then Me.CdModeloMedidorDeTanque = dr("Cd_ModeloMedidorDeTanque") Else Me.CdModeloMedidorDeTanque = 0
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = 0
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = dr("Ic_Sincronizado") Else Me.IcSincronizado = False
                If dr("Nm_Computador") IsNot DBNull.Value Then Me.NmComputador = dr("Nm_Computador") Else Me.NmComputador = String.Empty
                If dr("No_IP") IsNot DBNull.Value Then Me.NoIP = dr("No_IP") Else Me.NoIP = String.Empty
                If dr("No_PortaAutomacao") IsNot DBNull.Value Then Me.NoPortaAutomacao = dr("No_PortaAutomacao") Else Me.NoPortaAutomacao = 0
                If dr("No_PortaMedidor") IsNot DBNull.Value Then Me.NoPortaMedidor = dr("No_PortaMedidor") Else Me.NoPortaMedidor = 0
                If dr("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = dr("No_CheckSum") Else Me.NoCheckSum = 0

            End If

            ' Runs whether or not a row was found, so after any successful query the object counts
            ' as unchanged.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on both success and failure.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub
    Friend Sub _salvar()

        Try
            ' An explicit mode decides directly; any other mode asks the DAL whether the key pair
            ' exists, updating if so and inserting otherwise.
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Edicao Then
                Me._alterar()
            Else
                Dim dalMedidorDeTanque As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL()

                If dalMedidorDeTanque._existe(BDados, Me.CdMedidorDeTanque, Me.CdPessoaUsuaria) = True Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer

        Try
            Dim dal As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL()

            ' A validation failure throws ErroValidacaoException and nothing is written.
            Me._validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Friend Function _alterar()

        Try
            Me._validar()

            Dim dal As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL()

            ' Writes only when the stored copy differs; for example, if only NoCheckSum changed,
            ' _objetoEIgual ignores it and no update is sent.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Friend Sub _excluir()
        Try

            Dim dal As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL()

            ' Deletes by the key pair with no validation step.
            dal._excluir(BDados, Me.CdMedidorDeTanque, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries the keys, so _consultar on it reads the stored row for the same
        ' record; if no row exists, the clone keeps this object's values, compares equal, and the
        ' update is skipped.
        Dim MedidorDeTanqueOBJTemp As MedidorDeTanqueBO = Me._clonarObjeto()
        MedidorDeTanqueOBJTemp._consultar()

        Return Not Me._objetoEIgual(MedidorDeTanqueOBJTemp)

    End Function
    Friend Function _clonarObjeto() As MedidorDeTanqueBO

        ' Copies through the setters and shares the same BancoDeDados; NoCheckSum is not copied
        ' and stays 0 until _consultar loads it.
        Dim MedidorDeTanque As New MedidorDeTanqueBO(BDados) With
                            {
                                      .CdMedidorDeTanque = CdMedidorDeTanque,
                                      .CdModeloMedidorDeTanque = CdModeloMedidorDeTanque,
                                      .CdPessoaUsuaria = CdPessoaUsuaria,
                                      .IcSincronizado = IcSincronizado,
                                      .NmComputador = NmComputador,
                                      .NoIP = NoIP,
                                      .NoPortaAutomacao = NoPortaAutomacao,
                                      .NoPortaMedidor = NoPortaMedidor
                                    }

        Return MedidorDeTanque
    End Function
    Friend Function _objetoEIgual(ByVal MedidorDeTanqueBO As MedidorDeTanqueBO) As Boolean

        ' Compares field by field; NoCheckSum, the edit mode and the sync flags take no part. In
        ' Visual Basic, = on strings treats Nothing and an empty string as equal.
        With MedidorDeTanqueBO
            'Chaves
            If Not .CdMedidorDeTanque = CdMedidorDeTanque Then Return False
            'Campos
            If Not .CdModeloMedidorDeTanque = CdModeloMedidorDeTanque Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NmComputador = NmComputador Then Return False
            If Not .NoIP = NoIP Then Return False
            If Not .NoPortaAutomacao = NoPortaAutomacao Then Return False
            If Not .NoPortaMedidor = NoPortaMedidor Then Return False
        End With

        Return True
    End Function
    Private Function _consultarIdentificadorMedidorDeTanque(ByRef dal As IMedidorDeTanqueDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
#Region "Porta"
    ''' <summary>
    ''' The serial port object is reused across calls while it stays open, whereas the TCP client is
    ''' replaced after every socket command.
    ''' </summary>
    Dim SerialPort As New SerialPort
    Dim clientSocket As New System.Net.Sockets.TcpClient
    Dim serverStream As NetworkStream = Nothing
    Dim _idConexaoCarregada As Integer
    Dim _noTipoPorta As TipoPortaAutomacao = 0
    Private ReadOnly Property NoTipoPorta As TipoPortaAutomacao
        Get
            ' Decided once and then cached: a nonzero NoPortaAutomacao selects the serial port,
            ' otherwise the socket. For example, NoPortaAutomacao = 4 gives serial on COM4, and 0
            ' gives a socket to NoIP on NoPortaMedidor; later changes to NoPortaAutomacao do not
            ' switch the cached choice.
            If _noTipoPorta = TipoPortaAutomacao.NaoDefinido Then
                If Me.NoPortaAutomacao <> 0 Then
                    _noTipoPorta = TipoPortaAutomacao.PortaSeria
                Else
                    _noTipoPorta = TipoPortaAutomacao.Socket
                End If
            End If
            Return _noTipoPorta
        End Get
    End Property
#End Region
    Private Sub _validar()

        Dim dal As IMedidorDeTanqueDAL = FabricaDeDados.FabricarMedidorDeTanqueDAL()
        Dim excecoes As New List(Of ExceptionValidacaoVO)
        Dim existiraExcecao As Boolean = False

        ' While synchronizing, every check is skipped, including the required keys.
        If IcSincronizando Then
            Exit Sub
        End If

        ' In edit mode the stored checksum must still match the one loaded with this object; a
        ' mismatch means the row changed after it was read.
        If Me.NoEdicaoObjeto = TipoEdicao.Edicao Then
            'Vamos validar se o registro não sofreu atualização pois a versão em memória é diferente do banco de dados
            Dim checksum_bd As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdMedidorDeTanque, Me.CdPessoaUsuaria)
            If checksum_bd <> Me.NoCheckSum Then
                excecoes.Add(New ExceptionValidacaoVO("CdMedidorDeTanque",
                                                      "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existiraExcecao = True
            End If
        End If

        ' Errors are collected rather than thrown one at a time, so a record with both keys at 0
        ' yields one exception with two entries and a message ending in "0".
        If Me.CdPessoaUsuaria = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existiraExcecao = True
        End If
        If Me.CdMedidorDeTanque = 0 Then
            excecoes.Add(New ExceptionValidacaoVO("CdMedidorDeTanque", "Obrigatório"))
            existiraExcecao = True
        End If
        If existiraExcecao = True Then
            Dim textoErro As String = "Erro na validação da Medidor de Tanque {0}"
            Throw New ErroValidacaoException(String.Format(textoErro, Me.CdMedidorDeTanque.ToString), Nothing, excecoes)
        End If

    End Sub
#Region "Comando Socket"
    Private Function ConectarSocket() As Boolean
        ' A missing IP throws before any connection attempt.
        If NoIP = String.Empty Then Throw New ErroGenericoException("Não existe IP cadastrado para este Medidor de Tanque")

        With clientSocket

            ' An already connected client is reused; otherwise Connect throws on failure rather
            ' than returning False, so this method only ever returns True.
            If .Connected Then
                Return True
            End If
            .Connect(NoIP,
                     NoPortaMedidor)

        End With
        Return True
    End Function
    Private Function DesconectarSocket() As Boolean
        With clientSocket
            .Close()
        End With
        Return True
    End Function

#End Region
#Region "Comando Serial"
    Public Function AbrirPorta() As Boolean

        Dim result As Boolean = False
        ' Both helpers throw instead of returning False, so a False result never comes from them.
        If Me.NoTipoPorta = TipoPortaAutomacao.PortaSeria Then
            result = AbrirPortaSerial()
        Else
            result = ConectarSocket()
        End If
        Return result
    End Function
    Private Function AbrirPortaSerial() As Boolean

        If NoPortaAutomacao = 0 Then Throw New ErroGenericoException("Não existe Porta cadastrada para esta automação")
        With SerialPort
            If .IsOpen Then
                Return True
            Else

                ' For example, NoPortaAutomacao = 3 opens "COM3" at 9600 baud, 8 data bits, no
                ' parity, one stop bit and no handshake, with 2000 ms read and write timeouts.
                ' Settings apply only while the port is closed, so an open port keeps its current
                ' configuration.
                .PortName = "COM" & NoPortaAutomacao.ToString()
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
                .Open()

            End If

        End With
        Return True

    End Function
    Private Function FecharPortaSerial() As Boolean
        With SerialPort
            .Close()
        End With
        Return True
    End Function
#End Region
    ''' <summary>
    ''' The serial path ignores AguardarRepostaDaAutomacao and always polls for a reply.
    ''' </summary>
    Private Function EnviarComando(ByRef DsComando As String,
                                      Optional AguardarRepostaDaAutomacao As Boolean = True) As String

        Try
            Dim rComando As String

            If Me.NoTipoPorta = TipoPortaAutomacao.PortaSeria Then
                rComando = EnviarComandoSerial(DsComando)
            Else
                rComando = EnviarComandoSocket(DsComando, AguardarRepostaDaAutomacao)
            End If

            Return rComando

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Private Function EnviarComandoSocket(ByRef DsComando As String,
                                         Optional AguardarRepostaDaAutomacao As Boolean = True) As String
        Dim rComando As String = String.Empty
        Try
            If AbrirPorta() Then

                ' A local stream that shadows the class field of the same name.
                Dim serverStream As NetworkStream = clientSocket.GetStream()

                If (serverStream.CanWrite And serverStream.CanRead) Then

                    ' Three fixed 700 ms pauses, before the write, after the write and after the
                    ' read, add about 2.1 s to each command that waits for a reply.
                    Threading.Thread.Sleep(700)

                    Dim outStream As Byte() = System.Text.Encoding.ASCII.GetBytes(DsComando.ToString())

                    serverStream.WriteTimeout = TIMEOUTSOCKET
                    serverStream.Write(outStream, 0, outStream.Length)

                    Threading.Thread.Sleep(700)

                    If AguardarRepostaDaAutomacao Then

                        ' A Visual Basic array bound is the upper index, so the buffer holds
                        ' ReceiveBufferSize + 1 bytes, and Read fills at most ReceiveBufferSize of
                        ' them.
                        Dim bytesFrom(clientSocket.ReceiveBufferSize) As Byte

                        serverStream.ReadTimeout = TIMEOUTSOCKET
                        ' A single Read call; the reply is the bytes it returns, decoded as ASCII
                        ' using only the count actually read.
                        Dim bytesLidos As Integer = serverStream.Read(bytesFrom, 0, clientSocket.ReceiveBufferSize)

                        Threading.Thread.Sleep(700)

                        rComando = System.Text.Encoding.ASCII.GetString(bytesFrom, 0, bytesLidos)

                    End If

                Else
                    ' Reached when the stream lacks a capability; each missing one throws its own
                    ' message.
                    If serverStream.CanRead = False Then
                        Throw New Exception("Não é possivel ler dados deste stream na porta sockete")
                    End If
                    If serverStream.CanWrite = False Then
                        Throw New Exception("Não é possível enviar dados para este stream na porta sockete")
                    End If
                End If
            Else
                Return String.Empty
            End If

        Catch eIOS As IOException
            ' I/O failures such as timeouts or a dropped connection are rewrapped as
            ' FalhaComunicacaoAutomacaoException after the client is discarded.
            clientSocket.Close()
            clientSocket = New System.Net.Sockets.TcpClient()
            Throw New FalhaComunicacaoAutomacaoException(eIOS.Message & " ou a automação esta desconectada")
        Catch eIOa As Exception
            Throw eIOa
        Finally
            ' Every call ends by closing and replacing the TcpClient, even after a rethrow, so the
            ' next command reconnects from scratch.
            clientSocket.Close()
            clientSocket = New System.Net.Sockets.TcpClient()
        End Try

        Return rComando

    End Function
    Private Function EnviarComandoSerial(ByRef DsComando As String) As String
        Dim rComando As String = String.Empty
        Try
            If AbrirPorta() Then

                ' Clearing both buffers drops leftover bytes, so the reply read below belongs to
                ' this command.
                SerialPort.DiscardInBuffer()
                SerialPort.DiscardOutBuffer()


                ' WriteLine appends the port's NewLine sequence after the command text.
                SerialPort.WriteLine(DsComando)

                ' Polls up to five times and sleeps 500 ms after each empty read, so a silent
                ' device yields an empty string after about 2.5 s. The first non-empty chunk is
                ' returned as it is, and the port stays open afterwards.
                For I As Integer = 1 To 5

                    rComando = SerialPort.ReadExisting()

                    If rComando <> String.Empty Then
                        Exit For
                    Else
                        Threading.Thread.Sleep(500)
                    End If

                Next

            Else
                Return String.Empty
            End If

        Catch eIOS As IOException
            Throw New FalhaComunicacaoAutomacaoException(eIOS.Message & " ou a automação esta desconectada")
        Catch eIOa As Exception
            Throw eIOa
        End Try

        Return rComando

    End Function
    Public Function ObterMedicaoDoTanque(ByVal NoTanque As Integer) As String
        ' The frame is control character 1, then "i201", then the tank number padded to two
        ' digits; for example, tank 3 gives ChrW(1) & "i20103" and tank 12 gives ChrW(1) &
        ' "i20112".
        Dim Comando As String = ChrW(1) & "i201" & Format(NoTanque, "00")
        Dim Resposta As String = String.Empty

        ' Returns the raw reply text without parsing it.
        Resposta = EnviarComando(Comando)

        'Codigo de Teste
        For I As Integer = 1 To 5
            If Resposta <> "" Then
                Exit For
            Else
                Threading.Thread.Sleep(200)
            End If
        Next

        Return Resposta

    End Function
End Class
