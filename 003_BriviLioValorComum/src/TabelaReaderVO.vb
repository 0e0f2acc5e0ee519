''' <summary>
''' Names one table and one column, both as plain strings.
''' </summary>
Public Class TabelaReaderVO

    Public Property NmTabela As String
    Public Property NmColuna As String

End Class
