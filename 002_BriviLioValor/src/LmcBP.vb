' Sets up the shared state of LmcBP: a database handle chosen by system module, the user record
' kept for auditing, and slots for the business objects it works with. Callers must use a
' constructor that supplies a module or an existing BancoDeDados, because the parameterless one
' always throws.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports NReco.PdfGenerator
Imports BriviLio.ValorNFe
Imports BriviLio.ValorNFe.Enumerador
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.ValorNFe.BP
Imports BriviLio.Valor.Comum.Funcoes
Imports BriviLio.Valor.Comum.Formatador
Imports BriviLio.Valor.Controlador.Negocio

Partial Public Class LmcBP
	Private _BDados As BancoDeDados
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Private _usuarioVO As UsuarioVO
	Public ReadOnly Property usuarioVO() As UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property
	Public Event AndamentoLmc As AndamentoLmcEventHandler
	Private LmcBO As LmcBO

	''' <summary>
	''' Throws on every call, so no instance is created without a database handle that is either
	''' chosen by module or passed in.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LmcBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Obter uma referência a uma instância de um objeto LmcBP.
	''' </summary>
	''' <param name="NoModuloSistema">Valor do enumerador do modulo que abre uma instância a partir desta Classe. Ex: Informado: "ModuloSistema.ModuloBS", recupera a instância (abre uma instância) a partir de ModuloBS.Negocios.LmcBP()</param>
	''' <param name="UsuarioVO">Um objeto do tipo UsuarioVO contendo informações para o controle de auditoria</param>
	Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
		' Each listed module gets its own BancoDeDados with an empty second argument. A module
		' value that is not listed leaves _BDados as Nothing, while _usuarioVO is still set.
		Select Case NoModuloSistema
			Case ModuloSistema.ModuloBC : _BDados = New BancoDeDados(ModuloSistema.ModuloBC, "")
			Case ModuloSistema.ModuloBS : _BDados = New BancoDeDados(ModuloSistema.ModuloBS, "")
			Case ModuloSistema.ModuloPR : _BDados = New BancoDeDados(ModuloSistema.ModuloPR, "")
			Case ModuloSistema.ModuloNE : _BDados = New BancoDeDados(ModuloSistema.ModuloNE, "")
			Case ModuloSistema.ModuloBM : _BDados = New BancoDeDados(ModuloSistema.ModuloBM, "")
			Case ModuloSistema.ModuloVarejo : _BDados = New BancoDeDados(ModuloSistema.ModuloVarejo, "")
			Case ModuloSistema.ModuloAtacado : _BDados = New BancoDeDados(ModuloSistema.ModuloAtacado, "")
			Case ModuloSistema.ModuloGPET : _BDados = New BancoDeDados(ModuloSistema.ModuloGPET, "")
			Case ModuloSistema.ModuloGCC : _BDados = New BancoDeDados(ModuloSistema.ModuloGCC, "")
			Case ModuloSistema.ModuloBSCert : _BDados = New BancoDeDados(ModuloSistema.ModuloBSCert, "")
			Case ModuloSistema.ModuloCTeManager : _BDados = New BancoDeDados(ModuloSistema.ModuloCTeManager, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Stores the caller's BancoDeDados reference instead of creating one, so both objects use the
	''' same handle. Only code in the same assembly can call this constructor.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

	Private DsQueryRollBackDiferencaSisTubulacao As String
	''' <summary>
	''' None of the constructors creates these business objects, so each stays Nothing until
	''' something assigns it.
	''' </summary>
	Private _ProdutoBP As ProdutoBP
	Private _kardexBP As KardexBP
	Private _TanqueBP As TanqueBP
	Private _sisTubulacaoBP As SisTubulacaoBP
	Private _EstoqueSisTubulacaoBP As EstoqueSisTubulacaoBP
	Private _DescargaBP As DescargaBP
	Private _AbastecimentoBP As AbastecimentoBP
	Private _BicoBP As BicoBP
	Private _EstoqueLmcBP As EstoqueLMCBP
End Class
