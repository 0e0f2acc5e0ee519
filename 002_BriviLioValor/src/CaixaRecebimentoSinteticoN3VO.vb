''' <summary>
''' Each receipt of one receipt type in a cash session, third level (CaixaBP.ConsultarRecebimentoCaixaSinteticoN3).
''' Hour, transaction and bank codes are kept as text.
''' </summary>
Public Class CaixaRecebimentoSinteticoN3VO

    Public Property NoRecebimento As Integer
    Public Property NmTipoRecebimento As String
    Public Property NmGrupoRecebimento As String
    Public Property HrTransacaoHost As String
    Public Property NoTransacao As String
    Public Property NoTransacaoTEF As Integer
    Public Property NmRede As String
    Public Property NoAutorizacao As Integer
    Public Property CdCmc7Rec As String
    Public Property CdBancoRec As String
    Public Property CdAgenciaRec As String
    Public Property CdContaRec As String
    Public Property NmIdDocumentoRec As String
    Public Property VlRecebimentoNaoTEF As Decimal
    Public Property VlRecebimentoTEF As Decimal
    Public Property VlTotalRecebimento As Decimal
    Public Property NoTransacaoCancelada As String
    Public Property NoBinCartao As Integer
    Public Property CdSangria As Integer
    Public Property NoIdentificacao As Integer

End Class
