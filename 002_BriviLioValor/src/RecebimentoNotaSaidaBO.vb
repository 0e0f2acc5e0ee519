' Holds one link between an outgoing fiscal note (person, NF type, note number) and a receipt
' record. It loads and persists that link through a DAL built by FabricaDeDados, and it reaches
' the linked RecebimentoBO. Property setters mark the object as changed, and _consultar fills the
' properties from one reader row and then clears that mark. _salvar chooses insert or update from
' NoEdicaoObjeto, or from an existence check when the mode is neither, and both paths run _validar
' first. Updates go out only when a reload of the stored row differs on five compared fields, and
' deletion removes the link before the receipt it points to.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Public Class RecebimentoNotaSaidaBO

    #Region "Declaração de Variaveis Internas"
    #Region "Variaveis Controladoras"
    Dim _conexao As Data.Common.DbConnection
    #End Region

    #Region "Variaveis da Entidade"
    ''' <summary>
    ''' First of the four key parts. With _cdTipoNF, _noNota and _noRecebimento, it identifies the
    ''' row in every DAL lookup, existence check, checksum read and delete made here.
    ''' </summary>
    Dim _cdPessoaUsuaria As Int32
    ''' <summary>
    ''' Byte, so the NF type code ranges from 0 to 255. _validar rejects 0, and _consultar treats 0
    ''' as not informed.
    ''' </summary>
    Dim _cdTipoNF As Byte
    Dim _noNota As Int32
    Dim _cdAgenciaRec As Int32
    Dim _cdBancoRec As Int32
    Dim _cdCaixa As Int32
    Dim _cdCgcCpf0 As String
    Dim _cdCgcCpf1 As String
    Dim _cdCmc7Rec As String
    Dim _cdContaAReceber As Int32
    Dim _cdContaRec As String
    Dim _cdSequencialCartaFrete As Int32
    Dim _cdTipo0 As Int32
    Dim _cdTipo1 As Int32
    Dim _cdTipoRecebimento As Int32
    ''' <summary>
    ''' Both dates use Date.MinValue as their empty marker when the stored column is NULL.
    ''' </summary>
    Dim _dtLancamento As Date
    Dim _dtRecebimento As Date
    Dim _icAjusteTipoRecebimento As Boolean
    Dim _icDepositado As Boolean
    Dim _icRecebido As Boolean
    Dim _icSuprimento As Boolean
    Dim _nmIdDocumentoRec As String
    Dim _noLancamentoCaixaGeral As Int32
    Dim _noLanCcBancaria As Int32
    Dim _noRecebimento As Int32
    Dim _noSangria As Int32
    Dim _qtDiasAtraso As Int32
    Dim _tpDocDebito As Byte
    Dim _tpOperacao As Byte
    ''' <summary>
    ''' The decimal amounts fall back to 0 when the stored column is NULL, because Nothing converts
    ''' to zero for Decimal.
    ''' </summary>
    Dim _txMoraRec As Decimal
    Dim _vlAmortizacao As Decimal
    Dim _vlJurosRec As Decimal
    Dim _vlRecebimento As Decimal
    Dim _cdFuncionario As Int32
    Dim _nmFuncionario As String
    Dim _origemRecebimento As String
    Dim _nmTipoRecebimento As String
    Dim _dsAbertura As String
    Dim _noSequencial As String
    Dim _dsAutorizacao As String
    Dim _cdBandeiraCartao As Integer
    Dim _qtParcelas As Integer
    Dim _qtPrazoRecebimento As Integer
    Dim _noImpressora As Integer
    Dim _noCupomFiscal As Integer
    Dim _cdCaixaOrigem As Integer
    Dim _VlTarifa As Decimal
    Dim _noTransacao As Long
    Dim _noTipoBandeiraCartao As Integer
    Dim _nmBandeiraCartao As String
    Dim _cdHaver As Integer
    Dim _dsHaver As String
    Dim _noTransacaoTEF As Integer
    Dim _icSincronizado As Boolean
    Dim _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the save path in _salvar. When it equals Alterar, it also turns on the checksum
    ''' comparison in _validar.
    ''' </summary>
    Dim _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any rule is checked, including the checksum comparison.
    ''' </summary>
    Dim _icSincronizando As Boolean

    ''' <summary>
    ''' Cached receipt returned by _obterRecebimento. It is rebuilt when it is Nothing or was
    ''' created under another connection id, and it is reset to Nothing when loading it throws.
    ''' </summary>
    Friend _RecebimentoBO As RecebimentoBO

    #End Region

    #Region "Variaveis BO"
    #End Region


    #End Region

    ''' <summary>
    ''' Stores the database context that every DAL call and every RecebimentoBO created by this
    ''' object receives. Because the constructor is Friend, instances are created inside this
    ''' assembly, as _clonarObjeto does.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    #Region "Declaração das Propriedades"
    ''' <summary>Informe o Código da Pessoa Usuaria</summary>
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            ' A setter that receives the value already held leaves the change flag alone, so
            ' FoiAtualizado reports only real differences. Most setters below follow this same
            ' compare-then-flag pattern.
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Tipo do Documento Fiscal</summary>
    Public Property CdTipoNF() As Byte
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal Value As Byte)
            ' For example, setting CdTipoNF to 1 when it already holds 1 changes nothing and does
            ' not flag the object.
            If _cdTipoNF <> Value Then
                _cdTipoNF = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Número do Documento Fiscal</summary>
    Public Property NoNota() As Int32
        Get
            Return _noNota
        End Get
        Set(ByVal Value As Int32)
            If _noNota <> Value Then
                _noNota = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código da Agência da Recebimento</summary>
    Public Property CdAgenciaRec() As Int32
        Get
            Return _cdAgenciaRec
        End Get
        Set(ByVal Value As Int32)
            If _cdAgenciaRec <> Value Then
                _cdAgenciaRec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Banco da Recebimento</summary>
    Public Property CdBancoRec() As Int32
        Get
            Return _cdBancoRec
        End Get
        Set(ByVal Value As Int32)
            If _cdBancoRec <> Value Then
                _cdBancoRec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Caixa</summary>
    Public Property CdCaixa() As Int32
        Get
            Return _cdCaixa
        End Get
        Set(ByVal Value As Int32)
            If _cdCaixa <> Value Then
                _cdCaixa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do CGCPF 0</summary>
    Public Property CdCgcCpf0() As String
        Get
            Return _cdCgcCpf0
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so replacing one with
            ' the other does not raise the change flag.
            If _cdCgcCpf0 <> Value Then
                _cdCgcCpf0 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do CGCPF 1</summary>
    Public Property CdCgcCpf1() As String
        Get
            Return _cdCgcCpf1
        End Get
        Set(ByVal Value As String)
            If _cdCgcCpf1 <> Value Then
                _cdCgcCpf1 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do CMC 7 Recebimento</summary>
    Public Property CdCmc7Rec() As String
        Get
            Return _cdCmc7Rec
        End Get
        Set(ByVal Value As String)
            If _cdCmc7Rec <> Value Then
                _cdCmc7Rec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Conta A Receber</summary>
    Public Property CdContaAReceber() As Int32
        Get
            Return _cdContaAReceber
        End Get
        Set(ByVal Value As Int32)
            If _cdContaAReceber <> Value Then
                _cdContaAReceber = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código da Conta da Recebimento</summary>
    Public Property CdContaRec() As String
        Get
            Return _cdContaRec
        End Get
        Set(ByVal Value As String)
            If _cdContaRec <> Value Then
                _cdContaRec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Sequencial Carta Frete</summary>
    Public Property CdSequencialCartaFrete() As Int32
        Get
            Return _cdSequencialCartaFrete
        End Get
        Set(ByVal Value As Int32)
            If _cdSequencialCartaFrete <> Value Then
                _cdSequencialCartaFrete = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Tipo 0</summary>
    Public Property CdTipo0() As Int32
        Get
            Return _cdTipo0
        End Get
        Set(ByVal Value As Int32)
            If _cdTipo0 <> Value Then
                _cdTipo0 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Tipo 1</summary>
    Public Property CdTipo1() As Int32
        Get
            Return _cdTipo1
        End Get
        Set(ByVal Value As Int32)
            If _cdTipo1 <> Value Then
                _cdTipo1 = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código do Tipo da Recebimento</summary>
    Public Property CdTipoRecebimento() As Int32
        Get
            Return _cdTipoRecebimento
        End Get
        Set(ByVal Value As Int32)
            If _cdTipoRecebimento <> Value Then
                _cdTipoRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Data do Lançamento</summary>
    Public Property DtLancamento() As Date
        Get
            Return _dtLancamento
        End Get
        Set(ByVal Value As Date)
            ' Dates are compared by value, so assigning Date.MinValue over Date.MinValue, as
            ' _consultar does for NULL dates, leaves the flag alone.
            If _dtLancamento <> Value Then
                _dtLancamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a Data da Recebimento</summary>
    Public Property DtRecebimento() As Date
        Get
            Return _dtRecebimento
        End Get
        Set(ByVal Value As Date)
            If _dtRecebimento <> Value Then
                _dtRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Indicador de Ajuste de Recebimento</summary>
    Public Property IcAjusteTipoRecebimento() As Boolean
        Get
            Return _icAjusteTipoRecebimento
        End Get
        Set(ByVal Value As Boolean)
            If _icAjusteTipoRecebimento <> Value Then
                _icAjusteTipoRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Indicador de Depositado</summary>
    Public Property IcDepositado() As Boolean
        Get
            Return _icDepositado
        End Get
        Set(ByVal Value As Boolean)
            If _icDepositado <> Value Then
                _icDepositado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Indicador de Recebido</summary>
    Public Property IcRecebido() As Boolean
        Get
            Return _icRecebido
        End Get
        Set(ByVal Value As Boolean)
            If _icRecebido <> Value Then
                _icRecebido = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Indicador de Suprimento</summary>
    Public Property IcSuprimento() As Boolean
        Get
            Return _icSuprimento
        End Get
        Set(ByVal Value As Boolean)
            If _icSuprimento <> Value Then
                _icSuprimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Identificador do Documento</summary>
    Public Property NmIdDocumentoRec() As String
        Get
            Return _nmIdDocumentoRec
        End Get
        Set(ByVal Value As String)
            If _nmIdDocumentoRec <> Value Then
                _nmIdDocumentoRec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Lançamento Caixa Geral</summary>
    Public Property NoLancamentoCaixaGeral() As Int32
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(ByVal Value As Int32)
            If _noLancamentoCaixaGeral <> Value Then
                _noLancamentoCaixaGeral = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Número do Lançamento da Conta Corrente Bancária</summary>
    Public Property NoLanCcBancaria() As Int32
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal Value As Int32)
            If _noLanCcBancaria <> Value Then
                _noLanCcBancaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código da Recebimento</summary>
    Public Property NoRecebimento() As Int32
        Get
            Return _noRecebimento
        End Get
        Set(ByVal Value As Int32)
            If _noRecebimento <> Value Then
                _noRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Número da Sangria da Recebimento</summary>
    Public Property NoSangria() As Int32
        Get
            Return _noSangria
        End Get
        Set(ByVal Value As Int32)
            If _noSangria <> Value Then
                _noSangria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a Quantidade de Dias em Atraso</summary>
    Public Property QtDiasAtraso() As Int32
        Get
            Return _qtDiasAtraso
        End Get
        Set(ByVal Value As Int32)
            If _qtDiasAtraso <> Value Then
                _qtDiasAtraso = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Tipo do Documento de Débito</summary>
    Public Property TpDocDebito() As Byte
        Get
            Return _tpDocDebito
        End Get
        Set(ByVal Value As Byte)
            If _tpDocDebito <> Value Then
                _tpDocDebito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Tipo de Operação do Cliente</summary>
    Public Property TpOperacao() As Byte
        Get
            Return _tpOperacao
        End Get
        Set(ByVal Value As Byte)
            If _tpOperacao <> Value Then
                _tpOperacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a Taxa de Mora da Recebimento</summary>
    Public Property TxMoraRec() As Decimal
        Get
            Return _txMoraRec
        End Get
        Set(ByVal Value As Decimal)
            If _txMoraRec <> Value Then
                _txMoraRec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Valor da Amortização</summary>
    Public Property VlAmortizacao() As Decimal
        Get
            Return _vlAmortizacao
        End Get
        Set(ByVal Value As Decimal)
            If _vlAmortizacao <> Value Then
                _vlAmortizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Valor de Juros da Recebimento</summary>
    Public Property VlJurosRec() As Decimal
        Get
            Return _vlJurosRec
        End Get
        Set(ByVal Value As Decimal)
            If _vlJurosRec <> Value Then
                _vlJurosRec = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Valor da Recebimento</summary>
    Public Property VlRecebimento() As Decimal
        Get
            Return _vlRecebimento
        End Get
        Set(ByVal Value As Decimal)
            If _vlRecebimento <> Value Then
                _vlRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Codigo do Funcionario</summary>
    Public Property CdFuncionario() As Int32
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal Value As Int32)
            If _cdFuncionario <> Value Then
                _cdFuncionario = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Nome do Funcionario</summary>
    Public Property NmFuncionario() As String
        Get
            Return _nmFuncionario
        End Get
        Set(ByVal Value As String)
            If _nmFuncionario <> Value Then
                _nmFuncionario = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a Origem da Recebimento</summary>
    Public Property OrigemRecebimento() As String
        Get
            Return _origemRecebimento
        End Get
        Set(ByVal Value As String)
            If _origemRecebimento <> Value Then
                _origemRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Nome do Tipo da Recebimento</summary>
    Public Property NmTipoRecebimento() As String
        Get
            Return _nmTipoRecebimento
        End Get
        Set(ByVal Value As String)
            If _nmTipoRecebimento <> Value Then
                _nmTipoRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a Descrição da Abertura</summary>
    Public Property DsAbertura() As String
        Get
            Return _dsAbertura
        End Get
        Set(ByVal Value As String)
            If _dsAbertura <> Value Then
                _dsAbertura = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Numero Sequencial da Nota na Origem</summary>
    Public Property NoSequencial() As String
        Get
            Return _noSequencial
        End Get
        Set(ByVal Value As String)
            If _noSequencial <> Value Then
                _noSequencial = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a descrição do código de autorização do cartão</summary>
    Public Property DsAutorizacao() As String
        Get
            Return _dsAutorizacao
        End Get
        Set(ByVal Value As String)
            If _dsAutorizacao <> Value Then
                _dsAutorizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Código da Bandeira do Cartão (deve ter cadastro de bandeira)</summary>
    Public Property CdBandeiraCartao() As Integer
        Get
            Return _cdBandeiraCartao
        End Get
        Set(ByVal Value As Integer)
            If _cdBandeiraCartao <> Value Then
                _cdBandeiraCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a Quantidade de Parcelas</summary>
    Public Property QtParcelas() As Integer
        Get
            Return _qtParcelas
        End Get
        Set(ByVal Value As Integer)
            If _qtParcelas <> Value Then
                _qtParcelas = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a Qtd de Dias (prazo)</summary>
    Public Property QtPrazoRecebimento() As Integer
        Get
            Return _qtPrazoRecebimento
        End Get
        Set(ByVal Value As Integer)
            If _qtPrazoRecebimento <> Value Then
                _qtPrazoRecebimento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Número Sequencial da impressora</summary>
    Public Property NoImpressora() As Integer
        Get
            Return _noImpressora
        End Get
        Set(ByVal Value As Integer)
            If _noImpressora <> Value Then
                _noImpressora = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Número Sequencial do Cupom Fiscal</summary>
    Public Property NoCupomFiscal() As Integer
        Get
            Return _noCupomFiscal
        End Get
        Set(ByVal Value As Integer)
            If _noCupomFiscal <> Value Then
                _noCupomFiscal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Cód da Caixa Origem (onde foi feita a Recebimento)</summary>
    Public Property CdCaixaOrigem() As Integer
        Get
            Return _cdCaixaOrigem
        End Get
        Set(ByVal Value As Integer)
            ' This setter assigns the value and marks the object changed on every call, even when
            ' the value is the same.
            _cdCaixaOrigem = Value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary> Informe o Valor Tarifa para Cartao de Credito</summary>
    Public Property VlTarifa() As Decimal
        Get
            Return _VlTarifa
        End Get
        Set(ByVal Value As Decimal)
            ' Does not touch the change flag. Assigning only VlTarifa, NoTransacao or
            ' NoTipoBandeiraCartao therefore leaves FoiAtualizado as it was.
            _VlTarifa = Value
        End Set
    End Property

    ''' <summary>Informe o Sequencial da Transação TEF </summary>
    Public Property NoTransacao() As Long
        Get
            Return _noTransacao
        End Get
        Set(ByVal Value As Long)
            _noTransacao = Value
        End Set
    End Property

    ''' <summary> Informe o tipo da Bandeira do Cartão em Forma Numerica</summary>
    Public Property NoTipoBandeiraCartao() As Integer
        Get
            Return _noTipoBandeiraCartao
        End Get
        Set(ByVal Value As Integer)
            _noTipoBandeiraCartao = Value
        End Set
    End Property

    ''' <summary> Informe o Nome da Bandeira do Cartão de Credito</summary>
    Public Property NmBandeiraCartao() As String
        Get
            Return _nmBandeiraCartao
        End Get
        Set(ByVal Value As String)
            If _nmBandeiraCartao <> Value Then
                _nmBandeiraCartao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary> Informe o Codigo Haver gerado na TEF</summary>
    Public Property CdHaver() As Integer
        Get
            Return _cdHaver
        End Get
        Set(ByVal Value As Integer)
            If _cdHaver <> Value Then
                _cdHaver = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary> Informe a Descrição Haver gerado na TEF</summary>
    Public Property DsHaver() As String
        Get
            Return _dsHaver
        End Get
        Set(ByVal Value As String)
            If _dsHaver <> Value Then
                _dsHaver = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o NoTransacaoTEF</summary>
    Public Property NoTransacaoTEF() As Integer
        Get
            Return _noTransacaoTEF
        End Get
        Set(ByVal Value As Integer)
            If _noTransacaoTEF <> Value Then
                _noTransacaoTEF = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe o Indicador da Sincronização realizada com Sucesso</summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>Informe a assinatura digital do registro</summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            ' Holds the checksum that _validar compares with the stored one during an Alterar
            ' edit. _consultar loads it, using 0 when the column is NULL, and setting it never
            ' marks the object changed.
            _noCheckSum = Value
        End Set
    End Property

    ''' <summary>Informe o tipo da edição que está sendo feita no objeto</summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            ' Setting the edit mode does not mark the object changed. The mode is read only by
            ' _salvar and _validar.
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    #End Region


#Region "Declaração das Propriedades Internas"
    ''' <summary>
    ''' Context passed to every DAL call and to each RecebimentoBO built here. It is replaced only
    ''' by the constructor or by DefinirBDados.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag. Setters raise it, _consultar clears it at the end, and FoiAtualizado reads it.
    ''' Limpar writes fields directly and leaves it as it was.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Connection id recorded when _RecebimentoBO was created. It is compared with
    ''' Contexto.IdConexao to decide whether the cache can be reused.
    ''' </summary>
    Dim _idConexaoCarregada As Int32


    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region
#Region "Metodos Publicos"
    ''' <summary>
    ''' Resets the four key fields, the receipt value and date, the type name, the sync flag and the
    ''' checksum. Other fields, such as CdCaixa or the card data, keep their values. The writes
    ''' bypass the setters, so the change flag is not raised.
    ''' </summary>
    Sub Limpar()
        _cdPessoaUsuaria = 0
        _cdTipoNF = 0
        _icSincronizado = False
        _noNota = 0
        _noRecebimento = 0
        _vlRecebimento = 0.00
        _dtRecebimento = Date.MinValue
        _nmTipoRecebimento = String.Empty
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Reports whether any flag-raising setter changed a value since construction or the last
    ''' completed _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the database context. DAL calls and RecebimentoBO instances created after this use the
    ''' new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the stored row for the four key values into this object. At least one key must be
    ''' nonzero. For example, CdPessoaUsuaria=5 with the other keys at 0 passes the guard, and the
    ''' DAL receives (5, 0, 0, 0).
    ''' </summary>
    Friend Sub _consultar()
        If CdPessoaUsuaria = 0 AndAlso CdTipoNF = 0 AndAlso NoNota = 0 AndAlso NoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL

        Dim dr As Data.Common.DbDataReader = Nothing

        Try
            ' The key values are passed as they stand, zeros included, and the reader is kept in
            ' dr so Finally can close it.
            dr = dal._consultar(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)

            ' Only the first row is read. If none comes back, every property keeps its earlier
            ' value, yet the change flag is still cleared below.
            If dr.Read Then

                ' Each column follows the same rule. DBNull maps to an empty value: Nothing
                ' becomes 0 or False for numbers and booleans, text gets String.Empty and dates
                ' get Date.MinValue. A present value is converted on assignment to the property's
                ' type.
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If dr("Cd_TipoNF") IsNot DBNull.Value Then
                    CdTipoNF = dr("Cd_TipoNF")
                Else
                    CdTipoNF = Nothing
                End If

                If dr("No_Nota") IsNot DBNull.Value Then
                    NoNota = dr("No_Nota")
                Else
                    NoNota = Nothing
                End If

                If dr("Cd_AgenciaRec") IsNot DBNull.Value Then
                    CdAgenciaRec = dr("Cd_AgenciaRec")
                Else
                    CdAgenciaRec = Nothing
                End If

                If dr("Cd_BancoRec") IsNot DBNull.Value Then
                    CdBancoRec = dr("Cd_BancoRec")
                Else
                    CdBancoRec = Nothing
                End If

                If dr("Cd_Caixa") IsNot DBNull.Value Then
                    CdCaixa = dr("Cd_Caixa")
                Else
                    CdCaixa = Nothing
                End If

                If dr("Cd_CgcCpf0") IsNot DBNull.Value Then
                    CdCgcCpf0 = dr("Cd_CgcCpf0")
                Else
                    CdCgcCpf0 = String.Empty
                End If

                If dr("Cd_CgcCpf1") IsNot DBNull.Value Then
                    CdCgcCpf1 = dr("Cd_CgcCpf1")
                Else
                    CdCgcCpf1 = String.Empty
                End If

                If dr("Cd_Cmc7Rec") IsNot DBNull.Value Then
                    CdCmc7Rec = dr("Cd_Cmc7Rec")
                Else
                    CdCmc7Rec = String.Empty
                End If

                If dr("Cd_ContaAReceber") IsNot DBNull.Value Then
                    CdContaAReceber = dr("Cd_ContaAReceber")
                Else
                    CdContaAReceber = Nothing
                End If

                If dr("Cd_ContaRec") IsNot DBNull.Value Then
                    CdContaRec = dr("Cd_ContaRec")
                Else
                    CdContaRec = String.Empty
                End If

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If dr("Cd_SequencialCartaFrete") IsNot DBNull.Value Then
                    CdSequencialCartaFrete = dr("Cd_SequencialCartaFrete")
                Else
                    CdSequencialCartaFrete = Nothing
                End If

                If dr("Cd_Tipo0") IsNot DBNull.Value Then
                    CdTipo0 = dr("Cd_Tipo0")
                Else
                    CdTipo0 = Nothing
                End If

                If dr("Cd_Tipo1") IsNot DBNull.Value Then
                    CdTipo1 = dr("Cd_Tipo1")
                Else
                    CdTipo1 = Nothing
                End If

                If dr("Cd_TipoRecebimento") IsNot DBNull.Value Then
                    CdTipoRecebimento = dr("Cd_TipoRecebimento")
                Else
                    CdTipoRecebimento = Nothing
                End If

                If dr("Dt_Lancamento") IsNot DBNull.Value Then
                    DtLancamento = dr("Dt_Lancamento")
                Else
                    DtLancamento = Date.MinValue
                End If

                If dr("Dt_Recebimento") IsNot DBNull.Value Then
                    DtRecebimento = dr("Dt_Recebimento")
                Else
                    DtRecebimento = Date.MinValue
                End If

                If dr("Ic_AjusteTipoRecebimento") IsNot DBNull.Value Then
                    IcAjusteTipoRecebimento = dr("Ic_AjusteTipoRecebimento")
                Else
                    IcAjusteTipoRecebimento = Nothing
                End If

                If dr("Ic_Depositado") IsNot DBNull.Value Then
                    IcDepositado = dr("Ic_Depositado")
                Else
                    IcDepositado = Nothing
                End If

                If dr("Ic_Recebido") IsNot DBNull.Value Then
                    IcRecebido = dr("Ic_Recebido")
                Else
                    IcRecebido = Nothing
                End If

                If dr("Ic_Suprimento") IsNot DBNull.Value Then
                    IcSuprimento = dr("Ic_Suprimento")
                Else
                    IcSuprimento = Nothing
                End If

                If dr("Nm_IdDocumentoRec") IsNot DBNull.Value Then
                    NmIdDocumentoRec = dr("Nm_IdDocumentoRec")
                Else
                    NmIdDocumentoRec = String.Empty
                End If

                If dr("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                    NoLancamentoCaixaGeral = dr("No_LancamentoCaixaGeral")
                Else
                    NoLancamentoCaixaGeral = Nothing
                End If

                If dr("No_LanCcBancaria") IsNot DBNull.Value Then
                    NoLanCcBancaria = dr("No_LanCcBancaria")
                Else
                    NoLanCcBancaria = Nothing
                End If

                If dr("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = dr("No_Recebimento")
                Else
                    NoRecebimento = Nothing
                End If

                If dr("No_Sangria") IsNot DBNull.Value Then
                    NoSangria = dr("No_Sangria")
                Else
                    NoSangria = Nothing
                End If

                If dr("Qt_DiasAtraso") IsNot DBNull.Value Then
                    QtDiasAtraso = dr("Qt_DiasAtraso")
                Else
                    QtDiasAtraso = Nothing
                End If

                If dr("Tp_DocDebito") IsNot DBNull.Value Then
                    TpDocDebito = dr("Tp_DocDebito")
                Else
                    TpDocDebito = Nothing
                End If

                If dr("Tp_Operacao") IsNot DBNull.Value Then
                    TpOperacao = dr("Tp_Operacao")
                Else
                    TpOperacao = Nothing
                End If

                If dr("Tx_MoraRec") IsNot DBNull.Value Then
                    TxMoraRec = dr("Tx_MoraRec")
                Else
                    TxMoraRec = Nothing
                End If

                If dr("Vl_Amortizacao") IsNot DBNull.Value Then
                    VlAmortizacao = dr("Vl_Amortizacao")
                Else
                    VlAmortizacao = Nothing
                End If

                If dr("Vl_JurosRec") IsNot DBNull.Value Then
                    VlJurosRec = dr("Vl_JurosRec")
                Else
                    VlJurosRec = Nothing
                End If

                If dr("Vl_Recebimento") IsNot DBNull.Value Then
                    VlRecebimento = dr("Vl_Recebimento")
                Else
                    VlRecebimento = Nothing
                End If

                If dr("Cd_Funcionario") IsNot DBNull.Value Then
                    CdFuncionario = dr("Cd_Funcionario")
                Else
                    CdFuncionario = Nothing
                End If

                If dr("Nm_Funcionario") IsNot DBNull.Value Then
                    NmFuncionario = dr("Nm_Funcionario")
                Else
                    NmFuncionario = String.Empty
                End If

                If dr("OrigemRecebimento") IsNot DBNull.Value Then
                    OrigemRecebimento = dr("OrigemRecebimento")
                Else
                    OrigemRecebimento = String.Empty
                End If

                If dr("Nm_TipoRecebimento") IsNot DBNull.Value Then
                    NmTipoRecebimento = dr("Nm_TipoRecebimento")
                Else
                    NmTipoRecebimento = String.Empty
                End If

                If dr("Ds_Abertura") IsNot DBNull.Value Then
                    DsAbertura = dr("Ds_Abertura")
                Else
                    DsAbertura = String.Empty
                End If

                If dr("No_Sequencial") IsNot DBNull.Value Then
                    NoSequencial = dr("No_Sequencial")
                Else
                    NoSequencial = String.Empty
                End If

                If dr("Ds_Autorizacao") IsNot DBNull.Value Then
                    DsAutorizacao = dr("Ds_Autorizacao")
                Else
                    DsAutorizacao = String.Empty
                End If

                If dr("Cd_BandeiraCartao") IsNot DBNull.Value Then
                    CdBandeiraCartao = dr("Cd_BandeiraCartao")
                Else
                    CdBandeiraCartao = Nothing
                End If

                If dr("Qt_Parcelas") IsNot DBNull.Value Then
                    QtParcelas = dr("Qt_Parcelas")
                Else
                    QtParcelas = Nothing
                End If

                If dr("Qt_PrazoRecebimento") IsNot DBNull.Value Then
                    QtPrazoRecebimento = dr("Qt_PrazoRecebimento")
                Else
                    QtPrazoRecebimento = Nothing
                End If

                If dr("Cd_CaixaOrigem") IsNot DBNull.Value Then
                    CdCaixaOrigem = dr("Cd_CaixaOrigem")
                Else
                    CdCaixaOrigem = Nothing
                End If

                If dr("Vl_Tarifa") IsNot DBNull.Value Then
                    VlTarifa = dr("Vl_Tarifa")
                Else
                    VlTarifa = 0.00
                End If

                If dr("No_Transacao") IsNot DBNull.Value Then
                    NoTransacao = dr("No_Transacao")
                Else
                    NoTransacao = 0
                End If

                If dr("No_TipoBandeiraCartao") IsNot DBNull.Value Then
                    NoTipoBandeiraCartao = dr("No_TipoBandeiraCartao")
                Else
                    NoTipoBandeiraCartao = Nothing
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If

                ' NoCheckSum is loaded last. NoImpressora, NoCupomFiscal, NmBandeiraCartao,
                ' CdHaver, DsHaver and NoTransacaoTEF are not read from the row and keep whatever
                ' they held.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' The setters above raised the change flag while copying. Clearing it here makes a
            ' freshly loaded object report FoiAtualizado as False.
            _icFoiAtualizado = False
        Catch ex As Exception
            ' Rethrows the caught exception to the caller, and the reader is still closed by
            ' Finally.
            Throw ex
        Finally
            ' Closes the reader whether the read completed or threw. dr stays Nothing if the DAL
            ' call itself failed.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try

            ' Incluir always inserts and Alterar always updates, with no existence check in either
            ' case.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' With any other mode, the DAL decides. If keys (5, 1, 100, 7) already exist,
                ' _existe returns True and _alterar runs. Because the mode is not Alterar,
                ' _validar then skips the checksum comparison.
                Dim dal = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL
                If dal._existe(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Dim _retorno As Integer

        Try
            Dim dal = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL

            ' Validation runs before the DAL is called, so an insert with a missing required key
            ' never reaches the database.
            _validar()

            ' The DAL receives the whole instance and reads the values it needs from it.
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return _retorno
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum in Alterar mode throws before any
            ' comparison or update.
            _validar()

            Dim dal = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL

            ' The update is sent only when the stored row differs on the fields _objetoEIgual
            ' compares. A change limited to other fields, such as VlRecebimento, does not reach
            ' dal._alterar.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL

            ' The keys are captured before the DAL delete. The linked receipt is removed only when
            ' both captured values are positive. For example, CdPessoaUsuaria=5 with
            ' NoRecebimento=0 deletes the link row alone.
            Dim CdPessoaUsuariaAtual As Integer = Me.CdPessoaUsuaria
            Dim NoRecebimentoAtual As Integer = Me.NoRecebimento

            ' The link row is deleted first, and only then is the receipt it referenced deleted.
            dal._excluir(BDados, CdPessoaUsuaria,
                CdTipoNF,
                NoNota,
                NoRecebimento)
            If CdPessoaUsuariaAtual > 0 AndAlso NoRecebimentoAtual > 0 Then
                _excluirRecebimento(CdPessoaUsuaria, NoRecebimento)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies the key fields and IcSincronizado into a clone, reloads the clone from the database
    ''' and compares. If no stored row is found, the clone keeps the copied values, compares as
    ''' equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim Obj = _clonarObjeto()

        ' _consultar throws when all four keys are zero, so this check needs at least one key set.
        Obj._consultar()

        Return Not _objetoEIgual(Obj)
    End Function

    ''' <summary>
    ''' Copies only the five fields that _objetoEIgual checks, and the clone shares this object's
    ''' BDados. No other property is carried over.
    ''' </summary>
    Friend Function _clonarObjeto() As RecebimentoNotaSaidaBO
        Dim _Clone As New RecebimentoNotaSaidaBO(BDados)

        With _Clone

            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoNF = Me.CdTipoNF
            .IcSincronizado = Me.IcSincronizado
            .NoNota = Me.NoNota
            .NoRecebimento = Me.NoRecebimento

        End With

        Return _Clone
    End Function

    ''' <summary>
    ''' Compares the fields in a fixed order and returns False at the first mismatch. All properties
    ''' outside these five are ignored.
    ''' </summary>
    Friend Function _objetoEIgual(RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO) As Boolean
        With RecebimentoNotaSaidaBO

            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdTipoNF = Me.CdTipoNF Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NoNota = Me.NoNota Then
                Return False
            ElseIf Not .NoRecebimento = Me.NoRecebimento Then
                Return False
            End If
        End With

        Return True
    End Function


    ''' <summary>
    ''' Asks the DAL for an identifier using only the database context. The DAL argument is passed
    ''' ByRef but is not replaced here.
    ''' </summary>
    Private Function _consultarIdentificadorRecebimentoNotaSaida(ByRef dal As IRecebimentoNotaSaidaDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Public entry point that wraps _obterRecebimento in its own open and close of the connection.
    ''' The close in Finally also runs when the lookup throws.
    ''' </summary>
    Public Function ObterRecebimento(Optional ByVal IcRefresh As Boolean = False) As RecebimentoBO
        Try
            BDados.AbrirConexao()
            Return _obterRecebimento(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the receipt linked by CdPessoaUsuaria and NoRecebimento, reusing the cached instance
    ''' when IcRefresh allows it. Callers must already have an open connection.
    ''' </summary>
    Friend Function _obterRecebimento(Optional ByVal IcRefresh As Boolean = False) As RecebimentoBO
        ' The cache is rebuilt when it is empty or when Contexto.IdConexao differs from the id
        ' recorded at creation. Or evaluates both sides of the test.
        If _RecebimentoBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
            _RecebimentoBO = New RecebimentoBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' Both keys are required and are checked in this order. Each missing key throws, with its
        ' name appended to the message.
        If CdPessoaUsuaria = 0 Then
            Dim Filtros As String = String.Empty
            If CdPessoaUsuaria = 0 Then
                Filtros = "CdPessoaUsuaria"
            End If

            Throw New Exception(" 'No Recebimento' quando foi pesquisar Recebimento não foi informado o código " & Filtros)
        End If

        If NoRecebimento = 0 Then
            Dim Filtros As String = String.Empty
            If NoRecebimento = 0 Then
                Filtros = "NoRecebimento"
            End If

            Throw New Exception(" 'No Recebimento' quando foi pesquisar Recebimento não foi informado o código " & Filtros)
        End If

        ' Without IcRefresh, a cache whose keys match this object's keys is returned without a
        ' database read. For example, keys (5, 7) against a cached (5, 7) return at once, while
        ' (5, 8) falls through to a reload.
        If IcRefresh = False Then
            If CdPessoaUsuaria = _RecebimentoBO.CdPessoaUsuaria AndAlso NoRecebimento = _RecebimentoBO.NoRecebimento Then
                Return _RecebimentoBO
            End If
        End If

        Try
            ' The new keys are copied into the cached instance before it reloads, so a later call
            ' with the same pair hits the cache.
            With _RecebimentoBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                .NoRecebimento = NoRecebimento
                ._consultar()
            End With
        Catch ex As Exception
            ' Dropping the cache on failure makes the next call build a new RecebimentoBO instead
            ' of reusing the instance that failed to load.
            _RecebimentoBO = Nothing
            Throw ex
        End Try

        Return _RecebimentoBO
    End Function

    ''' <summary>
    ''' Collects every failed rule into lstException and throws one ErroValidacaoException holding
    ''' the whole list, so callers see all problems together.
    ''' </summary>
    Private Sub _validar()
        Dim dal = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL

        Dim lstException As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False

        ' Sync mode bypasses every rule, including the required keys.
        If IcSincronizando Then Exit Sub

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            ' Optimistic check for Alterar edits: the checksum held by this object must still
            ' equal the stored one. If the row was loaded with 10 and the stored value is now 11,
            ' an error is added.
            Dim _NoCheckSumBanco = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)

            If Not _NoCheckSumBanco = NoCheckSum Then
                lstException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If

        End If


        ' NoNota is not required, but CdPessoaUsuaria, CdTipoNF and NoRecebimento must be nonzero.
        ' With CdTipoNF=0 and NoRecebimento=0, two entries are added and a single exception is
        ' thrown.
        If CdPessoaUsuaria = 0 Then
            lstException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no RecebimentoNotaSaida"))
            icErro = True
        End If
        If CdTipoNF = 0 Then
            lstException.Add(New ExceptionValidacaoVO("CdTipoNF", "Obrigatório CdTipoNF no RecebimentoNotaSaida"))
            icErro = True
        End If
        If NoRecebimento = 0 Then
            lstException.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório NoRecebimento no RecebimentoNotaSaida"))
            icErro = True
        End If

        If icErro Then
            ' The message carries CdPessoaUsuaria, for example "Erro na validação da 5". The
            ' per-field details travel in the list.
            Throw New ErroValidacaoException(String.Format(("Erro na validação da {0}"), CdPessoaUsuaria.ToString), Nothing, lstException)
        End If
    End Sub

    ''' <summary>
    ''' Creates the receipt this link points to from the link's own values. It then replaces
    ''' NoRecebimento with the number returned by RecebimentoBO._incluir, so running it before
    ''' _incluir supplies the NoRecebimento that _validar checks.
    ''' </summary>
    Friend Sub _incluirRecebimento()

        With New RecebimentoBO(BDados)
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoRecebimento = CdTipoRecebimento
            .NoRecebimento = NoRecebimento
            .VlRecebimento = VlRecebimento
            .VlRecebimento = VlRecebimento
            .DtRecebimento = DtRecebimento
            ' DtRecebimento also fills the launch date and DtVencPro, so all three dates on the
            ' new receipt match.
            .DtLancamento = DtRecebimento
            .DtVencPro = DtRecebimento

            ' The assignment goes through the setter, so a new number raises this object's change
            ' flag.
            NoRecebimento = ._incluir()
        End With

    End Sub

    ''' <summary>
    ''' Loads the stored receipt by this link's two keys. It then overwrites only the value and the
    ''' three dates with this link's values before calling the receipt's _alterar.
    ''' </summary>
    Friend Sub _alterarRecebimento()
        With New RecebimentoBO(BDados)
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoRecebimento = NoRecebimento
            ._consultar()
            .VlRecebimento = VlRecebimento
            .VlRecebimento = VlRecebimento
            .DtRecebimento = DtRecebimento
            ' As in _incluirRecebimento, DtRecebimento feeds the launch date and DtVencPro as
            ' well.
            .DtLancamento = DtRecebimento
            .DtVencPro = DtRecebimento

            ._alterar()
        End With
    End Sub

    ''' <summary>
    ''' Finds the receipt by this object's own CdPessoaUsuaria and NoRecebimento, loads it and
    ''' deletes it through RecebimentoBO.
    ''' </summary>
    Friend Sub _excluirRecebimento(ByVal CdPessoaUsuaria As Integer, ByVal NoRecebimento As Integer)
        With New RecebimentoBO(BDados)
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoRecebimento = Me.NoRecebimento
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Passes the person, NF type and note number to the DAL without NoRecebimento. Unlike
    ''' _excluir, it makes no call to RecebimentoBO.
    ''' </summary>
    Friend Sub _excluirRecebimentoNotaSaida(CdPessoaUsuaria As Integer, CdTipoNF As Byte, NoNota As Integer)
        Dim _dalRecebimentoNotaSaida = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL()
        _dalRecebimentoNotaSaida._excluirRecebimentoNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Sub

#End Region
#Region "Metodos Compartilhados"
#End Region

End Class
