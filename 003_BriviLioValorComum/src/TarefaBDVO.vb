''' <summary>
''' Exposes seven public fields rather than properties, so reflection or binding that lists
''' properties finds none here.
''' </summary>
Public Class TarefaBDVO

    Public IdTarefaBD As Integer
    Public DsTarefaBD As String
    Public DsTituloTarefaBD As String
    Public IcConcluido As Boolean
    Public DtConclusao As Date
    Public IdBD As Integer
    Public NoTipoTarefa As Integer

End Class
