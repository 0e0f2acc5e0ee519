''' <summary>
''' Describes one payment: integer codes for the payment form, the integration type, the card brand
''' and the card administrator, text for an authorization and a document number, a Decimal amount,
''' and a text name for the receipt type. The properties are independent fields with no validation.
''' Nothing here checks, for example, that a brand or authorization is set only when a card
''' administrator is.
''' </summary>
Public Class FormaDePagamentoVO

    Private _noFormaPagamentoNfe As Integer
    Public Property NoFormaPagamentoNfe() As Integer
        Get
            Return _noFormaPagamentoNfe
        End Get
        Set(ByVal value As Integer)
            _noFormaPagamentoNfe = value
        End Set
    End Property

    Private _noTipoIntegracaoRecebimento As Integer
    Public Property NoTipoIntegracaoRecebimento() As Integer
        Get
            Return _noTipoIntegracaoRecebimento
        End Get
        Set(ByVal value As Integer)
            _noTipoIntegracaoRecebimento = value
        End Set
    End Property

    Private _dsAutorizacao As String
    Public Property DsAutorizacao() As String
        Get
            Return _dsAutorizacao
        End Get
        Set(ByVal value As String)
            _dsAutorizacao = value
        End Set
    End Property

    Private _noTipoBandeiraNfe As Integer
    Public Property NoTipoBandeiraNfe() As Integer
        Get
            Return _noTipoBandeiraNfe
        End Get
        Set(ByVal value As Integer)
            _noTipoBandeiraNfe = value
        End Set
    End Property

    Private _cdAdministradoraCartao As Integer
    Public Property CdAdministradoraCartao() As Integer
        Get
            Return _cdAdministradoraCartao
        End Get
        Set(ByVal value As Integer)
            _cdAdministradoraCartao = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text, so leading zeros such as "0123" survive.
    ''' </summary>
    Private _cdCgcCpf As String
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal value As String)
            _cdCgcCpf = value
        End Set
    End Property

    ''' <summary>
    ''' This amount is Decimal, unlike the text amounts in several other classes here, so it can be
    ''' summed directly. It starts at 0 and accepts negative values unchecked.
    ''' </summary>
    Private _vlPagamento As Decimal
    Public Property VlPagamento() As Decimal
        Get
            Return _vlPagamento
        End Get
        Set(ByVal value As Decimal)
            _vlPagamento = value
        End Set
    End Property

    Private _nmTipoRecebimento As String
    Public Property NmTipoRecebimento() As String
        Get
            Return _nmTipoRecebimento
        End Get
        Set(ByVal value As String)
            _nmTipoRecebimento = value
        End Set
    End Property

End Class
