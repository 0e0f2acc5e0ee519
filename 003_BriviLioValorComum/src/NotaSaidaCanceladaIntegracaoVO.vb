''' <summary>
''' Holds one invoice cancellation. Setters store values as given.
''' </summary>
Public Class NotaSaidaCanceladaIntegracaoVO

    ''' <summary>
    ''' Integer fields start at 0. A record whose CODNF_CANCELAMENTO, IDEMPRESA or CODOPERADOR was
    ''' never assigned therefore cannot be told apart from one set to 0.
    ''' </summary>
    Private _CODNF_CANCELAMENTO As Integer
    Private _IDEMPRESA As Integer
    Private _CODOPERADOR As Integer
    ''' <summary>
    ''' NRONF and the other String fields stay Nothing until assigned, so any code that reads them
    ''' must allow for Nothing before calling members on the value.
    ''' </summary>
    Private _NRONF As String
    Private _NROPEDIDO As String
    ''' <summary>
    ''' Date is a value type, so an unset DTCANCELAMENTO reads as Date.MinValue rather than Nothing.
    ''' Code that checks whether a cancellation date exists has to compare against that value.
    ''' </summary>
    Private _DTCANCELAMENTO As Date
    ''' <summary>
    ''' MODELO is an Integer, so leading zeros are not kept: a model given as "05" is stored and
    ''' returned as 5.
    ''' </summary>
    Private _MODELO As Integer
    ''' <summary>
    ''' A Char holds exactly one character, so a series code of two or more characters cannot be
    ''' stored without changing this field's type.
    ''' </summary>
    Private _SERIE As Char
    Private _CHAVENFE As String
    Private _PROTOCOLO_CANCELAMENTO As String
    Private _STATUSCANCELAMENTO As Char
    Private _MOTIVO As String
    Private _CHAVE As String
    Private _ARQUIVO_XML_CANCELAMENTO As String

    ''' <summary>
    ''' CODNF_CANCELAMENTO and the other Integer properties accept any value from -2,147,483,648 to
    ''' 2,147,483,647. No sign or range check is made, so negative codes are stored as given.
    ''' </summary>
    Public Property CODNF_CANCELAMENTO() As Integer
        Get
            Return _CODNF_CANCELAMENTO
        End Get
        Set(value As Integer)
            _CODNF_CANCELAMENTO = value
        End Set
    End Property

    Public Property IDEMPRESA() As Integer
        Get
            Return _IDEMPRESA
        End Get
        Set(value As Integer)
            _IDEMPRESA = value
        End Set
    End Property

    Public Property CODOPERADOR() As Integer
        Get
            Return _CODOPERADOR
        End Get
        Set(value As Integer)
            _CODOPERADOR = value
        End Set
    End Property

    ''' <summary>
    ''' NRONF and NROPEDIDO are strings, so leading zeros are kept.
    ''' </summary>
    Public Property NRONF() As String
        Get
            Return _NRONF
        End Get
        Set(value As String)
            _NRONF = value
        End Set
    End Property

    Public Property NROPEDIDO() As String
        Get
            Return _NROPEDIDO
        End Get
        Set(value As String)
            _NROPEDIDO = value
        End Set
    End Property

    ''' <summary>
    ''' Because Date is a value type, the getter returns a copy. Changing the returned value does
    ''' not alter the date held in the record.
    ''' </summary>
    Public Property DTCANCELAMENTO() As Date
        Get
            Return _DTCANCELAMENTO
        End Get
        Set(value As Date)
            _DTCANCELAMENTO = value
        End Set
    End Property

    Public Property MODELO() As Integer
        Get
            Return _MODELO
        End Get
        Set(value As Integer)
            _MODELO = value
        End Set
    End Property

    ''' <summary>
    ''' SERIE and STATUSCANCELAMENTO are single Chars that hold Chr(0) until set.
    ''' </summary>
    Public Property SERIE() As Char
        Get
            Return _SERIE
        End Get
        Set(value As Char)
            _SERIE = value
        End Set
    End Property

    ''' <summary>
    ''' CHAVENFE and CHAVE are separate fields, and nothing here keeps them equal.
    ''' </summary>
    Public Property CHAVENFE() As String
        Get
            Return _CHAVENFE
        End Get
        Set(value As String)
            _CHAVENFE = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here links PROTOCOLO_CANCELAMENTO to STATUSCANCELAMENTO. A protocol can be stored
    ''' alongside any status, including the unset Chr(0).
    ''' </summary>
    Public Property PROTOCOLO_CANCELAMENTO() As String
        Get
            Return _PROTOCOLO_CANCELAMENTO
        End Get
        Set(value As String)
            _PROTOCOLO_CANCELAMENTO = value
        End Set
    End Property

    Public Property STATUSCANCELAMENTO() As Char
        Get
            Return _STATUSCANCELAMENTO
        End Get
        Set(value As Char)
            _STATUSCANCELAMENTO = value
        End Set
    End Property

    ''' <summary>
    ''' MOTIVO has no length or content check here, so any limit on the reason text must be enforced
    ''' by the code that fills or stores it.
    ''' </summary>
    Public Property MOTIVO() As String
        Get
            Return _MOTIVO
        End Get
        Set(value As String)
            _MOTIVO = value
        End Set
    End Property

    Public Property CHAVE() As String
        Get
            Return _CHAVE
        End Get
        Set(value As String)
            _CHAVE = value
        End Set
    End Property

    ''' <summary>
    ''' This field holds a String. Nothing here reads or writes a file.
    ''' </summary>
    Public Property ARQUIVO_XML_CANCELAMENTO() As String
        Get
            Return _ARQUIVO_XML_CANCELAMENTO
        End Get
        Set(value As String)
            _ARQUIVO_XML_CANCELAMENTO = value
        End Set
    End Property

End Class
