''' <summary>
''' Holds one payment-type row of a cash summary. CdTipoRecebimento reads and writes Decimal but
''' stores an Integer through CInt, which rounds to the nearest even number. So 2.5 reads back as 2
''' and 3.7 reads back as 4.
''' </summary>
Public Class VendaPorGrupoCaixaVO
    Private _cdTipoRecebimento As Integer

    Public Property NmGrupoRecebimento As String
    Public Property CdTipoRecebimento As Decimal
        Get
            Return _cdTipoRecebimento
        End Get
        Set(value As Decimal)
            _cdTipoRecebimento = CInt(value)
        End Set
    End Property
    Public Property NmTipoRecebimento As String
    Public Property FleChequeTroco As Boolean
    Public Property ContarDeNoRecebimento As Integer
    Public Property VlTotalRecebimento As Decimal
    Public Property CdCaixa As Integer
    Public Property FleChequeTrocoRetornado As Boolean
End Class
