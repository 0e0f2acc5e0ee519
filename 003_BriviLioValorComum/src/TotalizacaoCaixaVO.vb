''' <summary>
''' Holds cash totals as eleven pairs of Decimal properties, one pair per category. Each pair has a
''' plain property and a twin ending in 2. Nothing here computes, links or checks the two members of
''' a pair, so callers must fill and read each one themselves. Any member left unset reads as zero.
''' </summary>
Public Class TotalizacaoCaixaVO

    Public Property VlTotServicos2 As Decimal
    Public Property VlTotServicos As Decimal

    Public Property VlTotCombustiveisVend2 As Decimal
    Public Property VlTotCombustiveisVend As Decimal

    Public Property VlTotProdutosVend2 As Decimal
    Public Property VlTotProdutosVend As Decimal

    Public Property VlTotContasRec2 As Decimal
    Public Property VlTotContasRec As Decimal

    Public Property VlRecebimentos2 As Decimal
    Public Property VlRecebimentos As Decimal

    Public Property VlVales2 As Decimal
    Public Property VlVales As Decimal

    Public Property VlVendaCredito2 As Decimal
    Public Property VlVendaCredito As Decimal

    Public Property VlAbastecimentosPendentes2 As Decimal
    Public Property VlAbastecimentosPendentes As Decimal

    Public Property VlOutrosDebitos2 As Decimal
    Public Property VlOutrosDebitos As Decimal

    Public Property VlOutrosCreditos2 As Decimal
    Public Property VlOutrosCreditos As Decimal

    Public Property VlSuprimento2 As Decimal
    Public Property VlSuprimento As Decimal


End Class
