''' <summary>
''' Public-field record that mixes Boolean flags, Decimal quantities and strings, with no methods.
''' DtLmc is a String, so no date checking happens when it is set. QtEstoque is an Integer while the
''' other quantities are Decimal, so it can hold only whole numbers.
''' </summary>
Public Class DiferencaLMCVO

    Public IcCancelado As Boolean
    Public IcAjustarDiferencaLMC As Boolean
    Public NmProduto As String
    Public DtLmc As String
    Public QtEstoqueEscritural As Decimal
    Public QtEstoqueFechamento As Decimal
    Public CdSisTubulacao As Integer
    Public DsTanques As String
    Public QtDiferenca As Decimal
    Public QtEstoque As Integer
    Public QtDiferencaConstatada As Decimal
    Public QtDifrencaPermitida As Decimal
    Public QtDiferencaAConsiderar As Decimal
    Public QtEstoqueSisTubulacaoAntesAlteracao As Decimal
    Public IcDiferencaMenorQuePermitido As Boolean
    Public IcIgnorarEstoqueAcimaCapacidadeTanque As Boolean
    Public IcPerguntarDiferencaAcimaPermitido As Boolean
    Public DsJustifivativaQueJaExistia As String
    Public DsJustificativa As String

End Class
