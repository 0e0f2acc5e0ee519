' Plain data holder with auto-properties for a client, machine, disk serial, class, method and
' message.
Namespace SLog
Public Class Template

    Property IdCliente As Integer
    Property NmComputador As String
    Property DsSerieHD As String
    Property nmClasse As String
    Property nmMetodo As String
    Property Mensagem As String


End Class
End Namespace
