''' <summary>
''' Mutable record for one product entry of a receipt, holding order, serial, receipt and item
''' numbers, product and grouping codes, cost, sale price, quantity, rate and commission figures, a
''' cancellation flag and several text fields, plus a String Chave. Every property is a direct get
''' and set of one field, and no total, margin or tax is computed, so derived values such as
''' quantity times price must be worked out by callers. The fields are declared first and stay at
''' zero, Nothing, False or Date.MinValue until assigned.
''' </summary>
Public Class CupomFiscalIntegracaoVO

    Private _codVendas As Integer
    ''' <summary>
    ''' Integer here, while the other integration objects hold NroPedido as String, so assigning
    ''' across them needs a conversion.
    ''' </summary>
    Private _nrOpedido As Integer
    ''' <summary>
    ''' Backs the property NrOserie; VB ignores case, so callers may write NrOserie or NroSerie for
    ''' the same member.
    ''' </summary>
    Private _NroSerie As Integer
    Private _NroCupom As Integer
    Private _CodProduto As Integer
    Private _IdEmpresa As Integer
    ''' <summary>
    ''' VrCusto, VrVenda and Qtde are Decimal, so arithmetic on them keeps exact decimal digits: 3
    ''' units at 2.50 give exactly 7.50, and fractional quantities such as 0.75 are allowed.
    ''' </summary>
    Private _VrCusto As Decimal
    Private _VrVenda As Decimal
    Private _Qtde As Decimal
    Private _promocao As String
    Private _descricao As String
    Private _unidade As String
    ''' <summary>
    ''' Stored as given; the class does not fix whether it holds a fraction or a percentage, so
    ''' everyone reading it must agree on the scale.
    ''' </summary>
    Private _aliquota As Decimal
    Private _dtVenda As Date
    Private _cdCaixa As Integer
    ''' <summary>
    ''' Integer code kept apart from CdCaixa and CodVendedor; the three are independent fields.
    ''' </summary>
    Private _operador As Integer
    Private _nroItem As Integer
    ''' <summary>
    ''' String, unlike the integer CodGrupo and CodSubGrupo, so a CodDPto with leading zeros keeps
    ''' them.
    ''' </summary>
    Private _codDPto As String
    Private _CodGrupo As Integer
    Private _codSubGrupo As Integer
    Private _comissao As Decimal
    Private _codVendedor As Integer
    ''' <summary>
    ''' A single Decimal whose sign is stored as given and never interpreted here.
    ''' </summary>
    Private _descAcre As Decimal
    ''' <summary>
    ''' Pis is text while IdPisCofins is an integer id, and each is set independently.
    ''' </summary>
    Private _pis As String
    Private _CodParceiro As Integer
    Private _ccf As Integer
    Private _state As String
    Private _noContadorcupomfiscal As Integer
    ''' <summary>
    ''' Boolean that defaults to False; TipoCanc is separate text and is neither cleared nor checked
    ''' when Cancelado changes.
    ''' </summary>
    Private _cancelado As Boolean
    Private _tipoCanc As String
    Private _razao As String
    Private _idPisCofins As Integer
    Private _margemComissao As Decimal
    Private _qtDelibAmbev As Decimal
    Private _desClibAmbev As String
    ''' <summary>
    ''' One string serves either kind of document number, with its formatting and length kept
    ''' exactly as supplied.
    ''' </summary>
    Private _cnpjCpf As String
    Private _nroComanda As Integer
    ''' <summary>
    ''' IdCupom and IdCupomProd are separate integers; nothing here links a product entry to its
    ''' receipt id beyond storing both.
    ''' </summary>
    Private _idCupom As Integer
    Private _idCupomProd As Integer
    ''' <summary>
    ''' Backs VrCustOrep, whose name matches the field apart from case; it is a second cost value
    ''' kept independently of VrCusto.
    ''' </summary>
    Private _vrCustorep As Decimal
    Private _chave As String

    Public Property CodVendas() As Integer
        Get
            Return _codVendas
        End Get
        Set(ByVal value As Integer)
            _codVendas = value
        End Set
    End Property
    Public Property NrOpedido() As Integer
        Get
            Return _nrOpedido
        End Get
        Set(ByVal value As Integer)
            _nrOpedido = value
        End Set
    End Property
    ''' <summary>
    ''' The property name differs from its field _NroSerie only in letter case, which VB treats as
    ''' the same name.
    ''' </summary>
    Public Property NrOserie() As Integer
        Get
            Return _NroSerie
        End Get
        Set(ByVal value As Integer)
            _NroSerie = value
        End Set
    End Property
    Public Property NroCupom() As Integer
        Get
            Return _NroCupom
        End Get
        Set(ByVal value As Integer)
            _NroCupom = value
        End Set
    End Property
    Public Property CodProduto() As Integer
        Get
            Return _CodProduto
        End Get
        Set(ByVal value As Integer)
            _CodProduto = value
        End Set
    End Property
    Public Property IdEmpresa() As Integer
        Get
            Return _IdEmpresa
        End Get
        Set(ByVal value As Integer)
            _IdEmpresa = value
        End Set
    End Property
    Public Property VrCusto() As Decimal
        Get
            Return _VrCusto
        End Get
        Set(ByVal value As Decimal)
            _VrCusto = value
        End Set
    End Property
    Public Property VrVenda() As Decimal
        Get
            Return _VrVenda
        End Get
        Set(ByVal value As Decimal)
            _VrVenda = value
        End Set
    End Property
    Public Property Qtde() As Decimal
        Get
            Return _Qtde
        End Get
        Set(ByVal value As Decimal)
            _Qtde = value
        End Set
    End Property
    Public Property Promocao() As String
        Get
            Return _promocao
        End Get
        Set(ByVal value As String)
            _promocao = value
        End Set
    End Property
    Public Property Descricao() As String
        Get
            Return _descricao
        End Get
        Set(ByVal value As String)
            _descricao = value
        End Set
    End Property
    Public Property Unidade() As String
        Get
            Return _unidade
        End Get
        Set(ByVal value As String)
            _unidade = value
        End Set
    End Property
    Public Property Aliquota() As Decimal
        Get
            Return _aliquota
        End Get
        Set(ByVal value As Decimal)
            _aliquota = value
        End Set
    End Property
    Public Property DtVenda() As Date
        Get
            Return _dtVenda
        End Get
        Set(ByVal value As Date)
            _dtVenda = value
        End Set
    End Property
    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            _cdCaixa = value
        End Set
    End Property
    Public Property Operador() As Integer
        Get
            Return _operador
        End Get
        Set(ByVal value As Integer)
            _operador = value
        End Set
    End Property
    Public Property NroItem() As Integer
        Get
            Return _nroItem
        End Get
        Set(ByVal value As Integer)
            _nroItem = value
        End Set
    End Property
    Public Property CodDPto() As String
        Get
            Return _codDPto
        End Get
        Set(ByVal value As String)
            _codDPto = value
        End Set
    End Property
    Public Property CodGrupo() As Integer
        Get
            Return _CodGrupo
        End Get
        Set(ByVal value As Integer)
            _CodGrupo = value
        End Set
    End Property
    Public Property CodSubGrupo() As Integer
        Get
            Return _codSubGrupo
        End Get
        Set(ByVal value As Integer)
            _codSubGrupo = value
        End Set
    End Property
    Public Property Comissao() As Decimal
        Get
            Return _comissao
        End Get
        Set(ByVal value As Decimal)
            _comissao = value
        End Set
    End Property
    Public Property CodVendedor() As Integer
        Get
            Return _codVendedor
        End Get
        Set(ByVal value As Integer)
            _codVendedor = value
        End Set
    End Property
    Public Property DescAcre() As Decimal
        Get
            Return _descAcre
        End Get
        Set(ByVal value As Decimal)
            _descAcre = value
        End Set
    End Property
    Public Property Pis() As String
        Get
            Return _pis
        End Get
        Set(ByVal value As String)
            _pis = value
        End Set
    End Property
    Public Property CodParceiro() As Integer
        Get
            Return _CodParceiro
        End Get
        Set(ByVal value As Integer)
            _CodParceiro = value
        End Set
    End Property
    Public Property CCF() As Integer
        Get
            Return _ccf
        End Get
        Set(ByVal value As Integer)
            _ccf = value
        End Set
    End Property
    Public Property State() As String
        Get
            Return _state
        End Get
        Set(ByVal value As String)
            _state = value
        End Set
    End Property
    Public Property NoContadorCupomFiscal() As Integer
        Get
            Return _noContadorcupomfiscal
        End Get
        Set(ByVal value As Integer)
            _noContadorcupomfiscal = value
        End Set
    End Property
    Public Property Cancelado() As Boolean
        Get
            Return _cancelado
        End Get
        Set(ByVal value As Boolean)
            _cancelado = value
        End Set
    End Property
    Public Property TipoCanc() As String
        Get
            Return _tipoCanc
        End Get
        Set(ByVal value As String)
            _tipoCanc = value
        End Set
    End Property
    Public Property Razao() As String
        Get
            Return _razao
        End Get
        Set(ByVal value As String)
            _razao = value
        End Set
    End Property
    Public Property IdPisCofins() As Integer
        Get
            Return _idPisCofins
        End Get
        Set(ByVal value As Integer)
            _idPisCofins = value
        End Set
    End Property
    Public Property MargemComissao() As Decimal
        Get
            Return _margemComissao
        End Get
        Set(ByVal value As Decimal)
            _margemComissao = value
        End Set
    End Property
    ''' <summary>
    ''' This property and the next differ from their fields only in letter case; the quantity is
    ''' Decimal while its companion is free text.
    ''' </summary>
    Public Property QtDeliBambev() As Decimal
        Get
            Return _qtDelibAmbev
        End Get
        Set(ByVal value As Decimal)
            _qtDelibAmbev = value
        End Set
    End Property
    Public Property DescLibAmbev() As String
        Get
            Return _desClibAmbev
        End Get
        Set(ByVal value As String)
            _desClibAmbev = value
        End Set
    End Property
    Public Property CnpjCpf() As String
        Get
            Return _cnpjCpf
        End Get
        Set(ByVal value As String)
            _cnpjCpf = value
        End Set
    End Property
    Public Property NroComanda() As Integer
        Get
            Return _nroComanda
        End Get
        Set(ByVal value As Integer)
            _nroComanda = value
        End Set
    End Property
    Public Property IdCupom() As Integer
        Get
            Return _idCupom
        End Get
        Set(ByVal value As Integer)
            _idCupom = value
        End Set
    End Property
    Public Property IdCupomProd() As Integer
        Get
            Return _idCupomProd
        End Get
        Set(ByVal value As Integer)
            _idCupomProd = value
        End Set
    End Property
    Public Property VrCustOrep() As Decimal
        Get
            Return _vrCustorep
        End Get
        Set(ByVal value As Decimal)
            _vrCustorep = value
        End Set
    End Property
    Public Property Chave() As String
        Get
            Return _chave
        End Get
        Set(ByVal value As String)
            _chave = value
        End Set
    End Property

End Class
