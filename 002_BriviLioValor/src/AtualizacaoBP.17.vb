' Copies single records from the server database into the local database, one method per table,
' each driven by a pending synchronization entry whose DsChave holds the record's key fields
' joined by semicolons. Each method splits that key, loads the record through a BP bound to
' ServidorBDados, rebinds the loaded object to LocalBDados with IcSincronizando on and saves it,
' then deletes the entry on the server with _excluirSincronizacaoServidor. True means the entry
' was consumed. On failure the error goes out through the Andamento event and the text log; the
' two connection-loss messages are rethrown, and anything else yields False with the server entry
' left in place. All methods share ServidorBDados, LocalBDados and usuarioVO from the rest of the
' class.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum
Imports System.Transactions

Partial Public Class AtualizacaoBP

#Region "EVENTOS"
#End Region

    ''' <summary>
    ''' Receives one LayoutCheque record whose key is a single field: DsChave "42" gives
    ''' IdLayoutCheque "42", and any further semicolon-separated fields are ignored. The two Qt
    ''' counters are used only for the Andamento progress event. Returns True once the server entry
    ''' is deleted, even when the record no longer exists on the server.
    ''' </summary>
    Private Function _receberLayoutCheque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LayoutChequeBO As LayoutChequeBO = Nothing
        Try
            Dim LayoutChequeBPServer As New LayoutChequeBP(ServidorBDados, usuarioVO)
            Dim LayoutChequeBPCliente As New LayoutChequeBP(LocalBDados, usuarioVO)
            LayoutChequeBO = New LayoutChequeBO(LocalBDados)
            ' The key fields are read by position, so their order in DsChave must match the
            ' parameter order of the matching _obter call.
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdLayoutCheque As String = campos(0)
            ' The object comes back bound to the server database. If _obter returns Nothing, the
            ' record is gone on the server, and nothing is written or removed locally.
            LayoutChequeBO = LayoutChequeBPServer._obter(IdLayoutCheque)
            If Not LayoutChequeBO Is Nothing Then
                LayoutChequeBO.IcSincronizando = True
                ' Rebinding to LocalBDados is what makes the following _salvar write to the local
                ' database instead of back to the server. The flag is set before this so the save
                ' runs with it on.
                LayoutChequeBO.DefinirBDados(LocalBDados)
                LayoutChequeBO._salvar()
            End If
            ' The entry is deleted only after the local save has finished without error, so a
            ' failed save leaves it on the server. If this delete itself throws, the local save
            ' has already happened but the entry remains.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Progress is reported with the current counters and the exception text under
            ' InformacoesAdicionais, so the listener sees the failure even when the method goes on
            ' to return False.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LayoutCheque", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            ' Every failure is also written to the text log under the Sincronizacao category,
            ' together with the full exception.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Only the two connection messages checked above propagate. The match is on exact
                ' localized text, so a connection failure worded differently falls through to
                ' False.
                Throw ex
            End If
            ' False marks this entry as not processed while leaving it on the server.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LayOutNotaFiscalSaida record keyed by a single field, using the same fetch,
    ''' rebind, save and delete sequence as _receberLayoutCheque. For example, DsChave "7" loads
    ''' IdLayOutNotaFiscalSaida "7" from the server.
    ''' </summary>
    Private Function _receberLayOutNotaFiscalSaida(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LayOutNotaFiscalSaidaBO As LayOutNotaFiscalSaidaBO = Nothing
        Try
            Dim LayOutNotaFiscalSaidaBPServer As New LayOutNotaFiscalSaidaBP(ServidorBDados, usuarioVO)
            Dim LayOutNotaFiscalSaidaBPCliente As New LayOutNotaFiscalSaidaBP(LocalBDados, usuarioVO)
            LayOutNotaFiscalSaidaBO = New LayOutNotaFiscalSaidaBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdLayOutNotaFiscalSaida As String = campos(0)
            ' Nothing here means there is no matching record on the server. The method then skips
            ' the save but still deletes the entry and returns True.
            LayOutNotaFiscalSaidaBO = LayOutNotaFiscalSaidaBPServer._obter(IdLayOutNotaFiscalSaida)
            If Not LayOutNotaFiscalSaidaBO Is Nothing Then
                LayOutNotaFiscalSaidaBO.IcSincronizando = True
                LayOutNotaFiscalSaidaBO.DefinirBDados(LocalBDados)
                LayOutNotaFiscalSaidaBO._salvar()
            End If
            ' This is reached only when the lookup and any save succeeded. An exception in either
            ' step leaves the entry on the server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LayOutNotaFiscalSaida", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Connection-loss errors reach the caller as exceptions instead of being turned
                ' into a False result.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one Lembrete record with a two-part key: DsChave "15;3" gives IdLembrete "15" and
    ''' Seq "3", both passed to _obter as strings.
    ''' </summary>
    Private Function _receberLembrete(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LembreteBO As LembreteBO = Nothing
        Try
            Dim LembreteBPServer As New LembreteBP(ServidorBDados, usuarioVO)
            Dim LembreteBPCliente As New LembreteBP(LocalBDados, usuarioVO)
            LembreteBO = New LembreteBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdLembrete As String = campos(0)
            ' A DsChave with only one field, such as "15", makes campos(1) throw. That message
            ' matches neither connection text, so the method returns False and the entry stays on
            ' the server.
            Dim Seq As String = campos(1)
            LembreteBO = LembreteBPServer._obter(IdLembrete, Seq)
            If Not LembreteBO Is Nothing Then
                LembreteBO.IcSincronizando = True
                LembreteBO.DefinirBDados(LocalBDados)
                LembreteBO._salvar()
            End If
            ' Deleting by IdSincronizacao removes only this one entry, regardless of its key
            ' contents.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Lembrete", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one Lmc record keyed by company, ECF equipment and movement date, in that order.
    ''' DsChave "1;4;…" passes "1" and "4" as the first two parts.
    ''' </summary>
    Private Function _receberLmc(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LmcBO As LmcBO = Nothing
        Try
            Dim LmcBPServer As New LmcBP(ServidorBDados, usuarioVO)
            Dim LmcBPCliente As New LmcBP(LocalBDados, usuarioVO)
            LmcBO = New LmcBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = campos(0)
            Dim IdEquipamentoECF As String = campos(1)
            Dim DtMovimento As String = campos(2)
            ' All three key parts stay strings. Any conversion, including of the movement-date
            ' text, happens inside _obter and not here.
            LmcBO = LmcBPServer._obter(IdEmpresa, IdEquipamentoECF, DtMovimento)
            If Not LmcBO Is Nothing Then
                LmcBO.IcSincronizando = True
                LmcBO.DefinirBDados(LocalBDados)
                LmcBO._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Lmc", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Rethrown only for the two connection messages. An Lmc key with fewer than three
                ' fields returns False instead.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LmcEmAndamento record. The key layout (company; ECF equipment; movement date)
    ''' and the handling match _receberLmc; only the BP and BO types differ.
    ''' </summary>
    Private Function _receberLmcEmAndamento(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LmcEmAndamentoBO As LmcEmAndamentoBO = Nothing
        Try
            Dim LmcEmAndamentoBPServer As New LmcEmAndamentoBP(ServidorBDados, usuarioVO)
            Dim LmcEmAndamentoBPCliente As New LmcEmAndamentoBP(LocalBDados, usuarioVO)
            LmcEmAndamentoBO = New LmcEmAndamentoBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = campos(0)
            Dim IdEquipamentoECF As String = campos(1)
            Dim DtMovimento As String = campos(2)
            ' The record is looked up on the server by all three parts. A missing match leads to
            ' deletion of the entry without any local write.
            LmcEmAndamentoBO = LmcEmAndamentoBPServer._obter(IdEmpresa, IdEquipamentoECF, DtMovimento)
            If Not LmcEmAndamentoBO Is Nothing Then
                LmcEmAndamentoBO.IcSincronizando = True
                LmcEmAndamentoBO.DefinirBDados(LocalBDados)
                LmcEmAndamentoBO._salvar()
            End If
            ' The entry is cleared only after the local copy has been saved.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LmcEmAndamento", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LogDocumentoEmitidoECF record with the longest key here: four fields, namely
    ''' equipment, movement date and two parameter numbers, in that order.
    ''' </summary>
    Private Function _receberLogDocumentoEmitidoECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogDocumentoEmitidoECFBO As LogDocumentoEmitidoECFBO = Nothing
        Try
            Dim LogDocumentoEmitidoECFBPServer As New LogDocumentoEmitidoECFBP(ServidorBDados, usuarioVO)
            Dim LogDocumentoEmitidoECFBPCliente As New LogDocumentoEmitidoECFBP(LocalBDados, usuarioVO)
            LogDocumentoEmitidoECFBO = New LogDocumentoEmitidoECFBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEquipamento As String = campos(0)
            Dim DtMovimento As String = campos(1)
            Dim NrParametro1 As String = campos(2)
            ' Reading index 3 requires at least four fields in DsChave. A three-field key fails
            ' here, before either database is touched, and the method returns False.
            Dim NrParametro2 As String = campos(3)
            LogDocumentoEmitidoECFBO = LogDocumentoEmitidoECFBPServer._obter(IdEquipamento, DtMovimento, NrParametro1, NrParametro2)
            If Not LogDocumentoEmitidoECFBO Is Nothing Then
                LogDocumentoEmitidoECFBO.IcSincronizando = True
                LogDocumentoEmitidoECFBO.DefinirBDados(LocalBDados)
                LogDocumentoEmitidoECFBO._salvar()
            End If
            ' The entry is removed after a successful save, or after a server lookup that found
            ' nothing.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogDocumentoEmitidoECF", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LogFechamentoDiario record keyed by ECF equipment and movement date. For
    ''' example, a two-field DsChave whose first field is "5" looks up equipment "5" for that
    ''' movement date.
    ''' </summary>
    Private Function _receberLogFechamentoDiario(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogFechamentoDiarioBO As LogFechamentoDiarioBO = Nothing
        Try
            Dim LogFechamentoDiarioBPServer As New LogFechamentoDiarioBP(ServidorBDados, usuarioVO)
            Dim LogFechamentoDiarioBPCliente As New LogFechamentoDiarioBP(LocalBDados, usuarioVO)
            LogFechamentoDiarioBO = New LogFechamentoDiarioBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEquipamentoECF As String = campos(0)
            Dim DtMovimento As String = campos(1)
            ' Only the first two fields are used; a longer DsChave is accepted and its extra
            ' fields are ignored.
            LogFechamentoDiarioBO = LogFechamentoDiarioBPServer._obter(IdEquipamentoECF, DtMovimento)
            If Not LogFechamentoDiarioBO Is Nothing Then
                LogFechamentoDiarioBO.IcSincronizando = True
                LogFechamentoDiarioBO.DefinirBDados(LocalBDados)
                LogFechamentoDiarioBO._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogFechamentoDiario", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' A rethrow here skips Return False, so the caller gets the exception instead of a
                ' result.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LogLiberacaoBico record keyed by equipment and NrBico. DsChave "8;2" gives
    ''' IdEquipamento "8" and NrBico "2".
    ''' </summary>
    Private Function _receberLogLiberacaoBico(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogLiberacaoBicoBO As LogLiberacaoBicoBO = Nothing
        Try
            Dim LogLiberacaoBicoBPServer As New LogLiberacaoBicoBP(ServidorBDados, usuarioVO)
            Dim LogLiberacaoBicoBPCliente As New LogLiberacaoBicoBP(LocalBDados, usuarioVO)
            LogLiberacaoBicoBO = New LogLiberacaoBicoBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEquipamento As String = campos(0)
            Dim NrBico As String = campos(1)
            ' Both parts are passed as text. A record missing on the server still counts as done
            ' and its entry is deleted.
            LogLiberacaoBicoBO = LogLiberacaoBicoBPServer._obter(IdEquipamento, NrBico)
            If Not LogLiberacaoBicoBO Is Nothing Then
                LogLiberacaoBicoBO.IcSincronizando = True
                LogLiberacaoBicoBO.DefinirBDados(LocalBDados)
                LogLiberacaoBicoBO._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogLiberacaoBico", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Only the two connection-loss texts are rethrown. Other errors, such as a short
                ' key, are logged and turned into False.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LogNtkConvencional record keyed by IdLogRecebimento and NrNsuRecebimento.
    ''' DsChave "300;1234" gives "300" and "1234".
    ''' </summary>
    Private Function _receberLogNtkConvencional(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogNtkConvencionalBO As LogNtkConvencionalBO = Nothing
        Try
            Dim LogNtkConvencionalBPServer As New LogNtkConvencionalBP(ServidorBDados, usuarioVO)
            Dim LogNtkConvencionalBPCliente As New LogNtkConvencionalBP(LocalBDados, usuarioVO)
            LogNtkConvencionalBO = New LogNtkConvencionalBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdLogRecebimento As String = campos(0)
            Dim NrNsuRecebimento As String = campos(1)
            ' The two-part key identifies one receipt log row on the server. Nothing found means
            ' the entry is still consumed.
            LogNtkConvencionalBO = LogNtkConvencionalBPServer._obter(IdLogRecebimento, NrNsuRecebimento)
            If Not LogNtkConvencionalBO Is Nothing Then
                LogNtkConvencionalBO.IcSincronizando = True
                LogNtkConvencionalBO.DefinirBDados(LocalBDados)
                LogNtkConvencionalBO._salvar()
            End If
            ' If this delete fails with a non-connection error, the local row is already saved but
            ' the method returns False.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogNtkConvencional", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LogNtkPosWeb record. Its key layout (IdLogRecebimento; NrNsuRecebimento) is the
    ''' same as for _receberLogNtkConvencional; only the BP and BO types differ.
    ''' </summary>
    Private Function _receberLogNtkPosWeb(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogNtkPosWebBO As LogNtkPosWebBO = Nothing
        Try
            Dim LogNtkPosWebBPServer As New LogNtkPosWebBP(ServidorBDados, usuarioVO)
            Dim LogNtkPosWebBPCliente As New LogNtkPosWebBP(LocalBDados, usuarioVO)
            LogNtkPosWebBO = New LogNtkPosWebBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdLogRecebimento As String = campos(0)
            Dim NrNsuRecebimento As String = campos(1)
            ' A key such as "300;1234" splits into the two parts in order. A single-field key
            ' throws on campos(1) and ends in False.
            LogNtkPosWebBO = LogNtkPosWebBPServer._obter(IdLogRecebimento, NrNsuRecebimento)
            If Not LogNtkPosWebBO Is Nothing Then
                LogNtkPosWebBO.IcSincronizando = True
                LogNtkPosWebBO.DefinirBDados(LocalBDados)
                LogNtkPosWebBO._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogNtkPosWeb", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Connection-loss messages propagate. Everything else is reported through
                ' Andamento and the log, then returns False.
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LogPrecoProduto record keyed by company, product and log date, in that order.
    ''' DsChave "1;55;…" passes IdEmpresa "1" and IdProduto "55" as the first two parts.
    ''' </summary>
    Private Function _receberLogPrecoProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogPrecoProdutoBO As LogPrecoProdutoBO = Nothing
        Try
            Dim LogPrecoProdutoBPServer As New LogPrecoProdutoBP(ServidorBDados, usuarioVO)
            Dim LogPrecoProdutoBPCliente As New LogPrecoProdutoBP(LocalBDados, usuarioVO)
            LogPrecoProdutoBO = New LogPrecoProdutoBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = campos(0)
            Dim IdProduto As String = campos(1)
            Dim DtLog As String = campos(2)
            ' DtLog is handed over as raw text. How it is interpreted is up to _obter.
            LogPrecoProdutoBO = LogPrecoProdutoBPServer._obter(IdEmpresa, IdProduto, DtLog)
            If Not LogPrecoProdutoBO Is Nothing Then
                LogPrecoProdutoBO.IcSincronizando = True
                LogPrecoProdutoBO.DefinirBDados(LocalBDados)
                LogPrecoProdutoBO._salvar()
            End If
            ' Deletion follows the save, so a failed local save leaves this price-log entry
            ' pending on the server.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogPrecoProduto", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one LogSiTefConvencional record, with the same two-part key layout
    ''' (IdLogRecebimento; NrNsuRecebimento) as the Ntk receive methods.
    ''' </summary>
    Private Function _receberLogSiTefConvencional(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim LogSiTefConvencionalBO As LogSiTefConvencionalBO = Nothing
        Try
            Dim LogSiTefConvencionalBPServer As New LogSiTefConvencionalBP(ServidorBDados, usuarioVO)
            Dim LogSiTefConvencionalBPCliente As New LogSiTefConvencionalBP(LocalBDados, usuarioVO)
            LogSiTefConvencionalBO = New LogSiTefConvencionalBO(LocalBDados)
            Dim campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdLogRecebimento As String = campos(0)
            Dim NrNsuRecebimento As String = campos(1)
            ' The lookup uses both parts. A match is rebound to LocalBDados and saved locally with
            ' IcSincronizando set.
            LogSiTefConvencionalBO = LogSiTefConvencionalBPServer._obter(IdLogRecebimento, NrNsuRecebimento)
            If Not LogSiTefConvencionalBO Is Nothing Then
                LogSiTefConvencionalBO.IcSincronizando = True
                LogSiTefConvencionalBO.DefinirBDados(LocalBDados)
                LogSiTefConvencionalBO._salvar()
            End If
            ' Consuming the entry here ends the handling for this record. Returning True tells the
            ' caller it needs no further work.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela LogSiTefConvencional", ex.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.InformacoesAdicionais, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            'Caso a mensagem abaixa ocorra geralmente não foi possível conectar ao servidor
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' As in every method here, only these two connection texts escape as exceptions.
                Throw ex
            End If
            ' False leaves the server entry intact.
            Return False
        End Try
    End Function
End Class
