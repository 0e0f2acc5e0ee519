' Plain data classes for Newtonsoft.Json: a sale record holds an Info document with lists of
' Payment and Product entries, Payment1 carries a payment with nested credentials, and
' BeblueRetorno takes a reply. Properties without attributes use their declared names as JSON
' keys.
Imports Newtonsoft.Json

<Serializable>
Public Class Beblue
    Property storeKey As String
    Property terminalId As String
    Property saleReference As String
    Property metadata As String
    Property completed As Boolean
    Property info As Info
End Class

<Serializable>
Public Class Info
    Property documentType As String
    Property documentKey As String
    Property documentNumber As String
    Property documentSeries As String
    ''' <summary>
    ''' These lists stay Nothing when the JSON leaves out the key, because deserialization does not
    ''' create empty lists for missing members.
    ''' </summary>
    Property payments As List(Of Payment)
    Property products As List(Of Product)
    ''' <summary>
    ''' Date is a reserved word in Visual Basic, so the property is named data and mapped to the
    ''' JSON key date. Product and BeblueRetorno do the same.
    ''' </summary>
    <JsonProperty(PropertyName:="date")>
    Property data As String
    Property netAmount As Decimal
    Property taxId As String
    ''' <summary>
    ''' Typed Object so any JSON value fits; Newtonsoft.Json then gives a primitive or a JToken
    ''' rather than a fixed type.
    ''' </summary>
    Property sellerTaxId As Object
End Class

<Serializable>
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
    <JsonProperty(PropertyName:="date")>
    Property data As String
    Property netAmount As Decimal
    Property taxId As String
End Class

<Serializable>
Public Class Payment
    ''' <summary>
    ''' Order values 1 to 8 make Newtonsoft.Json write these keys in this fixed sequence.
    ''' </summary>
    <JsonProperty(PropertyName:="number", Order:=1)>
    Property number As Integer
    <JsonProperty(PropertyName:="type", Order:=2)>
    Property type As String
    <JsonProperty(PropertyName:="brand", Order:=3)>
    Property brand As String
    <JsonProperty(PropertyName:="amount", Order:=4)>
    Property amount As Decimal
    <JsonProperty(PropertyName:="paymentReference", Order:=5)>
    Property paymentReference As String
    <JsonProperty(PropertyName:="metadata", Order:=6)>
    Property metadata As String
    <JsonProperty(PropertyName:="paymentId", Order:=7)>
    Property paymentId As String
    <JsonProperty(PropertyName:="status", Order:=8)>
    Property status As String
End Class

<Serializable>
Public Class Payment1
    <JsonProperty(PropertyName:="paymentReference", Order:=1)>
    Property paymentReference As String
    <JsonProperty(PropertyName:="metadata", Order:=2)>
    Property metadata As String
    <JsonProperty(PropertyName:="type", Order:=3)>
    Property type As String
    <JsonProperty(PropertyName:="amount", Order:=4)>
    Property amount As Decimal
    ''' <summary>
    ''' This is a public field, not a property; Newtonsoft.Json still serializes it, and Order 5
    ''' places it last.
    ''' </summary>
    <JsonProperty(PropertyName:="credentials", Order:=5)>
    Public credentials As credentials
End Class

<Serializable>
Public Class credentials
    Property user As String
    Property code As String
    Property password As String
End Class

Public Class BeblueRetorno
    Public Property saleId As String
    Public Property paymentId As String
    Public Property status As String
    Public Property nsu As String
    <JsonProperty(PropertyName:="date")>
    Public Property data As String
End Class
