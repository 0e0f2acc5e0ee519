' Holds one Haver record, identified by the pair CdHaver and CdPessoaUsuaria, and stores it
' through an IHaverDAL from FabricaDeDados on the BancoDeDados given at construction. The data
' property setters record real changes in _icFoiAtualizado, and _consultar clears that flag after
' loading a row. _salvar picks _incluir or _alterar from NoEdicaoObjeto; when it is neither, the
' DAL's _existe check decides. _alterar writes only when a clone reloaded from the database
' differs from this object. _validar rejects stale edits by comparing NoCheckSum with the stored
' value, unless IcSincronizando is set.
Imports BriviLio.Valor.Comum

Public Class HaverBO

#Region " DECLARAÇÃO DE PROPRIEDADES "

	Private _cdHaver As Integer

	Private _cdPessoaUsuaria As Integer

	Private _dsHaver As String

	Private _dtHaver As Date

	Private _icHaverLiquidado As Boolean

	Private _icSincronizado As Boolean

	Private _noRecebimentoEmitido As Integer

	Private _noRecebimentoRecebido As Integer

	Private _vlHaver As Decimal

	''' <summary>
	''' Loaded by _consultar and compared with the database value in _validar on Alteracao; its
	''' setter never marks _icFoiAtualizado.
	''' </summary>
	Private _noCheckSum As Integer

	Private _noEdicaoObjeto As Enumerador.TipoEdicao

	Private _icSincronizando As Boolean

	Private _BDados As BancoDeDados

	''' <summary>
	''' Set only by the data property setters when a value really changes, and cleared at the end of
	''' _consultar; Limpar writes the fields directly, so it leaves this flag as it was.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Integer

#End Region

	''' <summary>
	''' BDados is kept and passed to every DAL call and to clones made by _clonarObjeto.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub


#Region " PROPRIEDADES PÚBLICAS "

	Public Property CdHaver As Integer
		Get
			Return _cdHaver
		End Get
		Set(value As Integer)
			If _cdHaver <> value Then
				_cdHaver = value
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

	Public Property DsHaver As String
		Get
			Return _dsHaver
		End Get
		Set(value As String)
			' VB string comparison treats Nothing and "" as equal, so setting "" over Nothing does
			' not mark the object as changed.
			If _dsHaver <> value Then
				_dsHaver = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtHaver As Date
		Get
			Return _dtHaver
		End Get
		Set(value As Date)
			If _dtHaver <> value Then
				_dtHaver = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcHaverLiquidado As Boolean
		Get
			Return _icHaverLiquidado
		End Get
		Set(value As Boolean)
			If _icHaverLiquidado <> value Then
				_icHaverLiquidado = value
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

	Public Property NoRecebimentoEmitido As Integer
		Get
			Return _noRecebimentoEmitido
		End Get
		Set(value As Integer)
			If _noRecebimentoEmitido <> value Then
				_noRecebimentoEmitido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoRecebimentoRecebido As Integer
		Get
			Return _noRecebimentoRecebido
		End Get
		Set(value As Integer)
			If _noRecebimentoRecebido <> value Then
				_noRecebimentoRecebido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlHaver As Decimal
		Get
			Return _vlHaver
		End Get
		Set(value As Decimal)
			If _vlHaver <> value Then
				_vlHaver = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property

	''' <summary>
	''' Chooses the path in _salvar, and the value Alteracao is the only one that turns on the
	''' checksum check in _validar.
	''' </summary>
	Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property


	''' <summary>
	''' When True, _validar skips every check, including the required key checks.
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
	''' Resets only the record fields; NoEdicaoObjeto, IcSincronizando, BDados and the change flag
	''' stay as they were.
	''' </summary>
	Public Sub Limpar()
		_cdHaver = 0
		_cdPessoaUsuaria = 0
		_dsHaver = String.Empty
		' Nothing for a Date gives Date.MinValue.
		_dtHaver = Nothing
		_icHaverLiquidado = False
		_icSincronizado = False
		_noRecebimentoEmitido = 0
		_noRecebimentoRecebido = 0
		_vlHaver = 0
		_noCheckSum = 0
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	''' <summary>
	''' Later DAL calls and later clones use the database given here.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

#End Region

