''' <summary>
''' Flags whether a message exists and keeps its text separately; nothing keeps them consistent.
''' </summary>
Public Class ValidadorVO
    Public Property IcExisteMensagem As Boolean
    Public Property DsMensagem As String

End Class
