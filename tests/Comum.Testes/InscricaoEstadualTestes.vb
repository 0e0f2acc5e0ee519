Imports BriviLio.Valor.Comum.Validador
Imports Xunit

Public Class InscricaoEstadualTestes

    <Fact>
    Public Sub AceitaInscricaoComDigitosCertosERecusaComDigitoErrado()
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("SP", "110.042.490.114"))
        Assert.False(InscricaoEstadual.ChecaInscrEstadual("SP", "110.042.490.115"))
    End Sub

    <Fact>
    Public Sub IsentoEhAceitoEUFDesconhecidaNao()
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("MG", "ISENTO"))
        Assert.False(InscricaoEstadual.ChecaInscrEstadual("XX", "110042490114"))
    End Sub

End Class
