''' <summary>
''' Wraps a single observation text, which reads Nothing until assigned.
''' </summary>
Public Class ObservacaoVO

    Private _DsObservacao As String
    Public Property DsObservacao As String
        Get
            Return _DsObservacao
        End Get
        Set(value As String)
            _DsObservacao = value
        End Set
    End Property

End Class
