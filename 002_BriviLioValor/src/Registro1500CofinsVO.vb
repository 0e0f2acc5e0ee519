''' <summary>
''' Keeps one credit entry, identified by year and month, as a set of Decimal amounts behind plain
''' read-write properties. Values pass through getters and setters unchanged, and no amount is
''' computed from the others, so the caller is responsible for filling them in consistently.
''' </summary>
Public Class Registro1500CofinsVO


    ''' <summary>
    ''' Year and month are separate Integers with no range check, so a month of 13 or 0 is stored as
    ''' given; both read 0 until set.
    ''' </summary>
    Private _NoAnoCredito As Integer

    Public Property NoAnoCredito() As Integer
        Get
            Return _NoAnoCredito
        End Get
        Set(ByVal value As Integer)
            _NoAnoCredito = value
        End Set
    End Property

    Private _NoMesCredito As Integer

    Public Property NoMesCredito() As Integer
        Get
            Return _NoMesCredito
        End Get
        Set(ByVal value As Integer)
            _NoMesCredito = value
        End Set
    End Property

    Private _VlCredito As Decimal

    Public Property VlCredito() As Decimal
        Get
            Return _VlCredito
        End Get
        Set(ByVal value As Decimal)
            _VlCredito = value
        End Set
    End Property

    Private _VlCreditoExtemporaneo As Decimal

    Public Property VlCreditoExtemporaneo() As Decimal
        Get
            Return _VlCreditoExtemporaneo
        End Get
        Set(ByVal value As Decimal)
            _VlCreditoExtemporaneo = value
        End Set
    End Property

    ''' <summary>
    ''' This amount is independent of VlCredito and VlCreditoExtemporaneo: setting those to 100 and
    ''' 20 leaves it at 0 until it is assigned directly.
    ''' </summary>
    Private _VlCreditoDisponivelParaUtilizacao As Decimal

    Public Property VlCreditoDisponivelParaUtilizacao() As Decimal
        Get
            Return _VlCreditoDisponivelParaUtilizacao
        End Get
        Set(ByVal value As Decimal)
            _VlCreditoDisponivelParaUtilizacao = value
        End Set
    End Property

    Private _VlCreditoUtilizadoEmPeriodosAnteriores As Decimal

    Public Property VlCreditoUtilizadoEmPeriodosAnteriores() As Decimal
        Get
            Return _VlCreditoUtilizadoEmPeriodosAnteriores
        End Get
        Set(ByVal value As Decimal)
            _VlCreditoUtilizadoEmPeriodosAnteriores = value
        End Set
    End Property

    Private _VlCreditoUtilizadoNessePeriodo As Decimal

    Public Property VlCreditoUtilizadoNessePeriodo() As Decimal
        Get
            Return _VlCreditoUtilizadoNessePeriodo
        End Get
        Set(ByVal value As Decimal)
            _VlCreditoUtilizadoNessePeriodo = value
        End Set
    End Property

    ''' <summary>
    ''' VlCreditoPeriodoFuturo is likewise not derived from the utilization amounts above it, and
    ''' its setter accepts negative values.
    ''' </summary>
    Private _VlCreditoPeriodoFuturo As Decimal

    Public Property VlCreditoPeriodoFuturo() As Decimal
        Get
            Return _VlCreditoPeriodoFuturo
        End Get
        Set(ByVal value As Decimal)
            _VlCreditoPeriodoFuturo = value
        End Set
    End Property
End Class
