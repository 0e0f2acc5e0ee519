' Holds one outgoing invoice as a mutable object: a large set of private fields, most of them
' exposed through public properties. Each setter except DsXML and NoCheckSum stores the new value
' only when it differs from the current one, and then raises the shared _icFoiAtualizado flag.
' After any series of assignments, that flag shows whether at least one tracked value really
' changed since the object was built; nothing here clears it. The constructor takes a
' BancoDeDados, keeps its reference in _BDados, and leaves every other field at its type default.
Imports System.Data.SqlClient
Imports Npgsql.NpgsqlCommand
Imports System.ServiceModel.Description

Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class NotaSaidaBO

#Region "atributos privados"

    ''' <summary>
    ''' Backing fields for the properties below. Until a setter runs they hold type defaults: 0 for
    ''' numbers, Nothing for strings and arrays, False for Booleans and DateTime.MinValue for dates.
    ''' None of the properties reads or writes the fields from _nmComputador onward, or
    ''' _qtItensNota, _icSincronizando, _noEdicaoObjeto and the justification and rejection fields.
    ''' </summary>
    Private _cdCaixa As Int32
    Private _cdCfop As String
    Private _cdContaAReceber As Int32
    ''' <summary>
    ''' Declared as Byte, so CdOperacao can only hold 0 through 255. A caller holding a wider
    ''' integer must narrow it before assigning, or the conversion fails at run time.
    ''' </summary>
    Private _cdOperacao As Byte
    Private _cdPessoa As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdSequencialNota As Int32
    Private _cdTipoNF As Int32
    Private _cdTransportador As Int32
    Private _cdCartaoFidelidade As Int32
    Private _cdTipoVenda As Int32
    Private _cdVendedor As Int32
    Private _idEmpenho As String
    Private _cdVeiculo As String
    Private _dsChaveNfe As String
    Private _dsImpostoIBPT As String
    Private _dsLoteSefaz As String
    Private _dsProtocoloCancelamento As String
    Private _dsProtocoloNfe As String
    ''' <summary>
    ''' Emission, exit and due dates are independent fields; nothing in this code checks that
    ''' _dtSaida is not before _dtEmissao.
    ''' </summary>
    Private _dtEmissao As DateTime
    Private _dtSaida As DateTime
    Private _dtVencimento As DateTime
    Private _flFatUnicoCupom As Boolean
    Private _flFatVariosCupons As Boolean
    Private _flNfServicosDeCupom As Boolean
    ''' <summary>
    ''' The emission time is kept as text, apart from the DateTime in _dtEmissao, so the two are not
    ''' kept consistent by this code.
    ''' </summary>
    Private _hrEmissao As String
    Private _icCancelada As Boolean
    Private _icConcluido As Boolean
    ''' <summary>
    ''' Despite the Boolean-style prefix this is an Int32, and _dsDestacadoIcmsST is a separate text
    ''' field; neither is derived from the other here.
    ''' </summary>
    Private _icDestacadoIcmsST As Int32
    Private _icSincronizado As Boolean
    Private _nmIdCliente As String
    Private _nmObservacao As String
    Private _noChecksumPAF As Int32
    Private _noCupomFinal As Int32
    Private _noKm As Int32
    Private _noNota As Int32
    Private _noStatusNFe As Int32
    Private _txIss As Decimal
    Private _vlAcrescimo As Decimal
    Private _vlBasCalIcms As Decimal
    Private _vlBasCalIcmsST As Decimal
    Private _vlBasCalIss As Decimal
    Private _vlBaseCalculoIcmsStAnterior As Decimal
    Private _vlDesconto As Decimal
    Private _vlFrete As Decimal
    Private _vlIcms As Decimal
    Private _vlIcmsST As Decimal
    Private _vlIcmsStAnterior As Decimal
    Private _vlIPI As Decimal
    Private _vlIsentas As Decimal
    Private _vlIss As Decimal
    Private _vlIssRetido As Decimal
    Private _vlOutrasDespesas As Decimal
    Private _vlSeguro As Decimal
    Private _vlSubTrib As Decimal
    Private _vlTotal As Decimal
    Private _vlTotalLiquido As Decimal
    Private _SomaVlRecebimento As Decimal
    Private _cdFuncionario As Int32
    Private _vlTotProd As Decimal
    Private _vlTotSer As Decimal
    Private _dsOperacao As String
    Private _dsDestacadoIcmsST As String
    Private _dsStatusNFe As String
    Private _dsAbertura As String
    Private _noSequencial As String
    Private _nmPessoa As String
    Private _cdCgcCpf As String
    Private _cdIEstRg As String
    Private _dtLimiteTransmissaoNf As DateTime
    Private _dtFaturamento As DateTime
    Private _dsSerieComputador As String
    Private _NoAndamentoVenda As Int32
    Private _cdCaixaOrigem As Int32
    ''' <summary>
    ''' Raw XML content kept as a byte array. Its property assigns the reference directly, so the
    ''' object shares the array the caller passes in.
    ''' </summary>
    Private _DsXML As Byte()
    Private _icFazerEntrega As Boolean
    Private _noAndamentoEntrega As Int32
    Private _nmTransportador As String
    Private _nmBairro As String
    Private _noSenhaChamadaCliente As Int32
    Private _vlEntrega As Decimal
    Private _txDesconto As Decimal
    Private _IcParaViagem As Boolean
    Private _noTipoPessoa As Int32
    ''' <summary>
    ''' Backs NoCheckSum, whose setter writes here unconditionally and never touches
    ''' _icFoiAtualizado.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _cdProduto As Int32
    Private _NmProduto As String
    Private _qtUnidade As Decimal
    Private _vlUnitVenda As Decimal
    Private _qtItens As Int32
    Private _cdHaver As Int32
    Private _vlHaver As Decimal
    Private _dtHaver As DateTime
    Private _noRecebimentoEmitido As Int32
    Private _icFaturado As Boolean
    Private _dsMesAnoReferencia As String
    Private _icImportacaoXML As Boolean
    Private _dtEfetuadoFaturamento As DateTime
    Private _noKmAnterior As Int32
    Private _qtMediaKmPorLitro As Decimal
    Private _qtKmRodado As Decimal
    Private _noRequisicao As Int32
    Private _nmMotorista As String
    Private _dsPedido As String
    Private _nmComputador As String
    Private _nmPessoaCaixa As String
    Private _nmClienteVeiculo As String
    Private _dsTipoNF As String
    Private _dtVencimentoContaAReceber As DateTime
    Private _nmPessoaVendedor As String
    Private _dtAbertura As DateTime
    Private _noModalidadeDoFrete As Int32
    Private _dsEspecieDoVolumeTransportado As String
    ''' <summary>
    ''' The only Int64 field; its capacity is wider than the Int32 counters around it.
    ''' </summary>
    Private _qtVolumeTransportado As Int64
    Private _qtPesoLiquido As Decimal
    Private _QtPesoBruto As Decimal
    Private _dsChaveDaNotaSubstituta As String
    Private _cdDestinatario As Int32
    Private _IcEstaSendoEditadoNoCaixa As Boolean
    Private _qtItensNota As Int32
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database handle received by the constructor; it is the only field the constructor sets.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean yields False, so every new object starts as unchanged.
    ''' Tracked setters turn it to True only on a real change, and nothing shown sets it back to
    ''' False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32
    ''' <summary>
    ''' Left as Nothing at construction; no property below exposes it.
    ''' </summary>
    Private _ArquivoBeBlue As ArquivoBeBlue

    ' Variáveis da classe NotaSaidaBO
    Friend _RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO
    ''' <summary>
    ''' Friend fields open to any code in the same assembly. They are not created here, so they stay
    ''' Nothing until assigned. Three of them share the PessoaBO type for different roles, so each
    ''' needs its own instance.
    ''' </summary>
    Friend _pessoaBO As PessoaBO
    Friend _pessoaFornecedorBO As PessoaBO
    Friend _pessoaTransportadorBO As PessoaBO
    Friend _tipoNFBO As TipoNFBO

    ''' <summary>
    ''' Text fields with no property below; they keep their default of Nothing unless other members
    ''' of the class assign them.
    ''' </summary>
    Private _dsJustificativa As String
    Private _dsChaveNfeOrigem As String
    Private _dsMotivoRejeicao As String

