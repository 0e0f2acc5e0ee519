' Pairs each enum member with the digit that XmlSerializer writes and accepts for it in the cte
' namespace. Only the listed digits can be read back.
Imports System.Xml.Serialization

Namespace XML

    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum rodoOSInfFretamentoTpFretamento As Integer
        ''' <summary>
        ''' Item1 is 0 in memory but "1" in XML, so stored integers must not be compared with the
        ''' XML codes.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 1
    End Enum

    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum rodoOSVeicPropTpProp As Integer
        ''' <summary>
        ''' Here the integers equal the digits, unlike the tpFretamento codes above.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("0")>
        Item0 = 0
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 1
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 2
    End Enum

End Namespace
