' Holds the values of a single document record: other code fills it through the property setters
' and reads the same values back through the getters, with nothing transformed on the way. Every
' property maps to exactly one private field, so properties share no state and there is no order
' in which they must be set or read. The members fall into repeated groups: header values, five
' party blocks of identifiers, name and address, six service description and value slots, freight
' and tax amounts, cargo data, vehicle and route text, consignee and redispatch blocks, and access
' keys with return codes. Four fields are typed with types from the XML namespace, which ties this
' model to that namespace at compile time. The one collection, ChavesAcessoNFe, is shared by
' reference with whoever assigns or reads it.
Namespace Model
  ''' <summary>
  ''' Plain mutable holder with no constructor, validation or locking. Every String starts as
  ''' Nothing, every Integer, Double and Decimal as 0, and DataHoraEmissao as Date.MinValue. An
  ''' unset number therefore cannot be told apart from a real zero, except in the two nullable
  ''' return codes. Setters store values as given, with no trimming, length limits, rounding or
  ''' format checks. An instance shared across threads needs outside synchronization.
  ''' </summary>
  Public Class DadosConhecimento

#Region "Atributos"
    ''' <summary>
    ''' Each property below reads and writes only its own field with no side effects, so setting one
    ''' property never changes another.
    ''' </summary>
    Private m_UF As String
    ''' <summary>
    ''' Integer caps the value at 2,147,483,647, which is ten digits. A caller converting the text
    ''' "05352" into this field stores 5352, so four digits come back instead of five.
    ''' </summary>
    Private m_CFOP As Integer
    Private m_NaturezaOperacao As String
    Private m_Pagamento As String
    Private m_Serie As String
    ''' <summary>
    ''' A Double also keeps fractions, so 12.5 is stored as 12.5 and nothing here truncates it to a
    ''' whole number. Its default text form can switch to exponent notation for large values, so
    ''' code printing it should choose a format.
    ''' </summary>
    Private m_NumeroCTe As Double
    ''' <summary>
    ''' Date is a value type, so the getter hands out a copy. Calling AddHours or similar on the
    ''' returned value leaves this field as it was, and the result must be assigned back through the
    ''' setter.
    ''' </summary>
    Private m_DataHoraEmissao As Date
    Private m_TipoImpressao As String
    ''' <summary>
    ''' Any Integer is accepted here, negatives included, and the property reads 0 until something
    ''' is assigned.
    ''' </summary>
    Private m_TAmb As Integer
    Private m_TFinCTe As String
    Private m_CodigoMunicipioEmissao As String
    Private m_DescricaoMunicipioEmissao As String
    Private m_TModTransp As String
    Private m_TCTeInfCteIdeTpServ As String
    Private m_CodigoMunicipioInicio As String
    Private m_DescricaoMunicioInicio As String
    Private m_UFInicio As String
    Private m_CodigoMunicipioFim As String
    Private m_DescricaoMunicioFim As String
    ''' <summary>
    ''' Read and written only through cCT, whose summary covers the prefix. The default 0 is what
    ''' cCT returns before assignment.
    ''' </summary>
    Private no_cCT As Integer
    Private m_UFFim As String
    ''' <summary>
    ''' Declared with a type from the XML namespace, so renaming or removing that type breaks this
    ''' model at compile time. The same holds for m_Tomador, m_UnidadeMedida and m_TipoEmissao.
    ''' </summary>
    Private m_Retirar As XML.TCTeInfCteIdeRetira
    Private m_DetalhesRetirada As String
    Private m_Tomador As XML.TCTeInfCteIdeToma3Toma
    ''' <summary>
    ''' A String slot that sits beside the typed m_Tomador. No conversion runs between the two in
    ''' either direction.
    ''' </summary>
    Private m_TCTeInfCteIdeToma3Toma As String
    Private m_CNPJEmitente As String
    Private m_IEEmitente As String
    Private m_RazaoSocialEmitente As String
    Private m_LogradouroEmitente As String
    Private m_LogradouroNumeroEmitente As String
    Private m_LogradouroComplementoEmitente As String
    Private m_BairroEmitente As String
    Private m_CodigoMunicipioEmitente As String
    Private m_DescricaoMunicioEmitente As String
    Private m_CEPEmitente As String
    Private m_UFEmitente As String
    Private m_FoneEmitente As String
    Private m_CNPJCPFRemetente As String
    ''' <summary>
    ''' Kept as text rather than Boolean, so any check on it is a string comparison. Values such as
    ''' "S", "1" and "True" are just three different strings to this class.
    ''' </summary>
    Private m_IsCPFRemetente As String
    Private m_IERemetente As String
    Private m_RazaoSocialRemetente As String
    Private m_LogradouroRemetente As String
    Private m_LogradouroNumeroRemetente As String
    Private m_LogradouroComplementoRemetente As String
    Private m_BairroRemetente As String
    Private m_CodigoMunicipioRemetente As String
    Private m_DescricaoMunicioRemetente As String
    Private m_CEPRemetente As String
    Private m_UFRemetente As String
    Private m_FoneRemetente As String
    Private m_CNPJCPFDestinatario As String
    Private m_IsCPFDestinatario As String
    Private m_IEDestinatario As String
    Private m_RazaoSocialDestinatario As String
    Private m_LogradouroDestinatario As String
    Private m_LogradouroNumeroDestinatario As String
    Private m_LogradouroComplementoDestinatario As String
    Private m_BairroDestinatario As String
    Private m_CodigoMunicipioDestinatario As String
    Private m_DescricaoMunicioDestinatario As String
    Private m_CEPDestinatario As String
    Private m_UFDestinatario As String
    Private m_FoneDestinatario As String
    Private m_CNPJCPFExpedidor As String
    Private m_IsCPFExpedidor As String
    Private m_IEExpedidor As String
    Private m_RazaoSocialExpedidor As String
    Private m_LogradouroExpedidor As String
    Private m_LogradouroNumeroExpedidor As String
    Private m_LogradouroComplementoExpedidor As String
    Private m_BairroExpedidor As String
    Private m_CodigoMunicipioExpedidor As String
    Private m_DescricaoMunicioExpedidor As String
    Private m_CEPExpedidor As String
    Private m_UFExpedidor As String
    Private m_FoneExpedidor As String
    Private m_CNPJCPFRecebedor As String
    Private m_IsCPFRecebedor As String
    Private m_IERecebedor As String
    Private m_RazaoSocialRecebedor As String
    Private m_LogradouroRecebedor As String
    Private m_LogradouroNumeroRecebedor As String
    Private m_LogradouroComplementoRecebedor As String
    Private m_BairroRecebedor As String
    Private m_CodigoMunicipioRecebedor As String
    Private m_DescricaoMunicioRecebedor As String
    Private m_CEPRecebedor As String
    Private m_UFRecebedor As String
    Private m_FoneRecebedor As String
    ''' <summary>
    ''' Decimal stores 0.1 exactly, so 10.10 plus 0.20 gives 10.30 with no binary rounding. It also
    ''' keeps the scale it was given: 10.1 and 10.10 compare equal but print as "10.1" and "10.10".
    ''' </summary>
    Private m_ValorTotal As Decimal
    Private m_ValorRecebido As Decimal
    Private m_DescricaoServicos As String
    Private m_DescricaoServicos2 As String
    Private m_DescricaoServicos3 As String
    Private m_DescricaoServicos4 As String
    Private m_DescricaoServicos5 As String
    Private m_DescricaoServicos6 As String
    ''' <summary>
    ''' First of six amount slots. With slots 2 to 6 left at their default 0, a reader cannot tell
    ''' an empty slot from a service priced at 0.
    ''' </summary>
    Private m_ValorServico As Decimal
    Private m_ValorServico2 As Decimal
    Private m_ValorServico3 As Decimal
    Private m_ValorServico4 As Decimal
    Private m_ValorServico5 As Decimal
    Private m_ValorServico6 As Decimal
    Private m_ValorICMS As Decimal
    Private m_ValorCarga As Decimal
    Private m_ProdutoPredominante As String
    Private m_UnidadeMedida As XML.TCTeInfCteInfCTeNormInfCargaInfQCUnid
    Private m_TipoMedida As String
    Private m_TipoMedida2 As String
    ''' <summary>
    ''' Only whole numbers fit. A caller converting with CInt uses banker's rounding, so 2.5 becomes
    ''' 2 and 3.5 becomes 4 before the value reaches this field.
    ''' </summary>
    Private m_QuantidadeCarga As Integer
    ''' <summary>
    ''' List(Of String) keeps duplicates and empty strings, so adding the same key twice leaves
    ''' Count at 2. Nothing in this class removes repeats.
    ''' </summary>
    Private m_ChavesAcessoNFe As List(Of String)
    Private m_RNTC As String
    Private m_DataPrevisaoEntrega As String
    Private m_NaturezaDaCarga As String
    ''' <summary>
    ''' The fractional counterpart of m_QuantidadeCarga. A quantity of 2.5 fits here but not there,
    ''' and the two fields are never synchronized.
    ''' </summary>
    Private m_Quantidade As Decimal
    Private m_Especie As String
    ''' <summary>
    ''' Decimal with no sign check, so a negative weight such as -3 is stored exactly as given.
    ''' </summary>
    Private m_PesoCarga As Decimal
    Private m_VolumeCarga As String
    Private m_VerObs As String
    Private m_ValorMercadoria As Decimal
    Private m_NotasDaCarga1 As String
    Private m_NotasDaCarga2 As String
    Private m_OBSCONSIGNATARIO As String
    ''' <summary>
    ''' First of the five freight components. Summing them is left to callers: FretePeso 80, Pedagio
    ''' 5 and Outros 15 add up to 100, but no member here performs that addition.
    ''' </summary>
    Private m_FretePeso As Decimal
    Private m_SecCat As Decimal
    Private m_Despacho As Decimal
    Private m_Pedagio As Decimal
    Private m_Outros As Decimal
    Private m_BaseCalcIcms As Decimal
    ''' <summary>
    ''' The arithmetic depends on the stored scale. With base 1000, a rate held as 12 gives 1000 *
    ''' 12 / 100 = 120, and a rate held as 0.12 gives 1000 * 0.12 = 120. Mixing the two conventions
    ''' gives 12000 or 1.2.
    ''' </summary>
    Private m_PercentualDaAliquota As Decimal
    Private m_Nom_Do_Veiculo As String
    Private m_Nom_Da_Placa As String
    Private m_CidadeDoVeiculo As String
    Private m_EstadoDoVeiculo As String
    Private m_PrefixoMotorista As String
    Private m_SufixoMotorista As String
    Private m_OBSCONHECIMENTO As String
    Private m_RuaDaColeta As String
    Private m_CidadeDaColeta As String
    Private m_CepDaColeta As String
    Private m_EstadoDaColeta As String
    Private m_RuaDaEntrega As String
    Private m_CidadeDaEntrega As String
    Private m_CepDaEntrega As String
    Private m_EstadoDaEntrega As String
    Private m_NomeConsignatario As String
    Private m_RuaConsignatario As String
    Private m_CidadeConsignatario As String
    Private m_CepConsignatario As String
    Private m_EstadoConsignatario As String
    Private m_FreteConsignatario As Decimal
    ''' <summary>
    ''' A Decimal, so 1 and 1.0 compare equal in an = test, and a fractional value such as 1.5 is
    ''' also accepted.
    ''' </summary>
    Private m_TipoConsignatario As Decimal
    Private m_LocalConsignatario As String
    Private m_LocalRedespacho As String
    Private m_FreteRedespacho As Decimal
    Private m_TipoRedespacho As Decimal
    Private m_NomeRedespacho As String
    Private m_RuaRedespacho As String
    Private m_CidadeRedespacho As String
    Private m_CepRedespacho As String
    Private m_EstadoRedespacho As String
    Private m_CnpjRedespacho As String
    ''' <summary>
    ''' The default 0 is returned until a number is assigned, the same as for the other Integer
    ''' fields.
    ''' </summary>
    Private m_Ctrc_Redespacho As Integer
    Private m_Chave_Acesso As String
    ''' <summary>
    ''' Nullable(Of Integer). In VB, comparing it with = while it holds Nothing yields Nothing,
    ''' which If treats as False. So both "= 100" and "&lt;&gt; 100" are False until a code is
    ''' stored.
    ''' </summary>
    Private m_Cod_Retorno_Sefaz As Integer?
    Private m_Recibo_Lote As String
    ''' <summary>
    ''' Like m_Retirar, its default is whatever default the XML type defines. The class sets no
    ''' initial value of its own.
    ''' </summary>
    Private m_TipoEmissao As XML.TCTeInfCteIdeTpEmis
    Private m_Chave_Acesso_Contingencia As String
    ''' <summary>
    ''' The same nullable comparison rule applies as for m_Cod_Retorno_Sefaz: tests against Nothing
    ''' take the False branch.
    ''' </summary>
    Private m_Cod_Retorno_Sefaz_Contingencia As Integer?
    Private m_Situacao_Tributaria As String
    Private m_NumeroDaApolice As String
    Private m_NumeroDaAverbacao As String

