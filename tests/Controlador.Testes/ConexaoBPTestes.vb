Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports Xunit

Public Class ConexaoBPTestes

    Public Sub New()
        ' As the program does at start: the controller's connections come from its FabricaDeDados.
        BancoDeDados.ObterConexaoDoControlador = Function(NmControlador, DsConexao) FabricaDeDados.ObterConexao(NmControlador, DsConexao)
    End Sub

    <Fact>
    Public Sub ConsultarConexaoChegaAoSqlServerDaConfiguracao()
        Dim BP As New ConexaoBP(New UsuarioVO())
        Assert.Equal("Data Source=127.0.0.1,1433;Initial Catalog=BriviLio;User ID=sa;Password=x;Connect Timeout=3", BP.BDados.Conexao.ConnectionString)
        ' No SQL Server listens here, so the open inside the job fails in SqlClient.
        Assert.Throws(Of SqlException)(Sub() BP.ConsultarConexao(IdCliente:=1))
    End Sub

    <Fact>
    Public Sub ConexaoDoControladorTiraOPrefixoAteOIgualDaConfiguracao()
        Assert.Equal(Enumerador.TipoBD.BDSQLSERVER, FabricaDeDados.NoTipoBD)
        ' The setting is kept whole; the connection string is what follows its first "=".
        Assert.Equal("Conexao=Data Source=127.0.0.1,1433;Initial Catalog=BriviLio;User ID=sa;Password=x;Connect Timeout=3", FabricaDeDados.DsBriviLioConfig)
        Assert.Equal("Data Source=127.0.0.1,1433;Initial Catalog=BriviLio;User ID=sa;Password=x;Connect Timeout=3", FabricaDeDados.DsConexaoBDBriviLio())
    End Sub

    <Fact>
    Public Sub ConexaoInformadaEUsadaComoVeio()
        Dim Conexao = FabricaDeDados.ObterConexao("", "Data Source=127.0.0.1,1433;Initial Catalog=Outro")
        Assert.IsType(Of SqlConnection)(Conexao)
        Assert.Equal("Data Source=127.0.0.1,1433;Initial Catalog=Outro", Conexao.ConnectionString)
    End Sub

End Class
