' XmlSerializer mappings for the replies of the SEFAZ NF-e services (authorization, receipt query,
' situation query, service status, inutilização, download and DF-e distribution), and for parts of
' the inutilização and distribution requests. Every class is bound to NFeNamespace. Where the
' schema allows one of several elements, a single Object Item is declared with one XmlElement per
' choice, and reading gives back whichever typed object was present. Enum members carry XmlEnum
' texts wherever the wire code is not a valid identifier. Most leaf values stay String, so codes,
' dates and numbers keep their text as sent.
Imports System.Xml.Serialization

Namespace XML
    ''' <summary>
    ''' Authorization protocol of one NF-e (protNFe), as returned by the authorization, receipt and
    ''' consult services and kept in nfeProc.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace), XmlRoot("protNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TProtNFe
        Property infProt As TProtNFeInfProt
        ''' <summary>
        ''' Signature is read in the XML-DSig namespace, not NFeNamespace, because the signature
        ''' element inside protNFe is declared there.
        ''' </summary>
        <XmlElement([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> Property Signature As SignatureType
        <XmlAttribute(DataType:="token")> Property versao As String
    End Class

    ''' <summary>
    ''' digVal is the digest of the signed NF-e the protocol answers, compared with the signature's
    ''' DigestValue when nfeProc is built.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TProtNFeInfProt
        Property tpAmb As String
        Property verAplic As String
        Property chNFe As String
        Property dhRecbto As String
        Property nProt As String
        ''' <summary>
        ''' A Byte() with no DataType is base64Binary by default for XmlSerializer, so the base64
        ''' text of the reply arrives here already decoded into raw digest bytes.
        ''' </summary>
        Property digVal As Byte()
        Property cStat As String
        Property xMotivo As String
        <XmlAttribute(DataType:="ID")> Property Id As String
    End Class

    ''' <summary>
    ''' Reply of the authorization service: the receipt (infRec) of an asynchronous batch or, for a
    ''' synchronous one, the protocol itself, in Item.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace), XmlRoot("retEnviNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TRetEnviNFe
        Property tpAmb As String
        Property verAplic As String
        Property cStat As String
        Property xMotivo As String
        Property cUF As String
        Property dhRecbto As String
        ''' <summary>
        ''' On reading, XmlSerializer creates a TRetEnviNFeInfRec or a TProtNFe according to the
        ''' element found, so callers must test Item's type. On writing, the runtime type picks the
        ''' element name, and an object of any other type makes serialization fail.
        ''' </summary>
        <XmlElement("infRec", GetType(TRetEnviNFeInfRec)), XmlElement("protNFe", GetType(TProtNFe))>
        Property Item As Object
        <XmlAttribute(DataType:="token")> Property versao As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TRetEnviNFeInfRec
        ''' <summary>
        ''' nRec is the receipt that a later receipt query names; TRetConsReciNFe carries the same
        ''' field back.
        ''' </summary>
        Property nRec As String
        Property tMed As String
    End Class

    ''' <summary>
    ''' Only the synchronous code has a member, so a value of this enum can serialize only as "1".
    ''' </summary>
    Public Enum TEnviNFeIndSinc
        <XmlEnum("1")> _1__Sim = 1
        ' Other name the callers use for the same code.
        <XmlIgnore()> Sincrono = _1__Sim
    End Enum

    <XmlType([Namespace]:=NFeNamespace), XmlRoot("retConsReciNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TRetConsReciNFe
        Property tpAmb As String
        Property verAplic As String
        Property nRec As String
        Property cStat As String
        Property xMotivo As String
        Property cUF As String
        Property dhRecbto As String
        Property cMsg As String
        Property xMsg As String
        ''' <summary>
        ''' With no wrapper element, each protNFe repeated directly under retConsReciNFe becomes one
        ''' array entry.
        ''' </summary>
        <XmlElement("protNFe")> Property protNFe As TProtNFe()
        <XmlAttribute(DataType:="token")> Property versao As String
    End Class

    ''' <summary>
    ''' Without XmlEnum the member name itself is written, so the text sent is CONSULTAR; STATUS and
    ''' INUTILIZAR below work the same way.
    ''' </summary>
    Public Enum TConsSitNFeXServ
        CONSULTAR
    End Enum

    Public Enum TVerConsSitNFe
        ''' <summary>
        ''' XmlEnum maps Item400 to the text 4.00, which a member name cannot hold; TVerDownloadNFe
        ''' and TVerDistDFe do the same for 1.00.
        ''' </summary>
        <XmlEnum("4.00")> Item400
    End Enum

    <XmlType([Namespace]:=NFeNamespace), XmlRoot("retConsSitNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TRetConsSitNFe
        Property tpAmb As String
        Property verAplic As String
        Property cStat As String
        Property xMotivo As String
        Property cUF As String
        Property dhRecbto As String
        Property chNFe As String
        Property protNFe As TProtNFe
        <XmlAttribute(DataType:="token")> Property versao As String
    End Class

    Public Enum TConsStatServXServ
        STATUS
    End Enum

    <XmlType([Namespace]:=NFeNamespace), XmlRoot("retConsStatServ", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TRetConsStatServ
        Property tpAmb As String
        Property verAplic As String
        Property cStat As String
        Property xMotivo As String
        Property cUF As String
        Property dhRecbto As String
        Property tMed As String
        Property dhRetorno As String
        Property xObs As String
        <XmlAttribute(DataType:="token")> Property versao As String
    End Class

    ''' <summary>
    ''' infInut of an inutilização request; TInutNFe signs it by its Id.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TInutNFeInfInut
        Property tpAmb As String
        Property xServ As TInutNFeInfInutXServ
        Property cUF As String
        Property ano As String
        Property CNPJ As String
        ''' <summary>
        ''' The brackets escape the VB keyword Mod, while the element name stays mod.
        ''' </summary>
        Property [mod] As TMod
        Property serie As String
        Property nNFIni As String
        Property nNFFin As String
        Property xJust As String
        <XmlAttribute(DataType:="ID")> Property Id As String
    End Class

    Public Enum TInutNFeInfInutXServ
        INUTILIZAR
    End Enum

    Public Enum TMod
        <XmlEnum("55")> Item55 = 55
        <XmlEnum("65")> Item65 = 65
    End Enum

    <XmlType([Namespace]:=NFeNamespace), XmlRoot("retInutNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TRetInutNFe
        Property infInut As TRetInutNFeInfInut
        <XmlAttribute(DataType:="token")> Property versao As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TRetInutNFeInfInut
        Property tpAmb As String
        Property verAplic As String
        Property cStat As String
        Property xMotivo As String
        Property cUF As String
        Property dhRecbto As String
        Property nProt As String
    End Class

    Public Enum TDownloadNFeXServ
        <XmlEnum("DOWNLOAD NFE")> DOWNLOADNFE
    End Enum

    Public Enum TVerDownloadNFe
        <XmlEnum("1.00")> Item100
    End Enum

    <XmlType([Namespace]:=NFeNamespace), XmlRoot("retDownloadNFe", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TRetDownloadNFe
        Property tpAmb As String
        Property verAplic As String
        Property cStat As String
        Property xMotivo As String
        Property dhResp As String
        <XmlElement("retNFe")> Property retNFe As List(Of TRetDownloadNFeRetNFe)
        <XmlAttribute(DataType:="token")> Property versao As String
    End Class

    ''' <summary>
    ''' One downloaded NF-e: Item is the plain procNFe, the zipped pair of NF-e and protocol, or the
    ''' zipped procNFe as bytes.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TRetDownloadNFeRetNFe
        Property chNFe As String
        Property cStat As String
        Property xMotivo As String
        ''' <summary>
        ''' Only procNFeZip is bare binary, marked base64Binary so its text decodes to bytes; the
        ''' other two choices are read into their classes. Callers test Item's type to learn which
        ''' form came back.
        ''' </summary>
        <XmlElement("procNFe", GetType(TRetDownloadNFeRetNFeProcNFe)),
         XmlElement("procNFeGrupoZip", GetType(TRetDownloadNFeRetNFeProcNFeGrupoZip)),
         XmlElement("procNFeZip", GetType(Byte()), DataType:="base64Binary")>
        Property Item As Object
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TRetDownloadNFeRetNFeProcNFe
        ''' <summary>
        ''' XmlAnyElement keeps the child of procNFe as an XmlElement instead of binding it to
        ''' classes, so the nfeProc is passed on as XML; one property holds just one such element.
        ''' </summary>
        <XmlAnyElement()> Property Any As System.Xml.XmlElement
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TRetDownloadNFeRetNFeProcNFeGrupoZip
        Property NFeZip As Byte()
        Property protNFeZip As Byte()
    End Class

    Public Enum TVerDistDFe
        <XmlEnum("1.00")> Item100
    End Enum

    <XmlType(AnonymousType:=True, [Namespace]:=NFeNamespace)>
    Public Class distDFeIntDistNSU
        Property ultNSU As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=NFeNamespace)>
    Public Class distDFeIntConsNSU
        Property NSU As String
    End Class

    ''' <summary>
    ''' Reply of the DF-e distribution: the documents after ultNSU, each one gzipped in docZip.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:=NFeNamespace), XmlRoot([Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class retDistDFeInt
        Property tpAmb As String
        Property verAplic As String
        Property cStat As String
        Property xMotivo As String
        Property dhResp As String
        ''' <summary>
        ''' As strings, ultNSU and maxNSU keep any leading zeros and can be sent back unchanged in
        ''' the next distNSU request.
        ''' </summary>
        Property ultNSU As String
        Property maxNSU As String
        Property loteDistDFeInt As retDistDFeIntLoteDistDFeInt
        <XmlAttribute()> Property versao As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=NFeNamespace)>
    Public Class retDistDFeIntLoteDistDFeInt
        <XmlElement("docZip")> Property docZip As retDistDFeIntLoteDistDFeIntDocZip()
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:=NFeNamespace)>
    Public Class retDistDFeIntLoteDistDFeIntDocZip
        <XmlAttribute()> Property NSU As String
        ''' <summary>
        ''' schema tells which layout, such as resNFe or resEvento, the decompressed document
        ''' follows.
        ''' </summary>
        <XmlAttribute()> Property schema As String
        ''' <summary>
        ''' XmlText with base64Binary decodes the element's text into Value; the bytes still have to
        ''' be decompressed before they can be parsed.
        ''' </summary>
        <XmlText(DataType:="base64Binary")> Property Value As Byte()
    End Class
End Namespace
