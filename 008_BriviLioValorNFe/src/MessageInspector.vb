' Rewrites SOAP reply bodies on the client side. When InspectorBehavior is attached to an
' endpoint, it registers a MessageInspectorBehavior on the client runtime. That inspector leaves
' requests untouched and rebuilds each reply: the body is written out as UTF-8 text, two result
' element names become nfeResultMsg, and a new message is built with the original version and
' headers.
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports System.Text
Imports System.Xml
Public Class InspectorBehavior
    Implements IEndpointBehavior

    Sub AddBindingParameters(ByVal endpoint As ServiceEndpoint, ByVal bindingParameters As BindingParameterCollection) Implements IEndpointBehavior.AddBindingParameters
    End Sub


    Sub ApplyClientBehavior(ByVal endpoint As ServiceEndpoint, ByVal clientRuntime As ClientRuntime) Implements IEndpointBehavior.ApplyClientBehavior
        ' Only the client hook is wired, so service-side dispatching is unaffected.
        clientRuntime.MessageInspectors.Add(New MessageInspectorBehavior())
    End Sub

    Sub ApplyDispatchBehavior(ByVal endpoint As ServiceEndpoint, ByVal endpointDispatcher As EndpointDispatcher) Implements IEndpointBehavior.ApplyDispatchBehavior
    End Sub

    Sub Validate(ByVal endpoint As ServiceEndpoint) Implements IEndpointBehavior.Validate
    End Sub
End Class

Public Class MessageInspectorBehavior
    Implements IClientMessageInspector


    Sub AfterReceiveReply(ByRef reply As System.ServiceModel.Channels.Message, correlationState As Object) Implements IClientMessageInspector.AfterReceiveReply
        ChangeMessage(reply)
    End Sub

    Function BeforeSendRequest(ByRef request As System.ServiceModel.Channels.Message, channel As System.ServiceModel.IClientChannel) As Object Implements IClientMessageInspector.BeforeSendRequest
        ' No correlation state is returned because reply handling does not depend on the request.
        Return Nothing
    End Function

    Private Sub ChangeMessage(ByRef message As System.ServiceModel.Channels.Message)
        Dim memStream = New MemoryStream()
        Dim encoding = System.Text.Encoding.UTF8
        Dim xws = New XmlWriterSettings()
        xws.Encoding = encoding
        Dim dicwriter = XmlDictionaryWriter.CreateDictionaryWriter(XmlWriter.Create(memStream))
        ' A message body can be read only once, so the reply is rebuilt below rather than reused.
        message.WriteBodyContents(dicwriter)
        dicwriter.Flush()

        Dim xml = encoding.GetString(memStream.ToArray())

        'Limpando o XML
        xml = xml.Replace("nfeRecepcaoEventoResult", "nfeResultMsg")
        ' The two names never match each other's text, so the order of the two replacements does
        ' not matter.
        xml = xml.Replace("nfeRecepcaoEventoNFResult", "nfeResultMsg")

        Dim reader = XmlReader.Create(Util.StringTOStream(xml))
        Dim original = message
        ' Assigning to the ByRef parameter hands WCF the rebuilt message in place of the consumed
        ' reply.
        message = System.ServiceModel.Channels.Message.CreateMessage(original.Version, Nothing, reader)
        message.Headers.CopyHeadersFrom(original)
    End Sub
End Class
