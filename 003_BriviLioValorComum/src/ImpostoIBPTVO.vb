''' <summary>
''' Public-field record of four integer codes and four Decimal rates, with no methods or range
''' checks.
''' </summary>
Public Class ImpostoIBPTVO

    Public CdUF As Integer
    Public CdNCM As Integer
    Public NoEx As Integer
    Public NoTipo As Integer
    Public TxAliquotaFederalSeProdutoNacional As Decimal
    Public TxAliquotaFederalSeProdutoImportado As Decimal
    Public TxAliquotaEstadual As Decimal
    Public TxAliquotaMunicipal As Decimal

End Class
