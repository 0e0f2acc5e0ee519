' Builds a document distribution query for a CPF or CNPJ, sends it and returns the typed reply.
' The five-argument constructor fills every field and decides which identifier element and which
' NSU element the XML will contain. Consultar derives the environment back from tpAmb and
' validates the serialized request against distDFeInt. It converts the request to an XElement for
' nfeDistDFeInteresse and deserializes the reply text into retDistDFeInt. Two choice members shape
' the XML: Item paired with ItemElementName, and Item1, whose runtime type selects the element
' name.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace XML
    '''<remarks/>
    <Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.33440"), _
     DesignerCategory("code"), _
     XmlType(AnonymousType:=True, Namespace:="http://www.portalfiscal.inf.br/nfe"), _
     XmlRoot(Namespace:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
    Public Class distDFeInt

        Private tpAmbField As String

        Private cUFAutorField As String

        Private itemField As String

        Private itemElementNameField As ItemChoiceType1

        Private item1Field As Object

        Private versaoField As TVerDistDFe

        ''' <summary>
        ''' Leaves every field unset; Consultar on such an instance targets homologação, because
        ''' tpAmb is not "1".
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal Ambiente As TipoAmbiente, ByVal CPF_CPNJ As String, ByVal IdUF As TipoUF, ByVal NSU As Integer, ByVal DownloadNFe As Boolean)
            Me.versao = TVerDistDFe.Item100

            Me.tpAmb = If(Ambiente = TipoAmbiente.Producao, "1", "2")
            ' The "d" format writes the enum's numeric value rather than its name, so cUFAutor
            ' carries the state number as text.
            Me.cUFAutor = IdUF.ToString("d")

            Me.Item = CPF_CPNJ
            ' Lengths above 11 select CNPJ, so a 14-character value yields a CNPJ element and an
            ' 11-character one a CPF element. A Nothing argument throws here on Length.
            If CPF_CPNJ.Length > 11 Then
                Me.ItemElementName = ItemChoiceType1.CNPJ
            Else
                Me.ItemElementName = ItemChoiceType1.CPF
            End If

            If DownloadNFe = False Then
                Me.Item1 = New distDFeIntDistNSU
                ' PadLeft makes 15 digits: NSU 42 becomes "000000000000042". DownloadNFe False
                ' puts the value in distNSU.ultNSU; True puts it in consNSU.NSU.
                DirectCast(Me.Item1, distDFeIntDistNSU).ultNSU = NSU.ToString.PadLeft(15, "0"c)
            Else
                Me.Item1 = New distDFeIntConsNSU
                DirectCast(Me.Item1, distDFeIntConsNSU).NSU = NSU.ToString.PadLeft(15, "0"c)
            End If

        End Sub

        Public Function Consultar(ByVal UF As TipoUF, ByVal CertificadoSerialNumber As String) As retDistDFeInt
            Try
                ' tpAmb is the only source of the environment here: "1" selects production and any
                ' other value homologação.
                Dim cliente = WS.NFeDistribuicaoDFe(UF, If(Me.tpAmb = "1", TipoAmbiente.Producao, TipoAmbiente.Homologação), CertificadoSerialNumber)
                Dim _xml As System.Xml.XmlDocument
                _xml = Me.GetXML

                Dim validate As New ValidaXML
                validate.Validar(_xml.OuterXml, "distDFeInt_v1.00.xsd")

                ' The client method takes an XElement, so the validated document is reparsed from
                ' its outer XML text.
                Dim objXElement As System.Xml.Linq.XElement = XElement.Parse(_xml.OuterXml)

                Dim ret = cliente.nfeDistDFeInteresse(objXElement)

                Dim retObj As Object
                retObj = New retDistDFeInt
                ' The reply comes back as an XElement, so its ToString text is what
                ' Util.Deserializar reads.
                retObj = Util.Deserializar(retObj, ret.ToString)

                Return CType(retObj, retDistDFeInt)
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

        Public Property cUFAutor() As String
            Get
                Return Me.cUFAutorField
            End Get
            Set(ByVal value As String)
                Me.cUFAutorField = value
            End Set
        End Property

        ''' <summary>
        ''' Both choices are strings, so the serializer cannot tell them apart by type;
        ''' XmlChoiceIdentifier makes it read ItemElementName to pick CNPJ or CPF.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("CNPJ", GetType(String)),
         System.Xml.Serialization.XmlElementAttribute("CPF", GetType(String)),
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemElementName")> _
        Public Property Item() As String
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As String)
                Me.itemField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the choice value itself out of the XML; it only steers the element name
        ''' written for Item.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ItemElementName() As ItemChoiceType1
            Get
                Return Me.itemElementNameField
            End Get
            Set(ByVal value As ItemChoiceType1)
                Me.itemElementNameField = value
            End Set
        End Property

        ''' <summary>
        ''' The element name follows Item1's runtime type: distDFeIntConsNSU is written as consNSU
        ''' and distDFeIntDistNSU as distNSU. XmlSerializer rejects any other type when serializing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("consNSU", GetType(distDFeIntConsNSU)),
        System.Xml.Serialization.XmlElementAttribute("distNSU", GetType(distDFeIntDistNSU))>
        Public Property Item1() As Object
            Get
                Return Me.item1Field
            End Get
            Set(ByVal value As Object)
                Me.item1Field = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property versao() As TVerDistDFe
            Get
                Return Me.versaoField
            End Get
            Set(ByVal value As TVerDistDFe)
                Me.versaoField = value
            End Set
        End Property
    End Class
End Namespace
