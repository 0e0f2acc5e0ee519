''' <summary>
''' Pairs two Integer values set by the only constructor and writable later through plain
''' properties.
''' </summary>
Public Class CaixaTerminalTEFVO

    Private _NoIndiceCaixa As Integer
    Private _CdCaixa As Integer
    Public Property NoIndiceCaixa As Integer
        Get
            Return _NoIndiceCaixa
        End Get
        Set(value As Integer)
            _NoIndiceCaixa = value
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

    ''' <summary>
    ''' The parameters shadow the same-named properties inside this body, since VB ignores case, so
    ''' the fields are assigned to avoid a parameter being assigned to itself.
    ''' </summary>
    Public Sub New(NoIndiceCaixa As Integer, CdCaixa As Integer)
        _NoIndiceCaixa = NoIndiceCaixa
        _CdCaixa = CdCaixa
    End Sub

End Class
