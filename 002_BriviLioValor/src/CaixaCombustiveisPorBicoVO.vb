''' <summary>
''' Fuel sold in a cash session summed per nozzle (CaixaBP.ConsultarVendaCaixaCombustiveisPorBico).
''' </summary>
Public Class CaixaCombustiveisPorBicoVO

    Public Property CdBico As Integer
    Public Property NmProduto As String
    Public Property SomaDeQtUnidade As Decimal
    Public Property VlUnitVenda As Decimal
    Public Property VlUnitTabela As Decimal
    Public Property CdCaixa As Integer
    Public Property VlTotal As Decimal

End Class
