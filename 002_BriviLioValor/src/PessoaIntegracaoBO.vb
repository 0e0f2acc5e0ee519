''' <summary>
''' Holds one person-integration record and moves it to and from the store through the
''' IPessoaIntegracaoDAL from FabricaDeDados, keyed by CdPessoa alone. _consultar fills the
''' properties from the stored row. _salvar routes to _incluir or _alterar by NoEdicaoObjeto, or by
''' whether the row exists when neither mode is set. _alterar validates the loaded NoCheckSum, then
''' writes only when a freshly loaded clone differs from this object.
''' </summary>
Public Class PessoaIntegracaoBO
	Dim _conexao As Common.DbConnection
	Dim _cdOperador As Integer
	Dim _cdPessoa As Integer
	Dim _cdPessoaIntegracao As Integer
	Dim _icSincronizado As Boolean
	Dim _noCheckSum As Integer
	Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	Dim _icSincronizando As Boolean
	Dim _BDados As BancoDeDados
	''' <summary>
	''' Starts False and becomes True when a setter of CdOperador, CdPessoa, CdPessoaIntegracao or
	''' IcSincronizado receives a different value; only _consultar sets it back to False, and
	''' NoCheckSum, NoEdicaoObjeto and IcSincronizando never raise it.
	''' </summary>
	Dim _icFoiAtualizado As Boolean = Nothing
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
	Public Property CdOperador() As Integer
		Get
			Return _cdOperador
		End Get
		Set(value As Integer)
			If _cdOperador <> value Then
				_cdOperador = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property CdPessoa() As Integer
		Get
			Return _cdPessoa
		End Get
		Set(value As Integer)
			If _cdPessoa <> value Then
				_cdPessoa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property CdPessoaIntegracao() As Integer
		Get
			Return _cdPessoaIntegracao
		End Get
		Set(value As Integer)
			If _cdPessoaIntegracao <> value Then
				_cdPessoaIntegracao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Public Property IcSincronizado() As Boolean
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
	Public Property NoCheckSum() As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property
	Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property
	Public Property IcSincronizando() As Boolean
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
	''' Writes the backing fields directly, so the change flag is untouched; NoEdicaoObjeto,
	''' IcSincronizando and BDados keep their values.
	''' </summary>
	Public Sub Limpar()
		_cdOperador = Nothing
		_cdPessoa = Nothing
		_cdPessoaIntegracao = Nothing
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
		' CdPessoa is the only lookup key, so 0 is rejected before the DAL is reached, which also
		' makes _registroFoiAlterado throw when CdPessoa is 0.
		If Me.CdPessoa = 0 Then
			Throw New Exception("Erro na consulta da PessoaIntegracao, não foi informado o código para pesquisa")
		End If
		Dim DAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
		Dim dr As Common.DbDataReader = Nothing
		Try
			dr = DAL._consultar(BDados, Me.CdPessoa)
			' Only the first row is read, and a DBNull column loads as the property's default, so
			' NULL and a stored 0 look alike; with no row every property keeps its value.
			If dr.Read Then
				If dr("Cd_Operador") IsNot DBNull.Value Then
					Me.CdOperador = dr("Cd_Operador")
				Else
					Me.CdOperador = Nothing
				End If
				If dr("Cd_Pessoa") IsNot DBNull.Value Then
					Me.CdPessoa = dr("Cd_Pessoa")
				Else
					Me.CdPessoa = Nothing
				End If
				If dr("Cd_PessoaIntegracao") IsNot DBNull.Value Then
					Me.CdPessoaIntegracao = dr("Cd_PessoaIntegracao")
				Else
					Me.CdPessoaIntegracao = Nothing
				End If
				If dr("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = dr("Ic_Sincronizado")
				Else
					Me.IcSincronizado = Nothing
				End If
				If dr("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = dr("No_CheckSum")
				Else
					Me.NoCheckSum = 0
				End If
			End If
			' The assignments above go through the setters and may have raised the flag, so
			' clearing it here makes a freshly loaded object report FoiAtualizado as False.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			If Not dr Is Nothing Then
				dr.Close()
			End If
		End Try
	End Sub
	Friend Sub _salvar()
		Try
			If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
				_incluir()
			ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
				_alterar()
			Else
				' With no edit mode set, the existence of a row for CdPessoa picks the path;
				' NoEdicaoObjeto is not Alterando here, so _validar skips its checksum comparison
				' on either branch.
				Dim DAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
				If DAL._existe(BDados, Me.CdPessoa) Then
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
			Dim DAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
			_validar()
			DAL._incluir(BDados, (Me))
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	Friend Function _alterar()
		Try
			' Validation comes first, so in Alterando mode a stale NoCheckSum is rejected even
			' when no field differs.
			_validar()
			Dim DAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
			If _registroFoiAlterado() Then
				DAL._alterar(BDados, (Me))
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	Friend Sub _excluir()
		Try
			Dim DAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
			DAL._excluir(BDados, Me.CdPessoa)
		Catch ex As Exception
			Throw (ex)
		End Try
	End Sub
	Friend Function _registroFoiAlterado() As Boolean
		Dim objOriginal As PessoaIntegracaoBO = _clonarObjeto()
		' The clone carries this CdPessoa, so loading it replaces its copied fields with the
		' stored row; with no stored row it keeps the copies, compares equal and no update is
		' sent.
		objOriginal._consultar()
		Return Not _objetoEIgual(objOriginal)
	End Function
	Friend Function _clonarObjeto() As PessoaIntegracaoBO

		' Copies only the four compared properties; NoCheckSum, NoEdicaoObjeto and IcSincronizando
		' start at their defaults in the clone, which shares this BDados.
		Dim Ent As New PessoaIntegracaoBO(BDados)
		With Ent
			.CdOperador = Me.CdOperador
			.CdPessoa = Me.CdPessoa
			.CdPessoaIntegracao = Me.CdPessoaIntegracao
			.IcSincronizado = Me.IcSincronizado

		End With
		Return Ent
	End Function
	''' <summary>
	''' NoCheckSum is not compared, so a difference in it alone counts as equal.
	''' </summary>
	Friend Function _objetoEIgual(PessoaIntegracaoBO As PessoaIntegracaoBO) As Boolean
		With PessoaIntegracaoBO
			If .CdOperador <> Me.CdOperador Then
				Return False
			ElseIf .CdPessoa <> Me.CdPessoa Then
				Return False
			ElseIf .CdPessoaIntegracao <> Me.CdPessoaIntegracao Then
				Return False
			ElseIf .IcSincronizado <> Me.IcSincronizado Then
				Return False
			End If
		End With
		Return True
	End Function
	Private Function _consultarIdentificadorPessoaIntegracao(ByRef dal As IPessoaIntegracaoDAL) As Integer
		Return dal._consultarIdentificador(BDados)
	End Function
	Private Sub _validar()
		Dim DAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
		Dim listErros As New List(Of ExceptionValidacaoVO)
		Dim icErro As Boolean = False
		If Me.IcSincronizando Then
			Exit Sub
		End If
		If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
			' Example: _consultar loaded NoCheckSum 7 and the store now returns 8 for this
			' CdPessoa; 8 <> 7 adds an error and the exception below stops the write, while
			' matching values let it pass.
			Dim NoCheckSumAtual As Integer = DAL._obterNoCheckSum(BDados, Me.CdPessoa)
			If NoCheckSumAtual <> Me.NoCheckSum Then
				listErros.Add(New ExceptionValidacaoVO("CdPessoaIntegracao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				icErro = True
			End If
		End If
		If icErro = True Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaIntegracao.ToString), Nothing, listErros)
		End If
	End Sub
End Class