#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Independent of UFEmitente, UFInicio, UFFim and every other state field. Assigning one copies
    ''' nothing into the others, and the letter case is kept as typed.
    ''' </summary>
    Public Property UF() As String
      Get
        Return Me.m_UF
      End Get
      Set(ByVal value As String)
        Me.m_UF = value
      End Set
    End Property

    ''' <summary>
    ''' As an Integer it drops leading zeros, so a value read back has no fixed width.
    ''' </summary>
    Public Property CFOP() As Integer
      Get
        Return Me.m_CFOP
      End Get
      Set(ByVal value As Integer)
        Me.m_CFOP = value
      End Set
    End Property

    Public Property NaturezaOperacao() As String
      Get
        Return Me.m_NaturezaOperacao
      End Get
      Set(ByVal value As String)
        Me.m_NaturezaOperacao = value
      End Set
    End Property

    ''' <summary>
    ''' Free text with no fixed set of values. Any string, including an empty one, is stored.
    ''' </summary>
    Public Property Pagamento() As String
      Get
        Return Me.m_Pagamento
      End Get
      Set(ByVal value As String)
        Me.m_Pagamento = value
      End Set
    End Property

    ''' <summary>
    ''' Kept as text, so "1" and "001" are different values here, and a string comparison between
    ''' them is False.
    ''' </summary>
    Public Property Serie() As String
      Get
        Return Me.m_Serie
      End Get
      Set(ByVal value As String)
        Me.m_Serie = value
      End Set
    End Property

    ''' <summary>
    ''' Held as a Double, which is exact for whole numbers only up to 2^53 (9,007,199,254,740,992).
    ''' A larger number may read back with different last digits. It starts at 0.
    ''' </summary>
    Public Property NumeroCTe() As Double
      Get
        Return Me.m_NumeroCTe
      End Get
      Set(ByVal value As Double)
        Me.m_NumeroCTe = value
      End Set
    End Property

    ''' <summary>
    ''' Defaults to Date.MinValue when never set. The Kind is whatever the assigned Date carries,
    ''' since no conversion happens here.
    ''' </summary>
    Public Property DataHoraEmissao() As Date
      Get
        Return Me.m_DataHoraEmissao
      End Get
      Set(ByVal value As Date)
        Me.m_DataHoraEmissao = value
      End Set
    End Property

    ''' <summary>
    ''' Free text. Nothing here restricts it to a list of print types.
    ''' </summary>
    Public Property TipoImpressao() As String
      Get
        Return Me.m_TipoImpressao
      End Get
      Set(ByVal value As String)
        Me.m_TipoImpressao = value
      End Set
    End Property

    Public Property TAmb() As Integer
      Get
        Return Me.m_TAmb
      End Get
      Set(ByVal value As Integer)
        Me.m_TAmb = value
      End Set
    End Property

    ''' <summary>
    ''' A String with no check against any set of allowed values.
    ''' </summary>
    Public Property TFinCTe() As String
      Get
        Return Me.m_TFinCTe
      End Get
      Set(ByVal value As String)
        Me.m_TFinCTe = value
      End Set
    End Property

    ''' <summary>
    ''' The code is text while cCT is an Integer, so a leading zero survives here but would not
    ''' survive there.
    ''' </summary>
    Public Property CodigoMunicipioEmissao() As String
      Get
        Return Me.m_CodigoMunicipioEmissao
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioEmissao = value
      End Set
    End Property

    Public Property DescricaoMunicipioEmissao() As String
      Get
        Return Me.m_DescricaoMunicipioEmissao
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicipioEmissao = value
      End Set
    End Property

    ''' <summary>
    ''' A String rather than a typed XML value, so the compiler does not limit what can be assigned.
    ''' </summary>
    Public Property TModTransp() As String
      Get
        Return Me.m_TModTransp
      End Get
      Set(ByVal value As String)
        Me.m_TModTransp = value
      End Set
    End Property

    ''' <summary>
    ''' Named like a type from the XML namespace but declared as String. The compiler therefore does
    ''' not restrict it to that type's values.
    ''' </summary>
    Public Property TCTeInfCteIdeTpServ() As String
      Get
        Return Me.m_TCTeInfCteIdeTpServ
      End Get
      Set(ByVal value As String)
        Me.m_TCTeInfCteIdeTpServ = value
      End Set
    End Property

    ''' <summary>
    ''' Each route end has a code, a description and a state held in three unrelated fields. Nothing
    ''' here checks that the description matches the code, or that the state matches either one.
    ''' </summary>
    Public Property CodigoMunicipioInicio() As String
      Get
        Return Me.m_CodigoMunicipioInicio
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioInicio = value
      End Set
    End Property

    ''' <summary>
    ''' The member name is spelled as declared, and callers must use that exact spelling.
    ''' </summary>
    Public Property DescricaoMunicioInicio() As String
      Get
        Return Me.m_DescricaoMunicioInicio
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicioInicio = value
      End Set
    End Property

    Public Property UFInicio() As String
      Get
        Return Me.m_UFInicio
      End Get
      Set(ByVal value As String)
        Me.m_UFInicio = value
      End Set
    End Property

    ''' <summary>
    ''' The destination end mirrors the start fields. Setting the start never fills the end, even
    ''' when both points are the same place.
    ''' </summary>
    Public Property CodigoMunicipioFim() As String
      Get
        Return Me.m_CodigoMunicipioFim
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioFim = value
      End Set
    End Property

    Public Property DescricaoMunicioFim() As String
      Get
        Return Me.m_DescricaoMunicioFim
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicioFim = value
      End Set
    End Property

    ''' <summary>
    ''' Backed by no_cCT rather than an m_ field, so a search or rename by the m_ prefix misses it.
    ''' As an Integer it keeps no leading zeros and no fixed width.
    ''' </summary>
    Public Property cCT() As Integer
      Get
        Return Me.no_cCT
      End Get
      Set(ByVal value As Integer)
        Me.no_cCT = value
      End Set
    End Property

    Public Property UFFim() As String
      Get
        Return Me.m_UFFim
      End Get
      Set(ByVal value As String)
        Me.m_UFFim = value
      End Set
    End Property

    ''' <summary>
    ''' Independent of DetalhesRetirada; setting one does not fill or clear the other.
    ''' </summary>
    Public Property Retirar() As XML.TCTeInfCteIdeRetira
      Get
        Return Me.m_Retirar
      End Get
      Set(ByVal value As XML.TCTeInfCteIdeRetira)
        Me.m_Retirar = value
      End Set
    End Property

    ''' <summary>
    ''' Free text with no length limit and no link to the typed Retirar value.
    ''' </summary>
    Public Property DetalhesRetirada() As String
      Get
        Return Me.m_DetalhesRetirada
      End Get
      Set(ByVal value As String)
        Me.m_DetalhesRetirada = value
      End Set
    End Property

    ''' <summary>
    ''' Tomador and TCTeInfCteIdeToma3Toma have separate backing fields. Assigning one leaves the
    ''' other unchanged, so both must be set when both are read.
    ''' </summary>
    Public Property Tomador() As XML.TCTeInfCteIdeToma3Toma
      Get
        Return Me.m_Tomador
      End Get
      Set(ByVal value As XML.TCTeInfCteIdeToma3Toma)
        Me.m_Tomador = value
      End Set
    End Property

    ''' <summary>
    ''' Read separately from Tomador. A caller reading only this text never sees a value that was
    ''' assigned through Tomador.
    ''' </summary>
    Public Property TCTeInfCteIdeToma3Toma() As String
      Get
        Return Me.m_TCTeInfCteIdeToma3Toma
      End Get
      Set(ByVal value As String)
        Me.m_TCTeInfCteIdeToma3Toma = value
      End Set
    End Property

    ''' <summary>
    ''' Identifiers, phone numbers and postal codes for every party are kept as String, so leading
    ''' zeros survive. This differs from the Integer CFOP and cCT.
    ''' </summary>
    Public Property CNPJEmitente() As String
      Get
        Return Me.m_CNPJEmitente
      End Get
      Set(ByVal value As String)
        Me.m_CNPJEmitente = value
      End Set
    End Property

    ''' <summary>
    ''' Text, so separators such as dots or slashes are stored exactly as supplied.
    ''' </summary>
    Public Property IEEmitente() As String
      Get
        Return Me.m_IEEmitente
      End Get
      Set(ByVal value As String)
        Me.m_IEEmitente = value
      End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given, with no change of case.
    ''' </summary>
    Public Property RazaoSocialEmitente() As String
      Get
        Return Me.m_RazaoSocialEmitente
      End Get
      Set(ByVal value As String)
        Me.m_RazaoSocialEmitente = value
      End Set
    End Property

    ''' <summary>
    ''' The street, number and complement sit in three fields, and no member joins them into one
    ''' address line.
    ''' </summary>
    Public Property LogradouroEmitente() As String
      Get
        Return Me.m_LogradouroEmitente
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroEmitente = value
      End Set
    End Property

    Public Property LogradouroNumeroEmitente() As String
      Get
        Return Me.m_LogradouroNumeroEmitente
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroNumeroEmitente = value
      End Set
    End Property

    Public Property LogradouroComplementoEmitente() As String
      Get
        Return Me.m_LogradouroComplementoEmitente
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroComplementoEmitente = value
      End Set
    End Property

    Public Property BairroEmitente() As String
      Get
        Return Me.m_BairroEmitente
      End Get
      Set(ByVal value As String)
        Me.m_BairroEmitente = value
      End Set
    End Property

    Public Property CodigoMunicipioEmitente() As String
      Get
        Return Me.m_CodigoMunicipioEmitente
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioEmitente = value
      End Set
    End Property

    Public Property DescricaoMunicioEmitente() As String
      Get
        Return Me.m_DescricaoMunicioEmitente
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicioEmitente = value
      End Set
    End Property

    ''' <summary>
    ''' Text, so both "01310-100" and "01310100" are accepted and are treated as different values.
    ''' </summary>
    Public Property CEPEmitente() As String
      Get
        Return Me.m_CEPEmitente
      End Get
      Set(ByVal value As String)
        Me.m_CEPEmitente = value
      End Set
    End Property

    Public Property UFEmitente() As String
      Get
        Return Me.m_UFEmitente
      End Get
      Set(ByVal value As String)
        Me.m_UFEmitente = value
      End Set
    End Property

    ''' <summary>
    ''' No format is checked, so any text fits, including text with parentheses, spaces or no digits
    ''' at all.
    ''' </summary>
    Public Property FoneEmitente() As String
      Get
        Return Me.m_FoneEmitente
      End Get
      Set(ByVal value As String)
        Me.m_FoneEmitente = value
      End Set
    End Property

    ''' <summary>
    ''' Starts a 13-field party block: identifier, IsCPF text, IE, name, street, number, complement,
    ''' district, municipality code, municipality description, postal code, state and phone. The
    ''' Emitente block has 12 fields, with CNPJEmitente in place of the identifier and no IsCPF
    ''' field.
    ''' </summary>
    Public Property CNPJCPFRemetente() As String
      Get
        Return Me.m_CNPJCPFRemetente
      End Get
      Set(ByVal value As String)
        Me.m_CNPJCPFRemetente = value
      End Set
    End Property

    ''' <summary>
    ''' Stored as text, not Boolean, and the setter accepts any string, including Nothing.
    ''' IsCPFDestinatario, IsCPFExpedidor and IsCPFRecebedor follow the same rule. None of them is
    ''' checked against its CNPJCPF field.
    ''' </summary>
    Public Property IsCPFRemetente() As String
      Get
        Return Me.m_IsCPFRemetente
      End Get
      Set(ByVal value As String)
        Me.m_IsCPFRemetente = value
      End Set
    End Property

    ''' <summary>
    ''' Stored independently of CNPJCPFRemetente and IsCPFRemetente, so any combination of the three
    ''' can be assigned.
    ''' </summary>
    Public Property IERemetente() As String
      Get
        Return Me.m_IERemetente
      End Get
      Set(ByVal value As String)
        Me.m_IERemetente = value
      End Set
    End Property

    Public Property RazaoSocialRemetente() As String
      Get
        Return Me.m_RazaoSocialRemetente
      End Get
      Set(ByVal value As String)
        Me.m_RazaoSocialRemetente = value
      End Set
    End Property

    Public Property LogradouroRemetente() As String
      Get
        Return Me.m_LogradouroRemetente
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroRemetente = value
      End Set
    End Property

    Public Property LogradouroNumeroRemetente() As String
      Get
        Return Me.m_LogradouroNumeroRemetente
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroNumeroRemetente = value
      End Set
    End Property

    Public Property LogradouroComplementoRemetente() As String
      Get
        Return Me.m_LogradouroComplementoRemetente
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroComplementoRemetente = value
      End Set
    End Property

    Public Property BairroRemetente() As String
      Get
        Return Me.m_BairroRemetente
      End Get
      Set(ByVal value As String)
        Me.m_BairroRemetente = value
      End Set
    End Property

    Public Property CodigoMunicipioRemetente() As String
      Get
        Return Me.m_CodigoMunicipioRemetente
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioRemetente = value
      End Set
    End Property

    Public Property DescricaoMunicioRemetente() As String
      Get
        Return Me.m_DescricaoMunicioRemetente
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicioRemetente = value
      End Set
    End Property

    Public Property CEPRemetente() As String
      Get
        Return Me.m_CEPRemetente
      End Get
      Set(ByVal value As String)
        Me.m_CEPRemetente = value
      End Set
    End Property

    Public Property UFRemetente() As String
      Get
        Return Me.m_UFRemetente
      End Get
      Set(ByVal value As String)
        Me.m_UFRemetente = value
      End Set
    End Property

    Public Property FoneRemetente() As String
      Get
        Return Me.m_FoneRemetente
      End Get
      Set(ByVal value As String)
        Me.m_FoneRemetente = value
      End Set
    End Property

    ''' <summary>
    ''' Same 13-field shape as the Remetente block, with its own backing fields. Copying one party
    ''' into another has to be done property by property.
    ''' </summary>
    Public Property CNPJCPFDestinatario() As String
      Get
        Return Me.m_CNPJCPFDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_CNPJCPFDestinatario = value
      End Set
    End Property

    Public Property IsCPFDestinatario() As String
      Get
        Return Me.m_IsCPFDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_IsCPFDestinatario = value
      End Set
    End Property

    Public Property IEDestinatario() As String
      Get
        Return Me.m_IEDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_IEDestinatario = value
      End Set
    End Property

    Public Property RazaoSocialDestinatario() As String
      Get
        Return Me.m_RazaoSocialDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_RazaoSocialDestinatario = value
      End Set
    End Property

    Public Property LogradouroDestinatario() As String
      Get
        Return Me.m_LogradouroDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroDestinatario = value
      End Set
    End Property

    Public Property LogradouroNumeroDestinatario() As String
      Get
        Return Me.m_LogradouroNumeroDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroNumeroDestinatario = value
      End Set
    End Property

    Public Property LogradouroComplementoDestinatario() As String
      Get
        Return Me.m_LogradouroComplementoDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroComplementoDestinatario = value
      End Set
    End Property

    Public Property BairroDestinatario() As String
      Get
        Return Me.m_BairroDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_BairroDestinatario = value
      End Set
    End Property

    Public Property CodigoMunicipioDestinatario() As String
      Get
        Return Me.m_CodigoMunicipioDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioDestinatario = value
      End Set
    End Property

    Public Property DescricaoMunicioDestinatario() As String
      Get
        Return Me.m_DescricaoMunicioDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicioDestinatario = value
      End Set
    End Property

    Public Property CEPDestinatario() As String
      Get
        Return Me.m_CEPDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_CEPDestinatario = value
      End Set
    End Property

    Public Property UFDestinatario() As String
      Get
        Return Me.m_UFDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_UFDestinatario = value
      End Set
    End Property

    Public Property FoneDestinatario() As String
      Get
        Return Me.m_FoneDestinatario
      End Get
      Set(ByVal value As String)
        Me.m_FoneDestinatario = value
      End Set
    End Property

    ''' <summary>
    ''' Third block with the same shape. Its fields start as Nothing, just like the others, and are
    ''' never filled from Remetente or Destinatario.
    ''' </summary>
    Public Property CNPJCPFExpedidor() As String
      Get
        Return Me.m_CNPJCPFExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_CNPJCPFExpedidor = value
      End Set
    End Property

    Public Property IsCPFExpedidor() As String
      Get
        Return Me.m_IsCPFExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_IsCPFExpedidor = value
      End Set
    End Property

    Public Property IEExpedidor() As String
      Get
        Return Me.m_IEExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_IEExpedidor = value
      End Set
    End Property

    Public Property RazaoSocialExpedidor() As String
      Get
        Return Me.m_RazaoSocialExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_RazaoSocialExpedidor = value
      End Set
    End Property

    Public Property LogradouroExpedidor() As String
      Get
        Return Me.m_LogradouroExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroExpedidor = value
      End Set
    End Property

    Public Property LogradouroNumeroExpedidor() As String
      Get
        Return Me.m_LogradouroNumeroExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroNumeroExpedidor = value
      End Set
    End Property

    Public Property LogradouroComplementoExpedidor() As String
      Get
        Return Me.m_LogradouroComplementoExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroComplementoExpedidor = value
      End Set
    End Property

    Public Property BairroExpedidor() As String
      Get
        Return Me.m_BairroExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_BairroExpedidor = value
      End Set
    End Property

    Public Property CodigoMunicipioExpedidor() As String
      Get
        Return Me.m_CodigoMunicipioExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioExpedidor = value
      End Set
    End Property

    Public Property DescricaoMunicioExpedidor() As String
      Get
        Return Me.m_DescricaoMunicioExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicioExpedidor = value
      End Set
    End Property

    Public Property CEPExpedidor() As String
      Get
        Return Me.m_CEPExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_CEPExpedidor = value
      End Set
    End Property

    Public Property UFExpedidor() As String
      Get
        Return Me.m_UFExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_UFExpedidor = value
      End Set
    End Property

    Public Property FoneExpedidor() As String
      Get
        Return Me.m_FoneExpedidor
      End Get
      Set(ByVal value As String)
        Me.m_FoneExpedidor = value
      End Set
    End Property

    ''' <summary>
    ''' Last of the identical party blocks. Every field is independent of the matching field in the
    ''' other four blocks.
    ''' </summary>
    Public Property CNPJCPFRecebedor() As String
      Get
        Return Me.m_CNPJCPFRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_CNPJCPFRecebedor = value
      End Set
    End Property

    Public Property IsCPFRecebedor() As String
      Get
        Return Me.m_IsCPFRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_IsCPFRecebedor = value
      End Set
    End Property

    Public Property IERecebedor() As String
      Get
        Return Me.m_IERecebedor
      End Get
      Set(ByVal value As String)
        Me.m_IERecebedor = value
      End Set
    End Property

    Public Property RazaoSocialRecebedor() As String
      Get
        Return Me.m_RazaoSocialRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_RazaoSocialRecebedor = value
      End Set
    End Property

    Public Property LogradouroRecebedor() As String
      Get
        Return Me.m_LogradouroRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroRecebedor = value
      End Set
    End Property

    Public Property LogradouroNumeroRecebedor() As String
      Get
        Return Me.m_LogradouroNumeroRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroNumeroRecebedor = value
      End Set
    End Property

    Public Property LogradouroComplementoRecebedor() As String
      Get
        Return Me.m_LogradouroComplementoRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_LogradouroComplementoRecebedor = value
      End Set
    End Property

    Public Property BairroRecebedor() As String
      Get
        Return Me.m_BairroRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_BairroRecebedor = value
      End Set
    End Property

    Public Property CodigoMunicipioRecebedor() As String
      Get
        Return Me.m_CodigoMunicipioRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_CodigoMunicipioRecebedor = value
      End Set
    End Property

    Public Property DescricaoMunicioRecebedor() As String
      Get
        Return Me.m_DescricaoMunicioRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoMunicioRecebedor = value
      End Set
    End Property

    Public Property CEPRecebedor() As String
      Get
        Return Me.m_CEPRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_CEPRecebedor = value
      End Set
    End Property

    Public Property UFRecebedor() As String
      Get
        Return Me.m_UFRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_UFRecebedor = value
      End Set
    End Property

    Public Property FoneRecebedor() As String
      Get
        Return Me.m_FoneRecebedor
      End Get
      Set(ByVal value As String)
        Me.m_FoneRecebedor = value
      End Set
    End Property

    ''' <summary>
    ''' Stored as given and never summed from ValorServico through ValorServico6 or from the freight
    ''' components. For example, setting ValorServico to 100 and ValorServico2 to 50 leaves
    ''' ValorTotal at 0 until it is assigned. Any total that must match those parts has to be
    ''' computed before assignment.
    ''' </summary>
    Public Property ValorTotal() As Decimal
      Get
        Return Me.m_ValorTotal
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorTotal = value
      End Set
    End Property

    ''' <summary>
    ''' Independent of ValorTotal, so a received amount of 150 against a total of 100 is stored as
    ''' is, and no difference is computed.
    ''' </summary>
    Public Property ValorRecebido() As Decimal
      Get
        Return Me.m_ValorRecebido
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorRecebido = value
      End Set
    End Property

    ''' <summary>
    ''' First of six fixed description slots, DescricaoServicos through DescricaoServicos6. The
    ''' matching ValorServico slots are separate fields, and nothing here keeps a description paired
    ''' with its value. There is no room for a seventh entry.
    ''' </summary>
    Public Property DescricaoServicos() As String
      Get
        Return Me.m_DescricaoServicos
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoServicos = value
      End Set
    End Property

    Public Property DescricaoServicos2() As String
      Get
        Return Me.m_DescricaoServicos2
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoServicos2 = value
      End Set
    End Property

    Public Property DescricaoServicos3() As String
      Get
        Return Me.m_DescricaoServicos3
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoServicos3 = value
      End Set
    End Property

    Public Property DescricaoServicos4() As String
      Get
        Return Me.m_DescricaoServicos4
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoServicos4 = value
      End Set
    End Property

    Public Property DescricaoServicos5() As String
      Get
        Return Me.m_DescricaoServicos5
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoServicos5 = value
      End Set
    End Property

    Public Property DescricaoServicos6() As String
      Get
        Return Me.m_DescricaoServicos6
      End Get
      Set(ByVal value As String)
        Me.m_DescricaoServicos6 = value
      End Set
    End Property

    ''' <summary>
    ''' Its position matches DescricaoServicos only by number. Clearing the description leaves this
    ''' amount in place.
    ''' </summary>
    Public Property ValorServico() As Decimal
      Get
        Return Me.m_ValorServico
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorServico = value
      End Set
    End Property

    Public Property ValorServico2() As Decimal
      Get
        Return Me.m_ValorServico2
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorServico2 = value
      End Set
    End Property

    Public Property ValorServico3() As Decimal
      Get
        Return Me.m_ValorServico3
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorServico3 = value
      End Set
    End Property

    Public Property ValorServico4() As Decimal
      Get
        Return Me.m_ValorServico4
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorServico4 = value
      End Set
    End Property

    Public Property ValorServico5() As Decimal
      Get
        Return Me.m_ValorServico5
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorServico5 = value
      End Set
    End Property

    Public Property ValorServico6() As Decimal
      Get
        Return Me.m_ValorServico6
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorServico6 = value
      End Set
    End Property

    ''' <summary>
    ''' ValorICMS, BaseCalcIcms and PercentualDaAliquota are three independent fields, and nothing
    ''' here computes the tax from base and rate. A base of 1000 with a rate of 12 leaves ValorICMS
    ''' at 0 unless the caller sets it.
    ''' </summary>
    Public Property ValorICMS() As Decimal
      Get
        Return Me.m_ValorICMS
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorICMS = value
      End Set
    End Property

    ''' <summary>
    ''' Separate from ValorMercadoria and ValorTotal. Setting one of them never fills the others.
    ''' </summary>
    Public Property ValorCarga() As Decimal
      Get
        Return Me.m_ValorCarga
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorCarga = value
      End Set
    End Property

    ''' <summary>
    ''' Free text with no length limit.
    ''' </summary>
    Public Property ProdutoPredominante() As String
      Get
        Return Me.m_ProdutoPredominante
      End Get
      Set(ByVal value As String)
        Me.m_ProdutoPredominante = value
      End Set
    End Property

    ''' <summary>
    ''' Typed separately from the free-text TipoMedida and TipoMedida2, and setting one does not
    ''' update the others.
    ''' </summary>
    Public Property UnidadeMedida() As XML.TCTeInfCteInfCTeNormInfCargaInfQCUnid
      Get
        Return Me.m_UnidadeMedida
      End Get
      Set(ByVal value As XML.TCTeInfCteInfCTeNormInfCargaInfQCUnid)
        Me.m_UnidadeMedida = value
      End Set
    End Property

    Public Property TipoMedida() As String
      Get
        Return Me.m_TipoMedida
      End Get
      Set(ByVal value As String)
        Me.m_TipoMedida = value
      End Set
    End Property

    Public Property TipoMedida2() As String
      Get
        Return Me.m_TipoMedida2
      End Get
      Set(ByVal value As String)
        Me.m_TipoMedida2 = value
      End Set
    End Property

    ''' <summary>
    ''' Integer and separate from the Decimal Quantidade, so a fractional amount cannot be held
    ''' here.
    ''' </summary>
    Public Property QuantidadeCarga() As Integer
      Get
        Return Me.m_QuantidadeCarga
      End Get
      Set(ByVal value As Integer)
        Me.m_QuantidadeCarga = value
      End Set
    End Property

    ''' <summary>
    ''' The getter hands out the stored list itself, and the setter keeps the caller's reference
    ''' rather than a copy. Adding or removing keys through either side changes what every holder of
    ''' that list sees. The field starts as Nothing, so code that enumerates it before a list is
    ''' assigned must check for Nothing first.
    ''' </summary>
    Public Property ChavesAcessoNFe() As List(Of String)
      Get
        Return Me.m_ChavesAcessoNFe
      End Get
      Set(ByVal value As List(Of String))
        ' Assigning Nothing only drops this object's reference. The old list is untouched and
        ' stays usable by any other code that still holds it.
        Me.m_ChavesAcessoNFe = value
      End Set
    End Property

    ''' <summary>
    ''' Text, so leading zeros and any separators are kept as given.
    ''' </summary>
    Public Property RNTC() As String
      Get
        Return Me.m_RNTC
      End Get
      Set(ByVal value As String)
        Me.m_RNTC = value
      End Set
    End Property

    ''' <summary>
    ''' A plain string, unlike the Date DataHoraEmissao. Nothing here parses it or checks its
    ''' format.
    ''' </summary>
    Public Property DataPrevisaoEntrega() As String
      Get
        Return Me.m_DataPrevisaoEntrega
      End Get
      Set(ByVal value As String)
        Me.m_DataPrevisaoEntrega = value
      End Set
    End Property

    ''' <summary>
    ''' Free text, unrelated to ProdutoPredominante or Especie.
    ''' </summary>
    Public Property NaturezaDaCarga() As String
      Get
        Return Me.m_NaturezaDaCarga
      End Get
      Set(ByVal value As String)
        Me.m_NaturezaDaCarga = value
      End Set
    End Property

    ''' <summary>
    ''' Decimal with no range check, so 0, negatives and fractions such as 0.5 are all stored.
    ''' </summary>
    Public Property Quantidade() As Decimal
      Get
        Return Me.m_Quantidade
      End Get
      Set(ByVal value As Decimal)
        Me.m_Quantidade = value
      End Set
    End Property

    ''' <summary>
    ''' Free text. Nothing here ties it to Quantidade or to UnidadeMedida.
    ''' </summary>
    Public Property Especie() As String
      Get
        Return Me.m_Especie
      End Get
      Set(ByVal value As String)
        Me.m_Especie = value
      End Set
    End Property

    ''' <summary>
    ''' Stored with the scale given, so 1.250 prints as "1.250" while comparing equal to 1.25.
    ''' </summary>
    Public Property PesoCarga() As Decimal
      Get
        Return Me.m_PesoCarga
      End Get
      Set(ByVal value As Decimal)
        Me.m_PesoCarga = value
      End Set
    End Property

    ''' <summary>
    ''' Text, unlike the Decimal PesoCarga, and no unit or numeric check is applied on assignment.
    ''' </summary>
    Public Property VolumeCarga() As String
      Get
        Return Me.m_VolumeCarga
      End Get
      Set(ByVal value As String)
        Me.m_VolumeCarga = value
      End Set
    End Property

    ''' <summary>
    ''' Text rather than Boolean, so any check against it is a string comparison made by the caller.
    ''' </summary>
    Public Property VerObs() As String
      Get
        Return Me.m_VerObs
      End Get
      Set(ByVal value As String)
        Me.m_VerObs = value
      End Set
    End Property

    Public Property ValorMercadoria() As Decimal
      Get
        Return Me.m_ValorMercadoria
      End Get
      Set(ByVal value As Decimal)
        Me.m_ValorMercadoria = value
      End Set
    End Property

    ''' <summary>
    ''' Two fixed text slots, NotasDaCarga1 and NotasDaCarga2, kept apart from the ChavesAcessoNFe
    ''' list. Adding a key to the list does not change either slot.
    ''' </summary>
    Public Property NotasDaCarga1() As String
      Get
        Return Me.m_NotasDaCarga1
      End Get
      Set(ByVal value As String)
        Me.m_NotasDaCarga1 = value
      End Set
    End Property

    Public Property NotasDaCarga2() As String
      Get
        Return Me.m_NotasDaCarga2
      End Get
      Set(ByVal value As String)
        Me.m_NotasDaCarga2 = value
      End Set
    End Property

    ''' <summary>
    ''' Separate from OBSCONHECIMENTO. Setting one leaves the other as it was.
    ''' </summary>
    Public Property OBSCONSIGNATARIO() As String
      Get
        Return Me.m_OBSCONSIGNATARIO
      End Get
      Set(ByVal value As String)
        Me.m_OBSCONSIGNATARIO = value
      End Set
    End Property

    ''' <summary>
    ''' FretePeso, SecCat, Despacho, Pedagio and Outros are stored independently. None of them feeds
    ''' ValorTotal or BaseCalcIcms in this class.
    ''' </summary>
    Public Property FretePeso() As Decimal
      Get
        Return Me.m_FretePeso
      End Get
      Set(ByVal value As Decimal)
        Me.m_FretePeso = value
      End Set
    End Property

    Public Property SecCat() As Decimal
      Get
        Return Me.m_SecCat
      End Get
      Set(ByVal value As Decimal)
        Me.m_SecCat = value
      End Set
    End Property

    Public Property Despacho() As Decimal
      Get
        Return Me.m_Despacho
      End Get
      Set(ByVal value As Decimal)
        Me.m_Despacho = value
      End Set
    End Property

    Public Property Pedagio() As Decimal
      Get
        Return Me.m_Pedagio
      End Get
      Set(ByVal value As Decimal)
        Me.m_Pedagio = value
      End Set
    End Property

    Public Property Outros() As Decimal
      Get
        Return Me.m_Outros
      End Get
      Set(ByVal value As Decimal)
        Me.m_Outros = value
      End Set
    End Property

    ''' <summary>
    ''' Never derived from the freight components or from ValorTotal. A base of 0 stays 0 until the
    ''' caller assigns one.
    ''' </summary>
    Public Property BaseCalcIcms() As Decimal
      Get
        Return Me.m_BaseCalcIcms
      End Get
      Set(ByVal value As Decimal)
        Me.m_BaseCalcIcms = value
      End Set
    End Property

    ''' <summary>
    ''' The setter takes any Decimal without scaling, so whether a rate is held as 12 or as 0.12 is
    ''' not fixed by this class.
    ''' </summary>
    Public Property PercentualDaAliquota() As Decimal
      Get
        Return Me.m_PercentualDaAliquota
      End Get
      Set(ByVal value As Decimal)
        Me.m_PercentualDaAliquota = value
      End Set
    End Property

    ''' <summary>
    ''' The vehicle text fields are all independent strings, with no format check on the plate or
    ''' the state.
    ''' </summary>
    Public Property Nom_Do_Veiculo() As String
      Get
        Return Me.m_Nom_Do_Veiculo
      End Get
      Set(ByVal value As String)
        Me.m_Nom_Do_Veiculo = value
      End Set
    End Property

    Public Property Nom_Da_Placa() As String
      Get
        Return Me.m_Nom_Da_Placa
      End Get
      Set(ByVal value As String)
        Me.m_Nom_Da_Placa = value
      End Set
    End Property

    Public Property CidadeDoVeiculo() As String
      Get
        Return Me.m_CidadeDoVeiculo
      End Get
      Set(ByVal value As String)
        Me.m_CidadeDoVeiculo = value
      End Set
    End Property

    Public Property EstadoDoVeiculo() As String
      Get
        Return Me.m_EstadoDoVeiculo
      End Get
      Set(ByVal value As String)
        Me.m_EstadoDoVeiculo = value
      End Set
    End Property

    ''' <summary>
    ''' The prefix and suffix are separate strings, and no member joins them. Any combining happens
    ''' in the reading code.
    ''' </summary>
    Public Property PrefixoMotorista() As String
      Get
        Return Me.m_PrefixoMotorista
      End Get
      Set(ByVal value As String)
        Me.m_PrefixoMotorista = value
      End Set
    End Property

    Public Property SufixoMotorista() As String
      Get
        Return Me.m_SufixoMotorista
      End Get
      Set(ByVal value As String)
        Me.m_SufixoMotorista = value
      End Set
    End Property

    ''' <summary>
    ''' Free text with no length limit. Line breaks inside the string are kept as given.
    ''' </summary>
    Public Property OBSCONHECIMENTO() As String
      Get
        Return Me.m_OBSCONHECIMENTO
      End Get
      Set(ByVal value As String)
        Me.m_OBSCONHECIMENTO = value
      End Set
    End Property

    ''' <summary>
    ''' The collection address uses four fields: street, city, postal code and state. Unlike the
    ''' party blocks, it has no number, complement or municipality code field.
    ''' </summary>
    Public Property RuaDaColeta() As String
      Get
        Return Me.m_RuaDaColeta
      End Get
      Set(ByVal value As String)
        Me.m_RuaDaColeta = value
      End Set
    End Property

    Public Property CidadeDaColeta() As String
      Get
        Return Me.m_CidadeDaColeta
      End Get
      Set(ByVal value As String)
        Me.m_CidadeDaColeta = value
      End Set
    End Property

    Public Property CepDaColeta() As String
      Get
        Return Me.m_CepDaColeta
      End Get
      Set(ByVal value As String)
        Me.m_CepDaColeta = value
      End Set
    End Property

    Public Property EstadoDaColeta() As String
      Get
        Return Me.m_EstadoDaColeta
      End Get
      Set(ByVal value As String)
        Me.m_EstadoDaColeta = value
      End Set
    End Property

    ''' <summary>
    ''' The delivery address has the same four-field shape as the collection address and is not
    ''' filled from Destinatario or Recebedor.
    ''' </summary>
    Public Property RuaDaEntrega() As String
      Get
        Return Me.m_RuaDaEntrega
      End Get
      Set(ByVal value As String)
        Me.m_RuaDaEntrega = value
      End Set
    End Property

    Public Property CidadeDaEntrega() As String
      Get
        Return Me.m_CidadeDaEntrega
      End Get
      Set(ByVal value As String)
        Me.m_CidadeDaEntrega = value
      End Set
    End Property

    Public Property CepDaEntrega() As String
      Get
        Return Me.m_CepDaEntrega
      End Get
      Set(ByVal value As String)
        Me.m_CepDaEntrega = value
      End Set
    End Property

    Public Property EstadoDaEntrega() As String
      Get
        Return Me.m_EstadoDaEntrega
      End Get
      Set(ByVal value As String)
        Me.m_EstadoDaEntrega = value
      End Set
    End Property

    ''' <summary>
    ''' The consignee block holds a name, an address, freight, a type and a local value, but no
    ''' identifier field. The redispatch block below adds CnpjRedespacho.
    ''' </summary>
    Public Property NomeConsignatario() As String
      Get
        Return Me.m_NomeConsignatario
      End Get
      Set(ByVal value As String)
        Me.m_NomeConsignatario = value
      End Set
    End Property

    Public Property RuaConsignatario() As String
      Get
        Return Me.m_RuaConsignatario
      End Get
      Set(ByVal value As String)
        Me.m_RuaConsignatario = value
      End Set
    End Property

    Public Property CidadeConsignatario() As String
      Get
        Return Me.m_CidadeConsignatario
      End Get
      Set(ByVal value As String)
        Me.m_CidadeConsignatario = value
      End Set
    End Property

    Public Property CepConsignatario() As String
      Get
        Return Me.m_CepConsignatario
      End Get
      Set(ByVal value As String)
        Me.m_CepConsignatario = value
      End Set
    End Property

    Public Property EstadoConsignatario() As String
      Get
        Return Me.m_EstadoConsignatario
      End Get
      Set(ByVal value As String)
        Me.m_EstadoConsignatario = value
      End Set
    End Property

    ''' <summary>
    ''' Stored separately and not added into ValorTotal here. FreteRedespacho follows the same rule.
    ''' </summary>
    Public Property FreteConsignatario() As Decimal
      Get
        Return Me.m_FreteConsignatario
      End Get
      Set(ByVal value As Decimal)
        Me.m_FreteConsignatario = value
      End Set
    End Property

    ''' <summary>
    ''' Declared Decimal like the freight amounts and stored without rounding or range checks. It
    ''' stays 0 until set, which is indistinguishable from an assigned 0. TipoRedespacho behaves the
    ''' same way.
    ''' </summary>
    Public Property TipoConsignatario() As Decimal
      Get
        Return Me.m_TipoConsignatario
      End Get
      Set(ByVal value As Decimal)
        Me.m_TipoConsignatario = value
      End Set
    End Property

    ''' <summary>
    ''' Free text, independent of the consignee's city and state fields.
    ''' </summary>
    Public Property LocalConsignatario() As String
      Get
        Return Me.m_LocalConsignatario
      End Get
      Set(ByVal value As String)
        Me.m_LocalConsignatario = value
      End Set
    End Property

    ''' <summary>
    ''' Starts the redispatch block, which mirrors the consignee fields and adds CnpjRedespacho and
    ''' Ctrc_Redespacho.
    ''' </summary>
    Public Property LocalRedespacho() As String
      Get
        Return Me.m_LocalRedespacho
      End Get
      Set(ByVal value As String)
        Me.m_LocalRedespacho = value
      End Set
    End Property

    Public Property FreteRedespacho() As Decimal
      Get
        Return Me.m_FreteRedespacho
      End Get
      Set(ByVal value As Decimal)
        Me.m_FreteRedespacho = value
      End Set
    End Property

    Public Property TipoRedespacho() As Decimal
      Get
        Return Me.m_TipoRedespacho
      End Get
      Set(ByVal value As Decimal)
        Me.m_TipoRedespacho = value
      End Set
    End Property

    Public Property NomeRedespacho() As String
      Get
        Return Me.m_NomeRedespacho
      End Get
      Set(ByVal value As String)
        Me.m_NomeRedespacho = value
      End Set
    End Property

    Public Property RuaRedespacho() As String
      Get
        Return Me.m_RuaRedespacho
      End Get
      Set(ByVal value As String)
        Me.m_RuaRedespacho = value
      End Set
    End Property

    Public Property CidadeRedespacho() As String
      Get
        Return Me.m_CidadeRedespacho
      End Get
      Set(ByVal value As String)
        Me.m_CidadeRedespacho = value
      End Set
    End Property

    Public Property CepRedespacho() As String
      Get
        Return Me.m_CepRedespacho
      End Get
      Set(ByVal value As String)
        Me.m_CepRedespacho = value
      End Set
    End Property

    Public Property EstadoRedespacho() As String
      Get
        Return Me.m_EstadoRedespacho
      End Get
      Set(ByVal value As String)
        Me.m_EstadoRedespacho = value
      End Set
    End Property

    ''' <summary>
    ''' Kept as text, so leading zeros survive, unlike Ctrc_Redespacho in the same block.
    ''' </summary>
    Public Property CnpjRedespacho() As String
      Get
        Return Me.m_CnpjRedespacho
      End Get
      Set(ByVal value As String)
        Me.m_CnpjRedespacho = value
      End Set
    End Property

    ''' <summary>
    ''' As an Integer it cannot hold values above 2,147,483,647. A 0 here may mean unset or a real
    ''' zero.
    ''' </summary>
    Public Property Ctrc_Redespacho() As Integer
      Get
        Return Me.m_Ctrc_Redespacho
      End Get
      Set(ByVal value As Integer)
        Me.m_Ctrc_Redespacho = value
      End Set
    End Property

    ''' <summary>
    ''' Text with no length or digit check. Spaces inside the key are stored as given.
    ''' </summary>
    Public Property Chave_Acesso() As String
      Get
        Return Me.m_Chave_Acesso
      End Get
      Set(ByVal value As String)
        Me.m_Chave_Acesso = value
      End Set
    End Property

    ''' <summary>
    ''' Nullable so that a value never set stays Nothing and can be told apart from a stored code of
    ''' 0. Test HasValue first, because reading Value while it is Nothing throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Property Cod_Retorno_Sefaz() As Integer?
      Get
        Return Me.m_Cod_Retorno_Sefaz
      End Get
      Set(ByVal value As Integer?)
        ' Assigning a plain Integer such as 100 widens implicitly to Integer? with HasValue True.
        ' Assigning Nothing returns the property to its empty state.
        Me.m_Cod_Retorno_Sefaz = value
      End Set
    End Property

    ''' <summary>
    ''' Free text, so leading zeros survive. It is stored apart from both return codes.
    ''' </summary>
    Public Property Recibo_Lote() As String
      Get
        Return Me.m_Recibo_Lote
      End Get
      Set(ByVal value As String)
        Me.m_Recibo_Lote = value
      End Set
    End Property

    ''' <summary>
    ''' Setting this does not choose which of the normal or contingency keys and return codes get
    ''' filled. Those are assigned separately.
    ''' </summary>
    Public Property TipoEmissao() As XML.TCTeInfCteIdeTpEmis
      Get
        Return Me.m_TipoEmissao
      End Get
      Set(ByVal value As XML.TCTeInfCteIdeTpEmis)
        Me.m_TipoEmissao = value
      End Set
    End Property

    ''' <summary>
    ''' Stored separately from Chave_Acesso and not derived from it or from TipoEmissao. Nothing
    ''' here keeps these values consistent with each other.
    ''' </summary>
    Public Property Chave_Acesso_Contingencia() As String
      Get
        Return Me.m_Chave_Acesso_Contingencia
      End Get
      Set(ByVal value As String)
        Me.m_Chave_Acesso_Contingencia = value
      End Set
    End Property

    ''' <summary>
    ''' Kept apart from Cod_Retorno_Sefaz, and setting one never touches the other, so each must be
    ''' written on its own. It also stays Nothing until assigned.
    ''' </summary>
    Public Property Cod_Retorno_Sefaz_Contingencia() As Integer?
      Get
        Return Me.m_Cod_Retorno_Sefaz_Contingencia
      End Get
      Set(ByVal value As Integer?)
        Me.m_Cod_Retorno_Sefaz_Contingencia = value
      End Set
    End Property

    ''' <summary>
    ''' A String, so a code with a leading zero keeps it.
    ''' </summary>
    Public Property Situacao_Tributaria() As String
      Get
        Return Me.m_Situacao_Tributaria
      End Get
      Set(ByVal value As String)
        Me.m_Situacao_Tributaria = value
      End Set
    End Property

    ''' <summary>
    ''' The policy and endorsement numbers are two independent strings. Setting one does not require
    ''' or fill the other.
    ''' </summary>
    Public Property NumeroDaApolice() As String
      Get
        Return Me.m_NumeroDaApolice
      End Get
      Set(ByVal value As String)
        Me.m_NumeroDaApolice = value
      End Set
    End Property

    Public Property NumeroDaAverbacao() As String
      Get
        Return Me.m_NumeroDaAverbacao
      End Get
      Set(ByVal value As String)
        Me.m_NumeroDaAverbacao = value
      End Set
    End Property
#End Region

  End Class

End Namespace
