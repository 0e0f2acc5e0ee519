' Copies records from the local database to the server database, one queued synchronization entry
' at a time. Each _enviar function follows the same path. It splits SincronizacaoBO.DsChave on
' semicolons into key parts and loads the record from LocalBDados through a local BP. It flags the
' record as synchronizing, rebinds it to ServidorBDados and saves it there, then deletes the queue
' entry with _excluirSincronizacaoLocal. Errors raise the Andamento event and are written to the
' text log; closed or remotely reset connections are rethrown, and other errors make the function
' return False.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Servico
Imports System.ServiceModel
Imports BriviLio.ValorNFe
Imports MDFe.Dados
Imports System.Data.Common
Partial Public Class AtualizacaoBP

#Region " _atualizarServidor "
#End Region

    ''' <summary>
    ''' Pushes one queued ConciliadoraCartao change to the server. It returns True once the record
    ''' has been saved remotely, or was absent locally, and its queue entry is removed. Other errors
    ''' are swallowed and give False; connection-loss errors are rethrown.
    ''' </summary>
    Private Function _enviarConciliadoraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ConciliadoraCartaoBO As ConciliadoraCartaoBO = Nothing
        Try
            ' Both BPs share usuarioVO. The local one reads the record, and the server one
            ' supplies the BDados that the record is saved through.
            Dim ConciliadoraCartaoBPLocal As New ConciliadoraCartaoBP(LocalBDados, Me.usuarioVO)
            Dim ConciliadoraCartaoBPServidor As New ConciliadoraCartaoBP(Me.ServidorBDados, Me.usuarioVO)

            ConciliadoraCartaoBO = New ConciliadoraCartaoBO(ConciliadoraCartaoBPServidor.BDados)

            ' DsChave carries the primary key parts joined by semicolons, in the order _Obter
            ' expects. Only the first part is used here, so "7" and "7;9" both look up key "7". An
            ' empty DsChave gives a single empty part.
            Dim ChavePrimciconcar() As String = SincronizacaoBO.DsChave.Split(";")
            Dim icconcar As String = ChavePrimciconcar(0)

            ' The queue entry holds only the key, so the record's current data is read from the
            ' local database.
            ConciliadoraCartaoBO = ConciliadoraCartaoBPLocal._Obter(icconcar)

            ' Nothing means the row is no longer in the local database. No server write happens,
            ' but the queue entry is still deleted below and the method returns True.
            If Not ConciliadoraCartaoBO Is Nothing Then
                ' The flag is set before the database switch and the save, so _salvar runs with
                ' the record marked as synchronizing.
                ConciliadoraCartaoBO.IcSincronizando = True
                ' Rebinds the locally loaded object to the server connection, so the save below
                ' writes to the server and not back to the local database.
                ConciliadoraCartaoBO.DefinirBDados(ConciliadoraCartaoBPServidor.BDados)
                ConciliadoraCartaoBO._salvar()
            End If

            ' This is reached only after the save succeeds. If _Obter or _salvar throws, control
            ' goes to Catch and the entry stays queued.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Reports the failure through Andamento with the processed and total counters and the
            ' AguardandoConcluir state, carrying this record's error message.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ConciliadoraCartao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            ' Also writes the full exception to the text error log under "Sincronizacao".
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Select Case True takes the first Case whose condition is True. The two message
            ' checks recognise a closed connection and a connection reset by the remote host.
            Select Case True
                ' A closed connection is rethrown to the caller instead of being turned into a
                ' False result for this one record.
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                ' A TCP connection forcibly cancelled by the remote host is rethrown in the same
                ' way.
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                ' Any other error lands here and is only logged and reported. That includes a
                ' DsChave with too few parts, which fails when an index is read.
                Case Else
                    'qual é o tipo de erro?
            End Select
            ' False marks this record as not sent without raising an exception to the caller.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued CondicaoDeUsoCorrecaoCte record to the server using the same load, rebind,
    ''' save and dequeue sequence.
    ''' </summary>
    Private Function _enviarCondicaoDeUsoCorrecaoCte(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CondicaoDeUsoCorrecaoCteBO As CondicaoDeUsoCorrecaoCteBO = Nothing
        Try
            Dim CondicaoDeUsoCorrecaoCteBPLocal As New CondicaoDeUsoCorrecaoCteBP(LocalBDados, Me.usuarioVO)
            Dim CondicaoDeUsoCorrecaoCteBPServidor As New CondicaoDeUsoCorrecaoCteBP(Me.ServidorBDados, Me.usuarioVO)

            CondicaoDeUsoCorrecaoCteBO = New CondicaoDeUsoCorrecaoCteBO(CondicaoDeUsoCorrecaoCteBPServidor.BDados)

            ' The key has two parts. For example, "3;2" gives iccccuci "3" and cindicecondcuc "2".
            ' A DsChave without a semicolon fails at index 1 and ends in Return False.
            Dim ChavePrimciccuci() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccccuci As String = ChavePrimciccuci(0)
            Dim cindicecondcuc As String = ChavePrimciccuci(1)

            ' Both key parts are passed in the order they appear in DsChave, so the queue must
            ' have stored them in that order.
            CondicaoDeUsoCorrecaoCteBO = CondicaoDeUsoCorrecaoCteBPLocal._Obter(iccccuci, cindicecondcuc)

            If Not CondicaoDeUsoCorrecaoCteBO Is Nothing Then
                CondicaoDeUsoCorrecaoCteBO.IcSincronizando = True
                CondicaoDeUsoCorrecaoCteBO.DefinirBDados(CondicaoDeUsoCorrecaoCteBPServidor.BDados)
                CondicaoDeUsoCorrecaoCteBO._salvar()
            End If

            ' The entry is deleted even when the lookup returned Nothing, so a record removed
            ' locally leaves no queue entry behind.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CondicaoDeUsoCorrecaoCte", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                ' The closed-connection and remote-reset checks match the exception message text
                ' exactly as written, and either one rethrows.
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ConferenciaDeColetaDeSangria record to the server.
    ''' </summary>
    Private Function _enviarConferenciaDeColetaDeSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO = Nothing
        Try
            Dim ConferenciaDeColetaDeSangriaBPLocal As New ConferenciaDeColetaDeSangriaBP(LocalBDados, Me.usuarioVO)
            Dim ConferenciaDeColetaDeSangriaBPServidor As New ConferenciaDeColetaDeSangriaBP(Me.ServidorBDados, Me.usuarioVO)

            ConferenciaDeColetaDeSangriaBO = New ConferenciaDeColetaDeSangriaBO(ConferenciaDeColetaDeSangriaBPServidor.BDados)

            ' Two key parts are expected. "10;4" gives iccccoldes "10" and idcoldessan "4", and
            ' any further parts are ignored.
            Dim ChavePrimicccoldes() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccccoldes As String = ChavePrimicccoldes(0)
            Dim idcoldessan As String = ChavePrimicccoldes(1)

            ConferenciaDeColetaDeSangriaBO = ConferenciaDeColetaDeSangriaBPLocal._Obter(iccccoldes, idcoldessan)

            If Not ConferenciaDeColetaDeSangriaBO Is Nothing Then
                ' The record is marked as synchronizing and moved to the server connection before
                ' _salvar, so the save runs against the server.
                ConferenciaDeColetaDeSangriaBO.IcSincronizando = True
                ConferenciaDeColetaDeSangriaBO.DefinirBDados(ConferenciaDeColetaDeSangriaBPServidor.BDados)
                ConferenciaDeColetaDeSangriaBO._salvar()
            End If

            ' This runs only after the save succeeds, so a failed save keeps the queue entry for a
            ' later attempt.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ConferenciaDeColetaDeSangria", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection-loss messages escape this function as exceptions. Every
            ' other failure becomes a False result.
            Select Case True
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ConPag record to the server.
    ''' </summary>
    Private Function _enviarConPag(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ConPagBO As ConPagBO = Nothing
        Try
            Dim ConPagBPLocal As New ConPagBP(LocalBDados, Me.usuarioVO)
            Dim ConPagBPServidor As New ConPagBP(Me.ServidorBDados, Me.usuarioVO)

            ConPagBO = New ConPagBO(ConPagBPServidor.BDados)

            ' The ConPag key is iccconpag followed by idnocm. "1;55" gives iccconpag "1" and
            ' idnocm "55".
            Dim ChavePricconpag() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccconpag As String = ChavePricconpag(0)
            Dim idnocm As String = ChavePricconpag(1)

            ' A record that is missing locally yields Nothing, and the server is then left
            ' untouched for this key.
            ConPagBO = ConPagBPLocal._Obter(iccconpag, idnocm)

            If Not ConPagBO Is Nothing Then
                ConPagBO.IcSincronizando = True
                ConPagBO.DefinirBDados(ConPagBPServidor.BDados)
                ConPagBO._salvar()
            End If

            ' Deleting the queue entry after the save means a crash between the two steps leaves
            ' the entry queued, so the same record would be saved to the server again.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The event text names the ConPag table, so a progress listener can tell which kind of
            ' record failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ConPag", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ConsultaCheque record to the server.
    ''' </summary>
    Private Function _enviarConsultaCheque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ConsultaChequeBO As ConsultaChequeBO = Nothing
        Try
            Dim ConsultaChequeBPLocal As New ConsultaChequeBP(LocalBDados, Me.usuarioVO)
            Dim ConsultaChequeBPServidor As New ConsultaChequeBP(Me.ServidorBDados, Me.usuarioVO)

            ConsultaChequeBO = New ConsultaChequeBO(ConsultaChequeBPServidor.BDados)

            ' This key has four parts: iccconche, idemecccf, idencodban and idencodage.
            ' "2;9;341;0012" maps to those four names in that order. Fewer than four parts throws
            ' when reading index 1, 2 or 3.
            Dim ChavePricconche() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccconche As String = ChavePricconche(0)
            Dim idemecccf As String = ChavePricconche(1)
            Dim idencodban As String = ChavePricconche(2)
            Dim idencodage As String = ChavePricconche(3)

            ' All four parts are passed as strings in the same order they were split.
            ConsultaChequeBO = ConsultaChequeBPLocal._Obter(iccconche, idemecccf, idencodban, idencodage)

            If Not ConsultaChequeBO Is Nothing Then
                ConsultaChequeBO.IcSincronizando = True
                ConsultaChequeBO.DefinirBDados(ConsultaChequeBPServidor.BDados)
                ConsultaChequeBO._salvar()
            End If

            ' The queue entry is removed whether or not the cheque query still existed locally.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ConsultaCheque", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                ' The same connection-loss checks as in the other functions decide between
                ' rethrowing and returning False.
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ConsumoComandaEletronica record to the server.
    ''' </summary>
    Private Function _enviarConsumoComandaEletronica(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ConsumoComandaEletronicaBO As ConsumoComandaEletronicaBO = Nothing
        Try
            Dim ConsumoComandaEletronicaBPLocal As New ConsumoComandaEletronicaBP(LocalBDados, Me.usuarioVO)
            Dim ConsumoComandaEletronicaBPServidor As New ConsumoComandaEletronicaBP(Me.ServidorBDados, Me.usuarioVO)

            ConsumoComandaEletronicaBO = New ConsumoComandaEletronicaBO(ConsumoComandaEletronicaBPServidor.BDados)

            ' There are three key parts: iccconcoele, idnocs and iditmcoe. "1;80;3" gives
            ' iccconcoele "1", idnocs "80" and iditmcoe "3".
            Dim ChavePricconcoeleS() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccconcoele As String = ChavePricconcoeleS(0)
            Dim idnocs As String = ChavePricconcoeleS(1)
            Dim iditmcoe As String = ChavePricconcoeleS(2)

            ' The lookup uses all three parts, so each consumption item is sent on its own.
            ConsumoComandaEletronicaBO = ConsumoComandaEletronicaBPLocal._Obter(iccconcoele, idnocs, iditmcoe)

            If Not ConsumoComandaEletronicaBO Is Nothing Then
                ConsumoComandaEletronicaBO.IcSincronizando = True
                ConsumoComandaEletronicaBO.DefinirBDados(ConsumoComandaEletronicaBPServidor.BDados)
                ConsumoComandaEletronicaBO._salvar()
            End If

            ' Removing the entry only after a successful save keeps failed items queued.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ConsumoComandaEletronica", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ContaAPagar record to the server.
    ''' </summary>
    Private Function _enviarContaAPagar(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaAPagarBO As ContaAPagarBO = Nothing
        Try
            Dim ContaAPagarBPLocal As New ContaAPagarBP(LocalBDados, Me.usuarioVO)
            Dim ContaAPagarBPServidor As New ContaAPagarBP(Me.ServidorBDados, Me.usuarioVO)

            ContaAPagarBO = New ContaAPagarBO(ContaAPagarBPServidor.BDados)

            ' The ContaAPagar key is iccconapag followed by idnocapag. "4;1200" gives "4" and
            ' "1200".
            Dim ChavePricconapag() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccconapag As String = ChavePricconapag(0)
            Dim idnocapag As String = ChavePricconapag(1)

            ContaAPagarBO = ContaAPagarBPLocal._Obter(iccconapag, idnocapag)

            ' The save uses the server BDados set just before it, so the record read locally is
            ' written remotely.
            If Not ContaAPagarBO Is Nothing Then
                ContaAPagarBO.IcSincronizando = True
                ContaAPagarBO.DefinirBDados(ContaAPagarBPServidor.BDados)
                ContaAPagarBO._salvar()
            End If

            ' An entry whose record vanished locally is also deleted here, and the function still
            ' returns True.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaAPagar", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ContaAPagarDeDespesa record to the server.
    ''' </summary>
    Private Function _enviarContaAPagarDeDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaAPagarDeDespesaBO As ContaAPagarDeDespesaBO = Nothing
        Try
            Dim ContaAPagarDeDespesaBPLocal As New ContaAPagarDeDespesaBP(LocalBDados, Me.usuarioVO)
            Dim ContaAPagarDeDespesaBPServidor As New ContaAPagarDeDespesaBP(Me.ServidorBDados, Me.usuarioVO)

            ContaAPagarDeDespesaBO = New ContaAPagarDeDespesaBO(ContaAPagarDeDespesaBPServidor.BDados)

            ' Three key parts are expected: iccconapadd, idnodes and idcodpg. "1;30;2" gives "1",
            ' "30" and "2". A two-part key fails at index 2 and ends in False.
            Dim ChavePricconapadd() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccconapadd As String = ChavePricconapadd(0)
            Dim idnodes As String = ChavePricconapadd(1)
            Dim idcodpg As String = ChavePricconapadd(2)

            ' The three parts are passed in the same order they appear in DsChave.
            ContaAPagarDeDespesaBO = ContaAPagarDeDespesaBPLocal._Obter(iccconapadd, idnodes, idcodpg)

            If Not ContaAPagarDeDespesaBO Is Nothing Then
                ContaAPagarDeDespesaBO.IcSincronizando = True
                ContaAPagarDeDespesaBO.DefinirBDados(ContaAPagarDeDespesaBPServidor.BDados)
                ContaAPagarDeDespesaBO._salvar()
            End If

            ' This runs only after the save completes without an exception.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaAPagarDeDespesa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ContaAPagarDeNotaEntrada record to the server.
    ''' </summary>
    Private Function _enviarContaAPagarDeNotaEntrada(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaAPagarDeNotaEntradaBO As ContaAPagarDeNotaEntradaBO = Nothing
        Try
            Dim ContaAPagarDeNotaEntradaBPLocal As New ContaAPagarDeNotaEntradaBP(LocalBDados, Me.usuarioVO)
            Dim ContaAPagarDeNotaEntradaBPServidor As New ContaAPagarDeNotaEntradaBP(Me.ServidorBDados, Me.usuarioVO)

            ContaAPagarDeNotaEntradaBO = New ContaAPagarDeNotaEntradaBO(ContaAPagarDeNotaEntradaBPServidor.BDados)

            ' This is the longest key here, with five parts: iccconanc, idnonent, icnotaaux,
            ' idcodnotforn and idseqnotac. "1;500;0;77;2" maps to those names in order. Missing
            ' trailing parts throw and are handled as an ordinary failure.
            Dim ChavePricconane() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccconanc As String = ChavePricconane(0)
            Dim idnonent As String = ChavePricconane(1)
            Dim icnotaaux As String = ChavePricconane(2)
            Dim idcodnotforn As String = ChavePricconane(3)
            Dim idseqnotac As String = ChavePricconane(4)

            ' All five parts are passed positionally, so their order in DsChave must match this
            ' call.
            ContaAPagarDeNotaEntradaBO = ContaAPagarDeNotaEntradaBPLocal._Obter(iccconanc, idnonent, icnotaaux, idcodnotforn, idseqnotac)

            If Not ContaAPagarDeNotaEntradaBO Is Nothing Then
                ContaAPagarDeNotaEntradaBO.IcSincronizando = True
                ContaAPagarDeNotaEntradaBO.DefinirBDados(ContaAPagarDeNotaEntradaBPServidor.BDados)
                ContaAPagarDeNotaEntradaBO._salvar()
            End If

            ' The queue entry goes only after the server save, so an entry left in the queue means
            ' the record may not have reached the server.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaAPagarDeNotaEntrada", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ContaAReceber record to the server.
    ''' </summary>
    Private Function _enviarContaAReceber(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaAReceberBO As ContaAReceberBO = Nothing
        Try
            Dim ContaAReceberBPLocal As New ContaAReceberBP(LocalBDados, Me.usuarioVO)
            Dim ContaAReceberBPServidor As New ContaAReceberBP(Me.ServidorBDados, Me.usuarioVO)

            ContaAReceberBO = New ContaAReceberBO(ContaAReceberBPServidor.BDados)

            ' The key has two parts, iccontre and idnacr. "6;900" gives iccontre "6" and idnacr
            ' "900".
            Dim ChavePriccontre() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccontre As String = ChavePriccontre(0)
            Dim idnacr As String = ChavePriccontre(1)

            ContaAReceberBO = ContaAReceberBPLocal._Obter(iccontre, idnacr)

            ' With no local record, only the queue entry is removed.
            If Not ContaAReceberBO Is Nothing Then
                ContaAReceberBO.IcSincronizando = True
                ContaAReceberBO.DefinirBDados(ContaAReceberBPServidor.BDados)
                ContaAReceberBO._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The event and the log entry are produced for every caught error, before deciding
            ' whether to rethrow.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaAReceber", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one queued ContaAReceberDeReceita record to the server.
    ''' </summary>
    Private Function _enviarContaAReceberDeReceita(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO = Nothing
        Try
            Dim ContaAReceberDeReceitaBPLocal As New ContaAReceberDeReceitaBP(LocalBDados, Me.usuarioVO)
            Dim ContaAReceberDeReceitaBPServidor As New ContaAReceberDeReceitaBP(Me.ServidorBDados, Me.usuarioVO)

            ContaAReceberDeReceitaBO = New ContaAReceberDeReceitaBO(ContaAReceberDeReceitaBPServidor.BDados)

            ' Three key parts are expected: iccccard, idnonrcr and idnionrcr. "2;15;1" gives "2",
            ' "15" and "1".
            Dim ChavePrimccard() As String = SincronizacaoBO.DsChave.Split(";")
            Dim iccccard As String = ChavePrimccard(0)
            Dim idnonrcr As String = ChavePrimccard(1)
            Dim idnionrcr As String = ChavePrimccard(2)

            ' The record is looked up by all three parts in the local database.
            ContaAReceberDeReceitaBO = ContaAReceberDeReceitaBPLocal._Obter(iccccard, idnonrcr, idnionrcr)

            If Not ContaAReceberDeReceitaBO Is Nothing Then
                ContaAReceberDeReceitaBO.IcSincronizando = True
                ContaAReceberDeReceitaBO.DefinirBDados(ContaAReceberDeReceitaBPServidor.BDados)
                ContaAReceberDeReceitaBO._salvar()
            End If

            ' The entry is removed after the save or after an empty lookup. In both cases the
            ' function returns True.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ContaAReceberDeReceita", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.AguardandoConcluir, QtTotalDeRegistro)
            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Select Case True
                ' A closed or remotely reset connection is rethrown here as in the functions
                ' above, and any other error returns False.
                Case ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1
                    Throw ex
                Case Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1
                    Throw ex
                Case Else
                    'qual é o tipo de erro?
            End Select
            Return False
        End Try
    End Function

End Class
