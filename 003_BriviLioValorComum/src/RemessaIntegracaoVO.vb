''' <summary>
''' Mutable record that pairs an integer ID and a batch code with a date and three strings for a
''' table, a key field and a key value; each property only stores and returns its field.
''' </summary>
Public Class RemessaIntegracaoVO

    Private _iD As Integer
    Private _tabela As String
    ''' <summary>
    ''' CampoChave and Chave are separate strings, and nothing checks that the value belongs to the
    ''' named field or table.
    ''' </summary>
    Private _campoChave As String
    Private _chave As String
    ''' <summary>
    ''' Reads Date.MinValue until a value is assigned.
    ''' </summary>
    Private _data As Date
    Private _codLote As Integer

    Public Property ID() As Integer
        Get
            Return _iD
        End Get
        Set(ByVal value As Integer)
            _iD = value
        End Set
    End Property

    Public Property Tabela() As String
        Get
            Return _tabela
        End Get
        Set(ByVal value As String)
            _tabela = value
        End Set
    End Property

    Public Property CampoChave() As String
        Get
            Return _campoChave
        End Get
        Set(ByVal value As String)
            _campoChave = value
        End Set
    End Property

    Public Property Chave() As String
        Get
            Return _chave
        End Get
        Set(ByVal value As String)
            _chave = value
        End Set
    End Property

    Public Property Data() As Date
        Get
            Return _data
        End Get
        Set(ByVal value As Date)
            _data = value
        End Set
    End Property

    Public Property CodLote() As Integer
        Get
            Return _codLote
        End Get
        Set(ByVal value As Integer)
            _codLote = value
        End Set
    End Property

End Class
