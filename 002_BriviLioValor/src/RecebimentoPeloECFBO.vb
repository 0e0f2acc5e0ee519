''' <summary>
''' Holds one receipt record and moves it to and from the database through the DAL that
''' FabricaDeDados returns. The record is keyed by user code, issue date, COO number, printer number
''' and NoRecebimentoPeloECF. The data-property setters raise a dirty flag only when a value really
''' changes, and _consultar clears that flag after loading a row. _salvar chooses insert or update
''' from NoEdicaoObjeto; when neither mode is set, it asks the DAL whether the five-part key already
''' exists. Both write paths call _validar before the DAL write, and an update is written only when
''' a clone reloaded from the database differs in a compared field.
''' </summary>
Public Class RecebimentoPeloECFBO


	Private _cdPessoaUsuaria As Integer
	Private _cdTipoDocumentoECF As Integer
	Private _cdTipoRecebimentoECF As Integer
	Private _dtEmissao As DateTime
	Private _dtMovimento As DateTime
	Private _noChecksumPAF As Integer
	Private _noCOO As Integer
	Private _noImpressora As Byte
	Private _noRecebimento As Integer
	Private _noRecebimentoPeloECF As Integer
	Private _icSincronizado As Boolean
	Private _vlRecebimento As Decimal
	Private _nmTipoRecebimentoECF As String
	Private _nmTipoDocumentoECF As String


	Public Property CdPessoaUsuaria() As Integer
		Get
			Return Me._cdPessoaUsuaria
		End Get
		Set(ByVal Value As Integer)
			' Comparing first means that assigning the current value again does not raise the
			' dirty flag; each data property below follows the same pattern.
			If Not (Me._cdPessoaUsuaria = Value) Then
				Me._cdPessoaUsuaria = Value
				Me._icFoiAtualizado = True
			End If
End Set
End Property

Public Property CdTipoDocumentoECF() As Integer
Get
	Return Me._cdTipoDocumentoECF
End Get
Set(ByVal Value As Integer)
	If Not (Me._cdTipoDocumentoECF = Value) Then
		Me._cdTipoDocumentoECF = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property CdTipoRecebimentoECF() As Integer
Get
	Return Me._cdTipoRecebimentoECF
End Get
Set(ByVal Value As Integer)
	If Not (Me._cdTipoRecebimentoECF = Value) Then
		Me._cdTipoRecebimentoECF = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property DtEmissao() As DateTime
Get
	Return Me._dtEmissao
End Get
Set(ByVal Value As DateTime)
	If Not (Me._dtEmissao = Value) Then
		Me._dtEmissao = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property DtMovimento() As DateTime
Get
	Return Me._dtMovimento
End Get
Set(ByVal Value As DateTime)
	If Not (Me._dtMovimento = Value) Then
		Me._dtMovimento = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property NoChecksumPAF() As Integer
Get
	Return Me._noChecksumPAF
End Get
Set(ByVal Value As Integer)
	If Not (Me._noChecksumPAF = Value) Then
		Me._noChecksumPAF = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property NoCOO() As Integer
Get
	Return Me._noCOO
End Get
Set(ByVal Value As Integer)
	If Not (Me._noCOO = Value) Then
		Me._noCOO = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

''' <summary>
''' A Byte holds 0 to 255; zero counts as missing in both _consultar and _validar.
''' </summary>
Public Property NoImpressora() As Byte
Get
	Return Me._noImpressora
End Get
Set(ByVal Value As Byte)
	If Not (Me._noImpressora = Value) Then
		Me._noImpressora = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property NoRecebimento() As Integer
Get
	Return Me._noRecebimento
End Get
Set(ByVal Value As Integer)
	If Not (Me._noRecebimento = Value) Then
		Me._noRecebimento = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property NoRecebimentoPeloECF() As Integer
Get
	Return Me._noRecebimentoPeloECF
End Get
Set(ByVal Value As Integer)
	If Not (Me._noRecebimentoPeloECF = Value) Then
		Me._noRecebimentoPeloECF = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property IcSincronizado() As Boolean
Get
	Return Me._icSincronizado
End Get
Set(ByVal Value As Boolean)
	If Not (Me._icSincronizado = Value) Then
		Me._icSincronizado = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property VlRecebimento() As Decimal
