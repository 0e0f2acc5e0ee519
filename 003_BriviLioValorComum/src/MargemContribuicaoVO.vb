''' <summary>
''' Contribution-margin line for one product. Every figure is a String and no property derives from
''' another. If VlVendaMedio is "5.00" and VlCustoMedio is "4.20", VlMargemContribuicaoUnitaria
''' still holds whatever was assigned, not "0.80".
''' </summary>
Public Class MargemContribuicaoVO

#Region " Atributos "

    ''' <summary>
    ''' CdProduto is the only non-String member, so it reads 0 when never assigned, while every
    ''' String property here reads Nothing until set.
    ''' </summary>
    Private _cdProduto As Integer
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal Value As Integer)
            _cdProduto = Value
        End Set
    End Property

    Private _nmProduto As String
    ''' <summary>
    ''' NmProduto and NmGrupoProduto are stored exactly as given; no setter trims, validates or
    ''' rejects empty text or Nothing.
    ''' </summary>
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal Value As String)
            _nmProduto = Value
        End Set
    End Property

    Private _nmGrupoProduto As String
    Public Property NmGrupoProduto() As String
        Get
            Return _nmGrupoProduto
        End Get
        Set(ByVal Value As String)
            _nmGrupoProduto = Value
        End Set
    End Property

    ''' <summary>
    ''' Text, so sorting or summing these figures needs parsing first, since "900" sorts after
    ''' "1000" as text.
    ''' </summary>
    Private _vlSoma As String
    Public Property VlSoma() As String
        Get
            Return _vlSoma
        End Get
        Set(ByVal Value As String)
            _vlSoma = Value
        End Set
    End Property

    Private _qtUnidade As String
    ''' <summary>
    ''' A quantity such as "12" must be parsed before it is combined with VlVendaMedio, since
    ''' multiplying text is not arithmetic on these values.
    ''' </summary>
    Public Property QtUnidade() As String
        Get
            Return _qtUnidade
        End Get
        Set(ByVal Value As String)
            _qtUnidade = Value
        End Set
    End Property

    Private _vlVendaMedio As String
    ''' <summary>
    ''' The setter keeps the text untouched, decimal separator included, so "5,00" and "5.00" are
    ''' both stored as written and a reader must parse them with the culture that produced them.
    ''' </summary>
    Public Property VlVendaMedio() As String
        Get
            Return _vlVendaMedio
        End Get
        Set(ByVal Value As String)
            _vlVendaMedio = Value
        End Set
    End Property

    Private _vlCustoMedio As String
    Public Property VlCustoMedio() As String
        Get
            Return _vlCustoMedio
        End Get
        Set(ByVal Value As String)
            _vlCustoMedio = Value
        End Set
    End Property

    Private _vlMargemContribuicaoUnitaria As String
    Public Property VlMargemContribuicaoUnitaria() As String
        Get
            Return _vlMargemContribuicaoUnitaria
        End Get
        Set(ByVal Value As String)
            _vlMargemContribuicaoUnitaria = Value
        End Set
    End Property


    Private _vlTotalVenda As String
    Public Property VlTotalVenda() As String
        Get
            Return _vlTotalVenda
        End Get
        Set(ByVal Value As String)
            _vlTotalVenda = Value
        End Set
    End Property


    ''' <summary>
    ''' Visual Basic identifiers are case-insensitive, so the capital V in _VlTotalCusto makes no
    ''' difference to the name or how it is used.
    ''' </summary>
    Private _VlTotalCusto As String
    Public Property VlTotalCusto() As String
        Get
            Return _VlTotalCusto
        End Get
        Set(ByVal Value As String)
            _VlTotalCusto = Value
        End Set
    End Property

    Private _vlTotalMargemContribuicao As String
    ''' <summary>
    ''' Each setter stores the incoming reference; because .NET strings are immutable, later
    ''' reassigning the caller's variable never changes the value held here.
    ''' </summary>
    Public Property VlTotalMargemContribuicao() As String
        Get
            Return _vlTotalMargemContribuicao
        End Get
        Set(ByVal Value As String)
            _vlTotalMargemContribuicao = Value
        End Set
    End Property

    ''' <summary>
    ''' The two margin rates are stored independently. Neither is recalculated from the totals.
    ''' </summary>
    Private _txMargemCompra As String
    Public Property TxMargemCompra() As String
        Get
            Return _txMargemCompra
        End Get
        Set(ByVal Value As String)
            _txMargemCompra = Value
        End Set
    End Property

    Private _txMargemVenda As String
    ''' <summary>
    ''' No range or format check is made, so a negative rate, a value with a percent sign or an
    ''' empty string is accepted as is.
    ''' </summary>
    Public Property TxMargemVenda() As String
        Get
            Return _txMargemVenda
        End Get
        Set(ByVal Value As String)
            _txMargemVenda = Value
        End Set
    End Property


#End Region

End Class
