' Holds one line of an outgoing fiscal note: its quantities, prices, tax rates and tax amounts,
' along with the stock-movement and Abastecimento codes tied to it. The three loading routines
' read one row through the item DAL, write each column through the property setters, and then
' clear the dirty flag those setters raised. _salvar chooses insert or update from NoEdicaoObjeto,
' or from an existence check when neither mode is set, and both paths run _validar before touching
' the database. The update path writes only when a clone reloaded from the database differs from
' this instance in the compared fields. Inserting or updating can also create a stock movement
' through KardexBO, and deleting removes that movement after the item row; product, barcode and
' Abastecimento objects are created on demand and cached in private fields.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Instances can only be created inside this assembly, because the constructor is Friend. Every
''' load, save, delete and child lookup goes through the BancoDeDados given to the constructor or to
''' DefinirBDados, so one of them must have been called first.
''' </summary>
Public Class ItemNotaSaidaBO
    ''' <summary>
    ''' Backing fields for the item's properties. _cdPessoa, _cdVeiculo and _noKm are not filled by
    ''' any loading routine and are not reset by Limpar, so they keep whatever a caller last
    ''' assigned, even across a reload.
    ''' </summary>
    Private _cdAbastecimento As Integer, _cdPessoa As Integer, _cdVeiculo As String, _noKm As Long, _cdCfopItem As String, _cdTipoVenda As Integer
    ''' <summary>
    ''' Most of these mirror a column read in _consultar. The PIS and Cofins base, rate and amount
    ''' fields (_vlBaseCalculoPIS through _vlCofins) are typed String, so reader values are
    ''' converted to text when assigned, and Limpar clears them to String.Empty rather than zero.
    ''' _noAndamentoEntrega is also a String, so the numeric 0 it receives in Limpar and on a null
    ''' column is stored as the text "0".
    ''' </summary>
    Private _cdCompCFOP As String, _cdKardex As Integer, _cdPessoaUsuaria As Integer, _cdProduto As Integer, _CdGrupoProdutoTef As Integer, _cdTipoNF As Integer, _cdCaixa As Integer, _icFazerEntrega As Boolean, _icParaViagem As Boolean, _icSincronizado As Boolean, _noChecksumPAF As Integer, _noCstPisCofins As Integer, _noItem As Integer, _noNaturezaReceita As Integer, _noNota As Integer, _noSitTributaria As String, _noTribIcms As String, _qtUnidade As Decimal, _VlSomaItem As Decimal, _txAliquotaEstadual As Decimal, _txAliquotaFederal As Decimal, _txAliquotaMunicipal As Decimal, _txBaseCalculo As Decimal, _txIcms As Decimal, _txIPIItem As Decimal, _vlAcrescimoItem As Decimal, _vlBaseCalculoIcmsStAnterior As Decimal, _vlBCCofins As Decimal, _vlBCIcmsItem As Decimal, _vlBCIcmsSTItem As Decimal, _vlBCPis As Decimal, _vlDescontoItem As Decimal, _vlIcmsItem As Decimal, _vlIcmsStAnterior As Decimal, _vlIcmsSTItem As Decimal, _vlIPIItem As Decimal, _vlOutrasDespesasItem As Decimal, _vlUnitTabela As Decimal, _vlUnitVenda As Decimal, _nmProduto As String, _cdUnidade As String, _dsClassificacaoFiscal As String, _noCstSaida As String, _vlBaseCalculoPIS As String, _txAliquotaPIS As String, _vlPIS As String, _vlBaseCalculoCofins As String, _txAliquotaCofins As String, _vlCofins As String, _icDestacarIcmsST As Boolean, _noTipo As Integer, _noAndamentoVenda As Integer, _dsObservacao As String, _dtEmissao As DateTime, _dtVencimento As DateTime, _hrEmissao As String, _noAndamentoEntrega As String, _vlFrete As Decimal, _vlEntrega As Decimal, _vlTotalItem As Decimal, _NoSenhaChamadaCliente As Integer, _vlComissao As Decimal, _icNaoAlterarDadosComBaseNoCadastroDoProduto As Boolean, _idEmpenho As String, _cdTipoNFFaturamento As Integer, _noNotaFaturamento As Integer, _cEAN As String, _qtLitros As Decimal
    ''' <summary>
    ''' These three values are copied by _clonarObjeto and compared by _objetoEIgual, so changing
    ''' any one of them alone is enough to make _alterar write. _cdFonteIncidenciaImposto is a
    ''' Decimal, and a null column loads it as Decimal.Zero.
    ''' </summary>
    Private _vlFederalSeProdutoNacional As Decimal, _vlEstadualSeProdutoNacional As Decimal, _cdFonteIncidenciaImposto As Decimal
    ''' <summary>
    ''' Row version read from the No_CheckSum column by every loading routine. On an update,
    ''' _validar asks the DAL for the value currently stored under the same key and rejects the save
    ''' when the two differ. An object must therefore be reloaded after the row changes elsewhere
    ''' before it can be saved again.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode set by the caller. InsercaoDeRegistro sends _salvar straight to _incluir.
    ''' AtualizacaoDeRegistro sends it to _alterar and turns on the checksum check in _validar. Any
    ''' other value makes _salvar ask the DAL whether the row exists and choose the path from the
    ''' answer.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips every check, including the checksum.
    ''' _incluirKardex passes the same flag on to the KardexBO it creates.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database context used by every DAL call made here and passed to each child business object
    ''' built here. Cached children keep the reference they were given when they were created.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. The change-checking setters raise it, and each loading routine clears it only
    ''' after it has finished without error. FoiAtualizado exposes it; Limpar does not reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Cached related objects. The Obter methods create them on first use and reuse them while
    ''' their key properties still match this item. A failed load through one of them sets it back
    ''' to Nothing, so the next call builds a fresh one.
    ''' </summary>
    Private _ProdutoBO As ProdutoBO
    Private _EAN13BO As EAN13BO
    ''' <summary>
    ''' Holds the last barcode returned by ObterGTIN; nothing else writes it.
    ''' </summary>
    Private _cdCodBarras As String
    Private _AbastecimentoBO As AbastecimentoBO


    ''' <summary>
    ''' Only stores the database reference; nothing is loaded here. Every field starts at its type
    ''' default until a setter, Limpar or one of the loading routines fills it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Key of the linked Abastecimento record; zero means none. When it is above zero, _incluir
    ''' copies the movement code from that record instead of creating a movement, and _alterar never
    ''' creates one. Its value is compared in _objetoEIgual.
    ''' </summary>
    Public Property CdAbastecimento() As Integer
        Get
            CdAbastecimento = _cdAbastecimento
        End Get
        Set(ByVal Value As Integer)
            ' Setters of this shape compare the values before assigning and raise the dirty flag
            ' only on a real change. Assigning the value already held, as happens when an
            ' unchanged row is reloaded, leaves the flag as it was.
            If _cdAbastecimento <> Value Then
                _cdAbastecimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Not read by any loading routine, not cleared by Limpar and not compared in _objetoEIgual. In
    ''' the shown code it is only read into a local variable in _excluir.
    ''' </summary>
    Public Property CdPessoa() As Integer
        Get
            CdPessoa = _cdPessoa
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoa <> Value Then
                _cdPessoa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' String setters use VB's &lt;&gt; operator, which treats Nothing and String.Empty as equal.
    ''' Replacing Nothing with an empty string therefore does not mark the object dirty, and the
    ''' reverse does not either.
    ''' </summary>
    Public Property CdVeiculo() As String
        Get
            CdVeiculo = _cdVeiculo
        End Get
        Set(ByVal Value As String)
            If _cdVeiculo <> Value Then
                _cdVeiculo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other tracked properties, this setter raises the dirty flag on every assignment,
    ''' even when the new value equals the old one.
    ''' </summary>
    Public Property NoKm() As Long
        Get
            NoKm = _noKm
        End Get
        Set(ByVal Value As Long)
            _noKm = Value
            _icFoiAtualizado = True
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual. A null column loads it as String.Empty, which compares equal to
    ''' Nothing under VB string rules.
    ''' </summary>
    Public Property CdCfopItem() As String
        Get
            CdCfopItem = _cdCfopItem
        End Get
        Set(ByVal Value As String)
            If _cdCfopItem <> Value Then
                _cdCfopItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Cleared by Limpar but never filled by a loading routine or compared, so any value it holds
    ''' comes from the caller.
    ''' </summary>
    Public Property CdTipoVenda() As Integer
        Get
            CdTipoVenda = _cdTipoVenda
        End Get
        Set(ByVal Value As Integer)
            If _cdTipoVenda <> Value Then
                _cdTipoVenda = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual, so changing it alone is enough to make _alterar send the update.
    ''' </summary>
    Public Property CdCompCFOP() As String
        Get
            CdCompCFOP = _cdCompCFOP
        End Get
        Set(ByVal Value As String)
            If _cdCompCFOP <> Value Then
                _cdCompCFOP = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Code of the stock movement tied to this item; zero means there is none yet. _incluir and
    ''' _alterar create a movement only while it is zero and QtUnidade is positive, and the code
    ''' they get back is written here before the DAL saves the object.
    ''' </summary>
    Public Property CdKardex() As Integer
        Get
            CdKardex = _cdKardex
        End Get
        Set(ByVal Value As Integer)
            If _cdKardex <> Value Then
                _cdKardex = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' One of the four key parts, with CdTipoNF, NoItem and NoNota, that _consultar, _existe,
    ''' _excluir and the checksum lookup send to the DAL. _validar rejects zero, and the child
    ''' lookups refuse to run without it.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            CdPessoaUsuaria = _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Required by _validar and by ObterProdutoBO and ObterEAN13BO. Together with the note key it
    ''' also selects the row in _consultarItemComBaseNoProduto, which passes zero for NoItem.
    ''' </summary>
    Public Property CdProduto() As Integer
        Get
            CdProduto = _cdProduto
        End Get
        Set(ByVal Value As Integer)
            If _cdProduto <> Value Then
                _cdProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	
	''' <summary>
	''' Loaded by _consultar and by the Abastecimento-based query but not by the product-based one.
	''' It is not compared, so changing it alone does not trigger a write in _alterar.
	''' </summary>
	Public Property CdGrupoProdutoTef() As Integer
		Get
			CdGrupoProdutoTef = _CdGrupoProdutoTef
		End Get
		Set(ByVal Value As Integer)
			If _CdGrupoProdutoTef <> Value Then
				_CdGrupoProdutoTef = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property

    ''' <summary>
    ''' Key part; a zero value makes _consultar and the two alternative queries throw before any
    ''' database access.
    ''' </summary>
    Public Property CdTipoNF() As Integer
        Get
            CdTipoNF = _cdTipoNF
        End Get
        Set(ByVal Value As Integer)
            If _cdTipoNF <> Value Then
                _cdTipoNF = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' The only property outside the sync and bookkeeping group whose setter neither compares
    ''' values nor raises the dirty flag. Limpar resets it, but no query fills it and _objetoEIgual
    ''' ignores it.
    ''' </summary>
    Public Property CdCaixa() As Integer
        Get
            CdCaixa = _cdCaixa
        End Get
        Set(ByVal Value As Integer)
            _cdCaixa = Value
        End Set
    End Property


    ''' <summary>
    ''' Filled only by _consultar and the Abastecimento-based query, and a null column gives False.
    ''' It is not part of the change comparison.
    ''' </summary>
    Public Property IcFazerEntrega() As Boolean
        Get
            IcFazerEntrega = _icFazerEntrega
        End Get
        Set(ByVal Value As Boolean)
            If _icFazerEntrega <> Value Then
                _icFazerEntrega = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same load and comparison rules as IcFazerEntrega: two of the queries read it, and _alterar
    ''' ignores it when deciding whether to write.
    ''' </summary>
    Public Property IcParaViagem() As Boolean
        Get
            IcParaViagem = _icParaViagem
        End Get
        Set(ByVal Value As Boolean)
            If _icParaViagem <> Value Then
                _icParaViagem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual, so flipping it alone makes _alterar write. A null column loads as
    ''' False.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            IcSincronizado = _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Only the product-based query reads the No_ChecksumPAF column. Because _consultar leaves this
    ''' field alone, the clone built in _registroFoiAlterado keeps the copied value, and this field
    ''' never produces a difference there.
    ''' </summary>
    Public Property NoChecksumPAF() As Integer
        Get
            NoChecksumPAF = _noChecksumPAF
        End Get
        Set(ByVal Value As Integer)
            If _noChecksumPAF <> Value Then
                _noChecksumPAF = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual. A null column loads as 0.
    ''' </summary>
    Public Property NoCstPisCofins() As Integer
        Get
            NoCstPisCofins = _noCstPisCofins
        End Get
        Set(ByVal Value As Integer)
            If _noCstPisCofins <> Value Then
                _noCstPisCofins = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Key part. The product-based and Abastecimento-based queries send zero for it and then take
    ''' the item number from the row they find, so after either of them it identifies the matched
    ''' line.
    ''' </summary>
    Public Property NoItem() As Integer
        Get
            NoItem = _noItem
        End Get
        Set(ByVal Value As Integer)
            If _noItem <> Value Then
                _noItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual and copied by _clonarObjeto. A null column loads as 0.
    ''' </summary>
    Public Property NoNaturezaReceita() As Integer
        Get
            NoNaturezaReceita = _noNaturezaReceita
        End Get
        Set(ByVal Value As Integer)
            If _noNaturezaReceita <> Value Then
                _noNaturezaReceita = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Key part, and also the number shown in the message of the ErroValidacaoException thrown by
    ''' _validar.
    ''' </summary>
    Public Property NoNota() As Integer
        Get
            NoNota = _noNota
        End Get
        Set(ByVal Value As Integer)
            If _noNota <> Value Then
                _noNota = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual. A null column loads as String.Empty.
    ''' </summary>
    Public Property NoSitTributaria() As String
        Get
            NoSitTributaria = _noSitTributaria
        End Get
        Set(ByVal Value As String)
            If _noSitTributaria <> Value Then
                _noSitTributaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTribIcms() As String
        Get
            NoTribIcms = _noTribIcms
        End Get
        Set(ByVal Value As String)
            If _noTribIcms <> Value Then
                _noTribIcms = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A stock movement is created only when this is above zero. When CdOperacao is 96 or 97 it
    ''' must be exactly 1: for example, QtUnidade 2 with CdOperacao 97 fails validation, while 1
    ''' passes. It is also sent as the quantity of the created movement.
    ''' </summary>
    Public Property QtUnidade() As Decimal
        Get
            QtUnidade = _qtUnidade
        End Get
        Set(ByVal Value As Decimal)
            If _qtUnidade <> Value Then
                _qtUnidade = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Cleared by Limpar but not loaded or compared, so _alterar does not notice a change to it
    ''' alone.
    ''' </summary>
    Public Property VlSomaItem() As Decimal
        Get
            VlSomaItem = _VlSomaItem
        End Get
        Set(ByVal Value As Decimal)
            If _VlSomaItem <> Value Then
                _VlSomaItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' The three rate properties are compared in _objetoEIgual, and each loads as Decimal.Zero from
    ''' a null column.
    ''' </summary>
    Public Property TxAliquotaEstadual() As Decimal
        Get
            TxAliquotaEstadual = _txAliquotaEstadual
        End Get
        Set(ByVal Value As Decimal)
            If _txAliquotaEstadual <> Value Then
                _txAliquotaEstadual = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property TxAliquotaFederal() As Decimal
        Get
            TxAliquotaFederal = _txAliquotaFederal
        End Get
        Set(ByVal Value As Decimal)
            If _txAliquotaFederal <> Value Then
                _txAliquotaFederal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property TxAliquotaMunicipal() As Decimal
        Get
            TxAliquotaMunicipal = _txAliquotaMunicipal
        End Get
        Set(ByVal Value As Decimal)
            If _txAliquotaMunicipal <> Value Then
                _txAliquotaMunicipal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual; changing it alone is enough for _alterar to write.
    ''' </summary>
    Public Property TxBaseCalculo() As Decimal
        Get
            TxBaseCalculo = _txBaseCalculo
        End Get
        Set(ByVal Value As Decimal)
            If _txBaseCalculo <> Value Then
                _txBaseCalculo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property TxIcms() As Decimal
        Get
            TxIcms = _txIcms
        End Get
        Set(ByVal Value As Decimal)
            If _txIcms <> Value Then
                _txIcms = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual, as is its companion amount VlIPIItem.
    ''' </summary>
    Public Property TxIPIItem() As Decimal
        Get
            TxIPIItem = _txIPIItem
        End Get
        Set(ByVal Value As Decimal)
            If _txIPIItem <> Value Then
                _txIPIItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlAcrescimoItem() As Decimal
        Get
            VlAcrescimoItem = _vlAcrescimoItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlAcrescimoItem <> Value Then
                _vlAcrescimoItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual together with VlIcmsStAnterior. Both load as zero when the column
    ''' is null.
    ''' </summary>
    Public Property VlBaseCalculoIcmsStAnterior() As Decimal
        Get
            VlBaseCalculoIcmsStAnterior = _vlBaseCalculoIcmsStAnterior
        End Get
        Set(ByVal Value As Decimal)
            If _vlBaseCalculoIcmsStAnterior <> Value Then
                _vlBaseCalculoIcmsStAnterior = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' The Decimal base properties (VlBCCofins, VlBCPis and the ICMS bases) are the ones compared
    ''' for change detection. The String-typed PIS and Cofins properties further down are not
    ''' compared.
    ''' </summary>
    Public Property VlBCCofins() As Decimal
        Get
            VlBCCofins = _vlBCCofins
        End Get
        Set(ByVal Value As Decimal)
            If _vlBCCofins <> Value Then
                _vlBCCofins = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlBCIcmsItem() As Decimal
        Get
            VlBCIcmsItem = _vlBCIcmsItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlBCIcmsItem <> Value Then
                _vlBCIcmsItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlBCIcmsSTItem() As Decimal
        Get
            VlBCIcmsSTItem = _vlBCIcmsSTItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlBCIcmsSTItem <> Value Then
                _vlBCIcmsSTItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlBCPis() As Decimal
        Get
            VlBCPis = _vlBCPis
        End Get
        Set(ByVal Value As Decimal)
            If _vlBCPis <> Value Then
                _vlBCPis = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual, as is VlAcrescimoItem.
    ''' </summary>
    Public Property VlDescontoItem() As Decimal
        Get
            VlDescontoItem = _vlDescontoItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlDescontoItem <> Value Then
                _vlDescontoItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlIcmsItem() As Decimal
        Get
            VlIcmsItem = _vlIcmsItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlIcmsItem <> Value Then
                _vlIcmsItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlIcmsStAnterior() As Decimal
        Get
            VlIcmsStAnterior = _vlIcmsStAnterior
        End Get
        Set(ByVal Value As Decimal)
            If _vlIcmsStAnterior <> Value Then
                _vlIcmsStAnterior = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlIcmsSTItem() As Decimal
        Get
            VlIcmsSTItem = _vlIcmsSTItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlIcmsSTItem <> Value Then
                _vlIcmsSTItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlIPIItem() As Decimal
        Get
            VlIPIItem = _vlIPIItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlIPIItem <> Value Then
                _vlIPIItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlOutrasDespesasItem() As Decimal
        Get
            VlOutrasDespesasItem = _vlOutrasDespesasItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlOutrasDespesasItem <> Value Then
                _vlOutrasDespesasItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual, alongside VlUnitVenda.
    ''' </summary>
    Public Property VlUnitTabela() As Decimal
        Get
            VlUnitTabela = _vlUnitTabela
        End Get
        Set(ByVal Value As Decimal)
            If _vlUnitTabela <> Value Then
                _vlUnitTabela = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compared in _objetoEIgual, and also passed as the unit value of any stock movement created
    ''' in _incluirKardex.
    ''' </summary>
    Public Property VlUnitVenda() As Decimal
        Get
            VlUnitVenda = _vlUnitVenda
        End Get
        Set(ByVal Value As Decimal)
            If _vlUnitVenda <> Value Then
                _vlUnitVenda = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Loaded by all three queries but not compared, so renaming the product on the item alone does
    ''' not make _alterar write.
    ''' </summary>
    Public Property NmProduto() As String
        Get
            NmProduto = _nmProduto
        End Get
        Set(ByVal Value As String)
            If _nmProduto <> Value Then
                _nmProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Loaded by all three queries and cleared by Limpar. It is not compared in _objetoEIgual.
    ''' </summary>
    Public Property CdUnidade() As String
        Get
            CdUnidade = _cdUnidade
        End Get
        Set(ByVal Value As String)
            If _cdUnidade <> Value Then
                _cdUnidade = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DsClassificacaoFiscal() As String
        Get
            DsClassificacaoFiscal = _dsClassificacaoFiscal
        End Get
        Set(ByVal Value As String)
            If _dsClassificacaoFiscal <> Value Then
                _dsClassificacaoFiscal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Loaded by all three queries but not compared; a null column gives String.Empty.
    ''' </summary>
    Public Property NoCstSaida() As String
        Get
            NoCstSaida = _noCstSaida
        End Get
        Set(ByVal Value As String)
            If _noCstSaida <> Value Then
                _noCstSaida = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Stored as String, so the reader value is converted to text. This property and the other five
    ''' String-typed PIS and Cofins properties are not compared, so changes to them alone do not
    ''' trigger an update.
    ''' </summary>
    Public Property VlBaseCalculoPIS() As String
        Get
            VlBaseCalculoPIS = _vlBaseCalculoPIS
        End Get
        Set(ByVal Value As String)
            If _vlBaseCalculoPIS <> Value Then
                _vlBaseCalculoPIS = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property TxAliquotaPIS() As String
        Get
            TxAliquotaPIS = _txAliquotaPIS
        End Get
        Set(ByVal Value As String)
            If _txAliquotaPIS <> Value Then
                _txAliquotaPIS = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlPIS() As String
        Get
            VlPIS = _vlPIS
        End Get
        Set(ByVal Value As String)
            If _vlPIS <> Value Then
                _vlPIS = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlBaseCalculoCofins() As String
        Get
            VlBaseCalculoCofins = _vlBaseCalculoCofins
        End Get
        Set(ByVal Value As String)
            If _vlBaseCalculoCofins <> Value Then
                _vlBaseCalculoCofins = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property TxAliquotaCofins() As String
        Get
            TxAliquotaCofins = _txAliquotaCofins
        End Get
        Set(ByVal Value As String)
            If _txAliquotaCofins <> Value Then
                _txAliquotaCofins = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlCofins() As String
        Get
            VlCofins = _vlCofins
        End Get
        Set(ByVal Value As String)
            If _vlCofins <> Value Then
                _vlCofins = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Loaded by all three queries as False when null. It is not part of the change comparison.
    ''' </summary>
    Public Property IcDestacarIcmsST() As Boolean
        Get
            IcDestacarIcmsST = _icDestacarIcmsST
        End Get
        Set(ByVal Value As Boolean)
            If _icDestacarIcmsST <> Value Then
                _icDestacarIcmsST = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Loaded by all three queries, not compared.
    ''' </summary>
    Public Property NoTipo() As Integer
        Get
            NoTipo = _noTipo
        End Get
        Set(ByVal Value As Integer)
            If _noTipo <> Value Then
                _noTipo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Cleared by Limpar but not read by any query and not compared.
    ''' </summary>
    Public Property NoAndamentoVenda() As Integer
        Get
            NoAndamentoVenda = _noAndamentoVenda
        End Get
        Set(ByVal Value As Integer)
            If _noAndamentoVenda <> Value Then
                _noAndamentoVenda = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual using VB string rules, so a Nothing value and an empty observation
    ''' count as equal.
    ''' </summary>
    Public Property DsObservacao() As String
        Get
            DsObservacao = _dsObservacao
        End Get
        Set(ByVal Value As String)
            If _dsObservacao <> Value Then
                _dsObservacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' A null column assigns Nothing, which for DateTime is DateTime.MinValue. Only _consultar and
    ''' the Abastecimento-based query read it, and it is not compared.
    ''' </summary>
    Public Property DtEmissao() As DateTime
        Get
            DtEmissao = _dtEmissao
        End Get
        Set(ByVal Value As DateTime)
            If _dtEmissao <> Value Then
                _dtEmissao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Same load rule as DtEmissao: a null column gives DateTime.MinValue. It is not compared.
    ''' </summary>
    Public Property DtVencimento() As DateTime
        Get
            DtVencimento = _dtVencimento
        End Get
        Set(ByVal Value As DateTime)
            If _dtVencimento <> Value Then
                _dtVencimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Kept as text rather than as part of DtEmissao. Only _consultar and the Abastecimento-based
    ''' query load it, and a null column gives String.Empty.
    ''' </summary>
    Public Property HrEmissao() As String
        Get
            HrEmissao = _hrEmissao
        End Get
        Set(ByVal Value As String)
            If _hrEmissao <> Value Then
                _hrEmissao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' String property that receives the numeric 0 from Limpar and from a null column; VB converts
    ''' that to "0", so an absent value reads back as "0" rather than empty.
    ''' </summary>
    Public Property NoAndamentoEntrega() As String
        Get
            NoAndamentoEntrega = _noAndamentoEntrega
        End Get
        Set(ByVal Value As String)
            If _noAndamentoEntrega <> Value Then
                _noAndamentoEntrega = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' VlFrete and VlEntrega are loaded only by _consultar and the Abastecimento-based query, and
    ''' neither is compared.
    ''' </summary>
    Public Property VlFrete() As Decimal
        Get
            VlFrete = _vlFrete
        End Get
        Set(ByVal Value As Decimal)
            If _vlFrete <> Value Then
                _vlFrete = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlEntrega() As Decimal
        Get
            VlEntrega = _vlEntrega
        End Get
        Set(ByVal Value As Decimal)
            If _vlEntrega <> Value Then
                _vlEntrega = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded by all three queries but not compared, so a changed total alone does not reach the
    ''' database through _alterar.
    ''' </summary>
    Public Property VlTotalItem() As Decimal
        Get
            VlTotalItem = _vlTotalItem
        End Get
        Set(ByVal Value As Decimal)
            If _vlTotalItem <> Value Then
                _vlTotalItem = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Loaded only by _consultar and the Abastecimento-based query, and not compared.
    ''' </summary>
    Public Property NoSenhaChamadaCliente() As Integer
        Get
            NoSenhaChamadaCliente = _NoSenhaChamadaCliente
        End Get
        Set(ByVal Value As Integer)
            If _NoSenhaChamadaCliente <> Value Then
                _NoSenhaChamadaCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual, so a new commission value alone triggers the write.
    ''' </summary>
    Public Property VlComissao() As Decimal
        Get
            VlComissao = _vlComissao
        End Get
        Set(ByVal Value As Decimal)
            If _vlComissao <> Value Then
                _vlComissao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Cleared by Limpar. The shown code never loads or compares it.
    ''' </summary>
    Public Property IcNaoAlterarDadosComBaseNoCadastroDoProduto() As Boolean
        Get
            IcNaoAlterarDadosComBaseNoCadastroDoProduto = _icNaoAlterarDadosComBaseNoCadastroDoProduto
        End Get
        Set(ByVal Value As Boolean)
            If _icNaoAlterarDadosComBaseNoCadastroDoProduto <> Value Then
                _icNaoAlterarDadosComBaseNoCadastroDoProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Not cleared by Limpar, not loaded and not compared, so its value comes from the caller
    ''' alone.
    ''' </summary>
    Public Property IdEmpenho() As String
        Get
            IdEmpenho = _idEmpenho
        End Get
        Set(ByVal Value As String)
            If _idEmpenho <> Value Then
                _idEmpenho = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Compared in _objetoEIgual together with NoNotaFaturamento.
    ''' </summary>
    Public Property CdTipoNFFaturamento() As Integer
        Get
            CdTipoNFFaturamento = _cdTipoNFFaturamento
        End Get
        Set(ByVal Value As Integer)
            If _cdTipoNFFaturamento <> Value Then
                _cdTipoNFFaturamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoNotaFaturamento() As Integer
        Get
            NoNotaFaturamento = _noNotaFaturamento
        End Get
        Set(ByVal Value As Integer)
            If _noNotaFaturamento <> Value Then
                _noNotaFaturamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    
	''' <summary>
	''' Barcode text that ObterProdutoPeloEAN13 requires to be non-empty; a Nothing value also fails
	''' that check. Limpar clears it, and no query fills it.
	''' </summary>
	Public Property cEAN() As String
		Get
			cEAN = _cEAN
		End Get
		Set(ByVal Value As String)
			If _cEAN <> Value Then
				_cEAN = Value
				_icFoiAtualizado = True
			End If
		End Set
	End Property
    ''' <summary>
    ''' Cleared by Limpar, not loaded and not compared.
    ''' </summary>
    Public Property QtLitros() As Decimal
        Get
            QtLitros = _qtLitros
        End Get
        Set(ByVal Value As Decimal)
            If _qtLitros <> Value Then
                _qtLitros = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Compared in _objetoEIgual, but only _consultar fills it; the other two queries leave it
    ''' unchanged.
    ''' </summary>
    Public Property VlFederalSeProdutoNacional() As Decimal
        Get
            VlFederalSeProdutoNacional = _vlFederalSeProdutoNacional
        End Get
        Set(ByVal Value As Decimal)
            If _vlFederalSeProdutoNacional <> Value Then
                _vlFederalSeProdutoNacional = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rule as VlFederalSeProdutoNacional: compared, and filled only by _consultar.
    ''' </summary>
    Public Property VlEstadualSeProdutoNacional() As Decimal
        Get
            VlEstadualSeProdutoNacional = _vlEstadualSeProdutoNacional
        End Get
        Set(ByVal Value As Decimal)
            If _vlEstadualSeProdutoNacional <> Value Then
                _vlEstadualSeProdutoNacional = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compared in _objetoEIgual and filled only by _consultar, which loads Decimal.Zero from a
    ''' null column.
    ''' </summary>
    Public Property CdFonteIncidenciaImposto() As Decimal
        Get
            CdFonteIncidenciaImposto = _cdFonteIncidenciaImposto
        End Get
        Set(ByVal Value As Decimal)
            If _cdFonteIncidenciaImposto <> Value Then
                _cdFonteIncidenciaImposto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Plain setter with no dirty flag, so loading a new checksum never marks the object as edited.
    ''' _validar compares this value with the stored one on updates.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            NoCheckSum = _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Plain setter with no dirty flag. It drives the branch taken in _salvar and whether _validar
    ''' runs the checksum check.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            NoEdicaoObjeto = _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property


    ''' <summary>
    ''' Plain setter with no dirty flag. While True, validation is skipped entirely and the flag is
    ''' passed on to a created stock movement.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            IcSincronizando = _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property


    ''' <summary>
    ''' Read-only access to the shared database context. It is replaced only through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property
	
    ''' <summary>
    ''' Writes the backing fields directly, so no setter runs and the dirty flag is neither raised
    ''' nor cleared. CdPessoa, CdVeiculo, NoKm, IdEmpenho, CdOperacao, CdUFCliente, the edit mode,
    ''' the sync flag, the database context and the cached child objects keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdAbastecimento = 0
        _cdCfopItem = String.Empty
        _cdTipoVenda = 0
        _cdCompCFOP = String.Empty
        _cdKardex = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _cdTipoNF = 0
        _cdCaixa = 0
        _icSincronizado = False
        _noChecksumPAF = 0
        _noCstPisCofins = 0
        _noItem = 0
        _noNaturezaReceita = 0
        _noNota = 0
        _noSitTributaria = String.Empty
        _noTribIcms = String.Empty
        _qtUnidade = 0
        _txAliquotaEstadual = 0
        _txAliquotaFederal = 0
        _txAliquotaMunicipal = 0
        _txBaseCalculo = 0
        _txIcms = 0
        _txIPIItem = 0
        _vlAcrescimoItem = 0
        _vlBaseCalculoIcmsStAnterior = 0
        _vlBCCofins = 0
        _vlBCIcmsItem = 0
        _vlBCIcmsSTItem = 0
        _vlBCPis = 0
        _vlDescontoItem = 0
        _vlIcmsItem = 0
        _vlIcmsStAnterior = 0
        _vlIcmsSTItem = 0
        _vlIPIItem = 0
        _vlOutrasDespesasItem = 0
        _vlUnitTabela = 0
        _vlUnitVenda = 0
        _nmProduto = String.Empty
        _cdUnidade = String.Empty
        _dsClassificacaoFiscal = String.Empty
        _noCstSaida = String.Empty
        _vlBaseCalculoPIS = String.Empty
        _txAliquotaPIS = String.Empty
        _vlPIS = String.Empty
        _vlBaseCalculoCofins = String.Empty
        _txAliquotaCofins = String.Empty
        _vlCofins = String.Empty
        _icDestacarIcmsST = False
        _noTipo = 0
        _noAndamentoVenda = 0
        _dsObservacao = String.Empty
        _icFazerEntrega = False
        _icParaViagem = False
        ' Assigning Nothing to a DateTime stores DateTime.MinValue.
        _dtEmissao = Nothing
        _dtVencimento = Nothing
        _hrEmissao = String.Empty
        ' The field is a String, so this stores the text "0".
        _noAndamentoEntrega = 0
        _vlFrete = 0
        _vlEntrega = 0
        _vlTotalItem = 0
        _NoSenhaChamadaCliente = 0
        _VlSomaItem = 0
        _vlComissao = 0
        _icNaoAlterarDadosComBaseNoCadastroDoProduto = False
        _cdTipoNFFaturamento = 0
        _noNotaFaturamento = 0
        _CdGrupoProdutoTef = 0
        _cEAN = String.Empty
        _qtLitros = 0
        _vlFederalSeProdutoNacional = 0
        _vlEstadualSeProdutoNacional = 0
        _cdFonteIncidenciaImposto = 0
        ' The row version is cleared too, so an update attempted after Limpar fails the checksum
        ' test unless the stored value is also zero or the object is reloaded first.
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Reports whether any tracked setter changed a value since the last completed load. A new
    ''' instance starts at False.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the context for later calls. Cached child objects created earlier keep the
    ''' reference they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row identified by the four key parts into this instance through the property
    ''' setters, then clears the dirty flag.
    ''' </summary>
    Friend Sub _consultar()


        ' Throws when any of the four key parts is zero. For example, CdPessoaUsuaria 5, CdTipoNF
        ' 1, NoItem 0 and NoNota 100 throws here before the DAL is created.
        If (Not (Me.CdPessoaUsuaria <> 0) Or Not (Me.CdTipoNF <> 0) Or Not (Me.NoItem <> 0)) _
            OrElse Not (Me.NoNota <> 0) Then
            Throw New Exception("Erro na consulta da ItemNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()
        Dim dR As Common.DbDataReader = Nothing
        Try


            With ItemNotaSaidaDAL
                ' The last two arguments are the product and Abastecimento filters. Zero leaves
                ' them unused here, so the key alone selects the row.
                dR = ._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoItem, Me.NoNota, 0, 0)

                ' Only the first row is read. When no row matches, no property is changed and no
                ' error is raised, so the caller cannot tell a miss from a match with identical
                ' values.
                If dR.Read Then
                    If Not dR.Item("Cd_Abastecimento") Is System.DBNull.Value Then
                        Me.CdAbastecimento = dR.Item("Cd_Abastecimento")
                    Else
                        Me.CdAbastecimento = 0
                    End If
                    If Not dR.Item("Cd_CfopItem") Is System.DBNull.Value Then
                        Me.CdCfopItem = dR.Item("Cd_CfopItem")
                    Else
                        Me.CdCfopItem = String.Empty
                    End If
                    If Not dR.Item("Cd_CompCFOP") Is System.DBNull.Value Then
                        Me.CdCompCFOP = dR.Item("Cd_CompCFOP")
                    Else
                        Me.CdCompCFOP = String.Empty
                    End If
                    If Not dR.Item("Cd_Kardex") Is System.DBNull.Value Then
                        Me.CdKardex = dR.Item("Cd_Kardex")
                    Else
                        Me.CdKardex = 0
                    End If
                    If Not dR.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        Me.CdPessoaUsuaria = dR.Item("Cd_PessoaUsuaria")
                    Else
                        Me.CdPessoaUsuaria = 0
                    End If
                    If Not dR.Item("Cd_Produto") Is System.DBNull.Value Then
                        Me.CdProduto = dR.Item("Cd_Produto")
                    Else
                        Me.CdProduto = 0
                    End If
                    If Not dR.Item("Cd_GrupoProdutoTef") Is System.DBNull.Value Then
                        Me.CdGrupoProdutoTef = dR.Item("Cd_GrupoProdutoTef")
                    Else
                        Me.CdGrupoProdutoTef = 0
                    End If
                    If Not dR.Item("Cd_TipoNF") Is System.DBNull.Value Then
                        Me.CdTipoNF = dR.Item("Cd_TipoNF")
                    Else
                        Me.CdTipoNF = 0
                    End If
                    If Not dR.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        Me.IcSincronizado = dR.Item("Ic_Sincronizado")
                    Else
                        Me.IcSincronizado = False
                    End If
                    If Not dR.Item("No_CstPisCofins") Is System.DBNull.Value Then
                        Me.NoCstPisCofins = dR.Item("No_CstPisCofins")
                    Else
                        Me.NoCstPisCofins = 0
                    End If
                    If Not dR.Item("No_Item") Is System.DBNull.Value Then
                        Me.NoItem = dR.Item("No_Item")
                    Else
                        Me.NoItem = 0
                    End If
                    If Not dR.Item("No_NaturezaReceita") Is System.DBNull.Value Then
                        Me.NoNaturezaReceita = dR.Item("No_NaturezaReceita")
                    Else
                        Me.NoNaturezaReceita = 0
                    End If
                    If Not dR.Item("No_Nota") Is System.DBNull.Value Then
                        Me.NoNota = dR.Item("No_Nota")
                    Else
                        Me.NoNota = 0
                    End If
                    If Not dR.Item("No_SitTributaria") Is System.DBNull.Value Then
                        Me.NoSitTributaria = dR.Item("No_SitTributaria")
                    Else
                        Me.NoSitTributaria = String.Empty
                    End If
                    If Not dR.Item("No_TribIcms") Is System.DBNull.Value Then
                        Me.NoTribIcms = dR.Item("No_TribIcms")
                    Else
                        Me.NoTribIcms = String.Empty
                    End If
                    If Not dR.Item("Qt_Unidade") Is System.DBNull.Value Then
                        Me.QtUnidade = dR.Item("Qt_Unidade")
                    Else
                        Me.QtUnidade = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaEstadual") Is System.DBNull.Value Then
                        Me.TxAliquotaEstadual = dR.Item("Tx_AliquotaEstadual")
                    Else
                        Me.TxAliquotaEstadual = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaFederal") Is System.DBNull.Value Then
                        Me.TxAliquotaFederal = dR.Item("Tx_AliquotaFederal")
                    Else
                        Me.TxAliquotaFederal = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaMunicipal") Is System.DBNull.Value Then
                        Me.TxAliquotaMunicipal = dR.Item("Tx_AliquotaMunicipal")
                    Else
                        Me.TxAliquotaMunicipal = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_BaseCalculo") Is System.DBNull.Value Then
                        Me.TxBaseCalculo = dR.Item("Tx_BaseCalculo")
                    Else
                        Me.TxBaseCalculo = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_Icms") Is System.DBNull.Value Then
                        Me.TxIcms = dR.Item("Tx_Icms")
                    Else
                        Me.TxIcms = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_IPIItem") Is System.DBNull.Value Then
                        Me.TxIPIItem = dR.Item("Tx_IPIItem")
                    Else
                        Me.TxIPIItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_AcrescimoItem") Is System.DBNull.Value Then
                        Me.VlAcrescimoItem = dR.Item("Vl_AcrescimoItem")
                    Else
                        Me.VlAcrescimoItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BaseCalculoIcmsStAnterior") Is System.DBNull.Value Then
                        Me.VlBaseCalculoIcmsStAnterior = dR.Item("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        Me.VlBaseCalculoIcmsStAnterior = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCCofins") Is System.DBNull.Value Then
                        Me.VlBCCofins = dR.Item("Vl_BCCofins")
                    Else
                        Me.VlBCCofins = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCIcmsItem") Is System.DBNull.Value Then
                        Me.VlBCIcmsItem = dR.Item("Vl_BCIcmsItem")
                    Else
                        Me.VlBCIcmsItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCIcmsSTItem") Is System.DBNull.Value Then
                        Me.VlBCIcmsSTItem = dR.Item("Vl_BCIcmsSTItem")
                    Else
                        Me.VlBCIcmsSTItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCPis") Is System.DBNull.Value Then
                        Me.VlBCPis = dR.Item("Vl_BCPis")
                    Else
                        Me.VlBCPis = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_DescontoItem") Is System.DBNull.Value Then
                        Me.VlDescontoItem = dR.Item("Vl_DescontoItem")
                    Else
                        Me.VlDescontoItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsItem") Is System.DBNull.Value Then
                        Me.VlIcmsItem = dR.Item("Vl_IcmsItem")
                    Else
                        Me.VlIcmsItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsStAnterior") Is System.DBNull.Value Then
                        Me.VlIcmsStAnterior = dR.Item("Vl_IcmsStAnterior")
                    Else
                        Me.VlIcmsStAnterior = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsSTItem") Is System.DBNull.Value Then
                        Me.VlIcmsSTItem = dR.Item("Vl_IcmsSTItem")
                    Else
                        Me.VlIcmsSTItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IPIItem") Is System.DBNull.Value Then
                        Me.VlIPIItem = dR.Item("Vl_IPIItem")
                    Else
                        Me.VlIPIItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_OutrasDespesasItem") Is System.DBNull.Value Then
                        Me.VlOutrasDespesasItem = dR.Item("Vl_OutrasDespesasItem")
                    Else
                        Me.VlOutrasDespesasItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_UnitTabela") Is System.DBNull.Value Then
                        Me.VlUnitTabela = dR.Item("Vl_UnitTabela")
                    Else
                        Me.VlUnitTabela = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_UnitVenda") Is System.DBNull.Value Then
                        Me.VlUnitVenda = dR.Item("Vl_UnitVenda")
                    Else
                        Me.VlUnitVenda = Decimal.Zero
                    End If
                    If Not dR.Item("Nm_Produto") Is System.DBNull.Value Then
                        Me.NmProduto = dR.Item("Nm_Produto")
                    Else
                        Me.NmProduto = String.Empty
                    End If
                    If Not dR.Item("Cd_Unidade") Is System.DBNull.Value Then
                        Me.CdUnidade = dR.Item("Cd_Unidade")
                    Else
                        Me.CdUnidade = String.Empty
                    End If
                    If Not dR.Item("Ds_ClassificacaoFiscal") Is System.DBNull.Value Then
                        Me.DsClassificacaoFiscal = dR.Item("Ds_ClassificacaoFiscal")
                    Else
                        Me.DsClassificacaoFiscal = String.Empty
                    End If
                    If Not dR.Item("No_CstSaida") Is System.DBNull.Value Then
                        Me.NoCstSaida = dR.Item("No_CstSaida")
                    Else
                        Me.NoCstSaida = String.Empty
                    End If
                    If Not dR.Item("Vl_BaseCalculoPIS") Is System.DBNull.Value Then
                        Me.VlBaseCalculoPIS = dR.Item("Vl_BaseCalculoPIS")
                    Else
                        Me.VlBaseCalculoPIS = String.Empty
                    End If
                    If Not dR.Item("Tx_AliquotaPIS") Is System.DBNull.Value Then
                        Me.TxAliquotaPIS = dR.Item("Tx_AliquotaPIS")
                    Else
                        Me.TxAliquotaPIS = String.Empty
                    End If
                    If Not dR.Item("Vl_PIS") Is System.DBNull.Value Then
                        Me.VlPIS = dR.Item("Vl_PIS")
                    Else
                        Me.VlPIS = String.Empty
                    End If
                    If Not dR.Item("Vl_BaseCalculoCofins") Is System.DBNull.Value Then
                        Me.VlBaseCalculoCofins = dR.Item("Vl_BaseCalculoCofins")
                    Else
                        Me.VlBaseCalculoCofins = String.Empty
                    End If
                    If Not dR.Item("Tx_AliquotaCofins") Is System.DBNull.Value Then
                        Me.TxAliquotaCofins = dR.Item("Tx_AliquotaCofins")
                    Else
                        Me.TxAliquotaCofins = String.Empty
                    End If
                    If Not dR.Item("Vl_Cofins") Is System.DBNull.Value Then
                        Me.VlCofins = dR.Item("Vl_Cofins")
                    Else
                        Me.VlCofins = String.Empty
                    End If
                    If Not dR.Item("Ic_DestacarIcmsST") Is System.DBNull.Value Then
                        Me.IcDestacarIcmsST = dR.Item("Ic_DestacarIcmsST")
                    Else
                        Me.IcDestacarIcmsST = False
                    End If
                    If Not dR.Item("No_Tipo") Is System.DBNull.Value Then
                        Me.NoTipo = dR.Item("No_Tipo")
                    Else
                        Me.NoTipo = 0
                    End If
                    If Not dR.Item("Ds_Observacao") Is System.DBNull.Value Then
                        Me.DsObservacao = dR.Item("Ds_Observacao")
                    Else
                        Me.DsObservacao = String.Empty
                    End If
                    ' The two dates load as DateTime.MinValue when the column is null.
                    If Not dR.Item("Dt_Emissao") Is System.DBNull.Value Then
                        Me.DtEmissao = dR.Item("Dt_Emissao")
                    Else
                        Me.DtEmissao = Nothing
                    End If

                    If Not dR.Item("Dt_Vencimento") Is System.DBNull.Value Then
                        Me.DtVencimento = dR.Item("Dt_Vencimento")
                    Else
                        Me.DtVencimento = Nothing
                    End If
                    If Not dR.Item("Hr_Emissao") Is System.DBNull.Value Then
                        Me.HrEmissao = dR.Item("Hr_Emissao")
                    Else
                        Me.HrEmissao = String.Empty
                    End If
                    If Not dR.Item("Ic_FazerEntrega") Is System.DBNull.Value Then
                        Me.IcFazerEntrega = dR.Item("Ic_FazerEntrega")
                    Else
                        Me.IcFazerEntrega = False
                    End If
                    If Not dR.Item("Ic_ParaViagem") Is System.DBNull.Value Then
                        Me.IcParaViagem = dR.Item("Ic_ParaViagem")
                    Else
                        Me.IcParaViagem = False
                    End If
                    ' A null column puts the text "0" into this String property.
                    If Not dR.Item("No_AndamentoEntrega") Is System.DBNull.Value Then
                        Me.NoAndamentoEntrega = dR.Item("No_AndamentoEntrega")
                    Else
                        Me.NoAndamentoEntrega = 0
                    End If
                    If Not dR.Item("Vl_Frete") Is System.DBNull.Value Then
                        Me.VlFrete = dR.Item("Vl_Frete")
                    Else
                        Me.VlFrete = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_Entrega") Is System.DBNull.Value Then
                        Me.VlEntrega = dR.Item("Vl_Entrega")
                    Else
                        Me.VlEntrega = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_TotalItem") Is System.DBNull.Value Then
                        Me.VlTotalItem = dR.Item("Vl_TotalItem")
                    Else
                        Me.VlTotalItem = Decimal.Zero
                    End If
                    If Not dR.Item("No_SenhaChamadaCliente") Is System.DBNull.Value Then
                        Me.NoSenhaChamadaCliente = dR.Item("No_SenhaChamadaCliente")
                    Else
                        Me.NoSenhaChamadaCliente = 0
                    End If
                    If Not dR.Item("Vl_Comissao") Is System.DBNull.Value Then
                        Me.VlComissao = dR.Item("Vl_Comissao")
                    Else
                        Me.VlComissao = Decimal.Zero
                    End If
                    If Not dR.Item("Cd_TipoNFFaturamento") Is System.DBNull.Value Then
                        Me.CdTipoNFFaturamento = dR.Item("Cd_TipoNFFaturamento")
                    Else
                        Me.CdTipoNFFaturamento = 0
                    End If
                    If Not dR.Item("No_NotaFaturamento") Is System.DBNull.Value Then
                        Me.NoNotaFaturamento = dR.Item("No_NotaFaturamento")
                    Else
                        Me.NoNotaFaturamento = 0
                    End If
                    ' The next three columns are read only by this routine; the other two queries
                    ' leave these properties as they were.
                    If Not dR.Item("Vl_FederalSeProdutoNacional") Is System.DBNull.Value Then
                        Me.VlFederalSeProdutoNacional = dR.Item("Vl_FederalSeProdutoNacional")
                    Else
                        Me.VlFederalSeProdutoNacional = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_EstadualSeProdutoNacional") Is System.DBNull.Value Then
                        Me.VlEstadualSeProdutoNacional = dR.Item("Vl_EstadualSeProdutoNacional")
                    Else
                        Me.VlEstadualSeProdutoNacional = Decimal.Zero
                    End If
                    If Not dR.Item("Cd_FonteIncidenciaImposto") Is System.DBNull.Value Then
                        Me.CdFonteIncidenciaImposto = dR.Item("Cd_FonteIncidenciaImposto")
                    Else
                        Me.CdFonteIncidenciaImposto = Decimal.Zero
                    End If
                    If Not dR.Item("No_CheckSum") Is System.DBNull.Value Then
                        Me.NoCheckSum = dR.Item("No_CheckSum")
                    Else
                        Me.NoCheckSum = 0
                    End If
                End If
            End With

            ' Cleared only after every setter has run, since the setters above raise the flag as
            ' they assign. If the read throws, this line is skipped and the flag stays as the
            ' setters left it.
            _icFoiAtualizado = False
        Catch ex As Exception

            Throw ex
        Finally
            ' dR is still Nothing when the DAL call itself threw, so the check avoids a second
            ' exception while cleaning up.
            If Not dR Is Nothing Then
                dR.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Dispatches on NoEdicaoObjeto. With neither edit mode set, it queries existence by the four
    ''' key parts, and an existing row goes to _alterar, otherwise to _incluir. On that fallback
    ''' path the checksum check in _validar does not run, because the mode is not
    ''' AtualizacaoDeRegistro.
    ''' </summary>
    Friend Sub _salvar()
        Try

            If Me.NoEdicaoObjeto = TipoEdicao.InsercaoDeRegistro Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.AtualizacaoDeRegistro Then
                Me._alterar()

            Else
                ' Fallback when no edit mode was chosen: existence of the key decides between
                ' update and insert.
                Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()

                If ItemNotaSaidaDAL._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoItem, Me.NoNota) Then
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
    ''' Validates, settles the stock-movement code, and then inserts the row through the DAL, which
    ''' receives the whole object. The movement is settled first so that the inserted row already
    ''' carries its CdKardex.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try


            Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()

            ' Runs before any stock movement is created, so an invalid item leaves no movement
            ' behind.
            Me._validar()
            ' With an Abastecimento record linked, its movement code is copied as is, even when it
            ' is zero; the item never creates its own movement in that case.
            If Me.CdAbastecimento > 0 Then
                Me.CdKardex = Me._obterKardexNoAbastecimento()
            Else
                ' Example: CdKardex 0, QtUnidade 3 and CdOperacao 10 create a movement; the same
                ' item with CdOperacao 11 does not, and an item that already has a CdKardex keeps
                ' it.
                If Me.CdKardex = 0 AndAlso Me.QtUnidade > 0 Then
                    If Me._verificarSeDeveBaixarEstoque(Me.CdOperacao) Then
                        Me.CdKardex = Me._incluirKardex()
                    End If
                End If
            End If

            With ItemNotaSaidaDAL
                ' The DAL reads the values straight from this instance, so everything set above,
                ' including CdKardex, is what gets inserted.
                ._incluir(Me.BDados, Me)
            End With


        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first; a stale checksum or a missing key throws before the database is compared.
    ''' It then writes only when _registroFoiAlterado finds a difference, so an unchanged item costs
    ''' one read and no update.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()

            Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()

            ' Reloads the stored row into a clone and compares the two. Changes confined to fields
            ' outside the comparison, such as VlTotalItem or NmProduto, are not written.
            If Me._registroFoiAlterado Then
                ' A movement is added on update only when the item still has none, has a positive
                ' quantity and is not tied to an Abastecimento record, and then only for
                ' operations that _verificarSeDeveBaixarEstoque accepts.
                If Me.CdKardex = 0 AndAlso Me.QtUnidade > 0 AndAlso Me.CdAbastecimento = 0 Then
                    If Me._verificarSeDeveBaixarEstoque(Me.CdOperacao) Then
                        Me.CdKardex = Me._incluirKardex()
                    End If
                End If

                With ItemNotaSaidaDAL
                    ' Sends the full object, so fields outside the comparison are also written
                    ' when a compared field has changed.
                    ._alterar(Me.BDados, Me)
                End With
            End If

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes the item row first, then its stock movement. The movement is removed whenever
    ''' CdKardex is above zero.
    ''' </summary>
    Friend Sub _excluir()
        ' Deletes the item row first and the stock movement second.
        Try


            Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()
            ' Both values are taken before the delete; the guard below uses the movement code.
            Dim codigoPessoa As Integer = Me.CdPessoa
            Dim codigoKardex As Integer = Me.CdKardex
            With ItemNotaSaidaDAL
                ' The row is deleted by its four key parts alone; no checksum is checked before
                ' deletion.
                ._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoItem, Me.NoNota)

            End With
            If codigoKardex > 0 Then
                ' _excluirKardex loads and then deletes the movement. If that throws, the
                ' exception reaches the caller after the item delete has already been sent.
                _excluirKardex(Me.CdPessoaUsuaria, Me.CdKardex)
            End If
        Catch ex As Exception

            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Builds a copy of this instance and lets _consultar overwrite it with the stored row, then
    ''' reports whether the compared fields differ. When no row matches, the copy keeps the copied
    ''' values, so the result is False and _alterar writes nothing.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ItemNotaSaidaBO As ItemNotaSaidaBO = Me._clonarObjeto
        ItemNotaSaidaBO._consultar()

        Return Not Me._objetoEIgual(ItemNotaSaidaBO)
    End Function

    ''' <summary>
    ''' The copy shares this instance's database context and receives the key parts and exactly the
    ''' fields _objetoEIgual compares. The copy's edit mode, sync flag and checksum are left at
    ''' their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemNotaSaidaBO
        ' A fresh instance is used so that the reload in _registroFoiAlterado cannot overwrite the
        ' caller's pending edits.
        Dim c = New ItemNotaSaidaBO(Me.BDados)

        With c
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoNota = Me.NoNota
            .CdTipoNF = Me.CdTipoNF
            .NoItem = Me.NoItem
            .CdProduto = Me.CdProduto
            .QtUnidade = Me.QtUnidade
            .VlUnitVenda = Me.VlUnitVenda
            .NoSitTributaria = Me.NoSitTributaria
            .TxIcms = Me.TxIcms
            .CdCfopItem = Me.CdCfopItem
            .CdCompCFOP = Me.CdCompCFOP
            .TxBaseCalculo = Me.TxBaseCalculo
            .NoTribIcms = Me.NoTribIcms
            .VlIcmsStAnterior = Me.VlIcmsStAnterior
            .VlBaseCalculoIcmsStAnterior = Me.VlBaseCalculoIcmsStAnterior
            .CdAbastecimento = Me.CdAbastecimento
            .VlBCPis = Me.VlBCPis
            .VlBCCofins = Me.VlBCCofins
            .VlBCIcmsItem = Me.VlBCIcmsItem
            .VlIcmsItem = Me.VlIcmsItem
            .VlBCIcmsSTItem = Me.VlBCIcmsSTItem
            .VlIcmsSTItem = Me.VlIcmsSTItem
            .VlDescontoItem = Me.VlDescontoItem
            .VlAcrescimoItem = Me.VlAcrescimoItem
            .VlIPIItem = Me.VlIPIItem
            .TxIPIItem = Me.TxIPIItem
            .VlUnitTabela = Me.VlUnitTabela
            .NoChecksumPAF = Me.NoChecksumPAF
            .IcSincronizado = Me.IcSincronizado
            .NoCstPisCofins = Me.NoCstPisCofins
            .NoNaturezaReceita = Me.NoNaturezaReceita
            .VlOutrasDespesasItem = Me.VlOutrasDespesasItem
            .TxAliquotaFederal = Me.TxAliquotaFederal
            .TxAliquotaEstadual = Me.TxAliquotaEstadual
            .TxAliquotaMunicipal = Me.TxAliquotaMunicipal
            .CdKardex = Me.CdKardex
            .DsObservacao = Me.DsObservacao
            .VlComissao = Me.VlComissao
            .CdTipoNFFaturamento = Me.CdTipoNFFaturamento
            .NoNotaFaturamento = Me.NoNotaFaturamento
            .VlFederalSeProdutoNacional = Me.VlFederalSeProdutoNacional
            .VlEstadualSeProdutoNacional = Me.VlEstadualSeProdutoNacional
            .CdFonteIncidenciaImposto = Me.CdFonteIncidenciaImposto

        End With
        Return c
    End Function

    ''' <summary>
    ''' Field-by-field comparison that stops at the first difference. The list must stay in step
    ''' with _clonarObjeto: a field compared here but not copied there would compare against its
    ''' default whenever the reload finds no row.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ItemNotaSaidaBO As ItemNotaSaidaBO) As Boolean

        ' Strings are compared with VB's <>, so Nothing and empty are treated as equal; Decimal
        ' values compare by numeric value, so 1.0 equals 1.00.
        With ItemNotaSaidaBO
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .NoNota <> Me.NoNota Then
                Return False
            ElseIf .CdTipoNF <> Me.CdTipoNF Then
                Return False
            ElseIf .NoItem <> Me.NoItem Then
                Return False
            ElseIf .CdProduto <> Me.CdProduto Then
                Return False
            ElseIf .QtUnidade <> Me.QtUnidade Then
                Return False
            ElseIf .VlUnitVenda <> Me.VlUnitVenda Then
                Return False
            ElseIf .NoSitTributaria <> Me.NoSitTributaria Then
                Return False
            ElseIf .TxIcms <> Me.TxIcms Then
                Return False
            ElseIf .CdCfopItem <> Me.CdCfopItem Then
                Return False
            ElseIf .CdCompCFOP <> Me.CdCompCFOP Then
                Return False
            ElseIf .TxBaseCalculo <> Me.TxBaseCalculo Then
                Return False
            ElseIf .NoTribIcms <> Me.NoTribIcms Then
                Return False
            ElseIf .VlIcmsStAnterior <> Me.VlIcmsStAnterior Then
                Return False
            ElseIf .VlBaseCalculoIcmsStAnterior <> Me.VlBaseCalculoIcmsStAnterior Then
                Return False
            ElseIf .CdAbastecimento <> Me.CdAbastecimento Then
                Return False
            ElseIf .VlBCPis <> Me.VlBCPis Then
                Return False
            ElseIf .VlBCCofins <> Me.VlBCCofins Then
                Return False
            ElseIf .VlBCIcmsItem <> Me.VlBCIcmsItem Then
                Return False
            ElseIf .VlIcmsItem <> Me.VlIcmsItem Then
                Return False
            ElseIf .VlBCIcmsSTItem <> Me.VlBCIcmsSTItem Then
                Return False
            ElseIf .VlIcmsSTItem <> Me.VlIcmsSTItem Then
                Return False
            ElseIf .VlDescontoItem <> Me.VlDescontoItem Then
                Return False
            ElseIf .VlAcrescimoItem <> Me.VlAcrescimoItem Then
                Return False
            ElseIf .VlIPIItem <> Me.VlIPIItem Then
                Return False
            ElseIf .TxIPIItem <> Me.TxIPIItem Then
                Return False
            ElseIf .VlUnitTabela <> Me.VlUnitTabela Then
                Return False
            ElseIf .NoChecksumPAF <> Me.NoChecksumPAF Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoCstPisCofins <> Me.NoCstPisCofins Then
                Return False
            ElseIf .NoNaturezaReceita <> Me.NoNaturezaReceita Then
                Return False
            ElseIf .VlOutrasDespesasItem <> Me.VlOutrasDespesasItem Then
                Return False
            ElseIf .TxAliquotaFederal <> Me.TxAliquotaFederal Then
                Return False
            ElseIf .TxAliquotaEstadual <> Me.TxAliquotaEstadual Then
                Return False
            ElseIf .TxAliquotaMunicipal <> Me.TxAliquotaMunicipal Then
                Return False
            ElseIf .CdKardex <> Me.CdKardex Then
                Return False
            ElseIf .DsObservacao <> Me.DsObservacao Then
                Return False
            ElseIf .VlComissao <> Me.VlComissao Then
                Return False
            ElseIf .CdTipoNFFaturamento <> Me.CdTipoNFFaturamento Then
                Return False
            ElseIf .NoNotaFaturamento <> Me.NoNotaFaturamento Then
                Return False
            ElseIf .VlFederalSeProdutoNacional <> Me.VlFederalSeProdutoNacional Then
                Return False
            ElseIf .VlEstadualSeProdutoNacional <> Me.VlEstadualSeProdutoNacional Then
                Return False
            ElseIf .CdFonteIncidenciaImposto <> Me.CdFonteIncidenciaImposto Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier using only the database context; none of this item's values
    ''' are sent.
    ''' </summary>
    Private Function _consultarIdentificadorItemNotaSaida(ByRef dal As IItemNotaSaidaDAL) As Integer

        With dal
            Return ._consultarIdentificador(Me.BDados)
        End With

    End Function


    ''' <summary>
    ''' Decides from the operation code whether a sale line should move stock. It returns True for
    ''' 10, 12, 13, 30, 32, 34, 81, 93 and 95, and False for 11, 31, 90, 91, 92, 94 and every other
    ''' code.
    ''' </summary>
    Private Function _verificarSeDeveBaixarEstoque(ByVal CdOperacao As Integer) As Boolean
        Select Case CdOperacao
            Case 10 'Saida de Mercadoria
                Return True
            Case 11 'Entrada de Mercadoria
                Return False
            Case 12
                Return True 'Devolução de compra de mercadoria
            Case 13
                Return True
            Case 30
                Return True
            Case 31
                Return False
            Case 32
                Return True
            Case 34
                Return True
            Case 81
                Return True
            Case 90
                Return False
            Case 91
                Return False
            Case 92
                Return False
            Case 93
                Return True
            Case 94
                Return False
            Case 95 'Baixa por Produção
                Return True
            ' Unlisted codes fall here, including 96 and 97, so items under those operations never
            ' create a movement of their own.
            Case Else
                Return False
        End Select

    End Function

#Region "Descendente de ProdutoBO"
    ''' <summary>
    ''' Opens the connection, returns the cached product object, and closes the connection again in
    ''' Finally. No load happens here, so the result is Nothing until ObterProdutoBO has run
    ''' successfully, and it may describe an earlier product.
    ''' </summary>
    Public Function ProdutoBO(Optional IcRefresh As Boolean = False) As ProdutoBO
        Try


        Me.BDados.AbrirConexao()
            Return _ProdutoBO
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ProdutoBO: returns the cached Abastecimento object without loading it, so it
    ''' stays Nothing until ObterAbastecimentoBO succeeds.
    ''' </summary>
    Public Function AbastecimentoBO(Optional IcRefresh As Boolean = False) As AbastecimentoBO
        Try
            Me.BDados.AbrirConexao()
            Return _AbastecimentoBO
        Catch ex As Exception

            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the product for this item's CdPessoaUsuaria and CdProduto, building the cached
    ''' object on first use. It reloads only when IcRefresh is True or when the cached keys no
    ''' longer match.
    ''' </summary>
    Friend Function ObterProdutoBO(Optional IcRefresh As Boolean = False) As ProdutoBO

        If Me._ProdutoBO Is Nothing Then
            Me._ProdutoBO = New ProdutoBO(Me.BDados)
        End If

        ' Missing keys are reported together. With both zero the message ends in "CdPessoaUsuaria
        ' ;CdProduto"; with only CdProduto zero it ends in " CdProduto".
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = 0 Then

            Dim msgRetorno As String = String.Empty
            If Me.CdPessoaUsuaria = 0 Then
                msgRetorno = "CdPessoaUsuaria"
            End If
            If Me.CdProduto = 0 Then
                If msgRetorno = String.Empty Then
                    msgRetorno = " CdProduto"
                Else
                    msgRetorno = msgRetorno + " ;CdProduto"
                End If

            End If
            Throw New Exception(" 'No ItemNotaSaida' quando foi pesquisar produto não foi informado o código " & msgRetorno)

        End If

        If Not IcRefresh Then
            ' Cache hit: the cached object's keys equal this item's, so it is returned without a
            ' database read.
            If Me.CdPessoaUsuaria = _ProdutoBO.CdPessoaUsuaria And Me.CdProduto = _ProdutoBO.CdProduto Then
                Return Me._ProdutoBO
            End If
        End If

        Try
            With Me._ProdutoBO
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdProduto = Me.CdProduto
                ' The keys are written into the cached object before its load, so after a success
                ' they match and the next call hits the cache.
                ._consultar()
            End With
        Catch ex As Exception
            ' A failed load discards the half-filled cached object, so the next call starts from a
            ' new one.
            Me._ProdutoBO = Nothing
            Throw ex
        End Try


        Return Me._ProdutoBO

    End Function
#End Region

#Region "Descendente de EAN13BO"
    ''' <summary>
    ''' Looks up a product through the barcode in cEAN and returns what EAN13BO._obterProduto
    ''' returns. The cached EAN13BO is only the tool here; its keys are not changed and IcRefresh
    ''' has no effect.
    ''' </summary>
    Friend Function ObterProdutoPeloEAN13(Optional IcRefresh As Boolean = False) As Integer

        If Me._EAN13BO Is Nothing Then
            Me._EAN13BO = New EAN13BO(Me.BDados)
        End If

        ' VB treats a Nothing cEAN as equal to String.Empty, so both cases throw. The message
        ' calls the missing barcode CdCodBarras.
        If Me.CdPessoaUsuaria = 0 OrElse Me.cEAN = String.Empty Then

            Dim msgRetorno As String = String.Empty
            If Me.CdPessoaUsuaria = 0 Then
                msgRetorno = "CdPessoaUsuaria"
            End If
            If Me.cEAN = String.Empty Then
                If msgRetorno = String.Empty Then
                    msgRetorno = " CdCodBarras"
                Else
                    msgRetorno = msgRetorno + " ;CdCodBarras"
                End If

            End If
            Throw New Exception(" 'No ItemNotaSaida' quando foi pesquisar EAN13 não foi informado o código " & msgRetorno)

        End If

        Return Me._EAN13BO._obterProduto(Me.CdPessoaUsuaria, Me.cEAN)

    End Function
    ''' <summary>
    ''' Same caching rules as ObterProdutoBO, applied to the barcode object keyed by CdPessoaUsuaria
    ''' and CdProduto.
    ''' </summary>
    Friend Function ObterEAN13BO(Optional IcRefresh As Boolean = False) As EAN13BO

        If Me._EAN13BO Is Nothing Then
            Me._EAN13BO = New EAN13BO(Me.BDados)
        End If

        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = 0 Then

            Dim msgRetorno As String = String.Empty
            If Me.CdPessoaUsuaria = 0 Then
                msgRetorno = "CdPessoaUsuaria"
            End If
            If Me.CdProduto = 0 Then
                If msgRetorno = String.Empty Then
                    msgRetorno = " CdProduto"
                Else
                    msgRetorno = msgRetorno + " ;CdProduto"
                End If

            End If
            Throw New Exception(" 'No ItemNotaSaida' quando foi pesquisar EAN13 não foi informado o código " & msgRetorno)

        End If

        If Not IcRefresh Then
            ' Cache hit when the barcode object already holds this item's keys; otherwise it is
            ' reloaded below.
            If Me.CdPessoaUsuaria = _EAN13BO.CdPessoaUsuaria And Me.CdProduto = _EAN13BO.CdProduto Then
                Return Me._EAN13BO
            End If
        End If

        Try
            With Me._EAN13BO
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdProduto = Me.CdProduto
                ._consultar()
            End With
        Catch ex As Exception
            Me._EAN13BO = Nothing
            Throw ex
        End Try


        Return Me._EAN13BO

    End Function

    ''' <summary>
    ''' Works on the parameters rather than on this item's own keys. It stores the returned barcode
    ''' in _cdCodBarras and returns it, and it drops the cached barcode object if the lookup throws.
    ''' </summary>
    Friend Function ObterGTIN(CdPessoaUsuaria As Integer, CdProduto As Integer) As String

        If Me._EAN13BO Is Nothing Then
            Me._EAN13BO = New EAN13BO(Me.BDados)
        End If

        If CdPessoaUsuaria = 0 OrElse CdProduto = 0 Then

            Dim msgRetorno As String = String.Empty
            If CdPessoaUsuaria = 0 Then
                msgRetorno = "CdPessoaUsuaria"
            End If
            If CdProduto = 0 Then
                If msgRetorno = String.Empty Then
                    msgRetorno = " CdProduto"
                Else
                    msgRetorno = msgRetorno + " ;CdProduto"
                End If

            End If
            Throw New Exception(" 'No ItemNotaSaida' quando foi pesquisar EAN13 não foi informado o código " & msgRetorno)

        End If

        Try
            With Me._EAN13BO
                ' A failure here leaves _cdCodBarras holding the previous barcode, because the
                ' assignment never happens.
                _cdCodBarras = ._obterGTIN(CdPessoaUsuaria, CdProduto)
            End With
        Catch ex As Exception
            Me._EAN13BO = Nothing
            Throw ex
        End Try

        Return Me._cdCodBarras
    End Function
