' Pushes locally recorded changes to the server, one pending synchronization entry at a time, for
' the NCM classification tables, their CEST variants and the price negotiation tables. Each
' routine splits the entry's DsChave on semicolons into its table's key fields and reads the row
' through a business object bound to LocalBDados. It then rebinds that object to ServidorBDados,
' saves it there, and removes the local entry. All routines share LocalBDados, ServidorBDados and
' usuarioVO with the rest of the class, and report failures through the Andamento event and the
' text error log. They return True when the entry was handled, False for an error that should not
' stop the run, and rethrow when the message reports a lost connection.
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Eventos"

#End Region

#Region "Métodos (FUNCTION/SUB) Privados"

    ''' <summary>
    ''' Sends one NCMCapituloCEST row. DsChave holds "NCM code;CEST chapter", so "1234;5" yields the
    ''' NCM code "1234", passed as text, and chapter 5, passed as an integer. QtTotalDeRegistro and
    ''' QtRegistroProcessado are only used by the progress event on the error path.
    ''' </summary>
    Private Function _enviarNCMCapituloCEST(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmcapitulocestBO As NCMCapituloCESTBO = Nothing

        Try

            ' Both business processes share usuarioVO and differ only in their database: the local
            ' one reads the row, and the server one only supplies its BDados for the later rebind.
            Dim ncmcapitulocestBPLocal As New NCMCapituloCESTBP(LocalBDados, usuarioVO)
            Dim ncmcapitulocestBPServidor As New NCMCapituloCESTBP(ServidorBDados, usuarioVO)
            ncmcapitulocestBO = New NCMCapituloCESTBO(ncmcapitulocestBPServidor.BDados)

            ' Fields are positional. A key with fewer than two parts raises an index error on the
            ' next lines, and the Catch below turns it into a False result.
            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCM As String = dsAuxChaveServidor(0)
            Dim dsCapituloCEST As String = dsAuxChaveServidor(1)

            ' CInt throws on a non-numeric chapter, and that error is handled like any other
            ' failure.
            ncmcapitulocestBO = ncmcapitulocestBPLocal._obter(dsCodigoNCM, CInt(dsCapituloCEST))
            ' A row missing locally is not treated as an error: nothing is written to the server,
            ' but the entry is still removed and True is returned.
            If ncmcapitulocestBO IsNot Nothing Then

                ' The flag is set before the save, so _salvar runs with it already True. What it
                ' changes is decided inside the business object.
                ncmcapitulocestBO.IcSincronizando = True
                ' The order matters. The row is read from the local database first, and only then
                ' is the object pointed at the server connection, so _salvar writes the local
                ' values to the server.
                ncmcapitulocestBO.DefinirBDados(ncmcapitulocestBPServidor.BDados)
                ncmcapitulocestBO._salvar()

            End If

            ' Because the entry is removed only after the save, a failure earlier in the Try
            ' leaves it in place for a later run.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Progress listeners receive the message with the Erro state and the current counters,
            ' and the full exception goes to the text log under "Sincronizacao".
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMCapituloCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Messages containing the closed-connection text or the TCP provider forced-cancel
            ' text are rethrown so the caller's run stops. Any other message, such as a bad key or
            ' a database constraint error, returns False so the caller can go on to the next
            ' entry.
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMItem row. DsChave is "item;posição;subposição;subitem" and all four parts go
    ''' through CInt, so "3;84;71;0" reads the row keyed 3, 84, 71, 0.
    ''' </summary>
    Private Function _enviarNCMItem(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmitemBO As NCMItemBO = Nothing

        Try

            Dim ncmitemBPLocal As New NCMItemBP(LocalBDados, usuarioVO)
            Dim ncmitemBPServidor As New NCMItemBP(ServidorBDados, usuarioVO)
            ncmitemBO = New NCMItemBO(ncmitemBPServidor.BDados)

            ' A key such as "3;84;71" has only three parts, so reading index 3 fails before
            ' anything is read, and the method returns False.
            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMItem As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(1)
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(2)
            Dim dsCodigoNCMSubItem As String = dsAuxChaveServidor(3)

            ' Each CInt must succeed before _obter runs, so one non-numeric part aborts the whole
            ' entry.
            ncmitemBO = ncmitemBPLocal._obter(CInt(dsCodigoNCMItem), CInt(dsCodigoNCMPosicao), CInt(dsCodigoNCMSubPosicao), CInt(dsCodigoNCMSubItem))
            ' As in the other routines, an absent local row still counts as success.
            If ncmitemBO IsNot Nothing Then

                ncmitemBO.IcSincronizando = True
                ' Rebinding after the read sends the values loaded from the local database through
                ' the server connection.
                ncmitemBO.DefinirBDados(ncmitemBPServidor.BDados)
                ncmitemBO._salvar()

            End If

            ' Reached only when every step above completed without an exception.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Reports under the NCMItem table name. The rethrow-or-False decision follows the same
            ' connection-message rule as the NCMCapituloCEST routine.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMItem", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMItemCEST row from a five-part key. The item code stays text, while posição,
    ''' subposição, subitem and CEST chapter become integers; "0101;84;71;0;2" passes "0101" with
    ''' its leading zero intact.
    ''' </summary>
    Private Function _enviarNCMItemCEST(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmitemcestBO As NCMItemCESTBO = Nothing

        Try

            Dim ncmitemcestBPLocal As New NCMItemCESTBP(LocalBDados, usuarioVO)
            Dim ncmitemcestBPServidor As New NCMItemCESTBP(ServidorBDados, usuarioVO)
            ncmitemcestBO = New NCMItemCESTBO(ncmitemcestBPServidor.BDados)

            ' Split keeps empty parts, so "0101;;71;0;2" yields an empty posição. CInt then fails
            ' on it, and the method returns False.
            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMItem As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(1)
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(2)
            Dim dsCodigoNCMSubItem As String = dsAuxChaveServidor(3)
            Dim dsCapituloCEST As String = dsAuxChaveServidor(4)

            ' The item code stays a string here, while the plain NCMItem routine converts it with
            ' CInt, so the two tables do not read their first key field the same way.
            ncmitemcestBO = ncmitemcestBPLocal._obter(dsCodigoNCMItem, CInt(dsCodigoNCMPosicao), CInt(dsCodigoNCMSubPosicao), CInt(dsCodigoNCMSubItem), CInt(dsCapituloCEST))
            If ncmitemcestBO IsNot Nothing Then

                ncmitemcestBO.IcSincronizando = True
                ' The rebind comes after _obter has filled the object from the local database.
                ncmitemcestBO.DefinirBDados(ncmitemcestBPServidor.BDados)
                ncmitemcestBO._salvar()

            End If

            ' The entry is removed even when no local row existed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NCMItemCEST name and then follow the same
            ' rethrow-or-False rule.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMItemCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMPosicao row from "posição;subposição", both integers, so "84;71" reads the row
    ''' keyed 84, 71.
    ''' </summary>
    Private Function _enviarNCMPosicao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmposicaoBO As NCMPosicaoBO = Nothing

        Try

            Dim ncmposicaoBPLocal As New NCMPosicaoBP(LocalBDados, usuarioVO)
            Dim ncmposicaoBPServidor As New NCMPosicaoBP(ServidorBDados, usuarioVO)
            ncmposicaoBO = New NCMPosicaoBO(ncmposicaoBPServidor.BDados)

            ' Only the first two parts are used, so "84;71;9" still reads 84, 71 and the extra
            ' field is ignored.
            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(1)

            ncmposicaoBO = ncmposicaoBPLocal._obter(CInt(dsCodigoNCMPosicao), CInt(dsCodigoNCMSubPosicao))
            ' An absent local row skips the save but still leads to removal of the entry and a
            ' True result.
            If ncmposicaoBO IsNot Nothing Then

                ncmposicaoBO.IcSincronizando = True
                ' Binding to the server only after the read keeps the read on the local database.
                ncmposicaoBO.DefinirBDados(ncmposicaoBPServidor.BDados)
                ncmposicaoBO._salvar()

            End If

            ' The entry is cleared only after a successful pass through the steps above.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NCMPosicao name. Connection-loss messages
            ' propagate and all others give False.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMPosicao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMPosicaoCEST row from "posição;subposição;CEST chapter". Unlike NCMPosicao, the
    ''' posição stays text and only the last two parts are converted, so "8471;0;3" passes "8471", 0
    ''' and 3.
    ''' </summary>
    Private Function _enviarNCMPosicaoCEST(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmposicaoCESTBO As NCMPosicaoCESTBO = Nothing

        Try

            Dim ncmposicaoCESTBPLocal As New NCMPosicaoCESTBP(LocalBDados, usuarioVO)
            Dim ncmposicaoCESTBPServidor As New NCMPosicaoCESTBP(ServidorBDados, usuarioVO)
            ncmposicaoCESTBO = New NCMPosicaoCESTBO(ncmposicaoCESTBPServidor.BDados)

            ' Fewer than three parts fails at index 2 and ends in False through the Catch.
            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(1)
            Dim dsCapituloCEST As String = dsAuxChaveServidor(2)

            ncmposicaoCESTBO = ncmposicaoCESTBPLocal._obter(dsCodigoNCMPosicao, CInt(dsCodigoNCMSubPosicao), CInt(dsCapituloCEST))
            If ncmposicaoCESTBO IsNot Nothing Then

                ncmposicaoCESTBO.IcSincronizando = True
                ' As elsewhere, the object reads locally first and is then redirected so that
                ' _salvar targets the server.
                ncmposicaoCESTBO.DefinirBDados(ncmposicaoCESTBPServidor.BDados)
                ncmposicaoCESTBO._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NCMPosicaoCEST name before the
            ' connection-message check.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMPosicaoCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMSubItem row from five integer parts whose order differs from NCMItem: sub-item,
    ''' posição, subposição, item, then sub-item of item. "5;84;71;3;0" reads sub-item 5, posição
    ''' 84, subposição 71, item 3 and sub-item-of-item 0.
    ''' </summary>
    Private Function _enviarNCMSubItem(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmsubitemBO As NCMSubItemBO = Nothing

        Try

            Dim ncmsubitemBPLocal As New NCMSubItemBP(LocalBDados, usuarioVO)
            Dim ncmsubitemBPServidor As New NCMSubItemBP(ServidorBDados, usuarioVO)
            ncmsubitemBO = New NCMSubItemBO(ncmsubitemBPServidor.BDados)

            ' A key written in NCMItem's order would map its fields into the wrong slots here,
            ' because the position in the string alone decides each field's meaning.
            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMSubItem As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(1)
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(2)
            Dim dsCodigoNCMItem As String = dsAuxChaveServidor(3)
            Dim dsCodigoNCMSubItemDeItem As String = dsAuxChaveServidor(4)

            ncmsubitemBO = ncmsubitemBPLocal._obter(CInt(dsCodigoNCMSubItem), CInt(dsCodigoNCMPosicao), CInt(dsCodigoNCMSubPosicao), CInt(dsCodigoNCMItem), CInt(dsCodigoNCMSubItemDeItem))
            If ncmsubitemBO IsNot Nothing Then

                ncmsubitemBO.IcSincronizando = True
                ' Redirects the locally loaded object to the server connection before saving.
                ncmsubitemBO.DefinirBDados(ncmsubitemBPServidor.BDados)
                ncmsubitemBO._salvar()

            End If

            ' Not reached when any CInt or the save throws, so the entry is kept for retry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NCMSubItem name. Only the two connection
            ' messages escape to the caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMSubItem", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMSubItemCEST row from a six-part key. The first part, the sub-item code, stays
    ''' text, and the remaining five, ending with the CEST chapter, are converted with CInt.
    ''' </summary>
    Private Function _enviarNCMSubItemCEST(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmsubitemCESTBO As NCMSubItemCESTBO = Nothing

        Try

            Dim ncmsubitemCESTBPLocal As New NCMSubItemCESTBP(LocalBDados, usuarioVO)
            Dim ncmsubitemCESTBPServidor As New NCMSubItemCESTBP(ServidorBDados, usuarioVO)
            ncmsubitemCESTBO = New NCMSubItemCESTBO(ncmsubitemCESTBPServidor.BDados)

            ' A key of five parts is valid for NCMSubItem but fails here at index 5, giving False.
            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMSubItem As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(1)
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(2)
            Dim dsCodigoNCMItem As String = dsAuxChaveServidor(3)
            Dim dsCodigoNCMSubItemDeItem As String = dsAuxChaveServidor(4)
            Dim dsCapituloCEST As String = dsAuxChaveServidor(5)

            ncmsubitemCESTBO = ncmsubitemCESTBPLocal._obter(dsCodigoNCMSubItem, CInt(dsCodigoNCMPosicao), CInt(dsCodigoNCMSubPosicao), CInt(dsCodigoNCMItem), CInt(dsCodigoNCMSubItemDeItem), CInt(dsCapituloCEST))
            If ncmsubitemCESTBO IsNot Nothing Then

                ncmsubitemCESTBO.IcSincronizando = True
                ' Redirects the locally loaded object to the server connection only after the
                ' local read.
                ncmsubitemCESTBO.DefinirBDados(ncmsubitemCESTBPServidor.BDados)
                ncmsubitemCESTBO._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NCMSubItemCEST name before the rethrow-or-False
            ' check.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMSubItemCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMSubPosicao row from three integers: subposição, posição, then the subposição of
    ''' the subposição. "71;84;1" reads subposição 71 under posição 84 with 1 as its own
    ''' subdivision.
    ''' </summary>
    Private Function _enviarNCMSubPosicao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmsubposicaoBO As NCMSubPosicaoBO = Nothing

        Try

            Dim ncmsubposicaoBPLocal As New NCMSubPosicaoBP(LocalBDados, usuarioVO)
            Dim ncmsubposicaoBPServidor As New NCMSubPosicaoBP(ServidorBDados, usuarioVO)
            ncmsubposicaoBO = New NCMSubPosicaoBO(ncmsubposicaoBPServidor.BDados)

            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(1)
            Dim dsCodigoNCMSubPosicaoDeSubPosicao As String = dsAuxChaveServidor(2)

            ' All three parts must convert to integers before _obter is called.
            ncmsubposicaoBO = ncmsubposicaoBPLocal._obter(CInt(dsCodigoNCMSubPosicao), CInt(dsCodigoNCMPosicao), CInt(dsCodigoNCMSubPosicaoDeSubPosicao))
            If ncmsubposicaoBO IsNot Nothing Then

                ncmsubposicaoBO.IcSincronizando = True
                ' Redirects the locally loaded object to the server connection before saving.
                ncmsubposicaoBO.DefinirBDados(ncmsubposicaoBPServidor.BDados)
                ncmsubposicaoBO._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NCMSubPosicao name and then checked for
            ' connection loss.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMSubPosicao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NCMSubPosicaoCEST row from four parts. The leading subposição stays text, and the
    ''' rest, ending with the CEST chapter, become integers.
    ''' </summary>
    Private Function _enviarNCMSubPosicaoCEST(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim ncmsubposicaoCESTBO As NCMSubPosicaoCESTBO = Nothing

        Try

            Dim ncmsubposicaoCESTBPLocal As New NCMSubPosicaoCESTBP(LocalBDados, usuarioVO)
            Dim ncmsubposicaoCESTBPServidor As New NCMSubPosicaoCESTBP(ServidorBDados, usuarioVO)
            ncmsubposicaoCESTBO = New NCMSubPosicaoCESTBO(ncmsubposicaoCESTBPServidor.BDados)

            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsCodigoNCMSubPosicao As String = dsAuxChaveServidor(0)
            Dim dsCodigoNCMPosicao As String = dsAuxChaveServidor(1)
            Dim dsCodigoNCMSubPosicaoDeSubPosicao As String = dsAuxChaveServidor(2)
            Dim dsCapituloCEST As String = dsAuxChaveServidor(3)

            ' The first argument is not converted, so its exact characters reach _obter, including
            ' any leading zeros.
            ncmsubposicaoCESTBO = ncmsubposicaoCESTBPLocal._obter(dsCodigoNCMSubPosicao, CInt(dsCodigoNCMPosicao), CInt(dsCodigoNCMSubPosicaoDeSubPosicao), CInt(dsCapituloCEST))
            If ncmsubposicaoCESTBO IsNot Nothing Then

                ncmsubposicaoCESTBO.IcSincronizando = True
                ' Redirects the locally loaded object to the server connection, so the save goes
                ' to the server.
                ncmsubposicaoCESTBO.DefinirBDados(ncmsubposicaoCESTBPServidor.BDados)
                ncmsubposicaoCESTBO._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NCMSubPosicaoCEST name, then either rethrown or
            ' turned into False.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NCMSubPosicaoCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NegociacaoDePreco row keyed by negotiation id and company id, so "10;1" reads
    ''' negotiation 10 of company 1.
    ''' </summary>
    Private Function _enviarNegociacaoDePreco(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim negociacaodeprecoBO As NegociacaoDePrecoBO = Nothing

        Try

            Dim negociacaodeprecoBPLocal As New NegociacaoDePrecoBP(LocalBDados, usuarioVO)
            Dim negociacaodeprecoBPServidor As New NegociacaoDePrecoBP(ServidorBDados, usuarioVO)
            negociacaodeprecoBO = New NegociacaoDePrecoBO(negociacaodeprecoBPServidor.BDados)

            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsId As String = dsAuxChaveServidor(0)
            Dim dsIdEmpresa As String = dsAuxChaveServidor(1)

            ' Both ids go through CInt, so a blank or non-numeric part ends the entry with False.
            negociacaodeprecoBO = negociacaodeprecoBPLocal._obter(CInt(dsId), CInt(dsIdEmpresa))
            If negociacaodeprecoBO IsNot Nothing Then

                negociacaodeprecoBO.IcSincronizando = True
                ' Redirects the locally loaded negotiation to the server connection before saving.
                negociacaodeprecoBO.DefinirBDados(negociacaodeprecoBPServidor.BDados)
                negociacaodeprecoBO._salvar()

            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NegociacaoDePreco name before the
            ' connection-message check.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NegociacaoDePreco", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends one NegociacaoDePrecoProduto row keyed by negotiation, company and product ids;
    ''' "10;1;250" reads product 250 of negotiation 10 in company 1.
    ''' </summary>
    Private Function _enviarNegociacaoDePrecoProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim negociacaodeprecoprodutoBO As NegociacaoDePrecoProdutoBO = Nothing

        Try

            Dim negociacaodeprecoprodutoBPLocal As New NegociacaoDePrecoProdutoBP(LocalBDados, usuarioVO)
            Dim negociacaodeprecoprodutoBPServidor As New NegociacaoDePrecoProdutoBP(ServidorBDados, usuarioVO)
            negociacaodeprecoprodutoBO = New NegociacaoDePrecoProdutoBO(negociacaodeprecoprodutoBPServidor.BDados)

            Dim dsAuxChaveServidor() As String = SincronizacaoBO.DsChave.Split(CChar(";"))
            Dim dsIdNegociacaoDePreco As String = dsAuxChaveServidor(0)
            Dim dsIdEmpresa As String = dsAuxChaveServidor(1)
            Dim dsIdProduto As String = dsAuxChaveServidor(2)

            ' All three ids must be integers. Fewer than three parts fails at index 2 before this
            ' call.
            negociacaodeprecoprodutoBO = negociacaodeprecoprodutoBPLocal._obter(CInt(dsIdNegociacaoDePreco), CInt(dsIdEmpresa), CInt(dsIdProduto))
            If negociacaodeprecoprodutoBO IsNot Nothing Then

                negociacaodeprecoprodutoBO.IcSincronizando = True
                ' Redirects the locally loaded object to the server connection before saving.
                negociacaodeprecoprodutoBO.DefinirBDados(negociacaodeprecoprodutoBPServidor.BDados)
                negociacaodeprecoprodutoBO._salvar()

            End If

            ' The local entry is dropped whether or not a local row was found, as long as no
            ' exception occurred.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failures here are reported under the NegociacaoDePrecoProduto name. The same two
            ' connection messages decide between rethrowing and returning False.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NegociacaoDePrecoProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not (ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1) _
            OrElse Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

#End Region

End Class
