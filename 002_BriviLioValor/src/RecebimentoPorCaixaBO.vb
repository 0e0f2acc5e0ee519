''' <summary>
''' Holds one record keyed by user code, NoLancamentoCaixaGeral and NoRecebimento, plus a sync flag,
''' and moves it to and from the database through the DAL that FabricaDeDados returns. The setters
''' raise a dirty flag only when a value changes, and _consultar clears that flag after loading.
''' _salvar chooses insert or update from NoEdicaoObjeto, falling back to a DAL existence check by
''' the three-part key. Both write paths call _validar before the DAL write; in update mode it also
''' requires the loaded checksum to match the stored one, and an update is written only when a
''' reloaded clone differs.
''' </summary>
Public Class RecebimentoPorCaixaBO


	Private _cdPessoaUsuaria As Integer
	Private _icSincronizado As Boolean
	Private _noLancamentoCaixaGeral As Integer
	Private _noRecebimento As Integer


	Public Property CdPessoaUsuaria() As Integer
		Get
			Return Me._cdPessoaUsuaria
		End Get
		Set(ByVal Value As Integer)
			' Equal values leave the dirty flag alone; the other data properties follow the same
			' pattern.
			If Not (Me._cdPessoaUsuaria = Value) Then
				Me._cdPessoaUsuaria = Value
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

Public Property NoLancamentoCaixaGeral() As Integer
Get
	Return Me._noLancamentoCaixaGeral
End Get
Set(ByVal Value As Integer)
	If Not (Me._noLancamentoCaixaGeral = Value) Then
		Me._noLancamentoCaixaGeral = Value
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

	''' <summary>
	''' Checksum as last loaded; its setter does not raise the dirty flag, and _validar compares it
	''' with the stored value in update mode.
	''' </summary>
	Private _noCheckSum As Integer

	Public Property NoCheckSum() As Integer
		Get
			Return Me._noCheckSum
		End Get
		Set(ByVal Value As Integer)
			Me._noCheckSum = Value
		End Set
	End Property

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
''' True makes _validar return at once, skipping every check.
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
Private _icFoiAtualizado As Boolean = False
'Propriedade para identificar que houve carga de uma conexão com o BD 
Private _idConexaoCarregada As Integer

''' <summary>
''' Only code in this assembly can create instances, each bound to the handle used by every DAL call
''' and every clone.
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
''' Writes the backing fields directly, so the dirty flag, edit mode, sync flag and handle keep
''' their current values.
''' </summary>
Public Sub Limpar()

	Me._cdPessoaUsuaria = 0
	Me._icSincronizado = False
	Me._noLancamentoCaixaGeral = 0
	Me._noRecebimento = 0
	Me._noCheckSum = 0

End Sub

Public Function FoiAtualizado() As Boolean
	Return _icFoiAtualizado
End Function

Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
	Me._BDados = BDados
End Sub

