''' <summary>
''' Beblue, Info, Product and Payment form one nested JSON shape read or written with
''' Newtonsoft.Json: a Beblue holds an Info, which holds the document fields plus lists of Payment
''' and Product. The classes are plain holders with no logic. JSON keys follow the property names,
''' except where an attribute renames them.
''' </summary>
Public Class Beblue
    Property storeKey As String
    Property terminalId As String
    Property saleReference As String
    Property metadata As String
    Property completed As Boolean
    Property info As Info
End Class
Public Class Info
    Property documentType As String
    Property documentKey As String
    Property documentNumber As String
    Property documentSeries As String
    Property payments As List(Of Payment)
    Property products As List(Of Product)
    ''' <summary>
    ''' The JSON key is "date" while the property is data, so renaming data leaves the wire name
    ''' unchanged.
    ''' </summary>
    <Newtonsoft.Json.JsonPropertyAttribute("date")>
    Property data As String
    Property netAmount As Decimal
    Property taxId As String
    ''' <summary>
    ''' Typed Object, so whatever JSON value arrives here is accepted, including null.
    ''' </summary>
    Property sellerTaxId As Object
End Class
Public Class Product
    Property productReference As String
    Property status As String
    Property barcode As String
    Property description As String
    Property quantity As Decimal
    Property price As Decimal
    Property discount As Decimal
    Property addition As Decimal
    Property netPrice As Decimal
    <Newtonsoft.Json.JsonPropertyAttribute("date")>
    Property data As String
    Property netAmount As Decimal
    Property taxId As String
End Class
Public Class Payment
    Property number As Integer
    Property type As String
    Property brand As String
    Property amount As Decimal
    Property paymentReference As String
    Property metadata As String
    Property status As String
    ''' <summary>
    ''' A public field rather than a property; Newtonsoft.Json still serializes it by default.
    ''' </summary>
    Public credentials As credentials
End Class
