''' <summary>
''' A cash divergence entered as another credit of a cash session (CaixaBP.ConsultarCaixaOutrosCreditos).
''' </summary>
Public Class CaixaOutrosCreditosVO

    Public Property CdCaixa As Integer
    Public Property CdTipoDivergenciaCaixa As Integer
    Public Property CdCaixaOrigem As Integer
    Public Property NoNaturezaDivergencia As Integer
    Public Property DsDivergenciaCaixa As String
    Public Property DsDivergencia As String
    Public Property VlDivergencia As Decimal

End Class
