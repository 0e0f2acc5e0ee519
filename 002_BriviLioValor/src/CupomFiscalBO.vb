' Holds one fiscal receipt record as an in-memory object whose property setters, except those of
' NoCheckSum, NoEdicaoObjeto and IcSincronizando, raise a shared dirty flag when a value really
' changes. Rows are identified by four key properties, CdPessoaUsuaria, DtEmissao, NoCupomFiscal
' and NoImpressora, and every database call goes through an ICupomFiscalDAL from FabricaDeDados
' using the BancoDeDados given to the constructor or to DefinirBDados. _consultar fills the
' properties from a data reader and then clears the dirty flag, while _salvar picks _incluir or
' _alterar from NoEdicaoObjeto or, failing that, from a DAL existence check. Both write paths call
' _validar first, which rejects missing key values and, for edits, a NoCheckSum that no longer
' matches the stored one. _alterar also builds a clone, reloads it from the database and calls the
' DAL update only when _objetoEIgual finds a difference.
Imports System.Transactions

Public Class CupomFiscalBO

#Region " Variáveis Privadas "
    ''' <summary>
    ''' Backing fields for the receipt columns, named after the columns read in _consultar (Cd_Caixa
    ''' feeds _cdCaixa, and so on); Limpar resets every field from here down to _noCheckSum. Before
    ''' Limpar or _consultar runs, the String fields hold Nothing, which VB's = and &lt;&gt; treat
    ''' as equal to String.Empty.
    ''' </summary>
    Private _cdCaixa As Integer
    Private _cdCartaoFidelidade As Integer
    Private _cdCfop As String
    Private _cdCliente As Integer
    Private _cdContaAReceber As Integer
    Private _cdFuncionarioEfeFechamento As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdSequenciaNotaCupom As Integer
    Private _cdSequenciaNotaServico As Integer
    Private _cdTipoNF As Byte
    Private _cdTipoVenda As Integer
    Private _cdVeiculo As String
    Private _cdVendedor As Integer
    Private _dsFrota As String
    Private _dtConclusao As Date
    Private _dtEfeFechamento As Date
    Private _dtEmissao As Date
    Private _dtFechamento As Date
    Private _dtMovimento As Date
    Private _dtVencimento As Date
    Private _fLFechada As String
    Private _flIssRetido As Boolean
    Private _hrEmissao As String
    Private _icBaixaAutomatica As Boolean
    Private _icCancelamentoAntesConcluir As Boolean
    Private _icCupomConcluido As Boolean
    Private _icExcluido As Boolean
    Private _icRemanescentePAF As Boolean
    Private _icSincronizado As Boolean
    Private _idCampoExtraCF As String
    Private _idEmpenho As String
    Private _nmIdCliente As String
    Private _noChecksumPAF As Integer
    Private _noContadorCupomFiscal As Integer
    Private _noCupomFiscal As Integer
    Private _noImpressora As Byte
    Private _noKm As Integer
    Private _noNF As Integer
    Private _noRequisicao As Integer
    Private _qtContReducoes As Integer
    Private _tpImpNf As Byte
    Private _txIss As Decimal
    Private _vlBasCalIcms As Decimal
    Private _vlBasCalIss As Decimal
    Private _vlCancelamentos As Decimal
    Private _vlDesAcr As Decimal
    Private _vlDescontoCF As Decimal
    Private _vlGTotal As Decimal
    Private _vlIcms As Decimal
    Private _vlIsentas As Decimal
    Private _vlIss As Decimal
    Private _vlIssRetido As Decimal
    Private _vlNaoTributadoICMS As Decimal
    Private _vlSubTrib As Decimal
    Private _vlTotal As Decimal
    Private _vlTotalLiquido As Decimal
    Private _vlTotProd As Decimal
    Private _vlTotSer As Decimal
    Private _nmCliente As String
    Private _dsAbertura As String
    Private _noSequencial As String
    Private _nmPortador As String
    Private _noKmAnterior As Integer
    Private _qtMediaKmPorLitro As Decimal
    Private _cdCaixaOrigem As Integer
    ''' <summary>
    ''' Checksum loaded by _consultar and compared in _validar with the value currently stored; its
    ''' setter never raises the dirty flag, and Limpar resets it to 0.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Decides the branch taken in _salvar, where edInserir inserts, edAlterar updates and any
    ''' other value triggers an existence check, and decides whether _validar runs the checksum
    ''' comparison.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so neither the checksum test nor the required-field
    ''' checks run; it is never loaded, cloned or compared.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Connection passed to every DAL call made by this object; clones from _clonarObjeto receive
    ''' the same reference.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag set by any setter that actually changes a tracked value; it is cleared only at
    ''' the end of _consultar, is read through FoiAtualizado and is left alone by Limpar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = vbFalse
    Private _idConexaoCarregada As Integer
#End Region

#Region " Construtores "
    ''' <summary>
    ''' Friend, so objects are created only inside this assembly; the given connection is kept for
    ''' all later DAL calls until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region " Propriedades "
    ''' <summary>
    ''' Every property in this region follows one pattern: the setter leaves early when the new
    ''' value equals the current one, so assigning an unchanged value keeps the dirty flag as it
    ''' was, and otherwise it stores the value and sets _icFoiAtualizado.
    ''' </summary>
    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            If (_cdCaixa = value) Then Exit Property
            _cdCaixa = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdCartaoFidelidade() As Integer
        Get
            Return _cdCartaoFidelidade
        End Get
        Set(ByVal value As Integer)
            If (_cdCartaoFidelidade = value) Then Exit Property
            _cdCartaoFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' For String properties VB's = treats Nothing and String.Empty as equal, so assigning
    ''' String.Empty to a field still holding Nothing is not counted as a change and does not raise
    ''' the dirty flag.
    ''' </summary>
    Public Property CdCfop() As String
        Get
            Return _cdCfop
        End Get
        Set(ByVal value As String)
            If (_cdCfop = value) Then Exit Property
            _cdCfop = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal value As Integer)
            If (_cdCliente = value) Then Exit Property
            _cdCliente = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdContaAReceber() As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal value As Integer)
            If (_cdContaAReceber = value) Then Exit Property
            _cdContaAReceber = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdFuncionarioEfeFechamento() As Integer
        Get
            Return _cdFuncionarioEfeFechamento
        End Get
        Set(ByVal value As Integer)
            If (_cdFuncionarioEfeFechamento = value) Then Exit Property
            _cdFuncionarioEfeFechamento = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' First of the four key properties; 0 counts as not informed in _consultar and _validar.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If (_cdPessoaUsuaria = value) Then Exit Property
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdSequenciaNotaCupom() As Integer
        Get
            Return _cdSequenciaNotaCupom
        End Get
        Set(ByVal value As Integer)
            If (_cdSequenciaNotaCupom = value) Then Exit Property
            _cdSequenciaNotaCupom = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdSequenciaNotaServico() As Integer
        Get
            Return _cdSequenciaNotaServico
        End Get
        Set(ByVal value As Integer)
            If (_cdSequenciaNotaServico = value) Then Exit Property
            _cdSequenciaNotaServico = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdTipoNF() As Byte
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal value As Byte)
            If (_cdTipoNF = value) Then Exit Property
            _cdTipoNF = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdTipoVenda() As Integer
        Get
            Return _cdTipoVenda
        End Get
        Set(ByVal value As Integer)
            If (_cdTipoVenda = value) Then Exit Property
            _cdTipoVenda = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdVeiculo() As String
        Get
            Return _cdVeiculo
        End Get
        Set(ByVal value As String)
            If (_cdVeiculo = value) Then Exit Property
            _cdVeiculo = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdVendedor() As Integer
        Get
            Return _cdVendedor
        End Get
        Set(ByVal value As Integer)
            If (_cdVendedor = value) Then Exit Property
            _cdVendedor = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsFrota() As String
        Get
            Return _dsFrota
        End Get
        Set(ByVal value As String)
            If (_dsFrota = value) Then Exit Property
            _dsFrota = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Date properties use Date.MinValue for a missing value; assigning Nothing to a Date yields
    ''' that same value, which is how _consultar maps a NULL column.
    ''' </summary>
    Public Property DtConclusao() As Date
        Get
            Return _dtConclusao
        End Get
        Set(ByVal value As Date)
            If (_dtConclusao = value) Then Exit Property
            _dtConclusao = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DtEfeFechamento() As Date
        Get
            Return _dtEfeFechamento
        End Get
        Set(ByVal value As Date)
            If (_dtEfeFechamento = value) Then Exit Property
            _dtEfeFechamento = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Key property and the only date passed to the DAL lookups; Date.MinValue is rejected by
    ''' _consultar and _validar.
    ''' </summary>
    Public Property DtEmissao() As Date
        Get
            Return _dtEmissao
        End Get
        Set(ByVal value As Date)
            If (_dtEmissao = value) Then Exit Property
            _dtEmissao = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DtFechamento() As Date
        Get
            Return _dtFechamento
        End Get
        Set(ByVal value As Date)
            If (_dtFechamento = value) Then Exit Property
            _dtFechamento = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DtMovimento() As Date
        Get
            Return _dtMovimento
        End Get
        Set(ByVal value As Date)
            If (_dtMovimento = value) Then Exit Property
            _dtMovimento = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DtVencimento() As Date
        Get
            Return _dtVencimento
        End Get
        Set(ByVal value As Date)
            If (_dtVencimento = value) Then Exit Property
            _dtVencimento = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property FLFechada() As String
        Get
            Return _fLFechada
        End Get
        Set(ByVal value As String)
            If (_fLFechada = value) Then Exit Property
            _fLFechada = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property FlIssRetido() As Boolean
        Get
            Return _flIssRetido
        End Get
        Set(ByVal value As Boolean)
            If (_flIssRetido = value) Then Exit Property
            _flIssRetido = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property HrEmissao() As String
        Get
            Return _hrEmissao
        End Get
        Set(ByVal value As String)
            If (_hrEmissao = value) Then Exit Property
            _hrEmissao = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcBaixaAutomatica() As Boolean
        Get
            Return _icBaixaAutomatica
        End Get
        Set(ByVal value As Boolean)
            If (_icBaixaAutomatica = value) Then Exit Property
            _icBaixaAutomatica = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcCancelamentoAntesConcluir() As Boolean
        Get
            Return _icCancelamentoAntesConcluir
        End Get
        Set(ByVal value As Boolean)
            If (_icCancelamentoAntesConcluir = value) Then Exit Property
            _icCancelamentoAntesConcluir = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Boolean columns load NULL as False in _consultar, so once loaded a NULL and a stored False
    ''' look the same and compare equal in _objetoEIgual.
    ''' </summary>
    Public Property IcCupomConcluido() As Boolean
        Get
            Return _icCupomConcluido
        End Get
        Set(ByVal value As Boolean)
            If (_icCupomConcluido = value) Then Exit Property
            _icCupomConcluido = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcExcluido() As Boolean
        Get
            Return _icExcluido
        End Get
        Set(ByVal value As Boolean)
            If (_icExcluido = value) Then Exit Property
            _icExcluido = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcRemanescentePAF() As Boolean
        Get
            Return _icRemanescentePAF
        End Get
        Set(ByVal value As Boolean)
            If (_icRemanescentePAF = value) Then Exit Property
            _icRemanescentePAF = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Persisted flag that is loaded, cloned and compared like the other columns; it is separate
    ''' from IcSincronizando, which only switches validation off.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If (_icSincronizado = value) Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IdCampoExtraCF() As String
        Get
            Return _idCampoExtraCF
        End Get
        Set(ByVal value As String)
            If (_idCampoExtraCF = value) Then Exit Property
            _idCampoExtraCF = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IdEmpenho() As String
        Get
            Return _idEmpenho
        End Get
        Set(ByVal value As String)
            If (_idEmpenho = value) Then Exit Property
            _idEmpenho = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NmIdCliente() As String
        Get
            Return _nmIdCliente
        End Get
        Set(ByVal value As String)
            If (_nmIdCliente = value) Then Exit Property
            _nmIdCliente = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Distinct from NoCheckSum: this column marks the object dirty and takes part in
    ''' _objetoEIgual, whereas NoCheckSum does neither and is used only by _validar.
    ''' </summary>
    Public Property NoChecksumPAF() As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal value As Integer)
            If (_noChecksumPAF = value) Then Exit Property
            _noChecksumPAF = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoContadorCupomFiscal() As Integer
        Get
            Return _noContadorCupomFiscal
        End Get
        Set(ByVal value As Integer)
            If (_noContadorCupomFiscal = value) Then Exit Property
            _noContadorCupomFiscal = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Key property and the value returned by _incluir and by a successful _alterar.
    ''' </summary>
    Public Property NoCupomFiscal() As Integer
        Get
            Return _noCupomFiscal
        End Get
        Set(ByVal value As Integer)
            If (_noCupomFiscal = value) Then Exit Property
            _noCupomFiscal = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Byte key property limited to 0 to 255; 0 means not informed, which both _consultar and
    ''' _validar reject.
    ''' </summary>
    Public Property NoImpressora() As Byte
        Get
            Return _noImpressora
        End Get
        Set(ByVal value As Byte)
            If (_noImpressora = value) Then Exit Property
            _noImpressora = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Integer columns load NULL as 0, so a NULL and a stored 0 load identically and compare equal
    ''' in _objetoEIgual.
    ''' </summary>
    Public Property NoKm() As Integer
        Get
            Return _noKm
        End Get
        Set(ByVal value As Integer)
            If (_noKm = value) Then Exit Property
            _noKm = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoNF() As Integer
        Get
            Return _noNF
        End Get
        Set(ByVal value As Integer)
            If (_noNF = value) Then Exit Property
            _noNF = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoRequisicao() As Integer
        Get
            Return _noRequisicao
        End Get
        Set(ByVal value As Integer)
            If (_noRequisicao = value) Then Exit Property
            _noRequisicao = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property QtContReducoes() As Integer
        Get
            Return _qtContReducoes
        End Get
        Set(ByVal value As Integer)
            If (_qtContReducoes = value) Then Exit Property
            _qtContReducoes = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property TpImpNf() As Byte
        Get
            Return _tpImpNf
        End Get
        Set(ByVal value As Byte)
            If (_tpImpNf = value) Then Exit Property
            _tpImpNf = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' Decimal properties compare by numeric value, so 1.5 and 1.50 are equal here and assigning
    ''' one over the other does not raise the dirty flag.
    ''' </summary>
    Public Property TxIss() As Decimal
        Get
            Return _txIss
        End Get
        Set(ByVal value As Decimal)
            If (_txIss = value) Then Exit Property
            _txIss = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlBasCalIcms() As Decimal
        Get
            Return _vlBasCalIcms
        End Get
        Set(ByVal value As Decimal)
            If (_vlBasCalIcms = value) Then Exit Property
            _vlBasCalIcms = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlBasCalIss() As Decimal
        Get
            Return _vlBasCalIss
        End Get
        Set(ByVal value As Decimal)
            If (_vlBasCalIss = value) Then Exit Property
            _vlBasCalIss = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlCancelamentos() As Decimal
        Get
            Return _vlCancelamentos
        End Get
        Set(ByVal value As Decimal)
            If (_vlCancelamentos = value) Then Exit Property
            _vlCancelamentos = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlDesAcr() As Decimal
        Get
            Return _vlDesAcr
        End Get
        Set(ByVal value As Decimal)
            If (_vlDesAcr = value) Then Exit Property
            _vlDesAcr = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlDescontoCF() As Decimal
        Get
            Return _vlDescontoCF
        End Get
        Set(ByVal value As Decimal)
            If (_vlDescontoCF = value) Then Exit Property
            _vlDescontoCF = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlGTotal() As Decimal
        Get
            Return _vlGTotal
        End Get
        Set(ByVal value As Decimal)
            If (_vlGTotal = value) Then Exit Property
            _vlGTotal = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlIcms() As Decimal
        Get
            Return _vlIcms
        End Get
        Set(ByVal value As Decimal)
            If (_vlIcms = value) Then Exit Property
            _vlIcms = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlIsentas() As Decimal
        Get
            Return _vlIsentas
        End Get
        Set(ByVal value As Decimal)
            If (_vlIsentas = value) Then Exit Property
            _vlIsentas = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlIss() As Decimal
        Get
            Return _vlIss
        End Get
        Set(ByVal value As Decimal)
            If (_vlIss = value) Then Exit Property
            _vlIss = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlIssRetido() As Decimal
        Get
            Return _vlIssRetido
        End Get
        Set(ByVal value As Decimal)
            If (_vlIssRetido = value) Then Exit Property
            _vlIssRetido = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlNaoTributadoICMS() As Decimal
        Get
            Return _vlNaoTributadoICMS
        End Get
        Set(ByVal value As Decimal)
            If (_vlNaoTributadoICMS = value) Then Exit Property
            _vlNaoTributadoICMS = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlSubTrib() As Decimal
        Get
            Return _vlSubTrib
        End Get
        Set(ByVal value As Decimal)
            If (_vlSubTrib = value) Then Exit Property
            _vlSubTrib = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlTotal() As Decimal
        Get
            Return _vlTotal
        End Get
        Set(ByVal value As Decimal)
            If (_vlTotal = value) Then Exit Property
            _vlTotal = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlTotalLiquido() As Decimal
        Get
            Return _vlTotalLiquido
        End Get
        Set(ByVal value As Decimal)
            If (_vlTotalLiquido = value) Then Exit Property
            _vlTotalLiquido = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlTotProd() As Decimal
        Get
            Return _vlTotProd
        End Get
        Set(ByVal value As Decimal)
            If (_vlTotProd = value) Then Exit Property
            _vlTotProd = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property VlTotSer() As Decimal
        Get
            Return _vlTotSer
        End Get
        Set(ByVal value As Decimal)
            If (_vlTotSer = value) Then Exit Property
            _vlTotSer = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' NmCliente, DsAbertura, NoSequencial and NmPortador raise the dirty flag like the rest, but
    ''' _clonarObjeto does not copy them and _objetoEIgual does not compare them, so they have no
    ''' effect on whether _alterar reaches the DAL update.
    ''' </summary>
    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal value As String)
            If (_nmCliente = value) Then Exit Property
            _nmCliente = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsAbertura() As String
        Get
            Return _dsAbertura
        End Get
        Set(ByVal value As String)
            If (_dsAbertura = value) Then Exit Property
            _dsAbertura = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoSequencial() As String
        Get
            Return _noSequencial
        End Get
        Set(ByVal value As String)
            If (_noSequencial = value) Then Exit Property
            _noSequencial = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NmPortador() As String
        Get
            Return _nmPortador
        End Get
        Set(ByVal value As String)
            If (_nmPortador = value) Then Exit Property
            _nmPortador = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoKmAnterior() As Integer
        Get
            Return _noKmAnterior
        End Get
        Set(ByVal value As Integer)
            If (_noKmAnterior = value) Then Exit Property
            _noKmAnterior = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' A NULL column loads as Decimal.Zero, the same value Limpar assigns.
    ''' </summary>
    Public Property QtMediaKmPorLitro() As Decimal
        Get
            Return _qtMediaKmPorLitro
        End Get
        Set(ByVal value As Decimal)
            If (_qtMediaKmPorLitro = value) Then Exit Property
            _qtMediaKmPorLitro = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdCaixaOrigem() As Integer
        Get
            Return _cdCaixaOrigem
        End Get
        Set(ByVal value As Integer)
            If (_cdCaixaOrigem = value) Then Exit Property
            _cdCaixaOrigem = value
            _icFoiAtualizado = True
        End Set
    End Property
    ''' <summary>
    ''' This setter neither compares nor raises the dirty flag, so loading the stored checksum in
    ''' _consultar does not count as an edit.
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
    ''' Plain storage with no dirty tracking; changing the edit mode never counts as a change of the
    ''' record.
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
    ''' Plain storage with no dirty tracking; setting it to True makes _validar skip every rule.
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
    ''' Read-only here; the connection can only be replaced through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region


