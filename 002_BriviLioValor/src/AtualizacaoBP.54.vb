' Copies individual records, each flagged by a pending synchronization entry, from the local
' database to the server, one private function per record type. Every function follows the same
' path. Two BP objects share usuarioVO but are built on LocalBDados and ServidorBDados. The
' semicolon-separated DsChave is split into positional key parts, and the record is read through
' the local BP. When found, it is flagged with IcSincronizando, pointed at the server's BDados and
' saved. Only then is the local sync entry deleted. Errors raise the Andamento event and are
' logged; connection-loss errors are rethrown and all others become False.
Imports System.Data.SqlClient
Imports System.Transactions

Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.OFX

Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

#Region "Métodos Privados"

#Region "Enviar BDados"

#Region "PagamentoPorLanCcBancaria"
    ''' <summary>
    ''' Returns True once the sync entry has been consumed, False for an ordinary failure, and
    ''' throws on a lost connection. QtTotalDeRegistro and QtRegistroProcessado are used only in the
    ''' Andamento error report; they are not counted up here.
    ''' </summary>
    Private Function _enviarPagamentoPorLanCcBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _PagamentoPorLanCcBancaria As PagamentoPorLanCcBancariaBO = Nothing
        Try
            ' Both business objects get the same usuarioVO and differ only in their database
            ' handle. The local one performs the read, and the server one supplies the BDados that
            ' the record is saved through.
            Dim bpLOCAL As BriviLio.Valor.PagamentoPorLanCcBancariaBP = New BriviLio.Valor.PagamentoPorLanCcBancariaBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.PagamentoPorLanCcBancariaBP = New BriviLio.Valor.PagamentoPorLanCcBancariaBP(ServidorBDados, usuarioVO)
            _PagamentoPorLanCcBancaria = New PagamentoPorLanCcBancariaBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' Key parts are positional, in the order bank, branch, account. For example, DsChave
            ' "341;0001;123456" gives CH(0)="341", CH(1)="0001" and CH(2)="123456". With fewer
            ' than three parts, indexing throws IndexOutOfRangeException, which the Catch turns
            ' into False. Any parts beyond the third are ignored.
            Dim CC_INSTITUICAO_FINANCEIRA As String = CH(0)
            Dim CD_AGENCIA As String = CH(1)
            Dim CD_CONTA_CORRENTE As String = CH(2)

            ' The lookup can return Nothing when the record no longer exists in the local
            ' database.
            _PagamentoPorLanCcBancaria = bpLOCAL._obter(CC_INSTITUICAO_FINANCEIRA, CD_AGENCIA, CD_CONTA_CORRENTE)

            ' A missing local record is not treated as an error. Nothing is saved, but the sync
            ' entry is still deleted and True is returned, so the entry is discarded rather than
            ' retried.
            If Not (_PagamentoPorLanCcBancaria Is Nothing) Then
                _PagamentoPorLanCcBancaria.IcSincronizando = True
                ' Rebinds the object loaded from the local database to the server's BDados, so the
                ' values read locally are saved through the server handle.
                _PagamentoPorLanCcBancaria.DefinirBDados(bpSERVIDOR.BDados)
                _PagamentoPorLanCcBancaria._salvar()
            End If

            ' This line is reached only after _salvar returns normally. If the save throws, this
            ' line is skipped and the sync entry stays in the local queue for a later pass.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' Reports the failure with AndamentoProcessamento.Erro, the processed and total
            ' counts, and the exception message, before the error is logged to the text file.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PagamentoPorLanCcBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection loss is detected by substring match on the localized message text;
            ' IndexOf gives -1 when a phrase is absent. Either phrase sends the exception to the
            ' caller instead of reducing it to False. A message in another language or with
            ' different wording will not match.
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                ' Any other error leaves the sync entry in place, because the delete step was not
                ' reached.
                Return False
            End If
        End Try
    End Function
#End Region

#Region "PagamentoPorLanCcPessoa"
    ''' <summary>
    ''' Same flow as the bank-account variant, but the record is identified by five key parts rather
    ''' than three.
    ''' </summary>
    Private Function _enviarPagamentoPorLanCcPessoa(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _PagamentoPorLanCcPessoa As PagamentoPorLanCcPessoaBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.PagamentoPorLanCcPessoaBP = New BriviLio.Valor.PagamentoPorLanCcPessoaBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.PagamentoPorLanCcPessoaBP = New BriviLio.Valor.PagamentoPorLanCcPessoaBP(ServidorBDados, usuarioVO)
            _PagamentoPorLanCcPessoa = New PagamentoPorLanCcPessoaBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            Dim CC_INSTITUICAO_FINANCEIRA As String = CH(0)
            Dim CD_AGENCIA As String = CH(1)
            Dim CD_CONTA_CORRENTE As String = CH(2)
            ' The launch timestamp is taken as raw text and passed to _obter without parsing. Its
            ' format is whatever was written into DsChave. If a part contained a semicolon, the
            ' later parts would shift and CD_LANCAMENTO would receive the wrong text.
            Dim DH_LANCAMENTO As String = CH(3)
            Dim CD_LANCAMENTO As String = CH(4)

            _PagamentoPorLanCcPessoa = bpLOCAL._obter(CC_INSTITUICAO_FINANCEIRA, CD_AGENCIA, CD_CONTA_CORRENTE, DH_LANCAMENTO, CD_LANCAMENTO)

            ' When no local row matches all five parts, the save is skipped and the entry is still
            ' cleared below.
            If Not (_PagamentoPorLanCcPessoa Is Nothing) Then
                _PagamentoPorLanCcPessoa.IcSincronizando = True
                _PagamentoPorLanCcPessoa.DefinirBDados(bpSERVIDOR.BDados)
                _PagamentoPorLanCcPessoa._salvar()
            End If

            ' Deleting the entry last means a failed server save leaves it queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela PagamentoPorLanCcPessoa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only these two connection-loss texts escape to the caller; every other exception
            ' from lookup, save or delete ends in False.
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroAlmoxarifado"
    ''' <summary>
    ''' The record is identified by a single key part.
    ''' </summary>
    Private Function _enviarParametroAlmoxarifado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroAlmoxarifado As ParametroAlmoxarifadoBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroAlmoxarifadoBP = New BriviLio.Valor.ParametroAlmoxarifadoBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroAlmoxarifadoBP = New BriviLio.Valor.ParametroAlmoxarifadoBP(ServidorBDados, usuarioVO)
            _ParametroAlmoxarifado = New ParametroAlmoxarifadoBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' Split on a DsChave with no semicolon returns a one-element array, so CH(0) is the
            ' whole string. An empty DsChave yields one empty element, which is passed to _obter
            ' unchanged.
            Dim ID_PARAMETRO_ALMOXARIFADO As String = CH(0)

            ' Only the first key part is used; anything after a semicolon is dropped.
            _ParametroAlmoxarifado = bpLOCAL._obter(ID_PARAMETRO_ALMOXARIFADO)

            If Not (_ParametroAlmoxarifado Is Nothing) Then
                _ParametroAlmoxarifado.IcSincronizando = True
                _ParametroAlmoxarifado.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroAlmoxarifado._salvar()
            End If

            ' Runs even when the lookup found nothing, so a stale entry is cleared and the call
            ' still returns True.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroAlmoxarifado", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' A connection-loss message propagates to the caller; any other error is logged and
            ' reported as False.
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroBoleto"
    ''' <summary>
    ''' Same single-key flow as ParametroAlmoxarifado, applied to boleto parameters.
    ''' </summary>
    Private Function _enviarParametroBoleto(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroBoleto As ParametroBoletoBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroBoletoBP = New BriviLio.Valor.ParametroBoletoBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroBoletoBP = New BriviLio.Valor.ParametroBoletoBP(ServidorBDados, usuarioVO)
            _ParametroBoleto = New ParametroBoletoBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' The entire first segment of DsChave becomes the identifier passed to _obter.
            Dim ID_PARAMETRO_BOLETO As String = CH(0)

            _ParametroBoleto = bpLOCAL._obter(ID_PARAMETRO_BOLETO)

            If Not (_ParametroBoleto Is Nothing) Then
                _ParametroBoleto.IcSincronizando = True
                _ParametroBoleto.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroBoleto._salvar()
            End If

            ' Reached only when the save did not throw, so the local queue entry is never removed
            ' for a record that failed to reach the server.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroBoleto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Rethrowing here stops this function from swallowing a dropped connection as an
                ' ordinary False result.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroColetaDeSangria"
    ''' <summary>
    ''' Single-key variant; the identifier is a code rather than an ID, but it is handled the same
    ''' way.
    ''' </summary>
    Private Function _enviarParametroColetaDeSangria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroColetaDeSangria As ParametroColetaDeSangriaBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroColetaDeSangriaBP = New BriviLio.Valor.ParametroColetaDeSangriaBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroColetaDeSangriaBP = New BriviLio.Valor.ParametroColetaDeSangriaBP(ServidorBDados, usuarioVO)
            _ParametroColetaDeSangria = New ParametroColetaDeSangriaBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' Given DsChave "7", CH(0) is "7"; given "7;x", it is still "7".
            Dim CC_PARAMETRO_COLETA_SANGRIA As String = CH(0)

            _ParametroColetaDeSangria = bpLOCAL._obter(CC_PARAMETRO_COLETA_SANGRIA)

            If Not (_ParametroColetaDeSangria Is Nothing) Then
                _ParametroColetaDeSangria.IcSincronizando = True
                _ParametroColetaDeSangria.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroColetaDeSangria._salvar()
            End If

            ' Clears the entry whether or not a local record was found, as long as no exception
            ' occurred.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroColetaDeSangria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' A dropped connection propagates to the caller; other failures fall through to
                ' False with the entry kept.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroConciliadoraCartao"
    ''' <summary>
    ''' Single-key variant for card-reconciliation parameters.
    ''' </summary>
    Private Function _enviarParametroConciliadoraCartao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroConciliadoraCartao As ParametroConciliadoraCartaoBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroConciliadoraCartaoBP = New BriviLio.Valor.ParametroConciliadoraCartaoBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroConciliadoraCartaoBP = New BriviLio.Valor.ParametroConciliadoraCartaoBP(ServidorBDados, usuarioVO)
            _ParametroConciliadoraCartao = New ParametroConciliadoraCartaoBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' Only CH(0) is read, so a malformed DsChave with extra parts still resolves to its
            ' first segment.
            Dim CC_PARAM_CONCILIADO_CARTAO As String = CH(0)

            _ParametroConciliadoraCartao = bpLOCAL._obter(CC_PARAM_CONCILIADO_CARTAO)

            If Not (_ParametroConciliadoraCartao Is Nothing) Then
                _ParametroConciliadoraCartao.IcSincronizando = True
                _ParametroConciliadoraCartao.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroConciliadoraCartao._salvar()
            End If

            ' Deleting the entry only after a successful save keeps the local queue consistent
            ' with what reached the server.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroConciliadoraCartao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The same two message fragments decide between rethrowing and returning False as in
            ' every other function here.
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroContaGerencial"
    ''' <summary>
    ''' Single-key variant for management-account parameters.
    ''' </summary>
    Private Function _enviarParametroContaGerencial(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroContaGerencial As ParametroContaGerencialBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroContaGerencialBP = New BriviLio.Valor.ParametroContaGerencialBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroContaGerencialBP = New BriviLio.Valor.ParametroContaGerencialBP(ServidorBDados, usuarioVO)
            _ParametroContaGerencial = New ParametroContaGerencialBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' The identifier is carried as a String even though its name suggests an ID; any
            ' conversion is left to _obter.
            Dim ID_PARAMETRO_CONTA_GERENCIAL As String = CH(0)

            _ParametroContaGerencial = bpLOCAL._obter(ID_PARAMETRO_CONTA_GERENCIAL)

            If Not (_ParametroContaGerencial Is Nothing) Then
                _ParametroContaGerencial.IcSincronizando = True
                _ParametroContaGerencial.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroContaGerencial._salvar()
            End If

            ' Consumes the sync entry only on the success path.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroContaGerencial", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroCurvaABC"
    ''' <summary>
    ''' Two-part key: company, then branch.
    ''' </summary>
    Private Function _enviarParametroCurvaABC(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroCurvaABC As ParametroCurvaABCBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroCurvaABCBP = New BriviLio.Valor.ParametroCurvaABCBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroCurvaABCBP = New BriviLio.Valor.ParametroCurvaABCBP(ServidorBDados, usuarioVO)
            _ParametroCurvaABC = New ParametroCurvaABCBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' For DsChave "1;2", CC_EMPRESA is "1" and CC_FILIAL is "2". A DsChave of "1" alone
            ' makes CH(1) throw, and the call returns False.
            Dim CC_EMPRESA As String = CH(0)
            Dim CC_FILIAL As String = CH(1)

            ' The arguments must stay in company, branch order; swapping them looks up a different
            ' row or none.
            _ParametroCurvaABC = bpLOCAL._obter(CC_EMPRESA, CC_FILIAL)

            If Not (_ParametroCurvaABC Is Nothing) Then
                _ParametroCurvaABC.IcSincronizando = True
                _ParametroCurvaABC.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroCurvaABC._salvar()
            End If

            ' Runs after the save, or right away when no local row matched.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroCurvaABC", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroEMail"
    ''' <summary>
    ''' Single-key variant for e-mail parameters.
    ''' </summary>
    Private Function _enviarParametroEMail(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroEMail As ParametroEMailBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroEMailBP = New BriviLio.Valor.ParametroEMailBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroEMailBP = New BriviLio.Valor.ParametroEMailBP(ServidorBDados, usuarioVO)
            _ParametroEMail = New ParametroEMailBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            Dim CC_PARAMETRO_EMAIL As String = CH(0)

            ' Returns Nothing when the local row is gone; that case is skipped and the entry is
            ' still deleted.
            _ParametroEMail = bpLOCAL._obter(CC_PARAMETRO_EMAIL)

            If Not (_ParametroEMail Is Nothing) Then
                _ParametroEMail.IcSincronizando = True
                _ParametroEMail.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroEMail._salvar()
            End If

            ' A failure in _excluirSincronizacaoLocal itself is caught below, so the record may
            ' already be on the server while the entry remains.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroEMail", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroEmpresaUsuaria"
    ''' <summary>
    ''' Single-key variant for the user-company parameters.
    ''' </summary>
    Private Function _enviarParametroEmpresaUsuaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroEmpresaUsuaria As ParametroEmpresaUsuariaBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroEmpresaUsuariaBP = New BriviLio.Valor.ParametroEmpresaUsuariaBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroEmpresaUsuariaBP = New BriviLio.Valor.ParametroEmpresaUsuariaBP(ServidorBDados, usuarioVO)
            _ParametroEmpresaUsuaria = New ParametroEmpresaUsuariaBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' The first segment of DsChave is used as the whole identifier.
            Dim ID_PARAMETRO_EMPRESA_USUARIA As String = CH(0)

            _ParametroEmpresaUsuaria = bpLOCAL._obter(ID_PARAMETRO_EMPRESA_USUARIA)

            If Not (_ParametroEmpresaUsuaria Is Nothing) Then
                _ParametroEmpresaUsuaria.IcSincronizando = True
                _ParametroEmpresaUsuaria.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroEmpresaUsuaria._salvar()
            End If

            ' Removal happens only on the non-exception path, keeping failed sends queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroEmpresaUsuaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroImpressora"
    ''' <summary>
    ''' Four-part key whose order is parameter ID, company, branch, machine name.
    ''' </summary>
    Private Function _enviarParametroImpressora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroImpressora As ParametroImpressoraBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroImpressoraBP = New BriviLio.Valor.ParametroImpressoraBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroImpressoraBP = New BriviLio.Valor.ParametroImpressoraBP(ServidorBDados, usuarioVO)
            _ParametroImpressora = New ParametroImpressoraBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            Dim ID_PARAM_IMPRESSORA As String = CH(0)
            Dim CC_EMPRESA As String = CH(1)
            Dim CC_FILIAL As String = CH(2)
            ' The machine name is the last positional part. A name containing a semicolon would be
            ' cut off there, with the remainder ignored.
            Dim NM_MAQUINA As String = CH(3)

            ' Arguments are passed in the same order they were split; all four must match for a
            ' local row to be returned.
            _ParametroImpressora = bpLOCAL._obter(ID_PARAM_IMPRESSORA, CC_EMPRESA, CC_FILIAL, NM_MAQUINA)

            If Not (_ParametroImpressora Is Nothing) Then
                _ParametroImpressora.IcSincronizando = True
                _ParametroImpressora.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroImpressora._salvar()
            End If

            ' Called after the save, or immediately when nothing matched locally.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroImpressora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Only the connection-loss texts are rethrown; a short key that makes CH(3) fail
                ' returns False.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#Region "ParametroIntegracao"
    ''' <summary>
    ''' Single-key variant for integration parameters, and the last of the per-table senders.
    ''' </summary>
    Private Function _enviarParametroIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroIntegracao As ParametroIntegracaoBO = Nothing
        Try
            Dim bpLOCAL As BriviLio.Valor.ParametroIntegracaoBP = New BriviLio.Valor.ParametroIntegracaoBP(LocalBDados, usuarioVO)
            Dim bpSERVIDOR As BriviLio.Valor.ParametroIntegracaoBP = New BriviLio.Valor.ParametroIntegracaoBP(ServidorBDados, usuarioVO)
            _ParametroIntegracao = New ParametroIntegracaoBO(bpSERVIDOR.BDados)

            'OBTEM A CHAVE PRIMARIA DO REGISTRO A SER ENVIADO
            Dim CH() As String = SincronizacaoBO.DsChave.Split(Chr(59))
            ' CH(0) holds the whole DsChave when it has no semicolon.
            Dim ID_PARAM_INTEGRACAO As String = CH(0)

            _ParametroIntegracao = bpLOCAL._obter(ID_PARAM_INTEGRACAO)

            If Not (_ParametroIntegracao Is Nothing) Then
                _ParametroIntegracao.IcSincronizando = True
                _ParametroIntegracao.DefinirBDados(bpSERVIDOR.BDados)
                _ParametroIntegracao._salvar()
            End If

            ' The sync entry is deleted last, so an exception before this point leaves it queued
            ' for retry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ParametroIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Call LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If Not ex.Message.IndexOf("O estado atual da conexão é fechada.") = -1 OrElse Not ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") = -1 Then
                ' Lets a dropped connection reach the caller; any other exception produces False,
                ' with the entry kept.
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function
#End Region

#End Region

#End Region

End Class
