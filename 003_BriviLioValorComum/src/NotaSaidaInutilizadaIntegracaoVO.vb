''' <summary>
''' Mutable record of nine values with upper-case property names, each backed by a field of the same
''' name prefixed with an underscore. No accessor holds any logic. Callers fill the object and read
''' it back as is, and nothing checks that NUMERACAO_INI is not greater than NUMERACAO_FIM or that
''' DTCADASTRO comes after DATA.
''' </summary>
Public Class NotaSaidaInutilizadaIntegracaoVO

    Private _CODINUTILIZACAO As Integer
    Private _DATA As Date
    ''' <summary>
    ''' The range bounds are independent Integers. A range from 15 to 20 is stored as two values and
    ''' is neither expanded nor counted here, and a reversed pair such as 20 and 15 is kept
    ''' unchanged.
    ''' </summary>
    Private _NUMERACAO_INI As Integer
    Private _NUMERACAO_FIM As Integer
    Private _PROTOCOLO As String
    ''' <summary>
    ''' SERIE is a single Char, so only one character fits. A new instance holds the null character
    ''' until SERIE is set.
    ''' </summary>
    Private _SERIE As Char
    Private _CODEMPRESA As Integer
    Private _DTCADASTRO As Date
    Private _TIPONF As String

    Public Property CODINUTILIZACAO() As Integer
        Get
            Return _CODINUTILIZACAO
        End Get
        Set(value As Integer)
            _CODINUTILIZACAO = value
        End Set
    End Property

    Public Property DATA() As Date
        Get
            Return _DATA
        End Get
        Set(value As Date)
            _DATA = value
        End Set
    End Property

    Public Property NUMERACAO_INI() As Integer
        Get
            Return _NUMERACAO_INI
        End Get
        Set(value As Integer)
            _NUMERACAO_INI = value
        End Set
    End Property

    Public Property NUMERACAO_FIM() As Integer
        Get
            Return _NUMERACAO_FIM
        End Get
        Set(value As Integer)
            _NUMERACAO_FIM = value
        End Set
    End Property

    Public Property PROTOCOLO() As String
        Get
            Return _PROTOCOLO
        End Get
        Set(value As String)
            _PROTOCOLO = value
        End Set
    End Property

    Public Property SERIE() As Char
        Get
            Return _SERIE
        End Get
        Set(value As Char)
            _SERIE = value
        End Set
    End Property

    Public Property CODEMPRESA() As Integer
        Get
            Return _CODEMPRESA
        End Get
        Set(value As Integer)
            _CODEMPRESA = value
        End Set
    End Property

    Public Property DTCADASTRO() As Date
        Get
            Return _DTCADASTRO
        End Get
        Set(value As Date)
            _DTCADASTRO = value
        End Set
    End Property

    Public Property TIPONF() As String
        Get
            Return _TIPONF
        End Get
        Set(value As String)
            _TIPONF = value
        End Set
    End Property

End Class
