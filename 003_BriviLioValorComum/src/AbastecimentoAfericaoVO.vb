''' <summary>
''' Plain mutable record of twelve values, each with a private backing field and a property that
''' stores and returns it. No accessor holds any logic, so each getter returns exactly what its
''' setter last stored, and no property is checked against or computed from another. Fields that are
''' never set keep their type defaults: zero for the numeric codes, readings and amounts, Nothing
''' for the strings, and the minimum Date value for DtTermino.
''' </summary>
Public Class AbastecimentoAfericaoVO

    Private _cdBico As Integer
    Private _cdSisTubulacao As Integer
    Private _dsBico As String
    ''' <summary>
    ''' Both encerrante readings are Long rather than Integer, so they can exceed Integer's upper
    ''' bound of 2,147,483,647. Nothing here checks that the closing reading is at least the
    ''' previous one.
    ''' </summary>
    Private _noEncerranteFechamento As Long
    Private _noEncerranteAnterior As Long
    Private _qtLitros As Decimal
    Private _vlPreco As Decimal
    ''' <summary>
    ''' VlTotal is stored on its own, and no code here multiplies QtLitros by VlPreco. Setting
    ''' QtLitros to 10 and VlPreco to 5.50 leaves VlTotal at 0 until 55.00 is assigned to it as
    ''' well.
    ''' </summary>
    Private _vlTotal As Decimal
    Private _cdProduto As Integer
    Private _nmProduto As String
    Private _cdUnidade As String
    Private _dtTermino As Date

    Public Property CdBico() As Integer
        Get
            Return _cdBico
        End Get
        Set(value As Integer)
            _cdBico = value
        End Set
    End Property

    Public Property CdSisTubulacao() As Integer
        Get
            Return _cdSisTubulacao
        End Get
        Set(value As Integer)
            _cdSisTubulacao = value
        End Set
    End Property

    Public Property DsBico() As String
        Get
            Return _dsBico
        End Get
        Set(value As String)
            _dsBico = value
        End Set
    End Property

    Public Property NoEncerranteFechamento() As Long
        Get
            Return _noEncerranteFechamento
        End Get
        Set(value As Long)
            _noEncerranteFechamento = value
        End Set
    End Property

    Public Property NoEncerranteAnterior() As Long
        Get
            Return _noEncerranteAnterior
        End Get
        Set(value As Long)
            _noEncerranteAnterior = value
        End Set
    End Property

    Public Property QtLitros() As Decimal
        Get
            Return _qtLitros
        End Get
        Set(ByVal value As Decimal)
            _qtLitros = value
        End Set
    End Property

    Public Property VlPreco() As Decimal
        Get
            Return _vlPreco
        End Get
        Set(ByVal value As Decimal)
            _vlPreco = value
        End Set
    End Property

    Public Property VlTotal() As Decimal
        Get
            Return _vlTotal
        End Get
        Set(ByVal value As Decimal)
            _vlTotal = value
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            _cdProduto = value
        End Set
    End Property

    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(value As String)
            _nmProduto = value
        End Set
    End Property

    Public Property CdUnidade() As String
        Get
            Return _cdUnidade
        End Get
        Set(value As String)
            _cdUnidade = value
        End Set
    End Property

    Public Property DtTermino() As Date
        Get
            Return _dtTermino
        End Get
        Set(value As Date)
            _dtTermino = value
        End Set
    End Property

End Class
