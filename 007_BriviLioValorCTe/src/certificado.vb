Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' Digital certificate of the issuer: finds it and signs the SEFAZ documents with it (XML-DSig,
''' RSA-SHA1 over the element's Id, enveloped + C14N transforms, as the CT-e 3.00 layout asks).
''' </summary>
Public Class certificado

    ''' <summary>
    ''' With a file name the certificate is read from that PFX with its password; otherwise it is
    ''' looked up by serial number in the user's personal store.
    ''' </summary>
    Public Shared Function GetCertificado(ByVal SerialNumber As String, ByVal FileNme As String, ByVal Password As String) As X509Certificate2

        If Not String.IsNullOrEmpty(FileNme) Then
            Return New X509Certificate2(FileNme, Password, X509KeyStorageFlags.Exportable)
        End If

        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        Try
            Dim encontrados As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySerialNumber, SerialNumber, False)
            If encontrados.Count = 0 Then Throw New Exception("Certificado de número de série '" & SerialNumber & "' não encontrado.")
            Return encontrados(0)
        Finally
            store.Close()
        End Try

    End Function

    ''' <summary>
    ''' Signs the first element named Tag (by its Id attribute) and appends the Signature to the
    ''' element named TagPai, or to the signed element's parent when TagPai is empty.
    ''' </summary>
    Public Shared Sub Assinar(ByVal Documento As XmlDocument, ByVal Tag As String, ByVal Certificado As X509Certificate2, ByVal TagPai As String)

        Dim elemento As XmlElement = CType(Documento.GetElementsByTagName(Tag)(0), XmlElement)
        If elemento Is Nothing Then Throw New Exception("A tag '" & Tag & "' não existe no XML a assinar.")

        Dim assinatura As New SignedXml(Documento)
        assinatura.SigningKey = Certificado.PrivateKey
        assinatura.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url

        Dim referencia As New Reference("#" & elemento.GetAttribute("Id"))
        referencia.DigestMethod = SignedXml.XmlDsigSHA1Url
        referencia.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        referencia.AddTransform(New XmlDsigC14NTransform())
        assinatura.AddReference(referencia)

        Dim chave As New KeyInfo()
        chave.AddClause(New KeyInfoX509Data(Certificado))
        assinatura.KeyInfo = chave

        assinatura.ComputeSignature()

        Dim pai As XmlNode = If(String.IsNullOrEmpty(TagPai), elemento.ParentNode, Documento.GetElementsByTagName(TagPai)(0))
        pai.AppendChild(Documento.ImportNode(assinatura.GetXml(), True))

    End Sub

End Class
