' Serializable classes map one NF-e item, with its product data, fuel detail and tax groups, onto
' XML through XmlSerializer, and every type is placed in the NFeNamespace namespace. A caller
' builds a TNFeInfNFeDet and fills prod and imposto. The serializer then walks that graph and
' writes each property as a child element in declaration order. Slots typed Object get their
' element name from the runtime type of the value they hold, and enums carry XmlEnum text so the
' written code is fixed. Amounts and quantities are plain strings written verbatim, so their
' number format is set by whoever fills them, and a null string produces no element.
Imports System.Xml.Serialization

Namespace XML


    ''' <summary>
    ''' One item (det) of the NF-e 4.00 layout with the product, fuel and tax groups AddicionaItens fills.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDet
        ''' <summary>
        ''' prod is written before imposto because that is the order they are declared in; a group
        ''' left Nothing is simply left out of det.
        ''' </summary>
        Property prod As TNFeInfNFeDetProd
        Property imposto As TNFeInfNFeDetImposto
        ''' <summary>
        ''' XmlAttribute makes nItem an attribute of det rather than a child element, and the string
        ''' is written as given, so numbering the items falls to the caller.
        ''' </summary>
        <XmlAttribute()> Property nItem As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetProd
        ''' <summary>
        ''' Every field of prod is a String, so values must already be formatted text; e.g. qCom set
        ''' to "2.0000" is written as &lt;qCom&gt;2.0000&lt;/qCom&gt;, and a field left Nothing is
        ''' skipped.
        ''' </summary>
        Property cProd As String
        Property cEAN As String
        Property xProd As String
        Property NCM As String
        Property CEST As String
        Property indEscala As String
        Property CFOP As String
        Property uCom As String
        Property qCom As String
        Property vUnCom As String
        Property vProd As String
        Property cEANTrib As String
        Property uTrib As String
        Property qTrib As String
        Property vUnTrib As String
        Property vFrete As String
        Property vSeg As String
        Property vDesc As String
        Property vOutro As String
        ''' <summary>
        ''' indTot is a value-type enum, so it is always written; an instance where it was never
        ''' assigned writes "0", because Item0 is the zero value.
        ''' </summary>
        Property indTot As TNFeInfNFeDetProdIndTot
        Property xPed As String
        ''' <summary>
        ''' Each entry of Items must be a TNFeInfNFeDetProdComb, which is written as a comb element;
        ''' any other runtime type has no mapped element name and makes serialization throw.
        ''' </summary>
        <XmlElement("comb", GetType(TNFeInfNFeDetProdComb))> Property Items As Object()
    End Class

    ''' <summary>
    ''' Members are written as their XmlEnum text ("0", "1"), not as their member names.
    ''' </summary>
    Public Enum TNFeInfNFeDetProdIndTot
        <XmlEnum("0")> Item0 = 0
        <XmlEnum("1")> Item1 = 1
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetProdComb
        Property cProdANP As String
        Property descANP As String
        Property UFCons As String
        Property CIDE As TNFeInfNFeDetProdCombCIDE
        Property encerrante As TNFeInfNFeDetProdCombencerrante
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetProdCombCIDE
        Property qBCProd As String
        Property vAliqProd As String
        Property vCIDE As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetProdCombencerrante
        Property nBico As String
        Property nBomba As String
        Property nTanque As String
        Property vEncIni As String
        Property vEncFin As String
    End Class

    ''' <summary>
    ''' Taxes of one item. Items holds the ICMS group and, for model 55, the IPI group; empty slots are skipped.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImposto
        ''' <summary>
        ''' The runtime type of each entry chooses the element name, ICMS or IPI, and the array
        ''' order is the output order, so the entry placed first in the array appears first.
        ''' </summary>
        <XmlElement("ICMS", GetType(TNFeInfNFeDetImpostoICMS)), XmlElement("IPI", GetType(TIpi))> Property Items As Object()
        ''' <summary>
        ''' PIS and COFINS are wrappers whose single Item holds the concrete group; like ICMSUFDest,
        ''' a wrapper left Nothing writes no element.
        ''' </summary>
        Property PIS As TNFeInfNFeDetImpostoPIS
        Property COFINS As TNFeInfNFeDetImpostoCOFINS
        Property ICMSUFDest As TNFeInfNFeDetImpostoICMSUFDest
    End Class

    ''' <summary>
    ''' ICMS group; the type of Item picks the element (ICMS00 ... ICMSST).
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMS
        ''' <summary>
        ''' The serializer matches the runtime type of Item against this list; e.g. a
        ''' TNFeInfNFeDetImpostoICMSICMS20 instance is written as &lt;ICMS20&gt;. An instance of a
        ''' type not listed here makes serialization throw, and Nothing writes no inner group.
        ''' </summary>
        <XmlElement("ICMS00", GetType(TNFeInfNFeDetImpostoICMSICMS00)),
         XmlElement("ICMS10", GetType(TNFeInfNFeDetImpostoICMSICMS10)),
         XmlElement("ICMS20", GetType(TNFeInfNFeDetImpostoICMSICMS20)),
         XmlElement("ICMS30", GetType(TNFeInfNFeDetImpostoICMSICMS30)),
         XmlElement("ICMS40", GetType(TNFeInfNFeDetImpostoICMSICMS40)),
         XmlElement("ICMS51", GetType(TNFeInfNFeDetImpostoICMSICMS51)),
         XmlElement("ICMS60", GetType(TNFeInfNFeDetImpostoICMSICMS60)),
         XmlElement("ICMS70", GetType(TNFeInfNFeDetImpostoICMSICMS70)),
         XmlElement("ICMS90", GetType(TNFeInfNFeDetImpostoICMSICMS90)),
         XmlElement("ICMSSN101", GetType(TNFeInfNFeDetImpostoICMSICMSSN101)),
         XmlElement("ICMSSN102", GetType(TNFeInfNFeDetImpostoICMSICMSSN102)),
         XmlElement("ICMSSN202", GetType(TNFeInfNFeDetImpostoICMSICMSSN202)),
         XmlElement("ICMSSN500", GetType(TNFeInfNFeDetImpostoICMSICMSSN500)),
         XmlElement("ICMSSN900", GetType(TNFeInfNFeDetImpostoICMSICMSSN900)),
         XmlElement("ICMSST", GetType(TNFeInfNFeDetImpostoICMSICMSST))>
        Property Item As Object
    End Class

    ''' <summary>
    ''' Nine members map to the texts "0" through "8"; since Item0 is the zero value, an orig that
    ''' was never assigned is written as "0".
    ''' </summary>
    Public Enum Torig
        <XmlEnum("0")> Item0 = 0
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
        <XmlEnum("3")> Item3 = 3
        <XmlEnum("4")> Item4 = 4
        <XmlEnum("5")> Item5 = 5
        <XmlEnum("6")> Item6 = 6
        <XmlEnum("7")> Item7 = 7
        <XmlEnum("8")> Item8 = 8
    End Enum

    ''' <summary>
    ''' CST has only Item00, whose value is 0, so it is right even when left unset. modBC has only
    ''' Item3, so it must be assigned: its default 0 matches no member, and XmlSerializer throws
    ''' when it writes the value.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS00
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS00CST
        Property modBC As TNFeInfNFeDetImpostoICMSICMS00ModBC
        Property vBC As String
        Property pICMS As String
        Property vICMS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMS00CST
        <XmlEnum("00")> Item00 = 0
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS00ModBC
        <XmlEnum("3")> Item3 = 3
    End Enum

    ''' <summary>
    ''' CST (only 10) and modBC (only 3, named Valor) have no zero member and must be set before
    ''' serializing, whereas modBCST's single member PrecoTabelado is 0 and is valid by default.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS10
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS10CST
        Property modBC As TNFeInfNFeDetImpostoICMSICMS10ModBC
        Property vBC As String
        Property pICMS As String
        Property vICMS As String
        Property modBCST As TNFeInfNFeDetImpostoICMSICMS10ModBCST
        Property vBCST As String
        Property pICMSST As String
        Property vICMSST As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMS10CST
        <XmlEnum("10")> Item10 = 10
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS10ModBC
        <XmlEnum("3")> Valor = 3
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS10ModBCST
        <XmlEnum("0")> PrecoTabelado = 0
    End Enum

    ''' <summary>
    ''' pRedBC is declared before vBC here, while ICMS90 declares vBC first; properties are written
    ''' in declaration order, so swapping them changes the element order in the output.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS20
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS20CST
        Property modBC As TNFeInfNFeDetImpostoICMSICMS20ModBC
        Property pRedBC As String
        Property vBC As String
        Property pICMS As String
        Property vICMS As String
        Property vICMSDeson As String
    End Class

    ''' <summary>
    ''' The numeric value mirrors the code, e.g. Item20 = 20, but the XmlEnum text "20" is what
    ''' appears in the XML.
    ''' </summary>
    Public Enum TNFeInfNFeDetImpostoICMSICMS20CST
        <XmlEnum("20")> Item20 = 20
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS20ModBC
        <XmlEnum("3")> Item3 = 3
    End Enum

    ''' <summary>
    ''' This group has no modBC or vBC, only the substitution fields; modBCST defaults to
    ''' PrecoTabelado (0), while CST still has to be set to Item30.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS30
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS30CST
        Property modBCST As TNFeInfNFeDetImpostoICMSICMS30ModBCST
        Property vBCST As String
        Property pICMSST As String
        Property vICMSST As String
        Property vICMSDeson As String
        Property motDesICMS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMS30CST
        <XmlEnum("30")> Item30 = 30
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS30ModBCST
        <XmlEnum("0")> PrecoTabelado = 0
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS40
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS40CST
        Property vICMSDeson As String
        Property motDesICMS As String
    End Class

    ''' <summary>
    ''' Three codes share the ICMS40 element, and CST decides which one is written; none of them is
    ''' zero, so one must be chosen explicitly.
    ''' </summary>
    Public Enum TNFeInfNFeDetImpostoICMSICMS40CST
        <XmlEnum("40")> Item40 = 40
        <XmlEnum("41")> Item41 = 41
        <XmlEnum("50")> Item50 = 50
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS51
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS51CST
        Property modBC As TNFeInfNFeDetImpostoICMSICMS51ModBC
        Property pRedBC As String
        Property vBC As String
        Property pICMS As String
        Property vICMS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMS51CST
        <XmlEnum("51")> Item51 = 51
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS51ModBC
        <XmlEnum("3")> Item3 = 3
    End Enum

    ''' <summary>
    ''' Apart from orig and CST, every field is an optional String, so only the fields that are set
    ''' appear inside ICMS60; CST must be Item60, because 0 is not a member.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS60
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS60CST
        Property vBCSTRet As String
        Property pST As String
        Property vICMSSubstituto As String
        Property vICMSSTRet As String
        Property vBCFCPSTRet As String
        Property pFCPSTRet As String
        Property vFCPSTRet As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMS60CST
        <XmlEnum("60")> Item60 = 60
    End Enum

    ''' <summary>
    ''' modBC (only 3) and modBCST (only 4) each have a single nonzero member, so both must be
    ''' assigned along with CST; all three enum properties are always written.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS70
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS70CST
        Property modBC As TNFeInfNFeDetImpostoICMSICMS70ModBC
        Property pRedBC As String
        Property vBC As String
        Property pICMS As String
        Property vICMS As String
        Property modBCST As TNFeInfNFeDetImpostoICMSICMS70ModBCST
        Property pMVAST As String
        Property pRedBCST As String
        Property vBCST As String
        Property pICMSST As String
        Property vICMSST As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMS70CST
        <XmlEnum("70")> Item70 = 70
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS70ModBC
        <XmlEnum("3")> Item3 = 3
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS70ModBCST
        <XmlEnum("4")> Item4 = 4
    End Enum

    ''' <summary>
    ''' modBCST here allows only 5, while the ICMS10 and ICMS30 groups allow only 0 and ICMS70 only
    ''' 4; each group has its own enum type, so a value of one group's enum cannot be assigned to
    ''' another.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMS90
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMS90CST
        Property modBC As TNFeInfNFeDetImpostoICMSICMS90ModBC
        Property vBC As String
        Property pRedBC As String
        Property pICMS As String
        Property vICMS As String
        Property modBCST As TNFeInfNFeDetImpostoICMSICMS90ModBCST
        Property pMVAST As String
        Property pRedBCST As String
        Property vBCST As String
        Property pICMSST As String
        Property vICMSST As String
        Property vICMSDeson As String
        Property motDesICMS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMS90CST
        <XmlEnum("90")> Item90 = 90
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS90ModBC
        <XmlEnum("3")> Item3 = 3
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMS90ModBCST
        <XmlEnum("5")> Item5 = 5
    End Enum

    ''' <summary>
    ''' In the SN groups CSOSN takes the place of CST; here it is an enum with the single member
    ''' 101, and it must be assigned because 0 is not valid.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMSSN101
        Property orig As Torig
        Property CSOSN As TNFeInfNFeDetImpostoICMSICMSSN101CSOSN
        Property pCredSN As String
        Property vCredICMSSN As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMSSN101CSOSN
        <XmlEnum("101")> Item101 = 101
    End Enum

    ''' <summary>
    ''' CSOSN is a String here rather than an enum, so whatever text is assigned is written
    ''' unchecked, and Nothing leaves the element out.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMSSN102
        Property orig As Torig
        Property CSOSN As String
    End Class

    ''' <summary>
    ''' modBCST's only member is 0, so it is valid by default; CSOSN still needs Item202.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMSSN202
        Property orig As Torig
        Property CSOSN As TNFeInfNFeDetImpostoICMSICMSSN202CSOSN
        Property modBCST As TNFeInfNFeDetImpostoICMSICMSSN202ModBCST
        Property vBCST As String
        Property pICMSST As String
        Property vICMSST As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMSSN202CSOSN
        <XmlEnum("202")> Item202 = 202
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMSSN202ModBCST
        <XmlEnum("0")> Item0 = 0
    End Enum

    ''' <summary>
    ''' CSOSN accepts only Item500, and the four retained-value strings are optional.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMSSN500
        Property orig As Torig
        Property CSOSN As TNFeInfNFeDetImpostoICMSICMSSN500CSOSN
        Property vBCSTRet As String
        Property pST As String
        Property vICMSSubstituto As String
        Property vICMSSTRet As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMSSN500CSOSN
        <XmlEnum("500")> Item500 = 500
    End Enum

    ''' <summary>
    ''' modBC allows only 3 and modBCST only 5; these two and CSOSN (900) must all be set, since
    ''' each enum property is always written.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMSSN900
        Property orig As Torig
        Property CSOSN As TNFeInfNFeDetImpostoICMSICMSSN900CSOSN
        Property modBC As TNFeInfNFeDetImpostoICMSICMSSN900ModBC
        Property vBC As String
        Property pICMS As String
        Property vICMS As String
        Property modBCST As TNFeInfNFeDetImpostoICMSICMSSN900ModBCST
        Property pMVAST As String
        Property pRedBCST As String
        Property vBCST As String
        Property pICMSST As String
        Property vICMSST As String
    End Class

    Public Enum TNFeInfNFeDetImpostoICMSICMSSN900CSOSN
        <XmlEnum("900")> Item900 = 900
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMSSN900ModBC
        <XmlEnum("3")> Item3 = 3
    End Enum

    Public Enum TNFeInfNFeDetImpostoICMSICMSSN900ModBCST
        <XmlEnum("5")> Item5 = 5
    End Enum

    ''' <summary>
    ''' Its CST also writes "60", the same text as ICMS60. The element name ICMSST, chosen through
    ''' the runtime type in the ICMS wrapper, is what tells the two apart, and this group adds
    ''' vBCSTDest and vICMSSTDest.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSICMSST
        Property orig As Torig
        Property CST As TNFeInfNFeDetImpostoICMSICMSSTCST
        Property vBCSTRet As String
        Property pST As String
        Property vICMSSubstituto As String
        Property vICMSSTRet As String
        Property vBCFCPSTRet As String
        Property pFCPSTRet As String
        Property vFCPSTRet As String
        Property vBCSTDest As String
        Property vICMSSTDest As String
    End Class

    ''' <summary>
    ''' Item60 has value 60, so the default 0 is invalid and CST must be assigned.
    ''' </summary>
    Public Enum TNFeInfNFeDetImpostoICMSICMSSTCST
        <XmlEnum("60")> Item60 = 60
    End Enum

    ''' <summary>
    ''' Every field is a String, so the group can be partly filled; when set on imposto, it is
    ''' written after COFINS.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoICMSUFDest
        Property vBCUFDest As String
        Property pFCPUFDest As String
        Property pICMSUFDest As String
        Property pICMSInter As String
        Property pICMSInterPart As String
        Property vFCPUFDest As String
        Property vICMSUFDest As String
        Property vICMSUFRemet As String
    End Class

    ''' <summary>
    ''' The header strings come before the choice Item: a TIpiIPITrib is written as IPITrib, a
    ''' TIpiIPINT as IPINT, and Nothing writes neither.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TIpi
        Property clEnq As String
        Property CNPJProd As String
        Property cSelo As String
        Property qSelo As String
        Property cEnq As String
        <XmlElement("IPITrib", GetType(TIpiIPITrib)), XmlElement("IPINT", GetType(TIpiIPINT))> Property Item As Object
    End Class

    ''' <summary>
    ''' Taxed IPI: Items holds vBC and pIPI, or qUnid and vUnid, named by the parallel ItemsElementName.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TIpiIPITrib
        Property CST As String
        ''' <summary>
        ''' Each Items entry is written under the name at the same index of ItemsElementName, in
        ''' array order; e.g. Items {"100.00", "5.00"} with ItemsElementName {vBC, pIPI} writes
        ''' &lt;vBC&gt;100.00&lt;/vBC&gt;&lt;pIPI&gt;5.00&lt;/pIPI&gt; before vIPI. The two arrays
        ''' must be the same length, or the serializer throws.
        ''' </summary>
        <XmlElement("pIPI", GetType(String)), XmlElement("qUnid", GetType(String)), XmlElement("vBC", GetType(String)), XmlElement("vUnid", GetType(String)), XmlChoiceIdentifier("ItemsElementName")> Property Items As String()
        ''' <summary>
        ''' XmlIgnore keeps the selector array out of the XML; it only tells the serializer which
        ''' element name to use for each entry of Items.
        ''' </summary>
        <XmlIgnore()> Property ItemsElementName As ItemsChoiceType()
        Property vIPI As String
    End Class

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType
        pIPI
        qUnid
        vBC
        vUnid
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TIpiIPINT
        ''' <summary>
        ''' CST is free text here, written unchecked when set and left out when Nothing.
        ''' </summary>
        Property CST As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoPIS
        ''' <summary>
        ''' Exactly one group is written per item, and the runtime type of Item chooses among
        ''' PISAliq, PISNT, PISOutr and PISQtde.
        ''' </summary>
        <XmlElement("PISAliq", GetType(TNFeInfNFeDetImpostoPISPISAliq)), XmlElement("PISNT", GetType(TNFeInfNFeDetImpostoPISPISNT)), XmlElement("PISOutr", GetType(TNFeInfNFeDetImpostoPISPISOutr)), XmlElement("PISQtde", GetType(TNFeInfNFeDetImpostoPISPISQtde))> Property Item As Object
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoPISPISAliq
        Property CST As TNFeInfNFeDetImpostoPISPISAliqCST
        Property vBC As String
        Property pPIS As String
        Property vPIS As String
    End Class

    ''' <summary>
    ''' Values 1 and 2 are written as "01" and "02" through XmlEnum; 0 is not a member, so CST must
    ''' be assigned.
    ''' </summary>
    Public Enum TNFeInfNFeDetImpostoPISPISAliqCST
        <XmlEnum("01")> Item01 = 1
        <XmlEnum("02")> Item02 = 2
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoPISPISQtde
        Property CST As TNFeInfNFeDetImpostoPISPISQtdeCST
        Property qBCProd As String
        Property vAliqProd As String
        Property vPIS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoPISPISQtdeCST
        ''' <summary>
        ''' Item03 has value 3, so an unset CST (0) does not serialize.
        ''' </summary>
        <XmlEnum("03")> Item03 = 3
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoPISPISNT
        Property CST As TNFeInfNFeDetImpostoPISPISNTCST
    End Class

    ''' <summary>
    ''' Six codes, 04 through 09, share the PISNT element; none is zero, so CST must be set.
    ''' </summary>
    Public Enum TNFeInfNFeDetImpostoPISPISNTCST
        <XmlEnum("04")> Item04 = 4
        <XmlEnum("05")> Item05 = 5
        <XmlEnum("06")> Item06 = 6
        <XmlEnum("07")> Item07 = 7
        <XmlEnum("08")> Item08 = 8
        <XmlEnum("09")> Item09 = 9
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoPISPISOutr
        Property CST As TNFeInfNFeDetImpostoPISPISOutrCST
        ''' <summary>
        ''' Works like TIpiIPITrib.Items but is limited to pPIS and vBC; e.g. ItemsElementName {vBC,
        ''' pPIS} with Items {"50.00", "1.65"} writes vBC, then pPIS, then vPIS.
        ''' </summary>
        <XmlElement("pPIS", GetType(String)), XmlElement("vBC", GetType(String)), XmlChoiceIdentifier("ItemsElementName")> Property Items As String()
        <XmlIgnore()> Property ItemsElementName As ItemsChoiceType1()
        Property vPIS As String
    End Class

    ''' <summary>
    ''' Twenty-four codes, from 49 to 99, each written as its two-digit XmlEnum text; no member is
    ''' zero.
    ''' </summary>
    Public Enum TNFeInfNFeDetImpostoPISPISOutrCST
        <XmlEnum("49")> Item49 = 49
        <XmlEnum("50")> Item50 = 50
        <XmlEnum("51")> Item51 = 51
        <XmlEnum("52")> Item52 = 52
        <XmlEnum("53")> Item53 = 53
        <XmlEnum("54")> Item54 = 54
        <XmlEnum("55")> Item55 = 55
        <XmlEnum("56")> Item56 = 56
        <XmlEnum("60")> Item60 = 60
        <XmlEnum("61")> Item61 = 61
        <XmlEnum("62")> Item62 = 62
        <XmlEnum("63")> Item63 = 63
        <XmlEnum("64")> Item64 = 64
        <XmlEnum("65")> Item65 = 65
        <XmlEnum("66")> Item66 = 66
        <XmlEnum("67")> Item67 = 67
        <XmlEnum("70")> Item70 = 70
        <XmlEnum("71")> Item71 = 71
        <XmlEnum("72")> Item72 = 72
        <XmlEnum("73")> Item73 = 73
        <XmlEnum("74")> Item74 = 74
        <XmlEnum("75")> Item75 = 75
        <XmlEnum("98")> Item98 = 98
        <XmlEnum("99")> Item99 = 99
    End Enum

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType1
        pPIS
        vBC
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoCOFINS
        ''' <summary>
        ''' Mirrors the PIS wrapper: the runtime type of Item chooses COFINSAliq, COFINSNT,
        ''' COFINSOutr or COFINSQtde.
        ''' </summary>
        <XmlElement("COFINSAliq", GetType(TNFeInfNFeDetImpostoCOFINSCOFINSAliq)), XmlElement("COFINSNT", GetType(TNFeInfNFeDetImpostoCOFINSCOFINSNT)), XmlElement("COFINSOutr", GetType(TNFeInfNFeDetImpostoCOFINSCOFINSOutr)), XmlElement("COFINSQtde", GetType(TNFeInfNFeDetImpostoCOFINSCOFINSQtde))> Property Item As Object
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoCOFINSCOFINSAliq
        Property CST As TNFeInfNFeDetImpostoCOFINSCOFINSAliqCST
        Property vBC As String
        Property pCOFINS As String
        Property vCOFINS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoCOFINSCOFINSAliqCST
        ''' <summary>
        ''' As with PIS, "01" and "02" are written for values 1 and 2, and an unassigned CST fails
        ''' because 0 is not defined.
        ''' </summary>
        <XmlEnum("01")> Item01 = 1
        <XmlEnum("02")> Item02 = 2
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoCOFINSCOFINSQtde
        Property CST As TNFeInfNFeDetImpostoCOFINSCOFINSQtdeCST
        Property qBCProd As String
        Property vAliqProd As String
        Property vCOFINS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoCOFINSCOFINSQtdeCST
        <XmlEnum("03")> Item03 = 3
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoCOFINSCOFINSNT
        ''' <summary>
        ''' The CST must be one of 04 to 09; the zero default is invalid.
        ''' </summary>
        Property CST As TNFeInfNFeDetImpostoCOFINSCOFINSNTCST
    End Class

    Public Enum TNFeInfNFeDetImpostoCOFINSCOFINSNTCST
        <XmlEnum("04")> Item04 = 4
        <XmlEnum("05")> Item05 = 5
        <XmlEnum("06")> Item06 = 6
        <XmlEnum("07")> Item07 = 7
        <XmlEnum("08")> Item08 = 8
        <XmlEnum("09")> Item09 = 9
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetImpostoCOFINSCOFINSOutr
        Property CST As TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST
        ''' <summary>
        ''' Pairs with ItemsElementName through ItemsChoiceType3; both arrays are read index by
        ''' index, so their lengths and order must agree.
        ''' </summary>
        <XmlElement("pCOFINS", GetType(String)), XmlElement("vBC", GetType(String)), XmlChoiceIdentifier("ItemsElementName")> Property Items As String()
        <XmlIgnore()> Property ItemsElementName As ItemsChoiceType3()
        Property vCOFINS As String
    End Class

    Public Enum TNFeInfNFeDetImpostoCOFINSCOFINSOutrCST
        <XmlEnum("49")> Item49 = 49
        <XmlEnum("50")> Item50 = 50
        <XmlEnum("51")> Item51 = 51
        <XmlEnum("52")> Item52 = 52
        <XmlEnum("53")> Item53 = 53
        <XmlEnum("54")> Item54 = 54
        <XmlEnum("55")> Item55 = 55
        <XmlEnum("56")> Item56 = 56
        <XmlEnum("60")> Item60 = 60
        <XmlEnum("61")> Item61 = 61
        <XmlEnum("62")> Item62 = 62
        <XmlEnum("63")> Item63 = 63
        <XmlEnum("64")> Item64 = 64
        <XmlEnum("65")> Item65 = 65
        <XmlEnum("66")> Item66 = 66
        <XmlEnum("67")> Item67 = 67
        <XmlEnum("70")> Item70 = 70
        <XmlEnum("71")> Item71 = 71
        <XmlEnum("72")> Item72 = 72
        <XmlEnum("73")> Item73 = 73
        <XmlEnum("74")> Item74 = 74
        <XmlEnum("75")> Item75 = 75
        <XmlEnum("98")> Item98 = 98
        <XmlEnum("99")> Item99 = 99
    End Enum

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType3
        pCOFINS
        vBC
    End Enum
End Namespace
