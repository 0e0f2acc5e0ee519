' Holds one manifest row, keyed by CdPessoaUsuaria and NoMDFe, and moves it between the database,
' the MDF-e web service and files under Constante.CAMIMHO_ARQUIVOS_COMUNS. Tracked setters mark
' the object as changed. _consultar loads a row and clears that mark, and _salvar routes to
' _incluir or _alterar, both of which are gated by _validar. Related records are loaded on demand
' into Friend caches tied to Contexto.IdConexao. _enviarParaSefaz builds and sends the document
' and stores the key, receipt and protocol through _atualizarAndamentoMDFe. The closing,
' cancelling, driver and print methods then depend on DsXML, DsChave and the protocol fields that
' a later reload brings back.
Imports MDFe
Imports MDFe.Classes
Imports MDFe.Damdfe
Imports MDFe.Damdfe.Fast
Imports DFe.Classes
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DFe
Imports System.Data.Common
Imports System.Net

''' <summary>
''' Business object for one MDF-e row keyed by CdPessoaUsuaria and NoMDFe. It loads and saves
''' the row, lazily caches related records, builds and sends the manifest, runs closing,
''' cancelling and driver events, and prints the PDF.
''' </summary>
Public Class MDFeBO

#Region "Atributos"

    Private _conexao As DbConnection
    ''' <summary>
    ''' These are the codes of related rows, and 0 stands for unset throughout this class. Each
    ''' _obter getter throws on 0, and _validar rejects 0 for the required ones. _enviarParaSefaz
    ''' leaves out the trailer, contracting-party and insurer blocks when their code is 0. None of
    ''' these codes is checked against the database when it is set; a wrong code only surfaces when
    ''' its getter runs the lookup.
    ''' </summary>
    Private _cdCidadeOrigem As Integer
    Private _cdMotorista As Integer
    Private _cdTransportador As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdUfFim As Integer
    Private _cdVeiculoReboque1 As Integer
    Private _cdVeiculoReboque2 As Integer
    Private _cdVeiculoReboque3 As Integer
    Private _cdVeiculoTracao As Integer
    ''' <summary>
    ''' This is the access key of the manifest, and nothing in this class computes it.
    ''' _enviarParaSefaz passes the key cut from the service reply to _atualizarAndamentoMDFe, and
    ''' the field only changes when _consultar reads the row back. It names every event XML file and
    ''' the PDF, so two manifests sharing a key would overwrite each other's files.
    ''' </summary>
    Private _dsChave As String
    Private _dsLoteAbertura As String
    Private _dsLoteFechamento As String
    Private _dsObservacao As String
    ''' <summary>
    ''' The event methods never assign these protocol fields directly. They hand their values to
    ''' _atualizarAndamentoMDFe by position, and the object sees them only after _consultar reloads
    ''' the row. _enviarParaSefaz does that reload after authorisation, and the other event methods
    ''' do not, so after closing or cancelling the in-memory protocol fields still hold their
    ''' earlier values.
    ''' </summary>
    Private _dsProtocoloAbertura As String
    Private _dsProtocoloCancelamento As String
    Private _dsProtocoloFechamento As String
    ''' <summary>
    ''' Date.MinValue means unset, both after Limpar and when the column is null. Besides being
    ''' persisted, this value becomes the emission time DhEmi of the document. A change to the
    ''' departure date after sending therefore no longer matches the emission time already
    ''' authorised.
    ''' </summary>
    Private _dtSaida As Date
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' This is the second half of the key. When it is 0 on insert, _incluir asks the DAL for a
    ''' number. The same value fills both NMDF and CMDF of the document, is passed to every
    ''' _atualizarAndamentoMDFe call, and appears in validation and IBGE error messages.
    ''' </summary>
    Private _noMDFe As Integer
    Private _noModal As Integer
    ''' <summary>
    ''' This is the stored status code. The two print methods leave the status untouched when it is
    ''' 6 and otherwise move it to Geradaodanfe. Other methods change the status only through the
    ''' NoStatus slot of _atualizarAndamentoMDFe, and the field itself follows only after a reload.
    ''' </summary>
    Private _noStatusMDFe As Integer
    Private _noTipoEmissao As Integer
    Private _noTipoEmitente As Integer
    Private _noTipoTransportador As Integer
    ''' <summary>
    ''' These quantities are kept on the row, and _validar requires each of them to be non-zero. The
    ''' totals sent in the document are summed from the linked CTe and NFe records, not copied from
    ''' these fields. The stored values and the sent totals can therefore differ without any check
    ''' here.
    ''' </summary>
    Private _qtDocumento As Integer
    Private _qtPesoCarga As Decimal
    Private _vlTotalCarga As Decimal
    ''' <summary>
    ''' These descriptive texts are loaded with the row. _clonarObjeto does not copy them,
    ''' _objetoEIgual does not compare them, and none of them is used to build the document, because
    ''' the send flow reloads the related records instead. Editing them alone never causes _alterar
    ''' to write.
    ''' </summary>
    Private _dsStatusMDFe As String
    Private _dsTipoEmissao As String
    Private _dsTipoEmitente As String
    Private _dsTipoTransportador As String
    Private _nmMotorista As String
    Private _nmTransportador As String
    Private _nmCidadeOrigem As String
    Private _nmUFFim As String
    Private _dsVeiculoTracao As String
    Private _dsVeiculoReboque1 As String
    Private _dsVeiculoReboque2 As String
    Private _dsVeiculoReboque3 As String
    ''' <summary>
    ''' This is the cancellation reason sent by _cancelarSefaz. _consultar never reads it, so the
    ''' caller must set it on the object after any load and before cancelling. Limpar resets it to
    ''' String.Empty.
    ''' </summary>
    Private _dsJustificativa As String
    ''' <summary>
    ''' This holds the rejection or status text of the row. The service methods write it through the
    ''' third argument of _atualizarAndamentoMDFe. They send a single space on success and a status
    ''' with its reason on failure or on a query.
    ''' </summary>
    Private _dsMotivoRejeicao As String
    ''' <summary>
    ''' These are optional links. A contracting party or an insurer is put in the document only when
    ''' its code is above 0. The product code has no such option, because _enviarParaSefaz throws
    ''' without it after most of the document is built.
    ''' </summary>
    Private _cdPessoaContratante As Integer
    Private _cdPessoaSeguradora As Integer
    Private _cdProdutoTransportador As Integer
    ''' <summary>
    ''' This records who is responsible for the insurance. Only the values 1 and 2 change which
    ''' document field gets the insurer's digits, and the value itself is always sent unchanged as
    ''' RespSeg.
    ''' </summary>
    Private _noResponsavelSeguro As Integer
    ''' <summary>
    ''' These hold the policy number and the endorsement list. DsApolice goes into NApol as it is.
    ''' DsAverbacao holds several endorsements separated by ';', and each piece becomes one NAver
    ''' entry.
    ''' </summary>
    Private _dsApolice As String
    Private _dsAverbacao As String
    ''' <summary>
    ''' This is the weight unit code, sent as CUnid of the totals block after a round trip through
    ''' PadLeft and CInt.
    ''' </summary>
    Private _noUnidadeDeMedidaDoPeso As Integer
    ''' <summary>
    ''' This is the closing protocol. _encerrarMDFe and _encerrarMDFePelaChave pass it as the tenth
    ''' argument of _atualizarAndamentoMDFe, so it reaches the object only through a reload.
    ''' </summary>
    Private _dsProtocoloEncerramento As String
    ''' <summary>
    ''' This holds the manifest XML as bytes. Closing, cancelling, adding a driver, printing and
    ''' downloading all decode it as UTF-8, so it must be loaded before those calls. Only _consultar
    ''' or a caller sets it, and sending a document does not fill it.
    ''' </summary>
    Private _DsXML() As Byte
    ''' <summary>
    ''' This is the checksum read with the row. Nothing here recomputes it. Limpar sets it to 0, and
    ''' _clonarObjeto does not copy it, so the clone used by _registroFoiAlterado gets the stored
    ''' value only from its own reload.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' This decides the save path in _salvar and whether _validar checks the checksum.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' Unlike IcSincronizado, this flag is neither stored nor compared. It only switches off every
    ''' check in _validar, including the checksum test that protects against a stale update.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' This is the database handle passed to every DAL call and to each related object created
    ''' here. Replacing it through DefinirBDados does not rebuild objects that are already cached.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' This is the dirty mark for the tracked setters. Only FoiAtualizado reads it, so nothing in
    ''' the save path depends on it; _alterar decides by comparing with a reloaded clone instead.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' This records the Contexto.IdConexao value at the last cache rebuild. It is shared by
    ''' every _obter getter.
    ''' </summary>
    Private _idConexaoCarregada As Integer


    ''' <summary>
    ''' These caches for related records are filled on demand by the _obter getters and set to
    ''' Nothing when a lookup fails. Friend access lets other code in the assembly read or replace
    ''' them directly, which bypasses the code check the getters make.
    ''' </summary>
    Friend _PessoaEmitenteBO As PessoaBO
    Friend _PessoaMotoristaBO As MotoristaBO
    Friend _PessoaTransportadorBO As TransportadorBO
    Friend _PessoaContratanteBO As PessoaBO
    Friend _PessoaSeguradoraBO As PessoaBO
    Friend _ProdutoTransportadorBO As ProdutoTransportadorBO
    Friend _CidadeOrigemBO As CidadeBO
    Friend _UFFimBO As UFBO
    Friend _VeiculoTracaoBO As VeiculoTransportadorBO
    Friend _VeiculoReboque1BO As VeiculoTransportadorBO
    Friend _VeiculoReboque2BO As VeiculoTransportadorBO
    Friend _VeiculoReboque3BO As VeiculoTransportadorBO


#End Region

#Region "Construtor"

    ''' <summary>
    ''' Only the handle is stored. String fields start as Nothing instead of String.Empty until
    ''' Limpar or _consultar runs. VB's = treats Nothing and "" as equal, so neither the setters'
    ''' change test nor _objetoEIgual sees a difference between them.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Each tracked setter raises _icFoiAtualizado only when the value actually changes.
    ''' Setting the same value leaves the flag untouched.
    ''' </summary>
    Public Property CdCidadeOrigem() As Integer
        Get
            Return _cdCidadeOrigem
        End Get
        Set(ByVal value As Integer)
            If Not (_cdCidadeOrigem = value) Then
                _cdCidadeOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only this single driver goes into the traction block of the document. Drivers added later by
    ''' event are not reflected here.
    ''' </summary>
    Public Property CdMotorista() As Integer
        Get
            Return _cdMotorista
        End Get
        Set(ByVal value As Integer)
            If Not (_cdMotorista = value) Then
                _cdMotorista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' When this is 0, the traction and trailer blocks carry no owner data. When it is set, the
    ''' same carrier record fills the owner of every vehicle block.
    ''' </summary>
    Public Property CdTransportador() As Integer
        Get
            Return _cdTransportador
        End Get
        Set(ByVal value As Integer)
            If Not (_cdTransportador = value) Then
                _cdTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the first key, and also the code that _obterPessoaEmitente looks up. Changing it on
    ''' a loaded object aims later saves, reloads and deletes at a different row.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not (_cdPessoaUsuaria = value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is required by _validar. The IBGE code of its UF becomes UFFim of the document.
    ''' </summary>
    Public Property CdUfFim() As Integer
        Get
            Return _cdUfFim
        End Get
        Set(ByVal value As Integer)
            If Not (_cdUfFim = value) Then
                _cdUfFim = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdVeiculoReboque1() As Integer
        Get
            Return _cdVeiculoReboque1
        End Get
        Set(ByVal value As Integer)
            If Not (_cdVeiculoReboque1 = value) Then
                _cdVeiculoReboque1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdVeiculoReboque2() As Integer
        Get
            Return _cdVeiculoReboque2
        End Get
        Set(ByVal value As Integer)
            If Not (_cdVeiculoReboque2 = value) Then
                _cdVeiculoReboque2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdVeiculoReboque3() As Integer
        Get
            Return _cdVeiculoReboque3
        End Get
        Set(ByVal value As Integer)
            If Not (_cdVeiculoReboque3 = value) Then
                _cdVeiculoReboque3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is required by _validar. It selects the only vehicle block that carries the wheel type,
    ''' the owner and the driver.
    ''' </summary>
    Public Property CdVeiculoTracao() As Integer
        Get
            Return _cdVeiculoTracao
        End Get
        Set(ByVal value As Integer)
            If Not (_cdVeiculoTracao = value) Then
                _cdVeiculoTracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This key is used in the file names under XmlMDFeDeContigencia and DAMDFE. With a key K,
    ''' cancelling writes K-Can.xml, adding a driver writes K-IncluirCodutor.xml, and printing
    ''' writes K-MDFe.pdf, overwriting any earlier file of that name.
    ''' </summary>
    Public Property DsChave() As String
        Get
            Return _dsChave
        End Get
        Set(ByVal value As String)
            If Not (_dsChave = value) Then
                _dsChave = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLoteAbertura() As String
        Get
            Return _dsLoteAbertura
        End Get
        Set(ByVal value As String)
            If Not (_dsLoteAbertura = value) Then
                _dsLoteAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLoteFechamento() As String
        Get
            Return _dsLoteFechamento
        End Get
        Set(ByVal value As String)
            If Not (_dsLoteFechamento = value) Then
                _dsLoteFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao() As String
        Get
            Return _dsObservacao
        End Get
        Set(ByVal value As String)
            If Not (_dsObservacao = value) Then
                _dsObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' After a send, this holds the receipt number. _encerrarMDFePelaChave also passes it as the
    ''' protocol argument when closing by key, so both uses share this one slot.
    ''' </summary>
    Public Property DsProtocoloAbertura() As String
        Get
            Return _dsProtocoloAbertura
        End Get
        Set(ByVal value As String)
            If Not (_dsProtocoloAbertura = value) Then
                _dsProtocoloAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is written through the ninth slot of _atualizarAndamentoMDFe after a successful cancel,
    ''' and the object sees it only after a reload.
    ''' </summary>
    Public Property DsProtocoloCancelamento() As String
        Get
            Return _dsProtocoloCancelamento
        End Get
        Set(ByVal value As String)
            If Not (_dsProtocoloCancelamento = value) Then
                _dsProtocoloCancelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' After authorisation, this holds the protocol number, which the send flow writes through the
    ''' eighth slot of _atualizarAndamentoMDFe.
    ''' </summary>
    Public Property DsProtocoloFechamento() As String
        Get
            Return _dsProtocoloFechamento
        End Get
        Set(ByVal value As String)
            If Not (_dsProtocoloFechamento = value) Then
                _dsProtocoloFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtSaida() As Date
        Get
            Return _dtSaida
        End Get
        Set(ByVal value As Date)
            If Not (_dtSaida = value) Then
                _dtSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not (_icSincronizado = value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Leaving this at 0 on a new object lets _incluir take the next number from the DAL. Any
    ''' non-zero value is used as it is.
    ''' </summary>
    Public Property NoMDFe() As Integer
        Get
            Return _noMDFe
        End Get
        Set(ByVal value As Integer)
            If Not (_noMDFe = value) Then
                _noMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is sent as Modal in the identification block, while the modal block itself is always
    ''' built as road transport.
    ''' </summary>
    Public Property NoModal() As Integer
        Get
            Return _noModal
        End Get
        Set(ByVal value As Integer)
            If Not (_noModal = value) Then
                _noModal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoStatusMDFe() As Integer
        Get
            Return _noStatusMDFe
        End Get
        Set(ByVal value As Integer)
            If Not (_noStatusMDFe = value) Then
                _noStatusMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoEmissao() As Integer
        Get
            Return _noTipoEmissao
        End Get
        Set(ByVal value As Integer)
            If Not (_noTipoEmissao = value) Then
                _noTipoEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is sent unchanged as TpEmit of the identification block.
    ''' </summary>
    Public Property NoTipoEmitente() As Integer
        Get
            Return _noTipoEmitente
        End Get
        Set(ByVal value As Integer)
            If Not (_noTipoEmitente = value) Then
                _noTipoEmitente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoTransportador() As Integer
        Get
            Return _noTipoTransportador
        End Get
        Set(ByVal value As Integer)
            If Not (_noTipoTransportador = value) Then
                _noTipoTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is only validated and persisted. The document counts QNFe or QCTe from the linked rows
    ''' instead.
    ''' </summary>
    Public Property QtDocumento() As Integer
        Get
            Return _qtDocumento
        End Get
        Set(ByVal value As Integer)
            If Not (_qtDocumento = value) Then
                _qtDocumento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtPesoCarga() As Decimal
        Get
            Return _qtPesoCarga
        End Get
        Set(ByVal value As Decimal)
            If Not (_qtPesoCarga = value) Then
                _qtPesoCarga = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalCarga() As Decimal
        Get
            Return _vlTotalCarga
        End Get
        Set(ByVal value As Decimal)
            If Not (_vlTotalCarga = value) Then
                _vlTotalCarga = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsStatusMDFe() As String
        Get
            Return _dsStatusMDFe
        End Get
        Set(ByVal value As String)
            If Not (_dsStatusMDFe = value) Then
                _dsStatusMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoEmissao() As String
        Get
            Return _dsTipoEmissao
        End Get
        Set(ByVal value As String)
            If Not (_dsTipoEmissao = value) Then
                _dsTipoEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoEmitente() As String
        Get
            Return _dsTipoEmitente
        End Get
        Set(ByVal value As String)
            If Not (_dsTipoEmitente = value) Then
                _dsTipoEmitente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoTransportador() As String
        Get
            Return _dsTipoTransportador
        End Get
        Set(ByVal value As String)
            If Not (_dsTipoTransportador = value) Then
                _dsTipoTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmMotorista() As String
        Get
            Return _nmMotorista
        End Get
        Set(ByVal value As String)
            If Not (_nmMotorista = value) Then
                _nmMotorista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTransportador() As String
        Get
            Return _nmTransportador
        End Get
        Set(ByVal value As String)
            If Not (_nmTransportador = value) Then
                _nmTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCidadeOrigem() As String
        Get
            Return _nmCidadeOrigem
        End Get
        Set(ByVal value As String)
            If Not (_nmCidadeOrigem = value) Then
                _nmCidadeOrigem = value
            End If
        End Set
    End Property

    Public Property NmUFFim() As String
        Get
            Return _nmUFFim
        End Get
        Set(ByVal value As String)
            If Not (_nmUFFim = value) Then
                _nmUFFim = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsVeiculoTracao() As String
        Get
            Return _dsVeiculoTracao
        End Get
        Set(ByVal value As String)
            If Not (_dsVeiculoTracao = value) Then
                _dsVeiculoTracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsVeiculoReboque1() As String
        Get
            Return _dsVeiculoReboque1
        End Get
        Set(ByVal value As String)
            If Not (_dsVeiculoReboque1 = value) Then
                _dsVeiculoReboque1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsVeiculoReboque2() As String
        Get
            Return _dsVeiculoReboque2
        End Get
        Set(ByVal value As String)
            If Not (_dsVeiculoReboque2 = value) Then
                _dsVeiculoReboque2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsVeiculoReboque3() As String
        Get
            Return _dsVeiculoReboque3
        End Get
        Set(ByVal value As String)
            If Not (_dsVeiculoReboque3 = value) Then
                _dsVeiculoReboque3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' _cancelarSefaz reads this. The tracked setter marks the object as changed, although
    ''' _objetoEIgual ignores this field, so setting it alone never makes _alterar write.
    ''' </summary>
    Public Property DsJustificativa() As String
        Get
            Return _dsJustificativa
        End Get
        Set(ByVal value As String)
            If Not (_dsJustificativa = value) Then
                _dsJustificativa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsMotivoRejeicao() As String
        Get
            Return _dsMotivoRejeicao
        End Get
        Set(ByVal value As String)
            If Not (_dsMotivoRejeicao = value) Then
                _dsMotivoRejeicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaContratante() As Integer
        Get
            Return _cdPessoaContratante
        End Get
        Set(ByVal value As Integer)
            If Not (_cdPessoaContratante = value) Then
                _cdPessoaContratante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaSeguradora() As Integer
        Get
            Return _cdPessoaSeguradora
        End Get
        Set(ByVal value As Integer)
            If Not (_cdPessoaSeguradora = value) Then
                _cdPessoaSeguradora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProdutoTransportador() As Integer
        Get
            Return _cdProdutoTransportador
        End Get
        Set(ByVal value As Integer)
            If Not (_cdProdutoTransportador = value) Then
                _cdProdutoTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoResponsavelSeguro() As Integer
        Get
            Return _noResponsavelSeguro
        End Get
        Set(ByVal value As Integer)
            If Not (_noResponsavelSeguro = value) Then
                _noResponsavelSeguro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsApolice() As String
        Get
            Return _dsApolice
        End Get
        Set(ByVal value As String)
            If Not (_dsApolice = value) Then
                _dsApolice = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A trailing ';' produces a last empty endorsement. "A;" gives "A" and "" in NAver.
    ''' </summary>
    Public Property DsAverbacao() As String
        Get
            Return _dsAverbacao
        End Get
        Set(ByVal value As String)
            If Not (_dsAverbacao = value) Then
                _dsAverbacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUnidadeDeMedidaDoPeso() As Integer
        Get
            Return _noUnidadeDeMedidaDoPeso
        End Get
        Set(ByVal value As Integer)
            If Not (_noUnidadeDeMedidaDoPeso = value) Then
                _noUnidadeDeMedidaDoPeso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsProtocoloEncerramento() As String
        Get
            Return _dsProtocoloEncerramento
        End Get
        Set(ByVal value As String)
            If Not (_dsProtocoloEncerramento = value) Then
                _dsProtocoloEncerramento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This setter does not raise the changed flag.
    ''' </summary>
    Public Property DsXML() As Byte()
        Get
            Return _DsXML
        End Get
        Set(ByVal value As Byte())
            _DsXML = value
        End Set
    End Property

    ''' <summary>
    ''' This setter does not raise the changed flag. The value is compared with the stored
    ''' checksum in _validar.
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
    ''' Incluido and Alterado force the insert or update path in _salvar. Alterado also enables
    ''' the checksum check in _validar.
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
    ''' While this is True, _validar returns without any checks.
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
    ''' Every DAL call, the public getters that open and close the connection, and each related
    ''' object at its construction read this handle.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Funções/Subs"

    ''' <summary>
    ''' This resets the record fields to 0 or empty. DsXML, the edit mode, the changed flag and
    ''' the cached related objects are left unchanged.
    ''' </summary>
    Public Sub Limpar()
        ' Assigning Nothing to Integer, Decimal, Boolean and Date fields gives 0, False and
        ' Date.MinValue. These are the same values that _validar and the _obter getters treat as
        ' unset, so a cleared object fails validation until filled again.
        _cdCidadeOrigem = Nothing
        _cdMotorista = Nothing
        _cdTransportador = Nothing
        _cdPessoaUsuaria = Nothing
        _cdUfFim = Nothing
        _cdVeiculoReboque1 = Nothing
        _cdVeiculoReboque2 = Nothing
        _cdVeiculoReboque3 = Nothing
        _cdVeiculoTracao = Nothing
        ' Strings become String.Empty rather than Nothing, which matches what _consultar gives for
        ' null columns.
        _dsChave = String.Empty
        _dsLoteAbertura = String.Empty
        _dsLoteFechamento = String.Empty
        _dsObservacao = String.Empty
        _dsProtocoloAbertura = String.Empty
        _dsProtocoloCancelamento = String.Empty
        _dsProtocoloFechamento = String.Empty
        _dsProtocoloEncerramento = String.Empty
        _dtSaida = Nothing
        _icSincronizado = Nothing
        _noMDFe = Nothing
        _noModal = Nothing
        _noStatusMDFe = Nothing
        _noTipoEmissao = Nothing
        _noTipoEmitente = Nothing
        _noTipoTransportador = Nothing
        _qtDocumento = Nothing
        _qtPesoCarga = Nothing
        _vlTotalCarga = Nothing
        _dsStatusMDFe = String.Empty
        _dsTipoEmissao = String.Empty
        _dsTipoEmitente = String.Empty
        _dsTipoTransportador = String.Empty
        _nmMotorista = String.Empty
        _nmTransportador = String.Empty
        _nmCidadeOrigem = String.Empty
        _nmUFFim = String.Empty
        _dsVeiculoTracao = String.Empty
        _dsVeiculoReboque1 = String.Empty
        _dsVeiculoReboque2 = String.Empty
        _dsVeiculoReboque3 = String.Empty
        _dsJustificativa = String.Empty
        _dsMotivoRejeicao = String.Empty
        _cdPessoaContratante = Nothing
        _cdPessoaSeguradora = Nothing
        _cdProdutoTransportador = Nothing
        _noResponsavelSeguro = Nothing
        _dsApolice = String.Empty
        _dsAverbacao = String.Empty
        _noUnidadeDeMedidaDoPeso = Nothing

        ' The checksum returns to 0. A cleared object that is later marked Alterado therefore
        ' fails the checksum test unless the stored checksum is also 0.
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' This becomes True on any tracked setter change and is reset only by _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' For example, after _consultar, setting CdMotorista from 5 to 7 makes this True, and
        ' setting it back to 5 does not clear it. Changes to DsXML, NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando never raise it.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Related objects already cached were built with the earlier handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Later DAL calls and newly built related objects use the new handle at once.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Both keys must be non-zero. If no row is found, the fields keep their current values.
    ''' </summary>
    Friend Sub _consultar()

        ' For Integer, "= Nothing" means "= 0", so only a zero key is rejected here. A negative
        ' key passes this test and goes to the DAL unchanged.
        If (CdPessoaUsuaria = Nothing OrElse NoMDFe = Nothing) Then
            Throw New Exception("Erro na consulta da MDFe, não foi informado o código para pesquisa")
        Else
            ' A new DAL instance comes from the factory on each call, and nothing is kept between
            ' loads.
            Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()
            Dim dr As DbDataReader = Nothing


            Try
                ' Besides the two keys, every load passes Date.MinValue twice, -1 and a blank text
                ' as further filter arguments, so only the keys vary between loads.
                dr = dal._consultar(BDados, CdPessoaUsuaria, NoMDFe, Date.MinValue, Date.MinValue, -1, "")


                ' Only the first row is read.
                If dr.Read() Then

                    ' DBNull becomes 0 or String.Empty, which the "= Nothing" checks elsewhere
                    ' treat as missing.
                    CdCidadeOrigem = If((dr.Item("Cd_CidadeOrigem") Is DBNull.Value), 0, CInt(dr.Item("Cd_CidadeOrigem")))
                    CdMotorista = If((dr.Item("Cd_Motorista") Is DBNull.Value), 0, CInt(dr.Item("Cd_Motorista")))
                    CdTransportador = If((dr.Item("Cd_Transportador") Is DBNull.Value), 0, CInt(dr.Item("Cd_Transportador")))
                    ' The keys are also reassigned from the row through their setters. The flag
                    ' they raise is cleared at the end together with all the others.
                    CdPessoaUsuaria = If((dr.Item("Cd_PessoaUsuaria") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaUsuaria")))
                    CdUfFim = If((dr.Item("Cd_UfFim") Is DBNull.Value), 0, CInt(dr.Item("Cd_UfFim")))
                    CdVeiculoReboque1 = If((dr.Item("Cd_VeiculoReboque1") Is DBNull.Value), 0, CInt(dr.Item("Cd_VeiculoReboque1")))
                    CdVeiculoReboque2 = If((dr.Item("Cd_VeiculoReboque2") Is DBNull.Value), 0, CInt(dr.Item("Cd_VeiculoReboque2")))
                    CdVeiculoReboque3 = If((dr.Item("Cd_VeiculoReboque3") Is DBNull.Value), 0, CInt(dr.Item("Cd_VeiculoReboque3")))
                    CdVeiculoTracao = If((dr.Item("Cd_VeiculoTracao") Is DBNull.Value), 0, CInt(dr.Item("Cd_VeiculoTracao")))
                    DsChave = If((dr.Item("Ds_Chave") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_Chave")))
                    DsLoteAbertura = If((dr.Item("Ds_LoteAbertura") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_LoteAbertura")))
                    DsLoteFechamento = If((dr.Item("Ds_LoteFechamento") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_LoteFechamento")))
                    DsObservacao = If((dr.Item("Ds_Observacao") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_Observacao")))
                    DsProtocoloAbertura = If((dr.Item("Ds_ProtocoloAbertura") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_ProtocoloAbertura")))
                    DsProtocoloCancelamento = If((dr.Item("Ds_ProtocoloCancelamento") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_ProtocoloCancelamento")))
                    DsProtocoloFechamento = If((dr.Item("Ds_ProtocoloFechamento") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_ProtocoloFechamento")))
                    DsProtocoloEncerramento = If((dr.Item("Ds_ProtocoloEncerramento") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_ProtocoloEncerramento")))
                    ' A null date becomes Date.MinValue, which _validar rejects.
                    DtSaida = If((dr.Item("Dt_Saida") Is DBNull.Value), CDate(Nothing), CDate(dr.Item("Dt_Saida")))
                    ' A null flag becomes False.
                    IcSincronizado = If((dr.Item("Ic_Sincronizado") Is DBNull.Value), Nothing, CBool(dr.Item("Ic_Sincronizado")))
                    NoMDFe = If((dr.Item("No_MDFe") Is DBNull.Value), 0, CInt(dr.Item("No_MDFe")))
                    NoModal = If((dr.Item("No_Modal") Is DBNull.Value), 0, CInt(dr.Item("No_Modal")))
                    NoStatusMDFe = If((dr.Item("No_StatusMDFe") Is DBNull.Value), 0, CInt(dr.Item("No_StatusMDFe")))
                    NoTipoEmissao = If((dr.Item("No_TipoEmissao") Is DBNull.Value), 0, CInt(dr.Item("No_TipoEmissao")))
                    NoTipoEmitente = If((dr.Item("No_TipoEmitente") Is DBNull.Value), 0, CInt(dr.Item("No_TipoEmitente")))
                    NoTipoTransportador = If((dr.Item("No_TipoTransportador") Is DBNull.Value), 0, CInt(dr.Item("No_TipoTransportador")))
                    QtDocumento = If((dr.Item("Qt_Documento") Is DBNull.Value), 0, CInt(dr.Item("Qt_Documento")))
                    QtPesoCarga = If((dr.Item("Qt_PesoCarga") Is DBNull.Value), 0, CDec(dr.Item("Qt_PesoCarga")))
                    VlTotalCarga = If((dr.Item("Vl_TotalCarga") Is DBNull.Value), 0, CDec(dr.Item("Vl_TotalCarga")))
                    DsStatusMDFe = If((dr.Item("Ds_StatusMDFe") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_StatusMDFe")))
                    DsTipoEmissao = If((dr.Item("Ds_TipoEmissao") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_TipoEmissao")))
                    DsTipoEmitente = If((dr.Item("Ds_TipoEmitente") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_TipoEmitente")))
                    DsTipoTransportador = If((dr.Item("Ds_TipoTransportador") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_TipoTransportador")))
                    NmMotorista = If((dr.Item("Nm_Motorista") Is DBNull.Value), String.Empty, CStr(dr.Item("Nm_Motorista")))
                    NmTransportador = If((dr.Item("Nm_Transportador") Is DBNull.Value), String.Empty, CStr(dr.Item("Nm_Transportador")))
                    NmCidadeOrigem = If((dr.Item("Nm_CidadeOrigem") Is DBNull.Value), String.Empty, CStr(dr.Item("Nm_CidadeOrigem")))
                    NmUFFim = If((dr.Item("Nm_UFFim") Is DBNull.Value), String.Empty, CStr(dr.Item("Nm_UFFim")))
                    DsVeiculoTracao = If((dr.Item("Ds_VeiculoTracao") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_VeiculoTracao")))
                    DsVeiculoReboque1 = If((dr.Item("Ds_VeiculoReboque1") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_VeiculoReboque1")))
                    DsVeiculoReboque2 = If((dr.Item("Ds_VeiculoReboque2") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_VeiculoReboque2")))
                    DsVeiculoReboque3 = If((dr.Item("Ds_VeiculoReboque3") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_VeiculoReboque3")))

                    DsMotivoRejeicao = If((dr.Item("Ds_MotivoRejeicao") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_MotivoRejeicao")))
                    DsMotivoRejeicao = If((dr.Item("Ds_MotivoRejeicao") Is DBNull.Value), Nothing, CStr(dr.Item("Ds_MotivoRejeicao")))

                    CdPessoaContratante = If((dr.Item("Cd_PessoaContratante") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaContratante")))
                    CdPessoaSeguradora = If((dr.Item("Cd_PessoaSeguradora") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaSeguradora")))
                    CdProdutoTransportador = If((dr.Item("Cd_ProdutoTransportador") Is DBNull.Value), 0, CInt(dr.Item("Cd_ProdutoTransportador")))
                    NoResponsavelSeguro = If((dr.Item("No_ResponsavelSeguro") Is DBNull.Value), 0, CInt(dr.Item("No_ResponsavelSeguro")))
                    DsApolice = If((dr.Item("Ds_Apolice") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_Apolice")))
                    DsAverbacao = If((dr.Item("Ds_Averbacao") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_Averbacao")))
                    NoUnidadeDeMedidaDoPeso = If((dr.Item("No_UnidadeDeMedidaDoPeso") Is DBNull.Value), 0, CInt(dr.Item("No_UnidadeDeMedidaDoPeso")))

                    ' DsXML and NoCheckSum are set through setters that do not raise the
                    ' changed flag.
                    DsXML = If((dr.Item("Ds_XML") Is DBNull.Value), Nothing, CType(dr.Item("Ds_XML"), Byte()))
                    NoCheckSum = If((dr.Item("No_CheckSum") Is DBNull.Value), 0, CInt(dr.Item("No_CheckSum")))

                End If
                ' The flag is reset after loading, because every setter above raises it. The
                ' reset also happens when no row was found.
                _icFoiAtualizado = False
            Catch ex As Exception
                ' The exception is rethrown, and the Finally block still closes the reader. Fields
                ' already assigned before the failure keep their new values, so a failed load can
                ' leave the object partly refreshed.
                Throw ex
            Finally
                If (dr IsNot Nothing) Then
                    dr.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' With no edit mode set, whether the row exists decides between insert and update.
    ''' </summary>
    Friend Sub _salvar()
        Try

            ' Incluido goes to _incluir without asking the DAL whether the row already exists.
            If (NoEdicaoObjeto = TipoEdicao.Incluido) Then
                _incluir()

            ElseIf (NoEdicaoObjeto = TipoEdicao.Alterado) Then '-> Quando o programador setar o NoEdicaoObjeto para Alterado
                _alterar()

            Else
                Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()

                ' The existence test uses the keys as they are now. On a new object, _incluir has
                ' not yet assigned NoMDFe at this point.
                If (dal._existe(BDados, CdPessoaUsuaria, NoMDFe)) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the manifest number, including one obtained here when none was set.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try


            Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()

            ' The number is filled in before _validar, because _validar requires NoMDFe.
            If (NoMDFe = Nothing) Then
                NoMDFe = _consultarIdentificadorMDFe(dal, CdPessoaUsuaria)
            End If

            ' If validation fails, the number fetched above stays on the object. A retry then
            ' reuses it instead of fetching another.
            _validar()

            ' The DAL receives the whole object, so every property value at this moment is what
            ' gets inserted. No changed-value test is made on insert.
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return NoMDFe
    End Function

    ''' <summary>
    ''' Validation, including the checksum test, runs before the database round trip.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()

            ' The update is written only when the in-memory values differ from the stored row.
            If (_registroFoiAlterado()) Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()

            ' This deletes by the two keys, without validation and without the checksum test. The
            ' object's fields and its related caches stay as they were.
            dal._excluir(BDados, CdPessoaUsuaria, NoMDFe)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone is reloaded from the database, so the comparison is stored row against current
    ''' values. If no row is found, the clone keeps the copied values, compares equal, and
    ''' nothing is written.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone gets this object's keys and BDados, so its reload reads the same row over the
        ' same handle.
        Dim BO As MDFeBO = _clonarObjeto()
        BO._consultar()

        Return Not _objetoEIgual(BO)
    End Function

    Friend Function _clonarObjeto() As MDFeBO
        ' The clone starts with empty related caches and its own changed flag. Its setters raise
        ' that flag, but the reload in _registroFoiAlterado clears it again.
        Dim obj As New MDFeBO(BDados)

        With obj
            .CdCidadeOrigem = CdCidadeOrigem
            .CdMotorista = CdMotorista
            .CdTransportador = CdTransportador
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdUfFim = CdUfFim
            .CdVeiculoReboque1 = CdVeiculoReboque1
            .CdVeiculoReboque2 = CdVeiculoReboque2
            .CdVeiculoReboque3 = CdVeiculoReboque3
            .CdVeiculoTracao = CdVeiculoTracao
            .DsChave = DsChave
            .DsLoteAbertura = DsLoteAbertura
            .DsLoteFechamento = DsLoteFechamento
            .DsObservacao = DsObservacao
            .DsProtocoloAbertura = DsProtocoloAbertura
            .DsProtocoloCancelamento = DsProtocoloCancelamento
            .DsProtocoloFechamento = DsProtocoloFechamento
            .DtSaida = DtSaida
            .IcSincronizado = IcSincronizado
            .NoMDFe = NoMDFe
            .NoModal = NoModal
            .NoStatusMDFe = NoStatusMDFe
            .NoTipoEmissao = NoTipoEmissao
            .NoTipoEmitente = NoTipoEmitente
            .NoTipoTransportador = NoTipoTransportador
            .QtDocumento = QtDocumento
            .QtPesoCarga = QtPesoCarga
            .VlTotalCarga = VlTotalCarga
            .DsMotivoRejeicao = DsMotivoRejeicao
            .CdPessoaContratante = CdPessoaContratante
            .CdPessoaSeguradora = CdPessoaSeguradora
            .CdProdutoTransportador = CdProdutoTransportador
            .NoResponsavelSeguro = NoResponsavelSeguro
            .DsApolice = DsApolice
            .NoUnidadeDeMedidaDoPeso = NoUnidadeDeMedidaDoPeso
            .DsProtocoloEncerramento = DsProtocoloEncerramento
            ' Only the keys and the fields compared by _objetoEIgual are copied. Display
            ' names, DsJustificativa, NoCheckSum and the edit mode are not.
            .DsXML = DsXML
        End With

        Return obj
    End Function

    ''' <summary>
    ''' Only the persisted fields are compared. Display names, DsJustificativa and NoCheckSum
    ''' never make two objects differ.
    ''' </summary>
    Friend Function _objetoEIgual(MDFeBO As MDFeBO) As Boolean
        With MDFeBO
            If Not (.CdCidadeOrigem = CdCidadeOrigem) Then
                Return False
            ElseIf Not (.CdMotorista = CdMotorista) Then
                Return False
            ElseIf Not (.CdTransportador = CdTransportador) Then
                Return False
            ElseIf Not (.CdPessoaUsuaria = CdPessoaUsuaria) Then
                Return False
            ElseIf Not (.CdUfFim = CdUfFim) Then
                Return False
            ElseIf Not (.CdVeiculoReboque1 = CdVeiculoReboque1) Then
                Return False
            ElseIf Not (.CdVeiculoReboque2 = CdVeiculoReboque2) Then
                Return False
            ElseIf Not (.CdVeiculoReboque3 = CdVeiculoReboque3) Then
                Return False
            ElseIf Not (.CdVeiculoTracao = CdVeiculoTracao) Then
                Return False
            ElseIf Not (.DsChave = DsChave) Then
                Return False
            ElseIf Not (.DsLoteAbertura = DsLoteAbertura) Then
                Return False
            ElseIf Not (.DsLoteFechamento = DsLoteFechamento) Then
                Return False
            ElseIf Not (.DsObservacao = DsObservacao) Then
                Return False
            ElseIf Not (.DsProtocoloAbertura = DsProtocoloAbertura) Then
                Return False
            ElseIf Not (.DsProtocoloCancelamento = DsProtocoloCancelamento) Then
                Return False
            ElseIf Not (.DsProtocoloFechamento = DsProtocoloFechamento) Then
                Return False
            ElseIf Not (.DtSaida = DtSaida) Then
                Return False
            ElseIf Not (.IcSincronizado = IcSincronizado) Then
                Return False
            ElseIf Not (.NoMDFe = NoMDFe) Then
                Return False
            ElseIf Not (.NoModal = NoModal) Then
                Return False
            ElseIf Not (.NoStatusMDFe = NoStatusMDFe) Then
                Return False
            ElseIf Not (.NoTipoEmissao = NoTipoEmissao) Then
                Return False
            ElseIf Not (.NoTipoEmitente = NoTipoEmitente) Then
                Return False
            ElseIf Not (.NoTipoTransportador = NoTipoTransportador) Then
                Return False
            ElseIf Not (.QtDocumento = QtDocumento) Then
                Return False
            ElseIf Not (.QtPesoCarga = QtPesoCarga) Then
                Return False
            ElseIf Not (.VlTotalCarga = VlTotalCarga) Then
                Return False
            ElseIf Not (.DsMotivoRejeicao = DsMotivoRejeicao) Then
                Return False
            ElseIf Not (.CdPessoaContratante = CdPessoaContratante) Then
                Return False
            ElseIf Not (.CdPessoaSeguradora = CdPessoaSeguradora) Then
                Return False
            ElseIf Not (.CdProdutoTransportador = CdProdutoTransportador) Then
                Return False
            ElseIf Not (.NoResponsavelSeguro = NoResponsavelSeguro) Then
                Return False
            ElseIf Not (.DsApolice = DsApolice) Then
                Return False
            ElseIf Not (.NoUnidadeDeMedidaDoPeso = NoUnidadeDeMedidaDoPeso) Then
                Return False
            ElseIf Not (.DsProtocoloEncerramento = DsProtocoloEncerramento) Then
                Return False
            ElseIf Not (.DsXML Is Nothing And DsXML Is Nothing) Then

                If (.DsXML Is Nothing OrElse DsXML Is Nothing) Then
                    Return False
                Else
                    If Not (.DsXML.SequenceEqual(DsXML)) Then
                        Return False
                    End If
                End If
            End If

            Return True
        End With
    End Function

    ''' <summary>
    ''' This is used by _incluir when NoMDFe is still 0.
    ''' </summary>
    Private Function _consultarIdentificadorMDFe(ByRef dal As IMDFeDAL, ByVal CdPessoaUsuaria As Integer) As Integer
        ' Only the user code is passed, so the number returned depends solely on what the DAL
        ' gives for this company code.
        Return dal._consultarIdentificador(BDados, CdPessoaUsuaria)
    End Function

    ''' <summary>
    ''' The connection is opened for this one call and closed even when the lookup throws. The
    ''' public getters below follow the same pattern.
    ''' </summary>
    Public Function PessoaEmitente(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        ' The Friend _obter getters never open a connection themselves, and these public wrappers
        ' add the open and close around them. The close in Finally runs after the return value has
        ' been computed, so the caller receives an object loaded while the connection was open.
        Try
            BDados.AbrirConexao()
            Return _obterPessoaEmitente(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function PessoaMotorista(Optional ByVal IcRefresh As Boolean = False) As MotoristaBO
        Try
            BDados.AbrirConexao()
            Return _obterPessoaMotorista(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function PessoaTransportador(Optional ByVal IcRefresh As Boolean = False) As TransportadorBO
        Try
            BDados.AbrirConexao()
            Return _obterPessoaTransportador(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function PessoaContratante(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        Try
            BDados.AbrirConexao()
            Return _obterPessoaContratante(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function PessoaSeguradora(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        Try
            BDados.AbrirConexao()
            Return _obterPessoaSeguradora(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ProdutoTransportador(Optional ByVal IcRefresh As Boolean = False) As ProdutoTransportadorBO
        Try
            BDados.AbrirConexao()
            Return _obterProdutoTransportador(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function CidadeOrigem(Optional ByVal IcRefresh As Boolean = False) As CidadeBO
        Try
            BDados.AbrirConexao()
            Return _obterCidadeOrigem(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function UFFim(Optional ByVal IcRefresh As Boolean = False) As UFBO
        Try
            BDados.AbrirConexao()
            Return _obterUFFim(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The parameters default to Nothing, which for these types means 0.
    ''' </summary>
    Public Function ConsultarCTeMDFe(Optional ByVal CdPessoaEmitente As Integer = Nothing,
                              Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                              Optional ByVal CdTipoCTe As Integer = Nothing,
                              Optional ByVal NoCTe As Integer = Nothing,
                              Optional ByVal NoMDFe As Integer = Nothing
                              ) As List(Of CteMDFeBO)

        ' Zero filters go to the DAL unchanged. _enviarParaSefaz calls the Friend version with 0
        ' in the slots it does not filter on, which are the same values these defaults produce.
        Try
            BDados.AbrirConexao()
            Return _consultarCTeMDFe(CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ConsultarNFeMDFe(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                     Optional ByVal DsChaveNFe As String = "",
                                     Optional ByVal NoMDFe As Integer = Nothing
                                     ) As List(Of NfeMDFeBO)

        ' The connection is open only for the query. The list is fully built from the reader
        ' before it is returned and the connection closes.
        Try
            BDados.AbrirConexao()
            Return _consultarNFeMDFe(CdPessoaUsuaria, DsChaveNFe, NoMDFe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    Public Function ConsultarLacresMDFe(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                        Optional ByVal NoMDFe As Integer = Nothing,
                                        Optional ByVal DsLacreMDFe As String = ""
                                        ) As List(Of LacresMDFeBO)

        ' The public defaults match the values that _enviarParaSefaz passes when it reads all the
        ' seals of one manifest.
        Try
            BDados.AbrirConexao()
            Return _consultarLacresMDFe(CdPessoaUsuaria, NoMDFe, DsLacreMDFe)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function VeiculoTracao(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        ' The vehicle getters go through the same wrapper. The trailer ones below are identical
        ' apart from the code they read.
        Try
            BDados.AbrirConexao()
            Return _obterVeiculoTracao(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function VeiculoReboque1(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        Try
            BDados.AbrirConexao()
            Return _obterVeiculoReboque1(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function VeiculoReboque2(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        Try
            BDados.AbrirConexao()
            Return _obterVeiculoReboque2(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function VeiculoReboque3(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        Try
            BDados.AbrirConexao()
            Return _obterVeiculoReboque3(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "ObterPessoas"
    Friend Function _obterPessoaEmitente(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        ' The cache is rebuilt when it is empty or when Contexto.IdConexao differs from
        ' _idConexaoCarregada. That single stamp is shared by every related-object cache in
        ' this class.
        If ((_PessoaEmitenteBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            ' The new object takes the current BDados. A handle set through DefinirBDados
            ' therefore reaches a cached object only when it is rebuilt here.
            _PessoaEmitenteBO = New PessoaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' The emitter code is CdPessoaUsuaria. 0 throws before any lookup.
        If (CdPessoaUsuaria = Nothing) Then
            Dim msg As String = String.Empty
            If (CdPessoaUsuaria = Nothing) Then
                msg = "CdPessoaEmitente"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar PessoaEmitente não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            ' Without IcRefresh, the cached object is returned whenever it already holds this
            ' code, even if the row changed since it was loaded.
            If (CdPessoaUsuaria = _PessoaEmitenteBO.CdPessoa) Then
                Return _PessoaEmitenteBO
            End If
        End If

        Try
            With _PessoaEmitenteBO
                .CdPessoa = CdPessoaUsuaria
                ._consultar()

            End With
        Catch exRef As Exception
            ' The cache is dropped on failure, so the next call starts from a new object
            ' instead of a half-filled one.
            _PessoaEmitenteBO = Nothing
            Throw exRef
        End Try

        ' The same instance is returned on every hit. Callers share the cached object, and a
        ' change one caller makes is seen by the next.
        Return _PessoaEmitenteBO
    End Function

    ''' <summary>
    ''' This follows the same cache rule as _obterPessoaEmitente, keyed on CdMotorista.
    ''' </summary>
    Friend Function _obterPessoaMotorista(Optional ByVal IcRefresh As Boolean = False) As MotoristaBO
        If ((_PessoaMotoristaBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _PessoaMotoristaBO = New MotoristaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdMotorista = Nothing) Then
            Dim msg As String = String.Empty
            If (CdMotorista = Nothing) Then
                msg = "CdMotorista"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar PessoaRemetente não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            If (CdMotorista = _PessoaMotoristaBO.CdPessoa) Then
                Return _PessoaMotoristaBO
            End If
        End If

        Try
            With _PessoaMotoristaBO
                ' Drivers are matched and loaded by CdPessoa, the same key field that the person
                ' getters use.
                .CdPessoa = CdMotorista
                ._consultar()
            End With
        Catch exRef As Exception
            _PessoaMotoristaBO = Nothing
            Throw exRef
        End Try

        Return _PessoaMotoristaBO
    End Function

    ''' <summary>
    ''' This follows the same cache rule as _obterPessoaEmitente, keyed on CdTransportador.
    ''' </summary>
    Friend Function _obterPessoaTransportador(Optional ByVal IcRefresh As Boolean = False) As TransportadorBO
        If ((_PessoaTransportadorBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _PessoaTransportadorBO = New TransportadorBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdTransportador = Nothing) Then
            Dim msg As String = String.Empty
            If (CdTransportador = Nothing) Then
                msg = "CdTransportador"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar PessoaTransportador não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            If (CdTransportador = _PessoaTransportadorBO.CdPessoa) Then
                Return _PessoaTransportadorBO
            End If
        End If

        Try
            With _PessoaTransportadorBO
                .CdPessoa = CdTransportador
                ._consultar()
            End With
        Catch exRef As Exception
            _PessoaTransportadorBO = Nothing
            Throw exRef
        End Try

        Return _PessoaTransportadorBO
    End Function

    ''' <summary>
    ''' This follows the same cache rule as _obterPessoaEmitente, keyed on CdPessoaContratante.
    ''' </summary>
    Friend Function _obterPessoaContratante(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        If ((_PessoaContratanteBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _PessoaContratanteBO = New PessoaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdPessoaContratante = Nothing) Then
            Dim msg As String = String.Empty
            If (CdPessoaContratante = Nothing) Then
                msg = "CdPessoaContratante"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar PessoaContratante não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            If (CdPessoaContratante = _PessoaContratanteBO.CdPessoa) Then
                Return _PessoaContratanteBO
            End If
        End If

        Try
            With _PessoaContratanteBO
                .CdPessoa = CdPessoaContratante
                ._consultar()
            End With
        Catch exRef As Exception
            _PessoaContratanteBO = Nothing
            Throw exRef
        End Try

        Return _PessoaContratanteBO
    End Function

    ''' <summary>
    ''' This follows the same cache rule as _obterPessoaEmitente, keyed on CdPessoaSeguradora.
    ''' </summary>
    Friend Function _obterPessoaSeguradora(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        If ((_PessoaSeguradoraBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _PessoaSeguradoraBO = New PessoaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdPessoaSeguradora = Nothing) Then
            Dim msg As String = String.Empty
            If (CdPessoaSeguradora = Nothing) Then
                msg = "CdPessoaSeguradora"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar PessoaSeguradora não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            If (CdPessoaSeguradora = _PessoaSeguradoraBO.CdPessoa) Then
                Return _PessoaSeguradoraBO
            End If
        End If

        Try
            With _PessoaSeguradoraBO
                .CdPessoa = CdPessoaSeguradora
                ._consultar()
            End With
        Catch exRef As Exception
            _PessoaSeguradoraBO = Nothing
            Throw exRef
        End Try

        Return _PessoaSeguradoraBO
    End Function

    ''' <summary>
    ''' This follows the same cache rule, keyed on CdProdutoTransportador.
    ''' </summary>
    Friend Function _obterProdutoTransportador(Optional ByVal IcRefresh As Boolean = False) As ProdutoTransportadorBO
        If ((_ProdutoTransportadorBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _ProdutoTransportadorBO = New ProdutoTransportadorBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdProdutoTransportador = Nothing) Then
            Dim msg As String = String.Empty
            If (CdProdutoTransportador = Nothing) Then
                msg = "CdProdutoTransportador"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar ProdutoTransportador não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            ' Here the cache test compares the product code itself rather than a CdPessoa.
            If (CdProdutoTransportador = _ProdutoTransportadorBO.CdProdutoTransportador) Then
                Return _ProdutoTransportadorBO
            End If
        End If

        Try
            With _ProdutoTransportadorBO
                .CdProdutoTransportador = CdProdutoTransportador
                ._consultar()

            End With
        Catch exRef As Exception
            _ProdutoTransportadorBO = Nothing
            Throw exRef
        End Try

        Return _ProdutoTransportadorBO
    End Function

    Friend Function _obterCidadeOrigem(Optional ByVal IcRefresh As Boolean = False) As CidadeBO
        If ((_CidadeOrigemBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _CidadeOrigemBO = New CidadeBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' Both CdCidadeOrigem and CdPessoaUsuaria must be non-zero. Otherwise it throws before
        ' the lookup.
        If (CdCidadeOrigem = Nothing OrElse CdPessoaUsuaria = Nothing) Then
            Dim msg As String = String.Empty
            If (CdCidadeOrigem = Nothing) Then
                If msg = String.Empty Then msg = " CdCidadeOrigem" Else msg &= " ;CdCidadeOrigem"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar CdCidadeOrigem não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            ' The cache test looks only at CdCidade. The user code checked above plays no part in
            ' it.
            If (CdCidadeOrigem = _CidadeOrigemBO.CdCidade) Then
                Return _CidadeOrigemBO
            End If
        End If

        Try
            With _CidadeOrigemBO
                .CdCidade = CdCidadeOrigem
                ._consultar()

            End With
        Catch exRef As Exception
            _CidadeOrigemBO = Nothing
            Throw exRef
        End Try

        Return _CidadeOrigemBO
    End Function

    ''' <summary>
    ''' This follows the same cache rule, keyed on CdUfFim.
    ''' </summary>
    Friend Function _obterUFFim(Optional ByVal IcRefresh As Boolean = False) As UFBO
        If ((_UFFimBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _UFFimBO = New UFBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdUfFim = Nothing) Then
            Dim msg As String = String.Empty
            If (CdUfFim = Nothing) Then
                If msg = String.Empty Then msg = " CdUfFim" Else msg &= " ;CdUfFim"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar CdCidadeFim não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            ' The state object is matched on CdUF, the same value that is then assigned before the
            ' lookup.
            If (CdUfFim = _UFFimBO.CdUF) Then
                Return _UFFimBO
            End If
        End If

        Try
            With _UFFimBO
                .CdUF = CdUfFim
                ._consultar()

            End With
        Catch exRef As Exception
            _UFFimBO = Nothing
            Throw exRef
        End Try

        Return _UFFimBO
    End Function

    Friend Function _consultarPercursoMDFe(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                               Optional ByVal NoMDFe As Integer = Nothing,
                                   Optional ByVal CdCidade As Integer = Nothing,
                               Optional ByVal NoSequenciaPercursoEntrega As Integer = Nothing
                               ) As List(Of PercursoMDFeBO)

        ' Rows come back in the order the DAL returns them, and the consecutive-state merge in
        ' _enviarParaSefaz depends on that order.
        Dim dal As IPercursoMDFeDAL = FabricaDeDados.FabricarPercursoMDFeDAL()
        Dim dr As DbDataReader = Nothing
        Dim objs As New List(Of PercursoMDFeBO)

        Try
            ' The DAL takes the city first, unlike this method's parameter order. Keep the
            ' mapping when changing either signature.
            dr = dal._consultar(BDados, CdCidade, CdPessoaUsuaria, NoMDFe, NoSequenciaPercursoEntrega)

            ' Each row gives a new PercursoMDFeBO over the same BDados, and null columns become 0
            ' or String.Empty.
            While (dr.Read())
                Dim obj As New PercursoMDFeBO(BDados)
                With obj
                    .CdCidade = If((dr.Item("Cd_Cidade") Is DBNull.Value), 0, CInt(dr.Item("Cd_Cidade")))
                    .CdPessoaUsuaria = If((dr.Item("Cd_PessoaUsuaria") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaUsuaria")))
                    .NoMDFe = If((dr.Item("No_MDFe") Is DBNull.Value), 0, CInt(dr.Item("No_MDFe")))
                    .NoSequenciaPercursoEntrega = If((dr.Item("No_SequenciaPercursoEntrega") Is DBNull.Value), 0, CInt(dr.Item("No_SequenciaPercursoEntrega")))
                    .NmCidade = If((dr.Item("Nm_Cidade") Is DBNull.Value), String.Empty, CStr(dr.Item("Nm_Cidade")))
                    .CdCidadeIBGE = If((dr.Item("Cd_CidadeIBGE") Is DBNull.Value), 0, CInt(dr.Item("Cd_CidadeIBGE")))
                    .NmUF = If((dr.Item("Nm_UF") Is DBNull.Value), String.Empty, CStr(dr.Item("Nm_UF")))
                    .DsSiglaUF = If((dr.Item("Ds_SiglaUF") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_SiglaUF")))
                    .CdUfIBGE = If((dr.Item("Cd_UfIBGE") Is DBNull.Value), 0, CInt(dr.Item("Cd_UfIBGE")))
                    .NoCheckSum = If((dr.Item("No_CheckSum") Is DBNull.Value), 0, CInt(dr.Item("No_CheckSum")))

                End With
                objs.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        ' When no route row matches, an empty list is returned rather than Nothing.
        Return objs

    End Function

    Friend Function _consultarCTeMDFe(Optional ByVal CdPessoaEmitente As Integer = Nothing,
                                       Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                       Optional ByVal CdTipoCTe As Integer = Nothing,
                                       Optional ByVal NoCTe As Integer = Nothing,
                                       Optional ByVal NoMDFe As Integer = Nothing
                                       ) As List(Of CteMDFeBO)

        Dim dal As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()
        Dim dr As DbDataReader = Nothing
        Dim objs As New List(Of CteMDFeBO)

        Try
            ' Unlike the route and seal queries, the DAL takes the arguments in this method's own
            ' order.
            dr = dal._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)

            While (dr.Read())
                Dim obj As New CteMDFeBO(BDados)

                With obj
                    .CdPessoaEmitente = If((dr.Item("Cd_PessoaEmitente") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaEmitente")))
                    .CdPessoaUsuaria = If((dr.Item("Cd_PessoaUsuaria") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaUsuaria")))
                    .CdTipoCTe = If((dr.Item("Cd_TipoCTe") Is DBNull.Value), 0, CInt(dr.Item("Cd_TipoCTe")))
                    .IcSincronizado = If((dr.Item("Ic_Sincronizado") Is DBNull.Value), Nothing, CBool(dr.Item("Ic_Sincronizado")))
                    .NoCTe = If((dr.Item("No_CTe") Is DBNull.Value), 0, CInt(dr.Item("No_CTe")))
                    .NoMDFe = If((dr.Item("No_MDFe") Is DBNull.Value), 0, CInt(dr.Item("No_MDFe")))
                    ' A null issue time becomes Date.MinValue, the same unset value used for
                    ' DtSaida.
                    .HrEmissao = If((dr.Item("Hr_Emissao") Is DBNull.Value), CDate(Nothing), CDate(dr.Item("Hr_Emissao")))
                    .VlFrete = If((dr.Item("Vl_Frete") Is DBNull.Value), 0, CDec(dr.Item("Vl_Frete")))
                    .VlTotalCarga = If((dr.Item("Vl_TotalCarga") Is DBNull.Value), 0, CDec(dr.Item("Vl_TotalCarga")))
                    .DsChaveCTe = If((dr.Item("Ds_ChaveCTe") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_ChaveCTe")))
                    .NoCheckSum = If((dr.Item("No_CheckSum") Is DBNull.Value), 0, CInt(dr.Item("No_CheckSum")))

                End With
                objs.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        Return objs
    End Function

    Friend Function _consultarNFeMDFe(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                      Optional ByVal DsChaveNFe As String = "",
                                      Optional ByVal NoMDFe As Integer = Nothing
                                     ) As List(Of NfeMDFeBO)

        Dim dal As INfeMDFeDAL = FabricaDeDados.FabricarNfeMDFeDAL()
        Dim dr As DbDataReader = Nothing
        Dim objs As New List(Of NfeMDFeBO)

        Try
            dr = dal._consultar(BDados, CdPessoaUsuaria, DsChaveNFe, NoMDFe)

            While (dr.Read())
                Dim obj As New NfeMDFeBO(BDados)
                With obj
                    .CdPessoaUsuaria = If((dr.Item("Cd_PessoaUsuaria") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaUsuaria")))
                    .DsChaveNFe = If((dr.Item("Ds_ChaveNFe") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_ChaveNFe")))
                    .NoMDFe = If((dr.Item("No_MDFe") Is DBNull.Value), 0, CInt(dr.Item("No_MDFe")))
                    .VlNFe = If((dr.Item("Vl_NFe") Is DBNull.Value), 0, CDec(dr.Item("Vl_NFe")))
                    .CdCidadeDescarga = If((dr.Item("Cd_CidadeDescarga") Is DBNull.Value), 0, CInt(dr.Item("Cd_CidadeDescarga")))
                    ' A null IBGE code becomes 0. _enviarParaSefaz rejects 0 when it starts an
                    ' unloading entry for that row.
                    .CdCidadeIBGEDescarga = If((dr.Item("Cd_CidadeIBGEDescarga") Is DBNull.Value), 0, CInt(dr.Item("Cd_CidadeIBGEDescarga")))
                    .NmCidadeDescarga = If((dr.Item("Nm_CidadeDescarga") Is DBNull.Value), String.Empty, CStr(dr.Item("Nm_CidadeDescarga")))
                    .NoCheckSum = If((dr.Item("No_CheckSum") Is DBNull.Value), 0, CInt(dr.Item("No_CheckSum")))

                End With
                objs.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        Return objs

    End Function

    Friend Function _consultarLacresMDFe(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                         Optional ByVal NoMDFe As Integer = Nothing,
                                         Optional ByVal DsLacreMDFe As String = ""
                                       ) As List(Of LacresMDFeBO)

        Dim dal As ILacresMDFeDAL = FabricaDeDados.FabricarLacresMDFeDAL()
        Dim dr As DbDataReader = Nothing
        Dim objs As New List(Of LacresMDFeBO)

        Try
            ' The DAL takes the seal text before NoMDFe, unlike this method's parameter order.
            dr = dal._consultar(BDados, CdPessoaUsuaria, DsLacreMDFe, NoMDFe)

            While (dr.Read())
                Dim obj As New LacresMDFeBO(BDados)
                With obj
                    .CdPessoaUsuaria = If((dr.Item("Cd_PessoaUsuaria") Is DBNull.Value), 0, CInt(dr.Item("Cd_PessoaUsuaria")))
                    ' Each seal text is later sent unchanged as one NLacre entry.
                    .DsLacreMDFe = If((dr.Item("Ds_LacreMDFe") Is DBNull.Value), String.Empty, CStr(dr.Item("Ds_LacreMDFe")))
                    .IcSincronizado = If((dr.Item("Ic_Sincronizado") Is DBNull.Value), Nothing, CBool(dr.Item("Ic_Sincronizado")))
                    .NoMDFe = If((dr.Item("No_MDFe") Is DBNull.Value), 0, CInt(dr.Item("No_MDFe")))
                    .NoCheckSum = If((dr.Item("No_CheckSum") Is DBNull.Value), 0, CInt(dr.Item("No_CheckSum")))

                End With
                objs.Add(obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        Return objs

    End Function

    ''' <summary>
    ''' This follows the same cache rule for vehicles, keyed on CdVeiculoTracao. The three
    ''' trailer getters below repeat it with their own codes.
    ''' </summary>
    Friend Function _obterVeiculoTracao(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        If ((_VeiculoTracaoBO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _VeiculoTracaoBO = New VeiculoTransportadorBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdVeiculoTracao = Nothing) Then
            Dim msg As String = String.Empty
            If (CdVeiculoTracao = Nothing) Then
                If msg = String.Empty Then msg = " CdVeiculoTracao" Else msg &= " ;CdVeiculoTracao"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar CdVeiculoTracao não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            ' The vehicle cache is matched on CdVeiculoTransportador, the field assigned just
            ' below.
            If (CdVeiculoTracao = _VeiculoTracaoBO.CdVeiculoTransportador) Then
                Return _VeiculoTracaoBO
            End If
        End If

        Try
            With _VeiculoTracaoBO
                .CdVeiculoTransportador = CdVeiculoTracao
                ._consultar()

            End With
        Catch exRef As Exception
            _VeiculoTracaoBO = Nothing
            Throw exRef
        End Try

        Return _VeiculoTracaoBO
    End Function

    Friend Function _obterVeiculoReboque1(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        ' This follows the same rule as the traction getter, for the first trailer slot.
        If ((_VeiculoReboque1BO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _VeiculoReboque1BO = New VeiculoTransportadorBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdVeiculoReboque1 = Nothing) Then
            Dim msg As String = String.Empty
            If (CdVeiculoReboque1 = Nothing) Then
                If msg = String.Empty Then msg = " CdVeiculoReboque1" Else msg &= " ;CdVeiculoReboque1"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar CdVeiculoReboque1 não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            If (CdVeiculoReboque1 = _VeiculoReboque1BO.CdVeiculoTransportador) Then
                Return _VeiculoReboque1BO
            End If
        End If

        Try
            With _VeiculoReboque1BO
                .CdVeiculoTransportador = CdVeiculoReboque1
                ._consultar()

            End With
        Catch exRef As Exception
            _VeiculoReboque1BO = Nothing
            Throw exRef
        End Try

        Return _VeiculoReboque1BO
    End Function

    Friend Function _obterVeiculoReboque2(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        ' This follows the same rule for the second trailer slot.
        If ((_VeiculoReboque2BO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _VeiculoReboque2BO = New VeiculoTransportadorBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdVeiculoReboque2 = Nothing) Then
            Dim msg As String = String.Empty
            If (CdVeiculoReboque2 = Nothing) Then
                If msg = String.Empty Then msg = " CdVeiculoReboque2" Else msg &= " ;CdVeiculoReboque2"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar CdVeiculoReboque2 não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            If (CdVeiculoReboque2 = _VeiculoReboque2BO.CdVeiculoTransportador) Then
                Return _VeiculoReboque2BO
            End If
        End If

        Try
            With _VeiculoReboque2BO
                .CdVeiculoTransportador = CdVeiculoReboque2
                ._consultar()

            End With
        Catch exRef As Exception
            _VeiculoReboque2BO = Nothing
            Throw exRef
        End Try

        Return _VeiculoReboque2BO
    End Function

    Friend Function _obterVeiculoReboque3(Optional ByVal IcRefresh As Boolean = False) As VeiculoTransportadorBO
        ' This follows the same rule for the third trailer slot.
        If ((_VeiculoReboque3BO Is Nothing) Or (Not _idConexaoCarregada = Contexto.IdConexao)) Then
            _VeiculoReboque3BO = New VeiculoTransportadorBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        If (CdVeiculoReboque3 = Nothing) Then
            Dim msg As String = String.Empty
            If (CdVeiculoReboque3 = Nothing) Then
                If msg = String.Empty Then msg = " CdVeiculoReboque3" Else msg &= " ;CdVeiculoReboque3"
            End If
            Throw New Exception(" 'Na MDFe' quando foi pesquisar CdVeiculoReboque3 não foi informado o código " & msg)
        End If

        If (Not IcRefresh) Then
            If (CdVeiculoReboque3 = _VeiculoReboque3BO.CdVeiculoTransportador) Then
                Return _VeiculoReboque3BO
            End If
        End If

        Try
            With _VeiculoReboque3BO
                .CdVeiculoTransportador = CdVeiculoReboque3
                ._consultar()

            End With
        Catch exRef As Exception
            _VeiculoReboque3BO = Nothing
            Throw exRef
        End Try

        Return _VeiculoReboque3BO
    End Function

#End Region

#Region "Validar"

    ''' <summary>
    ''' All checks run on insert and update, and no field is written here.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()
        Dim ExceptionValidacao As New List(Of ExceptionValidacaoVO)
        Dim IcERRO As Boolean = False

        ' While synchronising, every check is skipped, including the checksum comparison.
        If (IcSincronizando) Then
            Exit Sub
        End If

        ' The checksum check applies only when the caller marked the object as Alterado. A
        ' stored checksum different from the one read with the row rejects the update, and
        ' reloading with _consultar picks up the current value.
        If (NoEdicaoObjeto = TipoEdicao.Alterado) Then
            ' For example, the row was loaded with checksum 17, and another save has since stored
            ' 18. The values differ and the save is refused.
            Dim NoCheckSumBanco As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoMDFe)

            If (NoCheckSumBanco <> NoCheckSum) Then
                ExceptionValidacao.Add(New ExceptionValidacaoVO("CdMDFe", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcERRO = True
            End If
        End If

        ' For Integer, Decimal and Date, "= Nothing" means 0 or Date.MinValue. A weight or
        ' value of exactly 0 is therefore rejected as missing.
        If (CdPessoaUsuaria = Nothing) Then
            ' Each failed check adds one ExceptionValidacaoVO naming the property and sets IcERRO,
            ' without stopping the remaining checks.
            ExceptionValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            IcERRO = True
        End If

        If (NoMDFe = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("NoMDFe", "Obrigatório"))
            IcERRO = True
        End If

        If (NoTipoEmitente = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("NoTipoEmitente", "Obrigatório"))
            IcERRO = True
        End If

        If (NoTipoTransportador = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("NoTipoTransportador", "Obrigatório"))
            IcERRO = True
        End If

        ' Date.MinValue is the unset value here. It is what _consultar gives for a null Dt_Saida
        ' and what Limpar leaves.
        If (DtSaida = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("DtSaida", "Obrigatório"))
            IcERRO = True
        End If

        If (QtDocumento = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("QtDocumento", "Obrigatório"))
            IcERRO = True
        End If

        ' A weight of 0.000 is refused while 0.001 passes. Negative weights and values are not
        ' checked.
        If (QtPesoCarga = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("QtPesoCarga", "Obrigatório"))
            IcERRO = True
        End If

        If (VlTotalCarga = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("VlTotalCarga", "Obrigatório"))
            IcERRO = True
        End If

        If (CdVeiculoTracao = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("CdVeiculoTracao", "Obrigatório"))
            IcERRO = True
        End If

        If (CdMotorista = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("CdMotorista", "Obrigatório"))
            IcERRO = True
        End If

        If (NoModal = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("NoModal", "Obrigatório"))
            IcERRO = True
        End If

        If (NoTipoEmissao = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("NoTipoEmissao", "Obrigatório"))
            IcERRO = True
        End If

        ' The origin city and the end UF are required here, and _enviarParaSefaz fetches both by
        ' code through their getters.
        If (CdCidadeOrigem = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("CdCidadeOrigem", "Obrigatório"))
            IcERRO = True
        End If

        If (CdUfFim = Nothing) Then
            ExceptionValidacao.Add(New ExceptionValidacaoVO("CdUfFim", "Obrigatório"))
            IcERRO = True
        End If

        ' Every failure is collected first, so the exception lists all missing fields at once.
        If (IcERRO) Then
            ' For example, with QtDocumento and VlTotalCarga both 0 and NoMDFe 12, one exception
            ' titled "Erro na validação da 12" carries two entries.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoMDFe.ToString()), Nothing, ExceptionValidacao)
        End If

    End Sub

#End Region

#Region "FuncoesMDFeNfe"
    ''' <summary>
    ''' The related records are gathered and checked first, then the document is built, sent,
    ''' and polled by receipt. True is returned only when authorisation arrives within the
    ''' polling window.
    ''' </summary>
    Friend Function _enviarParaSefaz(ByVal IcContingencia As Boolean) As Boolean
        ' This is set for the whole process before any web service call. Every later
        ' ServicePointManager connection in the process is also limited to TLS 1.2.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ' This starts as False and becomes True only in the authorised branch of the polling loop.
        Dim IcEnviado As Boolean
        Dim tpAmbiente As Global.DFe.Classes.Flags.TipoAmbiente
        Dim CteMDFes As New List(Of CteMDFeBO)
        Dim NfeMDFes As New List(Of NfeMDFeBO)

        ' The environment is chosen by the machine name. The listed development host names
        ' send to homologation, and any other name sends to production.
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        Else
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        End If

        ' The emitter is the logged company from Contexto, not a person looked up through
        ' CdPessoaUsuaria.
        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        ' The emitter's own city fills the emitter address and the CUF, independently of
        ' CdCidadeOrigem.
        Dim CidadeOrigem As CidadeBO = pessoaEmitente._obterCidade(False)
        If CidadeOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a Cidade na MDFe")
        End If

        ' UFOrigem is only checked here. Later lines fetch the same UF again with _obterUF(False)
        ' on the city.
        Dim UFOrigem As UFBO = CidadeOrigem._obterUF(False)
        If UFOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a UF na MDFe")
        End If

        Dim PessoaContratante As PessoaBO = Nothing

        ' The contracting party is loaded only when its code is above 0. The infContratante
        ' block below uses the same test, so PessoaContratante is always set there.
        If (Me.CdPessoaContratante > 0) Then
            ' This goes through the Friend getter, so the connection must already be open. The
            ' cached contracting party is reused when its code matches.
            PessoaContratante = _obterPessoaContratante(False)

            If PessoaContratante Is Nothing Then
                Throw New Exception("Não foi possivel obter a Pessoa Contratante através da MDFe")
            End If
        End If

        Dim PessoaSeguradora As PessoaBO = Nothing

        ' The insurer is loaded only when its code is above 0. The insurance block below
        ' relies on the same test.
        If (Me.CdPessoaSeguradora > 0) Then
            PessoaSeguradora = _obterPessoaSeguradora(False)

            If PessoaSeguradora Is Nothing Then
                Throw New Exception("Não foi possivel obter a Pessoa Seguradora através da MDFe")
            End If
        End If


        Dim ProdutoTransportador As ProdutoTransportadorBO = Nothing

        ' The product is loaded only when its code is above 0. The prodPred block throws when
        ' it is 0.
        If (Me.CdProdutoTransportador > 0) Then
            ProdutoTransportador = _obterProdutoTransportador(False)

            If ProdutoTransportador Is Nothing Then
                Throw New Exception("Não foi possivel obter a Produto Transportador através da MDFe")
            End If
        End If


        ' A VB string compared with Nothing is also equal when it is empty, so an empty
        ' certificate throws here as well.
        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        ' The service UF passed to MDFeUtil is the UF of the emitter's city, the same value
        ' checked as UFOrigem above.
        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)


        ' Nothing is sent until Enviar below. Any exception thrown while the document is built
        ' leaves no trace at the service and no status update in the database.
        Dim objNota As New MDFe.Classes.Informacoes.MDFe()
        With objNota
            ' CUF comes from the UF of the emitter's own city, not from CdCidadeOrigem. UFIni
            ' below uses CdCidadeOrigem.
            .InfMDFe.Ide.CUF = CidadeOrigem._obterUF(False).CdUfIBGE
            .InfMDFe.Ide.TpAmb = tpAmbiente
            .InfMDFe.Ide.TpEmit = NoTipoEmitente
            .InfMDFe.Ide.Mod = Global.DFe.Classes.Flags.ModeloDocumento.MDFe
            ' The series is fixed at 0 for every manifest.
            .InfMDFe.Ide.Serie = 0
            .InfMDFe.Ide.NMDF = NoMDFe
            ' CMDF reuses the manifest number.
            .InfMDFe.Ide.CMDF = NoMDFe
            .InfMDFe.Ide.Modal = NoModal
            ' The emission time is the departure date DtSaida.
            .InfMDFe.Ide.DhEmi = DtSaida

            .InfMDFe.Ide.TpEmis = NoTipoEmissao

            ' The emission process and the application version are constants that no field of this
            ' object can change.
            .InfMDFe.Ide.ProcEmi = MDFe.Classes.Flags.MDFeIdentificacaoProcessoEmissao.EmissaoComAplicativoContribuinte

            .InfMDFe.Ide.VerProc = "1.0.0"
            ' UFIni and the single loading municipality both come from the manifest's
            ' CdCidadeOrigem. UFFim comes from CdUfFim.
            .InfMDFe.Ide.UFIni = _obterCidadeOrigem(False)._obterUF(False).CdUfIBGE
            ' _obterUFFim throws when CdUfFim is 0, which stops the send before Enviar.
            .InfMDFe.Ide.UFFim = _obterUFFim(False).CdUfIBGE

            ' There are three _obterCidadeOrigem calls here. The first may load the city, and the
            ' next two return the cached object because the code matches.
            .InfMDFe.Ide.InfMunCarrega.Add(New MDFe.Classes.Informacoes.MDFeInfMunCarrega With
                                           {
                                           .CMunCarrega = _obterCidadeOrigem(False).CdCidadeIBGE,
                                           .XMunCarrega = _obterCidadeOrigem(False).NmCidade
                                           })

            If (.InfMDFe.Ide.UFIni <> _obterCidadeOrigem(False)._obterUF(False).CdUfIBGE) Then
                Dim ListaPercursoMDFeBO As New List(Of PercursoMDFeBO)

                ListaPercursoMDFeBO = _consultarPercursoMDFe(CdPessoaUsuaria, NoMDFe, 0, 0)

                Dim ufIBGE As Integer = 0

                For Each percursoMDFe In ListaPercursoMDFeBO
                    Dim InfPercurso As New MDFe.Classes.Informacoes.MDFeInfPercurso
                    ' Consecutive route rows with the same UF collapse into one InfPercurso.
                    ' UFs A, A, B, A give A, B, A, because only the previous row is compared.
                    If ufIBGE <> percursoMDFe.CdUfIBGE Then
                        InfPercurso.UFPer = percursoMDFe.CdUfIBGE
                        .InfMDFe.Ide.InfPercurso.Add(InfPercurso)
                        ufIBGE = percursoMDFe.CdUfIBGE
                    End If
                Next
            End If


            ' When the document number is empty after stripping, both CPF and CNPJ stay unset for
            ' the emitter.
            If ValidarCampo.RetirarMarcadores(pessoaEmitente.CdCgcCpf) <> String.Empty Then

                ' After RetirarMarcadores, exactly 11 digits go to CPF and any other non-empty
                ' length goes to CNPJ. A masked 14-digit number therefore becomes CNPJ.
                If ValidarCampo.RetirarMarcadores(pessoaEmitente.CdCgcCpf).Count = 11 Then
                    .InfMDFe.Emit.CPF = ValidarCampo.RetirarMarcadores(pessoaEmitente.CdCgcCpf)
                Else
                    .InfMDFe.Emit.CNPJ = ValidarCampo.RetirarMarcadores(pessoaEmitente.CdCgcCpf)
                End If

            End If

            ' IE is filled only when something remains after the marks are stripped.
            If ValidarCampo.RetirarMarcadores(pessoaEmitente.CdIEstRg) <> String.Empty Then
                .InfMDFe.Emit.IE = ValidarCampo.RetirarMarcadores(pessoaEmitente.CdIEstRg)
            End If

            ' Trim is called on these names and on the street and district, so the emitter person
            ' must have them set. A Nothing value throws while the document is being built.
            .InfMDFe.Emit.XNome = pessoaEmitente.NmPessoa.Trim()
            .InfMDFe.Emit.XFant = pessoaEmitente.NmFantasia.Trim()

            .InfMDFe.Emit.EnderEmit.XLgr = pessoaEmitente.NmLogradouro.Trim()
            ' The house number is passed without trimming or stripping.
            .InfMDFe.Emit.EnderEmit.Nro = pessoaEmitente.NoImovel
            .InfMDFe.Emit.EnderEmit.XBairro = pessoaEmitente.NmBairro.Trim()
            ' The address city and UF come from the emitter's own city, not from CdCidadeOrigem.
            .InfMDFe.Emit.EnderEmit.CMun = CidadeOrigem.CdCidadeIBGE
            .InfMDFe.Emit.EnderEmit.XMun = CidadeOrigem.NmCidade.Trim()
            .InfMDFe.Emit.EnderEmit.UF = CidadeOrigem._obterUF(False).CdUfIBGE
            ' The postal code and the phone pass through RetirarMarcadores, like the document
            ' numbers.
            .InfMDFe.Emit.EnderEmit.CEP = ValidarCampo.RetirarMarcadores(pessoaEmitente.CdEp)
            .InfMDFe.Emit.EnderEmit.Fone = ValidarCampo.RetirarMarcadores(pessoaEmitente.CdTelefone)
            .InfMDFe.Emit.EnderEmit.Email = pessoaEmitente.NmEMail

            ' Modal rodoviário

            Dim infRodo As New MDFe.Classes.Informacoes.MDFeRodo()

            ' infANTT and its contratante list are created only when there is a contracting
            ' party. Otherwise infANTT stays unset.
            If (Me.CdPessoaContratante > 0) Then
                infRodo.infANTT = New MDFe.Classes.Informacoes.MDFeInfANTT With
                {
                    .infContratante = New List(Of MDFe.Classes.Informacoes.infContratante)
                }

                Dim infcontratante As New MDFe.Classes.Informacoes.infContratante()
                With infcontratante
                    ' Only exactly 11 or 14 digits are used here. Any other count leaves both
                    ' CPF and CNPJ unset while xNome is still filled.
                    If ValidarCampo.RetirarMarcadores(PessoaContratante.CdCgcCpf).Count = 11 Then
                        .CPF = ValidarCampo.RetirarMarcadores(PessoaContratante.CdCgcCpf)
                    ElseIf ValidarCampo.RetirarMarcadores(PessoaContratante.CdCgcCpf).Count = 14 Then
                        .CNPJ = ValidarCampo.RetirarMarcadores(PessoaContratante.CdCgcCpf)
                    End If
                    ' The name is sent as stored, without Trim, unlike the emitter's name.
                    .xNome = PessoaContratante.NmPessoa

                End With
                infRodo.infANTT.infContratante.Add(infcontratante)
            End If



            ' The traction vehicle block is built only for a code above 0. _validar already
            ' rejects a missing CdVeiculoTracao on save.
            If (Me.CdVeiculoTracao > 0) Then
                Dim VeiculoTracao As VeiculoTransportadorBO = Nothing
                ' The vehicle is loaded through the cache, and the vehicle's own UF is fetched
                ' from it for the UF field.
                VeiculoTracao = _obterVeiculoTracao(False)
                infRodo.VeicTracao = New MDFe.Classes.Informacoes.MDFeVeicTracao
                With infRodo.VeicTracao
                    ' CInt receives the internal vehicle code, not the plate.
                    .CInt = VeiculoTracao.CdVeiculoTransportador
                    .Placa = VeiculoTracao.DsPlaca
                    .RENAVAM = VeiculoTracao.DsRenavam
                    ' The tare is taken from QtTaraKg as stored, without conversion.
                    .Tara = VeiculoTracao.QtTaraKg
                    .UF = VeiculoTracao._obterUF(False).CdUfIBGE


                    ' The wheel type and body type come from the vehicle record. The trailers
                    ' below send only the body type.
                    .TpRod = VeiculoTracao.NoTipoRodado
                    .TpCar = VeiculoTracao.NoTipoCarroceria
                End With

                ' Owner data comes from the carrier. Without CdTransportador, Prop is cleared
                ' so no owner block is sent.
                If (Me.CdTransportador > 0) Then
                    Dim transportador As TransportadorBO = Nothing
                    ' The carrier is loaded once and then served from the cache for every trailer
                    ' block.
                    transportador = _obterPessoaTransportador(False)

                    infRodo.VeicTracao.Prop = New MDFe.Classes.Informacoes.MDFeProp With {
                    .RNTRC = transportador.NoRNTRC
                    }

                    ' The same digit rule applies as for the emitter: 11 digits go to CPF, and any
                    ' other non-empty length goes to CNPJ.
                    If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf) <> String.Empty Then
                        If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf).Count = 11 Then
                            infRodo.VeicTracao.Prop.CPF = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        Else
                            infRodo.VeicTracao.Prop.CNPJ = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        End If
                    End If

                    If ValidarCampo.RetirarMarcadores(transportador.CdIEstRg) <> String.Empty Then
                        infRodo.VeicTracao.Prop.IE = ValidarCampo.RetirarMarcadores(transportador.CdIEstRg)
                    End If

                    infRodo.VeicTracao.Prop.XNome = transportador.NmPessoa
                    ' The owner type comes from the carrier record as stored.
                    infRodo.VeicTracao.Prop.MDFeTpProp = transportador.NoTipoProprietario

                Else
                    infRodo.VeicTracao.Prop = Nothing
                End If

                ' The tracao block starts with a single driver. Further drivers are added by
                ' event through _incluirCondutor.
                If (Me.CdMotorista > 0) Then
                    Dim motorista As MotoristaBO = Nothing
                    motorista = _obterPessoaMotorista(False)

                    infRodo.VeicTracao.Condutor = New List(Of MDFe.Classes.Informacoes.MDFeCondutor)

                    ' The driver's digits go to CPF without a length check, unlike the owner and
                    ' contracting-party blocks.
                    infRodo.VeicTracao.Condutor.Add(New MDFe.Classes.Informacoes.MDFeCondutor() With
                                                    {
                                                        .CPF = ValidarCampo.RetirarMarcadores(motorista.CdCgcCpf),
                                                        .XNome = motorista.NmPessoa
                                                    })

                End If
            End If

            ' Reboque 1
            If (Me.CdVeiculoReboque1 <> Nothing) Then
                ' The Reboque 1 block creates the VeicReboque list that the Reboque 2 and 3
                ' blocks append to. A second or third trailer is therefore expected only
                ' together with a first.
                Dim VeiculoReboque1 As VeiculoTransportadorBO = _obterVeiculoReboque1(False)
                Dim oReboque As New MDFe.Classes.Informacoes.MDFeVeicReboque
                With oReboque
                    .CInt = VeiculoReboque1.CdVeiculoTransportador
                    .Placa = VeiculoReboque1.DsPlaca
                    .RENAVAM = VeiculoReboque1.DsRenavam
                    .Tara = VeiculoReboque1.QtTaraKg
                    ' Each trailer carries its own UF from its vehicle record.
                    .UF = VeiculoReboque1._obterUF(False).CdUfIBGE
                    .TpCar = VeiculoReboque1.NoTipoCarroceria
                End With

                ' Owner data for trailers follows the same carrier rule as for the traction
                ' vehicle.
                If (Me.CdTransportador > 0) Then
                    Dim transportador As TransportadorBO = Nothing
                    transportador = _obterPessoaTransportador(False)

                    oReboque.Prop = New MDFe.Classes.Informacoes.MDFeProp With {
                    .RNTRC = transportador.NoRNTRC
                    }

                    If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf) <> String.Empty Then
                        If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf).Count = 11 Then
                            oReboque.Prop.CPF = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        Else
                            oReboque.Prop.CNPJ = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        End If
                    End If

                    If ValidarCampo.RetirarMarcadores(transportador.CdIEstRg) <> String.Empty Then
                        oReboque.Prop.IE = ValidarCampo.RetirarMarcadores(transportador.CdIEstRg)
                    End If

                    oReboque.Prop.XNome = transportador.NmPessoa
                    oReboque.Prop.MDFeTpProp = transportador.NoTipoProprietario
                Else
                    oReboque.Prop = Nothing
                End If
                ' The trailer list is created here, after the first trailer is built, and receives
                ' that trailer as its first element.
                infRodo.VeicReboque = New List(Of MDFe.Classes.Informacoes.MDFeVeicReboque)
                infRodo.VeicReboque.Add(oReboque)
            End If

            ' Reboque 2
            If (Me.CdVeiculoReboque2 <> Nothing) Then
                ' This appends to the list created in the Reboque 1 block.
                Dim VeiculoReboque2 As VeiculoTransportadorBO = _obterVeiculoReboque2(False)
                Dim oReboque As New MDFe.Classes.Informacoes.MDFeVeicReboque
                With oReboque
                    .CInt = VeiculoReboque2.CdVeiculoTransportador
                    .Placa = VeiculoReboque2.DsPlaca
                    .RENAVAM = VeiculoReboque2.DsRenavam
                    .Tara = VeiculoReboque2.QtTaraKg
                    .UF = VeiculoReboque2._obterUF(False).CdUfIBGE
                    .TpCar = VeiculoReboque2.NoTipoCarroceria
                End With

                If (Me.CdTransportador > 0) Then
                    Dim transportador As TransportadorBO = Nothing
                    transportador = _obterPessoaTransportador(False)

                    oReboque.Prop = New MDFe.Classes.Informacoes.MDFeProp With {
                    .RNTRC = transportador.NoRNTRC
                    }

                    If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf) <> String.Empty Then
                        If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf).Count = 11 Then
                            oReboque.Prop.CPF = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        Else
                            oReboque.Prop.CNPJ = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        End If
                    End If

                    If ValidarCampo.RetirarMarcadores(transportador.CdIEstRg) <> String.Empty Then
                        oReboque.Prop.IE = ValidarCampo.RetirarMarcadores(transportador.CdIEstRg)
                    End If

                    oReboque.Prop.XNome = transportador.NmPessoa
                    oReboque.Prop.MDFeTpProp = transportador.NoTipoProprietario
                Else
                    oReboque.Prop = Nothing
                End If
                ' Trailers keep their slot order, so the second trailer always follows the first
                ' in the list.
                infRodo.VeicReboque.Add(oReboque)
            End If


            ' Reboque 3
            If (Me.CdVeiculoReboque3 <> Nothing) Then
                ' This appends to the list created in the Reboque 1 block.
                Dim VeiculoReboque3 As VeiculoTransportadorBO = _obterVeiculoReboque3(False)
                Dim oReboque As New MDFe.Classes.Informacoes.MDFeVeicReboque
                With oReboque
                    .CInt = VeiculoReboque3.CdVeiculoTransportador
                    .Placa = VeiculoReboque3.DsPlaca
                    .RENAVAM = VeiculoReboque3.DsRenavam
                    .Tara = VeiculoReboque3.QtTaraKg
                    .UF = VeiculoReboque3._obterUF(False).CdUfIBGE
                    .TpCar = VeiculoReboque3.NoTipoCarroceria
                End With

                If (Me.CdTransportador > 0) Then
                    Dim transportador As TransportadorBO = Nothing
                    transportador = _obterPessoaTransportador(False)

                    oReboque.Prop = New MDFe.Classes.Informacoes.MDFeProp With {
                    .RNTRC = transportador.NoRNTRC
                    }

                    If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf) <> String.Empty Then
                        If ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf).Count = 11 Then
                            oReboque.Prop.CPF = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        Else
                            oReboque.Prop.CNPJ = ValidarCampo.RetirarMarcadores(transportador.CdCgcCpf)
                        End If
                    End If

                    If ValidarCampo.RetirarMarcadores(transportador.CdIEstRg) <> String.Empty Then
                        oReboque.Prop.IE = ValidarCampo.RetirarMarcadores(transportador.CdIEstRg)
                    End If

                    oReboque.Prop.XNome = transportador.NmPessoa
                    oReboque.Prop.MDFeTpProp = transportador.NoTipoProprietario
                Else
                    oReboque.Prop = Nothing
                End If
                infRodo.VeicReboque.Add(oReboque)
            End If

            Dim listaLacresMDFeBO As New List(Of LacresMDFeBO)

            ' The blank seal argument is the same value that the public ConsultarLacresMDFe uses
            ' by default.
            listaLacresMDFeBO = _consultarLacresMDFe(CdPessoaUsuaria, NoMDFe, "")

            ' lacRodo is created only when at least one seal exists. With no seals it stays
            ' unset rather than becoming an empty list.
            If listaLacresMDFeBO.Count > 0 Then
                infRodo.lacRodo = New List(Of MDFe.Classes.Informacoes.MDFeLacre)

                For Each lacreMDFe In listaLacresMDFeBO
                    ' Each seal row becomes one NLacre entry, in the order the DAL returns them.
                    infRodo.lacRodo.Add(New MDFe.Classes.Informacoes.MDFeLacre() With {
                    .NLacre = lacreMDFe.DsLacreMDFe
                    })
                Next
            End If

            ' The modal version is fixed here. Sending another road-block layout means changing
            ' this constant.
            .InfMDFe.InfModal = New MDFe.Classes.Informacoes.MDFeInfModal With
            {
                .VersaoModal = MDFe.Classes.Flags.MDFeVersaoModal.Versao300,
                .Modal = infRodo
            }


            'Documentos
            Dim vlTotalNotas As Decimal = 0
            ' The weight and value totals start at 0 and are summed over the CTe and NFe loops.
            Dim pesoTotalNotas As Decimal = 0
            .InfMDFe.InfDoc = New MDFe.Classes.Informacoes.MDFeInfDoc
            .InfMDFe.InfDoc.InfMunDescarga = New List(Of MDFe.Classes.Informacoes.MDFeInfMunDescarga)
            ' One variable is reused for every unloading entry. A new object is assigned before
            ' each group, so entries already added to the list are not altered.
            Dim infMunDescarga As MDFe.Classes.Informacoes.MDFeInfMunDescarga = Nothing

            ' Only the user code and NoMDFe are given, and the other filters are 0.
            CteMDFes = _consultarCTeMDFe(0, CdPessoaUsuaria, 0, 0, NoMDFe)

            ' Each linked CTe is reloaded in full through CTeBO and gets its own
            ' unloading-municipality entry, even when several CTe share a city.
            For Each cteMDFe In CteMDFes
                ' A fresh CTeBO is loaded for each row without any cache, so several linked CTe
                ' mean several database round trips.
                Dim CteBO As CTeBO = New CTeBO(BDados)
                With CteBO
                    .CdPessoaUsuaria = cteMDFe.CdPessoaUsuaria
                    .CdPessoaEmitente = cteMDFe.CdPessoaEmitente
                    .CdTipoCTe = cteMDFe.CdTipoCTe
                    .NoCTe = cteMDFe.NoCTe

                    ._consultar()
                End With

                infMunDescarga = New MDFe.Classes.Informacoes.MDFeInfMunDescarga
                infMunDescarga.XMunDescarga = CteBO._obterCidadeFim(False).NmCidade
                infMunDescarga.CMunDescarga = CteBO._obterCidadeFim(False).CdCidadeIBGE
                infMunDescarga.InfCTe = New List(Of MDFe.Classes.Informacoes.MDFeInfCTe)
                infMunDescarga.InfCTe.Add(New MDFe.Classes.Informacoes.MDFeInfCTe() With
                                    {
                                    .ChCTe = CteBO.DsChaveCTe
                                    }
                                   )

                ' The CTe value and weight feed the same running totals that fill Tot below.
                vlTotalNotas = vlTotalNotas + CteBO.VlTotalCarga
                pesoTotalNotas = pesoTotalNotas + CteBO.QtPesoCarga

                ' Every CTe adds one unloading entry that carries only its own key.
                .InfMDFe.InfDoc.InfMunDescarga.Add(infMunDescarga)
            Next

            ' NFe are read after the CTe, so their entries follow the CTe entries in
            ' InfMunDescarga.
            NfeMDFes = _consultarNFeMDFe(CdPessoaUsuaria, "", NoMDFe)

            Dim cidadeDescarga As Integer = 0
            ' The counter is compared with the list size to recognise the last NFe row.
            Dim contadorCidadeDescarga As Integer = 0

            For Each nfeMDFe In NfeMDFes
                contadorCidadeDescarga = contadorCidadeDescarga + 1

                ' A new entry starts only when the IBGE code differs from the previous row's. For
                ' example, codes 100, 100, 200 start entries at the first and third rows, and the
                ' second row's key joins the first entry. Because cidadeDescarga starts at 0, the
                ' first row always starts one.
                If (cidadeDescarga <> nfeMDFe.CdCidadeIBGEDescarga) Then
                    infMunDescarga = New MDFe.Classes.Informacoes.MDFeInfMunDescarga
                    infMunDescarga.InfNFe = New List(Of MDFe.Classes.Informacoes.MDFeInfNFe)
                End If

                If (cidadeDescarga <> nfeMDFe.CdCidadeIBGEDescarga) Then
                    infMunDescarga.XMunDescarga = nfeMDFe.NmCidadeDescarga
                    ' A zero IBGE code stops the whole send, and the message names the city
                    ' and the manifest number.
                    If (nfeMDFe.CdCidadeIBGEDescarga = 0) Then
                        Throw New Exception("Não foi possivel encontrar o código IBGE para cidade : " & infMunDescarga.XMunDescarga &
                                            " do MDFe de código : " & NoMDFe.ToString())
                    End If

                    ' Remembering this code makes the following rows of the same city join this
                    ' entry.
                    infMunDescarga.CMunDescarga = nfeMDFe.CdCidadeIBGEDescarga
                    cidadeDescarga = nfeMDFe.CdCidadeIBGEDescarga
                End If
                infMunDescarga.InfNFe.Add(New MDFe.Classes.Informacoes.MDFeInfNFe() With
                                    {
                                    .ChNFe = nfeMDFe.DsChaveNFe
                                    }
                                   )
                ' The NFe value adds to the same running total as the CTe values.
                vlTotalNotas = vlTotalNotas + nfeMDFe.VlNFe
                pesoTotalNotas = pesoTotalNotas + nfeMDFe.NoMDFe

                If (contadorCidadeDescarga = NfeMDFes.Count) OrElse (cidadeDescarga <> nfeMDFe.CdCidadeIBGEDescarga) Then
                    .InfMDFe.InfDoc.InfMunDescarga.Add(infMunDescarga)
                End If

            Next


            '----------Inicio Seguradora----------

            .InfMDFe.Seg = New List(Of MDFe.Classes.Informacoes.MDFeSeg)

            ' The insurance list is always created but filled only when there is an insurer.
            ' PessoaSeguradora was loaded above under the same test.
            If (Me.CdPessoaSeguradora > 0) Then
                Dim seguro As MDFe.Classes.Informacoes.MDFeSeg = New MDFe.Classes.Informacoes.MDFeSeg()

                seguro.InfResp = New MDFe.Classes.Informacoes.MDFeInfResp

                With seguro.InfResp
                    ' RespSeg takes the stored code unchanged, whatever branch runs below.
                    .RespSeg = Me.NoResponsavelSeguro
                    ' When RespSeg is 1, the insurer's digits go to CNPJ whatever their
                    ' length. When it is 2, the 11/14 digit rule applies. Any other value
                    ' leaves both unset.
                    If Me.NoResponsavelSeguro = 1 Then
                        .CNPJ = ValidarCampo.RetirarMarcadores(PessoaSeguradora.CdCgcCpf)
                    ElseIf Me.NoResponsavelSeguro = 2 Then
                        If ValidarCampo.RetirarMarcadores(PessoaSeguradora.CdCgcCpf).Count = 11 Then
                            .CPF = ValidarCampo.RetirarMarcadores(PessoaSeguradora.CdCgcCpf)
                        ElseIf ValidarCampo.RetirarMarcadores(PessoaSeguradora.CdCgcCpf).Count = 14 Then
                            .CNPJ = ValidarCampo.RetirarMarcadores(PessoaSeguradora.CdCgcCpf)
                        End If

                    End If

                End With


                seguro.InfSeg = New MDFe.Classes.Informacoes.MDFeInfSeg()

                With seguro.InfSeg
                    ' XSeg keeps at most 30 characters. A 45-character name keeps characters 0
                    ' to 29.
                    .XSeg = If(PessoaSeguradora.NmPessoa.Length > 30, PessoaSeguradora.NmPessoa.Substring(0, 30), PessoaSeguradora.NmPessoa)
                    ' InfSeg.CNPJ always takes the insurer's digits, independently of the
                    ' branch above.
                    .CNPJ = ValidarCampo.RetirarMarcadores(PessoaSeguradora.CdCgcCpf)
                End With

                ' The policy number goes in unchanged, with no length limit applied.
                seguro.NApol = Me.DsApolice
                ' The value is split on ';'. "A;B;C" gives three NAver entries, and an empty
                ' DsAverbacao gives a single empty entry.
                Dim averbacaoList As String() = Me.DsAverbacao.Split(";"c)

                seguro.NAver = New List(Of String)

                ' Entries are added in the order they appear in DsAverbacao.
                For i As Integer = 0 To averbacaoList.Length - 1 Step 1
                    seguro.NAver.Add(averbacaoList(i))
                Next

                ' At most one insurance entry is produced per manifest.
                .InfMDFe.Seg.Add(seguro)
            End If
            '----------Fim Seguradora----------

            '----------Inicio Produto Predominante----------
            .InfMDFe.prodPred = New MDFe.Classes.Informacoes.prodPred

            ' A predominant product is required. Without CdProdutoTransportador, the send
            ' throws after most of the document is built and before anything reaches the web
            ' service.
            If (Me.CdProdutoTransportador > 0) Then
                ' ProdutoTransportador was loaded above under the same code test, so it is set in
                ' this branch.
                .InfMDFe.prodPred.tpCarga = ProdutoTransportador.NoTipo
                .InfMDFe.prodPred.xProd = ProdutoTransportador.NmProdutoTransportador
                .InfMDFe.prodPred.cEAN = ProdutoTransportador.DsEan13
                .InfMDFe.prodPred.NCM = ProdutoTransportador.DsNCM
            Else
                Throw New Exception("Não foi encontrado Produto forncedor nesta MDFe é obrigatório informar o mesmo")
            End If

            '----------Fim Produto Predominante----------

            .InfMDFe.Tot.QCarga = pesoTotalNotas
            .InfMDFe.Tot.vCarga = vlTotalNotas

            ' Only one counter is filled: QNFe when any NFe is linked, otherwise QCTe. Both
            ' stay unset when there are no documents.
            If NfeMDFes.Count > 0 Then
                .InfMDFe.Tot.QNFe = NfeMDFes.Count
            ElseIf CteMDFes.Count > 0 Then
                .InfMDFe.Tot.QCTe = CteMDFes.Count

            End If

            ' PadLeft only changes the string. CInt turns "05" back into 5, so CUnid receives
            ' the plain number.
            .InfMDFe.Tot.CUnid = CInt(NoUnidadeDeMedidaDoPeso.ToString().PadLeft(2, "0"c))

            ' In VB, a DsObservacao of Nothing also compares equal to String.Empty, so InfAdic
            ' is left out in both cases.
            If Me.DsObservacao <> String.Empty Then
                .InfMDFe.InfAdic = New MDFe.Classes.Informacoes.MDFeInfAdic With
                {
                    .InfCpl = Me.DsObservacao
                }
            End If

            .InfMDFe.infRespTec = New MDFe.Classes.Informacoes.infRespTec() With
                {
                    .CNPJ = "00000000000000",
                    .email = "suporte@empresa.example",
                    .fone = "0000000000",
                    .xContato = "RESPONSAVEL TECNICO"
                }
        End With

        ' Enviar sends the document built above. The reply carries the receipt and the raw text
        ' that the key is cut from.
        Dim Retorno = mdfeUtil.Enviar(objNota)
        '' Verifica se não ocorreu nenhum erro na validação do schema
        If Not IsNothing(Retorno.InfRec) AndAlso Not String.IsNullOrEmpty(Retorno.InfRec.NRec) Then

            ' The 44-character access key is cut from the raw response. IndexOf("Id=") finds
            ' the attribute, and +8 skips Id=, the opening quote and the four letters MDFe.
            ' With Id= at index 100, the key is characters 108 to 151.
            _salvarXML(CdPessoaUsuaria, NoMDFe, Retorno.RetornoCompleto.Substring(Retorno.RetornoCompleto.IndexOf("Id=") + 8, 44), FuncoesXml.ClasseParaXmlString(objNota), "XmlMDFe")
            ' The receipt number NRec is the seventh argument, so it is stored in the
            ' DsProtocoloAbertura slot. _consultaPorRecibo later reads the receipt back from
            ' that property.
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " ", Retorno.RetornoCompleto.Substring(Retorno.RetornoCompleto.IndexOf("Id=") + 8, 44), "", "", Retorno.InfRec.NRec)

            ' The receipt is polled at most three times, one second apart. If it is not
            ' authorised within about three seconds, the method returns False, but the key and
            ' receipt have already been stored above.
            For i As Integer = 0 To 2 Step 1
                System.Threading.Thread.Sleep(1000)
                ' Every attempt queries the same receipt number.
                Dim retornoRec = mdfeUtil.ConsultaPorRecibo(Retorno.InfRec.NRec)

                ' Only an outer status of 104 carries a protocol to inspect. Any other outer
                ' status moves on to the next attempt without recording anything.
                If retornoRec.CStat = "104" Then
                    If (retornoRec.ProtMdFe.InfProt.CStat = "100") Then

                        ' The stored processed XML pairs the document as sent with the protocol
                        ' returned by the service.
                        Dim proc As New MDFe.Classes.Retorno.MDFeProcMDFe
                        proc.MDFe = objNota
                        proc.ProtMDFe = retornoRec.ProtMdFe

                        ' The key saved here comes from ChMDFe with "MDFe" removed, and the XML is
                        ' filed under the folder name XmlMDFeDeContigencia.
                        _salvarXML(CdPessoaUsuaria, NoMDFe, retornoRec.ProtMdFe.InfProt.ChMDFe.Replace("MDFe", ""),
                               FuncoesXml.ClasseParaXmlString(proc), "XmlMDFeDeContigencia")

                        System.IO.File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & "-proc.xml", FuncoesXml.ClasseParaXmlString(proc))

                        ' NProt is the eighth argument, so the authorisation protocol lands in
                        ' the DsProtocoloFechamento slot, which _consultaPorProtocolo reads.
                        ' The status becomes Emitido.
                        _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " ", retornoRec.ProtMdFe.InfProt.ChMDFe.Replace("MDFe", ""), "", "", "",
                                                retornoRec.ProtMdFe.InfProt.NProt, "", "", BriviLio.Valor.Comum.Enumerador.StatusNFE.Emitido)

                        ' This reloads the row so the object carries the key, protocol and
                        ' status just written by _atualizarAndamentoMDFe. The reload also
                        ' clears the changed flag.
                        Me._consultar()
                        ' After authorisation, the files in XmlMDFe whose names start with the
                        ' returned key followed by an underscore are removed.
                        Dim NomeArquivos As String() = System.IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFe\", retornoRec.ProtMdFe.InfProt.ChMDFe & "_*.xml")

                        For Each nomeArquivo As String In NomeArquivos
                            ' Only files that match the key pattern are deleted, and other files
                            ' in XmlMDFe stay.
                            System.IO.File.Delete(nomeArquivo)
                        Next

                        IcEnviado = True
                        ' Exit For stops further polling as soon as one attempt authorises.
                        Exit For
                    End If

                    ' An inner status other than 100 is recorded with its reason, and the loop
                    ' keeps polling. A later attempt can still reach 100 and return True.
                    _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                            "Status : " & retornoRec.ProtMdFe.InfProt.CStat & " -> " & retornoRec.ProtMdFe.InfProt.XMotivo, objNota.InfMDFe.Id.Replace("MDFe", ""))
                    IcEnviado = False
                End If
            Next
        Else

        End If

        Return IcEnviado
    End Function

    ''' <summary>
    ''' Closes the manifest by event using the stored XML. On success, the event file is written
    ''' and the status becomes Encerrado.
    ''' </summary>
    Friend Function _encerrarMDFe(ByVal IcContingencia As Boolean) As Boolean
        ' This applies the same process-wide TLS setting as the other service calls.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ' This starts as False and is set to True only on status 135.
        Dim IcEncerrado As Boolean
        Dim tpAmbiente As Global.DFe.Classes.Flags.TipoAmbiente

        ' This is the same host rule as in _enviarParaSefaz. The length test must stay ahead
        ' of the Substring(0, 8).
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        Else
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        End If

        ' The emitter, its city and UF, and the certificate are checked exactly as in
        ' _enviarParaSefaz, before any request is made.
        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        Dim CidadeOrigem As CidadeBO = pessoaEmitente._obterCidade(False)
        If CidadeOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a Cidade na MDFe")
        End If

        Dim UFOrigem As UFBO = CidadeOrigem._obterUF(False)
        If UFOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a UF na MDFe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        ' The service UF is the UF of the emitter's city, the same as in the send flow.
        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)


        Dim objNota As New MDFe.Classes.Informacoes.MDFe()
        ' Closing works from the stored XML bytes, so DsXML must hold the manifest XML. UTF-8
        ' decoding of Nothing throws before any request is sent.
        Dim retorno = mdfeUtil.Encerrar(System.Text.Encoding.UTF8.GetString(Me.DsXML))

        ' Only 135 is treated as closed. Any other status is recorded with its reason and
        ' returns False.
        If retorno.InfEvento.CStat = 135 Then
            ' The event record is rebuilt from the raw reply and request XML strings and then
            ' serialised to the event file.
            Dim procEventoCTe As New MDFe.Classes.Retorno.MDFeProcEventoMDFe
            procEventoCTe.RetEventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Retorno.MDFeEvento.MDFeRetEventoMDFe)(retorno.RetornoXmlString)
            procEventoCTe.EventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Informacoes.Evento.MDFeEventoMDFe)(retorno.EnvioXmlString)

            ' The file is named <DsChave>-prcEncerramento.xml, using the key held on the object.
            System.IO.File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & "-prcEncerramento.xml", FuncoesXml.ClasseParaXmlString(procEventoCTe))

            ' NProt is the tenth argument and lands in DsProtocoloEncerramento. The five empty
            ' strings before it exist only to hold that position.
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " ", retorno.InfEvento.ChMDFe.Replace("MDFe", ""), "", "", "", "", "", retorno.InfEvento.NProt, BriviLio.Valor.Comum.Enumerador.StatusNFE.Encerrado)
            IcEncerrado = True
        Else
            ' A failure is recorded only as text, and no status argument is passed.
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                    " Consulta : " & retorno.InfEvento.CStat & " -> " & retorno.InfEvento.XMotivo)
            IcEncerrado = False
        End If

        Return IcEncerrado
    End Function

    ''' <summary>
    ''' Closes the manifest using DsChave and DsProtocoloAbertura instead of the stored XML.
    ''' </summary>
    Friend Function _encerrarMDFePelaChave(ByVal IcContingencia As Boolean) As Boolean
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim tpAmbiente As Global.DFe.Classes.Flags.TipoAmbiente

        ' This is the same host rule as in _enviarParaSefaz.
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        Else
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        End If

        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        Dim CidadeOrigem As CidadeBO = pessoaEmitente._obterCidade(False)
        If CidadeOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a Cidade na MDFe")
        End If

        Dim UFOrigem As UFBO = CidadeOrigem._obterUF(False)
        If UFOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a UF na MDFe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)
        Dim objNota As New MDFe.Classes.Informacoes.MDFe()
        ' This closes by key and opening protocol instead of by XML, using the emitter's UF
        ' and city. The UF is passed both as the service UF and as the closing UF.
        Dim retorno = mdfeUtil.Encerrar(UFOrigem.CdUfIBGE, Me.DsChave, ValidarCampo.RetirarMarcadores(pessoaEmitente.CdCgcCpf), UFOrigem.CdUfIBGE, pessoaEmitente._obterCidade(False).CdCidadeIBGE, 1, Me.DsProtocoloAbertura)

        ' Status 135 is handled as in _encerrarMDFe. Here the event file is named
        ' <DsChave>-procEncerramento.xml, while the 631 branch and _encerrarMDFe write
        ' -prcEncerramento.xml, so a reader looking for the file must allow for both names.
        If retorno.InfEvento.CStat = 135 Then
            Dim procEventoCTe As New MDFe.Classes.Retorno.MDFeProcEventoMDFe
            procEventoCTe.RetEventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Retorno.MDFeEvento.MDFeRetEventoMDFe)(retorno.RetornoXmlString)
            procEventoCTe.EventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Informacoes.Evento.MDFeEventoMDFe)(retorno.EnvioXmlString)

            System.IO.File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & "-procEncerramento.xml", FuncoesXml.ClasseParaXmlString(procEventoCTe))

            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " ", retorno.InfEvento.ChMDFe.Replace("MDFe", ""), "", "", "", "", "", retorno.InfEvento.NProt, BriviLio.Valor.Comum.Enumerador.StatusNFE.Encerrado)
            Return True

        ElseIf retorno.InfEvento.CStat = 631 Then
            Dim procEventoCTe As New MDFe.Classes.Retorno.MDFeProcEventoMDFe
            procEventoCTe.RetEventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Retorno.MDFeEvento.MDFeRetEventoMDFe)(retorno.RetornoXmlString)
            procEventoCTe.EventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Informacoes.Evento.MDFeEventoMDFe)(retorno.EnvioXmlString)

            System.IO.File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & "-prcEncerramento.xml", FuncoesXml.ClasseParaXmlString(procEventoCTe))

            ' The protocol is cut from the sent event XML. +7 skips the seven characters of
            ' <nProt>, and then 15 characters are taken. With <nProt> at index 200, the
            ' protocol is characters 207 to 221.
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " ", procEventoCTe.EventoMDFe.InfEvento.ChMDFe.Replace("MDFe", ""), "", "", "", "", "", retorno.EnvioXmlString.ToString().Substring(retorno.EnvioXmlString.ToString().IndexOf("<nProt>") + 7, 15), BriviLio.Valor.Comum.Enumerador.StatusNFE.Encerrado)
            Return True
        Else
            ' Any other status records the reply text and returns False.
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " Consulta : " & retorno.InfEvento.CStat & " -> " & retorno.InfEvento.XMotivo)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks the receipt kept in DsProtocoloAbertura. The outcome is always recorded as
    ''' rejection text.
    ''' </summary>
    Friend Function _consultaPorRecibo(ByVal IcContingencia As Boolean) As Boolean
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim tpAmbiente As Global.DFe.Classes.Flags.TipoAmbiente

        ' This is the same host rule as in _enviarParaSefaz.
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        Else
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        End If

        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        Dim CidadeOrigem As CidadeBO = pessoaEmitente._obterCidade(False)
        If CidadeOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a Cidade na MDFe")
        End If

        Dim UFOrigem As UFBO = CidadeOrigem._obterUF(False)
        If UFOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a UF na MDFe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)
        Dim objNota As New MDFe.Classes.Informacoes.MDFe()
        ' This passes DsProtocoloAbertura, the slot where _enviarParaSefaz stores the receipt
        ' number.
        Dim retorno = mdfeUtil.ConsultaPorRecibo(Me.DsProtocoloAbertura)

        ' Success needs both the outer 104 and the inner 100. Every outcome is recorded as
        ' text, and only this path returns True.
        If retorno.CStat = "104" Then
            If (retorno.ProtMdFe.InfProt.CStat = "100") Then

                ' On 100 only the text is updated. This method writes no status, key or protocol.
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " Consulta : " & retorno.ProtMdFe.InfProt.CStat & " -> " & retorno.ProtMdFe.InfProt.XMotivo)
                Return True
            Else
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " Consulta : " & retorno.ProtMdFe.InfProt.CStat & " -> " & retorno.ProtMdFe.InfProt.XMotivo)
                Return False
            End If
        Else
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                    " Consulta : " & retorno.CStat & " -> " & retorno.XMotivo)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Queries with the protocol kept in DsProtocoloFechamento and records the result text.
    ''' </summary>
    Friend Function _consultaPorProtocolo(ByVal IcContingencia As Boolean) As Boolean
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim tpAmbiente As Global.DFe.Classes.Flags.TipoAmbiente

        ' This is the same host rule as in _enviarParaSefaz.
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Homologacao
        Else
            tpAmbiente = Global.DFe.Classes.Flags.TipoAmbiente.Producao
        End If

        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        Dim CidadeOrigem As CidadeBO = pessoaEmitente._obterCidade(False)
        If CidadeOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a Cidade na MDFe")
        End If

        Dim UFOrigem As UFBO = CidadeOrigem._obterUF(False)
        If UFOrigem Is Nothing Then
            Throw New Exception("Não foi possivel obter a UF na MDFe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)
        ' This reads DsProtocoloFechamento, where the send flow stores the authorisation
        ' protocol. Only status 102 returns True.
        Dim retorno = mdfeUtil.ConsultaPorRecibo(Me.DsProtocoloFechamento)

        If retorno.CStat = 102 Then
            ' Both branches record the same kind of text, and only the return value differs.
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " Consulta : " & retorno.CStat & " -> " & retorno.XMotivo)
            Return True
        Else
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " Consulta : " & retorno.CStat & " -> " & retorno.XMotivo)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Asks the service for the emitter's manifests that are still open, updates their
    ''' protocols, and returns the listing through the ByRef text.
    ''' </summary>
    Friend Function _consultaNaoEncerrados(ByRef DsRelacaoMDFeNaoEncerradas As String) As Boolean
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim tpAmbiente As Integer

        ' This is the same host rule expressed as an integer: 2 for homologation and 1 for
        ' production, matching the enum branches used elsewhere.
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = 2
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = 1
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = 2
        Else
            tpAmbiente = 1
        End If

        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria no MDFe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        ' The integer environment is passed to MDFeUtil in place of the enum that the other
        ' methods use.
        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)

        ' The query uses the emitter's document digits, so it covers all open manifests of that
        ' company, not only this one.
        Dim retorno As MDFe.Classes.Retorno.MDFeConsultaNaoEncerrado.MDFeRetConsMDFeNao = mdfeUtil.ConsultaNaoEncerrados(ValidarCampo.RetirarMarcadores(pessoaEmitente.CdCgcCpf))

        ' A reply with no InfMDFe list records the status as a rejection and returns False.
        If retorno.InfMDFe IsNot Nothing Then
            Dim descMDFeNaoEncerrado As New System.Text.StringBuilder

            ' Only status 111 walks the list, updates the rows and fills the ByRef text. The
            ' text holds one key line and one protocol line per open manifest.
            If retorno.CStat = 111 Then
                ' Terminou a consulta 
                descMDFeNaoEncerrado.AppendLine("Relação da(s) Chave(s) do(s) MDFe(s) não encerrada(s)")

                For Each infMDFe In retorno.InfMDFe

                    ' Each open manifest reported by the service gets its protocol written
                    ' against its key in the database.
                    _atualizarMDFeComProtocolo(infMDFe.ChMDFe, infMDFe.NProt)

                    ' Each manifest adds two lines under the heading line, for example "Chave
                    ' : K" and "Protocolo : P".
                    descMDFeNaoEncerrado.Append("Chave       : ").Append(infMDFe.ChMDFe)
                    descMDFeNaoEncerrado.AppendLine("")
                    descMDFeNaoEncerrado.Append("Protocolo : ").Append(infMDFe.NProt)
                    descMDFeNaoEncerrado.AppendLine("")

                Next

                ' The ByRef text is set only here. In the other paths, it keeps what the caller
                ' passed.
                DsRelacaoMDFeNaoEncerradas = descMDFeNaoEncerrado.ToString()
                Return True
            End If
        Else
            ' The rejection is recorded against this object's NoMDFe, even though the query
            ' covered the whole company.
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                    " Rejeição : " & retorno.CStat & " -> " & retorno.XMotivo)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the protocol against the row found by the access key, not by NoMDFe.
    ''' </summary>
    Friend Sub _atualizarMDFeComProtocolo(ByVal DsChaveMDFe As String, ByVal DsProtocoloAbertura As String)
        Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()
        ' The DAL matches the row by key, so this can update manifests other than the one this
        ' object holds.
        dal._atualizarMDFeComProtocolo(BDados, DsChaveMDFe, DsProtocoloAbertura)
    End Sub

    ''' <summary>
    ''' NmPasta names the folder the XML belongs to. The same value is used by the print
    ''' fallback.
    ''' </summary>
    Friend Sub _salvarXML(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal DsChave As String,
                          ByVal DsXML As String, ByVal NmPasta As String)
        Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()

        ' NmPasta travels to the DAL with the XML text. The send flow uses XmlMDFe before
        ' authorisation and XmlMDFeDeContigencia after it.
        dal._salvarXML(BDados, CdPessoaUsuaria, NoMDFe, DsChave, DsXML, NmPasta)

    End Sub

#End Region

#Region "FuncoesCancelarMDFe"

    ''' <summary>
    ''' Cancels by event using the stored XML. On 135, the event file is written and the status
    ''' becomes Cancelado.
    ''' </summary>
    Friend Function _cancelarSefaz(ByVal IcContingencia As Boolean) As Boolean
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim tpAmbiente As Integer

        ' This is the same host rule as integers: 2 for homologation and 1 for production.
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = 2
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = 1
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = 2
        Else
            tpAmbiente = 1
        End If

        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria no MDFe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)
        ' Cancelling needs the stored XML in DsXML and the reason in DsJustificativa.
        Dim retorno As MDFe.Classes.Retorno.MDFeEvento.MDFeRetEventoMDFe = mdfeUtil.Cancelar(System.Text.Encoding.UTF8.GetString(Me.DsXML), Me.DsJustificativa)

        If (retorno.InfEvento IsNot Nothing) Then
            If (retorno.InfEvento.CStat = 135) Then
                ' The event record is rebuilt from the raw reply and request XML before it is
                ' written.
                Dim procEventoNfe As New MDFe.Classes.Retorno.MDFeProcEventoMDFe
                procEventoNfe.RetEventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Retorno.MDFeEvento.MDFeRetEventoMDFe)(retorno.RetornoXmlString)
                procEventoNfe.EventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Informacoes.Evento.MDFeEventoMDFe)(retorno.EnvioXmlString)

                ' The file name uses the key held on the object: <DsChave>-Can.xml.
                System.IO.File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & "-Can.xml", FuncoesXml.ClasseParaXmlString(procEventoNfe))

                ' NProt is the ninth argument, the DsProtocoloCancelamento slot. The status
                ' becomes Cancelado.
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " ", "", "", "", "", "", procEventoNfe.RetEventoMDFe.InfEvento.NProt, "", BriviLio.Valor.Comum.Enumerador.StatusNFE.Cancelado)

                Return True
            Else
                ' The recorded text is the reason followed by the status, so reason R and status S
                ' give "R - Status S".
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                    retorno.InfEvento.XMotivo & " - Status " & retorno.InfEvento.CStat)
                Return False
            End If
        Else
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                    retorno.InfEvento.XMotivo & " - Status " & retorno.InfEvento.CStat)
            Return False
        End If
    End Function

#End Region

#Region "FuncoesIncluirCondutor"

    ''' <summary>
    ''' Adds a driver by event on an authorised manifest. Some duplicate results count as
    ''' success.
    ''' </summary>
    Friend Function _incluirCondutor(ByVal IcContingencia As Boolean, ByVal NmCondutor As String, ByVal DsCPF As String) As Boolean
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

        Dim tpAmbiente As Integer

        ' This is the same host rule as integers: 2 for homologation and 1 for production.
        If (My.Computer.Name = "NBDEV001") Then
            tpAmbiente = 2
        ElseIf (My.Computer.Name.Length < 8) Then
            tpAmbiente = 1
        ElseIf (My.Computer.Name = "NBDEV002" OrElse My.Computer.Name = "DESKTOP-DEV0003" OrElse My.Computer.Name.Substring(0, 8) = "NBDEV004" OrElse My.Computer.Name = "DESKTOP-DEV0005" OrElse My.Computer.Name = "PC-HOMOLOG") Then
            tpAmbiente = 2
        Else
            tpAmbiente = 1
        End If

        Dim pessoaEmitente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If pessoaEmitente Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria no MDFe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Dim mdfeUtil As MDFeUtil = New MDFeUtil("", "", Contexto.CertificadoBO.DsCertificado, tpAmbiente, pessoaEmitente._obterCidade(False)._obterUF(False).CdUfIBGE, True)

        ' The driver is sent as an event on the stored XML. CdMotorista and the stored row are
        ' not changed here.
        Dim retorno As MDFe.Classes.Retorno.MDFeEvento.MDFeRetEventoMDFe = mdfeUtil.IncluirCondutor(System.Text.Encoding.UTF8.GetString(Me.DsXML), NmCondutor, DsCPF)

        If (retorno.InfEvento IsNot Nothing) Then
            If (retorno.InfEvento.CStat = 135) Then
                Dim procEventoMDFE As New MDFe.Classes.Retorno.MDFeProcEventoMDFe
                procEventoMDFE.RetEventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Retorno.MDFeEvento.MDFeRetEventoMDFe)(retorno.RetornoXmlString)
                procEventoMDFE.EventoMDFe = FuncoesXml.XmlStringParaClasse(Of MDFe.Classes.Informacoes.Evento.MDFeEventoMDFe)(retorno.EnvioXmlString)

                ' The file is written as <DsChave>-IncluirCodutor.xml in XmlMDFeDeContigencia.
                System.IO.File.WriteAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & "-IncluirCodutor.xml", FuncoesXml.ClasseParaXmlString(procEventoMDFE))

                ' No status argument is passed, so the status slot takes the enum's default value.
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe, " ", "", "", "", "", "", retorno.InfEvento.NProt)

                Return True

            ElseIf retorno.InfEvento.CStat = 573 OrElse (retorno.InfEvento.XMotivo = "Rejeicao: Duplicidade de Evento") Then
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                    retorno.InfEvento.XMotivo & " - Status " & retorno.InfEvento.CStat)
                Return True

            Else
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                    retorno.InfEvento.XMotivo & " - Status " & retorno.InfEvento.CStat)
                Return False
            End If
        Else
            _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, NoMDFe,
                                retorno.InfEvento.XMotivo & " - Status " & retorno.InfEvento.CStat)
            Return False
        End If
    End Function

#End Region

#Region "Funções de Impressão"
    ''' <summary>
    ''' Writes the PDF under DAMDFE from DsXML. When DsXML is missing, it falls back to the XML
    ''' file on disk and saves that file to the database.
    ''' </summary>
    Friend Function _imprimirDanfe() As Boolean
        Dim bl As Boolean = False
        Try
            ' This text is matched in the Catch below to switch to the file on disk. Keep both
            ' identical.
            If (DsXML Is Nothing) Then Throw New Exception("Erro no documento XML")
            ' MDFeUtil is built with its parameterless constructor, unlike the service calls,
            ' which pass the certificate and the environment.
            Dim dfeUtil = New MDFeUtil
            ' The layout comes from MDFeRetrato.frx in the common-files folder.
            Dim damFr = dfeUtil.Imprimir(System.Text.Encoding.UTF8.GetString(DsXML), False, False, True, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\MDFeRetrato.frx")

            ' The DAMDFE folder is created on first use.
            If Not (System.IO.Directory.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")) Then
                System.IO.Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")
            End If

            ' The PDF is named after DsChave and overwrites an earlier PDF of the same
            ' manifest.
            damFr.ExportarPdf(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE\" & Me.DsChave & "-MDFe.pdf")
            bl = True

            ' Any status other than 6 is moved to Geradaodanfe after the PDF is written.
            ' Status 6 is left as it is.
            If (Me.NoStatusMDFe <> 6) Then
                ' The empty slots before NoStatus are filled so that only the status and a
                ' single-space reason are sent.
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, Me.NoMDFe, " ", "", "", "", "", "", "", "", BriviLio.Valor.Comum.Enumerador.StatusNFE.Geradaodanfe)
            End If

        Catch ex As Exception
            ' The fallback runs only when the message contains the text thrown above for a
            ' missing DsXML. Changing either text breaks the fallback. The file <DsChave>.xml
            ' under XmlMDFeDeContigencia is printed instead and then saved to the database.
            If Not (ex.Message.IndexOf("Erro no documento XML") = -1) Then
                Dim dfeUtil = New MDFeUtil
                ' The fallback file is read twice, once to print and once to save to the database
                ' below.
                Dim damFr = dfeUtil.Imprimir(System.IO.File.ReadAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & ".xml"), False, False, True, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\MDFeRetrato.frx")

                If Not (System.IO.Directory.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")) Then
                    System.IO.Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")
                End If

                damFr.ExportarPdf(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE\" & Me.DsChave & "-MDFe.pdf")
                bl = True

                ' Salvar o arquivo xml que foi lido em memória
                _salvarXML(Me.CdPessoaUsuaria, Me.NoMDFe, Me.DsChave, System.IO.File.ReadAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & ".xml"), "XmlMDFeDeContigencia")

                If (Me.NoStatusMDFe <> 6) Then
                    _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, Me.NoMDFe, " ", "", "", "", "", "", "", "", BriviLio.Valor.Comum.Enumerador.StatusNFE.Geradaodanfe)
                End If
            Else
                ' Other errors are rethrown unchanged, so this method either returns True or
                ' throws, and never returns False.
                Throw ex
            End If
        End Try

        Return bl
    End Function
    ''' <summary>
    ''' This does the same as _imprimirDanfe, including the fallback and the status change.
    ''' </summary>
    Friend Function _visualizarDaMDFe() As Boolean
        ' This is kept identical to _imprimirDanfe. A change to one must be copied to the other
        ' for both to behave the same.
        Dim bl As Boolean = False
        Try
            If (DsXML Is Nothing) Then Throw New Exception("Erro no documento XML")
            Dim dfeUtil = New MDFeUtil
            Dim damFr = dfeUtil.Imprimir(System.Text.Encoding.UTF8.GetString(DsXML), False, False, True, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\MDFeRetrato.frx")

            If Not (System.IO.Directory.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")) Then
                System.IO.Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")
            End If

            damFr.ExportarPdf(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE\" & Me.DsChave & "-MDFe.pdf")

            bl = True
            If (Me.NoStatusMDFe <> 6) Then
                _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, Me.NoMDFe, " ", "", "", "", "", "", "", "", BriviLio.Valor.Comum.Enumerador.StatusNFE.Geradaodanfe)
            End If

        Catch ex As Exception
            ' This uses the same message-text fallback as _imprimirDanfe. Both texts must stay
            ' identical.
            If Not (ex.Message.IndexOf("Erro no documento XML") = -1) Then
                Dim dfeUtil = New MDFeUtil
                Dim damFr = dfeUtil.Imprimir(System.IO.File.ReadAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & ".xml"), False, False, True, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\MDFeRetrato.frx")

                If Not (System.IO.Directory.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")) Then
                    System.IO.Directory.CreateDirectory(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE")
                End If

                damFr.ExportarPdf(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\DAMDFE\" & Me.DsChave & "-MDFe.pdf")

                bl = True

                ' The key passed here is the DsChave property, the same value as Me.DsChave in the
                ' sibling method.
                _salvarXML(Me.CdPessoaUsuaria, Me.NoMDFe, DsChave, System.IO.File.ReadAllText(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlMDFeDeContigencia\" & Me.DsChave & ".xml"), "XmlMDFeDeContigencia")
                If (Me.NoStatusMDFe <> 6) Then
                    _atualizarAndamentoMDFe(Contexto.CdPessoaUsuaria, Me.NoMDFe, " ", "", "", "", "", "", "", "", BriviLio.Valor.Comum.Enumerador.StatusNFE.Geradaodanfe)
                End If
            Else
                Throw ex
            End If
        End Try

        Return bl
    End Function
    Friend Function _baixarXml(ByVal DsCaminho As String) As Boolean
        Dim bl As Boolean = False
        Try
            ' The file at DsCaminho is overwritten. A DsXML of Nothing throws when it is
            ' decoded.
            System.IO.File.WriteAllText(DsCaminho, System.Text.Encoding.UTF8.GetString(Me.DsXML))
            bl = True
        Catch ex As Exception
            ' This returns True or throws, and never returns False.
            Throw ex
        End Try

        Return bl
    End Function
    Friend Function _verificarStatusDoMDFeNoSefaz(ByVal IcContingencia As Boolean, ByVal DsChave As String) As String
        Return String.Empty
    End Function
#End Region

#Region "Atualizar Registro"
    ''' <summary>
    ''' Every caller passes these slots by position, so the order is DsChave, DsLoteAbertura,
    ''' DsLoteFechamento, DsProtocoloAbertura, DsProtocoloFechamento, DsProtocoloCancelamento,
    ''' DsProtocoloEncerramento, then NoStatus. Adding or reordering a parameter silently shifts
    ''' every call below.
    ''' </summary>
    Friend Sub _atualizarAndamentoMDFe(ByVal CdPessoaUsuaria As Integer, ByVal NoMDFe As Integer, ByVal DsMotivoRejeicao As String, Optional ByVal DsChave As String = "",
                                       Optional ByVal DsLoteAbertura As String = "",
                                       Optional ByVal DsLoteFechamento As String = "",
                                       Optional ByVal DsProtocoloAbertura As String = "",
                                       Optional ByVal DsProtocoloFechamento As String = "",
                                       Optional ByVal DsProtocoloCancelamento As String = "",
                                       Optional ByVal DsProtocoloEncerramento As String = "",
                                       Optional ByVal NoStatus As BriviLio.Valor.Comum.Enumerador.StatusNFE = Nothing)

        Dim dal As IMDFeDAL = FabricaDeDados.FabricarMDFeDAL()

        ' The DAL receives all slots at once. Omitted optional slots arrive as empty strings and
        ' the status as the enum's default. For example, _encerrarMDFe passes " ", the key, five
        ' empty strings and the protocol, then Encerrado.
        dal._atualizarAndamentoMDFe(BDados, CdPessoaUsuaria, NoMDFe, DsMotivoRejeicao, DsChave, DsLoteAbertura, DsLoteFechamento, DsProtocoloAbertura, DsProtocoloFechamento, DsProtocoloCancelamento, DsProtocoloEncerramento, NoStatus)

    End Sub
#End Region

#Region "Funções comuns-Nota Fiscal"
    ''' <summary>
    ''' The file ArquivosPAF-ECF.txt must exist next to the executable and match the version
    ''' check before its MD5 is taken.
    ''' </summary>
    Private Function _obterInformacaoAdicionarl() As String
        ' The file is looked up in the base directory of the running application.
        If Not (System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "ArquivosPAF-ECF.txt")) Then
            Throw New Exception("Não foi encontrado o ArquivosPAF-ECF.txt para gerar o MD5")
        End If

        ' True from the check means the versions differ, and the MD5 is not computed.
        If (_verificaVersaoDoArquvivo(System.AppDomain.CurrentDomain.BaseDirectory & "ArquivosPAF-ECF.txt")) Then
            Throw New Exception("A versão do ArquivosPAF-ECF.txt esta diferente do sistema da Nota Fiscal, entre em contato com suporte técnico")
        End If

        ' The returned text is "MD-5: " followed by the file's hash.
        Dim str As String = "MD-5: " & MD5.ObterMD5DeArquivo(System.AppDomain.CurrentDomain.BaseDirectory & "ArquivosPAF-ECF.txt")
        Return str
    End Function

    ''' <summary>
    ''' Returns True when the version in the file and the assembly version differ.
    ''' </summary>
    Private Function _verificaVersaoDoArquvivo(ByVal DsCaminhoDoArquivo As String) As Boolean
        Dim reader As System.IO.StreamReader
        Dim str As String
        ' The reader is opened on the given path and closed once the N2 line has been handled.
        reader = New System.IO.StreamReader(DsCaminhoDoArquivo)
        str = String.Empty
        Dim bl As Boolean = False
        Do While True
            str = reader.ReadLine()
            ' Lines are read until the first one starting with "N2". Only that line is
            ' checked.
            If (str.Substring(0, 2) = "N2") Then
                Dim VersaoIguais As String = My.Application.Info.Version.ToString()
                ' Characters 68 to 71 of the N2 line are compared with characters 6 to 9 of
                ' the assembly version string. Both strings must be long enough or Substring
                ' throws.
                If (str.Substring(68, 4) <> VersaoIguais.Substring(6, 4)) Then
                    bl = True
                End If
                reader.Close()
                Exit Do
            End If
        Loop

        Return bl
    End Function

#End Region

End Class
