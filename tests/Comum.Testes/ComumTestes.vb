Imports BriviLio.Valor.Comum.Impressora
Imports Xunit

Public Class ComumTestes

    ''' <summary>
    ''' The transfer slip's TOTAL row shows the overall cheque total,
    ''' grouped by thousands.
    ''' </summary>
    <Fact>
    Public Sub MensagemTransferirChequeTrocoTotalizaTodosOsCheques()
        Dim DsSlip As String = Mensagem.MensagemTransferirChequeTroco(5, "ANA", "JOSE", 1, 10, 11, 2, 1000D, 5, 5000D,
                                                                      "POSTO", "1", "2", Nothing, Nothing, "RUA", "CIDADE")
        Assert.Contains("|00002| 1.000,00|    2.000,00|", DsSlip)
        Assert.Contains("|TOTAL     |      |00005|         |    5.000,00|", DsSlip)
    End Sub

End Class
