' Copies records queued for synchronization from the local database to the server, using one
' private function per table, eleven in all, each with the same steps. Each function receives a
' queue entry whose DsChave holds the record's key fields joined by semicolons. It reads that
' record through a business-process object bound to LocalBDados, rebinds the record to
' ServidorBDados, saves it there and then deletes the queue entry locally. The two counters passed
' in are used only to report a failure through the Andamento event. On error each function logs
' and returns False, which keeps the entry queued, or rethrows when the message shows the
' connection was lost.
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient
Imports NReco.PdfGenerator

Partial Public Class AtualizacaoBP
#Region "Sincronização"

    ''' <summary>
    ''' Sends one LacreBomba record to the server. It returns True once the queue entry has been
    ''' removed, including when the record no longer exists locally. It returns False on any failure
    ''' other than a lost connection, which leaves the entry in the local queue.
    ''' </summary>
    Private Function _enviarLacreBomba(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        ' Holds the semicolon-separated key parts from DsChave. Position, not name, decides which
        ' key field each part feeds.
        Dim arrChave() As String
        Dim c, fi, nf As String
        Dim _LacreBombaBO As LacreBombaBO = Nothing

        Try
            ' Both objects belong to the same business class. The Exportar one reads the record
            ' from the local database; the Importar one only supplies the server's BDados before
            ' the save.
            Dim _LacreBombaBPExportar As New LacreBombaBP(LocalBDados, usuarioVO)
            Dim _LacreBombaBPImportar As New LacreBombaBP(ServidorBDados, usuarioVO)
            _LacreBombaBO = New LacreBombaBO(_LacreBombaBPImportar.BDados)

            ' Split keeps empty parts, so "1;;3" yields three items with an empty middle one. With
            ' fewer than three parts the indexing below throws IndexOutOfRangeException, and the
            ' catch turns that into a False return because its message matches neither connection
            ' text.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            ' The second key part goes to nf and the third to fi, and _obter receives them in that
            ' order. For DsChave "5;12;3" the call is _obter("5", "12", "3").
            nf = arrChave(1)
            fi = arrChave(2)
            _LacreBombaBO = _LacreBombaBPExportar._obter(c, nf, fi)
            ' Nothing here means the record is absent locally, for example deleted after it was
            ' queued. Nothing is written to the server, yet the queue entry is still removed
            ' below.
            If (_LacreBombaBO IsNot Nothing) Then
                ' The flag is set before rebinding and saving, so _salvar runs with it already on.
                _LacreBombaBO.IcSincronizando = True
                ' Rebinding to the server's BDados makes the following _salvar write to the server
                ' instead of back to the local database.
                _LacreBombaBO.DefinirBDados(_LacreBombaBPImportar.BDados)
                _LacreBombaBO._salvar()
            End If
            ' Reached only after the save returned without throwing. If _salvar fails, control
            ' jumps to the catch and the entry survives for a later attempt.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports the failure with the counts the caller supplied, so the progress display
            ' shows which record position failed out of the total.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LacreBomba", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The two texts are the Portuguese messages for a closed connection and for a
            ' connection cancelled by the remote host. They are matched as literal substrings, so
            ' only these exact wordings make the exception propagate; any other error is logged
            ' and ends in False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LacresMDFe record to the server using a three-part key. The return values and the
    ''' rethrow rule match the LacreBomba sender.
    ''' </summary>
    Private Function _enviarLacresMDFe(ByVal SincronizacaoBO As SincronizacaoBO,
                                       ByVal QtTotalDeRegistro As Integer,
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, s, t As String
        Dim _LacresMDFeBO As LacresMDFeBO = Nothing

        Try
            Dim _LacresMDFeBPExportar As New LacresMDFeBP(LocalBDados, usuarioVO)
            Dim _LacresMDFeBPImportar As New LacresMDFeBP(ServidorBDados, usuarioVO)
            _LacresMDFeBO = New LacresMDFeBO(_LacresMDFeBPImportar.BDados)

            ' Parts go to c, s and t in split order and reach _obter unchanged. For DsChave
            ' "2;1;40" the call is _obter("2", "1", "40").
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            s = arrChave(1)
            t = arrChave(2)
            _LacresMDFeBO = _LacresMDFeBPExportar._obter(c, s, t)
            ' When the local read finds nothing, the save is skipped but the method still reports
            ' success.
            If (_LacresMDFeBO IsNot Nothing) Then
                _LacresMDFeBO.IcSincronizando = True
                _LacresMDFeBO.DefinirBDados(_LacresMDFeBPImportar.BDados)
                _LacresMDFeBO._salvar()
            End If
            ' Deleting the queue entry only after a completed save means a failed attempt can be
            ' repeated from the same entry.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LacresMDFe", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A lost connection propagates to the caller instead of being reported as a per-record
            ' failure with a False result.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LanBancoHoras record to the server. Its key has four parts, so DsChave must
    ''' contain at least three semicolons.
    ''' </summary>
    Private Function _enviarLanBancoHoras(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, p, dL, t As String
        Dim _LanBancoHorasBO As LanBancoHorasBO = Nothing

        Try
            Dim _LanBancoHorasBPExportar As New LanBancoHorasBP(LocalBDados, usuarioVO)
            Dim _LanBancoHorasBPImportar As New LanBancoHorasBP(ServidorBDados, usuarioVO)
            _LanBancoHorasBO = New LanBancoHorasBO(_LanBancoHorasBPImportar.BDados)

            ' For DsChave "A;B;C;D", c is "A", p is "B", dL is "C" and t is "D". A three-part key
            ' throws at arrChave(3), and the method then returns False.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            p = arrChave(1)
            dL = arrChave(2)
            t = arrChave(3)
            ' The four values are passed in key order; swapping them here would look up a
            ' different record or none.
            _LanBancoHorasBO = _LanBancoHorasBPExportar._obter(c, p, dL, t)
            If (_LanBancoHorasBO IsNot Nothing) Then
                _LanBancoHorasBO.IcSincronizando = True
                _LanBancoHorasBO.DefinirBDados(_LanBancoHorasBPImportar.BDados)
                _LanBancoHorasBO._salvar()
            End If
            ' The entry is removed whether or not a local record was found, so a missing record is
            ' not retried.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LanBancoHoras", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Any exception from the split, the read, the save or the queue deletion lands here,
            ' so a failure in _excluirSincronizacaoLocal after a successful save also returns
            ' False or rethrows.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Sends one LanCaixaGeral record to the server using a two-part key.
    ''' </summary>
    Private Function _enviarLanCaixaGeral(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, cg As String
        Dim _LanCaixaGeralBO As LanCaixaGeralBO = Nothing

        Try
            Dim _LanCaixaGeralBPExportar As New LanCaixaGeralBP(LocalBDados, usuarioVO)
            Dim _LanCaixaGeralBPImportar As New LanCaixaGeralBP(ServidorBDados, usuarioVO)
            _LanCaixaGeralBO = New LanCaixaGeralBO(_LanCaixaGeralBPImportar.BDados)

            ' Only the first two parts are read, so a key like "1;9;extra" still works and the
            ' third part is ignored.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            cg = arrChave(1)
            _LanCaixaGeralBO = _LanCaixaGeralBPExportar._obter(c, cg)
            If (_LanCaixaGeralBO IsNot Nothing) Then
                _LanCaixaGeralBO.IcSincronizando = True
                _LanCaixaGeralBO.DefinirBDados(_LanCaixaGeralBPImportar.BDados)
                ' The save targets the server because DefinirBDados switched the record's database
                ' object on the line before.
                _LanCaixaGeralBO._salvar()
            End If
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table name in the message text tells the progress listener which sender failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LanCaixaGeral", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LancamentoFluxoCaixa record to the server using a two-part key in the order c, fC.
    ''' </summary>
    Private Function _enviarLancamentoFluxoCaixa(ByVal SincronizacaoBO As SincronizacaoBO,
                                                 ByVal QtTotalDeRegistro As Integer,
                                                 ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, fC As String
        Dim _LancamentoFluxoCaixaBO As LancamentoFluxoCaixaBO = Nothing

        Try
            Dim _LancamentoFluxoCaixaBPExportar As New LancamentoFluxoCaixaBP(LocalBDados, usuarioVO)
            Dim _LancamentoFluxoCaixaBPImportar As New LancamentoFluxoCaixaBP(ServidorBDados, usuarioVO)
            _LancamentoFluxoCaixaBO = New LancamentoFluxoCaixaBO(_LancamentoFluxoCaixaBPImportar.BDados)

            ' For DsChave "3;77", c is "3" and fC is "77". A key with no semicolon fails at
            ' arrChave(1) and returns False.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            fC = arrChave(1)
            _LancamentoFluxoCaixaBO = _LancamentoFluxoCaixaBPExportar._obter(c, fC)
            If (_LancamentoFluxoCaixaBO IsNot Nothing) Then
                _LancamentoFluxoCaixaBO.IcSincronizando = True
                _LancamentoFluxoCaixaBO.DefinirBDados(_LancamentoFluxoCaixaBPImportar.BDados)
                _LancamentoFluxoCaixaBO._salvar()
            End If
            ' Removing the entry only after the save keeps the local queue and the server
            ' consistent for records that were written.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LancamentoFluxoCaixa", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection messages escape this function; the caller sees every other
            ' error only as the False result.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LancamentoPontoProgramaFidelidade record to the server. Its key is a single part,
    ''' so this sender cannot fail on a short key.
    ''' </summary>
    Private Function _enviarLancamentoPontoProgramaFidelidade(ByVal SincronizacaoBO As SincronizacaoBO,
                                                             ByVal QtTotalDeRegistro As Integer,
                                                             ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim i As String
        Dim _LancamentoPontoProgramaFidelidadeBO As LancamentoPontoProgramaFidelidadeBO = Nothing

        Try
            Dim _LancamentoPontoProgramaFidelidadeBPExportar As New LancamentoPontoProgramaFidelidadeBP(LocalBDados, usuarioVO)
            Dim _LancamentoPontoProgramaFidelidadeBPImportar As New LancamentoPontoProgramaFidelidadeBP(ServidorBDados, usuarioVO)
            _LancamentoPontoProgramaFidelidadeBO = New LancamentoPontoProgramaFidelidadeBO(_LancamentoPontoProgramaFidelidadeBPImportar.BDados)

            ' Only arrChave(0) is used. A key without a semicolon is taken whole, and an empty
            ' DsChave yields one empty part instead of an error.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            i = arrChave(0)
            ' The lookup needs just one identifying value, unlike the other senders here.
            _LancamentoPontoProgramaFidelidadeBO = _LancamentoPontoProgramaFidelidadeBPExportar._obter(i)
            If (_LancamentoPontoProgramaFidelidadeBO IsNot Nothing) Then
                _LancamentoPontoProgramaFidelidadeBO.IcSincronizando = True
                _LancamentoPontoProgramaFidelidadeBO.DefinirBDados(_LancamentoPontoProgramaFidelidadeBPImportar.BDados)
                _LancamentoPontoProgramaFidelidadeBO._salvar()
            End If
            ' Runs even when the lookup returned Nothing, so the entry is consumed either way.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LancamentoPontoProgramaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LanCcBancaria record to the server using a two-part key passed as c, cC.
    ''' </summary>
    Private Function _enviarLanCcBancaria(ByVal SincronizacaoBO As SincronizacaoBO,
                                          ByVal QtTotalDeRegistro As Integer,
                                          ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, cC As String
        Dim _LanCcBancariaBO As LanCcBancariaBO = Nothing

        Try
            Dim _LanCcBancariaBPExportar As New LanCcBancariaBP(LocalBDados, usuarioVO)
            Dim _LanCcBancariaBPImportar As New LanCcBancariaBP(ServidorBDados, usuarioVO)
            _LanCcBancariaBO = New LanCcBancariaBO(_LanCcBancariaBPImportar.BDados)

            ' For DsChave "1;4", c is "1" and cC is "4". Extra trailing parts are ignored.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            cC = arrChave(1)
            _LanCcBancariaBO = _LanCcBancariaBPExportar._obter(c, cC)
            If (_LanCcBancariaBO IsNot Nothing) Then
                _LanCcBancariaBO.IcSincronizando = True
                _LanCcBancariaBO.DefinirBDados(_LanCcBancariaBPImportar.BDados)
                _LanCcBancariaBO._salvar()
            End If
            ' Deleted last, so a save that throws leaves this entry queued.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LanCcBancaria", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LanCCPessoa record to the server using a two-part key passed as c, p.
    ''' </summary>
    Private Function _enviarLanCCPessoa(ByVal SincronizacaoBO As SincronizacaoBO,
                                        ByVal QtTotalDeRegistro As Integer,
                                        ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, p As String
        Dim _LanCCPessoaBO As LanCCPessoaBO = Nothing

        Try
            Dim _LanCCPessoaBPExportar As New LanCCPessoaBP(LocalBDados, usuarioVO)
            Dim _LanCCPessoaBPImportar As New LanCCPessoaBP(ServidorBDados, usuarioVO)
            _LanCCPessoaBO = New LanCCPessoaBO(_LanCCPessoaBPImportar.BDados)

            ' For DsChave "2;150", c is "2" and p is "150". A missing second part makes the method
            ' return False.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            p = arrChave(1)
            _LanCCPessoaBO = _LanCCPessoaBPExportar._obter(c, p)
            If (_LanCCPessoaBO IsNot Nothing) Then
                _LanCCPessoaBO.IcSincronizando = True
                _LanCCPessoaBO.DefinirBDados(_LanCCPessoaBPImportar.BDados)
                _LanCCPessoaBO._salvar()
            End If
            ' Success here means the entry left the local queue, not necessarily that a record
            ' reached the server.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LanCCPessoa", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LanContaGerencial record to the server using a three-part key passed as c, dL, cG.
    ''' </summary>
    Private Function _enviarLanContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO,
                                              ByVal QtTotalDeRegistro As Integer,
                                              ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, dL, cG As String
        Dim _LanContaGerencialBO As LanContaGerencialBO = Nothing

        Try
            Dim _LanContaGerencialBPExportar As New LanContaGerencialBP(LocalBDados, usuarioVO)
            Dim _LanContaGerencialBPImportar As New LanContaGerencialBP(ServidorBDados, usuarioVO)
            _LanContaGerencialBO = New LanContaGerencialBO(_LanContaGerencialBPImportar.BDados)

            ' For DsChave "1;X;9", c is "1", dL is "X" and cG is "9". Two parts are not enough and
            ' end in False.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            dL = arrChave(1)
            cG = arrChave(2)
            _LanContaGerencialBO = _LanContaGerencialBPExportar._obter(c, dL, cG)
            If (_LanContaGerencialBO IsNot Nothing) Then
                _LanContaGerencialBO.IcSincronizando = True
                _LanContaGerencialBO.DefinirBDados(_LanContaGerencialBPImportar.BDados)
                _LanContaGerencialBO._salvar()
            End If
            ' Runs only after the save completed or was skipped for a missing record.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LanContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends one LanContaGerencialConsolidado record to the server. It has the longest key of these
    ''' senders, five parts.
    ''' </summary>
    Private Function _enviarLanContaGerencialConsolidado(ByVal SincronizacaoBO As SincronizacaoBO,
                                                         ByVal QtTotalDeRegistro As Integer,
                                                         ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, l, cG, a, m As String
        Dim _LanContaGerencialConsolidadoBO As LanContaGerencialConsolidadoBO = Nothing

        Try
            Dim _LanContaGerencialConsolidadoBPExportar As New LanContaGerencialConsolidadoBP(LocalBDados, usuarioVO)
            Dim _LanContaGerencialConsolidadoBPImportar As New LanContaGerencialConsolidadoBP(ServidorBDados, usuarioVO)
            _LanContaGerencialConsolidadoBO = New LanContaGerencialConsolidadoBO(_LanContaGerencialConsolidadoBPImportar.BDados)

            ' For DsChave "1;2;30;7;4", c is "1", l is "2", cG is "30", a is "7" and m is "4". Any
            ' key with four or fewer parts throws and returns False.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            l = arrChave(1)
            cG = arrChave(2)
            a = arrChave(3)
            m = arrChave(4)
            ' All five values are passed in split order; the lookup relies on that order matching
            ' the layout used when the key was queued.
            _LanContaGerencialConsolidadoBO = _LanContaGerencialConsolidadoBPExportar._obter(c, l, cG, a, m)
            If (_LanContaGerencialConsolidadoBO IsNot Nothing) Then
                _LanContaGerencialConsolidadoBO.IcSincronizando = True
                _LanContaGerencialConsolidadoBO.DefinirBDados(_LanContaGerencialConsolidadoBPImportar.BDados)
                _LanContaGerencialConsolidadoBO._salvar()
            End If
            ' As in the other senders, the queue entry is removed even when the local lookup found
            ' nothing.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LanContaGerencialConsolidado", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Sends one LayOutCamposNotaFiscalSaida record to the server using a two-part key passed as c,
    ''' b.
    ''' </summary>
    Private Function _enviarLayOutCamposNotaFiscalSaida(ByVal SincronizacaoBO As SincronizacaoBO,
                                                        ByVal QtTotalDeRegistro As Integer,
                                                        ByVal QtRegistroProcessado As Integer) As Boolean
        Dim arrChave() As String
        Dim c, b As String
        Dim _LayOutCamposNotaFiscalSaidaBO As LayOutCamposNotaFiscalSaidaBO = Nothing

        Try
            Dim _LayOutCamposNotaFiscalSaidaBPExportar As New LayOutCamposNotaFiscalSaidaBP(LocalBDados, usuarioVO)
            Dim _LayOutCamposNotaFiscalSaidaBPImportar As New LayOutCamposNotaFiscalSaidaBP(ServidorBDados, usuarioVO)
            _LayOutCamposNotaFiscalSaidaBO = New LayOutCamposNotaFiscalSaidaBO(_LayOutCamposNotaFiscalSaidaBPImportar.BDados)

            ' For DsChave "1;5", c is "1" and b is "5". Parts after the second are ignored.
            arrChave = SincronizacaoBO.DsChave.Split(";"c)
            c = arrChave(0)
            b = arrChave(1)
            _LayOutCamposNotaFiscalSaidaBO = _LayOutCamposNotaFiscalSaidaBPExportar._obter(c, b)
            If (_LayOutCamposNotaFiscalSaidaBO IsNot Nothing) Then
                _LayOutCamposNotaFiscalSaidaBO.IcSincronizando = True
                _LayOutCamposNotaFiscalSaidaBO.DefinirBDados(_LayOutCamposNotaFiscalSaidaBPImportar.BDados)
                _LayOutCamposNotaFiscalSaidaBO._salvar()
            End If
            ' Reached only when neither the read nor the save threw.
            Call _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LayOutCamposNotaFiscalSaida", ex.Message, Enumerador.AndamentoProcessamento.Falha, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A connection loss is rethrown so the caller stops treating the failure as belonging
            ' to this one record.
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
