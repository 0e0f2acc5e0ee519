''' <summary>
''' Holds the database object and the user value object for SPED Fiscal work, next to a set of plain
''' value classes that each carry the fields of one record type. SpedFiscalBO is built either from a
''' system module, for which it creates a new BancoDeDados, or from a BancoDeDados passed in by code
''' in the same assembly; DefinirBDados can replace it later. The record classes share no state and
''' do no checks or calculations. Each property stores and returns its backing field unchanged, so
''' any consistency between related fields must be kept by the code that fills them.
''' </summary>
Public Class SpedFiscalBO


    ''' <summary>
    ''' Set by a constructor or by DefinirBDados. It stays Nothing when the module given to the
    ''' public constructor matches none of its cases.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user value object handed to whichever constructor ran, exposed read-only through
    ''' usuarioVO.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' Starts as False and is the value FoiAtualizado returns.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#Region "Construtores"
    ''' <summary>
    '''Construtor padrão que informa o módulo daque será instanciado à classe BO
    ''' </summary>
    Public Sub New()
        ' Always throws, so a SpedFiscalBO must be created through a constructor that supplies a
        ' module or a database object.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    '''Construtor padrão que informa o módulo daque será instanciado à classe BO
    ''' é neste Construtor que será passado o VO de quem esta fazendo o acesso
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets a new BancoDeDados for that same module with an empty second
        ' argument. A module value not in the list falls through without assigning _BDados.
        Select Case NoModuloSistema
            Case Is = Comum.Enumerador.ModuloSistema.ValorDistribuidora
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDistribuidora, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorGestor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGestor, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorPDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPDV, "")

            Case Is = Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorXML
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorXML, "")

                'MÓDULOS Novos

            Case Is = Comum.Enumerador.ModuloSistema.ValorCliente
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCliente, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCTe, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorNFe, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMDFe, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorWindowsService
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWindowsService, "")

            Case Is = Comum.Enumerador.ModuloSistema.ValorDoctoElet
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDoctoElet, "")

        End Select

        ' Runs after the Select for every module, so the user object is stored even when no branch
        ' matched.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets code in the same assembly give an existing BancoDeDados instead of having one created
    ''' per module; the module switch does not run at all.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Read-only from outside. DefinirBDados is the only public way to change what it returns after
    ''' construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

    Public Sub Limpar()

    End Sub
   
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database object after construction. Anything read through BDados afterwards
    ''' gets the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Validar"

    Private Sub _validar()

    End Sub
#End Region

End Class