Get
	Return Me._vlRecebimento
End Get
Set(ByVal Value As Decimal)
	If Not (Me._vlRecebimento = Value) Then
		Me._vlRecebimento = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property NmTipoRecebimentoECF() As String
Get
	Return Me._nmTipoRecebimentoECF
End Get
Set(ByVal Value As String)
	' In Visual Basic, Nothing and an empty string compare equal here, so switching between them
	' does not raise the dirty flag.
	If Not (Me._nmTipoRecebimentoECF = Value) Then
		Me._nmTipoRecebimentoECF = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

Public Property NmTipoDocumentoECF() As String
Get
	Return Me._nmTipoDocumentoECF
End Get
Set(ByVal Value As String)
	If Not (Me._nmTipoDocumentoECF = Value) Then
		Me._nmTipoDocumentoECF = Value
		Me._icFoiAtualizado = True
	End If
End Set
End Property

	''' <summary>
	''' Checksum of the row as last loaded; _validar compares it with the value now stored to detect
	''' a change made to the row since it was read.
	''' </summary>
	Private _noCheckSum As Integer

	Public Property NoCheckSum() As Integer
		Get
			Return Me._noCheckSum
		End Get
		Set(ByVal Value As Integer)
			' Unlike the data properties, setting this does not raise the dirty flag, so loading
			' it in _consultar is never counted as an edit.
			Me._noCheckSum = Value
		End Set
	End Property

	''' <summary>
	''' Edit mode that steers _salvar and turns on the checksum check in _validar; any value other
	''' than Incluindo or Alterando makes _salvar probe the database instead.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Comum.Enumerador.TipoEdicao)
		_noEdicaoObjeto = value
	End Set
End Property

''' <summary>
''' When True, _validar returns at once, so writes made while syncing skip both the required-field
''' checks and the checksum check.
''' </summary>
Private _icSincronizando As Boolean
Public Property IcSincronizando As Boolean
	Get
		Return _icSincronizando
	End Get
	Set(value As Boolean)
		_icSincronizando = value
	End Set
End Property

Private _BDados As BancoDeDados
''' <summary>
''' Dirty flag: raised by any data-property setter whose value differs, cleared at the end of
''' _consultar, and read through FoiAtualizado.
''' </summary>
Private _icFoiAtualizado As Boolean = False
'Propriedade para identificar que houve carga de uma conexão com o BD 
Private _idConexaoCarregada As Integer

''' <summary>
''' Only code in this assembly can create instances, and each instance is bound to the database
''' handle that every DAL call and every clone uses.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
	_BDados = BDados
End Sub

Public ReadOnly Property BDados() As BancoDeDados
	Get
		Return Me._BDados
	End Get
End Property

''' <summary>
''' Writes straight to the backing fields, so the dirty flag, edit mode, sync flag and database
''' handle keep their current values.
''' </summary>
Public Sub Limpar()

	Me._cdPessoaUsuaria = 0
	Me._cdTipoDocumentoECF = 0
	Me._cdTipoRecebimentoECF = 0
	' Nothing for a DateTime is its default value, which is the same value the key checks treat as
	' missing.
	Me._dtEmissao = Nothing
	Me._dtMovimento = Nothing
	Me._noChecksumPAF = 0
	Me._noCOO = 0
	Me._noImpressora = 0
	Me._noRecebimento = 0
	Me._noRecebimentoPeloECF = 0
	Me._vlRecebimento = 0.0
	Me._nmTipoRecebimentoECF = String.Empty
	Me._nmTipoDocumentoECF = String.Empty
	Me._noCheckSum = 0
	Me._icSincronizado = False

End Sub

Public Function FoiAtualizado() As Boolean
	Return _icFoiAtualizado
End Function

