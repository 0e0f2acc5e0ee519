''' <summary>
''' A cash divergence entered as another debit of a cash session (CaixaBP.ConsultarCaixaOutrosDebitos).
''' </summary>
Public Class CaixaOutrosDebitosVO

    Public Property CdCaixa As Integer
    Public Property CdTipoDivergenciaCaixa As Integer
    Public Property CdCaixaOrigem As Integer
    Public Property NoNaturezaDivergencia As Integer
    Public Property DsDivergenciaCaixa As String
    Public Property DsDivergencia As String
    Public Property VlDivergencia As Decimal

End Class
