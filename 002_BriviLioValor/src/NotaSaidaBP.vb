' Wraps a BancoDeDados handle and a UsuarioVO for NotaSaidaBP, exposes both read-only, and
' declares a progress event. A caller either passes a ModuloSistema, which picks the database, or
' uses the Friend constructor to hand over an existing BancoDeDados so the same instance is
' shared. The parameterless constructor always throws.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Dados
Imports BriviLio.Valor.Properties
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Reflection.Assembly

Partial Public Class NotaSaidaBP

    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

#Region " Construtores "

    Public Sub New()
        ' Throwing here makes every Public construction go through the overload that takes a
        ' module.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NotaSaidaBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module. A value with no matching
        ' Case leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case ModuloSistema.Contabil
                _BDados = New BancoDeDados(ModuloSistema.Contabil)
            Case ModuloSistema.Condominio
                _BDados = New BancoDeDados(ModuloSistema.Condominio)
            Case ModuloSistema.EnergiaSolar
                _BDados = New BancoDeDados(ModuloSistema.EnergiaSolar)
            Case ModuloSistema.HabilSites
                _BDados = New BancoDeDados(ModuloSistema.HabilSites)
            Case ModuloSistema.NF2
                _BDados = New BancoDeDados(ModuloSistema.NF2)
            Case ModuloSistema.NXPro
                _BDados = New BancoDeDados(ModuloSistema.NXPro)
            Case ModuloSistema.SelfService
                _BDados = New BancoDeDados(ModuloSistema.SelfService)
            Case ModuloSistema.TOAccounting
                _BDados = New BancoDeDados(ModuloSistema.TOAccounting)
            Case ModuloSistema.CONTAS
                _BDados = New BancoDeDados(ModuloSistema.CONTAS)
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Stores the given BancoDeDados reference instead of constructing a new one, so both objects
    ''' work on one instance.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "  "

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

    Public Delegate Sub AndamentoNotaSaidaEventHandler(ByVal TipoAndamento As String, ByVal Andamento As ArrayList)
    Public Event AndamentoNotaSaida As AndamentoNotaSaidaEventHandler

    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' A Dim at class level declares a Private field.
    ''' </summary>
    Dim DtEsperarParaConsultarServidorBriviLio As DateTime


End Class
