''' <summary>
''' Serializable flat record with the same 22 data properties, of the same types, as ExtratoTEFBO,
''' plus an IcFoiAtualizado flag. It has no database link, no load or save methods and no change
''' tracking. Every setter stores its value unconditionally, so IcFoiAtualizado changes only when a
''' caller sets it explicitly. Unassigned members keep the type defaults: Nothing for strings, 0 for
''' numbers, False for flags and DateTime.MinValue for dates. ExtratoTEFBO loading differs, because
''' it turns NULL text columns into String.Empty.
''' </summary>
<Serializable()> _
Public Class ExtratoEDIBOExtratoTEFBO
#Region "Atributos"
    ''' <summary>
    ''' Initialised to False explicitly. No other setter in this class raises it, so it holds only
    ''' what the code that fills this record chooses to store.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Int64, matching ExtratoTEFBO.IdExtratoTef. In that class a value of 0 counts as no id, and
    ''' saving then asks the database for the next one.
    ''' </summary>
    Private _idExtratoTef As Int64
    Private _idTefHouse As Int32
    ''' <summary>
    ''' DateTime defaults to DateTime.MinValue when unset. ExtratoTEFBO stores that same value for a
    ''' NULL date column, so both classes use MinValue to mean no date.
    ''' </summary>
    Private _dtTransacao As DateTime
    Private _dsLoja As String
    Private _dsNumeroCartao As String
    Private _dsPDV As String
    Private _noTransacaoTefHouse As Int64
    Private _noTransacaoAdquirente As Int64
    ''' <summary>
    ''' Decimal keeps amounts exact. Unset it is 0, the same value ExtratoTEFBO stores for a NULL
    ''' amount column.
    ''' </summary>
    Private _vlTransacao As Decimal
    Private _vlSaque As Decimal
    Private _nmRede As String
    Private _dsTipoProduto As String
    Private _dsAutorizacao As String
    Private _noEstabelecimento As Int64
    Private _dsModoEntrada As String
    Private _dtDocumentoFiscal As DateTime
    Private _nmBandeira As String
    Private _dsTipoCartao As String
    ''' <summary>
    ''' NoParcela and IdTefHouse are Int32, while the other identifiers and numbers here are Int64,
    ''' as in ExtratoTEFBO.
    ''' </summary>
    Private _noParcela As Int32
    Private _dsEstadoTransacao As String
    Private _noDocumentoFiscal As Int64
    ''' <summary>
    ''' Plain Boolean, False by default, the same value ExtratoTEFBO gives a NULL IcDuplicado
    ''' column.
    ''' </summary>
    Private _icDuplicado As Boolean
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Unlike ExtratoTEFBO, where the data setters raise the flag, this property is writable and
    ''' the other setters leave it untouched, so callers must set it themselves.
    ''' </summary>
    Public Property IcFoiAtualizado() As Boolean
        Get
            Return _icFoiAtualizado
        End Get
        Set(ByVal value As Boolean)
            _icFoiAtualizado = value
        End Set
    End Property
    Public Property IdExtratoTef() As Int64
        Get
            Return _idExtratoTef
        End Get
        Set(ByVal value As Int64)
            _idExtratoTef = value
        End Set
    End Property
    Public Property IdTefHouse() As Int32
        Get
            Return _idTefHouse
        End Get
        Set(ByVal value As Int32)
            _idTefHouse = value
        End Set
    End Property
    Public Property DtTransacao() As DateTime
        Get
            Return _dtTransacao
        End Get
        Set(ByVal value As DateTime)
            _dtTransacao = value
        End Set
    End Property
    Public Property DsLoja() As String
        Get
            Return _dsLoja
        End Get
        Set(ByVal value As String)
            _dsLoja = value
        End Set
    End Property
    Public Property DsNumeroCartao() As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(ByVal value As String)
            _dsNumeroCartao = value
        End Set
    End Property
    Public Property DsPDV() As String
        Get
            Return _dsPDV
        End Get
        Set(ByVal value As String)
            _dsPDV = value
        End Set
    End Property
    Public Property NoTransacaoTefHouse() As Int64
        Get
            Return _noTransacaoTefHouse
        End Get
        Set(ByVal value As Int64)
            _noTransacaoTefHouse = value
        End Set
    End Property
    Public Property NoTransacaoAdquirente() As Int64
        Get
            Return _noTransacaoAdquirente
        End Get
        Set(ByVal value As Int64)
            _noTransacaoAdquirente = value
        End Set
    End Property
    Public Property VlTransacao() As Decimal
        Get
            Return _vlTransacao
        End Get
        Set(ByVal value As Decimal)
            _vlTransacao = value
        End Set
    End Property
    Public Property VlSaque() As Decimal
        Get
            Return _vlSaque
        End Get
        Set(ByVal value As Decimal)
            _vlSaque = value
        End Set
    End Property
    Public Property NmRede() As String
        Get
            Return _nmRede
        End Get
        Set(ByVal value As String)
            _nmRede = value
        End Set
    End Property
    Public Property DsTipoProduto() As String
        Get
            Return _dsTipoProduto
        End Get
        Set(ByVal value As String)
            _dsTipoProduto = value
        End Set
    End Property
    Public Property DsAutorizacao() As String
        Get
            Return _dsAutorizacao
        End Get
        Set(ByVal value As String)
            _dsAutorizacao = value
        End Set
    End Property
    Public Property NoEstabelecimento() As Int64
        Get
            Return _noEstabelecimento
        End Get
        Set(ByVal value As Int64)
            _noEstabelecimento = value
        End Set
    End Property
    Public Property DsModoEntrada() As String
        Get
            Return _dsModoEntrada
        End Get
        Set(ByVal value As String)
            _dsModoEntrada = value
        End Set
    End Property
    Public Property DtDocumentoFiscal() As DateTime
        Get
            Return _dtDocumentoFiscal
        End Get
        Set(ByVal value As DateTime)
            _dtDocumentoFiscal = value
        End Set
    End Property
    Public Property NmBandeira() As String
        Get
            Return _nmBandeira
        End Get
        Set(ByVal value As String)
            _nmBandeira = value
        End Set
    End Property
    Public Property DsTipoCartao() As String
        Get
            Return _dsTipoCartao
        End Get
        Set(ByVal value As String)
            _dsTipoCartao = value
        End Set
    End Property
    Public Property NoParcela() As Int32
        Get
            Return _noParcela
        End Get
        Set(ByVal value As Int32)
            _noParcela = value
        End Set
    End Property
    Public Property DsEstadoTransacao() As String
        Get
            Return _dsEstadoTransacao
        End Get
        Set(ByVal value As String)
            _dsEstadoTransacao = value
        End Set
    End Property
    Public Property NoDocumentoFiscal() As Int64
        Get
            Return _noDocumentoFiscal
        End Get
        Set(ByVal value As Int64)
            _noDocumentoFiscal = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this does not touch IcFoiAtualizado either; the two flags are independent.
    ''' </summary>
    Public Property IcDuplicado() As Boolean
        Get
            Return _icDuplicado
        End Get
        Set(ByVal value As Boolean)
            _icDuplicado = value
        End Set
    End Property

#End Region

End Class
