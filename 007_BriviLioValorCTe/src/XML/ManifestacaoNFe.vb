' Defines two XML-serializable CT-e event bodies: a cancellation carrying a protocol number and a
' justification, and a correction letter carrying a set of corrections. In each class, the
' parameterized constructor fixes descEvento to the matching enum value and fills the payload.
' GetXML then serializes the instance through Util.Serializar, with the CT-e namespace as the
' default namespace. The correction event's xCondUso is left unset by its constructor and must be
' assigned before serializing if it is wanted.
Imports BriviLio.Valor.Comum
Imports System.Xml.Serialization

Namespace XML
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.portalfiscal.inf.br/cte"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
Public Class evCancCTe

    '''<remarks/>
    Public Property descEvento() As evCancCTeDescEvento

    '''<remarks/>
    Public Property nProt() As String

    '''<remarks/>
    Public Property xJust() As String

    ''' <summary>
    ''' The parameterless constructor is required by XmlSerializer so it can create the instance
    ''' when reading XML.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sets the event description to the cancellation value, so callers supply only the protocol
    ''' and the reason text.
    ''' </summary>
    Public Sub New(Prot As String, Just As String)

        Me.descEvento = evCancCTeDescEvento.Cancelamento
        Me.nProt = Prot
        Me.xJust = Just

    End Sub


    ''' <summary>
    ''' Mapping the empty prefix to the CT-e namespace makes elements come out unprefixed in that
    ''' default namespace.
    ''' </summary>
    Public Function GetXML() As System.Xml.XmlDocument

        Dim name As New XmlSerializerNamespaces()
        name.Add("", "http://www.portalfiscal.inf.br/cte")
        Return Util.Serializar(Me, name)

    End Function

End Class


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.portalfiscal.inf.br/cte"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
Public Class evCCeCTe

    '''<remarks/>
    Public Property descEvento() As evCCeCTeDescEvento

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("infCorrecao")> _
    Public Property infCorrecao() As evCCeCTeInfCorrecao()

    '''<remarks/>
    Public Property xCondUso() As evCCeCTeXCondUso

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies the list into the array the serializer writes as repeated infCorrecao elements;
    ''' passing Nothing throws NullReferenceException.
    ''' </summary>
    Public Sub New(Correcoes As List(Of evCCeCTeInfCorrecao))

        Me.descEvento = evCCeCTeDescEvento.CartadeCorrecao
        Me.infCorrecao = Correcoes.ToArray()

    End Sub


    ''' <summary>
    ''' Serializes with the same unprefixed CT-e namespace as the cancellation event.
    ''' </summary>
    Public Function GetXML() As System.Xml.XmlDocument

        Dim name As New XmlSerializerNamespaces()
        name.Add("", "http://www.portalfiscal.inf.br/cte")
        Return Util.Serializar(Me, name)

    End Function

End Class
End Namespace
