' Business layer for the per-table synchronization control records, each holding a table name,
' last update numbers, last sent and received numbers, and a checksum. A constructor picks the
' database handle, and every operation reaches the data through the interface returned by
' FabricaDeDados. Public methods open the BDados connection, run _acessoPermitido, call the DAL or
' the business object, and close the connection in Finally. The Friend methods do the same work
' without touching the connection, so they run inside a connection the caller has already opened.
' Saves and deletes run under a RequiresNew TransactionScope so that a batch commits or rolls back
' as a whole.
Imports System.Data.Common
Imports System.Transactions

Public Class ControleDeSincronizacaoBP

#Region " InCludes "
#Region "Métodos de Acesso a Dados"

	''' <summary>
	''' Shared by every method and handed to each ControleDeSincronizacaoBO it creates or saves.
	''' Opening and closing it happens here in the public methods, not in the business objects.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' User passed to Contexto._obterUsuario on every permission check.
	''' </summary>
	Private _usuarioVO As Comum.UsuarioVO

	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
		Get
			Return _usuarioVO

		End Get
	End Property
#End Region

	Public Sub New()
		' The parameterless constructor always throws, so an instance can only be built with a
		' module or an existing BancoDeDados.
		Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ControleDeSincronizacaoBP sem informar o módulo do Sistema")
	End Sub
	Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

		' Each listed module gets a new BancoDeDados for that same module with an empty second
		' argument. A module value not listed here leaves _BDados as Nothing.
		Select Case NoModuloSistema
		Case Comum.Enumerador.ModuloSistema.Rural
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Rural, "")
		Case Comum.Enumerador.ModuloSistema.Loja
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Loja, "")
		Case Comum.Enumerador.ModuloSistema.Financeiro
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
		Case Comum.Enumerador.ModuloSistema.Contabil
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil, "")
		Case Comum.Enumerador.ModuloSistema.Ponto
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ponto, "")
		Case Comum.Enumerador.ModuloSistema.Fiscal
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
		Case Comum.Enumerador.ModuloSistema.Industria
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Industria, "")
		Case Comum.Enumerador.ModuloSistema.ENotas
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ENotas, "")
		Case Comum.Enumerador.ModuloSistema.RuralSincronizacao
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RuralSincronizacao, "")
		Case Comum.Enumerador.ModuloSistema.BancoDeDados
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BancoDeDados, "")
		Case Comum.Enumerador.ModuloSistema.Administrador
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrador, "")
		Case Comum.Enumerador.ModuloSistema.Principal
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Principal, "")
		Case Comum.Enumerador.ModuloSistema.Servidor
			_BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor, "")
		End Select
		_usuarioVO = UsuarioVO
	End Sub
	''' <summary>
	''' Friend overload that reuses a BancoDeDados already in use elsewhere in the assembly, so
	''' calls share its connection instead of creating a new one.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
		_BDados = BDados
		_usuarioVO = UsuarioVO
	End Sub
#End Region


#Region "Métodos Públicos"
	Public Event AndamentoControleDeSincronizacao(DsAndamento As String)
	''' <summary>
	''' Every filter defaults to empty or 0, and all of them are passed to the DAL unchanged. The
	''' DAL decides how those defaults narrow the query.
	''' </summary>
	Public Function Consultar(Optional ByVal NmTabela As String = "",
	Optional ByVal NoUltimaAtualizacaoInicial As Integer = 0,
	Optional ByVal NoUltimaAtualizacaoFinal As Integer = 0,
	Optional ByVal NoUltimaAtualizacaoEnviada As Integer = 0,
	Optional ByVal NoUltimaAtualizacaoRecebida As Integer = 0) As List(Of ControleDeSincronizacaoBO)


		Dim _ControleDeSincronizacaoDAL As IControleDeSincronizacaoDAL = FabricaDeDados.FabricarControleDeSincronizacaoDAL
		Dim drControleDeSincronizacao As DbDataReader = Nothing
		Dim ControleDeSincronizacaoBOList As New List(Of ControleDeSincronizacaoBO)
		Try
			' The connection is opened before the permission check because _acessoPermitido loads
			' the user through BDados.
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			' The reader is assigned inside the Try, and the variable starts as Nothing, so
			' Finally only closes it when the DAL actually returned one.
			drControleDeSincronizacao = _ControleDeSincronizacaoDAL._consultar(BDados, NmTabela, NoUltimaAtualizacaoInicial, NoUltimaAtualizacaoFinal, NoUltimaAtualizacaoEnviada, NoUltimaAtualizacaoRecebida)

			While drControleDeSincronizacao.Read
				' Each business object is built with the same BDados so it can later save or
				' delete through this connection.
				Dim ControleDeSincronizacaoBO As New ControleDeSincronizacaoBO(BDados)
				With ControleDeSincronizacaoBO

					' Every column maps DBNull to a default: an empty string for the name and 0
					' for the numbers. A row with a null No_CheckSum therefore comes back with
					' NoCheckSum = 0, the same as a stored zero.
					If drControleDeSincronizacao.Item("Nm_Tabela") Is DBNull.Value Then
						.NmTabela = String.Empty
					Else
						.NmTabela = CStr(drControleDeSincronizacao.Item("Nm_Tabela"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacao") Is DBNull.Value Then
						.NoUltimaAtualizacao = 0
					Else
						.NoUltimaAtualizacao = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacao"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then
						.NoUltimaAtualizacaoEnviada = 0
					Else
						.NoUltimaAtualizacaoEnviada = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then
						.NoUltimaAtualizacaoRecebida = 0
					Else
						.NoUltimaAtualizacaoRecebida = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida"))
					End If

					If drControleDeSincronizacao.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(drControleDeSincronizacao.Item("No_CheckSum"))
					End If


				End With
				ControleDeSincronizacaoBOList.Add(ControleDeSincronizacaoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' The connection is closed before the reader is closed. The list is already fully
			' built at this point.
			BDados.FecharConexao()
			If drControleDeSincronizacao IsNot Nothing Then
				drControleDeSincronizacao.Close()
			End If
		End Try
		' With no matching rows the result is an empty list, never Nothing.
		Return ControleDeSincronizacaoBOList
	End Function

	Public Function Obter(ByRef NmTabela As String) As ControleDeSincronizacaoBO
		' An empty table name is rejected before any connection is opened.
		If NmTabela = String.Empty Then
			Throw New Exception("Erro na consulta da ControleDeSincronizacao, não foi informado o código para pesquisa")
		End If
		Dim _ControleDeSincronizacaoDAL As IControleDeSincronizacaoDAL = FabricaDeDados.FabricarControleDeSincronizacaoDAL
		Dim drControleDeSincronizacao As DbDataReader
		Dim ControleDeSincronizacaoBO As ControleDeSincronizacaoBO = Nothing
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If


			drControleDeSincronizacao = _ControleDeSincronizacaoDAL._obter(BDados, NmTabela)

			' Only the first row is read. If there is no row, the method returns Nothing instead
			' of throwing, so callers must check for Nothing.
			If drControleDeSincronizacao.Read Then
				ControleDeSincronizacaoBO = New ControleDeSincronizacaoBO(BDados)
				With ControleDeSincronizacaoBO

					If drControleDeSincronizacao.Item("Nm_Tabela") Is DBNull.Value Then
						.NmTabela = String.Empty
					Else
						.NmTabela = CStr(drControleDeSincronizacao.Item("Nm_Tabela"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacao") Is DBNull.Value Then
						.NoUltimaAtualizacao = 0
					Else
						.NoUltimaAtualizacao = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacao"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then
						.NoUltimaAtualizacaoEnviada = 0
					Else
						.NoUltimaAtualizacaoEnviada = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then
						.NoUltimaAtualizacaoRecebida = 0
					Else
						.NoUltimaAtualizacaoRecebida = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida"))
					End If

					If drControleDeSincronizacao.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(drControleDeSincronizacao.Item("No_CheckSum"))
					End If


				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If drControleDeSincronizacao IsNot Nothing Then
				drControleDeSincronizacao.Close()
			End If
		End Try
		Return ControleDeSincronizacaoBO
	End Function
#End Region


#Region "Métodos Internos ou Friends"
	'Para uso apenas com BO
	Friend Function _consultar(Optional ByVal NmTabela As String = "",
	Optional ByVal NoUltimaAtualizacaoInicial As Integer = 0,
	Optional ByVal NoUltimaAtualizacaoFinal As Integer = 0,
	Optional ByVal NoUltimaAtualizacaoEnviada As Integer = 0,
	Optional ByVal NoUltimaAtualizacaoRecebida As Integer = 0) As List(Of ControleDeSincronizacaoBO)


		' Same mapping as Consultar, but without opening or closing BDados. The caller must
		' already hold an open connection, for example inside a save transaction, and it stays
		' open afterwards.
		Dim _ControleDeSincronizacaoDAL As IControleDeSincronizacaoDAL = FabricaDeDados.FabricarControleDeSincronizacaoDAL
		Dim drControleDeSincronizacao As DbDataReader = Nothing
		Dim ControleDeSincronizacaoBOList As New List(Of ControleDeSincronizacaoBO)
		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			drControleDeSincronizacao = _ControleDeSincronizacaoDAL._consultar(BDados, NmTabela, NoUltimaAtualizacaoInicial, NoUltimaAtualizacaoFinal, NoUltimaAtualizacaoEnviada, NoUltimaAtualizacaoRecebida)

			While drControleDeSincronizacao.Read
				Dim ControleDeSincronizacaoBO As New ControleDeSincronizacaoBO(BDados)
				With ControleDeSincronizacaoBO

					If drControleDeSincronizacao.Item("Nm_Tabela") Is DBNull.Value Then
						.NmTabela = String.Empty
					Else
						.NmTabela = CStr(drControleDeSincronizacao.Item("Nm_Tabela"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacao") Is DBNull.Value Then
						.NoUltimaAtualizacao = 0
					Else
						.NoUltimaAtualizacao = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacao"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then
						.NoUltimaAtualizacaoEnviada = 0
					Else
						.NoUltimaAtualizacaoEnviada = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then
						.NoUltimaAtualizacaoRecebida = 0
					Else
						.NoUltimaAtualizacaoRecebida = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida"))
					End If

					If drControleDeSincronizacao.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(drControleDeSincronizacao.Item("No_CheckSum"))
					End If


				End With
				ControleDeSincronizacaoBOList.Add(ControleDeSincronizacaoBO)
			End While
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is released here; the connection is left as the caller had it.
			If drControleDeSincronizacao IsNot Nothing Then
				drControleDeSincronizacao.Close()
			End If
		End Try
		Return ControleDeSincronizacaoBOList
	End Function

	''' <summary>
	''' Single-row version of _consultar under the same connection rule. It returns Nothing when the
	''' table name has no record and throws on an empty name.
	''' </summary>
	Friend Function _obter(ByRef NmTabela As String) As ControleDeSincronizacaoBO
		If NmTabela = String.Empty Then
			Throw New Exception("Erro na consulta da ControleDeSincronizacao, não foi informado o código para pesquisa")
		End If
		Dim _ControleDeSincronizacaoDAL As IControleDeSincronizacaoDAL = FabricaDeDados.FabricarControleDeSincronizacaoDAL
		Dim drControleDeSincronizacao As DbDataReader
		Dim ControleDeSincronizacaoBO As ControleDeSincronizacaoBO = Nothing
		Try
			If _acessoPermitido("Consultar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If

			drControleDeSincronizacao = _ControleDeSincronizacaoDAL._obter(BDados, NmTabela)

			If drControleDeSincronizacao.Read Then
				ControleDeSincronizacaoBO = New ControleDeSincronizacaoBO(BDados)
				With ControleDeSincronizacaoBO

					If drControleDeSincronizacao.Item("Nm_Tabela") Is DBNull.Value Then
						.NmTabela = String.Empty
					Else
						.NmTabela = CStr(drControleDeSincronizacao.Item("Nm_Tabela"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacao") Is DBNull.Value Then
						.NoUltimaAtualizacao = 0
					Else
						.NoUltimaAtualizacao = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacao"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada") Is DBNull.Value Then
						.NoUltimaAtualizacaoEnviada = 0
					Else
						.NoUltimaAtualizacaoEnviada = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoEnviada"))
					End If

					If drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida") Is DBNull.Value Then
						.NoUltimaAtualizacaoRecebida = 0
					Else
						.NoUltimaAtualizacaoRecebida = CInt(drControleDeSincronizacao.Item("No_UltimaAtualizacaoRecebida"))
					End If

					If drControleDeSincronizacao.Item("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = 0
					Else
						.NoCheckSum = CInt(drControleDeSincronizacao.Item("No_CheckSum"))
					End If


				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If drControleDeSincronizacao IsNot Nothing Then
				drControleDeSincronizacao.Close()
			End If
		End Try
		Return ControleDeSincronizacaoBO
	End Function

#End Region

#Region "Métodos Privados"

#Region "Salvar"
	Public Sub Salvar(ByRef ControleDeSincronizacaoBO As List(Of ControleDeSincronizacaoBO))
		Try
			' The permission check runs on its own short-lived connection, which is closed before
			' the transaction scope starts. The connection used for the writes is then opened
			' inside the scope.
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()

			' RequiresNew starts a transaction of its own, independent of any ambient transaction
			' the caller may hold, so this batch commits or rolls back by itself.
			Using _transactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each _ControleDeSincronizacaoBO In ControleDeSincronizacaoBO
					' Only records flagged FoiAtualizado are written; unchanged entries in the
					' list are skipped. An empty list completes the scope without writing
					' anything.
					If _ControleDeSincronizacaoBO.FoiAtualizado Then
						' The shared BDados, opened inside the scope, is handed to each record
						' before its _salvar so every write runs under the same transaction.
						_ControleDeSincronizacaoBO.DefinirBDados(BDados)
						_ControleDeSincronizacaoBO._salvar()
					End If
				Next
				' If any _salvar throws, Complete is never reached, and disposing the scope rolls
				' back every record already written in this batch.
				_transactionScope.Complete()
			End Using
		Catch ex As Exception
			Throw ex

		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-record form of the batch save. This record is written whether or not it is flagged
	''' FoiAtualizado.
	''' </summary>
	Public Sub Salvar(ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If
			BDados.FecharConexao()

			Using _transactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ControleDeSincronizacaoBO.DefinirBDados(BDados)
				ControleDeSincronizacaoBO._salvar()
				_transactionScope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
#End Region

#Region "Novo"
	''' <summary>
	''' The returned object holds BDados, but the Finally closes the connection before the caller
	''' receives it. It is expected to be saved later through Salvar or Incluir, which reopen the
	''' connection.
	''' </summary>
	Public Function Novo() As ControleDeSincronizacaoBO
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			Return New ControleDeSincronizacaoBO(BDados)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
#End Region

