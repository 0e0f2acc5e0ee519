''' <summary>
''' Pairs an Integer code with a Decimal quantity, both set by the only constructor.
''' </summary>
Public Class ProdutoAbastecimentoVO

    Private _CdProduto As Integer
    Private _qtLitros As Decimal

    Public Property CdProduto As Integer
        Get
            Return _CdProduto
        End Get
        Set(value As Integer)
            _CdProduto = value
        End Set
    End Property

    Public Property QtLitros As Decimal
        Get
            Return _qtLitros
        End Get
        Set(value As Decimal)
            _qtLitros = value
        End Set
    End Property

    ''' <summary>
    ''' QtLitros is Decimal, so a value such as 12.345 is kept exactly. It must be passed here
    ''' because no parameterless constructor exists.
    ''' </summary>
    Public Sub New(CdProduto As Integer, QtLitros As Decimal)
        _CdProduto = CdProduto
        _qtLitros = QtLitros
    End Sub

End Class
