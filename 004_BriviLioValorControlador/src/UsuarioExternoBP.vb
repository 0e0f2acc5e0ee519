' Business process layer for external users, identified by CPF and phone, between callers and the
' IUsuarioExternoDAL obtained from FabricaDeDados. Each instance holds one BancoDeDados created in
' the constructor and the caller's UsuarioVO. Public methods open that connection, run
' _acessoPermitido (which validates the login through Contexto._obterUsuario), call the DAL or the
' UsuarioExternoBO's own persistence methods, and close the connection in Finally. Reads turn
' DbDataReader rows into UsuarioExternoBO objects, mapping DBNull to empty strings or 0. The
' Friend variants _consultar and _obter neither open nor close, so they can run on a connection a
' caller already holds. Saves and deletions run inside a new TransactionScope, while Incluir and
' Alterar do not.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports Npgsql
Public Class UsuarioExternoBP
	Private _BDados As BancoDeDados
	Private _usuarioVO As UsuarioVO

#Region "Propriedades"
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

#Region "Construtores"
	Public Sub New(ByVal UsuarioVO As UsuarioVO)
		' The connection comes from FabricaDeDados with an empty argument; every method on this
		' instance shares it, opening and closing it per call.
		_BDados = FabricaDeDados.BancoDeDadosBriviLio("")
		_usuarioVO = UsuarioVO
	End Sub
#End Region

#Region "Eventos"
	Public Event AndamentoUsuarioExterno(ByVal DsAndamento As String)
#End Region

