' Persists an outgoing invoice and loads the records tied to it. _salvar picks between _incluir
' and _alterar, and both fetch a data-access object from FabricaDeDados, fill in any key or
' sequence left at zero, run _validar and then write. _clonarObjeto and _objetoEIgual copy and
' compare the same long list of properties, so a property added to the class needs a line in each.
' The _obter* methods keep one cached business object per related record, and each _idConexao*
' field lets them rebuild that cache when Contexto.IdConexao changes. The public wrappers open
' BDados around each load and close it again in Finally.
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class NotaSaidaBO

#Region "Atributos"
      
    'Inclusões
    Private _idConexaoRecebimentoNotaSaida As Int32
    ''' <summary>
    ''' Connection id stamped on _pessoaBO when it was built; _obterPessoa rebuilds the cache when
    ''' it no longer matches Contexto.IdConexao.
    ''' </summary>
    Private _idConexaoPessoa As Int32
    ''' <summary>
    ''' Connection id stamped on _pessoaFornecedorBO, used the same way by _obterPessoaFornecedor.
    ''' </summary>
    Private _idConexaoPessoaFornecedor As Int32
    ''' <summary>
    ''' Connection id stamped on _pessoaTransportadorBO, used the same way by
    ''' _obterPessoaTransportador.
    ''' </summary>
    Private _idConexaoPessoaTransportador As Int32
    ''' <summary>
    ''' Connection id stamped on _tipoNFBO, used the same way by _obtertipoNF.
    ''' </summary>
    Private _idConexaoTipoNF As Int32
#End Region

#Region "Propriedades"


#End Region

