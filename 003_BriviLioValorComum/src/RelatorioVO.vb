''' <summary>
''' Pairs a String with an Integer through plain properties. The class stores no position, so any
''' order among instances comes from the collection holding them.
''' </summary>
Public Class RelatorioVO

    Private _dsLinha As String
    Private _noRelatorio As Integer

    Public Property DsLinha As String
        Get
            Return _dsLinha
        End Get
        Set(value As String)
            _dsLinha = value
        End Set
    End Property

    Public Property NoRelatorio As Integer
        Get
            Return _noRelatorio
        End Get
        Set(value As Integer)
            _noRelatorio = value
        End Set
    End Property
End Class
