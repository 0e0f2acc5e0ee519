''' <summary>
''' Plain data holder with integer NoAnoCredito and NoMesCredito plus six Decimal values; nothing
''' checks their ranges or that the amounts relate to each other.
''' </summary>
Public Class Registro1100CofinsVO
    Public Property NoAnoCredito As Integer
    Public Property NoMesCredito As Integer
    Public Property VlCredito As Decimal
    Public Property VlCreditoExtemporaneo As Decimal
    Public Property VlCreditoDisponivelParaUtilizacao As Decimal
    Public Property VlCreditoUtilizadoEmPeriodosAnteriores As Decimal
    Public Property VlCreditoUtilizadoNessePeriodo As Decimal
    Public Property VlCreditoPeriodoFuturo As Decimal
End Class
