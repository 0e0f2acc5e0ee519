' Holds a set of Decimal amounts for one summary, each a plain field behind a get/set property
' that stores whatever it is given. The totals and the difference are stored rather than computed:
' no member adds the other amounts into _VlTotDebitos or _VlTotCreditos or derives _VlDiferenca
' from them, so a caller changing any part must recompute and set those itself. All amounts start
' at 0, which reads the same as an amount explicitly set to zero.
Namespace VO
Public Class TotalRecebidoPorCaixaVO
    ''' <summary>
    ''' The setters never round, so a value with more than two decimal places, such as 10.005, is
    ''' stored as given, and any rounding must happen before or after.
    ''' </summary>
    Private _VlTotServicos As Decimal
    Private _VlTotCombustiveisVend As Decimal
    Private _VlTotProdutosVend As Decimal
    ''' <summary>
    ''' Decimal keeps cents exact: 19.99 minus 0.99 reads back as 19.00. Negative values are
    ''' accepted without checks.
    ''' </summary>
    Private _VlDescontoCF As Decimal
    Private _VlSuprimento As Decimal
    Private _VlTotContasRec As Decimal
    Private _VlRecebimentos As Decimal
    Private _VlVales As Decimal
    Private _VlVendaCredito As Decimal
    Private _VlAbastecimentosPendentes As Decimal
    Private _VlOutrosDebitos As Decimal
    Private _VlOutrosCreditos As Decimal
    Private _VlTotalEntrega As Decimal
    ''' <summary>
    ''' _VlTotDebitos, _VlTotCreditos and _VlDiferenca do not follow the other fields. With debits
    ''' of 500.00 and credits of 480.00 set, _VlDiferenca stays 0 until a caller assigns it, under
    ''' whatever sign convention that caller uses.
    ''' </summary>
    Private _VlTotDebitos As Decimal
    Private _VlTotCreditos As Decimal
    Private _VlDiferenca As Decimal
    ''' <summary>
    ''' _vlAjusteSangria starts in lowercase unlike its neighbours; VB ignores case, so the property
    ''' VlAjusteSangria and this field still pair as written.
    ''' </summary>
    Private _vlAjusteSangria As Decimal

    Public Property VlTotServicos As Decimal
        Get
            Return _VlTotServicos
        End Get
        Set(value As Decimal)
            _VlTotServicos = value
        End Set
    End Property

    Public Property VlTotCombustiveisVend As Decimal
        Get
            Return _VlTotCombustiveisVend
        End Get
        Set(value As Decimal)
            _VlTotCombustiveisVend = value
        End Set
    End Property

    Public Property VlTotProdutosVend As Decimal
        Get
            Return _VlTotProdutosVend
        End Get
        Set(value As Decimal)
            _VlTotProdutosVend = value
        End Set
    End Property

    Public Property VlDescontoCF As Decimal
        Get
            Return _VlDescontoCF
        End Get
        Set(value As Decimal)
            _VlDescontoCF = value
        End Set
    End Property

    Public Property VlSuprimento As Decimal
        Get
            Return _VlSuprimento
        End Get
        Set(value As Decimal)
            _VlSuprimento = value
        End Set
    End Property

    Public Property VlTotContasRec As Decimal
        Get
            Return _VlTotContasRec
        End Get
        Set(value As Decimal)
            _VlTotContasRec = value
        End Set
    End Property

    Public Property VlRecebimentos As Decimal
        Get
            Return _VlRecebimentos
        End Get
        Set(value As Decimal)
            _VlRecebimentos = value
        End Set
    End Property

    Public Property VlVales As Decimal
        Get
            Return _VlVales
        End Get
        Set(value As Decimal)
            _VlVales = value
        End Set
    End Property

    Public Property VlVendaCredito As Decimal
        Get
            Return _VlVendaCredito
        End Get
        Set(value As Decimal)
            _VlVendaCredito = value
        End Set
    End Property

    Public Property VlAbastecimentosPendentes As Decimal
        Get
            Return _VlAbastecimentosPendentes
        End Get
        Set(value As Decimal)
            _VlAbastecimentosPendentes = value
        End Set
    End Property

    Public Property VlOutrosDebitos As Decimal
        Get
            Return _VlOutrosDebitos
        End Get
        Set(value As Decimal)
            _VlOutrosDebitos = value
        End Set
    End Property

    Public Property VlOutrosCreditos As Decimal
        Get
            Return _VlOutrosCreditos
        End Get
        Set(value As Decimal)
            _VlOutrosCreditos = value
        End Set
    End Property

    Public Property VlTotalEntrega As Decimal
        Get
            Return _VlTotalEntrega
        End Get
        Set(value As Decimal)
            _VlTotalEntrega = value
        End Set
    End Property

    Public Property VlTotDebitos As Decimal
        Get
            Return _VlTotDebitos
        End Get
        Set(value As Decimal)
            _VlTotDebitos = value
        End Set
    End Property

    Public Property VlTotCreditos As Decimal
        Get
            Return _VlTotCreditos
        End Get
        Set(value As Decimal)
            _VlTotCreditos = value
        End Set
    End Property

    Public Property VlDiferenca As Decimal
        Get
            Return _VlDiferenca
        End Get
        Set(value As Decimal)
            _VlDiferenca = value
        End Set
    End Property

    Public Property VlAjusteSangria As Decimal
        Get
            Return _vlAjusteSangria
        End Get
        Set(value As Decimal)
            _vlAjusteSangria = value
        End Set
    End Property

End Class
End Namespace
