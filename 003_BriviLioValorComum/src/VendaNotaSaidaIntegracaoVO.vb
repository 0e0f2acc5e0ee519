''' <summary>
''' Holds one record whose members use upper-case names, each backed by a private field and exposed
''' through a plain get/set property. Several one-character flags are typed Char, which holds
''' exactly one character and starts as ChrW(0) rather than a space or letter, so an unset flag
''' matches no ordinary character. Dates start at Date.MinValue, numbers at 0 and Strings at
''' Nothing, and nothing links the totals, keys or status fields to one another.
''' </summary>
Public Class VendaNotaSaidaIntegracaoVO

    Private _CODNFC As Integer
    ''' <summary>
    ''' Because _TIPO, _PROC, _CANCELADA and _STATUSNFE are Char, each can hold only one character;
    ''' a longer code could not be stored here without changing the type.
    ''' </summary>
    Private _TIPO As Char
    ''' <summary>
    ''' _NRONF and _NROPEDIDO are Strings, so leading zeros are kept, whereas _CODNFC is an Integer
    ''' and drops them.
    ''' </summary>
    Private _NRONF As String
    Private _NROPEDIDO As String
    Private _DTEMISSAO As Date
    ''' <summary>
    ''' _TOTALNF, _TOTALPROD, _TOTALICM and _TOTALDESC are stored independently. Setting _TOTALPROD
    ''' to 100.00 and _TOTALDESC to 10.00 leaves _TOTALNF at 0 until it is assigned, because no
    ''' member computes it.
    ''' </summary>
    Private _TOTALNF As Decimal
    Private _TOTALPROD As Decimal
    Private _TOTALICM As Decimal
    Private _TOTALDESC As Decimal
    Private _PROC As Char
    Private _CANCELADA As Char
    ''' <summary>
    ''' _MODELO is an Integer while _SERIE is a String, so a series with leading zeros keeps them
    ''' but a model does not.
    ''' </summary>
    Private _MODELO As Integer
    Private _SERIE As String
    Private _IDEMPRESA As Integer
    ''' <summary>
    ''' _CHAVENFE and _CHAVE are separate Strings with no format or length check and no link between
    ''' them.
    ''' </summary>
    Private _CHAVENFE As String
    Private _STATUSNFE As Char
    Private _PROTOCOLO_NFE As String
    Private _CODVENDEDOR As Integer
    Private _DTCADASTRO As Date
    Private _PROTOCOLO_CANCELAMENTO As String
    ''' <summary>
    ''' _ARQUIVO_XML is a plain String that the class neither parses nor checks, so any text or
    ''' Nothing is stored.
    ''' </summary>
    Private _ARQUIVO_XML As String
    ''' <summary>
    ''' _DTHORASAIDA, _DTEMISSAO, _DTCADASTRO and _DTPROCESSAMENTO have no ordering enforced, and
    ''' any of them may stay at Date.MinValue.
    ''' </summary>
    Private _DTHORASAIDA As Date
    Private _CHAVE As String
    Private _DTPROCESSAMENTO As Date
    ''' <summary>
    ''' _IND_PGTO is an Integer with no range check, so any value, negatives included, is stored.
    ''' </summary>
    Private _IND_PGTO As Integer

    Public Property CODNFC As Integer
        Get
            Return _CODNFC
        End Get
        Set(value As Integer)
            _CODNFC = value
        End Set
    End Property

    ''' <summary>
    ''' A Char property cannot hold Nothing as a missing value; assigning Nothing stores ChrW(0).
    ''' </summary>
    Public Property TIPO As Char
        Get
            Return _TIPO
        End Get
        Set(value As Char)
            _TIPO = value
        End Set
    End Property

    Public Property NRONF As String
        Get
            Return _NRONF
        End Get
        Set(value As String)
            _NRONF = value
        End Set
    End Property

    Public Property NROPEDIDO As String
        Get
            Return _NROPEDIDO
        End Get
        Set(value As String)
            _NROPEDIDO = value
        End Set
    End Property

    Public Property DTEMISSAO As Date
        Get
            Return _DTEMISSAO
        End Get
        Set(value As Date)
            _DTEMISSAO = value
        End Set
    End Property

    Public Property TOTALNF As Decimal
        Get
            Return _TOTALNF
        End Get
        Set(value As Decimal)
            _TOTALNF = value
        End Set
    End Property

    Public Property TOTALPROD As Decimal
        Get
            Return _TOTALPROD
        End Get
        Set(value As Decimal)
            _TOTALPROD = value
        End Set
    End Property

    Public Property TOTALICM As Decimal
        Get
            Return _TOTALICM
        End Get
        Set(value As Decimal)
            _TOTALICM = value
        End Set
    End Property

    Public Property TOTALDESC As Decimal
        Get
            Return _TOTALDESC
        End Get
        Set(value As Decimal)
            _TOTALDESC = value
        End Set
    End Property

    Public Property PROC As Char
        Get
            Return _PROC
        End Get
        Set(value As Char)
            _PROC = value
        End Set
    End Property

    Public Property CANCELADA As Char
        Get
            Return _CANCELADA
        End Get
        Set(value As Char)
            _CANCELADA = value
        End Set
    End Property

    Public Property MODELO As Integer
        Get
            Return _MODELO
        End Get
        Set(value As Integer)
            _MODELO = value
        End Set
    End Property

    Public Property SERIE As String
        Get
            Return _SERIE
        End Get
        Set(value As String)
            _SERIE = value
        End Set
    End Property

    Public Property IDEMPRESA As Integer
        Get
            Return _IDEMPRESA
        End Get
        Set(value As Integer)
            _IDEMPRESA = value
        End Set
    End Property

    Public Property CHAVENFE As String
        Get
            Return _CHAVENFE
        End Get
        Set(value As String)
            _CHAVENFE = value
        End Set
    End Property

    Public Property STATUSNFE As Char
        Get
            Return _STATUSNFE
        End Get
        Set(value As Char)
            _STATUSNFE = value
        End Set
    End Property

    Public Property PROTOCOLO_NFE As String
        Get
            Return _PROTOCOLO_NFE
        End Get
        Set(value As String)
            _PROTOCOLO_NFE = value
        End Set
    End Property

    Public Property CODVENDEDOR As Integer
        Get
            Return _CODVENDEDOR
        End Get
        Set(value As Integer)
            _CODVENDEDOR = value
        End Set
    End Property

    Public Property DTCADASTRO As Date
        Get
            Return _DTCADASTRO
        End Get
        Set(value As Date)
            _DTCADASTRO = value
        End Set
    End Property

    Public Property PROTOCOLO_CANCELAMENTO As String
        Get
            Return _PROTOCOLO_CANCELAMENTO
        End Get
        Set(value As String)
            _PROTOCOLO_CANCELAMENTO = value
        End Set
    End Property

    Public Property ARQUIVO_XML As String
        Get
            Return _ARQUIVO_XML
        End Get
        Set(value As String)
            _ARQUIVO_XML = value
        End Set
    End Property

    Public Property DTHORASAIDA As Date
        Get
            Return _DTHORASAIDA
        End Get
        Set(value As Date)
            _DTHORASAIDA = value
        End Set
    End Property

    Public Property CHAVE As String
        Get
            Return _CHAVE
        End Get
        Set(value As String)
            _CHAVE = value
        End Set
    End Property

    Public Property DTPROCESSAMENTO As Date
        Get
            Return _DTPROCESSAMENTO
        End Get
        Set(value As Date)
            _DTPROCESSAMENTO = value
        End Set
    End Property

    Public Property IND_PGTO As Integer
        Get
            Return _IND_PGTO
        End Get
        Set(value As Integer)
            _IND_PGTO = value
        End Set
    End Property


End Class
