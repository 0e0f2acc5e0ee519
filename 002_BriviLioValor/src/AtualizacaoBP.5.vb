' Copies single records from the server database into the local database, one table per method,
' each driven by a pending synchronization entry whose DsChave holds the record's key fields
' separated by semicolons. Every method takes the same path: it splits and converts the key, reads
' the record through a server-bound BP, rebinds the returned BO to the local database and saves
' it, then deletes the entry on the server. Failures are reported through the Andamento event and
' the text log. Messages about a closed or remotely dropped connection are rethrown to the caller,
' and any other error yields False.
Imports BriviLio.Valor.Comum
Imports System.Data.SqlClient

Partial Public Class AtualizacaoBP


#Region "      Transmissao "

    ''' <summary>
    ''' Returns True once the entry has been handled, whether or not the server returned a
    ''' CartaoFidelidade record. QtTotalDeRegistro and QtRegistroProcessado are used only to fill
    ''' the Andamento event on error. The key is one integer, so a DsChave of "42" reads the record
    ''' with id 42.
    ''' </summary>
    Private Function _receberCartaoFidelidade(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CartaoFidelidadeBOMestre As CartaoFidelidadeBO = Nothing
        Try
            Dim CartaoFidelidadeBPServidor = New CartaoFidelidadeBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CartaoFidelidadeBPLocal = New CartaoFidelidadeBP(Me.LocalBDados, Me.usuarioVO)
            CartaoFidelidadeBOMestre = New CartaoFidelidadeBO(Me.LocalBDados)

            ' Split keeps every field as text. The positions read below are the key layout this
            ' method expects, and any extra trailing fields are ignored. If DsChave is Nothing, or
            ' a needed position is missing, an exception is raised here and handled by the Catch.
            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdCartaoFidelidade As String
            IdCartaoFidelidade = strChave(0)

            Dim IdCartaoFidelidadeInt As Integer
            ' CInt turns "42" into 42. It throws on an empty, non-numeric or out-of-range field
            ' such as "99999999999". All of these land in the Catch, so a malformed key returns
            ' False and the server entry is not deleted.
            IdCartaoFidelidadeInt = CInt(IdCartaoFidelidade)

            ' The read goes through the server-bound BP. The Nothing check below covers the case
            ' where no object comes back for this id.
            CartaoFidelidadeBOMestre = CartaoFidelidadeBPServidor._obter(IdCartaoFidelidadeInt)
            IdCartaoFidelidade = CStr(IdCartaoFidelidadeInt)

            If Not CartaoFidelidadeBOMestre Is Nothing Then
                ' The flag is set before _salvar is called, so the save below already runs with
                ' IcSincronizando set to True.
                CartaoFidelidadeBOMestre.IcSincronizando = True
                ' The BO was produced by the server BP. Switching it to LocalBDados makes the
                ' following _salvar target the local database rather than the server.
                CartaoFidelidadeBOMestre.DefinirBDados(Me.LocalBDados)
                CartaoFidelidadeBOMestre._salvar()
            End If

            ' This line is reached only after the save succeeded, so a failed save leaves the
            ' server entry in place. It also runs when no record was returned, which clears
            ' entries whose record the server no longer yields.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The error is reported with the processed and total counts so the caller's progress
            ' display can show which table failed and why.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CartaoFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only these two fragments, matched as substrings of the exception text in this exact
            ' Portuguese wording, count as a lost connection and are propagated to the caller. The
            ' same failure worded any other way falls through to False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                ' Any other failure affects only this entry. It has already been logged and
                ' reported, and the deletion was never reached, so the entry stays on the server.
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key has two fields. The first is converted to the integer IdCliente. The second,
    ''' CodigoCartao, is passed on as text. For example, "7;00A1" reads client 7 with card code
    ''' "00A1", and leading zeros in the code are kept.
    ''' </summary>
    Private Function _receberCartaoRfId(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CartaoRfIdBOMestre As CartaoRfIdBO = Nothing
        Try
            Dim CartaoRfIdBPServidor = New CartaoRfIdBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CartaoRfIdBPLocal = New CartaoRfIdBP(Me.LocalBDados, Me.usuarioVO)
            CartaoRfIdBOMestre = New CartaoRfIdBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdCliente As String
            IdCliente = strChave(0)
            Dim CodigoCartao As String
            ' A DsChave without a semicolon has only one element, so reading position 1 throws and
            ' the method returns False without touching either database.
            CodigoCartao = strChave(1)

            Dim IdClienteInt As Integer
            IdClienteInt = CInt(IdCliente)

            ' Both key parts must identify the record on the server. Their order here must match
            ' the order of _obter's parameters.
            CartaoRfIdBOMestre = CartaoRfIdBPServidor._obter(IdClienteInt, CodigoCartao)
            IdCliente = CStr(IdClienteInt)

            If Not CartaoRfIdBOMestre Is Nothing Then
                CartaoRfIdBOMestre.IcSincronizando = True
                CartaoRfIdBOMestre.DefinirBDados(Me.LocalBDados)
                CartaoRfIdBOMestre._salvar()
            End If

            ' Deleting the server entry last means the entry is removed only once the local write,
            ' if any, has completed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CartaoRfId", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The connection check is the same as in the other receive methods, so a dropped link
            ' aborts the whole run instead of failing record by record.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key has five parts in a fixed order: IdEscola;IdBanco;IdCobrador;IdParcela;DsCarteira.
    ''' All five are converted to integers, DsCarteira included. For example, "1;237;4;12;9" reads
    ''' the record for escola 1, banco 237, cobrador 4, parcela 12 and carteira 9.
    ''' </summary>
    Private Function _receberCarteiraBoleto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CarteiraBoletoBOMestre As CarteiraBoletoBO = Nothing
        Try
            Dim CarteiraBoletoBPServidor = New CarteiraBoletoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CarteiraBoletoBPLocal = New CarteiraBoletoBP(Me.LocalBDados, Me.usuarioVO)
            CarteiraBoletoBOMestre = New CarteiraBoletoBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdEscola As String
            IdEscola = strChave(0)
            Dim IdBanco As String
            IdBanco = strChave(1)
            Dim IdCobrador As String
            IdCobrador = strChave(2)
            Dim IdParcela As String
            IdParcela = strChave(3)
            Dim DsCarteira As String
            DsCarteira = strChave(4)

            Dim IdEscolaInt As Integer
            IdEscolaInt = CInt(IdEscola)
            Dim IdBancoInt As Integer
            IdBancoInt = CInt(IdBanco)
            Dim IdCobradorInt As Integer
            IdCobradorInt = CInt(IdCobrador)
            Dim IdParcelaInt As Integer
            IdParcelaInt = CInt(IdParcela)
            Dim DsCarteiraInt As Integer
            ' DsCarteira goes through CInt like the other fields, so a non-numeric carteira value
            ' such as "A" throws here and the entry is not received.
            DsCarteiraInt = CInt(DsCarteira)

            ' The arguments follow the field order of DsChave exactly. Passing them in another
            ' order would look up a different row or none.
            CarteiraBoletoBOMestre = CarteiraBoletoBPServidor._obter(IdEscolaInt, IdBancoInt, IdCobradorInt, IdParcelaInt, DsCarteiraInt)
            DsCarteira = CStr(DsCarteiraInt)
            IdParcela = CStr(IdParcelaInt)
            IdCobrador = CStr(IdCobradorInt)
            IdBanco = CStr(IdBancoInt)
            IdEscola = CStr(IdEscolaInt)

            ' When the server returns Nothing, nothing is written locally, but the entry is still
            ' deleted below.
            If Not CarteiraBoletoBOMestre Is Nothing Then
                CarteiraBoletoBOMestre.IcSincronizando = True
                CarteiraBoletoBOMestre.DefinirBDados(Me.LocalBDados)
                CarteiraBoletoBOMestre._salvar()
            End If

            ' If _salvar throws, this call is skipped and the entry remains for the same key.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CarteiraBoleto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key has three integer parts in the order IdEscola;IdCentroDeCustoCliente;IdCliente. For
    ''' example, "2;15;880" reads centro 15 of cliente 880 in escola 2.
    ''' </summary>
    Private Function _receberCentroDeCustoCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CentroDeCustoClienteBOMestre As CentroDeCustoClienteBO = Nothing
        Try
            Dim CentroDeCustoClienteBPServidor = New CentroDeCustoClienteBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CentroDeCustoClienteBPLocal = New CentroDeCustoClienteBP(Me.LocalBDados, Me.usuarioVO)
            CentroDeCustoClienteBOMestre = New CentroDeCustoClienteBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdEscola As String
            IdEscola = strChave(0)
            Dim IdCentroDeCustoCliente As String
            IdCentroDeCustoCliente = strChave(1)
            Dim IdCliente As String
            IdCliente = strChave(2)

            Dim IdEscolaInt As Integer
            IdEscolaInt = CInt(IdEscola)
            Dim IdCentroDeCustoClienteInt As Integer
            IdCentroDeCustoClienteInt = CInt(IdCentroDeCustoCliente)
            Dim IdClienteInt As Integer
            IdClienteInt = CInt(IdCliente)

            ' The _obter argument order matches the key order. Any of the three fields failing
            ' CInt ends in the Catch before the server is queried.
            CentroDeCustoClienteBOMestre = CentroDeCustoClienteBPServidor._obter(IdEscolaInt, IdCentroDeCustoClienteInt, IdClienteInt)
            IdCliente = CStr(IdClienteInt)
            IdCentroDeCustoCliente = CStr(IdCentroDeCustoClienteInt)
            IdEscola = CStr(IdEscolaInt)

            If Not CentroDeCustoClienteBOMestre Is Nothing Then
                CentroDeCustoClienteBOMestre.IcSincronizando = True
                CentroDeCustoClienteBOMestre.DefinirBDados(Me.LocalBDados)
                ' The save happens on the local database only because DefinirBDados ran first.
                ' Reordering these two lines would change where the record is written.
                CentroDeCustoClienteBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CentroDeCustoCliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key has two integer parts, IdEscola;IdCentroResultado. For example, "3;17" reads centro
    ''' de resultado 17 of escola 3. A third field, if present, is ignored.
    ''' </summary>
    Private Function _receberCentroDeResultado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CentroDeResultadoBOMestre As CentroDeResultadoBO = Nothing
        Try
            Dim CentroDeResultadoBPServidor = New CentroDeResultadoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CentroDeResultadoBPLocal = New CentroDeResultadoBP(Me.LocalBDados, Me.usuarioVO)
            CentroDeResultadoBOMestre = New CentroDeResultadoBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdEscola As String
            IdEscola = strChave(0)
            Dim IdCentroResultado As String
            IdCentroResultado = strChave(1)

            Dim IdEscolaInt As Integer
            IdEscolaInt = CInt(IdEscola)
            Dim IdCentroResultadoInt As Integer
            IdCentroResultadoInt = CInt(IdCentroResultado)

            ' Only the converted integers reach the server. Values such as " 17" with spaces still
            ' convert, because CInt tolerates surrounding whitespace.
            CentroDeResultadoBOMestre = CentroDeResultadoBPServidor._obter(IdEscolaInt, IdCentroResultadoInt)
            IdCentroResultado = CStr(IdCentroResultadoInt)
            IdEscola = CStr(IdEscolaInt)

            If Not CentroDeResultadoBOMestre Is Nothing Then
                CentroDeResultadoBOMestre.IcSincronizando = True
                CentroDeResultadoBOMestre.DefinirBDados(Me.LocalBDados)
                CentroDeResultadoBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The table name in the message is what tells this failure apart from those reported
            ' by the other receive methods.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CentroDeResultado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The single key field is passed to _obter as text with no numeric conversion. A code with
    ''' leading zeros or a hyphen goes through unchanged, and no conversion error can occur here.
    ''' </summary>
    Private Function _receberCEP(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CEPBOMestre As CEPBO = Nothing
        Try
            Dim CEPBPServidor = New CEPBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CEPBPLocal = New CEPBP(Me.LocalBDados, Me.usuarioVO)
            CEPBOMestre = New CEPBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim CodCEP As String
            ' An empty DsChave splits into one empty element, so CodCEP becomes "" and the lookup
            ' is made with an empty code rather than failing.
            CodCEP = strChave(0)

            CEPBOMestre = CEPBPServidor._obter(CodCEP)

            If Not CEPBOMestre Is Nothing Then
                CEPBOMestre.IcSincronizando = True
                CEPBOMestre.DefinirBDados(Me.LocalBDados)
                ' As in the other methods, the object is saved locally only when the server
                ' returned one.
                CEPBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CEP", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The first key field, IdEscola, is converted to an integer. The second, CNPJCertificado,
    ''' stays as text, so its formatting and leading zeros reach _obter unchanged.
    ''' </summary>
    Private Function _receberCertificado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CertificadoBOMestre As CertificadoBO = Nothing
        Try
            Dim CertificadoBPServidor = New CertificadoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CertificadoBPLocal = New CertificadoBP(Me.LocalBDados, Me.usuarioVO)
            CertificadoBOMestre = New CertificadoBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdEscola As String
            IdEscola = strChave(0)
            Dim CNPJCertificado As String
            CNPJCertificado = strChave(1)

            Dim IdEscolaInt As Integer
            IdEscolaInt = CInt(IdEscola)

            ' A missing second field makes strChave(1) throw before this read, which returns False
            ' and keeps the entry.
            CertificadoBOMestre = CertificadoBPServidor._obter(IdEscolaInt, CNPJCertificado)
            IdEscola = CStr(IdEscolaInt)

            If Not CertificadoBOMestre Is Nothing Then
                CertificadoBOMestre.IcSincronizando = True
                CertificadoBOMestre.DefinirBDados(Me.LocalBDados)
                CertificadoBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The event fires before the text log is written, so listeners see the error even if
            ' logging itself fails.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Certificado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The CEST code is passed through as text, as the CEP code is, so the only failures expected
    ''' before the read come from a missing or null DsChave.
    ''' </summary>
    Private Function _receberCEST(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CESTBOMestre As CESTBO = Nothing
        Try
            Dim CESTBPServidor = New CESTBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CESTBPLocal = New CESTBP(Me.LocalBDados, Me.usuarioVO)
            CESTBOMestre = New CESTBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim CodCEST As String
            CodCEST = strChave(0)

            CESTBOMestre = CESTBPServidor._obter(CodCEST)

            If Not CESTBOMestre Is Nothing Then
                CESTBOMestre.IcSincronizando = True
                CESTBOMestre.DefinirBDados(Me.LocalBDados)
                CESTBOMestre._salvar()
            End If

            ' The entry is removed after a successful save or when the server returned Nothing.
            ' Any exception before this point leaves it in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CEST", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The CFOP code is converted to an integer, so a key of "05102" is looked up as 5102 and any
    ''' leading zero is lost before the read.
    ''' </summary>
    Private Function _receberCFOP(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CFOPBOMestre As CFOPBO = Nothing
        Try
            Dim CFOPBPServidor = New CFOPBP(Me.ServidorBDados, Me.usuarioVO)
            Dim CFOPBPLocal = New CFOPBP(Me.LocalBDados, Me.usuarioVO)
            CFOPBOMestre = New CFOPBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim CodCFOP As String
            CodCFOP = strChave(0)

            Dim CodCFOPInt As Integer
            CodCFOPInt = CInt(CodCFOP)

            ' Because the lookup takes an integer, a non-numeric CFOP in DsChave fails in CInt
            ' above and the method returns False.
            CFOPBOMestre = CFOPBPServidor._obter(CodCFOPInt)
            CodCFOP = CStr(CodCFOPInt)

            If Not CFOPBOMestre Is Nothing Then
                CFOPBOMestre.IcSincronizando = True
                CFOPBOMestre.DefinirBDados(Me.LocalBDados)
                CFOPBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CFOP", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key is a single text field, CodTipoChave, used as is with no conversion.
    ''' </summary>
    Private Function _receberChaveLiberacao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChaveLiberacaoBOMestre As ChaveLiberacaoBO = Nothing
        Try
            Dim ChaveLiberacaoBPServidor = New ChaveLiberacaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ChaveLiberacaoBPLocal = New ChaveLiberacaoBP(Me.LocalBDados, Me.usuarioVO)
            ChaveLiberacaoBOMestre = New ChaveLiberacaoBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim CodTipoChave As String
            CodTipoChave = strChave(0)

            ChaveLiberacaoBOMestre = ChaveLiberacaoBPServidor._obter(CodTipoChave)

            If Not ChaveLiberacaoBOMestre Is Nothing Then
                ChaveLiberacaoBOMestre.IcSincronizando = True
                ChaveLiberacaoBOMestre.DefinirBDados(Me.LocalBDados)
                ' Saving goes to the local database after DefinirBDados. The server copy is only
                ' read and is never written by this method.
                ChaveLiberacaoBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ChaveLiberacao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key has three integer parts in the order
    ''' IdEscola;IdChequeEmDepositoCCBancaria;IdLancamento. For example, "1;55;3021" reads cheque 55
    ''' in lançamento 3021 of escola 1.
    ''' </summary>
    Private Function _receberChequeEmDepositoCCBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChequeEmDepositoCCBancariaBOMestre As ChequeEmDepositoCCBancariaBO = Nothing
        Try
            Dim ChequeEmDepositoCCBancariaBPServidor = New ChequeEmDepositoCCBancariaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ChequeEmDepositoCCBancariaBPLocal = New ChequeEmDepositoCCBancariaBP(Me.LocalBDados, Me.usuarioVO)
            ChequeEmDepositoCCBancariaBOMestre = New ChequeEmDepositoCCBancariaBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdEscola As String
            IdEscola = strChave(0)
            Dim IdChequeEmDepositoCCBancaria As String
            IdChequeEmDepositoCCBancaria = strChave(1)
            Dim IdLancamento As String
            IdLancamento = strChave(2)

            Dim IdEscolaInt As Integer
            IdEscolaInt = CInt(IdEscola)
            Dim IdChequeEmDepositoCCBancariaInt As Integer
            IdChequeEmDepositoCCBancariaInt = CInt(IdChequeEmDepositoCCBancaria)
            Dim IdLancamentoInt As Integer
            IdLancamentoInt = CInt(IdLancamento)

            ' The three converted values are passed in key order. Any of them failing CInt or
            ' overflowing Integer stops the method before the server read.
            ChequeEmDepositoCCBancariaBOMestre = ChequeEmDepositoCCBancariaBPServidor._obter(IdEscolaInt, IdChequeEmDepositoCCBancariaInt, IdLancamentoInt)
            IdLancamento = CStr(IdLancamentoInt)
            IdChequeEmDepositoCCBancaria = CStr(IdChequeEmDepositoCCBancariaInt)
            IdEscola = CStr(IdEscolaInt)

            If Not ChequeEmDepositoCCBancariaBOMestre Is Nothing Then
                ChequeEmDepositoCCBancariaBOMestre.IcSincronizando = True
                ChequeEmDepositoCCBancariaBOMestre.DefinirBDados(Me.LocalBDados)
                ChequeEmDepositoCCBancariaBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' An error here is reported and logged under this table's name. The rethrow rule below
            ' decides whether the whole run stops.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ChequeEmDepositoCCBancaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key has two integer parts, IdEscola;IdChequeReapresentado. For example, "4;120" reads
    ''' record 120 of escola 4.
    ''' </summary>
    Private Function _receberChequeReapresentado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChequeReapresentadoBOMestre As ChequeReapresentadoBO = Nothing
        Try
            Dim ChequeReapresentadoBPServidor = New ChequeReapresentadoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ChequeReapresentadoBPLocal = New ChequeReapresentadoBP(Me.LocalBDados, Me.usuarioVO)
            ChequeReapresentadoBOMestre = New ChequeReapresentadoBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdEscola As String
            IdEscola = strChave(0)
            Dim IdChequeReapresentado As String
            IdChequeReapresentado = strChave(1)

            Dim IdEscolaInt As Integer
            IdEscolaInt = CInt(IdEscola)
            Dim IdChequeReapresentadoInt As Integer
            IdChequeReapresentadoInt = CInt(IdChequeReapresentado)

            ' If the key parses but matches nothing on the server, the result is Nothing, nothing
            ' is saved, and the entry is still deleted.
            ChequeReapresentadoBOMestre = ChequeReapresentadoBPServidor._obter(IdEscolaInt, IdChequeReapresentadoInt)
            IdChequeReapresentado = CStr(IdChequeReapresentadoInt)
            IdEscola = CStr(IdEscolaInt)

            If Not ChequeReapresentadoBOMestre Is Nothing Then
                ChequeReapresentadoBOMestre.IcSincronizando = True
                ChequeReapresentadoBOMestre.DefinirBDados(Me.LocalBDados)
                ChequeReapresentadoBOMestre._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Errors are reported with the counts received from the caller, which this method
            ' never changes.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ChequeReapresentado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

    ''' <summary>
    ''' The key has two integer parts, IdEscola;IdChequeTroco. For example, "4;9" reads cheque troco
    ''' 9 of escola 4.
    ''' </summary>
    Private Function _receberChequeTroco(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ChequeTrocoBOMestre As ChequeTrocoBO = Nothing
        Try
            Dim ChequeTrocoBPServidor = New ChequeTrocoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ChequeTrocoBPLocal = New ChequeTrocoBP(Me.LocalBDados, Me.usuarioVO)
            ChequeTrocoBOMestre = New ChequeTrocoBO(Me.LocalBDados)

            Dim strChave() As String = SincronizacaoBO.DsChave.Split(CType(";", Char))
            Dim IdEscola As String
            IdEscola = strChave(0)
            Dim IdChequeTroco As String
            IdChequeTroco = strChave(1)

            Dim IdEscolaInt As Integer
            IdEscolaInt = CInt(IdEscola)
            Dim IdChequeTrocoInt As Integer
            IdChequeTrocoInt = CInt(IdChequeTroco)

            ' The read uses the server BP. The BO it returns is the object that is then rebound
            ' and saved locally.
            ChequeTrocoBOMestre = ChequeTrocoBPServidor._obter(IdEscolaInt, IdChequeTrocoInt)
            IdChequeTroco = CStr(IdChequeTrocoInt)
            IdEscola = CStr(IdEscolaInt)

            If Not ChequeTrocoBOMestre Is Nothing Then
                ChequeTrocoBOMestre.IcSincronizando = True
                ChequeTrocoBOMestre.DefinirBDados(Me.LocalBDados)
                ChequeTrocoBOMestre._salvar()
            End If

            ' This is reached only when no exception occurred above, so each True return means the
            ' server entry was deleted.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ChequeTroco", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A lost connection is rethrown to the caller. Every other error returns False and
            ' leaves the entry on the server.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                 Not (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1) Then
                Throw ex
            Else
                Return False
            End If
        End Try

    End Function

#End Region
End Class
