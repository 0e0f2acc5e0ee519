' Two round trips on helper code: text encrypted with a key must differ from its input and decrypt
' back to it with the same key. Two files whose contents differ only in accented letters must not
' compare equal.
Imports BriviLio.Valor.Comum.Seguranca
Imports Xunit

Public Class CriptoTestes

    <Fact>
    Public Sub CriptografarEDesCriptografarDevolvemOTextoOriginal()
        Dim DsCifrado As String = Cripto.Criptografar("Data Source=127.0.0.1,1433", "chave")
        Assert.NotEqual("Data Source=127.0.0.1,1433", DsCifrado)
        Assert.Equal("Data Source=127.0.0.1,1433", Cripto.DesCriptografar(DsCifrado, "chave"))
    End Sub

    ''' <summary>
    ''' Files that differ only in accented letters are not equal.
    ''' </summary>
    <Fact>
    Public Sub CompararAquivoDistingueArquivosQueDiferemEmAcentos()
        Dim DsArq1 As String = IO.Path.GetTempFileName(), DsArq2 As String = IO.Path.GetTempFileName()
        ' WriteAllText writes UTF-8 without a byte-order mark, so both files have the same length
        ' and differ only in the bytes of one accented letter.
        IO.File.WriteAllText(DsArq1, "ação")
        IO.File.WriteAllText(DsArq2, "açõo")
        Assert.False(BriviLio.Valor.Comum.MD5DeArquivo.CompararAquivo(DsArq1, DsArq2))
    End Sub

End Class
