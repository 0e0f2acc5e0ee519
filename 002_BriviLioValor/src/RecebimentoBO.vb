' Holds one receipt for a user company, keyed by CdPessoaUsuaria and NoRecebimento, together with
' the card, cheque, credit-voucher and note data that goes with it. _consultar fills the object
' from the data layer. _salvar chooses _incluir or _alterar, and both run _validar, which compares
' the incoming values with the stored row, the closing date and the flags of the receipt type.
' Inserting can also link an output note and settle a credit voucher, and the delete routines undo
' change-cheque, freight-letter, note and cash-ledger effects. CalculaValorAmortizado splits the
' received amount into principal and interest. Every data call goes through the BancoDeDados
' handed in at construction, and only ObterTipoRecebimento opens and closes the connection itself.
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.Comum.Extensao
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Validador.CMC7
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' The object is a single mutable record. Most setters raise a shared change flag, and a separate
''' cached TipoRecebimentoBO is reused while the type code and context connection stay the same.
''' </summary>
Public Class RecebimentoBO

#Region " Propriedades "
	''' <summary>
	''' Backing fields are read by the properties, written directly by Limpar and copied by
	''' _clonarObjeto. Because VB names are case-insensitive, spellings such as _OrigemRecebimento
	''' or _DsAbertura refer to the same fields declared here.
	''' </summary>
	Private _cdAgenciaRec As Integer
	Private _cdBancoRec As Integer
	Private _cdCaixa As Integer
	Private _cdCgcCpf0 As String
	Private _cdCgcCpf1 As String
	''' <summary>
	''' CMC7 code of a cheque. _validar checks it with Validador.CMC7, clears it for types that do
	''' not ask for it, and uses it for the duplicate-cheque test.
	''' </summary>
	Private _cdCmc7Rec As String
	Private _cdContaAReceber As Integer
	Private _cdContaRec As String
	Private _cdPessoaUsuaria As Integer
	Private _cdSequencialCartaFrete As Integer
	Private _cdTipo0 As Integer
	Private _cdTipo1 As Integer
	Private _cdTipoRecebimento As Integer
	''' <summary>
	''' Entry date, which _validar compares with the last closing date to decide whether the
	''' movement is still open.
	''' </summary>
	Private _dtLancamento As Date
	Private _dtRecebimento As Date
	Private _icAjusteTipoRecebimento As Boolean
	Private _icDepositado As Boolean
	Private _icRecebido As Boolean
	Private _icSincronizado As Boolean
	Private _icSuprimento As Boolean
	Private _nmIdDocumentoRec As String
	Private _noLancamentoCaixaGeral As Integer
	Private _noLanCcBancaria As Integer
	Private _noRecebimento As Integer
	Private _noSangria As Integer
	Private _qtDiasAtraso As Integer
	''' <summary>
	''' Byte code. In _incluir, a value of 20 together with a positive NoNota triggers the link to
	''' an output note.
	''' </summary>
	Private _tpDocDebito As Byte
	Private _tpOperacao As Byte
	''' <summary>
	''' Monthly rate in percent. CalculaValorAmortizado divides it by 30 for a daily rate and by 100
	''' for a fraction.
	''' </summary>
	Private _txMoraRec As Decimal
	Private _vlAmortizacao As Decimal
	Private _vlJurosRec As Decimal
	Private _vlRecebimento As Decimal
	Private _cdFuncionario As Integer
	Private _nmFuncionario As String
	Private _origemRecebimento As String
	Private _nmTipoRecebimento As String
	Private _dsAbertura As String
	Private _noSequencial As String
	Private _dsAutorizacao As String
	Private _cdBandeiraCartao As Integer
	Private _qtParcelas As Integer
	Private _qtPrazoRecebimento As Integer
	Private _noImpressora As Integer
	Private _noCupomFiscal As Integer
	Private _cdCaixaOrigem As Integer
	Private _VlTarifa As Decimal
	Private _noTransacao As Long
	Private _noTipoBandeiraCartao As Integer
	Private _nmBandeiraCartao As String
	''' <summary>
	''' Checksum loaded with the row. In edit mode _validar compares it with the value the data
	''' layer currently holds.
	''' </summary>
	Private _noCheckSum As Integer
	Private _cdHaver As Integer
	Private _dsHaver As String
	Private _noTransacaoTEF As Integer
	Private _cdTipoNF As Integer
	Private _noNota As Integer
	Private _icTransacaoTEF As Boolean
	Private _VlNovoValor As Decimal
	Private _cdGrupoTipoRecebimento As Integer
	''' <summary>
	''' Edit mode. _salvar uses it to choose insert or update, and _validar uses it for the checksum
	''' and closing-date rules.
	''' </summary>
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	''' <summary>
	''' While True, _validar returns at once, so saves made during synchronisation skip every rule.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag. It is raised by most setters, cleared only at the end of _consultar, and
	''' returned by FoiAtualizado.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	''' <summary>
	''' Contexto.IdConexao value captured when _tipoRecebimentoBO was built, so a different
	''' connection id forces a new cached type.
	''' </summary>
	Private _idConexaoCarregada As Integer
	''' <summary>
	''' Cached receipt type filled by _obterTipoRecebimento. It is Friend, so other classes in the
	''' assembly can read or replace it.
	''' </summary>
	Friend _tipoRecebimentoBO As TipoRecebimentoBO

	''' <summary>
	''' Typical setter. It writes the field and raises the change flag only when the new value
	''' differs, so assigning the same value leaves FoiAtualizado untouched.
	''' </summary>
	Public Property CdAgenciaRec As Integer
		Get
			Return _cdAgenciaRec
		End Get
		Set(value As Integer)
			If _cdAgenciaRec <> value Then
				_cdAgenciaRec = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdBancoRec As Integer
		Get
			Return _cdBancoRec
		End Get
		Set(value As Integer)
			If _cdBancoRec <> value Then
				_cdBancoRec = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdCaixa As Integer
		Get
			Return _cdCaixa
		End Get
		Set(value As Integer)
			If _cdCaixa <> value Then
				_cdCaixa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' String setters compare with VB's &lt;&gt;, which treats Nothing and an empty string as
	''' equal. Setting "" on a field that holds Nothing therefore marks no change.
	''' </summary>
	Public Property CdCgcCpf0 As String
		Get
			Return _cdCgcCpf0
		End Get
		Set(value As String)
			If _cdCgcCpf0 <> value Then
				_cdCgcCpf0 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdCgcCpf1 As String
		Get
			Return _cdCgcCpf1
		End Get
		Set(value As String)
			If _cdCgcCpf1 <> value Then
				_cdCgcCpf1 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdCmc7Rec As String
		Get
			Return _cdCmc7Rec
		End Get
		Set(value As String)
			If _cdCmc7Rec <> value Then
				_cdCmc7Rec = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdContaAReceber As Integer
		Get
			Return _cdContaAReceber
		End Get
		Set(value As Integer)
			If _cdContaAReceber <> value Then
				_cdContaAReceber = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdContaRec As String
		Get
			Return _cdContaRec
		End Get
		Set(value As String)
			If _cdContaRec <> value Then
				_cdContaRec = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdPessoaUsuaria As Integer
		Get
			Return _cdPessoaUsuaria
		End Get
		Set(value As Integer)
			If _cdPessoaUsuaria <> value Then
				_cdPessoaUsuaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdSequencialCartaFrete As Integer
		Get
			Return _cdSequencialCartaFrete
		End Get
		Set(value As Integer)
			If _cdSequencialCartaFrete <> value Then
				_cdSequencialCartaFrete = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipo0 As Integer
		Get
			Return _cdTipo0
		End Get
		Set(value As Integer)
			If _cdTipo0 <> value Then
				_cdTipo0 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipo1 As Integer
		Get
			Return _cdTipo1
		End Get
		Set(value As Integer)
			If _cdTipo1 <> value Then
				_cdTipo1 = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoRecebimento As Integer
		Get
			Return _cdTipoRecebimento
		End Get
		Set(value As Integer)
			If _cdTipoRecebimento <> value Then
				_cdTipoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DtLancamento As Date
		Get
			Return _dtLancamento
		End Get
		Set(value As Date)
			If _dtLancamento <> value Then
				_dtLancamento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Receipt date. Date.MinValue equals Nothing for a Date, so a cleared or never-set date counts
	''' as missing in _validar and CalculaValorAmortizado.
	''' </summary>
	Public Property DtRecebimento As Date
		Get
			Return _dtRecebimento
		End Get
		Set(value As Date)
			If _dtRecebimento <> value Then
				_dtRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' When True, _validar skips the type-driven checks (sign, dates, bank fields, CMC7) and the
	''' duplicate-cheque check.
	''' </summary>
	Public Property IcAjusteTipoRecebimento As Boolean
		Get
			Return _icAjusteTipoRecebimento
		End Get
		Set(value As Boolean)
			If _icAjusteTipoRecebimento <> value Then
				_icAjusteTipoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcDepositado As Boolean
		Get
			Return _icDepositado
		End Get
		Set(value As Boolean)
			If _icDepositado <> value Then
				_icDepositado = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcRecebido As Boolean
		Get
			Return _icRecebido
		End Get
		Set(value As Boolean)
			If _icRecebido <> value Then
				_icRecebido = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Stored sync marker. It is distinct from IcSincronizando, which only controls whether
	''' validation runs.
	''' </summary>
	Public Property IcSincronizado As Boolean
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

	Public Property IcSuprimento As Boolean
		Get
			Return _icSuprimento
		End Get
		Set(value As Boolean)
			If _icSuprimento <> value Then
				_icSuprimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmIdDocumentoRec As String
		Get
			Return _nmIdDocumentoRec
		End Get
		Set(value As String)
			If _nmIdDocumentoRec <> value Then
				_nmIdDocumentoRec = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoLancamentoCaixaGeral As Integer
		Get
			Return _noLancamentoCaixaGeral
		End Get
		Set(value As Integer)
			If _noLancamentoCaixaGeral <> value Then
				_noLancamentoCaixaGeral = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoLanCcBancaria As Integer
		Get
			Return _noLanCcBancaria
		End Get
		Set(value As Integer)
			If _noLanCcBancaria <> value Then
				_noLanCcBancaria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoRecebimento As Integer
		Get
			Return _noRecebimento
		End Get
		Set(value As Integer)
			If _noRecebimento <> value Then
				_noRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSangria As Integer
		Get
			Return _noSangria
		End Get
		Set(value As Integer)
			If _noSangria <> value Then
				_noSangria = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Signed day count written by CalculaValorAmortizado as DtVencPro minus DtRecebimento.
	''' </summary>
	Public Property QtDiasAtraso As Integer
		Get
			Return _qtDiasAtraso
		End Get
		Set(value As Integer)
			If _qtDiasAtraso <> value Then
				_qtDiasAtraso = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpDocDebito As Byte
		Get
			Return _tpDocDebito
		End Get
		Set(value As Byte)
			If _tpDocDebito <> value Then
				_tpDocDebito = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TpOperacao As Byte
		Get
			Return _tpOperacao
		End Get
		Set(value As Byte)
			If _tpOperacao <> value Then
				_tpOperacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property TxMoraRec As Decimal
		Get
			Return _txMoraRec
		End Get
		Set(value As Decimal)
			If _txMoraRec <> value Then
				_txMoraRec = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlAmortizacao As Decimal
		Get
			Return _vlAmortizacao
		End Get
		Set(value As Decimal)
			If _vlAmortizacao <> value Then
				_vlAmortizacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlJurosRec As Decimal
		Get
			Return _vlJurosRec
		End Get
		Set(value As Decimal)
			If _vlJurosRec <> value Then
				_vlJurosRec = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Amount received. _validar rejects zero and checks its sign against the type flags, and
	''' CalculaValorAmortizado splits it into principal and interest.
	''' </summary>
	Public Property VlRecebimento As Decimal
		Get
			Return _vlRecebimento
		End Get
		Set(value As Decimal)
			If _vlRecebimento <> value Then
				_vlRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdFuncionario As Integer
		Get
			Return _cdFuncionario
		End Get
		Set(value As Integer)
			If _cdFuncionario <> value Then
				_cdFuncionario = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmFuncionario As String
		Get
			Return _nmFuncionario
		End Get
		Set(value As String)
			If _nmFuncionario <> value Then
				_nmFuncionario = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property OrigemRecebimento As String
		Get
			Return _origemRecebimento
		End Get
		Set(value As String)
			' Writes _origemRecebimento under another casing, so this is the same field the getter
			' returns.
			If _OrigemRecebimento <> value Then
				_OrigemRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NmTipoRecebimento As String
		Get
			Return _nmTipoRecebimento
		End Get
		Set(value As String)
			If _nmTipoRecebimento <> value Then
				_nmTipoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsAbertura As String
		Get
			Return _DsAbertura
		End Get
		Set(value As String)
			If _DsAbertura <> value Then
				_DsAbertura = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoSequencial As String
		Get
			Return _NoSequencial
		End Get
		Set(value As String)
			If _NoSequencial <> value Then
				_NoSequencial = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsAutorizacao As String
		Get
			Return _dsAutorizacao
		End Get
		Set(value As String)
			If _dsAutorizacao <> value Then
				_dsAutorizacao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdBandeiraCartao As Integer
		Get
			Return _cdBandeiraCartao
		End Get
		Set(value As Integer)
			If _cdBandeiraCartao <> value Then
				_cdBandeiraCartao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtParcelas As Integer
		Get
			Return _QtParcelas
		End Get
		Set(value As Integer)
			If _qtParcelas <> value Then
				_qtParcelas = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property QtPrazoRecebimento As Integer
		Get
			Return _QtPrazoRecebimento
		End Get
		Set(value As Integer)
			If _qtPrazoRecebimento <> value Then
				_qtPrazoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoImpressora As Integer
		Get
			Return _noImpressora
		End Get
		Set(value As Integer)
			If _noImpressora <> value Then
				_noImpressora = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoCupomFiscal As Integer
		Get
			Return _noCupomFiscal
		End Get
		Set(value As Integer)
			If _noCupomFiscal <> value Then
				_noCupomFiscal = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike most setters, this one marks the object as changed even when the value is the
	''' same.
	''' </summary>
	Public Property CdCaixaOrigem As Integer
		Get
			' Returns the stored code. _consultar assigns it through the setter below, but that
			' flag is then cleared at the end of loading.
			Return _cdCaixaOrigem
		End Get

		Set(value As Integer)
			_cdCaixaOrigem = value
			_icFoiAtualizado = True
		End Set
	End Property

	''' <summary>
	''' VlTarifa, NoTransacao, NoTipoBandeiraCartao and NoCheckSum do not mark the object as
	''' changed when set.
	''' </summary>
	Public Property VlTarifa As Decimal
		Get
			' Returns the stored fee. The value still takes part in _objetoEIgual, so a change
			' here still leads _alterar to write.
			Return _VlTarifa
		End Get
		Set(value As Decimal)
			_VlTarifa = value
		End Set
	End Property

	Public Property NoTransacao As Long
		Get
			Return _noTransacao
		End Get
		Set(value As Long)
			_noTransacao = value
		End Set
	End Property

	Public Property NoTipoBandeiraCartao As Integer
		Get
			Return _noTipoBandeiraCartao
		End Get
		Set(value As Integer)
			_noTipoBandeiraCartao = value
		End Set
	End Property

	Public Property NmBandeiraCartao As String
		Get
			Return _nmBandeiraCartao
		End Get
		Set(value As String)
			If _nmBandeiraCartao <> value Then
				_nmBandeiraCartao = value
				_icFoiAtualizado = True
			End If

		End Set
	End Property

	Public Property NoCheckSum As Integer
		Get
			Return _noCheckSum
		End Get
		Set(value As Integer)
			_noCheckSum = value
		End Set
	End Property

	''' <summary>
	''' Credit voucher number. When nonzero, _baixarHaver uses it instead of parsing
	''' NmIdDocumentoRec.
	''' </summary>
	Public Property CdHaver As Integer
		Get
			Return _cdHaver
		End Get
		Set(value As Integer)
			If _cdHaver <> value Then
				_cdHaver = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property DsHaver As String
		Get
			Return _dsHaver
		End Get
		Set(value As String)
			If _dsHaver <> value Then
				_dsHaver = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoTransacaoTEF As Integer
		Get
			Return _noTransacaoTEF
		End Get
		Set(value As Integer)
			If _noTransacaoTEF <> value Then
				_noTransacaoTEF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdTipoNF As Integer
		Get
			Return _cdTipoNF
		End Get
		Set(value As Integer)
			If _cdTipoNF <> value Then
				_cdTipoNF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Output note number. It drives the note link on insert, the note unlink on delete, and the
	''' text written to the change-cheque history.
	''' </summary>
	Public Property NoNota As Integer
		Get
			Return _noNota
		End Get
		Set(value As Integer)
			If _noNota <> value Then
				_noNota = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property IcTransacaoTEF As Boolean
		Get
			Return _icTransacaoTEF
		End Get
		Set(value As Boolean)
			If _icTransacaoTEF <> value Then
				_icTransacaoTEF = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property VlNovoValor As Decimal
		Get
			Return _VlNovoValor
		End Get
		Set(value As Decimal)
			If _vlNovoValor <> value Then
				_vlNovoValor = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property CdGrupoTipoRecebimento As Integer
		Get
			Return _cdGrupoTipoRecebimento
		End Get
		Set(value As Integer)
			If _cdGrupoTipoRecebimento <> value Then
				_cdGrupoTipoRecebimento = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	Public Property NoEdicaoObjeto As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(value As Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property

	Public Property IcSincronizando As Boolean
		Get
			' Returns the synchronisation flag, which _validar checks first.
			Return _icSincronizando
		End Get
		Set(value As Boolean)
			_icSincronizando = value
		End Set
	End Property

	Public ReadOnly Property BDados As BancoDeDados
		Get
			' Returns the database handle shared with every helper object this class creates.
			Return _BDados
		End Get
	End Property
#End Region

#Region " Construtor "
	''' <summary>
	''' Instances are only created inside this assembly and share the caller's BancoDeDados.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		' Keeps the caller's BancoDeDados object itself. Helper BOs built here receive the same
		' instance, so they share its connection and any transaction on it.
		_BDados = BDados
	End Sub

#End Region

#Region "Rotinas Principais"
	''' <summary>
	''' Connection, edit mode, change flag, CdFuncionario, NmPessoa, DtVencPro,
	''' FlLiberarXdiasJuros and the cached type are left as they are. Fields are written
	''' directly, so nothing is marked as changed.
	''' </summary>
	Public Sub Limpar()
		' Resets the data fields to 0, False, Date.MinValue or an empty string. Afterwards the key
		' is zero, so _consultar would throw until a key is set again.
		_cdAgenciaRec = 0
		_cdBancoRec = 0
		_cdCaixa = 0
		_cdCgcCpf0 = String.Empty
		_cdCgcCpf1 = String.Empty
		_cdCmc7Rec = String.Empty
		_cdContaAReceber = 0
		_cdContaRec = String.Empty
		_cdPessoaUsuaria = 0
		_cdSequencialCartaFrete = 0
		_cdTipo0 = 0
		_cdTipo1 = 0
		_cdTipoRecebimento = 0
		' Date.MinValue is what Nothing means for a Date, so the date checks elsewhere see these
		' as unset.
		_dtLancamento = Date.MinValue
		_dtRecebimento = Date.MinValue
		_icAjusteTipoRecebimento = False
		_icDepositado = False
		_icRecebido = False
		_icSincronizado = False
		_icSuprimento = False
		_nmIdDocumentoRec = String.Empty
		_noLancamentoCaixaGeral = 0
		_noLanCcBancaria = 0
		_noRecebimento = 0
		_noSangria = 0
		_qtDiasAtraso = 0
		_tpDocDebito = 0
		_tpOperacao = 0
		_txMoraRec = 0
		_vlAmortizacao = 0
		_vlJurosRec = 0
		_vlRecebimento = 0
		_nmFuncionario = String.Empty
		_OrigemRecebimento = String.Empty
		_nmTipoRecebimento = String.Empty
		_DsAbertura = String.Empty
		_NoSequencial = String.Empty
		_cdBandeiraCartao = 0
		_qtParcelas = 0
		_qtPrazoRecebimento = 0
		_noImpressora = 0
		_noCupomFiscal = 0
		_dsAutorizacao = String.Empty
		_cdCaixaOrigem = 0
		_VlTarifa = 0
		_noTransacao = 0
		_noTipoBandeiraCartao = 0
		_nmBandeiraCartao = String.Empty
		_cdHaver = 0
		_dsHaver = String.Empty
		_noTransacaoTEF = 0
		_icTransacaoTEF = False
		_cdTipoNF = 0
		_noNota = 0
		_VlNovoValor = 0
		_cdGrupoTipoRecebimento = 0
		_noCheckSum = 0
	End Sub

	''' <summary>
	''' Reports whether any flagging setter changed a value since the last successful _consultar.
	''' Limpar does not reset it.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function

	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		' Only the handle used by later calls is replaced. Objects already built with the old
		' handle, including the cached type, keep it.
		_BDados = BDados
	End Sub

	''' <summary>
	''' Loads the row for CdPessoaUsuaria and NoRecebimento into this object through the setters,
	''' then clears the change flag. It is used directly and also on throwaway copies made to
	''' compare against the stored row.
	''' </summary>
	Friend Sub _consultar()

		' For Integer properties, Nothing compares as 0, so a zero key is treated as missing.
		If Me.CdPessoaUsuaria = Nothing Then
			Throw New Exception("Erro na consulta da Recebimento, não foi informado o código CdPessoaUsuaria para pesquisa")
		ElseIf Me.NoRecebimento = Nothing Then
			Throw New Exception("Erro na consulta da Recebimento, não foi informado o código NoRecebimento para pesquisa")
		End If

		' A data-layer object is made by the factory for each call and is not kept on the
		' instance.
		Dim dalRecebimento As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
		' Starts as Nothing so the Finally block can tell whether the reader was ever opened.
		Dim dr As DbDataReader = Nothing
		Try
			' Only the user and receipt number filter the query; the other arguments are
			' neutral values.
			dr = dalRecebimento._consultar(BDados, 0, "", 0, Me.CdPessoaUsuaria, 0, 0, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, 0, 0, Me.NoRecebimento, "", 0, "", 0, False, -1, -1, "")
			' Only the first row is used. If there is none, no field is touched and the earlier
			' values remain.
			If dr.Read = True Then

				' NULL columns become Nothing for value types, meaning 0, False or Date.MinValue,
				' and String.Empty for text columns.
				If dr("Cd_AgenciaRec") IsNot DBNull.Value Then
					Me.CdAgenciaRec = CType(dr("Cd_AgenciaRec"), Integer)
				Else
					Me.CdAgenciaRec = Nothing
				End If

				If dr("Cd_BancoRec") IsNot DBNull.Value Then
					Me.CdBancoRec = CType(dr("Cd_BancoRec"), Integer)
				Else
					Me.CdBancoRec = Nothing
				End If

				If dr("Cd_Caixa") IsNot DBNull.Value Then
					Me.CdCaixa = CType(dr("Cd_Caixa"), Integer)
				Else
					Me.CdCaixa = Nothing
				End If

				If dr("Cd_CgcCpf0") IsNot DBNull.Value Then
					Me.CdCgcCpf0 = CType(dr("Cd_CgcCpf0"), String)
				Else
					Me.CdCgcCpf0 = String.Empty
				End If

				If dr("Cd_CgcCpf1") IsNot DBNull.Value Then
					Me.CdCgcCpf1 = CType(dr("Cd_CgcCpf1"), String)
				Else
					Me.CdCgcCpf1 = String.Empty
				End If

				If dr("Cd_Cmc7Rec") IsNot DBNull.Value Then
					Me.CdCmc7Rec = CType(dr("Cd_Cmc7Rec"), String)
				Else
					Me.CdCmc7Rec = String.Empty
				End If

				If dr("Cd_ContaAReceber") IsNot DBNull.Value Then
					Me.CdContaAReceber = CType(dr("Cd_ContaAReceber"), Integer)
				Else
					Me.CdContaAReceber = Nothing
				End If

				If dr("Cd_ContaRec") IsNot DBNull.Value Then
					Me.CdContaRec = CType(dr("Cd_ContaRec"), String)
				Else
					Me.CdContaRec = String.Empty
				End If

				' The key fields are also overwritten from the row, so after loading they hold
				' what the data layer returned.
				If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
					Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
				Else
					Me.CdPessoaUsuaria = Nothing
				End If

				If dr("Cd_SequencialCartaFrete") IsNot DBNull.Value Then
					Me.CdSequencialCartaFrete = CType(dr("Cd_SequencialCartaFrete"), Integer)
				Else
					Me.CdSequencialCartaFrete = Nothing
				End If

				If dr("Cd_Tipo0") IsNot DBNull.Value Then
					Me.CdTipo0 = CType(dr("Cd_Tipo0"), Integer)
				Else
					Me.CdTipo0 = Nothing
				End If

				If dr("Cd_Tipo1") IsNot DBNull.Value Then
					Me.CdTipo1 = CType(dr("Cd_Tipo1"), Integer)
				Else
					Me.CdTipo1 = Nothing
				End If

				If dr("Cd_TipoRecebimento") IsNot DBNull.Value Then
					Me.CdTipoRecebimento = CType(dr("Cd_TipoRecebimento"), Integer)
				Else
					Me.CdTipoRecebimento = Nothing
				End If

				If dr("Dt_Lancamento") IsNot DBNull.Value Then
					Me.DtLancamento = CType(dr("Dt_Lancamento"), Date)
				Else
					Me.DtLancamento = Nothing
				End If

				If dr("Dt_Recebimento") IsNot DBNull.Value Then
					Me.DtRecebimento = CType(dr("Dt_Recebimento"), Date)
				Else
					Me.DtRecebimento = Nothing
				End If

				If dr("Ic_AjusteTipoRecebimento") IsNot DBNull.Value Then
					Me.IcAjusteTipoRecebimento = CType(dr("Ic_AjusteTipoRecebimento"), Boolean)
				Else
					Me.IcAjusteTipoRecebimento = Nothing
				End If

				If dr("Ic_Depositado") IsNot DBNull.Value Then
					Me.IcDepositado = CType(dr("Ic_Depositado"), Boolean)
				Else
					Me.IcDepositado = Nothing
				End If

				If dr("Ic_Recebido") IsNot DBNull.Value Then
					Me.IcRecebido = CType(dr("Ic_Recebido"), Boolean)
				Else
					Me.IcRecebido = Nothing
				End If

				If dr("Ic_Sincronizado") IsNot DBNull.Value Then
					Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
				Else
					Me.IcSincronizado = Nothing
				End If

				If dr("Ic_Suprimento") IsNot DBNull.Value Then
					Me.IcSuprimento = CType(dr("Ic_Suprimento"), Boolean)
				Else
					Me.IcSuprimento = Nothing
				End If

				If dr("Nm_IdDocumentoRec") IsNot DBNull.Value Then
					Me.NmIdDocumentoRec = CType(dr("Nm_IdDocumentoRec"), String)
				Else
					Me.NmIdDocumentoRec = String.Empty
				End If

				If dr("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
					Me.NoLancamentoCaixaGeral = CType(dr("No_LancamentoCaixaGeral"), Integer)
				Else
					Me.NoLancamentoCaixaGeral = Nothing
				End If

				If dr("No_LanCcBancaria") IsNot DBNull.Value Then
					Me.NoLanCcBancaria = CType(dr("No_LanCcBancaria"), Integer)
				Else
					Me.NoLanCcBancaria = Nothing
				End If

				If dr("No_Recebimento") IsNot DBNull.Value Then
					Me.NoRecebimento = CType(dr("No_Recebimento"), Integer)
				Else
					Me.NoRecebimento = Nothing
				End If

				If dr("No_Sangria") IsNot DBNull.Value Then
					Me.NoSangria = CType(dr("No_Sangria"), Integer)
				Else
					Me.NoSangria = Nothing
				End If

				If dr("Qt_DiasAtraso") IsNot DBNull.Value Then
					Me.QtDiasAtraso = CType(dr("Qt_DiasAtraso"), Integer)
				Else
					Me.QtDiasAtraso = Nothing
				End If

				If dr("Tp_DocDebito") IsNot DBNull.Value Then
					Me.TpDocDebito = CType(dr("Tp_DocDebito"), Byte)
				Else
					Me.TpDocDebito = Nothing
				End If

				If dr("Tp_Operacao") IsNot DBNull.Value Then
					Me.TpOperacao = CType(dr("Tp_Operacao"), Byte)
				Else
					Me.TpOperacao = Nothing
				End If

				If dr("Tx_MoraRec") IsNot DBNull.Value Then
					Me.TxMoraRec = CType(dr("Tx_MoraRec"), Decimal)
				Else
					Me.TxMoraRec = Nothing
				End If

				If dr("Vl_Amortizacao") IsNot DBNull.Value Then
					Me.VlAmortizacao = CType(dr("Vl_Amortizacao"), Decimal)
				Else
					Me.VlAmortizacao = Nothing
				End If

				If dr("Vl_JurosRec") IsNot DBNull.Value Then
					Me.VlJurosRec = CType(dr("Vl_JurosRec"), Decimal)
				Else
					Me.VlJurosRec = Nothing
				End If

				If dr("Vl_Recebimento") IsNot DBNull.Value Then
					Me.VlRecebimento = CType(dr("Vl_Recebimento"), Decimal)
				Else
					Me.VlRecebimento = Nothing
				End If

				If dr("Cd_Funcionario") IsNot DBNull.Value Then
					Me.CdFuncionario = CType(dr("Cd_Funcionario"), Integer)
				Else
					Me.CdFuncionario = Nothing
				End If

				If dr("Nm_Funcionario") IsNot DBNull.Value Then
					Me.NmFuncionario = CType(dr("Nm_Funcionario"), String)
				Else
					Me.NmFuncionario = String.Empty
				End If

				If dr("OrigemRecebimento") IsNot DBNull.Value Then
					Me.OrigemRecebimento = CType(dr("OrigemRecebimento"), String)
				Else
					Me.OrigemRecebimento = String.Empty
				End If

				If dr("Nm_TipoRecebimento") IsNot DBNull.Value Then
					Me.NmTipoRecebimento = CType(dr("Nm_TipoRecebimento"), String)
				Else
					Me.NmTipoRecebimento = String.Empty
				End If

				If dr("Ds_Abertura") IsNot DBNull.Value Then
					Me.DsAbertura = CType(dr("Ds_Abertura"), String)
				Else
					Me.DsAbertura = String.Empty
				End If

				If dr("No_Sequencial") IsNot DBNull.Value Then
					Me.NoSequencial = CType(dr("No_Sequencial"), String)
				Else
					Me.NoSequencial = String.Empty
				End If

				If dr("Ds_Autorizacao") IsNot DBNull.Value Then
					Me.DsAutorizacao = CType(dr("Ds_Autorizacao"), String)
				Else
					Me.DsAutorizacao = String.Empty
				End If

				If dr("Cd_BandeiraCartao") IsNot DBNull.Value Then
					Me.CdBandeiraCartao = CType(dr("Cd_BandeiraCartao"), Integer)
				Else
					Me.CdBandeiraCartao = Nothing
				End If

				If dr("Qt_Parcelas") IsNot DBNull.Value Then
					Me.QtParcelas = CType(dr("Qt_Parcelas"), Integer)
				Else
					Me.QtParcelas = Nothing
				End If

				If dr("Qt_PrazoRecebimento") IsNot DBNull.Value Then
					Me.QtPrazoRecebimento = CType(dr("Qt_PrazoRecebimento"), Integer)
				Else
					Me.QtPrazoRecebimento = Nothing
				End If

				' This setter always flags a change, which has no lasting effect here because the
				' flag is cleared after the row is read.
				If dr("Cd_CaixaOrigem") IsNot DBNull.Value Then
					Me.CdCaixaOrigem = CType(dr("Cd_CaixaOrigem"), Integer)
				Else
					Me.CdCaixaOrigem = Nothing
				End If

				' VlTarifa, NoTransacao, NoTipoBandeiraCartao and NoCheckSum are assigned without
				' flagging. They still feed _objetoEIgual or the checksum rule.
				If dr("Vl_Tarifa") IsNot DBNull.Value Then
					Me.VlTarifa = CType(dr("Vl_Tarifa"), Decimal)
				Else
					Me.VlTarifa = Nothing
				End If

				If dr("No_Transacao") IsNot DBNull.Value Then
					Me.NoTransacao = CType(dr("No_Transacao"), Long)
				Else
					Me.NoTransacao = Nothing
				End If

				If dr("No_TipoBandeiraCartao") IsNot DBNull.Value Then
					Me.NoTipoBandeiraCartao = CType(dr("No_TipoBandeiraCartao"), Integer)
				Else
					Me.NoTipoBandeiraCartao = Nothing
				End If

				If dr("Ic_TransacaoTEF") IsNot DBNull.Value Then
					Me.IcTransacaoTEF = CType(dr("Ic_TransacaoTEF"), Boolean)
				Else
					Me.IcTransacaoTEF = Nothing
				End If

				If dr("Cd_TipoNF") IsNot DBNull.Value Then
					Me.CdTipoNF = CType(dr("Cd_TipoNF"), Integer)
				Else
					Me.CdTipoNF = Nothing
				End If

				If dr("No_Nota") IsNot DBNull.Value Then
					Me.NoNota = CType(dr("No_Nota"), Integer)
				Else
					Me.NoNota = Nothing
				End If

				' Unlike the surrounding branches, this one and the next assign a literal 0, which
				' for an Integer is the same as Nothing.
				If dr("Cd_GrupoTipoRecebimento") IsNot DBNull.Value Then
					Me.CdGrupoTipoRecebimento = CType(dr("Cd_GrupoTipoRecebimento"), Integer)
				Else
					Me.CdGrupoTipoRecebimento = 0
				End If

				If dr("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
				Else
					Me.NoCheckSum = 0
				End If

			End If

			' The change flag is cleared even when no row was read. In that case the object
			' keeps whatever values it held before.
			_icFoiAtualizado = False

		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed in Finally so it is released both after a successful read and
			' after any exception.
			If dr IsNot Nothing Then dr.Close()
		End Try

	End Sub

	''' <summary>
	''' Returns the receipt number written. Validation and the type lookup may throw from inside
	''' either branch.
	''' </summary>
	Friend Function _salvar() As Integer

		Try
			' When the mode is neither including nor editing, the database decides between
			' update and insert by whether the key exists.
			If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
				' Insert path. A zero NoRecebimento gets a number from the data layer before
				' validation runs.
				Return _incluir()
			ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then
				' Update path. The write is skipped when the stored row already matches on the
				' compared fields.
				Return _alterar()
			Else

				' The existence test uses the current key, so a zero NoRecebimento is checked as
				' is before _incluir assigns one.
				Dim dal As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
				If dal._existe(BDados, CdPessoaUsuaria, NoRecebimento) Then
					Return _alterar()
				Else
					Return _incluir()
				End If

			End If

		Catch ex As Exception
			Throw ex
		End Try

	End Function

	''' <summary>
	''' Inserts the row and then applies the effects that need it to exist. It returns the receipt
	''' number, which may be newly assigned.
	''' </summary>
	Friend Function _incluir() As Integer

		Try

			' This data-layer instance is used both to reserve the number and to run the insert.
			Dim dalRecebimento As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

			' The number must be assigned before _validar, which rejects a zero NoRecebimento.
			If Me.NoRecebimento = 0 Then _
				NoRecebimento = _consultarIdentificadorRecebimento(dalRecebimento)

			' Validation can rewrite fields such as CdCmc7Rec, CdBancoRec or NmIdDocumentoRec, and
			' the insert stores those rewritten values.
			_validar()

			' The data layer receives the whole object, so every property value at this point goes
			' into the new row.
			dalRecebimento._incluir(BDados, Me)

			' The note link and the credit-voucher settlement run after the insert, so they
			' refer to a receipt number that already exists.
			If TpDocDebito = 20 AndAlso NoNota > 0 Then _
				_incluirOuAlterarRecebimentoNotaSaida()


			' _obterTipoRecebimento throws when CdTipoRecebimento is zero. The voucher is settled
			' only for received-credit types that carry a document number or a CdHaver.
			If _obterTipoRecebimento(False).IcEHaverRecebido AndAlso (NmIdDocumentoRec <> String.Empty OrElse CdHaver <> 0) Then
				_baixarHaver()
			End If

		Catch ex As Exception
			Throw ex
		End Try

		' Returns the number the row was inserted with, either the caller's or the one reserved
		' above.
		Return Me.NoRecebimento

	End Function

	''' <summary>
	''' Updates an existing receipt after validation. It returns NoRecebimento whether or not
	''' anything was written.
	''' </summary>
	Friend Function _alterar() As Integer

		Try

			' Validation runs before the change check because it may rewrite fields and
			' register a change-cheque return. Those side effects happen even when no write
			' follows.
			_validar()

			' This instance is used only for the write below, which is skipped when nothing
			' changed.
			Dim dal As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

			' _registroFoiAlterado reloads the stored row and compares it with this object. No
			' difference means no write.
			If _registroFoiAlterado() = False Then
				Return NoRecebimento
			End If

			' The whole object is passed, so fields outside the compared set are also written
			' whenever a compared field differs.
			dal._alterar(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try

		Return NoRecebimento

	End Function

	''' <summary>
	''' Deletes this receipt by key without calling _validar.
	''' </summary>
	Friend Sub _excluir()

		Try

			' One data-layer instance serves both the unlink and the delete calls.
			Dim dal As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

			' Links from change cheques and output notes are removed before the receipt row,
			' and the cash ledger entry after it.
			dal._desvincularRecebimentoDoChequeTrocoExcluirRecebimentoNotaSaida(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento)
			' Deletes the receipt row by the same key used to unlink it above.
			dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoRecebimento)

			' The ledger deletion can throw on a reconciled entry. By then both data-layer calls
			' above have already been issued.
			If NoLancamentoCaixaGeral > 0 Then
				_excluirLancamentoCaixaGeral()
			End If

		Catch ex As Exception
			Throw ex
		End Try

	End Sub


#End Region

#Region "Clonagem, Igualdade e Verificação de modificação do objeto"

	''' <summary>
	''' This clones the keys and reloads from the database, so the comparison is against the
	''' stored row. The copied values are overwritten by _consultar.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean

		' The clone shares BDados and carries this object's key into _consultar.
		Dim arquivoOriginal As RecebimentoBO = Me._clonarObjeto()
		arquivoOriginal._consultar()

		' True means at least one compared field differs from the stored row, or no row was found
		' to overwrite the clone's copied values.
		Return Me._objetoEIgual(arquivoOriginal) = False

	End Function

	''' <summary>
	''' Builds a new object on the same BDados and copies exactly the fields that _objetoEIgual
	''' compares. Other fields stay at their defaults.
	''' </summary>
	Friend Function _clonarObjeto() As RecebimentoBO
		' The constructor shares this object's database handle rather than opening a new one.
		Dim result As RecebimentoBO = New RecebimentoBO(BDados)

		With result
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.NoRecebimento = Me.NoRecebimento
			.TpDocDebito = Me.TpDocDebito
			.CdTipoRecebimento = Me.CdTipoRecebimento
			.CdCmc7Rec = Me.CdCmc7Rec
			.CdBancoRec = Me.CdBancoRec
			.CdAgenciaRec = Me.CdAgenciaRec
			.CdContaRec = Me.CdContaRec
			.NmIdDocumentoRec = Me.NmIdDocumentoRec
			.TpOperacao = Me.TpOperacao
			.CdTipo0 = Me.CdTipo0
			.CdTipo1 = Me.CdTipo1
			.CdCgcCpf0 = Me.CdCgcCpf0
			.CdCgcCpf1 = Me.CdCgcCpf1
			.DtRecebimento = Me.DtRecebimento
			.VlRecebimento = Me.VlRecebimento
			.QtDiasAtraso = Me.QtDiasAtraso
			.VlAmortizacao = Me.VlAmortizacao
			.VlJurosRec = Me.VlJurosRec
			.TxMoraRec = Me.TxMoraRec
			.DtLancamento = Me.DtLancamento
			.CdCaixa = Me.CdCaixa
			.NoSangria = Me.NoSangria
			.IcSuprimento = Me.IcSuprimento
			.IcAjusteTipoRecebimento = Me.IcAjusteTipoRecebimento
			.CdSequencialCartaFrete = Me.CdSequencialCartaFrete
			.IcRecebido = Me.IcRecebido
			.IcDepositado = Me.IcDepositado
			.NoLanCcBancaria = Me.NoLanCcBancaria
			.IcSincronizado = Me.IcSincronizado
			.NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
			.CdContaAReceber = Me.CdContaAReceber
			.DsAutorizacao = Me.DsAutorizacao
			.CdCaixaOrigem = Me.CdCaixaOrigem
			.VlTarifa = Me.VlTarifa
			.NoTransacao = Me.NoTransacao
			.IcTransacaoTEF = Me.IcTransacaoTEF
		End With

		' The copy goes through the setters, so its change flag is set. That has no effect on the
		' comparison.
		Return result

	End Function

	''' <summary>
	''' Only the fields listed here count as a change. Editing only NoNota, CdTipoNF,
	''' CdFuncionario, CdGrupoTipoRecebimento or NoCheckSum makes _alterar skip the write.
	''' </summary>
	Friend Function _objetoEIgual(RecebimentoBO As RecebimentoBO) As Boolean

		' The parameter has the same name as its type. Inside the With block, the leading dot
		' refers to the argument being compared.
		With RecebimentoBO

			' Checks stop at the first difference. Strings use VB's <>, so Nothing and "" count as
			' equal.
			If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
				Return False
			ElseIf .NoRecebimento <> Me.NoRecebimento Then
				Return False
			ElseIf .TpDocDebito <> Me.TpDocDebito Then
				Return False
			ElseIf .CdTipoRecebimento <> Me.CdTipoRecebimento Then
				Return False
			ElseIf .CdCmc7Rec <> Me.CdCmc7Rec Then
				Return False
			ElseIf .CdBancoRec <> Me.CdBancoRec Then
				Return False
			ElseIf .CdAgenciaRec <> Me.CdAgenciaRec Then
				Return False
			ElseIf .CdContaRec <> Me.CdContaRec Then
				Return False
			ElseIf .NmIdDocumentoRec <> Me.NmIdDocumentoRec Then
				Return False
			ElseIf .TpOperacao <> Me.TpOperacao Then
				Return False
			ElseIf .CdTipo0 <> Me.CdTipo0 Then
				Return False
			ElseIf .CdTipo1 <> Me.CdTipo1 Then
				Return False
			ElseIf .CdCgcCpf0 <> Me.CdCgcCpf0 Then
				Return False
			ElseIf .CdCgcCpf1 <> Me.CdCgcCpf1 Then
				Return False
			ElseIf .DtRecebimento <> Me.DtRecebimento Then
				Return False
			ElseIf .VlRecebimento <> Me.VlRecebimento Then
				Return False
			ElseIf .QtDiasAtraso <> Me.QtDiasAtraso Then
				Return False
			ElseIf .VlAmortizacao <> Me.VlAmortizacao Then
				Return False
			ElseIf .VlJurosRec <> Me.VlJurosRec Then
				Return False
			ElseIf .TxMoraRec <> Me.TxMoraRec Then
				Return False
			ElseIf .DtLancamento <> Me.DtLancamento Then
				Return False
			ElseIf .CdCaixa <> Me.CdCaixa Then
				Return False
			ElseIf .NoSangria <> Me.NoSangria Then
				Return False
			ElseIf .IcSuprimento <> Me.IcSuprimento Then
				Return False
			ElseIf .IcAjusteTipoRecebimento <> Me.IcAjusteTipoRecebimento Then
				Return False
			ElseIf .CdSequencialCartaFrete <> Me.CdSequencialCartaFrete Then
				Return False
			ElseIf .IcRecebido <> Me.IcRecebido Then
				Return False
			ElseIf .IcDepositado <> Me.IcDepositado Then
				Return False
			ElseIf .NoLanCcBancaria <> Me.NoLanCcBancaria Then
				Return False
			ElseIf .IcSincronizado <> Me.IcSincronizado Then
				Return False
			ElseIf .NoLancamentoCaixaGeral <> Me.NoLancamentoCaixaGeral Then
				Return False
			ElseIf .CdContaAReceber <> Me.CdContaAReceber Then
				Return False
			ElseIf .DsAutorizacao <> Me.DsAutorizacao Then
				Return False
			ElseIf .CdCaixaOrigem <> Me.CdCaixaOrigem Then
				Return False
			ElseIf .VlTarifa <> Me.VlTarifa Then
				Return False
			ElseIf .NoTransacao <> Me.NoTransacao Then
				Return False
			ElseIf .IcTransacaoTEF <> Me.IcTransacaoTEF Then
				Return False
			Else
				' Reached only when all listed fields match.
				Return True
			End If
		End With

	End Function

	Private Function _consultarIdentificadorRecebimento(ByRef dal As IRecebimentoDAL) As Integer
		' The data layer chooses the next receipt number. This class does not check it for
		' collisions beyond the insert itself.
		Return dal._consultarIdentificador(BDados)
	End Function

#End Region

#Region " Propriedades de Classe "

	''' <summary>
	''' The public entry opens and closes the connection around the lookup. The Friend version
	''' below relies on a connection the caller already holds.
	''' </summary>
	Public Function ObterTipoRecebimento(Optional IcRefresh As Boolean = False) As TipoRecebimentoBO

		' The result is kept only if the lookup succeeds. An exception leaves through Finally
		' after the connection is closed.
		Dim result As TipoRecebimentoBO

		Try

			' The connection is opened on the shared handle, so BDados must be valid here.
			Me.BDados.AbrirConexao()

			result = _obterTipoRecebimento(IcRefresh)

		Catch ex As Exception
			Throw ex
		Finally
			' The connection is closed on both success and failure.
			Me.BDados.FecharConexao()
		End Try

		Return result

	End Function

	Friend Function _obterTipoRecebimento(Optional IcRefresh As Boolean = False) As TipoRecebimentoBO

		' The cached type is rebuilt whenever the context connection id changes. A connection
		' swapped through DefinirBDados alone does not reset it.
		If Me._tipoRecebimentoBO Is Nothing Or Me._idConexaoCarregada <> Contexto.IdConexao Then
			' The new instance is bound to the current BDados. Its type code is compared below to
			' decide whether to reload.
			Me._tipoRecebimentoBO = New TipoRecebimentoBO(Me.BDados)
			Me._idConexaoCarregada = Contexto.IdConexao
		End If

		' A zero CdTipoRecebimento always throws, even when a cached type exists.
		If Me.CdTipoRecebimento = 0 Then
			' Campos always ends up as "CdTipoRecebimento", because the outer test already
			' established the zero code.
			Dim Campos As String = String.Empty
			If Me.CdTipoRecebimento = 0 Then Campos = "CdTipoRecebimento"
			Throw New Exception(" 'No recebimento' quando foi pesquisar TipoRecebimento não foi informado o código " & Campos)
		End If

		' With IcRefresh True the cached instance is always reloaded, even for the same code.
		If IcRefresh = False Then
			' The cache is reused only for the same type code. Otherwise the same instance is
			' reloaded in place with the new code.
			If Me.CdTipoRecebimento = _tipoRecebimentoBO.CdTipoRecebimento Then
				Return _tipoRecebimentoBO
			End If
		End If

		Try

			' The user and code are written onto the cached instance before it loads itself, so a
			' failed load leaves it half-updated until it is dropped below.
			With _tipoRecebimentoBO
				.CdPessoaUsuaria = Me.CdPessoaUsuaria
				.CdTipoRecebimento = Me.CdTipoRecebimento
				._consultar()
			End With

		Catch ex As Exception

			' On a failed load the cache is dropped, so the next call builds a fresh instance.
			Me._tipoRecebimentoBO = Nothing
			' The original exception object is rethrown after the cache is dropped.
			Throw ex

		End Try

		Return Me._tipoRecebimentoBO

	End Function

	''' <summary>
	''' Name field. It is set through a flagging setter but is not loaded by _consultar or compared
	''' by _objetoEIgual.
	''' </summary>
	Public Property NmPessoa As String
		Get
			Return _nmPessoa
		End Get
		Set(value As String)
			If _nmPessoa <> value Then
				_nmPessoa = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Private _nmPessoa As String

	''' <summary>
	''' Due date used by CalculaValorAmortizado, which sets it to today when it is unset.
	''' </summary>
	Public Property DtVencPro As Date
		Get
			Return _DtVencPro
		End Get
		Set(value As Date)
			If _DtVencPro <> value Then
				_DtVencPro = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Private _DtVencPro As Date


	''' <summary>
	''' Text flag. CalculaValorAmortizado compares it with 1 to decide whether the company's free
	''' days are subtracted.
	''' </summary>
	Public Property FlLiberarXdiasJuros As String
		Get
			Return _FlLiberarXdiasJuros
		End Get
		Set(value As String)
			If _FlLiberarXdiasJuros <> value Then
				_FlLiberarXdiasJuros = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	Private _FlLiberarXdiasJuros As String


#End Region

#Region " Validadores de Classe "

	''' <summary>
	''' Collects every rule failure into one list and throws once at the end. Along the way it can
	''' rewrite fields and send data-layer calls, so it is not a pure check.
	''' </summary>
	Private Sub _validar()

		' This instance serves the checksum, the TEF delete and the duplicate-CMC7 query.
		Dim dalRecebimento As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
		Dim LisExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
		Dim IcTemErro As Boolean = False

		' During synchronisation all rules are skipped, including the checksum and
		' closing-date checks.
		If IcSincronizando Then Exit Sub

		' The checksum read from the database must equal the one loaded with this object. A
		' record changed by someone else since loading is rejected.
		If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
			' The data layer is asked for the checksum stored now. It must equal the NoCheckSum
			' this object holds, which was set when the row was loaded.
			If dalRecebimento._obterNoCheckSum(BDados, CdPessoaUsuaria, NoRecebimento) <> NoCheckSum Then
				LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoRecebimento", "Esta alteração não é permitido pois o registro esta desatualizado no Recebimento 'Obtenha uma nova pesquisa antes de alteralo'"))
				IcTemErro = True
			End If
		End If

		' For Integer properties Nothing means 0, so a zero user code is reported as missing.
		If Me.CdPessoaUsuaria = Nothing Then
			LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no Recebimento"))
			IcTemErro = True
		End If

		If Me.NoRecebimento = Nothing Then
			LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório NoRecebimento no Recebimento"))
			IcTemErro = True
		End If

		' A zero amount is always an error, so the sign checks below only ever see positive or
		' negative values.
		If Me.VlRecebimento = 0 Then
			LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("VlRecebimento", "Obrigatório VlRecebimento"))
			IcTemErro = True
		End If
		' This loads the stored version of the same receipt to compare against the incoming
		' values. When no row exists, its fields keep their defaults.
		Dim RecebimentoAlteradoBO As New RecebimentoBO(BDados)
		' The lookup uses only the key. On insert with a new number, the stored copy keeps
		' CdTipoRecebimento 0, which the rules below treat as no stored row.
		With RecebimentoAlteradoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.NoRecebimento = NoRecebimento

			._consultar()
		End With

		' The stored copy has no row on insert, so its CdTipoRecebimento stays 0 and this rule
		' only applies to existing receipts. An existing receipt of another type cannot be
		' switched to 195.
		If CdTipoRecebimento = 195 AndAlso RecebimentoAlteradoBO.CdTipoRecebimento > 0 Then
			' Here both codes are known and the stored one is not 195, which means the edit would
			' turn an existing receipt into type 195.
			If RecebimentoAlteradoBO.CdTipoRecebimento <> 195 Then
				LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdTipoRecebimento", "Não é permitido alterar recebimento SAGE"))
				IcTemErro = True
			End If
		End If

		' This delete is issued while validation is still running. It has already been sent
		' even if the checks further down then raise the validation exception.
		If RecebimentoAlteradoBO.CdTipoRecebimento > 0 AndAlso RecebimentoAlteradoBO.CdTipoRecebimento = 195 AndAlso CdTipoRecebimento = 5 Then
			' Runs only when a stored type 195 receipt is being changed to type 5.
			dalRecebimento._excluirTransacaoTEFDeTransacaoSAGEAlteradaParaDinheiro(BDados, CdPessoaUsuaria, NoRecebimento)
		End If

		' This branch depends on the machine name. The two branches differ only in where the
		' closing date comes from.
		If My.Computer.Name = "ESTACAO-DEV" Then 'Caminho Velho

			' A fresh daily-closing object is loaded for the user to read its
			' DtFechamentoGerencial.
			Dim FechamentoDiarioBO As New FechamentoDiarioBO(Me.BDados)

			With FechamentoDiarioBO
				.CdPessoaUsuaria = Me.CdPessoaUsuaria
				._consultar()
			End With

			' Only on the machine with this name is the closing date read from
			' FechamentoDiarioBO. Every other machine uses the company's last closing date.
			If Date.Parse(Me.DtLancamento) <= Date.Parse(FechamentoDiarioBO.DtFechamentoGerencial) Then
				' An entry on or before the closing date can still be edited in Alteracao mode,
				' provided the value and type are unchanged. In any other mode it is rejected with
				' both dates shown.
				If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
					If Not _podeAceitarAsAlteracoesAposFechamentoDiario() Then
						LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "O movimento desse dia foi fechado, operação não permitida."))
						IcTemErro = True
					End If
				Else
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "A data de fechamento do movimento é " & Format(FechamentoDiarioBO.DtFechamentoGerencial, "dd/MM/yyyy") & " então já foi fechado e data do Lançamento é " & Format(Me.DtLancamento, "dd/MM/yyyy") & " , operação não permitida."))
					IcTemErro = True
				End If
			End If

		Else

			' Entries on or before the closing date can only be edited in mode 2, and then
			' only if the value and payment type are unchanged. Any other mode is rejected
			' outright.
			If Date.Parse(Me.DtLancamento) <= Date.Parse(Contexto.EmpresaUsuariaBO.DtUltimoFechamento) Then
				' Same rule as above, using the company's last closing date from Contexto.
				If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
					If Not _podeAceitarAsAlteracoesAposFechamentoDiario() Then
						LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "O movimento desse dia foi fechado, operação não permitida."))
						IcTemErro = True
					End If
				Else
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "A data de fechamento do movimento é " & Format(Contexto.EmpresaUsuariaBO.DtUltimoFechamento, "dd/MM/yyyy") & " então já foi fechado e data do Lançamento é " & Format(Me.DtLancamento, "dd/MM/yyyy") & " , operação não permitida."))
					IcTemErro = True
				End If
			End If

		End If

		' A separate type object is loaded here, independent of the _tipoRecebimentoBO cache, so
		' the rules use freshly read flags.
		Dim TipoRecebimentoBO As New TipoRecebimentoBO(BDados)
		With TipoRecebimentoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTipoRecebimento = CdTipoRecebimento
			._consultar()
		End With

		' This flag is set by either of two conditions below, and the return is registered at most
		' once.
		Dim IcRegistrarRetornoChequeTroco As Boolean = False

		' Adjustment receipts skip everything up to the duplicate-cheque check.
		If Not IcAjusteTipoRecebimento Then
			If Me.VlRecebimento <> 0 Then
				' Positive amounts need FlAceitarValorPositivo and negative ones need
				' FlAceitarValorNegativo. For example, -50.00 on a type without the negative flag
				' is rejected.
				If Me.VlRecebimento > 0 AndAlso TipoRecebimentoBO.FlAceitarValorPositivo = False Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("VlRecebimento", "O valor do Recebimento não pode ser positivo"))
					IcTemErro = True
				ElseIf Me.VlRecebimento < 0 AndAlso TipoRecebimentoBO.FlAceitarValorNegativo = False Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("VlRecebimento", "O valor do Recebimento não pode ser negativo"))
					IcTemErro = True
				End If
			End If

			If Me.DtRecebimento <> Nothing Then
				' Only the first matching date rule reports. The card authorization check is
				' reached only when the date passes all three, so with today's date on a card
				' type, a missing DsAutorizacao is reported only if today's date is allowed.
				If Date.Parse(Me.DtRecebimento.Date) = Date.Parse(Now.Date) AndAlso TipoRecebimentoBO.FlAceitarDataAtual = False Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "A Data do Recebimento não pode ser igual a data atual"))
					IcTemErro = True
				ElseIf Date.Parse(Me.DtRecebimento) > Date.Parse(Now.Date) AndAlso TipoRecebimentoBO.FlAceitarDataFutura = False Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "A Data do Recebimento não pode ser maior que a data atual"))
					IcTemErro = True
				ElseIf Date.Parse(Me.DtRecebimento) < Date.Parse(Now.Date) AndAlso TipoRecebimentoBO.FlAceitarDataPassada = False Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "A Data do Recebimento não pode ser menor que a data atual"))
					IcTemErro = True
				ElseIf TipoRecebimentoBO.CdBandeiraCartao > 0 AndAlso DsAutorizacao = Nothing Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoRecebimento", "Quando a forma de recebimento for cartão é obrigatório informar o número da aprovação"))
					IcTemErro = True
				End If
			Else
				LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("DtRecebimento", "Obrigatório DtRecebimento no Recebimento"))
				IcTemErro = True
			End If


			' When the type does not ask for a CMC7, the code is cleared. As a result the
			' duplicate check further down is skipped for such types.
			If TipoRecebimentoBO.FlDigCmc7 And Not TipoRecebimentoBO.FleChequeTrocoRetornado Then
				' The validator from the imported CMC7 namespace returns False for a code it
				' rejects, and that is recorded as an error.
				If Not Validador.CMC7.ValidarCMC7(Me.CdCmc7Rec) Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCmc7Rec", "Cmc7 do recebimento é inválido"))
					IcTemErro = True
				End If
			Else
				Me.CdCmc7Rec = ""
			End If

			If TipoRecebimentoBO.FlDigBanco Or TipoRecebimentoBO.FleTransferenciaBanco Then
				' The bank is required when the type asks for it or is a bank transfer. Types that
				' need neither CMC7 nor change cheque have the bank cleared instead.
				If Me.CdBancoRec = 0 Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoRecebimento", "Codigo do banco nao informado ou invalido"))
					IcTemErro = True
				End If
			ElseIf TipoRecebimentoBO.FlDigCmc7 = False And TipoRecebimentoBO.FleChequeTroco = False Then
				' Nothing makes this Integer 0, so types without bank data never store a stray
				' bank code.
				Me.CdBancoRec = Nothing
			End If

			If TipoRecebimentoBO.FlDigAgencia Or TipoRecebimentoBO.FleTransferenciaBanco Then
				' Same rule for the agency: required by the agency or transfer flags, otherwise
				' cleared unless the type uses CMC7 or change cheques.
				If Me.CdAgenciaRec = 0 Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoRecebimento", "Codigo da agencia nao informado ou invalido"))
					IcTemErro = True
				End If
			ElseIf TipoRecebimentoBO.FlDigCmc7 = False And TipoRecebimentoBO.FleChequeTroco = False Then
				Me.CdAgenciaRec = Nothing
			End If

			If TipoRecebimentoBO.FlDigConta Or TipoRecebimentoBO.FleTransferenciaBanco Then
				' Same rule for the account, which is text and is cleared to an empty string.
				If Me.CdContaRec = "" Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoRecebimento", "Codigo da conta nao informado ou invalido"))
					IcTemErro = True
				End If
			ElseIf TipoRecebimentoBO.FlDigCmc7 = False And TipoRecebimentoBO.FleChequeTroco = False Then
				Me.CdContaRec = ""
			End If

			' A type that asks for a document number needs a non-empty one. Otherwise, if CMC7 is
			' not used, a lone "0" is normalised to an empty string.
			If TipoRecebimentoBO.FlDigNumero Then
				If Me.NmIdDocumentoRec = "" Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NmIdDocumentoRec", " Número do recebimento é inválido"))
				End If
			ElseIf TipoRecebimentoBO.FlDigCmc7 = False Then
				If Me.NmIdDocumentoRec = "0" Then
					Me.NmIdDocumentoRec = ""
				End If
			End If

			' Types that ask for an operation need a nonzero TpOperacao.
			If TipoRecebimentoBO.FlDigOperacao = True And Me.TpOperacao = 0 Then
				LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("TpOperacao", "Operacao nao informada ou invalida"))
			End If

			' This repeats the negative-value rule above as a list entry only, without setting
			' IcTemErro.
			If TipoRecebimentoBO.FlAceitarValorNegativo = False And Me.VlRecebimento < 0 Then
				LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("VlRecebimento", "Nao e permitido valores negativos"))
			End If

			' A return is registered when the type becomes a returned change cheque, or when
			' it already is one and the CMC7 differs from the stored one.
			If _obterTipoRecebimento(False).FleChequeTrocoRetornado AndAlso (RecebimentoAlteradoBO.CdTipoRecebimento = 0 OrElse Not RecebimentoAlteradoBO._obterTipoRecebimento(False).FleChequeTrocoRetornado) Then
				' OrElse stops early when no stored row exists, so the stored copy's type lookup,
				' which would throw on code 0, is never reached.
				IcRegistrarRetornoChequeTroco = True
			End If

			' A returned change cheque whose CMC7 differs from the stored one, including a new
			' receipt where the stored CMC7 is empty, is registered again.
			If _obterTipoRecebimento(False).FleChequeTrocoRetornado And CdCmc7Rec <> RecebimentoAlteradoBO.CdCmc7Rec Then
				IcRegistrarRetornoChequeTroco = True
			End If

			' The change-cheque return is registered inside validation, before the final error
			' check. Its updates are sent even if validation then fails.
			If IcRegistrarRetornoChequeTroco Then
				' This can throw its own exception before the validation list is raised, and it
				' uses the public ObterTipoRecebimento, which opens and closes the connection.
				_registrarRetornoChequeTroco()
			End If
		End If

		' Only cheque types go through the duplicate test. Adjustment receipts and an empty CMC7,
		' which includes one cleared above, skip it.
		If TipoRecebimentoBO.FleCheque = True Then
			If Not Me.IcAjusteTipoRecebimento AndAlso Me.CdCmc7Rec <> "" Then
				' The data layer is given this receipt's number along with the CMC7, and any
				' positive count is treated as a duplicate.
				If dalRecebimento._verificaQuantidadeRecebimentoMesmoCmc7(BDados, CdPessoaUsuaria, NoRecebimento, CdCmc7Rec) > 0 Then
					LisExceptionValidacaoVO.Add(New ExceptionValidacaoVO("VlRecebimento", "Esse cheque já foi lançado, já existe ocorrencia desse CMC7"))
					IcTemErro = True
				End If
			End If
		End If

		' Only entries that also set IcTemErro raise the exception. The full list collected so
		' far travels with it.
		If IcTemErro Then
			' ErroValidacaoException carries the message with the receipt number, no inner
			' exception, and the collected list.
			Throw New ErroValidacaoException(String.Format("Erro na validação da Recebimento {0}", Me.NoRecebimento.ToString), Nothing, LisExceptionValidacaoVO)
		End If

	End Sub

	''' <summary>
	''' Checks whether this receipt's type may be adjusted by value. It throws one exception listing
	''' every blocking reason, and returns normally when none apply.
	''' </summary>
	Friend Sub VerificarSePodeAceitarTransferenciaEntreFormas()

		' The type is read fresh for the current user and code rather than taken from the cache.
		Dim TipoRecebimentoBO As New TipoRecebimentoBO(BDados)
		Dim Mensagens As String = String.Empty
		Dim CntErro As Integer

		With TipoRecebimentoBO
			.CdPessoaUsuaria = CdPessoaUsuaria
			.CdTipoRecebimento = CdTipoRecebimento
			._consultar()
		End With

		' Every blocking reason is collected and numbered before a single exception is thrown,
		' as in "01) ...," followed by "02) ...".
		If TipoRecebimentoBO.FleCheque = True Then
			If Mensagens <> "" Then Mensagens &= "," & vbCr
			CntErro = CntErro + 1
			Mensagens &= Format(CntErro, "00") & ") Não é permitido ajustar CHEQUE por valor"
		End If

		' Any nonzero authorization mode blocks the adjustment as an electronic receipt.
		If TipoRecebimentoBO.CdModoAutorizacaoRecebimento <> 0 Then
			If Mensagens <> "" Then Mensagens &= "," & vbCr
			CntErro = CntErro + 1
			Mensagens &= Format(CntErro, "00") & ") Esse é um recebimento eletrônico, não é permitido ajustar"
		End If

		If TipoRecebimentoBO.FleCartaFrete = True Then
			If Mensagens <> "" Then Mensagens &= "," & vbCr
			CntErro = CntErro + 1
			Mensagens &= Format(CntErro, "00") & ") Não é permitido ajustar CARTA FRETE por valor"
		End If

		If TipoRecebimentoBO.FleValeTrocoCartaFrete = True Then
			If Mensagens <> "" Then Mensagens &= "," & vbCr
			CntErro = CntErro + 1
			Mensagens &= Format(CntErro, "00") & ") Não é permitido ajustar TROCO DE CARTA FRETE por valor"
		End If

		If TipoRecebimentoBO.FleTransferenciaBanco Then
			If Mensagens <> "" Then Mensagens &= "," & vbCr
			CntErro = CntErro + 1
			Mensagens &= Format(CntErro, "00") & ") Não é permitido ajustar TRANSFERENCIA CHEQUE por valor"
		End If

		If TipoRecebimentoBO.IcEHaverEmitido Then
			If Mensagens <> "" Then Mensagens &= "," & vbCr
			CntErro = CntErro + 1
			Mensagens &= Format(CntErro, "00") & ") Não é permitido HAVER EMITIDO por valor"
		End If

		If TipoRecebimentoBO.IcEHaverRecebido Then
			If Mensagens <> "" Then Mensagens &= "," & vbCr
			CntErro = CntErro + 1
			Mensagens &= Format(CntErro, "00") & ") Não é permitido ajustar HAVER RECEBIDO por valor"
		End If

		' CntErro counts the reasons, so zero means the adjustment is allowed.
		If CntErro > 0 Then
			Throw New Exception(Mensagens)
		End If
	End Sub

	''' <summary>
	''' Sends only the deposited flag for this key to the data layer, without validation or the
	''' change check.
	''' </summary>
	Friend Sub _atualizarSituacaoRecebimentoCheque()

		Dim dal As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

		dal._atualizarSituacaoRecebimentoCheque(BDados, CdPessoaUsuaria, NoRecebimento, IcDepositado)

	End Sub


#End Region

#Region " Funcao de Calculos "


	''' <summary>
	''' Recomputes QtDiasAtraso, VlAmortizacao and VlJurosRec from DtRecebimento, DtVencPro,
	''' TxMoraRec and VlRecebimento. It returns False when the date or amount is missing, and
	''' otherwise the result of the path taken.
	''' </summary>
	Public Function CalculaValorAmortizado(IcCreditarJuros As Boolean) As Boolean
		Dim IcTemDiferencaEntreValor As Boolean = False
		' VlAmortizacao is reset first, so it is zero on the early False returns below.
		VlAmortizacao = 0

		' A missing receipt date or a zero amount leaves the interest fields untouched apart from
		' the reset above.
		If Me.DtRecebimento = Nothing Then
			Return False
		ElseIf Me.VlRecebimento = 0 Then
			Return False
		End If

		' A missing due date is taken as today. Because this goes through the property, the
		' object is also marked as changed.
		If DtVencPro = Nothing Then
			DtVencPro = Now.Date
		End If

		' Gaps over 32768 days in either direction are rejected before the value is stored in
		' QtDiasAtraso. The message shows the signed count.
		If Math.Abs(DateDiff(DateInterval.Day, DtRecebimento, DtVencPro)) > 32768 Then
			Throw New Exception("Verifique data de vencimento e data de pagamento, provavelmente uma dessas está incorreta, o sistema encontrou atraso de " & DateDiff(DateInterval.Day, DtRecebimento, DtVencPro) & " dias.")
		End If
		' DateDiff returns DtVencPro minus DtRecebimento. The count is positive when the due
		' date falls after the receipt date and negative when it falls before.
		QtDiasAtraso = DateDiff(DateInterval.Day, DtRecebimento, DtVencPro)

		' Widened to Long for the arithmetic below. QtDiasAtraso keeps the unadjusted count.
		Dim qtdDias As Long = QtDiasAtraso

		' Only when the flag equals 1 are the company's free days subtracted, and the result
		' is floored at zero. With 10 days and 3 free days, 7 days are charged; with 2 days,
		' none are.
		If FlLiberarXdiasJuros = 1 Then
			' With the flag set, QtDiasAtraso -5 and 3 free days give -8, which is floored to 0,
			' so IcCreditarJuros then has no effect.
			qtdDias = Me.QtDiasAtraso - Contexto.EmpresaUsuariaBO.QtDiasSemCobrarJuros
			If qtdDias < 0 Then qtdDias = 0
		End If


		' Without the free-day rule, a negative count survives only when the caller asks to credit
		' interest. Otherwise it becomes 0 and the zero-day path below applies.
		If qtdDias < 0 Then
			If Not IcCreditarJuros Then
				qtdDias = 0
			End If
		End If


		' With no days or no rate, the whole amount is principal and VlJurosRec is zero.
		If qtdDias = 0 Or TxMoraRec = 0 Then
			VlAmortizacao = VlRecebimento
			VlJurosRec = VlRecebimento - VlAmortizacao
			Return _confereValores()
		End If


		' Fraction of the received amount that counts as interest on the positive-day path.
		Dim mxe As Double
		Dim vlDesconto As Decimal

		If qtdDias >= 0 Then
			' The discount makes the principal such that principal × (1 + k) equals the amount
			' received, where k = qtdDias × TxMoraRec / 30 / 100. With TxMoraRec 3, 10 days
			' and 101.00 received: k = 0.01, mxe = 1/101, discount 1.00, VlAmortizacao 100.00
			' and VlJurosRec 1.00.
			mxe = 100 * (qtdDias * ((TxMoraRec / 30) / 100)) / (100 + (100 * (qtdDias * ((TxMoraRec / 30) / 100))))
			vlDesconto = Math.Round(VlRecebimento * mxe, 2)
			VlAmortizacao = Math.Round(VlRecebimento - vlDesconto, 2)
		Else
			' Negative days are only reached when IcCreditarJuros is set and
			' FlLiberarXdiasJuros is not 1. Here vlDesconto is a percentage, not money: -10
			' days at TxMoraRec 3 gives 1.00.
			vlDesconto = Math.Round(qtdDias * (TxMoraRec / 30) * -1, 2)
			' This works out to VlRecebimento × (1 + d / (100 + d)). With d = 1.00 and 101.00
			' received, VlAmortizacao is 102.00 and VlJurosRec becomes -1.00. The sum passes
			' through a formatted string before it is assigned back.
			VlAmortizacao = Format(Math.Round(VlRecebimento - (((vlDesconto / (100 + vlDesconto) - 1) / -1) * VlRecebimento) + VlRecebimento, 2), "###,###,###.##")
		End If

		' The interest is the remainder, so principal plus interest always equals VlRecebimento on
		' both paths.
		VlJurosRec = VlRecebimento - VlAmortizacao

		' Both computed paths return True. Only the zero-day path returns through _confereValores.
		Return True

	End Function

	Friend Function _obterRecebimentoPeloContaAReceber(CdPessoaUsuaria As Integer, CdContaAReceber As Integer) As Integer
		' The lookup uses the arguments, not this object's key, and returns the receipt number the
		' data layer finds for that receivable.
		Dim dalRecebimento As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
		Return dalRecebimento._obterRecebimentoPeloContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
	End Function

	Friend Sub _atualizarNoTransacaoNoRecebimemto(CdPessoaUsuaria As Integer, NoRecebimento As Integer, NoTransacao As Long)
		' Writes the transaction number for the given key straight to the data layer. This
		' object's own NoTransacao is not changed.
		Dim dalRecebimento As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
		dalRecebimento._atualizarNoTransacaoNoRecebimemto(BDados, CdPessoaUsuaria, NoRecebimento, NoTransacao)
	End Sub

	''' <summary>
	''' Writes the object without validation or the change check, unlike _alterar, and returns
	''' NoRecebimento.
	''' </summary>
	Friend Function _alterarRecebimento() As Integer

		Try
			Dim dal As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
			dal._alterar(BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try

		Return Me.NoRecebimento

	End Function

	Private Sub _validarExclusaoDoRecebimento()

		Dim dal As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
		' The data layer returns a message describing why deletion is blocked, or an empty string
		' when it is allowed.
		Dim msgErro As String = dal._validarExclusaoDoRecebimento(BDados, Me.CdPessoaUsuaria, Me.NoRecebimento)

		If msgErro <> String.Empty Then
			' The returned text becomes the exception message as is.
			Throw New Exception(msgErro)
		End If

	End Sub


	''' <summary>
	''' This reloads the stored receipt and accepts the change only when VlRecebimento and
	''' CdTipoRecebimento match it.
	''' </summary>
	Private Function _podeAceitarAsAlteracoesAposFechamentoDiario() As Boolean

		' A fresh copy is loaded by key. If no row exists, its amount and type stay 0, so any
		' nonzero values here fail the match.
		Dim recebimentoOriginalBO As New RecebimentoBO(BDados)
		With recebimentoOriginalBO
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.NoRecebimento = Me.NoRecebimento
			._consultar()
		End With

		' Stays True unless one of the two comparisons below returns early.
		Dim IcRetorno As Boolean = True

		If recebimentoOriginalBO.VlRecebimento <> Me.VlRecebimento Then
			Return False
		ElseIf recebimentoOriginalBO.CdTipoRecebimento <> Me.CdTipoRecebimento Then
			Return False
		End If

		Return IcRetorno

	End Function

#End Region

#Region " Rotinas privadas da classe "

	Private Function _confereValores() As Boolean

		If VlAmortizacao = 0 Then
			Return True
		End If

		If TxMoraRec >= 100 Then
			Return True
		End If

		If VlAmortizacao + VlJurosRec <> VlRecebimento Then
			Return True
		Else
			Return True
		End If

	End Function

	''' <summary>
	''' Marks a change cheque as returned to the cash box. It verifies the bank account, the cheque
	''' state and its value, then updates the cheque and its history row.
	''' </summary>
	Private Sub _registrarRetornoChequeTroco()

		Dim Mensagens As String = String.Empty
		Dim CntErro As Integer

		' The public lookup is used here, so the connection is opened and closed around it.
		If ObterTipoRecebimento().FleChequeTrocoRetornado Then
			' The account record is keyed by user, bank, agency and the formatted CMC7 account,
			' and is used only to confirm that it exists.
			Dim ConBanBO As New ConBanBO(BDados)

			With ConBanBO
				.CdPessoaUsuaria = Me.CdPessoaUsuaria
				.CdBanco = Me.CdBancoRec
				.CdAgencia = Me.CdAgenciaRec
				' The account is looked up by its CMC7 account field, and an account with no
				' holder name counts as not found.
				.CdContaCMC7 = Format(CdContaRec, "0000000")
				._consultar()
				If .NmCorrentista = String.Empty Then
					Throw New Exception("Não encontrado 'Conta Banco' com valor para o campo 'Conta CMC7' igual a " & CdContaRec.ToString)
				End If
			End With

			' The change cheque is found by bank, agency, account and the document number of this
			' receipt.
			Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)
			With ChequeTrocoBO
				.CdPessoaUsuaria = Me.CdPessoaUsuaria
				.CdBanco = Me.CdBancoRec
				.CdAgencia = Me.CdAgenciaRec
				.CdConta = CdContaRec
				.IdLancamento = NmIdDocumentoRec
				._consultar()
				' Only a cheque in the Saiu state can come back. Any other state is reported.
				If ChequeTrocoBO.NoEstado <> EnumStatusChequeTroco.Saiu Then
					If Mensagens <> "" Then Mensagens &= "," & vbCr
					CntErro = CntErro + 1
					Mensagens &= Format(CntErro, "00") & ") Não Consta que o cheque: " & .IdLancamento & " tenha sido entregue como troco ao cliente"
				End If

				' Change cheques are stored as negative amounts, so a cheque of -150.00
				' matches a receipt of 150.00.
				If ChequeTrocoBO.VlLancamento * -1 <> Me.VlRecebimento Then
					If Mensagens <> "" Then Mensagens &= "," & vbCr
					CntErro = CntErro + 1
					Mensagens &= Format(CntErro, "00") & ") Valor informado não confere com o valor que o cheque troco foi emitido, informado:" & Format(Me.VlRecebimento, "###,###,##0.00") & ", valor cheque troco:" & Format(.VlLancamento * -1, "###,###,##0.00")
				End If

				' Both problems are reported together before the cheque state is moved to
				' Entrou.
				If Mensagens <> "" Then
					Throw New Exception(Mensagens)
				End If

				' After both checks pass, the cheque records the receiving employee and moves to
				' Entrou.
				.CdFuncionario = Me.CdFuncionario
				.NoEstado = CInt(EnumStatusChequeTroco.Entrou)
				._alterar()
			End With

			' The history row is looked up by the cheque's history sequence and this receipt's
			' NoLanCcBancaria, then rewritten.
			Dim HistoricoChequeTrocoBO As New HistoricoChequeTrocoBO(BDados)
			With HistoricoChequeTrocoBO
				.CdPessoaUsuaria = Me.CdPessoaUsuaria
				.NoLanCcBancaria = Me.NoLanCcBancaria
				.NoSequenciaHistoricoChequeTroco = ChequeTrocoBO.NoSequenciaHistoricoChequeTroco
				._consultar()
				' The sequence is overwritten with 5 after loading and before the row is saved.
				.NoSequenciaHistoricoChequeTroco = 5
				' The text names the employee, the cash date from Contexto, NoSequencial, the
				' receipt number, NoNota (twice) and the receipt date.
				.DsHistoricoChequeTroco = "RETORNO NO CAIXA DO FUNCIONÁRIO :" & Me.CdFuncionario & ", ABERTO EM:" & Format(Contexto.DtCaixa, "dd/MM/yyyy") & ", SEQUENCIA:" & Me.NoSequencial & ", RECEBIMENTO:" & Me.NoRecebimento & " UTILIZADO PARA PAGAMENTO NFCe, Nota :" & Me.NoNota & ", EMISSÃO:" & Format(Me.DtRecebimento, "dd/MM/yyyy") & " NFCe:" & Me.NoNota & "."
				._alterar()
			End With

		End If

	End Sub

#End Region

#Region " Excluir Recebimento Cheque Total Parcial "

	''' <summary>
	''' Deletes the receipt after undoing the type-specific effects: a change cheque goes to
	''' FeitoSuprimento, or a freight letter back to active. Then it removes the note link, the row
	''' and the cash-ledger entry.
	''' </summary>
	Public Sub _excluirRecebimento()

		Dim dal As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()
		Dim ChequeTrocoBO As New ChequeTrocoBO(BDados)
		Dim CartaFreteBO As New CartaFreteBO(BDados)
		Dim LanCaixaGeralBO As New LanCaixaGeralBO(BDados)

		' The cached type decides the branch, and it throws when CdTipoRecebimento is zero.
		If _obterTipoRecebimento(False).FleCheque Then

			With ChequeTrocoBO
				.CdPessoaUsuaria = Me.CdPessoaUsuaria
				.CdBanco = Me.CdBancoRec
				.CdAgencia = Me.CdAgenciaRec
				' A non-numeric account is stored as 0 on the cheque lookup.
				If IsNumeric(Me.CdContaRec) Then
					.CdConta = Me.CdContaRec
				Else
					.CdConta = 0
				End If
				.IdLancamento = Me.NmIdDocumentoRec

				' The change cheque is only looked up when enough key fields are set. It is
				' marked as supplied with a history note naming this receipt.
				If Not (.CdPessoaUsuaria = Nothing OrElse .NoLanCcBancaria = Nothing) OrElse (.CdPessoaUsuaria <> Nothing AndAlso .CdBanco <> Nothing AndAlso .CdAgencia <> Nothing AndAlso .CdConta <> Nothing AndAlso .IdLancamento <> 0) Then
					' The cheque is updated only if it exists. Its state is set and then passed to
					' _alterarChequeTroco with a history note that names this receipt.
					If ._existe Then
						._consultar()
						.NoEstado = 3
						._alterarChequeTroco(EnumStatusChequeTroco.FeitoSuprimento, "EXCLUIDO RECEBIMENTO: " & Me.NoRecebimento.ToString & " ALTERADO STATUS PARA 'FEITO SUPRIMENTO'")
					End If
				End If
			End With

		ElseIf _obterTipoRecebimento(False).FleCartaFrete Then
			' A zero freight-letter sequence skips the letter entirely.
			If Me.CdSequencialCartaFrete <> Nothing Then
				With CartaFreteBO
					.CdPessoaUsuaria = Me.CdPessoaUsuaria
					.CdSequencialCartaFrete = Me.CdSequencialCartaFrete
					If ._existe Then
						._consultarCartaFrete()
						' A billed freight letter blocks deletion before anything is written
						' in this branch. Otherwise the letter goes back to active.
						If .NoSituacaoCartaFrete = EnumSituacaoCartaFrete.Entrada_Baixada Then

							Throw New Exception("Não é permitido excluir porque a carta frete correspondente foi faturada")
						End If
						' Reached only for a letter not yet billed, which is set back to active
						' before the receipt row is deleted.
						.NoSituacaoCartaFrete = EnumSituacaoCartaFrete.Entrada_Ativa
						._alterar()
					End If

				End With
			End If
		End If

		' The note link is removed before the receipt row.
		If NoNota > 0 Then
			_excluirRecebimentoNotaSaida()
		End If

		' Unlike _excluir, this path does not call the data layer's change-cheque and note unlink
		' routine.
		dal._excluir(BDados, Me.CdPessoaUsuaria, Me.NoRecebimento)

		' Receipts without a cash ledger entry end here after the row is deleted.
		If Me.NoLancamentoCaixaGeral = 0 Then Exit Sub

		' May throw on a reconciled entry after the receipt row has already been deleted.
		_excluirLancamentoCaixaGeral()

	End Sub

	''' <summary>
	''' Saves the link between this receipt and its output note, using the note number and note
	''' type.
	''' </summary>
	Private Sub _incluirOuAlterarRecebimentoNotaSaida()

		Dim recebimentoNotaSaidaBO As New RecebimentoNotaSaidaBO(BDados)

		With recebimentoNotaSaidaBO
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.NoRecebimento = Me.NoRecebimento
			.NoNota = Me.NoNota
			.CdTipoNF = Me.CdTipoNF
			' The note BO's own _salvar decides how the link is written.
			._salvar()
		End With

	End Sub

	''' <summary>
	''' Loads the link for this receipt and note, then deletes it.
	''' </summary>
	Private Sub _excluirRecebimentoNotaSaida()

		Dim recebimentoNotaSaidaBO As New RecebimentoNotaSaidaBO(BDados)

		With recebimentoNotaSaidaBO
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.NoRecebimento = Me.NoRecebimento
			.NoNota = Me.NoNota
			.CdTipoNF = Me.CdTipoNF
			._consultar()
			._excluir()
		End With

	End Sub

	''' <summary>
	''' Deletes the cash-ledger entry referenced by NoLancamentoCaixaGeral after loading it to read
	''' its reconciled flag.
	''' </summary>
	Private Sub _excluirLancamentoCaixaGeral()

		Dim lancamentoCaixaGeralBO As New LanCaixaGeralBO(BDados)

		With lancamentoCaixaGeralBO
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
			._consultar()

			' A reconciled cash ledger entry blocks deletion only when the company does not
			' auto-reconcile on insert. With auto-reconcile on, it is deleted anyway.
			If Contexto.EmpresaUsuariaBO.IcAutoConciliarLancamentoCaixaGeralNaInclusao = False Then
				If .IcConciliado Then
					Throw New Exception("Exclusão não permitida, o lançamento no caixa geral, relacionado a esse recebimento, foi conciliado.")
				End If
			End If

			' The entry is deleted whenever the reconciliation rule above did not throw.
			._excluir()
		End With

	End Sub

	''' <summary>
	''' Settles a credit voucher with this receipt. It throws when the number is missing, the
	''' voucher was already settled, or its value differs.
	''' </summary>
	Private Sub _baixarHaver()

		Dim haverBO As New HaverBO(BDados)

		With haverBO
			.CdPessoaUsuaria = Me.CdPessoaUsuaria

			' The credit voucher number comes from CdHaver when set, otherwise from
			' NmIdDocumentoRec, which must be numeric.
			If CdHaver = 0 Then
				If NmIdDocumentoRec = "" Then
					Throw New Exception("É obrigatório informar o número do Haver ")
				End If

				If Not IsNumeric(NmIdDocumentoRec) Then
					Throw New Exception("Número de Haver inválido")
				End If

				' IsNumeric has already accepted the text before it is parsed as an Integer.
				.CdHaver = Integer.Parse(NmIdDocumentoRec)

			Else
				.CdHaver = CdHaver

			End If

			' Loads the voucher by user and number. Its fields are then checked before any change
			' is made.
			._consultar()

			' A nonzero NoRecebimentoRecebido means another receipt already settled this voucher.
			If .NoRecebimentoRecebido <> Nothing Then
				Throw New Exception("Esse Haver já foi liquidado, recebimento de baixa:" & .NoRecebimentoRecebido.ToString)
			End If

			' The liquidated flag is checked separately, so a voucher flagged without a linked
			' receipt is also refused.
			If .IcHaverLiquidado Then
				Throw New Exception("Esse Haver já foi liquidado, recebimento de baixa:" & .NoRecebimentoRecebido.ToString)
			End If

			' The voucher value must match the receipt exactly, so partial settlement is
			' rejected.
			If .VlHaver <> Me.VlRecebimento Then
				Throw New Exception("Valor do Haver (" & Format(.VlHaver, "###,###,##0.00") & ") é diferente do valor do recebimento (" & Format(Me.VlRecebimento, "###,###,##0.00"))
			End If

			' Linking this receipt number and setting the liquidated flag is what makes a
			' second settlement fail the checks above.
			.NoRecebimentoRecebido = Me.NoRecebimento

			.IcHaverLiquidado = True
			' Saves the voucher with this receipt number and the liquidated flag.
			._alterar()
		End With

	End Sub

#End Region


End Class
