''' <summary>
''' One withdrawal (sangria) of a cash session with its receipt type and withdrawal type names
''' (SangriaBP.SangriaAgrupadoTipoRecebimento).
''' </summary>
Public Class SangriaAgrupadoTipoRecebimentoVO

    Public Property CdCaixa As Integer
    Public Property CdPessoaUsuaria As Integer
    Public Property CdSangria As Integer
    Public Property NoSangriaNaoRegistrada As Integer
    ''' <summary>
    ''' CdTipoRecebimento and NoImpressora are Byte, so they hold only 0 to 255, and converting a
    ''' larger value into them raises an overflow.
    ''' </summary>
    Public Property CdTipoRecebimento As Byte
    Public Property CdTipoSangria As Integer
    Public Property NoColetaDeSangria As Integer
    Public Property DtEmissao As Date
    Public Property NoAcertoAbastecimento As Integer
    Public Property NoCoo As Integer
    Public Property NoIdentificacao As Integer
    Public Property NoImpressora As Byte
    Public Property NoLancamentoCaixaGeral As Integer
    ''' <summary>
    ''' The checked value and the withdrawn value are separate Decimals, and the class does not
    ''' compare them.
    ''' </summary>
    Public Property VlConferenciaDeSangria As Decimal
    Public Property VlSangria As Decimal
    Public Property NmTipoRecebimento As String
    Public Property NmTipoSangria As String
    Public Property CdCaixaOrigem As Integer

End Class
