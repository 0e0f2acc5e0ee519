Imports BriviLio.Valor.Controlador
Imports Xunit

''' <summary>
''' Registers of the controller database kept through each BP's own Incluir, Alterar and Excluir.
''' Each test keeps to its own keys, from 7000 to 7999.
''' </summary>
<Collection("Controlador")>
Public Class ControladorDadosTestes

    Private ReadOnly _banco As ControladorBancoFixture

    Public Sub New(ByVal Banco As ControladorBancoFixture)
        _banco = Banco
        _banco.Preparar()
    End Sub

    <Fact>
    Public Sub TipoDeCapturaAlteradoEExcluidoSemTocarOsOutros()
        Dim BP As New TipoCapturaEDIBP(ControladorBancoFixture.Usuario())
        For Each Ds As String In {"POS", "TEF"}
            Dim Tipo As TipoCapturaEDIBO = BP.Novo()
            Tipo.IdTipoCaptura = If(Ds = "POS", 7001, 7002)
            Tipo.DsTipoCaptura = Ds
            BP.Incluir(Tipo)
        Next
        Dim Tipos = Function() BP.Consultar().Where(Function(t) t.IdTipoCaptura >= 7000 AndAlso t.IdTipoCaptura <= 7999).Select(Function(t) t.IdTipoCaptura & " " & t.DsTipoCaptura).OrderBy(Function(s) s)

        Dim Tef As TipoCapturaEDIBO = Assert.Single(BP.Consultar(IdTipoCaptura:=7002))
        Tef.DsTipoCaptura = "TEF DEDICADO"
        BP.Alterar(Tef)
        Assert.Equal({"7001 POS", "7002 TEF DEDICADO"}, Tipos())
        BP.Excluir(Tef)
        Assert.Equal({"7001 POS"}, Tipos())
    End Sub

End Class