#Region " Métodos Públicos "
    ''' <summary>
    ''' Writes the fields directly instead of going through the properties, so _icFoiAtualizado
    ''' keeps its current value, and NoEdicaoObjeto, IcSincronizando and the connection are also
    ''' left unchanged. Strings become String.Empty, dates Date.MinValue, and numbers and flags zero
    ''' or False, the same empty values _consultar uses for NULL columns.
    ''' </summary>
    Public Sub Limpar()
        _cdCaixa = 0
        _cdCartaoFidelidade = 0
        _cdCfop = String.Empty
        _cdCliente = 0
        _cdContaAReceber = 0
        _cdFuncionarioEfeFechamento = 0
        _cdPessoaUsuaria = 0
        _cdSequenciaNotaCupom = 0
        _cdSequenciaNotaServico = 0
        _cdTipoNF = 0
        _cdTipoVenda = 0
        _cdVeiculo = String.Empty
        _cdVendedor = 0
        _dsFrota = String.Empty
        _dtConclusao = Date.MinValue
        _dtEfeFechamento = Date.MinValue
        _dtEmissao = Date.MinValue
        _dtFechamento = Date.MinValue
        _dtMovimento = Date.MinValue
        _dtVencimento = Date.MinValue
        _fLFechada = String.Empty
        _flIssRetido = vbFalse
        _hrEmissao = String.Empty
        _icBaixaAutomatica = vbFalse
        _icCancelamentoAntesConcluir = vbFalse
        _icCupomConcluido = vbFalse
        _icExcluido = vbFalse
        _icRemanescentePAF = vbFalse
        _icSincronizado = vbFalse
        _idCampoExtraCF = String.Empty
        _idEmpenho = String.Empty
        _nmIdCliente = String.Empty
        _noChecksumPAF = 0
        _noContadorCupomFiscal = 0
        _noCupomFiscal = 0
        _noImpressora = 0
        _noKm = 0
        _noNF = 0
        _noRequisicao = 0
        _qtContReducoes = 0
        _tpImpNf = 0
        _txIss = Decimal.Zero
        _vlBasCalIcms = Decimal.Zero
        _vlBasCalIss = Decimal.Zero
        _vlCancelamentos = Decimal.Zero
        _vlDesAcr = Decimal.Zero
        _vlDescontoCF = Decimal.Zero
        _vlGTotal = Decimal.Zero
        _vlIcms = Decimal.Zero
        _vlIsentas = Decimal.Zero
        _vlIss = Decimal.Zero
        _vlIssRetido = Decimal.Zero
        _vlNaoTributadoICMS = Decimal.Zero
        _vlSubTrib = Decimal.Zero
        _vlTotal = Decimal.Zero
        _vlTotalLiquido = Decimal.Zero
        _vlTotProd = Decimal.Zero
        _vlTotSer = Decimal.Zero
        _nmCliente = String.Empty
        _dsAbertura = String.Empty
        _noSequencial = String.Empty
        _nmPortador = String.Empty
        _noKmAnterior = 0
        _qtMediaKmPorLitro = Decimal.Zero
        _cdCaixaOrigem = 0
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' True once any tracked setter has changed a value since creation or since the last
    ''' _consultar, which clears it even when no row was found.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the connection used by later DAL calls on this object; clones already made by
    ''' _clonarObjeto keep the earlier one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region


