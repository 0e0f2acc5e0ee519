Imports System.Xml.Serialization

Namespace XML

    ''' <summary>
    ''' XML-DSig Signature as SEFAZ's simplified xmldsig schema has it (one Reference, one
    ''' X509Certificate). It is read back from the signed document and written again unchanged.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_DSIG)>
    Public Class SignatureType
        Public Property SignedInfo As SignedInfoType
        Public Property SignatureValue As Byte()
        Public Property KeyInfo As KeyInfoType
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

    <Serializable, XmlType(Namespace:=NS_DSIG)>
    Public Class SignedInfoType
        Public Property CanonicalizationMethod As TransformType
        Public Property SignatureMethod As TransformType
        Public Property Reference As ReferenceType
    End Class

    <Serializable, XmlType(Namespace:=NS_DSIG)>
    Public Class ReferenceType
        <XmlArrayItem("Transform", IsNullable:=False)> Public Property Transforms As TransformType()
        Public Property DigestMethod As TransformType
        Public Property DigestValue As Byte()
        <XmlAttribute(DataType:="anyURI")> Public Property URI As String
    End Class

    ''' <summary>
    ''' An element that only names an algorithm (Transform, CanonicalizationMethod, SignatureMethod,
    ''' DigestMethod).
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_DSIG)>
    Public Class TransformType
        <XmlAttribute(DataType:="anyURI")> Public Property Algorithm As String
    End Class

    <Serializable, XmlType(Namespace:=NS_DSIG)>
    Public Class KeyInfoType
        Public Property X509Data As X509DataType
    End Class

    <Serializable, XmlType(Namespace:=NS_DSIG)>
    Public Class X509DataType
        Public Property X509Certificate As Byte()
    End Class

End Namespace
