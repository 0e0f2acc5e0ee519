''' <summary>
''' Mutable record for one card sale, holding an amount, an installment count, sale and DtBaixa
''' dates, company, cash, operator and point-of-sale codes, and transaction identifiers kept as
''' text. Each property only stores and returns its field; nothing is parsed, validated or derived,
''' so related values such as the operator code and the operator name must be kept consistent by
''' whoever fills the object. Like CaixaVendaIntegracaoVO, it declares members before fields and
''' carries a String Chave.
''' </summary>
Public Class CartaoIntegracaoVO

    Public Property CodVendCartao() As Integer
        Get
            Return _codVendCartao
        End Get
        Set(ByVal value As Integer)
            _codVendCartao = value
        End Set
    End Property

    ''' <summary>
    ''' String here, while CupomFiscalIntegracaoVO keeps NroCupom as Integer; moving a value between
    ''' them needs a conversion that fails on non-numeric text.
    ''' </summary>
    Public Property NroCupom() As String
        Get
            Return _nroCupom
        End Get
        Set(ByVal value As String)
            _nroCupom = value
        End Set
    End Property

    Public Property Valor() As Decimal
        Get
            Return _valor
        End Get
        Set(ByVal value As Decimal)
            _valor = value
        End Set
    End Property

    ''' <summary>
    ''' Zero is the default and is stored as is; the class sets no minimum installment count.
    ''' </summary>
    Public Property NroParcela() As Integer
        Get
            Return _nroParcela
        End Get
        Set(ByVal value As Integer)
            _nroParcela = value
        End Set
    End Property

    Public Property IdEmpresa As Integer
        Get
            Return _idEmpresa
        End Get
        Set(value As Integer)
            _idEmpresa = value
        End Set
    End Property

    Public Property DtVenda As Date
        Get
            Return _dtVenda
        End Get
        Set(value As Date)
            _dtVenda = value
        End Set
    End Property

    Public Property NroPedido As String
        Get
            Return _nroPedido
        End Get
        Set(value As String)
            _nroPedido = value
        End Set
    End Property

    ''' <summary>
    ''' Integer code held apart from the Operadora text property; the two are not linked here.
    ''' </summary>
    Public Property CodOperadora As Integer
        Get
            Return _codOperadora
        End Get
        Set(value As Integer)
            _codOperadora = value
        End Set
    End Property

    Public Property CodCx As Integer
        Get
            Return _codCx
        End Get
        Set(value As Integer)
            _codCx = value
        End Set
    End Property

    Public Property OBS As String
        Get
            Return _obs
        End Get
        Set(value As String)
            _obs = value
        End Set
    End Property

    Public Property IdLote As Integer
        Get
            Return _idLote
        End Get
        Set(value As Integer)
            _idLote = value
        End Set
    End Property

    ''' <summary>
    ''' A Date cannot be Nothing, so an object whose DtBaixa was never assigned reports
    ''' Date.MinValue; test for that value to decide whether it is set.
    ''' </summary>
    Public Property DtBaixa As Date
        Get
            Return _dtBaixa
        End Get
        Set(value As Date)
            _dtBaixa = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as String rather than Boolean, so any text is accepted, and checks on it depend on the
    ''' exact spelling the caller compares against.
    ''' </summary>
    Public Property Liberado As String
        Get
            Return _liberado
        End Get
        Set(value As String)
            _liberado = value
        End Set
    End Property

    Public Property CodOPBX As Integer
        Get
            Return _codOpbx
        End Get
        Set(value As Integer)
            _codOpbx = value
        End Set
    End Property

    Public Property CodOperador As Integer
        Get
            Return _codOperador
        End Get
        Set(value As Integer)
            _codOperador = value
        End Set
    End Property

    Public Property CodPDV As Integer
        Get
            Return _codPDV
        End Get
        Set(value As Integer)
            _codPDV = value
        End Set
    End Property

    Public Property IdPGTO As Integer
        Get
            Return _idPGTO
        End Get
        Set(value As Integer)
            _idPGTO = value
        End Set
    End Property

    Public Property Operadora As String
        Get
            Return _operadora
        End Get
        Set(value As String)
            _operadora = value
        End Set
    End Property

    ''' <summary>
    ''' String, so leading zeros and masking characters are kept exactly as supplied.
    ''' </summary>
    Public Property NroCartao As String
        Get
            Return _NroCartao
        End Get
        Set(value As String)
            _NroCartao = value
        End Set
    End Property

    ''' <summary>
    ''' NSU and NSUHOST are two separate strings, and neither is derived from the other.
    ''' </summary>
    Public Property NSU As String
        Get
            Return _nsu
        End Get
        Set(value As String)
            _nsu = value
        End Set
    End Property

    Public Property NSUHOST As String
        Get
            Return _nsuHOST
        End Get
        Set(value As String)
            _nsuHOST = value
        End Set
    End Property

    Public Property Autorizacao As String
        Get
            Return _autorizacao
        End Get
        Set(value As String)
            _autorizacao = value
        End Set
    End Property

    Public Property TipoCartao As Integer
        Get
            Return _tipoCartao
        End Get
        Set(value As Integer)
            _tipoCartao = value
        End Set
    End Property

    ''' <summary>
    ''' Spelled TIpoModalidade; VB names ignore case, so it already answers to TipoModalidade, and
    ''' no second property with that spelling can be added.
    ''' </summary>
    Public Property TIpoModalidade As Integer
        Get
            Return _tipoModalidade
        End Get
        Set(value As Integer)
            _tipoModalidade = value
        End Set
    End Property

    Public Property CodRede As Integer
        Get
            Return _codRede
        End Get
        Set(value As Integer)
            _codRede = value
        End Set
    End Property

    Public Property CodBandeira As Integer
        Get
            Return _codBandeira
        End Get
        Set(value As Integer)
            _codBandeira = value
        End Set
    End Property

    ''' <summary>
    ''' Text stored alongside the integer TIpoModalidade; nothing keeps the two in agreement.
    ''' </summary>
    Public Property ModalidadeOperadora As String
        Get
            Return _modalidadeOperadora
        End Get
        Set(value As String)
            _modalidadeOperadora = value
        End Set
    End Property

    Public Property Chave As String
        Get
            Return _chave
        End Get
        Set(value As String)
            _chave = value
        End Set
    End Property

    ''' <summary>
    ''' Fields default to zero, Nothing or Date.MinValue until their property is set.
    ''' </summary>
    Private _codVendCartao As Integer
    Private _nroCupom As String
    Private _valor As Decimal
    Private _nroParcela As Integer
    Private _idEmpresa As Integer
    Private _dtVenda As Date
    Private _nroPedido As String
    Private _codOperadora As Integer
    Private _codCx As Integer
    Private _obs As String
    Private _idLote As Integer
    Private _dtBaixa As Date
    Private _liberado As String
    Private _codOpbx As Integer
    Private _codOperador As Integer
    Private _codPDV As Integer
    Private _idPGTO As Integer
    Private _operadora As String
    Private _NroCartao As String
    Private _nsu As String
    Private _nsuHOST As String
    Private _autorizacao As String
    Private _tipoCartao As Integer
    Private _tipoModalidade As Integer
    Private _codRede As Integer
    Private _codBandeira As Integer
    Private _modalidadeOperadora As String
    Private _chave As String

End Class
