' Represents one TEF transaction record that is loaded from and saved to the database through an
' IExtratoTEFDAL built by FabricaDeDados. Every call uses the BancoDeDados in _BDados, which the
' constructor or DefinirBDados must supply first. Data setters record changes in _icFoiAtualizado,
' and _consultar clears that flag after loading. _salvar picks insert or update from
' NoEdicaoObjeto, or asks the DAL whether the id exists. An update validates first, then clones
' the object, reloads the clone from the database and compares the 22 data properties, writing
' only when one differs.
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Every data property follows one pattern: the setter compares with the stored value and, only on
''' a difference, stores it and sets _icFoiAtualizado. NoCheckSum, NoEdicaoObjeto and
''' IcSincronizando store their values without flagging.
''' </summary>
Public Class ExtratoTEFBO
#Region "Atributos"
    Private _conexao As DbConnection
    Private _dsAutorizacao As String
    Private _dsEstadoTransacao As String
    Private _dsLoja As String
    Private _dsModoEntrada As String
    Private _dsNumeroCartao As String
    Private _dsPDV As String
    Private _dsTipoCartao As String
    Private _dsTipoProduto As String
    Private _dtDocumentoFiscal As Date
    Private _dtTransacao As Date
    Private _icDuplicado As Boolean
    Private _idExtratoTef As Int64
    Private _idTefHouse As Int32
    Private _nmBandeira As String
    Private _nmRede As String
    Private _noDocumentoFiscal As Int64
    Private _noEstabelecimento As Int64
    Private _noParcela As Int32
    Private _noTransacaoAdquirente As Int64
    Private _noTransacaoTefHouse As Int64
    Private _vlSaque As Decimal
    Private _vlTransacao As Decimal
	''' <summary>
	''' Loaded from the No_CheckSum column, but _clonarObjeto does not copy it and _objetoEIgual
	''' does not compare it, so a checksum difference alone never triggers an update.
	''' </summary>
	Private _noCheckSum As Int32
	''' <summary>
	''' Chooses the save path in _salvar. When it is neither Inclusao nor Alteracao, the DAL
	''' existence check decides.
	''' </summary>
	Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Boolean = Nothing evaluates to False.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Métodos"

	''' <summary>
	''' Stores the given BancoDeDados for every later DAL call. There is no other initialisation, so
	''' all other fields start at their type defaults.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)

		_BDados = BDados

	End Sub

#End Region

