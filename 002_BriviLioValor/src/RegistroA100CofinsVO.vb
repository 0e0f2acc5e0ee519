''' <summary>
''' Carries the header values of one RegistroA100Cofins record: operation and indicator codes,
''' series and number, key, issue and service dates, and Decimal totals for the net amount,
''' discount, bases, taxes, withholdings and ISS. Every member is a private field behind a
''' read-write property that stores and returns the value unchanged, with no validation, rounding or
''' cross-field calculation. Numbers start at 0, strings at Nothing and dates at Date.MinValue, so a
''' consumer cannot tell an unset field from one explicitly set to those values.
''' </summary>
Public Class RegistroA100CofinsVO


    ''' <summary>
    ''' The No-prefixed codes are plain Integers, so no numbering scheme is enforced here; any Int32
    ''' value, including negatives, is accepted.
    ''' </summary>
    Private _NoOperacao As Integer

    Public Property NoOperacao() As Integer
        Get
            Return _NoOperacao
        End Get
        Set(ByVal value As Integer)
            _NoOperacao = value
        End Set
    End Property

    Private _NoIndicadorOperacao As Integer

    Public Property NoIndicadorOperacao() As Integer
        Get
            Return _NoIndicadorOperacao
        End Get
        Set(ByVal value As Integer)
            _NoIndicadorOperacao = value
        End Set
    End Property

    Private _NoIndicadorEmissao As Integer

    Public Property NoIndicadorEmissao() As Integer
        Get
            Return _NoIndicadorEmissao
        End Get
        Set(ByVal value As Integer)
            _NoIndicadorEmissao = value
        End Set
    End Property

    ''' <summary>
    ''' CdPessoa is an Integer here, while RegistroC100CofinsVO declares a property of the same name
    ''' as String, so copying between the two needs an explicit conversion.
    ''' </summary>
    Private _CdPessoa As Integer

    Public Property CdPessoa() As Integer
        Get
            Return _CdPessoa
        End Get
        Set(ByVal value As Integer)
            _CdPessoa = value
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
    ''' CdSubSerie and DsSerie are both Strings and are kept separately; neither is trimmed or
    ''' padded by the setter.
    ''' </summary>
    Private _CdSubSerie As String

    Public Property CdSubSerie() As String
        Get
            Return _CdSubSerie
        End Get
        Set(ByVal value As String)
            _CdSubSerie = value
        End Set
    End Property

    Private _NoNota As Integer

    Public Property NoNota() As Integer
        Get
            Return _NoNota
        End Get
        Set(ByVal value As Integer)
            _NoNota = value
        End Set
    End Property

    ''' <summary>
    ''' DsChaveNfe is stored as given, with no length or format check.
    ''' </summary>
    Private _DsChaveNfe As String

    Public Property DsChaveNfe() As String
        Get
            Return _DsChaveNfe
        End Get
        Set(ByVal value As String)
            _DsChaveNfe = value
        End Set
    End Property

    ''' <summary>
    ''' Dates are Visual Basic Date values and keep any time part passed in; an unset date reads as
    ''' Date.MinValue.
    ''' </summary>
    Private _DtEmissao As Date

    Public Property DtEmissao() As Date
        Get
            Return _DtEmissao
        End Get
        Set(ByVal value As Date)
            _DtEmissao = value
        End Set
    End Property

    Private _DtExecucaoServico As Date

    Public Property DtExecucaoServico() As Date
        Get
            Return _DtExecucaoServico
        End Get
        Set(ByVal value As Date)
            _DtExecucaoServico = value
        End Set
    End Property

    ''' <summary>
    ''' VlTotalLiquido is not derived from VlDesconto or the tax values; it holds only what a caller
    ''' assigns.
    ''' </summary>
    Private _VlTotalLiquido As Decimal

    Public Property VlTotalLiquido() As Decimal
        Get
            Return _VlTotalLiquido
        End Get
        Set(ByVal value As Decimal)
            _VlTotalLiquido = value
        End Set
    End Property

    Private _NoIndicadorPagamento As Integer

    Public Property NoIndicadorPagamento() As Integer
        Get
            Return _NoIndicadorPagamento
        End Get
        Set(ByVal value As Integer)
            _NoIndicadorPagamento = value
        End Set
    End Property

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
    ''' Each tax amount is independent of its base. Setting VlBCPis to 1000 leaves VlPis at 0,
    ''' because this class stores no rate to compute it from.
    ''' </summary>
    Private _VlBCPis As Decimal

    Public Property VlBCPis() As Decimal
        Get
            Return _VlBCPis
        End Get
        Set(ByVal value As Decimal)
            _VlBCPis = value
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

    Private _VlBCCofins As Decimal

    Public Property VlBCCofins() As Decimal
        Get
            Return _VlBCCofins
        End Get
        Set(ByVal value As Decimal)
            _VlBCCofins = value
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
    ''' Withheld amounts sit beside VlPis and VlCofins rather than being subtracted from them, so
    ''' any net figure has to be computed by the reader.
    ''' </summary>
    Private _VlPisRetidoFonte As Decimal

    Public Property VlPisRetidoFonte() As Decimal
        Get
            Return _VlPisRetidoFonte
        End Get
        Set(ByVal value As Decimal)
            _VlPisRetidoFonte = value
        End Set
    End Property

    Private _VlCofinsRetidoFonte As Decimal

    Public Property VlCofinsRetidoFonte() As Decimal
        Get
            Return _VlCofinsRetidoFonte
        End Get
        Set(ByVal value As Decimal)
            _VlCofinsRetidoFonte = value
        End Set
    End Property

    Private _VlISS As Decimal

    Public Property VlISS() As Decimal
        Get
            Return _VlISS
        End Get
        Set(ByVal value As Decimal)
            _VlISS = value
        End Set
    End Property

    ''' <summary>
    ''' CdSequencialNota is separate from NoNota; both are Integers and nothing in this class links
    ''' one to the other.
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


End Class
