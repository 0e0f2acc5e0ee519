''' <summary>
''' Adjustment values for CdProdutoItem. VlDiferencaICMS is stored as given, not derived from
''' VlBaseCalculoDiferencaAliquotaICMS and TxDiferencaAliquotaIcms.
''' </summary>
Public Class RegistroC197CofinsVO


    ''' <summary>
    ''' Defaults to 0 until set, so an item never assigned reads the same as one assigned 0; the
    ''' setter accepts any Integer, negatives included.
    ''' </summary>
    Private _CdProdutoItem As Integer

    Public Property CdProdutoItem() As Integer
        Get
            Return _CdProdutoItem
        End Get
        Set(ByVal value As Integer)
            _CdProdutoItem = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal keeps base amounts exact in base 10, and the setter applies no rounding or range
    ''' check, so the caller's scale and sign pass through unchanged.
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

    ''' <summary>
    ''' Rate stored unscaled. 0 is both the unset state and a zero rate.
    ''' </summary>
    Private _TxDiferencaAliquotaIcms As Decimal
    Public Property TxDiferencaAliquotaIcms() As Decimal
        Get
            Return _TxDiferencaAliquotaIcms
        End Get
        Set(ByVal value As Decimal)
            ' Accepts any sign or magnitude; nothing here checks that the value falls within a
            ' percentage range.
            _TxDiferencaAliquotaIcms = value
        End Set
    End Property

    Private _VlDiferencaICMS As Decimal

    Public Property VlDiferencaICMS() As Decimal
        Get
            Return _VlDiferencaICMS
        End Get
        Set(ByVal value As Decimal)
            ' For example, setting the base to 100 and the rate to 5 leaves this at 0 until it is
            ' assigned directly.
            _VlDiferencaICMS = value
        End Set
    End Property

    ''' <summary>
    ''' Held apart from every other field here; it starts at 0 and takes any Decimal without
    ''' validation.
    ''' </summary>
    Private _VlOutrasDiferencaAliquota As Decimal

    Public Property VlOutrasDiferencaAliquota() As Decimal
        Get
            Return _VlOutrasDiferencaAliquota
        End Get
        Set(ByVal value As Decimal)
            _VlOutrasDiferencaAliquota = value
        End Set
    End Property
End Class
