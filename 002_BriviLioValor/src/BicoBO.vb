' Keeps one Bico record in memory and moves it to and from the database through an IBicoDAL
' obtained from FabricaDeDados, tracking whether any persisted property changed since the last
' load. A caller sets CdBico and CdPessoaUsuaria, calls _consultar to fill the object and clear
' the change flag, edits properties, sets NoEdicaoObjeto, and calls _salvar, which validates and
' then inserts or updates. An update is written only when a fresh reload, compared field by field,
' differs from the in-memory values, and _validar rejects an update whose NoCheckSum no longer
' matches the stored one. The related ProdutoBO is loaded lazily and cached for the VlDesconto and
' TxDesconto checks. The public helpers at the end check for zero keys and forward keyed queries
' and updates straight to the DAL.
Imports BriviLio.Valor.Comum

Public Class BicoBO
    ''' <summary>
    ''' Backing fields for the persisted columns. The property setters write them and raise
    ''' _icFoiAtualizado only when the new value differs; Limpar is the only code that writes them
    ''' directly, and it leaves that flag as it was.
    ''' </summary>
    Private _cdAgencia As Integer
    Private _cdAltPreco As Byte
    Private _cdAutomacaoBomba As Integer
    Private _cdBanco As Integer
    ''' <summary>
    ''' Byte, like _cdAltPreco, _cdSisTubulacao and the three _noTipo fields, so values run from 0
    ''' to 255; a larger database value makes the CType conversion in _consultar throw
    ''' OverflowException.
    ''' </summary>
    Private _cdBico As Byte
    Private _cdBomba As Integer
    Private _cdCaixa As Integer
    Private _cdConta As String
    ''' <summary>
    ''' _cdPessoaUsuaria and _cdBico together form the key used by _consultar, _existe, _excluir and
    ''' the checksum read; a zero in either makes _consultar throw and _validar fail.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdSisTubulacao As Byte
    Private _cdVeiculo As String
    Private _deEnderecoLogicoBico As String
    Private _deStatus As String
    Private _dsBico As String
    Private _dsSequenciaLeituraEncerrante As String
    Private _flAlterarPrecoAutomacao As Boolean
    Private _flAutorizarAbastecimento As Boolean
    Private _flBloquearBico As Boolean
    ''' <summary>
    ''' A DateTime cannot hold Nothing, so both Limpar and a NULL column leave DateTime.MinValue
    ''' here, and _objetoEIgual compares that like any other value.
    ''' </summary>
    Private _hrUltimaConferenciaEncerrante As DateTime
    Private _icBaixaAutomatica As Boolean
    Private _icBloqueadoPorFaltaDeCaixa As Boolean
    Private _icSincronizado As Boolean
    Private _nmComputadorBaixaAutomatica As String
    Private _nmIdDocumento As String
    Private _noBomba As Integer
    Private _noChecksumPAF As Integer
    ''' <summary>
    ''' Double fields such as this one are compared with exact equality by their setters and by
    ''' _objetoEIgual, with no tolerance.
    ''' </summary>
    Private _noEncerranteInicial As Double
    ''' <summary>
    ''' _noEncerranteFinal, _qtVenda and _noTanque are cleared by Limpar but are not read by
    ''' _consultar, copied by _clonarObjeto or compared by _objetoEIgual.
    ''' </summary>
    Private _noEncerranteFinal As Double
    Private _qtVenda As Decimal
    Private _noHodometro As Integer
    Private _noMangueira As Integer
    Private _noSequenciaDeEncerrante As Integer
    Private _noTipoControleResponsabilidade As Byte
    Private _noTipoPagamento As Byte
    Private _noTipoVencimento As Byte
    Private _noUltEncerrante As Double
    Private _noUltEncerranteAutomacao As Double
    Private _noUltimoSequencialAutomacaoConferido As Integer
    Private _qtAbaMed As Double
    Private _qtDiferencaEncerranteMecanico As Double
    Private _qtEmitir As Double
    Private _qtLitrosReinicioAutomacao As Integer
    Private _qtReinicioAutomacao As Integer
    Private _txAcrescimo As Decimal
    Private _txDesconto As Decimal
    Private _txDescontoAbastecimento As Decimal
    Private _vlAbastecimento As Decimal
    Private _vlAcrescimo As Decimal
    Private _vlDesconto As Decimal
    ''' <summary>
    ''' _nmProduto is read by _consultar but is neither cloned nor compared, so a change to it alone
    ''' does not make _registroFoiAlterado return True.
    ''' </summary>
    Private _nmProduto As String
    Private _icAtivo As Boolean
    ''' <summary>
    ''' _icExisteQuebraContinuidadeEncerrante and _qtDescontinuidadeAtual are reset by Limpar and
    ''' exposed as properties, but _consultar, _clonarObjeto and _objetoEIgual do not touch them.
    ''' </summary>
    Private _icExisteQuebraContinuidadeEncerrante As Boolean
    Private _qtDescontinuidadeAtual As Integer
    Private _qtDiferenca As Integer
    Private _noTanque As Integer

    ''' <summary>
    ''' Loaded from No_CheckSum by _consultar; when NoEdicaoObjeto is Alterando, _validar compares
    ''' it with the stored value and rejects the save if they differ.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the path taken by _salvar and switches on the checksum check in _validar; Limpar
    ''' does not reset it.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so the checksum, required-field and price rules are all
    ''' skipped.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database handle passed to every DAL call that uses object state; it is set by the
    ''' constructor or DefinirBDados and handed to clones from _clonarObjeto and to the ProdutoBO
    ''' created in _obterProdutoBO.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag: set by any persisted property setter on a real change, cleared only at the end
    ''' of _consultar, and read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' ProdutoBO reused by _obterProdutoBO while its CdPessoaUsuaria and CdProduto match this
    ''' object's; it is set back to Nothing when a load fails.
    ''' </summary>
    Private _ProdutoBO As ProdutoBO

    ''' <summary>
    ''' Friend, so only code in the same assembly can create instances; the handle is only stored
    ''' here and no connection is opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Every persisted property below follows this pattern: the getter returns the backing field,
    ''' and the setter stores the value and raises _icFoiAtualizado only when it differs, so
    ''' assigning an equal value keeps FoiAtualizado False.
    ''' </summary>
    Public Property CdAgencia As Integer
        Get
            Return _cdAgencia
        End Get

        Set(value As Integer)
            If Not _cdAgencia = value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdAltPreco As Byte
        Get
            Return _cdAltPreco
        End Get

        Set(value As Byte)
            If Not _cdAltPreco = value Then
                _cdAltPreco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdAutomacaoBomba As Integer
        Get
            Return _cdAutomacaoBomba
        End Get

        Set(value As Integer)
            If Not _cdAutomacaoBomba = value Then
                _cdAutomacaoBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco As Integer
        Get
            Return _cdBanco
        End Get

        Set(value As Integer)
            If Not _cdBanco = value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBico As Byte
        Get
            Return _cdBico
        End Get

        Set(value As Byte)
            If Not _cdBico = value Then
                _cdBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBomba As Integer
        Get
            Return _cdBomba
        End Get

        Set(value As Integer)
            If Not _cdBomba = value Then
                _cdBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCaixa As Integer
        Get
            Return _cdCaixa
        End Get

        Set(value As Integer)
            If Not _cdCaixa = value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta As String
        Get
            Return _cdConta
        End Get

        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them neither stores the new value nor marks the object changed.
            If Not _cdConta = value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get

        Set(value As Integer)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get

        Set(value As Integer)
            If Not _cdProduto = value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSisTubulacao As Byte
        Get
            Return _cdSisTubulacao
        End Get

        Set(value As Byte)
            If Not _cdSisTubulacao = value Then
                _cdSisTubulacao = value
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

    Public Property DeEnderecoLogicoBico As String
        Get
            Return _deEnderecoLogicoBico
        End Get

        Set(value As String)
            ' Must be non-empty for _validar to pass; under the rule above, Nothing counts as
            ' empty.
            If Not _deEnderecoLogicoBico = value Then
                _deEnderecoLogicoBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DeStatus As String
        Get
            Return _deStatus
        End Get

        Set(value As String)
            If Not _deStatus = value Then
                _deStatus = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsBico As String
        Get
            Return _dsBico
        End Get

        Set(value As String)
            If Not _dsBico = value Then
                _dsBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSequenciaLeituraEncerrante As String
        Get
            Return _dsSequenciaLeituraEncerrante
        End Get

        Set(value As String)
            If Not _dsSequenciaLeituraEncerrante = value Then
                _dsSequenciaLeituraEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlAlterarPrecoAutomacao As Boolean
        Get
            Return _flAlterarPrecoAutomacao
        End Get

        Set(value As Boolean)
            If Not _flAlterarPrecoAutomacao = value Then
                _flAlterarPrecoAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlAutorizarAbastecimento As Boolean
        Get
            Return _flAutorizarAbastecimento
        End Get

        Set(value As Boolean)
            If Not _flAutorizarAbastecimento = value Then
                _flAutorizarAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlBloquearBico As Boolean
        Get
            Return _flBloquearBico
        End Get

        Set(value As Boolean)
            If Not _flBloquearBico = value Then
                _flBloquearBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrUltimaConferenciaEncerrante As DateTime
        Get
            Return _hrUltimaConferenciaEncerrante
        End Get

        Set(value As DateTime)
            If Not _hrUltimaConferenciaEncerrante = value Then
                _hrUltimaConferenciaEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcBaixaAutomatica As Boolean
        Get
            Return _icBaixaAutomatica
        End Get

        Set(value As Boolean)
            If Not _icBaixaAutomatica = value Then
                _icBaixaAutomatica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcBloqueadoPorFaltaDeCaixa As Boolean
        Get
            Return _icBloqueadoPorFaltaDeCaixa
        End Get

        Set(value As Boolean)
            If Not _icBloqueadoPorFaltaDeCaixa = value Then
                _icBloqueadoPorFaltaDeCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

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

    Public Property NmComputadorBaixaAutomatica As String
        Get
            Return _nmComputadorBaixaAutomatica
        End Get

        Set(value As String)
            ' Must be non-empty for _validar to pass, with Nothing counted as empty.
            If Not _nmComputadorBaixaAutomatica = value Then
                _nmComputadorBaixaAutomatica = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmIdDocumento As String
        Get
            Return _nmIdDocumento
        End Get

        Set(value As String)
            If Not _nmIdDocumento = value Then
                _nmIdDocumento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBomba As Integer
        Get
            Return _noBomba
        End Get

        Set(value As Integer)
            If Not _noBomba = value Then
                _noBomba = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A persisted column compared by _objetoEIgual, and separate from NoCheckSum, which drives the
    ''' checksum check in _validar.
    ''' </summary>
    Public Property NoChecksumPAF As Integer
        Get
            Return _noChecksumPAF
        End Get

        Set(value As Integer)
            If Not _noChecksumPAF = value Then
                _noChecksumPAF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncerranteInicial As Double
        Get
            Return _noEncerranteInicial
        End Get

        Set(value As Double)
            If Not _noEncerranteInicial = value Then
                _noEncerranteInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoEncerranteFinal As Double
        Get
            Return _noEncerranteFinal
        End Get

        Set(value As Double)
            If Not _noEncerranteFinal = value Then
                _noEncerranteFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda As Decimal
        Get
            Return _qtVenda
        End Get

        Set(value As Decimal)
            If Not _qtVenda = value Then
                _qtVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoHodometro As Integer
        Get
            Return _noHodometro
        End Get

        Set(value As Integer)
            If Not _noHodometro = value Then
                _noHodometro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMangueira As Integer
        Get
            Return _noMangueira
        End Get

        Set(value As Integer)
            If Not _noMangueira = value Then
                _noMangueira = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequenciaDeEncerrante As Integer
        Get
            Return _noSequenciaDeEncerrante
        End Get

        Set(value As Integer)
            If Not _noSequenciaDeEncerrante = value Then
                _noSequenciaDeEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must be non-zero for _validar to pass.
    ''' </summary>
    Public Property NoTipoControleResponsabilidade As Byte
        Get
            Return _noTipoControleResponsabilidade
        End Get

        Set(value As Byte)
            If Not _noTipoControleResponsabilidade = value Then
                _noTipoControleResponsabilidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoPagamento As Byte
        Get
            Return _noTipoPagamento
        End Get

        Set(value As Byte)
            If Not _noTipoPagamento = value Then
                _noTipoPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoVencimento As Byte
        Get
            Return _noTipoVencimento
        End Get

        Set(value As Byte)
            If Not _noTipoVencimento = value Then
                _noTipoVencimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltEncerrante As Double
        Get
            Return _noUltEncerrante
        End Get

        Set(value As Double)
            If Not _noUltEncerrante = value Then
                _noUltEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltEncerranteAutomacao As Double
        Get
            Return _noUltEncerranteAutomacao
        End Get

        Set(value As Double)
            If Not _noUltEncerranteAutomacao = value Then
                _noUltEncerranteAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoUltimoSequencialAutomacaoConferido As Integer
        Get
            Return _noUltimoSequencialAutomacaoConferido
        End Get

        Set(value As Integer)
            If Not _noUltimoSequencialAutomacaoConferido = value Then
                _noUltimoSequencialAutomacaoConferido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAbaMed As Double
        Get
            Return _qtAbaMed
        End Get

        Set(value As Double)
            If Not _qtAbaMed = value Then
                _qtAbaMed = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDiferencaEncerranteMecanico As Double
        Get
            Return _qtDiferencaEncerranteMecanico
        End Get

        Set(value As Double)
            If Not _qtDiferencaEncerranteMecanico = value Then
                _qtDiferencaEncerranteMecanico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEmitir As Double
        Get
            Return _qtEmitir
        End Get

        Set(value As Double)
            If Not _qtEmitir = value Then
                _qtEmitir = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtLitrosReinicioAutomacao As Integer
        Get
            Return _qtLitrosReinicioAutomacao
        End Get

        Set(value As Integer)
            If Not _qtLitrosReinicioAutomacao = value Then
                _qtLitrosReinicioAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtReinicioAutomacao As Integer
        Get
            Return _qtReinicioAutomacao
        End Get

        Set(value As Integer)
            If Not _qtReinicioAutomacao = value Then
                _qtReinicioAutomacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property TxAcrescimo As Decimal
        Get
            Return _txAcrescimo
        End Get

        Set(value As Decimal)
            If Not _txAcrescimo = value Then
                _txAcrescimo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Treated by _validar as a percentage: any non-zero value is checked so that VlPreco of the
    ''' ProdutoBO, minus that share of it, stays above zero.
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

    Public Property TxDescontoAbastecimento As Decimal
        Get
            Return _txDescontoAbastecimento
        End Get

        Set(value As Decimal)
            If Not _txDescontoAbastecimento = value Then
                _txDescontoAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlAbastecimento As Decimal
        Get
            Return _vlAbastecimento
        End Get

        Set(value As Decimal)
            If Not _vlAbastecimento = value Then
                _vlAbastecimento = value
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
    ''' Compared in _validar against VlPreco of the ProdutoBO and must stay strictly below it.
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

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get

        Set(value As String)
            If Not _nmProduto = value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAtivo As Boolean
        Get
            Return _icAtivo
        End Get

        Set(value As Boolean)
            If Not _icAtivo = value Then
                _icAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcExisteQuebraContinuidadeEncerrante As Boolean
        Get
            Return _icExisteQuebraContinuidadeEncerrante
        End Get

        Set(value As Boolean)
            If Not _icExisteQuebraContinuidadeEncerrante = value Then
                _icExisteQuebraContinuidadeEncerrante = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDescontinuidadeAtual As Integer
        Get
            Return _qtDescontinuidadeAtual
        End Get

        Set(value As Integer)
            If Not _qtDescontinuidadeAtual = value Then
                _qtDescontinuidadeAtual = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDiferenca As Integer
        Get
            Return _qtDiferenca
        End Get

        Set(value As Integer)
            If Not _qtDiferenca = value Then
                _qtDiferenca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoTanque As Integer
        Get
            Return _noTanque
        End Get

        Set(value As Integer)
            If Not _noTanque = value Then
                _noTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the persisted properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando set their
    ''' fields without touching _icFoiAtualizado, so changing them never makes FoiAtualizado True.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; after construction, DefinirBDados is the only way to replace the handle.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ''' <summary>
    ''' Writes the backing fields directly, so _icFoiAtualizado keeps its current value;
    ''' NoEdicaoObjeto, IcSincronizando, BDados and the cached ProdutoBO are left as they are.
    ''' Strings become String.Empty rather than Nothing.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = 0
        _cdAltPreco = 0
        _cdAutomacaoBomba = 0
        _cdBanco = 0
        _cdBico = 0
        _cdBomba = 0
        _cdCaixa = 0
        _cdConta = String.Empty
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _cdSisTubulacao = 0
        _cdVeiculo = String.Empty
        _deEnderecoLogicoBico = String.Empty
        _deStatus = String.Empty
        _dsBico = String.Empty
        _dsSequenciaLeituraEncerrante = String.Empty
        _flAlterarPrecoAutomacao = False
        _flAutorizarAbastecimento = False
        _flBloquearBico = False
        ' Nothing gives DateTime.MinValue for a DateTime field, and 0 for the Double and Decimal
        ' fields below.
        _hrUltimaConferenciaEncerrante = Nothing
        _icBaixaAutomatica = False
        _icBloqueadoPorFaltaDeCaixa = False
        _icSincronizado = False
        _nmComputadorBaixaAutomatica = String.Empty
        _nmIdDocumento = String.Empty
        _noBomba = 0
        _noChecksumPAF = 0
        _noEncerranteInicial = Nothing
        _noHodometro = 0
        _noMangueira = 0
        _noSequenciaDeEncerrante = 0
        _noTipoControleResponsabilidade = 0
        _noTipoPagamento = 0
        _noTipoVencimento = 0
        _noUltEncerrante = Nothing
        _noUltEncerranteAutomacao = Nothing
        _noUltimoSequencialAutomacaoConferido = 0
        _qtAbaMed = Nothing
        _qtDiferenca = 0
        _qtDiferencaEncerranteMecanico = Nothing
        _qtEmitir = Nothing
        _qtLitrosReinicioAutomacao = 0
        _qtReinicioAutomacao = 0
        _txAcrescimo = Nothing
        _txDesconto = Nothing
        _txDescontoAbastecimento = Nothing
        _vlAbastecimento = Nothing
        _vlAcrescimo = Nothing
        _vlDesconto = Nothing
        _nmProduto = String.Empty
        _icAtivo = False
        _icExisteQuebraContinuidadeEncerrante = False
        _qtDescontinuidadeAtual = 0
        _qtDiferenca = 0
        _noEncerranteFinal = Nothing
        _qtVenda = Nothing
        _noTanque = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any persisted setter has changed a value since the object was created or last
    ''' loaded by _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle used by later DAL calls; a ProdutoBO already cached in _ProdutoBO was
    ''' created with the earlier handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row keyed by CdBico and CdPessoaUsuaria through the property setters, then clears
    ''' the change flag so the loaded state counts as unchanged. Both keys must be non-zero before
    ''' any database access.
    ''' </summary>
    Friend Sub _consultar()
        If CdBico = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Bico, não foi informado o código para pesquisa")
        End If

        ' A new DAL instance is requested from FabricaDeDados on each call, here and in the other
        ' methods.
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL()
        Dim Leitor As Common.DbDataReader = Nothing

        Try
            ' Only CdBico and CdPessoaUsuaria come from this object; the remaining arguments are
            ' fixed values passed to the DAL query.
            Leitor = MyDal._consultar(BDados, CdBico, CdPessoaUsuaria, 0, "", 0, -1)
            ' Only the first row is read. When no row comes back, every property keeps its
            ' previous value, yet the change flag is still cleared below.
            If Leitor.Read Then
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Agencia") Is DBNull.Value Then
                    ' Every column follows the same rule: a database NULL becomes 0 for numeric
                    ' fields, String.Empty for strings and False for flags, so NULL and zero
                    ' cannot be told apart afterwards.
                    CdAgencia = CType(Leitor.Item("Cd_Agencia"), Integer)
                Else
                    CdAgencia = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_AltPreco") Is DBNull.Value Then
                    CdAltPreco = CType(Leitor.Item("Cd_AltPreco"), Byte)
                Else
                    CdAltPreco = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_AutomacaoBomba") Is DBNull.Value Then
                    CdAutomacaoBomba = CType(Leitor.Item("Cd_AutomacaoBomba"), Integer)
                Else
                    CdAutomacaoBomba = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Banco") Is DBNull.Value Then
                    CdBanco = CType(Leitor.Item("Cd_Banco"), Integer)
                Else
                    CdBanco = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Bico") Is DBNull.Value Then
                    ' CType to Byte throws OverflowException for values above 255; the exception
                    ' reaches the caller after the reader is closed in Finally.
                    CdBico = CType(Leitor.Item("Cd_Bico"), Byte)
                Else
                    CdBico = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Bomba") Is DBNull.Value Then
                    CdBomba = CType(Leitor.Item("Cd_Bomba"), Integer)
                Else
                    CdBomba = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Caixa") Is DBNull.Value Then
                    CdCaixa = CType(Leitor.Item("Cd_Caixa"), Integer)
                Else
                    CdCaixa = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Conta") Is DBNull.Value Then
                    CdConta = CType(Leitor.Item("Cd_Conta"), String)
                Else
                    CdConta = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CType(Leitor.Item("Cd_PessoaUsuaria"), Integer)
                Else
                    CdPessoaUsuaria = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Produto") Is DBNull.Value Then
                    CdProduto = CType(Leitor.Item("Cd_Produto"), Integer)
                Else
                    CdProduto = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_SisTubulacao") Is DBNull.Value Then
                    CdSisTubulacao = CType(Leitor.Item("Cd_SisTubulacao"), Byte)
                Else
                    CdSisTubulacao = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Cd_Veiculo") Is DBNull.Value Then
                    CdVeiculo = CType(Leitor.Item("Cd_Veiculo"), String)
                Else
                    CdVeiculo = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("De_EnderecoLogicoBico") Is DBNull.Value Then
                    DeEnderecoLogicoBico = CType(Leitor.Item("De_EnderecoLogicoBico"), String)
                Else
                    DeEnderecoLogicoBico = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("De_Status") Is DBNull.Value Then
                    DeStatus = CType(Leitor.Item("De_Status"), String)
                Else
                    DeStatus = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Ds_Bico") Is DBNull.Value Then
                    DsBico = CType(Leitor.Item("Ds_Bico"), String)
                Else
                    DsBico = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Ds_SequenciaLeituraEncerrante") Is DBNull.Value Then
                    DsSequenciaLeituraEncerrante = CType(Leitor.Item("Ds_SequenciaLeituraEncerrante"), String)
                Else
                    DsSequenciaLeituraEncerrante = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Fl_AlterarPrecoAutomacao") Is DBNull.Value Then
                    FlAlterarPrecoAutomacao = CType(Leitor.Item("Fl_AlterarPrecoAutomacao"), Boolean)
                Else
                    FlAlterarPrecoAutomacao = False
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Fl_AutorizarAbastecimento") Is DBNull.Value Then
                    FlAutorizarAbastecimento = CType(Leitor.Item("Fl_AutorizarAbastecimento"), Boolean)
                Else
                    FlAutorizarAbastecimento = False
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Fl_BloquearBico") Is DBNull.Value Then
                    FlBloquearBico = CType(Leitor.Item("Fl_BloquearBico"), Boolean)
                Else
                    FlBloquearBico = False
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Hr_UltimaConferenciaEncerrante") Is DBNull.Value Then
                    ' A NULL timestamp becomes DateTime.MinValue, because Nothing cannot be stored
                    ' in a DateTime.
                    HrUltimaConferenciaEncerrante = CType(Leitor.Item("Hr_UltimaConferenciaEncerrante"), DateTime)
                Else
                    HrUltimaConferenciaEncerrante = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Ic_BaixaAutomatica") Is DBNull.Value Then
                    IcBaixaAutomatica = CType(Leitor.Item("Ic_BaixaAutomatica"), Boolean)
                Else
                    IcBaixaAutomatica = False
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Ic_BloqueadoPorFaltaDeCaixa") Is DBNull.Value Then
                    IcBloqueadoPorFaltaDeCaixa = CType(Leitor.Item("Ic_BloqueadoPorFaltaDeCaixa"), Boolean)
                Else
                    IcBloqueadoPorFaltaDeCaixa = False
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CType(Leitor.Item("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = False
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Nm_ComputadorBaixaAutomatica") Is DBNull.Value Then
                    NmComputadorBaixaAutomatica = CType(Leitor.Item("Nm_ComputadorBaixaAutomatica"), String)
                Else
                    NmComputadorBaixaAutomatica = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Nm_IdDocumento") Is DBNull.Value Then
                    NmIdDocumento = CType(Leitor.Item("Nm_IdDocumento"), String)
                Else
                    NmIdDocumento = String.Empty
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_Bomba") Is DBNull.Value Then
                    NoBomba = CType(Leitor.Item("No_Bomba"), Integer)
                Else
                    NoBomba = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_ChecksumPAF") Is DBNull.Value Then
                    NoChecksumPAF = CType(Leitor.Item("No_ChecksumPAF"), Integer)
                Else
                    NoChecksumPAF = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_EncerranteInicial") Is DBNull.Value Then
                    NoEncerranteInicial = CType(Leitor.Item("No_EncerranteInicial"), Double)
                Else
                    NoEncerranteInicial = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_Hodometro") Is DBNull.Value Then
                    NoHodometro = CType(Leitor.Item("No_Hodometro"), Integer)
                Else
                    NoHodometro = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_Mangueira") Is DBNull.Value Then
                    NoMangueira = CType(Leitor.Item("No_Mangueira"), Integer)
                Else
                    NoMangueira = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_SequenciaDeEncerrante") Is DBNull.Value Then
                    NoSequenciaDeEncerrante = CType(Leitor.Item("No_SequenciaDeEncerrante"), Integer)
                Else
                    NoSequenciaDeEncerrante = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_TipoControleResponsabilidade") Is DBNull.Value Then
                    NoTipoControleResponsabilidade = CType(Leitor.Item("No_TipoControleResponsabilidade"), Byte)
                Else
                    NoTipoControleResponsabilidade = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_TipoPagamento") Is DBNull.Value Then
                    NoTipoPagamento = CType(Leitor.Item("No_TipoPagamento"), Byte)
                Else
                    NoTipoPagamento = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_TipoVencimento") Is DBNull.Value Then
                    NoTipoVencimento = CType(Leitor.Item("No_TipoVencimento"), Byte)
                Else
                    NoTipoVencimento = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_UltEncerrante") Is DBNull.Value Then
                    NoUltEncerrante = CType(Leitor.Item("No_UltEncerrante"), Double)
                Else
                    NoUltEncerrante = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_UltEncerranteAutomacao") Is DBNull.Value Then
                    NoUltEncerranteAutomacao = CType(Leitor.Item("No_UltEncerranteAutomacao"), Double)
                Else
                    NoUltEncerranteAutomacao = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("No_UltimoSequencialAutomacaoConferido") Is DBNull.Value Then
                    NoUltimoSequencialAutomacaoConferido = CType(Leitor.Item("No_UltimoSequencialAutomacaoConferido"), Integer)
                Else
                    NoUltimoSequencialAutomacaoConferido = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Qt_AbaMed") Is DBNull.Value Then
                    QtAbaMed = CType(Leitor.Item("Qt_AbaMed"), Double)
                Else
                    QtAbaMed = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Qt_Diferenca") Is DBNull.Value Then
                    QtDiferenca = CType(Leitor.Item("Qt_Diferenca"), Integer)
                Else
                    QtDiferenca = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Qt_DiferencaEncerranteMecanico") Is DBNull.Value Then
                    QtDiferencaEncerranteMecanico = CType(Leitor.Item("Qt_DiferencaEncerranteMecanico"), Double)
                Else
                    QtDiferencaEncerranteMecanico = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Qt_Emitir") Is DBNull.Value Then
                    QtEmitir = CType(Leitor.Item("Qt_Emitir"), Double)
                Else
                    QtEmitir = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Qt_LitrosReinicioAutomacao") Is DBNull.Value Then
                    QtLitrosReinicioAutomacao = CType(Leitor.Item("Qt_LitrosReinicioAutomacao"), Integer)
                Else
                    QtLitrosReinicioAutomacao = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Qt_ReinicioAutomacao") Is DBNull.Value Then
                    QtReinicioAutomacao = CType(Leitor.Item("Qt_ReinicioAutomacao"), Integer)
                Else
                    QtReinicioAutomacao = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Tx_Acrescimo") Is DBNull.Value Then
                    TxAcrescimo = CType(Leitor.Item("Tx_Acrescimo"), Decimal)
                Else
                    TxAcrescimo = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Tx_Desconto") Is DBNull.Value Then
                    TxDesconto = CType(Leitor.Item("Tx_Desconto"), Decimal)
                Else
                    TxDesconto = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Tx_DescontoAbastecimento") Is DBNull.Value Then
                    TxDescontoAbastecimento = CType(Leitor.Item("Tx_DescontoAbastecimento"), Decimal)
                Else
                    TxDescontoAbastecimento = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Vl_Abastecimento") Is DBNull.Value Then
                    VlAbastecimento = CType(Leitor.Item("Vl_Abastecimento"), Decimal)
                Else
                    VlAbastecimento = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Vl_Acrescimo") Is DBNull.Value Then
                    VlAcrescimo = CType(Leitor.Item("Vl_Acrescimo"), Decimal)
                Else
                    VlAcrescimo = Nothing
                End If
                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Vl_Desconto") Is DBNull.Value Then
                    VlDesconto = CType(Leitor.Item("Vl_Desconto"), Decimal)
                Else
                    VlDesconto = Nothing
                End If

                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Nm_Produto") Is DBNull.Value Then
                    NmProduto = CType(Leitor.Item("Nm_Produto"), String)
                Else
                    NmProduto = String.Empty
                End If

                'Verifica se vira a valor NULL do banco de dados
                If Not Leitor.Item("Ic_Ativo") Is DBNull.Value Then
                    IcAtivo = CType(Leitor.Item("Ic_Ativo"), Boolean)
                Else
                    ' Nothing assigned to a Boolean is False, the same outcome as the other NULL
                    ' flags.
                    IcAtivo = Nothing
                End If

                ' NoCheckSum is kept for the comparison in _validar; its setter does not raise the
                ' change flag.
                If Not Leitor.Item("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CType(Leitor.Item("No_CheckSum"), Integer)
                Else
                    NoCheckSum = 0
                End If
            End If
            ' Needed because every setter call above raised _icFoiAtualizado; clearing it makes
            ' FoiAtualizado report only edits made after this load. It also runs when no row was
            ' found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Leitor is still Nothing when the DAL call itself threw, hence the guard; otherwise
            ' the reader is closed on success and on failure alike.
            If Leitor IsNot Nothing Then
                Leitor.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Chooses between insert and update: Incluindo forces _incluir, Alterando forces _alterar, and
    ''' any other state asks the DAL whether the key already exists. Exceptions from validation or
    ''' from the DAL reach the caller.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                ' Here NoEdicaoObjeto is neither Incluindo nor Alterando, so _validar skips its
                ' checksum comparison even when the row exists and _alterar is taken.
                Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
                If MyDal._existe(BDados, CdBico, CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
            ' _validar can throw ErroValidacaoException, or an Exception from _obterProdutoBO, and
            ' in either case MyDal._incluir is never reached.
            Me._validar()
            MyDal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes only when a fresh reload of the stored row differs from this object,
    ''' so a save with no change in the compared fields makes no DAL write.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
            ' This is a further database read, through a clone, after _validar may already have
            ' read the checksum and the ProdutoBO.
            If Me._registroFoiAlterado Then
                MyDal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' No key check here: whatever CdBico and CdPessoaUsuaria hold, zero included, is passed to the
    ''' DAL.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
            MyDal._excluir(BDados, CdBico, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports a change when the stored row differs from this object. Example: CdCaixa 7 in memory
    ''' and 5 in the database gives True. When no stored row exists, the copy keeps the cloned
    ''' values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' Cloning first gives the reload an object with the same CdBico and CdPessoaUsuaria
        ' without overwriting this object's own fields.
        Dim BicoAntigo As BicoBO = _clonarObjeto()
        BicoAntigo._consultar()
        Return Not Me._objetoEIgual(BicoAntigo)
    End Function

    ''' <summary>
    ''' Copies the persisted fields through the setters into a new BicoBO. NoCheckSum,
    ''' NoEdicaoObjeto, IcSincronizando, NmProduto, NoEncerranteFinal, QtVenda, NoTanque,
    ''' IcExisteQuebraContinuidadeEncerrante and QtDescontinuidadeAtual are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As BicoBO
        ' The new object gets this BDados, so the reload in _registroFoiAlterado runs on the same
        ' handle.
        Dim RBico As New BicoBO(BDados)
        With RBico
            .CdAgencia = CdAgencia
            .CdAltPreco = CdAltPreco
            .CdAutomacaoBomba = CdAutomacaoBomba
            .CdBanco = CdBanco
            .CdBico = CdBico
            .CdBomba = CdBomba
            .CdCaixa = CdCaixa
            .CdConta = CdConta
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdSisTubulacao = CdSisTubulacao
            .CdVeiculo = CdVeiculo
            .DeEnderecoLogicoBico = DeEnderecoLogicoBico
            .DeStatus = DeStatus
            .DsBico = DsBico
            .DsSequenciaLeituraEncerrante = DsSequenciaLeituraEncerrante
            .FlAlterarPrecoAutomacao = FlAlterarPrecoAutomacao
            .FlAutorizarAbastecimento = FlAutorizarAbastecimento
            .FlBloquearBico = FlBloquearBico
            .HrUltimaConferenciaEncerrante = HrUltimaConferenciaEncerrante
            .IcBaixaAutomatica = IcBaixaAutomatica
            .IcBloqueadoPorFaltaDeCaixa = IcBloqueadoPorFaltaDeCaixa
            .IcSincronizado = IcSincronizado
            .NmComputadorBaixaAutomatica = NmComputadorBaixaAutomatica
            .NmIdDocumento = NmIdDocumento
            .NoBomba = NoBomba
            .NoChecksumPAF = NoChecksumPAF
            .NoEncerranteInicial = NoEncerranteInicial
            .NoHodometro = NoHodometro
            .NoMangueira = NoMangueira
            .NoSequenciaDeEncerrante = NoSequenciaDeEncerrante
            .NoTipoControleResponsabilidade = NoTipoControleResponsabilidade
            .NoTipoPagamento = NoTipoPagamento
            .NoTipoVencimento = NoTipoVencimento
            .NoUltEncerrante = NoUltEncerrante
            .NoUltEncerranteAutomacao = NoUltEncerranteAutomacao
            .NoUltimoSequencialAutomacaoConferido = NoUltimoSequencialAutomacaoConferido
            .QtAbaMed = QtAbaMed
            .QtDiferenca = QtDiferenca
            .QtDiferencaEncerranteMecanico = QtDiferencaEncerranteMecanico
            .QtEmitir = QtEmitir
            .QtLitrosReinicioAutomacao = QtLitrosReinicioAutomacao
            .QtReinicioAutomacao = QtReinicioAutomacao
            .TxAcrescimo = TxAcrescimo
            .TxDesconto = TxDesconto
            .TxDescontoAbastecimento = TxDescontoAbastecimento
            .VlAbastecimento = VlAbastecimento
            .VlAcrescimo = VlAcrescimo
            .VlDesconto = VlDesconto
            .IcAtivo = IcAtivo
        End With
        Return RBico
    End Function

    ''' <summary>
    ''' Returns False at the first field that differs and True when all of them match; it checks
    ''' exactly the fields that _clonarObjeto copies.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal BicoBO As BicoBO) As Boolean
        With BicoBO
            If .CdAgencia <> CdAgencia Then
                Return False
            End If
            If .CdAltPreco <> CdAltPreco Then
                Return False
            End If
            If .CdAutomacaoBomba <> CdAutomacaoBomba Then
                Return False
            End If
            If .CdBanco <> CdBanco Then
                Return False
            End If
            If .CdBico <> CdBico Then
                Return False
            End If
            If .CdBomba <> CdBomba Then
                Return False
            End If
            If .CdCaixa <> CdCaixa Then
                Return False
            End If
            ' String comparisons here count Nothing and String.Empty as equal.
            If .CdConta <> CdConta Then
                Return False
            End If
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            End If
            If .CdProduto <> CdProduto Then
                Return False
            End If
            If .CdSisTubulacao <> CdSisTubulacao Then
                Return False
            End If
            If .CdVeiculo <> CdVeiculo Then
                Return False
            End If
            If .DeEnderecoLogicoBico <> DeEnderecoLogicoBico Then
                Return False
            End If
            If .DeStatus <> DeStatus Then
                Return False
            End If
            If .DsBico <> DsBico Then
                Return False
            End If
            If .DsSequenciaLeituraEncerrante <> DsSequenciaLeituraEncerrante Then
                Return False
            End If
            If .FlAlterarPrecoAutomacao <> FlAlterarPrecoAutomacao Then
                Return False
            End If
            If .FlAutorizarAbastecimento <> FlAutorizarAbastecimento Then
                Return False
            End If
            If .FlBloquearBico <> FlBloquearBico Then
                Return False
            End If
            ' DateTime values compare exactly, down to the tick.
            If .HrUltimaConferenciaEncerrante <> HrUltimaConferenciaEncerrante Then
                Return False
            End If
            If .IcBaixaAutomatica <> IcBaixaAutomatica Then
                Return False
            End If
            If .IcBloqueadoPorFaltaDeCaixa <> IcBloqueadoPorFaltaDeCaixa Then
                Return False
            End If
            If .IcSincronizado <> IcSincronizado Then
                Return False
            End If
            If .NmComputadorBaixaAutomatica <> NmComputadorBaixaAutomatica Then
                Return False
            End If
            If .NmIdDocumento <> NmIdDocumento Then
                Return False
            End If
            If .NoBomba <> NoBomba Then
                Return False
            End If
            If .NoChecksumPAF <> NoChecksumPAF Then
                Return False
            End If
            ' Double fields compare with exact equality, with no tolerance.
            If .NoEncerranteInicial <> NoEncerranteInicial Then
                Return False
            End If
            If .NoHodometro <> NoHodometro Then
                Return False
            End If
            If .NoMangueira <> NoMangueira Then
                Return False
            End If
            If .NoSequenciaDeEncerrante <> NoSequenciaDeEncerrante Then
                Return False
            End If
            If .NoTipoControleResponsabilidade <> NoTipoControleResponsabilidade Then
                Return False
            End If
            If .NoTipoPagamento <> NoTipoPagamento Then
                Return False
            End If
            If .NoTipoVencimento <> NoTipoVencimento Then
                Return False
            End If
            If .NoUltEncerrante <> NoUltEncerrante Then
                Return False
            End If
            If .NoUltEncerranteAutomacao <> NoUltEncerranteAutomacao Then
                Return False
            End If
            If .NoUltimoSequencialAutomacaoConferido <> NoUltimoSequencialAutomacaoConferido Then
                Return False
            End If
            If .QtAbaMed <> QtAbaMed Then
                Return False
            End If
            If .QtDiferenca <> QtDiferenca Then
                Return False
            End If
            If .QtDiferencaEncerranteMecanico <> QtDiferencaEncerranteMecanico Then
                Return False
            End If
            If .QtEmitir <> QtEmitir Then
                Return False
            End If
            If .QtLitrosReinicioAutomacao <> QtLitrosReinicioAutomacao Then
                Return False
            End If
            If .QtReinicioAutomacao <> QtReinicioAutomacao Then
                Return False
            End If
            If .TxAcrescimo <> TxAcrescimo Then
                Return False
            End If
            If .TxDesconto <> TxDesconto Then
                Return False
            End If
            If .TxDescontoAbastecimento <> TxDescontoAbastecimento Then
                Return False
            End If
            If .VlAbastecimento <> VlAbastecimento Then
                Return False
            End If
            If .VlAcrescimo <> VlAcrescimo Then
                Return False
            End If
            If .VlDesconto <> VlDesconto Then
                Return False
            End If

            ' IcAtivo is the last field compared; a field added to the class takes part in change
            ' detection only if it is added both here and in _clonarObjeto.
            If .IcAtivo <> IcAtivo Then
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Asks the given DAL for an identifier using only this object's BDados; no Bico key is passed.
    ''' </summary>
    Private Function _consultarIdentificadorBico(ByRef dal As IBicoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Opens the connection, returns the cached or freshly loaded ProdutoBO, and closes the
    ''' connection in Finally, whether the cache was hit or the load failed.
    ''' </summary>
    Public Function ProdutoBO(Optional IcRefresh As Boolean = False) As ProdutoBO
        Try
            BDados.AbrirConexao()
            Return _obterProdutoBO(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Lazily creates _ProdutoBO, returns it untouched when IcRefresh is False and its keys already
    ''' match, and otherwise sets the keys and reloads it. Unlike ProdutoBO, it opens no connection
    ''' itself.
    ''' </summary>
    Friend Function _obterProdutoBO(Optional IcRefresh As Boolean = False) As ProdutoBO
        If _ProdutoBO Is Nothing Then
            _ProdutoBO = New ProdutoBO(BDados)
        End If
        ' Both CdPessoaUsuaria and CdProduto must be non-zero, and the message lists the ones that
        ' are missing. Example: both zero gives "CdPessoaUsuaria ;CdProduto", and only CdProduto
        ' zero gives " CdProduto".
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = 0 Then
            Dim MsgValidacao As String = String.Empty
            If Me.CdPessoaUsuaria = 0 Then
                MsgValidacao = "CdPessoaUsuaria"
            End If
            If Me.CdProduto = 0 Then
                If MsgValidacao = String.Empty Then
                    MsgValidacao = " CdProduto"
                Else
                    MsgValidacao = MsgValidacao & " ;CdProduto"
                End If
            End If
            ' Thrown before the cache is checked or the database is read, so the existing
            ' _ProdutoBO stays as it was.
            Throw New Exception(" 'No Bico' quando foi pesquisar produto não foi informado o código " & MsgValidacao)
        End If

        ' On a cache hit no query runs. In _validar the first call loads the ProdutoBO, and the
        ' later calls reuse it as long as its loaded keys still match.
        If IcRefresh = False Then
            If Me.CdPessoaUsuaria = _ProdutoBO.CdPessoaUsuaria And
            Me.CdProduto = _ProdutoBO.CdProduto Then
                Return _ProdutoBO
            End If
        End If

        ' The keys are set before the reload so the cache test above matches on the next call.
        Try
            With _ProdutoBO
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdProduto = Me.CdProduto
                ._consultar()
            End With
        Catch ex As Exception
            ' Dropping the cache on failure makes the next call build a new ProdutoBO instead of
            ' reusing this instance.
            _ProdutoBO = Nothing
            Throw ex
        End Try
        Return _ProdutoBO
    End Function

#Region "Validação do objeto"

    ''' <summary>
    ''' Collects every rule failure into one list and throws a single ErroValidacaoException naming
    ''' the CdBico, so a caller sees all required-field and price problems at once.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IBicoDAL = BriviLio.Valor.FabricaDeDados.FabricarBicoDAL()

        Dim ExceptionVO As New List(Of ExceptionValidacaoVO)
        Dim IcExisteErro As Boolean = False

        'Caso o mesmo esta sincronizando não efetuar verificações
        If (IcSincronizando = True) Then
            Exit Sub
        End If

        ' Only for updates: the stored checksum is read fresh with the current keys and must equal
        ' the NoCheckSum loaded by _consultar. Example: loaded 12 and stored 13 adds an error
        ' asking for a new query first.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            Dim NoCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdBico, CdPessoaUsuaria)
            If NoCheckSumAtual <> NoCheckSum Then
                ExceptionVO.Add(New ExceptionValidacaoVO("CdAbastecimento",
                                                         "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                IcExisteErro = True
            End If

        End If

        ' Required fields: a zero CdPessoaUsuaria, CdBico, CdProduto or
        ' NoTipoControleResponsabilidade, or an empty DeEnderecoLogicoBico or
        ' NmComputadorBaixaAutomatica, each adds one entry, and the remaining checks still run.
        If Me.CdPessoaUsuaria = 0 Then
            ExceptionVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria",
                                                     "Obrigatório CdPessoaUsuaria na tabela Bico"))
            IcExisteErro = True
        End If
        If Me.CdBico = 0 Then
            ExceptionVO.Add(New ExceptionValidacaoVO("CdBico", "Obrigatório CdBico na tabela Bico"))
            IcExisteErro = True
        End If
        If Me.DeEnderecoLogicoBico = String.Empty Then
            ExceptionVO.Add(New ExceptionValidacaoVO("DeEnderecoLogicoBico",
                                                     "Obrigatório " & " DeEnderecoLogicoBico na tabela Bico"))
            IcExisteErro = True
        End If
        If Me.CdProduto = 0 Then
            ExceptionVO.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório CdProduto na tabela Bico"))
            IcExisteErro = True
        End If
        If Me.NoTipoControleResponsabilidade = 0 Then
            ExceptionVO.Add(New ExceptionValidacaoVO("NoTipoControleResponsabilidade",
                                                     "Obrigatório NoTipoControleResponsabilidade na tabela Bico"))
            IcExisteErro = True
        End If
        If Me.NmComputadorBaixaAutomatica = String.Empty Then
            ExceptionVO.Add(New ExceptionValidacaoVO("NmComputadorBaixaAutomatica",
                                                     "Obrigatório informar o computador para baixa automática"))
            IcExisteErro = True
        End If

        ' Needs the ProdutoBO, so a zero CdPessoaUsuaria or CdProduto makes _obterProdutoBO throw
        ' its own Exception here and the entries gathered above are never raised. Example:
        ' VlDesconto 5.00 against VlPreco 4.99 fails, and VlDesconto 0 against VlPreco 0 also
        ' fails, since 0 >= 0.
        If CDbl(Me.VlDesconto) >= Me._obterProdutoBO.VlPreco Then
            ExceptionVO.Add(New ExceptionValidacaoVO("VlDesconto",
                                                     "O valor do desconto devera ser menor que o preço de tabela"))
            IcExisteErro = True

        End If

        ' TxDesconto is a percentage. Example: VlPreco 5.00 with TxDesconto 20 gives 5.00 - 1.00 =
        ' 4.00 and is accepted; 100 gives 0 and 150 gives -2.50, both rejected. With VlPreco 0 any
        ' non-zero rate gives 0 and is rejected.
        If Me.TxDesconto <> 0D Then
            Dim PrecoDeVenda As Decimal =
                New Decimal(Me._obterProdutoBO.VlPreco) -
                Decimal.Multiply(New Decimal(Me._obterProdutoBO.VlPreco), (Me.TxDesconto/100D))

            If PrecoDeVenda <= 0D Then
                ExceptionVO.Add(New ExceptionValidacaoVO("TxDesconto",
                                                         "Não é permitido conceder desconto igual ou maior que 100% no preço de venda"))
                IcExisteErro = True
            End If
        End If


        ' Thrown only after every rule has run, with the whole list attached and no inner
        ' exception.
        If IcExisteErro = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Bico {0}", Me.CdBico.ToString),
                                             Nothing, ExceptionVO)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Returns the DAL result directly; the DAL takes CdPessoaUsuaria before CdBico here, the
    ''' reverse of the order used for _consultar, _existe and _excluir.
    ''' </summary>
    Friend Function _atribuirSequenciaDeEncerranteAoBico() As Integer
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._atribuirSequenciaDeEncerranteAoBico(BDados, CdPessoaUsuaria, CdBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The parameters shadow the properties with the same names, so the lookup uses the arguments
    ''' rather than this object's state, and no zero check is made.
    ''' </summary>
    Friend Function _consultarStatusDoBicoNoBanco(ByVal CdPessoaUsuaria As Integer,
                                                  ByVal CdBico As Integer) As String

        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._consultarStatusDoBicoNoBanco(BDados, CdPessoaUsuaria, CdBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Obtêm o nivel de preço do bico
    ''' </summary>
    ''' <param name="BDados">Objeto Bancos de Dados</param>
    ''' <returns>Informação do nivel de preço</returns>
    ''' <remarks></remarks>
    Public Function ObterNivelDePreco(ByRef BDados As BancoDeDados) As Integer
        ' The keys come from this object, while the connection comes from the BDados argument,
        ' which shadows the BDados property; a zero in either key throws before the DAL is
        ' reached.
        If Me.CdPessoaUsuaria = 0 Or Me.CdBico = 0 Then
            Throw New Exception("Erro ao oberter o Nivel de preço, empresa usuário ou bico esta com 0")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._obterNivelDePreco(BDados, Me.CdPessoaUsuaria, Me.CdBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Obtêm o preço do bico
    ''' </summary>
    ''' <param name="BDados">Objeto de dados</param>
    ''' <returns>Informação sobre o preço</returns>
    ''' <remarks></remarks>
    Public Function ObterPreco(ByRef BDados As BancoDeDados) As Decimal
        ' Same pattern as ObterNivelDePreco: keys from this object, connection from the argument,
        ' and a zero key throws before the DAL is called.
        If Me.CdPessoaUsuaria = 0 Or Me.CdBico = 0 Then
            Throw New Exception("Erro ao oberter o preço, empresa usuário ou bico esta com 0")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._obterPreco(BDados, Me.CdPessoaUsuaria, Me.CdBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inside this method, CdPessoaUsuaria, CdBico and NoSequenciaDeEncerrante name the arguments.
    ''' A zero CdPessoaUsuaria, CdBico or NoSequenciaDeEncerrante throws before the DAL is called.
    ''' </summary>
    Public Sub VerificarBicosComQuebraContinuidadeEncerrantes(ByRef BDados As BancoDeDados,
                                                              ByRef CdPessoaUsuaria As Integer,
                                                              ByRef CdBico As Integer,
                                                              ByRef NoSequenciaDeEncerrante As Integer)

        If CdPessoaUsuaria = 0 Or CdBico = 0 Or NoSequenciaDeEncerrante = 0 Then
            Throw New Exception(
                "Erro ao verificar bicos com discontinuidade de encerrante, CdPessoaUsuaria, Cdbico ou NoSequencialDeEncerrante esta com 0")
        End If

        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            ' Nothing is returned here; only an exception from the DAL tells the caller the check
            ' did not complete.
            MyDal._verificarBicosComQuebraContinuidadeEncerrantes(BDados, CdPessoaUsuaria, CdBico, NoSequenciaDeEncerrante)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same arguments and zero check as VerificarBicosComQuebraContinuidadeEncerrantes, but it
    ''' returns the DAL's Integer result; the arguments shadow this object's properties.
    ''' </summary>
    Public Function VerificarBicosComContinuidadeEncerrantesAntesDaInclusao(ByRef BDados As BancoDeDados,
                                                                           ByRef CdPessoaUsuaria As Integer,
                                                                           ByRef CdBico As Integer,
                                                                           ByRef NoSequenciaDeEncerrante As Integer) _
        As Integer

        If CdPessoaUsuaria = 0 Or CdBico = 0 Or NoSequenciaDeEncerrante = 0 Then
            Throw New Exception(
                "Erro ao verificar bicos com discontinuidade de encerrante, CdPessoaUsuaria, Cdbico ou NoSequencialDeEncerrante esta com 0")
        End If

        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._verificarBicosComDiscontinuidadeEncerrantesAntesDaInclusao(BDados, CdPessoaUsuaria, CdBico,
                                                                                     NoSequenciaDeEncerrante)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Forwards every argument to the DAL with no check and neither reads nor updates this object's
    ''' properties, which the parameters shadow. NoTipoPagamento and NoTipoVencimento arrive as
    ''' Integer here, although the properties are Byte.
    ''' </summary>
    Public Sub AtulizarLiberacaoBico(ByRef BDados As BancoDeDados,
                                     ByRef CdPessoaUsuaria As Integer,
                                     ByRef CdBico As Integer,
                                     ByRef CdCaixa As Integer,
                                     ByRef CdVeiculo As String,
                                     ByRef NoTipoPagamento As Integer,
                                     ByRef NoTipoVencimento As Integer,
                                     ByRef IcBaixaAutomatica As Boolean,
                                     ByRef VlAbastecimento As Decimal,
                                     ByRef TxDescontoAbastecimento As Decimal,
                                     ByRef AutorizarAbastecimento As Boolean,
                                     ByRef NoHodometro As Integer)
        Try
            Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
            MyDal._atulizarLiberacaoBico(BDados, CdPessoaUsuaria, CdBico, CdCaixa, CdVeiculo, NoTipoPagamento,
                                         NoTipoVencimento, IcBaixaAutomatica, VlAbastecimento, TxDescontoAbastecimento,
                                         AutorizarAbastecimento, NoHodometro)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function ObterBicoPorEnderecoLogico(ByRef BDados As BancoDeDados,
                                               ByRef CdPessoaUsuaria As Integer,
                                               ByRef DeEnderecoLogico As String) As Integer
        ' VB's = treats a Nothing DeEnderecoLogico like String.Empty, so a Nothing value is
        ' rejected too.
        If CdPessoaUsuaria = 0 Or DeEnderecoLogico = String.Empty Then
            Throw New Exception("Erro ao obter o bico pelo número logico, empresa usuário ou número lógico é = 0")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._obterBicoPorEnderecoLogico(BDados, CdPessoaUsuaria, DeEnderecoLogico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function ObterBicoPorBombaEMangueira(ByRef BDados As BancoDeDados,
                                                ByRef CdPessoaUsuaria As Integer,
                                                ByRef NoBomba As Integer,
                                                ByRef NoMangueira As Integer) As Integer
        ' CdPessoaUsuaria, NoBomba and NoMangueira must all be non-zero; the Integer result comes
        ' straight from the DAL.
        If CdPessoaUsuaria = 0 Or NoBomba = 0 Or NoMangueira = 0 Then
            Throw _
                New Exception("Erro ao obter o bico pelo número logico, empresa usuário ou Bomba ou Mangueira é = 0")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._obterBicoPorBombaEMangueira(BDados, CdPessoaUsuaria, NoBomba, NoMangueira)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function ObterEnderecoLogicoPorBombaEMangueira(ByRef BDados As BancoDeDados,
                                                          ByRef CdPessoaUsuaria As Integer,
                                                          ByRef NoBomba As Integer,
                                                          ByRef NoMangueira As Integer) As String
        ' Same check as ObterBicoPorBombaEMangueira, returning the DAL's String instead of an
        ' Integer.
        If CdPessoaUsuaria = 0 Or NoBomba = 0 Or NoMangueira = 0 Then
            Throw _
                New Exception("Erro ao obter o bico pelo número logico, empresa usuário ou Bomba ou Mangueira é = 0")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._obterEnderecoLogicoPorBombaEMangueira(BDados, CdPessoaUsuaria, NoBomba, NoMangueira)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function ObterDataDoUltimoAbastecimentoDoBico(ByRef BDados As BancoDeDados,
                                                      ByRef CdPessoaUsuaria As Integer,
                                                      ByRef CdBico As Integer) As DateTime
        ' Both keys must be non-zero; the DateTime comes straight from the DAL and is not stored
        ' on this object.
        If CdPessoaUsuaria = 0 Or CdBico = 0 Then
            Throw _
                New Exception("Erro ao obter o ultima data de abastecimento do bico, empresa usuário ou Bico é = 0")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._obterDataDoUltimoAbastecimentoDoBico(BDados, CdPessoaUsuaria, CdBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function ObterTanqueDoBico(ByRef BDados As BancoDeDados,
                                      ByRef CdPessoaUsuaria As Integer,
                                      ByRef CdBico As Integer) As Integer
        ' Both keys must be non-zero; the Integer comes straight from the DAL and is not stored in
        ' NoTanque.
        If CdPessoaUsuaria = 0 Or CdBico = 0 Then
            Throw _
                New Exception("Erro ao obter o o tanque do bico, empresa usuário ou CdBico é = 0")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            Return MyDal._obterTanqueDoBico(BDados, CdPessoaUsuaria, CdBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub AtualizarStatusPeloNumeroDaBico(ByRef BDados As BancoDeDados,
                                      ByRef CdPessoaUsuaria As Integer,
                                      ByRef NoBico As Integer,
                                      ByRef DeStatus As String)
        ' This overload takes four arguments; it checks CdPessoaUsuaria, NoBico and DeStatus, and
        ' leaves this object's DeStatus property, shadowed by the argument, unchanged.
        If CdPessoaUsuaria = 0 Or NoBico = 0 Or DeStatus = String.Empty Then
            Throw _
                New Exception("Erro ao atualizar o status do bico, empresa usuário ou número Bico ou Status é = 0 ")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            MyDal._atualizarStatusPeloNumeroDaBico(BDados, CdPessoaUsuaria, NoBico, DeStatus)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub AtualizarStatusPeloNumeroDaBico(ByRef BDados As BancoDeDados,
                                      ByRef CdPessoaUsuaria As Integer,
                                      ByRef NoBico As Integer,
                                      ByRef NoMangueira As Integer,
                                      ByRef DeStatus As String)
        ' The five-argument overload runs the same check; NoMangueira is passed on unchecked, so a
        ' zero reaches the DAL.
        If CdPessoaUsuaria = 0 Or NoBico = 0 Or DeStatus = String.Empty Then
            Throw _
                New Exception("Erro ao atualizar o status do bico, empresa usuário ou número Bico ou Status é = 0 ")
        End If
        Dim MyDal As IBicoDAL = FabricaDeDados.FabricarBicoDAL
        Try
            MyDal._atualizarStatusPeloNumeroDaBico(BDados, CdPessoaUsuaria, NoBico, NoMangueira, DeStatus)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
