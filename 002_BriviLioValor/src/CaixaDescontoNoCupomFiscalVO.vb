''' <summary>
''' A fiscal coupon of a cash session that was given a discount (CaixaBP.ConsultarCaixaDescontoNoCupomFiscal).
''' </summary>
Public Class CaixaDescontoNoCupomFiscalVO

    Public Property NoImpressora As Integer
    Public Property NoCupomFiscal As Integer
    Public Property DtEmissao As Date
    Public Property NmPessoa As String
    Public Property VlTotalLiquido As Decimal
    Public Property VlDescontoCF As Decimal

End Class
