' Plain data holder: integer codes, a total, a quantity, a timestamp, terminal text and a list of
' AbastecimentoBO items.
Namespace Model
Public Class Abastecimento
    Property CdBico As Integer
    Property VlTotal As Decimal
    Property QtQuantidade As Decimal
    Property CdAbastecimento As Integer
    Property DsHorario As DateTime
    Property CdFunrionarioAbasteceu As Integer
    Property Terminal As String
    Property CdFuncionario As Integer
    Property ListAbastecimentos As List(Of BriviLio.Valor.AbastecimentoBO)

End Class
End Namespace
