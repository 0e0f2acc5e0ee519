''' <summary>
''' Keeps one carta-frete record in memory, loads it from and writes it to the database through an
''' ICartaFreteDAL obtained from FabricaDeDados, and derives its weights, break discount, net value
''' and billing dates. The data property setters raise _icFoiAtualizado only when a value really
''' changes, and both load methods clear it once a row has been copied in. Saving runs _salvar, then
''' _incluir or _alterar, then _validar, and _validar ends by calling _calcular, so unless
''' IcSincronizando is set the values sent to the DAL are the recomputed ones. The client and type
''' lookups are cached per instance and rebuilt when Contexto.IdConexao changes. BDados is the
''' connection shared by this object, its clones and its cached lookups.
''' </summary>
Public Class CartaFreteBO

#Region "Atributo(s)"

    ''' <summary>
    ''' Backing fields for the stored columns. Each one is normally written through its property, so
    ''' a real change raises _icFoiAtualizado. Limpar writes them directly and leaves the flag
    ''' alone.
    ''' </summary>
    Private _cdCaixa As Integer
    Private _cdCliente As Integer
    Private _cdContaAReceber As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdSequencialCartaFrete As Integer
    Private _cdTipoCartaFrete As Integer
    Private _dsCartaFrete As String
    Private _dsObservacao As String
    Private _dtFaturamento As Date
    Private _dtInclusao As Date
    Private _dtVencimento As Date
    Private _icSincronizado As Boolean
    Private _noFormaDescontoQuebra As Integer
    Private _noSituacaoCartaFrete As Integer
    Private _noTipoPesoParaCalculo As Integer
    Private _qtPesoChegada As Decimal
    Private _qtPesoParaCalculo As Decimal
    Private _qtPesoQuebra As Decimal
    Private _qtPesoSaida As Decimal
    Private _qtPesoToleranciaQuebra As Decimal
    Private _txToleranciaQuebra As Decimal
    Private _vlAdiantamento As Decimal
    Private _vlCartaFrete As Decimal
    Private _vlClassificacao As Decimal
    Private _vlCustoMercadoria As Decimal
    Private _vlDescontoQuebra As Decimal
    Private _vlEstadia As Decimal
    Private _vlFaltaMercadoria As Decimal
    Private _vlFretePeso As Decimal
    Private _vlICMS As Decimal
    Private _vlIRRF As Decimal
    Private _vlMercadoria As Decimal
    Private _vlOutros As Decimal
    Private _vlRetencaoINSS As Decimal
    Private _vlSeguro As Decimal
    Private _vlSestSenat As Decimal
    Private _vlValePedagio As Decimal
    ''' <summary>
    ''' Descriptive fields filled only by the load queries. _clonarObjeto does not copy them and
    ''' _objetoEIgual does not compare them, so a difference in any of them never counts as a change
    ''' in _registroFoiAlterado.
    ''' </summary>
    Private _dsSituacaoCartaFrete As String
    Private _dsTipoPesoParaCalculo As String
    Private _dsFormaDescontoQuebra As String
    Private _nmCliente As String
    Private _nmTipoCartaFrete As String
    ''' <summary>
    ''' Kept as a String, unlike the Date fields above, so a null Dt_Abertura column becomes
    ''' String.Empty on load rather than Date.MinValue.
    ''' </summary>
    Private _dtAbertura As String
    Private _noSequencial As String
    Private _cdCaixaOrigem As Integer
    ''' <summary>
    ''' Value read from No_CheckSum on load. When the object is in Alterar mode, _validar compares
    ''' it with the value the DAL returns at save time.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Picks the save path in _salvar. When it is Alterar, it also turns on the checksum and
    ''' prior-situation checks in _validar. Limpar does not reset it.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no rule is checked and _calcular does not run.
    ''' Limpar does not reset it either.
    ''' </summary>
    Private _icSincronizando As Boolean

#End Region

