''' <summary>
''' Holds one row of Integer codes, Decimal amounts and two String values, each a plain field behind
''' a get/set property. Nothing derives one amount from another, so _icms, _valor and _imposto are
''' whatever the filler stored.
''' </summary>
Public Class ReducaoZAliqIntegracaoVO

    ''' <summary>
    ''' _codReducao is a plain Integer; the class holds no reference to any other object carrying
    ''' the same code.
    ''' </summary>
    Private _codReducao As Integer
    Private _codAliquota As Integer
    Private _icms As Decimal
    Private _valor As Decimal
    Private _imposto As Decimal
    ''' <summary>
    ''' _iss and _aliquota are Strings while _icms is Decimal, so any numeric reading of them is
    ''' left to callers and may fail on text that is not a number.
    ''' </summary>
    Private _iss As String
    Private _aliquota As String

    Public Property CodReducao As Integer
        Get
            Return _codReducao
        End Get
        Set(value As Integer)
            _codReducao = value
        End Set
    End Property

    Public Property CodAliquota As Integer
        Get
            Return _codAliquota
        End Get
        Set(value As Integer)
            _codAliquota = value
        End Set
    End Property

    Public Property Icms As Decimal
        Get
            Return _icms
        End Get
        Set(value As Decimal)
            _icms = value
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

    Public Property Imposto As Decimal
        Get
            Return _imposto
        End Get
        Set(value As Decimal)
            _imposto = value
        End Set
    End Property

    Public Property Iss As String
        Get
            Return _iss
        End Get
        Set(value As String)
            _iss = value
        End Set
    End Property

    Public Property Aliquota As String
        Get
            Return _aliquota
        End Get
        Set(value As String)
            _aliquota = value
        End Set
    End Property

End Class
