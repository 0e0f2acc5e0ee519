''' <summary>
''' Holds one stock reading for a product: a title, the product code and name, a quantity as text, a
''' tank number, a measurement date as text, and a flag for whether product is being received. Each
''' property only stores and returns its field. Nothing converts the quantity or date, or ties the
''' tank number to the product.
''' </summary>
Public Class EstoqueVO

#Region " Atributos "

    Private _dsTitulo As String
    Public Property DsTitulo() As String
        Get
            Return _dsTitulo
        End Get
        Set(ByVal Value As String)
            _dsTitulo = Value
        End Set
    End Property

    Private _cdProduto As Integer
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal Value As Integer)
            _cdProduto = Value
        End Set
    End Property

    Private _nmProduto As String
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal Value As String)
            _nmProduto = Value
        End Set
    End Property

    Private _qtEstoque As String
    Public Property QtEstoque() As String
        Get
            Return _qtEstoque
        End Get
        Set(ByVal Value As String)
            _qtEstoque = Value
        End Set
    End Property

    ''' <summary>
    ''' This Integer defaults to 0, so an object whose tank was never set reads as tank 0.
    ''' </summary>
    Private _noTanque As Integer
    Public Property NoTanque() As Integer
        Get
            Return _noTanque
        End Get
        Set(ByVal Value As Integer)
            _noTanque = Value
        End Set
    End Property

    Private _dtMedicaoDoTanque As String
    Public Property DtMedicaoDoTanque() As String
        Get
            Return _dtMedicaoDoTanque
        End Get
        Set(ByVal Value As String)
            _dtMedicaoDoTanque = Value
        End Set
    End Property

    ''' <summary>
    ''' This Boolean reads False until it is set.
    ''' </summary>
    Private _icRecebendoProduto As Boolean
    Public Property IcRecebendoProduto() As Boolean
        Get
            Return _icRecebendoProduto
        End Get
        Set(ByVal Value As Boolean)
            _icRecebendoProduto = Value
        End Set
    End Property

#End Region

End Class
