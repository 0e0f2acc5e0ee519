' Holds one item of an entry note as a business object whose properties mirror the row's database
' columns, and reads and writes that row through the DAL from FabricaDeDados, keyed by
' CdPessoaUsuaria, NoEntrada and NoItem. _consultar loads a row and clears the dirty flag that
' every persisted setter raises on a real change. _salvar chooses insert or update from
' NoEdicaoObjeto, or from an existence query when neither mode is set. Inserts and updates
' validate first, checking NoCheckSum against the stored value in Alterar mode, and updates are
' sent only when a freshly reloaded copy differs from this instance. Depending on the operation
' code, saving can also create a KardexBO movement and keep its key in CdKardex, and deleting the
' item removes that movement. The same BancoDeDados handle is passed to clones, the Kardex object
' and the cached ProdutoBO.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Exceptions
Imports BriviLio.Valor.DAL

''' <summary>
''' Instances are created only through the Friend constructor with a database handle. Callers fill
''' the key properties, set NoEdicaoObjeto where needed, then call _consultar, _salvar or _excluir,
''' which all act through that handle.
''' </summary>
Public Class ItemNotaEntradaBO


#Region "Vars"

    ''' <summary>
    ''' Backing fields for the persisted columns. They are normally written through their properties
    ''' so that _icFoiAtualizado tracks changes; Limpar is the exception and assigns them directly.
    ''' </summary>
    Private _cdCfop As Integer
    Private _cdCfopItem As String
    Private _cdKardex As Integer
    Private _cdOperacao As Byte
    Private _cdPessoaUsuaria As Integer
    Private _cdProdutoItem As Integer
    Private _icSincronizado As Boolean
    Private _noCstPisCofins As Integer
    Private _noEntrada As Integer
    Private _noItem As Integer
    Private _noNaturezaReceita As Integer
    Private _noSitTributaria As String
    Private _qtUnidadeItem As Double
    Private _txDescontoItem As Decimal
    Private _txDiferencaAliquotaIcms As Decimal
    Private _txIcms As Decimal
    Private _txIcmsRegistroEntrada As Decimal
    Private _txIPI As Decimal
    Private _vlBaseCalculoDiferencaAliquotaICMS As Decimal
    Private _vlBaseCalculoIcms As Decimal
    Private _vlBaseCalculoICMSRegistroEntrada As Decimal
    Private _vlBaseCalculoIcmsSt As Decimal
    Private _vlBaseCalculoIcmsStAnterior As Decimal
    Private _vlBCCofins As Decimal
    Private _vlBCPis As Decimal
    ''' <summary>
    ''' Amounts mix Double and Decimal. _incluirKardex converts QtUnidadeItem and VlUnitNota with
    ''' CDec, and _objetoEIgual compares the Double fields with exact equality.
    ''' </summary>
    Private _vlCredIcms As Double
    Private _vlDescontoItem As Decimal
    Private _vlDespesas As Double
    Private _vlDespesaTotal As Decimal
    Private _vlFrete As Double
    Private _vlIcmsStAnterior As Decimal
    Private _vlIcmsSTItem As Double
    Private _vlIpiItem As Double
    Private _vlIsentasOuNaoTributadaRegistroEntrada As Decimal
    Private _vlOutrasDiferencaAliquota As Decimal
    Private _vlOutrasRegistroEntrada As Decimal
    Private _vlRateioAcrescimoGeral As Double
    Private _vlRateioDescontoGeral As Double
    Private _vlTotalItem As Decimal
    Private _vlUnitFinal As Double
    Private _vlUnitNota As Double

    Private _dsOperacao As String
    Private _nmProdutoItem As String
    Private _flVendBomba As String
    Private _dsClassificacaoFiscal As String
    Private _cdUnidade As String
    Private _noCstSaida As String

    ''' <summary>
    ''' PIS and COFINS amounts and rates are held as strings. When the column is null, _consultar
    ''' assigns the number 0, which Option Strict Off turns into the string "0", and _objetoEIgual
    ''' compares them as text, so "0" and "0.00" count as different.
    ''' </summary>
    Private _vlBaseCalculoCofins As String
    Private _txAliquotaCofins As String
    Private _vlCofins As String

    Private _vlBaseCalculoPIS As String
    Private _txAliquotaPIS As String
    Private _vlPIS As String

    ''' <summary>
    ''' The three FCP ST values are read, cloned and compared like the other persisted numeric
    ''' columns.
    ''' </summary>
    Private _VlBCFCPSTItem As Decimal
    Private _TxFCPSTItem As Decimal
    Private _VlFCPSTItem As Decimal

    ''' <summary>
    ''' _vlContabil and _vlContrapartida are not read by _consultar, and _clonarObjeto and
    ''' _objetoEIgual skip them, so changing only these fields leaves _registroFoiAlterado False.
    ''' </summary>
    Private _vlContabil As Decimal
    Private _vlContrapartida As Decimal

    ''' <summary>
    ''' _somaQtUnidadeItem and _noItemNovo are also outside loading, cloning and comparison,
    ''' although their setters still raise _icFoiAtualizado.
    ''' </summary>
    Private _somaQtUnidadeItem As Decimal

    Private _noItemNovo As Integer

#End Region

