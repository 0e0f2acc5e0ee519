' Copies single records from the server database into the local database, with one private
' function per table, each driven by a pending synchronization entry. Every function splits the
' entry's DsChave on semicolons into positional key values, loads the record through a BP bound to
' ServidorBDados, rebinds the result to LocalBDados and saves it, then deletes the entry on the
' server through _excluirSincronizacaoServidor. The functions share the instance's ServidorBDados,
' LocalBDados and usuarioVO, and report failures through the Andamento event. A False result means
' the entry failed and was left in place, while closed-connection errors are rethrown to the
' caller.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports System.Data.SqlClient
Imports Npgsql

Partial Public Class AtualizacaoBP

#Region " Funções Privadas "

#Region " Baixar "

#Region " Tabelas "

    ''' <summary>
    ''' Receives one PagamentoPorLanCcBancaria record identified by a three-part key. Returns True
    ''' once the entry has been handled and deleted on the server, and False when an error other
    ''' than a closed connection was reported and logged.
    ''' </summary>
    Private Function _receberPagamentoPorLanCcBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim PagamentoPorLanCcBancariaBO As PagamentoPorLanCcBancariaBO = Nothing

        Try

            Dim PagamentoPorLanCcBancariaBPServidor As New PagamentoPorLanCcBancariaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PagamentoPorLanCcBancariaBPLocal As New PagamentoPorLanCcBancariaBP(Me.LocalBDados, Me.usuarioVO)

            PagamentoPorLanCcBancariaBO = New PagamentoPorLanCcBancariaBO(Me.LocalBDados)
            ' DsChave holds the key parts in a fixed order, separated by semicolons. For
            ' "1500;2;1" the parts are "1500", "2" and "1". With fewer than three parts, Chaves(2)
            ' throws, the catch returns False and the entry stays on the server.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdMovimento As String = Chaves(0)
            Dim pIdItem As String = Chaves(1)
            Dim pIdSerieDesdobramento As String = Chaves(2)

            ' The lookup goes through the server BP, so the data is read from ServidorBDados. A
            ' Nothing result means no record exists there under that key.
            PagamentoPorLanCcBancariaBO = PagamentoPorLanCcBancariaBPServidor._obter(pIdMovimento, pIdItem, pIdSerieDesdobramento)

            ' When the server has no such record, nothing is written locally, but the entry is
            ' still deleted below and True is returned.
            If PagamentoPorLanCcBancariaBO IsNot Nothing Then
                PagamentoPorLanCcBancariaBO.IcSincronizando = True
                ' Rebinding to LocalBDados has to happen before _salvar so the write lands in the
                ' local database, rather than depending on whichever database _obter left the
                ' object bound to.
                PagamentoPorLanCcBancariaBO.DefinirBDados(Me.LocalBDados)
                PagamentoPorLanCcBancariaBO._salvar()
            End If

            ' Deletion is the last step, so an exception while reading or saving skips it and
            ' leaves the entry pending on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' The two counters are used only for this progress report, which carries the Erro
            ' status and the exception text.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PagamentoPorLanCcBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The rethrow decision is made on message text. Only these two fragments, a closed
            ' connection or a connection forcibly cancelled by the remote host, let the exception
            ' leave the function. The same failure reported with other wording ends in Return
            ' False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            ' Any other error is treated as a problem with this entry alone, so the caller can go
            ' on with the next one.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one PagamentoPorLanCcPessoa record, whose key has five parts: the three used for
    ''' the bank-account variant plus a payment date and a payment sequence.
    ''' </summary>
    Private Function _receberPagamentoPorLanCcPessoa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO = Nothing

        Try

            Dim PagamentoPorLanCcPessoaBPServidor As New PagamentoPorLanCcPessoaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim PagamentoPorLanCcPessoaBPLocal As New PagamentoPorLanCcPessoaBP(Me.LocalBDados, Me.usuarioVO)

            PagamentoPorLanCcPessoaBO = New PagamentoPorLanCcPessoaBO(Me.LocalBDados)
            ' The parts must come in the order movement, item, series, payment date, sequence. An
            ' entry with only four parts fails at Chaves(4) and returns False without being
            ' deleted.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdMovimento As String = Chaves(0)
            Dim pIdItem As String = Chaves(1)
            Dim pIdSerieDesdobramento As String = Chaves(2)
            ' The payment date stays text. It is passed to _obter exactly as stored in DsChave,
            ' with no parsing or format check here, so matching depends on how _obter handles that
            ' text.
            Dim pDtPagamento As String = Chaves(3)
            Dim pIdSeqPagamento As String = Chaves(4)

            ' All five parts go to the server lookup in the same order they were split.
            PagamentoPorLanCcPessoaBO = PagamentoPorLanCcPessoaBPServidor._obter(pIdMovimento, pIdItem, pIdSerieDesdobramento, pDtPagamento, pIdSeqPagamento)

            ' A missing server record still counts as success, because the entry is then deleted
            ' with nothing saved.
            If PagamentoPorLanCcPessoaBO IsNot Nothing Then
                PagamentoPorLanCcPessoaBO.IcSincronizando = True
                PagamentoPorLanCcPessoaBO.DefinirBDados(Me.LocalBDados)
                ' The save happens only after the object is flagged with IcSincronizando and
                ' rebound to the local database.
                PagamentoPorLanCcPessoaBO._salvar()
            End If

            ' The entry is deleted only after a successful save or a confirmed absence on the
            ' server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' The step text names the table, so the progress listener can tell which receiver
            ' failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela PagamentoPorLanCcPessoa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' A closed connection propagates to the caller. Every other exception is swallowed
            ' after reporting and logging.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one ParametroAlmoxarifado record keyed by a single value.
    ''' </summary>
    Private Function _receberParametroAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO = Nothing

        Try

            Dim ParametroAlmoxarifadoBPServidor As New ParametroAlmoxarifadoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroAlmoxarifadoBPLocal As New ParametroAlmoxarifadoBP(Me.LocalBDados, Me.usuarioVO)

            ParametroAlmoxarifadoBO = New ParametroAlmoxarifadoBO(Me.LocalBDados)
            ' Only the first part is read. Extra parts are ignored, and a DsChave without any
            ' semicolon is used whole as pIdAlmoxarifado.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdAlmoxarifado As String = Chaves(0)

            ' The key is passed to the server BP as a string, with no conversion here.
            ParametroAlmoxarifadoBO = ParametroAlmoxarifadoBPServidor._obter(pIdAlmoxarifado)

            If ParametroAlmoxarifadoBO IsNot Nothing Then
                ParametroAlmoxarifadoBO.IcSincronizando = True
                ParametroAlmoxarifadoBO.DefinirBDados(Me.LocalBDados)
                ' The server copy is written through the BO's own _salvar once it is bound to
                ' LocalBDados.
                ParametroAlmoxarifadoBO._salvar()
            End If

            ' The entry is removed here whether the record was found or not.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroAlmoxarifado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Rethrown only for a closed or remotely cancelled connection. Other errors fall
                ' to Return False.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one ParametroBoleto record keyed by its parameter identifier.
    ''' </summary>
    Private Function _receberParametroBoleto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroBoletoBO As ParametroBoletoBO = Nothing

        Try

            Dim ParametroBoletoBPServidor As New ParametroBoletoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroBoletoBPLocal As New ParametroBoletoBP(Me.LocalBDados, Me.usuarioVO)

            ParametroBoletoBO = New ParametroBoletoBO(Me.LocalBDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            ' The single key part is the boleto parameter identifier, so any further
            ' semicolon-separated text is ignored.
            Dim pIdParametrosBoleto As String = Chaves(0)

            ParametroBoletoBO = ParametroBoletoBPServidor._obter(pIdParametrosBoleto)

            If ParametroBoletoBO IsNot Nothing Then
                ParametroBoletoBO.IcSincronizando = True
                ParametroBoletoBO.DefinirBDados(Me.LocalBDados)
                ' Saving happens only when the server returned a record. Otherwise the function
                ' goes straight to deleting the entry.
                ParametroBoletoBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroBoleto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Loss of the connection stops the whole caller. Any other error only marks this
                ' entry as failed.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives the ParametroColetaDeSangria record for one company, keyed by pIdEmpresa alone.
    ''' </summary>
    Private Function _receberParametroColetaDeSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO = Nothing

        Try

            Dim ParametroColetaDeSangriaBPServidor As New ParametroColetaDeSangriaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroColetaDeSangriaBPLocal As New ParametroColetaDeSangriaBP(Me.LocalBDados, Me.usuarioVO)

            ParametroColetaDeSangriaBO = New ParametroColetaDeSangriaBO(Me.LocalBDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            ' The first key part is taken as the company identifier, so one entry maps to at most
            ' one parameter row.
            Dim pIdEmpresa As String = Chaves(0)

            ParametroColetaDeSangriaBO = ParametroColetaDeSangriaBPServidor._obter(pIdEmpresa)

            If ParametroColetaDeSangriaBO IsNot Nothing Then
                ParametroColetaDeSangriaBO.IcSincronizando = True
                ParametroColetaDeSangriaBO.DefinirBDados(Me.LocalBDados)
                ' IcSincronizando is set before this save, as in every receiver here, so the local
                ' write happens with the object in its synchronizing state.
                ParametroColetaDeSangriaBO._salvar()
            End If

            ' Reached only if retrieval and saving raised no exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroColetaDeSangria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' These are the only two message fragments that are rethrown.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives the ParametroConciliadoraCartao record for one company, using the same single-part
    ''' company key as the other company-level parameters.
    ''' </summary>
    Private Function _receberParametroConciliadoraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO = Nothing

        Try

            Dim ParametroConciliadoraCartaoBPServidor As New ParametroConciliadoraCartaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroConciliadoraCartaoBPLocal As New ParametroConciliadoraCartaoBP(Me.LocalBDados, Me.usuarioVO)

            ParametroConciliadoraCartaoBO = New ParametroConciliadoraCartaoBO(Me.LocalBDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdEmpresa As String = Chaves(0)

            ' A Nothing result from the server leaves the local copy untouched, because no delete
            ' is issued locally.
            ParametroConciliadoraCartaoBO = ParametroConciliadoraCartaoBPServidor._obter(pIdEmpresa)

            If ParametroConciliadoraCartaoBO IsNot Nothing Then
                ParametroConciliadoraCartaoBO.IcSincronizando = True
                ParametroConciliadoraCartaoBO.DefinirBDados(Me.LocalBDados)
                ' The record read from the server is saved locally only after it has been rebound
                ' to LocalBDados.
                ParametroConciliadoraCartaoBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroConciliadoraCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Connection failures bubble up so the caller can abort rather than fail every
                ' remaining entry.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one ParametroContaGerencial record keyed by pIdEmpresaParametro.
    ''' </summary>
    Private Function _receberParametroContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroContaGerencialBO As ParametroContaGerencialBO = Nothing

        Try

            Dim ParametroContaGerencialBPServidor As New ParametroContaGerencialBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroContaGerencialBPLocal As New ParametroContaGerencialBP(Me.LocalBDados, Me.usuarioVO)

            ParametroContaGerencialBO = New ParametroContaGerencialBO(Me.LocalBDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            ' A single key part is read from the entry, and anything after the first semicolon is
            ' ignored.
            Dim pIdEmpresaParametro As String = Chaves(0)

            ParametroContaGerencialBO = ParametroContaGerencialBPServidor._obter(pIdEmpresaParametro)

            If ParametroContaGerencialBO IsNot Nothing Then
                ParametroContaGerencialBO.IcSincronizando = True
                ParametroContaGerencialBO.DefinirBDados(Me.LocalBDados)
                ' The save targets LocalBDados because of the DefinirBDados call just before it.
                ParametroContaGerencialBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroContaGerencial", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Other exceptions end in False with the entry kept on the server.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one ParametroCurvaABC record, whose key pairs the company parameter with
    ''' pIcParametro.
    ''' </summary>
    Private Function _receberParametroCurvaABC(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroCurvaABCBO As ParametroCurvaABCBO = Nothing

        Try

            Dim ParametroCurvaABCBPServidor As New ParametroCurvaABCBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroCurvaABCBPLocal As New ParametroCurvaABCBP(Me.LocalBDados, Me.usuarioVO)

            ParametroCurvaABCBO = New ParametroCurvaABCBO(Me.LocalBDados)
            ' Two parts are required. For "7;A", pIdEmpresaParametro is "7" and pIcParametro is
            ' "A". A single-part DsChave makes Chaves(1) throw, so the function returns False.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdEmpresaParametro As String = Chaves(0)
            Dim pIcParametro As String = Chaves(1)

            ' Both parts go to the server lookup, so each combination of company and parameter is
            ' a separate record.
            ParametroCurvaABCBO = ParametroCurvaABCBPServidor._obter(pIdEmpresaParametro, pIcParametro)

            If ParametroCurvaABCBO IsNot Nothing Then
                ParametroCurvaABCBO.IcSincronizando = True
                ParametroCurvaABCBO.DefinirBDados(Me.LocalBDados)
                ParametroCurvaABCBO._salvar()
            End If

            ' The entry is removed only after the two-part record has been handled.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroCurvaABC", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Only the connection-related messages propagate past this function.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives the ParametroEMail record for one company, keyed by pIdEmpresa.
    ''' </summary>
    Private Function _receberParametroEMail(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroEMailBO As ParametroEMailBO = Nothing

        Try

            Dim ParametroEMailBPServidor As New ParametroEMailBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroEMailBPLocal As New ParametroEMailBP(Me.LocalBDados, Me.usuarioVO)

            ParametroEMailBO = New ParametroEMailBO(Me.LocalBDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdEmpresa As String = Chaves(0)

            ' The lookup uses only the company identifier from the first key part.
            ParametroEMailBO = ParametroEMailBPServidor._obter(pIdEmpresa)

            If ParametroEMailBO IsNot Nothing Then
                ParametroEMailBO.IcSincronizando = True
                ParametroEMailBO.DefinirBDados(Me.LocalBDados)
                ' The save is skipped when the server returned no record, but the entry is still
                ' cleared.
                ParametroEMailBO._salvar()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroEMail", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Rethrown for the two connection messages. Otherwise the entry is reported,
                ' logged and left pending.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one ParametroEmpresaUsuaria record keyed by its own identifier rather than by
    ''' company.
    ''' </summary>
    Private Function _receberParametroEmpresaUsuaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO = Nothing

        Try

            Dim ParametroEmpresaUsuariaBPServidor As New ParametroEmpresaUsuariaBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroEmpresaUsuariaBPLocal As New ParametroEmpresaUsuariaBP(Me.LocalBDados, Me.usuarioVO)

            ParametroEmpresaUsuariaBO = New ParametroEmpresaUsuariaBO(Me.LocalBDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdParametroEmpresaUsuaria As String = Chaves(0)

            ' The identifier from the first part is the only value sent to the server BP.
            ParametroEmpresaUsuariaBO = ParametroEmpresaUsuariaBPServidor._obter(pIdParametroEmpresaUsuaria)

            If ParametroEmpresaUsuariaBO IsNot Nothing Then
                ParametroEmpresaUsuariaBO.IcSincronizando = True
                ParametroEmpresaUsuariaBO.DefinirBDados(Me.LocalBDados)
                ParametroEmpresaUsuariaBO._salvar()
            End If

            ' Deleting the entry after the save means a failed save leaves it pending on the
            ' server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroEmpresaUsuaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' The connection check is applied the same way as in the other receivers.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one ParametroImpressora record, whose key has four parts: company, type, fiscal
    ''' document model and reference.
    ''' </summary>
    Private Function _receberParametroImpressora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroImpressoraBO As ParametroImpressoraBO = Nothing

        Try

            Dim ParametroImpressoraBPServidor As New ParametroImpressoraBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroImpressoraBPLocal As New ParametroImpressoraBP(Me.LocalBDados, Me.usuarioVO)

            ParametroImpressoraBO = New ParametroImpressoraBO(Me.LocalBDados)
            ' The order of parts is fixed. For "3;NFCE;65;CAIXA1" the parts map to pIdEmpresa,
            ' pNmTipo, pNmModeloDocumentoFiscal and pNmReferencia in that sequence. Fewer than
            ' four parts make Chaves(3) throw and return False.
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdEmpresa As String = Chaves(0)
            Dim pNmTipo As String = Chaves(1)
            Dim pNmModeloDocumentoFiscal As String = Chaves(2)
            Dim pNmReferencia As String = Chaves(3)

            ' All four parts are needed to identify one printer parameter row on the server.
            ParametroImpressoraBO = ParametroImpressoraBPServidor._obter(pIdEmpresa, pNmTipo, pNmModeloDocumentoFiscal, pNmReferencia)

            If ParametroImpressoraBO IsNot Nothing Then
                ParametroImpressoraBO.IcSincronizando = True
                ParametroImpressoraBO.DefinirBDados(Me.LocalBDados)
                ParametroImpressoraBO._salvar()
            End If

            ' The entry is deleted once the four-part record has been saved or found absent.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroImpressora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' Connection loss is rethrown. Any other failure here ends in False.
                Throw ex

            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Receives one ParametroIntegracao record keyed by its own integration parameter identifier.
    ''' </summary>
    Private Function _receberParametroIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim ParametroIntegracaoBO As ParametroIntegracaoBO = Nothing

        Try

            Dim ParametroIntegracaoBPServidor As New ParametroIntegracaoBP(Me.ServidorBDados, Me.usuarioVO)
            Dim ParametroIntegracaoBPLocal As New ParametroIntegracaoBP(Me.LocalBDados, Me.usuarioVO)

            ParametroIntegracaoBO = New ParametroIntegracaoBO(Me.LocalBDados)
            Dim Chaves() As String = SincronizacaoBO.DsChave.Split(";")

            Dim pIdParametroIntegracao As String = Chaves(0)

            ' The server lookup uses only the first key part.
            ParametroIntegracaoBO = ParametroIntegracaoBPServidor._obter(pIdParametroIntegracao)

            If ParametroIntegracaoBO IsNot Nothing Then
                ParametroIntegracaoBO.IcSincronizando = True
                ParametroIntegracaoBO.DefinirBDados(Me.LocalBDados)
                ' This save runs against the local database and carries the IcSincronizando flag
                ' set just above.
                ParametroIntegracaoBO._salvar()
            End If

            ' Reached only without an exception, so a failed retrieval or save leaves the entry
            ' for a later attempt.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ParametroIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)

            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
                ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then

                ' As in every receiver in this file, only the two connection messages are
                ' rethrown.
                Throw ex

            End If

            ' Any other exception marks only this entry as failed, so processing can continue with
            ' the rest.
            Return False

        End Try

    End Function

#End Region

#End Region

#End Region

End Class
