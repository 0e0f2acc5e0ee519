' Holds one VendaCartao record in memory, keyed by CdPessoaUsuaria and CdVendaCartao, and hands
' storage to a DAL that FabricaDeDados creates anew for each operation. The value setters raise a
' dirty flag only when a value really changes, and _consultar fills the fields from the DAL reader
' and then clears that flag. _salvar picks _incluir or _alterar from NoEdicaoObjeto, and when
' neither mode is set it asks the DAL whether the row exists. Both write paths run _validar first.
' _alterar also reloads a copy from the database and writes only when a compared field differs.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports System.Data.SqlClient


Public Class VendaCartaoBO

	'atributos 

	Private _cdBandeiraCartao As Integer
	Private _cdContaAReceber As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdVendaCartao As Integer
	Private _dtFechamento As DateTime
	Private _dtVencimento As DateTime
	Private _icFechada As Boolean
	Private _icSincronizado As Boolean
	Private _noParcela As Integer
	Private _noRecebimento As Integer
	Private _vlVendaCartao As Decimal
	Private _nmBandeiraCartao As String

	''' <summary>
	''' Row checksum loaded by _consultar. _validar compares it with the stored value before an
	''' update, and its setter does not raise the dirty flag.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Picks the write path in _salvar and turns on the checksum check in _validar.
	''' </summary>
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean

	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag raised by the value setters when a value changes. Nothing on a Boolean is False,
	''' so a new object starts out unchanged, and _consultar resets the flag after loading.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing

	Private _idConexaoCarregada As Integer


	'propriedades

	Public Property CdBandeiraCartao() As Integer
		Get
			Return _cdBandeiraCartao
		End Get
		Set(value As Integer)
			If (_cdBandeiraCartao <> value) Then
				_cdBandeiraCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property CdContaAReceber() As Integer
		Get
			Return _cdContaAReceber
		End Get
		Set(value As Integer)
			If (_cdContaAReceber <> value) Then
				_cdContaAReceber = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property CdPessoaUsuaria() As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(value As Integer)
			If (_cdPessoaUsuaria <> value) Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property CdVendaCartao() As Integer
		Get
			Return _cdVendaCartao
		End Get
		Set(value As Integer)
			If (_cdVendaCartao <> value) Then
				_cdVendaCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property DtFechamento() As DateTime
		Get
			Return _dtFechamento
		End Get
		Set(value As DateTime)
			If (_dtFechamento <> value) Then
				_dtFechamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property DtVencimento() As DateTime
		Get
			Return _dtVencimento
		End Get
		Set(value As DateTime)
			If (_dtVencimento <> value) Then
				_dtVencimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcFechada() As Boolean
		Get
			Return _icFechada
		End Get
		Set(value As Boolean)
			If (_icFechada <> value) Then
				_icFechada = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(value As Boolean)
			If (_icSincronizado <> value) Then
				_icSincronizado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property NoParcela() As Integer
		Get
			Return _noParcela
		End Get
		Set(value As Integer)
			If (_noParcela <> value) Then
				_noParcela = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property NoRecebimento() As Integer
		Get
			Return _noRecebimento
		End Get
		Set(value As Integer)
			If (_noRecebimento <> value) Then
				_noRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property VlVendaCartao() As Decimal
		Get
			Return _vlVendaCartao
		End Get
		Set(value As Decimal)
			If (_vlVendaCartao <> value) Then
				_vlVendaCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property NmBandeiraCartao() As String
		Get
			Return _nmBandeiraCartao
		End Get
		Set(value As String)
			' VB string comparison treats Nothing and String.Empty as equal, so switching between
			' them does not raise the dirty flag.
			If (_nmBandeiraCartao <> value) Then
				_nmBandeiraCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(ByVal Value As Integer)
			_noCheckSum = Value
		End Set
	End Property
	Public Property NoEdicaoObjeto() As TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal Value As TipoEdicao)
			_noEdicaoObjeto = Value
		End Set
	End Property
	''' <summary>
	''' Informa se um objeto pai esta sincronizando o seu valor
	''' </summary>
	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(ByVal Value As Boolean)
			_icSincronizando = Value
		End Set

	End Property
	''' <summary>
	''' retorna o banco de dados usado pelo objeto
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property


	''' <summary>
	''' Only code in the same assembly can create instances, and each one starts bound to the given
	''' database.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		Me._BDados = BDados
	End Sub

	''' <summary>
	''' Writes the backing fields directly, so clearing does not raise the dirty flag. The edit
	''' mode, sync flag, dirty flag and database stay as they are. Nothing gives DateTime.MinValue
	''' for the dates and False for the flags.
	''' </summary>
	Public Sub Limpar()
		Me._cdBandeiraCartao = 0
		Me._cdContaAReceber = 0
		Me._cdPessoaUsuaria = 0
		Me._cdVendaCartao = 0
		Me._dtFechamento = Nothing
		Me._dtVencimento = Nothing
		Me._icFechada = Nothing
		Me._icSincronizado = Nothing
		Me._noParcela = 0
		Me._noRecebimento = 0
		Me._vlVendaCartao = 0.00
		Me._nmBandeiraCartao = String.Empty

		Me._noCheckSum = 0

	End Sub
	''' <summary>
	''' informo se o objeto teve alguma atualizacao em seus valores
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function
	''' <summary>
	''' defino um outro banco de dados a ser usado pelo objeto
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		Me._BDados = BDados
	End Sub
	''' <summary>
	''' retorna o registro 
	''' </summary>
	Friend Sub _consultar()
		' An Integer compared with Nothing is compared with 0, so the lookup stops if either key
		' is 0.
		If (Me.CdPessoaUsuaria = Nothing OrElse Me.CdVendaCartao = Nothing) Then
			Throw New Exception("Erro na consulta da VendaCartao, não foi informado o código para pesquisa")
		End If

		Dim VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL()
		Dim DbDadosReader As DbDataReader = Nothing

		Try
			DbDadosReader = VendaCartaoDAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdVendaCartao)

			' Only the first row is read. When no row comes back the fields keep their current
			' values, yet the dirty flag is still cleared below.
			If (DbDadosReader.Read) Then


				' A DBNull column falls back to the type's default (0, MinValue, False or empty
				' string). The assignments go through the setters, so they can raise the dirty
				' flag until the reset that follows.
				If (DbDadosReader("Cd_BandeiraCartao") IsNot System.DBNull.Value) Then
					Me.CdBandeiraCartao = DbDadosReader("Cd_BandeiraCartao")
				Else
					Me.CdBandeiraCartao = 0
				End If

				If (DbDadosReader("Cd_ContaAReceber") IsNot System.DBNull.Value) Then
					Me.CdContaAReceber = DbDadosReader("Cd_ContaAReceber")
				Else
					Me.CdContaAReceber = 0
				End If

				If (DbDadosReader("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then
					Me.CdPessoaUsuaria = DbDadosReader("Cd_PessoaUsuaria")
				Else
					Me.CdPessoaUsuaria = 0
				End If

				If (DbDadosReader("Cd_VendaCartao") IsNot System.DBNull.Value) Then
					Me.CdVendaCartao = DbDadosReader("Cd_VendaCartao")
				Else
					Me.CdVendaCartao = 0
				End If

				If (DbDadosReader("Dt_Fechamento") IsNot System.DBNull.Value) Then
					Me.DtFechamento = DbDadosReader("Dt_Fechamento")
				Else
					Me.DtFechamento = Nothing
				End If

				If (DbDadosReader("Dt_Vencimento") IsNot System.DBNull.Value) Then
					Me.DtVencimento = DbDadosReader("Dt_Vencimento")
				Else
					Me.DtVencimento = Nothing
				End If

				If (DbDadosReader("Ic_Fechada") IsNot System.DBNull.Value) Then
					Me.IcFechada = DbDadosReader("Ic_Fechada")
				Else
					Me.IcFechada = Nothing
				End If

				If (DbDadosReader("Ic_Sincronizado") IsNot System.DBNull.Value) Then
					Me.IcSincronizado = DbDadosReader("Ic_Sincronizado")
				Else
					Me.IcSincronizado = Nothing
				End If

				If (DbDadosReader("No_Parcela") IsNot System.DBNull.Value) Then
					Me.NoParcela = DbDadosReader("No_Parcela")
				Else
					Me.NoParcela = 0
				End If

				If (DbDadosReader("No_Recebimento") IsNot System.DBNull.Value) Then
					Me.NoRecebimento = DbDadosReader("No_Recebimento")
				Else
					Me.NoRecebimento = 0
				End If

				If (DbDadosReader("Vl_VendaCartao") IsNot System.DBNull.Value) Then
					Me.VlVendaCartao = DbDadosReader("Vl_VendaCartao")
				Else
					Me.VlVendaCartao = 0.00
				End If

				If (DbDadosReader("Nm_BandeiraCartao") IsNot System.DBNull.Value) Then
					Me.NmBandeiraCartao = DbDadosReader("Nm_BandeiraCartao")
				Else
					Me.NmBandeiraCartao = String.Empty
				End If

				If (DbDadosReader("No_CheckSum") IsNot System.DBNull.Value) Then
					Me.NoCheckSum = DbDadosReader("No_CheckSum")
				Else
					Me.NoCheckSum = 0
				End If

			End If

			' Clears the flag raised by the assignments above, so the loaded state counts as
			' unchanged.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closing in Finally releases the reader whether the read succeeds or throws.
			If (Not DbDadosReader Is Nothing) Then
				DbDadosReader.Close()
			End If
		End Try
	End Sub
	''' <summary>
	''' Sends the object to insert or update. An explicit edit mode skips the existence query.
	''' </summary>
	Friend Sub _salvar()
		Try

			If Me.NoEdicaoObjeto = TipoEdicao.Incluir Then
				Me._incluir()
			ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
				Me._alterar()
			Else
				' When neither mode is set, the database decides: a key pair with no stored row is
				' inserted, and an existing one is updated.
				Dim VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL()

				If Not VendaCartaoDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdVendaCartao) Then
					Me._incluir()
				Else
					Me._alterar()
				End If
			End If
		Catch ex As Exception
			Throw ex
		End Try

	End Sub
	''' <summary>
	''' Returns the code of the inserted record, including one generated here.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL()

			' A zero code is replaced with one from the DAL before validation, because _validar
			' rejects a zero CdVendaCartao.
			If (Me.CdVendaCartao = Nothing) Then
				Me.CdVendaCartao = _consultarIdentificadorVendaCartao(VendaCartaoDAL)
			End If

			Me._validar()

			VendaCartaoDAL._incluir(Me.BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try
		Return Me.CdVendaCartao
	End Function
	''' <summary>
	''' Validates, then writes only if the in-memory values differ from the stored row. It returns
	''' the code after a write.
	''' </summary>
	Friend Function _alterar()
		Try
			Me._validar()
			Dim VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL()

			' Skips the write when the stored row already matches. The function then returns
			' Nothing instead of the code.
			If Me._registroFoiAlterado Then
				VendaCartaoDAL._alterar(Me.BDados, Me)
			Else
				Exit Function
			End If
		Catch ex As Exception
			Throw ex
		End Try
		Return Me.CdVendaCartao
	End Function
	Friend Sub _excluir()
		Try
			Dim VendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL()

			' Deletes by the two key codes only. The other fields play no part.
			VendaCartaoDAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdVendaCartao)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Loads the stored row into a copy and compares it. For example, 100.00 in memory against
	''' 90.00 stored makes the copy read 90.00, the comparison fails on VlVendaCartao, and True is
	''' returned. If no row is found, the copy keeps this object's values and the result is False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim VendaCartaoTmp As VendaCartaoBO
		VendaCartaoTmp = Me._clonarObjeto()
		VendaCartaoTmp._consultar()

		Return Not Me._objetoEIgual(VendaCartaoTmp)

	End Function
	''' <summary>
	''' Copies the keys and every field that _objetoEIgual compares onto a new object that shares
	''' the same BancoDeDados. The keys let _consultar find the same row.
	''' </summary>
	Friend Function _clonarObjeto() As VendaCartaoBO
		Dim VendaCartaoTmp As New VendaCartaoBO(Me.BDados)

		With VendaCartaoTmp
			.CdBandeiraCartao = Me.CdBandeiraCartao
			.CdContaAReceber = Me.CdContaAReceber
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdVendaCartao = Me.CdVendaCartao
			.DtFechamento = Me.DtFechamento
			.DtVencimento = Me.DtVencimento
			.IcFechada = Me.IcFechada
			.IcSincronizado = Me.IcSincronizado
			.NoParcela = Me.NoParcela
			.NoRecebimento = Me.NoRecebimento
			.VlVendaCartao = Me.VlVendaCartao

		End With
		Return VendaCartaoTmp
	End Function
	''' <summary>
	''' Compares field by field and returns False at the first difference. NmBandeiraCartao and
	''' NoCheckSum are not compared.
	''' </summary>
	Friend Function _objetoEIgual(ByVal VendaCartaoBO As VendaCartaoBO) As Boolean
		With VendaCartaoBO
			If .CdBandeiraCartao <> Me.CdBandeiraCartao Then Return False
			If .CdContaAReceber <> Me.CdContaAReceber Then Return False
			If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
			If .CdVendaCartao <> Me.CdVendaCartao Then Return False
			If .DtFechamento <> Me.DtFechamento Then Return False
			If .DtVencimento <> Me.DtVencimento Then Return False
			If .IcFechada <> Me.IcFechada Then Return False
			If .IcSincronizado <> Me.IcSincronizado Then Return False
			If .NoParcela <> Me.NoParcela Then Return False
			If .NoRecebimento <> Me.NoRecebimento Then Return False
			If .VlVendaCartao <> Me.VlVendaCartao Then Return False

		End With

		Return True
	End Function

	''' <summary>
	''' Asks the DAL for a new CdVendaCartao value in the current database.
	''' </summary>
	Private Function _consultarIdentificadorVendaCartao(ByRef dal As IVendaCartaoDAL) As Integer
		Return dal._consultarIdentificador(Me.BDados)
	End Function
	''' <summary>
	''' Valida os campos do objeto
	''' </summary>
	Private Sub _validar()
		Dim vendaCartaoDAL As IVendaCartaoDAL = FabricaDeDados.FabricarVendaCartaoDAL()
		Dim excecoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
		Dim contemErro As Boolean = False
		Dim auxiliar As Integer

		' A parent object marked as synchronizing skips every check, including the checksum.
		If (Me.IcSincronizando) Then
			Exit Sub
		End If

		If (Me.NoEdicaoObjeto = TipoEdicao.Alterar) Then
			' The checksum loaded earlier must still match the stored one. For example, loaded 5
			' but stored 6 means the row changed since it was read, and the update is refused.
			auxiliar = vendaCartaoDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdVendaCartao)
			If (auxiliar <> Me.NoCheckSum) Then
				excecoes.Add(
				   New ExceptionValidacaoVO("CdVendaCartao", "Esta alteração não é permitido pois o registro " +
					"esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				contemErro = True
			End If
		End If

		If Me.CdPessoaUsuaria = Nothing Then
			excecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			contemErro = True
		End If

		If Me.CdVendaCartao = Nothing Then
			excecoes.Add(New ExceptionValidacaoVO("CdVendaCartao", "Obrigatório"))
			contemErro = True
		End If

		' All failures are gathered first so one exception carries the whole list. With both keys
		' at 0 it holds two entries and the message ends in 0.
		If contemErro Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da Venda Cartão {0}",
			Me.CdVendaCartao.ToString), Nothing, excecoes)
		End If

	End Sub


End Class
