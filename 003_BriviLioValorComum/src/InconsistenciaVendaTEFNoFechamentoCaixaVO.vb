''' <summary>
''' Public-field record that holds abastecimento, TEF transaction, recebimento and cupom numbers and
''' values side by side. It has no logic comparing them, and unset Date fields hold the minimum Date
''' value.
''' </summary>
Public Class InconsistenciaVendaTEFNoFechamentoCaixaVO

    Public DsDivergencia As String
    Public NmPessoa As String
    Public DtAbertura As Date
    Public NoSequencial As Integer
    Public CdAbastecimento As Integer
    Public VlAbastecimento As Decimal
    Public NoTransacaoTEF As Integer
    Public VlTransacao As Decimal
    Public NoRecebimento As Integer
    Public VlRecebimento As Decimal
    Public NoImpressora As Integer
    Public NoCupomFiscal As Integer
    Public DtEmissao As Date
    Public VlRecebimentoCupom As Decimal

End Class