#End Region

#Region "Descendente de AbastecimentoBO"
    ''' <summary>
    ''' Same caching rules as ObterProdutoBO, keyed by CdPessoaUsuaria and CdAbastecimento. It
    ''' throws when the item has no Abastecimento link.
    ''' </summary>
    Friend Function ObterAbastecimentoBO(Optional IcRefresh As Boolean = False) As AbastecimentoBO

        If Me._AbastecimentoBO Is Nothing Then
            Me._AbastecimentoBO = New AbastecimentoBO(Me.BDados)
        End If

        If Me.CdPessoaUsuaria = 0 OrElse Me.CdAbastecimento = 0 Then

            Dim msgRetorno As String = String.Empty
            If Me.CdPessoaUsuaria = 0 Then
                msgRetorno = "CdPessoaUsuaria"
            End If
            If Me.CdAbastecimento = 0 Then
                If msgRetorno = String.Empty Then
                    msgRetorno = " CdAbastecimento"
                Else
                    msgRetorno = msgRetorno + " ;CdAbastecimento"
                End If

            End If
            Throw New Exception(" 'No ItemNotaSaida' quando foi pesquisar Abastecimento não foi informado o código " & msgRetorno)

        End If

        If Not IcRefresh Then
            ' Cache hit when the cached object already holds this item's keys; otherwise it is
            ' reloaded below.
            If Me.CdPessoaUsuaria = _AbastecimentoBO.CdPessoaUsuaria And Me.CdAbastecimento = _AbastecimentoBO.CdAbastecimento Then
                Return Me._AbastecimentoBO
            End If
        End If

        Try
            With Me._AbastecimentoBO
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdAbastecimento = Me.CdAbastecimento
                ._consultar()
            End With
        Catch ex As Exception
            Me._AbastecimentoBO = Nothing
            Throw ex
        End Try


        Return Me._AbastecimentoBO

    End Function
