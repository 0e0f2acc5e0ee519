Imports System.Xml.Serialization

Namespace XML
    ''' <summary>
    ''' One event of envEvento (cancellation, correction letter, recipient manifestation); the
    ''' signature of infEvento goes inside it.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TEvento
        Property infEvento As TEventoInfEvento
        <XmlElement([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> Property Signature As SignatureType
        <XmlAttribute()> Property versao As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TEventoInfEvento
        Property cOrgao As String
        Property tpAmb As String
        <XmlElement("CNPJ", GetType(String)), XmlElement("CPF", GetType(String)), XmlChoiceIdentifier("ItemElementName")>
        Property Item As String
        <XmlIgnore()> Property ItemElementName As ItemChoiceType
        Property chNFe As String
        Property dhEvento As String
        Property tpEvento As String
        Property nSeqEvento As String
        Property verEvento As TEventoInfEventoVerEvento
        Property detEvento As TEventoInfEventoDetEvento
        <XmlAttribute(DataType:="ID")> Property Id As String
    End Class

    <XmlType([Namespace]:=NFeNamespace, IncludeInSchema:=False)>
    Public Enum ItemChoiceType
        CNPJ
        CPF
    End Enum

    Public Enum TEventoInfEventoVerEvento
        <XmlEnum("1.00")> Item100
    End Enum

    ''' <summary>
    ''' Event details in the order of the event schemas: cancellation (descEvento, nProt, xJust),
    ''' cancellation by substitution (with cOrgaoAutor, tpAutor, verAplic and chNFeRef), correction
    ''' letter (xCorrecao, xCondUso) and manifestation (xJust). Fields left Nothing are not written.
    ''' </summary>
    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TEventoInfEventoDetEvento
        Property descEvento As String
        Property cOrgaoAutor As String
        Property tpAutor As String
        Property verAplic As String
        Property nProt As String
        Property xJust As String
        Property chNFeRef As String
        Property xCorrecao As String
        Property xCondUso As String
        <XmlAttribute()> Property versao As TEventoInfEventoDetEventoVersao
    End Class

    Public Enum TEventoInfEventoDetEventoVersao
        <XmlEnum("1.00")> Item100
    End Enum

    ''' <summary>
    ''' Recipient events TEnvEvento can build.
    ''' </summary>
    Public Enum TEventoInfEventoDetEventoDescEvento
        Cancelamento
        CienciadaOperacao
        ConfirmacaodaOperacao
        DesconhecimentodaOperacao
        OperacaonaoRealizada
        ' The same events under the names ManifestacaoNfeBP passes.
        Ciência = CienciadaOperacao
        Confirmação = ConfirmacaodaOperacao
        Desconhecimento = DesconhecimentodaOperacao
        Operação_Não_Realizada = OperacaonaoRealizada
    End Enum

    <XmlType([Namespace]:=NFeNamespace), XmlRoot("retEnvEvento", [Namespace]:=NFeNamespace, IsNullable:=False)>
    Public Class TRetEnvEvento
        Property idLote As String
        Property tpAmb As String
        Property verAplic As String
        Property cOrgao As String
        Property cStat As String
        Property xMotivo As String
        <XmlElement("retEvento")> Property retEvento As List(Of TRetEvento)
        <XmlAttribute()> Property versao As String

        Public Shared Function LerArqvuivo(ByVal path As String) As TRetEnvEvento
            Return Util.Deserializar(New TRetEnvEvento, System.IO.File.ReadAllText(path))
        End Function

        ''' <summary>
        ''' Records the reply to a correction letter where CartaDeCorrecao reads it: the hosted
        ''' EventoNfe row of the key with NoTipo 2 and the file key + "CCe-ret.xml" in the
        ''' contingency folder. As in TEnvEvento.SalvarCCeBanco, a database error leaves only the
        ''' file written.
        ''' </summary>
        Public Sub SalvarCCeBanco(ByVal CnpjEmitente As String, ByVal CnpjDestinatario As String)
            Dim Chave As String = retEvento.First().infEvento.chNFe
            Dim Ns As New XmlSerializerNamespaces()
            Ns.Add("", NFeNamespace)
            Dim Xml As String = Util.Serializar(Me, Ns).OuterXml
            Try
                TProcEvento.GravarEventoNfe(Chave, 2, CnpjEmitente, CnpjDestinatario, Xml)
            Catch ex As Exception
            End Try
            System.IO.File.WriteAllText(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" + Chave + "CCe-ret.xml", Xml)
        End Sub
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TRetEvento
        Property infEvento As TRetEventoInfEvento
        <XmlAttribute()> Property versao As String
    End Class

    <XmlType([Namespace]:=NFeNamespace)>
    Public Class TRetEventoInfEvento
        Property tpAmb As String
        Property verAplic As String
        Property cOrgao As String
        Property cStat As String
        Property xMotivo As String
        Property chNFe As String
        Property tpEvento As String
        Property xEvento As String
        Property nSeqEvento As String
        Property dhRegEvento As String
        Property nProt As String
    End Class
End Namespace
