' Holds the editable state of an outgoing invoice record: change-tracked properties, a reset
' routine, and the database object the record works with. Each tracked setter compares the new
' value with the stored one and raises the shared update flag only on a real change. FoiAtualizado
' reports that flag to callers. Limpar returns fields to empty defaults by writing them directly,
' so it never raises the flag and leaves it as it was. The database object comes in through
' DefinirBDados and is read back through BDados, which returns Nothing until DefinirBDados has
' been called.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.ComponentModel
Imports BriviLio.Valor.Comum.Base.BO

Partial Public Class NotaSaidaBO
#Region "Declaracoes"

    'Declaracao do Banco de dados
#End Region

    ''' <summary>
    ''' VB's String &lt;&gt; treats Nothing and an empty string as equal, so assigning "" to a
    ''' property still holding Nothing leaves the flag unset; this holds for every String property
    ''' here.
    ''' </summary>
    Public Property NmComputador As String
        Get
            Return _nmComputador
        End Get
        Set(value As String)
            If _nmComputador <> value Then
                _nmComputador = value
                ' The setters only ever set the flag to True and never clear it, so once any
                ' tracked property changes, the record stays marked as updated.
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmPessoaCaixa() As String
        Get
            Return _nmPessoaCaixa
        End Get
        Set(ByVal value As String)
            If _nmPessoaCaixa <> value Then
                _nmPessoaCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmClienteVeiculo() As String
        Get
            Return _nmClienteVeiculo
        End Get
        Set(ByVal value As String)
            If _nmClienteVeiculo <> value Then
                _nmClienteVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoNF() As String
        Get
            Return _dsTipoNF
        End Get
        Set(ByVal value As String)
            If _dsTipoNF <> value Then
                _dsTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' After Limpar this holds Date.MinValue, because Nothing for a Date is its default, so
    ''' assigning Date.MinValue afterwards counts as no change and raises no flag.
    ''' </summary>
    Public Property DtVencimentoContaAReceber() As Date
        Get
            Return _dtVencimentoContaAReceber
        End Get
        Set(ByVal value As Date)
            If _dtVencimentoContaAReceber <> value Then
                _dtVencimentoContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmPessoaVendedor() As String
        Get
            Return _nmPessoaVendedor
        End Get
        Set(ByVal value As String)
            If _nmPessoaVendedor <> value Then
                _nmPessoaVendedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtAbertura() As Date
        Get
            Return _dtAbertura
        End Get
        Set(ByVal value As Date)
            If _dtAbertura <> value Then
                _dtAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' After Limpar this is 0, so assigning 0 raises no flag while any other number does.
    ''' </summary>
    Public Property NoModalidadeDoFrete() As Integer
        Get
            Return _noModalidadeDoFrete
        End Get
        Set(ByVal value As Integer)
            If _noModalidadeDoFrete <> value Then
                _noModalidadeDoFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsEspecieDoVolumeTransportado() As String
        Get
            Return _dsEspecieDoVolumeTransportado
        End Get
        Set(ByVal value As String)
            If _dsEspecieDoVolumeTransportado <> value Then
                _dsEspecieDoVolumeTransportado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeTransportado() As Long
        Get
            Return _qtVolumeTransportado
        End Get
        Set(ByVal value As Long)
            If _qtVolumeTransportado <> value Then
                _qtVolumeTransportado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal comparison is by value, so setting 1.50 over a stored 1.5 is equal and does not mark
    ''' the record updated.
    ''' </summary>
    Public Property QtPesoLiquido() As Decimal
        Get
            Return _qtPesoLiquido
        End Get
        Set(ByVal value As Decimal)
            If _qtPesoLiquido <> value Then
                _qtPesoLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtPesoBruto() As Decimal
        Get
            Return _QtPesoBruto
        End Get
        Set(ByVal value As Decimal)
            If _QtPesoBruto <> value Then
                _QtPesoBruto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsChaveDaNotaSubstituta() As String
        Get
            Return _dsChaveDaNotaSubstituta
        End Get
        Set(ByVal value As String)
            If _dsChaveDaNotaSubstituta <> value Then
                _dsChaveDaNotaSubstituta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdDestinatario() As Integer
        Get
            Return _cdDestinatario
        End Get
        Set(ByVal value As Integer)
            If _cdDestinatario <> value Then
                _cdDestinatario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Toggling this Boolean counts as a data change and raises the update flag like any other
    ''' tracked property.
    ''' </summary>
    Public Property IcEstaSendoEditadoNoCaixa() As Boolean
        Get
            Return _IcEstaSendoEditadoNoCaixa
        End Get
        Set(ByVal value As Boolean)
            If _IcEstaSendoEditadoNoCaixa <> value Then
                _IcEstaSendoEditadoNoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtItensNota() As Integer
        Get
            Return _qtItensNota
        End Get
        Set(ByVal value As Integer)
            If _qtItensNota <> value Then
                _qtItensNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter assigns without comparing and without raising the update flag, so switching the
    ''' edit mode never marks the record as changed.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Like NoEdicaoObjeto, this is assigned directly and is not tracked, so marking the record as
    ''' synchronizing leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. It returns whatever instance DefinirBDados last stored, or Nothing if that was
    ''' never called.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the record by assigning backing fields directly instead of going through the setters,
    ''' so no flag is raised. It does not touch _icFoiAtualizado, _noEdicaoObjeto, _icSincronizando
    ''' or _BDados, so those keep their values across a reset.
    ''' </summary>
    Public Sub Limpar()
        ' Assigning Nothing gives each field its type's default: 0 for numbers, False for
        ' Booleans, Date.MinValue for dates, and a null reference for reference types.
        _cdCaixa = Nothing
        ' Code-like text fields are cleared to String.Empty rather than Nothing; since VB string
        ' comparison equates the two, the setters treat either state as the same.
        _cdCfop = String.Empty
        _cdContaAReceber = Nothing
        _cdOperacao = Nothing
        _cdPessoa = Nothing
        _cdPessoaUsuaria = Nothing
        _cdSequencialNota = Nothing
        _cdTipoNF = Nothing
        _cdTransportador = Nothing
        _cdVeiculo = String.Empty
        _cdCartaoFidelidade = Nothing
        _cdTipoVenda = Nothing
        _cdVendedor = Nothing
        ' Unlike the other text fields, this gets the text "0" from CStr(0) rather than an empty
        ' string.
        _idEmpenho = CStr(0)
        _dsChaveNfe = String.Empty
        _dsChaveNfeOrigem = String.Empty
        _dsImpostoIBPT = String.Empty
        _dsLoteSefaz = String.Empty
        _dsMotivoRejeicao = String.Empty
        _dsProtocoloCancelamento = String.Empty
        _dsProtocoloNfe = String.Empty
        ' Emission, exit and due dates become Date.MinValue here, the same default the Date
        ' setters compare against.
        _dtEmissao = Nothing
        _dtSaida = Nothing
        _dtVencimento = Nothing
        ' The billing-mode flags are explicitly reset to False so a reused record starts with none
        ' selected.
        _flFatUnicoCupom = False
        _flFatVariosCupons = False
        _flNfServicosDeCupom = False
        _hrEmissao = String.Empty
        _icCancelada = Nothing
        _icConcluido = Nothing
        _icDestacadoIcmsST = Nothing
        _icSincronizado = Nothing
        _nmIdCliente = String.Empty
        _nmObservacao = String.Empty
        _noChecksumPAF = Nothing
        _noCupomFinal = Nothing
        _noKm = Nothing
        _noNota = Nothing
        _noStatusNFe = Nothing
        _txIss = Nothing
        _vlAcrescimo = Nothing
        _vlBasCalIcms = Nothing
        _vlBasCalIcmsST = Nothing
        _vlBasCalIss = Nothing
        _vlBaseCalculoIcmsStAnterior = Nothing
        _vlDesconto = Nothing
        _vlFrete = Nothing
        _vlIcms = Nothing
        _vlIcmsST = Nothing
        _vlIcmsStAnterior = Nothing
        _vlIPI = Nothing
        _vlIsentas = Nothing
        _vlIss = Nothing
        _vlIssRetido = Nothing
        _vlOutrasDespesas = Nothing
        _vlSeguro = Nothing
        _vlSubTrib = Nothing
        _vlTotal = Nothing
        _vlTotalLiquido = Nothing
        _vlTotProd = Nothing
        _vlTotSer = Nothing
        _dsOperacao = String.Empty
        _dsDestacadoIcmsST = String.Empty
        _dsStatusNFe = String.Empty
        _dsAbertura = String.Empty
        _noSequencial = String.Empty
        _nmPessoa = String.Empty
        _dtLimiteTransmissaoNf = Nothing
        _dtFaturamento = Nothing
        _dsSerieComputador = String.Empty
        _NoAndamentoVenda = Nothing
        _cdCaixaOrigem = Nothing
        _icFazerEntrega = False
        _noAndamentoEntrega = Nothing
        _nmTransportador = String.Empty
        _nmBairro = String.Empty
        _noSenhaChamadaCliente = Nothing
        _vlEntrega = Nothing
        _txDesconto = Nothing
        _IcParaViagem = False
        _noTipoPessoa = Nothing
        _cdProduto = Nothing
        _NmProduto = String.Empty
        _qtUnidade = Nothing
        _vlUnitVenda = Nothing
        _qtItens = Nothing
        _cdHaver = Nothing
        _vlHaver = Nothing
        _dtHaver = Nothing
        _noRecebimentoEmitido = Nothing
        _dsMesAnoReferencia = String.Empty
        _icImportacaoXML = False
        _dtEfetuadoFaturamento = Nothing
        _noKmAnterior = Nothing
        _qtMediaKmPorLitro = Nothing
        _qtKmRodado = Nothing
        _noRequisicao = Nothing
        _nmMotorista = String.Empty
        ' The fields exposed by this file's tracked properties are reset here too, so after Limpar
        ' each of those properties returns its empty default.
        _nmComputador = String.Empty
        _nmPessoaCaixa = String.Empty
        _nmClienteVeiculo = String.Empty
        _dsTipoNF = String.Empty
        _dtVencimentoContaAReceber = Nothing
        _nmPessoaVendedor = String.Empty
        _dtAbertura = Nothing
        _noModalidadeDoFrete = Nothing
        _dsEspecieDoVolumeTransportado = String.Empty
        _qtVolumeTransportado = Nothing
        _qtPesoLiquido = Nothing
        _QtPesoBruto = Nothing
        _dsChaveDaNotaSubstituta = String.Empty
        _cdDestinatario = Nothing
        _IcEstaSendoEditadoNoCaixa = False
        _SomaVlRecebimento = Nothing
        _cdFuncionario = Nothing
        _cdIEstRg = String.Empty
        _qtItensNota = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Returns True once any tracked setter has seen a different value. Because Limpar leaves the
    ''' flag alone, a record edited and then cleared still reports True.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Stores the given database object for later use through BDados. Each call replaces the
    ''' previous one, and Limpar does not clear it.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

End Class
