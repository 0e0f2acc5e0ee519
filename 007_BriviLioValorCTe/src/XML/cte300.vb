' Holds the fixed code lists of the CT-e XML types as enums. Through XmlEnumAttribute, each member
' carries the exact text that XmlSerializer emits and accepts in the portalfiscal cte namespace. A
' member's integer only reflects its declaration position and is never written; the XML text is.
' Types declared without AnonymousType can be referenced by their schema type name from any class,
' while anonymous ones belong to a single element. Text that matches no member fails
' deserialization, and an unset field holds 0 and so writes the first member's text.
Imports System.Xml.Serialization

Namespace XML

    ''' <summary>
    ''' The codes keep their leading zero: Item01 = 0 writes "01". A document carrying "1" instead
    ''' would match no member and fail to load.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum TModTranspOS As Integer
        <System.Xml.Serialization.XmlEnumAttribute("01")>
        Item01 = 0
        <System.Xml.Serialization.XmlEnumAttribute("02")>
        Item02 = 1
        <System.Xml.Serialization.XmlEnumAttribute("03")>
        Item03 = 2
        <System.Xml.Serialization.XmlEnumAttribute("04")>
        Item04 = 3
    End Enum

    ''' <summary>
    ''' Only "0" and "3" are valid, and Item3 has the integer 1. Casting the number 3 to this enum
    ''' gives a value with no XML text, which XmlSerializer refuses to write.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum TProcEmi As Integer
        <System.Xml.Serialization.XmlEnumAttribute("0")>
        Item0 = 0
        <System.Xml.Serialization.XmlEnumAttribute("3")>
        Item3 = 1
    End Enum

    ''' <summary>
    ''' The texts are dotted version strings. Item104 = 0 writes "1.04" and Item300 = 2 writes
    ''' "3.00", so the integer is a position, not a version number.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum TRetConsSitCTeProcEventoCTeVersao As Integer
        <System.Xml.Serialization.XmlEnumAttribute("1.04")>
        Item104 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2.00")>
        Item200 = 1
        <System.Xml.Serialization.XmlEnumAttribute("3.00")>
        Item300 = 2
    End Enum

    ''' <summary>
    ''' Adding "1.03" first shifts every integer by one compared with the previous enum: Item104 is
    ''' 1 here but 0 there. Convert between the two by member name, never by integer.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum TRetConsSitCTeProtCTeVersao As Integer
        <System.Xml.Serialization.XmlEnumAttribute("1.03")>
        Item103 = 0
        <System.Xml.Serialization.XmlEnumAttribute("1.04")>
        Item104 = 1
        <System.Xml.Serialization.XmlEnumAttribute("2.00")>
        Item200 = 2
        <System.Xml.Serialization.XmlEnumAttribute("3.00")>
        Item300 = 3
    End Enum

    ''' <summary>
    ''' Four codes, "1" to "4", each stored one below its text, for example Item4 = 3.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum TtipoUnidCarga As Integer
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 1
        <System.Xml.Serialization.XmlEnumAttribute("3")>
        Item3 = 2
        <System.Xml.Serialization.XmlEnumAttribute("4")>
        Item4 = 3
    End Enum

    ''' <summary>
    ''' Seven codes, "1" to "7", with the same offset of one, for example Item7 = 6 writes "7".
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum TtipoUnidTransp As Integer
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 1
        <System.Xml.Serialization.XmlEnumAttribute("3")>
        Item3 = 2
        <System.Xml.Serialization.XmlEnumAttribute("4")>
        Item4 = 3
        <System.Xml.Serialization.XmlEnumAttribute("5")>
        Item5 = 4
        <System.Xml.Serialization.XmlEnumAttribute("6")>
        Item6 = 5
        <System.Xml.Serialization.XmlEnumAttribute("7")>
        Item7 = 6
    End Enum

    ''' <summary>
    ''' Sixteen members: "01" to "15" map to the consecutive integers 0 to 14, each one below its
    ''' code.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum aereoNatCargaCInfManu As Integer
        <System.Xml.Serialization.XmlEnumAttribute("01")>
        Item01 = 0
        <System.Xml.Serialization.XmlEnumAttribute("02")>
        Item02 = 1
        <System.Xml.Serialization.XmlEnumAttribute("03")>
        Item03 = 2
        <System.Xml.Serialization.XmlEnumAttribute("04")>
        Item04 = 3
        <System.Xml.Serialization.XmlEnumAttribute("05")>
        Item05 = 4
        <System.Xml.Serialization.XmlEnumAttribute("06")>
        Item06 = 5
        <System.Xml.Serialization.XmlEnumAttribute("07")>
        Item07 = 6
        <System.Xml.Serialization.XmlEnumAttribute("08")>
        Item08 = 7
        <System.Xml.Serialization.XmlEnumAttribute("09")>
        Item09 = 8
        <System.Xml.Serialization.XmlEnumAttribute("10")>
        Item10 = 9
        <System.Xml.Serialization.XmlEnumAttribute("11")>
        Item11 = 10
        <System.Xml.Serialization.XmlEnumAttribute("12")>
        Item12 = 11
        <System.Xml.Serialization.XmlEnumAttribute("13")>
        Item13 = 12
        <System.Xml.Serialization.XmlEnumAttribute("14")>
        Item14 = 13
        <System.Xml.Serialization.XmlEnumAttribute("15")>
        Item15 = 14
        ''' <summary>
        ''' The code jumps to "99" while the integer only advances to 15, so the integer stops
        ''' tracking the code at this member.
        ''' </summary>
        <System.Xml.Serialization.XmlEnumAttribute("99")>
        Item99 = 15
    End Enum

    ''' <summary>
    ''' Five codes, "1" to "5", each stored one below its text.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum aereoPeriInfTotAPUniAP As Integer
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 1
        <System.Xml.Serialization.XmlEnumAttribute("3")>
        Item3 = 2
        <System.Xml.Serialization.XmlEnumAttribute("4")>
        Item4 = 3
        <System.Xml.Serialization.XmlEnumAttribute("5")>
        Item5 = 4
    End Enum

    ''' <summary>
    ''' The integers equal the codes 0 and 1, so a numeric cast gives the matching XML text.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum aquavTpNav As Integer
        <System.Xml.Serialization.XmlEnumAttribute("0")>
        Item0 = 0
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 1
    End Enum

    ''' <summary>
    ''' The event description text is accepted with or without accents on read. A field left at 0
    ''' writes the accented "Carta de Correção".
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum evCCeCTeDescEvento As Integer
        <System.Xml.Serialization.XmlEnumAttribute("Carta de Correção")>
        CartadeCorreção = 0
        <System.Xml.Serialization.XmlEnumAttribute("Carta de Correcao")>
        CartadeCorrecao = 1
    End Enum

    ''' <summary>
    ''' The integers 0 to 4 equal their XML codes, so a cast from the code number lands on the right
    ''' member.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum evEPECCTeToma4Toma As Integer
        <System.Xml.Serialization.XmlEnumAttribute("0")>
        Item0 = 0
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 1
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 2
        <System.Xml.Serialization.XmlEnumAttribute("3")>
        Item3 = 3
        <System.Xml.Serialization.XmlEnumAttribute("4")>
        Item4 = 4
    End Enum

    ''' <summary>
    ''' As with the correction letter, both spellings load. The default 0 writes the accented form.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum evPrestDesacordoDescEvento As Integer
        <System.Xml.Serialization.XmlEnumAttribute("Prestação do Serviço em Desacordo")>
        PrestaçãodoServiçoemDesacordo = 0
        <System.Xml.Serialization.XmlEnumAttribute("Prestacao do Servico em Desacordo")>
        PrestacaodoServicoemDesacordo = 1
    End Enum

    ''' <summary>
    ''' The codes "0" to "3" equal their integers.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum ferrovTpTraf As Integer
        <System.Xml.Serialization.XmlEnumAttribute("0")>
        Item0 = 0
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 1
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 2
        <System.Xml.Serialization.XmlEnumAttribute("3")>
        Item3 = 3
    End Enum

    ''' <summary>
    ''' Two codes starting at "1", so Item1 = 0 and Item2 = 1.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum ferrovTrafMutFerrEmi As Integer
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 1
    End Enum

    ''' <summary>
    ''' The same 1-based pair with a zero-based integer as the enum above.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum ferrovTrafMutRespFat As Integer
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 0
        <System.Xml.Serialization.XmlEnumAttribute("2")>
        Item2 = 1
    End Enum

    ''' <summary>
    ''' "0" and "1" equal their integers.
    ''' </summary>
    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.portalfiscal.inf.br/cte")>
    Public Enum multimodalIndNegociavel As Integer
        <System.Xml.Serialization.XmlEnumAttribute("0")>
        Item0 = 0
        <System.Xml.Serialization.XmlEnumAttribute("1")>
        Item1 = 1
    End Enum

End Namespace