#Region " METODOS PRIVADOS "

	''' <summary>
	''' Needs both key parts to be nonzero; only the first row the reader returns is read.
	''' </summary>
	Friend Sub _consultar()

		' Verifica a validade da instância criada
		If Me.CdHaver = 0 OrElse Me.CdPessoaUsuaria = 0 Then
			Throw New Exception("Erro na consulta da Haver, não foi informado o código para pesquisa")
		End If

		' Cria uma instância do DAL Concreto
		Dim HaverDAL = FabricaDeDados.FabricarHaverDAL()
		Dim Dr As Data.Common.DbDataReader = Nothing

		Try

			' Executa a consulta
			Dr = HaverDAL._consultar(Me.BDados, Me.CdHaver, Me.CdPessoaUsuaria, 0, Nothing, Nothing, -1, 0, 0)

			' Lê o registro
			If Dr.Read() Then

				' A NULL column assigns Nothing, which becomes 0 or False for value types. These
				' writes go through the setters and set _icFoiAtualizado, which is cleared after
				' the row is read. If no row exists, the properties keep their values and the flag
				' is still cleared.
				If Dr("Cd_Haver") IsNot DBNull.Value Then Me.CdHaver = CType(Dr("Cd_Haver"), Int32) Else Me.CdHaver = Nothing
				If Dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then Me.CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Int32) Else Me.CdPessoaUsuaria = Nothing
				If Dr("Ds_Haver") IsNot DBNull.Value Then Me.DsHaver = CType(Dr("Ds_Haver"), String) Else Me.DsHaver = String.Empty
				If Dr("Dt_Haver") IsNot DBNull.Value Then Me.DtHaver = CType(Dr("Dt_Haver"), Date) Else Me.DtHaver = Nothing
				If Dr("Ic_HaverLiquidado") IsNot DBNull.Value Then Me.IcHaverLiquidado = CType(Dr("Ic_HaverLiquidado"), Boolean) Else Me.IcHaverLiquidado = Nothing
				If Dr("Ic_Sincronizado") IsNot DBNull.Value Then Me.IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = Nothing
				If Dr("No_RecebimentoEmitido") IsNot DBNull.Value Then Me.NoRecebimentoEmitido = CType(Dr("No_RecebimentoEmitido"), Int32) Else Me.NoRecebimentoEmitido = Nothing
				If Dr("No_RecebimentoRecebido") IsNot DBNull.Value Then Me.NoRecebimentoRecebido = CType(Dr("No_RecebimentoRecebido"), Int32) Else Me.NoRecebimentoRecebido = Nothing
				If Dr("Vl_Haver") IsNot DBNull.Value Then Me.VlHaver = CType(Dr("Vl_Haver"), Decimal) Else Me.VlHaver = Nothing
				If Dr("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = CType(Dr("No_CheckSum"), Int32) Else Me.NoCheckSum = 0

			End If

			' Marca a flag como objeto não alterado
			_icFoiAtualizado = False

		Catch ExcecaoGenerica As Exception

			Throw ExcecaoGenerica

		Finally

			' Closes the reader even when Read or a cast throws.
			If Dr IsNot Nothing Then
				Dr.Close()
			End If

		End Try

	End Sub

	''' <summary>
	''' In the fallback branch NoEdicaoObjeto is not Alteracao, so _validar skips the checksum check
	''' even when _existe leads to _alterar. Example: if a record with CdHaver 5 is already stored
	''' for the user, it is altered; otherwise it is inserted.
	''' </summary>
	Friend Sub _salvar()

		Try

			' Verifica se objeto é para incluir ou alterar
			If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then

				Call Me._incluir()

			ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then

				Call Me._alterar()

			Else
				' Cria uma referencia de DAL
				Dim HaverDal As IHaverDAL = FabricaDeDados.FabricarHaverDAL()

				' Checar se já existe o Haver
				If HaverDal._existe(Me.BDados, Me.CdHaver, Me.CdPessoaUsuaria) Then
					' Se Exiate o Haver, então alterar
					Call Me._alterar()
				Else
					' Se não existe o Haver, então incluir
					Call Me._incluir()
				End If

			End If

		Catch ExcecaoGenerica As Exception

			Throw ExcecaoGenerica

		End Try

	End Sub

	''' <summary>
	''' Gets a new code from the DAL before validating when CdHaver is 0, so the CdHaver required
	''' check fails only if the DAL itself returns 0. Returns the code that was used.
	''' </summary>
	Friend Function _incluir() As Integer

		Try

			' Cria uma referencia de DAL
			Dim HaverDal As IHaverDAL = FabricaDeDados.FabricarHaverDAL()

			If Me.CdHaver = 0 Then
				Me.CdHaver = _consultarIdentificadorHaver(HaverDal)
			End If

			' Realiza as possíveis validações
			Call Me._validar()

			' Executa a inclusão
			HaverDal._incluir(Me.BDados, Me)

		Catch ex As Exception

			Throw ex

		End Try

		Return Me.CdHaver

	End Function

	''' <summary>
	''' Validates before comparing, so a stale checksum throws even when nothing would be written.
	''' </summary>
	Friend Function _alterar()

		Try

			' Realiza as possíveis validações
			Call Me._validar()

			' Cria uma referencia de DAL
			Dim HaverDal As IHaverDAL = FabricaDeDados.FabricarHaverDAL()

			' This query reads the current database row through a clone.
			If Me._registroFoiAlterado() = True Then
				HaverDal._alterar(Me.BDados, Me)
			End If

		Catch ex As Exception

			Throw ex

		End Try

	End Function

	''' <summary>
	''' Deletes by the two key parts without calling _validar.
	''' </summary>
	Friend Sub _excluir()

		Try

			' Cria uma referencia de DAL
			Dim HaverDal As IHaverDAL = FabricaDeDados.FabricarHaverDAL()

			HaverDal._excluir(Me.BDados, Me.CdHaver, Me.CdPessoaUsuaria)

		Catch ex As Exception

			Throw ex

		End Try

	End Sub


	''' <summary>
	''' The clone keeps the keys, and _consultar overwrites its fields with the stored row. Example:
	''' VlHaver 100 in memory and 80 stored gives True. If no row is found, the clone keeps this
	''' object's values and the result is False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean

		Dim Retorno As Boolean

		' Cria um clone do Haver
		Dim ClonHaverBO As HaverBO = Me._clonarObjeto()

		' Recupera o Haver antes das alterações
		ClonHaverBO._consultar()

		Retorno = (Not Me._objetoEIgual(ClonHaverBO))

		Return Retorno

	End Function

	''' <summary>
	''' Copies the nine record fields compared by _objetoEIgual; NoCheckSum, NoEdicaoObjeto and
	''' IcSincronizando keep their defaults, and the clone shares this object's BancoDeDados.
	''' </summary>
	Friend Function _clonarObjeto() As HaverBO

		' Cria uma nova instância de Haver
		Dim Objeto As New HaverBO(Me.BDados)

		' Copia os valores
		With Objeto
			.CdHaver = Me.CdHaver
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.DsHaver = Me.DsHaver
			.DtHaver = Me.DtHaver
			.IcHaverLiquidado = Me.IcHaverLiquidado
			.IcSincronizado = Me.IcSincronizado
			.NoRecebimentoEmitido = Me.NoRecebimentoEmitido
			.NoRecebimentoRecebido = Me.NoRecebimentoRecebido
			.VlHaver = Me.VlHaver

		End With

		Return Objeto

	End Function

	''' <summary>
	''' Stops at the first differing field; DsHaver treats Nothing and "" as equal.
	''' </summary>
	Friend Function _objetoEIgual(ByVal HaverBO As HaverBO) As Boolean
		With HaverBO
			If Not .CdHaver = Me.CdHaver Then
				Return False
			ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
				Return False
			ElseIf Not .DsHaver = Me.DsHaver Then
				Return False
			ElseIf Not .DtHaver = Me.DtHaver Then
				Return False
			ElseIf Not .IcHaverLiquidado = Me.IcHaverLiquidado Then
				Return False
			ElseIf Not .IcSincronizado = Me.IcSincronizado Then
				Return False
			ElseIf Not .NoRecebimentoEmitido = Me.NoRecebimentoEmitido Then
				Return False
			ElseIf Not .NoRecebimentoRecebido = Me.NoRecebimentoRecebido Then
				Return False
			ElseIf Not .VlHaver = Me.VlHaver Then
				Return False

			End If
		End With

		Return True

	End Function


	Private Function _consultarIdentificadorHaver(ByRef dal As IHaverDAL) As Integer

		Return dal._consultarIdentificador(Me.BDados)

	End Function

	''' <summary>
	''' Collects every failure first, then throws one ErroValidacaoException that carries the whole
	''' list. Example: CdPessoaUsuaria 0 and CdHaver 0 give two entries.
	''' </summary>
	Private Sub _validar()

		' Cria uma referencia de DAL
		Dim HaverDal As IHaverDAL = FabricaDeDados.FabricarHaverDAL()

		' Cria uma coleção para armazenar as mensagens de validação
		Dim Erros As New List(Of ExceptionValidacaoVO)

		' True means at least one check failed.
		Dim Validou As Boolean = False

		' Checar se está sincronizando, se sim não faz validações
		Dim NoCheckSumTemp As Integer

		If Me.IcSincronizando = False Then
			' Se alteração, verifica os dados alterados
			If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
				' The stored checksum for the key must equal the value loaded earlier; any other
				' value means the row was written since this object was read.
				NoCheckSumTemp = HaverDal._obterNoCheckSum(Me.BDados, Me.CdHaver, Me.CdPessoaUsuaria)

				' retorno é diferente do objeto
				If Not NoCheckSumTemp = Me.NoCheckSum Then
					Erros.Add(New ExceptionValidacaoVO("CdHaver", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
					Validou = True
				End If
			End If

			If Me.CdPessoaUsuaria = 0 Then
				Erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no Haver"))
				Validou = True
			End If

			If Me.CdHaver = 0 Then
				Erros.Add(New ExceptionValidacaoVO("CdHaver", "Obrigatório CdHaver no Haver"))
				Validou = True
			End If

			' Lança o erro se houve falha na validação
			If Validou = True Then
				' The message includes CdHaver, which may be 0 when that check failed.
				Throw New ErroValidacaoException(String.Format("Erro na validação da Haver {0}", Me.CdHaver.ToString), Nothing, Erros)
			End If

		End If

	End Sub

#End Region

End Class
