''' <summary>
''' Holds one ExtratoEDIBOArquivoEDIBO, created with each instance, in a public field.
''' </summary>
Public Class ExtratoEDIBO
    Public ArquivoEDIBO As New ExtratoEDIBOArquivoEDIBO
End Class
