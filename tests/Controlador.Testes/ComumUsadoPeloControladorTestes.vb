Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Conversor
Imports Xunit

''' <summary>
''' Rules of Comum that the Controlador's DALs and BOs rest on: the text of a failed command
''' (every DALSqlServer's ExecuteSqlException) and the CPF/CNPJ check of ClienteBO.
''' </summary>
Public Class ComumUsadoPeloControladorTestes

    <Fact>
    Public Sub ErroDoComandoTrazOSqlComOsValoresDosParametros()
        Dim Comando As New SqlCommand("SELECT * FROM Conexao WHERE IdCliente=@IdCliente AND IdClienteBD=@IdClienteBD AND DsSerie=@DsSerie")
        Comando.Parameters.AddWithValue("@IdCliente", 7)
        Comando.Parameters.AddWithValue("@IdClienteBD", 12)
        Comando.Parameters.AddWithValue("@DsSerie", "O'Neil")
        Assert.Equal("falhou" & vbCrLf & "SELECT * FROM Conexao WHERE IdCliente=7 AND IdClienteBD=12 AND DsSerie='O''Neil'",
                     Comando.MergeSqlEParametro(New Exception("falhou")))
    End Sub

    <Fact>
    Public Sub CpfECnpjConferemOsDigitosVerificadores()
        Assert.True(Validador.CPF.Validar("529.982.247-25"))
        Assert.False(Validador.CPF.Validar("529.982.247-24"))
        Assert.False(Validador.CPF.Validar("111.111.111-11"))
        Assert.True(Validador.CNPJ.Validar("11.222.333/0001-81"))
        Assert.False(Validador.CNPJ.Validar("11.222.333/0001-80"))
    End Sub

End Class