#Region "Registro 1300"
''' <summary>
''' Stock figures for one product, identified by CdProduto, on the date in DtLmc. No quantity is
''' derived from the others. For example, opening 1000 plus received 500 minus sales 300 is never
''' compared with QtEstoqueFechamento here, so the filling code must keep these values consistent.
''' </summary>
Public Class Registro1300VO
    Private _qtTotEstAbertura As Decimal
    Private _qtTotVolumeRec As Decimal
    Private _qtEstoqueFechamento As Decimal
    Private _qtEstoqueEscritural As Decimal
    Private _qtVendaDia As Decimal
    Private _QtVolumeDisp As Decimal
    Private _cdProduto As Integer
    ''' <summary>
    ''' A Date that is never assigned reads as Date.MinValue (1/1/0001). Callers cannot tell that
    ''' value apart from a deliberately set one.
    ''' </summary>
    Private _dtLmc As Date

    Public Property QtTotEstAbertura() As Decimal
        Get
            Return _qtTotEstAbertura
        End Get
        Set(value As Decimal)
            _qtTotEstAbertura = value
        End Set
    End Property

    Public Property QtTotVolumeRec() As Decimal
        Get
            Return _qtTotVolumeRec
        End Get
        Set(value As Decimal)
            _qtTotVolumeRec = value
        End Set
    End Property

    Public Property QtEstoqueFechamento() As Decimal
        Get
            Return _qtEstoqueFechamento
        End Get
        Set(value As Decimal)
            _qtEstoqueFechamento = value
        End Set
    End Property

    Public Property QtEstoqueEscritural() As Decimal
        Get
            Return _qtEstoqueEscritural
        End Get
        Set(value As Decimal)
            _qtEstoqueEscritural = value
        End Set
    End Property

    Public Property QtVendaDia() As Decimal
        Get
            Return _qtVendaDia
        End Get
        Set(value As Decimal)
            _qtVendaDia = value
        End Set
    End Property

    Public Property QtVolumeDisp() As Decimal
        Get
            Return _QtVolumeDisp
        End Get
        Set(value As Decimal)
            _QtVolumeDisp = value
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            _cdProduto = value
        End Set
    End Property

    Public Property DtLmc() As Date
        Get
            Return _dtLmc
        End Get
        Set(value As Date)
            _dtLmc = value
        End Set
    End Property
End Class

#End Region

#Region "Registro 1310"
''' <summary>
''' Per-tank stock figures. As in the other record classes, available stock is not computed from the
''' previous stock, entries and exits, so QtEstoqueAnt 200 + QtEntradas 50 - QtSaidas 30 is not
''' checked against QtEstoqueDisponivel.
''' </summary>
Public Class Registro1310VO

    Private _QtEstoque As Decimal
    Private _QtEstoqueEscritural As Decimal
    ''' <summary>
    ''' Integer tank number. An unassigned value reads as 0, the same as an explicit 0.
    ''' </summary>
    Private _NoTanque As Integer
    Private _QtEstoqueAnt As Decimal
    Private _QtEntradas As Decimal
    Private _QtEstoqueDisponivel As Decimal
    Private _QtSaidas As Decimal
    ''' <summary>
    ''' Integer code read back unchanged. An unset value reads as 0.
    ''' </summary>
    Private _CdSisTubulacao As Integer

    Public Property QtEstoque() As Decimal
        Get
            Return _QtEstoque
        End Get
        Set(value As Decimal)
            _QtEstoque = value
        End Set
    End Property

    Public Property QtEstoqueEscritural() As Decimal
        Get
            Return _QtEstoqueEscritural
        End Get
        Set(value As Decimal)
            _QtEstoqueEscritural = value
        End Set
    End Property

    Public Property NoTanque() As Integer
        Get
            Return _NoTanque
        End Get
        Set(value As Integer)
            _NoTanque = value
        End Set
    End Property

    Public Property QtEstoqueAnt() As Decimal
        Get
            Return _QtEstoqueAnt
        End Get
        Set(value As Decimal)
            _QtEstoqueAnt = value
        End Set
    End Property

    Public Property QtEntradas() As Decimal
        Get
            Return _QtEntradas
        End Get
        Set(value As Decimal)
            _QtEntradas = value
        End Set
    End Property

    Public Property QtEstoqueDisponivel() As Decimal
        Get
            Return _QtEstoqueDisponivel
        End Get
        Set(value As Decimal)
            _QtEstoqueDisponivel = value
        End Set
    End Property

    Public Property QtSaidas() As Decimal
        Get
            Return _QtSaidas
        End Get
        Set(value As Decimal)
            _QtSaidas = value
        End Set
    End Property

    Public Property CdSisTubulacao() As Integer
        Get
            Return _CdSisTubulacao
        End Get
        Set(value As Integer)
            _CdSisTubulacao = value
        End Set
    End Property
End Class

#End Region

