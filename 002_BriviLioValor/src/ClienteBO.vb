' Holds one client record, keyed by CdCliente and CdPessoaUsuaria, together with its person and
' address data, as change-tracked properties. It moves that record to and from storage through the
' client data-access object built by FabricaDeDados. The tracked setters share one dirty flag that
' they raise only when a value really changes. _consultar loads a row through those setters and
' then clears the flag. _salvar chooses _incluir or _alterar from NoEdicaoObjeto or, failing that,
' from whether the row exists; both run _validar, which gathers every rule failure and throws them
' together. _verificarFaturamentoEVencimento derives billing and due dates from the client's
' stored payment condition.
Imports BriviLio.Valor
Imports System.ComponentModel
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Namespace Global.BriviLio.Valor
    ''' <summary>
    ''' The constructor is Friend, so instances come only from code in the same assembly, and each
    ''' one carries the BancoDeDados handle that every DAL call receives. The persistence methods
    ''' are also Friend, while the properties, Limpar, FoiAtualizado and DefinirBDados are public.
    ''' </summary>
    Public Class ClienteBO
#Region "Atributos"
        ''' <summary>
        ''' Backing fields for the properties below. Until Limpar or _consultar fills them, numeric
        ''' fields hold 0 and string fields hold Nothing. Each tracked setter compares the incoming
        ''' value with these fields to decide whether the record changed.
        ''' </summary>
        Private _cdCarCob As Integer
        Private _cdCliente As Integer
        Private _cdCondPagCartaFrete As Integer
        Private _cdGrupoCliente As Integer
        Private _cdPag As Integer
        Private _cdPessoaUsuaria As Integer
        Private _dsEMail As String
        Private _dsObservacaoNfFatura As String
        ''' <summary>
        ''' Fl_ columns are kept as Byte, so these flags are small numeric codes rather than
        ''' Booleans. _validar treats FlCupomAssinado equal to 1 as switched on and ignores every
        ''' other value.
        ''' </summary>
        Private _flBloqAutCredito As Byte
        Private _flCanCredito As Byte
        Private _flCarCob1 As Byte
        Private _flCarCob2 As Byte
        Private _flCarCob3 As Byte
        Private _flChequeEmissao As Byte
        Private _flChequeEmissaoPreDatado As Byte
        Private _flChequeTerceiro As Byte
        Private _flCupomAssinado As Byte
        Private _flDigCampoExtraCF As Byte
        Private _flProAdmCobranca As Byte
        Private _flSempreConsultarCheque As Byte
        ''' <summary>
        ''' The Ic_ prefix does not fix the type. Most of these fields are Boolean, but
        ''' _icPermitidoCartaFrete is a Byte and _icMascaraCampoExtraCF is a String, so the column
        ''' type decides and conversions on load follow it.
        ''' </summary>
        Private _icDestacarIcmsST As Boolean
        Private _icExigirHodometroNaVenda As Boolean
        Private _icExigirRequisicaoNaVenda As Boolean
        Private _icMascaraCampoExtraCF As String
        Private _icPermitidoCartaFrete As Byte
        Private _icPermitidoNegociarPrecoCartaFrete As Boolean
        Private _icPermitidoNegociarPrecoVendaAcertada As Boolean
        Private _icPermitidoVale As Boolean
        Private _icRestringirVeiculo As Boolean
        Private _icSincronizado As Boolean
        Private _nmEMailAtualizacao As String
        Private _nmEMailContasPagar As String
        Private _nmInfFreAba As String
        Private _nmObservacao As String
        Private _nmRefBan1 As String
        Private _nmRefBan2 As String
        Private _nmRefBan3 As String
        Private _nmRefCom1 As String
        Private _nmRefCom2 As String
        Private _nmRefCom3 As String
        Private _nmRefPes1 As String
        Private _nmRefPes2 As String
        Private _nmRefPes3 As String
        Private _noConcederBrinde As Integer
        Private _noLayOutArqImpCartoes As Integer
        Private _noModoRelacionarCupomNfe As Integer
        Private _noQuandoConsiderarCondEspecialPreco As Integer
        Private _noRestricaoDeVenda As Integer
        Private _noSituacaoCredito As Byte
        Private _noTipoEnvioNF As Integer
        Private _noTipoPagamento As Byte
        Private _noTipoPesoCalculoFrete As Integer
        Private _teLblCampoExtraCF As String
        Private _tLRefBan1 As String
        Private _tlRefBan2 As String
        Private _tlRefBan3 As String
        Private _tlRefCom1 As String
        Private _tlRefCom2 As String
        Private _tlRefCom3 As String
        Private _tlRefPes1 As String
        Private _tlRefPes2 As String
        Private _tlRefPes3 As String
        Private _txAcrPag As Decimal
        Private _txDesPag As Decimal
        Private _vlLimite As Decimal
        Private _vlSalario As Decimal
        ''' <summary>
        ''' Description texts that _consultar reads next to their numeric codes, for example
        ''' Ds_TipoEnvioNF beside No_TipoEnvioNF. _validar checks only the numeric codes, never
        ''' these texts.
        ''' </summary>
        Private _dsTipoEnvioNF As String
        Private _dsSituacaoCredito As String
        Private _dsRestricaoDeVenda As String
        Private _dsLayOutArqImpCartoes As String
        Private _dsTipoPesoCalculoFrete As String
        ''' <summary>
        ''' Person and address data is held as strings, even where it carries codes or dates.
        ''' _incluir turns CdPessoa into the client code with CInt, and _validar compares CdUF,
        ''' CdCidade, CdBairro and CdTipoLogradouro with 0, so these fields are expected to hold
        ''' numeric text.
        ''' </summary>
        Private _cdPessoa As String
        Private _nmCliente As String
        Private _cdCgcCpf As String
        Private _cdEpCob As String
        Private _cdEp As String
        Private _cdIEstRg As String
        Private _cdTelefone As String
        Private _noTipoPessoa As String
        Private _dtFundNasc As String
        Private _nmFantasia As String
        Private _nmFiliacao As String
        Private _flIssRetido As String
        Private _noImovel As String
        Private _dsComplementoCob As String
        Private _noImovelCob As String
        Private _cdBairro As String
        Private _nmLogradouroCob As String
        Private _nmLogradouro As String
        Private _cdBairroCob As String
        Private _cdCidadeCob As String
        Private _cdUfCob As String
        Private _cdUF As String
        Private _cdCidade As String
        Private _dtInclusao As String
        Private _cdIMunicipal As String
        Private _dsComplemento As String
        Private _noChecksumPAF As String
        Private _nmGrupoCliente As String
        Private _dsSiglaUF As String
        Private _dsSiglaUFCob As String
        Private _nmCidade As String
        Private _nmCidadeCob As String
        Private _nmBairro As String
        Private _cdTipoLogradouroCob As String
        Private _cdTipoLogradouro As String
        Private _dsObservacao As String
        Private _nmApelidoPortalCliente As String
        Private _dsPontoDeReferencia As String
        Private _icMostrarLimiteDisponivelNaNfce As Boolean
        Private _icGerarBoletoNoFaturamento As Boolean
        ''' <summary>
        ''' Image bytes of the person. Both the ImPessoa setter and _objetoEIgual compare this array
        ''' by reference, not by content.
        ''' </summary>
        Private _imPessoa As Byte()
        ''' <summary>
        ''' Version number read with the row. Before an alteration, _validar compares it with the
        ''' value currently stored, so an edit based on an old load is refused.
        ''' </summary>
        Private _noCheckSum As Integer
        ''' <summary>
        ''' Decides three things: which path _salvar takes (insert, update, or an existence probe)
        ''' and whether _validar runs the checksum test. Limpar does not reset it.
        ''' </summary>
        Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        ''' <summary>
        ''' While this is set, _validar returns before any rule and _incluir does not write the
        ''' person row. Limpar leaves it unchanged.
        ''' </summary>
        Private _icSincronizando As Boolean
        ''' <summary>
        ''' Database handle that every DAL call receives. The same handle is passed to the clone
        ''' made by _clonarObjeto and to the helper objects built in
        ''' _verificarFaturamentoEVencimento.
        ''' </summary>
        Private _BDados As BancoDeDados
        ''' <summary>
        ''' Dirty flag shared by every tracked setter. Only _consultar clears it, after loading; the
        ''' save paths in this class leave it as it is.
        ''' </summary>
        Private _icFoiAtualizado As Boolean = False
        Private _idConexaoCarregada As Integer
        Private _nmPessoa As String
        Private _nmBairroCob As String
        Private _dsTipoPessoa As String
        ''' <summary>
        ''' Accumulated amounts that _consultar reads with the registration data. They pass through
        ''' tracked setters like every other loaded column, so they also raise the dirty flag until
        ''' _consultar clears it at the end.
        ''' </summary>
        Private _vlAcumuloChequeEmitente As Decimal
        Private _vlAcumulosChequeTerceiro As Decimal
        Private _vlAcumulosAFaturarCartaFrete As Decimal
        Private _vlAcumulosFaturados As Decimal
        Private _vlAcumulosAFaturar As Decimal
        Private _vlTotalAdiantamento As Decimal
        Private _vlAcumulosVales As Decimal
#End Region
#Region "Construtor"
        ''' <summary>
        ''' Keeps the handle passed in and initialises nothing else, so strings start as Nothing and
        ''' numbers as 0. ByRef only gives access to the caller's variable; the field stores the
        ''' same object reference, not a copy.
        ''' </summary>
        Friend Sub New(ByRef BDados As BancoDeDados)
            _BDados = BDados
        End Sub
