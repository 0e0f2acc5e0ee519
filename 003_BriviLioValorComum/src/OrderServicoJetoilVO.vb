''' <summary>
''' Public-field record for item data, with Char fields for TipoRegistro and StatusItem and a Short
''' position. No totals are derived here from the quantity, price or discount fields.
''' </summary>
Public Class OrderServicoJetoilVO

    Public TipoRegistro As Char
    Public PosicaoItemNaOS As Short
    Public CodigoProduto As String
    Public QuantidadeItem As Decimal
    Public ValorUnitarioItem As Decimal
    Public ValorBrutoItem As Decimal
    Public ValorDescontoItem As Decimal
    Public ValorDescontoRateadoItem As Decimal
    Public ValorTotalItem As Decimal
    Public StatusItem As Char
    Public KMMesesProximaTrocaDoProduto As Integer
    Public MesesProximaTrocaDoProduto As Integer
    Public CRLF As String

End Class
