''' <summary>
''' Mutable status record for one invoice: its number, a rejection reason, key and protocol text, a
''' numeric status, a receivable code and a success flag. Each property stores and returns its field
''' as given, and none is derived from another.
''' </summary>
Public Class NotaFiscalAndamentoVO

#Region " Variáveis "
    ''' <summary>
    ''' Declared Int32 while its property is Integer; both name the same 32-bit type.
    ''' </summary>
    Private _noNota As Int32
    Private _dsMotivoRejeicao As String
    Private _dsChaveNfe As String
    Private _dsProtocoloNfe As String
    Private _noStatusNFe As Integer
    ''' <summary>
    ''' String, so this code is not limited to digits.
    ''' </summary>
    Private _cdContaAReceber As String
    ''' <summary>
    ''' The field spelled _icNotaEnvidaComSucesso backs IcNotaEnviadaComSucesso; it defaults to
    ''' False and is never updated from NoStatusNFe or DsProtocoloNfe.
    ''' </summary>
    Private _icNotaEnvidaComSucesso As Boolean

#End Region

#Region " Propriedades "

    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            _noNota = value
        End Set
    End Property

    Public Property DsMotivoRejeicao As String
        Get
            Return _dsMotivoRejeicao
        End Get
        Set(value As String)
            _dsMotivoRejeicao = value
        End Set
    End Property

    Public Property DsChaveNfe As String
        Get
            Return _dsChaveNfe
        End Get
        Set(value As String)
            _dsChaveNfe = value
        End Set
    End Property

    Public Property DsProtocoloNfe As String
        Get
            Return _dsProtocoloNfe
        End Get
        Set(value As String)
            _dsProtocoloNfe = value
        End Set
    End Property

    Public Property NoStatusNFe As Integer
        Get
            Return _noStatusNFe
        End Get
        Set(value As Integer)
            _noStatusNFe = value
        End Set
    End Property

    Public Property CdContaAReceber As String
        Get
            Return _cdContaAReceber
        End Get
        Set(value As String)
            _cdContaAReceber = value
        End Set
    End Property

    Public Property IcNotaEnviadaComSucesso As Boolean
        Get
            Return _icNotaEnvidaComSucesso
        End Get
        Set(value As Boolean)
            _icNotaEnvidaComSucesso = value
        End Set
    End Property

#End Region

End Class
