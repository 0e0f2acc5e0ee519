' Represents one HistoricoChequeTroco row, identified by CdPessoaUsuaria, NoLanCcBancaria and
' NoSequenciaHistoricoChequeTroco, and moves it to and from the database through the
' IHistoricoChequeTrocoDAL that FabricaDeDados supplies. Every data access uses the BancoDeDados
' held in _BDados. The content property setters raise a dirty flag, and loading through
' _consultar() clears it again. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or asks
' the DAL whether the key exists. Both paths call _validar, which also guards alterations with a
' checksum. _alterar writes only when a fresh copy read from the database differs from this
' object.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class HistoricoChequeTrocoBO
	Dim _cdPessoaUsuaria As Int32
	Dim _dsHistoricoChequeTroco As String
	Dim _dtHistoricoChequeTroco As Date
	Dim _icSincronizado As Boolean
	Dim _noHistoricoChequeTroco As Int32
	Dim _noLanCcBancaria As Int32
	Dim _noSequenciaHistoricoChequeTroco As Int32
	Dim _dsTipoHistoricoChequeTroco As String
	Dim _cdBanco As Int32
	Dim _cdAgencia As Int32
	Dim _cdConta As Int32
	Dim _idLancamento As Int32
	''' <summary>
	''' Holds the stored checksum read at load time; _validar compares it with the database value to
	''' reject alterations of stale data, and its setter never marks the object dirty.
	''' </summary>
	Dim _noCheckSum As Int32
	Dim _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Dim _icSincronizando As Boolean
	Dim _BDados As BancoDeDados

	''' <summary>
	''' Set by the twelve content setters when a value actually changes; only the parameterless
	''' _consultar clears it, and Limpar leaves it untouched.
	''' </summary>
	Dim _icFoiAtualizado As Boolean = False
	Dim _idConexaoCarregada As Int32

	''' <summary>
	''' The object keeps the given BancoDeDados reference and passes it to every DAL call.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Public Property CdPessoaUsuaria As Int32
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(value As Int32)
			' Assigning an equal value leaves the dirty flag alone: setting 5 when the value is
			' already 5 keeps FoiAtualizado False.
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsHistoricoChequeTroco As String
		Get
			Return _dsHistoricoChequeTroco
		End Get
		Set(value As String)
			' VB string comparison treats Nothing and String.Empty as equal, so changing one into
			' the other does not mark the object dirty.
			If _dsHistoricoChequeTroco <> value Then
				_dsHistoricoChequeTroco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtHistoricoChequeTroco As Date
		Get
			Return _dtHistoricoChequeTroco
		End Get
		Set(value As Date)
			If _dtHistoricoChequeTroco <> value Then
				_dtHistoricoChequeTroco = value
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

	Public Property NoHistoricoChequeTroco As Int32
		Get
			Return _noHistoricoChequeTroco
		End Get
		Set(value As Int32)
			If _noHistoricoChequeTroco <> value Then
				_noHistoricoChequeTroco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoLanCcBancaria As Int32
		Get
			Return _noLanCcBancaria
		End Get
		Set(value As Int32)
			If _noLanCcBancaria <> value Then
				_noLanCcBancaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSequenciaHistoricoChequeTroco As Int32
		Get
			Return _noSequenciaHistoricoChequeTroco
		End Get
		Set(value As Int32)
			If _noSequenciaHistoricoChequeTroco <> value Then
				_noSequenciaHistoricoChequeTroco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsTipoHistoricoChequeTroco As String
		Get
			Return _dsTipoHistoricoChequeTroco
		End Get
		Set(value As String)
			If _dsTipoHistoricoChequeTroco <> value Then
				_dsTipoHistoricoChequeTroco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdBanco As Int32
		Get
			Return _cdBanco
		End Get
		Set(value As Int32)
			If _cdBanco <> value Then
				_cdBanco = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdAgencia As Int32
		Get
			Return _cdAgencia
		End Get
		Set(value As Int32)
			If _cdAgencia <> value Then
				_cdAgencia = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdConta As Int32
		Get
			Return _cdConta
		End Get
		Set(value As Int32)
			If _cdConta <> value Then
				_cdConta = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IdLancamento As Int32
		Get
			Return _idLancamento
		End Get
		Set(value As Int32)
			If _idLancamento <> value Then
				_idLancamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike the content properties, this setter and the two after it do not touch the dirty flag;
	''' they carry control data rather than row content.
	''' </summary>
	Public Property NoCheckSum As Int32
		Get
			Return _noCheckSum
		End Get
		Set(value As Int32)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' When True, _validar returns at once, so required-key and checksum checks are all skipped.
	''' </summary>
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
	''' Writes the fields directly, bypassing the setters, so the dirty flag, NoEdicaoObjeto,
	''' IcSincronizando and BDados keep their current values.
	''' </summary>
	Public Sub Limpar()
		_cdPessoaUsuaria = 0
		_dsHistoricoChequeTroco = String.Empty
		_dtHistoricoChequeTroco = Nothing
		_icSincronizado = False
		_noHistoricoChequeTroco = 0
		_noLanCcBancaria = 0
		_noSequenciaHistoricoChequeTroco = 0
		_noCheckSum = 0
		_dsTipoHistoricoChequeTroco = String.Empty
		_cdBanco = 0
		_cdAgencia = 0
		_cdConta = 0
		_idLancamento = 0
	End Sub

	''' <summary>
	''' True once any content setter has changed a value since the last parameterless _consultar, or
	''' since construction.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Needs all three key parts nonzero, otherwise it throws. It loads the first matching row into
	''' this object, mapping DBNull to the type default (0, False, empty date) or to String.Empty.
	''' If no row matches, the fields keep their values and no error is raised.
	''' </summary>
	Friend Sub _consultar()
		If CdPessoaUsuaria <> 0 AndAlso NoLanCcBancaria <> 0 AndAlso NoSequenciaHistoricoChequeTroco <> 0 Then
			Dim dal As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL
			Dim Reader As DbDataReader = Nothing
			Try
				Reader = dal._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco, 0, 0, 0, 0)

				If Reader.Read() Then
					If Reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						' These assignments run through the setters and raise the dirty flag,
						' which is why the flag is reset after the block.
						CdPessoaUsuaria = Reader("Cd_PessoaUsuaria")
					Else
						CdPessoaUsuaria = Nothing
					End If
					If Reader("Ds_HistoricoChequeTroco") IsNot DBNull.Value Then
						DsHistoricoChequeTroco = Reader("Ds_HistoricoChequeTroco")
					Else
						DsHistoricoChequeTroco = String.Empty
					End If
					If Reader("Dt_HistoricoChequeTroco") IsNot DBNull.Value Then
						DtHistoricoChequeTroco = Reader("Dt_HistoricoChequeTroco")
					Else
						DtHistoricoChequeTroco = Nothing
					End If
					If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
						IcSincronizado = Reader("Ic_Sincronizado")
					Else
						IcSincronizado = Nothing
					End If
					If Reader("No_HistoricoChequeTroco") IsNot DBNull.Value Then
						NoHistoricoChequeTroco = Reader("No_HistoricoChequeTroco")
					Else
						NoHistoricoChequeTroco = Nothing
					End If
					If Reader("No_LanCcBancaria") IsNot DBNull.Value Then
						NoLanCcBancaria = Reader("No_LanCcBancaria")
					Else
						NoLanCcBancaria = Nothing
					End If
					If Reader("No_SequenciaHistoricoChequeTroco") IsNot DBNull.Value Then
						NoSequenciaHistoricoChequeTroco = Reader("No_SequenciaHistoricoChequeTroco")
					Else
						NoSequenciaHistoricoChequeTroco = Nothing
					End If
					If Reader("Ds_TipoHistoricoChequeTroco") IsNot DBNull.Value Then
						DsTipoHistoricoChequeTroco = Reader("Ds_TipoHistoricoChequeTroco")
					Else
						DsTipoHistoricoChequeTroco = String.Empty
					End If
					If Reader("Cd_Banco") IsNot DBNull.Value Then
						CdBanco = Reader("Cd_Banco")
					Else
						CdBanco = Nothing
					End If
					If Reader("Cd_Agencia") IsNot DBNull.Value Then
						CdAgencia = Reader("Cd_Agencia")
					Else
						CdAgencia = Nothing
					End If
					If Reader("Cd_Conta") IsNot DBNull.Value Then
						CdConta = Reader("Cd_Conta")
					Else
						CdConta = Nothing
					End If
					If Reader("Id_Lancamento") IsNot DBNull.Value Then
						IdLancamento = Reader("Id_Lancamento")
					Else
						IdLancamento = Nothing
					End If
					If Reader("No_CheckSum") IsNot DBNull.Value Then
						NoCheckSum = Reader("No_CheckSum")
					Else
						NoCheckSum = 0
					End If
				End If

				' Runs even when Read found no row, so the object counts as unchanged in both
				' cases.
				_icFoiAtualizado = False
			Catch ex As Exception
				Throw ex
			Finally
				' The reader is closed on both the success and the error path.
				If Reader IsNot Nothing Then Reader.Close()
			End Try
		Else
			Throw New Exception("Erro na consulta da HistoricoChequeTroco, não foi informado o código para pesquisa")
		End If
	End Sub

	Friend Sub _salvar()
		Try
			' Incluir and Alterar go straight to their routine; any other mode lets the DAL decide
			' by checking whether the three-part key already exists.
			Select Case NoEdicaoObjeto
				Case TipoEdicao.Incluir
					_incluir()
				Case TipoEdicao.Alterar
					_alterar()
				Case Else
					Dim dal As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL
					If dal._existe(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco) Then
						_alterar()
					Else
						_incluir()
					End If
			End Select
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _incluir() As Int32
		Try
			Dim dal As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL

			' The sequence is filled in before _validar, so a zero sequence on insert is replaced
			' by the DAL's identifier for this user instead of failing the required check.
			If NoSequenciaHistoricoChequeTroco = 0 Then
				NoSequenciaHistoricoChequeTroco = _consultarIdentificadorHistoricoChequeTroco(dal, CdPessoaUsuaria)
			End If

			_validar()

			dal._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Validation runs first, so a stale checksum or a missing key aborts before any read or write.
	''' </summary>
	Friend Function _alterar()
		Try
			_validar()

			Dim dal As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL

			' If the stored row already matches every compared property, no update is issued.
			If _registroFoiAlterado() Then
				dal._alterar(BDados, Me)
			End If

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Deletes by the three key parts without validation; zero values are passed to the DAL as they
	''' are.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL
			dal._excluir(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' The clone starts from the current values and is then overwritten by the stored row. If no
	''' row exists, the clone keeps the current values, compares equal, and the result is False. A
	''' zero key part makes the clone's _consultar throw.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim HistoricoChequeTrocoBOAtual As HistoricoChequeTrocoBO = Me._clonarObjeto
		HistoricoChequeTrocoBOAtual._consultar()
		Return Not Me._objetoEIgual(HistoricoChequeTrocoBOAtual)
	End Function

	''' <summary>
	''' Copies the twelve content properties but not NoCheckSum, NoEdicaoObjeto or IcSincronizando,
	''' and shares the same BancoDeDados.
	''' </summary>
	Friend Function _clonarObjeto() As HistoricoChequeTrocoBO
		Dim HistoricoChequeTrocoBONovo As HistoricoChequeTrocoBO = New HistoricoChequeTrocoBO(BDados)

		With HistoricoChequeTrocoBONovo
			.CdPessoaUsuaria = CdPessoaUsuaria
			.DsHistoricoChequeTroco = DsHistoricoChequeTroco
			.DtHistoricoChequeTroco = DtHistoricoChequeTroco
			.IcSincronizado = IcSincronizado
			.NoHistoricoChequeTroco = NoHistoricoChequeTroco
			.NoLanCcBancaria = NoLanCcBancaria
			.NoSequenciaHistoricoChequeTroco = NoSequenciaHistoricoChequeTroco
			.DsTipoHistoricoChequeTroco = DsTipoHistoricoChequeTroco
			.CdBanco = CdBanco
			.CdAgencia = CdAgencia
			.CdConta = CdConta
			.IdLancamento = IdLancamento
		End With

		Return HistoricoChequeTrocoBONovo
	End Function

	''' <summary>
	''' Compares the same twelve properties that _clonarObjeto copies. NoCheckSum is excluded, so a
	''' checksum difference alone never counts as a change. Dates must match exactly, including the
	''' time part.
	''' </summary>
	Friend Function _objetoEIgual(ByVal HistoricoChequeTrocoBO As HistoricoChequeTrocoBO) As Boolean
		With HistoricoChequeTrocoBO
			If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
			If .DsHistoricoChequeTroco <> Me.DsHistoricoChequeTroco Then Return False
			If .DtHistoricoChequeTroco <> Me.DtHistoricoChequeTroco Then Return False
			If .IcSincronizado <> Me.IcSincronizado Then Return False
			If .NoHistoricoChequeTroco <> Me.NoHistoricoChequeTroco Then Return False
			If .NoLanCcBancaria <> Me.NoLanCcBancaria Then Return False
			If .NoSequenciaHistoricoChequeTroco <> Me.NoSequenciaHistoricoChequeTroco Then Return False
			If .DsTipoHistoricoChequeTroco <> Me.DsTipoHistoricoChequeTroco Then Return False
			If .CdBanco <> Me.CdBanco Then Return False
			If .CdAgencia <> Me.CdAgencia Then Return False
			If .CdConta <> Me.CdConta Then Return False
			If .IdLancamento <> Me.IdLancamento Then Return False
		End With
		Return True
	End Function

	''' <summary>
	''' Asks the DAL for the sequence value to use for the given user code.
	''' </summary>
	Private Function _consultarIdentificadorHistoricoChequeTroco(ByRef dal As IHistoricoChequeTrocoDAL, _
																ByVal CdPessoaUsuaria As Int32) As Int32
		Return dal._consultarIdentificador(BDados, CdPessoaUsuaria)
	End Function

	''' <summary>
	''' Collects every failing rule first, then throws a single ErroValidacaoException that carries
	''' the whole list.
	''' </summary>
	Private Sub _validar()
		Dim dal As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL
		Dim ListaDeErro As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
		Dim icExisteErro As Boolean = False

		If _icSincronizando Then Exit Sub

		' The checksum is checked only when the mode is Alterar. An update reached through the
		' existence check in _salvar skips it. Example: loaded NoCheckSum 7, stored value now 8
		' gives a stale-record error.
		If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
			Dim nocheck As Int32 = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoLanCcBancaria, NoSequenciaHistoricoChequeTroco)
			If nocheck <> Me.NoCheckSum Then
				ListaDeErro.Add(New ExceptionValidacaoVO("NoSequenciaHistoricoChequeTroco", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				icExisteErro = True
			End If
		End If

		' The three key parts are required; a zero in any of them adds its own entry, so all three
		' can be reported together.
		If CdPessoaUsuaria = 0 Then
			ListaDeErro.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			icExisteErro = True
		End If
		If NoLanCcBancaria = 0 Then
			ListaDeErro.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório"))
			icExisteErro = True
		End If
		If NoSequenciaHistoricoChequeTroco = 0 Then
			ListaDeErro.Add(New ExceptionValidacaoVO("NoSequenciaHistoricoChequeTroco", "Obrigatório"))
			icExisteErro = True
		End If
		If icExisteErro Then
			' The message embeds the current sequence value, which may be 0 when that part is
			' missing.
			Throw New ErroValidacaoException(String.Format("Erro na validação da Historico Cheque Troco {0}", NoSequenciaHistoricoChequeTroco.ToString), Nothing, ListaDeErro)
		End If
	End Sub

	''' <summary>
	''' Returns a new object built from the first row matching the two keys, or Nothing when no row
	''' matches. Unlike the parameterless _consultar, it never clears the new object's dirty flag,
	''' so after loading, FoiAtualizado is True whenever any value differed from its default.
	''' </summary>
	Friend Function _consultar(ByVal CdPessoaUsuaria As Int32, ByVal NoLanCcBancaria As Int32) As HistoricoChequeTrocoBO
		Dim dal As IHistoricoChequeTrocoDAL = FabricaDeDados.FabricarHistoricoChequeTrocoDAL
		Dim reader As DbDataReader = Nothing
		Dim colSaida As HistoricoChequeTrocoBO = Nothing
		Try
			reader = dal._consultar(BDados, CdPessoaUsuaria, NoLanCcBancaria)

			' Only the first row is read; any further rows for the same two keys are ignored.
			If reader.Read Then
				Dim HistoricoChequeTrocoBONovo As HistoricoChequeTrocoBO = New HistoricoChequeTrocoBO(BDados)
				With HistoricoChequeTrocoBONovo
					If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If
					If reader("Ds_HistoricoChequeTroco") IsNot DBNull.Value Then
						.DsHistoricoChequeTroco = reader("Ds_HistoricoChequeTroco")
					Else
						.DsHistoricoChequeTroco = String.Empty
					End If
					If reader("Dt_HistoricoChequeTroco") IsNot DBNull.Value Then
						.DtHistoricoChequeTroco = reader("Dt_HistoricoChequeTroco")
					Else
						.DtHistoricoChequeTroco = Nothing
					End If
					If reader("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = reader("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If
					If reader("No_HistoricoChequeTroco") IsNot DBNull.Value Then
						.NoHistoricoChequeTroco = reader("No_HistoricoChequeTroco")
					Else
						.NoHistoricoChequeTroco = Nothing
					End If
					If reader("No_LanCcBancaria") IsNot DBNull.Value Then
						.NoLanCcBancaria = reader("No_LanCcBancaria")
					Else
						.NoLanCcBancaria = Nothing
					End If
					If reader("No_SequenciaHistoricoChequeTroco") IsNot DBNull.Value Then
						.NoSequenciaHistoricoChequeTroco = reader("No_SequenciaHistoricoChequeTroco")
					Else
						.NoSequenciaHistoricoChequeTroco = Nothing
					End If
					If reader("Ds_TipoHistoricoChequeTroco") IsNot DBNull.Value Then
						.DsTipoHistoricoChequeTroco = reader("Ds_TipoHistoricoChequeTroco")
					Else
						.DsTipoHistoricoChequeTroco = String.Empty
					End If
					If reader("Cd_Banco") IsNot DBNull.Value Then
						.CdBanco = reader("Cd_Banco")
					Else
						.CdBanco = Nothing
					End If
					If reader("Cd_Agencia") IsNot DBNull.Value Then
						.CdAgencia = reader("Cd_Agencia")
					Else
						.CdAgencia = Nothing
					End If
					If reader("Cd_Conta") IsNot DBNull.Value Then
						.CdConta = reader("Cd_Conta")
					Else
						.CdConta = Nothing
					End If
					If reader("Id_Lancamento") IsNot DBNull.Value Then
						.IdLancamento = reader("Id_Lancamento")
					Else
						.IdLancamento = Nothing
					End If
					' A NULL checksum becomes 0, so a later Alterar will fail validation unless
					' the stored checksum is also 0.
					If reader("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = reader("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				colSaida = HistoricoChequeTrocoBONovo

			End If

		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed whether the lookup succeeded, found nothing or threw.
			If reader IsNot Nothing Then
				reader.Close()
			End If
		End Try
		Return colSaida
	End Function


End Class
