' Checks ChecaInscrEstadual against registrations of several states. Each failing case alters only
' the check digits of a passing one, so together they show the digits are computed, not just the
' layout accepted.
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
        ' ISENTO passes for a known state. The unknown code XX fails even with the same digits
        ' that pass for SP above, so the state decides the rule.
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("MG", "ISENTO"))
        Assert.False(InscricaoEstadual.ChecaInscrEstadual("XX", "110042490114"))
    End Sub

    ''' <summary>
    ''' DF: both check digits (the second over the first); RR: weights 1 to 8, modulo 9; PE's
    ''' 14-digit form: weights 5,4,3,2,1,9,8,7,6,5,4,3,2.
    ''' </summary>
    <Fact>
    Public Sub DFRRePESeguemARegraDoEstado()
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("DF", "07.312345678-42"))
        Assert.False(InscricaoEstadual.ChecaInscrEstadual("DF", "07.312345678-50"))
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("RR", "24123456-8"))
        Assert.True(InscricaoEstadual.ChecaInscrEstadual("PE", "18.3.002.0001234-5"))
    End Sub

End Class
