''' <summary>
''' Mutable data holder for one adjustment entry, combining integer references to a card
''' administrator, a file and a sales summary with a decimal amount, type codes and the original
''' transaction's document, card, terminal and dates. Each property only returns or stores its own
''' private field, so the object holds exactly what its filler assigned, with no checks or derived
''' values. Fields left unset keep the .NET defaults: zero for numbers, Nothing for strings and
''' Date.MinValue for dates.
''' </summary>
Public Class AjusteEDIVO
    Private _idAdministradoraCartao As Integer
    Private _noEstabelecimento As Integer
    Private _idArquivoEDI As Integer
    Private _idResumoDeVenda As Integer
    ''' <summary>
    ''' IdTipoAjusteEDI, NoTipoAjusteEDI and DsTipoAjusteEDI are stored separately, and nothing here
    ''' keeps the two integers and the text in step, so whoever fills one must fill the others
    ''' consistently.
    ''' </summary>
    Private _idTipoAjusteEDI As Integer
    Private _idAjusteEDI As Integer
    Private _dsNumeroDocumento As String
    ''' <summary>
    ''' Decimal keeps exact cents; the sign is stored as given and never inspected here.
    ''' </summary>
    Private _vlAjusteEDI As Decimal
    Private _noTipoAjusteEDI As Integer
    Private _dsTipoAjusteEDI As String
    ''' <summary>
    ''' A Date cannot be Nothing, so an unset cancellation date reads as Date.MinValue; readers
    ''' should test for that value, not for Nothing.
    ''' </summary>
    Private _dtSolicitacaoCancelamento As Date
    ''' <summary>
    ''' Kept as String, so leading zeros and any masking characters survive unchanged.
    ''' </summary>
    Private _dsNumeroCartao As String
    ''' <summary>
    ''' Held as Integer while DsComprovanteVendaOriginal is a String, so these two original
    ''' references need different conversions when they are read from or written to text.
    ''' </summary>
    Private _noResumoDeVendaOriginal As Integer
    Private _dsComprovanteVendaOriginal As String
    Private _dtTransacaoOriginal As Date
    Private _dsTerminal As String
    ''' <summary>
    ''' Like the other Date fields, this reads Date.MinValue until a value is assigned.
    ''' </summary>
    Private _dtPagamentoOriginal As Date

    Public Property IdAdministradoraCartao As Integer
        Get
            Return _idAdministradoraCartao
        End Get
        Set(value As Integer)
            _idAdministradoraCartao = value
        End Set
    End Property

    Public Property NoEstabelecimento As Integer
        Get
            Return _noEstabelecimento
        End Get
        Set(value As Integer)
            _noEstabelecimento = value
        End Set
    End Property

    Public Property IdArquivoEDI As Integer
        Get
            Return _idArquivoEDI
        End Get
        Set(value As Integer)
            _idArquivoEDI = value
        End Set
    End Property

    Public Property IdResumoDeVenda As Integer
        Get
            Return _idResumoDeVenda
        End Get
        Set(value As Integer)
            _idResumoDeVenda = value
        End Set
    End Property

    Public Property IdTipoAjusteEDI As Integer
        Get
            Return _idTipoAjusteEDI
        End Get
        Set(value As Integer)
            _idTipoAjusteEDI = value
        End Set
    End Property

    Public Property IdAjusteEDI As Integer
        Get
            Return _idAjusteEDI
        End Get
        Set(value As Integer)
            _idAjusteEDI = value
        End Set
    End Property

    Public Property DsNumeroDocumento As String
        Get
            Return _dsNumeroDocumento
        End Get
        Set(value As String)
            _dsNumeroDocumento = value
        End Set
    End Property

    Public Property VlAjusteEDI As Decimal
        Get
            Return _vlAjusteEDI
        End Get
        Set(value As Decimal)
            _vlAjusteEDI = value
        End Set
    End Property

    Public Property NoTipoAjusteEDI As Integer
        Get
            Return _noTipoAjusteEDI
        End Get
        Set(value As Integer)
            _noTipoAjusteEDI = value
        End Set
    End Property

    Public Property DsTipoAjusteEDI As String
        Get
            Return _dsTipoAjusteEDI
        End Get
        Set(value As String)
            _dsTipoAjusteEDI = value
        End Set
    End Property

    Public Property DtSolicitacaoCancelamento As Date
        Get
            Return _dtSolicitacaoCancelamento
        End Get
        Set(value As Date)
            _dtSolicitacaoCancelamento = value
        End Set
    End Property

    Public Property DsNumeroCartao As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(value As String)
            _dsNumeroCartao = value
        End Set
    End Property

    Public Property NoResumoDeVendaOriginal As Integer
        Get
            Return _noResumoDeVendaOriginal
        End Get
        Set(value As Integer)
            _noResumoDeVendaOriginal = value
        End Set
    End Property

    Public Property DsComprovanteVendaOriginal As String
        Get
            Return _dsComprovanteVendaOriginal
        End Get
        Set(value As String)
            _dsComprovanteVendaOriginal = value
        End Set
    End Property

    Public Property DtTransacaoOriginal As Date
        Get
            Return _dtTransacaoOriginal
        End Get
        Set(value As Date)
            _dtTransacaoOriginal = value
        End Set
    End Property

    Public Property DsTerminal As String
        Get
            Return _dsTerminal
        End Get
        Set(value As String)
            _dsTerminal = value
        End Set
    End Property

    Public Property DtPagamentoOriginal As Date
        Get
            Return _dtPagamentoOriginal
        End Get
        Set(value As Date)
            _dtPagamentoOriginal = value
        End Set
    End Property
End Class
