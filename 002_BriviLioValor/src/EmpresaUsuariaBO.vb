''' <summary>
''' Holds one row of company settings, keyed by CdPessoaUsuaria, along with a few fields of the
''' related person. Property setters record changes in FoiAtualizado, and _consultar loads the
''' row and clears that flag. _salvar inserts or updates according to NoEdicaoObjeto, and an
''' update is sent only when the stored row differs. All database access goes through the
''' BancoDeDados passed to the constructor.
''' </summary>
Public Class EmpresaUsuariaBO

#Region " Atributos "

    ''' <summary>
    ''' Holds the activity code as text. _obterAtividadeEconomica refuses to look it up while it is
    ''' Nothing or String.Empty, and it reuses its cached AtividadeEconomicaBO only while that
    ''' object's code equals this value.
    ''' </summary>
    Private _cdAtividadeEconomica As String
    ''' <summary>
    ''' Integer fields such as this one start at 0 on a new object. Limpar and a DBNull column also
    ''' give 0, so after a load 0 cannot be told apart from a stored zero.
    ''' </summary>
    Private _cdBancoEmissaoBoleta As Integer
    Private _cdContaContAcreFatura As Integer
    Private _cdContaContDesFatura As Integer
    Private _cdContaContJurosRecebidos As Integer
    Private _cdContaGerencialEstoque As String
    Private _cdContaGerencialInadiplencia As Integer
    Private _cdContaGerencialTaxaVendaComCartao As Integer
    Private _cdContaPerdaEvaporacao As Integer
    ''' <summary>
    ''' String setting. A new object holds Nothing here, while Limpar and a DBNull load leave
    ''' String.Empty; the setter and _objetoEIgual treat the two as the same value.
    ''' </summary>
    Private _cdCrc As String
    Private _cdFornecedorContador As Integer
    Private _cdFornecedorEscritorioContabilidade As Integer
    Private _cdGrupoClientePadrao As Integer
    ''' <summary>
    ''' Key of the settings row. _consultar, _validar, _obterPessoa, _obterUltimoNSUNfe and the two
    ''' Friend existence checks reject 0. The existence test in _salvar, the checksum query and
    ''' _excluir pass it to the DAL as it is.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' _consultar writes this field directly when its column is not null, without calling the
    ''' setter; a DBNull column goes through CdTipoApuracaoPisCofins instead.
    ''' </summary>
    Private _cdTipoApuracaoPisCofins As Integer
    ''' <summary>
    ''' Limpar does not reset this field, unlike most Integer settings. _consultar, the clone and
    ''' the comparison all include it.
    ''' </summary>
    Private _noOpcaoTributacaoReceitaFederal As Integer
    Private _cdTipoContaAReceberFaturamentoCartaFrete As Integer
    Private _cdTipoContaAReceberFaturamentoVale As Integer
    Private _cdTipoContaAReceberFaturamentoVendaCartao As Integer
    ''' <summary>
    ''' Byte fields hold 0 to 255. _consultar fills them by implicit conversion from the column, so
    ''' a stored value such as 300 raises OverflowException and stops the load at that column.
    ''' </summary>
    Private _cdTipoLanCCBancariaDeposito As Byte
    Private _cdTipoNfFaturamento As Byte
    Private _cdTipoRecebimentoChequeTroco As Integer
    Private _dsMensagemFatura As String
    Private _dsMensagemPDV As String
    Private _dsObservacaoChequeEmitido As String
    Private _dsPerfilSped As String
    Private _dsReceitaPadraoCofinsM605 As String
    Private _dsReceitaPadraoPisM205 As String
    Private _dsTextoFinalCF As String
    Private _dsTituloColunaResumoRecebimentosCaixa As String
    ''' <summary>
    ''' Six Date settings start here. Each one is loaded by _consultar, copied by _clonarObjeto and
    ''' compared by _objetoEIgual, so a difference in any of them from the stored row leads to an
    ''' update in Alterar mode.
    ''' </summary>
    Private _dtInicialContEstoque As Date
    Private _dtInicioControleAtivoPassivoEmContaGerencial As Date
    Private _dtUltimaRotinaDiaria As Date
    Private _dtUltimoFechamento As Date
    Private _dtUltimoFechamentoFiscal As Date
    Private _dtUltimoVerificacaoAbastecimentoRemanescente As Date
    ''' <summary>
    ''' These Fl fields are Byte, not Boolean, so _consultar maps DBNull to 0 and keeps any stored
    ''' number from 0 to 255 as it is. The Boolean Fl fields convert a number to True or False
    ''' instead.
    ''' </summary>
    Private _flBloqAutCredito As Byte
    Private _flCanCredito As Byte
    Private _flCarCob1 As Byte
    Private _flCarCob2 As Byte
    Private _flCarCob3 As Byte
    ''' <summary>
    ''' Boolean fields such as this one take any non-zero numeric column as True. A stored 2, for
    ''' example, loads as True, exactly like 1.
    ''' </summary>
    Private _flEmitirNfServicosDeCupom As Boolean
    Private _flImpNfFechamento As Boolean
    Private _FlProAdmCobranca As Byte
    Private _flSempreConsultarCheque As Byte
    Private _icAceitarChClienteCreditoADefinir As Boolean
    Private _icAceitarChClienteNaoAutorizado As Boolean
    Private _icAceitarChPreClienteNaoCadastrado As Boolean
    Private _icAceitarClienteSemCpfOuCnpj As Boolean
    Private _icAceitarEstoqueNegativoNoFechamentoFiscal As Boolean
    Private _icAutoConciliarLancamentoCaixaGeralNaInclusao As Boolean
    Private _icAvisarQuandoBaixarAbastAntesAberCaixa As Boolean
    ''' <summary>
    ''' An Integer mode sits among the Boolean fields. _consultar maps its DBNull to 0 rather than
    ''' False, and the clone and the comparison treat it as a number.
    ''' </summary>
    Private _noModoSangriaEmAcertoAbastecimento As Integer
    Private _noModoEmissaoAutomaticaAbastecimentoPendente As Integer
    Private _icBaixarAbastecimentosPafEcf As Boolean
    Private _icBloquearVendaQuandoEstoqueForNegativo As Boolean
    Private _icBucarClienteQuandoInformarPlaca As Boolean
    ''' <summary>
    ''' Despite its Ic prefix this field is Integer. A DBNull column loads as 0, and any stored
    ''' number is kept as it is rather than reduced to True or False.
    ''' </summary>
    Private _icConcederBrindeSomente1VezParaVeiculoNoDia As Integer
    Private _icConfirmarAntesEmitirSegundaViaCupom As Boolean
    Private _icConfirmarDiferencaGtEcfEmCupons As Boolean
    Private _icControlarAtivoPassivoEmContaGerencial As Boolean
    Private _icDetalharRecebimentosFechamentoCaixa As Boolean
    Private _icEmitirNotaFiscalComValorLiquido As Boolean
    Private _icEmpresaPagaComissao As Boolean
    Private _icExigidoPAFECF As Boolean
    ''' <summary>
    ''' A DBNull column loads as 0, the first option in the note beside this field, and Limpar also
    ''' sets 0.
    ''' </summary>
    Private _NoRegraEmissaoVendaCaixa As Integer '0 - nota, 1 - cupom, 2 ignorar parcela
    Private _icExigirDigitacaoContasAPagarNotaEntrada As Boolean
    Private _icExigirDigitacaoContrapartidaDespesa As Boolean
    Private _icExigirHodometroNaVenda As Boolean
    Private _icExigirInclusaoDeDespesaCompraConsumo As Boolean
    Private _icExportaNotaConsumoPisCofins As Boolean
    Private _icExportarItemNfeModelo55DeFaturamentoParaSped As Boolean
    Private _icFazerSangriaDeDinheiroPorLancamento As Boolean
    Private _icFecharCaixaAposReducaoZ As Boolean
    Private _icForcarEanProdutoQuandoCadastrado As Boolean
    Private _icImprimirCFComPrecoLiquido As Boolean
    Private _icIncluirSTNoRegistro54DoSintegra As Boolean
    Private _icLancarInadiplenciaPerdidaNoFechamentoDiario As Boolean
    Private _icMostrarAbastecimentoPendenteMaisRecentePrimeiro As Boolean
    Private _icMostrarOpcaoLiberacaoBicoNoPDV As Boolean
    Private _icMostrarVencimentoImpressaoCF As Boolean
    Private _icObrigatorioAssumirTodosBicosNaTrocaDeTurno As Boolean
    Private _icPermitidoAjustarRecebimentoPorValor As Boolean
    Private _icPermitirAjusteEstoquePorInventario As Boolean
    Private _icPermitirDataFuturaCaixaGeral As Boolean
    Private _icPermitirDescontoCF As Boolean
    Private _icPermitirDescontoItemCF As Boolean
    Private _icPermitirGerarSintegraSemFechamentoDiario As Boolean
    Private _icPermitirLancamentoContaAPagarSemContrapartida As Boolean
    Private _icPermitirLancamentoManualCaixaGeral As Boolean
    Private _icPermitirLancamentoManualContaBanco As Boolean
    Private _icPermitirSelecionarMuitosAbastecimentoNaBaixa As Boolean
    Private _icPermitirTransferenciaAbastecimento As Boolean
    Private _icPorPadraoSelecionarEmissaoAutomaticaDeCupom As Boolean
    ''' <summary>
    ''' Stored setting, tracked, cloned and compared like the others. It is separate from
    ''' _icSincronizando, which exists only in memory and switches _validar off.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _icUtilizaCartaoIdentificarCliente As Boolean
    Private _icUtilizaColetaDeSangria As Boolean
    Private _icUtilizaTransferenciaEmbalagem As Boolean
    Private _icVerificarCheckSumNoFechamento As Boolean
    Private _icPermitirConciliacaoSeDiaFechado As Boolean
    Private _nmMensagemBoleta As String
    ''' <summary>
    ''' Loaded from No_ChecksumPAF, tracked, cloned and compared. It is a different value from
    ''' _noCheckSum, which is the stamp _validar checks in Alterar mode.
    ''' </summary>
    Private _noChecksumPAF As Integer
    Private _noMetodoApropriacaoCreditoPisCofins As Integer
    Private _noModoControleVendaCartao As Integer '0 Nao utiliza controle 1-.,2-.,3-.
    Private _noOpcaoGeracaoMFeMFDNaAberturaDoMes As Integer
    Private _noRegimeEscrituracao As Integer '0- não é importante 1 - Normal 2- Simples
    Private _noTipoDescontoPadraoCF As Integer
    Private _noTipoImpressaoBoleta As Integer
    Private _noTipoRegistroICMS As Integer
    Private _noTipoRelatorioAnaliticoDoCaixa As Integer
    Private _noTipoSpedPisCofins As Integer
    Private _noTipoTelaInicialDeVendas As Integer
    Private _noTipoTributacaoFederal As Integer
    ''' <summary>
    ''' _obterUltimoNSUNfe returns this field after reloading the row, so its callers receive the
    ''' stored value, not one assigned in memory.
    ''' </summary>
    Private _noUltimoNsuDeNfe As Integer
    ''' <summary>
    ''' Another Byte setting. As with the Fl bytes, a stored value outside 0 to 255 cannot be
    ''' loaded.
    ''' </summary>
    Private _qtBloqAutCredito As Byte
    Private _qtCanCredito As Byte
    Private _qtCaracterPesoBalanca As Integer
    Private _qtCaractersCodigoProdutoBalanca As Integer
    Private _qtCaracterValorTotalBalanca As Integer
    Private _qtCarCob1 As Byte
    Private _qtCarCob2 As Byte
    Private _qtCarCob3 As Byte
    Private _qtDiasAtrasoPermitirLibCredito As Byte
    Private _qtDiasCompensacaoChequeLimiteCredito As Integer
    Private _qtDiasConCobIns As Integer
    Private _qtDiasPermitidoAbrirCaixaAntigo As Integer
    Private _qtDiasPermitirMovimentoAposUltimoFechamento As Integer
    Private _qtDiasSemCobrarJuros As Byte
    Private _qtMaximaMostrarAbastecimentosPendentes As Integer
    Private _qtMaximaTransfEmbalagem As Integer
    Private _qtMaximoAbastecimentoPorCupom As Integer
    Private _qtProAdmCobranca As Byte
    Private _qtSegundosBaixarAbastecimentoSemBaixaAutomatica As Integer
    ''' <summary>
    ''' Decimal settings keep the exact value read from the column. Limpar and a DBNull column set
    ''' them to 0.
    ''' </summary>
    Private _txCofins As Decimal
    Private _txComissaoPadrao As Decimal
    Private _txIss As Decimal
    Private _txMargemTransferenciaEmbalagemMaxima As Decimal
    Private _txMargemTransferenciaEmbalagemMinima As Decimal
    Private _txMaxPerdaSobra As Decimal
    Private _txMora As Decimal
    Private _txPis As Decimal
    Private _vlChequeMaior As Decimal
    Private _vlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta As Decimal
    Private _vlDespesaBoleta As Decimal
    Private _vlPadraoLimiteCreditoCliente As Decimal
    Private _icPerguntarEmitirReducaoZNoFechamentoCaixa As Boolean
    Private _icUtilizaFluxoDeCaixa As Boolean
    Private _icValidarFechamentoCartaoComCaixasNoFechamento As Boolean
    Private _noModoMostrarPendenciaNoAcertoAbastecimento As Integer
    Private _dsRNTRC As String
    Private _icPermitirAlterarNotaFaturamento As Boolean
    Private _icPermitirSomenteCaixaSequencial1 As Boolean
    Private _icExportarNotaDeEntradaSemCredito As Boolean
    Private _icPermitirCupomAcertadoParaClienteBloqueado As Boolean
    ''' <summary>
    ''' Loaded from Ds_SerieCertificadoNfe, cloned and compared. Limpar does not reset it, so it
    ''' keeps its value through a Limpar call.
    ''' </summary>
    Private _dsSerieCertificadoNfe As String
    ''' <summary>
    ''' This field and the five after it are loaded, cloned and compared, and Limpar leaves all six
    ''' as they are.
    ''' </summary>
    Private _FlControlarLimiteCreditoVendaCheque As Boolean
    Private _QtAbastecimentoPorCupomEmEmissaoAutomatica As Integer
    Private _NoModoAjusteKardexComLmc As Integer
    Private _IcPermitirIncluirChequeTrocoNoTroco As Boolean
    Private _IcExigirDataAbastecimentoIgualDataDoCaixa As Boolean
    Private _IcUsarDataAberturaCaixaNoLancamentoCaixaGeral As Boolean
    Private _icVendeCombustiveis As Boolean
    ''' <summary>
    ''' Loaded from No_ModoCalcularAcumuloVeiculo, with 0 for DBNull. It is the last property that
    ''' _objetoEIgual checks.
    ''' </summary>
    Private _noModoCalcularAcumuloVeiculo As Integer

    ''' <summary>
    ''' Limpar resets both counters to 0. Neither is read from the row, so after _consultar they
    ''' keep whatever they held before.
    ''' </summary>
    Private _noAtualizacao As Integer
    Private _noBDFezAtualizacao As Integer

    ''' <summary>
    ''' This stamp is read with the row and compared with the stored value in _validar in
    ''' Alterar mode. It is kept out of change tracking, the clone and the comparison.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' A new object starts with the TipoEdicao member whose underlying value is 0. Unless that
    ''' member is Incluir or Alterar, _salvar on a fresh object goes through the existence test.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    ''' <summary>
    ''' False on a new object. Limpar leaves it as it is, so a caller that sets it must clear it
    ''' again before validation is wanted.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Used by every DAL call in this class. It is also handed to the clone, the cached PessoaBO
    ''' and AtividadeEconomicaBO, and the transfer helpers.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by the tracked setters and cleared only at the end of _consultar. It is read through
    ''' FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Hold the Contexto.IdConexao value recorded at the last rebuild of each cached object:
    ''' the first for _PessoaBO, the second for _AtividadeEconomicaBO.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    Private _idConexaoCarregadaAtividadeEconomica As Integer
    ''' <summary>
    ''' Person data read with the settings row. It is not part of the clone or the comparison.
    ''' </summary>
    Private _cdCgcCpf As String
    Private _nmFantasia As String
    Private _nmPessoa As String
    ''' <summary>
    ''' Limpar resets _cdCgcCpf, _nmFantasia and _nmPessoa but not these two, so after a Limpar they
    ''' still hold their last loaded values.
    ''' </summary>
    Private _cdIEstRg As String
    Private _nmEMail As String

    ''' <summary>
    ''' Caches filled by _obterPessoa and _obterAtividadeEconomica. They are set to Nothing when
    ''' a load fails.
    ''' </summary>
    Friend _PessoaBO As PessoaBO
    Friend _AtividadeEconomicaBO As AtividadeEconomicaBO
    Friend _noUltimoNSU As Integer

