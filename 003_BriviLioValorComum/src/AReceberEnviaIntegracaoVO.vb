''' <summary>
''' Carries one record as plain get/set pairs over private fields. Every getter returns its field,
''' and every setter overwrites it with no check, conversion or side effect, so the object holds
''' exactly what the caller last assigned. Integer and Decimal fields start at 0, Date fields at
''' Date.MinValue and String fields at Nothing, so a reader cannot tell a field that was never set
''' from one set to that default. Nothing in the class ties fields together, and any consistency
''' between them is up to the code that fills it.
''' </summary>
Public Class AReceberEnviaIntegracaoVO

    Private _codRCB As Integer
    Private _duplicata As String
    ''' <summary>
    ''' _nroCupom, _nroPedido and _duplicata are Strings while _nroDup is an Integer. The text
    ''' fields keep leading zeros and can be Nothing, whereas the Integer reads 0 both when unset
    ''' and when set to zero.
    ''' </summary>
    Private _nroCupom As String
    Private _doCNF As String
    Private _obs As String
    Private _dtVenda As Date
    Private _codVendedor As Integer
    Private _codCobrador As Integer
    Private _codOperador As Integer
    Private _codParceiro As Integer
    ''' <summary>
    ''' _quitada, _logado and _gerado are Strings rather than Booleans, so the class accepts any
    ''' text, including Nothing or an empty string, and leaves its meaning to callers.
    ''' </summary>
    Private _quitada As String
    Private _logado As String
    Private _nroPedido As String
    ''' <summary>
    ''' The capital C differs from the other fields' style but changes nothing, since VB names are
    ''' case-insensitive. Adding a field that differs from an existing one only by case would be a
    ''' duplicate declaration.
    ''' </summary>
    Private _CodEmpresa As Integer
    Private _gerado As String
    ''' <summary>
    ''' Money-like values use Decimal, which keeps base-10 fractions exact: 0.1 + 0.2 assigned here
    ''' reads back as 0.3, where Double would not.
    ''' </summary>
    Private _valor As Decimal
    Private _txJuros As Decimal
    ''' <summary>
    ''' _DtVenc and _dtVenda are independent, and neither setter checks that one comes before the
    ''' other.
    ''' </summary>
    Private _DtVenc As Date
    Private _tipoDOC As String
    Private _nroDup As Integer
    Private _codPDV As Integer
    Private _idPGTO As Integer
    Private _chave As String

    Public Property CodRCB As Integer
        Get
            Return _codRCB
        End Get
        Set(value As Integer)
            _codRCB = value
        End Set
    End Property

    Public Property Duplicata As String
        Get
            Return _duplicata
        End Get
        Set(value As String)
            _duplicata = value
        End Set
    End Property

    Public Property NroCupom As String
        Get
            Return _nroCupom
        End Get
        Set(value As String)
            _nroCupom = value
        End Set
    End Property

    Public Property DoCNF As String
        Get
            Return _doCNF
        End Get
        Set(value As String)
            _doCNF = value
        End Set
    End Property

    Public Property Obs As String
        Get
            Return _obs
        End Get
        Set(value As String)
            _obs = value
        End Set
    End Property

    Public Property DtVenda As Date
        Get
            Return _dtVenda
        End Get
        Set(value As Date)
            _dtVenda = value
        End Set
    End Property

    Public Property CodVendedor As Integer
        Get
            Return _codVendedor
        End Get
        Set(value As Integer)
            _codVendedor = value
        End Set
    End Property

    Public Property CodCobrador As Integer
        Get
            Return _codCobrador
        End Get
        Set(value As Integer)
            _codCobrador = value
        End Set
    End Property

    Public Property CodOperador As Integer
        Get
            Return _codOperador
        End Get
        Set(value As Integer)
            _codOperador = value
        End Set
    End Property

    Public Property CodParceiro As Integer
        Get
            Return _codParceiro
        End Get
        Set(value As Integer)
            _codParceiro = value
        End Set
    End Property

    Public Property Quitada As String
        Get
            Return _quitada
        End Get
        Set(value As String)
            _quitada = value
        End Set
    End Property

    Public Property Logado As String
        Get
            Return _logado
        End Get
        Set(value As String)
            _logado = value
        End Set
    End Property

    Public Property NroPedido As String
        Get
            Return _nroPedido
        End Get
        Set(value As String)
            _nroPedido = value
        End Set
    End Property

    Public Property CodEmpresa As Integer
        Get
            Return _CodEmpresa
        End Get
        Set(value As Integer)
            _CodEmpresa = value
        End Set
    End Property

    Public Property Gerado As String
        Get
            Return _gerado
        End Get
        Set(value As String)
            _gerado = value
        End Set
    End Property

    Public Property Valor As Decimal
        Get
            Return _valor
        End Get
        Set(value As Decimal)
            _valor = value
        End Set
    End Property

    Public Property TxJuros As Decimal
        Get
            Return _txJuros
        End Get
        Set(value As Decimal)
            _txJuros = value
        End Set
    End Property

    Public Property DtVenc As Date
        Get
            Return _DtVenc
        End Get
        Set(value As Date)
            _DtVenc = value
        End Set
    End Property

    Public Property TipoDoc As String
        Get
            Return _tipoDOC
        End Get
        Set(value As String)
            _tipoDOC = value
        End Set
    End Property

    Public Property NroDup As Integer
        Get
            Return _nroDup
        End Get
        Set(value As Integer)
            _nroDup = value
        End Set
    End Property

    Public Property CodPDV As Integer
        Get
            Return _codPDV
        End Get
        Set(value As Integer)
            _codPDV = value
        End Set
    End Property

    Public Property IdPGTO As Integer
        Get
            Return _idPGTO
        End Get
        Set(value As Integer)
            _idPGTO = value
        End Set
    End Property

    ''' <summary>
    ''' Chave is stored as given, with no length or format check.
    ''' </summary>
    Public Property Chave As String
        Get
            Return _chave
        End Get
        Set(value As String)
            _chave = value
        End Set
    End Property

End Class
