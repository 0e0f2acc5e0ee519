''' <summary>
''' Three public Decimal fields with no properties or logic, each starting at zero.
''' </summary>
Public Class CaixaGeralVO

    Public VlDinheiroNoCaixaNaoSangrado As Decimal
    Public VlSuprimentoNoCaixa As Decimal
    Public VlRecebimentoDinheiro As Decimal

End Class