''' <summary>
''' Replaces the database handle; later DAL calls and clones use the new one.
''' </summary>
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
	Me._BDados = BDados
End Sub

'@Conexao[Somente Leitura]
Friend Sub _consultar()

	' All five key parts must be set before querying; a zero or a default date in any of them
	' throws before the DAL is reached.
	If Me.CdPessoaUsuaria = 0 OrElse Me.DtEmissao = Nothing OrElse Me.NoCOO = 0 OrElse Me.NoImpressora = 0 OrElse Me.NoRecebimentoPeloECF = 0 Then
		Throw New Exception("Erro na consulta da RecebimentoPeloECF, não foi informado o código para pesquisa")
	End If

	Dim dal As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL()
	Dim dr As Data.Common.DbDataReader = Nothing
	Try
		' Only the first row is read; if none comes back, every property keeps its current value.
		dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.DtEmissao, Me.NoCOO, Me.NoImpressora, Me.NoRecebimentoPeloECF)
		If dr.Read Then

			' Each NULL column maps to the type's empty value: 0, Nothing, String.Empty or False.
			If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
				Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
			Else
				Me.CdPessoaUsuaria = 0
			End If
			If dr("Cd_TipoDocumentoECF") IsNot DBNull.Value Then
				Me.CdTipoDocumentoECF = CInt(dr("Cd_TipoDocumentoECF"))
			Else
				Me.CdTipoDocumentoECF = 0
			End If
			If dr("Cd_TipoRecebimentoECF") IsNot DBNull.Value Then
				Me.CdTipoRecebimentoECF = CInt(dr("Cd_TipoRecebimentoECF"))
			Else
				Me.CdTipoRecebimentoECF = 0
			End If
			If dr("Dt_Emissao") IsNot DBNull.Value Then
				Me.DtEmissao = CDate(dr("Dt_Emissao"))
			Else
				Me.DtEmissao = Nothing
			End If
			If dr("Dt_Movimento") IsNot DBNull.Value Then
				Me.DtMovimento = CDate(dr("Dt_Movimento"))
			Else
				Me.DtMovimento = Nothing
			End If
			If dr("No_ChecksumPAF") IsNot DBNull.Value Then
				Me.NoChecksumPAF = CInt(dr("No_ChecksumPAF"))
			Else
				Me.NoChecksumPAF = 0
			End If
			If dr("No_COO") IsNot DBNull.Value Then
				Me.NoCOO = CInt(dr("No_COO"))
			Else
				Me.NoCOO = 0
			End If
			If dr("No_Impressora") IsNot DBNull.Value Then
				' CByte throws if the stored printer number falls outside 0 to 255.
				Me.NoImpressora = CByte(dr("No_Impressora"))
			Else
				Me.NoImpressora = 0
			End If
			If dr("No_Recebimento") IsNot DBNull.Value Then
				Me.NoRecebimento = CInt(dr("No_Recebimento"))
			Else
				Me.NoRecebimento = 0
			End If
			If dr("No_RecebimentoPeloECF") IsNot DBNull.Value Then
				Me.NoRecebimentoPeloECF = CInt(dr("No_RecebimentoPeloECF"))
			Else
				Me.NoRecebimentoPeloECF = 0
			End If
			If dr("Vl_Recebimento") IsNot DBNull.Value Then
				Me.VlRecebimento = CDec(dr("Vl_Recebimento"))
			Else
				Me.VlRecebimento = 0
			End If
			If dr("Nm_TipoRecebimentoECF") IsNot DBNull.Value Then
				Me.NmTipoRecebimentoECF = CStr(dr("Nm_TipoRecebimentoECF"))
			Else
				Me.NmTipoRecebimentoECF = String.Empty
			End If
			If dr("Nm_TipoDocumentoECF") IsNot DBNull.Value Then
				Me.NmTipoDocumentoECF = CStr(dr("Nm_TipoDocumentoECF"))
			Else
				Me.NmTipoDocumentoECF = String.Empty
			End If
			If dr("Ic_Sincronizado") IsNot DBNull.Value Then
				Me.IcSincronizado = CBool(dr("Ic_Sincronizado"))
			Else
				Me.IcSincronizado = False
			End If
			If dr("No_CheckSum") IsNot DBNull.Value Then
				' The stored checksum loaded here is the value _validar later checks against in
				' update mode.
				Me.NoCheckSum = CInt(dr("No_CheckSum"))
			Else
				Me.NoCheckSum = 0
			End If
		End If
		' Runs after the setters above, which may have raised the dirty flag, so a freshly loaded
		' object reads as unchanged; it also runs when no row was found.
		Me._icFoiAtualizado = False
	Catch ex As Exception
		Throw ex
	Finally
		' The reader is closed on both the success path and the error path.
		If dr IsNot Nothing Then
			dr.Close()
		End If
	End Try

End Sub

'@Conexao[Grava]
Friend Sub _salvar()

	Try
		' An explicit edit mode wins; only an unset or other mode triggers the existence probe
		' below.
		If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
			Me._incluir()
		ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
			Me._alterar()
		Else
			Dim dal As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL()
			' Existence is checked by the full five-part key, so changing any key property before
			' saving targets a different row.
			If dal._existe(Me.BDados    , _
			               Me.CdPessoaUsuaria    , _
			               Me.DtEmissao    , _
			               Me.NoCOO    , _
			               Me.NoImpressora    , _
			               Me.NoRecebimentoPeloECF    ) Then
				Me._alterar()
			Else
				Me._incluir()
			End If
		End If
	Catch ex As Exception
		Throw ex
	End Try

End Sub

Friend Overloads Function _incluir() As Integer
	Try

		'Recuperando uma instância da DAL
		Dim dal As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL()

		'Definindo o identificador do novo registro
		If Me.NoRecebimentoPeloECF = 0 Then
			' Zero means a new record, so the DAL supplies the identifier; this must happen before
			' _validar, which rejects a zero NoRecebimentoPeloECF.
			Me.NoRecebimentoPeloECF = Me._consultarIdentificadorRecebimentoPeloECF(dal)
		End If

		'Validando
		Me._validar()

		'Invocando o método na camada de acesso a dados
		dal._incluir(Me.BDados, Me)

	Catch ex As Exception
		Throw ex
	End Try
	' Returns the number used, whether it came from the caller or from the DAL.
	Return Me.NoRecebimentoPeloECF
End Function

''' <summary>
''' Validates first, so a stale checksum or a missing key stops the update before the database is
''' compared.
''' </summary>
Friend Overloads Function _alterar()
	Try

		'Validando
		Me._validar()

		'Recuperando uma instância da DAL
		Dim dal As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL()

		' _registroFoiAlterado reloads this key from the database; when no compared field differs,
		' no write is made.
		If Me._registroFoiAlterado Then
			'Invocando o método na camada de acesso a dados
			dal._alterar(Me.BDados, Me)
		Else
			' Leaving here skips the Return below, so the function yields Nothing rather than the
			' record number.
			Exit Function
		End If

	Catch ex As Exception
		Throw ex
	End Try
	return Me.NoRecebimentoPeloECF
End Function

''' <summary>
''' Deletes by the five-part key only; no validation or checksum check runs first.
''' </summary>
Friend Overloads Sub _excluir()

	Try
		'Recuperando uma instância da DAL
		Dim dal As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL()

		'Invocando o método na camada de acesso a dados
		dal._excluir(Me.BDados    , _
		             Me.CdPessoaUsuaria    , _
		             Me.DtEmissao    , _
		             Me.NoCOO    , _
		             Me.NoImpressora    , _
		             Me.NoRecebimentoPeloECF    )

	Catch ex As Exception
		Throw ex
	End Try

