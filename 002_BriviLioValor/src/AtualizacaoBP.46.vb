' Pushes single pending records from the local database to the server database, with one function
' per table, during a synchronization run. Each function takes a SincronizacaoBO whose DsChave
' holds the record's key parts joined by semicolons. It reads the record through a business
' process bound to LocalBDados, sets IcSincronizando, rebinds the object to the server's BDados
' and saves it, then deletes the local synchronization entry. Failures raise Andamento as an error
' and go to the text log. Connection-loss errors are rethrown, and any other error yields False,
' so True means the entry was handled and removed.
Imports BriviLio.Valor.Comum


Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Sends one Haver record to the server. DsChave is read as IdHaver;IdEmpresa, so "10;3" gives
    ''' IdHaver "10" and IdEmpresa "3", and any further parts are ignored. QtRegistroProcessado and
    ''' QtTotalDeRegistro are used only in the failure report.
    ''' </summary>
    Private Function _enviarHaver(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim HaverBP As HaverBP
        Dim HaverBP1 As HaverBP
        Dim HaverBO As HaverBO = Nothing
        Dim ListDsChave() As String
        Dim IdHaver As String
        Dim IdEmpresa As String

        Try

            ' There are two instances over the same table: HaverBP reads from LocalBDados, and
            ' HaverBP1 only supplies the server's BDados for the write.
            HaverBP = New HaverBP(LocalBDados, usuarioVO)
            HaverBP1 = New HaverBP(ServidorBDados, usuarioVO)
            HaverBO = New HaverBO(HaverBP1.BDados)

            ' A null DsChave, or one with fewer than two parts, throws at this split or at the
            ' indexing below. Neither message matches the rethrown ones, so the function reports,
            ' logs and returns False.
            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdHaver = ListDsChave(0)
            IdEmpresa = ListDsChave(1)

            ' The local lookup replaces the object built above. Whatever _obter returns decides
            ' whether anything is written to the server.
            HaverBO = HaverBP._obter(IdHaver, IdEmpresa)

            If HaverBO IsNot Nothing Then
                ' The flag and the server BDados are both set before _salvar, because the object
                ' came from the local database and must be saved against the server one.
                HaverBO.IcSincronizando = True
                HaverBO.DefinirBDados(HaverBP1.BDados)
                HaverBO._salvar()
            End If

            ' This also runs when the local lookup found nothing, so an entry with no matching
            ' local record is still cleared. Any exception earlier in the Try skips it, and the
            ' entry stays in the local table.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            ' Listeners receive the current position, the total, the exception message and the
            ' Erro state. The full exception is then written to the "Sincronizacao" text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Haver", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Lost connections are recognised only by this exact message text from the database
            ' client. A wording change would make them fall through to Return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            ' A connection cancelled by the remote host is also passed to the caller rather than
            ' reported as one failed record.
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            ' Any other error, such as a malformed key or a rejected save, is contained here: the
            ' entry survives and the caller gets False.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one HistoricoChequeTroco record using a three-part key IdTipoSaldo;IdItem;IdEmpresa.
    ''' For example, "1;25;3" gives IdTipoSaldo "1", IdItem "25" and IdEmpresa "3". Fewer than three
    ''' parts throws at the indexing and ends in False.
    ''' </summary>
    Private Function _enviarHistoricoChequeTroco(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim HistoricoChequeTrocoBP As HistoricoChequeTrocoBP
        Dim HistoricoChequeTrocoBP1 As HistoricoChequeTrocoBP
        Dim HistoricoChequeTrocoBO As HistoricoChequeTrocoBO = Nothing
        Dim ListDsChave() As String
        Dim IdTipoSaldo As String
        Dim IdItem As String
        Dim IdEmpresa As String

        Try

            HistoricoChequeTrocoBP = New HistoricoChequeTrocoBP(LocalBDados, usuarioVO)
            HistoricoChequeTrocoBP1 = New HistoricoChequeTrocoBP(ServidorBDados, usuarioVO)
            HistoricoChequeTrocoBO = New HistoricoChequeTrocoBO(HistoricoChequeTrocoBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdTipoSaldo = ListDsChave(0)
            IdItem = ListDsChave(1)
            IdEmpresa = ListDsChave(2)

            ' The parts are passed to the local _obter in the same order they appear in DsChave,
            ' so a key written in another order would look up the wrong row.
            HistoricoChequeTrocoBO = HistoricoChequeTrocoBP._obter(IdTipoSaldo, IdItem, IdEmpresa)

            If HistoricoChequeTrocoBO IsNot Nothing Then
                HistoricoChequeTrocoBO.IcSincronizando = True
                HistoricoChequeTrocoBO.DefinirBDados(HistoricoChequeTrocoBP1.BDados)
                HistoricoChequeTrocoBO._salvar()
            End If

            ' This is reached after a successful save or when no object came back. A failing
            ' _salvar jumps to Catch first, so the entry is kept.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela HistoricoChequeTroco", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection-loss messages escape to the caller; every other error has already been
            ' reported and logged above.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one HorarioTrabalho record. Unlike Haver, the company comes first here: the key is
    ''' IdEmpresa;NumeroEquipamento, so "3;2" gives IdEmpresa "3" and NumeroEquipamento "2".
    ''' </summary>
    Private Function _enviarHorarioTrabalho(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim HorarioTrabalhoBP As HorarioTrabalhoBP
        Dim HorarioTrabalhoBP1 As HorarioTrabalhoBP
        Dim HorarioTrabalhoBO As HorarioTrabalhoBO = Nothing
        Dim ListDsChave() As String
        Dim IdEmpresa As String
        Dim NumeroEquipamento As String

        Try

            HorarioTrabalhoBP = New HorarioTrabalhoBP(LocalBDados, usuarioVO)
            HorarioTrabalhoBP1 = New HorarioTrabalhoBP(ServidorBDados, usuarioVO)
            HorarioTrabalhoBO = New HorarioTrabalhoBO(HorarioTrabalhoBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            ' Both parts stay strings, and any conversion to the column types is left to _obter.
            IdEmpresa = ListDsChave(0)
            NumeroEquipamento = ListDsChave(1)

            HorarioTrabalhoBO = HorarioTrabalhoBP._obter(IdEmpresa, NumeroEquipamento)

            If HorarioTrabalhoBO IsNot Nothing Then
                HorarioTrabalhoBO.IcSincronizando = True
                ' The object is rebound to the server connection only after it was loaded locally,
                ' so its field values come from the local row.
                HorarioTrabalhoBO.DefinirBDados(HorarioTrabalhoBP1.BDados)
                HorarioTrabalhoBO._salvar()
            End If

            ' This is removed only when no exception occurred, whether or not a local row was
            ' found.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela HorarioTrabalho", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one IdentificacaoDoCliente record keyed by IdEmpresa;IdCliente;IdUsuario. For example,
    ''' "3;150;7" gives IdEmpresa "3", IdCliente "150" and IdUsuario "7".
    ''' </summary>
    Private Function _enviarIdentificacaoDoCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdentificacaoDoClienteBP As IdentificacaoDoClienteBP
        Dim IdentificacaoDoClienteBP1 As IdentificacaoDoClienteBP
        Dim IdentificacaoDoClienteBO As IdentificacaoDoClienteBO = Nothing
        Dim ListDsChave() As String
        Dim IdEmpresa As String
        Dim IdCliente As String
        Dim IdUsuario As String

        Try

            IdentificacaoDoClienteBP = New IdentificacaoDoClienteBP(LocalBDados, usuarioVO)
            IdentificacaoDoClienteBP1 = New IdentificacaoDoClienteBP(ServidorBDados, usuarioVO)
            IdentificacaoDoClienteBO = New IdentificacaoDoClienteBO(IdentificacaoDoClienteBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdEmpresa = ListDsChave(0)
            IdCliente = ListDsChave(1)
            IdUsuario = ListDsChave(2)

            ' The lookup takes all three parts. If DsChave carries only two, the indexing above
            ' has already thrown, so this call is never made with a partial key.
            IdentificacaoDoClienteBO = IdentificacaoDoClienteBP._obter(IdEmpresa, IdCliente, IdUsuario)

            If IdentificacaoDoClienteBO IsNot Nothing Then
                IdentificacaoDoClienteBO.IcSincronizando = True
                IdentificacaoDoClienteBO.DefinirBDados(IdentificacaoDoClienteBP1.BDados)
                IdentificacaoDoClienteBO._salvar()
            End If

            ' Deleting the entry after the save keeps an unsent record listed locally whenever the
            ' server write fails.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela IdentificacaoDoCliente", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one IdentificacaoECF record keyed by IdEmpresa;IdUsuario;IdSerie. For example,
    ''' "3;7;ABC" gives IdEmpresa "3", IdUsuario "7" and IdSerie "ABC".
    ''' </summary>
    Private Function _enviarIdentificacaoECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim IdentificacaoECFBP As IdentificacaoECFBP
        Dim IdentificacaoECFBP1 As IdentificacaoECFBP
        Dim IdentificacaoECFBO As IdentificacaoECFBO = Nothing
        Dim ListDsChave() As String
        Dim IdEmpresa As String
        Dim IdUsuario As String
        Dim IdSerie As String

        Try

            IdentificacaoECFBP = New IdentificacaoECFBP(LocalBDados, usuarioVO)
            IdentificacaoECFBP1 = New IdentificacaoECFBP(ServidorBDados, usuarioVO)
            IdentificacaoECFBO = New IdentificacaoECFBO(IdentificacaoECFBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdEmpresa = ListDsChave(0)
            IdUsuario = ListDsChave(1)
            IdSerie = ListDsChave(2)

            ' IdSerie is taken verbatim from the third part. Because the split is on every
            ' semicolon, a serial containing one would shift into a fourth part and arrive
            ' truncated.
            IdentificacaoECFBO = IdentificacaoECFBP._obter(IdEmpresa, IdUsuario, IdSerie)

            If IdentificacaoECFBO IsNot Nothing Then
                IdentificacaoECFBO.IcSincronizando = True
                IdentificacaoECFBO.DefinirBDados(IdentificacaoECFBP1.BDados)
                IdentificacaoECFBO._salvar()
            End If

            ' This runs as the last step in the Try, so only a fully completed pass clears the
            ' pending entry.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela IdentificacaoECF", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one ImportacaoXML record keyed by IdImportacao;Chave. For example, "12;K1" gives
    ''' IdImportacao "12" and Chave "K1".
    ''' </summary>
    Private Function _enviarImportacaoXML(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ImportacaoXMLBP As ImportacaoXMLBP
        Dim ImportacaoXMLBP1 As ImportacaoXMLBP
        Dim ImportacaoXMLBO As ImportacaoXMLBO = Nothing
        Dim ListDsChave() As String
        Dim IdImportacao As String
        Dim Chave As String

        Try

            ImportacaoXMLBP = New ImportacaoXMLBP(LocalBDados, usuarioVO)
            ImportacaoXMLBP1 = New ImportacaoXMLBP(ServidorBDados, usuarioVO)
            ImportacaoXMLBO = New ImportacaoXMLBO(ImportacaoXMLBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdImportacao = ListDsChave(0)
            ' Only the second part is kept as Chave, so any text after a further semicolon is
            ' silently dropped.
            Chave = ListDsChave(1)

            ImportacaoXMLBO = ImportacaoXMLBP._obter(IdImportacao, Chave)

            ' When no object comes back, nothing is written to the server, yet the entry below is
            ' still deleted and True is returned.
            If ImportacaoXMLBO IsNot Nothing Then
                ImportacaoXMLBO.IcSincronizando = True
                ImportacaoXMLBO.DefinirBDados(ImportacaoXMLBP1.BDados)
                ImportacaoXMLBO._salvar()
            End If

            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ImportacaoXML", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one ImportacaoXMLItem record keyed by IdEmpresa;Chave;Item. For example, "3;K1;4"
    ''' gives IdEmpresa "3", Chave "K1" and Item "4".
    ''' </summary>
    Private Function _enviarImportacaoXMLItem(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ImportacaoXMLItemBP As ImportacaoXMLItemBP
        Dim ImportacaoXMLItemBP1 As ImportacaoXMLItemBP
        Dim ImportacaoXMLItemBO As ImportacaoXMLItemBO = Nothing
        Dim ListDsChave() As String
        Dim IdEmpresa As String
        Dim Chave As String
        Dim Item As String

        Try

            ImportacaoXMLItemBP = New ImportacaoXMLItemBP(LocalBDados, usuarioVO)
            ImportacaoXMLItemBP1 = New ImportacaoXMLItemBP(ServidorBDados, usuarioVO)
            ImportacaoXMLItemBO = New ImportacaoXMLItemBO(ImportacaoXMLItemBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdEmpresa = ListDsChave(0)
            Chave = ListDsChave(1)
            Item = ListDsChave(2)

            ' Item is passed as text; its numeric meaning, if any, is handled inside _obter.
            ImportacaoXMLItemBO = ImportacaoXMLItemBP._obter(IdEmpresa, Chave, Item)

            If ImportacaoXMLItemBO IsNot Nothing Then
                ImportacaoXMLItemBO.IcSincronizando = True
                ImportacaoXMLItemBO.DefinirBDados(ImportacaoXMLItemBP1.BDados)
                ImportacaoXMLItemBO._salvar()
            End If

            ' The entry is cleared per item, so each item of an import is synchronized and removed
            ' independently of its header record.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ImportacaoXMLItem", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one Imposto record keyed by IdImpostoPrincipal;IdImposto. For example, "5;2" gives
    ''' IdImpostoPrincipal "5" and IdImposto "2".
    ''' </summary>
    Private Function _enviarImposto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ImpostoBP As ImpostoBP
        Dim ImpostoBP1 As ImpostoBP
        Dim ImpostoBO As ImpostoBO = Nothing
        Dim ListDsChave() As String
        Dim IdImpostoPrincipal As String
        Dim IdImposto As String

        Try

            ImpostoBP = New ImpostoBP(LocalBDados, usuarioVO)
            ImpostoBP1 = New ImpostoBP(ServidorBDados, usuarioVO)
            ImpostoBO = New ImpostoBO(ImpostoBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdImpostoPrincipal = ListDsChave(0)
            IdImposto = ListDsChave(1)

            ' Swapping the two parts would still look up a row with valid-looking values, so the
            ' key must be written in this order.
            ImpostoBO = ImpostoBP._obter(IdImpostoPrincipal, IdImposto)

            If ImpostoBO IsNot Nothing Then
                ImpostoBO.IcSincronizando = True
                ImpostoBO.DefinirBDados(ImpostoBP1.BDados)
                ImpostoBO._salvar()
            End If

            ' This cleanup is the same as in the other functions: it is reached only when the
            ' lookup and any save completed without an exception.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Imposto", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one ImpostoFecombustiveis record keyed by IdImpostoFecomb;IdImposto. For example,
    ''' "8;2" gives IdImpostoFecomb "8" and IdImposto "2".
    ''' </summary>
    Private Function _enviarImpostoFecombustiveis(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ImpostoFecombustiveisBP As ImpostoFecombustiveisBP
        Dim ImpostoFecombustiveisBP1 As ImpostoFecombustiveisBP
        Dim ImpostoFecombustiveisBO As ImpostoFecombustiveisBO = Nothing
        Dim ListDsChave() As String
        Dim IdImpostoFecomb As String
        Dim IdImposto As String

        Try

            ImpostoFecombustiveisBP = New ImpostoFecombustiveisBP(LocalBDados, usuarioVO)
            ImpostoFecombustiveisBP1 = New ImpostoFecombustiveisBP(ServidorBDados, usuarioVO)
            ImpostoFecombustiveisBO = New ImpostoFecombustiveisBO(ImpostoFecombustiveisBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdImpostoFecomb = ListDsChave(0)
            IdImposto = ListDsChave(1)

            ' The second part is passed as IdImposto, the same position the Imposto function uses
            ' for its own IdImposto.
            ImpostoFecombustiveisBO = ImpostoFecombustiveisBP._obter(IdImpostoFecomb, IdImposto)

            If ImpostoFecombustiveisBO IsNot Nothing Then
                ImpostoFecombustiveisBO.IcSincronizando = True
                ImpostoFecombustiveisBO.DefinirBDados(ImpostoFecombustiveisBP1.BDados)
                ImpostoFecombustiveisBO._salvar()
            End If

            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ImpostoFecombustiveis", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one InsumoProducao record keyed by IdProduto;IdEmpresa;IdInsumo. Here the company sits
    ''' in the middle, so "40;3;41" gives IdProduto "40", IdEmpresa "3" and IdInsumo "41".
    ''' </summary>
    Private Function _enviarInsumoProducao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim InsumoProducaoBP As InsumoProducaoBP
        Dim InsumoProducaoBP1 As InsumoProducaoBP
        Dim InsumoProducaoBO As InsumoProducaoBO = Nothing
        Dim ListDsChave() As String
        Dim IdProduto As String
        Dim IdEmpresa As String
        Dim IdInsumo As String

        Try

            InsumoProducaoBP = New InsumoProducaoBP(LocalBDados, usuarioVO)
            InsumoProducaoBP1 = New InsumoProducaoBP(ServidorBDados, usuarioVO)
            InsumoProducaoBO = New InsumoProducaoBO(InsumoProducaoBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdProduto = ListDsChave(0)
            IdEmpresa = ListDsChave(1)
            IdInsumo = ListDsChave(2)

            ' The lookup argument order mirrors DsChave exactly; reordering either one without the
            ' other mixes up product and company.
            InsumoProducaoBO = InsumoProducaoBP._obter(IdProduto, IdEmpresa, IdInsumo)

            If InsumoProducaoBO IsNot Nothing Then
                InsumoProducaoBO.IcSincronizando = True
                InsumoProducaoBO.DefinirBDados(InsumoProducaoBP1.BDados)
                InsumoProducaoBO._salvar()
            End If

            ' When this delete itself fails, Catch returns False even though the record may
            ' already be saved on the server.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela InsumoProducao", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one InventarioDeEstoque record keyed by IdEmpresa;DtInventario.
    ''' </summary>
    Private Function _enviarInventarioDeEstoque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim InventarioDeEstoqueBP As InventarioDeEstoqueBP
        Dim InventarioDeEstoqueBP1 As InventarioDeEstoqueBP
        Dim InventarioDeEstoqueBO As InventarioDeEstoqueBO = Nothing
        Dim ListDsChave() As String
        Dim IdEmpresa As String
        Dim DtInventario As String

        Try

            InventarioDeEstoqueBP = New InventarioDeEstoqueBP(LocalBDados, usuarioVO)
            InventarioDeEstoqueBP1 = New InventarioDeEstoqueBP(ServidorBDados, usuarioVO)
            InventarioDeEstoqueBO = New InventarioDeEstoqueBO(InventarioDeEstoqueBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdEmpresa = ListDsChave(0)
            ' The date stays the raw text stored in DsChave and reaches _obter unparsed, so its
            ' format must match what _obter expects.
            DtInventario = ListDsChave(1)

            InventarioDeEstoqueBO = InventarioDeEstoqueBP._obter(IdEmpresa, DtInventario)

            ' A date that matches no local inventory produces no server write, but the entry is
            ' still removed below.
            If InventarioDeEstoqueBO IsNot Nothing Then
                InventarioDeEstoqueBO.IcSincronizando = True
                InventarioDeEstoqueBO.DefinirBDados(InventarioDeEstoqueBP1.BDados)
                InventarioDeEstoqueBO._salvar()
            End If

            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela InventarioDeEstoque", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one ItemComboProduto record keyed by IdEmpresa;IdProdutoPrincipal;IdProduto. For
    ''' example, "3;40;41" gives IdEmpresa "3", IdProdutoPrincipal "40" and IdProduto "41".
    ''' </summary>
    Private Function _enviarItemComboProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ItemComboProdutoBP As ItemComboProdutoBP
        Dim ItemComboProdutoBP1 As ItemComboProdutoBP
        Dim ItemComboProdutoBO As ItemComboProdutoBO = Nothing
        Dim ListDsChave() As String
        Dim IdEmpresa As String
        Dim IdProdutoPrincipal As String
        Dim IdProduto As String

        Try

            ItemComboProdutoBP = New ItemComboProdutoBP(LocalBDados, usuarioVO)
            ItemComboProdutoBP1 = New ItemComboProdutoBP(ServidorBDados, usuarioVO)
            ItemComboProdutoBO = New ItemComboProdutoBO(ItemComboProdutoBP1.BDados)

            ListDsChave = SincronizacaoBO.DsChave.Split(";"c)

            IdEmpresa = ListDsChave(0)
            IdProdutoPrincipal = ListDsChave(1)
            IdProduto = ListDsChave(2)

            ' The principal product comes before the component product, so the two product parts
            ' must not be exchanged when the key is built.
            ItemComboProdutoBO = ItemComboProdutoBP._obter(IdEmpresa, IdProdutoPrincipal, IdProduto)

            If ItemComboProdutoBO IsNot Nothing Then
                ItemComboProdutoBO.IcSincronizando = True
                ItemComboProdutoBO.DefinirBDados(ItemComboProdutoBP1.BDados)
                ItemComboProdutoBO._salvar()
            End If

            ' This is the final step of the Try, so True is returned only after the local entry is
            ' gone.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)


            Return True
        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ItemComboProduto", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> (-1) Then
                Throw ex
            End If
            If ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> (-1) Then
                Throw ex
            End If
            ' As in every function here, False leaves the entry for a later run, while the two
            ' connection-loss messages are rethrown above.
            Return False
        End Try
    End Function


End Class
