Namespace VO
    ''' <summary>
    ''' Mutable record in the VO namespace in which each property sits right after its private
    ''' backing field and simply stores and returns the value. It carries a product code and name, a
    ''' quantity, costs, prices and two margin rates. Every value apart from the code and name is
    ''' Decimal, and none is computed from another here.
    ''' </summary>
    Public Class PrecoNotaEntradaVO

        Private _CdProdutoItem As Integer
        Public Property CdProdutoItem() As Integer
            Get
                Return _CdProdutoItem
            End Get
            Set(value As Integer)
                _CdProdutoItem = value
            End Set
        End Property

        Private _NmProduto As String
        Public Property NmProduto() As String
            Get
                Return _NmProduto
            End Get
            Set(value As String)
                _NmProduto = value
            End Set
        End Property

        Private _QtUnidadeItem As Decimal
        Public Property QtUnidadeItem() As Decimal
            Get
                Return _QtUnidadeItem
            End Get
            Set(value As Decimal)
                _QtUnidadeItem = value
            End Set
        End Property

        Private _VlUnitFinal As Decimal
        Public Property VlUnitFinal() As Decimal
            Get
                Return _VlUnitFinal
            End Get
            Set(value As Decimal)
                _VlUnitFinal = value
            End Set
        End Property

        Private _VlDespesa As Decimal
        Public Property VlDespesa() As Decimal
            Get
                Return _VlDespesa
            End Get
            Set(value As Decimal)
                _VlDespesa = value
            End Set
        End Property

        ''' <summary>
        ''' VlCustoFina is stored as given and is not computed from VlUnitFinal or VlDespesa, so
        ''' setting those two leaves it at 0.
        ''' </summary>
        Private _VlCustoFina As Decimal
        Public Property VlCustoFina() As Decimal
            Get
                Return _VlCustoFina
            End Get
            Set(value As Decimal)
                _VlCustoFina = value
            End Set
        End Property

        ''' <summary>
        ''' VlPrecoProposto and VlPreco are separate fields, so both values can be held at once, and
        ''' assigning one never changes the other.
        ''' </summary>
        Private _VlPrecoProposto As Decimal
        Public Property VlPrecoProposto() As Decimal
            Get
                Return _VlPrecoProposto
            End Get
            Set(value As Decimal)
                _VlPrecoProposto = value
            End Set
        End Property

        ''' <summary>
        ''' TxMargem and TxMargemAtual are separate Decimals with no scale fixed here. Neither is
        ''' recalculated when VlPreco or VlPrecoProposto changes.
        ''' </summary>
        Private _TxMargem As Decimal
        Public Property TxMargem() As Decimal
            Get
                Return _TxMargem
            End Get
            Set(value As Decimal)
                _TxMargem = value
            End Set
        End Property

        Private _VlPreco As Decimal
        Public Property VlPreco() As Decimal
            Get
                Return _VlPreco
            End Get
            Set(value As Decimal)
                _VlPreco = value
            End Set
        End Property

        Private _TxMargemAtual As Decimal
        Public Property TxMargemAtual() As Decimal
            Get
                Return _TxMargemAtual
            End Get
            Set(value As Decimal)
                _TxMargemAtual = value
            End Set
        End Property

    End Class
End Namespace
