' Holds one product record in memory and moves it between callers and the data layer obtained from
' FabricaDeDados. Callers set properties, and each setter raises _icFoiAtualizado only when the
' value really changes. _consultar and ObterProduto fill the fields straight from a DbDataReader
' and clear that flag. _salvar sends the record to _incluir or _alterar by NoEdicaoObjeto, or by
' an existence query when the mode is neither; both paths run _validar, which gathers every failed
' rule into one ErroValidacaoException. _alterar writes only when a freshly reloaded clone differs
' from this object, while the group, nature and PIS group objects are cached per
' Contexto.IdConexao and every database call goes through the shared BDados.
Imports System.Data.Common

''' <summary>
''' Instances can only be built inside the assembly, since the constructor is Friend. One instance
''' can be reused across records by calling Limpar between them. Limpar resets most data fields, but
''' it keeps the dirty flag, the edit mode, the synchronising switch and the cached related objects.
''' </summary>
Public Class ProdutoBO

#Region "Declarações"

    ''' <summary>
    ''' Data fields mirror the product row. Every property wrapping one of them assigns only when
    ''' the new value differs, and only then sets _icFoiAtualizado, so writing the same value back
    ''' leaves the object clean. The loaders and Limpar write these fields directly and so bypass
    ''' that test.
    ''' </summary>
    Private _cdCEST As String
    Private _cdContaMargemContribuicao As Integer
    Private _cdGrupoNBM As Integer
    Private _cdGrupoProduto As Integer
    Private _cdGrupoTributacaoPIS As Integer
    Private _cdNatureza As Integer
    Private _cdOrigem As String
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdProdutoANP As Integer
    Private _cdProdutoSEF As Integer
    Private _cdUnidade As String
    Private _dsClassificacaoFiscal As String
    Private _dsSiglaProduto As String
    Private _flComplemento As Integer
    Private _flVendBomba As Boolean
    Private _icAtivo As Boolean
    Private _icPermitidoVenderFracaoDeUnidade As Boolean
    Private _icSincronizado As Boolean
    Private _nmProduto As String
    Private _noCalculoValorTotal As Integer
    Private _noChecksumPAF As Integer
    Private _noPresIcms As String
    Private _noSitTributaria As String
    Private _noTipo As Integer
    Private _noTipoProducao As Integer
    Private _noTribIcms As String
    ''' <summary>
    ''' Quantity, rate and value fields mix Double and Decimal. The loaders convert each column with
    ''' CDbl or CDec to match the field's type, and the 0.0R literals used for Decimal fields are
    ''' converted to Decimal zero.
    ''' </summary>
    Private _qtDiferencaInventarioEstoque As Double
    Private _qtEmitir As Double
    Private _qtEstoque As Double
    Private _qtEstoqueMinimo As Decimal
    Private _qtSugestaoDeCompra As Double
    Private _qtVenda As Decimal
    Private _txBaseCalculo As Double
    Private _txIcms As Integer
    Private _txIcmsStAnterior As Decimal
    Private _txIcmsSub As Decimal
    Private _vlBaseCalculoIcmsStAnterior As Decimal
    Private _vlCredIcmsMedio As Decimal
    Private _vlCredIcmsMedioInicial As Double
    Private _vlCustoMedio As Decimal
    Private _vlPreco As Double
    Private _vlPresIcms As Decimal
    Private _dsCalculoValorTotal As String
    Private _dsTipo As String
    Private _dsTipoProducao As String
    Private _dsUnidadeMedida As String
    Private _nmGrupoProduto As String
    Private _nmGrupoTributacaoPIS As String
    Private _nmProdutoANP As String
    Private _icSemGTIN As Boolean
    Private _imProduto As Byte()
    ''' <summary>
    ''' These three fields are loaded by _consultar but are not reset by Limpar. After Limpar they
    ''' keep the previous record's values until the next load or assignment.
    ''' </summary>
    Private _VlUltimoCusto As Decimal
    Private _QtEstoqueInicial As Decimal
    ''' <summary>
    ''' This field holds a cost but is text. _consultar stores the column through CStr, and for NULL
    ''' it assigns the integer 0, which VB converts to the string "0" rather than String.Empty.
    ''' </summary>
    Private _VlCustoMedioInicial As String
    Private _cdGrupoProdutoTef As Integer
    Private _cdCodBarras As String
    ''' <summary>
    ''' Neither loader reads a column into _cdProdutoIntegracao. It changes only through its
    ''' property or through Limpar.
    ''' </summary>
    Private _cdProdutoIntegracao As Int32
    Private _icDestacarIcmsST As Boolean
    Private _dsModalidadeProduto As String

    ''' <summary>
    ''' These three hold control state rather than row data. Their setters assign without a change
    ''' test and never set _icFoiAtualizado. Of the three, Limpar resets only _noCheckSum, which
    ''' _consultar reads from No_CheckSum.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' The connection wrapper is passed to every DAL call and to every related BO this class
    ''' constructs, so all of them share it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False and becomes True on the first setter that changes a value. It returns to False
    ''' only in _consultar, which clears it even when no row is read, and in ObterProduto, which
    ''' clears it only when a row is read.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _IcFoiEncontradoRegistro As Boolean
    ''' <summary>
    ''' Each related-object cache keeps its own copy of the Contexto.IdConexao that was current when
    ''' the cache was built. A mismatch on the next access makes only that cache be rebuilt against
    ''' the current BDados.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    Private _idConexaoCarregadaNatureza As Integer
    Private _idConexaoCarregadaPis As Integer

#End Region

    ''' <summary>
    ''' The reference is stored as given, so this instance and the caller work on the same
    ''' BancoDeDados object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Propriedades"

    ''' <summary>
    ''' Setters compare with VB's &lt;&gt; operator, which treats a Nothing string and String.Empty
    ''' as equal. Assigning "" to a field that is Nothing therefore leaves the flag untouched. A
    ''' real change, for example "A" to "B", sets the flag, and no setter ever clears it.
    ''' </summary>
    Public Property CdCEST() As String
        Get
            Return _cdCEST
        End Get
        Set(ByVal value As String)
            If _cdCEST <> value Then
                _cdCEST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdContaMargemContribuicao() As Integer
        Get
            Return _cdContaMargemContribuicao
        End Get
        Set(ByVal value As Integer)
            If _cdContaMargemContribuicao <> value Then
                _cdContaMargemContribuicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdGrupoNBM() As Integer
        Get
            Return _cdGrupoNBM
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoNBM <> value Then
                _cdGrupoNBM = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdGrupoProduto() As Integer
        Get
            Return _cdGrupoProduto
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoProduto <> value Then
                _cdGrupoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdGrupoTributacaoPIS() As Integer
        Get
            Return _cdGrupoTributacaoPIS
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoTributacaoPIS <> value Then
                _cdGrupoTributacaoPIS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdNatureza() As Integer
        Get
            Return _cdNatureza
        End Get
        Set(ByVal value As Integer)
            If _cdNatureza <> value Then
                _cdNatureza = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdOrigem() As String
        Get
            Return _cdOrigem
        End Get
        Set(ByVal value As String)
            If _cdOrigem <> value Then
                _cdOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is one half of the record key together with CdProduto. _consultar refuses to run when
    ''' it is zero, and _validar reports it as required.
    ''' </summary>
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

    ''' <summary>
    ''' Zero means the product has no code yet. _incluir replaces a zero with a new identifier from
    ''' the DAL, while _consultar throws on it.
    ''' </summary>
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProdutoANP() As Integer
        Get
            Return _cdProdutoANP
        End Get
        Set(ByVal value As Integer)
            If _cdProdutoANP <> value Then
                _cdProdutoANP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProdutoSEF() As Integer
        Get
            Return _cdProdutoSEF
        End Get
        Set(ByVal value As Integer)
            If _cdProdutoSEF <> value Then
                _cdProdutoSEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUnidade() As String
        Get
            Return _cdUnidade
        End Get
        Set(ByVal value As String)
            If _cdUnidade <> value Then
                _cdUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsClassificacaoFiscal() As String
        Get
            Return _dsClassificacaoFiscal
        End Get
        Set(ByVal value As String)
            If _dsClassificacaoFiscal <> value Then
                _dsClassificacaoFiscal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSiglaProduto() As String
        Get
            Return _dsSiglaProduto
        End Get
        Set(ByVal value As String)
            If _dsSiglaProduto <> value Then
                _dsSiglaProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlComplemento() As Integer
        Get
            Return _flComplemento
        End Get
        Set(ByVal value As Integer)
            If _flComplemento <> value Then
                _flComplemento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar skips the rule that limits VlPreco to two decimal places.
    ''' </summary>
    Public Property FlVendBomba() As Boolean
        Get
            Return _flVendBomba
        End Get
        Set(ByVal value As Boolean)
            If _flVendBomba <> value Then
                _flVendBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAtivo() As Boolean
        Get
            Return _icAtivo
        End Get
        Set(ByVal value As Boolean)
            If _icAtivo <> value Then
                _icAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPermitidoVenderFracaoDeUnidade() As Boolean
        Get
            Return _icPermitidoVenderFracaoDeUnidade
        End Get
        Set(ByVal value As Boolean)
            If _icPermitidoVenderFracaoDeUnidade <> value Then
                _icPermitidoVenderFracaoDeUnidade = value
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

    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCalculoValorTotal() As Integer
        Get
            Return _noCalculoValorTotal
        End Get
        Set(ByVal value As Integer)
            If _noCalculoValorTotal <> value Then
                _noCalculoValorTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoChecksumPAF() As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal value As Integer)
            If _noChecksumPAF <> value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPresIcms() As String
        Get
            Return _noPresIcms
        End Get
        Set(ByVal value As String)
            If _noPresIcms <> value Then
                _noPresIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSitTributaria() As String
        Get
            Return _noSitTributaria
        End Get
        Set(ByVal value As String)
            If _noSitTributaria <> value Then
                _noSitTributaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' _validar exempts type 4 from the CdContaMargemContribuicao requirement, and it demands type
    ''' 1 once Kardex entries exist for the product.
    ''' </summary>
    Public Property NoTipo() As Integer
        Get
            Return _noTipo
        End Get
        Set(ByVal value As Integer)
            If _noTipo <> value Then
                _noTipo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoProducao() As Integer
        Get
            Return _noTipoProducao
        End Get
        Set(ByVal value As Integer)
            If _noTipoProducao <> value Then
                _noTipoProducao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This value is text but is used as a number. _validar converts it with CDbl and branches on 0
    ''' and 2.
    ''' </summary>
    Public Property NoTribIcms() As String
        Get
            Return _noTribIcms
        End Get
        Set(ByVal value As String)
            If _noTribIcms <> value Then
                _noTribIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Double setters compare exactly. A value that differs only by rounding noise, such as 0.1 +
    ''' 0.2 against 0.3, still counts as a change and sets the flag.
    ''' </summary>
    Public Property QtDiferencaInventarioEstoque() As Double
        Get
            Return _qtDiferencaInventarioEstoque
        End Get
        Set(ByVal value As Double)
            If _qtDiferencaInventarioEstoque <> value Then
                _qtDiferencaInventarioEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEmitir() As Double
        Get
            Return _qtEmitir
        End Get
        Set(ByVal value As Double)
            If _qtEmitir <> value Then
                _qtEmitir = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoque() As Double
        Get
            Return _qtEstoque
        End Get
        Set(ByVal value As Double)
            If _qtEstoque <> value Then
                _qtEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoqueMinimo() As Decimal
        Get
            Return _qtEstoqueMinimo
        End Get
        Set(ByVal value As Decimal)
            If _qtEstoqueMinimo <> value Then
                _qtEstoqueMinimo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtSugestaoDeCompra() As Double
        Get
            Return _qtSugestaoDeCompra
        End Get
        Set(ByVal value As Double)
            If _qtSugestaoDeCompra <> value Then
                _qtSugestaoDeCompra = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda() As Decimal
        Get
            Return _qtVenda
        End Get
        Set(ByVal value As Decimal)
            If _qtVenda <> value Then
                _qtVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxBaseCalculo() As Double
        Get
            Return _txBaseCalculo
        End Get
        Set(ByVal value As Double)
            If _txBaseCalculo <> value Then
                _txBaseCalculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This rate is an Integer. Any fractional part in the column is lost when a loader converts it
    ''' with CInt.
    ''' </summary>
    Public Property TxIcms() As Integer
        Get
            Return _txIcms
        End Get
        Set(ByVal value As Integer)
            If _txIcms <> value Then
                _txIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxIcmsStAnterior() As Decimal
        Get
            Return _txIcmsStAnterior
        End Get
        Set(ByVal value As Decimal)
            If _txIcmsStAnterior <> value Then
                _txIcmsStAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxIcmsSub() As Decimal
        Get
            Return _txIcmsSub
        End Get
        Set(ByVal value As Decimal)
            If _txIcmsSub <> value Then
                _txIcmsSub = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlBaseCalculoIcmsStAnterior() As Decimal
        Get
            Return _vlBaseCalculoIcmsStAnterior
        End Get
        Set(ByVal value As Decimal)
            If _vlBaseCalculoIcmsStAnterior <> value Then
                _vlBaseCalculoIcmsStAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCredIcmsMedio() As Decimal
        Get
            Return _vlCredIcmsMedio
        End Get
        Set(ByVal value As Decimal)
            If _vlCredIcmsMedio <> value Then
                _vlCredIcmsMedio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCredIcmsMedioInicial() As Double
        Get
            Return _vlCredIcmsMedioInicial
        End Get
        Set(ByVal value As Double)
            If _vlCredIcmsMedioInicial <> value Then
                _vlCredIcmsMedioInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCustoMedio() As Decimal
        Get
            Return _vlCustoMedio
        End Get
        Set(ByVal value As Decimal)
            If _vlCustoMedio <> value Then
                _vlCustoMedio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlPreco() As Double
        Get
            Return _vlPreco
        End Get
        Set(ByVal value As Double)
            If _vlPreco <> value Then
                _vlPreco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlPresIcms() As Decimal
        Get
            Return _vlPresIcms
        End Get
        Set(ByVal value As Decimal)
            If _vlPresIcms <> value Then
                _vlPresIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsCalculoValorTotal() As String
        Get
            Return _dsCalculoValorTotal
        End Get
        Set(ByVal value As String)
            If _dsCalculoValorTotal <> value Then
                _dsCalculoValorTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipo() As String
        Get
            Return _dsTipo
        End Get
        Set(ByVal value As String)
            If _dsTipo <> value Then
                _dsTipo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoProducao() As String
        Get
            Return _dsTipoProducao
        End Get
        Set(ByVal value As String)
            If _dsTipoProducao <> value Then
                _dsTipoProducao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsUnidadeMedida() As String
        Get
            Return _dsUnidadeMedida
        End Get
        Set(ByVal value As String)
            If _dsUnidadeMedida <> value Then
                _dsUnidadeMedida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmGrupoProduto() As String
        Get
            Return _nmGrupoProduto
        End Get
        Set(ByVal value As String)
            If _nmGrupoProduto <> value Then
                _nmGrupoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmGrupoTributacaoPIS() As String
        Get
            Return _nmGrupoTributacaoPIS
        End Get
        Set(ByVal value As String)
            If _nmGrupoTributacaoPIS <> value Then
                _nmGrupoTributacaoPIS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProdutoANP() As String
        Get
            Return _nmProdutoANP
        End Get
        Set(ByVal value As String)
            If _nmProdutoANP <> value Then
                _nmProdutoANP = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSemGTIN() As Boolean
        Get
            Return _icSemGTIN
        End Get
        Set(ByVal value As Boolean)
            If _icSemGTIN <> value Then
                _icSemGTIN = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Arrays are compared by reference, not by content. Passing a different array with the same
    ''' bytes sets the flag, while changing the current array in place does not.
    ''' </summary>
    Public Property ImProduto() As Byte()
        Get
            Return _imProduto
        End Get
        Set(ByVal value As Byte())
            If _imProduto IsNot value Then
                _imProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlUltimoCusto() As Decimal
        Get
            Return _VlUltimoCusto
        End Get
        Set(ByVal value As Decimal)
            If _VlUltimoCusto <> value Then
                _VlUltimoCusto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoqueInicial() As Decimal
        Get
            Return _QtEstoqueInicial
        End Get
        Set(ByVal value As Decimal)
            If _QtEstoqueInicial <> value Then
                _QtEstoqueInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' This value is stored and compared as text. "0" and "0.00" count as different values here and
    ''' in _objetoEIgual.
    ''' </summary>
    Public Property VlCustoMedioInicial() As String
        Get
            Return _VlCustoMedioInicial
        End Get
        Set(ByVal value As String)
            If _VlCustoMedioInicial <> value Then
                _VlCustoMedioInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdGrupoProdutoTef() As Integer
        Get
            Return _cdGrupoProdutoTef
        End Get
        Set(ByVal value As Integer)
            If _cdGrupoProdutoTef <> value Then
                _cdGrupoProdutoTef = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both loaders read Cd_CodBarras into this field. ObterProduto's barcode filter, however, is a
    ''' separate Int32 parameter, not this field.
    ''' </summary>
    Public Property CdCodBarras() As String
        Get
            Return _cdCodBarras
        End Get
        Set(ByVal value As String)
            If _cdCodBarras <> value Then
                _cdCodBarras = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProdutoIntegracao() As Int32
        Get
            Return _cdProdutoIntegracao
        End Get
        Set(ByVal value As Int32)
            If _cdProdutoIntegracao <> value Then
                _cdProdutoIntegracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcDestacarIcmsST() As Boolean
        Get
            Return _icDestacarIcmsST
        End Get
        Set(ByVal value As Boolean)
            If _icDestacarIcmsST <> value Then
                _icDestacarIcmsST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsModalidadeProduto() As String
        Get
            Return _dsModalidadeProduto
        End Get
        Set(ByVal value As String)
            If _dsModalidadeProduto <> value Then
                _dsModalidadeProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' _validar compares this value with the checksum stored in the database when NoEdicaoObjeto is
    ''' Alterar. For example, if it was loaded as 7 and the row now holds 8, the update is refused.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' This mode picks the save path in _salvar and turns on the checksum check in _validar. Limpar
    ''' does not reset it, so a reused instance keeps the mode of the previous record.
    ''' </summary>
    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' While True, _validar returns at its first step. _incluir and _alterar then hand the fields
    ''' to the DAL without any rule being checked.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' The property is read-only. DefinirBDados is the only way to point an existing instance at
    ''' another BancoDeDados.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Limpa o objeto para que seja possível reutilizar
    ''' </summary>
    Public Sub Limpar()
        ' Fields are written directly, so the dirty flag, NoEdicaoObjeto, IcSincronizando, the
        ' related-object caches and their connection stamps all survive. Booleans set to Nothing
        ' become False.
        _cdCEST = String.Empty
        _cdContaMargemContribuicao = 0
        _cdGrupoNBM = 0
        _cdGrupoProduto = 0
        _cdGrupoTributacaoPIS = 0
        _cdNatureza = 0
        _cdOrigem = String.Empty
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _cdProdutoANP = 0
        _cdProdutoSEF = 0
        _cdUnidade = String.Empty
        _dsCalculoValorTotal = String.Empty
        _dsClassificacaoFiscal = String.Empty
        _dsSiglaProduto = String.Empty
        _flComplemento = 0
        _flVendBomba = Nothing
        _icAtivo = Nothing
        _icPermitidoVenderFracaoDeUnidade = Nothing
        _icSincronizado = Nothing
        _nmProduto = String.Empty
        _noCalculoValorTotal = 0
        _noChecksumPAF = 0
        _noPresIcms = String.Empty
        _noSitTributaria = String.Empty
        _noTipo = 0
        _noTipoProducao = 0
        _noTribIcms = String.Empty
        _qtDiferencaInventarioEstoque = 0.0R
        _qtEmitir = 0.0R
        _qtEstoque = 0.0R
        _qtEstoqueMinimo = 0.0R
        _qtSugestaoDeCompra = 0.0R
        _qtVenda = 0.0R
        _txBaseCalculo = 0.0R
        _txIcms = 0
        _txIcmsStAnterior = 0.0R
        _txIcmsSub = 0.0R
        _vlBaseCalculoIcmsStAnterior = 0.0R
        _vlCredIcmsMedio = 0.0R
        _vlCredIcmsMedioInicial = 0.0R
        _vlCustoMedio = 0.0R
        _vlPreco = 0.0R
        _vlPresIcms = 0.0R
        _dsCalculoValorTotal = String.Empty
        _dsTipo = String.Empty
        _dsTipoProducao = String.Empty
        _dsUnidadeMedida = String.Empty
        _nmGrupoProduto = String.Empty
        _nmGrupoTributacaoPIS = String.Empty
        _nmProdutoANP = String.Empty
        _icSemGTIN = Nothing
        ' The image becomes Nothing, not an empty array, which matches what both loaders store for
        ' a NULL image column.
        _imProduto = Nothing
        _cdGrupoProdutoTef = 0
        _cdCodBarras = String.Empty
        _cdProdutoIntegracao = 0
        _icDestacarIcmsST = Nothing
        _dsModalidadeProduto = String.Empty

        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Verifica se houve alguma alteração de valor nos campos do registro
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Reports only what the setters have recorded since the last load. It does not compare
        ' with the database; _registroFoiAlterado does that.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Later DAL calls and newly built related objects use the new BancoDeDados. A cached group,
    ''' nature or PIS object keeps the one it was built with until its cache is rebuilt.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Reserva o registro em memória
    ''' </summary>
    Friend Sub _consultar()
        ' Both keys are required before querying. A zero in either one stops with a plain
        ' Exception, not an ErroValidacaoException.
        If _cdPessoaUsuaria = 0 OrElse _cdProduto = 0 Then
            Throw New System.Exception("Erro na consulta da Produto, não foi informado o código para pesquisa")
        End If

        Dim dal As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
        Dim dr As DbDataReader = Nothing
        Try
            ' Only the two keys are taken from this object; the remaining arguments are the same
            ' fixed values on every call. Only the first row is read. If none comes back, every
            ' field keeps its current value.
            dr = dal._consultar(Me.BDados(), _cdPessoaUsuaria, _cdProduto, 0, "", "", 0, -1, -1, "", False, "")
            If dr.Read Then
                ' Each column follows the same pattern: NULL becomes 0, False, String.Empty or
                ' Nothing; otherwise the value is converted to the field's type. A column name
                ' missing from the result makes the reader's indexer throw, which aborts the load
                ' midway with the earlier fields already overwritten.
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    ' The keys are overwritten from the row too, so after a successful read the
                    ' object shows exactly the keys the database returned.
                    _cdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    _cdPessoaUsuaria = 0
                End If
                If dr("Cd_Produto") IsNot DBNull.Value Then
                    _cdProduto = CInt(dr("Cd_Produto"))
                Else
                    _cdProduto = 0
                End If
                If dr("Cd_ContaMargemContribuicao") IsNot DBNull.Value Then
                    _cdContaMargemContribuicao = CInt(dr("Cd_ContaMargemContribuicao"))
                Else
                    _cdContaMargemContribuicao = 0
                End If
                If dr("Cd_CEST") IsNot DBNull.Value Then
                    _cdCEST = CStr(dr("Cd_CEST"))
                Else
                    _cdCEST = String.Empty
                End If
                If dr("Cd_GrupoNBM") IsNot DBNull.Value Then
                    _cdGrupoNBM = CInt(dr("Cd_GrupoNBM"))
                Else
                    _cdGrupoNBM = 0
                End If
                If dr("Cd_GrupoProduto") IsNot DBNull.Value Then
                    _cdGrupoProduto = CInt(dr("Cd_GrupoProduto"))
                Else
                    _cdGrupoProduto = 0
                End If
                If dr("Cd_GrupoTributacaoPIS") IsNot DBNull.Value Then
                    _cdGrupoTributacaoPIS = CInt(dr("Cd_GrupoTributacaoPIS"))
                Else
                    _cdGrupoTributacaoPIS = 0
                End If
                If dr("Cd_Natureza") IsNot DBNull.Value Then
                    _cdNatureza = CInt(dr("Cd_Natureza"))
                Else
                    _cdNatureza = 0
                End If
                If dr("Cd_Origem") IsNot DBNull.Value Then
                    _cdOrigem = CStr(dr("Cd_Origem"))
                Else
                    _cdOrigem = String.Empty
                End If
                If dr("Cd_ProdutoANP") IsNot DBNull.Value Then
                    _cdProdutoANP = CInt(dr("Cd_ProdutoANP"))
                Else
                    _cdProdutoANP = 0
                End If
                If dr("Cd_ProdutoSEF") IsNot DBNull.Value Then
                    _cdProdutoSEF = CInt(dr("Cd_ProdutoSEF"))
                Else
                    _cdProdutoSEF = 0
                End If
                If dr("Cd_Unidade") IsNot DBNull.Value Then
                    _cdUnidade = CStr(dr("Cd_Unidade"))
                Else
                    _cdUnidade = String.Empty
                End If
                If dr("Ds_CalculoValorTotal") IsNot DBNull.Value Then
                    _dsCalculoValorTotal = CStr(dr("Ds_CalculoValorTotal"))
                Else
                    _dsCalculoValorTotal = String.Empty
                End If
                If dr("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then
                    _dsClassificacaoFiscal = CStr(dr("Ds_ClassificacaoFiscal"))
                Else
                    _dsClassificacaoFiscal = String.Empty
                End If
                If dr("Ds_SiglaProduto") IsNot DBNull.Value Then
                    _dsSiglaProduto = CStr(dr("Ds_SiglaProduto"))
                Else
                    _dsSiglaProduto = String.Empty
                End If
                If dr("Fl_Complemento") IsNot DBNull.Value Then
                    _flComplemento = CInt(dr("Fl_Complemento"))
                Else
                    _flComplemento = 0
                End If
                If dr("Fl_VendBomba") IsNot DBNull.Value Then
                    ' CBool accepts bit and numeric columns, and any nonzero number becomes True.
                    _flVendBomba = CBool(dr("Fl_VendBomba"))
                Else
                    _flVendBomba = False
                End If
                If dr("Ic_Ativo") IsNot DBNull.Value Then
                    _icAtivo = CBool(dr("Ic_Ativo"))
                Else
                    _icAtivo = False
                End If
                If dr("Ic_PermitidoVenderFracaoDeUnidade") IsNot DBNull.Value Then
                    _icPermitidoVenderFracaoDeUnidade = CBool(dr("Ic_PermitidoVenderFracaoDeUnidade"))
                Else
                    _icPermitidoVenderFracaoDeUnidade = False
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    _icSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    _icSincronizado = False
                End If
                If dr("Nm_Produto") IsNot DBNull.Value Then
                    _nmProduto = CStr(dr("Nm_Produto"))
                Else
                    _nmProduto = String.Empty
                End If
                If dr("No_CalculoValorTotal") IsNot DBNull.Value Then
                    _noCalculoValorTotal = CInt(dr("No_CalculoValorTotal"))
                Else
                    _noCalculoValorTotal = 0
                End If
                If dr("No_ChecksumPAF") IsNot DBNull.Value Then
                    _noChecksumPAF = CInt(dr("No_ChecksumPAF"))
                Else
                    _noChecksumPAF = 0
                End If
                If dr("No_PresIcms") IsNot DBNull.Value Then
                    _noPresIcms = CStr(dr("No_PresIcms"))
                Else
                    _noPresIcms = String.Empty
                End If
                If dr("No_SitTributaria") IsNot DBNull.Value Then
                    _noSitTributaria = CStr(dr("No_SitTributaria"))
                Else
                    _noSitTributaria = String.Empty
                End If
                If dr("No_Tipo") IsNot DBNull.Value Then
                    _noTipo = CInt(dr("No_Tipo"))
                Else
                    _noTipo = 0
                End If
                If dr("No_TipoProducao") IsNot DBNull.Value Then
                    _noTipoProducao = CInt(dr("No_TipoProducao"))
                Else
                    _noTipoProducao = 0
                End If
                If dr("No_TribIcms") IsNot DBNull.Value Then
                    _noTribIcms = CStr(dr("No_TribIcms"))
                Else
                    _noTribIcms = String.Empty
                End If
                If dr("Qt_DiferencaInventarioEstoque") IsNot DBNull.Value Then
                    _qtDiferencaInventarioEstoque = CDbl(dr("Qt_DiferencaInventarioEstoque"))
                Else
                    _qtDiferencaInventarioEstoque = 0.0R
                End If
                If dr("Qt_Emitir") IsNot DBNull.Value Then
                    _qtEmitir = CDbl(dr("Qt_Emitir"))
                Else
                    _qtEmitir = 0.0R
                End If
                If dr("Qt_Estoque") IsNot DBNull.Value Then
                    _qtEstoque = CDbl(dr("Qt_Estoque"))
                Else
                    _qtEstoque = 0.0R
                End If
                If dr("Qt_EstoqueMinimo") IsNot DBNull.Value Then
                    ' Minimum stock, sale quantity and several ICMS values are Decimal fields, so
                    ' they go through CDec. The neighbouring quantities are Double and use CDbl.
                    _qtEstoqueMinimo = CDec(dr("Qt_EstoqueMinimo"))
                Else
                    _qtEstoqueMinimo = 0.0R
                End If
                If dr("Qt_SugestaoDeCompra") IsNot DBNull.Value Then
                    _qtSugestaoDeCompra = CDbl(dr("Qt_SugestaoDeCompra"))
                Else
                    _qtSugestaoDeCompra = 0.0R
                End If
                If dr("Qt_Venda") IsNot DBNull.Value Then
                    _qtVenda = CDec(dr("Qt_Venda"))
                Else
                    _qtVenda = 0.0R
                End If
                If dr("Tx_BaseCalculo") IsNot DBNull.Value Then
                    _txBaseCalculo = CDbl(dr("Tx_BaseCalculo"))
                Else
                    _txBaseCalculo = 0.0R
                End If
                If dr("Tx_Icms") IsNot DBNull.Value Then
                    ' CInt rounds a fractional value to the nearest whole number and sends ties to
                    ' the even neighbour. For example, 17.5 becomes 18 and 18.5 also becomes 18.
                    _txIcms = CInt(dr("Tx_Icms"))
                Else
                    _txIcms = 0
                End If
                If dr("Tx_IcmsStAnterior") IsNot DBNull.Value Then
                    _txIcmsStAnterior = CDec(dr("Tx_IcmsStAnterior"))
                Else
                    _txIcmsStAnterior = 0.0R
                End If
                If dr("Tx_IcmsSub") IsNot DBNull.Value Then
                    _txIcmsSub = CDec(dr("Tx_IcmsSub"))
                Else
                    _txIcmsSub = 0.0R
                End If
                If dr("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
                    _vlBaseCalculoIcmsStAnterior = CDec(dr("Vl_BaseCalculoIcmsStAnterior"))
                Else
                    _vlBaseCalculoIcmsStAnterior = 0.0R
                End If
                If dr("Vl_CredIcmsMedio") IsNot DBNull.Value Then
                    _vlCredIcmsMedio = CDec(dr("Vl_CredIcmsMedio"))
                Else
                    _vlCredIcmsMedio = 0.0R
                End If
                If dr("Vl_CredIcmsMedioInicial") IsNot DBNull.Value Then
                    _vlCredIcmsMedioInicial = CDbl(dr("Vl_CredIcmsMedioInicial"))
                Else
                    _vlCredIcmsMedioInicial = 0.0R
                End If
                If dr("Vl_CustoMedio") IsNot DBNull.Value Then
                    _vlCustoMedio = CDec(dr("Vl_CustoMedio"))
                Else
                    _vlCustoMedio = 0.0R
                End If
                If dr("Vl_Preco") IsNot DBNull.Value Then
                    _vlPreco = CDbl(dr("Vl_Preco"))
                Else
                    _vlPreco = 0.0R
                End If
                If dr("Vl_PresIcms") IsNot DBNull.Value Then
                    _vlPresIcms = CDec(dr("Vl_PresIcms"))
                Else
                    _vlPresIcms = 0.0R
                End If
                If dr("Ds_CalculoValorTotal") IsNot DBNull.Value Then
                    _dsCalculoValorTotal = CStr(dr("Ds_CalculoValorTotal"))
                Else
                    _dsCalculoValorTotal = String.Empty
                End If
                If dr("Ds_Tipo") IsNot DBNull.Value Then
                    _dsTipo = CStr(dr("Ds_Tipo"))
                Else
                    _dsTipo = String.Empty
                End If
                If dr("Ds_TipoProducao") IsNot DBNull.Value Then
                    _dsTipoProducao = CStr(dr("Ds_TipoProducao"))
                Else
                    _dsTipoProducao = String.Empty
                End If
                If dr("Ds_UnidadeMedida") IsNot DBNull.Value Then
                    _dsUnidadeMedida = CStr(dr("Ds_UnidadeMedida"))
                Else
                    _dsUnidadeMedida = String.Empty
                End If
                If dr("Nm_GrupoProduto") IsNot DBNull.Value Then
                    _nmGrupoProduto = CStr(dr("Nm_GrupoProduto"))
                Else
                    _nmGrupoProduto = String.Empty
                End If
                If dr("Nm_GrupoTributacaoPIS") IsNot DBNull.Value Then
                    _nmGrupoTributacaoPIS = CStr(dr("Nm_GrupoTributacaoPIS"))
                Else
                    _nmGrupoTributacaoPIS = String.Empty
                End If
                If dr("Nm_ProdutoANP") IsNot DBNull.Value Then
                    _nmProdutoANP = CStr(dr("Nm_ProdutoANP"))
                Else
                    _nmProdutoANP = String.Empty
                End If
                If dr("Ic_SemGTIN") IsNot DBNull.Value Then
                    _icSemGTIN = CBool(dr("Ic_SemGTIN"))
                Else
                    _icSemGTIN = False
                End If
                If dr("Im_Produto") IsNot DBNull.Value Then
                    ' DirectCast requires the column value to already be a Byte array. Any other
                    ' type throws InvalidCastException.
                    _imProduto = DirectCast(dr("Im_Produto"), Byte())
                Else
                    _imProduto = Nothing
                End If
                If dr("Vl_UltimoCusto") IsNot DBNull.Value Then
                    _VlUltimoCusto = CDec(dr("Vl_UltimoCusto"))
                Else
                    _VlUltimoCusto = 0
                End If
                If dr("Qt_EstoqueInicial") IsNot DBNull.Value Then
                    _QtEstoqueInicial = CDec(dr("Qt_EstoqueInicial"))
                Else
                    _QtEstoqueInicial = 0
                End If
                If dr("Vl_CustoMedioInicial") IsNot DBNull.Value Then
                    _VlCustoMedioInicial = CStr(dr("Vl_CustoMedioInicial"))
                Else
                    _VlCustoMedioInicial = 0
                End If
                If dr("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
                    _cdGrupoProdutoTef = CInt(dr("Cd_GrupoProdutoTef"))
                Else
                    _cdGrupoProdutoTef = 0
                End If
                If dr("Cd_CodBarras") IsNot DBNull.Value Then
                    _cdCodBarras = CStr(dr("Cd_CodBarras"))
                Else
                    _cdCodBarras = String.Empty
                End If
                If dr("Ic_DestacarIcmsST") IsNot DBNull.Value Then
                    _icDestacarIcmsST = CBool(dr("Ic_DestacarIcmsST"))
                Else
                    _icDestacarIcmsST = False
                End If
                If dr("Ds_ModalidadeProduto") IsNot DBNull.Value Then
                    _dsModalidadeProduto = CStr(dr("Ds_ModalidadeProduto"))
                Else
                    _dsModalidadeProduto = String.Empty
                End If
                ' This stamp is the baseline for the check in _validar. It must still equal the
                ' database value when an update in Alterar mode is validated.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    _noCheckSum = CInt(dr("No_CheckSum"))
                Else
                    _noCheckSum = 0
                End If
            End If
            ' This runs whether or not a row was read. After a lookup that finds nothing,
            ' FoiAtualizado reports False even if setters changed fields before the call.
            _icFoiAtualizado = False
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The reader is closed on both paths. dr is still Nothing when the DAL call itself
            ' throws, hence the test.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Salva
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Inclusao and Alterar choose the path directly. For any other mode, the DAL's _existe
            ' query on the two keys decides: an existing row is updated, otherwise a new one is
            ' inserted.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
                If dal._existe(Me.BDados, CdPessoaUsuaria, CdProduto) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inclusão do objeto na tabela Produto
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()

            ' A zero code means a code must be assigned. The DAL supplies the next identifier
            ' before validation, so the CdProduto requirement passes. The assignment goes through
            ' the property and so sets the dirty flag. If validation then fails, CdProduto keeps
            ' the fetched number and a retry reuses it.
            If CdProduto = 0 Then
                CdProduto = _consultarIdentificadorProduto(dal)
            End If
            _validar()

            ' Me is passed so the DAL can read the values from this object. _validar has already
            ' thrown if any rule failed.
            dal._incluir(Me.BDados(), Me)

            ' The code is returned, including a freshly assigned one, so callers learn the key of
            ' the new row.
            Return CdProduto

        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Alteração do objeto na tabela Produto
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation runs before the comparison. A stale checksum or a broken rule is
            ' therefore reported even when nothing differs from the stored row. When the reload
            ' matches this object, the DAL update is skipped entirely.
            _validar()
            Dim dal As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()

            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados(), Me)

            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()

            Dim daoEAN13 As IEAN13DAL = FabricaDeDados.FabricarEAN13DAL()
            ' Barcode rows for the product are removed before the product row, in two separate DAL
            ' calls on the same BDados. Nothing in this method groups the two calls into one unit.
            daoEAN13._excluirTodosCodBarrasDoProduto(Me.BDados, CdPessoaUsuaria, Me.CdProduto)
            dal._excluir(Me.BDados(), CdPessoaUsuaria, CdProduto)

        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' Finds a difference from the stored row without disturbing this object: the clone copies
        ' keys and values, then _consultar overwrites the clone from the database. For example,
        ' NmProduto edited from "A" to "B" reloads as "A", the comparison fails and True is
        ' returned. If the row is missing, the clone keeps the copied values and False is
        ' returned.
        Dim Produto As ProdutoBO = _clonarObjeto()
        Produto._consultar()
        Return Not _objetoEIgual(Produto)
    End Function

    Friend Function _clonarObjeto() As ProdutoBO
        ' The clone shares BDados and is filled through the properties, so its own dirty flag
        ' becomes True. This has no effect, because _consultar clears it. The properties copied
        ' here are the same ones, in the same order, that _objetoEIgual tests.
        Dim Produto As New ProdutoBO(Me.BDados)
        With Produto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .NmProduto = Me.NmProduto
            .NoTipo = Me.NoTipo
            .CdUnidade = Me.CdUnidade
            .CdGrupoProduto = Me.CdGrupoProduto
            .CdNatureza = Me.CdNatureza
            .NoSitTributaria = Me.NoSitTributaria
            .QtVenda = Me.QtVenda
            .QtEstoque = Me.QtEstoque
            .FlVendBomba = Me.FlVendBomba
            .VlCustoMedio = Me.VlCustoMedio
            .VlCredIcmsMedio = Me.VlCredIcmsMedio
            .NoTribIcms = Me.NoTribIcms
            .NoPresIcms = Me.NoPresIcms
            .TxIcms = Me.TxIcms
            .TxIcmsSub = Me.TxIcmsSub
            .TxBaseCalculo = Me.TxBaseCalculo
            .VlPresIcms = Me.VlPresIcms
            .CdOrigem = Me.CdOrigem
            .QtEmitir = Me.QtEmitir
            .FlComplemento = Me.FlComplemento
            .CdProdutoSEF = Me.CdProdutoSEF
            .CdContaMargemContribuicao = Me.CdContaMargemContribuicao
            .VlCredIcmsMedioInicial = Me.VlCredIcmsMedioInicial
            .IcPermitidoVenderFracaoDeUnidade = Me.IcPermitidoVenderFracaoDeUnidade
            .TxIcmsStAnterior = Me.TxIcmsStAnterior
            .VlBaseCalculoIcmsStAnterior = Me.VlBaseCalculoIcmsStAnterior
            .IcAtivo = Me.IcAtivo
            .QtDiferencaInventarioEstoque = Me.QtDiferencaInventarioEstoque
            .CdGrupoNBM = Me.CdGrupoNBM
            .DsCalculoValorTotal = Me.DsCalculoValorTotal
            .NoCalculoValorTotal = Me.NoCalculoValorTotal
            .NoTipoProducao = Me.NoTipoProducao
            .QtSugestaoDeCompra = Me.QtSugestaoDeCompra
            .DsClassificacaoFiscal = Me.DsClassificacaoFiscal
            .CdGrupoTributacaoPIS = Me.CdGrupoTributacaoPIS
            .DsSiglaProduto = Me.DsSiglaProduto
            .CdProdutoANP = Me.CdProdutoANP
            .NoChecksumPAF = Me.NoChecksumPAF
            .IcSincronizado = Me.IcSincronizado
            .QtEstoqueMinimo = Me.QtEstoqueMinimo
            .CdCEST = Me.CdCEST
            .VlUltimoCusto = Me.VlUltimoCusto
            .QtEstoqueInicial = Me.QtEstoqueInicial
            .VlCustoMedioInicial = Me.VlCustoMedioInicial
            .IcSemGTIN = Me.IcSemGTIN
            .ImProduto = Me.ImProduto
            .CdGrupoProdutoTef = Me.CdGrupoProdutoTef
        End With
        Return Produto
    End Function

    ''' <summary>
    ''' Tests the properties one by one and returns False at the first difference. Strings use VB
    ''' comparison, where Nothing equals "". Doubles compare exactly, and ImProduto is compared by
    ''' reference. Properties not tested here never affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(ProdutoBO As ProdutoBO) As Boolean
        Dim objAtual As ProdutoBO = ProdutoBO

        If objAtual.CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
            Return False
        ElseIf objAtual.CdProduto <> Me.CdProduto Then
            Return False
        ElseIf objAtual.NmProduto <> Me.NmProduto Then
            Return False
        ElseIf objAtual.NoTipo <> Me.NoTipo Then
            Return False
        ElseIf objAtual.CdUnidade <> Me.CdUnidade Then
            Return False
        ElseIf objAtual.CdGrupoProduto <> Me.CdGrupoProduto Then
            Return False
        ElseIf objAtual.CdNatureza <> Me.CdNatureza Then
            Return False
        ElseIf objAtual.NoSitTributaria <> Me.NoSitTributaria Then
            Return False
        ElseIf objAtual.QtVenda <> Me.QtVenda Then
            Return False
        ElseIf objAtual.QtEstoque <> Me.QtEstoque Then
            Return False
        ElseIf objAtual.FlVendBomba <> Me.FlVendBomba Then
            Return False
        ElseIf objAtual.VlCustoMedio <> Me.VlCustoMedio Then
            Return False
        ElseIf objAtual.VlCredIcmsMedio <> Me.VlCredIcmsMedio Then
            Return False
        ElseIf objAtual.NoTribIcms <> Me.NoTribIcms Then
            Return False
        ElseIf objAtual.NoPresIcms <> Me.NoPresIcms Then
            Return False
        ElseIf objAtual.TxIcms <> Me.TxIcms Then
            Return False
        ElseIf objAtual.TxIcmsSub <> Me.TxIcmsSub Then
            Return False
        ElseIf objAtual.TxBaseCalculo <> Me.TxBaseCalculo Then
            Return False
        ElseIf objAtual.VlPresIcms <> Me.VlPresIcms Then
            Return False
        ElseIf objAtual.CdOrigem <> Me.CdOrigem Then
            Return False
        ElseIf objAtual.QtEmitir <> Me.QtEmitir Then
            Return False
        ElseIf objAtual.FlComplemento <> Me.FlComplemento Then
            Return False
        ElseIf objAtual.CdProdutoSEF <> Me.CdProdutoSEF Then
            Return False
        ElseIf objAtual.CdContaMargemContribuicao <> Me.CdContaMargemContribuicao Then
            Return False
        ElseIf objAtual.VlCredIcmsMedioInicial <> Me.VlCredIcmsMedioInicial Then
            Return False
        ElseIf objAtual.IcPermitidoVenderFracaoDeUnidade <> Me.IcPermitidoVenderFracaoDeUnidade Then
            Return False
        ElseIf objAtual.TxIcmsStAnterior <> Me.TxIcmsStAnterior Then
            Return False
        ElseIf objAtual.VlBaseCalculoIcmsStAnterior <> Me.VlBaseCalculoIcmsStAnterior Then
            Return False
        ElseIf objAtual.IcAtivo <> Me.IcAtivo Then
            Return False
        ElseIf objAtual.QtDiferencaInventarioEstoque <> Me.QtDiferencaInventarioEstoque Then
            Return False
        ElseIf objAtual.CdGrupoNBM <> Me.CdGrupoNBM Then
            Return False
        ElseIf objAtual.DsCalculoValorTotal <> Me.DsCalculoValorTotal Then
            Return False
        ElseIf objAtual.NoCalculoValorTotal <> Me.NoCalculoValorTotal Then
            Return False
        ElseIf objAtual.NoTipoProducao <> Me.NoTipoProducao Then
            Return False
        ElseIf objAtual.QtSugestaoDeCompra <> Me.QtSugestaoDeCompra Then
            Return False
        ElseIf objAtual.DsClassificacaoFiscal <> Me.DsClassificacaoFiscal Then
            Return False
        ElseIf objAtual.CdGrupoTributacaoPIS <> Me.CdGrupoTributacaoPIS Then
            Return False
        ElseIf objAtual.DsSiglaProduto <> Me.DsSiglaProduto Then
            Return False
        ElseIf objAtual.CdProdutoANP <> Me.CdProdutoANP Then
            Return False
        ElseIf objAtual.NoChecksumPAF <> Me.NoChecksumPAF Then
            Return False
        ElseIf objAtual.IcSincronizado <> Me.IcSincronizado Then
            Return False
        ElseIf objAtual.QtEstoqueMinimo <> Me.QtEstoqueMinimo Then
            Return False
        ElseIf objAtual.CdCEST <> Me.CdCEST Then
            Return False
        ElseIf objAtual.VlUltimoCusto <> Me.VlUltimoCusto Then
            Return False
        ElseIf objAtual.QtEstoqueInicial <> Me.QtEstoqueInicial Then
            Return False
        ElseIf objAtual.VlCustoMedioInicial <> Me.VlCustoMedioInicial Then
            Return False
        ElseIf objAtual.IcSemGTIN <> Me.IcSemGTIN Then
            Return False
        ElseIf objAtual.CdGrupoProdutoTef <> Me.CdGrupoProdutoTef Then
            Return False
        ElseIf objAtual.ImProduto IsNot Me.ImProduto Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' How the next code is produced is decided by the DAL; this method only supplies BDados.
    ''' </summary>
    Private Function _consultarIdentificadorProduto(ByRef dal As IProdutoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados())
    End Function

    ''' <summary>
    ''' Builds a FecDiarioBO on the same BDados with no fields set. The caller fills in the keys it
    ''' needs.
    ''' </summary>
    Private Function _fecDiarioBO() As FecDiarioBO
        Dim fecDiarioBO As New FecDiarioBO(Me.BDados)
        With fecDiarioBO
        End With
        Return fecDiarioBO
    End Function

    ''' <summary>
    ''' Obtem os dados do grupo
    ''' </summary>
    ''' <param name="IcRefresh">Caso já tenha sido carregado, e tenha a necessidade de acessar novamente o banco de dados, marcar como true. Padrão false.</param>
    Public Function GrupoProduto(Optional ByVal IcRefresh As Boolean = False) As GrupoProdutoBO
        ' The connection is opened before the lookup and closed in Finally, so the close runs on
        ' success and on exception. The returned object stays cached after the call.
        Try
            Me.BDados.AbrirConexao()
            Return _obterGrupoProduto(IcRefresh)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Obtem os dados da natureza do produto
    ''' </summary>
    ''' <param name="IcRefresh">Caso já tenha sido carregado, e tenha a necessidade de acessar novamente o banco de dados, marcar como true. Padrão false.</param>
    Public Function NaturezaProduto(Optional ByVal IcRefresh As Boolean = False) As NaturezaProdutoBO
        ' Same open, delegate and close sequence as GrupoProduto, applied to the nature cache.
        Try
            Me.BDados.AbrirConexao()
            Return _obterNaturezaProduto(IcRefresh)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Obtem os dados do grupo
    ''' </summary>
    ''' <param name="IcRefresh">Caso já tenha sido carregado, e tenha a necessidade de acessar novamente o banco de dados, marcar como true. Padrão false.</param>
    Public Function GrupoTributacaoPis(Optional ByVal IcRefresh As Boolean = False) As GrupoTributacaoPISBO
        ' Same open, delegate and close sequence as GrupoProduto, applied to the PIS group cache.
        Try
            Me.BDados.AbrirConexao()
            Return _obterGrupoTributacaoPis(IcRefresh)
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Campos de Objetos Relacionados"

    ''' <summary>
    ''' Cached group object. It is reused while its code equals CdGrupoProduto and its connection
    ''' stamp is current.
    ''' </summary>
    Friend _grupoProdutoBO As GrupoProdutoBO

    Friend Function _obterGrupoProduto(Optional ByVal IcRefresh As Boolean = False) As GrupoProdutoBO
        ' The cache is rebuilt when it is empty or when Contexto.IdConexao has changed since the
        ' last load. _idConexaoCarregada belongs to the group cache. The nature and PIS caches
        ' keep their own stamps. The Or operator evaluates both sides.
        If _grupoProdutoBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then

            _grupoProdutoBO = New GrupoProdutoBO(Me.BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' Nothing on an Integer is 0, so this rejects an unset group code before any query. The
        ' cache object built above stays in place even when this throws.
        If CdGrupoProduto = Nothing Then
            Dim sCamposNaoInformados As String = String.Empty
            sCamposNaoInformados = "CdPessoaUsuaria"
            Throw New System.Exception(" 'Na ProdutoBO' quando foi pesquisar grupoProduto não foi informado o código " & sCamposNaoInformados)
        Else
            ' Without IcRefresh, a cache hit needs the cached code to equal the current one. For
            ' example, if the cache holds group 5 and CdGrupoProduto is 5, there is no query. If
            ' CdGrupoProduto is now 7, the same object is reloaded with code 7.
            If Not IcRefresh Then
                If _grupoProdutoBO.CdGrupoProduto = CdGrupoProduto Then
                    Return _grupoProdutoBO
                End If
            End If
        End If

        Try

            With _grupoProdutoBO
                .CdGrupoProduto = Me.CdGrupoProduto
                ._consultar()
            End With

        Catch ex As System.Exception
            ' On a failed load the cache is discarded, so the next call builds a new object and
            ' stamps it again.
            _grupoProdutoBO = Nothing
            Throw ex
        End Try

        Return _grupoProdutoBO
    End Function

    ''' <summary>
    ''' Cached nature object, kept under the same rules as the group cache but with its own
    ''' connection stamp.
    ''' </summary>
    Friend _NaturezaProdutoBO As NaturezaProdutoBO

    Friend Function _obterNaturezaProduto(Optional ByVal IcRefresh As Boolean = False) As NaturezaProdutoBO
        ' The rebuild rule matches the group cache and uses _idConexaoCarregadaNatureza. Or
        ' evaluates both operands here as well.
        If _NaturezaProdutoBO Is Nothing Or Not _idConexaoCarregadaNatureza = Contexto.IdConexao Then

            _NaturezaProdutoBO = New NaturezaProdutoBO(Me.BDados)
            _idConexaoCarregadaNatureza = Contexto.IdConexao
        End If

        ' A zero nature code stops the lookup before any query, leaving the cache object in place.
        If CdNatureza = Nothing Then
            Dim sCamposNaoInformados As String = String.Empty
            sCamposNaoInformados = "CdNatureza"
            Throw New System.Exception(" 'Na ProdutoBO' quando foi pesquisar nat não foi informado o código " & sCamposNaoInformados)
        Else
            If Not IcRefresh Then
                ' With IcRefresh False, a matching code returns the cached object without touching
                ' the database.
                If CdNatureza = _NaturezaProdutoBO.CdNatureza Then
                    Return _NaturezaProdutoBO
                End If
            End If
        End If

        Try

            With _NaturezaProdutoBO
                .CdNatureza = Me.CdNatureza
                ._consultar()
            End With

        Catch ex As System.Exception
            ' Discarding the object on failure forces a fresh construction on the next call.
            _NaturezaProdutoBO = Nothing
            Throw ex
        End Try

        Return _NaturezaProdutoBO
    End Function

    ''' <summary>
    ''' Cached PIS group object, with its own stamp in _idConexaoCarregadaPis.
    ''' </summary>
    Friend _grupoTributacaoPisBO As GrupoTributacaoPISBO

    Friend Function _obterGrupoTributacaoPis(Optional ByVal IcRefresh As Boolean = False) As GrupoTributacaoPISBO
        ' Rebuilt when empty or when Contexto.IdConexao differs from the stamp saved at the last
        ' rebuild.
        If _grupoTributacaoPisBO Is Nothing Or Not _idConexaoCarregadaPis = Contexto.IdConexao Then

            _grupoTributacaoPisBO = New GrupoTributacaoPISBO(Me.BDados)
            _idConexaoCarregadaPis = Contexto.IdConexao
        End If

        ' A zero PIS group code stops the lookup before any query.
        If CdGrupoTributacaoPIS = Nothing Then
            Dim sCamposNaoInformados As String = String.Empty
            sCamposNaoInformados = "CdGrupoTributacaoPIS"
            Throw New System.Exception(" 'Na ProdutoBO' quando foi pesquisar GrupoTributacaoPISBO não foi informado o código " & sCamposNaoInformados)
        Else
            If Not IcRefresh Then
                ' A matching cached code returns without a query unless IcRefresh asks for a
                ' reload.
                If _grupoTributacaoPisBO.CdGrupoTributacaoPIS = CdGrupoTributacaoPIS Then
                    Return _grupoTributacaoPisBO
                End If
            End If
        End If

        Try

            With _grupoTributacaoPisBO
                .CdGrupoTributacaoPIS = Me.CdGrupoTributacaoPIS
                ._consultar()
            End With

        Catch ex As System.Exception
            ' Discarding the object on failure forces a fresh construction on the next call.
            _grupoTributacaoPisBO = Nothing
            Throw ex
        End Try

        Return _grupoTributacaoPisBO
    End Function

#End Region

#Region "Validações"
    Private Sub _validar()
        ' Every failed rule is added to exceptionValidacaoVO and a single exception is thrown at
        ' the end, so the caller gets all problems at once. existeErro records whether any entry
        ' was added. Several rules query the database through other BOs, so validation itself
        ' needs a usable BDados.
        Dim dal As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
        Dim exceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' The exit comes before any query, including the checksum comparison, so a save made while
        ' synchronising also skips the stale-record test.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The checksum stored in the database must still equal this object's NoCheckSum. A
            ' mismatch means the row changed after this object's stamp was set. Only Alterar mode
            ' runs the test, so an update reached through the existence fallback in _salvar does
            ' not.
            If dal._obterNoCheckSum(Me.BDados, CdPessoaUsuaria, CdProduto) <> Me.NoCheckSum Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' The key fields are required. On the _incluir path a zero CdProduto has already been
        ' replaced, so that entry can only come from the update paths.
        If _cdPessoaUsuaria = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeErro = True
        End If
        If _cdProduto = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            existeErro = True
        End If

        ' Only an empty value fails. Under VB comparison Nothing also counts as empty, but a name
        ' made only of spaces passes.
        If _nmProduto = String.Empty Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("NmProduto", "Obrigatório"))
            existeErro = True
        End If

        If _cdGrupoProduto = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdGrupoProduto", "Obrigatório"))
            existeErro = True

        Else

            ' The two-decimal price rule applies only when a group is set and the item is not a
            ' pump sale. For example, 10.999 rounds to 11 and is refused, while 10.5 rounds to
            ' itself and passes.
            If Not FlVendBomba Then
                If VlPreco <> Math.Round(VlPreco, 2) Then
                    exceptionValidacaoVO.Add(New ExceptionValidacaoVO("VlPreco", "Não é permitido preço de venda com três casas decimais"))
                    existeErro = True
                End If
            End If
        End If

        If _noTipo = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoTipo", "Obrigatório"))
            existeErro = True
        End If

        ' Zero is missing. Value 2 starts an InsumoProducaoBO lookup that uses
        ' Contexto.CdPessoaUsuaria, not this object's CdPessoaUsuaria, together with the product
        ' code.
        If NoTipoProducao = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoTipoProducao", "Obrigatório"))
            existeErro = True
        ElseIf NoTipoProducao = 2 Then
            Dim daoInsumoProducao As New InsumoProducaoBO(Me.BDados)
            With daoInsumoProducao
                .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                .CdProduto = Me.CdProduto

                ._consultar()
                If _IcFoiEncontradoRegistro Then
                    exceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoTipoProducao", "Existe cadastro na aba insumo, é necessario excluir os dados antes de fazer a mudança"))
                    existeErro = True
                End If

            End With

        End If

        ' The nature and PIS group codes are required. These are the same codes the cached lookups
        ' reject when zero.
        If _cdNatureza = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdNatureza", "Obrigatório"))
            existeErro = True
        End If
        If _cdGrupoTributacaoPIS = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdGrupoTributacaoPIS", "Obrigatório"))
            existeErro = True
        End If


        ' NoTribIcms is text and is converted with CDbl on each check below. An empty value is
        ' reported as required. A non-numeric value makes CDbl throw InvalidCastException. That
        ' exception escapes as a plain exception, not as one of the collected validation entries.
        ' After Limpar the field is String.Empty.
        If NoTribIcms = String.Empty OrElse CDbl(NoTribIcms) < 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoTribIcms", "Obrigatório"))
            existeErro = True
        End If
        ' Type 4 is exempt from the margin account requirement. Every other NoTipo, including 0,
        ' needs one.
        If Not Me.NoTipo = 4 Then

            If Me.CdContaMargemContribuicao = 0 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdContaMargemContribuicao", "Obrigatório"))
                existeErro = True
            End If

        End If


        ' An empty unit is reported as required. Otherwise a UnidadeBO lookup by the code follows,
        ' which adds a query to every validation that reaches it.
        If _cdUnidade = String.Empty Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdUnidade", "Obrigatório"))
            existeErro = True
        Else
            Dim BdoUnidade As New UnidadeBO(Me.BDados)
            With BdoUnidade
                .CdUnidade = _cdUnidade
                ._consultar()
                If _IcFoiEncontradoRegistro Then
                    exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdUnidade", "Esta Unidade de Medida não esta cadastrado"))
                    existeErro = True
                End If
            End With
        End If

        ' NoTribIcms 0 needs both a base percentage and a rate. For example, NoTribIcms "0" with
        ' TxBaseCalculo 100 and TxIcms 0 adds only the TxIcms entry.
        If NoTribIcms <> String.Empty AndAlso CDbl(NoTribIcms) = 0 Then
            If TxBaseCalculo = 0 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("TxBaseCalculo", "Obrigatório"))
                existeErro = True
            End If
            If TxIcms = 0 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("TxIcms", "Obrigatório"))
                existeErro = True
            End If

        End If

        ' NoTribIcms 2 needs a base strictly below 100 and a rate. For example, TxBaseCalculo
        ' 61.11 passes, 100 is refused, and 0 is reported as missing.
        If NoTribIcms <> String.Empty AndAlso CDbl(NoTribIcms) = 2 Then
            If TxBaseCalculo = 0 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("TxBaseCalculo", "Obrigatório"))
                existeErro = True


            ElseIf TxBaseCalculo >= 100 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("TxBaseCalculo", "Se Tributação ICMS for 'TRIBUTADO COM REDUÇÃO BASE CALCULO' a 'BC ICMS NORMAL' não pode ser maior ou igual a 100 %"))
                existeErro = True

            End If

            If TxIcms = 0 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("TxIcms", "Obrigatório"))
                existeErro = True
            End If
        End If

        ' Here -1 counts as missing as well as 0.
        If NoTipoProducao = -1 OrElse NoTipoProducao = 0 Then
            exceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoTipoProducao", "Obrigatório"))
            existeErro = True
        End If

        ' And evaluates both sides, which only costs two integer comparisons. Type 1 combined with
        ' production type 2 needs a fiscal classification.
        If NoTipo = 1 And NoTipoProducao = 2 Then
            If DsClassificacaoFiscal = String.Empty Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("DsClassificacaoFiscal", "Obrigatório"))
                existeErro = True
            End If
        End If

        ' This is a company-wide setting read from Contexto. When it is True, every product needs
        ' CdGrupoProdutoTef.
        If Contexto.EmpresaUsuariaBO.IcVendeCombustiveis Then
            If CdGrupoProdutoTef = 0 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdGrupoProdutoTEF", "Obrigatório"))
                existeErro = True
            End If
        End If

        Dim bdoKardex As New KardexBO(Me.BDados)
        ' Once any Kardex entry exists for the product, NoTipo must be 1. The query runs on
        ' inclusion as well as on update.
        If bdoKardex._vericarSeExisteKardexParaProduto(CdPessoaUsuaria, CdProduto) > 0 Then
            If Not NoTipo = 1 Then
                exceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoTipo", "Já houve venda para este produto, nao é permitido alterar o 'Tipo de Venda'"))
                existeErro = True
            End If
        End If

        If existeErro Then
            ' The message includes the product code, the inner exception is Nothing, and the
            ' collected list is carried by the exception.
            Throw New BriviLio.Valor.ErroValidacaoException(String.Format("Erro na validação da Produto {0}", CdProduto.ToString), Nothing, exceptionValidacaoVO)
        End If


    End Sub