#Region "Propriedade(s)"

    Public Property CdCaixa As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            ' Returning early on an equal value keeps _icFoiAtualizado False when a caller or a
            ' load writes back what is already held. Each data property from here through
            ' CdCaixaOrigem follows the same pattern.
            If _cdCaixa = value Then Exit Property
            _cdCaixa = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdCliente As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal value As Integer)
            If _cdCliente = value Then Exit Property
            _cdCliente = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdContaAReceber As Integer
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal value As Integer)
            If _cdContaAReceber = value Then Exit Property
            _cdContaAReceber = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria = value Then Exit Property
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdSequencialCartaFrete As Integer
        Get
            Return _cdSequencialCartaFrete
        End Get
        Set(ByVal value As Integer)
            If _cdSequencialCartaFrete = value Then Exit Property
            _cdSequencialCartaFrete = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdTipoCartaFrete As Integer
        Get
            Return _cdTipoCartaFrete
        End Get
        Set(ByVal value As Integer)
            If _cdTipoCartaFrete = value Then Exit Property
            _cdTipoCartaFrete = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsCartaFrete As String
        Get
            Return _dsCartaFrete
        End Get
        Set(ByVal value As String)
            ' VB's string = treats Nothing and String.Empty as equal, so switching between them is
            ' not counted as a change.
            If _dsCartaFrete = value Then Exit Property
            _dsCartaFrete = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsObservacao As String
        Get
            Return _dsObservacao
        End Get
        Set(ByVal value As String)
            If _dsObservacao = value Then Exit Property
            _dsObservacao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DtFaturamento As Date
        Get
            Return _dtFaturamento
        End Get
        Set(ByVal value As Date)
            If _dtFaturamento = value Then Exit Property
            _dtFaturamento = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DtInclusao As Date
        Get
            Return _dtInclusao
        End Get
        Set(ByVal value As Date)
            If _dtInclusao = value Then Exit Property
            _dtInclusao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DtVencimento As Date
        Get
            Return _dtVencimento
        End Get
        Set(ByVal value As Date)
            If _dtVencimento = value Then Exit Property
            _dtVencimento = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoFormaDescontoQuebra As Integer
        Get
            Return _noFormaDescontoQuebra
        End Get
        Set(ByVal value As Integer)
            If _noFormaDescontoQuebra = value Then Exit Property
            _noFormaDescontoQuebra = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoSituacaoCartaFrete As Integer
        Get
            Return _noSituacaoCartaFrete
        End Get
        Set(ByVal value As Integer)
            If _noSituacaoCartaFrete = value Then Exit Property
            _noSituacaoCartaFrete = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoTipoPesoParaCalculo As Integer
        Get
            Return _noTipoPesoParaCalculo
        End Get
        Set(ByVal value As Integer)
            If _noTipoPesoParaCalculo = value Then Exit Property
            _noTipoPesoParaCalculo = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtPesoChegada As Decimal
        Get
            Return _qtPesoChegada
        End Get
        Set(ByVal value As Decimal)
            If _qtPesoChegada = value Then Exit Property
            _qtPesoChegada = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Recomputed by _calcularPesoCalculo only for weight types 1 to 3. For any other
    ''' NoTipoPesoParaCalculo, the value set here is kept and feeds the tolerance calculation.
    ''' </summary>
    Public Property QtPesoParaCalculo As Decimal
        Get
            Return _qtPesoParaCalculo
        End Get
        Set(ByVal value As Decimal)
            If _qtPesoParaCalculo = value Then Exit Property
            _qtPesoParaCalculo = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Overwritten by _calcularPesoQuebra with departure minus arrival weight whenever _validar
    ''' reaches _calcular.
    ''' </summary>
    Public Property QtPesoQuebra As Decimal
        Get
            Return _qtPesoQuebra
        End Get
        Set(ByVal value As Decimal)
            If _qtPesoQuebra = value Then Exit Property
            _qtPesoQuebra = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtPesoSaida As Decimal
        Get
            Return _qtPesoSaida
        End Get
        Set(ByVal value As Decimal)
            If _qtPesoSaida = value Then Exit Property
            _qtPesoSaida = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Derived in _calcularPesoQuebra from QtPesoParaCalculo and TxToleranciaQuebra. A value
    ''' assigned here is replaced on the next validated save.
    ''' </summary>
    Public Property QtPesoToleranciaQuebra As Decimal
        Get
            Return _qtPesoToleranciaQuebra
        End Get
        Set(ByVal value As Decimal)
            If _qtPesoToleranciaQuebra = value Then Exit Property
            _qtPesoToleranciaQuebra = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Read as a percentage: _calcularPesoQuebra divides the product with the weight by 100.
    ''' </summary>
    Public Property TxToleranciaQuebra As Decimal
        Get
            Return _txToleranciaQuebra
        End Get
        Set(ByVal value As Decimal)
            If _txToleranciaQuebra = value Then Exit Property
            _txToleranciaQuebra = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlAdiantamento As Decimal
        Get
            Return _vlAdiantamento
        End Get
        Set(ByVal value As Decimal)
            If _vlAdiantamento = value Then Exit Property
            _vlAdiantamento = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Replaced by _recalcularValorLiquido after validation passes, yet _validar still rejects a
    ''' zero or negative value set here beforehand.
    ''' </summary>
    Public Property VlCartaFrete As Decimal
        Get
            Return _vlCartaFrete
        End Get
        Set(ByVal value As Decimal)
            If _vlCartaFrete = value Then Exit Property
            _vlCartaFrete = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlClassificacao As Decimal
        Get
            Return _vlClassificacao
        End Get
        Set(ByVal value As Decimal)
            If _vlClassificacao = value Then Exit Property
            _vlClassificacao = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Overwritten by _calcularCustoMercadoria as VlMercadoria divided by QtPesoSaida, or 0 when
    ''' that weight is not positive.
    ''' </summary>
    Public Property VlCustoMercadoria As Decimal
        Get
            Return _vlCustoMercadoria
        End Get
        Set(ByVal value As Decimal)
            If _vlCustoMercadoria = value Then Exit Property
            _vlCustoMercadoria = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Replaced by _calcularDescontoQuebra only for discount forms 1 and 2. Other forms keep the
    ''' value set here and subtract it from the net value.
    ''' </summary>
    Public Property VlDescontoQuebra As Decimal
        Get
            Return _vlDescontoQuebra
        End Get
        Set(ByVal value As Decimal)
            If _vlDescontoQuebra = value Then Exit Property
            _vlDescontoQuebra = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlEstadia As Decimal
        Get
            Return _vlEstadia
        End Get
        Set(ByVal value As Decimal)
            If _vlEstadia = value Then Exit Property
            _vlEstadia = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlFaltaMercadoria As Decimal
        Get
            Return _vlFaltaMercadoria
        End Get
        Set(ByVal value As Decimal)
            If _vlFaltaMercadoria = value Then Exit Property
            _vlFaltaMercadoria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlFretePeso As Decimal
        Get
            Return _vlFretePeso
        End Get
        Set(ByVal value As Decimal)
            If _vlFretePeso = value Then Exit Property
            _vlFretePeso = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlICMS As Decimal
        Get
            Return _vlICMS
        End Get
        Set(ByVal value As Decimal)
            If _vlICMS = value Then Exit Property
            _vlICMS = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlIRRF As Decimal
        Get
            Return _vlIRRF
        End Get
        Set(ByVal value As Decimal)
            If _vlIRRF = value Then Exit Property
            _vlIRRF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlMercadoria As Decimal
        Get
            Return _vlMercadoria
        End Get
        Set(ByVal value As Decimal)
            If _vlMercadoria = value Then Exit Property
            _vlMercadoria = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Stored, cloned and compared, but it is not a term of the net value formula in
    ''' _recalcularValorLiquido.
    ''' </summary>
    Public Property VlOutros As Decimal
        Get
            Return _vlOutros
        End Get
        Set(ByVal value As Decimal)
            If _vlOutros = value Then Exit Property
            _vlOutros = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlRetencaoINSS As Decimal
        Get
            Return _vlRetencaoINSS
        End Get
        Set(ByVal value As Decimal)
            If _vlRetencaoINSS = value Then Exit Property
            _vlRetencaoINSS = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlSeguro As Decimal
        Get
            Return _vlSeguro
        End Get
        Set(ByVal value As Decimal)
            If _vlSeguro = value Then Exit Property
            _vlSeguro = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlSestSenat As Decimal
        Get
            Return _vlSestSenat
        End Get
        Set(ByVal value As Decimal)
            If _vlSestSenat = value Then Exit Property
            _vlSestSenat = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlValePedagio As Decimal
        Get
            Return _vlValePedagio
        End Get
        Set(ByVal value As Decimal)
            If _vlValePedagio = value Then Exit Property
            _vlValePedagio = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsSituacaoCartaFrete As String
        Get
            Return _dsSituacaoCartaFrete
        End Get
        Set(ByVal value As String)
            If _dsSituacaoCartaFrete = value Then Exit Property
            _dsSituacaoCartaFrete = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsTipoPesoParaCalculo As String
        Get
            Return _dsTipoPesoParaCalculo
        End Get
        Set(ByVal value As String)
            If _dsTipoPesoParaCalculo = value Then Exit Property
            _dsTipoPesoParaCalculo = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DsFormaDescontoQuebra As String
        Get
            Return _dsFormaDescontoQuebra
        End Get
        Set(ByVal value As String)
            If _dsFormaDescontoQuebra = value Then Exit Property
            _dsFormaDescontoQuebra = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmCliente As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal value As String)
            If _nmCliente = value Then Exit Property
            _nmCliente = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmTipoCartaFrete As String
        Get
            Return _nmTipoCartaFrete
        End Get
        Set(ByVal value As String)
            If _nmTipoCartaFrete = value Then Exit Property
            _nmTipoCartaFrete = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DtAbertura As String
        Get
            Return _dtAbertura
        End Get
        Set(ByVal value As String)
            If _dtAbertura = value Then Exit Property
            _dtAbertura = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoSequencial As String
        Get
            Return _noSequencial
        End Get
        Set(ByVal value As String)
            If _noSequencial = value Then Exit Property
            _noSequencial = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdCaixaOrigem As Integer
        Get
            Return _cdCaixaOrigem
        End Get
        Set(ByVal value As Integer)
            If _cdCaixaOrigem = value Then Exit Property
            _cdCaixaOrigem = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter does not touch _icFoiAtualizado, so assigning or
    ''' loading a checksum never marks the object as changed.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned by the caller to choose the save path. It does not mark the object as changed and
    ''' is not copied by _clonarObjeto.
    ''' </summary>
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' Has no change tracking. Setting it makes _validar skip every rule and the recalculation for
    ''' as long as it stays True.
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
    ''' Connection handed to every DAL call made by this object and to each clone and cached lookup
    ''' built from it. DefinirBDados replaces it.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Construtor(es)"

    ''' <summary>
    ''' Friend, so instances are created within the assembly with a connection. Other fields start
    ''' at their type defaults, with strings as Nothing rather than the String.Empty that Limpar
    ''' uses.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

    ''' <summary>
    ''' Resets the stored and descriptive fields directly, bypassing the setters. _icFoiAtualizado,
    ''' NoEdicaoObjeto, IcSincronizando, BDados and the cached client and type objects keep their
    ''' current values.
    ''' </summary>
    Public Sub Limpar()
        _cdCaixa = 0
        _cdCliente = 0
        _cdContaAReceber = 0
        _cdPessoaUsuaria = 0
        _cdSequencialCartaFrete = 0
        _cdTipoCartaFrete = 0
        _dsCartaFrete = String.Empty
        _dsObservacao = String.Empty
        _dtFaturamento = Date.MinValue
        _dtInclusao = Date.MinValue
        _dtVencimento = Date.MinValue
        _icSincronizado = False
        _noFormaDescontoQuebra = 0
        _noSituacaoCartaFrete = 0
        _noTipoPesoParaCalculo = 0
        _qtPesoChegada = 0
        _qtPesoParaCalculo = 0
        _qtPesoQuebra = 0
        _qtPesoSaida = 0
        _qtPesoToleranciaQuebra = 0
        _txToleranciaQuebra = 0
        _vlAdiantamento = 0
        _vlCartaFrete = 0
        _vlClassificacao = 0
        _vlCustoMercadoria = 0
        _vlDescontoQuebra = 0
        _vlEstadia = 0
        _vlFaltaMercadoria = 0
        _vlFretePeso = 0
        _vlICMS = 0
        _vlIRRF = 0
        _vlMercadoria = 0
        _vlOutros = 0
        _vlRetencaoINSS = 0
        _vlSeguro = 0
        _vlSestSenat = 0
        _vlValePedagio = 0
        _dsSituacaoCartaFrete = String.Empty
        _dsTipoPesoParaCalculo = String.Empty
        _dsFormaDescontoQuebra = String.Empty
        _nmCliente = String.Empty
        _nmTipoCartaFrete = String.Empty
        _dtAbertura = String.Empty
        _noSequencial = String.Empty
        _cdCaixaOrigem = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Dirty flag, raised by any data setter that changes a value and cleared at the end of
    ''' _consultar and _consultarCartaFrete. _alterar does not read it; it decides whether to write
    ''' by reloading the row through _registroFoiAlterado.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Connection shared with the DAL calls. Both the constructor and DefinirBDados take it ByRef
    ''' but only store the reference.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The connection id at the last client cache rebuild.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' The connection id at the last type cache rebuild.
    ''' </summary>
    Private _idConexaoCarregadaTipo As Integer

    ''' <summary>
    ''' Reports whether any data property changed since the last successful load, or since
    ''' construction if no load has run.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the connection for later calls. A cached client or type object keeps the connection
    ''' it was built with until Contexto.IdConexao changes and the cache is rebuilt.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Método(s) de Persistência"

    ''' <summary>
    ''' Loads the stored row for the current CdPessoaUsuaria and CdSequencialCartaFrete into this
    ''' object. The reload in _registroFoiAlterado and the prior-situation test in
    ''' _cartaFreteEstavaPendenteAntes also rely on it.
    ''' </summary>
    Friend Sub _consultar()
        ' Both keys must be nonzero; otherwise a plain Exception is thrown before the DAL is
        ' created or any query runs.
        If _cdPessoaUsuaria = 0 OrElse _cdSequencialCartaFrete = 0 Then
            Throw New Exception("Erro na consulta da CartaFrete, não foi informado o código para pesquisa")
        End If
        Dim dal As ICartaFreteDAL = Nothing
        dal = FabricaDeDados.FabricarCartaFreteDAL()
        Dim dr As Common.DbDataReader = Nothing
        Try

            ' Only the two key properties vary between calls. Every other argument is a fixed
            ' constant, so the row loaded depends on CdPessoaUsuaria and CdSequencialCartaFrete
            ' alone.
            dr = dal._consultar(BDados, 0, CdPessoaUsuaria, CdSequencialCartaFrete, 0, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, -1, -1, "", "")
            ' Only the first row is read. If none comes back, every field keeps its current value,
            ' yet _icFoiAtualizado is still cleared below.
            If dr.Read Then
                ' Each column goes through its property setter, which briefly raises
                ' _icFoiAtualizado on a change. A null column becomes the type's Nothing, or
                ' String.Empty for text.
                If dr.Item("Cd_Caixa") IsNot DBNull.Value Then
                    CdCaixa = dr.Item("Cd_Caixa")
                Else
                    ' Nothing assigned to an Integer property is 0, so a null code and a stored 0
                    ' look the same afterwards and both fail the required-code checks in _validar.
                    CdCaixa = Nothing
                End If
                If dr.Item("Cd_Cliente") IsNot DBNull.Value Then
                    CdCliente = dr.Item("Cd_Cliente")
                Else
                    CdCliente = Nothing
                End If
                If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                    CdContaAReceber = dr.Item("Cd_ContaAReceber")
                Else
                    CdContaAReceber = Nothing
                End If
                If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If dr.Item("Cd_SequencialCartaFrete") IsNot DBNull.Value Then
                    CdSequencialCartaFrete = dr.Item("Cd_SequencialCartaFrete")
                Else
                    CdSequencialCartaFrete = Nothing
                End If
                If dr.Item("Cd_TipoCartaFrete") IsNot DBNull.Value Then
                    CdTipoCartaFrete = dr.Item("Cd_TipoCartaFrete")
                Else
                    CdTipoCartaFrete = Nothing
                End If
                If dr.Item("Ds_CartaFrete") IsNot DBNull.Value Then
                    DsCartaFrete = dr.Item("Ds_CartaFrete")
                Else
                    DsCartaFrete = String.Empty
                End If
                If dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                    DsObservacao = dr.Item("Ds_Observacao")
                Else
                    DsObservacao = String.Empty
                End If
                If dr.Item("Dt_Faturamento") IsNot DBNull.Value Then
                    DtFaturamento = dr.Item("Dt_Faturamento")
                Else
                    ' Nothing for a Date is Date.MinValue, which the required-date checks in
                    ' _validar treat as not informed.
                    DtFaturamento = Nothing
                End If
                If dr.Item("Dt_Inclusao") IsNot DBNull.Value Then
                    DtInclusao = dr.Item("Dt_Inclusao")
                Else
                    DtInclusao = Nothing
                End If
                If dr.Item("Dt_Vencimento") IsNot DBNull.Value Then
                    DtVencimento = dr.Item("Dt_Vencimento")
                Else
                    DtVencimento = Nothing
                End If
                If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr.Item("Ic_Sincronizado")
                Else
                    ' A null Ic_Sincronizado becomes False.
                    IcSincronizado = Nothing
                End If
                If dr.Item("No_FormaDescontoQuebra") IsNot DBNull.Value Then
                    NoFormaDescontoQuebra = dr.Item("No_FormaDescontoQuebra")
                Else
                    NoFormaDescontoQuebra = Nothing
                End If
                If dr.Item("No_SituacaoCartaFrete") IsNot DBNull.Value Then
                    NoSituacaoCartaFrete = dr.Item("No_SituacaoCartaFrete")
                Else
                    NoSituacaoCartaFrete = Nothing
                End If
                If dr.Item("No_TipoPesoParaCalculo") IsNot DBNull.Value Then
                    NoTipoPesoParaCalculo = dr.Item("No_TipoPesoParaCalculo")
                Else
                    NoTipoPesoParaCalculo = Nothing
                End If
                If dr.Item("Qt_PesoChegada") IsNot DBNull.Value Then
                    QtPesoChegada = dr.Item("Qt_PesoChegada")
                Else
                    QtPesoChegada = Nothing
                End If
                If dr.Item("Qt_PesoParaCalculo") IsNot DBNull.Value Then
                    QtPesoParaCalculo = dr.Item("Qt_PesoParaCalculo")
                Else
                    QtPesoParaCalculo = Nothing
                End If
                If dr.Item("Qt_PesoQuebra") IsNot DBNull.Value Then
                    QtPesoQuebra = dr.Item("Qt_PesoQuebra")
                Else
                    QtPesoQuebra = Nothing
                End If
                If dr.Item("Qt_PesoSaida") IsNot DBNull.Value Then
                    QtPesoSaida = dr.Item("Qt_PesoSaida")
                Else
                    QtPesoSaida = Nothing
                End If
                If dr.Item("Qt_PesoToleranciaQuebra") IsNot DBNull.Value Then
                    QtPesoToleranciaQuebra = dr.Item("Qt_PesoToleranciaQuebra")
                Else
                    QtPesoToleranciaQuebra = Nothing
                End If
                If dr.Item("Tx_ToleranciaQuebra") IsNot DBNull.Value Then
                    TxToleranciaQuebra = dr.Item("Tx_ToleranciaQuebra")
                Else
                    TxToleranciaQuebra = Nothing
                End If
                If dr.Item("Vl_Adiantamento") IsNot DBNull.Value Then
                    VlAdiantamento = dr.Item("Vl_Adiantamento")
                Else
                    VlAdiantamento = Nothing
                End If
                If dr.Item("Vl_CartaFrete") IsNot DBNull.Value Then
                    VlCartaFrete = dr.Item("Vl_CartaFrete")
                Else
                    VlCartaFrete = Nothing
                End If
                If dr.Item("Vl_Classificacao") IsNot DBNull.Value Then
                    VlClassificacao = dr.Item("Vl_Classificacao")
                Else
                    VlClassificacao = Nothing
                End If
                If dr.Item("Vl_CustoMercadoria") IsNot DBNull.Value Then
                    VlCustoMercadoria = dr.Item("Vl_CustoMercadoria")
                Else
                    VlCustoMercadoria = Nothing
                End If
                If dr.Item("Vl_DescontoQuebra") IsNot DBNull.Value Then
                    VlDescontoQuebra = dr.Item("Vl_DescontoQuebra")
                Else
                    VlDescontoQuebra = Nothing
                End If
                If dr.Item("Vl_Estadia") IsNot DBNull.Value Then
                    VlEstadia = dr.Item("Vl_Estadia")
                Else
                    VlEstadia = Nothing
                End If
                If dr.Item("Vl_FaltaMercadoria") IsNot DBNull.Value Then
                    VlFaltaMercadoria = dr.Item("Vl_FaltaMercadoria")
                Else
                    VlFaltaMercadoria = Nothing
                End If
                If dr.Item("Vl_FretePeso") IsNot DBNull.Value Then
                    VlFretePeso = dr.Item("Vl_FretePeso")
                Else
                    VlFretePeso = Nothing
                End If
                If dr.Item("Vl_ICMS") IsNot DBNull.Value Then
                    VlICMS = dr.Item("Vl_ICMS")
                Else
                    VlICMS = Nothing
                End If
                If dr.Item("Vl_IRRF") IsNot DBNull.Value Then
                    VlIRRF = dr.Item("Vl_IRRF")
                Else
                    VlIRRF = Nothing
                End If
                If dr.Item("Vl_Mercadoria") IsNot DBNull.Value Then
                    VlMercadoria = dr.Item("Vl_Mercadoria")
                Else
                    VlMercadoria = Nothing
                End If
                If dr.Item("Vl_Outros") IsNot DBNull.Value Then
                    VlOutros = dr.Item("Vl_Outros")
                Else
                    VlOutros = Nothing
                End If
                If dr.Item("Vl_RetencaoINSS") IsNot DBNull.Value Then
                    VlRetencaoINSS = dr.Item("Vl_RetencaoINSS")
                Else
                    VlRetencaoINSS = Nothing
                End If
                If dr.Item("Vl_Seguro") IsNot DBNull.Value Then
                    VlSeguro = dr.Item("Vl_Seguro")
                Else
                    VlSeguro = Nothing
                End If
                If dr.Item("Vl_SestSenat") IsNot DBNull.Value Then
                    VlSestSenat = dr.Item("Vl_SestSenat")
                Else
                    VlSestSenat = Nothing
                End If
                If dr.Item("Vl_ValePedagio") IsNot DBNull.Value Then
                    VlValePedagio = dr.Item("Vl_ValePedagio")
                Else
                    VlValePedagio = Nothing
                End If
                If dr.Item("Ds_SituacaoCartaFrete") IsNot DBNull.Value Then
                    DsSituacaoCartaFrete = dr.Item("Ds_SituacaoCartaFrete")
                Else
                    DsSituacaoCartaFrete = String.Empty
                End If
                If dr.Item("Ds_TipoPesoParaCalculo") IsNot DBNull.Value Then
                    DsTipoPesoParaCalculo = dr.Item("Ds_TipoPesoParaCalculo")
                Else
                    DsTipoPesoParaCalculo = String.Empty
                End If
                If dr.Item("Ds_FormaDescontoQuebra") IsNot DBNull.Value Then
                    DsFormaDescontoQuebra = dr.Item("Ds_FormaDescontoQuebra")
                Else
                    DsFormaDescontoQuebra = String.Empty
                End If
                If dr.Item("Nm_Cliente") IsNot DBNull.Value Then
                    NmCliente = dr.Item("Nm_Cliente")
                Else
                    NmCliente = String.Empty
                End If
                If dr.Item("Nm_TipoCartaFrete") IsNot DBNull.Value Then
                    NmTipoCartaFrete = dr.Item("Nm_TipoCartaFrete")
                Else
                    NmTipoCartaFrete = String.Empty
                End If
                If dr.Item("Dt_Abertura") IsNot DBNull.Value Then
                    DtAbertura = dr.Item("Dt_Abertura")
                Else
                    DtAbertura = String.Empty
                End If
                If dr.Item("No_Sequencial") IsNot DBNull.Value Then
                    NoSequencial = dr.Item("No_Sequencial")
                Else
                    NoSequencial = String.Empty
                End If
                If dr.Item("Cd_CaixaOrigem") IsNot DBNull.Value Then
                    CdCaixaOrigem = dr.Item("Cd_CaixaOrigem")
                Else
                    CdCaixaOrigem = Nothing
                End If
                ' NoCheckSum has no change tracking. A null column becomes 0, and _validar
                ' compares that 0 with the stored checksum on an alteration.
                If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Cleared only after all setters have run, so a freshly loaded object reports no
            ' pending change.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the copy succeeded or threw. It stays Nothing if the
            ' DAL call itself failed.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Routes a save by NoEdicaoObjeto and returns the sequence of the saved record. Any exception
    ''' from the chosen path is rethrown to the caller.
    ''' </summary>
    Friend Function _salvar() As Integer
        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Return _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Return _alterar()
            Else
                ' With neither Incluir nor Alterar set, the key-only existence test in the DAL
                ' decides between update and insert.
                Dim dal As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL
                If dal._existe(BDados, CdPessoaUsuaria, CdSequencialCartaFrete) Then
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
    ''' Inserts the record after assigning a sequence if needed and running validation. It returns
    ''' CdSequencialCartaFrete, including a newly generated one.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL
            ' A sequence is fetched from the DAL only when none was set, and before _validar, so
            ' the required-sequence rule passes. A caller-supplied sequence is kept as it is.
            If CdSequencialCartaFrete = 0 Then
                CdSequencialCartaFrete = _consultarIdentificadorCartaFrete(dal)
            End If
            ' _validar also runs _calcular, so the derived weights, discount and net value are
            ' already in place when the DAL receives Me.
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return CdSequencialCartaFrete
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object; _salvar converts the result to Integer.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation and recalculation run before the change test, so derived values that now
            ' differ from the stored row count as a change.
            _validar()
            Dim dal As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL
            ' When the stored row matches on every compared field, nothing is written and the
            ' function returns Nothing, which _salvar turns into 0 rather than the sequence.
            If Not _registroFoiAlterado() Then Exit Function
            dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return CdSequencialCartaFrete
    End Function
    ''' <summary>
    ''' Deletes by the two key properties only. Unlike the save paths, no validation runs and no
    ''' existence check is made first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL
            dal._excluir(BDados, CdPessoaUsuaria, CdSequencialCartaFrete)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Método(s) Publico(s)"

    ''' <summary>
    ''' Decides whether a write is needed by comparing this object with a fresh copy of the stored
    ''' row.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim original As CartaFreteBO = _clonarObjeto()
        ' Reloading the clone with the same keys replaces its fields with the stored values. If no
        ' row is found, the clone keeps the copied values, so the result is False.
        original._consultar()
        Return Not _objetoEIgual(original)
    End Function

#End Region

#Region "Método(s) Particular(es)"

    ''' <summary>
    ''' Builds a copy on the same BDados holding the stored columns, copied through setters.
    ''' Descriptive fields, NoCheckSum, NoEdicaoObjeto, IcSincronizando and the cached lookups are
    ''' not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As CartaFreteBO
        Dim copia As New CartaFreteBO(BDados)
        With copia
            .CdCaixa = CdCaixa
            .CdCliente = CdCliente
            .CdContaAReceber = CdContaAReceber
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdSequencialCartaFrete = CdSequencialCartaFrete
            .CdTipoCartaFrete = CdTipoCartaFrete
            .DsCartaFrete = DsCartaFrete
            .DsObservacao = DsObservacao
            .DtFaturamento = DtFaturamento
            .DtInclusao = DtInclusao
            .DtVencimento = DtVencimento
            .IcSincronizado = IcSincronizado
            .NoFormaDescontoQuebra = NoFormaDescontoQuebra
            .NoSituacaoCartaFrete = NoSituacaoCartaFrete
            .NoTipoPesoParaCalculo = NoTipoPesoParaCalculo
            .QtPesoChegada = QtPesoChegada
            .QtPesoParaCalculo = QtPesoParaCalculo
            .QtPesoQuebra = QtPesoQuebra
            .QtPesoSaida = QtPesoSaida
            .QtPesoToleranciaQuebra = QtPesoToleranciaQuebra
            .TxToleranciaQuebra = TxToleranciaQuebra
            .VlAdiantamento = VlAdiantamento
            .VlCartaFrete = VlCartaFrete
            .VlClassificacao = VlClassificacao
            .VlCustoMercadoria = VlCustoMercadoria
            .VlDescontoQuebra = VlDescontoQuebra
            .VlEstadia = VlEstadia
            .VlFaltaMercadoria = VlFaltaMercadoria
            .VlFretePeso = VlFretePeso
            .VlICMS = VlICMS
            .VlIRRF = VlIRRF
            .VlMercadoria = VlMercadoria
            .VlOutros = VlOutros
            .VlRetencaoINSS = VlRetencaoINSS
            .VlSeguro = VlSeguro
            .VlSestSenat = VlSestSenat
            .VlValePedagio = VlValePedagio
            .CdCaixaOrigem = CdCaixaOrigem
        End With
        Return copia
    End Function

    ''' <summary>
    ''' Compares the same fields _clonarObjeto copies and returns False at the first difference.
    ''' Descriptive fields and NoCheckSum never affect the result.
    ''' </summary>
    Friend Function _objetoEIgual(CartaFreteBO As CartaFreteBO) As Boolean
        With CartaFreteBO
            If Not .CdCaixa = CdCaixa Then Return False
            If Not .CdCliente = CdCliente Then Return False
            If Not .CdContaAReceber = CdContaAReceber Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CdSequencialCartaFrete = CdSequencialCartaFrete Then Return False
            If Not .CdTipoCartaFrete = CdTipoCartaFrete Then Return False
            ' Nothing and String.Empty compare equal here. Decimal equality compares numeric
            ' value, so 1.50 equals 1.5.
            If Not .DsCartaFrete = DsCartaFrete Then Return False
            If Not .DsObservacao = DsObservacao Then Return False
            If Not .DtFaturamento = DtFaturamento Then Return False
            If Not .DtInclusao = DtInclusao Then Return False
            If Not .DtVencimento = DtVencimento Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NoFormaDescontoQuebra = NoFormaDescontoQuebra Then Return False
            If Not .NoSituacaoCartaFrete = NoSituacaoCartaFrete Then Return False
            If Not .NoTipoPesoParaCalculo = NoTipoPesoParaCalculo Then Return False
            If Not .QtPesoChegada = QtPesoChegada Then Return False
            If Not .QtPesoParaCalculo = QtPesoParaCalculo Then Return False
            If Not .QtPesoQuebra = QtPesoQuebra Then Return False
            If Not .QtPesoSaida = QtPesoSaida Then Return False
            If Not .QtPesoToleranciaQuebra = QtPesoToleranciaQuebra Then Return False
            If Not .TxToleranciaQuebra = TxToleranciaQuebra Then Return False
            If Not .VlAdiantamento = VlAdiantamento Then Return False
            If Not .VlCartaFrete = VlCartaFrete Then Return False
            If Not .VlClassificacao = VlClassificacao Then Return False
            If Not .VlCustoMercadoria = VlCustoMercadoria Then Return False
            If Not .VlDescontoQuebra = VlDescontoQuebra Then Return False
            If Not .VlEstadia = VlEstadia Then Return False
            If Not .VlFaltaMercadoria = VlFaltaMercadoria Then Return False
            If Not .VlFretePeso = VlFretePeso Then Return False
            If Not .VlICMS = VlICMS Then Return False
            If Not .VlIRRF = VlIRRF Then Return False
            If Not .VlMercadoria = VlMercadoria Then Return False
            If Not .VlOutros = VlOutros Then Return False
            If Not .VlRetencaoINSS = VlRetencaoINSS Then Return False
            If Not .VlSeguro = VlSeguro Then Return False
            If Not .VlSestSenat = VlSestSenat Then Return False
            If Not .VlValePedagio = VlValePedagio Then Return False
            If Not .CdCaixaOrigem = CdCaixaOrigem Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for a new sequence for an insert. Only _incluir calls it, and only when
    ''' CdSequencialCartaFrete is 0.
    ''' </summary>
    Private Function _consultarIdentificadorCartaFrete(ByRef dal As ICartaFreteDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Wraps the cached _obterCliente with AbrirConexao and FecharConexao. The connection is closed
    ''' in Finally whether the lookup returns or throws.
    ''' </summary>
    Public Function ObterCliente(Optional IcRefresh As Boolean = False) As ClienteBO
        Try
            BDados.AbrirConexao()
            Return _obterCliente(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same wrapper for the type lookup: the connection is opened, _obterTipoCartaFrete is used,
    ''' and the connection is closed in Finally.
    ''' </summary>
    Public Function ObterTipoCartaFrete(Optional IcRefresh As Boolean = False) As TipoCartaFreteBO
        Try
            BDados.AbrirConexao()
            Return _obterTipoCartaFrete(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Client cache shared by ObterCliente and _validar. It is rebuilt per connection id and
    ''' cleared when a load fails.
    ''' </summary>
    Dim _ClienteBO As ClienteBO
    ''' <summary>
    ''' Does not open or close BDados, unlike ObterCliente. _validar calls it directly, twice per
    ''' validation.
    ''' </summary>
    Friend Function _obterCliente(Optional IcRefresh As Boolean = False) As ClienteBO
        ' The cache is rebuilt when none exists or the connection id differs from the one recorded
        ' at the last rebuild. The type cache keeps its own id in _idConexaoCarregadaTipo.
        If _ClienteBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then
            _ClienteBO = New ClienteBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If
        ' A zero client code raises a plain Exception before any query. A cache object built just
        ' above stays in place.
        If CdCliente = Nothing Then
            Dim _Valor As String = String.Empty
            If CdCliente = Nothing Then _Valor = "CdCliente"
            Throw New Exception(" 'Na CartaFrete' quando foi pesquisar Cliente não foi informado o código " & _Valor)
        End If
        ' Without refresh, a cached client with the same code is returned without a query. This is
        ' why the second call in _validar does no extra load.
        If Not IcRefresh Then
            If CdCliente = _ClienteBO.CdCliente Then
                Return _ClienteBO
            End If
        End If
        ' Loads by user and client code. On failure the cache is dropped, so the next call builds
        ' a new ClienteBO instead of returning a half-loaded one.
        Try
            With _ClienteBO
                .CdPessoaUsuaria = _cdPessoaUsuaria
                .CdCliente = _cdCliente
                ._consultar()
            End With
        Catch ex As Exception
            _ClienteBO = Nothing
            Throw ex
        End Try
        Return _ClienteBO
    End Function

    Dim _TipoCartaFreteBO As TipoCartaFreteBO
    ''' <summary>
    ''' Same caching scheme as _obterCliente, with its own connection id. Only CdTipoCartaFrete is
    ''' passed as the key; the user code is not set on the type object.
    ''' </summary>
    Friend Function _obterTipoCartaFrete(Optional IcRefresh As Boolean = False) As TipoCartaFreteBO
        If _TipoCartaFreteBO Is Nothing Or Not _idConexaoCarregadaTipo = Contexto.IdConexao Then
            _TipoCartaFreteBO = New TipoCartaFreteBO(BDados)
            _idConexaoCarregadaTipo = Contexto.IdConexao
        End If
        ' A zero type code throws here. Because _validar calls this after collecting its errors, a
        ' zero CdTipoCartaFrete surfaces as this plain Exception rather than as the validation
        ' list.
        If CdTipoCartaFrete = Nothing Then
            Dim _Valor As String = String.Empty
            If CdTipoCartaFrete = Nothing Then _Valor = "CdTipoCartaFrete"
            Throw New Exception(" 'Na CartaFrete' quando foi pesquisar TipoCartaFrete não foi informado o código " & _Valor)
        End If
        If Not IcRefresh Then
            If CdTipoCartaFrete = _TipoCartaFreteBO.CdTipoCartaFrete Then
                Return _TipoCartaFreteBO
            End If
        End If
        Try
            With _TipoCartaFreteBO
                .CdTipoCartaFrete = _cdTipoCartaFrete
                ._consultar()
            End With
        Catch ex As Exception
            _TipoCartaFreteBO = Nothing
            Throw ex
        End Try
        Return _TipoCartaFreteBO
    End Function

#End Region

#Region "Validação"

    ''' <summary>
    ''' Collects every broken rule, throws them together, and runs _calcular only when none was
    ''' found. The client and type rules use the cached lookups, so those lookups can query the
    ''' database during validation.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL
        Dim Validacao As New List(Of ExceptionValidacaoVO)
        Dim IcViolaRegrasDeValidacao As Boolean = False
        ' Checked after the DAL and the list are created. A synchronizing save therefore skips
        ' both validation and _calcular.
        If _icSincronizando Then Exit Sub
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then 'Se essa Alteração é permitida
            ' Only an alteration is checked. It is refused when the checksum the DAL returns now
            ' differs from the NoCheckSum this object holds; a null column loaded earlier as 0
            ' also fails unless the DAL returns 0.
            Dim ValorAtualDoCheckSum = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdSequencialCartaFrete)
            If Not ValorAtualDoCheckSum = Me.NoCheckSum Then
                Validacao.Add(New ExceptionValidacaoVO("CdSequencialCartaFrete", "Esta alteração não é permitido pois o registro esta desatualizado na cartaFrete 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcViolaRegrasDeValidacao = True
            End If
            ' A target situation of 1 or 3 skips this test. Any other situation reloads the stored
            ' row and is refused if the row was in situation 1.
            If Not Me.NoSituacaoCartaFrete = 1 AndAlso Not Me.NoSituacaoCartaFrete = 3 Then
                If _cartaFreteEstavaPendenteAntes() Then
                    Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", "  Carta-Frete Foi Utilizada anteriormente"))
                    IcViolaRegrasDeValidacao = True
                End If
            End If
        End If
        ' = Nothing on an Integer means zero, so these required checks reject a 0 code.
        If Me.CdPessoaUsuaria = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        End If
        If Me.CdSequencialCartaFrete = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("CdSequencialCartaFrete", "Obrigatório CdSequencialCartaFrete na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        End If
        ' The comparison with String.Empty also matches Nothing, so an unset description fails
        ' too.
        If Me.DsCartaFrete = String.Empty Then
            Validacao.Add(New ExceptionValidacaoVO("DsCartaFrete", "Obrigatório DsCartaFrete na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        End If
        If Me.CdTipoCartaFrete = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("CdTipoCartaFrete", "Obrigatório CdTipoCartaFrete na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        End If
        If Me.CdCliente = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório CdCliente na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        Else
            ' Two client rules follow: IcPermitidoCartaFrete equal to 0, or a NoSituacaoCredito
            ' other than Liberado, each add an error. Both rules read the same cached client.
            If _obterCliente(False).IcPermitidoCartaFrete = 0 Then
                Validacao.Add(New ExceptionValidacaoVO("CdCliente", "Cliente não autorizado a trocar Carta-Frete na cartaFrete 'Cadastro Cliente'"))
                IcViolaRegrasDeValidacao = True
            End If
            If Not _obterCliente(False).NoSituacaoCredito = Comum.Enumerador.SituacaoCredito.Liberado Then
                Validacao.Add(New ExceptionValidacaoVO("CdCliente", "O Crédito desse cliente não está liberado na cartaFrete 'Cadastro Cliente'"))
                IcViolaRegrasDeValidacao = True
            End If
        End If
        If Me.NoSituacaoCartaFrete = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("NoSituacaoCartaFrete", "Obrigatório NoSituacaoCartaFrete na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        End If
        ' VlFretePeso must be nonzero and not negative. Both errors are filed under the
        ' VlFretePeso field name.
        If Me.VlFretePeso = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("VlFretePeso", "Obrigatório VlFretePeso na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        Else
            If Me.VlFretePeso < 0 Then
                Validacao.Add(New ExceptionValidacaoVO("VlFretePeso", "O 'Valor Bruto' da carta frete não pode ser zero na CartaFrete"))
                IcViolaRegrasDeValidacao = True
            End If
        End If
        ' Checks VlCartaFrete as supplied, before _calcular overwrites it. A caller must therefore
        ' give a nonzero, non-negative value even though it is replaced, and the recomputed result
        ' is not checked again.
        If Me.VlCartaFrete = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", "O 'Valor Bruto' da carta frete não pode ser zero na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        Else
            If Me.VlCartaFrete < 0 Then
                Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", "O 'Valor líquido' da carta frete não pode ser menor que zero na CartaFrete"))
                IcViolaRegrasDeValidacao = True
            End If
        End If
        ' A type with IcDigitarPeso requires nonzero departure, arrival and calculation weights.
        ' The type name is taken from the cached type object, and each of these errors is filed
        ' under VlCartaFrete.
        If _obterTipoCartaFrete(False).IcDigitarPeso Then
            If Me.QtPesoSaida = Nothing Then
                Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", "Para " & _obterTipoCartaFrete(False).NmTipoCartaFrete & " é obrigatório informar o peso de saída na CartaFrete"))
                IcViolaRegrasDeValidacao = True
            End If
            If Me.QtPesoChegada = Nothing Then
                Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", "Para " & _obterTipoCartaFrete(False).NmTipoCartaFrete & " é obrigatório informar o peso de chegada na CartaFrete"))
                IcViolaRegrasDeValidacao = True
            End If
            If Me.QtPesoParaCalculo = Nothing Then
                Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", "Para " & _obterTipoCartaFrete(False).NmTipoCartaFrete & " é obrigatório informar o peso para cálculo na CartaFrete"))
                IcViolaRegrasDeValidacao = True
            End If
        End If
        ' VlCustoMercadoria is tested here before _calcularCustoMercadoria recomputes it from
        ' VlMercadoria and QtPesoSaida.
        If _obterTipoCartaFrete(False).IcDigitarCustoMercadoria Then
            If Me.VlCustoMercadoria = Nothing Then
                Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", " É obrigatório informar o custo da mercadoria na CartaFrete"))
                IcViolaRegrasDeValidacao = True
            End If
        End If
        ' Date.MinValue, the Date Nothing, counts as a missing billing or due date.
        If Me.DtFaturamento = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", " É obrigatório informar a data de faturamento na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        End If
        If Me.DtVencimento = Nothing Then
            Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", " É obrigatório informar a data de vencimento na CartaFrete"))
            IcViolaRegrasDeValidacao = True
        End If
        ' A type with IcDigitarDescontoQuebra requires a nonzero discount form. Forms other than 1
        ' and 2 pass this check but leave VlDescontoQuebra unchanged in _calcularDescontoQuebra.
        If _obterTipoCartaFrete(False).IcDigitarDescontoQuebra Then
            If Me.NoFormaDescontoQuebra = Nothing Then
                Validacao.Add(New ExceptionValidacaoVO("VlCartaFrete", "  É obrigatório informar a forma de desconto da quebra na CartaFrete"))
                IcViolaRegrasDeValidacao = True
            End If
        End If
        ' All failures are thrown together as one ErroValidacaoException carrying the list, with
        ' the sequence in the message. _calcular runs only when no rule was broken.
        If IcViolaRegrasDeValidacao Then Throw New ErroValidacaoException(String.Format("Erro na validação do CartaFrete {0}", Me.CdSequencialCartaFrete.ToString()), Nothing, Validacao)
        _calcular()
    End Sub

#End Region

#Region "Calculos do valor liquido da Carta Frete"

    ''' <summary>
    ''' Sets DtFaturamento and DtVencimento from the client's payment terms (ConPag) for a receipt
    ''' date. It loads the client and terms fresh under its own open and close of BDados.
    ''' </summary>
    Public Sub VerificarFaturamentoEVencimento(DtRecebimento As Date)
        Try
            BDados.AbrirConexao()
            ' A new local ClienteBO is loaded on every call. It shadows the _ClienteBO cache
            ' field, which is neither read nor updated here.
            Dim _ClienteBO As New ClienteBO(BDados)
            With _ClienteBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdCliente = CdCliente
                ._consultar()

            End With
            ' The client's CdPag selects the ConPag record whose bands decide the dates.
            Dim _ConPagBO As New ConPagBO(BDados)
            With _ConPagBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdConPag = _ClienteBO.CdPag
                ._consultar()
            End With
            With _ConPagBO
                ' Type 2 bands are days of the month, tested from band 5 down to band 1; the first
                ' match wins. For example, a receipt on day 15 with QtDe3 = 11 and QtA3 = 20, and
                ' no match in bands 5 and 4, uses QtA3, QtFechamento3 and QtPagamento3. A day in
                ' no band leaves both dates unchanged.
                If .NoTipoFaturamento = 2 Then
                    If Day(DtRecebimento) >= .QtDe5 And Day(Date.Parse(DtRecebimento)) <= .QtA5 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA5, .QtFechamento5, "D", .QtPagamento5)
                    ElseIf Day(DtRecebimento) >= .QtDe4 And Day(DtRecebimento) <= .QtA4 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA4, .QtFechamento4, "D", .QtPagamento4)
                    ElseIf Day(DtRecebimento) >= .QtDe3 And Day(DtRecebimento) <= .QtA3 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA3, .QtFechamento3, "D", .QtPagamento3)
                    ElseIf Day(DtRecebimento) >= .QtDe2 And Day(DtRecebimento) <= .QtA2 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA2, .QtFechamento2, "D", .QtPagamento2)
                    ElseIf Day(DtRecebimento) >= .QtDe1 And Day(DtRecebimento) <= .QtA1 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA1, .QtFechamento1, "D", .QtPagamento1)
                    End If
                ' Type 1 bands are weekdays as returned by Weekday with its default Sunday = 1
                ' through Saturday = 7, again tested from band 5 down with the first match
                ' winning.
                ElseIf .NoTipoFaturamento = 1 Then
                    If Weekday(DtRecebimento) >= .QtDe5 And Weekday(DtRecebimento) <= .QtA5 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA5, .QtFechamento5, "S", .QtPagamento5)
                    ElseIf Weekday(DtRecebimento) >= .QtDe4 And Weekday(DtRecebimento) <= .QtA4 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA4, .QtFechamento4, "S", .QtPagamento4)
                    ElseIf Weekday(DtRecebimento) >= .QtDe3 And Weekday(DtRecebimento) <= .QtA3 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA3, .QtFechamento3, "S", .QtPagamento3)
                    ElseIf Weekday(DtRecebimento) >= .QtDe2 And Weekday(DtRecebimento) <= .QtA2 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA2, .QtFechamento2, "S", .QtPagamento2)
                    ElseIf Weekday(DtRecebimento) >= .QtDe1 And Weekday(DtRecebimento) <= .QtA1 Then
                        _encontrarDataFaturamentoEVencimento(Date.Parse(DtRecebimento), .QtA1, .QtFechamento1, "S", .QtPagamento1)
                    End If
                ' Type 3 sets only DtVencimento, to the current date plus QtDiasPrazo days, so 30
                ' gives the date thirty days from today. The receipt date and DtFaturamento are
                ' not used.
                ElseIf .NoTipoFaturamento = 3 Then 'Caso o cliente seja A VISTA 
                    DtVencimento = Date.Parse(Now.Date.AddDays(.QtDiasPrazo))
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in Finally, so a failed client or terms load does not leave BDados open.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads a separate copy with the same keys and reports whether the stored situation is 1. Zero
    ''' keys throw from _consultar, and a missing row leaves the copy's situation at 0, giving
    ''' False.
    ''' </summary>
    Private Function _cartaFreteEstavaPendenteAntes() As Boolean
        Dim cartaFrete As New CartaFreteBO(BDados)
        Dim Retorno As Boolean = False
        With cartaFrete
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSequencialCartaFrete = Me.CdSequencialCartaFrete
            ._consultar()
        End With
        If cartaFrete.NoSituacaoCartaFrete = 1 Then
            Retorno = True
        End If
        Return Retorno
    End Function

    ''' <summary>
    ''' The order matters: the weight for calculation feeds the tolerance, break and unit cost feed
    ''' the discount, and the discount feeds the net value.
    ''' </summary>
    Private Sub _calcular()
        _calcularPesoCalculo()
        _calcularPesoQuebra()
        _calcularCustoMercadoria()
        _calcularDescontoQuebra()
        _recalcularValorLiquido()
    End Sub

    ''' <summary>
    ''' Net value is freight minus deductions plus additions. For example, 5,000 − 188.25 (break
    ''' discount) − 50 (insurance) − 30 (SestSenat) − 1,000 (advance) + 200 (stay) + 100 (toll
    ''' voucher) = 4,031.75 when the other terms are 0. VlOutros, VlMercadoria and VlCustoMercadoria
    ''' are not terms.
    ''' </summary>
    Private Sub _recalcularValorLiquido()
        Me.VlCartaFrete = Me.VlFretePeso - Me.VlDescontoQuebra - Me.VlIRRF - Me.VlSeguro - Me.VlSestSenat - Me.VlRetencaoINSS - Me.VlAdiantamento - Me.VlFaltaMercadoria - Me.VlICMS + Me.VlClassificacao + Me.VlEstadia + Me.VlValePedagio
    End Sub

    ''' <summary>
    ''' Type 3 uses the departure weight, type 2 the arrival weight, and type 1 the smaller of the
    ''' two; with 30,000 out and 29,800 in, type 1 gives 29,800. Any other type leaves
    ''' QtPesoParaCalculo as it was.
    ''' </summary>
    Private Sub _calcularPesoCalculo()
        If Me.NoTipoPesoParaCalculo = 3 Then
            Me.QtPesoParaCalculo = Me.QtPesoSaida
        ElseIf Me.NoTipoPesoParaCalculo = 2 Then
            Me.QtPesoParaCalculo = Me.QtPesoChegada
        ElseIf Me.NoTipoPesoParaCalculo = 1 Then
            Me.QtPesoParaCalculo = Math.Min(Me.QtPesoSaida, Me.QtPesoChegada)
        End If
    End Sub

    Private Sub _calcularPesoQuebra()
        ' Tolerance is a percentage of the weight for calculation: 29,800 × 0.25 / 100 = 74.5.
        Me.QtPesoToleranciaQuebra = (Me.QtPesoParaCalculo * Me.TxToleranciaQuebra) / 100
        ' Break is departure minus arrival, so 30,000 − 29,800 = 200. An arrival heavier than the
        ' departure gives a negative break.
        Me.QtPesoQuebra = (Me.QtPesoChegada - Me.QtPesoSaida) * -1
    End Sub

    ''' <summary>
    ''' Unit cost of the goods per departure weight, for example 45,000 / 30,000 = 1.5. A zero or
    ''' negative departure weight gives 0 and avoids a Decimal division by zero.
    ''' </summary>
    Private Sub _calcularCustoMercadoria()
        If Me.QtPesoSaida > 0 Then
            Me.VlCustoMercadoria = Me.VlMercadoria / Me.QtPesoSaida
        Else
            Me.VlCustoMercadoria = 0
        End If
    End Sub

    Private Sub _calcularDescontoQuebra()
        If Me.NoFormaDescontoQuebra = 1 Then
            ' Form 1 charges the whole break once it reaches the tolerance: 200 ≥ 74.5 gives 200 ×
            ' 1.5 = 300, not rounded. A break below the tolerance gives 0.
            Me.VlDescontoQuebra = If(Me.QtPesoQuebra >= Me.QtPesoToleranciaQuebra, Me.QtPesoQuebra * Me.VlCustoMercadoria, 0)
        ElseIf Me.NoFormaDescontoQuebra = 2 Then
            ' Form 2 charges only the break above the tolerance: (200 − 74.5) × 1.5 = 188.25. The
            ' result is rounded to two places with Decimal Math.Round's default to-even rule at
            ' midpoints.
            Me.VlDescontoQuebra = If(Me.QtPesoQuebra >= Me.QtPesoToleranciaQuebra, Math.Round((Me.QtPesoQuebra - Me.QtPesoToleranciaQuebra) * Me.VlCustoMercadoria, 2), 0)
        End If
    End Sub

    ''' <summary>
    ''' Computes billing and due dates from an emission date and one ConPag band. With "D" the band
    ''' numbers are days of the month; with "S" they are Weekday values. Any other TpFechamento
    ''' leaves both dates unchanged.
    ''' </summary>
    Private Sub _encontrarDataFaturamentoEVencimento(DtEmissao As Date, NoUltimoDiaPeriodo As Integer, NoDiaFaturamento As Integer, TpFechamento As String, NoDiaVencimento As Integer)
        Dim MesFaturamento As Byte
        Dim DtFaturamentoTemp As Date = DtEmissao
        If TpFechamento = "D" Then
            MesFaturamento = Month(DtEmissao)
            ' Walks from the emission date to the first day past NoUltimoDiaPeriodo, or to the
            ' first day of the next month if the period end lies beyond the month. For example,
            ' emission on day 12 with a period ending on day 15 stops on day 16.
            Do Until Day(DtFaturamentoTemp) > NoUltimoDiaPeriodo Or Not Month(DtFaturamentoTemp) = MesFaturamento
                DtFaturamentoTemp = DtFaturamentoTemp.AddDays(1)
            Loop
            ' The −1 and +1 steps cancel out, so DtFaturamento starts on the day the loop stopped,
            ' day 16 in the example.
            DtFaturamentoTemp = DtFaturamentoTemp.AddDays(-1)
            Me.DtFaturamento = DtFaturamentoTemp.AddDays(+1)

            'FATURAMENTO
            MesFaturamento = Month(Me.DtFaturamento)
            ' Moves forward until the day passes NoDiaFaturamento or the month changes, then steps
            ' back one day. With 20 it ends on day 20; with 10 starting from day 16 the loop does
            ' not run and the result is day 15; a value past the month end yields the month's last
            ' day.
            Do Until Day(Me.DtFaturamento) > NoDiaFaturamento Or Not Month(Me.DtFaturamento) = MesFaturamento
                Me.DtFaturamento = Date.Parse(Me.DtFaturamento.AddDays(+1))
            Loop
            Me.DtFaturamento = Date.Parse(Me.DtFaturamento.AddDays(-1))

            'VENCIMENTO
            Me.DtVencimento = Me.DtFaturamento
            ' Walks forward from DtFaturamento until the day of the month equals NoDiaVencimento,
            ' including the billing day itself. From day 20, a due day of 25 ends on day 25, while
            ' 5 crosses into the next month and stops on day 5.
            Do Until Day(Me.DtVencimento) = NoDiaVencimento
                ' Covers a due day the billing month lacks. Once the walk leaves the billing month
                ' while NoDiaVencimento is larger than the billing day, it steps back to that
                ' month's last day and stops; for example, 31 from day 20 of a 30-day month ends
                ' on day 30.
                If NoDiaVencimento > Day(Me.DtFaturamento) And Not Month(Me.DtFaturamento) = Month(Me.DtVencimento) Then
                    Me.DtVencimento = Date.Parse(Me.DtVencimento.AddDays(-1))
                    Exit Do
                Else
                    Me.DtVencimento = Me.DtVencimento.AddDays(+1)
                End If
            Loop
        ElseIf TpFechamento = "S" Then
            ' Walks to the first date, possibly the emission date itself, whose Weekday equals
            ' NoUltimoDiaPeriodo.
            Do Until Weekday(DtFaturamentoTemp) = NoUltimoDiaPeriodo
                DtFaturamentoTemp = DtFaturamentoTemp.AddDays(+1)
            Loop
            ' Billing starts the day after the period end and moves to the next NoDiaFaturamento
            ' weekday, so it falls one to seven days after that end.
            Me.DtFaturamento = DtFaturamentoTemp.AddDays(+1)
            Do Until Weekday(Me.DtFaturamento) = NoDiaFaturamento
                Me.DtFaturamento = Me.DtFaturamento.AddDays(+1)
            Loop
            Me.DtVencimento = Me.DtFaturamento
            ' The due date is the first date on or after billing with weekday NoDiaVencimento. For
            ' example, emission Tuesday with period end 6 (Friday), billing 2 (Monday) and due 4
            ' (Wednesday) gives Friday, then Monday, then Wednesday.
            Do Until Weekday(Me.DtVencimento) = NoDiaVencimento
                Me.DtVencimento = Me.DtVencimento.AddDays(+1)
            Loop
        End If
    End Sub

