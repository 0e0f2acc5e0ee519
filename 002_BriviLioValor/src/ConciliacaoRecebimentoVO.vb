''' <summary>
''' Plain data holder with one Int32 day value and three Decimal amounts, without logic.
''' </summary>
Public Class ConciliacaoRecebimentoVO

    Public Property NoDia As int32

    Public Property VlRecebivel As decimal

    Public Property VlRecebivelNaoRecebido As decimal
    Public Property VlRecebimentoSemRecebivel As decimal

End Class
