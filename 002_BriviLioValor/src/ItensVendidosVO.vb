''' <summary>
''' One product or service sold in a cash session (CaixaBP.ConsultarProdutosVendidos and
''' ConsultarServicosVendidos).
''' </summary>
Public Class ItensVendidosVO

    Public Property NmGrupoProduto As String
    Public Property NmProduto As String
    Public Property CdProduto As Integer
    Public Property QtUnidade As Decimal
    Public Property VlUnitVenda As Decimal
    Public Property VlUnitTabela As Decimal
    Public Property VlTotal As Decimal

End Class
