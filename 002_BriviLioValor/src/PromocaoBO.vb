' Business object for one promotion record, keyed by the user-person code and the promotion code,
' that holds the record's fields and records whether a setter actually changed a value. Loading,
' inserting, updating and deleting go through an IPromocaoDAL obtained from FabricaDeDados, and
' every call receives the shared BancoDeDados handle. _salvar chooses insert or update from
' NoEdicaoObjeto, or, when that is neither INCLUSAO nor ALTERACAO, from whether the DAL reports
' that the keys exist. Both paths run _validar first. Updates also reload a clone from the
' database and skip the write when the compared fields match.
Imports BriviLio.Valor.Comum.Enumerador

Public Class PromocaoBO

#Region " Variaveis "

	Private _cdBrinde As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdProduto As Integer
	Private _cdPromocao As Integer
	Private _dsTextoCupomPromocao As String
	Private _icImprimirUmaUnidadePorRelatorio As Boolean
	Private _icPagarMultiplosBrindes As Boolean
	Private _icSincronizado As Boolean
	Private _noTipoPromocao As Integer
	Private _qtBrinde As Decimal
	Private _qtDiasLimiteResgate As Decimal
	Private _qtMinima As Decimal
	Private _qtProduto As Decimal
	Private _vlConversaoEmReais As Decimal
	Private _vlTotal As Decimal
	Private _nmProduto As String
	Private _nmBrinde As String
	Private _txCashBack As Decimal
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag. It is False at construction, set True by the change-tracking setters, and
	''' cleared again at the end of _consultar.
	''' </summary>
	Private _icFoiAtualizado As Boolean
	Private _idConexaoCarregada As Integer

#End Region

