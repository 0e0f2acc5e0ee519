' Holds one fuel-dispensing record (abastecimento) in memory, tracks whether any mapped field
' changed, and moves that record to and from storage through the DAL that FabricaDeDados produces.
' Each setter sets a shared dirty flag only when the value really changes, and _consultar clears
' that flag after loading a row. _salvar picks insert or update from NoEdicaoObjeto or, failing
' that, from an existence check. Updates run _validar, which includes a checksum concurrency
' check, and then write only when a freshly reloaded clone differs. Inserts may first take a new
' id from the DAL and create a stock movement in KardexBO.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Validador
Imports BriviLio.Valor.Comum.Util
Imports System.Data.Common

Public Class AbastecimentoBO

    ''' <summary>
    ''' Keeps the database handle given by the caller; every DAL call, the clone made in
    ''' _clonarObjeto and the KardexBO built in _incluirKardex reuse this same handle. DefinirBDados
    ''' can replace it later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every mapped property below follows this pattern: the setter writes the backing field and
    ''' raises _icFoiAtualizado only when the new value differs. Reassigning the current value
    ''' leaves the flag untouched, so FoiAtualizado reports real edits rather than assignments.
    ''' </summary>
    Property CdAbastecimento As Integer
        Get
            Return _cdAbastecimento
        End Get
        Set(ByVal value As Integer)
            If Not _cdAbastecimento = value Then
                _cdAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdAgencia As Integer
        Get
            Return _cdAgencia
        End Get
        Set(ByVal value As Integer)
            If Not _cdAgencia = value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdBanco As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Integer)
            If Not _cdBanco = value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Byte-typed, so only 0–255 fits; _consultar converts the column with CByte, which throws
    ''' OverflowException for any stored value outside that range. The same holds for
    ''' CdSisTubulacao, NoTanque, NoTipoPagamento, NoTipoVencimento and TpOrigemRegistro.
    ''' </summary>
    Property CdBico As Byte
        Get
            Return _cdBico
        End Get
        Set(ByVal value As Byte)
            If Not _cdBico = value Then
                _cdBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdCaixa As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Integer)
            If Not _cdCaixa = value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' String setters compare with VB's &lt;&gt; operator, which treats Nothing and String.Empty as
    ''' equal. A fresh object holds Nothing, so assigning "" does not mark it as updated; assigning
    ''' "ABC" does.
    ''' </summary>
    Property CdCmc7 As String
        Get
            Return _cdCmc7
        End Get
        Set(ByVal value As String)
            If _cdCmc7 <> value Then
                _cdCmc7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdConta As String
        Get
            Return _cdConta
        End Get
        Set(ByVal value As String)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdFuncionarioAbasteceu As Integer
        Get
            Return _cdFuncionarioAbasteceu
        End Get
        Set(ByVal value As Integer)
            If Not _cdFuncionarioAbasteceu = value Then
                _cdFuncionarioAbasteceu = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdFuncionarioFezAfericao As Integer
        Get
            Return _cdFuncionarioFezAfericao
        End Get
        Set(ByVal value As Integer)
            If Not _cdFuncionarioFezAfericao = value Then
                _cdFuncionarioFezAfericao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdKardex As Integer
        Get
            Return _cdKardex
        End Get
        Set(ByVal value As Integer)
            If Not _cdKardex = value Then
                _cdKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            If Not _cdProduto = value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdUnidade As String
        Get
            Return _cdUnidade
        End Get
        Set(ByVal value As String)
            If _cdUnidade <> value Then
                _cdUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdSisTubulacao As Byte
        Get
            Return _cdSisTubulacao
        End Get
        Set(ByVal value As Byte)
            If Not _cdSisTubulacao = value Then
                _cdSisTubulacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdVeiculo As String
        Get
            Return _cdVeiculo
        End Get
        Set(ByVal value As String)
            If _cdVeiculo <> value Then
                _cdVeiculo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DeEnderecoLogicoBico As String
        Get
            Return _deEnderecoLogicoBico
        End Get
        Set(ByVal value As String)
            If _deEnderecoLogicoBico <> value Then
                _deEnderecoLogicoBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsIdentificadorCartao As String
        Get
            Return _dsIdentificadorCartao
        End Get
        Set(ByVal value As String)
            If _dsIdentificadorCartao <> value Then
                _dsIdentificadorCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsPosicaoDosDadosDeIdentificacao As String
        Get
            Return _dsPosicaoDosDadosDeIdentificacao
        End Get
        Set(ByVal value As String)
            If _dsPosicaoDosDadosDeIdentificacao <> value Then
                _dsPosicaoDosDadosDeIdentificacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Date.MinValue is the "no date" value here. _consultar stores Nothing (which is
    ''' Date.MinValue) for a NULL Dt_Termino, and _obterEncerranteAbastecimentoAnterior rejects the
    ''' object while this still equals Nothing.
    ''' </summary>
    Property DtTermino As Date
        Get
            Return _dtTermino
        End Get
        Set(ByVal value As Date)
            If _dtTermino <> value Then
                _dtTermino = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property FlTipoPedidoFeitoAutomacao As Integer
        Get
            Return _flTipoPedidoFeitoAutomacao
        End Get
        Set(ByVal value As Integer)
            If Not _flTipoPedidoFeitoAutomacao = value Then
                _flTipoPedidoFeitoAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcAcertado As Boolean
        Get
            Return _icAcertado
        End Get
        Set(ByVal value As Boolean)
            If Not _icAcertado = value Then
                _icAcertado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcAfericao As Boolean
        Get
            Return _icAfericao
        End Get
        Set(ByVal value As Boolean)
            If Not _icAfericao = value Then
                _icAfericao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcBaixaAutomatica As Boolean
        Get
            Return _icBaixaAutomatica
        End Get
        Set(ByVal value As Boolean)
            If Not _icBaixaAutomatica = value Then
                _icBaixaAutomatica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcBaixado As Boolean
        Get
            Return _icBaixado
        End Get
        Set(ByVal value As Boolean)
            If Not _icBaixado = value Then
                _icBaixado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcMarcado As Boolean
        Get
            Return _icMarcado
        End Get
        Set(ByVal value As Boolean)
            If Not _icMarcado = value Then
                _icMarcado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmIdDocumento As String
        Get
            Return _nmIdDocumento
        End Get
        Set(ByVal value As String)
            If _nmIdDocumento <> value Then
                _nmIdDocumento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoAcertoAbastecimento As Integer
        Get
            Return _noAcertoAbastecimento
        End Get
        Set(ByVal value As Integer)
            If Not _noAcertoAbastecimento = value Then
                _noAcertoAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoBomba As Integer
        Get
            Return _noBomba
        End Get
        Set(ByVal value As Integer)
            If Not _noBomba = value Then
                _noBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoChecksumPAF As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal value As Integer)
            If Not _noChecksumPAF = value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoContador As Integer
        Get
            Return _noContador
        End Get
        Set(ByVal value As Integer)
            If Not _noContador = value Then
                _noContador = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Doubles are compared exactly, both here and in _objetoEIgual. A value that comes back from
    ''' the database with a tiny rounding difference, such as 1234.5 against 1234.5000000001, counts
    ''' as a change.
    ''' </summary>
    Property NoEncerranteFechamento As Double
        Get
            Return _noEncerranteFechamento
        End Get
        Set(ByVal value As Double)
            If Not _noEncerranteFechamento = value Then
                _noEncerranteFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoEncerranteInicial As Double
        Get
            Return _noEncerranteInicial
        End Get
        Set(ByVal value As Double)
            If Not _noEncerranteInicial = value Then
                _noEncerranteInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoHodometro As Integer
        Get
            Return _noHodometro
        End Get
        Set(ByVal value As Integer)
            If Not _noHodometro = value Then
                _noHodometro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoMangueira As Integer
        Get
            Return _noMangueira
        End Get
        Set(ByVal value As Integer)
            If Not _noMangueira = value Then
                _noMangueira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoSequenciaDeEncerrante As Integer
        Get
            Return _noSequenciaDeEncerrante
        End Get
        Set(ByVal value As Integer)
            If Not _noSequenciaDeEncerrante = value Then
                _noSequenciaDeEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoTanque As Byte
        Get
            Return _noTanque
        End Get
        Set(ByVal value As Byte)
            If Not _noTanque = value Then
                _noTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoTipoPagamento As Byte
        Get
            Return _noTipoPagamento
        End Get
        Set(ByVal value As Byte)
            If Not _noTipoPagamento = value Then
                _noTipoPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoTipoVencimento As Byte
        Get
            Return _noTipoVencimento
        End Get
        Set(ByVal value As Byte)
            If Not _noTipoVencimento = value Then
                _noTipoVencimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property QtLitros As Double
        Get
            Return _qtLitros
        End Get
        Set(ByVal value As Double)
            If Not _qtLitros = value Then
                _qtLitros = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property QtLitrosAutomacao As Double
        Get
            Return _qtLitrosAutomacao
        End Get
        Set(ByVal value As Double)
            If Not _qtLitrosAutomacao = value Then
                _qtLitrosAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property QtTempoSegundos As Integer
        Get
            Return _qtTempoSegundos
        End Get
        Set(ByVal value As Integer)
            If Not _qtTempoSegundos = value Then
                _qtTempoSegundos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property TpOrigemRegistro As Byte
        Get
            Return _tpOrigemRegistro
        End Get
        Set(ByVal value As Byte)
            If Not _tpOrigemRegistro = value Then
                _tpOrigemRegistro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property TxDescontoAbastecimento As Decimal
        Get
            Return _txDescontoAbastecimento
        End Get
        Set(ByVal value As Decimal)
            If _txDescontoAbastecimento <> value Then
                _txDescontoAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlPreco As Decimal
        Get
            Return _vlPreco
        End Get
        Set(ByVal value As Decimal)
            If _vlPreco <> value Then
                _vlPreco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlTotal As Decimal
        Get
            Return _vlTotal
        End Get
        Set(ByVal value As Decimal)
            If _vlTotal <> value Then
                _vlTotal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsOrigemRegistro As String
        Get
            Return _dsOrigemRegistro
        End Get
        Set(ByVal value As String)
            If Not _dsOrigemRegistro = value Then
                _dsOrigemRegistro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmFuncionarioAbasteceu As String
        Get
            Return _nmFuncionarioAbasteceu
        End Get
        Set(ByVal value As String)
            If Not _nmFuncionarioAbasteceu = value Then
                _nmFuncionarioAbasteceu = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmFuncionarioFezAfericao As String
        Get
            Return _nmFuncionarioFezAfericao
        End Get
        Set(ByVal value As String)
            If Not _nmFuncionarioFezAfericao = value Then
                _nmFuncionarioFezAfericao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmFuncionarioCaixa As String
        Get
            Return _nmFuncionarioCaixa
        End Get
        Set(ByVal value As String)
            If Not _nmFuncionarioCaixa = value Then
                _nmFuncionarioCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept as text rather than a Date. _consultar fills it with CStr of the Dt_Abertura column, so
    ''' its format is whatever that string conversion produces.
    ''' </summary>
    Property DtAbertura As String
        Get
            Return _dtAbertura
        End Get
        Set(ByVal value As String)
            If Not _dtAbertura = value Then
                _dtAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoSequencial As String
        Get
            Return _noSequencial
        End Get
        Set(ByVal value As String)
            If Not _noSequencial = value Then
                _noSequencial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            If Not _nmProduto = value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdCaixaOrigem As Integer
        Get
            Return _cdCaixaOrigem
        End Get
        Set(ByVal value As Integer)
            If Not _cdCaixaOrigem = value Then
                _cdCaixaOrigem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property IcMarcadoPOS As Boolean
        Get
            Return _icMarcadoPOS
        End Get
        Set(ByVal value As Boolean)
            If Not _icMarcadoPOS = value Then
                _icMarcadoPOS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtTimeOutMarcadoPOS As Date
        Get
            Return _dtTimeOutMarcadoPOS
        End Get
        Set(ByVal value As Date)
            If _dtTimeOutMarcadoPOS <> value Then
                _dtTimeOutMarcadoPOS = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdFuncionarioRecebeu As Integer
        Get
            Return _cdFuncionarioRecebeu
        End Get
        Set(ByVal value As Integer)
            If Not _cdFuncionarioRecebeu = value Then
                _cdFuncionarioRecebeu = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DsIdentificadorTerminalTEF As String
        Get
            Return _dsIdentificadorTerminalTEF
        End Get
        Set(ByVal value As String)
            If _dsIdentificadorTerminalTEF <> value Then
                _dsIdentificadorTerminalTEF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NoRecebimento As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal value As Integer)
            If Not _noRecebimento = value Then
                _noRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdDesbloqueioBico As Integer
        Get
            Return _cdDesbloqueioBico
        End Get
        Set(ByVal value As Integer)
            If Not _cdDesbloqueioBico = value Then
                _cdDesbloqueioBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property NmComputadorMarcou As String
        Get
            Return _nmComputadorMarcou
        End Get
        Set(ByVal value As String)
            If _nmComputadorMarcou <> value Then
                _nmComputadorMarcou = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdGrupoProdutoTef As Integer
        Get
            Return _CdGrupoProdutoTef
        End Get
        Set(ByVal value As Integer)
            If Not _CdGrupoProdutoTef = value Then
                _CdGrupoProdutoTef = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property DtAfericao As Date
        Get
            Return _dtAfericao
        End Get
        Set(ByVal value As Date)
            If _dtAfericao <> value Then
                _dtAfericao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The comparison reads the property getter instead of the field directly; both return the same
    ''' backing field, so the change test behaves like the other string setters.
    ''' </summary>
    Property DsIdentificadorRfidCliente As String
        Get
            Return _dsIdentificadorRfidCliente
        End Get
        Set(ByVal value As String)
            If DsIdentificadorRfidCliente <> value Then
                _dsIdentificadorRfidCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property CdClienteFidelidade As Integer
        Get
            Return _cdClienteFidelidade
        End Get
        Set(ByVal value As Integer)
            If Not _cdClienteFidelidade = value Then
                _cdClienteFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property VlUnitTabela As Decimal
        Get
            Return _vlUnitTabela
        End Get
        Set(ByVal value As Decimal)
            If (_vlUnitTabela <> value) Then
                _vlUnitTabela = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property QtVariacaoEncerrante As Integer
        Get
            Return _qtVariacaoEncerrante
        End Get
        Set(ByVal value As Integer)
            If Not _qtVariacaoEncerrante = value Then
                _qtVariacaoEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property QtBaixasDoAbastecimento As Integer
        Get
            Return _qtBaixasDoAbastecimento
        End Get
        Set(ByVal value As Integer)
            If _qtBaixasDoAbastecimento <> value Then
                _qtBaixasDoAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Property SomaDeVlVenda As Decimal
        Get
            Return _SomaDeVlVenda
        End Get
        Set(ByVal value As Decimal)
            If Not _SomaDeVlVenda = value Then
                _SomaDeVlVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the mapped properties, this setter always assigns and never raises the dirty flag.
    ''' The value is the checksum loaded by _consultar, and _validar compares it with the database
    ''' value to detect concurrent edits before an update.
    ''' </summary>
    Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the save path in _salvar and turns on the checksum check in _validar when it equals
    ''' Alterar. Setting it does not mark the record as updated.
    ''' </summary>
    Property NoEdicaoObjeto As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns at once and skips every check; the value is also copied into the
    ''' KardexBO that _incluirKardex creates.
    ''' </summary>
    Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the backing fields directly, so the setters do not run and _icFoiAtualizado keeps its
    ''' current value. Strings become String.Empty, and value types become their defaults (0, False,
    ''' Date.MinValue). NoEdicaoObjeto, IcSincronizando, BDados and the unmapped region properties
    ''' are left as they were.
    ''' </summary>
    Sub Limpar()
        _cdAbastecimento = Nothing
        _cdAgencia = Nothing
        _cdBanco = Nothing
        _cdBico = Nothing
        _cdCaixa = Nothing
        _cdCmc7 = String.Empty
        _cdConta = String.Empty
        _cdFuncionarioAbasteceu = Nothing
        _cdFuncionarioFezAfericao = Nothing
        _cdKardex = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdUnidade = String.Empty
        _cdSisTubulacao = Nothing
        _cdVeiculo = String.Empty
        _deEnderecoLogicoBico = String.Empty
        _dsIdentificadorCartao = String.Empty
        _dsPosicaoDosDadosDeIdentificacao = String.Empty
        _dtTermino = Nothing
        _flTipoPedidoFeitoAutomacao = Nothing
        _icAcertado = Nothing
        _icAfericao = Nothing
        _icBaixaAutomatica = Nothing
        _icBaixado = Nothing
        _icMarcado = Nothing
        _icSincronizado = Nothing
        _nmIdDocumento = String.Empty
        _noAcertoAbastecimento = Nothing
        _noBomba = Nothing
        _noChecksumPAF = Nothing
        _noContador = Nothing
        _noEncerranteFechamento = Nothing
        _noEncerranteInicial = Nothing
        _noHodometro = Nothing
        _noMangueira = Nothing
        _noSequenciaDeEncerrante = Nothing
        _noTanque = Nothing
        _noTipoPagamento = Nothing
        _noTipoVencimento = Nothing
        _qtLitros = Nothing
        _qtLitrosAutomacao = Nothing
        _qtTempoSegundos = Nothing
        _tpOrigemRegistro = Nothing
        _txDescontoAbastecimento = Nothing
        _vlPreco = Nothing
        _vlTotal = Nothing
        _dsOrigemRegistro = String.Empty
        _nmFuncionarioAbasteceu = String.Empty
        _nmFuncionarioFezAfericao = String.Empty
        _nmFuncionarioCaixa = String.Empty
        _dtAbertura = String.Empty
        _noSequencial = String.Empty
        _nmProduto = String.Empty
        _cdCaixaOrigem = Nothing
        _icMarcadoPOS = Nothing
        _dtTimeOutMarcadoPOS = Nothing
        _cdFuncionarioRecebeu = Nothing
        _dsIdentificadorTerminalTEF = String.Empty
        _noRecebimento = Nothing
        _nmComputadorMarcou = String.Empty
        _CdGrupoProdutoTef = Nothing
        _dtAfericao = Nothing
        _cdDesbloqueioBico = Nothing
        _dsIdentificadorRfidCliente = String.Empty
        _cdClienteFidelidade = 0
        _vlUnitTabela = 0
        _qtVariacaoEncerrante = Nothing
        _qtBaixasDoAbastecimento = 0
        _SomaDeVlVenda = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any tracked setter has stored a different value since construction or since the
    ''' last successful _consultar. Limpar does not clear it.
    ''' </summary>
    Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Points this object at another database handle; later DAL calls, clones and Kardex inserts
    ''' use the new one.
    ''' </summary>
    Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the record identified by CdAbastecimento and CdPessoaUsuaria into this object. Both
    ''' keys are required: a zero in either one throws before the DAL is touched.
    ''' </summary>
    Friend Sub _consultar()
        If CdAbastecimento = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Abastecimento, não foi informado o código para pesquisa")
        End If

        ' Only the two keys vary in this call; every other argument is a fixed value passed
        ' straight to the DAL query.
        Dim dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()
        Dim dr As DbDataReader = Nothing

        Try
            dr = dal._consultar(BDados, CdAbastecimento, CdPessoaUsuaria, Date.MinValue, Date.MinValue, "", "", "", 0, -1, -1, 0, 0, 0, 0, 0D, False, "", "", False, False)

            ' Reads at most the first row. When no row matches, every property keeps its previous
            ' value, yet the dirty flag is still cleared below.
            If dr.Read Then
                ' Each column follows the same rule: DBNull becomes 0, False, String.Empty or
                ' Date.MinValue; otherwise the value is converted with CInt, CByte, CStr, CBool,
                ' CDec, CDbl or CDate to match the property type. The assignments go through the
                ' setters, which raise the dirty flag that is reset further down.
                If dr("Cd_Abastecimento") IsNot DBNull.Value Then
                    CdAbastecimento = CInt(dr("Cd_Abastecimento"))
                Else
                    CdAbastecimento = 0
                End If

                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = 0
                End If

                If dr("Cd_Agencia") IsNot DBNull.Value Then
                    CdAgencia = CInt(dr("Cd_Agencia"))
                Else
                    CdAgencia = 0
                End If

                If dr("Cd_Banco") IsNot DBNull.Value Then
                    CdBanco = CInt(dr("Cd_Banco"))
                Else
                    CdBanco = 0
                End If

                If dr("Cd_Bico") IsNot DBNull.Value Then
                    CdBico = CByte(dr("Cd_Bico"))
                Else
                    CdBico = 0
                End If

                If dr("Cd_Caixa") IsNot DBNull.Value Then
                    CdCaixa = CInt(dr("Cd_Caixa"))
                Else
                    CdCaixa = 0
                End If

                If dr("Cd_Cmc7") IsNot DBNull.Value Then
                    CdCmc7 = CStr(dr("Cd_Cmc7"))
                Else
                    CdCmc7 = String.Empty
                End If

                If dr("Cd_Conta") IsNot DBNull.Value Then
                    CdConta = CStr(dr("Cd_Conta"))
                Else
                    CdConta = String.Empty
                End If

                If dr("Cd_FuncionarioAbasteceu") IsNot DBNull.Value Then
                    CdFuncionarioAbasteceu = CInt(dr("Cd_FuncionarioAbasteceu"))
                Else
                    CdFuncionarioAbasteceu = 0
                End If

                If dr("Cd_FuncionarioFezAfericao") IsNot DBNull.Value Then
                    CdFuncionarioFezAfericao = CInt(dr("Cd_FuncionarioFezAfericao"))
                Else
                    CdFuncionarioFezAfericao = 0
                End If

                If dr("Cd_Kardex") IsNot DBNull.Value Then
                    CdKardex = CInt(dr("Cd_Kardex"))
                Else
                    CdKardex = 0
                End If

                If dr("Cd_Produto") IsNot DBNull.Value Then
                    CdProduto = CInt(dr("Cd_Produto"))
                Else
                    CdProduto = 0
                End If

                If dr("Cd_Unidade") IsNot DBNull.Value Then
                    CdUnidade = CStr(dr("Cd_Unidade"))
                Else
                    CdUnidade = String.Empty
                End If

                If dr("Cd_SisTubulacao") IsNot DBNull.Value Then
                    CdSisTubulacao = CByte(dr("Cd_SisTubulacao"))
                Else
                    CdSisTubulacao = 0
                End If

                If dr("Cd_Veiculo") IsNot DBNull.Value Then
                    CdVeiculo = CStr(dr("Cd_Veiculo"))
                Else
                    CdVeiculo = String.Empty
                End If

                If dr("De_EnderecoLogicoBico") IsNot DBNull.Value Then
                    DeEnderecoLogicoBico = CStr(dr("De_EnderecoLogicoBico"))
                Else
                    DeEnderecoLogicoBico = String.Empty
                End If

                If dr("Ds_IdentificadorCartao") IsNot DBNull.Value Then
                    DsIdentificadorCartao = CStr(dr("Ds_IdentificadorCartao"))
                Else
                    DsIdentificadorCartao = String.Empty
                End If

                If dr("Ds_PosicaoDosDadosDeIdentificacao") IsNot DBNull.Value Then
                    DsPosicaoDosDadosDeIdentificacao = CStr(dr("Ds_PosicaoDosDadosDeIdentificacao"))
                Else
                    DsPosicaoDosDadosDeIdentificacao = String.Empty
                End If

                If dr("Dt_Termino") IsNot DBNull.Value Then
                    DtTermino = CDate(dr("Dt_Termino"))
                Else
                    DtTermino = Nothing
                End If

                If dr("Fl_TipoPedidoFeitoAutomacao") IsNot DBNull.Value Then
                    FlTipoPedidoFeitoAutomacao = CInt(dr("Fl_TipoPedidoFeitoAutomacao"))
                Else
                    FlTipoPedidoFeitoAutomacao = 0
                End If


                If dr("Ic_Afericao") IsNot DBNull.Value Then
                    IcAfericao = CBool(dr("Ic_Afericao"))
                Else
                    IcAfericao = False
                End If

                If dr("Ic_BaixaAutomatica") IsNot DBNull.Value Then
                    IcBaixaAutomatica = CBool(dr("Ic_BaixaAutomatica"))
                Else
                    IcBaixaAutomatica = False
                End If

                If dr("Ic_Baixado") IsNot DBNull.Value Then
                    IcBaixado = CBool(dr("Ic_Baixado"))
                Else
                    IcBaixado = False
                End If

                If dr("Ic_Marcado") IsNot DBNull.Value Then
                    IcMarcado = CBool(dr("Ic_Marcado"))
                Else
                    IcMarcado = False
                End If

                If dr("Ic_Acertado") IsNot DBNull.Value Then
                    IcAcertado = CBool(dr("Ic_Acertado"))
                Else
                    IcAcertado = False
                End If

                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    IcSincronizado = False
                End If

                If dr("Nm_IdDocumento") IsNot DBNull.Value Then
                    NmIdDocumento = CStr(dr("Nm_IdDocumento"))
                Else
                    NmIdDocumento = String.Empty
                End If

                If dr("No_Bomba") IsNot DBNull.Value Then
                    NoBomba = CInt(dr("No_Bomba"))
                Else
                    NoBomba = 0
                End If

                If dr("No_AcertoAbastecimento") IsNot DBNull.Value Then
                    NoAcertoAbastecimento = CInt(dr("No_AcertoAbastecimento"))
                Else
                    NoAcertoAbastecimento = 0
                End If

                If dr("No_ChecksumPAF") IsNot DBNull.Value Then
                    NoChecksumPAF = CInt(dr("No_ChecksumPAF"))
                Else
                    NoChecksumPAF = 0
                End If

                If dr("No_Contador") IsNot DBNull.Value Then
                    NoContador = CInt(dr("No_Contador"))
                Else
                    NoContador = 0
                End If

                If dr("No_EncerranteFechamento") IsNot DBNull.Value Then
                    NoEncerranteFechamento = CDbl(dr("No_EncerranteFechamento"))
                Else
                    NoEncerranteFechamento = 0
                End If

                If dr("No_EncerranteInicial") IsNot DBNull.Value Then
                    NoEncerranteInicial = CDbl(dr("No_EncerranteInicial"))
                Else
                    NoEncerranteInicial = 0
                End If

                If dr("No_Hodometro") IsNot DBNull.Value Then
                    NoHodometro = CInt(dr("No_Hodometro"))
                Else
                    NoHodometro = 0
                End If

                If dr("No_Mangueira") IsNot DBNull.Value Then
                    NoMangueira = CInt(dr("No_Mangueira"))
                Else
                    NoMangueira = 0
                End If

                If dr("No_SequenciaDeEncerrante") IsNot DBNull.Value Then
                    NoSequenciaDeEncerrante = CInt(dr("No_SequenciaDeEncerrante"))
                Else
                    NoSequenciaDeEncerrante = 0
                End If

                If dr("No_Tanque") IsNot DBNull.Value Then
                    NoTanque = CByte(dr("No_Tanque"))
                Else
                    NoTanque = 0
                End If

                If dr("No_TipoPagamento") IsNot DBNull.Value Then
                    NoTipoPagamento = CByte(dr("No_TipoPagamento"))
                Else
                    NoTipoPagamento = 0
                End If

                If dr("No_TipoVencimento") IsNot DBNull.Value Then
                    NoTipoVencimento = CByte(dr("No_TipoVencimento"))
                Else
                    NoTipoVencimento = 0
                End If

                If dr("Qt_Litros") IsNot DBNull.Value Then
                    QtLitros = CDbl(dr("Qt_Litros"))
                Else
                    QtLitros = 0
                End If

                If dr("Qt_LitrosAutomacao") IsNot DBNull.Value Then
                    QtLitrosAutomacao = CDbl(dr("Qt_LitrosAutomacao"))
                Else
                    QtLitrosAutomacao = 0
                End If

                If dr("Qt_TempoSegundos") IsNot DBNull.Value Then
                    QtTempoSegundos = CInt(dr("Qt_TempoSegundos"))
                Else
                    QtTempoSegundos = 0
                End If

                If dr("Tp_OrigemRegistro") IsNot DBNull.Value Then
                    TpOrigemRegistro = CByte(dr("Tp_OrigemRegistro"))
                Else
                    TpOrigemRegistro = 0
                End If

                If dr("Tx_DescontoAbastecimento") IsNot DBNull.Value Then
                    TxDescontoAbastecimento = CDec(dr("Tx_DescontoAbastecimento"))
                Else
                    TxDescontoAbastecimento = 0
                End If

                If dr("Vl_Preco") IsNot DBNull.Value Then
                    VlPreco = CDec(dr("Vl_Preco"))
                Else
                    VlPreco = 0
                End If

                If dr("Vl_Total") IsNot DBNull.Value Then
                    VlTotal = CDec(dr("Vl_Total"))
                Else
                    VlTotal = 0
                End If

                ' These label columns (origin description, employee names, cash-register data,
                ' product name) have no underscore in their names, unlike the table columns above,
                ' so the DAL query must return them under exactly these names or the reader lookup
                ' fails.
                If dr("DsOrigemRegistro") IsNot DBNull.Value Then
                    DsOrigemRegistro = CStr(dr("DsOrigemRegistro"))
                Else
                    DsOrigemRegistro = String.Empty
                End If

                If dr("NmFuncionarioAbasteceu") IsNot DBNull.Value Then
                    NmFuncionarioAbasteceu = CStr(dr("NmFuncionarioAbasteceu"))
                Else
                    NmFuncionarioAbasteceu = String.Empty
                End If

                If dr("NmFuncionarioFezAfericao") IsNot DBNull.Value Then
                    NmFuncionarioFezAfericao = CStr(dr("NmFuncionarioFezAfericao"))
                Else
                    NmFuncionarioFezAfericao = String.Empty
                End If

                If dr("Nm_FuncionarioCaixa") IsNot DBNull.Value Then
                    NmFuncionarioCaixa = CStr(dr("Nm_FuncionarioCaixa"))
                Else
                    NmFuncionarioCaixa = String.Empty
                End If

                If dr("Dt_Abertura") IsNot DBNull.Value Then
                    DtAbertura = CStr(dr("Dt_Abertura"))
                Else
                    DtAbertura = String.Empty
                End If

                If dr("No_Sequencial") IsNot DBNull.Value Then
                    NoSequencial = CStr(dr("No_Sequencial"))
                Else
                    NoSequencial = String.Empty
                End If

                If dr("Nm_Produto") IsNot DBNull.Value Then
                    NmProduto = CStr(dr("Nm_Produto"))
                Else
                    NmProduto = String.Empty
                End If

                ' Fills the unmapped DsSiglaProduto property as well. It is loaded here but is not
                ' copied by _clonarObjeto or compared by _objetoEIgual.
                If dr("Ds_SiglaProduto") IsNot DBNull.Value Then
                    DsSiglaProduto = CStr(dr("Ds_SiglaProduto"))
                Else
                    DsSiglaProduto = String.Empty
                End If

                If dr("Cd_CaixaOrigem") IsNot DBNull.Value Then
                    CdCaixaOrigem = CInt(dr("Cd_CaixaOrigem"))
                Else
                    CdCaixaOrigem = 0
                End If

                If dr("Ic_MarcadoPOS") IsNot DBNull.Value Then
                    IcMarcadoPOS = CBool(dr("Ic_MarcadoPOS"))
                Else
                    IcMarcadoPOS = False
                End If

                If dr("Dt_TimeOutMarcadoPOS") IsNot DBNull.Value Then
                    DtTimeOutMarcadoPOS = CDate(dr("Dt_TimeOutMarcadoPOS"))
                Else
                    DtTimeOutMarcadoPOS = Nothing
                End If

                If dr("Cd_FuncionarioRecebeu") IsNot DBNull.Value Then
                    CdFuncionarioRecebeu = CInt(dr("Cd_FuncionarioRecebeu"))
                Else
                    CdFuncionarioRecebeu = 0
                End If

                If dr("Ds_IdentificadorTerminalTEF") IsNot DBNull.Value Then
                    DsIdentificadorTerminalTEF = CStr(dr("Ds_IdentificadorTerminalTEF"))
                Else
                    DsIdentificadorTerminalTEF = String.Empty
                End If

                If dr("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = CInt(dr("No_Recebimento"))
                Else
                    NoRecebimento = 0
                End If

                If dr("Nm_ComputadorMarcou") IsNot DBNull.Value Then
                    NmComputadorMarcou = CStr(dr("Nm_ComputadorMarcou"))
                Else
                    NmComputadorMarcou = String.Empty
                End If

                If dr("Cd_GrupoProdutoTef") IsNot DBNull.Value Then
                    CdGrupoProdutoTef = CInt(dr("Cd_GrupoProdutoTef"))
                Else
                    CdGrupoProdutoTef = 0
                End If

                If dr("Dt_Afericao") IsNot DBNull.Value Then
                    DtAfericao = CDate(dr("Dt_Afericao"))
                Else
                    DtAfericao = Nothing
                End If

                If dr("Cd_DesbloqueioBico") IsNot DBNull.Value Then
                    CdDesbloqueioBico = CInt(dr("Cd_DesbloqueioBico"))
                Else
                    CdDesbloqueioBico = 0
                End If

                If dr("Ds_IdentificadorRfidCliente") IsNot DBNull.Value Then
                    DsIdentificadorRfidCliente = CStr(dr("Ds_IdentificadorRfidCliente"))
                Else
                    DsIdentificadorRfidCliente = String.Empty
                End If

                If dr("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                    CdClienteFidelidade = CInt(dr("Cd_ClienteFidelidade"))
                Else
                    CdClienteFidelidade = 0
                End If

                If dr("Vl_UnitTabela") IsNot DBNull.Value Then
                    VlUnitTabela = CDec(dr("Vl_UnitTabela"))
                Else
                    VlUnitTabela = 0
                End If

                ' Captures the row checksum so that a later _alterar can prove, through _validar,
                ' that nobody has changed the row since this load.
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    NoCheckSum = 0
                End If

            End If

            ' All the loads above went through the setters and raised the flag, so it is reset
            ' here to mean "matches the database". If an exception occurs first, this line is
            ' skipped and the flag stays True.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the load succeeded or threw, so the connection is not
            ' left holding an open reader.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Routes to insert or update. An explicit Incluir or Alterar is obeyed without checking the
    ''' database. Any other edit mode asks the DAL whether the key pair already exists and updates
    ''' if it does, otherwise inserts.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            Else
                If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                    _alterar()
                Else
                    ' In this branch _alterar runs with NoEdicaoObjeto not equal to Alterar, so
                    ' _validar skips its checksum comparison.
                    If FabricaDeDados.FabricarAbastecimentoDAL()._existe(BDados, CdAbastecimento, CdPessoaUsuaria) Then
                        _alterar()
                    Else
                        _incluir()
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the record and returns its id. Order matters: the id must exist before the Kardex
    ''' movement and validation, and the Kardex code must be set before the row is written so the
    ''' row can reference it.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim _dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()
            ' A zero id means "not yet assigned": the DAL supplies the next identifier, so a
            ' caller can either preset CdAbastecimento or leave it at 0.
            If (CdAbastecimento = 0) Then CdAbastecimento = _consultarIdentificadorAbastecimento(_dal)
            ' A stock movement is created only when none is linked yet and some volume was
            ' dispensed. For example, QtLitros 0 or CdKardex 57 skips it, while QtLitros 40.2 with
            ' CdKardex 0 creates one. VB's And evaluates both sides here.
            If (CdKardex = 0 And QtLitros > 0) Then _incluirKardex()
            ' Runs after the id and Kardex steps, so a validation failure here is thrown after
            ' those steps have already executed.
            _validar()

            _dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return CdAbastecimento
    End Function

    ''' <summary>
    ''' Updates the stored row, but only when validation passes and the reloaded database copy
    ''' differs from this object in at least one compared field. It has no declared return type and
    ''' returns no value.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()

            ' Avoids a write when nothing compared has changed. This costs an extra database read
            ' through _registroFoiAlterado on every update.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the same key pair used for loading; no validation or existence check runs before
    ''' the DAL call.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()

            dal._excluir(Me.BDados, CdAbastecimento, CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Detects change against storage, not against the in-memory dirty flag: it clones this object,
    ''' reloads the clone from the database and compares. If the row is missing, the clone keeps the
    ''' copied values, the comparison finds no difference, and False is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim lastChange As AbastecimentoBO = _clonarObjeto()
        lastChange._consultar()

        Return Not _objetoEIgual(lastChange)
    End Function

    ''' <summary>
    ''' Copies, through the setters, exactly the set of fields that _objetoEIgual compares,
    ''' including both key fields needed by _consultar. Fields outside that set, such as CdUnidade,
    ''' the name and label strings, NoCheckSum and the unmapped properties, are neither copied nor
    ''' compared, so changing only those never makes _registroFoiAlterado return True.
    ''' </summary>
    Friend Function _clonarObjeto() As AbastecimentoBO
        ' Shares this object's database handle so the reload in _registroFoiAlterado runs on the
        ' same connection or transaction context.
        Dim t As AbastecimentoBO = New AbastecimentoBO(BDados)

        With t
            .CdAbastecimento = Me.CdAbastecimento
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdBico = Me.CdBico
            .CdCaixa = Me.CdCaixa
            .CdCmc7 = Me.CdCmc7
            .CdConta = Me.CdConta
            .CdFuncionarioAbasteceu = Me.CdFuncionarioAbasteceu
            .CdFuncionarioFezAfericao = Me.CdFuncionarioFezAfericao
            .CdKardex = Me.CdKardex
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdSisTubulacao = Me.CdSisTubulacao
            .CdVeiculo = Me.CdVeiculo
            .DeEnderecoLogicoBico = Me.DeEnderecoLogicoBico
            .DsIdentificadorCartao = Me.DsIdentificadorCartao
            .DsPosicaoDosDadosDeIdentificacao = Me.DsPosicaoDosDadosDeIdentificacao
            .DtTermino = Me.DtTermino
            .FlTipoPedidoFeitoAutomacao = Me.FlTipoPedidoFeitoAutomacao
            .IcAcertado = Me.IcAcertado
            .IcAfericao = Me.IcAfericao
            .IcBaixaAutomatica = Me.IcBaixaAutomatica
            .IcBaixado = Me.IcBaixado
            .IcMarcado = Me.IcMarcado
            .IcSincronizado = Me.IcSincronizado
            .NmIdDocumento = Me.NmIdDocumento
            .NoAcertoAbastecimento = Me.NoAcertoAbastecimento
            .NoBomba = Me.NoBomba
            .NoChecksumPAF = Me.NoChecksumPAF
            .NoContador = Me.NoContador
            .NoEncerranteFechamento = Me.NoEncerranteFechamento
            .NoEncerranteInicial = Me.NoEncerranteInicial
            .NoHodometro = Me.NoHodometro
            .NoMangueira = Me.NoMangueira
            .NoSequenciaDeEncerrante = Me.NoSequenciaDeEncerrante
            .NoTanque = Me.NoTanque
            .NoTipoPagamento = Me.NoTipoPagamento
            .NoTipoVencimento = Me.NoTipoVencimento
            .QtLitros = Me.QtLitros
            .QtLitrosAutomacao = Me.QtLitrosAutomacao
            .QtTempoSegundos = Me.QtTempoSegundos
            .TpOrigemRegistro = Me.TpOrigemRegistro
            .TxDescontoAbastecimento = Me.TxDescontoAbastecimento
            .VlPreco = Me.VlPreco
            .VlTotal = Me.VlTotal
            .CdCaixaOrigem = Me.CdCaixaOrigem
            .IcMarcadoPOS = Me.IcMarcadoPOS
            .DtTimeOutMarcadoPOS = Me.DtTimeOutMarcadoPOS
            .CdFuncionarioRecebeu = Me.CdFuncionarioRecebeu
            .DsIdentificadorTerminalTEF = Me.DsIdentificadorTerminalTEF
            .NmComputadorMarcou = Me.NmComputadorMarcou
            .DtAfericao = Me.DtAfericao
            .CdDesbloqueioBico = Me.CdDesbloqueioBico
            .DsIdentificadorRfidCliente = Me.DsIdentificadorRfidCliente
            .CdClienteFidelidade = Me.CdClienteFidelidade
            .VlUnitTabela = Me.VlUnitTabela
        End With

        Return t
    End Function

    ''' <summary>
    ''' Field-by-field equality that returns False at the first difference. Strings use VB's
    ''' &lt;&gt; (Nothing equals ""), Doubles and Dates are compared exactly, and Decimals compare
    ''' by value, so 10.50D equals 10.5D.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal AbastecimentoBO As AbastecimentoBO) As Boolean
        With AbastecimentoBO
            If .CdAbastecimento <> CdAbastecimento Then Return False
            If .CdAgencia <> CdAgencia Then Return False
            If .CdBanco <> CdBanco Then Return False
            If .CdBico <> CdBico Then Return False
            If .CdCaixa <> CdCaixa Then Return False
            If .CdCmc7 <> CdCmc7 Then Return False
            If .CdConta <> CdConta Then Return False
            If .CdFuncionarioAbasteceu <> CdFuncionarioAbasteceu Then Return False
            If .CdFuncionarioFezAfericao <> CdFuncionarioFezAfericao Then Return False
            If .CdKardex <> CdKardex Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdProduto <> CdProduto Then Return False
            If .CdSisTubulacao <> CdSisTubulacao Then Return False
            If .CdVeiculo <> CdVeiculo Then Return False
            If .DeEnderecoLogicoBico <> DeEnderecoLogicoBico Then Return False
            If .DsIdentificadorCartao <> DsIdentificadorCartao Then Return False
            If .DsPosicaoDosDadosDeIdentificacao <> DsPosicaoDosDadosDeIdentificacao Then Return False
            If .DtTermino <> DtTermino Then Return False
            If .FlTipoPedidoFeitoAutomacao <> FlTipoPedidoFeitoAutomacao Then Return False
            If .IcAcertado <> IcAcertado Then Return False
            If .IcAfericao <> IcAfericao Then Return False
            If .IcBaixaAutomatica <> IcBaixaAutomatica Then Return False
            If .IcBaixado <> IcBaixado Then Return False
            If .IcMarcado <> IcMarcado Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmIdDocumento <> NmIdDocumento Then Return False
            If .NoAcertoAbastecimento <> NoAcertoAbastecimento Then Return False
            If .NoBomba <> NoBomba Then Return False
            If .NoChecksumPAF <> NoChecksumPAF Then Return False
            If .NoContador <> NoContador Then Return False
            If .NoEncerranteFechamento <> NoEncerranteFechamento Then Return False
            If .NoEncerranteInicial <> NoEncerranteInicial Then Return False
            If .NoHodometro <> NoHodometro Then Return False
            If .NoMangueira <> NoMangueira Then Return False
            If .NoSequenciaDeEncerrante <> NoSequenciaDeEncerrante Then Return False
            If .NoTanque <> NoTanque Then Return False
            If .NoTipoPagamento <> NoTipoPagamento Then Return False
            If .NoTipoVencimento <> NoTipoVencimento Then Return False
            If .QtLitros <> QtLitros Then Return False
            If .QtLitrosAutomacao <> QtLitrosAutomacao Then Return False
            If .QtTempoSegundos <> QtTempoSegundos Then Return False
            If .TpOrigemRegistro <> TpOrigemRegistro Then Return False
            If .TxDescontoAbastecimento <> TxDescontoAbastecimento Then Return False
            If .VlPreco <> VlPreco Then Return False
            If .VlTotal <> VlTotal Then Return False
            If .CdCaixaOrigem <> CdCaixaOrigem Then Return False
            If .IcMarcadoPOS <> IcMarcadoPOS Then Return False
            If .DtTimeOutMarcadoPOS <> DtTimeOutMarcadoPOS Then Return False
            If .CdFuncionarioRecebeu <> CdFuncionarioRecebeu Then Return False
            If .DsIdentificadorTerminalTEF <> DsIdentificadorTerminalTEF Then Return False
            If .NmComputadorMarcou <> NmComputadorMarcou Then Return False
            If .DtAfericao <> DtAfericao Then Return False
            If .CdDesbloqueioBico <> CdDesbloqueioBico Then Return False
            If .DsIdentificadorRfidCliente <> DsIdentificadorRfidCliente Then Return False
            If .CdClienteFidelidade <> CdClienteFidelidade Then Return False
            If .VlUnitTabela <> VlUnitTabela Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' Thin wrapper that asks the given DAL for the next record identifier on this object's
    ''' database handle; it is used only when CdAbastecimento is still 0.
    ''' </summary>
    Private Function _consultarIdentificadorAbastecimento(ByRef dal As IAbastecimentoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Backing fields for the mapped properties. Reference-typed fields start as Nothing, and
    ''' value-typed ones start at 0, False or Date.MinValue until set or loaded.
    ''' </summary>
    Dim _cdAbastecimento As Integer
    Dim _cdAgencia As Integer
    Dim _cdBanco As Integer
    Dim _cdBico As Byte
    Dim _cdCaixa As Integer
    Dim _cdCmc7 As String
    Dim _cdConta As String
    Dim _cdFuncionarioAbasteceu As Integer
    Dim _cdFuncionarioFezAfericao As Integer
    Dim _cdKardex As Integer
    Dim _cdPessoaUsuaria As Integer
    Dim _cdProduto As Integer
    Dim _cdUnidade As String
    Dim _cdSisTubulacao As Byte
    Dim _cdVeiculo As String
    Dim _deEnderecoLogicoBico As String
    Dim _dsIdentificadorCartao As String
    Dim _dsPosicaoDosDadosDeIdentificacao As String
    Dim _dtTermino As Date
    Dim _flTipoPedidoFeitoAutomacao As Integer
    Dim _icAcertado As Boolean
    Dim _icAfericao As Boolean
    Dim _icBaixaAutomatica As Boolean
    Dim _icBaixado As Boolean
    Dim _icMarcado As Boolean
    Dim _icSincronizado As Boolean
    Dim _nmIdDocumento As String
    Dim _noAcertoAbastecimento As Integer
    Dim _noBomba As Integer
    Dim _noChecksumPAF As Integer
    Dim _noContador As Integer
    Dim _noEncerranteFechamento As Double
    Dim _noEncerranteInicial As Double
    Dim _noHodometro As Integer
    Dim _noMangueira As Integer
    Dim _noSequenciaDeEncerrante As Integer
    Dim _noTanque As Byte
    Dim _noTipoPagamento As Byte
    Dim _noTipoVencimento As Byte
    Dim _qtLitros As Double
    Dim _qtLitrosAutomacao As Double
    Dim _qtTempoSegundos As Integer
    Dim _tpOrigemRegistro As Byte
    Dim _txDescontoAbastecimento As Decimal
    Dim _vlPreco As Decimal
    Dim _vlTotal As Decimal
    Dim _dsOrigemRegistro As String
    Dim _nmFuncionarioAbasteceu As String
    Dim _nmFuncionarioFezAfericao As String
    Dim _nmFuncionarioCaixa As String
    Dim _dtAbertura As String
    Dim _noSequencial As String
    Dim _nmProduto As String
    Dim _cdCaixaOrigem As Integer
    Dim _icMarcadoPOS As Boolean
    Dim _dtTimeOutMarcadoPOS As Date
    Dim _cdFuncionarioRecebeu As Integer
    Dim _dsIdentificadorTerminalTEF As String
    Dim _noRecebimento As Integer
    Dim _cdDesbloqueioBico As Integer
    Dim _nmComputadorMarcou As String
    Dim _CdGrupoProdutoTef As Integer
    Dim _dtAfericao As Date
    Dim _dsIdentificadorRfidCliente As String
    Dim _cdClienteFidelidade As Integer
    Dim _vlUnitTabela As Decimal
    Dim _qtVariacaoEncerrante As Integer
    Dim _qtBaixasDoAbastecimento As Integer
    Dim _SomaDeVlVenda As Decimal

    Dim _noCheckSum As Integer
    Dim _noEdicaoObjeto As Enumerador.TipoEdicao
    Dim _icSincronizando As Boolean
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' The shared dirty flag that every tracked setter writes. Assigning Nothing to a Boolean
    ''' yields False, so a new object starts as not updated.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = Nothing

#Region "Propriedades Adicionais nao mapeadas"
    ''' <summary>
    ''' Properties in this region are not loaded as columns by _consultar, except DsSiglaProduto,
    ''' and none are cloned or compared. Their setters still raise the dirty flag. DtReferencia and
    ''' the two discontinuity encerrante values feed the encerrante-discontinuity queries at the end
    ''' of the class.
    ''' </summary>
    Public Property NoItem As Integer
        Get
            Return _noItem
        End Get
        Set(ByVal value As Integer)
            If _noItem <> value Then
                _noItem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _noItem As Integer

    Public Property DsSiglaProduto As String
        Get
            Return _dsSiglaProduto
        End Get
        Set(ByVal value As String)
            If _dsSiglaProduto <> value Then
                _dsSiglaProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _dsSiglaProduto As String

    Public Property DtReferencia As Date
        Get
            Return _dtReferencia
        End Get
        Set(ByVal value As Date)
            If _dtReferencia <> value Then
                _dtReferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _dtReferencia As Date

    Public Property NoEncerranteAntesDescontinuidade As Decimal
        Get
            Return _noEncerranteAntesDescontinuidade
        End Get
        Set(ByVal value As Decimal)
            If _noEncerranteAntesDescontinuidade <> value Then
                _noEncerranteAntesDescontinuidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _noEncerranteAntesDescontinuidade As Decimal

    Public Property NoEncerranteAposDescontinuidade As Decimal
        Get
            Return _noEncerranteAposDescontinuidade
        End Get
        Set(ByVal value As Decimal)
            If _noEncerranteAposDescontinuidade <> value Then
                _noEncerranteAposDescontinuidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _noEncerranteAposDescontinuidade As Decimal
#End Region

    Dim _idConexaoCarregada As Integer

    ''' <summary>
    ''' Checks the record before it is written and throws one ErroValidacaoException that carries
    ''' every failure found. The checks are not cut short, so a record missing both CdBico and
    ''' CdProduto reports both entries.
    ''' </summary>
    Private Sub _validar()
        Dim daoControleConcorrencia As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()
        Dim LDadosValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)()
        Dim LFlagEstaInvalido As Boolean = False
        Dim noCheckSumDoBanco_ As Integer

        ' Bypasses all validation, including the concurrency check, while IcSincronizando is True.
        If (IcSincronizando) Then Exit Sub
        'Verificação de concorrência
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Optimistic concurrency check, run only for explicit Alterar. The checksum now stored
            ' for the key pair must equal the one captured by _consultar. For example, a load
            ' gives 812 and another process saves, making it 813, so this update is refused until
            ' the record is loaded again.
            noCheckSumDoBanco_ = daoControleConcorrencia._obterNoCheckSum(Me.BDados,
                                                                          Me.CdAbastecimento,
                                                                          Me.CdPessoaUsuaria)
            If noCheckSumDoBanco_ <> Me.NoCheckSum Then
                LDadosValidacao.Add(
                    New ExceptionValidacaoVO(
                    "CdAbastecimento",
                    "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                LFlagEstaInvalido = True
            End If
        End If
        ' Zero counts as "not informed" for each required code. Because _incluir assigns an id
        ' before validating, the CdAbastecimento check fails on insert only if the DAL returned 0.
        If Me.CdPessoaUsuaria = 0 Then
            LDadosValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na tabela Abastecimento"))
            LFlagEstaInvalido = True
        End If
        If Me.CdAbastecimento = 0 Then
            LDadosValidacao.Add(New ExceptionValidacaoVO("CdAbastecimento", "Obrigatório CdAbastecimento na tabela Abastecimento"))
            LFlagEstaInvalido = True
        End If
        If Me.CdBico = 0 Then
            LDadosValidacao.Add(New ExceptionValidacaoVO("CdBico", "Obrigatório CdBico na tabela Abastecimento"))
            LFlagEstaInvalido = True
        End If
        If Me.CdProduto = 0 Then
            LDadosValidacao.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório CdProduto na tabela Abastecimento"))
            LFlagEstaInvalido = True
        End If
        ' A cash register is required unless the record came from the automation source. Both 0
        ' and -1 count as no register, so automation records may be saved without one.
        If Me.TpOrigemRegistro <> Enumerador.TpOrigemRegistro.Automacao Then
            If Me.CdCaixa = 0 Or Me.CdCaixa = -1 Then
                LDadosValidacao.Add(New ExceptionValidacaoVO("CdCaixa", "Obrigatório na tabela Abastecimento"))
                LFlagEstaInvalido = True
            End If
        End If

        If (LFlagEstaInvalido) Then
            ' Picks the more specific message when the missing register is a failure and a nozzle
            ' is set. For example, CdBico 3, NoContador 120 and CdCaixa -1 give "Erro na validação
            ' do Abastecimento do contador 120 , Bico : 3 não tem caixa". The full error list is
            ' attached either way.
            If (Me.TpOrigemRegistro <> Enumerador.TpOrigemRegistro.Automacao) _
                AndAlso (Me.CdCaixa = 0 Or Me.CdCaixa = -1) _
                AndAlso Me.CdBico > 0 Then
                Throw New ErroValidacaoException(String.Format("Erro na validação do Abastecimento do contador {0}",
                                                               String.Concat(Me.NoContador.ToString, " , Bico : ", CStr(Me.CdBico), " não tem caixa")), Nothing, LDadosValidacao)
            End If
            ' The general message names the record id and its counter; the individual reasons
            ' travel in LDadosValidacao.
            Throw New ErroValidacaoException(String.Format("Erro na validação do Abastecimento {0}",
                                                           String.Concat(Me.CdAbastecimento.ToString, " do Contador  ", Me.NoContador.ToString)), Nothing, LDadosValidacao)
        End If
    End Sub

    ''' <summary>
    ''' Records the dispensed volume as a sale outflow from stock in a new KardexBO, using this
    ''' object's date, product, tubing system, volume and price, then links the new movement through
    ''' CdKardex. It throws if the insert leaves the Kardex code at 0.
    ''' </summary>
    Friend Function _incluirKardex() As Integer
        Dim boKardex As New KardexBO(Me.BDados)
        With boKardex
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            ' Zero asks KardexBO._incluir to create a new movement rather than reuse one; the
            ' resulting code is read back below.
            .CdKardex = 0
            .DtMovimento = Me.DtTermino
            .CdAlmoxarifado = Enumerador.SisAlmoxarifado.Estoque
            .CdTipoMovimentoKardex = Enumerador.TipoMovimentoKardex.SaidaVenda
            .CdTipoKardex = Enumerador.TipoKardex.ProdutoPVenda
            .CdSisTubulacao = Me.CdSisTubulacao
            .CdProduto = Me.CdProduto
            ' The Double volume is converted to Decimal for the stock quantity, so 40.2 litres
            ' becomes 40.2D. The unit value is the pump price VlPreco, not VlUnitTabela.
            .QtUnidade = CDec(Me.QtLitros)
            .VlUnitario = Me.VlPreco
            ' Passes on the synchronisation flag so the Kardex insert can follow the same bypass
            ' rules as this record.
            .IcSincronizando = Me.IcSincronizando
            ._incluir()
        End With
        ' A nonzero code proves the movement was created and is stored through the setter, so it
        ' marks this record as updated. A zero code aborts the insert in _incluir before the fuel
        ' record itself is written.
        If boKardex.CdKardex <> 0 Then
            Me.CdKardex = boKardex.CdKardex
        Else
            Throw New Exception(String.Concat("Erro ao incluir o Kardex o valor Cd_Kardex é : ", boKardex.CdKardex.ToString))
        End If
        Return boKardex.CdKardex
    End Function

    ''' <summary>
    ''' Asks the DAL for the encerrante of the previous dispensing on a nozzle. The key checks use
    ''' the parameters, which hide the instance CdPessoaUsuaria and CdBico, while the date check
    ''' reads this object's DtTermino. That date must be set even though it is not passed to the
    ''' DAL.
    ''' </summary>
    Friend Function _obterEncerranteAbastecimentoAnterior(ByRef BDados As BancoDeDados,
                                                          ByRef CdPessoaUsuaria As Integer,
                                                          ByRef CdBico As Integer) As Double
        Dim dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()
        ' Any zero key or an unset DtTermino (Date.MinValue) throws before the query. Or evaluates
        ' all three tests.
        If CdPessoaUsuaria = 0 Or CdBico = 0 Or Me.DtTermino = Nothing Then
            Throw New Exception("Erro ao Obter encerrante abastecimento anterior, não foi informado o código para pesquisa")
        End If
        Try
            Return dal._obterEncerranteAbastecimentoAnterior(BDados, CdPessoaUsuaria, CdBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Asks the DAL for the time of the dispensing on this object's nozzle matching DtReferencia
    ''' and NoEncerranteAntesDescontinuidade. No input checks run here, so callers should set those
    ''' unmapped properties first.
    ''' </summary>
    Friend Function _obterHorarioAbastecimento() As Date
        Dim dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()

        Try
            Return dal._obterHorarioAbastecimento(BDados, CdPessoaUsuaria, CdBico, DtReferencia, Me.NoEncerranteAntesDescontinuidade)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Compares the DAL's encerrante for the first dispensing after a discontinuity with
    ''' NoEncerranteAposDescontinuidade and throws if they differ by more than 1.
    ''' </summary>
    Friend Sub _conferirEncerranteAbastecimentoAposDescontinuidade()
        Dim dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()

        Try
            Dim noEncerrante_ As Decimal = dal._conferirEncerranteAbastecimentoAposDescontinuidade(
                BDados, CdPessoaUsuaria, CdBico, DtReferencia)
            Dim noEncerranteAbsoluto_ As Decimal
            ' Uses the magnitude of the returned value, so -1500.4 and 1500.4 are treated alike.
            If noEncerrante_ < 0 Then
                noEncerranteAbsoluto_ = noEncerrante_ * -1
            Else
                noEncerranteAbsoluto_ = noEncerrante_
            End If
            ' Tolerance of one unit in either direction. With a magnitude of 1500.4, an informed
            ' value of 1501.2 differs by 0.8 and passes, while 1502 differs by 1.6 and throws.
            If Math.Abs(noEncerranteAbsoluto_ - Me.NoEncerranteAposDescontinuidade) > 1 Then
                Throw New Exception("O Encerrante inicial, do primeiro abastecimento apos a descontinuidade, não confere com o informado.")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the DAL a correction of litre quantities and encerrante sequence for this
    ''' nozzle, using NoSequenciaDeEncerrante and DtReferencia as the starting point. Nothing is
    ''' checked or reloaded here, so in-memory values may differ from storage afterwards.
    ''' </summary>
    Friend Sub _corrigirQtLitrosESequenciaDeEncerrante()
        Dim dal As IAbastecimentoDAL = FabricaDeDados.FabricarAbastecimentoDAL()

        Try
            dal._corrigirQtLitrosESequenciaDeEncerrante(
                BDados, CdPessoaUsuaria, CdBico, NoSequenciaDeEncerrante, DtReferencia)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
