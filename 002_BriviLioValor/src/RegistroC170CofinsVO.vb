''' <summary>
''' Carries one item line of a document: item number, product and unit codes, quantity, amounts,
''' discount, inventory and entry codes, CdCfopItem, ICMS, PIS and COFINS bases, rates and values,
''' and an accounting-account text. Each member is a private field behind a read-write property that
''' stores the value unchanged. No amount is computed from quantity, rate or base. Numbers start at
''' 0 and Strings at Nothing.
''' </summary>
Public Class RegistroC170CofinsVO


    Private _NoItem As Integer

    Public Property NoItem() As Integer
        Get
            Return _NoItem
        End Get
        Set(ByVal value As Integer)
            _NoItem = value
        End Set
    End Property

    Private _CdProduto As Integer

    Public Property CdProduto() As Integer
        Get
            Return _CdProduto
        End Get
        Set(ByVal value As Integer)
            _CdProduto = value
        End Set
    End Property

    ''' <summary>
    ''' QtUnidade is a Decimal, so fractional quantities are kept; CdUnidade holds the unit code as
    ''' text.
    ''' </summary>
    Private _QtUnidade As Decimal

    Public Property QtUnidade() As Decimal
        Get
            Return _QtUnidade
        End Get
        Set(ByVal value As Decimal)
            _QtUnidade = value
        End Set
    End Property

    Private _CdUnidade As String

    Public Property CdUnidade() As String
        Get
            Return _CdUnidade
        End Get
        Set(ByVal value As String)
            _CdUnidade = value
        End Set
    End Property

    ''' <summary>
    ''' VlTotalProduto, VlDescontoItem, TxDescontoItem and VlTotal are all stored independently. A
    ''' product total of 200 with a discount of 10 leaves VlTotal at 0 until a caller sets it, for
    ''' example to 190.
    ''' </summary>
    Private _VlTotalProduto As Decimal

    Public Property VlTotalProduto() As Decimal
        Get
            Return _VlTotalProduto
        End Get
        Set(ByVal value As Decimal)
            _VlTotalProduto = value
        End Set
    End Property

    Private _VlDescontoItem As Decimal


    Public Property VlDescontoItem() As Decimal
        Get
            Return _VlDescontoItem
        End Get
        Set(ByVal value As Decimal)
            _VlDescontoItem = value
        End Set
    End Property

    ''' <summary>
    ''' NoLancadoNoEstoque is an Integer code with no range check; any Int32 is accepted.
    ''' </summary>
    Private _NoLancadoNoEstoque As Integer

    Public Property NoLancadoNoEstoque() As Integer
        Get
            Return _NoLancadoNoEstoque
        End Get
        Set(ByVal value As Integer)
            _NoLancadoNoEstoque = value
        End Set
    End Property
    ''' <summary>
    ''' NoSitTributaria is an Integer here but a String in RegistroC190CofinsVO, and NoCst below is
    ''' also a String, so moving these values between classes needs conversion.
    ''' </summary>
    Private _NoSitTributaria As Integer

    Public Property NoSitTributaria() As Integer
        Get
            Return _NoSitTributaria
        End Get
        Set(ByVal value As Integer)
            _NoSitTributaria = value
        End Set
    End Property

    Private _NoTipoEntrada As Integer

    Public Property NoTipoEntrada() As Integer
        Get
            Return _NoTipoEntrada
        End Get
        Set(ByVal value As Integer)
            _NoTipoEntrada = value
        End Set
    End Property

    ''' <summary>
    ''' CdCfopItem is an Integer, so any leading zeros in a code are not kept.
    ''' </summary>
    Private _CdCfopItem As Integer

    Public Property CdCfopItem() As Integer
        Get
            Return _CdCfopItem
        End Get
        Set(ByVal value As Integer)
            _CdCfopItem = value
        End Set
    End Property

    Private _VlBaseCalculoIcms As Decimal

    Public Property VlBaseCalculoIcms() As Decimal
        Get
            Return _VlBaseCalculoIcms
        End Get
        Set(ByVal value As Decimal)
            _VlBaseCalculoIcms = value
        End Set
    End Property

    ''' <summary>
    ''' Rates are plain Decimals with no scale enforced; nothing here fixes whether a rate is stored
    ''' as a percentage or as a fraction, so callers must agree on one.
    ''' </summary>
    Private _TxIcms As Decimal

    Public Property TxIcms() As Decimal
        Get
            Return _TxIcms
        End Get
        Set(ByVal value As Decimal)
            _TxIcms = value
        End Set
    End Property

    Private _VlIcms As Decimal

    Public Property VlIcms() As Decimal
        Get
            Return _VlIcms
        End Get
        Set(ByVal value As Decimal)
            _VlIcms = value
        End Set
    End Property

    Private _NoCst As String

    Public Property NoCst() As String
        Get
            Return _NoCst
        End Get
        Set(ByVal value As String)
            _NoCst = value
        End Set
    End Property

    Private _VlBCPis As Decimal

    Public Property VlBCPis() As Decimal
        Get
            Return _VlBCPis
        End Get
        Set(ByVal value As Decimal)
            _VlBCPis = value
        End Set
    End Property

    ''' <summary>
    ''' VlPis is not computed from VlBCPis and TxPis. With a base of 1000 and a rate of 1.65, VlPis
    ''' still reads 0 until assigned. The COFINS base, rate and value below behave the same way.
    ''' </summary>
    Private _TxPis As Decimal

    Public Property TxPis() As Decimal
        Get
            Return _TxPis
        End Get
        Set(ByVal value As Decimal)
            _TxPis = value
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

    Private _TxCofins As Decimal

    Public Property TxCofins() As Decimal
        Get
            Return _TxCofins
        End Get
        Set(ByVal value As Decimal)
            _TxCofins = value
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

    Private _TxDescontoItem As Decimal

    Public Property TxDescontoItem() As Decimal
        Get
            Return _TxDescontoItem
        End Get
        Set(ByVal value As Decimal)
            _TxDescontoItem = value
        End Set
    End Property

    Private _VlTotal As Decimal

    Public Property VlTotal() As Decimal
        Get
            Return _VlTotal
        End Get
        Set(ByVal value As Decimal)
            _VlTotal = value
        End Set
    End Property

    ''' <summary>
    ''' DsIdentificacaoContaContabil is free text stored as given, reading Nothing until set.
    ''' </summary>
    Private _DsIdentificacaoContaContabil As String

    Public Property DsIdentificacaoContaContabil() As String
        Get
            Return _DsIdentificacaoContaContabil
        End Get
        Set(ByVal value As String)
            _DsIdentificacaoContaContabil = value
        End Set
    End Property
End Class