#End Region

    ''' <summary>
    ''' Every load and save of this object, and of any clone it makes, goes through this
    ''' BancoDeDados. The cached PessoaBO and AtividadeEconomicaBO are built on it too.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Only stores the connection object. Nothing is read until _consultar or another DAL call
        ' runs.
        _BDados = BDados

    End Sub

#Region " Metodos e Funções Publicas "

    ''' <summary>
    ''' Every tracked property below follows the same rule. The setter stores the value and sets
    ''' _icFoiAtualizado only when the new value differs, so assigning the current value is not
    ''' a change. For String properties, VB's &lt;&gt; treats Nothing and String.Empty as equal,
    ''' so switching between them is not recorded either.
    ''' </summary>
    Public Property CdAtividadeEconomica() As String
        Get
            ' Returns the code as last loaded or assigned. A new object holds Nothing here, while
            ' a DBNull column or Limpar leaves String.Empty, and the setter and _objetoEIgual
            ' treat those two as equal.
            Return _cdAtividadeEconomica
        End Get
        Set(ByVal value As String)
            ' Example: with the field holding "A1", assigning "A1" again leaves the flag alone;
            ' with the field holding Nothing, assigning String.Empty also counts as equal, so the
            ' field stays Nothing and nothing is recorded.
            If _cdAtividadeEconomica <> value Then
                _cdAtividadeEconomica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded from Cd_BancoEmissaoBoleta, with 0 for DBNull. It is copied by the clone and
    ''' compared, so a value that differs from the stored row makes _registroFoiAlterado return
    ''' True.
    ''' </summary>
    Public Property CdBancoEmissaoBoleta() As Integer
        Get
            Return _cdBancoEmissaoBoleta
        End Get
        Set(ByVal value As Integer)
            If _cdBancoEmissaoBoleta <> value Then
                _cdBancoEmissaoBoleta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_ContaContAcreFatura. A value of 0 stands for both a null column and a stored
    ''' zero, and the comparison cannot tell them apart.
    ''' </summary>
    Public Property CdContaContAcreFatura() As Integer
        Get
            Return _cdContaContAcreFatura
        End Get
        Set(ByVal value As Integer)
            If _cdContaContAcreFatura <> value Then
                _cdContaContAcreFatura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same handling as CdContaContAcreFatura, read from Cd_ContaContDesFatura and included in the
    ''' clone and the comparison.
    ''' </summary>
    Public Property CdContaContDesFatura() As Integer
        Get
            Return _cdContaContDesFatura
        End Get
        Set(ByVal value As Integer)
            If _cdContaContDesFatura <> value Then
                _cdContaContDesFatura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_ContaContJurosRecebidos, with DBNull giving 0. It is cloned and compared like
    ''' the other account codes.
    ''' </summary>
    Public Property CdContaContJurosRecebidos() As Integer
        Get
            Return _cdContaContJurosRecebidos
        End Get
        Set(ByVal value As Integer)
            If _cdContaContJurosRecebidos <> value Then
                _cdContaContJurosRecebidos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the neighbouring account codes this one is a String. A numeric column value is
    ''' converted to its text form when _consultar assigns it, and the comparison is then made on
    ''' that text.
    ''' </summary>
    Public Property CdContaGerencialEstoque() As String
        Get
            Return _cdContaGerencialEstoque
        End Get
        Set(ByVal value As String)
            If _cdContaGerencialEstoque <> value Then
                _cdContaGerencialEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_ContaGerencialInadiplencia. It is cloned and compared like the other Integer
    ''' codes.
    ''' </summary>
    Public Property CdContaGerencialInadiplencia() As Integer
        Get
            Return _cdContaGerencialInadiplencia
        End Get
        Set(ByVal value As Integer)
            If _cdContaGerencialInadiplencia <> value Then
                _cdContaGerencialInadiplencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_ContaGerencialTaxaVendaComCartao. It is 0 after a DBNull load or a Limpar.
    ''' </summary>
    Public Property CdContaGerencialTaxaVendaComCartao() As Integer
        Get
            Return _cdContaGerencialTaxaVendaComCartao
        End Get
        Set(ByVal value As Integer)
            If _cdContaGerencialTaxaVendaComCartao <> value Then
                _cdContaGerencialTaxaVendaComCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_ContaPerdaEvaporacao, with 0 for DBNull. It is part of the clone and the
    ''' comparison.
    ''' </summary>
    Public Property CdContaPerdaEvaporacao() As Integer
        Get
            Return _cdContaPerdaEvaporacao
        End Get
        Set(ByVal value As Integer)
            If _cdContaPerdaEvaporacao <> value Then
                _cdContaPerdaEvaporacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String read from Cd_Crc. DBNull and Limpar give String.Empty, which the setter and the
    ''' comparison treat the same as Nothing.
    ''' </summary>
    Public Property CdCrc() As String
        Get
            Return _cdCrc
        End Get
        Set(ByVal value As String)
            If _cdCrc <> value Then
                _cdCrc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_FornecedorContador, with 0 for DBNull. It is cloned and compared.
    ''' </summary>
    Public Property CdFornecedorContador() As Integer
        Get
            Return _cdFornecedorContador
        End Get
        Set(ByVal value As Integer)
            If _cdFornecedorContador <> value Then
                _cdFornecedorContador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_FornecedorEscritorioContabilidade, with 0 for DBNull. It is cloned and
    ''' compared.
    ''' </summary>
    Public Property CdFornecedorEscritorioContabilidade() As Integer
        Get
            Return _cdFornecedorEscritorioContabilidade
        End Get
        Set(ByVal value As Integer)
            If _cdFornecedorEscritorioContabilidade <> value Then
                _cdFornecedorEscritorioContabilidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_GrupoClientePadrao. It is copied by the clone and checked by _objetoEIgual.
    ''' </summary>
    Public Property CdGrupoClientePadrao() As Integer
        Get
            Return _cdGrupoClientePadrao
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoClientePadrao <> value Then
                _cdGrupoClientePadrao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the key through this setter marks the object as updated, like any other property.
    ''' _consultar overwrites it with the row's own Cd_PessoaUsuaria, or with 0 if that column is
    ''' null, which would make the next load with this object throw.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' When a non-null value is loaded, _consultar writes the field directly instead of calling
    ''' this setter. Assignments from the clone and from callers still go through it and record
    ''' changes.
    ''' </summary>
    Public Property CdTipoApuracaoPisCofins() As Integer
        Get
            Return _cdTipoApuracaoPisCofins
        End Get
        Set(ByVal value As Integer)
            If _cdTipoApuracaoPisCofins <> value Then
                _cdTipoApuracaoPisCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from No_OpcaoTributacaoReceitaFederal. Limpar does not reset it, but the clone and the
    ''' comparison include it.
    ''' </summary>
    Public Property NoOpcaoTributacaoReceitaFederal() As Integer
        Get
            Return _noOpcaoTributacaoReceitaFederal
        End Get
        Set(ByVal value As Integer)
            If _noOpcaoTributacaoReceitaFederal <> value Then
                _noOpcaoTributacaoReceitaFederal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_TipoContaAReceberFaturamentoCartaFrete, with 0 for DBNull. It is cloned and
    ''' compared.
    ''' </summary>
    Public Property CdTipoContaAReceberFaturamentoCartaFrete() As Integer
        Get
            Return _cdTipoContaAReceberFaturamentoCartaFrete
        End Get
        Set(ByVal value As Integer)
            If _cdTipoContaAReceberFaturamentoCartaFrete <> value Then
                _cdTipoContaAReceberFaturamentoCartaFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_TipoContaAReceberFaturamentoVale, with 0 for DBNull. It is cloned and compared.
    ''' </summary>
    Public Property CdTipoContaAReceberFaturamentoVale() As Integer
        Get
            Return _cdTipoContaAReceberFaturamentoVale
        End Get
        Set(ByVal value As Integer)
            If _cdTipoContaAReceberFaturamentoVale <> value Then
                _cdTipoContaAReceberFaturamentoVale = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_TipoContaAReceberFaturamentoVendaCartao, with 0 for DBNull. It is cloned and
    ''' compared.
    ''' </summary>
    Public Property CdTipoContaAReceberFaturamentoVendaCartao() As Integer
        Get
            Return _cdTipoContaAReceberFaturamentoVendaCartao
        End Get
        Set(ByVal value As Integer)
            If _cdTipoContaAReceberFaturamentoVendaCartao <> value Then
                _cdTipoContaAReceberFaturamentoVendaCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte code read from Cd_TipoLanCCBancariaDeposito. A stored value above 255 makes the load
    ''' throw OverflowException.
    ''' </summary>
    Public Property CdTipoLanCCBancariaDeposito() As Byte
        Get
            Return _cdTipoLanCCBancariaDeposito
        End Get
        Set(ByVal value As Byte)
            If _cdTipoLanCCBancariaDeposito <> value Then
                _cdTipoLanCCBancariaDeposito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Cd_TipoNfFaturamento, with 0 for DBNull. It has the same 0 to 255 limit as
    ''' the other Byte settings.
    ''' </summary>
    Public Property CdTipoNfFaturamento() As Byte
        Get
            Return _cdTipoNfFaturamento
        End Get
        Set(ByVal value As Byte)
            If _cdTipoNfFaturamento <> value Then
                _cdTipoNfFaturamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_TipoRecebimentoChequeTroco, with 0 for DBNull. It is cloned and compared.
    ''' </summary>
    Public Property CdTipoRecebimentoChequeTroco() As Integer
        Get
            Return _cdTipoRecebimentoChequeTroco
        End Get
        Set(ByVal value As Integer)
            If _cdTipoRecebimentoChequeTroco <> value Then
                _cdTipoRecebimentoChequeTroco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_MensagemFatura. DBNull gives String.Empty, and the value is assigned
    ''' without trimming.
    ''' </summary>
    Public Property DsMensagemFatura() As String
        Get
            Return _dsMensagemFatura
        End Get
        Set(ByVal value As String)
            If _dsMensagemFatura <> value Then
                _dsMensagemFatura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_MensagemPDV. It is part of the clone and the comparison.
    ''' </summary>
    Public Property DsMensagemPDV() As String
        Get
            Return _dsMensagemPDV
        End Get
        Set(ByVal value As String)
            If _dsMensagemPDV <> value Then
                _dsMensagemPDV = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_ObservacaoChequeEmitido. DBNull gives String.Empty.
    ''' </summary>
    Public Property DsObservacaoChequeEmitido() As String
        Get
            Return _dsObservacaoChequeEmitido
        End Get
        Set(ByVal value As String)
            If _dsObservacaoChequeEmitido <> value Then
                _dsObservacaoChequeEmitido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_PerfilSped. It is cloned and compared as a plain string.
    ''' </summary>
    Public Property DsPerfilSped() As String
        Get
            Return _dsPerfilSped
        End Get
        Set(ByVal value As String)
            If _dsPerfilSped <> value Then
                _dsPerfilSped = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_ReceitaPadraoCofinsM605. DBNull gives String.Empty.
    ''' </summary>
    Public Property DsReceitaPadraoCofinsM605() As String
        Get
            Return _dsReceitaPadraoCofinsM605
        End Get
        Set(ByVal value As String)
            If _dsReceitaPadraoCofinsM605 <> value Then
                _dsReceitaPadraoCofinsM605 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_ReceitaPadraoPisM205. DBNull gives String.Empty.
    ''' </summary>
    Public Property DsReceitaPadraoPisM205() As String
        Get
            Return _dsReceitaPadraoPisM205
        End Get
        Set(ByVal value As String)
            If _dsReceitaPadraoPisM205 <> value Then
                _dsReceitaPadraoPisM205 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_TextoFinalCF. It is cloned and compared.
    ''' </summary>
    Public Property DsTextoFinalCF() As String
        Get
            Return _dsTextoFinalCF
        End Get
        Set(ByVal value As String)
            If _dsTextoFinalCF <> value Then
                _dsTextoFinalCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_TituloColunaResumoRecebimentosCaixa. DBNull gives String.Empty.
    ''' </summary>
    Public Property DsTituloColunaResumoRecebimentosCaixa() As String
        Get
            Return _dsTituloColunaResumoRecebimentosCaixa
        End Get
        Set(ByVal value As String)
            If _dsTituloColunaResumoRecebimentosCaixa <> value Then
                _dsTituloColunaResumoRecebimentosCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date properties use Date.MinValue, which is VB's Nothing for Date, to mean "not set",
    ''' both after Limpar and when the column is DBNull. Test for that value, not for null.
    ''' </summary>
    Public Property DtInicialContEstoque() As Date
        Get
            Return _dtInicialContEstoque
        End Get
        Set(ByVal value As Date)
            ' Date <> compares the full value including the time of day, so assigning the same day
            ' at a different time records a change.
            If _dtInicialContEstoque <> value Then
                _dtInicialContEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Dt_InicioControleAtivoPassivoEmContaGerencial. It is Date.MinValue when the column
    ''' is null.
    ''' </summary>
    Public Property DtInicioControleAtivoPassivoEmContaGerencial() As Date
        Get
            Return _dtInicioControleAtivoPassivoEmContaGerencial
        End Get
        Set(ByVal value As Date)
            If _dtInicioControleAtivoPassivoEmContaGerencial <> value Then
                _dtInicioControleAtivoPassivoEmContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Dt_UltimaRotinaDiaria. It is Date.MinValue when the column is null.
    ''' </summary>
    Public Property DtUltimaRotinaDiaria() As Date
        Get
            Return _dtUltimaRotinaDiaria
        End Get
        Set(ByVal value As Date)
            If _dtUltimaRotinaDiaria <> value Then
                _dtUltimaRotinaDiaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Dt_UltimoFechamento. It is cloned and compared together with the other dates.
    ''' </summary>
    Public Property DtUltimoFechamento() As Date
        Get
            Return _dtUltimoFechamento
        End Get
        Set(ByVal value As Date)
            If _dtUltimoFechamento <> value Then
                _dtUltimoFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Dt_UltimoFechamentoFiscal. It is Date.MinValue when the column is null.
    ''' </summary>
    Public Property DtUltimoFechamentoFiscal() As Date
        Get
            Return _dtUltimoFechamentoFiscal
        End Get
        Set(ByVal value As Date)
            If _dtUltimoFechamentoFiscal <> value Then
                _dtUltimoFechamentoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Dt_UltimoVerificacaoAbastecimentoRemanescente. It is Date.MinValue when the column
    ''' is null.
    ''' </summary>
    Public Property DtUltimoVerificacaoAbastecimentoRemanescente() As Date
        Get
            Return _dtUltimoVerificacaoAbastecimentoRemanescente
        End Get
        Set(ByVal value As Date)
            If _dtUltimoVerificacaoAbastecimentoRemanescente <> value Then
                _dtUltimoVerificacaoAbastecimentoRemanescente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte flag read from Fl_BloqAutCredito. It is cloned and compared as a number, so 1 and 2
    ''' count as different values.
    ''' </summary>
    Public Property FlBloqAutCredito() As Byte
        Get
            Return _flBloqAutCredito
        End Get
        Set(ByVal value As Byte)
            If _flBloqAutCredito <> value Then
                _flBloqAutCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte flag read from Fl_CanCredito, with 0 for DBNull.
    ''' </summary>
    Public Property FlCanCredito() As Byte
        Get
            Return _flCanCredito
        End Get
        Set(ByVal value As Byte)
            If _flCanCredito <> value Then
                _flCanCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Fl_CarCob1. This property and its two siblings are loaded, cloned and
    ''' compared one by one.
    ''' </summary>
    Public Property FlCarCob1() As Byte
        Get
            Return _flCarCob1
        End Get
        Set(ByVal value As Byte)
            If _flCarCob1 <> value Then
                _flCarCob1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Fl_CarCob2, with 0 for DBNull.
    ''' </summary>
    Public Property FlCarCob2() As Byte
        Get
            Return _flCarCob2
        End Get
        Set(ByVal value As Byte)
            If _flCarCob2 <> value Then
                _flCarCob2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Fl_CarCob3, with 0 for DBNull.
    ''' </summary>
    Public Property FlCarCob3() As Byte
        Get
            Return _flCarCob3
        End Get
        Set(ByVal value As Byte)
            If _flCarCob3 <> value Then
                _flCarCob3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Fl_EmitirNfServicosDeCupom. A non-zero number converts to True, and DBNull
    ''' gives False.
    ''' </summary>
    Public Property FlEmitirNfServicosDeCupom() As Boolean
        Get
            Return _flEmitirNfServicosDeCupom
        End Get
        Set(ByVal value As Boolean)
            If _flEmitirNfServicosDeCupom <> value Then
                _flEmitirNfServicosDeCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Fl_ImpNfFechamento, with False for DBNull.
    ''' </summary>
    Public Property FlImpNfFechamento() As Boolean
        Get
            Return _flImpNfFechamento
        End Get
        Set(ByVal value As Boolean)
            If _flImpNfFechamento <> value Then
                _flImpNfFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte, although the two properties before it are Boolean. DBNull loads as 0.
    ''' </summary>
    Public Property FlProAdmCobranca() As Byte
        Get
            Return _FlProAdmCobranca
        End Get
        Set(ByVal value As Byte)
            If _FlProAdmCobranca <> value Then
                _FlProAdmCobranca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Fl_SempreConsultarCheque, with 0 for DBNull.
    ''' </summary>
    Public Property FlSempreConsultarCheque() As Byte
        Get
            Return _flSempreConsultarCheque
        End Get
        Set(ByVal value As Byte)
            If _flSempreConsultarCheque <> value Then
                _flSempreConsultarCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_AceitarChClienteCreditoADefinir, with False for DBNull. It is cloned
    ''' and compared.
    ''' </summary>
    Public Property IcAceitarChClienteCreditoADefinir() As Boolean
        Get
            Return _icAceitarChClienteCreditoADefinir
        End Get
        Set(ByVal value As Boolean)
            If _icAceitarChClienteCreditoADefinir <> value Then
                _icAceitarChClienteCreditoADefinir = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_AceitarChClienteNaoAutorizado, with False for DBNull.
    ''' </summary>
    Public Property IcAceitarChClienteNaoAutorizado() As Boolean
        Get
            Return _icAceitarChClienteNaoAutorizado
        End Get
        Set(ByVal value As Boolean)
            If _icAceitarChClienteNaoAutorizado <> value Then
                _icAceitarChClienteNaoAutorizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_AceitarChPreClienteNaoCadastrado, with False for DBNull.
    ''' </summary>
    Public Property IcAceitarChPreClienteNaoCadastrado() As Boolean
        Get
            Return _icAceitarChPreClienteNaoCadastrado
        End Get
        Set(ByVal value As Boolean)
            If _icAceitarChPreClienteNaoCadastrado <> value Then
                _icAceitarChPreClienteNaoCadastrado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_AceitarClienteSemCpfOuCnpj, with False for DBNull.
    ''' </summary>
    Public Property IcAceitarClienteSemCpfOuCnpj() As Boolean
        Get
            Return _icAceitarClienteSemCpfOuCnpj
        End Get
        Set(ByVal value As Boolean)
            If _icAceitarClienteSemCpfOuCnpj <> value Then
                _icAceitarClienteSemCpfOuCnpj = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_AceitarEstoqueNegativoNoFechamentoFiscal. It is cloned and compared.
    ''' </summary>
    Public Property IcAceitarEstoqueNegativoNoFechamentoFiscal() As Boolean
        Get
            Return _icAceitarEstoqueNegativoNoFechamentoFiscal
        End Get
        Set(ByVal value As Boolean)
            If _icAceitarEstoqueNegativoNoFechamentoFiscal <> value Then
                _icAceitarEstoqueNegativoNoFechamentoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_AutoConciliarLancamentoCaixaGeralNaInclusao, which is one of the last
    ''' columns _consultar reads.
    ''' </summary>
    Public Property IcAutoConciliarLancamentoCaixaGeralNaInclusao() As Boolean
        Get
            Return _icAutoConciliarLancamentoCaixaGeralNaInclusao
        End Get
        Set(ByVal value As Boolean)
            If _icAutoConciliarLancamentoCaixaGeralNaInclusao <> value Then
                _icAutoConciliarLancamentoCaixaGeralNaInclusao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_AvisarQuandoBaixarAbastAntesAberCaixa, with False for DBNull.
    ''' </summary>
    Public Property IcAvisarQuandoBaixarAbastAntesAberCaixa() As Boolean
        Get
            Return _icAvisarQuandoBaixarAbastAntesAberCaixa
        End Get
        Set(ByVal value As Boolean)
            If _icAvisarQuandoBaixarAbastAntesAberCaixa <> value Then
                _icAvisarQuandoBaixarAbastAntesAberCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer mode read from No_ModoSangriaEmAcertoAbastecimento, with 0 for DBNull. Limpar also
    ''' resets it to 0.
    ''' </summary>
    Public Property NoModoSangriaEmAcertoAbastecimento() As Integer
        Get
            Return _noModoSangriaEmAcertoAbastecimento
        End Get
        Set(ByVal value As Integer)
            If _noModoSangriaEmAcertoAbastecimento <> value Then
                _noModoSangriaEmAcertoAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer mode read from No_ModoEmissaoAutomaticaAbastecimentoPendente, with 0 for DBNull.
    ''' </summary>
    Public Property NoModoEmissaoAutomaticaAbastecimentoPendente() As Integer
        Get
            Return _noModoEmissaoAutomaticaAbastecimentoPendente
        End Get
        Set(ByVal value As Integer)
            If _noModoEmissaoAutomaticaAbastecimentoPendente <> value Then
                _noModoEmissaoAutomaticaAbastecimentoPendente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_BaixarAbastecimentosPafEcf, with False for DBNull.
    ''' </summary>
    Public Property IcBaixarAbastecimentosPafEcf() As Boolean
        Get
            Return _icBaixarAbastecimentosPafEcf
        End Get
        Set(ByVal value As Boolean)
            If _icBaixarAbastecimentosPafEcf <> value Then
                _icBaixarAbastecimentosPafEcf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_BloquearVendaQuandoEstoqueForNegativo. It is cloned and compared.
    ''' </summary>
    Public Property IcBloquearVendaQuandoEstoqueForNegativo() As Boolean
        Get
            Return _icBloquearVendaQuandoEstoqueForNegativo
        End Get
        Set(ByVal value As Boolean)
            If _icBloquearVendaQuandoEstoqueForNegativo <> value Then
                _icBloquearVendaQuandoEstoqueForNegativo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_BucarClienteQuandoInformarPlaca, with the name used as it stands in the
    ''' column.
    ''' </summary>
    Public Property IcBucarClienteQuandoInformarPlaca() As Boolean
        Get
            Return _icBucarClienteQuandoInformarPlaca
        End Get
        Set(ByVal value As Boolean)
            If _icBucarClienteQuandoInformarPlaca <> value Then
                _icBucarClienteQuandoInformarPlaca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer, not Boolean. A stored 2 stays 2 and differs from a stored 1 in the comparison, and
    ''' DBNull loads as 0.
    ''' </summary>
    Public Property IcConcederBrindeSomente1VezParaVeiculoNoDia() As Integer
        Get
            Return _icConcederBrindeSomente1VezParaVeiculoNoDia
        End Get
        Set(ByVal value As Integer)
            If _icConcederBrindeSomente1VezParaVeiculoNoDia <> value Then
                _icConcederBrindeSomente1VezParaVeiculoNoDia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ConfirmarAntesEmitirSegundaViaCupom, with False for DBNull.
    ''' </summary>
    Public Property IcConfirmarAntesEmitirSegundaViaCupom() As Boolean
        Get
            Return _icConfirmarAntesEmitirSegundaViaCupom
        End Get
        Set(ByVal value As Boolean)
            If _icConfirmarAntesEmitirSegundaViaCupom <> value Then
                _icConfirmarAntesEmitirSegundaViaCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ConfirmarDiferencaGtEcfEmCupons, with False for DBNull.
    ''' </summary>
    Public Property IcConfirmarDiferencaGtEcfEmCupons() As Boolean
        Get
            Return _icConfirmarDiferencaGtEcfEmCupons
        End Get
        Set(ByVal value As Boolean)
            If _icConfirmarDiferencaGtEcfEmCupons <> value Then
                _icConfirmarDiferencaGtEcfEmCupons = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ControlarAtivoPassivoEmContaGerencial. It is compared together with its
    ''' start date, DtInicioControleAtivoPassivoEmContaGerencial.
    ''' </summary>
    Public Property IcControlarAtivoPassivoEmContaGerencial() As Boolean
        Get
            Return _icControlarAtivoPassivoEmContaGerencial
        End Get
        Set(ByVal value As Boolean)
            If _icControlarAtivoPassivoEmContaGerencial <> value Then
                _icControlarAtivoPassivoEmContaGerencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_DetalharRecebimentosFechamentoCaixa, with False for DBNull.
    ''' </summary>
    Public Property IcDetalharRecebimentosFechamentoCaixa() As Boolean
        Get
            Return _icDetalharRecebimentosFechamentoCaixa
        End Get
        Set(ByVal value As Boolean)
            If _icDetalharRecebimentosFechamentoCaixa <> value Then
                _icDetalharRecebimentosFechamentoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_EmitirNotaFiscalComValorLiquido, with False for DBNull.
    ''' </summary>
    Public Property IcEmitirNotaFiscalComValorLiquido() As Boolean
        Get
            Return _icEmitirNotaFiscalComValorLiquido
        End Get
        Set(ByVal value As Boolean)
            If _icEmitirNotaFiscalComValorLiquido <> value Then
                _icEmitirNotaFiscalComValorLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_EmpresaPagaComissao. It is cloned and compared next to
    ''' TxComissaoPadrao.
    ''' </summary>
    Public Property IcEmpresaPagaComissao() As Boolean
        Get
            Return _icEmpresaPagaComissao
        End Get
        Set(ByVal value As Boolean)
            If _icEmpresaPagaComissao <> value Then
                _icEmpresaPagaComissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExigidoPAFECF, with False for DBNull.
    ''' </summary>
    Public Property IcExigidoPAFECF() As Boolean
        Get
            Return _icExigidoPAFECF
        End Get
        Set(ByVal value As Boolean)
            If _icExigidoPAFECF <> value Then
                _icExigidoPAFECF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer rule read from No_RegraEmissaoVendaCaixa. The values it takes are listed beside its
    ''' field.
    ''' </summary>
    Public Property NoRegraEmissaoVendaCaixa() As Integer
        Get
            Return _NoRegraEmissaoVendaCaixa
        End Get
        Set(ByVal value As Integer)
            If _NoRegraEmissaoVendaCaixa <> value Then
                _NoRegraEmissaoVendaCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExigirDigitacaoContasAPagarNotaEntrada, with False for DBNull.
    ''' </summary>
    Public Property IcExigirDigitacaoContasAPagarNotaEntrada() As Boolean
        Get
            Return _icExigirDigitacaoContasAPagarNotaEntrada
        End Get
        Set(ByVal value As Boolean)
            If _icExigirDigitacaoContasAPagarNotaEntrada <> value Then
                _icExigirDigitacaoContasAPagarNotaEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExigirDigitacaoContrapartidaDespesa, with False for DBNull.
    ''' </summary>
    Public Property IcExigirDigitacaoContrapartidaDespesa() As Boolean
        Get
            Return _icExigirDigitacaoContrapartidaDespesa
        End Get
        Set(ByVal value As Boolean)
            If _icExigirDigitacaoContrapartidaDespesa <> value Then
                _icExigirDigitacaoContrapartidaDespesa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExigirHodometroNaVenda, with False for DBNull.
    ''' </summary>
    Public Property IcExigirHodometroNaVenda() As Boolean
        Get
            Return _icExigirHodometroNaVenda
        End Get
        Set(ByVal value As Boolean)
            If _icExigirHodometroNaVenda <> value Then
                _icExigirHodometroNaVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExigirInclusaoDeDespesaCompraConsumo, with False for DBNull.
    ''' </summary>
    Public Property IcExigirInclusaoDeDespesaCompraConsumo() As Boolean
        Get
            Return _icExigirInclusaoDeDespesaCompraConsumo
        End Get
        Set(ByVal value As Boolean)
            If _icExigirInclusaoDeDespesaCompraConsumo <> value Then
                _icExigirInclusaoDeDespesaCompraConsumo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExportaNotaConsumoPisCofins, with False for DBNull.
    ''' </summary>
    Public Property IcExportaNotaConsumoPisCofins() As Boolean
        Get
            Return _icExportaNotaConsumoPisCofins
        End Get
        Set(ByVal value As Boolean)
            If _icExportaNotaConsumoPisCofins <> value Then
                _icExportaNotaConsumoPisCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExportarItemNfeModelo55DeFaturamentoParaSped, with False for DBNull.
    ''' </summary>
    Public Property IcExportarItemNfeModelo55DeFaturamentoParaSped() As Boolean
        Get
            Return _icExportarItemNfeModelo55DeFaturamentoParaSped
        End Get
        Set(ByVal value As Boolean)
            If _icExportarItemNfeModelo55DeFaturamentoParaSped <> value Then
                _icExportarItemNfeModelo55DeFaturamentoParaSped = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_FazerSangriaDeDinheiroPorLancamento, with False for DBNull.
    ''' </summary>
    Public Property IcFazerSangriaDeDinheiroPorLancamento() As Boolean
        Get
            Return _icFazerSangriaDeDinheiroPorLancamento
        End Get
        Set(ByVal value As Boolean)
            If _icFazerSangriaDeDinheiroPorLancamento <> value Then
                _icFazerSangriaDeDinheiroPorLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_FecharCaixaAposReducaoZ, which is loaded after the Decimal values.
    ''' Columns are read by name, so that position has no effect.
    ''' </summary>
    Public Property IcFecharCaixaAposReducaoZ() As Boolean
        Get
            Return _icFecharCaixaAposReducaoZ
        End Get
        Set(ByVal value As Boolean)
            If _icFecharCaixaAposReducaoZ <> value Then
                _icFecharCaixaAposReducaoZ = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ForcarEanProdutoQuandoCadastrado, with False for DBNull.
    ''' </summary>
    Public Property IcForcarEanProdutoQuandoCadastrado() As Boolean
        Get
            Return _icForcarEanProdutoQuandoCadastrado
        End Get
        Set(ByVal value As Boolean)
            If _icForcarEanProdutoQuandoCadastrado <> value Then
                _icForcarEanProdutoQuandoCadastrado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ImprimirCFComPrecoLiquido, with False for DBNull.
    ''' </summary>
    Public Property IcImprimirCFComPrecoLiquido() As Boolean
        Get
            Return _icImprimirCFComPrecoLiquido
        End Get
        Set(ByVal value As Boolean)
            If _icImprimirCFComPrecoLiquido <> value Then
                _icImprimirCFComPrecoLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_IncluirSTNoRegistro54DoSintegra, with False for DBNull.
    ''' </summary>
    Public Property IcIncluirSTNoRegistro54DoSintegra() As Boolean
        Get
            Return _icIncluirSTNoRegistro54DoSintegra
        End Get
        Set(ByVal value As Boolean)
            If _icIncluirSTNoRegistro54DoSintegra <> value Then
                _icIncluirSTNoRegistro54DoSintegra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_LancarInadiplenciaPerdidaNoFechamentoDiario, with False for DBNull.
    ''' </summary>
    Public Property IcLancarInadiplenciaPerdidaNoFechamentoDiario() As Boolean
        Get
            Return _icLancarInadiplenciaPerdidaNoFechamentoDiario
        End Get
        Set(ByVal value As Boolean)
            If _icLancarInadiplenciaPerdidaNoFechamentoDiario <> value Then
                _icLancarInadiplenciaPerdidaNoFechamentoDiario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro, with False for DBNull.
    ''' </summary>
    Public Property IcMostrarAbastecimentoPendenteMaisRecentePrimeiro() As Boolean
        Get
            Return _icMostrarAbastecimentoPendenteMaisRecentePrimeiro
        End Get
        Set(ByVal value As Boolean)
            If _icMostrarAbastecimentoPendenteMaisRecentePrimeiro <> value Then
                _icMostrarAbastecimentoPendenteMaisRecentePrimeiro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_MostrarOpcaoLiberacaoBicoNoPDV, with False for DBNull.
    ''' </summary>
    Public Property IcMostrarOpcaoLiberacaoBicoNoPDV() As Boolean
        Get
            Return _icMostrarOpcaoLiberacaoBicoNoPDV
        End Get
        Set(ByVal value As Boolean)
            If _icMostrarOpcaoLiberacaoBicoNoPDV <> value Then
                _icMostrarOpcaoLiberacaoBicoNoPDV = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_MostrarVencimentoImpressaoCF, with False for DBNull.
    ''' </summary>
    Public Property IcMostrarVencimentoImpressaoCF() As Boolean
        Get
            Return _icMostrarVencimentoImpressaoCF
        End Get
        Set(ByVal value As Boolean)
            If _icMostrarVencimentoImpressaoCF <> value Then
                _icMostrarVencimentoImpressaoCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno, with False for DBNull.
    ''' </summary>
    Public Property IcObrigatorioAssumirTodosBicosNaTrocaDeTurno() As Boolean
        Get
            Return _icObrigatorioAssumirTodosBicosNaTrocaDeTurno
        End Get
        Set(ByVal value As Boolean)
            If _icObrigatorioAssumirTodosBicosNaTrocaDeTurno <> value Then
                _icObrigatorioAssumirTodosBicosNaTrocaDeTurno = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitidoAjustarRecebimentoPorValor, with False for DBNull.
    ''' </summary>
    Public Property IcPermitidoAjustarRecebimentoPorValor() As Boolean
        Get
            Return _icPermitidoAjustarRecebimentoPorValor
        End Get
        Set(ByVal value As Boolean)
            If _icPermitidoAjustarRecebimentoPorValor <> value Then
                _icPermitidoAjustarRecebimentoPorValor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirAjusteEstoquePorInventario, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirAjusteEstoquePorInventario() As Boolean
        Get
            Return _icPermitirAjusteEstoquePorInventario
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirAjusteEstoquePorInventario <> value Then
                _icPermitirAjusteEstoquePorInventario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirDataFuturaCaixaGeral, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirDataFuturaCaixaGeral() As Boolean
        Get
            Return _icPermitirDataFuturaCaixaGeral
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirDataFuturaCaixaGeral <> value Then
                _icPermitirDataFuturaCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirDescontoCF. It is compared separately from
    ''' IcPermitirDescontoItemCF.
    ''' </summary>
    Public Property IcPermitirDescontoCF() As Boolean
        Get
            Return _icPermitirDescontoCF
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirDescontoCF <> value Then
                _icPermitirDescontoCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirDescontoItemCF, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirDescontoItemCF() As Boolean
        Get
            Return _icPermitirDescontoItemCF
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirDescontoItemCF <> value Then
                _icPermitirDescontoItemCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirGerarSintegraSemFechamentoDiario, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirGerarSintegraSemFechamentoDiario() As Boolean
        Get
            Return _icPermitirGerarSintegraSemFechamentoDiario
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirGerarSintegraSemFechamentoDiario <> value Then
                _icPermitirGerarSintegraSemFechamentoDiario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirLancamentoContaAPagarSemContrapartida, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirLancamentoContaAPagarSemContrapartida() As Boolean
        Get
            Return _icPermitirLancamentoContaAPagarSemContrapartida
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirLancamentoContaAPagarSemContrapartida <> value Then
                _icPermitirLancamentoContaAPagarSemContrapartida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirLancamentoManualCaixaGeral, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirLancamentoManualCaixaGeral() As Boolean
        Get
            Return _icPermitirLancamentoManualCaixaGeral
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirLancamentoManualCaixaGeral <> value Then
                _icPermitirLancamentoManualCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirLancamentoManualContaBanco, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirLancamentoManualContaBanco() As Boolean
        Get
            Return _icPermitirLancamentoManualContaBanco
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirLancamentoManualContaBanco <> value Then
                _icPermitirLancamentoManualContaBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirSelecionarMuitosAbastecimentoNaBaixa() As Boolean
        Get
            Return _icPermitirSelecionarMuitosAbastecimentoNaBaixa
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirSelecionarMuitosAbastecimentoNaBaixa <> value Then
                _icPermitirSelecionarMuitosAbastecimentoNaBaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirTransferenciaAbastecimento, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirTransferenciaAbastecimento() As Boolean
        Get
            Return _icPermitirTransferenciaAbastecimento
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirTransferenciaAbastecimento <> value Then
                _icPermitirTransferenciaAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom, with False for DBNull.
    ''' </summary>
    Public Property IcPorPadraoSelecionarEmissaoAutomaticaDeCupom() As Boolean
        Get
            Return _icPorPadraoSelecionarEmissaoAutomaticaDeCupom
        End Get
        Set(ByVal value As Boolean)
            If _icPorPadraoSelecionarEmissaoAutomaticaDeCupom <> value Then
                _icPorPadraoSelecionarEmissaoAutomaticaDeCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored in Ic_Sincronizado and handled like any other setting. Setting it does not change
    ''' whether _validar runs; only IcSincronizando does that.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_UtilizaCartaoIdentificarCliente, with False for DBNull.
    ''' </summary>
    Public Property IcUtilizaCartaoIdentificarCliente() As Boolean
        Get
            Return _icUtilizaCartaoIdentificarCliente
        End Get
        Set(ByVal value As Boolean)
            If _icUtilizaCartaoIdentificarCliente <> value Then
                _icUtilizaCartaoIdentificarCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_UtilizaColetaDeSangria, with False for DBNull.
    ''' </summary>
    Public Property IcUtilizaColetaDeSangria() As Boolean
        Get
            Return _icUtilizaColetaDeSangria
        End Get
        Set(ByVal value As Boolean)
            If _icUtilizaColetaDeSangria <> value Then
                _icUtilizaColetaDeSangria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_UtilizaTransferenciaEmbalagem. It is compared next to
    ''' QtMaximaTransfEmbalagem.
    ''' </summary>
    Public Property IcUtilizaTransferenciaEmbalagem() As Boolean
        Get
            Return _icUtilizaTransferenciaEmbalagem
        End Get
        Set(ByVal value As Boolean)
            If _icUtilizaTransferenciaEmbalagem <> value Then
                _icUtilizaTransferenciaEmbalagem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_VerificarCheckSumNoFechamento. It is a stored setting and has no part
    ''' in _validar's checksum test.
    ''' </summary>
    Public Property IcVerificarCheckSumNoFechamento() As Boolean
        Get
            Return _icVerificarCheckSumNoFechamento
        End Get
        Set(ByVal value As Boolean)
            If _icVerificarCheckSumNoFechamento <> value Then
                _icVerificarCheckSumNoFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitirConciliacaoSeDiaFechado() As Boolean
        Get
            Return _icPermitirConciliacaoSeDiaFechado
        End Get
        Set(ByVal value As Boolean)
            If _icPermitirConciliacaoSeDiaFechado <> value Then
                _icPermitirConciliacaoSeDiaFechado = value
                _icFoiAtualizado = True
            End If
            _icPermitirConciliacaoSeDiaFechado = value
        End Set
    End Property

    ''' <summary>
    ''' Text read from Nm_MensagemBoleta, with String.Empty for DBNull.
    ''' </summary>
    Public Property NmMensagemBoleta() As String
        Get
            Return _nmMensagemBoleta
        End Get
        Set(ByVal value As String)
            If _nmMensagemBoleta <> value Then
                _nmMensagemBoleta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_ChecksumPAF. It is compared as a setting, and it is unrelated to the
    ''' NoCheckSum stamp.
    ''' </summary>
    Public Property NoChecksumPAF() As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal value As Integer)
            If _noChecksumPAF <> value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_MetodoApropriacaoCreditoPisCofins, with 0 for DBNull.
    ''' </summary>
    Public Property NoMetodoApropriacaoCreditoPisCofins() As Integer
        Get
            Return _noMetodoApropriacaoCreditoPisCofins
        End Get
        Set(ByVal value As Integer)
            If _noMetodoApropriacaoCreditoPisCofins <> value Then
                _noMetodoApropriacaoCreditoPisCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer mode read from No_ModoControleVendaCartao. DBNull gives 0, the first value in the
    ''' note beside its field.
    ''' </summary>
    Public Property NoModoControleVendaCartao() As Integer
        Get
            Return _noModoControleVendaCartao
        End Get
        Set(ByVal value As Integer)
            If _noModoControleVendaCartao <> value Then
                _noModoControleVendaCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_OpcaoGeracaoMFeMFDNaAberturaDoMes, with 0 for DBNull.
    ''' </summary>
    Public Property NoOpcaoGeracaoMFeMFDNaAberturaDoMes() As Integer
        Get
            Return _noOpcaoGeracaoMFeMFDNaAberturaDoMes
        End Get
        Set(ByVal value As Integer)
            If _noOpcaoGeracaoMFeMFDNaAberturaDoMes <> value Then
                _noOpcaoGeracaoMFeMFDNaAberturaDoMes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_RegimeEscrituracao. DBNull gives 0, the first value in the note beside
    ''' its field.
    ''' </summary>
    Public Property NoRegimeEscrituracao() As Integer
        Get
            Return _noRegimeEscrituracao
        End Get
        Set(ByVal value As Integer)
            If _noRegimeEscrituracao <> value Then
                _noRegimeEscrituracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_TipoDescontoPadraoCF, with 0 for DBNull.
    ''' </summary>
    Public Property NoTipoDescontoPadraoCF() As Integer
        Get
            Return _noTipoDescontoPadraoCF
        End Get
        Set(ByVal value As Integer)
            If _noTipoDescontoPadraoCF <> value Then
                _noTipoDescontoPadraoCF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_TipoImpressaoBoleta, with 0 for DBNull.
    ''' </summary>
    Public Property NoTipoImpressaoBoleta() As Integer
        Get
            Return _noTipoImpressaoBoleta
        End Get
        Set(ByVal value As Integer)
            If _noTipoImpressaoBoleta <> value Then
                _noTipoImpressaoBoleta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_TipoRegistroICMS, with 0 for DBNull.
    ''' </summary>
    Public Property NoTipoRegistroICMS() As Integer
        Get
            Return _noTipoRegistroICMS
        End Get
        Set(ByVal value As Integer)
            If _noTipoRegistroICMS <> value Then
                _noTipoRegistroICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_TipoRelatorioAnaliticoDoCaixa, with 0 for DBNull.
    ''' </summary>
    Public Property NoTipoRelatorioAnaliticoDoCaixa() As Integer
        Get
            Return _noTipoRelatorioAnaliticoDoCaixa
        End Get
        Set(ByVal value As Integer)
            If _noTipoRelatorioAnaliticoDoCaixa <> value Then
                _noTipoRelatorioAnaliticoDoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_TipoSpedPisCofins, with 0 for DBNull.
    ''' </summary>
    Public Property NoTipoSpedPisCofins() As Integer
        Get
            Return _noTipoSpedPisCofins
        End Get
        Set(ByVal value As Integer)
            If _noTipoSpedPisCofins <> value Then
                _noTipoSpedPisCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_TipoTelaInicialDeVendas, with 0 for DBNull.
    ''' </summary>
    Public Property NoTipoTelaInicialDeVendas() As Integer
        Get
            Return _noTipoTelaInicialDeVendas
        End Get
        Set(ByVal value As Integer)
            If _noTipoTelaInicialDeVendas <> value Then
                _noTipoTelaInicialDeVendas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_TipoTributacaoFederal, with 0 for DBNull.
    ''' </summary>
    Public Property NoTipoTributacaoFederal() As Integer
        Get
            Return _noTipoTributacaoFederal
        End Get
        Set(ByVal value As Integer)
            If _noTipoTributacaoFederal <> value Then
                _noTipoTributacaoFederal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from No_UltimoNsuDeNfe. _obterUltimoNSUNfe reloads the row and returns this
    ''' property.
    ''' </summary>
    Public Property NoUltimoNsuDeNfe() As Integer
        Get
            Return _noUltimoNsuDeNfe
        End Get
        Set(ByVal value As Integer)
            If _noUltimoNsuDeNfe <> value Then
                _noUltimoNsuDeNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_BloqAutCredito. It has the 0 to 255 limit.
    ''' </summary>
    Public Property QtBloqAutCredito() As Byte
        Get
            Return _qtBloqAutCredito
        End Get
        Set(ByVal value As Byte)
            If _qtBloqAutCredito <> value Then
                _qtBloqAutCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_CanCredito. It has the 0 to 255 limit.
    ''' </summary>
    Public Property QtCanCredito() As Byte
        Get
            Return _qtCanCredito
        End Get
        Set(ByVal value As Byte)
            If _qtCanCredito <> value Then
                _qtCanCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_CaracterPesoBalanca, with 0 for DBNull.
    ''' </summary>
    Public Property QtCaracterPesoBalanca() As Integer
        Get
            Return _qtCaracterPesoBalanca
        End Get
        Set(ByVal value As Integer)
            If _qtCaracterPesoBalanca <> value Then
                _qtCaracterPesoBalanca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_CaractersCodigoProdutoBalanca, with 0 for DBNull.
    ''' </summary>
    Public Property QtCaractersCodigoProdutoBalanca() As Integer
        Get
            Return _qtCaractersCodigoProdutoBalanca
        End Get
        Set(ByVal value As Integer)
            If _qtCaractersCodigoProdutoBalanca <> value Then
                _qtCaractersCodigoProdutoBalanca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_CaracterValorTotalBalanca, with 0 for DBNull.
    ''' </summary>
    Public Property QtCaracterValorTotalBalanca() As Integer
        Get
            Return _qtCaracterValorTotalBalanca
        End Get
        Set(ByVal value As Integer)
            If _qtCaracterValorTotalBalanca <> value Then
                _qtCaracterValorTotalBalanca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_CarCob1. It has the same limit as its two siblings.
    ''' </summary>
    Public Property QtCarCob1() As Byte
        Get
            Return _qtCarCob1
        End Get
        Set(ByVal value As Byte)
            If _qtCarCob1 <> value Then
                _qtCarCob1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_CarCob2, with 0 for DBNull.
    ''' </summary>
    Public Property QtCarCob2() As Byte
        Get
            Return _qtCarCob2
        End Get
        Set(ByVal value As Byte)
            If _qtCarCob2 <> value Then
                _qtCarCob2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_CarCob3, with 0 for DBNull.
    ''' </summary>
    Public Property QtCarCob3() As Byte
        Get
            Return _qtCarCob3
        End Get
        Set(ByVal value As Byte)
            If _qtCarCob3 <> value Then
                _qtCarCob3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_DiasAtrasoPermitirLibCredito, so it can hold at most 255.
    ''' </summary>
    Public Property QtDiasAtrasoPermitirLibCredito() As Byte
        Get
            Return _qtDiasAtrasoPermitirLibCredito
        End Get
        Set(ByVal value As Byte)
            If _qtDiasAtrasoPermitirLibCredito <> value Then
                _qtDiasAtrasoPermitirLibCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_DiasCompensacaoChequeLimiteCredito, with 0 for DBNull.
    ''' </summary>
    Public Property QtDiasCompensacaoChequeLimiteCredito() As Integer
        Get
            Return _qtDiasCompensacaoChequeLimiteCredito
        End Get
        Set(ByVal value As Integer)
            If _qtDiasCompensacaoChequeLimiteCredito <> value Then
                _qtDiasCompensacaoChequeLimiteCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_DiasConCobIns, with 0 for DBNull.
    ''' </summary>
    Public Property QtDiasConCobIns() As Integer
        Get
            Return _qtDiasConCobIns
        End Get
        Set(ByVal value As Integer)
            If _qtDiasConCobIns <> value Then
                _qtDiasConCobIns = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_DiasPermitidoAbrirCaixaAntigo, with 0 for DBNull.
    ''' </summary>
    Public Property QtDiasPermitidoAbrirCaixaAntigo() As Integer
        Get
            Return _qtDiasPermitidoAbrirCaixaAntigo
        End Get
        Set(ByVal value As Integer)
            If _qtDiasPermitidoAbrirCaixaAntigo <> value Then
                _qtDiasPermitidoAbrirCaixaAntigo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_DiasPermitirMovimentoAposUltimoFechamento, with 0 for DBNull.
    ''' </summary>
    Public Property QtDiasPermitirMovimentoAposUltimoFechamento() As Integer
        Get
            Return _qtDiasPermitirMovimentoAposUltimoFechamento
        End Get
        Set(ByVal value As Integer)
            If _qtDiasPermitirMovimentoAposUltimoFechamento <> value Then
                _qtDiasPermitirMovimentoAposUltimoFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_DiasSemCobrarJuros, so a stored count above 255 stops the load.
    ''' </summary>
    Public Property QtDiasSemCobrarJuros() As Byte
        Get
            Return _qtDiasSemCobrarJuros
        End Get
        Set(ByVal value As Byte)
            If _qtDiasSemCobrarJuros <> value Then
                _qtDiasSemCobrarJuros = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_MaximaMostrarAbastecimentosPendentes, with 0 for DBNull.
    ''' </summary>
    Public Property QtMaximaMostrarAbastecimentosPendentes() As Integer
        Get
            Return _qtMaximaMostrarAbastecimentosPendentes
        End Get
        Set(ByVal value As Integer)
            If _qtMaximaMostrarAbastecimentosPendentes <> value Then
                _qtMaximaMostrarAbastecimentosPendentes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_MaximaTransfEmbalagem, with 0 for DBNull.
    ''' </summary>
    Public Property QtMaximaTransfEmbalagem() As Integer
        Get
            Return _qtMaximaTransfEmbalagem
        End Get
        Set(ByVal value As Integer)
            If _qtMaximaTransfEmbalagem <> value Then
                _qtMaximaTransfEmbalagem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_MaximoAbastecimentoPorCupom, with 0 for DBNull.
    ''' </summary>
    Public Property QtMaximoAbastecimentoPorCupom() As Integer
        Get
            Return _qtMaximoAbastecimentoPorCupom
        End Get
        Set(ByVal value As Integer)
            If _qtMaximoAbastecimentoPorCupom <> value Then
                _qtMaximoAbastecimentoPorCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte read from Qt_ProAdmCobranca, with 0 for DBNull.
    ''' </summary>
    Public Property QtProAdmCobranca() As Byte
        Get
            Return _qtProAdmCobranca
        End Get
        Set(ByVal value As Byte)
            If _qtProAdmCobranca <> value Then
                _qtProAdmCobranca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica, with 0 for DBNull.
    ''' </summary>
    Public Property QtSegundosBaixarAbastecimentoSemBaixaAutomatica() As Integer
        Get
            Return _qtSegundosBaixarAbastecimentoSemBaixaAutomatica
        End Get
        Set(ByVal value As Integer)
            If _qtSegundosBaixarAbastecimentoSemBaixaAutomatica <> value Then
                _qtSegundosBaixarAbastecimentoSemBaixaAutomatica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_Cofins. It is compared by value, so 7.6 and 7.60 count as equal.
    ''' </summary>
    Public Property TxCofins() As Decimal
        Get
            Return _txCofins
        End Get
        Set(ByVal value As Decimal)
            If _txCofins <> value Then
                _txCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_ComissaoPadrao, with 0 for DBNull.
    ''' </summary>
    Public Property TxComissaoPadrao() As Decimal
        Get
            Return _txComissaoPadrao
        End Get
        Set(ByVal value As Decimal)
            If _txComissaoPadrao <> value Then
                _txComissaoPadrao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_Iss, with 0 for DBNull.
    ''' </summary>
    Public Property TxIss() As Decimal
        Get
            Return _txIss
        End Get
        Set(ByVal value As Decimal)
            If _txIss <> value Then
                _txIss = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_MargemTransferenciaEmbalagemMaxima. Nothing here checks it against the
    ''' minimum.
    ''' </summary>
    Public Property TxMargemTransferenciaEmbalagemMaxima() As Decimal
        Get
            Return _txMargemTransferenciaEmbalagemMaxima
        End Get
        Set(ByVal value As Decimal)
            If _txMargemTransferenciaEmbalagemMaxima <> value Then
                _txMargemTransferenciaEmbalagemMaxima = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_MargemTransferenciaEmbalagemMinima, with 0 for DBNull.
    ''' </summary>
    Public Property TxMargemTransferenciaEmbalagemMinima() As Decimal
        Get
            Return _txMargemTransferenciaEmbalagemMinima
        End Get
        Set(ByVal value As Decimal)
            If _txMargemTransferenciaEmbalagemMinima <> value Then
                _txMargemTransferenciaEmbalagemMinima = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_MaxPerdaSobra, with 0 for DBNull.
    ''' </summary>
    Public Property TxMaxPerdaSobra() As Decimal
        Get
            Return _txMaxPerdaSobra
        End Get
        Set(ByVal value As Decimal)
            If _txMaxPerdaSobra <> value Then
                _txMaxPerdaSobra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_Mora. It is the first property that _objetoEIgual checks.
    ''' </summary>
    Public Property TxMora() As Decimal
        Get
            Return _txMora
        End Get
        Set(ByVal value As Decimal)
            If _txMora <> value Then
                _txMora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Tx_Pis, with 0 for DBNull.
    ''' </summary>
    Public Property TxPis() As Decimal
        Get
            Return _txPis
        End Get
        Set(ByVal value As Decimal)
            If _txPis <> value Then
                _txPis = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Vl_ChequeMaior, with 0 for DBNull.
    ''' </summary>
    Public Property VlChequeMaior() As Decimal
        Get
            Return _vlChequeMaior
        End Get
        Set(ByVal value As Decimal)
            If _vlChequeMaior <> value Then
                _vlChequeMaior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta, with 0 for DBNull.
    ''' </summary>
    Public Property VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta() As Decimal
        Get
            Return _vlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta
        End Get
        Set(ByVal value As Decimal)
            If _vlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta <> value Then
                _vlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Vl_DespesaBoleta, with 0 for DBNull.
    ''' </summary>
    Public Property VlDespesaBoleta() As Decimal
        Get
            Return _vlDespesaBoleta
        End Get
        Set(ByVal value As Decimal)
            If _vlDespesaBoleta <> value Then
                _vlDespesaBoleta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal read from Vl_PadraoLimiteCreditoCliente, with 0 for DBNull.
    ''' </summary>
    Public Property VlPadraoLimiteCreditoCliente() As Decimal
        Get
            Return _vlPadraoLimiteCreditoCliente
        End Get
        Set(ByVal value As Decimal)
            If _vlPadraoLimiteCreditoCliente <> value Then
                _vlPadraoLimiteCreditoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PerguntarEmitirReducaoZNoFechamentoCaixa, with False for DBNull.
    ''' </summary>
    Public Property IcPerguntarEmitirReducaoZNoFechamentoCaixa() As Boolean
        Get
            Return _icPerguntarEmitirReducaoZNoFechamentoCaixa
        End Get
        Set(value As Boolean)
            If _icPerguntarEmitirReducaoZNoFechamentoCaixa <> value Then
                _icPerguntarEmitirReducaoZNoFechamentoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_UtilizaFluxoDeCaixa, with False for DBNull.
    ''' </summary>
    Public Property IcUtilizaFluxoDeCaixa() As Boolean
        Get
            Return _icUtilizaFluxoDeCaixa
        End Get
        Set(value As Boolean)
            If _icUtilizaFluxoDeCaixa <> value Then
                _icUtilizaFluxoDeCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ValidarFechamentoCartaoComCaixasNoFechamento, with False for DBNull.
    ''' </summary>
    Public Property IcValidarFechamentoCartaoComCaixasNoFechamento() As Boolean
        Get
            Return _icValidarFechamentoCartaoComCaixasNoFechamento
        End Get
        Set(value As Boolean)
            If _icValidarFechamentoCartaoComCaixasNoFechamento <> value Then
                _icValidarFechamentoCartaoComCaixasNoFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer mode read from No_ModoMostrarPendenciaNoAcertoAbastecimento, with 0 for DBNull.
    ''' </summary>
    Public Property NoModoMostrarPendenciaNoAcertoAbastecimento() As Integer
        Get
            Return _noModoMostrarPendenciaNoAcertoAbastecimento
        End Get
        Set(value As Integer)
            If _noModoMostrarPendenciaNoAcertoAbastecimento <> value Then
                _noModoMostrarPendenciaNoAcertoAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_RNTRC. Limpar sets it to String.Empty.
    ''' </summary>
    Public Property DsRNTRC() As String
        Get
            Return _dsRNTRC
        End Get
        Set(value As String)
            If _dsRNTRC <> value Then
                _dsRNTRC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirAlterarNotaFaturamento, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirAlterarNotaFaturamento() As Boolean
        Get
            Return _icPermitirAlterarNotaFaturamento
        End Get
        Set(value As Boolean)
            If _icPermitirAlterarNotaFaturamento <> value Then
                _icPermitirAlterarNotaFaturamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirSomenteCaixaSequencial1, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirSomenteCaixaSequencial1() As Boolean
        Get
            Return _icPermitirSomenteCaixaSequencial1
        End Get
        Set(value As Boolean)
            If _icPermitirSomenteCaixaSequencial1 <> value Then
                _icPermitirSomenteCaixaSequencial1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExportarNotaDeEntradaSemCredito, with False for DBNull.
    ''' </summary>
    Public Property IcExportarNotaDeEntradaSemCredito() As Boolean
        Get
            Return _icExportarNotaDeEntradaSemCredito
        End Get
        Set(value As Boolean)
            If _icExportarNotaDeEntradaSemCredito <> value Then
                _icExportarNotaDeEntradaSemCredito = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirCupomAcertadoParaClienteBloqueado. It is cloned and compared.
    ''' </summary>
    Public Property IcPermitirCupomAcertadoParaClienteBloqueado() As Boolean
        Get
            Return _icPermitirCupomAcertadoParaClienteBloqueado
        End Get
        Set(value As Boolean)
            If _icPermitirCupomAcertadoParaClienteBloqueado <> value Then
                _icPermitirCupomAcertadoParaClienteBloqueado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text read from Ds_SerieCertificadoNfe, with String.Empty for DBNull.
    ''' </summary>
    Public Property DsSerieCertificadoNfe As String
        Get
            Return _dsSerieCertificadoNfe
        End Get
        Set(value As String)
            If _dsSerieCertificadoNfe <> value Then
                _dsSerieCertificadoNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean despite the Fl prefix. It is read from Fl_ControlarLimiteCreditoVendaCheque with
    ''' False for DBNull.
    ''' </summary>
    Public Property FlControlarLimiteCreditoVendaCheque As Boolean
        Get
            Return _FlControlarLimiteCreditoVendaCheque
        End Get
        Set(value As Boolean)
            If _FlControlarLimiteCreditoVendaCheque <> value Then
                _FlControlarLimiteCreditoVendaCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer read from Qt_AbastecimentoPorCupomEmEmissaoAutomatica. It is a separate value from
    ''' QtMaximoAbastecimentoPorCupom.
    ''' </summary>
    Public Property QtAbastecimentoPorCupomEmEmissaoAutomatica As Integer
        Get
            Return _QtAbastecimentoPorCupomEmEmissaoAutomatica
        End Get
        Set(value As Integer)
            If _QtAbastecimentoPorCupomEmEmissaoAutomatica <> value Then
                _QtAbastecimentoPorCupomEmEmissaoAutomatica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer mode read from No_ModoAjusteKardexComLmc, with 0 for DBNull.
    ''' </summary>
    Public Property NoModoAjusteKardexComLmc As Integer
        Get
            Return _NoModoAjusteKardexComLmc
        End Get
        Set(value As Integer)
            If _NoModoAjusteKardexComLmc <> value Then
                _NoModoAjusteKardexComLmc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_PermitirIncluirChequeTrocoNoTroco, with False for DBNull.
    ''' </summary>
    Public Property IcPermitirIncluirChequeTrocoNoTroco As Boolean
        Get
            Return _IcPermitirIncluirChequeTrocoNoTroco
        End Get
        Set(value As Boolean)
            If _IcPermitirIncluirChequeTrocoNoTroco <> value Then
                _IcPermitirIncluirChequeTrocoNoTroco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_ExigirDataAbastecimentoIgualDataDoCaixa, with False for DBNull.
    ''' </summary>
    Public Property IcExigirDataAbastecimentoIgualDataDoCaixa As Boolean
        Get
            Return _IcExigirDataAbastecimentoIgualDataDoCaixa
        End Get
        Set(value As Boolean)
            If _IcExigirDataAbastecimentoIgualDataDoCaixa <> value Then
                _IcExigirDataAbastecimentoIgualDataDoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral, with False for DBNull.
    ''' </summary>
    Public Property IcUsarDataAberturaCaixaNoLancamentoCaixaGeral As Boolean
        Get
            Return _IcUsarDataAberturaCaixaNoLancamentoCaixaGeral
        End Get
        Set(value As Boolean)
            If _IcUsarDataAberturaCaixaNoLancamentoCaixaGeral <> value Then
                _IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean read from Ic_VendeCombustiveis, with False for DBNull. Limpar resets it.
    ''' </summary>
    Public Property IcVendeCombustiveis() As Boolean
        Get
            Return _icVendeCombustiveis
        End Get
        Set(ByVal value As Boolean)
            If _icVendeCombustiveis <> value Then
                _icVendeCombustiveis = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer mode read from No_ModoCalcularAcumuloVeiculo, with 0 for DBNull.
    ''' </summary>
    Public Property NoModoCalcularAcumuloVeiculo As Integer
        Get
            Return _noModoCalcularAcumuloVeiculo
        End Get
        Set(value As Integer)
            If _noModoCalcularAcumuloVeiculo <> value Then
                _noModoCalcularAcumuloVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter marks FoiAtualizado. _consultar does not load this property or
    ''' NoBDFezAtualizacao, and the clone and the comparison leave both out.
    ''' </summary>
    Public Property NoAtualizacao() As Integer
        Get
            Return _noAtualizacao
        End Get
        Set(ByVal value As Integer)

            If _noAtualizacao <> value Then
                _noAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Integer)
            If _noBDFezAtualizacao <> value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The version stamp is set without change tracking, so loading or assigning it alone never
    ''' makes the object count as modified.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            ' Holds whatever the last _consultar read from No_CheckSum, or 0 when that column was
            ' null.
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' A caller that sets this to the value now stored lets a later Alterar save pass the
            ' stale-row test in _validar without reloading the object.
            _noCheckSum = value

        End Set
    End Property

    ''' <summary>
    ''' The edit mode chooses between insert, update and existence test in _salvar. Only Alterar
    ''' enables the checksum test in _validar.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            ' Set this before calling _salvar. The value is read there and in _validar, and no
            ' method in this class changes it.
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' While True, _validar returns immediately without checking anything.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            ' No method in this class resets it, so it stays True for every later save until a
            ' caller sets it back.
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Read-only here. DefinirBDados is the only way to change the connection after
            ' construction.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Limpa os atributos do objeto.
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly, so FoiAtualizado, NoEdicaoObjeto, IcSincronizando and
        ' BDados keep their values. Fields not listed here are left as they were. Dates become
        ' Date.MinValue, and Byte, Integer and Decimal fields become 0.
        _cdAtividadeEconomica = String.Empty
        ' The first group writes 0 as a literal and later groups write Nothing. For these value
        ' types both give 0.
        _cdBancoEmissaoBoleta = 0
        _cdContaContAcreFatura = 0
        _cdContaContDesFatura = 0
        _cdContaContJurosRecebidos = 0
        _cdContaGerencialEstoque = String.Empty
        _cdContaGerencialInadiplencia = 0
        _cdContaGerencialTaxaVendaComCartao = 0
        _cdContaPerdaEvaporacao = 0
        _cdCrc = String.Empty
        _cdFornecedorContador = 0
        _cdFornecedorEscritorioContabilidade = 0
        _cdGrupoClientePadrao = 0
        ' With the key at 0, _consultar, _validar and the lookups reject the object until a key is
        ' assigned again.
        _cdPessoaUsuaria = 0
        _cdTipoApuracaoPisCofins = 0
        _cdTipoContaAReceberFaturamentoCartaFrete = 0
        _cdTipoContaAReceberFaturamentoVale = 0
        _cdTipoContaAReceberFaturamentoVendaCartao = 0
        _cdTipoLanCCBancariaDeposito = 0
        _cdTipoNfFaturamento = 0
        _cdTipoRecebimentoChequeTroco = 0
        _dsMensagemFatura = String.Empty
        _dsMensagemPDV = String.Empty
        _dsObservacaoChequeEmitido = String.Empty
        _dsPerfilSped = String.Empty
        _dsReceitaPadraoCofinsM605 = String.Empty
        _dsReceitaPadraoPisM205 = String.Empty
        _dsTextoFinalCF = String.Empty
        _dsTituloColunaResumoRecebimentosCaixa = String.Empty
        ' Nothing assigned to a Date field gives Date.MinValue.
        _dtInicialContEstoque = Nothing
        _dtInicioControleAtivoPassivoEmContaGerencial = Nothing
        _dtUltimaRotinaDiaria = Nothing
        _dtUltimoFechamento = Nothing
        _dtUltimoFechamentoFiscal = Nothing
        _dtUltimoVerificacaoAbastecimentoRemanescente = Nothing
        ' Nothing for a Byte is 0.
        _flBloqAutCredito = Nothing
        _flCanCredito = Nothing
        _flCarCob1 = Nothing
        _flCarCob2 = Nothing
        _flCarCob3 = Nothing
        ' Nothing for a Boolean is False.
        _flEmitirNfServicosDeCupom = Nothing
        _flImpNfFechamento = Nothing
        _FlProAdmCobranca = Nothing
        _flSempreConsultarCheque = Nothing
        _icAceitarChClienteCreditoADefinir = Nothing
        _icAceitarChClienteNaoAutorizado = Nothing
        _icAceitarChPreClienteNaoCadastrado = Nothing
        _icAceitarClienteSemCpfOuCnpj = Nothing
        _icAceitarEstoqueNegativoNoFechamentoFiscal = Nothing
        _icAutoConciliarLancamentoCaixaGeralNaInclusao = Nothing
        _icAvisarQuandoBaixarAbastAntesAberCaixa = Nothing
        _noModoSangriaEmAcertoAbastecimento = Nothing
        _noModoEmissaoAutomaticaAbastecimentoPendente = Nothing
        _icBaixarAbastecimentosPafEcf = Nothing
        _icBloquearVendaQuandoEstoqueForNegativo = Nothing
        _icBucarClienteQuandoInformarPlaca = Nothing
        ' This Integer field becomes 0, not False.
        _icConcederBrindeSomente1VezParaVeiculoNoDia = Nothing
        _icConfirmarAntesEmitirSegundaViaCupom = Nothing
        _icConfirmarDiferencaGtEcfEmCupons = Nothing
        _icControlarAtivoPassivoEmContaGerencial = Nothing
        _icDetalharRecebimentosFechamentoCaixa = Nothing
        _icEmitirNotaFiscalComValorLiquido = Nothing
        _icEmpresaPagaComissao = Nothing
        _icExigidoPAFECF = Nothing
        _NoRegraEmissaoVendaCaixa = Nothing
        _icExigirDigitacaoContasAPagarNotaEntrada = Nothing
        _icExigirDigitacaoContrapartidaDespesa = Nothing
        _icExigirHodometroNaVenda = Nothing
        _icExigirInclusaoDeDespesaCompraConsumo = Nothing
        _icExportaNotaConsumoPisCofins = Nothing
        _icExportarItemNfeModelo55DeFaturamentoParaSped = Nothing
        _icFazerSangriaDeDinheiroPorLancamento = Nothing
        _icFecharCaixaAposReducaoZ = Nothing
        _icForcarEanProdutoQuandoCadastrado = Nothing
        _icImprimirCFComPrecoLiquido = Nothing
        _icIncluirSTNoRegistro54DoSintegra = Nothing
        _icLancarInadiplenciaPerdidaNoFechamentoDiario = Nothing
        _icMostrarAbastecimentoPendenteMaisRecentePrimeiro = Nothing
        _icMostrarOpcaoLiberacaoBicoNoPDV = Nothing
        _icMostrarVencimentoImpressaoCF = Nothing
        _icObrigatorioAssumirTodosBicosNaTrocaDeTurno = Nothing
        _icPermitidoAjustarRecebimentoPorValor = Nothing
        _icPermitirAjusteEstoquePorInventario = Nothing
        _icPermitirDataFuturaCaixaGeral = Nothing
        _icPermitirDescontoCF = Nothing
        _icPermitirDescontoItemCF = Nothing
        _icPermitirGerarSintegraSemFechamentoDiario = Nothing
        _icPermitirLancamentoContaAPagarSemContrapartida = Nothing
        _icPermitirLancamentoManualCaixaGeral = Nothing
        _icPermitirLancamentoManualContaBanco = Nothing
        _icPermitirSelecionarMuitosAbastecimentoNaBaixa = Nothing
        _icPermitirTransferenciaAbastecimento = Nothing
        _icPorPadraoSelecionarEmissaoAutomaticaDeCupom = Nothing
        _icSincronizado = Nothing
        _icUtilizaCartaoIdentificarCliente = Nothing
        _icUtilizaColetaDeSangria = Nothing
        _icUtilizaTransferenciaEmbalagem = Nothing
        _icVerificarCheckSumNoFechamento = Nothing
        _icPermitirConciliacaoSeDiaFechado = Nothing
        _nmMensagemBoleta = String.Empty
        ' _noChecksumPAF goes to 0 here. The checksum stamp _noCheckSum is reset separately at the
        ' end.
        _noChecksumPAF = Nothing
        _icPerguntarEmitirReducaoZNoFechamentoCaixa = Nothing
        _noMetodoApropriacaoCreditoPisCofins = Nothing
        _noModoControleVendaCartao = Nothing
        _noOpcaoGeracaoMFeMFDNaAberturaDoMes = Nothing
        _noRegimeEscrituracao = Nothing
        _noTipoDescontoPadraoCF = Nothing
        _noTipoImpressaoBoleta = Nothing
        _noTipoRegistroICMS = Nothing
        _noTipoRelatorioAnaliticoDoCaixa = Nothing
        _noTipoSpedPisCofins = Nothing
        _noTipoTelaInicialDeVendas = Nothing
        _noTipoTributacaoFederal = Nothing
        _noUltimoNsuDeNfe = Nothing
        _qtBloqAutCredito = Nothing
        _qtCanCredito = Nothing
        _qtCaracterPesoBalanca = Nothing
        _qtCaractersCodigoProdutoBalanca = Nothing
        _qtCaracterValorTotalBalanca = Nothing
        _qtCarCob1 = Nothing
        _qtCarCob2 = Nothing
        _qtCarCob3 = Nothing
        _qtDiasAtrasoPermitirLibCredito = Nothing
        _qtDiasCompensacaoChequeLimiteCredito = Nothing
        _qtDiasConCobIns = Nothing
        _qtDiasPermitidoAbrirCaixaAntigo = Nothing
        _qtDiasPermitirMovimentoAposUltimoFechamento = Nothing
        _qtDiasSemCobrarJuros = Nothing
        _qtMaximaMostrarAbastecimentosPendentes = Nothing
        _qtMaximaTransfEmbalagem = Nothing
        _qtMaximoAbastecimentoPorCupom = Nothing
        _qtProAdmCobranca = Nothing
        _qtSegundosBaixarAbastecimentoSemBaixaAutomatica = Nothing
        ' Decimal Nothing is 0.
        _txCofins = Nothing
        _txComissaoPadrao = Nothing
        _txIss = Nothing
        _txMargemTransferenciaEmbalagemMaxima = Nothing
        _txMargemTransferenciaEmbalagemMinima = Nothing
        _txMaxPerdaSobra = Nothing
        _txMora = Nothing
        _txPis = Nothing
        _vlChequeMaior = Nothing
        _vlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = Nothing
        _vlDespesaBoleta = Nothing
        _vlPadraoLimiteCreditoCliente = Nothing
        _icUtilizaFluxoDeCaixa = Nothing
        _icValidarFechamentoCartaoComCaixasNoFechamento = Nothing
        _noModoMostrarPendenciaNoAcertoAbastecimento = Nothing
        _dsRNTRC = String.Empty
        ' Person fields become String.Empty, not Nothing. They are outside the comparison, so this
        ' never affects an update.
        _cdCgcCpf = String.Empty
        _nmFantasia = String.Empty
        _nmPessoa = String.Empty
        _icPermitirAlterarNotaFaturamento = Nothing
        _icPermitirSomenteCaixaSequencial1 = Nothing
        _icExportarNotaDeEntradaSemCredito = Nothing
        _icPermitirCupomAcertadoParaClienteBloqueado = Nothing
        _icVendeCombustiveis = Nothing

        _noModoCalcularAcumuloVeiculo = Nothing
        ' Both update counters go back to 0.
        _noAtualizacao = Nothing
        _noBDFezAtualizacao = Nothing
        ' After Limpar the stamp is 0. An Alterar save then passes _validar's stale-row test only
        ' if _obterNoCheckSum also returns 0; otherwise the object must be reloaded first.
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' This is True once any tracked property has been given a different value since the object
    ''' was created or last loaded by _consultar. Nothing in the save path clears it; only
    ''' _consultar does. The setters of NoCheckSum, NoEdicaoObjeto, IcSincronizando and CdCgcCpf
    ''' never set it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Only reads the flag; calling it changes nothing.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' This replaces the connection used by later loads and saves, and by clones made
    ''' afterwards. It does not rebuild a PessoaBO or AtividadeEconomicaBO that is already
    ''' cached.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Replacing the reference neither opens nor closes either connection.
        _BDados = BDados
    End Sub

#End Region

#Region " Metodos e Funções Friend "

    ''' <summary>
    ''' Consulta e carga dos dados da EmpresaUsuaria.
    ''' </summary>
    Friend Sub _consultar()

        ' The key selects the row to read. A zero key is rejected before any database access.
        If CdPessoaUsuaria = 0 Then
            ' Thrown as a plain Exception before the DAL is created, so no reader exists yet and
            ' the Finally block below is not involved.
            Throw New Exception("Erro na consulta da EmpresaUsuaria, não foi informado o código para pesquisa")
        End If

        ' The DAL comes from FabricaDeDados on every call; this class keeps no DAL between loads.
        Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()

        ' Starting at Nothing lets the Finally block skip Close when the query throws before it
        ' returns a reader.
        Dim EmpresaUsuariaRS As Common.DbDataReader = Nothing

        Try

            ' The reader must expose every column named below. DbDataReader.Item throws
            ' IndexOutOfRangeException for a name that is not in the result, so one column
            ' missing from the query stops the whole load.
            EmpresaUsuariaRS = EmpresaUsuariaDAL._consultar(BDados, CdPessoaUsuaria)

            ' With no matching row nothing is assigned, every property keeps its previous
            ' value, and no error is raised.
            If EmpresaUsuariaRS.Read Then

                ' Every column follows the same rule. DBNull becomes 0, String.Empty, False or
                ' Nothing; for dates, Nothing is Date.MinValue. Any other value is converted
                ' implicitly to the property type and assigned through the setter.
                If (EmpresaUsuariaRS.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then CdPessoaUsuaria = EmpresaUsuariaRS.Item("Cd_PessoaUsuaria") Else CdPessoaUsuaria = 0
                ' A null activity code loads as String.Empty, which _obterAtividadeEconomica
                ' treats as "not informed" and rejects.
                If (EmpresaUsuariaRS.Item("Cd_AtividadeEconomica") IsNot DBNull.Value) Then CdAtividadeEconomica = EmpresaUsuariaRS.Item("Cd_AtividadeEconomica") Else CdAtividadeEconomica = String.Empty
                ' Integer columns convert implicitly. A value too large for Integer, or text that
                ' is not a number, throws and stops the load at that line. The properties already
                ' set stay overwritten, and FoiAtualizado stays True because the clearing line at
                ' the end is skipped.
                If (EmpresaUsuariaRS.Item("Cd_BancoEmissaoBoleta") IsNot DBNull.Value) Then CdBancoEmissaoBoleta = EmpresaUsuariaRS.Item("Cd_BancoEmissaoBoleta") Else CdBancoEmissaoBoleta = 0
                If (EmpresaUsuariaRS.Item("Cd_ContaContAcreFatura") IsNot DBNull.Value) Then CdContaContAcreFatura = EmpresaUsuariaRS.Item("Cd_ContaContAcreFatura") Else CdContaContAcreFatura = 0
                If (EmpresaUsuariaRS.Item("Cd_ContaContDesFatura") IsNot DBNull.Value) Then CdContaContDesFatura = EmpresaUsuariaRS.Item("Cd_ContaContDesFatura") Else CdContaContDesFatura = 0
                If (EmpresaUsuariaRS.Item("Cd_ContaContJurosRecebidos") IsNot DBNull.Value) Then CdContaContJurosRecebidos = EmpresaUsuariaRS.Item("Cd_ContaContJurosRecebidos") Else CdContaContJurosRecebidos = 0
                ' This account code is a String property, so a numeric column arrives as its text
                ' form. The other account codes stay Integer.
                If (EmpresaUsuariaRS.Item("Cd_ContaGerencialEstoque") IsNot DBNull.Value) Then CdContaGerencialEstoque = EmpresaUsuariaRS.Item("Cd_ContaGerencialEstoque") Else CdContaGerencialEstoque = String.Empty
                If (EmpresaUsuariaRS.Item("Cd_ContaGerencialInadiplencia") IsNot DBNull.Value) Then CdContaGerencialInadiplencia = EmpresaUsuariaRS.Item("Cd_ContaGerencialInadiplencia") Else CdContaGerencialInadiplencia = 0
                If (EmpresaUsuariaRS.Item("Cd_ContaGerencialTaxaVendaComCartao") IsNot DBNull.Value) Then CdContaGerencialTaxaVendaComCartao = EmpresaUsuariaRS.Item("Cd_ContaGerencialTaxaVendaComCartao") Else CdContaGerencialTaxaVendaComCartao = 0
                If (EmpresaUsuariaRS.Item("Cd_ContaPerdaEvaporacao") IsNot DBNull.Value) Then CdContaPerdaEvaporacao = EmpresaUsuariaRS.Item("Cd_ContaPerdaEvaporacao") Else CdContaPerdaEvaporacao = 0
                If (EmpresaUsuariaRS.Item("Cd_Crc") IsNot DBNull.Value) Then CdCrc = EmpresaUsuariaRS.Item("Cd_Crc") Else CdCrc = String.Empty
                If (EmpresaUsuariaRS.Item("Cd_FornecedorContador") IsNot DBNull.Value) Then CdFornecedorContador = EmpresaUsuariaRS.Item("Cd_FornecedorContador") Else CdFornecedorContador = 0
                If (EmpresaUsuariaRS.Item("Cd_FornecedorEscritorioContabilidade") IsNot DBNull.Value) Then CdFornecedorEscritorioContabilidade = EmpresaUsuariaRS.Item("Cd_FornecedorEscritorioContabilidade") Else CdFornecedorEscritorioContabilidade = 0
                If (EmpresaUsuariaRS.Item("Cd_GrupoClientePadrao") IsNot DBNull.Value) Then CdGrupoClientePadrao = EmpresaUsuariaRS.Item("Cd_GrupoClientePadrao") Else CdGrupoClientePadrao = 0
                ' Columns are read by name, so the order of these lines does not have to follow
                ' the query's column order.
                If (EmpresaUsuariaRS.Item("No_OpcaoTributacaoReceitaFederal") IsNot DBNull.Value) Then NoOpcaoTributacaoReceitaFederal = EmpresaUsuariaRS.Item("No_OpcaoTributacaoReceitaFederal") Else NoOpcaoTributacaoReceitaFederal = 0
                If (EmpresaUsuariaRS.Item("Cd_TipoContaAReceberFaturamentoCartaFrete") IsNot DBNull.Value) Then CdTipoContaAReceberFaturamentoCartaFrete = EmpresaUsuariaRS.Item("Cd_TipoContaAReceberFaturamentoCartaFrete") Else CdTipoContaAReceberFaturamentoCartaFrete = 0
                If (EmpresaUsuariaRS.Item("Cd_TipoContaAReceberFaturamentoVale") IsNot DBNull.Value) Then CdTipoContaAReceberFaturamentoVale = EmpresaUsuariaRS.Item("Cd_TipoContaAReceberFaturamentoVale") Else CdTipoContaAReceberFaturamentoVale = 0
                If (EmpresaUsuariaRS.Item("Cd_TipoContaAReceberFaturamentoVendaCartao") IsNot DBNull.Value) Then CdTipoContaAReceberFaturamentoVendaCartao = EmpresaUsuariaRS.Item("Cd_TipoContaAReceberFaturamentoVendaCartao") Else CdTipoContaAReceberFaturamentoVendaCartao = 0
                ' Cd_TipoLanCCBancariaDeposito and Cd_TipoNfFaturamento go into Byte properties,
                ' so they share the 0 to 255 limit described further down.
                If (EmpresaUsuariaRS.Item("Cd_TipoLanCCBancariaDeposito") IsNot DBNull.Value) Then CdTipoLanCCBancariaDeposito = EmpresaUsuariaRS.Item("Cd_TipoLanCCBancariaDeposito") Else CdTipoLanCCBancariaDeposito = 0
                If (EmpresaUsuariaRS.Item("Cd_TipoNfFaturamento") IsNot DBNull.Value) Then CdTipoNfFaturamento = EmpresaUsuariaRS.Item("Cd_TipoNfFaturamento") Else CdTipoNfFaturamento = 0
                If (EmpresaUsuariaRS.Item("Cd_TipoRecebimentoChequeTroco") IsNot DBNull.Value) Then CdTipoRecebimentoChequeTroco = EmpresaUsuariaRS.Item("Cd_TipoRecebimentoChequeTroco") Else CdTipoRecebimentoChequeTroco = 0
                ' Text columns are assigned as they arrive, without trimming. Trailing spaces from
                ' a fixed-width column would be kept and compared.
                If (EmpresaUsuariaRS.Item("Ds_MensagemFatura") IsNot DBNull.Value) Then DsMensagemFatura = EmpresaUsuariaRS.Item("Ds_MensagemFatura") Else DsMensagemFatura = String.Empty
                If (EmpresaUsuariaRS.Item("Ds_MensagemPDV") IsNot DBNull.Value) Then DsMensagemPDV = EmpresaUsuariaRS.Item("Ds_MensagemPDV") Else DsMensagemPDV = String.Empty
                If (EmpresaUsuariaRS.Item("Ds_ObservacaoChequeEmitido") IsNot DBNull.Value) Then DsObservacaoChequeEmitido = EmpresaUsuariaRS.Item("Ds_ObservacaoChequeEmitido") Else DsObservacaoChequeEmitido = String.Empty
                If (EmpresaUsuariaRS.Item("Ds_PerfilSped") IsNot DBNull.Value) Then DsPerfilSped = EmpresaUsuariaRS.Item("Ds_PerfilSped") Else DsPerfilSped = String.Empty
                If (EmpresaUsuariaRS.Item("Ds_ReceitaPadraoCofinsM605") IsNot DBNull.Value) Then DsReceitaPadraoCofinsM605 = EmpresaUsuariaRS.Item("Ds_ReceitaPadraoCofinsM605") Else DsReceitaPadraoCofinsM605 = String.Empty
                If (EmpresaUsuariaRS.Item("Ds_ReceitaPadraoPisM205") IsNot DBNull.Value) Then DsReceitaPadraoPisM205 = EmpresaUsuariaRS.Item("Ds_ReceitaPadraoPisM205") Else DsReceitaPadraoPisM205 = String.Empty
                If (EmpresaUsuariaRS.Item("Ds_TextoFinalCF") IsNot DBNull.Value) Then DsTextoFinalCF = EmpresaUsuariaRS.Item("Ds_TextoFinalCF") Else DsTextoFinalCF = String.Empty
                If (EmpresaUsuariaRS.Item("Ds_TituloColunaResumoRecebimentosCaixa") IsNot DBNull.Value) Then DsTituloColunaResumoRecebimentosCaixa = EmpresaUsuariaRS.Item("Ds_TituloColunaResumoRecebimentosCaixa") Else DsTituloColunaResumoRecebimentosCaixa = String.Empty
                ' The date column converts to Date, and any time part in it is kept.
                If (EmpresaUsuariaRS.Item("Dt_InicialContEstoque") IsNot DBNull.Value) Then DtInicialContEstoque = EmpresaUsuariaRS.Item("Dt_InicialContEstoque") Else DtInicialContEstoque = Nothing
                If (EmpresaUsuariaRS.Item("Dt_InicioControleAtivoPassivoEmContaGerencial") IsNot DBNull.Value) Then DtInicioControleAtivoPassivoEmContaGerencial = EmpresaUsuariaRS.Item("Dt_InicioControleAtivoPassivoEmContaGerencial") Else DtInicioControleAtivoPassivoEmContaGerencial = Nothing
                If (EmpresaUsuariaRS.Item("Dt_UltimaRotinaDiaria") IsNot DBNull.Value) Then DtUltimaRotinaDiaria = EmpresaUsuariaRS.Item("Dt_UltimaRotinaDiaria") Else DtUltimaRotinaDiaria = Nothing
                If (EmpresaUsuariaRS.Item("Dt_UltimoFechamento") IsNot DBNull.Value) Then DtUltimoFechamento = EmpresaUsuariaRS.Item("Dt_UltimoFechamento") Else DtUltimoFechamento = Nothing
                If (EmpresaUsuariaRS.Item("Dt_UltimoFechamentoFiscal") IsNot DBNull.Value) Then DtUltimoFechamentoFiscal = EmpresaUsuariaRS.Item("Dt_UltimoFechamentoFiscal") Else DtUltimoFechamentoFiscal = Nothing
                If (EmpresaUsuariaRS.Item("Dt_UltimoVerificacaoAbastecimentoRemanescente") IsNot DBNull.Value) Then DtUltimoVerificacaoAbastecimentoRemanescente = EmpresaUsuariaRS.Item("Dt_UltimoVerificacaoAbastecimentoRemanescente") Else DtUltimoVerificacaoAbastecimentoRemanescente = Nothing
                ' The Byte properties hold values from 0 to 255. A stored value outside that
                ' range makes the implicit conversion throw OverflowException, and the load
                ' stops at that column.
                If (EmpresaUsuariaRS.Item("Fl_BloqAutCredito") IsNot DBNull.Value) Then FlBloqAutCredito = EmpresaUsuariaRS.Item("Fl_BloqAutCredito") Else FlBloqAutCredito = 0
                If (EmpresaUsuariaRS.Item("Fl_CanCredito") IsNot DBNull.Value) Then FlCanCredito = EmpresaUsuariaRS.Item("Fl_CanCredito") Else FlCanCredito = 0
                If (EmpresaUsuariaRS.Item("Fl_CarCob1") IsNot DBNull.Value) Then FlCarCob1 = EmpresaUsuariaRS.Item("Fl_CarCob1") Else FlCarCob1 = 0
                If (EmpresaUsuariaRS.Item("Fl_CarCob2") IsNot DBNull.Value) Then FlCarCob2 = EmpresaUsuariaRS.Item("Fl_CarCob2") Else FlCarCob2 = 0
                If (EmpresaUsuariaRS.Item("Fl_CarCob3") IsNot DBNull.Value) Then FlCarCob3 = EmpresaUsuariaRS.Item("Fl_CarCob3") Else FlCarCob3 = 0
                ' Boolean properties take the column through VB's implicit conversion. A
                ' numeric value converts to True when it is non-zero and to False when it is
                ' zero.
                If (EmpresaUsuariaRS.Item("Fl_EmitirNfServicosDeCupom") IsNot DBNull.Value) Then FlEmitirNfServicosDeCupom = EmpresaUsuariaRS.Item("Fl_EmitirNfServicosDeCupom") Else FlEmitirNfServicosDeCupom = False
                If (EmpresaUsuariaRS.Item("Fl_ImpNfFechamento") IsNot DBNull.Value) Then FlImpNfFechamento = EmpresaUsuariaRS.Item("Fl_ImpNfFechamento") Else FlImpNfFechamento = False
                ' FlProAdmCobranca and FlSempreConsultarCheque are Byte, so their DBNull default
                ' is 0 rather than False.
                If (EmpresaUsuariaRS.Item("Fl_ProAdmCobranca") IsNot DBNull.Value) Then FlProAdmCobranca = EmpresaUsuariaRS.Item("Fl_ProAdmCobranca") Else FlProAdmCobranca = 0
                If (EmpresaUsuariaRS.Item("Fl_SempreConsultarCheque") IsNot DBNull.Value) Then FlSempreConsultarCheque = EmpresaUsuariaRS.Item("Fl_SempreConsultarCheque") Else FlSempreConsultarCheque = 0
                If (EmpresaUsuariaRS.Item("Ic_AceitarChClienteCreditoADefinir") IsNot DBNull.Value) Then IcAceitarChClienteCreditoADefinir = EmpresaUsuariaRS.Item("Ic_AceitarChClienteCreditoADefinir") Else IcAceitarChClienteCreditoADefinir = False
                If (EmpresaUsuariaRS.Item("Ic_AceitarChClienteNaoAutorizado") IsNot DBNull.Value) Then IcAceitarChClienteNaoAutorizado = EmpresaUsuariaRS.Item("Ic_AceitarChClienteNaoAutorizado") Else IcAceitarChClienteNaoAutorizado = False
                If (EmpresaUsuariaRS.Item("Ic_AceitarChPreClienteNaoCadastrado") IsNot DBNull.Value) Then IcAceitarChPreClienteNaoCadastrado = EmpresaUsuariaRS.Item("Ic_AceitarChPreClienteNaoCadastrado") Else IcAceitarChPreClienteNaoCadastrado = False
                If (EmpresaUsuariaRS.Item("Ic_AceitarClienteSemCpfOuCnpj") IsNot DBNull.Value) Then IcAceitarClienteSemCpfOuCnpj = EmpresaUsuariaRS.Item("Ic_AceitarClienteSemCpfOuCnpj") Else IcAceitarClienteSemCpfOuCnpj = False
                If (EmpresaUsuariaRS.Item("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") IsNot DBNull.Value) Then IcAceitarEstoqueNegativoNoFechamentoFiscal = EmpresaUsuariaRS.Item("Ic_AceitarEstoqueNegativoNoFechamentoFiscal") Else IcAceitarEstoqueNegativoNoFechamentoFiscal = False
                If (EmpresaUsuariaRS.Item("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") IsNot DBNull.Value) Then IcAvisarQuandoBaixarAbastAntesAberCaixa = EmpresaUsuariaRS.Item("Ic_AvisarQuandoBaixarAbastAntesAberCaixa") Else IcAvisarQuandoBaixarAbastAntesAberCaixa = False
                ' Two Integer modes are read between the Boolean flags. DBNull gives 0 for both.
                If (EmpresaUsuariaRS.Item("No_ModoSangriaEmAcertoAbastecimento") IsNot DBNull.Value) Then NoModoSangriaEmAcertoAbastecimento = EmpresaUsuariaRS.Item("No_ModoSangriaEmAcertoAbastecimento") Else NoModoSangriaEmAcertoAbastecimento = 0
                If (EmpresaUsuariaRS.Item("No_ModoEmissaoAutomaticaAbastecimentoPendente") IsNot DBNull.Value) Then NoModoEmissaoAutomaticaAbastecimentoPendente = EmpresaUsuariaRS.Item("No_ModoEmissaoAutomaticaAbastecimentoPendente") Else NoModoEmissaoAutomaticaAbastecimentoPendente = 0
                If (EmpresaUsuariaRS.Item("Ic_BaixarAbastecimentosPafEcf") IsNot DBNull.Value) Then IcBaixarAbastecimentosPafEcf = EmpresaUsuariaRS.Item("Ic_BaixarAbastecimentosPafEcf") Else IcBaixarAbastecimentosPafEcf = False
                If (EmpresaUsuariaRS.Item("Ic_BloquearVendaQuandoEstoqueForNegativo") IsNot DBNull.Value) Then IcBloquearVendaQuandoEstoqueForNegativo = EmpresaUsuariaRS.Item("Ic_BloquearVendaQuandoEstoqueForNegativo") Else IcBloquearVendaQuandoEstoqueForNegativo = False
                If (EmpresaUsuariaRS.Item("Ic_BucarClienteQuandoInformarPlaca") IsNot DBNull.Value) Then IcBucarClienteQuandoInformarPlaca = EmpresaUsuariaRS.Item("Ic_BucarClienteQuandoInformarPlaca") Else IcBucarClienteQuandoInformarPlaca = False
                If (EmpresaUsuariaRS.Item("Ic_ConfirmarAntesEmitirSegundaViaCupom") IsNot DBNull.Value) Then IcConfirmarAntesEmitirSegundaViaCupom = EmpresaUsuariaRS.Item("Ic_ConfirmarAntesEmitirSegundaViaCupom") Else IcConfirmarAntesEmitirSegundaViaCupom = False
                If (EmpresaUsuariaRS.Item("Ic_ConfirmarDiferencaGtEcfEmCupons") IsNot DBNull.Value) Then IcConfirmarDiferencaGtEcfEmCupons = EmpresaUsuariaRS.Item("Ic_ConfirmarDiferencaGtEcfEmCupons") Else IcConfirmarDiferencaGtEcfEmCupons = False
                If (EmpresaUsuariaRS.Item("Ic_ControlarAtivoPassivoEmContaGerencial") IsNot DBNull.Value) Then IcControlarAtivoPassivoEmContaGerencial = EmpresaUsuariaRS.Item("Ic_ControlarAtivoPassivoEmContaGerencial") Else IcControlarAtivoPassivoEmContaGerencial = False
                If (EmpresaUsuariaRS.Item("Ic_DetalharRecebimentosFechamentoCaixa") IsNot DBNull.Value) Then IcDetalharRecebimentosFechamentoCaixa = EmpresaUsuariaRS.Item("Ic_DetalharRecebimentosFechamentoCaixa") Else IcDetalharRecebimentosFechamentoCaixa = False
                If (EmpresaUsuariaRS.Item("Ic_EmitirNotaFiscalComValorLiquido") IsNot DBNull.Value) Then IcEmitirNotaFiscalComValorLiquido = EmpresaUsuariaRS.Item("Ic_EmitirNotaFiscalComValorLiquido") Else IcEmitirNotaFiscalComValorLiquido = False
                If (EmpresaUsuariaRS.Item("Ic_EmpresaPagaComissao") IsNot DBNull.Value) Then IcEmpresaPagaComissao = EmpresaUsuariaRS.Item("Ic_EmpresaPagaComissao") Else IcEmpresaPagaComissao = False
                If (EmpresaUsuariaRS.Item("Ic_ExigidoPAFECF") IsNot DBNull.Value) Then IcExigidoPAFECF = EmpresaUsuariaRS.Item("Ic_ExigidoPAFECF") Else IcExigidoPAFECF = False
                If (EmpresaUsuariaRS.Item("Ic_ExigirDigitacaoContasAPagarNotaEntrada") IsNot DBNull.Value) Then IcExigirDigitacaoContasAPagarNotaEntrada = EmpresaUsuariaRS.Item("Ic_ExigirDigitacaoContasAPagarNotaEntrada") Else IcExigirDigitacaoContasAPagarNotaEntrada = False
                If (EmpresaUsuariaRS.Item("Ic_ExigirDigitacaoContrapartidaDespesa") IsNot DBNull.Value) Then IcExigirDigitacaoContrapartidaDespesa = EmpresaUsuariaRS.Item("Ic_ExigirDigitacaoContrapartidaDespesa") Else IcExigirDigitacaoContrapartidaDespesa = False
                If (EmpresaUsuariaRS.Item("Ic_ExigirHodometroNaVenda") IsNot DBNull.Value) Then IcExigirHodometroNaVenda = EmpresaUsuariaRS.Item("Ic_ExigirHodometroNaVenda") Else IcExigirHodometroNaVenda = False
                If (EmpresaUsuariaRS.Item("Ic_ExigirInclusaoDeDespesaCompraConsumo") IsNot DBNull.Value) Then IcExigirInclusaoDeDespesaCompraConsumo = EmpresaUsuariaRS.Item("Ic_ExigirInclusaoDeDespesaCompraConsumo") Else IcExigirInclusaoDeDespesaCompraConsumo = False
                If (EmpresaUsuariaRS.Item("Ic_ExportaNotaConsumoPisCofins") IsNot DBNull.Value) Then IcExportaNotaConsumoPisCofins = EmpresaUsuariaRS.Item("Ic_ExportaNotaConsumoPisCofins") Else IcExportaNotaConsumoPisCofins = False
                If (EmpresaUsuariaRS.Item("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") IsNot DBNull.Value) Then IcExportarItemNfeModelo55DeFaturamentoParaSped = EmpresaUsuariaRS.Item("Ic_ExportarItemNfeModelo55DeFaturamentoParaSped") Else IcExportarItemNfeModelo55DeFaturamentoParaSped = False
                If (EmpresaUsuariaRS.Item("Ic_FazerSangriaDeDinheiroPorLancamento") IsNot DBNull.Value) Then IcFazerSangriaDeDinheiroPorLancamento = EmpresaUsuariaRS.Item("Ic_FazerSangriaDeDinheiroPorLancamento") Else IcFazerSangriaDeDinheiroPorLancamento = False
                If (EmpresaUsuariaRS.Item("Ic_ForcarEanProdutoQuandoCadastrado") IsNot DBNull.Value) Then IcForcarEanProdutoQuandoCadastrado = EmpresaUsuariaRS.Item("Ic_ForcarEanProdutoQuandoCadastrado") Else IcForcarEanProdutoQuandoCadastrado = False
                If (EmpresaUsuariaRS.Item("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") IsNot DBNull.Value) Then IcLancarInadiplenciaPerdidaNoFechamentoDiario = EmpresaUsuariaRS.Item("Ic_LancarInadiplenciaPerdidaNoFechamentoDiario") Else IcLancarInadiplenciaPerdidaNoFechamentoDiario = False
                If (EmpresaUsuariaRS.Item("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") IsNot DBNull.Value) Then IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = EmpresaUsuariaRS.Item("Ic_MostrarAbastecimentoPendenteMaisRecentePrimeiro") Else IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = False
                If (EmpresaUsuariaRS.Item("Ic_MostrarVencimentoImpressaoCF") IsNot DBNull.Value) Then IcMostrarVencimentoImpressaoCF = EmpresaUsuariaRS.Item("Ic_MostrarVencimentoImpressaoCF") Else IcMostrarVencimentoImpressaoCF = False
                If (EmpresaUsuariaRS.Item("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") IsNot DBNull.Value) Then IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = EmpresaUsuariaRS.Item("Ic_ObrigatorioAssumirTodosBicosNaTrocaDeTurno") Else IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = False
                If (EmpresaUsuariaRS.Item("Ic_PermitidoAjustarRecebimentoPorValor") IsNot DBNull.Value) Then IcPermitidoAjustarRecebimentoPorValor = EmpresaUsuariaRS.Item("Ic_PermitidoAjustarRecebimentoPorValor") Else IcPermitidoAjustarRecebimentoPorValor = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirAjusteEstoquePorInventario") IsNot DBNull.Value) Then IcPermitirAjusteEstoquePorInventario = EmpresaUsuariaRS.Item("Ic_PermitirAjusteEstoquePorInventario") Else IcPermitirAjusteEstoquePorInventario = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirDataFuturaCaixaGeral") IsNot DBNull.Value) Then IcPermitirDataFuturaCaixaGeral = EmpresaUsuariaRS.Item("Ic_PermitirDataFuturaCaixaGeral") Else IcPermitirDataFuturaCaixaGeral = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirDescontoCF") IsNot DBNull.Value) Then IcPermitirDescontoCF = EmpresaUsuariaRS.Item("Ic_PermitirDescontoCF") Else IcPermitirDescontoCF = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirDescontoItemCF") IsNot DBNull.Value) Then IcPermitirDescontoItemCF = EmpresaUsuariaRS.Item("Ic_PermitirDescontoItemCF") Else IcPermitirDescontoItemCF = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirGerarSintegraSemFechamentoDiario") IsNot DBNull.Value) Then IcPermitirGerarSintegraSemFechamentoDiario = EmpresaUsuariaRS.Item("Ic_PermitirGerarSintegraSemFechamentoDiario") Else IcPermitirGerarSintegraSemFechamentoDiario = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirLancamentoContaAPagarSemContrapartida") IsNot DBNull.Value) Then IcPermitirLancamentoContaAPagarSemContrapartida = EmpresaUsuariaRS.Item("Ic_PermitirLancamentoContaAPagarSemContrapartida") Else IcPermitirLancamentoContaAPagarSemContrapartida = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirLancamentoManualCaixaGeral") IsNot DBNull.Value) Then IcPermitirLancamentoManualCaixaGeral = EmpresaUsuariaRS.Item("Ic_PermitirLancamentoManualCaixaGeral") Else IcPermitirLancamentoManualCaixaGeral = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirLancamentoManualContaBanco") IsNot DBNull.Value) Then IcPermitirLancamentoManualContaBanco = EmpresaUsuariaRS.Item("Ic_PermitirLancamentoManualContaBanco") Else IcPermitirLancamentoManualContaBanco = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") IsNot DBNull.Value) Then IcPermitirSelecionarMuitosAbastecimentoNaBaixa = EmpresaUsuariaRS.Item("Ic_PermitirSelecionarMuitosAbastecimentoNaBaixa") Else IcPermitirSelecionarMuitosAbastecimentoNaBaixa = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirTransferenciaAbastecimento") IsNot DBNull.Value) Then IcPermitirTransferenciaAbastecimento = EmpresaUsuariaRS.Item("Ic_PermitirTransferenciaAbastecimento") Else IcPermitirTransferenciaAbastecimento = False
                ' IcSincronizado is an ordinary stored setting. _validar does not read it; it
                ' reads IcSincronizando.
                If (EmpresaUsuariaRS.Item("Ic_Sincronizado") IsNot DBNull.Value) Then IcSincronizado = EmpresaUsuariaRS.Item("Ic_Sincronizado") Else IcSincronizado = False
                If (EmpresaUsuariaRS.Item("Ic_UtilizaCartaoIdentificarCliente") IsNot DBNull.Value) Then IcUtilizaCartaoIdentificarCliente = EmpresaUsuariaRS.Item("Ic_UtilizaCartaoIdentificarCliente") Else IcUtilizaCartaoIdentificarCliente = False
                If (EmpresaUsuariaRS.Item("Ic_UtilizaTransferenciaEmbalagem") IsNot DBNull.Value) Then IcUtilizaTransferenciaEmbalagem = EmpresaUsuariaRS.Item("Ic_UtilizaTransferenciaEmbalagem") Else IcUtilizaTransferenciaEmbalagem = False
                If (EmpresaUsuariaRS.Item("Ic_VerificarCheckSumNoFechamento") IsNot DBNull.Value) Then IcVerificarCheckSumNoFechamento = EmpresaUsuariaRS.Item("Ic_VerificarCheckSumNoFechamento") Else IcVerificarCheckSumNoFechamento = False
                If (EmpresaUsuariaRS.Item("Ic_PermitirConciliacaoSeDiaFechado") IsNot DBNull.Value) Then IcPermitirConciliacaoSeDiaFechado = EmpresaUsuariaRS.Item("Ic_PermitirConciliacaoSeDiaFechado") Else IcPermitirConciliacaoSeDiaFechado = False
                If (EmpresaUsuariaRS.Item("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") IsNot DBNull.Value) Then IcPerguntarEmitirReducaoZNoFechamentoCaixa = EmpresaUsuariaRS.Item("Ic_PerguntarEmitirReducaoZNoFechamentoCaixa") Else IcPerguntarEmitirReducaoZNoFechamentoCaixa = False
                If (EmpresaUsuariaRS.Item("Nm_MensagemBoleta") IsNot DBNull.Value) Then NmMensagemBoleta = EmpresaUsuariaRS.Item("Nm_MensagemBoleta") Else NmMensagemBoleta = String.Empty
                If (EmpresaUsuariaRS.Item("No_ModoControleVendaCartao") IsNot DBNull.Value) Then NoModoControleVendaCartao = EmpresaUsuariaRS.Item("No_ModoControleVendaCartao") Else NoModoControleVendaCartao = 0
                ' No_ChecksumPAF goes into NoChecksumPAF, not into the stale-row stamp, which is
                ' read from No_CheckSum at the end.
                If (EmpresaUsuariaRS.Item("No_ChecksumPAF") IsNot DBNull.Value) Then NoChecksumPAF = EmpresaUsuariaRS.Item("No_ChecksumPAF") Else NoChecksumPAF = 0
                If (EmpresaUsuariaRS.Item("No_MetodoApropriacaoCreditoPisCofins") IsNot DBNull.Value) Then NoMetodoApropriacaoCreditoPisCofins = EmpresaUsuariaRS.Item("No_MetodoApropriacaoCreditoPisCofins") Else NoMetodoApropriacaoCreditoPisCofins = 0
                If (EmpresaUsuariaRS.Item("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") IsNot DBNull.Value) Then NoOpcaoGeracaoMFeMFDNaAberturaDoMes = EmpresaUsuariaRS.Item("No_OpcaoGeracaoMFeMFDNaAberturaDoMes") Else NoOpcaoGeracaoMFeMFDNaAberturaDoMes = 0
                If (EmpresaUsuariaRS.Item("No_RegimeEscrituracao") IsNot DBNull.Value) Then NoRegimeEscrituracao = EmpresaUsuariaRS.Item("No_RegimeEscrituracao") Else NoRegimeEscrituracao = 0
                If (EmpresaUsuariaRS.Item("No_TipoDescontoPadraoCF") IsNot DBNull.Value) Then NoTipoDescontoPadraoCF = EmpresaUsuariaRS.Item("No_TipoDescontoPadraoCF") Else NoTipoDescontoPadraoCF = 0
                If (EmpresaUsuariaRS.Item("No_TipoImpressaoBoleta") IsNot DBNull.Value) Then NoTipoImpressaoBoleta = EmpresaUsuariaRS.Item("No_TipoImpressaoBoleta") Else NoTipoImpressaoBoleta = 0
                If (EmpresaUsuariaRS.Item("No_TipoRegistroICMS") IsNot DBNull.Value) Then NoTipoRegistroICMS = EmpresaUsuariaRS.Item("No_TipoRegistroICMS") Else NoTipoRegistroICMS = 0
                If (EmpresaUsuariaRS.Item("No_TipoSpedPisCofins") IsNot DBNull.Value) Then NoTipoSpedPisCofins = EmpresaUsuariaRS.Item("No_TipoSpedPisCofins") Else NoTipoSpedPisCofins = 0
                If (EmpresaUsuariaRS.Item("No_TipoTelaInicialDeVendas") IsNot DBNull.Value) Then NoTipoTelaInicialDeVendas = EmpresaUsuariaRS.Item("No_TipoTelaInicialDeVendas") Else NoTipoTelaInicialDeVendas = 0
                If (EmpresaUsuariaRS.Item("No_TipoRelatorioAnaliticoDoCaixa") IsNot DBNull.Value) Then NoTipoRelatorioAnaliticoDoCaixa = EmpresaUsuariaRS.Item("No_TipoRelatorioAnaliticoDoCaixa") Else NoTipoRelatorioAnaliticoDoCaixa = 0
                ' Qt_BloqAutCredito, Qt_CanCredito, the three Qt_CarCob columns,
                ' Qt_DiasAtrasoPermitirLibCredito, Qt_DiasSemCobrarJuros and Qt_ProAdmCobranca go
                ' into Byte properties and share the 0 to 255 limit.
                If (EmpresaUsuariaRS.Item("Qt_BloqAutCredito") IsNot DBNull.Value) Then QtBloqAutCredito = EmpresaUsuariaRS.Item("Qt_BloqAutCredito") Else QtBloqAutCredito = 0
                If (EmpresaUsuariaRS.Item("Qt_CanCredito") IsNot DBNull.Value) Then QtCanCredito = EmpresaUsuariaRS.Item("Qt_CanCredito") Else QtCanCredito = 0
                If (EmpresaUsuariaRS.Item("Qt_CaracterPesoBalanca") IsNot DBNull.Value) Then QtCaracterPesoBalanca = EmpresaUsuariaRS.Item("Qt_CaracterPesoBalanca") Else QtCaracterPesoBalanca = 0
                If (EmpresaUsuariaRS.Item("Qt_CaractersCodigoProdutoBalanca") IsNot DBNull.Value) Then QtCaractersCodigoProdutoBalanca = EmpresaUsuariaRS.Item("Qt_CaractersCodigoProdutoBalanca") Else QtCaractersCodigoProdutoBalanca = 0
                If (EmpresaUsuariaRS.Item("Qt_CaracterValorTotalBalanca") IsNot DBNull.Value) Then QtCaracterValorTotalBalanca = EmpresaUsuariaRS.Item("Qt_CaracterValorTotalBalanca") Else QtCaracterValorTotalBalanca = 0
                If (EmpresaUsuariaRS.Item("Qt_CarCob1") IsNot DBNull.Value) Then QtCarCob1 = EmpresaUsuariaRS.Item("Qt_CarCob1") Else QtCarCob1 = 0
                If (EmpresaUsuariaRS.Item("Qt_CarCob2") IsNot DBNull.Value) Then QtCarCob2 = EmpresaUsuariaRS.Item("Qt_CarCob2") Else QtCarCob2 = 0
                If (EmpresaUsuariaRS.Item("Qt_CarCob3") IsNot DBNull.Value) Then QtCarCob3 = EmpresaUsuariaRS.Item("Qt_CarCob3") Else QtCarCob3 = 0
                If (EmpresaUsuariaRS.Item("Qt_DiasAtrasoPermitirLibCredito") IsNot DBNull.Value) Then QtDiasAtrasoPermitirLibCredito = EmpresaUsuariaRS.Item("Qt_DiasAtrasoPermitirLibCredito") Else QtDiasAtrasoPermitirLibCredito = 0
                If (EmpresaUsuariaRS.Item("Qt_DiasCompensacaoChequeLimiteCredito") IsNot DBNull.Value) Then QtDiasCompensacaoChequeLimiteCredito = EmpresaUsuariaRS.Item("Qt_DiasCompensacaoChequeLimiteCredito") Else QtDiasCompensacaoChequeLimiteCredito = 0
                If (EmpresaUsuariaRS.Item("Qt_DiasConCobIns") IsNot DBNull.Value) Then QtDiasConCobIns = EmpresaUsuariaRS.Item("Qt_DiasConCobIns") Else QtDiasConCobIns = 0
                If (EmpresaUsuariaRS.Item("Qt_DiasSemCobrarJuros") IsNot DBNull.Value) Then QtDiasSemCobrarJuros = EmpresaUsuariaRS.Item("Qt_DiasSemCobrarJuros") Else QtDiasSemCobrarJuros = 0
                If (EmpresaUsuariaRS.Item("Qt_MaximaMostrarAbastecimentosPendentes") IsNot DBNull.Value) Then QtMaximaMostrarAbastecimentosPendentes = EmpresaUsuariaRS.Item("Qt_MaximaMostrarAbastecimentosPendentes") Else QtMaximaMostrarAbastecimentosPendentes = 0
                If (EmpresaUsuariaRS.Item("Qt_MaximaTransfEmbalagem") IsNot DBNull.Value) Then QtMaximaTransfEmbalagem = EmpresaUsuariaRS.Item("Qt_MaximaTransfEmbalagem") Else QtMaximaTransfEmbalagem = 0
                If (EmpresaUsuariaRS.Item("Qt_MaximoAbastecimentoPorCupom") IsNot DBNull.Value) Then QtMaximoAbastecimentoPorCupom = EmpresaUsuariaRS.Item("Qt_MaximoAbastecimentoPorCupom") Else QtMaximoAbastecimentoPorCupom = 0
                If (EmpresaUsuariaRS.Item("Qt_ProAdmCobranca") IsNot DBNull.Value) Then QtProAdmCobranca = EmpresaUsuariaRS.Item("Qt_ProAdmCobranca") Else QtProAdmCobranca = 0
                If (EmpresaUsuariaRS.Item("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") IsNot DBNull.Value) Then QtSegundosBaixarAbastecimentoSemBaixaAutomatica = EmpresaUsuariaRS.Item("Qt_SegundosBaixarAbastecimentoSemBaixaAutomatica") Else QtSegundosBaixarAbastecimentoSemBaixaAutomatica = 0
                ' Decimal columns are assigned through implicit conversion. A value that fits
                ' Decimal arrives without rounding.
                If (EmpresaUsuariaRS.Item("Tx_Cofins") IsNot DBNull.Value) Then TxCofins = EmpresaUsuariaRS.Item("Tx_Cofins") Else TxCofins = 0
                If (EmpresaUsuariaRS.Item("Tx_ComissaoPadrao") IsNot DBNull.Value) Then TxComissaoPadrao = EmpresaUsuariaRS.Item("Tx_ComissaoPadrao") Else TxComissaoPadrao = 0
                If (EmpresaUsuariaRS.Item("Tx_Iss") IsNot DBNull.Value) Then TxIss = EmpresaUsuariaRS.Item("Tx_Iss") Else TxIss = 0
                If (EmpresaUsuariaRS.Item("Tx_MargemTransferenciaEmbalagemMaxima") IsNot DBNull.Value) Then TxMargemTransferenciaEmbalagemMaxima = EmpresaUsuariaRS.Item("Tx_MargemTransferenciaEmbalagemMaxima") Else TxMargemTransferenciaEmbalagemMaxima = 0
                If (EmpresaUsuariaRS.Item("Tx_MargemTransferenciaEmbalagemMinima") IsNot DBNull.Value) Then TxMargemTransferenciaEmbalagemMinima = EmpresaUsuariaRS.Item("Tx_MargemTransferenciaEmbalagemMinima") Else TxMargemTransferenciaEmbalagemMinima = 0
                If (EmpresaUsuariaRS.Item("Tx_MaxPerdaSobra") IsNot DBNull.Value) Then TxMaxPerdaSobra = EmpresaUsuariaRS.Item("Tx_MaxPerdaSobra") Else TxMaxPerdaSobra = 0
                If (EmpresaUsuariaRS.Item("Tx_Mora") IsNot DBNull.Value) Then TxMora = EmpresaUsuariaRS.Item("Tx_Mora") Else TxMora = 0
                If (EmpresaUsuariaRS.Item("Tx_Pis") IsNot DBNull.Value) Then TxPis = EmpresaUsuariaRS.Item("Tx_Pis") Else TxPis = 0
                If (EmpresaUsuariaRS.Item("Vl_ChequeMaior") IsNot DBNull.Value) Then VlChequeMaior = EmpresaUsuariaRS.Item("Vl_ChequeMaior") Else VlChequeMaior = 0
                If (EmpresaUsuariaRS.Item("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") IsNot DBNull.Value) Then VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = EmpresaUsuariaRS.Item("Vl_ContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta") Else VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = 0
                If (EmpresaUsuariaRS.Item("Vl_DespesaBoleta") IsNot DBNull.Value) Then VlDespesaBoleta = EmpresaUsuariaRS.Item("Vl_DespesaBoleta") Else VlDespesaBoleta = 0
                If (EmpresaUsuariaRS.Item("Vl_PadraoLimiteCreditoCliente") IsNot DBNull.Value) Then VlPadraoLimiteCreditoCliente = EmpresaUsuariaRS.Item("Vl_PadraoLimiteCreditoCliente") Else VlPadraoLimiteCreditoCliente = 0

                ' This line and the ones after it can sit anywhere in the block. Each reads its
                ' own column by name and writes one property.
                If (EmpresaUsuariaRS.Item("Ic_FecharCaixaAposReducaoZ") IsNot DBNull.Value) Then IcFecharCaixaAposReducaoZ = EmpresaUsuariaRS.Item("Ic_FecharCaixaAposReducaoZ") Else IcFecharCaixaAposReducaoZ = False

                If (EmpresaUsuariaRS.Item("Qt_DiasPermitirMovimentoAposUltimoFechamento") IsNot DBNull.Value) Then QtDiasPermitirMovimentoAposUltimoFechamento = EmpresaUsuariaRS.Item("Qt_DiasPermitirMovimentoAposUltimoFechamento") Else QtDiasPermitirMovimentoAposUltimoFechamento = 0
                If (EmpresaUsuariaRS.Item("Ic_UtilizaColetaDeSangria") IsNot DBNull.Value) Then IcUtilizaColetaDeSangria = EmpresaUsuariaRS.Item("Ic_UtilizaColetaDeSangria") Else IcUtilizaColetaDeSangria = False
                If (EmpresaUsuariaRS.Item("Ic_MostrarOpcaoLiberacaoBicoNoPDV") IsNot DBNull.Value) Then IcMostrarOpcaoLiberacaoBicoNoPDV = EmpresaUsuariaRS.Item("Ic_MostrarOpcaoLiberacaoBicoNoPDV") Else IcMostrarOpcaoLiberacaoBicoNoPDV = False
                If (EmpresaUsuariaRS.Item("Ic_ImprimirCFComPrecoLiquido") IsNot DBNull.Value) Then IcImprimirCFComPrecoLiquido = EmpresaUsuariaRS.Item("Ic_ImprimirCFComPrecoLiquido") Else IcImprimirCFComPrecoLiquido = False
                If (EmpresaUsuariaRS.Item("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") IsNot DBNull.Value) Then IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = EmpresaUsuariaRS.Item("Ic_PorPadraoSelecionarEmissaoAutomaticaDeCupom") Else IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = False

                If (EmpresaUsuariaRS.Item("No_UltimoNsuDeNfe") IsNot DBNull.Value) Then NoUltimoNsuDeNfe = EmpresaUsuariaRS.Item("No_UltimoNsuDeNfe") Else NoUltimoNsuDeNfe = 0
                If (EmpresaUsuariaRS.Item("No_TipoTributacaoFederal") IsNot DBNull.Value) Then NoTipoTributacaoFederal = EmpresaUsuariaRS.Item("No_TipoTributacaoFederal") Else NoTipoTributacaoFederal = 0

                If (EmpresaUsuariaRS.Item("Ic_UtilizaFluxoDeCaixa") IsNot DBNull.Value) Then IcUtilizaFluxoDeCaixa = EmpresaUsuariaRS.Item("Ic_UtilizaFluxoDeCaixa") Else IcUtilizaFluxoDeCaixa = False
                If (EmpresaUsuariaRS.Item("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") IsNot DBNull.Value) Then IcValidarFechamentoCartaoComCaixasNoFechamento = EmpresaUsuariaRS.Item("Ic_ValidarFechamentoCartaoComCaixasNoFechamento") Else IcValidarFechamentoCartaoComCaixasNoFechamento = False

                If (EmpresaUsuariaRS.Item("No_ModoMostrarPendenciaNoAcertoAbastecimento") IsNot DBNull.Value) Then NoModoMostrarPendenciaNoAcertoAbastecimento = EmpresaUsuariaRS.Item("No_ModoMostrarPendenciaNoAcertoAbastecimento") Else NoModoMostrarPendenciaNoAcertoAbastecimento = 0

                If (EmpresaUsuariaRS.Item("Ds_RNTRC") IsNot DBNull.Value) Then DsRNTRC = EmpresaUsuariaRS.Item("Ds_RNTRC") Else DsRNTRC = String.Empty

                ' The person's document number, names, state registration and e-mail come from
                ' the same row as the settings. CdCgcCpf has no change tracking. None of these
                ' five fields is copied by _clonarObjeto or compared by _objetoEIgual, so they
                ' never cause an update.
                If (EmpresaUsuariaRS.Item("Cd_CgcCpf") IsNot DBNull.Value) Then CdCgcCpf = EmpresaUsuariaRS.Item("Cd_CgcCpf") Else CdCgcCpf = String.Empty
                ' NmFantasia and NmPessoa set the flag through their setters, and the clearing
                ' line after the block removes it.
                If (EmpresaUsuariaRS.Item("Nm_Fantasia") IsNot DBNull.Value) Then NmFantasia = EmpresaUsuariaRS.Item("Nm_Fantasia") Else NmFantasia = String.Empty
                If (EmpresaUsuariaRS.Item("Nm_Pessoa") IsNot DBNull.Value) Then NmPessoa = EmpresaUsuariaRS.Item("Nm_Pessoa") Else NmPessoa = String.Empty

                If (EmpresaUsuariaRS.Item("Ic_PermitirAlterarNotaFaturamento") IsNot DBNull.Value) Then IcPermitirAlterarNotaFaturamento = EmpresaUsuariaRS.Item("Ic_PermitirAlterarNotaFaturamento") Else IcPermitirAlterarNotaFaturamento = False

                If (EmpresaUsuariaRS.Item("Ic_PermitirSomenteCaixaSequencial1") IsNot DBNull.Value) Then IcPermitirSomenteCaixaSequencial1 = EmpresaUsuariaRS.Item("Ic_PermitirSomenteCaixaSequencial1") Else IcPermitirSomenteCaixaSequencial1 = False

                If (EmpresaUsuariaRS.Item("Ic_PermitirCupomAcertadoParaClienteBloqueado") IsNot DBNull.Value) Then IcPermitirCupomAcertadoParaClienteBloqueado = EmpresaUsuariaRS.Item("Ic_PermitirCupomAcertadoParaClienteBloqueado") Else IcPermitirCupomAcertadoParaClienteBloqueado = False

                If (EmpresaUsuariaRS.Item("Ic_ExportarNotaDeEntradaSemCredito") IsNot DBNull.Value) Then IcExportarNotaDeEntradaSemCredito = EmpresaUsuariaRS.Item("Ic_ExportarNotaDeEntradaSemCredito") Else IcExportarNotaDeEntradaSemCredito = False

                If (EmpresaUsuariaRS.Item("Ic_PermitirCupomAcertadoParaClienteBloqueado") IsNot DBNull.Value) Then IcPermitirCupomAcertadoParaClienteBloqueado = EmpresaUsuariaRS.Item("Ic_PermitirCupomAcertadoParaClienteBloqueado") Else IcPermitirCupomAcertadoParaClienteBloqueado = False

                ' These two values are read here, but Limpar does not reset them.
                If (EmpresaUsuariaRS.Item("Cd_IEstRg") IsNot DBNull.Value) Then CdIEstRg = EmpresaUsuariaRS.Item("Cd_IEstRg") Else CdIEstRg = String.Empty
                If (EmpresaUsuariaRS.Item("Nm_EMail") IsNot DBNull.Value) Then NmEMail = EmpresaUsuariaRS.Item("Nm_EMail") Else NmEMail = String.Empty

                ' A non-null value goes straight into the field, and a null one goes through
                ' the property. The flag is cleared at the end either way, so both paths leave
                ' the object in the same state.
                If (EmpresaUsuariaRS.Item("Cd_TipoApuracaoPisCofins") IsNot DBNull.Value) Then _cdTipoApuracaoPisCofins = EmpresaUsuariaRS.Item("Cd_TipoApuracaoPisCofins") Else CdTipoApuracaoPisCofins = 0


                If (EmpresaUsuariaRS.Item("Ds_SerieCertificadoNfe") IsNot DBNull.Value) Then DsSerieCertificadoNfe = EmpresaUsuariaRS.Item("Ds_SerieCertificadoNfe") Else DsSerieCertificadoNfe = String.Empty

                If (EmpresaUsuariaRS.Item("Fl_ControlarLimiteCreditoVendaCheque") IsNot DBNull.Value) Then FlControlarLimiteCreditoVendaCheque = EmpresaUsuariaRS.Item("Fl_ControlarLimiteCreditoVendaCheque") Else FlControlarLimiteCreditoVendaCheque = False

                If (EmpresaUsuariaRS.Item("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") IsNot DBNull.Value) Then QtAbastecimentoPorCupomEmEmissaoAutomatica = EmpresaUsuariaRS.Item("Qt_AbastecimentoPorCupomEmEmissaoAutomatica") Else QtAbastecimentoPorCupomEmEmissaoAutomatica = 0
                If (EmpresaUsuariaRS.Item("No_ModoAjusteKardexComLmc") IsNot DBNull.Value) Then NoModoAjusteKardexComLmc = EmpresaUsuariaRS.Item("No_ModoAjusteKardexComLmc") Else NoModoAjusteKardexComLmc = 0

                If (EmpresaUsuariaRS.Item("Ic_PermitirIncluirChequeTrocoNoTroco") IsNot DBNull.Value) Then IcPermitirIncluirChequeTrocoNoTroco = EmpresaUsuariaRS.Item("Ic_PermitirIncluirChequeTrocoNoTroco") Else IcPermitirIncluirChequeTrocoNoTroco = False

                If (EmpresaUsuariaRS.Item("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") IsNot DBNull.Value) Then IcExigirDataAbastecimentoIgualDataDoCaixa = EmpresaUsuariaRS.Item("Ic_ExigirDataAbastecimentoIgualDataDoCaixa") Else IcExigirDataAbastecimentoIgualDataDoCaixa = False

                If (EmpresaUsuariaRS.Item("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") IsNot DBNull.Value) Then IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = EmpresaUsuariaRS.Item("Ic_UsarDataAberturaCaixaNoLancamentoCaixaGeral") Else IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = False
                If (EmpresaUsuariaRS.Item("Ic_VendeCombustiveis") IsNot DBNull.Value) Then IcVendeCombustiveis = EmpresaUsuariaRS.Item("Ic_VendeCombustiveis") Else IcVendeCombustiveis = False


                If (EmpresaUsuariaRS.Item("No_ModoCalcularAcumuloVeiculo") IsNot DBNull.Value) Then NoModoCalcularAcumuloVeiculo = EmpresaUsuariaRS.Item("No_ModoCalcularAcumuloVeiculo") Else NoModoCalcularAcumuloVeiculo = 0
                If (EmpresaUsuariaRS.Item("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") IsNot DBNull.Value) Then IcAutoConciliarLancamentoCaixaGeralNaInclusao = EmpresaUsuariaRS.Item("Ic_AutoConciliarLancamentoCaixaGeralNaInclusao") Else IcAutoConciliarLancamentoCaixaGeralNaInclusao = False
                ' Integer property despite the Ic prefix, so its DBNull default is 0.
                If (EmpresaUsuariaRS.Item("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") IsNot DBNull.Value) Then IcConcederBrindeSomente1VezParaVeiculoNoDia = EmpresaUsuariaRS.Item("Ic_ConcederBrindeSomente1VezParaVeiculoNoDia") Else IcConcederBrindeSomente1VezParaVeiculoNoDia = 0
                If (EmpresaUsuariaRS.Item("Ic_IncluirSTNoRegistro54DoSintegra") IsNot DBNull.Value) Then IcIncluirSTNoRegistro54DoSintegra = EmpresaUsuariaRS.Item("Ic_IncluirSTNoRegistro54DoSintegra") Else IcIncluirSTNoRegistro54DoSintegra = False
                If (EmpresaUsuariaRS.Item("No_RegraEmissaoVendaCaixa") IsNot DBNull.Value) Then NoRegraEmissaoVendaCaixa = EmpresaUsuariaRS.Item("No_RegraEmissaoVendaCaixa") Else NoRegraEmissaoVendaCaixa = 0
                If (EmpresaUsuariaRS.Item("Qt_DiasPermitidoAbrirCaixaAntigo") IsNot DBNull.Value) Then QtDiasPermitidoAbrirCaixaAntigo = EmpresaUsuariaRS.Item("Qt_DiasPermitidoAbrirCaixaAntigo") Else QtDiasPermitidoAbrirCaixaAntigo = 0

                ' NoCheckSum is the value _validar later compares with the stored one in
                ' Alterar mode. Its setter does not touch FoiAtualizado.
                If (EmpresaUsuariaRS.Item("No_CheckSum") IsNot DBNull.Value) Then NoCheckSum = EmpresaUsuariaRS.Item("No_CheckSum") Else NoCheckSum = 0

            End If

            ' Loading goes through the property setters, and they set the flag. Clearing it
            ' here makes a freshly loaded object report no pending change. This line also runs
            ' when Read found no row and nothing was loaded.
            _icFoiAtualizado = False

        Catch ex As Exception

            ' A missing column or a failed conversion reaches the caller as the same exception.
            ' The flag is then left as the setters set it.
            Throw ex

        Finally

            ' The reader is closed whether the load completes or a conversion throws, so no
            ' open reader is left on BDados.
            If EmpresaUsuariaRS IsNot Nothing Then EmpresaUsuariaRS.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Salva os dados informados
    ''' </summary>
    Friend Sub _salvar()

        ' Failures from validation, the existence test or the DAL all reach the caller unchanged.
        Try

            ' The caller sets the edit mode before saving. Incluir always inserts and Alterar
            ' always updates. Any other value looks the row up by CdPessoaUsuaria first.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then

                ' In Incluir mode _validar skips the stale-row test, so only the zero-key rule can
                ' stop the insert.
                _incluir()

            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

                ' In Alterar mode _validar first compares NoCheckSum with the stored stamp, and
                ' then _alterar writes only if the row differs.
                _alterar()

            Else

                'Teste para não gerar  erro de duplicidade 
                If FabricaDeDados.FabricarEmpresaUsuariaDAL()._existe(BDados, CdPessoaUsuaria) Then
                    ' In this branch NoEdicaoObjeto is neither Incluir nor Alterar, so
                    ' _validar does not compare NoCheckSum with the stored value. The
                    ' existence test only chooses between update and insert by
                    ' CdPessoaUsuaria.
                    _alterar()
                Else
                    ' No row exists for the key, so the object is inserted with the same
                    ' validation as in Incluir mode.
                    _incluir()
                End If


            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Inclui um(a) EmpresaUsuaria 
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            ' The DAL is created before validation runs, so a validation failure costs one factory
            ' call but no database write.
            Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()

            ' Throws ErroValidacaoException when the key is 0 and IcSincronizando is False; the
            ' insert below is then not reached.
            _validar()

            ' There is no existence test before the insert. _salvar runs one only when the
            ' mode is neither Incluir nor Alterar.
            EmpresaUsuariaDAL._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try


    End Function

    ''' <summary>
    ''' Altera um(a) EmpresaUsuaria 
    ''' </summary>
    Friend Function _alterar()

        Try

            ' Validation runs before the database comparison. A stale checksum is therefore
            ' reported even when the comparison would have found nothing to write.
            _validar()

            ' This DAL instance is used only for the update. _registroFoiAlterado reads through
            ' the clone's own _consultar.
            Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()

            'Só altera quando o registro foi alterado
            If _registroFoiAlterado() Then
                ' When every compared property matches the stored row, no update is sent even
                ' if FoiAtualizado is True. That happens, for example, when a value was
                ' changed and then set back.
                EmpresaUsuariaDAL._alterar(BDados, Me)
            End If


        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Exclui um(a) EmpresaUsuaria 
    ''' </summary>
    Friend Sub _excluir()

        Try

            ' The key goes to the DAL without any check, so a 0 key reaches the delete call as it
            ' is.
            Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()

            ' No validation runs here. A zero key is passed to the DAL as it is, and
            ' IcSincronizando has no effect.
            EmpresaUsuariaDAL._excluir(BDados, CdPessoaUsuaria)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' This detects a real difference from the stored row. The decision does not depend on
    ''' FoiAtualizado.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' Holds the reloaded copy that stands for the stored row. It is discarded when the method
        ' returns.
        Dim EmpresaUsuariaBO As EmpresaUsuariaBO

        ' The clone starts as a copy of the values held in memory and is then reloaded from
        ' the database. The comparison below is therefore between this object and the row as
        ' it is stored now; FoiAtualizado plays no part in it. Every compared property is
        ' read by _consultar, so the reload replaces each copied value.
        EmpresaUsuariaBO = _clonarObjeto()
        ' The reload reads the same row because CdPessoaUsuaria was copied into the clone;
        ' without it _consultar would throw on a zero key. If the row no longer exists, Read
        ' returns False and the clone keeps every copied value. The method then reports no
        ' change, and _alterar sends nothing to the DAL.
        EmpresaUsuariaBO._consultar()


        ' True means at least one compared property differs from the stored row. That is the
        ' only case in which _alterar calls the DAL update.
        Return Not _objetoEIgual(EmpresaUsuariaBO)

    End Function

    ''' <summary>
    ''' This copies the settings into a new object on the same BDados, using the setters, so the
    ''' clone reports FoiAtualizado as True. Only the listed properties are copied. NoCheckSum,
    ''' NoEdicaoObjeto, IcSincronizando and the person fields keep the defaults of a new object.
    ''' A new setting must be added here, in _objetoEIgual and in _consultar for a change to it
    ''' to be detected and saved.
    ''' </summary>
    Friend Function _clonarObjeto() As EmpresaUsuariaBO

        ' The clone is built on this object's current BDados, so an earlier DefinirBDados call
        ' also applies to it.
        Dim EmpresaUsuariaBO As New EmpresaUsuariaBO(BDados)

        'O clone 
        With EmpresaUsuariaBO
            ' Each assignment goes through the clone's setter. Because the clone starts with
            ' defaults, any copied value other than 0, False, Nothing or Date.MinValue sets the
            ' clone's FoiAtualizado.
            .TxMora = TxMora
            .TxIss = TxIss
            .FlImpNfFechamento = FlImpNfFechamento
            .NmMensagemBoleta = NmMensagemBoleta
            .DtInicialContEstoque = DtInicialContEstoque
            .QtDiasConCobIns = QtDiasConCobIns
            .TxMaxPerdaSobra = TxMaxPerdaSobra
            .FlCarCob1 = FlCarCob1
            .FlCarCob2 = FlCarCob2
            .FlCarCob3 = FlCarCob3
            .FlBloqAutCredito = FlBloqAutCredito
            .FlCanCredito = FlCanCredito
            .FlProAdmCobranca = FlProAdmCobranca
            .QtCarCob1 = QtCarCob1
            .QtCarCob2 = QtCarCob2
            .QtCarCob3 = QtCarCob3
            .QtBloqAutCredito = QtBloqAutCredito
            .QtCanCredito = QtCanCredito
            .QtProAdmCobranca = QtProAdmCobranca
            .DtUltimaRotinaDiaria = DtUltimaRotinaDiaria
            .FlSempreConsultarCheque = FlSempreConsultarCheque
            .FlEmitirNfServicosDeCupom = FlEmitirNfServicosDeCupom
            .VlChequeMaior = VlChequeMaior
            .QtDiasSemCobrarJuros = QtDiasSemCobrarJuros
            .QtDiasAtrasoPermitirLibCredito = QtDiasAtrasoPermitirLibCredito
            .CdContaContJurosRecebidos = CdContaContJurosRecebidos
            .CdContaContAcreFatura = CdContaContAcreFatura
            .CdContaContDesFatura = CdContaContDesFatura
            .CdContaPerdaEvaporacao = CdContaPerdaEvaporacao
            .VlPadraoLimiteCreditoCliente = VlPadraoLimiteCreditoCliente
            .IcBloquearVendaQuandoEstoqueForNegativo = IcBloquearVendaQuandoEstoqueForNegativo
            ' The clone's _consultar needs this key. It does not matter where the line sits
            ' among the other assignments.
            .CdPessoaUsuaria = CdPessoaUsuaria
            ' Copying the activity code does not copy the cached AtividadeEconomicaBO; the clone
            ' starts with no cached objects.
            .CdAtividadeEconomica = CdAtividadeEconomica
            .CdTipoNfFaturamento = CdTipoNfFaturamento
            .VlDespesaBoleta = VlDespesaBoleta
            .QtSegundosBaixarAbastecimentoSemBaixaAutomatica = QtSegundosBaixarAbastecimentoSemBaixaAutomatica
            .CdContaGerencialInadiplencia = CdContaGerencialInadiplencia
            .IcExigirDigitacaoContasAPagarNotaEntrada = IcExigirDigitacaoContasAPagarNotaEntrada
            .IcExigirDigitacaoContrapartidaDespesa = IcExigirDigitacaoContrapartidaDespesa
            .IcEmpresaPagaComissao = IcEmpresaPagaComissao
            .TxComissaoPadrao = TxComissaoPadrao
            .CdGrupoClientePadrao = CdGrupoClientePadrao
            .IcAceitarChClienteNaoAutorizado = IcAceitarChClienteNaoAutorizado
            .IcAceitarChClienteCreditoADefinir = IcAceitarChClienteCreditoADefinir
            .IcAceitarChPreClienteNaoCadastrado = IcAceitarChPreClienteNaoCadastrado
            .QtMaximaTransfEmbalagem = QtMaximaTransfEmbalagem
            .DsTextoFinalCF = DsTextoFinalCF
            .IcUtilizaTransferenciaEmbalagem = IcUtilizaTransferenciaEmbalagem
            .NoTipoTelaInicialDeVendas = NoTipoTelaInicialDeVendas
            .IcPermitirSelecionarMuitosAbastecimentoNaBaixa = IcPermitirSelecionarMuitosAbastecimentoNaBaixa
            .NoTipoImpressaoBoleta = NoTipoImpressaoBoleta
            .CdBancoEmissaoBoleta = CdBancoEmissaoBoleta
            .TxMargemTransferenciaEmbalagemMinima = TxMargemTransferenciaEmbalagemMinima
            .TxMargemTransferenciaEmbalagemMaxima = TxMargemTransferenciaEmbalagemMaxima
            .IcLancarInadiplenciaPerdidaNoFechamentoDiario = IcLancarInadiplenciaPerdidaNoFechamentoDiario
            .IcAceitarClienteSemCpfOuCnpj = IcAceitarClienteSemCpfOuCnpj
            .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta = VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta
            .IcExigirHodometroNaVenda = IcExigirHodometroNaVenda
            .DsMensagemPDV = DsMensagemPDV
            .IcFazerSangriaDeDinheiroPorLancamento = IcFazerSangriaDeDinheiroPorLancamento
            .IcConfirmarDiferencaGtEcfEmCupons = IcConfirmarDiferencaGtEcfEmCupons
            .IcConfirmarAntesEmitirSegundaViaCupom = IcConfirmarAntesEmitirSegundaViaCupom
            .QtMaximaMostrarAbastecimentosPendentes = QtMaximaMostrarAbastecimentosPendentes
            .QtMaximoAbastecimentoPorCupom = QtMaximoAbastecimentoPorCupom
            .IcAvisarQuandoBaixarAbastAntesAberCaixa = IcAvisarQuandoBaixarAbastAntesAberCaixa
            .DsTituloColunaResumoRecebimentosCaixa = DsTituloColunaResumoRecebimentosCaixa
            .IcPermitirLancamentoManualCaixaGeral = IcPermitirLancamentoManualCaixaGeral
            .CdTipoLanCCBancariaDeposito = CdTipoLanCCBancariaDeposito
            .IcPermitirLancamentoManualContaBanco = IcPermitirLancamentoManualContaBanco
            .NoOpcaoGeracaoMFeMFDNaAberturaDoMes = NoOpcaoGeracaoMFeMFDNaAberturaDoMes
            .IcPermitirDataFuturaCaixaGeral = IcPermitirDataFuturaCaixaGeral
            .IcPermitirGerarSintegraSemFechamentoDiario = IcPermitirGerarSintegraSemFechamentoDiario
            .CdTipoContaAReceberFaturamentoCartaFrete = CdTipoContaAReceberFaturamentoCartaFrete
            .CdTipoContaAReceberFaturamentoVendaCartao = CdTipoContaAReceberFaturamentoVendaCartao
            .CdContaGerencialTaxaVendaComCartao = CdContaGerencialTaxaVendaComCartao
            .CdCrc = CdCrc
            .CdFornecedorContador = CdFornecedorContador
            .TxPis = TxPis
            .TxCofins = TxCofins
            .CdFornecedorEscritorioContabilidade = CdFornecedorEscritorioContabilidade
            .CdContaGerencialEstoque = CdContaGerencialEstoque
            .DsObservacaoChequeEmitido = DsObservacaoChequeEmitido
            .QtCaractersCodigoProdutoBalanca = QtCaractersCodigoProdutoBalanca
            .QtCaracterValorTotalBalanca = QtCaracterValorTotalBalanca
            .QtCaracterPesoBalanca = QtCaracterPesoBalanca
            .DtUltimoFechamentoFiscal = DtUltimoFechamentoFiscal
            .DtUltimoFechamento = DtUltimoFechamento
            .IcBaixarAbastecimentosPafEcf = IcBaixarAbastecimentosPafEcf
            .DsPerfilSped = DsPerfilSped
            .QtDiasCompensacaoChequeLimiteCredito = QtDiasCompensacaoChequeLimiteCredito
            .IcForcarEanProdutoQuandoCadastrado = IcForcarEanProdutoQuandoCadastrado
            .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno = IcObrigatorioAssumirTodosBicosNaTrocaDeTurno
            .CdTipoContaAReceberFaturamentoVale = CdTipoContaAReceberFaturamentoVale
            .DsMensagemFatura = DsMensagemFatura
            .IcBucarClienteQuandoInformarPlaca = IcBucarClienteQuandoInformarPlaca
            .IcExigidoPAFECF = IcExigidoPAFECF
            .DtUltimoVerificacaoAbastecimentoRemanescente = DtUltimoVerificacaoAbastecimentoRemanescente
            ' Copied through the setter, unlike the direct field write that _consultar uses for a
            ' non-null column.
            .CdTipoApuracaoPisCofins = CdTipoApuracaoPisCofins
            .NoMetodoApropriacaoCreditoPisCofins = NoMetodoApropriacaoCreditoPisCofins
            .NoRegimeEscrituracao = NoRegimeEscrituracao
            .IcExportarItemNfeModelo55DeFaturamentoParaSped = IcExportarItemNfeModelo55DeFaturamentoParaSped
            .IcExportaNotaConsumoPisCofins = IcExportaNotaConsumoPisCofins
            .IcPermitidoAjustarRecebimentoPorValor = IcPermitidoAjustarRecebimentoPorValor
            .IcPermitirTransferenciaAbastecimento = IcPermitirTransferenciaAbastecimento
            .IcPermitirAjusteEstoquePorInventario = IcPermitirAjusteEstoquePorInventario
            .IcDetalharRecebimentosFechamentoCaixa = IcDetalharRecebimentosFechamentoCaixa
            .NoTipoRegistroICMS = NoTipoRegistroICMS
            .CdTipoRecebimentoChequeTroco = CdTipoRecebimentoChequeTroco
            .IcEmitirNotaFiscalComValorLiquido = IcEmitirNotaFiscalComValorLiquido
            .NoTipoDescontoPadraoCF = NoTipoDescontoPadraoCF
            .IcPermitirLancamentoContaAPagarSemContrapartida = IcPermitirLancamentoContaAPagarSemContrapartida
            .IcUtilizaCartaoIdentificarCliente = IcUtilizaCartaoIdentificarCliente
            .IcMostrarVencimentoImpressaoCF = IcMostrarVencimentoImpressaoCF
            .IcExigirInclusaoDeDespesaCompraConsumo = IcExigirInclusaoDeDespesaCompraConsumo
            .IcPermitirDescontoItemCF = IcPermitirDescontoItemCF
            .IcPermitirDescontoCF = IcPermitirDescontoCF
            .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro = IcMostrarAbastecimentoPendenteMaisRecentePrimeiro
            .NoTipoSpedPisCofins = NoTipoSpedPisCofins
            ' NoChecksumPAF is copied, but the stale-row stamp NoCheckSum is not.
            .NoChecksumPAF = NoChecksumPAF
            ' IcSincronizado is copied but IcSincronizando is not, so the clone would validate
            ' normally if it were ever saved.
            .IcSincronizado = IcSincronizado
            .IcAceitarEstoqueNegativoNoFechamentoFiscal = IcAceitarEstoqueNegativoNoFechamentoFiscal
            .DsReceitaPadraoPisM205 = DsReceitaPadraoPisM205
            .DsReceitaPadraoCofinsM605 = DsReceitaPadraoCofinsM605
            .IcVerificarCheckSumNoFechamento = IcVerificarCheckSumNoFechamento
            .IcControlarAtivoPassivoEmContaGerencial = IcControlarAtivoPassivoEmContaGerencial
            .DtInicioControleAtivoPassivoEmContaGerencial = DtInicioControleAtivoPassivoEmContaGerencial
            .NoUltimoNsuDeNfe = NoUltimoNsuDeNfe
            .DsSerieCertificadoNfe = DsSerieCertificadoNfe
            .IcFecharCaixaAposReducaoZ = IcFecharCaixaAposReducaoZ
            .QtDiasPermitirMovimentoAposUltimoFechamento = QtDiasPermitirMovimentoAposUltimoFechamento
            .NoTipoTributacaoFederal = NoTipoTributacaoFederal
            .NoModoControleVendaCartao = NoModoControleVendaCartao
            .IcAutoConciliarLancamentoCaixaGeralNaInclusao = IcAutoConciliarLancamentoCaixaGeralNaInclusao
            .IcIncluirSTNoRegistro54DoSintegra = IcIncluirSTNoRegistro54DoSintegra
            .QtDiasPermitidoAbrirCaixaAntigo = QtDiasPermitidoAbrirCaixaAntigo
            .NoTipoRelatorioAnaliticoDoCaixa = NoTipoRelatorioAnaliticoDoCaixa
            .IcConcederBrindeSomente1VezParaVeiculoNoDia = IcConcederBrindeSomente1VezParaVeiculoNoDia
            .IcUtilizaColetaDeSangria = IcUtilizaColetaDeSangria
            .IcImprimirCFComPrecoLiquido = IcImprimirCFComPrecoLiquido
            .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom = IcPorPadraoSelecionarEmissaoAutomaticaDeCupom
            .IcMostrarOpcaoLiberacaoBicoNoPDV = IcMostrarOpcaoLiberacaoBicoNoPDV
            .IcPermitirConciliacaoSeDiaFechado = IcPermitirConciliacaoSeDiaFechado
            .NoModoSangriaEmAcertoAbastecimento = NoModoSangriaEmAcertoAbastecimento
            .NoModoEmissaoAutomaticaAbastecimentoPendente = NoModoEmissaoAutomaticaAbastecimentoPendente
            .IcPerguntarEmitirReducaoZNoFechamentoCaixa = IcPerguntarEmitirReducaoZNoFechamentoCaixa
            .NoModoMostrarPendenciaNoAcertoAbastecimento = NoModoMostrarPendenciaNoAcertoAbastecimento
            .IcUtilizaFluxoDeCaixa = IcUtilizaFluxoDeCaixa
            .IcValidarFechamentoCartaoComCaixasNoFechamento = IcValidarFechamentoCartaoComCaixasNoFechamento
            .DsRNTRC = DsRNTRC
            .FlControlarLimiteCreditoVendaCheque = FlControlarLimiteCreditoVendaCheque
            .QtAbastecimentoPorCupomEmEmissaoAutomatica = QtAbastecimentoPorCupomEmEmissaoAutomatica
            .IcPermitirAlterarNotaFaturamento = IcPermitirAlterarNotaFaturamento
            .NoModoAjusteKardexComLmc = NoModoAjusteKardexComLmc
            .NoRegraEmissaoVendaCaixa = NoRegraEmissaoVendaCaixa
            .IcPermitirIncluirChequeTrocoNoTroco = IcPermitirIncluirChequeTrocoNoTroco
            .IcExigirDataAbastecimentoIgualDataDoCaixa = IcExigirDataAbastecimentoIgualDataDoCaixa
            .IcPermitirSomenteCaixaSequencial1 = IcPermitirSomenteCaixaSequencial1
            .IcExportarNotaDeEntradaSemCredito = IcExportarNotaDeEntradaSemCredito
            .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral = IcUsarDataAberturaCaixaNoLancamentoCaixaGeral
            .NoOpcaoTributacaoReceitaFederal = NoOpcaoTributacaoReceitaFederal
            .IcPermitirCupomAcertadoParaClienteBloqueado = IcPermitirCupomAcertadoParaClienteBloqueado
            ' Last copied property. _objetoEIgual compares the same properties in the same order.
            .NoModoCalcularAcumuloVeiculo = NoModoCalcularAcumuloVeiculo

        End With


        ' The returned clone has not been loaded from the database yet; _registroFoiAlterado
        ' does that next.
        Return EmpresaUsuariaBO

    End Function

    ''' <summary>
    ''' Properties are compared one by one, and the function returns False at the first
    ''' difference. Decimal comparison ignores trailing zeros, so 2.5 equals 2.50. Date
    ''' comparison includes the time of day, so two values on the same day at different times
    ''' differ. String comparison with &lt;&gt; treats Nothing and String.Empty as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal EmpresaUsuariaBO As EmpresaUsuariaBO) As Boolean
        'Use esta função para comparar 
        'EmpresaUsuariaBO neste formato
        With EmpresaUsuariaBO
            ' The argument is the reloaded clone, and Me is the in-memory version about to be
            ' saved. A False result makes _registroFoiAlterado return True.
            If .TxMora <> TxMora Then Return False
            If .TxIss <> TxIss Then Return False
            If .FlImpNfFechamento <> FlImpNfFechamento Then Return False
            If .NmMensagemBoleta <> NmMensagemBoleta Then Return False
            If .DtInicialContEstoque <> DtInicialContEstoque Then Return False
            If .QtDiasConCobIns <> QtDiasConCobIns Then Return False
            If .TxMaxPerdaSobra <> TxMaxPerdaSobra Then Return False
            If .FlCarCob1 <> FlCarCob1 Then Return False
            If .FlCarCob2 <> FlCarCob2 Then Return False
            If .FlCarCob3 <> FlCarCob3 Then Return False
            If .FlBloqAutCredito <> FlBloqAutCredito Then Return False
            If .FlCanCredito <> FlCanCredito Then Return False
            If .FlProAdmCobranca <> FlProAdmCobranca Then Return False
            If .QtCarCob1 <> QtCarCob1 Then Return False
            If .QtCarCob2 <> QtCarCob2 Then Return False
            If .QtCarCob3 <> QtCarCob3 Then Return False
            If .QtBloqAutCredito <> QtBloqAutCredito Then Return False
            If .QtCanCredito <> QtCanCredito Then Return False
            If .QtProAdmCobranca <> QtProAdmCobranca Then Return False
            If .DtUltimaRotinaDiaria <> DtUltimaRotinaDiaria Then Return False
            If .FlSempreConsultarCheque <> FlSempreConsultarCheque Then Return False
            If .FlEmitirNfServicosDeCupom <> FlEmitirNfServicosDeCupom Then Return False
            If .VlChequeMaior <> VlChequeMaior Then Return False
            If .QtDiasSemCobrarJuros <> QtDiasSemCobrarJuros Then Return False
            If .QtDiasAtrasoPermitirLibCredito <> QtDiasAtrasoPermitirLibCredito Then Return False
            If .CdContaContJurosRecebidos <> CdContaContJurosRecebidos Then Return False
            If .CdContaContAcreFatura <> CdContaContAcreFatura Then Return False
            If .CdContaContDesFatura <> CdContaContDesFatura Then Return False
            If .CdContaPerdaEvaporacao <> CdContaPerdaEvaporacao Then Return False
            If .VlPadraoLimiteCreditoCliente <> VlPadraoLimiteCreditoCliente Then Return False
            If .IcBloquearVendaQuandoEstoqueForNegativo <> IcBloquearVendaQuandoEstoqueForNegativo Then Return False
            ' The clone was reloaded by this same key, so the two values match when the row was
            ' found. When it was not found, the clone keeps the copied key, which also matches.
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdAtividadeEconomica <> CdAtividadeEconomica Then Return False
            If .CdTipoNfFaturamento <> CdTipoNfFaturamento Then Return False
            If .VlDespesaBoleta <> VlDespesaBoleta Then Return False
            If .QtSegundosBaixarAbastecimentoSemBaixaAutomatica <> QtSegundosBaixarAbastecimentoSemBaixaAutomatica Then Return False
            If .CdContaGerencialInadiplencia <> CdContaGerencialInadiplencia Then Return False
            If .IcExigirDigitacaoContasAPagarNotaEntrada <> IcExigirDigitacaoContasAPagarNotaEntrada Then Return False
            If .IcExigirDigitacaoContrapartidaDespesa <> IcExigirDigitacaoContrapartidaDespesa Then Return False
            If .IcEmpresaPagaComissao <> IcEmpresaPagaComissao Then Return False
            If .TxComissaoPadrao <> TxComissaoPadrao Then Return False
            If .CdGrupoClientePadrao <> CdGrupoClientePadrao Then Return False
            If .IcAceitarChClienteNaoAutorizado <> IcAceitarChClienteNaoAutorizado Then Return False
            If .IcAceitarChClienteCreditoADefinir <> IcAceitarChClienteCreditoADefinir Then Return False
            If .IcAceitarChPreClienteNaoCadastrado <> IcAceitarChPreClienteNaoCadastrado Then Return False
            If .QtMaximaTransfEmbalagem <> QtMaximaTransfEmbalagem Then Return False
            If .DsTextoFinalCF <> DsTextoFinalCF Then Return False
            If .IcUtilizaTransferenciaEmbalagem <> IcUtilizaTransferenciaEmbalagem Then Return False
            If .NoTipoTelaInicialDeVendas <> NoTipoTelaInicialDeVendas Then Return False
            If .IcPermitirSelecionarMuitosAbastecimentoNaBaixa <> IcPermitirSelecionarMuitosAbastecimentoNaBaixa Then Return False
            If .NoTipoImpressaoBoleta <> NoTipoImpressaoBoleta Then Return False
            If .CdBancoEmissaoBoleta <> CdBancoEmissaoBoleta Then Return False
            If .TxMargemTransferenciaEmbalagemMinima <> TxMargemTransferenciaEmbalagemMinima Then Return False
            If .TxMargemTransferenciaEmbalagemMaxima <> TxMargemTransferenciaEmbalagemMaxima Then Return False
            If .IcLancarInadiplenciaPerdidaNoFechamentoDiario <> IcLancarInadiplenciaPerdidaNoFechamentoDiario Then Return False
            If .IcAceitarClienteSemCpfOuCnpj <> IcAceitarClienteSemCpfOuCnpj Then Return False
            If .VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta <> VlContaAReceberAbaixoDesteDeveraCobrarDespesaBoleta Then Return False
            If .IcExigirHodometroNaVenda <> IcExigirHodometroNaVenda Then Return False
            If .DsMensagemPDV <> DsMensagemPDV Then Return False
            If .IcFazerSangriaDeDinheiroPorLancamento <> IcFazerSangriaDeDinheiroPorLancamento Then Return False
            If .IcConfirmarDiferencaGtEcfEmCupons <> IcConfirmarDiferencaGtEcfEmCupons Then Return False
            If .IcConfirmarAntesEmitirSegundaViaCupom <> IcConfirmarAntesEmitirSegundaViaCupom Then Return False
            If .QtMaximaMostrarAbastecimentosPendentes <> QtMaximaMostrarAbastecimentosPendentes Then Return False
            If .QtMaximoAbastecimentoPorCupom <> QtMaximoAbastecimentoPorCupom Then Return False
            If .IcAvisarQuandoBaixarAbastAntesAberCaixa <> IcAvisarQuandoBaixarAbastAntesAberCaixa Then Return False
            If .DsTituloColunaResumoRecebimentosCaixa <> DsTituloColunaResumoRecebimentosCaixa Then Return False
            If .IcPermitirLancamentoManualCaixaGeral <> IcPermitirLancamentoManualCaixaGeral Then Return False
            If .CdTipoLanCCBancariaDeposito <> CdTipoLanCCBancariaDeposito Then Return False
            If .IcPermitirLancamentoManualContaBanco <> IcPermitirLancamentoManualContaBanco Then Return False
            If .NoOpcaoGeracaoMFeMFDNaAberturaDoMes <> NoOpcaoGeracaoMFeMFDNaAberturaDoMes Then Return False
            If .IcPermitirDataFuturaCaixaGeral <> IcPermitirDataFuturaCaixaGeral Then Return False
            If .IcPermitirGerarSintegraSemFechamentoDiario <> IcPermitirGerarSintegraSemFechamentoDiario Then Return False
            If .CdTipoContaAReceberFaturamentoCartaFrete <> CdTipoContaAReceberFaturamentoCartaFrete Then Return False
            If .CdTipoContaAReceberFaturamentoVendaCartao <> CdTipoContaAReceberFaturamentoVendaCartao Then Return False
            If .CdContaGerencialTaxaVendaComCartao <> CdContaGerencialTaxaVendaComCartao Then Return False
            If .CdCrc <> CdCrc Then Return False
            If .CdFornecedorContador <> CdFornecedorContador Then Return False
            If .TxPis <> TxPis Then Return False
            If .TxCofins <> TxCofins Then Return False
            If .CdFornecedorEscritorioContabilidade <> CdFornecedorEscritorioContabilidade Then Return False
            If .CdContaGerencialEstoque <> CdContaGerencialEstoque Then Return False
            If .DsObservacaoChequeEmitido <> DsObservacaoChequeEmitido Then Return False
            If .QtCaractersCodigoProdutoBalanca <> QtCaractersCodigoProdutoBalanca Then Return False
            If .QtCaracterValorTotalBalanca <> QtCaracterValorTotalBalanca Then Return False
            If .QtCaracterPesoBalanca <> QtCaracterPesoBalanca Then Return False
            If .DtUltimoFechamentoFiscal <> DtUltimoFechamentoFiscal Then Return False
            If .DtUltimoFechamento <> DtUltimoFechamento Then Return False
            If .IcBaixarAbastecimentosPafEcf <> IcBaixarAbastecimentosPafEcf Then Return False
            If .DsPerfilSped <> DsPerfilSped Then Return False
            If .QtDiasCompensacaoChequeLimiteCredito <> QtDiasCompensacaoChequeLimiteCredito Then Return False
            If .IcForcarEanProdutoQuandoCadastrado <> IcForcarEanProdutoQuandoCadastrado Then Return False
            If .IcObrigatorioAssumirTodosBicosNaTrocaDeTurno <> IcObrigatorioAssumirTodosBicosNaTrocaDeTurno Then Return False
            If .CdTipoContaAReceberFaturamentoVale <> CdTipoContaAReceberFaturamentoVale Then Return False
            If .DsMensagemFatura <> DsMensagemFatura Then Return False
            If .IcBucarClienteQuandoInformarPlaca <> IcBucarClienteQuandoInformarPlaca Then Return False
            If .IcExigidoPAFECF <> IcExigidoPAFECF Then Return False
            If .DtUltimoVerificacaoAbastecimentoRemanescente <> DtUltimoVerificacaoAbastecimentoRemanescente Then Return False
            ' Compared like the rest, even though _consultar may have filled this field directly
            ' instead of through the setter.
            If .CdTipoApuracaoPisCofins <> CdTipoApuracaoPisCofins Then Return False
            If .NoMetodoApropriacaoCreditoPisCofins <> NoMetodoApropriacaoCreditoPisCofins Then Return False
            If .NoRegimeEscrituracao <> NoRegimeEscrituracao Then Return False
            If .IcExportarItemNfeModelo55DeFaturamentoParaSped <> IcExportarItemNfeModelo55DeFaturamentoParaSped Then Return False
            If .IcExportaNotaConsumoPisCofins <> IcExportaNotaConsumoPisCofins Then Return False
            If .IcPermitidoAjustarRecebimentoPorValor <> IcPermitidoAjustarRecebimentoPorValor Then Return False
            If .IcPermitirTransferenciaAbastecimento <> IcPermitirTransferenciaAbastecimento Then Return False
            If .IcPermitirAjusteEstoquePorInventario <> IcPermitirAjusteEstoquePorInventario Then Return False
            If .IcDetalharRecebimentosFechamentoCaixa <> IcDetalharRecebimentosFechamentoCaixa Then Return False
            If .NoTipoRegistroICMS <> NoTipoRegistroICMS Then Return False
            If .CdTipoRecebimentoChequeTroco <> CdTipoRecebimentoChequeTroco Then Return False
            If .IcEmitirNotaFiscalComValorLiquido <> IcEmitirNotaFiscalComValorLiquido Then Return False
            If .NoTipoDescontoPadraoCF <> NoTipoDescontoPadraoCF Then Return False
            If .IcPermitirLancamentoContaAPagarSemContrapartida <> IcPermitirLancamentoContaAPagarSemContrapartida Then Return False
            If .IcUtilizaCartaoIdentificarCliente <> IcUtilizaCartaoIdentificarCliente Then Return False
            If .IcMostrarVencimentoImpressaoCF <> IcMostrarVencimentoImpressaoCF Then Return False
            If .IcExigirInclusaoDeDespesaCompraConsumo <> IcExigirInclusaoDeDespesaCompraConsumo Then Return False
            If .IcPermitirDescontoItemCF <> IcPermitirDescontoItemCF Then Return False
            If .IcPermitirDescontoCF <> IcPermitirDescontoCF Then Return False
            If .IcMostrarAbastecimentoPendenteMaisRecentePrimeiro <> IcMostrarAbastecimentoPendenteMaisRecentePrimeiro Then Return False
            If .NoTipoSpedPisCofins <> NoTipoSpedPisCofins Then Return False
            ' Compared as a setting. The stale-row stamp NoCheckSum is not in this list.
            If .NoChecksumPAF <> NoChecksumPAF Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .IcAceitarEstoqueNegativoNoFechamentoFiscal <> IcAceitarEstoqueNegativoNoFechamentoFiscal Then Return False
            If .DsReceitaPadraoPisM205 <> DsReceitaPadraoPisM205 Then Return False
            If .DsReceitaPadraoCofinsM605 <> DsReceitaPadraoCofinsM605 Then Return False
            If .IcVerificarCheckSumNoFechamento <> IcVerificarCheckSumNoFechamento Then Return False
            If .IcControlarAtivoPassivoEmContaGerencial <> IcControlarAtivoPassivoEmContaGerencial Then Return False
            If .DtInicioControleAtivoPassivoEmContaGerencial <> DtInicioControleAtivoPassivoEmContaGerencial Then Return False
            If .NoUltimoNsuDeNfe <> NoUltimoNsuDeNfe Then Return False
            If .DsSerieCertificadoNfe <> DsSerieCertificadoNfe Then Return False
            If .IcFecharCaixaAposReducaoZ <> IcFecharCaixaAposReducaoZ Then Return False
            If .QtDiasPermitirMovimentoAposUltimoFechamento <> QtDiasPermitirMovimentoAposUltimoFechamento Then Return False
            If .NoTipoTributacaoFederal <> NoTipoTributacaoFederal Then Return False
            If .NoModoControleVendaCartao <> NoModoControleVendaCartao Then Return False
            If .IcAutoConciliarLancamentoCaixaGeralNaInclusao <> IcAutoConciliarLancamentoCaixaGeralNaInclusao Then Return False
            If .IcIncluirSTNoRegistro54DoSintegra <> IcIncluirSTNoRegistro54DoSintegra Then Return False
            If .QtDiasPermitidoAbrirCaixaAntigo <> QtDiasPermitidoAbrirCaixaAntigo Then Return False
            If .NoTipoRelatorioAnaliticoDoCaixa <> NoTipoRelatorioAnaliticoDoCaixa Then Return False
            ' Integer comparison, so stored 2 and in-memory 1 count as different values.
            If .IcConcederBrindeSomente1VezParaVeiculoNoDia <> IcConcederBrindeSomente1VezParaVeiculoNoDia Then Return False
            If .IcUtilizaColetaDeSangria <> IcUtilizaColetaDeSangria Then Return False
            If .IcImprimirCFComPrecoLiquido <> IcImprimirCFComPrecoLiquido Then Return False
            If .IcPorPadraoSelecionarEmissaoAutomaticaDeCupom <> IcPorPadraoSelecionarEmissaoAutomaticaDeCupom Then Return False
            If .IcMostrarOpcaoLiberacaoBicoNoPDV <> IcMostrarOpcaoLiberacaoBicoNoPDV Then Return False
            If .IcPermitirConciliacaoSeDiaFechado <> IcPermitirConciliacaoSeDiaFechado Then Return False
            If .NoModoSangriaEmAcertoAbastecimento <> NoModoSangriaEmAcertoAbastecimento Then Return False
            If .NoModoEmissaoAutomaticaAbastecimentoPendente <> NoModoEmissaoAutomaticaAbastecimentoPendente Then Return False
            If .IcPerguntarEmitirReducaoZNoFechamentoCaixa <> IcPerguntarEmitirReducaoZNoFechamentoCaixa Then Return False
            If .NoModoMostrarPendenciaNoAcertoAbastecimento <> NoModoMostrarPendenciaNoAcertoAbastecimento Then Return False
            If .IcUtilizaFluxoDeCaixa <> IcUtilizaFluxoDeCaixa Then Return False
            If .IcValidarFechamentoCartaoComCaixasNoFechamento <> IcValidarFechamentoCartaoComCaixasNoFechamento Then Return False
            If .DsRNTRC <> DsRNTRC Then Return False
            If .FlControlarLimiteCreditoVendaCheque <> FlControlarLimiteCreditoVendaCheque Then Return False
            If .QtAbastecimentoPorCupomEmEmissaoAutomatica <> QtAbastecimentoPorCupomEmEmissaoAutomatica Then Return False
            If .IcPermitirAlterarNotaFaturamento <> IcPermitirAlterarNotaFaturamento Then Return False
            If .NoModoAjusteKardexComLmc <> NoModoAjusteKardexComLmc Then Return False
            If .NoRegraEmissaoVendaCaixa <> NoRegraEmissaoVendaCaixa Then Return False
            If .IcPermitirIncluirChequeTrocoNoTroco <> IcPermitirIncluirChequeTrocoNoTroco Then Return False
            If .IcExigirDataAbastecimentoIgualDataDoCaixa <> IcExigirDataAbastecimentoIgualDataDoCaixa Then Return False
            If .IcPermitirSomenteCaixaSequencial1 <> IcPermitirSomenteCaixaSequencial1 Then Return False
            If .IcExportarNotaDeEntradaSemCredito <> IcExportarNotaDeEntradaSemCredito Then Return False
            If .IcUsarDataAberturaCaixaNoLancamentoCaixaGeral <> IcUsarDataAberturaCaixaNoLancamentoCaixaGeral Then Return False
            If .NoOpcaoTributacaoReceitaFederal <> NoOpcaoTributacaoReceitaFederal Then Return False
            If .IcPermitirCupomAcertadoParaClienteBloqueado <> IcPermitirCupomAcertadoParaClienteBloqueado Then Return False
            If .NoModoCalcularAcumuloVeiculo <> NoModoCalcularAcumuloVeiculo Then Return False
        End With

        ' Reaching this line means every listed property matches. Properties outside the list,
        ' such as NoCheckSum, NoAtualizacao and the person fields, never make two objects
        ' differ.
        Return True


    End Function

    ''' <summary>
    ''' Private helper. It passes this object's BDados to the given DAL's identifier query and
    ''' returns the Integer that query gives back.
    ''' </summary>
    Private Function _consultarIdentificadorEmpresaUsuaria(ByRef dal As IEmpresaUsuariaDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

    ''' <summary>
    ''' Each call returns a new ProdutoTransferenciaBO on BDados. No instance is kept between
    ''' calls.
    ''' </summary>
    Private Function _produtoTransferenciaBO() As ProdutoTransferenciaBO
        Return New ProdutoTransferenciaBO(BDados)
    End Function

    ''' <summary>
    ''' Like _produtoTransferenciaBO, each call returns a new ItemTransfEmbalagemBO on BDados.
    ''' </summary>
    Private Function _itemTransfEmbalagemBO() As ItemTransfEmbalagemBO
        Return New ItemTransfEmbalagemBO(BDados)
    End Function


    ''' <summary>
    ''' Unlike the other person fields, this setter does not mark FoiAtualizado.
    ''' </summary>
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal value As String)
            ' A plain store. Assigning a different document number leaves FoiAtualizado as it was,
            ' whether the value comes from _consultar or from a caller.
            _cdCgcCpf = value
        End Set
    End Property

    ''' <summary>
    ''' Read from Nm_Fantasia with the other person fields. The setter tracks changes, but the
    ''' property is outside the clone and the comparison, so a change here alone never leads to an
    ''' update in Alterar mode.
    ''' </summary>
    Public Property NmFantasia() As String
        Get
            Return _nmFantasia
        End Get
        Set(ByVal value As String)
            If _nmFantasia <> value Then
                _nmFantasia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Nm_Pessoa. It is tracked by the setter but is not compared, so editing it does not
    ''' by itself cause a write.
    ''' </summary>
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            If _nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Cd_IEstRg. It is tracked by the setter, is not compared, and is not reset by
    ''' Limpar.
    ''' </summary>
    Public Property CdIEstRg() As String
        Get
            Return _cdIEstRg
        End Get
        Set(ByVal value As String)
            If _cdIEstRg <> value Then
                _cdIEstRg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read from Nm_EMail. It is tracked by the setter, is not compared, and is not reset by
    ''' Limpar.
    ''' </summary>
    Public Property NmEMail() As String
        Get
            Return _nmEMail
        End Get
        Set(ByVal value As String)
            If _nmEMail <> value Then
                _nmEMail = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' BDados is opened around the lookup and closed in Finally, including when the lookup
    ''' throws. The PessoaBO is returned after FecharConexao has run.
    ''' </summary>
    Public Function Pessoa(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        Try
            ' AbrirConexao sits inside Try, so FecharConexao in Finally runs even if opening
            ' fails.
            BDados.AbrirConexao()
            Return _obterPessoa(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same open and close pattern as Pessoa. The connection is closed before the caller
    ''' receives the AtividadeEconomicaBO.
    ''' </summary>
    Public Function AtividadeEconomica(Optional ByVal IcRefresh As Boolean = False) As AtividadeEconomicaBO
        Try
            ' The cache decision and the activity-code check both run while the connection is
            ' open.
            BDados.AbrirConexao()
            Return _obterAtividadeEconomica(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' This opens BDados for the DAL query and closes it in Finally. A zero CdPessoaUsuaria
    ''' throws before the query, and the connection is still closed.
    ''' </summary>
    Public Function ExisteControleResponsabilidadePorTrocaTurno() As Boolean
        Try
            ' The zero-key check inside _existeControleResponsabilidadePorTrocaTurno runs after
            ' the connection is opened, so that error also passes through Finally.
            BDados.AbrirConexao()
            Return _existeControleResponsabilidadePorTrocaTurno()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same open and close pattern as ExisteControleResponsabilidadePorTrocaTurno. The query
    ''' uses the CdPessoaUsuaria passed in.
    ''' </summary>
    Public Function ExisteControleResponsabilidadePorDesbloqueioDeBico(ByVal CdPessoaUsuaria As Integer) As Boolean
        Try
            BDados.AbrirConexao()
            ' Unlike the Friend version, this passes the argument to the DAL without checking it
            ' for 0.
            Return FabricaDeDados.FabricarEmpresaUsuariaDAL()._existeControleResponsabilidadePorDesbloqueioDeBico(BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Returns the cached PessoaBO, or reloads it for CdPessoaUsuaria. BDados must be open if a
    ''' load happens, and Pessoa opens it.
    ''' </summary>
    Friend Function _obterPessoa(Optional ByVal IcRefresh As Boolean = False) As PessoaBO

        ' The cached PessoaBO is rebuilt when none exists or when Contexto.IdConexao differs
        ' from the id recorded at the last rebuild. _obterAtividadeEconomica keeps its own
        ' recorded id.
        If _PessoaBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
            ' The new PessoaBO is built on the current BDados, so a DefinirBDados call counts from
            ' the next rebuild onward.
            _PessoaBO = New PessoaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' The key test comes after the cache step. A call with a zero key may already have
        ' replaced the cached object with a new, unloaded one before it throws.
        If CdPessoaUsuaria = 0 Then
            Dim msg As String = String.Empty
            ' Inside this branch the key is already known to be 0, so msg is always
            ' "CdPessoaUsuaria".
            If CdPessoaUsuaria = 0 Then msg = "CdPessoaUsuaria"
            Throw New Exception(" 'Na EmpresaUsuaria ' quando foi pesquisar pessoa não foi informado o código " & msg)
        End If


        ' With IcRefresh False, the cached object is returned without a database read as long
        ' as its CdPessoa still equals CdPessoaUsuaria. A different key reloads the same
        ' instance in place.
        If IcRefresh = False Then
            ' Example: a cached CdPessoa of 15 with CdPessoaUsuaria 15 returns at once, while
            ' CdPessoaUsuaria 16 falls through to a reload of the same instance.
            If CdPessoaUsuaria = _PessoaBO.CdPessoa Then
                Return _PessoaBO
            End If
        End If

        Try
            With _PessoaBO
                ' The key is set on the cached instance and then its _consultar is called, so the
                ' instance is reused rather than replaced.
                .CdPessoa = CdPessoaUsuaria
                ._consultar()
            End With
        Catch ex As Exception
            ' Dropping the cache on failure makes the next call build a new PessoaBO instead
            ' of reusing one whose load did not finish.
            _PessoaBO = Nothing
            Throw ex
        End Try

        ' On success the same instance stays cached for the next call.
        Return _PessoaBO
    End Function

    Friend Function _obterAtividadeEconomica(Optional ByVal IcRefresh As Boolean = False) As AtividadeEconomicaBO

        ' Same cache rule as _obterPessoa, with its own recorded connection id.
        If _AtividadeEconomicaBO Is Nothing Or _idConexaoCarregadaAtividadeEconomica <> Contexto.IdConexao Then
            ' The new AtividadeEconomicaBO is built on the current BDados, and the recorded
            ' connection id is updated at once.
            _AtividadeEconomicaBO = New AtividadeEconomicaBO(BDados)
            _idConexaoCarregadaAtividadeEconomica = Contexto.IdConexao
        End If

        ' Comparing with String.Empty is also True when CdAtividadeEconomica is Nothing, so
        ' both count as "not informed". The cache step above has already run by this point.
        If CdAtividadeEconomica = String.Empty Then
            Dim msg As String = String.Empty
            ' Inside this branch the code is already known to be empty, so msg is always
            ' "CdAtividadeEconomicaUsuaria".
            If CdAtividadeEconomica = String.Empty Then msg = "CdAtividadeEconomicaUsuaria"
            Throw New Exception(" 'Na EmpresaUsuaria ' quando foi pesquisar AtividadeEconomica não foi informado o código " & msg)
        End If


        ' Without a refresh, the cached object is reused only while its code equals
        ' CdAtividadeEconomica.
        If IcRefresh = False Then
            ' Example: cached code "A" and CdAtividadeEconomica "A" return without a query, while
            ' "B" reloads the same instance with the new code.
            If CdAtividadeEconomica = _AtividadeEconomicaBO.CdAtividadeEconomica Then
                Return _AtividadeEconomicaBO
            End If
        End If

        Try
            With _AtividadeEconomicaBO
                ' The code is set on the cached instance before its _consultar is called, so the
                ' load reuses that instance.
                .CdAtividadeEconomica = CdAtividadeEconomica
                ._consultar()
            End With
        Catch ex As Exception
            ' Dropping the cache on failure makes the next call build a new
            ' AtividadeEconomicaBO.
            _AtividadeEconomicaBO = Nothing
            Throw ex
        End Try

        ' The reloaded instance stays cached for later calls.
        Return _AtividadeEconomicaBO
    End Function

    ''' <summary>
    ''' The key is required because the value is re-read from the row for CdPessoaUsuaria rather
    ''' than taken from memory.
    ''' </summary>
    Friend Function _obterUltimoNSUNfe(Optional ByVal IcRefresh As Boolean = False) As Integer

        ' This check raises its own message before _consultar could raise a different one for the
        ' same 0.
        If CdPessoaUsuaria = 0 Then
            Dim msg As String = String.Empty
            If CdPessoaUsuaria = 0 Then msg = "CdPessoaUsuaria"
            Throw New Exception(" 'Na EmpresaUsuaria ' quando foi pesquisar No_UltimoNSUNfe não foi informado o código " & msg)
        End If


        Try

            ' This reloads the whole object from the database. Every property read by
            ' _consultar is overwritten, edits not yet saved are lost, and FoiAtualizado is
            ' cleared. The number returned is the stored NoUltimoNsuDeNfe, not a value set in
            ' memory before the call.
            With Me
                ' The key is assigned to itself, so the setter sees equal values and changes
                ' nothing.
                .CdPessoaUsuaria = CdPessoaUsuaria
                ._consultar()
            End With
        Catch ex As Exception
            ' A failed reload also drops the cached PessoaBO, so the next Pessoa or _obterPessoa
            ' call builds a new one.
            _PessoaBO = Nothing
            Throw ex
        End Try

        ' Reached only after a reload. If no row was found, this is whatever NoUltimoNsuDeNfe
        ' already held.
        Return NoUltimoNsuDeNfe
    End Function


    ''' <summary>
    ''' Needs a non-zero CdPessoaUsuaria and an open BDados; the public wrapper opens it.
    ''' </summary>
    Friend Function _existeControleResponsabilidadePorTrocaTurno() As Boolean

        ' Checked before the DAL is created, so a 0 key never reaches the query.
        If CdPessoaUsuaria = 0 Then
            Dim msg As String = String.Empty
            If CdPessoaUsuaria = 0 Then msg = "CdPessoaUsuaria"
            Throw New Exception(" 'Na EmpresaUsuaria ' quando foi pesquisar ExisteControleResponsabilidadePorTrocaTurno não foi informado o código " & msg)
        End If

        ' The DAL receives BDados and the non-zero key and answers with a Boolean, which is
        ' returned as it is.
        Dim dal As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()
        Return dal._existeControleResponsabilidadePorTrocaTurno(BDados, CdPessoaUsuaria)

    End Function

    ''' <summary>
    ''' Needs a non-zero CdPessoaUsuaria and an open BDados; the public wrapper opens it.
    ''' </summary>
    Friend Function _existeControleResponsabilidadePorDesbloqueioDeBico() As Boolean

        ' Same guard as the shift-change check, with its own message.
        If CdPessoaUsuaria = 0 Then
            Dim msg As String = String.Empty
            If CdPessoaUsuaria = 0 Then msg = "CdPessoaUsuaria"
            Throw New Exception(" 'Na EmpresaUsuaria ' quando foi pesquisar ExisteControleResponsabilidadePorDesbloqueioDeBico não foi informado o código " & msg)
        End If

        ' The DAL receives BDados and the non-zero key, and its Boolean is returned as it is.
        Dim dal As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()
        Return dal._existeControleResponsabilidadePorDesbloqueioDeBico(BDados, CdPessoaUsuaria)

    End Function


    ''' <summary>
    ''' This returns String.Empty when no monitoring row exists or when the delay is within the
    ''' limit; otherwise it returns a message for the user. The limit is exclusive, so exactly
    ''' QtMaximoMinutosPermitido minutes still passes. Unlike
    ''' _obterTempoEmMinutosDesdeAUltimaSincronizacao, it does not look at
    ''' IcUtilizaSincronizacao.
    ''' </summary>
    Friend Function _validarSeTemMuitoTempoSemSincronizar(ByVal IdCliente As Integer, ByVal QtMaximoMinutosPermitido As Integer) As String

        ' The instance created by New is replaced on the next line by the result of
        ' _obterMonitoramento, which may be Nothing.
        Dim monitoramentoVO As New Comum.MonitoramentoVO

        monitoramentoVO = _obterMonitoramento(IdCliente)

        ' With no monitoring row there is nothing to compare, and the check passes.
        If Not monitoramentoVO Is Nothing Then
            ' Strictly greater: with QtMaximoMinutosPermitido 60, a count of 60 passes and 61
            ' returns the message.
            If monitoramentoVO.QtMinutosUltimaSincronizacao > QtMaximoMinutosPermitido Then

                ' Hours are the whole hours elapsed (Math.Floor), and the minutes are what
                ' remains after those hours. For example, 130 minutes gives 130 / 60 ≈ 2.17,
                ' which gives 2; 130 − 120 = 10, shown as "02:10". 170 minutes gives 2.83,
                ' which gives 2, with 50 minutes left, shown as "02:50".
                Dim HorasSemSincronizar As Long = CLng(Math.Floor(monitoramentoVO.QtMinutosUltimaSincronizacao / 60))
                ' Subtracting the whole hours leaves 0 to 59 minutes for any non-negative count.
                Dim MinutosSemSincronizar As Long = CLng(monitoramentoVO.QtMinutosUltimaSincronizacao - (HorasSemSincronizar * 60))

                ' The "00" format pads to at least two digits, so 5 hours shows as "05".
                ' Counts above 99 show all their digits.
                Return "Alteração não permitida, por segurança é obrigatório que o banco esteja sincronizado, há " _
                    & Format(HorasSemSincronizar, "00") _
                    & ":" & Format(MinutosSemSincronizar, "00") _
                    & "(hora:minuto) sem sincronizar."
            End If

        End If

        ' An empty string means success, so callers test for String.Empty rather than Nothing.
        Return String.Empty

    End Function

    ''' <summary>
    ''' This returns the minutes since the last synchronization only when a monitoring row
    ''' exists and IcUtilizaSincronizacao is True.
    ''' </summary>
    Friend Function _obterTempoEmMinutosDesdeAUltimaSincronizacao(ByVal IdCliente As Integer) As Long

        ' As in the check above, the New instance is replaced at once by the looked-up one, which
        ' may be Nothing.
        Dim monitoramentoVO As New Comum.MonitoramentoVO

        monitoramentoVO = _obterMonitoramento(IdCliente)

        If Not monitoramentoVO Is Nothing Then
            ' A row that reports synchronization as not in use yields -9999 even if it carries a
            ' minute count.
            If monitoramentoVO.IcUtilizaSincronizacao Then
                ' The minute count is returned as Long.
                Return monitoramentoVO.QtMinutosUltimaSincronizacao
            End If
        End If

        ' -9999 marks "no monitoring row, or synchronization not in use". Callers must test
        ' for it before treating the result as a number of minutes, because it would pass any
        ' "at most N minutes" check.
        Return -9999

    End Function

    ''' <summary>
    ''' This raises one ErroValidacaoException listing every rule that failed. It returns
    ''' normally when all rules pass or when IcSincronizando is set.
    ''' </summary>
    Private Sub _validar()
        ' The DAL is needed only for the checksum query in Alterar mode.
        Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()

        ' Collects every finding, so the caller sees all failed rules in one exception.
        Dim ExValidacao As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' While IcSincronizando is True every rule is skipped, including the zero-key rule and
        ' the checksum rule. Such an object is saved without any checks.
        If IcSincronizando Then
            Exit Sub
        End If

        ' Stays 0 outside Alterar mode, where it is not read.
        Dim NoCheckSumNoBanco As Integer

        ' This check applies only in Alterar mode. NoCheckSum holds the value read by the last
        ' _consultar. If the stored value differs, the row changed after this object was
        ' loaded, and the save is refused until the object is reloaded.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

            ' The stored checksum is read before the key test further down. In Alterar mode, a
            ' zero CdPessoaUsuaria therefore still reaches the DAL once before the
            ' "Obrigatório" error is added.
            NoCheckSumNoBanco = EmpresaUsuariaDAL._obterNoCheckSum(BDados, CdPessoaUsuaria)

            ' Example: _consultar read 7. If _obterNoCheckSum now returns 8, then 8 <> 7 adds the
            ' error; if it returns 7, the rule passes.
            If NoCheckSumNoBanco <> NoCheckSum Then
                ExValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True

            End If

        End If


        ' Checked in every mode, after the checksum rule. In Alterar mode with key 0, both
        ' findings can be reported together.
        If CdPessoaUsuaria = 0 Then
            ExValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If


        ' All findings are collected before anything is thrown. Both current rules report
        ' under the name "CdPessoaUsuaria".
        If icErro Then
            ' The message includes the key, for example "Erro na validação da EmpresaUsuaria 0"
            ' when it is missing. The second argument is Nothing.
            Throw New ErroValidacaoException(String.Format("Erro na validação da EmpresaUsuaria {0}", CdPessoaUsuaria.ToString), Nothing, ExValidacao)
        End If

    End Sub

