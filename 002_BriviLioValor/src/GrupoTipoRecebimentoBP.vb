''' <summary>
''' Business layer for GrupoTipoRecebimento records. It gets a BancoDeDados for a system module and
''' checks access through _acessoPermitido. Reads go through the DAL built by FabricaDeDados and are
''' mapped into GrupoTipoRecebimentoBO objects. Writes hand each object this same BancoDeDados and
''' call its own _salvar, _incluir, _alterar or _excluir. Public methods open the connection
''' themselves and close it in Finally, while the Friend _consultar and _obter expect an already
''' usable connection. Salvar and Excluir reopen the connection inside a new TransactionScope, so
''' their writes commit together only when Complete is reached.
''' </summary>
Public Class GrupoTipoRecebimentoBP
	''' <summary>
	''' Connection wrapper shared by every method here and passed to each BO through DefinirBDados
	''' or the BO constructor. If the module given to the public constructor matches none of its
	''' Cases, it stays Nothing, and the first method that touches BDados fails.
	''' </summary>
	Dim _BDados As BancoDeDados
	Dim _usuarioVO As Comum.UsuarioVO


	''' <summary>
	''' Always throws ContrutorBPSemModuloException, so instances can only be built with a module or
	''' an existing BancoDeDados.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoTipoRecebimentoBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Each listed module creates its own BancoDeDados for that same module, always with an empty
	''' second argument. The user is stored for later access checks.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
		Select Case NoModuloSistema
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Plataforma
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Plataforma, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Diario
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Diario, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Tomador
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Tomador, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frisio
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Frisio, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ponto
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Ponto, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Sped
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Sped, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Cobranca
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Cobranca, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Valor, "")
			Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.IntegracaoValor
				_BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.IntegracaoValor, "")

		End Select

		Me._usuarioVO = UsuarioVO

	End Sub

	''' <summary>
	''' Lets code in the same assembly reuse an existing BancoDeDados instead of building a new one,
	''' so this instance shares the caller's connection state.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		Me._usuarioVO = UsuarioVO
	End Sub

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO As Comum.UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property

	Public Event AndamentoGrupoTipoRecebimento(ByVal DsAndamento As String)

	''' <summary>
	''' Reads every row the DAL returns for the code and maps each one into a new BO bound to
	''' BDados. The default 0 is passed to the DAL unchanged, so the DAL decides what 0 selects. An
	''' empty result gives an empty list, not Nothing.
	''' </summary>
	Public Function Consultar(Optional ByVal CdGrupoTipoRecebimento As Integer = 0) As List(Of GrupoTipoRecebimentoBO)
		Dim GrupoTipoRecebimentoDAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL
		Dim drGrupoTipoRecebimento As Common.DbDataReader = Nothing
		Dim ListaGrupoTipoRecebimento As New List(Of GrupoTipoRecebimentoBO)
		Try
			' The connection is opened before the access check because _acessoPermitido loads the
			' user through Contexto with BDados.
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drGrupoTipoRecebimento = GrupoTipoRecebimentoDAL._consultar(BDados, CdGrupoTipoRecebimento)
			While drGrupoTipoRecebimento.Read()
				Dim GrupoTipoRecebimentoBO As New GrupoTipoRecebimentoBO(BDados)
				With GrupoTipoRecebimentoBO
					' Each column is tested for DBNull so a null field becomes a default (0,
					' String.Empty or False) instead of failing the assignment. For example, a row
					' with a null Ds_GrupoTipoRecebimento yields an empty description.
					If drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.CdGrupoTipoRecebimento = drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento")
					Else
						.CdGrupoTipoRecebimento = 0
					End If
					If drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.DsGrupoTipoRecebimento = drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento")
					Else
						.DsGrupoTipoRecebimento = String.Empty
					End If
					If drGrupoTipoRecebimento("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = drGrupoTipoRecebimento("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If
					If drGrupoTipoRecebimento("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = drGrupoTipoRecebimento("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				ListaGrupoTipoRecebimento.Add(GrupoTipoRecebimentoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Runs on success and on error: the connection is closed first, then the reader if one
			' was obtained.
			BDados.FecharConexao()
			If drGrupoTipoRecebimento IsNot Nothing Then
				drGrupoTipoRecebimento.Close()
			End If
		End Try

		Return ListaGrupoTipoRecebimento
	End Function

	Public Function Obter(ByRef CdGrupoTipoRecebimento As Integer) As GrupoTipoRecebimentoBO
		' For an Integer, comparing with Nothing is comparing with 0. So Obter(0) throws before
		' any database work, while Obter(5) goes on to the DAL.
		If CdGrupoTipoRecebimento = Nothing Then
			Throw New Exception("Erro na consulta da GrupoTipoRecebimento, não foi informado o código para pesquisa")
		End If

		Dim GrupoTipoRecebimentoDAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL
		Dim drGrupoTipoRecebimento As Common.DbDataReader
		Dim GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO = Nothing
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drGrupoTipoRecebimento = GrupoTipoRecebimentoDAL._obter(BDados, CdGrupoTipoRecebimento)
			' Only the first row is read; if the DAL returns none, the method returns Nothing
			' rather than throwing.
			If drGrupoTipoRecebimento.Read() Then
				GrupoTipoRecebimentoBO = New GrupoTipoRecebimentoBO(BDados)
				With GrupoTipoRecebimentoBO
					If drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.CdGrupoTipoRecebimento = drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento")
					Else
						.CdGrupoTipoRecebimento = 0
					End If
					If drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.DsGrupoTipoRecebimento = drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento")
					Else
						.DsGrupoTipoRecebimento = String.Empty
					End If
					If drGrupoTipoRecebimento("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = drGrupoTipoRecebimento("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If
					If drGrupoTipoRecebimento("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = drGrupoTipoRecebimento("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If drGrupoTipoRecebimento IsNot Nothing Then
				drGrupoTipoRecebimento.Close()
			End If
		End Try
		Return GrupoTipoRecebimentoBO
	End Function

	''' <summary>
	''' Same mapping as Consultar, but it never opens or closes the connection. The caller must
	''' already have BDados open, for example inside a transaction it controls. Only the reader is
	''' closed here.
	''' </summary>
	Friend Function _consultar(ByVal Optional CdGrupoTipoRecebimento As Integer = 0) As List(Of GrupoTipoRecebimentoBO)
		Dim GrupoTipoRecebimentoDAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL
		Dim drGrupoTipoRecebimento As Common.DbDataReader = Nothing
		Dim ListaGrupoTipoRecebimento As New List(Of GrupoTipoRecebimentoBO)
		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drGrupoTipoRecebimento = GrupoTipoRecebimentoDAL._consultar(BDados, CdGrupoTipoRecebimento)
			While drGrupoTipoRecebimento.Read()
				Dim GrupoTipoRecebimentoBO As New GrupoTipoRecebimentoBO(BDados)
				With GrupoTipoRecebimentoBO
					If drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.CdGrupoTipoRecebimento = drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento")
					Else
						.CdGrupoTipoRecebimento = 0
					End If
					If drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.DsGrupoTipoRecebimento = drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento")
					Else
						.DsGrupoTipoRecebimento = String.Empty
					End If
					If drGrupoTipoRecebimento("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = drGrupoTipoRecebimento("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If
					If drGrupoTipoRecebimento("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = drGrupoTipoRecebimento("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				ListaGrupoTipoRecebimento.Add(GrupoTipoRecebimentoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If drGrupoTipoRecebimento IsNot Nothing Then
				drGrupoTipoRecebimento.Close()
			End If
		End Try

		Return ListaGrupoTipoRecebimento
	End Function

	''' <summary>
	''' Same as Obter without opening or closing the connection, so it can run on a connection the
	''' caller already holds open. A code of 0 is still rejected.
	''' </summary>
	Friend Function _obter(ByRef CdGrupoTipoRecebimento As Integer) As GrupoTipoRecebimentoBO
		If CdGrupoTipoRecebimento = Nothing Then
			Throw New Exception("Erro na consulta da GrupoTipoRecebimento, não foi informado o código para pesquisa")
		End If

		Dim GrupoTipoRecebimentoDAL As IGrupoTipoRecebimentoDAL = FabricaDeDados.FabricarGrupoTipoRecebimentoDAL
		Dim drGrupoTipoRecebimento As Common.DbDataReader
		Dim GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO = Nothing
		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If
			drGrupoTipoRecebimento = GrupoTipoRecebimentoDAL._obter(BDados, CdGrupoTipoRecebimento)
			If drGrupoTipoRecebimento.Read() Then
				GrupoTipoRecebimentoBO = New GrupoTipoRecebimentoBO(BDados)
				With GrupoTipoRecebimentoBO
					If drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.CdGrupoTipoRecebimento = drGrupoTipoRecebimento("Cd_GrupoTipoRecebimento")
					Else
						.CdGrupoTipoRecebimento = 0
					End If
					If drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento") IsNot DBNull.Value Then
						.DsGrupoTipoRecebimento = drGrupoTipoRecebimento("Ds_GrupoTipoRecebimento")
					Else
						.DsGrupoTipoRecebimento = String.Empty
					End If
					If drGrupoTipoRecebimento("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = drGrupoTipoRecebimento("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If
					If drGrupoTipoRecebimento("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = drGrupoTipoRecebimento("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If

				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If drGrupoTipoRecebimento IsNot Nothing Then
				drGrupoTipoRecebimento.Close()
			End If
		End Try
		Return GrupoTipoRecebimentoBO
	End Function
	''' <summary>
	''' Saves only the items whose FoiAtualizado is True; unchanged items are skipped. An empty
	''' list, or a list with no changed items, completes the scope with no writes.
	''' </summary>
	Public Sub Salvar(ByRef GrupoTipoRecebimentoBO As List(Of GrupoTipoRecebimentoBO))
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Else
				' The connection used for the access check is closed and reopened inside the
				' TransactionScope so the new open enlists in that scope.
				BDados.FecharConexao()
				Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
					BDados.AbrirConexao()
					For Each oGrupoTipoRecebimento In GrupoTipoRecebimentoBO
						If oGrupoTipoRecebimento.FoiAtualizado = True Then
							' Binding the item to this BancoDeDados makes its _salvar run on the
							' connection inside the transaction.
							oGrupoTipoRecebimento.DefinirBDados(BDados)
							oGrupoTipoRecebimento._salvar()
						End If
					Next
					' Complete is reached only if every item saved. An exception skips it, so
					' disposing the scope rolls back all items together before the exception is
					' rethrown.
					txn.Complete()
				End Using
			End If

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()

		End Try
	End Sub

	''' <summary>
	''' Single-object form: it saves the object whether or not FoiAtualizado is set, inside its own
	''' new transaction.
	''' </summary>
	Public Sub Salvar(ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			Else
				BDados.FecharConexao()
				Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
					BDados.AbrirConexao()
					GrupoTipoRecebimentoBO.DefinirBDados(BDados)
					GrupoTipoRecebimentoBO._salvar()
					txn.Complete()
				End Using
			End If

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()

		End Try
	End Sub

	''' <summary>
	''' Returns a new BO already bound to BDados, after the Alterar check. The Finally still closes
	''' the connection after the Return.
	''' </summary>
	Public Function Novo() As GrupoTipoRecebimentoBO
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Else
				Return New GrupoTipoRecebimentoBO(BDados)
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Returns whatever Integer the BO's _incluir produces. Unlike Salvar and Excluir, no
	''' TransactionScope is created here, so the insert runs directly on the connection.
	''' </summary>
	Public Function Incluir(ByRef GrupoTipoRecebimento As GrupoTipoRecebimentoBO) As Integer
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			Else
				GrupoTipoRecebimento.DefinirBDados(BDados)
				Return GrupoTipoRecebimento._incluir()
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Binds the object to BDados and calls its _alterar, with no TransactionScope, under the
	''' Alterar permission.
	''' </summary>
	Public Sub Alterar(ByRef GrupoTipoRecebimento As GrupoTipoRecebimentoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Else
				GrupoTipoRecebimento.DefinirBDados(BDados)
				GrupoTipoRecebimento._alterar()
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes every item in the list, whatever its FoiAtualizado state, inside one new
	''' transaction. A failure on any item rolls back the earlier deletions.
	''' </summary>
	Public Sub Excluir(ByRef GrupoTipoRecebimentoBO As List(Of GrupoTipoRecebimentoBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Else
				BDados.FecharConexao()
				Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
					BDados.AbrirConexao()
					For Each oGrupoTipoRecebimento In GrupoTipoRecebimentoBO
						oGrupoTipoRecebimento.DefinirBDados(BDados)
						oGrupoTipoRecebimento._excluir()
					Next
					txn.Complete()
				End Using
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-object delete in its own RequiresNew transaction. It is independent of any scope the
	''' caller may already have.
	''' </summary>
	Public Sub Excluir(ByRef GrupoTipoRecebimentoBO As GrupoTipoRecebimentoBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			Else
				BDados.FecharConexao()
				Using txn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
					BDados.AbrirConexao()
					GrupoTipoRecebimentoBO.DefinirBDados(BDados)
					GrupoTipoRecebimentoBO._excluir()
					txn.Complete()
				End Using
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Loads the user from Contexto with usuarioVO and BDados, so BDados must be usable first. Each
	''' of the five listed names (including "Impremir" spelled as written) returns True. Any other
	''' name throws ErroGenericoException instead of returning False.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim Retorno As Boolean = False

		Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

		Select Case dsMetodo
			Case "Consultar"
				Retorno = True
			Case "Incluir"
				Retorno = True
			Case "Alterar"
				Retorno = True
			Case "Excluir"
				Retorno = True
			Case "Impremir"
				Retorno = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo & " procure o suporte técnico")))
		End Select

		Return Retorno
	End Function
End Class
