''' <summary>
''' Holds a tax situation code, CdCfopItem, an ICMS rate and three Decimal amounts as plain
''' read-write properties, with no calculation between them.
''' </summary>
Public Class RegistroC190CofinsVO
    ''' <summary>
    ''' NoSitTributaria is a String here, while RegistroC170CofinsVO types the same name as Integer,
    ''' so a code with leading zeros survives here but not there.
    ''' </summary>
    Private _NoSitTributaria As String

    Public Property NoSitTributaria() As String
        Get
            Return _NoSitTributaria
        End Get
        Set(ByVal value As String)
            _NoSitTributaria = value
        End Set
    End Property

    Private _CdCfopItem As Integer

    Public Property CdCfopItem() As Integer
        Get
            Return _CdCfopItem
        End Get
        Set(ByVal value As Integer)
            _CdCfopItem = value
        End Set
    End Property

    Private _TxIcms As Decimal

    Public Property TxIcms() As Decimal
        Get
            Return _TxIcms
        End Get
        Set(ByVal value As Decimal)
            _TxIcms = value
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
    ''' VlIcms is not derived from VlBaseCalculoIcms and TxIcms: a base of 100 at a rate of 12 still
    ''' leaves it at 0 until set.
    ''' </summary>
    Private _VlIcms As Decimal

    Public Property VlIcms() As Decimal
        Get
            Return _VlIcms
        End Get
        Set(ByVal value As Decimal)
            _VlIcms = value
        End Set
    End Property
End Class
