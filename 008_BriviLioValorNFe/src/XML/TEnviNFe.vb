' Wraps notes in an enviNFe batch and submits it to the authorization service for the given state.
' Enviar writes the version and batch id onto the instance and serializes it through GetXML. It
' then checks the result against the schema, sends it and deserializes the reply into TRetEnviNFe.
' The caller supplies the notes in NFe and the indSinc flag, which are serialized as set. A call
' lasting one minute or more becomes an error saying the system will enter contingency, even when
' the service replied.
Option Explicit On

Namespace XML
#Region "ENVIPERIODICO"
    '''<remarks/>
    <System.Serializable(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/nfe"), _
     System.Xml.Serialization.XmlRootAttribute("enviNFe", [Namespace]:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)> _
    Public Class TEnviNFe

        Private idLoteField As String

        Private indSincField As TEnviNFeIndSinc

        Private nFeField() As TNFe

        Private versaoField As String

        Public Function Enviar(ByVal UF As TipoUF, Ambiente As TipoAmbiente, Contingencia As Boolean, CertificadoSerialNumber As String, NoVersaoTLS As Integer, ByVal _idLote As String, NFCe As Boolean) As TRetEnviNFe
            ' inicio is set on entry, so a failure before the send is still timed from the start
            ' of the call.
            Dim inicio As Date = Now
            Try
                ' versao and idLote are written onto the instance itself. They stay changed after
                ' the call, whether it succeeds or not.
                versao = "4.00"

                idLote = _idLote

                Dim Webservice As wsRecepcao.NFeAutorizacao4SoapClient = WS.Recepcao(UF, Ambiente, Contingencia, CertificadoSerialNumber, NoVersaoTLS, NFCe)

                Dim xmlDoc As System.Xml.XmlDocument = GetXML()

                Dim valida As New ValidaXML
                valida.Validar(xmlDoc.OuterXml, "enviNFe_v4.00.xsd")
                ' The clock is restarted just before the send, so on the success path only the
                ' service call is timed.
                inicio = Now

                Dim RetornoXML As System.Xml.XmlNode = Webservice.nfeAutorizacaoLote(xmlDoc)
                ' A reply that took one minute or more, by DateDiff's minute count, is discarded
                ' and reported as an unresponsive service.
                If DateDiff(DateInterval.Minute, inicio, Now) >= 1 Then Throw New Exception("O serviço da Sefaz não esta respondendo 'O sistema vai entrar em contingência'")

                Dim Retorno As New TRetEnviNFe
                Retorno = Util.Deserializar(Retorno, RetornoXML.OuterXml)

                Return Retorno
            Catch ex As Exception
                ' Any failure one minute or more after inicio is reported as a timeout, with the
                ' original message appended. Otherwise three specific endpoint messages are mapped
                ' to connectivity or unavailable-service messages, and anything else is rethrown.
                If DateDiff(DateInterval.Minute, inicio, Now) >= 1 Then Throw New Exception("O serviço da Sefaz não esta respondendo 'O sistema vai entrar em contingência' -> " + ex.Message)
                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em https://hnfe.fazenda.mg.gov.br/nfe2/services/RecepcaoEvento capaz de aceitar a mensagem. Em geral, isso é causado por um endereço ou ação de SOAP incorreta. Consulte InnerException, se presente, para obter mais detalhes.") > -1 Then Throw New Exception("Erro de conexão com a internet 'O sistema vai entrar em contingência'")
                If ex.Message.IndexOf("Não havia um ponto de extremidade em escuta em https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeAutorizacao capaz de aceitar a mensagem. Em geral, isso é causado por um endereço ou ação de SOAP incorreta. Consulte InnerException, se presente, para obter mais detalhes.") > -1 Then Throw New Exception("Erro de conexão com a internet 'O sistema vai entrar em contingência'")
                If ex.Message.IndexOf("O serviço HTTP localizado em https://hnfe.fazenda.mg.gov.br/nfe2/services/NfeAutorizacao está indisponível. Talvez isso ocorra porque o serviço está muito ocupado ou porque nenhum ponto de extremidade foi encontrado escutando no endereço especificado. Verifique se o endereço está correto e tente acessar o serviço novamente mais tarde.") > -1 Then Throw New Exception("O serviço da Sefaz não esta respondendo 'O sistema vai entrar em contingência'")
                Throw ex
            End Try
        End Function

        Public Function GetXML() As System.Xml.XmlDocument
            'cria um xml de retorno
            Dim Ns As New System.Xml.Serialization.XmlSerializerNamespaces
            Ns.Add("", "http://www.portalfiscal.inf.br/nfe")

            'Retorna o xml
            Return Util.Serializar(Me, Ns)
        End Function

        Public Property idLote() As String
            Get
                Return Me.idLoteField
            End Get
            Set(value As String)
                Me.idLoteField = value
            End Set
        End Property

        Public Property indSinc() As TEnviNFeIndSinc
            Get
                Return Me.indSincField
            End Get
            Set(value As TEnviNFeIndSinc)
                Me.indSincField = value
            End Set
        End Property

        ''' <summary>
        ''' Each note is serialized as a repeated NFe element directly under enviNFe.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("NFe")> _
        Public Property NFe() As TNFe()
            Get
                Return Me.nFeField
            End Get
            Set(value As TNFe())
                Me.nFeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property versao() As String
            Get
                Return Me.versaoField
            End Get
            Set(value As String)
                Me.versaoField = value
            End Set
        End Property

    End Class
#End Region

End Namespace
