' Holds one tax-nature record in memory and moves it between callers and the database through an
' INaturezaProdutoDAL, which FabricaDeDados builds afresh for each operation. A caller sets
' CdNatureza and calls _consultar to fill the fields, then edits them through property setters
' that all raise one shared dirty flag. _salvar picks _incluir or _alterar from NoEdicaoObjeto;
' when the mode is neither, it asks the data layer whether the code already exists. Both save
' paths run _validar, which checks the required code and name and, in Alterar mode, compares the
' checksum read at load time with the stored one. _alterar writes only after _registroFoiAlterado
' reloads a clone and compares it with this object field by field.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' Business object for one tax-nature record. Every data property marks it as changed when its
''' value changes. It loads, inserts, updates and deletes the record through INaturezaProdutoDAL on
''' the BancoDeDados it holds.
''' </summary>
Public Class NaturezaProdutoBO

    ''' <summary>
    ''' The CFOP code fields mix two types. The Integer ones use 0 as their empty value, both in
    ''' Limpar and when a NULL column is loaded. The String ones use String.Empty in both cases, so
    ''' a caller has to check each field's type before testing it for emptiness.
    ''' </summary>
    Private _cdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao As Integer
    Private _cdCFOPCompraConsumoEstadual As String
    Private _cdCFOPCompraConsumoInterestadual As String
    Private _cdCFOPCompraDeBemParaAtivoImobilizadoEstadual As Integer
    Private _cdCFOPCompraDeBemParaAtivoImobilizadoInterestadual As String
    Private _cdCFOPCompraEstadual As String
    Private _cdCFOPCompraInterestadual As String
    Private _cdCFOPCompRemessaConsertoInterestadual As String
    Private _cdCFOPDevolucaoConsignacaoEstadual As Integer
    Private _cdCFOPDevolucaoConsignacaoIntestadual As Integer
    Private _cdCFOPDevolucaoEstadual As String
    Private _cdCFOPDevolucaoInterestadual As String
    Private _cdCFOPDevolucaoRemessaGarantiaEstadual As String
    Private _cdCFOPDevolucaoRemessaGarantiaInterestadual As String
    Private _cdCFOPEntradaBonificacaoDoacaoBrindeEstadual As String
    Private _cdCFOPEntradaBonificacaoDoacaoBrindeInterestadual As String
    Private _cdCFOPNotaCupomEstadual As String
    Private _cdCFOPNotaCupomInterestadual As String
    Private _cdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual As Integer
    Private _cdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual As Integer
    Private _cdCFOPRemessaConsertoEstadual As String
    Private _cdCFOPRemessaConsertoInterestadual As String
    Private _cdCFOPRemessaConsignacaoEstadual As Integer
    Private _cdCFOPRemessaConsignacaoIntestadual As Integer
    Private _cdCFOPRemessaDeBemPorComodatoEstadual As Integer
    Private _cdCFOPRemessaDeBemPorComodatoInterestadual As Integer
    Private _cdCFOPSimplesRemessaEstadual As String
    Private _cdCFOPSimplesRemessaInterestadual As String
    Private _cdCFOPTransferenciaEntreFiliaisEstadual As String
    Private _cdCFOPTransferenciaEntreFiliaisInterestadual As String
    Private _cdCFOPTrocaProdutoEstadual As String
    Private _cdCFOPTrocaProdutoInterestadual As String
    Private _cdCFOPVendaAntecipadaEstadual As Integer
    Private _cdCFOPVendaAntecipadaInterestadual As Integer
    Private _cdCFOPVendaEstadual As String
    Private _cdCFOPVendaInterestadual As String
    Private _cdCompCFOPCompraEstadual As String
    Private _cdCompCFOPCompraInterestadual As String
    Private _cdCompCFOPDevolucaoEstadual As String
    Private _cdCompCFOPDevolucaoInterestadual As String
    Private _cdCompCFOPNotaCupomEstadual As String
    Private _cdCompCFOPNotaCupomInterestadual As String
    Private _cdCompCFOPRemessaConsertoEstadual As String
    Private _cdCompCFOPSimplesRemessaEstadual As String
    Private _cdCompCFOPSimplesRemessaInterestadual As String
    Private _cdCompCFOPVendaEstadual As String
    Private _cdCompCFOPVendaInterestadual As String
    ''' <summary>
    ''' Record key. _consultar, _existe, _obterNoCheckSum and _excluir all receive this value as the
    ''' row to act on. A value of 0 means no code has been assigned yet, and _incluir replaces it
    ''' with an identifier from the data layer.
    ''' </summary>
    Private _cdNatureza As Integer
    Private _icDestacarIcmsST As Boolean
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' The only text field that _validar requires to be non-empty.
    ''' </summary>
    Private _nmNatureza As String
    Private _noSitTributaria As String
    Private _cdCFOPOutrasSaidasNaoEspecificadasEstadual As String
    Private _cdCFOPOutrasSaidasNaoEspecificadasInterestadual As String
    Private _cdCFOPComodatoEstadual As String
    Private _cdCFOPComodatoInterestadual As String
    Private _CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual As String
    Private _CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual As String
    Private _CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual As String
    Private _CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual As String
    Private _CdCFOPRetornoDeMercadoriaEstadual As String
    Private _CdCFOPRetornoDeMercadoriaInterestadual As String
    Private _CdCFOPSubstituicaoEmGarantiaEstadual As String
    Private _CdCFOPSubstituicaoEmGarantiaInterestadual As String
    ''' <summary>
    ''' Value read with the row and compared in _validar against the stored one, to refuse saves
    ''' made from an outdated copy.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode chosen by the caller. It decides between insert and update in _salvar, and whether
    ''' the checksum comparison runs in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns without checking anything.
    ''' </summary>
    Private _icSincronizando As Boolean

#Region "Controles de sincronizacao"

    ''' <summary>
    ''' Connection reference that every DAL call made by this object receives. _clonarObjeto hands
    ''' the same reference to its clone, so a clone's reload goes through the same connection as the
    ''' object it was copied from.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by any data property setter when its value changes. Reset only at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' The object keeps the reference it is given. Loads and saves use that BancoDeDados until
    ''' DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Only the connection is set here. String fields start as Nothing, numbers as 0, flags as
        ' False and the edit mode as its enum's zero value, until Limpar or _consultar fills them.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Integer code loaded from Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao. Unlike
    ''' most codes it has no Estadual/Interestadual pair. A value of 0 is both its cleared state and
    ''' what a NULL column loads as, so the two cannot be told apart after a load.
    ''' </summary>
    Public Property CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao() As Integer
        Get
            Return _cdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao
        End Get
        Set(ByVal value As Integer)
            ' The dirty flag is raised only when the value actually changes. Assigning the same
            ' value leaves FoiAtualizado as it was. Every data property below follows this
            ' pattern.
            If (_cdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao <> value) Then
                _cdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPCompraConsumoEstadual. It pairs with
    ''' CdCFOPCompraConsumoInterestadual, and a NULL in either column loads as String.Empty.
    ''' </summary>
    Public Property CdCFOPCompraConsumoEstadual() As String
        Get
            Return _cdCFOPCompraConsumoEstadual
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal. Assigning "" to a
            ' field that holds Nothing does not mark the object as changed.
            If (_cdCFOPCompraConsumoEstadual <> value) Then
                _cdCFOPCompraConsumoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPCompraConsumoEstadual, loaded from
    ''' Cd_CFOPCompraConsumoInterestadual. It is copied by _clonarObjeto and compared by
    ''' _objetoEIgual like its pair.
    ''' </summary>
    Public Property CdCFOPCompraConsumoInterestadual() As String
        Get
            Return _cdCFOPCompraConsumoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPCompraConsumoInterestadual <> value) Then
                _cdCFOPCompraConsumoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This side of the pair is an Integer while its Interestadual counterpart is a String. An
    ''' unset value is 0 here and String.Empty there, and _objetoEIgual compares each side under its
    ''' own type's rules.
    ''' </summary>
    Public Property CdCFOPCompraDeBemParaAtivoImobilizadoEstadual() As Integer
        Get
            Return _cdCFOPCompraDeBemParaAtivoImobilizadoEstadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPCompraDeBemParaAtivoImobilizadoEstadual <> value) Then
                _cdCFOPCompraDeBemParaAtivoImobilizadoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String counterpart of the Integer CdCFOPCompraDeBemParaAtivoImobilizadoEstadual. A NULL
    ''' Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual column loads as String.Empty, not as 0.
    ''' </summary>
    Public Property CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual() As String
        Get
            Return _cdCFOPCompraDeBemParaAtivoImobilizadoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPCompraDeBemParaAtivoImobilizadoInterestadual <> value) Then
                _cdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded from Cd_CFOPCompraEstadual. Limpar writes String.Empty straight to the field and does
    ''' not raise the dirty flag, whereas loading an empty value through this setter into a field
    ''' that holds text does raise it.
    ''' </summary>
    Public Property CdCFOPCompraEstadual() As String
        Get
            Return _cdCFOPCompraEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPCompraEstadual <> value) Then
                _cdCFOPCompraEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counterpart of CdCFOPCompraEstadual. It is loaded from Cd_CFOPCompraInterestadual under the
    ''' same NULL-to-String.Empty rule.
    ''' </summary>
    Public Property CdCFOPCompraInterestadual() As String
        Get
            Return _cdCFOPCompraInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPCompraInterestadual <> value) Then
                _cdCFOPCompraInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This name places Comp after CFOP, unlike the CdCompCFOP fields, and no Estadual field
    ''' follows the same pattern. It is loaded from Cd_CFOPCompRemessaConsertoInterestadual, a
    ''' different column from the one behind CdCFOPRemessaConsertoInterestadual.
    ''' </summary>
    Public Property CdCFOPCompRemessaConsertoInterestadual() As String
        Get
            Return _cdCFOPCompRemessaConsertoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPCompRemessaConsertoInterestadual <> value) Then
                _cdCFOPCompRemessaConsertoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer code loaded from Cd_CFOPDevolucaoConsignacaoEstadual. A NULL column and a stored 0
    ''' both load as 0, and Limpar also sets it to 0.
    ''' </summary>
    Public Property CdCFOPDevolucaoConsignacaoEstadual() As Integer
        Get
            Return _cdCFOPDevolucaoConsignacaoEstadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPDevolucaoConsignacaoEstadual <> value) Then
                _cdCFOPDevolucaoConsignacaoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Spelled Intestadual, as is its column Cd_CFOPDevolucaoConsignacaoIntestadual. Any code that
    ''' refers to this property or its column must use that exact spelling.
    ''' </summary>
    Public Property CdCFOPDevolucaoConsignacaoIntestadual() As Integer
        Get
            Return _cdCFOPDevolucaoConsignacaoIntestadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPDevolucaoConsignacaoIntestadual <> value) Then
                _cdCFOPDevolucaoConsignacaoIntestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPDevolucaoEstadual. This class stores the text as given and
    ''' never trims it or checks its format.
    ''' </summary>
    Public Property CdCFOPDevolucaoEstadual() As String
        Get
            Return _cdCFOPDevolucaoEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPDevolucaoEstadual <> value) Then
                _cdCFOPDevolucaoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPDevolucaoEstadual, loaded from
    ''' Cd_CFOPDevolucaoInterestadual. A NULL column becomes String.Empty.
    ''' </summary>
    Public Property CdCFOPDevolucaoInterestadual() As String
        Get
            Return _cdCFOPDevolucaoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPDevolucaoInterestadual <> value) Then
                _cdCFOPDevolucaoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded from Cd_CFOPDevolucaoRemessaGarantiaEstadual. Like every code field except
    ''' CdNatureza, _validar does not require it, so an empty value saves without a validation
    ''' error.
    ''' </summary>
    Public Property CdCFOPDevolucaoRemessaGarantiaEstadual() As String
        Get
            Return _cdCFOPDevolucaoRemessaGarantiaEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPDevolucaoRemessaGarantiaEstadual <> value) Then
                _cdCFOPDevolucaoRemessaGarantiaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counterpart of CdCFOPDevolucaoRemessaGarantiaEstadual, loaded from
    ''' Cd_CFOPDevolucaoRemessaGarantiaInterestadual.
    ''' </summary>
    Public Property CdCFOPDevolucaoRemessaGarantiaInterestadual() As String
        Get
            Return _cdCFOPDevolucaoRemessaGarantiaInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPDevolucaoRemessaGarantiaInterestadual <> value) Then
                _cdCFOPDevolucaoRemessaGarantiaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual. The similarly named
    ''' CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual is an Integer, so values cannot be copied
    ''' between the two without conversion.
    ''' </summary>
    Public Property CdCFOPEntradaBonificacaoDoacaoBrindeEstadual() As String
        Get
            Return _cdCFOPEntradaBonificacaoDoacaoBrindeEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPEntradaBonificacaoDoacaoBrindeEstadual <> value) Then
                _cdCFOPEntradaBonificacaoDoacaoBrindeEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPEntradaBonificacaoDoacaoBrindeEstadual. A NULL in
    ''' Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual loads as String.Empty.
    ''' </summary>
    Public Property CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual() As String
        Get
            Return _cdCFOPEntradaBonificacaoDoacaoBrindeInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPEntradaBonificacaoDoacaoBrindeInterestadual <> value) Then
                _cdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded from Cd_CFOPNotaCupomEstadual. CdCompCFOPNotaCupomEstadual is a separate property
    ''' with its own column, and each is compared on its own in _objetoEIgual.
    ''' </summary>
    Public Property CdCFOPNotaCupomEstadual() As String
        Get
            Return _cdCFOPNotaCupomEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPNotaCupomEstadual <> value) Then
                _cdCFOPNotaCupomEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPNotaCupomEstadual, loaded from
    ''' Cd_CFOPNotaCupomInterestadual.
    ''' </summary>
    Public Property CdCFOPNotaCupomInterestadual() As String
        Get
            Return _cdCFOPNotaCupomInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPNotaCupomInterestadual <> value) Then
                _cdCFOPNotaCupomInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer code. A NULL in Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual loads as 0, the same
    ''' value Limpar writes.
    ''' </summary>
    Public Property CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual() As Integer
        Get
            Return _cdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual <> value) Then
                _cdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer counterpart of CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual, loaded from the
    ''' matching Interestadual column with the same NULL-to-0 rule.
    ''' </summary>
    Public Property CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual() As Integer
        Get
            Return _cdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual <> value) Then
                _cdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPRemessaConsertoEstadual. A NULL column becomes String.Empty.
    ''' </summary>
    Public Property CdCFOPRemessaConsertoEstadual() As String
        Get
            Return _cdCFOPRemessaConsertoEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPRemessaConsertoEstadual <> value) Then
                _cdCFOPRemessaConsertoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded from Cd_CFOPRemessaConsertoInterestadual. It is separate from
    ''' CdCFOPCompRemessaConsertoInterestadual, which reads a different column.
    ''' </summary>
    Public Property CdCFOPRemessaConsertoInterestadual() As String
        Get
            Return _cdCFOPRemessaConsertoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPRemessaConsertoInterestadual <> value) Then
                _cdCFOPRemessaConsertoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer code loaded from Cd_CFOPRemessaConsignacaoEstadual. Both Limpar and a NULL load set
    ''' it to 0.
    ''' </summary>
    Public Property CdCFOPRemessaConsignacaoEstadual() As Integer
        Get
            Return _cdCFOPRemessaConsignacaoEstadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPRemessaConsignacaoEstadual <> value) Then
                _cdCFOPRemessaConsignacaoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Intestadual spelling matches its column, Cd_CFOPRemessaConsignacaoIntestadual. It is an
    ''' Integer, so a NULL column loads as 0.
    ''' </summary>
    Public Property CdCFOPRemessaConsignacaoIntestadual() As Integer
        Get
            Return _cdCFOPRemessaConsignacaoIntestadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPRemessaConsignacaoIntestadual <> value) Then
                _cdCFOPRemessaConsignacaoIntestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer code loaded from Cd_CFOPRemessaDeBemPorComodatoEstadual. It is separate from the
    ''' String property CdCFOPComodatoEstadual, which has its own column, type and empty value.
    ''' </summary>
    Public Property CdCFOPRemessaDeBemPorComodatoEstadual() As Integer
        Get
            Return _cdCFOPRemessaDeBemPorComodatoEstadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPRemessaDeBemPorComodatoEstadual <> value) Then
                _cdCFOPRemessaDeBemPorComodatoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer counterpart of CdCFOPRemessaDeBemPorComodatoEstadual, loaded from
    ''' Cd_CFOPRemessaDeBemPorComodatoInterestadual.
    ''' </summary>
    Public Property CdCFOPRemessaDeBemPorComodatoInterestadual() As Integer
        Get
            Return _cdCFOPRemessaDeBemPorComodatoInterestadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPRemessaDeBemPorComodatoInterestadual <> value) Then
                _cdCFOPRemessaDeBemPorComodatoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPSimplesRemessaEstadual, with a companion
    ''' CdCompCFOPSimplesRemessaEstadual stored in its own column.
    ''' </summary>
    Public Property CdCFOPSimplesRemessaEstadual() As String
        Get
            Return _cdCFOPSimplesRemessaEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPSimplesRemessaEstadual <> value) Then
                _cdCFOPSimplesRemessaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPSimplesRemessaEstadual. A NULL column loads as
    ''' String.Empty.
    ''' </summary>
    Public Property CdCFOPSimplesRemessaInterestadual() As String
        Get
            Return _cdCFOPSimplesRemessaInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPSimplesRemessaInterestadual <> value) Then
                _cdCFOPSimplesRemessaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPTransferenciaEntreFiliaisEstadual. No rule in this class ties
    ''' its value to any other field.
    ''' </summary>
    Public Property CdCFOPTransferenciaEntreFiliaisEstadual() As String
        Get
            Return _cdCFOPTransferenciaEntreFiliaisEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPTransferenciaEntreFiliaisEstadual <> value) Then
                _cdCFOPTransferenciaEntreFiliaisEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPTransferenciaEntreFiliaisEstadual, loaded from
    ''' Cd_CFOPTransferenciaEntreFiliaisInterestadual.
    ''' </summary>
    Public Property CdCFOPTransferenciaEntreFiliaisInterestadual() As String
        Get
            Return _cdCFOPTransferenciaEntreFiliaisInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPTransferenciaEntreFiliaisInterestadual <> value) Then
                _cdCFOPTransferenciaEntreFiliaisInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPTrocaProdutoEstadual. A NULL column becomes String.Empty.
    ''' </summary>
    Public Property CdCFOPTrocaProdutoEstadual() As String
        Get
            Return _cdCFOPTrocaProdutoEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPTrocaProdutoEstadual <> value) Then
                _cdCFOPTrocaProdutoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPTrocaProdutoEstadual, loaded from
    ''' Cd_CFOPTrocaProdutoInterestadual.
    ''' </summary>
    Public Property CdCFOPTrocaProdutoInterestadual() As String
        Get
            Return _cdCFOPTrocaProdutoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPTrocaProdutoInterestadual <> value) Then
                _cdCFOPTrocaProdutoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer code loaded from Cd_CFOPVendaAntecipadaEstadual. Unlike CdCFOPVendaEstadual, which
    ''' is a String, its empty value is 0.
    ''' </summary>
    Public Property CdCFOPVendaAntecipadaEstadual() As Integer
        Get
            Return _cdCFOPVendaAntecipadaEstadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPVendaAntecipadaEstadual <> value) Then
                _cdCFOPVendaAntecipadaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer counterpart of CdCFOPVendaAntecipadaEstadual. A NULL in
    ''' Cd_CFOPVendaAntecipadaInterestadual loads as 0.
    ''' </summary>
    Public Property CdCFOPVendaAntecipadaInterestadual() As Integer
        Get
            Return _cdCFOPVendaAntecipadaInterestadual
        End Get
        Set(ByVal value As Integer)
            If (_cdCFOPVendaAntecipadaInterestadual <> value) Then
                _cdCFOPVendaAntecipadaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPVendaEstadual. Its companion CdCompCFOPVendaEstadual is
    ''' stored and compared separately.
    ''' </summary>
    Public Property CdCFOPVendaEstadual() As String
        Get
            Return _cdCFOPVendaEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPVendaEstadual <> value) Then
                _cdCFOPVendaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPVendaEstadual, loaded from Cd_CFOPVendaInterestadual.
    ''' </summary>
    Public Property CdCFOPVendaInterestadual() As String
        Get
            Return _cdCFOPVendaInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPVendaInterestadual <> value) Then
                _cdCFOPVendaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String loaded from Cd_CompCFOPCompraEstadual. Like the other CdCompCFOP fields, it has no
    ''' validation and is empty whenever its column is NULL.
    ''' </summary>
    Public Property CdCompCFOPCompraEstadual() As String
        Get
            Return _cdCompCFOPCompraEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPCompraEstadual <> value) Then
                _cdCompCFOPCompraEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCompCFOPCompraEstadual, loaded from
    ''' Cd_CompCFOPCompraInterestadual.
    ''' </summary>
    Public Property CdCompCFOPCompraInterestadual() As String
        Get
            Return _cdCompCFOPCompraInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPCompraInterestadual <> value) Then
                _cdCompCFOPCompraInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String loaded from Cd_CompCFOPDevolucaoEstadual. A NULL column becomes String.Empty.
    ''' </summary>
    Public Property CdCompCFOPDevolucaoEstadual() As String
        Get
            Return _cdCompCFOPDevolucaoEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPDevolucaoEstadual <> value) Then
                _cdCompCFOPDevolucaoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCompCFOPDevolucaoEstadual, loaded from
    ''' Cd_CompCFOPDevolucaoInterestadual.
    ''' </summary>
    Public Property CdCompCFOPDevolucaoInterestadual() As String
        Get
            Return _cdCompCFOPDevolucaoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPDevolucaoInterestadual <> value) Then
                _cdCompCFOPDevolucaoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String loaded from Cd_CompCFOPNotaCupomEstadual and stored apart from
    ''' CdCFOPNotaCupomEstadual.
    ''' </summary>
    Public Property CdCompCFOPNotaCupomEstadual() As String
        Get
            Return _cdCompCFOPNotaCupomEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPNotaCupomEstadual <> value) Then
                _cdCompCFOPNotaCupomEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCompCFOPNotaCupomEstadual, loaded from
    ''' Cd_CompCFOPNotaCupomInterestadual.
    ''' </summary>
    Public Property CdCompCFOPNotaCupomInterestadual() As String
        Get
            Return _cdCompCFOPNotaCupomInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPNotaCupomInterestadual <> value) Then
                _cdCompCFOPNotaCupomInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String loaded from Cd_CompCFOPRemessaConsertoEstadual. No CdCompCFOP field with an
    ''' Interestadual suffix pairs with it.
    ''' </summary>
    Public Property CdCompCFOPRemessaConsertoEstadual() As String
        Get
            Return _cdCompCFOPRemessaConsertoEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPRemessaConsertoEstadual <> value) Then
                _cdCompCFOPRemessaConsertoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String loaded from Cd_CompCFOPSimplesRemessaEstadual. A NULL column becomes String.Empty.
    ''' </summary>
    Public Property CdCompCFOPSimplesRemessaEstadual() As String
        Get
            Return _cdCompCFOPSimplesRemessaEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPSimplesRemessaEstadual <> value) Then
                _cdCompCFOPSimplesRemessaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCompCFOPSimplesRemessaEstadual, loaded from
    ''' Cd_CompCFOPSimplesRemessaInterestadual.
    ''' </summary>
    Public Property CdCompCFOPSimplesRemessaInterestadual() As String
        Get
            Return _cdCompCFOPSimplesRemessaInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPSimplesRemessaInterestadual <> value) Then
                _cdCompCFOPSimplesRemessaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String loaded from Cd_CompCFOPVendaEstadual, kept apart from CdCFOPVendaEstadual.
    ''' </summary>
    Public Property CdCompCFOPVendaEstadual() As String
        Get
            Return _cdCompCFOPVendaEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPVendaEstadual <> value) Then
                _cdCompCFOPVendaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCompCFOPVendaEstadual, loaded from
    ''' Cd_CompCFOPVendaInterestadual.
    ''' </summary>
    Public Property CdCompCFOPVendaInterestadual() As String
        Get
            Return _cdCompCFOPVendaInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCompCFOPVendaInterestadual <> value) Then
                _cdCompCFOPVendaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the key raises the dirty flag like any data field. _consultar, _existe,
    ''' _obterNoCheckSum and _excluir use whatever value is held here at call time, so changing it
    ''' points those calls at a different row.
    ''' </summary>
    Public Property CdNatureza() As Integer
        Get
            Return _cdNatureza
        End Get
        Set(ByVal value As Integer)
            ' The comparison is numeric. Setting 0 on a loaded record raises the flag and makes
            ' the next _incluir draw a new identifier instead of reusing the old code.
            If (_cdNatureza <> value) Then
                _cdNatureza = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean loaded from Ic_DestacarIcmsST. Both Limpar and a NULL column set it to False.
    ''' </summary>
    Public Property IcDestacarIcmsST() As Boolean
        Get
            Return _icDestacarIcmsST
        End Get
        Set(ByVal value As Boolean)
            If (_icDestacarIcmsST <> value) Then
                _icDestacarIcmsST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike IcSincronizando, this is a stored column. Changing it marks the object as changed and
    ''' takes part in the comparison before an update.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If (_icSincronizado <> value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded from Nm_Natureza. An empty or Nothing name blocks both insert and update in _validar
    ''' unless IcSincronizando is True.
    ''' </summary>
    Public Property NmNatureza() As String
        Get
            Return _nmNatureza
        End Get
        Set(ByVal value As String)
            If (_nmNatureza <> value) Then
                _nmNatureza = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String loaded from No_SitTributaria. It is not validated, and a NULL column loads as
    ''' String.Empty.
    ''' </summary>
    Public Property NoSitTributaria() As String
        Get
            Return _noSitTributaria
        End Get
        Set(ByVal value As String)
            If (_noSitTributaria <> value) Then
                _noSitTributaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPOutrasSaidasNaoEspecificadasEstadual. Limpar resets it to
    ''' String.Empty.
    ''' </summary>
    Public Property CdCFOPOutrasSaidasNaoEspecificadasEstadual() As String
        Get
            Return _cdCFOPOutrasSaidasNaoEspecificadasEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPOutrasSaidasNaoEspecificadasEstadual <> value) Then
                _cdCFOPOutrasSaidasNaoEspecificadasEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPOutrasSaidasNaoEspecificadasEstadual, loaded from its
    ''' matching column.
    ''' </summary>
    Public Property CdCFOPOutrasSaidasNaoEspecificadasInterestadual() As String
        Get
            Return _cdCFOPOutrasSaidasNaoEspecificadasInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPOutrasSaidasNaoEspecificadasInterestadual <> value) Then
                _cdCFOPOutrasSaidasNaoEspecificadasInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPComodatoEstadual. It is separate from the Integer
    ''' CdCFOPRemessaDeBemPorComodatoEstadual.
    ''' </summary>
    Public Property CdCFOPComodatoEstadual() As String
        Get
            Return _cdCFOPComodatoEstadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPComodatoEstadual <> value) Then
                _cdCFOPComodatoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPComodatoEstadual, loaded from
    ''' Cd_CFOPComodatoInterestadual.
    ''' </summary>
    Public Property CdCFOPComodatoInterestadual() As String
        Get
            Return _cdCFOPComodatoInterestadual
        End Get
        Set(ByVal value As String)
            If (_cdCFOPComodatoInterestadual <> value) Then
                _cdCFOPComodatoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual and copied
    ''' into clones by _clonarObjeto.
    ''' </summary>
    Public Property CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual() As String
        Get
            Return _CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual <> value) Then
                _CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart, loaded from
    ''' Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual. A NULL column becomes
    ''' String.Empty.
    ''' </summary>
    Public Property CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual() As String
        Get
            Return _CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual <> value) Then
                _CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual and copied
    ''' into clones by _clonarObjeto.
    ''' </summary>
    Public Property CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual() As String
        Get
            Return _CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual <> value) Then
                _CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart, loaded from
    ''' Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual.
    ''' </summary>
    Public Property CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual() As String
        Get
            Return _CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual <> value) Then
                _CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPRetornoDeMercadoriaEstadual. A NULL column becomes
    ''' String.Empty.
    ''' </summary>
    Public Property CdCFOPRetornoDeMercadoriaEstadual() As String
        Get
            Return _CdCFOPRetornoDeMercadoriaEstadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPRetornoDeMercadoriaEstadual <> value) Then
                _CdCFOPRetornoDeMercadoriaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interestadual counterpart of CdCFOPRetornoDeMercadoriaEstadual, loaded from
    ''' Cd_CFOPRetornoDeMercadoriaInterestadual.
    ''' </summary>
    Public Property CdCFOPRetornoDeMercadoriaInterestadual() As String
        Get
            Return _CdCFOPRetornoDeMercadoriaInterestadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPRetornoDeMercadoriaInterestadual <> value) Then
                _CdCFOPRetornoDeMercadoriaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code that _clonarObjeto copies into the clone used for change detection.
    ''' </summary>
    Public Property CdCFOPSubstituicaoEmGarantiaEstadual() As String
        Get
            Return _CdCFOPSubstituicaoEmGarantiaEstadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPSubstituicaoEmGarantiaEstadual <> value) Then
                _CdCFOPSubstituicaoEmGarantiaEstadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String code loaded from Cd_CFOPSubstituicaoEmGarantiaInterestadual. A NULL column becomes
    ''' String.Empty.
    ''' </summary>
    Public Property CdCFOPSubstituicaoEmGarantiaInterestadual() As String
        Get
            Return _CdCFOPSubstituicaoEmGarantiaInterestadual
        End Get
        Set(ByVal value As String)
            If (_CdCFOPSubstituicaoEmGarantiaInterestadual <> value) Then
                _CdCFOPSubstituicaoEmGarantiaInterestadual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Unlike the data properties, setting the checksum does not mark the object as changed.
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
    ''' Setting the edit mode does not mark the object as changed.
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
    ''' Setting this flag does not mark the object as changed.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the reference given to the constructor or to DefinirBDados. Every data layer call in
    ''' this class receives it as its connection argument.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets data fields to empty strings, 0 and False. The dirty flag, edit mode, BDados and
    ''' IcSincronizando are left as they were.
    ''' </summary>
    Public Sub Limpar()

        ' Writing the fields directly rather than through the properties is what keeps the dirty
        ' flag untouched. Routing these assignments through the setters would mark a cleared
        ' object as changed.
        _cdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = 0
        _cdCFOPCompraConsumoEstadual = String.Empty
        _cdCFOPCompraConsumoInterestadual = String.Empty
        _cdCFOPCompraDeBemParaAtivoImobilizadoEstadual = 0
        _cdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = String.Empty
        _cdCFOPCompraEstadual = String.Empty
        _cdCFOPCompraInterestadual = String.Empty
        _cdCFOPCompRemessaConsertoInterestadual = String.Empty
        _cdCFOPDevolucaoConsignacaoEstadual = 0
        _cdCFOPDevolucaoConsignacaoIntestadual = 0
        _cdCFOPDevolucaoEstadual = String.Empty
        _cdCFOPDevolucaoInterestadual = String.Empty
        _cdCFOPDevolucaoRemessaGarantiaEstadual = String.Empty
        _cdCFOPDevolucaoRemessaGarantiaInterestadual = String.Empty
        _cdCFOPEntradaBonificacaoDoacaoBrindeEstadual = String.Empty
        _cdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = String.Empty
        _cdCFOPNotaCupomEstadual = String.Empty
        _cdCFOPNotaCupomInterestadual = String.Empty
        _cdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = 0
        _cdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = 0
        _cdCFOPRemessaConsertoEstadual = String.Empty
        _cdCFOPRemessaConsertoInterestadual = String.Empty
        _cdCFOPRemessaConsignacaoEstadual = 0
        _cdCFOPRemessaConsignacaoIntestadual = 0
        _cdCFOPRemessaDeBemPorComodatoEstadual = 0
        _cdCFOPRemessaDeBemPorComodatoInterestadual = 0
        _cdCFOPSimplesRemessaEstadual = String.Empty
        _cdCFOPSimplesRemessaInterestadual = String.Empty
        _cdCFOPTransferenciaEntreFiliaisEstadual = String.Empty
        _cdCFOPTransferenciaEntreFiliaisInterestadual = String.Empty
        _cdCFOPTrocaProdutoEstadual = String.Empty
        _cdCFOPTrocaProdutoInterestadual = String.Empty
        _cdCFOPVendaAntecipadaEstadual = 0
        _cdCFOPVendaAntecipadaInterestadual = 0
        _cdCFOPVendaEstadual = String.Empty
        _cdCFOPVendaInterestadual = String.Empty
        _cdCompCFOPCompraEstadual = String.Empty
        _cdCompCFOPCompraInterestadual = String.Empty
        _cdCompCFOPDevolucaoEstadual = String.Empty
        _cdCompCFOPDevolucaoInterestadual = String.Empty
        _cdCompCFOPNotaCupomEstadual = String.Empty
        _cdCompCFOPNotaCupomInterestadual = String.Empty
        _cdCompCFOPRemessaConsertoEstadual = String.Empty
        _cdCompCFOPSimplesRemessaEstadual = String.Empty
        _cdCompCFOPSimplesRemessaInterestadual = String.Empty
        _cdCompCFOPVendaEstadual = String.Empty
        _cdCompCFOPVendaInterestadual = String.Empty
        ' With the key back at 0, a following _consultar throws and a following _incluir draws a
        ' new identifier.
        _cdNatureza = 0
        _icDestacarIcmsST = False
        _icSincronizado = False
        _nmNatureza = String.Empty
        _noSitTributaria = String.Empty
        _cdCFOPOutrasSaidasNaoEspecificadasEstadual = String.Empty
        _cdCFOPOutrasSaidasNaoEspecificadasInterestadual = String.Empty
        _cdCFOPComodatoEstadual = String.Empty
        _cdCFOPComodatoInterestadual = String.Empty
        ' Clearing the checksum to 0 means an Alterar save from a cleared object passes only if
        ' the stored checksum is also 0.
        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' True when any data property changed value since the last _consultar. An object that was
    ''' never loaded starts as False.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Replaces the connection used by every later load, save and delete on this object. Clones
    ''' made afterwards take the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        ' Only the reference is swapped. Field values and the dirty flag stay as they were, so a
        ' record loaded through one connection can be saved through another.
        _BDados = BDados

    End Sub

#Region "Metodos BAI Data Access Interface"

    ''' <summary>
    ''' Loads the row for CdNatureza through the data layer into this object. NULL strings become
    ''' String.Empty and NULL numbers become 0 or False.
    ''' </summary>
    Friend Sub _consultar()

        ' A code of 0 is refused before any database access. 0 is also what an unset or cleared
        ' record holds.
        If (CdNatureza = 0) Then
            ' Raised before a DAL is created or any reader is opened, so the Finally block below
            ' has nothing to close on this path.
            Throw New Exception("Erro na consulta da NaturezaProduto, não foi informado o código para pesquisa")
        End If

        ' The reader starts as Nothing so the Finally block can tell whether the data layer
        ' returned one before something failed.
        Dim vDAL As INaturezaProdutoDAL
        Dim vObjReader As DbDataReader = Nothing

        ' A new DAL comes from the factory on each call. No DAL instance is kept on the object
        ' between operations.
        vDAL = FabricaDeDados.FabricarNaturezaProdutoDAL()

        Try
            ' The query is keyed on the current CdNatureza, which the guard above has already made
            ' non-zero.
            vObjReader = vDAL._consultar(BDados, CdNatureza, "")

            ' Only the first row is read, and an empty result skips every assignment. If a
            ' conversion throws partway through, fields assigned before it keep their new values
            ' and the dirty-flag reset below never runs, so FoiAtualizado may stay True.
            If (vObjReader.Read) Then

                ' Each column is tested against DBNull.Value before CType, because converting
                ' DBNull to Integer, String or Boolean throws an InvalidCastException.
                If Not (vObjReader("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao") Is DBNull.Value) Then
                    CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = CType(vObjReader("Cd_CFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao"), Integer)
                Else
                    ' Assigning Nothing to an Integer property stores 0. A NULL column and a
                    ' stored 0 load identically, and Limpar uses 0 for the same fields.
                    CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = Nothing
                End If

                If Not (vObjReader("Cd_CFOPCompraConsumoEstadual") Is DBNull.Value) Then
                    ' String columns fall back to String.Empty, so each String field read here
                    ' holds text, possibly empty, after a successful load rather than Nothing.
                    CdCFOPCompraConsumoEstadual = CType(vObjReader("Cd_CFOPCompraConsumoEstadual"), String)
                Else
                    CdCFOPCompraConsumoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPCompraConsumoInterestadual") Is DBNull.Value) Then
                    CdCFOPCompraConsumoInterestadual = CType(vObjReader("Cd_CFOPCompraConsumoInterestadual"), String)
                Else
                    CdCFOPCompraConsumoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual") Is DBNull.Value) Then
                    CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = CType(vObjReader("Cd_CFOPCompraDeBemParaAtivoImobilizadoEstadual"), Integer)
                Else
                    CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual") Is DBNull.Value) Then
                    CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = CType(vObjReader("Cd_CFOPCompraDeBemParaAtivoImobilizadoInterestadual"), String)
                Else
                    CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPCompraEstadual") Is DBNull.Value) Then
                    CdCFOPCompraEstadual = CType(vObjReader("Cd_CFOPCompraEstadual"), String)
                Else
                    CdCFOPCompraEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPCompraInterestadual") Is DBNull.Value) Then
                    CdCFOPCompraInterestadual = CType(vObjReader("Cd_CFOPCompraInterestadual"), String)
                Else
                    CdCFOPCompraInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPCompRemessaConsertoInterestadual") Is DBNull.Value) Then
                    CdCFOPCompRemessaConsertoInterestadual = CType(vObjReader("Cd_CFOPCompRemessaConsertoInterestadual"), String)
                Else
                    CdCFOPCompRemessaConsertoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPDevolucaoConsignacaoEstadual") Is DBNull.Value) Then
                    CdCFOPDevolucaoConsignacaoEstadual = CType(vObjReader("Cd_CFOPDevolucaoConsignacaoEstadual"), Integer)
                Else
                    CdCFOPDevolucaoConsignacaoEstadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPDevolucaoConsignacaoIntestadual") Is DBNull.Value) Then
                    CdCFOPDevolucaoConsignacaoIntestadual = CType(vObjReader("Cd_CFOPDevolucaoConsignacaoIntestadual"), Integer)
                Else
                    CdCFOPDevolucaoConsignacaoIntestadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPDevolucaoEstadual") Is DBNull.Value) Then
                    CdCFOPDevolucaoEstadual = CType(vObjReader("Cd_CFOPDevolucaoEstadual"), String)
                Else
                    CdCFOPDevolucaoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPDevolucaoInterestadual") Is DBNull.Value) Then
                    CdCFOPDevolucaoInterestadual = CType(vObjReader("Cd_CFOPDevolucaoInterestadual"), String)
                Else
                    CdCFOPDevolucaoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPDevolucaoRemessaGarantiaEstadual") Is DBNull.Value) Then
                    CdCFOPDevolucaoRemessaGarantiaEstadual = CType(vObjReader("Cd_CFOPDevolucaoRemessaGarantiaEstadual"), String)
                Else
                    CdCFOPDevolucaoRemessaGarantiaEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPDevolucaoRemessaGarantiaInterestadual") Is DBNull.Value) Then
                    CdCFOPDevolucaoRemessaGarantiaInterestadual = CType(vObjReader("Cd_CFOPDevolucaoRemessaGarantiaInterestadual"), String)
                Else
                    CdCFOPDevolucaoRemessaGarantiaInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual") Is DBNull.Value) Then
                    CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = CType(vObjReader("Cd_CFOPEntradaBonificacaoDoacaoBrindeEstadual"), String)
                Else
                    CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual") Is DBNull.Value) Then
                    CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = CType(vObjReader("Cd_CFOPEntradaBonificacaoDoacaoBrindeInterestadual"), String)
                Else
                    CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPNotaCupomEstadual") Is DBNull.Value) Then
                    CdCFOPNotaCupomEstadual = CType(vObjReader("Cd_CFOPNotaCupomEstadual"), String)
                Else
                    CdCFOPNotaCupomEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPNotaCupomInterestadual") Is DBNull.Value) Then
                    CdCFOPNotaCupomInterestadual = CType(vObjReader("Cd_CFOPNotaCupomInterestadual"), String)
                Else
                    CdCFOPNotaCupomInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual") Is DBNull.Value) Then
                    CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = CType(vObjReader("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeEstadual"), Integer)
                Else
                    CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual") Is DBNull.Value) Then
                    CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = CType(vObjReader("Cd_CFOPRemessaBonificacaoDoacaoOuBrindeInterestadual"), Integer)
                Else
                    CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPRemessaConsertoEstadual") Is DBNull.Value) Then
                    CdCFOPRemessaConsertoEstadual = CType(vObjReader("Cd_CFOPRemessaConsertoEstadual"), String)
                Else
                    CdCFOPRemessaConsertoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRemessaConsertoInterestadual") Is DBNull.Value) Then
                    CdCFOPRemessaConsertoInterestadual = CType(vObjReader("Cd_CFOPRemessaConsertoInterestadual"), String)
                Else
                    CdCFOPRemessaConsertoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRemessaConsignacaoEstadual") Is DBNull.Value) Then
                    CdCFOPRemessaConsignacaoEstadual = CType(vObjReader("Cd_CFOPRemessaConsignacaoEstadual"), Integer)
                Else
                    CdCFOPRemessaConsignacaoEstadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPRemessaConsignacaoIntestadual") Is DBNull.Value) Then
                    CdCFOPRemessaConsignacaoIntestadual = CType(vObjReader("Cd_CFOPRemessaConsignacaoIntestadual"), Integer)
                Else
                    CdCFOPRemessaConsignacaoIntestadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPRemessaDeBemPorComodatoEstadual") Is DBNull.Value) Then
                    CdCFOPRemessaDeBemPorComodatoEstadual = CType(vObjReader("Cd_CFOPRemessaDeBemPorComodatoEstadual"), Integer)
                Else
                    CdCFOPRemessaDeBemPorComodatoEstadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPRemessaDeBemPorComodatoInterestadual") Is DBNull.Value) Then
                    CdCFOPRemessaDeBemPorComodatoInterestadual = CType(vObjReader("Cd_CFOPRemessaDeBemPorComodatoInterestadual"), Integer)
                Else
                    CdCFOPRemessaDeBemPorComodatoInterestadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPSimplesRemessaEstadual") Is DBNull.Value) Then
                    CdCFOPSimplesRemessaEstadual = CType(vObjReader("Cd_CFOPSimplesRemessaEstadual"), String)
                Else
                    CdCFOPSimplesRemessaEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPSimplesRemessaInterestadual") Is DBNull.Value) Then
                    CdCFOPSimplesRemessaInterestadual = CType(vObjReader("Cd_CFOPSimplesRemessaInterestadual"), String)
                Else
                    CdCFOPSimplesRemessaInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPTransferenciaEntreFiliaisEstadual") Is DBNull.Value) Then
                    CdCFOPTransferenciaEntreFiliaisEstadual = CType(vObjReader("Cd_CFOPTransferenciaEntreFiliaisEstadual"), String)
                Else
                    CdCFOPTransferenciaEntreFiliaisEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPTransferenciaEntreFiliaisInterestadual") Is DBNull.Value) Then
                    CdCFOPTransferenciaEntreFiliaisInterestadual = CType(vObjReader("Cd_CFOPTransferenciaEntreFiliaisInterestadual"), String)
                Else
                    CdCFOPTransferenciaEntreFiliaisInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPTrocaProdutoEstadual") Is DBNull.Value) Then
                    CdCFOPTrocaProdutoEstadual = CType(vObjReader("Cd_CFOPTrocaProdutoEstadual"), String)
                Else
                    CdCFOPTrocaProdutoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPTrocaProdutoInterestadual") Is DBNull.Value) Then
                    CdCFOPTrocaProdutoInterestadual = CType(vObjReader("Cd_CFOPTrocaProdutoInterestadual"), String)
                Else
                    CdCFOPTrocaProdutoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPVendaAntecipadaEstadual") Is DBNull.Value) Then
                    CdCFOPVendaAntecipadaEstadual = CType(vObjReader("Cd_CFOPVendaAntecipadaEstadual"), Integer)
                Else
                    CdCFOPVendaAntecipadaEstadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPVendaAntecipadaInterestadual") Is DBNull.Value) Then
                    CdCFOPVendaAntecipadaInterestadual = CType(vObjReader("Cd_CFOPVendaAntecipadaInterestadual"), Integer)
                Else
                    CdCFOPVendaAntecipadaInterestadual = Nothing
                End If

                If Not (vObjReader("Cd_CFOPVendaEstadual") Is DBNull.Value) Then
                    CdCFOPVendaEstadual = CType(vObjReader("Cd_CFOPVendaEstadual"), String)
                Else
                    CdCFOPVendaEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPVendaInterestadual") Is DBNull.Value) Then
                    CdCFOPVendaInterestadual = CType(vObjReader("Cd_CFOPVendaInterestadual"), String)
                Else
                    CdCFOPVendaInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPCompraEstadual") Is DBNull.Value) Then
                    CdCompCFOPCompraEstadual = CType(vObjReader("Cd_CompCFOPCompraEstadual"), String)
                Else
                    CdCompCFOPCompraEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPCompraInterestadual") Is DBNull.Value) Then
                    CdCompCFOPCompraInterestadual = CType(vObjReader("Cd_CompCFOPCompraInterestadual"), String)
                Else
                    CdCompCFOPCompraInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPDevolucaoEstadual") Is DBNull.Value) Then
                    CdCompCFOPDevolucaoEstadual = CType(vObjReader("Cd_CompCFOPDevolucaoEstadual"), String)
                Else
                    CdCompCFOPDevolucaoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPDevolucaoInterestadual") Is DBNull.Value) Then
                    CdCompCFOPDevolucaoInterestadual = CType(vObjReader("Cd_CompCFOPDevolucaoInterestadual"), String)
                Else
                    CdCompCFOPDevolucaoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPNotaCupomEstadual") Is DBNull.Value) Then
                    CdCompCFOPNotaCupomEstadual = CType(vObjReader("Cd_CompCFOPNotaCupomEstadual"), String)
                Else
                    CdCompCFOPNotaCupomEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPNotaCupomInterestadual") Is DBNull.Value) Then
                    CdCompCFOPNotaCupomInterestadual = CType(vObjReader("Cd_CompCFOPNotaCupomInterestadual"), String)
                Else
                    CdCompCFOPNotaCupomInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPRemessaConsertoEstadual") Is DBNull.Value) Then
                    CdCompCFOPRemessaConsertoEstadual = CType(vObjReader("Cd_CompCFOPRemessaConsertoEstadual"), String)
                Else
                    CdCompCFOPRemessaConsertoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPSimplesRemessaEstadual") Is DBNull.Value) Then
                    CdCompCFOPSimplesRemessaEstadual = CType(vObjReader("Cd_CompCFOPSimplesRemessaEstadual"), String)
                Else
                    CdCompCFOPSimplesRemessaEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPSimplesRemessaInterestadual") Is DBNull.Value) Then
                    CdCompCFOPSimplesRemessaInterestadual = CType(vObjReader("Cd_CompCFOPSimplesRemessaInterestadual"), String)
                Else
                    CdCompCFOPSimplesRemessaInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPVendaEstadual") Is DBNull.Value) Then
                    CdCompCFOPVendaEstadual = CType(vObjReader("Cd_CompCFOPVendaEstadual"), String)
                Else
                    CdCompCFOPVendaEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CompCFOPVendaInterestadual") Is DBNull.Value) Then
                    CdCompCFOPVendaInterestadual = CType(vObjReader("Cd_CompCFOPVendaInterestadual"), String)
                Else
                    CdCompCFOPVendaInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_Natureza") Is DBNull.Value) Then
                    ' The key is overwritten with the stored value. A NULL key column would set it
                    ' to 0, which a later _consultar refuses.
                    CdNatureza = CType(vObjReader("Cd_Natureza"), Integer)
                Else
                    CdNatureza = Nothing
                End If

                If Not (vObjReader("Ic_DestacarIcmsST") Is DBNull.Value) Then
                    IcDestacarIcmsST = CType(vObjReader("Ic_DestacarIcmsST"), Boolean)
                Else
                    ' Nothing assigned to a Boolean is False. A NULL flag column loads the same as
                    ' a stored False.
                    IcDestacarIcmsST = Nothing
                End If

                If Not (vObjReader("Ic_Sincronizado") Is DBNull.Value) Then
                    IcSincronizado = CType(vObjReader("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If

                If Not (vObjReader("Nm_Natureza") Is DBNull.Value) Then
                    NmNatureza = CType(vObjReader("Nm_Natureza"), String)
                Else
                    NmNatureza = String.Empty
                End If

                If Not (vObjReader("No_SitTributaria") Is DBNull.Value) Then
                    NoSitTributaria = CType(vObjReader("No_SitTributaria"), String)
                Else
                    NoSitTributaria = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual") Is DBNull.Value) Then
                    CdCFOPOutrasSaidasNaoEspecificadasEstadual = CType(vObjReader("Cd_CFOPOutrasSaidasNaoEspecificadasEstadual"), String)
                Else
                    CdCFOPOutrasSaidasNaoEspecificadasEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual") Is DBNull.Value) Then
                    CdCFOPOutrasSaidasNaoEspecificadasInterestadual = CType(vObjReader("Cd_CFOPOutrasSaidasNaoEspecificadasInterestadual"), String)
                Else
                    CdCFOPOutrasSaidasNaoEspecificadasInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPComodatoEstadual") Is DBNull.Value) Then
                    CdCFOPComodatoEstadual = CType(vObjReader("Cd_CFOPComodatoEstadual"), String)
                Else
                    CdCFOPComodatoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPComodatoInterestadual") Is DBNull.Value) Then
                    CdCFOPComodatoInterestadual = CType(vObjReader("Cd_CFOPComodatoInterestadual"), String)
                Else
                    CdCFOPComodatoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value) Then
                    CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = CType(vObjReader("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual"), String)
                Else
                    CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value) Then
                    CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = CType(vObjReader("Cd_CFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual"), String)
                Else
                    CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual") Is DBNull.Value) Then
                    CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = CType(vObjReader("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoEstadual"), String)
                Else
                    CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual") Is DBNull.Value) Then
                    CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = CType(vObjReader("Cd_CFOPComplementoDeIcmsStAspectoQuantitativoInterestadual"), String)
                Else
                    CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRetornoDeMercadoriaEstadual") Is DBNull.Value) Then
                    CdCFOPRetornoDeMercadoriaEstadual = CType(vObjReader("Cd_CFOPRetornoDeMercadoriaEstadual"), String)
                Else
                    CdCFOPRetornoDeMercadoriaEstadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value) Then
                    CdCFOPRetornoDeMercadoriaInterestadual = CType(vObjReader("Cd_CFOPRetornoDeMercadoriaInterestadual"), String)
                Else
                    CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPRetornoDeMercadoriaInterestadual") Is DBNull.Value) Then
                    CdCFOPRetornoDeMercadoriaInterestadual = CType(vObjReader("Cd_CFOPRetornoDeMercadoriaInterestadual"), String)
                Else
                    CdCFOPRetornoDeMercadoriaInterestadual = String.Empty
                End If

                If Not (vObjReader("Cd_CFOPSubstituicaoEmGarantiaInterestadual") Is DBNull.Value) Then
                    CdCFOPSubstituicaoEmGarantiaInterestadual = CType(vObjReader("Cd_CFOPSubstituicaoEmGarantiaInterestadual"), String)
                Else
                    CdCFOPSubstituicaoEmGarantiaInterestadual = String.Empty
                End If

                If Not (vObjReader("No_CheckSum") Is DBNull.Value) Then
                    ' Read after all the data columns. A NULL stored checksum becomes 0, the same
                    ' value Limpar uses. The setter does not touch the dirty flag.
                    NoCheckSum = CType(vObjReader("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If
            End If
            ' All the assignments above go through the property setters, which set the dirty flag.
            ' Clearing it here means a freshly loaded object reports FoiAtualizado = False. The
            ' flag is also cleared when no row was found, and in that case every field keeps the
            ' value it had before the call.
            _icFoiAtualizado = False
        Catch vEx As Exception
            ' The catch only passes the exception on, and the reader is closed in Finally.
            Throw vEx
        Finally
            ' The reader is closed whether the read succeeded or threw, so the data layer's
            ' resources are released on both paths.
            If Not vObjReader Is Nothing Then
                vObjReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves by insert or update depending on NoEdicaoObjeto. Errors from validation or the data
    ''' layer reach the caller unchanged in type.
    ''' </summary>
    Friend Sub _salvar()

        Try

            ' Dispatch on the edit mode the caller set. Incluir and Alterar are honoured without
            ' checking whether the row exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                ' Insert path. _incluir assigns a code only when CdNatureza is 0, so Incluir with
                ' a non-zero code goes straight to validation and the data layer's insert using
                ' that code.
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                ' Update path. Because the mode is Alterar, _validar also runs the checksum
                ' comparison before anything is written.
                _alterar()
            Else

                ' The edit mode is neither Incluir nor Alterar, so the choice depends on whether
                ' the code already exists. Because the mode is not Alterar on this path, _validar
                ' skips the checksum comparison.
                Dim vDAL As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL()

                ' Example: a record with CdNatureza 5 that the data layer reports as existing goes
                ' to _alterar without the checksum check. One reported as missing goes to _incluir
                ' and keeps 5 as its code.
                If vDAL._existe(BDados, Me.CdNatureza) Then
                    _alterar()
                Else
                    _incluir()
                End If

            End If

        Catch vEx As Exception
            ' Exceptions from _incluir, _alterar or _existe pass through this catch unchanged.
            Throw vEx
        End Try

    End Sub

    ''' <summary>
    ''' Inserts this record, assigning a new identifier first when CdNatureza is 0, and validates
    ''' before the insert.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            Dim dal As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL

            ' A code of 0 means a new record that needs an identifier. It must be assigned before
            ' _validar, because _validar rejects a code of 0.
            If Me.CdNatureza = 0 Then
                ' The same DAL instance that will perform the insert supplies the identifier,
                ' through the same BDados.
                Me.CdNatureza = _consultarIdentificadorNaturezaProduto(dal)
            End If

            ' In Incluir mode the checksum check is skipped, so only the code and the name are
            ' required. If validation throws now, CdNatureza keeps the code just assigned, and a
            ' retry reuses it instead of drawing another.
            _validar()

            ' The whole object is passed to the data layer, not individual values.
            dal._incluir(BDados, Me)

        Catch vEx As Exception
            ' Errors from identifier lookup, validation or insert reach the caller through this
            ' rethrow.
            Throw vEx
        End Try

    End Function

    ''' <summary>
    ''' Validates, then updates the stored row only when its values differ from this object.
    ''' </summary>
    Friend Function _alterar() As Object

        Try

            ' Validation runs before the change detection. A stale or invalid record throws even
            ' if none of its values differ from the stored row.
            _validar()

            ' The DAL is created only after validation passes. If validation was skipped because
            ' IcSincronizando is True and CdNatureza is 0, the reload inside _registroFoiAlterado
            ' throws the _consultar error instead.
            Dim dal As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL

            ' Reloads the stored row and compares it with this object. The update is sent only
            ' when something differs, so saving an unchanged record costs one read and no write.
            If Me._registroFoiAlterado() Then
                ' Like the insert, the update receives the whole object.
                dal._alterar(BDados, Me)
            End If

        Catch vEx As Exception
            Throw vEx
        End Try

    End Function

    ''' <summary>
    ''' Deletes the stored row for CdNatureza through a newly built DAL. This object's fields, dirty
    ''' flag and edit mode stay as they were, so it still holds the deleted values afterwards.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim vDAL As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL()
            ' Deletion is keyed only on CdNatureza. No validation or checksum comparison runs
            ' first, so a stale copy can still delete the row.
            vDAL._excluir(BDados, Me.CdNatureza)

        Catch vEx As Exception
            Throw vEx
        End Try

    End Sub

    ''' <summary>
    ''' Costs one extra read of the row. It throws through _consultar if CdNatureza is 0.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone keeps this object's CdNatureza and BDados. Its _consultar then overwrites the
        ' data fields with the stored row, so the comparison is current object versus database.
        Dim objGuardado As NaturezaProdutoBO = Me._clonarObjeto

        ' Reloads the stored values into the clone only. If the reload finds no row, the clone
        ' keeps the values copied from this object.
        objGuardado._consultar()

        ' _objetoEIgual returns True for a match, so the result is negated. True here is what
        ' makes _alterar send the update.
        Return Not Me._objetoEIgual(objGuardado)

    End Function

    ''' <summary>
    ''' Builds a detached copy on the same BancoDeDados reference for _registroFoiAlterado to
    ''' reload. Nothing done to the copy reaches this object.
    ''' </summary>
    Friend Function _clonarObjeto() As NaturezaProdutoBO

        ' Only the data fields are copied, through the setters. NoCheckSum, NoEdicaoObjeto and
        ' IcSincronizando are not copied, so the clone starts with the type defaults for those.
        Dim novoObjeto As New NaturezaProdutoBO(BDados)

        ' The copy goes through setters starting from default values, so the clone's dirty flag
        ' ends True whenever a copied value differs from its default, for example a non-zero
        ' CdNatureza. _consultar on the clone clears it again.
        With novoObjeto
            .CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao = CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao
            .CdCFOPCompraConsumoEstadual = CdCFOPCompraConsumoEstadual
            .CdCFOPCompraConsumoInterestadual = CdCFOPCompraConsumoInterestadual
            .CdCFOPCompraDeBemParaAtivoImobilizadoEstadual = CdCFOPCompraDeBemParaAtivoImobilizadoEstadual
            .CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual = CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual
            .CdCFOPCompraEstadual = CdCFOPCompraEstadual
            .CdCFOPCompraInterestadual = CdCFOPCompraInterestadual
            .CdCFOPCompRemessaConsertoInterestadual = CdCFOPCompRemessaConsertoInterestadual
            .CdCFOPDevolucaoConsignacaoEstadual = CdCFOPDevolucaoConsignacaoEstadual
            .CdCFOPDevolucaoConsignacaoIntestadual = CdCFOPDevolucaoConsignacaoIntestadual
            .CdCFOPDevolucaoEstadual = CdCFOPDevolucaoEstadual
            .CdCFOPDevolucaoInterestadual = CdCFOPDevolucaoInterestadual
            .CdCFOPDevolucaoRemessaGarantiaEstadual = CdCFOPDevolucaoRemessaGarantiaEstadual
            .CdCFOPDevolucaoRemessaGarantiaInterestadual = CdCFOPDevolucaoRemessaGarantiaInterestadual
            .CdCFOPEntradaBonificacaoDoacaoBrindeEstadual = CdCFOPEntradaBonificacaoDoacaoBrindeEstadual
            .CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual = CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual
            .CdCFOPNotaCupomEstadual = CdCFOPNotaCupomEstadual
            .CdCFOPNotaCupomInterestadual = CdCFOPNotaCupomInterestadual
            .CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual = CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual
            .CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual = CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual
            .CdCFOPRemessaConsertoEstadual = CdCFOPRemessaConsertoEstadual
            .CdCFOPRemessaConsertoInterestadual = CdCFOPRemessaConsertoInterestadual
            .CdCFOPRemessaConsignacaoEstadual = CdCFOPRemessaConsignacaoEstadual
            .CdCFOPRemessaConsignacaoIntestadual = CdCFOPRemessaConsignacaoIntestadual
            .CdCFOPRemessaDeBemPorComodatoEstadual = CdCFOPRemessaDeBemPorComodatoEstadual
            .CdCFOPRemessaDeBemPorComodatoInterestadual = CdCFOPRemessaDeBemPorComodatoInterestadual
            .CdCFOPSimplesRemessaEstadual = CdCFOPSimplesRemessaEstadual
            .CdCFOPSimplesRemessaInterestadual = CdCFOPSimplesRemessaInterestadual
            .CdCFOPTransferenciaEntreFiliaisEstadual = CdCFOPTransferenciaEntreFiliaisEstadual
            .CdCFOPTransferenciaEntreFiliaisInterestadual = CdCFOPTransferenciaEntreFiliaisInterestadual
            .CdCFOPTrocaProdutoEstadual = CdCFOPTrocaProdutoEstadual
            .CdCFOPTrocaProdutoInterestadual = CdCFOPTrocaProdutoInterestadual
            .CdCFOPVendaAntecipadaEstadual = CdCFOPVendaAntecipadaEstadual
            .CdCFOPVendaAntecipadaInterestadual = CdCFOPVendaAntecipadaInterestadual
            .CdCFOPVendaEstadual = CdCFOPVendaEstadual
            .CdCFOPVendaInterestadual = CdCFOPVendaInterestadual
            .CdCompCFOPCompraEstadual = CdCompCFOPCompraEstadual
            .CdCompCFOPCompraInterestadual = CdCompCFOPCompraInterestadual
            .CdCompCFOPDevolucaoEstadual = CdCompCFOPDevolucaoEstadual
            .CdCompCFOPDevolucaoInterestadual = CdCompCFOPDevolucaoInterestadual
            .CdCompCFOPNotaCupomEstadual = CdCompCFOPNotaCupomEstadual
            .CdCompCFOPNotaCupomInterestadual = CdCompCFOPNotaCupomInterestadual
            .CdCompCFOPRemessaConsertoEstadual = CdCompCFOPRemessaConsertoEstadual
            .CdCompCFOPSimplesRemessaEstadual = CdCompCFOPSimplesRemessaEstadual
            .CdCompCFOPSimplesRemessaInterestadual = CdCompCFOPSimplesRemessaInterestadual
            .CdCompCFOPVendaEstadual = CdCompCFOPVendaEstadual
            .CdCompCFOPVendaInterestadual = CdCompCFOPVendaInterestadual
            ' The key must be copied for the clone's _consultar to look up the same row. Without
            ' it the clone would hold 0 and the reload would throw.
            .CdNatureza = CdNatureza
            .IcDestacarIcmsST = IcDestacarIcmsST
            .IcSincronizado = IcSincronizado
            .NmNatureza = NmNatureza
            .NoSitTributaria = NoSitTributaria
            .CdCFOPOutrasSaidasNaoEspecificadasEstadual = CdCFOPOutrasSaidasNaoEspecificadasEstadual
            .CdCFOPOutrasSaidasNaoEspecificadasInterestadual = CdCFOPOutrasSaidasNaoEspecificadasInterestadual
            .CdCFOPComodatoEstadual = CdCFOPComodatoEstadual
            .CdCFOPComodatoInterestadual = CdCFOPComodatoInterestadual
            .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual
            .CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual
            .CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual
            .CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual
            .CdCFOPRetornoDeMercadoriaEstadual = CdCFOPRetornoDeMercadoriaEstadual
            .CdCFOPRetornoDeMercadoriaInterestadual = CdCFOPRetornoDeMercadoriaInterestadual
            .CdCFOPSubstituicaoEmGarantiaEstadual = CdCFOPSubstituicaoEmGarantiaEstadual
            .CdCFOPSubstituicaoEmGarantiaInterestadual = CdCFOPSubstituicaoEmGarantiaInterestadual
        End With

        ' The clone is returned with this object's data values and its own fresh checksum, edit
        ' mode and sync flag.
        Return novoObjeto

    End Function

    ''' <summary>
    ''' Field-by-field comparison used to decide whether an update is needed.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal NaturezaProdutoBO As NaturezaProdutoBO) As Boolean
        ' The parameter has the same name as the class, so the body works through this local
        ' alias.
        Dim outroItem As NaturezaProdutoBO = NaturezaProdutoBO

        ' The checks stop at the first mismatch and return False without looking at the remaining
        ' fields. For the String fields, VB's <> treats Nothing and String.Empty as equal. A
        ' column loaded as NULL therefore matches a property that was never set.
        If (outroItem.CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao <> CdCFOPBaixaEstoqueDecorrenteDePerdaRouboOuDeterioracao) Then
            ' Integer fields compare numerically, so a code loaded from a NULL column (0) equals
            ' an explicit 0.
            Return False
        ElseIf (outroItem.CdCFOPCompraConsumoEstadual <> CdCFOPCompraConsumoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPCompraConsumoInterestadual <> CdCFOPCompraConsumoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPCompraDeBemParaAtivoImobilizadoEstadual <> CdCFOPCompraDeBemParaAtivoImobilizadoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual <> CdCFOPCompraDeBemParaAtivoImobilizadoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPCompraEstadual <> CdCFOPCompraEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPCompraInterestadual <> CdCFOPCompraInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPCompRemessaConsertoInterestadual <> CdCFOPCompRemessaConsertoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPDevolucaoConsignacaoEstadual <> CdCFOPDevolucaoConsignacaoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPDevolucaoConsignacaoIntestadual <> CdCFOPDevolucaoConsignacaoIntestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPDevolucaoEstadual <> CdCFOPDevolucaoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPDevolucaoInterestadual <> CdCFOPDevolucaoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPDevolucaoRemessaGarantiaEstadual <> CdCFOPDevolucaoRemessaGarantiaEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPDevolucaoRemessaGarantiaInterestadual <> CdCFOPDevolucaoRemessaGarantiaInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPEntradaBonificacaoDoacaoBrindeEstadual <> CdCFOPEntradaBonificacaoDoacaoBrindeEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual <> CdCFOPEntradaBonificacaoDoacaoBrindeInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPNotaCupomEstadual <> CdCFOPNotaCupomEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPNotaCupomInterestadual <> CdCFOPNotaCupomInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual <> CdCFOPRemessaBonificacaoDoacaoOuBrindeEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual <> CdCFOPRemessaBonificacaoDoacaoOuBrindeInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaConsertoEstadual <> CdCFOPRemessaConsertoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaConsertoInterestadual <> CdCFOPRemessaConsertoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaConsignacaoEstadual <> CdCFOPRemessaConsignacaoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaConsignacaoIntestadual <> CdCFOPRemessaConsignacaoIntestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaDeBemPorComodatoEstadual <> CdCFOPRemessaDeBemPorComodatoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRemessaDeBemPorComodatoInterestadual <> CdCFOPRemessaDeBemPorComodatoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPSimplesRemessaEstadual <> CdCFOPSimplesRemessaEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPSimplesRemessaInterestadual <> CdCFOPSimplesRemessaInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPTransferenciaEntreFiliaisEstadual <> CdCFOPTransferenciaEntreFiliaisEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPTransferenciaEntreFiliaisInterestadual <> CdCFOPTransferenciaEntreFiliaisInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPTrocaProdutoEstadual <> CdCFOPTrocaProdutoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPTrocaProdutoInterestadual <> CdCFOPTrocaProdutoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPVendaAntecipadaEstadual <> CdCFOPVendaAntecipadaEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPVendaAntecipadaInterestadual <> CdCFOPVendaAntecipadaInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPVendaEstadual <> CdCFOPVendaEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPVendaInterestadual <> CdCFOPVendaInterestadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPCompraEstadual <> CdCompCFOPCompraEstadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPCompraInterestadual <> CdCompCFOPCompraInterestadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPDevolucaoEstadual <> CdCompCFOPDevolucaoEstadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPDevolucaoInterestadual <> CdCompCFOPDevolucaoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPNotaCupomEstadual <> CdCompCFOPNotaCupomEstadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPNotaCupomInterestadual <> CdCompCFOPNotaCupomInterestadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPRemessaConsertoEstadual <> CdCompCFOPRemessaConsertoEstadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPSimplesRemessaEstadual <> CdCompCFOPSimplesRemessaEstadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPSimplesRemessaInterestadual <> CdCompCFOPSimplesRemessaInterestadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPVendaEstadual <> CdCompCFOPVendaEstadual) Then
            Return False
        ElseIf (outroItem.CdCompCFOPVendaInterestadual <> CdCompCFOPVendaInterestadual) Then
            Return False
        ElseIf (outroItem.CdNatureza <> CdNatureza) Then
            Return False
        ElseIf (outroItem.IcDestacarIcmsST <> IcDestacarIcmsST) Then
            Return False
        ElseIf (outroItem.IcSincronizado <> IcSincronizado) Then
            Return False
        ElseIf (outroItem.NmNatureza <> NmNatureza) Then
            Return False
        ElseIf (outroItem.NoSitTributaria <> NoSitTributaria) Then
            Return False
        ElseIf (outroItem.CdCFOPOutrasSaidasNaoEspecificadasEstadual <> CdCFOPOutrasSaidasNaoEspecificadasEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPOutrasSaidasNaoEspecificadasInterestadual <> CdCFOPOutrasSaidasNaoEspecificadasInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPComodatoEstadual <> CdCFOPComodatoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPComodatoInterestadual <> CdCFOPComodatoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual = CdCFOPRestituicaoDeIcmsStAspectoQuantitativoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual = CdCFOPRestituicaoDeIcmsStAspectoQuantitativoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual = CdCFOPComplementoDeIcmsStAspectoQuantitativoEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual = CdCFOPComplementoDeIcmsStAspectoQuantitativoInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRetornoDeMercadoriaEstadual = CdCFOPRetornoDeMercadoriaEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPRetornoDeMercadoriaInterestadual = CdCFOPRetornoDeMercadoriaInterestadual) Then
            Return False
        ElseIf (outroItem.CdCFOPSubstituicaoEmGarantiaEstadual = CdCFOPSubstituicaoEmGarantiaEstadual) Then
            Return False
        ElseIf (outroItem.CdCFOPSubstituicaoEmGarantiaInterestadual = CdCFOPSubstituicaoEmGarantiaInterestadual) Then
            Return False
        Else
            ' Clearing the alias drops only this method's local reference. The object passed in is
            ' unaffected.
            outroItem = Nothing
            Return True
        End If
    End Function

    ''' <summary>
    ''' The identifier comes from the data layer on the same BancoDeDados, so it is assigned in the
    ''' context of the current connection.
    ''' </summary>
    Private Function _consultarIdentificadorNaturezaProduto(ByRef dal As INaturezaProdutoDAL) As Integer

        ' The identifier is used as returned. If it is 0, _validar rejects the insert with the
        ' required-code error.
        Return dal._consultarIdentificador(BDados)

    End Function

