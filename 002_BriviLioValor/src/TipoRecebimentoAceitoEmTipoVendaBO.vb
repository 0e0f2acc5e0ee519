' Holds one TipoRecebimentoAceitoEmTipoVenda link record, identified by the three-part key
' CdPessoaUsuaria, CdTipoRecebimento and CdTipoVenda, and moves it to and from the database
' through a DAL from FabricaDeDados using the shared BancoDeDados. The DAL lookup, existence check
' and delete shown here each receive all three key values. _salvar picks insert or update by
' NoEdicaoObjeto or by whether the key exists. _alterar writes only after a fresh read of the
' stored row shows a difference in the key or IcSincronizado. _icFoiAtualizado records edits made
' through the key and IcSincronizado setters and is cleared after each load.
Imports System.Data.Common

Public Class TipoRecebimentoAceitoEmTipoVendaBO

	Private _cdPessoaUsuaria As Integer
	''' <summary>
	''' Byte, so the code ranges from 0 to 255, and a stored value outside that range makes the
	''' CType conversion in _consultar throw.
	''' </summary>
	Private _cdTipoRecebimento As Byte
	Private _cdTipoVenda As Integer
	''' <summary>
	''' Stored flag that belongs to the record and to its equality check, unlike IcSincronizando,
	''' which only controls validation.
	''' </summary>
	Private _icSincronizado As Boolean
	''' <summary>
	''' Checksum from the last read; it plays no part in the equality check in _objetoEIgual.
	''' </summary>
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Raised by any of the four data setters on a real change and cleared at the end of
	''' _consultar.
	''' </summary>
	Private _icFoiAtualizado As Boolean

	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Public Property CdPessoaUsuaria() As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal value As Integer)
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoRecebimento() As Byte
		Get
			Return _cdTipoRecebimento
		End Get
		Set(ByVal value As Byte)
			If _cdTipoRecebimento <> value Then
				_cdTipoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoVenda() As Integer
		Get
			Return _cdTipoVenda
		End Get
		Set(ByVal value As Integer)
			If _cdTipoVenda <> value Then
				_cdTipoVenda = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(ByVal value As Boolean)
			' Boolean comparison follows the same rule, so setting True over True leaves the flag
			' alone.
			If _icSincronizado <> value Then
				_icSincronizado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Integer)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	Public Property IcSincronizando() As Boolean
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
	''' Writes the fields directly, so the change flag keeps its value; Nothing gives 0 for the
	''' numbers and False for IcSincronizado.
	''' </summary>
	Public Sub Limpar()
		_cdPessoaUsuaria = Nothing
		_cdTipoRecebimento = Nothing
		_cdTipoVenda = Nothing
		_icSincronizado = Nothing
		_noCheckSum = Nothing
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Friend Sub _consultar()

		' Each part of the key must be non-zero; with CdTipoVenda 0 the call throws even when the
		' other two parts are set.
		If CdPessoaUsuaria = 0 OrElse _
		    CdTipoRecebimento = 0 OrElse _
		    CdTipoVenda = 0 Then
			Throw New Exception("Erro na consulta da TipoRecebimentoAceitoEmTipoVenda, não foi informado o código para pesquisa")
		End If

		Dim _tiporecebimentoaceitoemtipovendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()
		Dim _reader As DbDataReader = Nothing

		Try

			_reader = _tiporecebimentoaceitoemtipovendaDAL._consultar(BDados, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

			' At most one row is read; when the key has no row, the current values stay and the
			' flag is still cleared.
			If _reader.Read Then

				If Not _reader("Cd_PessoaUsuaria") Is DBNull.Value Then
					CdPessoaUsuaria = CType(_reader("Cd_PessoaUsuaria"), Integer)
				Else
					CdPessoaUsuaria = Nothing
				End If

				If Not _reader("Cd_TipoRecebimento") Is DBNull.Value Then
					CdTipoRecebimento = CType(_reader("Cd_TipoRecebimento"), Byte)
				Else
					CdTipoRecebimento = Nothing
				End If

				If Not _reader("Cd_TipoVenda") Is DBNull.Value Then
					CdTipoVenda = CType(_reader("Cd_TipoVenda"), Integer)
				Else
					CdTipoVenda = Nothing
				End If

				If Not _reader("Ic_Sincronizado") Is DBNull.Value Then
					IcSincronizado = CType(_reader("Ic_Sincronizado"), Boolean)
				Else
					' Nothing for a Boolean is False, so a null Ic_Sincronizado reads as not
					' synchronized.
					IcSincronizado = Nothing
				End If

				If Not _reader("No_CheckSum") Is DBNull.Value Then
					NoCheckSum = CType(_reader("No_CheckSum"), Integer)
				Else
					NoCheckSum = Nothing
				End If

			End If

			' Resetting after the property writes marks the object as in step with the database.
			_icFoiAtualizado = False


		Catch ex As Exception
			Throw ex
		Finally
			If Not _reader Is Nothing Then
				_reader.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar()

		Try

			' Explicit modes go straight to insert or update; any other mode asks the DAL whether
			' the three-part key already exists.
			If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo Then
				_incluir()
			ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
				_alterar()
			Else
				Dim _tiporecebimentoaceitoemtipovendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()
				If _tiporecebimentoaceitoemtipovendaDAL._existe(BDados, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda) Then
					_alterar()
				Else
					_incluir()
				End If
			End If


		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _incluir() As Integer
		Try

			Dim _tiporecebimentoaceitoemtipovendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()

			' Validation precedes the insert, so a raised validation error stops the row from
			' being written.
			_validar()

			_tiporecebimentoaceitoemtipovendaDAL._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _alterar()
		Try

			_validar()

			Dim _tiporecebimentoaceitoemtipovendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()
			' An update is sent only when the stored row differs; for example, flipping
			' IcSincronizado from False to True makes the two unequal and triggers the write.
			If _registroFoiAlterado() Then
				_tiporecebimentoaceitoemtipovendaDAL._alterar(BDados, Me)
			End If

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try

			Dim _tiporecebimentoaceitoemtipovendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()
			' The DAL receives the full three-part key rather than the object itself.
			_tiporecebimentoaceitoemtipovendaDAL._excluir(BDados, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)


		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _registroFoiAlterado() As Boolean
		' The clone takes the current key so that _consultar fetches the same stored row; when
		' that row exists, its copied IcSincronizado is replaced by the stored value.
		Dim _tiporecebimentoaceitoemtipovendaOLD As TipoRecebimentoAceitoEmTipoVendaBO = _clonarObjeto()
		_tiporecebimentoaceitoemtipovendaOLD._consultar()

		Return Not _objetoEIgual(_tiporecebimentoaceitoemtipovendaOLD)

	End Function

	Friend Function _clonarObjeto() As TipoRecebimentoAceitoEmTipoVendaBO
		Dim _tiporecebimentoaceitoemtipovendaNEW As New TipoRecebimentoAceitoEmTipoVendaBO(BDados)

		With _tiporecebimentoaceitoemtipovendaNEW

			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTipoRecebimento = CdTipoRecebimento
			.CdTipoVenda = CdTipoVenda
			.IcSincronizado = IcSincronizado

		End With

		Return _tiporecebimentoaceitoemtipovendaNEW
	End Function

	''' <summary>
	''' Compares the three key parts and IcSincronizado; NoCheckSum, edit mode and sync state are
	''' ignored.
	''' </summary>
	Friend Function _objetoEIgual(ByVal TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO) As Boolean
		With TipoRecebimentoAceitoEmTipoVendaBO
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then
				Return False
			ElseIf .CdTipoRecebimento <> CdTipoRecebimento Then
				Return False
			ElseIf .CdTipoVenda <> CdTipoVenda Then
				Return False
			ElseIf .IcSincronizado <> IcSincronizado Then
				Return False
			Else
				Return True
			End If
		End With

	End Function

	''' <summary>
	''' Delegates to the DAL with the shared BancoDeDados and returns its Integer result unchanged.
	''' </summary>
	Private Function _consultarIdentificadorTipoRecebimentoAceitoEmTipoVenda(ByRef dal As ITipoRecebimentoAceitoEmTipoVendaDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	Private Sub _validar()

		Dim _tiporecebimentoaceitoemtipovendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()
		Dim _listaVO As New List(Of ExceptionValidacaoVO)
		Dim _encontrouErroValidacao As Boolean = Nothing

		' During sync, validation is bypassed entirely.
		If IcSincronizando Then
			Exit Sub
		End If

		' An ErroValidacaoException, carrying the collected _listaVO and CdTipoVenda in its
		' message, is raised only when _encontrouErroValidacao is True.
		If _encontrouErroValidacao Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdTipoVenda.ToString), Nothing, _listaVO)
		End If

	End Sub

End Class