#Region "Properties"

    ''' <summary>
    ''' Every setter in this region follows the same rule: the field and _icFoiAtualizado change
    ''' only when the new value differs. For example, if CdCfop holds 7, assigning 7 changes
    ''' nothing, while assigning 8 stores it and sets the flag.
    ''' </summary>
    Public Property CdCfop() As Integer
        Get
            Return _cdCfop
        End Get
        Set(value As Integer)
            If Not _cdCfop = value Then
                _cdCfop = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' String setters use VB's = operator, under which Nothing equals String.Empty, so replacing
    ''' one with the other does not mark the object as updated.
    ''' </summary>
    Public Property CdCfopItem() As String
        Get
            Return _cdCfopItem
        End Get
        Set(value As String)
            If Not _cdCfopItem = value Then
                _cdCfopItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' 0 means no stock movement is linked. _incluirKardex fills this value, and _excluir and
    ''' _conferirLancamentoKardex delete the movement only when it is positive.
    ''' </summary>
    Public Property CdKardex() As Integer
        Get
            Return _cdKardex
        End Get
        Set(value As Integer)
            If Not _cdKardex = value Then
                _cdKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as Byte, while _vericaSeVaiIncluirKardex and the parameterised save methods take
    ''' Integer. With Option Strict Off, assigning a value outside 0 to 255 throws an
    ''' OverflowException.
    ''' </summary>
    Public Property CdOperacao() As Byte
        Get
            Return _cdOperacao
        End Get
        Set(value As Byte)
            If Not _cdOperacao = value Then
                _cdOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This value is part of every key used in this class and is also copied into the KardexBO and
    ''' ProdutoBO built here.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Supplies the product both for the Kardex movement and for the ProdutoBO lookup.
    ''' _obterProdutoBO throws when it is 0.
    ''' </summary>
    Public Property CdProdutoItem() As Integer
        Get
            Return _cdProdutoItem
        End Get
        Set(value As Integer)
            If Not _cdProdutoItem = value Then
                _cdProdutoItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This persisted column is distinct from IcSincronizando in the control region. Only this one
    ''' is loaded, cloned and compared.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCstPisCofins() As Integer
        Get
            Return _noCstPisCofins
        End Get
        Set(value As Integer)
            If Not _noCstPisCofins = value Then
                _noCstPisCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoEntrada, NoItem and CdPessoaUsuaria together form the key passed to every DAL call on the
    ''' item, and _validar rejects 0 in any of them.
    ''' </summary>
    Public Property NoEntrada() As Integer
        Get
            Return _noEntrada
        End Get
        Set(value As Integer)
            If Not _noEntrada = value Then
                _noEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoItem() As Integer
        Get
            Return _noItem
        End Get
        Set(value As Integer)
            If Not _noItem = value Then
                _noItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoNaturezaReceita() As Integer
        Get
            Return _noNaturezaReceita
        End Get
        Set(value As Integer)
            If Not _noNaturezaReceita = value Then
                _noNaturezaReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoSitTributaria() As String
        Get
            Return _noSitTributaria
        End Get
        Set(value As String)
            If Not _noSitTributaria = value Then
                _noSitTributaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A quantity above zero is one of the conditions for creating a Kardex movement on insert or
    ''' update. A zero or negative quantity never creates one.
    ''' </summary>
    Public Property QtUnidadeItem() As Double
        Get
            Return _qtUnidadeItem
        End Get
        Set(value As Double)
            If Not _qtUnidadeItem = value Then
                _qtUnidadeItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxDescontoItem() As Decimal
        Get
            Return _txDescontoItem
        End Get
        Set(value As Decimal)
            If Not _txDescontoItem = value Then
                _txDescontoItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxDiferencaAliquotaIcms() As Decimal
        Get
            Return _txDiferencaAliquotaIcms
        End Get
        Set(value As Decimal)
            If Not _txDiferencaAliquotaIcms = value Then
                _txDiferencaAliquotaIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxIcms() As Decimal
        Get
            Return _txIcms
        End Get
        Set(value As Decimal)
            If Not _txIcms = value Then
                _txIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxIcmsRegistroEntrada() As Decimal
        Get
            Return _txIcmsRegistroEntrada
        End Get
        Set(value As Decimal)
            If Not _txIcmsRegistroEntrada = value Then
                _txIcmsRegistroEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxIPI() As Decimal
        Get
            Return _txIPI
        End Get
        Set(value As Decimal)
            If Not _txIPI = value Then
                _txIPI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBaseCalculoDiferencaAliquotaICMS() As Decimal
        Get
            Return _vlBaseCalculoDiferencaAliquotaICMS
        End Get
        Set(value As Decimal)
            If Not _vlBaseCalculoDiferencaAliquotaICMS = value Then
                _vlBaseCalculoDiferencaAliquotaICMS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBaseCalculoIcms() As Decimal
        Get
            Return _vlBaseCalculoIcms
        End Get
        Set(value As Decimal)
            If Not _vlBaseCalculoIcms = value Then
                _vlBaseCalculoIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBaseCalculoICMSRegistroEntrada() As Decimal
        Get
            Return _vlBaseCalculoICMSRegistroEntrada
        End Get
        Set(value As Decimal)
            If Not _vlBaseCalculoICMSRegistroEntrada = value Then
                _vlBaseCalculoICMSRegistroEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBaseCalculoIcmsSt() As Decimal
        Get
            Return _vlBaseCalculoIcmsSt
        End Get
        Set(value As Decimal)
            If Not _vlBaseCalculoIcmsSt = value Then
                _vlBaseCalculoIcmsSt = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBaseCalculoIcmsStAnterior() As Decimal
        Get
            Return _vlBaseCalculoIcmsStAnterior
        End Get
        Set(value As Decimal)
            If Not _vlBaseCalculoIcmsStAnterior = value Then
                _vlBaseCalculoIcmsStAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBCCofins() As Decimal
        Get
            Return _vlBCCofins
        End Get
        Set(value As Decimal)
            If Not _vlBCCofins = value Then
                _vlBCCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBCPis() As Decimal
        Get
            Return _vlBCPis
        End Get
        Set(value As Decimal)
            If Not _vlBCPis = value Then
                _vlBCPis = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlCredIcms() As Double
        Get
            Return _vlCredIcms
        End Get
        Set(value As Double)
            If Not _vlCredIcms = value Then
                _vlCredIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDescontoItem() As Decimal
        Get
            Return _vlDescontoItem
        End Get
        Set(value As Decimal)
            If Not _vlDescontoItem = value Then
                _vlDescontoItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDespesas() As Double
        Get
            Return _vlDespesas
        End Get
        Set(value As Double)
            If Not _vlDespesas = value Then
                _vlDespesas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDespesaTotal() As Decimal
        Get
            Return _vlDespesaTotal
        End Get
        Set(value As Decimal)
            If Not _vlDespesaTotal = value Then
                _vlDespesaTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlFrete() As Double
        Get
            Return _vlFrete
        End Get
        Set(value As Double)
            If Not _vlFrete = value Then
                _vlFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIcmsStAnterior() As Decimal
        Get
            Return _vlIcmsStAnterior
        End Get
        Set(value As Decimal)
            If Not _vlIcmsStAnterior = value Then
                _vlIcmsStAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIcmsSTItem() As Double
        Get
            Return _vlIcmsSTItem
        End Get
        Set(value As Double)
            If Not _vlIcmsSTItem = value Then
                _vlIcmsSTItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIpiItem() As Double
        Get
            Return _vlIpiItem
        End Get
        Set(value As Double)
            If Not _vlIpiItem = value Then
                _vlIpiItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIsentasOuNaoTributadaRegistroEntrada() As Decimal
        Get
            Return _vlIsentasOuNaoTributadaRegistroEntrada
        End Get
        Set(value As Decimal)
            If Not _vlIsentasOuNaoTributadaRegistroEntrada = value Then
                _vlIsentasOuNaoTributadaRegistroEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlOutrasDiferencaAliquota() As Decimal
        Get
            Return _vlOutrasDiferencaAliquota
        End Get
        Set(value As Decimal)
            If Not _vlOutrasDiferencaAliquota = value Then
                _vlOutrasDiferencaAliquota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlOutrasRegistroEntrada() As Decimal
        Get
            Return _vlOutrasRegistroEntrada
        End Get
        Set(value As Decimal)
            If Not _vlOutrasRegistroEntrada = value Then
                _vlOutrasRegistroEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlRateioAcrescimoGeral() As Double
        Get
            Return _vlRateioAcrescimoGeral
        End Get
        Set(value As Double)
            If Not _vlRateioAcrescimoGeral = value Then
                _vlRateioAcrescimoGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlRateioDescontoGeral() As Double
        Get
            Return _vlRateioDescontoGeral
        End Get
        Set(value As Double)
            If Not _vlRateioDescontoGeral = value Then
                _vlRateioDescontoGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlTotalItem() As Decimal
        Get
            Return _vlTotalItem
        End Get
        Set(value As Decimal)
            If Not _vlTotalItem = value Then
                _vlTotalItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlUnitFinal() As Double
        Get
            Return _vlUnitFinal
        End Get
        Set(value As Double)
            If Not _vlUnitFinal = value Then
                _vlUnitFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Becomes the unit value of the Kardex movement, converted to Decimal in _incluirKardex.
    ''' </summary>
    Public Property VlUnitNota() As Double
        Get
            Return _vlUnitNota
        End Get
        Set(value As Double)
            If Not _vlUnitNota = value Then
                _vlUnitNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The descriptive strings DsOperacao, NmProdutoItem, FlVendBomba and DsClassificacaoFiscal are
    ''' loaded by _consultar but are neither copied by _clonarObjeto nor compared by _objetoEIgual.
    ''' </summary>
    Public Property DsOperacao() As String
        Get
            Return _dsOperacao
        End Get
        Set(value As String)
            If Not _dsOperacao = value Then
                _dsOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProdutoItem() As String
        Get
            Return _nmProdutoItem
        End Get
        Set(value As String)
            If Not _nmProdutoItem = value Then
                _nmProdutoItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlVendBomba() As String
        Get
            Return _flVendBomba
        End Get
        Set(value As String)
            If Not _flVendBomba = value Then
                _flVendBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsClassificacaoFiscal() As String
        Get
            Return _dsClassificacaoFiscal
        End Get
        Set(value As String)
            If Not _dsClassificacaoFiscal = value Then
                _dsClassificacaoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the descriptive strings above, CdUnidade and NoCstSaida are copied and compared, so
    ''' changing them counts in _registroFoiAlterado.
    ''' </summary>
    Public Property CdUnidade() As String
        Get
            Return _cdUnidade
        End Get
        Set(value As String)
            If Not _cdUnidade = value Then
                _cdUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCstSaida() As String
        Get
            Return _noCstSaida
        End Get
        Set(value As String)
            If Not _noCstSaida = value Then
                _noCstSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Typed as String although it carries a number. See the note on the PIS and COFINS backing
    ''' fields for how null columns and comparisons behave.
    ''' </summary>
    Public Property VlBaseCalculoCofins() As String
        Get
            Return _vlBaseCalculoCofins
        End Get
        Set(value As String)
            If Not _vlBaseCalculoCofins = value Then
                _vlBaseCalculoCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxAliquotaCofins() As String
        Get
            Return _txAliquotaCofins
        End Get
        Set(value As String)
            If Not _txAliquotaCofins = value Then
                _txAliquotaCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlCofins() As String
        Get
            Return _vlCofins
        End Get
        Set(value As String)
            If Not _vlCofins = value Then
                _vlCofins = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBaseCalculoPIS() As String
        Get
            Return _vlBaseCalculoPIS
        End Get
        Set(value As String)
            If Not _vlBaseCalculoPIS = value Then
                _vlBaseCalculoPIS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxAliquotaPIS() As String
        Get
            Return _txAliquotaPIS
        End Get
        Set(value As String)
            If Not _txAliquotaPIS = value Then
                _txAliquotaPIS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlPIS() As String
        Get
            Return _vlPIS
        End Get
        Set(value As String)
            If Not _vlPIS = value Then
                _vlPIS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBCFCPSTItem() As Decimal
        Get
            Return _VlBCFCPSTItem
        End Get
        Set(value As Decimal)
            If Not _VlBCFCPSTItem = value Then
                _VlBCFCPSTItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TxFCPSTItem() As Decimal
        Get
            Return _TxFCPSTItem
        End Get
        Set(value As Decimal)
            If Not _TxFCPSTItem = value Then
                _TxFCPSTItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlFCPSTItem() As Decimal
        Get
            Return _VlFCPSTItem
        End Get
        Set(value As Decimal)
            If Not _VlFCPSTItem = value Then
                _VlFCPSTItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlContabil() As Decimal
        Get
            Return _vlContabil
        End Get
        Set(value As Decimal)
            If Not _vlContabil = value Then
                _vlContabil = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlContrapartida() As Decimal
        Get
            Return _vlContrapartida
        End Get
        Set(value As Decimal)
            If Not _vlContrapartida = value Then
                _vlContrapartida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property SomaQtUnidadeItem() As Decimal
        Get
            Return _somaQtUnidadeItem
        End Get
        Set(value As Decimal)
            If Not _somaQtUnidadeItem = value Then
                _somaQtUnidadeItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoItemNovo() As Integer
        Get
            Return _noItemNovo
        End Get
        Set(value As Integer)
            If Not _noItemNovo = value Then
                _noItemNovo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#End Region

#Region "Controle"

    ''' <summary>
    ''' _noCheckSum is the concurrency token. _consultar loads it from No_CheckSum, using 0 when the
    ''' column is null, and _validar compares it with the stored value before an Alterar.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' _noEdicaoObjeto decides whether _salvar inserts, updates or asks the DAL whether the row
    ''' exists. It also decides whether _validar runs the checksum check.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _icSincronizando makes _validar return at once and stops the parameterless
    ''' _incluir from creating a Kardex movement. It is also handed to the KardexBO that
    ''' _incluirKardex builds.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' The control setters assign their fields directly and never raise _icFoiAtualizado.
    ''' </summary>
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

    ''' <summary>
    ''' Returns the handle set in the constructor or by DefinirBDados. Every DAL call, clone and
    ''' related BO in this class uses it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The handle is stored as given. All other fields start at their type defaults, so strings
    ''' start as Nothing and numbers as 0.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Util"

    ''' <summary>
    ''' Resets the fields so the same instance can be reused, writing backing fields directly so
    ''' that _icFoiAtualizado and the cached _ProdutoBO are left as they were. Numbers become 0 or
    ''' False through Nothing, and most strings become String.Empty. _cdUnidade, _noCstSaida,
    ''' _vlContabil, the PIS and COFINS strings, NoEdicaoObjeto and IcSincronizando are not assigned
    ''' here and keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdCfop = Nothing
        _cdCfopItem = String.Empty
        _cdKardex = Nothing
        _cdOperacao = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProdutoItem = Nothing
        _icSincronizado = Nothing
        _noCstPisCofins = Nothing
        _noEntrada = Nothing
        _noItem = Nothing
        _noNaturezaReceita = Nothing
        _noSitTributaria = String.Empty
        _qtUnidadeItem = Nothing
        _txDescontoItem = Nothing
        _txDiferencaAliquotaIcms = Nothing
        _txIcms = Nothing
        _txIcmsRegistroEntrada = Nothing
        _txIPI = Nothing
        _vlBaseCalculoDiferencaAliquotaICMS = Nothing
        _vlBaseCalculoIcms = Nothing
        _vlBaseCalculoICMSRegistroEntrada = Nothing
        _vlBaseCalculoIcmsSt = Nothing
        _vlBaseCalculoIcmsStAnterior = Nothing
        _vlBCCofins = Nothing
        _vlBCPis = Nothing
        _vlCredIcms = Nothing
        _vlDescontoItem = Nothing
        _vlDespesas = Nothing
        _vlDespesaTotal = Nothing
        _vlFrete = Nothing
        _vlIcmsStAnterior = Nothing
        _vlIcmsSTItem = Nothing
        _vlIpiItem = Nothing
        _vlIsentasOuNaoTributadaRegistroEntrada = Nothing
        _vlOutrasDiferencaAliquota = Nothing
        _vlOutrasRegistroEntrada = Nothing
        _vlRateioAcrescimoGeral = Nothing
        _vlRateioDescontoGeral = Nothing
        _vlTotalItem = Nothing
        _vlUnitFinal = Nothing
        _vlUnitNota = Nothing
        _dsOperacao = String.Empty
        _nmProdutoItem = String.Empty
        _flVendBomba = String.Empty
        _VlBCFCPSTItem = Nothing
        _TxFCPSTItem = Nothing
        _VlFCPSTItem = Nothing
        _dsClassificacaoFiscal = String.Empty
        _vlContrapartida = Nothing
        _somaQtUnidadeItem = Nothing
        _noItemNovo = Nothing
        ' Because the checksum returns to 0, a later Alterar must normally reload through
        ' _consultar before _validar's checksum comparison can pass.
        _noCheckSum = Nothing

    End Sub

