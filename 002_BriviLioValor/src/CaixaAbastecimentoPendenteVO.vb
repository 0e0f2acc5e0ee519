''' <summary>
''' A fuelling still pending in a cash session (CaixaBP.ConsultarCaixaAbastecimentoPendente).
''' </summary>
Public Class CaixaAbastecimentoPendenteVO

    Public Property NmProduto As String
    Public Property CdBico As Integer
    Public Property CdAbastecimento As Integer
    Public Property TpOrigemRegistro As Integer
    Public Property DtTermino As Date
    Public Property NoContador As Integer
    Public Property QtLitros As Decimal
    Public Property VlPreco As Decimal
    ''' <summary>
    ''' Every property is auto-implemented with no checks, so VlTotal holds the value as read and is
    ''' not recomputed from QtLitros and VlPreco.
    ''' </summary>
    Public Property VlTotal As Decimal
    Public Property NoEncerranteFechamento As Decimal
    Public Property CdCaixa As Integer

End Class
