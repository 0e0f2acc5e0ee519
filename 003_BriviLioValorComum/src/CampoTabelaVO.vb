''' <summary>
''' One column of a table described by a BuscaVO: its name and its kind of value.
''' </summary>
Public Class CampoTabelaVO

    Public Sub New(ByVal NmCampo As String, ByVal NoTipoCampo As Enumerador.TipoCampo)
        Me.NmCampo = NmCampo
        Me.NoTipoCampo = NoTipoCampo
    End Sub

    Public Property NmCampo As String
    Public Property NoTipoCampo As Enumerador.TipoCampo

End Class
