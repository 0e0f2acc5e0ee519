''' <summary>
''' Holds a movement date, restart, reduction and operation counters, a final grand total, gross
''' sales and a final receipt number as read-write properties with no validation.
''' </summary>
Public Class RegistroC405CofinsVO


    Private _DtMovimento As Date

    Public Property DtMovimento() As Date
        Get
            Return _DtMovimento
        End Get
        Set(ByVal value As Date)
            _DtMovimento = value
        End Set
    End Property

    ''' <summary>
    ''' The counters are Int32 and accept any value, including negatives; nothing checks that they
    ''' only grow between records.
    ''' </summary>
    Private _NoContadorReinicioDeOperacao As Integer

    Public Property NoContadorReinicioDeOperacao() As Integer
        Get
            Return _NoContadorReinicioDeOperacao
        End Get
        Set(ByVal value As Integer)
            _NoContadorReinicioDeOperacao = value
        End Set
    End Property

    Private _QtContReducoes As Integer

    Public Property QtContReducoes() As Integer
        Get
            Return _QtContReducoes
        End Get
        Set(ByVal value As Integer)
            _QtContReducoes = value
        End Set
    End Property

    Private _QtContOperacoes As Integer

    Public Property QtContOperacoes() As Integer
        Get
            Return _QtContOperacoes
        End Get
        Set(ByVal value As Integer)
            _QtContOperacoes = value
        End Set
    End Property

    ''' <summary>
    ''' VlVendaBruta is not derived from VlGTotalFinal; both are independent Decimals, so a final
    ''' total of 5000 does not set gross sales, which stays 0 until assigned.
    ''' </summary>
    Private _VlGTotalFinal As Decimal

    Public Property VlGTotalFinal() As Decimal
        Get
            Return _VlGTotalFinal
        End Get
        Set(ByVal value As Decimal)
            _VlGTotalFinal = value
        End Set
    End Property

    Private _VlVendaBruta As Decimal

    Public Property VlVendaBruta() As Decimal
        Get
            Return _VlVendaBruta
        End Get
        Set(ByVal value As Decimal)
            _VlVendaBruta = value
        End Set
    End Property

    ''' <summary>
    ''' NoCupomFiscalFinal is an Integer kept apart from QtContOperacoes; setting one does not
    ''' change the other.
    ''' </summary>
    Private _NoCupomFiscalFinal As Integer

    Public Property NoCupomFiscalFinal() As Integer
        Get
            Return _NoCupomFiscalFinal
        End Get
        Set(ByVal value As Integer)
            _NoCupomFiscalFinal = value
        End Set
    End Property

End Class
