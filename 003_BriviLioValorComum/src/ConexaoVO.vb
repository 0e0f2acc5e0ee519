' Carries connection settings as a plain bag of properties: numeric ids and codes, display names,
' a service URL and descriptive texts, with no method that reads or checks them. Values enter only
' through setters and leave through getters, so the object holds whatever the caller last
' assigned. Option Strict On makes implicit narrowing conversions and late binding compile errors
' here, so assigning a String or Long to one of the Integer properties needs an explicit
' conversion.
Option Strict On

''' <summary>
''' Every Integer property starts at 0 and every String at Nothing, so a reader cannot tell an unset
''' value from a stored 0 or a missing text.
''' </summary>
Public Class ConexaoVO

    ''' <summary>
    ''' Auto-implemented properties like this one get a compiler-generated backing field and behave
    ''' the same as the explicit field-and-property pairs further down.
    ''' </summary>
    Public Property IdConexao As Integer

    Public Property IdClienteBD As Integer

    Public Property ClienteBDNoInterface As Integer

    Public Property NmFantasiaClienteBD As String

    Public Property IdClienteServicoWeb As Integer

    Public Property ClienteServicoWebNoInterface As Integer

    Public Property CdPessoaUsuaria As Integer

    Public Property NmDispositivo As String

    Public Property IdModuloSistema As Integer

    Private _IdDispositivo As Integer
    Public Property IdDispositivo As Integer
        Get
            Return _IdDispositivo
        End Get
        Set(value As Integer)
            _IdDispositivo = value
        End Set
    End Property

    Private _idBD As Integer
    Public Property IdBD As Integer
        Get
            Return _idBD
        End Get
        Set(value As Integer)
            _idBD = value
        End Set
    End Property

    Private _DsSerie As String
    Public Property DsSerie As String
        Get
            Return _DsSerie
        End Get
        Set(value As String)
            _DsSerie = value
        End Set
    End Property

    Private _DsCPF As String
    Public Property DsCPF As String
        Get
            Return _DsCPF
        End Get
        Set(value As String)
            _DsCPF = value
        End Set
    End Property

    Private _DsConexao As String
    Public Property DsConexao As String
        Get
            Return _DsConexao
        End Get
        Set(value As String)
            _DsConexao = value
        End Set
    End Property

    Private _idServicoWeb As Integer
    Public Property IdServicoWeb As Integer
        Get
            Return _idServicoWeb
        End Get
        Set(value As Integer)
            _idServicoWeb = value
        End Set
    End Property

    Private _DsUrlServicoWeb As String
    Public Property DsUrlServicoWeb As String
        Get
            Return _DsUrlServicoWeb
        End Get
        Set(value As String)
            _DsUrlServicoWeb = value
        End Set
    End Property

    Private _NoTipoBD As Integer
    Public Property NoTipoBD As Integer
        Get
            Return _NoTipoBD
        End Get
        Set(value As Integer)
            _NoTipoBD = value
        End Set
    End Property

    ''' <summary>
    ''' CdAutomacaoBomba and CdMedidorDeTanque have the same names and types in EmpresaVO, but
    ''' neither class refers to the other, so the caller must copy values across.
    ''' </summary>
    Private _cdAutomacaoBomba As Integer
    Public Property CdAutomacaoBomba As Integer
        Get
            Return _cdAutomacaoBomba
        End Get
        Set(value As Integer)
            _cdAutomacaoBomba = value
        End Set
    End Property

    Private _cdMedidorDeTanque As Integer
    Public Property CdMedidorDeTanque As Integer
        Get
            Return _cdMedidorDeTanque
        End Get
        Set(value As Integer)
            _cdMedidorDeTanque = value
        End Set
    End Property

    Private _NoLocalidadeBD As Integer
    Public Property NoLocalidadeBD As Integer
        Get
            Return _NoLocalidadeBD
        End Get
        Set(value As Integer)
            _NoLocalidadeBD = value
        End Set
    End Property

    Private _CdFazenda As Integer
    Public Property CdFazenda As Integer
        Get
            Return _CdFazenda
        End Get
        Set(value As Integer)
            _CdFazenda = value
        End Set
    End Property

    Private _nmServicoWeb As String
    Public Property NmServicoWeb As String
        Get
            Return _nmServicoWeb
        End Get
        Set(value As String)
            ' This is Visual Basic string equality, which treats Nothing and an empty string as
            ' equal, so assigning "" while the field is Nothing leaves it Nothing. Assigning
            ' Nothing while it is "" likewise leaves it "". Any other different value is stored.
            If _nmServicoWeb <> value Then
                _nmServicoWeb = value
            End If

        End Set
    End Property

    Private _clienteBDNmApelido As String
    Public Property ClienteBDNmApelido As String
        Get
            Return _clienteBDNmApelido
        End Get
        Set(value As String)
            _clienteBDNmApelido = value
        End Set
    End Property

    Private _clienteServicoWebNmApelido As String
    Public Property ClienteServicoWebNmApelido As String
        Get
            Return _clienteServicoWebNmApelido
        End Get
        Set(value As String)
            _clienteServicoWebNmApelido = value
        End Set
    End Property

End Class
