' Builds a receipt query for a submitted NFe batch, sends it and returns the typed reply. The
' receipt constructor supplies nRec and version 4.00. Consultar then fills the environment code
' and gets a client from WS.RetRecepcao. It serializes the object with GetXML, runs the XSD check
' and passes the document to nfeRetAutorizacaoLote. Util.Deserializar turns the reply XML back
' into a TRetConsReciNFe.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace XML
    '''<remarks/>
    <Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.33440"), _
     DesignerCategory("code"), _
     XmlType(Namespace:="http://www.portalfiscal.inf.br/nfe"), _
     XmlRoot("consReciNFe", Namespace:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
    Public Class TConsReciNFe

        Private tpAmbField As String

        Private nRecField As String

        Private versaoField As String

        ''' <summary>
        ''' Leaves versao and nRec empty; only the receipt constructor sets the version.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal NumeroRecibo As String)
            Me.nRec = NumeroRecibo
            Me.versao = "4.00"
        End Sub

        Public Function Consultar(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, ByVal CertificadoSerialNumber As String, ByVal NFCe As Boolean) As TRetConsReciNFe
            Try
                ' Production maps to "1" and every other TipoAmbiente value maps to "2". tpAmb
                ' must be set before GetXML runs, because it is serialized into the request.
                Me.tpAmb = IIf(Ambiente = TipoAmbiente.Producao, "1", "2")
                Dim cliente = WS.RetRecepcao(UF, Ambiente, Contingencia, CertificadoSerialNumber, NFCe)
                Dim _xml As System.Xml.XmlDocument
                _xml = Me.GetXML

                Dim validate As New ValidaXML
                ' The serialized text is checked against the schema file named here before
                ' anything is sent to the service.
                validate.Validar(_xml.OuterXml, "consReciNFe_v4.00.xsd")

                Dim ret = cliente.nfeRetAutorizacaoLote(_xml)

                Dim retObj As Object
                retObj = New TRetConsReciNFe
                retObj = Util.Deserializar(retObj, ret.OuterXml)

                Return CType(retObj, TRetConsReciNFe)
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetXML() As System.Xml.XmlDocument
            Dim xmlNs As New System.Xml.Serialization.XmlSerializerNamespaces()
            ' The empty prefix mapped to the portal namespace is handed to Util.Serializar, so the
            ' request can carry it as the default namespace rather than under a prefix.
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

        Public Property nRec() As String
            Get
                Return Me.nRecField
            End Get
            Set(ByVal value As String)
                Me.nRecField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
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
