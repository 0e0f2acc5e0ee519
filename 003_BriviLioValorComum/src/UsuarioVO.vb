''' <summary>
''' Holds a user's code, name, linked employee code, password text and the NmControlador text as
''' independent read-write properties. Each getter returns what its setter last stored, with no
''' check or conversion.
''' </summary>
Public Class UsuarioVO

    Private _CdUsuario As Integer
    Public Property CdUsuario As Integer
        Get
            Return _CdUsuario
        End Get
        Set(value As Integer)
            _CdUsuario = value
        End Set
    End Property
    Private _NmUsuario As String
    Public Property NmUsuario As String
        Get
            Return _NmUsuario
        End Get
        Set(value As String)
            _NmUsuario = value
        End Set
    End Property

    ''' <summary>
    ''' CdFuncionario is separate from CdUsuario, and it reads 0 when no value has been assigned.
    ''' </summary>
    Private _CdFuncionario As Integer
    Public Property CdFuncionario As Integer
        Get
            Return _CdFuncionario
        End Get
        Set(value As Integer)
            _CdFuncionario = value
        End Set
    End Property


    ''' <summary>
    ''' DsSenha is stored and returned exactly as assigned; the class applies no transformation to
    ''' it.
    ''' </summary>
    Private _DsSenha As String
    Public Property DsSenha As String
        Get
            Return _DsSenha
        End Get
        Set(value As String)
            _DsSenha = value
        End Set
    End Property

    Private _NmControlador As String
    Public Property NmControlador As String
        Get
            Return _NmControlador
        End Get
        Set(value As String)
            _NmControlador = value
        End Set
    End Property
End Class
