''' <summary>
''' Holds three Integer values with plain get/set access and no constructor arguments, so a new
''' instance has all three at 0 until assigned.
''' </summary>
Public Class NotaSaidaProdutoVO

    ''' <summary>
    ''' Nothing stops two instances from carrying the same _noNota and _noItem; uniqueness, where
    ''' needed, is kept by whoever builds them.
    ''' </summary>
    Private _noNota As Integer
    Private _cdProduto As Integer
    Private _noItem As Integer

    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            _noNota = value
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            _cdProduto = value
        End Set
    End Property

    Public Property NoItem As Integer
        Get
            Return _noItem
        End Get
        Set(value As Integer)
            _noItem = value
        End Set
    End Property

End Class
