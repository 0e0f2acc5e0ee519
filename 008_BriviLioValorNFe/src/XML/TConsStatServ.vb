' Asks a state's NFe service whether it is running. The parameterless constructor already sets
' version 4.00 and the STATUS service code, so a new instance only needs Consultar. Consultar
' fills tpAmb and cUF from its arguments and obtains a client from WS.StatusServico. It serializes
' the request, validates it against the consStatServ schema and calls nfeStatusServicoNF,
' returning the reply as TRetConsStatServ.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace XML
    '''<remarks/>
    <Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.33440"), _
     DesignerCategory("code"), _
     XmlType(Namespace:="http://www.portalfiscal.inf.br/nfe"), _
     XmlRoot("consStatServ", Namespace:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
    Public Class TConsStatServ

        Private tpAmbField As String

        Private cUFField As String

        Private xServField As TConsStatServXServ

        Private versaoField As String

        ''' <summary>
        ''' These defaults make a fresh instance ready to send without further setup, unlike the
        ''' other request classes, whose parameterless constructors leave the version empty.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.versao = "4.00"
            Me.xServ = TConsStatServXServ.STATUS
        End Sub

        Public Function Consultar(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, ByVal CertificadoSerialNumber As String) As TRetConsStatServ
            Try
                Me.tpAmb = IIf(Ambiente = TipoAmbiente.Producao, "1", "2")
                ' cUF is overwritten from the UF argument on each call, so the state written into
                ' the request matches the one passed to WS.StatusServico for choosing the
                ' endpoint.
                Me.cUF = UF
                Dim cliente = WS.StatusServico(UF, Ambiente, Contingencia, CertificadoSerialNumber)
                Dim _xml As System.Xml.XmlDocument
                _xml = Me.GetXML

                Dim validate As New ValidaXML
                validate.Validar(_xml.OuterXml, "consStatServ_v4.00.xsd")

                ' The service call takes the XmlDocument directly and returns a node whose
                ' OuterXml is deserialized below.
                Dim ret = cliente.nfeStatusServicoNF(_xml)

                Dim retObj As Object
                retObj = New TRetConsStatServ
                retObj = Util.Deserializar(retObj, ret.OuterXml)

                Return CType(retObj, TRetConsStatServ)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetXML() As System.Xml.XmlDocument
            Dim xmlNs As New System.Xml.Serialization.XmlSerializerNamespaces()
            xmlNs.Add("", "http://www.portalfiscal.inf.br/nfe")

            Return Util.Serializar(Me, xmlNs)
        End Function

        Public Property tpAmb() As String
            Get
                Return Me.tpAmbField
            End Get
            Set(ByVal value As String)
                Me.tpAmbField = value
            End Set
        End Property

        Public Property cUF() As String
            Get
                Return Me.cUFField
            End Get
            Set(ByVal value As String)
                Me.cUFField = value
            End Set
        End Property

        Public Property xServ() As TConsStatServXServ
            Get
                Return Me.xServField
            End Get
            Set(ByVal value As TConsStatServXServ)
                Me.xServField = value
            End Set
        End Property

        ''' <summary>
        ''' Written as an attribute of the root typed as xsd token, so the serializer treats the
        ''' version text as a token string.
        ''' </summary>
        <XmlAttributeAttribute(DataType:="token")> _
        Public Property versao() As String
            Get
                Return Me.versaoField
            End Get
            Set(ByVal value As String)
                Me.versaoField = value
            End Set
        End Property
    End Class
End Namespace
