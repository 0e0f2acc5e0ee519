''' <summary>
''' Carries the header of one RegistroC100Cofins document together with receivable and tax totals.
''' These cover codes, participant, model, key, series and number, issue, entry and due dates, and
''' Decimal amounts for goods, freight, insurance, other expenses, discounts and the PIS, COFINS,
''' IPI and ICMS figures. Every property reads and writes its own private field unchanged, with no
''' validation and no arithmetic between fields. Unset Integers and Decimals read 0, Strings read
''' Nothing and Dates read Date.MinValue, so readers that need to detect missing data must check
''' those defaults.
''' </summary>
Public Class RegistroC100CofinsVO


    Private _NoOperacao As Integer

    Public Property NoOperacao() As Integer
        Get
            Return _NoOperacao
        End Get
        Set(ByVal value As Integer)
            _NoOperacao = value
        End Set
    End Property

    Private _NoEmitente As Integer

    Public Property NoEmitente() As Integer
        Get
            Return _NoEmitente
        End Get
        Set(ByVal value As Integer)
            _NoEmitente = value
        End Set
    End Property

    Private _NoSituacao As Integer

    Public Property NoSituacao() As Integer
        Get
            Return _NoSituacao
        End Get
        Set(ByVal value As Integer)
            _NoSituacao = value
        End Set
    End Property

    ''' <summary>
    ''' CdPessoa is a String here, unlike the Integer CdPessoa of RegistroA100CofinsVO, so it can
    ''' hold leading zeros or letters and needs conversion when moved between the two.
    ''' </summary>
    Private _CdPessoa As String

    Public Property CdPessoa() As String
        Get
            Return _CdPessoa
        End Get
        Set(ByVal value As String)
            _CdPessoa = value
        End Set
    End Property

    ''' <summary>
    ''' DsModeloNF is free text; the setter checks it against no list of allowed models.
    ''' </summary>
    Private _DsModeloNF As String

    Public Property DsModeloNF() As String
        Get
            Return _DsModeloNF
        End Get
        Set(ByVal value As String)
            _DsModeloNF = value
        End Set
    End Property

    Private _DsChaveNfe As String

    Public Property DsChaveNfe() As String
        Get
            Return _DsChaveNfe
        End Get
        Set(ByVal value As String)
            _DsChaveNfe = value
        End Set
    End Property

    Private _DsSerie As String

    Public Property DsSerie() As String
        Get
            Return _DsSerie
        End Get
        Set(ByVal value As String)
            _DsSerie = value
        End Set
    End Property

    ''' <summary>
    ''' NoNotaFiscal is an Int32, so values beyond Integer.MaxValue cannot be held, and converting
    ''' such a value for assignment raises an overflow before the setter runs.
    ''' </summary>
    Private _NoNotaFiscal As Integer

    Public Property NoNotaFiscal() As Integer
        Get
            Return _NoNotaFiscal
        End Get
        Set(ByVal value As Integer)
            _NoNotaFiscal = value
        End Set
    End Property

    Private _DtEmissao As Date

    Public Property DtEmissao() As Date
        Get
            Return _DtEmissao
        End Get
        Set(ByVal value As Date)
            _DtEmissao = value
        End Set
    End Property

    ''' <summary>
    ''' DtEntradaOuSaida is kept apart from DtEmissao and may be earlier, equal or later; no
    ''' ordering between the two is enforced.
    ''' </summary>
    Private _DtEntradaOuSaida As Date

    Public Property DtEntradaOuSaida() As Date
        Get
            Return _DtEntradaOuSaida
        End Get
        Set(ByVal value As Date)
            _DtEntradaOuSaida = value
        End Set
    End Property

    ''' <summary>
    ''' VlNotaFiscal is not computed from VlMercadoria, VlFrete, VlSeguro, VlOutrasDespesas or the
    ''' discounts. With VlMercadoria at 100 and VlFrete at 10, it still reads 0 until set.
    ''' </summary>
    Private _VlNotaFiscal As Decimal

    Public Property VlNotaFiscal() As Decimal
        Get
            Return _VlNotaFiscal
        End Get
        Set(ByVal value As Decimal)
            _VlNotaFiscal = value
        End Set
    End Property

    ''' <summary>
    ''' VlDesconto and VlAbatimento are separate Decimals; neither is netted against the other or
    ''' against any total.
    ''' </summary>
    Private _VlDesconto As Decimal

    Public Property VlDesconto() As Decimal
        Get
            Return _VlDesconto
        End Get
        Set(ByVal value As Decimal)
            _VlDesconto = value
        End Set
    End Property

    ''' <summary>
    ''' DtPrimeiroVencimento and the later DtVencimento are two independent dates; setting one does
    ''' not change the other.
    ''' </summary>
    Private _DtPrimeiroVencimento As Date

    Public Property DtPrimeiroVencimento() As Date
        Get
            Return _DtPrimeiroVencimento
        End Get
        Set(ByVal value As Date)
            _DtPrimeiroVencimento = value
        End Set
    End Property

    Private _VlAbatimento As Decimal

    Public Property VlAbatimento() As Decimal
        Get
            Return _VlAbatimento
        End Get
        Set(ByVal value As Decimal)
            _VlAbatimento = value
        End Set
    End Property

    Private _VlMercadoria As Decimal

    Public Property VlMercadoria() As Decimal
        Get
            Return _VlMercadoria
        End Get
        Set(ByVal value As Decimal)
            _VlMercadoria = value
        End Set
    End Property

    ''' <summary>
    ''' NoCobrancaFrete is an Integer code, separate from the VlFrete amount that follows; setting
    ''' VlFrete to a nonzero value does not change this code.
    ''' </summary>
    Private _NoCobrancaFrete As Integer

    Public Property NoCobrancaFrete() As Integer
        Get
            Return _NoCobrancaFrete
        End Get
        Set(ByVal value As Integer)
            _NoCobrancaFrete = value
        End Set
    End Property
    Private _VlFrete As Decimal

    Public Property VlFrete() As Decimal
        Get
            Return _VlFrete
        End Get
        Set(ByVal value As Decimal)
            _VlFrete = value
        End Set
    End Property


    Private _VlSeguro As Decimal

    Public Property VlSeguro() As Decimal
        Get
            Return _VlSeguro
        End Get
        Set(ByVal value As Decimal)
            _VlSeguro = value
        End Set
    End Property

    Private _VlOutrasDespesas As Decimal

    Public Property VlOutrasDespesas() As Decimal
        Get
            Return _VlOutrasDespesas
        End Get
        Set(ByVal value As Decimal)
            _VlOutrasDespesas = value
        End Set
    End Property

    Private _VlPis As Decimal

    Public Property VlPis() As Decimal
        Get
            Return _VlPis
        End Get
        Set(ByVal value As Decimal)
            _VlPis = value
        End Set
    End Property

    Private _VlCofins As Decimal

    Public Property VlCofins() As Decimal
        Get
            Return _VlCofins
        End Get
        Set(ByVal value As Decimal)
            _VlCofins = value
        End Set
    End Property

    ''' <summary>
    ''' The ST amounts sit beside VlPis and VlCofins rather than being added to them.
    ''' </summary>
    Private _VlPisST As Decimal

    Public Property VlPisST() As Decimal
        Get
            Return _VlPisST
        End Get
        Set(ByVal value As Decimal)
            _VlPisST = value
        End Set
    End Property

    Private _VlCofinsST As Decimal

    Public Property VlCofinsST() As Decimal
        Get
            Return _VlCofinsST
        End Get
        Set(ByVal value As Decimal)
            _VlCofinsST = value
        End Set
    End Property

    ''' <summary>
    ''' NmIdCliente and NmObservacao are free-text Strings with no length limit enforced here.
    ''' </summary>
    Private _NmIdCliente As String

    Public Property NmIdCliente() As String
        Get
            Return _NmIdCliente
        End Get
        Set(ByVal value As String)
            _NmIdCliente = value
        End Set
    End Property

    Private _NmObservacao As String

    Public Property NmObservacao() As String
        Get
            Return _NmObservacao
        End Get
        Set(ByVal value As String)
            _NmObservacao = value
        End Set
    End Property


    ''' <summary>
    ''' CdSequencialNota and CdContaAReceber are Integer keys held as given; 0 is also what an unset
    ''' field returns.
    ''' </summary>
    Private _CdSequencialNota As Integer
    Public Property CdSequencialNota() As Integer
        Get
            Return _CdSequencialNota
        End Get
        Set(ByVal value As Integer)
            _CdSequencialNota = value
        End Set
    End Property
    Private _CdContaAReceber As Integer
    Public Property CdContaAReceber() As Integer
        Get
            Return _CdContaAReceber
        End Get
        Set(ByVal value As Integer)
            _CdContaAReceber = value
        End Set
    End Property

    Private _DtVencimento As Date

    Public Property DtVencimento() As Date
        Get
            Return _DtVencimento
        End Get
        Set(ByVal value As Date)
            _DtVencimento = value
        End Set
    End Property
    ''' <summary>
    ''' This class has no rate properties, so none of the ICMS and IPI amounts below can be
    ''' recomputed from the object alone.
    ''' </summary>
    Private _VlBaseCalculoDiferencaAliquotaICMS As Decimal


    Public Property VlBaseCalculoDiferencaAliquotaICMS() As Decimal
        Get
            Return _VlBaseCalculoDiferencaAliquotaICMS
        End Get
        Set(ByVal value As Decimal)
            _VlBaseCalculoDiferencaAliquotaICMS = value
        End Set
    End Property

    Private _VlIPI As Decimal

    Public Property VlIPI() As Decimal
        Get
            Return _VlIPI
        End Get
        Set(ByVal value As Decimal)
            _VlIPI = value
        End Set
    End Property

    Private _VlIcmsST As Decimal

    Public Property VlIcmsST() As Decimal
        Get
            Return _VlIcmsST
        End Get
        Set(ByVal value As Decimal)
            _VlIcmsST = value
        End Set
    End Property

    ''' <summary>
    ''' VlBaseCalculoIcmsSt and VlIcmsST are separate; setting the base does not update the tax.
    ''' </summary>
    Private _VlBaseCalculoIcmsSt As Decimal

    Public Property VlBaseCalculoIcmsSt() As Decimal
        Get
            Return _VlBaseCalculoIcmsSt
        End Get
        Set(ByVal value As Decimal)
            _VlBaseCalculoIcmsSt = value
        End Set
    End Property
End Class
