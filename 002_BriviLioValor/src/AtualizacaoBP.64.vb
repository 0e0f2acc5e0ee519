Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP


#Region "Delegates"

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Sends one locally created TipoRecebimentoECF record to the server and clears its pending
    ''' entry. The key has one part, the Id. Returns True when the entry was handled and False
    ''' on an error that was reported and logged. Connection loss is rethrown instead.
    ''' </summary>
    Private Function _enviarTipoRecebimentoECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TipoRecebimentoECFBOLocal As TipoRecebimentoECFBO = Nothing
            Dim TipoRecebimentoECFBPLocal As New TipoRecebimentoECFBP(LocalBDados, usuarioVO)
            Dim TipoRecebimentoECFBPServidor As New TipoRecebimentoECFBP(ServidorBDados, usuarioVO)
            Dim TipoRecebimentoECFBOServidor As New TipoRecebimentoECFBO(TipoRecebimentoECFBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTipoRecebimentoECF() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdTipoRecebimentoECF As String = arrIdTipoRecebimentoECF(0)

            ' A key with no ';' still splits into one element, so index 0 always exists. A
            ' Nothing DsChave throws inside the Try and ends in Return False.
            TipoRecebimentoECFBOLocal = TipoRecebimentoECFBPLocal._obter(IdTipoRecebimentoECF)

            ' Nothing here means the record is gone from the local database. No save is
            ' attempted, but the pending entry below is still removed.
            If Not TipoRecebimentoECFBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TipoRecebimentoECFBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TipoRecebimentoECFBOLocal.DefinirBDados(TipoRecebimentoECFBPServidor.BDados)
                ' An exception from this save skips the deletion below and goes to the catch.
                ' The entry then stays pending.
                TipoRecebimentoECFBOLocal._salvar()

            End If

            ' The pending entry is removed only after _salvar returned without error, so a
            ' failed save leaves it for the next run. It is also removed when the local record
            ' is no longer found; that case counts as done and returns True.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' QtRegistroProcessado and QtTotalDeRegistro are used only for this error report.
            ' A successful send raises no event here.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoRecebimentoECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only a closed connection or one dropped by the remote host is rethrown, which
            ' ends the caller's run. Any other failure returns False so the remaining entries
            ' can still be sent. The test matches message text, so it works only while the
            ' database messages carry exactly these strings.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key has one part, the Id. Further parts are
    ''' ignored.
    ''' </summary>
    Private Function _enviarTipoRecebimentoIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TipoRecebimentoIntegracaoBOLocal As TipoRecebimentoIntegracaoBO = Nothing
            Dim TipoRecebimentoIntegracaoBPLocal As New TipoRecebimentoIntegracaoBP(LocalBDados, usuarioVO)
            Dim TipoRecebimentoIntegracaoBPServidor As New TipoRecebimentoIntegracaoBP(ServidorBDados, usuarioVO)
            Dim TipoRecebimentoIntegracaoBOServidor As New TipoRecebimentoIntegracaoBO(TipoRecebimentoIntegracaoBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTipoRecebimento() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdTipoRecebimento As String = arrIdTipoRecebimento(0)

            TipoRecebimentoIntegracaoBOLocal = TipoRecebimentoIntegracaoBPLocal._obter(IdTipoRecebimento)

            If Not TipoRecebimentoIntegracaoBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TipoRecebimentoIntegracaoBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TipoRecebimentoIntegracaoBOLocal.DefinirBDados(TipoRecebimentoIntegracaoBPServidor.BDados)
                TipoRecebimentoIntegracaoBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoRecebimentoIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key has one part, IdTipoSaidaCheque.
    ''' </summary>
    Private Function _enviarTipoSaidaCheque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TipoSaidaChequeBOLocal As TipoSaidaChequeBO = Nothing
            Dim TipoSaidaChequeBPLocal As New TipoSaidaChequeBP(LocalBDados, usuarioVO)
            Dim TipoSaidaChequeBPServidor As New TipoSaidaChequeBP(ServidorBDados, usuarioVO)
            Dim TipoSaidaChequeBOServidor As New TipoSaidaChequeBO(TipoSaidaChequeBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTipoSaidaCheque() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdTipoSaidaCheque As String = arrIdTipoSaidaCheque(0)

            TipoSaidaChequeBOLocal = TipoSaidaChequeBPLocal._obter(IdTipoSaidaCheque)

            If Not TipoSaidaChequeBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TipoSaidaChequeBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TipoSaidaChequeBOLocal.DefinirBDados(TipoSaidaChequeBPServidor.BDados)
                TipoSaidaChequeBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoSaidaCheque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key is IdTipoSangria;IdGrupoUsuario and both
    ''' parts are needed for the lookup.
    ''' </summary>
    Private Function _enviarTipoSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TipoSangriaBOLocal As TipoSangriaBO = Nothing
            Dim TipoSangriaBPLocal As New TipoSangriaBP(LocalBDados, usuarioVO)
            Dim TipoSangriaBPServidor As New TipoSangriaBP(ServidorBDados, usuarioVO)
            Dim TipoSangriaBOServidor As New TipoSangriaBO(TipoSangriaBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTipoSangria() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdTipoSangria As String = arrIdTipoSangria(0)
            ' The key must hold at least two parts. With only one, this index throws, the
            ' error is reported, False is returned and the entry is kept. For "5;2",
            ' IdTipoSangria is "5" and IdGrupoUsuario is "2".
            Dim IdGrupoUsuario As String = arrIdTipoSangria(1)

            ' The lookup uses both parts, so a record under the same IdTipoSangria in another
            ' IdGrupoUsuario is not matched.
            TipoSangriaBOLocal = TipoSangriaBPLocal._obter(IdTipoSangria, IdGrupoUsuario)

            If Not TipoSangriaBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TipoSangriaBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TipoSangriaBOLocal.DefinirBDados(TipoSangriaBPServidor.BDados)
                TipoSangriaBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoSangria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key is IdTipoVenda;IdEmpresa.
    ''' </summary>
    Private Function _enviarTipoVenda(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TipoVendaBOLocal As TipoVendaBO = Nothing
            Dim TipoVendaBPLocal As New TipoVendaBP(LocalBDados, usuarioVO)
            Dim TipoVendaBPServidor As New TipoVendaBP(ServidorBDados, usuarioVO)
            Dim TipoVendaBOServidor As New TipoVendaBO(TipoVendaBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTipoVenda() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdTipoVenda As String = arrIdTipoVenda(0)
            ' A one-part key throws here and keeps the entry. For "7;1", IdTipoVenda is "7"
            ' and IdEmpresa is "1".
            Dim IdEmpresa As String = arrIdTipoVenda(1)

            TipoVendaBOLocal = TipoVendaBPLocal._obter(IdTipoVenda, IdEmpresa)

            If Not TipoVendaBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TipoVendaBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TipoVendaBOLocal.DefinirBDados(TipoVendaBPServidor.BDados)
                TipoVendaBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoVenda", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key is IdTransacaoTEF;IdCaixa.
    ''' </summary>
    Private Function _enviarTransacaoTEF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TransacaoTEFBOLocal As TransacaoTEFBO = Nothing
            Dim TransacaoTEFBPLocal As New TransacaoTEFBP(LocalBDados, usuarioVO)
            Dim TransacaoTEFBPServidor As New TransacaoTEFBP(ServidorBDados, usuarioVO)
            Dim TransacaoTEFBOServidor As New TransacaoTEFBO(TransacaoTEFBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTransacaoTEF() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdTransacaoTEF As String = arrIdTransacaoTEF(0)
            ' The parts are read by position, so the key must list IdTransacaoTEF before
            ' IdCaixa to match the argument order of _obter.
            Dim IdCaixa As String = arrIdTransacaoTEF(1)

            ' The lookup is by transaction and IdCaixa together. The same IdTransacaoTEF under
            ' another IdCaixa is a different record.
            TransacaoTEFBOLocal = TransacaoTEFBPLocal._obter(IdTransacaoTEF, IdCaixa)

            If Not TransacaoTEFBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TransacaoTEFBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TransacaoTEFBOLocal.DefinirBDados(TransacaoTEFBPServidor.BDados)
                TransacaoTEFBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TransacaoTEF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key is IdGrade;IdProduto, with no separate
    ''' id of the transfer itself.
    ''' </summary>
    Private Function _enviarTransferenciaAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TransferenciaAlmoxarifadoBOLocal As TransferenciaAlmoxarifadoBO = Nothing
            Dim TransferenciaAlmoxarifadoBPLocal As New TransferenciaAlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim TransferenciaAlmoxarifadoBPServidor As New TransferenciaAlmoxarifadoBP(ServidorBDados, usuarioVO)
            Dim TransferenciaAlmoxarifadoBOServidor As New TransferenciaAlmoxarifadoBO(TransferenciaAlmoxarifadoBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTransferenciaAlmoxarifado() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdGrade As String = arrIdTransferenciaAlmoxarifado(0)
            ' Position decides meaning: "4;90" gives IdGrade "4" and IdProduto "90". A
            ' reversed key looks up a different pair.
            Dim IdProduto As String = arrIdTransferenciaAlmoxarifado(1)

            ' If no record matches this pair, nothing is sent, but the entry is still cleared.
            TransferenciaAlmoxarifadoBOLocal = TransferenciaAlmoxarifadoBPLocal._obter(IdGrade, IdProduto)

            If Not TransferenciaAlmoxarifadoBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TransferenciaAlmoxarifadoBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TransferenciaAlmoxarifadoBOLocal.DefinirBDados(TransferenciaAlmoxarifadoBPServidor.BDados)
                TransferenciaAlmoxarifadoBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TransferenciaAlmoxarifado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key is IdBancoConta;IdBancoContaDestino.
    ''' </summary>
    Private Function _enviarTransferenciaBanco(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TransferenciaBancoBOLocal As TransferenciaBancoBO = Nothing
            Dim TransferenciaBancoBPLocal As New TransferenciaBancoBP(LocalBDados, usuarioVO)
            Dim TransferenciaBancoBPServidor As New TransferenciaBancoBP(ServidorBDados, usuarioVO)
            Dim TransferenciaBancoBOServidor As New TransferenciaBancoBO(TransferenciaBancoBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTransferenciaBanco() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdBancoConta As String = arrIdTransferenciaBanco(0)
            ' The first part is always taken as IdBancoConta and the second as
            ' IdBancoContaDestino. The key must keep that order.
            Dim IdBancoContaDestino As String = arrIdTransferenciaBanco(1)

            ' If no record matches this pair, nothing is sent, but the entry is still cleared.
            TransferenciaBancoBOLocal = TransferenciaBancoBPLocal._obter(IdBancoConta, IdBancoContaDestino)

            If Not TransferenciaBancoBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TransferenciaBancoBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TransferenciaBancoBOLocal.DefinirBDados(TransferenciaBancoBPServidor.BDados)
                TransferenciaBancoBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TransferenciaBanco", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key has one part, IdPessoa.
    ''' </summary>
    Private Function _enviarTransportador(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TransportadorBOLocal As TransportadorBO = Nothing
            Dim TransportadorBPLocal As New TransportadorBP(LocalBDados, usuarioVO)
            Dim TransportadorBPServidor As New TransportadorBP(ServidorBDados, usuarioVO)
            Dim TransportadorBOServidor As New TransportadorBO(TransportadorBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTransportador() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdPessoa As String = arrIdTransportador(0)

            TransportadorBOLocal = TransportadorBPLocal._obter(IdPessoa)

            If Not TransportadorBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TransportadorBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TransportadorBOLocal.DefinirBDados(TransportadorBPServidor.BDados)
                TransportadorBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Transportador", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key needs five parts:
    ''' IdSefip;IdGPS;IdDarfSimples;IdTipo;VlTributo. Fewer parts throw and keep the entry.
    ''' </summary>
    Private Function _enviarTributosDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TributosDespesaBOLocal As TributosDespesaBO = Nothing
            Dim TributosDespesaBPLocal As New TributosDespesaBP(LocalBDados, usuarioVO)
            Dim TributosDespesaBPServidor As New TributosDespesaBP(ServidorBDados, usuarioVO)
            Dim TributosDespesaBOServidor As New TributosDespesaBO(TributosDespesaBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTributosDespesa() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdSefip As String = arrIdTributosDespesa(0)
            Dim IdGPS As String = arrIdTributosDespesa(1)
            Dim IdDarfSimples As String = arrIdTributosDespesa(2)
            Dim IdTipo As String = arrIdTributosDespesa(3)
            ' The amount is part of the key and is passed on as the same text that appears in
            ' the key, with no conversion here. For "3;8;0;1;150.00", VlTributo is "150.00".
            Dim VlTributo As String = arrIdTributosDespesa(4)

            ' All five parts go to _obter in key order. A key written with the parts in
            ' another order finds nothing, and the entry is then cleared as if done.
            TributosDespesaBOLocal = TributosDespesaBPLocal._obter(IdSefip, IdGPS, IdDarfSimples, IdTipo, VlTributo)

            If Not TributosDespesaBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TributosDespesaBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TributosDespesaBOLocal.DefinirBDados(TributosDespesaBPServidor.BDados)
                TributosDespesaBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TributosDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key is IdCheque;IdChequeRecebido.
    ''' </summary>
    Private Function _enviarTrocaDeCheque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim TrocaDeChequeBOLocal As TrocaDeChequeBO = Nothing
            Dim TrocaDeChequeBPLocal As New TrocaDeChequeBP(LocalBDados, usuarioVO)
            Dim TrocaDeChequeBPServidor As New TrocaDeChequeBP(ServidorBDados, usuarioVO)
            Dim TrocaDeChequeBOServidor As New TrocaDeChequeBO(TrocaDeChequeBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdTrocaDeCheque() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdCheque As String = arrIdTrocaDeCheque(0)
            ' The second part is required. For "10;11", IdCheque is "10" and IdChequeRecebido
            ' is "11".
            Dim IdChequeRecebido As String = arrIdTrocaDeCheque(1)

            TrocaDeChequeBOLocal = TrocaDeChequeBPLocal._obter(IdCheque, IdChequeRecebido)

            If Not TrocaDeChequeBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                TrocaDeChequeBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                TrocaDeChequeBOLocal.DefinirBDados(TrocaDeChequeBPServidor.BDados)
                TrocaDeChequeBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TrocaDeCheque", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key has one part, IdUF. Any further parts
    ''' are ignored.
    ''' </summary>
    Private Function _enviarUF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim UFBOLocal As UFBO = Nothing
            Dim UFBPLocal As New UFBP(LocalBDados, usuarioVO)
            Dim UFBPServidor As New UFBP(ServidorBDados, usuarioVO)
            Dim UFBOServidor As New UFBO(UFBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdUF() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdUF As String = arrIdUF(0)

            UFBOLocal = UFBPLocal._obter(IdUF)

            If Not UFBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                UFBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                UFBOLocal.DefinirBDados(UFBPServidor.BDados)
                UFBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela UF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarTipoRecebimentoECF. The key has one part, IdUnidade. Any further
    ''' parts are ignored.
    ''' </summary>
    Private Function _enviarUnidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim UnidadeBOLocal As UnidadeBO = Nothing
            Dim UnidadeBPLocal As New UnidadeBP(LocalBDados, usuarioVO)
            Dim UnidadeBPServidor As New UnidadeBP(ServidorBDados, usuarioVO)
            Dim UnidadeBOServidor As New UnidadeBO(UnidadeBPServidor.BDados)

            'quebrando a Chave
            Dim arrIdUnidade() As String = SincronizacaoBO.DsChave.Split(";")

            ' variavel com a 1º parte da chave,com isso podemos identificar o campo se é o campo ID
            Dim IdUnidade As String = arrIdUnidade(0)

            UnidadeBOLocal = UnidadeBPLocal._obter(IdUnidade)

            If Not UnidadeBOLocal Is Nothing Then

                'ignorando o gatilho para flegar o registro como incluido
                UnidadeBOLocal.IcSincronizando = True

                'salvando no servidor o registro que estava criado localmente
                UnidadeBOLocal.DefinirBDados(UnidadeBPServidor.BDados)
                UnidadeBOLocal._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Unidade", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function

#End Region

End Class
