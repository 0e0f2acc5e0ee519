' Holds one cash-withdrawal record in memory and moves it to and from storage through the
' ISangriaDAL returned by FabricaDeDados. Change-tracked property setters raise a shared flag;
' _consultar loads a row by user and withdrawal code, and then clears that flag. _salvar sends the
' object to _incluir or _alterar. Both run _validar first, and _alterar writes only when a freshly
' loaded clone differs from the current values. IncluirLanCaixaGeral can also post a matching
' negative entry to the general cash ledger and keep the returned entry number.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class SangriaBO
	Private _conexao as System.Data.Common.DbConnection
	Private _cdCaixa As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdSangria As Integer
	Private _cdTipoRecebimento As Byte
	Private _cdTipoSangria As Integer
	Private _dtEmissao As Date
	Private _icSincronizado As Boolean
	Private _noAcertoAbastecimento As Integer
	Private _noAtualizacao As Integer
	Private _noBDFezAtualizacao As Integer
	Private _noColetaDeSangria As Integer
	Private _noCoo As Integer
	Private _noIdentificacao As Integer
	Private _noImpressora As Byte
	Private _noLancamentoCaixaGeral As Integer
	Private _vlConferenciaDeSangria As Decimal
	Private _vlSangria As Decimal
	Private _nmTipoRecebimento As String
	Private _dsAbertura As String
	Private _noSequencial As String
	Private _cdCaixaOrigem As Integer
	Private _nmPessoa As String
	Private _nmTipoSangria As String
	Private _noSangriaNaoRegistrada As Integer
	Private _somaDeVlSangria As Decimal
	Private _somaDeVlConferenciaDeSangria As Decimal
	Private _noCheckSum As Integer

	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Assigning Nothing to a Boolean gives False, so a new object starts unchanged. Any flagged
	''' setter that receives a different value sets this True, and a completed _consultar sets it
	''' back to False.
	''' </summary>
	Private _icFoiAtualizado As Boolean = Nothing
	Private _idConexaoCarregada As Integer

	''' <summary>
	''' Only stores the database reference. Every DAL call on this object passes it through the
	''' BDados property, so the object cannot be used until this is set.
	''' </summary>
	Friend Sub New(byRef BDados as BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Each data property below follows the same pattern: the setter writes and raises the change
	''' flag only when the new value differs. Assigning the same value leaves FoiAtualizado as it
	''' was.
	''' </summary>
	Public Property CdCaixa As Integer
		Get
			Return _cdCaixa
		End Get
		Set (value As Integer)
			If Not (_cdCaixa = value) Then
				_cdCaixa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPessoaUsuaria As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set (value As Integer)
			If Not (_cdPessoaUsuaria = value) Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdSangria As Integer
		Get
			Return _cdSangria
		End Get
		Set (value As Integer)
			If Not (_cdSangria = value) Then
				_cdSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoRecebimento As Byte
		Get
			Return _cdTipoRecebimento
		End Get
		Set (value As Byte)
			If Not (_cdTipoRecebimento = value) Then
				_cdTipoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoSangria As Integer
		Get
			Return _cdTipoSangria
		End Get
		Set (value As Integer)
			If Not (_cdTipoSangria = value) Then
				_cdTipoSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtEmissao As Date
		Get
			Return _dtEmissao
		End Get
		Set (value As Date)
			If Not (_dtEmissao = value) Then
				_dtEmissao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcSincronizado As Boolean
		Get
			Return _icSincronizado
		End Get
		Set (value As Boolean)
			If Not (_icSincronizado = value) Then
				_icSincronizado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoAcertoAbastecimento As Integer
		Get
			Return _noAcertoAbastecimento
		End Get
		Set (value As Integer)
			If Not (_noAcertoAbastecimento = value) Then
				_noAcertoAbastecimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoAtualizacao As Integer
		Get
			Return _noAtualizacao
		End Get
		Set (value As Integer)
			If Not (_noAtualizacao = value) Then
				_noAtualizacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoBDFezAtualizacao As Integer
		Get
			Return _noBDFezAtualizacao
		End Get
		Set (value As Integer)
			If Not (_noBDFezAtualizacao = value) Then
				_noBDFezAtualizacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoColetaDeSangria As Integer
		Get
			Return _noColetaDeSangria
		End Get
		Set (value As Integer)
			If Not (_noColetaDeSangria = value) Then
				_noColetaDeSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCoo As Integer
		Get
			Return _noCoo
		End Get
		Set (value As Integer)
			If Not (_noCoo = value) Then
				_noCoo = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoIdentificacao As Integer
		Get
			Return _noIdentificacao
		End Get
		Set (value As Integer)
			If Not (_noIdentificacao = value) Then
				_noIdentificacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoImpressora As Byte
		Get
			Return _noImpressora
		End Get
		Set (value As Byte)
			If Not (_noImpressora = value) Then
				_noImpressora = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoLancamentoCaixaGeral As Integer
		Get
			Return _noLancamentoCaixaGeral
		End Get
		Set (value As Integer)
			If Not (_noLancamentoCaixaGeral = value) Then
				_noLancamentoCaixaGeral = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlConferenciaDeSangria As Decimal
		Get
			Return _vlConferenciaDeSangria
		End Get
		Set (value As Decimal)
			If Not (_vlConferenciaDeSangria = value) Then
				_vlConferenciaDeSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlSangria As Decimal
		Get
			Return _vlSangria
		End Get
		Set (value As Decimal)
			If Not (_vlSangria = value) Then
				_vlSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmTipoRecebimento As String
		Get
			Return _nmTipoRecebimento
		End Get
		Set (value As String)
			If Not (_nmTipoRecebimento = value) Then
				_nmTipoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsAbertura As String
		Get
			Return _dsAbertura
		End Get
		Set (value As String)
			If Not (_dsAbertura = value) Then
				_dsAbertura = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSequencial As String
		Get
			Return _noSequencial
		End Get
		Set (value As String)
			If Not (_noSequencial = value) Then
				_noSequencial = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdCaixaOrigem As Integer
		Get
			Return _cdCaixaOrigem
		End Get
		Set (value As Integer)
			If Not (_cdCaixaOrigem = value) Then
				_cdCaixaOrigem = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmPessoa As String
		Get
			Return _nmPessoa
		End Get
		Set (value As String)
			If Not (_nmPessoa = value) Then
				_nmPessoa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmTipoSangria As String
		Get
			Return _nmTipoSangria
		End Get
		Set (value As String)
			If Not (_nmTipoSangria = value) Then
				_nmTipoSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSangriaNaoRegistrada As Integer
		Get
			Return _noSangriaNaoRegistrada
		End Get
		Set (value As Integer)
			If Not (_noSangriaNaoRegistrada = value) Then
				_noSangriaNaoRegistrada = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property SomaDeVlSangria As Decimal
		Get
			Return _somaDeVlSangria
		End Get
		Set (value As Decimal)
			If Not (_somaDeVlSangria = value) Then
				_somaDeVlSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property SomaDeVlConferenciaDeSangria As Decimal
		Get
			Return _somaDeVlConferenciaDeSangria
		End Get
		Set (value As Decimal)
			If Not (_somaDeVlConferenciaDeSangria = value) Then
				_somaDeVlConferenciaDeSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike the data properties, this setter does not raise the change flag. Loading or copying a
	''' checksum therefore never marks the record as edited.
	''' </summary>
	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set (value As Integer)
			_noCheckSum = value
		End Set
	End Property


	''' <summary>
	''' Selects the save path in _salvar and turns on the checksum check in _validar. Setting it
	''' does not raise the change flag.
	''' </summary>
	Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set (value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' When True, _validar returns at once, so a record can be written with no required-field or
	''' checksum checks.
	''' </summary>
	Public Property IcSincronizando As Boolean
		Get
			Return _icSincronizando
		End Get
		Set (value As Boolean)
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property

	''' <summary>
	''' Resets every data field to its type default or an empty string, without going through the
	''' setters, so the change flag, edit mode and sync flag stay as they were.
	''' </summary>
	Public Sub Limpar()
		_cdCaixa = Nothing
		_cdPessoaUsuaria = Nothing
		_cdSangria = Nothing
		_cdTipoRecebimento = Nothing
		_cdTipoSangria = Nothing
		_dtEmissao = Nothing
		_icSincronizado = Nothing
		_noAcertoAbastecimento = Nothing
		_noAtualizacao = Nothing
		' -1, not 0, is the empty marker here. It matches the value _consultar uses when the
		' column is null.
		_noBDFezAtualizacao = -1
		_noColetaDeSangria = Nothing
		_noCoo = Nothing
		_noIdentificacao = Nothing
		_noImpressora = Nothing
		_noLancamentoCaixaGeral = Nothing
		_vlConferenciaDeSangria = Nothing
		_vlSangria = Nothing
		_nmTipoRecebimento = String.Empty
		_dsAbertura = String.Empty
		_noSequencial = String.Empty
		_cdCaixaOrigem = Nothing
		_nmPessoa = String.Empty
		_nmTipoSangria = String.Empty
		_somaDeVlSangria = Nothing
		_somaDeVlConferenciaDeSangria = Nothing
		_noCheckSum = Nothing
	End Sub

	''' <summary>
	''' Reports whether any tracked setter changed a value since construction or the last
	''' _consultar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado 
	End Function

	Public Sub DefinirBDados(byRef BDados as BancoDeDados)
		_BDados = BDados
	End Sub

	Friend Sub _consultar()
		' Both parts of the key are required. A zero in either one fails before any database call
		' is made.
		If Me.CdPessoaUsuaria = 0 OrElse Me.CdSangria = 0 Then
			Throw New Exception("Erro na consulta da Sangria, não foi informado o código para pesquisa")
		End If
		Dim _dal As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
		Dim _rs As System.Data.Common.DbDataReader = Nothing
		Try
			' The user and withdrawal codes are the only filters given. The remaining positional
			' filter arguments are left Nothing.
			_rs = _dal._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, Me.CdSangria, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Only the first row is read. If no row is returned, the properties keep the values
			' they had before the call.
			If _rs.Read Then
				' Each column is copied through its property setter. A null column becomes the
				' property's empty value: 0, False, Nothing or String.Empty, and -1 for
				' NoBDFezAtualizacao.
				If Not _rs("Cd_Caixa") Is DBNull.Value Then Me.CdCaixa = _rs("Cd_Caixa") Else Me.CdCaixa = 0
				If Not _rs("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = _rs("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = 0
				If Not _rs("Cd_Sangria") Is DBNull.Value Then Me.CdSangria = _rs("Cd_Sangria") Else Me.CdSangria = 0
				If Not _rs("Cd_TipoRecebimento") Is DBNull.Value Then Me.CdTipoRecebimento = _rs("Cd_TipoRecebimento") Else Me.CdTipoRecebimento = 0
				If Not _rs("Cd_TipoSangria") Is DBNull.Value Then Me.CdTipoSangria = _rs("Cd_TipoSangria") Else Me.CdTipoSangria = 0
				If Not _rs("Dt_Emissao") Is DBNull.Value Then Me.DtEmissao = _rs("Dt_Emissao") Else Me.DtEmissao = Nothing
				If Not _rs("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = _rs("Ic_Sincronizado") Else Me.IcSincronizado = False
				If Not _rs("No_AcertoAbastecimento") Is DBNull.Value Then Me.NoAcertoAbastecimento = _rs("No_AcertoAbastecimento") Else Me.NoAcertoAbastecimento = 0
				If Not _rs("No_Atualizacao") Is DBNull.Value Then Me.NoAtualizacao = _rs("No_Atualizacao") Else Me.NoAtualizacao = 0
				If Not _rs("No_BDFezAtualizacao") Is DBNull.Value Then Me.NoBDFezAtualizacao = _rs("No_BDFezAtualizacao") Else Me.NoBDFezAtualizacao = -1
				If Not _rs("No_ColetaDeSangria") Is DBNull.Value Then Me.NoColetaDeSangria = _rs("No_ColetaDeSangria") Else Me.NoColetaDeSangria = 0
				If Not _rs("No_Coo") Is DBNull.Value Then Me.NoCoo = _rs("No_Coo") Else Me.NoCoo = 0
				If Not _rs("No_Identificacao") Is DBNull.Value Then Me.NoIdentificacao = _rs("No_Identificacao") Else Me.NoIdentificacao = 0
				If Not _rs("No_Impressora") Is DBNull.Value Then Me.NoImpressora = _rs("No_Impressora") Else Me.NoImpressora = 0
				If Not _rs("No_LancamentoCaixaGeral") Is DBNull.Value Then Me.NoLancamentoCaixaGeral = _rs("No_LancamentoCaixaGeral") Else Me.NoLancamentoCaixaGeral = 0
				If Not _rs("Vl_ConferenciaDeSangria") Is DBNull.Value Then Me.VlConferenciaDeSangria = _rs("Vl_ConferenciaDeSangria") Else Me.VlConferenciaDeSangria = Nothing
				If Not _rs("Vl_Sangria") Is DBNull.Value Then Me.VlSangria = _rs("Vl_Sangria") Else Me.VlSangria = Nothing
				If Not _rs("Nm_TipoRecebimento") Is DBNull.Value Then Me.NmTipoRecebimento = _rs("Nm_TipoRecebimento") Else Me.NmTipoRecebimento = String.Empty
				If Not _rs("Ds_Abertura") Is DBNull.Value Then Me.DsAbertura = _rs("Ds_Abertura") Else Me.DsAbertura = String.Empty
				If Not _rs("No_Sequencial") Is DBNull.Value Then Me.NoSequencial = _rs("No_Sequencial") Else Me.NoSequencial = String.Empty
				If Not _rs("Cd_CaixaOrigem") Is DBNull.Value Then Me.CdCaixaOrigem = _rs("Cd_CaixaOrigem") Else Me.CdCaixaOrigem = 0
				If Not _rs("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = _rs("No_CheckSum") Else Me.NoCheckSum = Nothing
			End If
			' The loads above went through the setters and raised the change flag. Clearing it
			' here makes a freshly loaded object report no changes.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed whether the load succeeds or throws.
			If Not _rs Is Nothing Then _rs.Close()
		End Try
	End Sub

	''' <summary>
	''' An explicit Incluindo or Alterando mode is obeyed without checking the database. Any other
	''' mode asks the DAL whether the key already exists and updates or inserts to match. On that
	''' path NoEdicaoObjeto is not Alterando, so _validar skips the checksum comparison.
	''' </summary>
	Friend Sub _salvar()
		Try
			If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
				Me._incluir()
			ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
				Me._alterar()
			Else
				Dim _dal As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
				If _dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdSangria) Then
					Call Me._alterar()
				Else
					Call Me._incluir()
				End If
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Returns the withdrawal code of the inserted record, whether it was supplied or generated
	''' here.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim _dal As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
			' A zero code means no identifier has been assigned yet. A new one is fetched before
			' _validar runs, so the required CdSangria check passes.
			If Me.CdSangria = 0 Then
				Me.CdSangria = Me._consultarIdentificadorSangria(_dal)
			End If
			' carrega , prepara e valida os dados antes de incluir
			Me._validar()
			' incluir
			_dal._incluir(Me.BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
		Return Me.CdSangria
	End Function

	''' <summary>
	''' No return type is declared, so this returns Object: CdSangria when an update is written, and
	''' Nothing when nothing differs from the stored row.
	''' </summary>
	Friend Function _alterar()
		Try
			' chama a validação antes de gerar o sql
			Me._validar()
			Dim _dal As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
			If Me._registroFoiAlterado() Then
				' alterar
				_dal._alterar(Me.BDados, Me)
			Else
				Exit Function
			End If
		Catch ex As Exception
			Throw ex
		End Try
		Return Me.CdSangria
	End Function

	Friend Sub _excluir()
		Try
			Dim _dal As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
			Call _dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdSangria)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Builds a copy with the same key and reloads it from the database, so the copy holds the
	''' stored values. The result is True when any compared column differs from the in-memory
	''' values. If the row is not found, the copy keeps the copied values and compares as equal.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim _sangriaBO As SangriaBO
		_sangriaBO = Me._clonarObjeto()
		_sangriaBO._consultar()
		Return Not Me._objetoEIgual(_sangriaBO)
	End Function

	''' <summary>
	''' Copies the key and the columns that _objetoEIgual compares, plus NoAtualizacao and
	''' NoBDFezAtualizacao. The text fields, the sums and the checksum are not copied. The copy
	''' shares this object's database reference.
	''' </summary>
	Friend Function _clonarObjeto() As SangriaBO
		Dim _SangriaBO As New SangriaBO(Me.BDados)
		With _SangriaBO
		   .CdCaixa = Me.CdCaixa
		   .CdPessoaUsuaria = Me.CdPessoaUsuaria
		   .CdSangria = Me.CdSangria
		   .CdTipoRecebimento = Me.CdTipoRecebimento
		   .CdTipoSangria = Me.CdTipoSangria
		   .DtEmissao = Me.DtEmissao
		   .IcSincronizado = Me.IcSincronizado
		   .NoAcertoAbastecimento = Me.NoAcertoAbastecimento
		   .NoAtualizacao = Me.NoAtualizacao
		   .NoBDFezAtualizacao = Me.NoBDFezAtualizacao
		   .NoColetaDeSangria = Me.NoColetaDeSangria
		   .NoCoo = Me.NoCoo
		   .NoIdentificacao = Me.NoIdentificacao
		   .NoImpressora = Me.NoImpressora
		   .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
		   .VlConferenciaDeSangria = Me.VlConferenciaDeSangria
		   .VlSangria = Me.VlSangria
		   .CdCaixaOrigem = Me.CdCaixaOrigem
		End With
		Return _SangriaBO
	End Function

	''' <summary>
	''' Compares sixteen columns one by one and stops at the first difference. NoAtualizacao,
	''' NoBDFezAtualizacao, the text fields, the sums and the checksum do not affect the result.
	''' </summary>
	Friend Function _objetoEIgual(byVal SangriaBO as SangriaBO) As Boolean
		With SangriaBO
		   If Not .CdCaixa = Me.CdCaixa Then Return False
		   If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
		   If Not .CdSangria = Me.CdSangria Then Return False
		   If Not .CdTipoRecebimento = Me.CdTipoRecebimento Then Return False
		   If Not .CdTipoSangria = Me.CdTipoSangria Then Return False
		   If Not .DtEmissao = Me.DtEmissao Then Return False
		   If Not .IcSincronizado = Me.IcSincronizado Then Return False
		   If Not .NoAcertoAbastecimento = Me.NoAcertoAbastecimento Then Return False
		   If Not .NoColetaDeSangria = Me.NoColetaDeSangria Then Return False
		   If Not .NoCoo = Me.NoCoo Then Return False
		   If Not .NoIdentificacao = Me.NoIdentificacao Then Return False
		   If Not .NoImpressora = Me.NoImpressora Then Return False
		   If Not .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral Then Return False
		   If Not .VlConferenciaDeSangria = Me.VlConferenciaDeSangria Then Return False
		   If Not .VlSangria = Me.VlSangria Then Return False
		   If Not .CdCaixaOrigem = Me.CdCaixaOrigem Then Return False
		End With
		Return True
	End Function

	''' <summary>
	''' Asks the DAL for the next withdrawal identifier on this object's database.
	''' </summary>
	Private Function _consultarIdentificadorSangria(byRef dal as ISangriaDAL) As Integer
		Return dal._consultarIdentificador(Me.BDados)
	End Function

	Private Sub _validar()

		Dim _dal As ISangriaDAL = FabricaDeDados.FabricarSangriaDAL
		Dim _colExc As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
		Dim _icEx As Boolean = False
		Dim _noCheckSumTemp As Integer

		' During synchronization, none of the checks below run.
		If Me.IcSincronizando Then Exit Sub

		'verificação do checksum caso esteja alterando um registro
		If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
			_noCheckSumTemp = _dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdSangria)
			If Me.NoCheckSum <> _noCheckSumTemp Then
				Dim _ex As New ExceptionValidacaoVO("NoCheckSum", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'")
				_colExc.Add(_ex)
				_icEx = True
			End If
		End If

		' Validação evitando que registro seja inválido
		If Me.CdPessoaUsuaria = 0 Then
			Dim _exc As New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria")
			_colExc.Add(_exc)
			_icEx = True
		End If
		If Me.CdSangria = 0 Then
			Dim _exc As New ExceptionValidacaoVO("CdSangria", "Obrigatório CdSangria")
			_colExc.Add(_exc)
			_icEx = True
		End If
		If Me.CdCaixa = 0 Then
			Dim _exc As New ExceptionValidacaoVO("CdCaixa", "Obrigatório CdCaixa")
			_colExc.Add(_exc)
			_icEx = True
		End If
		If Me.CdTipoRecebimento = 0 Then
			Dim _exc As New ExceptionValidacaoVO("CdTipoRecebimento", "Obrigatório CdTipoRecebimento")
			_colExc.Add(_exc)
			_icEx = True
		End If
		If Me.CdTipoSangria = 0 Then
			Dim _exc As New ExceptionValidacaoVO("CdTipoSangria", "Obrigatório CdTipoSangria")
			_colExc.Add(_exc)
			_icEx = True
		End If
		' Nothing is the Date default, so an emission date that was never set counts as missing.
		If Me.DtEmissao = Nothing Then
			Dim _exc As New ExceptionValidacaoVO("DtEmissao", "Obrigatório DtEmissao")
			_colExc.Add(_exc)
			_icEx = True
		End If
		' A zero amount is treated as missing. Negative amounts pass this check.
		If Me.VlSangria = 0 Then
			Dim _exc As New ExceptionValidacaoVO("VlSangria", "Obrigatório VlSangria")
			_colExc.Add(_exc)
			_icEx = True
		End If
		' One ErroValidacaoException carries the whole list. Its message includes the printer
		' number.
		If _icEx Then Throw New ErroValidacaoException(String.Format("Erro na validação da Sangria {0}", Me.NoImpressora.ToString), Nothing, _colExc)
	End Sub

	''' <summary>
	''' 	Método responsável por incluir um lançamento de caixa geral 
	''' </summary>
	''' <returns>Esta função retornará o número inicial do lançamento.</returns>
	''' <remarks></remarks>
	Friend Function IncluirLanCaixaGeral() As Integer
		Dim _boLanCaixaGeral As LanCaixaGeralBO
		' Withdrawals of type 2 create no ledger entry. The function then ends without a Return
		' and yields the Integer default, 0.
		If CdTipoSangria <> 2 Then
			_boLanCaixaGeral = New LanCaixaGeralBO(Me.BDados)
			With _boLanCaixaGeral
				.CdPessoaUsuaria = Me.CdPessoaUsuaria
				' The entry number starts empty. The ledger object's _incluir supplies it, and its
				' return value is stored back below.
				.NoLancamentoCaixaGeral = Nothing
				.DtLancamento = Now
				' The withdrawn amount goes out as a negative value in both balance and amount.
				' For example, VlSangria 150.00 gives -150.00.
				.VlSaldo = Me.VlSangria * -1
				.VlLancamento = Me.VlSangria * -1
				.DsHistorico = "SANGRIA : " & Me.CdSangria.ToString & " ,CAIXA :" & Contexto.CdCaixa & " ,ABERTO :" & Me.DtEmissao.ToString & " ,FUNCIONÁRIO.:" & Contexto.UsuarioBO.NmFuncionario
				.CdCaixa = Contexto.CdCaixa
				.NoSequenciaLancamentoCaixa = Nothing
				' This second assignment overrides the one from Contexto two lines up, so the
				' entry carries this record's own CdCaixa.
				.CdCaixa = Me.CdCaixa

				.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo
				' The new ledger entry number is stored through the tracked setter, so if it
				' differs this record reports a change.
				Me.NoLancamentoCaixaGeral = CInt(._incluir())
			End With
			Return Me.NoLancamentoCaixaGeral
		End If
	End Function

End Class
