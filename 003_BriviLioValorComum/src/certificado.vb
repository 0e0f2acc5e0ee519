Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' Finds the A1/A3 certificate of the emitter and signs one element of a document with it, as the
''' SEFAZ layouts ask: enveloped XMLDSig over the element's Id, C14N, RSA-SHA1 and SHA1 digest,
''' with the certificate in KeyInfo.
''' </summary>
Public Class certificado

    ''' <summary>
    ''' With FileNme, the certificate is read from that PKCS#12 file with Password. Otherwise it is
    ''' looked up by serial number in the personal store of the current user; a serial number not
    ''' found there throws.
    ''' </summary>
    Public Shared Function GetCertificado(ByVal SerialNumber As String, ByVal FileNme As String, ByVal Password As String) As X509Certificate2
        If Not String.IsNullOrEmpty(FileNme) Then
            Return New X509Certificate2(FileNme, Password, X509KeyStorageFlags.Exportable)
        End If

        Dim Repositorio As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Repositorio.Open(OpenFlags.ReadOnly)
        Try
            Dim Encontrados As X509Certificate2Collection = Repositorio.Certificates.Find(X509FindType.FindBySerialNumber, SerialNumber, False)
            If Encontrados.Count = 0 Then Throw New Exception("Certificado digital com número de série '" & SerialNumber & "' não encontrado.")
            Return Encontrados(0)
        Finally
            Repositorio.Close()
        End Try
    End Function

    ''' <summary>
    ''' Signs the first element named TagAssinatura, referenced by its Id attribute. The Signature
    ''' element goes into the first element named TagPai, or into the document root when TagPai is
    ''' empty (NFe and inutNFe keep it in the root, envEvento inside evento).
    ''' </summary>
    Public Shared Sub Assinar(ByVal Documento As XmlDocument, ByVal TagAssinatura As String, ByVal Certificado As X509Certificate2, ByVal TagPai As String)
        Dim Elementos As XmlNodeList = Documento.GetElementsByTagName(TagAssinatura)
        If Elementos.Count = 0 Then Throw New Exception("A tag " & TagAssinatura & " não existe no XML a ser assinado.")
        Dim Id As String = CType(Elementos(0), XmlElement).GetAttribute("Id")

        Dim Assinatura As New SignedXml(Documento)
        Assinatura.SigningKey = Certificado.GetRSAPrivateKey()
        Assinatura.SignedInfo.CanonicalizationMethod = SignedXml.XmlDsigC14NTransformUrl
        Assinatura.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url

        Dim Referencia As New Reference("#" & Id)
        Referencia.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        Referencia.AddTransform(New XmlDsigC14NTransform())
        Referencia.DigestMethod = SignedXml.XmlDsigSHA1Url
        Assinatura.AddReference(Referencia)

        Dim Chave As New KeyInfo()
        Chave.AddClause(New KeyInfoX509Data(Certificado))
        Assinatura.KeyInfo = Chave

        Assinatura.ComputeSignature()

        Dim Pai As XmlNode = If(String.IsNullOrEmpty(TagPai), Documento.DocumentElement, Documento.GetElementsByTagName(TagPai)(0))
        Pai.AppendChild(Documento.ImportNode(Assinatura.GetXml(), True))
    End Sub

End Class
