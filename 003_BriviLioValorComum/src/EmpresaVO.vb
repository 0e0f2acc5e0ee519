''' <summary>
''' Holds one company record together with a user's code, name and password text and two equipment
''' codes, as independent read-write properties backed by private fields. Nothing is validated or
''' transformed: each getter returns exactly what its setter last received. Integer values start at
''' 0 and String values at Nothing.
''' </summary>
Public Class EmpresaVO

    Private _cdEmpresa As Integer
    Public Property CdEmpresa As Integer
        Get
            Return _cdEmpresa
        End Get
        Set(value As Integer)
            _cdEmpresa = value
        End Set
    End Property

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            _cdPessoaUsuaria = value
        End Set
    End Property


    ''' <summary>
    ''' NoCNPJ is a String, so any formatting or leading zeros the caller supplies are kept as
    ''' given, and no length or digit check is made.
    ''' </summary>
    Private _noCNPJ As String
    Public Property NoCNPJ As String
        Get
            Return _noCNPJ
        End Get
        Set(value As String)
            _noCNPJ = value
        End Set
    End Property

    Private _nmPessoa As String
    Public Property NmPessoa As String
        Get
            Return _nmPessoa
        End Get
        Set(value As String)
            _nmPessoa = value
        End Set
    End Property

    ''' <summary>
    ''' This field backs NmUsuario even though its spelling differs, so a rename must change the
    ''' getter and setter together.
    ''' </summary>
    Private _nmUsruario As String
    Public Property NmUsuario As String
        Get
            Return _nmUsruario
        End Get
        Set(value As String)
            _nmUsruario = value
        End Set
    End Property

    Private _dsSenha As String
    Public Property DsSenha As String
        Get
            Return _dsSenha
        End Get
        Set(value As String)
            _dsSenha = value
        End Set
    End Property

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

    Private _idCliente As Integer
    Public Property IdCliente As Integer
        Get
            Return _idCliente
        End Get
        Set(value As Integer)
            _idCliente = value
        End Set
    End Property

End Class
