' Pairs an Integer code with a String text through plain properties; a new instance reads 0 and
' Nothing until both are assigned.
Namespace VO
Public Class TipoDeVendaCaixaVO

    Private _cdTipoVenda As Integer
    Private _dsTipoVenda As String

    Public Property CdTipoVenda As Integer
        Get
            Return _cdTipoVenda
        End Get
        Set(value As Integer)
            _cdTipoVenda = value
        End Set
    End Property

    Public Property DsTipoVenda As String
        Get
            Return _dsTipoVenda
        End Get
        Set(value As String)
            _dsTipoVenda = value
        End Set
    End Property

End Class
End Namespace
