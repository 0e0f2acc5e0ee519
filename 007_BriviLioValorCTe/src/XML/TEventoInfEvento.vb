' Defines the XmlSerializer shapes for a CT-e event's infEvento and for the infInut range of a
' numbering-void request, all in the CT-e namespace. The event envelope keeps its event-specific
' body as a raw XmlElement under detEvento, so that body has to be built as an element on its own
' before it is attached.
Imports System.Xml.Serialization

Namespace XML

    ''' <summary>
    ''' infEvento of eventoCTe; detEvento.Any holds the event's own document (evCancCTe, evCCeCTe).
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TEventoInfEvento
        ''' <summary>
        ''' Codes, key, date and counters are plain strings, so they are written exactly as
        ''' assigned, leading zeros included, with no format checking here.
        ''' </summary>
        Public Property cOrgao As String
        Public Property tpAmb As TAmb
        Public Property CNPJ As String
        Public Property chCTe As String
        Public Property dhEvento As String
        Public Property tpEvento As String
        Public Property nSeqEvento As String
        Public Property detEvento As TEventoInfEventoDetEvento
        ''' <summary>
        ''' Written as the Id attribute of infEvento rather than as a child element.
        ''' </summary>
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TEventoInfEventoDetEvento
        ''' <summary>
        ''' XmlAnyElement writes this element unchanged, with its own name and namespace, as the
        ''' content of detEvento; left Nothing, detEvento has no child.
        ''' </summary>
        <XmlAnyElement()> Public Property Any As System.Xml.XmlElement
        <XmlAttribute()> Public Property versaoEvento As String
    End Class

    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum evCancCTeDescEvento As Integer
        ''' <summary>
        ''' There is no XmlEnum here, so the member name itself, Cancelamento, is what gets written.
        ''' </summary>
        Cancelamento = 0
    End Enum

    ''' <summary>
    ''' One corrected field of a correction letter.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class evCCeCTeInfCorrecao
        Public Property grupoAlterado As String
        Public Property campoAlterado As String
        Public Property valorAlterado As String
        Public Property nroItemAlterado As String
    End Class

    ''' <summary>
    ''' The fixed conditions-of-use text the layout requires in every correction letter.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Enum evCCeCTeXCondUso As Integer
        ''' <summary>
        ''' The serializer emits this whole text for Item, so any change here changes the document
        ''' that is sent.
        ''' </summary>
        <XmlEnum("A Carta de Correcao e disciplinada pelo Art. 58-B do CONVENIO/SINIEF 06/89: Fica permitida a utilizacao de carta de correcao, para regularizacao de erro ocorrido na emissao de documentos fiscais relativos a prestacao de servico de transporte, desde que o erro nao esteja relacionado com: I - as variaveis que determinam o valor do imposto tais como: base de calculo, aliquota, diferenca de preco, quantidade, valor da prestacao;II - a correcao de dados cadastrais que implique mudanca do emitente, tomador, remetente ou do destinatario;III - a data de emissao ou de saida.")>
        Item = 0
    End Enum

    ''' <summary>
    ''' infInut of inutCTe: the numbering range to void.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class TInutCTeInfInut
        Public Property tpAmb As TAmb
        Public Property xServ As String
        Public Property cUF As String
        Public Property ano As String
        Public Property CNPJ As String
        ''' <summary>
        ''' Brackets escape the VB keyword Mod; the element is still named mod and holds "57" or
        ''' "67".
        ''' </summary>
        Public Property [mod] As TModCT_Carga_OS
        Public Property serie As String
        Public Property nCTIni As String
        Public Property nCTFin As String
        Public Property xJust As String
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

End Namespace