#Region "Registro 1320"
''' <summary>
''' One nozzle's readings for a period. The initial and final meter readings and the sale and
''' calibration quantities are all stored independently. Nothing here subtracts NoEncerranteInicial
''' from NoEncerranteFinal or compares the result with QtVenda plus QtAfericao.
''' </summary>
Public Class Registro1320VO
    Private _CdBico As Integer
    ''' <summary>
    ''' An Integer code. An unset value reads as 0, so 0 cannot be told apart from "not filled".
    ''' </summary>
    Private _CdDescontinuidadeEncerranteBico As Integer
    Private _DsMotivo As String
    Private _NmEmpresaFezManutencaoBomba As String
    ''' <summary>
    ''' Stored as text, so leading zeros survive; an Integer would turn "0012" into 12.
    ''' </summary>
    Private _CdCnpjEmpresaFezManutencaoBomba As String
    ''' <summary>
    ''' Kept as a String for the same reason as the CNPJ field, so leading zeros are not lost.
    ''' </summary>
    Private _CdCpfTecnicoFezManutencaoBomba As String
    ''' <summary>
    ''' Decimal so fractional meter readings are kept exactly.
    ''' </summary>
    Private _NoEncerranteFinal As Decimal
    Private _NoEncerranteInicial As Decimal
    Private _QtAfericao As Decimal
    Private _QtVenda As Decimal

    Public Property CdBico() As Integer
        Get
            Return _CdBico
        End Get
        Set(value As Integer)
            _CdBico = value
        End Set
    End Property

    Public Property CdDescontinuidadeEncerranteBico() As Integer
        Get
            Return _CdDescontinuidadeEncerranteBico
        End Get
        Set(value As Integer)
            _CdDescontinuidadeEncerranteBico = value
        End Set
    End Property

    Public Property DsMotivo() As String
        Get
            Return _DsMotivo
        End Get
        Set(value As String)
            _DsMotivo = value
        End Set
    End Property

    Public Property NmEmpresaFezManutencaoBomba() As String
        Get
            Return _NmEmpresaFezManutencaoBomba
        End Get
        Set(value As String)
            _NmEmpresaFezManutencaoBomba = value
        End Set
    End Property

    Public Property CdCnpjEmpresaFezManutencaoBomba() As String
        Get
            Return _CdCnpjEmpresaFezManutencaoBomba
        End Get
        Set(value As String)
            _CdCnpjEmpresaFezManutencaoBomba = value
        End Set
    End Property

    Public Property CdCpfTecnicoFezManutencaoBomba() As String
        Get
            Return _CdCpfTecnicoFezManutencaoBomba
        End Get
        Set(value As String)
            _CdCpfTecnicoFezManutencaoBomba = value
        End Set
    End Property

    Public Property NoEncerranteFinal() As Decimal
        Get
            Return _NoEncerranteFinal
        End Get
        Set(value As Decimal)
            _NoEncerranteFinal = value
        End Set
    End Property

    Public Property NoEncerranteInicial() As Decimal
        Get
            Return _NoEncerranteInicial
        End Get
        Set(value As Decimal)
            _NoEncerranteInicial = value
        End Set
    End Property

    Public Property QtAfericao() As Decimal
        Get
            Return _QtAfericao
        End Get
        Set(value As Decimal)
            _QtAfericao = value
        End Set
    End Property

    Public Property QtVenda() As Decimal
        Get
            Return _QtVenda
        End Get
        Set(value As Decimal)
            _QtVenda = value
        End Set
    End Property
End Class

#End Region

#Region "Registro 1350"
''' <summary>
''' Pump identification data. The serial, maker and model are free text, and the type and code are
''' Integers read back unchanged.
''' </summary>
Public Class Registro1350VO
    Private _DsSerieBomba As String
    Private _NmFabricanteBomba As String
    Private _DsModeloBomba As String
    ''' <summary>
    ''' Integer type code. An unassigned value reads as 0.
    ''' </summary>
    Private _NoTipoBomba As Integer
    Private _CdBomba As Integer

    Public Property DsSerieBomba() As String
        Get
            Return _DsSerieBomba
        End Get
        Set(value As String)
            _DsSerieBomba = value
        End Set
    End Property

    Public Property NmFabricanteBomba() As String
        Get
            Return _NmFabricanteBomba
        End Get
        Set(value As String)
            _NmFabricanteBomba = value
        End Set
    End Property

    Public Property DsModeloBomba() As String
        Get
            Return _DsModeloBomba
        End Get
        Set(value As String)
            _DsModeloBomba = value
        End Set
    End Property

    Public Property NoTipoBomba() As Integer
        Get
            Return _NoTipoBomba
        End Get
        Set(value As Integer)
            _NoTipoBomba = value
        End Set
    End Property

    Public Property CdBomba() As Integer
        Get
            Return _CdBomba
        End Get
        Set(value As Integer)
            _CdBomba = value
        End Set
    End Property
End Class
#End Region

#Region "Registro C100"

