Imports System.Configuration
Imports System.ServiceModel
Imports System.ServiceModel.Channels

''' <summary>
''' Endpoint of a web-service client built without an address, as a service reference reads it from
''' the configuration: the appSettings key named after the client's folder (wsCteRecepcao,
''' wsCteConsulta...), by default the SEFAZ stand-in on this machine. SOAP 1.2 over http or https,
''' as the address says. WS.vb passes SEFAZ's own addresses and binding instead.
''' </summary>
Friend Module WSConfiguracao

    Friend Function Endereco(ByVal Chave As String, ByVal Servico As String) As EndpointAddress
        Dim url As String = ConfigurationManager.AppSettings(Chave)
        If String.IsNullOrEmpty(url) Then url = "http://127.0.0.1:8095/cte/services/" & Servico
        Return New EndpointAddress(url)
    End Function

    Friend Function Binding(ByVal Endereco As EndpointAddress) As Binding
        Dim transporte As TransportBindingElement
        If Endereco.Uri.Scheme = Uri.UriSchemeHttps Then transporte = New HttpsTransportBindingElement() Else transporte = New HttpTransportBindingElement()
        Return New CustomBinding(New TextMessageEncodingBindingElement(MessageVersion.Soap12, New Text.UTF8Encoding()), transporte)
    End Function

End Module
