' Builds a CT-e status query for one access key, serializes it to XML in the portal fiscal CT-e
' namespace, sends it through a SOAP 1.2 consultation client and turns the reply into a
' TRetConsSitCTe. The parameterized constructor fills the serialized fields and also stores the
' XmlIgnore connection settings (state, environment, certificate data), which Consultar passes to
' WS.Consulta to obtain the client. Consultar calls GetXML itself, so a caller only needs to
' construct the object and call Consultar. XmlSerializer needs the parameterless constructor,
' which sets only xServ.
Imports System.Xml.Serialization
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports BriviLio.ValorCTe.wsCteConsulta

Namespace XML
    ''' <remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
     System.SerializableAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.portalfiscal.inf.br/cte"), _
     System.Xml.Serialization.XmlRootAttribute("consSitCTe", Namespace:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
    Public Class TConsSitCTe

        ''' <summary>
        ''' These fields are left out of the XML and are read only by Consultar to build the web
        ''' service client.
        ''' </summary>
        <XmlIgnoreAttribute()> Private UF As TipoUF
        <XmlIgnoreAttribute()> Private Ambiente As TipoAmbiente
        <XmlIgnoreAttribute()> Private CertificadoSerialNumber As String
        <XmlIgnoreAttribute()> Private CertificadoFileNme As String
        <XmlIgnoreAttribute()> Private CertificadoPassword As String

        Public Sub New(ByVal ChaveAcesso As String, ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal CertificadoSerialNumber As String, ByVal CertificadoFileNme As String, ByVal CertificadoPassword As String)
            'Mapeia e instancia os campos iniciais
            Me.chCTe = ChaveAcesso
            ' Producao maps to TAmb.Item1 and every other TipoAmbiente value maps to TAmb.Item2.
            ' IIf returns Object, which is converted to TAmb on assignment.
            Me.tpAmb = IIf(Ambiente = TipoAmbiente.Producao, TAmb.Item1, TAmb.Item2)
            ' Fixed layout version, written as the versao attribute on the root element.
            Me.versao = "3.00"
            'Carrega as propriedades
            Me.UF = UF
            Me.Ambiente = Ambiente
            Me.CertificadoSerialNumber = CertificadoSerialNumber
            Me.CertificadoFileNme = CertificadoFileNme
            Me.CertificadoPassword = CertificadoPassword
            Me.xServ = "CONSULTAR"
        End Sub

        Public Function Consultar(ByVal Contingencia As Boolean) As TRetConsSitCTe
            'Instancia a referencia a WebService
            Try
                Dim CabecMsg As New wsCteConsulta.cteCabecMsg
                ' The same CabecMsg instance goes to WS.Consulta and later to cteConsultaCT along
                ' with the request body.
                Dim CteConsulta As CteConsultaSoap12Client = WS.Consulta(Me.UF, CabecMsg, Me.Ambiente, Me.CertificadoSerialNumber, Me.CertificadoFileNme, Me.CertificadoPassword, Contingencia)

                'Identifica o XML
                Dim xml As System.Xml.XmlDocument = GetXML()

                'Valida o XML
                Dim Validador As New ValidaXML

                'Invoca o webservice
                Dim nodeRetorno As System.Xml.XmlNode = CteConsulta.cteConsultaCT(CabecMsg, xml)

                'Trata e retorna o objeto deserializado
                Dim objRetorno As Object = New TRetConsSitCTe
                ' Deserializar receives a fresh TRetConsSitCTe and the reply's OuterXml. Its
                ' Object result is converted back to TRetConsSitCTe on return.
                objRetorno = Util.Deserializar(objRetorno, nodeRetorno.OuterXml)
                Return objRetorno

            Catch ex As Exception
                Throw ex
            End Try

        End Function

        Public Function GetXML() As System.Xml.XmlDocument
            'Definição do Namespace
            Dim ns As New System.Xml.Serialization.XmlSerializerNamespaces
            ' An empty prefix makes the CT-e namespace the default one, so the serialized elements
            ' carry no prefix.
            ns.Add("", "http://www.portalfiscal.inf.br/cte")

            'Serialização para XML
            Return Util.Serializar(Me, ns)
        End Function
        ''' <summary>
        ''' An instance built this way has empty connection fields, so it is fit for serialization
        ''' but not for calling Consultar.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.xServField = "CONSULTAR"
        End Sub

        ''' <remarks/>
        Public Property tpAmb() As TAmb
            Get
                Return Me.tpAmbField
            End Get
            Set(ByVal value As TAmb)
                Me.tpAmbField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property xServ() As String
            Get
                Return Me.xServField
            End Get
            Set(ByVal value As String)
                Me.xServField = value
            End Set
        End Property

        ''' <remarks/>
        Public Property chCTe() As String
            Get
                Return Me.chCTeField
            End Get
            Set(ByVal value As String)
                Me.chCTeField = value
            End Set
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property versao() As String
            Get
                Return Me.versaoField
            End Get
            Set(ByVal value As String)
                Me.versaoField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer writes only the public properties, not these private backing fields.
        ''' </summary>
        Private tpAmbField As TAmb

        Private xServField As String

        Private chCTeField As String

        Private versaoField As String
    End Class

End Namespace