#Region " Métodos de Manipulação de Banco Internos "
    ''' <summary>
    ''' Loads the row matching the four key properties into this object and then clears the dirty
    ''' flag. The guard throws unless CdPessoaUsuaria, NoCupomFiscal and NoImpressora are non-zero
    ''' and DtEmissao is not Date.MinValue; for example CdPessoaUsuaria 5, a set DtEmissao,
    ''' NoCupomFiscal 120 and NoImpressora 0 make the first test False and the second True, so the
    ''' exception is raised.
    ''' </summary>
    Friend Sub _consultar()
        If (Not ((CdPessoaUsuaria <> 0) AndAlso (DtEmissao <> Date.MinValue) AndAlso (NoCupomFiscal <> 0)) OrElse _
            Not (NoImpressora <> 0)) Then
            Throw New Exception(String.Format("Erro na consulta da CupomFiscal, não foi informado o código para pesquisa"))
        End If
        ' A fresh DAL instance comes from the factory on each call, as in every method here that
        ' talks to the database, except _consultarIdentificadorCupomFiscal, which receives one.
        Dim CupomFiscalDAL As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL
        Dim CupomFiscalDR As Common.DbDataReader
        ' The reader is declared outside Try so that Finally can close it; if the DAL call itself
        ' throws, the reader is still Nothing and the close is skipped.
        Try
            ' DtEmissao is passed in both date positions, with a fixed 0 and an empty string for
            ' the last two arguments.
            CupomFiscalDR = CupomFiscalDAL._consultar(BDados, CdPessoaUsuaria, _
                                          DtEmissao, DtEmissao, NoCupomFiscal, NoImpressora, 0,"")
            ' Only the first row is read; when none is returned, every property, including the key
            ' fields used for the lookup, keeps its current value.
            If (CupomFiscalDR.Read) Then
                ' Every column follows the same rule: a non-NULL value is converted and assigned
                ' through the property setter, which raises the dirty flag if it differs, and NULL
                ' becomes Nothing (0, False or Date.MinValue) for value types or String.Empty for
                ' strings.
                If (CupomFiscalDR("Cd_Caixa") IsNot DBNull.Value) Then CdCaixa = CInt(CupomFiscalDR("Cd_Caixa")) Else CdCaixa = Nothing
                If (CupomFiscalDR("Cd_CartaoFidelidade") IsNot DBNull.Value) Then CdCartaoFidelidade = CInt(CupomFiscalDR("Cd_CartaoFidelidade")) Else CdCartaoFidelidade = Nothing
                If (CupomFiscalDR("Cd_Cfop") IsNot DBNull.Value) Then CdCfop = CStr(CupomFiscalDR("Cd_Cfop")) Else CdCfop = String.Empty
                If (CupomFiscalDR("Cd_Cliente") IsNot DBNull.Value) Then CdCliente = CInt(CupomFiscalDR("Cd_Cliente")) Else CdCliente = Nothing
                If (CupomFiscalDR("Cd_ContaAReceber") IsNot DBNull.Value) Then CdContaAReceber = CInt(CupomFiscalDR("Cd_ContaAReceber")) Else CdContaAReceber = Nothing
                If (CupomFiscalDR("Cd_FuncionarioEfeFechamento") IsNot DBNull.Value) Then CdFuncionarioEfeFechamento = CInt(CupomFiscalDR("Cd_FuncionarioEfeFechamento")) Else CdFuncionarioEfeFechamento = Nothing
                ' Key properties are reassigned from the row as well, so they end up holding the
                ' stored values.
                If (CupomFiscalDR("Cd_PessoaUsuaria") IsNot DBNull.Value) Then CdPessoaUsuaria = CInt(CupomFiscalDR("Cd_PessoaUsuaria")) Else CdPessoaUsuaria = Nothing
                If (CupomFiscalDR("Cd_SequenciaNotaCupom") IsNot DBNull.Value) Then CdSequenciaNotaCupom = CInt(CupomFiscalDR("Cd_SequenciaNotaCupom")) Else CdSequenciaNotaCupom = Nothing
                If (CupomFiscalDR("Cd_SequenciaNotaServico") IsNot DBNull.Value) Then CdSequenciaNotaServico = CInt(CupomFiscalDR("Cd_SequenciaNotaServico")) Else CdSequenciaNotaServico = Nothing
                ' CByte raises an overflow error if the stored value lies outside 0 to 255, and
                ' the reader is still closed by Finally.
                If (CupomFiscalDR("Cd_TipoNF") IsNot DBNull.Value) Then CdTipoNF = CByte(CupomFiscalDR("Cd_TipoNF")) Else CdTipoNF = Nothing
                If (CupomFiscalDR("Cd_TipoVenda") IsNot DBNull.Value) Then CdTipoVenda = CInt(CupomFiscalDR("Cd_TipoVenda")) Else CdTipoVenda = Nothing
                If (CupomFiscalDR("Cd_Veiculo") IsNot DBNull.Value) Then CdVeiculo = CStr(CupomFiscalDR("Cd_Veiculo")) Else CdVeiculo = String.Empty
                If (CupomFiscalDR("Cd_Vendedor") IsNot DBNull.Value) Then CdVendedor = CInt(CupomFiscalDR("Cd_Vendedor")) Else CdVendedor = Nothing
                If (CupomFiscalDR("Ds_Frota") IsNot DBNull.Value) Then DsFrota = CStr(CupomFiscalDR("Ds_Frota")) Else DsFrota = String.Empty
                If (CupomFiscalDR("Dt_Conclusao") IsNot DBNull.Value) Then DtConclusao = CDate(CupomFiscalDR("Dt_Conclusao")) Else DtConclusao = Nothing
                If (CupomFiscalDR("Dt_EfeFechamento") IsNot DBNull.Value) Then DtEfeFechamento = CDate(CupomFiscalDR("Dt_EfeFechamento")) Else DtEfeFechamento = Nothing
                If (CupomFiscalDR("Dt_Emissao") IsNot DBNull.Value) Then DtEmissao = CDate(CupomFiscalDR("Dt_Emissao")) Else DtEmissao = Nothing
                If (CupomFiscalDR("Dt_Fechamento") IsNot DBNull.Value) Then DtFechamento = CDate(CupomFiscalDR("Dt_Fechamento")) Else DtFechamento = Nothing
                If (CupomFiscalDR("Dt_Movimento") IsNot DBNull.Value) Then DtMovimento = CDate(CupomFiscalDR("Dt_Movimento")) Else DtMovimento = Nothing
                If (CupomFiscalDR("Dt_Vencimento") IsNot DBNull.Value) Then DtVencimento = CDate(CupomFiscalDR("Dt_Vencimento")) Else DtVencimento = Nothing
                If (CupomFiscalDR("FL_Fechada") IsNot DBNull.Value) Then FLFechada = CStr(CupomFiscalDR("FL_Fechada")) Else FLFechada = String.Empty
                If (CupomFiscalDR("Fl_IssRetido") IsNot DBNull.Value) Then FlIssRetido = CBool(CupomFiscalDR("Fl_IssRetido")) Else FlIssRetido = Nothing
                If (CupomFiscalDR("Hr_Emissao") IsNot DBNull.Value) Then HrEmissao = CStr(CupomFiscalDR("Hr_Emissao")) Else HrEmissao = String.Empty
                If (CupomFiscalDR("Ic_BaixaAutomatica") IsNot DBNull.Value) Then IcBaixaAutomatica = CBool(CupomFiscalDR("Ic_BaixaAutomatica")) Else IcBaixaAutomatica = Nothing
                If (CupomFiscalDR("Ic_CancelamentoAntesConcluir") IsNot DBNull.Value) Then IcCancelamentoAntesConcluir = CBool(CupomFiscalDR("Ic_CancelamentoAntesConcluir")) Else IcCancelamentoAntesConcluir = Nothing
                If (CupomFiscalDR("Ic_CupomConcluido") IsNot DBNull.Value) Then IcCupomConcluido = CBool(CupomFiscalDR("Ic_CupomConcluido")) Else IcCupomConcluido = Nothing
                If (CupomFiscalDR("Ic_Excluido") IsNot DBNull.Value) Then IcExcluido = CBool(CupomFiscalDR("Ic_Excluido")) Else IcExcluido = Nothing
                If (CupomFiscalDR("Ic_RemanescentePAF") IsNot DBNull.Value) Then IcRemanescentePAF = CBool(CupomFiscalDR("Ic_RemanescentePAF")) Else IcRemanescentePAF = Nothing
                If (CupomFiscalDR("Ic_Sincronizado") IsNot DBNull.Value) Then IcSincronizado = CBool(CupomFiscalDR("Ic_Sincronizado")) Else IcSincronizado = Nothing
                If (CupomFiscalDR("Id_CampoExtraCF") IsNot DBNull.Value) Then IdCampoExtraCF = CStr(CupomFiscalDR("Id_CampoExtraCF")) Else IdCampoExtraCF = String.Empty
                If (CupomFiscalDR("Id_Empenho") IsNot DBNull.Value) Then IdEmpenho = CStr(CupomFiscalDR("Id_Empenho")) Else IdEmpenho = String.Empty
                If (CupomFiscalDR("Nm_IdCliente") IsNot DBNull.Value) Then NmIdCliente = CStr(CupomFiscalDR("Nm_IdCliente")) Else NmIdCliente = String.Empty
                If (CupomFiscalDR("No_ChecksumPAF") IsNot DBNull.Value) Then NoChecksumPAF = CInt(CupomFiscalDR("No_ChecksumPAF")) Else NoChecksumPAF = Nothing
                If (CupomFiscalDR("No_ContadorCupomFiscal") IsNot DBNull.Value) Then NoContadorCupomFiscal = CInt(CupomFiscalDR("No_ContadorCupomFiscal")) Else NoContadorCupomFiscal = Nothing
                If (CupomFiscalDR("No_CupomFiscal") IsNot DBNull.Value) Then NoCupomFiscal = CInt(CupomFiscalDR("No_CupomFiscal")) Else NoCupomFiscal = Nothing
                If (CupomFiscalDR("No_Impressora") IsNot DBNull.Value) Then NoImpressora = CByte(CupomFiscalDR("No_Impressora")) Else NoImpressora = Nothing
                If (CupomFiscalDR("No_Km") IsNot DBNull.Value) Then NoKm = CInt(CupomFiscalDR("No_Km")) Else NoKm = Nothing
                If (CupomFiscalDR("No_NF") IsNot DBNull.Value) Then NoNF = CInt(CupomFiscalDR("No_NF")) Else NoNF = Nothing
                If (CupomFiscalDR("No_Requisicao") IsNot DBNull.Value) Then NoRequisicao = CInt(CupomFiscalDR("No_Requisicao")) Else NoRequisicao = Nothing
                If (CupomFiscalDR("Qt_ContReducoes") IsNot DBNull.Value) Then QtContReducoes = CInt(CupomFiscalDR("Qt_ContReducoes")) Else QtContReducoes = Nothing
                If (CupomFiscalDR("Tp_ImpNf") IsNot DBNull.Value) Then TpImpNf = CByte(CupomFiscalDR("Tp_ImpNf")) Else TpImpNf = Nothing
                If (CupomFiscalDR("Tx_Iss") IsNot DBNull.Value) Then TxIss = CDec(CupomFiscalDR("Tx_Iss")) Else TxIss = Nothing
                If (CupomFiscalDR("Vl_BasCalIcms") IsNot DBNull.Value) Then VlBasCalIcms = CDec(CupomFiscalDR("Vl_BasCalIcms")) Else VlBasCalIcms = Nothing
                If (CupomFiscalDR("Vl_BasCalIss") IsNot DBNull.Value) Then VlBasCalIss = CDec(CupomFiscalDR("Vl_BasCalIss")) Else VlBasCalIss = Nothing
                If (CupomFiscalDR("Vl_Cancelamentos") IsNot DBNull.Value) Then VlCancelamentos = CDec(CupomFiscalDR("Vl_Cancelamentos")) Else VlCancelamentos = Nothing
                If (CupomFiscalDR("Vl_DesAcr") IsNot DBNull.Value) Then VlDesAcr = CDec(CupomFiscalDR("Vl_DesAcr")) Else VlDesAcr = Nothing
                If (CupomFiscalDR("Vl_DescontoCF") IsNot DBNull.Value) Then VlDescontoCF = CDec(CupomFiscalDR("Vl_DescontoCF")) Else VlDescontoCF = Nothing
                If (CupomFiscalDR("Vl_GTotal") IsNot DBNull.Value) Then VlGTotal = CDec(CupomFiscalDR("Vl_GTotal")) Else VlGTotal = Nothing
                If (CupomFiscalDR("Vl_Icms") IsNot DBNull.Value) Then VlIcms = CDec(CupomFiscalDR("Vl_Icms")) Else VlIcms = Nothing
                If (CupomFiscalDR("Vl_Isentas") IsNot DBNull.Value) Then VlIsentas = CDec(CupomFiscalDR("Vl_Isentas")) Else VlIsentas = Nothing
                If (CupomFiscalDR("Vl_Iss") IsNot DBNull.Value) Then VlIss = CDec(CupomFiscalDR("Vl_Iss")) Else VlIss = Nothing
                If (CupomFiscalDR("Vl_IssRetido") IsNot DBNull.Value) Then VlIssRetido = CDec(CupomFiscalDR("Vl_IssRetido")) Else VlIssRetido = Nothing
                If (CupomFiscalDR("Vl_NaoTributadoICMS") IsNot DBNull.Value) Then VlNaoTributadoICMS = CDec(CupomFiscalDR("Vl_NaoTributadoICMS")) Else VlNaoTributadoICMS = Nothing
                If (CupomFiscalDR("Vl_SubTrib") IsNot DBNull.Value) Then VlSubTrib = CDec(CupomFiscalDR("Vl_SubTrib")) Else VlSubTrib = Nothing
                If (CupomFiscalDR("Vl_Total") IsNot DBNull.Value) Then VlTotal = CDec(CupomFiscalDR("Vl_Total")) Else VlTotal = Nothing
                If (CupomFiscalDR("Vl_TotalLiquido") IsNot DBNull.Value) Then VlTotalLiquido = CDec(CupomFiscalDR("Vl_TotalLiquido")) Else VlTotalLiquido = Nothing
                If (CupomFiscalDR("Vl_TotProd") IsNot DBNull.Value) Then VlTotProd = CDec(CupomFiscalDR("Vl_TotProd")) Else VlTotProd = Nothing
                If (CupomFiscalDR("Vl_TotSer") IsNot DBNull.Value) Then VlTotSer = CDec(CupomFiscalDR("Vl_TotSer")) Else VlTotSer = Nothing
                If (CupomFiscalDR("Nm_Cliente") IsNot DBNull.Value) Then NmCliente = CStr(CupomFiscalDR("Nm_Cliente")) Else NmCliente = String.Empty
                If (CupomFiscalDR("Ds_Abertura") IsNot DBNull.Value) Then DsAbertura = CStr(CupomFiscalDR("Ds_Abertura")) Else DsAbertura = String.Empty
                If (CupomFiscalDR("No_Sequencial") IsNot DBNull.Value) Then NoSequencial = CStr(CupomFiscalDR("No_Sequencial")) Else NoSequencial = String.Empty
                If (CupomFiscalDR("Nm_Portador") IsNot DBNull.Value) Then NmPortador = CStr(CupomFiscalDR("Nm_Portador")) Else NmPortador = String.Empty
                If (CupomFiscalDR("No_KmAnterior") IsNot DBNull.Value) Then NoKmAnterior = CInt(CupomFiscalDR("No_KmAnterior")) Else NoKmAnterior = Nothing
                If (CupomFiscalDR("Qt_MediaKmPorLitro") IsNot DBNull.Value) Then QtMediaKmPorLitro = CDec(CupomFiscalDR("Qt_MediaKmPorLitro")) Else QtMediaKmPorLitro = Nothing
                If (CupomFiscalDR("Cd_CaixaOrigem") IsNot DBNull.Value) Then CdCaixaOrigem = CInt(CupomFiscalDR("Cd_CaixaOrigem")) Else CdCaixaOrigem = Nothing
                ' NoCheckSum receives the stored checksum that _validar later compares against; 0
                ' for NULL equals the Nothing used elsewhere, since the property is an Integer.
                If (CupomFiscalDR("No_CheckSum") IsNot DBNull.Value) Then NoCheckSum = CInt(CupomFiscalDR("No_CheckSum")) Else NoCheckSum = 0
            End If
            ' Needed after the loads because the setters above raise the flag whenever a column
            ' differs from the previous value; it runs whether or not a row was found.
            _icFoiAtualizado = vbFalse
        Catch ex As Exception
            Throw ex
        Finally
            If (CupomFiscalDR IsNot Nothing) Then CupomFiscalDR.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the write operation and returns NoCupomFiscal from _incluir or _alterar.
    ''' IcImportadoDeVendaECF suppresses only updates: with NoEdicaoObjeto set to edAlterar and the
    ''' flag True, no branch returns a value, so the function yields the Integer default 0 without
    ''' touching the database.
    ''' </summary>
    Friend Function _salvar(Optional IcImportadoDeVendaECF As Boolean = vbFalse) As Integer
        Try
            ' edInserir goes straight to the insert with no existence check, so the DAL insert
            ' receives the record even if its key already exists.
            If (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edInserir) Then
                Return _incluir()
            ElseIf (NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edAlterar) Then
                If Not IcImportadoDeVendaECF Then _
                    Return _alterar()
            Else

                ' Any other NoEdicaoObjeto value asks the DAL whether a row with the four key
                ' values exists and then updates or inserts. On this path _validar skips the
                ' checksum test, because NoEdicaoObjeto is not edAlterar.
                Dim CupomFiscalDAL As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL
                Dim icExiste As Boolean = CupomFiscalDAL._existe(BDados, CdPessoaUsuaria, _
                                                     DtEmissao, NoCupomFiscal, NoImpressora)
                If (icExiste) Then
                    ' An existing row combined with IcImportadoDeVendaECF True also falls through
                    ' and returns 0 without writing.
                    If Not IcImportadoDeVendaECF Then _
                        Return _alterar()
                Else
                    ' A missing row is inserted whatever the value of IcImportadoDeVendaECF.
                    Return _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Validates, then hands the whole object to the DAL insert; any validation or DAL exception
    ''' propagates and the return below is not reached.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim CupomFiscalDAL As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
            _validar()
            CupomFiscalDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return NoCupomFiscal
    End Function
    ''' <summary>
    ''' Validation runs before the comparison, so an outdated NoCheckSum raises an error even when
    ''' no value differs. When _registroFoiAlterado finds nothing to write, Exit Function returns
    ''' the Integer default 0 instead of NoCupomFiscal and the DAL update is not called.
    ''' </summary>
    Friend Function _alterar() As Integer
        Try
            _validar()
            Dim CupomFiscalDAL As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
            ' This costs a second read of the same key from the database before each update.
            If (Not _registroFoiAlterado()) Then Exit Function
            CupomFiscalDAL._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return NoCupomFiscal
    End Function
    ''' <summary>
    ''' Deletes by the four key values only; no validation runs, so a zero or Date.MinValue key
    ''' reaches the DAL as it is.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim CupomFiscalDAL As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
            CupomFiscalDAL._excluir(BDados, CdPessoaUsuaria, _
                DtEmissao, NoCupomFiscal, NoImpressora)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Compares this object with the currently stored row: the clone carries the key values,
    ''' _consultar overwrites it from the database, and any difference in the compared properties
    ''' counts as a change. If no row exists, the clone keeps the copied values, compares equal, and
    ''' the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim BOComparador As CupomFiscalBO = _clonarObjeto()
        BOComparador._consultar()
        Return Not _objetoEIgual(BOComparador)
    End Function
    ''' <summary>
    ''' Copies through the setters, so the clone's dirty flag ends up True whenever a copied value
    ''' differs from its fresh defaults. NmCliente, DsAbertura, NoSequencial, NmPortador,
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied and keep default values in the
    ''' clone, which shares this object's BancoDeDados.
    ''' </summary>
    Friend Function _clonarObjeto() As CupomFiscalBO
        Dim BOClonado As New CupomFiscalBO(BDados)
        With BOClonado
            .CdCaixa = CdCaixa
            .CdCartaoFidelidade = CdCartaoFidelidade
            .CdCfop = CdCfop
            .CdCliente = CdCliente
            .CdContaAReceber = CdContaAReceber
            .CdFuncionarioEfeFechamento = CdFuncionarioEfeFechamento
            ' The key values must be copied so that the clone's _consultar passes its guard and
            ' finds the same row as this object.
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdSequenciaNotaCupom = CdSequenciaNotaCupom
            .CdSequenciaNotaServico = CdSequenciaNotaServico
            .CdTipoNF = CdTipoNF
            .CdTipoVenda = CdTipoVenda
            .CdVeiculo = CdVeiculo
            .CdVendedor = CdVendedor
            .DsFrota = DsFrota
            .DtConclusao = DtConclusao
            .DtEfeFechamento = DtEfeFechamento
            .DtEmissao = DtEmissao
            .DtFechamento = DtFechamento
            .DtMovimento = DtMovimento
            .DtVencimento = DtVencimento
            .FLFechada = FLFechada
            .FlIssRetido = FlIssRetido
            .HrEmissao = HrEmissao
            .IcBaixaAutomatica = IcBaixaAutomatica
            .IcCancelamentoAntesConcluir = IcCancelamentoAntesConcluir
            .IcCupomConcluido = IcCupomConcluido
            .IcExcluido = IcExcluido
            .IcRemanescentePAF = IcRemanescentePAF
            .IcSincronizado = IcSincronizado
            .IdCampoExtraCF = IdCampoExtraCF
            .IdEmpenho = IdEmpenho
            .NmIdCliente = NmIdCliente
            .NoChecksumPAF = NoChecksumPAF
            .NoContadorCupomFiscal = NoContadorCupomFiscal
            .NoCupomFiscal = NoCupomFiscal
            .NoImpressora = NoImpressora
            .NoKm = NoKm
            .NoNF = NoNF
            .NoRequisicao = NoRequisicao
            .QtContReducoes = QtContReducoes
            .TpImpNf = TpImpNf
            .TxIss = TxIss
            .VlBasCalIcms = VlBasCalIcms
            .VlBasCalIss = VlBasCalIss
            .VlCancelamentos = VlCancelamentos
            .VlDesAcr = VlDesAcr
            .VlDescontoCF = VlDescontoCF
            .VlGTotal = VlGTotal
            .VlIcms = VlIcms
            .VlIsentas = VlIsentas
            .VlIss = VlIss
            .VlIssRetido = VlIssRetido
            .VlNaoTributadoICMS = VlNaoTributadoICMS
            .VlSubTrib = VlSubTrib
            .VlTotal = VlTotal
            .VlTotalLiquido = VlTotalLiquido
            .VlTotProd = VlTotProd
            .VlTotSer = VlTotSer
            .NoKmAnterior = NoKmAnterior
            .QtMediaKmPorLitro = QtMediaKmPorLitro
            .CdCaixaOrigem = CdCaixaOrigem
        End With
        Return BOClonado
    End Function
    ''' <summary>
    ''' Field-by-field comparison that stops at the first difference and covers exactly the
    ''' properties _clonarObjeto copies. Strings use VB's &lt;&gt;, so Nothing and String.Empty are
    ''' equal; for example an in-memory CdCfop of Nothing against a NULL column loaded as
    ''' String.Empty does not count as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CupomFiscalBO As CupomFiscalBO) As Boolean
        With CupomFiscalBO
            If (.CdCaixa <> CdCaixa) Then Return vbFalse
            If (.CdCartaoFidelidade <> CdCartaoFidelidade) Then Return vbFalse
            If (.CdCfop <> CdCfop) Then Return vbFalse
            If (.CdCliente <> CdCliente) Then Return vbFalse
            If (.CdContaAReceber <> CdContaAReceber) Then Return vbFalse
            If (.CdFuncionarioEfeFechamento <> CdFuncionarioEfeFechamento) Then Return vbFalse
            If (.CdPessoaUsuaria <> CdPessoaUsuaria) Then Return vbFalse
            If (.CdSequenciaNotaCupom <> CdSequenciaNotaCupom) Then Return vbFalse
            If (.CdSequenciaNotaServico <> CdSequenciaNotaServico) Then Return vbFalse
            If (.CdTipoNF <> CdTipoNF) Then Return vbFalse
            If (.CdTipoVenda <> CdTipoVenda) Then Return vbFalse
            If (.CdVeiculo <> CdVeiculo) Then Return vbFalse
            If (.CdVendedor <> CdVendedor) Then Return vbFalse
            If (.DsFrota <> DsFrota) Then Return vbFalse
            ' Dates compare by their full value including the time of day, so a stored date
            ' carrying a time differs from the same day at midnight.
            If (.DtConclusao <> DtConclusao) Then Return vbFalse
            If (.DtEfeFechamento <> DtEfeFechamento) Then Return vbFalse
            If (.DtEmissao <> DtEmissao) Then Return vbFalse
            If (.DtFechamento <> DtFechamento) Then Return vbFalse
            If (.DtMovimento <> DtMovimento) Then Return vbFalse
            If (.DtVencimento <> DtVencimento) Then Return vbFalse
            If (.FLFechada <> FLFechada) Then Return vbFalse
            If (.FlIssRetido <> FlIssRetido) Then Return vbFalse
            If (.HrEmissao <> HrEmissao) Then Return vbFalse
            If (.IcBaixaAutomatica <> IcBaixaAutomatica) Then Return vbFalse
            If (.IcCancelamentoAntesConcluir <> IcCancelamentoAntesConcluir) Then Return vbFalse
            If (.IcCupomConcluido <> IcCupomConcluido) Then Return vbFalse
            If (.IcExcluido <> IcExcluido) Then Return vbFalse
            If (.IcRemanescentePAF <> IcRemanescentePAF) Then Return vbFalse
            If (.IcSincronizado <> IcSincronizado) Then Return vbFalse
            If (.IdCampoExtraCF <> IdCampoExtraCF) Then Return vbFalse
            If (.IdEmpenho <> IdEmpenho) Then Return vbFalse
            If (.NmIdCliente <> NmIdCliente) Then Return vbFalse
            If (.NoChecksumPAF <> NoChecksumPAF) Then Return vbFalse
            If (.NoContadorCupomFiscal <> NoContadorCupomFiscal) Then Return vbFalse
            If (.NoCupomFiscal <> NoCupomFiscal) Then Return vbFalse
            If (.NoImpressora <> NoImpressora) Then Return vbFalse
            If (.NoKm <> NoKm) Then Return vbFalse
            If (.NoNF <> NoNF) Then Return vbFalse
            If (.NoRequisicao <> NoRequisicao) Then Return vbFalse
            If (.QtContReducoes <> QtContReducoes) Then Return vbFalse
            If (.TpImpNf <> TpImpNf) Then Return vbFalse
            ' Decimals compare numerically, so a stored 2.50 equals an in-memory 2.5.
            If (.TxIss <> TxIss) Then Return vbFalse
            If (.VlBasCalIcms <> VlBasCalIcms) Then Return vbFalse
            If (.VlBasCalIss <> VlBasCalIss) Then Return vbFalse
            If (.VlCancelamentos <> VlCancelamentos) Then Return vbFalse
            If (.VlDesAcr <> VlDesAcr) Then Return vbFalse
            If (.VlDescontoCF <> VlDescontoCF) Then Return vbFalse
            If (.VlGTotal <> VlGTotal) Then Return vbFalse
            If (.VlIcms <> VlIcms) Then Return vbFalse
            If (.VlIsentas <> VlIsentas) Then Return vbFalse
            If (.VlIss <> VlIss) Then Return vbFalse
            If (.VlIssRetido <> VlIssRetido) Then Return vbFalse
            If (.VlNaoTributadoICMS <> VlNaoTributadoICMS) Then Return vbFalse
            If (.VlSubTrib <> VlSubTrib) Then Return vbFalse
            If (.VlTotal <> VlTotal) Then Return vbFalse
            If (.VlTotalLiquido <> VlTotalLiquido) Then Return vbFalse
            If (.VlTotProd <> VlTotProd) Then Return vbFalse
            If (.VlTotSer <> VlTotSer) Then Return vbFalse
            If (.NoKmAnterior <> NoKmAnterior) Then Return vbFalse
            If (.QtMediaKmPorLitro <> QtMediaKmPorLitro) Then Return vbFalse
            If (.CdCaixaOrigem <> CdCaixaOrigem) Then Return vbFalse
        End With
        ' Reached only when all compared properties match.
        Return vbTrue
    End Function
#End Region

#Region " Métodos Privados "
    ''' <summary>
    ''' Returns whatever the DAL's _consultarIdentificador yields for the current connection; the
    ''' DAL instance comes from the caller instead of being created here.
    ''' </summary>
    Private Function _consultarIdentificadorCupomFiscal(ByRef dal As ICupomFiscalDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException, so the
    ''' caller sees all problems at once; for example CdPessoaUsuaria 0 and NoImpressora 0 together
    ''' produce two entries, one per property name.
    ''' </summary>
    Private Sub _validar()
        Dim CupomFiscalDAL As ICupomFiscalDAL = FabricaDeDados.FabricarCupomFiscalDAL()
        Dim ExceptionValidacoes As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = vbFalse
        
        ' Returns before any rule is checked, so none of the checks below apply while
        ' IcSincronizando is True.
        If (Me.IcSincronizando) Then Exit Sub

        ' Checksum test for edits only: the value stored now must equal this object's NoCheckSum,
        ' which _consultar fills from the row; if the stored value has changed since then, the two
        ' differ and the update is refused.
        If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edAlterar) Then
            Dim nochecksumBD As Integer = CupomFiscalDAL._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, _
                                                                          Me.DtEmissao, Me.NoCupomFiscal, _
                                                                          Me.NoImpressora)
            ' The error is recorded under the NoCupomFiscal property name and does not stop the
            ' required-field checks that follow.
            If (nochecksumBD <> Me.NoCheckSum) Then
                ExceptionValidacoes.Add(New ExceptionValidacaoVO("NoCupomFiscal", _
                        String.Format("Esta alteração não é permitido pois o registro esta desatualizado '{0}'", _
                                      "Obtenha uma nova pesquisa antes de alteralo")))
                icErro = vbTrue
            End If
        End If

        ' The required-value checks use the same missing markers as _consultar: 0 for the numeric
        ' keys and Date.MinValue for DtEmissao.
        If (CdPessoaUsuaria = 0) Then
            ExceptionValidacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", _
                                          String.Format("Obrigatório")))
            icErro = vbTrue
        End If
        If (NoCupomFiscal = 0) Then
            ExceptionValidacoes.Add(New ExceptionValidacaoVO("NoCupomFiscal", _
                                          String.Format("Obrigatório")))
            icErro = vbTrue
        End If
        If (DtEmissao = Date.MinValue) Then
            ExceptionValidacoes.Add(New ExceptionValidacaoVO("DtEmissao", _
                                          String.Format("Obrigatório")))
            icErro = vbTrue
        End If
        If (NoImpressora = 0) Then
            ExceptionValidacoes.Add(New ExceptionValidacaoVO("NoImpressora", _
                                          String.Format("Obrigatório")))
            icErro = vbTrue
        End If

        ' The message includes NoCupomFiscal, which shows 0 when that property itself failed the
        ' check.
        If (icErro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da CupomFiscal {0}", NoCupomFiscal.ToString), Nothing, ExceptionValidacoes)
        End If
    End Sub
#End Region

End Class
