' Holds one receivable record together with the rules that load, check and write it through a
' data-access object from FabricaDeDados. Each tracked property setter raises a shared dirty flag
' when its value changes, and _consultar fills the properties from the first row the DAL returns
' and then clears that flag. _salvar routes to _incluir or _alterar. Both of these run _validar,
' which collects errors into one ErroValidacaoException and also recomputes the payment situation
' and the credit block date, unless the object is synchronizing. Depending on the receivable type,
' inserts and updates create, change or delete a linked bank-account entry whose number is kept in
' NoLanCcBancaria, and inserts may add a managerial-account entry. Person and CarCob lookups are
' cached and dropped when Contexto.IdConexao changes.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Validador

''' <summary>
''' All data access goes through the BancoDeDados held in _BDados. The public members that open a
''' connection (Pessoa, CarCobBO and _excluirRecebimento) also close it in a Finally block. The
''' Friend methods work with whatever connection state their caller has set up.
''' </summary>
Public Class ContaAReceberBO

#Region "'Propriedades"
    ''' <summary>
    ''' These are backing fields for the record's columns. The tracked properties below write them
    ''' only through setters that compare the old and new values, so loading data and then saving it
    ''' unchanged leaves the dirty flag as _consultar left it.
    ''' </summary>
    Private _cdAgencia As Integer
    Private _cdAgenciaContrapartida As Integer
    Private _cdBanco As Integer
    Private _cdBancoContrapartida As Integer
    Private _cdCarCob As Integer
    Private _cdCmc7 As String
    Private _cdConta As String
    Private _cdContaAReceber As Integer
    Private _cdContaContrapartida As Integer
    Private _cdFuncionario As Integer
    Private _cdOrigem As Byte
    Private _cdPessoa As Integer
    Private _cdPessoaAvalista As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdRecebimentoOrigem As Byte
    Private _cdTipoContaAReceber As Byte
    Private _dsObservacao As String
    Private _dtBloqueioCredito As Date
    Private _dtEmissao As Date
    Private _dtExcNegativo As Date
    Private _dtIncInsoluvel As Date
    Private _dtIncNegativo As Date
    Private _dtLanc As Date
    Private _dtProCarCob As Date
    Private _dtVencimento As Date
    Private _dtVencPro As Date
    Private _flLiberarXdiasJuros As Byte
    Private _icAvalista As Boolean
    Private _icEFechamento As Boolean
    Private _icLancamentoFeitoPeloSistema As Boolean
    Private _icSincronizado As Boolean
    Private _nmIdDocumento As String
    Private _noLanCcBancaria As Integer
    Private _noSituacaoPagamento As Byte
    Private _noTipoFaturamento As Integer
    Private _qtDiasAtraso As Integer
    Private _qtDiasPro As Integer
    Private _tpProCarCob As String
    Private _txMora As Decimal
    Private _vlAcrPag As Decimal
    Private _vlComJuros As Decimal
    Private _vlDebito As Decimal
    Private _vlDesPag As Decimal
    Private _vlPagamentos As Decimal
    Private _vlSaldo As Decimal
    ''' <summary>
    ''' The fields from here to _cdCgcCpf1, plus _dsSituacaoPagamento, are filled by _consultar.
    ''' However, _clonarObjeto does not copy them and _objetoEIgual does not compare them, so
    ''' changing only these fields never makes _registroFoiAlterado return True.
    ''' </summary>
    Private _dsTipoFaturamento As String
    Private _nmPessoa As String
    Private _nmFuncionario As String
    Private _nmPessoaAvalista As String
    Private _nmDescricao As String
    Private _nmContaReceber As String
    Private _dsOrigem As String
    Private _nmCarCob As String
    Private _cdTipoPessoa0 As Integer
    Private _cdTipoPessoa1 As Integer
    Private _cdCgcCpf0 As String
    Private _cdCgcCpf1 As String
    Private _dsSituacaoPagamento As String
    ''' <summary>
    ''' Holds the checksum read together with the record. _validar compares it with the current one
    ''' from the DAL before an Alterar save.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the save path in _salvar and which checks _validar applies. _icSincronizando makes
    ''' _validar return at once, and makes _incluir and _alterar skip the type lookup and all bank
    ''' and managerial-account side effects.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Every tracked property follows this pattern: the setter stores the value and sets
    ''' _icFoiAtualizado only when the new value differs. Assigning an equal value therefore never
    ''' marks the object. For the Integer and Byte properties, Nothing means 0.
    ''' </summary>
    Property CdAgencia() As Integer
        Get
            CdAgencia = _cdAgencia
        End Get
        Set(ByVal CdAgencia As Integer)
            If _cdAgencia <> CdAgencia Then
                _cdAgencia = CdAgencia
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The three contrapartida codes name the bank account that _incluirDebitoContaBanco and
    ''' _alterarDebitoContaBanco post to. _validar requires all three to be nonzero when the type
    ''' both sets FlDigCmc7 and generates a bank debit.
    ''' </summary>
    Property CdAgenciaContrapartida() As Integer
        Get
            CdAgenciaContrapartida = _cdAgenciaContrapartida
        End Get
        Set(ByVal CdAgenciaContrapartida As Integer)
            If _cdAgenciaContrapartida <> CdAgenciaContrapartida Then
                _cdAgenciaContrapartida = CdAgenciaContrapartida
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required, and checked against a BancoBO, only for types with FlDigBanco. It is also passed
    ''' to the cheque lookup in _validar.
    ''' </summary>
    Property CdBanco() As Integer
        Get
            CdBanco = _cdBanco
        End Get
        Set(ByVal CdBanco As Integer)
            If _cdBanco <> CdBanco Then
                _cdBanco = CdBanco
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdBancoContrapartida() As Integer
        Get
            CdBancoContrapartida = _cdBancoContrapartida
        End Get
        Set(ByVal CdBancoContrapartida As Integer)
            If _cdBancoContrapartida <> CdBancoContrapartida Then
                _cdBancoContrapartida = CdBancoContrapartida
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required by _validar and by ObterCarCob, which reuses its cached CarCobBO for as long as
    ''' this code stays the same.
    ''' </summary>
    Property CdCarCob() As Integer
        Get
            CdCarCob = _cdCarCob
        End Get
        Set(ByVal CdCarCob As Integer)
            If _cdCarCob <> CdCarCob Then
                _cdCarCob = CdCarCob
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' When the receivable type sets FlDigCmc7, _validar requires this value and checks it with
    ''' CMC7.ValidarCMC7. String setters compare with VB's &lt;&gt; operator, which treats Nothing
    ''' and an empty string as equal, so switching between the two does not mark the object.
    ''' </summary>
    Property CdCmc7() As String
        Get
            CdCmc7 = _cdCmc7
        End Get
        Set(ByVal CdCmc7 As String)
            If _cdCmc7 <> CdCmc7 Then
                _cdCmc7 = CdCmc7
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike CdContaContrapartida, this is a String. It is required only for types with
    ''' FlDigConta, and it is also passed to the cheque lookup.
    ''' </summary>
    Property CdConta() As String
        Get
            CdConta = _cdConta
        End Get
        Set(ByVal CdConta As String)
            If _cdConta <> CdConta Then
                _cdConta = CdConta
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This is one half of the key, together with CdPessoaUsuaria; _consultar,
    ''' _consultarRecebimentoBO and the DAL calls all need both. A value of 0 on _incluir makes it
    ''' fetch a new identifier from the DAL before validation.
    ''' </summary>
    Property CdContaAReceber() As Integer
        Get
            CdContaAReceber = _cdContaAReceber
        End Get
        Set(ByVal CdContaAReceber As Integer)
            If _cdContaAReceber <> CdContaAReceber Then
                _cdContaAReceber = CdContaAReceber
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdContaContrapartida() As Integer
        Get
            CdContaContrapartida = _cdContaContrapartida
        End Get
        Set(ByVal CdContaContrapartida As Integer)
            If _cdContaContrapartida <> CdContaContrapartida Then
                _cdContaContrapartida = CdContaContrapartida
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required by _validar, where 0 counts as missing.
    ''' </summary>
    Property CdFuncionario() As Integer
        Get
            CdFuncionario = _cdFuncionario
        End Get
        Set(ByVal CdFuncionario As Integer)
            If _cdFuncionario <> CdFuncionario Then
                _cdFuncionario = CdFuncionario
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdOrigem() As Byte
        Get
            CdOrigem = _cdOrigem
        End Get
        Set(ByVal CdOrigem As Byte)
            If _cdOrigem <> CdOrigem Then
                _cdOrigem = CdOrigem
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The sacado's code. _validar requires it, checks it through the cached PessoaBO and loads it
    ''' as a ClienteBO for the credit-block rules. Changing it makes the next _obterPessoa call
    ''' reread the person.
    ''' </summary>
    Property CdPessoa() As Integer
        Get
            CdPessoa = _cdPessoa
        End Get
        Set(ByVal CdPessoa As Integer)
            If _cdPessoa <> CdPessoa Then
                _cdPessoa = CdPessoa
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' When nonzero, _validar loads it as a ClienteBO under the same CdPessoaUsuaria and rejects
    ''' the record if that lookup yields no name. This guarantor's credit situation can be set to
    ''' blocked during validation.
    ''' </summary>
    Property CdPessoaAvalista() As Integer
        Get
            CdPessoaAvalista = _cdPessoaAvalista
        End Get
        Set(ByVal CdPessoaAvalista As Integer)
            If _cdPessoaAvalista <> CdPessoaAvalista Then
                _cdPessoaAvalista = CdPessoaAvalista
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The second key part. ObterCarCob also refuses to run when it is 0, even though the value is
    ''' not passed to the CarCobBO.
    ''' </summary>
    Property CdPessoaUsuaria() As Integer
        Get
            CdPessoaUsuaria = _cdPessoaUsuaria
        End Get
        Set(ByVal CdPessoaUsuaria As Integer)
            If _cdPessoaUsuaria <> CdPessoaUsuaria Then
                _cdPessoaUsuaria = CdPessoaUsuaria
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdRecebimentoOrigem() As Byte
        Get
            CdRecebimentoOrigem = _cdRecebimentoOrigem
        End Get
        Set(ByVal CdRecebimentoOrigem As Byte)
            If _cdRecebimentoOrigem <> CdRecebimentoOrigem Then
                _cdRecebimentoOrigem = CdRecebimentoOrigem
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The TipoContaAReceberBO loaded from this code decides which fields _validar requires and
    ''' whether inserts and updates touch a bank-account entry. _validar loads it only when the code
    ''' is above 0.
    ''' </summary>
    Property CdTipoContaAReceber() As Byte
        Get
            CdTipoContaAReceber = _cdTipoContaAReceber
        End Get
        Set(ByVal CdTipoContaAReceber As Byte)
            If _cdTipoContaAReceber <> CdTipoContaAReceber Then
                _cdTipoContaAReceber = CdTipoContaAReceber
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsObservacao() As String
        Get
            DsObservacao = _dsObservacao
        End Get
        Set(ByVal DsObservacao As String)
            If _dsObservacao <> DsObservacao Then
                _dsObservacao = DsObservacao
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Recomputed by _validar on every save that is not synchronizing, so a value set by the caller
    ''' can be cleared there or moved later.
    ''' </summary>
    Property DtBloqueioCredito() As Date
        Get
            DtBloqueioCredito = _dtBloqueioCredito
        End Get
        Set(ByVal DtBloqueioCredito As Date)
            If _dtBloqueioCredito <> DtBloqueioCredito Then
                _dtBloqueioCredito = DtBloqueioCredito
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtEmissao() As Date
        Get
            DtEmissao = _dtEmissao
        End Get
        Set(ByVal DtEmissao As Date)
            If _dtEmissao <> DtEmissao Then
                _dtEmissao = DtEmissao
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtExcNegativo() As Date
        Get
            DtExcNegativo = _dtExcNegativo
        End Get
        Set(ByVal DtExcNegativo As Date)
            If _dtExcNegativo <> DtExcNegativo Then
                _dtExcNegativo = DtExcNegativo
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtIncInsoluvel() As Date
        Get
            DtIncInsoluvel = _dtIncInsoluvel
        End Get
        Set(ByVal DtIncInsoluvel As Date)
            If _dtIncInsoluvel <> DtIncInsoluvel Then
                _dtIncInsoluvel = DtIncInsoluvel
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtIncNegativo() As Date
        Get
            DtIncNegativo = _dtIncNegativo
        End Get
        Set(ByVal DtIncNegativo As Date)
            If _dtIncNegativo <> DtIncNegativo Then
                _dtIncNegativo = DtIncNegativo
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' _incluir compares this with the company's start date for managerial-account control before
    ''' adding a managerial entry.
    ''' </summary>
    Property DtLanc() As Date
        Get
            DtLanc = _dtLanc
        End Get
        Set(ByVal DtLanc As Date)
            If _dtLanc <> DtLanc Then
                _dtLanc = DtLanc
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtProCarCob() As Date
        Get
            DtProCarCob = _dtProCarCob
        End Get
        Set(ByVal DtProCarCob As Date)
            If _dtProCarCob <> DtProCarCob Then
                _dtProCarCob = DtProCarCob
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Also used as the planned date of the linked bank entry. _validar requires it and rejects a
    ''' DtVencPro that is earlier than it.
    ''' </summary>
    Property DtVencimento() As Date
        Get
            DtVencimento = _dtVencimento
        End Get
        Set(ByVal DtVencimento As Date)
            If _dtVencimento <> DtVencimento Then
                _dtVencimento = DtVencimento
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' When set, it must not be earlier than DtVencimento. It is also the base date to which the
    ''' company's QtBloqAutCredito days are added to get the credit block date.
    ''' </summary>
    Property DtVencPro() As Date
        Get
            DtVencPro = _dtVencPro
        End Get
        Set(ByVal DtVencPro As Date)
            If _dtVencPro <> DtVencPro Then
                _dtVencPro = DtVencPro
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property FlLiberarXdiasJuros() As Byte
        Get
            FlLiberarXdiasJuros = _flLiberarXdiasJuros
        End Get
        Set(ByVal FlLiberarXdiasJuros As Byte)
            If _flLiberarXdiasJuros <> FlLiberarXdiasJuros Then
                _flLiberarXdiasJuros = FlLiberarXdiasJuros
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcAvalista() As Boolean
        Get
            IcAvalista = _icAvalista
        End Get
        Set(ByVal IcAvalista As Boolean)
            If _icAvalista <> IcAvalista Then
                _icAvalista = IcAvalista
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcEFechamento() As Boolean
        Get
            IcEFechamento = _icEFechamento
        End Get
        Set(ByVal IcEFechamento As Boolean)
            If _icEFechamento <> IcEFechamento Then
                _icEFechamento = IcEFechamento
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' When the company controls assets and liabilities in managerial accounts and the type
    ''' generates no bank debit, _incluir refuses the insert unless this is True.
    ''' </summary>
    Property IcLancamentoFeitoPeloSistema() As Boolean
        Get
            IcLancamentoFeitoPeloSistema = _icLancamentoFeitoPeloSistema
        End Get
        Set(ByVal IcLancamentoFeitoPeloSistema As Boolean)
            If _icLancamentoFeitoPeloSistema <> IcLancamentoFeitoPeloSistema Then
                _icLancamentoFeitoPeloSistema = IcLancamentoFeitoPeloSistema
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcSincronizado() As Boolean
        Get
            IcSincronizado = _icSincronizado
        End Get
        Set(ByVal IcSincronizado As Boolean)
            If _icSincronizado <> IcSincronizado Then
                _icSincronizado = IcSincronizado
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Required by _validar when the type sets FlDigNumero. It is also copied to the bank entry's
    ''' IdLancamento and to the ConsultaChequeBO.
    ''' </summary>
    Property NmIdDocumento() As String
        Get
            NmIdDocumento = _nmIdDocumento
        End Get
        Set(ByVal NmIdDocumento As String)
            If _nmIdDocumento <> NmIdDocumento Then
                _nmIdDocumento = NmIdDocumento
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The number of the linked bank-account entry, or 0 when there is none.
    ''' _incluirDebitoContaBanco sets it from the new entry, and _alterar sets it back to 0 after
    ''' deleting the entry. Whether it is 0 decides which branch _alterar takes.
    ''' </summary>
    Property NoLanCcBancaria() As Integer
        Get
            NoLanCcBancaria = _noLanCcBancaria
        End Get
        Set(ByVal NoLanCcBancaria As Integer)
            If _noLanCcBancaria <> NoLanCcBancaria Then
                _noLanCcBancaria = NoLanCcBancaria
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Overwritten by _validar from VlSaldo and VlDebito, so a value set by the caller survives
    ''' only when IcSincronizando skips validation.
    ''' </summary>
    Property NoSituacaoPagamento() As Byte
        Get
            NoSituacaoPagamento = _noSituacaoPagamento
        End Get
        Set(ByVal NoSituacaoPagamento As Byte)
            If _noSituacaoPagamento <> NoSituacaoPagamento Then
                _noSituacaoPagamento = NoSituacaoPagamento
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoTipoFaturamento() As Integer
        Get
            NoTipoFaturamento = _noTipoFaturamento
        End Get
        Set(ByVal NoTipoFaturamento As Integer)
            If _noTipoFaturamento <> NoTipoFaturamento Then
                _noTipoFaturamento = NoTipoFaturamento
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property QtDiasAtraso() As Integer
        Get
            QtDiasAtraso = _qtDiasAtraso
        End Get
        Set(ByVal QtDiasAtraso As Integer)
            If _qtDiasAtraso <> QtDiasAtraso Then
                _qtDiasAtraso = QtDiasAtraso
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property QtDiasPro() As Integer
        Get
            QtDiasPro = _qtDiasPro
        End Get
        Set(ByVal QtDiasPro As Integer)
            If _qtDiasPro <> QtDiasPro Then
                _qtDiasPro = QtDiasPro
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property TpProCarCob() As String
        Get
            TpProCarCob = _tpProCarCob
        End Get
        Set(ByVal TpProCarCob As String)
            If _tpProCarCob <> TpProCarCob Then
                _tpProCarCob = TpProCarCob
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property TxMora() As Decimal
        Get
            TxMora = _txMora
        End Get
        Set(ByVal TxMora As Decimal)
            If _txMora <> TxMora Then
                _txMora = TxMora
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlAcrPag() As Decimal
        Get
            VlAcrPag = _vlAcrPag
        End Get
        Set(ByVal VlAcrPag As Decimal)
            If _vlAcrPag <> VlAcrPag Then
                _vlAcrPag = VlAcrPag
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlComJuros() As Decimal
        Get
            VlComJuros = _vlComJuros
        End Get
        Set(ByVal VlComJuros As Decimal)
            If _vlComJuros <> VlComJuros Then
                _vlComJuros = VlComJuros
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The linked bank entry is posted as the negative of this amount, and _validar's
    ''' partial-payment test compares VlSaldo with it.
    ''' </summary>
    Property VlDebito() As Decimal
        Get
            VlDebito = _vlDebito
        End Get
        Set(ByVal VlDebito As Decimal)
            If _vlDebito <> VlDebito Then
                _vlDebito = VlDebito
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlDesPag() As Decimal
        Get
            VlDesPag = _vlDesPag
        End Get
        Set(ByVal VlDesPag As Decimal)
            If _vlDesPag <> VlDesPag Then
                _vlDesPag = VlDesPag
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlPagamentos() As Decimal
        Get
            VlPagamentos = _vlPagamentos
        End Get
        Set(ByVal VlPagamentos As Decimal)
            If _vlPagamentos <> VlPagamentos Then
                _vlPagamentos = VlPagamentos
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' This value alone decides, in _validar, whether the record counts as settled, partly paid or
    ''' pending.
    ''' </summary>
    Property VlSaldo() As Decimal
        Get
            VlSaldo = _vlSaldo
        End Get
        Set(ByVal VlSaldo As Decimal)
            If _vlSaldo <> VlSaldo Then
                _vlSaldo = VlSaldo
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsTipoFaturamento() As String
        Get
            DsTipoFaturamento = _dsTipoFaturamento
        End Get
        Set(ByVal DsTipoFaturamento As String)
            If _dsTipoFaturamento <> DsTipoFaturamento Then
                _dsTipoFaturamento = DsTipoFaturamento
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Its trimmed text follows the fixed prefix in the history of the bank entry.
    ''' </summary>
    Property NmPessoa() As String
        Get
            NmPessoa = _nmPessoa
        End Get
        Set(ByVal NmPessoa As String)
            If _nmPessoa <> NmPessoa Then
                _nmPessoa = NmPessoa
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmFuncionario() As String
        Get
            NmFuncionario = _nmFuncionario
        End Get
        Set(ByVal NmFuncionario As String)
            If _nmFuncionario <> NmFuncionario Then
                _nmFuncionario = NmFuncionario
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmPessoaAvalista() As String
        Get
            NmPessoaAvalista = _nmPessoaAvalista
        End Get
        Set(ByVal NmPessoaAvalista As String)
            If _nmPessoaAvalista <> NmPessoaAvalista Then
                _nmPessoaAvalista = NmPessoaAvalista
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmDescricao() As String
        Get
            NmDescricao = _nmDescricao
        End Get
        Set(ByVal NmDescricao As String)
            If _nmDescricao <> NmDescricao Then
                _nmDescricao = NmDescricao
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmContaReceber() As String
        Get
            NmContaReceber = _nmContaReceber
        End Get
        Set(ByVal NmContaReceber As String)
            If _nmContaReceber <> NmContaReceber Then
                _nmContaReceber = NmContaReceber
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsOrigem() As String
        Get
            DsOrigem = _dsOrigem
        End Get
        Set(ByVal DsOrigem As String)
            If _dsOrigem <> DsOrigem Then
                _dsOrigem = DsOrigem
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmCarCob() As String
        Get
            NmCarCob = _nmCarCob
        End Get
        Set(ByVal NmCarCob As String)
            If _nmCarCob <> NmCarCob Then
                _nmCarCob = NmCarCob
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdTipoPessoa0() As Integer
        Get
            CdTipoPessoa0 = _cdTipoPessoa0
        End Get
        Set(ByVal CdTipoPessoa0 As Integer)
            If _cdTipoPessoa0 <> CdTipoPessoa0 Then
                _cdTipoPessoa0 = CdTipoPessoa0
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdTipoPessoa1() As Integer
        Get
            CdTipoPessoa1 = _cdTipoPessoa1
        End Get
        Set(ByVal CdTipoPessoa1 As Integer)
            If _cdTipoPessoa1 <> CdTipoPessoa1 Then
                _cdTipoPessoa1 = CdTipoPessoa1
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdCgcCpf0() As String
        Get
            CdCgcCpf0 = _cdCgcCpf0
        End Get
        Set(ByVal CdCgcCpf0 As String)
            If _cdCgcCpf0 <> CdCgcCpf0 Then
                _cdCgcCpf0 = CdCgcCpf0
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdCgcCpf1() As String
        Get
            CdCgcCpf1 = _cdCgcCpf1
        End Get
        Set(ByVal CdCgcCpf1 As String)
            If _cdCgcCpf1 <> CdCgcCpf1 Then
                _cdCgcCpf1 = CdCgcCpf1
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsSituacaoPagamento() As String
        Get
            DsSituacaoPagamento = _dsSituacaoPagamento
        End Get
        Set(ByVal DsSituacaoPagamento As String)
            If _dsSituacaoPagamento <> DsSituacaoPagamento Then
                _dsSituacaoPagamento = DsSituacaoPagamento
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the tracked properties, this setter and the two after it never touch
    ''' _icFoiAtualizado. _consultar stores 0 here when the column is null.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            NoCheckSum = _noCheckSum
        End Get
        Set(ByVal NoCheckSum As Integer)
            _noCheckSum = NoCheckSum
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            NoEdicaoObjeto = _noEdicaoObjeto
        End Get
        Set(ByVal NoEdicaoObjeto As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = NoEdicaoObjeto
        End Set
    End Property
    Property IcSincronizando() As Boolean
        Get
            IcSincronizando = _icSincronizando
        End Get
        Set(ByVal IcSincronizando As Boolean)
            _icSincronizando = IcSincronizando
        End Set
    End Property

    ''' <summary>
    ''' A read-only view of the database object. Only the constructor and DefinirBDados replace it,
    ''' and every helper object this class creates is built on it.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Only the database handle is set here. All other fields start at their type defaults, and
    ''' FoiAtualizado returns False until a tracked property changes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Resets the persisted and descriptive fields directly instead of through the properties. The
    ''' dirty flag, NoEdicaoObjeto, IcSincronizando, the database handle and the cached person and
    ''' CarCob objects keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = Nothing
        _cdAgenciaContrapartida = Nothing
        _cdBanco = Nothing
        _cdBancoContrapartida = Nothing
        _cdCarCob = Nothing
        ' Strings are reset to String.Empty, while numbers, dates and flags go to Nothing, which
        ' means 0, Date.MinValue and False. This matches what _consultar stores for null columns.
        _cdCmc7 = String.Empty
        _cdConta = String.Empty
        _cdContaAReceber = Nothing
        _cdContaContrapartida = Nothing
        _cdFuncionario = Nothing
        _cdOrigem = Nothing
        _cdPessoa = Nothing
        _cdPessoaAvalista = Nothing
        _cdPessoaUsuaria = Nothing
        _cdRecebimentoOrigem = Nothing
        _cdTipoContaAReceber = Nothing
        _dsObservacao = String.Empty
        _dtBloqueioCredito = Nothing
        _dtEmissao = Nothing
        _dtExcNegativo = Nothing
        _dtIncInsoluvel = Nothing
        _dtIncNegativo = Nothing
        _dtLanc = Nothing
        _dtProCarCob = Nothing
        _dtVencimento = Nothing
        _dtVencPro = Nothing
        _flLiberarXdiasJuros = Nothing
        _icAvalista = Nothing
        _icEFechamento = Nothing
        _icLancamentoFeitoPeloSistema = Nothing
        _icSincronizado = Nothing
        _nmIdDocumento = String.Empty
        _noLanCcBancaria = Nothing
        _noSituacaoPagamento = Nothing
        _noTipoFaturamento = Nothing
        _qtDiasAtraso = Nothing
        _qtDiasPro = Nothing
        _tpProCarCob = String.Empty
        _txMora = Nothing
        _vlAcrPag = Nothing
        _vlComJuros = Nothing
        _vlDebito = Nothing
        _vlDesPag = Nothing
        _vlPagamentos = Nothing
        _vlSaldo = Nothing
        _dsTipoFaturamento = String.Empty
        _nmPessoa = String.Empty
        _nmFuncionario = String.Empty
        _nmPessoaAvalista = String.Empty
        _nmDescricao = String.Empty
        _nmContaReceber = String.Empty
        _dsOrigem = String.Empty
        _nmCarCob = String.Empty
        _dsSituacaoPagamento = String.Empty
        _cdTipoPessoa0 = Nothing
        _cdTipoPessoa1 = Nothing
        _cdCgcCpf0 = String.Empty
        _cdCgcCpf1 = String.Empty
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' _consultar. It does not compare with the database; _registroFoiAlterado does that.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Lets a caller move an existing instance onto another database handle, as _excluirRecebimento
    ''' does for each RecebimentoBO it deletes.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Opens the connection, returns the cached or freshly read PessoaBO from _obterPessoa, and
    ''' closes the connection in Finally even when the lookup throws. IcRefresh True forces a reread
    ''' even if the cached person has the same code.
    ''' </summary>
    Public Function Pessoa(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        Try
            BDados.AbrirConexao()
            Return _obterPessoa(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The same wrapper around ObterCarCob. The Return inside Try still runs Finally, so the
    ''' connection is closed before the caller receives the object.
    ''' </summary>
    Public Function CarCobBO(Optional ByVal IcRefresh As Boolean = False) As CarCobBO
        Try
            BDados.AbrirConexao()
            Return ObterCarCob(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Deletes every receipt tied to this record. The list comes from _consultarRecebimentoBO,
    ''' which needs CdContaAReceber and CdPessoaUsuaria, and each receipt is pointed at this handle
    ''' before its own _excluir runs. If one deletion throws, the receipts after it are not
    ''' processed, and the connection is still closed.
    ''' </summary>
    Public Sub _excluirRecebimento()
        Dim recebimentos As List(Of RecebimentoBO)

        Try
            BDados.AbrirConexao()
            ' The reader is closed inside _consultarRecebimentoBO before the loop starts, so the
            ' deletions do not run while it is open.
            recebimentos = _consultarRecebimentoBO()

            For Each recebimento As RecebimentoBO In recebimentos
                With recebimento
                    .DefinirBDados(BDados)
                    ._excluir()
                End With
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Métodos Friend"
    '! <summary>
    '! Consulta a instância desta classe chamando o método correspondente da classe DAL. Após a
    '! consulta ser efetuada, FoiAtualizado passa a retornar False.
    '! </summary>
    Friend Sub _consultar()
        ' Both key parts must be nonzero. Nothing here means 0, so a key of 0 is treated as
        ' missing.
        If CdContaAReceber = Nothing OrElse CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContaAReceber, não foi informado o código para pesquisa")
        End If

        Dim DAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()
        Dim _dataReader As DbDataReader = Nothing

        Try
            ' Only the two key codes carry real values. Every other filter argument gets 0,
            ' Date.MinValue or an empty string.
            _dataReader = DAL._consultar(BDados, CdContaAReceber, 0, CdPessoaUsuaria, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, 0, "", "")

            ' Only the first row is read. When no row comes back, the properties keep their
            ' previous values, but the dirty flag is still cleared below.
            If _dataReader.Read() Then
                ' Every column follows the same rule: a database null becomes Nothing for numbers,
                ' dates and flags, and String.Empty for text. Values go through the property
                ' setters, which convert the column's object with VB's implicit conversions and
                ' raise the dirty flag on a change.
                If _dataReader("Cd_Agencia") IsNot DBNull.Value Then
                    CdAgencia = _dataReader("Cd_Agencia")
                Else
                    CdAgencia = Nothing
                End If
                If _dataReader("Cd_AgenciaContrapartida") IsNot DBNull.Value Then
                    CdAgenciaContrapartida = _dataReader("Cd_AgenciaContrapartida")
                Else
                    CdAgenciaContrapartida = Nothing
                End If
                If _dataReader("Cd_Banco") IsNot DBNull.Value Then
                    CdBanco = _dataReader("Cd_Banco")
                Else
                    CdBanco = Nothing
                End If
                If _dataReader("Cd_BancoContrapartida") IsNot DBNull.Value Then
                    CdBancoContrapartida = _dataReader("Cd_BancoContrapartida")
                Else
                    CdBancoContrapartida = Nothing
                End If
                If _dataReader("Cd_CarCob") IsNot DBNull.Value Then
                    CdCarCob = _dataReader("Cd_CarCob")
                Else
                    CdCarCob = Nothing
                End If
                If _dataReader("Cd_Cmc7") IsNot DBNull.Value Then
                    CdCmc7 = _dataReader("Cd_Cmc7")
                Else
                    CdCmc7 = String.Empty
                End If
                If _dataReader("Cd_Conta") IsNot DBNull.Value Then
                    CdConta = _dataReader("Cd_Conta")
                Else
                    CdConta = String.Empty
                End If
                If _dataReader("Cd_ContaAReceber") IsNot DBNull.Value Then
                    CdContaAReceber = _dataReader("Cd_ContaAReceber")
                Else
                    CdContaAReceber = Nothing
                End If
                If _dataReader("Cd_ContaContrapartida") IsNot DBNull.Value Then
                    CdContaContrapartida = _dataReader("Cd_ContaContrapartida")
                Else
                    CdContaContrapartida = Nothing
                End If
                If _dataReader("Cd_Funcionario") IsNot DBNull.Value Then
                    CdFuncionario = _dataReader("Cd_Funcionario")
                Else
                    CdFuncionario = Nothing
                End If
                If _dataReader("Cd_Origem") IsNot DBNull.Value Then
                    CdOrigem = _dataReader("Cd_Origem")
                Else
                    CdOrigem = Nothing
                End If
                If _dataReader("Cd_Pessoa") IsNot DBNull.Value Then
                    CdPessoa = _dataReader("Cd_Pessoa")
                Else
                    CdPessoa = Nothing
                End If
                If _dataReader("Cd_PessoaAvalista") IsNot DBNull.Value Then
                    CdPessoaAvalista = _dataReader("Cd_PessoaAvalista")
                Else
                    CdPessoaAvalista = Nothing
                End If
                If _dataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = _dataReader("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If _dataReader("Cd_RecebimentoOrigem") IsNot DBNull.Value Then
                    CdRecebimentoOrigem = _dataReader("Cd_RecebimentoOrigem")
                Else
                    CdRecebimentoOrigem = Nothing
                End If
                If _dataReader("Cd_TipoContaAReceber") IsNot DBNull.Value Then
                    CdTipoContaAReceber = _dataReader("Cd_TipoContaAReceber")
                Else
                    CdTipoContaAReceber = Nothing
                End If
                If _dataReader("Ds_Observacao") IsNot DBNull.Value Then
                    DsObservacao = _dataReader("Ds_Observacao")
                Else
                    DsObservacao = String.Empty
                End If
                If _dataReader("Dt_BloqueioCredito") IsNot DBNull.Value Then
                    DtBloqueioCredito = _dataReader("Dt_BloqueioCredito")
                Else
                    DtBloqueioCredito = Nothing
                End If
                If _dataReader("Dt_Emissao") IsNot DBNull.Value Then
                    DtEmissao = _dataReader("Dt_Emissao")
                Else
                    DtEmissao = Nothing
                End If
                If _dataReader("Dt_ExcNegativo") IsNot DBNull.Value Then
                    DtExcNegativo = _dataReader("Dt_ExcNegativo")
                Else
                    DtExcNegativo = Nothing
                End If
                If _dataReader("Dt_IncInsoluvel") IsNot DBNull.Value Then
                    DtIncInsoluvel = _dataReader("Dt_IncInsoluvel")
                Else
                    DtIncInsoluvel = Nothing
                End If
                If _dataReader("Dt_IncNegativo") IsNot DBNull.Value Then
                    DtIncNegativo = _dataReader("Dt_IncNegativo")
                Else
                    DtIncNegativo = Nothing
                End If
                If _dataReader("Dt_Lanc") IsNot DBNull.Value Then
                    DtLanc = _dataReader("Dt_Lanc")
                Else
                    DtLanc = Nothing
                End If
                If _dataReader("Dt_ProCarCob") IsNot DBNull.Value Then
                    DtProCarCob = _dataReader("Dt_ProCarCob")
                Else
                    DtProCarCob = Nothing
                End If
                If _dataReader("Dt_Vencimento") IsNot DBNull.Value Then
                    DtVencimento = _dataReader("Dt_Vencimento")
                Else
                    DtVencimento = Nothing
                End If
                If _dataReader("Dt_VencPro") IsNot DBNull.Value Then
                    DtVencPro = _dataReader("Dt_VencPro")
                Else
                    DtVencPro = Nothing
                End If
                If _dataReader("Fl_LiberarXdiasJuros") IsNot DBNull.Value Then
                    FlLiberarXdiasJuros = _dataReader("Fl_LiberarXdiasJuros")
                Else
                    FlLiberarXdiasJuros = Nothing
                End If
                If _dataReader("Ic_Avalista") IsNot DBNull.Value Then
                    IcAvalista = _dataReader("Ic_Avalista")
                Else
                    IcAvalista = Nothing
                End If
                If _dataReader("Ic_EFechamento") IsNot DBNull.Value Then
                    IcEFechamento = _dataReader("Ic_EFechamento")
                Else
                    IcEFechamento = Nothing
                End If
                If _dataReader("Ic_LancamentoFeitoPeloSistema") IsNot DBNull.Value Then
                    IcLancamentoFeitoPeloSistema = _dataReader("Ic_LancamentoFeitoPeloSistema")
                Else
                    IcLancamentoFeitoPeloSistema = Nothing
                End If
                If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = _dataReader("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If _dataReader("Nm_IdDocumento") IsNot DBNull.Value Then
                    NmIdDocumento = _dataReader("Nm_IdDocumento")
                Else
                    NmIdDocumento = String.Empty
                End If
                If _dataReader("No_LanCcBancaria") IsNot DBNull.Value Then
                    NoLanCcBancaria = _dataReader("No_LanCcBancaria")
                Else
                    NoLanCcBancaria = Nothing
                End If
                If _dataReader("No_SituacaoPagamento") IsNot DBNull.Value Then
                    NoSituacaoPagamento = _dataReader("No_SituacaoPagamento")
                Else
                    NoSituacaoPagamento = Nothing
                End If
                If _dataReader("No_TipoFaturamento") IsNot DBNull.Value Then
                    NoTipoFaturamento = _dataReader("No_TipoFaturamento")
                Else
                    NoTipoFaturamento = Nothing
                End If
                If _dataReader("Qt_DiasAtraso") IsNot DBNull.Value Then
                    QtDiasAtraso = _dataReader("Qt_DiasAtraso")
                Else
                    QtDiasAtraso = Nothing
                End If
                If _dataReader("Qt_DiasPro") IsNot DBNull.Value Then
                    QtDiasPro = _dataReader("Qt_DiasPro")
                Else
                    QtDiasPro = Nothing
                End If
                If _dataReader("Tp_ProCarCob") IsNot DBNull.Value Then
                    TpProCarCob = _dataReader("Tp_ProCarCob")
                Else
                    TpProCarCob = String.Empty
                End If
                If _dataReader("Tx_Mora") IsNot DBNull.Value Then
                    TxMora = _dataReader("Tx_Mora")
                Else
                    TxMora = Nothing
                End If
                If _dataReader("Vl_AcrPag") IsNot DBNull.Value Then
                    VlAcrPag = _dataReader("Vl_AcrPag")
                Else
                    VlAcrPag = Nothing
                End If
                If _dataReader("Vl_ComJuros") IsNot DBNull.Value Then
                    VlComJuros = _dataReader("Vl_ComJuros")
                Else
                    VlComJuros = Nothing
                End If
                If _dataReader("Vl_Debito") IsNot DBNull.Value Then
                    VlDebito = _dataReader("Vl_Debito")
                Else
                    VlDebito = Nothing
                End If
                If _dataReader("Vl_DesPag") IsNot DBNull.Value Then
                    VlDesPag = _dataReader("Vl_DesPag")
                Else
                    VlDesPag = Nothing
                End If
                If _dataReader("Vl_Pagamentos") IsNot DBNull.Value Then
                    VlPagamentos = _dataReader("Vl_Pagamentos")
                Else
                    VlPagamentos = Nothing
                End If
                If _dataReader("Vl_Saldo") IsNot DBNull.Value Then
                    VlSaldo = _dataReader("Vl_Saldo")
                Else
                    VlSaldo = Nothing
                End If
                If _dataReader("Ds_TipoFaturamento") IsNot DBNull.Value Then
                    DsTipoFaturamento = _dataReader("Ds_TipoFaturamento")
                Else
                    DsTipoFaturamento = String.Empty
                End If
                If _dataReader("Nm_Pessoa") IsNot DBNull.Value Then
                    NmPessoa = _dataReader("Nm_Pessoa")
                Else
                    NmPessoa = String.Empty
                End If
                If _dataReader("Nm_Funcionario") IsNot DBNull.Value Then
                    NmFuncionario = _dataReader("Nm_Funcionario")
                Else
                    NmFuncionario = String.Empty
                End If
                If _dataReader("Nm_PessoaAvalista") IsNot DBNull.Value Then
                    NmPessoaAvalista = _dataReader("Nm_PessoaAvalista")
                Else
                    NmPessoaAvalista = String.Empty
                End If
                If _dataReader("Nm_Descricao") IsNot DBNull.Value Then
                    NmDescricao = _dataReader("Nm_Descricao")
                Else
                    NmDescricao = String.Empty
                End If
                If _dataReader("Nm_ContaReceber") IsNot DBNull.Value Then
                    NmContaReceber = _dataReader("Nm_ContaReceber")
                Else
                    NmContaReceber = String.Empty
                End If
                If _dataReader("Ds_Origem") IsNot DBNull.Value Then
                    DsOrigem = _dataReader("Ds_Origem")
                Else
                    DsOrigem = String.Empty
                End If
                If _dataReader("Nm_CarCob") IsNot DBNull.Value Then
                    NmCarCob = _dataReader("Nm_CarCob")
                Else
                    NmCarCob = String.Empty
                End If
                If _dataReader("Ds_SituacaoPagamento") IsNot DBNull.Value Then
                    DsSituacaoPagamento = _dataReader("Ds_SituacaoPagamento")
                Else
                    DsSituacaoPagamento = String.Empty
                End If
                If _dataReader("Cd_TipoPessoa0") IsNot DBNull.Value Then
                    CdTipoPessoa0 = _dataReader("Cd_TipoPessoa0")
                Else
                    CdTipoPessoa0 = Nothing
                End If
                If _dataReader("Cd_TipoPessoa1") IsNot DBNull.Value Then
                    CdTipoPessoa1 = _dataReader("Cd_TipoPessoa1")
                Else
                    CdTipoPessoa1 = Nothing
                End If
                If _dataReader("Cd_CgcCpf0") IsNot DBNull.Value Then
                    CdCgcCpf0 = _dataReader("Cd_CgcCpf0")
                Else
                    CdCgcCpf0 = String.Empty
                End If
                If _dataReader("Cd_CgcCpf1") IsNot DBNull.Value Then
                    CdCgcCpf1 = _dataReader("Cd_CgcCpf1")
                Else
                    CdCgcCpf1 = String.Empty
                End If
                ' _validar later compares this value with the database's current checksum on an
                ' Alterar save, so it has to come from this read.
                If _dataReader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = _dataReader("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Cleared after all the setters have run, because assigning the loaded values flips
            ' the flag. The object now counts as unchanged until a caller sets something.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally so that a failing conversion above does not leave it
            ' open. This method leaves the connection itself to the caller.
            If _dataReader IsNot Nothing Then
                _dataReader.Close()
            End If
        End Try
    End Sub
    '! <summary>
    '! Salva a instância desta classe. Caso o valor da propriedade NoEdicaoObjeto esteja definido
    '! como incluir ou como alterar, chama métodos específicos. Caso contrário, consulta o objeto
    '! e verifica se o mesmo já existe, para então determinar se deve alterar ou incluir um registro.
    '! </summary>
    Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar takes priority; any other NoEdicaoObjeto asks the DAL
            ' whether the key already exists. Only the Alterar value turns on the checksum test in
            ' _validar, so a save routed through _existe updates without that test.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim DAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()

                ' If CdContaAReceber is still 0 and the DAL reports no match, _incluir fetches a
                ' new identifier before writing.
                If DAL._existe(BDados, CdContaAReceber, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '! <summary>
    '! Insere um novo registro de contaReceber referente à instância da classe.
    '! </summary>
    Friend Function _incluir() As Integer
        Dim DAL As IContaAReceberDAL

        Try
            DAL = FabricaDeDados.FabricarContaAReceberDAL()

            ' A key of 0 means the record is new. The identifier comes from the DAL before
            ' _validar runs, so the required-key check passes and validation messages carry the
            ' new number.
            If CdContaAReceber = Nothing Then
                CdContaAReceber = _consultarIdentificadorContaAReceber(DAL)
            End If

            _validar()

            ' The type is loaded before the insert because it decides, before the row is written,
            ' whether a bank entry must be created or the insert must be refused.
            Dim tpContaAReceber As TipoContaAReceberBO = New TipoContaAReceberBO(BDados)

            If Not IcSincronizando Then
                With tpContaAReceber
                    .CdTipoContaAReceber = Me.CdTipoContaAReceber
                    ._consultar()
                End With

                ' An empty NmContaReceber after _consultar is taken to mean the type code was not
                ' found.
                If tpContaAReceber.NmContaReceber = String.Empty Then
                    Throw New Exception("Erro na consuta do TipoContaAReceber do ContaAReceber")
                End If

                ' The bank entry is created before DAL._incluir so that the number it leaves in
                ' NoLanCcBancaria is written with the row. Without a bank debit, a company that
                ' controls assets and liabilities in managerial accounts accepts only records
                ' flagged as made by the system.
                If tpContaAReceber.IcGeraDebitoContaBanco Then
                    _incluirDebitoContaBanco()
                ElseIf Contexto.EmpresaUsuariaBO.IcControlarAtivoPassivoEmContaGerencial Then
                    If Not IcLancamentoFeitoPeloSistema Then
                        Throw New Exception("Não é permitido incluir conta a receber sem reflexo na conta gerencial, quando a empresa faz controle de ativo e passivo em conta gerencial")
                    End If
                End If
            End If

            ' Writes the row. Anything above can still throw without this row being written, but a
            ' bank entry created above is not undone in this method.
            DAL._incluir(BDados, Me)

            If Not IcSincronizando Then
                'excluir lancamento gerencial gerado antes de ser identificado tipo que gera lancamento 
                _excluirLancamentoContaGerencial()

                ' A managerial entry is added only when all three conditions hold: the type
                ' generates a bank debit, the company controls assets and liabilities in
                ' managerial accounts, and DtLanc is on or after the control start date. For
                ' example, with a start date of 1 July, a DtLanc of 30 June adds nothing, while a
                ' DtLanc of 1 July adds the entry.
                If tpContaAReceber.IcGeraDebitoContaBanco Then
                    If Contexto.EmpresaUsuariaBO.IcControlarAtivoPassivoEmContaGerencial Then
                        If Not Me.DtLanc < Contexto.EmpresaUsuariaBO.DtInicioControleAtivoPassivoEmContaGerencial Then
                            _incluirLancamentoContaGerencial()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

        ' Returns the key, which is the newly fetched one when the caller left it at 0.
        Return CdContaAReceber
    End Function
    '! <summary>
    '! Altera o registro referente à instância da classe, caso o mesmo tenha sido modificado.
    '! </summary>
    Friend Function _alterar()
        Dim DAL As IContaAReceberDAL

        Try
            ' _validar runs first, so checksum and required-field errors stop the update before
            ' any comparison. Its recomputed NoSituacaoPagamento and DtBloqueioCredito become part
            ' of what is compared next.
            _validar()
            DAL = FabricaDeDados.FabricarContaAReceberDAL()

            ' Compares with a fresh read of the row rather than with the FoiAtualizado flag. If no
            ' persisted field differs, Exit Function leaves without any write. Because the
            ' function has no declared type, it then returns Nothing instead of the key.
            If _registroFoiAlterado() Then
                If Not IcSincronizando Then
                    Dim fcPro As TipoContaAReceberBO = New TipoContaAReceberBO(BDados)

                    With fcPro
                        .CdTipoContaAReceber = Me.CdTipoContaAReceber
                        ._consultar()
                    End With

                    If fcPro.NmContaReceber = String.Empty Then
                        Throw New Exception("Erro na consuta do TipoContaAReceber do ContaAReceber")
                    End If

                    ' The branches are tried in order, and each one ends with DAL._alterar. First
                    ' case: there is no bank entry yet, the type generates a debit and its name
                    ' begins with CH, so an entry is created and its number is saved with the row.
                    ' The type name must be at least two characters long, because its first two
                    ' are read; an empty name has already been rejected above.
                    If Me.NoLanCcBancaria = 0 AndAlso fcPro.IcGeraDebitoContaBanco AndAlso fcPro.NmContaReceber.Substring(0, 2) = "CH" Then
                        _incluirDebitoContaBanco()

                        DAL._alterar(BDados, Me)
                    ElseIf Me.NoLanCcBancaria <> 0 And fcPro.IcGeraDebitoContaBanco = False AndAlso Not fcPro.NmContaReceber.Substring(0, 2) = "DM" Then
                        _excluirDebitoContaBanco()
                        Me.NoLanCcBancaria = 0

                        DAL._alterar(BDados, Me)
                    ElseIf Me.NoLanCcBancaria <> 0 AndAlso fcPro.NmContaReceber.Substring(0, 2) = "CH" Then
                        _alterarDebitoContaBanco()

                        DAL._alterar(BDados, Me)
                    Else
                        DAL._alterar(BDados, Me)
                    End If
                Else
                    ' While synchronizing, the row is written as it is, with no type lookup and no
                    ' bank-entry handling.
                    DAL._alterar(BDados, Me)
                End If
            Else
                Exit Function
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return CdContaAReceber
    End Function
    '! <summary>
    '! Exclui o registro relacionado a instância da classe.
    '! </summary>
    Friend Sub _excluir()
        Dim DAL As IContaAReceberDAL

        Try
            ' Only the DAL delete runs here. This method performs no validation and does not touch
            ' any bank or managerial-account entry.
            DAL = FabricaDeDados.FabricarContaAReceberDAL()
            DAL._excluir(BDados, CdContaAReceber, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '! <summary>
    '! Checa se os valores de atributos que não são chave primária desta classe, diferem dos valores
    '! no banco de dados.
    '! </summary>
    '! <returns>
    '! True caso exista diferença nos valores dos atributos no objeto e no banco de dados.
    '! False caso não haja diferença entre os atributos.
    '! </returns>
    Friend Function _registroFoiAlterado() As Boolean
        Dim consultaBanco As ContaAReceberBO

        ' The clone carries the same keys, so its _consultar overwrites the copied fields with the
        ' stored row; comparing it with Me then shows whether any persisted field differs. If no
        ' row is found, the clone keeps the copied values and the result is False. Both key parts
        ' must be nonzero, or the clone's _consultar throws.
        consultaBanco = Me._clonarObjeto()
        consultaBanco._consultar()
        Return Not Me._objetoEIgual(consultaBanco)
    End Function
    '! <summary>
    '! Retorna uma instância semelhante a do objeto corrente copiando as propriedades manualmente.
    '! </summary>
    '! <returns>
    '! Uma instância da classe, semelhante a instância corrente.
    '! </returns>
    Friend Function _clonarObjeto() As ContaAReceberBO
        ' The clone shares the database handle and receives only the persisted fields. Descriptive
        ' names, the CdCgcCpf and CdTipoPessoa values, NoCheckSum, NoEdicaoObjeto and the caches
        ' stay at their defaults. Because copying goes through the setters, the clone's dirty flag
        ' ends up True unless every copied value equals its default.
        Dim _CA As New ContaAReceberBO(BDados)

        With _CA
            .CdAgencia = CdAgencia
            .CdAgenciaContrapartida = CdAgenciaContrapartida
            .CdBanco = CdBanco
            .CdBancoContrapartida = CdBancoContrapartida
            .CdCarCob = CdCarCob
            .CdCmc7 = CdCmc7
            .CdConta = CdConta
            .CdContaAReceber = CdContaAReceber
            .CdContaContrapartida = CdContaContrapartida
            .CdFuncionario = CdFuncionario
            .CdOrigem = CdOrigem
            .CdPessoa = CdPessoa
            .CdPessoaAvalista = CdPessoaAvalista
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdRecebimentoOrigem = CdRecebimentoOrigem
            .CdTipoContaAReceber = CdTipoContaAReceber
            .DsObservacao = DsObservacao
            .DtBloqueioCredito = DtBloqueioCredito
            .DtEmissao = DtEmissao
            .DtExcNegativo = DtExcNegativo
            .DtIncInsoluvel = DtIncInsoluvel
            .DtIncNegativo = DtIncNegativo
            .DtLanc = DtLanc
            .DtProCarCob = DtProCarCob
            .DtVencimento = DtVencimento
            .DtVencPro = DtVencPro
            .FlLiberarXdiasJuros = FlLiberarXdiasJuros
            .IcAvalista = IcAvalista
            .IcEFechamento = IcEFechamento
            .IcLancamentoFeitoPeloSistema = IcLancamentoFeitoPeloSistema
            .IcSincronizado = IcSincronizado
            .NmIdDocumento = NmIdDocumento
            .NoLanCcBancaria = NoLanCcBancaria
            .NoSituacaoPagamento = NoSituacaoPagamento
            .NoTipoFaturamento = NoTipoFaturamento
            .QtDiasAtraso = QtDiasAtraso
            .QtDiasPro = QtDiasPro
            .TpProCarCob = TpProCarCob
            .TxMora = TxMora
            .VlAcrPag = VlAcrPag
            .VlComJuros = VlComJuros
            .VlDebito = VlDebito
            .VlDesPag = VlDesPag
            .VlPagamentos = VlPagamentos
            .VlSaldo = VlSaldo
        End With

        Return _CA
    End Function
    '! <summary>
    '! Checa se o objeto passado como parâmetro possui as mesmas propriedades que o objeto corrente.
    '! </summary>
    '! <param name="ContaAReceberBO">
    '! Objeto a ser comparado com o objeto corrente.
    '! </param>
    '! <returns>
    '! True caso todas as propriedades possuam o mesmo valor.
    '! False caso haja diferença entre os atributos dos objetos.
    '! </returns>
    Friend Function _objetoEIgual(ByVal ContaAReceberBO As ContaAReceberBO) As Boolean
        ' Checks the same fields that _clonarObjeto copies and stops at the first difference.
        ' String comparisons use VB's =, so Nothing and an empty string count as equal. Dates must
        ' match to the tick, and a Decimal 10.0 equals 10.00.
        With ContaAReceberBO
            If Not .CdAgencia = CdAgencia Then Return False
            If Not .CdAgenciaContrapartida = CdAgenciaContrapartida Then Return False
            If Not .CdBanco = CdBanco Then Return False
            If Not .CdBancoContrapartida = CdBancoContrapartida Then Return False
            If Not .CdCarCob = CdCarCob Then Return False
            If Not .CdCmc7 = CdCmc7 Then Return False
            If Not .CdConta = CdConta Then Return False
            If Not .CdContaAReceber = CdContaAReceber Then Return False
            If Not .CdContaContrapartida = CdContaContrapartida Then Return False
            If Not .CdFuncionario = CdFuncionario Then Return False
            If Not .CdOrigem = CdOrigem Then Return False
            If Not .CdPessoa = CdPessoa Then Return False
            If Not .CdPessoaAvalista = CdPessoaAvalista Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CdRecebimentoOrigem = CdRecebimentoOrigem Then Return False
            If Not .CdTipoContaAReceber = CdTipoContaAReceber Then Return False
            If Not .DsObservacao = DsObservacao Then Return False
            If Not .DtBloqueioCredito = DtBloqueioCredito Then Return False
            If Not .DtEmissao = DtEmissao Then Return False
            If Not .DtExcNegativo = DtExcNegativo Then Return False
            If Not .DtIncInsoluvel = DtIncInsoluvel Then Return False
            If Not .DtIncNegativo = DtIncNegativo Then Return False
            If Not .DtLanc = DtLanc Then Return False
            If Not .DtProCarCob = DtProCarCob Then Return False
            If Not .DtVencimento = DtVencimento Then Return False
            If Not .DtVencPro = DtVencPro Then Return False
            If Not .FlLiberarXdiasJuros = FlLiberarXdiasJuros Then Return False
            If Not .IcAvalista = IcAvalista Then Return False
            If Not .IcEFechamento = IcEFechamento Then Return False
            If Not .IcLancamentoFeitoPeloSistema = IcLancamentoFeitoPeloSistema Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NmIdDocumento = NmIdDocumento Then Return False
            If Not .NoLanCcBancaria = NoLanCcBancaria Then Return False
            If Not .NoSituacaoPagamento = NoSituacaoPagamento Then Return False
            If Not .NoTipoFaturamento = NoTipoFaturamento Then Return False
            If Not .QtDiasAtraso = QtDiasAtraso Then Return False
            If Not .QtDiasPro = QtDiasPro Then Return False
            If Not .TpProCarCob = TpProCarCob Then Return False
            If Not .TxMora = TxMora Then Return False
            If Not .VlAcrPag = VlAcrPag Then Return False
            If Not .VlComJuros = VlComJuros Then Return False
            If Not .VlDebito = VlDebito Then Return False
            If Not .VlDesPag = VlDesPag Then Return False
            If Not .VlPagamentos = VlPagamentos Then Return False
            If Not .VlSaldo = VlSaldo Then Return False
            Return True
        End With
    End Function

    Friend Function _obterPessoa(Optional ByVal IcRefresh As Boolean = False) As PessoaBO
        ' The cache is tied to Contexto.IdConexao. A missing cache or a new connection id builds a
        ' new PessoaBO. A new id also drops the cached CarCobBO, because both caches share
        ' _idConexaoCarregada and it is updated here.
        If _pessoaBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then
            Me._pessoaBO = New PessoaBO(BDados)
            If Not _idConexaoCarregada = Contexto.IdConexao Then _CarCobBO = Nothing
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' A CdPessoa of 0 is rejected before any lookup, with the missing field name appended to
        ' the message.
        If CdPessoa = 0 Then
            Dim campos As String = String.Empty

            If CdPessoa = 0 Then campos = "CdPessoa"

            Throw New Exception(" 'Na NotaSaida' quando foi pesquisar pessoa não foi informado o código " & campos)
        End If

        ' Without IcRefresh, a cached person with the same code is returned without a database
        ' read. After CdPessoa changes, the next call rereads.
        If Not IcRefresh Then
            If CdPessoa = _pessoaBO.CdPessoa Then Return _pessoaBO
        End If

        Try
            With _pessoaBO
                .CdPessoa = CdPessoa
                ._consultar()
            End With
        Catch ex As Exception
            ' On a failed read the cache is discarded, so the next call starts with a new PessoaBO
            ' instead of one that was only partly filled.
            _pessoaBO = Nothing
            Throw ex
        End Try

        Return _pessoaBO
    End Function

    Friend Function ObterCarCob(Optional ByVal IcRefresh As Boolean = False) As CarCobBO
        ' Mirrors _obterPessoa with the roles swapped: here, a new connection id drops the cached
        ' PessoaBO.
        If _CarCobBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then
            Me._CarCobBO = New CarCobBO(BDados)
            If Not _idConexaoCarregada = Contexto.IdConexao Then _pessoaBO = Nothing
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' Both codes are required, and the message lists whichever ones are missing. With only
        ' CdCarCob at 0 the message ends in ' CdCarCob'; with both at 0 it ends in
        ' 'CdPessoaUsuaria ;CdCarCob'.
        If CdPessoaUsuaria = 0 OrElse CdCarCob = 0 Then
            Dim campos As String = String.Empty

            If CdPessoaUsuaria = 0 Then campos = "CdPessoaUsuaria"
            If CdCarCob = 0 Then
                If campos = String.Empty Then
                    campos = " CdCarCob"
                Else
                    campos &= " ;CdCarCob"
                End If
            End If

            Throw New Exception(" 'Na ContaAReceber' quando foi pesquisar CarCob  não foi informado o código " & campos)
        End If

        ' Reuses the cached object when its CdCarCob matches, unless IcRefresh asks for a reread.
        ' CdPessoaUsuaria is checked above but is not passed to the CarCobBO.
        If Not IcRefresh Then
            If _CarCobBO.CdCarCob = CdCarCob Then Return _CarCobBO
        End If

        Try
            With _CarCobBO
                .CdCarCob = CdCarCob
                ._consultar()
            End With
        Catch ex As Exception
            ' The cache is cleared on failure so that a failed read is not reused.
            _CarCobBO = Nothing
            Throw ex
        End Try

        Return _CarCobBO
    End Function

    Friend Function _consultarRecebimentoBO() As List(Of RecebimentoBO)
        ' Returns one RecebimentoBO per row for this receivable, or an empty list when there are
        ' none. The DAL receives the two keys and fixed filler values in every other position.
        Dim _dataReader As DbDataReader = Nothing
        Dim recebimentos As New List(Of RecebimentoBO)

        ' Uses Or, so both comparisons run. Either key at 0 throws before the DAL is reached.
        If CdContaAReceber = 0 Or CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Recebimetno, não foi informado o código para pesquisa")
        End If

        Try
            Dim DAL As IRecebimentoDAL = FabricaDeDados.FabricarRecebimentoDAL()

            _dataReader = DAL._consultar(BDados, 0, "", CdContaAReceber, CdPessoaUsuaria, 0, 0, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, 0, 0, 0, "", 0, "", 0, False, -1, -1, "")

            While _dataReader.Read()
                ' Each receipt is built on this instance's database handle. Nulls become 0,
                ' String.Empty, Date.MinValue or False, according to the column's type.
                Dim recebimento As New RecebimentoBO(BDados)

                With recebimento
                    If _dataReader("Cd_AgenciaRec") IsNot DBNull.Value Then
                        .CdAgenciaRec = _dataReader("Cd_AgenciaRec")
                    Else
                        .CdAgenciaRec = 0
                    End If
                    If _dataReader("Cd_BancoRec") IsNot DBNull.Value Then
                        .CdBancoRec = _dataReader("Cd_BancoRec")
                    Else
                        .CdBancoRec = 0
                    End If
                    If _dataReader("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = _dataReader("Cd_Caixa")
                    Else
                        .CdCaixa = 0
                    End If
                    If _dataReader("Cd_CgcCpf0") IsNot DBNull.Value Then
                        .CdCgcCpf0 = _dataReader("Cd_CgcCpf0")
                    Else
                        .CdCgcCpf0 = String.Empty
                    End If
                    If _dataReader("Cd_CgcCpf1") IsNot DBNull.Value Then
                        .CdCgcCpf1 = _dataReader("Cd_CgcCpf1")
                    Else
                        .CdCgcCpf1 = String.Empty
                    End If
                    If _dataReader("Cd_Cmc7Rec") IsNot DBNull.Value Then
                        .CdCmc7Rec = _dataReader("Cd_Cmc7Rec")
                    Else
                        .CdCmc7Rec = String.Empty
                    End If
                    If _dataReader("Cd_ContaAReceber") IsNot DBNull.Value Then
                        .CdContaAReceber = _dataReader("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If _dataReader("Cd_ContaRec") IsNot DBNull.Value Then
                        .CdContaRec = _dataReader("Cd_ContaRec")
                    Else
                        .CdContaRec = String.Empty
                    End If
                    If _dataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _dataReader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If _dataReader("Cd_SequencialCartaFrete") IsNot DBNull.Value Then
                        .CdSequencialCartaFrete = _dataReader("Cd_SequencialCartaFrete")
                    Else
                        .CdSequencialCartaFrete = 0
                    End If
                    If _dataReader("Cd_Tipo0") IsNot DBNull.Value Then
                        .CdTipo0 = _dataReader("Cd_Tipo0")
                    Else
                        .CdTipo0 = 0
                    End If
                    If _dataReader("Cd_Tipo1") IsNot DBNull.Value Then
                        .CdTipo1 = _dataReader("Cd_Tipo1")
                    Else
                        .CdTipo1 = 0
                    End If
                    If _dataReader("Cd_TipoRecebimento") IsNot DBNull.Value Then
                        .CdTipoRecebimento = _dataReader("Cd_TipoRecebimento")
                    Else
                        .CdTipoRecebimento = 0
                    End If
                    If _dataReader("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = _dataReader("Dt_Lancamento")
                    Else
                        .DtLancamento = Date.MinValue
                    End If
                    If _dataReader("Dt_Recebimento") IsNot DBNull.Value Then
                        .DtRecebimento = _dataReader("Dt_Recebimento")
                    Else
                        .DtRecebimento = Date.MinValue
                    End If
                    If _dataReader("Ic_AjusteTipoRecebimento") IsNot DBNull.Value Then
                        .IcAjusteTipoRecebimento = _dataReader("Ic_AjusteTipoRecebimento")
                    Else
                        .IcAjusteTipoRecebimento = False
                    End If
                    If _dataReader("Ic_Depositado") IsNot DBNull.Value Then
                        .IcDepositado = _dataReader("Ic_Depositado")
                    Else
                        .IcDepositado = False
                    End If
                    If _dataReader("Ic_Recebido") IsNot DBNull.Value Then
                        .IcRecebido = _dataReader("Ic_Recebido")
                    Else
                        .IcRecebido = False
                    End If
                    If _dataReader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _dataReader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If _dataReader("Ic_Suprimento") IsNot DBNull.Value Then
                        .IcSuprimento = _dataReader("Ic_Suprimento")
                    Else
                        .IcSuprimento = False
                    End If
                    If _dataReader("Nm_IdDocumentoRec") IsNot DBNull.Value Then
                        .NmIdDocumentoRec = _dataReader("Nm_IdDocumentoRec")
                    Else
                        .NmIdDocumentoRec = String.Empty
                    End If
                    If _dataReader("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        .NoLancamentoCaixaGeral = _dataReader("No_LancamentoCaixaGeral")
                    Else
                        .NoLancamentoCaixaGeral = 0
                    End If
                    If _dataReader("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = _dataReader("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If _dataReader("No_Recebimento") IsNot DBNull.Value Then
                        .NoRecebimento = _dataReader("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If _dataReader("No_Sangria") IsNot DBNull.Value Then
                        .NoSangria = _dataReader("No_Sangria")
                    Else
                        .NoSangria = 0
                    End If
                    If _dataReader("Qt_DiasAtraso") IsNot DBNull.Value Then
                        .QtDiasAtraso = _dataReader("Qt_DiasAtraso")
                    Else
                        .QtDiasAtraso = 0
                    End If
                    If _dataReader("Tp_DocDebito") IsNot DBNull.Value Then
                        .TpDocDebito = _dataReader("Tp_DocDebito")
                    Else
                        .TpDocDebito = 0
                    End If
                    If _dataReader("Tp_Operacao") IsNot DBNull.Value Then
                        .TpOperacao = _dataReader("Tp_Operacao")
                    Else
                        .TpOperacao = 0
                    End If
                    If _dataReader("Tx_MoraRec") IsNot DBNull.Value Then
                        .TxMoraRec = _dataReader("Tx_MoraRec")
                    Else
                        .TxMoraRec = 0
                    End If
                    If _dataReader("Vl_Amortizacao") IsNot DBNull.Value Then
                        .VlAmortizacao = _dataReader("Vl_Amortizacao")
                    Else
                        .VlAmortizacao = 0
                    End If
                    If _dataReader("Vl_JurosRec") IsNot DBNull.Value Then
                        .VlJurosRec = _dataReader("Vl_JurosRec")
                    Else
                        .VlJurosRec = 0
                    End If
                    If _dataReader("Vl_Recebimento") IsNot DBNull.Value Then
                        .VlRecebimento = _dataReader("Vl_Recebimento")
                    Else
                        .VlRecebimento = 0
                    End If
                    If _dataReader("Nm_Funcionario") IsNot DBNull.Value Then
                        .NmFuncionario = _dataReader("Nm_Funcionario")
                    Else
                        .NmFuncionario = String.Empty
                    End If
                    If _dataReader("OrigemRecebimento") IsNot DBNull.Value Then
                        .OrigemRecebimento = _dataReader("OrigemRecebimento")
                    Else
                        .OrigemRecebimento = String.Empty
                    End If
                    If _dataReader("Nm_TipoRecebimento") IsNot DBNull.Value Then
                        .NmTipoRecebimento = _dataReader("Nm_TipoRecebimento")
                    Else
                        .NmTipoRecebimento = String.Empty
                    End If
                    If _dataReader("Ds_Abertura") IsNot DBNull.Value Then
                        .DsAbertura = _dataReader("Ds_Abertura")
                    Else
                        .DsAbertura = String.Empty
                    End If
                    If _dataReader("No_Sequencial") IsNot DBNull.Value Then
                        .NoSequencial = _dataReader("No_Sequencial")
                    Else
                        .NoSequencial = String.Empty
                    End If
                End With

                ' Receipts are added in the order the reader returns them; this method does not
                ' sort them.
                recebimentos.Add(recebimento)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in Finally so that a failing conversion does not leave the reader open.
            If _dataReader IsNot Nothing Then
                _dataReader.Close()
            End If
        End Try

        Return recebimentos
    End Function
#End Region

#Region "Métodos Private"
    ''' <summary>
    ''' The database handle passed to every helper object and DAL call.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The dirty flag. Tracked setters set it and only _consultar clears it; Nothing here means
    ''' False.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' The connection id that the two caches below were built for. When Contexto.IdConexao differs,
    ''' the caches are rebuilt or dropped.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' The caches returned by _obterPessoa and ObterCarCob. They are declared Friend, so code
    ''' elsewhere in the assembly can replace or clear them directly.
    ''' </summary>
    Friend _pessoaBO As PessoaBO
    Friend _CarCobBO As CarCobBO

    '! <summary>
    '! Efetua uma chamada a função que consulta o próximo identificador do objeto.
    '! </summary>
    '! <param name="dal">
    '! DAL do objeto.
    '! </param>
    '! <returns>
    '! Inteiro com o próximo valor do identificador do objeto.
    '! </returns>
    Private Function _consultarIdentificadorContaAReceber(ByRef dal As IContaAReceberDAL) As Integer
        ' Asks the DAL for the next identifier. _incluir calls this only when CdContaAReceber is
        ' 0.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()
        ' Errors are collected in this list and thrown together at the end as one
        ' ErroValidacaoException, so the caller sees every failed rule at once. A few lookups
        ' below can still throw on their own before that point.
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim foiComErro As Boolean = False

        ' Synchronizing bypasses every rule, and also skips the recomputation of
        ' NoSituacaoPagamento and DtBloqueioCredito further down.
        If IcSincronizando Then
            Exit Sub
        End If

        ' An optimistic concurrency check for explicit Alterar saves: the checksum read by
        ' _consultar must still match the database's, otherwise the caller has to query again. A
        ' NoCheckSum of 0 from an object that was never loaded fails unless the stored checksum is
        ' also 0.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            If Not dal._obterNoCheckSum(BDados, Me.CdContaAReceber, Me.CdPessoaUsuaria) = Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("CdContaAReceber", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                foiComErro = True
            End If
        End If

        ' The required-field tests use = Nothing, so 0 counts as missing for numeric codes and
        ' Date.MinValue counts as missing for dates.
        If Me.CdPessoaUsuaria = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na Conta a Receber"))
            foiComErro = True
        End If
        If Me.CdContaAReceber = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdContaAReceber", "Obrigatório  CdContaAReceber na Conta a Receber"))
            foiComErro = True
        End If
        If Me.CdCarCob = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdCarCob", "Obrigatório CdCarCob na Conta a Receber"))
            foiComErro = True
        End If
        If Me.CdTipoContaAReceber = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdTipoContaAReceber", "Obrigatório"))
            foiComErro = True
        End If

        ' The sacado is looked up through the cached _obterPessoa. If that lookup throws, the
        ' error propagates directly instead of being added to the list; an unknown code shows up
        ' here as an empty name.
        If Me.CdPessoa = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdPessoa", "É obrigatório informar o código do sacado"))
            foiComErro = True
        Else
            If Me._obterPessoa(False).NmPessoa = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("CdTipoContaAReceber", "Sacado inválido"))
                foiComErro = True
            End If
        End If

        ' With CdTipoContaAReceber at 0 the type is never loaded, so the FlDig checks below read
        ' an unloaded TipoContaAReceberBO.
        Dim tpContaAReceberBO As New TipoContaAReceberBO(BDados)

        If Me.CdTipoContaAReceber > 0 Then
            With tpContaAReceberBO
                .CdTipoContaAReceber = Me.CdTipoContaAReceber
                ._consultar()
            End With
        End If

        ' The client and the guarantor are loaded as ClienteBO under CdPessoaUsuaria only when
        ' their codes are positive. Otherwise the unloaded objects still take part in the credit
        ' test below.
        Dim cliente As New ClienteBO(BDados)

        If Me.CdPessoa > 0 Then
            With cliente
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdCliente = Me.CdPessoa
                ._consultar()
            End With
        End If

        Dim clienteAvalista As New ClienteBO(BDados)

        If Me.CdPessoaAvalista > 0 Then
            With clienteAvalista
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdCliente = Me.CdPessoaAvalista
                ._consultar()
            End With
        End If

        'valida credito pessoa
        If VlSaldo = 0 Then
            ' The situation is derived from the balance alone. With VlDebito 100, a VlSaldo of 0
            ' gives Liquidado and 40 gives PagoParcialmente. A VlSaldo of 100, of more than 100, or of
            ' any negative amount gives Pendente.
            NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.Liquidado
        ElseIf VlSaldo > 0 AndAlso VlSaldo < VlDebito Then
            NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.PagoParcialmente
        Else
            NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.Pendente
        End If

        ' A settled record carries no credit block date. Otherwise, the block date is kept or
        ' pushed later, never moved earlier.
        If NoSituacaoPagamento = Comum.Enumerador.SituacaoPagamento.Liquidado Then
            DtBloqueioCredito = Nothing

        Else


            ' And binds tighter than Or here. The block date is therefore cleared when the
            ' client's FlBloqAutCredito is 0, or when the guarantor's flag is 0 and the guarantor
            ' has a name. For example, a client flag of 1 with a named guarantor at 0 clears it;
            ' the same guarantor flag with no guarantor name does not.
            If cliente.FlBloqAutCredito = 0 Or clienteAvalista.FlBloqAutCredito = 0 And clienteAvalista.NmPessoa <> "" Then
                DtBloqueioCredito = Nothing
            Else
                ' An empty block date gets DtVencPro plus the company's QtBloqAutCredito days, and
                ' a later recomputation only moves it forward. For example, with DtVencPro on 10
                ' March and 5 days, the target is 15 March: a stored 12 March becomes 15 March,
                ' while a stored 20 March stays.
                If DtBloqueioCredito = Nothing Then
                    DtBloqueioCredito = DtVencPro.AddDays(Contexto.EmpresaUsuariaBO.QtBloqAutCredito)
                End If

                If DtVencPro.AddDays(Contexto.EmpresaUsuariaBO.QtBloqAutCredito) > DtBloqueioCredito Then
                    DtBloqueioCredito = DtVencPro.AddDays(Contexto.EmpresaUsuariaBO.QtBloqAutCredito)
                End If
            End If

            ' Once the block date has passed, only the guarantor is set to blocked and saved
            ' through its own _alterar, and only if it was loaded with a name and a code. This
            ' write is issued before the collected errors are thrown, so it happens even when
            ' validation then fails.
            If DtBloqueioCredito <> Nothing AndAlso Date.Parse(DtBloqueioCredito) < Date.Parse(Now) Then
                If clienteAvalista.NmPessoa <> "" AndAlso clienteAvalista.CdPessoa <> 0 Then

                    clienteAvalista.NoSituacaoCredito = Comum.Enumerador.SituacaoCredito.Bloqueado
                    clienteAvalista._alterar()
                End If
            End If

            'fim valida credito pessoa
        End If

        ' Only an explicit Excluir edit mode asks the DAL whether receipts exist for this record.
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Excluir Then
            If _existeRecebimentoParaContaAReceber() Then
                erros.Add(New ExceptionValidacaoVO("CdCarCob", "Exclusão não permitida, existe recebimento para a conta " & Me.CdContaAReceber.ToString))
                foiComErro = True
            End If
        End If

        ' For types flagged FlDigCmc7, an empty CMC7 and one rejected by CMC7.ValidarCMC7 produce
        ' different messages, and only one of the two is added.
        If tpContaAReceberBO.FlDigCmc7 Then 'teste para conta de cheque
            If Me.CdCmc7 = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("CdCmc7", "É obrigatório informar o CMC7 do cheque"))
                foiComErro = True
            ElseIf (Not CMC7.ValidarCMC7(Me.CdCmc7)) Then
                erros.Add(New ExceptionValidacaoVO("CdCmc7", "O CMC7 digitado é inválido"))
                foiComErro = True
            End If
        End If

        ' A bank code is required and must resolve to a BancoBO with a nonempty NmBanco.
        If tpContaAReceberBO.FlDigBanco Then
            If Me.CdBanco = Nothing Then
                erros.Add(New ExceptionValidacaoVO("CdBanco", "É obrigatório informar o banco"))
                foiComErro = True
            Else
                If Not Me.CdBanco = Nothing Then
                    Dim bco As New BancoBO(BDados)

                    With bco
                        .CdBanco = Me.CdBanco
                        ._consultar()

                        If bco.NmBanco = String.Empty Then
                            erros.Add(New ExceptionValidacaoVO("CdBanco", "Banco inválido"))
                            foiComErro = True
                        End If
                    End With
                End If
            End If
        End If
        ' Agency, account and document number are required only when the type's FlDigAgencia,
        ' FlDigConta and FlDigNumero flags are set. An empty string or 0 counts as missing.
        If tpContaAReceberBO.FlDigAgencia Then
            If Me.CdAgencia = Nothing Then
                erros.Add(New ExceptionValidacaoVO("CdAgencia", "É obrigatório informar a agência"))
                foiComErro = True
            End If
        End If

        If tpContaAReceberBO.FlDigConta Then
            If Me.CdConta = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("CdTipoContaAReceber", "É obrigatório informar a conta corrente"))
                foiComErro = True
            End If
        End If

        ' A nonzero guarantor code must resolve to a client with a name, using the ClienteBO
        ' loaded above.
        If Me.CdPessoaAvalista <> Nothing Then
            If clienteAvalista.NmPessoa = String.Empty Then
                erros.Add(New ExceptionValidacaoVO("CdPessoaAvalista", "Avalista inválido"))
                foiComErro = True
            End If
        End If

        If tpContaAReceberBO.FlDigNumero Then
            If Me.NmIdDocumento = "" Then
                erros.Add(New ExceptionValidacaoVO("CdTipoContaAReceber", "É obrigatório informar o número do documento"))
                foiComErro = True
            End If
        End If

        If Me.CdCarCob = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdCarCob", " É obrigatório informar a carteira de cobrança"))
            foiComErro = True
        End If

        If Me.DtEmissao = Nothing Then
            erros.Add(New ExceptionValidacaoVO("DtEmissao", "É obrigatório informar a data de emissão"))
            foiComErro = True
        End If
        If Me.DtVencimento = Nothing Then
            erros.Add(New ExceptionValidacaoVO("DtVencimento", "É obrigatório informar a data de vencimento"))
            foiComErro = True
        End If
        ' The extended due date is checked only when it is set. It may equal DtVencimento but not
        ' come before it, and when DtVencimento itself is empty, any DtVencPro that is set passes.
        If Not Me.DtVencPro = Nothing Then
            If Date.Parse(Me.DtVencPro) < Date.Parse(Me.DtVencimento) Then
                erros.Add(New ExceptionValidacaoVO("DtEmissao", " Data de vencimento prorrogado menor que data de vencimento"))
                foiComErro = True
            End If
        End If

        If Me.NoSituacaoPagamento = Nothing Then
            erros.Add(New ExceptionValidacaoVO("NoSituacaoPagamento", " É obrigatório informar a situação deste contas a receber"))
            foiComErro = True
        End If

        If Me.DtLanc = Nothing Then
            erros.Add(New ExceptionValidacaoVO("DtLanc", " É obrigatório informar a data de lançamento"))
            foiComErro = True
        End If
        If Me.CdFuncionario = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdFuncionario", " É obrigatório informar o código do funcionário que fez a inclusão"))
            foiComErro = True
        End If

        If Me.CdOrigem = Nothing Then
            erros.Add(New ExceptionValidacaoVO("DtLanc", " É obrigatório informar a origem"))
            foiComErro = True
        End If

        ' For cheque types, a ConsultaChequeBO is first looked up by bank, agency, document number
        ' and account. It is then filled from the sacado and this record, and inserted when
        ' _existe reports it absent. This insert also runs before the collected errors are thrown.
        If tpContaAReceberBO.FlDigCmc7 Then
            Dim conChe As New ConsultaChequeBO(BDados)

            With conChe
                .CdBanco = Me.CdBanco
                .CdAgencia = Me.CdAgencia
                .NmIdDocumento = Me.NmIdDocumento ' NumeroCheque
                .CdConta = Me.CdConta
                ' _consultar runs before the fields are reassigned, so any values it loads for
                ' those fields are overwritten, and _existe then works on the reassigned object.
                ._consultar()
                .CdCgcCpf0 = _obterPessoa(False).CdCgcCpf
                .CdCgcCpf1 = ""
                .CdCmc7 = Me.CdCmc7
                .CdTipo0 = _obterPessoa(False).NoTipoPessoa
                .CdTipo1 = 0
                .DtVencimento = Date.Parse(Now)
                .FlConsultado = False
                .NmIdDocumento = Me.NmIdDocumento
                .NmResConsulta0 = "NÃO CONSULTADO, LANÇADO EM CONTA A RECEBER"
                .VlCheque = Me.VlDebito
                ' The cheque record is inserted only once. If _existe finds it, nothing is
                ' written, even though its fields were reassigned.
                If Not ._existe() Then
                    ._incluir()
                End If
            End With
            ' Cheque types that generate a bank debit also need the full contrapartida account,
            ' because _incluirDebitoContaBanco posts to it.
            If tpContaAReceberBO.IcGeraDebitoContaBanco Then
                If CdBancoContrapartida = 0 OrElse CdAgenciaContrapartida = 0 OrElse CdContaContrapartida = 0 Then
                    erros.Add(New ExceptionValidacaoVO("CdCarCob", "É obrigatório informa a conta banco onde foi debitado"))
                    foiComErro = True
                End If
            End If
        End If 'cmc

        ' All collected errors go out in one exception whose message carries the key. With no
        ' errors, the method returns normally, having possibly changed NoSituacaoPagamento,
        ' DtBloqueioCredito and the guarantor's credit situation.
        If foiComErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da ContaAReceber {0}", Me.CdContaAReceber.ToString), Nothing, erros)
        End If
    End Sub

    ''' <summary>
    ''' Adds the managerial-account entry for this receivable, identified only by its two keys.
    ''' _incluir calls this after the row has been written.
    ''' </summary>
    Friend Sub _incluirLancamentoContaGerencial()
        Dim lanContaGerencialBO As New LanContaGerencialBO(BDados)

        lanContaGerencialBO._incluirLancamentoContaGerencialContaAReceber(Me.CdPessoaUsuaria, Me.CdContaAReceber)
    End Sub

    ''' <summary>
    ''' Removes any managerial-account entry for these keys. _incluir calls this right after the
    ''' insert, before it possibly adds a new one.
    ''' </summary>
    Friend Sub _excluirLancamentoContaGerencial()
        Dim lanContaGerencialBO As New LanContaGerencialBO(BDados)

        lanContaGerencialBO._excluirLancamentoContaGerencialContaAReceber(Me.CdPessoaUsuaria, Me.CdContaAReceber)
    End Sub

    ''' <summary>
    ''' Posts a system-made, unreconciled entry to the contrapartida account, planned for
    ''' DtVencimento, as the negative of VlDebito; for example, a VlDebito of 250.00 becomes
    ''' -250.00. The new entry's number is stored in NoLanCcBancaria, which marks this object as
    ''' changed.
    ''' </summary>
    Friend Sub _incluirDebitoContaBanco()
        Dim lanCcBancariaBO As New LanCcBancariaBO(BDados)

        With lanCcBancariaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdBanco = Me.CdBancoContrapartida
            .CdAgencia = Me.CdAgenciaContrapartida
            .CdConta = Me.CdContaContrapartida
            ' The entry type 49 is written both here and in _alterarDebitoContaBanco, whose
            ' comparison expects the same value.
            .CdTipoLanCCBancaria = 49
            .IcConciliado = False
            .DtLanPrevisto = Me.DtVencimento
            .VlLancamento = Me.VlDebito * -1
            .IdLancamento = Me.NmIdDocumento
            ' Mid, starting at 1 with a length of 200, keeps at most the first 200 characters of
            ' the prefix plus the trimmed name.
            .DsHistorico = Mid("CHEQUE DEVOLVIDO - " & Trim(Me.NmPessoa), 1, 200)
            .IcLancamentoFeitoPeloSistema = True
            Me.NoLanCcBancaria = ._incluir()
        End With

    End Sub

    Friend Sub _alterarDebitoContaBanco()
        ' Loads the linked entry by NoLanCcBancaria and rewrites it only when the bank, agency,
        ' account, entry type 49, planned date or amount differ from what this record implies.
        ' IdLancamento and DsHistorico are not compared, so a change limited to NmIdDocumento or
        ' NmPessoa leaves the entry as it is.
        Dim lanCcBancariaBO As New LanCcBancariaBO(BDados)

        With lanCcBancariaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoLanCcBancaria = Me.NoLanCcBancaria
            ._consultar()
        End With

        ' For example, a VlDebito of 300 against a stored amount of -250 fails the last test, so
        ' every field is rewritten even if the account is unchanged.
        If Not (lanCcBancariaBO.CdBanco = Me.CdBancoContrapartida AndAlso lanCcBancariaBO.CdAgencia = Me.CdAgenciaContrapartida AndAlso
                lanCcBancariaBO.CdConta = Me.CdContaContrapartida AndAlso lanCcBancariaBO.CdTipoLanCCBancaria = 49 AndAlso
                lanCcBancariaBO.DtLanPrevisto = Me.DtVencimento) OrElse lanCcBancariaBO.VlLancamento <> Me.VlDebito * -1 Then
            With lanCcBancariaBO
                .CdBanco = Me.CdBancoContrapartida
                .CdAgencia = Me.CdAgenciaContrapartida
                .CdConta = Me.CdContaContrapartida
                .CdTipoLanCCBancaria = 49
                .DtLanPrevisto = Me.DtVencimento
                .VlLancamento = Me.VlDebito * -1
                .IdLancamento = Me.NmIdDocumento
                .DsHistorico = Mid("CHEQUE DEVOLVIDO - " & Trim(Me.NmPessoa), 1, 200)
                .IcLancamentoFeitoPeloSistema = True
                ._alterar()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Loads the linked entry before deleting it. _alterar then sets NoLanCcBancaria to 0 so that
    ''' the row no longer points at the entry.
    ''' </summary>
    Friend Sub _excluirDebitoContaBanco()
        Dim lanCcBancariaBO As New LanCcBancariaBO(BDados)

        With lanCcBancariaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoLanCcBancaria = Me.NoLanCcBancaria
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' The DAL result is treated as True when it is nonzero. The argument order here is
    ''' CdPessoaUsuaria then CdContaAReceber, which is the reverse of the other DAL calls in this
    ''' class.
    ''' </summary>
    Friend Function _existeRecebimentoParaContaAReceber() As Boolean
        Dim DAL As IContaAReceberDAL = FabricaDeDados.FabricarContaAReceberDAL()

        Return DAL._existeRecebimentoParaContaAReceber(BDados, Me.CdPessoaUsuaria, Me.CdContaAReceber) <> 0
    End Function

#End Region
End Class