#End Region
#Region "Propriedades"
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property CdCarCob As Integer
            Get
                Return _cdCarCob
            End Get
            Set(ByVal value As Integer)
                ' Every tracked setter follows this pattern: assign and raise _icFoiAtualizado
                ' only when the value differs. Writing back an equal value, as _consultar and
                ' _clonarObjeto often do, therefore changes nothing by itself.
                If _cdCarCob <> value Then
                    _cdCarCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo Chave
        ''' </summary>
        Public Property CdCliente As Integer
            Get
                ' Together with CdPessoaUsuaria this forms the lookup key for _consultar, _excluir
                ' and the existence test in _salvar. _incluir overwrites whatever the caller set
                ' here with the code derived from CdPessoa or a newly issued one.
                Return _cdCliente
            End Get
            Set(ByVal value As Integer)
                If _cdCliente <> value Then
                    _cdCliente = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property CdCondPagCartaFrete As Integer
            Get
                Return _cdCondPagCartaFrete
            End Get
            Set(ByVal value As Integer)
                If _cdCondPagCartaFrete <> value Then
                    _cdCondPagCartaFrete = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property CdGrupoCliente As Integer
            Get
                ' Required by _validar only when FlCupomAssinado equals 1; otherwise 0 is
                ' accepted.
                Return _cdGrupoCliente
            End Get
            Set(ByVal value As Integer)
                If _cdGrupoCliente <> value Then
                    _cdGrupoCliente = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property CdPag As Integer
            Get
                ' _verificarFaturamentoEVencimento reads CdPag from a freshly loaded copy of the
                ' client, not from this object. A value changed here but not saved therefore does
                ' not affect the computed dates.
                Return _cdPag
            End Get
            Set(ByVal value As Integer)
                If _cdPag <> value Then
                    _cdPag = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo Chave
        ''' </summary>
        Public Property CdPessoaUsuaria As Integer
            Get
                ' Second half of the key. _consultar refuses to run when it is 0, and _validar
                ' reports it as required.
                Return _cdPessoaUsuaria
            End Get
            Set(ByVal value As Integer)
                If _cdPessoaUsuaria <> value Then
                    _cdPessoaUsuaria = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsEMail As String
            Get
                Return _dsEMail
            End Get
            Set(ByVal value As String)
                ' For strings, VB's <> treats Nothing and an empty string as equal. Replacing one
                ' with the other in any string setter does not mark the record as changed.
                If _dsEMail <> value Then
                    _dsEMail = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsObservacaoNfFatura As String
            Get
                Return _dsObservacaoNfFatura
            End Get
            Set(ByVal value As String)
                If _dsObservacaoNfFatura <> value Then
                    _dsObservacaoNfFatura = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlBloqAutCredito As Byte
            Get
                Return _flBloqAutCredito
            End Get
            Set(ByVal value As Byte)
                If _flBloqAutCredito <> value Then
                    _flBloqAutCredito = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlCanCredito As Byte
            Get
                Return _flCanCredito
            End Get
            Set(ByVal value As Byte)
                If _flCanCredito <> value Then
                    _flCanCredito = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlCarCob1 As Byte
            Get
                Return _flCarCob1
            End Get
            Set(ByVal value As Byte)
                If _flCarCob1 <> value Then
                    _flCarCob1 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlCarCob2 As Byte
            Get
                Return _flCarCob2
            End Get
            Set(ByVal value As Byte)
                If _flCarCob2 <> value Then
                    _flCarCob2 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlCarCob3 As Byte
            Get
                Return _flCarCob3
            End Get
            Set(ByVal value As Byte)
                If _flCarCob3 <> value Then
                    _flCarCob3 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlChequeEmissao As Byte
            Get
                Return _flChequeEmissao
            End Get
            Set(ByVal value As Byte)
                If _flChequeEmissao <> value Then
                    _flChequeEmissao = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlChequeEmissaoPreDatado As Byte
            Get
                Return _flChequeEmissaoPreDatado
            End Get
            Set(ByVal value As Byte)
                If _flChequeEmissaoPreDatado <> value Then
                    _flChequeEmissaoPreDatado = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlChequeTerceiro As Byte
            Get
                Return _flChequeTerceiro
            End Get
            Set(ByVal value As Byte)
                If _flChequeTerceiro <> value Then
                    _flChequeTerceiro = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlCupomAssinado As Byte
            Get
                ' _validar parses this value and, when it equals 1, also requires CdGrupoCliente,
                ' CdCarCob and NoRestricaoDeVenda to be non-zero.
                Return _flCupomAssinado
            End Get
            Set(ByVal value As Byte)
                If _flCupomAssinado <> value Then
                    _flCupomAssinado = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlDigCampoExtraCF As Byte
            Get
                Return _flDigCampoExtraCF
            End Get
            Set(ByVal value As Byte)
                If _flDigCampoExtraCF <> value Then
                    _flDigCampoExtraCF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlProAdmCobranca As Byte
            Get
                Return _flProAdmCobranca
            End Get
            Set(ByVal value As Byte)
                If _flProAdmCobranca <> value Then
                    _flProAdmCobranca = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property FlSempreConsultarCheque As Byte
            Get
                Return _flSempreConsultarCheque
            End Get
            Set(ByVal value As Byte)
                If _flSempreConsultarCheque <> value Then
                    _flSempreConsultarCheque = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcDestacarIcmsST As Boolean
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
        Public Property IcExigirHodometroNaVenda As Boolean
            Get
                Return _icExigirHodometroNaVenda
            End Get
            Set(ByVal value As Boolean)
                If _icExigirHodometroNaVenda <> value Then
                    _icExigirHodometroNaVenda = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcExigirRequisicaoNaVenda As Boolean
            Get
                Return _icExigirRequisicaoNaVenda
            End Get
            Set(ByVal value As Boolean)
                If _icExigirRequisicaoNaVenda <> value Then
                    _icExigirRequisicaoNaVenda = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcMascaraCampoExtraCF As String
            Get
                Return _icMascaraCampoExtraCF
            End Get
            Set(ByVal value As String)
                If _icMascaraCampoExtraCF <> value Then
                    _icMascaraCampoExtraCF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property IcPermitidoCartaFrete As Byte
            Get
                Return _icPermitidoCartaFrete
            End Get
            Set(ByVal value As Byte)
                If _icPermitidoCartaFrete <> value Then
                    _icPermitidoCartaFrete = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcPermitidoNegociarPrecoCartaFrete As Boolean
            Get
                Return _icPermitidoNegociarPrecoCartaFrete
            End Get
            Set(ByVal value As Boolean)
                If _icPermitidoNegociarPrecoCartaFrete <> value Then
                    _icPermitidoNegociarPrecoCartaFrete = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcPermitidoNegociarPrecoVendaAcertada As Boolean
            Get
                Return _icPermitidoNegociarPrecoVendaAcertada
            End Get
            Set(ByVal value As Boolean)
                If _icPermitidoNegociarPrecoVendaAcertada <> value Then
                    _icPermitidoNegociarPrecoVendaAcertada = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcPermitidoVale As Boolean
            Get
                Return _icPermitidoVale
            End Get
            Set(ByVal value As Boolean)
                If _icPermitidoVale <> value Then
                    _icPermitidoVale = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property IcRestringirVeiculo As Boolean
            Get
                Return _icRestringirVeiculo
            End Get
            Set(ByVal value As Boolean)
                If _icRestringirVeiculo <> value Then
                    _icRestringirVeiculo = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property IcSincronizado As Boolean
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
        Public Property NmEMailAtualizacao As String
            Get
                Return _nmEMailAtualizacao
            End Get
            Set(ByVal value As String)
                If _nmEMailAtualizacao <> value Then
                    _nmEMailAtualizacao = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' May hold several addresses separated by semicolons. _validar splits on ';', trims each
        ''' part and adds one error for every part the e-mail validator rejects.
        ''' </summary>
        Public Property NmEMailContasPagar As String
            Get
                Return _nmEMailContasPagar
            End Get
            Set(ByVal value As String)
                If _nmEMailContasPagar <> value Then
                    _nmEMailContasPagar = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmInfFreAba As String
            Get
                Return _nmInfFreAba
            End Get
            Set(ByVal value As String)
                If _nmInfFreAba <> value Then
                    _nmInfFreAba = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmObservacao As String
            Get
                Return _nmObservacao
            End Get
            Set(ByVal value As String)
                If _nmObservacao <> value Then
                    _nmObservacao = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefBan1 As String
            Get
                Return _nmRefBan1
            End Get
            Set(ByVal value As String)
                If _nmRefBan1 <> value Then
                    _nmRefBan1 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefBan2 As String
            Get
                Return _nmRefBan2
            End Get
            Set(ByVal value As String)
                If _nmRefBan2 <> value Then
                    _nmRefBan2 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefBan3 As String
            Get
                Return _nmRefBan3
            End Get
            Set(ByVal value As String)
                If _nmRefBan3 <> value Then
                    _nmRefBan3 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefCom1 As String
            Get
                Return _nmRefCom1
            End Get
            Set(ByVal value As String)
                If _nmRefCom1 <> value Then
                    _nmRefCom1 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefCom2 As String
            Get
                Return _nmRefCom2
            End Get
            Set(ByVal value As String)
                If _nmRefCom2 <> value Then
                    _nmRefCom2 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefCom3 As String
            Get
                Return _nmRefCom3
            End Get
            Set(ByVal value As String)
                If _nmRefCom3 <> value Then
                    _nmRefCom3 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefPes1 As String
            Get
                Return _nmRefPes1
            End Get
            Set(ByVal value As String)
                If _nmRefPes1 <> value Then
                    _nmRefPes1 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefPes2 As String
            Get
                Return _nmRefPes2
            End Get
            Set(ByVal value As String)
                If _nmRefPes2 <> value Then
                    _nmRefPes2 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmRefPes3 As String
            Get
                Return _nmRefPes3
            End Get
            Set(ByVal value As String)
                If _nmRefPes3 <> value Then
                    _nmRefPes3 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoConcederBrinde As Integer
            Get
                Return _noConcederBrinde
            End Get
            Set(ByVal value As Integer)
                If _noConcederBrinde <> value Then
                    _noConcederBrinde = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoLayOutArqImpCartoes As Integer
            Get
                Return _noLayOutArqImpCartoes
            End Get
            Set(ByVal value As Integer)
                If _noLayOutArqImpCartoes <> value Then
                    _noLayOutArqImpCartoes = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoModoRelacionarCupomNfe As Integer
            Get
                Return _noModoRelacionarCupomNfe
            End Get
            Set(ByVal value As Integer)
                If _noModoRelacionarCupomNfe <> value Then
                    _noModoRelacionarCupomNfe = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoQuandoConsiderarCondEspecialPreco As Integer
            Get
                Return _noQuandoConsiderarCondEspecialPreco
            End Get
            Set(ByVal value As Integer)
                If _noQuandoConsiderarCondEspecialPreco <> value Then
                    _noQuandoConsiderarCondEspecialPreco = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoRestricaoDeVenda As Integer
            Get
                ' Required by _validar only when FlCupomAssinado equals 1.
                Return _noRestricaoDeVenda
            End Get
            Set(ByVal value As Integer)
                If _noRestricaoDeVenda <> value Then
                    _noRestricaoDeVenda = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoSituacaoCredito As Byte
            Get
                ' _validar rejects 0, so a record loaded with a NULL column, which becomes 0,
                ' fails validation until a real situation code is set.
                Return _noSituacaoCredito
            End Get
            Set(ByVal value As Byte)
                If _noSituacaoCredito <> value Then
                    _noSituacaoCredito = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoTipoEnvioNF As Integer
            Get
                ' _validar rejects 0, the same default that _consultar and Limpar give to a
                ' missing value.
                Return _noTipoEnvioNF
            End Get
            Set(ByVal value As Integer)
                If _noTipoEnvioNF <> value Then
                    _noTipoEnvioNF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoTipoPagamento As Byte
            Get
                ' _validar rejects 0, so every saved client needs a payment type code.
                Return _noTipoPagamento
            End Get
            Set(ByVal value As Byte)
                If _noTipoPagamento <> value Then
                    _noTipoPagamento = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property NoTipoPesoCalculoFrete As Integer
            Get
                Return _noTipoPesoCalculoFrete
            End Get
            Set(ByVal value As Integer)
                If _noTipoPesoCalculoFrete <> value Then
                    _noTipoPesoCalculoFrete = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TeLblCampoExtraCF As String
            Get
                Return _teLblCampoExtraCF
            End Get
            Set(ByVal value As String)
                If _teLblCampoExtraCF <> value Then
                    _teLblCampoExtraCF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TLRefBan1 As String
            Get
                Return _tLRefBan1
            End Get
            Set(ByVal value As String)
                If _tLRefBan1 <> value Then
                    _tLRefBan1 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefBan2 As String
            Get
                Return _tlRefBan2
            End Get
            Set(ByVal value As String)
                If _tlRefBan2 <> value Then
                    _tlRefBan2 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefBan3 As String
            Get
                Return _tlRefBan3
            End Get
            Set(ByVal value As String)
                If _tlRefBan3 <> value Then
                    _tlRefBan3 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefCom1 As String
            Get
                Return _tlRefCom1
            End Get
            Set(ByVal value As String)
                If _tlRefCom1 <> value Then
                    _tlRefCom1 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefCom2 As String
            Get
                Return _tlRefCom2
            End Get
            Set(ByVal value As String)
                If _tlRefCom2 <> value Then
                    _tlRefCom2 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefCom3 As String
            Get
                Return _tlRefCom3
            End Get
            Set(ByVal value As String)
                If _tlRefCom3 <> value Then
                    _tlRefCom3 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefPes1 As String
            Get
                Return _tlRefPes1
            End Get
            Set(ByVal value As String)
                If _tlRefPes1 <> value Then
                    _tlRefPes1 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefPes2 As String
            Get
                Return _tlRefPes2
            End Get
            Set(ByVal value As String)
                If _tlRefPes2 <> value Then
                    _tlRefPes2 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property TlRefPes3 As String
            Get
                Return _tlRefPes3
            End Get
            Set(ByVal value As String)
                If _tlRefPes3 <> value Then
                    _tlRefPes3 = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property TxAcrPag As Decimal
            Get
                Return _txAcrPag
            End Get
            Set(ByVal value As Decimal)
                If _txAcrPag <> value Then
                    _txAcrPag = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property TxDesPag As Decimal
            Get
                Return _txDesPag
            End Get
            Set(ByVal value As Decimal)
                If _txDesPag <> value Then
                    _txDesPag = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property VlLimite As Decimal
            Get
                Return _vlLimite
            End Get
            Set(ByVal value As Decimal)
                If _vlLimite <> value Then
                    _vlLimite = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Atributo obrigatório
        ''' </summary>
        Public Property VlSalario As Decimal
            Get
                Return _vlSalario
            End Get
            Set(ByVal value As Decimal)
                If _vlSalario <> value Then
                    _vlSalario = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsTipoEnvioNF As String
            Get
                Return _dsTipoEnvioNF
            End Get
            Set(ByVal value As String)
                If _dsTipoEnvioNF <> value Then
                    _dsTipoEnvioNF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsSituacaoCredito As String
            Get
                Return _dsSituacaoCredito
            End Get
            Set(ByVal value As String)
                If _dsSituacaoCredito <> value Then
                    _dsSituacaoCredito = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsRestricaoDeVenda As String
            Get
                Return _dsRestricaoDeVenda
            End Get
            Set(ByVal value As String)
                If _dsRestricaoDeVenda <> value Then
                    _dsRestricaoDeVenda = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsLayOutArqImpCartoes As String
            Get
                Return _dsLayOutArqImpCartoes
            End Get
            Set(ByVal value As String)
                If _dsLayOutArqImpCartoes <> value Then
                    _dsLayOutArqImpCartoes = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsTipoPesoCalculoFrete As String
            Get
                Return _dsTipoPesoCalculoFrete
            End Get
            Set(ByVal value As String)
                If _dsTipoPesoCalculoFrete <> value Then
                    _dsTipoPesoCalculoFrete = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' _incluir converts this text with CInt to obtain CdCliente, and
        ''' _verificarFaturamentoEVencimento uses the same conversion to reload the client. It is
        ''' therefore expected to hold a whole number such as "125".
        ''' </summary>
        Public Property CdPessoa As String
            Get
                Return _cdPessoa
            End Get
            Set(ByVal value As String)
                If _cdPessoa <> value Then
                    _cdPessoa = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' _validar requires a non-empty value. Nothing counts as empty because of VB string
        ''' comparison.
        ''' </summary>
        Public Property NmCliente As String
            Get
                Return _nmCliente
            End Get
            Set(ByVal value As String)
                If _nmCliente <> value Then
                    _nmCliente = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Checked by _validar according to NoTipoPessoa. Types 1 and 3 use the CPF validator, type
        ''' 2 the CNPJ validator, and any other non-zero type is not checked.
        ''' </summary>
        Public Property CdCgcCpf As String
            Get
                Return _cdCgcCpf
            End Get
            Set(ByVal value As String)
                If _cdCgcCpf <> value Then
                    _cdCgcCpf = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdEpCob As String
            Get
                Return _cdEpCob
            End Get
            Set(ByVal value As String)
                If _cdEpCob <> value Then
                    _cdEpCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' The only address field _validar requires for every person type, including type 4.
        ''' </summary>
        Public Property CdEp As String
            Get
                Return _cdEp
            End Get
            Set(ByVal value As String)
                If _cdEp <> value Then
                    _cdEp = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' When this is filled in, _validar demands a UF. For types 2 and 3 it also checks this
        ''' value against that UF with the state registration validator.
        ''' </summary>
        Public Property CdIEstRg As String
            Get
                Return _cdIEstRg
            End Get
            Set(ByVal value As String)
                If _cdIEstRg <> value Then
                    _cdIEstRg = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdTelefone As String
            Get
                Return _cdTelefone
            End Get
            Set(ByVal value As String)
                If _cdTelefone <> value Then
                    _cdTelefone = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Controls most of _validar. Type 0 is rejected, 1 and 3 take the CPF checks, 2 takes the
        ''' CNPJ checks, 2 and 3 take the state registration check, and 4 is exempt from the address
        ''' rules.
        ''' </summary>
        Public Property NoTipoPessoa As String
            Get
                Return _noTipoPessoa
            End Get
            Set(ByVal value As String)
                If _noTipoPessoa <> value Then
                    _noTipoPessoa = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DtFundNasc As String
            Get
                Return _dtFundNasc
            End Get
            Set(ByVal value As String)
                If _dtFundNasc <> value Then
                    _dtFundNasc = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmFantasia As String
            Get
                Return _nmFantasia
            End Get
            Set(ByVal value As String)
                If _nmFantasia <> value Then
                    _nmFantasia = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmFiliacao As String
            Get
                Return _nmFiliacao
            End Get
            Set(ByVal value As String)
                If _nmFiliacao <> value Then
                    _nmFiliacao = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property FlIssRetido As String
            Get
                Return _flIssRetido
            End Get
            Set(ByVal value As String)
                If _flIssRetido <> value Then
                    _flIssRetido = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NoImovel As String
            Get
                Return _noImovel
            End Get
            Set(ByVal value As String)
                If _noImovel <> value Then
                    _noImovel = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsComplementoCob As String
            Get
                Return _dsComplementoCob
            End Get
            Set(ByVal value As String)
                If _dsComplementoCob <> value Then
                    _dsComplementoCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NoImovelCob As String
            Get
                Return _noImovelCob
            End Get
            Set(ByVal value As String)
                If _noImovelCob <> value Then
                    _noImovelCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdBairro As String
            Get
                Return _cdBairro
            End Get
            Set(ByVal value As String)
                If _cdBairro <> value Then
                    _cdBairro = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmLogradouroCob As String
            Get
                Return _nmLogradouroCob
            End Get
            Set(ByVal value As String)
                If _nmLogradouroCob <> value Then
                    _nmLogradouroCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmLogradouro As String
            Get
                Return _nmLogradouro
            End Get
            Set(ByVal value As String)
                If _nmLogradouro <> value Then
                    _nmLogradouro = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdBairroCob As String
            Get
                Return _cdBairroCob
            End Get
            Set(ByVal value As String)
                If _cdBairroCob <> value Then
                    _cdBairroCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdCidadeCob As String
            Get
                Return _cdCidadeCob
            End Get
            Set(ByVal value As String)
                If _cdCidadeCob <> value Then
                    _cdCidadeCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdUfCob As String
            Get
                Return _cdUfCob
            End Get
            Set(ByVal value As String)
                If _cdUfCob <> value Then
                    _cdUfCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Besides the required-field rule, this value is passed to the state registration check
        ''' together with CdIEstRg.
        ''' </summary>
        Public Property CdUF As String
            Get
                Return _cdUF
            End Get
            Set(ByVal value As String)
                If _cdUF <> value Then
                    _cdUF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdCidade As String
            Get
                Return _cdCidade
            End Get
            Set(ByVal value As String)
                If _cdCidade <> value Then
                    _cdCidade = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DtInclusao As String
            Get
                Return _dtInclusao
            End Get
            Set(ByVal value As String)
                If _dtInclusao <> value Then
                    _dtInclusao = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdIMunicipal As String
            Get
                Return _cdIMunicipal
            End Get
            Set(ByVal value As String)
                If _cdIMunicipal <> value Then
                    _cdIMunicipal = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsComplemento As String
            Get
                Return _dsComplemento
            End Get
            Set(ByVal value As String)
                If _dsComplemento <> value Then
                    _dsComplemento = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NoChecksumPAF As String
            Get
                Return _noChecksumPAF
            End Get
            Set(ByVal value As String)
                If _noChecksumPAF <> value Then
                    _noChecksumPAF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmGrupoCliente As String
            Get
                Return _nmGrupoCliente
            End Get
            Set(ByVal value As String)
                If _nmGrupoCliente <> value Then
                    _nmGrupoCliente = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsSiglaUF As String
            Get
                Return _dsSiglaUF
            End Get
            Set(ByVal value As String)
                If _dsSiglaUF <> value Then
                    _dsSiglaUF = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsSiglaUFCob As String
            Get
                Return _dsSiglaUFCob
            End Get
            Set(ByVal value As String)
                If _dsSiglaUFCob <> value Then
                    _dsSiglaUFCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmCidade As String
            Get
                Return _nmCidade
            End Get
            Set(ByVal value As String)
                If _nmCidade <> value Then
                    _nmCidade = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmCidadeCob As String
            Get
                Return _nmCidadeCob
            End Get
            Set(ByVal value As String)
                If _nmCidadeCob <> value Then
                    _nmCidadeCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmBairro As String
            Get
                Return _nmBairro
            End Get
            Set(ByVal value As String)
                If _nmBairro <> value Then
                    _nmBairro = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdTipoLogradouroCob As String
            Get
                Return _cdTipoLogradouroCob
            End Get
            Set(ByVal value As String)
                If _cdTipoLogradouroCob <> value Then
                    _cdTipoLogradouroCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property CdTipoLogradouro As String
            Get
                Return _cdTipoLogradouro
            End Get
            Set(ByVal value As String)
                If _cdTipoLogradouro <> value Then
                    _cdTipoLogradouro = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsObservacao As String
            Get
                Return _dsObservacao
            End Get
            Set(ByVal value As String)
                If _dsObservacao <> value Then
                    _dsObservacao = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property NmApelidoPortalCliente As String
            Get
                Return _nmApelidoPortalCliente
            End Get
            Set(ByVal value As String)
                If _nmApelidoPortalCliente <> value Then
                    _nmApelidoPortalCliente = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsPontoDeReferencia As String
            Get
                Return _dsPontoDeReferencia
            End Get
            Set(ByVal value As String)
                If _dsPontoDeReferencia <> value Then
                    _dsPontoDeReferencia = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcMostrarLimiteDisponivelNaNfce As Boolean
            Get
                Return _icMostrarLimiteDisponivelNaNfce
            End Get
            Set(ByVal value As Boolean)
                If _icMostrarLimiteDisponivelNaNfce <> value Then
                    _icMostrarLimiteDisponivelNaNfce = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property IcGerarBoletoNoFaturamento As Boolean
            Get
                Return _icGerarBoletoNoFaturamento
            End Get
            Set(ByVal value As Boolean)
                If _icGerarBoletoNoFaturamento <> value Then
                    _icGerarBoletoNoFaturamento = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property ImPessoa As Byte()
            Get
                Return _imPessoa
            End Get
            Set(ByVal value As Byte())
                ' Reference comparison: assigning a new array with the same bytes still counts as
                ' a change, while assigning the same array instance does not.
                If _imPessoa IsNot value Then
                    _imPessoa = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Numero que indica o checksum do registro para que seja possível realizar o controle de alterações
        ''' </summary>
        Public Property NoCheckSum As Integer
            Get
                Return _noCheckSum
            End Get
            Set(ByVal value As Integer)
                ' Plain setter with no change test. Loading or assigning the checksum never marks
                ' the record as changed.
                _noCheckSum = value
            End Set
        End Property
        ''' <summary>
        '''Numero indicando o modo de edição do objeto. (Inclusão ou Alteração) 
        ''' </summary>
        Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
            Get
                Return _noEdicaoObjeto
            End Get
            Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
                ' Setting the edit mode does not mark the object as changed. Limpar leaves it as
                ' it was, so a reused object keeps its previous mode.
                _noEdicaoObjeto = value
            End Set
        End Property
        ''' <summary>
        ''' Atributo boleano que indica que está havendo uma sincronização. Durante esta operação algumas validações são descartadas. 
        ''' </summary>
        Public Property IcSincronizando As Boolean
            Get
                Return _icSincronizando
            End Get
            Set(ByVal value As Boolean)
                ' Not tracked and not reset by Limpar. A caller that sets it must clear it again,
                ' or later saves keep skipping validation and person writes.
                _icSincronizando = value
            End Set
        End Property
        ''' <summary>
        ''' Read-only here; DefinirBDados is the only way to replace the handle after construction.
        ''' </summary>
        Public ReadOnly Property BDados As BancoDeDados
            Get
                Return _BDados
            End Get
        End Property
