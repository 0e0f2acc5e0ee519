''' <summary>
''' Holds three Integer values that the only constructor sets at once; the properties can still
''' change them later without any check.
''' </summary>
Public Class AbastecimentoTerminalTEFVO

    Private _NoIndice As Integer
    Private _CdCaixa As Integer
    Private _CdAbastecimento As Integer
    Public Property NoIndice As Integer
        Get
            Return _NoIndice
        End Get
        Set(value As Integer)
            _NoIndice = value
        End Set
    End Property

    Public Property CdCaixa As Integer
        Get
            Return _CdCaixa
        End Get
        Set(value As Integer)
            _CdCaixa = value
        End Set
    End Property

    Public Property CdAbastecimento As Integer
        Get
            Return _CdAbastecimento
        End Get
        Set(value As Integer)
            _CdAbastecimento = value
        End Set
    End Property

    ''' <summary>
    ''' Declaring this constructor removes VB's implicit parameterless one, so callers must pass all
    ''' three values. The parameters share the property names and, with VB ignoring case, shadow
    ''' them here, which is why the fields are written directly.
    ''' </summary>
    Public Sub New(NoIndice As Integer, CdCaixa As Integer, CdAbastecimento As Integer)
        _NoIndice = NoIndice
        _CdCaixa = CdCaixa
        _CdAbastecimento = CdAbastecimento
    End Sub

End Class
