' Maps two enums to the exact text that XmlSerializer writes and reads in the portalfiscal cte
' namespace, instead of their member names or integers. On read, text that matches no listed value
' makes deserialization fail.
Imports System.Xml.Serialization

Namespace XML

    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum evGTVDescEvento As Integer
        ''' <summary>
        ''' Both the accented and unaccented spellings are listed so that either one is accepted on
        ''' read. A field left at 0 writes the accented one.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("Informações da GTV")>
        InformaçõesdaGTV = 0
        <System.Xml.Serialization.XmlEnumAttribute("Informacoes da GTV")>
        InformacoesdaGTV = 1
    End Enum

    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum evGTVInfGTVInfEspecieTpEspecie As Integer
        ''' <summary>
        ''' Each integer is one below its XML text: Item1 = 0 is written as "1".
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 1
        <System.Xml.Serialization.XmlEnumAttribute("3")>
        Item3 = 2
        <System.Xml.Serialization.XmlEnumAttribute("4")>
        Item4 = 3
    End Enum

End Namespace
