''' <summary>
''' Carries three values as a serializable record with no logic of its own: an Int32 index, a
''' description string and a client-name string. Every property reads or writes its backing field,
''' so strings start as Nothing and the index starts at 0.
''' </summary>
<Serializable()> _
Public Class ExtratoCriticaArquivoEDIBO
    Private _vlIndexCritica As Int32
    Public Property VlIndexCritica() As Int32
        Get
            Return _vlIndexCritica
        End Get
        Set(ByVal value As Int32)
            _vlIndexCritica = value
        End Set
    End Property

    Private _dsCritica As String
    Public Property DsCritica() As String
        Get
            Return _dsCritica
        End Get
        Set(ByVal value As String)
            _dsCritica = value
        End Set
    End Property

    Private _nmCliente As String
    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal value As String)
            _nmCliente = value
        End Set
    End Property
End Class
