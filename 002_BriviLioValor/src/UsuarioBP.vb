' Holds the database object and user value object that the rest of the partial UsuarioBP class
' works with. A caller must either name a system module or, from inside the assembly, pass an
' existing BancoDeDados; the parameterless constructor always throws. Both stored references are
' set only at construction and are exposed read-only afterwards.
Imports System.Data.SqlClient
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports Newtonsoft

Partial Public Class UsuarioBP

#Region "Variáveis Locais"

    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Throws so that no instance can exist without a module or a database object.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe UsuarioBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module yields a BancoDeDados built for that same module; a module value not
        ' listed here leaves _BDados as Nothing, with no error raised.
        Select Case NoModuloSistema
            Case ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(ModuloSistema.ValorPosSitef, "")
            Case ModuloSistema.Cte
                _BDados = New BancoDeDados(ModuloSistema.Cte, "")
            Case ModuloSistema.NFe
                _BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.Valor
                _BDados = New BancoDeDados(ModuloSistema.Valor, "")
            Case ModuloSistema.Digita
                _BDados = New BancoDeDados(ModuloSistema.Digita, "")
            Case ModuloSistema.Vendas
                _BDados = New BancoDeDados(ModuloSistema.Vendas, "")
            Case ModuloSistema.CRM
                _BDados = New BancoDeDados(ModuloSistema.CRM, "")
            Case ModuloSistema.MDFe
                _BDados = New BancoDeDados(ModuloSistema.MDFe, "")
            Case ModuloSistema.ControleTotal
                _BDados = New BancoDeDados(ModuloSistema.ControleTotal, "")
            Case ModuloSistema.MFE
                _BDados = New BancoDeDados(ModuloSistema.MFE, "")
            Case ModuloSistema.eNotas
                _BDados = New BancoDeDados(ModuloSistema.eNotas, "")
            Case ModuloSistema.eSoc
                _BDados = New BancoDeDados(ModuloSistema.eSoc, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly share one existing BancoDeDados instead of having the
    ''' constructor create a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"

    ' Declare the event.
    Public Event AndamentoUsuario As AndamentoUsuarioEventHandler

#End Region

End Class
