Imports BriviLio.Valor.Comum.Validador
Imports Xunit

Public Class InscricaoEstadualTOeProdutorSPTestes

    ''' <summary>
    ''' The check digits of Tocantins (11 digits, weights 9 to 2 over digits 1-2
    ''' and 5-10) and of the São Paulo rural producer ("P" + 12 digits, weights 1, 3, 4, 5, 6, 7, 8,
    ''' 10 over the eight digits after the P, the digit in the tenth place).
    ''' </summary>
    <Fact>
    Public Sub TocantinsEProdutorRuralDeSaoPauloConferemODigito()
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("TO", "29.01.022783-6"))
        Assert.False(InscricaoEstadual.ChecaInscrEstadual("TO", "29.01.022783-7"))
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("SP", "P-01100424.3/002"))
        Assert.False(InscricaoEstadual.ChecaInscrEstadual("SP", "P-01100424.4/002"))
    End Sub

End Class
