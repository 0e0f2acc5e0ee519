' Moves queued integration and synchronization rows into their targets and removes each queued row
' once it is handled. Four NFC-e routines each read a queued IntegracaoBO and split its DsChave on
' semicolons. Each then queries matching records through NotaSaidaBP and writes them, inside one
' transaction, into the Firebird database named by ParametroIntegracaoBO.DsConexao, deleting the
' local integration row only after Commit. Two loops walk SincronizacaoAdministradoraFidelidade
' rows, one on the server database and one on the local, and hand each PrecoProduto row to an
' overload that loads the product and passes it to ArquivoPostoAKI.EnviarProduto. A last routine
' deletes a local VendaCartaoPorCupomFiscal record named by a server sync row, and most failures
' are reported through the Andamento event and LogErrosEmTxt and returned as False.
Imports System.Threading
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.BancoDeDados
Imports System.ServiceModel

Partial Public Class AtualizacaoBP



#Region "Integracao"


    ''' <summary>
    ''' Writes each record from _consultarCaixaSangria for the CdEstacao and CdCaixa in DsChave as a
    ''' caixa-venda row plus a matching remessa row, all in one Firebird transaction. It returns
    ''' True only when every record and the final delete succeed. DsChave needs at least two
    ''' semicolon-separated parts, e.g. "3;12" gives CdEstacao "3" and CdCaixa "12". A shorter key
    ''' fails inside the Try, so the method returns False and the integration row is kept.
    ''' </summary>
    Private Function _integracaoNFCeSangriaSISCOM(ByVal IntegracaoBO As IntegracaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroIntegracaoBP As ParametroIntegracaoBP = Me._ParametroIntegracaoBP
        ' A missing parameter row is thrown before the Try, so it reaches the caller as an
        ' exception rather than as False, and no Andamento event or log entry is produced here.
        Dim _ParametroIntegracaoBO As ParametroIntegracaoBO = _ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)
        If _ParametroIntegracaoBO Is Nothing Then
            Throw New System.Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        ' Both DAL implementations are picked by CdTipoIntegracao, so the same loop writes to
        ' whichever integration target the parameter row selects.
        Dim RemessaDAL As IRemessa = FabricaDeIntegracao.FabricarRemessaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim CaixaVendaDAL As ICaixaVenda = FabricaDeIntegracao.FabricarCaixaVendaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        ' Created before the Try so that Finally closes it on every path, including a failed Open.
        Dim ConexaoLocalFB As FbConnection = New FbConnection(_ParametroIntegracaoBO.DsConexao)
        Dim transaction As FbTransaction = Nothing
        Dim DsChaves() As String
        Dim CdEstacao, CdCaixa As String
        Try

            Dim _NotaSaidaBP As New NotaSaidaBP(LocalBDados, usuarioVO)
            Dim CaixaVendaIntegracaoVOLista As New List(Of CaixaVendaIntegracaoVO)
            DsChaves = IntegracaoBO.DsChave.Split(";")
            CdEstacao = DsChaves(0)
            CdCaixa = DsChaves(1)

            ' Records are read before the Firebird connection opens. An empty list still opens,
            ' begins and commits an empty transaction, then deletes the integration row and
            ' returns True.
            CaixaVendaIntegracaoVOLista = _NotaSaidaBP._consultarCaixaSangria(CdEstacao, CdCaixa)

            ConexaoLocalFB.Open()

            ' One transaction spans every record, so a failure on any record rolls back all rows
            ' written earlier in the loop.
            transaction = ConexaoLocalFB.BeginTransaction()

            For Each CaixaVendaIntegracaoVO As CaixaVendaIntegracaoVO In CaixaVendaIntegracaoVOLista
                ' Half-second pause for each record: a batch of 10 records spends at least 5
                ' seconds sleeping.
                Thread.Sleep(500)
                Dim CdRemessa As Integer = _NotaSaidaBP._consultarIdentificadorDaRemessa()
                Dim CdCaixaVenda As Integer = _NotaSaidaBP._consultarIdentificadorDaCaixaVenda()
                ' The code is the fetched identifier with "7" appended as text, e.g. identifier
                ' 1234 becomes "12347". The suprimento routine appends "8", so the two routines
                ' never build the same code from the same identifier.
                CaixaVendaIntegracaoVO.CodCXVendas = CdCaixaVenda & "7"

                ' The caixa-venda row is written first, and the remessa row then refers to it by
                ' table CX_VENDAS, key column CODCXVENDAS and the code just built, dated today.
                _NotaSaidaBP._incluirCaixaVendaIntegracao(ConexaoLocalFB, transaction, CaixaVendaDAL, CaixaVendaIntegracaoVO)
                _NotaSaidaBP._incluirRemessaIntegracao(ConexaoLocalFB, transaction, RemessaDAL, CdRemessa, "CX_VENDAS", "CODCXVENDAS", CaixaVendaIntegracaoVO.CodCXVendas, Now.Date)
            Next

            ' Clearing the variable after Commit keeps the Catch from calling Rollback on a
            ' committed transaction if the delete below throws. In that case the data stays
            ' committed, the integration row stays, and the method returns False.
            transaction.Commit()
            transaction = Nothing

            'Exclui tabela
            ' The integration row is deleted after Commit and without the Firebird transaction.
            ' Keep the delete after the loop so that a failure on any record leaves the row in
            ' place to be processed again.
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)

            Return True

        Catch ex As System.Exception

            ' transaction is still Nothing when the failure came before BeginTransaction, such as
            ' a short key, a failed query or a failed Open.
            If Not transaction Is Nothing Then
                transaction.Rollback()
            End If

            ' The error is reported with the caller's position and total, so a progress display
            ' can show which of the QtTotalDeRegistro items failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NotaSaida", ex.Message, Enumerador.AndamentoProcessamento.ERRO_AO_RECEBER_DADOS, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Integracao", ex.Message, ex)

            Return False
        Finally
            If Not ConexaoLocalFB Is Nothing Then
                ConexaoLocalFB.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Same flow as the sangria routine, but records come from _consultarCaixaSuprimento and "8" is
    ''' appended to the caixa-venda identifier, e.g. 1234 becomes "12348".
    ''' </summary>
    Private Function _integracaoNFCeSuprimentoSISCOM(ByVal IntegracaoBO As IntegracaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroIntegracaoBP As ParametroIntegracaoBP = Me._ParametroIntegracaoBP
        Dim _ParametroIntegracaoBO As ParametroIntegracaoBO = _ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)
        If _ParametroIntegracaoBO Is Nothing Then
            Throw New System.Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        Dim RemessaDAL As IRemessa = FabricaDeIntegracao.FabricarRemessaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim CaixaVendaDAL As ICaixaVenda = FabricaDeIntegracao.FabricarCaixaVendaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim ConexaoLocalFB As FbConnection = New FbConnection(_ParametroIntegracaoBO.DsConexao)
        Dim transaction As FbTransaction = Nothing
        Dim DsChaves() As String
        Dim CdEstacao, CdCaixa As String
        Try

            Dim _NotaSaidaBP As New NotaSaidaBP(LocalBDados, usuarioVO)
            Dim CaixaVendaIntegracaoVOLista As New List(Of CaixaVendaIntegracaoVO)
            DsChaves = IntegracaoBO.DsChave.Split(";")
            CdEstacao = DsChaves(0)
            CdCaixa = DsChaves(1)

            CaixaVendaIntegracaoVOLista = _NotaSaidaBP._consultarCaixaSuprimento(CdEstacao, CdCaixa)

            ConexaoLocalFB.Open()

            transaction = ConexaoLocalFB.BeginTransaction()

            For Each CaixaVendaIntegracaoVO As CaixaVendaIntegracaoVO In CaixaVendaIntegracaoVOLista
                Thread.Sleep(500)
                Dim CdRemessa As Integer = _NotaSaidaBP._consultarIdentificadorDaRemessa()
                Dim CdCaixaVenda As Integer = _NotaSaidaBP._consultarIdentificadorDaCaixaVenda()
                CaixaVendaIntegracaoVO.CodCXVendas = CdCaixaVenda & "8"

                _NotaSaidaBP._incluirCaixaVendaIntegracao(ConexaoLocalFB, transaction, CaixaVendaDAL, CaixaVendaIntegracaoVO)
                _NotaSaidaBP._incluirRemessaIntegracao(ConexaoLocalFB, transaction, RemessaDAL, CdRemessa, "CX_VENDAS", "CODCXVENDAS", CaixaVendaIntegracaoVO.CodCXVendas, Now.Date)
            Next

            ' As in the sangria routine, clearing the variable means a failed delete below is not
            ' followed by a Rollback of data already committed.
            transaction.Commit()
            transaction = Nothing

            'Exclui tabela
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)

            Return True

        Catch ex As System.Exception

            If Not transaction Is Nothing Then
                transaction.Rollback()
            End If

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NotaSaida", ex.Message, Enumerador.AndamentoProcessamento.ERRO_AO_RECEBER_DADOS, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Integracao", ex.Message, ex)

            Return False
        Finally
            If Not ConexaoLocalFB Is Nothing Then
                ConexaoLocalFB.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Registers each cancelled note from _consultarNotaSaidaCancelada as a remessa row for table
    ''' NF_CANCELAMENTO, inside one Firebird transaction. Only the remessa row is inserted for each
    ''' record. DsChave needs three parts in the order CdEstacao, CdCaixa, CdPessoa, e.g. "3;12;45".
    ''' A key with fewer parts fails inside the Try and returns False.
    ''' </summary>
    Private Function _integracaoVendaNFCeCanceladaSISCOM(ByVal IntegracaoBO As IntegracaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroIntegracaoBP As ParametroIntegracaoBP = Me._ParametroIntegracaoBP
        Dim _ParametroIntegracaoBO As ParametroIntegracaoBO = _ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)
        If _ParametroIntegracaoBO Is Nothing Then
            Throw New System.Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        Dim VendaDAL As IVenda = FabricaDeIntegracao.FabricarVendaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim NFCDAL As INFC = FabricaDeIntegracao.FabricarINFCDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim RemessaDAL As IRemessa = FabricaDeIntegracao.FabricarRemessaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim ConexaoLocalFB As FbConnection = New FbConnection(_ParametroIntegracaoBO.DsConexao)
        Dim transaction As FbTransaction = Nothing
        Dim DsChaves() As String
        Dim CdEstacao, CdCaixa, CdPessoa As String

        Try

            Dim _NotaSaidaBP As New NotaSaidaBP(LocalBDados, usuarioVO)
            Dim NotaSaidaCanceladaIntegracaoVOLista As New List(Of NotaSaidaCanceladaIntegracaoVO)
            Dim RemessaIntegracaoVOLista As New List(Of RemessaIntegracaoVO)

            DsChaves = IntegracaoBO.DsChave.Split(";")
            CdEstacao = DsChaves(0)
            CdCaixa = DsChaves(1)
            CdPessoa = DsChaves(2)

            ' An empty list leads to an empty commit and the deletion of the integration row, with
            ' True returned.
            NotaSaidaCanceladaIntegracaoVOLista = _NotaSaidaBP._consultarNotaSaidaCancelada(CdEstacao, CdCaixa, CdPessoa)

            ConexaoLocalFB.Open()

            transaction = ConexaoLocalFB.BeginTransaction()

            For Each NotaSaidaCanceladaIntegracaoVO As NotaSaidaCanceladaIntegracaoVO In NotaSaidaCanceladaIntegracaoVOLista
                Thread.Sleep(500)
                ' Both identifiers are fetched through NotaSaidaBP, outside the Firebird
                ' transaction.
                Dim CdRemessa As Integer = _NotaSaidaBP._consultarIdentificadorDaRemessa()

                Dim CodNfCanc As Integer = _NotaSaidaBP._consultarIdentificadorDaVenda()
                ' The code is the next venda identifier with "1" appended, e.g. 1234 becomes
                ' "12341". The inutilizada routine builds its code the same way from the same
                ' identifier source.
                NotaSaidaCanceladaIntegracaoVO.CODNF_CANCELAMENTO = CodNfCanc & "1"

                _NotaSaidaBP._incluirRemessaIntegracao(ConexaoLocalFB, transaction, RemessaDAL, CdRemessa, "NF_CANCELAMENTO", "CODNF_CANCELAMENTO", NotaSaidaCanceladaIntegracaoVO.CODNF_CANCELAMENTO, Now.Date)
            Next

            ' The variable is cleared so a failure in the delete below skips Rollback; the
            ' committed rows stay and False is returned.
            transaction.Commit()
            transaction = Nothing

            'Exclui tabela
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)

            Return True

        Catch ex As System.Exception

            If Not transaction Is Nothing Then
                transaction.Rollback()
            End If

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NotaSaida", ex.Message, Enumerador.AndamentoProcessamento.ERRO_AO_RECEBER_DADOS, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Integracao", ex.Message, ex)

            Return False
        Finally
            If Not ConexaoLocalFB Is Nothing Then
                ConexaoLocalFB.Close()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Same flow as the cancelled-note routine, but it reads _consultarNotaSaidaInutilizada and
    ''' registers each record under table NFE_INUTILIZADA with key column CODINUTILIZACAO. DsChave
    ''' again needs the three parts CdEstacao, CdCaixa, CdPessoa.
    ''' </summary>
    Private Function _integracaoVendaNFCeInutilizadaSISCOM(ByVal IntegracaoBO As IntegracaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim _ParametroIntegracaoBP As ParametroIntegracaoBP = Me._ParametroIntegracaoBP
        Dim _ParametroIntegracaoBO As ParametroIntegracaoBO = _ParametroIntegracaoBP._obter(Contexto.CdPessoaUsuaria)
        If _ParametroIntegracaoBO Is Nothing Then
            Throw New System.Exception("Não existe registro na tabela ParametroIntegracao")
        End If

        Dim VendaDAL As IVenda = FabricaDeIntegracao.FabricarVendaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim NFCDAL As INFC = FabricaDeIntegracao.FabricarINFCDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim RemessaDAL As IRemessa = FabricaDeIntegracao.FabricarRemessaDAL(_ParametroIntegracaoBO.CdTipoIntegracao)
        Dim ConexaoLocalFB As FbConnection = New FbConnection(_ParametroIntegracaoBO.DsConexao)
        Dim transaction As FbTransaction = Nothing
        Dim DsChaves() As String
        Dim CdEstacao, CdCaixa, CdPessoa As String

        Try

            Dim _NotaSaidaBP As New NotaSaidaBP(LocalBDados, usuarioVO)
            Dim NotaSaidaInutilizadaIntegracaoVOLista As New List(Of NotaSaidaInutilizadaIntegracaoVO)
            Dim RemessaIntegracaoVOLista As New List(Of RemessaIntegracaoVO)

            DsChaves = IntegracaoBO.DsChave.Split(";")
            CdEstacao = DsChaves(0)
            CdCaixa = DsChaves(1)
            CdPessoa = DsChaves(2)

            NotaSaidaInutilizadaIntegracaoVOLista = _NotaSaidaBP._consultarNotaSaidaInutilizada(CdEstacao, CdCaixa, CdPessoa)

            ConexaoLocalFB.Open()

            transaction = ConexaoLocalFB.BeginTransaction()

            For Each NotaSaidaInutilizadaIntegracaoVO As NotaSaidaInutilizadaIntegracaoVO In NotaSaidaInutilizadaIntegracaoVOLista
                Thread.Sleep(500)
                Dim CdRemessa As Integer = _NotaSaidaBP._consultarIdentificadorDaRemessa()

                Dim CodNfCanc As Integer = _NotaSaidaBP._consultarIdentificadorDaVenda()
                ' Built like the cancellation code: venda identifier 1234 becomes "12341".
                NotaSaidaInutilizadaIntegracaoVO.CODINUTILIZACAO = CodNfCanc & "1"

                _NotaSaidaBP._incluirRemessaIntegracao(ConexaoLocalFB, transaction, RemessaDAL, CdRemessa, "NFE_INUTILIZADA", "CODINUTILIZACAO", NotaSaidaInutilizadaIntegracaoVO.CODINUTILIZACAO, Now.Date)
            Next

            ' Commit comes before the delete of the integration row, so a failure on any record
            ' keeps that row queued for another pass.
            transaction.Commit()
            transaction = Nothing

            'Exclui tabela
            _excluirIntegracaoLocal(IntegracaoBO.IdIntegracao)

            Return True

        Catch ex As System.Exception

            If Not transaction Is Nothing Then
                transaction.Rollback()
            End If

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela NotaSaida", ex.Message, Enumerador.AndamentoProcessamento.ERRO_AO_RECEBER_DADOS, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Integracao", ex.Message, ex)

            Return False
        Finally
            If Not ConexaoLocalFB Is Nothing Then
                ConexaoLocalFB.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Processes every server-side SincronizacaoAdministradoraFidelidade row returned by
    ''' _consultar(0). PrecoProduto rows go to the overload below, and rows with any other NmTabela
    ''' are simply deleted from the server. Retorno turns False on any failed row but the loop keeps
    ''' going: with three rows where the second fails, all three are processed and False is
    ''' returned. A connection error rethrown by the overload is not caught here and ends the loop.
    ''' </summary>
    Private Function _receberIntegracaoProdutoPostoAki() As Boolean
        Dim Retorno As Boolean = True
        Dim RetornoServidor As Boolean = True
        Dim QtRegistroProcessado As Integer
        Dim SincronizacaoAdministradoraFidelidadeBOLista As New List(Of SincronizacaoAdministradoraFidelidadeBO)
        Dim SincronizacaoAdministradoraFidelidadeBP As New SincronizacaoAdministradoraFidelidadeBP(ServidorBDados, usuarioVO)

        SincronizacaoAdministradoraFidelidadeBOLista = SincronizacaoAdministradoraFidelidadeBP._consultar(0)
        Dim QtTotalDeRegistro As Integer = SincronizacaoAdministradoraFidelidadeBOLista.Count

        ' With nothing queued, the method raises only the idle events and returns True without any
        ' Andamento event.
        If SincronizacaoAdministradoraFidelidadeBOLista.Count = 0 Then
            RaiseEvent AndamentoRegistroExcluirLocal(Now.ToString())
            RaiseEvent AndamentoRegistro("Nao Existe Registro Para Sincronizar " & Now)
            Return True
        End If

        For Each SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO In SincronizacaoAdministradoraFidelidadeBOLista
            QtRegistroProcessado += 1

            Select Case SincronizacaoAdministradoraFidelidadeBO.NmTabela
                'table preco produto somente para ficar mais rapido no envio
                Case "PrecoProduto"

                    ' The overload deletes the sync row itself on success; on a non-rethrown
                    ' failure the row stays on the server for a later pass.
                    RetornoServidor = Me._receberIntegracaoProdutoPostoAki(SincronizacaoAdministradoraFidelidadeBO, QtTotalDeRegistro, QtRegistroProcessado)
                    If Not RetornoServidor Then Retorno = False

                Case Else
                    'Proximo Registro Incluir Retorno de Erro 
                    Me._excluirSincronizacaoAdministradoraFidelidadeServidor(SincronizacaoAdministradoraFidelidadeBO.IdSincronizacaoAdministradoraFidelidade)

            End Select

            ' Progress is reported as COMPLETO for every row, including rows whose overload
            ' returned False.
            RaiseEvent AndamentoRegistro("Enviando para Posto Aki o produto alterado no banco Servidor " & QtRegistroProcessado.ToString())
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Posto Aki o produto alterado no banco Servidor " + SincronizacaoAdministradoraFidelidadeBO.NmTabela, "", Enumerador.AndamentoProcessamento.COMPLETO, QtTotalDeRegistro)

        Next
        Return Retorno
    End Function

    ''' <summary>
    ''' Loads the product named by DsChave, in the order CdEmpresa;CdProduto (e.g. "1;500"), from
    ''' the server database and passes it to ArquivoPostoAKI.EnviarProduto. The sync row is deleted
    ''' even when no product is found, so a product that no longer exists leaves nothing queued.
    ''' </summary>
    Private Function _receberIntegracaoProdutoPostoAki(ByVal SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProdutoBO As ProdutoBO = Nothing
        Try
            Dim ProdutoBP As New ProdutoBP(ServidorBDados, usuarioVO)
            Dim ArquivoPostoAKI As ArquivoPostoAKI = New ArquivoPostoAKI(Enumerador.ModuloSistema.Aki, usuarioVO)
            ' A key without a second part throws here, inside the Try, and yields False with the
            ' sync row kept.
            Dim Chave() As String = SincronizacaoAdministradoraFidelidadeBO.DsChave.Split(";")
            Dim CdEmpresa As String = Chave(0)
            Dim CdProduto As String = Chave(1)

            ProdutoBO = ProdutoBP._obter(CdEmpresa, CdProduto)

            If Not ProdutoBO Is Nothing Then
                ArquivoPostoAKI.EnviarProduto(ProdutoBO)
            End If


            'Exclui tabela
            _excluirSincronizacaoAdministradoraFidelidadeServidor(SincronizacaoAdministradoraFidelidadeBO.IdSincronizacaoAdministradoraFidelidade)

            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Produto", ex.Message, Enumerador.AndamentoProcessamento.ERRO_AO_RECEBER_DADOS, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("SincronizacaoAdministradoraFidelidade", ex.Message, ex)
            ' Only these two connection messages are rethrown to the calling loop. Matching is a
            ' plain substring search on the message text, so any change in that text stops the
            ' rethrow. Every other error returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Local counterpart of the server loop above. It reads rows from the local database, sends
    ''' PrecoProduto rows through the local overload and deletes other rows from the local table.
    ''' Retorno turns False on any failed row while the loop continues.
    ''' </summary>
    Private Function _enviarIntegracaoProdutoPostoAki() As Boolean
        Dim Retorno As Boolean = True
        Dim RetornoLocal As Boolean = True
        Dim QtRegistroProcessado As Integer
        'Parte local para addm 
        Dim SincronizacaoAdministradoraFidelidadeBOLista As New List(Of SincronizacaoAdministradoraFidelidadeBO)
        Dim SincronizacaoAdministradoraFidelidadeBP As New SincronizacaoAdministradoraFidelidadeBP(LocalBDados, usuarioVO)

        SincronizacaoAdministradoraFidelidadeBOLista = SincronizacaoAdministradoraFidelidadeBP._consultar(0)
        Dim QtTotalDeRegistro As Integer = SincronizacaoAdministradoraFidelidadeBOLista.Count

        ' As on the server side, an empty queue returns True after the idle events.
        If SincronizacaoAdministradoraFidelidadeBOLista.Count = 0 Then
            RaiseEvent AndamentoRegistroExcluirLocal(Now.ToString())
            RaiseEvent AndamentoRegistro("Nao Existe Registro Para Sincronizar " & Now)
            Return True
        End If

        For Each SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO In SincronizacaoAdministradoraFidelidadeBOLista
            QtRegistroProcessado += 1

            Select Case SincronizacaoAdministradoraFidelidadeBO.NmTabela
                'table preco produto somente para ficar mais rapido no envio
                Case "PrecoProduto"

                    RetornoLocal = Me._enviarIntegracaoProdutoPostoAki(SincronizacaoAdministradoraFidelidadeBO, QtTotalDeRegistro, QtRegistroProcessado)
                    If Not RetornoLocal Then Retorno = False

                Case Else
                    'Proximo Registro Incluir Retorno de Erro 
                    Me._excluirSincronizacaoAdministradoraFidelidadeLocal(SincronizacaoAdministradoraFidelidadeBO.IdSincronizacaoAdministradoraFidelidade)

            End Select

            RaiseEvent AndamentoRegistro("Enviando para Posto Aki o produto alterado no banco local " & QtRegistroProcessado.ToString())
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Posto Aki o produto alterado no banco local " + SincronizacaoAdministradoraFidelidadeBO.NmTabela, "", Enumerador.AndamentoProcessamento.COMPLETO, QtTotalDeRegistro)

        Next
        Return Retorno
    End Function
    ''' <summary>
    ''' Reads the product from the local database and builds ArquivoPostoAKI with
    ''' ModuloSistema.Sincronizador instead of Aki. Otherwise it works like the server overload, and
    ''' it deletes the local sync row even when no product is found.
    ''' </summary>
    Private Function _enviarIntegracaoProdutoPostoAki(ByVal SincronizacaoAdministradoraFidelidadeBO As SincronizacaoAdministradoraFidelidadeBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim ProdutoBO As ProdutoBO = Nothing
        Try
            Dim ProdutoBP As New ProdutoBP(LocalBDados, usuarioVO)
            Dim ArquivoPostoAKI As ArquivoPostoAKI = New ArquivoPostoAKI(Enumerador.ModuloSistema.Sincronizador, usuarioVO)
            ProdutoBO = New ProdutoBO(ServidorBDados)
            Dim Chave() As String = SincronizacaoAdministradoraFidelidadeBO.DsChave.Split(";")
            Dim CdEmpresa As String = Chave(0)
            Dim CdProduto As String = Chave(1)

            ' The product read here replaces the ProdutoBO created just above, so only this result
            ' is sent.
            ProdutoBO = ProdutoBP._obter(CdEmpresa, CdProduto)

            If Not ProdutoBO Is Nothing Then
                ArquivoPostoAKI.EnviarProduto(ProdutoBO)
            End If


            'Exclui tabela
            _excluirSincronizacaoAdministradoraFidelidadeLocal(SincronizacaoAdministradoraFidelidadeBO.IdSincronizacaoAdministradoraFidelidade)

            Return True
        Catch ex As System.Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Posto Aki o produto alterado no banco local ", ex.Message, Enumerador.AndamentoProcessamento.ERRO_AO_RECEBER_DADOS, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("SincronizacaoAdministradoraFidelidade", ex.Message, ex)
            ' Same rethrow rule as the server overload; the exception escapes the local loop and
            ' stops it.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Deletes the local VendaCartaoPorCupomFiscal record named by a server sync row, then removes
    ''' that server row. DsChave needs six parts in the order CdEmpresa, CdEstacao, CdCupomFiscal,
    ''' DsCupomFiscalECF, CdPessoa, CdCaixa, e.g. "1;2;3;4;5;6" maps "1" to CdEmpresa and "6" to
    ''' CdCaixa. When no record matches, nothing is deleted locally, but the server row is still
    ''' removed and True is returned.
    ''' </summary>
    Private Function _excluirVendaCartaoPorCupomFiscalLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim VendaCartaoPorCupomFiscalBP As New VendaCartaoPorCupomFiscalBP(LocalBDados, usuarioVO)
            Dim VendaCartaoPorCupomFiscalBO As New VendaCartaoPorCupomFiscalBO(LocalBDados)
            Dim DsChaves() As String
            Dim CdEmpresa, CdEstacao, CdCupomFiscal, DsCupomFiscalECF, CdPessoa, CdCaixa As String
            DsChaves = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = DsChaves(0)
            CdEstacao = DsChaves(1)
            CdCupomFiscal = DsChaves(2)
            DsCupomFiscalECF = DsChaves(3)
            CdPessoa = DsChaves(4)
            CdCaixa = DsChaves(5)

            ' An exception from here on leaves the server sync row in place, because its delete
            ' comes after the local exclusion.
            VendaCartaoPorCupomFiscalBO = VendaCartaoPorCupomFiscalBP._obter(CdEmpresa, CdEstacao, CdCupomFiscal, DsCupomFiscalECF, CdPessoa, CdCaixa)
            If Not VendaCartaoPorCupomFiscalBO Is Nothing Then
                ' The found object is pointed at the local database and reloaded before
                ' IcSincronizando is set, and _excluir runs last on that object.
                VendaCartaoPorCupomFiscalBO.DefinirBDados(LocalBDados)
                VendaCartaoPorCupomFiscalBO._consultar()
                VendaCartaoPorCupomFiscalBO.IcSincronizando = True
                VendaCartaoPorCupomFiscalBO._excluir()
            End If

            'Exclui tabela
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As System.Exception
            ' Unlike the product overloads, every error here is turned into False with no rethrow,
            ' so the calling code keeps going.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela VendaCartaoPorCupomFiscal", ex.Message, Enumerador.AndamentoProcessamento.ERRO_AO_RECEBER_DADOS, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function



#End Region


End Class
