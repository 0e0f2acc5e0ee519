Imports BriviLio.Valor.Comum.Seguranca
Imports Xunit

Public Class CriptoTestes

    <Fact>
    Public Sub CriptografarEDesCriptografarDevolvemOTextoOriginal()
        Dim DsCifrado As String = Cripto.Criptografar("Data Source=127.0.0.1,1433", "chave")
        Assert.NotEqual("Data Source=127.0.0.1,1433", DsCifrado)
        Assert.Equal("Data Source=127.0.0.1,1433", Cripto.DesCriptografar(DsCifrado, "chave"))
    End Sub

End Class
