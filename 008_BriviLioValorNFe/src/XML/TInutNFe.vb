' Builds, signs and sends an inutilização request for a range of note numbers in one series. The
' full constructor fills infInut and composes its Id from state, year, CNPJ, model, series and
' number range. It then calls Assinar, which signs infInut, validates the schema and copies the
' Signature back onto the instance. Enviar reserializes that signed state through GetXML,
' validates it, submits it to the state's service and deserializes the reply into TRetInutNFe.
Option Explicit On


Namespace XML


    '''<remarks/>
    <Global.System.Serializable(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
     Global.System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe"), _
     Global.System.Xml.Serialization.XmlRootAttribute("inutNFe", [Namespace]:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
    Public Class TInutNFe

        Private infInutField As TInutNFeInfInut

        Private signatureField As SignatureType

        Private versaoField As String

        ''' <summary>
        ''' Creates an empty instance, used when deserializing as Assinar does. It does not sign.
        ''' </summary>
        Sub New()

        End Sub

        Sub New(IdUF As TipoUF, _
                CNPJ As String, _
                Modelo As String, _
                Serie As Integer, _
                Ambiente As TipoAmbiente, _
                CertificadoSerialNumber As String, _
                NFInicial As Integer, _
                NFFinal As Integer, _
                Justificativa As String)
            Me.versao = "4.00"
            Me.infInut = New TInutNFeInfInut

            Dim AnoAtual As String = Date.Now.ToString("yy")
            ' The Id is "ID" + numeric state + two-digit year + CNPJ + model + series padded to 3
            ' + first and last numbers padded to 9 each. For example, series 1 with range 15 to 20
            ' adds "001000000015000000020". CNPJ and model are inserted unpadded.
            Me.infInut.Id = "ID" +
                            CInt(IdUF).ToString +
                            AnoAtual +
                            CNPJ +
                            Modelo +
                            Serie.ToString.PadLeft(3, "0"c) +
                            NFInicial.ToString.PadLeft(9, "0"c) +
                            NFFinal.ToString.PadLeft(9, "0"c)
            ' Producao gives "1"; any other environment gives "2".
            Me.infInut.tpAmb = CStr(IIf(Ambiente = TipoAmbiente.Producao, "1", "2"))
            Me.infInut.xServ = TInutNFeInfInutXServ.INUTILIZAR
            Me.infInut.cUF = CStr(IdUF)
            ' Uses the same year that was placed in the Id above.
            Me.infInut.ano = AnoAtual
            Me.infInut.CNPJ = CNPJ
            ' Only "55" and "65" set mod. Any other model leaves mod at its default, though the
            ' model still appears in the Id.
            If Modelo = "55" Then
                Me.infInut.mod = TMod.Item55
            ElseIf Modelo = "65" Then
                Me.infInut.mod = TMod.Item65
            End If

            ' The body fields take the unpadded numbers, while the Id above uses the padded forms.
            Me.infInut.serie = Serie.ToString
            Me.infInut.nNFIni = NFInicial.ToString
            Me.infInut.nNFFin = NFFinal.ToString

            Me.infInut.xJust = Justificativa


            ' Signing must come last, because the signature covers only the values assigned above.
            Assinar(CertificadoSerialNumber, "", "")
        End Sub

        ''' <summary>
        ''' Envia o XML de inutilização para a sefaz
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Enviar(ByVal UF As TipoUF, Ambiente As TipoAmbiente, Contingencia As Boolean, CertificadoSerialNumber As String, NoVersaoTLS As Integer, NFCe As Boolean) As TRetInutNFe

            Try
                Dim Webservice As wsInutilizacao.NFeInutilizacao4SoapClient = WS.InutilizaNFe(UF, Ambiente, Contingencia, CertificadoSerialNumber, NoVersaoTLS, NFCe)

                Dim xmlDoc As System.Xml.XmlDocument = GetXML()

                Dim valida As New ValidaXML
                valida.Validar(xmlDoc.OuterXml, "inutNFe_v4.00.xsd")

                Dim retorno As System.Xml.XmlNode = Webservice.nfeInutilizacaoNF(xmlDoc)

                Dim NFe As New TRetInutNFe
                NFe = Util.Deserializar(NFe, retorno.OuterXml)

                Return NFe
            Catch ex As Exception
                ' Two specific endpoint-not-listening messages become a no-internet message. All
                ' other errors are rethrown.
                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em https://hnfe.fazenda.mg.gov.br/nfe2/services/RecepcaoEvento capaz de aceitar a mensagem. Em geral, isso é causado por um endereço ou ação de SOAP incorreta. Consulte InnerException, se presente, para obter mais detalhes.") > -1 Then Throw New Exception("Erro de conexão com a internet 'Este computador esta sem acesso a Internet'")
                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeInutilizacao2 capaz de aceitar a mensagem. Em geral, isso é causado por um endereço ou ação de SOAP incorreta. Consulte InnerException, se presente, para obter mais detalhes.") > -1 Then Throw New Exception("Erro de conexão com a internet 'Este computador esta sem acesso a Internet'")
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Obtem o objeto no formato XMLDocument
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetXML() As System.Xml.XmlDocument
            'cria um xml de retorno
            Dim Ns As New System.Xml.Serialization.XmlSerializerNamespaces
            Ns.Add("", "http://www.portalfiscal.inf.br/nfe")

            'Retorna o xml
            Return Util.Serializar(Me, Ns)
        End Function

        ''' <summary>
        ''' Assina e retorna o Xml Assinado no formato texto(XmlDocument.OuterXML)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function Assinar(SerialNumber As String, FileNme As String, Password As String) As String
            Dim Ns As New System.Xml.Serialization.XmlSerializerNamespaces
            Ns.Add("", "http://www.portalfiscal.inf.br/nfe")
            Dim xmlDoc As System.Xml.XmlDocument = Util.Serializar(Me, Ns)

            ' Signs the infInut element with the certificate found by serial number, passing an
            ' empty file name and password. The last argument is empty here, where the event class
            ' passes "evento".
            certificado.Assinar(xmlDoc, "infInut", certificado.GetCertificado(SerialNumber, FileNme, Password), "")

            Dim valida As New ValidaXML
            If valida.Validar(xmlDoc.OuterXml, "inutNFe_v4.00.xsd") Then
                ' The signature is lifted from a deserialized copy of the signed XML onto this
                ' instance, so GetXML later emits the signed document without signing again.
                Me.Signature = DirectCast(Util.Deserializar(New TInutNFe, xmlDoc.OuterXml), TInutNFe).Signature
                Return xmlDoc.OuterXml
            Else
                Throw New Exception("Erro ao gera a NFe.")
            End If
        End Function

        Public Property infInut() As TInutNFeInfInut
            Get
                Return Me.infInutField
            End Get
            Set(value As TInutNFeInfInut)
                Me.infInutField = value
            End Set
        End Property

        ''' <summary>
        ''' Written in the XML digital signature namespace rather than the NFe namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> _
        Public Property Signature() As SignatureType
            Get
                Return Me.signatureField
            End Get
            Set(value As SignatureType)
                Me.signatureField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a token-typed attribute on the inutNFe root.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")> _
        Public Property versao() As String
            Get
                Return Me.versaoField
            End Get
            Set(value As String)
                Me.versaoField = value
            End Set
        End Property

    End Class

End Namespace
