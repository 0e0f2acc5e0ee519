' Pushes pending local records to the server database, one table per method. Each method takes a
' sync entry whose DsChave holds the record's key parts separated by semicolons. It loads that
' record through a BP bound to LocalBDados, sets IcSincronizando, points the object at the server
' BP's BDados and saves it, then deletes the local sync entry. All methods share one result
' contract: True once the entry is handled, including when the local record no longer exists. On
' other failures they raise Andamento, write the text log and return False, but rethrow the two
' connection-loss messages to the caller. The tables differ only in how many key parts they read,
' from one to four.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP


#Region "Metodos de Enviar"


    ''' <summary>
    ''' Sends one BandeiraCartaoEDI record, identified by a single key part. QtTotalDeRegistro and
    ''' QtRegistroProcessado are only forwarded to the Andamento event on failure. The method never
    ''' changes them, so progress counting stays with the caller.
    ''' </summary>
    Private Function _enviarBandeiraCartaoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BandeiraCartaoEDIBOLocal As BandeiraCartaoEDIBO = Nothing
            ' Two BPs of the same type are built: this one reads from LocalBDados, and the server
            ' one below only supplies the BDados that the save is redirected to.
            Dim BandeiraCartaoEDIBPLocal As New BandeiraCartaoEDIBP(LocalBDados, usuarioVO)

            Dim BandeiraCartaoEDIBOServidor As BandeiraCartaoEDIBO = Nothing
            Dim BandeiraCartaoEDIBPServidor As New BandeiraCartaoEDIBP(ServidorBDados, usuarioVO)
            BandeiraCartaoEDIBOServidor = New BandeiraCartaoEDIBO(BandeiraCartaoEDIBPServidor.BDados)

            ' Splitting on ";" gives one element per key part. For example, DsChave "15" yields
            ' {"15"}. For this one-part table, any further parts such as the "2" in "15;2" are
            ' ignored.
            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)


            ' _obter looks the record up by its key in the local database. The IsNot Nothing test
            ' below handles the case where no row is found.
            BandeiraCartaoEDIBOLocal = BandeiraCartaoEDIBPLocal._obter(Id0)

            ' If the record is gone locally, nothing is sent, but the sync entry is still deleted
            ' and True returned. A queued key whose row was removed therefore does not stay
            ' pending forever.
            If BandeiraCartaoEDIBOLocal IsNot Nothing Then
                BandeiraCartaoEDIBOLocal.IcSincronizando = True
                ' The object was read through the local BP, so it must be pointed at the server
                ' BP's BDados before _salvar, or the save would go back to the database it came
                ' from.
                BandeiraCartaoEDIBOLocal.DefinirBDados(BandeiraCartaoEDIBPServidor.BDados)
                BandeiraCartaoEDIBOLocal._salvar()
            End If
            ' The sync entry is removed only after _salvar returns. If the save throws, control
            ' jumps to Catch and the entry survives to be retried on a later run.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Every failure is reported at Alerta level with the table name and the exception
            ' text, whether or not it is rethrown below.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela BandeiraCartaoEDI", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Matching is by substring of the localized message text. A connection error worded
            ' differently, or in another language, does not match and is treated as an ordinary
            ' failure that returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' False leaves the sync entry in place, so the same record is attempted again on the
            ' next run.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one Bico record, whose key has two parts taken from DsChave in order.
    ''' </summary>
    Private Function _enviarBico(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BicoBOLocal As BicoBO = Nothing
            Dim BicoBPLocal As New BicoBP(LocalBDados, usuarioVO)

            Dim BicoBOServidor As BicoBO = Nothing
            Dim BicoBPServidor As New BicoBP(ServidorBDados, usuarioVO)
            BicoBOServidor = New BicoBO(BicoBPServidor.BDados)

            ' For DsChave "4;12", Id0 is "4" and Id1 is "12". A DsChave with only "4" makes the
            ' index 1 access throw IndexOutOfRangeException. That is caught and returns False, and
            ' the malformed entry then fails again on every run.
            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            ' The parts are passed positionally, so their order in DsChave must match the
            ' parameter order of this _obter overload.
            BicoBOLocal = BicoBPLocal._obter(Id0, Id1)

            If BicoBOLocal IsNot Nothing Then
                ' The flag is set before the connection switch and the save, so the value is
                ' already on the object when _salvar writes it to the server.
                BicoBOLocal.IcSincronizando = True
                BicoBOLocal.DefinirBDados(BicoBPServidor.BDados)
                BicoBOLocal._salvar()
            End If
            ' Reached both after a successful save and when the local Bico row was not found.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Bico", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Rethrowing lets a lost connection end the caller's loop instead of failing every
            ' remaining entry one by one.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one Boleto record, keyed by two parts of DsChave.
    ''' </summary>
    Private Function _enviarBoleto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BoletoBOLocal As BoletoBO = Nothing
            Dim BoletoBPLocal As New BoletoBP(LocalBDados, usuarioVO)

            Dim BoletoBOServidor As BoletoBO = Nothing
            Dim BoletoBPServidor As New BoletoBP(ServidorBDados, usuarioVO)
            BoletoBOServidor = New BoletoBO(BoletoBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            ' Returns Nothing when no local Boleto matches the two parts, which leads to the
            ' delete-only path.
            BoletoBOLocal = BoletoBPLocal._obter(Id0, Id1)

            If BoletoBOLocal IsNot Nothing Then
                BoletoBOLocal.IcSincronizando = True
                BoletoBOLocal.DefinirBDados(BoletoBPServidor.BDados)
                ' Any exception from the server save lands in the Catch, and the delete below is
                ' skipped.
                BoletoBOLocal._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Boleto", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The connection check runs after the event and the log, so even rethrown errors are
            ' recorded once here before propagating.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one Bomba record, keyed by two parts of DsChave.
    ''' </summary>
    Private Function _enviarBomba(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BombaBOLocal As BombaBO = Nothing
            Dim BombaBPLocal As New BombaBP(LocalBDados, usuarioVO)

            Dim BombaBOServidor As BombaBO = Nothing
            Dim BombaBPServidor As New BombaBP(ServidorBDados, usuarioVO)
            BombaBOServidor = New BombaBO(BombaBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            ' Lookup happens only on the local side, and the server's current copy is never read
            ' before saving.
            BombaBOLocal = BombaBPLocal._obter(Id0, Id1)

            If BombaBOLocal IsNot Nothing Then
                BombaBOLocal.IcSincronizando = True
                BombaBOLocal.DefinirBDados(BombaBPServidor.BDados)
                BombaBOLocal._salvar()
            End If
            ' Deleting by IdSincronizacao removes just this entry, not other entries queued for
            ' the same key.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Bomba", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Only the two listed connection messages escape. All other exceptions, including
                ' key-parsing errors, end in Return False.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one Brinde record, keyed by two parts of DsChave.
    ''' </summary>
    Private Function _enviarBrinde(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BrindeBOLocal As BrindeBO = Nothing
            Dim BrindeBPLocal As New BrindeBP(LocalBDados, usuarioVO)

            Dim BrindeBOServidor As BrindeBO = Nothing
            Dim BrindeBPServidor As New BrindeBP(ServidorBDados, usuarioVO)
            BrindeBOServidor = New BrindeBO(BrindeBPServidor.BDados)

            ' If DsChave is Nothing, calling Split throws NullReferenceException. That is caught
            ' like any other error, so the method returns False and keeps the entry.
            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            BrindeBOLocal = BrindeBPLocal._obter(Id0, Id1)

            If BrindeBOLocal IsNot Nothing Then
                BrindeBOLocal.IcSincronizando = True
                BrindeBOLocal.DefinirBDados(BrindeBPServidor.BDados)
                ' The save goes to the server through the BDados switched in on the line above.
                BrindeBOLocal._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Brinde", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Propagates to whatever drives the sync loop, and the entry is kept because the
                ' delete was never reached.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one BrindeConcedido record, keyed by two parts of DsChave.
    ''' </summary>
    Private Function _enviarBrindeConcedido(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BrindeConcedidoBOLocal As BrindeConcedidoBO = Nothing
            Dim BrindeConcedidoBPLocal As New BrindeConcedidoBP(LocalBDados, usuarioVO)

            Dim BrindeConcedidoBOServidor As BrindeConcedidoBO = Nothing
            Dim BrindeConcedidoBPServidor As New BrindeConcedidoBP(ServidorBDados, usuarioVO)
            BrindeConcedidoBOServidor = New BrindeConcedidoBO(BrindeConcedidoBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            ' Both parts stay strings here. Any conversion to the key's real types is left to
            ' _obter.
            BrindeConcedidoBOLocal = BrindeConcedidoBPLocal._obter(Id0, Id1)

            If BrindeConcedidoBOLocal IsNot Nothing Then
                BrindeConcedidoBOLocal.IcSincronizando = True
                BrindeConcedidoBOLocal.DefinirBDados(BrindeConcedidoBPServidor.BDados)
                BrindeConcedidoBOLocal._salvar()
            End If
            ' After this call the entry is no longer pending locally, whether a row was sent or
            ' not.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The message names the table so the Andamento listener can tell which sender raised
            ' the alert.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela BrindeConcedido", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one BrindeFidelidade record, which like BandeiraCartaoEDI uses a single key part.
    ''' </summary>
    Private Function _enviarBrindeFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim BrindeFidelidadeBOLocal As BrindeFidelidadeBO = Nothing
            Dim BrindeFidelidadeBPLocal As New BrindeFidelidadeBP(LocalBDados, usuarioVO)

            Dim BrindeFidelidadeBOServidor As BrindeFidelidadeBO = Nothing
            Dim BrindeFidelidadeBPServidor As New BrindeFidelidadeBP(ServidorBDados, usuarioVO)
            BrindeFidelidadeBOServidor = New BrindeFidelidadeBO(BrindeFidelidadeBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            ' Only the first element is read. A DsChave such as "8;1" still works and looks up "8"
            ' alone.
            Dim Id0 As String = DsIdSincronizacaoIDArray(0)


            ' One-argument _obter. The record is found locally by that single key.
            BrindeFidelidadeBOLocal = BrindeFidelidadeBPLocal._obter(Id0)

            If BrindeFidelidadeBOLocal IsNot Nothing Then
                BrindeFidelidadeBOLocal.IcSincronizando = True
                BrindeFidelidadeBOLocal.DefinirBDados(BrindeFidelidadeBPServidor.BDados)
                BrindeFidelidadeBOLocal._salvar()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' True means the entry was consumed, not necessarily that a row reached the server.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela BrindeFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one Caixa record, the only table here with a four-part key.
    ''' </summary>
    Private Function _enviarCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CaixaBOLocal As CaixaBO = Nothing
            Dim CaixaBPLocal As New CaixaBP(LocalBDados, usuarioVO)

            Dim CaixaBOServidor As CaixaBO = Nothing
            Dim CaixaBPServidor As New CaixaBP(ServidorBDados, usuarioVO)
            CaixaBOServidor = New CaixaBO(CaixaBPServidor.BDados)

            ' DsChave must carry at least four parts. For example, "1;2;3;4" gives Id0 "1" through
            ' Id3 "4", while "1;2;3" fails at index 3 and returns False.
            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)
            Dim Id2 As String = DsIdSincronizacaoIDArray(2)
            Dim Id3 As String = DsIdSincronizacaoIDArray(3)

            ' All four parts together identify the row, in the same order they appear in DsChave.
            CaixaBOLocal = CaixaBPLocal._obter(Id0, Id1, Id2, Id3)

            If CaixaBOLocal IsNot Nothing Then
                CaixaBOLocal.IcSincronizando = True
                CaixaBOLocal.DefinirBDados(CaixaBPServidor.BDados)
                ' Once redirected, the same object instance is written to the server, with
                ' IcSincronizando set to True.
                CaixaBOLocal._salvar()
            End If
            ' Skipped whenever any earlier step throws, which keeps the entry for retry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Caixa", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                ' Connection loss is the only failure that stops the run rather than moving on to
                ' the next entry.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one CarCob record, keyed by two parts of DsChave.
    ''' </summary>
    Private Function _enviarCarCob(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CarCobBOLocal As CarCobBO = Nothing
            Dim CarCobBPLocal As New CarCobBP(LocalBDados, usuarioVO)

            Dim CarCobBOServidor As CarCobBO = Nothing
            Dim CarCobBPServidor As New CarCobBP(ServidorBDados, usuarioVO)
            CarCobBOServidor = New CarCobBO(CarCobBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            ' Returns Nothing when no local row matches, and the record is then treated as already
            ' handled.
            CarCobBOLocal = CarCobBPLocal._obter(Id0, Id1)

            If CarCobBOLocal IsNot Nothing Then
                CarCobBOLocal.IcSincronizando = True
                CarCobBOLocal.DefinirBDados(CarCobBPServidor.BDados)
                CarCobBOLocal._salvar()
            End If
            ' Same ordering rule as the other senders: save first, delete the sync entry second.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CarCob", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one CargaFila record, keyed by two parts of DsChave.
    ''' </summary>
    Private Function _enviarCargaFila(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CargaFilaBOLocal As CargaFilaBO = Nothing
            Dim CargaFilaBPLocal As New CargaFilaBP(LocalBDados, usuarioVO)

            Dim CargaFilaBOServidor As CargaFilaBO = Nothing
            Dim CargaFilaBPServidor As New CargaFilaBP(ServidorBDados, usuarioVO)
            CargaFilaBOServidor = New CargaFilaBO(CargaFilaBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            ' Reads through the local BP only. The server BP built above contributes nothing but
            ' its BDados.
            CargaFilaBOLocal = CargaFilaBPLocal._obter(Id0, Id1)

            If CargaFilaBOLocal IsNot Nothing Then
                CargaFilaBOLocal.IcSincronizando = True
                CargaFilaBOLocal.DefinirBDados(CargaFilaBPServidor.BDados)
                CargaFilaBOLocal._salvar()
            End If
            ' Clearing the entry here prevents this CargaFila key from being sent again unless a
            ' new entry is queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CargaFila", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Both message checks are case-sensitive substring searches on ex.Message. IndexOf
            ' returns -1 when the text is absent.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one CartaFrete record, keyed by two parts of DsChave.
    ''' </summary>
    Private Function _enviarCartaFrete(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CartaFreteBOLocal As CartaFreteBO = Nothing
            Dim CartaFreteBPLocal As New CartaFreteBP(LocalBDados, usuarioVO)

            Dim CartaFreteBOServidor As CartaFreteBO = Nothing
            Dim CartaFreteBPServidor As New CartaFreteBP(ServidorBDados, usuarioVO)
            CartaFreteBOServidor = New CartaFreteBO(CartaFreteBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)

            ' The two parts go to _obter in DsChave order.
            CartaFreteBOLocal = CartaFreteBPLocal._obter(Id0, Id1)

            If CartaFreteBOLocal IsNot Nothing Then
                CartaFreteBOLocal.IcSincronizando = True
                CartaFreteBOLocal.DefinirBDados(CartaFreteBPServidor.BDados)
                CartaFreteBOLocal._salvar()
            End If
            ' Runs only after the save has completed without throwing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela CartaFrete", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one Cartao record, whose key has three parts.
    ''' </summary>
    Private Function _enviarCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim CartaoBOLocal As CartaoBO = Nothing
            Dim CartaoBPLocal As New CartaoBP(LocalBDados, usuarioVO)

            Dim CartaoBOServidor As CartaoBO = Nothing
            Dim CartaoBPServidor As New CartaoBP(ServidorBDados, usuarioVO)
            CartaoBOServidor = New CartaoBO(CartaoBPServidor.BDados)

            Dim DsIdSincronizacaoIDArray() As String = SincronizacaoBO.DsChave.Split(";")

            ' For DsChave "2;5;9", Id0, Id1 and Id2 become "2", "5" and "9". With fewer than three
            ' parts, the missing index throws and the method returns False.
            Dim Id0 As String = DsIdSincronizacaoIDArray(0)
            Dim Id1 As String = DsIdSincronizacaoIDArray(1)
            Dim Id2 As String = DsIdSincronizacaoIDArray(2)

            ' The three-argument _obter overload is used, matching the three parts read above.
            CartaoBOLocal = CartaoBPLocal._obter(Id0, Id1, Id2)

            If CartaoBOLocal IsNot Nothing Then
                CartaoBOLocal.IcSincronizando = True
                CartaoBOLocal.DefinirBDados(CartaoBPServidor.BDados)
                CartaoBOLocal._salvar()
            End If
            ' Removed after a successful save or a missing local row, the same as in the other
            ' senders.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Cartao", ex.Message, Enumerador.AndamentoProcessamento.Alerta, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            ' Leaves the entry pending. The caller sees only False, while the detail went to
            ' Andamento and the error log.
            Return False
        End Try
    End Function

#End Region

End Class