#Region "Incluir"
	''' <summary>
	''' Unlike Salvar and Excluir, this runs without a TransactionScope. The integer returned is
	''' whatever the business object's _incluir produces.
	''' </summary>
	Public Function Incluir(ByRef ControleDeSincronizacao As ControleDeSincronizacaoBO) As Integer
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Incluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If

			ControleDeSincronizacao.DefinirBDados(BDados)
			Return ControleDeSincronizacao._incluir
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
#End Region

#Region "Alterar"
	''' <summary>
	''' Runs the record's _alterar directly on the open connection with no TransactionScope. A
	''' failure affects only this one update.
	''' </summary>
	Public Sub Alterar(ByRef ControleDeSincronizacao As ControleDeSincronizacaoBO)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Alterar") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If

			ControleDeSincronizacao.DefinirBDados(BDados)
			ControleDeSincronizacao._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub
#End Region

#Region "Excluir"
	''' <summary>
	''' Every record in the list is deleted; there is no FoiAtualizado filter here. A failure on any
	''' record rolls back all the deletes in the batch.
	''' </summary>
	Public Sub Excluir(ByRef ControleDeSincronizacaoBO As List(Of ControleDeSincronizacaoBO), Optional IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()

			Using _transactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each _ControleDeSincronizacaoBO In ControleDeSincronizacaoBO
					_ControleDeSincronizacaoBO.DefinirBDados(BDados)
					_ControleDeSincronizacaoBO._excluir()
				Next
				_transactionScope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Single-record delete wrapped in its own RequiresNew scope, following the same open and close
	''' order as the batch form.
	''' </summary>
	Public Sub Excluir(ByRef ControleDeSincronizacaoBO As ControleDeSincronizacaoBO, Optional IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If _acessoPermitido("Excluir") = False Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			BDados.FecharConexao()

			Using _transactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ControleDeSincronizacaoBO.DefinirBDados(BDados)
				ControleDeSincronizacaoBO._excluir()
				_transactionScope.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
#End Region

	''' <summary>
	''' Builds a new SQL Server DAL each time it is called. The query methods declare a local with
	''' the same name, so inside them that name refers to the factory-made interface instead.
	''' </summary>
	Private Function _ControleDeSincronizacaoDAL() As ControleDeSincronizacaoDALSqlServer
		Dim ControleDeSincronizacaoDAL As New ControleDeSincronizacaoDALSqlServer
		_ControleDeSincronizacaoDAL = ControleDeSincronizacaoDAL
		Return _ControleDeSincronizacaoDAL
	End Function

	''' <summary>
	''' The user is loaded before the method name is checked, so a failure in Contexto._obterUsuario
	''' surfaces before any permission result. This requires BDados to be open, which every caller
	''' ensures.
	''' </summary>
	Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
		Dim retorno As Boolean = False
		Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

		' Each listed method name returns True. Any other string, including a misspelling such as
		' "Imprimir" where "Impremir" is expected, throws instead of returning False, so the
		' callers' False branches are only reached if this mapping changes.
		Select Case dsMetodo
		Case "Consultar"
			retorno = True
		Case "Incluir"
			retorno = True
		Case "Alterar"
			retorno = True
		Case "Excluir"
			retorno = True
		Case "Impremir"
			retorno = True
		Case Else
			Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
		End Select
		Return retorno
	End Function

#Region "Método Utilizado para a sincronização"
	''' <summary>
	''' Método Utilizado para a sincronização para verificar se o arquivo(s) já fora(m) baixado(s) completo(s) 
	''' </summary>
	''' <param name="NoUltimaAtualizacao">NoUltimaAtualizacao do Controle De sincronização que o aplicativo encia para o webservic</param>
	''' <returns>Retorna a quantidadde de tabelaqs que retornaram os dados</returns>
	Public Function VerificaQtTabelasAtualizadasNoControleDeSincronizacao(ByVal NoUltimaAtualizacao As Integer) As Integer
		' Unlike the other public methods, this one makes no call to _acessoPermitido. It only
		' opens the connection, asks the DAL for the count, and closes the connection.
		Dim _ControleDeSincronizacaoDAL As IControleDeSincronizacaoDAL = FabricaDeDados.FabricarControleDeSincronizacaoDAL
		Dim qt As Integer
		Try
			BDados.AbrirConexao()
			' The number passed in goes straight to the DAL, which counts the tables updated for
			' it. A failure leaves qt unassigned and is rethrown after the connection is closed.
			qt = _ControleDeSincronizacaoDAL._verificaQtTabelasAtualizadasNoControleDeSincronizacao(BDados, NoUltimaAtualizacao)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
		Return qt
	End Function
#End Region

#End Region

End Class
