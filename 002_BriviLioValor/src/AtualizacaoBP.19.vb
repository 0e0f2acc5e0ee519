' Pulls single records from the server database into the local database, one synchronization entry
' at a time, for MFD, model, driver, card receivable, product nature and NCM chapter tables. Each
' private function takes a SincronizacaoBO whose DsChave holds the record key as
' semicolon-separated segments. It loads the record through a BP bound to ServidorBDados, rebinds
' the returned BO to LocalBDados and saves it, then removes the entry from the server with
' _excluirSincronizacaoServidor. The local save always comes before the server deletion, so a
' failure while reading or saving leaves the entry on the server. Errors go to the Andamento event
' and LogErrosEmTxt; ordinary failures return False, and only messages that show a closed or
' forcibly dropped connection are rethrown.
Imports System.Data.SqlClient
Imports System.Math
Imports System.ServiceModel
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DFe
Imports FirebirdSql.Data.FirebirdClient
Imports NFe.Classes.Servicos.Tipos
Imports Npgsql
Imports BriviLio.Valor.Comum.Extensions

Partial Public Class AtualizacaoBP

#Region " Receber "

#Region " MFD "

    ''' <summary>
    ''' Copies one MFDCuponsFiscais record, keyed by the first DsChave segment, from the server into
    ''' the local database. It returns True once the server entry is deleted, and that includes the
    ''' case where the server returned no record. QtTotalDeRegistro and QtRegistroProcessado are
    ''' read only when the Andamento event is raised on error.
    ''' </summary>
    Private Function _receberMFDCuponsFiscais(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __MFDCuponsFiscaisBO As MFDCuponsFiscaisBO = Nothing
        Dim ArrChave() As String
        Dim ChIdCuponsFiscais As String

        Try
            Dim MFDCuponsFiscaisBP_Servidor As BriviLio.Valor.MFDCuponsFiscaisBP = New BriviLio.Valor.MFDCuponsFiscaisBP(Me.ServidorBDados, Me.usuarioVO)
            Dim MFDCuponsFiscaisBP_Local As BriviLio.Valor.MFDCuponsFiscaisBP = New BriviLio.Valor.MFDCuponsFiscaisBP(Me.LocalBDados, Me.usuarioVO)

            __MFDCuponsFiscaisBO = Nothing
            __MFDCuponsFiscaisBO = New MFDCuponsFiscaisBO(Me.LocalBDados)

            ' DsChave is split on semicolons and only index 0 is read, so extra segments are
            ' ignored: a DsChave of 42;9 gives ChIdCuponsFiscais 42. An empty DsChave still splits
            ' into one empty segment, so the lookup runs with an empty key. A Nothing DsChave
            ' throws here and ends in the Catch with a False result.
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ChIdCuponsFiscais = ArrChave(0)


            ' The server-bound BP supplies the object that is saved, replacing the reference
            ' assigned above. When _obter returns Nothing, no local write happens, but the code
            ' still falls through to the deletion below.
            __MFDCuponsFiscaisBO = MFDCuponsFiscaisBP_Servidor._obter(ChIdCuponsFiscais)
            If Not __MFDCuponsFiscaisBO Is Nothing Then
                __MFDCuponsFiscaisBO.IcSincronizando = True
                ' The object came from the server BP, so it is switched to LocalBDados before
                ' _salvar; the write then goes through the local connection. The IcSincronizando
                ' flag is set on the object beforehand, and how it affects the save is decided
                ' inside the BO.
                __MFDCuponsFiscaisBO.DefinirBDados(Me.LocalBDados)
                __MFDCuponsFiscaisBO._salvar()
            End If

            ' This runs only after the read and the save finished without throwing. An entry whose
            ' record was absent on the server is therefore still consumed. If the deletion itself
            ' throws, the local copy has already been written and the method reports an error
            ' anyway.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            ' Listeners receive the processed count, a table label, the exception text, the Erro
            ' status and the total count, in that order. After that the exception is written to
            ' the Sincronizacao text log.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MFDCuponsFiscais", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Exactly two connection-loss texts are rethrown, matched as case-sensitive substrings
            ' of the message. Any other wording, including the same error reported in another
            ' language, falls through to False. Rethrowing lets the caller tell a lost connection
            ' apart from the failure of this one record.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for MFDIdentidadeECF, with the ECF serial number in DsChave segment 0 as
    ''' the only key.
    ''' </summary>
    Private Function _receberMFDIdentidadeECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __MFDIdentidadeECFBO As MFDIdentidadeECFBO = Nothing
        Dim ArrChave() As String
        Dim ChNuSerieECF As String

        Try
            Dim MFDIdentidadeECFBP_Servidor As BriviLio.Valor.MFDIdentidadeECFBP = New BriviLio.Valor.MFDIdentidadeECFBP(Me.ServidorBDados, Me.usuarioVO)
            Dim MFDIdentidadeECFBP_Local As BriviLio.Valor.MFDIdentidadeECFBP = New BriviLio.Valor.MFDIdentidadeECFBP(Me.LocalBDados, Me.usuarioVO)

            __MFDIdentidadeECFBO = Nothing
            __MFDIdentidadeECFBO = New MFDIdentidadeECFBO(Me.LocalBDados)

            ' The serial stays a string and is passed to _obter unchanged. A DsChave of ABC123;x
            ' gives ChNuSerieECF ABC123, and the trailing segment is dropped.
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ChNuSerieECF = ArrChave(0)


            __MFDIdentidadeECFBO = MFDIdentidadeECFBP_Servidor._obter(ChNuSerieECF)
            If Not __MFDIdentidadeECFBO Is Nothing Then
                __MFDIdentidadeECFBO.IcSincronizando = True
                __MFDIdentidadeECFBO.DefinirBDados(Me.LocalBDados)
                __MFDIdentidadeECFBO._salvar()
            End If

            ' Any exception before this line skips it, so the synchronization entry stays on the
            ' server whenever the record could not be read or saved.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MFDIdentidadeECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A False result means the entry was logged and left undeleted. Only the two
            ' connection messages leave this method as exceptions.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for MFDItensCadastrados, keyed by a single segment held in ChItemsCad.
    ''' </summary>
    Private Function _receberMFDItensCadastrados(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __MFDItensCadastradosBO As MFDItensCadastradosBO = Nothing
        Dim ArrChave() As String
        Dim ChItemsCad As String

        Try
            Dim MFDItensCadastradosBP_Servidor As BriviLio.Valor.MFDItensCadastradosBP = New BriviLio.Valor.MFDItensCadastradosBP(Me.ServidorBDados, Me.usuarioVO)
            Dim MFDItensCadastradosBP_Local As BriviLio.Valor.MFDItensCadastradosBP = New BriviLio.Valor.MFDItensCadastradosBP(Me.LocalBDados, Me.usuarioVO)

            __MFDItensCadastradosBO = Nothing
            __MFDItensCadastradosBO = New MFDItensCadastradosBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ' Only the first segment counts here: a DsChave of 17 or 17;0 both give ChItemsCad 17.
            ChItemsCad = ArrChave(0)


            __MFDItensCadastradosBO = MFDItensCadastradosBP_Servidor._obter(ChItemsCad)
            If Not __MFDItensCadastradosBO Is Nothing Then
                __MFDItensCadastradosBO.IcSincronizando = True
                __MFDItensCadastradosBO.DefinirBDados(Me.LocalBDados)
                ' The save targets the local database because of the DefinirBDados call just
                ' before it. A failure here is caught before the server entry is deleted.
                __MFDItensCadastradosBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MFDItensCadastrados", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for MFDItensPorCupom. This is a composite key, so DsChave must carry at
    ''' least two segments: the coupon id and the item number.
    ''' </summary>
    Private Function _receberMFDItensPorCupom(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __MFDItensPorCupomBO As MFDItensPorCupomBO = Nothing
        Dim ArrChave() As String
        Dim ChIdCuponsFiscais As String
        Dim ChNumeroItem As String

        Try
            Dim MFDItensPorCupomBP_Servidor As BriviLio.Valor.MFDItensPorCupomBP = New BriviLio.Valor.MFDItensPorCupomBP(Me.ServidorBDados, Me.usuarioVO)
            Dim MFDItensPorCupomBP_Local As BriviLio.Valor.MFDItensPorCupomBP = New BriviLio.Valor.MFDItensPorCupomBP(Me.LocalBDados, Me.usuarioVO)

            __MFDItensPorCupomBO = Nothing
            __MFDItensPorCupomBO = New MFDItensPorCupomBO(Me.LocalBDados)

            ' A DsChave of 42;3 gives ChIdCuponsFiscais 42 and ChNumeroItem 3. A DsChave with a
            ' single segment, such as 42, makes ArrChave(1) throw IndexOutOfRangeException. That
            ' exception is caught, reported and returns False without deleting the entry.
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ChIdCuponsFiscais = ArrChave(0)
            ChNumeroItem = ArrChave(1)


            ' Both key parts reach _obter in the order they appear in DsChave. Swapping the
            ' segments on the sending side would look up a different item.
            __MFDItensPorCupomBO = MFDItensPorCupomBP_Servidor._obter(ChIdCuponsFiscais, ChNumeroItem)
            If Not __MFDItensPorCupomBO Is Nothing Then
                __MFDItensPorCupomBO.IcSincronizando = True
                __MFDItensPorCupomBO.DefinirBDados(Me.LocalBDados)
                __MFDItensPorCupomBO._salvar()
            End If

            ' Reached with both key parts already read, so a short key never deletes its
            ' synchronization entry.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MFDItensPorCupom", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for MFDLeiturasX_ReducoesZ, keyed by a single id segment.
    ''' </summary>
    Private Function _receberMFDLeiturasX_ReducoesZ(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __MFDLeiturasX_ReducoesZBO As MFDLeiturasX_ReducoesZBO = Nothing
        Dim ArrChave() As String
        Dim ChIdLeiturasX_ReducoesZ As String

        Try
            Dim MFDLeiturasX_ReducoesZBP_Servidor As BriviLio.Valor.MFDLeiturasX_ReducoesZBP = New BriviLio.Valor.MFDLeiturasX_ReducoesZBP(Me.ServidorBDados, Me.usuarioVO)
            Dim MFDLeiturasX_ReducoesZBP_Local As BriviLio.Valor.MFDLeiturasX_ReducoesZBP = New BriviLio.Valor.MFDLeiturasX_ReducoesZBP(Me.LocalBDados, Me.usuarioVO)

            __MFDLeiturasX_ReducoesZBO = Nothing
            __MFDLeiturasX_ReducoesZBO = New MFDLeiturasX_ReducoesZBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ' A DsChave of 8 gives ChIdLeiturasX_ReducoesZ 8; the value is handed to _obter as
            ' text, without conversion.
            ChIdLeiturasX_ReducoesZ = ArrChave(0)


            __MFDLeiturasX_ReducoesZBO = MFDLeiturasX_ReducoesZBP_Servidor._obter(ChIdLeiturasX_ReducoesZ)
            If Not __MFDLeiturasX_ReducoesZBO Is Nothing Then
                __MFDLeiturasX_ReducoesZBO.IcSincronizando = True
                __MFDLeiturasX_ReducoesZBO.DefinirBDados(Me.LocalBDados)
                ' The record is written locally only when the server returned one. Otherwise the
                ' method goes straight on to delete the entry.
                __MFDLeiturasX_ReducoesZBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MFDLeiturasX_ReducoesZ", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for ModeloBomba, keyed by the model id in segment 0.
    ''' </summary>
    Private Function _receberModeloBomba(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __ModeloBombaBO As ModeloBombaBO = Nothing
        Dim ArrChave() As String
        Dim ChIdModelo As String

        Try
            Dim ModeloBombaBP_Servidor As BriviLio.Valor.ModeloBombaBP = New BriviLio.Valor.ModeloBombaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ModeloBombaBP_Local As BriviLio.Valor.ModeloBombaBP = New BriviLio.Valor.ModeloBombaBP(Me.LocalBDados, Me.usuarioVO)

            __ModeloBombaBO = Nothing
            __ModeloBombaBO = New ModeloBombaBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ChIdModelo = ArrChave(0)


            ' The lookup always runs against ServidorBDados. Nothing is read from the local
            ' database before the save, so the server copy is what _salvar writes.
            __ModeloBombaBO = ModeloBombaBP_Servidor._obter(ChIdModelo)
            If Not __ModeloBombaBO Is Nothing Then
                __ModeloBombaBO.IcSincronizando = True
                __ModeloBombaBO.DefinirBDados(Me.LocalBDados)
                __ModeloBombaBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ModeloBomba", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Messages are compared by substring, so a longer provider message that embeds one of
            ' these texts also triggers the rethrow.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for ModeloECF, keyed by ChIdModeloECF from segment 0.
    ''' </summary>
    Private Function _receberModeloECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __ModeloECFBO As ModeloECFBO = Nothing
        Dim ArrChave() As String
        Dim ChIdModeloECF As String

        Try
            Dim ModeloECFBP_Servidor As BriviLio.Valor.ModeloECFBP = New BriviLio.Valor.ModeloECFBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ModeloECFBP_Local As BriviLio.Valor.ModeloECFBP = New BriviLio.Valor.ModeloECFBP(Me.LocalBDados, Me.usuarioVO)

            __ModeloECFBO = Nothing
            __ModeloECFBO = New ModeloECFBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ' A DsChave of 5;extra gives ChIdModeloECF 5. Segments after the first are ignored for
            ' this table.
            ChIdModeloECF = ArrChave(0)


            __ModeloECFBO = ModeloECFBP_Servidor._obter(ChIdModeloECF)
            If Not __ModeloECFBO Is Nothing Then
                __ModeloECFBO.IcSincronizando = True
                __ModeloECFBO.DefinirBDados(Me.LocalBDados)
                ' If this save throws, the Catch reports the error, and the entry is not deleted
                ' because the deletion call comes after it.
                __ModeloECFBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ModeloECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for ModeloMedidorDeTanque, keyed by the model id in segment 0.
    ''' </summary>
    Private Function _receberModeloMedidorDeTanque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO = Nothing
        Dim ArrChave() As String
        Dim ChIdModelo As String

        Try
            Dim ModeloMedidorDeTanqueBP_Servidor As BriviLio.Valor.ModeloMedidorDeTanqueBP = New BriviLio.Valor.ModeloMedidorDeTanqueBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ModeloMedidorDeTanqueBP_Local As BriviLio.Valor.ModeloMedidorDeTanqueBP = New BriviLio.Valor.ModeloMedidorDeTanqueBP(Me.LocalBDados, Me.usuarioVO)

            __ModeloMedidorDeTanqueBO = Nothing
            __ModeloMedidorDeTanqueBO = New ModeloMedidorDeTanqueBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ChIdModelo = ArrChave(0)


            ' A Nothing result from _obter means nothing is written locally, yet the method still
            ' returns True after deleting the entry.
            __ModeloMedidorDeTanqueBO = ModeloMedidorDeTanqueBP_Servidor._obter(ChIdModelo)
            If Not __ModeloMedidorDeTanqueBO Is Nothing Then
                __ModeloMedidorDeTanqueBO.IcSincronizando = True
                __ModeloMedidorDeTanqueBO.DefinirBDados(Me.LocalBDados)
                __ModeloMedidorDeTanqueBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ModeloMedidorDeTanque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for ModoAutorizacaoRecebimento, keyed by a single id segment.
    ''' </summary>
    Private Function _receberModoAutorizacaoRecebimento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO = Nothing
        Dim ArrChave() As String
        Dim ChIdModoAutorizacaoRecebimento As String

        Try
            Dim ModoAutorizacaoRecebimentoBP_Servidor As BriviLio.Valor.ModoAutorizacaoRecebimentoBP = New BriviLio.Valor.ModoAutorizacaoRecebimentoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ModoAutorizacaoRecebimentoBP_Local As BriviLio.Valor.ModoAutorizacaoRecebimentoBP = New BriviLio.Valor.ModoAutorizacaoRecebimentoBP(Me.LocalBDados, Me.usuarioVO)

            __ModoAutorizacaoRecebimentoBO = Nothing
            __ModoAutorizacaoRecebimentoBO = New ModoAutorizacaoRecebimentoBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ' A DsChave of 2 gives ChIdModoAutorizacaoRecebimento 2.
            ChIdModoAutorizacaoRecebimento = ArrChave(0)


            __ModoAutorizacaoRecebimentoBO = ModoAutorizacaoRecebimentoBP_Servidor._obter(ChIdModoAutorizacaoRecebimento)
            If Not __ModoAutorizacaoRecebimentoBO Is Nothing Then
                ' The flag, the connection switch and the save are applied to the one object
                ' returned by the server BP, in that order.
                __ModoAutorizacaoRecebimentoBO.IcSincronizando = True
                __ModoAutorizacaoRecebimentoBO.DefinirBDados(Me.LocalBDados)
                __ModoAutorizacaoRecebimentoBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ModoAutorizacaoRecebimento", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for Motorista, keyed by the driver id in segment 0.
    ''' </summary>
    Private Function _receberMotorista(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __MotoristaBO As MotoristaBO = Nothing
        Dim ArrChave() As String
        Dim ChIdMotorista As String

        Try
            Dim MotoristaBP_Servidor As BriviLio.Valor.MotoristaBP = New BriviLio.Valor.MotoristaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim MotoristaBP_Local As BriviLio.Valor.MotoristaBP = New BriviLio.Valor.MotoristaBP(Me.LocalBDados, Me.usuarioVO)

            __MotoristaBO = Nothing
            __MotoristaBO = New MotoristaBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ChIdMotorista = ArrChave(0)


            ' The returned object is the one that gets saved, so every field value comes from the
            ' server row.
            __MotoristaBO = MotoristaBP_Servidor._obter(ChIdMotorista)
            If Not __MotoristaBO Is Nothing Then
                __MotoristaBO.IcSincronizando = True
                __MotoristaBO.DefinirBDados(Me.LocalBDados)
                __MotoristaBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Motorista", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Rethrowing leaves the entry on the server and hands the connection failure to the
            ' caller. Every other error is absorbed here with a False result.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for MovimentoDiarioRecebivelCartao. Its key has four parts, so DsChave
    ''' must carry at least four segments: company, PDV, COO and occurrence date.
    ''' </summary>
    Private Function _receberMovimentoDiarioRecebivelCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __MovimentoDiarioRecebivelCartaoBO As MovimentoDiarioRecebivelCartaoBO = Nothing
        Dim ArrChave() As String
        Dim ChIdEmpresa As String
        Dim ChPDV As String
        Dim ChCOO As String
        Dim ChDataOcorrencia As String

        Try
            Dim MovimentoDiarioRecebivelCartaoBP_Servidor As BriviLio.Valor.MovimentoDiarioRecebivelCartaoBP = New BriviLio.Valor.MovimentoDiarioRecebivelCartaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim MovimentoDiarioRecebivelCartaoBP_Local As BriviLio.Valor.MovimentoDiarioRecebivelCartaoBP = New BriviLio.Valor.MovimentoDiarioRecebivelCartaoBP(Me.LocalBDados, Me.usuarioVO)

            __MovimentoDiarioRecebivelCartaoBO = Nothing
            __MovimentoDiarioRecebivelCartaoBO = New MovimentoDiarioRecebivelCartaoBO(Me.LocalBDados)

            ' A DsChave of 7;2;1045;X gives ChIdEmpresa 7, ChPDV 2, ChCOO 1045 and
            ' ChDataOcorrencia X, all as strings. The date segment is passed along exactly as
            ' received, without being parsed. Fewer than four segments throw
            ' IndexOutOfRangeException and return False.
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ChIdEmpresa = ArrChave(0)
            ChPDV = ArrChave(1)
            ChCOO = ArrChave(2)
            ChDataOcorrencia = ArrChave(3)


            ' The four parts go to _obter in DsChave order. Any mismatch between that order and
            ' the sender's order selects a different movement or none.
            __MovimentoDiarioRecebivelCartaoBO = MovimentoDiarioRecebivelCartaoBP_Servidor._obter(ChIdEmpresa, ChPDV, ChCOO, ChDataOcorrencia)
            If Not __MovimentoDiarioRecebivelCartaoBO Is Nothing Then
                __MovimentoDiarioRecebivelCartaoBO.IcSincronizando = True
                __MovimentoDiarioRecebivelCartaoBO.DefinirBDados(Me.LocalBDados)
                __MovimentoDiarioRecebivelCartaoBO._salvar()
            End If

            ' Deletion uses IdSincronizacao, not the composite key, so only this one
            ' synchronization entry is removed.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela MovimentoDiarioRecebivelCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for NaturezaProduto, keyed by a single id segment.
    ''' </summary>
    Private Function _receberNaturezaProduto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __NaturezaProdutoBO As NaturezaProdutoBO = Nothing
        Dim ArrChave() As String
        Dim ChIdNaturezaProduto As String

        Try
            Dim NaturezaProdutoBP_Servidor As BriviLio.Valor.NaturezaProdutoBP = New BriviLio.Valor.NaturezaProdutoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim NaturezaProdutoBP_Local As BriviLio.Valor.NaturezaProdutoBP = New BriviLio.Valor.NaturezaProdutoBP(Me.LocalBDados, Me.usuarioVO)

            __NaturezaProdutoBO = Nothing
            __NaturezaProdutoBO = New NaturezaProdutoBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ' A DsChave of 12 gives ChIdNaturezaProduto 12. An empty DsChave gives an empty key,
            ' and the result then depends on how _obter treats it.
            ChIdNaturezaProduto = ArrChave(0)


            __NaturezaProdutoBO = NaturezaProdutoBP_Servidor._obter(ChIdNaturezaProduto)
            If Not __NaturezaProdutoBO Is Nothing Then
                __NaturezaProdutoBO.IcSincronizando = True
                __NaturezaProdutoBO.DefinirBDados(Me.LocalBDados)
                ' Saved through LocalBDados after the switch above; a save failure is caught
                ' before the server entry is deleted.
                __NaturezaProdutoBO._salvar()
            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NaturezaProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same receive flow for NCMCapitulo, keyed by the chapter code in segment 0.
    ''' </summary>
    Private Function _receberNCMCapitulo(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim __NCMCapituloBO As NCMCapituloBO = Nothing
        Dim ArrChave() As String
        Dim ChCoCapitulo As String

        Try
            Dim NCMCapituloBP_Servidor As BriviLio.Valor.NCMCapituloBP = New BriviLio.Valor.NCMCapituloBP(Me.ServidorBDados, Me.usuarioVO)
            Dim NCMCapituloBP_Local As BriviLio.Valor.NCMCapituloBP = New BriviLio.Valor.NCMCapituloBP(Me.LocalBDados, Me.usuarioVO)

            __NCMCapituloBO = Nothing
            __NCMCapituloBO = New NCMCapituloBO(Me.LocalBDados)

            ArrChave = SincronizacaoBO.DsChave.Split(";")
            ' A DsChave of 84 gives ChCoCapitulo 84. The code stays text, so any leading zeros in
            ' the segment are preserved.
            ChCoCapitulo = ArrChave(0)


            __NCMCapituloBO = NCMCapituloBP_Servidor._obter(ChCoCapitulo)
            If Not __NCMCapituloBO Is Nothing Then
                __NCMCapituloBO.IcSincronizando = True
                __NCMCapituloBO.DefinirBDados(Me.LocalBDados)
                __NCMCapituloBO._salvar()
            End If

            ' Returning True after deletion tells the caller that this entry is done, whether or
            ' not a local row was written.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NCMCapitulo", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' As in the other receive functions, only the two connection-loss texts are rethrown.
            ' A False result leaves the NCMCapitulo entry on the server.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

#End Region

#End Region

End Class
