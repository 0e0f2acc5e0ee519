''' <summary>
''' A receivable paid in a cash session (CaixaBP.ConsultarCaixaContasRecebidas). DtRecebimento is text.
''' </summary>
Public Class CaixaContaRecebidaVO

    Public Property NoSangria As Integer
    Public Property NmTipoRecebimento As String
    Public Property NoRecebimento As Integer
    Public Property NmIdDocumentoRec As String
    Public Property DtRecebimento As String
    Public Property VlRecebimento As Decimal
    Public Property CdContaAReceber As Integer
    Public Property NmPessoa As String
    Public Property CdCaixa As Integer

End Class
