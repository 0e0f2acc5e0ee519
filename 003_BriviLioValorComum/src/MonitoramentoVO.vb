''' <summary>
''' Holds a flag for whether sync is used and a decimal count of minutes.
''' </summary>
Public Class MonitoramentoVO
    Public Property IcUtilizaSincronizacao As Boolean
    Public Property QtMinutosUltimaSincronizacao As Decimal
End Class
