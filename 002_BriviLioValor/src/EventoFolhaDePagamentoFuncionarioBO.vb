''' <summary>
''' Business object for one payroll event entry of an employee, identified by the event, payroll,
''' employee and user codes, which it reads and writes through a DAL from FabricaDeDados. Data
''' property setters raise a dirty flag only on a real change, and _consultar loads a row and then
''' clears that flag. _salvar chooses insert or update from the edit mode, or from an existence
''' query when no mode is set; both paths run _validar first, and an update writes only when a fresh
''' reload of the row differs. The parent event object is cached per connection id, and _validar
''' reads the event type from it. Deletion also removes the linked expense item, and
''' _baixarContaAReceberNaExclusao reverts the receivable account and deletes its receipt.
''' </summary>
Public Class EventoFolhaDePagamentoFuncionarioBO

	Private _conexao As Data.Common.DbConnection
	Private _cdContaAReceber As Integer
	Private _cdContaGerencial As Integer
	Private _cdEventoFolhaDePagamento As Integer
	Private _cdFolhaDePagamento As Integer
	Private _cdFuncionario As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdSeqDespesa As Integer
	Private _icSincronizado As Boolean
	Private _noItemDespesa As Integer
	Private _noRecebimento As Integer
	Private _vlEvento As Decimal
	Private _nmPessoa As String
	Private _nmContaGerencial As String
	Private _nmEventoFolhaDePagamento As String
	Private _noTipoEventoFolhaDePagamento As String
	Private _vlSistema As Decimal
	''' <summary>
	''' Checksum read with the row; when the edit mode is alterando, _validar compares it with the
	''' stored value to reject edits made on a stale copy.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Edit mode: _salvar uses it to choose insert or update, and only alterando turns on the
	''' checksum check in _validar.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	''' <summary>
	''' When True, _validar returns at once and none of its checks run.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag: set by the data setters only when the new value differs, and cleared at the end
	''' of _consultar.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	''' <summary>
	''' Contexto.IdConexao at the time the cached parent event was created; a different current id
	''' makes _obterEventoFolhaDePagamento build a new object.
	''' </summary>
	Private _idConexaoCarregada As Integer

	''' <summary>
	''' Cached parent event, filled by _obterEventoFolhaDePagamento and set to Nothing when loading
	''' it fails.
	''' </summary>
	Friend _EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO


	''' <summary>
	''' Keeps the database handle that every DAL call and every child business object built here
	''' uses; DefinirBDados can replace it later.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Every data property uses the same pattern: compare, then assign and mark dirty. Setting
	''' CdContaAReceber from 5 to 5 leaves FoiAtualizado False, while 5 to 6 makes it True.
	''' </summary>
	Public Property CdContaAReceber As Integer
		Get
			Return _cdContaAReceber
		End Get
		Set(value As Integer)
			If _cdContaAReceber <> value Then
				_cdContaAReceber = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdContaGerencial As Integer
		Get
			Return _cdContaGerencial
		End Get
		Set(value As Integer)
			If _cdContaGerencial <> value Then
				_cdContaGerencial = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdEventoFolhaDePagamento As Integer
		Get
			Return _cdEventoFolhaDePagamento
		End Get
		Set(value As Integer)
			If _cdEventoFolhaDePagamento <> value Then
				_cdEventoFolhaDePagamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdFolhaDePagamento As Integer
		Get
			Return _cdFolhaDePagamento
		End Get
		Set(value As Integer)
			If _cdFolhaDePagamento <> value Then
				_cdFolhaDePagamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdFuncionario As Integer
		Get
			Return _cdFuncionario
		End Get
		Set(value As Integer)
			If _cdFuncionario <> value Then
				_cdFuncionario = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPessoaUsuaria As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(value As Integer)
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdSeqDespesa As Integer
		Get
			Return _cdSeqDespesa
		End Get
		Set(value As Integer)
			If _cdSeqDespesa <> value Then
				_cdSeqDespesa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcSincronizado As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(value As Boolean)
			If _icSincronizado <> value Then
				_icSincronizado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoItemDespesa As Integer
		Get
			Return _noItemDespesa
		End Get
		Set(value As Integer)
			If _noItemDespesa <> value Then
				_noItemDespesa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoRecebimento As Integer
		Get
			Return _noRecebimento
		End Get
		Set(value As Integer)
			If _noRecebimento <> value Then
				_noRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlEvento As Decimal
		Get
			Return _vlEvento
		End Get
		Set(value As Decimal)
			If _vlEvento <> value Then
				_vlEvento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmPessoa As String
		Get
			Return _nmPessoa
		End Get
		Set(value As String)
			' VB string comparison treats Nothing and an empty string as equal, so changing
			' NmPessoa from Nothing to "" does not mark the object dirty.
			If _nmPessoa <> value Then
				_nmPessoa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmContaGerencial As String
		Get
			Return _nmContaGerencial
		End Get
		Set(value As String)
			If _nmContaGerencial <> value Then
				_nmContaGerencial = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmEventoFolhaDePagamento As String
		Get
			Return _nmEventoFolhaDePagamento
		End Get
		Set(value As String)
			If _nmEventoFolhaDePagamento <> value Then
				_nmEventoFolhaDePagamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoEventoFolhaDePagamento As String
		Get
			Return _noTipoEventoFolhaDePagamento
		End Get
		Set(value As String)
			If _noTipoEventoFolhaDePagamento <> value Then
				_noTipoEventoFolhaDePagamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlSistema As Decimal
		Get
			Return _vlSistema
		End Get
		Set(value As Decimal)
			If _vlSistema <> value Then
				_vlSistema = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' The checksum, edit mode and sync setters do not touch the dirty flag, because they are
	''' control values and not row data.
	''' </summary>
	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	Public Property IcSincronizando As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			_icSincronizando = value
		End Set
	End Property


	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Resets only the row data fields; edit mode, sync flag, dirty flag, database handle and
	''' cached parent event keep their values.
	''' </summary>
	Public Sub Limpar()
		_cdContaAReceber = 0
		_cdContaGerencial = 0
		_cdEventoFolhaDePagamento = 0
		_cdFolhaDePagamento = 0
		_cdFuncionario = 0
		_cdPessoaUsuaria = 0
		_cdSeqDespesa = 0
		_icSincronizado = False
		_noItemDespesa = 0
		_noRecebimento = 0
		_vlEvento = 0.00
		_nmPessoa = String.Empty
		_nmContaGerencial = String.Empty
		_nmEventoFolhaDePagamento = String.Empty
		_noTipoEventoFolhaDePagamento = String.Empty
		_vlSistema = 0.00
		_noCheckSum = 0
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' The three row codes must all be nonzero and the user code nonzero. For example, event 3,
	''' payroll 0, employee 7 and user 1 throws before any query runs.
	''' </summary>
	Friend Sub _consultar()
		If Not (CdEventoFolhaDePagamento <> 0 AndAlso
				CdFolhaDePagamento <> 0 AndAlso
				CdFuncionario <> 0) OrElse CdPessoaUsuaria = 0 Then
			Throw New Exception("Erro na consulta da EventoFolhaDePagamentoFuncionario, não foi informado o código para pesquisa")
		End If

		Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL
		Dim reader As Data.Common.DbDataReader = Nothing
		Try
			' Only the four key codes are passed as filters; the zeros fill the DAL's other filter
			' slots.
			reader = dal._consultar(BDados, 0, 0, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria, 0, 0, 0)
			' When no row comes back, the properties keep their current values and no error is
			' raised.
			If reader.Read Then

				' DBNull maps to 0, False or an empty string. Assigning through the properties
				' sets the dirty flag, which is cleared once loading ends.
				If reader.Item("Cd_ContaAReceber") IsNot DBNull.Value Then CdContaAReceber = reader.Item("Cd_ContaAReceber") Else CdContaAReceber = 0
				If reader.Item("Cd_ContaGerencial") IsNot DBNull.Value Then CdContaGerencial = reader.Item("Cd_ContaGerencial") Else CdContaGerencial = 0
				If reader.Item("Cd_EventoFolhaDePagamento") IsNot DBNull.Value Then CdEventoFolhaDePagamento = reader.Item("Cd_EventoFolhaDePagamento") Else CdEventoFolhaDePagamento = 0
				If reader.Item("Cd_FolhaDePagamento") IsNot DBNull.Value Then CdFolhaDePagamento = reader.Item("Cd_FolhaDePagamento") Else CdFolhaDePagamento = 0
				If reader.Item("Cd_Funcionario") IsNot DBNull.Value Then CdFuncionario = reader.Item("Cd_Funcionario") Else CdFuncionario = 0
				If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria") Else CdPessoaUsuaria = 0
				If reader.Item("Cd_SeqDespesa") IsNot DBNull.Value Then CdSeqDespesa = reader.Item("Cd_SeqDespesa") Else CdSeqDespesa = 0
				If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then IcSincronizado = reader.Item("Ic_Sincronizado") Else IcSincronizado = False
				If reader.Item("No_ItemDespesa") IsNot DBNull.Value Then NoItemDespesa = reader.Item("No_ItemDespesa") Else NoItemDespesa = 0
				If reader.Item("No_Recebimento") IsNot DBNull.Value Then NoRecebimento = reader.Item("No_Recebimento") Else NoRecebimento = 0
				If reader.Item("Vl_Evento") IsNot DBNull.Value Then VlEvento = reader.Item("Vl_Evento") Else VlEvento = 0.00
				If reader.Item("Nm_Pessoa") IsNot DBNull.Value Then NmPessoa = reader.Item("Nm_Pessoa") Else NmPessoa = String.Empty
				If reader.Item("Nm_ContaGerencial") IsNot DBNull.Value Then NmContaGerencial = reader.Item("Nm_ContaGerencial") Else NmContaGerencial = String.Empty
				If reader.Item("Nm_EventoFolhaDePagamento") IsNot DBNull.Value Then NmEventoFolhaDePagamento = reader.Item("Nm_EventoFolhaDePagamento") Else NmEventoFolhaDePagamento = String.Empty
				If reader.Item("No_TipoEventoFolhaDePagamento") IsNot DBNull.Value Then NoTipoEventoFolhaDePagamento = reader.Item("No_TipoEventoFolhaDePagamento") Else NoTipoEventoFolhaDePagamento = String.Empty
				If reader.Item("Vl_Sistema") IsNot DBNull.Value Then VlSistema = reader.Item("Vl_Sistema") Else VlSistema = 0.00
				If reader.Item("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = reader.Item("No_CheckSum") Else NoCheckSum = 0

			End If
			' Clearing the flag here makes the object count as unchanged against what was just
			' read.
			_icFoiAtualizado = False

		Catch ex As Exception
			Throw ex

		Finally
			' The reader is closed on both success and failure, so the connection is not left with
			' an open reader.
			If reader IsNot Nothing Then
				reader.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar()
		Try
			If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.incluindo Then
				_incluir()
			ElseIf _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.alterando Then
				_alterar()

			Else
				Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL()
				' In this fallback path the edit mode is not alterando, so _validar skips the
				' checksum comparison whichever branch is taken.
				If dal._existe(BDados, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria) Then
					_alterar()
				Else
					_incluir()
				End If

			End If
		Catch ex As Exception
			Throw ex

		End Try
	End Sub

	''' <summary>
	''' Validation runs before the DAL insert, so an invalid entry never reaches the database.
	''' </summary>
	Friend Function _incluir() As Integer
		Try

			Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL
			_validar()
			dal._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex

		End Try
	End Function

	Friend Function _alterar()
		Try
			' Validation runs before the change check, so an unchanged but invalid entry still
			' throws.
			_validar()


			Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL
			' Reloads the stored row and writes only when at least one of the compared fields
			' differs, which avoids issuing an update that changes nothing.
			If _registroFoiAlterado() Then
				dal._alterar(BDados, Me)

			End If


		Catch ex As Exception
			Throw ex

		End Try
	End Function

	''' <summary>
	''' The entry is deleted first. The linked expense item is removed only when CdSeqDespesa is
	''' positive, using this object's user, sequence and item numbers.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL
			dal._excluir(BDados, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
			If CdSeqDespesa > 0 Then
				_excluirItemDespesa(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)
			End If


		Catch ex As Exception
			Throw ex

		End Try
	End Sub

	''' <summary>
	''' Copies this object's keys into a new instance and reloads it from the database. If no row
	''' matches, the copy keeps this object's values, the comparison returns equal, and the caller
	''' skips the write.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim EventoFolhaDePagamentoFuncionarioBOAux = _clonarObjeto()
		EventoFolhaDePagamentoFuncionarioBOAux._consultar()

		Return Not _objetoEIgual(EventoFolhaDePagamentoFuncionarioBOAux)
	End Function

	''' <summary>
	''' Copies the twelve compared fields and shares the database handle. Names, type, checksum and
	''' edit mode are not copied.
	''' </summary>
	Friend Function _clonarObjeto() As EventoFolhaDePagamentoFuncionarioBO
		Dim obj = New EventoFolhaDePagamentoFuncionarioBO(BDados)
		With obj
			.CdContaAReceber = CdContaAReceber
			.CdContaGerencial = CdContaGerencial
			.CdEventoFolhaDePagamento = CdEventoFolhaDePagamento
			.CdFolhaDePagamento = CdFolhaDePagamento
			.CdFuncionario = CdFuncionario
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdSeqDespesa = CdSeqDespesa
			.IcSincronizado = IcSincronizado
			.NoItemDespesa = NoItemDespesa
			.NoRecebimento = NoRecebimento
			.VlEvento = VlEvento
			.VlSistema = VlSistema

		End With
		Return obj
	End Function

	''' <summary>
	''' Compares the same twelve fields that _clonarObjeto copies and returns False at the first
	''' difference; names, type and checksum are ignored.
	''' </summary>
	Friend Function _objetoEIgual(EventoFolhaDePagamentoFuncionarioBO As EventoFolhaDePagamentoFuncionarioBO) As Boolean
		With EventoFolhaDePagamentoFuncionarioBO
			If .CdContaAReceber <> CdContaAReceber Then Return False
			If .CdContaGerencial <> CdContaGerencial Then Return False
			If .CdEventoFolhaDePagamento <> CdEventoFolhaDePagamento Then Return False
			If .CdFolhaDePagamento <> CdFolhaDePagamento Then Return False
			If .CdFuncionario <> CdFuncionario Then Return False
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
			If .CdSeqDespesa <> CdSeqDespesa Then Return False
			If .IcSincronizado <> IcSincronizado Then Return False
			If .NoItemDespesa <> NoItemDespesa Then Return False
			If .NoRecebimento <> NoRecebimento Then Return False
			If .VlEvento <> VlEvento Then Return False
			If .VlSistema <> VlSistema Then Return False

		End With
		Return True
	End Function

	Private Function _consultarIdentificadorEventoFolhaDePagamentoFuncionario(ByRef dal As IEventoFolhaDePagamentoFuncionarioDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	''' <summary>
	''' Opens the connection around the cached lookup and closes it in Finally, whether the lookup
	''' succeeds or throws.
	''' </summary>
	Public Function EventoFolhaDePagamento(Optional IcRefresh As Boolean = False) As EventoFolhaDePagamentoBO
		Try

			BDados.AbrirConexao()
			Return _obterEventoFolhaDePagamento(IcRefresh)

		Catch ex As Exception
			Throw ex

		Finally
			BDados.FecharConexao()

		End Try
	End Function

	''' <summary>
	''' Uses the codes passed as arguments, not this object's fields, and wraps the deletion in its
	''' own open and close of the connection.
	''' </summary>
	Public Sub ExcluirEItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer)
		Try
			BDados.AbrirConexao()

			_excluirItemDespesa(CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

		Catch ex As Exception
			Throw ex

		Finally
			BDados.FecharConexao()

		End Try

	End Sub

	''' <summary>
	''' Recreates the cache when it is empty or when the current connection id differs from the one
	''' it was built under.
	''' </summary>
	Friend Function _obterEventoFolhaDePagamento(Optional IcRefresh As Boolean = False) As EventoFolhaDePagamentoBO
		If _EventoFolhaDePagamentoBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_EventoFolhaDePagamentoBO = New EventoFolhaDePagamentoBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If

		' The message lists each missing key. With both codes zero it ends in "CdPessoaUsuaria
		' ;CdEventoFolhaDePagamento"; with only the event missing it ends in "
		' CdEventoFolhaDePagamento".
		If (CdPessoaUsuaria = 0) OrElse (CdEventoFolhaDePagamento = 0) Then
			Dim nmChaves = String.Empty
			If (CdPessoaUsuaria = 0) Then nmChaves = "CdPessoaUsuaria"
			If (CdEventoFolhaDePagamento = 0) Then
				If nmChaves = String.Empty Then
					nmChaves = " CdEventoFolhaDePagamento"
				Else
					nmChaves &= " ;CdEventoFolhaDePagamento"
				End If
			End If
			Throw New Exception(" 'No EventoFolhaDePagamentoFuncionario' quando foi pesquisar eventoFolhaDePagamentoBO não foi informado o código " & nmChaves)
		End If
		If Not IcRefresh Then
			' Reuse the cached event only when its user and event codes match this entry, unless IcRefresh
			' forces a reload.
			If _EventoFolhaDePagamentoBO.CdPessoaUsuaria = _cdPessoaUsuaria AndAlso _cdEventoFolhaDePagamento = _EventoFolhaDePagamentoBO.CdEventoFolhaDePagamento Then
				Return _EventoFolhaDePagamentoBO
			End If
		End If
		' Points the cached object at this entry's event and user, then loads it from the
		' database.
		Try
			With _EventoFolhaDePagamentoBO
				.CdEventoFolhaDePagamento = _cdEventoFolhaDePagamento
				.CdPessoaUsuaria = _cdPessoaUsuaria
				._consultar()

			End With

		Catch ex As Exception
			' Drops the partly loaded object so the next call builds a fresh one instead of
			' reusing it.
			_EventoFolhaDePagamentoBO = Nothing
			Throw ex

		End Try
		Return _EventoFolhaDePagamentoBO

	End Function

	''' <summary>
	''' Loads the expense item by user, sequence and item number before deleting it, so the delete
	''' acts on the stored record.
	''' </summary>
	Private Sub _excluirItemDespesa(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer, NoItemDespesa As Integer)
		Dim ItemDespesaBO As New ItemDespesaBO(BDados)
		With ItemDespesaBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdSeqDespesa = CdSeqDespesa
			.NoItemDespesa = NoItemDespesa
			._consultar()
			._excluir()

		End With
	End Sub

	''' <summary>
	''' Collects every failure in one list and throws a single ErroValidacaoException at the end, so
	''' the caller sees all errors at once.
	''' </summary>
	Private Sub _validar()
		Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL
		Dim ListaDeExcecoesValidacao = New List(Of ExceptionValidacaoVO)
		Dim TeveErros As Boolean = False

		If IcSincronizando Then Return
		' Assigning Nothing to an Integer gives 0.
		Dim noCheckSumAtual As Integer = Nothing
		If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.alterando Then
			noCheckSumAtual = dal._obterNoCheckSum(BDados, CdEventoFolhaDePagamento, CdFolhaDePagamento, CdFuncionario, CdPessoaUsuaria)
			If noCheckSumAtual <> NoCheckSum Then
				ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdEventoFolhaDePagamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				TeveErros = True
			End If
		End If

		' For Integer fields, "= Nothing" tests for zero.
		If CdPessoaUsuaria = Nothing Then
			ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			TeveErros = True
		End If

		If CdEventoFolhaDePagamento = Nothing Then
			ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdEventoFolhaDePagamento", "Obrigatório"))
			TeveErros = True
		Else
			' The local variable hides the property of the same name, so the type checked here is
			' the parent event's type, fetched through the cache.
			Dim NoTipoEventoFolhaDePagamento As Integer = _obterEventoFolhaDePagamento().NoTipoEventoFolhaDePagamento
			' Reversal events need a strictly negative value: -50 passes, while 0 and 10 are both
			' rejected.
			If NoTipoEventoFolhaDePagamento = Comum.Enumerador.TipoEventoFolhaDePagamento.EstornoDeDespesa Then
				If VlEvento >= 0.00 Then
					ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("VlEvento", "Não é permitido lançar valores positivo para esse tipo Evento Folha de Pagamento Funcionario "))
					TeveErros = True
				End If
			Else
				' Any other type only rejects zero, so negative values are accepted.
				If VlEvento = Nothing Then
					ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("VlEvento", "Obrigatório VlEvento"))
					TeveErros = True
				End If
			End If

			' Account-receipt events need a receivable account; all other types need a management
			' account instead.
			If NoTipoEventoFolhaDePagamento = Comum.Enumerador.TipoEventoFolhaDePagamento.RecebimentoDeConta Then
				If CdContaAReceber = Nothing Then
					ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdContaAReceber", "Obrigatório CdContaAReceber"))
					TeveErros = True
				End If
			Else
				If CdContaGerencial = Nothing Then
					If CdContaGerencial = Nothing Then
						ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdContaGerencial", "Obrigatório CdContaGerencial"))
						TeveErros = True
					End If
				End If
			End If

			' Asks the DAL whether the expense linked to this user, payroll and employee may still
			' be changed. A non-empty message is reported against CdFolhaDePagamento, and this
			' check runs only when the event code is set.
			Dim ErroValidacao As String = dal._validarAlteracaoExclusaoDaDespesa(BDados, CdPessoaUsuaria, CdFolhaDePagamento, CdFuncionario)
			If ErroValidacao <> String.Empty Then
				ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdFolhaDePagamento", ErroValidacao))
				TeveErros = True
			End If
		End If

		' The payroll and employee checks run whatever the result of the event-code branch.
		If CdFolhaDePagamento = Nothing Then
			ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdFolhaDePagamento", "Obrigatório CdFolhaDePagamento"))
			TeveErros = True
		End If

		If CdFuncionario = Nothing Then
			ListaDeExcecoesValidacao.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório CdFuncionario"))
			TeveErros = True
		End If

		If TeveErros Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdEventoFolhaDePagamento.ToString), Nothing, ListaDeExcecoesValidacao)
		End If
	End Sub

	''' <summary>
	''' Acts only on account-receipt entries. It reverts the receivable first, then deletes the
	''' receipt, so the receipt count is taken while the receipt still exists.
	''' </summary>
	Friend Sub _baixarContaAReceberNaExclusao(IcSincronizando As Boolean)
		If NoTipoEventoFolhaDePagamento = Comum.Enumerador.TipoEventoFolhaDePagamento.RecebimentoDeConta Then
			_alterarContaAReceber(CdPessoaUsuaria, CdContaAReceber)
			_excluirRecebimento(CdPessoaUsuaria, NoRecebimento)
		End If
	End Sub

	''' <summary>
	''' With more than one receipt, the account becomes partially paid. Otherwise it returns to
	''' pending with its balance reset to the debit; for example, a debit of 200 gives a balance of
	''' 200.
	''' </summary>
	Private Sub _alterarContaAReceber(CdPessoaUsuaria As Integer, CdContaAReceber As Integer)
		Dim dal = FabricaDeDados.FabricarEventoFolhaDePagamentoFuncionarioDAL
		Dim oContaAReceber As New ContaAReceberBO(BDados)
		Dim qtPagamentos As Integer = dal._obterQtRecebimento(BDados, CdPessoaUsuaria, CdContaAReceber)
		With oContaAReceber
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdContaAReceber = CdContaAReceber
			._consultar()
			If qtPagamentos > 1 Then
				.NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.PagoParcialmente
			Else
				.NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.Pendente
				.VlSaldo = .VlDebito
			End If
			' In both cases the payments total is zeroed and the change is marked as made by the
			' system before the account is saved.
			.VlPagamentos = 0
			.IcLancamentoFeitoPeloSistema = True
			._alterar()

		End With
	End Sub

	''' <summary>
	''' A receipt number of zero or less, such as one read from DBNull, skips the load and the
	''' delete.
	''' </summary>
	Private Sub _excluirRecebimento(CdPessoaUsuaria As Integer, NoRecebimento As Integer)
		Dim recebimentoBO As New RecebimentoBO(BDados)
		With recebimentoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.NoRecebimento = NoRecebimento
			If .NoRecebimento > 0 Then
				._consultar()
				._excluir()
			End If

		End With
	End Sub

End Class
