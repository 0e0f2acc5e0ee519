''' <summary>
''' Success flag and message as public fields, both required by the only constructor.
''' </summary>
Public Class ResultadoSincronizacaoVO
    Public IcResultado As Boolean
    Public DsResultado As String

    Public Sub New(pIcResultado As Boolean, pDsResultado As String)
        Me.IcResultado = pIcResultado
        Me.DsResultado = pDsResultado
    End Sub
End Class
