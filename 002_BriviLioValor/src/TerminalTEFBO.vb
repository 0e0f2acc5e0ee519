' Holds one TerminalTEF record in memory and moves it to and from the database through the DAL
' that FabricaDeDados supplies. The record is keyed by CdPessoaUsuaria and CdTerminalTEF. Tracked
' setters raise a dirty flag on real changes, and _consultar clears it after loading a row,
' including the stored NoCheckSum. _salvar picks insert or update from NoEdicaoObjeto or from
' whether the key exists. Updates are validated first, where the checksum loaded earlier must
' still match the stored one, and are then written only if a reread clone differs.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common

Public Class TerminalTEFBO

	Private _conexao As DbConnection
	Private _cdPessoaUsuaria As Integer
	Private _cdTerminalTEF As Integer
	Private _dsIdentificadorTerminalTEF As String
	Private _dsMACTerminalTEF As String
	Private _dsModeloTerminal As String
	Private _dsSerialTerminalTEF As String
	Private _dsOTP As String
	Private _noTipoApiTEF As Integer
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados as BancoDeDados
	''' <summary>
	''' Set by the tracked setters when a value changes and cleared at the end of _consultar; read
	''' through FoiAtualizado.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False

	''' <summary>
	''' Friend, so only this assembly creates instances; every DAL call of this object receives the
	''' given BancoDeDados.
	''' </summary>
	Friend Sub New(byRef BDados as BancoDeDados)
		_BDados = BDados
	End Sub

	Public Property CdPessoaUsuaria As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(value As Integer)
			' Raises the dirty flag only on a real change; the other tracked properties follow the
			' same pattern.
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTerminalTEF As Integer
		Get
			Return _cdTerminalTEF
		End Get
		Set(value As Integer)
			If _cdTerminalTEF <> value Then
				_cdTerminalTEF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsIdentificadorTerminalTEF As String
		Get
			Return _dsIdentificadorTerminalTEF
		End Get
		Set(value As String)
			If _dsIdentificadorTerminalTEF <> value Then
				_dsIdentificadorTerminalTEF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsMACTerminalTEF As String
		Get
			Return _dsMACTerminalTEF
		End Get
		Set(value As String)
			If _dsMACTerminalTEF <> value Then
				_dsMACTerminalTEF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsModeloTerminal As String
		Get
			Return _dsModeloTerminal
		End Get
		Set(value As String)
			If _dsModeloTerminal <> value Then
				_dsModeloTerminal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsSerialTerminalTEF As String
		Get
			Return _dsSerialTerminalTEF
		End Get
		Set(value As String)
			If _dsSerialTerminalTEF <> value Then
				_dsSerialTerminalTEF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsOTP As String
		Get
			Return _dsOTP
		End Get
		Set(value As String)
			If _dsOTP <> value Then
				_dsOTP = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoApiTEF As Integer
		Get
			Return _noTipoApiTEF
		End Get
		Set(value As Integer)
			If _noTipoApiTEF <> value Then
				_noTipoApiTEF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			' NoCheckSum, NoEdicaoObjeto and IcSincronizando never touch the dirty flag, and none
			' of them is cloned or compared.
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
	''' Writes backing fields directly, so the dirty flag keeps its value; NoEdicaoObjeto,
	''' IcSincronizando and BDados stay as they are.
	''' </summary>
	Public Sub Limpar()
		_cdPessoaUsuaria = 0
		_cdTerminalTEF = 0
		_dsIdentificadorTerminalTEF = String.Empty
		_dsMACTerminalTEF = String.Empty
		_dsModeloTerminal = String.Empty
		_dsSerialTerminalTEF = String.Empty
		_dsOTP = String.Empty
		_noTipoApiTEF = 0
		_noCheckSum = 0
	End Sub

	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	Friend Sub _consultar()
		' Both key parts must be nonzero before the DAL is asked for the row.
		If (CdPessoaUsuaria = 0) OrElse (CdTerminalTEF = 0) Then Throw New Exception("Erro na consulta da TerminalTEF, não foi informado o código para pesquisa")

		Dim dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL()

		Dim rows As DbDataReader = Nothing
		Try
			' Only the two keys carry values; the four string arguments are passed empty.
			rows = dal._consultar(BDados, CdPessoaUsuaria, CdTerminalTEF, "", "", "", "")

			' Only the first row is read; with no row the properties keep their values. DBNull
			' maps to 0 or an empty string.
			If rows.Read() Then
				If rows.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					CdPessoaUsuaria = CType(rows.Item("Cd_PessoaUsuaria"), Integer)
				Else
					CdPessoaUsuaria = 0
				End If
				If rows.Item("Cd_TerminalTEF") IsNot DBNull.Value Then
					CdTerminalTEF = CType(rows.Item("Cd_TerminalTEF"), Integer)
				Else
					CdTerminalTEF = 0
				End If
				If rows.Item("Ds_IdentificadorTerminalTEF") IsNot DBNull.Value Then
					DsIdentificadorTerminalTEF = CType(rows.Item("Ds_IdentificadorTerminalTEF"), String)
				Else
					DsIdentificadorTerminalTEF = String.Empty
				End If
				If rows.Item("Ds_MACTerminalTEF") IsNot DBNull.Value Then
					DsMACTerminalTEF = CType(rows.Item("Ds_MACTerminalTEF"), String)
				Else
					DsMACTerminalTEF = String.Empty
				End If
				If rows.Item("Ds_ModeloTerminal") IsNot DBNull.Value Then
					DsModeloTerminal = CType(rows.Item("Ds_ModeloTerminal"), String)
				Else
					DsModeloTerminal = String.Empty
				End If
				If rows.Item("Ds_SerialTerminalTEF") IsNot DBNull.Value Then
					DsSerialTerminalTEF = CType(rows.Item("Ds_SerialTerminalTEF"), String)
				Else
					DsSerialTerminalTEF = String.Empty
				End If
				If rows.Item("Ds_OTP") IsNot DBNull.Value Then
					DsOTP = CType(rows.Item("Ds_OTP"), String)
				Else
					DsOTP = String.Empty
				End If
				If rows.Item("No_TipoApiTEF") IsNot DBNull.Value Then
					NoTipoApiTEF = CType(rows.Item("No_TipoApiTEF"), Integer)
				Else
					NoTipoApiTEF = 0
				End If
				If rows.Item("No_CheckSum") IsNot DBNull.Value Then
					NoCheckSum = CType(rows.Item("No_CheckSum"), Integer)
				Else
					NoCheckSum = 0
				End If
			End If
			' Loading went through the tracked setters, so the flag is cleared here to mark the
			' object as matching the database, even when no row was found.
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
			' Incluir and Alterar are followed as given; otherwise the DAL's existence check
			' decides between update and insert.
			If (NoEdicaoObjeto = TipoEdicao.Incluir )Then
				_incluir()
			ElseIf (NoEdicaoObjeto = TipoEdicao.Alterar) Then
				_alterar()
			Else
				Dim dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL()
				If dal._existe(BDados,CdPessoaUsuaria, CdTerminalTEF) Then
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
			Dim dal As ITerminalTEFDAL =  FabricaDeDados.FabricarTerminalTEFDAL()

			' Validation runs before the insert so a validation exception stops it.
			_validar()
			dal._incluir(BDados,Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _alterar()
		Try
			_validar()

			Dim dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL()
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
			Dim dal As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL()
			dal._excluir(BDados, CdPessoaUsuaria, CdTerminalTEF)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Clones the key and data fields, reloads the clone by those keys, and reports a change if any
	''' compared field differs. With no stored row the clone keeps the copied values, compares
	''' equal, and False is returned.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim TerminalTEFERdb As TerminalTEFBO = _clonarObjeto()
		TerminalTEFERdb._consultar()

		Return Not _objetoEIgual(TerminalTEFERdb)
	End Function

	Friend Function _clonarObjeto() As TerminalTEFBO
		' Shares this object's BDados so the reread targets the same database.
		Dim TerminalTEF As New TerminalTEFBO(BDados)
		With TerminalTEF
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTerminalTEF = CdTerminalTEF
			.DsIdentificadorTerminalTEF = DsIdentificadorTerminalTEF
			.DsMACTerminalTEF = DsMACTerminalTEF
			.DsModeloTerminal = DsModeloTerminal
			.DsSerialTerminalTEF = DsSerialTerminalTEF
			.DsOTP = DsOTP
			.NoTipoApiTEF = NoTipoApiTEF
		End With
		Return TerminalTEF
	End Function

	''' <summary>
	''' Compares the eight key and data fields; NoCheckSum and the control fields are left out.
	''' </summary>
	Friend Function _objetoEIgual(TerminalTEFBO As TerminalTEFBO) As Boolean
		With TerminalTEFBO
			If .CdPessoaUsuaria <> CdPessoaUsuaria OrElse
				.CdTerminalTEF <> CdTerminalTEF OrElse
				.DsIdentificadorTerminalTEF <> DsIdentificadorTerminalTEF OrElse
				.DsMACTerminalTEF <> DsMACTerminalTEF OrElse
				.DsModeloTerminal <> DsModeloTerminal OrElse
				.DsSerialTerminalTEF <> DsSerialTerminalTEF OrElse
				.DsOTP <> DsOTP OrElse
				.NoTipoApiTEF <> NoTipoApiTEF Then
				Return False
			End If
		End With
		Return True
	End Function

	Private Function _consultarIdentificadorTerminalTEF(byRef dal As ITerminalTEFDAL) as Integer
		Return dal._consultarIdentificador(BDados)
	End Function

	Private Sub _validar()
		Dim DAL As ITerminalTEFDAL = FabricaDeDados.FabricarTerminalTEFDAL()
		Dim erros As New List(Of ExceptionValidacaoVO)
		Dim icExisteErro As Boolean = False

		' While synchronizing, validation ends here, so the checksum test below is skipped.
		If IcSincronizando Then
			Exit Sub
		End If

		' The checksum test runs only when NoEdicaoObjeto is Alterar; an update reached through
		' _salvar's existence check does not run it. NoCheckSum must therefore come from an
		' earlier _consultar.
		If (NoEdicaoObjeto = TipoEdicao.Alterar) Then
			' Example: loaded with NoCheckSum 5, if the DAL now reports 6 the values differ and an
			' error is recorded, blocking the update.
			Dim ncs As Integer = DAL._obterNoCheckSum(BDados, CdPessoaUsuaria, CdTerminalTEF)
			If (ncs <> NoCheckSum) Then
				erros.Add(New ExceptionValidacaoVO("CdTerminalTEF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				icExisteErro = True
			End If
		End If

		' All collected errors leave together in one ErroValidacaoException whose message names
		' CdTerminalTEF.
		If icExisteErro Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", 
				CdTerminalTEF.ToString()), Nothing, erros)
		End If
	End Sub
End Class
