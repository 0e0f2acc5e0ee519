Imports System.Data.SqlClient
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' A task the controller queues for a station's database (TarefaBD of its BD) is run on
''' that database by ParametroBP.ExecutaQueryTarefaBD and marked concluded. The controller's
''' database is the same stand-in here, reached through the Controlador's FabricaDeDados.
''' </summary>
<Collection("Banco")>
Public Class TarefaBDTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    <Fact>
    Public Sub TarefaPendenteDoBancoERodadaEConcluida()
        Dim DsConexao As String = "Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false"
        Banco.Executar("INSERT INTO Cliente (IdCliente, NmApelido, NoSituacao, NoInterface) VALUES (2300, 'POSTO 2300', 1, 1)")
        Banco.Executar("INSERT INTO BD (IdBD, IdCliente, NmBD) VALUES (2300, 2300, 'BriviLio')")
        Banco.Executar("INSERT INTO Computador (Cd_PessoaUsuaria, Nm_Computador, Ds_Serie) VALUES (1, 'CAIXA23', 'HD23')")
        ' A post of another interface (2, POSTO GARAGEM) whose switch is still pending.
        Banco.Executar("INSERT INTO Cliente (IdCliente, NmApelido, NoSituacao, NoInterface) VALUES (2301, 'GARAGEM 2301', 1, 2)")
        Banco.Executar("INSERT INTO BD (IdBD, IdCliente, NmBD) VALUES (2301, 2301, 'BriviLio')")
        Banco.Executar("INSERT INTO TarefaBD (IdTarefaBD, DsTarefaBD, IcConcluido, IdBD, NoTipoTarefa) VALUES (2301, 'UPDATE COMPUTADOR SET DT_MAXIMAENVIONFEOFFLINE = NULL', 0, 2301, 2)")
        Dim ConexaoDoControlador = BancoDeDados.ObterConexaoDoControlador
        BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, Ds) Controlador.FabricaDeDados.ObterConexao(NmControlador, DsConexao)
        Try
            ' The controller puts the NFC-e of its posts (interface 1) offline for 90 minutes.
            Call New Controlador.TarefaBDBP(BancoFixture.Usuario()).IncluirTarefaEmLote(1, 1, 90)
            ' The station's database also keeps a switch it concluded ten days ago.
            Banco.Executar("INSERT INTO TarefaBD (IdTarefaBD, DsTarefaBD, IcConcluido, DtConclusao, IdBD, NoTipoTarefa) VALUES (2399, 'UPDATE COMPUTADOR SET DT_MAXIMAENVIONFEOFFLINE = NULL', 1, DATEADD(DAY, -10, GETDATE()), 2300, 2)")
            Contexto.IdBD = 2300
            Call New ParametroBP(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario()).ExecutaQueryTarefaBD()
        Finally
            BancoDeDados.ObterConexaoDoControlador = ConexaoDoControlador
            Contexto.IdBD = 0
        End Try

        Using cnn As New SqlConnection(DsConexao)
            cnn.Open()
            Dim Minutos As Object = New SqlCommand("SELECT DATEDIFF(MINUTE, GETDATE(), Dt_MaximaEnvioNfeOffLine) FROM Computador WHERE Nm_Computador = 'CAIXA23'", cnn).ExecuteScalar()
            Assert.InRange(CInt(Minutos), 89, 90)
            Assert.Equal(True, New SqlCommand("SELECT IcConcluido FROM TarefaBD WHERE IdBD = 2300", cnn).ExecuteScalar())
            Assert.Equal(10, CInt(New SqlCommand("SELECT DATEDIFF(DAY, DtConclusao, GETDATE()) FROM TarefaBD WHERE IdTarefaBD = 2399", cnn).ExecuteScalar()))
            Assert.Equal(False, New SqlCommand("SELECT IcConcluido FROM TarefaBD WHERE IdTarefaBD = 2301", cnn).ExecuteScalar())
        End Using
    End Sub

End Class
