Imports System.Xml.Serialization

''' <summary>
''' XMLDSig Signature element of the NF-e and CT-e documents as certificado.Assinar writes it, so
''' that a signed document read back and written again keeps the same SignedInfo, SignatureValue
''' and certificate.
''' </summary>
<XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>
Public Class SignatureType
    Property SignedInfo As SignedInfoType
    Property SignatureValue As Byte()
    Property KeyInfo As KeyInfoType
    <XmlAttribute(DataType:="ID")> Property Id As String
End Class

<XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>
Public Class SignedInfoType
    Property CanonicalizationMethod As AlgorithmType
    Property SignatureMethod As AlgorithmType
    Property Reference As ReferenceType
End Class

<XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>
Public Class ReferenceType
    <XmlArrayItem("Transform", IsNullable:=False)> Property Transforms As AlgorithmType()
    Property DigestMethod As AlgorithmType
    Property DigestValue As Byte()
    <XmlAttribute(DataType:="anyURI")> Property URI As String
End Class

''' <summary>
''' Any of the XMLDSig elements that only name an algorithm.
''' </summary>
<XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>
Public Class AlgorithmType
    <XmlAttribute(DataType:="anyURI")> Property Algorithm As String
End Class

<XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>
Public Class KeyInfoType
    Property X509Data As X509DataType
End Class

<XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>
Public Class X509DataType
    Property X509Certificate As Byte()
End Class
