''' <summary>
''' Holds one expense entry: an integer account code alongside its title and description text, plus
''' the entry date, history text and amount, all as strings. Each property reads and writes its own
''' field with no checks, so a date or amount comes back in exactly the text form the caller
''' supplied.
''' </summary>
Public Class DespesaVO

#Region " Atributos "

    Private _cdContaGerencial As Integer
    Public Property CdContaGerencial() As Integer
        Get
            Return _cdContaGerencial
        End Get
        Set(ByVal Value As Integer)
            _cdContaGerencial = Value
        End Set
    End Property

    Private _dsTitulo As String
    Public Property DsTitulo() As String
        Get
            Return _dsTitulo
        End Get
        Set(ByVal Value As String)
            _dsTitulo = Value
        End Set
    End Property

    Private _dsContaGerencial As String
    Public Property DsContaGerencial() As String
        Get
            Return _dsContaGerencial
        End Get
        Set(ByVal Value As String)
            _dsContaGerencial = Value
        End Set
    End Property

    Private _dtLancamento As String
    Public Property DtLancamento() As String
        Get
            Return _dtLancamento
        End Get
        Set(ByVal Value As String)
            _dtLancamento = Value
        End Set
    End Property

    Private _nmHistorico As String
    Public Property NmHistorico() As String
        Get
            Return _nmHistorico
        End Get
        Set(ByVal Value As String)
            _nmHistorico = Value
        End Set
    End Property

    ''' <summary>
    ''' The amount is text, so a value such as "-15,50" is kept verbatim, and summing entries
    ''' requires parsing it first.
    ''' </summary>
    Private _vlLancamento As String
    Public Property VlLancamento() As String
        Get
            Return _vlLancamento
        End Get
        Set(ByVal Value As String)
            _vlLancamento = Value
        End Set
    End Property

#End Region

End Class
