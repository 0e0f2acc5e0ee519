' XmlSerializer classes for the SEFAZ answers that the program reads back: batch receipt, receipt
' query, status query, number inutilization and event registration. TRetEnviCTe yields the receipt
' nRec, and the query answered by TRetConsReciCTe returns one protCTe per CT-e of that batch.
' TRetConsSitCTe carries a single protCTe for one key. Every class sits in the NS_CTE namespace,
' and status fields stay strings, so codes are compared as text.
Imports System.Xml.Serialization

Namespace XML

    ''' <summary>
    ''' Answer of CteRecepcao to an enviCTe batch: cStat 103 (batch received) brings infRec with the
    ''' receipt nRec to query.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE), XmlRoot("retEnviCte", [Namespace]:=NS_CTE, IsNullable:=False)>
    Public Class TRetEnviCTe
        Public Property tpAmb As TAmb
        Public Property cUF As String
        Public Property verAplic As String
        ''' <summary>
        ''' cStat is text, so checks compare strings such as "103" rather than numbers.
        ''' </summary>
        Public Property cStat As String
        Public Property xMotivo As String
        ''' <summary>
        ''' Nothing when the answer carries no infRec element.
        ''' </summary>
        Public Property infRec As TRetEnviCTeInfRec
        <XmlAttribute()> Public Property versao As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TRetEnviCTeInfRec
        ''' <summary>
        ''' nRec is the value sent back in the receipt query to fetch the protocols of the batch.
        ''' </summary>
        Public Property nRec As String
        Public Property dhRecbto As String
        Public Property tMed As String
    End Class

    ''' <summary>
    ''' Authorization protocol of one CT-e; kept whole because cteProc stores it beside the CT-e.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Class TProtCTe
        Public Property infProt As TProtCTeInfProt
        <XmlAttribute()> Public Property versao As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TProtCTeInfProt
        Public Property tpAmb As TAmb
        Public Property verAplic As String
        Public Property chCTe As String
        Public Property dhRecbto As String
        Public Property nProt As String
        ''' <summary>
        ''' Byte() maps to base64Binary, so the base64 text of digVal is decoded to raw bytes on
        ''' reading and encoded again on writing.
        ''' </summary>
        Public Property digVal As Byte()
        Public Property cStat As String
        Public Property xMotivo As String
        ''' <summary>
        ''' DataType ID types the attribute as xs:ID, read and written as plain text.
        ''' </summary>
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

    <Serializable, XmlType(Namespace:=NS_CTE), XmlRoot("retConsReciCTe", [Namespace]:=NS_CTE, IsNullable:=False)>
    Public Class TRetConsReciCTe
        Public Property tpAmb As TAmb
        Public Property verAplic As String
        Public Property nRec As String
        Public Property cStat As String
        Public Property xMotivo As String
        Public Property cUF As String
        ''' <summary>
        ''' With no wrapper element, each protCTe directly under retConsReciCTe becomes one array
        ''' entry, and the array is Nothing when there are none.
        ''' </summary>
        <XmlElement("protCTe")> Public Property protCTe As TProtCTe()
        <XmlAttribute()> Public Property versao As String
    End Class

    <Serializable, XmlType(Namespace:=NS_CTE), XmlRoot("retConsSitCTe", [Namespace]:=NS_CTE, IsNullable:=False)>
    Public Class TRetConsSitCTe
        Public Property tpAmb As TAmb
        Public Property verAplic As String
        Public Property cStat As String
        Public Property xMotivo As String
        Public Property cUF As String
        ''' <summary>
        ''' A single protCTe here, unlike the array of the receipt query, since a status query
        ''' concerns one key.
        ''' </summary>
        Public Property protCTe As TProtCTe
        <XmlAttribute()> Public Property versao As String
    End Class

    <Serializable, XmlType(Namespace:=NS_CTE), XmlRoot("retInutCTe", [Namespace]:=NS_CTE, IsNullable:=False)>
    Public Class TRetInutCTe
        Public Property infInut As TRetInutCTeInfInut
        <XmlAttribute()> Public Property versao As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TRetInutCTeInfInut
        Public Property tpAmb As TAmb
        Public Property verAplic As String
        Public Property cStat As String
        Public Property xMotivo As String
        Public Property cUF As String
        Public Property ano As String
        Public Property CNPJ As String
        Public Property [mod] As String
        Public Property serie As String
        Public Property nCTIni As String
        Public Property nCTFin As String
        Public Property dhRecbto As String
        Public Property nProt As String
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

    ''' <summary>
    ''' Answer to an event (cancellation, correction letter); cStat 135 registers it. Kept whole
    ''' because TProcEvento stores it beside the event.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE), XmlRoot("retEventoCTe", [Namespace]:=NS_CTE, IsNullable:=False)>
    Public Class TRetEvento
        Public Property infEvento As TRetEventoInfEvento
        <XmlAttribute()> Public Property versao As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TRetEventoInfEvento
        Public Property tpAmb As TAmb
        Public Property verAplic As String
        Public Property cOrgao As String
        ''' <summary>
        ''' The only status of an event answer is this one inside infEvento, because TRetEvento
        ''' itself carries just the version.
        ''' </summary>
        Public Property cStat As String
        Public Property xMotivo As String
        Public Property chCTe As String
        Public Property tpEvento As String
        Public Property xEvento As String
        Public Property nSeqEvento As String
        Public Property dhRegEvento As String
        Public Property nProt As String
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

End Namespace
