''' <summary>
''' Holds one line of a financial position report: a group number and text, an item number and text
''' within that group, a person code and name, and a due date and total, both as strings. The object
''' neither holds its items nor links to other lines, so callers group rows by NoGrupo and NoItem
''' themselves. Every accessor simply stores and returns its field.
''' </summary>
Public Class PosicaoFinanceiraVO

#Region " Atributos "

    Private _noGrupo As Integer
    Public Property NoGrupo() As Integer
        Get
            Return _noGrupo
        End Get
        Set(ByVal Value As Integer)
            _noGrupo = Value
        End Set
    End Property

    Private _dsGrupo As String
    Public Property DsGrupo() As String
        Get
            Return _dsGrupo
        End Get
        Set(ByVal Value As String)
            _dsGrupo = Value
        End Set
    End Property

    Private _noItem As Integer
    Public Property NoItem() As Integer
        Get
            Return _noItem
        End Get
        Set(ByVal Value As Integer)
            _noItem = Value
        End Set
    End Property

    Private _dsItem As String
    Public Property DsItem() As String
        Get
            Return _dsItem
        End Get
        Set(ByVal Value As String)
            _dsItem = Value
        End Set
    End Property

    Private _cdPessoa As Integer
    Public Property CdPessoa() As Integer
        Get
            Return _cdPessoa
        End Get
        Set(ByVal Value As Integer)
            _cdPessoa = Value
        End Set
    End Property

    Private _nmPessoa As String
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal Value As String)
            _nmPessoa = Value
        End Set
    End Property

    Private _dtVencimento As String
    Public Property DtVencimento() As String
        Get
            Return _dtVencimento
        End Get
        Set(ByVal Value As String)
            _dtVencimento = Value
        End Set
    End Property

    ''' <summary>
    ''' The total is text, so "250,00" from one line and "100,00" from another cannot be added
    ''' without parsing them first.
    ''' </summary>
    Private _vlTotal As String
    Public Property VlTotal() As String
        Get
            Return _vlTotal
        End Get
        Set(ByVal Value As String)
            _vlTotal = Value
        End Set
    End Property

#End Region


End Class