#End Region

#Region "Validacoes"

    ''' <summary>
    ''' Required-field and stale-edit checks for insert and update. It throws ErroValidacaoException
    ''' with the list of failures.
    ''' </summary>
    Private Sub _validar()

        ' The DAL is created before the IcSincronizando check, so it is built even when validation
        ' is then skipped.
        Dim vDALNaturezaProduto As INaturezaProdutoDAL = FabricaDeDados.FabricarNaturezaProdutoDAL
        ' Each entry pairs a property name with its message. The list stays empty when every check
        ' passes.
        Dim vLstExValidacao As New List(Of ExceptionValidacaoVO)
        Dim vExistemErros As Boolean = False

        ' While IcSincronizando is True, every check below is skipped: the stale-edit checksum,
        ' the required code and the required name. The save then goes straight to the data layer.
        If Me.IcSincronizando Then
            ' Leaving here skips every check. _incluir and _alterar then go on to the data layer
            ' with whatever values the object holds.
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Stale-edit guard. It applies only in Alterar mode. The checksum this object got from
            ' its last _consultar must equal the one stored now. If another save changed the row
            ' in between, the values differ and this edit is rejected.
            If Not Me.NoCheckSum = vDALNaturezaProduto._obterNoCheckSum(BDados, Me.CdNatureza) Then
                ' Example: the record loads with checksum 41, and another save changes the stored
                ' value to 42. Since 41 and 42 differ, this entry is added and the remaining
                ' checks still run. The lookup uses the current CdNatureza even when it is 0,
                ' because the code check comes after.
                vLstExValidacao.Add(New ExceptionValidacaoVO("CdNatureza", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                vExistemErros = True
            End If
        End If

        ' Insert assigns a code before reaching here when it is 0, so on that path this fires only
        ' if the data layer returned 0.
        If (Me.CdNatureza = 0) Then
            ' Can be raised together with the stale-edit entry, so one exception may carry two
            ' CdNatureza failures.
            vLstExValidacao.Add(New ExceptionValidacaoVO("CdNatureza", "Obrigatório"))
            vExistemErros = True
        End If

        ' The comparison uses VB string rules, so a name that is Nothing fails this check just
        ' like an empty name.
        If (Me.NmNatureza = String.Empty) Then
            ' Only the name and the code are required here. Every other code field may be empty or
            ' 0.
            vLstExValidacao.Add(New ExceptionValidacaoVO("NmNatureza", "Obrigatório"))
            vExistemErros = True
        End If

        ' All failures are collected first, then thrown together. The caller gets one
        ' ErroValidacaoException listing every failing field, not just the first.
        If (vExistemErros) Then
            ' The message carries the code being saved, so 0 appears when the required-code check
            ' is what failed.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Natureza Produto {0}", Me.CdNatureza.ToString), Nothing, vLstExValidacao)
        End If

    End Sub

#End Region

End Class
