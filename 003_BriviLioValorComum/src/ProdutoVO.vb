''' <summary>
''' Holds a product for listing: the user code, the product code and name, and a price kept as text
''' rather than a number. Each property stores and returns its value unchanged.
''' </summary>
Public Class ProdutoVO

#Region " Atributos "

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            _cdPessoaUsuaria = Value
        End Set
    End Property


    Private _CdProduto As Integer
    Public Property CdProduto() As Integer
        Get
            Return _CdProduto
        End Get
        Set(ByVal Value As Integer)
            _CdProduto = Value
        End Set
    End Property

    Private _NmProduto As String
    Public Property NmProduto() As String
        Get
            Return _NmProduto
        End Get
        Set(ByVal Value As String)
            _NmProduto = Value
        End Set
    End Property

    ''' <summary>
    ''' A String, unlike the Decimal prices in PrecoNegociadoVO, so it must be parsed before any
    ''' calculation.
    ''' </summary>
    Private _vlPreco As String
    Public Property VlPreco() As String
        Get
            Return _vlPreco
        End Get
        Set(ByVal Value As String)
            _vlPreco = Value
        End Set
    End Property


#End Region

End Class
