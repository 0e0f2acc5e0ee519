''' <summary>
''' Holds two Decimal amounts and one Integer count behind properties that store and return values
''' unchanged. VlIcms is not computed from VlBaseCalculoIcms here, so both have to be assigned.
''' QtICMSCont stays at zero until it is set.
''' </summary>
Public Class ICMSNormalVO

    Private _VlBaseCalculoIcms As Decimal
    Private _VlIcms As Decimal
    Private _QtICMSCont As Integer

    Public Property VlBaseCalculoIcms() As Decimal
        Get
            Return _VlBaseCalculoIcms
        End Get
        Set(value As Decimal)
            _VlBaseCalculoIcms = value
        End Set
    End Property

    Public Property VlIcms() As Decimal
        Get
            Return _VlIcms
        End Get
        Set(value As Decimal)
            _VlIcms = value
        End Set
    End Property

    Public Property QtICMSCont() As Integer
        Get
            Return _QtICMSCont
        End Get
        Set(value As Integer)
            _QtICMSCont = value
        End Set
    End Property

End Class
