' Copies single records from the server database into the local database, one function per table,
' each driven by a SincronizacaoBO whose DsChave holds that record's key fields joined by
' semicolons. Every function takes the same path: split the key, fetch the record through a BP
' built on ServidorBDados, flag it as synchronizing, hand it LocalBDados and save it, then delete
' the sync entry on the server through _excluirSincronizacaoServidor. Failures are reported
' through the Andamento event and written to the text log. A closed or remotely dropped connection
' is rethrown to the caller, while any other error yields False and leaves the sync entry on the
' server. All the functions share ServidorBDados, LocalBDados and usuarioVO from the class.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.IO.Compression
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum.VersaoXML.Utilidade
Imports BriviLio.ValorCTe
Imports System.Data.OleDb
Imports BriviLio.ValorNFe

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Receives one NFeCTe record. DsChave must carry five fields in the order
    ''' Empresa;Filial;Ano;NumeroNotaNFeCTe;CTe. For example, "1;3;7;150;0" gives Empresa "1",
    ''' Filial "3", Ano "7", NumeroNotaNFeCTe "150" and CTe "0". Returns True once the sync entry is
    ''' deleted and False after a logged error that is not a connection loss.
    ''' </summary>
    Private Function _receberNFeCTe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vNciReal As NFeCTeBO = Nothing

            ' The record is read only through this server-side BP; the object it returns is the
            ' one later written locally.
            Dim NFeCTeServidorBP As New NFeCTeBP(ServidorBDados, Me.usuarioVO)
            Dim NFeCTeRemotoBP As NFeCTeBP = Nothing

            NFeCTeRemotoBP = New NFeCTeBP(LocalBDados, usuarioVO)
            vNciReal = New NFeCTeBO(LocalBDados)
            ' Split keeps every field as a string and ignores any field past the fifth. A key with
            ' fewer than five fields throws IndexOutOfRangeException on the chave(n) reads below,
            ' which the Catch turns into False with the entry left in place.
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim Empresa = chave(0)
            Dim Filial = chave(1)
            Dim Ano = chave(2)
            Dim NumeroNotaNFeCTe = chave(3)
            Dim CTe = chave(4)
            ' _obter's result replaces the BO constructed just above, so what gets saved is
            ' whatever the server lookup returns.
            vNciReal = NFeCTeServidorBP._obter(Empresa, Filial, Ano, NumeroNotaNFeCTe, CTe)
            ' When the lookup returns Nothing, nothing is written locally. The sync entry is still
            ' deleted and True returned, so an absent record counts as handled.
            If (vNciReal IsNot Nothing) Then
                ' The flag is set before DefinirBDados and _salvar, so the save sees
                ' IcSincronizando as True.
                vNciReal.IcSincronizando = True
                ' Gives the object fetched from the server the local database before saving, so
                ' the save is issued with LocalBDados.
                vNciReal.DefinirBDados(LocalBDados)
                vNciReal._salvar()
            End If
            ' Reached only after the fetch and save succeed. If either throws, control jumps to
            ' the Catch and this server entry is not removed.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports the failure with the processed and total counts and the literal 3 as fourth
            ' argument, then logs the whole exception under "Sincronizacao".
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NFeCTe", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' IndexOf returns -1 when the text is absent, so this test is true only when the
            ' message contains the closed-connection text. It is a case-sensitive substring match
            ' on the localized message, so the same error worded in another language does not
            ' match.
            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                ' Rethrowing lets the caller see a lost connection instead of a plain False.
                ' Reporting and logging have already happened above.
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                ' The same treatment applies to a connection forcibly cancelled by the remote
                ' host, matched on the full TCP provider text including the parentheses.
                Throw ex
            End If

            ' Any other error, such as a malformed key or a failed save, ends here with False and
            ' the sync entry still on the server.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one NfeMDFe record keyed by three fields, FilialId;Ano;NrNota. For example,
    ''' "3;7;42" asks the server for FilialId "3", Ano "7" and NrNota "42". Unlike NFeCTe, the key
    ''' has no empresa field.
    ''' </summary>
    Private Function _receberNfeMDFe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim viNfeMDFeReal As NfeMDFeBO = Nothing
            Dim NfeMDFeServidorBP As New NfeMDFeBP(ServidorBDados, Me.usuarioVO)
            Dim NfeMDFeRemotoBP As NfeMDFeBP = Nothing

            NfeMDFeRemotoBP = New NfeMDFeBP(LocalBDados, usuarioVO)
            viNfeMDFeReal = New NfeMDFeBO(LocalBDados)
            ' A two-field key fails at chave(2) and returns False. A fourth field would be
            ' ignored.
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim FilialId = chave(0)
            Dim Ano = chave(1)
            Dim NrNota = chave(2)
            ' The lookup result, not the BO built above, decides what is saved.
            viNfeMDFeReal = NfeMDFeServidorBP._obter(FilialId, Ano, NrNota)
            ' A Nothing result skips the save but still reaches the deletion and returns True.
            If (viNfeMDFeReal IsNot Nothing) Then
                viNfeMDFeReal.IcSincronizando = True
                viNfeMDFeReal.DefinirBDados(LocalBDados)
                viNfeMDFeReal._salvar()
            End If
            ' Deletion goes by IdSincronizacao rather than the parsed key, so exactly the entry
            ' passed in is removed.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The title names NfeMDFe, so progress messages identify which table failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NfeMDFe", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            ' Errors other than connection loss are absorbed here after being reported and logged.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one NotaEntrada record keyed by four fields, Empresa;Filial;Serie;Lancamento. For
    ''' example, "1;3;A;900" yields Serie "A" and Lancamento "900".
    ''' </summary>
    Private Function _receberNotaEntrada(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vnotaentradaReal As NotaEntradaBO = Nothing

            Dim NotaEntradaServidorBP As New NotaEntradaBP(ServidorBDados, Me.usuarioVO)
            Dim NotaEntradaRemotoBP As NotaEntradaBP = Nothing

            NotaEntradaRemotoBP = New NotaEntradaBP(LocalBDados, usuarioVO)
            vnotaentradaReal = New NotaEntradaBO(LocalBDados)
            ' Any key value that itself contains a semicolon would shift the following parts into
            ' the wrong variables.
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim Empresa = chave(0)
            Dim Filial = chave(1)
            Dim Serie = chave(2)
            Dim Lancamento = chave(3)
            ' All four parts reach _obter as the raw strings produced by Split.
            vnotaentradaReal = NotaEntradaServidorBP._obter(Empresa, Filial, Serie, Lancamento)
            ' The save happens only for a found record, while the deletion below runs either way.
            If (vnotaentradaReal IsNot Nothing) Then
                vnotaentradaReal.IcSincronizando = True
                vnotaentradaReal.DefinirBDados(LocalBDados)
                vnotaentradaReal._salvar()
            End If
            ' Must follow the save. Swapping the two would drop the entry even when the save
            ' fails.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NotaEntrada", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            ' Returns False without rethrowing, so a single bad NotaEntrada key does not raise to
            ' the caller.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one NotaSaida record keyed by three fields, FilialId;Serie;NrNota. For example,
    ''' "3;1;500" gives Serie "1" and NrNota "500".
    ''' </summary>
    Private Function _receberNotaSaida(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim viNotaSaidaReal As NotaSaidaBO = Nothing
            Dim NotaSaidaServidorBP As New NotaSaidaBP(ServidorBDados, Me.usuarioVO)
            Dim NotaSaidaRemotoBP As NotaSaidaBP = Nothing

            NotaSaidaRemotoBP = New NotaSaidaBP(LocalBDados, usuarioVO)
            viNotaSaidaReal = New NotaSaidaBO(LocalBDados)
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim FilialId = chave(0)
            Dim Serie = chave(1)
            Dim NrNota = chave(2)
            ' The lookup takes filial, serie and number only, in that order; passing them in
            ' another order would query a different record.
            viNotaSaidaReal = NotaSaidaServidorBP._obter(FilialId, Serie, NrNota)
            If (viNotaSaidaReal IsNot Nothing) Then
                viNotaSaidaReal.IcSincronizando = True
                viNotaSaidaReal.DefinirBDados(LocalBDados)
                viNotaSaidaReal._salvar()
            End If
            ' Runs after a found record has been saved, or straight after a Nothing lookup.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela NotaSaida", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            ' A failed NotaSaida receive is reported once through Andamento and once to the log
            ' file, then signalled to the caller as False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one ObservacaoInventarioEstoque record keyed by EmpresaId;FilialId;Data.
    ''' </summary>
    Private Function _receberObservacaoInventarioEstoque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vobservacaoinventarioestoqueReal As ObservacaoInventarioEstoqueBO = Nothing

            Dim ObservacaoInventarioEstoqueServidorBP As New ObservacaoInventarioEstoqueBP(ServidorBDados, Me.usuarioVO)
            Dim ObservacaoInventarioEstoqueRemotoBP As ObservacaoInventarioEstoqueBP = Nothing

            ObservacaoInventarioEstoqueRemotoBP = New ObservacaoInventarioEstoqueBP(LocalBDados, usuarioVO)
            vobservacaoinventarioestoqueReal = New ObservacaoInventarioEstoqueBO(LocalBDados)
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim EmpresaId = chave(0)
            Dim FilialId = chave(1)
            ' Data stays the raw text from the key. It must be written exactly as _obter expects
            ' it and must not contain a semicolon, or it would be split across fields.
            Dim Data = chave(2)
            vobservacaoinventarioestoqueReal = ObservacaoInventarioEstoqueServidorBP._obter(EmpresaId, FilialId, Data)
            ' The flag, target database and save steps run only for a found record.
            If (vobservacaoinventarioestoqueReal IsNot Nothing) Then
                vobservacaoinventarioestoqueReal.IcSincronizando = True
                vobservacaoinventarioestoqueReal.DefinirBDados(LocalBDados)
                vobservacaoinventarioestoqueReal._salvar()
            End If
            ' An entry for a missing record is still deleted, so it is not offered again.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ObservacaoInventarioEstoque", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one PAFECF record keyed by two fields, EmpresaId;IdPAFECF. For example, "1;12"
    ''' fetches IdPAFECF "12" for EmpresaId "1".
    ''' </summary>
    Private Function _receberPAFECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim viPAFECFReal As PAFECFBO = Nothing

            Dim PAFECFServidorBP As New PAFECFBP(ServidorBDados, Me.usuarioVO)
            Dim PAFECFRemotoBP As PAFECFBP = Nothing

            PAFECFRemotoBP = New PAFECFBP(LocalBDados, usuarioVO)
            viPAFECFReal = New PAFECFBO(LocalBDados)
            ' An empty DsChave splits into one empty field, so chave(1) throws and the function
            ' returns False.
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim EmpresaId = chave(0)
            Dim IdPAFECF = chave(1)
            ' Only the two key parts are used; any further fields in DsChave are ignored.
            viPAFECFReal = PAFECFServidorBP._obter(EmpresaId, IdPAFECF)
            If (viPAFECFReal IsNot Nothing) Then
                viPAFECFReal.IcSincronizando = True
                viPAFECFReal.DefinirBDados(LocalBDados)
                viPAFECFReal._salvar()
            End If
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            ' True means the entry was deleted, whether or not a record was copied.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PAFECF", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one Pagamento record keyed by two fields, EmpresaId;PagamentoId, with no filial
    ''' part.
    ''' </summary>
    Private Function _receberPagamento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vpagamentoReal As PagamentoBO = Nothing

            Dim PagamentoServidorBP As New PagamentoBP(ServidorBDados, Me.usuarioVO)
            Dim PagamentoRemotoBP As PagamentoBP = Nothing

            PagamentoRemotoBP = New PagamentoBP(LocalBDados, usuarioVO)
            vpagamentoReal = New PagamentoBO(LocalBDados)
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim EmpresaId = chave(0)
            Dim PagamentoId = chave(1)
            ' Both parts go to _obter unconverted, in key order.
            vpagamentoReal = PagamentoServidorBP._obter(EmpresaId, PagamentoId)
            If (vpagamentoReal IsNot Nothing) Then
                vpagamentoReal.IcSincronizando = True
                vpagamentoReal.DefinirBDados(LocalBDados)
                vpagamentoReal._salvar()
            End If
            ' Deletion is attempted only after a found Pagamento has been saved, or after the
            ' lookup returned Nothing.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Pagamento", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            ' Reaching this line means the record was not copied and the entry remains on the
            ' server.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one PagamentoDeConta record keyed by EmpresaId;FilialId;PagamentoDeContaId. For
    ''' example, "1;3;77" targets PagamentoDeContaId "77".
    ''' </summary>
    Private Function _receberPagamentoDeConta(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vpagamentodecontaReal As PagamentoDeContaBO = Nothing

            Dim PagamentoDeContaServidorBP As New PagamentoDeContaBP(ServidorBDados, Me.usuarioVO)
            Dim PagamentoDeContaRemotoBP As PagamentoDeContaBP = Nothing

            PagamentoDeContaRemotoBP = New PagamentoDeContaBP(LocalBDados, usuarioVO)
            vpagamentodecontaReal = New PagamentoDeContaBO(LocalBDados)
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim EmpresaId = chave(0)
            Dim FilialId = chave(1)
            Dim PagamentoDeContaId = chave(2)
            ' The three parts are forwarded in the same order they appear in DsChave.
            vpagamentodecontaReal = PagamentoDeContaServidorBP._obter(EmpresaId, FilialId, PagamentoDeContaId)
            If (vpagamentodecontaReal IsNot Nothing) Then
                vpagamentodecontaReal.IcSincronizando = True
                vpagamentodecontaReal.DefinirBDados(LocalBDados)
                vpagamentodecontaReal._salvar()
            End If
            ' Removes the sync entry once the record is handled. A failure before this line skips
            ' it.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PagamentoDeConta", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one PagamentoDeDespesa record. The key layout is the same three-field
    ''' EmpresaId;FilialId;id form as PagamentoDeConta.
    ''' </summary>
    Private Function _receberPagamentoDeDespesa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vpagamentodedespesaReal As PagamentoDeDespesaBO = Nothing
            Dim PagamentoDeDespesaServidorBP As New PagamentoDeDespesaBP(ServidorBDados, Me.usuarioVO)
            Dim PagamentoDeDespesaRemotoBP As PagamentoDeDespesaBP = Nothing

            PagamentoDeDespesaRemotoBP = New PagamentoDeDespesaBP(LocalBDados, usuarioVO)
            vpagamentodedespesaReal = New PagamentoDeDespesaBO(LocalBDados)
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim EmpresaId = chave(0)
            Dim FilialId = chave(1)
            Dim PagamentoDeDespesaId = chave(2)
            ' A key with only two fields throws on chave(2) above and never reaches this lookup.
            vpagamentodedespesaReal = PagamentoDeDespesaServidorBP._obter(EmpresaId, FilialId, PagamentoDeDespesaId)
            If (vpagamentodedespesaReal IsNot Nothing) Then
                vpagamentodedespesaReal.IcSincronizando = True
                vpagamentodedespesaReal.DefinirBDados(LocalBDados)
                vpagamentodedespesaReal._salvar()
            End If
            ' Reached only when nothing above has thrown.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PagamentoDeDespesa", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one PagamentoPorCaixa record keyed by four fields,
    ''' EmpresaId;FilialId;DataHora;PagamentoPorCaixaId.
    ''' </summary>
    Private Function _receberPagamentoPorCaixa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vpagamentoporcaixaReal As PagamentoPorCaixaBO = Nothing

            Dim PagamentoPorCaixaServidorBP As New PagamentoPorCaixaBP(ServidorBDados, Me.usuarioVO)
            Dim PagamentoPorCaixaRemotoBP As PagamentoPorCaixaBP = Nothing

            PagamentoPorCaixaRemotoBP = New PagamentoPorCaixaBP(LocalBDados, usuarioVO)
            vpagamentoporcaixaReal = New PagamentoPorCaixaBO(LocalBDados)
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim EmpresaId = chave(0)
            Dim FilialId = chave(1)
            ' DataHora is taken as raw text. Colons or spaces in it are harmless, but a semicolon
            ' would push PagamentoPorCaixaId into the wrong slot.
            Dim DataHora = chave(2)
            Dim PagamentoPorCaixaId = chave(3)
            ' The timestamp text is part of the lookup, so it must match the server's form for
            ' _obter to return the record.
            vpagamentoporcaixaReal = PagamentoPorCaixaServidorBP._obter(EmpresaId, FilialId, DataHora, PagamentoPorCaixaId)
            If (vpagamentoporcaixaReal IsNot Nothing) Then
                vpagamentoporcaixaReal.IcSincronizando = True
                vpagamentoporcaixaReal.DefinirBDados(LocalBDados)
                vpagamentoporcaixaReal._salvar()
            End If
            ' Runs after the save, or directly after a Nothing lookup.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PagamentoPorCaixa", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives one PagamentoPorCNAB240 record keyed by five fields,
    ''' EmpresaId;FilialId;Ano;Mes;Sequencia. For example, "1;3;7;11;4" gives Ano "7", Mes "11" and
    ''' Sequencia "4".
    ''' </summary>
    Private Function _receberPagamentoPorCNAB240(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vpagamentoporcnab240Real As PagamentoPorCNAB240BO = Nothing

            Dim PagamentoPorCNAB240ServidorBP As New PagamentoPorCNAB240BP(ServidorBDados, Me.usuarioVO)
            Dim PagamentoPorCNAB240RemotoBP As PagamentoPorCNAB240BP = Nothing

            PagamentoPorCNAB240RemotoBP = New PagamentoPorCNAB240BP(LocalBDados, usuarioVO)
            vpagamentoporcnab240Real = New PagamentoPorCNAB240BO(LocalBDados)
            Dim chave = SincronizacaoBO.DsChave.Split(";"c)
            Dim EmpresaId = chave(0)
            Dim FilialId = chave(1)
            Dim Ano = chave(2)
            Dim Mes = chave(3)
            Dim Sequencia = chave(4)
            ' All five parts are required. A key missing Sequencia fails at chave(4) and returns
            ' False.
            vpagamentoporcnab240Real = PagamentoPorCNAB240ServidorBP._obter(EmpresaId, FilialId, Ano, Mes, Sequencia)
            If (vpagamentoporcnab240Real IsNot Nothing) Then
                vpagamentoporcnab240Real.IcSincronizando = True
                vpagamentoporcnab240Real.DefinirBDados(LocalBDados)
                vpagamentoporcnab240Real._salvar()
            End If
            ' Completes the receive by clearing the server entry for this IdSincronizacao.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PagamentoPorCNAB240", ex.Message, 3, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If (-1 <> ex.Message.IndexOf("O estado atual da conexão é fechada.")) Then
                Throw ex

            ElseIf (-1 <> ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)")) Then
                Throw ex
            End If

            ' As in the other receivers, only the two connection messages propagate; every other
            ' failure comes back as False.
            Return False
        End Try
    End Function

End Class
