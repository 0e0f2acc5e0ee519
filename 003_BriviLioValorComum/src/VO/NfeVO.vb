' Holds one record of codes, names, keys, a total and an emission date behind plain get/set
' properties in the VO namespace. Every setter stores its value unchanged, and nothing checks key
' length, status values or any link between _dsChaveNfe and _dsChaveNfeOrigem, so callers must
' validate them before relying on them. Strings start as Nothing, numbers at 0 and the Date at
' Date.MinValue.
Namespace VO
Public Class NfeVO

    Private _dsTipoOperacao As String
    Private _noNota As Integer
    Private _cdTipoNF As Integer
    Private _noStatusNFe As Integer
    Private _nmPessoa As String
    Private _cdFornecedor As Integer
    ''' <summary>
    ''' _cdCgcCpf is a String, so leading zeros and punctuation survive; it is not checked for
    ''' format or length.
    ''' </summary>
    Private _cdCgcCpf As String
    ''' <summary>
    ''' The field is spelled _DdtEmissao while its property is DtEmissao. The mismatch is harmless
    ''' because only this pair reads and writes it.
    ''' </summary>
    Private _DdtEmissao As Date
    Private _cdContaAReceber As Integer
    ''' <summary>
    ''' Decimal keeps totals exact in base 10; for example, three amounts of 0.10 sum to 0.30 with
    ''' no binary rounding.
    ''' </summary>
    Private _vlTotal As Decimal
    Private _dsChaveNfe As String
    ''' <summary>
    ''' _dsChaveNfeOrigem is independent of _dsChaveNfe: the two may be equal, different or Nothing.
    ''' </summary>
    Private _dsChaveNfeOrigem As String
    ''' <summary>
    ''' _dsMotivoRejeicao stays Nothing when never set, so callers that print it should allow for
    ''' that.
    ''' </summary>
    Private _dsMotivoRejeicao As String
    Private _dsSerieComputador As String
    Private _nmComputador As String

    Public Property DsTipoOperacao As String
        Get
            Return _dsTipoOperacao
        End Get
        Set(value As String)
            _dsTipoOperacao = value
        End Set
    End Property

    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            _noNota = value
        End Set
    End Property

    Public Property CdTipoNF As Integer
        Get
            Return _cdTipoNF
        End Get
        Set(value As Integer)
            _cdTipoNF = value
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

    Public Property NmPessoa As String
        Get
            Return _nmPessoa
        End Get
        Set(value As String)
            _nmPessoa = value
        End Set
    End Property

    Public Property CdFornecedor As Integer
        Get
            Return _cdFornecedor
        End Get
        Set(value As Integer)
            _cdFornecedor = value
        End Set
    End Property

    Public Property CdCgcCpf As String
        Get
            Return _cdCgcCpf
        End Get
        Set(value As String)
            _cdCgcCpf = value
        End Set
    End Property

    Public Property DtEmissao As Date
        Get
            Return _DdtEmissao
        End Get
        Set(value As Date)
            _DdtEmissao = value
        End Set
    End Property

    Public Property CdContaAReceber As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(value As Integer)
            _cdContaAReceber = value
        End Set
    End Property

    Public Property VlTotal As Decimal
        Get
            Return _vlTotal
        End Get
        Set(value As Decimal)
            _vlTotal = value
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

    Public Property DsChaveNfeOrigem As String
        Get
            Return _dsChaveNfeOrigem
        End Get
        Set(value As String)
            _dsChaveNfeOrigem = value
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

    Public Property DsSerieComputador As String
        Get
            Return _dsSerieComputador
        End Get
        Set(value As String)
            _dsSerieComputador = value
        End Set
    End Property

    Public Property NmComputador As String
        Get
            Return _nmComputador
        End Get
        Set(value As String)
            _nmComputador = value
        End Set
    End Property

End Class
End Namespace