#End Region

#Region "DAL"

    ''' <summary>
    ''' The handle is declared here but used across the whole class, and nothing in this class
    ''' checks it for Nothing.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag, raised by any persisted-property setter on a real change and cleared only at the
    ''' end of _consultar. FoiAtualizado exposes it; the save paths here rely on
    ''' _registroFoiAlterado instead.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' Replaces the handle after construction. A _ProdutoBO that is already cached keeps the handle
    ''' it was created with until it is discarded.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Consultas"

    ''' <summary>
    ''' Loads the stored row for this item's key into the instance. Because Nothing compares as 0
    ''' for Integer, the guard throws when CdPessoaUsuaria or NoEntrada is 0, or when NoItem is 0.
    ''' </summary>
    Friend Sub _consultar()
        If Not (CdPessoaUsuaria <> Nothing AndAlso NoEntrada <> Nothing) OrElse NoItem = Nothing Then
            Throw New Exception("Erro na consulta da ItemNotaEntrada, não foi informado o código para pesquisa")
        End If
        Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
        Dim dtReader As DbDataReader = Nothing
        Try
            ' The DAL receives the key with Nothing as its second argument. Only the first row
            ' returned is read.
            dtReader = dal._consultar(BDados, CdPessoaUsuaria, Nothing, NoEntrada, NoItem)
            ' If no row is found, every property keeps its current value and only the dirty flag
            ' is cleared afterwards. Each column that is found is copied through its property,
            ' which raises the flag on any difference.
            If dtReader.Read() Then

                ' Null columns map to 0 for numbers, False for Boolean and String.Empty for most
                ' strings. With Option Strict Off, the Object from the reader is converted
                ' implicitly to each property's type, and a value that cannot convert throws
                ' InvalidCastException, which propagates after the reader is closed.
                If dtReader("Cd_Cfop") IsNot DBNull.Value Then
                    CdCfop = dtReader("Cd_Cfop")
                Else
                    CdCfop = Nothing
                End If
                If dtReader("Cd_CfopItem") IsNot DBNull.Value Then
                    CdCfopItem = dtReader("Cd_CfopItem")
                Else
                    CdCfopItem = String.Empty
                End If
                If dtReader("Cd_Kardex") IsNot DBNull.Value Then
                    CdKardex = dtReader("Cd_Kardex")
                Else
                    CdKardex = Nothing
                End If
                If dtReader("Cd_Operacao") IsNot DBNull.Value Then
                    CdOperacao = dtReader("Cd_Operacao")
                Else
                    CdOperacao = Nothing
                End If
                If dtReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dtReader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If dtReader("Cd_ProdutoItem") IsNot DBNull.Value Then
                    CdProdutoItem = dtReader("Cd_ProdutoItem")
                Else
                    CdProdutoItem = Nothing
                End If
                If dtReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dtReader("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If dtReader("No_CstPisCofins") IsNot DBNull.Value Then
                    NoCstPisCofins = dtReader("No_CstPisCofins")
                Else
                    NoCstPisCofins = Nothing
                End If
                If dtReader("No_Entrada") IsNot DBNull.Value Then
                    NoEntrada = dtReader("No_Entrada")
                Else
                    NoEntrada = Nothing
                End If
                If dtReader("No_Item") IsNot DBNull.Value Then
                    NoItem = dtReader("No_Item")
                Else
                    NoItem = Nothing
                End If
                If dtReader("No_NaturezaReceita") IsNot DBNull.Value Then
                    NoNaturezaReceita = dtReader("No_NaturezaReceita")
                Else
                    NoNaturezaReceita = Nothing
                End If
                If dtReader("No_SitTributaria") IsNot DBNull.Value Then
                    NoSitTributaria = dtReader("No_SitTributaria")
                Else
                    NoSitTributaria = String.Empty
                End If
                If dtReader("Qt_UnidadeItem") IsNot DBNull.Value Then
                    QtUnidadeItem = dtReader("Qt_UnidadeItem")
                Else
                    QtUnidadeItem = Nothing
                End If
                If dtReader("Tx_DescontoItem") IsNot DBNull.Value Then
                    TxDescontoItem = dtReader("Tx_DescontoItem")
                Else
                    TxDescontoItem = Nothing
                End If
                If dtReader("Tx_Icms") IsNot DBNull.Value Then
                    TxIcms = dtReader("Tx_Icms")
                Else
                    TxIcms = Nothing
                End If
                If dtReader("Tx_IcmsRegistroEntrada") IsNot DBNull.Value Then
                    TxIcmsRegistroEntrada = dtReader("Tx_IcmsRegistroEntrada")
                Else
                    TxIcmsRegistroEntrada = Nothing
                End If
                If dtReader("Tx_IPI") IsNot DBNull.Value Then
                    TxIPI = dtReader("Tx_IPI")
                Else
                    TxIPI = Nothing
                End If
                If dtReader("Vl_BaseCalculoIcms") IsNot DBNull.Value Then
                    VlBaseCalculoIcms = dtReader("Vl_BaseCalculoIcms")
                Else
                    VlBaseCalculoIcms = Nothing
                End If
                If dtReader("Vl_BaseCalculoICMSRegistroEntrada") IsNot DBNull.Value Then
                    VlBaseCalculoICMSRegistroEntrada = dtReader("Vl_BaseCalculoICMSRegistroEntrada")
                Else
                    VlBaseCalculoICMSRegistroEntrada = Nothing
                End If
                If dtReader("Vl_BaseCalculoIcmsSt") IsNot DBNull.Value Then
                    VlBaseCalculoIcmsSt = dtReader("Vl_BaseCalculoIcmsSt")
                Else
                    VlBaseCalculoIcmsSt = Nothing
                End If
                If dtReader("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
                    VlBaseCalculoIcmsStAnterior = dtReader("Vl_BaseCalculoIcmsStAnterior")
                Else
                    VlBaseCalculoIcmsStAnterior = Nothing
                End If
                If dtReader("Vl_BCCofins") IsNot DBNull.Value Then
                    VlBCCofins = dtReader("Vl_BCCofins")
                Else
                    VlBCCofins = Nothing
                End If
                If dtReader("Vl_BCPis") IsNot DBNull.Value Then
                    VlBCPis = dtReader("Vl_BCPis")
                Else
                    VlBCPis = Nothing
                End If
                If dtReader("Vl_CredIcms") IsNot DBNull.Value Then
                    VlCredIcms = dtReader("Vl_CredIcms")
                Else
                    VlCredIcms = Nothing
                End If
                If dtReader("Vl_DescontoItem") IsNot DBNull.Value Then
                    VlDescontoItem = dtReader("Vl_DescontoItem")
                Else
                    VlDescontoItem = Nothing
                End If
                If dtReader("Vl_Despesas") IsNot DBNull.Value Then
                    VlDespesas = dtReader("Vl_Despesas")
                Else
                    VlDespesas = Nothing
                End If
                If dtReader("Vl_DespesaTotal") IsNot DBNull.Value Then
                    VlDespesaTotal = dtReader("Vl_DespesaTotal")
                Else
                    VlDespesaTotal = Nothing
                End If
                If dtReader("Vl_Frete") IsNot DBNull.Value Then
                    VlFrete = dtReader("Vl_Frete")
                Else
                    VlFrete = Nothing
                End If
                If dtReader("Vl_IcmsStAnterior") IsNot DBNull.Value Then
                    VlIcmsStAnterior = dtReader("Vl_IcmsStAnterior")
                Else
                    VlIcmsStAnterior = Nothing
                End If
                If dtReader("Vl_IcmsSTItem") IsNot DBNull.Value Then
                    VlIcmsSTItem = dtReader("Vl_IcmsSTItem")
                Else
                    VlIcmsSTItem = Nothing
                End If
                If dtReader("Vl_IpiItem") IsNot DBNull.Value Then
                    VlIpiItem = dtReader("Vl_IpiItem")
                Else
                    VlIpiItem = Nothing
                End If
                If dtReader("Vl_IsentasOuNaoTributadaRegistroEntrada") IsNot DBNull.Value Then
                    VlIsentasOuNaoTributadaRegistroEntrada = dtReader("Vl_IsentasOuNaoTributadaRegistroEntrada")
                Else
                    VlIsentasOuNaoTributadaRegistroEntrada = Nothing
                End If
                If dtReader("Vl_OutrasRegistroEntrada") IsNot DBNull.Value Then
                    VlOutrasRegistroEntrada = dtReader("Vl_OutrasRegistroEntrada")
                Else
                    VlOutrasRegistroEntrada = Nothing
                End If
                If dtReader("Vl_RateioAcrescimoGeral") IsNot DBNull.Value Then
                    ' Assigning 0 instead of Nothing gives the same result for a Double.
                    VlRateioAcrescimoGeral = dtReader("Vl_RateioAcrescimoGeral")
                Else
                    VlRateioAcrescimoGeral = 0
                End If
                If dtReader("Vl_RateioDescontoGeral") IsNot DBNull.Value Then
                    VlRateioDescontoGeral = dtReader("Vl_RateioDescontoGeral")
                Else
                    VlRateioDescontoGeral = Nothing
                End If
                If dtReader("Vl_TotalItem") IsNot DBNull.Value Then
                    VlTotalItem = dtReader("Vl_TotalItem")
                Else
                    VlTotalItem = Nothing
                End If
                If dtReader("Vl_UnitFinal") IsNot DBNull.Value Then
                    VlUnitFinal = dtReader("Vl_UnitFinal")
                Else
                    VlUnitFinal = Nothing
                End If
                If dtReader("Vl_UnitNota") IsNot DBNull.Value Then
                    VlUnitNota = dtReader("Vl_UnitNota")
                Else
                    VlUnitNota = Nothing
                End If
                If dtReader("Ds_Operacao") IsNot DBNull.Value Then
                    DsOperacao = dtReader("Ds_Operacao")
                Else
                    DsOperacao = String.Empty
                End If

                If dtReader("Nm_ProdutoItem") IsNot DBNull.Value Then
                    NmProdutoItem = dtReader("Nm_ProdutoItem")
                Else
                    NmProdutoItem = String.Empty
                End If

                If dtReader("Fl_VendBomba") IsNot DBNull.Value Then
                    FlVendBomba = dtReader("Fl_VendBomba")
                Else
                    FlVendBomba = String.Empty
                End If

                If dtReader("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then
                    DsClassificacaoFiscal = dtReader("Ds_ClassificacaoFiscal")
                Else
                    DsClassificacaoFiscal = String.Empty
                End If

                If dtReader("Cd_Unidade") IsNot DBNull.Value Then
                    CdUnidade = dtReader("Cd_Unidade")
                Else
                    CdUnidade = String.Empty
                End If

                If dtReader("No_CstSaida") IsNot DBNull.Value Then
                    NoCstSaida = dtReader("No_CstSaida")
                Else
                    NoCstSaida = String.Empty
                End If

                ' These six string properties receive the number 0 when the column is null, so
                ' they hold "0" instead of the String.Empty used by the other strings.
                If dtReader("Vl_BaseCalculoCofins") IsNot DBNull.Value Then
                    VlBaseCalculoCofins = dtReader("Vl_BaseCalculoCofins")
                Else
                    VlBaseCalculoCofins = 0
                End If

                If dtReader("Tx_AliquotaCofins") IsNot DBNull.Value Then
                    TxAliquotaCofins = dtReader("Tx_AliquotaCofins")
                Else
                    TxAliquotaCofins = 0
                End If

                If dtReader("Vl_Cofins") IsNot DBNull.Value Then
                    VlCofins = dtReader("Vl_Cofins")
                Else
                    VlCofins = 0
                End If

                If dtReader("Vl_BaseCalculoPIS") IsNot DBNull.Value Then
                    VlBaseCalculoPIS = dtReader("Vl_BaseCalculoPIS")
                Else
                    VlBaseCalculoPIS = 0
                End If

                If dtReader("Tx_AliquotaPIS") IsNot DBNull.Value Then
                    TxAliquotaPIS = dtReader("Tx_AliquotaPIS")
                Else
                    TxAliquotaPIS = 0
                End If

                If dtReader("Vl_PIS") IsNot DBNull.Value Then
                    VlPIS = dtReader("Vl_PIS")
                Else
                    VlPIS = 0
                End If

                If dtReader("Vl_BCFCPSTItem") IsNot DBNull.Value Then
                    VlBCFCPSTItem = dtReader("Vl_BCFCPSTItem")
                Else
                    VlBCFCPSTItem = Nothing
                End If

                If dtReader("Tx_FCPSTItem") IsNot DBNull.Value Then
                    TxFCPSTItem = dtReader("Tx_FCPSTItem")
                Else
                    TxFCPSTItem = Nothing
                End If

                If dtReader("Vl_FCPSTItem") IsNot DBNull.Value Then
                    VlFCPSTItem = dtReader("Vl_FCPSTItem")
                Else
                    VlFCPSTItem = Nothing
                End If

                If dtReader("Tx_DiferencaAliquotaIcms") IsNot DBNull.Value Then
                    TxDiferencaAliquotaIcms = dtReader("Tx_DiferencaAliquotaIcms")
                Else
                    TxDiferencaAliquotaIcms = Nothing
                End If

                If dtReader("Vl_OutrasDiferencaAliquota") IsNot DBNull.Value Then
                    VlOutrasDiferencaAliquota = dtReader("Vl_OutrasDiferencaAliquota")
                Else
                    VlOutrasDiferencaAliquota = Nothing
                End If

                If dtReader("Vl_BaseCalculoDiferencaAliquotaICMS") IsNot DBNull.Value Then
                    VlBaseCalculoDiferencaAliquotaICMS = dtReader("Vl_BaseCalculoDiferencaAliquotaICMS")
                Else
                    VlBaseCalculoDiferencaAliquotaICMS = Nothing
                End If

                ' NoCheckSum is set through a control property, so it does not affect the dirty
                ' flag. _validar later compares it with _obterNoCheckSum.
                If dtReader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dtReader("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' This runs whether or not a row was found, so FoiAtualizado alone cannot tell a
            ' caller that the row was missing.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including a failed Read or conversion.
            If dtReader IsNot Nothing Then dtReader.Close()
        End Try
    End Sub

#End Region

#Region "Ações"

    ''' <summary>
    ''' Chooses the write path. Incluir and Alterar call the parameterless methods, which decide the
    ''' Kardex step from the CdOperacao property. Any other mode asks the DAL whether the key
    ''' exists: if the key is present the item is updated with _alterar(), and if it is absent it is
    ''' inserted with _incluir().
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' When the mode is not Alterar, the update that may follow here runs without the
                ' checksum comparison in _validar.
                Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
                If dal._existe(BDados, CdPessoaUsuaria, NoEntrada, NoItem) Then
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
    ''' Validates, may create a Kardex movement, then inserts the row. The movement is made only
    ''' outside synchronisation, when CdKardex is 0 and the quantity is positive, and only for codes
    ''' _vericaSeVaiIncluirKardex accepts. The nested Ifs mean an unknown code throws only when the
    ''' first two conditions hold. The movement comes first so its key is part of the inserted row.
    ''' There is no Return statement, so callers receive 0.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()

            ' _validar throws ErroValidacaoException before any write when a key is 0 or the
            ' checksum is stale.
            _validar()

            If Not IcSincronizando Then
                If Me.CdKardex = 0 AndAlso Me.QtUnidadeItem > 0 Then
                    If _vericaSeVaiIncluirKardex(Me.CdOperacao) Then
                        _incluirKardex()
                    End If
                End If
            End If

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates, then rereads the stored row through _registroFoiAlterado and writes only when
    ''' some compared field differs. Unlike the parameterless _incluir, this Kardex step does not
    ''' look at IcSincronizando. For example, a quantity changed from 2 to 3, with CdKardex 0 and an
    ''' accepted code, creates a movement and sends the update; an unchanged item does neither.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
            ' This comparison makes its own database read before the update is sent.
            If _registroFoiAlterado() Then
                If Me.CdKardex = 0 AndAlso Me.QtUnidadeItem > 0 Then
                    If _vericaSeVaiIncluirKardex(Me.CdOperacao) Then
                        _incluirKardex()
                    End If
                End If
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes the item row first and the linked Kardex movement second, and only when CdKardex is
    ''' positive. No validation or checksum check runs before the delete.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
            dal._excluir(BDados, CdPessoaUsuaria, NoEntrada, NoItem)
            If Me.CdKardex > 0 Then
                _excluiKardex()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same branching as the parameterless _salvar, except that the existence branch passes the
    ''' CdOperacao property, converted to Integer, to the parameterised _incluir and _alterar. The
    ''' explicit Alterar branch still calls the parameterless _alterar.
    ''' </summary>
    Friend Sub _salvar(NoNota As Integer)
        Dim icConexaoAberta As Boolean = False
        Try
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir(CdOperacao)
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
                If dal._existe(BDados, CdPessoaUsuaria, NoEntrada, NoItem) Then
                    _alterar(CdOperacao)
                Else
                    _incluir(CdOperacao)
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If icConexaoAberta Then BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the parameterless _incluir, but it uses the given operation code and does
    ''' not check IcSincronizando. A synchronising item with CdKardex 0 and a positive quantity
    ''' therefore still gets a movement. It returns 0 explicitly.
    ''' </summary>
    Friend Function _incluir(CdOperacao As Integer) As Integer
        Try
            Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()

            _validar()

            ' AndAlso short-circuits, so the operation code is checked, and can throw, only when
            ' CdKardex is 0 and the quantity is positive.
            If Me.CdKardex = 0 AndAlso Me.QtUnidadeItem > 0 AndAlso _vericaSeVaiIncluirKardex(CdOperacao) Then
                _incluirKardex()
            End If

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Validates and rereads the stored row, then applies the same Kardex rule as
    ''' _incluir(CdOperacao) before updating.
    ''' </summary>
    Friend Sub _alterar(CdOperacao As Integer)
        Try
            _validar()

            Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
            ' Returning here also skips the Kardex step, so an unchanged item never gains a
            ' movement on update.
            If Not _registroFoiAlterado() Then Return

            If Me.CdKardex = 0 AndAlso Me.QtUnidadeItem > 0 AndAlso _vericaSeVaiIncluirKardex(CdOperacao) Then
                _incluirKardex()
            End If

            dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Collects every failing rule into listaErros and throws one ErroValidacaoException carrying
    ''' the whole list, so a caller sees all problems at once. For example, NoEntrada 0 with NoItem
    ''' 0 gives two entries, and the message shows NoEntrada as "0".
    ''' </summary>
    Private Sub _validar()
        Dim dal As IItemNotaEntradaDAL = FabricaDeDados.FabricarItemNotaEntradaDAL()
        Dim listaErros As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' During synchronisation no rule is checked at all, including the checksum and the
        ' required keys.
        If IcSincronizando Then Return

        If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            Dim noCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoEntrada, NoItem)
            ' A different stored value means the row changed after this instance was loaded, so
            ' the caller must reload first. For example, loaded with 4 and stored now as 5 adds an
            ' error under NoEntrada.
            If Not noCheckSumAtual = NoCheckSum Then
                listaErros.Add(New ExceptionValidacaoVO("NoEntrada", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        ' Nothing compares as 0 for Integer, so these three checks reject zero keys.
        If CdPessoaUsuaria = Nothing Then
            listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If
        If NoEntrada = Nothing Then
            listaErros.Add(New ExceptionValidacaoVO("NoEntrada", "Obrigatório"))
            icErro = True
        End If
        If NoItem = Nothing Then
            listaErros.Add(New ExceptionValidacaoVO("NoItem", "Obrigatório"))
            icErro = True
        End If

        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da NoEntrada {0}", NoEntrada.ToString()), Nothing, listaErros)
        End If
    End Sub

    ''' <summary>
    ''' Copies the compared fields into a new object, reloads that copy from the database and
    ''' compares the two. If no row exists, the copy keeps the copied values and compares equal, so
    ''' the method returns False and no update is sent for a missing row.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim itemNotaEntradaBOCompara As ItemNotaEntradaBO = _clonarObjeto()
        itemNotaEntradaBOCompara._consultar()
        Return Not _objetoEIgual(itemNotaEntradaBOCompara)
    End Function

    ''' <summary>
    ''' Builds a new instance on the same handle and copies the persisted properties through their
    ''' setters, so the copy is already dirty. NoCheckSum, NoEdicaoObjeto, IcSincronizando, the
    ''' descriptive strings, VlContabil, VlContrapartida, SomaQtUnidadeItem and NoItemNovo are not
    ''' copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemNotaEntradaBO
        Dim ItemNotaEntradaBO As New ItemNotaEntradaBO(BDados)
        With ItemNotaEntradaBO
            .CdCfop = CdCfop
            .CdCfopItem = CdCfopItem
            .CdKardex = CdKardex
            .CdOperacao = CdOperacao
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProdutoItem = CdProdutoItem
            .IcSincronizado = IcSincronizado
            .NoCstPisCofins = NoCstPisCofins
            .NoEntrada = NoEntrada
            .NoItem = NoItem
            .NoNaturezaReceita = NoNaturezaReceita
            .NoSitTributaria = NoSitTributaria
            .QtUnidadeItem = QtUnidadeItem
            .TxDescontoItem = TxDescontoItem
            .TxDiferencaAliquotaIcms = TxDiferencaAliquotaIcms
            .TxIcms = TxIcms
            .TxIcmsRegistroEntrada = TxIcmsRegistroEntrada
            .TxIPI = TxIPI
            .VlBaseCalculoDiferencaAliquotaICMS = VlBaseCalculoDiferencaAliquotaICMS
            .VlBaseCalculoIcms = VlBaseCalculoIcms
            .VlBaseCalculoICMSRegistroEntrada = VlBaseCalculoICMSRegistroEntrada
            .VlBaseCalculoIcmsSt = VlBaseCalculoIcmsSt
            .VlBaseCalculoIcmsStAnterior = VlBaseCalculoIcmsStAnterior
            .VlBCCofins = VlBCCofins
            .VlBCPis = VlBCPis
            .VlCredIcms = VlCredIcms
            .VlDescontoItem = VlDescontoItem
            .VlDespesas = VlDespesas
            .VlDespesaTotal = VlDespesaTotal
            .VlFrete = VlFrete
            .VlIcmsStAnterior = VlIcmsStAnterior
            .VlIcmsSTItem = VlIcmsSTItem
            .VlIpiItem = VlIpiItem
            .VlIsentasOuNaoTributadaRegistroEntrada = VlIsentasOuNaoTributadaRegistroEntrada
            .VlOutrasDiferencaAliquota = VlOutrasDiferencaAliquota
            .VlOutrasRegistroEntrada = VlOutrasRegistroEntrada
            .VlRateioAcrescimoGeral = VlRateioAcrescimoGeral
            .VlRateioDescontoGeral = VlRateioDescontoGeral
            .VlTotalItem = VlTotalItem
            .VlUnitFinal = VlUnitFinal
            .VlUnitNota = VlUnitNota
            .CdUnidade = CdUnidade
            .NoCstSaida = NoCstSaida
            .VlBaseCalculoCofins = VlBaseCalculoCofins
            .TxAliquotaCofins = TxAliquotaCofins
            .VlCofins = VlCofins
            .VlBaseCalculoPIS = VlBaseCalculoPIS
            .TxAliquotaPIS = TxAliquotaPIS
            .VlPIS = VlPIS
            .VlBCFCPSTItem = VlBCFCPSTItem
            .TxFCPSTItem = TxFCPSTItem
            .VlFCPSTItem = VlFCPSTItem
        End With
        Return ItemNotaEntradaBO
    End Function

    ''' <summary>
    ''' Compares field by field over exactly the set that _clonarObjeto copies, returning False at
    ''' the first difference. Double fields use exact equality, and strings use VB text comparison,
    ''' under which Nothing equals String.Empty.
    ''' </summary>
    Friend Function _objetoEIgual(ItemNotaEntradaBO As ItemNotaEntradaBO) As Boolean
        With ItemNotaEntradaBO
            If Not (.CdCfop = CdCfop) Then Return False
            If Not (.CdCfopItem = CdCfopItem) Then Return False
            If Not (.CdKardex = CdKardex) Then Return False
            If Not (.CdOperacao = CdOperacao) Then Return False
            If Not (.CdPessoaUsuaria = CdPessoaUsuaria) Then Return False
            If Not (.CdProdutoItem = CdProdutoItem) Then Return False
            If Not (.IcSincronizado = IcSincronizado) Then Return False
            If Not (.NoCstPisCofins = NoCstPisCofins) Then Return False
            If Not (.NoEntrada = NoEntrada) Then Return False
            If Not (.NoItem = NoItem) Then Return False
            If Not (.NoNaturezaReceita = NoNaturezaReceita) Then Return False
            If Not (.NoSitTributaria = NoSitTributaria) Then Return False
            If Not (.QtUnidadeItem = QtUnidadeItem) Then Return False
            If Not (.TxDescontoItem = TxDescontoItem) Then Return False
            If Not (.TxDiferencaAliquotaIcms = TxDiferencaAliquotaIcms) Then Return False
            If Not (.TxIcms = TxIcms) Then Return False
            If Not (.TxIcmsRegistroEntrada = TxIcmsRegistroEntrada) Then Return False
            If Not (.TxIPI = TxIPI) Then Return False
            If Not (.VlBaseCalculoDiferencaAliquotaICMS = VlBaseCalculoDiferencaAliquotaICMS) Then Return False
            If Not (.VlBaseCalculoIcms = VlBaseCalculoIcms) Then Return False
            If Not (.VlBaseCalculoICMSRegistroEntrada = VlBaseCalculoICMSRegistroEntrada) Then Return False
            If Not (.VlBaseCalculoIcmsSt = VlBaseCalculoIcmsSt) Then Return False
            If Not (.VlBaseCalculoIcmsStAnterior = VlBaseCalculoIcmsStAnterior) Then Return False
            If Not (.VlBCCofins = VlBCCofins) Then Return False
            If Not (.VlBCPis = VlBCPis) Then Return False
            If Not (.VlCredIcms = VlCredIcms) Then Return False
            If Not (.VlDescontoItem = VlDescontoItem) Then Return False
            If Not (.VlDespesas = VlDespesas) Then Return False
            If Not (.VlDespesaTotal = VlDespesaTotal) Then Return False
            If Not (.VlFrete = VlFrete) Then Return False
            If Not (.VlIcmsStAnterior = VlIcmsStAnterior) Then Return False
            If Not (.VlIcmsSTItem = VlIcmsSTItem) Then Return False
            If Not (.VlIpiItem = VlIpiItem) Then Return False
            If Not (.VlIsentasOuNaoTributadaRegistroEntrada = VlIsentasOuNaoTributadaRegistroEntrada) Then Return False
            If Not (.VlOutrasDiferencaAliquota = VlOutrasDiferencaAliquota) Then Return False
            If Not (.VlOutrasRegistroEntrada = VlOutrasRegistroEntrada) Then Return False
            If Not (.VlRateioAcrescimoGeral = VlRateioAcrescimoGeral) Then Return False
            If Not (.VlRateioDescontoGeral = VlRateioDescontoGeral) Then Return False
            If Not (.VlTotalItem = VlTotalItem) Then Return False
            If Not (.VlUnitFinal = VlUnitFinal) Then Return False
            If Not (.VlUnitNota = VlUnitNota) Then Return False
            If Not (.CdUnidade = CdUnidade) Then Return False
            If Not (.NoCstSaida = NoCstSaida) Then Return False
            If Not (.VlBaseCalculoCofins = VlBaseCalculoCofins) Then Return False
            If Not (.TxAliquotaCofins = TxAliquotaCofins) Then Return False
            If Not (.VlCofins = VlCofins) Then Return False
            If Not (.VlBaseCalculoPIS = VlBaseCalculoPIS) Then Return False
            If Not (.TxAliquotaPIS = TxAliquotaPIS) Then Return False
            If Not (.VlPIS = VlPIS) Then Return False
            If Not (.VlBCFCPSTItem = VlBCFCPSTItem) Then Return False
            If Not (.TxFCPSTItem = TxFCPSTItem) Then Return False
            If Not (.VlFCPSTItem = VlFCPSTItem) Then Return False
        End With
        Return True
    End Function

#Region "Consultas Auxiliares"

    ''' <summary>
    ''' Passes straight through to the DAL's identifier query using this object's handle.
    ''' </summary>
    Private Function _consultarIdentificadorItemNotaEntrada(ByRef dal As IItemNotaEntradaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region

#End Region

#Region "Kardex"

    ''' <summary>
    ''' Creates a stock movement for this item with fixed almoxarifado, movement-type and
    ''' Kardex-type codes, the item's product, quantity and note unit price, and CdKardex 0 so that
    ''' KardexBO supplies the key. A non-zero key after KardexBO._incluir is stored in CdKardex,
    ''' which raises the dirty flag; a zero key throws. For example, QtUnidadeItem 2.5 and
    ''' VlUnitNota 10.4 become Decimal 2.5 and 10.4.
    ''' </summary>
    Friend Function _incluirKardex() As Integer
        Dim objKardex As New KardexBO(BDados)
        With objKardex
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdKardex = 0
            ' Now.Date drops the time part, so the movement is dated on the current day of this
            ' machine rather than on any date held by the item.
            .DtMovimento = Now.Date
            .CdAlmoxarifado = 1
            .CdTipoMovimentoKardex = 10
            .CdTipoKardex = 1
            .CdSisTubulacao = 0
            .CdProduto = CdProdutoItem
            .QtUnidade = CDec(QtUnidadeItem)
            .VlUnitario = CDec(VlUnitNota)
            ' The synchronisation state is handed on unchanged to the KardexBO.
            .IcSincronizando = IcSincronizando
            ._incluir()
        End With
        If objKardex.CdKardex <> 0 Then
            CdKardex = objKardex.CdKardex
        Else
            Throw New Exception("Erro ao incluir o Kardex o valor Cd_Kardex é : " & objKardex.CdKardex.ToString())
        End If
        Return objKardex.CdKardex
    End Function

    ''' <summary>
    ''' Loads the movement by CdPessoaUsuaria and CdKardex, then deletes it. This item's CdKardex is
    ''' left unchanged afterwards.
    ''' </summary>
    Friend Sub _excluiKardex()
        Dim objKardex As New KardexBO(BDados)
        With objKardex
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdKardex = CdKardex
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Brings the Kardex link into line with the operation code: an existing movement for a code
    ''' that should not have one is deleted, and a missing movement for a code that should is
    ''' created. Every branch returns True. Because And does not short-circuit,
    ''' _vericaSeVaiIncluirKardex runs in both tests, so an unset or unknown code throws whatever
    ''' CdKardex is. For example, CdKardex 7 with code 21 deletes, CdKardex 0 with code 10 creates,
    ''' and CdKardex 7 with code 10 does nothing. Quantity is not checked here.
    ''' </summary>
    Friend Function _conferirLancamentoKardex() As Boolean
        If CdKardex > 0 And Not _vericaSeVaiIncluirKardex(CdOperacao) Then
            _excluiKardex()
            Return True
        ElseIf CdKardex = 0 And _vericaSeVaiIncluirKardex(CdOperacao) Then
            _incluirKardex()
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Maps an operation code to whether a Kardex movement is created: five codes give True and
    ''' nine give False. Any other value throws, including 0 from an unset property, so a new
    ''' operation code has to be listed in one of the two cases.
    ''' </summary>
    Private Function _vericaSeVaiIncluirKardex(CdOperacao As Integer) As Boolean
        Dim icIncluiKardex As Boolean = False
        Select Case CdOperacao
            Case 10, 12, 20, 32, 98
                icIncluiKardex = True
            Case 21, 40, 41, 50, 90, 93, 94, 96, 97
                icIncluiKardex = False
            Case Else
                Throw New Exception("É obrigatório definir a operação primeiro (compra, bonificação, etc.)")
        End Select
        Return icIncluiKardex
    End Function

#End Region

#Region "BOs Relacionadas"

#Region "ProdutoVO"

    ''' <summary>
    ''' Cached related product, created lazily and reused while its keys match this item's. It is
    ''' set back to Nothing when a load fails.
    ''' </summary>
    Private _ProdutoBO As ProdutoBO
    ''' <summary>
    ''' Returns the related product through _obterProdutoBO, loading it when needed or when
    ''' IcRefresh is True. The connection is opened and closed around the load.
    ''' </summary>
    Public Function ProdutoBO(Optional ByVal IcRefresh As Boolean = False) As ProdutoBO
        Try
            BDados.AbrirConexao()
            Return _obterProdutoBO(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Makes sure the cache object exists and checks both keys. It then returns the cached product
    ''' when its keys already match, unless IcRefresh forces a reload. The match test combines two
    ''' Boolean comparisons with And.
    ''' </summary>
    Friend Function _obterProdutoBO(Optional ByVal IcRefresh As Boolean = False) As ProdutoBO

        If _ProdutoBO Is Nothing Then
            _ProdutoBO = New ProdutoBO(BDados)
        End If

        ' Builds the list of missing key names for the message. For example, with both missing it
        ' reads "CdPessoaUsuaria ;CdProdutoItem", and with only the product missing it reads "
        ' CdProdutoItem" with a leading space.
        If CdPessoaUsuaria = Nothing OrElse CdProdutoItem = Nothing Then
            Dim Campos = String.Empty
            If CdPessoaUsuaria = Nothing Then
                Campos = "CdPessoaUsuaria"
            End If
            If CdProdutoItem = Nothing Then
                If Campos = String.Empty Then
                    Campos = " CdProdutoItem"
                Else
                    Campos = Campos & " ;CdProdutoItem"
                End If

            End If
            Throw New Exception(" 'No ItemNotaEntrada' quando foi pesquisar produto não foi informado o código " & Campos)
        End If

        ' Without IcRefresh, matching keys return the cached object without any query, even if the
        ' stored product has changed since it was loaded.
        If Not IcRefresh Then
            If CdPessoaUsuaria = _ProdutoBO.CdPessoaUsuaria And CdProdutoItem = _ProdutoBO.CdProduto Then Return _ProdutoBO
        End If
        Try
            With _ProdutoBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdProduto = CdProdutoItem
                ._consultar()
            End With
        Catch ex As Exception
            ' Dropping the cache on failure means the next call starts with a new ProdutoBO
            ' instead of the one whose load failed.
            _ProdutoBO = Nothing
            Throw ex
        End Try
        Return _ProdutoBO
    End Function

#End Region

#End Region

End Class