#End Region

    ''' <summary>
    ''' Friend, so only code in the same assembly can create the object. The argument is ByRef, but
    ''' only its reference is read and stored in _BDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        With Me
            ._BDados = BDados

        End With
    End Sub

#Region "propriedades públicas"

    ''' <summary>
    ''' Every tracked property follows this shape: read returns the field; write compares, assigns
    ''' only on difference, then raises _icFoiAtualizado. For example, with CdCaixa already 5,
    ''' assigning 5 again leaves the flag as it was, so reloading identical data does not mark the
    ''' object changed.
    ''' </summary>
    Public Property CdCaixa As Int32
        Get
            Return _cdCaixa
        End Get
        Set(value As Int32)
            ' The comparison runs before the assignment; assigning first would make the test
            ' always equal and the flag would never rise.
            If Not _cdCaixa = value Then
                _cdCaixa = value
                ' The flag only ever moves to True here, so after one real change later identical
                ' writes cannot undo it.
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' String comparison with the VB = operator treats Nothing and an empty string as equal. On a
    ''' new object, assigning "" to CdCfop skips the assignment: the field stays Nothing and the
    ''' flag stays False.
    ''' </summary>
    Public Property CdCfop As String
        Get
            Return _cdCfop
        End Get
        Set(value As String)
            If Not _cdCfop = value Then
                _cdCfop = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdContaAReceber As Int32
        Get
            Return _cdContaAReceber
        End Get
        Set(value As Int32)
            If Not _cdContaAReceber = value Then
                _cdContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The comparison and storage are done as Byte, matching the backing field's 0 to 255 range.
    ''' </summary>
    Public Property CdOperacao As Byte
        Get
            Return _cdOperacao
        End Get
        Set(value As Byte)
            If Not _cdOperacao = value Then
                _cdOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' On a fresh object CdPessoa is 0, so assigning 0 is a no-op for both field and flag; only a
    ''' nonzero code counts as a change.
    ''' </summary>
    Public Property CdPessoa As Int32
        Get
            Return _cdPessoa
        End Get
        Set(value As Int32)
            If Not _cdPessoa = value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like the other Int32 codes, any value including negatives is accepted; no range check is
    ''' made here.
    ''' </summary>
    Public Property CdSequencialNota As Int32
        Get
            Return _cdSequencialNota
        End Get
        Set(value As Int32)
            If Not _cdSequencialNota = value Then
                _cdSequencialNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoNF As Int32
        Get
            Return _cdTipoNF
        End Get
        Set(value As Int32)
            If Not _cdTipoNF = value Then
                _cdTipoNF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTransportador As Int32
        Get
            Return _cdTransportador
        End Get
        Set(value As Int32)
            If Not _cdTransportador = value Then
                _cdTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCartaoFidelidade As Int32
        Get
            Return _cdCartaoFidelidade
        End Get
        Set(value As Int32)
            If Not _cdCartaoFidelidade = value Then
                _cdCartaoFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoVenda As Int32
        Get
            Return _cdTipoVenda
        End Get
        Set(value As Int32)
            If Not _cdTipoVenda = value Then
                _cdTipoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdVendedor As Int32
        Get
            Return _cdVendedor
        End Get
        Set(value As Int32)
            If Not _cdVendedor = value Then
                _cdVendedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Held as a String, unlike the numeric codes, so the Nothing-equals-empty rule of the string
    ''' setters applies.
    ''' </summary>
    Public Property IdEmpenho As String
        Get
            Return _idEmpenho
        End Get
        Set(value As String)
            If Not _idEmpenho = value Then
                _idEmpenho = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdVeiculo As String
        Get
            Return _cdVeiculo
        End Get
        Set(value As String)
            If Not _cdVeiculo = value Then
                _cdVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The key text is stored as given, with no length or format check in this setter.
    ''' </summary>
    Public Property DsChaveNfe As String
        Get
            Return _dsChaveNfe
        End Get
        Set(value As String)
            If Not _dsChaveNfe = value Then
                _dsChaveNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsImpostoIBPT As String
        Get
            Return _dsImpostoIBPT
        End Get
        Set(value As String)
            If Not _dsImpostoIBPT = value Then
                _dsImpostoIBPT = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsLoteSefaz As String
        Get
            Return _dsLoteSefaz
        End Get
        Set(value As String)
            If Not _dsLoteSefaz = value Then
                _dsLoteSefaz = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsProtocoloCancelamento As String
        Get
            Return _dsProtocoloCancelamento
        End Get
        Set(value As String)
            If Not _dsProtocoloCancelamento = value Then
                _dsProtocoloCancelamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsProtocoloNfe As String
        Get
            Return _dsProtocoloNfe
        End Get
        Set(value As String)
            If Not _dsProtocoloNfe = value Then
                _dsProtocoloNfe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starts lowercase, unlike its neighbours. DateTime equality compares ticks only, so a value
    ''' differing just in Kind counts as equal: the old value and its Kind are kept and the flag
    ''' does not rise.
    ''' </summary>
    Public Property dtEmissao As Date
        Get
            Return _dtEmissao
        End Get
        Set(value As Date)
            If Not _dtEmissao = value Then
                _dtEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtSaida As Date
        Get
            Return _dtSaida
        End Get
        Set(value As Date)
            If Not _dtSaida = value Then
                _dtSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A fresh object has DateTime.MinValue here, so any real date assigned counts as a change.
    ''' </summary>
    Public Property DtVencimento As Date
        Get
            Return _dtVencimento
        End Get
        Set(value As Date)
            If Not _dtVencimento = value Then
                _dtVencimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The billing flags are independent Booleans; setting one to True does not clear the others,
    ''' so callers must keep them mutually consistent if needed.
    ''' </summary>
    Public Property FlFatUnicoCupom As Boolean
        Get
            Return _flFatUnicoCupom
        End Get
        Set(value As Boolean)
            If Not _flFatUnicoCupom = value Then
                _flFatUnicoCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlFatVariosCupons As Boolean
        Get
            Return _flFatVariosCupons
        End Get
        Set(value As Boolean)
            If Not _flFatVariosCupons = value Then
                _flFatVariosCupons = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property FlNfServicosDeCupom As Boolean
        Get
            Return _flNfServicosDeCupom
        End Get
        Set(value As Boolean)
            If Not _flNfServicosDeCupom = value Then
                _flNfServicosDeCupom = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property HrEmissao As String
        Get
            Return _hrEmissao
        End Get
        Set(value As String)
            If Not _hrEmissao = value Then
                _hrEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Cancellation state is independent of DsProtocoloCancelamento; setting one does not fill or
    ''' clear the other.
    ''' </summary>
    Public Property IcCancelada As Boolean
        Get
            Return _icCancelada
        End Get
        Set(value As Boolean)
            If Not _icCancelada = value Then
                _icCancelada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcConcluido As Boolean
        Get
            Return _icConcluido
        End Get
        Set(value As Boolean)
            If Not _icConcluido = value Then
                _icConcluido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as Int32 even though the name suggests a flag, so values beyond 0 and 1 are accepted.
    ''' </summary>
    Public Property IcDestacadoIcmsST As Int32
        Get
            Return _icDestacadoIcmsST
        End Get
        Set(value As Int32)
            If Not _icDestacadoIcmsST = value Then
                _icDestacadoIcmsST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Independent of the _icSincronizando field, which no property here exposes.
    ''' </summary>
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmIdCliente As String
        Get
            Return _nmIdCliente
        End Get
        Set(value As String)
            If Not _nmIdCliente = value Then
                _nmIdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmObservacao As String
        Get
            Return _nmObservacao
        End Get
        Set(value As String)
            If Not _nmObservacao = value Then
                _nmObservacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoChecksumPAF As Int32
        Get
            Return _noChecksumPAF
        End Get
        Set(value As Int32)
            If Not _noChecksumPAF = value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCupomFinal As Int32
        Get
            Return _noCupomFinal
        End Get
        Set(value As Int32)
            If Not _noCupomFinal = value Then
                _noCupomFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoKm As Int32
        Get
            Return _noKm
        End Get
        Set(value As Int32)
            If Not _noKm = value Then
                _noKm = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Int32 holds up to 2,147,483,647; there is no check for zero or negative numbers.
    ''' </summary>
    Public Property NoNota As Int32
        Get
            Return _noNota
        End Get
        Set(value As Int32)
            If Not _noNota = value Then
                _noNota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoStatusNFe As Int32
        Get
            Return _noStatusNFe
        End Get
        Set(value As Int32)
            If Not _noStatusNFe = value Then
                _noStatusNFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Decimal equality ignores scale. With TxIss at 1.5, assigning 1.50 compares equal, so the
    ''' stored value keeps the scale of 1.5 and the flag does not rise.
    ''' </summary>
    Public Property TxIss As Decimal
        Get
            Return _txIss
        End Get
        Set(value As Decimal)
            If Not _txIss = value Then
                _txIss = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlAcrescimo As Decimal
        Get
            Return _vlAcrescimo
        End Get
        Set(value As Decimal)
            If Not _vlAcrescimo = value Then
                _vlAcrescimo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Tax bases and amounts are stored as given; this code does not compute any tax from a base
    ''' and a rate.
    ''' </summary>
    Public Property VlBasCalIcms As Decimal
        Get
            Return _vlBasCalIcms
        End Get
        Set(value As Decimal)
            If Not _vlBasCalIcms = value Then
                _vlBasCalIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBasCalIcmsST As Decimal
        Get
            Return _vlBasCalIcmsST
        End Get
        Set(value As Decimal)
            If Not _vlBasCalIcmsST = value Then
                _vlBasCalIcmsST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBasCalIss As Decimal
        Get
            Return _vlBasCalIss
        End Get
        Set(value As Decimal)
            If Not _vlBasCalIss = value Then
                _vlBasCalIss = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlBaseCalculoIcmsStAnterior As Decimal
        Get
            Return _vlBaseCalculoIcmsStAnterior
        End Get
        Set(value As Decimal)
            If Not _vlBaseCalculoIcmsStAnterior = value Then
                _vlBaseCalculoIcmsStAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The discount amount is independent of TxDesconto; setting one does not recompute the other.
    ''' </summary>
    Public Property VlDesconto As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(value As Decimal)
            If Not _vlDesconto = value Then
                _vlDesconto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlFrete As Decimal
        Get
            Return _vlFrete
        End Get
        Set(value As Decimal)
            If Not _vlFrete = value Then
                _vlFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIcms As Decimal
        Get
            Return _vlIcms
        End Get
        Set(value As Decimal)
            If Not _vlIcms = value Then
                _vlIcms = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIcmsST As Decimal
        Get
            Return _vlIcmsST
        End Get
        Set(value As Decimal)
            If Not _vlIcmsST = value Then
                _vlIcmsST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIcmsStAnterior As Decimal
        Get
            Return _vlIcmsStAnterior
        End Get
        Set(value As Decimal)
            If Not _vlIcmsStAnterior = value Then
                _vlIcmsStAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIPI As Decimal
        Get
            Return _vlIPI
        End Get
        Set(value As Decimal)
            If Not _vlIPI = value Then
                _vlIPI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIsentas As Decimal
        Get
            Return _vlIsentas
        End Get
        Set(value As Decimal)
            If Not _vlIsentas = value Then
                _vlIsentas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIss As Decimal
        Get
            Return _vlIss
        End Get
        Set(value As Decimal)
            If Not _vlIss = value Then
                _vlIss = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlIssRetido As Decimal
        Get
            Return _vlIssRetido
        End Get
        Set(value As Decimal)
            If Not _vlIssRetido = value Then
                _vlIssRetido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlOutrasDespesas As Decimal
        Get
            Return _vlOutrasDespesas
        End Get
        Set(value As Decimal)
            If Not _vlOutrasDespesas = value Then
                _vlOutrasDespesas = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSeguro As Decimal
        Get
            Return _vlSeguro
        End Get
        Set(value As Decimal)
            If Not _vlSeguro = value Then
                _vlSeguro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlSubTrib As Decimal
        Get
            Return _vlSubTrib
        End Get
        Set(value As Decimal)
            If Not _vlSubTrib = value Then
                _vlSubTrib = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' No total is derived here. Setting VlDesconto to 10 on a note with VlTotal 100 leaves VlTotal
    ''' and VlTotalLiquido unchanged until assigned explicitly.
    ''' </summary>
    Public Property VlTotal As Decimal
        Get
            Return _vlTotal
        End Get
        Set(value As Decimal)
            If Not _vlTotal = value Then
                _vlTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlTotalLiquido As Decimal
        Get
            Return _vlTotalLiquido
        End Get
        Set(value As Decimal)
            If Not _vlTotalLiquido = value Then
                _vlTotalLiquido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A sum supplied by the caller; it is not computed from any receipt data in this class.
    ''' </summary>
    Public Property SomaVlRecebimento As Decimal
        Get
            Return _SomaVlRecebimento
        End Get
        Set(value As Decimal)
            If Not _SomaVlRecebimento = value Then
                _SomaVlRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Independent of CdVendedor and CdPessoaUsuaria; no link between these codes is enforced here.
    ''' </summary>
    Public Property CdFuncionario As Int32
        Get
            Return _cdFuncionario
        End Get
        Set(value As Int32)
            If Not _cdFuncionario = value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The product and service subtotals are not added into VlTotal by this code.
    ''' </summary>
    Public Property VlTotProd As Decimal
        Get
            Return _vlTotProd
        End Get
        Set(value As Decimal)
            If Not _vlTotProd = value Then
                _vlTotProd = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlTotSer As Decimal
        Get
            Return _vlTotSer
        End Get
        Set(value As Decimal)
            If Not _vlTotSer = value Then
                _vlTotSer = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsOperacao As String
        Get
            Return _dsOperacao
        End Get
        Set(value As String)
            If Not _dsOperacao = value Then
                _dsOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsDestacadoIcmsST As String
        Get
            Return _dsDestacadoIcmsST
        End Get
        Set(value As String)
            If Not _dsDestacadoIcmsST = value Then
                _dsDestacadoIcmsST = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept apart from NoStatusNFe; changing the numeric status does not update this text.
    ''' </summary>
    Public Property DsStatusNFe As String
        Get
            Return _dsStatusNFe
        End Get
        Set(value As String)
            If Not _dsStatusNFe = value Then
                _dsStatusNFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsAbertura As String
        Get
            Return _dsAbertura
        End Get
        Set(value As String)
            If Not _dsAbertura = value Then
                _dsAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Despite its numeric-style name this is a String, so comparisons follow string rules,
    ''' including Nothing being equal to "".
    ''' </summary>
    Public Property NoSequencial As String
        Get
            Return _noSequencial
        End Get
        Set(value As String)
            If Not _noSequencial = value Then
                _noSequencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmPessoa As String
        Get
            Return _nmPessoa
        End Get
        Set(value As String)
            If Not _nmPessoa = value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored verbatim; no formatting or digit validation happens in this setter.
    ''' </summary>
    Public Property CdCgcCpf As String
        Get
            Return _cdCgcCpf
        End Get
        Set(value As String)
            If Not _cdCgcCpf = value Then
                _cdCgcCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdIEstRg As String
        Get
            Return _cdIEstRg
        End Get
        Set(value As String)
            If Not _cdIEstRg = value Then
                _cdIEstRg = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A plain date with no check against dtEmissao or any other date.
    ''' </summary>
    Public Property DtLimiteTransmissaoNf As Date
        Get
            Return _dtLimiteTransmissaoNf
        End Get
        Set(value As Date)
            If Not _dtLimiteTransmissaoNf = value Then
                _dtLimiteTransmissaoNf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtFaturamento As Date
        Get
            Return _dtFaturamento
        End Get
        Set(value As Date)
            If Not _dtFaturamento = value Then
                _dtFaturamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The test reads through the DsSerieComputador getter rather than the field. The getter
    ''' returns the field unchanged, so the result matches the other setters.
    ''' </summary>
    Public Property DsSerieComputador As String
        Get
            Return _dsSerieComputador
        End Get
        Set(value As String)
            If Not DsSerieComputador = value Then
                _dsSerieComputador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoAndamentoVenda As Int32
        Get
            Return _NoAndamentoVenda
        End Get
        Set(value As Int32)
            If Not _NoAndamentoVenda = value Then
                _NoAndamentoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A separate code from CdCaixa; neither is copied into the other here.
    ''' </summary>
    Public Property CdCaixaOrigem As Int32
        Get
            Return _cdCaixaOrigem
        End Get
        Set(value As Int32)
            If Not _cdCaixaOrigem = value Then
                _cdCaixaOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Assigns without comparing and never raises _icFoiAtualizado, so replacing the XML does not
    ''' mark the object changed. Only the reference is stored, so later edits to the caller's array
    ''' show through this property.
    ''' </summary>
    Public Property DsXML As Byte()
        Get
            Return _DsXML
        End Get
        Set(value As Byte())
            _DsXML = value
        End Set
    End Property
    ''' <summary>
    ''' The delivery flag does not require or reset VlEntrega, NoAndamentoEntrega or the carrier
    ''' fields.
    ''' </summary>
    Public Property IcFazerEntrega As Boolean
        Get
            Return _icFazerEntrega
        End Get
        Set(value As Boolean)
            If Not _icFazerEntrega = value Then
                _icFazerEntrega = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoAndamentoEntrega As Int32
        Get
            Return _noAndamentoEntrega
        End Get
        Set(value As Int32)
            If Not _noAndamentoEntrega = value Then
                _noAndamentoEntrega = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The carrier name is held apart from CdTransportador; setting the code does not look up or
    ''' change the name.
    ''' </summary>
    Public Property NmTransportador As String
        Get
            Return _nmTransportador
        End Get
        Set(value As String)
            If Not _nmTransportador = value Then
                _nmTransportador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmBairro As String
        Get
            Return _nmBairro
        End Get
        Set(value As String)
            If Not _nmBairro = value Then
                _nmBairro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like the other numeric fields, a new object reports 0 here until a different value is
    ''' assigned.
    ''' </summary>
    Public Property NoSenhaChamadaCliente As Int32
        Get
            Return _noSenhaChamadaCliente
        End Get
        Set(value As Int32)
            If Not _noSenhaChamadaCliente = value Then
                _noSenhaChamadaCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlEntrega As Decimal
        Get
            Return _vlEntrega
        End Get
        Set(value As Decimal)
            If Not _vlEntrega = value Then
                _vlEntrega = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' A rate kept apart from VlDesconto, with no range limits; a value over 100 is stored as is.
    ''' </summary>
    Public Property TxDesconto As Decimal
        Get
            Return _txDesconto
        End Get
        Set(value As Decimal)
            If Not _txDesconto = value Then
                _txDesconto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade utilizada para identificar se a nota é para viagem.
    ''' </summary>
    ''' <value>True ou false</value>
    ''' <returns>True ou false</returns>
    ''' <remarks></remarks>
    Public Property IcParaViagem As Boolean
        Get
            ' Getter and setter work like the other tracked Boolean properties: assigning False to
            ' a new object changes nothing.
            Return _IcParaViagem
        End Get
        Set(value As Boolean)
            If Not _IcParaViagem = value Then
                _IcParaViagem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTipoPessoa As Int32
        Get
            Return _noTipoPessoa
        End Get
        Set(value As Int32)
            If Not _noTipoPessoa = value Then
                _noTipoPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade CheckSum que não é armazenada no banco de dados, 
    ''' essa é apenas para gerar o CheckSum, um registro do arquivo físico
    ''' de Read Only para a impressão dos dados do cupom fiscal
    ''' </summary>
    ''' <value>int</value>
    ''' <returns>int</returns>
    ''' <remarks></remarks>
    Public Property NoCheckSum As Int32
        Get
            ' Unlike the tracked properties, the setter has no comparison and no flag update, so
            ' checksum writes never mark the object as changed.
            Return _noCheckSum
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que serve para definir o identificador do produto
    ''' sendo vendido naquele determinado momento
    ''' </summary>
    ''' <value>Int32</value>
    ''' <returns>Int32</returns>
    ''' <remarks></remarks>
    Public Property CdProduto As Int32
        Get
            ' Per-item values stored on the note object itself. Changing them raises
            ' _icFoiAtualizado just like changes to note-level fields.
            Return _cdProduto
        End Get
        Set(value As Int32)
            If Not _cdProduto = value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que serve para definir o nome do produto
    ''' sendo vendido naquele determinado momento
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Property NmProduto As String
        Get
            Return _NmProduto
        End Get
        Set(value As String)
            If Not _NmProduto = value Then
                _NmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que serve para definir a quantidade de unidades do
    ''' produto que está sendo vendido naquele determinado momento
    ''' </summary>
    ''' <value>Decimal</value>
    ''' <returns>Decimal</returns>
    ''' <remarks></remarks>
    Public Property QtUnidade As Decimal
        Get
            ' Quantity and unit price are not multiplied into any total here. For example,
            ' QtUnidade 2 and VlUnitVenda 3.50 leave VlTotal and VlTotProd as they were.
            Return _qtUnidade
        End Get
        Set(value As Decimal)
            If Not _qtUnidade = value Then
                _qtUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que serve para definir o valor unitário do produto
    ''' sendo vendido naquele determinado momento
    ''' </summary>
    ''' <value>Decimal</value>
    ''' <returns>Decimal</returns>
    ''' <remarks></remarks>
    Public Property VlUnitVenda As Decimal
        Get
            Return _vlUnitVenda
        End Get
        Set(value As Decimal)
            If Not _vlUnitVenda = value Then
                _vlUnitVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Separate from the _qtItensNota field, which no property here exposes; the two counts are
    ''' never synchronised by this code.
    ''' </summary>
    Public Property QtItens As Int32
        Get
            Return _qtItens
        End Get
        Set(value As Int32)
            If Not _qtItens = value Then
                _qtItens = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que serve para definir o identificador de um crédito
    ''' a um cliente
    ''' </summary>
    ''' <value>Int32</value>
    ''' <returns>Int32</returns>
    ''' <remarks></remarks>
    Public Property CdHaver As Int32
        Get
            ' The credit code, value and date are independent; setting CdHaver does not fill
            ' VlHaver or DtHaver.
            Return _cdHaver
        End Get
        Set(value As Int32)
            If Not _cdHaver = value Then
                _cdHaver = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que serve para definir o valor de um crédito a um
    ''' cliente
    ''' </summary>
    ''' <value>Decimal</value>
    ''' <returns>Decimal</returns>
    ''' <remarks></remarks>
    Public Property VlHaver As Decimal
        Get
            Return _vlHaver
        End Get
        Set(value As Decimal)
            If Not _vlHaver = value Then
                _vlHaver = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Propriedade que serve para definir a data de inserção de um 
    ''' crédito a um cliente
    ''' </summary>
    ''' <value>Date</value>
    ''' <returns>Date</returns>
    ''' <remarks></remarks>
    Public Property DtHaver As DateTime
        Get
            ' Uses the same tick-only DateTime comparison as the other date setters, so the stored
            ' Kind is kept when only Kind differs.
            Return _dtHaver
        End Get
        Set(value As DateTime)
            If Not _dtHaver = value Then
                _dtHaver = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRecebimentoEmitido As Int32
        Get
            Return _noRecebimentoEmitido
        End Get
        Set(value As Int32)
            If Not _noRecebimentoEmitido = value Then
                _noRecebimentoEmitido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Independent of DtFaturamento and DtEfetuadoFaturamento; marking the note billed does not
    ''' stamp either date.
    ''' </summary>
    Public Property IcFaturado As Boolean
        Get
            Return _icFaturado
        End Get
        Set(value As Boolean)
            If Not _icFaturado = value Then
                _icFaturado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Held as free text; no month-year format is checked here.
    ''' </summary>
    Public Property DsMesAnoReferencia As String
        Get
            Return _dsMesAnoReferencia
        End Get
        Set(value As String)
            If Not _dsMesAnoReferencia = value Then
                _dsMesAnoReferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcImportacaoXML As Boolean
        Get
            Return _icImportacaoXML
        End Get
        Set(value As Boolean)
            If Not _icImportacaoXML = value Then
                _icImportacaoXML = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtEfetuadoFaturamento As DateTime
        Get
            Return _dtEfetuadoFaturamento
        End Get
        Set(value As DateTime)
            If Not _dtEfetuadoFaturamento = value Then
                _dtEfetuadoFaturamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Odometer readings and distance are not derived from each other here. With NoKm 1500 and
    ''' NoKmAnterior 1200, QtKmRodado stays at whatever was last assigned rather than becoming 300.
    ''' </summary>
    Public Property NoKmAnterior As Int32
        Get
            Return _noKmAnterior
        End Get
        Set(value As Int32)
            If Not _noKmAnterior = value Then
                _noKmAnterior = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; it is not computed from QtKmRodado and any fuel quantity, and a value of 0
    ''' is accepted.
    ''' </summary>
    Public Property QtMediaKmPorLitro As Decimal
        Get
            Return _qtMediaKmPorLitro
        End Get
        Set(value As Decimal)
            If Not _qtMediaKmPorLitro = value Then
                _qtMediaKmPorLitro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtKmRodado As Decimal
        Get
            Return _qtKmRodado
        End Get
        Set(value As Decimal)
            If Not _qtKmRodado = value Then
                _qtKmRodado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' An Int32 with no range check; a new object reports 0 until another value is assigned.
    ''' </summary>
    Public Property NoRequisicao As Int32
        Get
            Return _noRequisicao
        End Get
        Set(value As Int32)
            If Not _noRequisicao = value Then
                _noRequisicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Plain text with the usual string rule: assigning "" over Nothing is not a change.
    ''' </summary>
    Public Property NmMotorista As String
        Get
            Return _nmMotorista
        End Get
        Set(value As String)
            If Not _nmMotorista = value Then
                _nmMotorista = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The last tracked property; like the others it raises _icFoiAtualizado only when the new text
    ''' differs from the stored one.
    ''' </summary>
    Public Property DsPedido As String
        Get
            Return _dsPedido
        End Get
        Set(value As String)
            If Not _dsPedido = value Then
                _dsPedido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
#End Region

End Class
