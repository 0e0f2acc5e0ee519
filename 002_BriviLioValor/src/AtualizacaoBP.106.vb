' Applies deletions recorded in local synchronization entries to the server database, one table
' per function, all inside the "Servidor" region of the partial AtualizacaoBP class. Each function
' takes a SincronizacaoBO whose DsChave holds the key of the deleted row as semicolon-separated
' fields. It looks the row up through a BP built on ServidorBDados and usuarioVO, and deletes it
' if found. It then removes the local synchronization entry. Failures are reported through the
' Andamento event and LogErrosEmTxt, and the function returns False instead of throwing, so a
' caller can count the entry as failed and keep going.
Imports BriviLio.Valor.Comum
Imports DFe.Utils
Imports DFe.Classes.Flags

Partial Public Class AtualizacaoBP

#Region "Servidor"

    ''' <summary>
    ''' Deletes a NegociacaoDePrecoProduto row on the server using the three-field key stored in
    ''' SincronizacaoBO.DsChave. It returns True once the local synchronization entry is removed,
    ''' including when no matching server row exists, and False after any exception.
    ''' QtTotalDeRegistro and QtRegistroProcessado are used only for the error progress report.
    ''' </summary>
    Private Function _excluirNegociacaoDePrecoProdutoServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""

            ' The BP is created on ServidorBDados, so its BDados points at the server database,
            ' and the BO below is handed that same connection.
            Dim NegociacaoDePrecoProduto As New NegociacaoDePrecoProdutoBP(ServidorBDados, usuarioVO)
            Dim NegociacaoDePrecoProdutoBO As New NegociacaoDePrecoProdutoBO(NegociacaoDePrecoProduto.BDados)
            ' DsChave is split on ";" and fields are taken by position. For example, "10;20;30"
            ' gives chave0 "10", chave1 "20" and chave2 "30". Extra fields are ignored. A key with
            ' fewer than three fields raises IndexOutOfRangeException, which the Catch turns into
            ' a False result.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)

            ' The instance created above is replaced by whatever _obter returns, so the Nothing
            ' check below tests the lookup result.
            NegociacaoDePrecoProdutoBO = NegociacaoDePrecoProduto._obter(strChave0, strChave1, strChave2)

            ' When the row is not on the server, nothing is deleted, but the flow still reaches
            ' the local cleanup. A missing server row is therefore treated as already
            ' synchronized.
            If Not (NegociacaoDePrecoProdutoBO Is Nothing) Then

                ' The fetched object is bound to the BP's server connection before _consultar, so
                ' the query and the delete run against the same database the lookup used.
                NegociacaoDePrecoProdutoBO.DefinirBDados(NegociacaoDePrecoProduto.BDados)

                NegociacaoDePrecoProdutoBO._consultar()

                ' The object is marked as synchronizing just before _excluir, so the delete runs
                ' with that mark set; _excluir is reached on no other path here.
                NegociacaoDePrecoProdutoBO.IcSincronizando = True

                NegociacaoDePrecoProdutoBO._excluir()
            End If

            ' This runs only after the server delete has returned without an exception. If
            ' anything above throws, the local entry is left in place.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The error report carries the table name and the exception message with status Erro.
            ' It passes the caller's counters through unchanged, and the same exception is also
            ' written to the text log under "Sincronizacao".
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NegociacaoDePrecoProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Same flow for NegociacaoDePreco, whose key has two fields. A DsChave such as "5;7" yields
    ''' chave0 "5" and chave1 "7". A single-field value fails at vetorString(1) and returns False.
    ''' </summary>
    Private Function _excluirNegociacaoDePrecoServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1 As String
            strChave0 = ""
            strChave1 = ""

            Dim NegociacaoDePreco As New NegociacaoDePrecoBP(ServidorBDados, usuarioVO)
            Dim NegociacaoDePrecoBO As New NegociacaoDePrecoBO(NegociacaoDePreco.BDados)
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)

            ' The lookup uses the two key fields in the order they appear in DsChave, so that
            ' order must match the _obter parameter order.
            NegociacaoDePrecoBO = NegociacaoDePreco._obter(strChave0, strChave1)

            If Not (NegociacaoDePrecoBO Is Nothing) Then

                NegociacaoDePrecoBO.DefinirBDados(NegociacaoDePreco.BDados)

                NegociacaoDePrecoBO._consultar()

                NegociacaoDePrecoBO.IcSincronizando = True

                NegociacaoDePrecoBO._excluir()
            End If

            ' The local entry is cleared whether or not the server row existed, as in the other
            ' functions.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NegociacaoDePreco", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMSubPosicaoCEST server row identified by four key fields. It is the same
    ''' lookup, query, mark and delete sequence, followed by local cleanup, with False returned on
    ''' any exception.
    ''' </summary>
    Private Function _excluirNCMSubPosicaoCESTServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2, strchave3 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""
            strchave3 = ""

            Dim NCMSubPosicaoCEST As New NCMSubPosicaoCESTBP(ServidorBDados, usuarioVO)
            Dim NCMSubPosicaoCESTBO As New NCMSubPosicaoCESTBO(NCMSubPosicaoCEST.BDados)
            ' Four positions are read. "1;2;3;4" maps to chave0..strchave3 in that order, and a
            ' DsChave with three or fewer fields ends in the Catch.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)
            strchave3 = vetorString(3)

            NCMSubPosicaoCESTBO = NCMSubPosicaoCEST._obter(strChave0, strChave1, strChave2, strchave3)

            If Not (NCMSubPosicaoCESTBO Is Nothing) Then

                NCMSubPosicaoCESTBO.DefinirBDados(NCMSubPosicaoCEST.BDados)

                NCMSubPosicaoCESTBO._consultar()

                ' The synchronizing mark is set after _consultar has loaded the object, so loading
                ' does not clear a mark set earlier.
                NCMSubPosicaoCESTBO.IcSincronizando = True

                NCMSubPosicaoCESTBO._excluir()
            End If

            ' Reached only when the lookup and any delete succeeded.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMSubPosicaoCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMSubPosicao server row from a three-field key, following the same sequence as
    ''' the other server deletions.
    ''' </summary>
    Private Function _excluirNCMSubPosicaoServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""

            Dim NCMSubPosicao As New NCMSubPosicaoBP(ServidorBDados, usuarioVO)
            Dim NCMSubPosicaoBO As New NCMSubPosicaoBO(NCMSubPosicao.BDados)
            ' With "A;B;C" the three fields go to chave0, chave1 and chave2. Empty fields such as
            ' "A;;C" still split into three entries, and the empty string is passed on as the
            ' middle key.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)

            NCMSubPosicaoBO = NCMSubPosicao._obter(strChave0, strChave1, strChave2)

            If Not (NCMSubPosicaoBO Is Nothing) Then

                NCMSubPosicaoBO.DefinirBDados(NCMSubPosicao.BDados)

                NCMSubPosicaoBO._consultar()

                NCMSubPosicaoBO.IcSincronizando = True

                NCMSubPosicaoBO._excluir()
            End If

            ' Clearing the local entry is the last step before returning True.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMSubPosicao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMSubItemCEST server row, whose key has six fields, the most of any function
    ''' here.
    ''' </summary>
    Private Function _excluirNCMSubItemCESTServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2, strChave3, strChave4, strChave5 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""
            strChave3 = ""
            strChave4 = ""
            strChave5 = ""

            Dim NCMSubItemCEST As New NCMSubItemCESTBP(ServidorBDados, usuarioVO)
            Dim NCMSubItemCESTBO As New NCMSubItemCESTBO(NCMSubItemCEST.BDados)
            ' Six positions are read, 0 through 5. A DsChave with five or fewer fields throws at
            ' the first missing index, and nothing has been deleted at that point.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)
            strChave3 = vetorString(3)
            strChave4 = vetorString(4)
            strChave5 = vetorString(5)
            ' All six fields are passed to _obter in DsChave order.
            NCMSubItemCESTBO = NCMSubItemCEST._obter(strChave0, strChave1, strChave2, strChave3, strChave4, strChave5)
            If Not (NCMSubItemCESTBO Is Nothing) Then

                NCMSubItemCESTBO.DefinirBDados(NCMSubItemCEST.BDados)

                NCMSubItemCESTBO._consultar()

                NCMSubItemCESTBO.IcSincronizando = True

                NCMSubItemCESTBO._excluir()
            End If

            ' The local entry is removed even when _obter found no row.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMSubItemCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMSubItem server row from a five-field key using the same sequence.
    ''' </summary>
    Private Function _excluirNCMSubItemServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2, strChave3, strChave4 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""
            strChave3 = ""
            strChave4 = ""

            Dim NCMSubItem As New NCMSubItemBP(ServidorBDados, usuarioVO)
            Dim NCMSubItemBO As New NCMSubItemBO(NCMSubItem.BDados)
            ' "a;b;c;d;e" gives chave0 "a" through chave4 "e". Any further fields are ignored.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)
            strChave3 = vetorString(3)
            strChave4 = vetorString(4)
            NCMSubItemBO = NCMSubItem._obter(strChave0, strChave1, strChave2, strChave3, strChave4)
            If Not (NCMSubItemBO Is Nothing) Then

                NCMSubItemBO.DefinirBDados(NCMSubItem.BDados)

                NCMSubItemBO._consultar()

                NCMSubItemBO.IcSincronizando = True

                ' The delete runs only for a row that _obter returned and _consultar reloaded on
                ' the server connection.
                NCMSubItemBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMSubItem", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMPosicaoCEST server row identified by three key fields.
    ''' </summary>
    Private Function _excluirNCMPosicaoCESTServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""

            Dim NCMPosicaoCEST As New NCMPosicaoCESTBP(ServidorBDados, usuarioVO)
            Dim NCMPosicaoCESTBO As New NCMPosicaoCESTBO(NCMPosicaoCEST.BDados)
            ' Three positions are read, and a shorter DsChave sends control to the Catch before
            ' any server call is made.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)

            NCMPosicaoCESTBO = NCMPosicaoCEST._obter(strChave0, strChave1, strChave2)

            If Not (NCMPosicaoCESTBO Is Nothing) Then

                NCMPosicaoCESTBO.DefinirBDados(NCMPosicaoCEST.BDados)

                NCMPosicaoCESTBO._consultar()

                NCMPosicaoCESTBO.IcSincronizando = True

                NCMPosicaoCESTBO._excluir()
            End If

            ' The local entry is cleared after the delete, or after a lookup that found nothing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMPosicaoCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMPosicao server row from a two-field key.
    ''' </summary>
    Private Function _excluirNCMPosicaoServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1 As String
            strChave0 = ""
            strChave1 = ""

            Dim NCMPosicao As New NCMPosicaoBP(ServidorBDados, usuarioVO)
            Dim NCMPosicaoBO As New NCMPosicaoBO(NCMPosicao.BDados)
            ' "X;Y" yields chave0 "X" and chave1 "Y". A DsChave without a ";" has a single
            ' element, so reading index 1 fails and the function returns False.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)

            NCMPosicaoBO = NCMPosicao._obter(strChave0, strChave1)

            If Not (NCMPosicaoBO Is Nothing) Then

                NCMPosicaoBO.DefinirBDados(NCMPosicao.BDados)

                NCMPosicaoBO._consultar()

                NCMPosicaoBO.IcSincronizando = True

                NCMPosicaoBO._excluir()
            End If

            ' Reached only if no step above threw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMPosicao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMItemCEST server row from a five-field key, using the same steps as NCMSubItem.
    ''' </summary>
    Private Function _excluirNCMItemCESTServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2, strChave3, strChave4 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""
            strChave3 = ""
            strChave4 = ""

            Dim NCMItemCEST As New NCMItemCESTBP(ServidorBDados, usuarioVO)
            Dim NCMItemCESTBO As New NCMItemCESTBO(NCMItemCEST.BDados)
            ' Five fields are taken by position, 0 through 4. Fewer fields mean an exception and a
            ' False return with the local entry kept.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)
            strChave3 = vetorString(3)
            strChave4 = vetorString(4)
            NCMItemCESTBO = NCMItemCEST._obter(strChave0, strChave1, strChave2, strChave3, strChave4)
            If Not (NCMItemCESTBO Is Nothing) Then

                NCMItemCESTBO.DefinirBDados(NCMItemCEST.BDados)

                NCMItemCESTBO._consultar()

                NCMItemCESTBO.IcSincronizando = True

                NCMItemCESTBO._excluir()
            End If

            ' The local synchronization entry is removed after a successful or skipped server
            ' delete.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMItemCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMItem server row identified by four key fields.
    ''' </summary>
    Private Function _excluirNCMItemServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1, strChave2, strChave3 As String
            strChave0 = ""
            strChave1 = ""
            strChave2 = ""
            strChave3 = ""

            Dim NCMItem As New NCMItemBP(ServidorBDados, usuarioVO)
            Dim NCMItemBO As New NCMItemBO(NCMItem.BDados)
            ' "1;2;3;4" fills chave0..chave3. A three-field DsChave throws at index 3.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)
            strChave2 = vetorString(2)
            strChave3 = vetorString(3)
            NCMItemBO = NCMItem._obter(strChave0, strChave1, strChave2, strChave3)
            If Not (NCMItemBO Is Nothing) Then

                NCMItemBO.DefinirBDados(NCMItem.BDados)

                NCMItemBO._consultar()

                NCMItemBO.IcSincronizando = True

                NCMItemBO._excluir()
            End If

            ' Cleanup happens only after the delete block finishes without error.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMItem", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMCapituloCEST server row from a two-field key.
    ''' </summary>
    Private Function _excluirNCMCapituloCESTServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0, strChave1 As String
            strChave0 = ""
            strChave1 = ""

            Dim NCMCapituloCEST As New NCMCapituloCESTBP(ServidorBDados, usuarioVO)
            Dim NCMCapituloCESTBO As New NCMCapituloCESTBO(NCMCapituloCEST.BDados)
            ' Two positions are read. Extra fields after the second are ignored, and a single
            ' field throws at index 1.
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)
            strChave1 = vetorString(1)

            NCMCapituloCESTBO = NCMCapituloCEST._obter(strChave0, strChave1)

            If Not (NCMCapituloCESTBO Is Nothing) Then

                NCMCapituloCESTBO.DefinirBDados(NCMCapituloCEST.BDados)

                NCMCapituloCESTBO._consultar()

                NCMCapituloCESTBO.IcSincronizando = True

                NCMCapituloCESTBO._excluir()
            End If

            ' The local entry is cleared even when the lookup returned Nothing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMCapituloCEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes an NCMCapitulo server row whose key is a single field.
    ''' </summary>
    Private Function _excluirNCMCapituloServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0 As String
            strChave0 = ""

            Dim NCMCapitulo As New NCMCapituloBP(ServidorBDados, usuarioVO)
            Dim NCMCapituloBO As New NCMCapituloBO(NCMCapitulo.BDados)
            ' Split always yields at least one element, so index 0 never throws. A DsChave without
            ' ";" is used whole as the key, while "7;8" uses only "7".
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)

            NCMCapituloBO = NCMCapitulo._obter(strChave0)

            If Not (NCMCapituloBO Is Nothing) Then

                NCMCapituloBO.DefinirBDados(NCMCapitulo.BDados)

                NCMCapituloBO._consultar()

                NCMCapituloBO.IcSincronizando = True

                NCMCapituloBO._excluir()
            End If

            ' The local entry is removed once the lookup and any delete complete.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NCMCapitulo", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Deletes a NaturezaProduto server row whose key is a single field, using the same sequence
    ''' and error reporting as the other functions.
    ''' </summary>
    Private Function _excluirNaturezaProdutoServidor(ByVal SincronizacaoBO As BriviLio.Valor.SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim vetorString As String()
            Dim strChave0 As String
            strChave0 = ""

            Dim NaturezaProduto As New NaturezaProdutoBP(ServidorBDados, usuarioVO)
            Dim NaturezaProdutoBO As New NaturezaProdutoBO(NaturezaProduto.BDados)
            ' Only the first field is used. For example, "3" and "3;x" both look up key "3".
            vetorString = SincronizacaoBO.DsChave.Split(";")
            strChave0 = vetorString(0)

            NaturezaProdutoBO = NaturezaProduto._obter(strChave0)

            If Not (NaturezaProdutoBO Is Nothing) Then

                NaturezaProdutoBO.DefinirBDados(NaturezaProduto.BDados)

                NaturezaProdutoBO._consultar()

                NaturezaProdutoBO.IcSincronizando = True

                NaturezaProdutoBO._excluir()
            End If

            ' Clearing the local entry last means a failed server delete leaves it for a later
            ' pass of the caller.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The report names NaturezaProduto and carries status Erro; after it the function
            ' returns False instead of rethrowing.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela NaturezaProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try


    End Function

#End Region


End Class