#Region "Propriedades"
    Public Property DsAutorizacao() As String
		Get
			Return _dsAutorizacao
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and String.Empty as equal, so replacing Nothing
			' with an empty string does not raise the change flag. The same holds for every string
			' setter.
			If _dsAutorizacao <> value Then
				_dsAutorizacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsEstadoTransacao() As String
		Get
			Return _dsEstadoTransacao
		End Get
		Set(ByVal value As String)
			If _dsEstadoTransacao <> value Then
				_dsEstadoTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsLoja() As String
		Get
			Return _dsLoja
		End Get
		Set(ByVal value As String)
			If _dsLoja <> value Then
				_dsLoja = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsModoEntrada() As String
		Get
			Return _dsModoEntrada
		End Get
		Set(ByVal value As String)
			If _dsModoEntrada <> value Then
				_dsModoEntrada = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsNumeroCartao() As String
		Get
			Return _dsNumeroCartao
		End Get
		Set(ByVal value As String)
			If _dsNumeroCartao <> value Then
				_dsNumeroCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsPDV() As String
		Get
			Return _dsPDV
		End Get
		Set(ByVal value As String)
			If _dsPDV <> value Then
				_dsPDV = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsTipoCartao() As String
		Get
			Return _dsTipoCartao
		End Get
		Set(ByVal value As String)
			If _dsTipoCartao <> value Then
				_dsTipoCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsTipoProduto() As String
		Get
			Return _dsTipoProduto
		End Get
		Set(ByVal value As String)
			If _dsTipoProduto <> value Then
				_dsTipoProduto = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtDocumentoFiscal() As Date
		Get
			Return _dtDocumentoFiscal
		End Get
		Set(ByVal value As Date)
			' An unset date is DateTime.MinValue, the same value _consultar stores for a NULL
			' column, so reloading a NULL over an unset date leaves the flag alone.
			If _dtDocumentoFiscal <> value Then
				_dtDocumentoFiscal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtTransacao() As Date
		Get
			Return _dtTransacao
		End Get
		Set(ByVal value As Date)
			If _dtTransacao <> value Then
				_dtTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcDuplicado() As Boolean
		Get
			Return _icDuplicado
		End Get
		Set(ByVal value As Boolean)
			If _icDuplicado <> value Then
				_icDuplicado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IdExtratoTef() As Int64
		Get
			Return _idExtratoTef
		End Get
		Set(ByVal value As Int64)
			' _incluir assigns a freshly fetched id through this setter, which therefore also
			' raises the flag.
			If _idExtratoTef <> value Then
				_idExtratoTef = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IdTefHouse() As Int32
		Get
			Return _idTefHouse
		End Get
		Set(ByVal value As Int32)
			If _idTefHouse <> value Then
				_idTefHouse = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmBandeira() As String
		Get
			Return _nmBandeira
		End Get
		Set(ByVal value As String)
			If _nmBandeira <> value Then
				_nmBandeira = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmRede() As String
		Get
			Return _nmRede
		End Get
		Set(ByVal value As String)
			If _nmRede <> value Then
				_nmRede = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoDocumentoFiscal() As Int64
		Get
			Return _noDocumentoFiscal
		End Get
		Set(ByVal value As Int64)
			If _noDocumentoFiscal <> value Then
				_noDocumentoFiscal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoEstabelecimento() As Int64
		Get
			Return _noEstabelecimento
		End Get
		Set(ByVal value As Int64)
			If _noEstabelecimento <> value Then
				_noEstabelecimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoParcela() As Int32
		Get
			Return _noParcela
		End Get
		Set(ByVal value As Int32)
			If _noParcela <> value Then
				_noParcela = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTransacaoAdquirente() As Int64
		Get
			Return _noTransacaoAdquirente
		End Get
		Set(ByVal value As Int64)
			If _noTransacaoAdquirente <> value Then
				_noTransacaoAdquirente = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTransacaoTefHouse() As Int64
		Get
			Return _noTransacaoTefHouse
		End Get
		Set(ByVal value As Int64)
			If _noTransacaoTefHouse <> value Then
				_noTransacaoTefHouse = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlSaque() As Decimal
		Get
			Return _vlSaque
		End Get
		Set(ByVal value As Decimal)
			If _vlSaque <> value Then
				_vlSaque = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlTransacao() As Decimal
		Get
			Return _vlTransacao
		End Get
		Set(ByVal value As Decimal)
			If _vlTransacao <> value Then
				_vlTransacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	''' <summary>
	''' No comparison or flag here, so checksum changes never mark the object as updated.
	''' </summary>
	Public Property NoCheckSum() As Int32
		Get
			Return _noCheckSum
		End Get
		Set(ByVal value As Int32)
			_noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As Valor.Comum.Enumerador.TipoEdicao)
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

	''' <summary>
	''' Read-only; the reference can be replaced only through DefinirBDados.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
#End Region

#Region "Métodos Públicos"

	''' <summary>
	''' Writes the backing fields directly, bypassing the setters, so _icFoiAtualizado keeps its
	''' current value. NoEdicaoObjeto, IcSincronizando and BDados are not reset. Strings become
	''' String.Empty, numbers 0 and dates DateTime.MinValue.
	''' </summary>
	Public Sub Limpar()
		_dsAutorizacao = String.Empty
		_dsEstadoTransacao = String.Empty
		_dsLoja = String.Empty
		_dsModoEntrada = String.Empty
		_dsNumeroCartao = String.Empty
		_dsPDV = String.Empty
		_dsTipoCartao = String.Empty
		_dsTipoProduto = String.Empty
		_dtDocumentoFiscal = Nothing
		_dtTransacao = Nothing
		_icDuplicado = False
		' Assigning Nothing to a numeric field stores 0, so a cleared object fails the id check in
		' _consultar until IdExtratoTef is set again.
		_idExtratoTef = Nothing
		_idTefHouse = Nothing
		_nmBandeira = String.Empty
		_nmRede = String.Empty
		_noDocumentoFiscal = Nothing
		_noEstabelecimento = Nothing
		_noParcela = Nothing
		_noTransacaoAdquirente = Nothing
		_noTransacaoTefHouse = Nothing
		_vlSaque = Nothing
		_vlTransacao = Nothing
		_noCheckSum = Nothing

	End Sub

	''' <summary>
	''' True when any data setter has stored a different value since construction or since the last
	''' _consultar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean

		Return _icFoiAtualizado

	End Function

	''' <summary>
	''' Rebinds the object to another BancoDeDados. Later DAL calls from _consultar, _salvar,
	''' _incluir, _alterar and _excluir use the new one.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

