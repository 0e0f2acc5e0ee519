' Copies single records from the server database into the local one, one private function per
' table, each driven by a sync queue entry held on the server. Each function splits the entry's
' DsChave on semicolons into that table's key parts and loads the matching record through a
' business-process object bound to ServidorBDados. It then rebinds that record to LocalBDados and
' saves it, deletes the queue entry through _excluirSincronizacaoServidor, and returns True. Any
' exception is reported through the Andamento event and written with LogErrosEmTxt.
' Lost-connection errors are rethrown to the caller and every other error becomes a False result.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.BO
Imports BriviLio.Valor.Comum.BP
Imports Newtonsoft.Json

Partial Public Class AtualizacaoBP

#Region " Eventos "


#End Region

#Region " Métodos "

    ''' <summary>
    ''' Receives one Haver record whose DsChave has the form IdDispositivo;IdHaver. For example,
    ''' "3;150" gives LDsIdDispositivo "3" and LDsIdHaver "150". QtTotalDeRegistro and
    ''' QtRegistroProcessado are used only to fill the Andamento event when an error occurs. Returns
    ''' True once the queue entry is deleted and False for a handled error.
    ''' </summary>
    Private Function _receberHaver(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As HaverBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As HaverBP = New HaverBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As HaverBP = New HaverBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New HaverBO(LocalBDados)

            ' Splits on the semicolon character. Parts beyond the ones read below are ignored. A
            ' key with fewer parts makes the indexing throw, which lands in the Catch and returns
            ' False before the queue entry is deleted.
            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdDispositivo As String = LArSincronizacaoChave(0)
            Dim LDsIdHaver As String = LArSincronizacaoChave(1)

            ' The lookup runs against the server database. Nothing means the record is not there,
            ' and then nothing is written locally.
            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdDispositivo, LDsIdHaver)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                ' The object was obtained through the server-bound business process, so it is
                ' flagged IcSincronizando and rebound to LocalBDados. This makes the following
                ' _salvar write into the local database rather than back to the server.
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' The queue entry is deleted whether or not the record was found on the server, but
            ' only after the save completed. If _obter or _salvar throws, this line is skipped and
            ' the entry stays on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            ' Reports the failure with the counts passed in, so the listener sees which position
            ' out of how many failed. Then logs the full exception under the "Sincronizacao"
            ' category.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Haver", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' Only the two lost-connection messages propagate: a closed connection, or a TCP
            ' connection forcibly cancelled by the remote host. Matching is on the exact
            ' Portuguese text, so the same condition reported in another language, or any other
            ' error, falls through to Return False.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            ' False means the queue entry was left in place on the server, since deletion happens
            ' only on the success path.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for HistoricoChequeTroco, keyed SEQ;DataEmissaoDocumento;SequenciaNota. The
    ''' emission date is handed to _obter as the raw text taken from the key, so its format must be
    ''' what that lookup accepts.
    ''' </summary>
    Private Function _receberHistoricoChequeTroco(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As HistoricoChequeTrocoBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As HistoricoChequeTrocoBP = New HistoricoChequeTrocoBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As HistoricoChequeTrocoBP = New HistoricoChequeTrocoBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New HistoricoChequeTrocoBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsSEQ As String = LArSincronizacaoChave(0)
            Dim LDsDataEmissaoDocumento As String = LArSincronizacaoChave(1)
            Dim LDsSequenciaNota As String = LArSincronizacaoChave(2)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsSEQ, LDsDataEmissaoDocumento, LDsSequenciaNota)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' Reached only after the lookup and any local save finished without throwing. A
            ' missing server record still consumes the entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela HistoricoChequeTroco", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' A closed or remotely cancelled connection is rethrown so the caller stops using the
            ' connection. Every other error is swallowed here after being reported and logged.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' HorarioTrabalho keyed IdFuncionario;IdDiaSemana. For example, "12;4" gives LDsIdFuncionario
    ''' "12" and LDsIdDiaSemana "4". A key without the second part throws inside the Try, so the
    ''' function returns False and the entry is kept.
    ''' </summary>
    Private Function _receberHorarioTrabalho(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As HorarioTrabalhoBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As HorarioTrabalhoBP = New HorarioTrabalhoBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As HorarioTrabalhoBP = New HorarioTrabalhoBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New HorarioTrabalhoBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdFuncionario As String = LArSincronizacaoChave(0)
            Dim LDsIdDiaSemana As String = LArSincronizacaoChave(1)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdFuncionario, LDsIdDiaSemana)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' Deleting after the save means a crash between the two steps leaves the entry queued
            ' even though the local row was already written.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela HorarioTrabalho", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' Same two lost-connection texts as the other tables; they are the only errors that
            ' leave this function as exceptions.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' IdentificacaoDoCliente keyed IdDispositivo;LocalTrabalho;IdentificacaoDoCliente. The split
    ''' breaks on every semicolon, so a client identification containing ';' would be cut at the
    ''' first one and the rest ignored.
    ''' </summary>
    Private Function _receberIdentificacaoDoCliente(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As IdentificacaoDoClienteBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As IdentificacaoDoClienteBP = New IdentificacaoDoClienteBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As IdentificacaoDoClienteBP = New IdentificacaoDoClienteBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New IdentificacaoDoClienteBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdDispositivo As String = LArSincronizacaoChave(0)
            Dim LDsLocalTrabalho As String = LArSincronizacaoChave(1)
            Dim LDsIdentificacaoDoCliente As String = LArSincronizacaoChave(2)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdDispositivo, LDsLocalTrabalho, LDsIdentificacaoDoCliente)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' The entry is removed using IdSincronizacao, not DsChave, so the key text plays no
            ' part in deletion.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela IdentificacaoDoCliente", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' Error reported and logged first, then rethrown only for a dropped connection.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' IdentificacaoECF keyed IdDispositivo;IdImpressora;NumeroSerieECF. For example, "1;2;ABC"
    ''' passes "1", "2" and "ABC" to _obter in that order.
    ''' </summary>
    Private Function _receberIdentificacaoECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As IdentificacaoECFBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As IdentificacaoECFBP = New IdentificacaoECFBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As IdentificacaoECFBP = New IdentificacaoECFBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New IdentificacaoECFBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdDispositivo As String = LArSincronizacaoChave(0)
            Dim LDsIdImpressora As String = LArSincronizacaoChave(1)
            Dim LDsNumeroSerieECF As String = LArSincronizacaoChave(2)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdDispositivo, LDsIdImpressora, LDsNumeroSerieECF)

            ' A record missing on the server is skipped silently; no event is raised for it.
            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela IdentificacaoECF", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' Only the closed-connection and forcibly-cancelled-connection texts escape as
            ' exceptions; anything else returns False below.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' ImportacaoXML keyed SEQ;ChaveDeAcesso. For example, "9;K" gives LDsSEQ "9" and
    ''' LDsChaveDeAcesso "K".
    ''' </summary>
    Private Function _receberImportacaoXML(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As ImportacaoXMLBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As ImportacaoXMLBP = New ImportacaoXMLBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As ImportacaoXMLBP = New ImportacaoXMLBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New ImportacaoXMLBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsSEQ As String = LArSincronizacaoChave(0)
            Dim LDsChaveDeAcesso As String = LArSincronizacaoChave(1)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsSEQ, LDsChaveDeAcesso)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' Runs only when no exception occurred above, including when _obter returned Nothing.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ImportacaoXML", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' ImportacaoXMLItem keyed SeqImpXml;ChaveDeAcesso;SequenciaDoItem. All three parts are
    ''' required; a two-part key throws on index 2 and the function returns False.
    ''' </summary>
    Private Function _receberImportacaoXMLItem(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As ImportacaoXMLItemBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As ImportacaoXMLItemBP = New ImportacaoXMLItemBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As ImportacaoXMLItemBP = New ImportacaoXMLItemBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New ImportacaoXMLItemBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsSeqImpXml As String = LArSincronizacaoChave(0)
            Dim LDsChaveDeAcesso As String = LArSincronizacaoChave(1)
            Dim LDsSequenciaDoItem As String = LArSincronizacaoChave(2)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsSeqImpXml, LDsChaveDeAcesso, LDsSequenciaDoItem)

            ' Each item is received independently by its own queue entry. This function does not
            ' touch any other item.
            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ImportacaoXMLItem", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' Connection loss propagates; any other failure on this item leaves its entry queued
            ' and returns False.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Imposto keyed IdImposto;Descricao. Because the description is part of the key, a description
    ''' containing a semicolon splits further. For example, "5;A;B" passes only "A" as LDsDescricao
    ''' to _obter.
    ''' </summary>
    Private Function _receberImposto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As ImpostoBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As ImpostoBP = New ImpostoBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As ImpostoBP = New ImpostoBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New ImpostoBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdImposto As String = LArSincronizacaoChave(0)
            Dim LDsDescricao As String = LArSincronizacaoChave(1)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdImposto, LDsDescricao)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' The entry is consumed once the lookup and optional local save succeed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Imposto", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' ImpostoFecombustiveis keyed SEQ;CodigoCUF. For example, "2;35" gives LDsSEQ "2" and
    ''' LDsCodigoCUF "35", both as strings.
    ''' </summary>
    Private Function _receberImpostoFecombustiveis(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As ImpostoFecombustiveisBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As ImpostoFecombustiveisBP = New ImpostoFecombustiveisBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As ImpostoFecombustiveisBP = New ImpostoFecombustiveisBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New ImpostoFecombustiveisBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsSEQ As String = LArSincronizacaoChave(0)
            Dim LDsCodigoCUF As String = LArSincronizacaoChave(1)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsSEQ, LDsCodigoCUF)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' The deletion call itself sits inside the Try. If it throws, the local save has
            ' already happened but the function returns False or rethrows.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ImpostoFecombustiveis", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' InsumoProducao keyed IdProduto;IdInsumo;IdDispositivo. Here the device id is the last part,
    ''' while Haver, IdentificacaoDoCliente and IdentificacaoECF read it from the first, so the part
    ''' order is specific to each table.
    ''' </summary>
    Private Function _receberInsumoProducao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As InsumoProducaoBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As InsumoProducaoBP = New InsumoProducaoBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As InsumoProducaoBP = New InsumoProducaoBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New InsumoProducaoBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdProduto As String = LArSincronizacaoChave(0)
            Dim LDsIdInsumo As String = LArSincronizacaoChave(1)
            Dim LDsIdDispositivo As String = LArSincronizacaoChave(2)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdProduto, LDsIdInsumo, LDsIdDispositivo)

            ' The save targets the local database because the server-loaded object is rebound
            ' before _salvar.
            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela InsumoProducao", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' A dropped or remotely cancelled connection is rethrown; other errors fall through to
            ' False.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' InventarioDeEstoque keyed IdInventario;Descricao. As with Imposto, a semicolon inside the
    ''' description would shorten LDsDescricao to the text before it.
    ''' </summary>
    Private Function _receberInventarioDeEstoque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As InventarioDeEstoqueBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As InventarioDeEstoqueBP = New InventarioDeEstoqueBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As InventarioDeEstoqueBP = New InventarioDeEstoqueBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New InventarioDeEstoqueBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdInventario As String = LArSincronizacaoChave(0)
            Dim LDsDescricao As String = LArSincronizacaoChave(1)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdInventario, LDsDescricao)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' Executed only on the success path, so a failure anywhere above keeps this entry on
            ' the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            ' The table label in the event text is the only thing telling the listener that the
            ' failure came from InventarioDeEstoque.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela InventarioDeEstoque", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' ItemComboProduto keyed IdCombo;IdProduto;ItemDoCombo. For example, "8;120;1" gives
    ''' LDsIdCombo "8", LDsIdProduto "120" and LDsItemDoCombo "1".
    ''' </summary>
    Private Function _receberItemComboProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim LBoSincronizacaoServidorBO As ItemComboProdutoBO = Nothing

        Try
            Dim LBpSincronizacaoServidor As ItemComboProdutoBP = New ItemComboProdutoBP(ServidorBDados, usuarioVO)
            Dim LBpSincronizacaoLocal As ItemComboProdutoBP = New ItemComboProdutoBP(LocalBDados, usuarioVO)

            LBoSincronizacaoServidorBO = New ItemComboProdutoBO(LocalBDados)

            Dim LArSincronizacaoChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim LDsIdCombo As String = LArSincronizacaoChave(0)
            Dim LDsIdProduto As String = LArSincronizacaoChave(1)
            Dim LDsItemDoCombo As String = LArSincronizacaoChave(2)

            LBoSincronizacaoServidorBO = LBpSincronizacaoServidor._obter(LDsIdCombo, LDsIdProduto, LDsItemDoCombo)

            If LBoSincronizacaoServidorBO IsNot Nothing Then
                LBoSincronizacaoServidorBO.IcSincronizando = True
                LBoSincronizacaoServidorBO.DefinirBDados(LocalBDados)
                LBoSincronizacaoServidorBO._salvar()
            End If

            ' The entry is removed even when the combo item was not found on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch LxErro As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemComboProduto", LxErro.Message, BriviLio.Valor.Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", LxErro.Message, LxErro)

            ' Lost-connection messages are rethrown to the caller; every other exception, already
            ' reported and logged, is turned into False below.
            If (LxErro.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse _
               Not (LxErro.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw LxErro
            End If

            ' The entry is still queued on the server after this result.
            Return False
        End Try
    End Function

#End Region

End Class