#Region "Métodos"

    ''' <summary>
    ''' Returns the invoice number that was written. An explicit INCLUSAO or EDICAO mode decides the
    ''' path directly. Any other mode asks the database whether the key (CdPessoaUsuaria, CdTipoNF,
    ''' NoNota) already exists and updates or inserts to match.
    ''' </summary>
    Friend Function _salvar() As Integer
        Try
            If NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
                Return _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.EDICAO Then
                Return _alterar()
            Else
                ' With NoNota still 0 the existence check runs on a zero number, and its answer
                ' decides whether _incluir later generates a real one.
                If FabricaDeDados.FabricarNotaSaidaDAL()._existe(BDados, CdPessoaUsuaria, CdTipoNF, NoNota) Then
                    Return _alterar()
                Else
                    Return _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Generated values are filled in before _validar, so validation sees the final keys.
    ''' CdPessoaUsuaria and CdTipoNF must already be set, because the number is drawn per that pair.
    ''' For example, CdPessoaUsuaria 5, CdTipoNF 3 and NoNota 0 get NoNota from the DAL's identifier
    ''' query for (5, 3).
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

            ' Zero means "not yet numbered"; a number given by the caller is kept as is.
            If NoNota = 0 Then
                NoNota = _consultarIdentificadorNotaSaida(DAL, CdPessoaUsuaria, CdTipoNF)
            End If

            If CdSequencialNota = 0 Then
                CdSequencialNota = _consultarSequencialNota(DAL)
            End If

            ' The customer call number is drawn per CdPessoaUsuaria only, not per invoice type.
            If NoSenhaChamadaCliente = 0 Then
                NoSenhaChamadaCliente = _consultarSequencialNoSenhaChamadaCliente(DAL, CdPessoaUsuaria)
            End If

            _validar()

            DAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        ' The number is returned after the insert, so a generated NoNota reaches the caller.
        Return NoNota
    End Function

    ''' <summary>
    ''' Missing derived values are loaded from the stored row identified by (CdPessoaUsuaria,
    ''' CdTipoNF, NoNota) before validating. Without this, an update built from a partly filled
    ''' object would write zeros over them.
    ''' </summary>
    Friend Function _alterar() As Integer
        Try
            Dim DAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()

            If CdSequencialNota = 0 Then
                CdSequencialNota = DAL._obterCdSequencialNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            End If

            ' The cash register is looked up only for NFCeEmissaoPropria invoices; other types
            ' keep CdCaixa as given, zero included.
            If CdCaixa = 0 AndAlso CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                CdCaixa = DAL._obterCaixaDaNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            End If

            _validar()
            ' _registroFoiAlterado returns True in every case, so once _validar passes the update
            ' is always sent.
            If _registroFoiAlterado() Then
                DAL._alterar(BDados, Me)
            Else
                ' Exit Function returns the Integer default 0, not NoNota.
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return NoNota
    End Function

    ''' <summary>
    ''' Deletes by the key triple, so CdPessoaUsuaria, CdTipoNF and NoNota must all be set first. No
    ''' validation or existence check runs here.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
            DAL._excluir(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone is filled with Me's values and then reloaded through _consultar, leaving it with
    ''' the stored state. That state is not compared with Me, and the result is True whatever was
    ''' loaded.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim Objeto As NotaSaidaBO = _clonarObjeto()
        Objeto._consultar()
        Return True
    End Function

    ''' <summary>
    ''' The new instance is built on the same BDados, so it reads through the same connection
    ''' object. Property values are assigned one by one. The cached related objects (person, invoice
    ''' type and so on) are not carried over.
    ''' </summary>
    Friend Function _clonarObjeto() As NotaSaidaBO
        Dim Objeto As New NotaSaidaBO(BDados)
        With Objeto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoNota = Me.NoNota
            .CdVeiculo = Me.CdVeiculo
            .dtEmissao = Me.dtEmissao
            .DtVencimento = Me.DtVencimento
            .NoKm = Me.NoKm
            .VlTotal = Me.VlTotal
            .VlTotalLiquido = Me.VlTotalLiquido
            .CdContaAReceber = Me.CdContaAReceber
            .CdCaixa = Me.CdCaixa
            .NmIdCliente = Me.NmIdCliente
            .HrEmissao = Me.HrEmissao
            .VlTotProd = Me.VlTotProd
            .VlBasCalIcms = Me.VlBasCalIcms
            .VlIcms = Me.VlIcms
            .VlTotSer = Me.VlTotSer
            .VlBasCalIss = Me.VlBasCalIss
            .VlIss = Me.VlIss
            .TxIss = Me.TxIss
            .CdCfop = Me.CdCfop
            .VlIssRetido = Me.VlIssRetido
            .NoCupomFinal = Me.NoCupomFinal
            .CdOperacao = Me.CdOperacao
            .VlIsentas = Me.VlIsentas
            .VlSubTrib = Me.VlSubTrib
            .FlNfServicosDeCupom = Me.FlNfServicosDeCupom
            .FlFatVariosCupons = Me.FlFatVariosCupons
            .FlFatUnicoCupom = Me.FlFatUnicoCupom
            .VlIcmsST = Me.VlIcmsST
            .VlIPI = Me.VlIPI
            .CdSequencialNota = Me.CdSequencialNota
            .CdTipoNF = Me.CdTipoNF
            .VlBasCalIcmsST = Me.VlBasCalIcmsST
            .CdTransportador = Me.CdTransportador
            .IcConcluido = Me.IcConcluido
            .IcCancelada = Me.IcCancelada
            .VlOutrasDespesas = Me.VlOutrasDespesas
            .VlIcmsStAnterior = Me.VlIcmsStAnterior
            .VlBaseCalculoIcmsStAnterior = Me.VlBaseCalculoIcmsStAnterior
            .IcDestacadoIcmsST = Me.IcDestacadoIcmsST
            .VlFrete = Me.VlFrete
            .CdPessoa = Me.CdPessoa
            .NoStatusNFe = Me.NoStatusNFe
            .DsChaveNfe = Me.DsChaveNfe
            .DsProtocoloNfe = Me.DsProtocoloNfe
            .DtSaida = Me.DtSaida
            .DsProtocoloCancelamento = Me.DsProtocoloCancelamento
            .DsLoteSefaz = Me.DsLoteSefaz
            .NmObservacao = Me.NmObservacao
            .VlSeguro = Me.VlSeguro
            .VlDesconto = Me.VlDesconto
            .VlAcrescimo = Me.VlAcrescimo
            .NoChecksumPAF = Me.NoChecksumPAF
            .IcSincronizado = Me.IcSincronizado
            .DsMotivoRejeicao = Me.DsMotivoRejeicao
            .DsImpostoIBPT = Me.DsImpostoIBPT
            .DsChaveNfeOrigem = Me.DsChaveNfeOrigem
            .CdCartaoFidelidade = Me.CdCartaoFidelidade
            .CdTipoVenda = Me.CdTipoVenda
            .CdVendedor = Me.CdVendedor
            .IdEmpenho = Me.IdEmpenho
            .DtLimiteTransmissaoNf = Me.DtLimiteTransmissaoNf
            .DsXML = Me.DsXML
            .DtFaturamento = Me.DtFaturamento
            .DsSerieComputador = Me.DsSerieComputador
            .IcFaturado = Me.IcFaturado
            .CdCaixaOrigem = Me.CdCaixaOrigem
            .NoAndamentoVenda = Me.NoAndamentoVenda
            .IcFazerEntrega = Me.IcFazerEntrega
            .NoAndamentoEntrega = Me.NoAndamentoEntrega
            .NoSenhaChamadaCliente = Me.NoSenhaChamadaCliente
            .VlEntrega = Me.VlEntrega
            .TxDesconto = Me.TxDesconto
            .IcParaViagem = Me.IcParaViagem
            .NoTipoPessoa = Me.NoTipoPessoa
            .DsMesAnoReferencia = Me.DsMesAnoReferencia
            .DtEfetuadoFaturamento = Me.DtEfetuadoFaturamento
            .NoKmAnterior = Me.NoKmAnterior
            .QtMediaKmPorLitro = Me.QtMediaKmPorLitro
            .QtKmRodado = Me.QtKmRodado
            .NoRequisicao = Me.NoRequisicao
            .NmMotorista = Me.NmMotorista
            .DsPedido = Me.DsPedido
            .NmComputador = Me.NmComputador
            .NoModalidadeDoFrete = Me.NoModalidadeDoFrete
            .DsEspecieDoVolumeTransportado = Me.DsEspecieDoVolumeTransportado
            .QtVolumeTransportado = Me.QtVolumeTransportado
            .QtPesoLiquido = Me.QtPesoLiquido
            .QtPesoBruto = Me.QtPesoBruto
            .DsChaveDaNotaSubstituta = Me.DsChaveDaNotaSubstituta
            .CdDestinatario = Me.CdDestinatario
                
        End With
        Return Objeto
    End Function

    ''' <summary>
    ''' Compares the given object with Me property by property and returns False at the first
    ''' difference. Strings compared with &lt;&gt; treat Nothing and an empty string as equal under
    ''' Visual Basic rules. DsXML is handled separately at the end.
    ''' </summary>
    Friend Function _objetoEIgual(NotaSaidaBO As NotaSaidaBO) As Boolean
        With NotaSaidaBO 
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .NoNota <> NoNota Then Return False
            If .CdVeiculo <> CdVeiculo Then Return False
            If .dtEmissao <> dtEmissao Then Return False
            If .DtVencimento <> DtVencimento Then Return False
            If .NoKm <> NoKm Then Return False
            If .VlTotal <> VlTotal Then Return False
            If .VlTotalLiquido <> VlTotalLiquido Then Return False
            If .CdContaAReceber <> CdContaAReceber Then Return False
            If .CdCaixa <> CdCaixa Then Return False
            If .NmIdCliente <> NmIdCliente Then Return False
            If .HrEmissao <> HrEmissao Then Return False
            If .VlTotProd <> VlTotProd Then Return False
            If .VlBasCalIcms <> VlBasCalIcms Then Return False
            If .VlIcms <> VlIcms Then Return False
            If .VlTotSer <> VlTotSer Then Return False
            If .VlBasCalIss <> VlBasCalIss Then Return False
            If .VlIss <> VlIss Then Return False
            If .TxIss <> TxIss Then Return False
            If .CdCfop <> CdCfop Then Return False
            If .VlIssRetido <> VlIssRetido Then Return False
            If .NoCupomFinal <> NoCupomFinal Then Return False
            If .CdOperacao <> CdOperacao Then Return False
            If .VlIsentas <> VlIsentas Then Return False
            If .VlSubTrib <> VlSubTrib Then Return False
            If .FlNfServicosDeCupom <> FlNfServicosDeCupom Then Return False
            If .FlFatVariosCupons <> FlFatVariosCupons Then Return False
            If .FlFatUnicoCupom <> FlFatUnicoCupom Then Return False
            If .VlIcmsST <> VlIcmsST Then Return False
            If .VlIPI <> VlIPI Then Return False
            If .CdSequencialNota <> CdSequencialNota Then Return False
            If .CdTipoNF <> CdTipoNF Then Return False
            If .VlBasCalIcmsST <> VlBasCalIcmsST Then Return False
            If .CdTransportador <> CdTransportador Then Return False
            If .IcConcluido <> IcConcluido Then Return False
            If .IcCancelada <> IcCancelada Then Return False
            If .VlOutrasDespesas <> VlOutrasDespesas Then Return False
            If .VlIcmsStAnterior <> VlIcmsStAnterior Then Return False
            If .VlBaseCalculoIcmsStAnterior <> VlBaseCalculoIcmsStAnterior Then Return False
            If .IcDestacadoIcmsST <> IcDestacadoIcmsST Then Return False
            If .VlFrete <> VlFrete Then Return False
            If .CdPessoa <> CdPessoa Then Return False
            If .NoStatusNFe <> NoStatusNFe Then Return False
            If .DsChaveNfe <> DsChaveNfe Then Return False
            If .DsProtocoloNfe <> DsProtocoloNfe Then Return False
            If .DtSaida <> DtSaida Then Return False
            If .DsProtocoloCancelamento <> DsProtocoloCancelamento Then Return False
            If .DsLoteSefaz <> DsLoteSefaz Then Return False
            If .NmObservacao <> NmObservacao Then Return False
            If .VlSeguro <> VlSeguro Then Return False
            If .VlDesconto <> VlDesconto Then Return False
            If .VlAcrescimo <> VlAcrescimo Then Return False
            If .NoChecksumPAF <> NoChecksumPAF Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .DsMotivoRejeicao <> DsMotivoRejeicao Then Return False
            If .DsImpostoIBPT <> DsImpostoIBPT Then Return False
            If .DsChaveNfeOrigem <> DsChaveNfeOrigem Then Return False
            If .CdCartaoFidelidade <> CdCartaoFidelidade Then Return False
            If .CdTipoVenda <> CdTipoVenda Then Return False
            If .CdVendedor <> CdVendedor Then Return False
            If .IdEmpenho <> IdEmpenho Then Return False
            If .DtLimiteTransmissaoNf <> DtLimiteTransmissaoNf Then Return False
            If .DtFaturamento <> DtFaturamento Then Return False
            If .DsSerieComputador <> DsSerieComputador Then Return False
            If .IcFaturado <> IcFaturado Then Return False
            If .CdCaixaOrigem <> CdCaixaOrigem Then Return False
            If .NoAndamentoVenda <> NoAndamentoVenda Then Return False
            If .IcFazerEntrega <> IcFazerEntrega Then Return False
            If .NoAndamentoEntrega <> NoAndamentoEntrega Then Return False
            If .NoSenhaChamadaCliente <> NoSenhaChamadaCliente Then Return False
            If .VlEntrega <> VlEntrega Then Return False
            If .TxDesconto <> TxDesconto Then Return False
            If .IcParaViagem <> IcParaViagem Then Return False
            If .NoTipoPessoa <> NoTipoPessoa Then Return False
            If .DsMesAnoReferencia <> DsMesAnoReferencia Then Return False
            If .DtEfetuadoFaturamento <> DtEfetuadoFaturamento Then Return False
            If .NoKmAnterior <> NoKmAnterior Then Return False
            If .QtMediaKmPorLitro <> QtMediaKmPorLitro Then Return False
            If .QtKmRodado <> QtKmRodado Then Return False
            If .NoRequisicao <> NoRequisicao Then Return False
            If .NmMotorista <> NmMotorista Then Return False
            If .DsPedido <> DsPedido Then Return False
            If .NmComputador <> NmComputador Then Return False
            If .NoModalidadeDoFrete <> NoModalidadeDoFrete Then Return False
            If .DsEspecieDoVolumeTransportado <> DsEspecieDoVolumeTransportado Then Return False
            If .QtVolumeTransportado <> QtVolumeTransportado Then Return False
            If .QtPesoLiquido <> QtPesoLiquido Then Return False
            If .QtPesoBruto <> QtPesoBruto Then Return False
            If .DsChaveDaNotaSubstituta <> DsChaveDaNotaSubstituta Then Return False
            If .CdDestinatario <> CdDestinatario Then Return False
            ' These two checks make one side Nothing and the other not count as different. They
            ' run before SequenceEqual, which is only reached when both sides are present.
            If .DsXML Is Nothing And DsXML IsNot Nothing Then return false
            If .DsXML IsNot Nothing AndAlso DsXML Is Nothing Then Return false
            ' DsXML is compared by its contents with SequenceEqual, not by reference, so two
            ' separately loaded copies with the same elements are equal.
            If .DsXML IsNot Nothing AndAlso DsXML IsNot Nothing AndAlso Not .DsXML.SequenceEqual(DsXML) Then  Return false
                

        End With
        Return True
    End Function

    ''' <summary>
    ''' Forwards to the DAL with this object's BDados. The next invoice number depends on both the
    ''' owning user and the invoice type passed in.
    ''' </summary>
    Private Function _consultarIdentificadorNotaSaida(ByRef dal As INotaSaidaDAL, CdPessoaUsuaria As Integer, CdTipoNF As Integer) as Integer
        Return dal._consultarIdentificadorNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF)
    End Function

    ''' <summary>
    ''' Gets the next sequence number from the DAL. Unlike the invoice number it takes no user or
    ''' type argument.
    ''' </summary>
    Private Function _consultarSequencialNota(ByRef dal As INotaSaidaDAL) As Integer
        Return dal._consultarSequencialNota(BDados)
    End Function

    ''' <summary>
    ''' Gets the next customer call number for the given user from the DAL.
    ''' </summary>
    Private Function _consultarSequencialNoSenhaChamadaCliente(ByRef dal As INotaSaidaDAL, CdPessoaUsuaria As Integer) As Integer
        Return dal._consultarSequencialNoSenhaChamadaCliente(BDados, CdPessoaUsuaria)
    End Function

    ''' <summary>
    ''' Creates the ArquivoBeBlue object on first use and returns the same instance afterwards.
    ''' Unlike the _obter* caches it is not tied to a connection id, so it stays for the life of
    ''' this object.
    ''' </summary>
    Public Function ArquivoBeBlue() As ArquivoBeBlue
        If _ArquivoBeBlue Is Nothing Then
            _ArquivoBeBlue = New ArquivoBeBlue(BDados)
        End If
        Return _ArquivoBeBlue
    End Function

    ''' <summary>
    ''' Opens the connection, loads through _obterRecebimentoNotaSaida and closes it in Finally,
    ''' which runs even after the Return. The Friend variant is for callers that already hold an
    ''' open connection.
    ''' </summary>
    Public Function ObterRecebimentoNotaSaida(Optional IcRefresh As Boolean = False) As RecebimentoNotaSaidaBO
        Try
            BDados.AbrirConexao()
            Return _obterRecebimentoNotaSaida(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same open, load and close pattern around _obterPessoa, keyed on this invoice's CdPessoa.
    ''' </summary>
    Public Function Pessoa(Optional IcRefresh As Boolean = False) As PessoaBO
        Try
            BDados.AbrirConexao()
            Return _obterPessoa(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same open, load and close pattern around _obtertipoNF.
    ''' </summary>
    Public Function TipoNfe(Optional IcRefresh As Boolean = False) As TipoNFBO
        Try
            BDados.AbrirConexao()
            Return _obtertipoNF(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Wraps _obterItens in the same open and close pair as the other public loaders.
    ''' </summary>
    Public Function Itens() As List(Of ItemNotaSaidaBO)
        Try
            BDados.AbrirConexao()
            Return _obterItens()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the receipt record for this invoice, reusing the cached object when its key matches
    ''' and IcRefresh is False. The cache is rebuilt before the key checks, so a new connection id
    ''' replaces it even when the call then throws for a zero key.
    ''' </summary>
    Friend Function _obterRecebimentoNotaSaida(Optional ByVal IcRefresh As Boolean = False) As RecebimentoNotaSaidaBO
        ' Verifica se a conexão foi desfeita
        If _RecebimentoNotaSaidaBO Is Nothing OrElse Not _idConexaoRecebimentoNotaSaida = Contexto.IdConexao Then
            _RecebimentoNotaSaidaBO = New RecebimentoNotaSaidaBO(BDados)
            _idConexaoRecebimentoNotaSaida = Contexto.IdConexao
        End If

        ' Each part of the key is checked on its own and throws naming the first field found at
        ' zero. For example, with CdPessoaUsuaria 7, CdTipoNF 0 and NoNota 12 the message ends
        ' with "CdTipoNF".
        If CdPessoaUsuaria = 0 Then
            Dim varCamposNaoInformados As String = String.Empty
            If CdPessoaUsuaria = 0 Then
                varCamposNaoInformados = "CdPessoaUsuaria"
            End If
            Throw New System.Exception(" 'No RecebimentoNotaSaida' quando foi pesquisar RecebimentoNotaSaida não foi informado o código " & varCamposNaoInformados)
        End If

        If CdTipoNF = 0 Then
            Dim varCamposNaoInformados As String = String.Empty
            If CdTipoNF = 0 Then
                varCamposNaoInformados = "CdTipoNF"
            End If
            Throw New System.Exception(" 'No RecebimentoNotaSaida' quando foi pesquisar RecebimentoNotaSaida não foi informado o código " & varCamposNaoInformados)
        End If

        If NoNota = 0 Then
            Dim varCamposNaoInformados As String = String.Empty
            If NoNota = 0 Then
                varCamposNaoInformados = "NoNota"
            End If
            Throw New System.Exception(" 'No RecebimentoNotaSaida' quando foi pesquisar RecebimentoNotaSaida não foi informado o código " & varCamposNaoInformados)
        End If

        ' Resgata o objeto com as informações da base
        If Not IcRefresh Then
            ' trecho validação para pesquise do objeto
            With _RecebimentoNotaSaidaBO
           
                ' Verifica se os dados da pesquisaa são iguais aos dados do objeto carregado
                If CdPessoaUsuaria = .CdPessoaUsuaria AndAlso
                        CdTipoNF = .CdTipoNF AndAlso
                        NoNota = .NoNota Then
                    Return _RecebimentoNotaSaidaBO
                End If

            End With
        End If

        ' On a failed query the cache is set to Nothing, so the next call starts from a new object
        ' instead of reusing one with a half-applied key.
        Try
            With _RecebimentoNotaSaidaBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdTipoNF = CdTipoNF
                .NoNota = NoNota
                ._consultar()
            End With
        Catch ex As Exception
            _RecebimentoNotaSaidaBO = Nothing
            Throw ex
        End Try

        Return _RecebimentoNotaSaidaBO
    End Function

    ''' <summary>
    ''' Same caching scheme as _obterRecebimentoNotaSaida, keyed only on CdPessoa. A zero CdPessoa
    ''' always throws, even when a cached person exists.
    ''' </summary>
    Friend Function _obterPessoa(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        ' Verifica se a conexão foi desfeita
        If _pessoaBO Is Nothing OrElse Not _idConexaoPessoa = Contexto.IdConexao Then
            _pessoaBO = New PessoaBO(BDados)
            _idConexaoPessoa = Contexto.IdConexao
        End If

        If CdPessoa = 0 Then
            Dim varCamposNaoInformados As String = String.Empty
            If CdPessoa = 0 Then
                varCamposNaoInformados = "CdPessoa"
            End If
            Throw New System.Exception(" 'Na NotaSaida' quando foi pesquisar pessoa não foi informado o código " & varCamposNaoInformados)
        End If

        ' Resgata o objeto com as informações da base
        If Not IcRefresh Then
            ' trecho validação para pesquise do objeto
            With _pessoaBO
           
                ' Verifica se os dados da pesquisaa são iguais aos dados do objeto carregado
                If CdPessoa = .CdPessoa then
                    Return _pessoaBO
                End If
    
            End With
        End If

        Try
            With _pessoaBO
                .CdPessoa = CdPessoa
                ._consultar()
            End With
        Catch ex As Exception
            _pessoaBO = Nothing
            Throw ex
        End Try

        Return _pessoaBO
    End Function

    ''' <summary>
    ''' Loads the supplier by the code passed in, not by a property of this invoice, and caches it
    ''' in its own slot. A supplier lookup never overwrites the customer cached in _pessoaBO.
    ''' </summary>
    Friend Function _obterPessoaFornecedor(ByVal CdPessoaFornecedor As Integer, Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        ' Verifica se a conexão foi desfeita
        If _pessoaFornecedorBO Is Nothing OrElse Not _idConexaoPessoaFornecedor = Contexto.IdConexao Then
            _pessoaFornecedorBO = New PessoaBO(BDados)
            _idConexaoPessoaFornecedor = Contexto.IdConexao
        End If

        ' The error message names the field "CdPessoa" even though the value checked is the
        ' CdPessoaFornecedor argument.
        If CdPessoaFornecedor = 0 Then
            Dim varCamposNaoInformados As String = String.Empty
            If CdPessoaFornecedor = 0 Then
                varCamposNaoInformados = "CdPessoa"
            End If
            Throw New System.Exception(" 'Na NotaSaida' quando foi pesquisar pessoa fornecedor não foi informado o código " & varCamposNaoInformados)
        End If

        ' Resgata o objeto com as informações da base
        If Not IcRefresh Then
            ' trecho validação para pesquise do objeto
            With _pessoaFornecedorBO
           
                ' Verifica se os dados da pesquisaa são iguais aos dados do objeto carregado
                If CdPessoaFornecedor = .CdPessoa then
                    Return _pessoaFornecedorBO
                End If
    
            End With
        End If

        Try
            With _pessoaFornecedorBO
                .CdPessoa = CdPessoaFornecedor
                ._consultar()
            End With
        Catch ex As Exception
            _pessoaFornecedorBO = Nothing
            Throw ex
        End Try

        Return _pessoaFornecedorBO
    End Function

    ''' <summary>
    ''' Loads the carrier by the code passed in, using its own cache slot and connection stamp
    ''' separate from the customer and supplier.
    ''' </summary>
    Friend Function _obterPessoaTransportador(ByVal CdPessoaTransportador As Integer, Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        ' Verifica se a conexão foi desfeita
        If _pessoaTransportadorBO Is Nothing OrElse Not _idConexaoPessoaTransportador = Contexto.IdConexao Then
            _pessoaTransportadorBO = New PessoaBO(BDados)
            _idConexaoPessoaTransportador = Contexto.IdConexao
        End If

        If CdPessoaTransportador = 0 Then
            Dim varCamposNaoInformados As String = String.Empty
            If CdPessoaTransportador = 0 Then
                varCamposNaoInformados = "CdPessoa"
            End If
            Throw New System.Exception(" 'Na NotaSaida' quando foi pesquisar pessoa Transportador não foi informado o código " & varCamposNaoInformados)
        End If

        ' Resgata o objeto com as informações da base
        If Not IcRefresh Then
            ' trecho validação para pesquise do objeto
            With _pessoaTransportadorBO
           
                ' Verifica se os dados da pesquisaa são iguais aos dados do objeto carregado
                If CdPessoaTransportador = .CdPessoa then
                    Return _pessoaTransportadorBO
                End If
    
            End With
        End If

        Try
            With _pessoaTransportadorBO
                .CdPessoa = CdPessoaTransportador
                ._consultar()
            End With
        Catch ex As Exception
            _pessoaTransportadorBO = Nothing
            Throw ex
        End Try

        Return _pessoaTransportadorBO
    End Function

    ''' <summary>
    ''' The invoice type is keyed on both CdPessoaUsuaria and CdTipoNF, so a type cached for one
    ''' user is not reused for another.
    ''' </summary>
    Friend Function _obtertipoNF(Optional ByVal IcRefresh As Boolean = False) As TipoNFBO
        ' Verifica se a conexão foi desfeita
        If _tipoNFBO Is Nothing OrElse Not _idConexaoTipoNF = Contexto.IdConexao Then
            _tipoNFBO = New TipoNFBO(BDados)
            _idConexaoTipoNF = Contexto.IdConexao
        End If

        ' Both zero fields are listed in the message. Both at 0 gives "CdPessoaUsuaria ;CdTipoNF",
        ' while only CdTipoNF at 0 gives " CdTipoNF".
        If CdTipoNF = 0 OrElse CdPessoaUsuaria = 0 Then
            Dim varCamposNaoInformados As String = String.Empty
            If CdPessoaUsuaria = 0 Then
                varCamposNaoInformados = "CdPessoaUsuaria"
            End If
            If CdTipoNF = 0 Then
                If varCamposNaoInformados = String.Empty Then
                    varCamposNaoInformados = " CdTipoNF"
                Else
                    varCamposNaoInformados = varCamposNaoInformados & " ;CdTipoNF"
                End If
            End If
            Throw New System.Exception(" 'Na NotaSaidaBO' quando foi pesquisar TipoNF não foi informado o código " & varCamposNaoInformados)
        End If

        ' Resgata o objeto com as informações da base
        If Not IcRefresh Then
            ' trecho validação para pesquise do objeto
            With _tipoNFBO

                ' Verifica se os dados da pesquisaa são iguais aos dados do objeto carregado
                If CdTipoNF = .CdTipoNF And CdPessoaUsuaria = .CdPessoaUsuaria Then
                    Return _tipoNFBO
                End If

            End With
        End If

        Try
            With _tipoNFBO
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdTipoNF = Me.CdTipoNF
                ._consultar()
            End With
        Catch ex As Exception
            _tipoNFBO = Nothing
            Throw ex
        End Try

        Return _tipoNFBO
    End Function

#End Region

End Class
