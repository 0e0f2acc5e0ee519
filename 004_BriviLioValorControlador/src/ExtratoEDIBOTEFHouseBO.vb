''' <summary>
''' Serializable pair of an Int32 id and a description string, plus an IcFoiAtualizado flag that
''' starts False and changes only through its own setter. The other two setters store their values
''' without comparing or flagging.
''' </summary>
<Serializable()> _
Public Class ExtratoEDIBOTEFHouseBO
#Region "Atributos"
    Private _icFoiAtualizado As Boolean = False
    Private _idTefHouse As Int32
    Private _dsTefHouse As String
#End Region

#Region "Propriedades"
    Public Property IcFoiAtualizado() As Boolean
        Get
            Return _icFoiAtualizado
        End Get
        Set(ByVal value As Boolean)
            _icFoiAtualizado = value
        End Set
    End Property
    Public Property IdTefHouse() As Int32
        Get
            Return _idTefHouse
        End Get
        Set(ByVal value As Int32)
            _idTefHouse = value
        End Set
    End Property
    Public Property DsTefHouse() As String
        Get
            Return _dsTefHouse
        End Get
        Set(ByVal value As String)
            _dsTefHouse = value
        End Set
    End Property
#End Region

End Class
