' XmlSerializer classes for the infCte group of a CT-e and its nested groups, which the program
' fills to send and reads back for the DACTE. Choice elements follow the serializer's patterns.
' One is an Object Item whose run-time type names the element (toma3, infCTeNorm, infNFe or
' infOutros). The other is a String Item paired with an ItemElementName enum that says whether
' CNPJ or CPF is written. Enums map members to the layout's codes through XmlEnum, so the written
' code can differ from the member's integer value, and money and quantities stay strings with a
' dot for decimals.
Imports System.Xml.Serialization

Namespace XML

    ''' <summary>
    ''' infCte of the CT-e 3.00 (model 57). Members are declared in the layout's order, which is the
    ''' order XmlSerializer writes them; Item holds the infCTeNorm group.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCte
        Public Property ide As TCTeInfCteIde
        Public Property compl As TCTeInfCteCompl
        Public Property emit As TCTeInfCteEmit
        Public Property [rem] As TCTeInfCteRem
        Public Property exped As TCTeInfCteExped
        Public Property receb As TCTeInfCteReceb
        Public Property dest As TCTeInfCteDest
        Public Property vPrest As TCTeInfCteVPrest
        Public Property imp As TCTeInfCteImp
        ''' <summary>
        ''' Only a TCTeInfCteInfCTeNorm can be stored in Item: the serializer rejects any other type
        ''' when writing, and it reads infCTeNorm back into this class.
        ''' </summary>
        <XmlElement("infCTeNorm", GetType(TCTeInfCteInfCTeNorm))>
        Public Property Item As Object
        <XmlAttribute()> Public Property versao As String
        ''' <summary>
        ''' Holds "CTe" followed by the access key, the form the DACTE strips back to the bare key.
        ''' </summary>
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

    ''' <summary>
    ''' ide. indIEToma is required by the layout and, never set by the code, writes its first
    ''' value "1" (taker is an ICMS taxpayer). Item holds toma3.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteIde
        Public Property cUF As String
        Public Property cCT As String
        Public Property CFOP As String
        Public Property natOp As String
        ''' <summary>
        ''' The name is bracketed because Mod is a Visual Basic keyword; the XML element is still
        ''' named mod.
        ''' </summary>
        Public Property [mod] As TModCT
        Public Property serie As String
        Public Property nCT As String
        Public Property dhEmi As String
        ''' <summary>
        ''' This enum and the others below write their XmlEnum code, and an unset property writes
        ''' the member valued 0.
        ''' </summary>
        Public Property tpImp As TCTeInfCteIdeTpImp
        Public Property tpEmis As TCTeInfCteIdeTpEmis
        Public Property cDV As String
        ''' <summary>
        ''' TipoAmbiente's values line up with TAmb, and the DACTE tests for Item2 to print the
        ''' homologation notice.
        ''' </summary>
        Public Property tpAmb As TAmb
        Public Property tpCTe As TFinCTe
        Public Property procEmi As TProcEmi
        Public Property verProc As String
        Public Property cMunEnv As String
        Public Property xMunEnv As String
        ''' <summary>
        ''' UFEnv holds the state abbreviation as text, unlike cUF, which holds the numeric code.
        ''' </summary>
        Public Property UFEnv As String
        Public Property modal As TModTransp
        Public Property tpServ As TCTeInfCteIdeTpServ
        Public Property cMunIni As String
        Public Property xMunIni As String
        Public Property UFIni As String
        Public Property cMunFim As String
        Public Property xMunFim As String
        Public Property UFFim As String
        Public Property retira As TCTeInfCteIdeRetira
        Public Property xDetRetira As String
        Public Property indIEToma As TCTeInfCteIdeIndIEToma
        ''' <summary>
        ''' Only toma3 is mapped here, and the DACTE finds the taker by testing this property's
        ''' type.
        ''' </summary>
        <XmlElement("toma3", GetType(TCTeInfCteIdeToma3))>
        Public Property Item As Object
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteIdeToma3
        ''' <summary>
        ''' The DACTE prints the party that toma names in its taker box.
        ''' </summary>
        Public Property toma As TCTeInfCteIdeToma3Toma
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteIdeToma3Toma As Integer
        ''' <summary>
        ''' These members' values equal their codes, so CInt matches the code written.
        ''' </summary>
        <XmlEnum("0")> Remetente = 0
        <XmlEnum("1")> Expedidor = 1
        <XmlEnum("2")> Recebedor = 2
        <XmlEnum("3")> Destinatario = 3
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteIdeTpImp As Integer
        ''' <summary>
        ''' Codes start at "1" while values start at 0: Retrato has value 0 and writes "1", and
        ''' Paisagem has value 1 and writes "2".
        ''' </summary>
        <XmlEnum("1")> Retrato = 0
        <XmlEnum("2")> Paisagem = 1
    End Enum

    ''' <summary>
    ''' Emission type; Util.GetChaveAcesso turns each into the key's tpEmis digit.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteIdeTpEmis As Integer
        ''' <summary>
        ''' The codes skip numbers: EPEC has value 1 but writes "4", so the code must be taken from
        ''' the XmlEnum and not from CInt.
        ''' </summary>
        <XmlEnum("1")> Normal = 0
        <XmlEnum("4")> EPEC = 1
        <XmlEnum("5")> FSDA = 2
        <XmlEnum("7")> SVCRS = 3
        <XmlEnum("8")> SVCSP = 4
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteIdeTpServ As Integer
        <XmlEnum("0")> Normal = 0
        <XmlEnum("1")> Subcontratacao = 1
        <XmlEnum("2")> Redespacho = 2
        <XmlEnum("3")> RedespachoIntermediario = 3
        <XmlEnum("4")> ServicoVinculadoMultimodal = 4
    End Enum

    ''' <summary>
    ''' Does the receiver collect at the destination terminal? "0" yes, "1" no.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteIdeRetira As Integer
        ''' <summary>
        ''' Left unset, retira takes Item0 and writes "0".
        ''' </summary>
        <XmlEnum("0")> Item0 = 0
        <XmlEnum("1")> Item1 = 1
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteIdeIndIEToma As Integer
        <XmlEnum("1")> Item1 = 0
        <XmlEnum("2")> Item2 = 1
        <XmlEnum("9")> Item9 = 2
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteCompl
        Public Property xObs As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteEmit
        Public Property CNPJ As String
        Public Property IE As String
        Public Property xNome As String
        Public Property enderEmit As TEndeEmi
    End Class

    ''' <summary>
    ''' Sender. Item is the CNPJ or CPF, written under the name ItemElementName says.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteRem
        ''' <summary>
        ''' XmlChoiceIdentifier ties Item to ItemElementName. If ItemElementName is left unset it is
        ''' CNPJ, the member valued 0, so a CPF placed in Item without setting it is written under
        ''' the CNPJ tag.
        ''' </summary>
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Public Property Item As String
        ''' <summary>
        ''' XmlIgnore keeps the selector out of the XML; on reading, the serializer sets it from the
        ''' tag it finds.
        ''' </summary>
        <XmlIgnore()> Public Property ItemElementName As ItemChoiceType7
        Public Property IE As String
        Public Property xNome As String
        Public Property fone As String
        ''' <summary>
        ''' Each party class names its address member differently (enderReme, enderExped,
        ''' enderReceb, enderDest), which is why the DACTE's Parte picks the member by type.
        ''' </summary>
        Public Property enderReme As TEndereco
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteExped
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Public Property Item As String
        <XmlIgnore()> Public Property ItemElementName As ItemChoiceType8
        Public Property IE As String
        Public Property xNome As String
        Public Property fone As String
        Public Property enderExped As TEndereco
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteReceb
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Public Property Item As String
        <XmlIgnore()> Public Property ItemElementName As ItemChoiceType9
        Public Property IE As String
        Public Property xNome As String
        Public Property fone As String
        Public Property enderReceb As TEndereco
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteDest
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Public Property Item As String
        <XmlIgnore()> Public Property ItemElementName As ItemChoiceType10
        Public Property IE As String
        Public Property xNome As String
        ''' <summary>
        ''' Dest has no fone member, unlike the other three parties.
        ''' </summary>
        Public Property enderDest As TEndereco
    End Class

    ''' <summary>
    ''' IncludeInSchema False marks these enums as choice selectors rather than schema types; each
    ''' party has its own enum, all with the same two members.
    ''' </summary>
    <Serializable, XmlType(Namespace:=NS_CTE, IncludeInSchema:=False)>
    Public Enum ItemChoiceType7 As Integer
        CNPJ
        CPF
    End Enum

    <Serializable, XmlType(Namespace:=NS_CTE, IncludeInSchema:=False)>
    Public Enum ItemChoiceType8 As Integer
        CNPJ
        CPF
    End Enum

    <Serializable, XmlType(Namespace:=NS_CTE, IncludeInSchema:=False)>
    Public Enum ItemChoiceType9 As Integer
        CNPJ
        CPF
    End Enum

    <Serializable, XmlType(Namespace:=NS_CTE, IncludeInSchema:=False)>
    Public Enum ItemChoiceType10 As Integer
        CNPJ
        CPF
    End Enum

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteVPrest
        ''' <summary>
        ''' vTPrest and vRec are strings with a dot for decimals, and the DACTE parses them with the
        ''' invariant culture.
        ''' </summary>
        Public Property vTPrest As String
        Public Property vRec As String
        ''' <summary>
        ''' XmlElement on the array writes each component as a repeated Comp element with no
        ''' wrapper, and the array is Nothing when there are none.
        ''' </summary>
        <XmlElement("Comp")> Public Property Comp As TCTeInfCteVPrestComp()
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteVPrestComp
        Public Property xNome As String
        Public Property vComp As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteImp
        ''' <summary>
        ''' TImp's Item holds the ICMS group, of which the DACTE details only ICMS00.
        ''' </summary>
        Public Property ICMS As TImp
        Public Property vTotTrib As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteInfCTeNorm
        Public Property infCarga As TCTeInfCteInfCTeNormInfCarga
        Public Property infDoc As TCTeInfCteInfCTeNormInfDoc
        Public Property infModal As TCTeInfCteInfCTeNormInfModal
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteInfCTeNormInfCarga
        Public Property vCarga As String
        Public Property proPred As String
        ''' <summary>
        ''' Repeated infQ elements, one per measure, written and read the same way as Comp.
        ''' </summary>
        <XmlElement("infQ")> Public Property infQ As TCTeInfCteInfCTeNormInfCargaInfQ()
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteInfCTeNormInfCargaInfQ
        ''' <summary>
        ''' cUnid writes a two-digit code: KG has value 1 and writes "01".
        ''' </summary>
        Public Property cUnid As TCTeInfCteInfCTeNormInfCargaInfQCUnid
        Public Property tpMed As String
        Public Property qCarga As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteInfCTeNormInfCargaInfQCUnid As Integer
        ''' <summary>
        ''' The codes are zero-padded text, so M3 writes "00" rather than "0".
        ''' </summary>
        <XmlEnum("00")> M3 = 0
        <XmlEnum("01")> KG = 1
        <XmlEnum("02")> TON = 2
        <XmlEnum("03")> UNIDADE = 3
        <XmlEnum("04")> LITROS = 4
        <XmlEnum("05")> MMBTU = 5
    End Enum

    ''' <summary>
    ''' Documents carried: infNFe keys or one infOutros.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteInfCTeNormInfDoc
        ''' <summary>
        ''' The run-time type of each entry decides its tag: a TCTeInfCteInfCTeNormInfDocInfNFe
        ''' writes infNFe and a TCTeInfCteInfCTeNormInfDocInfOutros writes infOutros. Reading fills
        ''' the array the same way.
        ''' </summary>
        <XmlElement("infNFe", GetType(TCTeInfCteInfCTeNormInfDocInfNFe)),
         XmlElement("infOutros", GetType(TCTeInfCteInfCTeNormInfDocInfOutros))>
        Public Property Items As Object()
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteInfCTeNormInfDocInfNFe
        Public Property chave As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteInfCTeNormInfDocInfOutros
        Public Property tpDoc As TCTeInfCteInfCTeNormInfDocInfOutrosTpDoc
        Public Property descOutros As String
        Public Property nDoc As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum TCTeInfCteInfCTeNormInfDocInfOutrosTpDoc As Integer
        ''' <summary>
        ''' Values run from 0 to 4 while the codes are the layout's two-digit numbers; for example,
        ''' Item59 has value 2 and writes "59".
        ''' </summary>
        <XmlEnum("00")> Item00 = 0
        <XmlEnum("10")> Item10 = 1
        <XmlEnum("59")> Item59 = 2
        <XmlEnum("65")> Item65 = 3
        <XmlEnum("99")> Item99 = 4
    End Enum

    ''' <summary>
    ''' Modal group: Any holds the modal's own document (rodo) as built by its class.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCteInfCTeNormInfModal
        ''' <summary>
        ''' XmlAnyElement takes the modal's element whole as raw XML, so these classes neither type
        ''' nor check its content.
        ''' </summary>
        <XmlAnyElement()> Public Property Any As System.Xml.XmlElement
        ''' <summary>
        ''' versaoModal is written as an attribute of infModal itself.
        ''' </summary>
        <XmlAttribute()> Public Property versaoModal As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TCTeInfCTeSupl
        Public Property qrCodCTe As String
    End Class

End Namespace
