' Reads and writes payment-receipt types (TipoRecebimentoBO) for one user over one shared
' BancoDeDados connection. Each data method takes a fresh data-access object from
' FabricaDeDados.FabricarTipoRecebimentoDAL, gets a DbDataReader from it, and copies the named
' columns into business objects or, for the count query, into a TipoRecebimentoVO. Public methods
' open the shared connection, run the _acessoPermitido check and close the connection in Finally.
' The Friend methods whose names start with an underscore use BDados exactly as the caller left
' it, so they can run inside work another class already has open. Writes are done by the business
' objects' own _salvar, _incluir, _alterar and _excluir methods after DefinirBDados gives them
' this class's connection, and Salvar and Excluir wrap those calls in a new TransactionScope.
Imports BriviLio.Valor.Comum
Imports System.Transactions
''' <summary>
''' TipoRecebimento é um cliente ds sistema que tem comrpromisso de pagamento como convenio 
''' </summary>
Public Class TipoRecebimentoBP

	''' <summary>
	''' The single connection object used by every method and handed to each TipoRecebimentoBO built
	''' or saved here. Only the constructors assign it; afterwards it is only read, through the
	''' BDados property.
	''' </summary>
	Private _BDados As BancoDeDados

	''' <summary>
	''' The user passed at construction. Through the usuarioVO property it reaches
	''' Contexto._obterUsuario on every _acessoPermitido call.
	''' </summary>
	Private _usuarioVO As UsuarioVO

#Region "Construtores"

	''' <summary>
	''' Parameterless construction always throws ContrutorBPSemModuloException, so an instance can
	''' only come from a module value or from an existing BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoRecebimentoBP sem informar o módulo do Sistema")
	End Sub
	''' <summary>
	''' construtor da Classe com o módulo Conectado, sem a necessidade de manusear a conexão com o banco de dados
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
		' Each listed module gets a new BancoDeDados built from that same module value and an
		' empty second argument. The module passed must be one of these cases; for any other value
		' no branch matches and _BDados keeps its initial Nothing, so the data methods below would
		' have no connection to open.
		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.ValorPosSitef
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPosSitef, "")
			Case Enumerador.ModuloSistema.Administrativo
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrativo, "")
			Case Enumerador.ModuloSistema.LeitorOFX
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.LeitorOFX, "")
			Case Enumerador.ModuloSistema.Gerencial
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Gerencial, "")
			Case Enumerador.ModuloSistema.Procob
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Procob, "")
			Case Enumerador.ModuloSistema.Web
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Web, "")
			Case Enumerador.ModuloSistema.APIRest
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.APIRest, "")
			Case Enumerador.ModuloSistema.Checkout
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.Checkout, "")
			Case Enumerador.ModuloSistema.OnLine
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.OnLine, "")
			Case Enumerador.ModuloSistema.DevTools
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.DevTools, "")
			Case Enumerador.ModuloSistema.SincronizadorDBs
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronizadorDBs, "")
			Case Enumerador.ModuloSistema.BatchSAT
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.BatchSAT, "")
			Case Enumerador.ModuloSistema.ValorDesktop
				_BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDesktop, "")
		End Select
		' The user is stored as given, with no check here; it is first used when a method calls
		' _acessoPermitido.
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Construtor da classe com as informações mínimas que será passada por referencia para PublicClass TipoRecebimentoBO
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		' Reuses a BancoDeDados that another component already owns instead of building one. The
		' Friend methods of this class then work on that component's connection and leave opening
		' and closing it to that component.
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub

#End Region

#Region "Propriedades"

	''' <summary>
	''' Exposes the shared connection. The methods below read it through this property, so BDados
	''' and _BDados always refer to the same instance.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			BDados = _BDados
		End Get
	End Property

	''' <summary>
	''' Read by _acessoPermitido, which hands this user to Contexto._obterUsuario together with
	''' BDados.
	''' </summary>
	Public ReadOnly Property usuarioVO() As UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

#End Region

