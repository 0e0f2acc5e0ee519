' Integration tests for the controller's BP classes, all on one database shared by the collection.
' Each test seeds the rows its BP reads with direct SQL, writes through the BP's Novo and Incluir,
' then reads back through Consultar or a dedicated query. Where several rows are expected, it
' compares sorted projections so the order the queries return doesn't matter. Every BP is built
' with the fixture's controller user, whose group holds the rights the BPs check.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports Xunit

''' <summary>
''' Rows stored through each BP's own Incluir come back from its queries, on the controller
''' database: a client (Cliente), its device (Dispositivo, with the Conexao that names it by disk
''' serial), its database (BD) and the module (ModuloSistema), which the queries join. Each test
''' keeps to its own client (IdCliente 1 to 8, and 8000 to 8999) and the rows that hang from it.
''' </summary>
<Collection("Controlador")>
Public Class ConsultasDoControladorTestes

    ''' <summary>
    ''' One instance for the whole collection; rows a test inserts stay for the tests after it,
    ''' which is why each test keeps to its own ids.
    ''' </summary>
    Private ReadOnly _banco As ControladorBancoFixture

    ''' <summary>
    ''' xUnit creates this class once per test and passes the same collection fixture each time.
    ''' </summary>
    Public Sub New(ByVal Banco As ControladorBancoFixture)
        _banco = Banco
        ' Before each test, this clears Contexto's cached user and group and points
        ' BancoDeDados.ObterConexaoDoControlador at this database, which ConexaoBPTestes may have
        ' pointed elsewhere.
        _banco.Preparar()
    End Sub

    Private Sub Cliente(ByVal IdCliente As Integer)
        ' The apelido is 'POSTO n', which later LIKE filters and NmApelido assertions match, so
        ' that prefix must stay as it is.
        _banco.Executar("INSERT INTO Cliente (IdCliente, NmApelido, NmCliente, NoPortaHospedado, NoSituacao, NoInterface) VALUES (" & IdCliente & ", 'POSTO " & IdCliente & "', 'POSTO " & IdCliente & " LTDA', 1500, 1, 1)")
    End Sub

    <Fact>
    Public Sub BackupsIncluidosVoltamNaConsultaENaConfiguracao()
        Cliente(1)
        _banco.Executar("INSERT INTO Dispositivo (IdDispositivo, IdCliente, NmDispositivo, DsSerie) VALUES (1, 1, 'CAIXA01', 'HD123')")
        _banco.Executar("INSERT INTO Dispositivo (IdDispositivo, IdCliente, NmDispositivo, DsSerie) VALUES (2, 1, 'SERVIDOR', 'HD456')")
        ' Gives device 2 the same serial HD456 and name SERVIDOR that the file-based insert below
        ' receives as its last arguments.
        _banco.Executar("INSERT INTO Conexao (IdConexao, IdDispositivo, NmDispositivo, DsSerieHD) VALUES (1, 2, 'SERVIDOR', 'HD456')")
        Dim BP As New BackupsBP(ControladorBancoFixture.Usuario())
        Dim Backup As BackupsBO = BP.Novo()
        Backup.IdCliente = 1
        Backup.IdDispositivo = 1
        Backup.NmBD = "BriviLio"
        Backup.DsCaminhoBackupLocal = "C:\Backup"
        BP.Incluir(Backup)
        ' The second backup row, given as loose arguments; the assertions below require it to land
        ' on device 2 with local path D:\Backup.
        BP.InserirDadosNaTabelaBackupComBaseNoArquivoLocal(0, 1, 0, 2, "D:\Backup", "E:\Espelho", "", "SQLEXPRESS", "Retaguarda", "HD456", "SERVIDOR")

        Dim Lista = BP.Consultar(IdCliente:=1)
        ' One row comes from Incluir and one from the file-based insert; sorting makes the
        ' comparison independent of query order.
        Assert.Equal({"CAIXA01 C:\Backup", "SERVIDOR D:\Backup"}, Lista.Select(Function(b) b.NmDispositivo & " " & b.DsCaminhoBackupLocal).OrderBy(Function(s) s))
        Dim Configuracao = BP.ObterConfiguracaoBackup(IdCliente:=1)
        ' One configuration per backup row, each joined to client 1's apelido.
        Assert.Equal(2, Configuracao.Count)
        Assert.All(Configuracao, Sub(c) Assert.Equal("POSTO 1", c.NmApelido))

        ' Another database of the same client and device gets a row of its own.
        BP.InserirDadosNaTabelaBackupComBaseNoArquivoLocal(0, 1, 0, 2, "D:\Backup", "E:\Espelho", "", "SQLEXPRESS", "Fidelidade", "HD456", "SERVIDOR")
        ' Filtering by device 2 returns both databases, so the second call added a row instead of
        ' overwriting Retaguarda's.
        Assert.Equal({"Fidelidade", "Retaguarda"}, BP.Consultar(IdCliente:=1, IdDispositivo:=2).Select(Function(b) b.NmBD).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub TarefasIncluidasFicamPendentesAoLadoDasQueJaEsperavam()
        Cliente(2)
        _banco.Executar("INSERT INTO BD (IdBD, IdCliente, NmBD) VALUES (5, 2, 'BriviLio')")
        ' Three tasks already waiting (IcConcluido 0) on database 5, each of a different task
        ' type.
        _banco.Executar("INSERT INTO TarefaBD (IdTarefaBD, DsTarefaBD, IcConcluido, IdBD, NoTipoTarefa) VALUES (1, 'SELECT 1', 0, 5, 1), (2, 'SELECT 2', 0, 5, 2), (3, 'SELECT 3', 0, 5, 3)")
        Dim BP As New TarefaBDBP(ControladorBancoFixture.Usuario())
        For Each Ds As String In {"SELECT 4", "SELECT 5"}
            Dim Tarefa As TarefaBDBO = BP.Novo()
            Tarefa.IdBD = 5
            Tarefa.NoTipoTarefa = 1
            Tarefa.DsTarefaBD = Ds
            BP.Incluir(Tarefa)
        Next

        ' The seeded tasks and the two added through Incluir come back together: five texts,
        ' sorted before comparing.
        Assert.Equal({"SELECT 1", "SELECT 2", "SELECT 3", "SELECT 4", "SELECT 5"}, BP.Consultar(5, 0).Select(Function(t) t.DsTarefaBD).OrderBy(Function(t) t))
        ' A client with no rows yields an empty list; Assert.Empty would throw on Nothing.
        Assert.Empty(BP.Consultar(IdCliente:=99))
    End Sub

    <Fact>
    Public Sub MonitoramentoIncluidoVoltaComOsMinutosDaUltimaSincronizacao()
        Cliente(3)
        Dim BP As New MonitoramentoBP(ControladorBancoFixture.Usuario())
        Dim Monitoramento As MonitoramentoBO = BP.Novo()
        Monitoramento.IdCliente = 3
        ' Ninety minutes back gives '1 HORAS' in the listing and 90 in the sync query, so the
        ' listing keeps only whole hours and drops the other 30 minutes. Both assertions assume
        ' the queries run within a minute of this line.
        Monitoramento.DtUltimaSincronizacao = Date.Now.AddMinutes(-90)
        BP.Incluir(Monitoramento)

        Dim Lista = BP.Consultar(IdCliente:=3)
        Assert.Equal("1 HORAS", Assert.Single(Lista).MinutoSincronizacao)
        Dim Sincronizacao = BP.MonitoramentoSincronizacao(3)
        Assert.True(Sincronizacao.IcUtilizaSincronizacao)
        Assert.Equal(90, Sincronizacao.QtMinutosUltimaSincronizacao)
    End Sub

    <Fact>
    Public Sub ConexaoIncluidaVoltaNaConsultaDoTerminal()
        Cliente(4)
        _banco.Executar("INSERT INTO Dispositivo (IdDispositivo, IdCliente, NmDispositivo, DsSerie) VALUES (4, 4, 'POS01', 'HD789')")
        _banco.Executar("INSERT INTO BD (IdBD, IdCliente, NmBD, NmFantasiaCliente) VALUES (6, 4, 'BriviLio', 'POSTO 4')")
        ' Module 16 must equal Enumerador.ModuloSistema.ValorPosSitef, set on the connection
        ' below, and the 16 passed to ConsultarConexao.
        _banco.Executar("INSERT INTO ModuloSistema (IdModuloSistema, NmModuloSistema) VALUES (16, 'VALOR POS SITEF')")
        Dim BP As New ConexaoBP(ControladorBancoFixture.Usuario())
        Dim Conexao As ConexaoBO = BP.Novo()
        Conexao.IdModuloSistema = Enumerador.ModuloSistema.ValorPosSitef
        Conexao.IdBD = 6
        Conexao.CdPessoaUsuaria = 1
        Conexao.NoTipoConexao = 1
        Conexao.IdDispositivo = 4
        ' Incluir returns the new IdConexao, which the terminal lookup must give back.
        Dim IdConexao As Integer = BP.Incluir(Conexao)

        ' As the POS web app looks its connection up: module, machine name and disk serial.
        Dim Lista = BP.ConsultarConexao(0, 0, 16, 0, "POS01", "HD789", "", "")
        ' Single also fails if POS01 with HD789 matched more than one connection.
        Assert.Equal(IdConexao, Assert.Single(Lista).IdConexao)
        ' The trade name comes from the BD row with IdBD 6, the database the connection was given.
        Assert.Equal("POSTO 4", Lista(0).NmFantasiaClienteBD)

        ' Right after those good sign-ins, the same user with another password is refused.
        Dim SenhaErrada As New UsuarioVO With {.NmUsuario = ControladorBancoFixture.NmUsuario, .DsSenha = "FEDCBA9876543210FEDCBA9876543210"}
        ' Same user name as the fixture's, with a password of the same length but other digits.
        ' Contexto still holds the user from the sign-ins above, and the refusal shows that cached
        ' user doesn't let a wrong password through.
        Assert.Throws(Of LoginException)(Sub() Call New ConexaoBP(SenhaErrada).Novo())
    End Sub

    <Fact>
    Public Sub TarefasComAnexoVoltamNaConsulta()
        Dim BP As New TarefaBP(ControladorBancoFixture.Usuario())
        Dim Anexos As New AnexoTarefaBP(ControladorBancoFixture.Usuario())
        ' The attachment travels as Base64 text in ByArquivo and must come back unchanged.
        Dim Arquivo As String = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("SELECT * FROM Parametro -- script da tarefa"))
        For Each Titulo As String In {"ATUALIZAR POSTO 5", "REINDEXAR POSTO 5"}
            Dim Tarefa As TarefaBO = BP.Novo()
            Tarefa.DsTituloTarefa = Titulo
            Tarefa.DsTarefa = "Tarefa de suporte"
            Dim Anexo As AnexoTarefaBO = Anexos.Novo()
            ' Incluir returns the new IdTarefa, which ties the attachment to its task.
            Anexo.IdTarefa = BP.Incluir(Tarefa)
            Anexo.NmArquivo = Titulo & ".sql"
            Anexo.ByArquivo = Arquivo
            Anexo.HrAnexoTarefa = Date.Now
            Anexos.Incluir(Anexo)
        Next

        ' '%POSTO 5' is a LIKE pattern matching titles that end in 'POSTO 5', as both of these do.
        For Each Tarefa In BP.Consultar(DsTituloTarefa:="%POSTO 5")
            ' Joined with no separator, the result equals one name and content pair only if the
            ' task has exactly its own single attachment.
            Assert.Equal(Tarefa.DsTituloTarefa & ".sql " & Arquivo, String.Join("", Anexos.Consultar(IdTarefa:=Tarefa.IdTarefa).Select(Function(a) a.NmArquivo & " " & a.ByArquivo)))
        Next
        ' Counted separately because an empty result would let the loop above pass without
        ' asserting anything.
        Assert.Equal(2, BP.Consultar(DsTituloTarefa:="%POSTO 5").Count)
    End Sub

    <Fact>
    Public Sub LogsDeBackupEDeErroIncluidosVoltamNaConsulta()
        Cliente(5)
        _banco.Executar("INSERT INTO Dispositivo (IdDispositivo, IdCliente, NmDispositivo, DsSerie) VALUES (5, 5, 'SERVIDOR5', 'HD5')")
        _banco.Executar("INSERT INTO Backups (IdBackup, IdCliente, IdDispositivo, NmBD) VALUES (5, 5, 5, 'BriviLio')")
        _banco.Executar("INSERT INTO ModuloSistema (IdModuloSistema, NmModuloSistema) VALUES (3, 'VALOR GERENCIAL')")
        ' A fixed time so HrBackupNuvem values can be compared as text; both sides of the
        ' comparison below use the same Date-to-String conversion.
        Dim Nuvem As Date = #3/2/2024 10:30:00 PM#
        Dim LogBackup As New LogBackupBP(ControladorBancoFixture.Usuario())
        Dim Log As LogBackupBO = LogBackup.Novo()
        Log.IdBackup = 5 : Log.NoSequenciaBackup = 1 : Log.HrBackupCliente = Nuvem.AddHours(-1) : Log.HrBackupNuvem = Nuvem : Log.DsHashMD5 = "0123456789ABCDEF0123456789ABCDEF"
        LogBackup.Incluir(Log)
        ' Per the assertion below, this stores sequence 2 of backup 5 with a cloud time five
        ' minutes after the first log.
        LogBackup.AtualizarLogBackupNoBancoBrivilio(0, 5, 2, Nuvem.AddMinutes(5), Nuvem.AddHours(-1), "FEDCBA9876543210FEDCBA9876543210", True)
        Dim LogErros As New LogErrosBP(ControladorBancoFixture.Usuario())
        For Each Ds As String In {"Falha ao abrir o caixa", "Falha ao sincronizar"}
            Dim Erro As LogErrosBO = LogErros.Novo()
            Erro.IdCliente = 5 : Erro.IdModuloSistema = 3 : Erro.DsErro = Ds : Erro.HrLogErro = Nuvem
            LogErros.Incluir(Erro)
        Next

        Assert.Equal({"1 " & Nuvem, "2 " & Nuvem.AddMinutes(5)}, LogBackup.Consultar(IdCliente:=5).Select(Function(l) l.NoSequenciaBackup & " " & l.HrBackupNuvem).OrderBy(Function(l) l))
        Assert.Equal({"Falha ao abrir o caixa", "Falha ao sincronizar"}, LogErros.Consultar(IdCliente:=5).Select(Function(e) e.DsErro).OrderBy(Function(e) e))

        ' An entry that an earlier failed insert left in the common folder is sent with the next one.
        IO.Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS)
        ' A pending entry with sequence 3, written as comma-separated Name=value pairs on one
        ' line.
        IO.File.WriteAllText(IO.Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogBackup.Config"), "IdLogBackup=0,IdBackup=5,NoSequenciaBackup=3,HrBackupCliente=" & Date.Now.ToString() &
                             ",HrBackupNuvem=" & Nuvem.ToString() & ",DsHashMD5=0123456789ABCDEF0123456789ABCDEF,IcFoiConferidoBackupNuvem=False" & vbCrLf)
        ' Stores sequence 4 and, as the next two assertions require, also sends the pending
        ' sequence 3 and removes the file.
        LogBackup.AtualizarLogBackupNoBancoBrivilio(0, 5, 4, Nuvem.AddMinutes(10), Date.Now, "FEDCBA9876543210FEDCBA9876543210", True)
        Assert.Equal({1, 2, 3, 4}, LogBackup.Consultar(IdCliente:=5).Select(Function(l) l.NoSequenciaBackup).OrderBy(Function(n) n))
        Assert.False(IO.File.Exists(IO.Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogBackup.Config")))
    End Sub

    <Fact>
    Public Sub UsuariosDoClienteEExternosESistemasDeTerceirosVoltamNaConsulta()
        Cliente(6)
        _banco.Executar("INSERT INTO BD (IdBD, IdCliente, NmBD) VALUES (7, 6, 'BriviLio')")
        ' The station connection on database 7 from which the external users below are created.
        _banco.Executar("INSERT INTO Conexao (IdConexao, IdBD, CdPessoaUsuaria, IdModuloSistema, NoTipoConexao) VALUES (60, 7, 1, 1, 1)")
        Dim UsuariosCliente As New UsuarioClienteBP(ControladorBancoFixture.Usuario())
        Dim UsuarioCliente As UsuarioClienteBO = UsuariosCliente.Novo()
        UsuarioCliente.IdCliente = 6 : UsuarioCliente.NmUsuarioCliente = "GERENTE" : UsuarioCliente.DsEmail = "gerente@posto6.example"
        ' Incluir returns the new id, used to read the single row back.
        Dim IdUsuarioCliente As Integer = UsuariosCliente.Incluir(UsuarioCliente)
        Assert.Equal("GERENTE", Assert.Single(UsuariosCliente.Consultar(IdUsuarioCliente)).NmUsuarioCliente)

        ' As the loyalty programme (002's ClienteFidelidadeBP) creates them, from the station's connection.
        Dim Externos As New UsuarioExternoBP(ControladorBancoFixture.Usuario())
        ' Each call adds a module 12 connection on database 7, the database of connection 60; the
        ' count below expects two rows for two calls.
        Externos.CriarUsuarioExterno(60, "12345678901", "62999990001")
        Externos.CriarUsuarioExterno(60, "98765432100", "62999990002")
        ' Unfiltered, so this expects no external users other than these two in the shared
        ' database.
        Assert.Equal({"12345678901", "98765432100"}, Externos.Consultar().Select(Function(u) u.DsCPF).OrderBy(Function(c) c))
        ' '987%' is a LIKE prefix that only the second CPF matches.
        Assert.Equal("62999990002", Assert.Single(Externos.Consultar(DsCPF:="987%")).DsTelefone)
        Assert.Equal(2, _banco.Consultar("SELECT COUNT(*) FROM Conexao WHERE IdModuloSistema = 12 AND IdBD = 7"))

        Dim Sistemas As New SistemaTerceiroBP(ControladorBancoFixture.Usuario())
        For Each Nm As String In {"ERP", "BI"}
            Dim Sistema As SistemaTerceiroBO = Sistemas.Novo()
            Sistema.NmSistemaTerceiro = Nm : Sistema.DsChaveSistemaTerceiro = "CHAVE" & Nm
            Sistemas.Incluir(Sistema)
        Next
        ' Unfiltered as well; the two systems are the only ones these tests add.
        Assert.Equal({"BI", "ERP"}, Sistemas.Consultar().Select(Function(t) t.NmSistemaTerceiro).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub ContaDoPortalPorEmailEncontraSuaConexao()
        Cliente(7)
        _banco.Executar("INSERT INTO BD (IdBD, IdCliente, NmBD, NmFantasiaCliente) VALUES (8, 7, 'BriviLio', 'POSTO 7')")
        _banco.Executar("INSERT INTO ModuloSistema (IdModuloSistema, NmModuloSistema) VALUES (1, 'VALOR WINDOWS')")
        _banco.Executar("INSERT INTO Conexao (IdConexao, IdBD, CdPessoaUsuaria, IdModuloSistema, NoTipoConexao) VALUES (70, 8, 1, 1, 1)")
        Dim BP As New ContaPortalClienteBP(ControladorBancoFixture.Usuario())
        Dim Conta As ContaPortalClienteBO = BP.Novo()
        Conta.DsContaPortalCliente = "financeiro.posto7@exemplo.com.br"
        Conta.IdConexao = 70 : Conta.CdClienteNoPosto = 15 : Conta.CdPessoaUsuaria = 1
        ' The account ties the e-mail to connection 70, the one the lookup below must reach from
        ' another BP.
        BP.Incluir(Conta)

        Dim Conexoes = New ConexaoBP(ControladorBancoFixture.Usuario()).ObterConexaoPeloContaPortalCliente("financeiro.posto7@exemplo.com.br")
        ' The trade name comes from BD 8, the database of connection 70.
        Assert.Equal("POSTO 7", Assert.Single(Conexoes).NmFantasiaClienteBD)
    End Sub

    <Fact>
    Public Sub CidadesEBackupsPeloNomeDoClienteVoltamNaConsulta()
        Cliente(8)
        _banco.Executar("INSERT INTO Dispositivo (IdDispositivo, IdCliente, NmDispositivo, DsSerie) VALUES (8, 8, 'SERVIDOR8', 'HD8')")
        _banco.Executar("INSERT INTO Backups (IdBackup, IdCliente, IdDispositivo, NmBD) VALUES (8, 8, 8, 'BriviLio')")
        ' 5208707 is the Cd_Cidade key that Obter reads back.
        _banco.Executar("INSERT INTO Cidade (Cd_Cidade, Nm_Cidade, Cd_UF, Ic_Sincronizado) VALUES (5208707, 'GOIANIA', 52, 1)")

        Assert.Equal("GOIANIA", Assert.Single(New CidadeBP(ControladorBancoFixture.Usuario()).Consultar(NmCidade:="GOIAN%")).NmCidade)
        Assert.Equal("GOIANIA", New CidadeBP(ControladorBancoFixture.Usuario()).Obter(5208707).NmCidade)
        ' 'POSTO 8%' also matches the apelidos of clients 8001 and 8002, but among them only
        ' client 8 has a Backups row.
        Assert.Equal("SERVIDOR8", Assert.Single(New BackupsBP(ControladorBancoFixture.Usuario()).Consultar(NmApelido:="POSTO 8%")).NmDispositivo)
    End Sub

    <Fact>
    Public Sub ServicosWebDoClienteVoltamSoOsDele()
        Cliente(8001)
        Cliente(8002)
        Dim BP As New ServicoWebBP(ControladorBancoFixture.Usuario())
        For Each IdCliente As Integer In {8001, 8002}
            Dim Servico As ServicoWebBO = BP.Novo()
            Servico.IdCliente = IdCliente
            Servico.NmServicoWeb = "SINCRONIZACAO " & IdCliente
            Servico.DsUrlServicoWeb = "http://posto" & IdCliente & ".example/servico"
            BP.Incluir(Servico)
        Next

        ' Both clients get a service; filtering by 8002 must return only its own.
        Assert.Equal("SINCRONIZACAO 8002", Assert.Single(BP.Consultar(IdCliente:=8002)).NmServicoWeb)
    End Sub

End Class
