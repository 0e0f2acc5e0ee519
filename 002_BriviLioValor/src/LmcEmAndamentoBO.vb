' Moves one in-progress daily fuel record between memory and storage through a DAL that
' FabricaDeDados builds fresh for each call, with BDados passed to every call. Property setters
' raise a shared changed flag, and _consultar fills the object from a reader and then lowers that
' flag. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or from _existe when neither mode
' applies, and both paths run _validar first. _alterar then writes only if _registroFoiAlterado
' finds a difference: it reloads a copy from _clonarObjeto and compares it with _objetoEIgual.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' Holds one in-progress daily fuel movement record, identified by user (CdPessoaUsuaria), product
''' (CdProduto) and day (DtLmc). Every query, existence test, checksum read and delete uses those
''' three keys. CdKardex and the other fields are stored and compared but never used to locate the
''' row.
''' </summary>
Public Class LmcEmAndamentoBO

    Private _conexao As DbConnection
    Private _cdKardex As Integer
    ''' <summary>
    ''' _cdPessoaUsuaria, _cdProduto and _dtLmc together locate the stored row. _consultar refuses
    ''' to run when either code is 0 or the date is unset.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    ''' <summary>
    ''' Zero is the empty value here, as it is for the two key codes, but _consultar does not check
    ''' this code. A record with no value for it loads and saves normally, and any Integer, negative
    ''' ones included, is accepted.
    ''' </summary>
    Private _cdSisTubulacao As Integer
    ''' <summary>
    ''' Free text. Every description and name string clears to String.Empty, and a null column also
    ''' loads as String.Empty. After a load that finds a row, none of these fields is Nothing unless
    ''' a caller later assigns Nothing.
    ''' </summary>
    Private _dsJustificativa As String
    ''' <summary>
    ''' Persisted and compared separately from _dsJustificativa. Nothing in this class copies one
    ''' into the other, so each keeps whatever was last assigned or loaded into it.
    ''' </summary>
    Private _dsJustifivativaQueJaExistia As String
    ''' <summary>
    ''' The five observation slots are independent strings. Each is loaded, copied and compared on
    ''' its own, and text in a later slot does not require the earlier slots to be filled.
    ''' </summary>
    Private _dsObservacao1 As String
    Private _dsObservacao2 As String
    Private _dsObservacao3 As String
    Private _dsObservacao4 As String
    Private _dsObservacao5 As String
    ''' <summary>
    ''' Held as one opaque string. This class never parses it, so any structure inside it is kept by
    ''' the code that builds it, and the whole string is what gets compared.
    ''' </summary>
    Private _dsPrecos As String
    ''' <summary>
    ''' Kept as text like _dsPrecos. A change anywhere inside the string, even a single character,
    ''' counts as a change of the whole record.
    ''' </summary>
    Private _dsTanques As String
    ''' <summary>
    ''' The default DateTime.MinValue means "not set" for the key date. Limpar and a null column
    ''' both leave this value.
    ''' </summary>
    Private _dtLmc As DateTime
    ''' <summary>
    ''' Six note slots share an index: NoNF, DtNF, QtVolumeRec and NoTanqDes each run from 1 to 6.
    ''' The class does not require a slot's parts to be filled together, and an unused date stays at
    ''' DateTime.MinValue.
    ''' </summary>
    Private _dtNF1 As DateTime
    Private _dtNF2 As DateTime
    Private _dtNF3 As DateTime
    Private _dtNF4 As DateTime
    Private _dtNF5 As DateTime
    Private _dtNF6 As DateTime
    ''' <summary>
    ''' The flags are plain stored values. No method here reads them to decide anything, so their
    ''' meaning lives entirely in the code that sets and reads them.
    ''' </summary>
    Private _icAjustarDiferencaLMC As Boolean
    Private _icDiferencaMenorQuePermitido As Boolean
    Private _icIgnorarEstoqueAcimaCapacidadeTanque As Boolean
    Private _icNaoConcluir As Boolean
    Private _icPerguntarDiferencaAcimaPermitido As Boolean
    ''' <summary>
    ''' This flag is part of the record and is persisted and compared like the others. It is
    ''' distinct from _icSincronizando, which is not stored and is the one _validar checks.
    ''' </summary>
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Tank opening and closing names are strings that clear to String.Empty, and none of them is a
    ''' key. Changing one alters only the record's content, never which row is read or written.
    ''' </summary>
    Private _nmEstAbeTanq1 As String
    Private _nmEstAbeTanq2 As String
    Private _nmEstAbeTanq3 As String
    Private _nmEstAbeTanq4 As String
    Private _nmEstAbeTanq5 As String
    Private _nmEstAbeTanq6 As String
    Private _nmEstFecTanq1 As String
    Private _nmEstFecTanq2 As String
    Private _nmEstFecTanq3 As String
    Private _nmEstFecTanq4 As String
    Private _nmEstFecTanq5 As String
    Private _nmEstFecTanq6 As String
    Private _nmEstFecTanq7 As String
    Private _nmEstFecTanq8 As String
    Private _nmEstFecTanq9 As String
    Private _nmEstFecTanq10 As String
    ''' <summary>
    ''' Stored beside _cdProduto but never checked against it. Queries use the code, so a stale name
    ''' does not change which row is read, but it does take part in the content comparison.
    ''' </summary>
    Private _nmProduto As String
    Private _noAtualizacao As Integer
    ''' <summary>
    ''' -1 marks "not set" here, unlike the other counters, whose empty value is 0.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    ''' <summary>
    ''' Nozzle slots are Bytes, so each holds 0 to 255. A stored value outside that range cannot be
    ''' loaded into them.
    ''' </summary>
    Private _noBico1 As Byte
    Private _noBico10 As Byte
    Private _noBico11 As Byte
    Private _noBico12 As Byte
    Private _noBico13 As Byte
    Private _noBico14 As Byte
    Private _noBico15 As Byte
    Private _noBico16 As Byte
    Private _noBico17 As Byte
    Private _noBico18 As Byte
    Private _noBico19 As Byte
    Private _noBico2 As Byte
    Private _noBico20 As Byte
    Private _noBico3 As Byte
    Private _noBico4 As Byte
    Private _noBico5 As Byte
    Private _noBico6 As Byte
    Private _noBico7 As Byte
    Private _noBico8 As Byte
    Private _noBico9 As Byte
    ''' <summary>
    ''' Opening and closing meter readings for twenty slots. This class only stores and compares
    ''' them and never derives sales from them.
    ''' </summary>
    Private _noEncAbe1 As Double
    Private _noEncAbe10 As Double
    Private _noEncAbe11 As Double
    Private _noEncAbe12 As Double
    Private _noEncAbe13 As Double
    Private _noEncAbe14 As Double
    Private _noEncAbe15 As Double
    Private _noEncAbe16 As Double
    Private _noEncAbe17 As Double
    Private _noEncAbe18 As Double
    Private _noEncAbe19 As Double
    Private _noEncAbe2 As Double
    Private _noEncAbe20 As Double
    Private _noEncAbe3 As Double
    Private _noEncAbe4 As Double
    Private _noEncAbe5 As Double
    Private _noEncAbe6 As Double
    Private _noEncAbe7 As Double
    Private _noEncAbe8 As Double
    Private _noEncAbe9 As Double
    Private _noEncFec1 As Double
    Private _noEncFec10 As Double
    Private _noEncFec11 As Double
    Private _noEncFec12 As Double
    Private _noEncFec13 As Double
    Private _noEncFec14 As Double
    Private _noEncFec15 As Double
    Private _noEncFec16 As Double
    Private _noEncFec17 As Double
    Private _noEncFec18 As Double
    Private _noEncFec19 As Double
    Private _noEncFec2 As Double
    Private _noEncFec20 As Double
    Private _noEncFec3 As Double
    Private _noEncFec4 As Double
    Private _noEncFec5 As Double
    Private _noEncFec6 As Double
    Private _noEncFec7 As Double
    Private _noEncFec8 As Double
    Private _noEncFec9 As Double
    ''' <summary>
    ''' Note numbers are Integers. A stored value outside the Int32 range fails the conversion
    ''' during _consultar and stops the load at that column.
    ''' </summary>
    Private _noNF1 As Integer
    Private _noNF2 As Integer
    Private _noNF3 As Integer
    Private _noNF4 As Integer
    Private _noNF5 As Integer
    Private _noNF6 As Integer
    ''' <summary>
    ''' A single page counter, loaded, copied and compared like the other data fields. 0 is both its
    ''' empty value and what a null column loads as.
    ''' </summary>
    Private _noPagina As Integer
    ''' <summary>
    ''' Tank slots are Bytes, with the same 0 to 255 range as the nozzle slots.
    ''' </summary>
    Private _noTanqDes1 As Byte
    Private _noTanqDes2 As Byte
    Private _noTanqDes3 As Byte
    Private _noTanqDes4 As Byte
    Private _noTanqDes5 As Byte
    Private _noTanqDes6 As Byte
    ''' <summary>
    ''' Unlike the Byte _noTanqDes slots, these twenty tank slots are Strings. A tank number here
    ''' keeps any text, including leading zeros, exactly as it was assigned or loaded.
    ''' </summary>
    Private _noTanque1 As String
    Private _noTanque10 As String
    Private _noTanque11 As String
    Private _noTanque12 As String
    Private _noTanque13 As String
    Private _noTanque14 As String
    Private _noTanque15 As String
    Private _noTanque16 As String
    Private _noTanque17 As String
    Private _noTanque18 As String
    Private _noTanque19 As String
    Private _noTanque2 As String
    Private _noTanque20 As String
    Private _noTanque3 As String
    Private _noTanque4 As String
    Private _noTanque5 As String
    Private _noTanque6 As String
    Private _noTanque7 As String
    Private _noTanque8 As String
    Private _noTanque9 As String
    ''' <summary>
    ''' Twenty Double slots indexed like the nozzle and meter slots. The class does not tie slot n
    ''' of one group to slot n of another, so each slot can be set alone.
    ''' </summary>
    Private _qtAfericoes1 As Double
    Private _qtAfericoes10 As Double
    Private _qtAfericoes11 As Double
    Private _qtAfericoes12 As Double
    Private _qtAfericoes13 As Double
    Private _qtAfericoes14 As Double
    Private _qtAfericoes15 As Double
    Private _qtAfericoes16 As Double
    Private _qtAfericoes17 As Double
    Private _qtAfericoes18 As Double
    Private _qtAfericoes19 As Double
    Private _qtAfericoes2 As Double
    Private _qtAfericoes20 As Double
    Private _qtAfericoes3 As Double
    Private _qtAfericoes4 As Double
    Private _qtAfericoes5 As Double
    Private _qtAfericoes6 As Double
    Private _qtAfericoes7 As Double
    Private _qtAfericoes8 As Double
    Private _qtAfericoes9 As Double
    ''' <summary>
    ''' Difference, stock and total fields are stored exactly as assigned. No method here computes
    ''' any of them from the per-slot values, so keeping them consistent is up to the code that sets
    ''' them.
    ''' </summary>
    Private _qtDiferenca As Double
    Private _qtDiferencaAConsiderar As Double
    Private _qtDiferencaConstatada As Double
    Private _qtDifrencaPermitida As Double
    ''' <summary>
    ''' Six opening and six closing stock quantities per tank. They are stored apart from the totals
    ''' _qtTotEstAbertura and _qtTotEstFechamento, which are not summed from them.
    ''' </summary>
    Private _qtEstAbeTanq1 As Double
    Private _qtEstAbeTanq2 As Double
    Private _qtEstAbeTanq3 As Double
    Private _qtEstAbeTanq4 As Double
    Private _qtEstAbeTanq5 As Double
    Private _qtEstAbeTanq6 As Double
    Private _qtEstFecTanq1 As Double
    Private _qtEstFecTanq2 As Double
    Private _qtEstFecTanq3 As Double
    Private _qtEstFecTanq4 As Double
    Private _qtEstFecTanq5 As Double
    Private _qtEstFecTanq6 As Double
    Private _qtEstoque As Double
    Private _qtEstoqueEscritural As Double
    Private _qtEstoqueFechamento As Double
    ''' <summary>
    ''' Kept as a plain stored number. No method here reads it before or after a change to
    ''' CdSisTubulacao, so keeping it in step with that code is up to the caller.
    ''' </summary>
    Private _qtEstoqueSisTubulacaoAntesAlteracao As Double
    Private _qtPerdasSobras As Double
    Private _qtTotEstAbertura As Double
    Private _qtTotEstFechamento As Double
    Private _qtTotVolumeRec As Double
    ''' <summary>
    ''' Per-slot sales and the day total QtVendaDia are independent fields. The class never sums the
    ''' slots into the total.
    ''' </summary>
    Private _qtVenda1 As Double
    Private _qtVenda10 As Double
    Private _qtVenda11 As Double
    Private _qtVenda12 As Double
    Private _qtVenda13 As Double
    Private _qtVenda14 As Double
    Private _qtVenda15 As Double
    Private _qtVenda16 As Double
    Private _qtVenda17 As Double
    Private _qtVenda18 As Double
    Private _qtVenda19 As Double
    Private _qtVenda2 As Double
    Private _qtVenda20 As Double
    Private _qtVenda3 As Double
    Private _qtVenda4 As Double
    Private _qtVenda5 As Double
    Private _qtVenda6 As Double
    Private _qtVenda7 As Double
    Private _qtVenda8 As Double
    Private _qtVenda9 As Double
    Private _qtVendaDia As Double
    Private _qtVolumeDisp As Double
    ''' <summary>
    ''' Six received volumes and the total _qtTotVolumeRec are separate fields. A change to one slot
    ''' leaves the total as it was.
    ''' </summary>
    Private _qtVolumeRec1 As Double
    Private _qtVolumeRec2 As Double
    Private _qtVolumeRec3 As Double
    Private _qtVolumeRec4 As Double
    Private _qtVolumeRec5 As Double
    Private _qtVolumeRec6 As Double
    ''' <summary>
    ''' Money totals are Decimals, while volumes are Doubles. Both are compared exactly in
    ''' _objetoEIgual.
    ''' </summary>
    Private _vlVendasAcuMes As Decimal
    Private _vlVendasDia As Decimal

    ''' <summary>
    ''' These three fields describe the object's state, not record content. Their setters never mark
    ''' the object changed, _objetoEIgual ignores them, and _clonarObjeto does not copy them.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Holds the enum's zero value until a caller assigns it. Which branch of _salvar that value
    ''' selects depends on how Enumerador.TipoEdicao numbers its members.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' Starts False, so a new object is validated on every write unless a caller sets it.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Every data property follows this pattern: the setter marks the object as changed only when
    ''' the new value differs from the current one. Assigning the same value twice leaves
    ''' FoiAtualizado as it was.
    ''' </summary>
    Public Property CdKardex() As Integer
        Get
            Return _cdKardex
        End Get
        Set(ByVal value As Integer)
            ' The comparison runs before the assignment. If the two were swapped, the test would
            ' always find the values equal and the flag would never be set.
            If Not (_cdKardex = value) Then
                _cdKardex = value
                ' The flag does not record which field changed. FoiAtualizado can only report that
                ' at least one data property did.
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            ' Read at the moment of each DAL call, not at load time. Every call that locates a row
            ' uses whatever value this property holds then.
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' One of the three keys. After a load, changing it points _existe, _excluir,
            ' _obterNoCheckSum and the reload inside _registroFoiAlterado at a different row,
            ' while the in-memory values still come from the old one.
            If Not (_cdPessoaUsuaria = value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            ' Second key. A value of 0 passes this setter but makes _consultar throw, and since
            ' _alterar reloads through _registroFoiAlterado, an update with this key at 0 stops
            ' there before any write.
            If Not (_cdProduto = value) Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSisTubulacao() As Integer
        Get
            Return _cdSisTubulacao
        End Get
        Set(ByVal value As Integer)
            ' Not a key and not validated. The setter accepts any Integer and only the changed
            ' flag reacts to it.
            If Not (_cdSisTubulacao = value) Then
                _cdSisTubulacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' String setters use the language's = operator, for which Nothing and String.Empty are equal.
    ''' Replacing one with the other does not mark the object as changed.
    ''' </summary>
    Public Property DsJustificativa() As String
        Get
            ' Returns Nothing on a fresh object until Limpar, a load or a setter assigns a string.
            ' Callers that call string methods on it before that point must allow for Nothing.
            Return _dsJustificativa
        End Get
        Set(ByVal value As String)
            ' If the field holds Nothing and String.Empty is assigned, the test finds them equal
            ' and the field keeps Nothing. The reverse case likewise leaves String.Empty in place.
            If Not (_dsJustificativa = value) Then
                _dsJustificativa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsJustifivativaQueJaExistia() As String
        Get
            Return _dsJustifivativaQueJaExistia
        End Get
        Set(ByVal value As String)
            ' No code here compares this text with DsJustificativa or copies one to the other.
            ' Both are written exactly as they stand.
            If Not (_dsJustifivativaQueJaExistia = value) Then
                _dsJustifivativaQueJaExistia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao1() As String
        Get
            Return _dsObservacao1
        End Get
        Set(ByVal value As String)
            ' Observation slots are independent. Writing text into slot 2 while slot 1 is empty is
            ' accepted and kept as it is.
            If Not (_dsObservacao1 = value) Then
                _dsObservacao1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao2() As String
        Get
            Return _dsObservacao2
        End Get
        Set(ByVal value As String)
            If Not (_dsObservacao2 = value) Then
                _dsObservacao2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao3() As String
        Get
            Return _dsObservacao3
        End Get
        Set(ByVal value As String)
            If Not (_dsObservacao3 = value) Then
                _dsObservacao3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao4() As String
        Get
            Return _dsObservacao4
        End Get
        Set(ByVal value As String)
            If Not (_dsObservacao4 = value) Then
                _dsObservacao4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao5() As String
        Get
            Return _dsObservacao5
        End Get
        Set(ByVal value As String)
            If Not (_dsObservacao5 = value) Then
                _dsObservacao5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPrecos() As String
        Get
            Return _dsPrecos
        End Get
        Set(ByVal value As String)
            ' The whole string is compared, so changing one character inside it sets the flag and
            ' later makes _registroFoiAlterado return True.
            If Not (_dsPrecos = value) Then
                _dsPrecos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTanques() As String
        Get
            Return _dsTanques
        End Get
        Set(ByVal value As String)
            If Not (_dsTanques = value) Then
                _dsTanques = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' DateTime setters compare the full value, time of day included. A date that differs only in
    ''' its time part marks the object as changed.
    ''' </summary>
    Public Property DtLmc() As DateTime
        Get
            ' Returns DateTime.MinValue on a fresh or cleared object. That is the value _consultar
            ' treats as a missing key.
            Return _dtLmc
        End Get
        Set(ByVal value As DateTime)
            ' Example: if the field holds a date at midnight and the same day at 10:00 is
            ' assigned, the flag is set. From then on every key passed to the DAL carries 10:00.
            If Not (_dtLmc = value) Then
                _dtLmc = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtNF1() As DateTime
        Get
            ' An unused note date reads as DateTime.MinValue, the same value a null Dt_NF column
            ' loads as. Callers cannot tell the two cases apart.
            Return _dtNF1
        End Get
        Set(ByVal value As DateTime)
            If Not (_dtNF1 = value) Then
                _dtNF1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtNF2() As DateTime
        Get
            Return _dtNF2
        End Get
        Set(ByVal value As DateTime)
            If Not (_dtNF2 = value) Then
                _dtNF2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtNF3() As DateTime
        Get
            Return _dtNF3
        End Get
        Set(ByVal value As DateTime)
            If Not (_dtNF3 = value) Then
                _dtNF3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtNF4() As DateTime
        Get
            Return _dtNF4
        End Get
        Set(ByVal value As DateTime)
            If Not (_dtNF4 = value) Then
                _dtNF4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtNF5() As DateTime
        Get
            Return _dtNF5
        End Get
        Set(ByVal value As DateTime)
            If Not (_dtNF5 = value) Then
                _dtNF5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtNF6() As DateTime
        Get
            Return _dtNF6
        End Get
        Set(ByVal value As DateTime)
            If Not (_dtNF6 = value) Then
                _dtNF6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcAjustarDiferencaLMC() As Boolean
        Get
            ' Stored and compared only. No method of this class branches on this flag.
            Return _icAjustarDiferencaLMC
        End Get
        Set(ByVal value As Boolean)
            If Not (_icAjustarDiferencaLMC = value) Then
                _icAjustarDiferencaLMC = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcDiferencaMenorQuePermitido() As Boolean
        Get
            Return _icDiferencaMenorQuePermitido
        End Get
        Set(ByVal value As Boolean)
            If Not (_icDiferencaMenorQuePermitido = value) Then
                _icDiferencaMenorQuePermitido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcIgnorarEstoqueAcimaCapacidadeTanque() As Boolean
        Get
            ' No tank capacity is held in this class, so no capacity check happens here. The flag
            ' is only stored, copied and compared.
            Return _icIgnorarEstoqueAcimaCapacidadeTanque
        End Get
        Set(ByVal value As Boolean)
            If Not (_icIgnorarEstoqueAcimaCapacidadeTanque = value) Then
                _icIgnorarEstoqueAcimaCapacidadeTanque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcNaoConcluir() As Boolean
        Get
            Return _icNaoConcluir
        End Get
        Set(ByVal value As Boolean)
            ' Changing only this flag still makes _registroFoiAlterado return True, so _alterar
            ' writes an update for this one change.
            If Not (_icNaoConcluir = value) Then
                _icNaoConcluir = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcPerguntarDiferencaAcimaPermitido() As Boolean
        Get
            Return _icPerguntarDiferencaAcimaPermitido
        End Get
        Set(ByVal value As Boolean)
            ' A stored choice that the write paths ignore. The class never asks anything or waits
            ' on it.
            If Not (_icPerguntarDiferencaAcimaPermitido = value) Then
                _icPerguntarDiferencaAcimaPermitido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            ' This getter returns the stored flag, which _objetoEIgual compares. Toggling
            ' IcSincronizando instead does not count as a content change.
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not (_icSincronizado = value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstAbeTanq1() As String
        Get
            Return _nmEstAbeTanq1
        End Get
        Set(ByVal value As String)
            ' Text slot. A null column and Limpar both leave String.Empty here.
            If Not (_nmEstAbeTanq1 = value) Then
                _nmEstAbeTanq1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstAbeTanq2() As String
        Get
            Return _nmEstAbeTanq2
        End Get
        Set(ByVal value As String)
            If Not (_nmEstAbeTanq2 = value) Then
                _nmEstAbeTanq2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstAbeTanq3() As String
        Get
            Return _nmEstAbeTanq3
        End Get
        Set(ByVal value As String)
            If Not (_nmEstAbeTanq3 = value) Then
                _nmEstAbeTanq3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstAbeTanq4() As String
        Get
            Return _nmEstAbeTanq4
        End Get
        Set(ByVal value As String)
            If Not (_nmEstAbeTanq4 = value) Then
                _nmEstAbeTanq4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstAbeTanq5() As String
        Get
            Return _nmEstAbeTanq5
        End Get
        Set(ByVal value As String)
            If Not (_nmEstAbeTanq5 = value) Then
                _nmEstAbeTanq5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstAbeTanq6() As String
        Get
            Return _nmEstAbeTanq6
        End Get
        Set(ByVal value As String)
            If Not (_nmEstAbeTanq6 = value) Then
                _nmEstAbeTanq6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq1() As String
        Get
            Return _nmEstFecTanq1
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq1 = value) Then
                _nmEstFecTanq1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq2() As String
        Get
            Return _nmEstFecTanq2
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq2 = value) Then
                _nmEstFecTanq2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq3() As String
        Get
            Return _nmEstFecTanq3
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq3 = value) Then
                _nmEstFecTanq3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq4() As String
        Get
            Return _nmEstFecTanq4
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq4 = value) Then
                _nmEstFecTanq4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq5() As String
        Get
            Return _nmEstFecTanq5
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq5 = value) Then
                _nmEstFecTanq5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq6() As String
        Get
            Return _nmEstFecTanq6
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq6 = value) Then
                _nmEstFecTanq6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq7() As String
        Get
            Return _nmEstFecTanq7
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq7 = value) Then
                _nmEstFecTanq7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq8() As String
        Get
            Return _nmEstFecTanq8
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq8 = value) Then
                _nmEstFecTanq8 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq9() As String
        Get
            Return _nmEstFecTanq9
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq9 = value) Then
                _nmEstFecTanq9 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmEstFecTanq10() As String
        Get
            Return _nmEstFecTanq10
        End Get
        Set(ByVal value As String)
            If Not (_nmEstFecTanq10 = value) Then
                _nmEstFecTanq10 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            ' Compared like any data field. A name that differs from the stored one causes an
            ' update even when every number matches.
            If Not (_nmProduto = value) Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A change in NoAtualizacao marks the object as changed but is ignored by _objetoEIgual. An
    ''' edit to this field alone does not lead _alterar to write.
    ''' </summary>
    Public Property NoAtualizacao() As Integer
        Get
            Return _noAtualizacao
        End Get
        Set(ByVal value As Integer)
            If Not (_noAtualizacao = value) Then
                _noAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like NoAtualizacao, this field is outside the equality test used by _alterar. Its empty
    ''' value is -1.
    ''' </summary>
    Public Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Integer)
            If Not (_noBDFezAtualizacao = value) Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte setters accept 0 to 255. The conversion from a wider value happens where the caller or
    ''' _consultar assigns it, not here.
    ''' </summary>
    Public Property NoBico1() As Byte
        Get
            Return _noBico1
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico1 = value) Then
                _noBico1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico10() As Byte
        Get
            Return _noBico10
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico10 = value) Then
                _noBico10 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico11() As Byte
        Get
            Return _noBico11
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico11 = value) Then
                _noBico11 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico12() As Byte
        Get
            Return _noBico12
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico12 = value) Then
                _noBico12 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico13() As Byte
        Get
            Return _noBico13
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico13 = value) Then
                _noBico13 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico14() As Byte
        Get
            Return _noBico14
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico14 = value) Then
                _noBico14 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico15() As Byte
        Get
            Return _noBico15
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico15 = value) Then
                _noBico15 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico16() As Byte
        Get
            Return _noBico16
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico16 = value) Then
                _noBico16 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico17() As Byte
        Get
            Return _noBico17
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico17 = value) Then
                _noBico17 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico18() As Byte
        Get
            Return _noBico18
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico18 = value) Then
                _noBico18 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico19() As Byte
        Get
            Return _noBico19
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico19 = value) Then
                _noBico19 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico2() As Byte
        Get
            Return _noBico2
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico2 = value) Then
                _noBico2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico20() As Byte
        Get
            Return _noBico20
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico20 = value) Then
                _noBico20 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico3() As Byte
        Get
            Return _noBico3
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico3 = value) Then
                _noBico3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico4() As Byte
        Get
            Return _noBico4
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico4 = value) Then
                _noBico4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico5() As Byte
        Get
            Return _noBico5
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico5 = value) Then
                _noBico5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico6() As Byte
        Get
            Return _noBico6
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico6 = value) Then
                _noBico6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico7() As Byte
        Get
            Return _noBico7
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico7 = value) Then
                _noBico7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico8() As Byte
        Get
            Return _noBico8
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico8 = value) Then
                _noBico8 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBico9() As Byte
        Get
            Return _noBico9
        End Get
        Set(ByVal value As Byte)
            If Not (_noBico9 = value) Then
                _noBico9 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Double setters use exact equality. A value that is NaN never equals anything, so assigning
    ''' NaN marks the object as changed every time, even when it already holds NaN.
    ''' </summary>
    Public Property NoEncAbe1() As Double
        Get
            ' Readings are kept as given, with no rounding. Two readings that print alike may
            ' still compare unequal.
            Return _noEncAbe1
        End Get
        Set(ByVal value As Double)
            ' Example: a field holding the sum 0.1 + 0.2 (0.30000000000000004 as a Double) differs
            ' from an assigned 0.3, so the flag is set although both print as 0.3 at low
            ' precision.
            If Not (_noEncAbe1 = value) Then
                _noEncAbe1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe10() As Double
        Get
            Return _noEncAbe10
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe10 = value) Then
                _noEncAbe10 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe11() As Double
        Get
            Return _noEncAbe11
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe11 = value) Then
                _noEncAbe11 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe12() As Double
        Get
            Return _noEncAbe12
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe12 = value) Then
                _noEncAbe12 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe13() As Double
        Get
            Return _noEncAbe13
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe13 = value) Then
                _noEncAbe13 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe14() As Double
        Get
            Return _noEncAbe14
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe14 = value) Then
                _noEncAbe14 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe15() As Double
        Get
            Return _noEncAbe15
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe15 = value) Then
                _noEncAbe15 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe16() As Double
        Get
            Return _noEncAbe16
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe16 = value) Then
                _noEncAbe16 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe17() As Double
        Get
            Return _noEncAbe17
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe17 = value) Then
                _noEncAbe17 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe18() As Double
        Get
            Return _noEncAbe18
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe18 = value) Then
                _noEncAbe18 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe19() As Double
        Get
            Return _noEncAbe19
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe19 = value) Then
                _noEncAbe19 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe2() As Double
        Get
            Return _noEncAbe2
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe2 = value) Then
                _noEncAbe2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe20() As Double
        Get
            Return _noEncAbe20
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe20 = value) Then
                _noEncAbe20 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe3() As Double
        Get
            Return _noEncAbe3
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe3 = value) Then
                _noEncAbe3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe4() As Double
        Get
            Return _noEncAbe4
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe4 = value) Then
                _noEncAbe4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe5() As Double
        Get
            Return _noEncAbe5
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe5 = value) Then
                _noEncAbe5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe6() As Double
        Get
            Return _noEncAbe6
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe6 = value) Then
                _noEncAbe6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe7() As Double
        Get
            Return _noEncAbe7
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe7 = value) Then
                _noEncAbe7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe8() As Double
        Get
            Return _noEncAbe8
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe8 = value) Then
                _noEncAbe8 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncAbe9() As Double
        Get
            Return _noEncAbe9
        End Get
        Set(ByVal value As Double)
            If Not (_noEncAbe9 = value) Then
                _noEncAbe9 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec1() As Double
        Get
            ' Closing readings are not checked against opening readings. A closing value below the
            ' opening one is accepted and saved.
            Return _noEncFec1
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec1 = value) Then
                _noEncFec1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec10() As Double
        Get
            Return _noEncFec10
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec10 = value) Then
                _noEncFec10 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec11() As Double
        Get
            Return _noEncFec11
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec11 = value) Then
                _noEncFec11 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec12() As Double
        Get
            Return _noEncFec12
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec12 = value) Then
                _noEncFec12 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec13() As Double
        Get
            Return _noEncFec13
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec13 = value) Then
                _noEncFec13 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec14() As Double
        Get
            Return _noEncFec14
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec14 = value) Then
                _noEncFec14 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec15() As Double
        Get
            Return _noEncFec15
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec15 = value) Then
                _noEncFec15 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec16() As Double
        Get
            Return _noEncFec16
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec16 = value) Then
                _noEncFec16 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec17() As Double
        Get
            Return _noEncFec17
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec17 = value) Then
                _noEncFec17 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec18() As Double
        Get
            Return _noEncFec18
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec18 = value) Then
                _noEncFec18 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec19() As Double
        Get
            Return _noEncFec19
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec19 = value) Then
                _noEncFec19 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec2() As Double
        Get
            Return _noEncFec2
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec2 = value) Then
                _noEncFec2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec20() As Double
        Get
            Return _noEncFec20
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec20 = value) Then
                _noEncFec20 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec3() As Double
        Get
            Return _noEncFec3
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec3 = value) Then
                _noEncFec3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec4() As Double
        Get
            Return _noEncFec4
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec4 = value) Then
                _noEncFec4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec5() As Double
        Get
            Return _noEncFec5
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec5 = value) Then
                _noEncFec5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec6() As Double
        Get
            Return _noEncFec6
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec6 = value) Then
                _noEncFec6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec7() As Double
        Get
            Return _noEncFec7
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec7 = value) Then
                _noEncFec7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec8() As Double
        Get
            Return _noEncFec8
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec8 = value) Then
                _noEncFec8 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncFec9() As Double
        Get
            Return _noEncFec9
        End Get
        Set(ByVal value As Double)
            If Not (_noEncFec9 = value) Then
                _noEncFec9 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNF1() As Integer
        Get
            ' 0 stands for an unused note slot after Limpar or a null load. The setter itself
            ' accepts any Integer, negative ones included.
            Return _noNF1
        End Get
        Set(ByVal value As Integer)
            If Not (_noNF1 = value) Then
                _noNF1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNF2() As Integer
        Get
            Return _noNF2
        End Get
        Set(ByVal value As Integer)
            If Not (_noNF2 = value) Then
                _noNF2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNF3() As Integer
        Get
            Return _noNF3
        End Get
        Set(ByVal value As Integer)
            If Not (_noNF3 = value) Then
                _noNF3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNF4() As Integer
        Get
            Return _noNF4
        End Get
        Set(ByVal value As Integer)
            If Not (_noNF4 = value) Then
                _noNF4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNF5() As Integer
        Get
            Return _noNF5
        End Get
        Set(ByVal value As Integer)
            If Not (_noNF5 = value) Then
                _noNF5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNF6() As Integer
        Get
            Return _noNF6
        End Get
        Set(ByVal value As Integer)
            If Not (_noNF6 = value) Then
                _noNF6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoPagina() As Integer
        Get
            ' Any Integer is accepted. No sequence or range is enforced here.
            Return _noPagina
        End Get
        Set(ByVal value As Integer)
            If Not (_noPagina = value) Then
                _noPagina = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanqDes1() As Byte
        Get
            Return _noTanqDes1
        End Get
        Set(ByVal value As Byte)
            If Not (_noTanqDes1 = value) Then
                _noTanqDes1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanqDes2() As Byte
        Get
            Return _noTanqDes2
        End Get
        Set(ByVal value As Byte)
            If Not (_noTanqDes2 = value) Then
                _noTanqDes2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanqDes3() As Byte
        Get
            Return _noTanqDes3
        End Get
        Set(ByVal value As Byte)
            If Not (_noTanqDes3 = value) Then
                _noTanqDes3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanqDes4() As Byte
        Get
            Return _noTanqDes4
        End Get
        Set(ByVal value As Byte)
            If Not (_noTanqDes4 = value) Then
                _noTanqDes4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanqDes5() As Byte
        Get
            Return _noTanqDes5
        End Get
        Set(ByVal value As Byte)
            If Not (_noTanqDes5 = value) Then
                _noTanqDes5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanqDes6() As Byte
        Get
            Return _noTanqDes6
        End Get
        Set(ByVal value As Byte)
            If Not (_noTanqDes6 = value) Then
                _noTanqDes6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque1() As String
        Get
            ' Compared with the String = operator, so the text must match as a whole: "01" and "1"
            ' are different values and switching between them counts as a change.
            Return _noTanque1
        End Get
        Set(ByVal value As String)
            If Not (_noTanque1 = value) Then
                _noTanque1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque10() As String
        Get
            Return _noTanque10
        End Get
        Set(ByVal value As String)
            If Not (_noTanque10 = value) Then
                _noTanque10 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque11() As String
        Get
            Return _noTanque11
        End Get
        Set(ByVal value As String)
            If Not (_noTanque11 = value) Then
                _noTanque11 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque12() As String
        Get
            Return _noTanque12
        End Get
        Set(ByVal value As String)
            If Not (_noTanque12 = value) Then
                _noTanque12 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque13() As String
        Get
            Return _noTanque13
        End Get
        Set(ByVal value As String)
            If Not (_noTanque13 = value) Then
                _noTanque13 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque14() As String
        Get
            Return _noTanque14
        End Get
        Set(ByVal value As String)
            If Not (_noTanque14 = value) Then
                _noTanque14 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque15() As String
        Get
            Return _noTanque15
        End Get
        Set(ByVal value As String)
            If Not (_noTanque15 = value) Then
                _noTanque15 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque16() As String
        Get
            Return _noTanque16
        End Get
        Set(ByVal value As String)
            If Not (_noTanque16 = value) Then
                _noTanque16 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque17() As String
        Get
            Return _noTanque17
        End Get
        Set(ByVal value As String)
            If Not (_noTanque17 = value) Then
                _noTanque17 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque18() As String
        Get
            Return _noTanque18
        End Get
        Set(ByVal value As String)
            If Not (_noTanque18 = value) Then
                _noTanque18 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque19() As String
        Get
            Return _noTanque19
        End Get
        Set(ByVal value As String)
            If Not (_noTanque19 = value) Then
                _noTanque19 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque2() As String
        Get
            Return _noTanque2
        End Get
        Set(ByVal value As String)
            If Not (_noTanque2 = value) Then
                _noTanque2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque20() As String
        Get
            Return _noTanque20
        End Get
        Set(ByVal value As String)
            If Not (_noTanque20 = value) Then
                _noTanque20 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque3() As String
        Get
            Return _noTanque3
        End Get
        Set(ByVal value As String)
            If Not (_noTanque3 = value) Then
                _noTanque3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque4() As String
        Get
            Return _noTanque4
        End Get
        Set(ByVal value As String)
            If Not (_noTanque4 = value) Then
                _noTanque4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque5() As String
        Get
            Return _noTanque5
        End Get
        Set(ByVal value As String)
            If Not (_noTanque5 = value) Then
                _noTanque5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque6() As String
        Get
            Return _noTanque6
        End Get
        Set(ByVal value As String)
            If Not (_noTanque6 = value) Then
                _noTanque6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque7() As String
        Get
            Return _noTanque7
        End Get
        Set(ByVal value As String)
            If Not (_noTanque7 = value) Then
                _noTanque7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque8() As String
        Get
            Return _noTanque8
        End Get
        Set(ByVal value As String)
            If Not (_noTanque8 = value) Then
                _noTanque8 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTanque9() As String
        Get
            Return _noTanque9
        End Get
        Set(ByVal value As String)
            If Not (_noTanque9 = value) Then
                _noTanque9 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes1() As Double
        Get
            Return _qtAfericoes1
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes1 = value) Then
                _qtAfericoes1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes10() As Double
        Get
            Return _qtAfericoes10
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes10 = value) Then
                _qtAfericoes10 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes11() As Double
        Get
            Return _qtAfericoes11
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes11 = value) Then
                _qtAfericoes11 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes12() As Double
        Get
            Return _qtAfericoes12
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes12 = value) Then
                _qtAfericoes12 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes13() As Double
        Get
            Return _qtAfericoes13
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes13 = value) Then
                _qtAfericoes13 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes14() As Double
        Get
            Return _qtAfericoes14
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes14 = value) Then
                _qtAfericoes14 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes15() As Double
        Get
            Return _qtAfericoes15
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes15 = value) Then
                _qtAfericoes15 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes16() As Double
        Get
            Return _qtAfericoes16
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes16 = value) Then
                _qtAfericoes16 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes17() As Double
        Get
            Return _qtAfericoes17
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes17 = value) Then
                _qtAfericoes17 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes18() As Double
        Get
            Return _qtAfericoes18
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes18 = value) Then
                _qtAfericoes18 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes19() As Double
        Get
            Return _qtAfericoes19
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes19 = value) Then
                _qtAfericoes19 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes2() As Double
        Get
            Return _qtAfericoes2
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes2 = value) Then
                _qtAfericoes2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes20() As Double
        Get
            Return _qtAfericoes20
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes20 = value) Then
                _qtAfericoes20 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes3() As Double
        Get
            Return _qtAfericoes3
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes3 = value) Then
                _qtAfericoes3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes4() As Double
        Get
            Return _qtAfericoes4
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes4 = value) Then
                _qtAfericoes4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes5() As Double
        Get
            Return _qtAfericoes5
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes5 = value) Then
                _qtAfericoes5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes6() As Double
        Get
            Return _qtAfericoes6
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes6 = value) Then
                _qtAfericoes6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes7() As Double
        Get
            Return _qtAfericoes7
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes7 = value) Then
                _qtAfericoes7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes8() As Double
        Get
            Return _qtAfericoes8
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes8 = value) Then
                _qtAfericoes8 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtAfericoes9() As Double
        Get
            Return _qtAfericoes9
        End Get
        Set(ByVal value As Double)
            If Not (_qtAfericoes9 = value) Then
                _qtAfericoes9 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDiferenca() As Double
        Get
            Return _qtDiferenca
        End Get
        Set(ByVal value As Double)
            If Not (_qtDiferenca = value) Then
                _qtDiferenca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDiferencaAConsiderar() As Double
        Get
            Return _qtDiferencaAConsiderar
        End Get
        Set(ByVal value As Double)
            If Not (_qtDiferencaAConsiderar = value) Then
                _qtDiferencaAConsiderar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDiferencaConstatada() As Double
        Get
            Return _qtDiferencaConstatada
        End Get
        Set(ByVal value As Double)
            If Not (_qtDiferencaConstatada = value) Then
                _qtDiferencaConstatada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtDifrencaPermitida() As Double
        Get
            ' No comparison of QtDiferenca against this value happens in the class. The result
            ' flag IcDiferencaMenorQuePermitido is assigned by callers or loaded, never computed
            ' here.
            Return _qtDifrencaPermitida
        End Get
        Set(ByVal value As Double)
            If Not (_qtDifrencaPermitida = value) Then
                _qtDifrencaPermitida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstAbeTanq1() As Double
        Get
            ' Not checked against QtTotEstAbertura. Example: tanks of 1000 and 500 with a total of
            ' 0 are kept and saved as exactly those three values.
            Return _qtEstAbeTanq1
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstAbeTanq1 = value) Then
                _qtEstAbeTanq1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstAbeTanq2() As Double
        Get
            Return _qtEstAbeTanq2
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstAbeTanq2 = value) Then
                _qtEstAbeTanq2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstAbeTanq3() As Double
        Get
            Return _qtEstAbeTanq3
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstAbeTanq3 = value) Then
                _qtEstAbeTanq3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstAbeTanq4() As Double
        Get
            Return _qtEstAbeTanq4
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstAbeTanq4 = value) Then
                _qtEstAbeTanq4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstAbeTanq5() As Double
        Get
            Return _qtEstAbeTanq5
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstAbeTanq5 = value) Then
                _qtEstAbeTanq5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstAbeTanq6() As Double
        Get
            Return _qtEstAbeTanq6
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstAbeTanq6 = value) Then
                _qtEstAbeTanq6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstFecTanq1() As Double
        Get
            Return _qtEstFecTanq1
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstFecTanq1 = value) Then
                _qtEstFecTanq1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstFecTanq2() As Double
        Get
            Return _qtEstFecTanq2
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstFecTanq2 = value) Then
                _qtEstFecTanq2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstFecTanq3() As Double
        Get
            Return _qtEstFecTanq3
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstFecTanq3 = value) Then
                _qtEstFecTanq3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstFecTanq4() As Double
        Get
            Return _qtEstFecTanq4
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstFecTanq4 = value) Then
                _qtEstFecTanq4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstFecTanq5() As Double
        Get
            Return _qtEstFecTanq5
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstFecTanq5 = value) Then
                _qtEstFecTanq5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstFecTanq6() As Double
        Get
            Return _qtEstFecTanq6
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstFecTanq6 = value) Then
                _qtEstFecTanq6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoque() As Double
        Get
            Return _qtEstoque
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstoque = value) Then
                _qtEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoqueEscritural() As Double
        Get
            ' Stored next to QtEstoque and QtEstoqueFechamento, with no relation enforced among
            ' the three.
            Return _qtEstoqueEscritural
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstoqueEscritural = value) Then
                _qtEstoqueEscritural = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoqueFechamento() As Double
        Get
            Return _qtEstoqueFechamento
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstoqueFechamento = value) Then
                _qtEstoqueFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtEstoqueSisTubulacaoAntesAlteracao() As Double
        Get
            Return _qtEstoqueSisTubulacaoAntesAlteracao
        End Get
        Set(ByVal value As Double)
            If Not (_qtEstoqueSisTubulacaoAntesAlteracao = value) Then
                _qtEstoqueSisTubulacaoAntesAlteracao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtPerdasSobras() As Double
        Get
            ' Negative and positive values are accepted alike, and the sign is kept as given.
            Return _qtPerdasSobras
        End Get
        Set(ByVal value As Double)
            If Not (_qtPerdasSobras = value) Then
                _qtPerdasSobras = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtTotEstAbertura() As Double
        Get
            Return _qtTotEstAbertura
        End Get
        Set(ByVal value As Double)
            If Not (_qtTotEstAbertura = value) Then
                _qtTotEstAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtTotEstFechamento() As Double
        Get
            Return _qtTotEstFechamento
        End Get
        Set(ByVal value As Double)
            If Not (_qtTotEstFechamento = value) Then
                _qtTotEstFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtTotVolumeRec() As Double
        Get
            ' Example: QtVolumeRec1 of 5000 and QtVolumeRec2 of 3000 do not make this 8000. It
            ' keeps its own assigned value, 0 if none was set.
            Return _qtTotVolumeRec
        End Get
        Set(ByVal value As Double)
            If Not (_qtTotVolumeRec = value) Then
                _qtTotVolumeRec = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda1() As Double
        Get
            Return _qtVenda1
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda1 = value) Then
                _qtVenda1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda10() As Double
        Get
            Return _qtVenda10
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda10 = value) Then
                _qtVenda10 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda11() As Double
        Get
            Return _qtVenda11
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda11 = value) Then
                _qtVenda11 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda12() As Double
        Get
            Return _qtVenda12
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda12 = value) Then
                _qtVenda12 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda13() As Double
        Get
            Return _qtVenda13
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda13 = value) Then
                _qtVenda13 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda14() As Double
        Get
            Return _qtVenda14
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda14 = value) Then
                _qtVenda14 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda15() As Double
        Get
            Return _qtVenda15
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda15 = value) Then
                _qtVenda15 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda16() As Double
        Get
            Return _qtVenda16
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda16 = value) Then
                _qtVenda16 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda17() As Double
        Get
            Return _qtVenda17
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda17 = value) Then
                _qtVenda17 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda18() As Double
        Get
            Return _qtVenda18
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda18 = value) Then
                _qtVenda18 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda19() As Double
        Get
            Return _qtVenda19
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda19 = value) Then
                _qtVenda19 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda2() As Double
        Get
            Return _qtVenda2
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda2 = value) Then
                _qtVenda2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda20() As Double
        Get
            Return _qtVenda20
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda20 = value) Then
                _qtVenda20 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda3() As Double
        Get
            Return _qtVenda3
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda3 = value) Then
                _qtVenda3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda4() As Double
        Get
            Return _qtVenda4
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda4 = value) Then
                _qtVenda4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda5() As Double
        Get
            Return _qtVenda5
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda5 = value) Then
                _qtVenda5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda6() As Double
        Get
            Return _qtVenda6
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda6 = value) Then
                _qtVenda6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda7() As Double
        Get
            Return _qtVenda7
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda7 = value) Then
                _qtVenda7 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda8() As Double
        Get
            Return _qtVenda8
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda8 = value) Then
                _qtVenda8 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda9() As Double
        Get
            Return _qtVenda9
        End Get
        Set(ByVal value As Double)
            If Not (_qtVenda9 = value) Then
                _qtVenda9 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVendaDia() As Double
        Get
            ' Example: slots holding 100 and 50 with this left at 0 are kept and saved as 100, 50
            ' and 0. Nothing here fills in 150.
            Return _qtVendaDia
        End Get
        Set(ByVal value As Double)
            If Not (_qtVendaDia = value) Then
                _qtVendaDia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeDisp() As Double
        Get
            ' Stored as given. Nothing here checks it against received volumes or stock.
            Return _qtVolumeDisp
        End Get
        Set(ByVal value As Double)
            If Not (_qtVolumeDisp = value) Then
                _qtVolumeDisp = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeRec1() As Double
        Get
            Return _qtVolumeRec1
        End Get
        Set(ByVal value As Double)
            If Not (_qtVolumeRec1 = value) Then
                _qtVolumeRec1 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeRec2() As Double
        Get
            Return _qtVolumeRec2
        End Get
        Set(ByVal value As Double)
            If Not (_qtVolumeRec2 = value) Then
                _qtVolumeRec2 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeRec3() As Double
        Get
            Return _qtVolumeRec3
        End Get
        Set(ByVal value As Double)
            If Not (_qtVolumeRec3 = value) Then
                _qtVolumeRec3 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeRec4() As Double
        Get
            Return _qtVolumeRec4
        End Get
        Set(ByVal value As Double)
            If Not (_qtVolumeRec4 = value) Then
                _qtVolumeRec4 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeRec5() As Double
        Get
            Return _qtVolumeRec5
        End Get
        Set(ByVal value As Double)
            If Not (_qtVolumeRec5 = value) Then
                _qtVolumeRec5 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVolumeRec6() As Double
        Get
            Return _qtVolumeRec6
        End Get
        Set(ByVal value As Double)
            If Not (_qtVolumeRec6 = value) Then
                _qtVolumeRec6 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlVendasAcuMes() As Decimal
        Get
            ' Decimal equality compares value, not scale. 1.0 and 1.00 are equal, so a change of
            ' scale alone does not set the flag.
            Return _vlVendasAcuMes
        End Get
        Set(ByVal value As Decimal)
            If Not (_vlVendasAcuMes = value) Then
                _vlVendasAcuMes = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlVendasDia() As Decimal
        Get
            ' Not checked against VlVendasAcuMes. A day value larger than the month value is
            ' accepted without complaint.
            Return _vlVendasDia
        End Get
        Set(ByVal value As Decimal)
            If Not (_vlVendasDia = value) Then
                _vlVendasDia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The checksum loaded with the row. _validar compares it with the stored value before an
    ''' update in Alteracao mode. Setting it does not mark the object as changed.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data setters, this has no comparison and no flag. Every assignment simply
            ' overwrites the value.
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the path taken by _salvar and whether _validar runs the checksum test. Limpar leaves
    ''' it unchanged.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            ' Assigning Alteracao switches on the checksum test in _validar for any caller, so
            ' even a direct _incluir call on an object in this mode runs that test.
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' While True, _validar returns before any rule runs, so writes proceed without the checksum
    ''' test. Limpar leaves it unchanged.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            ' A copy made by _clonarObjeto starts with this False. Copies only run _consultar,
            ' which does not validate, so the value has no effect there.
            _icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Shared with every copy made by _clonarObjeto, and passed to each DAL call.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False. It is set by any data setter that changes a value and cleared only at the end
    ''' of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' Read-only to callers, but DefinirBDados can still replace the handle after construction.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Construction is limited to the assembly. ByRef does not matter here: only the reference is
    ''' stored, and nothing is assigned back to the caller's variable.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Nothing else is set here. Strings stay Nothing, dates stay MinValue and
        ' _noBDFezAtualizacao stays 0, not -1, until Limpar or a load runs.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Resets every data field to its empty value by writing the fields directly. Because the
    ''' setters are bypassed, the changed flag keeps whatever value it had. NoEdicaoObjeto,
    ''' IcSincronizando and BDados are not reset, so a cleared object keeps its edit mode and
    ''' database handle.
    ''' </summary>
    Public Sub Limpar()
        ' Keys are reset too. After this call, _existe queries with zero codes and MinValue, and
        ' _consultar refuses to run until the keys are set again.
        _cdKardex = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _cdSisTubulacao = 0
        ' String.Empty is written, not Nothing, so every text getter on a cleared object returns
        ' an empty string.
        _dsJustificativa = String.Empty
        _dsJustifivativaQueJaExistia = String.Empty
        _dsObservacao1 = String.Empty
        _dsObservacao2 = String.Empty
        _dsObservacao3 = String.Empty
        _dsObservacao4 = String.Empty
        _dsObservacao5 = String.Empty
        _dsPrecos = String.Empty
        _dsTanques = String.Empty
        ' Nothing for a DateTime is DateTime.MinValue. _consultar rejects that value as a missing
        ' key until DtLmc is assigned again.
        _dtLmc = Nothing
        ' Note dates clear to MinValue, the same value a null Dt_NF column loads as.
        _dtNF1 = Nothing
        _dtNF2 = Nothing
        _dtNF3 = Nothing
        _dtNF4 = Nothing
        _dtNF5 = Nothing
        _dtNF6 = Nothing
        ' Flags clear to False, matching the value _consultar loads for a null flag column.
        _icAjustarDiferencaLMC = False
        _icDiferencaMenorQuePermitido = False
        _icIgnorarEstoqueAcimaCapacidadeTanque = False
        _icNaoConcluir = False
        _icPerguntarDiferencaAcimaPermitido = False
        ' IcSincronizado is cleared here but IcSincronizando is not. A cleared object that was
        ' marked as synchronizing keeps skipping validation.
        _icSincronizado = False
        _nmEstAbeTanq1 = String.Empty
        _nmEstAbeTanq2 = String.Empty
        _nmEstAbeTanq3 = String.Empty
        _nmEstAbeTanq4 = String.Empty
        _nmEstAbeTanq5 = String.Empty
        _nmEstAbeTanq6 = String.Empty
        _nmEstFecTanq1 = String.Empty
        _nmEstFecTanq2 = String.Empty
        _nmEstFecTanq3 = String.Empty
        _nmEstFecTanq4 = String.Empty
        _nmEstFecTanq5 = String.Empty
        _nmEstFecTanq6 = String.Empty
        _nmEstFecTanq7 = String.Empty
        _nmEstFecTanq8 = String.Empty
        _nmEstFecTanq9 = String.Empty
        _nmEstFecTanq10 = String.Empty
        _nmProduto = String.Empty
        _noAtualizacao = 0
        ' -1 is the empty value for this field, the same value _consultar uses for a null column.
        ' Every other counter here clears to 0.
        _noBDFezAtualizacao = -1
        ' Byte slots clear to 0. A nozzle slot of 0 is the same value a null column loads as.
        _noBico1 = 0
        _noBico10 = 0
        _noBico11 = 0
        _noBico12 = 0
        _noBico13 = 0
        _noBico14 = 0
        _noBico15 = 0
        _noBico16 = 0
        _noBico17 = 0
        _noBico18 = 0
        _noBico19 = 0
        _noBico2 = 0
        _noBico20 = 0
        _noBico3 = 0
        _noBico4 = 0
        _noBico5 = 0
        _noBico6 = 0
        _noBico7 = 0
        _noBico8 = 0
        _noBico9 = 0
        ' Meter readings clear to exactly 0.0, so they compare equal to a stored reading of 0.
        _noEncAbe1 = 0
        _noEncAbe10 = 0
        _noEncAbe11 = 0
        _noEncAbe12 = 0
        _noEncAbe13 = 0
        _noEncAbe14 = 0
        _noEncAbe15 = 0
        _noEncAbe16 = 0
        _noEncAbe17 = 0
        _noEncAbe18 = 0
        _noEncAbe19 = 0
        _noEncAbe2 = 0
        _noEncAbe20 = 0
        _noEncAbe3 = 0
        _noEncAbe4 = 0
        _noEncAbe5 = 0
        _noEncAbe6 = 0
        _noEncAbe7 = 0
        _noEncAbe8 = 0
        _noEncAbe9 = 0
        _noEncFec1 = 0
        _noEncFec10 = 0
        _noEncFec11 = 0
        _noEncFec12 = 0
        _noEncFec13 = 0
        _noEncFec14 = 0
        _noEncFec15 = 0
        _noEncFec16 = 0
        _noEncFec17 = 0
        _noEncFec18 = 0
        _noEncFec19 = 0
        _noEncFec2 = 0
        _noEncFec20 = 0
        _noEncFec3 = 0
        _noEncFec4 = 0
        _noEncFec5 = 0
        _noEncFec6 = 0
        _noEncFec7 = 0
        _noEncFec8 = 0
        _noEncFec9 = 0
        _noNF1 = 0
        _noNF2 = 0
        _noNF3 = 0
        _noNF4 = 0
        _noNF5 = 0
        _noNF6 = 0
        _noPagina = 0
        _noTanqDes1 = 0
        _noTanqDes2 = 0
        _noTanqDes3 = 0
        _noTanqDes4 = 0
        _noTanqDes5 = 0
        _noTanqDes6 = 0
        ' Tank slots clear in numeric order here, while the fields are declared in text order.
        ' Order makes no difference, because no assignment reads another field.
        _noTanque1 = String.Empty
        _noTanque2 = String.Empty
        _noTanque3 = String.Empty
        _noTanque4 = String.Empty
        _noTanque5 = String.Empty
        _noTanque6 = String.Empty
        _noTanque7 = String.Empty
        _noTanque8 = String.Empty
        _noTanque9 = String.Empty
        _noTanque10 = String.Empty
        _noTanque11 = String.Empty
        _noTanque12 = String.Empty
        _noTanque13 = String.Empty
        _noTanque14 = String.Empty
        _noTanque15 = String.Empty
        _noTanque16 = String.Empty
        _noTanque17 = String.Empty
        _noTanque18 = String.Empty
        _noTanque19 = String.Empty
        _noTanque20 = String.Empty
        _qtAfericoes1 = 0
        _qtAfericoes2 = 0
        _qtAfericoes3 = 0
        _qtAfericoes4 = 0
        _qtAfericoes5 = 0
        _qtAfericoes6 = 0
        _qtAfericoes7 = 0
        _qtAfericoes8 = 0
        _qtAfericoes9 = 0
        _qtAfericoes10 = 0
        _qtAfericoes11 = 0
        _qtAfericoes12 = 0
        _qtAfericoes13 = 0
        _qtAfericoes14 = 0
        _qtAfericoes15 = 0
        _qtAfericoes16 = 0
        _qtAfericoes17 = 0
        _qtAfericoes18 = 0
        _qtAfericoes19 = 0
        _qtAfericoes20 = 0
        _qtDiferenca = 0
        _qtDiferencaAConsiderar = 0
        _qtDiferencaConstatada = 0
        _qtDifrencaPermitida = 0
        _qtEstAbeTanq1 = 0
        _qtEstAbeTanq2 = 0
        _qtEstAbeTanq3 = 0
        _qtEstAbeTanq4 = 0
        _qtEstAbeTanq5 = 0
        _qtEstAbeTanq6 = 0
        _qtEstFecTanq1 = 0
        _qtEstFecTanq2 = 0
        _qtEstFecTanq3 = 0
        _qtEstFecTanq4 = 0
        _qtEstFecTanq5 = 0
        _qtEstFecTanq6 = 0
        _qtEstoque = 0
        _qtEstoqueEscritural = 0
        _qtEstoqueFechamento = 0
        _qtEstoqueSisTubulacaoAntesAlteracao = 0
        _qtPerdasSobras = 0
        _qtTotEstAbertura = 0
        _qtTotEstFechamento = 0
        _qtTotVolumeRec = 0
        _qtVenda1 = 0
        _qtVenda10 = 0
        _qtVenda11 = 0
        _qtVenda12 = 0
        _qtVenda13 = 0
        _qtVenda14 = 0
        _qtVenda15 = 0
        _qtVenda16 = 0
        _qtVenda17 = 0
        _qtVenda18 = 0
        _qtVenda19 = 0
        _qtVenda2 = 0
        _qtVenda20 = 0
        _qtVenda3 = 0
        _qtVenda4 = 0
        _qtVenda5 = 0
        _qtVenda6 = 0
        _qtVenda7 = 0
        _qtVenda8 = 0
        _qtVenda9 = 0
        _qtVendaDia = 0
        _qtVolumeDisp = 0
        _qtVolumeRec1 = 0
        _qtVolumeRec2 = 0
        _qtVolumeRec3 = 0
        _qtVolumeRec4 = 0
        _qtVolumeRec5 = 0
        _qtVolumeRec6 = 0
        ' Both money totals clear to Decimal zero, which compares equal to a stored 0.00.
        _vlVendasAcuMes = 0
        _vlVendasDia = 0
        ' After clearing, NoCheckSum is 0. An update in Alteracao mode then passes _validar only
        ' if the stored checksum is also 0.
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once any data property setter has changed a value since the last successful _consultar.
    ''' Limpar does not reset it, and NoCheckSum, NoEdicaoObjeto and IcSincronizando never set it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        ' Reports on the whole object. A caller cannot learn from it which field changed, or
        ' whether the values now match the stored row again.
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database handle used by every later query. Copies made earlier by _clonarObjeto
    ''' keep the handle they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Nothing checks the new handle. Every DAL call from this point on uses it as given.
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row stored for CdPessoaUsuaria, CdProduto and DtLmc into this object through the
    ''' property setters, then clears the changed flag. If no row matches, every field keeps the
    ''' value it had before the call. The changed flag is still cleared in that case, so an empty
    ''' result looks like a clean load.
    ''' </summary>
    Friend Sub _consultar()

        ' All three keys must be set before the query. A DtLmc equal to Nothing here means
        ' DateTime.MinValue, which is the value Limpar leaves, so a cleared object cannot be
        ' loaded until DtLmc is assigned.
        If (CdPessoaUsuaria = 0 OrElse CdProduto = 0) OrElse DtLmc = Nothing Then
            ' A plain Exception, not ErroValidacaoException, so callers that catch only validation
            ' errors do not catch this one. Negative codes pass the test, and only 0 is refused.
            Throw New Exception("Erro na consulta da LmcEmAndamento, não foi informado o código para pesquisa")
        End If

        ' A new DAL is obtained for each call. The object keeps no DAL instance between calls.
        Dim dal = FabricaDeDados.FabricarLmcEmAndamentoDAL()
        ' The reader starts as Nothing so the Finally block can tell whether the DAL call returned
        ' a reader before failing.
        Dim reader As DbDataReader = Nothing

        ' The Try exists mainly for the Finally that closes the reader. The Catch only passes the
        ' same exception object on.
        Try

            ' The DAL receives the three keys and BDados. Only the first row of the result is
            ' read; any further rows are ignored.
            reader = dal._consultar(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            ' With no matching row, none of the assignments below run. The object is neither
            ' cleared nor marked as missing, so a caller must not take unchanged values as proof
            ' that a row was found.
            If reader.Read Then

                ' Each column follows the same rule: a database null becomes the field's empty
                ' value (0, String.Empty, False or Nothing). Otherwise the reader's Object is
                ' converted to the property type. Reading a column by name throws if the result
                ' set lacks that column, so the DAL query must return every column named here.
                If Not (reader("Cd_Kardex") Is DBNull.Value) Then
                    ' The reader's Object is converted to Integer when it is assigned. If a later
                    ' column fails, fields assigned before it keep their new values and the rest
                    ' keep their old ones.
                    CdKardex = reader("Cd_Kardex")
                Else
                    ' Zero matches the value Limpar sets for this code.
                    CdKardex = 0
                End If

                ' Testing with Is against DBNull.Value works because readers return the single
                ' shared DBNull instance for null columns.
                If Not (reader("Cd_PessoaUsuaria") Is DBNull.Value) Then
                    ' The key columns are read back from the row and overwrite the values used for
                    ' the query. After a successful load, the keys reflect the stored row.
                    CdPessoaUsuaria = reader("Cd_PessoaUsuaria")
                Else
                    ' A null user code leaves 0 here, so _consultar on this object refuses to run
                    ' again until the code is set.
                    CdPessoaUsuaria = 0
                End If

                If Not (reader("Cd_Produto") Is DBNull.Value) Then
                    ' The product key is read back here. If it is null, CdProduto becomes 0 and
                    ' the next _consultar on this object throws.
                    CdProduto = reader("Cd_Produto")
                Else
                    CdProduto = 0
                End If

                If Not (reader("Cd_SisTubulacao") Is DBNull.Value) Then
                    ' Converted to Integer like the other codes. The load does not compare it with
                    ' anything.
                    CdSisTubulacao = reader("Cd_SisTubulacao")
                Else
                    CdSisTubulacao = 0
                End If

                If Not (reader("Ds_Justificativa") Is DBNull.Value) Then
                    ' A column of another type is converted to its text form when assigned to this
                    ' String property.
                    DsJustificativa = reader("Ds_Justificativa")
                Else
                    ' A null column gives String.Empty, not Nothing, so this getter returns a
                    ' string after every load that finds a row.
                    DsJustificativa = String.Empty
                End If

                If Not (reader("Ds_JustifivativaQueJaExistia") Is DBNull.Value) Then
                    DsJustifivativaQueJaExistia = reader("Ds_JustifivativaQueJaExistia")
                Else
                    DsJustifivativaQueJaExistia = String.Empty
                End If

                If Not (reader("Ds_Observacao1") Is DBNull.Value) Then
                    DsObservacao1 = reader("Ds_Observacao1")
                Else
                    DsObservacao1 = String.Empty
                End If

                If Not (reader("Ds_Observacao2") Is DBNull.Value) Then
                    DsObservacao2 = reader("Ds_Observacao2")
                Else
                    DsObservacao2 = String.Empty
                End If

                If Not (reader("Ds_Observacao3") Is DBNull.Value) Then
                    DsObservacao3 = reader("Ds_Observacao3")
                Else
                    DsObservacao3 = String.Empty
                End If

                If Not (reader("Ds_Observacao4") Is DBNull.Value) Then
                    DsObservacao4 = reader("Ds_Observacao4")
                Else
                    DsObservacao4 = String.Empty
                End If

                If Not (reader("Ds_Observacao5") Is DBNull.Value) Then
                    DsObservacao5 = reader("Ds_Observacao5")
                Else
                    DsObservacao5 = String.Empty
                End If

                If Not (reader("Ds_Precos") Is DBNull.Value) Then
                    DsPrecos = reader("Ds_Precos")
                Else
                    DsPrecos = String.Empty
                End If

                If Not (reader("Ds_Tanques") Is DBNull.Value) Then
                    DsTanques = reader("Ds_Tanques")
                Else
                    DsTanques = String.Empty
                End If

                If Not (reader("Dt_Lmc") Is DBNull.Value) Then
                    ' DtLmc is replaced with the stored value, including any time part it carries.
                    ' Later calls to _existe, _excluir and _obterNoCheckSum use this stored value.
                    DtLmc = reader("Dt_Lmc")
                Else
                    ' A null stored date sets DtLmc to MinValue, which the next _consultar on this
                    ' object rejects as a missing key.
                    DtLmc = Nothing
                End If

                If Not (reader("Dt_NF1") Is DBNull.Value) Then
                    ' Dates convert from the reader's Object to DateTime when assigned. A value
                    ' that is not a date makes the assignment throw and ends the load here.
                    DtNF1 = reader("Dt_NF1")
                Else
                    DtNF1 = Nothing
                End If

                If Not (reader("Dt_NF2") Is DBNull.Value) Then
                    DtNF2 = reader("Dt_NF2")
                Else
                    DtNF2 = Nothing
                End If

                If Not (reader("Dt_NF3") Is DBNull.Value) Then
                    DtNF3 = reader("Dt_NF3")
                Else
                    DtNF3 = Nothing
                End If

                If Not (reader("Dt_NF4") Is DBNull.Value) Then
                    DtNF4 = reader("Dt_NF4")
                Else
                    DtNF4 = Nothing
                End If

                If Not (reader("Dt_NF5") Is DBNull.Value) Then
                    DtNF5 = reader("Dt_NF5")
                Else
                    DtNF5 = Nothing
                End If

                If Not (reader("Dt_NF6") Is DBNull.Value) Then
                    DtNF6 = reader("Dt_NF6")
                Else
                    DtNF6 = Nothing
                End If

                ' Flag columns are converted to Boolean. A null flag reads as False, the same
                ' value Limpar sets.
                If Not (reader("Ic_AjustarDiferencaLMC") Is DBNull.Value) Then
                    ' A numeric column converts to Boolean with 0 giving False and any other
                    ' number giving True.
                    IcAjustarDiferencaLMC = reader("Ic_AjustarDiferencaLMC")
                Else
                    IcAjustarDiferencaLMC = False
                End If

                If Not (reader("Ic_DiferencaMenorQuePermitido") Is DBNull.Value) Then
                    IcDiferencaMenorQuePermitido = reader("Ic_DiferencaMenorQuePermitido")
                Else
                    IcDiferencaMenorQuePermitido = False
                End If

                If Not (reader("Ic_IgnorarEstoqueAcimaCapacidadeTanque") Is DBNull.Value) Then
                    IcIgnorarEstoqueAcimaCapacidadeTanque = reader("Ic_IgnorarEstoqueAcimaCapacidadeTanque")
                Else
                    IcIgnorarEstoqueAcimaCapacidadeTanque = False
                End If

                If Not (reader("Ic_NaoConcluir") Is DBNull.Value) Then
                    IcNaoConcluir = reader("Ic_NaoConcluir")
                Else
                    IcNaoConcluir = False
                End If

                If Not (reader("Ic_PerguntarDiferencaAcimaPermitido") Is DBNull.Value) Then
                    IcPerguntarDiferencaAcimaPermitido = reader("Ic_PerguntarDiferencaAcimaPermitido")
                Else
                    IcPerguntarDiferencaAcimaPermitido = False
                End If

                If Not (reader("Ic_Sincronizado") Is DBNull.Value) Then
                    IcSincronizado = reader("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If Not (reader("Nm_EstAbeTanq1") Is DBNull.Value) Then
                    NmEstAbeTanq1 = reader("Nm_EstAbeTanq1")
                Else
                    NmEstAbeTanq1 = String.Empty
                End If

                If Not (reader("Nm_EstAbeTanq2") Is DBNull.Value) Then
                    NmEstAbeTanq2 = reader("Nm_EstAbeTanq2")
                Else
                    NmEstAbeTanq2 = String.Empty
                End If

                If Not (reader("Nm_EstAbeTanq3") Is DBNull.Value) Then
                    NmEstAbeTanq3 = reader("Nm_EstAbeTanq3")
                Else
                    NmEstAbeTanq3 = String.Empty
                End If

                If Not (reader("Nm_EstAbeTanq4") Is DBNull.Value) Then
                    NmEstAbeTanq4 = reader("Nm_EstAbeTanq4")
                Else
                    NmEstAbeTanq4 = String.Empty
                End If

                If Not (reader("Nm_EstAbeTanq5") Is DBNull.Value) Then
                    NmEstAbeTanq5 = reader("Nm_EstAbeTanq5")
                Else
                    NmEstAbeTanq5 = String.Empty
                End If

                If Not (reader("Nm_EstAbeTanq6") Is DBNull.Value) Then
                    NmEstAbeTanq6 = reader("Nm_EstAbeTanq6")
                Else
                    NmEstAbeTanq6 = String.Empty
                End If

                If Not (reader("Nm_EstFecTanq1") Is DBNull.Value) Then
                    NmEstFecTanq1 = reader("Nm_EstFecTanq1")
                Else
                    NmEstFecTanq1 = String.Empty
                End If

                If Not (reader("Nm_EstFecTanq2") Is DBNull.Value) Then
                    NmEstFecTanq2 = reader("Nm_EstFecTanq2")
                Else
                    NmEstFecTanq2 = String.Empty
                End If

                If Not (reader("Nm_EstFecTanq3") Is DBNull.Value) Then
                    NmEstFecTanq3 = reader("Nm_EstFecTanq3")
                Else
                    NmEstFecTanq3 = String.Empty
                End If

                If Not (reader("Nm_EstFecTanq4") Is DBNull.Value) Then
                    NmEstFecTanq4 = reader("Nm_EstFecTanq4")
                Else
                    NmEstFecTanq4 = String.Empty
                End If

                If Not (reader("Nm_EstFecTanq5") Is DBNull.Value) Then
                    NmEstFecTanq5 = reader("Nm_EstFecTanq5")
                Else
                    NmEstFecTanq5 = String.Empty
                End If

                If Not (reader("Nm_EstFecTanq6") Is DBNull.Value) Then
                    NmEstFecTanq6 = reader("Nm_EstFecTanq6")
                Else
                    NmEstFecTanq6 = String.Empty
                End If

                If Not (reader("Nm_Produto") Is DBNull.Value) Then
                    NmProduto = reader("Nm_Produto")
                Else
                    NmProduto = String.Empty
                End If

                ' NoAtualizacao is loaded here but is not part of the equality test in
                ' _objetoEIgual.
                If Not (reader("No_Atualizacao") Is DBNull.Value) Then
                    ' Any value convertible to Integer is accepted. There is no range check.
                    NoAtualizacao = reader("No_Atualizacao")
                Else
                    NoAtualizacao = 0
                End If

                ' A null NoBDFezAtualizacao becomes -1, not 0, matching Limpar. Code that tests
                ' for "not set" on this field must test for -1.
                If Not (reader("No_BDFezAtualizacao") Is DBNull.Value) Then
                    ' A stored 0 stays 0 and remains distinct from the -1 given to a null column.
                    NoBDFezAtualizacao = reader("No_BDFezAtualizacao")
                Else
                    NoBDFezAtualizacao = -1
                End If

                ' The reader value is converted to Brivilio assignment. A stored value outside 0
                ' to 255 raises OverflowException and aborts the whole load partway through.
                If Not (reader("No_Bico1") Is DBNull.Value) Then
                    NoBico1 = reader("No_Bico1")
                Else
                    ' A null nozzle slot loads as 0, the same value Limpar sets.
                    NoBico1 = 0
                End If

                If Not (reader("No_Bico10") Is DBNull.Value) Then
                    NoBico10 = reader("No_Bico10")
                Else
                    NoBico10 = 0
                End If

                If Not (reader("No_Bico11") Is DBNull.Value) Then
                    NoBico11 = reader("No_Bico11")
                Else
                    NoBico11 = 0
                End If

                If Not (reader("No_Bico12") Is DBNull.Value) Then
                    NoBico12 = reader("No_Bico12")
                Else
                    NoBico12 = 0
                End If

                If Not (reader("No_Bico13") Is DBNull.Value) Then
                    NoBico13 = reader("No_Bico13")
                Else
                    NoBico13 = 0
                End If

                If Not (reader("No_Bico14") Is DBNull.Value) Then
                    NoBico14 = reader("No_Bico14")
                Else
                    NoBico14 = 0
                End If

                If Not (reader("No_Bico15") Is DBNull.Value) Then
                    NoBico15 = reader("No_Bico15")
                Else
                    NoBico15 = 0
                End If

                If Not (reader("No_Bico16") Is DBNull.Value) Then
                    NoBico16 = reader("No_Bico16")
                Else
                    NoBico16 = 0
                End If

                If Not (reader("No_Bico17") Is DBNull.Value) Then
                    NoBico17 = reader("No_Bico17")
                Else
                    NoBico17 = 0
                End If

                If Not (reader("No_Bico18") Is DBNull.Value) Then
                    NoBico18 = reader("No_Bico18")
                Else
                    NoBico18 = 0
                End If

                If Not (reader("No_Bico19") Is DBNull.Value) Then
                    NoBico19 = reader("No_Bico19")
                Else
                    NoBico19 = 0
                End If

                If Not (reader("No_Bico2") Is DBNull.Value) Then
                    NoBico2 = reader("No_Bico2")
                Else
                    NoBico2 = 0
                End If

                If Not (reader("No_Bico20") Is DBNull.Value) Then
                    NoBico20 = reader("No_Bico20")
                Else
                    NoBico20 = 0
                End If

                If Not (reader("No_Bico3") Is DBNull.Value) Then
                    NoBico3 = reader("No_Bico3")
                Else
                    NoBico3 = 0
                End If

                If Not (reader("No_Bico4") Is DBNull.Value) Then
                    NoBico4 = reader("No_Bico4")
                Else
                    NoBico4 = 0
                End If

                If Not (reader("No_Bico5") Is DBNull.Value) Then
                    NoBico5 = reader("No_Bico5")
                Else
                    NoBico5 = 0
                End If

                If Not (reader("No_Bico6") Is DBNull.Value) Then
                    NoBico6 = reader("No_Bico6")
                Else
                    NoBico6 = 0
                End If

                If Not (reader("No_Bico7") Is DBNull.Value) Then
                    NoBico7 = reader("No_Bico7")
                Else
                    NoBico7 = 0
                End If

                If Not (reader("No_Bico8") Is DBNull.Value) Then
                    NoBico8 = reader("No_Bico8")
                Else
                    NoBico8 = 0
                End If

                If Not (reader("No_Bico9") Is DBNull.Value) Then
                    NoBico9 = reader("No_Bico9")
                Else
                    NoBico9 = 0
                End If

                ' Meter readings convert to Double. A null reading becomes 0, which the comparison
                ' cannot tell apart from a real zero reading.
                If Not (reader("No_EncAbe1") Is DBNull.Value) Then
                    ' Converted to Double when assigned. If the column is Decimal, digits beyond
                    ' Double precision are lost here, and the later exact comparison sees the
                    ' rounded value.
                    NoEncAbe1 = reader("No_EncAbe1")
                Else
                    NoEncAbe1 = 0
                End If

                If Not (reader("No_EncAbe10") Is DBNull.Value) Then
                    NoEncAbe10 = reader("No_EncAbe10")
                Else
                    NoEncAbe10 = 0
                End If

                If Not (reader("No_EncAbe11") Is DBNull.Value) Then
                    NoEncAbe11 = reader("No_EncAbe11")
                Else
                    NoEncAbe11 = 0
                End If

                If Not (reader("No_EncAbe12") Is DBNull.Value) Then
                    NoEncAbe12 = reader("No_EncAbe12")
                Else
                    NoEncAbe12 = 0
                End If

                If Not (reader("No_EncAbe13") Is DBNull.Value) Then
                    NoEncAbe13 = reader("No_EncAbe13")
                Else
                    NoEncAbe13 = 0
                End If

                If Not (reader("No_EncAbe14") Is DBNull.Value) Then
                    NoEncAbe14 = reader("No_EncAbe14")
                Else
                    NoEncAbe14 = 0
                End If

                If Not (reader("No_EncAbe15") Is DBNull.Value) Then
                    NoEncAbe15 = reader("No_EncAbe15")
                Else
                    NoEncAbe15 = 0
                End If

                If Not (reader("No_EncAbe16") Is DBNull.Value) Then
                    NoEncAbe16 = reader("No_EncAbe16")
                Else
                    NoEncAbe16 = 0
                End If

                If Not (reader("No_EncAbe17") Is DBNull.Value) Then
                    NoEncAbe17 = reader("No_EncAbe17")
                Else
                    NoEncAbe17 = 0
                End If

                If Not (reader("No_EncAbe18") Is DBNull.Value) Then
                    NoEncAbe18 = reader("No_EncAbe18")
                Else
                    NoEncAbe18 = 0
                End If

                If Not (reader("No_EncAbe19") Is DBNull.Value) Then
                    NoEncAbe19 = reader("No_EncAbe19")
                Else
                    NoEncAbe19 = 0
                End If

                If Not (reader("No_EncAbe2") Is DBNull.Value) Then
                    NoEncAbe2 = reader("No_EncAbe2")
                Else
                    NoEncAbe2 = 0
                End If

                If Not (reader("No_EncAbe20") Is DBNull.Value) Then
                    NoEncAbe20 = reader("No_EncAbe20")
                Else
                    NoEncAbe20 = 0
                End If

                If Not (reader("No_EncAbe3") Is DBNull.Value) Then
                    NoEncAbe3 = reader("No_EncAbe3")
                Else
                    NoEncAbe3 = 0
                End If

                If Not (reader("No_EncAbe4") Is DBNull.Value) Then
                    NoEncAbe4 = reader("No_EncAbe4")
                Else
                    NoEncAbe4 = 0
                End If

                If Not (reader("No_EncAbe5") Is DBNull.Value) Then
                    NoEncAbe5 = reader("No_EncAbe5")
                Else
                    NoEncAbe5 = 0
                End If

                If Not (reader("No_EncAbe6") Is DBNull.Value) Then
                    NoEncAbe6 = reader("No_EncAbe6")
                Else
                    NoEncAbe6 = 0
                End If

                If Not (reader("No_EncAbe7") Is DBNull.Value) Then
                    NoEncAbe7 = reader("No_EncAbe7")
                Else
                    NoEncAbe7 = 0
                End If

                If Not (reader("No_EncAbe8") Is DBNull.Value) Then
                    NoEncAbe8 = reader("No_EncAbe8")
                Else
                    NoEncAbe8 = 0
                End If

                If Not (reader("No_EncAbe9") Is DBNull.Value) Then
                    NoEncAbe9 = reader("No_EncAbe9")
                Else
                    NoEncAbe9 = 0
                End If

                If Not (reader("No_EncFec1") Is DBNull.Value) Then
                    ' Closing readings load after all twenty opening readings. A failure in this
                    ' group leaves the opening readings already replaced.
                    NoEncFec1 = reader("No_EncFec1")
                Else
                    NoEncFec1 = 0
                End If

                If Not (reader("No_EncFec10") Is DBNull.Value) Then
                    NoEncFec10 = reader("No_EncFec10")
                Else
                    NoEncFec10 = 0
                End If

                If Not (reader("No_EncFec11") Is DBNull.Value) Then
                    NoEncFec11 = reader("No_EncFec11")
                Else
                    NoEncFec11 = 0
                End If

                If Not (reader("No_EncFec12") Is DBNull.Value) Then
                    NoEncFec12 = reader("No_EncFec12")
                Else
                    NoEncFec12 = 0
                End If

                If Not (reader("No_EncFec13") Is DBNull.Value) Then
                    NoEncFec13 = reader("No_EncFec13")
                Else
                    NoEncFec13 = 0
                End If

                If Not (reader("No_EncFec14") Is DBNull.Value) Then
                    NoEncFec14 = reader("No_EncFec14")
                Else
                    NoEncFec14 = 0
                End If

                If Not (reader("No_EncFec15") Is DBNull.Value) Then
                    NoEncFec15 = reader("No_EncFec15")
                Else
                    NoEncFec15 = 0
                End If

                If Not (reader("No_EncFec16") Is DBNull.Value) Then
                    NoEncFec16 = reader("No_EncFec16")
                Else
                    NoEncFec16 = 0
                End If

                If Not (reader("No_EncFec17") Is DBNull.Value) Then
                    NoEncFec17 = reader("No_EncFec17")
                Else
                    NoEncFec17 = 0
                End If

                If Not (reader("No_EncFec18") Is DBNull.Value) Then
                    NoEncFec18 = reader("No_EncFec18")
                Else
                    NoEncFec18 = 0
                End If

                If Not (reader("No_EncFec19") Is DBNull.Value) Then
                    NoEncFec19 = reader("No_EncFec19")
                Else
                    NoEncFec19 = 0
                End If

                If Not (reader("No_EncFec2") Is DBNull.Value) Then
                    NoEncFec2 = reader("No_EncFec2")
                Else
                    NoEncFec2 = 0
                End If

                If Not (reader("No_EncFec20") Is DBNull.Value) Then
                    NoEncFec20 = reader("No_EncFec20")
                Else
                    NoEncFec20 = 0
                End If

                If Not (reader("No_EncFec3") Is DBNull.Value) Then
                    NoEncFec3 = reader("No_EncFec3")
                Else
                    NoEncFec3 = 0
                End If

                If Not (reader("No_EncFec4") Is DBNull.Value) Then
                    NoEncFec4 = reader("No_EncFec4")
                Else
                    NoEncFec4 = 0
                End If

                If Not (reader("No_EncFec5") Is DBNull.Value) Then
                    NoEncFec5 = reader("No_EncFec5")
                Else
                    NoEncFec5 = 0
                End If

                If Not (reader("No_EncFec6") Is DBNull.Value) Then
                    NoEncFec6 = reader("No_EncFec6")
                Else
                    NoEncFec6 = 0
                End If

                If Not (reader("No_EncFec7") Is DBNull.Value) Then
                    NoEncFec7 = reader("No_EncFec7")
                Else
                    NoEncFec7 = 0
                End If

                If Not (reader("No_EncFec8") Is DBNull.Value) Then
                    NoEncFec8 = reader("No_EncFec8")
                Else
                    NoEncFec8 = 0
                End If

                If Not (reader("No_EncFec9") Is DBNull.Value) Then
                    NoEncFec9 = reader("No_EncFec9")
                Else
                    NoEncFec9 = 0
                End If

                ' NF numbers convert to Integer. A null becomes 0, the same value Limpar sets for
                ' an unused slot.
                If Not (reader("No_NF1") Is DBNull.Value) Then
                    NoNF1 = reader("No_NF1")
                Else
                    NoNF1 = 0
                End If

                If Not (reader("No_NF2") Is DBNull.Value) Then
                    NoNF2 = reader("No_NF2")
                Else
                    NoNF2 = 0
                End If

                If Not (reader("No_NF3") Is DBNull.Value) Then
                    NoNF3 = reader("No_NF3")
                Else
                    NoNF3 = 0
                End If

                If Not (reader("No_NF4") Is DBNull.Value) Then
                    NoNF4 = reader("No_NF4")
                Else
                    NoNF4 = 0
                End If

                If Not (reader("No_NF5") Is DBNull.Value) Then
                    NoNF5 = reader("No_NF5")
                Else
                    NoNF5 = 0
                End If

                If Not (reader("No_NF6") Is DBNull.Value) Then
                    NoNF6 = reader("No_NF6")
                Else
                    NoNF6 = 0
                End If

                If Not (reader("No_Pagina") Is DBNull.Value) Then
                    ' Converted to Integer like the note numbers. A value too large for Int32
                    ' stops the load here.
                    NoPagina = reader("No_Pagina")
                Else
                    NoPagina = 0
                End If

                ' As with the nozzle slots, each NoTanqDes value must fit in a Byte or the load
                ' stops with OverflowException.
                If Not (reader("No_TanqDes1") Is DBNull.Value) Then
                    NoTanqDes1 = reader("No_TanqDes1")
                Else
                    NoTanqDes1 = 0
                End If

                If Not (reader("No_TanqDes2") Is DBNull.Value) Then
                    NoTanqDes2 = reader("No_TanqDes2")
                Else
                    NoTanqDes2 = 0
                End If

                If Not (reader("No_TanqDes3") Is DBNull.Value) Then
                    NoTanqDes3 = reader("No_TanqDes3")
                Else
                    NoTanqDes3 = 0
                End If

                If Not (reader("No_TanqDes4") Is DBNull.Value) Then
                    NoTanqDes4 = reader("No_TanqDes4")
                Else
                    NoTanqDes4 = 0
                End If

                If Not (reader("No_TanqDes5") Is DBNull.Value) Then
                    NoTanqDes5 = reader("No_TanqDes5")
                Else
                    NoTanqDes5 = 0
                End If

                If Not (reader("No_TanqDes6") Is DBNull.Value) Then
                    NoTanqDes6 = reader("No_TanqDes6")
                Else
                    NoTanqDes6 = 0
                End If

                ' NoTanque slots are Strings here. A null becomes String.Empty, so an empty tank
                ' slot and a null one load identically.
                If Not (reader("No_Tanque1") Is DBNull.Value) Then
                    ' A String slot takes the column value as text. The later comparison treats
                    ' that text as a whole string.
                    NoTanque1 = reader("No_Tanque1")
                Else
                    NoTanque1 = String.Empty
                End If

                If Not (reader("No_Tanque10") Is DBNull.Value) Then
                    NoTanque10 = reader("No_Tanque10")
                Else
                    NoTanque10 = String.Empty
                End If

                If Not (reader("No_Tanque11") Is DBNull.Value) Then
                    NoTanque11 = reader("No_Tanque11")
                Else
                    NoTanque11 = String.Empty
                End If

                If Not (reader("No_Tanque12") Is DBNull.Value) Then
                    NoTanque12 = reader("No_Tanque12")
                Else
                    NoTanque12 = String.Empty
                End If

                If Not (reader("No_Tanque13") Is DBNull.Value) Then
                    NoTanque13 = reader("No_Tanque13")
                Else
                    NoTanque13 = String.Empty
                End If

                If Not (reader("No_Tanque14") Is DBNull.Value) Then
                    NoTanque14 = reader("No_Tanque14")
                Else
                    NoTanque14 = String.Empty
                End If

                If Not (reader("No_Tanque15") Is DBNull.Value) Then
                    NoTanque15 = reader("No_Tanque15")
                Else
                    NoTanque15 = String.Empty
                End If

                If Not (reader("No_Tanque16") Is DBNull.Value) Then
                    NoTanque16 = reader("No_Tanque16")
                Else
                    NoTanque16 = String.Empty
                End If

                If Not (reader("No_Tanque17") Is DBNull.Value) Then
                    NoTanque17 = reader("No_Tanque17")
                Else
                    NoTanque17 = String.Empty
                End If

                If Not (reader("No_Tanque18") Is DBNull.Value) Then
                    NoTanque18 = reader("No_Tanque18")
                Else
                    NoTanque18 = String.Empty
                End If

                If Not (reader("No_Tanque19") Is DBNull.Value) Then
                    NoTanque19 = reader("No_Tanque19")
                Else
                    NoTanque19 = String.Empty
                End If

                If Not (reader("No_Tanque2") Is DBNull.Value) Then
                    NoTanque2 = reader("No_Tanque2")
                Else
                    NoTanque2 = String.Empty
                End If

                If Not (reader("No_Tanque20") Is DBNull.Value) Then
                    NoTanque20 = reader("No_Tanque20")
                Else
                    NoTanque20 = String.Empty
                End If

                If Not (reader("No_Tanque3") Is DBNull.Value) Then
                    NoTanque3 = reader("No_Tanque3")
                Else
                    NoTanque3 = String.Empty
                End If

                If Not (reader("No_Tanque4") Is DBNull.Value) Then
                    NoTanque4 = reader("No_Tanque4")
                Else
                    NoTanque4 = String.Empty
                End If

                If Not (reader("No_Tanque5") Is DBNull.Value) Then
                    NoTanque5 = reader("No_Tanque5")
                Else
                    NoTanque5 = String.Empty
                End If

                If Not (reader("No_Tanque6") Is DBNull.Value) Then
                    NoTanque6 = reader("No_Tanque6")
                Else
                    NoTanque6 = String.Empty
                End If

                If Not (reader("No_Tanque7") Is DBNull.Value) Then
                    NoTanque7 = reader("No_Tanque7")
                Else
                    NoTanque7 = String.Empty
                End If

                If Not (reader("No_Tanque8") Is DBNull.Value) Then
                    NoTanque8 = reader("No_Tanque8")
                Else
                    NoTanque8 = String.Empty
                End If

                If Not (reader("No_Tanque9") Is DBNull.Value) Then
                    NoTanque9 = reader("No_Tanque9")
                Else
                    NoTanque9 = String.Empty
                End If

                If Not (reader("Qt_Afericoes1") Is DBNull.Value) Then
                    QtAfericoes1 = reader("Qt_Afericoes1")
                Else
                    QtAfericoes1 = 0
                End If

                If Not (reader("Qt_Afericoes10") Is DBNull.Value) Then
                    QtAfericoes10 = reader("Qt_Afericoes10")
                Else
                    QtAfericoes10 = 0
                End If

                If Not (reader("Qt_Afericoes11") Is DBNull.Value) Then
                    QtAfericoes11 = reader("Qt_Afericoes11")
                Else
                    QtAfericoes11 = 0
                End If

                If Not (reader("Qt_Afericoes12") Is DBNull.Value) Then
                    QtAfericoes12 = reader("Qt_Afericoes12")
                Else
                    QtAfericoes12 = 0
                End If

                If Not (reader("Qt_Afericoes13") Is DBNull.Value) Then
                    QtAfericoes13 = reader("Qt_Afericoes13")
                Else
                    QtAfericoes13 = 0
                End If

                If Not (reader("Qt_Afericoes14") Is DBNull.Value) Then
                    QtAfericoes14 = reader("Qt_Afericoes14")
                Else
                    QtAfericoes14 = 0
                End If

                If Not (reader("Qt_Afericoes15") Is DBNull.Value) Then
                    QtAfericoes15 = reader("Qt_Afericoes15")
                Else
                    QtAfericoes15 = 0
                End If

                If Not (reader("Qt_Afericoes16") Is DBNull.Value) Then
                    QtAfericoes16 = reader("Qt_Afericoes16")
                Else
                    QtAfericoes16 = 0
                End If

                If Not (reader("Qt_Afericoes17") Is DBNull.Value) Then
                    QtAfericoes17 = reader("Qt_Afericoes17")
                Else
                    QtAfericoes17 = 0
                End If

                If Not (reader("Qt_Afericoes18") Is DBNull.Value) Then
                    QtAfericoes18 = reader("Qt_Afericoes18")
                Else
                    QtAfericoes18 = 0
                End If

                If Not (reader("Qt_Afericoes19") Is DBNull.Value) Then
                    QtAfericoes19 = reader("Qt_Afericoes19")
                Else
                    QtAfericoes19 = 0
                End If

                If Not (reader("Qt_Afericoes2") Is DBNull.Value) Then
                    QtAfericoes2 = reader("Qt_Afericoes2")
                Else
                    QtAfericoes2 = 0
                End If

                If Not (reader("Qt_Afericoes20") Is DBNull.Value) Then
                    QtAfericoes20 = reader("Qt_Afericoes20")
                Else
                    QtAfericoes20 = 0
                End If

                If Not (reader("Qt_Afericoes3") Is DBNull.Value) Then
                    QtAfericoes3 = reader("Qt_Afericoes3")
                Else
                    QtAfericoes3 = 0
                End If

                If Not (reader("Qt_Afericoes4") Is DBNull.Value) Then
                    QtAfericoes4 = reader("Qt_Afericoes4")
                Else
                    QtAfericoes4 = 0
                End If

                If Not (reader("Qt_Afericoes5") Is DBNull.Value) Then
                    QtAfericoes5 = reader("Qt_Afericoes5")
                Else
                    QtAfericoes5 = 0
                End If

                If Not (reader("Qt_Afericoes6") Is DBNull.Value) Then
                    QtAfericoes6 = reader("Qt_Afericoes6")
                Else
                    QtAfericoes6 = 0
                End If

                If Not (reader("Qt_Afericoes7") Is DBNull.Value) Then
                    QtAfericoes7 = reader("Qt_Afericoes7")
                Else
                    QtAfericoes7 = 0
                End If

                If Not (reader("Qt_Afericoes8") Is DBNull.Value) Then
                    QtAfericoes8 = reader("Qt_Afericoes8")
                Else
                    QtAfericoes8 = 0
                End If

                If Not (reader("Qt_Afericoes9") Is DBNull.Value) Then
                    QtAfericoes9 = reader("Qt_Afericoes9")
                Else
                    QtAfericoes9 = 0
                End If

                If Not (reader("Qt_Diferenca") Is DBNull.Value) Then
                    ' Difference values are loaded as stored. None is recomputed from the stock or
                    ' sale columns during the load.
                    QtDiferenca = reader("Qt_Diferenca")
                Else
                    QtDiferenca = 0
                End If

                If Not (reader("Qt_DiferencaAConsiderar") Is DBNull.Value) Then
                    QtDiferencaAConsiderar = reader("Qt_DiferencaAConsiderar")
                Else
                    QtDiferencaAConsiderar = 0
                End If

                If Not (reader("Qt_DiferencaConstatada") Is DBNull.Value) Then
                    QtDiferencaConstatada = reader("Qt_DiferencaConstatada")
                Else
                    QtDiferencaConstatada = 0
                End If

                If Not (reader("Qt_DifrencaPermitida") Is DBNull.Value) Then
                    QtDifrencaPermitida = reader("Qt_DifrencaPermitida")
                Else
                    QtDifrencaPermitida = 0
                End If

                If Not (reader("Qt_EstAbeTanq1") Is DBNull.Value) Then
                    QtEstAbeTanq1 = reader("Qt_EstAbeTanq1")
                Else
                    QtEstAbeTanq1 = 0
                End If

                If Not (reader("Qt_EstAbeTanq2") Is DBNull.Value) Then
                    QtEstAbeTanq2 = reader("Qt_EstAbeTanq2")
                Else
                    QtEstAbeTanq2 = 0
                End If

                If Not (reader("Qt_EstAbeTanq3") Is DBNull.Value) Then
                    QtEstAbeTanq3 = reader("Qt_EstAbeTanq3")
                Else
                    QtEstAbeTanq3 = 0
                End If

                If Not (reader("Qt_EstAbeTanq4") Is DBNull.Value) Then
                    QtEstAbeTanq4 = reader("Qt_EstAbeTanq4")
                Else
                    QtEstAbeTanq4 = 0
                End If

                If Not (reader("Qt_EstAbeTanq5") Is DBNull.Value) Then
                    QtEstAbeTanq5 = reader("Qt_EstAbeTanq5")
                Else
                    QtEstAbeTanq5 = 0
                End If

                If Not (reader("Qt_EstAbeTanq6") Is DBNull.Value) Then
                    QtEstAbeTanq6 = reader("Qt_EstAbeTanq6")
                Else
                    QtEstAbeTanq6 = 0
                End If

                If Not (reader("Qt_EstFecTanq1") Is DBNull.Value) Then
                    QtEstFecTanq1 = reader("Qt_EstFecTanq1")
                Else
                    QtEstFecTanq1 = 0
                End If

                If Not (reader("Qt_EstFecTanq2") Is DBNull.Value) Then
                    QtEstFecTanq2 = reader("Qt_EstFecTanq2")
                Else
                    QtEstFecTanq2 = 0
                End If

                If Not (reader("Qt_EstFecTanq3") Is DBNull.Value) Then
                    QtEstFecTanq3 = reader("Qt_EstFecTanq3")
                Else
                    QtEstFecTanq3 = 0
                End If

                If Not (reader("Qt_EstFecTanq4") Is DBNull.Value) Then
                    QtEstFecTanq4 = reader("Qt_EstFecTanq4")
                Else
                    QtEstFecTanq4 = 0
                End If

                If Not (reader("Qt_EstFecTanq5") Is DBNull.Value) Then
                    QtEstFecTanq5 = reader("Qt_EstFecTanq5")
                Else
                    QtEstFecTanq5 = 0
                End If

                If Not (reader("Qt_EstFecTanq6") Is DBNull.Value) Then
                    QtEstFecTanq6 = reader("Qt_EstFecTanq6")
                Else
                    QtEstFecTanq6 = 0
                End If

                If Not (reader("Qt_Estoque") Is DBNull.Value) Then
                    QtEstoque = reader("Qt_Estoque")
                Else
                    QtEstoque = 0
                End If

                If Not (reader("Qt_EstoqueEscritural") Is DBNull.Value) Then
                    QtEstoqueEscritural = reader("Qt_EstoqueEscritural")
                Else
                    QtEstoqueEscritural = 0
                End If

                If Not (reader("Qt_EstoqueFechamento") Is DBNull.Value) Then
                    QtEstoqueFechamento = reader("Qt_EstoqueFechamento")
                Else
                    QtEstoqueFechamento = 0
                End If

                If Not (reader("Qt_EstoqueSisTubulacaoAntesAlteracao") Is DBNull.Value) Then
                    ' Loaded as a plain number, like QtEstoque. The load does not look at
                    ' CdSisTubulacao when reading it.
                    QtEstoqueSisTubulacaoAntesAlteracao = reader("Qt_EstoqueSisTubulacaoAntesAlteracao")
                Else
                    QtEstoqueSisTubulacaoAntesAlteracao = 0
                End If

                If Not (reader("Qt_PerdasSobras") Is DBNull.Value) Then
                    QtPerdasSobras = reader("Qt_PerdasSobras")
                Else
                    QtPerdasSobras = 0
                End If

                If Not (reader("Qt_TotEstAbertura") Is DBNull.Value) Then
                    QtTotEstAbertura = reader("Qt_TotEstAbertura")
                Else
                    QtTotEstAbertura = 0
                End If

                If Not (reader("Qt_TotEstFechamento") Is DBNull.Value) Then
                    QtTotEstFechamento = reader("Qt_TotEstFechamento")
                Else
                    QtTotEstFechamento = 0
                End If

                If Not (reader("Qt_TotVolumeRec") Is DBNull.Value) Then
                    QtTotVolumeRec = reader("Qt_TotVolumeRec")
                Else
                    QtTotVolumeRec = 0
                End If

                If Not (reader("Qt_Venda1") Is DBNull.Value) Then
                    ' Per-slot sales load independently of Qt_VendaDia. A row whose slots do not
                    ' add up to the day total loads unchanged.
                    QtVenda1 = reader("Qt_Venda1")
                Else
                    QtVenda1 = 0
                End If

                If Not (reader("Qt_Venda10") Is DBNull.Value) Then
                    QtVenda10 = reader("Qt_Venda10")
                Else
                    QtVenda10 = 0
                End If

                If Not (reader("Qt_Venda11") Is DBNull.Value) Then
                    QtVenda11 = reader("Qt_Venda11")
                Else
                    QtVenda11 = 0
                End If

                If Not (reader("Qt_Venda12") Is DBNull.Value) Then
                    QtVenda12 = reader("Qt_Venda12")
                Else
                    QtVenda12 = 0
                End If

                If Not (reader("Qt_Venda13") Is DBNull.Value) Then
                    QtVenda13 = reader("Qt_Venda13")
                Else
                    QtVenda13 = 0
                End If

                If Not (reader("Qt_Venda14") Is DBNull.Value) Then
                    QtVenda14 = reader("Qt_Venda14")
                Else
                    QtVenda14 = 0
                End If

                If Not (reader("Qt_Venda15") Is DBNull.Value) Then
                    QtVenda15 = reader("Qt_Venda15")
                Else
                    QtVenda15 = 0
                End If

                If Not (reader("Qt_Venda16") Is DBNull.Value) Then
                    QtVenda16 = reader("Qt_Venda16")
                Else
                    QtVenda16 = 0
                End If

                If Not (reader("Qt_Venda17") Is DBNull.Value) Then
                    QtVenda17 = reader("Qt_Venda17")
                Else
                    QtVenda17 = 0
                End If

                If Not (reader("Qt_Venda18") Is DBNull.Value) Then
                    QtVenda18 = reader("Qt_Venda18")
                Else
                    QtVenda18 = 0
                End If

                If Not (reader("Qt_Venda19") Is DBNull.Value) Then
                    QtVenda19 = reader("Qt_Venda19")
                Else
                    QtVenda19 = 0
                End If

                If Not (reader("Qt_Venda2") Is DBNull.Value) Then
                    QtVenda2 = reader("Qt_Venda2")
                Else
                    QtVenda2 = 0
                End If

                If Not (reader("Qt_Venda20") Is DBNull.Value) Then
                    QtVenda20 = reader("Qt_Venda20")
                Else
                    QtVenda20 = 0
                End If

                If Not (reader("Qt_Venda3") Is DBNull.Value) Then
                    QtVenda3 = reader("Qt_Venda3")
                Else
                    QtVenda3 = 0
                End If

                If Not (reader("Qt_Venda4") Is DBNull.Value) Then
                    QtVenda4 = reader("Qt_Venda4")
                Else
                    QtVenda4 = 0
                End If

                If Not (reader("Qt_Venda5") Is DBNull.Value) Then
                    QtVenda5 = reader("Qt_Venda5")
                Else
                    QtVenda5 = 0
                End If

                If Not (reader("Qt_Venda6") Is DBNull.Value) Then
                    QtVenda6 = reader("Qt_Venda6")
                Else
                    QtVenda6 = 0
                End If

                If Not (reader("Qt_Venda7") Is DBNull.Value) Then
                    QtVenda7 = reader("Qt_Venda7")
                Else
                    QtVenda7 = 0
                End If

                If Not (reader("Qt_Venda8") Is DBNull.Value) Then
                    QtVenda8 = reader("Qt_Venda8")
                Else
                    QtVenda8 = 0
                End If

                If Not (reader("Qt_Venda9") Is DBNull.Value) Then
                    QtVenda9 = reader("Qt_Venda9")
                Else
                    QtVenda9 = 0
                End If

                If Not (reader("Qt_VendaDia") Is DBNull.Value) Then
                    QtVendaDia = reader("Qt_VendaDia")
                Else
                    QtVendaDia = 0
                End If

                If Not (reader("Qt_VolumeDisp") Is DBNull.Value) Then
                    QtVolumeDisp = reader("Qt_VolumeDisp")
                Else
                    QtVolumeDisp = 0
                End If

                If Not (reader("Qt_VolumeRec1") Is DBNull.Value) Then
                    ' Received volumes load per slot. Qt_TotVolumeRec is read on its own above and
                    ' is not summed from these.
                    QtVolumeRec1 = reader("Qt_VolumeRec1")
                Else
                    QtVolumeRec1 = 0
                End If

                If Not (reader("Qt_VolumeRec2") Is DBNull.Value) Then
                    QtVolumeRec2 = reader("Qt_VolumeRec2")
                Else
                    QtVolumeRec2 = 0
                End If

                If Not (reader("Qt_VolumeRec3") Is DBNull.Value) Then
                    QtVolumeRec3 = reader("Qt_VolumeRec3")
                Else
                    QtVolumeRec3 = 0
                End If

                If Not (reader("Qt_VolumeRec4") Is DBNull.Value) Then
                    QtVolumeRec4 = reader("Qt_VolumeRec4")
                Else
                    QtVolumeRec4 = 0
                End If

                If Not (reader("Qt_VolumeRec5") Is DBNull.Value) Then
                    QtVolumeRec5 = reader("Qt_VolumeRec5")
                Else
                    QtVolumeRec5 = 0
                End If

                If Not (reader("Qt_VolumeRec6") Is DBNull.Value) Then
                    QtVolumeRec6 = reader("Qt_VolumeRec6")
                Else
                    QtVolumeRec6 = 0
                End If

                ' Vl columns convert to Decimal, so the stored money value keeps its exact digits.
                ' A null becomes 0.
                If Not (reader("Vl_VendasAcuMes") Is DBNull.Value) Then
                    VlVendasAcuMes = reader("Vl_VendasAcuMes")
                Else
                    VlVendasAcuMes = 0
                End If

                If Not (reader("Vl_VendasDia") Is DBNull.Value) Then
                    VlVendasDia = reader("Vl_VendasDia")
                Else
                    VlVendasDia = 0
                End If

                ' NoCheckSum goes through a setter that does not mark the object as changed. This
                ' loaded value is what _validar later compares against the stored one before an
                ' update.
                If Not (reader("No_CheckSum") Is DBNull.Value) Then
                    ' The checksum column is read last. An exception in any earlier column leaves
                    ' NoCheckSum at its previous value.
                    NoCheckSum = reader("No_CheckSum")
                Else
                    ' A null checksum loads as 0. _validar then accepts an update in Alteracao
                    ' mode only while _obterNoCheckSum also returns 0.
                    NoCheckSum = 0
                End If

            End If

            ' Every property assigned above set the changed flag, so it is cleared here to make a
            ' fresh load read as unchanged. An exception before this line leaves the flag set by
            ' whatever assignments had already run.
            _icFoiAtualizado = False

        Catch ex As Exception
            ' The same exception object is passed to the caller, so its type and message stay as
            ' they were.
            Throw ex
        Finally
            ' The reader is closed on success and failure alike. It is still Nothing if the DAL
            ' call itself threw.
            If Not IsNothing(reader) Then
                ' Closing here releases the reader before control leaves the method, whether or
                ' not a row was read.
                reader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes this object by inserting or updating it, chosen by NoEdicaoObjeto. With Inclusao it
    ''' always inserts and with Alteracao it always updates. Any other value lets the presence of a
    ''' stored row decide.
    ''' </summary>
    Friend Sub _salvar()
        ' Any branch may throw. The Catch passes the same exception object on.
        Try

            ' Example: with Inclusao an insert is attempted even if a row for the three keys
            ' already exists. What happens then is decided by the DAL and the database.
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                ' With Alteracao the update path runs even when no row exists. If _validar passes,
                ' _registroFoiAlterado then returns False and nothing is written.
                _alterar()
            Else
                ' In this branch NoEdicaoObjeto is neither Inclusao nor Alteracao. The checksum
                ' test in _validar only runs for Alteracao, so an update reached this way skips
                ' that test. Only the content comparison in _alterar decides whether to write.
                Dim dal = FabricaDeDados.FabricarLmcEmAndamentoDAL()
                ' The existence test uses the same three keys as _consultar and _excluir. A row
                ' stored for the same user and product but a different DtLmc does not count as
                ' existing.
                If dal._existe(BDados, CdPessoaUsuaria, CdProduto, DtLmc) Then
                    ' The existence test and the write are separate calls, so a row inserted or
                    ' removed between them is not seen by this choice.
                    _alterar()
                Else
                    ' Reached whenever no row has the three keys, including when a code is 0 or
                    ' DtLmc is MinValue, because _existe passes those values through unchecked.
                    _incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts this object through the DAL after validation. With NoEdicaoObjeto other than
    ''' Alteracao, _validar adds no errors, so the insert goes straight to the DAL. Whether a
    ''' duplicate key is rejected depends on the DAL and the database.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            ' The DAL is created before validation, so a factory failure surfaces before any rule
            ' is checked.
            Dim dal = FabricaDeDados.FabricarLmcEmAndamentoDAL()
            ' Validation runs before the DAL call, so a rejected object never reaches the insert.
            Me._validar()
            ' The object itself is passed, so the DAL sees every property value as it stands at
            ' this moment, including NoCheckSum and IcSincronizado.
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates the stored row only when its content differs from this object. _validar runs before
    ''' the comparison, so a checksum mismatch throws even when no field has changed. Each call
    ''' makes at least two database reads (the checksum, then the full row) before any write.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' The order matters: validation comes first so that a rejected edit never reaches the
            ' comparison or the write. With IcSincronizando set, this step returns at once and
            ' only the comparison guards the write.
            Me._validar()
            ' Created after validation, so an edit that fails validation never builds this DAL.
            Dim dal = FabricaDeDados.FabricarLmcEmAndamentoDAL()
            ' When the stored row already holds the same values, the DAL update is skipped
            ' entirely. Nothing is written and no error is raised.
            If _registroFoiAlterado() Then
                ' The DAL receives the whole object. Which columns it writes, and how it uses
                ' NoCheckSum, is decided there.
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes the stored row for the three keys through the DAL. It runs no validation and no
    ''' checksum test, so it removes the row whatever its current content. The in-memory fields are
    ''' left untouched.
    ''' </summary>
    Friend Sub _excluir()
        Try
            ' There is no key check here, unlike in _consultar. Zero codes or an unset date go to
            ' the DAL as they are.
            Dim dal = FabricaDeDados.FabricarLmcEmAndamentoDAL()
            ' Only CdPessoaUsuaria, CdProduto and DtLmc reach the DAL. Changing any other field
            ' before this call has no effect on which row is deleted.
            dal._excluir(BDados, CdPessoaUsuaria, CdProduto, DtLmc)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether this object differs from the row stored under the same keys. It loads the
    ''' stored row into a copy rather than into this object, so unsaved edits here are not
    ''' overwritten by the reload. If no row matches the keys, the copy keeps the values copied from
    ''' this object, compares equal, and the result is False, so _alterar writes nothing.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy carries the three key values, so the reload inside it queries the same row as
        ' this object would. It does not carry NoCheckSum, NoEdicaoObjeto or IcSincronizando.
        Dim bo = _clonarObjeto()
        ' This reload applies the same preconditions as any _consultar call. If CdPessoaUsuaria or
        ' CdProduto is zero, or DtLmc is unset, it throws before any comparison is made.
        bo._consultar()
        ' The result is the inverse of equality. Equal means nothing to write, so any single field
        ' that differs makes this True.
        Return Not _objetoEIgual(bo)
    End Function

    ''' <summary>
    ''' Builds a new object on the same BDados and copies the persisted data fields through the
    ''' property setters. As a side effect, the copy's FoiAtualizado ends True for any field that
    ''' differs from a fresh object. NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied
    ''' and keep their defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As LmcEmAndamentoBO
        ' The copy shares this object's BDados reference. Any query it runs uses the same database
        ' handle as the original.
        Dim bo = New LmcEmAndamentoBO(BDados)

        ' Example: a source with CdKardex 5 sets the copy's flag, while a source whose CdKardex is
        ' 0 leaves that setter silent, because the copy already holds 0.
        With bo
            ' Copying goes through properties, not fields. A copied value equal to the copy's
            ' default does not mark the copy as changed.
            .CdKardex = CdKardex
            ' Keys are copied as values. Later changes to this object's keys do not reach the
            ' copy.
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdSisTubulacao = CdSisTubulacao
            .DsJustificativa = DsJustificativa
            .DsJustifivativaQueJaExistia = DsJustifivativaQueJaExistia
            .DsObservacao1 = DsObservacao1
            .DsObservacao2 = DsObservacao2
            .DsObservacao3 = DsObservacao3
            .DsObservacao4 = DsObservacao4
            .DsObservacao5 = DsObservacao5
            .DsPrecos = DsPrecos
            .DsTanques = DsTanques
            ' DtLmc is copied with its time part, so the copy's reload queries exactly the same
            ' date and time as this object would.
            .DtLmc = DtLmc
            .DtNF1 = DtNF1
            .DtNF2 = DtNF2
            .DtNF3 = DtNF3
            .DtNF4 = DtNF4
            .DtNF5 = DtNF5
            .DtNF6 = DtNF6
            .IcAjustarDiferencaLMC = IcAjustarDiferencaLMC
            .IcDiferencaMenorQuePermitido = IcDiferencaMenorQuePermitido
            .IcIgnorarEstoqueAcimaCapacidadeTanque = IcIgnorarEstoqueAcimaCapacidadeTanque
            .IcNaoConcluir = IcNaoConcluir
            .IcPerguntarDiferencaAcimaPermitido = IcPerguntarDiferencaAcimaPermitido
            ' Only the persisted flag is copied. IcSincronizando stays False on the copy.
            .IcSincronizado = IcSincronizado
            .NmEstAbeTanq1 = NmEstAbeTanq1
            .NmEstAbeTanq2 = NmEstAbeTanq2
            .NmEstAbeTanq3 = NmEstAbeTanq3
            .NmEstAbeTanq4 = NmEstAbeTanq4
            .NmEstAbeTanq5 = NmEstAbeTanq5
            .NmEstAbeTanq6 = NmEstAbeTanq6
            .NmEstFecTanq1 = NmEstFecTanq1
            .NmEstFecTanq2 = NmEstFecTanq2
            .NmEstFecTanq3 = NmEstFecTanq3
            .NmEstFecTanq4 = NmEstFecTanq4
            .NmEstFecTanq5 = NmEstFecTanq5
            .NmEstFecTanq6 = NmEstFecTanq6
            .NmProduto = NmProduto
            ' NoAtualizacao and NoBDFezAtualizacao are copied even though _objetoEIgual never
            ' compares them. The copy still carries them for any code that reads the copy
            ' directly.
            .NoAtualizacao = NoAtualizacao
            .NoBDFezAtualizacao = NoBDFezAtualizacao
            .NoBico1 = NoBico1
            .NoBico10 = NoBico10
            .NoBico11 = NoBico11
            .NoBico12 = NoBico12
            .NoBico13 = NoBico13
            .NoBico14 = NoBico14
            .NoBico15 = NoBico15
            .NoBico16 = NoBico16
            .NoBico17 = NoBico17
            .NoBico18 = NoBico18
            .NoBico19 = NoBico19
            .NoBico2 = NoBico2
            .NoBico20 = NoBico20
            .NoBico3 = NoBico3
            .NoBico4 = NoBico4
            .NoBico5 = NoBico5
            .NoBico6 = NoBico6
            .NoBico7 = NoBico7
            .NoBico8 = NoBico8
            .NoBico9 = NoBico9
            .NoEncAbe1 = NoEncAbe1
            .NoEncAbe10 = NoEncAbe10
            .NoEncAbe11 = NoEncAbe11
            .NoEncAbe12 = NoEncAbe12
            .NoEncAbe13 = NoEncAbe13
            .NoEncAbe14 = NoEncAbe14
            .NoEncAbe15 = NoEncAbe15
            .NoEncAbe16 = NoEncAbe16
            .NoEncAbe17 = NoEncAbe17
            .NoEncAbe18 = NoEncAbe18
            .NoEncAbe19 = NoEncAbe19
            .NoEncAbe2 = NoEncAbe2
            .NoEncAbe20 = NoEncAbe20
            .NoEncAbe3 = NoEncAbe3
            .NoEncAbe4 = NoEncAbe4
            .NoEncAbe5 = NoEncAbe5
            .NoEncAbe6 = NoEncAbe6
            .NoEncAbe7 = NoEncAbe7
            .NoEncAbe8 = NoEncAbe8
            .NoEncAbe9 = NoEncAbe9
            .NoEncFec1 = NoEncFec1
            .NoEncFec10 = NoEncFec10
            .NoEncFec11 = NoEncFec11
            .NoEncFec12 = NoEncFec12
            .NoEncFec13 = NoEncFec13
            .NoEncFec14 = NoEncFec14
            .NoEncFec15 = NoEncFec15
            .NoEncFec16 = NoEncFec16
            .NoEncFec17 = NoEncFec17
            .NoEncFec18 = NoEncFec18
            .NoEncFec19 = NoEncFec19
            .NoEncFec2 = NoEncFec2
            .NoEncFec20 = NoEncFec20
            .NoEncFec3 = NoEncFec3
            .NoEncFec4 = NoEncFec4
            .NoEncFec5 = NoEncFec5
            .NoEncFec6 = NoEncFec6
            .NoEncFec7 = NoEncFec7
            .NoEncFec8 = NoEncFec8
            .NoEncFec9 = NoEncFec9
            .NoNF1 = NoNF1
            .NoNF2 = NoNF2
            .NoNF3 = NoNF3
            .NoNF4 = NoNF4
            .NoNF5 = NoNF5
            .NoNF6 = NoNF6
            .NoPagina = NoPagina
            .NoTanqDes1 = NoTanqDes1
            .NoTanqDes2 = NoTanqDes2
            .NoTanqDes3 = NoTanqDes3
            .NoTanqDes4 = NoTanqDes4
            .NoTanqDes5 = NoTanqDes5
            .NoTanqDes6 = NoTanqDes6
            .NoTanque1 = NoTanque1
            .NoTanque10 = NoTanque10
            .NoTanque11 = NoTanque11
            .NoTanque12 = NoTanque12
            .NoTanque13 = NoTanque13
            .NoTanque14 = NoTanque14
            .NoTanque15 = NoTanque15
            .NoTanque16 = NoTanque16
            .NoTanque17 = NoTanque17
            .NoTanque18 = NoTanque18
            .NoTanque19 = NoTanque19
            .NoTanque2 = NoTanque2
            .NoTanque20 = NoTanque20
            .NoTanque3 = NoTanque3
            .NoTanque4 = NoTanque4
            .NoTanque5 = NoTanque5
            .NoTanque6 = NoTanque6
            .NoTanque7 = NoTanque7
            .NoTanque8 = NoTanque8
            .NoTanque9 = NoTanque9
            .QtAfericoes1 = QtAfericoes1
            .QtAfericoes10 = QtAfericoes10
            .QtAfericoes11 = QtAfericoes11
            .QtAfericoes12 = QtAfericoes12
            .QtAfericoes13 = QtAfericoes13
            .QtAfericoes14 = QtAfericoes14
            .QtAfericoes15 = QtAfericoes15
            .QtAfericoes16 = QtAfericoes16
            .QtAfericoes17 = QtAfericoes17
            .QtAfericoes18 = QtAfericoes18
            .QtAfericoes19 = QtAfericoes19
            .QtAfericoes2 = QtAfericoes2
            .QtAfericoes20 = QtAfericoes20
            .QtAfericoes3 = QtAfericoes3
            .QtAfericoes4 = QtAfericoes4
            .QtAfericoes5 = QtAfericoes5
            .QtAfericoes6 = QtAfericoes6
            .QtAfericoes7 = QtAfericoes7
            .QtAfericoes8 = QtAfericoes8
            .QtAfericoes9 = QtAfericoes9
            .QtDiferenca = QtDiferenca
            .QtDiferencaAConsiderar = QtDiferencaAConsiderar
            .QtDiferencaConstatada = QtDiferencaConstatada
            .QtDifrencaPermitida = QtDifrencaPermitida
            .QtEstAbeTanq1 = QtEstAbeTanq1
            .QtEstAbeTanq2 = QtEstAbeTanq2
            .QtEstAbeTanq3 = QtEstAbeTanq3
            .QtEstAbeTanq4 = QtEstAbeTanq4
            .QtEstAbeTanq5 = QtEstAbeTanq5
            .QtEstAbeTanq6 = QtEstAbeTanq6
            .QtEstFecTanq1 = QtEstFecTanq1
            .QtEstFecTanq2 = QtEstFecTanq2
            .QtEstFecTanq3 = QtEstFecTanq3
            .QtEstFecTanq4 = QtEstFecTanq4
            .QtEstFecTanq5 = QtEstFecTanq5
            .QtEstFecTanq6 = QtEstFecTanq6
            .QtEstoque = QtEstoque
            .QtEstoqueEscritural = QtEstoqueEscritural
            .QtEstoqueFechamento = QtEstoqueFechamento
            .QtEstoqueSisTubulacaoAntesAlteracao = QtEstoqueSisTubulacaoAntesAlteracao
            .QtPerdasSobras = QtPerdasSobras
            .QtTotEstAbertura = QtTotEstAbertura
            .QtTotEstFechamento = QtTotEstFechamento
            .QtTotVolumeRec = QtTotVolumeRec
            .QtVenda1 = QtVenda1
            .QtVenda10 = QtVenda10
            .QtVenda11 = QtVenda11
            .QtVenda12 = QtVenda12
            .QtVenda13 = QtVenda13
            .QtVenda14 = QtVenda14
            .QtVenda15 = QtVenda15
            .QtVenda16 = QtVenda16
            .QtVenda17 = QtVenda17
            .QtVenda18 = QtVenda18
            .QtVenda19 = QtVenda19
            .QtVenda2 = QtVenda2
            .QtVenda20 = QtVenda20
            .QtVenda3 = QtVenda3
            .QtVenda4 = QtVenda4
            .QtVenda5 = QtVenda5
            .QtVenda6 = QtVenda6
            .QtVenda7 = QtVenda7
            .QtVenda8 = QtVenda8
            .QtVenda9 = QtVenda9
            .QtVendaDia = QtVendaDia
            .QtVolumeDisp = QtVolumeDisp
            .QtVolumeRec1 = QtVolumeRec1
            .QtVolumeRec2 = QtVolumeRec2
            .QtVolumeRec3 = QtVolumeRec3
            .QtVolumeRec4 = QtVolumeRec4
            .QtVolumeRec5 = QtVolumeRec5
            .QtVolumeRec6 = QtVolumeRec6
            .VlVendasAcuMes = VlVendasAcuMes
            .VlVendasDia = VlVendasDia
        End With

        ' The caller owns the copy. Nothing here keeps a reference to it.
        Return bo
    End Function

    ''' <summary>
    ''' Compares every persisted data field of the given object with this one, exactly and one by
    ''' one, and returns False at the first difference. NoAtualizacao, NoBDFezAtualizacao and
    ''' NoCheckSum are not compared. A change limited to those fields therefore does not count as a
    ''' change for _registroFoiAlterado.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LmcEmAndamentoBO As LmcEmAndamentoBO) As Boolean
        ' A Nothing argument fails with NullReferenceException at the first property read inside
        ' this block.
        With LmcEmAndamentoBO
            ' Each test uses the language's = operator. Doubles and Decimals must match exactly,
            ' so a difference in the last digit counts as a change. A String that is Nothing
            ' equals an empty String, so a null column read back as empty does not count as a
            ' change.
            If Not (.CdKardex = CdKardex) Then
                ' Key fields are compared like data. If a reload returned key values that differ
                ' from this object's, for example a DtLmc with another time part, the objects
                ' count as different.
                Return False
            ElseIf Not (.CdPessoaUsuaria = CdPessoaUsuaria) Then
                Return False
            ElseIf Not (.CdProduto = CdProduto) Then
                Return False
            ElseIf Not (.CdSisTubulacao = CdSisTubulacao) Then
                Return False
            ElseIf Not (.DsJustificativa = DsJustificativa) Then
                Return False
            ElseIf Not (.DsJustifivativaQueJaExistia = DsJustifivativaQueJaExistia) Then
                Return False
            ElseIf Not (.DsObservacao1 = DsObservacao1) Then
                Return False
            ElseIf Not (.DsObservacao2 = DsObservacao2) Then
                Return False
            ElseIf Not (.DsObservacao3 = DsObservacao3) Then
                Return False
            ElseIf Not (.DsObservacao4 = DsObservacao4) Then
                Return False
            ElseIf Not (.DsObservacao5 = DsObservacao5) Then
                Return False
            ElseIf Not (.DsPrecos = DsPrecos) Then
                Return False
            ElseIf Not (.DsTanques = DsTanques) Then
                Return False
            ElseIf Not (.DtLmc = DtLmc) Then
                ' DateTime equality compares ticks, so the same day with a different time part
                ' counts as a difference.
                Return False
            ElseIf Not (.DtNF1 = DtNF1) Then
                Return False
            ElseIf Not (.DtNF2 = DtNF2) Then
                Return False
            ElseIf Not (.DtNF3 = DtNF3) Then
                Return False
            ElseIf Not (.DtNF4 = DtNF4) Then
                Return False
            ElseIf Not (.DtNF5 = DtNF5) Then
                Return False
            ElseIf Not (.DtNF6 = DtNF6) Then
                Return False
            ElseIf Not (.IcAjustarDiferencaLMC = IcAjustarDiferencaLMC) Then
                Return False
            ElseIf Not (.IcDiferencaMenorQuePermitido = IcDiferencaMenorQuePermitido) Then
                Return False
            ElseIf Not (.IcIgnorarEstoqueAcimaCapacidadeTanque = IcIgnorarEstoqueAcimaCapacidadeTanque) Then
                Return False
            ElseIf Not (.IcNaoConcluir = IcNaoConcluir) Then
                Return False
            ElseIf Not (.IcPerguntarDiferencaAcimaPermitido = IcPerguntarDiferencaAcimaPermitido) Then
                Return False
            ElseIf Not (.IcSincronizado = IcSincronizado) Then
                Return False
            ElseIf Not (.NmEstAbeTanq1 = NmEstAbeTanq1) Then
                Return False
            ElseIf Not (.NmEstAbeTanq2 = NmEstAbeTanq2) Then
                Return False
            ElseIf Not (.NmEstAbeTanq3 = NmEstAbeTanq3) Then
                Return False
            ElseIf Not (.NmEstAbeTanq4 = NmEstAbeTanq4) Then
                Return False
            ElseIf Not (.NmEstAbeTanq5 = NmEstAbeTanq5) Then
                Return False
            ElseIf Not (.NmEstAbeTanq6 = NmEstAbeTanq6) Then
                Return False
            ElseIf Not (.NmEstFecTanq1 = NmEstFecTanq1) Then
                Return False
            ElseIf Not (.NmEstFecTanq2 = NmEstFecTanq2) Then
                Return False
            ElseIf Not (.NmEstFecTanq3 = NmEstFecTanq3) Then
                Return False
            ElseIf Not (.NmEstFecTanq4 = NmEstFecTanq4) Then
                Return False
            ElseIf Not (.NmEstFecTanq5 = NmEstFecTanq5) Then
                Return False
            ElseIf Not (.NmEstFecTanq6 = NmEstFecTanq6) Then
                Return False
            ElseIf Not (.NmProduto = NmProduto) Then
                Return False
            ElseIf Not (.NoBico1 = NoBico1) Then
                ' Byte slots compare by value. Both sides went through the same null-to-0 rule, so
                ' a 0 here may stand for either a null or a stored 0.
                Return False
            ElseIf Not (.NoBico10 = NoBico10) Then
                Return False
            ElseIf Not (.NoBico11 = NoBico11) Then
                Return False
            ElseIf Not (.NoBico12 = NoBico12) Then
                Return False
            ElseIf Not (.NoBico13 = NoBico13) Then
                Return False
            ElseIf Not (.NoBico14 = NoBico14) Then
                Return False
            ElseIf Not (.NoBico15 = NoBico15) Then
                Return False
            ElseIf Not (.NoBico16 = NoBico16) Then
                Return False
            ElseIf Not (.NoBico17 = NoBico17) Then
                Return False
            ElseIf Not (.NoBico18 = NoBico18) Then
                Return False
            ElseIf Not (.NoBico19 = NoBico19) Then
                Return False
            ElseIf Not (.NoBico2 = NoBico2) Then
                Return False
            ElseIf Not (.NoBico20 = NoBico20) Then
                Return False
            ElseIf Not (.NoBico3 = NoBico3) Then
                Return False
            ElseIf Not (.NoBico4 = NoBico4) Then
                Return False
            ElseIf Not (.NoBico5 = NoBico5) Then
                Return False
            ElseIf Not (.NoBico6 = NoBico6) Then
                Return False
            ElseIf Not (.NoBico7 = NoBico7) Then
                Return False
            ElseIf Not (.NoBico8 = NoBico8) Then
                Return False
            ElseIf Not (.NoBico9 = NoBico9) Then
                Return False
            ElseIf Not (.NoEncAbe1 = NoEncAbe1) Then
                ' Double equality is exact. If the column keeps fewer digits than the Double held
                ' here, for example 1.23456789 stored as 1.235, the reloaded value differs and
                ' this returns False.
                Return False
            ElseIf Not (.NoEncAbe10 = NoEncAbe10) Then
                Return False
            ElseIf Not (.NoEncAbe11 = NoEncAbe11) Then
                Return False
            ElseIf Not (.NoEncAbe12 = NoEncAbe12) Then
                Return False
            ElseIf Not (.NoEncAbe13 = NoEncAbe13) Then
                Return False
            ElseIf Not (.NoEncAbe14 = NoEncAbe14) Then
                Return False
            ElseIf Not (.NoEncAbe15 = NoEncAbe15) Then
                Return False
            ElseIf Not (.NoEncAbe16 = NoEncAbe16) Then
                Return False
            ElseIf Not (.NoEncAbe17 = NoEncAbe17) Then
                Return False
            ElseIf Not (.NoEncAbe18 = NoEncAbe18) Then
                Return False
            ElseIf Not (.NoEncAbe19 = NoEncAbe19) Then
                Return False
            ElseIf Not (.NoEncAbe2 = NoEncAbe2) Then
                Return False
            ElseIf Not (.NoEncAbe20 = NoEncAbe20) Then
                Return False
            ElseIf Not (.NoEncAbe3 = NoEncAbe3) Then
                Return False
            ElseIf Not (.NoEncAbe4 = NoEncAbe4) Then
                Return False
            ElseIf Not (.NoEncAbe5 = NoEncAbe5) Then
                Return False
            ElseIf Not (.NoEncAbe6 = NoEncAbe6) Then
                Return False
            ElseIf Not (.NoEncAbe7 = NoEncAbe7) Then
                Return False
            ElseIf Not (.NoEncAbe8 = NoEncAbe8) Then
                Return False
            ElseIf Not (.NoEncAbe9 = NoEncAbe9) Then
                Return False
            ElseIf Not (.NoEncFec1 = NoEncFec1) Then
                Return False
            ElseIf Not (.NoEncFec10 = NoEncFec10) Then
                Return False
            ElseIf Not (.NoEncFec11 = NoEncFec11) Then
                Return False
            ElseIf Not (.NoEncFec12 = NoEncFec12) Then
                Return False
            ElseIf Not (.NoEncFec13 = NoEncFec13) Then
                Return False
            ElseIf Not (.NoEncFec14 = NoEncFec14) Then
                Return False
            ElseIf Not (.NoEncFec15 = NoEncFec15) Then
                Return False
            ElseIf Not (.NoEncFec16 = NoEncFec16) Then
                Return False
            ElseIf Not (.NoEncFec17 = NoEncFec17) Then
                Return False
            ElseIf Not (.NoEncFec18 = NoEncFec18) Then
                Return False
            ElseIf Not (.NoEncFec19 = NoEncFec19) Then
                Return False
            ElseIf Not (.NoEncFec2 = NoEncFec2) Then
                Return False
            ElseIf Not (.NoEncFec20 = NoEncFec20) Then
                Return False
            ElseIf Not (.NoEncFec3 = NoEncFec3) Then
                Return False
            ElseIf Not (.NoEncFec4 = NoEncFec4) Then
                Return False
            ElseIf Not (.NoEncFec5 = NoEncFec5) Then
                Return False
            ElseIf Not (.NoEncFec6 = NoEncFec6) Then
                Return False
            ElseIf Not (.NoEncFec7 = NoEncFec7) Then
                Return False
            ElseIf Not (.NoEncFec8 = NoEncFec8) Then
                Return False
            ElseIf Not (.NoEncFec9 = NoEncFec9) Then
                Return False
            ElseIf Not (.NoNF1 = NoNF1) Then
                Return False
            ElseIf Not (.NoNF2 = NoNF2) Then
                Return False
            ElseIf Not (.NoNF3 = NoNF3) Then
                Return False
            ElseIf Not (.NoNF4 = NoNF4) Then
                Return False
            ElseIf Not (.NoNF5 = NoNF5) Then
                Return False
            ElseIf Not (.NoNF6 = NoNF6) Then
                Return False
            ElseIf Not (.NoPagina = NoPagina) Then
                Return False
            ElseIf Not (.NoTanqDes1 = NoTanqDes1) Then
                Return False
            ElseIf Not (.NoTanqDes2 = NoTanqDes2) Then
                Return False
            ElseIf Not (.NoTanqDes3 = NoTanqDes3) Then
                Return False
            ElseIf Not (.NoTanqDes4 = NoTanqDes4) Then
                Return False
            ElseIf Not (.NoTanqDes5 = NoTanqDes5) Then
                Return False
            ElseIf Not (.NoTanqDes6 = NoTanqDes6) Then
                Return False
            ElseIf Not (.NoTanque1 = NoTanque1) Then
                Return False
            ElseIf Not (.NoTanque10 = NoTanque10) Then
                Return False
            ElseIf Not (.NoTanque11 = NoTanque11) Then
                Return False
            ElseIf Not (.NoTanque12 = NoTanque12) Then
                Return False
            ElseIf Not (.NoTanque13 = NoTanque13) Then
                Return False
            ElseIf Not (.NoTanque14 = NoTanque14) Then
                Return False
            ElseIf Not (.NoTanque15 = NoTanque15) Then
                Return False
            ElseIf Not (.NoTanque16 = NoTanque16) Then
                Return False
            ElseIf Not (.NoTanque17 = NoTanque17) Then
                Return False
            ElseIf Not (.NoTanque18 = NoTanque18) Then
                Return False
            ElseIf Not (.NoTanque19 = NoTanque19) Then
                Return False
            ElseIf Not (.NoTanque2 = NoTanque2) Then
                Return False
            ElseIf Not (.NoTanque20 = NoTanque20) Then
                Return False
            ElseIf Not (.NoTanque3 = NoTanque3) Then
                Return False
            ElseIf Not (.NoTanque4 = NoTanque4) Then
                Return False
            ElseIf Not (.NoTanque5 = NoTanque5) Then
                Return False
            ElseIf Not (.NoTanque6 = NoTanque6) Then
                Return False
            ElseIf Not (.NoTanque7 = NoTanque7) Then
                Return False
            ElseIf Not (.NoTanque8 = NoTanque8) Then
                Return False
            ElseIf Not (.NoTanque9 = NoTanque9) Then
                Return False
            ElseIf Not (.QtAfericoes1 = QtAfericoes1) Then
                Return False
            ElseIf Not (.QtAfericoes10 = QtAfericoes10) Then
                Return False
            ElseIf Not (.QtAfericoes11 = QtAfericoes11) Then
                Return False
            ElseIf Not (.QtAfericoes12 = QtAfericoes12) Then
                Return False
            ElseIf Not (.QtAfericoes13 = QtAfericoes13) Then
                Return False
            ElseIf Not (.QtAfericoes14 = QtAfericoes14) Then
                Return False
            ElseIf Not (.QtAfericoes15 = QtAfericoes15) Then
                Return False
            ElseIf Not (.QtAfericoes16 = QtAfericoes16) Then
                Return False
            ElseIf Not (.QtAfericoes17 = QtAfericoes17) Then
                Return False
            ElseIf Not (.QtAfericoes18 = QtAfericoes18) Then
                Return False
            ElseIf Not (.QtAfericoes19 = QtAfericoes19) Then
                Return False
            ElseIf Not (.QtAfericoes2 = QtAfericoes2) Then
                Return False
            ElseIf Not (.QtAfericoes20 = QtAfericoes20) Then
                Return False
            ElseIf Not (.QtAfericoes3 = QtAfericoes3) Then
                Return False
            ElseIf Not (.QtAfericoes4 = QtAfericoes4) Then
                Return False
            ElseIf Not (.QtAfericoes5 = QtAfericoes5) Then
                Return False
            ElseIf Not (.QtAfericoes6 = QtAfericoes6) Then
                Return False
            ElseIf Not (.QtAfericoes7 = QtAfericoes7) Then
                Return False
            ElseIf Not (.QtAfericoes8 = QtAfericoes8) Then
                Return False
            ElseIf Not (.QtAfericoes9 = QtAfericoes9) Then
                Return False
            ElseIf Not (.QtDiferenca = QtDiferenca) Then
                Return False
            ElseIf Not (.QtDiferencaAConsiderar = QtDiferencaAConsiderar) Then
                Return False
            ElseIf Not (.QtDiferencaConstatada = QtDiferencaConstatada) Then
                Return False
            ElseIf Not (.QtDifrencaPermitida = QtDifrencaPermitida) Then
                Return False
            ElseIf Not (.QtEstAbeTanq1 = QtEstAbeTanq1) Then
                Return False
            ElseIf Not (.QtEstAbeTanq2 = QtEstAbeTanq2) Then
                Return False
            ElseIf Not (.QtEstAbeTanq3 = QtEstAbeTanq3) Then
                Return False
            ElseIf Not (.QtEstAbeTanq4 = QtEstAbeTanq4) Then
                Return False
            ElseIf Not (.QtEstAbeTanq5 = QtEstAbeTanq5) Then
                Return False
            ElseIf Not (.QtEstAbeTanq6 = QtEstAbeTanq6) Then
                Return False
            ElseIf Not (.QtEstFecTanq1 = QtEstFecTanq1) Then
                Return False
            ElseIf Not (.QtEstFecTanq2 = QtEstFecTanq2) Then
                Return False
            ElseIf Not (.QtEstFecTanq3 = QtEstFecTanq3) Then
                Return False
            ElseIf Not (.QtEstFecTanq4 = QtEstFecTanq4) Then
                Return False
            ElseIf Not (.QtEstFecTanq5 = QtEstFecTanq5) Then
                Return False
            ElseIf Not (.QtEstFecTanq6 = QtEstFecTanq6) Then
                Return False
            ElseIf Not (.QtEstoque = QtEstoque) Then
                Return False
            ElseIf Not (.QtEstoqueEscritural = QtEstoqueEscritural) Then
                Return False
            ElseIf Not (.QtEstoqueFechamento = QtEstoqueFechamento) Then
                Return False
            ElseIf Not (.QtEstoqueSisTubulacaoAntesAlteracao = QtEstoqueSisTubulacaoAntesAlteracao) Then
                Return False
            ElseIf Not (.QtPerdasSobras = QtPerdasSobras) Then
                Return False
            ElseIf Not (.QtTotEstAbertura = QtTotEstAbertura) Then
                Return False
            ElseIf Not (.QtTotEstFechamento = QtTotEstFechamento) Then
                Return False
            ElseIf Not (.QtTotVolumeRec = QtTotVolumeRec) Then
                Return False
            ElseIf Not (.QtVenda1 = QtVenda1) Then
                Return False
            ElseIf Not (.QtVenda10 = QtVenda10) Then
                Return False
            ElseIf Not (.QtVenda11 = QtVenda11) Then
                Return False
            ElseIf Not (.QtVenda12 = QtVenda12) Then
                Return False
            ElseIf Not (.QtVenda13 = QtVenda13) Then
                Return False
            ElseIf Not (.QtVenda14 = QtVenda14) Then
                Return False
            ElseIf Not (.QtVenda15 = QtVenda15) Then
                Return False
            ElseIf Not (.QtVenda16 = QtVenda16) Then
                Return False
            ElseIf Not (.QtVenda17 = QtVenda17) Then
                Return False
            ElseIf Not (.QtVenda18 = QtVenda18) Then
                Return False
            ElseIf Not (.QtVenda19 = QtVenda19) Then
                Return False
            ElseIf Not (.QtVenda2 = QtVenda2) Then
                Return False
            ElseIf Not (.QtVenda20 = QtVenda20) Then
                Return False
            ElseIf Not (.QtVenda3 = QtVenda3) Then
                Return False
            ElseIf Not (.QtVenda4 = QtVenda4) Then
                Return False
            ElseIf Not (.QtVenda5 = QtVenda5) Then
                Return False
            ElseIf Not (.QtVenda6 = QtVenda6) Then
                Return False
            ElseIf Not (.QtVenda7 = QtVenda7) Then
                Return False
            ElseIf Not (.QtVenda8 = QtVenda8) Then
                Return False
            ElseIf Not (.QtVenda9 = QtVenda9) Then
                Return False
            ElseIf Not (.QtVendaDia = QtVendaDia) Then
                ' The day total is compared on its own. Matching sale slots with a different total
                ' still count as a change.
                Return False
            ElseIf Not (.QtVolumeDisp = QtVolumeDisp) Then
                Return False
            ElseIf Not (.QtVolumeRec1 = QtVolumeRec1) Then
                Return False
            ElseIf Not (.QtVolumeRec2 = QtVolumeRec2) Then
                Return False
            ElseIf Not (.QtVolumeRec3 = QtVolumeRec3) Then
                Return False
            ElseIf Not (.QtVolumeRec4 = QtVolumeRec4) Then
                Return False
            ElseIf Not (.QtVolumeRec5 = QtVolumeRec5) Then
                Return False
            ElseIf Not (.QtVolumeRec6 = QtVolumeRec6) Then
                Return False
            ElseIf Not (.VlVendasAcuMes = VlVendasAcuMes) Then
                Return False
            ElseIf Not (.VlVendasDia = VlVendasDia) Then
                Return False
            End If
        End With

        ' Reaching this line means no compared field differed. Order within the chain affects only
        ' how soon a difference is found, not the result.
        Return True
    End Function

    ''' <summary>
    ''' Passes only BDados to the DAL and returns its Integer result as is, so no key of this object
    ''' is sent. ByRef has no effect here, because dal is never reassigned.
    ''' </summary>
    Private Function _consultarIdentificadorLmcEmAndamento(ByRef dal As ILmcEmAndamentoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Checks that this object may be written and throws ErroValidacaoException listing every
    ''' failed rule. While IcSincronizando is True, no check runs at all. The only rule is the
    ''' checksum comparison, and it applies only when NoEdicaoObjeto is Alteracao.
    ''' </summary>
    Private Sub _validar()
        ' The DAL is created even when the method exits at the synchronizing check below.
        Dim dal = FabricaDeDados.FabricarLmcEmAndamentoDAL()
        ' A new list is built on each call, so errors never carry over from one validation to the
        ' next.
        Dim listaDeExceptionValidacaoVO = New List(Of ExceptionValidacaoVO)
        ' Stays False unless a rule records an error. This flag, not the list's count, decides
        ' whether to throw.
        Dim icErro = False
        ' Holds the stored checksum and is read only inside the Alteracao block.
        Dim NoCheckSumPesquisado As Integer


        ' This exit comes before every rule. An object marked as synchronizing is written without
        ' the checksum comparison, whatever its NoEdicaoObjeto.
        If IcSincronizando Then
            Exit Sub
        End If

        ' Inserts and objects with no declared edit mode skip this block. So a stale in-memory
        ' copy is only caught when the caller set Alteracao.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' This reads the checksum currently stored for the same three keys. NoCheckSum on this
            ' object holds the value loaded by the last _consultar, or 0 after Limpar or on a null
            ' column.
            NoCheckSumPesquisado = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto, DtLmc)
            ' The comparison is exact and ignores direction. For example, an object loaded with
            ' checksum 7 is rejected once the stored row shows 8. An object cleared by Limpar
            ' (checksum 0) is rejected unless the stored checksum is also 0.
            If NoCheckSumPesquisado <> NoCheckSum Then
                ' The entry is keyed by the literal name CdLmcEmAndamento, which is not one of
                ' this object's properties, so callers that map errors to fields see that name.
                listaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdLmcEmAndamento", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If

        End If

        ' Errors are gathered into the list first and thrown once at the end. A new rule added
        ' above should add its entry and set icErro, not throw on its own.
        If icErro Then
            ' The message names only CdPessoaUsuaria and passes no inner exception. The detail of
            ' each failed rule travels in listaDeExceptionValidacaoVO.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString()), Nothing, listaDeExceptionValidacaoVO)
        End If
    End Sub

    ''' <summary>
    ''' Asks the DAL whether a row exists for the three keys. It has no preconditions of its own;
    ''' zero or unset keys are passed through as they are.
    ''' </summary>
    Friend Function _existe() As Boolean
        ' A new DAL is created on each call, as in every other method here that uses one.
        Dim dal = FabricaDeDados.FabricarLmcEmAndamentoDAL()
        ' Unlike _consultar, this call has no preconditions and changes no field, so it can run on
        ' a cleared object.
        Return dal._existe(BDados, CdPessoaUsuaria, CdProduto, DtLmc)
    End Function

End Class