#End Region


#Region "Calculos com base na operação"
    ''' <summary>
    ''' Operation code that chooses whether a stock movement is created and whether the
    ''' quantity-of-one rule applies. Limpar does not reset it.
    ''' </summary>
    Private _cdOperacao As Integer
    ''' <summary>
    ''' Tracked setter: changing the operation marks the item dirty, although the operation itself
    ''' is not compared in _objetoEIgual.
    ''' </summary>
    Public Property CdOperacao() As Integer
        Get
            CdOperacao = _cdOperacao
        End Get
        Set(ByVal Value As Integer)
            If _cdOperacao <> Value Then
                _cdOperacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Tracked setter; Limpar does not reset it, and no query loads it.
    ''' </summary>
    Private _CdUFCliente As Integer

    Public Property CdUFCliente() As Integer
        Get
            Return _CdUFCliente
        End Get
        Set(ByVal Value As Integer)
            If _CdUFCliente <> Value Then
                _CdUFCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

#Region "Validação"
    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException at the
    ''' end, so the caller sees all problems at once instead of only the first.
    ''' </summary>
    Private Sub _validar()
        ' The DAL is created before the sync check, although only the update branch below uses it.
        Dim itemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()
        Dim listaDeExceptions As New List(Of ExceptionValidacaoVO)
        Dim houveErroDeValidacao As Boolean = False

        ' Sync mode skips all checks, the checksum comparison included.
        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = TipoEdicao.AtualizacaoDeRegistro Then
            ' Optimistic concurrency check: the stored checksum must equal the one this object was
            ' loaded with. For example, loaded 7 and stored 8 means the row changed in between,
            ' and the save is refused with an error recorded against NoNota.
            Dim valorNoCheckSum As Integer = itemNotaSaidaDAL._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoItem, Me.NoNota)
            If valorNoCheckSum <> Me.NoCheckSum Then
                listaDeExceptions.Add(New ExceptionValidacaoVO("NoNota", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                houveErroDeValidacao = True
            End If
        End If


        ' Each zero key adds its own entry. An item with both CdTipoNF and NoItem at zero produces
        ' two entries in the same exception.
        If Me.CdPessoaUsuaria = 0 Then
            listaDeExceptions.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no ItemNotaSaida"))
            houveErroDeValidacao = True
        End If
        If Me.CdTipoNF = 0 Then
            listaDeExceptions.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório CdTipoNF no ItemNotaSaida"))
            houveErroDeValidacao = True
        End If
        If Me.NoNota = 0 Then
            listaDeExceptions.Add(New ExceptionValidacaoVO("NoNota", "Obrigatório NoNota no ItemNotaSaida"))
            houveErroDeValidacao = True
        End If
        If Me.NoItem = 0 Then
            listaDeExceptions.Add(New ExceptionValidacaoVO("NoItem", "Obrigatório NoItem no ItemNotaSaida"))
            houveErroDeValidacao = True
        End If
        If Me.CdProduto = 0 Then
            listaDeExceptions.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório CdProduto no ItemNotaSaida"))
            houveErroDeValidacao = True
        End If
        ' For operations 96 and 97 the quantity must be exactly 1. QtUnidade 0.5 or 2 fails, and
        ' the rule applies even when validation of the keys has already failed.
        If Me.CdOperacao = 97 OrElse Me.CdOperacao = 96 Then
            If Me.QtUnidade <> 1 Then
                listaDeExceptions.Add(New ExceptionValidacaoVO("QtUnidade", "Quando a operação for de 'Complemento de Icms ST' or 'Restituicao de Icms ST' a quantidade não pode ser diferente de 1 "))
                houveErroDeValidacao = True
            End If
        End If

        If houveErroDeValidacao Then
            ' The inner exception is Nothing; the details travel in the list, and the message
            ' carries the note number.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Item Nota Saida {0}", Me.NoNota.ToString), Nothing, listaDeExceptions)
        End If

    End Sub
#End Region

#Region "Consultas"
    ''' <summary>
    ''' Finds the item on a note by product instead of by item number, loading the first matching
    ''' row into this instance. It reads fewer columns than _consultar: dates, delivery flags,
    ''' freight and the billing references are left as they were.
    ''' </summary>
    Friend Sub _consultarItemComBaseNoProduto()


        ' Throws when any of CdPessoaUsuaria, CdTipoNF, NoNota or CdProduto is zero; NoItem is not
        ' required, since it comes back from the row.
        If (Not (Me.CdPessoaUsuaria <> 0) Or Not (Me.CdTipoNF <> 0) Or Not (Me.NoNota <> 0)) _
            OrElse Not (Me.CdProduto <> 0) Then
            Throw New Exception("Erro na consulta da ItemNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()
        Dim dR As Common.DbDataReader = Nothing
        Try


            With ItemNotaSaidaDAL
                ' Zero item number and zero Abastecimento filter, with the product filter set, so
                ' the DAL selects by note and product.
                dR = ._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, 0, Me.NoNota, Me.CdProduto, 0)

                ' When several lines of the note carry the same product, only the first row the
                ' reader returns is loaded.
                If dR.Read Then
                    If Not dR.Item("Cd_Abastecimento") Is System.DBNull.Value Then
                        Me.CdAbastecimento = dR.Item("Cd_Abastecimento")
                    Else
                        Me.CdAbastecimento = 0
                    End If
                    If Not dR.Item("Cd_CfopItem") Is System.DBNull.Value Then
                        Me.CdCfopItem = dR.Item("Cd_CfopItem")
                    Else
                        Me.CdCfopItem = String.Empty
                    End If
                    If Not dR.Item("Cd_CompCFOP") Is System.DBNull.Value Then
                        Me.CdCompCFOP = dR.Item("Cd_CompCFOP")
                    Else
                        Me.CdCompCFOP = String.Empty
                    End If
                    If Not dR.Item("Cd_Kardex") Is System.DBNull.Value Then
                        Me.CdKardex = dR.Item("Cd_Kardex")
                    Else
                        Me.CdKardex = 0
                    End If
                    If Not dR.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        Me.CdPessoaUsuaria = dR.Item("Cd_PessoaUsuaria")
                    Else
                        Me.CdPessoaUsuaria = 0
                    End If
                    If Not dR.Item("Cd_Produto") Is System.DBNull.Value Then
                        Me.CdProduto = dR.Item("Cd_Produto")
                    Else
                        Me.CdProduto = 0
                    End If
                    If Not dR.Item("Cd_TipoNF") Is System.DBNull.Value Then
                        Me.CdTipoNF = dR.Item("Cd_TipoNF")
                    Else
                        Me.CdTipoNF = 0
                    End If
                    If Not dR.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        Me.IcSincronizado = dR.Item("Ic_Sincronizado")
                    Else
                        Me.IcSincronizado = False
                    End If
                    ' Unlike _consultar, this query fills NoChecksumPAF.
                    If Not dR.Item("No_ChecksumPAF") Is System.DBNull.Value Then
                        Me.NoChecksumPAF = dR.Item("No_ChecksumPAF")
                    Else
                        Me.NoChecksumPAF = 0
                    End If
                    If Not dR.Item("No_CstPisCofins") Is System.DBNull.Value Then
                        Me.NoCstPisCofins = dR.Item("No_CstPisCofins")
                    Else
                        Me.NoCstPisCofins = 0
                    End If
                    If Not dR.Item("No_Item") Is System.DBNull.Value Then
                        Me.NoItem = dR.Item("No_Item")
                    Else
                        Me.NoItem = 0
                    End If
                    If Not dR.Item("No_NaturezaReceita") Is System.DBNull.Value Then
                        Me.NoNaturezaReceita = dR.Item("No_NaturezaReceita")
                    Else
                        Me.NoNaturezaReceita = 0
                    End If
                    If Not dR.Item("No_Nota") Is System.DBNull.Value Then
                        Me.NoNota = dR.Item("No_Nota")
                    Else
                        Me.NoNota = 0
                    End If
                    If Not dR.Item("No_SitTributaria") Is System.DBNull.Value Then
                        Me.NoSitTributaria = dR.Item("No_SitTributaria")
                    Else
                        Me.NoSitTributaria = String.Empty
                    End If
                    If Not dR.Item("No_TribIcms") Is System.DBNull.Value Then
                        Me.NoTribIcms = dR.Item("No_TribIcms")
                    Else
                        Me.NoTribIcms = String.Empty
                    End If
                    If Not dR.Item("Qt_Unidade") Is System.DBNull.Value Then
                        Me.QtUnidade = dR.Item("Qt_Unidade")
                    Else
                        Me.QtUnidade = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaEstadual") Is System.DBNull.Value Then
                        Me.TxAliquotaEstadual = dR.Item("Tx_AliquotaEstadual")
                    Else
                        Me.TxAliquotaEstadual = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaFederal") Is System.DBNull.Value Then
                        Me.TxAliquotaFederal = dR.Item("Tx_AliquotaFederal")
                    Else
                        Me.TxAliquotaFederal = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaMunicipal") Is System.DBNull.Value Then
                        Me.TxAliquotaMunicipal = dR.Item("Tx_AliquotaMunicipal")
                    Else
                        Me.TxAliquotaMunicipal = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_BaseCalculo") Is System.DBNull.Value Then
                        Me.TxBaseCalculo = dR.Item("Tx_BaseCalculo")
                    Else
                        Me.TxBaseCalculo = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_Icms") Is System.DBNull.Value Then
                        Me.TxIcms = dR.Item("Tx_Icms")
                    Else
                        Me.TxIcms = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_IPIItem") Is System.DBNull.Value Then
                        Me.TxIPIItem = dR.Item("Tx_IPIItem")
                    Else
                        Me.TxIPIItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_AcrescimoItem") Is System.DBNull.Value Then
                        Me.VlAcrescimoItem = dR.Item("Vl_AcrescimoItem")
                    Else
                        Me.VlAcrescimoItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BaseCalculoIcmsStAnterior") Is System.DBNull.Value Then
                        Me.VlBaseCalculoIcmsStAnterior = dR.Item("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        Me.VlBaseCalculoIcmsStAnterior = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCCofins") Is System.DBNull.Value Then
                        Me.VlBCCofins = dR.Item("Vl_BCCofins")
                    Else
                        Me.VlBCCofins = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCIcmsItem") Is System.DBNull.Value Then
                        Me.VlBCIcmsItem = dR.Item("Vl_BCIcmsItem")
                    Else
                        Me.VlBCIcmsItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCIcmsSTItem") Is System.DBNull.Value Then
                        Me.VlBCIcmsSTItem = dR.Item("Vl_BCIcmsSTItem")
                    Else
                        Me.VlBCIcmsSTItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCPis") Is System.DBNull.Value Then
                        Me.VlBCPis = dR.Item("Vl_BCPis")
                    Else
                        Me.VlBCPis = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_DescontoItem") Is System.DBNull.Value Then
                        Me.VlDescontoItem = dR.Item("Vl_DescontoItem")
                    Else
                        Me.VlDescontoItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsItem") Is System.DBNull.Value Then
                        Me.VlIcmsItem = dR.Item("Vl_IcmsItem")
                    Else
                        Me.VlIcmsItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsStAnterior") Is System.DBNull.Value Then
                        Me.VlIcmsStAnterior = dR.Item("Vl_IcmsStAnterior")
                    Else
                        Me.VlIcmsStAnterior = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsSTItem") Is System.DBNull.Value Then
                        Me.VlIcmsSTItem = dR.Item("Vl_IcmsSTItem")
                    Else
                        Me.VlIcmsSTItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IPIItem") Is System.DBNull.Value Then
                        Me.VlIPIItem = dR.Item("Vl_IPIItem")
                    Else
                        Me.VlIPIItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_OutrasDespesasItem") Is System.DBNull.Value Then
                        Me.VlOutrasDespesasItem = dR.Item("Vl_OutrasDespesasItem")
                    Else
                        Me.VlOutrasDespesasItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_UnitTabela") Is System.DBNull.Value Then
                        Me.VlUnitTabela = dR.Item("Vl_UnitTabela")
                    Else
                        Me.VlUnitTabela = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_UnitVenda") Is System.DBNull.Value Then
                        Me.VlUnitVenda = dR.Item("Vl_UnitVenda")
                    Else
                        Me.VlUnitVenda = Decimal.Zero
                    End If
                    If Not dR.Item("Nm_Produto") Is System.DBNull.Value Then
                        Me.NmProduto = dR.Item("Nm_Produto")
                    Else
                        Me.NmProduto = String.Empty
                    End If
                    If Not dR.Item("Cd_Unidade") Is System.DBNull.Value Then
                        Me.CdUnidade = dR.Item("Cd_Unidade")
                    Else
                        Me.CdUnidade = String.Empty
                    End If
                    If Not dR.Item("Ds_ClassificacaoFiscal") Is System.DBNull.Value Then
                        Me.DsClassificacaoFiscal = dR.Item("Ds_ClassificacaoFiscal")
                    Else
                        Me.DsClassificacaoFiscal = String.Empty
                    End If
                    If Not dR.Item("No_CstSaida") Is System.DBNull.Value Then
                        Me.NoCstSaida = dR.Item("No_CstSaida")
                    Else
                        Me.NoCstSaida = String.Empty
                    End If
                    If Not dR.Item("Vl_BaseCalculoPIS") Is System.DBNull.Value Then
                        Me.VlBaseCalculoPIS = dR.Item("Vl_BaseCalculoPIS")
                    Else
                        Me.VlBaseCalculoPIS = String.Empty
                    End If
                    If Not dR.Item("Tx_AliquotaPIS") Is System.DBNull.Value Then
                        Me.TxAliquotaPIS = dR.Item("Tx_AliquotaPIS")
                    Else
                        Me.TxAliquotaPIS = String.Empty
                    End If
                    If Not dR.Item("Vl_PIS") Is System.DBNull.Value Then
                        Me.VlPIS = dR.Item("Vl_PIS")
                    Else
                        Me.VlPIS = String.Empty
                    End If
                    If Not dR.Item("Vl_BaseCalculoCofins") Is System.DBNull.Value Then
                        Me.VlBaseCalculoCofins = dR.Item("Vl_BaseCalculoCofins")
                    Else
                        Me.VlBaseCalculoCofins = String.Empty
                    End If
                    If Not dR.Item("Tx_AliquotaCofins") Is System.DBNull.Value Then
                        Me.TxAliquotaCofins = dR.Item("Tx_AliquotaCofins")
                    Else
                        Me.TxAliquotaCofins = String.Empty
                    End If
                    If Not dR.Item("Vl_Cofins") Is System.DBNull.Value Then
                        Me.VlCofins = dR.Item("Vl_Cofins")
                    Else
                        Me.VlCofins = String.Empty
                    End If
                    If Not dR.Item("Ic_DestacarIcmsST") Is System.DBNull.Value Then
                        Me.IcDestacarIcmsST = dR.Item("Ic_DestacarIcmsST")
                    Else
                        Me.IcDestacarIcmsST = False
                    End If
                    If Not dR.Item("No_Tipo") Is System.DBNull.Value Then
                        Me.NoTipo = dR.Item("No_Tipo")
                    Else
                        Me.NoTipo = 0
                    End If
                    If Not dR.Item("Vl_TotalItem") Is System.DBNull.Value Then
                        Me.VlTotalItem = dR.Item("Vl_TotalItem")
                    Else
                        Me.VlTotalItem = Decimal.Zero
                    End If
                    If Not dR.Item("No_CheckSum") Is System.DBNull.Value Then
                        Me.NoCheckSum = dR.Item("No_CheckSum")
                    Else
                        Me.NoCheckSum = 0
                    End If
                End If
            End With

            ' Cleared only after all setters ran; an exception leaves the flag raised.
            _icFoiAtualizado = False
        Catch ex As Exception

            Throw ex
        Finally
            If Not dR Is Nothing Then
                dR.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Finds the item on a note by its Abastecimento link and loads the first matching row. The
    ''' column set matches _consultar except for the three product-nacional and tax-source values,
    ''' which are left as they were.
    ''' </summary>
    Friend Sub _consultarComBaseNoAbastecimento()


        ' Throws when any of CdPessoaUsuaria, CdTipoNF, NoNota or CdAbastecimento is zero.
        If (Not (Me.CdPessoaUsuaria <> 0) Or Not (Me.CdTipoNF <> 0) Or Not (Me.NoNota <> 0)) _
            OrElse Not (Me.CdAbastecimento <> 0) Then
            Throw New Exception("Erro na consulta da ItemNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()
        Dim dR As Common.DbDataReader = Nothing
        Try


            With ItemNotaSaidaDAL
                ' Zero item number and zero product filter, with the Abastecimento filter set, so
                ' the DAL selects by note and Abastecimento.
                dR = ._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, 0, Me.NoNota, 0, Me.CdAbastecimento)

                If dR.Read Then
                    If Not dR.Item("Cd_Abastecimento") Is System.DBNull.Value Then
                        Me.CdAbastecimento = dR.Item("Cd_Abastecimento")
                    Else
                        Me.CdAbastecimento = 0
                    End If
                    If Not dR.Item("Cd_CfopItem") Is System.DBNull.Value Then
                        Me.CdCfopItem = dR.Item("Cd_CfopItem")
                    Else
                        Me.CdCfopItem = String.Empty
                    End If
                    If Not dR.Item("Cd_CompCFOP") Is System.DBNull.Value Then
                        Me.CdCompCFOP = dR.Item("Cd_CompCFOP")
                    Else
                        Me.CdCompCFOP = String.Empty
                    End If
                    If Not dR.Item("Cd_Kardex") Is System.DBNull.Value Then
                        Me.CdKardex = dR.Item("Cd_Kardex")
                    Else
                        Me.CdKardex = 0
                    End If
                    If Not dR.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        Me.CdPessoaUsuaria = dR.Item("Cd_PessoaUsuaria")
                    Else
                        Me.CdPessoaUsuaria = 0
                    End If
                    If Not dR.Item("Cd_Produto") Is System.DBNull.Value Then
                        Me.CdProduto = dR.Item("Cd_Produto")
                    Else
                        Me.CdProduto = 0
                    End If
                    If Not dR.Item("Cd_GrupoProdutoTef") Is System.DBNull.Value Then
                        Me.CdGrupoProdutoTef = dR.Item("Cd_GrupoProdutoTef")
                    Else
                        Me.CdGrupoProdutoTef = 0
                    End If
                    If Not dR.Item("Cd_TipoNF") Is System.DBNull.Value Then
                        Me.CdTipoNF = dR.Item("Cd_TipoNF")
                    Else
                        Me.CdTipoNF = 0
                    End If
                    If Not dR.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        Me.IcSincronizado = dR.Item("Ic_Sincronizado")
                    Else
                        Me.IcSincronizado = False
                    End If
                    If Not dR.Item("No_CstPisCofins") Is System.DBNull.Value Then
                        Me.NoCstPisCofins = dR.Item("No_CstPisCofins")
                    Else
                        Me.NoCstPisCofins = 0
                    End If
                    If Not dR.Item("No_Item") Is System.DBNull.Value Then
                        Me.NoItem = dR.Item("No_Item")
                    Else
                        Me.NoItem = 0
                    End If
                    If Not dR.Item("No_NaturezaReceita") Is System.DBNull.Value Then
                        Me.NoNaturezaReceita = dR.Item("No_NaturezaReceita")
                    Else
                        Me.NoNaturezaReceita = 0
                    End If
                    If Not dR.Item("No_Nota") Is System.DBNull.Value Then
                        Me.NoNota = dR.Item("No_Nota")
                    Else
                        Me.NoNota = 0
                    End If
                    If Not dR.Item("No_SitTributaria") Is System.DBNull.Value Then
                        Me.NoSitTributaria = dR.Item("No_SitTributaria")
                    Else
                        Me.NoSitTributaria = String.Empty
                    End If
                    If Not dR.Item("No_TribIcms") Is System.DBNull.Value Then
                        Me.NoTribIcms = dR.Item("No_TribIcms")
                    Else
                        Me.NoTribIcms = String.Empty
                    End If
                    If Not dR.Item("Qt_Unidade") Is System.DBNull.Value Then
                        Me.QtUnidade = dR.Item("Qt_Unidade")
                    Else
                        Me.QtUnidade = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaEstadual") Is System.DBNull.Value Then
                        Me.TxAliquotaEstadual = dR.Item("Tx_AliquotaEstadual")
                    Else
                        Me.TxAliquotaEstadual = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaFederal") Is System.DBNull.Value Then
                        Me.TxAliquotaFederal = dR.Item("Tx_AliquotaFederal")
                    Else
                        Me.TxAliquotaFederal = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_AliquotaMunicipal") Is System.DBNull.Value Then
                        Me.TxAliquotaMunicipal = dR.Item("Tx_AliquotaMunicipal")
                    Else
                        Me.TxAliquotaMunicipal = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_BaseCalculo") Is System.DBNull.Value Then
                        Me.TxBaseCalculo = dR.Item("Tx_BaseCalculo")
                    Else
                        Me.TxBaseCalculo = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_Icms") Is System.DBNull.Value Then
                        Me.TxIcms = dR.Item("Tx_Icms")
                    Else
                        Me.TxIcms = Decimal.Zero
                    End If
                    If Not dR.Item("Tx_IPIItem") Is System.DBNull.Value Then
                        Me.TxIPIItem = dR.Item("Tx_IPIItem")
                    Else
                        Me.TxIPIItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_AcrescimoItem") Is System.DBNull.Value Then
                        Me.VlAcrescimoItem = dR.Item("Vl_AcrescimoItem")
                    Else
                        Me.VlAcrescimoItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BaseCalculoIcmsStAnterior") Is System.DBNull.Value Then
                        Me.VlBaseCalculoIcmsStAnterior = dR.Item("Vl_BaseCalculoIcmsStAnterior")
                    Else
                        Me.VlBaseCalculoIcmsStAnterior = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCCofins") Is System.DBNull.Value Then
                        Me.VlBCCofins = dR.Item("Vl_BCCofins")
                    Else
                        Me.VlBCCofins = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCIcmsItem") Is System.DBNull.Value Then
                        Me.VlBCIcmsItem = dR.Item("Vl_BCIcmsItem")
                    Else
                        Me.VlBCIcmsItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCIcmsSTItem") Is System.DBNull.Value Then
                        Me.VlBCIcmsSTItem = dR.Item("Vl_BCIcmsSTItem")
                    Else
                        Me.VlBCIcmsSTItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_BCPis") Is System.DBNull.Value Then
                        Me.VlBCPis = dR.Item("Vl_BCPis")
                    Else
                        Me.VlBCPis = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_DescontoItem") Is System.DBNull.Value Then
                        Me.VlDescontoItem = dR.Item("Vl_DescontoItem")
                    Else
                        Me.VlDescontoItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsItem") Is System.DBNull.Value Then
                        Me.VlIcmsItem = dR.Item("Vl_IcmsItem")
                    Else
                        Me.VlIcmsItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsStAnterior") Is System.DBNull.Value Then
                        Me.VlIcmsStAnterior = dR.Item("Vl_IcmsStAnterior")
                    Else
                        Me.VlIcmsStAnterior = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IcmsSTItem") Is System.DBNull.Value Then
                        Me.VlIcmsSTItem = dR.Item("Vl_IcmsSTItem")
                    Else
                        Me.VlIcmsSTItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_IPIItem") Is System.DBNull.Value Then
                        Me.VlIPIItem = dR.Item("Vl_IPIItem")
                    Else
                        Me.VlIPIItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_OutrasDespesasItem") Is System.DBNull.Value Then
                        Me.VlOutrasDespesasItem = dR.Item("Vl_OutrasDespesasItem")
                    Else
                        Me.VlOutrasDespesasItem = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_UnitTabela") Is System.DBNull.Value Then
                        Me.VlUnitTabela = dR.Item("Vl_UnitTabela")
                    Else
                        Me.VlUnitTabela = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_UnitVenda") Is System.DBNull.Value Then
                        Me.VlUnitVenda = dR.Item("Vl_UnitVenda")
                    Else
                        Me.VlUnitVenda = Decimal.Zero
                    End If
                    If Not dR.Item("Nm_Produto") Is System.DBNull.Value Then
                        Me.NmProduto = dR.Item("Nm_Produto")
                    Else
                        Me.NmProduto = String.Empty
                    End If
                    If Not dR.Item("Cd_Unidade") Is System.DBNull.Value Then
                        Me.CdUnidade = dR.Item("Cd_Unidade")
                    Else
                        Me.CdUnidade = String.Empty
                    End If
                    If Not dR.Item("Ds_ClassificacaoFiscal") Is System.DBNull.Value Then
                        Me.DsClassificacaoFiscal = dR.Item("Ds_ClassificacaoFiscal")
                    Else
                        Me.DsClassificacaoFiscal = String.Empty
                    End If
                    If Not dR.Item("No_CstSaida") Is System.DBNull.Value Then
                        Me.NoCstSaida = dR.Item("No_CstSaida")
                    Else
                        Me.NoCstSaida = String.Empty
                    End If
                    If Not dR.Item("Vl_BaseCalculoPIS") Is System.DBNull.Value Then
                        Me.VlBaseCalculoPIS = dR.Item("Vl_BaseCalculoPIS")
                    Else
                        Me.VlBaseCalculoPIS = String.Empty
                    End If
                    If Not dR.Item("Tx_AliquotaPIS") Is System.DBNull.Value Then
                        Me.TxAliquotaPIS = dR.Item("Tx_AliquotaPIS")
                    Else
                        Me.TxAliquotaPIS = String.Empty
                    End If
                    If Not dR.Item("Vl_PIS") Is System.DBNull.Value Then
                        Me.VlPIS = dR.Item("Vl_PIS")
                    Else
                        Me.VlPIS = String.Empty
                    End If
                    If Not dR.Item("Vl_BaseCalculoCofins") Is System.DBNull.Value Then
                        Me.VlBaseCalculoCofins = dR.Item("Vl_BaseCalculoCofins")
                    Else
                        Me.VlBaseCalculoCofins = String.Empty
                    End If
                    If Not dR.Item("Tx_AliquotaCofins") Is System.DBNull.Value Then
                        Me.TxAliquotaCofins = dR.Item("Tx_AliquotaCofins")
                    Else
                        Me.TxAliquotaCofins = String.Empty
                    End If
                    If Not dR.Item("Vl_Cofins") Is System.DBNull.Value Then
                        Me.VlCofins = dR.Item("Vl_Cofins")
                    Else
                        Me.VlCofins = String.Empty
                    End If
                    If Not dR.Item("Ic_DestacarIcmsST") Is System.DBNull.Value Then
                        Me.IcDestacarIcmsST = dR.Item("Ic_DestacarIcmsST")
                    Else
                        Me.IcDestacarIcmsST = False
                    End If
                    If Not dR.Item("No_Tipo") Is System.DBNull.Value Then
                        Me.NoTipo = dR.Item("No_Tipo")
                    Else
                        Me.NoTipo = 0
                    End If
                    If Not dR.Item("Ds_Observacao") Is System.DBNull.Value Then
                        Me.DsObservacao = dR.Item("Ds_Observacao")
                    Else
                        Me.DsObservacao = String.Empty
                    End If
                    If Not dR.Item("Dt_Emissao") Is System.DBNull.Value Then
                        Me.DtEmissao = dR.Item("Dt_Emissao")
                    Else
                        Me.DtEmissao = Nothing
                    End If

                    If Not dR.Item("Dt_Vencimento") Is System.DBNull.Value Then
                        Me.DtVencimento = dR.Item("Dt_Vencimento")
                    Else
                        Me.DtVencimento = Nothing
                    End If
                    If Not dR.Item("Hr_Emissao") Is System.DBNull.Value Then
                        Me.HrEmissao = dR.Item("Hr_Emissao")
                    Else
                        Me.HrEmissao = String.Empty
                    End If
                    If Not dR.Item("Ic_FazerEntrega") Is System.DBNull.Value Then
                        Me.IcFazerEntrega = dR.Item("Ic_FazerEntrega")
                    Else
                        Me.IcFazerEntrega = False
                    End If
                    If Not dR.Item("Ic_ParaViagem") Is System.DBNull.Value Then
                        Me.IcParaViagem = dR.Item("Ic_ParaViagem")
                    Else
                        Me.IcParaViagem = False
                    End If
                    If Not dR.Item("No_AndamentoEntrega") Is System.DBNull.Value Then
                        Me.NoAndamentoEntrega = dR.Item("No_AndamentoEntrega")
                    Else
                        Me.NoAndamentoEntrega = 0
                    End If
                    If Not dR.Item("Vl_Frete") Is System.DBNull.Value Then
                        Me.VlFrete = dR.Item("Vl_Frete")
                    Else
                        Me.VlFrete = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_Entrega") Is System.DBNull.Value Then
                        Me.VlEntrega = dR.Item("Vl_Entrega")
                    Else
                        Me.VlEntrega = Decimal.Zero
                    End If
                    If Not dR.Item("Vl_TotalItem") Is System.DBNull.Value Then
                        Me.VlTotalItem = dR.Item("Vl_TotalItem")
                    Else
                        Me.VlTotalItem = Decimal.Zero
                    End If
                    If Not dR.Item("No_SenhaChamadaCliente") Is System.DBNull.Value Then
                        Me.NoSenhaChamadaCliente = dR.Item("No_SenhaChamadaCliente")
                    Else
                        Me.NoSenhaChamadaCliente = 0
                    End If
                    If Not dR.Item("Vl_Comissao") Is System.DBNull.Value Then
                        Me.VlComissao = dR.Item("Vl_Comissao")
                    Else
                        Me.VlComissao = Decimal.Zero
                    End If
                    If Not dR.Item("Cd_TipoNFFaturamento") Is System.DBNull.Value Then
                        Me.CdTipoNFFaturamento = dR.Item("Cd_TipoNFFaturamento")
                    Else
                        Me.CdTipoNFFaturamento = 0
                    End If
                    If Not dR.Item("No_NotaFaturamento") Is System.DBNull.Value Then
                        Me.NoNotaFaturamento = dR.Item("No_NotaFaturamento")
                    Else
                        Me.NoNotaFaturamento = 0
                    End If
                    If Not dR.Item("No_CheckSum") Is System.DBNull.Value Then
                        Me.NoCheckSum = dR.Item("No_CheckSum")
                    Else
                        Me.NoCheckSum = 0
                    End If
                End If
            End With

            ' Cleared after the load so the reloaded state counts as unedited.
            _icFoiAtualizado = False
        Catch ex As Exception

            Throw ex
        Finally
            If Not dR Is Nothing Then
                dR.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Existence check by the four key parts, the same test _salvar uses when no edit mode is set.
    ''' </summary>
    Friend Function _existe() As Boolean

        Dim ItemNotaSaidaDAL As IItemNotaSaidaDAL = FabricaDeDados.FabricarItemNotaSaidaDAL()

        With ItemNotaSaidaDAL
            Return ._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoItem, Me.NoNota)
        End With

    End Function

