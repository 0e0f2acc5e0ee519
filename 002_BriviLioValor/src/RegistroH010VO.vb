''' <summary>
''' Movimentação do estoque Registro H010
''' </summary>
Public Class RegistroH010VO

    ''' <summary>
    ''' Every property here is a plain field pair: setters store the value as given, with no
    ''' validation, no change flag and no database link, unlike the business objects that track
    ''' edits.
    ''' </summary>
    Private _cdProduto As Integer
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            _cdProduto = value
        End Set
    End Property

    Private _cdUnidade As String
    Public Property CdUnidade() As String
        Get
            Return _cdUnidade
        End Get
        Set(ByVal value As String)
            _cdUnidade = value
        End Set
    End Property

    ''' <summary>
    ''' Stock quantity is Decimal here, while TanqueBO holds its QtEstoque as Double, so moving a
    ''' value between them converts the type.
    ''' </summary>
    Private _qtEstoque As Decimal
    Public Property QtEstoque() As Decimal
        Get
            Return _qtEstoque
        End Get
        Set(ByVal value As Decimal)
            _qtEstoque = value
        End Set
    End Property

    Private _vlCustoMedio As Decimal
    Public Property VlCustoMedio() As Decimal
        Get
            Return _vlCustoMedio
        End Get
        Set(ByVal value As Decimal)
            _vlCustoMedio = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class derives or checks this total against QtEstoque and VlCustoMedio;
    ''' callers fill it themselves.
    ''' </summary>
    Private _vlTotalItem As Decimal
    Public Property VlTotalItem() As Decimal
        Get
            Return _vlTotalItem
        End Get
        Set(ByVal value As Decimal)
            _vlTotalItem = value
        End Set
    End Property

    Private _cdContaGerencialEstoque As String
    Public Property CdContaGerencialEstoque() As String
        Get
            Return _cdContaGerencialEstoque
        End Get
        Set(ByVal value As String)
            _cdContaGerencialEstoque = value
        End Set
    End Property

    Private _noSitTributaria As String
    Public Property NoSitTributaria() As String
        Get
            Return _noSitTributaria
        End Get
        Set(ByVal value As String)
            _noSitTributaria = value
        End Set
    End Property

End Class
