' Pairs an Integer code with a String name through plain properties. A new instance has code 0 and
' name Nothing, and nothing enforces that a code has a name.
Namespace VO
Public Class TipoDeRecebimentoCaixaVO

    Private _cdTipoRecebimento As Integer
    Private _nmTipoRecebimento As String

    Public Property CdTipoRecebimento As Integer
        Get
            Return _cdTipoRecebimento
        End Get
        Set(value As Integer)
            _cdTipoRecebimento = value
        End Set
    End Property

    Public Property NmTipoRecebimento As String
        Get
            Return _nmTipoRecebimento
        End Get
        Set(value As String)
            _nmTipoRecebimento = value
        End Set
    End Property

End Class
End Namespace