#Region "Metodos"

	''' <summary>
	''' Public search. The three filters go to the DAL unchanged, with defaults '' and 0, and each
	''' row read becomes one UsuarioExternoBO bound to this BDados. No rows gives an empty list, not
	''' Nothing.
	''' </summary>
	Public Function Consultar(Optional ByVal DsCPF As String = "", Optional ByVal DsTelefone As String = "", Optional ByVal IdUsuarioExterno As Integer = 0) As List(Of UsuarioExternoBO)

		Dim oUsuarioExternoDAL As BriviLio.Valor.Controlador.IUsuarioExternoDAL = BriviLio.Valor.Controlador.FabricaDeDados.FabricarUsuarioExternoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim UsuarioExternoBOList As New List(Of UsuarioExternoBO)

		Try
			Me.BDados.AbrirConexao()

			' Runs after opening because _acessoPermitido reads the user through this same BDados.
			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = oUsuarioExternoDAL._consultar(Me.BDados, DsCPF, DsTelefone, IdUsuarioExterno)


			While dr.Read
				Dim p_UsuarioExternoBO As New UsuarioExternoBO(Me.BDados)
				With p_UsuarioExternoBO
					' DBNull becomes String.Empty for text columns and 0 for numeric ones, so the
					' returned objects never carry DBNull.
					If dr("DsCPF") IsNot DBNull.Value Then
						.DsCPF = CStr(dr("DsCPF"))
					Else
						.DsCPF = String.Empty
					End If

					If dr("DsTelefone") IsNot DBNull.Value Then
						.DsTelefone = CStr(dr("DsTelefone"))
					Else
						.DsTelefone = String.Empty
					End If

					If dr("IdUsuarioExterno") IsNot DBNull.Value Then
						.IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
					Else
						.IdUsuarioExterno = 0
					End If

					If dr("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CInt(dr("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If

				End With

				UsuarioExternoBOList.Add(p_UsuarioExternoBO)

			End While

		Catch ex As Exception
			Throw ex
		Finally
			' Being in Finally, this runs both on success and on any exception, including the
			' permission failure thrown above.
			Me.BDados.FecharConexao()
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try

		Return UsuarioExternoBOList

	End Function

	''' <summary>
	''' Returns Nothing when no row matches; if the DAL returns several rows, only the first is
	''' read.
	''' </summary>
	Public Function Obter(ByRef IdUsuarioExterno As Integer) As UsuarioExternoBO

		' For an Integer, comparing with Nothing means comparing with 0, so id 0 is rejected
		' before any connection is opened.
		If IdUsuarioExterno = Nothing Then
			Throw New Exception("Erro na consulta da UsuarioExterno, não foi informado o código para pesquisa")
		End If

		Dim oUsuarioExternoDAL As BriviLio.Valor.Controlador.IUsuarioExternoDAL = BriviLio.Valor.Controlador.FabricaDeDados.FabricarUsuarioExternoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim p_UsuarioExternoBO As UsuarioExternoBO = Nothing

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = oUsuarioExternoDAL._obter(Me.BDados, IdUsuarioExterno)
			If dr.Read Then
				p_UsuarioExternoBO = New UsuarioExternoBO(Me.BDados)
				With p_UsuarioExternoBO
					If dr("DsCPF") IsNot DBNull.Value Then
						.DsCPF = CStr(dr("DsCPF"))
					Else
						.DsCPF = String.Empty
					End If

					If dr("DsTelefone") IsNot DBNull.Value Then
						.DsTelefone = CStr(dr("DsTelefone"))
					Else
						.DsTelefone = String.Empty
					End If

					If dr("IdUsuarioExterno") IsNot DBNull.Value Then
						.IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
					Else
						.IdUsuarioExterno = 0
					End If

					If dr("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CInt(dr("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If

				End With

			End If

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try

		Return p_UsuarioExternoBO

	End Function

	''' <summary>
	''' Same as Consultar, except that it neither opens nor closes BDados; the caller must already
	''' have the connection open.
	''' </summary>
	Friend Function _consultar(Optional ByVal DsCPF As String = "", Optional ByVal DsTelefone As String = "", Optional ByVal IdUsuarioExterno As Integer = 0) As List(Of UsuarioExternoBO)

		Dim oUsuarioExternoDAL As BriviLio.Valor.Controlador.IUsuarioExternoDAL = BriviLio.Valor.Controlador.FabricaDeDados.FabricarUsuarioExternoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim UsuarioExternoBOList As New List(Of UsuarioExternoBO)

		Try

			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = oUsuarioExternoDAL._consultar(Me.BDados, DsCPF, DsTelefone, IdUsuarioExterno)


			While dr.Read
				Dim p_UsuarioExternoBO As New UsuarioExternoBO(Me.BDados)
				With p_UsuarioExternoBO
					If dr("DsCPF") IsNot DBNull.Value Then
						.DsCPF = CStr(dr("DsCPF"))
					Else
						.DsCPF = String.Empty
					End If

					If dr("DsTelefone") IsNot DBNull.Value Then
						.DsTelefone = CStr(dr("DsTelefone"))
					Else
						.DsTelefone = String.Empty
					End If

					If dr("IdUsuarioExterno") IsNot DBNull.Value Then
						.IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
					Else
						.IdUsuarioExterno = 0
					End If

					If dr("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CInt(dr("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If

				End With

				UsuarioExternoBOList.Add(p_UsuarioExternoBO)

			End While

		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try

		Return UsuarioExternoBOList

	End Function

	''' <summary>
	''' Counterpart of Obter that leaves BDados as the caller had it; only the reader is closed
	''' here.
	''' </summary>
	Friend Function _obter(ByRef IdUsuarioExterno As Integer) As UsuarioExternoBO

		If IdUsuarioExterno = Nothing Then
			Throw New Exception("Erro na consulta da UsuarioExterno, não foi informado o código para pesquisa")
		End If

		Dim oUsuarioExternoDAL As BriviLio.Valor.Controlador.IUsuarioExternoDAL = BriviLio.Valor.Controlador.FabricaDeDados.FabricarUsuarioExternoDAL
		Dim dr As Common.DbDataReader = Nothing
		Dim p_UsuarioExternoBO As UsuarioExternoBO = Nothing

		Try

			If Not Me._acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			dr = oUsuarioExternoDAL._obter(Me.BDados, IdUsuarioExterno)
			If dr.Read Then
				p_UsuarioExternoBO = New UsuarioExternoBO(Me.BDados)
				With p_UsuarioExternoBO
					If dr("DsCPF") IsNot DBNull.Value Then
						.DsCPF = CStr(dr("DsCPF"))
					Else
						.DsCPF = String.Empty
					End If

					If dr("DsTelefone") IsNot DBNull.Value Then
						.DsTelefone = CStr(dr("DsTelefone"))
					Else
						.DsTelefone = String.Empty
					End If

					If dr("IdUsuarioExterno") IsNot DBNull.Value Then
						.IdUsuarioExterno = CInt(dr("IdUsuarioExterno"))
					Else
						.IdUsuarioExterno = 0
					End If

					If dr("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = CInt(dr("No_CheckSum"))
					Else
						.NoCheckSum = 0
					End If

				End With

			End If

		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try

		Return p_UsuarioExternoBO

	End Function

	''' <summary>
	''' Batch save: only objects with FoiAtualizado set are written, each rebound to this BDados
	''' before _salvar, and all of them commit together or none do.
	''' </summary>
	Public Sub Salvar(ByRef UsuarioExternoBO As List(Of UsuarioExternoBO))

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			' The permission check runs on an ordinary connection that is closed before the scope
			' starts, so that the connection reopened inside the TransactionScope can enlist in
			' the ambient transaction.
			Me.BDados.FecharConexao()
			'A classe TransactionScope garante transacionalidade automaticamente para execuções em SQL Server e Oracle
			'Abre Transação 
			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

				Me.BDados.AbrirConexao()

				' Objects with FoiAtualizado False are skipped without being rebound or written.
				For Each oUsuarioExternoBO As UsuarioExternoBO In UsuarioExternoBO
					If oUsuarioExternoBO.FoiAtualizado Then
						oUsuarioExternoBO.DefinirBDados(Me.BDados)
						' If any _salvar throws, Complete is never reached, and disposing the
						' scope rolls back every save made earlier in the loop.
						oUsuarioExternoBO._salvar()
					End If
				Next

				'Commita Transação 
				Transacao.Complete()

			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Single-object save in its own new transaction; unlike the list overload, it has no
	''' FoiAtualizado filter.
	''' </summary>
	Public Sub Salvar(ByRef UsuarioExternoBO As UsuarioExternoBO)

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			Me.BDados.FecharConexao()
			'A classe TransactionScope garante transacionalidade automaticamente para execuções em SQL Server e Oracle
			'Abre Transação 
			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

				Me.BDados.AbrirConexao()

				UsuarioExternoBO.DefinirBDados(Me.BDados)
				UsuarioExternoBO._salvar()

				'Commita Transação 
				Transacao.Complete()

			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Returns an empty UsuarioExternoBO bound to BDados after the 'Alterar' check. The Finally
	''' closes the connection once the return value is built, so the object is handed back with its
	''' connection closed.
	''' </summary>
	Public Function Novo() As UsuarioExternoBO

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New UsuarioExternoBO(Me.BDados)

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Function

	''' <summary>
	''' Inserts outside any TransactionScope and returns the Integer produced by the object's
	''' _incluir.
	''' </summary>
	Public Function Incluir(ByRef UsuarioExterno As UsuarioExternoBO) As Integer

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			UsuarioExterno.DefinirBDados(Me.BDados)

			' Return leaves through Finally, so the connection closes only after _incluir has
			' finished.
			Return UsuarioExterno._incluir

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Function

	''' <summary>
	''' Updates the single object directly on the opened connection, without the transaction that
	''' Salvar uses.
	''' </summary>
	Public Sub Alterar(ByRef UsuarioExterno As UsuarioExternoBO)

		Try
			Me.BDados.AbrirConexao()

			If Not Me._acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			UsuarioExterno.DefinirBDados(Me.BDados)

			UsuarioExterno._alterar()

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Deletes every object in the list inside one new transaction; a failure on any of them rolls
	''' back the deletions already made.
	''' </summary>
	Public Sub Excluir(ByRef UsuarioExternoBO As List(Of UsuarioExternoBO), Optional ByVal IcSincronizando As Boolean = False)

		Try
			Me.BDados.AbrirConexao()


			If Not Me._acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()
			'A classe TransactionScope garante transacionalidade automaticamente para execuções em SQL Server e Oracle
			'Abre Transação 
			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)


				Me.BDados.AbrirConexao()

				For Each oUsuarioExternoBO As UsuarioExternoBO In UsuarioExternoBO
					oUsuarioExternoBO.DefinirBDados(Me.BDados)
					oUsuarioExternoBO._excluir()
				Next

				'Commita Transação 
				Transacao.Complete()

			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Single-object delete in its own RequiresNew transaction, after the same 'Excluir' check on a
	''' separate connection.
	''' </summary>
	Public Sub Excluir(ByRef UsuarioExternoBO As UsuarioExternoBO, Optional ByVal IcSincronizando As Boolean = False)

		Try
			Me.BDados.AbrirConexao()


			If Not Me._acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()
			'A classe TransactionScope garante transacionalidade automaticamente para execuções em SQL Server e Oracle
			'Abre Transação 
			Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)


				Me.BDados.AbrirConexao()

				UsuarioExternoBO.DefinirBDados(Me.BDados)
				UsuarioExternoBO._excluir()

				'Commita Transação 
				Transacao.Complete()

			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Every recognised operation name ('Consultar', 'Incluir', 'Alterar', 'Excluir', 'Imprimir')
	''' yields True, so False is never returned. The match is case sensitive, and any other name
	''' throws ErroGenericoException. The check that can fail is the call to Contexto._obterUsuario,
	''' which throws LoginException when the VO's credentials do not validate.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

		Dim p_blnPermite As Boolean = False
		' This call also reloads the shared cached user in Contexto when it is older than 30
		' minutes or was validated for different credentials.
		Dim p_UsuarioBO As UsuarioBO = BriviLio.Valor.Controlador.Contexto._obterUsuario(Me.BDados, Me.usuarioVO)

		Select Case dsMetodo
			Case "Consultar"
				p_blnPermite = True
			Case "Incluir"
				p_blnPermite = True
			Case "Alterar"
				p_blnPermite = True
			Case "Excluir"
				p_blnPermite = True
			Case "Imprimir"
				p_blnPermite = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return p_blnPermite

	End Function

	''' <summary>
	''' Passes the reference connection id and the optional CPF and phone straight to the DAL on an
	''' opened connection; unlike the other public methods, it does not call _acessoPermitido.
	''' </summary>
	Public Sub CriarUsuarioExterno(ByVal IdConexaoReferencia As Integer, Optional ByVal DsCPF As String = "", Optional ByVal DsTelefone As String = "")

		Dim oUsuarioExternoDAL As BriviLio.Valor.Controlador.IUsuarioExternoDAL = BriviLio.Valor.Controlador.FabricaDeDados.FabricarUsuarioExternoDAL

		Try
			Me.BDados.AbrirConexao()
			oUsuarioExternoDAL._criarUsuarioExterno(Me.BDados, IdConexaoReferencia, DsCPF, DsTelefone)

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub
#End Region

End Class