''' <summary>
''' Header data of one fiscal document. Totals such as VlNotaFiscal are stored as given and are not
''' summed from goods, freight, insurance, other expenses or discounts here.
''' </summary>
Public Class RegistroC100VO
    Private _NoOperacao As Integer
    Private _CdOperacao As Integer
    Private _NoEmitente As Integer
    Private _NoSituacao As Integer
    Private _CdPessoa As Integer
    Private _DsModeloNF As String
    ''' <summary>
    ''' Kept as a String because a 44-digit NF-e access key far exceeds any Integer, whose maximum
    ''' is 2,147,483,647.
    ''' </summary>
    Private _DsChaveNfe As String
    Private _DsSerie As String
    ''' <summary>
    ''' Integer, so document numbers up to 2,147,483,647 fit; leading zeros are not kept.
    ''' </summary>
    Private _NoNotaFiscal As Integer
    ''' <summary>
    ''' Emission and entry or exit dates read as Date.MinValue when never assigned.
    ''' </summary>
    Private _DtEmissao As Date
    Private _DtEntradaOuSaida As Date
    Private _VlNotaFiscal As Decimal
    Private _VlDesconto As Decimal
    ''' <summary>
    ''' Like the other Date fields, this reads as Date.MinValue when never assigned.
    ''' </summary>
    Private _DtPrimeiroVencimento As Date
    Private _VlAbatimento As Decimal
    Private _VlMercadoria As Decimal
    Private _NoCobrancaFrete As Integer
    Private _VlFrete As Decimal
    Private _VlSeguro As Decimal
    Private _VlOutrasDespesas As Decimal
    Private _VlPis As Decimal
    Private _VlCofins As Decimal
    Private _VlPisST As Decimal
    Private _VlCofinsST As Decimal
    Private _NmIdCliente As String
    Private _NmObservacao As String
    Private _CdSequencialNota As Integer
    Private _CdContaAReceber As Integer
    Private _DtVencimento As Date
    Private _VlBaseCalculoDiferencaAliquotaICMS As Decimal
    ''' <summary>
    ''' Plain text with no enforced month/year format; whatever string is assigned is returned
    ''' unchanged.
    ''' </summary>
    Private _DsMesAnoReferencia As String

    Public Property NoOperacao() As Integer
        Get
            Return _NoOperacao
        End Get
        Set(value As Integer)
            _NoOperacao = value
        End Set
    End Property

    Public Property CdOperacao() As Integer
        Get
            Return _CdOperacao
        End Get
        Set(value As Integer)
            _CdOperacao = value
        End Set
    End Property

    Public Property NoEmitente() As Integer
        Get
            Return _NoEmitente
        End Get
        Set(value As Integer)
            _NoEmitente = value
        End Set
    End Property

    Public Property NoSituacao() As Integer
        Get
            Return _NoSituacao
        End Get
        Set(value As Integer)
            _NoSituacao = value
        End Set
    End Property

    Public Property CdPessoa() As Integer
        Get
            Return _CdPessoa
        End Get
        Set(value As Integer)
            _CdPessoa = value
        End Set
    End Property

    Public Property DsModeloNF() As String
        Get
            Return _DsModeloNF
        End Get
        Set(value As String)
            _DsModeloNF = value
        End Set
    End Property

    Public Property DsChaveNfe() As String
        Get
            Return _DsChaveNfe
        End Get
        Set(value As String)
            _DsChaveNfe = value
        End Set
    End Property

    Public Property DsSerie() As String
        Get
            Return _DsSerie
        End Get
        Set(value As String)
            _DsSerie = value
        End Set
    End Property

    Public Property NoNotaFiscal() As Integer
        Get
            Return _NoNotaFiscal
        End Get
        Set(value As Integer)
            _NoNotaFiscal = value
        End Set
    End Property

    Public Property DtEmissao() As Date
        Get
            Return _DtEmissao
        End Get
        Set(value As Date)
            _DtEmissao = value
        End Set
    End Property

    Public Property DtEntradaOuSaida() As Date
        Get
            Return _DtEntradaOuSaida
        End Get
        Set(value As Date)
            _DtEntradaOuSaida = value
        End Set
    End Property

    Public Property VlNotaFiscal() As Decimal
        Get
            Return _VlNotaFiscal
        End Get
        Set(value As Decimal)
            _VlNotaFiscal = value
        End Set
    End Property

    Public Property VlDesconto() As Decimal
        Get
            Return _VlDesconto
        End Get
        Set(value As Decimal)
            _VlDesconto = value
        End Set
    End Property

    Public Property DtPrimeiroVencimento() As Date
        Get
            Return _DtPrimeiroVencimento
        End Get
        Set(value As Date)
            _DtPrimeiroVencimento = value
        End Set
    End Property

    Public Property VlAbatimento() As Decimal
        Get
            Return _VlAbatimento
        End Get
        Set(value As Decimal)
            _VlAbatimento = value
        End Set
    End Property

    Public Property VlMercadoria() As Decimal
        Get
            Return _VlMercadoria
        End Get
        Set(value As Decimal)
            _VlMercadoria = value
        End Set
    End Property

    Public Property NoCobrancaFrete() As Integer
        Get
            Return _NoCobrancaFrete
        End Get
        Set(value As Integer)
            _NoCobrancaFrete = value
        End Set
    End Property

    Public Property VlFrete() As Decimal
        Get
            Return _VlFrete
        End Get
        Set(value As Decimal)
            _VlFrete = value
        End Set
    End Property

    Public Property VlSeguro() As Decimal
        Get
            Return _VlSeguro
        End Get
        Set(value As Decimal)
            _VlSeguro = value
        End Set
    End Property

    Public Property VlOutrasDespesas() As Decimal
        Get
            Return _VlOutrasDespesas
        End Get
        Set(value As Decimal)
            _VlOutrasDespesas = value
        End Set
    End Property

    Public Property VlPis() As Decimal
        Get
            Return _VlPis
        End Get
        Set(value As Decimal)
            _VlPis = value
        End Set
    End Property

    Public Property VlCofins() As Decimal
        Get
            Return _VlCofins
        End Get
        Set(value As Decimal)
            _VlCofins = value
        End Set
    End Property

    Public Property VlPisST() As Decimal
        Get
            Return _VlPisST
        End Get
        Set(value As Decimal)
            _VlPisST = value
        End Set
    End Property

    Public Property VlCofinsST() As Decimal
        Get
            Return _VlCofinsST
        End Get
        Set(value As Decimal)
            _VlCofinsST = value
        End Set
    End Property

    Public Property NmIdCliente() As String
        Get
            Return _NmIdCliente
        End Get
        Set(value As String)
            _NmIdCliente = value
        End Set
    End Property

    Public Property NmObservacao() As String
        Get
            Return _NmObservacao
        End Get
        Set(value As String)
            _NmObservacao = value
        End Set
    End Property

    Public Property CdSequencialNota() As Integer
        Get
            Return _CdSequencialNota
        End Get
        Set(value As Integer)
            _CdSequencialNota = value
        End Set
    End Property

    Public Property CdContaAReceber() As Integer
        Get
            Return _CdContaAReceber
        End Get
        Set(value As Integer)
            _CdContaAReceber = value
        End Set
    End Property

    Public Property DtVencimento() As Date
        Get
            Return _DtVencimento
        End Get
        Set(value As Date)
            _DtVencimento = value
        End Set
    End Property

    Public Property VlBaseCalculoDiferencaAliquotaICMS() As Decimal
        Get
            Return _VlBaseCalculoDiferencaAliquotaICMS
        End Get
        Set(value As Decimal)
            _VlBaseCalculoDiferencaAliquotaICMS = value
        End Set
    End Property

    Public Property DsMesAnoReferencia() As String
        Get
            Return _DsMesAnoReferencia
        End Get
        Set(value As String)
            _DsMesAnoReferencia = value
        End Set
    End Property
End Class

#End Region

#Region "Registro C114"
''' <summary>
''' References one fiscal coupon: the printer serial as text, and the printer and coupon numbers as
''' Integers.
''' </summary>
Public Class RegistroC114VO
    Private _NoSerie As String
    ''' <summary>
    ''' Integer here, while Registro60CFSintegraVO keeps NoImpressora as a String, so moving values
    ''' between the two needs a conversion.
    ''' </summary>
    Private _NoImpressora As Integer
    Private _NoCupomFiscal As Integer
    Private _DtEmissao As Date

    Public Property NoSerie() As String
        Get
            Return _NoSerie
        End Get
        Set(value As String)
            _NoSerie = value
        End Set
    End Property

    Public Property NoImpressora() As Integer
        Get
            Return _NoImpressora
        End Get
        Set(value As Integer)
            _NoImpressora = value
        End Set
    End Property

    Public Property NoCupomFiscal() As Integer
        Get
            Return _NoCupomFiscal
        End Get
        Set(value As Integer)
            _NoCupomFiscal = value
        End Set
    End Property

    Public Property DtEmissao() As Date
        Get
            Return _DtEmissao
        End Get
        Set(value As Date)
            _DtEmissao = value
        End Set
    End Property
End Class
#End Region

#Region "Registro C170"
''' <summary>
''' One item line of a document. Tax values are stored as given and are not computed from their
''' bases and rates here.
''' </summary>
Public Class RegistroC170VO
    Private _NoItem As Integer
    Private _CdProduto As Integer
    Private _QtUnidade As Decimal
    Private _CdUnidade As String
    Private _VlTotalProduto As Decimal
    Private _VlDescontoItem As Decimal
    ''' <summary>
    ''' Integer indicator. An unset value reads as 0.
    ''' </summary>
    Private _NoLancadoNoEstoque As Integer
    ''' <summary>
    ''' Integer, so a code written as "060" is held as 60 and loses its leading zero, whereas NoCst
    ''' below is a String and keeps "060" as written.
    ''' </summary>
    Private _NoSitTributaria As Integer
    Private _NoTipoEntrada As Integer
    ''' <summary>
    ''' Integer CFOP code. For example, 5102 is stored and returned as 5102.
    ''' </summary>
    Private _CdCfopItem As Integer
    Private _VlBaseCalculoIcms As Decimal
    ''' <summary>
    ''' Rate and value are independent fields. Setting VlBaseCalculoIcms 100 and TxIcms 18 does not
    ''' fill VlIcms; the caller must assign it.
    ''' </summary>
    Private _TxIcms As Decimal
    Private _VlIcms As Decimal
    Private _NoCst As String
    ''' <summary>
    ''' A String like NoCst, so a code such as "01" keeps its leading zero.
    ''' </summary>
    Private _NoCstPisCofins As String
    ''' <summary>
    ''' PIS base, rate and value are separate fields with no calculation between them.
    ''' </summary>
    Private _VlBCPis As Decimal
    Private _TxPis As Decimal
    Private _VlPis As Decimal
    ''' <summary>
    ''' COFINS base, rate and value behave like the PIS fields: nothing here multiplies base by
    ''' rate.
    ''' </summary>
    Private _VlBCCofins As Decimal
    Private _TxCofins As Decimal
    Private _VlCofins As Decimal

    Public Property NoItem() As Integer
        Get
            Return _NoItem
        End Get
        Set(value As Integer)
            _NoItem = value
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return _CdProduto
        End Get
        Set(value As Integer)
            _CdProduto = value
        End Set
    End Property

    Public Property QtUnidade() As Decimal
        Get
            Return _QtUnidade
        End Get
        Set(value As Decimal)
            _QtUnidade = value
        End Set
    End Property

    Public Property CdUnidade() As String
        Get
            Return _CdUnidade
        End Get
        Set(value As String)
            _CdUnidade = value
        End Set
    End Property

    Public Property VlTotalProduto() As Decimal
        Get
            Return _VlTotalProduto
        End Get
        Set(value As Decimal)
            _VlTotalProduto = value
        End Set
    End Property

    Public Property VlDescontoItem() As Decimal
        Get
            Return _VlDescontoItem
        End Get
        Set(value As Decimal)
            _VlDescontoItem = value
        End Set
    End Property

    Public Property NoLancadoNoEstoque() As Integer
        Get
            Return _NoLancadoNoEstoque
        End Get
        Set(value As Integer)
            _NoLancadoNoEstoque = value
        End Set
    End Property

    Public Property NoSitTributaria() As Integer
        Get
            Return _NoSitTributaria
        End Get
        Set(value As Integer)
            _NoSitTributaria = value
        End Set
    End Property

    Public Property NoTipoEntrada() As Integer
        Get
            Return _NoTipoEntrada
        End Get
        Set(value As Integer)
            _NoTipoEntrada = value
        End Set
    End Property

    Public Property CdCfopItem() As Integer
        Get
            Return _CdCfopItem
        End Get
        Set(value As Integer)
            _CdCfopItem = value
        End Set
    End Property

    Public Property VlBaseCalculoIcms() As Decimal
        Get
            Return _VlBaseCalculoIcms
        End Get
        Set(value As Decimal)
            _VlBaseCalculoIcms = value
        End Set
    End Property

    Public Property TxIcms() As Decimal
        Get
            Return _TxIcms
        End Get
        Set(value As Decimal)
            _TxIcms = value
        End Set
    End Property

    Public Property VlIcms() As Decimal
        Get
            Return _VlIcms
        End Get
        Set(value As Decimal)
            _VlIcms = value
        End Set
    End Property

    Public Property NoCst() As String
        Get
            Return _NoCst
        End Get
        Set(value As String)
            _NoCst = value
        End Set
    End Property

    Public Property NoCstPisCofins() As String
        Get
            Return _NoCstPisCofins
        End Get
        Set(value As String)
            _NoCstPisCofins = value
        End Set
    End Property

    Public Property VlBCPis() As Decimal
        Get
            Return _VlBCPis
        End Get
        Set(value As Decimal)
            _VlBCPis = value
        End Set
    End Property

    Public Property TxPis() As Decimal
        Get
            Return _TxPis
        End Get
        Set(value As Decimal)
            _TxPis = value
        End Set
    End Property

    Public Property VlPis() As Decimal
        Get
            Return _VlPis
        End Get
        Set(value As Decimal)
            _VlPis = value
        End Set
    End Property

    Public Property VlBCCofins() As Decimal
        Get
            Return _VlBCCofins
        End Get
        Set(value As Decimal)
            _VlBCCofins = value
        End Set
    End Property

    Public Property TxCofins() As Decimal
        Get
            Return _TxCofins
        End Get
        Set(value As Decimal)
            _TxCofins = value
        End Set
    End Property


    Public Property VlCofins() As Decimal
        Get
            Return _VlCofins
        End Get
        Set(value As Decimal)
            _VlCofins = value
        End Set
    End Property
End Class
#End Region

#Region "Registro C171"
''' <summary>
''' Tank number and unloaded quantity for an item.
''' </summary>
Public Class RegistroC171VO
    Private _NoTanque As Integer
    ''' <summary>
    ''' Decimal, so fractional volumes are kept exactly.
    ''' </summary>
    Private _QtUnidadeDescarga As Decimal

    Public Property NoTanque() As Integer
        Get
            Return _NoTanque
        End Get
        Set(value As Integer)
            _NoTanque = value
        End Set
    End Property

    Public Property QtUnidadeDescarga() As Decimal
        Get
            Return _QtUnidadeDescarga
        End Get
        Set(value As Decimal)
            _QtUnidadeDescarga = value
        End Set
    End Property
End Class
#End Region

#Region "Registro C176"
''' <summary>
''' Has the same two fields as RegistroC171VO but is a separate type, so an instance of one cannot
''' be passed where the other is expected.
''' </summary>
Public Class RegistroC176VO
    Private _NoTanque As Integer
    Private _QtUnidadeDescarga As Decimal

    Public Property NoTanque() As Integer
        Get
            Return _NoTanque
        End Get
        Set(value As Integer)
            _NoTanque = value
        End Set
    End Property

    Public Property QtUnidadeDescarga() As Decimal
        Get
            Return _QtUnidadeDescarga
        End Get
        Set(value As Decimal)
            _QtUnidadeDescarga = value
        End Set
    End Property
End Class
#End Region

#Region "REGISTRO C180"
''' <summary>
''' Convention fields for an item, each documented on its property. Setters store values unchanged,
''' so the non-negative and table rules in those summaries are not enforced by this class.
''' </summary>
Public Class RegistroC180VO

    ''' <summary>
    ''' Campo 02 – cd_resp_retencao
    ''' Tipo do Conteúdo: C
    ''' Código do Convênio ICMS 76/94, informar o código do Responsável Retenção:
    ''' 1 = Estado de destino;
    ''' 2 = Estado do remetente
    ''' 3 = Estado de origem
    ''' Preenchimento: Informar, conforme o caso, o código do respectivo responsável pela retenção do ICMS, somente, se a UF de origem da mercadoria for diferente da UF de destino do documento fiscal e o tipo de contribuição do ICMS for redução de substituição tributária ou antecipação de ICMS pelo remetente.
    '''Validação: Valor deve existir na Tabela “Código do Convênio dos Entes” disponível no sítio do SPED, caso o campo “COD_CONV_UF_DESTINO” =1 e “IND_TP_CONT”=BC, CT, BP ou AP .
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CdRespRetencao As Integer
        Get
            Return _cdRespRetencao
        End Get
        Set(value As Integer)
            _cdRespRetencao = value
        End Set
    End Property
    ''' <summary>
    ''' Backing fields sit right after their properties. Integer fields default to 0 and Decimal
    ''' fields to 0 when never set.
    ''' </summary>
    Private _cdRespRetencao As Integer

    ''' <summary>
    ''' Campo 04 – qt_item_conv
    '''  Tipo do Conteúdo: N
    ''' Quantidade na unidade do convênio.
    ''' Preenchimento: Informar, conforme o caso, a quantidade do item na unidade de medida do respectivo convênio.
    '''  Validação: Valor deve ser não-negativo.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property QtItemConv As Decimal
        Get
            Return _qtItemConv
        End Get
        Set(value As Decimal)
            _qtItemConv = value
        End Set
    End Property
    Private _qtItemConv As Decimal
    ''' <summary>
    ''' Campo 05 – ds_unidade_medida_conv
    ''' Tipo do Conteúdo: C
    ''' Este campo será denominado UN_CONV na tabela de códigos do convênio. Em cada convênio, onde há obrigação de especificar os itens nos quais há retenções de tributos, é definida uma unidade de medida em que as quantidades
    ''' são expressas. Isto facilita o preenchimento e a consulta desta tabela. 
    '''Preenchimento: Informar, conforme o caso, a descrição da unidade medida conforme a respectiva tabela do convênio.
    ''' Validação: Valor deve existir na Tabela “Unidade de Medida Convênio” disponível no sítio do SPED, caso o campo “COD_CONV_UF_DESTINO” =1 e “IND_TP_CONT”=BC, CT, BP ou AP .
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DsUnidadeMedida As String
        Get
            Return _dsUnidadeMedida
        End Get
        Set(value As String)
            _dsUnidadeMedida = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until assigned, unlike the numeric fields, which start at 0.
    ''' </summary>
    Private _dsUnidadeMedida As String
    ''' <summary>
    ''' Campo 06 – vl_unit_conv
    ''' Tipo do Conteúdo: N
    ''' Preço unitário do produto por unidade de medida do Convênio
    ''' Preenchimento: Informar, conforme o caso, o preço unitário do produto por unidade de medida do Convênio
    ''' Validação:  Valor deve ser não-negativo.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property VlUnitario As Decimal
        Get
            Return _vlUnitario
        End Get
        Set(value As Decimal)
            _vlUnitario = value
        End Set
    End Property
    Private _vlUnitario As Decimal

    ''' <summary>
    ''' Campo 07 – vl_unid_icms_op_propria
    ''' Tipo do Conteúdo: N
    ''' Preço unitário do produto por unidade de medida do Convênio.
    ''' Preenchimento: Informar o preço unitário do produto por unidade de medida do Convênio para antecipação de ICMS próprio
    ''' Validação:  Valor deve ser não-negativo.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property VlUnitICMSOpPropria As Decimal
        Get
            Return _vlUnitICMSOpPropria
        End Get
        Set(value As Decimal)
            _vlUnitICMSOpPropria = value
        End Set
    End Property
    Private _vlUnitICMSOpPropria As Decimal
    ''' <summary>
    ''' Campo 08 – vl_unit_bc_icms_st
    ''' Tipo do Conteúdo: N
    '''  Preço unitário do produto por unidade de medida do Convênio
    '''  Preenchimento: Valor unitário da base de cálculo de ICMS.
    ''' Validação: Valor deve ser não-negativo.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property VlUnitBCICMSST As Decimal
        Get
            Return _vlUnitBCICMSST
        End Get
        Set(value As Decimal)
            _vlUnitBCICMSST = value
        End Set
    End Property
    Private _vlUnitBCICMSST As Decimal

    ''' <summary>
    ''' Campo 09 – vl_unit_icms_st
    ''' Tipo do Conteúdo: N
    ''' Valor unitário de ICMS por Substituição Tributária
    ''' Preenchimento: Preenchimento: Informar o valor unitário relativo ao ICMS.
    ''' Validação: Valor deve ser não-negativo.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property VlUnitICMSST As Decimal
        Get
            Return _vlUnitICMSST
        End Get
        Set(value As Decimal)
            _vlUnitICMSST = value
        End Set
    End Property
    Private _vlUnitICMSST As Decimal
    ''' <summary>
    ''' Campo 10 – vl_unit_fcp_st
    ''' Tipo do Conteúdo: N
    ''' Valor unitário relativo ao Fundo de Combate à Pobreza - FCP.
    '''  Preenchimento: Informar o valor unitário relativo ao FCP.
    ''' Validação: Valor deve ser não-negativo.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property VlUnitFCPST As Decimal
        Get
            Return _vlUnitFCPST
        End Get
        Set(value As Decimal)
            _vlUnitFCPST = value
        End Set
    End Property
    Private _vlUnitFCPST As Decimal
    ''' <summary>
    ''' Campo 11 – cd_modelo_doc_arrec
    ''' Tipo do Conteúdo: N
    ''' Código do modelo do Documento de Arrecadação conforme tabela publicada no Portal Nacional da NFe.
    '''Preenchimento: Informar o código do modelo do DAR relativo ao convênio.
    '''  Validação: Valor deve ser existir na Tabela “Modelo do Documento de Arrecadação” conforme definido em ato COTEPE disponível no sítio da SEFAZ VIRTUAL, caso o campo “COD_CONV_UF_DESTINO” =1 e “IND_TP_CONT”=BC, CT, BP ou AP .
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CdModeloDocArrec As Integer
        Get
            Return _cdModeloDocArrec
        End Get
        Set(value As Integer)
            _cdModeloDocArrec = value
        End Set
    End Property
    Private _cdModeloDocArrec As Integer
    ''' <summary>
    ''' Campo 12 – no_doc_arrec
    ''' Tipo do Conteúdo: C
    ''' Código do documento de Arrecadação conforme definido em ato COTEPE disponível no sítio da SEFAZ VIRTUAL .
    '''  Preenchimento: Informar o código relativo ao convênio que se refere ao item do documento fiscal em específico.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NoDocArrecadacao As Integer
        Get
            Return _noDocArrecadacao
        End Get
        Set(value As Integer)
            _noDocArrecadacao = value
        End Set
    End Property
    ''' <summary>
    ''' Integer backing field. An unset document number reads as 0.
    ''' </summary>
    Private _noDocArrecadacao As Integer
End Class
#End Region