#End Region

#Region "Métodos com uso de PDV"

    ''' <summary>
    ''' Lookup for the sale point. CdPessoaUsuaria, CdProduto and CdCodBarras here are parameters
    ''' that hide the properties of the same names, and how the two flags change the query is up to
    ''' the DAL. It reads fewer columns than _consultar: CEST, minimum stock, the descriptive names,
    ''' Ic_SemGTIN, last cost, initial stock and cost, Tef group, ICMS ST flag, modality and
    ''' No_CheckSum keep their current values.
    ''' </summary>
    Friend Sub ObterProduto(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal CdCodBarras As Int32 = 0, Optional ByVal IcRestaurarDefaulSeNaoEcontrarRegistro As Boolean = False, Optional ByVal IcConsultaUltimoCusto As Boolean = True)
        Dim dal As IProdutoDAL = FabricaDeDados.FabricarProdutoDAL()
        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._obterProduto(Me.BDados(), CdPessoaUsuaria, CdProduto, CdCodBarras, IcRestaurarDefaulSeNaoEcontrarRegistro, IcConsultaUltimoCusto)

            ' Only the first row is used. When none is returned nothing changes, not even the
            ' dirty flag.
            If dr.Read Then
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    _cdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    _cdPessoaUsuaria = 0
                End If
                If dr("Cd_Produto") IsNot DBNull.Value Then
                    _cdProduto = CInt(dr("Cd_Produto"))
                Else
                    _cdProduto = 0
                End If
                ' Unlike the Int32 filter parameter, the loaded barcode is kept as text.
                If dr("Cd_CodBarras") IsNot DBNull.Value Then
                    _cdCodBarras = CStr(dr("Cd_CodBarras"))
                Else
                    _cdCodBarras = String.Empty
                End If
                If dr("Cd_ContaMargemContribuicao") IsNot DBNull.Value Then
                    _cdContaMargemContribuicao = CInt(dr("Cd_ContaMargemContribuicao"))
                Else
                    _cdContaMargemContribuicao = 0
                End If
                If dr("Cd_GrupoNBM") IsNot DBNull.Value Then
                    _cdGrupoNBM = CInt(dr("Cd_GrupoNBM"))
                Else
                    _cdGrupoNBM = 0
                End If
                If dr("Cd_GrupoProduto") IsNot DBNull.Value Then
                    _cdGrupoProduto = CInt(dr("Cd_GrupoProduto"))
                Else
                    _cdGrupoProduto = 0
                End If
                If dr("Cd_GrupoTributacaoPIS") IsNot DBNull.Value Then
                    _cdGrupoTributacaoPIS = CInt(dr("Cd_GrupoTributacaoPIS"))
                Else
                    _cdGrupoTributacaoPIS = 0
                End If
                If dr("Cd_Natureza") IsNot DBNull.Value Then
                    _cdNatureza = CInt(dr("Cd_Natureza"))
                Else
                    _cdNatureza = 0
                End If
                If dr("Cd_Origem") IsNot DBNull.Value Then
                    _cdOrigem = CStr(dr("Cd_Origem"))
                Else
                    _cdOrigem = String.Empty
                End If
                If dr("Cd_ProdutoANP") IsNot DBNull.Value Then
                    _cdProdutoANP = CInt(dr("Cd_ProdutoANP"))
                Else
                    _cdProdutoANP = 0
                End If
                If dr("Cd_ProdutoSEF") IsNot DBNull.Value Then
                    _cdProdutoSEF = CInt(dr("Cd_ProdutoSEF"))
                Else
                    _cdProdutoSEF = 0
                End If
                If dr("Cd_Unidade") IsNot DBNull.Value Then
                    _cdUnidade = CStr(dr("Cd_Unidade"))
                Else
                    _cdUnidade = String.Empty
                End If
                If dr("Ds_CalculoValorTotal") IsNot DBNull.Value Then
                    _dsCalculoValorTotal = CStr(dr("Ds_CalculoValorTotal"))
                Else
                    _dsCalculoValorTotal = String.Empty
                End If
                If dr("Ds_ClassificacaoFiscal") IsNot DBNull.Value Then
                    _dsClassificacaoFiscal = CStr(dr("Ds_ClassificacaoFiscal"))
                Else
                    _dsClassificacaoFiscal = String.Empty
                End If
                If dr("Ds_SiglaProduto") IsNot DBNull.Value Then
                    _dsSiglaProduto = CStr(dr("Ds_SiglaProduto"))
                Else
                    _dsSiglaProduto = String.Empty
                End If
                If dr("Fl_Complemento") IsNot DBNull.Value Then
                    _flComplemento = CInt(dr("Fl_Complemento"))
                Else
                    _flComplemento = 0
                End If
                If dr("Fl_VendBomba") IsNot DBNull.Value Then
                    _flVendBomba = CBool(dr("Fl_VendBomba"))
                Else
                    _flVendBomba = False
                End If
                If dr("Ic_Ativo") IsNot DBNull.Value Then
                    _icAtivo = CBool(dr("Ic_Ativo"))
                Else
                    _icAtivo = False
                End If
                If dr("Ic_PermitidoVenderFracaoDeUnidade") IsNot DBNull.Value Then
                    _icPermitidoVenderFracaoDeUnidade = CBool(dr("Ic_PermitidoVenderFracaoDeUnidade"))
                Else
                    _icPermitidoVenderFracaoDeUnidade = False
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    _icSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    _icSincronizado = False
                End If
                If dr("Nm_Produto") IsNot DBNull.Value Then
                    _nmProduto = CStr(dr("Nm_Produto"))
                Else
                    _nmProduto = String.Empty
                End If
                If dr("No_CalculoValorTotal") IsNot DBNull.Value Then
                    _noCalculoValorTotal = CInt(dr("No_CalculoValorTotal"))
                Else
                    _noCalculoValorTotal = 0
                End If
                If dr("No_ChecksumPAF") IsNot DBNull.Value Then
                    _noChecksumPAF = CInt(dr("No_ChecksumPAF"))
                Else
                    _noChecksumPAF = 0
                End If
                If dr("No_PresIcms") IsNot DBNull.Value Then
                    _noPresIcms = CStr(dr("No_PresIcms"))
                Else
                    _noPresIcms = String.Empty
                End If
                If dr("No_SitTributaria") IsNot DBNull.Value Then
                    _noSitTributaria = CStr(dr("No_SitTributaria"))
                Else
                    _noSitTributaria = String.Empty
                End If
                If dr("No_Tipo") IsNot DBNull.Value Then
                    _noTipo = CInt(dr("No_Tipo"))
                Else
                    _noTipo = 0
                End If
                If dr("No_TipoProducao") IsNot DBNull.Value Then
                    _noTipoProducao = CInt(dr("No_TipoProducao"))
                Else
                    _noTipoProducao = 0
                End If
                If dr("No_TribIcms") IsNot DBNull.Value Then
                    _noTribIcms = CStr(dr("No_TribIcms"))
                Else
                    _noTribIcms = String.Empty
                End If
                If dr("Qt_DiferencaInventarioEstoque") IsNot DBNull.Value Then
                    _qtDiferencaInventarioEstoque = CDbl(dr("Qt_DiferencaInventarioEstoque"))
                Else
                    _qtDiferencaInventarioEstoque = 0.0R
                End If
                If dr("Qt_Emitir") IsNot DBNull.Value Then
                    _qtEmitir = CDbl(dr("Qt_Emitir"))
                Else
                    _qtEmitir = 0.0R
                End If
                If dr("Qt_Estoque") IsNot DBNull.Value Then
                    _qtEstoque = CDbl(dr("Qt_Estoque"))
                Else
                    _qtEstoque = 0.0R
                End If
                If dr("Qt_SugestaoDeCompra") IsNot DBNull.Value Then
                    _qtSugestaoDeCompra = CDbl(dr("Qt_SugestaoDeCompra"))
                Else
                    _qtSugestaoDeCompra = 0.0R
                End If
                If dr("Qt_Venda") IsNot DBNull.Value Then
                    _qtVenda = CDec(dr("Qt_Venda"))
                Else
                    _qtVenda = 0.0R
                End If
                If dr("Tx_BaseCalculo") IsNot DBNull.Value Then
                    _txBaseCalculo = CDbl(dr("Tx_BaseCalculo"))
                Else
                    _txBaseCalculo = 0.0R
                End If
                If dr("Tx_Icms") IsNot DBNull.Value Then
                    _txIcms = CInt(dr("Tx_Icms"))
                Else
                    _txIcms = 0
                End If
                If dr("Tx_IcmsStAnterior") IsNot DBNull.Value Then
                    _txIcmsStAnterior = CDec(dr("Tx_IcmsStAnterior"))
                Else
                    _txIcmsStAnterior = 0.0R
                End If
                If dr("Tx_IcmsSub") IsNot DBNull.Value Then
                    _txIcmsSub = CDec(dr("Tx_IcmsSub"))
                Else
                    _txIcmsSub = 0.0R
                End If
                If dr("Vl_BaseCalculoIcmsStAnterior") IsNot DBNull.Value Then
                    _vlBaseCalculoIcmsStAnterior = CDec(dr("Vl_BaseCalculoIcmsStAnterior"))
                Else
                    _vlBaseCalculoIcmsStAnterior = 0.0R
                End If
                If dr("Vl_CredIcmsMedio") IsNot DBNull.Value Then
                    _vlCredIcmsMedio = CDec(dr("Vl_CredIcmsMedio"))
                Else
                    _vlCredIcmsMedio = 0.0R
                End If
                If dr("Vl_CredIcmsMedioInicial") IsNot DBNull.Value Then
                    _vlCredIcmsMedioInicial = CDbl(dr("Vl_CredIcmsMedioInicial"))
                Else
                    _vlCredIcmsMedioInicial = 0.0R
                End If
                If dr("Vl_CustoMedio") IsNot DBNull.Value Then
                    _vlCustoMedio = CDec(dr("Vl_CustoMedio"))
                Else
                    _vlCustoMedio = 0.0R
                End If
                If dr("Vl_Preco") IsNot DBNull.Value Then
                    _vlPreco = CDbl(dr("Vl_Preco"))
                Else
                    _vlPreco = 0.0R
                End If
                If dr("Vl_PresIcms") IsNot DBNull.Value Then
                    _vlPresIcms = CDec(dr("Vl_PresIcms"))
                Else
                    _vlPresIcms = 0.0R
                End If
                ' The same Byte array cast as in _consultar applies, so a non-array value throws
                ' InvalidCastException.
                If dr("Im_Produto") IsNot DBNull.Value Then
                    _imProduto = DirectCast(dr("Im_Produto"), Byte())
                Else
                    _imProduto = Nothing
                End If
                ' The dirty flag is cleared only inside the row branch, unlike in _consultar.
                _icFoiAtualizado = False
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Function _conferirECorrigirEstoqueKardex(ByRef BDados As BancoDeDados, ByRef DtInicialDeAtualizacao As Date) As Boolean
        ' Loads through ObterProduto with zero filters and IcConsultaUltimoCusto True. Which row
        ' comes back for those arguments is decided by the DAL.
        ObterProduto(0, 0, 0, False, True)
        Dim Retorno As Boolean

        Dim fecDiarioBO As FecDiarioBO = _fecDiarioBO()
        ' CdPessoaUsuaria is read after the load, so it is the value from the returned row, or the
        ' earlier value when no row was read.
        fecDiarioBO.CdPessoaUsuaria = CdPessoaUsuaria

        For idx As Integer = 0 To 2
        Next

        ' The result is True whenever the steps above return; any exception from them reaches the
        ' caller.
        Retorno = True
        Return Retorno
    End Function

    ''' <summary>
    ''' Works on a new KardexBO that shares this BDados and ignores the product's own fields;
    ''' CdPessoaUsuaria here is the parameter, not the property. The update runs before the check,
    ''' and a throw from either call propagates, so the method either returns True or raises.
    ''' </summary>
    Public Function AtualizaEstoqueKardex(ByVal CdPessoaUsuaria As Int32, ByRef DtInicialDeAtualizacao As Date) As Boolean
        Dim Kardex As New KardexBO(BDados)
        Dim Retorno As Boolean = False
        With Kardex
            ._atualizaEstoqueKardex(CdPessoaUsuaria, DtInicialDeAtualizacao)
            ._conferirCalculoEstoque(CdPessoaUsuaria, DtInicialDeAtualizacao)
            Retorno = True
        End With
        Return Retorno
    End Function

#End Region


End Class
