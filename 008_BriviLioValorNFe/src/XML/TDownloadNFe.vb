' Requests the full XML of one NFe by access key for a given CNPJ and returns it as bytes. The
' three-argument constructor fills every request field. DownloadNFe obtains a client and header
' from WS.DownloadNFe, sends the serialized request, deserializes the reply into TRetDownloadNFe
' and then walks its status codes. Only the first entry of retNFe is read. A plain procNFe is
' re-encoded as UTF-8 text, a zipped group is returned as its raw bytes, and a status mismatch
' becomes an exception carrying the service's own message.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace XML
    '''<remarks/>
    <Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.18046"), _
     DesignerCategory("code"), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.portalfiscal.inf.br/nfe"),
     System.Xml.Serialization.XmlRootAttribute("downloadNFe", Namespace:="http://www.portalfiscal.inf.br/nfe", IsNullable:=False)>
    Public Class TDownloadNFe

        Private tpAmbField As String

        Private xServField As TDownloadNFeXServ

        Private cNPJField As String

        Private chNFeField As List(Of String)

        Private versaoField As TVerDownloadNFe

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' tpAmb is fixed here from Ambiente, while DownloadNFe chooses the endpoint from its own
        ''' Ambiente argument. Both should name the same environment, since nothing compares them.
        ''' </summary>
        Public Sub New(ByVal ChaveNFe As String, ByVal CNPJ As String, ByVal Ambiente As TipoAmbiente)
            Me.versao = TVerDownloadNFe.Item100

            Me.tpAmb = IIf(Ambiente = TipoAmbiente.Producao, "1", "2")
            Me.xServ = TDownloadNFeXServ.DOWNLOADNFE
            Me.CNPJ = CNPJ
            Me.chNFe = New List(Of String)
            ' The key list starts with exactly this one key; each further key added to chNFe is
            ' serialized as another chNFe element.
            Me.chNFe.Add(ChaveNFe)
        End Sub

        Private Function Validar(ByVal xml As String) As Boolean
            Dim validador As New ValidaXML
            Return validador.Validar(xml, "downloadNFe_v1.00.xsd")
        End Function

        Public Function DownloadNFe(ByVal UF As TipoUF, ByVal Ambiente As TipoAmbiente, ByVal Contingencia As Boolean, ByVal CertificadoSerialNumber As String, ByVal NFCe As Boolean) As Byte()
            Try
                ' One header instance goes first to WS.DownloadNFe and then, untouched by this
                ' method, to nfeDownloadNF alongside the body.
                Dim ncab As New wsDownloadNF.nfeCabecMsg
                Dim cliente = WS.DownloadNFe(UF, Ambiente, Contingencia, ncab, CertificadoSerialNumber, NFCe)
                Dim _xml As System.Xml.XmlDocument
                _xml = Me.GetXML

                Dim ret = cliente.nfeDownloadNF(ncab, _xml)

                Dim retObj As Object
                retObj = New TRetDownloadNFe
                retObj = Util.Deserializar(retObj, ret.OuterXml)

                ' Any cStat other than "139" throws with the reply-level xMotivo. Under "139", an
                ' empty retNFe list throws "NFe não encontrada". A first entry whose cStat is not
                ' "140" throws with that entry's xMotivo.
                If DirectCast(retObj, TRetDownloadNFe).cStat = "139" Then
                    If DirectCast(retObj, TRetDownloadNFe).retNFe.Count > 0 Then
                        If DirectCast(retObj, TRetDownloadNFe).retNFe(0).cStat = "140" Then
                            ' The branch is chosen by exact runtime type equality, so only an item
                            ' whose type is precisely TRetDownloadNFeRetNFeProcNFe takes this
                            ' path.
                            If DirectCast(retObj, TRetDownloadNFe).retNFe(0).Item.GetType.Equals(GetType(TRetDownloadNFeRetNFeProcNFe)) Then
                                Dim objNFe As TRetDownloadNFeRetNFeProcNFe
                                objNFe = DirectCast(retObj, TRetDownloadNFe).retNFe(0).Item
                                Dim xmlTexto = objNFe.Any.OuterXml
                                Dim Buffer As Byte()
                                ' The text of the Any element is encoded as UTF-8, so each
                                ' non-ASCII character in the XML becomes two or more bytes of the
                                ' result.
                                Buffer = System.Text.Encoding.UTF8.GetBytes(xmlTexto)
                                Return Buffer
                            ElseIf DirectCast(retObj, TRetDownloadNFe).retNFe(0).Item.GetType.Equals(GetType(TRetDownloadNFeRetNFeProcNFeGrupoZip)) Then
                                Dim objZip As TRetDownloadNFeRetNFeProcNFeGrupoZip
                                objZip = DirectCast(retObj, TRetDownloadNFe).retNFe(0).Item
                                ' The zipped content is returned exactly as received, without
                                ' decompression; callers get compressed bytes from this branch.
                                Return objZip.NFeZip
                            Else
                                Return DirectCast(retObj, TRetDownloadNFe).retNFe(0).Item
                            End If
                        Else
                            Throw New Exception(DirectCast(retObj, TRetDownloadNFe).retNFe(0).xMotivo)
                        End If
                    Else
                        Throw New Exception("NFe não encontrada")
                    End If
                Else
                    Throw New Exception(DirectCast(retObj, TRetDownloadNFe).xMotivo)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function GetXML() As System.Xml.XmlDocument
            Dim xmlNs As New System.Xml.Serialization.XmlSerializerNamespaces()
            xmlNs.Add("", "http://www.portalfiscal.inf.br/nfe")

            Return Util.Serializar(Me, xmlNs)
        End Function

        ''' <summary>
        ''' Once one member sets Order, XmlSerializer requires Order on every serialized element
        ''' member. These values fix the sequence tpAmb, xServ, CNPJ, chNFe; versao is an attribute
        ''' and needs none.
        ''' </summary>
        <XmlElement(Order:=0)> _
        Public Property tpAmb() As String
            Get
                Return Me.tpAmbField
            End Get
            Set(ByVal value As String)
                Me.tpAmbField = value
            End Set
        End Property

        <XmlElement(Order:=1)> _
        Public Property xServ() As TDownloadNFeXServ
            Get
                Return Me.xServField
            End Get
            Set(ByVal value As TDownloadNFeXServ)
                Me.xServField = value
            End Set
        End Property

        <XmlElement(Order:=2)> _
        Public Property CNPJ() As String
            Get
                Return Me.cNPJField
            End Get
            Set(ByVal value As String)
                Me.cNPJField = value
            End Set
        End Property

        ''' <summary>
        ''' With an explicit element name on a List, each key is written as its own chNFe element
        ''' with no wrapping element around them.
        ''' </summary>
        <XmlElement("chNFe", Order:=3)> _
        Public Property chNFe() As List(Of String)
            Get
                Return Me.chNFeField
            End Get
            Set(ByVal value As List(Of String))
                Me.chNFeField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property versao() As TVerDownloadNFe
            Get
                Return Me.versaoField
            End Get
            Set(ByVal value As TVerDownloadNFe)
                Me.versaoField = value
            End Set
        End Property
    End Class
End Namespace
