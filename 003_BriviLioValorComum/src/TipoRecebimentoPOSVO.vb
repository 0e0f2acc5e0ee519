''' <summary>
''' Holds an index, an Integer code and a name, all set together by the only constructor and still
''' writable through the properties.
''' </summary>
Public Class TipoRecebimentoPOSVO

    Private _NoIndice As Integer
    Private _CdTipoRecebimento As Integer
    Private _nmTipoRecebimento As String
    Public Property NoIndice As Integer
        Get
            Return _NoIndice
        End Get
        Set(value As Integer)
            _NoIndice = value
        End Set
    End Property

    Public Property CdTipoRecebimento As Integer
        Get
            Return _CdTipoRecebimento
        End Get
        Set(value As Integer)
            _CdTipoRecebimento = value
        End Set
    End Property

    Public Property NmTipoRecebimento As String
        Get
            Return _nmTipoRecebimento
        End Get
        Set(value As String)
            _nmTipoRecebimento = value
        End Set
    End Property

    ''' <summary>
    ''' Without a parameterless constructor, every instance needs all three values, and a Nothing
    ''' name is accepted and stored as is. The parameter names shadow the properties inside this
    ''' body, so the fields are written directly.
    ''' </summary>
    Public Sub New(NoIndice As Integer, CdTipoRecebimento As Integer, NmTipoRecebimento As String)
        _NoIndice = NoIndice
        _CdTipoRecebimento = CdTipoRecebimento
        _nmTipoRecebimento = NmTipoRecebimento
    End Sub

End Class
