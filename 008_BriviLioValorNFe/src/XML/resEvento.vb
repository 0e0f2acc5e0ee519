Imports System.Xml.Serialization

Namespace XML
    ''' <summary>
    ''' Summary of an event on an NF-e of interest to the company (resEvento_v1.01), returned by the
    ''' distribution service like resNFe.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:=NFeNamespace), XmlRoot("resEvento", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class resEvento
        Property cOrgao As String
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType
        Property chNFe As String
        Property dhEvento As Date
        Property tpEvento As String
        Property nSeqEvento As String
        Property xEvento As String
        Property dhRecbto As Date
        Property nProt As String
        <XmlAttribute()> Property versao As Decimal
    End Class
End Namespace
