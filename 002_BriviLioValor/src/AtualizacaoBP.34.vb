' Pushes locally queued changes for eleven record types to the server, one queue entry per call.
' Each _enviar function splits the entry's DsChave on semicolons into the key fields of one
' record. It loads that record through a BP bound to LocalBDados and saves it through the BDados
' of a second BP bound to ServidorBDados. After that save, or when the record is no longer found
' locally, the queue entry is removed with _excluirSincronizacaoLocal. Failures are reported
' through the Andamento event and LogErrosEmTxt; connection-loss errors propagate to the caller,
' and any other error makes the function return False.
Imports System.Data.OleDb

Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Infraestrutura
Imports BriviLio.Valor.Comum.Collections
Imports BriviLio.Valor.Comum.Metadados

Partial Public Class AtualizacaoBP

#Region "Propriedades"

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Sends one Abastecimento record named by a queue entry to the server and returns True once
    ''' the entry has been handled. DsChave holds IdFilial then Codigo, so "3;1500" gives IdFilial
    ''' "3" and Codigo "1500". QtTotalDeRegistro and QtRegistroProcessado are only used in the
    ''' failure report, never changed here.
    ''' </summary>
    Private Function _enviarAbastecimento(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AbastecimentoBP As AbastecimentoBP
        Dim AbastecimentoRemoto As AbastecimentoBP
        Dim AbastecimentoBO As AbastecimentoBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String


        Try

            ' Two BPs over the same type, both carrying usuarioVO: the local one does the lookup,
            ' while the server one is only used for the BDados the save goes through.
            AbastecimentoBP = New BriviLio.Valor.AbastecimentoBP(LocalBDados, usuarioVO)
            AbastecimentoRemoto = New BriviLio.Valor.AbastecimentoBP(ServidorBDados, usuarioVO)
            AbastecimentoBO = New AbastecimentoBO(AbastecimentoRemoto.BDados)

            ' Split keeps each field as raw text with no trimming. Fields past the second are
            ' ignored. A key with fewer than two fields, or a Nothing DsChave, throws inside the
            ' Try and ends in the False branch.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)

            ' The lookup runs against the local database. A Nothing result, such as for a record
            ' removed after it was queued, skips the save, but the queue entry is still deleted
            ' below.
            AbastecimentoBO = AbastecimentoBP._obter(IdFilial, Codigo)

            If AbastecimentoBO IsNot Nothing Then
                ' The flag and the BDados swap both happen before _salvar, so the record keeps the
                ' values read locally but is written through the server's BDados.
                AbastecimentoBO.IcSincronizando = True
                AbastecimentoBO.DefinirBDados(AbastecimentoRemoto.BDados)
                AbastecimentoBO._salvar()
            End If


            ' Reached only after _salvar returned without throwing, so a failed save leaves the
            ' queue entry in place for a later attempt instead of dropping the change.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Andamento is raised only on failure, with the caller's counters and Incremento, so a
            ' listener can still advance its progress past this entry and show the error text.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Abastecimento", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The check is a substring match on the message. A closed connection or a connection
            ' forcibly closed by the remote host is rethrown, so the caller sees a lost link
            ' rather than one bad entry. Every other error returns False with the entry still
            ' queued.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same flow as _enviarAbastecimento for AcertoAbastecimento records, also keyed by IdFilial
    ''' then Codigo. The return value follows the same rule: True when the entry is handled or the
    ''' record is gone locally, False on an ordinary error, and an exception on connection loss.
    ''' </summary>
    Private Function _enviarAcertoAbastecimento(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AcertoAbastecimentoBP As AcertoAbastecimentoBP
        Dim AcertoAbastecimentoRemoto As AcertoAbastecimentoBP
        Dim AcertoAbastecimentoBO As AcertoAbastecimentoBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String


        Try

            AcertoAbastecimentoBP = New BriviLio.Valor.AcertoAbastecimentoBP(LocalBDados, usuarioVO)
            AcertoAbastecimentoRemoto = New BriviLio.Valor.AcertoAbastecimentoBP(ServidorBDados, usuarioVO)
            AcertoAbastecimentoBO = New AcertoAbastecimentoBO(AcertoAbastecimentoRemoto.BDados)

            ' For "5;20", IdFilial is "5" and Codigo is "20"; a one-field key fails on Chave(1)
            ' and returns False.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)

            ' The record is read from the local database, and only a non-Nothing result is written
            ' to the server.
            AcertoAbastecimentoBO = AcertoAbastecimentoBP._obter(IdFilial, Codigo)

            If AcertoAbastecimentoBO IsNot Nothing Then
                AcertoAbastecimentoBO.IcSincronizando = True
                AcertoAbastecimentoBO.DefinirBDados(AcertoAbastecimentoRemoto.BDados)
                AcertoAbastecimentoBO._salvar()
            End If


            ' The queue entry is removed only after the save path finished, including the case
            ' where nothing was found to send.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AcertoAbastecimento", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection-loss messages escape; everything else is logged, reported
            ' and turned into False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AcumuloFidelidadeAdministradora record to the server using the same two-field key,
    ''' IdFilial then Codigo, and the same local-read, server-save order.
    ''' </summary>
    Private Function _enviarAcumuloFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AcumuloFidelidadeAdministradoraBP As AcumuloFidelidadeAdministradoraBP
        Dim AcumuloFidelidadeAdministradoraRemoto As AcumuloFidelidadeAdministradoraBP
        Dim AcumuloFidelidadeAdministradoraBO As AcumuloFidelidadeAdministradoraBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String


        Try

            AcumuloFidelidadeAdministradoraBP = New BriviLio.Valor.AcumuloFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraRemoto = New BriviLio.Valor.AcumuloFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraBO = New AcumuloFidelidadeAdministradoraBO(AcumuloFidelidadeAdministradoraRemoto.BDados)

            ' Positions matter: swapping the two fields in DsChave would look up a different
            ' record or none at all.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)

            AcumuloFidelidadeAdministradoraBO = AcumuloFidelidadeAdministradoraBP._obter(IdFilial, Codigo)

            If AcumuloFidelidadeAdministradoraBO IsNot Nothing Then
                ' The record is marked, pointed at the server BDados and saved, in that order,
                ' before the queue entry is touched.
                AcumuloFidelidadeAdministradoraBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraBO.DefinirBDados(AcumuloFidelidadeAdministradoraRemoto.BDados)
                AcumuloFidelidadeAdministradoraBO._salvar()
            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AcumuloFidelidadeAdministradora", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A connection-loss message is rethrown here with the entry still queued, because the
            ' delete above was never reached.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AcumuloFidelidadeAdministradoraAbastecimento record, whose key has three fields:
    ''' IdFilial, Codigo and IdAcumuloFidelidadeAdministradora. For "3;1500;42" the lookup is
    ''' _obter("3", "1500", "42").
    ''' </summary>
    Private Function _enviarAcumuloFidelidadeAdministradoraAbastecimento(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AcumuloFidelidadeAdministradoraAbastecimentoBP As AcumuloFidelidadeAdministradoraAbastecimentoBP
        Dim AcumuloFidelidadeAdministradoraAbastecimentoRemoto As AcumuloFidelidadeAdministradoraAbastecimentoBP
        Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String
        Dim IdAcumuloFidelidadeAdministradora As String


        Try

            AcumuloFidelidadeAdministradoraAbastecimentoBP = New BriviLio.Valor.AcumuloFidelidadeAdministradoraAbastecimentoBP(LocalBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraAbastecimentoRemoto = New BriviLio.Valor.AcumuloFidelidadeAdministradoraAbastecimentoBP(ServidorBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraAbastecimentoBO = New AcumuloFidelidadeAdministradoraAbastecimentoBO(AcumuloFidelidadeAdministradoraAbastecimentoRemoto.BDados)

            ' A two-field key such as "3;1500" splits into only two elements, so Chave(2) throws
            ' and the function returns False without sending anything.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)
            IdAcumuloFidelidadeAdministradora = Chave(2)

            ' All three key parts go to _obter as strings; no numeric parsing happens in this
            ' method.
            AcumuloFidelidadeAdministradoraAbastecimentoBO = AcumuloFidelidadeAdministradoraAbastecimentoBP._obter(IdFilial, Codigo, IdAcumuloFidelidadeAdministradora)

            If AcumuloFidelidadeAdministradoraAbastecimentoBO IsNot Nothing Then
                AcumuloFidelidadeAdministradoraAbastecimentoBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(AcumuloFidelidadeAdministradoraAbastecimentoRemoto.BDados)
                AcumuloFidelidadeAdministradoraAbastecimentoBO._salvar()
            End If


            ' As in the other functions, the entry is cleared only once the save path completes.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AcumuloFidelidadeAdministradoraAbastecimento", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AcumuloFidelidadeAdministradoraCupomFiscal record, identified by five key fields in
    ''' the order IdFilial, Codigo, DtCupomFiscal, CdCupomFiscal, TpCupomFiscal.
    ''' </summary>
    Private Function _enviarAcumuloFidelidadeAdministradoraCupomFiscal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AcumuloFidelidadeAdministradoraCupomFiscalBP As AcumuloFidelidadeAdministradoraCupomFiscalBP
        Dim AcumuloFidelidadeAdministradoraCupomFiscalRemoto As AcumuloFidelidadeAdministradoraCupomFiscalBP
        Dim AcumuloFidelidadeAdministradoraCupomFiscalBO As AcumuloFidelidadeAdministradoraCupomFiscalBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String
        Dim DtCupomFiscal As String
        Dim CdCupomFiscal As String
        Dim TpCupomFiscal As String


        Try

            AcumuloFidelidadeAdministradoraCupomFiscalBP = New BriviLio.Valor.AcumuloFidelidadeAdministradoraCupomFiscalBP(LocalBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraCupomFiscalRemoto = New BriviLio.Valor.AcumuloFidelidadeAdministradoraCupomFiscalBP(ServidorBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraCupomFiscalBO = New AcumuloFidelidadeAdministradoraCupomFiscalBO(AcumuloFidelidadeAdministradoraCupomFiscalRemoto.BDados)

            ' For "a;b;c;d;e", DtCupomFiscal gets "c", CdCupomFiscal "d" and TpCupomFiscal "e".
            ' The date part is kept as text exactly as written in the key, so it must not contain
            ' a semicolon or the later fields shift.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)
            DtCupomFiscal = Chave(2)
            CdCupomFiscal = Chave(3)
            TpCupomFiscal = Chave(4)

            ' The five values are passed to _obter in the same order they were split, so the key
            ' layout and this call must change together.
            AcumuloFidelidadeAdministradoraCupomFiscalBO = AcumuloFidelidadeAdministradoraCupomFiscalBP._obter(IdFilial, Codigo, DtCupomFiscal, CdCupomFiscal, TpCupomFiscal)

            If AcumuloFidelidadeAdministradoraCupomFiscalBO IsNot Nothing Then
                AcumuloFidelidadeAdministradoraCupomFiscalBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraCupomFiscalBO.DefinirBDados(AcumuloFidelidadeAdministradoraCupomFiscalRemoto.BDados)
                AcumuloFidelidadeAdministradoraCupomFiscalBO._salvar()
            End If


            ' The entry is deleted whether or not a local record was found, as long as no
            ' exception occurred.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AcumuloFidelidadeAdministradoraCupomFiscal", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AcumuloFidelidadeAdministradoraNotaSaida record using a four-field key: IdFilial,
    ''' Codigo, IdAcumuloFidelidadeAdministradora and IdNotaSaida, in that order.
    ''' </summary>
    Private Function _enviarAcumuloFidelidadeAdministradoraNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AcumuloFidelidadeAdministradoraNotaSaidaBP As AcumuloFidelidadeAdministradoraNotaSaidaBP
        Dim AcumuloFidelidadeAdministradoraNotaSaidaRemoto As AcumuloFidelidadeAdministradoraNotaSaidaBP
        Dim AcumuloFidelidadeAdministradoraNotaSaidaBO As AcumuloFidelidadeAdministradoraNotaSaidaBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String
        Dim IdAcumuloFidelidadeAdministradora As String
        Dim IdNotaSaida As String


        Try

            AcumuloFidelidadeAdministradoraNotaSaidaBP = New BriviLio.Valor.AcumuloFidelidadeAdministradoraNotaSaidaBP(LocalBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraNotaSaidaRemoto = New BriviLio.Valor.AcumuloFidelidadeAdministradoraNotaSaidaBP(ServidorBDados, usuarioVO)
            AcumuloFidelidadeAdministradoraNotaSaidaBO = New AcumuloFidelidadeAdministradoraNotaSaidaBO(AcumuloFidelidadeAdministradoraNotaSaidaRemoto.BDados)

            ' For "3;1500;42;7", IdNotaSaida is "7"; a key with only three fields throws on
            ' Chave(3) and returns False.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)
            IdAcumuloFidelidadeAdministradora = Chave(2)
            IdNotaSaida = Chave(3)

            AcumuloFidelidadeAdministradoraNotaSaidaBO = AcumuloFidelidadeAdministradoraNotaSaidaBP._obter(IdFilial, Codigo, IdAcumuloFidelidadeAdministradora, IdNotaSaida)

            If AcumuloFidelidadeAdministradoraNotaSaidaBO IsNot Nothing Then
                ' The record read locally is saved through the server BDados; the local copy is
                ' never saved on this path.
                AcumuloFidelidadeAdministradoraNotaSaidaBO.IcSincronizando = True
                AcumuloFidelidadeAdministradoraNotaSaidaBO.DefinirBDados(AcumuloFidelidadeAdministradoraNotaSaidaRemoto.BDados)
                AcumuloFidelidadeAdministradoraNotaSaidaBO._salvar()
            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AcumuloFidelidadeAdministradoraNotaSaida", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A rethrow leaves the queue entry intact, so the same record is attempted again on
            ' the next run.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AdiantamentoCliente record to the server, keyed by IdFilial then Codigo, with the
    ''' same return and error rules as the other functions.
    ''' </summary>
    Private Function _enviarAdiantamentoCliente(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AdiantamentoClienteBP As AdiantamentoClienteBP
        Dim AdiantamentoClienteRemoto As AdiantamentoClienteBP
        Dim AdiantamentoClienteBO As AdiantamentoClienteBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String


        Try

            AdiantamentoClienteBP = New BriviLio.Valor.AdiantamentoClienteBP(LocalBDados, usuarioVO)
            AdiantamentoClienteRemoto = New BriviLio.Valor.AdiantamentoClienteBP(ServidorBDados, usuarioVO)
            AdiantamentoClienteBO = New AdiantamentoClienteBO(AdiantamentoClienteRemoto.BDados)

            ' For "2;310", IdFilial is "2" and Codigo is "310"; any third field is ignored.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)

            AdiantamentoClienteBO = AdiantamentoClienteBP._obter(IdFilial, Codigo)

            If AdiantamentoClienteBO IsNot Nothing Then
                ' The flag is set on the in-memory record only on this send path, immediately
                ' before the switch to the server BDados and the save.
                AdiantamentoClienteBO.IcSincronizando = True
                AdiantamentoClienteBO.DefinirBDados(AdiantamentoClienteRemoto.BDados)
                AdiantamentoClienteBO._salvar()
            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AdiantamentoCliente", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Other errors, including a bad key, only log and return False, leaving the entry
            ' queued.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AdministradoraCartao record, which is keyed by Codigo alone with no IdFilial. For
    ''' "27" the lookup is _obter("27"), and for "27;9" the extra field is ignored.
    ''' </summary>
    Private Function _enviarAdministradoraCartao(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AdministradoraCartaoBP As AdministradoraCartaoBP
        Dim AdministradoraCartaoRemoto As AdministradoraCartaoBP
        Dim AdministradoraCartaoBO As AdministradoraCartaoBO = Nothing
        Dim Chave() As String

        Dim Codigo As String


        Try

            AdministradoraCartaoBP = New BriviLio.Valor.AdministradoraCartaoBP(LocalBDados, usuarioVO)
            AdministradoraCartaoRemoto = New BriviLio.Valor.AdministradoraCartaoBP(ServidorBDados, usuarioVO)
            AdministradoraCartaoBO = New AdministradoraCartaoBO(AdministradoraCartaoRemoto.BDados)

            ' Only the first element is read, so even a key without any semicolon works: Split
            ' then returns a one-element array.
            Chave = SincronizacaoBO.DsChave.Split(";"c)

            Codigo = Chave(0)

            AdministradoraCartaoBO = AdministradoraCartaoBP._obter(Codigo)

            If AdministradoraCartaoBO IsNot Nothing Then
                ' Same order as elsewhere: mark, switch to the server BDados, save, and only then
                ' clear the entry.
                AdministradoraCartaoBO.IcSincronizando = True
                AdministradoraCartaoBO.DefinirBDados(AdministradoraCartaoRemoto.BDados)
                AdministradoraCartaoBO._salvar()
            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AdministradoraCartao", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AdministradoraCartaoEDI record, keyed by Codigo alone, following the same
    ''' read-local, save-remote, delete-entry order.
    ''' </summary>
    Private Function _enviarAdministradoraCartaoEDI(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AdministradoraCartaoEDIBP As AdministradoraCartaoEDIBP
        Dim AdministradoraCartaoEDIRemoto As AdministradoraCartaoEDIBP
        Dim AdministradoraCartaoEDIBO As AdministradoraCartaoEDIBO = Nothing
        Dim Chave() As String

        Dim Codigo As String


        Try

            AdministradoraCartaoEDIBP = New BriviLio.Valor.AdministradoraCartaoEDIBP(LocalBDados, usuarioVO)
            AdministradoraCartaoEDIRemoto = New BriviLio.Valor.AdministradoraCartaoEDIBP(ServidorBDados, usuarioVO)
            AdministradoraCartaoEDIBO = New AdministradoraCartaoEDIBO(AdministradoraCartaoEDIRemoto.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";"c)

            ' A single-field key gives Codigo directly, for example "14" becomes Codigo "14".
            Codigo = Chave(0)

            AdministradoraCartaoEDIBO = AdministradoraCartaoEDIBP._obter(Codigo)

            If AdministradoraCartaoEDIBO IsNot Nothing Then
                AdministradoraCartaoEDIBO.IcSincronizando = True
                AdministradoraCartaoEDIBO.DefinirBDados(AdministradoraCartaoEDIRemoto.BDados)
                AdministradoraCartaoEDIBO._salvar()
            End If


            ' Skipped when _salvar throws, so the change stays queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AdministradoraCartaoEDI", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AdministradoraFidelidade record, keyed by Codigo alone, and returns True once the
    ''' queue entry is removed.
    ''' </summary>
    Private Function _enviarAdministradoraFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AdministradoraFidelidadeBP As AdministradoraFidelidadeBP
        Dim AdministradoraFidelidadeRemoto As AdministradoraFidelidadeBP
        Dim AdministradoraFidelidadeBO As AdministradoraFidelidadeBO = Nothing
        Dim Chave() As String

        Dim Codigo As String


        Try

            AdministradoraFidelidadeBP = New BriviLio.Valor.AdministradoraFidelidadeBP(LocalBDados, usuarioVO)
            AdministradoraFidelidadeRemoto = New BriviLio.Valor.AdministradoraFidelidadeBP(ServidorBDados, usuarioVO)
            AdministradoraFidelidadeBO = New AdministradoraFidelidadeBO(AdministradoraFidelidadeRemoto.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";"c)

            Codigo = Chave(0)

            ' A Nothing result still counts as handled: the function skips the save, deletes the
            ' entry and returns True.
            AdministradoraFidelidadeBO = AdministradoraFidelidadeBP._obter(Codigo)

            If AdministradoraFidelidadeBO IsNot Nothing Then
                AdministradoraFidelidadeBO.IcSincronizando = True
                AdministradoraFidelidadeBO.DefinirBDados(AdministradoraFidelidadeRemoto.BDados)
                AdministradoraFidelidadeBO._salvar()
            End If


            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AdministradoraFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss messages propagate to the caller; any other failure returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends an AdministradoraTerminal record, keyed by IdFilial then Codigo, for example "4;88"
    ''' gives IdFilial "4" and Codigo "88".
    ''' </summary>
    Private Function _enviarAdministradoraTerminal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                        ByVal QtTotalDeRegistro As Integer, _
                                        ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AdministradoraTerminalBP As AdministradoraTerminalBP
        Dim AdministradoraTerminalRemoto As AdministradoraTerminalBP
        Dim AdministradoraTerminalBO As AdministradoraTerminalBO = Nothing
        Dim Chave() As String

        Dim IdFilial As String
        Dim Codigo As String


        Try

            AdministradoraTerminalBP = New BriviLio.Valor.AdministradoraTerminalBP(LocalBDados, usuarioVO)
            AdministradoraTerminalRemoto = New BriviLio.Valor.AdministradoraTerminalBP(ServidorBDados, usuarioVO)
            AdministradoraTerminalBO = New AdministradoraTerminalBO(AdministradoraTerminalRemoto.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";"c)

            IdFilial = Chave(0)
            Codigo = Chave(1)

            ' The local lookup decides whether anything is sent; there is no check against the
            ' server before saving.
            AdministradoraTerminalBO = AdministradoraTerminalBP._obter(IdFilial, Codigo)

            If AdministradoraTerminalBO IsNot Nothing Then
                AdministradoraTerminalBO.IcSincronizando = True
                AdministradoraTerminalBO.DefinirBDados(AdministradoraTerminalRemoto.BDados)
                AdministradoraTerminalBO._salvar()
            End If


            ' Clearing the entry after the save keeps each queued change until it has been written
            ' or found missing locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela AdministradoraTerminal", ex.Message, Enumerador.AndamentoProcessamento.Incremento, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same split as the other functions: a lost connection is rethrown, while anything
            ' else returns False and the entry stays queued.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
                    ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function


#End Region

End Class
