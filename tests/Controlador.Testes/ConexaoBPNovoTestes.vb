Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports Xunit

' The controller's connection is handed in through a Shared delegate, which ConexaoBPTestes sets too.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

<Collection("Controlador")>
Public Class ConexaoBPNovoTestes

    Private ReadOnly _banco As ControladorBancoFixture

    Public Sub New(ByVal Banco As ControladorBancoFixture)
        _banco = Banco
        _banco.Preparar()
    End Sub

    ''' <summary>
    ''' A user whose group may include connections, but not change them, gets a
    ''' new connection from Novo.
    ''' </summary>
    <Fact>
    Public Sub NovoPedeAPermissaoDeIncluir()
        _banco.Executar("INSERT INTO GrupoUsuario (IdGrupoUsuario, NmGrupoUsuario, ConexaoIncluir, ConexaoAlterar) VALUES (2, 'INCLUI CONEXOES', 1, 0);" &
                        "INSERT INTO Usuario (IdUsuario, NmUsuario, DsHashSenha, IdGrupoUsuario) VALUES (5, 'OPERADOR', 'ABC123', 2)")

        Dim Conexao As ConexaoBO = New ConexaoBP(New UsuarioVO With {.NmUsuario = "OPERADOR", .DsSenha = "abc123"}).Novo()

        Assert.NotNull(Conexao)
    End Sub

End Class