#End Region
#Region "Métodos"
        ''' <summary>
        ''' Atribui seus valores default aos atributos. 
        ''' </summary>
        Public Sub Limpar()
            ' Writes the backing fields directly, bypassing the setters, so _icFoiAtualizado keeps
            ' its previous value. The edit mode, the sync flag and the database handle are also
            ' left as they were.
            _cdCarCob = 0
            _cdCliente = 0
            _cdCondPagCartaFrete = 0
            _cdGrupoCliente = 0
            _cdPag = 0
            _cdPessoaUsuaria = 0
            _dsEMail = String.Empty
            _dsObservacaoNfFatura = String.Empty
            _flBloqAutCredito = 0
            _flCanCredito = 0
            _flCarCob1 = 0
            _flCarCob2 = 0
            _flCarCob3 = 0
            _flChequeEmissao = 0
            _flChequeEmissaoPreDatado = 0
            _flChequeTerceiro = 0
            _flCupomAssinado = 0
            _flDigCampoExtraCF = 0
            _flProAdmCobranca = 0
            _flSempreConsultarCheque = 0
            _icDestacarIcmsST = False
            _icExigirHodometroNaVenda = False
            _icExigirRequisicaoNaVenda = False
            _icMascaraCampoExtraCF = String.Empty
            _icPermitidoCartaFrete = 0
            _icPermitidoNegociarPrecoCartaFrete = False
            _icPermitidoNegociarPrecoVendaAcertada = False
            _icPermitidoVale = False
            _icRestringirVeiculo = False
            _icSincronizado = False
            _nmEMailAtualizacao = String.Empty
            _nmEMailContasPagar = String.Empty
            _nmInfFreAba = String.Empty
            _nmObservacao = String.Empty
            _nmRefBan1 = String.Empty
            _nmRefBan2 = String.Empty
            _nmRefBan3 = String.Empty
            _nmRefCom1 = String.Empty
            _nmRefCom2 = String.Empty
            _nmRefCom3 = String.Empty
            _nmRefPes1 = String.Empty
            _nmRefPes2 = String.Empty
            _nmRefPes3 = String.Empty
            _noConcederBrinde = 0
            _noLayOutArqImpCartoes = 0
            _noModoRelacionarCupomNfe = 0
            _noQuandoConsiderarCondEspecialPreco = 0
            _noRestricaoDeVenda = 0
            _noSituacaoCredito = 0
            _noTipoEnvioNF = 0
            _noTipoPagamento = 0
            _noTipoPesoCalculoFrete = 0
            _teLblCampoExtraCF = String.Empty
            _tLRefBan1 = String.Empty
            _tlRefBan2 = String.Empty
            _tlRefBan3 = String.Empty
            _tlRefCom1 = String.Empty
            _tlRefCom2 = String.Empty
            _tlRefCom3 = String.Empty
            _tlRefPes1 = String.Empty
            _tlRefPes2 = String.Empty
            _tlRefPes3 = String.Empty
            _txAcrPag = 0
            _txDesPag = 0
            _vlLimite = 0
            _vlSalario = 0
            _dsTipoEnvioNF = String.Empty
            _dsSituacaoCredito = String.Empty
            _dsRestricaoDeVenda = String.Empty
            _dsLayOutArqImpCartoes = String.Empty
            _dsTipoPesoCalculoFrete = String.Empty
            _cdPessoa = String.Empty
            _nmCliente = String.Empty
            _cdCgcCpf = String.Empty
            _cdEpCob = String.Empty
            _cdEp = String.Empty
            _cdIEstRg = String.Empty
            _cdTelefone = String.Empty
            _noTipoPessoa = String.Empty
            _dtFundNasc = String.Empty
            _nmFantasia = String.Empty
            _nmFiliacao = String.Empty
            _flIssRetido = String.Empty
            _noImovel = String.Empty
            _dsComplementoCob = String.Empty
            _noImovelCob = String.Empty
            _cdBairro = String.Empty
            _nmLogradouroCob = String.Empty
            _nmLogradouro = String.Empty
            _cdBairroCob = String.Empty
            _cdCidadeCob = String.Empty
            _cdUfCob = String.Empty
            _cdUF = String.Empty
            _cdCidade = String.Empty
            _dtInclusao = String.Empty
            _cdIMunicipal = String.Empty
            _dsComplemento = String.Empty
            _noChecksumPAF = String.Empty
            _nmGrupoCliente = String.Empty
            _dsSiglaUF = String.Empty
            _dsSiglaUFCob = String.Empty
            _nmCidade = String.Empty
            _nmCidadeCob = String.Empty
            _nmBairro = String.Empty
            _cdTipoLogradouroCob = String.Empty
            _cdTipoLogradouro = String.Empty
            _dsObservacao = String.Empty
            _vlAcumuloChequeEmitente = 0
            _vlAcumulosChequeTerceiro = 0
            _vlAcumulosAFaturarCartaFrete = 0
            _vlAcumulosFaturados = 0
            _vlTotalAdiantamento = 0
            _vlAcumulosVales = 0
            _dsPontoDeReferencia = String.Empty
            _nmApelidoPortalCliente = String.Empty
            _icMostrarLimiteDisponivelNaNfce = False
            _icGerarBoletoNoFaturamento = False
            ' The image returns to Nothing, not to an empty array, which matches what _consultar
            ' assigns for a NULL column.
            _imPessoa = Nothing
            ' Resetting the checksum to 0 means an alteration after Limpar passes _validar only if
            ' the stored checksum is also 0.
            _noCheckSum = 0
        End Sub
        ''' <summary>
        ''' Informa se os atributos desta sofreram alguma alteração, e ainda não foram persistidos no banco de dados. 
        ''' </summary>
        Public Function FoiAtualizado() As Boolean
            ' True after any tracked setter received a different value since the object was
            ' created or last loaded by _consultar.
            Return _icFoiAtualizado
        End Function
        Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
            ' Later DAL calls, clones and helper objects use the new handle. Objects already
            ' cloned keep the handle they were built with.
            _BDados = BDados
        End Sub
        ''' <summary>
        ''' Consulta um objeto através de sua chave primária
        ''' </summary>
        Friend Sub _consultar()
            ' Both key parts must be non-zero before any query runs. Otherwise a plain Exception
            ' is thrown and the reader is never opened.
            If CdCliente = 0 OrElse CdPessoaUsuaria = 0 Then
                Throw New Exception("Erro na consulta da Cliente, não foi informado o código para pesquisa")
            End If
            Dim dal = FabricaDeDados.FabricarClienteDAL()
            Dim dataReader As Common.DbDataReader = Nothing
            Try
                dataReader = dal._consultar(BDados, CdCliente, CdPessoaUsuaria, "", "", "")
                ' At most one row is read. When none comes back, no property changes and the
                ' object keeps its current values, yet the dirty flag is still cleared below.
                If dataReader.Read Then
                    ' Each column follows the same rule. DBNull becomes the property's default (0,
                    ' False, String.Empty or Nothing), and any other value is converted implicitly
                    ' when the Object is assigned to the typed property. Because these assignments
                    ' go through the setters, they raise the dirty flag.
                    If dataReader.Item("Cd_CarCob") IsNot DBNull.Value Then
                        CdCarCob = dataReader.Item("Cd_CarCob")
                    Else
                        CdCarCob = 0
                    End If
                    If dataReader.Item("Cd_Cliente") IsNot DBNull.Value Then
                        ' The keys are reassigned from the row, so after a successful load they
                        ' match what is stored, including any type conversion done by the query.
                        CdCliente = dataReader.Item("Cd_Cliente")
                    Else
                        CdCliente = 0
                    End If
                    If dataReader.Item("Cd_CondPagCartaFrete") IsNot DBNull.Value Then
                        CdCondPagCartaFrete = dataReader.Item("Cd_CondPagCartaFrete")
                    Else
                        CdCondPagCartaFrete = 0
                    End If
                    If dataReader.Item("Cd_GrupoCliente") IsNot DBNull.Value Then
                        CdGrupoCliente = dataReader.Item("Cd_GrupoCliente")
                    Else
                        CdGrupoCliente = 0
                    End If
                    If dataReader.Item("Cd_Pag") IsNot DBNull.Value Then
                        CdPag = dataReader.Item("Cd_Pag")
                    Else
                        CdPag = 0
                    End If
                    If dataReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        CdPessoaUsuaria = dataReader.Item("Cd_PessoaUsuaria")
                    Else
                        CdPessoaUsuaria = 0
                    End If
                    If dataReader.Item("Ds_EMail") IsNot DBNull.Value Then
                        DsEMail = dataReader.Item("Ds_EMail")
                    Else
                        DsEMail = String.Empty
                    End If
                    If dataReader.Item("Ds_ObservacaoNfFatura") IsNot DBNull.Value Then
                        DsObservacaoNfFatura = dataReader.Item("Ds_ObservacaoNfFatura")
                    Else
                        DsObservacaoNfFatura = String.Empty
                    End If
                    If dataReader.Item("Fl_BloqAutCredito") IsNot DBNull.Value Then
                        FlBloqAutCredito = dataReader.Item("Fl_BloqAutCredito")
                    Else
                        FlBloqAutCredito = 0
                    End If
                    If dataReader.Item("Fl_CanCredito") IsNot DBNull.Value Then
                        FlCanCredito = dataReader.Item("Fl_CanCredito")
                    Else
                        FlCanCredito = 0
                    End If
                    If dataReader.Item("Fl_CarCob1") IsNot DBNull.Value Then
                        FlCarCob1 = dataReader.Item("Fl_CarCob1")
                    Else
                        FlCarCob1 = 0
                    End If
                    If dataReader.Item("Fl_CarCob2") IsNot DBNull.Value Then
                        FlCarCob2 = dataReader.Item("Fl_CarCob2")
                    Else
                        FlCarCob2 = 0
                    End If
                    If dataReader.Item("Fl_CarCob3") IsNot DBNull.Value Then
                        FlCarCob3 = dataReader.Item("Fl_CarCob3")
                    Else
                        FlCarCob3 = 0
                    End If
                    If dataReader.Item("Fl_ChequeEmissao") IsNot DBNull.Value Then
                        FlChequeEmissao = dataReader.Item("Fl_ChequeEmissao")
                    Else
                        FlChequeEmissao = 0
                    End If
                    If dataReader.Item("Fl_ChequeEmissaoPreDatado") IsNot DBNull.Value Then
                        FlChequeEmissaoPreDatado = dataReader.Item("Fl_ChequeEmissaoPreDatado")
                    Else
                        FlChequeEmissaoPreDatado = 0
                    End If
                    If dataReader.Item("Fl_ChequeTerceiro") IsNot DBNull.Value Then
                        FlChequeTerceiro = dataReader.Item("Fl_ChequeTerceiro")
                    Else
                        FlChequeTerceiro = 0
                    End If
                    If dataReader.Item("Fl_CupomAssinado") IsNot DBNull.Value Then
                        FlCupomAssinado = dataReader.Item("Fl_CupomAssinado")
                    Else
                        FlCupomAssinado = 0
                    End If
                    If dataReader.Item("Fl_DigCampoExtraCF") IsNot DBNull.Value Then
                        FlDigCampoExtraCF = dataReader.Item("Fl_DigCampoExtraCF")
                    Else
                        FlDigCampoExtraCF = 0
                    End If
                    If dataReader.Item("Fl_ProAdmCobranca") IsNot DBNull.Value Then
                        FlProAdmCobranca = dataReader.Item("Fl_ProAdmCobranca")
                    Else
                        FlProAdmCobranca = 0
                    End If
                    If dataReader.Item("Fl_SempreConsultarCheque") IsNot DBNull.Value Then
                        FlSempreConsultarCheque = dataReader.Item("Fl_SempreConsultarCheque")
                    Else
                        FlSempreConsultarCheque = 0
                    End If
                    If dataReader.Item("Ic_DestacarIcmsST") IsNot DBNull.Value Then
                        IcDestacarIcmsST = dataReader.Item("Ic_DestacarIcmsST")
                    Else
                        IcDestacarIcmsST = False
                    End If
                    If dataReader.Item("Ic_ExigirHodometroNaVenda") IsNot DBNull.Value Then
                        IcExigirHodometroNaVenda = dataReader.Item("Ic_ExigirHodometroNaVenda")
                    Else
                        IcExigirHodometroNaVenda = False
                    End If
                    If dataReader.Item("Ic_ExigirRequisicaoNaVenda") IsNot DBNull.Value Then
                        IcExigirRequisicaoNaVenda = dataReader.Item("Ic_ExigirRequisicaoNaVenda")
                    Else
                        IcExigirRequisicaoNaVenda = False
                    End If
                    If dataReader.Item("Ic_MascaraCampoExtraCF") IsNot DBNull.Value Then
                        IcMascaraCampoExtraCF = dataReader.Item("Ic_MascaraCampoExtraCF")
                    Else
                        IcMascaraCampoExtraCF = String.Empty
                    End If
                    If dataReader.Item("Ic_PermitidoCartaFrete") IsNot DBNull.Value Then
                        IcPermitidoCartaFrete = dataReader.Item("Ic_PermitidoCartaFrete")
                    Else
                        IcPermitidoCartaFrete = 0
                    End If
                    If dataReader.Item("Ic_PermitidoNegociarPrecoCartaFrete") IsNot DBNull.Value Then
                        IcPermitidoNegociarPrecoCartaFrete = dataReader.Item("Ic_PermitidoNegociarPrecoCartaFrete")
                    Else
                        IcPermitidoNegociarPrecoCartaFrete = False
                    End If
                    If dataReader.Item("Ic_PermitidoNegociarPrecoVendaAcertada") IsNot DBNull.Value Then
                        IcPermitidoNegociarPrecoVendaAcertada = dataReader.Item("Ic_PermitidoNegociarPrecoVendaAcertada")
                    Else
                        IcPermitidoNegociarPrecoVendaAcertada = False
                    End If
                    If dataReader.Item("Ic_PermitidoVale") IsNot DBNull.Value Then
                        IcPermitidoVale = dataReader.Item("Ic_PermitidoVale")
                    Else
                        IcPermitidoVale = False
                    End If
                    If dataReader.Item("Ic_RestringirVeiculo") IsNot DBNull.Value Then
                        IcRestringirVeiculo = dataReader.Item("Ic_RestringirVeiculo")
                    Else
                        IcRestringirVeiculo = False
                    End If
                    If dataReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        IcSincronizado = dataReader.Item("Ic_Sincronizado")
                    Else
                        IcSincronizado = False
                    End If
                    If dataReader.Item("Nm_EMailAtualizacao") IsNot DBNull.Value Then
                        NmEMailAtualizacao = dataReader.Item("Nm_EMailAtualizacao")
                    Else
                        NmEMailAtualizacao = String.Empty
                    End If
                    If dataReader.Item("Nm_EMailContasPagar") IsNot DBNull.Value Then
                        NmEMailContasPagar = dataReader.Item("Nm_EMailContasPagar")
                    Else
                        NmEMailContasPagar = String.Empty
                    End If
                    If dataReader.Item("Nm_InfFreAba") IsNot DBNull.Value Then
                        NmInfFreAba = dataReader.Item("Nm_InfFreAba")
                    Else
                        NmInfFreAba = String.Empty
                    End If
                    If dataReader.Item("Nm_Observacao") IsNot DBNull.Value Then
                        NmObservacao = dataReader.Item("Nm_Observacao")
                    Else
                        NmObservacao = String.Empty
                    End If
                    If dataReader.Item("Nm_RefBan1") IsNot DBNull.Value Then
                        NmRefBan1 = dataReader.Item("Nm_RefBan1")
                    Else
                        NmRefBan1 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefBan2") IsNot DBNull.Value Then
                        NmRefBan2 = dataReader.Item("Nm_RefBan2")
                    Else
                        NmRefBan2 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefBan3") IsNot DBNull.Value Then
                        NmRefBan3 = dataReader.Item("Nm_RefBan3")
                    Else
                        NmRefBan3 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefCom1") IsNot DBNull.Value Then
                        NmRefCom1 = dataReader.Item("Nm_RefCom1")
                    Else
                        NmRefCom1 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefCom2") IsNot DBNull.Value Then
                        NmRefCom2 = dataReader.Item("Nm_RefCom2")
                    Else
                        NmRefCom2 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefCom3") IsNot DBNull.Value Then
                        NmRefCom3 = dataReader.Item("Nm_RefCom3")
                    Else
                        NmRefCom3 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefPes1") IsNot DBNull.Value Then
                        NmRefPes1 = dataReader.Item("Nm_RefPes1")
                    Else
                        NmRefPes1 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefPes2") IsNot DBNull.Value Then
                        NmRefPes2 = dataReader.Item("Nm_RefPes2")
                    Else
                        NmRefPes2 = String.Empty
                    End If
                    If dataReader.Item("Nm_RefPes3") IsNot DBNull.Value Then
                        NmRefPes3 = dataReader.Item("Nm_RefPes3")
                    Else
                        NmRefPes3 = String.Empty
                    End If
                    If dataReader.Item("No_ConcederBrinde") IsNot DBNull.Value Then
                        NoConcederBrinde = dataReader.Item("No_ConcederBrinde")
                    Else
                        NoConcederBrinde = 0
                    End If
                    If dataReader.Item("No_LayOutArqImpCartoes") IsNot DBNull.Value Then
                        NoLayOutArqImpCartoes = dataReader.Item("No_LayOutArqImpCartoes")
                    Else
                        NoLayOutArqImpCartoes = 0
                    End If
                    If dataReader.Item("No_ModoRelacionarCupomNfe") IsNot DBNull.Value Then
                        NoModoRelacionarCupomNfe = dataReader.Item("No_ModoRelacionarCupomNfe")
                    Else
                        NoModoRelacionarCupomNfe = 0
                    End If
                    If dataReader.Item("No_QuandoConsiderarCondEspecialPreco") IsNot DBNull.Value Then
                        NoQuandoConsiderarCondEspecialPreco = dataReader.Item("No_QuandoConsiderarCondEspecialPreco")
                    Else
                        NoQuandoConsiderarCondEspecialPreco = 0
                    End If
                    If dataReader.Item("No_RestricaoDeVenda") IsNot DBNull.Value Then
                        NoRestricaoDeVenda = dataReader.Item("No_RestricaoDeVenda")
                    Else
                        NoRestricaoDeVenda = 0
                    End If
                    If dataReader.Item("No_SituacaoCredito") IsNot DBNull.Value Then
                        NoSituacaoCredito = dataReader.Item("No_SituacaoCredito")
                    Else
                        NoSituacaoCredito = 0
                    End If
                    If dataReader.Item("No_TipoEnvioNF") IsNot DBNull.Value Then
                        NoTipoEnvioNF = dataReader.Item("No_TipoEnvioNF")
                    Else
                        NoTipoEnvioNF = 0
                    End If
                    If dataReader.Item("No_TipoPagamento") IsNot DBNull.Value Then
                        NoTipoPagamento = dataReader.Item("No_TipoPagamento")
                    Else
                        NoTipoPagamento = 0
                    End If
                    If dataReader.Item("No_TipoPesoCalculoFrete") IsNot DBNull.Value Then
                        NoTipoPesoCalculoFrete = dataReader.Item("No_TipoPesoCalculoFrete")
                    Else
                        NoTipoPesoCalculoFrete = 0
                    End If
                    If dataReader.Item("Te_LblCampoExtraCF") IsNot DBNull.Value Then
                        TeLblCampoExtraCF = dataReader.Item("Te_LblCampoExtraCF")
                    Else
                        TeLblCampoExtraCF = String.Empty
                    End If
                    If dataReader.Item("TL_RefBan1") IsNot DBNull.Value Then
                        TLRefBan1 = dataReader.Item("TL_RefBan1")
                    Else
                        TLRefBan1 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefBan2") IsNot DBNull.Value Then
                        TlRefBan2 = dataReader.Item("Tl_RefBan2")
                    Else
                        TlRefBan2 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefBan3") IsNot DBNull.Value Then
                        TlRefBan3 = dataReader.Item("Tl_RefBan3")
                    Else
                        TlRefBan3 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefCom1") IsNot DBNull.Value Then
                        TlRefCom1 = dataReader.Item("Tl_RefCom1")
                    Else
                        TlRefCom1 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefCom2") IsNot DBNull.Value Then
                        TlRefCom2 = dataReader.Item("Tl_RefCom2")
                    Else
                        TlRefCom2 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefCom3") IsNot DBNull.Value Then
                        TlRefCom3 = dataReader.Item("Tl_RefCom3")
                    Else
                        TlRefCom3 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefPes1") IsNot DBNull.Value Then
                        TlRefPes1 = dataReader.Item("Tl_RefPes1")
                    Else
                        TlRefPes1 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefPes2") IsNot DBNull.Value Then
                        TlRefPes2 = dataReader.Item("Tl_RefPes2")
                    Else
                        TlRefPes2 = String.Empty
                    End If
                    If dataReader.Item("Tl_RefPes3") IsNot DBNull.Value Then
                        TlRefPes3 = dataReader.Item("Tl_RefPes3")
                    Else
                        TlRefPes3 = String.Empty
                    End If
                    If dataReader.Item("Tx_AcrPag") IsNot DBNull.Value Then
                        TxAcrPag = dataReader.Item("Tx_AcrPag")
                    Else
                        ' The literal 0.00 is a Double; assigning it to the Decimal property gives
                        ' 0.
                        TxAcrPag = 0.00
                    End If
                    If dataReader.Item("Tx_DesPag") IsNot DBNull.Value Then
                        TxDesPag = dataReader.Item("Tx_DesPag")
                    Else
                        TxDesPag = 0.00
                    End If
                    If dataReader.Item("Vl_Limite") IsNot DBNull.Value Then
                        VlLimite = dataReader.Item("Vl_Limite")
                    Else
                        VlLimite = 0.00
                    End If
                    If dataReader.Item("Vl_Salario") IsNot DBNull.Value Then
                        VlSalario = dataReader.Item("Vl_Salario")
                    Else
                        VlSalario = 0.00
                    End If
                    If dataReader.Item("Ds_TipoEnvioNF") IsNot DBNull.Value Then
                        DsTipoEnvioNF = dataReader.Item("Ds_TipoEnvioNF")
                    Else
                        DsTipoEnvioNF = String.Empty
                    End If
                    If dataReader.Item("Ds_SituacaoCredito") IsNot DBNull.Value Then
                        DsSituacaoCredito = dataReader.Item("Ds_SituacaoCredito")
                    Else
                        DsSituacaoCredito = String.Empty
                    End If
                    If dataReader.Item("Ds_RestricaoDeVenda") IsNot DBNull.Value Then
                        DsRestricaoDeVenda = dataReader.Item("Ds_RestricaoDeVenda")
                    Else
                        DsRestricaoDeVenda = String.Empty
                    End If
                    If dataReader.Item("Ds_LayOutArqImpCartoes") IsNot DBNull.Value Then
                        DsLayOutArqImpCartoes = dataReader.Item("Ds_LayOutArqImpCartoes")
                    Else
                        DsLayOutArqImpCartoes = String.Empty
                    End If
                    If dataReader.Item("Ds_TipoPesoCalculoFrete") IsNot DBNull.Value Then
                        DsTipoPesoCalculoFrete = dataReader.Item("Ds_TipoPesoCalculoFrete")
                    Else
                        DsTipoPesoCalculoFrete = String.Empty
                    End If
                    If dataReader.Item("Cd_Pessoa") IsNot DBNull.Value Then
                        CdPessoa = dataReader.Item("Cd_Pessoa")
                    Else
                        CdPessoa = String.Empty
                    End If
                    If dataReader.Item("Nm_Cliente") IsNot DBNull.Value Then
                        NmCliente = dataReader.Item("Nm_Cliente")
                    Else
                        NmCliente = String.Empty
                    End If
                    If dataReader.Item("Cd_CgcCpf") IsNot DBNull.Value Then
                        CdCgcCpf = dataReader.Item("Cd_CgcCpf")
                    Else
                        CdCgcCpf = String.Empty
                    End If
                    If dataReader.Item("Cd_EpCob") IsNot DBNull.Value Then
                        CdEpCob = dataReader.Item("Cd_EpCob")
                    Else
                        CdEpCob = String.Empty
                    End If
                    If dataReader.Item("Cd_Ep") IsNot DBNull.Value Then
                        CdEp = dataReader.Item("Cd_Ep")
                    Else
                        CdEp = String.Empty
                    End If
                    If dataReader.Item("Cd_IEstRg") IsNot DBNull.Value Then
                        CdIEstRg = dataReader.Item("Cd_IEstRg")
                    Else
                        CdIEstRg = String.Empty
                    End If
                    If dataReader.Item("Cd_Telefone") IsNot DBNull.Value Then
                        CdTelefone = dataReader.Item("Cd_Telefone")
                    Else
                        CdTelefone = String.Empty
                    End If
                    If dataReader.Item("No_TipoPessoa") IsNot DBNull.Value Then
                        NoTipoPessoa = dataReader.Item("No_TipoPessoa")
                    Else
                        NoTipoPessoa = String.Empty
                    End If
                    If dataReader.Item("Dt_FundNasc") IsNot DBNull.Value Then
                        DtFundNasc = dataReader.Item("Dt_FundNasc")
                    Else
                        DtFundNasc = String.Empty
                    End If
                    If dataReader.Item("Nm_Fantasia") IsNot DBNull.Value Then
                        NmFantasia = dataReader.Item("Nm_Fantasia")
                    Else
                        NmFantasia = String.Empty
                    End If
                    If dataReader.Item("Nm_Filiacao") IsNot DBNull.Value Then
                        NmFiliacao = dataReader.Item("Nm_Filiacao")
                    Else
                        NmFiliacao = String.Empty
                    End If
                    If dataReader.Item("Fl_IssRetido") IsNot DBNull.Value Then
                        FlIssRetido = dataReader.Item("Fl_IssRetido")
                    Else
                        FlIssRetido = String.Empty
                    End If
                    If dataReader.Item("No_Imovel") IsNot DBNull.Value Then
                        NoImovel = dataReader.Item("No_Imovel")
                    Else
                        NoImovel = String.Empty
                    End If
                    If dataReader.Item("Ds_ComplementoCob") IsNot DBNull.Value Then
                        DsComplementoCob = dataReader.Item("Ds_ComplementoCob")
                    Else
                        DsComplementoCob = String.Empty
                    End If
                    If dataReader.Item("No_ImovelCob") IsNot DBNull.Value Then
                        NoImovelCob = dataReader.Item("No_ImovelCob")
                    Else
                        NoImovelCob = String.Empty
                    End If
                    If dataReader.Item("Cd_Bairro") IsNot DBNull.Value Then
                        CdBairro = dataReader.Item("Cd_Bairro")
                    Else
                        CdBairro = String.Empty
                    End If
                    If dataReader.Item("Nm_LogradouroCob") IsNot DBNull.Value Then
                        NmLogradouroCob = dataReader.Item("Nm_LogradouroCob")
                    Else
                        NmLogradouroCob = String.Empty
                    End If
                    If dataReader.Item("Nm_Logradouro") IsNot DBNull.Value Then
                        NmLogradouro = dataReader.Item("Nm_Logradouro")
                    Else
                        NmLogradouro = String.Empty
                    End If
                    If dataReader.Item("Cd_BairroCob") IsNot DBNull.Value Then
                        CdBairroCob = dataReader.Item("Cd_BairroCob")
                    Else
                        CdBairroCob = String.Empty
                    End If
                    If dataReader.Item("Cd_CidadeCob") IsNot DBNull.Value Then
                        CdCidadeCob = dataReader.Item("Cd_CidadeCob")
                    Else
                        CdCidadeCob = String.Empty
                    End If
                    If dataReader.Item("Cd_UfCob") IsNot DBNull.Value Then
                        CdUfCob = dataReader.Item("Cd_UfCob")
                    Else
                        CdUfCob = String.Empty
                    End If
                    If dataReader.Item("Cd_UF") IsNot DBNull.Value Then
                        CdUF = dataReader.Item("Cd_UF")
                    Else
                        CdUF = String.Empty
                    End If
                    If dataReader.Item("Cd_Cidade") IsNot DBNull.Value Then
                        CdCidade = dataReader.Item("Cd_Cidade")
                    Else
                        CdCidade = String.Empty
                    End If
                    If dataReader.Item("Dt_Inclusao") IsNot DBNull.Value Then
                        DtInclusao = dataReader.Item("Dt_Inclusao")
                    Else
                        DtInclusao = String.Empty
                    End If
                    If dataReader.Item("Cd_IMunicipal") IsNot DBNull.Value Then
                        CdIMunicipal = dataReader.Item("Cd_IMunicipal")
                    Else
                        CdIMunicipal = String.Empty
                    End If
                    If dataReader.Item("Ds_Complemento") IsNot DBNull.Value Then
                        DsComplemento = dataReader.Item("Ds_Complemento")
                    Else
                        DsComplemento = String.Empty
                    End If
                    If dataReader.Item("No_ChecksumPAF") IsNot DBNull.Value Then
                        NoChecksumPAF = dataReader.Item("No_ChecksumPAF")
                    Else
                        NoChecksumPAF = String.Empty
                    End If
                    If dataReader.Item("Nm_GrupoCliente") IsNot DBNull.Value Then
                        NmGrupoCliente = dataReader.Item("Nm_GrupoCliente")
                    Else
                        NmGrupoCliente = String.Empty
                    End If
                    If dataReader.Item("Ds_SiglaUF") IsNot DBNull.Value Then
                        DsSiglaUF = dataReader.Item("Ds_SiglaUF")
                    Else
                        DsSiglaUF = String.Empty
                    End If
                    If dataReader.Item("Ds_SiglaUFCob") IsNot DBNull.Value Then
                        DsSiglaUFCob = dataReader.Item("Ds_SiglaUFCob")
                    Else
                        DsSiglaUFCob = String.Empty
                    End If
                    If dataReader.Item("Nm_Cidade") IsNot DBNull.Value Then
                        NmCidade = dataReader.Item("Nm_Cidade")
                    Else
                        NmCidade = String.Empty
                    End If
                    If dataReader.Item("Nm_CidadeCob") IsNot DBNull.Value Then
                        NmCidadeCob = dataReader.Item("Nm_CidadeCob")
                    Else
                        NmCidadeCob = String.Empty
                    End If
                    If dataReader.Item("Nm_Bairro") IsNot DBNull.Value Then
                        NmBairro = dataReader.Item("Nm_Bairro")
                    Else
                        NmBairro = String.Empty
                    End If
                    If dataReader.Item("Nm_BairroCob") IsNot DBNull.Value Then
                        NmBairroCob = dataReader.Item("Nm_BairroCob")
                    Else
                        NmBairroCob = String.Empty
                    End If
                    If dataReader.Item("Cd_TipoLogradouroCob") IsNot DBNull.Value Then
                        CdTipoLogradouroCob = dataReader.Item("Cd_TipoLogradouroCob")
                    Else
                        CdTipoLogradouroCob = String.Empty
                    End If
                    If dataReader.Item("Cd_TipoLogradouro") IsNot DBNull.Value Then
                        CdTipoLogradouro = dataReader.Item("Cd_TipoLogradouro")
                    Else
                        CdTipoLogradouro = String.Empty
                    End If
                    ' These accumulated amounts are set through the properties declared further
                    ' down, in Propriedades Internas. They also belong to what _objetoEIgual
                    ' compares.
                    If dataReader.Item("Vl_AcumuloChequeEmitente") IsNot DBNull.Value Then
                        VlAcumuloChequeEmitente = dataReader.Item("Vl_AcumuloChequeEmitente")
                    Else
                        VlAcumuloChequeEmitente = 0.00
                    End If
                    If dataReader.Item("Ds_Observacao") IsNot DBNull.Value Then
                        DsObservacao = dataReader.Item("Ds_Observacao")
                    Else
                        DsObservacao = String.Empty
                    End If
                    If dataReader.Item("Vl_AcumulosChequeTerceiro") IsNot DBNull.Value Then
                        VlAcumulosChequeTerceiro = dataReader.Item("Vl_AcumulosChequeTerceiro")
                    Else
                        VlAcumulosChequeTerceiro = 0.00
                    End If
                    If dataReader.Item("Vl_AcumulosAFaturarCartaFrete") IsNot DBNull.Value Then
                        VlAcumulosAFaturarCartaFrete = dataReader.Item("Vl_AcumulosAFaturarCartaFrete")
                    Else
                        VlAcumulosAFaturarCartaFrete = 0.00
                    End If
                    If dataReader.Item("Vl_AcumulosFaturados") IsNot DBNull.Value Then
                        VlAcumulosFaturados = dataReader.Item("Vl_AcumulosFaturados")
                    Else
                        VlAcumulosFaturados = 0.00
                    End If
                    If dataReader.Item("Vl_AcumulosAFaturar") IsNot DBNull.Value Then
                        VlAcumulosAFaturar = dataReader.Item("Vl_AcumulosAFaturar")
                    Else
                        VlAcumulosAFaturar = 0.00
                    End If
                    If dataReader.Item("Vl_TotalAdiantamento") IsNot DBNull.Value Then
                        VlTotalAdiantamento = dataReader.Item("Vl_TotalAdiantamento")
                    Else
                        VlTotalAdiantamento = 0.00
                    End If
                    If dataReader.Item("Vl_AcumulosVales") IsNot DBNull.Value Then
                        VlAcumulosVales = dataReader.Item("Vl_AcumulosVales")
                    Else
                        VlAcumulosVales = 0.00
                    End If
                    If dataReader.Item("Ds_PontoDeReferencia") IsNot DBNull.Value Then
                        DsPontoDeReferencia = dataReader.Item("Ds_PontoDeReferencia")
                    Else
                        DsPontoDeReferencia = String.Empty
                    End If
                    If dataReader.Item("Nm_ApelidoPortalCliente") IsNot DBNull.Value Then
                        NmApelidoPortalCliente = dataReader.Item("Nm_ApelidoPortalCliente")
                    Else
                        NmApelidoPortalCliente = String.Empty
                    End If
                    If dataReader.Item("Ic_MostrarLimiteDisponivelNaNfce") IsNot DBNull.Value Then
                        IcMostrarLimiteDisponivelNaNfce = dataReader.Item("Ic_MostrarLimiteDisponivelNaNfce")
                    Else
                        IcMostrarLimiteDisponivelNaNfce = False
                    End If
                    If dataReader.Item("Ic_GerarBoletoNoFaturamento") IsNot DBNull.Value Then
                        IcGerarBoletoNoFaturamento = dataReader.Item("Ic_GerarBoletoNoFaturamento")
                    Else
                        IcGerarBoletoNoFaturamento = False
                    End If
                    If dataReader.Item("Im_Pessoa") IsNot DBNull.Value Then
                        ' The column value arrives as an Object and is assigned to the Byte array
                        ' property. Because the setter compares references, a fresh array marks a
                        ' change here.
                        ImPessoa = dataReader.Item("Im_Pessoa")
                    Else
                        ImPessoa = Nothing
                    End If
                    If dataReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        ' Loaded last among the columns. _validar compares this value with the
                        ' stored checksum when the object is altered.
                        NoCheckSum = dataReader.Item("No_CheckSum")
                    Else
                        NoCheckSum = 0
                    End If
                End If
                ' Clearing the flag here makes a freshly loaded object report no pending changes.
                ' This also happens when no row was found.
                _icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
                ' Closes the reader both on success and on any failure above, including Read
                ' errors and conversion errors from the assignments.
                If dataReader IsNot Nothing Then dataReader.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Excuta uma gravação de um objeto em banco de dados. Id for 0 chama inclusão, do contrario chama alteração. 
        ''' </summary>
        Friend Sub _salvar()
            Try
                ' An explicit edit mode wins. Only when NoEdicaoObjeto is neither Inclusao nor
                ' Alteracao does the existence test on the two keys decide the path.
                If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                    _incluir()
                ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                    _alterar()
                Else
                    Dim dal = FabricaDeDados.FabricarClienteDAL()
                    ' In this fallback path _validar skips the checksum test, because that test
                    ' depends on NoEdicaoObjeto being Alteracao.
                    If dal._existe(BDados, CdCliente, CdPessoaUsuaria) Then
                        _alterar()
                    Else
                        _incluir()
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        '''Executa a inclusão do objeto 
        ''' </summary>
        Friend Function _incluir() As Integer
            Try
                Dim dal = FabricaDeDados.FabricarClienteDAL()
                ' The client code is derived from the person code; for example, CdPessoa "125"
                ' gives CdCliente 125. Any CdCliente the caller set is replaced.
                CdCliente = CInt(CdPessoa)
                ' Only when the derived code is 0 does the DAL issue a new identifier.
                If CdCliente = 0 Then
                    CdCliente = _consultarIdentificadorCliente(dal)
                End If
                ' Validation runs after the code is settled, so the rule requiring CdCliente is
                ' met by the derived or issued value.
                _validar()
                ' During synchronisation the person row is not written at all; only the client row
                ' is inserted below.
                If Not IcSincronizando Then
                    ' A person code of 0 always leads to a person insert. A non-zero code updates
                    ' the person row when it already exists and inserts it otherwise.
                    If CdPessoa = 0 Then
                        dal._incluirPessoa(BDados, Me)
                    Else
                        If dal._existePessoa(BDados, CdPessoa) Then
                            dal._alterarPessoa(BDados, Me)
                        Else
                            dal._incluirPessoa(BDados, Me)
                        End If
                    End If
                End If
                ' The client row is written last, after the person data, whichever person path
                ' ran.
                dal._incluir(BDados, Me)
            Catch ex As Exception
                Throw ex
            End Try
            ' Returns the code actually used, which a caller needs when the DAL issued it.
            Return CdCliente
        End Function
        ''' <summary>
        ''' Executa a alteração do objeto no banco de dados. 
        ''' </summary>
        Friend Function _alterar() As Integer
            Try
                ' Validation comes before the change test, so an invalid object raises
                ' ErroValidacaoException even when nothing differs from the stored row.
                _validar()
                Dim dal = FabricaDeDados.FabricarClienteDAL()
                ' When the stored row equals this object, both writes are skipped. Exit Function
                ' then returns the Integer default 0 instead of CdCliente.
                If Not _registroFoiAlterado() Then
                    Exit Function
                End If
                ' Person data is written before client data, the same order _incluir uses.
                dal._alterarPessoa(BDados, Me)
                dal._alterar(BDados, Me)
            Catch ex As Exception
                Throw ex
            End Try
            Return CdCliente
        End Function
        ''' <summary>
        ''' Executa uma exclusão do objeto em banco de dados 
        ''' </summary>
        Friend Sub _excluir()
            Try
                Dim dal = FabricaDeDados.FabricarClienteDAL()
                ' Deletes by the two key values only. No validation, checksum or existence test
                ' runs first.
                dal._excluir(BDados, CdCliente, CdPessoaUsuaria)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        Friend Function _registroFoiAlterado() As Boolean
            ' Copies this object so the keys carry over, reloads the copy from the database, then
            ' compares the two. True means at least one compared field differs from what is
            ' stored. This costs one extra query for every alteration.
            Dim itemAntigo As ClienteBO = _clonarObjeto()
            itemAntigo._consultar()
            Return Not _objetoEIgual(itemAntigo)
        End Function
        Friend Function _clonarObjeto() As ClienteBO
            ' The copy uses the same BDados and is filled through the setters, so its dirty flag
            ' ends up raised. It carries the keys that _consultar needs to find the row.
            Dim ClienteBONovo As New ClienteBO(BDados)
            With ClienteBONovo
                .CdCarCob = CdCarCob
                .CdCliente = CdCliente
                .CdCondPagCartaFrete = CdCondPagCartaFrete
                .CdGrupoCliente = CdGrupoCliente
                .CdPag = CdPag
                .CdPessoaUsuaria = CdPessoaUsuaria
                .DsEMail = DsEMail
                .DsObservacaoNfFatura = DsObservacaoNfFatura
                .FlBloqAutCredito = FlBloqAutCredito
                .FlCanCredito = FlCanCredito
                .FlCarCob1 = FlCarCob1
                .FlCarCob2 = FlCarCob2
                .FlCarCob3 = FlCarCob3
                .FlChequeEmissao = FlChequeEmissao
                .FlChequeEmissaoPreDatado = FlChequeEmissaoPreDatado
                .FlChequeTerceiro = FlChequeTerceiro
                .FlCupomAssinado = FlCupomAssinado
                .FlDigCampoExtraCF = FlDigCampoExtraCF
                .FlProAdmCobranca = FlProAdmCobranca
                .FlSempreConsultarCheque = FlSempreConsultarCheque
                .IcDestacarIcmsST = IcDestacarIcmsST
                .IcExigirHodometroNaVenda = IcExigirHodometroNaVenda
                .IcExigirRequisicaoNaVenda = IcExigirRequisicaoNaVenda
                .IcMascaraCampoExtraCF = IcMascaraCampoExtraCF
                .IcPermitidoCartaFrete = IcPermitidoCartaFrete
                .IcPermitidoNegociarPrecoCartaFrete = IcPermitidoNegociarPrecoCartaFrete
                .IcPermitidoNegociarPrecoVendaAcertada = IcPermitidoNegociarPrecoVendaAcertada
                .IcPermitidoVale = IcPermitidoVale
                .IcRestringirVeiculo = IcRestringirVeiculo
                .IcSincronizado = IcSincronizado
                .NmEMailAtualizacao = NmEMailAtualizacao
                .NmEMailContasPagar = NmEMailContasPagar
                .NmInfFreAba = NmInfFreAba
                .NmObservacao = NmObservacao
                .NmRefBan1 = NmRefBan1
                .NmRefBan2 = NmRefBan2
                .NmRefBan3 = NmRefBan3
                .NmRefCom1 = NmRefCom1
                .NmRefCom2 = NmRefCom2
                .NmRefCom3 = NmRefCom3
                .NmRefPes1 = NmRefPes1
                .NmRefPes2 = NmRefPes2
                .NmRefPes3 = NmRefPes3
                .NoConcederBrinde = NoConcederBrinde
                .NoLayOutArqImpCartoes = NoLayOutArqImpCartoes
                .NoModoRelacionarCupomNfe = NoModoRelacionarCupomNfe
                .NoQuandoConsiderarCondEspecialPreco = NoQuandoConsiderarCondEspecialPreco
                .NoRestricaoDeVenda = NoRestricaoDeVenda
                .NoSituacaoCredito = NoSituacaoCredito
                .NoTipoEnvioNF = NoTipoEnvioNF
                .NoTipoPagamento = NoTipoPagamento
                .NoTipoPesoCalculoFrete = NoTipoPesoCalculoFrete
                .TeLblCampoExtraCF = TeLblCampoExtraCF
                .TLRefBan1 = TLRefBan1
                .TlRefBan2 = TlRefBan2
                .TlRefBan3 = TlRefBan3
                .TlRefCom1 = TlRefCom1
                .TlRefCom2 = TlRefCom2
                .TlRefCom3 = TlRefCom3
                .TlRefPes1 = TlRefPes1
                .TlRefPes2 = TlRefPes2
                .TlRefPes3 = TlRefPes3
                .TxAcrPag = TxAcrPag
                .TxDesPag = TxDesPag
                .VlLimite = VlLimite
                .VlSalario = VlSalario
                .VlAcumuloChequeEmitente = VlAcumuloChequeEmitente
                .DsObservacao = DsObservacao
                .VlAcumulosChequeTerceiro = VlAcumulosChequeTerceiro
                .VlAcumulosAFaturarCartaFrete = VlAcumulosAFaturarCartaFrete
                .VlAcumulosFaturados = VlAcumulosFaturados
                .VlTotalAdiantamento = VlTotalAdiantamento
                .VlAcumulosVales = VlAcumulosVales
                .IcMostrarLimiteDisponivelNaNfce = IcMostrarLimiteDisponivelNaNfce
                .CdBairro = CdBairro
                .CdBairroCob = CdBairroCob
                .CdCgcCpf = CdCgcCpf
                .CdCidade = CdCidade
                .CdCidadeCob = CdCidadeCob
                .CdEp = CdEp
                .CdEpCob = CdEpCob
                .CdIEstRg = CdIEstRg
                .CdTelefone = CdTelefone
                .CdTipoLogradouro = CdTipoLogradouro
                .CdTipoLogradouroCob = CdTipoLogradouroCob
                .CdUF = CdUF
                .CdUfCob = CdUfCob
                .DsComplemento = DsComplemento
                .DsComplementoCob = DsComplementoCob
                .DtFundNasc = DtFundNasc
                .DtInclusao = DtInclusao
                .NmFantasia = NmFantasia
                .NmFiliacao = NmFiliacao
                .NmLogradouro = NmLogradouro
                .NmLogradouroCob = NmLogradouroCob
                .NoImovel = NoImovel
                .NoImovelCob = NoImovelCob
                .DsPontoDeReferencia = DsPontoDeReferencia
                .NmApelidoPortalCliente = NmApelidoPortalCliente
                .IcGerarBoletoNoFaturamento = IcGerarBoletoNoFaturamento
                ' The image array is shared, not copied, so the clone and this object refer to the
                ' same bytes.
                .ImPessoa = ImPessoa
            End With
            Return ClienteBONovo
        End Function
        Friend Function _objetoEIgual(ByVal ClienteBO As ClienteBO) As Boolean
            ' compara os atributos das duas classes
            With ClienteBO
                ' Compares field by field and returns False at the first difference. String fields
                ' use VB comparison, so Nothing and an empty string count as equal.
                If .CdCarCob <> CdCarCob Then Return False
                If .DtFundNasc <> DtFundNasc Then Return False
                ' NmPessoa takes part in the comparison although _consultar never reads it, so a
                ' reloaded copy keeps the value it received from the clone step.
                If .NmPessoa <> NmPessoa Then Return False
                If .NmFantasia <> NmFantasia Then Return False
                If .NmFiliacao <> NmFiliacao Then Return False
                If .NmCidade <> NmCidade Then Return False
                If .NmCidadeCob <> NmCidadeCob Then Return False
                If .NmBairro <> NmBairro Then Return False
                If .NmBairroCob <> NmBairroCob Then Return False
                If .NmLogradouro <> NmLogradouro Then Return False
                If .NmLogradouroCob <> NmLogradouroCob Then Return False
                If .CdCliente <> CdCliente Then Return False
                If .CdCondPagCartaFrete <> CdCondPagCartaFrete Then Return False
                If .CdGrupoCliente <> CdGrupoCliente Then Return False
                If .CdPag <> CdPag Then Return False
                If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
                If .DsEMail <> DsEMail Then Return False
                If .DsObservacaoNfFatura <> DsObservacaoNfFatura Then Return False
                If .FlBloqAutCredito <> FlBloqAutCredito Then Return False
                If .FlCanCredito <> FlCanCredito Then Return False
                If .FlCarCob1 <> FlCarCob1 Then Return False
                If .FlCarCob2 <> FlCarCob2 Then Return False
                If .FlCarCob3 <> FlCarCob3 Then Return False
                If .FlChequeEmissao <> FlChequeEmissao Then Return False
                If .FlChequeEmissaoPreDatado <> FlChequeEmissaoPreDatado Then Return False
                If .FlChequeTerceiro <> FlChequeTerceiro Then Return False
                If .FlCupomAssinado <> FlCupomAssinado Then Return False
                If .FlDigCampoExtraCF <> FlDigCampoExtraCF Then Return False
                If .FlProAdmCobranca <> FlProAdmCobranca Then Return False
                If .FlSempreConsultarCheque <> FlSempreConsultarCheque Then Return False
                If .IcDestacarIcmsST <> IcDestacarIcmsST Then Return False
                If .IcExigirHodometroNaVenda <> IcExigirHodometroNaVenda Then Return False
                If .IcExigirRequisicaoNaVenda <> IcExigirRequisicaoNaVenda Then Return False
                If .IcMascaraCampoExtraCF <> IcMascaraCampoExtraCF Then Return False
                If .IcPermitidoCartaFrete <> IcPermitidoCartaFrete Then Return False
                If .IcPermitidoNegociarPrecoCartaFrete <> IcPermitidoNegociarPrecoCartaFrete Then Return False
                If .IcPermitidoNegociarPrecoVendaAcertada <> IcPermitidoNegociarPrecoVendaAcertada Then Return False
                If .IcPermitidoVale <> IcPermitidoVale Then Return False
                If .IcRestringirVeiculo <> IcRestringirVeiculo Then Return False
                If .IcSincronizado <> IcSincronizado Then Return False
                If .NmEMailAtualizacao <> NmEMailAtualizacao Then Return False
                If .NmEMailContasPagar <> NmEMailContasPagar Then Return False
                If .NmInfFreAba <> NmInfFreAba Then Return False
                If .NmObservacao <> NmObservacao Then Return False
                If .NmRefBan1 <> NmRefBan1 Then Return False
                If .NmRefBan2 <> NmRefBan2 Then Return False
                If .NmRefBan3 <> NmRefBan3 Then Return False
                If .NmRefCom1 <> NmRefCom1 Then Return False
                If .NmRefCom2 <> NmRefCom2 Then Return False
                If .NmRefCom3 <> NmRefCom3 Then Return False
                If .NmRefPes1 <> NmRefPes1 Then Return False
                If .NmRefPes2 <> NmRefPes2 Then Return False
                If .NmRefPes3 <> NmRefPes3 Then Return False
                If .NoConcederBrinde <> NoConcederBrinde Then Return False
                If .NoLayOutArqImpCartoes <> NoLayOutArqImpCartoes Then Return False
                If .NoModoRelacionarCupomNfe <> NoModoRelacionarCupomNfe Then Return False
                If .NoQuandoConsiderarCondEspecialPreco <> NoQuandoConsiderarCondEspecialPreco Then Return False
                If .NoRestricaoDeVenda <> NoRestricaoDeVenda Then Return False
                If .NoSituacaoCredito <> NoSituacaoCredito Then Return False
                If .NoTipoEnvioNF <> NoTipoEnvioNF Then Return False
                If .NoTipoPagamento <> NoTipoPagamento Then Return False
                If .NoTipoPesoCalculoFrete <> NoTipoPesoCalculoFrete Then Return False
                If .TeLblCampoExtraCF <> TeLblCampoExtraCF Then Return False
                If .TLRefBan1 <> TLRefBan1 Then Return False
                If .TlRefBan2 <> TlRefBan2 Then Return False
                If .TlRefBan3 <> TlRefBan3 Then Return False
                If .TlRefCom1 <> TlRefCom1 Then Return False
                If .TlRefCom2 <> TlRefCom2 Then Return False
                If .TlRefCom3 <> TlRefCom3 Then Return False
                If .TlRefPes1 <> TlRefPes1 Then Return False
                If .TlRefPes2 <> TlRefPes2 Then Return False
                If .TlRefPes3 <> TlRefPes3 Then Return False
                If .TxAcrPag <> TxAcrPag Then Return False
                If .TxDesPag <> TxDesPag Then Return False
                If .VlLimite <> VlLimite Then Return False
                If .VlSalario <> VlSalario Then Return False
                If .VlAcumuloChequeEmitente <> VlAcumuloChequeEmitente Then Return False
                If .DsObservacao <> DsObservacao Then Return False
                If .VlAcumulosChequeTerceiro <> VlAcumulosChequeTerceiro Then Return False
                If .VlAcumulosAFaturarCartaFrete <> VlAcumulosAFaturarCartaFrete Then Return False
                If .VlAcumulosFaturados <> VlAcumulosFaturados Then Return False
                If .VlTotalAdiantamento <> VlTotalAdiantamento Then Return False
                If .VlAcumulosVales <> VlAcumulosVales Then Return False
                If .NmApelidoPortalCliente <> NmApelidoPortalCliente Then Return False
                If .CdBairro <> CdBairro Then Return False
                If .CdBairroCob <> CdBairroCob Then Return False
                If .CdCgcCpf <> CdCgcCpf Then Return False
                If .CdCidade <> CdCidade Then Return False
                If .CdCidadeCob <> CdCidadeCob Then Return False
                If .CdEp <> CdEp Then Return False
                If .CdEpCob <> CdEpCob Then Return False
                If .CdIEstRg <> CdIEstRg Then Return False
                If .CdTelefone <> CdTelefone Then Return False
                If .CdTipoLogradouro <> CdTipoLogradouro Then Return False
                If .CdTipoLogradouroCob <> CdTipoLogradouroCob Then Return False
                If .CdUF <> CdUF Then Return False
                If .CdUfCob <> CdUfCob Then Return False
                If .DsComplemento <> DsComplemento Then Return False
                If .DsComplementoCob <> DsComplementoCob Then Return False
                If .DtFundNasc <> DtFundNasc Then Return False
                If .DtInclusao <> DtInclusao Then Return False
                If .NmFantasia <> NmFantasia Then Return False
                If .NmFiliacao <> NmFiliacao Then Return False
                If .NmLogradouro <> NmLogradouro Then Return False
                If .NmLogradouroCob <> NmLogradouroCob Then Return False
                If .NoImovel <> NoImovel Then Return False
                If .NoImovelCob <> NoImovelCob Then Return False
                If .DsPontoDeReferencia <> DsPontoDeReferencia Then Return False
                If .IcMostrarLimiteDisponivelNaNfce <> IcMostrarLimiteDisponivelNaNfce Then Return False
                If .IcGerarBoletoNoFaturamento <> IcGerarBoletoNoFaturamento Then Return False
                ' ReferenceEquals treats the images as equal only when both point to the same
                ' array or both are Nothing.
                If Not ReferenceEquals(.ImPessoa, ImPessoa) Then Return False
            End With
            Return True ' caso todas as informações forem iguais, retorna True
        End Function
