' Represents one stored entry note as a change-tracked business object. Tracked property setters
' raise a dirty flag; _consultar loads a row by CdFornecedor, CdPessoaUsuaria, CdTipoNF and
' NoNota; _salvar, _incluir, _alterar and _excluir write through an INotaEntradaDAL from
' FabricaDeDados. Inserts and updates run _validar first, which collects every failed rule and
' throws them together, and for a concluded note rebuilds totals from the items via _obterItens
' and CalcularValoresNota. Related objects (supplier, transporter, note type, expense, ICMS entry
' register, accounts payable) are cached per instance and dropped when the context connection id
' changes. A second group sends, queries, voids, cancels, prints and mails the NF-e, recording
' each outcome through _atualizarAndamentoDaNotaDeEntrada.
Imports System.IO
Imports BriviLio.Valor.Comum

''' <summary>
''' The Friend constructor limits creation to code in the same assembly; everything else about an
''' instance is set through properties or loaded by _consultar.
''' </summary>
Public Class NotaEntradaBO

	''' <summary>
	''' Lazily built helper handed out by RegistroDeEntradaICMS; set back to Nothing by
	''' _verificarConexao together with the other cached helpers.
	''' </summary>
	Dim _RegistroDeEntradaICMSBO As RegistroDeEntradaICMSBO
	''' <summary>
	''' Used by _incluir and _alterar to regenerate the ICMS entry register after a write. The same
	''' helper instance is reused for every call while the connection id stays the same.
	''' </summary>
	Private Function RegistroDeEntradaICMS() As RegistroDeEntradaICMSBO
		' The helper is rebuilt when none exists yet or when the context connection id differs
		' from the id stored in _idConexaoCarregada. That stored id is shared with the other
		' cached helpers, so a change of id drops all of them together.
		_verificarConexao()
		If _RegistroDeEntradaICMSBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_RegistroDeEntradaICMSBO = New RegistroDeEntradaICMSBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		Return _RegistroDeEntradaICMSBO
	End Function

	''' <summary>
	''' Called at the start of every cached-helper accessor. When the id stored in
	''' _idConexaoCarregada no longer matches Contexto.IdConexao, all six cached helpers are dropped
	''' at once and the new id is recorded, so a helper built for an earlier connection is never
	''' handed out; the accessor then sees Nothing and builds a fresh one with BDados.
	''' </summary>
	Private Sub _verificarConexao()
		If _idConexaoCarregada <> Contexto.IdConexao Then
			_RegistroDeEntradaICMSBO = Nothing
			_ContaAPagarBO = Nothing
			_pessoaBO = Nothing
			_pessoaTransporteBO = Nothing
			_tipoNFBO = Nothing
			_DespesaBO = Nothing
			_idConexaoCarregada = Contexto.IdConexao
		End If
	End Sub

	''' <summary>
	''' Cached helper for ContaAPagar, rebuilt under the same rules as the ICMS register helper.
	''' </summary>
	Dim _ContaAPagarBO As ContaAPagarBO
	''' <summary>
	''' Only used after an insert outside synchronization, to update the posting date of the
	''' accounts payable matched by company, note type, supplier and note number.
	''' </summary>
	Private Function ContaAPagar() As ContaAPagarBO
		_verificarConexao()
		If _ContaAPagarBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_ContaAPagarBO = New ContaAPagarBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		Return _ContaAPagarBO
	End Function

	''' <summary>
	''' Backing fields for the public properties. The tracked setters below compare with the stored
	''' value and raise _icFoiAtualizado only on a real change.
	''' </summary>
	Private _cdCfop As String
	Private _cdForFrete As Integer
	Private _cdFornecedor As Integer
	Private _cdOperacao As Byte
	Private _dsOperacao As String
	Private _cdPessoaUsuaria As Integer
	Private _cdTipoNF As Byte
	Private _cdVeiculo1 As String
	Private _cdVeiculo2 As String
	Private _dsChaveNfe As String
	Private _dsSerie As String
	Private _dtEmissao As Date
	Private _dtEntrega As Date
	Private _dtSaida As Date
	Private _icConcluido As Boolean
	Private _icNotaAvulsa As Boolean
	Private _icSincronizado As Boolean
	Private _noConhFrete As String
	Private _noDespesa As Integer
	Private _noEntrada As Integer
	Private _noNota As Integer
	Private _noTipoEntrada As Byte
	Private _noTipoFrete As Byte
	Private _vlAcrescimoGeral As Decimal
	Private _vlBasCalIcms As Decimal
	Private _vlBasCalIcmsST As Decimal
	Private _vlBCCofins As Decimal
	Private _vlBCPis As Decimal
	Private _vlDescontoGeral As Decimal
	Private _vlFrete As Decimal
	Private _vlFreteCTRC As Decimal
	Private _vlIcms As Decimal
	Private _vlIcmsST As Decimal
	Private _vlIPI As Decimal
	Private _vlOutrasDespesas As Decimal
	Private _vlSeguro As Decimal
	Private _vlTotal As Decimal
	Private _vlTotProd As Decimal
	Private _nmFornecedor As String
	Private _dsChaveNfeOrigem As String
	Private _dsMotivoRejeicao As String
	Private _dsProtocoloCancelamento As String
	Private _dsProtocoloNfe As String
	Private _icCancelada As Boolean
	Private _nmObservacao As String
	Private _noStatusNFe As Integer
	Private _VlFCP As Decimal
	Private _VlFCPST As Decimal
	Private _VlFCPSTRet As Decimal
	''' <summary>
	''' The fields from _vlIpiItem through _noSitTributaria are not filled by _consultar, copied by
	''' _clonarObjeto or compared by _objetoEIgual; they hold only what a caller assigns.
	''' </summary>
	Private _vlIpiItem As Decimal
	Private _txIcms As Decimal
	Private _txIcmsST As Decimal
	Private _vlBaseCalculoIcmsSt As Decimal
	Private _vlBaseCalculoIcms As Decimal
	Private _vlDesconto As Decimal
	Private _qtUnidadeItem As Decimal
	Private _cdProdutoItem As Integer
	Private _noItem As Integer
	Private _noSitTributaria As Integer
	Private _dsModeloNF As String
	Private _nmTransportador As String
	Private _dsMesAnoReferencia As String
	''' <summary>
	''' Row checksum filled by _consultar. _validar compares it with the stored checksum before an
	''' update to detect a row changed since it was read.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' Drives the branch taken by _salvar and turns on the checksum test in _validar. Limpar does
	''' not reset it.
	''' </summary>
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	''' <summary>
	''' While True, _validar returns at once and the parameterless _incluir and _alterar skip the
	''' ICMS register and accounts payable follow-ups.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag: set by any tracked setter that changes a value and cleared only at the end of
	''' _consultar; FoiAtualizado reports it.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	''' <summary>
	''' Connection id the cached helpers were built for. It starts at 0, so the first accessor call
	''' compares 0 with the context id.
	''' </summary>
	Private _idConexaoCarregada As Integer
	''' <summary>
	''' Scratch totals rebuilt from the items by CalcularValoresNota and read back by _validar in
	''' the same call. It lives on the instance, so its values remain after validation ends.
	''' </summary>
	Dim ValoresCalculadosVO As New ValoresCalculadosVO

	''' <summary>
	''' Cached related objects, filled on demand by _obterPessoa, _obterpessoaTransporte,
	''' _obtertipoNF and _obterDespesa and reset to Nothing by _verificarConexao. Friend access lets
	''' code in the same assembly read them directly.
	''' </summary>
	Friend _pessoaBO As PessoaBO
	Friend _pessoaTransporteBO As PessoaBO
	Friend _tipoNFBO As TipoNFBO
	Friend _DespesaBO As DespesaBO

	''' <summary>
	''' Only the database handle is stored. Every other field starts at its type default: Nothing
	''' for strings, zero for numbers, Date.MinValue for dates, and False for the dirty flag.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

#Region "Get\Sget"

	''' <summary>
	''' Setters in this region share one pattern: assign and set _icFoiAtualizado only when the new
	''' value differs. VB string comparison treats Nothing and an empty string as equal, so
	''' replacing Nothing with String.Empty does not count as a change.
	''' </summary>
	Public Property CdCfop() As String
		Get
			Return _cdCfop
		End Get
		Set(ByVal Value As String)
			If _cdCfop <> Value Then
				_cdCfop = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdForFrete() As Integer
		Get
			Return _cdForFrete
		End Get
		Set(ByVal Value As Integer)
			If _cdForFrete <> Value Then
				_cdForFrete = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdFornecedor() As Integer
		Get
			Return _cdFornecedor
		End Get
		Set(ByVal Value As Integer)
			If _cdFornecedor <> Value Then
				_cdFornecedor = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdOperacao() As Byte
		Get
			Return _cdOperacao
		End Get
		Set(ByVal Value As Byte)
			If _cdOperacao <> Value Then
				_cdOperacao = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsOperacao() As String
		Get
			Return _dsOperacao
		End Get
		Set(ByVal Value As String)
			If _dsOperacao <> Value Then
				_dsOperacao = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPessoaUsuaria() As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(ByVal Value As Integer)
			If _cdPessoaUsuaria <> Value Then
				_cdPessoaUsuaria = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoNF() As Byte
		Get
			Return _cdTipoNF
		End Get
		Set(ByVal Value As Byte)
			If _cdTipoNF <> Value Then
				_cdTipoNF = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdVeiculo1() As String
		Get
			Return _cdVeiculo1
		End Get
		Set(ByVal Value As String)
			If _cdVeiculo1 <> Value Then
				_cdVeiculo1 = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdVeiculo2() As String
		Get
			Return _cdVeiculo2
		End Get
		Set(ByVal Value As String)
			If _cdVeiculo2 <> Value Then
				_cdVeiculo2 = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsChaveNfe() As String
		Get
			Return _dsChaveNfe
		End Get
		Set(ByVal Value As String)
			If _dsChaveNfe <> Value Then
				_dsChaveNfe = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsSerie() As String
		Get
			Return _dsSerie
		End Get
		Set(ByVal Value As String)
			If _dsSerie <> Value Then
				_dsSerie = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Date.MinValue means not informed. _validar compares this date with DtSaida and DtEntrega,
	''' and with the yyMM digits inside a 44-character key.
	''' </summary>
	Public Property DtEmissao() As Date
		Get
			Return _dtEmissao
		End Get
		Set(ByVal Value As Date)
			If _dtEmissao <> Value Then
				_dtEmissao = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtEntrega() As Date
		Get
			Return _dtEntrega
		End Get
		Set(ByVal Value As Date)
			If _dtEntrega <> Value Then
				_dtEntrega = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtSaida() As Date
		Get
			Return _dtSaida
		End Get
		Set(ByVal Value As Date)
			If _dtSaida <> Value Then
				_dtSaida = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Setting this to True makes _validar run the full consistency checks against items, expense
	''' and accounts payable.
	''' </summary>
	Public Property IcConcluido() As Boolean
		Get
			Return _icConcluido
		End Get
		Set(ByVal Value As Boolean)
			If _icConcluido <> Value Then
				_icConcluido = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' When True, _validar does not require the supplier CNPJ to match the one embedded in the
	''' access key.
	''' </summary>
	Public Property IcNotaAvulsa() As Boolean
		Get
			Return _icNotaAvulsa
		End Get
		Set(ByVal Value As Boolean)
			If _icNotaAvulsa <> Value Then
				_icNotaAvulsa = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcSincronizado() As Boolean
		Get
			Return _icSincronizado
		End Get
		Set(ByVal Value As Boolean)
			If _icSincronizado <> Value Then
				_icSincronizado = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoConhFrete() As String
		Get
			Return _noConhFrete
		End Get
		Set(ByVal Value As String)
			If _noConhFrete <> Value Then
				_noConhFrete = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' _validar may reset this to 0 for a concluded note that has no items under operations 40 or
	''' 41.
	''' </summary>
	Public Property NoDespesa() As Integer
		Get
			Return _noDespesa
		End Get
		Set(ByVal Value As Integer)
			If _noDespesa <> Value Then
				_noDespesa = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' A value of 0 means no entry number yet. _incluir then asks the DAL for the next identifier
	''' before validating, because validation rejects 0 and reads the items by this number.
	''' </summary>
	Public Property NoEntrada() As Integer
		Get
			Return _noEntrada
		End Get
		Set(ByVal Value As Integer)
			If _noEntrada <> Value Then
				_noEntrada = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Part of the four-field key. _validar limits its text to 9 characters and, with a
	''' 44-character key, requires it to equal the number held in characters 26 to 34.
	''' </summary>
	Public Property NoNota() As Integer
		Get
			Return _noNota
		End Get
		Set(ByVal Value As Integer)
			If _noNota <> Value Then
				_noNota = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoEntrada() As Byte
		Get
			Return _noTipoEntrada
		End Get
		Set(ByVal Value As Byte)
			If _noTipoEntrada <> Value Then
				_noTipoEntrada = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTipoFrete() As Byte
		Get
			Return _noTipoFrete
		End Get
		Set(ByVal Value As Byte)
			If _noTipoFrete <> Value Then
				_noTipoFrete = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlAcrescimoGeral() As Decimal
		Get
			Return _vlAcrescimoGeral
		End Get
		Set(ByVal Value As Decimal)
			If _vlAcrescimoGeral <> Value Then
				_vlAcrescimoGeral = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBasCalIcms() As Decimal
		Get
			Return _vlBasCalIcms
		End Get
		Set(ByVal Value As Decimal)
			If _vlBasCalIcms <> Value Then
				_vlBasCalIcms = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBasCalIcmsST() As Decimal
		Get
			Return _vlBasCalIcmsST
		End Get
		Set(ByVal Value As Decimal)
			If _vlBasCalIcmsST <> Value Then
				_vlBasCalIcmsST = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBCCofins() As Decimal
		Get
			Return _vlBCCofins
		End Get
		Set(ByVal Value As Decimal)
			If _vlBCCofins <> Value Then
				_vlBCCofins = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBCPis() As Decimal
		Get
			Return _vlBCPis
		End Get
		Set(ByVal Value As Decimal)
			If _vlBCPis <> Value Then
				_vlBCPis = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlDescontoGeral() As Decimal
		Get
			Return _vlDescontoGeral
		End Get
		Set(ByVal Value As Decimal)
			If _vlDescontoGeral <> Value Then
				_vlDescontoGeral = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlFrete() As Decimal
		Get
			Return _vlFrete
		End Get
		Set(ByVal Value As Decimal)
			If _vlFrete <> Value Then
				_vlFrete = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlFreteCTRC() As Decimal
		Get
			Return _vlFreteCTRC
		End Get
		Set(ByVal Value As Decimal)
			If _vlFreteCTRC <> Value Then
				_vlFreteCTRC = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlIcms() As Decimal
		Get
			Return _vlIcms
		End Get
		Set(ByVal Value As Decimal)
			If _vlIcms <> Value Then
				_vlIcms = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlIcmsST() As Decimal
		Get
			Return _vlIcmsST
		End Get
		Set(ByVal Value As Decimal)
			If _vlIcmsST <> Value Then
				_vlIcmsST = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlIPI() As Decimal
		Get
			Return _vlIPI
		End Get
		Set(ByVal Value As Decimal)
			If _vlIPI <> Value Then
				_vlIPI = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlOutrasDespesas() As Decimal
		Get
			Return _vlOutrasDespesas
		End Get
		Set(ByVal Value As Decimal)
			If _vlOutrasDespesas <> Value Then
				_vlOutrasDespesas = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlSeguro() As Decimal
		Get
			Return _vlSeguro
		End Get
		Set(ByVal Value As Decimal)
			If _vlSeguro <> Value Then
				_vlSeguro = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' _validar rejects zero here and, for a concluded note, requires it to match the header
	''' components within the tolerances it applies.
	''' </summary>
	Public Property VlTotal() As Decimal
		Get
			Return _vlTotal
		End Get
		Set(ByVal Value As Decimal)
			If _vlTotal <> Value Then
				_vlTotal = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlTotProd() As Decimal
		Get
			Return _vlTotProd
		End Get
		Set(ByVal Value As Decimal)
			If _vlTotProd <> Value Then
				_vlTotProd = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmFornecedor() As String
		Get
			Return _nmFornecedor
		End Get
		Set(ByVal Value As String)
			If _nmFornecedor <> Value Then
				_nmFornecedor = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsChaveNfeOrigem() As String
		Get
			Return _dsChaveNfeOrigem
		End Get
		Set(ByVal Value As String)
			If _dsChaveNfeOrigem <> Value Then
				_dsChaveNfeOrigem = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsMotivoRejeicao() As String
		Get
			Return _dsMotivoRejeicao
		End Get
		Set(ByVal Value As String)
			If _dsMotivoRejeicao <> Value Then
				_dsMotivoRejeicao = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsProtocoloCancelamento() As String
		Get
			Return _dsProtocoloCancelamento
		End Get
		Set(ByVal Value As String)
			If _dsProtocoloCancelamento <> Value Then
				_dsProtocoloCancelamento = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsProtocoloNfe() As String
		Get
			Return _dsProtocoloNfe
		End Get
		Set(ByVal Value As String)
			If _dsProtocoloNfe <> Value Then
				_dsProtocoloNfe = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcCancelada() As Boolean
		Get
			Return _icCancelada
		End Get
		Set(ByVal Value As Boolean)
			If _icCancelada <> Value Then
				_icCancelada = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmObservacao() As String
		Get
			Return _nmObservacao
		End Get
		Set(ByVal Value As String)
			If _nmObservacao <> Value Then
				_nmObservacao = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' _verificarStatusDaNFNoSefaz promotes Indefinido to NFeAutorizada when it recovers an
	''' authorized XML.
	''' </summary>
	Public Property NoStatusNFe() As Integer
		Get
			Return _noStatusNFe
		End Get
		Set(ByVal Value As Integer)
			If _noStatusNFe <> Value Then
				_noStatusNFe = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlFCP() As Decimal
		Get
			Return _VlFCP
		End Get
		Set(ByVal Value As Decimal)
			If _VlFCP <> Value Then
				_VlFCP = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlFCPST() As Decimal
		Get
			Return _VlFCPST
		End Get
		Set(ByVal Value As Decimal)
			If _VlFCPST <> Value Then
				_VlFCPST = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlFCPSTRet() As Decimal
		Get
			Return _VlFCPSTRet
		End Get
		Set(ByVal Value As Decimal)
			If _VlFCPSTRet <> Value Then
				_VlFCPSTRet = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlIpiItem() As Decimal
		Get
			Return _vlIpiItem
		End Get
		Set(ByVal Value As Decimal)
			If _vlIpiItem <> Value Then
				_vlIpiItem = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TxIcms() As Decimal
		Get
			Return _txIcms
		End Get
		Set(ByVal Value As Decimal)
			If _txIcms <> Value Then
				_txIcms = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TxIcmsST() As Decimal
		Get
			Return _txIcmsST
		End Get
		Set(ByVal Value As Decimal)
			If _txIcmsST <> Value Then
				_txIcmsST = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBaseCalculoIcmsSt() As Decimal
		Get
			Return _vlBaseCalculoIcmsSt
		End Get
		Set(ByVal Value As Decimal)
			If _vlBaseCalculoIcmsSt <> Value Then
				_vlBaseCalculoIcmsSt = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlBaseCalculoIcms() As Decimal
		Get
			Return _vlBaseCalculoIcms
		End Get
		Set(ByVal Value As Decimal)
			If _vlBaseCalculoIcms <> Value Then
				_vlBaseCalculoIcms = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlDesconto() As Decimal
		Get
			Return _vlDesconto
		End Get
		Set(ByVal Value As Decimal)
			If _vlDesconto <> Value Then
				_vlDesconto = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtUnidadeItem() As Decimal
		Get
			Return _qtUnidadeItem
		End Get
		Set(ByVal Value As Decimal)
			If _qtUnidadeItem <> Value Then
				_qtUnidadeItem = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdProdutoItem() As Integer
		Get
			Return _cdProdutoItem
		End Get
		Set(ByVal Value As Integer)
			If _cdProdutoItem <> Value Then
				_cdProdutoItem = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoItem() As Integer
		Get
			Return _noItem
		End Get
		Set(ByVal Value As Integer)
			If _noItem <> Value Then
				_noItem = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSitTributaria() As Integer
		Get
			Return _noSitTributaria
		End Get
		Set(ByVal Value As Integer)
			If _noSitTributaria <> Value Then
				_noSitTributaria = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsModeloNF() As String
		Get
			Return _dsModeloNF
		End Get
		Set(ByVal Value As String)
			If _dsModeloNF <> Value Then
				_dsModeloNF = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmTransportador() As String
		Get
			Return _nmTransportador
		End Get
		Set(ByVal Value As String)
			If _nmTransportador <> Value Then
				_nmTransportador = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsMesAnoReferencia() As String
		Get
			Return _dsMesAnoReferencia
		End Get
		Set(ByVal Value As String)
			If _dsMesAnoReferencia <> Value Then
				_dsMesAnoReferencia = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Untracked: assigning it does not raise the dirty flag, and _objetoEIgual ignores it.
	''' </summary>
	Public Property NoCheckSum() As Integer
		Get
			Return (_noCheckSum)
		End Get
		Set(ByVal Value As Integer)
			_noCheckSum = Value
		End Set
	End Property

	''' <summary>
	''' Untracked. Incluindo and Alterando force the path taken in _salvar; any other value lets
	''' _salvar ask the DAL whether the key exists. LancamentoAutomatico skips the product-total
	''' check in _validar.
	''' </summary>
	Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	''' <summary>
	''' Untracked. It suppresses all of _validar and the follow-up steps of the parameterless insert
	''' and update.
	''' </summary>
	Public Property IcSincronizando() As Boolean
		Get
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			_icSincronizando = value
		End Set
	End Property

	''' <summary>
	''' The handle passed to every DAL call and to every helper built here. Only DefinirBDados
	''' replaces it.
	''' </summary>
	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return (_BDados)
		End Get
	End Property

#End Region

	''' <summary>
	''' Resets note data to empty strings, zero and Date.MinValue by writing the fields directly.
	''' The dirty flag, edit mode, synchronization flag, database handle and cached helpers are left
	''' as they are.
	''' </summary>
	Public Sub Limpar()
		_cdCfop = String.Empty
		_cdForFrete = 0
		_cdFornecedor = 0
		_cdOperacao = 0
		_cdPessoaUsuaria = 0
		_cdTipoNF = 0
		_cdVeiculo1 = String.Empty
		_cdVeiculo2 = String.Empty
		_dsChaveNfe = String.Empty
		_dsSerie = String.Empty
		_dtEmissao = Date.MinValue
		_dtEntrega = Date.MinValue
		_dtSaida = Date.MinValue
		_icConcluido = False
		_icNotaAvulsa = False
		_icSincronizado = False
		_noConhFrete = String.Empty
		_noDespesa = 0
		_noEntrada = 0
		_noNota = 0
		_noTipoEntrada = 0
		_noTipoFrete = 0
		_vlAcrescimoGeral = 0
		_vlBasCalIcms = 0
		_vlBasCalIcmsST = 0
		_vlBCCofins = 0
		_vlBCPis = 0
		_vlDescontoGeral = 0
		_vlFrete = 0
		_vlFreteCTRC = 0
		_vlIcms = 0
		_vlIcmsST = 0
		_vlIPI = 0
		_vlOutrasDespesas = 0
		_vlSeguro = 0
		_vlTotal = 0
		_vlTotProd = 0
		_dsChaveNfeOrigem = String.Empty
		_dsMotivoRejeicao = String.Empty
		_dsProtocoloCancelamento = String.Empty
		_dsProtocoloNfe = String.Empty
		_icCancelada = False
		_dsOperacao = String.Empty
		_nmObservacao = String.Empty
		_noStatusNFe = 0
		_nmFornecedor = String.Empty
		_dsOperacao = String.Empty
		_VlFCP = 0
		_VlFCPST = 0
		_VlFCPSTRet = 0
		_vlIpiItem = 0
		_txIcms = 0
		_txIcmsST = 0
		_vlBaseCalculoIcmsSt = 0
		_vlDesconto = 0
		_qtUnidadeItem = 0
		_cdProdutoItem = 0
		_noItem = 0
		_noSitTributaria = 0
		_dsModeloNF = String.Empty
		_dsMesAnoReferencia = String.Empty
		_noCheckSum = 0
	End Sub

	''' <summary>
	''' True after any tracked setter changed a value since construction or since the last
	''' _consultar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return (_icFoiAtualizado)
	End Function

	''' <summary>
	''' Points later DAL calls at another handle. Cached helpers built earlier are not rebuilt by
	''' this call.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