#End Region

#Region "Métodos Internos"
	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Retorna um registro do banco de dados
	''' </summary>
	Friend Sub _consultar()
		' Comparing the Int64 id with Nothing means comparing it with 0, so an id of 0 throws
		' before any database access.
		If idExtratoTef = Nothing Then Throw New Exception("Erro na consulta da ExtratoTEF, não foi informado o código para pesquisa")
		Dim _dalExtratoTEF As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL()
		Dim _dataReader As DbDataReader = Nothing
		Try
			' Only the first row is read. If the reader returns no row, every property keeps its
			' previous value and no exception is raised.
			_dataReader = _dalExtratoTEF._consultar(BDados, idExtratoTef)
			If _dataReader.Read Then
				' Carrega o objeto com os dados do extrato de TEF
				If _dataReader.Item("DsAutorizacao") IsNot DBNull.Value Then
					DsAutorizacao = _dataReader.Item("DsAutorizacao")
				Else
					DsAutorizacao = String.Empty
				End If
				If _dataReader.Item("DsEstadoTransacao") IsNot DBNull.Value Then
					DsEstadoTransacao = _dataReader.Item("DsEstadoTransacao")
				Else
					DsEstadoTransacao = String.Empty
				End If
				If _dataReader.Item("DsLoja") IsNot DBNull.Value Then
					DsLoja = _dataReader.Item("DsLoja")
				Else
					DsLoja = String.Empty
				End If
				If _dataReader.Item("DsModoEntrada") IsNot DBNull.Value Then
					DsModoEntrada = _dataReader.Item("DsModoEntrada")
				Else
					DsModoEntrada = String.Empty
				End If
				If _dataReader.Item("DsNumeroCartao") IsNot DBNull.Value Then
					DsNumeroCartao = _dataReader.Item("DsNumeroCartao")
				Else
					DsNumeroCartao = String.Empty
				End If
				If _dataReader.Item("DsPDV") IsNot DBNull.Value Then
					DsPDV = _dataReader.Item("DsPDV")
				Else
					DsPDV = String.Empty
				End If
				If _dataReader.Item("DsTipoCartao") IsNot DBNull.Value Then
					DsTipoCartao = _dataReader.Item("DsTipoCartao")
				Else
					DsTipoCartao = String.Empty
				End If
				If _dataReader.Item("DsTipoProduto") IsNot DBNull.Value Then
					DsTipoProduto = _dataReader.Item("DsTipoProduto")
				Else
					DsTipoProduto = String.Empty
				End If
				If _dataReader.Item("DtDocumentoFiscal") IsNot DBNull.Value Then
					DtDocumentoFiscal = _dataReader.Item("DtDocumentoFiscal")
                Else
                    DtDocumentoFiscal = Nothing
                End If
                If _dataReader.Item("DtTransacao") IsNot DBNull.Value Then
                    DtTransacao = _dataReader.Item("DtTransacao")
                Else
                    DtTransacao = Nothing
                End If
                If _dataReader.Item("IcDuplicado") IsNot DBNull.Value Then
                    IcDuplicado = _dataReader.Item("IcDuplicado")
                Else
                    IcDuplicado = False
                End If
                If _dataReader.Item("IdExtratoTef") IsNot DBNull.Value Then
                    IdExtratoTef = _dataReader.Item("IdExtratoTef")
                Else
                    IdExtratoTef = Nothing
                End If
                If _dataReader.Item("IdTefHouse") IsNot DBNull.Value Then
                    IdTefHouse = _dataReader.Item("IdTefHouse")
                Else
                    IdTefHouse = Nothing
                End If
                If _dataReader.Item("NmBandeira") IsNot DBNull.Value Then
                    NmBandeira = _dataReader.Item("NmBandeira")
                Else
                    NmBandeira = String.Empty
                End If
                If _dataReader.Item("NmRede") IsNot DBNull.Value Then
                    NmRede = _dataReader.Item("NmRede")
                Else
                    NmRede = String.Empty
                End If
                If _dataReader.Item("NoDocumentoFiscal") IsNot DBNull.Value Then
                    NoDocumentoFiscal = _dataReader.Item("NoDocumentoFiscal")
                Else
                    NoDocumentoFiscal = Nothing
                End If
                If _dataReader.Item("NoEstabelecimento") IsNot DBNull.Value Then
                    NoEstabelecimento = _dataReader.Item("NoEstabelecimento")
                Else
                    NoEstabelecimento = Nothing
                End If
                If _dataReader.Item("NoParcela") IsNot DBNull.Value Then
                    NoParcela = _dataReader.Item("NoParcela")
                Else
                    NoParcela = Nothing
                End If
                If _dataReader.Item("NoTransacaoAdquirente") IsNot DBNull.Value Then
                    NoTransacaoAdquirente = _dataReader.Item("NoTransacaoAdquirente")
                Else
                    NoTransacaoAdquirente = Nothing
                End If
                If _dataReader.Item("NoTransacaoTefHouse") IsNot DBNull.Value Then
                    NoTransacaoTefHouse = _dataReader.Item("NoTransacaoTefHouse")
                Else
                    NoTransacaoTefHouse = Nothing
                End If
                If _dataReader.Item("VlSaque") IsNot DBNull.Value Then
                    VlSaque = _dataReader.Item("VlSaque")
                Else
                    VlSaque = Nothing
                End If
                If _dataReader.Item("VlTransacao") IsNot DBNull.Value Then
                    VlTransacao = _dataReader.Item("VlTransacao")
                Else
                    VlTransacao = Nothing
                End If
                ' The column is named No_CheckSum, unlike the property, and NULL becomes 0.
                If _dataReader.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = _dataReader.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
			End If
			' Clearing the flag after loading makes a freshly read object report FoiAtualizado =
			' False even though its setters ran. This happens even when no row was found.
			_icFoiAtualizado = False
		Catch ex As System.Exception
			Throw ex
		Finally
			' Closes the reader whether loading succeeded or threw.
			If _dataReader IsNot Nothing Then _dataReader.Close()
		End Try
	End Sub

	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Salva o registro no banco de dados (inclusão ou edição)
	''' </summary>
	Friend Sub _salvar()
		Try
			' Verifica se o registro já existe no banco de dados
			If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Inclusao Then
				_incluir()
			ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
			Else
                ' Fallback path: asks the DAL whether IdExtratoTef exists, then updates when it
                ' does and inserts otherwise.
                Dim _dalExtratoTEF As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL()
                If _dalExtratoTEF._existe(BDados, IdExtratoTef) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
		Catch ex As System.Exception
			Throw ex
		End Try

	End Sub

	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Inclui o registro no banco de dados
	''' </summary>
	Friend Function _incluir() As Int32
		Try
			Dim _dalExtratoTEF As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL()
			' An id of 0 is replaced by the DAL's next identifier before validation, while a
			' non-zero id from the caller is inserted as given. The Int32 from the DAL widens to
			' Int64 through the setter, which raises the change flag.
			If idExtratoTef = Nothing Then idExtratoTef = _consultarIdentificadorExtratoTEF(_dalExtratoTEF)
			_validar()
			' The DAL receives the whole object, so all property values must be final before this
			' call.
			_dalExtratoTEF._incluir(BDados, Me)
		Catch ex As System.Exception
			Throw ex
		End Try
		' The Int64 id is narrowed to the Int32 return type, so an id above 2,147,483,647 raises
		' an OverflowException here.
		Return idExtratoTef
	End Function

	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Altera o registro no banco de dados
	''' </summary>
    Friend Function _alterar()
		' Declared without a return type, so it returns Object: the boxed id after an update, or
		' Nothing when Exit Function skips the write. Validation runs before the change check, so
		' invalid data throws even when nothing would be written.
		Try
			_validar()
            Dim _dalExtratoTEF As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL()
            '' Verifica se houve modificações antes de salvar
            If Not _registroFoiAlterado() Then Exit Function
            ' Reached only when _registroFoiAlterado found a difference from the stored row.
            ' Example: if only DsLoja changed from A to B, the clone reloads A, the comparison
            ' fails on DsLoja and this update runs.
            _dalExtratoTEF._alterar(Me.BDados, Me)
        Catch ex As System.Exception
            Throw ex
        End Try
        Return idExtratoTef
    End Function

	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Exclui o registro do banco de dados
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim _dalExtratoTEF As IExtratoTEFDAL = FabricaDeDados.FabricarExtratoTEFDAL()
			' Deletes by IdExtratoTef with no id check, unlike _consultar, so an id of 0 is passed
			' to the DAL as is.
			_dalExtratoTEF._excluir(Me.BDados, Me.idExtratoTef)
		Catch ex As System.Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Consulta se o registro foi alterado
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		' Consulta os dados do banco
		Dim _objtefTemp As ExtratoTEFBO = _clonarObjeto()
		' The clone shares BDados and IdExtratoTef, so _consultar replaces its copied values with
		' the stored row. If no row exists, the clone keeps the copied values, compares equal and
		' _alterar skips the write. An id of 0 makes _consultar throw.
		_objtefTemp._consultar()
		' Verifica cada atributo do objeto, caso os dados do banco estejam diferentes
		' dos dados do objeto a ser salvo, retorna verdadeiro
		Return Not _objetoEIgual(_objtefTemp)
	End Function

	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Clona o objeto na memória para salvar somente o que foi alterado
	''' </summary>
	Friend Function _clonarObjeto() As ExtratoTEFBO
		' Copies the 22 data properties through the setters. NoCheckSum, NoEdicaoObjeto and
		' IcSincronizando are not copied, so the clone holds their type defaults.
		Dim retorno = New ExtratoTEFBO(Me.BDados)
		With retorno
			.DsAutorizacao = DsAutorizacao
			.DsEstadoTransacao = DsEstadoTransacao
			.DsLoja = DsLoja
			.DsModoEntrada = DsModoEntrada
			.DsNumeroCartao = DsNumeroCartao
			.DsPDV = DsPDV
			.DsTipoCartao = DsTipoCartao
			.DsTipoProduto = DsTipoProduto
			.DtDocumentoFiscal = DtDocumentoFiscal
			.DtTransacao = DtTransacao
			.IcDuplicado = IcDuplicado
			.IdExtratoTef = IdExtratoTef
			.IdTefHouse = IdTefHouse
			.NmBandeira = NmBandeira
			.NmRede = NmRede
			.NoDocumentoFiscal = NoDocumentoFiscal
			.NoEstabelecimento = NoEstabelecimento
			.NoParcela = NoParcela
			.NoTransacaoAdquirente = NoTransacaoAdquirente
			.NoTransacaoTefHouse = NoTransacaoTefHouse
			.VlSaque = VlSaque
			.VlTransacao = VlTransacao
		End With
		Return retorno
	End Function

	''' <summary>
	''' CRIADO EM : 20/12/2013
	''' DESCRIÇAO: Consulta se o objeto em memória é igual a outro dado de entrada
	''' </summary>
	Friend Function _objetoEIgual(ByVal ExtratoTEFBO As ExtratoTEFBO) As Boolean
		With ExtratoTEFBO
			' Checks the same 22 properties in order and returns False at the first difference.
			' Strings follow VB rules, so Nothing equals String.Empty, and Decimal comparison
			' ignores scale, so 5.0 and 5.00 count as equal.
			If .DsAutorizacao <> DsAutorizacao Then
				Return False
			ElseIf .DsEstadoTransacao <> DsEstadoTransacao Then
				Return False
			ElseIf .DsLoja <> DsLoja Then
				Return False
			ElseIf .DsModoEntrada <> DsModoEntrada Then
				Return False
			ElseIf .DsNumeroCartao <> DsNumeroCartao Then
				Return False
			ElseIf .DsPDV <> DsPDV Then
				Return False
			ElseIf .DsTipoCartao <> DsTipoCartao Then
				Return False
			ElseIf .DsTipoProduto <> DsTipoProduto Then
				Return False
			ElseIf .DtDocumentoFiscal <> DtDocumentoFiscal Then
				Return False
			ElseIf .DtTransacao <> DtTransacao Then
				Return False
			ElseIf .IcDuplicado <> IcDuplicado Then
				Return False
			ElseIf .IdExtratoTef <> IdExtratoTef Then
				Return False
			ElseIf .IdTefHouse <> IdTefHouse Then
				Return False
			ElseIf .NmBandeira <> NmBandeira Then
				Return False
			ElseIf .NmRede <> NmRede Then
				Return False
			ElseIf .NoDocumentoFiscal <> NoDocumentoFiscal Then
				Return False
			ElseIf .NoEstabelecimento <> NoEstabelecimento Then
				Return False
			ElseIf .NoParcela <> NoParcela Then
				Return False
			ElseIf .NoTransacaoAdquirente <> NoTransacaoAdquirente Then
				Return False
			ElseIf .NoTransacaoTefHouse <> NoTransacaoTefHouse Then
				Return False
			ElseIf .VlSaque <> VlSaque Then
				Return False
			ElseIf .VlTransacao <> VlTransacao Then
				Return False
			End If
		End With
		' Reached only when every checked property matched.
		Return True
    End Function

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' 20/12/2013
    ''' Consulta o proximo identificador para o extrato de TEF
    ''' </summary>
    Private Function _consultarIdentificadorExtratoTEF(ByRef dal As IExtratoTEFDAL) As Int32
        ' Returns the DAL's next identifier for BDados as Int32, which _incluir widens to Int64.
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' CRIADO EM : 20/12/2013
    ''' DESCRIÇAO: Faz a validação da regra de negócio do objeto
    ''' </summary>
    Private Sub _validar()
        ' When existsException is True, a single ErroValidacaoException is thrown with the id in
        ' its message and _listaException attached. Callers of _incluir and _alterar see it before
        ' any DAL write.
        Dim _listaException As New List(Of ExceptionValidacaoVO)

        Dim existsException As Boolean = False

        If existsException = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", idExtratoTef.ToString), _
                                             Nothing, _listaException)
        End If
    End Sub

#End Region

End Class
