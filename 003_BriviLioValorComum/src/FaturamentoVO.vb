''' <summary>
''' Describes one billing installment with its label, due date and two money amounts; each property
''' simply stores and returns its value.
''' </summary>
Public Class FaturamentoVO

    Private _DsDuplicata As String
    Public Property DsDuplicata As String
        Get
            Return _DsDuplicata
        End Get
        Set(value As String)
            _DsDuplicata = value
        End Set
    End Property

    ''' <summary>
    ''' Before it is set, this holds Date.MinValue, which callers may need to treat as no due date.
    ''' </summary>
    Private _DtVencimento As Date
    Public Property DtVencimento As Date
        Get
            Return _DtVencimento
        End Get
        Set(value As Date)
            _DtVencimento = value
        End Set
    End Property

    Private _VlDuplicata As Decimal
    Public Property VlDuplicata As Decimal
        Get
            Return _VlDuplicata
        End Get
        Set(value As Decimal)
            _VlDuplicata = value
        End Set
    End Property

    ''' <summary>
    ''' VlLiquido is set independently of VlDuplicata; the class never derives one from the other.
    ''' </summary>
    Private _VlLiquido As Decimal
    Public Property VlLiquido As Decimal
        Get
            Return _VlLiquido
        End Get
        Set(value As Decimal)
            _VlLiquido = value
        End Set
    End Property

End Class
