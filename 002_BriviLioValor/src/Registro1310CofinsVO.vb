''' <summary>
''' Carries one record's stock quantities and two integer codes as plain read-write properties. Each
''' getter returns its private field and each setter stores the value unchanged, so no quantity is
''' checked, rounded or computed from another.
''' </summary>
Public Class Registro1310CofinsVO


    Private _QtEstoque As Decimal

    Public Property QtEstoque() As Decimal
        Get
            Return _QtEstoque
        End Get
        Set(ByVal value As Decimal)
            _QtEstoque = value
        End Set
    End Property

    Private _QtEstoqueEscritural As Decimal

    Public Property QtEstoqueEscritural() As Decimal
        Get
            Return _QtEstoqueEscritural
        End Get
        Set(ByVal value As Decimal)
            _QtEstoqueEscritural = value
        End Set
    End Property

    ''' <summary>
    ''' NoTanque is an Integer, unlike the Decimal quantities around it, so it holds whole numbers
    ''' only and reads 0 until set.
    ''' </summary>
    Private _NoTanque As Integer

    Public Property NoTanque() As Integer
        Get
            Return _NoTanque
        End Get
        Set(ByVal value As Integer)
            _NoTanque = value
        End Set
    End Property

    Private _QtEstoqueAnt As Decimal

    Public Property QtEstoqueAnt() As Decimal
        Get
            Return _QtEstoqueAnt
        End Get
        Set(ByVal value As Decimal)
            _QtEstoqueAnt = value
        End Set
    End Property

    Private _QtEntradas As Decimal

    Public Property QtEntradas() As Decimal
        Get
            Return _QtEntradas
        End Get
        Set(ByVal value As Decimal)
            _QtEntradas = value
        End Set
    End Property

    ''' <summary>
    ''' QtEstoqueDisponivel is stored, not derived. After QtEstoqueAnt is set to 10 and QtEntradas
    ''' to 5, this still reads 0 until a caller assigns it, so callers must keep the quantities
    ''' consistent themselves.
    ''' </summary>
    Private _QtEstoqueDisponivel As Decimal

    Public Property QtEstoqueDisponivel() As Decimal
        Get
            Return _QtEstoqueDisponivel
        End Get
        Set(ByVal value As Decimal)
            _QtEstoqueDisponivel = value
        End Set
    End Property

    Private _QtSaidas As Decimal

    Public Property QtSaidas() As Decimal
        Get
            Return _QtSaidas
        End Get
        Set(ByVal value As Decimal)
            _QtSaidas = value
        End Set
    End Property

    Private _CdSisTubulacao As Integer

    Public Property CdSisTubulacao() As Integer
        Get
            Return _CdSisTubulacao
        End Get
        Set(ByVal value As Integer)
            _CdSisTubulacao = value
        End Set
    End Property

End Class
