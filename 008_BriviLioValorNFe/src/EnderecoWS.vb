Imports System.Configuration
Imports System.ServiceModel
Imports System.ServiceModel.Channels

''' <summary>
''' Address and binding of a SOAP client built without arguments. The address is the appSettings
''' value named after the service (for example "NFeAutorizacao4"); without it, the SEFAZ stand-in on
''' this machine, http://127.0.0.1:8089/ followed by the service name. WS builds its clients with
''' the SEFAZ addresses and its own binding instead.
''' </summary>
Friend Class EnderecoWS

    Friend Shared Function Endereco(ByVal NmServico As String) As EndpointAddress
        Dim Url As String = ConfigurationManager.AppSettings(NmServico)
        If String.IsNullOrEmpty(Url) Then Url = "http://127.0.0.1:8089/" & NmServico
        Return New EndpointAddress(Url)
    End Function

    ''' <summary>
    ''' SOAP 1.2 text messages over HTTP, or HTTPS when the address is https.
    ''' </summary>
    Friend Shared Function Binding(ByVal Endereco As EndpointAddress) As Binding
        Dim Transporte As HttpTransportBindingElement
        If Endereco.Uri.Scheme = Uri.UriSchemeHttps Then Transporte = New HttpsTransportBindingElement() Else Transporte = New HttpTransportBindingElement()
        Transporte.MaxReceivedMessageSize = 524288
        Return New CustomBinding(New TextMessageEncodingBindingElement(MessageVersion.Soap12, New System.Text.UTF8Encoding(False)), Transporte)
    End Function

    ''' <summary>
    ''' The body member holds the root element: a whole XmlDocument would carry its XML declaration
    ''' into the middle of the SOAP body.
    ''' </summary>
    Friend Shared Function Corpo(ByVal No As System.Xml.XmlNode) As System.Xml.XmlNode
        If TypeOf No Is System.Xml.XmlDocument Then Return CType(No, System.Xml.XmlDocument).DocumentElement
        Return No
    End Function

End Class