'@Conexao[Somente Leitura]
Friend Sub _consultar()

	' All three key parts must be nonzero before the query runs.
	If Me.CdPessoaUsuaria = 0 OrElse Me.NoLancamentoCaixaGeral = 0 OrElse Me.NoRecebimento = 0 Then
		Throw New Exception("Erro na consulta da RecebimentoPorCaixa, não foi informado o código para pesquisa")
	End If

	Dim dal As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL()
	Dim dr As Data.Common.DbDataReader = Nothing
	Try
		dr = dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoLancamentoCaixaGeral, Me.NoRecebimento)
		' Only the first row is read; when there is none, the properties keep their values. NULL
		' columns become 0 or False.
		If dr.Read Then

			If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
				Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
			Else
				Me.CdPessoaUsuaria = 0
			End If
			If dr("Ic_Sincronizado") IsNot DBNull.Value Then
				Me.IcSincronizado = CBool(dr("Ic_Sincronizado"))
			Else
				Me.IcSincronizado = False
			End If
			If dr("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
				Me.NoLancamentoCaixaGeral = CInt(dr("No_LancamentoCaixaGeral"))
			Else
				Me.NoLancamentoCaixaGeral = 0
			End If
			If dr("No_Recebimento") IsNot DBNull.Value Then
				Me.NoRecebimento = CInt(dr("No_Recebimento"))
			Else
				Me.NoRecebimento = 0
			End If
			If dr("No_CheckSum") IsNot DBNull.Value Then
				Me.NoCheckSum = CInt(dr("No_CheckSum"))
			Else
				Me.NoCheckSum = 0
			End If
		End If
		' Clears the flag raised by the setters above, including when no row was found.
		Me._icFoiAtualizado = False
	Catch ex As Exception
		Throw ex
	Finally
		If dr IsNot Nothing Then
			dr.Close()
		End If
	End Try

End Sub

'@Conexao[Grava]
Friend Sub _salvar()

	Try
		If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
			Me._incluir()
		ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
			Me._alterar()
		Else
			Dim dal As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL()
			' Probes by the full key, so changing a key property before saving points at another
			' row.
			If dal._existe(Me.BDados    , _
			               Me.CdPessoaUsuaria    , _
			               Me.NoLancamentoCaixaGeral    , _
			               Me.NoRecebimento    ) Then
				Me._alterar()
			Else
				Me._incluir()
			End If
		End If
	Catch ex As Exception
		Throw ex
	End Try

End Sub

''' <summary>
''' No identifier is generated here: the caller must set all three keys, or _validar rejects the
''' zero ones. No value is returned, so the result is 0.
''' </summary>
Friend Overloads Function _incluir() As Integer 
	Try

		'Recuperando uma instância da DAL
		Dim dal As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL()

		'Validando
		Me._validar()

		'Invocando o método na camada de acesso a dados
		dal._incluir(Me.BDados, Me)

	Catch ex As Exception
		Throw ex
	End Try
End Function

''' <summary>
''' Validates before comparing, then writes only when _registroFoiAlterado finds a difference in one
''' of the four compared fields.
''' </summary>
Friend Overloads Function _alterar()
	Try

		'Validando
		Me._validar()

		'Recuperando uma instância da DAL
		Dim dal As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL()

		If Me._registroFoiAlterado Then
			'Invocando o método na camada de acesso a dados
			dal._alterar(Me.BDados, Me)
		End If

	Catch ex As Exception
		Throw ex
	End Try
End Function

''' <summary>
''' Deletes by the three-part key with no validation first.
''' </summary>
Friend Overloads Sub _excluir()

	Try
		'Recuperando uma instância da DAL
		Dim dal As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL()

		'Invocando o método na camada de acesso a dados
		dal._excluir(Me.BDados    , _
		             Me.CdPessoaUsuaria    , _
		             Me.NoLancamentoCaixaGeral    , _
		             Me.NoRecebimento    )

	Catch ex As Exception
		Throw ex
	End Try

End Sub
''' <summary>
''' Reloads a clone rather than this object so that pending values survive the comparison.
''' </summary>
Friend Overloads Function _registroFoiAlterado() As Boolean

	'Cria um clone do objeto e carrega ele com os valores da base de dados
	Dim obj As RecebimentoPorCaixaBO = Me._clonarObjeto()
	obj._consultar()

	'Compara os objetos.
	Return Not Me._objetoEIgual(obj)

End Function

''' <summary>
''' NoCheckSum is not copied because _consultar loads it. If no row matches, the clone keeps these
''' values and compares equal, so no update is written.
''' </summary>
Friend Function _clonarObjeto() As RecebimentoPorCaixaBO

	Dim _objDestino As New RecebimentoPorCaixaBO(Me.BDados)

	With _objDestino
		.CdPessoaUsuaria = Me.CdPessoaUsuaria
		.IcSincronizado = Me.IcSincronizado
		.NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
		.NoRecebimento = Me.NoRecebimento

	End With

	Return _objDestino

End Function

''' <summary>
''' Compares four fields and stops at the first difference; NoCheckSum is left out.
''' </summary>
Friend Function _objetoEIgual(RecebimentoPorCaixaBO As RecebimentoPorCaixaBO) As Boolean

	With RecebimentoPorCaixaBO
		If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
		If Not .IcSincronizado = Me.IcSincronizado Then Return False
		If Not .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral Then Return False
		If Not .NoRecebimento = Me.NoRecebimento Then Return False
	End With

	Return True

End Function
Private Function _consultarIdentificadorRecebimentoPorCaixa(ByRef dal As IRecebimentoPorCaixaDAL) As Integer
	Return dal._consultarIdentificador(Me.BDados)
End Function
Private Sub _validar()

	Dim dal As IRecebimentoPorCaixaDAL = FabricaDeDados.FabricarRecebimentoPorCaixaDAL()
	Dim lst As New List(Of ExceptionValidacaoVO)
	Dim icErro As Boolean = False

	If IcSincronizando Then
		Return
	End If

	' In update mode, a stored checksum that differs from the loaded one means the row changed
	' after it was read, and the save is refused.
	If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then

		Dim _noCheckSumAux As Integer = dal._obterNoCheckSum(Me.BDados    , _
		                                                     Me.CdPessoaUsuaria    , _
		                                                     Me.NoLancamentoCaixaGeral    , _
		                                                     Me.NoRecebimento    )

		If Not _noCheckSumAux = Me.NoCheckSum Then
			lst.Add(New ExceptionValidacaoVO("NoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
			icErro = True
		End If

	End If


	' Each missing key adds its own entry; for example, a zero NoLancamentoCaixaGeral and a zero
	' NoRecebimento together give two entries in one exception.
	If Me.CdPessoaUsuaria = 0 Then
		lst.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
		icErro = True
	End If
	If Me.NoLancamentoCaixaGeral = 0 Then
		lst.Add(New ExceptionValidacaoVO("NoLancamentoCaixaGeral", "Obrigatório"))
		icErro = True
	End If
	If Me.NoRecebimento = 0 Then
		lst.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório"))
		icErro = True
	End If

	If icErro Then
		Throw New ErroValidacaoException(String.Format("Erro na validação da Recebimento Por Caixa {0}", Me.NoRecebimento.ToString()), Nothing, lst)
	End If
End Sub

End Class
