''' <summary>
''' Mutable record for one cash-register movement, made of integer codes, a date, decimal amounts
''' and text fields, including a String Chave. The properties come before their backing fields,
''' which VB allows because member order in a class does not matter. Nothing is computed: each
''' getter returns exactly what the matching setter stored.
''' </summary>
Public Class CaixaVendaIntegracaoVO

    Public Property CodCXVendas() As Integer
        Get
            Return _codCXVendas
        End Get
        Set(ByVal value As Integer)
            _codCXVendas = value
        End Set
    End Property

    Public Property NroPDV() As Integer
        Get
            Return _nroPDV
        End Get
        Set(ByVal value As Integer)
            _nroPDV = value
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

    ''' <summary>
    ''' This is a String, whereas CartaoIntegracaoVO holds CodOperadora as Integer, so copying
    ''' between the two needs a conversion that fails on non-numeric text.
    ''' </summary>
    Public Property CodOperadora() As String
        Get
            Return _codOperadora
        End Get
        Set(ByVal value As String)
            _codOperadora = value
        End Set
    End Property

    Public Property NroPedido() As String
        Get
            Return _nroPedido
        End Get
        Set(ByVal value As String)
            _nroPedido = value
        End Set
    End Property

    Public Property Operacao() As String
        Get
            Return _operacao
        End Get
        Set(ByVal value As String)
            _operacao = value
        End Set
    End Property

    ''' <summary>
    ''' Free text; the class does not restrict it to a set of values or tie it to the sign of Valor.
    ''' </summary>
    Public Property DebitoCredito() As String
        Get
            Return _debitoCredito
        End Get
        Set(ByVal value As String)
            _debitoCredito = value
        End Set
    End Property

    Public Property Valor() As Decimal
        Get
            Return _Valor
        End Get
        Set(ByVal value As Decimal)
            _Valor = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of Valor; no relation between the two amounts is enforced, so a caller
    ''' that derives one from the other must do so before assigning.
    ''' </summary>
    Public Property Troco() As Decimal
        Get
            Return _troco
        End Get
        Set(ByVal value As Decimal)
            _troco = value
        End Set
    End Property

    Public Property Coo() As Integer
        Get
            Return _coo
        End Get
        Set(ByVal value As Integer)
            _coo = value
        End Set
    End Property

    Public Property Gnf() As Integer
        Get
            Return _gnf
        End Get
        Set(ByVal value As Integer)
            _gnf = value
        End Set
    End Property

    ''' <summary>
    ''' Same name and type as IdEmpresa in the other integration objects, so this value copies
    ''' across without conversion.
    ''' </summary>
    Public Property IdEmpresa() As Integer
        Get
            Return _IdEmpresa
        End Get
        Set(ByVal value As Integer)
            _IdEmpresa = value
        End Set
    End Property

    Public Property GT() As Decimal
        Get
            Return _GT
        End Get
        Set(ByVal value As Decimal)
            _GT = value
        End Set
    End Property

    Public Property CdSangria() As Integer
        Get
            Return _cdSangria
        End Get
        Set(ByVal value As Integer)
            _cdSangria = value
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

    ''' <summary>
    ''' Backing fields start at zero, Nothing or Date.MinValue until the matching property is set.
    ''' </summary>
    Private _codCXVendas As Integer
    Private _nroPDV As Integer
    Private _data As Date
    Private _codOperadora As String
    Private _nroPedido As String
    Private _operacao As String
    Private _debitoCredito As String
    Private _Valor As Decimal
    Private _troco As Decimal
    Private _coo As Integer
    Private _gnf As Integer
    Private _IdEmpresa As Integer
    Private _GT As Decimal
    Private _cdSangria As Integer
    Private _chave As String
End Class
