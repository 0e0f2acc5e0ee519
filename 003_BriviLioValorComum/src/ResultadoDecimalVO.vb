''' <summary>
''' Returns a Decimal value alongside an error text. Neither is cleared when the other is set, and
''' NoResultado stays 0 unless assigned.
''' </summary>
Public Class ResultadoDecimalVO

    Private _NoResultado As Decimal
    Public Property NoResultado As Decimal
        Get
            Return _NoResultado
        End Get
        Set(value As Decimal)
            _NoResultado = value
        End Set
    End Property

    Private _DsResultadoErro As String
    Public Property DsResultadoErro As String
        Get
            Return _DsResultadoErro
        End Get
        Set(value As String)
            _DsResultadoErro = value
        End Set
    End Property

End Class
