''' <summary>
''' Holds one card transaction together with summary data for the sale batch it belongs to. The
''' transaction data covers administrator and brand codes, authorization, transaction number, card
''' number, terminal, capture type, several dates, and gross, discount and net amounts. The batch
''' data covers file and sequence identifiers, bank account, accepted and rejected counts, rates and
''' a duplicate marker. Most setters in the first group assign only when the value changes, while
''' those in the second group assign unconditionally. No member derives one value from another:
''' VlLiquido is not computed from VlComprovanteVenda minus VlDesconto, so callers keep such amounts
''' consistent. Date properties hold Date.MinValue until set.
''' </summary>
Public Class ResumoEletronicoCartaoEDIVO
    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            ' The value is assigned only when it changes. For a value type like this Integer,
            ' skipping an equal assignment gives the same result as assigning, so the guard has no
            ' visible effect.
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike most neighbouring properties, these two setters assign without comparing first, which
    ''' gives the same outcome for Integer values.
    ''' </summary>
    Private _CdAdministradoraCartaoEDI As Integer
    Public Property CdAdministradoraCartaoEDI() As Integer
        Get
            Return _CdAdministradoraCartaoEDI
        End Get
        Set(ByVal Value As Integer)
            _CdAdministradoraCartaoEDI = Value
        End Set
    End Property
    Private _cdBandeiraCartaoEDI As Integer
    Public Property CdBandeiraCartaoEDI() As Integer
        Get
            Return _cdBandeiraCartaoEDI
        End Get
        Set(ByVal Value As Integer)
            _cdBandeiraCartaoEDI = Value
        End Set
    End Property
    Private _dsAutorizacao As String
    Public Property DsAutorizacao() As String
        Get
            Return _dsAutorizacao
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal. Setting "" while the field is
            ' Nothing therefore skips the assignment, and the getter keeps returning Nothing, so
            ' code that tests the result with Is Nothing sees Nothing, not an empty string.
            If _dsAutorizacao <> Value Then
                _dsAutorizacao = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' A Long, so transaction numbers beyond 2147483647, the Integer maximum, still fit. The field
    ''' starts at 0.
    ''' </summary>
    Private _noTransacao As Long
    Public Property NoTransacao() As Long
        Get
            Return _noTransacao
        End Get
        Set(ByVal Value As Long)
            If _noTransacao <> Value Then
                _noTransacao = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The same Nothing-versus-empty behaviour described for DsAutorizacao applies to this setter
    ''' and the other guarded string setters below.
    ''' </summary>
    Private _dsMotivoRejeicao As String
    Public Property DsMotivoRejeicao() As String
        Get
            Return _dsMotivoRejeicao
        End Get
        Set(ByVal Value As String)
            If _dsMotivoRejeicao <> Value Then
                _dsMotivoRejeicao = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The card number is stored exactly as given; this class does not mask or trim the text.
    ''' </summary>
    Private _dsNumeroCartao As String
    Public Property DsNumeroCartao() As String
        Get
            Return _dsNumeroCartao
        End Get
        Set(ByVal Value As String)
            If _dsNumeroCartao <> Value Then
                _dsNumeroCartao = Value
            End If
        End Set
    End Property
    Private _dsTerminal As String
    Public Property DsTerminal() As String
        Get
            Return _dsTerminal
        End Get
        Set(ByVal Value As String)
            If _dsTerminal <> Value Then
                _dsTerminal = Value
            End If
        End Set
    End Property
    Private _dsTipoCaptura As String
    Public Property DsTipoCaptura() As String
        Get
            Return _dsTipoCaptura
        End Get
        Set(ByVal Value As String)
            If _dsTipoCaptura <> Value Then
                _dsTipoCaptura = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Dates are compared by exact value including time. Setting the same moment again is skipped,
    ''' while any difference, even one second, is stored.
    ''' </summary>
    Private _dtCapturaTransacao As Date
    Public Property DtCapturaTransacao() As Date
        Get
            Return _dtCapturaTransacao
        End Get
        Set(ByVal Value As Date)
            If _dtCapturaTransacao <> Value Then
                _dtCapturaTransacao = Value
            End If
        End Set
    End Property
    Private _dtComprovanteVenda As Date
    Public Property DtComprovanteVenda() As Date
        Get
            Return _dtComprovanteVenda
        End Get
        Set(ByVal Value As Date)
            If _dtComprovanteVenda <> Value Then
                _dtComprovanteVenda = Value
            End If
        End Set
    End Property
    Private _dtEmissaoArquivo As Date
    Public Property DtEmissaoArquivo() As Date
        Get
            Return _dtEmissaoArquivo
        End Get
        Set(ByVal Value As Date)
            If _dtEmissaoArquivo <> Value Then
                _dtEmissaoArquivo = Value
            End If
        End Set
    End Property
    Private _dtResumoVenda As Date
    Public Property DtResumoVenda() As Date
        Get
            Return _dtResumoVenda
        End Get
        Set(ByVal Value As Date)
            If _dtResumoVenda <> Value Then
                _dtResumoVenda = Value
            End If
        End Set
    End Property
    Private _IdLancamentoEDI As Integer
    Public Property IdLancamentoEDI() As Integer
        Get
            Return _IdLancamentoEDI
        End Get
        Set(ByVal Value As Integer)
            If _IdLancamentoEDI <> Value Then
                _IdLancamentoEDI = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' No check ties this gross amount to VlDesconto or VlLiquido. For example, a voucher of 100
    ''' with a discount of 3 is not turned into a net 97 here.
    ''' </summary>
    Private _vlComprovanteVenda As Decimal
    Public Property VlComprovanteVenda() As Decimal
        Get
            Return _vlComprovanteVenda
        End Get
        Set(ByVal Value As Decimal)
            If _vlComprovanteVenda <> Value Then
                _vlComprovanteVenda = Value
            End If
        End Set
    End Property
    Private _vlDesconto As Decimal
    Public Property VlDesconto() As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal Value As Decimal)
            If _vlDesconto <> Value Then
                _vlDesconto = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The net amount is stored as given and is not recomputed when the gross amount or discount
    ''' changes.
    ''' </summary>
    Private _vlLiquido As Decimal
    Public Property VlLiquido() As Decimal
        Get
            Return _vlLiquido
        End Get
        Set(ByVal Value As Decimal)
            If _vlLiquido <> Value Then
                _vlLiquido = Value
            End If
        End Set
    End Property
#Region " Atributos auxilires para a importação do arquivo da Administradora de Cartão "
    ''' <summary>
    ''' The fields from here on have plain setters with no change check.
    ''' </summary>
    Private _IdResumoEletronicoCartaoEDI As Long
    Public Property IdResumoEletronicoCartaoEDI() As Long
        Get
            Return _IdResumoEletronicoCartaoEDI
        End Get
        Set(ByVal value As Long)
            _IdResumoEletronicoCartaoEDI = value
        End Set
    End Property
    Private _NoSequenciaArquivo As Integer
    Public Property NoSequenciaArquivo() As Integer
        Get
            Return _NoSequenciaArquivo
        End Get
        Set(ByVal value As Integer)
            _NoSequenciaArquivo = value
        End Set
    End Property
    Private _NmAdministradoraCartao As String
    Public Property NmAdministradoraCartao() As String
        Get
            Return _NmAdministradoraCartao
        End Get
        Set(ByVal value As String)
            _NmAdministradoraCartao = value
        End Set
    End Property
    Private _NmBandeira As String
    Public Property NmBandeira() As String
        Get
            Return _NmBandeira
        End Get
        Set(ByVal value As String)
            _NmBandeira = value
        End Set
    End Property
    Private _NoTipoResumoVenda As Integer
    Public Property NoTipoResumoVenda() As Integer
        Get
            Return _NoTipoResumoVenda
        End Get
        Set(ByVal value As Integer)
            _NoTipoResumoVenda = value
        End Set
    End Property
    Private _DsTipoResumoVenda As String
    Public Property DsTipoResumoVenda() As String
        Get
            Return _DsTipoResumoVenda
        End Get
        Set(ByVal value As String)
            _DsTipoResumoVenda = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is Integer but the property is String, so both directions convert
    ''' implicitly. Setting "00123" stores 123 and reading returns "123", losing the leading zeros.
    ''' Setting text that is not a whole number, such as "" or "12A", raises InvalidCastException in
    ''' the setter.
    ''' </summary>
    Private _NoEstabelecimento As Integer
    Public Property NoEstabelecimento() As String
        Get
            Return _NoEstabelecimento
        End Get
        Set(ByVal value As String)
            _NoEstabelecimento = value
        End Set
    End Property
    Private _IdArquivoEDI As Integer
    Public Property IdArquivoEDI() As Integer
        Get
            Return _IdArquivoEDI
        End Get
        Set(ByVal value As Integer)
            _IdArquivoEDI = value
        End Set
    End Property
    ''' <summary>
    ''' A Long like NoTransacao, while NoSequenciaArquivo and IdArquivoEDI are Integer.
    ''' </summary>
    Private _NoResumoDeVenda As Long
    Public Property NoResumoDeVenda() As Long
        Get
            Return _NoResumoDeVenda
        End Get
        Set(ByVal value As Long)
            _NoResumoDeVenda = value
        End Set
    End Property
    Private _NoBanco As Integer
    Public Property NoBanco() As Integer
        Get
            Return _NoBanco
        End Get
        Set(ByVal value As Integer)
            _NoBanco = value
        End Set
    End Property
    Private _NoAgencia As Integer
    Public Property NoAgencia() As Integer
        Get
            Return _NoAgencia
        End Get
        Set(ByVal value As Integer)
            _NoAgencia = value
        End Set
    End Property
    ''' <summary>
    ''' The account number is a Long, so any leading zeros in an account number are not kept.
    ''' </summary>
    Private _NoConta As Long
    Public Property NoConta() As Long
        Get
            Return _NoConta
        End Get
        Set(ByVal value As Long)
            _NoConta = value
        End Set
    End Property
    ''' <summary>
    ''' Accepted and rejected counts are stored separately. Nothing here checks them against each
    ''' other, against the number of transactions or against VlRejeitado.
    ''' </summary>
    Private _QtComprovanteVendaAceito As Integer
    Public Property QtComprovanteVendaAceito() As Integer
        Get
            Return _QtComprovanteVendaAceito
        End Get
        Set(ByVal value As Integer)
            _QtComprovanteVendaAceito = value
        End Set
    End Property
    Private _QtComprovanteVendaRejeitado As Integer
    Public Property QtComprovanteVendaRejeitado() As Integer
        Get
            Return _QtComprovanteVendaRejeitado
        End Get
        Set(ByVal value As Integer)
            _QtComprovanteVendaRejeitado = value
        End Set
    End Property
    Private _VlBruto As Decimal
    Public Property VlBruto() As Decimal
        Get
            Return _VlBruto
        End Get
        Set(ByVal value As Decimal)
            _VlBruto = value
        End Set
    End Property
    Private _VlRejeitado As Decimal
    Public Property VlRejeitado() As Decimal
        Get
            Return _VlRejeitado
        End Get
        Set(ByVal value As Decimal)
            _VlRejeitado = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at Date.MinValue like the other Date fields, so an unset credit date reads as that
    ''' default date, never Nothing.
    ''' </summary>
    Private _DtCredito As Date
    Public Property DtCredito() As Date
        Get
            Return _DtCredito
        End Get
        Set(ByVal value As Date)
            _DtCredito = value
        End Set
    End Property
    ''' <summary>
    ''' TxComissao is Decimal while TxGarantia below is String, so only the commission rate can be
    ''' used in arithmetic without parsing.
    ''' </summary>
    Private _TxComissao As Decimal
    Public Property TxComissao() As Decimal
        Get
            Return _TxComissao
        End Get
        Set(ByVal value As Decimal)
            _TxComissao = value
        End Set
    End Property
    Private _TxGarantia As String
    Public Property TxGarantia() As String
        Get
            Return _TxGarantia
        End Get
        Set(ByVal value As String)
            _TxGarantia = value
        End Set
    End Property
    ''' <summary>
    ''' An Integer rather than a Boolean. Any value can be stored, so callers decide which values
    ''' mean duplicated.
    ''' </summary>
    Private _IcDuplicado As Integer
    Public Property IcDuplicado() As Integer
        Get
            Return _IcDuplicado
        End Get
        Set(ByVal value As Integer)
            _IcDuplicado = value
        End Set
    End Property
#End Region

End Class
