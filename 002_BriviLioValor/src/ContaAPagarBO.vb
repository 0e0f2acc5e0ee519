''' <summary>
''' Holds one accounts-payable record in memory, loads it from the database, saves it as an insert
''' or an update, and deletes it together with its linked expense and incoming-invoice records.
''' Every database call goes through a DAL from FabricaDeDados and the BancoDeDados handle the
''' object was built with, and child objects receive the same handle. Property setters raise a dirty
''' flag that _consultar clears after loading. _salvar chooses _incluir or _alterar from
''' NoEdicaoObjeto or, when neither mode is set, from whether the row exists; both paths run
''' _validar, and _alterar writes only when a fresh reload differs from the values in memory. Apart
''' from the four public wrappers, which open and close the connection around their call, the
''' methods here open no connection themselves.
''' </summary>
Public Class ContaAPagarBO

	'Variaveis de memoria refrente aos campos do banco de dados
	Private _cdBancoContaAPagar As Integer
	Private _cdFPag As Byte
	Private _cdPessoa As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdTipoContaAPagar As Integer
	Private _dtLancamento As Date
	Private _dtVencimento As Date
	Private _icLancamentoFeitoPeloSistema As Boolean
	Private _icSincronizado As Boolean
	Private _idDocumentoFornecedor As String
	Private _noCodigoBarras As String
	''' <summary>
	''' Together with _cdPessoaUsuaria this number is the record key passed to _consultar, _existe,
	''' _excluir and the checksum lookup; zero in either counts as "not informed".
	''' </summary>
	Private _noContasAPagar As Integer
	Private _noSeqDespesa As Integer
	Private _noSituacao As Byte
	Private _qtDiasProtesto As Byte
	Private _vlAcrescimo As Decimal
	Private _vlDebito As Decimal
	Private _vlDescontos As Decimal
	Private _vlMoraDiaria As Decimal
	Private _vlMoraMulta As Decimal
	Private _vlPagamentos As Decimal
	Private _vlSaldoDebito As Decimal

	''' <summary>
	''' Descriptive fields that are copied by neither _clonarObjeto nor _objetoEIgual, so a change
	''' made only here never makes _alterar write. _consultar fills the first four of them; it does
	''' not load NmPessoa, CdBanco or NmBanco.
	''' </summary>
	Private _nmFornecedor As String
	Private _dsContaAPagar As String
	Private _dsSituacao As String
	Private _dsFPag As String
	Private _nmPessoa As String
	Private _cdBanco As Integer
	Private _nmBanco As String

	'Variaveis de uso generico 
	Private _icValidar As Boolean
	''' <summary>
	''' Checksum loaded by _consultar. In Alterar mode _validar compares it with the database's
	''' current value to reject edits made on a stale copy.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Edit mode read by _salvar to choose the insert or update path, and by _validar to decide
	''' whether the checksum check runs.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	''' <summary>
	''' When True, _validar returns at once, so neither the checksum check nor the required-field
	''' checks run.
	''' </summary>
	Private _icSincronizando As Boolean

	''' <summary>
	''' Shared connection handle given to every DAL call and to every child object this class
	''' builds.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag. Declared as Nothing, so it starts as False; the value-property setters set it,
	''' and only _consultar clears it.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing
	Private _idConexaoCarregada As Integer

	''' <summary>
	''' Friend, so only code in the same assembly can build one. All fields start at their type
	''' defaults.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	'Definição de propriedades
	Public Property CdBancoContaAPagar() As Integer
		Get
			Return _cdBancoContaAPagar
		End Get
		Set(value As Integer)
			' Each setter of this kind stores the value and raises the dirty flag only when the
			' value actually differs, so assigning the same value again leaves FoiAtualizado
			' unchanged.
			If _cdBancoContaAPagar <> value Then
				_cdBancoContaAPagar = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdFPag() As Byte
		Get
			Return _cdFPag
		End Get
		Set(value As Byte)
			If _cdFPag <> value Then
				_cdFPag = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPessoa() As Integer
		Get
			Return _cdPessoa
		End Get
		Set(value As Integer)
			If _cdPessoa <> value Then
				_cdPessoa = value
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

	Public Property CdTipoContaAPagar() As Integer
		Get
			Return _cdTipoContaAPagar
		End Get
		Set(value As Integer)
			If _cdTipoContaAPagar <> value Then
				_cdTipoContaAPagar = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtLancamento() As Date
		Get
			Return _dtLancamento
		End Get
		Set(value As Date)
			If _dtLancamento <> value Then
				_dtLancamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtVencimento() As Date
		Get
			Return _dtVencimento
		End Get
		Set(value As Date)
			If _dtVencimento <> value Then
				_dtVencimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcLancamentoFeitoPeloSistema() As Boolean
		Get
			Return _icLancamentoFeitoPeloSistema
		End Get
		Set(value As Boolean)
			If _icLancamentoFeitoPeloSistema <> value Then
				_icLancamentoFeitoPeloSistema = value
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

	Public Property IdDocumentoFornecedor() As String
		Get
			Return _idDocumentoFornecedor
		End Get
		Set(value As String)
			' VB string comparison treats Nothing and "" as equal, so replacing Nothing with
			' String.Empty (or the reverse) neither stores the new value nor marks the object
			' dirty.
			If _idDocumentoFornecedor <> value Then
				_idDocumentoFornecedor = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCodigoBarras() As String
		Get
			Return _noCodigoBarras
		End Get
		Set(value As String)
			If _noCodigoBarras <> value Then
				_noCodigoBarras = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoContasAPagar() As Integer
		Get
			Return _noContasAPagar
		End Get
		Set(value As Integer)
			If _noContasAPagar <> value Then
				_noContasAPagar = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSeqDespesa() As Integer
		Get
			Return _noSeqDespesa
		End Get
		Set(value As Integer)
			If _noSeqDespesa <> value Then
				_noSeqDespesa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSituacao() As Byte
		Get
			Return _noSituacao
		End Get
		Set(value As Byte)
			If _noSituacao <> value Then
				_noSituacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtDiasProtesto() As Byte
		Get
			Return _qtDiasProtesto
		End Get
		Set(value As Byte)
			If _qtDiasProtesto <> value Then
				_qtDiasProtesto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlAcrescimo() As Decimal
		Get
			Return _vlAcrescimo
		End Get
		Set(value As Decimal)
			If _vlAcrescimo <> value Then
				_vlAcrescimo = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlDebito() As Decimal
		Get
			Return _vlDebito
		End Get
		Set(value As Decimal)
			If _vlDebito <> value Then
				_vlDebito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlDescontos() As Decimal
		Get
			Return _vlDescontos
		End Get
		Set(value As Decimal)
			If _vlDescontos <> value Then
				_vlDescontos = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlMoraDiaria() As Decimal
		Get
			Return _vlMoraDiaria
		End Get
		Set(value As Decimal)
			If _vlMoraDiaria <> value Then
				_vlMoraDiaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlMoraMulta() As Decimal
		Get
			Return _vlMoraMulta
		End Get
		Set(value As Decimal)
			If _vlMoraMulta <> value Then
				_vlMoraMulta = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlPagamentos() As Decimal
		Get
			Return _vlPagamentos
		End Get
		Set(value As Decimal)
			If _vlPagamentos <> value Then
				_vlPagamentos = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlSaldoDebito() As Decimal
		Get
			Return _vlSaldoDebito
		End Get
		Set(value As Decimal)
			If _vlSaldoDebito <> value Then
				_vlSaldoDebito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property NmFornecedor() As String
		Get
			Return _nmFornecedor
		End Get
		Set(value As String)
			If _nmFornecedor <> value Then
				_nmFornecedor = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property DsContaAPagar() As String
		Get
			Return _dsContaAPagar
		End Get
		Set(value As String)
			If _dsContaAPagar <> value Then
				_dsContaAPagar = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property DsSituacao() As String
		Get
			Return _dsSituacao
		End Get
		Set(value As String)
			If _dsSituacao <> value Then
				_dsSituacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property DsFPag() As String
		Get
			Return _dsFPag
		End Get
		Set(value As String)
			If _dsFPag <> value Then
				_dsFPag = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property NmPessoa() As String
		Get
			Return _nmPessoa
		End Get
		Set(value As String)
			If _nmPessoa <> value Then
				_nmPessoa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property CdBanco() As Integer
		Get
			Return _cdBanco
		End Get
		Set(value As Integer)
			If _cdBanco <> value Then
				_cdBanco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property


	Public Property NmBanco() As String
		Get
			Return _nmBanco
		End Get
		Set(value As String)
			If _nmBanco <> value Then
				_nmBanco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	'Variaveis de Uso da aplicação
	Public Property IcValidar() As Boolean
		Get
			Return _icValidar
		End Get
		Set(value As Boolean)
			If _icValidar <> value Then
				_icValidar = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike the value properties, this setter does not raise the dirty flag, so loading a
	''' checksum does not count as an edit.
	''' </summary>
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property

	''' <summary>
	''' This setter does not mark the object dirty either; it only steers _salvar and _validar.
	''' </summary>
	Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property


	''' <summary>
	''' This setter does not mark the object dirty either; set it to True to bypass _validar
	''' entirely.
	''' </summary>
	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			_icSincronizando = value
		End Set
	End Property


	'Metodos de Uso da aplicação
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Writes the fields directly, so the dirty flag, NoEdicaoObjeto, IcSincronizando and the
	''' connection handle keep their values. Strings become String.Empty rather than Nothing, and
	''' the dates become Date.MinValue.
	''' </summary>
	Public Sub Limpar()
		_cdBancoContaAPagar = Nothing
		_cdFPag = Nothing
		_cdPessoa = Nothing
		_cdPessoaUsuaria = Nothing
		_cdTipoContaAPagar = Nothing
		_dtLancamento = Nothing
		_dtVencimento = Nothing
		_icLancamentoFeitoPeloSistema = Nothing
		_icSincronizado = Nothing
		_idDocumentoFornecedor = String.Empty
		_noCodigoBarras = String.Empty
		_noContasAPagar = Nothing
		_noSeqDespesa = Nothing
		_noSituacao = Nothing
		_qtDiasProtesto = Nothing
		_vlAcrescimo = Nothing
		_vlDebito = Nothing
		_vlDescontos = Nothing
		_vlMoraDiaria = Nothing
		_vlMoraMulta = Nothing
		_vlPagamentos = Nothing
		_vlSaldoDebito = Nothing

		_nmFornecedor = String.Empty
		_dsContaAPagar = String.Empty
		_dsSituacao = String.Empty
		_dsFPag = String.Empty
		_nmPessoa = String.Empty
		_cdBanco = Nothing
		_nmBanco = String.Empty

		_icValidar = Nothing
		_noCheckSum = Nothing

	End Sub

	''' <summary>
	''' Returns True once any value setter has changed a field since the last _consultar, or since
	''' construction when no load has happened.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Replaces the handle used by every later DAL call. The child-deletion helpers call this on
	''' the objects they build before loading them.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados

	End Sub

	Friend Sub _consultar()
		' For Integer, comparing with Nothing is the same as comparing with 0, so a key of zero is
		' rejected here before any query runs.
		If CdPessoaUsuaria = Nothing OrElse NoContasAPagar = Nothing Then
			Throw New Exception("Erro na consulta da ContaAPagar, não foi informado o código para pesquisa")
		End If

		Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL
		Dim dr As Data.Common.DbDataReader = Nothing

		Try
			' Only CdPessoaUsuaria and NoContasAPagar are supplied; every other DAL argument is
			' passed as Nothing or "".
			dr = dal._consultar(BDados, Nothing, Nothing, CdPessoaUsuaria, Nothing, Nothing, Nothing, Nothing, "", NoContasAPagar, Nothing, Nothing, "")
			' Only the first row is read. When no row matches, every field keeps its previous
			' value, yet the dirty flag is still cleared below.
			If dr.Read Then
				' Each column goes through its property setter. A DBNull becomes 0, False,
				' String.Empty or Date.MinValue, so later checks against Nothing treat it as
				' missing.
				If dr("Cd_BancoContaAPagar") IsNot DBNull.Value Then CdBancoContaAPagar = dr("Cd_BancoContaAPagar") Else CdBancoContaAPagar = 0
				If dr("Cd_Pessoa") IsNot DBNull.Value Then CdPessoa = dr("Cd_Pessoa") Else CdPessoa = 0
				If dr("Cd_FPag") IsNot DBNull.Value Then CdFPag = dr("Cd_FPag") Else CdFPag = 0
				If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = 0
				If dr("Cd_TipoContaAPagar") IsNot DBNull.Value Then CdTipoContaAPagar = dr("Cd_TipoContaAPagar") Else CdTipoContaAPagar = 0
				If dr("Dt_Lancamento") IsNot DBNull.Value Then DtLancamento = dr("Dt_Lancamento") Else DtLancamento = Nothing
				If dr("Dt_Vencimento") IsNot DBNull.Value Then DtVencimento = dr("Dt_Vencimento") Else DtVencimento = Nothing
				If dr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then IcLancamentoFeitoPeloSistema = dr("Ic_LancamentoFeitoPeloSistema") Else IcLancamentoFeitoPeloSistema = False
				If dr("Ic_Sincronizado") IsNot DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = False
				If dr("Id_DocumentoFornecedor") IsNot DBNull.Value Then IdDocumentoFornecedor = dr("Id_DocumentoFornecedor") Else IdDocumentoFornecedor = String.Empty
				If dr("No_CodigoBarras") IsNot DBNull.Value Then NoCodigoBarras = dr("No_CodigoBarras") Else NoCodigoBarras = String.Empty
				If dr("No_ContasAPagar") IsNot DBNull.Value Then NoContasAPagar = dr("No_ContasAPagar") Else NoContasAPagar = 0
				If dr("No_SeqDespesa") IsNot DBNull.Value Then NoSeqDespesa = dr("No_SeqDespesa") Else NoSeqDespesa = 0
				If dr("No_Situacao") IsNot DBNull.Value Then NoSituacao = dr("No_Situacao") Else NoSituacao = 0
				If dr("Qt_DiasProtesto") IsNot DBNull.Value Then QtDiasProtesto = dr("Qt_DiasProtesto") Else QtDiasProtesto = 0
				If dr("Vl_Acrescimo") IsNot DBNull.Value Then VlAcrescimo = dr("Vl_Acrescimo") Else VlAcrescimo = 0
				If dr("Vl_Debito") IsNot DBNull.Value Then VlDebito = dr("Vl_Debito") Else VlDebito = 0
				If dr("Vl_Descontos") IsNot DBNull.Value Then VlDescontos = dr("Vl_Descontos") Else VlDescontos = 0
				If dr("Vl_MoraDiaria") IsNot DBNull.Value Then VlMoraDiaria = dr("Vl_MoraDiaria") Else VlMoraDiaria = 0
				If dr("Vl_MoraMulta") IsNot DBNull.Value Then VlMoraMulta = dr("Vl_MoraMulta") Else VlMoraMulta = 0
				If dr("Vl_Pagamentos") IsNot DBNull.Value Then VlPagamentos = dr("Vl_Pagamentos") Else VlPagamentos = 0
				If dr("Vl_SaldoDebito") IsNot DBNull.Value Then VlSaldoDebito = dr("Vl_SaldoDebito") Else VlSaldoDebito = 0

				If dr("Nm_Fornecedor") IsNot DBNull.Value Then NmFornecedor = dr("Nm_Fornecedor") Else NmFornecedor = String.Empty
				If dr("Ds_ContaAPagar") IsNot DBNull.Value Then DsContaAPagar = dr("Ds_ContaAPagar") Else DsContaAPagar = String.Empty
				If dr("Ds_Situacao") IsNot DBNull.Value Then DsSituacao = dr("Ds_Situacao") Else DsSituacao = String.Empty
				If dr("Ds_FPag") IsNot DBNull.Value Then DsFPag = dr("Ds_FPag") Else DsFPag = String.Empty
				If dr("No_CheckSum") IsNot DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
			End If
			' Clears the dirty flag that the setter calls above have just raised, so a freshly
			' loaded record reports FoiAtualizado = False.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed even when reading throws, so it never stays open on the
			' connection.
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try

	End Sub

	Friend Sub _salvar()
		Try
			' With no explicit mode, the Else branch asks the database whether the key exists.
			' Because that path can reach _alterar without Alterar mode, the checksum check in
			' _validar is skipped there.
			If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then

				_incluir()
			ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

				_alterar()
			Else

				Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL

				If Not dal._existe(BDados, CdPessoaUsuaria, NoContasAPagar) Then

					_incluir()
				Else

					_alterar()
				End If
			End If
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Friend Function _incluir() As Integer
		Try
			Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL

			' A key of zero means a new record. The next identifier is fetched before validation,
			' so the required NoContasAPagar check in _validar sees the assigned number.
			If NoContasAPagar = Nothing Then
				NoContasAPagar = _consultarIdentificadorContaAPagar(dal)
			End If

			' Validation throws before the insert, so nothing is written when required fields are
			' missing.
			_validar()
			dal._incluir(BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try

		' Returns the number used for the insert, either the one supplied or the one just fetched.
		Return NoContasAPagar
	End Function

	''' <summary>
	''' Declared without a return type, so it returns Object: Nothing when nothing changed,
	''' otherwise the boxed NoContasAPagar.
	''' </summary>
	Friend Function _alterar()
		Try

			' Validation runs before the change check, so a stale checksum or a missing field
			' raises an error even when the values match the database.
			_validar()

			Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL

			' Reloads the stored row into a copy and compares. If nothing differs, no update is
			' sent and the caller receives Nothing.
			If _registroFoiAlterado() Then
				dal._alterar(BDados, Me)
			Else
				Return Nothing
			End If

			Return NoContasAPagar
		Catch ex As Exception
			Throw ex
		End Try

	End Function

	Friend Sub _excluir()
		Try
			Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL

			' Order matters: each linked record is checked and then removed, the expense link
			' first and the incoming-invoice link second, before the account's own deletion check
			' runs. The account row itself is deleted last. Any failed check throws and stops the
			' remaining steps.
			_validarExclusaoOuAlteracaoDaContaAPagarDeDespesa()
			_excluirContaAPagarDeDespesa()
			_validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada()
			_excluirContaAPagarDeNotaEntrada()
			_validarExclusaoDaContaAPagar()
			' Deletes by the key pair only; the other field values play no part.
			dal._excluir(BDados, CdPessoaUsuaria, NoContasAPagar)
		Catch ex As Exception
			Throw ex
		End Try

	End Sub

	Friend Function _registroFoiAlterado() As Boolean
		' The clone carries the key pair that _consultar needs, plus the current values. Loading
		' into the clone leaves this object's fields and dirty flag untouched.
		Dim Objeto As ContaAPagarBO = _clonarObjeto()

		' If the stored row no longer exists, the clone keeps its copied values, so the comparison
		' below finds them equal and _alterar skips the update.
		Objeto._consultar()

		' Example: the memory copy has VlDebito 150 and the stored row has 100. The clone is
		' reloaded with 100, _objetoEIgual returns False, and the record counts as altered.
		Return Not _objetoEIgual(Objeto)

	End Function

	Friend Function _clonarObjeto() As ContaAPagarBO
		' Only the stored value fields are copied (display names, checksum and edit mode are not),
		' and the clone shares this object's connection handle.
		Dim Objeto As New ContaAPagarBO(BDados)

		With Objeto
			.CdBancoContaAPagar = CdBancoContaAPagar
			.CdFPag = CdFPag
			.CdPessoa = CdPessoa
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTipoContaAPagar = CdTipoContaAPagar
			.DtLancamento = DtLancamento
			.DtVencimento = DtVencimento
			.IcLancamentoFeitoPeloSistema = IcLancamentoFeitoPeloSistema
			.IcSincronizado = IcSincronizado
			.IdDocumentoFornecedor = IdDocumentoFornecedor
			.NoCodigoBarras = NoCodigoBarras
			.NoContasAPagar = NoContasAPagar
			.NoSeqDespesa = NoSeqDespesa
			.NoSituacao = NoSituacao
			.QtDiasProtesto = QtDiasProtesto
			.VlAcrescimo = VlAcrescimo
			.VlDebito = VlDebito
			.VlDescontos = VlDescontos
			.VlMoraDiaria = VlMoraDiaria
			.VlMoraMulta = VlMoraMulta
			.VlPagamentos = VlPagamentos
			.VlSaldoDebito = VlSaldoDebito

		End With

		Return Objeto

	End Function

	''' <summary>
	''' Compares exactly the fields _clonarObjeto copies and returns False at the first difference.
	''' Display fields and NoCheckSum never affect the result.
	''' </summary>
	Friend Function _objetoEIgual(ContaAPagarBO As ContaAPagarBO) As Boolean
		With ContaAPagarBO
			If .CdBancoContaAPagar <> CdBancoContaAPagar Then Return False
			If .CdFPag <> CdFPag Then Return False
			If .CdPessoa <> CdPessoa Then Return False
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
			If .CdTipoContaAPagar <> CdTipoContaAPagar Then Return False
			If .DtLancamento <> DtLancamento Then Return False
			If .DtVencimento <> DtVencimento Then Return False
			If .IcLancamentoFeitoPeloSistema <> IcLancamentoFeitoPeloSistema Then Return False
			If .IcSincronizado <> IcSincronizado Then Return False
			' Nothing and "" compare as equal here, matching how _consultar turns a null column
			' into String.Empty.
			If .IdDocumentoFornecedor <> IdDocumentoFornecedor Then Return False
			If .NoCodigoBarras <> NoCodigoBarras Then Return False
			If .NoContasAPagar <> NoContasAPagar Then Return False
			If .NoSeqDespesa <> NoSeqDespesa Then Return False
			If .NoSituacao <> NoSituacao Then Return False
			If .QtDiasProtesto <> QtDiasProtesto Then Return False
			If .VlAcrescimo <> VlAcrescimo Then Return False
			If .VlDebito <> VlDebito Then Return False
			If .VlDescontos <> VlDescontos Then Return False
			If .VlMoraDiaria <> VlMoraDiaria Then Return False
			If .VlMoraMulta <> VlMoraMulta Then Return False
			If .VlPagamentos <> VlPagamentos Then Return False
			If .VlSaldoDebito <> VlSaldoDebito Then Return False

		End With

		Return True
	End Function

	Private Function _consultarIdentificadorContaAPagar(ByRef dal As IContaAPagarDAL) As Integer
		' Gets the identifier for a new record from the DAL. _incluir calls this only when the key
		' number is zero.
		Return dal._consultarIdentificador(BDados)
	End Function

	Private Sub _validar()
		Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL
		Dim Excecoes As New List(Of ExceptionValidacaoVO)
		Dim LancaErro As Boolean = False

		' A record being synchronized skips all validation, including the stale-checksum check.
		If _icSincronizando Then Exit Sub

		' Concurrency check, run only in Alterar mode: if the database checksum differs from the
		' one loaded by _consultar, someone changed the row since it was read.
		If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar AndAlso dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoContasAPagar) <> NoCheckSum Then
			Excecoes.Add(New ExceptionValidacaoVO("NoContasAPagar", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
			LancaErro = True
		End If

		' All failures are collected rather than raised one by one. For example, with CdPessoa and
		' CdTipoContaAPagar both 0, the list ends with two entries and one exception is thrown.
		If CdPessoaUsuaria = Nothing Then
			Excecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na ContaAPagar"))
			LancaErro = True
		End If

		If NoContasAPagar = Nothing Then
			Excecoes.Add(New ExceptionValidacaoVO("NoContasAPagar", "Obrigatório NoContasAPagar na ContaAPagar"))
			LancaErro = True
		End If

		If CdTipoContaAPagar = Nothing Then
			Excecoes.Add(New ExceptionValidacaoVO("CdTipoContaAPagar", "Obrigatório CdTipoContaAPagar na ContaAPagar"))
			LancaErro = True
		End If

		If CdPessoa = Nothing Then
			Excecoes.Add(New ExceptionValidacaoVO("CdPessoa", "Obrigatório CdPessoa na ContaAPagar"))
			LancaErro = True
		End If

		' Throws a single ErroValidacaoException carrying every collected entry, and the message
		' includes the account number.
		If LancaErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da ContaAPagar {0}", NoContasAPagar.ToString), Nothing, Excecoes)

	End Sub

	Friend Function _validarExclusaoDaContaAPagar() As String
		Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL
		' The DAL reports problems as text. Any non-empty text aborts the deletion with an
		' exception; if the DAL returns Nothing, VB compares it as equal to String.Empty, so no
		' exception is thrown.
		Dim strExcecoes As String = dal._validarExclusaoDaContaAPagar(BDados, CdPessoaUsuaria, NoContasAPagar)

		' When no exception is thrown, the method always returns String.Empty, so callers rely on
		' the exception rather than the return value.
		If strExcecoes <> String.Empty Then Throw New Exception("Erro na exclusão da Conta A Pagar : " & strExcecoes)

		Return String.Empty

	End Function

	Friend Sub _atualizarDataLancamentoContaAPagar(CdPessoaUsuaria As Integer, CdTipoNF As Integer, CdFornecedor As Integer, NoNota As Integer)
		Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL
		' Uses only the parameters passed in, not this object's fields; the CdPessoaUsuaria
		' parameter hides the property of the same name.
		dal._atualizarDataLancamentoContaAPagar(BDados, CdPessoaUsuaria, CdTipoNF, CdFornecedor, NoNota)
	End Sub

	''' <summary>
	''' Returns a message when the last management closing date is at or after the current moment,
	''' and String.Empty otherwise. The BDados and CdPessoaUsuaria parameters hide the class
	''' members.
	''' </summary>
	Private Function _validarFechamentoDiario(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer) As String
		Dim dalFechamentoDiario As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
		Dim Excecoes As String = String.Empty
		Dim dataDoUltimoFechamento As Date
		Dim dataDeHoje As Date

		dataDoUltimoFechamento = dalFechamentoDiario._obterDataDoUltimoFechamentoGerencial(BDados, CdPessoaUsuaria)
		dataDeHoje = Date.Now

		' Date.Now includes the time of day, so a closing stored with a midnight time is passed by
		' any later moment on that same day.
		If dataDeHoje <= dataDoUltimoFechamento Then
			Excecoes = "Não e permitido alterar o registro 'Já foi feito o fechamento diario do ultimo dia do mês'"
		End If

		Return Excecoes
	End Function

	Friend Function _validarExclusaoOuAlteracaoDaContaAPagarDeDespesa() As String
		Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL
		Dim strExcecoes As String = dal._validarExclusaoOuAlteracaoDaContaAPagarDeDespesa(BDados, CdPessoaUsuaria, NoContasAPagar)

		If strExcecoes <> String.Empty Then Throw New Exception("Erro na exclusão ou alteração da Conta A Pagar : " & strExcecoes)

		Return String.Empty

	End Function

	Friend Function _validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada() As String
		Dim dal As IContaAPagarDAL = FabricaDeDados.FabricarContaAPagarDAL
		Dim strExcecoes As String = dal._validarExclusaoOuAlteracaoContaAPagarDeNotaEntrada(BDados, CdPessoaUsuaria, NoContasAPagar)

		If strExcecoes <> String.Empty Then Throw New Exception("Erro na exclusão ou alteração da Conta A Pagar : " & strExcecoes)

		Return String.Empty

	End Function

	Public Function ExcluirContaAPagarDeDespesa() As String
		Try
			' Opens the connection for the private helper and closes it in Finally, whether the
			' helper succeeds or throws. The helper never executes a Return, so callers receive
			' Nothing.
			BDados.AbrirConexao()

			Return _excluirContaAPagarDeDespesa()

		Catch ex As Exception
			Throw ex
		Finally
			' Runs even after the Return above, so the connection closes once the result has been
			' computed.
			BDados.FecharConexao()
		End Try
	End Function

	Public Function ObterContaAPagarDeDespesa() As ContaAPagarDeDespesaBO
		Try
			BDados.AbrirConexao()

			' Same open and close pattern. The result is Nothing when no linked expense row
			' exists.
			Return _obterContaAPagarDeDespesa()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	Public Function ExcluirContaAPagarDeNotaEntrada() As String
		Try
			BDados.AbrirConexao()

			Return _excluirContaAPagarDeNotaEntrada()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	Public Function ObterContaAPagarDeNotaEntrada() As ContaAPagarDeNotaEntradaBO
		Try
			BDados.AbrirConexao()

			Return _obterContaAPagarDeNotaEntrada()

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	Private Function _excluirContaAPagarDeDespesa() As String
		' The new instance is replaced immediately by the lookup result, which is Nothing when no
		' link exists, so no deletion happens in that case.
		Dim Objeto As ContaAPagarDeDespesaBO = New ContaAPagarDeDespesaBO(BDados)

		Objeto = _obterContaAPagarDeDespesa()

		If Objeto IsNot Nothing Then
			With Objeto
				' Rebinds the object to this record's handle and reloads it in full before
				' deleting, since the lookup filled only its key fields and the sync flag.
				.DefinirBDados(BDados)
				._consultar()
				._excluir()
			End With
		End If

	End Function

	Private Function _obterContaAPagarDeDespesa() As ContaAPagarDeDespesaBO
		Dim dal As IContaAPagarDeDespesaDAL = FabricaDeDados.FabricarContaAPagarDeDespesaDAL
		Dim dr As Data.Common.DbDataReader = Nothing
		Dim Objeto As ContaAPagarDeDespesaBO = Nothing

		' Both keys are required, and zero counts as missing. _excluir reaches this check, so
		' deleting a record without its keys fails here.
		If NoContasAPagar = Nothing OrElse CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da FolhaDePagamentoFuncionario, não foi informado o código para pesquisa")

		Try
			' Filters by the key pair; the last DAL argument is passed as Nothing.
			dr = dal._consultar(BDados, CdPessoaUsuaria, NoContasAPagar, Nothing)

			' Only the first matching row is used. No row leaves Objeto as Nothing.
			If dr.Read Then

				Objeto = New ContaAPagarDeDespesaBO(BDados)

				With Objeto
					' Null key columns become Nothing, which for these numeric properties means 0.
					If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
					If dr("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = dr("No_ContasAPagar") Else .NoContasAPagar = Nothing
					If dr("No_Despesa") IsNot DBNull.Value Then .NoDespesa = dr("No_Despesa") Else .NoDespesa = Nothing
					If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try

		Return Objeto
	End Function


	Private Function _excluirContaAPagarDeNotaEntrada() As String
		' The new instance is replaced by the lookup result. The deletion runs only when an
		' incoming-invoice link exists, and only after a full reload through its own _consultar.
		Dim Objeto As ContaAPagarDeNotaEntradaBO = New ContaAPagarDeNotaEntradaBO(BDados)

		Objeto = _obterContaAPagarDeNotaEntrada()

		If Objeto IsNot Nothing Then
			With Objeto
				.DefinirBDados(BDados)
				._consultar()
				._excluir()
			End With
		End If

	End Function

	Private Function _obterContaAPagarDeNotaEntrada() As ContaAPagarDeNotaEntradaBO
		Dim dal As IContaAPagarDeNotaEntradaDAL = FabricaDeDados.FabricarContaAPagarDeNotaEntradaDAL
		Dim dr As Data.Common.DbDataReader = Nothing
		Dim Objeto As ContaAPagarDeNotaEntradaBO = Nothing

		' Each missing key gets its own message. CdPessoaUsuaria is checked first, so when both
		' are zero only that error is raised.
		If CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código CdPessoaUsuaria para pesquisa")
		If NoContasAPagar = Nothing Then Throw New Exception("Erro na consulta da ContaAPagarDeNotaEntrada, não foi informado o código NoContasAPagar para pesquisa")

		Try
			' Filters by CdPessoaUsuaria and NoContasAPagar; every other DAL argument is Nothing
			' or "".
			dr = dal._consultar(BDados, Nothing, CdPessoaUsuaria, Nothing, NoContasAPagar, Nothing, "")

			' Reads only the first row, copies the invoice keys and all account fields into the
			' new object, and turns null columns into Nothing, False or String.Empty.
			If dr.Read Then

				Objeto = New ContaAPagarDeNotaEntradaBO(BDados)

				With Objeto
					If dr("Cd_Fornecedor") IsNot DBNull.Value Then .CdFornecedor = dr("Cd_Fornecedor") Else .CdFornecedor = Nothing
					If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
					If dr("Cd_TipoNF") IsNot DBNull.Value Then .CdTipoNF = dr("Cd_TipoNF") Else .CdTipoNF = Nothing
					If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
					If dr("No_Nota") IsNot DBNull.Value Then .NoNota = dr("No_Nota") Else .NoNota = Nothing
					If dr("Cd_BancoContaAPagar") IsNot DBNull.Value Then .CdBancoContaAPagar = dr("Cd_BancoContaAPagar") Else .CdBancoContaAPagar = Nothing
					If dr("Cd_FPag") IsNot DBNull.Value Then .CdFPag = dr("Cd_FPag") Else .CdFPag = Nothing
					If dr("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = dr("Cd_Pessoa") Else .CdPessoa = Nothing
					If dr("Cd_TipoContaAPagar") IsNot DBNull.Value Then .CdTipoContaAPagar = dr("Cd_TipoContaAPagar") Else .CdTipoContaAPagar = Nothing
					If dr("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
					If dr("Dt_Vencimento") IsNot DBNull.Value Then .DtVencimento = dr("Dt_Vencimento") Else .DtVencimento = Nothing
					If dr("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then .IcLancamentoFeitoPeloSistema = dr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
					If dr("Id_DocumentoFornecedor") IsNot DBNull.Value Then .IdDocumentoFornecedor = dr("Id_DocumentoFornecedor") Else .IdDocumentoFornecedor = String.Empty
					If dr("No_CodigoBarras") IsNot DBNull.Value Then .NoCodigoBarras = dr("No_CodigoBarras") Else .NoCodigoBarras = String.Empty
					If dr("No_ContasAPagar") IsNot DBNull.Value Then .NoContasAPagar = dr("No_ContasAPagar") Else .NoContasAPagar = Nothing
					If dr("No_SeqDespesa") IsNot DBNull.Value Then .NoSeqDespesa = dr("No_SeqDespesa") Else .NoSeqDespesa = Nothing
					If dr("No_Situacao") IsNot DBNull.Value Then .NoSituacao = dr("No_Situacao") Else .NoSituacao = Nothing
					If dr("Qt_DiasProtesto") IsNot DBNull.Value Then .QtDiasProtesto = dr("Qt_DiasProtesto") Else .QtDiasProtesto = Nothing
					If dr("Vl_Acrescimo") IsNot DBNull.Value Then .VlAcrescimo = dr("Vl_Acrescimo") Else .VlAcrescimo = Nothing
					If dr("Vl_Debito") IsNot DBNull.Value Then .VlDebito = dr("Vl_Debito") Else .VlDebito = Nothing
					If dr("Vl_Descontos") IsNot DBNull.Value Then .VlDescontos = dr("Vl_Descontos") Else .VlDescontos = Nothing
					If dr("Vl_MoraDiaria") IsNot DBNull.Value Then .VlMoraDiaria = dr("Vl_MoraDiaria") Else .VlMoraDiaria = Nothing
					If dr("Vl_MoraMulta") IsNot DBNull.Value Then .VlMoraMulta = dr("Vl_MoraMulta") Else .VlMoraMulta = Nothing
					If dr("Vl_Pagamentos") IsNot DBNull.Value Then .VlPagamentos = dr("Vl_Pagamentos") Else .VlPagamentos = Nothing
					If dr("Vl_SaldoDebito") IsNot DBNull.Value Then .VlSaldoDebito = dr("Vl_SaldoDebito") Else .VlSaldoDebito = Nothing
					If dr("Nm_Fornecedor") IsNot DBNull.Value Then .NmFornecedor = dr("Nm_Fornecedor") Else .NmFornecedor = String.Empty
					If dr("Ds_ContaAPagar") IsNot DBNull.Value Then .DsContaAPagar = dr("Ds_ContaAPagar") Else .DsContaAPagar = String.Empty
					If dr("DsSituacao") IsNot DBNull.Value Then .DsSituacao = dr("DsSituacao") Else .DsSituacao = String.Empty
					If dr("Ds_FPag") IsNot DBNull.Value Then .DsFPag = dr("Ds_FPag") Else .DsFPag = String.Empty
					' The checksum is loaded too, so the returned object carries the value its own
					' validation may compare against.
					If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0

				End With
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then
				dr.Close()
			End If
		End Try

		' Nothing when no incoming-invoice row is linked to this account.
		Return Objeto

	End Function

End Class
