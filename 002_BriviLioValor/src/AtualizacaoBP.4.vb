' Copies single records from the server database into the local database, one record per pending
' server synchronization entry. Each function splits the entry's DsChave on ';' into key fields.
' It reads the record through a business object bound to ServidorBDados, flags the object with
' IcSincronizando, rebinds it to LocalBDados and saves it there. It then deletes the entry on the
' server through _excluirSincronizacaoServidor. The functions share the class's ServidorBDados,
' LocalBDados, usuarioVO and Andamento event. Each returns True on success and False on most
' errors, but rethrows when the exception text reports a lost connection.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.ValorNFe.Controlador
Imports FirebirdSql.Data.FirebirdClient
Imports System.Transactions


Partial Public Class AtualizacaoBP

#Region "Sincronizacao Servidor"

    ''' <summary>
    ''' Brings one BandeiraCartaoEDI row, keyed by the first DsChave field, from server to local.
    ''' QtTotalDeRegistro and QtRegistroProcessado are only passed on to the Andamento event when an
    ''' error occurs.
    ''' </summary>
    Private Function _receberBandeiraCartaoEDI(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BandeiraCartaoEDIBP As BandeiraCartaoEDIBP
        Dim _BandeiraCartaoEDIBPLocal As BandeiraCartaoEDIBP
        Dim _BandeiraCartaoEDIBO As BandeiraCartaoEDIBO = Nothing
        Try
            _BandeiraCartaoEDIBP = New BandeiraCartaoEDIBP(ServidorBDados, usuarioVO)
            _BandeiraCartaoEDIBPLocal = New BandeiraCartaoEDIBP(LocalBDados, usuarioVO)
            _BandeiraCartaoEDIBO = New BandeiraCartaoEDIBO(LocalBDados)

            ' DsChave holds the key fields joined by ';' in the order _obter expects them. If
            ' DsChave is Nothing, Split throws, the Catch handles it and the method returns False.
            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBandeiraCartaoEDI As Integer
            ' Implicit String-to-Integer conversion: "15" gives 15. Non-numeric text throws
            ' InvalidCastException, which ends in Return False. Any fields after the first are
            ' ignored.
            IdBandeiraCartaoEDI = DsChaveSeparadaPorPontoevirgula(0)
            ' The lookup goes through the server-bound BP, so the returned object holds the
            ' server's current values for this key.
            _BandeiraCartaoEDIBO = _BandeiraCartaoEDIBP._obter(IdBandeiraCartaoEDI)

            ' If the server has no row for the key, nothing is written locally, yet the sync entry
            ' below is still deleted, so that entry is consumed without being retried.
            If _BandeiraCartaoEDIBO IsNot Nothing Then
                ' The object is flagged as coming from synchronization before it is persisted.
                _BandeiraCartaoEDIBO.IcSincronizando = True
                ' DefinirBDados rebinds the server-loaded object to the local database, so the
                ' following _salvar writes the server's values locally instead of back to the
                ' server.
                _BandeiraCartaoEDIBO.DefinirBDados(LocalBDados)
                _BandeiraCartaoEDIBO._salvar()
            End If


            ' The entry is deleted only after the read and local save finished. If _obter or
            ' _salvar throws, this line is skipped and the entry remains on the server for a later
            ' pass.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' Every exception is reported through Andamento with the caller's counts and status
            ' Erro, then logged, including the ones rethrown below.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BandeiraCartaoEDI", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection loss is recognised only by substring match on these two exact Portuguese
            ' messages. Any other wording returns False. Rethrowing makes the caller stop instead
            ' of continuing with the next entry on a dead connection.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' A bare Throw keeps the original stack trace for the caller.
                Throw
            Else
                ' False marks only this entry as failed; the connection is assumed usable, so the
                ' caller can move on.
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one Bico row from server to local. DsChave must carry IdTanque then IdBico, in the
    ''' same order as the _obter parameters.
    ''' </summary>
    Private Function _receberBico(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BicoBP As BicoBP
        Dim _BicoBPLocal As BicoBP
        Dim _BicoBO As BicoBO = Nothing
        Try
            _BicoBP = New BicoBP(ServidorBDados, usuarioVO)
            _BicoBPLocal = New BicoBP(LocalBDados, usuarioVO)
            _BicoBO = New BicoBO(LocalBDados)

            ' Example: DsChave "7;12" splits into {"7","12"}.
            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdTanque As Integer
            Dim IdBico As Integer
            ' For "7;12" this gives IdTanque 7 and IdBico 12. For "7" alone, index 1 does not
            ' exist, so IndexOutOfRangeException is thrown and the method returns False.
            IdTanque = DsChaveSeparadaPorPontoevirgula(0)
            IdBico = DsChaveSeparadaPorPontoevirgula(1)
            _BicoBO = _BicoBP._obter(IdTanque, IdBico)

            ' A Nothing result means the key is absent on the server, so no local write happens.
            If _BicoBO IsNot Nothing Then
                _BicoBO.IcSincronizando = True
                _BicoBO.DefinirBDados(LocalBDados)
                _BicoBO._salvar()
            End If


            ' Runs whether or not a row was found, but only if nothing above threw.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' The progress text names the table, so a listener can tell which receive step failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Bico", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Same connection-loss test as the other receive methods; a timeout or constraint
            ' error with other wording falls to Return False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one Boleto row from server to local, keyed by IdBoleto then IdMovimento.
    ''' </summary>
    Private Function _receberBoleto(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BoletoBP As BoletoBP
        Dim _BoletoBPLocal As BoletoBP
        Dim _BoletoBO As BoletoBO = Nothing
        Try
            _BoletoBP = New BoletoBP(ServidorBDados, usuarioVO)
            _BoletoBPLocal = New BoletoBP(LocalBDados, usuarioVO)
            _BoletoBO = New BoletoBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBoleto As Integer
            Dim IdMovimento As Integer
            ' Both fields must be integer text. A third field, if present, is ignored.
            IdBoleto = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            ' Reads from the server. The BO created above for LocalBDados is replaced by this
            ' result.
            _BoletoBO = _BoletoBP._obter(IdBoleto, IdMovimento)

            If _BoletoBO IsNot Nothing Then
                _BoletoBO.IcSincronizando = True
                _BoletoBO.DefinirBDados(LocalBDados)
                ' Local write of the server values. A failure here skips the deletion below, so
                ' the entry is retried later.
                _BoletoBO._salvar()
            End If


            ' Removes the processed entry on the server, so it is not received again.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Boleto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one Bomba row from server to local, keyed by IdTanque then IdBomba.
    ''' </summary>
    Private Function _receberBomba(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BombaBP As BombaBP
        Dim _BombaBPLocal As BombaBP
        Dim _BombaBO As BombaBO = Nothing
        Try
            _BombaBP = New BombaBP(ServidorBDados, usuarioVO)
            _BombaBPLocal = New BombaBP(LocalBDados, usuarioVO)
            _BombaBO = New BombaBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdTanque As Integer
            Dim IdBomba As Integer
            ' With DsChave "2;5", IdTanque is 2 and IdBomba is 5. Swapping the fields in DsChave
            ' would fetch a different pump without any error.
            IdTanque = DsChaveSeparadaPorPontoevirgula(0)
            IdBomba = DsChaveSeparadaPorPontoevirgula(1)
            _BombaBO = _BombaBP._obter(IdTanque, IdBomba)

            If _BombaBO IsNot Nothing Then
                _BombaBO.IcSincronizando = True
                ' Rebinding must happen before _salvar, or the save would target the server
                ' connection the object was loaded from.
                _BombaBO.DefinirBDados(LocalBDados)
                _BombaBO._salvar()
            End If


            ' Server-side cleanup comes last, so a crash before this point leaves the entry
            ' pending.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Bomba", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one Brinde row from server to local, keyed by IdBrinde then IdMovimento.
    ''' </summary>
    Private Function _receberBrinde(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BrindeBP As BrindeBP
        Dim _BrindeBPLocal As BrindeBP
        Dim _BrindeBO As BrindeBO = Nothing
        Try
            _BrindeBP = New BrindeBP(ServidorBDados, usuarioVO)
            _BrindeBPLocal = New BrindeBP(LocalBDados, usuarioVO)
            _BrindeBO = New BrindeBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBrinde As Integer
            Dim IdMovimento As Integer
            ' Missing second field raises IndexOutOfRangeException. A value outside the Integer
            ' range raises OverflowException. Both are caught and return False.
            IdBrinde = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            _BrindeBO = _BrindeBP._obter(IdBrinde, IdMovimento)

            If _BrindeBO IsNot Nothing Then
                _BrindeBO.IcSincronizando = True
                _BrindeBO.DefinirBDados(LocalBDados)
                _BrindeBO._salvar()
            End If


            ' Reached even when _obter returned Nothing.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Brinde", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one BrindeConcedido row from server to local. Its second key field is IdTabela rather
    ''' than a movement id.
    ''' </summary>
    Private Function _receberBrindeConcedido(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BrindeConcedidoBP As BrindeConcedidoBP
        Dim _BrindeConcedidoBPLocal As BrindeConcedidoBP
        Dim _BrindeConcedidoBO As BrindeConcedidoBO = Nothing
        Try
            _BrindeConcedidoBP = New BrindeConcedidoBP(ServidorBDados, usuarioVO)
            _BrindeConcedidoBPLocal = New BrindeConcedidoBP(LocalBDados, usuarioVO)
            _BrindeConcedidoBO = New BrindeConcedidoBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBrinde As Integer
            Dim IdTabela As Integer
            ' Order is IdBrinde then IdTabela: "3;9" fetches brinde 3 in tabela 9.
            IdBrinde = DsChaveSeparadaPorPontoevirgula(0)
            IdTabela = DsChaveSeparadaPorPontoevirgula(1)
            _BrindeConcedidoBO = _BrindeConcedidoBP._obter(IdBrinde, IdTabela)

            If _BrindeConcedidoBO IsNot Nothing Then
                _BrindeConcedidoBO.IcSincronizando = True
                _BrindeConcedidoBO.DefinirBDados(LocalBDados)
                ' Saves into the local database with IcSincronizando set.
                _BrindeConcedidoBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' Andamento is raised before the log write, so the listener is notified even if
            ' logging throws.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BrindeConcedido", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one BrindeFidelidade row from server to local, keyed by a single id. Extra DsChave
    ''' fields are ignored.
    ''' </summary>
    Private Function _receberBrindeFidelidade(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _BrindeFidelidadeBP As BrindeFidelidadeBP
        Dim _BrindeFidelidadeBPLocal As BrindeFidelidadeBP
        Dim _BrindeFidelidadeBO As BrindeFidelidadeBO = Nothing
        Try
            _BrindeFidelidadeBP = New BrindeFidelidadeBP(ServidorBDados, usuarioVO)
            _BrindeFidelidadeBPLocal = New BrindeFidelidadeBP(LocalBDados, usuarioVO)
            _BrindeFidelidadeBO = New BrindeFidelidadeBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdBrindeFidelidade As Integer
            IdBrindeFidelidade = DsChaveSeparadaPorPontoevirgula(0)
            ' Single-argument _obter overload on the server BP.
            _BrindeFidelidadeBO = _BrindeFidelidadeBP._obter(IdBrindeFidelidade)

            If _BrindeFidelidadeBO IsNot Nothing Then
                _BrindeFidelidadeBO.IcSincronizando = True
                _BrindeFidelidadeBO.DefinirBDados(LocalBDados)
                _BrindeFidelidadeBO._salvar()
            End If


            ' Only reached when every step above succeeded.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BrindeFidelidade", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one Caixa row from server to local. Its key has four typed fields: IdEmpresa,
    ''' IdMovimento, DtMovimento and IdCodigo.
    ''' </summary>
    Private Function _receberCaixa(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CaixaBP As CaixaBP
        Dim _CaixaBPLocal As CaixaBP
        Dim _CaixaBO As CaixaBO = Nothing
        Try
            _CaixaBP = New CaixaBP(ServidorBDados, usuarioVO)
            _CaixaBPLocal = New CaixaBP(LocalBDados, usuarioVO)
            _CaixaBO = New CaixaBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            ' Unlike the other methods, the key mixes Integer, Date and Byte fields, so each field
            ' is converted with different rules.
            Dim IdEmpresa As Integer
            Dim IdMovimento As Integer
            Dim DtMovimento As Date
            Dim IdCodigo As Byte
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            ' String-to-Date conversion follows the current culture's date format. Text that
            ' culture cannot parse throws InvalidCastException and the method returns False.
            DtMovimento = DsChaveSeparadaPorPontoevirgula(2)
            ' Byte accepts 0 to 255. "3" gives 3, while "300" throws OverflowException and the
            ' method returns False.
            IdCodigo = DsChaveSeparadaPorPontoevirgula(3)
            ' All four converted values must match the server row exactly, including the time part
            ' of DtMovimento, for _obter to find it.
            _CaixaBO = _CaixaBP._obter(IdEmpresa, IdMovimento, DtMovimento, IdCodigo)

            If _CaixaBO IsNot Nothing Then
                _CaixaBO.IcSincronizando = True
                _CaixaBO.DefinirBDados(LocalBDados)
                _CaixaBO._salvar()
            End If


            ' Left undone when any conversion above failed, so a malformed key stays pending and
            ' fails again on each pass.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Caixa", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one CarCob row from server to local, keyed by IdMotorista then IdCarro.
    ''' </summary>
    Private Function _receberCarCob(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CarCobBP As CarCobBP
        Dim _CarCobBPLocal As CarCobBP
        Dim _CarCobBO As CarCobBO = Nothing
        Try
            _CarCobBP = New CarCobBP(ServidorBDados, usuarioVO)
            _CarCobBPLocal = New CarCobBP(LocalBDados, usuarioVO)
            _CarCobBO = New CarCobBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdMotorista As Integer
            Dim IdCarro As Integer
            ' "10;4" gives motorista 10 and carro 4.
            IdMotorista = DsChaveSeparadaPorPontoevirgula(0)
            IdCarro = DsChaveSeparadaPorPontoevirgula(1)
            _CarCobBO = _CarCobBP._obter(IdMotorista, IdCarro)

            If _CarCobBO IsNot Nothing Then
                _CarCobBO.IcSincronizando = True
                _CarCobBO.DefinirBDados(LocalBDados)
                ' Writes the server's copy into the local database.
                _CarCobBO._salvar()
            End If


            ' Entry removal follows the same rule as the other receive methods: only after a
            ' successful read and save.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CarCob", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one CargaFila row from server to local. The key starts with IdFilaCarga and puts
    ''' IdEmpresa second.
    ''' </summary>
    Private Function _receberCargaFila(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CargaFilaBP As CargaFilaBP
        Dim _CargaFilaBPLocal As CargaFilaBP
        Dim _CargaFilaBO As CargaFilaBO = Nothing
        Try
            _CargaFilaBP = New CargaFilaBP(ServidorBDados, usuarioVO)
            _CargaFilaBPLocal = New CargaFilaBP(LocalBDados, usuarioVO)
            _CargaFilaBO = New CargaFilaBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdFilaCarga As Integer
            Dim IdEmpresa As Integer
            ' Field order differs from CartaFrete, where IdEmpresa comes first. The split
            ' positions must match this method's _obter order.
            IdFilaCarga = DsChaveSeparadaPorPontoevirgula(0)
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(1)
            _CargaFilaBO = _CargaFilaBP._obter(IdFilaCarga, IdEmpresa)

            If _CargaFilaBO IsNot Nothing Then
                _CargaFilaBO.IcSincronizando = True
                _CargaFilaBO.DefinirBDados(LocalBDados)
                ' No save happens when the server returned Nothing.
                _CargaFilaBO._salvar()
            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CargaFila", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Rethrows only for the two connection messages; everything else returns False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one CartaFrete row from server to local, keyed by IdEmpresa then IdOrigem.
    ''' </summary>
    Private Function _receberCartaFrete(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CartaFreteBP As CartaFreteBP
        Dim _CartaFreteBPLocal As CartaFreteBP
        Dim _CartaFreteBO As CartaFreteBO = Nothing
        Try
            _CartaFreteBP = New CartaFreteBP(ServidorBDados, usuarioVO)
            _CartaFreteBPLocal = New CartaFreteBP(LocalBDados, usuarioVO)
            _CartaFreteBO = New CartaFreteBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdEmpresa As Integer
            Dim IdOrigem As Integer
            ' "1;20" gives IdEmpresa 1 and IdOrigem 20.
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(0)
            IdOrigem = DsChaveSeparadaPorPontoevirgula(1)
            _CartaFreteBO = _CartaFreteBP._obter(IdEmpresa, IdOrigem)

            If _CartaFreteBO IsNot Nothing Then
                _CartaFreteBO.IcSincronizando = True
                _CartaFreteBO.DefinirBDados(LocalBDados)
                _CartaFreteBO._salvar()
            End If


            ' After this call the server no longer lists the change.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CartaFrete", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brings one Cartao row from server to local, keyed by IdEmpresa, IdMovimento and IdCartao.
    ''' </summary>
    Private Function _receberCartao(SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim _CartaoBP As CartaoBP
        Dim _CartaoBPLocal As CartaoBP
        Dim _CartaoBO As CartaoBO = Nothing
        Try
            _CartaoBP = New CartaoBP(ServidorBDados, usuarioVO)
            _CartaoBPLocal = New CartaoBP(LocalBDados, usuarioVO)
            _CartaoBO = New CartaoBO(LocalBDados)

            Dim DsChaveSeparadaPorPontoevirgula As String() = SincronizacaoBO.DsChave.Split(CChar(";"))

            Dim IdEmpresa As Integer
            Dim IdMovimento As Integer
            Dim IdCartao As Integer
            ' "1;40;3" gives empresa 1, movimento 40 and cartao 3. With only two fields, index 2
            ' is out of range and the method returns False.
            IdEmpresa = DsChaveSeparadaPorPontoevirgula(0)
            IdMovimento = DsChaveSeparadaPorPontoevirgula(1)
            IdCartao = DsChaveSeparadaPorPontoevirgula(2)
            ' Three-argument lookup on the server BP, in the same field order as DsChave.
            _CartaoBO = _CartaoBP._obter(IdEmpresa, IdMovimento, IdCartao)

            If _CartaoBO IsNot Nothing Then
                _CartaoBO.IcSincronizando = True
                _CartaoBO.DefinirBDados(LocalBDados)
                _CartaoBO._salvar()
            End If


            ' Last step; on success the method reports True to the caller.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Cartao", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A lost connection propagates to the caller so the run can stop. Other errors are
            ' reported and return False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw
            Else
                Return False
            End If
        End Try
    End Function

#End Region

End Class
