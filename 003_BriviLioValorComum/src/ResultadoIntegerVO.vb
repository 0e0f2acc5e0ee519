''' <summary>
''' Integer counterpart of ResultadoDecimalVO: NoResultado starts at 0 and DsResultadoErro at
''' Nothing, and the class keeps no link between them.
''' </summary>
Public Class ResultadoIntegerVO

    Private _NoResultado As Integer
    Public Property NoResultado As Integer
        Get
            Return _NoResultado
        End Get
        Set(value As Integer)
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
