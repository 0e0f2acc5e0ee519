' Each function copies one record from the server database into the local one, driven by a
' synchronization entry whose DsChave holds the record's key fields joined by semicolons. The
' steps are the same in every function: a BP bound to ServidorBDados loads the record with _obter,
' and the returned BO is marked IcSincronizando, rebound to LocalBDados and saved; only then is
' the server's sync entry removed with _excluirSincronizacaoServidor. They share the class members
' ServidorBDados, LocalBDados, usuarioVO and the Andamento event. Failures are reported and
' logged. Connection-loss messages are rethrown, while any other failure returns False and leaves
' the sync entry on the server.
Imports System.Security.Cryptography.X509Certificates
Imports BriviLio.Valor.Comum
Imports System.Net.Security
Imports MDFe.Classes.Servicos.Conexao
Imports DFe.Utils
Imports DFe.Classes.Flags
Imports System.ServiceModel
Imports MDFe.Classes.LeitoraXML
Imports NFe.Classes
Imports CTe.Classes
Imports BriviLio.Valor.DFe
Imports Newtonsoft.Json
Imports MDFe.Classes
Imports MDFe.Damdfe

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Receives one ExtratoOFX row. DsChave must carry at least two fields, CdLancamentoOFX then
    ''' nrDocumento, and any further fields are ignored. Returns True once the row has been saved
    ''' locally, or found absent on the server, and its sync entry deleted.
    ''' </summary>
    Private Function _receberExtratoOFX(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                        QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As ExtratoOFXBP
        Dim SalvarBP As ExtratoOFXBP
        Dim BDLocal As ExtratoOFXBO = Nothing

        Try
            CarregarBP = New ExtratoOFXBP(ServidorBDados, usuarioVO)
            SalvarBP = New ExtratoOFXBP(LocalBDados, usuarioVO)
            BDLocal = New ExtratoOFXBO(LocalBDados)

            ' Split yields one element per field, so a key "7;0042" gives ("7", "0042"). A key
            ' with no semicolon gives a one-element array; dsChave(1) then throws
            ' IndexOutOfRangeException, and the Catch turns it into a False return. A Nothing
            ' DsChave fails the same way.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdLancamentoOFX As String = dsChave(0)
            Dim nrDocumento As String = dsChave(1)

            ' The loaded BO replaces the one created above. Its values come from the server
            ' database, because CarregarBP was built on ServidorBDados.
            BDLocal = CarregarBP._obter(CdLancamentoOFX, nrDocumento)

            ' When the server returns no row, nothing is written locally, yet the sync entry is
            ' still deleted below, so the entry is consumed without a local write.
            If Not BDLocal Is Nothing Then
                ' The flag is set before _salvar so the save runs with it in effect on this
                ' object.
                BDLocal.IcSincronizando = True
                ' The BO came through the server connection. Rebinding it here is what makes
                ' _salvar write to the local database rather than back to the server.
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            ' Reached only after the local save returned without error. If _salvar throws, control
            ' jumps to the Catch and the entry stays on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The progress counters are passed through unchanged, so listeners see the error text
            ' against the current position, for example record 12 of 40. The status is
            ' Processando, not a finished state.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ExtratoOFX", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' IndexOf returns -1 when the text is absent, so each test is true when the message
            ' contains that phrase; the second test is written as Not ... = -1. The match depends
            ' on the exact Portuguese wording of the message, so the same failure reported in
            ' another language falls to the Else branch.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                ' Non-connection errors, such as a key with too few fields, are not fatal. The
                ' caller gets False and the sync entry is kept.
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Same flow for ExtratoTEF, with DsChave read as CdLancamentoTef then NrDocumento. Both are
    ''' plain strings, so the field order must match the _obter parameters; a swap would compile and
    ''' simply load the wrong row or none.
    ''' </summary>
    Private Function _receberExtratoTEF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                        QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As ExtratoTefBP
        Dim SalvarBP As ExtratoTefBP
        Dim BDLocal As ExtratoTEFBO = Nothing

        Try
            CarregarBP = New ExtratoTefBP(ServidorBDados, usuarioVO)
            SalvarBP = New ExtratoTefBP(LocalBDados, usuarioVO)
            BDLocal = New ExtratoTEFBO(LocalBDados)

            ' For example, "3;100" gives CdLancamentoTef "3" and NrDocumento "100".
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdLancamentoTef As String = dsChave(0)
            Dim NrDocumento As String = dsChave(1)

            BDLocal = CarregarBP._obter(CdLancamentoTef, NrDocumento)

            ' A missing server row still lets the sync entry be deleted below.
            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            ' Deletion follows the save, so an exception from the save keeps the entry on the
            ' server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ExtratoTEF", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Either connection phrase rethrows the exception to the caller, so the remaining
            ' entries are not attempted through a dead connection.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FabricanteBomba row identified by a single field. A key such as "5" has no
    ''' semicolon, so Split returns it whole as dsChave(0); anything after a first semicolon is
    ''' ignored.
    ''' </summary>
    Private Function _receberFabricanteBomba(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                             QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FabricanteBombaBP
        Dim SalvarBP As FabricanteBombaBP
        Dim BDLocal As FabricanteBombaBO = Nothing

        Try
            CarregarBP = New FabricanteBombaBP(ServidorBDados, usuarioVO)
            SalvarBP = New FabricanteBombaBP(LocalBDados, usuarioVO)
            BDLocal = New FabricanteBombaBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim Codigo As String = dsChave(0)

            ' Codigo is handed to _obter as text; no conversion happens here.
            BDLocal = CarregarBP._obter(Codigo)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FabricanteBomba", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Same connection-message check as the other functions, so a dropped connection aborts
            ' instead of returning False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FaturamentoCartoes row keyed by CdFaturaCartaoCredito then
    ''' CdLancamentoParcelaCartao. The key therefore needs at least one semicolon, or dsChave(1)
    ''' throws and the function returns False.
    ''' </summary>
    Private Function _receberFaturamentoCartoes(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                                QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FaturamentoCartoesBP
        Dim SalvarBP As FaturamentoCartoesBP
        Dim BDLocal As FaturamentoCartoesBO = Nothing

        Try
            CarregarBP = New FaturamentoCartoesBP(ServidorBDados, usuarioVO)
            SalvarBP = New FaturamentoCartoesBP(LocalBDados, usuarioVO)
            BDLocal = New FaturamentoCartoesBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdFaturaCartaoCredito As String = dsChave(0)
            Dim CdLancamentoParcelaCartao As String = dsChave(1)

            ' Both key parts go to _obter as strings in the order read from DsChave.
            BDLocal = CarregarBP._obter(CdFaturaCartaoCredito, CdLancamentoParcelaCartao)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            ' The sync entry is removed only on this success path.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FaturamentoCartoes", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FecDiario row keyed by CdFilial then DtAbertura. The date stays the text written
    ''' into DsChave and reaches _obter unparsed, so its format is set by whoever composed the key,
    ''' not by this function.
    ''' </summary>
    Private Function _receberFecDiario(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                       QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FecDiarioBP
        Dim SalvarBP As FecDiarioBP
        Dim BDLocal As FecDiarioBO = Nothing

        Try
            CarregarBP = New FecDiarioBP(ServidorBDados, usuarioVO)
            SalvarBP = New FecDiarioBP(LocalBDados, usuarioVO)
            BDLocal = New FecDiarioBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdFilial As String = dsChave(0)
            Dim DtAbertura As String = dsChave(1)

            ' A date text that _obter cannot match yields Nothing; the function then skips the
            ' local save but still deletes the entry.
            BDLocal = CarregarBP._obter(CdFilial, DtAbertura)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FecDiario", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FechamentoCartao row keyed by CdFechamentoCartao then CdMoeda.
    ''' </summary>
    Private Function _receberFechamentoCartao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                              QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FechamentoCartaoBP
        Dim SalvarBP As FechamentoCartaoBP
        Dim BDLocal As FechamentoCartaoBO = Nothing

        Try
            CarregarBP = New FechamentoCartaoBP(ServidorBDados, usuarioVO)
            SalvarBP = New FechamentoCartaoBP(LocalBDados, usuarioVO)
            BDLocal = New FechamentoCartaoBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdFechamentoCartao As String = dsChave(0)
            Dim CdMoeda As String = dsChave(1)

            ' The closing code comes first here, unlike the card-brand variant below, where it is
            ' the third field.
            BDLocal = CarregarBP._obter(CdFechamentoCartao, CdMoeda)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FechamentoCartao", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FechamentoCartaoBandeira row with a three-field key. For example, "10;2;900"
    ''' gives CdIntegradorCartao "10", CdBandeiraCartao "2" and CdFechamentoCartao "900". With only
    ''' two fields, dsChave(2) throws and the result is False.
    ''' </summary>
    Private Function _receberFechamentoCartaoBandeira(SincronizacaoBO As SincronizacaoBO,
                                                      QtTotalDeRegistro As Integer,
                                                      QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FechamentoCartaoBandeiraBP
        Dim SalvarBP As FechamentoCartaoBandeiraBP
        Dim BDLocal As FechamentoCartaoBandeiraBO = Nothing

        Try
            CarregarBP = New FechamentoCartaoBandeiraBP(ServidorBDados, usuarioVO)
            SalvarBP = New FechamentoCartaoBandeiraBP(LocalBDados, usuarioVO)
            BDLocal = New FechamentoCartaoBandeiraBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdIntegradorCartao As String = dsChave(0)
            Dim CdBandeiraCartao As String = dsChave(1)
            Dim CdFechamentoCartao As String = dsChave(2)

            ' All three parts are required by _obter in this order.
            BDLocal = CarregarBP._obter(CdIntegradorCartao, CdBandeiraCartao, CdFechamentoCartao)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FechamentoCartaoBandeira",
                                 ex.Message, Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection-loss messages are rethrown; everything else returns False below.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FechamentoDiario row identified by CdFechamentoDiario alone.
    ''' </summary>
    Private Function _receberFechamentoDiario(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                              QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FechamentoDiarioBP
        Dim SalvarBP As FechamentoDiarioBP
        Dim BDLocal As FechamentoDiarioBO = Nothing

        Try
            CarregarBP = New FechamentoDiarioBP(ServidorBDados, usuarioVO)
            SalvarBP = New FechamentoDiarioBP(LocalBDados, usuarioVO)
            BDLocal = New FechamentoDiarioBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdFechamentoDiario As String = dsChave(0)

            ' The single key field goes to _obter as text.
            BDLocal = CarregarBP._obter(CdFechamentoDiario)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            ' Reached whether or not the server still had the row.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FechamentoDiario", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one Feriado row whose key is the holiday date as text, with no parsing, so the same
    ''' format rule as DtAbertura above applies.
    ''' </summary>
    Private Function _receberFeriado(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                     QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FeriadoBP
        Dim SalvarBP As FeriadoBP
        Dim BDLocal As FeriadoBO = Nothing

        Try
            CarregarBP = New FeriadoBP(ServidorBDados, usuarioVO)
            SalvarBP = New FeriadoBP(LocalBDados, usuarioVO)
            BDLocal = New FeriadoBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim DtFeriado As String = dsChave(0)

            ' Nothing from _obter means no local write, but the sync entry is still removed.
            BDLocal = CarregarBP._obter(DtFeriado)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Feriado", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FolhaDePagamento header keyed by CdFolhaPagamento then NrDocumentoFolhaPagto.
    ''' </summary>
    Private Function _receberFolhaDePagamento(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer,
                                              QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FolhaDePagamentoBP
        Dim SalvarBP As FolhaDePagamentoBP
        Dim BDLocal As FolhaDePagamentoBO = Nothing

        Try
            CarregarBP = New FolhaDePagamentoBP(ServidorBDados, usuarioVO)
            SalvarBP = New FolhaDePagamentoBP(LocalBDados, usuarioVO)
            BDLocal = New FolhaDePagamentoBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdFolhaPagamento As String = dsChave(0)
            Dim NrDocumentoFolhaPagto As String = dsChave(1)

            ' The same two fields also head the key of the per-employee lines handled by the next
            ' function.
            BDLocal = CarregarBP._obter(CdFolhaPagamento, NrDocumentoFolhaPagto)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            ' Deleting the entry after the save keeps a failed save visible on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FolhaDePagamento", ex.Message,
                                 Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FolhaDePagamentoFuncionario line. The key is the payroll's two fields plus
    ''' NrItemFolhaPagtoFunc, for example "4;15;2" for item 2 of document 15 in payroll 4. Each call
    ''' handles a single item line, not the whole payroll.
    ''' </summary>
    Private Function _receberFolhaDePagamentoFuncionario(SincronizacaoBO As SincronizacaoBO,
                                                         QtTotalDeRegistro As Integer,
                                                         QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FolhaDePagamentoFuncionarioBP
        Dim SalvarBP As FolhaDePagamentoFuncionarioBP
        Dim BDLocal As FolhaDePagamentoFuncionarioBO = Nothing

        Try
            CarregarBP = New FolhaDePagamentoFuncionarioBP(ServidorBDados, usuarioVO)
            SalvarBP = New FolhaDePagamentoFuncionarioBP(LocalBDados, usuarioVO)
            BDLocal = New FolhaDePagamentoFuncionarioBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdFolhaPagamento As String = dsChave(0)
            Dim NrDocumentoFolhaPagto As String = dsChave(1)
            Dim NrItemFolhaPagtoFunc As String = dsChave(2)

            ' Three fields are required; fewer make dsChave(2) throw, which ends in a False
            ' return.
            BDLocal = CarregarBP._obter(CdFolhaPagamento, NrDocumentoFolhaPagto, NrItemFolhaPagtoFunc)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FolhaDePagamentoFuncionario",
                                 ex.Message, Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' As elsewhere, only the two connection phrases rethrow.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                Return False
            End If

        End Try
    End Function

    ''' <summary>
    ''' Copies one FonteIncidenciaImposto row identified by a single code field.
    ''' </summary>
    Private Function _receberFonteIncidenciaImposto(SincronizacaoBO As SincronizacaoBO,
                                                    QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim CarregarBP As FonteIncidenciaImpostoBP
        Dim SalvarBP As FonteIncidenciaImpostoBP
        Dim BDLocal As FonteIncidenciaImpostoBO = Nothing

        Try
            CarregarBP = New FonteIncidenciaImpostoBP(ServidorBDados, usuarioVO)
            SalvarBP = New FonteIncidenciaImpostoBP(LocalBDados, usuarioVO)
            BDLocal = New FonteIncidenciaImpostoBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")

            Dim CdFonteIncidenciaImposto As String = dsChave(0)

            ' The code goes to _obter as the text read from DsChave.
            BDLocal = CarregarBP._obter(CdFonteIncidenciaImposto)

            If Not BDLocal Is Nothing Then
                BDLocal.IcSincronizando = True
                BDLocal.DefinirBDados(LocalBDados)
                BDLocal._salvar()
            End If

            ' Removes the entry on the server once the local copy is done or the row was absent.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela FonteIncidenciaImposto",
                                 ex.Message, Enumerador.AndamentoProcessamento.Processando, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A closed or forcibly cancelled connection propagates the exception; every other
            ' failure is absorbed.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse Not ex.Message.IndexOf(
                   "(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                'Criei essa validação para forçar o erro de conexao.
                'Se não, ele continuará sincronizando e
                Throw ex
            Else
                ' False tells the caller this entry was not applied and is still pending on the
                ' server.
                Return False
            End If

        End Try
    End Function

End Class
