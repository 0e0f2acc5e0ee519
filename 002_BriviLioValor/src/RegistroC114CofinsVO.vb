''' <summary>
''' Identifies one fiscal receipt by printer series, printer number, receipt number and issue date,
''' each held in a private field behind an unvalidated read-write property.
''' </summary>
Public Class RegistroC114CofinsVO


    Private _NoSerie As String

    Public Property NoSerie() As String
        Get
            Return _NoSerie
        End Get
        Set(ByVal value As String)
            _NoSerie = value
        End Set
    End Property

    Private _NoImpressora As Integer

    Public Property NoImpressora() As Integer
        Get
            Return _NoImpressora
        End Get
        Set(ByVal value As Integer)
            _NoImpressora = value
        End Set
    End Property

    Private _NoCupomFiscal As Integer

    Public Property NoCupomFiscal() As Integer
        Get
            Return _NoCupomFiscal
        End Get
        Set(ByVal value As Integer)
            _NoCupomFiscal = value
        End Set
    End Property

    ''' <summary>
    ''' DtEmissao reads Date.MinValue until assigned, and any time part passed in is kept.
    ''' </summary>
    Private _DtEmissao As Date

    Public Property DtEmissao() As Date
        Get
            Return _DtEmissao
        End Get
        Set(ByVal value As Date)
            _DtEmissao = value
        End Set
    End Property

End Class
