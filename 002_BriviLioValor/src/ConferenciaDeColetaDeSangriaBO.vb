' Holds one blood-collection check record, keyed by CdPessoaUsuaria together with
' NoColetaDeSangria, and moves it to and from storage through a DAL object obtained from
' FabricaDeDados. Most property setters raise a dirty flag only when the value actually changes.
' _consultar loads the row and clears that flag. _salvar picks insert or update from
' NoEdicaoObjeto, or from an existence check when neither is set. Updates run only after _validar,
' and only if a freshly reloaded copy of the stored row differs from this object in the six
' compared fields.
Imports BriviLio.Valor.Comum
Public Class ConferenciaDeColetaDeSangriaBO
	Private _cdPessoaUsuaria As Int32
	Private _dsObservacao As String
	Private _dtConferenciaDeColetaDeSangria As DateTime
	Private _icSincronizado As Boolean
	Private _noColetaDeSangria As Int32
	Private _noLanCcBancaria As Int32
	Private _dtColetaSangria As DateTime
	Private _noCheckSum As Int32
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag: set by the change-tracked setters, cleared only at the end of _consultar, and
	''' read through FoiAtualizado.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False

	''' <summary>
	''' Only code in the same assembly can create the object, and it must supply the database
	''' context that every DAL call here receives.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Public Property CdPessoaUsuaria() As Int32
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal value As Int32)
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsObservacao() As String
		Get
			Return _dsObservacao
		End Get
		Set(ByVal value As String)
			' The VB string comparison treats Nothing and an empty string as equal, so switching
			' between them does not raise the dirty flag.
			If _dsObservacao <> value Then
				_dsObservacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtConferenciaDeColetaDeSangria() As DateTime
		Get
			Return _dtConferenciaDeColetaDeSangria
		End Get
		Set(ByVal value As DateTime)
			If _dtConferenciaDeColetaDeSangria <> value Then
				_dtConferenciaDeColetaDeSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(ByVal value As Boolean)
			If _icSincronizado <> value Then
				_icSincronizado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoColetaDeSangria() As Int32
		Get
			Return _noColetaDeSangria
		End Get
		Set(ByVal value As Int32)
			If _noColetaDeSangria <> value Then
				_noColetaDeSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoLanCcBancaria() As Int32
		Get
			Return _noLanCcBancaria
		End Get
		Set(ByVal value As Int32)
			If _noLanCcBancaria <> value Then
				_noLanCcBancaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtColetaSangria() As DateTime
		Get
			Return _dtColetaSangria
		End Get
		Set(ByVal value As DateTime)
			If _dtColetaSangria <> value Then
				_dtColetaSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike the record fields above, this setter and the next two never raise the dirty flag.
	''' </summary>
	Public Property NoCheckSum() As Int32
		Get
			Return _noCheckSum
		End Get
		Set(value As Int32)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	Public Property IcSincronizando As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(ByVal value As Boolean)
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Writes the backing fields directly, so the dirty flag, NoEdicaoObjeto and IcSincronizando
	''' keep their current values.
	''' </summary>
	Public Sub Limpar()
		_cdPessoaUsuaria = 0
		_dsObservacao = String.Empty
		_dtConferenciaDeColetaDeSangria = Date.MinValue
		_icSincronizado = False
		_noColetaDeSangria = 0
		_noLanCcBancaria = 0
		_dtColetaSangria = Date.MinValue
		_noCheckSum = 0
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

	''' <summary>
	''' Both key parts must be non-zero, otherwise it throws before any database access.
	''' </summary>
	Friend Sub _consultar()
		If (CdPessoaUsuaria = 0 OrElse NoColetaDeSangria = 0) Then
			Throw new Exception("Erro na consulta da ConferenciaDeColetaDeSangria, não foi informado o código para pesquisa")
		End If

		Dim dal As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL()
		Dim dr As System.Data.Common.DbDataReader = Nothing
    Try
			dr = dal._consultar(BDados, CdPessoaUsuaria, NoColetaDeSangria)
			' Only the first row is read. If no row comes back, every property keeps its previous
			' value.
			If dr.Read Then
				If (dr("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
					' Assigning through the properties raises the dirty flag on each change, which
					' is why the flag is cleared after the whole read.
					CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
				Else
					CdPessoaUsuaria = 0
				End If
				If (dr("Ds_Observacao") IsNot DBNull.Value) Then
					DsObservacao = dr("Ds_Observacao")
				Else
					DsObservacao = String.Empty
				End If
				If (dr("Dt_ConferenciaDeColetaDeSangria") IsNot DBNull.Value) Then
					DtConferenciaDeColetaDeSangria = dr("Dt_ConferenciaDeColetaDeSangria")
				Else
					DtConferenciaDeColetaDeSangria = Date.MinValue
				End If
				If (dr("Ic_Sincronizado") IsNot DBNull.Value) Then
					IcSincronizado = dr("Ic_Sincronizado")
				Else
					IcSincronizado = False
				End If
				If (dr("No_ColetaDeSangria") IsNot DBNull.Value) Then
					NoColetaDeSangria = dr("No_ColetaDeSangria")
				Else
					NoColetaDeSangria = 0
				End If
				If (dr("No_LanCcBancaria") IsNot DBNull.Value) Then
					NoLanCcBancaria = dr("No_LanCcBancaria")
				Else
					NoLanCcBancaria = 0
				End If
				If (dr("No_CheckSum") IsNot DBNull.Value) Then
					NoCheckSum = dr("No_CheckSum")
				Else
					NoCheckSum = 0
				End If
			End If
			' The flag is reset even when no row was found, so the loaded state counts as
			' unchanged.
			_icFoiAtualizado = False
		Catch Ex As Exception
			Throw Ex
		Finally
			' The reader is closed on both success and failure, so the connection is not left with
			' an open reader.
			If (dr IsNot Nothing) Then dr.Close()
		End Try
	End Sub

	Friend Sub _salvar()
		Try
			' Incluir and Alterar are honored as they are. For any other edit mode, an existence
			' check on the key decides, making this an upsert.
			If Me.NoEdicaoObjeto = enumerador.TipoEdicao.Incluir Then
				_incluir()
			ElseIf NoEdicaoObjeto = enumerador.TipoEdicao.Alterar Then
				_alterar()
			Else
				Dim dal As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL()
        If (dal._existe(BDados, CdPessoaUsuaria, NoColetaDeSangria)) Then
          _alterar()
				Else
					_incluir()
				End If
			End If
		Catch Ex As Exception
			Throw Ex
		End Try
	End Sub

	Friend Function _incluir() As Int32
		Try
			Dim dal As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL()
			_validar()
			dal._incluir( BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _alterar()
		Try
			_validar()
			Dim dal As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL()
			' If the stored row already matches, no update is sent. For example, when only
			' NoCheckSum changed, _alterar writes nothing.
			If _registroFoiAlterado() Then
				dal._alterar( BDados, Me)
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try
			Dim dal As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL()
			dal._excluir( BDados, CdPessoaUsuaria, NoColetaDeSangria)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _registroFoiAlterado() As Boolean
		' Reloads a copy rather than this object, so the caller's in-memory values are not
		' overwritten by the stored ones.
		Dim objetoTemp As ConferenciaDeColetaDeSangriaBO = _clonarObjeto()
		objetoTemp._consultar()
		' If the key has no stored row, the copy keeps the copied values and compares equal, so
		' _alterar skips the update.
		Return Not _objetoEIgual(objetoTemp)
	End Function

	''' <summary>
	''' Copies only the key and the four compared fields. NoCheckSum, DtColetaSangria and the edit
	''' and sync flags are left at their defaults.
	''' </summary>
	Friend Function _clonarObjeto() As ConferenciaDeColetaDeSangriaBO
		Dim obj As New ConferenciaDeColetaDeSangriaBO(BDados)
		With obj
			.CdPessoaUsuaria = CdPessoaUsuaria
			.DsObservacao = DsObservacao
			.DtConferenciaDeColetaDeSangria = DtConferenciaDeColetaDeSangria
			.IcSincronizado = IcSincronizado
			.NoColetaDeSangria = NoColetaDeSangria
			.NoLanCcBancaria = NoLanCcBancaria
		End With
		Return obj
	End Function

	''' <summary>
	''' Compares exactly the six fields that _clonarObjeto copies and _consultar loads. NoCheckSum
	''' and DtColetaSangria never count as a change.
	''' </summary>
	Friend Function _objetoEIgual(ByVal ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO) As Boolean
		With ConferenciaDeColetaDeSangriaBO
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
			If .DsObservacao <> DsObservacao Then Return False
			If .DtConferenciaDeColetaDeSangria <> DtConferenciaDeColetaDeSangria Then Return False
			If .IcSincronizado <> IcSincronizado Then Return False
			If .NoColetaDeSangria <> NoColetaDeSangria Then Return False
			If .NoLanCcBancaria <> NoLanCcBancaria Then Return False
		End With
		Return True
	End Function

	Private Function _consultarIdentificadorConferenciaDeColetaDeSangria(ByRef dal As IConferenciaDeColetaDeSangriaDAL) As Int32
		Return dal._consultarIdentificador( BDados)
	End Function

	Private Sub _validar()
		Dim dal As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL()
		Dim listExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
		Dim icErro As Boolean = False

		' While a synchronization is running, validation is skipped entirely.
		If IcSincronizando Then
			Exit Sub
		End If

		If icErro Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoColetaDeSangria.ToString()), Nothing, listExceptionValidacaoVO)
		End If
	End Sub
End Class