#End Region

#Region " Método não mais utilizados "

    ''' <summary>
    ''' This builds an ItemTransfEmbalagemBO that takes units of the product in CdProdutoBaixa
    ''' and enters them into ProdutoBO. The size comes from ProdutoBO's stock and
    ''' QtUnidadeVenda, and the factor from the automatic transfer rule for ProdutoBO.
    ''' </summary>
    Friend Function _transferenciaAutomaticaEmbalagem(ByRef BDados As BancoDeDados, ByRef ProdutoBO As ProdutoBO, ByRef QtUnidadeVenda As Decimal, Optional ByVal DtTransferencia As Date = Nothing) As Boolean

        ' An omitted date arrives as Date.MinValue, which is VB's Nothing for Date, and is
        ' replaced by Now. Now includes the time of day.
        If DtTransferencia = Nothing Then
            DtTransferencia = Now()
        End If

        ' The transfer rule object is built on this object's BDados through the helper, not on the
        ' BDados argument.
        Dim TransferenciaBO As ProdutoTransferenciaBO = _produtoTransferenciaBO()

        With TransferenciaBO
            ' These three values are set on the rule object before its _consultar runs.
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProdutoEntrada = ProdutoBO.CdProduto
            .IcTransferenciaAutomatica = True
            ._consultar()
        End With

        ' When CdProdutoBaixa is 0 after the lookup, no item is built and the method still returns
        ' True.
        If TransferenciaBO.CdProdutoBaixa <> 0 Then

            ' A new ItemTransfEmbalagemBO on this object's BDados, configured and saved inside the
            ' With block.
            With _itemTransfEmbalagemBO()
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdProdutoBaixa = TransferenciaBO.CdProdutoBaixa
                ' The units taken are the shortfall divided by the factor, rounded half to
                ' even, plus one. Example: QtEstoque 2, QtUnidadeVenda 5, factor 12 gives (2 −
                ' 5) / 12 = −0.25. Times −1 that is 0.25, which rounds to 0, plus 1 gives 1.
                ' With stock 0 and a sale of 30, the quotient is 2.5, which rounds to 2 (not
                ' 3), giving 3.
                .QtUnidadeBaixa = Math.Round(((ProdutoBO.QtEstoque - QtUnidadeVenda) / TransferenciaBO.QtFatorMultiplicacao) * -1, 0) + 1
                .CdProdutoEntrada = ProdutoBO.CdProduto
                ' The entry quantity is the number of units taken times the same factor.
                ' Continuing the examples above, 1 × 12 = 12 and 3 × 12 = 36, which covers the
                ' shortfall of 30.
                .QtUnidadeEntrada = .QtUnidadeBaixa * TransferenciaBO.QtFatorMultiplicacao
                ' When stock already exceeds the sale, the quantity can come out as 0 or less:
                ' stock 20, sale 5 and factor 12 give (15 / 12) × −1 = −1.25, which rounds to −1,
                ' plus 1 gives 0. _incluir is still called with that value.
                ._incluir()
            End With

        End If

        ' True on every path that does not throw.
        Return True

    End Function

#End Region

#Region " Métodos relacionados ao Sincronização"

    ''' <summary>
    ''' This returns Nothing when the query finds no row. Null columns read as False and 0, so a
    ''' row with a null minute count looks like a database that has just synchronized.
    ''' </summary>
    Friend Function _obterMonitoramento(ByRef IdCliente As Integer) As Comum.MonitoramentoVO

        Dim empresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()
        Dim monitoramentoRS As Common.DbDataReader = Nothing
        ' Stays Nothing unless Read finds a row, which is how callers learn that no monitoring
        ' data exists.
        Dim MonitoramentoVO As Comum.MonitoramentoVO = Nothing

        Try

            ' IdCliente goes to the DAL as given; this method does not check it.
            monitoramentoRS = empresaUsuariaDAL._obterMonitoramento(BDados, IdCliente)
            ' Only the first row is read; any further rows are ignored.
            If monitoramentoRS.Read Then
                MonitoramentoVO = New Comum.MonitoramentoVO()

                With MonitoramentoVO

                    ' Converted to Boolean implicitly, so a non-zero number reads as True.
                    If (monitoramentoRS.Item("Ic_UtilizaSincronizacao") IsNot DBNull.Value) Then .IcUtilizaSincronizacao = monitoramentoRS.Item("Ic_UtilizaSincronizacao") Else .IcUtilizaSincronizacao = False
                    ' Null minutes become 0, which passes any limit of 0 or more in
                    ' _validarSeTemMuitoTempoSemSincronizar.
                    If (monitoramentoRS.Item("Qt_MinutosUltimaSincronizacao") IsNot DBNull.Value) Then .QtMinutosUltimaSincronizacao = monitoramentoRS.Item("Qt_MinutosUltimaSincronizacao") Else .QtMinutosUltimaSincronizacao = 0

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, so a failed conversion does not leave it open
            ' on BDados.
            If monitoramentoRS IsNot Nothing Then monitoramentoRS.Close()
        End Try

        ' Returned after Finally has closed the reader.
        Return MonitoramentoVO

    End Function


    Friend Sub _preparaEstoqueConsolidado(ByVal DtReferencia As Date, Optional ByVal IcApagaEstoqueConsolidadoIgualZero As Boolean = True)


    End Sub

#End Region

End Class
