''' <summary>
''' A cash supply (suprimento) received in a cash session (CaixaBP.ConsultarCaixaSuprimentos).
''' </summary>
Public Class CaixaSuprimentoVO

    Public Property NoRecebimento As Integer
    Public Property NmIdDocumentoRec As String
    Public Property VlRecebimento As Decimal
    Public Property NmTipoRecebimento As String
    Public Property NoEstado As Integer
    Public Property DsEstado As String

End Class
