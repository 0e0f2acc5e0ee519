' Keeps one electronic transport document (CT-e) row in change-tracked fields, loads it from the
' data layer by the four-part key of issuer, user, type and number, and saves it through insert or
' update after validation. People and cities the row points to are loaded on demand into cached
' business objects, which are dropped when Contexto.IdConexao changes. _enviarParaSefaz gathers
' the row, its parties, its transport services and its linked NF-e keys into a DadosConhecimento,
' builds and transmits the XML through the ValorCTe classes, polls for the result and, on
' acceptance, stores the processed XML, records progress with _atualizarAndamentoCTe and reloads
' the row. Cancellation, number voiding, status lookup, DACTE output and e-mail follow the same
' shape: build a request, read the returned status, record progress. Updates rely on NoCheckSum
' and NoEdicaoObjeto set by a prior load, since _validar compares the checksum with the stored
' one.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Log
Imports BriviLio.Valor.DFe
Imports BriviLio.ValorCTe
Imports BriviLio.ValorCTe.Model
Imports DFe.Utils
Imports System.IO
''' <summary>
''' Instances can be created only inside the assembly. Each one passes its BancoDeDados to every
''' object it creates (clones, people, cities, services, NF-e links, CFOP), so all of them run on
''' one handle.
''' </summary>
Public Class CTeBO

	Private _conexao As System.Data.Common.DbConnection
	Private _cdCfop As Integer
	Private _cdCidadeFim As Integer
	Private _cdCidadeInicio As Integer
	Private _cdPessoaDestinatario As Integer
	Private _cdPessoaEmitente As Integer
	Private _cdPessoaExpedidor As Integer
	Private _cdPessoaRecebedor As Integer
	Private _cdPessoaRemetente As Integer
	Private _cdPessoaSeguradora As Integer
	Private _cdPessoaUsuaria As Integer
	Private _cdTipoCTe As Integer
	Private _dsChaveCTe As String
	Private _dsClienteRetira As String
	Private _dsCst As String
	Private _dsInformacoesComplmentares As String
	Private _dsOutrasCaracteristicasDaCarga As String
	Private _dsProdutoPredominante As String
	Private _dsProtocoloCTe As String
	''' <summary>
	''' Date fields use Date.MinValue, which is what Nothing means for Date, as "not set". _validar
	''' tests DtPrevistaEntrega and HrEmissao against Nothing, so a MinValue date counts as missing.
	''' </summary>
	Private _dtPrevistaEntrega As Date
	Private _hrEmissao As Date
	Private _icClienteRetira As Boolean
	Private _icSincronizado As Boolean
	Private _noCTe As Integer
	Private _noModal As Integer
	Private _noModelo As Integer
	Private _noSerie As Integer
	''' <summary>
	''' _validar checks _noStatusCTe, _noTipoCTe, _noTomador and _noUnidadeMedida against -1 rather
	''' than Nothing, because 0 is a usable value for them. For _noTomador, 0 selects the remetente
	''' as payer in _enviarParaSefaz.
	''' </summary>
	Private _noStatusCTe As Integer
	Private _noTipoCTe As Integer
	Private _noTipoEmissao As Integer
	Private _noTipoMedida As Integer
	Private _noTipoMedida1 As Integer
	Private _noTomador As Integer
	Private _noUnidadeMedida As Integer
	Private _qtCarga As Decimal
	Private _qtPesoCarga As Decimal
	Private _qtVolume As Integer
	Private _txIcms As Decimal
	Private _txReducaoBaseCalculo As Decimal
	Private _vlBaseCalculoICMS As Decimal
	Private _vlCredito As Decimal
	Private _vlFrete As Decimal
	Private _vlIcms As Decimal
	Private _vlReceber As Decimal
	Private _vlTotalCarga As Decimal
	Private _dsStatusCTe As String
	Private _nmPessoaEmitente As String
	Private _nmPessoaRemetente As String
	Private _nmPessoaExpedidor As String
	Private _nmPessoaRecebedor As String
	Private _nmPessoaDestinatario As String
	Private _nmPessoaTomador As String
	''' <summary>
	''' Holds the raw XML bytes. The DsXML setter does not raise the change flag, and _objetoEIgual
	''' compares the bytes by content rather than by reference.
	''' </summary>
	Private _DsXML As Byte()
	Private _nocCT As Integer
	Private _cdContaAReceber As Integer
	Private _cdPessoaTomador As Integer
	''' <summary>
	''' Version marker loaded with the row. _validar compares it with the stored value before an
	''' update. It is neither cloned nor compared by _objetoEIgual.
	''' </summary>
	Private _noCheckSum As Integer
	''' <summary>
	''' In _salvar this decides whether to insert, update or ask the database first. In _validar it
	''' decides whether the checksum test runs.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	''' <summary>
	''' While this is True, _validar returns at once, so inserts and updates made in that state skip
	''' every rule.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Each change-detecting setter raises this when a value actually changes, and _consultar
	''' clears it at the end. FoiAtualizado therefore reports edits made since the last load.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	''' <summary>
	''' Holds the Contexto.IdConexao value that the cached related objects belong to. It starts at
	''' 0, so on the first lookup it takes the current id while the caches are still empty.
	''' </summary>
	Private _idConexaoCarregada As Integer
#Region " Objetos Internos "
	''' <summary>
	''' Caches for the _obterPessoa* and _obterCidade* methods, filled on demand. Each one is
	''' re-read when its code no longer matches the property it mirrors, or when a refresh is
	''' requested.
	''' </summary>
	Friend _PessoaEmitenteBO As PessoaBO
	Friend _PessoaRemetenteBO As PessoaBO
	Friend _PessoaExpedidorBO As PessoaBO
	Friend _PessoaRecebedorBO As PessoaBO
	Friend _PessoaDestinatarioBO As PessoaBO
	Friend _CidadeInicioBO As CidadeBO
	Friend _CidadeFimBO As CidadeBO
#End Region


	''' <summary>
	''' Stores only the shared database handle. No field is loaded here, so _consultar or the
	''' setters must fill the row before it is used.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	''' <summary>
	''' Resets the row data to type defaults (0, empty string, MinValue, Nothing). It does not touch
	''' the change flag, the edit mode, the sync flag, DsJustificativa, IcNaoValidarCampo or the
	''' cached related objects.
	''' </summary>
	Public Sub Limpar()
		_cdCfop = Nothing
		_cdCidadeFim = Nothing
		_cdCidadeInicio = Nothing
		_cdPessoaDestinatario = Nothing
		_cdPessoaEmitente = Nothing
		_cdPessoaExpedidor = Nothing
		_cdPessoaRecebedor = Nothing
		_cdPessoaRemetente = Nothing
		_cdPessoaSeguradora = Nothing
		_cdPessoaUsuaria = Nothing
		_cdTipoCTe = Nothing
		_dsChaveCTe = String.Empty
		_dsClienteRetira = String.Empty
		_dsCst = String.Empty
		_dsInformacoesComplmentares = String.Empty
		_dsMotivoRejeicao = String.Empty
		_dsOutrasCaracteristicasDaCarga = String.Empty
		_dsProdutoPredominante = String.Empty
		_dsProtocoloCTe = String.Empty
		_dtPrevistaEntrega = Nothing
		_hrEmissao = Nothing
		_icClienteRetira = Nothing
		_icSincronizado = Nothing
		_noCTe = Nothing
		_noModal = Nothing
		_noModelo = Nothing
		_noSerie = Nothing
		_noStatusCTe = Nothing
		_noTipoCTe = Nothing
		_noTipoEmissao = Nothing
		_noTipoMedida = Nothing
		_noTipoMedida1 = Nothing
		_noTomador = Nothing
		_noUnidadeMedida = Nothing
		_qtCarga = Nothing
		_qtPesoCarga = Nothing
		_qtVolume = Nothing
		_txIcms = Nothing
		_txReducaoBaseCalculo = Nothing
		_vlBaseCalculoICMS = Nothing
		_vlCredito = Nothing
		_vlFrete = Nothing
		_vlIcms = Nothing
		_vlReceber = Nothing
		_vlTotalCarga = Nothing
		_dsStatusCTe = String.Empty
		_nmPessoaEmitente = String.Empty
		_nmPessoaRemetente = String.Empty
		_nmPessoaExpedidor = String.Empty
		_nmPessoaRecebedor = String.Empty
		_nmPessoaDestinatario = String.Empty
		_nmPessoaTomador = String.Empty
		_DsXML = Nothing
		_nocCT = Nothing
		_cdContaAReceber = Nothing
		_cdPessoaTomador = Nothing
		_noCheckSum = Nothing
	End Sub

	''' <summary>
	''' Returns True when any change-detecting setter has changed a value since construction or the
	''' last _consultar. DsXML, NoCheckSum, NoEdicaoObjeto, IcSincronizando and DsJustificativa
	''' never set the flag, and neither does Limpar.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
		Return _icFoiAtualizado
	End Function
	''' <summary>
	''' Replaces the handle used by later loads, saves and newly created objects. Related objects
	''' already in the caches are not rebuilt here.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
''' <summary>
''' Every change-tracked property follows this shape: the setter writes the value and raises
''' _icFoiAtualizado only when the new value differs. Assigning the same value, as _consultar does
''' for unchanged columns, leaves the flag alone.
''' </summary>
Public Property CdCfop() As Integer
	Get
		Return _cdCfop
	End Get
	Set(ByVal value As Integer)
		If _cdCfop <> value Then
			_cdCfop = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdCidadeFim() As Integer
	Get
		Return _cdCidadeFim
	End Get
	Set(ByVal value As Integer)
		If _cdCidadeFim <> value Then
			_cdCidadeFim = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdCidadeInicio() As Integer
	Get
		Return _cdCidadeInicio
	End Get
	Set(ByVal value As Integer)
		If _cdCidadeInicio <> value Then
			_cdCidadeInicio = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaDestinatario() As Integer
	Get
		Return _cdPessoaDestinatario
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaDestinatario <> value Then
			_cdPessoaDestinatario = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaEmitente() As Integer
	Get
		Return _cdPessoaEmitente
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaEmitente <> value Then
			_cdPessoaEmitente = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaExpedidor() As Integer
	Get
		Return _cdPessoaExpedidor
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaExpedidor <> value Then
			_cdPessoaExpedidor = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaRecebedor() As Integer
	Get
		Return _cdPessoaRecebedor
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaRecebedor <> value Then
			_cdPessoaRecebedor = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaRemetente() As Integer
	Get
		Return _cdPessoaRemetente
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaRemetente <> value Then
			_cdPessoaRemetente = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaSeguradora() As Integer
	Get
		Return _cdPessoaSeguradora
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaSeguradora <> value Then
			_cdPessoaSeguradora = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaUsuaria() As Integer
	Get
		Return _cdPessoaUsuaria
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaUsuaria <> value Then
			_cdPessoaUsuaria = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdTipoCTe() As Integer
	Get
		Return _cdTipoCTe
	End Get
	Set(ByVal value As Integer)
		If _cdTipoCTe <> value Then
			_cdTipoCTe = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' For String properties, VB's &lt;&gt; treats Nothing and "" as equal. Replacing Nothing with an
''' empty string, or the reverse, is therefore not counted as a change.
''' </summary>
Public Property DsChaveCTe() As String
	Get
		Return _dsChaveCTe
	End Get
	Set(ByVal value As String)
		If _dsChaveCTe <> value Then
			_dsChaveCTe = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property DsClienteRetira() As String
	Get
		Return _dsClienteRetira
	End Get
	Set(ByVal value As String)
		If _dsClienteRetira <> value Then
			_dsClienteRetira = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property DsCst() As String
	Get
		Return _dsCst
	End Get
	Set(ByVal value As String)
		If _dsCst <> value Then
			_dsCst = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property DsInformacoesComplmentares() As String
	Get
		Return _dsInformacoesComplmentares
	End Get
	Set(ByVal value As String)
		If _dsInformacoesComplmentares <> value Then
			_dsInformacoesComplmentares = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property DsOutrasCaracteristicasDaCarga() As String
	Get
		Return _dsOutrasCaracteristicasDaCarga
	End Get
	Set(ByVal value As String)
		If _dsOutrasCaracteristicasDaCarga <> value Then
			_dsOutrasCaracteristicasDaCarga = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property DsProdutoPredominante() As String
	Get
		Return _dsProdutoPredominante
	End Get
	Set(ByVal value As String)
		If _dsProdutoPredominante <> value Then
			_dsProdutoPredominante = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property DsProtocoloCTe() As String
	Get
		Return _dsProtocoloCTe
	End Get
	Set(ByVal value As String)
		If _dsProtocoloCTe <> value Then
			_dsProtocoloCTe = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' The comparison uses the full Date, so a change in the time of day alone still raises the flag.
