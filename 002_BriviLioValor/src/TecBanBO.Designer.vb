Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class TecBanBO

#Region "Atributos"
	
	Private _cdPessoaUsuaria As Integer
	Private _dsStatus As String
	Private _dsTipoOperacao As String
	Private _dtPreDatado As DateTime
	Private _dtTransacao As DateTime
	Private _hrTransacaoHost As DateTime
	Private _hrTransacaoLocal As DateTime
	Private _icSincronizado As Boolean
	Private _nmRede As String
	Private _noAutorizacao As Integer
	Private _noIdentificacao As Integer
	Private _noLote As Integer
	Private _noRecebimento As Integer
	Private _noTipoParcelamento As Byte
	Private _noTipoTransacao As Byte
	Private _noTransacao As String
	Private _qtParcelas As Byte
	Private _noCheckSum As Integer	
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Integer
	
#End Region	

#Region "Construtor"
	
	' <summary>
	' Construtor da classe.
	' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

#End Region

#Region "Propriedades"
	
	Public Property CdPessoaUsuaria() As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal value As Integer)
			If(_cdPessoaUsuaria <> value) Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property DsStatus() As String
		Get
			Return _dsStatus
		End Get
		Set(ByVal value As String)
			If(_dsStatus <> value) Then
				_dsStatus = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property DsTipoOperacao() As String
		Get
			Return _dsTipoOperacao
		End Get
		Set(ByVal value As String)
			If(_dsTipoOperacao <> value) Then
				_dsTipoOperacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property DtPreDatado() As DateTime
		Get
			Return _dtPreDatado
		End Get
		Set(ByVal value As DateTime)
			If(_dtPreDatado <> value) Then
				_dtPreDatado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property DtTransacao() As DateTime
		Get
			Return _dtTransacao
		End Get
		Set(ByVal value As DateTime)
			If(_dtTransacao <> value) Then
				_dtTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property HrTransacaoHost() As DateTime
		Get
			Return _hrTransacaoHost
		End Get
		Set(ByVal value As DateTime)
			If(_hrTransacaoHost <> value) Then
				_hrTransacaoHost = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property HrTransacaoLocal() As DateTime
		Get
			Return _hrTransacaoLocal
		End Get
		Set(ByVal value As DateTime)
			If(_hrTransacaoLocal <> value) Then
				_hrTransacaoLocal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(ByVal value As Boolean)
			If(_icSincronizado <> value) Then
				_icSincronizado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NmRede() As String
		Get
			Return _nmRede
		End Get
		Set(ByVal value As String)
			If(_nmRede <> value) Then
				_nmRede = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NoAutorizacao() As Integer
		Get
			Return _noAutorizacao
		End Get
		Set(ByVal value As Integer)
			If(_noAutorizacao <> value) Then
				_noAutorizacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NoIdentificacao() As Integer
		Get
			Return _noIdentificacao
		End Get
		Set(ByVal value As Integer)
			If(_noIdentificacao <> value) Then
				_noIdentificacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NoLote() As Integer
		Get
			Return _noLote
		End Get
		Set(ByVal value As Integer)
			If(_noLote <> value) Then
				_noLote = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NoRecebimento() As Integer
		Get
			Return _noRecebimento
		End Get
		Set(ByVal value As Integer)
			If(_noRecebimento <> value) Then
				_noRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NoTipoParcelamento() As Byte
		Get
			Return _noTipoParcelamento
		End Get
		Set(ByVal value As Byte)
			If(_noTipoParcelamento <> value) Then
				_noTipoParcelamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NoTipoTransacao() As Byte
		Get
			Return _noTipoTransacao
		End Get
		Set(ByVal value As Byte)
			If(_noTipoTransacao <> value) Then
				_noTipoTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property NoTransacao() As String
		Get
			Return _noTransacao
		End Get
		Set(ByVal value As String)
			If(_noTransacao <> value) Then
				_noTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property QtParcelas() As Byte
		Get
			Return _qtParcelas
		End Get
		Set(ByVal value As Byte)
			If(_qtParcelas <> value) Then
				_qtParcelas = value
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
	
	Public Property NoEdicaoObjeto() As TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As TipoEdicao)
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
	

	Public ReadOnly Property BDados() as BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

#End Region

