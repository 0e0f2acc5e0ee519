Imports System.Xml.Serialization

Namespace XML
    ''' <summary>
    ''' Summary of an NF-e issued against the company (resNFe_v1.01), as the distribution service
    ''' (distDFeInt) returns it in a docZip. digVal is the note's digest, base64 in the XML. versao is
    ''' read as a number ("1.01"), the way the callers store it.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:=NFeNamespace), XmlRoot("resNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class resNFe
        Property chNFe As String
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType
        Property xNome As String
        Property IE As String
        Property dhEmi As Date
        Property tpNF As String
        Property vNF As String
        <XmlElement(DataType:="base64Binary")> Property digVal As Byte()
        Property dhRecbto As Date
        Property nProt As String
        Property cSitNFe As String
        <XmlAttribute()> Property versao As Decimal
    End Class
End Namespace
