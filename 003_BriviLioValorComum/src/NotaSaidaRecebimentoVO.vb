''' <summary>
''' Carries one number, two Decimal totals and two Integer codes side by side. No member compares or
''' reconciles the totals, so a caller that needs them to match must check that itself.
''' </summary>
Public Class NotaSaidaRecebimentoVO

    Private _noNota As Integer
    ''' <summary>
    ''' The two Decimal totals are stored separately: with 100.00 and 95.50 assigned, both read back
    ''' unchanged, and nothing records the 4.50 gap between them.
    ''' </summary>
    Private _vlTotalLiquidoDaNota As Decimal
    Private _VlTotalDoRecebimento As Decimal
    ''' <summary>
    ''' _CdCaixaNotaSaida and _CdCaixaRecebimento may hold equal or different values; the class
    ''' treats neither case specially.
    ''' </summary>
    Private _CdCaixaNotaSaida As Integer
    Private _CdCaixaRecebimento As Integer

    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            _noNota = value
        End Set
    End Property

    Public Property VlTotalLiquidoDaNota As Decimal
        Get
            Return _vlTotalLiquidoDaNota
        End Get
        Set(value As Decimal)
            _vlTotalLiquidoDaNota = value
        End Set
    End Property

    Public Property VlTotalDoRecebimento As Decimal
        Get
            Return _VlTotalDoRecebimento
        End Get
        Set(value As Decimal)
            _VlTotalDoRecebimento = value
        End Set
    End Property

    Public Property CdCaixaNotaSaida As Integer
        Get
            Return _CdCaixaNotaSaida
        End Get
        Set(value As Integer)
            _CdCaixaNotaSaida = value
        End Set
    End Property

    Public Property CdCaixaRecebimento As Integer
        Get
            Return _CdCaixaRecebimento
        End Get
        Set(value As Integer)
            _CdCaixaRecebimento = value
        End Set
    End Property


End Class
