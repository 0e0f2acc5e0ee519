' Holds the state that every LanCCPessoaBP operation shares: the BancoDeDados object the
' operations run through, and the UsuarioVO passed on for permission checks. An instance must be
' built with a system module or with an existing BancoDeDados. The parameterless constructor
' always throws, so no instance exists without a database object chosen for it.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

Partial Public Class LanCCPessoaBP

	Private _BDados As BancoDeDados
	Private _usuarioVO As UsuarioVO

	''' <summary>
	''' Always throws ContrutorBPSemModuloException, so callers must use a constructor that supplies
	''' a module or a BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LanCCPessoaBP sem informar o módulo do Sistema")
	End Sub

	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
		' Each listed module gets its own BancoDeDados, built with that module and an empty second
		' argument. A module value not listed here leaves _BDados as Nothing.
		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
			Case Enumerador.ModuloSistema.Estoque : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
			Case Enumerador.ModuloSistema.Comercial : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comercial, "")
			Case Enumerador.ModuloSistema.Compras : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Compras, "")
			Case Enumerador.ModuloSistema.Vendas : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Vendas, "")
			Case Enumerador.ModuloSistema.MOBILE : _BDados = New BancoDeDados(Enumerador.ModuloSistema.MOBILE, "")
			Case Enumerador.ModuloSistema.Fiscal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
			Case Enumerador.ModuloSistema.AcessoRAD : _BDados = New BancoDeDados(Enumerador.ModuloSistema.AcessoRAD, "")
			Case Enumerador.ModuloSistema.Integrador : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Integrador, "")
			Case Enumerador.ModuloSistema.Container : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Container, "")
			Case Enumerador.ModuloSistema.Medicina : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Medicina, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Lets code in the same assembly reuse a BancoDeDados it already built, so this object shares
	''' its connection state with the caller.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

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

  Public Event AndamentoLanCCPessoa(ByVal DsAndamento As String)

End Class
