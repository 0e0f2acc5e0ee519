''' <summary>
''' Holds the settings of one connection in plain fields behind read-write properties. Integer
''' identifiers cover the user, client, connection, module and database kind, and text fields cover
''' the device, contact details, label, service address and connection description. No property
''' reads another to derive its value, so callers set each value they need and read it back
''' unchanged, in any order. Integer properties start at 0 and string properties at Nothing until
''' set, so 0 or Nothing can mean either an unset value or a stored one.
''' </summary>
Public Class ConexaoDispositivoMovelVO

#Region " Atributos "

    Private _CdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _CdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            _CdPessoaUsuaria = Value
        End Set
    End Property

    Private _IdCliente As Integer
    Public Property IdCliente() As Integer
        Get
            Return _IdCliente
        End Get
        Set(ByVal Value As Integer)
            _IdCliente = Value
        End Set
    End Property

    Private _IdConexao As Integer
    Public Property IdConexao() As Integer
        Get
            Return _IdConexao
        End Get
        Set(ByVal Value As Integer)
            _IdConexao = Value
        End Set
    End Property

    Private _IdModuloSistema As Integer
    Public Property IdModuloSistema() As Integer
        Get
            Return _IdModuloSistema
        End Get
        Set(ByVal Value As Integer)
            _IdModuloSistema = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a kind code as a bare Integer with no range check, so any value, including 0 and
    ''' negatives, is stored as given.
    ''' </summary>
    Private _noTipoBD As Integer
    Public Property NoTipoBD() As Integer
        Get
            Return _noTipoBD
        End Get
        Set(ByVal Value As Integer)
            _noTipoBD = Value
        End Set
    End Property

    Private _IMEI As String
    Public Property IMEI() As String
        Get
            Return _IMEI
        End Get
        Set(ByVal Value As String)
            _IMEI = Value
        End Set
    End Property

    Private _dsCPF As String
    Public Property DsCPF() As String
        Get
            Return _dsCPF
        End Get
        Set(ByVal Value As String)
            _dsCPF = Value
        End Set
    End Property

    Private _dsTelefone As String
    Public Property DsTelefone() As String
        Get
            Return _dsTelefone
        End Get
        Set(ByVal Value As String)
            _dsTelefone = Value
        End Set
    End Property

    Private _NmCliente As String
    Public Property NmCliente() As String
        Get
            Return _NmCliente
        End Get
        Set(ByVal Value As String)
            _NmCliente = Value
        End Set
    End Property

    Private _dsEtiqueta As String
    Public Property DsEtiqueta() As String
        Get
            Return _dsEtiqueta
        End Get
        Set(ByVal Value As String)
            _dsEtiqueta = Value
        End Set
    End Property

    Private _DsUrlServicoWeb As String
    Public Property DsUrlServicoWeb() As String
        Get
            Return _DsUrlServicoWeb
        End Get
        Set(ByVal Value As String)
            ' The value is stored only when VB string comparison finds it different, and that
            ' comparison treats Nothing and "" as equal. So if the field is Nothing and the caller
            ' sets "", the assignment is skipped and the getter still returns Nothing. Setting
            ' "abc" over Nothing does store "abc".
            If _DsUrlServicoWeb <> Value Then
                _DsUrlServicoWeb = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from IdCliente, and nothing here keeps the two client numbers consistent with
    ''' each other.
    ''' </summary>
    Private _CdClienteNoPosto As Integer
    Public Property CdClienteNoPosto() As Integer
        Get
            Return _CdClienteNoPosto
        End Get
        Set(ByVal Value As Integer)
            _CdClienteNoPosto = Value
        End Set
    End Property

    Private _dsConexao As String
    Public Property DsConexao() As String
        Get
            Return _dsConexao
        End Get
        Set(ByVal Value As String)
            _dsConexao = Value
        End Set
    End Property

#End Region

End Class
