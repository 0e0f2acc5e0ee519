' Declares the XmlSerializer classes and enums for the infNFe group of an NF-e 4.00, all placed in
' the portal namespace from the Layout module. TNFe fills these objects and serializes them, and
' DANFe reads them back to print. Choice elements (CNPJ or CPF, the kind of referenced document,
' the vehicle) pair an Item property with an XmlIgnore'd ItemElementName enum that names the
' element to write. Enums carry layout codes through XmlEnum, and their numeric values match those
' codes as numbers, so CInt yields the code.
Imports System.Xml.Serialization

Namespace XML
    ''' <summary>
    ''' Namespace of the NF-e 4.00 layout, shared by the schema classes below.
    ''' </summary>
    Friend Module Layout
        ''' <summary>
        ''' Every XmlType and XmlRoot here and in TEvento points at this one constant, so all
        ''' elements share one namespace.
        ''' </summary>
        Friend Const NFeNamespace As String = "http://www.portalfiscal.inf.br/nfe"
    End Module

    ''' <summary>
    ''' infNFe group of the NF-e 4.00 layout (leiauteNFe_v4.00.xsd), with the groups TNFe fills.
    ''' Members are declared in schema order, which is the order XmlSerializer writes them.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFe
        Property ide As TNFeInfNFeIde
        Property emit As TNFeInfNFeEmit
        Property dest As TNFeInfNFeDest
        ''' <summary>
        ''' An XmlElement on an array writes each entry as a repeated sibling with no wrapper
        ''' element; a Nothing array writes nothing.
        ''' </summary>
        <XmlElement("autXML")> Property autXML As TNFeInfNFeAutXML()
        <XmlElement("det")> Property det As TNFeInfNFeDet()
        Property total As TNFeInfNFeTotal
        Property transp As TNFeInfNFeTransp
        Property cobr As TNFeInfNFeCobr
        Property pag As TNFeInfNFePag
        Property infAdic As TNFeInfNFeInfAdic
        ''' <summary>
        ''' Id must be a valid XML ID, which cannot start with a digit; that is why the key carries
        ''' the "NFe" prefix DANFe strips.
        ''' </summary>
        <XmlAttribute(DataType:="token")> Property versao As String
        <XmlAttribute(DataType:="ID")> Property Id As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeIde
        ''' <summary>
        ''' Codes are strings written exactly as set, so padding and formats are the caller's job; a
        ''' Nothing string element is omitted.
        ''' </summary>
        Property cUF As String
        Property cNF As String
        Property natOp As String
        Property [mod] As String
        Property serie As String
        Property nNF As String
        Property dhEmi As String
        Property dhSaiEnt As String
        ''' <summary>
        ''' The enum-typed elements of ide have no Specified flag, so they are always written. Each
        ''' must hold a declared member, since only declared members have an XmlEnum text.
        ''' </summary>
        Property tpNF As TNFeInfNFeIdeTpNF
        Property idDest As String
        Property cMunFG As String
        <XmlElement("NFref")> Property NFref As TNFeInfNFeIdeNFref()
        ''' <summary>
        ''' The default value 0 has no member here, so tpImp must be set before serializing.
        ''' </summary>
        Property tpImp As TNFeInfNFeIdeTpImp
        Property tpEmis As TNFeInfNFeIdeTpEmis
        Property cDV As String
        Property tpAmb As String
        Property finNFe As TFinNFe
        Property indFinal As TNFeInfNFeIdeIndFinal
        Property indPres As TNFeInfNFeIdeIndPres
        ''' <summary>
        ''' Item0 is value 0, the default, so procEmi is written as "0" even when never set.
        ''' </summary>
        Property procEmi As TProcEmi
        Property verProc As String
        ''' <summary>
        ''' dhCont and xJust are strings, so leaving them Nothing omits them from a normal emission.
        ''' </summary>
        Property dhCont As String
        Property xJust As String
    End Class

    Public Enum TNFeInfNFeIdeTpNF
        <XmlEnum("0")> _0__Entrada = 0
        <XmlEnum("1")> _1__Saida = 1
    End Enum

    Public Enum TNFeInfNFeIdeTpImp
        <XmlEnum("1")> NormalRetrato = 1
        <XmlEnum("4")> DanfeNFCe = 4
    End Enum

    ''' <summary>
    ''' Emission type. The members under XmlIgnore are other names the callers use for the same codes.
    ''' </summary>
    Public Enum TNFeInfNFeIdeTpEmis
        <XmlEnum("1")> Normal = 1
        <XmlEnum("6")> SVC_AN = 6
        <XmlEnum("9")> OFFLINE = 9
        ''' <summary>
        ''' All three names are value 9, so any of them serializes as "9" and CInt returns 9.
        ''' </summary>
        <XmlIgnore()> Item9 = OFFLINE
        <XmlIgnore()> _9__Contingência_Off_Line_da_NFC_e = OFFLINE
    End Enum

    ''' <summary>
    ''' The number in each name is one less than the code written, e.g. _0__Normal writes "1" and
    ''' _3__Devolução_Retorno writes "4".
    ''' </summary>
    Public Enum TFinNFe
        <XmlEnum("1")> _0__Normal = 1
        <XmlEnum("2")> _1__Complementar = 2
        <XmlEnum("3")> _2__Ajuste = 3
        <XmlEnum("4")> _3__Devolução_Retorno = 4
    End Enum

    Public Enum TNFeInfNFeIdeIndFinal
        <XmlEnum("0")> Normal = 0
        <XmlEnum("1")> ConsumidorFinal = 1
    End Enum

    ''' <summary>
    ''' Only codes 0, 1 and 4 are declared; any other value cannot be serialized.
    ''' </summary>
    Public Enum TNFeInfNFeIdeIndPres
        <XmlEnum("0")> _0__Não_se_aplica = 0
        <XmlEnum("1")> _1__Operação_presencial = 1
        <XmlEnum("4")> _4_NFC_e_em_operação_com_entrega_a_domicílio = 4
    End Enum

    Public Enum TProcEmi
        <XmlEnum("0")> Item0 = 0
    End Enum

    ''' <summary>
    ''' One referenced document; ItemElementName says which group Item holds.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeIdeNFref
        ''' <summary>
        ''' The object in Item and the name in ItemElementName must agree. A TNFeInfNFeIdeNFrefRefNF
        ''' with refNF writes a refNF group, and a String with refNFe writes the referenced key as
        ''' text.
        ''' </summary>
        <XmlElement("refECF", GetType(TNFeInfNFeIdeNFrefRefECF)),
         XmlElement("refNF", GetType(TNFeInfNFeIdeNFrefRefNF)),
         XmlElement("refNFP", GetType(TNFeInfNFeIdeNFrefRefNFP)),
         XmlElement("refNFe", GetType(String)),
         XmlChoiceIdentifier("ItemElementName")>
        Property Item As Object
        ''' <summary>
        ''' XmlIgnore keeps the selector out of the XML; it only tells the serializer which element
        ''' name to use.
        ''' </summary>
        <XmlIgnore()> Property ItemElementName As ItemChoiceType2
    End Class

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemChoiceType2
        ''' <summary>
        ''' Member names must equal the element names in the XmlElement list above, because the
        ''' serializer matches them by name.
        ''' </summary>
        refECF
        refNF
        refNFP
        refNFe
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeIdeNFrefRefECF
        Property [mod] As String
        Property nECF As String
        Property nCOO As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeIdeNFrefRefNF
        Property cUF As String
        Property AAMM As String
        Property CNPJ As String
        ''' <summary>
        ''' The value 1 is written as "01"; XmlEnum supplies the leading zero the integer lacks.
        ''' </summary>
        Property [mod] As TNFeInfNFeIdeNFrefRefNFMod
        Property serie As String
        Property nNF As String
    End Class

    Public Enum TNFeInfNFeIdeNFrefRefNFMod
        <XmlEnum("01")> Item01 = 1
        <XmlEnum("02")> Item02 = 2
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeIdeNFrefRefNFP
        Property cUF As String
        Property AAMM As String
        ''' <summary>
        ''' ItemChoiceType1 is shared with distDFeInt, so a change to its members affects both.
        ''' </summary>
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType1
        Property IE As String
        Property [mod] As TNFeInfNFeIdeNFrefRefNFPMod
        Property serie As String
        Property nNF As String
    End Class

    Public Enum TNFeInfNFeIdeNFrefRefNFPMod
        <XmlEnum("01")> Item01 = 1
        <XmlEnum("04")> Item04 = 4
    End Enum

    ''' <summary>
    ''' CNPJ or CPF choice of refNFP and of distDFeInt.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemChoiceType1
        CNPJ
        CPF
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeEmit
        ''' <summary>
        ''' The choice name chosen here is also what DANFe prints as the caption of the emitter's
        ''' document number.
        ''' </summary>
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType3
        Property xNome As String
        Property xFant As String
        Property enderEmit As TEnderEmi
        Property IE As String
        Property CRT As String
    End Class

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemChoiceType3
        CNPJ
        CPF
    End Enum

    ''' <summary>
    ''' Emitter address. cPais and xPais are written only when their ...Specified flag is True.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TEnderEmi
        Property xLgr As String
        Property nro As String
        Property xCpl As String
        Property xBairro As String
        Property cMun As String
        Property xMun As String
        Property UF As String
        Property CEP As String
        ''' <summary>
        ''' cPais is a value type, so only cPaisSpecified = True makes it appear; its default False
        ''' leaves it out.
        ''' </summary>
        Property cPais As TEnderEmiCPais
        <XmlIgnore()> Property cPaisSpecified As Boolean
        Property xPais As String
        <XmlIgnore()> Property xPaisSpecified As Boolean
        Property fone As String
    End Class

    Public Enum TEnderEmiCPais
        ''' <summary>
        ''' The only cPais value, so setting cPaisSpecified is the sole decision the caller makes.
        ''' </summary>
        <XmlEnum("1058")> Item1058 = 1058
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDest
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType4
        Property xNome As String
        Property enderDest As TEndereco
        ''' <summary>
        ''' Written whenever dest is present, and 0 has no member, so indIEDest must be set for
        ''' every recipient.
        ''' </summary>
        Property indIEDest As TNFeInfNFeDestIndIEDest
        Property IE As String
        Property email As String
    End Class

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemChoiceType4
        CNPJ
        CPF
    End Enum

    Public Enum TNFeInfNFeDestIndIEDest
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
        <XmlEnum("9")> Item9 = 9
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TEndereco
        Property xLgr As String
        Property nro As String
        Property xCpl As String
        Property xBairro As String
        Property cMun As String
        Property xMun As String
        Property UF As String
        Property CEP As String
        Property cPais As Tpais
        ''' <summary>
        ''' TEndereco flags only cPais; xPais is a string and is left out just by staying Nothing.
        ''' </summary>
        <XmlIgnore()> Property cPaisSpecified As Boolean
        Property xPais As String
        Property fone As String
    End Class

    Public Enum Tpais
        <XmlEnum("1058")> Item1058 = 1058
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeAutXML
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType6
    End Class

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemChoiceType6
        CNPJ
        CPF
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeTotal
        Property ICMSTot As TNFeInfNFeTotalICMSTot
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeTotalICMSTot
        ''' <summary>
        ''' Totals are decimal strings with a dot; DANFe converts them for display with Valor.
        ''' </summary>
        Property vBC As String
        Property vICMS As String
        Property vICMSDeson As String
        Property vFCPUFDest As String
        Property vICMSUFDest As String
        Property vICMSUFRemet As String
        Property vFCP As String
        Property vBCST As String
        Property vST As String
        Property vFCPST As String
        Property vFCPSTRet As String
        Property vProd As String
        Property vFrete As String
        Property vSeg As String
        Property vDesc As String
        Property vII As String
        Property vIPI As String
        Property vIPIDevol As String
        Property vPIS As String
        Property vCOFINS As String
        Property vOutro As String
        Property vNF As String
        Property vTotTrib As String
    End Class

    ''' <summary>
    ''' Transport group. Items and ItemsElementName are parallel: name k tells the element of item k.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeTransp
        Property modFrete As TNFeInfNFeTranspModFrete
        Property transporta As TNFeInfNFeTranspTransporta
        <XmlElement("veicTransp", GetType(TVeiculo)), XmlChoiceIdentifier("ItemsElementName")>
        Property Items As Object()
        <XmlIgnore()> Property ItemsElementName As ItemsChoiceType5()
        <XmlElement("vol")> Property vol As TNFeInfNFeTranspVol()
    End Class

    ''' <summary>
    ''' Item0 is value 0, the default, so an unset modFrete is written as "0";
    ''' _5__Transporte_próprio_por_conta_de_terceiros writes "9".
    ''' </summary>
    Public Enum TNFeInfNFeTranspModFrete
        <XmlEnum("0")> Item0 = 0
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
        <XmlEnum("3")> Item3 = 3
        <XmlEnum("4")> Item4 = 4
        <XmlEnum("9")> _5__Transporte_próprio_por_conta_de_terceiros = 9
    End Enum

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemsChoiceType5
        veicTransp
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeTranspTransporta
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType7
        Property xNome As String
        Property IE As String
        Property xEnder As String
        Property xMun As String
        Property UF As String
    End Class

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemChoiceType7
        CNPJ
        CPF
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TVeiculo
        Property placa As String
        Property UF As String
        Property RNTC As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeTranspVol
        ''' <summary>
        ''' All volume fields are strings, so quantity and weights carry the caller's formatting.
        ''' </summary>
        Property qVol As String
        Property esp As String
        Property marca As String
        Property nVol As String
        Property pesoL As String
        Property pesoB As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeCobr
        Property fat As TNFeInfNFeCobrFat
        ''' <summary>
        ''' One dup element per installment, after fat, in array order.
        ''' </summary>
        <XmlElement("dup")> Property dup As TNFeInfNFeCobrDup()
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeCobrFat
        Property nFat As String
        Property vOrig As String
        Property vDesc As String
        Property vLiq As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeCobrDup
        Property nDup As String
        Property dVenc As String
        Property vDup As String
    End Class

    ''' <summary>
    ''' Payment group; the change total is the vTroco element.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFePag
        <XmlElement("detPag")> Property detPag As TNFeInfNFeDetPag()
        <XmlElement("vTroco")> Property vlTroco As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeDetPag
        ''' <summary>
        ''' tPag is always written inside detPag, and 0 has no member, so each payment must set it.
        ''' </summary>
        Property tPag As TNFeInfNFePagTPag
        Property vPag As String
        Property card As TNFeInfNFePagCard
    End Class

    ''' <summary>
    ''' Payment means. The members under XmlIgnore are other names the callers use for the same codes.
    ''' </summary>
    Public Enum TNFeInfNFePagTPag
        <XmlEnum("01")> _01 = 1
        <XmlEnum("02")> _02 = 2
        <XmlEnum("03")> _03 = 3
        <XmlEnum("04")> _04 = 4
        <XmlEnum("05")> _05 = 5
        <XmlEnum("10")> _10 = 10
        <XmlEnum("11")> _11 = 11
        <XmlEnum("12")> _12 = 12
        <XmlEnum("13")> _13 = 13
        <XmlEnum("14")> DuplicataMercantil = 14
        <XmlEnum("15")> _15 = 15
        <XmlEnum("90")> _90 = 90
        <XmlEnum("99")> _99 = 99
        ''' <summary>
        ''' Dinheiro and _01 share value 1, so either name writes "01".
        ''' </summary>
        <XmlIgnore()> Dinheiro = _01
        <XmlIgnore()> Cheque = _02
        <XmlIgnore()> CartaoCredito = _03
        <XmlIgnore()> CartaoDebito = _04
        <XmlIgnore()> CreditoLoja = _05
        <XmlIgnore()> ValeAlimentacao = _10
        <XmlIgnore()> ValeRefeicao = _11
        <XmlIgnore()> ValePresente = _12
        <XmlIgnore()> ValeCombustivel = _13
        <XmlIgnore()> BoletoBancario = _15
        <XmlIgnore()> SemPagamento = _90
        <XmlIgnore()> Outros = _99
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFePagCard
        Property tpIntegra As String
        Property CNPJ As String
        ''' <summary>
        ''' Written whenever card is present, and 0 has no member, so tBand must be set on every
        ''' card.
        ''' </summary>
        Property tBand As TNFeInfNFePagCardTBand
        Property cAut As String
    End Class

    Public Enum TNFeInfNFePagCardTBand
        <XmlEnum("01")> _01 = 1
        <XmlEnum("02")> _02 = 2
        <XmlEnum("03")> _03 = 3
        <XmlEnum("04")> _04 = 4
        <XmlEnum("99")> _99 = 99
    End Enum

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeInfAdic
        Property infAdFisco As String
        Property infCpl As String
    End Class

    ''' <summary>
    ''' NFC-e supplement. qrCode is kept as a CDATA section so the URL is written unescaped; the
    ''' serializer reads and writes it through qrCodeCData.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TNFeInfNFeSupl
        <XmlIgnore()> Property qrCode As System.Xml.XmlCDataSection
        ''' <summary>
        ''' An XmlNode array is written as the content of the qrCode element, so the CDATA section
        ''' becomes its child.
        ''' </summary>
        <XmlElement("qrCode")>
        Property qrCodeCData As System.Xml.XmlNode()
            Get
                ' Returning Nothing makes the serializer leave qrCode out.
                If qrCode Is Nothing Then Return Nothing
                Return New System.Xml.XmlNode() {qrCode}
            End Get
            Set(value As System.Xml.XmlNode())
                ' On reading, the serializer passes the nodes found inside qrCode; none, or
                ' Nothing, clears the property.
                If value Is Nothing OrElse value.Length = 0 Then
                    qrCode = Nothing
                Else
                    ' Only the first node's text is kept, and it is rewrapped in a new CDATA
                    ' section owned by a fresh XmlDocument.
                    qrCode = New System.Xml.XmlDocument().CreateCDataSection(value(0).InnerText)
                End If
            End Set
        End Property
        Property urlChave As String
    End Class
End Namespace
