' Pulls single records named by synchronization entries from the server database into the local
' one, with one private function per table. Each function splits the entry's semicolon-separated
' DsChave into key parts and reads the record through a BP built on ServidorBDados. It then
' rebinds the returned object to LocalBDados, sets IcSincronizando, saves it, and removes the
' entry on the server through _excluirSincronizacaoServidor. ServidorBDados, LocalBDados,
' usuarioVO and the Andamento event are shared with the rest of the partial class. On failure a
' function reports and logs the error and returns False, rethrowing only when the message shows a
' closed or remotely cancelled connection.
#Region " Imports "

Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador

#End Region

Partial Public Class AtualizacaoBP

#Region " Eventos "

#End Region

#Region " Métodos Private "

    ''' <summary>
    ''' Copies one ItemCupomFiscal record. Returns True once the server entry is removed, or False
    ''' when a step failed on a live connection; the two counts are used only when an error is
    ''' reported through Andamento.
    ''' </summary>
    Private Function _receberItemCupomFiscal(ByVal SincronizacaoBO As SincronizacaoBO,
                                             ByVal QtTotalDeRegistro As Integer,
                                             ByVal QtRegistroProcessado As Integer) As Boolean
        'tb7604
        Dim bo As ItemCupomFiscalBO = Nothing

        Try
            Dim bpDe As New ItemCupomFiscalBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemCupomFiscalBP(LocalBDados, usuarioVO)
            bo = New ItemCupomFiscalBO(LocalBDados)

            ' The parts must come in the order this _obter overload takes them: five here. A key
            ' with fewer parts throws IndexOutOfRangeException at the missing index, which lands
            ' in the Catch before the entry is removed.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim dtMovimento = dsChave(1)
            Dim noCupom = dsChave(2)
            Dim ccPdv = dsChave(3)
            Dim ccItem = dsChave(4)
            bo = bpDe._obter(cdFilial, dtMovimento, noCupom, ccPdv, ccItem)

            ' When _obter returns Nothing the save is skipped, but the entry is still removed and
            ' True returned.
            If (Not bo Is Nothing) Then
                ' The flag is set before the object is rebound and saved, so _salvar sees it.
                bo.IcSincronizando = True
                ' The object was read through ServidorBDados; rebinding it to LocalBDados before
                ' _salvar makes the write go to the local database.
                bo.DefinirBDados(LocalBDados)
                ' This is the only function in the file that passes False to _salvar; the others
                ' call it without arguments.
                bo._salvar(False)
            End If

            ' Reached only when the read and save did not throw, so a failed save leaves the
            ' server entry in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Sends the processed and total counts with the error so a listener can place the
            ' failure within the run.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemCupomFiscal",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            ' Logging happens for every failure, including the ones rethrown below.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' These are plain substring tests on the message text, so only these exact wordings
            ' match. In those cases the exception leaves the function instead of becoming a False
            ' result.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            ' Any other error is absorbed: the server entry stays and the caller gets False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as _receberItemCupomFiscal, for ItemDespesa with a three-part key and a
    ''' parameterless _salvar.
    ''' </summary>
    Private Function _receberItemDespesa(ByVal SincronizacaoBO As SincronizacaoBO,
                                         ByVal QtTotalDeRegistro As Integer,
                                         ByVal QtRegistroProcessado As Integer) As Boolean
        'tb5404
        Dim bo As ItemDespesaBO = Nothing

        Try
            Dim bpDe As New ItemDespesaBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemDespesaBP(LocalBDados, usuarioVO)
            bo = New ItemDespesaBO(LocalBDados)

            ' For a key such as "10;5;2" this gives cdFilial "10", cdDespesa "5" and noSequencia
            ' "2". With only "10;5" the read of index 2 throws, and the entry is kept.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim cdDespesa = dsChave(1)
            Dim noSequencia = dsChave(2)
            bo = bpDe._obter(cdFilial, cdDespesa, noSequencia)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            ' Removed even when no record was found on the server, so an entry whose record is
            ' gone does not stay pending.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemDespesa",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only a closed or remotely cancelled connection propagates; every other error becomes
            ' False below.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemEmpenho, keyed by four parts.
    ''' </summary>
    Private Function _receberItemEmpenho(ByVal SincronizacaoBO As SincronizacaoBO,
                                         ByVal QtTotalDeRegistro As Integer,
                                         ByVal QtRegistroProcessado As Integer) As Boolean
        'tbi8104
        Dim bo As ItemEmpenhoBO = Nothing

        Try
            Dim bpDe As New ItemEmpenhoBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemEmpenhoBP(LocalBDados, usuarioVO)
            bo = New ItemEmpenhoBO(LocalBDados)

            ' Expected order is cdFilial, cdOrdemProducao, cdInsumoEmpenho, cdProduto; swapping
            ' parts on the producing side would silently look up a different record.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim cdOrdemProducao = dsChave(1)
            Dim cdInsumoEmpenho = dsChave(2)
            Dim cdProduto = dsChave(3)
            bo = bpDe._obter(cdFilial, cdOrdemProducao, cdInsumoEmpenho, cdProduto)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemEmpenho",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same connection checks as the other functions, so a lost connection stops the caller
            ' rather than returning False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemInsumoProducao, keyed by three parts.
    ''' </summary>
    Private Function _receberItemInsumoProducao(ByVal SincronizacaoBO As SincronizacaoBO,
                                                ByVal QtTotalDeRegistro As Integer,
                                                ByVal QtRegistroProcessado As Integer) As Boolean
        'tbi8101
        Dim bo As ItemInsumoProducaoBO = Nothing

        Try
            Dim bpDe As New ItemInsumoProducaoBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemInsumoProducaoBP(LocalBDados, usuarioVO)
            bo = New ItemInsumoProducaoBO(LocalBDados)

            ' Here cdProduto precedes cdOrdemProducao, the reverse of the order used for
            ' ItemProduzido and ItemEmpenho.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim cdProduto = dsChave(1)
            Dim cdOrdemProducao = dsChave(2)
            bo = bpDe._obter(cdFilial, cdProduto, cdOrdemProducao)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            ' Runs after the local save succeeded or when the server returned no record.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemInsumoProducao",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemNotaEntrada, keyed by cdFilial, noNota and noItem.
    ''' </summary>
    Private Function _receberItemNotaEntrada(ByVal SincronizacaoBO As SincronizacaoBO,
                                             ByVal QtTotalDeRegistro As Integer,
                                             ByVal QtRegistroProcessado As Integer) As Boolean
        'tb1216
        Dim bo As ItemNotaEntradaBO = Nothing

        Try
            Dim bpDe As New ItemNotaEntradaBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemNotaEntradaBP(LocalBDados, usuarioVO)
            bo = New ItemNotaEntradaBO(LocalBDados)

            ' The note number comes before the item number here, unlike ItemNotaSaida below.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim noNota = dsChave(1)
            Dim noItem = dsChave(2)
            bo = bpDe._obter(cdFilial, noNota, noItem)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemNotaEntrada",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemNotaSaida, plus a cleanup step in the Catch that can delete the server
    ''' record.
    ''' </summary>
    Private Function _receberItemNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO,
                                           ByVal QtTotalDeRegistro As Integer,
                                           ByVal QtRegistroProcessado As Integer) As Boolean
        'tb1208
        Dim bo As ItemNotaSaidaBO = Nothing
        ' Declared outside the Try so the Catch can still read the key parts when building the
        ' cleanup object.
        Dim cdPessoaUsuaria As String
        Dim cdTipoNF As String
        Dim noItem As String
        Dim noNota As String

        Try
            Dim bpDe As New ItemNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemNotaSaidaBP(LocalBDados, usuarioVO)
            bo = New ItemNotaSaidaBO(LocalBDados)

            ' The key starts with cdPessoaUsuaria rather than cdFilial, and noItem comes before
            ' noNota.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            cdPessoaUsuaria = dsChave(0)
            cdTipoNF = dsChave(1)
            noItem = dsChave(2)
            noNota = dsChave(3)
            bo = bpDe._obter(cdPessoaUsuaria, cdTipoNF, noItem, noNota)

            ' As in the other functions, a missing server record skips the save but still leads to
            ' the entry's removal.
            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemNotaSaida",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Fires when the message contains XAK1ItemNotaSaida past its first character. A new BO
            ' on ServidorBDados is then given the same four key parts, converted with CInt, and is
            ' consulted and deleted on the server. A non-numeric part makes CInt throw here, and
            ' that exception leaves the function.
            If ex.Message.IndexOf("XAK1ItemNotaSaida") > 0 Then
                Dim boLixo As New ItemNotaSaidaBO(ServidorBDados)
                With boLixo
                    .CdPessoaUsuaria = CInt(cdPessoaUsuaria)
                    .CdTipoNF = CInt(cdTipoNF)
                    .NoItem = CInt(noItem)
                    .NoNota = CInt(noNota)
                    ' _consultar runs before _excluir on the same object. The synchronization
                    ' entry itself is not removed on this path.
                    ._consultar()
                    ._excluir()
                End With
            End If

            ' Checked after the cleanup, so a connection error is rethrown only if the cleanup
            ' step did not throw first.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemProduzido, keyed by cdFilial, cdOrdemProducao and cdProduto.
    ''' </summary>
    Private Function _receberItemProduzido(ByVal SincronizacaoBO As SincronizacaoBO,
                                           ByVal QtTotalDeRegistro As Integer,
                                           ByVal QtRegistroProcessado As Integer) As Boolean
        'tbi8107
        Dim bo As ItemProduzidoBO = Nothing

        Try
            Dim bpDe As New ItemProduzidoBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemProduzidoBP(LocalBDados, usuarioVO)
            bo = New ItemProduzidoBO(LocalBDados)

            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim cdOrdemProducao = dsChave(1)
            Dim cdProduto = dsChave(2)
            bo = bpDe._obter(cdFilial, cdOrdemProducao, cdProduto)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            ' Removed only after the local save, so any error in reading or saving keeps the entry
            ' for another pass.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemProduzido",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemReceita, keyed by cdFilial, cdProduto and cdIngrediente.
    ''' </summary>
    Private Function _receberItemReceita(ByVal SincronizacaoBO As SincronizacaoBO,
                                         ByVal QtTotalDeRegistro As Integer,
                                         ByVal QtRegistroProcessado As Integer) As Boolean
        'tbi8103
        Dim bo As ItemReceitaBO = Nothing

        Try
            Dim bpDe As New ItemReceitaBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemReceitaBP(LocalBDados, usuarioVO)
            bo = New ItemReceitaBO(LocalBDados)

            ' Three parts are read; any parts beyond the third are ignored.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim cdProduto = dsChave(1)
            Dim cdIngrediente = dsChave(2)
            bo = bpDe._obter(cdFilial, cdProduto, cdIngrediente)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemReceita",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection loss is rethrown; other failures fall through to False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemTransfEmbalagem, keyed by two parts only.
    ''' </summary>
    Private Function _receberItemTransfEmbalagem(ByVal SincronizacaoBO As SincronizacaoBO,
                                                 ByVal QtTotalDeRegistro As Integer,
                                                 ByVal QtRegistroProcessado As Integer) As Boolean
        'tbi8106
        Dim bo As ItemTransfEmbalagemBO = Nothing

        Try
            Dim bpDe As New ItemTransfEmbalagemBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemTransfEmbalagemBP(LocalBDados, usuarioVO)
            bo = New ItemTransfEmbalagemBO(LocalBDados)

            ' Only cdFilial and cdTransferencia are passed, so this _obter overload selects the
            ' record by transfer alone. For "3;40" that is cdFilial "3" and cdTransferencia "40".
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim cdTransferencia = dsChave(1)
            bo = bpDe._obter(cdFilial, cdTransferencia)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            ' The server entry is removed whether or not a record was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemTransfEmbalagem",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for ItemTransferenciaAlmoxarifado, where cdProduto is added to the two transfer
    ''' key parts used for ItemTransfEmbalagem.
    ''' </summary>
    Private Function _receberItemTransferenciaAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO,
                                                           ByVal QtTotalDeRegistro As Integer,
                                                           ByVal QtRegistroProcessado As Integer) As Boolean
        'tbi8102
        Dim bo As ItemTransferenciaAlmoxarifadoBO = Nothing

        Try
            Dim bpDe As New ItemTransferenciaAlmoxarifadoBP(ServidorBDados, usuarioVO)
            Dim bpPara As New ItemTransferenciaAlmoxarifadoBP(LocalBDados, usuarioVO)
            bo = New ItemTransferenciaAlmoxarifadoBO(LocalBDados)

            ' Index 2 is cdProduto. A two-part key throws here and the function returns False with
            ' the entry kept.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim cdTransferencia = dsChave(1)
            Dim cdProduto = dsChave(2)
            bo = bpDe._obter(cdFilial, cdTransferencia, cdProduto)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ItemTransferenciaAlmoxarifado",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A lost connection propagates; other errors end in False.
            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow for Kardex, keyed by cdFilial and noLote.
    ''' </summary>
    Private Function _receberKardex(ByVal SincronizacaoBO As SincronizacaoBO,
                                    ByVal QtTotalDeRegistro As Integer,
                                    ByVal QtRegistroProcessado As Integer) As Boolean
        'tb6008
        Dim bo As KardexBO = Nothing

        Try
            Dim bpDe As New KardexBP(ServidorBDados, usuarioVO)
            Dim bpPara As New KardexBP(LocalBDados, usuarioVO)
            bo = New KardexBO(LocalBDados)

            ' For "1;900" this gives cdFilial "1" and noLote "900". Parts beyond the second are
            ' ignored.
            Dim dsChave = SincronizacaoBO.DsChave.Split(";")
            Dim cdFilial = dsChave(0)
            Dim noLote = dsChave(1)
            bo = bpDe._obter(cdFilial, noLote)

            If (Not bo Is Nothing) Then
                bo.IcSincronizando = True
                bo.DefinirBDados(LocalBDados)
                bo._salvar()
            End If

            ' Runs only after the local save did not throw, or when no server record exists.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Kardex",
                                 ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1) OrElse
               (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            End If

            ' As in every function here, a False result leaves the server entry in place for the
            ' caller to deal with.
            Return False
        End Try
    End Function

#End Region

End Class
