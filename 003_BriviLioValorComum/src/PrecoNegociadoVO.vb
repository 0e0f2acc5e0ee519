''' <summary>
''' Holds a negotiated price, a VlPrecoBico value and five prices by sale type, all as Decimal. The
''' five sale-type prices are separate properties, not an indexed list. Code that picks a price by
''' type number must map 1 to VlPrecoTipoVenda1, 2 to VlPrecoTipoVenda2 and so on itself.
''' </summary>
Public Class PrecoNegociadoVO


#Region " Atributos "

    ''' <summary>
    ''' Each Decimal here starts at 0, so an unset price reads the same as a price of zero. Nothing
    ''' here rejects negative prices.
    ''' </summary>
    Private _vlPreco As Decimal
    Public Property VlPreco() As Decimal
        Get
            Return _vlPreco
        End Get
        Set(ByVal Value As Decimal)
            _vlPreco = Value
        End Set
    End Property


    Private _vlPrecoBico As Decimal
    Public Property VlPrecoBico() As Decimal
        Get
            Return _vlPrecoBico
        End Get
        Set(ByVal Value As Decimal)
            _vlPrecoBico = Value
        End Set
    End Property


    Private _vlPrecoTipoVenda1 As Decimal
    Public Property VlPrecoTipoVenda1() As Decimal
        Get
            Return _vlPrecoTipoVenda1
        End Get
        Set(ByVal Value As Decimal)
            _vlPrecoTipoVenda1 = Value
        End Set
    End Property

    Private _vlPrecoTipoVenda2 As Decimal
    Public Property VlPrecoTipoVenda2() As Decimal
        Get
            Return _vlPrecoTipoVenda2
        End Get
        Set(ByVal Value As Decimal)
            _vlPrecoTipoVenda2 = Value
        End Set
    End Property

    Private _vlPrecoTipoVenda3 As Decimal
    Public Property VlPrecoTipoVenda3() As Decimal
        Get
            Return _vlPrecoTipoVenda3
        End Get
        Set(ByVal Value As Decimal)
            _vlPrecoTipoVenda3 = Value
        End Set
    End Property

    Private _vlPrecoTipoVenda4 As Decimal
    Public Property VlPrecoTipoVenda4() As Decimal
        Get
            Return _vlPrecoTipoVenda4
        End Get
        Set(ByVal Value As Decimal)
            _vlPrecoTipoVenda4 = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the last of the five sale-type prices, so supporting a sixth type means adding
    ''' another property here.
    ''' </summary>
    Private _vlPrecoTipoVenda5 As Decimal
    Public Property VlPrecoTipoVenda5() As Decimal
        Get
            Return _vlPrecoTipoVenda5
        End Get
        Set(ByVal Value As Decimal)
            _vlPrecoTipoVenda5 = Value
        End Set
    End Property

#End Region

End Class