#Region "Sub e Functions"

	''' <summary>
	''' Método Limpar.
	''' Responsável por limpar todas as propriedades do objeto.
	''' </summary>
	Public Sub Limpar()
	
		_cdPessoaUsuaria = 0
		_dsStatus = String.Empty
		_dsTipoOperacao = String.Empty
		_dtPreDatado = DateTime.MinValue
		_dtTransacao = DateTime.MinValue
		_hrTransacaoHost = DateTime.MinValue
		_hrTransacaoLocal = DateTime.MinValue
		_icSincronizado = False
		_nmRede = String.Empty
		_noAutorizacao = 0
		_noIdentificacao = 0
		_noLote = 0
		_noRecebimento = 0
		_noTipoParcelamento = 0
		_noTipoTransacao = 0
		_noTransacao = String.Empty
		_qtParcelas = 0
		_noCheckSum = 0
	End Sub
	
	''' <summary>
	''' Método FoiAtualizado
	''' Responsável por informar se o Objeto foi alterado.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function
	
	''' <summary>
	''' Método DefinirBDados.
	''' Responsável por atualizar o valor da variável _BDados do objeto.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
	

	' <summary>
	' Método para manipulação do BO do(a) TecBan no Banco de Dados.
	' </summary>
	Friend Sub _consultar()
		If (Me.CdPessoaUsuaria = 0 OrElse Me.DsTipoOperacao = String.Empty OrElse Me.NoIdentificacao = 0) Then Throw New Exception("Erro na consulta da TecBan, não foi informado o código para pesquisa")		
			
		Dim dal As ITecBanDAL = FabricaDeDados.FabricarTecBanDAL()
		Dim dRead As Common.DbDataReader = Nothing
			
		Try
			dRead = dal._consultar(BDados, Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao)
				
			If (dRead.Read()) Then

				If (dRead.Item("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
					Me.CdPessoaUsuaria = CType(dRead("Cd_PessoaUsuaria"), Int32)
				Else
					Me.CdPessoaUsuaria = 0
				End If
				
				If (dRead.Item("Ds_Status") IsNot DBNull.Value) Then
					Me.DsStatus = CType(dRead("Ds_Status"), String)
				Else
					Me.DsStatus = String.Empty
				End If
				
				If (dRead.Item("Ds_TipoOperacao") IsNot DBNull.Value) Then
					Me.DsTipoOperacao = CType(dRead("Ds_TipoOperacao"), String)
				Else
					Me.DsTipoOperacao = String.Empty
				End If
				
				If (dRead.Item("Dt_PreDatado") IsNot DBNull.Value) Then
					Me.DtPreDatado = CType(dRead("Dt_PreDatado"), DateTime)
				Else
					Me.DtPreDatado = DateTime.MinValue
				End If
				
				If (dRead.Item("Dt_Transacao") IsNot DBNull.Value) Then
					Me.DtTransacao = CType(dRead("Dt_Transacao"), DateTime)
				Else
					Me.DtTransacao = DateTime.MinValue
				End If
				
				If (dRead.Item("Hr_TransacaoHost") IsNot DBNull.Value) Then
					Me.HrTransacaoHost = CType(dRead("Hr_TransacaoHost"), DateTime)
				Else
					Me.HrTransacaoHost = DateTime.MinValue
				End If
				
				If (dRead.Item("Hr_TransacaoLocal") IsNot DBNull.Value) Then
					Me.HrTransacaoLocal = CType(dRead("Hr_TransacaoLocal"), DateTime)
				Else
					Me.HrTransacaoLocal = DateTime.MinValue
				End If
				
				If (dRead.Item("Ic_Sincronizado") IsNot DBNull.Value) Then
					Me.IcSincronizado = CType(dRead("Ic_Sincronizado"), Boolean)
				Else
					Me.IcSincronizado = False
				End If
				
				If (dRead.Item("Nm_Rede") IsNot DBNull.Value) Then
					Me.NmRede = CType(dRead("Nm_Rede"), String)
				Else
					Me.NmRede = String.Empty
				End If
				
				If (dRead.Item("No_Autorizacao") IsNot DBNull.Value) Then
					Me.NoAutorizacao = CType(dRead("No_Autorizacao"), Int32)
				Else
					Me.NoAutorizacao = 0
				End If
				
				If (dRead.Item("No_Identificacao") IsNot DBNull.Value) Then
					Me.NoIdentificacao = CType(dRead("No_Identificacao"), Int32)
				Else
					Me.NoIdentificacao = 0
				End If
				
				If (dRead.Item("No_Lote") IsNot DBNull.Value) Then
					Me.NoLote = CType(dRead("No_Lote"), Int32)
				Else
					Me.NoLote = 0
				End If
				
				If (dRead.Item("No_Recebimento") IsNot DBNull.Value) Then
					Me.NoRecebimento = CType(dRead("No_Recebimento"), Int32)
				Else
					Me.NoRecebimento = 0
				End If
				
				If (dRead.Item("No_TipoParcelamento") IsNot DBNull.Value) Then
					Me.NoTipoParcelamento = CType(dRead("No_TipoParcelamento"), Byte)
				Else
					Me.NoTipoParcelamento = 0
				End If
				
				If (dRead.Item("No_TipoTransacao") IsNot DBNull.Value) Then
					Me.NoTipoTransacao = CType(dRead("No_TipoTransacao"), Byte)
				Else
					Me.NoTipoTransacao = 0
				End If
				
				If (dRead.Item("No_Transacao") IsNot DBNull.Value) Then
					Me.NoTransacao = CType(dRead("No_Transacao"), String)
				Else
					Me.NoTransacao = String.Empty
				End If
				
				If (dRead.Item("Qt_Parcelas") IsNot DBNull.Value) Then
					Me.QtParcelas = CType(dRead("Qt_Parcelas"), Byte)
				Else
					Me.QtParcelas = 0
				End If
				
				If (dRead.Item("No_CheckSum") IsNot DBNull.Value) Then
					Me.NoCheckSum = CType(dRead("No_CheckSum"), Int32)
				Else
					Me.NoCheckSum = 0
				End If
				
			End If
				
			_icFoiAtualizado = False
				
		Catch ex As Exception
			Throw ex
		Finally
			If(dRead IsNot Nothing) Then dRead.Close()
		End Try
	End Sub
	
	' <summary>
	' Método privado que salva o objeto.
	' </summary>
	Friend Sub _salvar()
		Try
			If(Me.NoEdicaoObjeto = TipoEdicao.Incluindo) Then
				Me._incluir()
				
			ElseIf(Me.NoEdicaoObjeto = TipoEdicao.Alterando) Then
				Me._alterar()
				
			Else
				Dim dal As ITecBanDAL = FabricaDeDados.FabricarTecBanDAL()

				If(dal._existe(Me.BDados,Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao) = True) Then
					Me._alterar()
				Else
					Me._incluir()
				End If
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	' <summary>
	' Método privado responsavel por incluir novo(a) TecBan no Banco de Dados.
	' </summary>
	Friend Function _incluir() As Integer
		Dim sReturn As Integer
			
		Try
			Dim dal As ITecBanDAL = FabricaDeDados.FabricarTecBanDAL()

			Me._validar()			
			dal._incluir(Me.BDados, Me)
	
		Catch ex As Exception
			Throw ex
		End Try
	
		Return sReturn
	End Function

	' <summary>
	' Método privado responsavel por alterar o(a) TecBan no Banco de Dados.
	' </summary>
	Friend Function _alterar() As Object
		Dim sReturn As Object = Nothing
			
		Try
			Me._validar()
				
			Dim dal As ITecBanDAL = FabricaDeDados.FabricarTecBanDAL()
			
			If(Me._registroFoiAlterado() = True) Then
				dal._alterar(Me.BDados, Me)
			End If
				
		Catch ex As Exception
			Throw ex
		End Try

		Return sReturn
	End Function

	' <summary>
	' Método privado responsavel por excluir o(a) TecBan no Banco de Dados.
	' </summary>
	Friend Sub _excluir()
		Try
			Dim dal As ITecBanDAL = FabricaDeDados.FabricarTecBanDAL()
			dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao)

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

#End Region

#Region "Funções Auxiliares"

	' <summary>
	' Método responsável por verificar se o objeto foi alterado
	' </summary>
	Friend Function _registroFoiAlterado() As Boolean

		Dim TecBanBOTemp As TecBanBO = _clonarObjeto()
		TecBanBOTemp._consultar()
		return Not _objetoEIgual(TecBanBOTemp)
	End Function

	' <summary>
	' Método responsável por clonar o objeto, copiando todas as propriedades.
	' </summary>
	Friend Function _clonarObjeto() As TecBanBO
	
		Dim TecBanBONovo As TecBanBO = New TecBanBO(Me.BDados)
		
		With TecBanBONovo
		
		.CdPessoaUsuaria = Me.CdPessoaUsuaria
		.DsStatus = Me.DsStatus
		.DsTipoOperacao = Me.DsTipoOperacao
		.DtPreDatado = Me.DtPreDatado
		.DtTransacao = Me.DtTransacao
		.HrTransacaoHost = Me.HrTransacaoHost
		.HrTransacaoLocal = Me.HrTransacaoLocal
		.IcSincronizado = Me.IcSincronizado
		.NmRede = Me.NmRede
		.NoAutorizacao = Me.NoAutorizacao
		.NoIdentificacao = Me.NoIdentificacao
		.NoLote = Me.NoLote
		.NoRecebimento = Me.NoRecebimento
		.NoTipoParcelamento = Me.NoTipoParcelamento
		.NoTipoTransacao = Me.NoTipoTransacao
		.NoTransacao = Me.NoTransacao
		.QtParcelas = Me.QtParcelas
		
		End With
		
		Return TecBanBONovo
	
	End Function

	' <summary>
	' Método responsável por verificar se os objeto são iguais.
	' </summary>
	Friend Function _objetoEIgual(TecBanBO As TecBanBO) As Boolean
		With TecBanBO
		
		If(.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then Return False
		If(.DsStatus <> Me.DsStatus) Then Return False
		If(.DsTipoOperacao <> Me.DsTipoOperacao) Then Return False
		If(.DtPreDatado <> Me.DtPreDatado) Then Return False
		If(.DtTransacao <> Me.DtTransacao) Then Return False
		If(.HrTransacaoHost <> Me.HrTransacaoHost) Then Return False
		If(.HrTransacaoLocal <> Me.HrTransacaoLocal) Then Return False
		If(.IcSincronizado <> Me.IcSincronizado) Then Return False
		If(.NmRede <> Me.NmRede) Then Return False
		If(.NoAutorizacao <> Me.NoAutorizacao) Then Return False
		If(.NoIdentificacao <> Me.NoIdentificacao) Then Return False
		If(.NoLote <> Me.NoLote) Then Return False
		If(.NoRecebimento <> Me.NoRecebimento) Then Return False
		If(.NoTipoParcelamento <> Me.NoTipoParcelamento) Then Return False
		If(.NoTipoTransacao <> Me.NoTipoTransacao) Then Return False
		If(.NoTransacao <> Me.NoTransacao) Then Return False
		If(.QtParcelas <> Me.QtParcelas) Then Return False
		
		End With
		
		Return True
	End Function
	
	Private Function _consultarIdentificadorTecBan(ByRef dal As ITecBanDAL) As Integer
		Return dal._consultarIdentificador(Me.BDados)
	End Function
	
#End Region

#Region "Validacoes"
	Private Sub _validar()
	
		Dim dal As ITecBanDAL = FabricaDeDados.FabricarTecBanDAL()
		
		Dim ListaException As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
		Dim umacampoComErro As Boolean = False		
		Dim NoCheckSumDAL as Integer
		 
		If(IcSincronizando = True) Then Exit Sub
		
		If(Me.NoEdicaoObjeto = TipoEdicao.Alterando)Then
			NoCheckSumDAL = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DsTipoOperacao, Me.NoIdentificacao)

			If(NoCheckSumDAL <> Me.NoCheckSum) Then
				ListaException.Add(New ExceptionValidacaoVO("NoIdentificacao","Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				umacampoComErro = True
			End If
		End If
		
		If(Me.CdPessoaUsuaria = 0) Then
			ListaException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria","Obrigatório"))
			umacampoComErro = True			
		End If
		
		If(Me.DsTipoOperacao = String.Empty) Then
			ListaException.Add(New ExceptionValidacaoVO("DsTipoOperacao","Obrigatório"))
			umacampoComErro = True			
		End If
		
		If(Me.NoIdentificacao = 0) Then
			ListaException.Add(New ExceptionValidacaoVO("NoIdentificacao","Obrigatório"))
			umacampoComErro = True			
		End If
		
		If(umacampoComErro = True)Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da TecBan {0}",Me.NoIdentificacao.ToString),Nothing,ListaException)		
		End If

	End Sub
#End Region
End Class