''' </summary>
Public Property DtPrevistaEntrega() As Date
	Get
		Return _dtPrevistaEntrega
	End Get
	Set(ByVal value As Date)
		If _dtPrevistaEntrega <> value Then
			_dtPrevistaEntrega = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property HrEmissao() As Date
	Get
		Return _hrEmissao
	End Get
	Set(ByVal value As Date)
		If _hrEmissao <> value Then
			_hrEmissao = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property IcClienteRetira() As Boolean
	Get
		Return _icClienteRetira
	End Get
	Set(ByVal value As Boolean)
		If _icClienteRetira <> value Then
			_icClienteRetira = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property IcSincronizado() As Boolean
	Get
		Return _icSincronizado
	End Get
	Set(ByVal value As Boolean)
		If _icSincronizado <> value Then
			_icSincronizado = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoCTe() As Integer
	Get
		Return _noCTe
	End Get
	Set(ByVal value As Integer)
		If _noCTe <> value Then
			_noCTe = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoModal() As Integer
	Get
		Return _noModal
	End Get
	Set(ByVal value As Integer)
		If _noModal <> value Then
			_noModal = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoModelo() As Integer
	Get
		Return _noModelo
	End Get
	Set(ByVal value As Integer)
		If _noModelo <> value Then
			_noModelo = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoSerie() As Integer
	Get
		Return _noSerie
	End Get
	Set(ByVal value As Integer)
		If _noSerie <> value Then
			_noSerie = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoStatusCTe() As Integer
	Get
		Return _noStatusCTe
	End Get
	Set(ByVal value As Integer)
		If _noStatusCTe <> value Then
			_noStatusCTe = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoTipoCTe() As Integer
	Get
		Return _noTipoCTe
	End Get
	Set(ByVal value As Integer)
		If _noTipoCTe <> value Then
			_noTipoCTe = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoTipoEmissao() As Integer
	Get
		Return _noTipoEmissao
	End Get
	Set(ByVal value As Integer)
		If _noTipoEmissao <> value Then
			_noTipoEmissao = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoTipoMedida() As Integer
	Get
		Return _noTipoMedida
	End Get
	Set(ByVal value As Integer)
		If _noTipoMedida <> value Then
			_noTipoMedida = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoTipoMedida1() As Integer
	Get
		Return _noTipoMedida1
	End Get
	Set(ByVal value As Integer)
		If _noTipoMedida1 <> value Then
			_noTipoMedida1 = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoTomador() As Integer
	Get
		Return _noTomador
	End Get
	Set(ByVal value As Integer)
		If _noTomador <> value Then
			_noTomador = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NoUnidadeMedida() As Integer
	Get
		Return _noUnidadeMedida
	End Get
	Set(ByVal value As Integer)
		If _noUnidadeMedida <> value Then
			_noUnidadeMedida = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property QtCarga() As Decimal
	Get
		Return _qtCarga
	End Get
	Set(ByVal value As Decimal)
		If _qtCarga <> value Then
			_qtCarga = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property QtPesoCarga() As Decimal
	Get
		Return _qtPesoCarga
	End Get
	Set(ByVal value As Decimal)
		If _qtPesoCarga <> value Then
			_qtPesoCarga = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property QtVolume() As Integer
	Get
		Return _qtVolume
	End Get
	Set(ByVal value As Integer)
		If _qtVolume <> value Then
			_qtVolume = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property TxIcms() As Decimal
	Get
		Return _txIcms
	End Get
	Set(ByVal value As Decimal)
		If _txIcms <> value Then
			_txIcms = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property TxReducaoBaseCalculo() As Decimal
	Get
		Return _txReducaoBaseCalculo
	End Get
	Set(ByVal value As Decimal)
		If _txReducaoBaseCalculo <> value Then
			_txReducaoBaseCalculo = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property VlBaseCalculoICMS() As Decimal
	Get
		Return _vlBaseCalculoICMS
	End Get
	Set(ByVal value As Decimal)
		If _vlBaseCalculoICMS <> value Then
			_vlBaseCalculoICMS = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property VlCredito() As Decimal
	Get
		Return _vlCredito
	End Get
	Set(ByVal value As Decimal)
		If _vlCredito <> value Then
			_vlCredito = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property VlFrete() As Decimal
	Get
		Return _vlFrete
	End Get
	Set(ByVal value As Decimal)
		If _vlFrete <> value Then
			_vlFrete = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property VlIcms() As Decimal
	Get
		Return _vlIcms
	End Get
	Set(ByVal value As Decimal)
		If _vlIcms <> value Then
			_vlIcms = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property VlReceber() As Decimal
	Get
		Return _vlReceber
	End Get
	Set(ByVal value As Decimal)
		If _vlReceber <> value Then
			_vlReceber = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property VlTotalCarga() As Decimal
	Get
		Return _vlTotalCarga
	End Get
	Set(ByVal value As Decimal)
		If _vlTotalCarga <> value Then
			_vlTotalCarga = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property DsStatusCTe() As String
	Get
		Return _dsStatusCTe
	End Get
	Set(ByVal value As String)
		If _dsStatusCTe <> value Then
			_dsStatusCTe = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NmPessoaEmitente() As String
	Get
		Return _nmPessoaEmitente
	End Get
	Set(ByVal value As String)
		If _nmPessoaEmitente <> value Then
			_nmPessoaEmitente = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NmPessoaRemetente() As String
	Get
		Return _nmPessoaRemetente
	End Get
	Set(ByVal value As String)
		If _nmPessoaRemetente <> value Then
			_nmPessoaRemetente = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NmPessoaExpedidor() As String
	Get
		Return _nmPessoaExpedidor
	End Get
	Set(ByVal value As String)
		If _nmPessoaExpedidor <> value Then
			_nmPessoaExpedidor = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NmPessoaRecebedor() As String
	Get
		Return _nmPessoaRecebedor
	End Get
	Set(ByVal value As String)
		If _nmPessoaRecebedor <> value Then
			_nmPessoaRecebedor = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NmPessoaDestinatario() As String
	Get
		Return _nmPessoaDestinatario
	End Get
	Set(ByVal value As String)
		If _nmPessoaDestinatario <> value Then
			_nmPessoaDestinatario = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property NmPessoaTomador() As String
	Get
		Return _nmPessoaTomador
	End Get
	Set(ByVal value As String)
		If _nmPessoaTomador <> value Then
			_nmPessoaTomador = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' There is no change test here, so assigning the XML bytes never raises _icFoiAtualizado. The
''' array reference is stored as given, so later edits to the caller's array show through.
''' </summary>
Public Property DsXML() As Byte()
	Get
		Return _DsXML
	End Get
	Set(ByVal value As Byte())
		_DsXML = value
	End Set
End Property
Public Property NocCT() As Integer
	Get
		Return _nocCT
	End Get
	Set(ByVal value As Integer)
		If _nocCT <> value Then
			_nocCT = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdContaAReceber() As Integer
	Get
		Return _cdContaAReceber
	End Get
	Set(ByVal value As Integer)
		If _cdContaAReceber <> value Then
			_cdContaAReceber = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
Public Property CdPessoaTomador() As Integer
	Get
		Return _cdPessoaTomador
	End Get
	Set(ByVal value As Integer)
		If _cdPessoaTomador <> value Then
			_cdPessoaTomador = value
			_icFoiAtualizado = True
		End If
	End Set
End Property
''' <summary>
''' Not change-tracked. Apart from _consultar, which loads it, its only reader in this class is the
''' stale-update check in _validar.
''' </summary>
Public Property NoCheckSum() As Integer
	Get
		Return _noCheckSum
	End Get
	Set(ByVal value As Integer)
		_noCheckSum = value
	End Set
End Property
''' <summary>
''' Not change-tracked and not set by _consultar, so callers must choose the mode explicitly before
''' _salvar or _validar read it.
''' </summary>
Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
	Get
		Return _noEdicaoObjeto
	End Get
	Set(ByVal value As Comum.Enumerador.TipoEdicao)
		_noEdicaoObjeto = value
	End Set
End Property
''' <summary>
''' Setting this to True makes _validar skip every rule for the next insert or update.
''' </summary>
Public Property IcSincronizando() As Boolean
	Get
		Return _icSincronizando
	End Get
	Set(ByVal value As Boolean)
		_icSincronizando = value
	End Set
End Property
''' <summary>
''' Read-only view of the shared handle; DefinirBDados is the way to replace it.
''' </summary>
Public ReadOnly Property BDados() As BancoDeDados
	Get
		Return _BDados
	End Get
End Property

''' <summary>
''' Fills this object from the row that matches the current key fields, reading it through the CTe
''' DAL reader. Null columns become 0, an empty string, MinValue or Nothing. The change flag is
''' cleared afterwards, so the object reads as unmodified.
''' </summary>
Friend Sub _consultar()
' If any of the four key parts equals 0 (what Nothing means for Integer), the load is aborted. A
' row numbered 0 therefore cannot be read this way.
If (Me.CdPessoaEmitente = Nothing Or Me.CdPessoaUsuaria = Nothing Or Me.CdTipoCTe = Nothing) Or Me.NoCTe = Nothing Then
	Throw New Exception("Erro na consulta da CTe, não foi informado o código para pesquisa")
End If

Dim dal As ICTeDAL = FabricaDeDados.FabricarCTeDAL()
Dim dr As Common.DbDataReader = Nothing
Try
	' Only the issuer, user, type and CT-e number come from this object. Every other positional
	' argument of the DAL query is a fixed literal: Nothing, an empty string, 0 or -1.
	dr = dal._consultar(BDados, Nothing, Nothing, Nothing, Me.CdPessoaEmitente, Nothing, Nothing, Nothing, Nothing, Me.CdPessoaUsuaria, Me.CdTipoCTe, "", "", Nothing, Nothing, Me.NoCTe, 0, 0, 0, -1, 0, 0, "")
	' Only the first returned row is read. If no row comes back, every field keeps its previous
	' value, but the change flag is still cleared below.
	If dr.Read() Then
		' DBNull is tested first because assigning DBNull.Value to an Integer, Date or Decimal
		' property would fail the implicit conversion.
		If dr.Item("Cd_Cfop") IsNot DBNull.Value Then
			Me.CdCfop = dr.Item("Cd_Cfop")
		Else
			Me.CdCfop = Nothing
		End If

		If dr.Item("Cd_CidadeFim") IsNot DBNull.Value Then
			Me.CdCidadeFim = dr.Item("Cd_CidadeFim")
		Else
			Me.CdCidadeFim = Nothing
		End If

		If dr.Item("Cd_CidadeInicio") IsNot DBNull.Value Then
			Me.CdCidadeInicio = dr.Item("Cd_CidadeInicio")
		Else
			Me.CdCidadeInicio = Nothing
		End If

		If dr.Item("Cd_PessoaDestinatario") IsNot DBNull.Value Then
			Me.CdPessoaDestinatario = dr.Item("Cd_PessoaDestinatario")
		Else
			Me.CdPessoaDestinatario = Nothing
		End If

		If dr.Item("Cd_PessoaEmitente") IsNot DBNull.Value Then
			' The key columns are also written back through their setters, so the stored values
			' replace what the caller passed. Equal values leave the flag untouched.
			Me.CdPessoaEmitente = dr.Item("Cd_PessoaEmitente")
		Else
			Me.CdPessoaEmitente = Nothing
		End If

		If dr.Item("Cd_PessoaExpedidor") IsNot DBNull.Value Then
			Me.CdPessoaExpedidor = dr.Item("Cd_PessoaExpedidor")
		Else
			Me.CdPessoaExpedidor = Nothing
		End If

		If dr.Item("Cd_PessoaRecebedor") IsNot DBNull.Value Then
			Me.CdPessoaRecebedor = dr.Item("Cd_PessoaRecebedor")
		Else
			Me.CdPessoaRecebedor = Nothing
		End If

		If dr.Item("Cd_PessoaRemetente") IsNot DBNull.Value Then
			Me.CdPessoaRemetente = dr.Item("Cd_PessoaRemetente")
		Else
			Me.CdPessoaRemetente = Nothing
		End If

		If dr.Item("Cd_PessoaSeguradora") IsNot DBNull.Value Then
			Me.CdPessoaSeguradora = dr.Item("Cd_PessoaSeguradora")
		Else
			Me.CdPessoaSeguradora = Nothing
		End If

		If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
			Me.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
		Else
			Me.CdPessoaUsuaria = Nothing
		End If

		If dr.Item("Cd_TipoCTe") IsNot DBNull.Value Then
			Me.CdTipoCTe = dr.Item("Cd_TipoCTe")
		Else
			Me.CdTipoCTe = Nothing
		End If

		' String columns fall back to String.Empty. VB string comparison treats this the same as
		' Nothing, so both read as missing in _validar.
		If dr.Item("Ds_ChaveCTe") IsNot DBNull.Value Then
			Me.DsChaveCTe = dr.Item("Ds_ChaveCTe")
		Else
			Me.DsChaveCTe = String.Empty
		End If

		If dr.Item("Ds_ClienteRetira") IsNot DBNull.Value Then
			Me.DsClienteRetira = dr.Item("Ds_ClienteRetira")
		Else
			Me.DsClienteRetira = String.Empty
		End If

		If dr.Item("Ds_Cst") IsNot DBNull.Value Then
			Me.DsCst = dr.Item("Ds_Cst")
		Else
			Me.DsCst = String.Empty
		End If

		If dr.Item("Ds_InformacoesComplmentares") IsNot DBNull.Value Then
			Me.DsInformacoesComplmentares = dr.Item("Ds_InformacoesComplmentares")
		Else
			Me.DsInformacoesComplmentares = String.Empty
		End If

		If dr.Item("Ds_MotivoRejeicao") IsNot DBNull.Value Then
			Me.DsMotivoRejeicao = dr.Item("Ds_MotivoRejeicao")
		Else
			Me.DsMotivoRejeicao = String.Empty
		End If

		If dr.Item("Ds_OutrasCaracteristicasDaCarga") IsNot DBNull.Value Then
			Me.DsOutrasCaracteristicasDaCarga = dr.Item("Ds_OutrasCaracteristicasDaCarga")
		Else
			Me.DsOutrasCaracteristicasDaCarga = String.Empty
		End If

		If dr.Item("Ds_ProdutoPredominante") IsNot DBNull.Value Then
			Me.DsProdutoPredominante = dr.Item("Ds_ProdutoPredominante")
		Else
			Me.DsProdutoPredominante = String.Empty
		End If

		If dr.Item("Ds_ProtocoloCTe") IsNot DBNull.Value Then
			Me.DsProtocoloCTe = dr.Item("Ds_ProtocoloCTe")
		Else
			Me.DsProtocoloCTe = String.Empty
		End If

		If dr.Item("Dt_PrevistaEntrega") IsNot DBNull.Value Then
			Me.DtPrevistaEntrega = dr.Item("Dt_PrevistaEntrega")
		Else
			Me.DtPrevistaEntrega = Nothing
		End If

		If dr.Item("Hr_Emissao") IsNot DBNull.Value Then
			Me.HrEmissao = dr.Item("Hr_Emissao")
		Else
			Me.HrEmissao = Nothing
		End If

		If dr.Item("Ic_ClienteRetira") IsNot DBNull.Value Then
			Me.IcClienteRetira = dr.Item("Ic_ClienteRetira")
		Else
			Me.IcClienteRetira = Nothing
		End If

		If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
			Me.IcSincronizado = dr.Item("Ic_Sincronizado")
		Else
			Me.IcSincronizado = Nothing
		End If

		If dr.Item("No_CTe") IsNot DBNull.Value Then
			Me.NoCTe = dr.Item("No_CTe")
		Else
			Me.NoCTe = Nothing
		End If

		If dr.Item("No_Modal") IsNot DBNull.Value Then
			Me.NoModal = dr.Item("No_Modal")
		Else
			Me.NoModal = Nothing
		End If

		If dr.Item("No_Modelo") IsNot DBNull.Value Then
			Me.NoModelo = dr.Item("No_Modelo")
		Else
			Me.NoModelo = Nothing
		End If

		If dr.Item("No_Serie") IsNot DBNull.Value Then
			Me.NoSerie = dr.Item("No_Serie")
		Else
			Me.NoSerie = Nothing
		End If

		If dr.Item("No_StatusCTe") IsNot DBNull.Value Then
			Me.NoStatusCTe = dr.Item("No_StatusCTe")
		Else
			Me.NoStatusCTe = Nothing
		End If

		If dr.Item("No_TipoCTe") IsNot DBNull.Value Then
			Me.NoTipoCTe = dr.Item("No_TipoCTe")
		Else
			Me.NoTipoCTe = Nothing
		End If

		If dr.Item("No_TipoEmissao") IsNot DBNull.Value Then
			Me.NoTipoEmissao = dr.Item("No_TipoEmissao")
		Else
			Me.NoTipoEmissao = Nothing
		End If

		If dr.Item("No_TipoMedida") IsNot DBNull.Value Then
			Me.NoTipoMedida = dr.Item("No_TipoMedida")
		Else
			Me.NoTipoMedida = Nothing
		End If

		If dr.Item("No_TipoMedida1") IsNot DBNull.Value Then
			Me.NoTipoMedida1 = dr.Item("No_TipoMedida1")
		Else
			Me.NoTipoMedida1 = Nothing
		End If

		If dr.Item("No_Tomador") IsNot DBNull.Value Then
			Me.NoTomador = dr.Item("No_Tomador")
		Else
			Me.NoTomador = Nothing
		End If

		If dr.Item("No_UnidadeMedida") IsNot DBNull.Value Then
			Me.NoUnidadeMedida = dr.Item("No_UnidadeMedida")
		Else
			Me.NoUnidadeMedida = Nothing
		End If

		If dr.Item("Qt_Carga") IsNot DBNull.Value Then
			Me.QtCarga = dr.Item("Qt_Carga")
		Else
			Me.QtCarga = Nothing
		End If

		If dr.Item("Qt_PesoCarga") IsNot DBNull.Value Then
			Me.QtPesoCarga = dr.Item("Qt_PesoCarga")
		Else
			Me.QtPesoCarga = Nothing
		End If

		If dr.Item("Qt_Volume") IsNot DBNull.Value Then
			Me.QtVolume = dr.Item("Qt_Volume")
		Else
			Me.QtVolume = Nothing
		End If

		If dr.Item("Tx_Icms") IsNot DBNull.Value Then
			Me.TxIcms = dr.Item("Tx_Icms")
		Else
			Me.TxIcms = Nothing
		End If

		If dr.Item("Tx_ReducaoBaseCalculo") IsNot DBNull.Value Then
			Me.TxReducaoBaseCalculo = dr.Item("Tx_ReducaoBaseCalculo")
		Else
			Me.TxReducaoBaseCalculo = Nothing
		End If

		If dr.Item("Vl_BaseCalculoICMS") IsNot DBNull.Value Then
			Me.VlBaseCalculoICMS = dr.Item("Vl_BaseCalculoICMS")
		Else
			Me.VlBaseCalculoICMS = Nothing
		End If

		If dr.Item("Vl_Credito") IsNot DBNull.Value Then
			Me.VlCredito = dr.Item("Vl_Credito")
		Else
			Me.VlCredito = Nothing
		End If

		If dr.Item("Vl_Frete") IsNot DBNull.Value Then
			Me.VlFrete = dr.Item("Vl_Frete")
		Else
			Me.VlFrete = Nothing
		End If

		If dr.Item("Vl_Icms") IsNot DBNull.Value Then
			Me.VlIcms = dr.Item("Vl_Icms")
		Else
			Me.VlIcms = Nothing
		End If

		If dr.Item("Vl_Receber") IsNot DBNull.Value Then
			Me.VlReceber = dr.Item("Vl_Receber")
		Else
			Me.VlReceber = Nothing
		End If

		If dr.Item("Vl_TotalCarga") IsNot DBNull.Value Then
			Me.VlTotalCarga = dr.Item("Vl_TotalCarga")
		Else
			Me.VlTotalCarga = Nothing
		End If

		If dr.Item("Ds_StatusCTe") IsNot DBNull.Value Then
			Me.DsStatusCTe = dr.Item("Ds_StatusCTe")
		Else
			Me.DsStatusCTe = String.Empty
		End If

		If dr.Item("Nm_PessoaEmitente") IsNot DBNull.Value Then
			Me.NmPessoaEmitente = dr.Item("Nm_PessoaEmitente")
		Else
			Me.NmPessoaEmitente = String.Empty
		End If

		If dr.Item("Nm_PessoaRemetente") IsNot DBNull.Value Then
			Me.NmPessoaRemetente = dr.Item("Nm_PessoaRemetente")
		Else
			Me.NmPessoaRemetente = String.Empty
		End If

		If dr.Item("Nm_PessoaExpedidor") IsNot DBNull.Value Then
			Me.NmPessoaExpedidor = dr.Item("Nm_PessoaExpedidor")
		Else
			Me.NmPessoaExpedidor = String.Empty
		End If

		If dr.Item("Nm_PessoaRecebedor") IsNot DBNull.Value Then
			Me.NmPessoaRecebedor = dr.Item("Nm_PessoaRecebedor")
		Else
			Me.NmPessoaRecebedor = String.Empty
		End If

		If dr.Item("Nm_PessoaDestinatario") IsNot DBNull.Value Then
			Me.NmPessoaDestinatario = dr.Item("Nm_PessoaDestinatario")
		Else
			Me.NmPessoaDestinatario = String.Empty
		End If

		If dr.Item("Nm_PessoaTomador") IsNot DBNull.Value Then
			Me.NmPessoaTomador = dr.Item("Nm_PessoaTomador")
		Else
			Me.NmPessoaTomador = String.Empty
		End If

		' The XML column arrives as a byte array, and the property stores that array without
		' copying it.
		If dr.Item("Ds_XML") IsNot DBNull.Value Then
			Me.DsXML = dr.Item("Ds_XML")
		Else
			Me.DsXML = Nothing
		End If

		If dr.Item("No_cCT") IsNot DBNull.Value Then
			Me.NocCT = dr.Item("No_cCT")
		Else
			Me.NocCT = Nothing
		End If

		If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
			Me.CdContaAReceber = dr.Item("Cd_ContaAReceber")
		Else
			Me.CdContaAReceber = Nothing
		End If

		If dr.Item("Cd_PessoaTomador") IsNot DBNull.Value Then
			Me.CdPessoaTomador = dr.Item("Cd_PessoaTomador")
		Else
			Me.CdPessoaTomador = Nothing
		End If

		If dr.Item("No_CheckSum") IsNot DBNull.Value Then
			Me.NoCheckSum = dr.Item("No_CheckSum")
		Else
			Me.NoCheckSum = String.Empty
		End If

	End If
	' Cleared after the load, because the setter calls above raise the flag for every column that
	' differs. Without this line, a freshly loaded object would read as edited.
	_icFoiAtualizado = False
	Catch ex As Exception
		Throw ex
	Finally
	' Closes the reader on every path, including when a column read throws.
	If dr IsNot Nothing Then dr.Close()