#Region "Métodos Publicos"
	''' <summary>
	''' MÉTODO consultar é chamado pelo cliente ou aplicação validado
	''' SINTAXE: BP.consultar()
	''' </summary>
	''' <returns>List of TipoRecebimentoBO</returns>
	Public Function Consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional CdAdministradoraFidelidade As Integer = Nothing, Optional CdBandeiraCartao As Integer = Nothing, Optional CdGrupoTipoRecebimento As Integer = Nothing, Optional CdTipoRecebimento As Byte = Nothing, Optional DsCadastroECF As String = "", Optional NmTipoRecebimento As String = "", Optional NoTipoPagamento As Byte = Nothing, Optional NoTipoVencimento As Byte = Nothing, Optional FlPermitidoTroco As Integer = -1, Optional FlDisParaSuprimento As Integer = -1, Optional IcAceitoPOS As Integer = -1, Optional IcDisponivelNaCobranca As Integer = -1) As List(Of TipoRecebimentoBO)
		' A new DAL is taken from the factory on each call; no DAL instance is kept between calls
		' or shared between methods.
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader
		' before it tries to close one.
		Dim dr As System.Data.Common.DbDataReader = Nothing
		' Created before the query, so a filter that matches no rows yields an empty list, never
		' Nothing.
		Dim TipoRecebimentoBOList As List(Of TipoRecebimentoBO) = New List(Of TipoRecebimentoBO)
		Try
			' The connection is opened before the permission check because _acessoPermitido passes
			' BDados to Contexto._obterUsuario.
			BDados.AbrirConexao()
			' The check runs before any query, so a refused user gets ErroGenericoException and no
			' reader is ever opened.
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' Every filter goes to the DAL unchanged. Nothing on an Integer or Byte parameter is
			' 0, so omitted code filters arrive as 0, omitted text filters as empty strings, and
			' the four flag filters as -1, which keeps an omitted flag apart from 0 and 1.
			' CdTipoRecebimento is a Byte here and only holds 0 to 255; passing an Integer such as
			' 300 fails in the conversion to Byte before the body runs.
			dr = DAL._consultar(BDados, CdPessoaUsuaria, CdAdministradoraFidelidade, CdBandeiraCartao, CdGrupoTipoRecebimento, CdTipoRecebimento, DsCadastroECF, NmTipoRecebimento, NoTipoPagamento, NoTipoVencimento, FlPermitidoTroco, FlDisParaSuprimento, IcAceitoPOS, IcDisponivelNaCobranca)
			' Builds one TipoRecebimentoBO per row, in the order the reader returns them; the
			' reader moves forward only, so the rows are read once.
			While dr.Read
				' Each object gets the shared BDados, so its own _salvar, _alterar or _excluir can
				' later use this class's connection.
				Dim TipoRecebimentoBO As TipoRecebimentoBO = New TipoRecebimentoBO(BDados)
				With TipoRecebimentoBO
					' Every column is read by name, so the DAL's query must return all of them; a
					' missing column makes the reader's name indexer throw. A DBNull in a code
					' column becomes 0, and a non-null value is converted from Object at run time
					' into the property's type.
					If dr("Cd_PessoaUsuaria") Is DBNull.Value = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If dr("Cd_AdministradoraFidelidade") Is DBNull.Value = False Then .CdAdministradoraFidelidade = dr("Cd_AdministradoraFidelidade") Else .CdAdministradoraFidelidade = 0
					If dr("Cd_BandeiraCartao") Is DBNull.Value = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
					If dr("Cd_GrupoTipoRecebimento") Is DBNull.Value = False Then .CdGrupoTipoRecebimento = dr("Cd_GrupoTipoRecebimento") Else .CdGrupoTipoRecebimento = 0
					If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
					' Text columns fall back to String.Empty, so after a DBNull these string
					' properties hold an empty string rather than Nothing.
					If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty
					' Flag columns fall back to Nothing, which Visual Basic turns into the default
					' of the property's type: False for a Boolean and 0 for a number. A stored
					' value that cannot be converted to that type raises InvalidCastException and
					' ends the whole query.
					If dr("Fl_AceitarDataAtual") Is DBNull.Value = False Then .FlAceitarDataAtual = dr("Fl_AceitarDataAtual") Else .FlAceitarDataAtual = Nothing
					If dr("Fl_AceitarDataFutura") Is DBNull.Value = False Then .FlAceitarDataFutura = dr("Fl_AceitarDataFutura") Else .FlAceitarDataFutura = Nothing
					If dr("Fl_AceitarDataPassada") Is DBNull.Value = False Then .FlAceitarDataPassada = dr("Fl_AceitarDataPassada") Else .FlAceitarDataPassada = Nothing
					If dr("Fl_AceitarDuplicidade") Is DBNull.Value = False Then .FlAceitarDuplicidade = dr("Fl_AceitarDuplicidade") Else .FlAceitarDuplicidade = Nothing
					If dr("Fl_AceitarValorNegativo") Is DBNull.Value = False Then .FlAceitarValorNegativo = dr("Fl_AceitarValorNegativo") Else .FlAceitarValorNegativo = Nothing
					If dr("Fl_AceitarValorPositivo") Is DBNull.Value = False Then .FlAceitarValorPositivo = dr("Fl_AceitarValorPositivo") Else .FlAceitarValorPositivo = Nothing
					If dr("Fl_AvisarParaAnotaNumero") Is DBNull.Value = False Then .FlAvisarParaAnotaNumero = dr("Fl_AvisarParaAnotaNumero") Else .FlAvisarParaAnotaNumero = Nothing
					If dr("Fl_DigAgencia") Is DBNull.Value = False Then .FlDigAgencia = dr("Fl_DigAgencia") Else .FlDigAgencia = Nothing
					If dr("Fl_DigBanco") Is DBNull.Value = False Then .FlDigBanco = dr("Fl_DigBanco") Else .FlDigBanco = Nothing
					If dr("Fl_DigCmc7") Is DBNull.Value = False Then .FlDigCmc7 = dr("Fl_DigCmc7") Else .FlDigCmc7 = Nothing
					If dr("Fl_DigConta") Is DBNull.Value = False Then .FlDigConta = dr("Fl_DigConta") Else .FlDigConta = Nothing
					If dr("Fl_DigNumero") Is DBNull.Value = False Then .FlDigNumero = dr("Fl_DigNumero") Else .FlDigNumero = Nothing
					If dr("Fl_DigOperacao") Is DBNull.Value = False Then .FlDigOperacao = dr("Fl_DigOperacao") Else .FlDigOperacao = Nothing
					If dr("Fl_DisCobranca") Is DBNull.Value = False Then .FlDisCobranca = dr("Fl_DisCobranca") Else .FlDisCobranca = Nothing
					If dr("Fl_DisParaSuprimento") Is DBNull.Value = False Then .FlDisParaSuprimento = dr("Fl_DisParaSuprimento") Else .FlDisParaSuprimento = Nothing
					If dr("Fl_eCartaFrete") Is DBNull.Value = False Then .FleCartaFrete = dr("Fl_eCartaFrete") Else .FleCartaFrete = Nothing
					If dr("Fl_eCheque") Is DBNull.Value = False Then .FleCheque = dr("Fl_eCheque") Else .FleCheque = Nothing
					If dr("Fl_eChequeTroco") Is DBNull.Value = False Then .FleChequeTroco = dr("Fl_eChequeTroco") Else .FleChequeTroco = Nothing
					If dr("Fl_eChequeTrocoRetornado") Is DBNull.Value = False Then .FleChequeTrocoRetornado = dr("Fl_eChequeTrocoRetornado") Else .FleChequeTrocoRetornado = Nothing
					' This code column defaults to Nothing instead of the 0 used for the Cd_
					' columns above; for a numeric property the result is the same zero.
					If dr("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value = False Then .CdModoAutorizacaoRecebimento = dr("Cd_ModoAutorizacaoRecebimento") Else .CdModoAutorizacaoRecebimento = Nothing
					If dr("Fl_eTransferenciaBanco") Is DBNull.Value = False Then .FleTransferenciaBanco = dr("Fl_eTransferenciaBanco") Else .FleTransferenciaBanco = Nothing
					If dr("Fl_eValeTrocoCartaFrete") Is DBNull.Value = False Then .FleValeTrocoCartaFrete = dr("Fl_eValeTrocoCartaFrete") Else .FleValeTrocoCartaFrete = Nothing
					If dr("Fl_PermitidoTroco") Is DBNull.Value = False Then .FlPermitidoTroco = dr("Fl_PermitidoTroco") Else .FlPermitidoTroco = Nothing
					If dr("Fl_PermitirTrocoNaVenda") Is DBNull.Value = False Then .FlPermitirTrocoNaVenda = dr("Fl_PermitirTrocoNaVenda") Else .FlPermitirTrocoNaVenda = Nothing
					If dr("Fl_SomarNoFaturamento") Is DBNull.Value = False Then .FlSomarNoFaturamento = dr("Fl_SomarNoFaturamento") Else .FlSomarNoFaturamento = Nothing
					If dr("Ic_eGeradoDeTefOuTecban") Is DBNull.Value = False Then .IceGeradoDeTefOuTecban = dr("Ic_eGeradoDeTefOuTecban") Else .IceGeradoDeTefOuTecban = Nothing
					If dr("Ic_EHaverEmitido") Is DBNull.Value = False Then .IcEHaverEmitido = dr("Ic_EHaverEmitido") Else .IcEHaverEmitido = Nothing
					If dr("Ic_EHaverRecebido") Is DBNull.Value = False Then .IcEHaverRecebido = dr("Ic_EHaverRecebido") Else .IcEHaverRecebido = Nothing
					If dr("Ic_EResgateFidelidade") Is DBNull.Value = False Then .IcEResgateFidelidade = dr("Ic_EResgateFidelidade") Else .IcEResgateFidelidade = Nothing
					If dr("Ic_ExigirRecebimentoMesmoValorCompra") Is DBNull.Value = False Then .IcExigirRecebimentoMesmoValorCompra = dr("Ic_ExigirRecebimentoMesmoValorCompra") Else .IcExigirRecebimentoMesmoValorCompra = Nothing
					If dr("Ic_PermitirSomenteUmCombustivelPorCupom") Is DBNull.Value = False Then .IcPermitirSomenteUmCombustivelPorCupom = dr("Ic_PermitirSomenteUmCombustivelPorCupom") Else .IcPermitirSomenteUmCombustivelPorCupom = Nothing
					If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
					If dr("Nm_Mensagem") Is DBNull.Value = False Then .NmMensagem = dr("Nm_Mensagem") Else .NmMensagem = String.Empty
					If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty
					' Numeric No_ columns also default to Nothing; for a numeric property a DBNull
					' and a stored 0 end up as the same value.
					If dr("No_ChecksumPAF") Is DBNull.Value = False Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
					If dr("No_SequenciaColunaRelatorioRecebimentos") Is DBNull.Value = False Then .NoSequenciaColunaRelatorioRecebimentos = dr("No_SequenciaColunaRelatorioRecebimentos") Else .NoSequenciaColunaRelatorioRecebimentos = Nothing
					If dr("No_TipoPagamento") Is DBNull.Value = False Then .NoTipoPagamento = dr("No_TipoPagamento") Else .NoTipoPagamento = Nothing
					If dr("No_TipoVencimento") Is DBNull.Value = False Then .NoTipoVencimento = dr("No_TipoVencimento") Else .NoTipoVencimento = Nothing
					' The admitted difference between purchase value and receipt value follows the
					' same rule, so a missing value reads as zero if the property is numeric.
					If dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Is DBNull.Value = False Then .VlAdmitidoDiferencaValorCompraERecebimento = dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Else .VlAdmitidoDiferencaValorCompraERecebimento = Nothing
					' These description and name columns sit next to the codes above and get
					' String.Empty on DBNull, like the other text columns.
					If dr("Ds_TipoPagamento") Is DBNull.Value = False Then .DsTipoPagamento = dr("Ds_TipoPagamento") Else .DsTipoPagamento = String.Empty
					If dr("Ds_TipoVencimento") Is DBNull.Value = False Then .DsTipoVencimento = dr("Ds_TipoVencimento") Else .DsTipoVencimento = String.Empty
					If dr("Nm_BandeiraCartao") Is DBNull.Value = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
					If dr("Ds_GrupoTipoRecebimento") Is DBNull.Value = False Then .DsGrupoTipoRecebimento = dr("Ds_GrupoTipoRecebimento") Else .DsGrupoTipoRecebimento = String.Empty
					If dr("No_FormaPagamentoNfe") Is DBNull.Value = False Then .NoFormaPagamentoNfe = dr("No_FormaPagamentoNfe") Else .NoFormaPagamentoNfe = Nothing
					If dr("No_TipoIntegracaoRecebimento") Is DBNull.Value = False Then .NoTipoIntegracaoRecebimento = dr("No_TipoIntegracaoRecebimento") Else .NoTipoIntegracaoRecebimento = Nothing
					If dr("Ic_AceitoPOS") Is DBNull.Value = False Then .IcAceitoPOS = dr("Ic_AceitoPOS") Else .IcAceitoPOS = Nothing
					' No_CheckSum defaults to an explicit 0, while No_ChecksumPAF above defaults
					' to Nothing.
					If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
				End With
				' An object is added only after all of its columns are copied, so a conversion
				' error on any column stops the query before that row is added.
				TipoRecebimentoBOList.Add(TipoRecebimentoBO)
			End While
		Catch ex As Exception
			' Any exception, including the permission error, goes back to the caller as the same
			' exception object; the Finally block still runs first.
			Throw ex
		Finally
			' The connection is closed on every path, success or failure, and the reader is closed
			' afterwards if the DAL returned one.
			BDados.FecharConexao()
			If dr IsNot Nothing Then dr.Close()
		End Try
		Return TipoRecebimentoBOList
	End Function

	''' <summary>
	''' Método Obter é chamado pela venda para retornar as informações do cadastro do recebimento na sua carteira de compromissos pendentes
	''' </summary>
	''' <param name="CdPessoaUsuaria">Código do Usuária pesquisada na carteira de recebimentos</param>
	''' <param name="CdTipoRecebimento">Código do Recebimento</param>
	''' <returns>TipoRecebimentoBO</returns>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As TipoRecebimentoBO
		' A zero user code is refused before any database work, so Obter never opens the
		' connection for an incomplete key; Obter(0, 5) throws here.
		If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta Obter da TipoRecebimento, não foi informado o código CdPessoaUsuaria para pesquisa")
		' A zero receipt-type code is refused the same way; Obter(3, 0) passes the first check and
		' throws here, still before any connection is opened.
		If CdTipoRecebimento = 0 Then Throw New Exception("Erro na consulta do TipoRecebimento, não foi informado o código CdTipoRecebimento para pesquisa")
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		' Assigned only once the DAL returns a reader; the Finally block checks it for Nothing
		' before closing it.
		Dim dr As System.Data.Common.DbDataReader
		' Stays Nothing when the DAL returns no row, and that Nothing is what Obter returns for a
		' key that does not exist.
		Dim TipoRecebimentoBO As TipoRecebimentoBO = Nothing
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' The user code and the receipt-type code go to the DAL together; the two checks above
			' make sure neither is 0.
			dr = DAL._obter(BDados, CdPessoaUsuaria, CdTipoRecebimento)
			' Only the first row is read, and any further rows from the DAL are ignored, so the
			' key is expected to pick out at most one record.
			If dr.Read Then
				TipoRecebimentoBO = New TipoRecebimentoBO(BDados)
				With TipoRecebimentoBO
					' Uses the same column-to-property mapping as Consultar and _consultar; a
					' column added to one mapping block needs the same line in the others, or
					' objects from different methods will differ.
					If dr("Cd_PessoaUsuaria") Is DBNull.Value = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If dr("Cd_AdministradoraFidelidade") Is DBNull.Value = False Then .CdAdministradoraFidelidade = dr("Cd_AdministradoraFidelidade") Else .CdAdministradoraFidelidade = 0
					If dr("Cd_BandeiraCartao") Is DBNull.Value = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
					If dr("Cd_GrupoTipoRecebimento") Is DBNull.Value = False Then .CdGrupoTipoRecebimento = dr("Cd_GrupoTipoRecebimento") Else .CdGrupoTipoRecebimento = 0
					If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
					If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty
					If dr("Fl_AceitarDataAtual") Is DBNull.Value = False Then .FlAceitarDataAtual = dr("Fl_AceitarDataAtual") Else .FlAceitarDataAtual = Nothing
					If dr("Fl_AceitarDataFutura") Is DBNull.Value = False Then .FlAceitarDataFutura = dr("Fl_AceitarDataFutura") Else .FlAceitarDataFutura = Nothing
					If dr("Fl_AceitarDataPassada") Is DBNull.Value = False Then .FlAceitarDataPassada = dr("Fl_AceitarDataPassada") Else .FlAceitarDataPassada = Nothing
					If dr("Fl_AceitarDuplicidade") Is DBNull.Value = False Then .FlAceitarDuplicidade = dr("Fl_AceitarDuplicidade") Else .FlAceitarDuplicidade = Nothing
					If dr("Fl_AceitarValorNegativo") Is DBNull.Value = False Then .FlAceitarValorNegativo = dr("Fl_AceitarValorNegativo") Else .FlAceitarValorNegativo = Nothing
					If dr("Fl_AceitarValorPositivo") Is DBNull.Value = False Then .FlAceitarValorPositivo = dr("Fl_AceitarValorPositivo") Else .FlAceitarValorPositivo = Nothing
					If dr("Fl_AvisarParaAnotaNumero") Is DBNull.Value = False Then .FlAvisarParaAnotaNumero = dr("Fl_AvisarParaAnotaNumero") Else .FlAvisarParaAnotaNumero = Nothing
					If dr("Fl_DigAgencia") Is DBNull.Value = False Then .FlDigAgencia = dr("Fl_DigAgencia") Else .FlDigAgencia = Nothing
					If dr("Fl_DigBanco") Is DBNull.Value = False Then .FlDigBanco = dr("Fl_DigBanco") Else .FlDigBanco = Nothing
					If dr("Fl_DigCmc7") Is DBNull.Value = False Then .FlDigCmc7 = dr("Fl_DigCmc7") Else .FlDigCmc7 = Nothing
					If dr("Fl_DigConta") Is DBNull.Value = False Then .FlDigConta = dr("Fl_DigConta") Else .FlDigConta = Nothing
					If dr("Fl_DigNumero") Is DBNull.Value = False Then .FlDigNumero = dr("Fl_DigNumero") Else .FlDigNumero = Nothing
					If dr("Fl_DigOperacao") Is DBNull.Value = False Then .FlDigOperacao = dr("Fl_DigOperacao") Else .FlDigOperacao = Nothing
					If dr("Fl_DisCobranca") Is DBNull.Value = False Then .FlDisCobranca = dr("Fl_DisCobranca") Else .FlDisCobranca = Nothing
					If dr("Fl_DisParaSuprimento") Is DBNull.Value = False Then .FlDisParaSuprimento = dr("Fl_DisParaSuprimento") Else .FlDisParaSuprimento = Nothing
					If dr("Fl_eCartaFrete") Is DBNull.Value = False Then .FleCartaFrete = dr("Fl_eCartaFrete") Else .FleCartaFrete = Nothing
					If dr("Fl_eCheque") Is DBNull.Value = False Then .FleCheque = dr("Fl_eCheque") Else .FleCheque = Nothing
					If dr("Fl_eChequeTroco") Is DBNull.Value = False Then .FleChequeTroco = dr("Fl_eChequeTroco") Else .FleChequeTroco = Nothing
					If dr("Fl_eChequeTrocoRetornado") Is DBNull.Value = False Then .FleChequeTrocoRetornado = dr("Fl_eChequeTrocoRetornado") Else .FleChequeTrocoRetornado = Nothing
					If dr("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value = False Then .CdModoAutorizacaoRecebimento = dr("Cd_ModoAutorizacaoRecebimento") Else .CdModoAutorizacaoRecebimento = Nothing
					If dr("Fl_eTransferenciaBanco") Is DBNull.Value = False Then .FleTransferenciaBanco = dr("Fl_eTransferenciaBanco") Else .FleTransferenciaBanco = Nothing
					If dr("Fl_eValeTrocoCartaFrete") Is DBNull.Value = False Then .FleValeTrocoCartaFrete = dr("Fl_eValeTrocoCartaFrete") Else .FleValeTrocoCartaFrete = Nothing
					If dr("Fl_PermitidoTroco") Is DBNull.Value = False Then .FlPermitidoTroco = dr("Fl_PermitidoTroco") Else .FlPermitidoTroco = Nothing
					If dr("Fl_PermitirTrocoNaVenda") Is DBNull.Value = False Then .FlPermitirTrocoNaVenda = dr("Fl_PermitirTrocoNaVenda") Else .FlPermitirTrocoNaVenda = Nothing
					If dr("Fl_SomarNoFaturamento") Is DBNull.Value = False Then .FlSomarNoFaturamento = dr("Fl_SomarNoFaturamento") Else .FlSomarNoFaturamento = Nothing
					If dr("Ic_eGeradoDeTefOuTecban") Is DBNull.Value = False Then .IceGeradoDeTefOuTecban = dr("Ic_eGeradoDeTefOuTecban") Else .IceGeradoDeTefOuTecban = Nothing
					If dr("Ic_EHaverEmitido") Is DBNull.Value = False Then .IcEHaverEmitido = dr("Ic_EHaverEmitido") Else .IcEHaverEmitido = Nothing
					If dr("Ic_EHaverRecebido") Is DBNull.Value = False Then .IcEHaverRecebido = dr("Ic_EHaverRecebido") Else .IcEHaverRecebido = Nothing
					If dr("Ic_EResgateFidelidade") Is DBNull.Value = False Then .IcEResgateFidelidade = dr("Ic_EResgateFidelidade") Else .IcEResgateFidelidade = Nothing
					If dr("Ic_ExigirRecebimentoMesmoValorCompra") Is DBNull.Value = False Then .IcExigirRecebimentoMesmoValorCompra = dr("Ic_ExigirRecebimentoMesmoValorCompra") Else .IcExigirRecebimentoMesmoValorCompra = Nothing
					If dr("Ic_PermitirSomenteUmCombustivelPorCupom") Is DBNull.Value = False Then .IcPermitirSomenteUmCombustivelPorCupom = dr("Ic_PermitirSomenteUmCombustivelPorCupom") Else .IcPermitirSomenteUmCombustivelPorCupom = Nothing
					If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
					If dr("Nm_Mensagem") Is DBNull.Value = False Then .NmMensagem = dr("Nm_Mensagem") Else .NmMensagem = String.Empty
					If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty
					If dr("No_ChecksumPAF") Is DBNull.Value = False Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
					If dr("No_SequenciaColunaRelatorioRecebimentos") Is DBNull.Value = False Then .NoSequenciaColunaRelatorioRecebimentos = dr("No_SequenciaColunaRelatorioRecebimentos") Else .NoSequenciaColunaRelatorioRecebimentos = Nothing
					If dr("No_TipoPagamento") Is DBNull.Value = False Then .NoTipoPagamento = dr("No_TipoPagamento") Else .NoTipoPagamento = Nothing
					If dr("No_TipoVencimento") Is DBNull.Value = False Then .NoTipoVencimento = dr("No_TipoVencimento") Else .NoTipoVencimento = Nothing
					If dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Is DBNull.Value = False Then .VlAdmitidoDiferencaValorCompraERecebimento = dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Else .VlAdmitidoDiferencaValorCompraERecebimento = Nothing
					If dr("Ds_TipoPagamento") Is DBNull.Value = False Then .DsTipoPagamento = dr("Ds_TipoPagamento") Else .DsTipoPagamento = String.Empty
					If dr("Ds_TipoVencimento") Is DBNull.Value = False Then .DsTipoVencimento = dr("Ds_TipoVencimento") Else .DsTipoVencimento = String.Empty
					If dr("Nm_BandeiraCartao") Is DBNull.Value = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
					If dr("Ds_GrupoTipoRecebimento") Is DBNull.Value = False Then .DsGrupoTipoRecebimento = dr("Ds_GrupoTipoRecebimento") Else .DsGrupoTipoRecebimento = String.Empty
					If dr("No_FormaPagamentoNfe") Is DBNull.Value = False Then .NoFormaPagamentoNfe = dr("No_FormaPagamentoNfe") Else .NoFormaPagamentoNfe = Nothing
					If dr("No_TipoIntegracaoRecebimento") Is DBNull.Value = False Then .NoTipoIntegracaoRecebimento = dr("No_TipoIntegracaoRecebimento") Else .NoTipoIntegracaoRecebimento = Nothing
					If dr("Ic_AceitoPOS") Is DBNull.Value = False Then .IcAceitoPOS = dr("Ic_AceitoPOS") Else .IcAceitoPOS = Nothing
					If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If dr IsNot Nothing Then dr.Close()
		End Try
		' Either a fully mapped object or Nothing; callers must check for Nothing before using the
		' result.
		Return TipoRecebimentoBO
	End Function

	''' <summary>
	''' Método interno chamado por outras BPs do sistema 
	''' </summary>
	''' <param name="CdPessoaUsuaria">0</param>
	''' <param name="CdAdministradoraFidelidade">0</param>
	''' <param name="CdBandeiraCartao">0</param>
	''' <param name="CdGrupoTipoRecebimento">0</param>
	''' <param name="CdTipoRecebimento">0</param>
	''' <param name="NoTipoPagamento">0</param>
	''' <param name="NoTipoVencimento">0</param>
	Friend Function _consultar(Optional CdPessoaUsuaria As Integer = Nothing, Optional CdAdministradoraFidelidade As Integer = Nothing, Optional CdBandeiraCartao As Integer = Nothing, Optional CdGrupoTipoRecebimento As Integer = Nothing, Optional CdTipoRecebimento As Byte = Nothing, Optional DsCadastroECF As String = "", Optional NmTipoRecebimento As String = "", Optional NoTipoPagamento As Byte = Nothing, Optional NoTipoVencimento As Byte = Nothing, Optional FlPermitidoTroco As Integer = -1, Optional FlDisParaSuprimento As Integer = -1, Optional IcAceitoPOS As Integer = -1, Optional IcDisponivelNaCobranca As Integer = -1) As List(Of TipoRecebimentoBO)
		' Same query and mapping as Consultar, but meant for other components that already hold
		' the connection through the Friend constructor.
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Dim dr As System.Data.Common.DbDataReader = Nothing
		Dim TipoRecebimentoBOList As List(Of TipoRecebimentoBO) = New List(Of TipoRecebimentoBO)
		Try
			' No AbrirConexao comes before this check: the caller must have BDados open, and the
			' connection stays open afterwards for the caller's further work.
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' The filters behave as in Consultar: 0 or empty strings for omitted codes and text,
			' -1 for omitted flags, and CdTipoRecebimento limited to the Byte range 0 to 255.
			dr = DAL._consultar(BDados, CdPessoaUsuaria, CdAdministradoraFidelidade, CdBandeiraCartao, CdGrupoTipoRecebimento, CdTipoRecebimento, DsCadastroECF, NmTipoRecebimento, NoTipoPagamento, NoTipoVencimento, FlPermitidoTroco, FlDisParaSuprimento, IcAceitoPOS, IcDisponivelNaCobranca)
			While dr.Read
				Dim TipoRecebimentoBO As TipoRecebimentoBO = New TipoRecebimentoBO(BDados)
				With TipoRecebimentoBO
					' The mapping matches Consultar column for column, including the fallbacks of
					' 0, String.Empty and Nothing.
					If dr("Cd_PessoaUsuaria") Is DBNull.Value = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If dr("Cd_AdministradoraFidelidade") Is DBNull.Value = False Then .CdAdministradoraFidelidade = dr("Cd_AdministradoraFidelidade") Else .CdAdministradoraFidelidade = 0
					If dr("Cd_BandeiraCartao") Is DBNull.Value = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
					If dr("Cd_GrupoTipoRecebimento") Is DBNull.Value = False Then .CdGrupoTipoRecebimento = dr("Cd_GrupoTipoRecebimento") Else .CdGrupoTipoRecebimento = 0
					If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
					If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty
					If dr("Fl_AceitarDataAtual") Is DBNull.Value = False Then .FlAceitarDataAtual = dr("Fl_AceitarDataAtual") Else .FlAceitarDataAtual = Nothing
					If dr("Fl_AceitarDataFutura") Is DBNull.Value = False Then .FlAceitarDataFutura = dr("Fl_AceitarDataFutura") Else .FlAceitarDataFutura = Nothing
					If dr("Fl_AceitarDataPassada") Is DBNull.Value = False Then .FlAceitarDataPassada = dr("Fl_AceitarDataPassada") Else .FlAceitarDataPassada = Nothing
					If dr("Fl_AceitarDuplicidade") Is DBNull.Value = False Then .FlAceitarDuplicidade = dr("Fl_AceitarDuplicidade") Else .FlAceitarDuplicidade = Nothing
					If dr("Fl_AceitarValorNegativo") Is DBNull.Value = False Then .FlAceitarValorNegativo = dr("Fl_AceitarValorNegativo") Else .FlAceitarValorNegativo = Nothing
					If dr("Fl_AceitarValorPositivo") Is DBNull.Value = False Then .FlAceitarValorPositivo = dr("Fl_AceitarValorPositivo") Else .FlAceitarValorPositivo = Nothing
					If dr("Fl_AvisarParaAnotaNumero") Is DBNull.Value = False Then .FlAvisarParaAnotaNumero = dr("Fl_AvisarParaAnotaNumero") Else .FlAvisarParaAnotaNumero = Nothing
					If dr("Fl_DigAgencia") Is DBNull.Value = False Then .FlDigAgencia = dr("Fl_DigAgencia") Else .FlDigAgencia = Nothing
					If dr("Fl_DigBanco") Is DBNull.Value = False Then .FlDigBanco = dr("Fl_DigBanco") Else .FlDigBanco = Nothing
					If dr("Fl_DigCmc7") Is DBNull.Value = False Then .FlDigCmc7 = dr("Fl_DigCmc7") Else .FlDigCmc7 = Nothing
					If dr("Fl_DigConta") Is DBNull.Value = False Then .FlDigConta = dr("Fl_DigConta") Else .FlDigConta = Nothing
					If dr("Fl_DigNumero") Is DBNull.Value = False Then .FlDigNumero = dr("Fl_DigNumero") Else .FlDigNumero = Nothing
					If dr("Fl_DigOperacao") Is DBNull.Value = False Then .FlDigOperacao = dr("Fl_DigOperacao") Else .FlDigOperacao = Nothing
					If dr("Fl_DisCobranca") Is DBNull.Value = False Then .FlDisCobranca = dr("Fl_DisCobranca") Else .FlDisCobranca = Nothing
					If dr("Fl_DisParaSuprimento") Is DBNull.Value = False Then .FlDisParaSuprimento = dr("Fl_DisParaSuprimento") Else .FlDisParaSuprimento = Nothing
					If dr("Fl_eCartaFrete") Is DBNull.Value = False Then .FleCartaFrete = dr("Fl_eCartaFrete") Else .FleCartaFrete = Nothing
					If dr("Fl_eCheque") Is DBNull.Value = False Then .FleCheque = dr("Fl_eCheque") Else .FleCheque = Nothing
					If dr("Fl_eChequeTroco") Is DBNull.Value = False Then .FleChequeTroco = dr("Fl_eChequeTroco") Else .FleChequeTroco = Nothing
					If dr("Fl_eChequeTrocoRetornado") Is DBNull.Value = False Then .FleChequeTrocoRetornado = dr("Fl_eChequeTrocoRetornado") Else .FleChequeTrocoRetornado = Nothing
					If dr("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value = False Then .CdModoAutorizacaoRecebimento = dr("Cd_ModoAutorizacaoRecebimento") Else .CdModoAutorizacaoRecebimento = Nothing
					If dr("Fl_eTransferenciaBanco") Is DBNull.Value = False Then .FleTransferenciaBanco = dr("Fl_eTransferenciaBanco") Else .FleTransferenciaBanco = Nothing
					If dr("Fl_eValeTrocoCartaFrete") Is DBNull.Value = False Then .FleValeTrocoCartaFrete = dr("Fl_eValeTrocoCartaFrete") Else .FleValeTrocoCartaFrete = Nothing
					If dr("Fl_PermitidoTroco") Is DBNull.Value = False Then .FlPermitidoTroco = dr("Fl_PermitidoTroco") Else .FlPermitidoTroco = Nothing
					If dr("Fl_PermitirTrocoNaVenda") Is DBNull.Value = False Then .FlPermitirTrocoNaVenda = dr("Fl_PermitirTrocoNaVenda") Else .FlPermitirTrocoNaVenda = Nothing
					If dr("Fl_SomarNoFaturamento") Is DBNull.Value = False Then .FlSomarNoFaturamento = dr("Fl_SomarNoFaturamento") Else .FlSomarNoFaturamento = Nothing
					If dr("Ic_eGeradoDeTefOuTecban") Is DBNull.Value = False Then .IceGeradoDeTefOuTecban = dr("Ic_eGeradoDeTefOuTecban") Else .IceGeradoDeTefOuTecban = Nothing
					If dr("Ic_EHaverEmitido") Is DBNull.Value = False Then .IcEHaverEmitido = dr("Ic_EHaverEmitido") Else .IcEHaverEmitido = Nothing
					If dr("Ic_EHaverRecebido") Is DBNull.Value = False Then .IcEHaverRecebido = dr("Ic_EHaverRecebido") Else .IcEHaverRecebido = Nothing
					If dr("Ic_EResgateFidelidade") Is DBNull.Value = False Then .IcEResgateFidelidade = dr("Ic_EResgateFidelidade") Else .IcEResgateFidelidade = Nothing
					If dr("Ic_ExigirRecebimentoMesmoValorCompra") Is DBNull.Value = False Then .IcExigirRecebimentoMesmoValorCompra = dr("Ic_ExigirRecebimentoMesmoValorCompra") Else .IcExigirRecebimentoMesmoValorCompra = Nothing
					If dr("Ic_PermitirSomenteUmCombustivelPorCupom") Is DBNull.Value = False Then .IcPermitirSomenteUmCombustivelPorCupom = dr("Ic_PermitirSomenteUmCombustivelPorCupom") Else .IcPermitirSomenteUmCombustivelPorCupom = Nothing
					If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
					If dr("Nm_Mensagem") Is DBNull.Value = False Then .NmMensagem = dr("Nm_Mensagem") Else .NmMensagem = String.Empty
					If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty
					If dr("No_ChecksumPAF") Is DBNull.Value = False Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
					If dr("No_SequenciaColunaRelatorioRecebimentos") Is DBNull.Value = False Then .NoSequenciaColunaRelatorioRecebimentos = dr("No_SequenciaColunaRelatorioRecebimentos") Else .NoSequenciaColunaRelatorioRecebimentos = Nothing
					If dr("No_TipoPagamento") Is DBNull.Value = False Then .NoTipoPagamento = dr("No_TipoPagamento") Else .NoTipoPagamento = Nothing
					If dr("No_TipoVencimento") Is DBNull.Value = False Then .NoTipoVencimento = dr("No_TipoVencimento") Else .NoTipoVencimento = Nothing
					If dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Is DBNull.Value = False Then .VlAdmitidoDiferencaValorCompraERecebimento = dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Else .VlAdmitidoDiferencaValorCompraERecebimento = Nothing
					If dr("Ds_TipoPagamento") Is DBNull.Value = False Then .DsTipoPagamento = dr("Ds_TipoPagamento") Else .DsTipoPagamento = String.Empty
					If dr("Ds_TipoVencimento") Is DBNull.Value = False Then .DsTipoVencimento = dr("Ds_TipoVencimento") Else .DsTipoVencimento = String.Empty
					If dr("Nm_BandeiraCartao") Is DBNull.Value = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
					If dr("Ds_GrupoTipoRecebimento") Is DBNull.Value = False Then .DsGrupoTipoRecebimento = dr("Ds_GrupoTipoRecebimento") Else .DsGrupoTipoRecebimento = String.Empty
					If dr("No_FormaPagamentoNfe") Is DBNull.Value = False Then .NoFormaPagamentoNfe = dr("No_FormaPagamentoNfe") Else .NoFormaPagamentoNfe = Nothing
					If dr("No_TipoIntegracaoRecebimento") Is DBNull.Value = False Then .NoTipoIntegracaoRecebimento = dr("No_TipoIntegracaoRecebimento") Else .NoTipoIntegracaoRecebimento = Nothing
					If dr("Ic_AceitoPOS") Is DBNull.Value = False Then .IcAceitoPOS = dr("Ic_AceitoPOS") Else .IcAceitoPOS = Nothing
					If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
				End With
				' Rows are appended in reader order; an empty result gives an empty list.
				TipoRecebimentoBOList.Add(TipoRecebimentoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed here; the connection belongs to the caller and is left as
			' the caller opened it.
			If dr IsNot Nothing Then dr.Close()
		End Try
		Return TipoRecebimentoBOList
	End Function

	''' <summary>
	''' Método Obter é uma função privada chamada para o objeto visual
	''' </summary>
	''' <param name="CdPessoaUsuaria">Código da Pessoa Usuária</param>
	''' <param name="CdTipoRecebimento">Código do TipoRecebimento</param>
	''' <returns>TipoRecebimentoBO</returns>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Integer) As TipoRecebimentoBO
		' Only the receipt-type code is required; unlike Obter, a CdPessoaUsuaria of 0 is passed
		' on to the DAL without being refused.
		If CdTipoRecebimento = 0 Then Throw New Exception("Erro na consulta da TipoRecebimento, não foi informado o código para pesquisa")
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Dim dr As System.Data.Common.DbDataReader
		Dim TipoRecebimentoBO As TipoRecebimentoBO = Nothing
		Try
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' Runs on the connection the caller opened; no AbrirConexao or FecharConexao appears
			' in this method.
			dr = DAL._obter(BDados, CdPessoaUsuaria, CdTipoRecebimento)
			' As in Obter, only the first row is mapped, and Nothing is returned when the DAL
			' finds none.
			If dr.Read Then
				TipoRecebimentoBO = New TipoRecebimentoBO(BDados)
				With TipoRecebimentoBO
					' Same mapping block as Obter, so both methods return objects with the same
					' properties filled.
					If dr("Cd_PessoaUsuaria") Is DBNull.Value = False Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If dr("Cd_AdministradoraFidelidade") Is DBNull.Value = False Then .CdAdministradoraFidelidade = dr("Cd_AdministradoraFidelidade") Else .CdAdministradoraFidelidade = 0
					If dr("Cd_BandeiraCartao") Is DBNull.Value = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
					If dr("Cd_GrupoTipoRecebimento") Is DBNull.Value = False Then .CdGrupoTipoRecebimento = dr("Cd_GrupoTipoRecebimento") Else .CdGrupoTipoRecebimento = 0
					If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
					If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty
					If dr("Fl_AceitarDataAtual") Is DBNull.Value = False Then .FlAceitarDataAtual = dr("Fl_AceitarDataAtual") Else .FlAceitarDataAtual = Nothing
					If dr("Fl_AceitarDataFutura") Is DBNull.Value = False Then .FlAceitarDataFutura = dr("Fl_AceitarDataFutura") Else .FlAceitarDataFutura = Nothing
					If dr("Fl_AceitarDataPassada") Is DBNull.Value = False Then .FlAceitarDataPassada = dr("Fl_AceitarDataPassada") Else .FlAceitarDataPassada = Nothing
					If dr("Fl_AceitarDuplicidade") Is DBNull.Value = False Then .FlAceitarDuplicidade = dr("Fl_AceitarDuplicidade") Else .FlAceitarDuplicidade = Nothing
					If dr("Fl_AceitarValorNegativo") Is DBNull.Value = False Then .FlAceitarValorNegativo = dr("Fl_AceitarValorNegativo") Else .FlAceitarValorNegativo = Nothing
					If dr("Fl_AceitarValorPositivo") Is DBNull.Value = False Then .FlAceitarValorPositivo = dr("Fl_AceitarValorPositivo") Else .FlAceitarValorPositivo = Nothing
					If dr("Fl_AvisarParaAnotaNumero") Is DBNull.Value = False Then .FlAvisarParaAnotaNumero = dr("Fl_AvisarParaAnotaNumero") Else .FlAvisarParaAnotaNumero = Nothing
					If dr("Fl_DigAgencia") Is DBNull.Value = False Then .FlDigAgencia = dr("Fl_DigAgencia") Else .FlDigAgencia = Nothing
					If dr("Fl_DigBanco") Is DBNull.Value = False Then .FlDigBanco = dr("Fl_DigBanco") Else .FlDigBanco = Nothing
					If dr("Fl_DigCmc7") Is DBNull.Value = False Then .FlDigCmc7 = dr("Fl_DigCmc7") Else .FlDigCmc7 = Nothing
					If dr("Fl_DigConta") Is DBNull.Value = False Then .FlDigConta = dr("Fl_DigConta") Else .FlDigConta = Nothing
					If dr("Fl_DigNumero") Is DBNull.Value = False Then .FlDigNumero = dr("Fl_DigNumero") Else .FlDigNumero = Nothing
					If dr("Fl_DigOperacao") Is DBNull.Value = False Then .FlDigOperacao = dr("Fl_DigOperacao") Else .FlDigOperacao = Nothing
					If dr("Fl_DisCobranca") Is DBNull.Value = False Then .FlDisCobranca = dr("Fl_DisCobranca") Else .FlDisCobranca = Nothing
					If dr("Fl_DisParaSuprimento") Is DBNull.Value = False Then .FlDisParaSuprimento = dr("Fl_DisParaSuprimento") Else .FlDisParaSuprimento = Nothing
					If dr("Fl_eCartaFrete") Is DBNull.Value = False Then .FleCartaFrete = dr("Fl_eCartaFrete") Else .FleCartaFrete = Nothing
					If dr("Fl_eCheque") Is DBNull.Value = False Then .FleCheque = dr("Fl_eCheque") Else .FleCheque = Nothing
					If dr("Fl_eChequeTroco") Is DBNull.Value = False Then .FleChequeTroco = dr("Fl_eChequeTroco") Else .FleChequeTroco = Nothing
					If dr("Fl_eChequeTrocoRetornado") Is DBNull.Value = False Then .FleChequeTrocoRetornado = dr("Fl_eChequeTrocoRetornado") Else .FleChequeTrocoRetornado = Nothing
					If dr("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value = False Then .CdModoAutorizacaoRecebimento = dr("Cd_ModoAutorizacaoRecebimento") Else .CdModoAutorizacaoRecebimento = Nothing
					If dr("Fl_eTransferenciaBanco") Is DBNull.Value = False Then .FleTransferenciaBanco = dr("Fl_eTransferenciaBanco") Else .FleTransferenciaBanco = Nothing
					If dr("Fl_eValeTrocoCartaFrete") Is DBNull.Value = False Then .FleValeTrocoCartaFrete = dr("Fl_eValeTrocoCartaFrete") Else .FleValeTrocoCartaFrete = Nothing
					If dr("Fl_PermitidoTroco") Is DBNull.Value = False Then .FlPermitidoTroco = dr("Fl_PermitidoTroco") Else .FlPermitidoTroco = Nothing
					If dr("Fl_PermitirTrocoNaVenda") Is DBNull.Value = False Then .FlPermitirTrocoNaVenda = dr("Fl_PermitirTrocoNaVenda") Else .FlPermitirTrocoNaVenda = Nothing
					If dr("Fl_SomarNoFaturamento") Is DBNull.Value = False Then .FlSomarNoFaturamento = dr("Fl_SomarNoFaturamento") Else .FlSomarNoFaturamento = Nothing
					If dr("Ic_eGeradoDeTefOuTecban") Is DBNull.Value = False Then .IceGeradoDeTefOuTecban = dr("Ic_eGeradoDeTefOuTecban") Else .IceGeradoDeTefOuTecban = Nothing
					If dr("Ic_EHaverEmitido") Is DBNull.Value = False Then .IcEHaverEmitido = dr("Ic_EHaverEmitido") Else .IcEHaverEmitido = Nothing
					If dr("Ic_EHaverRecebido") Is DBNull.Value = False Then .IcEHaverRecebido = dr("Ic_EHaverRecebido") Else .IcEHaverRecebido = Nothing
					If dr("Ic_EResgateFidelidade") Is DBNull.Value = False Then .IcEResgateFidelidade = dr("Ic_EResgateFidelidade") Else .IcEResgateFidelidade = Nothing
					If dr("Ic_ExigirRecebimentoMesmoValorCompra") Is DBNull.Value = False Then .IcExigirRecebimentoMesmoValorCompra = dr("Ic_ExigirRecebimentoMesmoValorCompra") Else .IcExigirRecebimentoMesmoValorCompra = Nothing
					If dr("Ic_PermitirSomenteUmCombustivelPorCupom") Is DBNull.Value = False Then .IcPermitirSomenteUmCombustivelPorCupom = dr("Ic_PermitirSomenteUmCombustivelPorCupom") Else .IcPermitirSomenteUmCombustivelPorCupom = Nothing
					If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
					If dr("Nm_Mensagem") Is DBNull.Value = False Then .NmMensagem = dr("Nm_Mensagem") Else .NmMensagem = String.Empty
					If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty
					If dr("No_ChecksumPAF") Is DBNull.Value = False Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
					If dr("No_SequenciaColunaRelatorioRecebimentos") Is DBNull.Value = False Then .NoSequenciaColunaRelatorioRecebimentos = dr("No_SequenciaColunaRelatorioRecebimentos") Else .NoSequenciaColunaRelatorioRecebimentos = Nothing
					If dr("No_TipoPagamento") Is DBNull.Value = False Then .NoTipoPagamento = dr("No_TipoPagamento") Else .NoTipoPagamento = Nothing
					If dr("No_TipoVencimento") Is DBNull.Value = False Then .NoTipoVencimento = dr("No_TipoVencimento") Else .NoTipoVencimento = Nothing
					If dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Is DBNull.Value = False Then .VlAdmitidoDiferencaValorCompraERecebimento = dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Else .VlAdmitidoDiferencaValorCompraERecebimento = Nothing
					If dr("Ds_TipoPagamento") Is DBNull.Value = False Then .DsTipoPagamento = dr("Ds_TipoPagamento") Else .DsTipoPagamento = String.Empty
					If dr("Ds_TipoVencimento") Is DBNull.Value = False Then .DsTipoVencimento = dr("Ds_TipoVencimento") Else .DsTipoVencimento = String.Empty
					If dr("Nm_BandeiraCartao") Is DBNull.Value = False Then .NmBandeiraCartao = dr("Nm_BandeiraCartao") Else .NmBandeiraCartao = String.Empty
					If dr("Ds_GrupoTipoRecebimento") Is DBNull.Value = False Then .DsGrupoTipoRecebimento = dr("Ds_GrupoTipoRecebimento") Else .DsGrupoTipoRecebimento = String.Empty
					If dr("No_FormaPagamentoNfe") Is DBNull.Value = False Then .NoFormaPagamentoNfe = dr("No_FormaPagamentoNfe") Else .NoFormaPagamentoNfe = Nothing
					If dr("No_TipoIntegracaoRecebimento") Is DBNull.Value = False Then .NoTipoIntegracaoRecebimento = dr("No_TipoIntegracaoRecebimento") Else .NoTipoIntegracaoRecebimento = Nothing
					If dr("Ic_AceitoPOS") Is DBNull.Value = False Then .IcAceitoPOS = dr("Ic_AceitoPOS") Else .IcAceitoPOS = Nothing
					If dr("No_CheckSum") Is DBNull.Value = False Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			' Closes only the reader and leaves the shared connection open for the caller.
			If dr IsNot Nothing Then dr.Close()
		End Try
		Return TipoRecebimentoBO
	End Function

	''' <summary>
	''' Método Salvar é chamado pela venda ou recebimento junto as informações de gestão do tipoRecebimento
	''' </summary>
	''' <param name="TipoRecebimentoBO">a camada de objeto TipoRecebimentoBO</param>
	Public Sub Salvar(ByRef TipoRecebimentoBO As List(Of TipoRecebimentoBO))
		Try
			' The permission check runs on a short-lived connection that is closed again before
			' the transaction begins, so the user lookup is outside the transaction.
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			BDados.FecharConexao()
			' RequiresNew starts a transaction of its own even if one is already active. The
			' connection is reopened inside the scope so that it is opened while this new
			' transaction is the current one.
			Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' The whole list is written in one transaction, in list order.
				For Each TipoRecebimento As TipoRecebimentoBO In TipoRecebimentoBO
					' Only objects whose FoiAtualizado is True are written, and unchanged ones are
					' skipped. An empty list, or one with no changed objects, completes the scope
					' without writing anything.
					If TipoRecebimento.FoiAtualizado Then
						' Each object is pointed at this class's connection before _salvar, so
						' every write goes through the connection opened inside the scope, even
						' for objects built elsewhere.
						TipoRecebimento.DefinirBDados(BDados)
						TipoRecebimento._salvar()
					End If
				Next
				' Complete is reached only if every _salvar succeeded. An exception leaves the
				' Using block without it, and disposing an incomplete TransactionScope rolls back;
				' with three changed objects, a failure on the second also undoes the first.
				TS.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Closes whichever connection is open at this point: the one opened inside the scope,
			' or the first one if the permission check threw.
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Método Salvar é chamado pela venda ou recebimento junto as informações de gestão do tipoRecebimento
	''' </summary>
	''' <param name="TipoRecebimentoBO">a camada de objeto TipoRecebimentoBO</param>
	Public Sub Salvar(ByRef TipoRecebimentoBO As TipoRecebimentoBO)
		Try
			' Same two-step opening as the list overload: a short connection for the permission
			' check, then a new one inside the transaction.
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			BDados.FecharConexao()
			Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' Unlike the list overload, the single object is saved whether or not
				' FoiAtualizado is set.
				TipoRecebimentoBO.DefinirBDados(BDados)
				TipoRecebimentoBO._salvar()
				' Without this call the transaction rolls back when the Using block ends, so
				' anything _salvar wrote would be undone.
				TS.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Método Novo é chamado para modo de inserção de um novo objeto
	''' </summary>
	Public Function Novo() As TipoRecebimentoBO
		Try
			' Opens the connection only so that the Alterar permission check can look up the user.
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			' The new object is bound to BDados. The Finally block closes the connection after
			' this Return value is built, so the object reaches the caller with the connection
			' already closed.
			Return New TipoRecebimentoBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			' Runs after the Return above and after any exception, so no connection stays open
			' after Novo.
			BDados.FecharConexao()
		End Try
	End Function


	''' <summary>
	''' Método incluir banco junto as informações de gestão do TipoRecebimento
	''' </summary>
	''' <param name="TipoRecebimento">a camada de objeto TipoRecebimentoBO</param>
	''' <returns>TipoRecebimento</returns>
	Public Function Incluir(ByRef TipoRecebimento As TipoRecebimentoBO) As Integer
		Try
			BDados.AbrirConexao()
			' Uses the Incluir permission name, while Salvar, Novo and Alterar all check Alterar.
			If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			TipoRecebimento.DefinirBDados(BDados)
			' Returns _incluir's Integer result as it is. The insert runs on the plain connection,
			' with no TransactionScope as in Salvar and Excluir.
			Return TipoRecebimento._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Método alterar a gestão do TipoRecebimento
	''' </summary>
	''' <param name="TipoRecebimento">a camada de objeto TipoRecebimentoBO</param>
	Public Sub Alterar(ByRef TipoRecebimento As TipoRecebimentoBO)
		Try
			BDados.AbrirConexao()
			' The connection stays open from here until the Finally block, so _alterar runs on it.
			If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			TipoRecebimento.DefinirBDados(BDados)
			' Calls _alterar directly, with no transaction scope and no FoiAtualizado check, so
			' any failure inside _alterar is handled only by _alterar itself.
			TipoRecebimento._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Método excluir é chamado pelo cliente que remove a TipoRecebimento
	''' SINTTAXE: TipoRecebimento.Excluir(TipoRecebimento)
	''' </summary>
	''' <param name="TipoRecebimentoBO">a camada de objeto TipoRecebimentoBO</param>
	Public Sub Excluir(ByRef TipoRecebimentoBO As List(Of TipoRecebimentoBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			' The permission check again runs on its own connection, which is closed before the
			' deletion transaction starts.
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			' A new transaction, independent of any already active, groups all the deletions.
			Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' Every object in the list is deleted, with no FoiAtualizado filter. All deletions
				' share one transaction, so a failure on the third of five rolls back the first
				' two as well.
				For Each TipoRecebimento As TipoRecebimentoBO In TipoRecebimentoBO
					TipoRecebimento.DefinirBDados(BDados)
					TipoRecebimento._excluir()
				Next
				' Reached only when every _excluir succeeded; otherwise disposing the scope undoes
				' the deletions.
				TS.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Método excluir é chamado pelo cliente que remove a TipoRecebimento
	''' SINTTAXE: TipoRecebimento.Excluir(TipoRecebimento)
	''' </summary>
	''' <param name="TipoRecebimentoBO">a camada de objeto TipoRecebimentoBO</param>
	Public Sub Excluir(ByRef TipoRecebimentoBO As TipoRecebimentoBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			' The Excluir permission is checked before the transaction, on a connection that is
			' closed right after.
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				TipoRecebimentoBO.DefinirBDados(BDados)
				' The object receives this class's connection just before _excluir, so the delete
				' runs inside the new transaction.
				TipoRecebimentoBO._excluir()
				TS.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

#End Region

#Region "Métodos Privados"
	''' <summary>
	''' Responsável por verificar as permissões de manipulação de objeto TipoRecebimento pelo Usuario
	''' </summary>
	''' <returns>True ou erro</returns>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		' verificando permissões do usuário
		Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
		' Contexto._obterUsuario has already run on BDados, so a failed user lookup throws before
		' any name is compared. The five listed names return True. Any other name throws
		' ErroGenericoException instead of returning False; passing "Salvar" would throw here, and
		' the Salvar methods pass "Alterar". Names must match one of the Case strings exactly as
		' written.
		Select Case dsMetodo
			Case "Consultar"
				Return True
			Case "Incluir"
				Return True
			Case "Alterar"
				Return True
			Case "Excluir"
				Return True
			Case "Impremir"
				Return True
			Case Else
				' The message joins the requested name to the support hint; for "Salvar" it ends
				' with ": Salvar procure o suporte técnico".
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
	End Function

	''' <summary>
	''' Função Obter é chamado pelo enumerador para obter as informações dos recebimentos cadastrados
	''' </summary>
	''' <returns>TipoRecebimentoVO</returns>
	Public Function VerificarQtTipoDeRecebimento(CdPessoaUsuaria As Integer, CdTipoVenda As Integer, NoOrigemRecebimento As Enumerador.OrigemRecebimento) As TipoRecebimentoVO
		' A fresh DAL is used here as in the other methods; this one returns receipt counts rather
		' than receipt-type records.
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Dim dr As System.Data.Common.DbDataReader = Nothing
		' Created before the query, so when the DAL returns no row the caller still gets a VO
		' whose counts keep their initial values, never Nothing.
		Dim TipoRecebimentoVO As New TipoRecebimentoVO
		Try
			' The connection is opened and closed here, but no _acessoPermitido check is made,
			' unlike the other reading methods.
			BDados.AbrirConexao()
			' The user, sale type and receipt origin together select the counts;
			' NoOrigemRecebimento passes through as an enumeration value.
			dr = DAL._verificarQtTipoDeRecebimento(BDados, CdPessoaUsuaria, CdTipoVenda, NoOrigemRecebimento)
			' Only one row is read; all counts come from that row.
			If dr.Read Then
				With TipoRecebimentoVO
					' Each count that is DBNull becomes Nothing, which is 0 for a numeric
					' property, so a missing count and a zero count look the same to callers.
					If dr("QtRecebimentoDinheiro") Is DBNull.Value = False Then .QtRecebimentoDinheiro = dr("QtRecebimentoDinheiro") Else .QtRecebimentoDinheiro = Nothing
					If dr("QtRecebimentoOutros") Is DBNull.Value = False Then .QtRecebimentoOutros = dr("QtRecebimentoOutros") Else .QtRecebimentoOutros = Nothing
					If dr("QtRecebimentoSITEF") Is DBNull.Value = False Then .QtRecebimentoSITEF = dr("QtRecebimentoSITEF") Else .QtRecebimentoSITEF = Nothing
					If dr("QtRecebimentoSitefCombustivel") Is DBNull.Value = False Then .QtRecebimentoSitefCombustivel = dr("QtRecebimentoSitefCombustivel") Else .QtRecebimentoSitefCombustivel = Nothing
					If dr("QtRecebimentoCashbackbeblue") Is DBNull.Value = False Then .QtRecebimentoCashbackbeblue = dr("QtRecebimentoCashbackbeblue") Else .QtRecebimentoCashbackbeblue = Nothing
					If dr("QtRecebimentoCheque") Is DBNull.Value = False Then .QtRecebimentoCheque = dr("QtRecebimentoCheque") Else .QtRecebimentoCheque = Nothing
					If dr("QtRecebimentoCartaFrete") Is DBNull.Value = False Then .QtRecebimentoCartaFrete = dr("QtRecebimentoCartaFrete") Else .QtRecebimentoCartaFrete = Nothing
					If dr("QtRecebimentoHaver") Is DBNull.Value = False Then .QtRecebimentoHaver = dr("QtRecebimentoHaver") Else .QtRecebimentoHaver = Nothing
					If dr("QtRecebimentoSAGE") Is DBNull.Value = False Then .QtRecebimentoSAGE = dr("QtRecebimentoSAGE") Else .QtRecebimentoSAGE = Nothing
					If dr("QtRecebimentoSAGE") Is DBNull.Value = False Then .QtRecebimentoSAGE = dr("QtRecebimentoSAGE") Else .QtRecebimentoSAGE = Nothing
					' The remaining counts follow the same DBNull rule; each column named here
					' must be present in the DAL's result.
					If dr("QtRecebimentoSitefCarteiraDigital") Is DBNull.Value = False Then .QtRecebimentoSitefCarteiraDigital = dr("QtRecebimentoSitefCarteiraDigital") Else .QtRecebimentoSitefCarteiraDigital = Nothing
					If dr("QtRecebimentoPostoAki") Is DBNull.Value = False Then .QtRecebimentoPostoAki = dr("QtRecebimentoPostoAki") Else .QtRecebimentoPostoAki = Nothing
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If dr IsNot Nothing Then dr.Close()
		End Try
		' Returned even when no row was read, so callers always receive an object.
		Return TipoRecebimentoVO
	End Function
	''' <summary>
	''' Função Obter é chamado pelo enumerador para obter as informações dos recebimentos cadastrados
	''' </summary>
	''' <returns>List of TipoRecebimentoBO</returns>
	Public Function ObterTipoRecebimento(DsTipoRecebimento As String, ByRef CdPessoaUsuaria As Integer, CdTipoVenda As Integer, NoOrigemRecebimento As Enumerador.OrigemRecebimento) As List(Of TipoRecebimentoBO)
		' A fresh DAL serves this filtered lookup, which takes the description text, user, sale
		' type and origin.
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Dim dr As System.Data.Common.DbDataReader = Nothing
		Dim TipoRecebimentoBOList As List(Of TipoRecebimentoBO) = New List(Of TipoRecebimentoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' All four filters go to the DAL together; CdPessoaUsuaria is ByRef but is only read
			' in this method.
			dr = DAL._obterTipoRecebimento(BDados, DsTipoRecebimento, CdPessoaUsuaria, CdTipoVenda, NoOrigemRecebimento)
			While dr.Read
				Dim TipoRecebimentoBO As TipoRecebimentoBO = New TipoRecebimentoBO(BDados)
				With TipoRecebimentoBO
					' This mapping starts at Cd_AdministradoraFidelidade and stops at the
					' admitted-difference value. Cd_PessoaUsuaria and the later description, NF-e,
					' integration, POS and checksum columns are not read, so those properties keep
					' whatever value a new TipoRecebimentoBO starts with.
					If dr("Cd_AdministradoraFidelidade") Is DBNull.Value = False Then .CdAdministradoraFidelidade = dr("Cd_AdministradoraFidelidade") Else .CdAdministradoraFidelidade = 0
					If dr("Cd_BandeiraCartao") Is DBNull.Value = False Then .CdBandeiraCartao = dr("Cd_BandeiraCartao") Else .CdBandeiraCartao = 0
					If dr("Cd_GrupoTipoRecebimento") Is DBNull.Value = False Then .CdGrupoTipoRecebimento = dr("Cd_GrupoTipoRecebimento") Else .CdGrupoTipoRecebimento = 0
					If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
					If dr("Ds_CadastroECF") Is DBNull.Value = False Then .DsCadastroECF = dr("Ds_CadastroECF") Else .DsCadastroECF = String.Empty
					If dr("Fl_AceitarDataAtual") Is DBNull.Value = False Then .FlAceitarDataAtual = dr("Fl_AceitarDataAtual") Else .FlAceitarDataAtual = Nothing
					If dr("Fl_AceitarDataFutura") Is DBNull.Value = False Then .FlAceitarDataFutura = dr("Fl_AceitarDataFutura") Else .FlAceitarDataFutura = Nothing
					If dr("Fl_AceitarDataPassada") Is DBNull.Value = False Then .FlAceitarDataPassada = dr("Fl_AceitarDataPassada") Else .FlAceitarDataPassada = Nothing
					If dr("Fl_AceitarDuplicidade") Is DBNull.Value = False Then .FlAceitarDuplicidade = dr("Fl_AceitarDuplicidade") Else .FlAceitarDuplicidade = Nothing
					If dr("Fl_AceitarValorNegativo") Is DBNull.Value = False Then .FlAceitarValorNegativo = dr("Fl_AceitarValorNegativo") Else .FlAceitarValorNegativo = Nothing
					If dr("Fl_AceitarValorPositivo") Is DBNull.Value = False Then .FlAceitarValorPositivo = dr("Fl_AceitarValorPositivo") Else .FlAceitarValorPositivo = Nothing
					If dr("Fl_AvisarParaAnotaNumero") Is DBNull.Value = False Then .FlAvisarParaAnotaNumero = dr("Fl_AvisarParaAnotaNumero") Else .FlAvisarParaAnotaNumero = Nothing
					If dr("Fl_DigAgencia") Is DBNull.Value = False Then .FlDigAgencia = dr("Fl_DigAgencia") Else .FlDigAgencia = Nothing
					If dr("Fl_DigBanco") Is DBNull.Value = False Then .FlDigBanco = dr("Fl_DigBanco") Else .FlDigBanco = Nothing
					If dr("Fl_DigCmc7") Is DBNull.Value = False Then .FlDigCmc7 = dr("Fl_DigCmc7") Else .FlDigCmc7 = Nothing
					If dr("Fl_DigConta") Is DBNull.Value = False Then .FlDigConta = dr("Fl_DigConta") Else .FlDigConta = Nothing
					If dr("Fl_DigNumero") Is DBNull.Value = False Then .FlDigNumero = dr("Fl_DigNumero") Else .FlDigNumero = Nothing
					If dr("Fl_DigOperacao") Is DBNull.Value = False Then .FlDigOperacao = dr("Fl_DigOperacao") Else .FlDigOperacao = Nothing
					If dr("Fl_DisCobranca") Is DBNull.Value = False Then .FlDisCobranca = dr("Fl_DisCobranca") Else .FlDisCobranca = Nothing
					If dr("Fl_DisParaSuprimento") Is DBNull.Value = False Then .FlDisParaSuprimento = dr("Fl_DisParaSuprimento") Else .FlDisParaSuprimento = Nothing
					If dr("Fl_eCartaFrete") Is DBNull.Value = False Then .FleCartaFrete = dr("Fl_eCartaFrete") Else .FleCartaFrete = Nothing
					If dr("Fl_eCheque") Is DBNull.Value = False Then .FleCheque = dr("Fl_eCheque") Else .FleCheque = Nothing
					If dr("Fl_eChequeTroco") Is DBNull.Value = False Then .FleChequeTroco = dr("Fl_eChequeTroco") Else .FleChequeTroco = Nothing
					If dr("Fl_eChequeTrocoRetornado") Is DBNull.Value = False Then .FleChequeTrocoRetornado = dr("Fl_eChequeTrocoRetornado") Else .FleChequeTrocoRetornado = Nothing
					If dr("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value = False Then .CdModoAutorizacaoRecebimento = dr("Cd_ModoAutorizacaoRecebimento") Else .CdModoAutorizacaoRecebimento = Nothing
					If dr("Fl_eTransferenciaBanco") Is DBNull.Value = False Then .FleTransferenciaBanco = dr("Fl_eTransferenciaBanco") Else .FleTransferenciaBanco = Nothing
					If dr("Fl_eValeTrocoCartaFrete") Is DBNull.Value = False Then .FleValeTrocoCartaFrete = dr("Fl_eValeTrocoCartaFrete") Else .FleValeTrocoCartaFrete = Nothing
					If dr("Fl_PermitidoTroco") Is DBNull.Value = False Then .FlPermitidoTroco = dr("Fl_PermitidoTroco") Else .FlPermitidoTroco = Nothing
					If dr("Fl_PermitirTrocoNaVenda") Is DBNull.Value = False Then .FlPermitirTrocoNaVenda = dr("Fl_PermitirTrocoNaVenda") Else .FlPermitirTrocoNaVenda = Nothing
					If dr("Fl_SomarNoFaturamento") Is DBNull.Value = False Then .FlSomarNoFaturamento = dr("Fl_SomarNoFaturamento") Else .FlSomarNoFaturamento = Nothing
					If dr("Ic_eGeradoDeTefOuTecban") Is DBNull.Value = False Then .IceGeradoDeTefOuTecban = dr("Ic_eGeradoDeTefOuTecban") Else .IceGeradoDeTefOuTecban = Nothing
					If dr("Ic_EHaverEmitido") Is DBNull.Value = False Then .IcEHaverEmitido = dr("Ic_EHaverEmitido") Else .IcEHaverEmitido = Nothing
					If dr("Ic_EHaverRecebido") Is DBNull.Value = False Then .IcEHaverRecebido = dr("Ic_EHaverRecebido") Else .IcEHaverRecebido = Nothing
					If dr("Ic_EResgateFidelidade") Is DBNull.Value = False Then .IcEResgateFidelidade = dr("Ic_EResgateFidelidade") Else .IcEResgateFidelidade = Nothing
					If dr("Ic_ExigirRecebimentoMesmoValorCompra") Is DBNull.Value = False Then .IcExigirRecebimentoMesmoValorCompra = dr("Ic_ExigirRecebimentoMesmoValorCompra") Else .IcExigirRecebimentoMesmoValorCompra = Nothing
					If dr("Ic_PermitirSomenteUmCombustivelPorCupom") Is DBNull.Value = False Then .IcPermitirSomenteUmCombustivelPorCupom = dr("Ic_PermitirSomenteUmCombustivelPorCupom") Else .IcPermitirSomenteUmCombustivelPorCupom = Nothing
					If dr("Ic_Sincronizado") Is DBNull.Value = False Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
					If dr("Nm_Mensagem") Is DBNull.Value = False Then .NmMensagem = dr("Nm_Mensagem") Else .NmMensagem = String.Empty
					If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty
					If dr("No_ChecksumPAF") Is DBNull.Value = False Then .NoChecksumPAF = dr("No_ChecksumPAF") Else .NoChecksumPAF = Nothing
					If dr("No_SequenciaColunaRelatorioRecebimentos") Is DBNull.Value = False Then .NoSequenciaColunaRelatorioRecebimentos = dr("No_SequenciaColunaRelatorioRecebimentos") Else .NoSequenciaColunaRelatorioRecebimentos = Nothing
					If dr("No_TipoPagamento") Is DBNull.Value = False Then .NoTipoPagamento = dr("No_TipoPagamento") Else .NoTipoPagamento = Nothing
					If dr("No_TipoVencimento") Is DBNull.Value = False Then .NoTipoVencimento = dr("No_TipoVencimento") Else .NoTipoVencimento = Nothing
					If dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Is DBNull.Value = False Then .VlAdmitidoDiferencaValorCompraERecebimento = dr("Vl_AdmitidoDiferencaValorCompraERecebimento") Else .VlAdmitidoDiferencaValorCompraERecebimento = Nothing
				End With
				' Rows are appended in reader order; no match gives an empty list.
				TipoRecebimentoBOList.Add(TipoRecebimentoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If dr IsNot Nothing Then dr.Close()
		End Try
		' Objects are returned even though the connection was closed in Finally; they still hold
		' the shared BDados.
		Return TipoRecebimentoBOList
	End Function

	''' <summary>
	''' Função Obter é chamado pelo enumerador para obter as informações dos recebimentos cadastrados
	''' </summary>
	''' <returns>List of TipoRecebimentoBO</returns>
	Public Function ObterTipoRecebimento(ByRef CdPessoaUsuaria As Integer) As List(Of TipoRecebimentoBO)
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Dim dr As System.Data.Common.DbDataReader = Nothing
		Dim TipoRecebimentoBOList As List(Of TipoRecebimentoBO) = New List(Of TipoRecebimentoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' This DAL overload takes only the user; just the code and the name are read from its
			' rows.
			dr = DAL._obterTipoRecebimento(BDados, CdPessoaUsuaria)
			While dr.Read
				Dim TipoRecebimentoBO As TipoRecebimentoBO = New TipoRecebimentoBO(BDados)
				With TipoRecebimentoBO
					' Only the code and the name are filled, and every other property keeps its
					' starting value, so callers needing the full record should use Obter.
					If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
					If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty
				End With
				TipoRecebimentoBOList.Add(TipoRecebimentoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If dr IsNot Nothing Then dr.Close()
		End Try
		Return TipoRecebimentoBOList
	End Function

	''' <summary>
	''' Função Obter é chamado pelo enumerador para obter as informações dos recebimentos cadastrados
	''' </summary>
	''' <returns>List of TipoRecebimentoBO</returns>
	Public Function ConsultarTipoRecebimentoComSangriaPendente(CdPessoaUsuaria As Integer, CdCaixa As Integer) As List(Of TipoRecebimentoBO)
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Dim dr As System.Data.Common.DbDataReader = Nothing
		Dim TipoRecebimentoBOList As List(Of TipoRecebimentoBO) = New List(Of TipoRecebimentoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			' Passes CdPessoaUsuaria and CdCaixa to the DAL; which receipt types are returned is
			' decided there.
			dr = DAL._consultarTipoRecebimentoComSangriaPendente(BDados, CdPessoaUsuaria, CdCaixa)
			While dr.Read
				Dim TipoRecebimentoBO As TipoRecebimentoBO = New TipoRecebimentoBO(BDados)
				With TipoRecebimentoBO
					' As in the single-argument ObterTipoRecebimento, only the code and the name
					' are copied from each row.
					If dr("Cd_TipoRecebimento") Is DBNull.Value = False Then .CdTipoRecebimento = dr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
					If dr("Nm_TipoRecebimento") Is DBNull.Value = False Then .NmTipoRecebimento = dr("Nm_TipoRecebimento") Else .NmTipoRecebimento = String.Empty
				End With
				TipoRecebimentoBOList.Add(TipoRecebimentoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If dr IsNot Nothing Then dr.Close()
		End Try
		' An empty list means the DAL returned no rows for that user and CdCaixa.
		Return TipoRecebimentoBOList
	End Function

	''' <summary>
	''' Hands the call straight to the DAL on the caller's connection: no AbrirConexao, no
	''' permission check and no reader to close, so BDados must already be open. The DAL's Integer
	''' result is returned unchanged.
	''' </summary>
	Friend Function _obterTipoRecebimentoGenericoTEF(CdPessoaUsuaria As Integer, ByRef NoModoAutorizacaoRecebimento As Integer) As Integer
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Return DAL._obterTipoRecebimentoGenericoTEF(BDados, CdPessoaUsuaria, NoModoAutorizacaoRecebimento)
	End Function

	''' <summary>
	''' Returns the DAL's Boolean answer directly; like the other Friend checks below, it relies on
	''' the caller having opened BDados and does no permission check.
	''' </summary>
	Friend Function _verificarSeTipoRecebimentoEChequeTroco(CdPessoaUsuaria As Integer, CdTipoRecebimento As Integer) As Boolean
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Return DAL._verificarSeTipoRecebimentoEChequeTroco(BDados, CdPessoaUsuaria, CdTipoRecebimento)
	End Function

	''' <summary>
	''' Same pattern for the CartaFrete check: one DAL call on the caller's open connection.
	''' </summary>
	Friend Function _verificarSeTipoRecebimentoECartaFrete(CdPessoaUsuaria As Integer, CdTipoRecebimento As Integer) As Boolean
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Return DAL._verificarSeTipoRecebimentoECartaFrete(BDados, CdPessoaUsuaria, CdTipoRecebimento)
	End Function

	''' <summary>
	''' Same pattern for the received Haver check, keyed by user and receipt-type code.
	''' </summary>
	Friend Function _verificarSeTipoRecebimentoEHaverRecebido(CdPessoaUsuaria As Integer, CdTipoRecebimento As Integer) As Boolean
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Return DAL._verificarSeTipoRecebimentoEHaverRecebido(BDados, CdPessoaUsuaria, CdTipoRecebimento)
	End Function

	''' <summary>
	''' Same pattern for the issued Haver check; any exception from the DAL goes straight to the
	''' caller.
	''' </summary>
	Friend Function _verificarSeTipoRecebimentoEHaverEmitido(CdPessoaUsuaria As Integer, CdTipoRecebimento As Integer) As Boolean
		Dim DAL As ITipoRecebimentoDAL = FabricaDeDados.FabricarTipoRecebimentoDAL
		Return DAL._verificarSeTipoRecebimentoEHaverEmitido(BDados, CdPessoaUsuaria, CdTipoRecebimento)
	End Function

#End Region

#Region "Eventos"
	''' <summary>
	''' Event with a single String argument; subscribers attach through AddHandler or a WithEvents
	''' field.
	''' </summary>
	Public Event AndamentoTipoRecebimento(ByVal DsAndamento As String)
#End Region

End Class
