' Holds serializable road-transport data, namely an RNTRC code and optional occ entries, that
' GetXML writes with the CT-e namespace as the default. The two-argument constructor sets only
' RNTRC, so occ stays Nothing until assigned.
Imports System.Xml.Serialization
Imports BriviLio.Valor.Comum

Namespace XML
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.8.3928.0"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.portalfiscal.inf.br/cte"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.portalfiscal.inf.br/cte", IsNullable:=False)> _
Public Class rodo

    '''<remarks/>
    Public Property RNTRC() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("occ")> _
    Public Property occ() As rodoOcc()

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create instances.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(RNTC As String, DataPrevisaoEntrega As Date)

        Me.RNTRC = RNTC

    End Sub


    ''' <summary>
    ''' Empties the prefix for the CT-e namespace, like the other XML classes.
    ''' </summary>
    Public Function GetXML() As System.Xml.XmlDocument

        Dim name As New XmlSerializerNamespaces()
        name.Add("", "http://www.portalfiscal.inf.br/cte")
        Return Util.Serializar(Me, name)

    End Function
End Class
End Namespace
