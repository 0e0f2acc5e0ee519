''' <summary>
''' Holds one line of a sale: the user, invoice type, item number, product code and name, a product
''' group code, the quantity and unit price as Decimal, a CdAbastecimento reference, an entry amount
''' as text, a cash register code, an image as raw bytes, a selection flag and a remark. Nothing
''' computes a line total, so a caller that needs one multiplies QtUnidade by VlUnitVenda itself,
''' for example 2.5 times 4.20 gives 10.50. Each property is a plain field accessor, so the object
''' can be filled in any order.
''' </summary>
Public Class ItemVendaVO


#Region "Atributos"
    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            _cdPessoaUsuaria = value
        End Set
    End Property

    Private _cdTipoNF As Integer
    Public Property CdTipoNF() As Integer
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value As Integer)
            _cdTipoNF = value
        End Set
    End Property

    Private _noItem As Integer
    Public Property NoItem() As Integer
        Get
            Return _noItem
        End Get
        Set(ByVal value As Integer)
            _noItem = value
        End Set
    End Property

    Private _cdProduto As Integer
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            _cdProduto = value
        End Set
    End Property

    Private _nmProduto As String
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            _nmProduto = value
        End Set
    End Property

    Private _CdGrupoProdutoTef As Integer
    Public Property CdGrupoProdutoTef() As Integer
        Get
            Return _CdGrupoProdutoTef
        End Get
        Set(ByVal value As Integer)
            _CdGrupoProdutoTef = value
        End Set
    End Property

    Private _qtUnidade As Decimal
    Public Property QtUnidade() As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(ByVal value As Decimal)
            _qtUnidade = value
        End Set
    End Property

    Private _vlUnitVenda As Decimal
    Public Property VlUnitVenda() As Decimal
        Get
            Return _vlUnitVenda
        End Get
        Set(ByVal value As Decimal)
            _vlUnitVenda = value
        End Set
    End Property

    ''' <summary>
    ''' This Integer defaults to 0, so nothing here tells a line that never had this code set from
    ''' one whose code is 0.
    ''' </summary>
    Private _cdAbastecimento As Integer
    Public Property CdAbastecimento() As Integer
        Get
            Return _cdAbastecimento
        End Get
        Set(ByVal value As Integer)
            _cdAbastecimento = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text while quantity and unit price are Decimal. It is not kept in step with them and
    ''' needs parsing before any arithmetic.
    ''' </summary>
    Private _vlLancamento As String
    Public Property VlLancamento() As String
        Get
            Return _vlLancamento
        End Get
        Set(ByVal value As String)
            _vlLancamento = value
        End Set
    End Property

    Private _cdCaixa As Integer
    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            _cdCaixa = value
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter pass the array reference straight through. Changing the array's
    ''' elements after setting it, or after reading it, changes what this object holds.
    ''' </summary>
    Private _imProduto() As Byte
    Public Property ImProduto() As Byte()
        Get
            Return _imProduto
        End Get
        Set(ByVal value() As Byte)
            _imProduto = value
        End Set
    End Property

#Region " Atributo Auxiliar "
    ''' <summary>
    ''' This Boolean starts False and is not tied to any other property.
    ''' </summary>
    Private _fgSelecionadoAux As Boolean
    Public Property FgSelecionadoAux() As Boolean
        Get
            Return _fgSelecionadoAux
        End Get
        Set(ByVal value As Boolean)
            _fgSelecionadoAux = value
        End Set
    End Property
#End Region

    Private _dsObservacao As String
    Public Property DsObservacao() As String
        Get
            Return _dsObservacao
        End Get
        Set(ByVal value As String)
            _dsObservacao = value
        End Set
    End Property

#End Region

End Class
