' Business object that holds a BancoDeDados and the UsuarioVO of the caller, and so far carries no
' record data or database operations of its own. Construction requires a module: the public
' constructor builds a BancoDeDados for that module, the Friend one reuses an existing handle, and
' the parameterless one always throws. DefinirBDados can swap the handle afterwards, and
' FoiAtualizado reports _icFoiAtualizado.
Imports BriviLio.Valor.Comum

Public Class SpedCofinsBO

#Region " Atributos "

    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores"
    Public Sub New()
        ' Always throws, forcing callers to use a constructor that supplies the system module.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets a new BancoDeDados for that same module with an empty second
    ''' argument; a module value not listed leaves _BDados as Nothing. The ByRef parameters are only
    ''' read.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Nuvem
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Nuvem, "")
            Case Enumerador.ModuloSistema.Desktop
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Desktop, "")
            Case Enumerador.ModuloSistema.Seguranca
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Seguranca, "")
            Case Enumerador.ModuloSistema.Portal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Portal, "")
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.PortalTiss
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PortalTiss, "")
            Case Enumerador.ModuloSistema.ControleLicenca
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleLicenca, "")
            Case Enumerador.ModuloSistema.ValorConfig
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorConfig, "")
            Case Enumerador.ModuloSistema.GerenciadorDePDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GerenciadorDePDV, "")
            Case Enumerador.ModuloSistema.ValorMobile
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMobile, "")
            Case Enumerador.ModuloSistema.ValorWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorWeb, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares an existing database handle, so work done through this object uses the same
    ''' BancoDeDados as the caller that supplied it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region


#Region " Métodos Públicos "

    Public Sub Limpar()

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return (_icFoiAtualizado)
    End Function

	''' <summary>
	''' Replaces the handle returned by BDados; the ByRef argument is only read.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub


#End Region


#Region " Métodos Privados "

	Private Sub _validar()

	End Sub
#End Region

End Class
