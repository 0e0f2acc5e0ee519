''' <summary>
''' Pairs an integer return number with a text error description.
''' </summary>
Public Class RetornoSPVO

    Public Property NoRetorno As Integer
    Public Property DsErro As String

End Class
