' Business layer for general sequencer records: rows with a synchronized flag, an attribute name,
' a sequence number and a checksum are read through a data-access object from FabricaDeDados and
' mapped into SequenciadorGeralBO instances, and writes are handed to the BO's own _salvar,
' _incluir, _alterar and _excluir. Every call depends on the shared _BDados handle. Each public
' method opens it, runs _acessoPermitido and closes it in Finally. The Friend _consultar and
' _obter leave the connection to their caller. Batch saves, single saves and deletes close the
' connection after the permission check and reopen it inside a new TransactionScope, so the writes
' run while that transaction is active.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class SequenciadorGeralBP

	''' <summary>
	''' Database handle shared by every method of the instance and passed to each BO through its
	''' constructor or DefinirBDados, so the BO works on the connection this class opened.
	''' </summary>
	Private _BDados As BancoDeDados
	Private _usuarioVO As UsuarioVO

	Public Event AndamentoSequenciadorGeral(ByVal DsAndamento As String)

	''' <summary>
	''' Always throws, so no instance can exist without a module and a user.
	''' </summary>
	Public Sub New()
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SequenciadorGeralBP sem informar o módulo do Sistema")
	End Sub

	''' <summary>
	''' Each listed module gets its own BancoDeDados with an empty second argument. A module value
	''' outside these cases leaves _BDados as Nothing, and the first later call to AbrirConexao
	''' fails.
	''' </summary>
	Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
		Select Case NoModuloSistema
			Case Enumerador.ModuloSistema.ValorFIN
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFIN, "")
			Case Enumerador.ModuloSistema.ValorPDV
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPDV, "")
			Case Enumerador.ModuloSistema.ValorEST
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorEST, "")
			Case Enumerador.ModuloSistema.ValorGRF
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorGRF, "")
			Case Enumerador.ModuloSistema.ValorSRV
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorSRV, "")
			Case Enumerador.ModuloSistema.ValorFIS
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFIS, "")
			Case Enumerador.ModuloSistema.ValorCTB
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCTB, "")
			Case Enumerador.ModuloSistema.ValorMTR
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMTR, "")
			Case Enumerador.ModuloSistema.ValorBNC
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorBNC, "")
			Case Enumerador.ModuloSistema.ValorBLT
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorBLT, "")
			Case Enumerador.ModuloSistema.ValorCRM
				Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCRM, "")
		End Select

		Me._usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Reuses a BancoDeDados that is already built, so other classes in the assembly can share one
	''' handle with this instance.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
		Me._BDados = BDados
		Me._usuarioVO = UsuarioVO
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

	''' <summary>
	''' Opens the connection, checks permission, then reads every row the data-access object returns
	''' into a new list. No matching rows gives an empty list, not Nothing. The empty default
	''' NmAtributo is passed through to the data-access object unchanged.
	''' </summary>
	Public Function Consultar(Optional ByVal NmAtributo As String = "") As List(Of SequenciadorGeralBO)
		Dim dal As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()
		Dim reader As DbDataReader = Nothing
		Dim lista As New List(Of SequenciadorGeralBO)

		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			reader = dal._consultar(BDados, NmAtributo)
			While reader.Read()
				Dim sequenciador As New SequenciadorGeralBO(BDados)
				With sequenciador
					' Each column is tested for DBNull before conversion. Null values become
					' False, an empty string, 0 and 0, so a row with a null No_Sequencial yields
					' NoSequencial = 0 instead of a cast error.
					If Not reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(reader("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not reader("Nm_Atributo") Is DBNull.Value Then .NmAtributo = CStr(reader("Nm_Atributo")) Else .NmAtributo = String.Empty
					If Not reader("No_Sequencial") Is DBNull.Value Then .NoSequencial = CInt(reader("No_Sequencial")) Else .NoSequencial = 0
					If Not reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(reader("No_CheckSum")) Else .NoCheckSum = 0
				End With
				lista.Add(sequenciador)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Finally runs on success and on any exception, so a failed permission check or query
			' still closes the connection and the reader.
			BDados.FecharConexao()
			If reader IsNot Nothing Then reader.Close()
		End Try

		Return lista
	End Function

	''' <summary>
	''' Rejects an empty name before any database work. Only the first row is read, and Nothing is
	''' returned when no row matches, so callers must check for Nothing.
	''' </summary>
	Public Function Obter(ByRef NmAtributo As String) As SequenciadorGeralBO
		If NmAtributo = String.Empty Then Throw New Exception("Erro na consulta da SequenciadorGeral, não foi informado o código para pesquisa")
		Dim dal As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()
		Dim reader As DbDataReader = Nothing
		Dim sequenciador As SequenciadorGeralBO = Nothing

		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			reader = dal._obter(BDados, NmAtributo)
			If reader.Read() Then
				Dim novoSequenciador As New SequenciadorGeralBO(BDados)
				With novoSequenciador
					If Not reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(reader("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not reader("Nm_Atributo") Is DBNull.Value Then .NmAtributo = CStr(reader("Nm_Atributo")) Else .NmAtributo = String.Empty
					If Not reader("No_Sequencial") Is DBNull.Value Then .NoSequencial = CInt(reader("No_Sequencial")) Else .NoSequencial = 0
					If Not reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(reader("No_CheckSum")) Else .NoCheckSum = 0
				End With
				sequenciador = novoSequenciador
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If reader IsNot Nothing Then reader.Close()
		End Try

		Return sequenciador
	End Function

	''' <summary>
	''' Same mapping as Consultar but it never opens or closes the connection. The caller must
	''' already have BDados open, and the reader is still closed in Finally.
	''' </summary>
	Friend Function _consultar(Optional ByVal NmAtributo As String = "") As List(Of SequenciadorGeralBO)
		Dim dal As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()
		Dim reader As DbDataReader = Nothing
		Dim lista As New List(Of SequenciadorGeralBO)

		Try
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			reader = dal._consultar(BDados, NmAtributo)
			While reader.Read()
				Dim sequenciador As New SequenciadorGeralBO(BDados)
				With sequenciador
					If Not reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(reader("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not reader("Nm_Atributo") Is DBNull.Value Then .NmAtributo = CStr(reader("Nm_Atributo")) Else .NmAtributo = String.Empty
					If Not reader("No_Sequencial") Is DBNull.Value Then .NoSequencial = CInt(reader("No_Sequencial")) Else .NoSequencial = 0
					If Not reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(reader("No_CheckSum")) Else .NoCheckSum = 0
				End With
				lista.Add(sequenciador)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			If reader IsNot Nothing Then reader.Close()
		End Try

		Return lista
	End Function

	''' <summary>
	''' Variant of Obter for callers that manage the connection themselves. An empty name throws,
	''' and a missing row returns Nothing.
	''' </summary>
	Friend Function _obter(ByRef NmAtributo As String) As SequenciadorGeralBO
		If NmAtributo = String.Empty Then Throw New Exception("Erro na consulta da SequenciadorGeral, não foi informado o código para pesquisa")
		Dim dal As ISequenciadorGeralDAL = FabricaDeDados.FabricarSequenciadorGeralDAL()
		Dim reader As DbDataReader = Nothing
		Dim sequenciador As SequenciadorGeralBO = Nothing

		Try
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			reader = dal._obter(BDados, NmAtributo)
			If reader.Read() Then
				Dim novoSequenciador As New SequenciadorGeralBO(BDados)
				With novoSequenciador
					If Not reader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(reader("Ic_Sincronizado")) Else .IcSincronizado = False
					If Not reader("Nm_Atributo") Is DBNull.Value Then .NmAtributo = CStr(reader("Nm_Atributo")) Else .NmAtributo = String.Empty
					If Not reader("No_Sequencial") Is DBNull.Value Then .NoSequencial = CInt(reader("No_Sequencial")) Else .NoSequencial = 0
					If Not reader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(reader("No_CheckSum")) Else .NoCheckSum = 0
				End With
				sequenciador = novoSequenciador
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If reader IsNot Nothing Then reader.Close()
		End Try

		Return sequenciador
	End Function

	''' <summary>
	''' Saves only the items whose FoiAtualizado is true, all inside one transaction. For example,
	''' with three items of which two are updated, _salvar runs twice. If either call throws,
	''' Complete is skipped and disposing the scope rolls back both saves.
	''' </summary>
	Public Sub Salvar(ByRef SequenciadorGeralBO As List(Of SequenciadorGeralBO))
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			' The connection is closed here and reopened inside the scope, so the writes do not
			' run on a connection opened before the transaction existed.
			BDados.FecharConexao()
			Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each item As SequenciadorGeralBO In SequenciadorGeralBO
					If item.FoiAtualizado() Then
						item.DefinirBDados(BDados)
						item._salvar()
					End If
				Next
				' Only marks the scope for commit. The commit itself happens when End Using
				' disposes the scope.
				escopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Unlike the list overload, the item is saved whether or not it reports a change.
	''' </summary>
	Public Sub Salvar(ByRef SequenciadorGeralBO As SequenciadorGeralBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			BDados.FecharConexao()
			Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				SequenciadorGeralBO.DefinirBDados(BDados)
				SequenciadorGeralBO._salvar()
				escopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Checks the Alterar permission and returns an empty BO bound to BDados. Finally runs even
	''' after the Return, so the connection is already closed when the caller receives the object.
	''' </summary>
	Public Function Novo() As SequenciadorGeralBO
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Return New SequenciadorGeralBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Returns whatever integer _incluir produces. It runs on the plain connection without a
	''' TransactionScope, so the insert is not wrapped in a new transaction here.
	''' </summary>
	Public Function Incluir(ByRef SequenciadorGeral As SequenciadorGeralBO) As Integer
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			SequenciadorGeral.DefinirBDados(BDados)
			Return SequenciadorGeral._incluir()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Updates a single BO on the plain connection with no TransactionScope. Any failure is
	''' rethrown after the connection closes.
	''' </summary>
	Public Sub Alterar(ByRef SequenciadorGeral As SequenciadorGeralBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			SequenciadorGeral.DefinirBDados(BDados)
			SequenciadorGeral._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Deletes every item in the list unconditionally inside one transaction. An exception from any
	''' _excluir skips Complete, so none of the deletions is kept.
	''' </summary>
	Public Sub Excluir(ByRef SequenciadorGeralBO As List(Of SequenciadorGeralBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each item As SequenciadorGeralBO In SequenciadorGeralBO
					item.DefinirBDados(BDados)
					item._excluir()
				Next
				escopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-item delete under its own new transaction, following the same close, reopen and
	''' complete order as the list overload.
	''' </summary>
	Public Sub Excluir(ByRef SequenciadorGeralBO As SequenciadorGeralBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				SequenciadorGeralBO.DefinirBDados(BDados)
				SequenciadorGeralBO._excluir()
				escopo.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' First resolves the user through Contexto using usuarioVO and BDados, so the connection must
	''' be open before this is called. Public methods open it themselves, while the Friend methods
	''' rely on their caller. Five method names map to True, and any other string throws instead of
	''' returning False, so passing "Salvar" raises ErroGenericoException.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim permitido As Boolean = False
		Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

		Select Case dsMetodo
			Case "Consultar"
				permitido = True
			Case "Incluir"
				permitido = True
			Case "Alterar"
				permitido = True
			Case "Excluir"
				permitido = True
			Case "Impremir"
				permitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return permitido
	End Function

End Class
