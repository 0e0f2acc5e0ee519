''' <summary>
''' Receipts of a cash session summed per receipt type of one payment kind, second level
''' (CaixaBP.ConsultarRecebimentoCaixaSinteticoN2).
''' </summary>
Public Class CaixaRecebimentoSinteticoN2VO

    Public Property NoTipoPagamento As Integer
    Public Property CdTipoRecebimento As Integer
    Public Property NmGrupoRecebimento As String
    Public Property NmTipoRecebimento As String
    Public Property QtLancamentos As Decimal
    Public Property VlRecebimentoNaoTEF As Decimal
    Public Property VlRecebimentoTEF As Decimal
    Public Property VlTotalRecebimento As Decimal

End Class
