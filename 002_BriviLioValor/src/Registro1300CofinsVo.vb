''' <summary>
''' Plain data holder of six Decimal quantities, an integer CdProduto and a DateTime DtLmc, all
''' auto-implemented with no validation or computed values.
''' </summary>
Public Class Registro1300CofinsVO

    Public Property QtTotEstAbertura As Decimal
    Public Property QtTotVolumeRec As Decimal
    Public Property QtEstoqueFechamento As Decimal
    Public Property QtEstoqueEscritural As Decimal
    Public Property QtVendaDia As Decimal
    Public Property QtVolumeDisp As Decimal
    Public Property CdProduto As Integer
    Public Property DtLmc As DateTime

End Class