#End Region

#Region "Estoque"
    ''' <summary>
    ''' Creates a stock movement for this item's product, quantity and unit sale price, dated today
    ''' with the time removed by Now.Date. It stores the new code in CdKardex and returns it, and
    ''' _incluir and _alterar then assign that same value again.
    ''' </summary>
    Private Function _incluirKardex() As Integer
        Dim kardex = New KardexBO(Me.BDados)


        With kardex
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            ' Zero marks the movement as new, so KardexBO._incluir assigns the real code.
            .CdKardex = 0
            .DtMovimento = Now.Date
            ' Fixed movement settings used for every item movement; changing them here changes
            ' every movement created through this path.
            .CdAlmoxarifado = 1
            .CdTipoMovimentoKardex = 20 'Baixa de Estoque Via Venda
            .CdTipoKardex = 1
            .CdSisTubulacao = 0
            .CdProduto = Me.CdProduto
            .QtUnidade = Me.QtUnidade
            .VlUnitario = Me.VlUnitVenda
            ' Carries sync mode into the movement so its own save follows the same rules as the
            ' item's.
            .IcSincronizando = Me.IcSincronizando
            ._incluir()

        End With
        ' A zero code after the insert means no movement was recorded, so the routine throws
        ' instead of saving an item with no movement link.
        If kardex.CdKardex <> 0 Then
            Me.CdKardex = kardex.CdKardex
        Else
            Throw New Exception("Erro ao incluir o Kardex o valor Cd_Kardex é : " & kardex.CdKardex.ToString)

        End If


        Return kardex.CdKardex

    End Function
    ''' <summary>
    ''' Loads the linked Abastecimento record and returns its movement code. A zero code there
    ''' leaves the item without a movement, since _incluir does not fall back to creating one on
    ''' this path.
    ''' </summary>
    Private Function _obterKardexNoAbastecimento() As Integer
        Dim AbastecimentoBO = New AbastecimentoBO(Me.BDados)


        With AbastecimentoBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdAbastecimento = Me.CdAbastecimento
            ._consultar()


        End With


        Return AbastecimentoBO.CdKardex
    End Function
    ''' <summary>
    ''' Loads the movement by its code before deleting it, so the delete works on the stored record
    ''' rather than on a partly filled object.
    ''' </summary>
    Private Sub _excluirKardex(ByVal CdPessoaUsuaria As Integer, Cdkardex As Integer)
        Dim kardex = New KardexBO(Me.BDados)


        With kardex
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdKardex = Cdkardex
            ._consultar()
            ._excluir()

        End With

    End Sub
#End Region
End Class
