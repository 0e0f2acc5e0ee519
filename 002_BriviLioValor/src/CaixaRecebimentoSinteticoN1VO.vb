''' <summary>
''' Receipts of a cash session summed per payment kind, first level (CaixaBP.ConsultarRecebimentoCaixaSinteticoN1).
''' </summary>
Public Class CaixaRecebimentoSinteticoN1VO

    Public Property NoTipoPagamento As Integer
    Public Property NmGrupoRecebimento As String
    Public Property QtLancamentos As Integer
    Public Property VlRecebimentoNaoTEF As Decimal
    Public Property VlRecebimentoTEF As Decimal
    Public Property VlTotalRecebimento As Decimal

End Class
