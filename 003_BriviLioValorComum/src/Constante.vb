Imports System.Configuration

''' <summary>
''' Configuration values shared by every part. Each one is read from the appSettings of the
''' running program (Web.config or the .exe.config), under its own name, so a machine points them
''' at its own folders and servers.
''' </summary>
Public Class Constante

    Private Shared Function Configuracao(ByVal NmConfiguracao As String, Optional ByVal DsPadrao As String = "") As String
        Dim DsValor As String = ConfigurationManager.AppSettings(NmConfiguracao)
        If DsValor Is Nothing Then
            Return DsPadrao
        End If
        Return DsValor
    End Function

    Public Shared ReadOnly CAMIMHO_ARQUIVOS_COMUNS As String = Configuracao("CAMIMHO_ARQUIVOS_COMUNS", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ArquivosComuns"))

    ' Connection strings are kept encrypted with Cripto under SENHA_CRIPTO.
    Public Shared ReadOnly DSCONEXAOBDBYTEONSQLSERVER As String = Configuracao("DSCONEXAOBDBYTEONSQLSERVER")
    Public Shared ReadOnly DSCONEXAOBDBYTEONPOSTGRESQL As String = Configuracao("DSCONEXAOBDBYTEONPOSTGRESQL")
    ' The card-statement database (controller "ServidorBriviLio38"), kept as DSCONEXAOBDBYTEONSQLSERVER
    ' is; read on each use, Nothing where the setting is absent.
    Public Shared ReadOnly Property DSCONEXAOBDEXTRATOELETRONICO As String
        Get
            Return ConfigurationManager.AppSettings("DSCONEXAOBDEXTRATOELETRONICO")
        End Get
    End Property
    Public Shared ReadOnly DSCONEXAOMDB As String = Configuracao("DSCONEXAOMDB", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=CAMINHODOBANCODEDADOS")
    Public Shared ReadOnly SENHA_CRIPTO As String = Configuracao("SENHA_CRIPTO")
    Public Shared ReadOnly SENHA_HASH As String = Configuracao("SENHA_HASH")
    Public Shared ReadOnly BDSQLSERVER As Enumerador.TipoBD = Enumerador.TipoBD.BDSQLSERVER

    Public Shared ReadOnly USUARIOSISTEMA As String = Configuracao("USUARIOSISTEMA")
    Public Shared ReadOnly SENHAUSUARIOSISTEMA As String = Configuracao("SENHAUSUARIOSISTEMA")

    Public Shared ReadOnly SERVIDORSMTP As String = Configuracao("SERVIDORSMTP", "127.0.0.1")
    Public Shared ReadOnly PORTA As String = Configuracao("PORTA", "25")
    Public Shared ReadOnly SSL As String = Configuracao("SSL", "False")
    Public Shared ReadOnly USUARIO As String = Configuracao("USUARIO")
    Public Shared ReadOnly SENHA As String = Configuracao("SENHA")
    Public Shared ReadOnly EMAILREMETENTE As String = Configuracao("EMAILREMETENTE")

    Public Shared ReadOnly TIMEOUTSOCKET As Integer = CInt(Configuracao("TIMEOUTSOCKET", "5000"))

    Public Shared ReadOnly VlMinimoParaNaoIdentificarClienteNFCeEmMinasGerais As Decimal = CDec(Val(Configuracao("VlMinimoParaNaoIdentificarClienteNFCeEmMinasGerais", "10000")))
    Public Shared ReadOnly VlMinimoParaNaoIdentificarClienteNFCeOutrosEstados As Decimal = CDec(Val(Configuracao("VlMinimoParaNaoIdentificarClienteNFCeOutrosEstados", "10000")))

End Class
