' Holds one TerminalDescarga record in memory and moves it to and from the database through the
' DAL that FabricaDeDados supplies. The record is keyed by the pair CdPessoaUsuaria and
' CdTerminalDescarga. Tracked property setters raise a dirty flag only when a value really
' changes, and _consultar clears that flag after loading a row. _salvar picks insert or update
' from NoEdicaoObjeto, or by asking the DAL whether the key exists. An update first rereads the
' stored row into a clone and writes only if a compared field differs, and every DAL call uses the
' BancoDeDados held in BDados.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class TerminalDescargaBO
	Private _cdAdministradoraTerminal As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdProdutoTerminal As Integer
	Private _cdTerminalDescarga As Integer
	Private _icSincronizado As Boolean
	Private _nmTerminal As String
	Private _noProximaChamadaFila As Integer
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados as BancoDeDados
	''' <summary>
	''' Set by the tracked setters when a value changes and cleared at the end of _consultar;
	''' callers read it through FoiAtualizado.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False

	''' <summary>
	''' Friend, so only code in this assembly creates instances; the given BancoDeDados is the one
	''' every DAL call of this object receives.
	''' </summary>
	Friend Sub New(byRef BDados as BancoDeDados)
		_BDados = BDados
	End Sub

	Public Property CdAdministradoraTerminal As Integer
		Get
			Return _cdAdministradoraTerminal
		End Get
		Set(value As Integer)
			' Raises the dirty flag only on a real change, so assigning the current value again
			' leaves FoiAtualizado as it was; the other tracked properties follow the same
			' pattern.
			If _cdAdministradoraTerminal <> value Then
				_cdAdministradoraTerminal = value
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

	Public Property CdProdutoTerminal As Integer
		Get
			Return _cdProdutoTerminal
		End Get
		Set(value As Integer)
			If _cdProdutoTerminal <> value Then
				_cdProdutoTerminal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTerminalDescarga As Integer
		Get
			Return _cdTerminalDescarga
		End Get
		Set(value As Integer)
			If _cdTerminalDescarga <> value Then
				_cdTerminalDescarga = value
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

	Public Property NmTerminal As String
		Get
			Return _nmTerminal
		End Get
		Set(value As String)
			If _nmTerminal <> value Then
				_nmTerminal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoProximaChamadaFila As Integer
		Get
			Return _noProximaChamadaFila
		End Get
		Set(value As Integer)
			If _noProximaChamadaFila <> value Then
				_noProximaChamadaFila = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control fields: their setters
			' never touch the dirty flag, and they are neither copied by _clonarObjeto nor
			' compared by _objetoEIgual.
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto As TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As TipoEdicao)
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
	''' Writes the backing fields directly, so the dirty flag keeps its value; NoEdicaoObjeto,
	''' IcSincronizando and BDados are not reset.
	''' </summary>
	Public Sub Limpar()
		_cdAdministradoraTerminal = 0
		_cdPessoaUsuaria = 0
		_cdProdutoTerminal = 0
		_cdTerminalDescarga = 0
		_icSincronizado = False
		_nmTerminal = String.Empty
		_noProximaChamadaFila = 0
		_noCheckSum = 0
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Friend Sub _consultar()
		' Both key parts are required; a zero in either throws before any DAL is built.
		If (CdPessoaUsuaria = 0) OrElse (CdTerminalDescarga = 0) Then Throw New Exception("Erro na consulta da TerminalDescarga, não foi informado o código para pesquisa")

		Dim dal As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()

		Dim rows As DbDataReader = Nothing
		Try
			rows = dal._consultar(BDados, CdPessoaUsuaria, CdTerminalDescarga, "")

			' Only the first row is read, and when none comes back the properties keep their
			' current values. Each DBNull column maps to 0, False or an empty string.
			If rows.Read() Then
				If rows.Item("Cd_AdministradoraTerminal") IsNot DBNull.Value Then
					CdAdministradoraTerminal = CType(rows.Item("Cd_AdministradoraTerminal"), Integer)
				Else
					CdAdministradoraTerminal = 0
				End If
				If rows.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					CdPessoaUsuaria = CType(rows.Item("Cd_PessoaUsuaria"), Integer)
				Else
					CdPessoaUsuaria = 0
				End If
				If rows.Item("Cd_ProdutoTerminal") IsNot DBNull.Value Then
					CdProdutoTerminal = CType(rows.Item("Cd_ProdutoTerminal"), Integer)
				Else
					CdProdutoTerminal = 0
				End If
				If rows.Item("Cd_TerminalDescarga") IsNot DBNull.Value Then
					CdTerminalDescarga = CType(rows.Item("Cd_TerminalDescarga"), Integer)
				Else
					CdTerminalDescarga = 0
				End If
				If rows.Item("Ic_Sincronizado") IsNot DBNull.Value Then
					IcSincronizado = CType(rows.Item("Ic_Sincronizado"), Boolean)
				Else
					IcSincronizado = False
				End If
				If rows.Item("Nm_Terminal") IsNot DBNull.Value Then
					NmTerminal = CType(rows.Item("Nm_Terminal"), String)
				Else
					NmTerminal = String.Empty
				End If
				If rows.Item("No_ProximaChamadaFila") IsNot DBNull.Value Then
					NoProximaChamadaFila = CType(rows.Item("No_ProximaChamadaFila"), Integer)
				Else
					NoProximaChamadaFila = 0
				End If
				If rows.Item("No_CheckSum") IsNot DBNull.Value Then
					NoCheckSum = CType(rows.Item("No_CheckSum"), Integer)
				Else
					NoCheckSum = 0
				End If
			End If
			' Loading goes through the tracked setters, which may raise the dirty flag, so it is
			' cleared here to mark the object as matching the database; this also runs when no row
			' was found.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader whether loading succeeded or threw.
			If Not (rows Is Nothing) Then rows.Close()
		End Try
	End Sub

	Friend Sub _salvar() 
		Try
			' Incluir and Alterar are followed as given; any other edit type asks the DAL whether
			' the key already exists and updates or inserts accordingly.
			If (NoEdicaoObjeto = TipoEdicao.Incluir )Then
				_incluir()
			ElseIf (NoEdicaoObjeto = TipoEdicao.Alterar) Then
				_alterar()
			Else
				Dim dal As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()
				If dal._existe(BDados,CdPessoaUsuaria, CdTerminalDescarga) Then
					_alterar()
				Else
					_incluir()
				End if
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _incluir() as Integer
		Try
			Dim dal As ITerminalDescargaDAL =  FabricaDeDados.FabricarTerminalDescargaDAL()

			' Validation runs before the insert, so a validation exception stops it.
			_validar()
			dal._incluir(BDados,Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _alterar()
		Try
			_validar()

			Dim dal As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()
			' Skips the database write when the stored row already holds the same values.
			if (_registroFoiAlterado()) Then 
				dal._alterar(BDados,Me)
			End If

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try
			Dim dal As ITerminalDescargaDAL = FabricaDeDados.FabricarTerminalDescargaDAL()
			dal._excluir(BDados, CdPessoaUsuaria, CdTerminalDescarga)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Clones the key and data fields, reloads the clone from the database with those keys, and
	''' reports a change when any compared field differs. If no row exists, the clone keeps the
	''' copied values, compares equal, and False is returned. Example: NmTerminal "A" here and "B"
	''' stored gives True.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim TerminalDescargaERdb As TerminalDescargaBO = _clonarObjeto()
		TerminalDescargaERdb._consultar()

		Return Not _objetoEIgual(TerminalDescargaERdb)
	End Function

	Friend Function _clonarObjeto() As TerminalDescargaBO
		' Shares this object's BDados, so the reread in _registroFoiAlterado goes to the same
		' database.
		Dim TerminalDescarga As New TerminalDescargaBO(BDados)
		With TerminalDescarga
			.CdAdministradoraTerminal = CdAdministradoraTerminal
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdProdutoTerminal = CdProdutoTerminal
			.CdTerminalDescarga = CdTerminalDescarga
			.IcSincronizado = IcSincronizado
			.NmTerminal = NmTerminal
			.NoProximaChamadaFila = NoProximaChamadaFila
		End With
		Return TerminalDescarga
	End Function

	''' <summary>
	''' Compares the seven key and data fields only; a different NoCheckSum or edit type does not
	''' count as a change.
	''' </summary>
	Friend Function _objetoEIgual(TerminalDescargaBO As TerminalDescargaBO) As Boolean
		With TerminalDescargaBO
			If .CdAdministradoraTerminal <> CdAdministradoraTerminal OrElse
				.CdPessoaUsuaria <> CdPessoaUsuaria OrElse
				.CdProdutoTerminal <> CdProdutoTerminal OrElse
				.CdTerminalDescarga <> CdTerminalDescarga OrElse
				.IcSincronizado <> IcSincronizado OrElse
				.NmTerminal <> NmTerminal OrElse
				.NoProximaChamadaFila <> NoProximaChamadaFila Then
				Return False
			End If
		End With
		Return True
	End Function

	Private Function _consultarIdentificadorTerminalDescarga(byRef dal As ITerminalDescargaDAL) as Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	Private Sub _validar()
		Dim DAL As ITermoLMCDAL = FabricaDeDados.FabricarTermoLMCDAL()
		Dim erros As New List(Of ExceptionValidacaoVO)
		Dim icExisteErro As Boolean = False

		' While synchronizing, validation ends here without any check.
		If IcSincronizando Then
			Exit Sub
		End If

		If icExisteErro Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}",
				_CdTerminalDescarga.ToString()), Nothing, erros)
		End If
	End Sub
End Class
