''' <summary>
''' Describes one table for a search: its name, its key columns and its other columns. A subclass
''' (e.g. RecebimentoCupomVO in 002) fills them in its constructor.
''' </summary>
Public Class BuscaVO

    Protected nomeTabela As String = ""
    Protected camposPK As New List(Of CampoTabelaVO)
    Protected camposTabela As New List(Of CampoTabelaVO)

    Public Sub New()
    End Sub

End Class