#Region "Métodos Friends"

	''' <summary>
	''' Loads one stored row into this object through the setters, then clears the dirty flag so a
	''' freshly loaded note reads as unchanged. If no row comes back, the fields keep their previous
	''' values. Each nullable column falls back to empty, zero, False or Date.MinValue.
	''' </summary>
	Friend Sub _consultar()
		' VB evaluates And before Or, so this throws when both CdFornecedor and CdPessoaUsuaria
		' are 0, or when CdTipoNF or NoNota is 0. A zero CdFornecedor alone passes.
		If CdFornecedor = 0 And CdPessoaUsuaria = 0 Or CdTipoNF = 0 Or NoNota = 0 Then
			Throw (New Exception("Erro na consulta da NotaEntrada, não foi informado o código para pesquisa"))
		End If
		Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
		Dim myDataReader As System.Data.Common.DbDataReader = Nothing
		Try
			' After the first four key values, the positional arguments are neutral values (empty
			' strings, Date.MinValue, zeros), with NoNota as the one other value filled in.
			myDataReader = dal._consultar(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, "", Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, 0, 0, NoNota, 0, "", 0, "")
			' Only the first row is read.
			If myDataReader.Read Then
				If myDataReader.Item("Cd_Cfop") Is DBNull.Value = False Then
					CdCfop = myDataReader.Item("Cd_Cfop")
				Else
					CdCfop = String.Empty
				End If
				If myDataReader.Item("Cd_ForFrete") Is DBNull.Value = False Then
					CdForFrete = myDataReader.Item("Cd_ForFrete")
				Else
					CdForFrete = 0
				End If
				If myDataReader.Item("Cd_Fornecedor") Is DBNull.Value = False Then
					CdFornecedor = myDataReader.Item("Cd_Fornecedor")
				Else
					CdFornecedor = 0
				End If
				If myDataReader.Item("Cd_Operacao") Is DBNull.Value = False Then
					CdOperacao = myDataReader.Item("Cd_Operacao")
				Else
					CdOperacao = 0
				End If
				If myDataReader.Item("Ds_Operacao") Is DBNull.Value = False Then
					DsOperacao = myDataReader.Item("Ds_Operacao")
				Else
					DsOperacao = String.Empty
				End If
				If myDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
					CdPessoaUsuaria = myDataReader.Item("Cd_PessoaUsuaria")
				Else
					CdPessoaUsuaria = 0
				End If
				If myDataReader.Item("Cd_TipoNF") Is DBNull.Value = False Then
					CdTipoNF = myDataReader.Item("Cd_TipoNF")
				Else
					CdTipoNF = 0
				End If
				If myDataReader.Item("Cd_Veiculo1") Is DBNull.Value = False Then
					CdVeiculo1 = myDataReader.Item("Cd_Veiculo1")
				Else
					CdVeiculo1 = String.Empty
				End If
				If myDataReader.Item("Cd_Veiculo2") Is DBNull.Value = False Then
					CdVeiculo2 = myDataReader.Item("Cd_Veiculo2")
				Else
					CdVeiculo2 = String.Empty
				End If
				If myDataReader.Item("Ds_ChaveNfe") Is DBNull.Value = False Then
					DsChaveNfe = myDataReader.Item("Ds_ChaveNfe")
				Else
					DsChaveNfe = String.Empty
				End If
				If myDataReader.Item("Ds_Serie") Is DBNull.Value = False Then
					DsSerie = myDataReader.Item("Ds_Serie")
				Else
					DsSerie = String.Empty
				End If
				If myDataReader.Item("Dt_Emissao") Is DBNull.Value = False Then
					DtEmissao = myDataReader.Item("Dt_Emissao")
				Else
					DtEmissao = Date.MinValue
				End If
				If myDataReader.Item("Dt_Entrega") Is DBNull.Value = False Then
					DtEntrega = myDataReader.Item("Dt_Entrega")
				Else
					DtEntrega = Date.MinValue
				End If
				If myDataReader.Item("Dt_Saida") Is DBNull.Value = False Then
					DtSaida = myDataReader.Item("Dt_Saida")
				Else
					DtSaida = Date.MinValue
				End If
				If myDataReader.Item("Ic_Concluido") Is DBNull.Value = False Then
					IcConcluido = myDataReader.Item("Ic_Concluido")
				Else
					IcConcluido = False
				End If
				If myDataReader.Item("Ic_NotaAvulsa") Is DBNull.Value = False Then
					IcNotaAvulsa = myDataReader.Item("Ic_NotaAvulsa")
				Else
					IcNotaAvulsa = False
				End If
				If myDataReader.Item("Ic_Sincronizado") Is DBNull.Value = False Then
					IcSincronizado = myDataReader.Item("Ic_Sincronizado")
				Else
					IcSincronizado = False
				End If
				If myDataReader.Item("No_ConhFrete") Is DBNull.Value = False Then
					NoConhFrete = myDataReader.Item("No_ConhFrete")
				Else
					NoConhFrete = String.Empty
				End If
				If myDataReader.Item("No_Despesa") Is DBNull.Value = False Then
					NoDespesa = myDataReader.Item("No_Despesa")
				Else
					NoDespesa = 0
				End If
				If myDataReader.Item("No_Entrada") Is DBNull.Value = False Then
					NoEntrada = myDataReader.Item("No_Entrada")
				Else
					NoEntrada = 0
				End If
				If myDataReader.Item("No_Nota") Is DBNull.Value = False Then
					NoNota = myDataReader.Item("No_Nota")
				Else
					NoNota = 0
				End If
				If myDataReader.Item("No_TipoEntrada") Is DBNull.Value = False Then
					NoTipoEntrada = myDataReader.Item("No_TipoEntrada")
				Else
					NoTipoEntrada = 0
				End If
				If myDataReader.Item("No_TipoFrete") Is DBNull.Value = False Then
					NoTipoFrete = myDataReader.Item("No_TipoFrete")
				Else
					NoTipoFrete = 0
				End If
				If myDataReader.Item("Vl_AcrescimoGeral") Is DBNull.Value = False Then
					VlAcrescimoGeral = myDataReader.Item("Vl_AcrescimoGeral")
				Else
					VlAcrescimoGeral = 0
				End If
				If myDataReader.Item("Vl_BasCalIcms") Is DBNull.Value = False Then
					VlBasCalIcms = myDataReader.Item("Vl_BasCalIcms")
				Else
					VlBasCalIcms = 0
				End If
				If myDataReader.Item("Vl_BasCalIcmsST") Is DBNull.Value = False Then
					VlBasCalIcmsST = myDataReader.Item("Vl_BasCalIcmsST")
				Else
					VlBasCalIcmsST = 0
				End If
				If myDataReader.Item("Vl_BCCofins") Is DBNull.Value = False Then
					VlBCCofins = myDataReader.Item("Vl_BCCofins")
				Else
					VlBCCofins = 0
				End If
				If myDataReader.Item("Vl_BCPis") Is DBNull.Value = False Then
					VlBCPis = myDataReader.Item("Vl_BCPis")
				Else
					VlBCPis = 0
				End If
				If myDataReader.Item("Vl_DescontoGeral") Is DBNull.Value = False Then
					VlDescontoGeral = myDataReader.Item("Vl_DescontoGeral")
				Else
					VlDescontoGeral = 0
				End If
				If myDataReader.Item("Vl_Frete") Is DBNull.Value = False Then
					VlFrete = myDataReader.Item("Vl_Frete")
				Else
					VlFrete = 0
				End If
				If myDataReader.Item("Vl_FreteCTRC") Is DBNull.Value = False Then
					VlFreteCTRC = myDataReader.Item("Vl_FreteCTRC")
				Else
					VlFreteCTRC = 0
				End If
				If myDataReader.Item("Vl_Icms") Is DBNull.Value = False Then
					VlIcms = myDataReader.Item("Vl_Icms")
				Else
					VlIcms = 0
				End If
				If myDataReader.Item("Vl_IcmsST") Is DBNull.Value = False Then
					VlIcmsST = myDataReader.Item("Vl_IcmsST")
				Else
					VlIcmsST = 0
				End If
				If myDataReader.Item("Vl_IPI") Is DBNull.Value = False Then
					VlIPI = myDataReader.Item("Vl_IPI")
				Else
					VlIPI = 0
				End If
				If myDataReader.Item("Vl_OutrasDespesas") Is DBNull.Value = False Then
					VlOutrasDespesas = myDataReader.Item("Vl_OutrasDespesas")
				Else
					VlOutrasDespesas = 0
				End If
				If myDataReader.Item("Vl_Seguro") Is DBNull.Value = False Then
					VlSeguro = myDataReader.Item("Vl_Seguro")
				Else
					VlSeguro = 0
				End If
				If myDataReader.Item("Vl_Total") Is DBNull.Value = False Then
					VlTotal = myDataReader.Item("Vl_Total")
				Else
					VlTotal = 0
				End If
				If myDataReader.Item("Vl_TotProd") Is DBNull.Value = False Then
					VlTotProd = myDataReader.Item("Vl_TotProd")
				Else
					VlTotProd = 0
				End If
				If myDataReader.Item("Nm_Fornecedor") Is DBNull.Value = False Then
					NmFornecedor = myDataReader.Item("Nm_Fornecedor")
				Else
					NmFornecedor = String.Empty
				End If
				If myDataReader.Item("Ds_ChaveNfeOrigem") Is DBNull.Value = False Then
					DsChaveNfeOrigem = myDataReader.Item("Ds_ChaveNfeOrigem")
				Else
					DsChaveNfeOrigem = String.Empty
				End If
				If myDataReader.Item("Ds_MotivoRejeicao") Is DBNull.Value = False Then
					DsMotivoRejeicao = myDataReader.Item("Ds_MotivoRejeicao")
				Else
					DsMotivoRejeicao = String.Empty
				End If
				If myDataReader.Item("Ds_ProtocoloCancelamento") Is DBNull.Value = False Then
					DsProtocoloCancelamento = myDataReader.Item("Ds_ProtocoloCancelamento")
				Else
					DsProtocoloCancelamento = String.Empty
				End If
				If myDataReader.Item("Ds_ProtocoloNfe") Is DBNull.Value = False Then
					DsProtocoloNfe = myDataReader.Item("Ds_ProtocoloNfe")
				Else
					DsProtocoloNfe = String.Empty
				End If
				If myDataReader.Item("Ic_Cancelada") Is DBNull.Value = False Then
					IcCancelada = myDataReader.Item("Ic_Cancelada")
				Else
					IcCancelada = False
				End If
				If myDataReader.Item("Nm_Observacao") Is DBNull.Value = False Then
					NmObservacao = myDataReader.Item("Nm_Observacao")
				Else
					NmObservacao = String.Empty
				End If
				If myDataReader.Item("No_StatusNFe") Is DBNull.Value = False Then
					NoStatusNFe = myDataReader.Item("No_StatusNFe")
				Else
					NoStatusNFe = 0
				End If
				If myDataReader.Item("Vl_FCP") Is DBNull.Value = False Then
					VlFCP = myDataReader.Item("Vl_FCP")
				Else
					VlFCP = 0
				End If
				If myDataReader.Item("Vl_FCPST") Is DBNull.Value = False Then
					VlFCPST = myDataReader.Item("Vl_FCPST")
				Else
					VlFCPST = 0
				End If
				If myDataReader.Item("Vl_FCPSTRet") Is DBNull.Value = False Then
					VlFCPSTRet = myDataReader.Item("Vl_FCPSTRet")
				Else
					VlFCPSTRet = 0
				End If
				If myDataReader.Item("Nm_Transportador") Is DBNull.Value = False Then
					NmTransportador = myDataReader.Item("Nm_Transportador")
				Else
					NmTransportador = String.Empty
				End If
				If myDataReader.Item("Ds_MesAnoReferencia") Is DBNull.Value = False Then
					DsMesAnoReferencia = myDataReader.Item("Ds_MesAnoReferencia")
				Else
					DsMesAnoReferencia = String.Empty
				End If
				If myDataReader.Item("No_CheckSum") Is DBNull.Value = False Then
					NoCheckSum = myDataReader.Item("No_CheckSum")
				Else
					NoCheckSum = 0
				End If
			End If
			' Reached whether or not a row was found, so loading never leaves the object marked as
			' changed, even though the setters above raised the flag.
			_icFoiAtualizado = False
		Catch ex As Exception
			Throw (ex)
		Finally
			' The reader is closed whether loading succeeded or threw.
			If Not myDataReader Is Nothing Then
				myDataReader.Close()
			End If
		End Try
	End Sub

	''' <summary>
	''' Chooses insert or update. With edit mode Incluindo or Alterando it follows the mode.
	''' Otherwise it asks the DAL whether the four-part key exists. Exceptions from validation or
	''' the DAL reach the caller unchanged.
	''' </summary>
	Friend Sub _salvar()
		Try
			If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
				_incluir()
			ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
				_alterar()
			Else
				Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
				' Any other edit mode costs one existence query before the write.
				If dal._existe(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota) Then
					_alterar()
				Else
					_incluir()
				End If
			End If
		Catch ex As Exception
			Throw (ex)
		End Try
	End Sub

	''' <summary>
	''' Insert path: assign NoEntrada if missing, validate, insert, then, unless synchronizing,
	''' generate the ICMS entry register for NoEntrada and update the matching accounts payable
	''' posting date. The identifier is fetched first because _validar rejects a zero NoEntrada and
	''' uses it to query the items.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
			If NoEntrada = 0 Then
				NoEntrada = _consultarIdentificadorNotaEntrada(dal)
			End If
			_validar()
			dal._incluir(BDados, Me)
			'Estas rotinas de gerar Registro de entrada e atualizar nota não deve sere executadas no sincronismo 
			If Not IcSincronizando Then
				' Both follow-ups run only after dal._incluir returned without throwing, and use
				' cached helpers created on first use with BDados.
				Me.RegistroDeEntradaICMS._gerarRegistroDeEntrada(CdPessoaUsuaria, NoEntrada)
				Me.ContaAPagar._atualizarDataLancamentoContaAPagar(CdPessoaUsuaria, CdTipoNF, CdFornecedor, NoNota)
			End If
		Catch ex As Exception
			Throw (ex)
		End Try
	End Function

	''' <summary>
	''' Update path: validate first, then compare with the stored row through _registroFoiAlterado
	''' and write only when some compared field differs, regenerating the ICMS entry register unless
	''' synchronizing. An unchanged note costs one extra read and no write.
	''' </summary>
	Friend Function _alterar()
		Try
			_validar()
			Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
			If (_registroFoiAlterado()) Then
				dal._alterar(BDados, Me)
				If Not IcSincronizando Then
					Me.RegistroDeEntradaICMS._gerarRegistroDeEntrada(CdPessoaUsuaria, NoEntrada)
				End If
			End If
		Catch ex As Exception
			Throw (ex)
		End Try
	End Function

	''' <summary>
	''' Deletes the ICMS entry register for this entry before the note row, keyed by the same four
	''' fields used to load the note. No validation runs on delete.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
			' The register goes first; if its delete throws, the note row is not deleted.
			_excluirRegistroDeEntradaICMS()
			dal._excluir(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)
		Catch ex As Exception
			Throw (ex)
		End Try
	End Sub

	''' <summary>
	''' Copies the compared fields into a new instance, reloads that copy from the database by the
	''' same key, and reports whether any compared field differs. If the row is missing, the copy
	''' keeps the copied values and the result is False.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim NotaEntradaBOAux As NotaEntradaBO = _clonarObjeto()
		NotaEntradaBOAux._consultar()
		Return (Not _objetoEIgual(NotaEntradaBOAux))
	End Function

	''' <summary>
	''' Copies exactly the fields that _objetoEIgual compares onto a new instance sharing BDados.
	''' NoCheckSum, NmFornecedor, DsOperacao, the edit mode and the item-level fields are not
	''' copied.
	''' </summary>
	Friend Function _clonarObjeto() As NotaEntradaBO
		Dim NotaEntradaBOAux As New NotaEntradaBO(BDados)
		With NotaEntradaBOAux
			.CdCfop = CdCfop
			.CdForFrete = CdForFrete
			.CdFornecedor = CdFornecedor
			.CdOperacao = CdOperacao
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTipoNF = CdTipoNF
			.CdVeiculo1 = CdVeiculo1
			.CdVeiculo2 = CdVeiculo2
			.DsChaveNfe = DsChaveNfe
			.DsSerie = DsSerie
			.DtEmissao = DtEmissao
			.DtEntrega = DtEntrega
			.DtSaida = DtSaida
			.IcConcluido = IcConcluido
			.IcNotaAvulsa = IcNotaAvulsa
			.IcSincronizado = IcSincronizado
			.NoConhFrete = NoConhFrete
			.NoDespesa = NoDespesa
			.NoEntrada = NoEntrada
			.NoNota = NoNota
			.NoTipoEntrada = NoTipoEntrada
			.NoTipoFrete = NoTipoFrete
			.VlAcrescimoGeral = VlAcrescimoGeral
			.VlBasCalIcms = VlBasCalIcms
			.VlBasCalIcmsST = VlBasCalIcmsST
			.VlBCCofins = VlBCCofins
			.VlBCPis = VlBCPis
			.VlDescontoGeral = VlDescontoGeral
			.VlFrete = VlFrete
			.VlFreteCTRC = VlFreteCTRC
			.VlIcms = VlIcms
			.VlIcmsST = VlIcmsST
			.VlIPI = VlIPI
			.VlOutrasDespesas = VlOutrasDespesas
			.VlSeguro = VlSeguro
			.VlTotal = VlTotal
			.VlTotProd = VlTotProd
			.DsChaveNfeOrigem = DsChaveNfeOrigem
			.DsMotivoRejeicao = DsMotivoRejeicao
			.DsProtocoloCancelamento = DsProtocoloCancelamento
			.DsProtocoloNfe = DsProtocoloNfe
			.IcCancelada = IcCancelada
			.NmObservacao = NmObservacao
			.NoStatusNFe = NoStatusNFe
			.VlFCP = VlFCP
			.VlFCPST = VlFCPST
			.VlFCPSTRet = VlFCPSTRet
			.DsMesAnoReferencia = DsMesAnoReferencia
		End With
		Return (NotaEntradaBOAux)
	End Function

	''' <summary>
	''' Field-by-field comparison that returns False at the first difference. Strings use VB
	''' comparison, so Nothing equals an empty string. Decimals compare exactly, so 10.00 and 10.001
	''' differ.
	''' </summary>
	Friend Function _objetoEIgual(NotaEntradaBO As NotaEntradaBO) As Boolean
		With NotaEntradaBO
			If .CdCfop <> CdCfop Then
				Return (False)
			ElseIf .CdForFrete <> CdForFrete Then
				Return (False)
			ElseIf .CdFornecedor <> CdFornecedor Then
				Return (False)
			ElseIf .CdOperacao <> CdOperacao Then
				Return (False)
			ElseIf .CdPessoaUsuaria <> CdPessoaUsuaria Then
				Return (False)
			ElseIf .CdTipoNF <> CdTipoNF Then
				Return (False)
			ElseIf .CdVeiculo1 <> CdVeiculo1 Then
				Return (False)
			ElseIf .CdVeiculo2 <> CdVeiculo2 Then
				Return (False)
			ElseIf .DsChaveNfe <> DsChaveNfe Then
				Return (False)
			ElseIf .DsSerie <> DsSerie Then
				Return (False)
			ElseIf .DtEmissao <> DtEmissao Then
				Return (False)
			ElseIf .DtEntrega <> DtEntrega Then
				Return (False)
			ElseIf .DtSaida <> DtSaida Then
				Return (False)
			ElseIf .IcConcluido <> IcConcluido Then
				Return (False)
			ElseIf .IcNotaAvulsa <> IcNotaAvulsa Then
				Return (False)
			ElseIf .IcSincronizado <> IcSincronizado Then
				Return (False)
			ElseIf .NoConhFrete <> NoConhFrete Then
				Return (False)
			ElseIf .NoDespesa <> NoDespesa Then
				Return (False)
			ElseIf .NoEntrada <> NoEntrada Then
				Return (False)
			ElseIf .NoNota <> NoNota Then
				Return (False)
			ElseIf .NoTipoEntrada <> NoTipoEntrada Then
				Return (False)
			ElseIf .NoTipoFrete <> NoTipoFrete Then
				Return (False)
			ElseIf .VlAcrescimoGeral <> VlAcrescimoGeral Then
				Return (False)
			ElseIf .VlBasCalIcms <> VlBasCalIcms Then
				Return (False)
			ElseIf .VlBasCalIcmsST <> VlBasCalIcmsST Then
				Return (False)
			ElseIf .VlBCCofins <> VlBCCofins Then
				Return (False)
			ElseIf .VlBCPis <> VlBCPis Then
				Return (False)
			ElseIf .VlDescontoGeral <> VlDescontoGeral Then
				Return (False)
			ElseIf .VlFrete <> VlFrete Then
				Return (False)
			ElseIf .VlFreteCTRC <> VlFreteCTRC Then
				Return (False)
			ElseIf .VlIcms <> VlIcms Then
				Return (False)
			ElseIf .VlIcmsST <> VlIcmsST Then
				Return (False)
			ElseIf .VlIPI <> VlIPI Then
				Return (False)
			ElseIf .VlOutrasDespesas <> VlOutrasDespesas Then
				Return (False)
			ElseIf .VlSeguro <> VlSeguro Then
				Return (False)
			ElseIf .VlTotal <> VlTotal Then
				Return (False)
			ElseIf .VlTotProd <> VlTotProd Then
				Return (False)
			ElseIf .DsChaveNfeOrigem <> DsChaveNfeOrigem Then
				Return (False)
			ElseIf .DsMotivoRejeicao <> DsMotivoRejeicao Then
				Return (False)
			ElseIf .DsProtocoloCancelamento <> DsProtocoloCancelamento Then
				Return (False)
			ElseIf .DsProtocoloNfe <> DsProtocoloNfe Then
				Return (False)
			ElseIf .IcCancelada <> IcCancelada Then
				Return (False)
			ElseIf .NmObservacao <> NmObservacao Then
				Return (False)
			ElseIf .NoStatusNFe <> NoStatusNFe Then
				Return (False)
			ElseIf .VlFCP <> VlFCP Then
				Return (False)
			ElseIf .VlFCPST <> VlFCPST Then
				Return (False)
			ElseIf .VlFCPSTRet <> VlFCPSTRet Then
				Return (False)
			ElseIf .DsMesAnoReferencia <> DsMesAnoReferencia Then
				Return (False)
			End If
		End With
		Return (True)
	End Function

	''' <summary>
	''' Next entry identifier from the DAL, requested when NoEntrada is 0 at insert time.
	''' </summary>
	Private Function _consultarIdentificadorNotaEntrada(ByRef dal As INotaEntradaDAL) As Integer
		Return (dal._consultarIdentificador(BDados))
	End Function

	''' <summary>
	''' Next output note number for the given company and note type, used by _incluirEntrada when
	''' NoNota is -1 on an own-issue NF-e.
	''' </summary>
	Private Function _consultarIdentificadorNotaSaida(ByRef dal As INotaEntradaDAL, CdPessoaUsuaria As Integer, CdTipoNF As Integer) As Integer
		Return (dal._consultarIdentificadorNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF))
	End Function

