' Tests tank gauges of company 3020/3021. In the first fact, a tank file is written and pointed to
' by EZCLIENT_TANQUES, and the gauge, piping and tank rows are inserted. A gauge BP bound to its
' own connection is then built by briefly swapping BancoDeDados.ObterConexaoDoModulo. MedirTanque
' runs on a background task while the test thread answers its queued messages until it succeeds.
' The readings are then checked in MedicaoDeTanque over a separate connection. The second fact
' edits a gauge and one reading, then reads both back.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' A station of its own (company 3020) measures its two tanks through an EZTEC gauge
''' (model 2): MedidorDeTanqueBP.MedirTanque queues a message per tank and waits; the gauge's
''' program, on its own connection as in its own process, answers them from the EZClient
''' stand-in (AtenderMesangeModuloSistema), and MedirTanque stores a reading per tank.
''' </summary>
<Collection("Banco")>
Public Class MedidorDeTanqueTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
        Contexto.NoTipoBD = Enumerador.TipoBD.SqlServer
    End Sub

    <Fact>
    Public Sub MedirTanqueGuardaAsMedicoesDosTanques()
        ' Each line describes one tank. The fifth field (12345.67, 8765.43) is the volume that the
        ' assertion below expects as Qt_Litros.
        Dim Tanques As String = Path.Combine(Banco.Pasta, "EZClient3020.tanques")
        File.WriteAllLines(Tanques, {"1;TANQUE 01;10;15000;12345.67;25.5;1200;0;0", "2;TANQUE 02;11;20000;8765.43;24.0;900;0;0"})
        Environment.SetEnvironmentVariable("EZCLIENT_TANQUES", Tanques)
        ' The gauge is registered under this machine's name, the same name passed to
        ' AtenderMesangeModuloSistema.
        Banco.Executar("INSERT INTO MedidorDeTanque (Cd_MedidorDeTanque, Cd_PessoaUsuaria, Cd_ModeloMedidorDeTanque, Nm_Computador, No_IP) VALUES (3020, 3020, 2, '" & Environment.MachineName & "', '127.0.0.1')")
        Banco.Executar("INSERT INTO SisTubulacao (Cd_PessoaUsuaria, Cd_SisTubulacao, Nm_SisTubulacao, Cd_Produto) VALUES (3020, 1, 'GASOLINA', 10)")
        Banco.Executar("INSERT INTO Tanque (Cd_PessoaUsuaria, No_Tanque, Cd_SisTubulacao, Cd_Produto) VALUES (3020, 1, 1, 10), (3020, 2, 1, 10)")
        ' The original factory is kept so it can be put back right after the gauge-side BP is
        ' built.
        Dim ObterConexao As Func(Of Enumerador.ModuloSistema, String, Common.DbConnection) = BancoDeDados.ObterConexaoDoModulo
        ' Only a BP constructed while this lambda is in place gets its own new SqlConnection to
        ' the fixture's port, like a separate process.
        BancoDeDados.ObterConexaoDoModulo = Function(Modulo, DsConexao) New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x")
        Dim Medidor As New MedidorDeTanqueBP(Enumerador.ModuloSistema.VALOR, BancoFixture.Usuario())
        ' Restored before BP is built, so the measuring side uses the normal connection.
        BancoDeDados.ObterConexaoDoModulo = ObterConexao
        Dim BP As New MedidorDeTanqueBP(Enumerador.ModuloSistema.VALOR, BancoFixture.Usuario())

        ' Both programs run under pt-BR, as on the station's machines.
        Dim Medicao As Task(Of List(Of MedicaoDeTanqueBO)) = Task.Run(Function()
                                                                          ' The culture is per thread, so the task sets pt-BR
                                                                          ' itself.
                                                                          Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
                                                                          ' MedirTanque waits for answers to its messages, so
                                                                          ' it must run off the thread that answers them.
                                                                          Return BP.MedirTanque(3020, 3020, 0)
                                                                      End Function)
        Dim CulturaAnterior As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-BR")
        Try
            ' Polls every 200 ms. The loop also stops once the task has completed, for example by
            ' throwing.
            Do Until Medidor.AtenderMesangeModuloSistema(Medidor.Obter(3020, 3020), 3020, Environment.MachineName) OrElse Medicao.IsCompleted
                Thread.Sleep(200)
            Loop
        Finally
            Thread.CurrentThread.CurrentCulture = CulturaAnterior
        End Try

        ' Result waits for the task and rethrows its failure wrapped in an AggregateException.
        Assert.Equal(2, Medicao.Result.Count)
        ' An unpooled connection reads the committed rows independently of both BPs.
        Using cnn As New SqlConnection("Data Source=127.0.0.1," & Banco.Porta & ";Initial Catalog=BriviLio;User ID=sa;Password=x;Pooling=false")
            cnn.Open()
            Dim Medicoes As New List(Of String)
            Using Leitor As SqlDataReader = New SqlCommand("SELECT No_Tanque, Qt_Litros FROM MedicaoDeTanque WHERE Cd_PessoaUsuaria = 3020 ORDER BY No_Tanque", cnn).ExecuteReader()
                Do While Leitor.Read()
                    ' Invariant formatting gives "12345.67" whatever the thread's culture.
                    Medicoes.Add(Leitor.GetInt32(0) & ":" & Leitor.GetDecimal(1).ToString("0.00", Globalization.CultureInfo.InvariantCulture))
                Loop
            End Using
            Assert.Equal({"1:12345.67", "2:8765.43"}, Medicoes)
        End Using
        ' DispositivosTestes reads the gauge's answered messages of this machine.
        Banco.Executar("DELETE FROM MensagemModuloSistema WHERE Nm_ModuloSistema = 'MedidorDeTanque'")
    End Sub

    ''' <summary>
    ''' A gauge's address (MedidorDeTanqueBP.Alterar), which keeps its port, and one of its stored
    ''' tank readings (MedicaoDeTanqueBP.Salvar in Alterar mode) are edited, and both are saved.
    ''' </summary>
    <Fact>
    Public Sub AlterarMedidorEMedicaoDeTanqueGravaAsMudancas()
        ' Port 4001 is set here so the check below can show that Alterar keeps it.
        Banco.Executar("INSERT INTO MedidorDeTanque (Cd_MedidorDeTanque, Cd_PessoaUsuaria, Cd_ModeloMedidorDeTanque, Nm_Computador, No_IP, No_PortaMedidor) VALUES (3021, 3021, 2, 'POSTO3021', '127.0.0.1', 4001)")
        Banco.Executar("INSERT INTO MedicaoDeTanque (Cd_MedicaoDeTanque, Cd_MedidorDeTanque, Cd_PessoaUsuaria, Dt_MedicaoDoTanque, No_Tanque, Qt_Litros) VALUES (3021, 3021, 3021, '2024-05-10', 1, 100)")
        Dim Medidores As New MedidorDeTanqueBP(Enumerador.ModuloSistema.VALOR, BancoFixture.Usuario())
        Dim Medicoes As New MedicaoDeTanqueBP(Enumerador.ModuloSistema.Gestor, BancoFixture.Usuario())

        Try
            Dim Medidor As MedidorDeTanqueBO = Medidores.Obter(3021, 3021)
            Medidor.NoIP = "127.0.0.2"
            ' Only the IP changed; the port comes back unchanged from the database.
            Medidores.Alterar(Medidor)
            Dim Medicao As MedicaoDeTanqueBO = Medicoes.Obter(3021, 3021, 3021)
            Medicao.QtLitros = 200
            Medicao.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
            Medicoes.Salvar(Medicao)

            Dim Gravado As MedidorDeTanqueBO = Medidores.Obter(3021, 3021)
            Assert.Equal({"127.0.0.2", "4001"}, {Gravado.NoIP, Gravado.NoPortaMedidor})
            Assert.Equal(200D, Medicoes.Obter(3021, 3021, 3021).QtLitros)
        Finally
            ' The readings are removed before their gauge, the reverse of the insert order.
            Banco.Executar("DELETE FROM MedicaoDeTanque WHERE Cd_PessoaUsuaria = 3021")
            Banco.Executar("DELETE FROM MedidorDeTanque WHERE Cd_PessoaUsuaria = 3021")
        End Try
    End Sub

End Class
