Imports System.Xml.Serialization

Namespace XML

    ''' <summary>
    ''' Road modal: one occ (order of collection) of the rodo group.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class rodoOcc
        Public Property serie As String
        Public Property nOcc As String
        Public Property dEmi As String
    End Class

    ''' <summary>
    ''' Air modal, dangerous goods: total quantity and its unit.
    ''' </summary>
    <Serializable, XmlType(AnonymousType:=True, Namespace:=NS_CTE)>
    Public Class aereoPeriInfTotAP
        Public Property qTotProd As String
        Public Property uniAP As aereoPeriInfTotAPUniAP
    End Class

End Namespace
