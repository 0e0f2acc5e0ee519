' Collects the code lists and shared building blocks of the CT-e layout for XmlSerializer: enums
' whose XmlEnum text, not their integer value, is what appears in the XML, two address shapes, and
' an ICMS holder whose element name follows the runtime type of its content. Every type here is
' bound to the namespace constant in Esquema, which the event and void types use as well.
Imports System.Xml.Serialization

Namespace XML

    ''' <summary>
    ''' Namespace of the CT-e 3.00 layout.
    ''' </summary>
    Friend Module Esquema
        ''' <summary>
        ''' Const is required for use inside attribute arguments, and Friend keeps it within this
        ''' assembly.
        ''' </summary>
        Friend Const NS_CTE As String = "http://www.portalfiscal.inf.br/cte"
    End Module

    ''' <summary>
    ''' Environment code: Item1 (value 0) writes "1" production, Item2 (value 1) writes "2"
    ''' homologation.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Enum TAmb As Integer
        ''' <summary>
        ''' An unset TAmb is 0, i.e. Item1, so it serializes as production unless it is assigned.
        ''' </summary>
        <XmlEnum("1")> Item1 = 0
        <XmlEnum("2")> Item2 = 1
    End Enum

    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Enum TModCT As Integer
        ''' <summary>
        ''' The single member is at 0, so a TModCT property defaults to Item57 and writes "57".
        ''' </summary>
        <XmlEnum("57")> Item57 = 0
    End Enum

    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Enum TModCT_Carga_OS As Integer
        <XmlEnum("57")> Item57 = 0
        <XmlEnum("67")> Item67 = 1
    End Enum

    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Enum TFinCTe As Integer
        ''' <summary>
        ''' Here the XML text matches the integer: Substituto is 3 and writes "3".
        ''' </summary>
        <XmlEnum("0")> Normal = 0
        <XmlEnum("1")> Complemento = 1
        <XmlEnum("2")> Anulacao = 2
        <XmlEnum("3")> Substituto = 3
    End Enum

    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Enum TModTransp As Integer
        ''' <summary>
        ''' The text is the integer plus one, with a leading zero: Aereo is 1 but writes "02".
        ''' </summary>
        <XmlEnum("01")> Rodoviario = 0
        <XmlEnum("02")> Aereo = 1
        <XmlEnum("03")> Aquaviario = 2
        <XmlEnum("04")> Ferroviario = 3
        <XmlEnum("05")> Dutoviario = 4
        <XmlEnum("06")> Multimodal = 5
    End Enum

    ''' <summary>
    ''' Issuer address (enderEmit).
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Class TEndeEmi
        ''' <summary>
        ''' A property left Nothing is omitted from the output, so unused parts can stay unset.
        ''' </summary>
        Public Property xLgr As String
        Public Property nro As String
        Public Property xCpl As String
        Public Property xBairro As String
        Public Property cMun As String
        Public Property xMun As String
        Public Property CEP As String
        Public Property UF As String
        Public Property fone As String
    End Class

    ''' <summary>
    ''' Address of the sender, shipper, receiver and addressee.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Class TEndereco
        ''' <summary>
        ''' Same fields as TEndeEmi without fone, kept as its own type so each keeps its own XML
        ''' type name.
        ''' </summary>
        Public Property xLgr As String
        Public Property nro As String
        Public Property xCpl As String
        Public Property xBairro As String
        Public Property cMun As String
        Public Property xMun As String
        Public Property CEP As String
        Public Property UF As String
    End Class

    ''' <summary>
    ''' ICMS of the service: one of the groups ICMS00, ICMS45 or ICMSSN, chosen by the type of Item.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE)>
    Public Class TImp
        ''' <summary>
        ''' For example, assigning a TImpICMS45 writes an ICMS45 element; an object of any other
        ''' type makes serialization throw, and Nothing writes no group.
        ''' </summary>
        <XmlElement("ICMS00", GetType(TImpICMS00)),
         XmlElement("ICMS45", GetType(TImpICMS45)),
         XmlElement("ICMSSN", GetType(TImpICMSSN))>
        Public Property Item As Object
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TImpICMS00
        Public Property CST As TImpICMS00CST
        Public Property vBC As String
        Public Property pICMS As String
        Public Property vICMS As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TImpICMS45
        Public Property CST As TImpICMS45CST
    End Class

    ''' <summary>
    ''' Simples Nacional: CST is always "90" (its only value), indSN "1".
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TImpICMSSN
        Public Property CST As TImpICMSSNCST
        Public Property indSN As TImpICMSSNIndSN
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TImpICMS00CST As Integer
        <XmlEnum("00")> Item00 = 0
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TImpICMS45CST As Integer
        ''' <summary>
        ''' The names carry the code, not the integer: Item51 is 2 but writes "51".
        ''' </summary>
        <XmlEnum("40")> Item40 = 0
        <XmlEnum("41")> Item41 = 1
        <XmlEnum("51")> Item51 = 2
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TImpICMSSNCST As Integer
        <XmlEnum("90")> Item90 = 0
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TImpICMSSNIndSN As Integer
        <XmlEnum("1")> Item1 = 0
    End Enum

End Namespace
