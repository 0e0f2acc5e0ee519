''' <summary>
''' Returns a Boolean outcome with an error text. The two properties are independent: IcResultado
''' starts False and DsResultadoErro starts Nothing until a caller sets them.
''' </summary>
Public Class ResultadoBooleanVO

    Private _icResultado As Boolean
    Public Property IcResultado As Boolean
        Get
            Return _icResultado
        End Get
        Set(value As Boolean)
            _icResultado = value
        End Set
    End Property

    Private _dsResultadoErro As String
    Public Property DsResultadoErro As String
        Get
            Return _dsResultadoErro
        End Get
        Set(value As String)
            _dsResultadoErro = value
        End Set
    End Property

End Class
