''' <summary>
''' Holds one card sale tied to a fiscal coupon, keyed by card, user, card type, issue date, coupon
''' number and printer, and loads, validates and saves it through a DAL object built by
''' FabricaDeDados. Setters on the business fields mark the object as changed, and _consultar
''' reloads a row from a data reader and then clears that mark. _salvar chooses insert or update
''' from NoEdicaoObjeto, or asks the DAL whether the key exists when neither mode is set. Inserts
''' and updates first run _validar, and an update is sent only when a freshly loaded copy of the row
''' differs from this object. Every DAL call uses the BancoDeDados given to the constructor or to
''' DefinirBDados.
''' </summary>
Public Class VendaCartaoPorCupomFiscalBO


	Private _cdCartao As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdTipoCartao As Integer
	Private _dtAprovacao As DateTime
	Private _dtEmissao As DateTime
	Private _icAprovado As Boolean
	Private _icSincronizado As Boolean
	Private _noCupomFiscal As Integer
	Private _noImpressora As Byte
	''' <summary>
	''' Holds the stored checksum for the row; in Alteracao mode _validar compares it with the DAL's
	''' current checksum.
	''' </summary>
	Private _noCheckSum As Integer

	''' <summary>
	''' Edit mode that decides insert or update in _salvar and turns on the checksum check in
	''' _validar.
	''' </summary>
	Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
	''' <summary>
	''' When True, _validar returns at once, so required-field and checksum checks are all skipped.
	''' </summary>
	Private _icSincronizando As Boolean

	Private _BDados As BancoDeDados
	''' <summary>
	''' Change flag: set by the nine business setters only when a value differs, cleared at the end
	''' of _consultar; Limpar does not touch it.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Integer

	''' <summary>
	''' The connection object is kept here and reused by every DAL call and by clones made in
	''' _clonarObjeto.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		Me._BDados = BDados

	End Sub

	Public Property CdCartao() As Integer
		Get
			Return _cdCartao
		End Get
		Set(ByVal value As Integer)
			' Assigning the current value returns early, so setting CdCartao to 5 when it is
			' already 5 leaves FoiAtualizado unchanged; the other business setters follow the same
			' pattern.
			If _cdCartao = value Then
				Return
			End If
			Me._cdCartao = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property CdPessoaUsuaria() As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal value As Integer)
			If _cdPessoaUsuaria = value Then
				Return
			End If
			Me._cdPessoaUsuaria = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property CdTipoCartao() As Integer
		Get
			Return _cdTipoCartao
		End Get
		Set(ByVal value As Integer)
			If _cdTipoCartao = value Then
				Return
			End If
			Me._cdTipoCartao = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property DtAprovacao() As DateTime
		Get
			Return _dtAprovacao
		End Get
		Set(ByVal value As DateTime)
			If _dtAprovacao = value Then
				Return
			End If
			Me._dtAprovacao = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property DtEmissao() As DateTime
		Get
			Return _dtEmissao
		End Get
		Set(ByVal value As DateTime)
			If _dtEmissao = value Then
				Return
			End If
			Me._dtEmissao = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property IcAprovado() As Boolean
		Get
			Return _icAprovado
		End Get
		Set(ByVal value As Boolean)
			If _icAprovado = value Then
				Return
			End If
			Me._icAprovado = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(ByVal value As Boolean)
			If _icSincronizado = value Then
				Return
			End If
			Me._icSincronizado = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property NoCupomFiscal() As Integer
		Get
			Return _noCupomFiscal
		End Get
		Set(ByVal value As Integer)
			If _noCupomFiscal = value Then
				Return
			End If
			Me._noCupomFiscal = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	Public Property NoImpressora() As Byte
		Get
			Return _noImpressora
		End Get
		Set(ByVal value As Byte)
			If _noImpressora = value Then
				Return
			End If
			Me._noImpressora = value

			Me._icFoiAtualizado = True
		End Set
	End Property

	''' <summary>
	''' Unlike the business fields, this setter has no equality guard and does not set the change
	''' flag.
	''' </summary>
	Public Property NoCheckSum() As Integer
		Get
			Return Me._noCheckSum
		End Get
		Set(ByVal value As Integer)
			Me._noCheckSum = value
		End Set
	End Property

	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return Me._noEdicaoObjeto
		End Get
		Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			Me._noEdicaoObjeto = value
		End Set
	End Property

	Public Property IcSincronizando() As Boolean
		Get
			Return Me._icSincronizando
		End Get
		Set(ByVal value As Boolean)
			Me._icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return Me._BDados
		End Get

	End Property

	''' <summary>
	''' Writes the fields directly, bypassing the setters, so the change flag stays as it was;
	''' Nothing gives DateTime.MinValue and False here. NoEdicaoObjeto, IcSincronizando and BDados
	''' are kept.
	''' </summary>
	Public Sub Limpar()

		_cdCartao = 0
		_cdPessoaUsuaria = 0
		_cdTipoCartao = 0
		_dtAprovacao = Nothing
		_dtEmissao = Nothing
		_icAprovado = Nothing
		_icSincronizado = Nothing
		_noCupomFiscal = 0
		_noImpressora = 0
		_noCheckSum = 0
    End Sub

	Public Function FoiAtualizado() As Boolean
		Return Me._icFoiAtualizado

	End Function

	''' <summary>
	''' Clones made after this call pass the new connection on, because _clonarObjeto reads BDados.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		Me._BDados = BDados

	End Sub

	''' <summary>
	''' Loads the stored row that matches the six key fields; DtAprovacao is not part of the key.
	''' Only the first row read is used.
	''' </summary>
	Friend Sub _consultar()

		' A zero number or a DtEmissao equal to DateTime.MinValue counts as a missing key, and the
		' lookup is refused.
		If Me.CdCartao = 0 OrElse
			Me.CdPessoaUsuaria = 0 OrElse
			Me.CdTipoCartao = 0 OrElse
			Me.DtEmissao = Nothing OrElse
			Me.NoCupomFiscal = 0 OrElse
			Me.NoImpressora = 0 Then
			Throw New Exception("Erro na consulta da VendaCartaoPorCupomFiscal, não foi informado o código para pesquisa")
		End If

		Dim dao As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL()
		Dim DR As Common.DbDataReader = Nothing
		Try
			DR = dao._consultar(Me.BDados, Me.CdCartao, Me.CdPessoaUsuaria, Me.CdTipoCartao, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora)
			If DR.Read() Then

				'Cd_Cartao:Numero Integer
				If DR("Cd_Cartao") IsNot DBNull.Value Then
					' These assignments go through the setters, which raise the change flag; that
					' flag is cleared after the whole row is copied.
					Me.CdCartao = DR("Cd_Cartao")
				Else
					' Nothing assigned to an Integer property gives 0, the same value the key
					' checks treat as missing.
					Me.CdCartao = Nothing
				End If

				'Cd_PessoaUsuaria:Numero Integer
				If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
				Else
					Me.CdPessoaUsuaria = Nothing
				End If

				'Cd_TipoCartao:Numero Integer
				If DR("Cd_TipoCartao") IsNot DBNull.Value Then
					Me.CdTipoCartao = DR("Cd_TipoCartao")
				Else
					Me.CdTipoCartao = Nothing
				End If

				'Dt_Aprovacao:Data & Hora
				If DR("Dt_Aprovacao") IsNot DBNull.Value Then
					Me.DtAprovacao = DR("Dt_Aprovacao")
				Else
					Me.DtAprovacao = Nothing
				End If

				'Dt_Emissao:Data & Hora
				If DR("Dt_Emissao") IsNot DBNull.Value Then
					Me.DtEmissao = DR("Dt_Emissao")
				Else
					Me.DtEmissao = Nothing
				End If

				'Ic_Aprovado:SimNao Boolean
				If DR("Ic_Aprovado") IsNot DBNull.Value Then
					Me.IcAprovado = DR("Ic_Aprovado")
				Else
					Me.IcAprovado = Nothing
				End If

				'Ic_Sincronizado:SimNao Boolean
				If DR("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = DR("Ic_Sincronizado")
				Else
					Me.IcSincronizado = Nothing
				End If

				'No_CupomFiscal:Numero Integer
				If DR("No_CupomFiscal") IsNot DBNull.Value Then
					Me.NoCupomFiscal = DR("No_CupomFiscal")
				Else
					Me.NoCupomFiscal = Nothing
				End If

				'No_Impressora:Numero Byte
				If DR("No_Impressora") IsNot DBNull.Value Then
					Me.NoImpressora = DR("No_Impressora")
				Else
					Me.NoImpressora = Nothing
				End If

				'No_CheckSum:Numero Integer
				If DR("No_CheckSum") IsNot DBNull.Value Then
					' The checksum is loaded here so that a later update in Alteracao mode can
					' detect that another change was made to the row.
					Me.NoCheckSum = DR("No_CheckSum")
				Else
					Me.NoCheckSum = 0
				End If

			End If

			' Cleared even when Read found no row, and in that case the fields keep the values
			' they had before the call.
			Me._icFoiAtualizado = False
		Catch ex As Exception
           
			Throw ex
		Finally
			' The reader is closed on success and on error.
			If DR IsNot Nothing Then
				DR.Close()
			End If
		End Try

	End Sub

	''' <summary>
	''' Inclusao always inserts and Alteracao always updates; any other mode decides by whether the
	''' key already exists in the database.
	''' </summary>
	Friend Sub _salvar()
		Try

			If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
				Me._incluir()
			ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
				Me._alterar()
			Else
				Dim dao As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL()

				' The existence check uses the same six key fields as _consultar and _excluir.
				If dao._existe(Me.BDados, Me.CdCartao, Me.CdPessoaUsuaria, Me.CdTipoCartao, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora) = True Then
					Me._alterar()
				Else
					Me._incluir()
				End If
			End If
		Catch ex As Exception
            
			Throw ex
		End Try
	End Sub

	Friend Function _incluir() As Integer
		Dim RetorNoIncluir As Integer
		Try
			Dim dao As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL()
			' Validation runs before the DAL insert, so any validation error stops the insert.
			Me._validar()
			dao._incluir(Me.BDados, Me)
		Catch ex As Exception
            
			Throw ex
		End Try
		Return RetorNoIncluir
	End Function

	''' <summary>
	''' Validates, then sends the update only if the stored row differs from this object in at least
	''' one business field.
	''' </summary>
	Friend Function _alterar()
		Try

			Me._validar()

			Dim dao As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL()

			' This reads the database again through a clone, so each update costs one extra query.
			If Me._registroFoiAlterado() Then
				dao._alterar(Me.BDados, Me)
			End If
		Catch ex As Exception
            
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Deletes by the six key fields alone, with no validation and no checksum check.
	''' </summary>
	Friend Sub _excluir()
		Try

			Dim dao As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL()
			dao._excluir(Me.BDados, Me.CdCartao, Me.CdPessoaUsuaria, Me.CdTipoCartao, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora)
		Catch ex As Exception
            
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' The clone keeps this object's key, and _consultar overwrites it with the stored values. If
	''' no row matches, the clone keeps the copied values, compares equal and the method returns
	''' False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim objetoNoBanco As VendaCartaoPorCupomFiscalBO = Me._clonarObjeto
		objetoNoBanco._consultar()
		Return Me._objetoEIgual(objetoNoBanco) = False
	End Function

	''' <summary>
	''' Copies the nine business fields through the setters; NoCheckSum, NoEdicaoObjeto and
	''' IcSincronizando are left at their defaults in the copy.
	''' </summary>
	Friend Function _clonarObjeto() As VendaCartaoPorCupomFiscalBO
		Dim objClone As New VendaCartaoPorCupomFiscalBO(Me.BDados)

		With objClone
			.CdCartao = Me.CdCartao
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdTipoCartao = Me.CdTipoCartao
			.DtAprovacao = Me.DtAprovacao
			.DtEmissao = Me.DtEmissao
			.IcAprovado = Me.IcAprovado
			.IcSincronizado = Me.IcSincronizado
			.NoCupomFiscal = Me.NoCupomFiscal
			.NoImpressora = Me.NoImpressora
		End With

		Return objClone

	End Function

	''' <summary>
	''' Compares the nine business fields in order and returns False at the first difference;
	''' NoCheckSum is not compared.
	''' </summary>
	Friend Function _objetoEIgual(VendaCartaoPorCupomFiscalBO As VendaCartaoPorCupomFiscalBO) As Boolean
		Dim objetoComparado As VendaCartaoPorCupomFiscalBO
		objetoComparado = VendaCartaoPorCupomFiscalBO

		If objetoComparado.CdCartao <> Me.CdCartao Then
			Return False
		ElseIf objetoComparado.CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
			Return False
		ElseIf objetoComparado.CdTipoCartao <> Me.CdTipoCartao Then
			Return False
		ElseIf objetoComparado.DtAprovacao <> Me.DtAprovacao Then
			Return False
		ElseIf objetoComparado.DtEmissao <> Me.DtEmissao Then
			Return False
		ElseIf objetoComparado.IcAprovado <> Me.IcAprovado Then
			Return False
		ElseIf objetoComparado.IcSincronizado <> Me.IcSincronizado Then
			Return False
		ElseIf objetoComparado.NoCupomFiscal <> Me.NoCupomFiscal Then
			Return False
		ElseIf objetoComparado.NoImpressora <> Me.NoImpressora Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Delegates to the DAL's identifier query with the shared connection.
	''' </summary>
	Private Function _consultarIdentificadorVendaCartaoPorCupomFiscal(ByRef dal As IVendaCartaoPorCupomFiscalDAL) As Integer
		Return dal._consultarIdentificador(Me.BDados)
	End Function

	''' <summary>
	''' Gathers every failed rule into one list and throws a single ErroValidacaoException, so the
	''' caller sees all problems at once.
	''' </summary>
	Private Sub _validar()
		Dim dao As IVendaCartaoPorCupomFiscalDAL = FabricaDeDados.FabricarVendaCartaoPorCupomFiscalDAL()
		Dim listaErros As New List(Of ExceptionValidacaoVO)
		Dim achouErro As Boolean = False

		If Me.IcSincronizando Then
			Return
		End If

		' Optimistic concurrency check: if NoCheckSum was 120 when the row was loaded and the
		' stored checksum is now 121, the update is refused as stale.
		If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
			Dim checkSum As Integer
			checkSum = dao._obterNoCheckSum(Me.BDados, Me.CdCartao, Me.CdPessoaUsuaria, Me.CdTipoCartao, Me.DtEmissao, Me.NoCupomFiscal, Me.NoImpressora)
			If checkSum <> Me.NoCheckSum Then
				listaErros.Add(New ExceptionValidacaoVO("NoCupomFiscal", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				achouErro = True
			End If
		End If

		' Zero, or DateTime.MinValue for DtEmissao, means the field was never filled in, matching
		' the key checks in _consultar.
		If Me.CdPessoaUsuaria = 0 Then
			listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
			achouErro = True
		End If

		If Me.CdCartao = 0 Then
			listaErros.Add(New ExceptionValidacaoVO("CdCartao", "Obrigatório"))
			achouErro = True
		End If

		If Me.CdTipoCartao = 0 Then
			listaErros.Add(New ExceptionValidacaoVO("CdTipoCartao", "Obrigatório"))
			achouErro = True
		End If

		If Me.DtEmissao = Nothing Then
			listaErros.Add(New ExceptionValidacaoVO("DtEmissao", "Obrigatório"))
			achouErro = True
		End If

		If Me.NoCupomFiscal = 0 Then
			listaErros.Add(New ExceptionValidacaoVO("NoCupomFiscal", "Obrigatório"))
			achouErro = True
		End If

		If Me.NoImpressora = 0 Then
			listaErros.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))
			achouErro = True
		End If

		If achouErro = True Then
			' The message includes the coupon number, and listaErros carries one entry per failed
			' field.
			Throw New ErroValidacaoException(String.Format("Erro na validação da Venda Cartão Por Cupom fiscal {0}", Me.NoCupomFiscal.ToString()), Nothing, listaErros)
		End If
	End Sub
End Class