End Try
End Sub

	''' <summary>
	''' Saves the object according to NoEdicaoObjeto. Inclusao always inserts and Alteracao always
	''' updates. Any other value asks the DAL whether the four-part key exists, then updates or
	''' inserts accordingly.
	''' </summary>
	Friend Sub _salvar()
		Try
			If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
				Me._incluir()
			ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
				Me._alterar()
			Else
				Dim dal As ICTeDAL = FabricaDeDados.FabricarCTeDAL()
				' Existence is checked by issuer, user, type and number. If the row is not found,
				' _incluir draws a number when NoCTe is still 0.
				If dal._existe(Me.BDados, Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.NoCTe) Then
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
	''' Inserts the row and returns its CT-e number, which may have been assigned inside this
	''' method.
	''' </summary>
	Friend Function _incluir() As Integer
		Try
			Dim dal As ICTeDAL = FabricaDeDados.FabricarCTeDAL()
			' A number of 0 means none was chosen, so the DAL supplies one for this user and CT-e
			' type. This must happen before validation, or the NoCTe rule would fail.
			If Me.NoCTe = Nothing Then Me.NoCTe = Me._consultarIdentificadorCTe(dal, Me.CdPessoaUsuaria, Me.CdTipoCTe)
			' If any rule is broken, validation throws one ErroValidacaoException listing every
			' broken rule, and nothing is written.
			Me._validar()
			dal._incluir(Me.BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
		Return Me.NoCTe
	End Function

	''' <summary>
	''' Updates the row only when it differs from what is stored. Validation runs first, so a stale
	''' checksum or a broken rule stops the call even when nothing changed.
	''' </summary>
	Friend Function _alterar()
		Try
			Me._validar()

			Dim dal As ICTeDAL = FabricaDeDados.FabricarCTeDAL()
			' This costs an extra read: the stored row is loaded into a clone and compared field
			' by field. No write is sent when the two match.
			If Me._registroFoiAlterado() Then
				dal._alterar(Me.BDados, Me)
			End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Deletes by the four-part key alone. Nothing is validated, and the in-memory fields stay as
	''' they were.
	''' </summary>
	Friend Sub _excluir()
		Try
			Dim dal As ICTeDAL = FabricaDeDados.FabricarCTeDAL()
			dal._excluir(Me.BDados, Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.NoCTe)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Clones the key and content fields, reloads the clone from the database, and returns True
	''' when any compared field differs from this object.
	''' </summary>
	Friend Function _registroFoiAlterado() As Boolean
		Dim objTemp As CTeBO = Me._clonarObjeto()
		' The clone carries this object's key, so _consultar loads the stored row over it. If no
		' row exists, the clone keeps the copied values, compares equal, and the caller skips the
		' write.
		objTemp._consultar()
		Return Not Me._objetoEIgual(objTemp)
	End Function

	''' <summary>
	''' Builds a new object on the same handle and copies the persisted content fields through the
	''' setters. It does not copy the names, status text, checksum, edit mode, sync flag,
	''' justification or IcNaoValidarCampo.
	''' </summary>
	Friend Function _clonarObjeto() As CTeBO
		Dim objTemp As New CTeBO(Me.BDados)
		With objTemp
			.CdCfop = Me.CdCfop
			.CdCidadeFim = Me.CdCidadeFim
			.CdCidadeInicio = Me.CdCidadeInicio
			.CdPessoaDestinatario = Me.CdPessoaDestinatario
			.CdPessoaEmitente = Me.CdPessoaEmitente
			.CdPessoaExpedidor = Me.CdPessoaExpedidor
			.CdPessoaRecebedor = Me.CdPessoaRecebedor
			.CdPessoaRemetente = Me.CdPessoaRemetente
			.CdPessoaSeguradora = Me.CdPessoaSeguradora
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.CdTipoCTe = Me.CdTipoCTe
			.DsChaveCTe = Me.DsChaveCTe
			.DsClienteRetira = Me.DsClienteRetira
			.DsCst = Me.DsCst
			.DsInformacoesComplmentares = Me.DsInformacoesComplmentares
			.DsMotivoRejeicao = Me.DsMotivoRejeicao
			.DsOutrasCaracteristicasDaCarga = Me.DsOutrasCaracteristicasDaCarga
			.DsProdutoPredominante = Me.DsProdutoPredominante
			.DsProtocoloCTe = Me.DsProtocoloCTe
			.DtPrevistaEntrega = Me.DtPrevistaEntrega
			.HrEmissao = Me.HrEmissao
			.IcClienteRetira = Me.IcClienteRetira
			.IcSincronizado = Me.IcSincronizado
			.NoCTe = Me.NoCTe
			.NoModal = Me.NoModal
			.NoModelo = Me.NoModelo
			.NoSerie = Me.NoSerie
			.NoStatusCTe = Me.NoStatusCTe
			.NoTipoCTe = Me.NoTipoCTe
			.NoTipoEmissao = Me.NoTipoEmissao
			.NoTipoMedida = Me.NoTipoMedida
			.NoTipoMedida1 = Me.NoTipoMedida1
			.NoTomador = Me.NoTomador
			.NoUnidadeMedida = Me.NoUnidadeMedida
			.QtCarga = Me.QtCarga
			.QtPesoCarga = Me.QtPesoCarga
			.QtVolume = Me.QtVolume
			.TxIcms = Me.TxIcms
			.TxReducaoBaseCalculo = Me.TxReducaoBaseCalculo
			.VlBaseCalculoICMS = Me.VlBaseCalculoICMS
			.VlCredito = Me.VlCredito
			.VlFrete = Me.VlFrete
			.VlIcms = Me.VlIcms
			.VlReceber = Me.VlReceber
			.VlTotalCarga = Me.VlTotalCarga
			.NocCT = Me.NocCT
			.CdContaAReceber = Me.CdContaAReceber
			.CdPessoaTomador = Me.CdPessoaTomador
			' The clone shares this object's byte array instead of receiving a copy of it.
			.DsXML = Me.DsXML
		End With
		Return objTemp
	End Function

	''' <summary>
	''' Compares exactly the fields that _clonarObjeto copies, so differences in display names,
	''' status text or checksum never count as a change. Returns False at the first mismatch.
	''' </summary>
	Friend Function _objetoEIgual(ByVal CTeBO As CTeBO) As Boolean
		With CTeBO
			If .CdCfop <> Me.CdCfop Then Return False
			If .CdCidadeFim <> Me.CdCidadeFim Then Return False
			If .CdCidadeInicio <> Me.CdCidadeInicio Then Return False
			If .CdPessoaDestinatario <> Me.CdPessoaDestinatario Then Return False
			If .CdPessoaEmitente <> Me.CdPessoaEmitente Then Return False
			If .CdPessoaExpedidor <> Me.CdPessoaExpedidor Then Return False
			If .CdPessoaRecebedor <> Me.CdPessoaRecebedor Then Return False
			If .CdPessoaRemetente <> Me.CdPessoaRemetente Then Return False
			If .CdPessoaSeguradora <> Me.CdPessoaSeguradora Then Return False
			If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
			If .CdTipoCTe <> Me.CdTipoCTe Then Return False
			' String tests use VB's <>, so Nothing on one side and "" on the other compare equal
			' and do not force an update.
			If .DsChaveCTe <> Me.DsChaveCTe Then Return False
			If .DsClienteRetira <> Me.DsClienteRetira Then Return False
			If .DsCst <> Me.DsCst Then Return False
			If .DsInformacoesComplmentares <> Me.DsInformacoesComplmentares Then Return False
			If .DsMotivoRejeicao <> Me.DsMotivoRejeicao Then Return False
			If .DsOutrasCaracteristicasDaCarga <> Me.DsOutrasCaracteristicasDaCarga Then Return False
			If .DsProdutoPredominante <> Me.DsProdutoPredominante Then Return False
			If .DsProtocoloCTe <> Me.DsProtocoloCTe Then Return False
			If .DtPrevistaEntrega <> Me.DtPrevistaEntrega Then Return False
			If .HrEmissao <> Me.HrEmissao Then Return False
			If .IcClienteRetira <> Me.IcClienteRetira Then Return False
			If .IcSincronizado <> Me.IcSincronizado Then Return False
			If .NoCTe <> Me.NoCTe Then Return False
			If .NoModal <> Me.NoModal Then Return False
			If .NoModelo <> Me.NoModelo Then Return False
			If .NoSerie <> Me.NoSerie Then Return False
			If .NoStatusCTe <> Me.NoStatusCTe Then Return False
			If .NoTipoCTe <> Me.NoTipoCTe Then Return False
			If .NoTipoEmissao <> Me.NoTipoEmissao Then Return False
			If .NoTipoMedida <> Me.NoTipoMedida Then Return False
			If .NoTipoMedida1 <> Me.NoTipoMedida1 Then Return False
			If .NoTomador <> Me.NoTomador Then Return False
			If .NoUnidadeMedida <> Me.NoUnidadeMedida Then Return False
			If .QtCarga <> Me.QtCarga Then Return False
			If .QtPesoCarga <> Me.QtPesoCarga Then Return False
			If .QtVolume <> Me.QtVolume Then Return False
			If .TxIcms <> Me.TxIcms Then Return False
			If .TxReducaoBaseCalculo <> Me.TxReducaoBaseCalculo Then Return False
			If .VlBaseCalculoICMS <> Me.VlBaseCalculoICMS Then Return False
			If .VlCredito <> Me.VlCredito Then Return False
			If .VlFrete <> Me.VlFrete Then Return False
			If .VlIcms <> Me.VlIcms Then Return False
			If .VlReceber <> Me.VlReceber Then Return False
			If .VlTotalCarga <> Me.VlTotalCarga Then Return False
			If .NocCT <> Me.NocCT Then Return False
			If .CdContaAReceber <> Me.CdContaAReceber Then Return False
			If .CdPessoaTomador <> Me.CdPessoaTomador Then Return False
			' Both arrays Nothing counts as equal, and exactly one Nothing counts as different.
			' Otherwise SequenceEqual compares the bytes, so two distinct arrays with the same
			' content are equal.
			If .DsXML Is Nothing And Me.DsXML Is Nothing Then
			Else
				If .DsXML Is Nothing OrElse Me.DsXML Is Nothing Then Return False
				If Not .DsXML.SequenceEqual(Me.DsXML) Then Return False
			End If

		End With
		Return True
	End Function

	''' <summary>
	''' Asks the DAL for a CT-e number for the given user and type, on this object's handle. ByRef
	''' only passes the caller's DAL instance along.
	''' </summary>
	Private Function _consultarIdentificadorCTe(ByRef dal As ICTeDAL, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer) As Integer
		Return dal._consultarIdentificador(Me.BDados, CdPessoaUsuaria, CdTipoCTe)
	End Function

	''' <summary>
	''' Drops every cached related object when the context has switched to another connection id, so
	''' objects loaded under a previous id are never returned. It then records the current id.
	''' </summary>
	Private Sub _descartarObjetosDeOutraConexao()
		If Me._idConexaoCarregada <> Contexto.IdConexao Then
			Me._PessoaEmitenteBO = Nothing
			Me._PessoaRemetenteBO = Nothing
			Me._PessoaExpedidorBO = Nothing
			Me._PessoaRecebedorBO = Nothing
			Me._PessoaDestinatarioBO = Nothing
			Me._CidadeInicioBO = Nothing
			Me._CidadeFimBO = Nothing
			Me._idConexaoCarregada = Contexto.IdConexao
		End If
	End Sub

	''' <summary>
	''' Each public lookup opens the connection, delegates to the matching _obter* method and closes
	''' the connection in Finally, so a failed lookup still releases it. Pass IcRefresh True to
	''' force a reload from the database.
	''' </summary>
	Public Function PessoaEmitente(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Try
			BDados.AbrirConexao()
			Return Me._obterPessoaEmitente(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	Public Function PessoaRemetente(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Try
			BDados.AbrirConexao()
			Return Me._obterPessoaRemetente(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	Public Function PessoaExpedidor(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Try
			BDados.AbrirConexao()
			Return Me._obterPessoaExpedidor(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	Public Function PessoaRecebedor(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Try
			BDados.AbrirConexao()
			Return Me._obterPessoaRecebedor(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	Public Function PessoaDestinatario(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Try
			BDados.AbrirConexao()
			Return Me._obterPessoaDestinatario(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	Public Function CidadeInicio(Optional ByVal IcRefresh As Boolean = False) As CidadeBO
		Try
			BDados.AbrirConexao()
			Return Me._obterCidadeInicio(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	Public Function CidadeFim(Optional ByVal IcRefresh As Boolean = False) As CidadeBO
		Try
			BDados.AbrirConexao()
			Return Me._obterCidadeFim(IcRefresh)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' The same open-and-close wrapper, here around _consultarServicoCTe. Each filter that is left
	''' out becomes 0, because Nothing is 0 for Integer.
	''' </summary>
	Public Function ConsultarServicoCTe(Optional ByVal CdPessoaEmitente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdServicoTransporte As Integer = Nothing, Optional ByVal CdTipoCTe As Integer = Nothing, Optional ByVal NoCTe As Integer = Nothing) As List(Of ServicoCTeBO)
		Try
			BDados.AbrirConexao()
			Return Me._consultarServicoCTe(CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe)
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Returns the cached issuer person, reloading it when its code differs from CdPessoaEmitente
	''' or when IcRefresh is True. Example: the cache holds person 10 and CdPessoaEmitente becomes
	''' 12, so the cache is re-read with code 12.
	''' </summary>
	Friend Function _obterPessoaEmitente(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Me._descartarObjetosDeOutraConexao()
		If Me._PessoaEmitenteBO Is Nothing Then
			Me._PessoaEmitenteBO = New PessoaBO(Me.BDados)
		End If
		' A code of 0 cannot be looked up, so the method throws with the property name in the
		' message instead of querying.
		If Me.CdPessoaEmitente = Nothing Then
			Dim CdCampoObrigatorio As String = String.Empty
			If Me.CdPessoaEmitente = Nothing Then CdCampoObrigatorio = "CdPessoaEmitente"
			Throw New Exception(" 'Na CTe' quando foi pesquisar PessoaEmitente não foi informado o código " & CdCampoObrigatorio)
		End If
		' Without a refresh, the cache is trusted on code equality alone, so changes made to that
		' person elsewhere after loading are not seen.
		If IcRefresh = False Then
			If Me.CdPessoaEmitente = Me._PessoaEmitenteBO.CdPessoa Then
				Return Me._PessoaEmitenteBO
			End If
		End If

		Try
			With Me._PessoaEmitenteBO
				.CdPessoa = Me.CdPessoaEmitente
				._consultar()
			End With
		Catch ex As Exception
			' A failed load clears the cache, so the next call builds a fresh object instead of
			' returning a half-filled one.
			Me._PessoaEmitenteBO = Nothing
			Throw ex
		End Try

		Return Me._PessoaEmitenteBO
	End Function
	''' <summary>
	''' Same caching rules as _obterPessoaEmitente, keyed on CdPessoaRemetente.
	''' </summary>
	Friend Function _obterPessoaRemetente(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Me._descartarObjetosDeOutraConexao()
		If Me._PessoaRemetenteBO Is Nothing Then
			Me._PessoaRemetenteBO = New PessoaBO(Me.BDados)
		End If
		If Me.CdPessoaRemetente = Nothing Then
			Dim CdCampoObrigatorio As String = String.Empty
			If Me.CdPessoaRemetente = Nothing Then CdCampoObrigatorio = "CdPessoaRemetente"
			Throw New Exception(" 'Na CTe' quando foi pesquisar PessoaRemetente não foi informado o código " & CdCampoObrigatorio)
		End If
		If IcRefresh = False Then
			If Me.CdPessoaRemetente = Me._PessoaRemetenteBO.CdPessoa Then
				Return Me._PessoaRemetenteBO
			End If
		End If

		Try
			With Me._PessoaRemetenteBO
				.CdPessoa = Me.CdPessoaRemetente
				._consultar()
			End With
		Catch ex As Exception
			Me._PessoaRemetenteBO = Nothing
			Throw ex
		End Try

		Return Me._PessoaRemetenteBO
	End Function
	''' <summary>
	''' Same caching rules as _obterPessoaEmitente, keyed on CdPessoaExpedidor.
	''' </summary>
	Friend Function _obterPessoaExpedidor(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Me._descartarObjetosDeOutraConexao()
		If Me._PessoaExpedidorBO Is Nothing Then
			Me._PessoaExpedidorBO = New PessoaBO(Me.BDados)
		End If
		If Me.CdPessoaExpedidor = Nothing Then
			Dim CdCampoObrigatorio As String = String.Empty
			If Me.CdPessoaExpedidor = Nothing Then CdCampoObrigatorio = "CdPessoaExpedidor"
			Throw New Exception(" 'Na CTe' quando foi pesquisar PessoaExpedidor não foi informado o código " & CdCampoObrigatorio)
		End If
		If IcRefresh = False Then
			If Me.CdPessoaExpedidor = Me._PessoaExpedidorBO.CdPessoa Then
				Return Me._PessoaExpedidorBO
			End If
		End If

		Try
			With Me._PessoaExpedidorBO
				.CdPessoa = Me.CdPessoaExpedidor
				._consultar()
			End With
		Catch ex As Exception
			Me._PessoaExpedidorBO = Nothing
			Throw ex
		End Try

		Return Me._PessoaExpedidorBO
	End Function
	''' <summary>
	''' Same caching rules as _obterPessoaEmitente, keyed on CdPessoaRecebedor.
	''' </summary>
	Friend Function _obterPessoaRecebedor(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Me._descartarObjetosDeOutraConexao()
		If Me._PessoaRecebedorBO Is Nothing Then
			Me._PessoaRecebedorBO = New PessoaBO(Me.BDados)
		End If
		If Me.CdPessoaRecebedor = Nothing Then
			Dim CdCampoObrigatorio As String = String.Empty
			If Me.CdPessoaRecebedor = Nothing Then CdCampoObrigatorio = "CdPessoaRecebedor"
			Throw New Exception(" 'Na CTe' quando foi pesquisar PessoaRecebedor não foi informado o código " & CdCampoObrigatorio)
		End If
		If IcRefresh = False Then
			If Me.CdPessoaRecebedor = Me._PessoaRecebedorBO.CdPessoa Then
				Return Me._PessoaRecebedorBO
			End If
		End If

		Try
			With Me._PessoaRecebedorBO
				.CdPessoa = Me.CdPessoaRecebedor
				._consultar()
			End With
		Catch ex As Exception
			Me._PessoaRecebedorBO = Nothing
			Throw ex
		End Try

		Return Me._PessoaRecebedorBO
	End Function
	''' <summary>
	''' Same caching rules as _obterPessoaEmitente, keyed on CdPessoaDestinatario. _cancelarSefaz
	''' and _enviarEmail both depend on this lookup.
	''' </summary>
	Friend Function _obterPessoaDestinatario(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
		Me._descartarObjetosDeOutraConexao()
		If Me._PessoaDestinatarioBO Is Nothing Then
			Me._PessoaDestinatarioBO = New PessoaBO(Me.BDados)
		End If
		If Me.CdPessoaDestinatario = Nothing Then
			Dim CdCampoObrigatorio As String = String.Empty
			If Me.CdPessoaDestinatario = Nothing Then CdCampoObrigatorio = "CdPessoaDestinatario"
			Throw New Exception(" 'Na CTe' quando foi pesquisar PessoaDestinatario não foi informado o código " & CdCampoObrigatorio)
		End If
		If IcRefresh = False Then
			If Me.CdPessoaDestinatario = Me._PessoaDestinatarioBO.CdPessoa Then
				Return Me._PessoaDestinatarioBO
			End If
		End If

		Try
			With Me._PessoaDestinatarioBO
				.CdPessoa = Me.CdPessoaDestinatario
				._consultar()
			End With
		Catch ex As Exception
			Me._PessoaDestinatarioBO = Nothing
			Throw ex
		End Try

		Return Me._PessoaDestinatarioBO
	End Function
	''' <summary>
	''' Same caching rules as the person lookups, keyed on CdCidadeInicio and compared with the
	''' cached CdCidade.
	''' </summary>
	Friend Function _obterCidadeInicio(Optional ByVal IcRefresh As Boolean = False) As CidadeBO
		Me._descartarObjetosDeOutraConexao()
		If Me._CidadeInicioBO Is Nothing Then
			Me._CidadeInicioBO = New CidadeBO(Me.BDados)
		End If
		' Here a CdPessoaUsuaria of 0 also stops the lookup, unlike in _obterCidadeFim.
		If Me.CdCidadeInicio = Nothing Or Me.CdPessoaUsuaria = Nothing Then
			Dim CdCampoObrigatorio As String = String.Empty
			If Me.CdCidadeInicio = Nothing Then If CdCampoObrigatorio = String.Empty Then CdCampoObrigatorio = " CdCidadeInicio" Else CdCampoObrigatorio &= " ;CdCidadeInicio"
			Throw New Exception(" 'Na CTeBO' quando foi pesquisar CdCidadeInicio não foi informado o código " & CdCampoObrigatorio)
		End If
		If IcRefresh = False Then
			If Me.CdCidadeInicio = Me._CidadeInicioBO.CdCidade Then
				Return Me._CidadeInicioBO
			End If
		End If

		Try
			With Me._CidadeInicioBO
				.CdCidade = Me.CdCidadeInicio
				._consultar()
			End With
		Catch ex As Exception
			Me._CidadeInicioBO = Nothing
			Throw ex
		End Try

		Return Me._CidadeInicioBO
	End Function
	''' <summary>
	''' Same as _obterCidadeInicio but for the end city; only the city code is required.
	''' </summary>
	Friend Function _obterCidadeFim(Optional ByVal IcRefresh As Boolean = False) As CidadeBO
		Me._descartarObjetosDeOutraConexao()
		If Me._CidadeFimBO Is Nothing Then
			Me._CidadeFimBO = New CidadeBO(Me.BDados)
		End If
		If Me.CdCidadeFim = Nothing Then
			Dim CdCampoObrigatorio As String = String.Empty
			If Me.CdCidadeFim = Nothing Then If CdCampoObrigatorio = String.Empty Then CdCampoObrigatorio = " CdCidadeFim" Else CdCampoObrigatorio &= " ;CdCidadeFim"
			Throw New Exception(" 'Na CTeBO' quando foi pesquisar CdCidadeFim não foi informado o código " & CdCampoObrigatorio)
		End If
		If IcRefresh = False Then
			If Me.CdCidadeFim = Me._CidadeFimBO.CdCidade Then
				Return Me._CidadeFimBO
			End If
		End If

		Try
			With Me._CidadeFimBO
				.CdCidade = Me.CdCidadeFim
				._consultar()
			End With
		Catch ex As Exception
			Me._CidadeFimBO = Nothing
			Throw ex
		End Try

		Return Me._CidadeFimBO
	End Function
	''' <summary>
	''' Reads the service lines that match the filters into new ServicoCTeBO objects on this handle.
	''' An empty result gives an empty list, never Nothing.
	''' </summary>
	Friend Function _consultarServicoCTe(Optional ByVal CdPessoaEmitente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdServicoTransporte As Integer = Nothing, Optional ByVal CdTipoCTe As Integer = Nothing, Optional ByVal NoCTe As Integer = Nothing) As List(Of ServicoCTeBO)
		Dim dal As IServicoCTeDAL = FabricaDeDados.FabricarServicoCTeDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim lista As New List(Of ServicoCTeBO)
		Try
			' The final 0D is a fixed argument; the other filters come straight from the
			' parameters.
			dr = dal._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdServicoTransporte, CdTipoCTe, NoCTe, 0D)
			Do While dr.Read()
				Dim objTemp As New ServicoCTeBO(Me.BDados)
				With objTemp
					' Each column is null-checked before assignment for the same reason as in
					' _consultar. There is no limit on how many rows are read.
					If dr.Item("Cd_PessoaEmitente") IsNot DBNull.Value Then
						.CdPessoaEmitente = dr.Item("Cd_PessoaEmitente")
					Else
						.CdPessoaEmitente = Nothing
					End If

					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If

					If dr.Item("Cd_ServicoTransporte") IsNot DBNull.Value Then
						.CdServicoTransporte = dr.Item("Cd_ServicoTransporte")
					Else
						.CdServicoTransporte = Nothing
					End If

					If dr.Item("Cd_TipoCTe") IsNot DBNull.Value Then
						.CdTipoCTe = dr.Item("Cd_TipoCTe")
					Else
						.CdTipoCTe = Nothing
					End If

					If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If

					If dr.Item("No_CTe") IsNot DBNull.Value Then
						.NoCTe = dr.Item("No_CTe")
					Else
						.NoCTe = Nothing
					End If

					If dr.Item("Vl_Servico") IsNot DBNull.Value Then
						.VlServico = dr.Item("Vl_Servico")
					Else
						.VlServico = Nothing
					End If

					If dr.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = String.Empty
					End If

				End With
				lista.Add(objTemp)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader on every path, including when a row fails partway through.
			If dr IsNot Nothing Then dr.Close()
		End Try
		Return lista
	End Function

	''' <summary>
	''' Same pattern for the NF-e links of a CT-e, filtered by issuer, user, type, NF-e key and CT-e
	''' number. _enviarParaSefaz uses the keys and values this returns.
	''' </summary>
	Friend Function _consultarNFeCTe(Optional ByVal CdPessoaEmitente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoCTe As Integer = Nothing, Optional ByVal DsChaveNFe As String = "", Optional ByVal NoCTe As Integer = Nothing) As List(Of NFeCTeBO)
		Dim dal As INFeCTeDAL = FabricaDeDados.FabricarNFeCTeDAL()
		Dim dr As Common.DbDataReader = Nothing
		Dim lista As New List(Of NFeCTeBO)
		Try
			dr = dal._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, DsChaveNFe, NoCTe, 0D)
			Do While dr.Read()
				Dim objTemp As New NFeCTeBO(Me.BDados)
				With objTemp
					If dr.Item("Cd_PessoaEmitente") IsNot DBNull.Value Then
						.CdPessoaEmitente = dr.Item("Cd_PessoaEmitente")
					Else
						.CdPessoaEmitente = Nothing
					End If

					If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
						.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
					Else
						.CdPessoaUsuaria = Nothing
					End If

					If dr.Item("Cd_TipoCTe") IsNot DBNull.Value Then
						.CdTipoCTe = dr.Item("Cd_TipoCTe")
					Else
						.CdTipoCTe = Nothing
					End If

					If dr.Item("Ds_ChaveNFe") IsNot DBNull.Value Then
						.DsChaveNFe = dr.Item("Ds_ChaveNFe")
					Else
						.DsChaveNFe = String.Empty
					End If

					If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
						.IcSincronizado = dr.Item("Ic_Sincronizado")
					Else
						.IcSincronizado = Nothing
					End If

					If dr.Item("No_CTe") IsNot DBNull.Value Then
						.NoCTe = dr.Item("No_CTe")
					Else
						.NoCTe = Nothing
					End If

					If dr.Item("Vl_NFe") IsNot DBNull.Value Then
						.VlNFe = dr.Item("Vl_NFe")
					Else
						.VlNFe = Nothing
					End If

					If dr.Item("No_CheckSum") IsNot DBNull.Value Then
						.NoCheckSum = dr.Item("No_CheckSum")
					Else
						.NoCheckSum = String.Empty
					End If

				End With
				lista.Add(objTemp)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			If dr IsNot Nothing Then dr.Close()
		End Try
		Return lista
	End Function
	#Region "Indices Selects"
	#End Region
	''' <summary>
	''' Reason text used by _inutilizarSefaz and _cancelarSefaz. It is not loaded by _consultar, not
	''' change-tracked and not cloned.
	''' </summary>
	Private _dsJustificativa As String
	Public Property DsJustificativa() As String
		Get
			Return _dsJustificativa
		End Get
		Set(ByVal value As String)
			_dsJustificativa = value
		End Set
	End Property

	''' <summary>
	''' Rejection or status message. Although declared here, it is change-tracked, loaded, cloned
	''' and compared like the fields above. _verificarStatusDoCteNoSefaz writes it and then calls
	''' _alterar to store it.
	''' </summary>
	Private _dsMotivoRejeicao As String
	Public Property DsMotivoRejeicao() As String
		Get
			Return _dsMotivoRejeicao
		End Get
		Set(ByVal value As String)
			If _dsMotivoRejeicao <> value Then
				_dsMotivoRejeicao = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
	''' <summary>
	''' When True, _validar skips the CST check and the monetary checks. Unlike DsJustificativa,
	''' this flag raises _icFoiAtualizado when it changes.
	''' </summary>
	Private _icNaoValidarCampo As Boolean
	Public Property IcNaoValidarCampo() As Boolean
		Get
			Return _icNaoValidarCampo
		End Get
		Set(ByVal value As Boolean)
			If _icNaoValidarCampo <> value Then
				_icNaoValidarCampo = value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

	''' <summary>
	''' Collects every broken rule into one list and throws a single ErroValidacaoException at the
	''' end, so the caller sees all problems at once. Nothing is thrown when the list stays empty.
	''' </summary>
	Private Sub _validar()

		Dim cteDal As ICTeDAL = FabricaDeDados.FabricarCTeDAL()
		Dim listValidacaoVO As New Generic.List(Of ExceptionValidacaoVO)
		Dim icerro As Boolean = False
		' No rule runs while IcSincronizando is True, not even the stale-record checksum test.
		If Me.IcSincronizando = True Then Exit Sub

		' Optimistic concurrency: in update mode, the checksum stored now must equal the one read
		' at load time. Example: if the stored value is 8 while this object holds 7, the update is
		' rejected until the row is reloaded.
		If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
			Dim numero As Integer = cteDal._obterNoCheckSum(Me.BDados, Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.NoCTe)
			If numero <> Me.NoCheckSum Then
				listValidacaoVO.Add(New ExceptionValidacaoVO("NoNota", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				icerro = True
			End If
		End If
		' Integer codes use 0 as "missing", because Nothing is 0 for Integer, so a real code of 0
		' would be rejected.
		If Me.CdPessoaUsuaria = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na CTe"))
			icerro = True
		End If

		If Me.CdPessoaEmitente = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaEmitente", "Obrigatório CdPessoaEmitente na CTe"))
			icerro = True
		End If

		If Me.CdPessoaRemetente = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaRemetente", "Obrigatório CdPessoaRemetente na CTe"))
			icerro = True
		End If
		If Me.CdPessoaDestinatario = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaDestinatario", "Obrigatório CdPessoaDestinatario na CTe"))
			icerro = True
		End If
		If Me.CdTipoCTe = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdTipoCTe", "Obrigatório CdTipoCTe na CTe"))
			icerro = True
		End If
		If Me.NoCTe = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoCTe", "Obrigatório NoCTe na CTe"))
			icerro = True
		End If
		' An empty product description fails this check; VB's string comparison also treats
		' Nothing as empty here.
		If Me.DsProdutoPredominante = String.Empty Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("DsProdutoPredominante", "Obrigatório NoModelo na CTe"))
			icerro = True
		End If
		If Me.CdCfop = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdCfop", "Obrigatório CdCfop na CTe"))
			icerro = True
		End If
		' -1 is the unset marker for these enumerated numbers, so 0 passes here. For NoTipoMedida
		' and NoTipoEmissao below, 0 fails instead.
		If Me.NoUnidadeMedida = -1 Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoUnidadeMedida", "Obrigatório NoUnidadeMedida na CTe"))
			icerro = True
		End If
		If Me.NoTipoMedida = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoTipoMedida", "Obrigatório NoTipoMedida na CTe"))
			icerro = True
		End If
		' Quantities and weights are also compared with 0, so a zero volume, weight or quantity is
		' rejected just like a missing one.
		If Me.QtVolume = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("QtVolume", "Obrigatório QtVolume na CTe"))
			icerro = True
		End If
		If Me.HrEmissao = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("HrEmissao", "Obrigatório HrEmissao na CTe"))
			icerro = True
		End If
		If Me.NoTipoEmissao = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoTipoEmissao", "Obrigatório NoTipoEmissao na CTe"))
			icerro = True
		End If
		If Me.NoTipoCTe = -1 Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoTipoCTe", "Obrigatório NoTipoCTe na CTe"))
			icerro = True
		End If
		If Me.NoModal = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoModal", "Obrigatório NoModal na CTe"))
			icerro = True
		End If
		If Me.CdCidadeInicio = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdCidadeInicio", "Obrigatório CdCidadeInicio na CTe"))
			icerro = True
		End If
		If Me.CdCidadeFim = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdCidadeFim", "Obrigatório CdCidadeFim na CTe"))
			icerro = True
		End If
		If Me.NoTomador = -1 Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoTomador", "Obrigatório NoTomador na CTe"))
			icerro = True
		End If
		If Me.QtPesoCarga = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("QtPesoCarga", "Obrigatório QtPesoCarga na CTe"))
			icerro = True
		End If
		If Me.QtCarga = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("QtCarga", "Obrigatório QtCarga na CTe"))
			icerro = True
		End If
		' A MinValue date counts as missing here, the same as in the HrEmissao check above.
		If Me.DtPrevistaEntrega = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("DtPrevistaEntrega", "Obrigatório DtPrevistaEntrega na CTe"))
			icerro = True
		End If
		If Me.NoStatusCTe = -1 Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("NoStatusCTe", "Obrigatório NoStatusCTe na CTe"))
			icerro = True
		End If

		' The payer code decides which party must be present: 0 needs the remetente, 1 the
		' expedidor, 2 the recebedor and 3 the destinatario. The remetente and destinatario are
		' already required above, so only 1 and 2 add new demands. Example: NoTomador 2 with
		' CdPessoaRecebedor 0 adds an error for CdPessoaRecebedor.
		If Me.NoTomador = 0 AndAlso Me.CdPessoaRemetente = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaRemetente", "Obrigatório Pessoa Remetente quanto o tamador for Remetente"))
			icerro = True
		End If
		If Me.NoTomador = 1 AndAlso Me.CdPessoaExpedidor = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaExpedidor", "Obrigatório Pessoa Remetente quanto o tamador for Expedidor"))
			icerro = True
		End If
		If Me.NoTomador = 2 AndAlso Me.CdPessoaRecebedor = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaRecebedor", "Obrigatório Pessoa Remetente quanto o tamador for Recebedor"))
			icerro = True
		End If
		If Me.NoTomador = 3 AndAlso Me.CdPessoaDestinatario = Nothing Then
			listValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaDestinatario", "Obrigatório Pessoa Remetente quanto o tamador for Destinatario"))
			icerro = True
		End If
		' IcNaoValidarCampo switches these rules off. Otherwise, a zero freight, receivable or
		' cargo value fails them.
		If Me.IcNaoValidarCampo <> True Then

			If Me.DsCst = String.Empty Then
				listValidacaoVO.Add(New ExceptionValidacaoVO("DsCst", "Obrigatório DsCst na CTe"))
				icerro = True
			End If
			If Me.VlFrete = Nothing Then
				listValidacaoVO.Add(New ExceptionValidacaoVO("VlFrete", "Obrigatório VlFrete na CTe"))
				icerro = True
			End If
			If Me.VlReceber = Nothing Then
				listValidacaoVO.Add(New ExceptionValidacaoVO("VlReceber", "Obrigatório VlReceber na CTe"))
				icerro = True
			End If
			If Me.VlTotalCarga = Nothing Then
				listValidacaoVO.Add(New ExceptionValidacaoVO("VlTotalCarga", "Obrigatório VlTotalCarga na CTe"))
				icerro = True
			End If
		End If
		If icerro Then
			' The message includes NoCTe, and the list carries the detail for each field.
			Throw New ErroValidacaoException(String.Format("Erro na validação da Nota Saida {0}", Me.NoCTe.ToString()), Nothing, listValidacaoVO)
		End If

	End Sub

#Region "ACBR NFe"
	''' <summary>
	''' Builds, transmits and follows up one CT-e. It returns True after a protocol has been stored
	''' and progress recorded. Other outcomes record a message and return False, or throw.
	''' IcContingencia chooses the alternative emission type and service.
	''' </summary>
	Friend Function _enviarParaSefaz(ByVal IcContingencia As Boolean) As Boolean
		Dim dalCupomFiscal As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
		Dim icretorno As Boolean

		Dim TipoAmbiente As BriviLio.ValorCTe.TipoAmbiente
    ' The environment comes from the machine name. One fixed name gives homologation before any
    ' other test. Names under eight characters give production. Longer names give homologation
    ' unless they equal a listed name or start with the listed eight-character prefix, which give
    ' production. The same block is repeated in _inutilizarSefaz, _cancelarSefaz and
    ' _verificarStatusDoCteNoSefaz, so any change must be made in all four.
    If My.Computer.Name = "NBDEV01" Then
      TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
    Else
      If My.Computer.Name.Length < 8 Then
        TipoAmbiente = ValorCTe.TipoAmbiente.Producao
      Else
        ' Substring(0, 8) cannot run past the end here, because names shorter than eight
        ' characters took the branch above.
        If (My.Computer.Name <> "NBDEVPC02" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEV004" AndAlso My.Computer.Name <> "DESKTOP-DEV0005") OrElse My.Computer.Name = "DEV-HOMOLOG" Then
          TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
        Else
          TipoAmbiente = ValorCTe.TipoAmbiente.Producao
        End If
      End If
    End If

    Dim DadosConhecimento As New DadosConhecimento
    Dim DsSiGlaUFEmitente As String = String.Empty
    Dim DsSiGlaUFRemetente As String = String.Empty
    Dim DsSiGlaUFExpedidor As String = String.Empty
    Dim DsSiGlaUFRecebedor As String = String.Empty
    Dim DsSiGlaUFDestinatario As String = String.Empty
    ' The issuer data comes from the context's company user, not from CdPessoaEmitente. Its city
    ' and UF must load, or the send stops before anything is built.
    Dim Pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
    If Pessoa Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
    Dim cidade As CidadeBO = Pessoa._obterCidade(False)
    If cidade Is Nothing Then Throw New Exception("Não foi possivel obter a Cidade na Nota de Saida")
    Dim uf As UFBO = cidade._obterUF(False)
    If uf Is Nothing Then Throw New Exception("Não foi possivel obter a UF na Nota de Saida")
    DsSiGlaUFEmitente = Pessoa.DsSiglaUF
    Dim PessoaRemetente As PessoaBO = Nothing
    Dim ufRemetente As UFBO = Nothing
    Dim cidadeRemetente As CidadeBO = Nothing
    ' An Integer used as a condition is True when it is non-zero, so each optional party is loaded
    ' only when its code is set. Each loaded party must have a document number, street and
    ' district, and its city and UF must load. Otherwise the send stops with a message naming the
    ' party code.
    If Me.CdPessoaRemetente Then
      PessoaRemetente = Me._obterPessoaRemetente(False)
      If PessoaRemetente Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa na Nota de Saida")
      If ValidarCampo.RetirarMarcadores(PessoaRemetente.CdCgcCpf) = String.Empty Then Throw New Exception("O remetente de codigo : " & PessoaRemetente.CdPessoa.ToString & " está sem CPF/CNPJ")
      If PessoaRemetente.NmLogradouro = String.Empty Then Throw New Exception("O remetente de codigo : " & PessoaRemetente.CdPessoa.ToString & " está sem logradouro")
      If PessoaRemetente.NmBairro = String.Empty Then Throw New Exception("O remetente de codigo : " & PessoaRemetente.CdPessoa.ToString & " está sem bairro")
      cidadeRemetente = PessoaRemetente._obterCidade(False)
      If cidadeRemetente Is Nothing Then Throw New Exception("Não foi possivel obter a Cidade  na Nota de Saida")
      ufRemetente = cidadeRemetente._obterUF(False)
      If ufRemetente Is Nothing Then Throw New Exception("Não foi possivel obter a UF na Nota de Saida")
      DsSiGlaUFRemetente = PessoaRemetente.DsSiglaUF
    End If
    Dim PessoaExpedidor As PessoaBO = Nothing
    Dim ufExpedidor As UFBO = Nothing
    Dim cidadeExpedidor As CidadeBO = Nothing
    If Me.CdPessoaExpedidor Then
      PessoaExpedidor = Me._obterPessoaExpedidor(False)
      If PessoaExpedidor Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa na Nota de Saida")
      If ValidarCampo.RetirarMarcadores(PessoaExpedidor.CdCgcCpf) = String.Empty Then Throw New Exception("O expedidor de codigo : " & PessoaExpedidor.CdPessoa.ToString & " está sem CPF/CNPJ")
      If PessoaExpedidor.NmLogradouro = String.Empty Then Throw New Exception("O expedidor de codigo : " & PessoaExpedidor.CdPessoa.ToString & " está sem logradouro")
      If PessoaExpedidor.NmBairro = String.Empty Then Throw New Exception("O expedidor de codigo : " & PessoaExpedidor.CdPessoa.ToString & " está sem bairro")
      cidadeExpedidor = PessoaExpedidor._obterCidade(False)
      If cidadeExpedidor Is Nothing Then Throw New Exception("Não foi possivel obter a Cidade  na Nota de Saida")
      ufExpedidor = cidadeExpedidor._obterUF(False)
      If ufExpedidor Is Nothing Then Throw New Exception("Não foi possivel obter a UF na Nota de Saida")
      DsSiGlaUFExpedidor = PessoaExpedidor.DsSiglaUF
    End If
    Dim PessoaRecebedor As PessoaBO = Nothing
    Dim ufRecebedor As UFBO = Nothing
    Dim cidadeRecebedor As CidadeBO = Nothing
    If Me.CdPessoaRecebedor Then
      PessoaRecebedor = Me._obterPessoaRecebedor(False)
      If PessoaRecebedor Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa na Nota de Saida")
      If ValidarCampo.RetirarMarcadores(PessoaRecebedor.CdCgcCpf) = String.Empty Then Throw New Exception("O recebedor de codigo : " & PessoaRecebedor.CdPessoa.ToString & " está sem CPF/CNPJ")
      If PessoaRecebedor.NmLogradouro = String.Empty Then Throw New Exception("O recebedor de codigo : " & PessoaRecebedor.CdPessoa.ToString & " está sem logradouro")
      If PessoaRecebedor.NmBairro = String.Empty Then Throw New Exception("O recebedor de codigo : " & PessoaRecebedor.CdPessoa.ToString & " está sem bairro")
      cidadeRecebedor = PessoaRecebedor._obterCidade(False)
      If cidadeRecebedor Is Nothing Then Throw New Exception("Não foi possivel obter a Cidade  na Nota de Saida")
      ufRecebedor = cidadeRecebedor._obterUF(False)
      If ufRecebedor Is Nothing Then Throw New Exception("Não foi possivel obter a UF na Nota de Saida")
      DsSiGlaUFRecebedor = PessoaRecebedor.DsSiglaUF
    End If
    Dim PessoaDestinatario As PessoaBO = Nothing
    Dim ufDestinatario As UFBO = Nothing
    Dim cidadeDestinatario As CidadeBO = Nothing
    If Me.CdPessoaDestinatario Then
      PessoaDestinatario = Me._obterPessoaDestinatario(False)
      If PessoaDestinatario Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa na Nota de Saida")
      If ValidarCampo.RetirarMarcadores(PessoaDestinatario.CdCgcCpf) = String.Empty Then Throw New Exception("O destinatario de codigo : " & PessoaDestinatario.CdPessoa.ToString & " está sem CPF/CNPJ")
      If PessoaDestinatario.NmLogradouro = String.Empty Then Throw New Exception("O destinatario de codigo : " & PessoaDestinatario.CdPessoa.ToString & " está sem logradouro")
      If PessoaDestinatario.NmBairro = String.Empty Then Throw New Exception("O destinatario de codigo : " & PessoaDestinatario.CdPessoa.ToString & " está sem bairro")
      cidadeDestinatario = PessoaDestinatario._obterCidade(False)
      If cidadeDestinatario Is Nothing Then Throw New Exception("Não foi possivel obter a Cidade  na Nota de Saida")
      ufDestinatario = cidadeDestinatario._obterUF(False)
      If ufDestinatario Is Nothing Then Throw New Exception("Não foi possivel obter a UF na Nota de Saida")
      DsSiGlaUFDestinatario = PessoaDestinatario.DsSiglaUF
    End If
    With DadosConhecimento
      .TAmb = TipoAmbiente

      ' The CFOP row is loaded only to get the nature-of-operation text; the code itself is sent
      ' unchanged.
      Dim cfop As New CFOPBO(Me.BDados)
      With cfop
        .CdCfop = Me.CdCfop
        ._consultar()
      End With
      .CFOP = Me.CdCfop
      ' Accents are removed and the text is cut to its first 60 characters. Left returns the whole
      ' string when it is shorter than that.
      .NaturezaOperacao = Left(ValidarCampo.RemoveAcentos(cfop.DsCfop), 60)
      .Serie = Me.NoSerie
      .cCT = Me.NocCT
      .NumeroCTe = Me.NoCTe
      ' Series, NocCT, number and emission time are copied from the row as stored; nothing here
      ' recomputes them.
      .DataHoraEmissao = Me.HrEmissao
    ' Contingency selects the SVC-SP emission type, the service ValorCTe.WS sends to. The same IcContingencia flag is passed to
    ' Enviar and to every later query, so they all address the same service.
    If IcContingencia = True Then
      .TipoEmissao = ValorCTe.XML.TCTeInfCteIdeTpEmis.SVCSP
    Else
      .TipoEmissao = ValorCTe.XML.TCTeInfCteIdeTpEmis.Normal
    End If
      ' The emission municipality and UF are read from Pessoa._cidadeBO, after Pessoa._obterCidade
      ' has run above.
      .CodigoMunicipioEmissao = Pessoa._cidadeBO.CdCidadeIBGE
      .DescricaoMunicipioEmissao = Pessoa._cidadeBO.NmCidade.Trim
      .UF = Pessoa._cidadeBO.CdUF
      ' After the first call, each _obterCidadeInicio and _obterCidadeFim call returns the cache,
      ' because the code has not changed. The repeated calls therefore do not query again.
      .CodigoMunicipioInicio = Me._obterCidadeInicio(False).CdCidadeIBGE
      .DescricaoMunicioInicio = Me._obterCidadeInicio(False).NmCidade.Trim
      .UFInicio = Me._obterCidadeInicio(False).DsSiglaUF.Trim
      .CodigoMunicipioFim = Me._obterCidadeFim(False).CdCidadeIBGE
      .DescricaoMunicioFim = Me._obterCidadeFim(False).NmCidade.Trim
      .UFFim = Me._obterCidadeFim(False).DsSiglaUF.Trim
      .Situacao_Tributaria = Me.DsCst
      .PercentualDaAliquota = Me.TxIcms
      .BaseCalcIcms = Me.VlBaseCalculoICMS
      .ValorICMS = Me.VlIcms
      ' An empty product description stops the send here, even when validation was skipped during
      ' synchronization.
      If Me.DsProdutoPredominante <> String.Empty Then
        .ProdutoPredominante = Me.DsProdutoPredominante.Trim
      Else
        Throw New Exception("É obrigatório informar o produto predominante")
      End If

      .TipoMedida = Me.NoTipoMedida
      .PesoCarga = Me.QtPesoCarga
      .UnidadeMedida = Me.NoUnidadeMedida
      .TipoMedida2 = Me.NoTipoMedida1
      .QuantidadeCarga = Me.QtCarga
      .DataPrevisaoEntrega = Me.DtPrevistaEntrega
      ' The customer-pickup text goes into the observation field with accents removed. An empty
      ' text leaves the field unassigned.
      If Me.DsClienteRetira <> String.Empty Then
        .OBSCONHECIMENTO = ValidarCampo.RemoveAcentos(Me.DsClienteRetira.Trim)
      End If
      ' NoTomador values 0 to 3 map to remetente, expedidor, recebedor and destinatario. Any other
      ' value leaves Tomador unassigned here.
      If Me.NoTomador = 0 Then .Tomador = ValorCTe.XML.TCTeInfCteIdeToma3Toma.Remetente
      If Me.NoTomador = 1 Then .Tomador = ValorCTe.XML.TCTeInfCteIdeToma3Toma.Expedidor
      If Me.NoTomador = 2 Then .Tomador = ValorCTe.XML.TCTeInfCteIdeToma3Toma.Recebedor
      If Me.NoTomador = 3 Then .Tomador = ValorCTe.XML.TCTeInfCteIdeToma3Toma.Destinatario
      ' In the issuer block, the name, document and address come from the company user's person,
      ' not from a person loaded by CdPessoaEmitente. The state registration is sent only when it
      ' is present.
      If Me.CdPessoaEmitente > 0 Then
      .RazaoSocialEmitente = Pessoa.NmPessoa
      .CNPJEmitente = ValidarCampo.RetirarMarcadores(Pessoa.CdCgcCpf)
      If Pessoa.CdIEstRg <> String.Empty Then
        .IEEmitente = ValidarCampo.RetirarMarcadores(Pessoa.CdIEstRg)
      End If
      .LogradouroEmitente = Pessoa.NmLogradouro.Trim
      .LogradouroNumeroEmitente = Pessoa.NoImovel
      .LogradouroComplementoEmitente = Pessoa.DsComplemento.Trim
      .BairroEmitente = Pessoa.NmBairro
      .CodigoMunicipioEmitente = Pessoa._cidadeBO.CdCidadeIBGE
      .DescricaoMunicioEmitente = Pessoa.NmCidade
      .LogradouroNumeroEmitente = Pessoa.NoImovel
      ' The issuer's postal code comes from its city's initial postal code, while the other
      ' parties use their own CdEp.
      If Pessoa._cidadeBO.CdEpInicial IsNot Nothing Then
        .CEPEmitente = ValidarCampo.RetirarMarcadores(Pessoa._cidadeBO.CdEpInicial)
      End If
      .UFEmitente = Pessoa._cidadeBO.DsSiglaUF
      If Pessoa.CdTelefone <> Nothing Then
        ' At most the first 13 characters of CdTelefone are used. From them, "(", ")", "." and "-"
        ' are removed. Fewer than 9 remaining characters means no phone is sent. Spaces count in
        ' that length test and are removed only from the value sent. Example: "(11)3456-7890" gives
        ' "1134567890", 10 characters, which is sent.
        If Left(Pessoa.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Trim.Length < 9 Then
          .FoneEmitente = Nothing
        Else
          .FoneEmitente = Left(Pessoa.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace(" ", "")
        End If
      End If
      End If
      ' Each party block runs only when its code is above 0. It sends the document, name, address,
      ' municipality and a cleaned phone. The state registration is added only when NoTipoPessoa
      ' is 2 or 3 and the field is not empty.
      If Me.CdPessoaRemetente > 0 Then
      .CNPJCPFRemetente = ValidarCampo.RetirarMarcadores(PessoaRemetente.CdCgcCpf)
      If (PessoaRemetente.NoTipoPessoa = 2 OrElse PessoaRemetente.NoTipoPessoa = 3) Then
        If PessoaRemetente.CdIEstRg <> String.Empty Then
          .IERemetente = ValidarCampo.RetirarMarcadores(PessoaRemetente.CdIEstRg)
        End If
      End If
      .RazaoSocialRemetente = PessoaRemetente.NmPessoa
      .LogradouroRemetente = PessoaRemetente.NmLogradouro
      .LogradouroNumeroRemetente = PessoaRemetente.NoImovel
      .LogradouroComplementoRemetente = PessoaRemetente.DsComplemento
      .BairroRemetente = PessoaRemetente.NmBairro
      .CodigoMunicipioRemetente = PessoaRemetente._cidadeBO.CdCidadeIBGE
      .DescricaoMunicioRemetente = PessoaRemetente._cidadeBO.NmCidade
      .DescricaoMunicioRemetente = PessoaRemetente.NmCidade
      .LogradouroNumeroRemetente = PessoaRemetente.NoImovel
      If PessoaRemetente.CdEp IsNot Nothing Then
        .CEPRemetente = ValidarCampo.RetirarMarcadores(PessoaRemetente.CdEp)
      End If
      .UFRemetente = PessoaRemetente._cidadeBO.DsSiglaUF
      If PessoaRemetente.CdTelefone <> Nothing Then
        If Left(PessoaRemetente.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Trim.Length < 9 Then
          .FoneRemetente = Nothing
        Else
          .FoneRemetente = Left(PessoaRemetente.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace(" ", "")
        End If
      End If
      End If
      If Me.CdPessoaExpedidor > 0 Then
      .CNPJCPFExpedidor = ValidarCampo.RetirarMarcadores(PessoaExpedidor.CdCgcCpf)
      If (PessoaExpedidor.NoTipoPessoa = 2 OrElse PessoaExpedidor.NoTipoPessoa = 3) Then
        If PessoaExpedidor.CdIEstRg <> String.Empty Then
          .IEExpedidor = ValidarCampo.RetirarMarcadores(PessoaExpedidor.CdIEstRg)
        End If
      End If
      .RazaoSocialExpedidor = PessoaExpedidor.NmPessoa
      .LogradouroExpedidor = PessoaExpedidor.NmLogradouro
      .LogradouroNumeroExpedidor = PessoaExpedidor.NoImovel
      .LogradouroComplementoExpedidor = PessoaExpedidor.DsComplemento
      .BairroExpedidor = PessoaExpedidor.NmBairro
      .CodigoMunicipioExpedidor = PessoaExpedidor._cidadeBO.CdCidadeIBGE
      .DescricaoMunicioExpedidor = PessoaExpedidor.NmCidade
      .LogradouroNumeroExpedidor = PessoaExpedidor.NoImovel
      If PessoaExpedidor.CdEp IsNot Nothing Then
        .CEPExpedidor = ValidarCampo.RetirarMarcadores(PessoaExpedidor.CdEp)
      End If
      .UFExpedidor = PessoaExpedidor.DsSiglaUF
      If PessoaExpedidor.CdTelefone <> Nothing Then
        If Left(PessoaExpedidor.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Trim.Length < 9 Then
          .FoneExpedidor = Nothing
        Else
          .FoneExpedidor = Left(PessoaExpedidor.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace(" ", "")
        End If
      End If
      End If
      If Me.CdPessoaRecebedor > 0 Then
      .CNPJCPFRecebedor = ValidarCampo.RetirarMarcadores(PessoaRecebedor.CdCgcCpf)
      If (PessoaRecebedor.NoTipoPessoa = 2 OrElse PessoaRecebedor.NoTipoPessoa = 3) Then
        If PessoaRecebedor.CdIEstRg <> String.Empty Then
          .IERecebedor = ValidarCampo.RetirarMarcadores(PessoaRecebedor.CdIEstRg)
        End If
      End If
      .RazaoSocialRecebedor = PessoaRecebedor.NmPessoa
      .LogradouroRecebedor = PessoaRecebedor.NmLogradouro
      .LogradouroNumeroRecebedor = PessoaRecebedor.NoImovel
      .LogradouroComplementoRecebedor = PessoaRecebedor.DsComplemento
      .BairroRecebedor = PessoaRecebedor.NmBairro
      .CodigoMunicipioRecebedor = PessoaRecebedor._cidadeBO.CdCidadeIBGE
      .DescricaoMunicioRecebedor = PessoaRecebedor.NmCidade
      .LogradouroNumeroRecebedor = PessoaRecebedor.NoImovel
      If PessoaRecebedor.CdEp IsNot Nothing Then
        .CEPRecebedor = ValidarCampo.RetirarMarcadores(PessoaRecebedor.CdEp)
      End If
      .UFRecebedor = PessoaRecebedor.DsSiglaUF
      If PessoaRecebedor.CdTelefone <> Nothing Then
        If Left(PessoaRecebedor.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Trim.Length < 9 Then
          .FoneRecebedor = Nothing
        Else
          .FoneRecebedor = Left(PessoaRecebedor.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace(" ", "")
        End If
      End If
      End If
    ' The destinatario uses the same party shape, and its phone follows the same rule as the
    ' issuer's.
    If Me.CdPessoaDestinatario > 0 Then
      .RazaoSocialDestinatario = PessoaDestinatario.NmPessoa
      .CNPJCPFDestinatario = ValidarCampo.RetirarMarcadores(PessoaDestinatario.CdCgcCpf)
      If (PessoaDestinatario.NoTipoPessoa = 2 OrElse PessoaDestinatario.NoTipoPessoa = 3) Then
        If PessoaDestinatario.CdIEstRg <> String.Empty Then
          .IEDestinatario = ValidarCampo.RetirarMarcadores(PessoaDestinatario.CdIEstRg)
        End If
      End If
      .LogradouroDestinatario = PessoaDestinatario.NmLogradouro
      .LogradouroComplementoDestinatario = PessoaDestinatario.DsComplemento
      .BairroDestinatario = PessoaDestinatario.NmBairro
      .CodigoMunicipioDestinatario = PessoaDestinatario._cidadeBO.CdCidadeIBGE
      .DescricaoMunicioDestinatario = PessoaDestinatario.NmCidade
      .LogradouroNumeroDestinatario = PessoaDestinatario.NoImovel
      If PessoaDestinatario.CdEp IsNot Nothing Then
        .CEPDestinatario = ValidarCampo.RetirarMarcadores(PessoaDestinatario.CdEp)
      End If
      .UFDestinatario = PessoaDestinatario.DsSiglaUF
      If PessoaDestinatario.CdTelefone <> Nothing Then
        If Left(PessoaDestinatario.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Trim.Length < 9 Then
          .FoneDestinatario = Nothing
        Else
          .FoneDestinatario = Left(PessoaDestinatario.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace(" ", "")
        End If
      End If
    End If
      ' ValorTotal and ValorRecebido come from the stored freight and receivable amounts, not from
      ' the service lines read below.
      .ValorTotal = Me.VlFrete
      .ValorRecebido = Me.VlReceber

      Dim listServico As New Generic.List(Of ServicoCTeBO)
      ' Fetches every service line of this CT-e by issuer, user, type and number, with no service
      ' filter.
      listServico = Me._consultarServicoCTe(Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Nothing, Me.CdTipoCTe, Me.NoCTe)
      Dim i As Integer

      Dim decValorTotalServicoCalculado As Decimal
      ' Service lines fill up to six numbered slots in the order they are read. A seventh line
      ' throws before anything is sent.
      For Each Servico As ServicoCTeBO In listServico
        i += 1
        ' Example: three lines worth 100, 50 and 25 fill ValorServico, ValorServico2 and
        ' ValorServico3 and leave slots four to six unassigned.
        If i = 1 Then
          .DescricaoServicos = Servico.DsServicoTransporte
          .ValorServico = Servico.VlServico
          decValorTotalServicoCalculado += .ValorServico
        ElseIf i = 2 Then
          .DescricaoServicos2 = Servico.DsServicoTransporte
          .ValorServico2 = Servico.VlServico
          decValorTotalServicoCalculado += .ValorServico2
        ElseIf i = 3 Then
          .DescricaoServicos3 = Servico.DsServicoTransporte
          .ValorServico3 = Servico.VlServico
          decValorTotalServicoCalculado += .ValorServico3
        ElseIf i = 4 Then
          .DescricaoServicos4 = Servico.DsServicoTransporte
          .ValorServico4 = Servico.VlServico
          decValorTotalServicoCalculado += Servico.VlServico
        ElseIf i = 5 Then
          .DescricaoServicos5 = Servico.DsServicoTransporte
          .ValorServico5 = Servico.VlServico
          decValorTotalServicoCalculado += Servico.VlServico
        ElseIf i = 6 Then
          .DescricaoServicos6 = Servico.DsServicoTransporte
          .ValorServico6 = Servico.VlServico
          decValorTotalServicoCalculado += Servico.VlServico
        Else
          Throw New Exception("Foi incluido mais de 6 serviço para mesmo CTe é não permitido")
        End If
      Next

      Dim listNFeCTe As New Generic.List(Of NFeCTeBO)
      ' Every linked NF-e key is added to the list, and the NF-e values are summed into
      ' ValorCarga. Example: links worth 1000.00 and 250.50 give a ValorCarga of 1250.50.
      listNFeCTe = Me._consultarNFeCTe(Me.CdPessoaEmitente, Me.CdPessoaUsuaria, Me.CdTipoCTe, String.Empty, Me.NoCTe)
      Dim decValorTotalNFe As Decimal
      ' At least one linked NF-e is required. With none, the send stops with an exception before
      ' any XML is produced.
      If listNFeCTe.Count > 0 Then
        .ChavesAcessoNFe = New List(Of String)
        For Each NFeCTe As NFeCTeBO In listNFeCTe
          .ChavesAcessoNFe.Add(NFeCTe.DsChaveNFe)
          decValorTotalNFe += NFeCTe.VlNFe
        Next
        ' Pagamento is always "PAGO" once any NF-e is linked.
        .Pagamento = "PAGO"
      Else
        Throw New Exception("Não foi encontrado nenhum Nfe para esse CTe e não permitido")
      End If

      .ValorCarga = decValorTotalNFe
    End With

    ' A missing certificate stops the send before the XML classes are built with it.
    If Contexto.CertificadoBO.DsCertificado = Nothing Then
      Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
    End If
    ' The CT-e XML and the batch envelope are both built with the issuer UF's IBGE code and the
    ' certificate. The envelope also receives NoCTe.
    Dim xmlCT As New ValorCTe.XML.TCTe(Pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, DadosConhecimento, Contexto.CertificadoBO.DsCertificado, "", "")
    Dim enviCT As New ValorCTe.XML.TEnviCTe(Me.NoCTe, Pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, TipoAmbiente, Contexto.CertificadoBO.DsCertificado, "", "")

      enviCT.AddCTE(xmlCT)

      Dim retornoCTe As ValorCTe.XML.TRetEnviCTe
      Try
        ' A local copy of the XML is written before sending. Its file name is the key (the Id
        ' without its "CTe" prefix), then "_" and a timestamp; the "yyy" format still prints the
        ' full four-digit year. The recovery paths below find these copies by key and match their
        ' signature digest.
        xmlCT.Salvar(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCte\" + xmlCT.infCte.Id.Replace("CTe", "") + "_" + Date.Now.ToString("yyyMMddHHmmss") + ".xml", Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, xmlCT.infCte.Id.Replace("CTe", ""))
      ' The key is recorded with status 0 before the network call, so the row holds the key even
      ' if Enviar throws.
      _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", xmlCT.infCte.Id.Replace("CTe", ""), "", 0)
        ' The surrounding Try only rethrows, so any failure while saving, recording or sending
        ' leaves the method with that exception.
        retornoCTe = enviCT.Enviar(IcContingencia)
      Catch disp As Exception
        Throw disp
      End Try

      ' A send status of 104 leads to a wait and a receipt query, and 103 goes to the branch
      ' further down. Any other send status returns False without recording anything.
      If retornoCTe.cStat = 104 Then

        Dim retEnviCTeInfRec As ValorCTe.XML.TRetEnviCTeInfRec = retornoCTe.infRec

        ' Waits the returned tMed plus one second, or 10 seconds when tMed is empty. Example: tMed
        ' "3" sleeps 4000 ms. The calling thread is blocked meanwhile, and a non-numeric tMed
        ' makes Convert.ToInt32 throw.
        If String.IsNullOrEmpty(retEnviCTeInfRec.tMed) = False Then
          System.Threading.Thread.Sleep((Convert.ToInt32(retEnviCTeInfRec.tMed) + 1) * 1000)
        Else
          System.Threading.Thread.Sleep(10000)
        End If

        ' The receipt query uses the receipt number from the send response, plus the same UF,
        ' environment and certificate.
        Dim tConsReciCTe As New ValorCTe.XML.TConsReciCTe(retEnviCTeInfRec.nRec, Pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, TipoAmbiente, Contexto.CertificadoBO.DsCertificado, "", "")
        Dim objRetorno As ValorCTe.XML.TRetConsReciCTe
        objRetorno = tConsReciCTe.Enviar(IcContingencia)


        If objRetorno.cStat = "104" Then
          ' A 104 reply without protocols only records a message. Execution then falls to the end
          ' of the method and returns icretorno, which is never assigned and is therefore False.
          If objRetorno.protCTe Is Nothing Then
            _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, "Problemas ao enviar a CTe: " & objRetorno.cStat & " - " & objRetorno.xMotivo & ", Consulta retornada sem protocolo.")
          Else
          ' Only the first protocol is read. A protocol status of 100 stores the XML with its
          ' protocol, marks the row with status 1, key and protocol number, reloads the row,
          ' deletes the local copies and e-mails the destinatario when there is one.
          If objRetorno.protCTe(0).infProt.cStat = 100 Then

            Dim proc As New ValorCTe.XML.cteProc
            proc.CTe = xmlCT
            proc.protCTe = objRetorno.protCTe(0)
            ' The hosted save runs first; if it throws, the local save and the progress update
            ' below do not run.
            proc.SalvarBancoHospedadoBriviLio()
            proc.SalvarBancoLocal(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.NoCTe)

            _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", objRetorno.protCTe(0).infProt.chCTe, objRetorno.protCTe(0).infProt.nProt, 1)
            ' Reloads so the object reflects the row after the progress update; _enviarEmail below
            ' reads DsChaveCTe from it.
            Me._consultar()
            ' The pattern key + "_*.xml" matches every copy that earlier attempts saved for this
            ' key, and all of them are deleted.
            Dim files() As String = System.IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCte\", objRetorno.protCTe(0).infProt.chCTe + "_*.xml")
            For Each Str As String In files
              System.IO.File.Delete(Str)
            Next

            If (Me.CdPessoaDestinatario > 0) Then
              Me._enviarEmail()
            End If
            Return True
          ElseIf objRetorno.protCTe(0).infProt.cStat = 204 Then
            Dim objConsCTe As New ValorCTe.XML.TConsSitCTe(objRetorno.protCTe(0).infProt.chCTe.Replace("CTe", ""), Pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, TipoAmbiente, Contexto.CertificadoBO.DsCertificado, "", "")
            Dim objRetornoCons As ValorCTe.XML.TRetConsSitCTe = objConsCTe.Consultar(IcContingencia)

            If objRetornoCons.protCTe IsNot Nothing Then

              Dim objProtCTe As ValorCTe.XML.TProtCTe = objRetornoCons.protCTe

              If objProtCTe.infProt.cStat = 100 Then
                ' Each local copy for the key is read, and its signature digest is compared in
                ' Base64 with the digest in the protocol. The loop stops at the first match.
                Dim files() As String = System.IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCte\", objProtCTe.infProt.chCTe + "_*.xml")
                Dim xmlCTeConsulta As ValorCTe.XML.TCTe
                For Each Str As String In files
                  xmlCTeConsulta = ValorCTe.XML.TCTe.LerArqvuivo(Str)
                  If Convert.ToBase64String(xmlCTeConsulta.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(objProtCTe.infProt.digVal) Then
                    Exit For
                  End If
                Next
                If IsNothing(xmlCTeConsulta) Then Throw New Exception("NFe não encontrada para o digestvalue do retono da SEFAZ.")

                Dim proc As New ValorCTe.XML.cteProc
                proc.CTe = xmlCTeConsulta
                proc.protCTe = objProtCTe
                proc.SalvarBancoHospedadoBriviLio()
                proc.SalvarBancoLocal(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.NoCTe)

                _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", objProtCTe.infProt.chCTe, objProtCTe.infProt.nProt, 1)
                Me._consultar()
                For Each Str As String In files
                  System.IO.File.Delete(Str)
                Next

                If (Me.CdPessoaDestinatario > 0) Then
                  Me._enviarEmail()
                End If
                Return True

              Else
                ' A situation status other than 100 is recorded with the key and status 4, and the
                ' method returns False.
                _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objProtCTe.infProt.xMotivo & " - Status " & objProtCTe.infProt.cStat, objRetorno.protCTe(0).infProt.chCTe, , 4)
                Return False
              End If
            Else
              ' When the situation query returns no protocol, only the message of the 204 protocol
              ' is recorded.
              _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.protCTe(0).infProt.xMotivo & " - Status " & objRetorno.protCTe(0).infProt.cStat)
              Return False
            End If
          ElseIf objRetorno.protCTe(0).infProt.cStat = 205 Then

            ' Protocol statuses 205 and 206 are recorded with the key and protocol number, under
            ' status 3 and status 5 respectively. Any other protocol status is recorded as a
            ' message only.
            _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.protCTe(0).infProt.xMotivo & " - Status " & objRetorno.protCTe(0).infProt.cStat, objRetorno.protCTe(0).infProt.chCTe, objRetorno.protCTe(0).infProt.nProt, 3)
            Return False
          ElseIf objRetorno.protCTe(0).infProt.cStat = 206 Then

            _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.protCTe(0).infProt.xMotivo & " - Status " & objRetorno.protCTe(0).infProt.cStat, objRetorno.protCTe(0).infProt.chCTe, objRetorno.protCTe(0).infProt.nProt, 5)
            Return False
          Else
            _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.protCTe(0).infProt.xMotivo & " - Status " & objRetorno.protCTe(0).infProt.cStat)
            Return False
          End If
          End If
        End If

      ElseIf retornoCTe.cStat = 103 Then
        ' For send status 103, the receipt is queried only when infRec and tMed are both present.
        ' With tMed empty, the method sleeps 10 seconds and returns False without querying.
        If Not IsNothing(retornoCTe.infRec) Then
          Dim retEnviCTeInfRec As ValorCTe.XML.TRetEnviCTeInfRec = retornoCTe.infRec

          If String.IsNullOrEmpty(retEnviCTeInfRec.tMed) = False Then
            ' Same wait as in the 104 branch: tMed plus one second, so "2" waits 3000 ms.
            System.Threading.Thread.Sleep((Convert.ToInt32(retEnviCTeInfRec.tMed) + 1) * 1000)

            Dim tConsReciCTe As New ValorCTe.XML.TConsReciCTe(retEnviCTeInfRec.nRec, Pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, TipoAmbiente, Contexto.CertificadoBO.DsCertificado, "", "")
            Dim objRetorno As ValorCTe.XML.TRetConsReciCTe
            objRetorno = tConsReciCTe.Enviar(IcContingencia)

            If objRetorno.cStat = "104" Then
              If objRetorno.protCTe Is Nothing Then
                ' In this branch, a reply without protocols throws, whereas the 104 branch records
                ' a message instead.
                Throw New Exception("Problemas ao enviar a CTe: " & objRetorno.cStat & " - " & objRetorno.xMotivo & ", Consulta retornada sem protocolo.")
              Else
              If objRetorno.protCTe(0).infProt.cStat = "100" Then
                ' The pattern key + "*.xml" has no underscore, so it also matches any file whose
                ' name merely starts with the key.
                Dim files() As String = System.IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCte\", objRetorno.protCTe(0).infProt.chCTe + "*.xml")
                Dim xmlCTeConsulta As ValorCTe.XML.TCTe
                For Each Str As String In files
                  xmlCTeConsulta = ValorCTe.XML.TCTe.LerArqvuivo(Str)
                  If Convert.ToBase64String(xmlCTeConsulta.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(objRetorno.protCTe(0).infProt.digVal) Then
                    Exit For
                  End If
                  ' The variable is reset after each file that does not match, so it ends as
                  ' Nothing unless some copy's digest matched. In that case the test below throws.
                  xmlCTeConsulta = Nothing
                Next
                If IsNothing(xmlCTeConsulta) Then Throw New Exception("NFe não encontrada para o digestvalue do retono da SEFAZ.")

                Dim proc As New ValorCTe.XML.cteProc
                proc.CTe = xmlCTeConsulta
                proc.protCTe = objRetorno.protCTe(0)
                ' This branch sets the processed document's version to "3.00", while the 104
                ' branch leaves it unassigned.
                proc.versao = "3.00"
                proc.SalvarBancoHospedadoBriviLio()
                proc.SalvarBancoLocal(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.NoCTe)

                _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", objRetorno.protCTe(0).infProt.chCTe, objRetorno.protCTe(0).infProt.nProt, 1)
                Me._consultar()

                For Each Str As String In files
                  System.IO.File.Delete(Str)
                Next

                If (Me.CdPessoaDestinatario > 0) Then
                  Me._enviarEmail()
                End If
                Return True
              ElseIf objRetorno.protCTe(0).infProt.cStat = "539" Then
                ' The key is cut from the rejection text as the 44 characters right after
                ' "chCTe:". Example: if "chCTe:" starts at index 20, characters 26 to 69 are
                ' taken. If the marker is missing, IndexOf gives -1 and the cut starts at position
                ' 5; a text too short for 44 characters throws.
                Dim chCTe As String = objRetorno.protCTe(0).infProt.xMotivo.Substring(objRetorno.protCTe(0).infProt.xMotivo.IndexOf("chCTe:") + 6, 44)
                Dim files() As String = System.IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCte\", chCTe + "_*.xml")
                Dim xmlNfeConsulta As ValorCTe.XML.TCTe
                For Each Str As String In files
                  xmlNfeConsulta = ValorCTe.XML.TCTe.LerArqvuivo(Str)
                  If Convert.ToBase64String(xmlNfeConsulta.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(objRetorno.protCTe(0).infProt.digVal) Then
                    Exit For
                  End If
                  xmlNfeConsulta = Nothing
                  ' For each copy whose digest does not match, the rejection message is recorded
                  ' and the row is reloaded before the next file is tried.
                  _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.protCTe(0).infProt.cStat & " - " & objRetorno.protCTe(0).infProt.xMotivo)
                  Me._consultar()
                Next
                If IsNothing(xmlNfeConsulta) Then Throw New Exception("NFe não encontrada para o digestvalue do retono da SEFAZ.")
                Dim proc As New ValorCTe.XML.cteProc
                proc.CTe = xmlNfeConsulta
                proc.protCTe = objRetorno.protCTe(0)
                proc.versao = "3.00"
                proc.SalvarBancoHospedadoBriviLio()
                proc.SalvarBancoLocal(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.NoCTe)

                ' The progress update uses the key taken from the message, not a key from the
                ' protocol.
                _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", chCTe, objRetorno.protCTe(0).infProt.nProt, 1)
                Me._consultar()

                For Each Str As String In files
                  System.IO.File.Delete(Str)
                Next

                If (Me.CdPessoaDestinatario > 0) Then
                  Me._enviarEmail()
                End If
                Return True
              Else
                ' Any other protocol status is recorded as a message; the row is reloaded and the
                ' method returns False.
                _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.protCTe(0).infProt.cStat & " - " & objRetorno.protCTe(0).infProt.xMotivo)
                Me._consultar()
                Return False
              End If
              End If
            End If
          Else
            ' With infRec present but tMed empty, the method only waits. Execution then falls
            ' through to the final return, which is False.
            System.Threading.Thread.Sleep(10000)
          End If
        End If
      Else
        ' Send statuses other than 103 and 104 return False with no progress recorded.
        Return False
      End If
    ' Reached by the paths that did not return earlier. icretorno is never assigned, so this
    ' returns False.
    Return icretorno
	End Function
#End Region
#Region "IMPRESSÕES"
	''' <summary>
	''' Generates the DACTE PDF from the stored document by DsChaveCTe and returns True once
	''' generation returns. The progress update with status 4 is skipped when IcNFCeOffLine is True.
	''' </summary>
	Friend Function _imprimirDanfe(ByVal IcNFCeOffLine As Boolean) As Boolean
    Dim icretorno As Boolean = False

    Dim pDacTe As New ValorCTe.PDF.DACTE
    pDacTe.GetDACTe(BDados.Conexao, Me.DsChaveCTe)
    icretorno = True
    If IcNFCeOffLine = False Then _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", "", "", 4)
    Return icretorno
  End Function

  ''' <summary>
  ''' Generates the same PDF and always records status 4. It always returns False, because icretorno
  ''' is never set to True.
  ''' </summary>
  Friend Function _visualizarDacte() As Boolean
    Dim icretorno As Boolean = False

    Dim pDacTe As New ValorCTe.PDF.DACTE
    pDacTe.GetDACTe(BDados.Conexao, Me.DsChaveCTe)
    _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", "", "", 4)
    Return icretorno
  End Function

#End Region
#Region "Inutilização"
  ''' <summary>
  ''' Voids the single number NoCTe, which is passed as both the start and the end of the range,
  ''' with DsJustificativa as the reason. Returns True only for status 102.
  ''' </summary>
  Friend Function _inutilizarSefaz(ByVal IcContingencia As Boolean) As Boolean

    Dim TipoAmbiente As BriviLio.ValorCTe.TipoAmbiente
    If My.Computer.Name = "NBDEV01" Then
      TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
    Else
      If My.Computer.Name.Length < 8 Then
        TipoAmbiente = ValorCTe.TipoAmbiente.Producao
      Else
        If (My.Computer.Name <> "NBDEVPC02" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEV004" AndAlso My.Computer.Name <> "DESKTOP-DEV0005") OrElse My.Computer.Name = "DEV-HOMOLOG" Then
          TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
        Else
          TipoAmbiente = ValorCTe.TipoAmbiente.Producao
        End If
      End If
    End If

    ' The issuer person, city and UF must load, and a certificate must exist, before the request
    ' is built.
    Dim pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
    If pessoa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
    Dim cidade As CidadeBO = pessoa._obterCidade(False)
    If cidade Is Nothing Then Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
    Dim uf As UFBO = cidade._obterUF(False)
    If uf Is Nothing Then Throw New Exception("Não possivel obter a UF na Nota de Saida")
    If Contexto.CertificadoBO.DsCertificado = Nothing Then
      Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
    End If
    ' The issuer document is stripped of ".", "/" and "-" before use; for example
    ' "12.345.678/0001-90" becomes "12345678000190". The third argument is a fixed 0.
    Dim PInutCTe As New ValorCTe.XML.TInutCTe(pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), 0, TipoAmbiente, Contexto.CertificadoBO.DsCertificado, Me.NoCTe, Me.NoCTe, Me.DsJustificativa)
    Dim objRetorno As ValorCTe.XML.TRetInutCTe = PInutCTe.Enviar(pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, TipoAmbiente, IcContingencia, Contexto.CertificadoBO.DsCertificado)

    ' Status 102 records status 5 with the protocol and returns True. Status 563, or the exact
    ' rejection text for an existing request over the same range, also records status 5 but
    ' returns False. Any other result records only the message.
    If objRetorno.infInut.cStat = 102 Then
      _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, "", "", objRetorno.infInut.nProt, 5)
      Return True
    ElseIf objRetorno.infInut.cStat = 563 OrElse objRetorno.infInut.xMotivo = "Rejeicao: Ja existe pedido de Inutilizacao com a mesma faixa de inutilizacao" Then
      _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, "", "", objRetorno.infInut.nProt, 5)
      Return False
    Else
      _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.infInut.xMotivo & " - Status " & objRetorno.infInut.cStat)
      Return False
    End If
  End Function
#End Region
#Region "Cancelamento"

  ''' <summary>
  ''' Sends a cancellation event for the stored CT-e identified by DsChaveCTe, with DsJustificativa
  ''' as the reason. Returns True on status 135 and also in the duplicate-event case.
  ''' </summary>
  Friend Function _cancelarSefaz(ByVal IcContingencia As Boolean) As Boolean
    Dim TipoAmbiente As BriviLio.ValorCTe.TipoAmbiente
    If My.Computer.Name = "NBDEV01" Then
      TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
    Else
      If My.Computer.Name.Length < 8 Then
        TipoAmbiente = ValorCTe.TipoAmbiente.Producao
      Else
        If (My.Computer.Name <> "NBDEVPC02" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEV004" AndAlso My.Computer.Name <> "DESKTOP-DEV0005") OrElse My.Computer.Name = "DEV-HOMOLOG" Then
          TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
        Else
          TipoAmbiente = ValorCTe.TipoAmbiente.Producao
        End If
      End If
    End If

    Dim pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
    If pessoa Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria no Cte")
    ' The destinatario is required: with CdPessoaDestinatario 0, this lookup throws before the
    ' event is built. Its document is used when the event is saved.
    Dim PessoaDestinatario As PessoaBO = Me._obterPessoaDestinatario(False)
    If pessoa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa destinataria no Cte")
    Dim CTe As New ValorCTe.XML.cteProc
    ' The stored processed document is read from the local database by user, type and key, and
    ' passed to the event.
    CTe.Ler(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.DsChaveCTe)
    If Contexto.CertificadoBO.DsCertificado = Nothing Then
      Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
    End If
    Dim TEvento As New ValorCTe.XML.TEvento(pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), CTe, Me.DsJustificativa, pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, Contexto.CertificadoBO.DsCertificado)
    ' The event is saved to the database before it is sent, together with the issuer and
    ' destinatario documents stripped of punctuation.
    TEvento.SalvarCCeBanco(pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), PessoaDestinatario.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""))
    Dim objRetorno As ValorCTe.XML.TRetEvento = TEvento.Enviar(IcContingencia, Contexto.CertificadoBO.DsCertificado)

    ' Status 135 stores the event together with its response (version "3.00") and records status
    ' 2.
    If objRetorno.infEvento.cStat = 135 Then
      Dim procEvento As New ValorCTe.XML.TProcEvento
      procEvento.eventoCTe = TEvento
      procEvento.retEventoCTe = objRetorno
      procEvento.versao = "3.00"
      procEvento.SalvarBancoLocal(pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), PessoaDestinatario.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""))
      _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", "", "", 2)
      Return True
    ElseIf objRetorno.infEvento.cStat = 573 OrElse objRetorno.infEvento.xMotivo = "Rejeicao: Duplicidade de Evento" Then
      _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.infEvento.xMotivo & " - Status " & objRetorno.infEvento.cStat)
      Return True
    Else
      _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, objRetorno.infEvento.xMotivo & " - Status " & objRetorno.infEvento.cStat)
      Return False
    End If
  End Function

#End Region
  ''' <summary>
  ''' Mails the DACTE PDF and the processed XML to the destinatario. Returns True only when the send
  ''' call finishes without error. Returns False when no address is found, or when a send not
  ''' started from the form fails.
  ''' </summary>
  Friend Function _enviarEmail(Optional ByVal IcEnviarEmailDoFormulario As Boolean = False, Optional ByVal DsEmailPDV As String = "") As Boolean
    Dim PessoaDestinatario As PessoaBO = Nothing
    If Me.CdPessoaDestinatario > 0 Then
      PessoaDestinatario = Me._obterPessoaDestinatario(False)
      If PessoaDestinatario Is Nothing Then Throw New Exception("Não possivel obter a Pessoa no Cte")
    End If
    ' The recipient is chosen in this order. With no destinatario or no accounts-payable address,
    ' a call from the form prompts for an address (when DsEmailPDV is empty) or uses DsEmailPDV,
    ' and any other call gives up. Otherwise, both stored addresses are joined with ";" when a
    ' client address exists, or the accounts-payable address is used alone.
    Dim email As String
    ' OrElse matters here: when CdPessoaDestinatario is 0, PessoaDestinatario is Nothing and its
    ' address is never read. VB also treats an empty address as Nothing in this test.
    If (Me.CdPessoaDestinatario = Nothing OrElse PessoaDestinatario.NmEMailContasPagar = Nothing) Then
      If IcEnviarEmailDoFormulario = True AndAlso DsEmailPDV = String.Empty Then
        ' InputBox shows a modal dialog. Cancel returns an empty string, which ends the method
        ' without sending.
        email = InputBox("Não exite email cadastrado  Cte :" & Me.NoCTe.ToString & ", informe ou clique em <cancelar> para desistir.", "Enviar Email")
        If email = String.Empty Then
          Exit Function
        End If
      ElseIf IcEnviarEmailDoFormulario = True AndAlso DsEmailPDV <> String.Empty Then
        email = DsEmailPDV
        If email = String.Empty Then
          Exit Function
        End If
      Else
        Exit Function
      End If
    ElseIf PessoaDestinatario.NmEMailContasPagar <> Nothing And PessoaDestinatario.DsEMailCliente <> Nothing Then
      email = PessoaDestinatario.NmEMailContasPagar & ";" & PessoaDestinatario.DsEMailCliente
    Else
      email = PessoaDestinatario.NmEMailContasPagar
    End If


    ' The subject and body are fixed text plus the customer's trade name and the CT-e number.
    Dim assunto As String = "Conhecimento de Transporte Eletrônico; " & Contexto.NmFantasiaCliente
    Dim sb As New System.Text.StringBuilder
    sb.AppendLine("Anexo os arquivos XML e DACTE referente a Cte: " & Me.NoCTe.ToString)
    sb.AppendLine("")
    sb.AppendLine(", Esse é um e-mail automatico")

    ' The XML attachment is stored in the contingency folder under the key. If it is missing, it
    ' is downloaded from the database, and the PDF is generated only when absent. If the XML
    ' already exists, the PDF is always regenerated.
    If Not File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCteDeContigencia\" + Me.DsChaveCTe + ".xml") Then
      ValorCTe.XML.cteProc.BaixarXml(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.DsChaveCTe, Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCteDeContigencia\" + Me.DsChaveCTe + ".xml")
      If Not File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\Dacte\" + Me.DsChaveCTe + "-Cte.pdf") Then
        Dim pDacTe As New ValorCTe.PDF.DACTE
        pDacTe.GetDACTe(BDados.Conexao, Me.DsChaveCTe)
      End If
    Else
      Dim cte As ValorCTe.XML.cteProc = ValorCTe.XML.cteProc.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCteDeContigencia\" + Me.DsChaveCTe + ".xml")
      Dim pDacTe As New ValorCTe.PDF.DACTE
      pDacTe.GetDACTe(BDados.Conexao, Me.DsChaveCTe)
    End If
    ' The two attachment paths are joined with ";", PDF first, into the single string the mail
    ' helper takes.
    Dim Anexo As String = Constante.CAMIMHO_ARQUIVOS_COMUNS + "\Dacte\" + Me.DsChaveCTe + "-Cte.pdf;" & Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCteDeContigencia\" + Me.DsChaveCTe + ".xml"
    ' A send started from the form logs a failure and rethrows it. The automatic send called after
    ' authorization only logs it, so _enviarParaSefaz still returns True.
    If IcEnviarEmailDoFormulario = True Then
      Try
        GerarEMail.EMail.EnviarEMailPeloGenerico(Constante.SERVIDORSMTP, Constante.PORTA, Constante.SSL, Constante.USUARIO, Constante.SENHA, Constante.EMAILREMETENTE, email, assunto, Anexo, sb.ToString)
        _enviarEmail = True
      Catch ErroEnviarEmail As Exception
        LogErros.Escrever(My.Application.Log, ErroEnviarEmail, TraceEventType.Error, Contexto.IdClienteBD)
        Throw ErroEnviarEmail
      End Try
    Else
      Try
        GerarEMail.EMail.EnviarEMailPeloGenerico(Constante.SERVIDORSMTP, Constante.PORTA, Constante.SSL, Constante.USUARIO, Constante.SENHA, Constante.EMAILREMETENTE, email, assunto, Anexo, sb.ToString)
        _enviarEmail = True
      Catch ErroEnviarEmail As Exception
        LogErros.Escrever(My.Application.Log, ErroEnviarEmail, TraceEventType.Error, Contexto.IdClienteBD)
      End Try
    End If
  End Function
#Region "APENAS FUNCÕES"
	''' <summary>
	''' Writes the stored XML for this CT-e to DsCaminho, using the given SQL Server connection
	''' instead of the shared handle. Returns True or throws.
	''' </summary>
	Friend Function _baixarXml(ByRef DsConexaoLocal As SqlClient.SqlConnection, ByVal DsCaminho As String) As Boolean
		Dim ic As Boolean = False
		Try
			ValorCTe.XML.cteProc.BaixarXml(DsConexaoLocal, Me.CdPessoaUsuaria, Me.CdTipoCTe, Me.DsChaveCTe, DsCaminho)
			ic = True
		Catch ex As Exception
			Throw ex
		End Try
		Return ic
	End Function
	''' <summary>
	''' Forwards the progress update to the DAL on this object's handle, with status defaulting to
	''' 0. Every caller in this class passes Contexto.CdPessoaUsuaria rather than the row's own user
	''' code.
	''' </summary>
	Friend Sub _atualizarAndamentoCTe(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCTe As Integer, ByVal CdPessoaEmitente As Integer, ByVal NoCTe As Integer, ByVal DsMotivoRejeicao As String, Optional ByVal DsChaveCTe As String = "", Optional ByVal DsProtocoloCTe As String = "", Optional ByVal NoStatusCTe As Comum.Enumerador.StatusNFE = 0)
		Dim dal As ICTeDAL = FabricaDeDados.FabricarCTeDAL()
		dal._atualizarAndamentoCTe(Me.BDados, CdPessoaUsuaria, CdTipoCTe, CdPessoaEmitente, NoCTe, DsMotivoRejeicao, DsChaveCTe, DsProtocoloCTe, NoStatusCTe)
	End Sub
	''' <summary>
	''' Queries the situation of the CT-e with key DsChave and reconciles the local row. Returns an
	''' empty string when there is nothing to report, or "status*motive" when the result was
	''' recorded as a rejection. Example: status "217" with motive "X" returns "217*X".
	''' </summary>
	Friend Function _verificarStatusDoCteNoSefaz(ByVal IcContingencia As Boolean, ByVal DsChave As String) As String
    Dim NoStatusRetorno As String = String.Empty
    Dim TipoAmbiente As BriviLio.ValorCTe.TipoAmbiente
    If My.Computer.Name = "NBDEV01" Then
      TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
    Else
      If My.Computer.Name.Length < 8 Then
        TipoAmbiente = ValorCTe.TipoAmbiente.Producao
      Else
        If (My.Computer.Name <> "NBDEVPC02" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEV004" AndAlso My.Computer.Name <> "DESKTOP-DEV0005") OrElse My.Computer.Name = "DEV-HOMOLOG" Then
          TipoAmbiente = ValorCTe.TipoAmbiente.Homologacao
        Else
          TipoAmbiente = ValorCTe.TipoAmbiente.Producao
        End If
      End If
    End If

    Dim Pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
    If Pessoa Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
    ' The key is used as given, without stripping a "CTe" prefix, and no certificate check runs
    ' before the query.
    Dim objCTeConsulta As New ValorCTe.XML.TConsSitCTe(DsChave, Pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, TipoAmbiente, Contexto.CertificadoBO.DsCertificado, "", "")
    Dim retConsSitCTe As ValorCTe.XML.TRetConsSitCTe = objCTeConsulta.Consultar(IcContingencia)
    ' Reconciliation runs only when a protocol came back and the status is not 217. Within that
    ' case, any status other than 100 returns an empty string with nothing recorded.
    If retConsSitCTe.cStat <> "217" AndAlso retConsSitCTe.protCTe IsNot Nothing Then

      If retConsSitCTe.cStat = "100" Then

        Try
          ' Local copies are found with key + "*.xml". DsHash keeps the digest of the last file
          ' read, so it can be quoted in the message below.
          Dim files() As String = System.IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlCte\", DsChave + "*.xml")
          Dim CTeConsulta As ValorCTe.XML.TCTe
          Dim DsHash As String = String.Empty
          For Each Str As String In files
            CTeConsulta = ValorCTe.XML.TCTe.LerArqvuivo(Str)

            DsHash = Convert.ToBase64String(CTeConsulta.Signature.SignedInfo.Reference.DigestValue)
            If Convert.ToBase64String(CTeConsulta.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(retConsSitCTe.protCTe.infProt.digVal) Then
              Exit For
            End If
          Next
          If IsNothing(CTeConsulta) = False Then
            Dim proc As New ValorCTe.XML.cteProc
            proc.CTe = CTeConsulta
            proc.protCTe = retConsSitCTe.protCTe
            proc.versao = "3.00"
            ' A failure while saving to the hosted database is written to a text log and ignored,
            ' so the local save and the progress update still run.
            Try
              proc.SalvarBancoHospedadoBriviLio()
            Catch salvarBancoHospedadoBriviLio As Exception
              LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroHospedadoXmlCte", salvarBancoHospedadoBriviLio.Message, salvarBancoHospedadoBriviLio, Contexto.IdClienteBD)
            End Try
            proc.SalvarBancoLocal(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.NoCTe)
            ' The row is marked with status 1, the key and the protocol; every copy that matches
            ' the pattern is then deleted.
            _atualizarAndamentoCTe(Contexto.CdPessoaUsuaria, Me.CdTipoCTe, Me.CdPessoaEmitente, Me.NoCTe, " ", DsChave, proc.protCTe.infProt.nProt, 1)
            For Each Str As String In files
              System.IO.File.Delete(Str)
            Next
          Else
            ' When no local copy was read, the motive is stored on the object and written through
            ' _alterar. _alterar validates first and can throw for a stale checksum.
            Me.DsMotivoRejeicao = "Status: " & retConsSitCTe.cStat & ", Descrição: " & retConsSitCTe.xMotivo & ", Cte não encontrada para o digestvalue '" & DsHash & "' do retono da SEFAZ. "
            _alterar()
            NoStatusRetorno = retConsSitCTe.cStat & "*" & retConsSitCTe.xMotivo
          End If

        Catch ex As Exception
          Throw ex
        End Try

      End If
    Else
      ' Status 217, or a reply without a protocol, is stored in DsMotivoRejeicao through _alterar
      ' and returned as "status*motive".
      Me.DsMotivoRejeicao = "Status: " & retConsSitCTe.cStat & ", Descrição: " & retConsSitCTe.xMotivo
      _alterar()
      NoStatusRetorno = retConsSitCTe.cStat & "*" & retConsSitCTe.xMotivo
  End If
    Return NoStatusRetorno
  End Function
#Region "AUXILIARES "
  ''' <summary>
  ''' Returns "MD-5: " followed by the hash of ArquivosPAF-ECF.txt in the application folder. Throws
  ''' when the file is missing or its version line does not match the application version.
  ''' </summary>
  Private Function _obterInformacaoAdicionarl() As String
    If Not File.Exists(System.AppDomain.CurrentDomain.BaseDirectory + "ArquivosPAF-ECF.txt") Then
      Throw New Exception("Não foi encontrado o ArquivosPAF-ECF.txt para gerar o MD5")
    End If
    If Me._verificaVersaoDoArquvivo(System.AppDomain.CurrentDomain.BaseDirectory + "ArquivosPAF-ECF.txt") Then
      Throw New Exception("A versão do ArquivosPAF-ECF.txt esta diferente do sistema da Nota Fiscal, entre em contato com suporte técnico")
    End If
    Return "MD-5: " & MD5DeArquivo.GerarMD5DoAquivo(System.AppDomain.CurrentDomain.BaseDirectory + "ArquivosPAF-ECF.txt")
  End Function

  ''' <summary>
  ''' Reads lines until it finds one starting with "N2", then compares that line's characters 68 to
  ''' 71 with characters 6 to 9 of the application version text. Returns True when they differ.
  ''' Example: version "10.20.1234.5" yields "1234".
  ''' </summary>
  Private Function _verificaVersaoDoArquvivo(ByVal DsCaminhoDoArquivo As String) As Boolean  'Verificar a Versão do Arquivo com a Versão do Sistema
    Dim arquivoLeitura As New StreamReader(DsCaminhoDoArquivo)
    Dim linha As String = String.Empty
    Dim IcVersaoDireferente As Boolean = False
    Try
    Do
      linha = arquivoLeitura.ReadLine()
      ' Preconditions: an "N2" line must exist, and every line read before it must have at least
      ' two characters. ReadLine returns Nothing at the end of the file.
      If linha.Substring(0, 2) = "N2" Then
        Dim versao As String = My.Application.Info.Version.ToString
        ' The N2 line must be at least 72 characters long and the version text at least 10, or
        ' Substring throws.
        If linha.Substring(68, 4) <> versao.Substring(6, 4) Then
          IcVersaoDireferente = True
        End If
        arquivoLeitura.Close()
        Exit Do
      End If
    Loop
    Finally
      ' Finally closes the reader on every path. On the match path, the explicit Close above runs
      ' first, and closing a StreamReader twice is allowed.
      arquivoLeitura.Close()
    End Try
    Return IcVersaoDireferente
  End Function
#End Region
#End Region

End Class
