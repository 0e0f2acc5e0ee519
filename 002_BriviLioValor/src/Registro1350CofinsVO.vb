''' <summary>
''' Describes one pump by three text descriptors and two integer codes, each kept in a private field
''' behind a read-write property that stores whatever it is given.
''' </summary>
Public Class Registro1350CofinsVO


    ''' <summary>
    ''' String fields start as Nothing. Code that reads DsSerieBomba, NmFabricanteBomba or
    ''' DsModeloBomba before they are assigned must allow for Nothing.
    ''' </summary>
    Private _DsSerieBomba As String

    Public Property DsSerieBomba() As String
        Get
            Return _DsSerieBomba
        End Get
        Set(ByVal value As String)
            _DsSerieBomba = value
        End Set
    End Property

    Private _NmFabricanteBomba As String

    Public Property NmFabricanteBomba() As String
        Get
            Return _NmFabricanteBomba
        End Get
        Set(ByVal value As String)
            _NmFabricanteBomba = value
        End Set
    End Property

    Private _DsModeloBomba As String

    Public Property DsModeloBomba() As String
        Get
            Return _DsModeloBomba
        End Get
        Set(ByVal value As String)
            _DsModeloBomba = value
        End Set
    End Property

    Private _NoTipoBomba As Integer

    Public Property NoTipoBomba() As Integer
        Get
            Return _NoTipoBomba
        End Get
        Set(ByVal value As Integer)
            _NoTipoBomba = value
        End Set
    End Property

    Private _CdBomba As Integer

    Public Property CdBomba() As Integer
        Get
            Return _CdBomba
        End Get
        Set(ByVal value As Integer)
            _CdBomba = value
        End Set
    End Property

End Class
