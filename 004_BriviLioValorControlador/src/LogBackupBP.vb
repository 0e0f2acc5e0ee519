' Business rules for backup log records. Each public method opens the shared BancoDeDados
' connection, checks the operation name through _acessoPermitido, hands the query or command to an
' ILogBackupDAL from FabricaDeDados, and closes the connection in a Finally block. Read methods
' turn each DbDataReader row into a LogBackupBO bound to BDados, mapping DBNull to String.Empty or
' the type's default value. Save and delete methods close the connection after the permission
' check and reopen it inside a new TransactionScope, so the writes in one call commit together
' only when Complete is reached. The Friend _consultar and _obter neither open nor close the
' connection, so their caller must already hold it open and keeps ownership of it.
Option Strict On
Imports System.Data.Common
Imports System.Transactions

'''<summary>
''' Esta classe e responsavel pela validacao das regras de negocio de LogBackup; as gravações e exclusões são transacionais.
''' </summary>
Public Class LogBackupBP

	'''<summary>
	''' Variavel que possibilita interação com o banco.
	'''</summary>
	Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio("")

	'''<summary>
	''' Variável sobre o usuário logado.
	''' </summary>
	Private _usuarioVO as Comum.UsuarioVO

	'''<summary>
	''' Construtor da classe que recebe o usuário logado
	''' </summary>
	Public Sub New(UsuarioVO As Comum.UsuarioVO)
		' The user is kept for _acessoPermitido, which loads the UsuarioBO and its GrupoUsuarioBO
		' from it on every check, so it must identify a user that Contexto can load.
		_usuarioVO = UsuarioVO
	End Sub

	'''<summary>
	''' Propriedade que disponibiliza a conexao com o banco de dados.
	'''</summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			' The same BancoDeDados instance is shared by every method of this object and handed
			' to each LogBackupBO it creates or saves, so opening or closing it anywhere affects
			' all of them.
			Return _BDados
		End Get
	End Property

	'''<summary>
	''' Propriedade que disponibiliza o UsuarioVO do usuario da atual sessão. 
	'''</summary>
	Public ReadOnly Property usuarioVO() as Comum.UsuarioVO 
		Get
			Return _usuarioVO
		End Get
	End Property


	Public Event AndamentoLogBackup(DsAndamento As String)

	'''<summary>
	''' Consulta um LogBackup de uma informação passada de parametro
	''' </summary>
	Public Function Consultar(Optional ByVal IdLogBackup As Integer = 0, Optional DsHashMD5 As String = "", Optional IcFoiConferidoBackupNuvem As Integer = -1, Optional IdBackup As Integer = 0, Optional NmApelido As String = "", Optional IdCliente As Integer = 0) As List(Of LogBackupBO)

		' A fresh DAL is built for each call, but the query runs on the shared BDados connection
		' opened below.
		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()
		Dim oDataReader As DbDataReader = Nothing
		Dim oListaDeLogBackupBO As New List(Of LogBackupBO)

		Try
			' The connection must be open before the permission check, because _acessoPermitido
			' reads the user and the group through BDados.
			BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If


			' Every filter is forwarded as given, including its default (0, empty string, or -1
			' for IcFoiConferidoBackupNuvem); the DAL decides which of these values restrict the
			' query.
			oDataReader = oLogBackupDAL._consultar(BDados, IdLogBackup, DsHashMD5, IcFoiConferidoBackupNuvem, IdBackup, NmApelido, IdCliente)
			' Each row becomes its own LogBackupBO, and a query with no matching rows yields an
			' empty list, not Nothing.
			Do While oDataReader.Read()
				Dim oLogBackupBO As New LogBackupBO(BDados)
				With oLogBackupBO

					' Each column is tested for DBNull before conversion because CType on
					' DBNull.Value throws; strings fall back to String.Empty and value types to
					' their default, e.g. a null HrBackupCliente becomes DateTime.MinValue and a
					' null IdBackup becomes 0.
					If Not (oDataReader.Item("DsHashMD5") Is DBNull.Value) Then .DsHashMD5 = CType(oDataReader.Item("DsHashMD5"), String) Else .DsHashMD5 = String.Empty
					If Not (oDataReader.Item("HrBackupCliente") Is DBNull.Value) Then .HrBackupCliente = CType(oDataReader.Item("HrBackupCliente"), DateTime) Else .HrBackupCliente = CType(Nothing, DateTime)
					If Not (oDataReader.Item("HrBackupNuvem") Is DBNull.Value) Then .HrBackupNuvem = CType(oDataReader.Item("HrBackupNuvem"), DateTime) Else .HrBackupNuvem = CType(Nothing, DateTime)
					' A null flag becomes False, so it reads the same as a stored False.
					If Not (oDataReader.Item("IcFoiConferidoBackupNuvem") Is DBNull.Value) Then .IcFoiConferidoBackupNuvem = CType(oDataReader.Item("IcFoiConferidoBackupNuvem"), Boolean) Else .IcFoiConferidoBackupNuvem = CType(Nothing, Boolean)
					If Not (oDataReader.Item("IdBackup") Is DBNull.Value) Then .IdBackup = CType(oDataReader.Item("IdBackup"), Integer) Else .IdBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("IdLogBackup") Is DBNull.Value) Then .IdLogBackup = CType(oDataReader.Item("IdLogBackup"), Integer) Else .IdLogBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("NoSequenciaBackup") Is DBNull.Value) Then .NoSequenciaBackup = CType(oDataReader.Item("NoSequenciaBackup"), Integer) Else .NoSequenciaBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("DsCaminhoBackupNuvem") Is DBNull.Value) Then .DsCaminhoBackupNuvem = CType(oDataReader.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
					If Not (oDataReader.Item("NmBD") Is DBNull.Value) Then .NmBD = CType(oDataReader.Item("NmBD"), String) Else .NmBD = String.Empty
					' IdCliente is read as a String even though the filter argument is an Integer;
					' CType converts a numeric column value, e.g. 12 becomes "12".
					If Not (oDataReader.Item("IdCliente") Is DBNull.Value) Then .IdCliente = CType(oDataReader.Item("IdCliente"), String) Else .IdCliente = String.Empty
					If Not (oDataReader.Item("NmApelido") Is DBNull.Value) Then .NmApelido = CType(oDataReader.Item("NmApelido"), String) Else .NmApelido = String.Empty
					If Not (oDataReader.Item("NoPortaHospedado") Is DBNull.Value) Then .NoPortaHospedado = CType(oDataReader.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
					' The result-set column is No_CheckSum while the property is NoCheckSum;
					' renaming either side breaks this mapping at run time, not at compile time.
					If Not (oDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(oDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)

				End With
				oListaDeLogBackupBO.Add(oLogBackupBO)
			Loop
		Catch ex As Exception
			' Any error, including a failed permission check, reaches the caller only after the
			' Finally block has run.
			Throw ex
		Finally
			' Runs on success and on failure: the connection is closed first, then the reader if
			' one was obtained.
			BDados.FecharConexao()
			If (oDataReader IsNot Nothing) Then oDataReader.Close()
		End Try

		Return oListaDeLogBackupBO
	End Function


	'''<summary>
	''' Carrega um LogBackup de uma informação passada de parametro
	''' </summary>
	Public Function Obter(ByRef IdLogBackup As Integer) As LogBackupBO

		' Comparing an Integer with Nothing compares it with 0, so an IdLogBackup of 0 is rejected
		' before any connection is opened.
		If (IdLogBackup = Nothing) Then Throw New Exception("Erro na consulta da LogBackup, não foi informado o código para pesquisa")

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()
		Dim oDataReader As DbDataReader = Nothing
		Dim oLogBackupBO As LogBackupBO = Nothing

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If


			oDataReader = oLogBackupDAL._obter(BDados, IdLogBackup)
			' Only the first row is read; when no row matches, the method returns Nothing rather
			' than throwing, so callers must test the result.
			If oDataReader.Read() Then
				oLogBackupBO = New LogBackupBO(BDados)
				With oLogBackupBO
					If Not (oDataReader.Item("DsHashMD5") Is DBNull.Value) Then .DsHashMD5 = CType(oDataReader.Item("DsHashMD5"), String) Else .DsHashMD5 = String.Empty
					If Not (oDataReader.Item("HrBackupCliente") Is DBNull.Value) Then .HrBackupCliente = CType(oDataReader.Item("HrBackupCliente"), DateTime) Else .HrBackupCliente = CType(Nothing, DateTime)
					If Not (oDataReader.Item("HrBackupNuvem") Is DBNull.Value) Then .HrBackupNuvem = CType(oDataReader.Item("HrBackupNuvem"), DateTime) Else .HrBackupNuvem = CType(Nothing, DateTime)
					If Not (oDataReader.Item("IcFoiConferidoBackupNuvem") Is DBNull.Value) Then .IcFoiConferidoBackupNuvem = CType(oDataReader.Item("IcFoiConferidoBackupNuvem"), Boolean) Else .IcFoiConferidoBackupNuvem = CType(Nothing, Boolean)
					If Not (oDataReader.Item("IdBackup") Is DBNull.Value) Then .IdBackup = CType(oDataReader.Item("IdBackup"), Integer) Else .IdBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("IdLogBackup") Is DBNull.Value) Then .IdLogBackup = CType(oDataReader.Item("IdLogBackup"), Integer) Else .IdLogBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("NoSequenciaBackup") Is DBNull.Value) Then .NoSequenciaBackup = CType(oDataReader.Item("NoSequenciaBackup"), Integer) Else .NoSequenciaBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("DsCaminhoBackupNuvem") Is DBNull.Value) Then .DsCaminhoBackupNuvem = CType(oDataReader.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
					If Not (oDataReader.Item("NmBD") Is DBNull.Value) Then .NmBD = CType(oDataReader.Item("NmBD"), String) Else .NmBD = String.Empty
					If Not (oDataReader.Item("IdCliente") Is DBNull.Value) Then .IdCliente = CType(oDataReader.Item("IdCliente"), String) Else .IdCliente = String.Empty
					If Not (oDataReader.Item("NmApelido") Is DBNull.Value) Then .NmApelido = CType(oDataReader.Item("NmApelido"), String) Else .NmApelido = String.Empty
					If Not (oDataReader.Item("NoPortaHospedado") Is DBNull.Value) Then .NoPortaHospedado = CType(oDataReader.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
					If Not (oDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(oDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If (oDataReader IsNot Nothing) Then oDataReader.Close()
		End Try

		Return oLogBackupBO
	End Function

	''' <summary>
	''' Same mapping as Consultar, but without opening or closing BDados: the caller must already
	''' have the connection open, and it remains open afterwards for the caller to keep using.
	''' </summary>
	Friend Function _consultar(Optional ByVal IdLogBackup As Integer = 0, Optional DsHashMD5 As String = "", Optional IcFoiConferidoBackupNuvem As Integer = -1, Optional IdBackup As Integer = 0, Optional NmApelido As String = "", Optional IdCliente As Integer = 0) As List(Of LogBackupBO)

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()
		Dim oDataReader As DbDataReader = Nothing
		Dim oListaDeLogBackupBO As New List(Of LogBackupBO)

		Try

			' The permission check still runs and reads through BDados, which is another reason
			' the connection must already be open here.
			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If


			oDataReader = oLogBackupDAL._consultar(BDados, IdLogBackup, DsHashMD5, IcFoiConferidoBackupNuvem, IdBackup, NmApelido, IdCliente)
			Do While oDataReader.Read()
				Dim oLogBackupBO As New LogBackupBO(BDados)
				With oLogBackupBO

					If Not (oDataReader.Item("DsHashMD5") Is DBNull.Value) Then .DsHashMD5 = CType(oDataReader.Item("DsHashMD5"), String) Else .DsHashMD5 = String.Empty
					If Not (oDataReader.Item("HrBackupCliente") Is DBNull.Value) Then .HrBackupCliente = CType(oDataReader.Item("HrBackupCliente"), DateTime) Else .HrBackupCliente = CType(Nothing, DateTime)
					If Not (oDataReader.Item("HrBackupNuvem") Is DBNull.Value) Then .HrBackupNuvem = CType(oDataReader.Item("HrBackupNuvem"), DateTime) Else .HrBackupNuvem = CType(Nothing, DateTime)
					If Not (oDataReader.Item("IcFoiConferidoBackupNuvem") Is DBNull.Value) Then .IcFoiConferidoBackupNuvem = CType(oDataReader.Item("IcFoiConferidoBackupNuvem"), Boolean) Else .IcFoiConferidoBackupNuvem = CType(Nothing, Boolean)
					If Not (oDataReader.Item("IdBackup") Is DBNull.Value) Then .IdBackup = CType(oDataReader.Item("IdBackup"), Integer) Else .IdBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("IdLogBackup") Is DBNull.Value) Then .IdLogBackup = CType(oDataReader.Item("IdLogBackup"), Integer) Else .IdLogBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("NoSequenciaBackup") Is DBNull.Value) Then .NoSequenciaBackup = CType(oDataReader.Item("NoSequenciaBackup"), Integer) Else .NoSequenciaBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("DsCaminhoBackupNuvem") Is DBNull.Value) Then .DsCaminhoBackupNuvem = CType(oDataReader.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
					If Not (oDataReader.Item("NmBD") Is DBNull.Value) Then .NmBD = CType(oDataReader.Item("NmBD"), String) Else .NmBD = String.Empty
					If Not (oDataReader.Item("IdCliente") Is DBNull.Value) Then .IdCliente = CType(oDataReader.Item("IdCliente"), String) Else .IdCliente = String.Empty
					If Not (oDataReader.Item("NmApelido") Is DBNull.Value) Then .NmApelido = CType(oDataReader.Item("NmApelido"), String) Else .NmApelido = String.Empty
					If Not (oDataReader.Item("NoPortaHospedado") Is DBNull.Value) Then .NoPortaHospedado = CType(oDataReader.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
					If Not (oDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(oDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)

				End With
				oListaDeLogBackupBO.Add(oLogBackupBO)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed; the connection belongs to the caller.
			If (oDataReader IsNot Nothing) Then oDataReader.Close()
		End Try

		Return oListaDeLogBackupBO
	End Function

	''' <summary>
	''' Connection-neutral version of Obter: it also rejects 0 and returns Nothing when no row
	''' matches, but leaves BDados open or closed as the caller had it.
	''' </summary>
	Friend Function _obter(ByRef IdLogBackup As Integer) As LogBackupBO

		If (IdLogBackup = Nothing) Then Throw New Exception("Erro na consulta da LogBackup, não foi informado o código para pesquisa")

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()
		Dim oDataReader As DbDataReader = Nothing
		Dim oLogBackupBO As LogBackupBO = Nothing

		Try

			If Not _acessoPermitido("Consultar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			End If


			oDataReader = oLogBackupDAL._obter(BDados, IdLogBackup)
			If oDataReader.Read() Then
				oLogBackupBO = New LogBackupBO(BDados)
				With oLogBackupBO
					If Not (oDataReader.Item("DsHashMD5") Is DBNull.Value) Then .DsHashMD5 = CType(oDataReader.Item("DsHashMD5"), String) Else .DsHashMD5 = String.Empty
					If Not (oDataReader.Item("HrBackupCliente") Is DBNull.Value) Then .HrBackupCliente = CType(oDataReader.Item("HrBackupCliente"), DateTime) Else .HrBackupCliente = CType(Nothing, DateTime)
					If Not (oDataReader.Item("HrBackupNuvem") Is DBNull.Value) Then .HrBackupNuvem = CType(oDataReader.Item("HrBackupNuvem"), DateTime) Else .HrBackupNuvem = CType(Nothing, DateTime)
					If Not (oDataReader.Item("IcFoiConferidoBackupNuvem") Is DBNull.Value) Then .IcFoiConferidoBackupNuvem = CType(oDataReader.Item("IcFoiConferidoBackupNuvem"), Boolean) Else .IcFoiConferidoBackupNuvem = CType(Nothing, Boolean)
					If Not (oDataReader.Item("IdBackup") Is DBNull.Value) Then .IdBackup = CType(oDataReader.Item("IdBackup"), Integer) Else .IdBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("IdLogBackup") Is DBNull.Value) Then .IdLogBackup = CType(oDataReader.Item("IdLogBackup"), Integer) Else .IdLogBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("NoSequenciaBackup") Is DBNull.Value) Then .NoSequenciaBackup = CType(oDataReader.Item("NoSequenciaBackup"), Integer) Else .NoSequenciaBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("DsCaminhoBackupNuvem") Is DBNull.Value) Then .DsCaminhoBackupNuvem = CType(oDataReader.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
					If Not (oDataReader.Item("NmBD") Is DBNull.Value) Then .NmBD = CType(oDataReader.Item("NmBD"), String) Else .NmBD = String.Empty
					If Not (oDataReader.Item("IdCliente") Is DBNull.Value) Then .IdCliente = CType(oDataReader.Item("IdCliente"), String) Else .IdCliente = String.Empty
					If Not (oDataReader.Item("NmApelido") Is DBNull.Value) Then .NmApelido = CType(oDataReader.Item("NmApelido"), String) Else .NmApelido = String.Empty
					If Not (oDataReader.Item("NoPortaHospedado") Is DBNull.Value) Then .NoPortaHospedado = CType(oDataReader.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
					If Not (oDataReader.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(oDataReader.Item("No_CheckSum"), Integer) Else .NoCheckSum = CType(Nothing, Integer)
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If (oDataReader IsNot Nothing) Then oDataReader.Close()
		End Try

		Return oLogBackupBO
	End Function

	'''<summary>
	''' Salva todas as informações de LogBackup e relacionadas
	''' </summary>
	Public Sub Salvar(ByRef LogBackupBO As List(Of LogBackupBO))

		Try
			' The connection is opened only so that the permission check can read the user and
			' group.
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' The connection is closed before the scope is created and reopened inside it, so that
			' it is opened while the transaction is ambient, which is when ADO.NET connections
			' enlist; if it were left open from the check, the writes could run outside the
			' transaction.
			Me.BDados.FecharConexao()
			Dim oTransacao As TransactionScope
			' RequiresNew starts a fresh transaction even when the caller is already inside one,
			' so these writes commit or roll back independently of any outer scope.
			Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				' Only objects whose FoiAtualizado is True are written, and each is rebound to
				' this BDados first so that its _salvar runs on the enlisted connection.
				For Each oLogBackupBO As LogBackupBO in LogBackupBO
					If oLogBackupBO.FoiAtualizado Then
						oLogBackupBO.DefinirBDados(BDados)
						oLogBackupBO._salvar()
					End If
				Next

				oTransacao = Transacao
				' Complete is reached only when every _salvar succeeded; if any one throws,
				' disposing the scope without Complete rolls back every write of this call. With
				' three updated objects and a failure on the third, none of the three is kept.
				oTransacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			' Closes the connection after the scope has been disposed, whether the transaction
			' committed or rolled back.
			Me.BDados.FecharConexao()
		End Try

	End Sub

	'''<summary>
	''' Salva todas as informações do Objeto de LogBackup e relacionadas de um unico Objeto
	''' </summary>
	Public Sub Salvar(ByRef LogBackupBO As LogBackupBO)

		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			' Closed and reopened inside the scope for the same enlistment reason as in the list
			' overload.
			Me.BDados.FecharConexao()
			Dim oTransacao As TransactionScope
			Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()
				' The object is saved without looking at FoiAtualizado, unlike the list overload.
				LogBackupBO.DefinirBDados(BDados)
				LogBackupBO._salvar()
				oTransacao = Transacao
				oTransacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			Me.BDados.FecharConexao()
		End Try

	End Sub

	'''<summary>
	''' Cria um novo objeto de LogBackup
	''' </summary>
	Public Function Novo() As LogBackupBO
		' Requires the Alterar permission rather than Incluir; the connection is open only for the
		' check and the construction.
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			' The returned object holds BDados, which the Finally block closes before the caller
			' receives it, so any later database work through it depends on the connection being
			' opened again.
			Return New LogBackupBO(BDados)

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Function


	'''<summary>
	''' Inclui um objeto de LogBackup
	''' </summary>
	Public Function Incluir(ByRef LogBackup As LogBackupBO) As Integer

		' No TransactionScope is used here; the insert runs directly on the open connection and is
		' not grouped with any other write.
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Incluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			End If
			LogBackup.DefinirBDados(BDados)
			' Assigning to the function name sets the return value to the Integer from _incluir,
			' which is returned after Finally has closed the connection.
			Incluir = LogBackup._incluir

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Function


	'''<summary>
	''' Altera um objeto de LogBackup
	''' </summary>
	Public Sub Alterar(ByRef LogBackup As LogBackupBO)

		' Like Incluir, the change runs outside any TransactionScope on the connection opened
		' here.
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			End If
			LogBackup.DefinirBDados(BDados)
			LogBackup._alterar

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub
	'''<summary>
	''' Exclui uma lista de objetos de LogBackup
	''' </summary>
	Public Sub Excluir(ByRef LogBackupBO As List(Of LogBackupBO), Optional  ByVal IcSincronizando As Boolean = False)

		' Unlike the list overload of Salvar, every object in the list is deleted, with no
		' FoiAtualizado filter.
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If
			' Closed and reopened inside the new scope so the connection enlists in the
			' transaction before any delete runs.
			Me.BDados.FecharConexao()
			Dim oTransacao As TransactionScope
			Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()

				For Each oLogBackupBO As LogBackupBO in LogBackupBO
					oLogBackupBO.DefinirBDados(BDados)
					oLogBackupBO._excluir()
				Next
				oTransacao = Transacao
				' Reached only when every _excluir succeeded; a failure on any object rolls back
				' the deletions already made for the others in this list.
				oTransacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub
	'''<summary>
	''' Exclui um objeto de LogBackup
	''' </summary>
	Public Sub Excluir(ByRef LogBackupBO As LogBackupBO, Optional  ByVal IcSincronizando As Boolean = False)

		' The single-object delete follows the same steps as the list overload: permission check,
		' close, reopen inside a RequiresNew scope, delete, then Complete.
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			Me.BDados.FecharConexao()
			Dim oTransacao As TransactionScope
			Using Transacao = New TransactionScope(TransactionScopeOption.RequiresNew)

				BDados.AbrirConexao()
				LogBackupBO.DefinirBDados(BDados)
				LogBackupBO._excluir()

				oTransacao = Transacao
				oTransacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

	''' <summary>
	''' Both lookups go through BDados, so the connection must already be open, and any failure
	''' loading the user or group propagates out of the calling method.
	''' </summary>
	Private Function _acessoPermitido(dsMetodo As String) As Boolean
		Dim acessoPermitido As Boolean = False

		Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
		Dim oRoleBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, oUsuarioBO.IdGrupoUsuario)

		' Each of the five operation names used by this class maps to True; an unknown name, such
		' as a misspelling, throws ErroGenericoException instead of returning False.
		Select Case dsMetodo
			Case "Consultar"
				acessoPermitido = True
			Case "Incluir"
				acessoPermitido = True
			Case "Alterar"
				acessoPermitido = True
			Case "Excluir"
				acessoPermitido = True
			Case "Imprimir"
				acessoPermitido = True
			Case Else
				Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
		End Select

		Return acessoPermitido

	End Function

	''' <summary>
	''' Runs a separate DAL query that takes no filters, and no permission check is made before it.
	''' </summary>
	Public Function ConsultarLogBackup() As List(Of LogBackupBO)

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()
		Dim oDataReader As DbDataReader = Nothing
		Dim oListaDeLogBackupBO As New List(Of LogBackupBO)

		Try
			BDados.AbrirConexao()

			oDataReader = oLogBackupDAL._consultarLogBackup(BDados)
			Do While oDataReader.Read()
				Dim oLogBackupBO As New LogBackupBO(BDados)
				With oLogBackupBO
					' Maps fewer columns than Consultar: No_CheckSum is not read, so NoCheckSum
					' keeps its default on every returned object.
					If Not (oDataReader.Item("IdLogBackup") Is DBNull.Value) Then .IdLogBackup = CType(oDataReader.Item("IdLogBackup"), Integer) Else .IdLogBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("DsHashMD5") Is DBNull.Value) Then .DsHashMD5 = CType(oDataReader.Item("DsHashMD5"), String) Else .DsHashMD5 = String.Empty
					If Not (oDataReader.Item("HrBackupCliente") Is DBNull.Value) Then .HrBackupCliente = CType(oDataReader.Item("HrBackupCliente"), DateTime) Else .HrBackupCliente = CType(Nothing, DateTime)
					If Not (oDataReader.Item("HrBackupNuvem") Is DBNull.Value) Then .HrBackupNuvem = CType(oDataReader.Item("HrBackupNuvem"), DateTime) Else .HrBackupNuvem = CType(Nothing, DateTime)
					If Not (oDataReader.Item("IcFoiConferidoBackupNuvem") Is DBNull.Value) Then .IcFoiConferidoBackupNuvem = CType(oDataReader.Item("IcFoiConferidoBackupNuvem"), Boolean) Else .IcFoiConferidoBackupNuvem = CType(Nothing, Boolean)
					If Not (oDataReader.Item("IdBackup") Is DBNull.Value) Then .IdBackup = CType(oDataReader.Item("IdBackup"), Integer) Else .IdBackup = CType(Nothing, Integer)
					If Not (oDataReader.Item("NoSequenciaBackup") Is DBNull.Value) Then .NoSequenciaBackup = CType(oDataReader.Item("NoSequenciaBackup"), Integer) Else .NoSequenciaBackup = CType(Nothing, Integer)
					' A null NoPortaHospedado becomes "0", the text of the Integer 0, rather than
					' String.Empty as in Consultar and Obter.
					If Not (oDataReader.Item("NoPortaHospedado") Is DBNull.Value) Then .NoPortaHospedado = CType(oDataReader.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = CType(0, String)
					If Not (oDataReader.Item("DsCaminhoBackupNuvem") Is DBNull.Value) Then .DsCaminhoBackupNuvem = CType(oDataReader.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
					If Not (oDataReader.Item("NmBD") Is DBNull.Value) Then .NmBD = CType(oDataReader.Item("NmBD"), String) Else .NmBD = String.Empty
					If Not (oDataReader.Item("IdCliente") Is DBNull.Value) Then .IdCliente = CType(oDataReader.Item("IdCliente"), String) Else .IdCliente = String.Empty
					If Not (oDataReader.Item("NmApelido") Is DBNull.Value) Then .NmApelido = CType(oDataReader.Item("NmApelido"), String) Else .NmApelido = String.Empty

				End With
				oListaDeLogBackupBO.Add(oLogBackupBO)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If (oDataReader IsNot Nothing) Then oDataReader.Close()
		End Try

		Return oListaDeLogBackupBO
	End Function

	Public Sub AtualizarLogBackupNoBancoBrivilio(ByVal IdLogBackup As Integer, ByVal IdBackup As Integer, ByVal NoSequenciaBackup As Integer, ByVal HrBackupNuvem As Date, ByVal HrBackupCliente As Date, ByVal DsHashMD5 As String, ByVal IcFoiConferidoBackupNuvem As Boolean)

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()

		Try

			' The update runs directly on the open connection, without a permission check or
			' TransactionScope; errors are rethrown to the caller.
			BDados.AbrirConexao()


			' Every value is passed straight to the DAL, so a HrBackupNuvem of Date.MinValue or an
			' empty DsHashMD5 is written as given.
			oLogBackupDAL._atualizarLogBackupNoBancoBrivilio(BDados, IdLogBackup, IdBackup, NoSequenciaBackup, HrBackupNuvem, HrBackupCliente, DsHashMD5, IcFoiConferidoBackupNuvem)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	Public Function ConsultarClienteLogBackup() As List(Of LogBackupBO)

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()
		Dim oDataReader As DbDataReader = Nothing
		Dim oListaDeLogBackupBO As New List(Of LogBackupBO)

		Try
			BDados.AbrirConexao()

			' Another dedicated DAL query without filters or permission check.
			oDataReader = oLogBackupDAL._consultarClienteLogBackup(BDados)
			Do While oDataReader.Read()
				Dim oLogBackupBO As New LogBackupBO(BDados)
				With oLogBackupBO
					' Only three columns are mapped; every other property of each returned object
					' keeps its default value.
					If Not (oDataReader.Item("HrBackupCliente") Is DBNull.Value) Then .HrBackupCliente = CType(oDataReader.Item("HrBackupCliente"), DateTime) Else .HrBackupCliente = CType(Nothing, DateTime)
					If Not (oDataReader.Item("IdCliente") Is DBNull.Value) Then .IdCliente = CType(oDataReader.Item("IdCliente"), String) Else .IdCliente = String.Empty
					If Not (oDataReader.Item("DsCaminhoBackupNuvem") Is DBNull.Value) Then .DsCaminhoBackupNuvem = CType(oDataReader.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty

				End With
				oListaDeLogBackupBO.Add(oLogBackupBO)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If (oDataReader IsNot Nothing) Then oDataReader.Close()
		End Try

		Return oListaDeLogBackupBO
	End Function

	Public Sub ExcluirLogBackupAntigos(ByVal IdBackup As Integer)

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()

		Try
			BDados.AbrirConexao()

			' Also runs without a permission check on the connection opened just above.
			oLogBackupDAL._excluirLogBackupAntigos(BDados, IdBackup)
		Catch ex As Exception
			' Errors are written to the text log under "Backup" and not rethrown, so the caller
			' cannot tell from this call whether the deletion happened.
			BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Backup", ex.Message, ex)
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

	''' <summary>
	''' Same open, delegate and close pattern as ExcluirLogBackupAntigos; which rows each one
	''' removes for the given IdBackup is decided by its DAL method.
	''' </summary>
	Public Sub ExcluirLogBackup(ByVal IdBackup As Integer)

		Dim oLogBackupDAL As ILogBackupDAL = FabricaDeDados.FabricarLogBackupDAL()

		Try
			BDados.AbrirConexao()

			oLogBackupDAL._excluirLogBackup(BDados, IdBackup)
		Catch ex As Exception
			' As in ExcluirLogBackupAntigos, a failure is only logged, and the Finally block still
			' closes the connection.
			BriviLio.Valor.Comum.LogErrosEmTxt.Escrever("Backup", ex.Message, ex)
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

End Class
