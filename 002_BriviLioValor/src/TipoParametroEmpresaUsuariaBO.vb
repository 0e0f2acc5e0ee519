' Holds one TipoParametroEmpresaUsuaria record in memory and moves it to and from the database
' through a DAL from FabricaDeDados, passing the shared BancoDeDados on each call. _consultar
' fills the fields from the row keyed by CdTipoParametroEmpresaUsuaria. _salvar routes to _incluir
' or _alterar by NoEdicaoObjeto or, failing that, by asking the DAL whether the key exists.
' _alterar checks the checksum, then writes only when a fresh read of the stored row differs from
' the current values. _icFoiAtualizado tracks edits made through the key and name setters.
Imports System.Data.Common

Public Class TipoParametroEmpresaUsuariaBO

	Private _conexao As DbConnection
	''' <summary>
	''' Key of the record; _consultar refuses to run while it is 0.
	''' </summary>
	Private _cdTipoParametroEmpresaUsuaria As Integer
	Private _nmTipoParametroEmpresaUsuaria As String
	''' <summary>
	''' Checksum as last read from the row; _validar compares it with the stored value before an
	''' alteration.
	''' </summary>
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Set by the key and name setters on a real change and cleared by _consultar; read through
	''' FoiAtualizado.
	''' </summary>
	Private _icFoiAtualizado As Boolean

	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Public Property CdTipoParametroEmpresaUsuaria() As Integer
		Get
			Return _cdTipoParametroEmpresaUsuaria
		End Get
		Set(ByVal value As Integer)
			' The flag moves only on a real change, so assigning 5 over 5 leaves it False.
			If _cdTipoParametroEmpresaUsuaria <> value Then
				_cdTipoParametroEmpresaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmTipoParametroEmpresaUsuaria() As String
		Get
			Return _nmTipoParametroEmpresaUsuaria
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and String.Empty as equal, so assigning "" over
			' Nothing does not set the flag.
			If _nmTipoParametroEmpresaUsuaria <> value Then
				_nmTipoParametroEmpresaUsuaria = value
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
	''' Fields are written directly, bypassing the setters, so _icFoiAtualizado keeps its current
	''' value; NoEdicaoObjeto and IcSincronizando are untouched.
	''' </summary>
	Public Sub Limpar()
		_cdTipoParametroEmpresaUsuaria = Nothing
		_nmTipoParametroEmpresaUsuaria = String.Empty
		_noCheckSum = Nothing
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Friend Sub _consultar()

		' A zero key cannot identify a row, so the lookup is refused before any DAL is created.
		If CdTipoParametroEmpresaUsuaria = 0 Then
			Throw New Exception("Erro na consulta da TipoParametroEmpresaUsuaria, não foi informado o código para pesquisa")
		End If

		Dim _tipoparametroempresausuariaDAL As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
		Dim _reader As DbDataReader = Nothing

		Try

			_reader = _tipoparametroempresausuariaDAL._consultar(BDados, CdTipoParametroEmpresaUsuaria, "")

			' Only the first row is read; when there is none, the fields keep their prior values.
			If _reader.Read Then

				' DBNull columns map to 0 or String.Empty instead of leaving the previous values
				' in place.
				If Not _reader("Cd_TipoParametroEmpresaUsuaria") Is DBNull.Value Then
					CdTipoParametroEmpresaUsuaria = CType(_reader("Cd_TipoParametroEmpresaUsuaria"), Integer)
				Else
					CdTipoParametroEmpresaUsuaria = Nothing
				End If

				If Not _reader("Nm_TipoParametroEmpresaUsuaria") Is DBNull.Value Then
					NmTipoParametroEmpresaUsuaria = CType(_reader("Nm_TipoParametroEmpresaUsuaria"), String)
				Else
					NmTipoParametroEmpresaUsuaria = String.Empty
				End If

				If Not _reader("No_CheckSum") Is DBNull.Value Then
					NoCheckSum = CType(_reader("No_CheckSum"), Integer)
				Else
					NoCheckSum = Nothing
				End If

			End If

			' The setters above may have raised the flag; clearing it after the load marks the
			' object as matching the database.
			_icFoiAtualizado = False


		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed even when reading throws, so it is not left open on the
			' connection.
			If Not _reader Is Nothing Then
				_reader.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar()

		Try

			' An explicit edit mode wins; any other mode falls back to an existence check on the
			' key.
			If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluindo Then
				_incluir()
			ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then
				_alterar()
			Else
				Dim _tipoparametroempresausuariaDAL As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
				' In this branch NoEdicaoObjeto is not Alterando, so _validar skips its checksum
				' comparison.
				If _tipoparametroempresausuariaDAL._existe(BDados, CdTipoParametroEmpresaUsuaria) Then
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

			Dim _tipoparametroempresausuariaDAL As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()

			' Validation runs before the insert, so a failed check leaves the table untouched.
			_validar()

			_tipoparametroempresausuariaDAL._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _alterar()
		Try

			_validar()

			Dim _tipoparametroempresausuariaDAL As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
			' Skips the update when the stored row already holds the same key and name; for
			' example, a save with no edits sends nothing.
			If _registroFoiAlterado() Then
				_tipoparametroempresausuariaDAL._alterar(BDados, Me)
			End If

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try

			Dim _tipoparametroempresausuariaDAL As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
			_tipoparametroempresausuariaDAL._excluir(BDados, CdTipoParametroEmpresaUsuaria)


		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _registroFoiAlterado() As Boolean
		' The clone carries only key and name; _consultar then overwrites them with the stored
		' row, so the comparison is current values against database values.
		Dim _tipoparametroempresausuariaOLD As TipoParametroEmpresaUsuariaBO = _clonarObjeto()
		' Throws if the key is 0, because _consultar requires a key.
		_tipoparametroempresausuariaOLD._consultar()

		Return Not _objetoEIgual(_tipoparametroempresausuariaOLD)

	End Function

	Friend Function _clonarObjeto() As TipoParametroEmpresaUsuariaBO
		Dim _tipoparametroempresausuariaNEW As New TipoParametroEmpresaUsuariaBO(BDados)

		With _tipoparametroempresausuariaNEW

			.CdTipoParametroEmpresaUsuaria = CdTipoParametroEmpresaUsuaria
			.NmTipoParametroEmpresaUsuaria = NmTipoParametroEmpresaUsuaria

		End With

		Return _tipoparametroempresausuariaNEW
	End Function

	''' <summary>
	''' Compares key and name only; checksum, edit mode and sync state never make two objects
	''' unequal.
	''' </summary>
	Friend Function _objetoEIgual(ByVal TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO) As Boolean
		With TipoParametroEmpresaUsuariaBO
			If .CdTipoParametroEmpresaUsuaria <> CdTipoParametroEmpresaUsuaria Then
				Return False
			ElseIf .NmTipoParametroEmpresaUsuaria <> NmTipoParametroEmpresaUsuaria Then
				Return False
			Else
				Return True
			End If
		End With

	End Function

	Private Function _consultarIdentificadorTipoParametroEmpresaUsuaria(ByRef dal As ITipoParametroEmpresaUsuariaDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	Private Sub _validar()

		Dim _tipoparametroempresausuariaDAL As ITipoParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarTipoParametroEmpresaUsuariaDAL()
		Dim _listaVO As New List(Of ExceptionValidacaoVO)
		Dim _encontrouErroValidacao As Boolean = Nothing

		' While syncing, all checks are skipped, including the checksum comparison.
		If IcSincronizando Then
			Exit Sub
		End If


		Dim _aux As Integer

		'ALTERAÇÃO - verificando checksum
		If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterando Then

			' Example: the object was read with NoCheckSum 7 and another save moved the stored
			' checksum to 8; 8 differs from 7, so the alteration is rejected until the record is
			' read again.
			_aux = _tipoparametroempresausuariaDAL._obterNoCheckSum(BDados, CdTipoParametroEmpresaUsuaria)

			If _aux <> NoCheckSum Then
				_listaVO.Add(New ExceptionValidacaoVO("CdTipoParametroEmpresaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				_encontrouErroValidacao = True
			End If

		End If

		If _encontrouErroValidacao Then
			' All collected messages travel in _listaVO, keyed by property name, with the record
			' key in the message text.
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdTipoParametroEmpresaUsuaria.ToString), Nothing, _listaVO)
		End If

	End Sub

End Class
