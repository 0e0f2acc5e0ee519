''' <summary>
''' Pairs an invoice number with a type code, and its only constructor requires both.
''' </summary>
Public Class NotaFiscalVO

    Private _noNota As Integer
    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal value As Integer)
            _noNota = value
        End Set
    End Property

    Private _cdTipoNF As String
    Public Property CdTipoNF() As String
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value As String)
            _cdTipoNF = value
        End Set
    End Property

    Public Sub New(ByVal NoNota As Integer, ByVal CdTipoNF As Integer)
        _noNota = NoNota
        ' The Integer argument is converted to text here, so 55 is stored and returned as "55".
        _cdTipoNF = CdTipoNF
    End Sub

End Class