End Sub
''' <summary>
''' Reloads a clone rather than this object so this object's pending values survive, then reports
''' True when any compared field differs.
''' </summary>
Friend Overloads Function _registroFoiAlterado() As Boolean

	'Cria um clone do objeto e carrega ele com os valores da base de dados
	Dim obj As RecebimentoPeloECFBO = Me._clonarObjeto()
	obj._consultar()

	'Compara os objetos.
	Return Not Me._objetoEIgual(obj)

End Function

''' <summary>
''' Copies the data fields through the setters; the names and checksum are not copied because
''' _consultar fills them from the row. If no row matches, the clone keeps these copies, the
''' comparison finds no difference and _alterar writes nothing.
''' </summary>
Friend Function _clonarObjeto() As RecebimentoPeloECFBO

	Dim _objDestino As New RecebimentoPeloECFBO(Me.BDados)

	With _objDestino
		.CdPessoaUsuaria = Me.CdPessoaUsuaria
		.CdTipoDocumentoECF = Me.CdTipoDocumentoECF
		.CdTipoRecebimentoECF = Me.CdTipoRecebimentoECF
		.DtEmissao = Me.DtEmissao
		.DtMovimento = Me.DtMovimento
		.NoChecksumPAF = Me.NoChecksumPAF
		.NoCOO = Me.NoCOO
		.NoImpressora = Me.NoImpressora
		.NoRecebimento = Me.NoRecebimento
		.NoRecebimentoPeloECF = Me.NoRecebimentoPeloECF
		.IcSincronizado = Me.IcSincronizado
		.VlRecebimento = Me.VlRecebimento

	End With

	Return _objDestino

End Function

''' <summary>
''' Compares twelve fields and stops at the first difference; the two name fields and NoCheckSum are
''' not compared, so a change to only those fields is not written by _alterar.
''' </summary>
Friend Function _objetoEIgual(RecebimentoPeloECFBO As RecebimentoPeloECFBO) As Boolean

	With RecebimentoPeloECFBO
		If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
		If Not .CdTipoDocumentoECF = Me.CdTipoDocumentoECF Then Return False
		If Not .CdTipoRecebimentoECF = Me.CdTipoRecebimentoECF Then Return False
		If Not .DtEmissao = Me.DtEmissao Then Return False
		If Not .DtMovimento = Me.DtMovimento Then Return False
		If Not .NoChecksumPAF = Me.NoChecksumPAF Then Return False
		If Not .NoCOO = Me.NoCOO Then Return False
		If Not .NoImpressora = Me.NoImpressora Then Return False
		If Not .NoRecebimento = Me.NoRecebimento Then Return False
		If Not .NoRecebimentoPeloECF = Me.NoRecebimentoPeloECF Then Return False
		If Not .IcSincronizado = Me.IcSincronizado Then Return False
		If Not .VlRecebimento = Me.VlRecebimento Then Return False
	End With

	Return True

End Function
''' <summary>
''' The DAL supplies the identifier for a new record through the current database handle.
''' </summary>
Private Function _consultarIdentificadorRecebimentoPeloECF(ByRef dal As IRecebimentoPeloECFDAL) As Integer
	Return dal._consultarIdentificador(Me.BDados)
