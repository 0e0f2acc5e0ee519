''' <summary>
''' Pairs a Boolean flag with an Integer minute count behind plain properties. A new instance reads
''' False and 0, and nothing ties the count to the flag or rejects negative values.
''' </summary>
Public Class MonitoramentoSincronizacaoVO

    Private _icUtilizaSincronizacao As Boolean
    Private _qtMinutosUltimaSincronizacao As Integer

    Public Property IcUtilizaSincronizacao() As Boolean
        Get
            Return _icUtilizaSincronizacao
        End Get
        Set(ByVal value As Boolean)
            _icUtilizaSincronizacao = value
        End Set
    End Property

    Public Property QtMinutosUltimaSincronizacao() As Integer
        Get
            Return _qtMinutosUltimaSincronizacao
        End Get
        Set(ByVal value As Integer)
            _qtMinutosUltimaSincronizacao = value
        End Set
    End Property

End Class
