' Holds one stock row of text fields, an Integer code, and Decimal quantities and costs, each
' behind a plain get/set property with no validation. No member derives _QtSugestaoDeCompra,
' _QtEstoqueDiasVenda or _QtEstoqueAMais from the sales and stock fields, so they hold whatever
' the caller stored.
Namespace VO
Public Class GestaoEstoqueVO

    ''' <summary>
    ''' _DsComprar is a String rather than a Boolean, so any text or Nothing is accepted.
    ''' </summary>
    Private _DsComprar As String
    Private _NmGrupoProduto As String
    Private _CdProduto As Integer
    Private _NmProduto As String
    ''' <summary>
    ''' The quantities are Decimal, so fractional amounts such as 0.75 are kept exactly; negatives
    ''' are not rejected.
    ''' </summary>
    Private _QtVendaDia As Decimal
    Private _QtVendaPeriodo As Decimal
    Private _QtEstoque As Decimal
    Private _QtSugestaoDeCompra As Decimal
    Private _QtEstoqueDiasVenda As Decimal
    Private _QtEstoqueAMais As Decimal
    ''' <summary>
    ''' _VlCustoMedio and _VlUltimoCusto are independent: setting 10.00 and then 12.00 on
    ''' _VlUltimoCusto leaves _VlCustoMedio at its prior value.
    ''' </summary>
    Private _VlCustoMedio As Decimal
    Private _VlUltimoCusto As Decimal

    Public Property DsComprar As String
        Get
            Return _DsComprar
        End Get
        Set(value As String)
            _DsComprar = value
        End Set
    End Property

    Public Property NmGrupoProduto As String
        Get
            Return _NmGrupoProduto
        End Get
        Set(value As String)
            _NmGrupoProduto = value
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _CdProduto
        End Get
        Set(value As Integer)
            _CdProduto = value
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _NmProduto
        End Get
        Set(value As String)
            _NmProduto = value
        End Set
    End Property

    Public Property QtVendaDia As Decimal
        Get
            Return _QtVendaDia
        End Get
        Set(value As Decimal)
            _QtVendaDia = value
        End Set
    End Property

    Public Property QtVendaPeriodo As Decimal
        Get
            Return _QtVendaPeriodo
        End Get
        Set(value As Decimal)
            _QtVendaPeriodo = value
        End Set
    End Property

    Public Property QtEstoque As Decimal
        Get
            Return _QtEstoque
        End Get
        Set(value As Decimal)
            _QtEstoque = value
        End Set
    End Property

    Public Property QtSugestaoDeCompra As Decimal
        Get
            Return _QtSugestaoDeCompra
        End Get
        Set(value As Decimal)
            _QtSugestaoDeCompra = value
        End Set
    End Property

    Public Property QtEstoqueDiasVenda As Decimal
        Get
            Return _QtEstoqueDiasVenda
        End Get
        Set(value As Decimal)
            _QtEstoqueDiasVenda = value
        End Set
    End Property

    Public Property QtEstoqueAMais As Decimal
        Get
            Return _QtEstoqueAMais
        End Get
        Set(value As Decimal)
            _QtEstoqueAMais = value
        End Set
    End Property

    Public Property VlCustoMedio As Decimal
        Get
            Return _VlCustoMedio
        End Get
        Set(value As Decimal)
            _VlCustoMedio = value
        End Set
    End Property

    Public Property VlUltimoCusto As Decimal
        Get
            Return _VlUltimoCusto
        End Get
        Set(value As Decimal)
            _VlUltimoCusto = value
        End Set
    End Property

End Class
End Namespace
