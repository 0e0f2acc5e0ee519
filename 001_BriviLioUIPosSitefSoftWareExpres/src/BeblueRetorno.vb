''' <summary>
''' Holds a sale's result fields, with the JSON key "date" mapped to data.
''' </summary>
Public Class BeblueRetorno
    Property saleId As String
    Property status As String
    Property nsu As String
    <Newtonsoft.Json.JsonPropertyAttribute("date")>
    Property data As String
End Class