#End Region

#Region "CartaFrete Tela"

    ''' <summary>
    ''' Unlike the key-only check in _salvar, this also passes DsCartaFrete to the DAL's existence
    ''' test.
    ''' </summary>
    Friend Function _existe() As Boolean
        Dim dal As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL
        Return dal._existe(BDados, CdPessoaUsuaria, CdSequencialCartaFrete, DsCartaFrete)
    End Function

    ''' <summary>
    ''' Loads the first row the DAL returns for the current keys, type, description and client.
    ''' Unlike _consultar, it does not require nonzero keys, and the column mapping is the same.
    ''' </summary>
    Friend Sub _consultarCartaFrete()
        Dim dal As ICartaFreteDAL = FabricaDeDados.FabricarCartaFreteDAL()
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = dal._consultarCartaFrete(BDados, CdPessoaUsuaria, CdSequencialCartaFrete, CdTipoCartaFrete, DsCartaFrete, CdCliente)
            ' With no row returned, every field keeps its value and the dirty flag is still
            ' cleared below.
            If dr.Read Then
                If dr.Item("Cd_Caixa") IsNot DBNull.Value Then
                    CdCaixa = dr.Item("Cd_Caixa")
                Else
                    CdCaixa = Nothing
                End If
                If dr.Item("Cd_Cliente") IsNot DBNull.Value Then
                    CdCliente = dr.Item("Cd_Cliente")
                Else
                    CdCliente = Nothing
                End If
                If dr.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                    CdContaAReceber = dr.Item("Cd_ContaAReceber")
                Else
                    CdContaAReceber = Nothing
                End If
                If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If dr.Item("Cd_SequencialCartaFrete") IsNot DBNull.Value Then
                    CdSequencialCartaFrete = dr.Item("Cd_SequencialCartaFrete")
                Else
                    CdSequencialCartaFrete = Nothing
                End If
                If dr.Item("Cd_TipoCartaFrete") IsNot DBNull.Value Then
                    CdTipoCartaFrete = dr.Item("Cd_TipoCartaFrete")
                Else
                    CdTipoCartaFrete = Nothing
                End If
                If dr.Item("Ds_CartaFrete") IsNot DBNull.Value Then
                    DsCartaFrete = dr.Item("Ds_CartaFrete")
                Else
                    DsCartaFrete = String.Empty
                End If
                If dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                    DsObservacao = dr.Item("Ds_Observacao")
                Else
                    DsObservacao = String.Empty
                End If
                If dr.Item("Dt_Faturamento") IsNot DBNull.Value Then
                    DtFaturamento = dr.Item("Dt_Faturamento")
                Else
                    DtFaturamento = Nothing
                End If
                If dr.Item("Dt_Inclusao") IsNot DBNull.Value Then
                    DtInclusao = dr.Item("Dt_Inclusao")
                Else
                    DtInclusao = Nothing
                End If
                If dr.Item("Dt_Vencimento") IsNot DBNull.Value Then
                    DtVencimento = dr.Item("Dt_Vencimento")
                Else
                    DtVencimento = Nothing
                End If
                If dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If dr.Item("No_FormaDescontoQuebra") IsNot DBNull.Value Then
                    NoFormaDescontoQuebra = dr.Item("No_FormaDescontoQuebra")
                Else
                    NoFormaDescontoQuebra = Nothing
                End If
                If dr.Item("No_SituacaoCartaFrete") IsNot DBNull.Value Then
                    NoSituacaoCartaFrete = dr.Item("No_SituacaoCartaFrete")
                Else
                    NoSituacaoCartaFrete = Nothing
                End If
                If dr.Item("No_TipoPesoParaCalculo") IsNot DBNull.Value Then
                    NoTipoPesoParaCalculo = dr.Item("No_TipoPesoParaCalculo")
                Else
                    NoTipoPesoParaCalculo = Nothing
                End If
                If dr.Item("Qt_PesoChegada") IsNot DBNull.Value Then
                    QtPesoChegada = dr.Item("Qt_PesoChegada")
                Else
                    QtPesoChegada = Nothing
                End If
                If dr.Item("Qt_PesoParaCalculo") IsNot DBNull.Value Then
                    QtPesoParaCalculo = dr.Item("Qt_PesoParaCalculo")
                Else
                    QtPesoParaCalculo = Nothing
                End If
                If dr.Item("Qt_PesoQuebra") IsNot DBNull.Value Then
                    QtPesoQuebra = dr.Item("Qt_PesoQuebra")
                Else
                    QtPesoQuebra = Nothing
                End If
                If dr.Item("Qt_PesoSaida") IsNot DBNull.Value Then
                    QtPesoSaida = dr.Item("Qt_PesoSaida")
                Else
                    QtPesoSaida = Nothing
                End If
                If dr.Item("Qt_PesoToleranciaQuebra") IsNot DBNull.Value Then
                    QtPesoToleranciaQuebra = dr.Item("Qt_PesoToleranciaQuebra")
                Else
                    QtPesoToleranciaQuebra = Nothing
                End If
                If dr.Item("Tx_ToleranciaQuebra") IsNot DBNull.Value Then
                    TxToleranciaQuebra = dr.Item("Tx_ToleranciaQuebra")
                Else
                    TxToleranciaQuebra = Nothing
                End If
                If dr.Item("Vl_Adiantamento") IsNot DBNull.Value Then
                    VlAdiantamento = dr.Item("Vl_Adiantamento")
                Else
                    VlAdiantamento = Nothing
                End If
                If dr.Item("Vl_CartaFrete") IsNot DBNull.Value Then
                    VlCartaFrete = dr.Item("Vl_CartaFrete")
                Else
                    VlCartaFrete = Nothing
                End If
                If dr.Item("Vl_Classificacao") IsNot DBNull.Value Then
                    VlClassificacao = dr.Item("Vl_Classificacao")
                Else
                    VlClassificacao = Nothing
                End If
                If dr.Item("Vl_CustoMercadoria") IsNot DBNull.Value Then
                    VlCustoMercadoria = dr.Item("Vl_CustoMercadoria")
                Else
                    VlCustoMercadoria = Nothing
                End If
                If dr.Item("Vl_DescontoQuebra") IsNot DBNull.Value Then
                    VlDescontoQuebra = dr.Item("Vl_DescontoQuebra")
                Else
                    VlDescontoQuebra = Nothing
                End If
                If dr.Item("Vl_Estadia") IsNot DBNull.Value Then
                    VlEstadia = dr.Item("Vl_Estadia")
                Else
                    VlEstadia = Nothing
                End If
                If dr.Item("Vl_FaltaMercadoria") IsNot DBNull.Value Then
                    VlFaltaMercadoria = dr.Item("Vl_FaltaMercadoria")
                Else
                    VlFaltaMercadoria = Nothing
                End If
                If dr.Item("Vl_FretePeso") IsNot DBNull.Value Then
                    VlFretePeso = dr.Item("Vl_FretePeso")
                Else
                    VlFretePeso = Nothing
                End If
                If dr.Item("Vl_ICMS") IsNot DBNull.Value Then
                    VlICMS = dr.Item("Vl_ICMS")
                Else
                    VlICMS = Nothing
                End If
                If dr.Item("Vl_IRRF") IsNot DBNull.Value Then
                    VlIRRF = dr.Item("Vl_IRRF")
                Else
                    VlIRRF = Nothing
                End If
                If dr.Item("Vl_Mercadoria") IsNot DBNull.Value Then
                    VlMercadoria = dr.Item("Vl_Mercadoria")
                Else
                    VlMercadoria = Nothing
                End If
                If dr.Item("Vl_Outros") IsNot DBNull.Value Then
                    VlOutros = dr.Item("Vl_Outros")
                Else
                    VlOutros = Nothing
                End If
                If dr.Item("Vl_RetencaoINSS") IsNot DBNull.Value Then
                    VlRetencaoINSS = dr.Item("Vl_RetencaoINSS")
                Else
                    VlRetencaoINSS = Nothing
                End If
                If dr.Item("Vl_Seguro") IsNot DBNull.Value Then
                    VlSeguro = dr.Item("Vl_Seguro")
                Else
                    VlSeguro = Nothing
                End If
                If dr.Item("Vl_SestSenat") IsNot DBNull.Value Then
                    VlSestSenat = dr.Item("Vl_SestSenat")
                Else
                    VlSestSenat = Nothing
                End If
                If dr.Item("Vl_ValePedagio") IsNot DBNull.Value Then
                    VlValePedagio = dr.Item("Vl_ValePedagio")
                Else
                    VlValePedagio = Nothing
                End If
                If dr.Item("Ds_SituacaoCartaFrete") IsNot DBNull.Value Then
                    DsSituacaoCartaFrete = dr.Item("Ds_SituacaoCartaFrete")
                Else
                    DsSituacaoCartaFrete = String.Empty
                End If
                If dr.Item("Ds_TipoPesoParaCalculo") IsNot DBNull.Value Then
                    DsTipoPesoParaCalculo = dr.Item("Ds_TipoPesoParaCalculo")
                Else
                    DsTipoPesoParaCalculo = String.Empty
                End If
                If dr.Item("Ds_FormaDescontoQuebra") IsNot DBNull.Value Then
                    DsFormaDescontoQuebra = dr.Item("Ds_FormaDescontoQuebra")
                Else
                    DsFormaDescontoQuebra = String.Empty
                End If
                If dr.Item("Nm_Cliente") IsNot DBNull.Value Then
                    NmCliente = dr.Item("Nm_Cliente")
                Else
                    NmCliente = String.Empty
                End If
                If dr.Item("Nm_TipoCartaFrete") IsNot DBNull.Value Then
                    NmTipoCartaFrete = dr.Item("Nm_TipoCartaFrete")
                Else
                    NmTipoCartaFrete = String.Empty
                End If
                If dr.Item("Dt_Abertura") IsNot DBNull.Value Then
                    DtAbertura = dr.Item("Dt_Abertura")
                Else
                    DtAbertura = String.Empty
                End If
                If dr.Item("No_Sequencial") IsNot DBNull.Value Then
                    NoSequencial = dr.Item("No_Sequencial")
                Else
                    NoSequencial = String.Empty
                End If
                If dr.Item("Cd_CaixaOrigem") IsNot DBNull.Value Then
                    CdCaixaOrigem = dr.Item("Cd_CaixaOrigem")
                Else
                    CdCaixaOrigem = Nothing
                End If
                If dr.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Cleared after the setters ran, so the object reports no pending change after this
            ' load as well.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure. It stays Nothing if the DAL call
            ' threw.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub
#End Region

End Class
