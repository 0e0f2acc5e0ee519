' Holds one deactivated-tank record in memory, keyed by CdPessoaUsuaria, DtDesativacao and
' NoTanque, and moves it to and from the database through the ITanqueDesativadoDAL built by
' FabricaDeDados. The data setters mark the object as changed only when a value really differs,
' and _consultar clears that mark after loading a row. _salvar picks insert or update from
' NoEdicaoObjeto, or from an existence check by key when neither mode is set, and both paths run
' _validar first. An update is sent only when a fresh copy read from the database differs in the
' compared fields, and under ALTERACAO the stored NoCheckSum must still match the one loaded
' earlier.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Excecoes
Imports BriviLio.Valor.Comum.Classes.VO

Public Class TanqueDesativadoBO

#Region "Atributos"
	Private _cdPessoaUsuaria As Integer
	Private _cdProduto As Integer
	Private _cdSisTubulacao As Byte
	Private _dtDesativacao As Date
	Private _icSincronizado As Boolean
	Private _noTanque As Integer
	Private _qtCapacidade As Decimal
	Private _nmProduto As String
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag raised by the data setters when a value actually changes; FoiAtualizado reads it
	''' and _consultar sets it back to False after loading.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Integer
#End Region

#Region "Construtor"
	''' <summary>
	''' cria um novo objeto de Tanque
	''' </summary>
	''' <param name="BDados">Conexão com o banco de dados</param>
	Friend Sub New(ByRef BDados As BancoDeDados)
		' Keeps the caller's BancoDeDados reference; every DAL call below receives it through the
		' BDados property, and DefinirBDados can replace it later.
		_BDados = BDados
	End Sub

#End Region

#Region "Propriedades"
	''' <summary>
	''' atributo de mapeamento para o campo CdPessoaUsuaria
	''' </summary>
	''' <value>Código</value>
	Public Property CdPessoaUsuaria As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal value As Integer)
			' Assigning the value already held leaves _icFoiAtualizado alone, so reloading
			' identical data does not count as an edit.
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo CdProduto
	''' </summary>
	''' <value>Código</value>
	Public Property CdProduto As Integer
		Get
			Return _cdProduto
		End Get
		Set(ByVal value As Integer)
			If _cdProduto <> value Then
				_cdProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo CdSisTubulacao
	''' </summary>
	''' <value>Código</value>
	Public Property CdSisTubulacao As Byte
		Get
			Return _cdSisTubulacao
		End Get
		Set(ByVal value As Byte)
			If _cdSisTubulacao <> value Then
				_cdSisTubulacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo DtDesativacao
	''' </summary>
	''' <value>Data</value>
	Public Property DtDesativacao As Date
		Get
			Return _dtDesativacao
		End Get
		Set(ByVal value As Date)
			If _dtDesativacao <> value Then
				_dtDesativacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo IcSincronizado
	''' </summary>
	''' <value>Código</value>
	Public Property IcSincronizado As Boolean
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

	''' <summary>
	''' atributo de mapeamento para o campo NoTanque
	''' </summary>
	''' <value>Código</value>
	Public Property NoTanque As Integer
		Get
			Return _noTanque
		End Get
		Set(ByVal value As Integer)
			If _noTanque <> value Then
				_noTanque = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo QtCapacidade
	''' </summary>
	''' <value>Quantidade</value>
	Public Property QtCapacidade As Decimal
		Get
			Return _qtCapacidade
		End Get
		Set(ByVal value As Decimal)
			If _qtCapacidade <> value Then
				_qtCapacidade = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo NmProduto
	''' </summary>
	''' <value>Nome</value>
	Public Property NmProduto As String
		Get
			Return _nmProduto
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and an empty string as equal, so switching
			' between the two does not raise the dirty flag.
			If _nmProduto <> value Then
				_nmProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' atributo de mapeamento para o campo NoCheckSum
	''' </summary>
	''' <value>Código</value>
	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Integer)
			' Unlike the data fields, NoCheckSum does not raise the dirty flag; it is the version
			' value _validar compares with the database under ALTERACAO.
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Enumerador.TipoEdicao)
			' Decides the path taken by _salvar and whether _validar checks NoCheckSum; setting it
			' does not mark the object as changed.
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' guarda o estado do flag se o objeto está sendo sincronizando
	''' </summary>
	''' <returns>True = está sincronizando</returns>
	Public Property IcSincronizando As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			' When True, _validar returns at once, so the required-field and NoCheckSum checks are
			' all skipped.
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property


#End Region


#Region "Métodos"

	''' <summary>
	''' método para limpar os atributos do objeto
	''' </summary>
	Public Sub Limpar()
		' Writes the fields directly instead of through the properties, so _icFoiAtualizado keeps
		' its value; NoEdicaoObjeto, IcSincronizando and the BDados reference are not reset.
		_cdPessoaUsuaria = 0
		_cdProduto = 0
		_cdSisTubulacao = 0
		' Nothing on a Date gives its default value, which _consultar treats as a missing key
		' part.
		_dtDesativacao = Nothing
		_icSincronizado = False
		_noTanque = 0
		_qtCapacidade = 0
		_nmProduto = String.Empty
		_noCheckSum = 0
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function


	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Friend Sub _consultar()
		' Every key part must be set: a zero CdPessoaUsuaria or NoTanque, or a DtDesativacao still
		' at the Date default, raises an exception before any database access.
		If Not CdPessoaUsuaria <> 0 OrElse Not DtDesativacao <> Nothing OrElse NoTanque = 0 Then
			Throw New Exception("Erro na consulta da TanqueDesativado, não foi informado o código para pesquisa")
		End If

		Dim it As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL
		Dim dr As DbDataReader = Nothing
		Try
			dr = it._consultar(BDados, CdPessoaUsuaria, DtDesativacao, NoTanque)
			' Only the first row is used; if no row comes back, the object keeps the values it
			' already had.
			If dr.Read Then
				' Each column goes through its property, with DBNull mapped to zero, False, the
				' Date default or an empty string; these setters raise the dirty flag, which is
				' why it is cleared below.
				If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = 0
				If Not dr("Cd_Produto") Is DBNull.Value Then CdProduto = dr("Cd_Produto") Else CdProduto = 0
				If Not dr("Cd_SisTubulacao") Is DBNull.Value Then CdSisTubulacao = dr("Cd_SisTubulacao") Else CdSisTubulacao = 0
				If Not dr("Dt_Desativacao") Is DBNull.Value Then DtDesativacao = dr("Dt_Desativacao") Else DtDesativacao = Nothing
				If Not dr("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = False
				If Not dr("No_Tanque") Is DBNull.Value Then NoTanque = dr("No_Tanque") Else NoTanque = 0
				If Not dr("Qt_Capacidade") Is DBNull.Value Then QtCapacidade = dr("Qt_Capacidade") Else QtCapacidade = 0
				If Not dr("Nm_Produto") Is DBNull.Value Then NmProduto = dr("Nm_Produto") Else NmProduto = String.Empty
				If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
			End If
			' Cleared whether or not a row was found, so after a lookup the object always counts
			' as unchanged.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader on every exit, including when the lookup or a column conversion
			' throws.
			If Not dr Is Nothing Then dr.Close()
		End Try
	End Sub

	Friend Sub _salvar()
		Try
			If NoEdicaoObjeto = Enumerador.TipoEdicao.INCLUSAO Then
				_incluir()
			ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO Then
				_alterar()
			Else
				' With no explicit mode, existence of the key decides; this route reaches _alterar
				' without NoEdicaoObjeto being ALTERACAO, so _validar skips the NoCheckSum
				' comparison.
				Dim it As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL
				If it._existe(BDados, CdPessoaUsuaria, DtDesativacao, NoTanque) Then
					_alterar()
				Else
					_incluir()
				End If
			End If
			Return
		Catch ex As Exception
			Throw ex
		End Try
	End Sub


	''' <summary>
	''' efetua a inclusão da Tanque no banco de dados
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim it As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL
			' Validation runs before the DAL insert, so a zero CdPessoaUsuaria or NoTanque stops
			' it with ErroValidacaoException.
			_validar()
			it._incluir(BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Efetua a alteração da Tanque
	''' </summary>
	Friend Function _alterar()
		Try
			_validar()
			Dim it As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL
			' Skips the write when the stored row matches on the compared fields; for example,
			' changing only NmProduto leaves the comparison equal and nothing is sent.
			If _registroFoiAlterado() Then
				it._alterar(BDados, Me)
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try
			Dim itD As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL
			' Deletes by the three key values only; the other fields play no part.
			itD._excluir(BDados, CdPessoaUsuaria, DtDesativacao, NoTanque)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _registroFoiAlterado() As Boolean
		' Copies the key into a new object and reloads it from the database. If the key is not
		' found the copy keeps the copied values, compares equal, and no update is sent; if
		' DtDesativacao is at the Date default, the copy's _consultar throws.
		Dim obj As TanqueDesativadoBO = _clonarObjeto()
		obj._consultar()
		Return Not _objetoEIgual(obj)
	End Function

	''' <summary>
	''' The copy shares this object's BancoDeDados and takes the key and the compared data fields,
	''' but not NmProduto or NoCheckSum.
	''' </summary>
	Friend Function _clonarObjeto() As TanqueDesativadoBO
		Dim obj As New TanqueDesativadoBO(BDados)
		With obj
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdProduto = Me.CdProduto
			.CdSisTubulacao = Me.CdSisTubulacao
			.DtDesativacao = Me.DtDesativacao
			.IcSincronizado = Me.IcSincronizado
			.NoTanque = Me.NoTanque
			.QtCapacidade = Me.QtCapacidade
		End With
		Return obj
	End Function

	''' <summary>
	''' Checks the seven fields copied by _clonarObjeto and returns False at the first difference.
	''' </summary>
	Friend Function _objetoEIgual(ByVal TanqueDesativadoBO As TanqueDesativadoBO) As Boolean
		With TanqueDesativadoBO
			If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
			If .CdProduto <> CdProduto Then Return False
			If .CdSisTubulacao <> CdSisTubulacao Then Return False
			If .DtDesativacao <> DtDesativacao Then Return False
			If .IcSincronizado <> IcSincronizado Then Return False
			If .NoTanque <> NoTanque Then Return False
			If .QtCapacidade <> QtCapacidade Then Return False
			Return True
		End With
	End Function


	Private Function _consultarIdentificadorTanqueDesativado(ByRef dal As ITanqueDesativadoDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	Private Sub _validar()
		Dim dal As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL
		Dim listaErr As New List(Of ExceptionValidacaoVO)
		Dim achouErro As Boolean = False
		Dim noCheckSumTemp As Integer

		If IcSincronizando Then
			Exit Sub
		End If

		' Stale-read check: the stored NoCheckSum must equal the one loaded by _consultar; for
		' example, loaded 5 but stored 6 adds the error and blocks the update.
		If NoEdicaoObjeto = Enumerador.TipoEdicao.ALTERACAO Then
			'preposição lógica, valida
			noCheckSumTemp = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, DtDesativacao, NoTanque)
			If noCheckSumTemp <> NoCheckSum Then
				listaErr.Add(New ExceptionValidacaoVO("NoTanque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				achouErro = True
			End If
		End If
		' Errors are gathered so one ErroValidacaoException carries every failed field;
		' DtDesativacao is not checked here.
		If CdPessoaUsuaria = 0 Then listaErr.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório")) : achouErro = True
		If NoTanque = 0 Then listaErr.Add(New ExceptionValidacaoVO("NoTanque", "Obrigatório")) : achouErro = True

		If achouErro = True Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da Tanque Desativado {0}", NoTanque.ToString), Nothing, listaErr)
		End If
	End Sub

#End Region

End Class
