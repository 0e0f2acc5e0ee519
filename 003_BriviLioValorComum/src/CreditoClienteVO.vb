''' <summary>
''' Holds one row of a customer's credit position: the customer number and name, a product group, a
''' limit, a credit status as both a number and a text, and several accumulated amounts. All
''' monetary amounts are strings, so the class does no arithmetic, rounding or formatting, and
''' whatever text the caller sets is returned as is. Any sum or comparison of amounts must parse
''' them outside this class. Each property is an independent pass-through over its own field, and
''' the properties can be set in any order.
''' </summary>
Public Class CreditoClienteVO

#Region " Atributos "
    Private _cdCliente As Integer
    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal Value As Integer)
            _cdCliente = Value
        End Set
    End Property

    Private _nmPessoa As String
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal Value As String)
            _nmPessoa = Value
        End Set
    End Property

    Private _cdCgcCpf As String
    Public Property CdCgcCpf() As String
        Get
            Return _cdCgcCpf
        End Get
        Set(ByVal Value As String)
            _cdCgcCpf = Value
        End Set
    End Property

    Private _nmGrupoProduto As String
    Public Property NmGrupoProduto() As String
        Get
            Return _nmGrupoProduto
        End Get
        Set(ByVal Value As String)
            _nmGrupoProduto = Value
        End Set
    End Property

    ''' <summary>
    ''' The limit is text, not a number, so "1000" and "1.000,00" are both stored unchanged.
    ''' Comparing it with the accumulated amounts below requires the caller to parse both in a known
    ''' format.
    ''' </summary>
    Private _vlLimite As String
    Public Property VlLimite() As String
        Get
            Return _vlLimite
        End Get
        Set(ByVal Value As String)
            _vlLimite = Value
        End Set
    End Property

    ''' <summary>
    ''' The numeric status has its text form in DsSituacaoCredito. Setting one leaves the other
    ''' untouched, so a caller changing the status must set both to keep them matching.
    ''' </summary>
    Private _noSituacaoCredito As Integer
    Public Property NoSituacaoCredito() As Integer
        Get
            Return _noSituacaoCredito
        End Get
        Set(ByVal Value As Integer)
            _noSituacaoCredito = Value
        End Set
    End Property

    Private _dsSituacaoCredito As String
    Public Property DsSituacaoCredito() As String
        Get
            Return _dsSituacaoCredito
        End Get
        Set(ByVal Value As String)
            _dsSituacaoCredito = Value
        End Set
    End Property

    Private _vlAcmuloChequeEmitente As String
    Public Property VlAcmuloChequeEmitente() As String
        Get
            Return (_vlAcmuloChequeEmitente)
        End Get
        Set(ByVal Value As String)
            _vlAcmuloChequeEmitente = Value
        End Set
    End Property

    Private _vlAcmuloChequeTerceiro As String
    Public Property VlAcmuloChequeTerceiro() As String
        Get
            Return _vlAcmuloChequeTerceiro
        End Get
        Set(ByVal Value As String)
            _vlAcmuloChequeTerceiro = Value
        End Set
    End Property

    Private _vlCupomNaoFaturado As String
    Public Property VlCupomNaoFaturado() As String
        Get
            Return _vlCupomNaoFaturado
        End Get
        Set(ByVal Value As String)
            _vlCupomNaoFaturado = Value
        End Set
    End Property

    Private _vlCartaFreteAFaturar As String
    Public Property VlCartaFreteAFaturar() As String
        Get
            Return _vlCartaFreteAFaturar
        End Get
        Set(ByVal Value As String)
            _vlCartaFreteAFaturar = Value
        End Set
    End Property

    Private _vlTotalMargemContribuicao As String
    Public Property VlTotalMargemContribuicao() As String
        Get
            Return _vlTotalMargemContribuicao
        End Get
        Set(ByVal Value As String)
            _vlTotalMargemContribuicao = Value
        End Set
    End Property

    Private _vlValeAFaturar As String
    Public Property VlValeAFaturar() As String
        Get
            Return _vlValeAFaturar
        End Get
        Set(ByVal Value As String)
            _vlValeAFaturar = Value
        End Set
    End Property

    ''' <summary>
    ''' No total property exists, so the accumulated amounts above are neither summed into this
    ''' value nor checked against it or the limit.
    ''' </summary>
    Private _vlContaAReceber As String
    Public Property VlContaAReceber() As String
        Get
            Return _vlContaAReceber
        End Get
        Set(ByVal Value As String)
            _vlContaAReceber = Value
        End Set
    End Property
#End Region

End Class
