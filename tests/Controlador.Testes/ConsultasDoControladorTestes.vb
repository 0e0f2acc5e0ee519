Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports Xunit

''' <summary>
''' Rows stored through each BP's own Incluir come back from its queries, on the controller
''' database: a client (Cliente), its device (Dispositivo, with the Conexao that names it by disk
''' serial) and its database (BD), which the queries join.
''' </summary>
<Collection("Controlador")>
Public Class ConsultasDoControladorTestes

    Private ReadOnly _banco As ControladorBancoFixture

    Public Sub New(ByVal Banco As ControladorBancoFixture)
        _banco = Banco
        _banco.Preparar()
    End Sub

    Private Sub Cliente(ByVal IdCliente As Integer)
        _banco.Executar("INSERT INTO Cliente (IdCliente, NmApelido, NmCliente, NoPortaHospedado, NoSituacao, NoInterface) VALUES (" & IdCliente & ", 'POSTO " & IdCliente & "', 'POSTO " & IdCliente & " LTDA', 1500, 1, 1)")
    End Sub

    <Fact>
    Public Sub BackupsIncluidosVoltamNaConsultaENaConfiguracao()
        Cliente(1)
        _banco.Executar("INSERT INTO Dispositivo (IdDispositivo, IdCliente, NmDispositivo, DsSerie) VALUES (1, 1, 'CAIXA01', 'HD123')")
        _banco.Executar("INSERT INTO Dispositivo (IdDispositivo, IdCliente, NmDispositivo, DsSerie) VALUES (2, 1, 'SERVIDOR', 'HD456')")
        _banco.Executar("INSERT INTO Conexao (IdConexao, IdDispositivo, NmDispositivo, DsSerieHD) VALUES (1, 2, 'SERVIDOR', 'HD456')")
        Dim BP As New BackupsBP(ControladorBancoFixture.Usuario())
        Dim Backup As BackupsBO = BP.Novo()
        Backup.IdCliente = 1
        Backup.IdDispositivo = 1
        Backup.NmBD = "BriviLio"
        Backup.DsCaminhoBackupLocal = "C:\Backup"
        BP.Incluir(Backup)
        BP.InserirDadosNaTabelaBackupComBaseNoArquivoLocal(0, 1, 0, 2, "D:\Backup", "E:\Espelho", "", "SQLEXPRESS", "Retaguarda", "HD456", "SERVIDOR")

        Dim Lista = BP.Consultar(0, 0, 0)
        Assert.Equal({"CAIXA01 C:\Backup", "SERVIDOR D:\Backup"}, Lista.Select(Function(b) b.NmDispositivo & " " & b.DsCaminhoBackupLocal).OrderBy(Function(s) s))
        Dim Configuracao = BP.ObterConfiguracaoBackup(IdCliente:=1)
        Assert.Equal(2, Configuracao.Count)
        Assert.All(Configuracao, Sub(c) Assert.Equal("POSTO 1", c.NmApelido))
    End Sub

    <Fact>
    Public Sub TarefasIncluidasFicamPendentesAoLadoDasQueJaEsperavam()
        Cliente(2)
        _banco.Executar("INSERT INTO BD (IdBD, IdCliente, NmBD) VALUES (5, 2, 'BriviLio')")
        _banco.Executar("INSERT INTO TarefaBD (IdTarefaBD, DsTarefaBD, IcConcluido, IdBD, NoTipoTarefa) VALUES (1, 'SELECT 1', 0, 5, 1), (2, 'SELECT 2', 0, 5, 2), (3, 'SELECT 3', 0, 5, 3)")
        Dim BP As New TarefaBDBP(ControladorBancoFixture.Usuario())
        For Each Ds As String In {"SELECT 4", "SELECT 5"}
            Dim Tarefa As TarefaBDBO = BP.Novo()
            Tarefa.IdBD = 5
            Tarefa.NoTipoTarefa = 1
            Tarefa.DsTarefaBD = Ds
            BP.Incluir(Tarefa)
        Next

        Assert.Equal({"SELECT 1", "SELECT 2", "SELECT 3", "SELECT 4", "SELECT 5"}, BP.Consultar(5, 0).Select(Function(t) t.DsTarefaBD).OrderBy(Function(t) t))
        Assert.Empty(BP.Consultar(IdCliente:=99))
    End Sub

    <Fact>
    Public Sub MonitoramentoIncluidoVoltaComOsMinutosDaUltimaSincronizacao()
        Cliente(3)
        Dim BP As New MonitoramentoBP(ControladorBancoFixture.Usuario())
        Dim Monitoramento As MonitoramentoBO = BP.Novo()
        Monitoramento.IdCliente = 3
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
        _banco.Executar("INSERT INTO ModuloSistema (IdModuloSistema, NmModuloSistema) VALUES (16, 'VALOR POS SITEF')")
        Dim BP As New ConexaoBP(ControladorBancoFixture.Usuario())
        Dim Conexao As ConexaoBO = BP.Novo()
        Conexao.IdModuloSistema = Enumerador.ModuloSistema.ValorPosSitef
        Conexao.IdBD = 6
        Conexao.CdPessoaUsuaria = 1
        Conexao.NoTipoConexao = 1
        Conexao.IdDispositivo = 4
        Dim IdConexao As Integer = BP.Incluir(Conexao)

        ' As the POS web app looks its connection up: module, machine name and disk serial.
        Dim Lista = BP.ConsultarConexao(0, 0, 16, 0, "POS01", "HD789", "", "")
        Assert.Equal(IdConexao, Assert.Single(Lista).IdConexao)
        Assert.Equal("POSTO 4", Lista(0).NmFantasiaClienteBD)
    End Sub

End Class