#Region " Construtor "

	''' <summary>
	''' Friend, so only code in this assembly can create instances; the handle is kept and reused by
	''' every DAL call and by clones.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_icFoiAtualizado = False
		_BDados = BDados
	End Sub

#End Region

#Region " Getters e Setters "

	''' <summary>
	''' The tracking setters all follow this pattern. They assign and flag only on a real change:
	''' with CdBrinde at 5, setting 5 leaves FoiAtualizado unchanged, and setting 7 makes it True.
	''' </summary>
	Public Property CdBrinde() As Integer
		Get
			Return _cdBrinde
		End Get
		Set(value As Integer)
			If _cdBrinde <> value Then
				_cdBrinde = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPessoaUsuaria() As Integer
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

	Public Property CdProduto() As Integer
		Get
			Return _cdProduto
		End Get
		Set(value As Integer)
			If _cdProduto <> value Then
				_cdProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPromocao() As Integer
		Get
			Return _cdPromocao
		End Get
		Set(value As Integer)
			If _cdPromocao <> value Then
				_cdPromocao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsTextoCupomPromocao() As String
		Get
			Return _dsTextoCupomPromocao
		End Get
		Set(value As String)
			' VB's string <> treats Nothing and String.Empty as equal, so switching between them
			' neither assigns nor flags.
			If _dsTextoCupomPromocao <> value Then
				_dsTextoCupomPromocao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcImprimirUmaUnidadePorRelatorio() As Boolean
		Get
			Return _icImprimirUmaUnidadePorRelatorio
		End Get
		Set(value As Boolean)
			If _icImprimirUmaUnidadePorRelatorio <> value Then
				_icImprimirUmaUnidadePorRelatorio = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcPagarMultiplosBrindes() As Boolean
		Get
			Return _icPagarMultiplosBrindes
		End Get
		Set(value As Boolean)
			If _icPagarMultiplosBrindes <> value Then
				_icPagarMultiplosBrindes = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcSincronizado() As Boolean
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

	Public Property NoTipoPromocao() As Integer
		Get
			Return _noTipoPromocao
		End Get
		Set(value As Integer)
			If _noTipoPromocao <> value Then
				_noTipoPromocao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtBrinde() As Decimal
		Get
			Return _qtBrinde
		End Get
		Set(value As Decimal)
			If _qtBrinde <> value Then
				_qtBrinde = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtDiasLimiteResgate() As Decimal
		Get
			Return _qtDiasLimiteResgate
		End Get
		Set(value As Decimal)
			If _qtDiasLimiteResgate <> value Then
				_qtDiasLimiteResgate = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtMinima() As Decimal
		Get
			Return _qtMinima
		End Get
		Set(value As Decimal)
			If _qtMinima <> value Then
				_qtMinima = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtProduto() As Decimal
		Get
			Return _qtProduto
		End Get
		Set(value As Decimal)
			If _qtProduto <> value Then
				_qtProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlConversaoEmReais() As Decimal
		Get
			Return _vlConversaoEmReais
		End Get
		Set(value As Decimal)
			If _vlConversaoEmReais <> value Then
				_vlConversaoEmReais = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlTotal() As Decimal
		Get
			Return _vlTotal
		End Get
		Set(value As Decimal)
			If _vlTotal <> value Then
				_vlTotal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmProduto() As String
		Get
			Return _nmProduto
		End Get
		Set(value As String)
			If _nmProduto <> value Then
				_nmProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property NmBrinde() As String
		Get
			Return _nmBrinde
		End Get
		Set(value As String)
			If _nmBrinde <> value Then
				_nmBrinde = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Assigns unconditionally and never touches the dirty flag; the NoCheckSum, NoEdicaoObjeto and
	''' IcSincronizando setters do the same.
	''' </summary>
	Public Property TxCashBack() As Decimal
		Get
			Return _txCashBack
		End Get
		Set(value As Decimal)
			_txCashBack = value
		End Set
	End Property


	''' <summary>
	''' Value read by _consultar; on ALTERACAO, _validar compares it with the checksum currently
	''' stored for the same keys.
	''' </summary>
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' While True, _validar returns before any check, so saves skip the checksum and required-key
	''' rules.
	''' </summary>
	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

#End Region

#Region " Metodos Públicos "

	''' <summary>
	''' Writes the backing fields directly instead of using the setters, so the dirty flag, edit
	''' mode, synchronizing flag and database handle keep their current values.
	''' </summary>
	Public Sub Limpar()
		_cdBrinde = 0
		_cdPessoaUsuaria = 0
		_cdProduto = 0
		_cdPromocao = 0
		_dsTextoCupomPromocao = String.Empty
		_icImprimirUmaUnidadePorRelatorio = False
		_icPagarMultiplosBrindes = False
		_icSincronizado = False
		_noTipoPromocao = 0
		_qtBrinde = 0
		_qtDiasLimiteResgate = 0
		_qtMinima = 0
		_qtProduto = 0
		_vlConversaoEmReais = 0
		_vlTotal = 0
		_nmProduto = String.Empty
		_nmBrinde = String.Empty
		_txCashBack = 0
		_noCheckSum = 0
	End Sub

	''' <summary>
	''' True only if a tracking setter changed a value since construction or the last _consultar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

#End Region

#Region " Metodos Internos "

	''' <summary>
	''' Reloads this object from the database by CdPessoaUsuaria and CdPromocao; both must be
	''' non-zero or it throws before any DAL call.
	''' </summary>
	Friend Sub _consultar()
		' Monta VO
		If (CdPessoaUsuaria = 0 OrElse CdPromocao = 0) Then
			Throw New Exception("Erro na consulta da Promocao, não foi informado o código para pesquisa")
		End If
		Dim dalPromocao As IPromocaoDAL = FabricaDeDados.FabricarPromocaoDAL()
		Dim reader As System.Data.Common.DbDataReader = Nothing
		Try
			reader = dalPromocao._consultar(BDados, CdPessoaUsuaria, 0, CdPromocao, "", -1, -1)
			' Only the first row is read. If no row comes back, every property keeps its value,
			' but the dirty flag is still cleared below.
			If (reader.Read()) Then
				' Each column is checked for DBNull, which maps to 0, False or String.Empty; other
				' values are converted with CType.
				If reader("Cd_Brinde") IsNot DBNull.Value Then
					Me.CdBrinde = CType(reader("Cd_Brinde"), Integer)
				Else
					Me.CdBrinde = 0
				End If
				If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer)
				Else
					Me.CdPessoaUsuaria = 0
				End If
				If reader("Cd_Produto") IsNot DBNull.Value Then
					Me.CdProduto = CType(reader("Cd_Produto"), Integer)
				Else
					Me.CdProduto = 0
				End If
				If reader("Cd_Promocao") IsNot DBNull.Value Then
					Me.CdPromocao = CType(reader("Cd_Promocao"), Integer)
				Else
					Me.CdPromocao = 0
				End If
				If reader("Ds_TextoCupomPromocao") IsNot DBNull.Value Then
					Me.DsTextoCupomPromocao = CType(reader("Ds_TextoCupomPromocao"), String)
				Else
					Me.DsTextoCupomPromocao = String.Empty
				End If
				If reader("Ic_ImprimirUmaUnidadePorRelatorio") IsNot DBNull.Value Then
					Me.IcImprimirUmaUnidadePorRelatorio = CType(reader("Ic_ImprimirUmaUnidadePorRelatorio"), Boolean)
				Else
					Me.IcImprimirUmaUnidadePorRelatorio = False
				End If
				If reader("Ic_PagarMultiplosBrindes") IsNot DBNull.Value Then
					Me.IcPagarMultiplosBrindes = CType(reader("Ic_PagarMultiplosBrindes"), Boolean)
				Else
					Me.IcPagarMultiplosBrindes = False
				End If
				If reader("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean)
				Else
					Me.IcSincronizado = False
				End If
				If reader("No_TipoPromocao") IsNot DBNull.Value Then
					Me.NoTipoPromocao = CType(reader("No_TipoPromocao"), Integer)
				Else
					Me.NoTipoPromocao = 0
				End If
				If reader("Qt_Brinde") IsNot DBNull.Value Then
					Me.QtBrinde = CType(reader("Qt_Brinde"), Decimal)
				Else
					Me.QtBrinde = 0D
				End If
				If reader("Qt_DiasLimiteResgate") IsNot DBNull.Value Then
					Me.QtDiasLimiteResgate = CType(reader("Qt_DiasLimiteResgate"), Decimal)
				Else
					Me.QtDiasLimiteResgate = 0D
				End If
				If reader("Qt_Minima") IsNot DBNull.Value Then
					Me.QtMinima = CType(reader("Qt_Minima"), Decimal)
				Else
					Me.QtMinima = 0D
				End If
				If reader("Qt_Produto") IsNot DBNull.Value Then
					Me.QtProduto = CType(reader("Qt_Produto"), Decimal)
				Else
					Me.QtProduto = 0D
				End If
				If reader("Vl_ConversaoEmReais") IsNot DBNull.Value Then
					Me.VlConversaoEmReais = CType(reader("Vl_ConversaoEmReais"), Decimal)
				Else
					Me.VlConversaoEmReais = 0D
				End If
				If reader("Vl_Total") IsNot DBNull.Value Then
					Me.VlTotal = CType(reader("Vl_Total"), Decimal)
				Else
					Me.VlTotal = 0D
				End If
				If reader("Nm_Produto") IsNot DBNull.Value Then
					Me.NmProduto = CType(reader("Nm_Produto"), String)
				Else
					Me.NmProduto = String.Empty
				End If
				If reader("Nm_Brinde") IsNot DBNull.Value Then
					Me.NmBrinde = CType(reader("Nm_Brinde"), String)
				Else
					Me.NmBrinde = String.Empty
				End If
				If reader("Tx_CashBack") IsNot DBNull.Value Then
					Me.TxCashBack = CType(reader("Tx_CashBack"), Decimal)
				Else
					Me.TxCashBack = 0D
				End If
				If reader("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = CType(reader("No_CheckSum"), Integer)
				Else
					Me.NoCheckSum = 0
				End If

			End If

			' Needed because filling through the setters above sets the flag; after a load the
			' object counts as unchanged.
			_icFoiAtualizado = False

		Catch Ex As Exception
			Throw Ex
		Finally
			' The reader is closed on both success and failure, so a failed load does not leave it
			' open.
			If Not (reader Is Nothing) Then
				reader.Close()
			End If
		End Try
	End Sub

	''' <summary>
	''' An edit mode other than INCLUSAO or ALTERACAO falls back to an existence check on the two
	''' keys. In that case _validar's checksum comparison does not run, because it applies only to
	''' ALTERACAO.
	''' </summary>
	Friend Sub _salvar()
		Try
			If Me.NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
				_incluir()
			ElseIf Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
				_alterar()
			Else
				Dim dal As IPromocaoDAL = FabricaDeDados.FabricarPromocaoDAL
				If dal._existe(BDados, Me.CdPessoaUsuaria, Me.CdPromocao) Then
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
	''' Returns the promotion code after insertion, including one generated here.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim dal As IPromocaoDAL = FabricaDeDados.FabricarPromocaoDAL()

			' A zero code is replaced by a new identifier from the DAL before validation, so the
			' required-CdPromocao check then passes.
			If CdPromocao = 0 Then
				Me.CdPromocao = _consultarIdentificadorPromocao(dal)
			End If

			_validar()
			dal._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try
		Return Me.CdPromocao
	End Function

	''' <summary>
	''' No return type is declared, so it returns Object. The no-change path exits with Nothing; a
	''' written update returns CdPromocao.
	''' </summary>
	Friend Function _alterar()
		Try
			' Alterar
			_validar()
			Dim dalPromocao As IPromocaoDAL = FabricaDeDados.FabricarPromocaoDAL()
			' Compares against a fresh database copy, so the DAL update runs only when a compared
			' field differs.
			If _registroFoiAlterado() Then
				dalPromocao._alterar(BDados, Me)
			Else
				Exit Function
			End If

		Catch ex As Exception
			Throw ex
		End Try
		Return Me.CdPromocao
	End Function

	''' <summary>
	''' Deletes by the two keys alone; no validation or existence check runs first.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal As IPromocaoDAL = FabricaDeDados.FabricarPromocaoDAL()
			dal._excluir(BDados, Me.CdPessoaUsuaria, Me.CdPromocao)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

#End Region

#Region " Metodos Especiais "

	''' <summary>
	''' The clone carries this object's keys into _consultar, which overwrites its fields with the
	''' stored values. Example: local QtMinima 10 against stored 5 gives True. If no row exists, the
	''' clone keeps the copied values and the result is False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim objAntigo As PromocaoBO = _clonarObjeto()
		objAntigo._consultar()

		Return Not (_objetoEIgual(objAntigo))
	End Function

	''' <summary>
	''' Copies the compared fields only; NmProduto, NmBrinde, NoCheckSum, edit mode and
	''' synchronizing flag stay at their defaults. The clone shares this object's BancoDeDados.
	''' </summary>
	Friend Function _clonarObjeto() As PromocaoBO
		Dim objNovo As New PromocaoBO(BDados)
		With objNovo
			.CdBrinde = Me.CdBrinde
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdProduto = Me.CdProduto
			.CdPromocao = Me.CdPromocao
			.DsTextoCupomPromocao = Me.DsTextoCupomPromocao
			.IcImprimirUmaUnidadePorRelatorio = Me.IcImprimirUmaUnidadePorRelatorio
			.IcPagarMultiplosBrindes = Me.IcPagarMultiplosBrindes
			.IcSincronizado = Me.IcSincronizado
			.NoTipoPromocao = Me.NoTipoPromocao
			.QtBrinde = Me.QtBrinde
			.QtDiasLimiteResgate = Me.QtDiasLimiteResgate
			.QtMinima = Me.QtMinima
			.QtProduto = Me.QtProduto
			.VlConversaoEmReais = Me.VlConversaoEmReais
			.VlTotal = Me.VlTotal
			.TxCashBack = Me.TxCashBack
		End With
		Return objNovo
	End Function

	''' <summary>
	''' Checks the same fields that _clonarObjeto copies, returning at the first difference. Changes
	''' only to NmProduto, NmBrinde or NoCheckSum therefore count as equal and do not trigger an
	''' update.
	''' </summary>
	Friend Function _objetoEIgual(ByVal PromocaoBO As PromocaoBO) As Boolean
		With PromocaoBO
			If .CdBrinde <> CdBrinde Then
				Return False
			ElseIf .CdPessoaUsuaria <> CdPessoaUsuaria Then
				Return False
			ElseIf .CdProduto <> CdProduto Then
				Return False
			ElseIf .CdPromocao <> CdPromocao Then
				Return False
			ElseIf .DsTextoCupomPromocao <> DsTextoCupomPromocao Then
				Return False
			ElseIf .IcImprimirUmaUnidadePorRelatorio <> IcImprimirUmaUnidadePorRelatorio Then
				Return False
			ElseIf .IcPagarMultiplosBrindes <> IcPagarMultiplosBrindes Then
				Return False
			ElseIf .IcSincronizado <> IcSincronizado Then
				Return False
			ElseIf .NoTipoPromocao <> NoTipoPromocao Then
				Return False
			ElseIf .QtBrinde <> QtBrinde Then
				Return False
			ElseIf .QtDiasLimiteResgate <> QtDiasLimiteResgate Then
				Return False
			ElseIf .QtMinima <> QtMinima Then
				Return False
			ElseIf .QtProduto <> QtProduto Then
				Return False
			ElseIf .VlConversaoEmReais <> VlConversaoEmReais Then
				Return False
			ElseIf .VlTotal <> VlTotal Then
				Return False
			ElseIf .TxCashBack <> TxCashBack Then
				Return False
			End If
		End With
		Return True
	End Function

	''' <summary>
	''' Asks the DAL for the next promotion identifier; the number comes entirely from the data
	''' layer.
	''' </summary>
	Private Function _consultarIdentificadorPromocao(ByRef dal As IPromocaoDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	''' <summary>
	''' Gathers every rule failure into one list and throws a single ErroValidacaoException that
	''' carries all of them, rather than stopping at the first.
	''' </summary>
	Private Sub _validar()

		Dim dal As IPromocaoDAL = FabricaDeDados.FabricarPromocaoDAL()
		Dim exceptions As New List(Of ExceptionValidacaoVO)
		Dim existeExcecao As Boolean = False

		If _icSincronizando Then : Return : End If

		' Concurrency check: a stored checksum that differs from the one loaded into this object
		' means the record changed after it was read, so the update is refused.
		If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO) Then
			Dim noCheckSumRecuperado As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdPromocao)
			If noCheckSumRecuperado <> NoCheckSum Then
				exceptions.Add(New ExceptionValidacaoVO("CdPromocao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				existeExcecao = True
			End If
		End If

		' Zero keys are treated as missing, matching the zero defaults that _consultar and Limpar
		' use.
		If CdPessoaUsuaria = 0 Then
			exceptions.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			existeExcecao = True
		End If

		If CdPromocao = 0 Then
			exceptions.Add(New ExceptionValidacaoVO("CdPromocao", "Obrigatório"))
			existeExcecao = True
		End If

		If existeExcecao Then
			' The message embeds CdPromocao, which may be 0 here; no inner exception is passed.
			Throw New ErroValidacaoException(String.Format("Erro na validação da Promoção {0}", CdPromocao.ToString), Nothing, exceptions)
		End If

	End Sub

#End Region

End Class