End Function
Private Sub _validar()

	Dim dal As IRecebimentoPeloECFDAL = FabricaDeDados.FabricarRecebimentoPeloECFDAL()
	Dim lst As New List(Of ExceptionValidacaoVO)
	Dim icErro As Boolean = False

	' The sync flag bypasses every check below, including the checksum check.
	If IcSincronizando Then
		Return
	End If

	' Only in update mode, the checksum now stored for this key must equal the one loaded with the
	' object. For example, if the object was loaded with 17 and the row now holds 18, the save is
	' refused until a fresh query is made.
	If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then

		Dim _noCheckSumAux As Integer = dal._obterNoCheckSum(Me.BDados    , _
		                                                     Me.CdPessoaUsuaria    , _
		                                                     Me.DtEmissao    , _
		                                                     Me.NoCOO    , _
		                                                     Me.NoImpressora    , _
		                                                     Me.NoRecebimentoPeloECF    )

		If Not _noCheckSumAux = Me.NoCheckSum Then
			lst.Add(New ExceptionValidacaoVO("NoRecebimentoPeloECF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
			icErro = True
		End If

	End If


	' Each failing key adds its own entry instead of stopping, so one exception reports all of
	' them; for example, a zero CdPessoaUsuaria and a zero NoCOO give a list of two.
	If Me.CdPessoaUsuaria = 0 Then
		lst.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
		icErro = True
	End If
	If Me.DtEmissao = Nothing Then
		lst.Add(New ExceptionValidacaoVO("DtEmissao", "Obrigatório"))
		icErro = True
	End If
	If Me.NoCOO = 0 Then
		lst.Add(New ExceptionValidacaoVO("NoCOO", "Obrigatório"))
		icErro = True
	End If
	If Me.NoImpressora = 0 Then
		lst.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))
		icErro = True
	End If
	If Me.NoRecebimentoPeloECF = 0 Then
		lst.Add(New ExceptionValidacaoVO("NoRecebimentoPeloECF", "Obrigatório"))
		icErro = True
	End If

	If icErro Then
		' The collected list travels inside ErroValidacaoException, with the record number in the
		' message.
		Throw New ErroValidacaoException(String.Format("Erro na validação da Recebimento Pelo ECF {0}", Me.NoRecebimentoPeloECF.ToString()), Nothing, lst)
	End If
End Sub

End Class
