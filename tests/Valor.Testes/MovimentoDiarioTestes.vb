Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' The validation before the daily closing (FechamentoDiarioBP.MovimentoDiarioValidar, the
''' procedure MovimentoDiario_Validar): a shift of the day still open stops the cash closing and is
''' named among the closing's errors; once it is closed the day passes.
''' </summary>
<Collection("Banco")>
Public Class MovimentoDiarioTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    <Fact>
    Public Sub CaixaAbertoImpedeOFechamentoDoDia()
        Banco.Executar("INSERT INTO Caixa (Cd_PessoaUsuaria, Cd_Caixa, Cd_Funcionario, Dt_Abertura, No_Sequencial, Cd_Situacao) VALUES (1, 9301, 92, '2024-05-20', 1, 1)")
        Dim BP As New FechamentoDiarioBP(Enumerador.ModuloSistema.PontoDeVenda, BancoFixture.Usuario())
        Dim Dia As New Date(2024, 5, 20)

        Dim Erro As Exception = Assert.ThrowsAny(Of Exception)(Sub() BP.MovimentoDiarioValidar(1, Dia, Dia, False, False, True))

        Assert.Contains("CAIXA 9301 DE 92 ABERTO EM 20/05/2024 NÃO FOI FECHADO", Erro.Message)
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Assert.Equal(1, CInt(New SqlCommand("SELECT Count(*) FROM ErroAndamentoFechamentoDiario WHERE Cd_PessoaUsuaria = 1 AND No_Sequencia = 1", cnn).ExecuteScalar()))
        End Using

        Banco.Executar("UPDATE Caixa SET Cd_Situacao = 3 WHERE Cd_Caixa = 9301")
        BP.MovimentoDiarioValidar(1, Dia, Dia, False, False, True)
    End Sub

End Class