#End Region

#Region "Métodos Públicos"

	''' <summary>
	''' Public wrappers open the connection, delegate to the Friend loader and close the connection
	''' in Finally, so it is closed even when loading throws. The returned object is fully loaded
	''' before the connection closes.
	''' </summary>
	Public Function Pessoa(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Try
			BDados.AbrirConexao()
			Return (_obterPessoa(IcRefresh))
		Catch ex As Exception
			Throw (ex)
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Same open, load and close pattern as Pessoa, for the note type keyed by CdTipoNF and
	''' CdPessoaUsuaria.
	''' </summary>
	Public Function TipoNfe(Optional ByVal IcRefresh As Boolean = False) As TipoNFBO
		Try
			BDados.AbrirConexao()
			Return (_obtertipoNF(IcRefresh))
		Catch ex As Exception
			Throw (ex)
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Returns a new list on each call, and an empty list when the entry has no item rows.
	''' </summary>
	Public Function Itens() As Generic.List(Of ItemNotaEntradaBO)
		Try
			BDados.AbrirConexao()
			Return (_obterItens())
		Catch ex As Exception
			Throw (ex)
		Finally
			BDados.FecharConexao()
		End Try
	End Function

	''' <summary>
	''' Same pattern for the expense; it throws when NoDespesa is 0.
	''' </summary>
	Public Function Despesa(Optional ByVal IcRefresh As Boolean = False) As DespesaBO
		Try
			BDados.AbrirConexao()
			Return (_obterDespesa(IcRefresh))
		Catch ex As Exception
			Throw (ex)
		Finally
			BDados.FecharConexao()
		End Try
	End Function

#End Region

#Region "Métodos Internos"

	''' <summary>
	''' Returns the supplier as a PessoaBO cached on this instance, and throws on a zero
	''' CdFornecedor. Without IcRefresh, a cached object whose CdPessoa already equals CdFornecedor
	''' is returned as is; otherwise it is rekeyed and reloaded. Example: after supplier 15 is
	''' loaded, changing CdFornecedor to 22 reloads, while another call with 15 does not touch the
	''' database.
	''' </summary>
	Friend Function _obterPessoa(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		_verificarConexao()
		If _pessoaBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_pessoaBO = New PessoaBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		' The inner test repeats the outer one, so the message always names CdFornecedor.
		If CdFornecedor = 0 Then
			Dim sCampos As String = String.Empty
			If CdFornecedor = 0 Then
				sCampos = "CdFornecedor"
			End If
			Throw (New Exception(" 'Na NotaEntradaBO' quando foi pesquisar pessoa não foi informado o código " & sCampos))
		End If
		If Not IcRefresh Then
			If CdFornecedor = _pessoaBO.CdPessoa Then
				Return (_pessoaBO)
			End If
		End If
		With _pessoaBO
			.CdPessoa = CdFornecedor
			._consultar()
		End With
		Return (_pessoaBO)
	End Function

	''' <summary>
	''' Same caching rules as _obterPessoa, keyed by CdForFrete; _validar uses it to check that the
	''' transporter exists.
	''' </summary>
	Friend Function _obterpessoaTransporte(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		_verificarConexao()
		If _pessoaTransporteBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_pessoaTransporteBO = New PessoaBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		If CdForFrete = 0 Then
			Dim sCampos As String = String.Empty
			If CdForFrete = 0 Then
				sCampos = "CdForFrete"
			End If
			Throw (New Exception(" 'Na NotaEntradaBO' quando foi pesquisar pessoa não foi informado o código " & sCampos))
		End If
		If Not IcRefresh Then
			If CdForFrete = _pessoaTransporteBO.CdPessoa Then
				Return (_pessoaTransporteBO)
			End If
		End If
		With _pessoaTransporteBO
			.CdPessoa = CdForFrete
			._consultar()
		End With
		Return (_pessoaTransporteBO)
	End Function

	''' <summary>
	''' Cached note type keyed by the pair CdTipoNF and CdPessoaUsuaria. A cached object is reused
	''' only when both match, unless IcRefresh asks for a reload.
	''' </summary>
	Friend Function _obtertipoNF(Optional ByVal IcRefresh As Boolean = False) As TipoNFBO
		_verificarConexao()
		If _tipoNFBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_tipoNFBO = New TipoNFBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		' The message lists the missing codes. Example: both zero gives CdPessoaUsuaria ;CdTipoNF,
		' and only CdTipoNF zero gives CdTipoNF with a leading space.
		If CdTipoNF = 0 OrElse CdPessoaUsuaria = 0 Then
			Dim sCampos As String = String.Empty
			If CdPessoaUsuaria = 0 Then
				sCampos = "CdPessoaUsuaria"
			End If
			If CdTipoNF = 0 Then
				If sCampos = String.Empty Then
					sCampos = " CdTipoNF"
				Else
					sCampos &= " ;" & "CdTipoNF"
				End If
			End If
			Throw (New Exception(" 'Na NotaEntradaBO' quando foi pesquisar TipoNF não foi informado o código " & sCampos))
		End If
		If Not IcRefresh Then
			If CdTipoNF = _tipoNFBO.CdTipoNF And CdPessoaUsuaria = _tipoNFBO.CdPessoaUsuaria Then
				Return (_tipoNFBO)
			End If
		End If
		With _tipoNFBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTipoNF = CdTipoNF
			._consultar()
		End With
		Return (_tipoNFBO)
	End Function

	''' <summary>
	''' Reads every item row for CdPessoaUsuaria and NoEntrada, passing zero for the other two
	''' arguments, and maps each row to a new ItemNotaEntradaBO sharing BDados. Null columns fall
	''' back to zero, empty string or False per field. Nothing is cached, so each call queries
	''' again.
	''' </summary>
	Friend Function _obterItens() As Generic.List(Of ItemNotaEntradaBO)
		Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
		Dim myDataReader As System.Data.Common.DbDataReader = Nothing
		Dim ItemNotaEntradaList As New List(Of ItemNotaEntradaBO)
		Try
			myDataReader = dal._consultar(BDados, CdPessoaUsuaria, 0, NoEntrada, 0)
			Do While myDataReader.Read
				Dim ItemNotaEntradaAux As New ItemNotaEntradaBO(BDados)
				With ItemNotaEntradaAux
					If myDataReader.Item("Cd_Cfop") Is DBNull.Value = False Then
						.CdCfop = myDataReader.Item("Cd_Cfop")
					Else
						' The null fallback differs by column here: Cd_Cfop falls back to 0, while
						' Cd_CfopItem falls back to an empty string.
						.CdCfop = 0
					End If
					If myDataReader.Item("Cd_CfopItem") Is DBNull.Value = False Then
						.CdCfopItem = myDataReader.Item("Cd_CfopItem")
					Else
						.CdCfopItem = String.Empty
					End If
					If myDataReader.Item("Cd_Kardex") Is DBNull.Value = False Then
						.CdKardex = myDataReader.Item("Cd_Kardex")
					Else
						.CdKardex = 0
					End If
					If myDataReader.Item("Cd_Operacao") Is DBNull.Value = False Then
						.CdOperacao = myDataReader.Item("Cd_Operacao")
					Else
						.CdOperacao = 0
					End If
					If myDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value = False Then
						.CdPessoaUsuaria = myDataReader.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = 0
					End If
					If myDataReader.Item("Cd_ProdutoItem") Is DBNull.Value = False Then
						.CdProdutoItem = myDataReader.Item("Cd_ProdutoItem")
					Else
						.CdProdutoItem = 0
					End If
					If myDataReader.Item("Ic_Sincronizado") Is DBNull.Value = False Then
						.IcSincronizado = myDataReader.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = False
					End If
					If myDataReader.Item("No_CstPisCofins") Is DBNull.Value = False Then
						.NoCstPisCofins = myDataReader.Item("No_CstPisCofins")
					Else
						.NoCstPisCofins = 0
					End If
					If myDataReader.Item("No_Entrada") Is DBNull.Value = False Then
						.NoEntrada = myDataReader.Item("No_Entrada")
					Else
						.NoEntrada = 0
					End If
					If myDataReader.Item("No_Item") Is DBNull.Value = False Then
						.NoItem = myDataReader.Item("No_Item")
					Else
						.NoItem = 0
					End If
					If myDataReader.Item("No_NaturezaReceita") Is DBNull.Value = False Then
						.NoNaturezaReceita = myDataReader.Item("No_NaturezaReceita")
					Else
						.NoNaturezaReceita = 0
					End If
					If myDataReader.Item("No_SitTributaria") Is DBNull.Value = False Then
						' Kept as text. CalcularValoresNota and _enviarParaSefaz left-pad it to
						' three characters before use.
						.NoSitTributaria = myDataReader.Item("No_SitTributaria")
					Else
						.NoSitTributaria = String.Empty
					End If
					If myDataReader.Item("Qt_UnidadeItem") Is DBNull.Value = False Then
						.QtUnidadeItem = myDataReader.Item("Qt_UnidadeItem")
					Else
						.QtUnidadeItem = 0.0
					End If
					If myDataReader.Item("Tx_DescontoItem") Is DBNull.Value = False Then
						.TxDescontoItem = myDataReader.Item("Tx_DescontoItem")
					Else
						.TxDescontoItem = 0
					End If
					If myDataReader.Item("Tx_Icms") Is DBNull.Value = False Then
						.TxIcms = myDataReader.Item("Tx_Icms")
					Else
						.TxIcms = 0
					End If
					If myDataReader.Item("Tx_IcmsRegistroEntrada") Is DBNull.Value = False Then
						.TxIcmsRegistroEntrada = myDataReader.Item("Tx_IcmsRegistroEntrada")
					Else
						.TxIcmsRegistroEntrada = 0
					End If
					If myDataReader.Item("Tx_IPI") Is DBNull.Value = False Then
						.TxIPI = myDataReader.Item("Tx_IPI")
					Else
						.TxIPI = 0
					End If
					If myDataReader.Item("Vl_BaseCalculoIcms") Is DBNull.Value = False Then
						.VlBaseCalculoIcms = myDataReader.Item("Vl_BaseCalculoIcms")
					Else
						.VlBaseCalculoIcms = 0
					End If
					If myDataReader.Item("Vl_BaseCalculoICMSRegistroEntrada") Is DBNull.Value = False Then
						.VlBaseCalculoICMSRegistroEntrada = myDataReader.Item("Vl_BaseCalculoICMSRegistroEntrada")
					Else
						.VlBaseCalculoICMSRegistroEntrada = 0
					End If
					If myDataReader.Item("Vl_BaseCalculoIcmsSt") Is DBNull.Value = False Then
						.VlBaseCalculoIcmsSt = myDataReader.Item("Vl_BaseCalculoIcmsSt")
					Else
						.VlBaseCalculoIcmsSt = 0
					End If
					If myDataReader.Item("Vl_BaseCalculoIcmsStAnterior") Is DBNull.Value = False Then
						.VlBaseCalculoIcmsStAnterior = myDataReader.Item("Vl_BaseCalculoIcmsStAnterior")
					Else
						.VlBaseCalculoIcmsStAnterior = 0
					End If
					If myDataReader.Item("Vl_BCCofins") Is DBNull.Value = False Then
						.VlBCCofins = myDataReader.Item("Vl_BCCofins")
					Else
						.VlBCCofins = 0
					End If
					If myDataReader.Item("Vl_BCPis") Is DBNull.Value = False Then
						.VlBCPis = myDataReader.Item("Vl_BCPis")
					Else
						.VlBCPis = 0
					End If
					If myDataReader.Item("Vl_CredIcms") Is DBNull.Value = False Then
						.VlCredIcms = myDataReader.Item("Vl_CredIcms")
					Else
						.VlCredIcms = 0.0
					End If
					If myDataReader.Item("Vl_DescontoItem") Is DBNull.Value = False Then
						.VlDescontoItem = myDataReader.Item("Vl_DescontoItem")
					Else
						.VlDescontoItem = 0
					End If
					If myDataReader.Item("Vl_Despesas") Is DBNull.Value = False Then
						.VlDespesas = myDataReader.Item("Vl_Despesas")
					Else
						.VlDespesas = 0.0
					End If
					If myDataReader.Item("Vl_DespesaTotal") Is DBNull.Value = False Then
						.VlDespesaTotal = myDataReader.Item("Vl_DespesaTotal")
					Else
						.VlDespesaTotal = 0
					End If
					If myDataReader.Item("Vl_Frete") Is DBNull.Value = False Then
						.VlFrete = myDataReader.Item("Vl_Frete")
					Else
						.VlFrete = 0.0
					End If
					If myDataReader.Item("Vl_IcmsStAnterior") Is DBNull.Value = False Then
						.VlIcmsStAnterior = myDataReader.Item("Vl_IcmsStAnterior")
					Else
						.VlIcmsStAnterior = 0
					End If
					If myDataReader.Item("Vl_IcmsSTItem") Is DBNull.Value = False Then
						.VlIcmsSTItem = myDataReader.Item("Vl_IcmsSTItem")
					Else
						.VlIcmsSTItem = 0.0
					End If
					If myDataReader.Item("Vl_IpiItem") Is DBNull.Value = False Then
						.VlIpiItem = myDataReader.Item("Vl_IpiItem")
					Else
						.VlIpiItem = 0.0
					End If
					If myDataReader.Item("Vl_IsentasOuNaoTributadaRegistroEntrada") Is DBNull.Value = False Then
						.VlIsentasOuNaoTributadaRegistroEntrada = myDataReader.Item("Vl_IsentasOuNaoTributadaRegistroEntrada")
					Else
						.VlIsentasOuNaoTributadaRegistroEntrada = 0
					End If
					If myDataReader.Item("Vl_OutrasRegistroEntrada") Is DBNull.Value = False Then
						.VlOutrasRegistroEntrada = myDataReader.Item("Vl_OutrasRegistroEntrada")
					Else
						.VlOutrasRegistroEntrada = 0
					End If
					If myDataReader.Item("Vl_RateioAcrescimoGeral") Is DBNull.Value = False Then
						.VlRateioAcrescimoGeral = myDataReader.Item("Vl_RateioAcrescimoGeral")
					Else
						.VlRateioAcrescimoGeral = 0.0
					End If
					If myDataReader.Item("Vl_RateioDescontoGeral") Is DBNull.Value = False Then
						.VlRateioDescontoGeral = myDataReader.Item("Vl_RateioDescontoGeral")
					Else
						.VlRateioDescontoGeral = 0.0
					End If
					If myDataReader.Item("Vl_TotalItem") Is DBNull.Value = False Then
						.VlTotalItem = myDataReader.Item("Vl_TotalItem")
					Else
						.VlTotalItem = 0
					End If
					If myDataReader.Item("Vl_UnitFinal") Is DBNull.Value = False Then
						.VlUnitFinal = myDataReader.Item("Vl_UnitFinal")
					Else
						.VlUnitFinal = 0.0
					End If
					If myDataReader.Item("Vl_UnitNota") Is DBNull.Value = False Then
						.VlUnitNota = myDataReader.Item("Vl_UnitNota")
					Else
						.VlUnitNota = 0.0
					End If
					If myDataReader.Item("Ds_Operacao") Is DBNull.Value = False Then
						.DsOperacao = myDataReader.Item("Ds_Operacao")
					Else
						.DsOperacao = String.Empty
					End If
					If myDataReader.Item("Nm_ProdutoItem") Is DBNull.Value = False Then
						.NmProdutoItem = myDataReader.Item("Nm_ProdutoItem")
					Else
						.NmProdutoItem = String.Empty
					End If
					If myDataReader.Item("Fl_VendBomba") Is DBNull.Value = False Then
						.FlVendBomba = myDataReader.Item("Fl_VendBomba")
					Else
						.FlVendBomba = String.Empty
					End If
					If myDataReader.Item("Ds_ClassificacaoFiscal") Is DBNull.Value = False Then
						.DsClassificacaoFiscal = myDataReader.Item("Ds_ClassificacaoFiscal")
					Else
						.DsClassificacaoFiscal = String.Empty
					End If
					If myDataReader.Item("Cd_Unidade") Is DBNull.Value = False Then
						.CdUnidade = myDataReader.Item("Cd_Unidade")
					Else
						.CdUnidade = String.Empty
					End If
					If myDataReader.Item("No_CstSaida") Is DBNull.Value = False Then
						.NoCstSaida = myDataReader.Item("No_CstSaida")
					Else
						.NoCstSaida = String.Empty
					End If
					If myDataReader.Item("Vl_BaseCalculoCofins") Is DBNull.Value = False Then
						.VlBaseCalculoCofins = myDataReader.Item("Vl_BaseCalculoCofins")
					Else
						.VlBaseCalculoCofins = 0
					End If
					If myDataReader.Item("Tx_AliquotaCofins") Is DBNull.Value = False Then
						.TxAliquotaCofins = myDataReader.Item("Tx_AliquotaCofins")
					Else
						.TxAliquotaCofins = 0
					End If
					If myDataReader.Item("Vl_Cofins") Is DBNull.Value = False Then
						.VlCofins = myDataReader.Item("Vl_Cofins")
					Else
						.VlCofins = 0
					End If
					If myDataReader.Item("Vl_BaseCalculoPIS") Is DBNull.Value = False Then
						.VlBaseCalculoPIS = myDataReader.Item("Vl_BaseCalculoPIS")
					Else
						.VlBaseCalculoPIS = 0
					End If
					If myDataReader.Item("Tx_AliquotaPIS") Is DBNull.Value = False Then
						.TxAliquotaPIS = myDataReader.Item("Tx_AliquotaPIS")
					Else
						.TxAliquotaPIS = 0
					End If
					If myDataReader.Item("Vl_PIS") Is DBNull.Value = False Then
						.VlPIS = myDataReader.Item("Vl_PIS")
					Else
						.VlPIS = 0
					End If
					If myDataReader.Item("No_CheckSum") Is DBNull.Value = False Then
						.NoCheckSum = myDataReader.Item("No_CheckSum")
					Else
						.NoCheckSum = 0
					End If
				End With
				' Items are appended in reader order; _enviarParaSefaz takes its destination
				' indicator from the first one.
				ItemNotaEntradaList.Add(ItemNotaEntradaAux)
			Loop
		Catch ex As Exception
			Throw (ex)
		Finally
			' Closed in Finally so a mapping error does not leave the reader open.
			If Not myDataReader Is Nothing Then
				myDataReader.Close()
			End If
		End Try
		Return (ItemNotaEntradaList)
	End Function

	''' <summary>
	''' Cached expense keyed by NoDespesa and CdPessoaUsuaria, reloaded when either differs or
	''' IcRefresh is set; a zero NoDespesa throws. _validar treats a returned NoDespesa different
	''' from this note's as an expense that was not found.
	''' </summary>
	Friend Function _obterDespesa(Optional ByVal IcRefresh As Boolean = False) As DespesaBO
		_verificarConexao()
		If _DespesaBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
			_DespesaBO = New DespesaBO(BDados)
			_idConexaoCarregada = Contexto.IdConexao
		End If
		If NoDespesa = 0 Then
			Dim sCampos As String = String.Empty
			If NoDespesa = 0 Then
				sCampos = "NoDespesa"
			End If
			Throw (New Exception(" 'Na NotaEntradaBO' quando foi pesquisar Despesa não foi informado o código " & sCampos))
		End If
		If Not IcRefresh Then
			If NoDespesa = _DespesaBO.NoDespesa And CdPessoaUsuaria = _DespesaBO.CdPessoaUsuaria Then
				Return (_DespesaBO)
			End If
		End If
		With _DespesaBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.NoDespesa = NoDespesa
			._consultar()
		End With
		Return (_DespesaBO)
	End Function

#End Region

#Region "Validação"

	''' <summary>
	''' Free text sent as the reason when voiding the number in _inutilizarSefaz or cancelling in
	''' _cancelarSefaz. It is untracked.
	''' </summary>
	Dim _dsJustificativa As String
	Property DsJustificativa() As String
		Get
			Return (_dsJustificativa)
		End Get
		Set(ByVal value As String)
			_dsJustificativa = value
		End Set
	End Property

	''' <summary>
	''' Collects every failed rule as an ExceptionValidacaoVO and throws one ErroValidacaoException
	''' at the end, so callers see all problems at once. Some rules repair data instead of failing:
	''' an empty or non-numeric CFOP is filled from the items, DsSerie is taken from a 44-character
	''' key, and NoDespesa may be reset to 0. The concluded-note block reads items, expense and
	''' accounts payable and needs NoEntrada already assigned.
	''' </summary>
	Private Sub _validar()
		Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
		Dim listaExcecoes As New List(Of ExceptionValidacaoVO)
		Dim lancaException As Boolean = False

		' Synchronized notes skip every rule, including the repairs below.
		If Me.IcSincronizando Then
			Exit Sub
		End If

		' Optimistic concurrency: in update mode the stored checksum must still equal the one
		' loaded by _consultar. A different value means the row changed after this object read it,
		' and the note must be reloaded. The message is filed under NoNota.
		If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
			If dal._obterNoCheckSum(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota) <> NoCheckSum Then
				listaExcecoes.Add(New ExceptionValidacaoVO("NoNota", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				lancaException = True
			End If
		End If


		If CdPessoaUsuaria = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na NotaDeEntra"))
			lancaException = True
		End If
		If NoEntrada = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("NoEntrada", "Obrigatório NoEntrada na NotaDeEntra"))
			lancaException = True
		End If
		If CdFornecedor = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("CdFornecedor", "Obrigatório CdFornecedor na NotaDeEntra"))
			lancaException = True
		End If
		If CdTipoNF = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório CdTipoNF na NotaDeEntra"))
			lancaException = True
		End If
		If NoNota = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("NoNota", "Obrigatório NoNota na NotaDeEntra"))
			lancaException = True
		End If
		' Val returns 0 for an empty string or for text that does not start with a number, so any
		' such CFOP is replaced by the value the DAL derives from this entry's items.
		If Val(CdCfop) = 0 Then
			CdCfop = dal._CFOPsItens(BDados, CdPessoaUsuaria, NoEntrada)
		End If
		If DsSerie = String.Empty Then
			listaExcecoes.Add(New ExceptionValidacaoVO("DsSerie", "Obrigatório informar série na NotaDeEntra"))
			lancaException = True
		End If
		If DtEmissao = Date.MinValue Then
			listaExcecoes.Add(New ExceptionValidacaoVO("DtEmissao", "Obrigatório data de emissao na NotaDeEntra"))
			lancaException = True
		End If
		' At most one DtSaida message is recorded, checked in this order: missing, earlier than
		' DtEmissao, later than the current time.
		If DtSaida = Date.MinValue Then
			listaExcecoes.Add(New ExceptionValidacaoVO("DtSaida", "Obrigatório data de saida na NotaDeEntra"))
			lancaException = True
		ElseIf Date.Parse(DtSaida) < Date.Parse(DtEmissao) Then
			listaExcecoes.Add(New ExceptionValidacaoVO("DtSaida", "A data de saída não pode ser anterior que a data de emissão na NotaDeEntra"))
			lancaException = True
		ElseIf Date.Parse(DtSaida) > Date.Parse(Now) Then
			listaExcecoes.Add(New ExceptionValidacaoVO("DtSaida", "A data de saída não pode ser futura na NotaDeEntra"))
			lancaException = True
		End If
		' Same three-step pattern for DtEntrega. Testing the early-date case loads the supplier
		' through _obterPessoa, which throws if CdFornecedor is 0.
		If DtEntrega = Date.MinValue Then
			listaExcecoes.Add(New ExceptionValidacaoVO("DtEntrega", "É obrigatório informar a data de entrega na NotaDeEntra"))
			lancaException = True
		ElseIf DtEntrega < DtEmissao Then
			' The empty Then branch accepts a delivery date earlier than emission for a supplier
			' whose formatted tax id starts with one fixed prefix, when DtEmissao lies within one
			' fixed calendar month.
			If Mid(Me._obterPessoa.CdCgcCpf, 1, 11) = "33.453.598/" AndAlso (DtEmissao >= CDate("01/03/2020") AndAlso Not DtEmissao > CDate("31/03/2020")) Then

			Else
				listaExcecoes.Add(New ExceptionValidacaoVO("DtEntrega", "A data de entrega não pode ser anterior que a data de emissão na NotaDeEntra"))
				lancaException = True
			End If
		ElseIf Date.Parse(DtEntrega) > Date.Parse(Now) Then
			listaExcecoes.Add(New ExceptionValidacaoVO("DtEntrega", "A data de entrega não pode ser futura na NotaDeEntra"))
			lancaException = True
		End If
		' These two totals must be non-zero whether or not the note is concluded.
		If VlTotProd = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("VlTotProd", "Obrigatório VlTotProd na NotaDeEntra"))
			lancaException = True
		End If
		If VlTotal = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("VlTotal", "Obrigatório VlTotal na NotaDeEntra"))
			lancaException = True
		End If
		If CdFornecedor = 0 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("CdFornecedor", "Obrigatório CdFornecedor na NotaDeEntra"))
			lancaException = True
		End If
		' A third-party NF-e needs a key at this stage. The stricter key checks come later, in the
		' concluded-note block.
		If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoTerceiro Then
			If DsChaveNfe = String.Empty Then
				listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "Obrigatório DsChaveNfe na NotaDeEntra"))
				lancaException = True
			End If
		End If
		' For every type except own-issue NF-e, NoNota and NoEntrada both zero is rejected, and so
		' is a negative NoNota.
		If CdTipoNF <> Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
			If NoNota = 0 And NoEntrada = 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório informar o número da nota na NotaDeEntra"))
				lancaException = True
			ElseIf NoNota < 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("NoNota", "O número da nota deve ser maior que zero na NotaDeEntra"))
				lancaException = True
			End If
		End If
		' Counts the characters of the decimal text, so -12345678 has 9 characters and passes,
		' while 1000000000 has 10 and fails.
		If Len(CStr(NoNota)) > 9 Then
			listaExcecoes.Add(New ExceptionValidacaoVO("NoNota", "É permitido no máximo 9 caracteres no número da nota fiscal na NotaDeEntra"))
			lancaException = True
		End If
		' A 44-character key is cross-checked against the header. Characters 3 to 6 must equal
		' DtEmissao formatted as two-digit year then month. Characters 7 to 20 must equal the
		' supplier CNPJ without punctuation unless the note is avulsa. Characters 26 to 34 read as
		' a number must equal NoNota; for example 000001234 matches NoNota 1234.
		If Len(DsChaveNfe) = 44 Then
			If DtEmissao <> Date.MinValue Then
				If Format(DtEmissao, "yyMM") <> Mid(DsChaveNfe, 3, 4) Then
					listaExcecoes.Add(New ExceptionValidacaoVO("DtEmissao", " Ano e mês inválido, os valores informado está diferente do obtido na chave na NotaDeEntra"))
					lancaException = True
				End If
			End If
			If Not Me.IcNotaAvulsa Then
				If CdFornecedor <> 0 Then
					If ValidarCampo.RetirarMarcadores(Me._obterPessoa.CdCgcCpf) <> Mid(DsChaveNfe, 7, 14) Then
						listaExcecoes.Add(New ExceptionValidacaoVO("DtEmissao", " CNPJ do fornecedor é inválido, diferente do obtido na chave na NotaDeEntra"))
						lancaException = True
					End If
				End If
			End If
			' Characters 23 to 25 overwrite DsSerie, so with a key of valid length the series in
			' the key always replaces the typed one.
			DsSerie = Mid(DsChaveNfe, 23, 3)
			If Val(Mid(DsChaveNfe, 26, 9)) <> Me.NoNota Then
				' This message, like the month and CNPJ messages above, is filed under the field
				' name DtEmissao.
				listaExcecoes.Add(New ExceptionValidacaoVO("DtEmissao", "O Número da nota fiscal informado não confere com o obtido pela chave"))
				lancaException = True
			End If
		End If


		' Everything below runs only for a concluded note. This is where header values are
		' reconciled with the items, the expense and the accounts payable.
		If Me.IcConcluido Then

			' The fiscal-closing check reads a FechamentoDiarioBO on one specific machine name and
			' the context EmpresaUsuariaBO on every other machine. In both cases a DtEntrega on or
			' before the last fiscal closing is rejected.
			If My.Computer.Name = "devpc01.example" Then
				Dim FechamentoDiarioBO As New FechamentoDiarioBO(BDados)
				With FechamentoDiarioBO
					.CdPessoaUsuaria = CdPessoaUsuaria
					._consultar()
					If DtEntrega <= .DtFechamentoFiscal Then
						listaExcecoes.Add(New ExceptionValidacaoVO("DtEmissao", "O movimento desse dia foi fechado, operação não permitida."))
						lancaException = True
					End If
				End With
			Else
				Dim EmpresaUsuariaBO As New EmpresaUsuariaBO(BDados)
				' This sets CdPessoaUsuaria on the shared Contexto.EmpresaUsuariaBO and reloads
				' it, so after this block that shared object holds this note's company.
				With Contexto.EmpresaUsuariaBO
					.CdPessoaUsuaria = CdPessoaUsuaria
					._consultar()
					If DtEntrega <= .DtUltimoFechamentoFiscal Then
						listaExcecoes.Add(New ExceptionValidacaoVO("DtEmissao", "O movimento desse dia foi fechado, operação não permitida."))
						lancaException = True
					End If
				End With
			End If
			' Item values are summed through the DAL by operation code: 40 plus 41 into
			' vlOutrasDespesasItens, 10 into vlCompraDeConsumo with 98 as fallback when 10 gives
			' zero, 12 into vlTransferenciaEntreFilial, and 41 again into
			' vlCompraAtivoImobilizado. Operation 41 therefore counts in two sums.
			Dim vlOutrasDespesasItens As Decimal = 0
			vlOutrasDespesasItens += dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 40)
			vlOutrasDespesasItens += dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 41)

			Dim vlCompraDeConsumo As Decimal = 0
			vlCompraDeConsumo = dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 10)
			If vlCompraDeConsumo = 0 Then
				vlCompraDeConsumo = dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 98)
			End If
			Dim vlTransferenciaEntreFilial As Decimal = 0
			vlTransferenciaEntreFilial = dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 12)
			Dim vlCompraAtivoImobilizado As Decimal = 0
			vlCompraAtivoImobilizado = dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 41)


			' Expense rules. Items under 40 or 41 with no NoDespesa fail only when the company
			' requires an expense for consumption purchases. A NoDespesa with no such items is
			' reset to 0. When both are present, the expense must exist.
			If vlOutrasDespesasItens > 0 And NoDespesa = 0 Then
				If Contexto.EmpresaUsuariaBO.IcExigirInclusaoDeDespesaCompraConsumo Then
					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Nas compras para consumo é obrigatório informar o número da despesa na NotaEntrada"))
					lancaException = True
				End If
			ElseIf vlOutrasDespesasItens = 0 AndAlso NoDespesa <> 0 AndAlso IcConcluido Then
				NoDespesa = 0
			ElseIf vlOutrasDespesasItens > 0 And NoDespesa <> 0 Then
				' _obterDespesa would throw on a zero NoDespesa, which this branch rules out.
				If _obterDespesa.NoDespesa <> NoDespesa Then
					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Não foi encontrado cadastro da despesa:  " & NoDespesa.ToString & "na NotaEntrada"))
					lancaException = True
				End If
			ElseIf vlOutrasDespesasItens = 0 AndAlso NoDespesa <> 0 AndAlso IcConcluido Then
				NoDespesa = 0
			End If
			' Key rules depend on type and date. For the NF-e types with DtEmissao before a fixed
			' cutoff, a key is optional, but when present it must have 44 characters, a matching
			' check digit and, unless avulsa, the supplier CNPJ. From the cutoff on, a third-party
			' NF-e must have such a key, while an own-issue NF-e skips these checks. Any other
			' note type must carry no key.
			If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoTerceiro OrElse CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
				If DtEmissao < "01/04/2012" Then
					If DsChaveNfe <> "" Then
						If Len(DsChaveNfe) <> 44 Then
							listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Chave inválida, deverá possuir 44 números na NotaEntrada"))
							lancaException = True
						ElseIf Not _geraDVChaveAcesso(Mid(DsChaveNfe, 1, 43)) = CDbl(Mid(DsChaveNfe, 44, 1)) Then
							listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "Chave inválida, dígito não confere na NotaEntrada"))
							lancaException = True
						ElseIf Mid(DsChaveNfe, 7, 14) <> ValidarCampo.RetirarMarcadores(Me._obterPessoa.CdCgcCpf) Then
							If Not Me.IcNotaAvulsa Then
								listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "O CNPJ do Fornecedor não confere com o obtido na chave da nota fiscal"))
								lancaException = True
							End If
						End If
					End If
				Else
					' From the cutoff on, only third-party NF-e reaches these checks, so an empty
					' key is an error here.
					If CdTipoNF <> Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
						'A validação da chave deve ser feita para o tipo de nota 55 , exceto quando for devolução
						If DsChaveNfe = "" Then
							listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "É obrigatório informar a chave da Nf na NotaEntrada"))
							lancaException = True
						ElseIf Len(DsChaveNfe) <> 44 Then
							listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "Chave inválida, deverá possuir 44 números na NotaEntrada"))
							lancaException = True
						ElseIf Not _geraDVChaveAcesso(Mid(DsChaveNfe, 1, 43)) = CDbl(Mid(DsChaveNfe, 44, 1)) Then
							listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "Chave inválida, dígito não confere na NotaEntrada"))
							lancaException = True
						ElseIf Mid(DsChaveNfe, 7, 14) <> ValidarCampo.RetirarMarcadores(Me._obterPessoa.CdCgcCpf) Then
							If Not Me.IcNotaAvulsa Then
								listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "O CNPJ do Fornecedor não confere com o obtido na chave da nota fiscal na NotaEntrada"))
								lancaException = True
							End If
						End If
					End If
				End If
			Else
				' Non-NF-e note types are rejected as soon as any key text is present.
				If DsChaveNfe <> "" Then
					listaExcecoes.Add(New ExceptionValidacaoVO("DsChaveNfe", "Não Existe chave para esse tipo de nota fiscal na NotaEntrada"))
					lancaException = True
				End If
			End If
			' Header-level discount and surcharge are refused when DtEntrega is on or after the
			' same cutoff; they must be entered per item instead.
			If VlDescontoGeral <> 0 And DtEntrega >= "01/04/2012" Then
				listaExcecoes.Add(New ExceptionValidacaoVO("VlDescontoGeral", "Não é permitido digitar Desconto geral, digite no item na NotaEntrada"))
				lancaException = True
			End If
			If VlAcrescimoGeral <> 0 And DtEntrega >= "01/04/2012" Then
				listaExcecoes.Add(New ExceptionValidacaoVO("VlAcrescimoGeral", "Não é permitido digitar Acréscimo geral, digite no item na NotaEntrada"))
				lancaException = True
			End If
			' When there are items under operation 10, or 98 as fallback, every type except
			' service notes needs a transporter code that loads a person with a non-empty name.
			If vlCompraDeConsumo > 0 Then
				If CdTipoNF <> Comum.Enumerador.TipoNF.Servico Then
					If CdForFrete = 0 Then
						listaExcecoes.Add(New ExceptionValidacaoVO("VlAcrescimoGeral", "É obrigatório informar o código do transportador na NotaEntrada"))
						lancaException = True
					Else
						' Loading the transporter goes through the cached helper, so repeated
						' validation of the same note reuses it.
						If _obterpessoaTransporte.NmPessoa = "" Then
							listaExcecoes.Add(New ExceptionValidacaoVO("VlAcrescimoGeral", "Transportador inválido na NotaEntrada"))
							lancaException = True
						End If
					End If

				End If
			End If
			' Totals reconciliation: the note passes if any one of four sums comes within 1.00 of
			' VlTotal. The sums are: products plus ST, freight, insurance, other expenses, FCP,
			' FCP-ST and IPI; the same with header discount subtracted and surcharge added; the
			' same with ST replaced by ST minus ICMS; and the same without ST. Example: VlTotProd
			' 100, VlIcmsST 10, VlFrete 5 and VlTotal 115.40 differ by 0.40 in the first sum, so
			' the note passes.
			If Math.Abs(Math.Round(((VlTotProd + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) >= 1 AndAlso
				Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) >= 1 AndAlso
				Math.Abs(Math.Round(((VlTotProd + (VlIcmsST - VlIcms) + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) >= 1 AndAlso
				Math.Abs(Math.Round(((VlTotProd + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) >= 1 Then

				If Math.Abs(Math.Round(((VlTotProd + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) >= 1 Then

					' The message names each positive component in the order it is summed, then
					' gives the formatted sum and VlTotal.
					Dim msgErro As String = "Os valores informados na NF estão inconsistentes, o soma de "

					If VlTotProd > 0 Then
						msgErro &= "'Total de produtos'"
					End If
					If VlIcmsST > 0 Then
						msgErro &= " + 'Valor Icms ST'"
					End If
					If VlFrete > 0 Then
						msgErro &= " + 'Valor Frete'"
					End If
					If VlSeguro > 0 Then
						msgErro &= " + 'Valor Seguro'"
					End If
					If VlOutrasDespesas > 0 Then
						msgErro &= " + 'Outras despesas'"
					End If
					If VlFCP > 0 Then
						msgErro &= " + 'Valor FCP'"
					End If
					If VlFCPST > 0 Then
						msgErro &= " + 'Valor FCP-ST'"
					End If
					If VlIPI > 0 Then
						msgErro &= " + 'valor IPI'"
					End If
					msgErro &= " totaliza: " & Format(VlTotProd + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI, "###,###,##0.00") & ", esse valor é diferente do valor total da nota: " & Format(VlTotal, "###,###,##0.00")

					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", msgErro))
					lancaException = True
				ElseIf Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) >= 1 Then

					Dim msgErro As String = "Os valores informados na NF estão inconsistentes, o soma de "

					If VlTotProd > 0 Then
						msgErro &= "'Total de produtos'"
					End If
					If VlDescontoGeral > 0 Then
						msgErro &= "'Desconto Geral'"
					End If
					If VlAcrescimoGeral > 0 Then
						msgErro &= "'Acréscimo Geral'"
					End If
					If VlIcmsST > 0 Then
						msgErro &= " + 'Valor Icms ST'"
					End If
					If VlFrete > 0 Then
						msgErro &= " + 'Valor Frete'"
					End If
					If VlSeguro > 0 Then
						msgErro &= " + 'Valor Seguro'"
					End If
					If VlOutrasDespesas > 0 Then
						msgErro &= " + 'Outras despesas'"
					End If
					If VlFCP > 0 Then
						msgErro &= " + 'Valor FCP'"
					End If
					If VlFCPST > 0 Then
						msgErro &= " + 'Valor FCP-ST'"
					End If
					If VlIPI > 0 Then
						msgErro &= " + 'valor IPI'"
					End If
					msgErro &= " totaliza: " & Format(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlIcmsST + VlFrete + VlSeguro + VlFCP + VlFCPST + VlOutrasDespesas + VlIPI)), "###,###,##0.00") & ", esse valor é diferente do valor total da nota: " & Format(VlTotal, "###,###,##0.00")

					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", msgErro))
					lancaException = True
				ElseIf Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlFrete + VlSeguro + VlOutrasDespesas + VlIPI) - (VlTotal)), 2)) >= 1 Then

					Dim msgErro As String = "Os valores informados na NF estão inconsistentes, o soma de "

					If VlTotProd > 0 Then
						msgErro &= "'Total de produtos'"
					End If
					If VlDescontoGeral > 0 Then
						msgErro &= "'Desconto Geral'"
					End If
					If VlAcrescimoGeral > 0 Then
						msgErro &= "'Acréscimo Geral'"
					End If
					If VlFrete > 0 Then
						msgErro &= " + 'Valor Frete'"
					End If
					If VlSeguro > 0 Then
						msgErro &= " + 'Valor Seguro'"
					End If
					If VlOutrasDespesas > 0 Then
						msgErro &= " + 'Outras despesas'"
					End If
					If VlFCP > 0 Then
						msgErro &= " + 'Valor FCP'"
					End If
					If VlFCPST > 0 Then
						msgErro &= " + 'Valor FCP-ST'"
					End If
					If VlIPI > 0 Then
						msgErro &= " + 'valor IPI'"
					End If
					msgErro &= " totaliza: " & Format(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlFrete + VlSeguro + VlFCP + VlFCPST + VlOutrasDespesas + VlIPI)), "###,###,##0.00") & ", esse valor é diferente do valor total da nota: " & Format(VlTotal, "###,###,##0.00")

					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", msgErro))
					lancaException = True
				End If
			End If
			' Second pass with a wider tolerance of 2.00. It fires only when the first two sums
			' miss by more than 2 while the sum without ST comes within 2, and then adds a message
			' from the first formula that fails. A note can therefore receive messages from both
			' passes.
			If Math.Abs(Math.Round(((VlTotProd + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) > 2 AndAlso
				Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlIcmsST + VlFrete + VlSeguro + VlFCP + VlFCPST + VlOutrasDespesas + VlIPI) - (VlTotal)), 2)) > 2 AndAlso
				 Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlFrete + VlSeguro + VlFCP + VlFCPST + VlOutrasDespesas + VlIPI) - (VlTotal)), 2)) <= 2 Then

				If Math.Abs(Math.Round(((VlTotProd + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) > 2 Then
					Dim msgErro As String = "Os valores informados na NF estão inconsistentes, o soma de "

					If VlTotProd > 0 Then
						msgErro &= "'Total de produtos'"
					End If
					If VlIcmsST > 0 Then
						msgErro &= " + 'Valor Icms ST'"
					End If
					If VlFrete > 0 Then
						msgErro &= " + 'Valor Frete'"
					End If
					If VlSeguro > 0 Then
						msgErro &= " + 'Valor Seguro'"
					End If
					If VlOutrasDespesas > 0 Then
						msgErro &= " + 'Outras despesas'"
					End If
					If VlFCP > 0 Then
						msgErro &= " + 'Valor FCP'"
					End If
					If VlFCPST > 0 Then
						msgErro &= " + 'Valor FCP-ST'"
					End If
					If VlIPI > 0 Then
						msgErro &= " + 'valor IPI'"
					End If
					msgErro &= " totaliza: " & Format(VlTotProd + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI, "###,###,##0.00") & ", esse valor é diferente do valor total da nota: " & Format(VlTotal, "###,###,##0.00")

					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", msgErro))
					lancaException = True
				ElseIf Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) > 2 Then

					Dim msgErro As String = "Os valores informados na NF estão inconsistentes, o soma de "

					If VlTotProd > 0 Then
						msgErro &= "'Total de produtos'"
					End If
					If VlDescontoGeral > 0 Then
						msgErro &= "'Desconto Geral'"
					End If
					If VlAcrescimoGeral > 0 Then
						msgErro &= "'Acréscimo Geral'"
					End If
					If VlIcmsST > 0 Then
						msgErro &= " + 'Valor Icms ST'"
					End If
					If VlFrete > 0 Then
						msgErro &= " + 'Valor Frete'"
					End If
					If VlSeguro > 0 Then
						msgErro &= " + 'Valor Seguro'"
					End If
					If VlOutrasDespesas > 0 Then
						msgErro &= " + 'Outras despesas'"
					End If
					If VlFCP > 0 Then
						msgErro &= " + 'Valor FCP'"
					End If
					If VlFCPST > 0 Then
						msgErro &= " + 'Valor FCP-ST'"
					End If
					If VlIPI > 0 Then
						msgErro &= " + 'valor IPI'"
					End If
					' These two messages use the pattern ###,###,##000, which shows whole numbers
					' padded to at least three digits, so 7.25 appears as 007.
					msgErro &= " totaliza: " & Format(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI)), "###,###,##000") & ", esse valor é diferente do valor total da nota: " & Format(VlTotal, "###,###,##000")

					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", msgErro))
					lancaException = True
				ElseIf Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlFrete + VlSeguro + VlOutrasDespesas + VlIPI) - (VlTotal)), 2)) > 2 Then

					Dim msgErro As String = "Os valores informados na NF estão inconsistentes, o soma de "

					If VlTotProd > 0 Then
						msgErro &= "'Total de produtos'"
					End If
					If VlDescontoGeral > 0 Then
						msgErro &= "'Desconto Geral'"
					End If
					If VlAcrescimoGeral > 0 Then
						msgErro &= "'Acréscimo Geral'"
					End If
					If VlFrete > 0 Then
						msgErro &= " + 'Valor Frete'"
					End If
					If VlSeguro > 0 Then
						msgErro &= " + 'Valor Seguro'"
					End If
					If VlOutrasDespesas > 0 Then
						msgErro &= " + 'Outras despesas'"
					End If
					If VlFCP > 0 Then
						msgErro &= " + 'Valor FCP'"
					End If
					If VlFCPST > 0 Then
						msgErro &= " + 'Valor FCP-ST'"
					End If
					If VlIPI > 0 Then
						msgErro &= " + 'valor IPI'"
					End If
					msgErro &= " totaliza: " & Format(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI)), "###,###,##000") & ", esse valor é diferente do valor total da nota: " & Format(VlTotal, "###,###,##000")

					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", msgErro))
					lancaException = True
				End If
			End If
			' A concluded note with VlTotal zero gets this message in addition to the earlier
			' VlTotal one.
			If VlTotal = 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Não é permitido concluir a nota sem a digitação de itens na NotaEntrada"))
				lancaException = True
			End If
			' Second expense pass. With items under 40 or 41 and a NoDespesa, the sums are
			' re-read, then the expense must exist and its total must equal, to the cent, products
			' minus discount plus surcharge, freight, insurance, other expenses, FCP, FCP-ST and
			' IPI. The message reports vlOutrasDespesasItens as the consumption amount.
			If vlOutrasDespesasItens > 0 And NoDespesa = 0 Then
				If Contexto.EmpresaUsuariaBO.IcExigirInclusaoDeDespesaCompraConsumo Then
					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Nas compras para consumo é obrigatório informar o número da despesa na NotaEntrada"))
					lancaException = True
				End If

			ElseIf vlOutrasDespesasItens > 0 And NoDespesa <> 0 Then

				vlOutrasDespesasItens = 0
				vlOutrasDespesasItens += dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 40)
				vlOutrasDespesasItens += dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 41)
				' This re-read takes operation 10 only, without the 98 fallback used above.
				vlCompraDeConsumo = dal._obterValorItemPorOperacao(BDados, CdPessoaUsuaria, NoEntrada, 10)
				If _obterDespesa.NoDespesa <> NoDespesa Then
					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Não foi encontrado cadastra da despesa: " & NoDespesa.ToString & " na NotaEntrada"))
					lancaException = True
				ElseIf Math.Round(_obterDespesa.VlTotal, 2) <> Math.Round(VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI, 2) Then
					listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Valor da despesa : " & NoDespesa.ToString & " não confere com o valor das compras para consumo da nota. Valor da despesa:" & Format(_obterDespesa.VlTotal, "###,###,##0.00") & ", compras para consumo:" & Format(vlOutrasDespesasItens, "###,###,##0.00") & "."))
					lancaException = True
				End If
			ElseIf vlOutrasDespesasItens = 0 AndAlso NoDespesa <> 0 AndAlso IcConcluido Then
				NoDespesa = 0
			End If

			' Only negative amounts are rejected; zero passes.
			If VlOutrasDespesas < 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "O valor de outras despesas deverá ser maior que zero"))
				lancaException = True
			End If
			If VlDescontoGeral < 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "O valor do desconto geral deverá ser maior que zero"))
				lancaException = True
			End If
			If VlAcrescimoGeral < 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "O valor do acrescimo geral deverá ser maior que zero"))
				lancaException = True
			End If
			If VlBasCalIcmsST < 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "O valor da base de calculo do ICMS deverá ser maior que zero"))
				lancaException = True
			End If
			' The ICMS ST base may not be smaller than the ST tax itself; both zero passes.
			If VlBasCalIcmsST < VlIcmsST Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "E impossível que a base seja menor que o imposto devido (ICMS ST)"))
				lancaException = True
			End If

			If VlSeguro < 0 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", " O valor do seguro deverá ser maior que zero"))
				lancaException = True
			End If

			' CalcularValoresNota returns True on every path as written, so the comparisons below
			' always run after it refills ValoresCalculadosVO from the current items.
			If Not CalcularValoresNota() Then
				Exit Sub
			End If

			' ICMS ST must match the items' sum within 0.01. The next test adds a second message
			' only when the value also differs from the items' earlier ST sum, so a value that
			' matches neither produces two messages.
			If Math.Abs(ValoresCalculadosVO.VlIcmsST - VlIcmsST) >= 0.01 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Valor do ICMS substituição incorreto, o valor calculado pelos itens: " & Format(ValoresCalculadosVO.VlIcmsST, "###,###,##0.00") & " valor informado na nota fiscal: " & Format(VlIcmsST, "###,###,##0.00")))
				lancaException = True
			End If
			If Math.Abs(ValoresCalculadosVO.VlIcmsST - VlIcmsST) >= 0.01 AndAlso Math.Abs(ValoresCalculadosVO.VlIcmsSTAnterior - VlIcmsST) >= 0.01 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", " Valor do ICMS substituição incorreto, o valor calculado pelos itens: " & Format(ValoresCalculadosVO.VlIcmsST, "###,###,##0.00") & " valor informado na nota fiscal: " & Format(VlIcmsST, "###,###,##0.00")))
				lancaException = True
			End If
			' tipoCalculo is ComIcms when the first sum matches within 1.00 and SemIcms when only
			' the discounted sum does; otherwise it keeps the enum's default value. Only ComIcms
			' leads to the product-total check below.
			Dim tipoCalculo As Enumerador.TipoTotalProdutos
			If Math.Abs(Math.Round(((VlTotProd + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) < 1 Then
				tipoCalculo = Enumerador.TipoTotalProdutos.ComIcms
			ElseIf Math.Abs(Math.Round(((VlTotProd - VlDescontoGeral + VlAcrescimoGeral + VlIcmsST + VlFrete + VlSeguro + VlOutrasDespesas + VlFCP + VlFCPST + VlIPI) - (VlTotal)), 2)) < 1 Then
				tipoCalculo = Enumerador.TipoTotalProdutos.SemIcms
			End If

			If tipoCalculo = Enumerador.TipoTotalProdutos.ComIcms Then
				If Me.NoEdicaoObjeto <> Enumerador.TipoEdicao.LancamentoAutomatico Then
					' Skipped for LancamentoAutomatico and when the items sum to zero. Example:
					' items totalling 1,000.40 against VlTotProd 999.00 differ by 1.40 and fail.
					If Me.ValoresCalculadosVO.VlTotProd > 0 AndAlso Math.Abs(Math.Round(ValoresCalculadosVO.VlTotProd, 2) - Math.Round(VlTotProd, 2)) >= 1 Then
						listaExcecoes.Add(New ExceptionValidacaoVO("VlTotProd", "Valor total do produto incorreto, o valor calculado pelos itens: " & Format(Math.Round(ValoresCalculadosVO.VlTotProd, 2), "###,###,##0.00") & " valor informado na nota fiscal: " & Format(VlTotProd, "###,###,##0.00")))
						lancaException = True
					End If
				End If
			End If
			' IPI must match the items' sum within 1.00 after rounding the difference to cents.
			If Math.Abs(Math.Round(ValoresCalculadosVO.VlIPI - VlIPI, 2)) >= 1 Then
				listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Valor total do IPI incorreto, o valor calculado pelos itens: " & Format(ValoresCalculadosVO.VlIPI, "###,###,##0.00") & " valor informado na nota fiscal: " & Format(VlIPI, "###,###,##0.00")))
				lancaException = True
			End If
			' ICMS base check. The items' base plus other expenses, freight and insurance should
			' come within 1.00 of VlBasCalIcms. If not, a smaller header base is accepted when
			' some item has a reduced base (situations ending in 20 or 70) and the items' base is
			' the larger one. Otherwise, adding IPI either closes the gap (bolIcmsOK) or leaves it
			' open (bolReducao).
			Dim bolIcmsOK As Boolean = False, bolReducao As Boolean = False
			If Math.Abs((ValoresCalculadosVO.VlBasCalIcms + VlOutrasDespesas + VlFrete + VlSeguro) - VlBasCalIcms) >= 1 Then
				If ValoresCalculadosVO.IcTemItemComReducaoBaseCalculo AndAlso ValoresCalculadosVO.VlBasCalIcms > VlBasCalIcms Then
					'Atende quando a nota esta completa, com desconto no item, acréscimo e despesas e essas não somam ao 
					'valor do ICMS do item e Icms_RegistroDeEntrada é maior que o Icms_Item
				Else
					If Math.Abs((ValoresCalculadosVO.VlBasCalIcms + VlOutrasDespesas + VlFrete + VlSeguro + VlIPI) - VlBasCalIcms) >= 1 Then
						bolReducao = True
					Else
						bolIcmsOK = True
					End If
				End If
				If Not bolIcmsOK And Not bolReducao Then
					If Me.ValoresCalculadosVO.VlBasCalIcms = VlBasCalIcms And Math.Abs(ValoresCalculadosVO.VlIcms - VlIcms) > 1 Then
						If ValoresCalculadosVO.IcTemItemComReducaoBaseCalculo And ValoresCalculadosVO.VlBasCalIcms > VlBasCalIcms Then
							'Atende quando a nota esta completa, com desconto no item, acréscimo e despesas e essas não somam ao 
							'valor do ICMS do item e Icms_RegistroDeEntrada é maior que o Icms_Item
						ElseIf Math.Abs(ValoresCalculadosVO.VlIcms - VlIcms) > 1 Then
							listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Valor da base do Icms incorreto, o valor calculado pelos itens: " & Format(Me.ValoresCalculadosVO.VlIcms, "###,###,##0.00") & " valor informado na nota fiscal: " & Format(VlIcms, "###,###,##0.00")))
							lancaException = True
						Else
							listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Valor da base do Icms incorreto, o valor calculado pelos itens: " & Format(Me.ValoresCalculadosVO.VlIcms, "###,###,##0.00") & " valor informado na nota fiscal: " & Format(VlIcms, "###,###,##0.00")))
							lancaException = True
						End If
					End If

				End If
				' The accounts payable checks sit inside the base-mismatch branch, so they run
				' only when the ICMS base differs by 1.00 or more. The DAL totals the payables for
				' this company, supplier, note type and note number.
				Dim vlTotalContas As Decimal = dal._valorTotalContasAPagar(BDados, CdPessoaUsuaria, CdFornecedor, CdTipoNF, NoNota)
				' Exact comparison. A note whose 40 and 41 items make up the whole total must have
				' no accounts payable of its own.
				If vlOutrasDespesasItens = VlTotal Then
					'Atende quando a nota esta totalmente para consumo
					If vlTotalContas <> 0 Then
						listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Nas 'Compras Para Consumo' as 'Contas a Pagar' deverão ser digitadas na Despesa"))
						lancaException = True
					End If
				ElseIf vlOutrasDespesasItens = 0 Then
					'Atende Quando a nota para o consumo e para o Estoque
					If Contexto.EmpresaUsuariaBO.IcExigirDigitacaoContasAPagarNotaEntrada Then
						' With no 40 or 41 items, and only when the company requires payables on
						' entry notes, the payables must equal the operation 10 or 98, 12 and 41
						' values together.
						If vlTotalContas <> vlCompraDeConsumo + vlTransferenciaEntreFilial + vlCompraAtivoImobilizado Then
							listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Divergencia no Valor das Contas a Pagar, Soma de 'Compra para revenda' + 'Transferencia Entre Filiais' + 'Compra para Ativo Imobilizado' = " & Format(vlCompraDeConsumo + vlTransferenciaEntreFilial + vlCompraAtivoImobilizado, "###,###,##0.00") & ", soma das Contas a Pagar: " & Format(vlTotalContas, "###,###,##0.00")))
							lancaException = True
						End If
					End If
				Else
					' Mixed note: the note's payables plus the expense's payables and its cash
					' payments must equal VlTotal exactly. Example: VlTotal 1,000 with 300 under
					' operations 40 and 41 needs those three sources to total 1,000.
					If Math.Round(vlOutrasDespesasItens, 2) <> 0 And Math.Round(vlOutrasDespesasItens, 2) <> Math.Round(VlTotal, 2) Then
						Dim vlTotalDespesaContas As Decimal = dal._valorTotalContasAPagarDeDespesa(BDados, CdPessoaUsuaria, NoDespesa)
						Dim vlTotalDespesaCaixaGeral As Decimal = dal._valorTotalDeDespesaPagaPeloCaixaGeral(BDados, CdPessoaUsuaria, NoDespesa)
						If vlTotalContas + vlTotalDespesaContas + vlTotalDespesaCaixaGeral <> VlTotal Then
							listaExcecoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Divergencia no Valor da Nota e Soma das Contas a Pagar, Total da nota : " & Format(VlTotal, "###,###,##0.00") & ", soma das Contas a Pagar e pagamento pelo caixa: " & Format(vlTotalContas + vlTotalDespesaContas + vlTotalDespesaCaixaGeral, "###,###,##0.00")))
							lancaException = True
						End If
					End If
				End If
			End If

		End If

		' The exception carries the whole list, so callers can show every failed field at once;
		' its text includes NoNota.
		If lancaException Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da Nota Entrada {0}", NoNota.ToString), Nothing, listaExcecoes)
		End If
	End Sub

	''' <summary>
	''' Rebuilds the item-based totals in ValoresCalculadosVO for _validar. Each item's net value is
	''' VlTotalItem minus quantity times the apportioned header discount, plus quantity times the
	''' apportioned surcharge, minus the item discount, minus TxDescontoItem percent of VlTotalItem.
	''' Example: total 200, quantity 10, apportioned discount 1, surcharge 0.5, item discount 20 and
	''' rate 5 give 200 - 10 + 5 - 20 - 10 = 165.
	''' </summary>
	Private Function CalcularValoresNota() As Boolean
		Dim item As ItemNotaEntradaBO
		Dim vlTotalItem As Decimal
		Dim ItemNotaEntradaList As New List(Of ItemNotaEntradaBO)
		ItemNotaEntradaList = _obterItens()
		With Me.ValoresCalculadosVO
			.VlBasCalIcms = 0
			.VlIcms = 0
			.VlBaseCalculoIcmsSt = 0
			.VlIcmsST = 0
			.VlIcmsSTAnterior = 0
			.VlIPI = 0
			.VlTotal = 0
			.VlTotProd = 0

			For Each item In ItemNotaEntradaList
				' The item discount is divided by quantity and converted to Single before being
				' multiplied back, so the subtracted amount can differ from VlDescontoItem in the
				' last decimal places.
				vlTotalItem = CType(item.VlTotalItem - (item.QtUnidadeItem * item.VlRateioDescontoGeral) + (item.QtUnidadeItem * item.VlRateioAcrescimoGeral) - (item.QtUnidadeItem * CType(item.VlDescontoItem / item.QtUnidadeItem, Single)) - (item.VlTotalItem * item.TxDescontoItem / 100), Decimal)

				' ST base, ST, earlier ST, product total and IPI accumulate for every item,
				' whatever its tax situation.
				.VlBaseCalculoIcmsSt += item.VlBaseCalculoIcmsSt
				.VlIcmsST += item.VlIcmsSTItem
				.VlIcmsSTAnterior += item.VlIcmsStAnterior
				.VlTotProd += vlTotalItem
				.VlIPI += item.VlIpiItem
				' The situation is left-padded to three characters, so 60 becomes 060 and 0
				' becomes 000. Codes ending in 00, 10, 20 or 70 add the net value to the ICMS base
				' and net times TxIcms/100 to the ICMS; those ending in 20 or 70 also flag a
				' reduced base. Other codes add nothing. Example: net 165 at rate 12 adds 165 and
				' 19.80.
				Select Case item.NoSitTributaria.PadLeft(3, "0")
					Case "000"
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "010"
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "020"
						.IcTemItemComReducaoBaseCalculo = True
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "030"
					'Não entra no cálculo
					Case "040"
					'Não entra no cálculo
					Case "041"
					'Não entra no cálculo
					Case "050"
					'Não entra no cálculo
					Case "051"
					'Não entra no cálculo
					Case "060"
					Case "070"
						.IcTemItemComReducaoBaseCalculo = True
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "090"
					'Não entra no cálculo
					Case "100"
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "110"
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "120"
						.IcTemItemComReducaoBaseCalculo = True
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "130"
					'Não entra no cálculo
					Case "140"
					'Não entra no cálculo
					Case "141"
					'Não entra no cálculo
					Case "150"
					'Não entra no cálculo
					Case "151"
					'Não entra no cálculo
					Case "160"
					Case "170"
						.IcTemItemComReducaoBaseCalculo = True
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "190"
					'Não entra no cálculo
					Case "200"
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "210"
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "220"
						.IcTemItemComReducaoBaseCalculo = True
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "230"
					'Não entra no cálculo
					Case "240"
					'Não entra no cálculo
					Case "241"
					'Não entra no cálculo
					Case "250"
					'Não entra no cálculo
					Case "251"
					'Não entra no cálculo
					Case "260"
					Case "270"
						.IcTemItemComReducaoBaseCalculo = True
						.VlBasCalIcms += vlTotalItem
						.VlIcms += (vlTotalItem * item.TxIcms) / 100
					Case "290"
					'Não entra no cálculo
				End Select
			Next
		End With
		Return True
	End Function

	''' <summary>
	''' Computes the modulo-11 check digit of an access key from its first 43 characters, returning
	''' a value from 0 to 9 that _validar compares with the 44th character.
	''' </summary>
	Friend Function _geraDVChaveAcesso(ByVal ChaveAcesso As String) As Long
		Dim Peso As Long
		Dim Soma As Long, Result As Long, soma2 As Long
		Dim Digito As Long
		' The trimmed length must be exactly 43, and each character must be a digit, because CLng
		' throws on anything else.
		If Len(Trim$(ChaveAcesso)) <> 43 Then Throw (New Exception("Chave inválida, deverá possuir 43 caracteres"))
		Peso = 4
		Soma = 0
		' Weights run 4, 3, 2 from the left, then 9 down to 2 repeatedly; each digit times its
		' weight is added to Soma.
		For Digito = 1 To 43
			Result = CLng(Mid$(ChaveAcesso, Digito, 1))
			Soma = Soma + (Peso * Result)
			If Peso = 2 Then
				Peso = 9
			Else
				Peso = Peso - 1
			End If
		Next Digito
		' A remainder of 0 or 1 gives digit 0, and any other remainder r gives 11 - r. Example: a
		' weighted sum of 150 leaves 7, so the digit is 4; a sum of 100 leaves 1, so the digit is
		' 0.
		soma2 = Soma Mod 11
		If soma2 = 0 Or soma2 = 1 Then
			soma2 = 0
		Else
			soma2 = 11 - soma2
		End If
		Return soma2
	End Function

#End Region

#Region "Métodos Importação"

	''' <summary>
	''' Import path. It chooses update or insert by key existence only, ignoring the edit mode,
	''' saves the given items with the note and returns the entry number, which _incluir may just
	''' have assigned.
	''' </summary>
	Friend Function _salvar(ByVal ItemNotaEntradaList As List(Of ItemNotaEntradaBO)) As Integer
		Try
			Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
			If dal._existe(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota) Then
				_alterar(ItemNotaEntradaList)
			Else
				_incluir(ItemNotaEntradaList)
			End If
		Catch ex As Exception
			Throw (ex)
		End Try
		Return _noEntrada
	End Function

	''' <summary>
	''' Unlike the parameterless insert, this one generates no ICMS entry register and does not
	''' touch accounts payable. After the note row it saves every given item under this entry.
	''' </summary>
	Friend Function _incluir(ByVal ItemNotaEntradaList As List(Of ItemNotaEntradaBO)) As Integer
		Try
			Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
			If NoEntrada = 0 Then
				NoEntrada = _consultarIdentificadorNotaEntrada(dal)
			End If
			_validar()
			dal._incluir(BDados, Me)
			_incluirItemNotaEntrada(NoEntrada, NoNota, ItemNotaEntradaList)
		Catch ex As Exception
			Throw (ex)
		End Try
		Return (NoEntrada)
	End Function

	''' <summary>
	''' Always writes the header, without comparing it with the stored row, then saves the given
	''' items again.
	''' </summary>
	Friend Function _alterar(ByVal ItemNotaEntradaList As List(Of ItemNotaEntradaBO)) As Integer
		Try
			_validar()
			Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
			dal._alterar(BDados, Me)
			_incluirItemNotaEntrada(NoEntrada, NoNota, ItemNotaEntradaList)
		Catch ex As Exception
			Throw (ex)
		End Try
		Return (NoEntrada)
	End Function

	''' <summary>
	''' Inserts only the header and returns this same instance. A NoNota of -1 on an own-issue NF-e
	''' is replaced by the next output note number before validation, so validation and the insert
	''' see the assigned number.
	''' </summary>
	Friend Function _incluirEntrada() As NotaEntradaBO
		Try
			Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
			If NoEntrada = 0 Then
				NoEntrada = _consultarIdentificadorNotaEntrada(dal)
			End If
			If NoNota = -1 AndAlso CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
				NoNota = _consultarIdentificadorNotaSaida(dal, CdPessoaUsuaria, CdTipoNF)
			End If
			_validar()
			dal._incluir(BDados, Me)
		Catch ex As Exception
			Throw (ex)
		End Try
		Return Me
	End Function

	''' <summary>
	''' Each item is stamped with this object's NoEntrada before its kardex code is looked up,
	''' because the lookup keys on the item's company, NoEntrada and item number. Each item is then
	''' saved with the given NoNota.
	''' </summary>
	Private Sub _incluirItemNotaEntrada(ByVal NoEntrada As Integer, ByVal NoNota As Integer, ByVal ItemNotaEntradaList As List(Of ItemNotaEntradaBO))
		Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
		For Each itemNotaEntradaBO As ItemNotaEntradaBO In ItemNotaEntradaList
			itemNotaEntradaBO.NoEntrada = Me.NoEntrada
			itemNotaEntradaBO.CdKardex = dal._obterKardexItemNotaEntrada(BDados, itemNotaEntradaBO.CdPessoaUsuaria, itemNotaEntradaBO.NoEntrada, itemNotaEntradaBO.NoItem)
			itemNotaEntradaBO._salvar(NoNota)
		Next
	End Sub

	''' <summary>
	''' Queries the status of the given access key. When it is authorized and a matching signed XML
	''' is still in the local Xml310 folder, the authorized pair is stored hosted and locally, the
	''' progress record is updated and the local files are deleted. Every path then records status
	''' and reason in DsMotivoRejeicao, saves through _alterar and returns them joined by an
	''' asterisk, for example 217*reason text.
	''' </summary>
	Friend Function _verificarStatusDaNFNoSefaz(DsChave As String) As String
		Dim tempTotalNfe As String
#Region "Declaração de Variáveis"
		Dim TipoAmbiente As BriviLio.ValorNFe.TipoAmbiente
#End Region

#Region "Verificação do Tipo de ambiente para Deixar Selecionado"
		' Environment 2 for a fixed set of machine names; 1 for names shorter than 8 characters
		' and for every other name. The length test must come before the Substring(0, 8) test,
		' which throws on shorter names.
		If My.Computer.Name = "devpc01.example" Then
			TipoAmbiente = 2
		ElseIf My.Computer.Name.Length < 8 Then
			'CLIENTE WEB O NOME DA MÁQUIAN É O ID DO SERVIDOR
			TipoAmbiente = 1
		Else

			If My.Computer.Name = "devpc02.example" OrElse My.Computer.Name = "devpc03.example" OrElse My.Computer.Name.Substring(0, 8) = "devbox04" OrElse My.Computer.Name = "devpc05.example" Then
				TipoAmbiente = 2
			ElseIf My.Computer.Name = "staging.example" Then
				TipoAmbiente = 2
			Else
				TipoAmbiente = 1
			End If
		End If
#End Region

		' The company's own person supplies the state code for the query; a missing person stops
		' here before any request.
		Dim PessoaUsuaria As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If PessoaUsuaria Is Nothing Then
			Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
		End If
		' The query also needs the certificate from the context and a flag telling whether this
		' note type is an own-issue NFC-e.
		Dim cTCONSSITNFe As New BriviLio.ValorNFe.XML.TConsSitNFe(DsChave)
		Dim tRetConsSitNFe As BriviLio.ValorNFe.XML.TRetConsSitNFe = cTCONSSITNFe.Consultar(PessoaUsuaria._obterCidade._obterUF.CdUfIBGE, TipoAmbiente,
																						 False, Contexto.CertificadoBO.DsCertificado, Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)

		Dim MyProc As BriviLio.ValorNFe.XML.TNfeProc
		Dim nfe As BriviLio.ValorNFe.XML.TNFe = Nothing

		' Status 217, or a reply without a protocol, skips XML recovery and only records the
		' reply.
		If tRetConsSitNFe.cStat <> "217" AndAlso Not tRetConsSitNFe.protNFe Is Nothing Then
			If tRetConsSitNFe.protNFe.infProt.cStat = "100" Then
				Try
					' Candidate files are those whose names start with the protocol's key; one is
					' used only if its signature digest, compared as Base64, equals the protocol's
					' digVal.
					Dim files As String() = Directory.GetFiles(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Xml310\", tRetConsSitNFe.protNFe.infProt.chNFe & "*.xml")
					For Each Arquivo As String In files
						nfe = BriviLio.ValorNFe.XML.TNFe.LerArqvuivo(Arquivo)
						' When no candidate matches, nfe ends as Nothing and nothing is stored or
						' deleted.
						If Convert.ToBase64String(nfe.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(tRetConsSitNFe.protNFe.infProt.digVal) Then
							Exit For
						Else
							nfe = Nothing
						End If
					Next
					If Not IsNothing(nfe) Then
						MyProc = New BriviLio.ValorNFe.XML.TNfeProc(nfe, tRetConsSitNFe.protNFe)
						Try
							' A failure while saving to the hosted database is only logged; the
							' local save, progress update and file deletion still run.
							MyProc.SalvarBancoHospedadoBriviLio(TipoAmbiente, CdTipoNF)
						Catch ex As Exception
							Comum.LogErrosEmTxt.Escrever(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroHospedadoXmlNfe", ex.Message, ex, Contexto.IdClienteBD)
						End Try
						MyProc.SalvarNotaSaidaBancoLocal(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
						' An explicit status set earlier is kept; only Indefinido is promoted.
						If Me.NoStatusNFe = Enumerador.StatusNFE.Indefinido Then
							Me.NoStatusNFe = Enumerador.StatusNFE.NFeAutorizada
						End If
						_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, " ", tRetConsSitNFe.protNFe.infProt.chNFe, tRetConsSitNFe.protNFe.infProt.nProt, "", Me.NoStatusNFe)
						'Removendo arquivo
						For Each Arquivo As String In files
							' The local files are deleted only after the note was saved. Any
							' error in this block is passed to the caller, and the files stay in place.
							File.Delete(Arquivo)
						Next
					End If
				Catch ex As Exception
					Throw (ex)
				End Try
			End If
			' Both branches end the same way. _alterar validates, so a validation error can
			' surface here even though the web service call succeeded.
			Me.DsMotivoRejeicao = "Status: " & tRetConsSitNFe.cStat & ", Descrição: " & tRetConsSitNFe.xMotivo
			Me._alterar()
			tempTotalNfe = tRetConsSitNFe.cStat & "*" & tRetConsSitNFe.xMotivo
		Else
			Me.DsMotivoRejeicao = "Status: " & tRetConsSitNFe.cStat & ", Descrição: " & tRetConsSitNFe.xMotivo
			Me._alterar()
			tempTotalNfe = tRetConsSitNFe.cStat & "*" & tRetConsSitNFe.xMotivo
		End If
		Return tempTotalNfe
	End Function

	''' <summary>
	''' Issues this entry note online as the company's own NF-e (tpNF 0): the company is the
	''' issuer, the supplier the recipient, each item a product line with its ICMS, IPI and
	''' PIS/COFINS, and there is no payment. The signed XML is kept under Xml310, where
	''' _verificarStatusDaNFNoSefaz looks for it when an answer is lost. An authorization (100, or
	''' 150 out of time) is stored as _verificarStatusDaNFNoSefaz stores it and returns True; any
	''' other answer is recorded as the rejection reason and returns False.
	''' </summary>
	Friend Function _enviarParaSefaz() As Boolean
		' Same machine names as _verificarStatusDaNFNoSefaz: these get homologation (2).
		Dim TipoAmbiente As BriviLio.ValorNFe.TipoAmbiente = 1
		' Length is tested before Substring(0, 8), so shorter names keep environment 1 instead of
		' throwing.
		If My.Computer.Name = "devpc01.example" OrElse (My.Computer.Name.Length >= 8 AndAlso (My.Computer.Name = "devpc02.example" OrElse My.Computer.Name = "devpc03.example" OrElse My.Computer.Name.Substring(0, 8) = "devbox04" OrElse My.Computer.Name = "devpc05.example" OrElse My.Computer.Name = "staging.example")) Then TipoAmbiente = 2

		Dim Emitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		Dim Fornecedor As PessoaBO = _obterPessoa()
		Dim TipoNFBO As TipoNFBO = _obtertipoNF()
		' Supplier and note type come from this object's caches, so a zero CdFornecedor, CdTipoNF
		' or CdPessoaUsuaria throws before this test.
		If Emitente Is Nothing OrElse Fornecedor Is Nothing OrElse TipoNFBO Is Nothing Then Throw New Exception("Não foi possivel obter o emitente, o fornecedor ou o Tipo Nfe da Nota de Entrada")
		' The certificate must be present before any XML is built or signed.
		If Contexto.CertificadoBO.DsCertificado = Nothing Then Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
		Dim UFEmitente As UFBO = Emitente._obterCidade._obterUF

		' Header mapping: the series is parsed as Int16 from the note type, NoEntrada is the
		' sequential, modFrete comes from NoTipoFrete, and the tax regime is 1 for Simples
		' Nacional and 3 otherwise. The recipient's state registration is omitted when
		' NoTipoPessoa is 1, when it is empty, or when it reads ISENTO. One payment entry of kind
		' SemPagamento with value 0 is always sent.
		Dim NF As New BriviLio.ValorNFe.Model.NFCapa With {
			.NumeroNF = NoNota, .Modelo = TipoNFBO.DsModeloNF, .Serie = Int16.Parse(TipoNFBO.DsSerie), .Sequencial = NoEntrada,
			.Ambiente = TipoAmbiente, .UF = UFEmitente.CdUfIBGE, .cMunFG = Emitente._obterCidade.CdCidadeIBGE,
			.TipoEmissao = BriviLio.ValorNFe.XML.TNFeInfNFeIdeTpEmis.Normal, .TipoOperacao = BriviLio.ValorNFe.XML.TNFeInfNFeIdeTpNF._0__Entrada,
			.finNFe = BriviLio.ValorNFe.XML.TFinNFe._0__Normal, .indPres = BriviLio.ValorNFe.XML.TNFeInfNFeIdeIndPres._0__Não_se_aplica,
			.NaturezaOpercao = ValidarCampo.RemoveAcentos(DsOperacao.Trim), .DataEmissao = DtEmissao, .DataSaidaEntrada = DtEntrega,
			.modFrete = NoTipoFrete, .DsInformacaoAdicional = NmObservacao,
			.EmissorCNPJ = ValidarCampo.RetirarMarcadores(Emitente.CdCgcCpf), .EmissorRazaoSocial = Emitente.NmPessoa.Trim, .EmissorNomeFantasia = Emitente.NmFantasia,
			.EmissorInscricaoEstadual = ValidarCampo.RetirarMarcadores(Emitente.CdIEstRg), .EmissorRegimeTributario = If(Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = Enumerador.NoOpcaoTributacaoReceitaFederal.SimplesNacional, 1, 3),
			.EmissorLogradouro = Emitente.NmLogradouro, .EmissorNumLogradouro = Emitente.NoImovel, .EmissorBairro = Emitente.NmBairro,
			.EmissorCodigoCidade = Emitente._obterCidade.CdCidadeIBGE, .EmissorCidade = Emitente.NmCidade, .EmissorUF = UFEmitente.DsSiglaUF.Trim, .EmissorCEP = ValidarCampo.RetirarMarcadores(Emitente.CdEp),
			.DestCNPJ = ValidarCampo.RetirarMarcadores(Fornecedor.CdCgcCpf), .DestRazaoSocial = Fornecedor.NmPessoa,
			.DestInscricaoEstadual = If(Fornecedor.NoTipoPessoa = 1 OrElse Fornecedor.CdIEstRg = Nothing OrElse Fornecedor.CdIEstRg.Trim = "ISENTO", Nothing, ValidarCampo.RetirarMarcadores(Fornecedor.CdIEstRg)),
			.DestLogradouro = Fornecedor.NmLogradouro, .DestNumLogradouro = Fornecedor.NoImovel, .DestBairro = Fornecedor.NmBairro,
			.DestCodigoMunIBGE = Fornecedor._obterCidade.CdCidadeIBGE, .DestNomCid = Fornecedor.NmCidade, .DestUF = Fornecedor._obterCidade._obterUF.DsSiglaUF.Trim, .DestCEP = ValidarCampo.RetirarMarcadores(Fornecedor.CdEp),
			.NFIten = New List(Of BriviLio.ValorNFe.Model.NFIten),
			.Pagamento = New List(Of BriviLio.ValorNFe.Model.NFPagamento) From {New BriviLio.ValorNFe.Model.NFPagamento With {.tPag = BriviLio.ValorNFe.XML.TNFeInfNFePagTPag.SemPagamento, .vPag = 0}}}

		' Items are read fresh from the database. The first item's CFOP feeds the destination
		' indicator below, so an entry without items fails when the XML is built.
		For Each Item As ItemNotaEntradaBO In _obterItens()
			Dim Produto As ProdutoBO = Item._obterProdutoBO()
			' NoSitTributaria is origin + CST, e.g. "060" is origin 0 and CST 60.
			Dim SitTributaria As String = Item.NoSitTributaria.PadLeft(3, "0"c)
			' cEAN is SEM GTIN when the product is flagged or its barcode has fewer than 8
			' characters. vICMS is base times rate, e.g. 150 at 12 gives 18.00. pRedBC is 100
			' minus base over total, e.g. 150 on 200 gives 25.0000, and 0 when either is zero.
			' pICMSST is ST over ST base, e.g. 18 on 100 gives 18.00. The IPI CST is 49 with IPI
			' and 03 otherwise.
			NF.NFIten.Add(New BriviLio.ValorNFe.Model.NFIten With {
				.OrdemItem = Item.NoItem, .cProd = Item.CdProdutoItem.ToString, .xProd = Item.NmProdutoItem.Trim, .NCM = Item.DsClassificacaoFiscal, .CFOP = Item.CdCfopItem,
				.cEAN = If(Produto.IcSemGTIN OrElse Len(Produto.CdCodBarras) < 8, "SEM GTIN", Produto.CdCodBarras), .CEST = Produto.CdCEST,
				.cProdANP = If(Produto.CdProdutoANP = 0, Nothing, Produto.CdProdutoANP.ToString), .descANP = Produto.NmProdutoANP, .DsModeloNF = NF.Modelo,
				.uCom = Item.CdUnidade, .qCom = Item.QtUnidadeItem, .vUnCom = Item.VlUnitNota, .vProd = Item.VlTotalItem, .indTot = BriviLio.ValorNFe.XML.TNFeInfNFeDetProdIndTot.Item1,
				.vDesc = Item.VlDescontoItem, .vFrete = Item.VlFrete, .vOutro = Item.VlDespesas,
				.ICMSorig = CShort(SitTributaria.Substring(0, 1)), .ICMSCodigo = CShort(SitTributaria.Substring(1)), .ICMSCST = CShort(SitTributaria.Substring(1)),
				.ICMSvBC = Item.VlBaseCalculoIcms, .ICMSpICMS = Item.TxIcms, .ICMSvICMS = Math.Round(Item.VlBaseCalculoIcms * Item.TxIcms / 100, 2),
				.ICMSpRedBC = If(Item.VlTotalItem > 0 AndAlso Item.VlBaseCalculoIcms > 0, Math.Round(100 - Item.VlBaseCalculoIcms / Item.VlTotalItem * 100, 4), 0),
				.ICMSvBCST = Item.VlBaseCalculoIcmsSt, .ICMSvICMSST = Item.VlIcmsSTItem, .ICMSpICMSST = If(Item.VlBaseCalculoIcmsSt <> 0, Math.Round(Item.VlIcmsSTItem / Item.VlBaseCalculoIcmsSt * 100, 2), 0),
				.IPIcEnq = 999, .IPICST = If(Item.VlIpiItem > 0, "49", "03"), .IPIvBC = Item.VlTotalItem, .IPIpIPI = Item.TxIPI, .IPIvIPI = Item.VlIpiItem,
				.PISCST = Item.NoCstPisCofins, .PISvBC = Item.VlBCPis, .PISpPIS = Item.TxAliquotaPIS, .PISvPIS = Item.VlPIS,
				.COFINSCST = Item.NoCstPisCofins, .COFINSvBC = Item.VlBCCofins, .COFINSpCOFINS = Item.TxAliquotaCofins, .COFINSvCOFINS = Item.VlCofins})
		Next

		' idDest is the first CFOP digit of an entry: 1 same state, 2 another state, 3 abroad.
		Dim NFe As New BriviLio.ValorNFe.XML.TNFe(NF, Contexto.CertificadoBO.DsCertificado, CInt(NF.NFIten(0).CFOP.Substring(0, 1)), Contexto.IcNaoGerarGrupoPartilhaICMSUFDestino)
		' The file name is infNFe.Id with its NFe prefix removed, the bare key, which matches the
		' key-prefixed search in _verificarStatusDaNFNoSefaz.
		Dim Arquivo As String = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Xml310\" & NFe.infNFe.Id.Replace("NFe", "") & ".xml"
		NFe.Salvar(Arquivo)
		Dim Envio As New BriviLio.ValorNFe.XML.TEnviNFe With {.indSinc = BriviLio.ValorNFe.XML.TEnviNFeIndSinc.Sincrono, .NFe = {NFe}}
		' The reply item is either a protocol, taken directly below, or a receipt that has to be
		' queried.
		Dim Ret As BriviLio.ValorNFe.XML.TRetEnviNFe = Envio.Enviar(UFEmitente.CdUfIBGE, TipoAmbiente, False, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, NoNota, False)
		Dim Protocolo As BriviLio.ValorNFe.XML.TProtNFe = TryCast(Ret.Item, BriviLio.ValorNFe.XML.TProtNFe)
		' A batch only received (103) carries a receipt; its protocol is asked for after the average time.
		If TypeOf Ret.Item Is BriviLio.ValorNFe.XML.TRetEnviNFeInfRec Then
			Dim Recibo As BriviLio.ValorNFe.XML.TRetEnviNFeInfRec = CType(Ret.Item, BriviLio.ValorNFe.XML.TRetEnviNFeInfRec)
			' Waits tMed + 1 seconds, or 10 seconds when tMed is empty, before asking for the
			' receipt's result; for example tMed 3 waits 4000 ms. Only the first protocol in the
			' batch is used.
			Threading.Thread.Sleep(If(String.IsNullOrEmpty(Recibo.tMed), 10, Convert.ToInt32(Recibo.tMed) + 1) * 1000)
			Dim RetLote As BriviLio.ValorNFe.XML.TRetConsReciNFe = New BriviLio.ValorNFe.XML.TConsReciNFe(Recibo.nRec).Consultar(UFEmitente.CdUfIBGE, TipoAmbiente, False, Contexto.CertificadoBO.DsCertificado, False)
			If RetLote.protNFe IsNot Nothing Then Protocolo = RetLote.protNFe(0)
		End If

		' Both accepted statuses are stored the same way: a hosted save error is only logged, then
		' the local save and the progress update with key and protocol number follow.
		If Protocolo IsNot Nothing AndAlso (Protocolo.infProt.cStat = "100" OrElse Protocolo.infProt.cStat = "150") Then
			Dim MyProc As New BriviLio.ValorNFe.XML.TNfeProc(NFe, Protocolo)
			Try
				MyProc.SalvarBancoHospedadoBriviLio(TipoAmbiente, CdTipoNF)
			Catch ex As Exception
				Comum.LogErrosEmTxt.Escrever(Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroHospedadoXmlNfe", ex.Message, ex, Contexto.IdClienteBD)
			End Try
			MyProc.SalvarNotaSaidaBancoLocal(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
			_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, " ", Protocolo.infProt.chNFe, Protocolo.infProt.nProt, "", Enumerador.StatusNFE.NFeAutorizada)
			' The local XML is deleted only after both saves and the progress update; an exception
			' before this point leaves it for a later status query.
			File.Delete(Arquivo)
			Return True
		End If
		' Failure records reason and status as text, taken from the submission reply when no
		' protocol came back. The status argument is omitted, so it defaults to NaoGerado.
		_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, If(Protocolo Is Nothing, Ret.xMotivo & " - Status " & Ret.cStat, Protocolo.infProt.xMotivo & " - Status " & Protocolo.infProt.cStat))
		Return False
	End Function

	''' <summary>
	''' Generates the DANFE for DsChaveNfe from the database and marks the progress record
	''' DanfeImpresso. The result is True whenever GetDANFe returns without throwing.
	''' </summary>
	Friend Function _imprimirDanfe(CdTipoNF As Integer, IcNotaDeEntrada As Boolean) As Boolean
		Dim bolConsegiuImpNfe As Boolean = False
		Dim MyDanfe As New BriviLio.ValorNFe.PDF.DANFe
		MyDanfe.GetDANFe(BDados.Conexao, DsChaveNfe, IcNotaDeEntrada)
		bolConsegiuImpNfe = True
		_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, " ", "", "", "", Enumerador.StatusNFE.DanfeImpresso)
		Return bolConsegiuImpNfe
	End Function

	''' <summary>
	''' Runs the same steps as _imprimirDanfe, including marking DanfeImpresso.
	''' </summary>
	Friend Function _visualizarDanfe(CdTipoNF As Integer, IcNotaDeEntrada As Boolean) As Boolean
		Dim bolConsegiuImpNfe As Boolean = False
		Dim MyDanfe As New BriviLio.ValorNFe.PDF.DANFe
		MyDanfe.GetDANFe(BDados.Conexao, DsChaveNfe, IcNotaDeEntrada)
		bolConsegiuImpNfe = True
		_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, " ", "", "", "", Enumerador.StatusNFE.DanfeImpresso)
		Return bolConsegiuImpNfe
	End Function

	''' <summary>
	''' Asks the web service to void the single number NoNota, with start and end of the range
	''' equal, for the note type's model and subseries, with DsJustificativa as the reason. Status
	''' 102 marks the note voided with the protocol and returns True. Status 563, or the
	''' duplicate-range reason, also marks it voided but returns False. Anything else records
	''' NaoGerado with the reason.
	''' </summary>
	Friend Function _inutilizarSefaz() As Boolean
		Dim bolConsegiuInut As Boolean
		Dim TipoAmbiente As BriviLio.ValorNFe.TipoAmbiente

#Region "Verificação do Tipo de ambiente para Deixar Selecionado"
		' Same environment choice as the status query, including testing the length before
		' Substring.
		If My.Computer.Name = "devpc01.example" Then
			TipoAmbiente = 2
		ElseIf My.Computer.Name.Length < 8 Then
			'Cliente Web
			TipoAmbiente = 1
		Else
			If My.Computer.Name = "devpc02.example" OrElse My.Computer.Name = "devpc03.example" OrElse My.Computer.Name.Substring(0, 8) = "devbox04" OrElse My.Computer.Name = "devpc05.example" Then
				TipoAmbiente = 2
			ElseIf My.Computer.Name = "staging.example" Then
				TipoAmbiente = 2
			Else
				TipoAmbiente = 1
			End If
		End If
#End Region


		Dim PessoaUsuaria As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If PessoaUsuaria Is Nothing Then
			Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
		End If
		Dim CidadeUsuaria As CidadeBO = PessoaUsuaria._obterCidade
		If CidadeUsuaria Is Nothing Then
			Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
		End If
		Dim UFUsuaria As UFBO = CidadeUsuaria._obterUF
		If UFUsuaria Is Nothing Then
			Throw New Exception("Não possivel obter a UF na Nota de Saida")
		End If
		Dim TipoNFBO As TipoNFBO = _obtertipoNF()
		If TipoNFBO Is Nothing Then
			Throw New Exception("Não foi possivel obter o Tipo Nfe")
		End If
		If Contexto.CertificadoBO.DsCertificado = Nothing Then
			Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
		End If

		'Inutilizar SEFAZ
		Dim TInutNFe As New BriviLio.ValorNFe.XML.TInutNFe(PessoaUsuaria._obterCidade._obterUF.CdUfIBGE, PessoaUsuaria.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), TipoNFBO.DsModeloNF, CInt(TipoNFBO.CdSubSerie), TipoAmbiente, Contexto.CertificadoBO.DsCertificado, Me.NoNota, Me.NoNota, Me.DsJustificativa)
		' The company CNPJ is passed with dots, slashes and hyphens removed. The last argument
		' flags an own-issue NFC-e.
		Dim RetInutNFe As BriviLio.ValorNFe.XML.TRetInutNFe = TInutNFe.Enviar(PessoaUsuaria._obterCidade._obterUF.CdUfIBGE, TipoAmbiente, False, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)
		If RetInutNFe.infInut.cStat = 102 Then
			_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, " ", "", RetInutNFe.infInut.nProt, "", Enumerador.StatusNFE.NotaInutilizada)
			bolConsegiuInut = True
		ElseIf RetInutNFe.infInut.cStat = 563 OrElse RetInutNFe.infInut.xMotivo = "Rejeicao: Ja existe pedido de Inutilizacao com a mesma faixa de inutilizacao" Then
			_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, RetInutNFe.infInut.xMotivo & " - Status " & RetInutNFe.infInut.cStat, "", "", "", Enumerador.StatusNFE.NotaInutilizada)
		Else
			_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, RetInutNFe.infInut.xMotivo & " - Status " & RetInutNFe.infInut.cStat, "", RetInutNFe.infInut.nProt, "", Enumerador.StatusNFE.NaoGerado)
			bolConsegiuInut = False
		End If

		Return bolConsegiuInut
	End Function

	''' <summary>
	''' Sends a cancellation event for the stored authorized note, with DsJustificativa as the
	''' reason. Batch status 128 with event status 135, or event status 573 or the duplicate-event
	''' reason, marks the note NFeCancelada with the event protocol and returns True. Any other
	''' event or batch status records NaoGerado with the reason and returns False.
	''' </summary>
	Friend Function _cancelarSefaz() As Boolean
		Dim bolConsegiuCanc As Boolean
		Dim TipoAmbiente As BriviLio.ValorNFe.TipoAmbiente

#Region "Verificação do Tipo de ambiente para Deixar Selecionado"
		If My.Computer.Name = "devpc01.example" Then
			TipoAmbiente = 2
		ElseIf My.Computer.Name.Length < 8 Then
			'Cliente Web
			TipoAmbiente = 1
		Else
			If My.Computer.Name = "devpc02.example" OrElse My.Computer.Name = "devpc03.example" OrElse My.Computer.Name.Substring(0, 8) = "devbox04" OrElse My.Computer.Name = "devpc05.example" Then
				TipoAmbiente = 2
			ElseIf My.Computer.Name = "staging.example" Then
				TipoAmbiente = 2
			Else
				TipoAmbiente = 1
			End If
		End If
#End Region

		Dim PessoaUsuaria As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa
		If PessoaUsuaria Is Nothing Then
			Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
		End If
		Dim CidadeUsuaria As CidadeBO = PessoaUsuaria._obterCidade
		If CidadeUsuaria Is Nothing Then
			Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
		End If
		Dim UFUsuaria As UFBO = CidadeUsuaria._obterUF
		If UFUsuaria Is Nothing Then
			Throw New Exception("Não possivel obter a UF na Nota de Saida")
		End If
		If Contexto.CertificadoBO.DsCertificado = Nothing Then
			Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
		End If

		Dim MyProc As New BriviLio.ValorNFe.XML.TNfeProc
		' The authorized note is loaded from the local database by CdPessoaUsuaria, CdTipoNF and
		' DsChaveNfe, and the event is built from it.
		MyProc.Ler(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, DsChaveNfe)
		Dim TEnvEvento As BriviLio.ValorNFe.XML.TEnvEvento
		TEnvEvento = New BriviLio.ValorNFe.XML.TEnvEvento(PessoaUsuaria.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), MyProc, Me.DsJustificativa, PessoaUsuaria._obterCidade._obterUF.CdUfIBGE, Contexto.CertificadoBO.DsCertificado, False, "")
		Dim RetEnvEvento As BriviLio.ValorNFe.XML.TRetEnvEvento = TEnvEvento.Enviar(PessoaUsuaria._obterCidade._obterUF.CdUfIBGE, TipoAmbiente, False, Contexto.CertificadoBO.DsCertificado,
																				  Contexto.CertificadoBO.NoVersaoTLS, CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)

		If RetEnvEvento.cStat = 128 Then
			' Only the first event result in the reply is read.
			If RetEnvEvento.retEvento(0).infEvento.cStat = 135 Then
				_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, " ", "", "", RetEnvEvento.retEvento(0).infEvento.nProt, Enumerador.StatusNFE.NFeCancelada)
				bolConsegiuCanc = True
			ElseIf RetEnvEvento.retEvento(0).infEvento.cStat = 573 OrElse RetEnvEvento.retEvento(0).infEvento.xMotivo = "Rejeicao: Duplicidade de Evento" Then
				_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, RetEnvEvento.retEvento(0).infEvento.xMotivo & " - Status " & RetEnvEvento.retEvento(0).infEvento.cStat, "", "", RetEnvEvento.retEvento(0).infEvento.nProt, Enumerador.StatusNFE.NFeCancelada)
				bolConsegiuCanc = True
			Else
				_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, RetEnvEvento.retEvento(0).infEvento.xMotivo & " - Status " & RetEnvEvento.retEvento(0).infEvento.cStat, "", "", "", Enumerador.StatusNFE.NaoGerado)
				bolConsegiuCanc = False
			End If
		Else
			_atualizarAndamentoDaNotaDeEntrada(CdPessoaUsuaria, NoNota, RetEnvEvento.xMotivo & " - Status " & RetEnvEvento.cStat, "", "", "", Enumerador.StatusNFE.NaoGerado)
			bolConsegiuCanc = False
		End If
		Return bolConsegiuCanc
	End Function

	''' <summary>
	''' Mails the DANFE PDF and the XML for DsChaveNfe to the supplier loaded by _obterPessoa. The
	''' contas-pagar address is used alone, or joined with the client address by a semicolon when
	''' both exist. When the contas-pagar address is empty, a form call prompts for an address (an
	''' empty answer cancels) and any other call returns without sending.
	''' </summary>
	Friend Function _enviarEmail(Optional ByVal IcEnviarEmailDoFormulario As Boolean = False) As Boolean

		Dim PessoaUsuaria As PessoaBO = _obterPessoa()
		If PessoaUsuaria Is Nothing Then
			Throw New Exception("Não possivel obter a Pessoa na Nota de Saida")
		End If

		Dim DsEmail As String
		If PessoaUsuaria.NmEMailContasPagar = Nothing Then
			If IcEnviarEmailDoFormulario Then
				DsEmail = InputBox("Não exite email cadastrado  Nota :" & Me.NoNota.ToString & ", informe ou clique em <cancelar> para desistir.", "Enviar Email", "")
				If DsEmail = String.Empty Then
					Exit Function
				End If
			Else
				Exit Function
			End If
		ElseIf PessoaUsuaria.NmEMailContasPagar <> Nothing And PessoaUsuaria.DsEMailCliente <> Nothing Then
			DsEmail = PessoaUsuaria.NmEMailContasPagar & ";" & PessoaUsuaria.DsEMailCliente
		Else
			DsEmail = PessoaUsuaria.NmEMailContasPagar
		End If

		Dim Assunto As String = "Nota Fiscal Eletrônica; " & Contexto.NmFantasiaCliente

		Dim strbuilder As New System.Text.StringBuilder
		strbuilder.AppendLine("Anexo os arquivos XML e DANFE referente a NF: " & Me.NoNota.ToString)
		strbuilder.AppendLine("")
		strbuilder.AppendLine(", Esse é um e-mail automatico")
		Dim DsCaminho As String
		'Download do XML no banco hospedado
		If Not File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & DsChaveNfe & ".xml") Then
			BriviLio.ValorNFe.XML.TNfeProc.BaixarXml(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, DsChaveNfe, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & DsChaveNfe & ".xml")
			If Not File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & DsChaveNfe & "-Nfe.pdf") Then
				Dim MyDanfe As New BriviLio.ValorNFe.PDF.DANFe
				MyDanfe.GetDANFe(BDados.Conexao, DsChaveNfe, False)
			End If
		Else
			Dim MyProc As BriviLio.ValorNFe.XML.TNfeProc = BriviLio.ValorNFe.XML.TNfeProc.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & DsChaveNfe & ".xml")
			Dim MyDanfe As New BriviLio.ValorNFe.PDF.DANFe
			MyDanfe.GetDANFe(MyProc.NFe, MyProc.protNFe, False)
		End If
		'Realizando o Envio do Email
		DsCaminho = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & DsChaveNfe & "-Nfe.pdf;" & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & DsChaveNfe & ".xml"
		' From the form, a send failure is logged and rethrown; from any other caller it is only
		' logged.
		If IcEnviarEmailDoFormulario Then
			Try
				GerarEMail.EMail.EnviarEMailPeloGenerico(Constante.SERVIDORSMTP, Constante.PORTA, Constante.SSL, Constante.USUARIO, Constante.SENHA,
														Constante.EMAILREMETENTE, DsEmail, Assunto, DsCaminho, strbuilder.ToString())
			Catch ex As Exception
				Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
				Throw (ex)
			End Try
		Else
			Try
				GerarEMail.EMail.EnviarEMailPeloGenerico(Constante.SERVIDORSMTP, Constante.PORTA, Constante.SSL, Constante.USUARIO, Constante.SENHA,
														Constante.EMAILREMETENTE, DsEmail, Assunto, DsCaminho, strbuilder.ToString())
			Catch ex As Exception
				Log.LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
			End Try
		End If
	End Function

	''' <summary>
	''' Downloads the stored XML for this note's company, type and key to DsCaminho through the
	''' given connection. It returns True when the download returns without throwing.
	''' </summary>
	Friend Function _baixarXml(ByRef DsConexaoLocal As SqlClient.SqlConnection, DsCaminho As String) As Boolean
		Dim bolBaixouNotaEntrada As Boolean = False
		Try
			BriviLio.ValorNFe.XML.TNfeProc.BaixarXml(DsConexaoLocal, CdPessoaUsuaria, CdTipoNF, DsChaveNfe, DsCaminho)
			bolBaixouNotaEntrada = True
		Catch ex As Exception
			Throw (ex)
		End Try
		Return bolBaixouNotaEntrada
	End Function

	''' <summary>
	''' Writes the NF-e progress fields through the DAL using only the arguments, which shadow this
	''' object's fields of the same names, so callers pass key, protocols and status explicitly. An
	''' omitted status records NaoGerado.
	''' </summary>
	Friend Sub _atualizarAndamentoDaNotaDeEntrada(ByVal CdPessoaUsuaria As Integer, ByVal NoNota As String, ByVal DsMotivoRejeicao As String,
												  Optional DsChaveNfe As String = "", Optional DsProtocoloNfe As String = "",
												  Optional DsProtocoloCancelamento As String = "",
												  Optional ByVal NoStatusNFe As Comum.Enumerador.StatusNFE = Comum.Enumerador.StatusNFE.NaoGerado)
		Dim dal As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
		dal._atualizarAndamentoNotaDeEntrada(BDados, CdPessoaUsuaria, NoNota, DsMotivoRejeicao, DsChaveNfe, DsProtocoloNfe, DsProtocoloCancelamento, NoStatusNFe)
	End Sub

	''' <summary>
	''' Maps the payment enum to numeric payment codes. Both credit card brands give 6 and both
	''' debit brands give 7; code 9 is never produced. An unlisted value throws with the value in
	''' the message.
	''' </summary>
	Private Function _obterTipoPagamentoNFC(ByVal NoTipoPagamentoNFC As Enumerador.NoTipoPagamentoNfC) As BriviLio.ValorNFe.XML.TNFeInfNFePagTPag
		Select Case NoTipoPagamentoNFC
			Case Enumerador.NoTipoPagamentoNfC.Dinheiro
				Return (0)
			Case Enumerador.NoTipoPagamentoNfC.Cheque
				Return (1)
			Case Enumerador.NoTipoPagamentoNfC.TicketVR
				Return (2)
			Case Enumerador.NoTipoPagamentoNfC.TicketAlimentância
				Return (3)
			Case Enumerador.NoTipoPagamentoNfC.TicketOutros
				Return (4)
			Case Enumerador.NoTipoPagamentoNfC.Boleto
				Return (5)
			Case Enumerador.NoTipoPagamentoNfC.CartãoCréditioVISA, Enumerador.NoTipoPagamentoNfC.CartãoCréditioMASTERCARD
				Return (6)
			Case Enumerador.NoTipoPagamentoNfC.CartãoDébitoVISA, Enumerador.NoTipoPagamentoNfC.CartãoDébitoMASTERCARD
				Return (7)
			Case Enumerador.NoTipoPagamentoNfC.CartãoOutros
				Return (8)
			Case Enumerador.NoTipoPagamentoNfC.DepósitoBancário
				Return (10)
			Case Enumerador.NoTipoPagamentoNfC.PagamentoInstantâneoBACEN
				Return (11)
			Case Enumerador.NoTipoPagamentoNfC.CréditoLoja
				Return (12)
			Case Else
				Throw New Exception("O tipo de pagamento :" & NoTipoPagamentoNFC & ", não válido")
		End Select
	End Function

	''' <summary>
	''' Builds the MD-5 text for ArquivosPAF-ECF.txt in the application base folder. It throws when
	''' the file is missing or when _verificaVersaoDoArquvivo reports a version mismatch, so a hash
	''' is only returned for a file that matches the running version.
	''' </summary>
	Private Function _obterInformacaoAdicionarl() As String
		If Not File.Exists(AppDomain.CurrentDomain.BaseDirectory & "ArquivosPAF-ECF.txt") Then
			Throw (New Exception("Não foi encontrado o ArquivosPAF-ECF.txt para gerar o MD5"))
		End If
		If _verificaVersaoDoArquvivo(AppDomain.CurrentDomain.BaseDirectory & "ArquivosPAF-ECF.txt") Then
			Throw (New Exception("A versão do ArquivosPAF-ECF.txt esta diferente do sistema da Nota Fiscal, entre em contato com suporte técnico"))
		End If
		Dim DsMd5 As String = "MD-5: " & MD5.ObterMD5DeArquivo(AppDomain.CurrentDomain.BaseDirectory & "ArquivosPAF-ECF.txt")
		Return (DsMd5)
	End Function

	''' <summary>
	''' Reads lines until the first one starting with N2 and compares its characters 69 to 72 with
	''' characters 7 to 10 of the application version string; True means they differ. Example:
	''' version 1.2.3.4567 gives 4567, so an N2 line holding 4567 there returns False. Without such
	''' a line, ReadLine returns Nothing at end of file and the Substring call throws.
	''' </summary>
	Private Function _verificaVersaoDoArquvivo(DsCaminhoDoArquivo As String) As Boolean
		Dim StrArquivo As New StreamReader(DsCaminhoDoArquivo)
		Dim DsLinha As String = String.Empty
		Dim IcDataDiferente As Boolean = False
		Try
		Do
			DsLinha = StrArquivo.ReadLine
			If DsLinha.Substring(0, 2) = "N2" Then
				Dim VersaoAtualSistema As String = My.Application.Info.Version.ToString
				If DsLinha.Substring(68, 4) <> VersaoAtualSistema.Substring(6, 4) Then
					IcDataDiferente = True
				End If
				StrArquivo.Close()
				Exit Do
			End If
		Loop
		Finally
			StrArquivo.Close()
		End Try
		Return IcDataDiferente
	End Function

	''' <summary>
	''' Loads the ICMS entry register for this company, supplier, note type and entry number with a
	''' fresh object, not the cached helper, and deletes it. _excluir calls it before deleting the
	''' note row.
	''' </summary>
	Friend Sub _excluirRegistroDeEntradaICMS()
		Dim RegistroDeEntradaICMSBO As New RegistroDeEntradaICMSBO(BDados)
		With RegistroDeEntradaICMSBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdPessoa = CdFornecedor
			.CdTipoNF = CdTipoNF
			.NoEntrada = NoEntrada
			._consultarRegistroDeEntradaICMS()
			._excluir()
		End With
	End Sub

#End Region

End Class
