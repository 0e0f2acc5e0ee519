' Copies single records from the server database into the local database, one synchronization
' entry at a time, with one private function per table. Each function splits the entry's DsChave
' on semicolons into that table's key fields and loads the record through an object bound to
' ServidorBDados. It then flags the record with IcSincronizando, rebinds it to LocalBDados and
' saves it, and only after that deletes the entry on the server through
' _excluirSincronizacaoServidor. True means the entry was consumed. False means the error was
' reported and logged, except for two connection-loss messages, which are rethrown.
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json
Imports System.ServiceModel

Partial Public Class AtualizacaoBP

#Region "Parametro Sistema Evento"

#End Region

    ''' <summary>
    ''' Receives one AjusteEDI entry whose DsChave holds three semicolon-separated fields in the
    ''' order IdEmpresa, IdDescricao, AnoMesReferencia; for example "3;X;Y" gives IdEmpresa "3",
    ''' IdDescricao "X" and AnoMesReferencia "Y". QtTotalDeRegistro and QtRegistroProcessado are
    ''' only read when filling the Andamento event after a failure.
    ''' </summary>
    Private Function _receberAjusteEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AjusteEDIBPServidor As AjusteEDIBP
        Dim AjusteEDIBPLocal As AjusteEDIBP
        Dim AjusteEDIBOLocal As AjusteEDIBO = Nothing
        Dim AjusteEDIBOServidor As AjusteEDIBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdDescricao As String
        Dim AnoMesReferencia As String


        Try


            AjusteEDIBPServidor = New AjusteEDIBP(ServidorBDados, usuarioVO)
            AjusteEDIBPLocal = New AjusteEDIBP(LocalBDados, usuarioVO)
            AjusteEDIBOLocal = New AjusteEDIBO(LocalBDados)

            ' A key with fewer than three fields makes Vetor(1) or Vetor(2) throw an index
            ' exception, which the Catch turns into a False result. Any fields after the third are
            ' ignored, so "3;X;Y;Z" reads the same record as "3;X;Y". A Nothing DsChave fails on
            ' Split and also ends in False.
            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdDescricao = Vetor(1)
            AnoMesReferencia = Vetor(2)

            ' _obter is called on the instance built with ServidorBDados, so the record is read
            ' from the server; the IsNot Nothing check below covers a key that matches no record.
            AjusteEDIBOServidor = AjusteEDIBPServidor._obter(IdEmpresa, IdDescricao, AnoMesReferencia)


            ' The object created with New AjusteEDIBO(LocalBDados) is replaced here, so what gets
            ' saved is the very instance loaded from the server, not a merge with any existing
            ' local data.
            AjusteEDIBOLocal = AjusteEDIBOServidor

            ' When the server has no matching record nothing is written locally, yet execution
            ' still reaches the deletion of the sync entry and returns True.
            If AjusteEDIBOLocal IsNot Nothing Then
                ' The flag is set before _salvar so the save runs with it on, and DefinirBDados
                ' then points the server-loaded instance at LocalBDados, which is what makes
                ' _salvar write through the local connection instead of back to the server.
                AjusteEDIBOLocal.IcSincronizando = True
                AjusteEDIBOLocal.DefinirBDados(LocalBDados)
                AjusteEDIBOLocal._salvar()
            End If

            ' Deletion comes after the local save. If fetching or saving throws, this call is
            ' skipped and the entry stays on the server. If this call itself throws, the local
            ' record is already saved, but the function still returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            ' Reports the failure through Andamento with the current position, the table title,
            ' the exception text, the Erro status and the overall total, in that argument order.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AjusteEDI", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only exceptions whose message contains one of these two connection-loss texts
            ' propagate to the caller, matched by substring, so the match depends on the exact
            ' wording of the localized message. Any other error ends here with a False result
            ' after being reported and logged.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Same sequence for Almoxarifado with a two-field key, IdEmpresa;IdAlmoxarifado. "3;10" calls
    ''' _obter("3", "10"), and a key without a semicolon fails at Vetor(1) and returns False after
    ''' the error is reported.
    ''' </summary>
    Private Function _receberAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AlmoxarifadoBPServidor As AlmoxarifadoBP
        Dim AlmoxarifadoBPLocal As AlmoxarifadoBP
        Dim AlmoxarifadoBOLocal As AlmoxarifadoBO = Nothing
        Dim AlmoxarifadoBOServidor As AlmoxarifadoBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdAlmoxarifado As String


        Try


            AlmoxarifadoBPServidor = New AlmoxarifadoBP(ServidorBDados, usuarioVO)
            AlmoxarifadoBPLocal = New AlmoxarifadoBP(LocalBDados, usuarioVO)
            AlmoxarifadoBOLocal = New AlmoxarifadoBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdAlmoxarifado = Vetor(1)

            AlmoxarifadoBOServidor = AlmoxarifadoBPServidor._obter(IdEmpresa, IdAlmoxarifado)


            ' The server instance replaces the locally constructed one, so the local save writes
            ' exactly what the server returned.
            AlmoxarifadoBOLocal = AlmoxarifadoBOServidor

            If AlmoxarifadoBOLocal IsNot Nothing Then
                AlmoxarifadoBOLocal.IcSincronizando = True
                AlmoxarifadoBOLocal.DefinirBDados(LocalBDados)
                AlmoxarifadoBOLocal._salvar()
            End If

            ' Reached only after a successful fetch and, when a record was found, a successful
            ' local save. The server entry is removed even when the server had no matching record.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Almoxarifado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss messages are rethrown, while any other error, including a bad key,
            ' yields False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles AndamentoFechamentoDiario entries keyed by two fields, IdEmpresa;IdEtapa. For "3;2",
    ''' _obter("3", "2") is read from the server and, if found, saved locally with IcSincronizando
    ''' set.
    ''' </summary>
    Private Function _receberAndamentoFechamentoDiario(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AndamentoFechamentoDiarioBPServidor As AndamentoFechamentoDiarioBP
        Dim AndamentoFechamentoDiarioBPLocal As AndamentoFechamentoDiarioBP
        Dim AndamentoFechamentoDiarioBOLocal As AndamentoFechamentoDiarioBO = Nothing
        Dim AndamentoFechamentoDiarioBOServidor As AndamentoFechamentoDiarioBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdEtapa As String


        Try


            AndamentoFechamentoDiarioBPServidor = New AndamentoFechamentoDiarioBP(ServidorBDados, usuarioVO)
            AndamentoFechamentoDiarioBPLocal = New AndamentoFechamentoDiarioBP(LocalBDados, usuarioVO)
            AndamentoFechamentoDiarioBOLocal = New AndamentoFechamentoDiarioBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdEtapa = Vetor(1)

            AndamentoFechamentoDiarioBOServidor = AndamentoFechamentoDiarioBPServidor._obter(IdEmpresa, IdEtapa)


            ' The server-loaded object becomes the local one. DefinirBDados below is what moves
            ' its writes to LocalBDados.
            AndamentoFechamentoDiarioBOLocal = AndamentoFechamentoDiarioBOServidor

            If AndamentoFechamentoDiarioBOLocal IsNot Nothing Then
                AndamentoFechamentoDiarioBOLocal.IcSincronizando = True
                AndamentoFechamentoDiarioBOLocal.DefinirBDados(LocalBDados)
                AndamentoFechamentoDiarioBOLocal._salvar()
            End If

            ' Runs after the local save, so a save failure leaves the sync entry on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AndamentoFechamentoDiario", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles ApuracaoCofins entries with a three-field key in the order
    ''' IdEmpresa;IdExercicio;IdPeriodo. "3;A;B" calls _obter("3", "A", "B"), and a key with only
    ''' two fields fails at Vetor(2) and returns False.
    ''' </summary>
    Private Function _receberApuracaoCofins(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ApuracaoCofinsBPServidor As ApuracaoCofinsBP
        Dim ApuracaoCofinsBPLocal As ApuracaoCofinsBP
        Dim ApuracaoCofinsBOLocal As ApuracaoCofinsBO = Nothing
        Dim ApuracaoCofinsBOServidor As ApuracaoCofinsBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdExercicio As String
        Dim IdPeriodo As String


        Try


            ApuracaoCofinsBPServidor = New ApuracaoCofinsBP(ServidorBDados, usuarioVO)
            ApuracaoCofinsBPLocal = New ApuracaoCofinsBP(LocalBDados, usuarioVO)
            ApuracaoCofinsBOLocal = New ApuracaoCofinsBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdExercicio = Vetor(1)
            IdPeriodo = Vetor(2)

            ApuracaoCofinsBOServidor = ApuracaoCofinsBPServidor._obter(IdEmpresa, IdExercicio, IdPeriodo)


            ApuracaoCofinsBOLocal = ApuracaoCofinsBOServidor

            ' A missing server record skips the local write but still lets the sync entry be
            ' deleted and True returned.
            If ApuracaoCofinsBOLocal IsNot Nothing Then
                ApuracaoCofinsBOLocal.IcSincronizando = True
                ApuracaoCofinsBOLocal.DefinirBDados(LocalBDados)
                ApuracaoCofinsBOLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ApuracaoCofins", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles ApuracaoPIS entries with the same three-field key layout as ApuracaoCofins:
    ''' IdEmpresa;IdExercicio;IdPeriodo. Only the first three fields are read, in that order.
    ''' </summary>
    Private Function _receberApuracaoPIS(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ApuracaoPISBPServidor As ApuracaoPISBP
        Dim ApuracaoPISBPLocal As ApuracaoPISBP
        Dim ApuracaoPISBOLocal As ApuracaoPISBO = Nothing
        Dim ApuracaoPISBOServidor As ApuracaoPISBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdExercicio As String
        Dim IdPeriodo As String


        Try


            ApuracaoPISBPServidor = New ApuracaoPISBP(ServidorBDados, usuarioVO)
            ApuracaoPISBPLocal = New ApuracaoPISBP(LocalBDados, usuarioVO)
            ApuracaoPISBOLocal = New ApuracaoPISBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdExercicio = Vetor(1)
            IdPeriodo = Vetor(2)

            ApuracaoPISBOServidor = ApuracaoPISBPServidor._obter(IdEmpresa, IdExercicio, IdPeriodo)


            ApuracaoPISBOLocal = ApuracaoPISBOServidor

            ' The flag and rebinding happen in this order before _salvar, so the save both runs
            ' with IcSincronizando on and targets LocalBDados.
            If ApuracaoPISBOLocal IsNot Nothing Then
                ApuracaoPISBOLocal.IcSincronizando = True
                ApuracaoPISBOLocal.DefinirBDados(LocalBDados)
                ApuracaoPISBOLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ApuracaoPIS", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles ArquivoCNAB240 entries with a two-field key, IdEmpresa;IdArquivoCNAB240. For example
    ''' "3;55" reads _obter("3", "55") from the server.
    ''' </summary>
    Private Function _receberArquivoCNAB240(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ArquivoCNAB240BPServidor As ArquivoCNAB240BP
        Dim ArquivoCNAB240BPLocal As ArquivoCNAB240BP
        Dim ArquivoCNAB240BOLocal As ArquivoCNAB240BO = Nothing
        Dim ArquivoCNAB240BOServidor As ArquivoCNAB240BO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdArquivoCNAB240 As String


        Try


            ArquivoCNAB240BPServidor = New ArquivoCNAB240BP(ServidorBDados, usuarioVO)
            ArquivoCNAB240BPLocal = New ArquivoCNAB240BP(LocalBDados, usuarioVO)
            ArquivoCNAB240BOLocal = New ArquivoCNAB240BO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdArquivoCNAB240 = Vetor(1)

            ArquivoCNAB240BOServidor = ArquivoCNAB240BPServidor._obter(IdEmpresa, IdArquivoCNAB240)


            ArquivoCNAB240BOLocal = ArquivoCNAB240BOServidor

            If ArquivoCNAB240BOLocal IsNot Nothing Then
                ArquivoCNAB240BOLocal.IcSincronizando = True
                ArquivoCNAB240BOLocal.DefinirBDados(LocalBDados)
                ArquivoCNAB240BOLocal._salvar()
            End If

            ' Deletes the server entry only after the local write succeeded or no record was
            ' found. An exception here still yields False even though the local copy may already
            ' be saved.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ArquivoCNAB240", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles AtividadeEconomica entries keyed by a single field, DsAtividade. Only the text
    ''' before the first semicolon is used, so "A;B" calls _obter("A"). Unlike the other functions,
    ''' the server result is assigned straight to the local variable, with no separate server-side
    ''' variable.
    ''' </summary>
    Private Function _receberAtividadeEconomica(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim AtividadeEconomicaBPServidor As AtividadeEconomicaBP
        Dim AtividadeEconomicaBPLocal As AtividadeEconomicaBP
        Dim AtividadeEconomicaBOLocal As AtividadeEconomicaBO = Nothing
        Dim Vetor() As String
        Dim DsAtividade As String


        Try


            AtividadeEconomicaBPServidor = New AtividadeEconomicaBP(ServidorBDados, usuarioVO)
            AtividadeEconomicaBPLocal = New AtividadeEconomicaBP(LocalBDados, usuarioVO)
            AtividadeEconomicaBOLocal = New AtividadeEconomicaBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            DsAtividade = Vetor(0)

            ' The instance built with LocalBDados is discarded here and replaced by the object
            ' read from the server.
            AtividadeEconomicaBOLocal = AtividadeEconomicaBPServidor._obter(DsAtividade)

            If AtividadeEconomicaBOLocal IsNot Nothing Then
                AtividadeEconomicaBOLocal.IcSincronizando = True
                AtividadeEconomicaBOLocal.DefinirBDados(LocalBDados)
                AtividadeEconomicaBOLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela AtividadeEconomica", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same error policy as the other tables: rethrow on the two connection-loss texts,
            ' otherwise report, log and return False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles Bairro entries keyed by a single field, IdBairro. An empty DsChave splits into one
    ''' empty string, so _obter("") is called instead of failing on the index.
    ''' </summary>
    Private Function _receberBairro(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BairroBPServidor As BairroBP
        Dim BairroBPLocal As BairroBP
        Dim BairroBOLocal As BairroBO = Nothing
        Dim BairroBOServidor As BairroBO
        Dim Vetor() As String
        Dim IdBairro As String


        Try


            BairroBPServidor = New BairroBP(ServidorBDados, usuarioVO)
            BairroBPLocal = New BairroBP(LocalBDados, usuarioVO)
            BairroBOLocal = New BairroBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdBairro = Vetor(0)

            BairroBOServidor = BairroBPServidor._obter(IdBairro)


            BairroBOLocal = BairroBOServidor

            If BairroBOLocal IsNot Nothing Then
                BairroBOLocal.IcSincronizando = True
                BairroBOLocal.DefinirBDados(LocalBDados)
                BairroBOLocal._salvar()
            End If

            ' Reached whether or not the server returned a record, so an unmatched key still
            ' consumes the sync entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Bairro", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles BaixaRecebivelCartao entries with a two-field key, IdEmpresa;IdRecebivel. "3;900"
    ''' fetches _obter("3", "900") from the server and saves it locally if present.
    ''' </summary>
    Private Function _receberBaixaRecebivelCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BaixaRecebivelCartaoBPServidor As BaixaRecebivelCartaoBP
        Dim BaixaRecebivelCartaoBPLocal As BaixaRecebivelCartaoBP
        Dim BaixaRecebivelCartaoBOLocal As BaixaRecebivelCartaoBO = Nothing
        Dim BaixaRecebivelCartaoBOServidor As BaixaRecebivelCartaoBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdRecebivel As String


        Try


            BaixaRecebivelCartaoBPServidor = New BaixaRecebivelCartaoBP(ServidorBDados, usuarioVO)
            BaixaRecebivelCartaoBPLocal = New BaixaRecebivelCartaoBP(LocalBDados, usuarioVO)
            BaixaRecebivelCartaoBOLocal = New BaixaRecebivelCartaoBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdRecebivel = Vetor(1)

            BaixaRecebivelCartaoBOServidor = BaixaRecebivelCartaoBPServidor._obter(IdEmpresa, IdRecebivel)


            BaixaRecebivelCartaoBOLocal = BaixaRecebivelCartaoBOServidor

            If BaixaRecebivelCartaoBOLocal IsNot Nothing Then
                BaixaRecebivelCartaoBOLocal.IcSincronizando = True
                BaixaRecebivelCartaoBOLocal.DefinirBDados(LocalBDados)
                ' Writes to the local database because DefinirBDados(LocalBDados) ran on the
                ' previous line.
                BaixaRecebivelCartaoBOLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BaixaRecebivelCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles Banco entries keyed by IdBanco alone. Anything after the first semicolon in DsChave
    ''' is ignored.
    ''' </summary>
    Private Function _receberBanco(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BancoBPServidor As BancoBP
        Dim BancoBPLocal As BancoBP
        Dim BancoBOLocal As BancoBO = Nothing
        Dim BancoBOServidor As BancoBO
        Dim Vetor() As String
        Dim IdBanco As String


        Try


            BancoBPServidor = New BancoBP(ServidorBDados, usuarioVO)
            BancoBPLocal = New BancoBP(LocalBDados, usuarioVO)
            BancoBOLocal = New BancoBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdBanco = Vetor(0)

            BancoBOServidor = BancoBPServidor._obter(IdBanco)


            BancoBOLocal = BancoBOServidor

            If BancoBOLocal IsNot Nothing Then
                BancoBOLocal.IcSincronizando = True
                BancoBOLocal.DefinirBDados(LocalBDados)
                BancoBOLocal._salvar()
            End If

            ' Runs only if the fetch and any local save raised no exception, so a failed entry
            ' remains on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Banco", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles BandeiraCartao entries with a two-field key, IdEmpresa;IdBandeira. Fewer fields fail
    ''' at Vetor(1) and return False.
    ''' </summary>
    Private Function _receberBandeiraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BandeiraCartaoBPServidor As BandeiraCartaoBP
        Dim BandeiraCartaoBPLocal As BandeiraCartaoBP
        Dim BandeiraCartaoBOLocal As BandeiraCartaoBO = Nothing
        Dim BandeiraCartaoBOServidor As BandeiraCartaoBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdBandeira As String


        Try


            BandeiraCartaoBPServidor = New BandeiraCartaoBP(ServidorBDados, usuarioVO)
            BandeiraCartaoBPLocal = New BandeiraCartaoBP(LocalBDados, usuarioVO)
            BandeiraCartaoBOLocal = New BandeiraCartaoBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdBandeira = Vetor(1)

            BandeiraCartaoBOServidor = BandeiraCartaoBPServidor._obter(IdEmpresa, IdBandeira)


            BandeiraCartaoBOLocal = BandeiraCartaoBOServidor

            If BandeiraCartaoBOLocal IsNot Nothing Then
                BandeiraCartaoBOLocal.IcSincronizando = True
                BandeiraCartaoBOLocal.DefinirBDados(LocalBDados)
                BandeiraCartaoBOLocal._salvar()
            End If

            ' Deletion follows the save; reversing the order would drop the entry even when the
            ' local write failed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BandeiraCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function

    ''' <summary>
    ''' Handles BandeiraCartaoContratoEDI entries with a four-field key in the order
    ''' IdEmpresa;IdConta;IdContratoEDI;IdBandeiraCartao. "3;7;12;4" calls _obter("3", "7", "12",
    ''' "4"), and a key with three fields fails at Vetor(3) and returns False.
    ''' </summary>
    Private Function _receberBandeiraCartaoContratoEDI(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim BandeiraCartaoContratoEDIBPServidor As BandeiraCartaoContratoEDIBP
        Dim BandeiraCartaoContratoEDIBPLocal As BandeiraCartaoContratoEDIBP
        Dim BandeiraCartaoContratoEDIBOLocal As BandeiraCartaoContratoEDIBO = Nothing
        Dim BandeiraCartaoContratoEDIBOServidor As BandeiraCartaoContratoEDIBO
        Dim Vetor() As String
        Dim IdEmpresa As String
        Dim IdConta As String
        Dim IdContratoEDI As String
        Dim IdBandeiraCartao As String


        Try


            BandeiraCartaoContratoEDIBPServidor = New BandeiraCartaoContratoEDIBP(ServidorBDados, usuarioVO)
            BandeiraCartaoContratoEDIBPLocal = New BandeiraCartaoContratoEDIBP(LocalBDados, usuarioVO)
            BandeiraCartaoContratoEDIBOLocal = New BandeiraCartaoContratoEDIBO(LocalBDados)

            Vetor = SincronizacaoBO.DsChave.Split(";")
            IdEmpresa = Vetor(0)
            IdConta = Vetor(1)
            IdContratoEDI = Vetor(2)
            IdBandeiraCartao = Vetor(3)

            BandeiraCartaoContratoEDIBOServidor = BandeiraCartaoContratoEDIBPServidor._obter(IdEmpresa, IdConta, IdContratoEDI, IdBandeiraCartao)


            BandeiraCartaoContratoEDIBOLocal = BandeiraCartaoContratoEDIBOServidor

            ' When the four-field lookup finds nothing on the server, no local write happens, but
            ' the entry is still deleted below.
            If BandeiraCartaoContratoEDIBOLocal IsNot Nothing Then
                BandeiraCartaoContratoEDIBOLocal.IcSincronizando = True
                BandeiraCartaoContratoEDIBOLocal.DefinirBDados(LocalBDados)
                BandeiraCartaoContratoEDIBOLocal._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)


            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela BandeiraCartaoContratoEDI", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Only the two connection-loss texts escape to the caller; every other failure returns
            ' False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False


        End Try


    End Function


End Class
