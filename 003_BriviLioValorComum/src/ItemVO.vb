''' <summary>
''' Id and name pair, filled by the two-argument constructor; there is no parameterless constructor.
''' </summary>
Public Class ItemVO

    Private _Id As Integer
    Private _Nome As String

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Nome() As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            _Nome = value
        End Set
    End Property

    ''' <summary>
    ''' The parameters share the property names, so the constructor writes the backing fields
    ''' through Me.
    ''' </summary>
    Public Sub New(Id As Integer, Nome As String)
        Me._Id = Id
        Me._Nome = Nome
    End Sub

End Class
