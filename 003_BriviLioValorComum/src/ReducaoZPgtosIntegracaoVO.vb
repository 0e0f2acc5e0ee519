''' <summary>
''' One payment line, tied to its header by CodReducao. Nothing here checks that a matching
''' ReducaoZIntegracaoVO exists.
''' </summary>
Public Class ReducaoZPgtosIntegracaoVO

    ''' <summary>
    ''' Both integer codes start at 0, so an object that was never filled in reports CodReducao and
    ''' CodPgtos of 0.
    ''' </summary>
    Private _codReducao As Integer
    Private _codPgtos As Integer
    ''' <summary>
    ''' Stays Nothing until assigned, and the setter stores any string as given, empty included.
    ''' </summary>
    Private _descricao As String
    ''' <summary>
    ''' Decimal keeps amounts like 10.10 exact in base ten, so sums of payment lines avoid binary
    ''' rounding.
    ''' </summary>
    Private _valor As Decimal

    Public Property CodReducao As Integer
        Get
            Return _codReducao
        End Get
        Set(value As Integer)
            _codReducao = value
        End Set
    End Property

    Public Property CodPgtos As Integer
        Get
            Return _codPgtos
        End Get
        Set(value As Integer)
            _codPgtos = value
        End Set
    End Property

    Public Property Descricao As String
        Get
            Return _descricao
        End Get
        Set(value As String)
            _descricao = value
        End Set
    End Property

    Public Property Valor As Decimal
        Get
            Return _valor
        End Get
        Set(value As Decimal)
            _valor = value
        End Set
    End Property

End Class
