' Provides the business layer for daily closing log records, sitting between callers and a data
' access object obtained from FabricaDeDados. Reads map each reader row into a
' LogFechamentoDiarioBO, replacing database nulls with 0 or DateTime.MinValue. Writes hand the
' record the shared BancoDeDados through DefinirBDados and then call its own _salvar, _incluir,
' _alterar or _excluir. Every public method first opens the connection and runs _acessoPermitido,
' because that check loads the user through BDados. Save and delete then close that connection and
' reopen it inside a new TransactionScope. The Friend _consultar and _obter neither open nor close
' the connection, so their caller must own an already open BancoDeDados.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Public Class LogFechamentoDiarioBP 

#Region "Declarações"
	''' <summary>
	''' Connection wrapper for this instance, set once by a constructor and passed to every BO this
	''' class builds, saves or deletes, so all of them work on the same connection.
	''' </summary>
	Private _BDados As BriviLio.Valor.Comum.BancoDeDados
	''' <summary>
	''' The caller's user, used only when _acessoPermitido resolves the user through Contexto.
	''' </summary>
	Private _usuarioVO As UsuarioVO
#End Region

#Region "Construtores"
	''' <summary>
	''' Always throws, so an instance can only be made with a module and a user, or with an existing
	''' BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogFechamentoDiarioBP sem informar o módulo do Sistema")
	End Sub
	''' <summary>
	''' Builds a BancoDeDados for the chosen module with an empty second argument. A module value
	''' not listed in the Select Case leaves _BDados as Nothing, so later calls that touch BDados
	''' throw NullReferenceException. Although the parameters are ByRef, neither is assigned here,
	''' so the caller's variables stay unchanged.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
		Select Case NoModuloSistema
			Case Comum.Enumerador.ModuloSistema.Administrativo
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo, "")
			Case Comum.Enumerador.ModuloSistema.Caixa
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Caixa, "")
			Case Comum.Enumerador.ModuloSistema.Configuracao
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Configuracao, "")
			Case Comum.Enumerador.ModuloSistema.Entidade
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Entidade, "")
			Case Comum.Enumerador.ModuloSistema.Financeiro
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
			Case Comum.Enumerador.ModuloSistema.Modulo
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Modulo, "")
			Case Comum.Enumerador.ModuloSistema.Patrimonio
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Patrimonio, "")
			Case Comum.Enumerador.ModuloSistema.Produto
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Produto, "")
			Case Comum.Enumerador.ModuloSistema.Projetos
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Projetos, "")
			Case Comum.Enumerador.ModuloSistema.Seguranca
				Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Seguranca, "")

		End Select
		Me._usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Reuses a BancoDeDados the caller already holds instead of creating one. This is the
	''' constructor the Friend _consultar and _obter depend on, since they expect the caller to have
	''' opened that connection.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		Me._BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub
#End Region

#Region "Propriedades"
	ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
	ReadOnly Property usuarioVO As UsuarioVO
		Get
			Return Me._usuarioVO
		End Get
	End Property

#End Region
#Region "Eventos"
	Public Event AndamentoLogFechamentoDiario(ByVal DsAndamento As String)

#End Region


#Region "Consulta"
	''' <summary>
	''' Both filters are optional. A DateTime parameter defaulted to Nothing arrives as
	''' DateTime.MinValue, and together with CdPessoaUsuaria 0 these values go to the data access
	''' object unchanged.
	''' </summary>
	Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
		Optional ByVal DtEdicao As DateTime = Nothing) As List(Of LogFechamentoDiarioBO)
		'-----------------------------------------------
		' Declarações e Inicialização
		'--------------------------------
		Dim ILogFechamentoDiarioDAL As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL
		Dim DrLogFechamentoDiario As Common.DbDataReader = Nothing
		Dim ListaLogFechamentoDiario As New List(Of LogFechamentoDiarioBO)
		'--------------------------------
		' Processamento
		'--------------------------------
		Try
			' The connection must be open before the permission check, because _acessoPermitido
			' loads the user through BDados.
			Me.BDados.AbrirConexao()


			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			DrLogFechamentoDiario = ILogFechamentoDiarioDAL._consultar(Me.BDados, CdPessoaUsuaria, DtEdicao)
			' Each row becomes a new BO bound to the same BDados. A null column becomes 0 or
			' DateTime.MinValue, so afterwards a stored 0 and a null look the same to callers.
			Do While DrLogFechamentoDiario.Read
				Dim LogFechamentoDiario As New LogFechamentoDiarioBO(BDados)
				With LogFechamentoDiario
					If Not DrLogFechamentoDiario("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DrLogFechamentoDiario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If Not DrLogFechamentoDiario("Cd_UsuarioEdicao") Is DBNull.Value Then .CdUsuarioEdicao = DrLogFechamentoDiario("Cd_UsuarioEdicao") Else .CdUsuarioEdicao = 0
					If Not DrLogFechamentoDiario("Dt_Edicao") Is DBNull.Value Then .DtEdicao = DrLogFechamentoDiario("Dt_Edicao") Else .DtEdicao = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoCaixa") Is DBNull.Value Then .DtFechamentoCaixa = DrLogFechamentoDiario("Dt_FechamentoCaixa") Else .DtFechamentoCaixa = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoFiscal") Is DBNull.Value Then .DtFechamentoFiscal = DrLogFechamentoDiario("Dt_FechamentoFiscal") Else .DtFechamentoFiscal = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoGerencial") Is DBNull.Value Then .DtFechamentoGerencial = DrLogFechamentoDiario("Dt_FechamentoGerencial") Else .DtFechamentoGerencial = DateTime.MinValue
					If Not DrLogFechamentoDiario("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DrLogFechamentoDiario("No_CheckSum") Else .NoCheckSum = 0
				End With
				ListaLogFechamentoDiario.Add(LogFechamentoDiario)
			Loop
		Catch excecao As Exception
			Throw excecao
		Finally
			' Runs on success and on failure. It closes the connection first, then the reader if
			' the data access call got far enough to return one.
			Me.BDados.FecharConexao()
			If Not DrLogFechamentoDiario Is Nothing Then
				DrLogFechamentoDiario.Close()
			End If
		End Try
		' Returns an empty list, never Nothing, when no rows match.
		Return ListaLogFechamentoDiario
	End Function
	''' <summary>
	''' The guard rejects only the case where both keys are at their defaults. For example,
	''' CdPessoaUsuaria 5 with DtEdicao DateTime.MinValue passes, and so does 0 with a real date.
	''' </summary>
	Public Function Obter(ByRef CdPessoaUsuaria As Integer,
		ByRef DtEdicao As DateTime) As LogFechamentoDiarioBO
		'-----------------------------------------------
		' Declarações e Inicialização
		'--------------------------------
		If CdPessoaUsuaria = 0 And DtEdicao = DateTime.MinValue Then
			Throw New Exception("Erro na consulta da LogFechamentoDiario, não foi informado o código para pesquisa")
		End If
		Dim ILogFechamentoDiarioDAL As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL
		Dim DrLogFechamentoDiario As Common.DbDataReader
		Dim LogFechamentoDiario As LogFechamentoDiarioBO = Nothing
		'--------------------------------
		' Processamento
		'--------------------------------
		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			DrLogFechamentoDiario = ILogFechamentoDiarioDAL._obter(Me.BDados, CdPessoaUsuaria, DtEdicao)

			' Maps only the first row, even if the reader returns more. With no row, the method
			' returns Nothing instead of throwing.
			If DrLogFechamentoDiario.Read Then
				LogFechamentoDiario = New LogFechamentoDiarioBO(BDados)
				With LogFechamentoDiario
					If Not DrLogFechamentoDiario("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DrLogFechamentoDiario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If Not DrLogFechamentoDiario("Cd_UsuarioEdicao") Is DBNull.Value Then .CdUsuarioEdicao = DrLogFechamentoDiario("Cd_UsuarioEdicao") Else .CdUsuarioEdicao = 0
					If Not DrLogFechamentoDiario("Dt_Edicao") Is DBNull.Value Then .DtEdicao = DrLogFechamentoDiario("Dt_Edicao") Else .DtEdicao = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoCaixa") Is DBNull.Value Then .DtFechamentoCaixa = DrLogFechamentoDiario("Dt_FechamentoCaixa") Else .DtFechamentoCaixa = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoFiscal") Is DBNull.Value Then .DtFechamentoFiscal = DrLogFechamentoDiario("Dt_FechamentoFiscal") Else .DtFechamentoFiscal = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoGerencial") Is DBNull.Value Then .DtFechamentoGerencial = DrLogFechamentoDiario("Dt_FechamentoGerencial") Else .DtFechamentoGerencial = DateTime.MinValue
					If Not DrLogFechamentoDiario("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DrLogFechamentoDiario("No_CheckSum") Else .NoCheckSum = 0
				End With
			End If
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
			If Not DrLogFechamentoDiario Is Nothing Then
				DrLogFechamentoDiario.Close()
			End If
		End Try
		Return LogFechamentoDiario
	End Function
	''' <summary>
	''' Same row mapping as Consultar, but it does not open or close the connection. The caller must
	''' already have BDados open and keeps ownership of it. Only the reader is closed here.
	''' </summary>
	Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
		Optional ByVal DtEdicao As DateTime = Nothing) As List(Of LogFechamentoDiarioBO)
		'-----------------------------------------------
		' Declarações e Inicialização
		'--------------------------------
		Dim ILogFechamentoDiarioDAL As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL
		Dim DrLogFechamentoDiario As Common.DbDataReader = Nothing
		Dim ListaLogFechamentoDiario As New List(Of LogFechamentoDiarioBO)
		'--------------------------------
		' Processamento
		'--------------------------------
		Try
			' The permission check still needs the caller's open connection, because it looks the
			' user up through BDados.
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			DrLogFechamentoDiario = ILogFechamentoDiarioDAL._consultar(Me.BDados, CdPessoaUsuaria, DtEdicao)
			Do While DrLogFechamentoDiario.Read
				Dim LogFechamentoDiario As New LogFechamentoDiarioBO(BDados)
				With LogFechamentoDiario
					If Not DrLogFechamentoDiario("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DrLogFechamentoDiario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If Not DrLogFechamentoDiario("Cd_UsuarioEdicao") Is DBNull.Value Then .CdUsuarioEdicao = DrLogFechamentoDiario("Cd_UsuarioEdicao") Else .CdUsuarioEdicao = 0
					If Not DrLogFechamentoDiario("Dt_Edicao") Is DBNull.Value Then .DtEdicao = DrLogFechamentoDiario("Dt_Edicao") Else .DtEdicao = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoCaixa") Is DBNull.Value Then .DtFechamentoCaixa = DrLogFechamentoDiario("Dt_FechamentoCaixa") Else .DtFechamentoCaixa = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoFiscal") Is DBNull.Value Then .DtFechamentoFiscal = DrLogFechamentoDiario("Dt_FechamentoFiscal") Else .DtFechamentoFiscal = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoGerencial") Is DBNull.Value Then .DtFechamentoGerencial = DrLogFechamentoDiario("Dt_FechamentoGerencial") Else .DtFechamentoGerencial = DateTime.MinValue
					If Not DrLogFechamentoDiario("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DrLogFechamentoDiario("No_CheckSum") Else .NoCheckSum = 0
				End With
				ListaLogFechamentoDiario.Add(LogFechamentoDiario)
			Loop
		Catch excecao As Exception
			Throw excecao
		Finally
			If Not DrLogFechamentoDiario Is Nothing Then
				DrLogFechamentoDiario.Close()
			End If
		End Try
		Return ListaLogFechamentoDiario
	End Function
	''' <summary>
	''' Connection-agnostic twin of Obter: same key guard and first-row mapping, with the caller
	''' responsible for opening and closing BDados.
	''' </summary>
	Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
		ByRef DtEdicao As DateTime) As LogFechamentoDiarioBO
		'-----------------------------------------------
		' Declarações e Inicialização
		'--------------------------------
		If CdPessoaUsuaria = 0 And DtEdicao = DateTime.MinValue Then
			Throw New Exception("Erro na consulta da LogFechamentoDiario, não foi informado o código para pesquisa")
		End If
		Dim ILogFechamentoDiarioDAL As ILogFechamentoDiarioDAL = FabricaDeDados.FabricarLogFechamentoDiarioDAL
		Dim DrLogFechamentoDiario As Common.DbDataReader
		Dim LogFechamentoDiario As LogFechamentoDiarioBO = Nothing
		'--------------------------------
		' Processamento
		'--------------------------------
		Try
			If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			DrLogFechamentoDiario = ILogFechamentoDiarioDAL._obter(Me.BDados, CdPessoaUsuaria, DtEdicao)

			If DrLogFechamentoDiario.Read Then
				LogFechamentoDiario = New LogFechamentoDiarioBO(BDados)
				With LogFechamentoDiario
					If Not DrLogFechamentoDiario("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = DrLogFechamentoDiario("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
					If Not DrLogFechamentoDiario("Cd_UsuarioEdicao") Is DBNull.Value Then .CdUsuarioEdicao = DrLogFechamentoDiario("Cd_UsuarioEdicao") Else .CdUsuarioEdicao = 0
					If Not DrLogFechamentoDiario("Dt_Edicao") Is DBNull.Value Then .DtEdicao = DrLogFechamentoDiario("Dt_Edicao") Else .DtEdicao = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoCaixa") Is DBNull.Value Then .DtFechamentoCaixa = DrLogFechamentoDiario("Dt_FechamentoCaixa") Else .DtFechamentoCaixa = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoFiscal") Is DBNull.Value Then .DtFechamentoFiscal = DrLogFechamentoDiario("Dt_FechamentoFiscal") Else .DtFechamentoFiscal = DateTime.MinValue
					If Not DrLogFechamentoDiario("Dt_FechamentoGerencial") Is DBNull.Value Then .DtFechamentoGerencial = DrLogFechamentoDiario("Dt_FechamentoGerencial") Else .DtFechamentoGerencial = DateTime.MinValue
					If Not DrLogFechamentoDiario("No_CheckSum") Is DBNull.Value Then .NoCheckSum = DrLogFechamentoDiario("No_CheckSum") Else .NoCheckSum = 0
				End With
			End If
		Catch excecao As Exception
			Throw excecao
		Finally

			' Only the reader is closed; the connection stays open for the caller that owns it.
			If Not DrLogFechamentoDiario Is Nothing Then
				DrLogFechamentoDiario.Close()
			End If
		End Try
		Return LogFechamentoDiario
	End Function
#End Region

#Region "Inclusao_Alteracao"
	'Passagem por referencia utilizada para setar as chaves caso sejam auto-increment.
	Public Sub Salvar(ByRef LogFechamentoDiarioBO As List(Of LogFechamentoDiarioBO))
		' The permission check runs on a short-lived connection that is closed before the
		' TransactionScope starts. The connection is then reopened inside the scope, so the saves
		' happen under the new ambient transaction rather than one the caller may already have.
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Me.BDados.FecharConexao()

			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()
				For Each vLogFechamentoDiario As LogFechamentoDiarioBO In LogFechamentoDiarioBO
					' Only records whose FoiAtualizado is true are bound to BDados and saved; the
					' rest of the list is skipped. For example, in a list of three where only the
					' second was changed, exactly one _salvar runs.
					If vLogFechamentoDiario.FoiAtualizado Then
						vLogFechamentoDiario.DefinirBDados(Me.BDados)
						vLogFechamentoDiario._salvar()
					End If
				Next
				' Reached only if every _salvar succeeded. If any save throws, Complete is skipped
				' and disposing the scope aborts the transaction for the whole batch.
				TransacaoEscopo.Complete()
			End Using
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub
	''' <summary>
	''' Unlike the list overload, this one saves without looking at FoiAtualizado.
	''' </summary>
	Public Sub Salvar(ByRef LogFechamentoDiarioBO As LogFechamentoDiarioBO)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Me.BDados.FecharConexao()

			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()


				' The BO must get this instance's BDados before _salvar, so that it writes through
				' the connection opened inside the scope.
				LogFechamentoDiarioBO.DefinirBDados(Me.BDados)
				LogFechamentoDiarioBO._salvar()

				TransacaoEscopo.Complete()
			End Using
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
		End Try



	End Sub
	''' <summary>
	''' Returns a new record bound to BDados after an Alterar check. The Finally closes the
	''' connection before the caller receives the record, so any later operation on it has to reopen
	''' the connection.
	''' </summary>
	Public Function Novo() As LogFechamentoDiarioBO

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Return New LogFechamentoDiarioBO(BDados)
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Returns whatever the record's _incluir produces. Unlike Salvar, no TransactionScope is
	''' created here, so the insert runs on the connection as it is.
	''' </summary>
	Public Function Incluir(ByRef LogFechamentoDiario As LogFechamentoDiarioBO) As Integer

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			LogFechamentoDiario.DefinirBDados(Me.BDados)
			Return LogFechamentoDiario._incluir
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Function
	''' <summary>
	''' Updates through the record's _alterar on this instance's connection, also without a
	''' TransactionScope of its own.
	''' </summary>
	Public Sub Alterar(ByRef LogFechamentoDiario As LogFechamentoDiarioBO)
		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			LogFechamentoDiario.DefinirBDados(Me.BDados)
			LogFechamentoDiario._alterar()
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
#End Region

#Region "Exclusao"
	''' <summary>
	''' Deletes every record in the list, whatever its FoiAtualizado state, inside one new
	''' transaction. If any _excluir throws, Complete is skipped and none of the deletions in the
	''' batch are committed.
	''' </summary>
	Public Sub Excluir(ByRef LogFechamentoDiarioBO As List(Of LogFechamentoDiarioBO), Optional IcSincronizando As Boolean = False)

		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Me.BDados.FecharConexao()

			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				For Each vLogFechamentoDiario As LogFechamentoDiarioBO In LogFechamentoDiarioBO
					vLogFechamentoDiario.DefinirBDados(Me.BDados)
					vLogFechamentoDiario._excluir()
				Next
				TransacaoEscopo.Complete()
			End Using
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
	
	
	''' <summary>
	''' Single-record delete following the same steps as the list overload: check permission, close
	''' the connection, reopen it inside a RequiresNew scope, delete, then Complete.
	''' </summary>
	Public Sub Excluir(ByRef LogFechamentoDiarioBO As LogFechamentoDiarioBO, Optional IcSincronizando As Boolean = False)

		Try
			Me.BDados.AbrirConexao()
			If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Me.BDados.FecharConexao()

			Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				Me.BDados.AbrirConexao()

				LogFechamentoDiarioBO.DefinirBDados(Me.BDados)
				LogFechamentoDiarioBO._excluir()
				TransacaoEscopo.Complete()
			End Using
		Catch excecao As Exception
			Throw excecao
		Finally
			Me.BDados.FecharConexao()
		End Try
	End Sub
#End Region
	''' <summary>
	''' Each name this class passes (Consultar, Incluir, Alterar, Excluir) returns True, and so does
	''' Imprimir. Any other name throws ErroGenericoException instead of returning False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim ret As Boolean = False
		' Needs BDados open, which is why every public method opens the connection before calling
		' this.
		Dim usuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
		Select Case dsMetodo
			Case "Consultar"
				ret = True
			Case "Incluir"
				ret = True
			Case "Alterar"
				ret = True
			Case "Excluir"
				ret = True
			Case "Imprimir"
				ret = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select
		Return ret
	End Function
  
End Class