#End Region
#Region "Operadores"
#End Region
#Region "Implementação de Métodos da Interfase"
#End Region
#Region "Pesquisar Id"
        Private Function _consultarIdentificadorCliente(ByRef dal As IClienteDAL) As Integer
            ' Called by _incluir only when the code derived from CdPessoa is 0. It reuses the DAL
            ' instance _incluir already built rather than creating another.
            Return dal._consultarIdentificador(BDados)
        End Function
#End Region
#Region "Propriedades Internas"
        ''' <summary>
        ''' Not filled by _consultar; its value comes only from callers. _objetoEIgual compares it.
        ''' </summary>
        Public Property NmPessoa As String
            Get
                Return _nmPessoa
            End Get
            Set(ByVal value As String)
                If _nmPessoa <> value Then
                    _nmPessoa = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' Filled by _consultar from Nm_BairroCob and included in the comparison made by
        ''' _objetoEIgual.
        ''' </summary>
        Public Property NmBairroCob As String
            Get
                Return _nmBairroCob
            End Get
            Set(ByVal value As String)
                If _nmBairroCob <> value Then
                    _nmBairroCob = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property DsTipoPessoa As String
            Get
                Return _dsTipoPessoa
            End Get
            Set(ByVal value As String)
                ' Plain setter with no change test. In this class the value is never loaded,
                ' cloned or compared.
                _dsTipoPessoa = value
            End Set
        End Property
        ''' <summary>
        ''' Like the other accumulated amounts, this one is tracked, loaded by _consultar, copied by
        ''' _clonarObjeto and compared by _objetoEIgual.
        ''' </summary>
        Public Property VlAcumuloChequeEmitente As Decimal
            Get
                Return _vlAcumuloChequeEmitente
            End Get
            Set(ByVal value As Decimal)
                If _vlAcumuloChequeEmitente <> value Then
                    _vlAcumuloChequeEmitente = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property VlAcumulosChequeTerceiro As Decimal
            Get
                Return _vlAcumulosChequeTerceiro
            End Get
            Set(ByVal value As Decimal)
                If _vlAcumulosChequeTerceiro <> value Then
                    _vlAcumulosChequeTerceiro = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property VlAcumulosAFaturarCartaFrete As Decimal
            Get
                Return _vlAcumulosAFaturarCartaFrete
            End Get
            Set(ByVal value As Decimal)
                If _vlAcumulosAFaturarCartaFrete <> value Then
                    _vlAcumulosAFaturarCartaFrete = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property VlAcumulosFaturados As Decimal
            Get
                Return _vlAcumulosFaturados
            End Get
            Set(ByVal value As Decimal)
                If _vlAcumulosFaturados <> value Then
                    _vlAcumulosFaturados = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property VlAcumulosAFaturar As Decimal
            Get
                Return _vlAcumulosAFaturar
            End Get
            Set(ByVal value As Decimal)
                If _vlAcumulosAFaturar <> value Then
                    _vlAcumulosAFaturar = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property VlTotalAdiantamento As Decimal
            Get
                Return _vlTotalAdiantamento
            End Get
            Set(ByVal value As Decimal)
                If _vlTotalAdiantamento <> value Then
                    _vlTotalAdiantamento = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
        Public Property VlAcumulosVales As Decimal
            Get
                Return _vlAcumulosVales
            End Get
            Set(ByVal value As Decimal)
                If _vlAcumulosVales <> value Then
                    _vlAcumulosVales = value
                    _icFoiAtualizado = True
                End If
            End Set
        End Property
#End Region
#Region "Métodos Internos"
        Private Sub _validar()
            ' Every failure is added to listaDeErros, and one exception is thrown at the end. The
            ' caller therefore receives all messages at once, each keyed by field name.
            Dim dal = FabricaDeDados.FabricarClienteDAL()
            Dim listaDeErros As New List(Of ExceptionValidacaoVO)
            Dim teveErro As Boolean = False
            ' Synchronisation skips every rule, including the checksum test. The DAL object exists
            ' by this point, but no query has run yet.
            If IcSincronizando Then Exit Sub
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                ' Concurrency check: the stored checksum must equal the NoCheckSum read by
                ' _consultar. For example, if the object was loaded with 17 and the store now
                ' holds 18, an error is recorded and the caller must reload before altering.
                If dal._obterNoCheckSum(BDados, CdCliente, CdPessoaUsuaria) <> NoCheckSum Then
                    listaDeErros.Add(New ExceptionValidacaoVO("CdCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    teveErro = True
                End If
            End If
            If CdPessoaUsuaria = 0 Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
                teveErro = True
            End If
            ' On insert, _incluir has already filled this, so in practice the rule matters for
            ' alterations and for direct _alterar calls.
            If CdCliente = 0 Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório CdCliente"))
                teveErro = True
            End If
            If NmCliente = String.Empty Then
                listaDeErros.Add(New ExceptionValidacaoVO("NmCliente", "Obrigatório NmCliente"))
                teveErro = True
            End If
            If NoTipoEnvioNF = 0 Then
                listaDeErros.Add(New ExceptionValidacaoVO("NoTipoEnvioNF", "Obrigatório NoTipoEnvioNF"))
                teveErro = True
            End If
            If NoSituacaoCredito = 0 Then
                listaDeErros.Add(New ExceptionValidacaoVO("NoSituacaoCredito", "Obrigatório NoSituacaoCredito"))
                teveErro = True
            End If
            If NoTipoPagamento = 0 Then
                listaDeErros.Add(New ExceptionValidacaoVO("NoTipoPagamento", "Obrigatório NoTipoPagamento"))
                teveErro = True
            End If
            ' Type 4 skips the rules for UF, city, street type, street name and district, but the
            ' postal code rule below still applies to it.
            If CdUF = 0 AndAlso NoTipoPessoa <> 4 Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdUf", "Obrigatório CdUf"))
                teveErro = True
            End If
            If CdCidade = 0 AndAlso NoTipoPessoa <> 4 Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdCidade", "Obrigatório CdCidade"))
                teveErro = True
            End If
            If CdTipoLogradouro = 0 AndAlso NoTipoPessoa <> 4 Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdTipoLogradouro", "Obrigatório CdTipoLogradouro"))
                teveErro = True
            End If
            If NmLogradouro = String.Empty AndAlso NoTipoPessoa <> 4 Then
                listaDeErros.Add(New ExceptionValidacaoVO("NmLogradouro", "Obrigatório NmLogradouro"))
                teveErro = True
            End If
            If CdBairro = 0 AndAlso NoTipoPessoa <> 4 Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdBairro", "Obrigatório CdBairro"))
                teveErro = True
            End If
            If CdEp = String.Empty Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdEp", "Obrigatório CdEp"))
                teveErro = True
            End If
            ' A zero person type skips every document and registration check and records a single
            ' required error instead.
            If NoTipoPessoa <> 0 Then
                ' Types 1 and 3 go through the CPF checks and type 2 through the CNPJ checks.
                ' Other non-zero types, such as 4, reach neither branch.
                If NoTipoPessoa = 1 Or NoTipoPessoa = 3 Then
                    If ValidarCampo.RetirarMarcadores(CdCgcCpf) IsNot String.Empty Then
                        If Not Validador.CPF.Validar(CdCgcCpf) Then
                            listaDeErros.Add(New ExceptionValidacaoVO("CdCgcCpf", "CPF Inválido"))
                            teveErro = True
                        End If
                    Else
                        If CdCgcCpf Is Nothing Or ValidarCampo.RetirarMarcadores(CdCgcCpf) Is String.Empty Then
                            listaDeErros.Add(New ExceptionValidacaoVO("CdCgcCpf", "Obrigatório informar o CPF"))
                            teveErro = True
                        End If
                    End If
                ElseIf NoTipoPessoa = 2 Then
                    If ValidarCampo.RetirarMarcadores(CdCgcCpf) IsNot String.Empty Then
                        If Not Validador.CNPJ.Validar(CdCgcCpf) Then
                            listaDeErros.Add(New ExceptionValidacaoVO("CdCgcCpf", "CNPJ Inválido"))
                            teveErro = True
                        End If
                    Else
                        If CdCgcCpf Is Nothing Or ValidarCampo.RetirarMarcadores(CdCgcCpf) Is String.Empty Then
                            listaDeErros.Add(New ExceptionValidacaoVO("CdCgcCpf", "Obrigatório informar o CNPJ"))
                            teveErro = True
                        End If
                    End If
                End If
                ' The state registration is examined only when one was entered. An empty value
                ' passes for every type.
                If CdIEstRg <> String.Empty Then
                    If CdUF <> String.Empty Then
                        ' Only types 2 and 3 have the registration checked against the UF. Type 1
                        ' passes with any value, as long as a UF is present.
                        If NoTipoPessoa = 2 OrElse NoTipoPessoa = 3 Then
                            If Not Validador.InscricaoEstadual.ChecaInscrEstadual(CdUF, CdIEstRg) Then
                                listaDeErros.Add(New ExceptionValidacaoVO("CdIEstRg", "IE inválido"))
                                teveErro = True
                            End If
                        End If
                    Else
                        listaDeErros.Add(New ExceptionValidacaoVO("CdIEstRg", "Quando for informado IE tem informar o UF"))
                        teveErro = True
                    End If
                End If
            Else
                listaDeErros.Add(New ExceptionValidacaoVO("NoTipoPessoa", "Obrigatório"))
                teveErro = True
            End If
            If NmEMailContasPagar <> String.Empty Then
                Dim vetor() = NmEMailContasPagar.Split(";"c)
                ' A trailing semicolon leaves an empty last part, which is still sent to the
                ' validator. Each rejected part adds its own entry under NmEMailContasPagar.
                For i As Integer = 0 To vetor.Count - 1
                    If Not Validador.EMail.Validar(vetor(i).Trim) Then
                        listaDeErros.Add(New ExceptionValidacaoVO("NmEMailContasPagar", "E-mail Inválido"))
                        teveErro = True
                    End If
                Next
            End If
            If DsEMail <> String.Empty Then
                ' Same splitting rule as for NmEMailContasPagar: each trimmed part is validated
                ' separately, and each rejection adds its own DsEMail entry.
                Dim vetor() = DsEMail.Split(";"c)
                For i As Integer = 0 To vetor.Count - 1
                    If Not Validador.EMail.Validar(vetor(i).Trim) Then
                        listaDeErros.Add(New ExceptionValidacaoVO("DsEMail", "E-mail Inválido"))
                        teveErro = True
                    End If
                Next
            End If
            ' Integer.Parse goes through the Byte's string form, so a stored 1 gives 1. Any other
            ' value skips these three requirements.
            If Integer.Parse(FlCupomAssinado) = 1 Then
                If CdGrupoCliente = 0 Then
                    listaDeErros.Add(New ExceptionValidacaoVO("CdGrupoCliente", "Quando a opção 'Permitido CF Assinado' estiver marcado é obrigatório informar o Grupo Cliente"))
                    teveErro = True
                End If
                If CdCarCob = 0 Then
                    listaDeErros.Add(New ExceptionValidacaoVO("CdCarCob", "Quando a opção 'Permitido CF Assinado' estiver marcado é obrigatório informar o Carteira"))
                    teveErro = True
                End If
                If NoRestricaoDeVenda = 0 Then
                    listaDeErros.Add(New ExceptionValidacaoVO("NoRestricaoDeVenda", "Quando a opção 'Permitido CF Assinado' estiver marcado é obrigatório informar o Permissão de venda"))
                    teveErro = True
                End If
            End If
            ' Throws only when at least one rule failed. The exception carries a message with the
            ' client code, no inner exception, and the collected list, where a field may appear
            ' more than once, for example once per invalid e-mail.
            If teveErro Then Throw New ErroValidacaoException(String.Format("Erro na validação do Cliente {0}", CdCliente.ToString), Nothing, listaDeErros)
        End Sub
        ' Se o encerramento for definido com "D"ia diferente do ultimo dia do mês, então considerar a data de fechamento do dia solicitado no mês anterior.
        ' Se o encerramento for definido com "S"ábado diferente do ultimo sabado do mês, então considerar a data de fechamento do sábado solicitado no mês anterior.
        ' A data de pagamento será obtida conferindo o dia da data de fechamento: Se for maior que o dia de pagamento do período, então deverá ser considerada a data de pagamento do próximo 
        ' período caso contrário o mesmo será considerado.
        Friend Sub _verificarFaturamentoEVencimento(ByRef DtEmissao As DateTime, ByRef DtFaturamento As DateTime, ByRef DtVencimento As DateTime)
            ' Reloads the client by the code derived from CdPessoa, so the dates follow the stored
            ' record and its CdPag, not unsaved values held in this object.
            Dim objcli As New ClienteBO(BDados) With {
                .CdPessoaUsuaria = CdPessoaUsuaria,
                .CdCliente = CInt(CdPessoa)
                }
            objcli._consultar()
            ' Loads the payment condition named by the stored CdPag, under the same user key.
            Dim objPrazo As New ConPagBO(BDados) With {
                        .CdPessoaUsuaria = CdPessoaUsuaria,
                        .CdConPag = objcli.CdPag
                        }
            objPrazo._consultar()
            With objPrazo
                ' Type 2 matches the emission day of the month against five ranges, QtDe to QtA,
                ' checked from slot 5 down to slot 1; the first containing range wins. For
                ' example, with slots 1 to 3 set to 1-10, 11-20 and 21-31, an emission on the 15th
                ' uses slot 2. When no range matches, both outputs keep the values the caller
                ' passed in.
                If .NoTipoFaturamento = 2 Then
                    If Day(DtEmissao) >= .QtDe5 And
                        Day(DtEmissao) <= .QtA5 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA5, .QtFechamento5, "D", .QtPagamento5, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Day(DtEmissao) >= .QtDe4 And
                     Day(DtEmissao) <= .QtA4 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA4, .QtFechamento4, "D", .QtPagamento4, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Day(DtEmissao) >= .QtDe3 And
                     Day(DtEmissao) <= .QtA3 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA3, .QtFechamento3, "D", .QtPagamento3, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Day(DtEmissao) >= .QtDe2 And
                     Day(DtEmissao) <= .QtA2 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA2, .QtFechamento2, "D", .QtPagamento2, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Day(DtEmissao) >= .QtDe1 And
                     Day(DtEmissao) <= .QtA1 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA1, .QtFechamento1, "D", .QtPagamento1, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    End If
                ' Type 1 matches the emission weekday instead. Weekday uses VB's default
                ' numbering, Sunday 1 to Saturday 7, so the ranges and the closing values are read
                ' on that scale, and the first containing slot from 5 down is used.
                ElseIf .NoTipoFaturamento = 1 Then
                    If Weekday(DtEmissao) >= .QtDe5 And
                        Weekday(DtEmissao) <= .QtA5 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA5, .QtFechamento5, "S", .QtPagamento5, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Weekday(DtEmissao) >= .QtDe4 And
                     Weekday(DtEmissao) <= .QtA4 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA4, .QtFechamento4, "S", .QtPagamento4, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Weekday(DtEmissao) >= .QtDe3 And
                     Weekday(DtEmissao) <= .QtA3 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA3, .QtFechamento3, "S", .QtPagamento3, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Weekday(DtEmissao) >= .QtDe2 And
                     Weekday(DtEmissao) <= .QtA2 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA2, .QtFechamento2, "S", .QtPagamento2, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    ElseIf Weekday(DtEmissao) >= .QtDe1 And
                     Weekday(DtEmissao) <= .QtA1 Then
                        _encontrarDataFaturamentoEVencimento(DtEmissao, .QtA1, .QtFechamento1, "S", .QtPagamento1, DtFaturamento, DtVencimento, .NoTipoFaturamento)
                    End If
                ElseIf .NoTipoFaturamento = 3 Then
                    ' Type 3 ignores the emission date and counts from the current date. With
                    ' QtDiasPrazo 30, the closing date is today plus 29 days and the due date
                    ' today plus 30 days.
                    DtFaturamento = DateTime.Parse(CStr(Now.Date.AddDays(.QtDiasPrazo - 1)))
                    DtVencimento = Now.Date.AddDays(.QtDiasPrazo)
                End If
            End With
        End Sub
        Private Sub _encontrarDataFaturamentoEVencimento(ByVal DtEmissao As DateTime,
                                                                        ByVal NoUltimoDiaPeriodo As Integer,
                                                                        ByVal NoDiaFaturamento As Integer,
                                                                        ByVal TpFechamento As String,
                                                                        ByVal NoDiaVencimento As Integer,
                                                                        ByRef DtFaturamento As DateTime,
                                                                        ByRef DtVencimento As DateTime,
                                                                        ByVal NoTipoFaturamento As Integer)
            ' Holds a month number from 1 to 12. Each loop below uses it to detect when stepping a
            ' day forward has crossed into the next month.
            Dim mesAtual As Byte
            Dim DtEmissaoTemp As DateTime = DtEmissao
            ' "D" closing works on days of the month. NoUltimoDiaPeriodo, NoDiaFaturamento and
            ' NoDiaVencimento are day numbers here, clamped to the end of the month they fall in.
            If TpFechamento = "D" Then
                Dim indice As Integer
                mesAtual = Month(DtEmissao)
                ' Walks forward from the emission day until the day passes the period's last day
                ' or the month changes, then steps back one. Emission on the 10th with a last day
                ' of 15 stops at the 16th and returns to the 15th. A last day of 31 in a 30-day
                ' month returns to the 30th.
                Do While True
                    indice = Day(DtEmissaoTemp)
                    If indice > NoUltimoDiaPeriodo Or Month(DtEmissaoTemp) <> mesAtual Then
                        DtEmissaoTemp = DtEmissaoTemp.AddDays(-1)
                        Exit Do ' Encerrar o loop se a combinação for encontrada
                    End If
                    DtEmissaoTemp = DtEmissaoTemp.AddDays(1)
                Loop
                ' Closing starts the day after the period end; if the period ended on the last day
                ' of the month, that start is the 1st of the next month.
                DtFaturamento = DtEmissaoTemp.AddDays(1)
                mesAtual = Month(DtFaturamento)
                ' Same walk for the closing day. Starting on the 16th with a closing day of 20, it
                ' stops at the 21st and returns to the 20th. If the closing day is already behind
                ' the start, say 10, the first step exits and the date falls back to the 15th.
                Do While True
                    indice = Day(DtFaturamento)
                    If indice > NoDiaFaturamento Or Month(DtFaturamento) <> mesAtual Then
                        DtFaturamento = DtFaturamento.AddDays(-1)
                        Exit Do ' Encerrar o loop se a combinação for encontrada
                    End If
                    DtFaturamento = DtFaturamento.AddDays(1)
                Loop
                DtVencimento = DtFaturamento
                ' Advances from the closing date until the day equals NoDiaVencimento. A closing
                ' date on the 20th with a due day of 25 gives the 25th of that month; with a due
                ' day of 10 it gives the 10th of the next month. A closing date that already has
                ' the due day is returned unchanged.
                Do While Day(DtVencimento) <> NoDiaVencimento
                    ' This clamps a due day larger than the closing day to the end of the closing
                    ' month. For example, closing on the 20th of a 28-day month with a due day of
                    ' 31 steps to the next month's 1st, backs off to the 28th and stops.
                    If NoDiaVencimento > Day(DtFaturamento) And Month(DtFaturamento) <> Month(DtVencimento) Then
                        DtVencimento = DtVencimento.AddDays(-1)
                        Exit Do
                    Else
                        DtVencimento = DtVencimento.AddDays(1)
                    End If
                Loop
            ElseIf TpFechamento = "S" Then ' Encerramento feito por dia da semana
                ' "S" closing works on weekdays. The walk starts on the emission day itself, so an
                ' emission that already falls on the period's last weekday stays there. Emission
                ' on weekday 4 with a last weekday of 7 moves three days ahead.
                Do While True
                    If Weekday(DtEmissaoTemp) = NoUltimoDiaPeriodo Then
                        Exit Do
                    End If
                    DtEmissaoTemp = DtEmissaoTemp.AddDays(1)
                Loop
                ' The closing search starts the day after the period's last weekday, so it returns
                ' a date one to seven days after the period end.
                DtFaturamento = DtEmissaoTemp.AddDays(1)
                ' Stops at the first day whose weekday equals NoDiaFaturamento. Starting on
                ' weekday 1 with NoDiaFaturamento 2 gives the next day.
                Do While True
                    If Weekday(DtFaturamento) = NoDiaFaturamento Then
                        Exit Do
                    End If
                    DtFaturamento = DtFaturamento.AddDays(1)
                Loop
                DtVencimento = DtFaturamento
                ' In this branch NoDiaVencimento is a count of days added to the closing date, not
                ' a day of the month. A closing on weekday 2 plus 10 days lands on weekday 5 of
                ' the following week.
                DtVencimento = DtVencimento.AddDays(NoDiaVencimento)
            End If
        End Sub

#End Region

    End Class

End Namespace
