' Holds one auto-implemented String property that reads Nothing until set.
Namespace VO
    Public Class RelacaoVO

        Public Property DsResumoVendas As String

    End Class
End Namespace
