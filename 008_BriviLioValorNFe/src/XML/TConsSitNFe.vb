' Queries the current status of one NFe by its access key. The key constructor sets the key,
' version 4.00 and the CONSULTAR service code. Consultar then writes the environment code, asks
' WS.Consulta for a client, serializes with GetXML and validates against the consSitNFe schema. It
' calls nfeConsultaNF and deserializes the answer into TRetConsSitNFe. A failure whose message
' contains the endpoint-not-listening text becomes a connection error; every other exception is
' rethrown.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace XML
    '''<remarks/>
    <Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.33440"), _
     DesignerCategory("code"), _
     XmlType(Namespace:="http://www.portalfiscal.inf.br/nfe"), _
     XmlRoot("consSitNFe", Namespace:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
    Public Class TConsSitNFe

        Private tpAmbField As String

        Private xServField As TConsSitNFeXServ

        Private chNFeField As String

        Private versaoField As TVerConsSitNFe

        ''' <summary>
        ''' Leaves chNFe unset and versao and xServ at their enum defaults; XmlSerializer relies on
        ''' a public parameterless constructor like this one.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal ChaveAcesso As String)
            Me.chNFe = ChaveAcesso
            Me.versao = TVerConsSitNFe.Item400
            Me.xServ = TConsSitNFeXServ.CONSULTAR
        End Sub

        Public Function Consultar(ByVal UF As TipoUF, _
                                  ByVal Ambiente As TipoAmbiente, _
                                  ByVal Contingencia As Boolean, _
                                  ByVal CertificadoSerialNumber As String, _
                                  ByVal NFCe As Boolean) As TRetConsSitNFe
            Try
                ' Set on every call from the Ambiente argument ("1" for production, "2"
                ' otherwise), so any value assigned to tpAmb beforehand is replaced.
                Me.tpAmb = IIf(Ambiente = TipoAmbiente.Producao, "1", "2")
                Dim cliente = WS.Consulta(UF, Ambiente, Contingencia, CertificadoSerialNumber, NFCe)
                Dim _xml As System.Xml.XmlDocument
                _xml = Me.GetXML

                Dim validate As New ValidaXML
                validate.Validar(_xml.OuterXml, "consSitNFe_v4.00.xsd")

                ' The document sent is the same instance that was just validated; nothing modifies
                ' it in between.
                Dim ret = cliente.nfeConsultaNF(_xml)

                Dim retObj As Object
                retObj = New TRetConsSitNFe
                ' Util.Deserializar receives a fresh TRetConsSitNFe together with the reply's
                ' outer XML, and the result is cast back to TRetConsSitNFe on return.
                retObj = Util.Deserializar(retObj, ret.OuterXml)

                Return CType(retObj, TRetConsSitNFe)
            Catch ex As Exception
                ' The match is on the part of the message text that does not name the endpoint.
                ' Any change in wording or language makes the original exception rethrow instead
                ' of the connection message.
                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em") <> -1 Then
                    Throw New Exception("Erro de conexão com a internet 'Este computador esta sem acesso a Internet'")
                Else
                    Throw ex
                End If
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

        Public Property xServ() As TConsSitNFeXServ
            Get
                Return Me.xServField
            End Get
            Set(ByVal value As TConsSitNFeXServ)
                Me.xServField = value
            End Set
        End Property

        Public Property chNFe() As String
            Get
                Return Me.chNFeField
            End Get
            Set(ByVal value As String)
                Me.chNFeField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as an attribute of the consSitNFe root rather than as a child element, so it
        ''' is absent from the element sequence.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property versao() As TVerConsSitNFe
            Get
                Return Me.versaoField
            End Get
            Set(ByVal value As TVerConsSitNFe)
                Me.versaoField = value
            End Set
        End Property
    End Class
End Namespace
