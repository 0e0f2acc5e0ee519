' Holds one Lmc record, keyed by CdPessoaUsuaria, CdProduto and DtLmc, and loads, checks and
' stores it through an ILmcDAL that FabricaDeDados creates on each call. The record has fixed
' numbered slots: twenty for the NoBico/NoEncAbe/NoEncFec/NoTanque/QtAfericoes/QtVenda groups, and
' six for the tank stock and the NF groups. Every data setter raises one shared dirty flag, and
' only when the value really changes; _consultar copies a row into the properties and then clears
' that flag. _salvar chooses _incluir or _alterar from NoEdicaoObjeto or from a key-existence
' test. Both run _validar first, and _alterar writes only when a clone re-read from the database
' differs from this object. _validar checks keys, checksum, closing dates, Kardex purchases,
' negatives, tank capacities and the loss/surplus limit, and it may fill empty closing tank labels
' from the opening ones.
Imports System.Collections.Generic
Imports System.Linq
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de Objeto de Negócio
''' </summary>
Public Class LmcBO 

#Region "Variaveis"
''' <summary>
''' _cdPessoaUsuaria, _cdProduto and _dtLmc are the key. _consultar, _excluir, the checksum lookup
''' and the existence test in _salvar all pass exactly these three values. _consultar refuses to run
''' while either integer is zero or the date is unset.
''' </summary>
Private _cdPessoaUsuaria As Integer
Private _cdProduto As Integer
Private _dsObservacao1 As String
Private _dsObservacao2 As String
Private _dsObservacao3 As String
Private _dsObservacao4 As String
Private _dsObservacao5 As String
Private _dsPrecos As String
''' <summary>
''' The default of a DateTime field is DateTime.MinValue, which equals VB's Nothing for this type.
''' The required-date checks in _consultar and _validar compare against Nothing, so MinValue, which
''' Limpar also writes, counts as "no date".
''' </summary>
Private _dtLmc As DateTime
Private _dtNF1 As DateTime
Private _dtNF2 As DateTime
Private _dtNF3 As DateTime
Private _dtNF4 As DateTime
Private _dtNF5 As DateTime
Private _dtNF6 As DateTime
Private _icSincronizado As Boolean
''' <summary>
''' The six opening labels pair by index with the six closing labels and with
''' _qtEstAbeTanq/_qtEstFecTanq. _validar copies an opening label into an empty closing label, and
''' the capacity check and the loss message helpers read the closing label of the same index.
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
''' <summary>
''' The twenty-slot groups are declared in the text order of their names: 1, 10 to 19, 2, 20, 3 to
''' 9. Limpar, _consultar, _clonarObjeto and _objetoEIgual repeat that same order. A new slot must
''' therefore be added to the field list, to a property and to all four methods, or the
''' clone/compare pair will silently ignore it.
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
''' The opening and closing Double readings are stored exactly as given. No method in this class
''' derives QtVenda from their difference, so the readings and the sales slots are related only by
''' whoever sets them.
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
''' The six-slot invoice groups are _dtNF, _noNF, _noTanqDes and _qtVolumeRec, indexed 1 to 6. Only
''' _qtVolumeRec1..6 take part in validation, through the negative checks. The others are just
''' loaded, cloned and compared.
''' </summary>
Private _noNF1 As Integer
Private _noNF2 As Integer
Private _noNF3 As Integer
Private _noNF4 As Integer
Private _noNF5 As Integer
Private _noNF6 As Integer
Private _noPagina As Integer
Private _noTanqDes1 As Byte
Private _noTanqDes2 As Byte
Private _noTanqDes3 As Byte
Private _noTanqDes4 As Byte
Private _noTanqDes5 As Byte
Private _noTanqDes6 As Byte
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
''' Opening and closing stock per tank slot. _validar rejects negatives in both. The closing values
''' also go through the capacity check. Together they drive _existeTanquePositivo and
''' _existeTanqueNegativo, which choose the cause text in the loss message.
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
''' <summary>
''' _qtEstoqueEscritural is the base of the loss/surplus percentage limit, and _qtPerdasSobras is
''' tested against that limit. _qtTotVolumeRec is compared with _qtComprasNoKardex. The other totals
''' here only take part in the negative checks.
''' </summary>
Private _qtEstoqueEscritural As Double
Private _qtEstoqueFechamento As Double
Private _qtPerdasSobras As Double
Private _qtTotEstAbertura As Double
Private _qtTotEstFechamento As Double
Private _qtTotVolumeRec As Double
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
Private _qtVolumeRec1 As Double
Private _qtVolumeRec2 As Double
Private _qtVolumeRec3 As Double
Private _qtVolumeRec4 As Double
Private _qtVolumeRec5 As Double
Private _qtVolumeRec6 As Double
''' <summary>
''' The two money fields are Decimal. Limpar assigns Nothing to them, which for Decimal means zero.
''' _validar applies no negative or range check to either of them.
''' </summary>
Private _vlVendasAcuMes As Decimal
Private _vlVendasDia As Decimal
Private _nmProduto As String
Private _icValidar As Boolean
''' <summary>
''' When True, _validar skips the whole capacity block, including every TanqueBO lookup. When False,
''' each closing slot is checked against the summed capacity of the tanks named in its label.
''' </summary>
Private _icIgnorarEstoqueAcimaCapacidadeTanque As Boolean
''' <summary>
''' When True, _validar skips the loss/surplus limit entirely, leaving the check to the caller. When
''' False, a loss/surplus beyond both the percentage limit and 100 throws.
''' </summary>
Private _icPerguntarDiferencaAcimaPermitido As Boolean
''' <summary>
''' _qtComprasNoKardex is not loaded by _consultar and is not cloned or compared, so the caller must
''' set it before any save that reaches the Kardex check. If it is left at zero, a QtTotVolumeRec of
''' 5000 gives a difference of 5000, which is above 1, and the save throws.
''' </summary>
Private _qtComprasNoKardex As Decimal
''' <summary>
''' Not read from the row in _consultar, and not copied by _clonarObjeto or compared by
''' _objetoEIgual. Setting it affects only the dirty flag.
''' </summary>
Private _qtCapacidade As Decimal
Private _qtEstoqueSisTubulacao As Decimal
''' <summary>
''' Filled from No_CheckSum by _consultar. When NoEdicaoObjeto is Alterando, _validar compares it
''' with the value the DAL currently returns for the key, and a mismatch blocks the save.
''' </summary>
Private _noCheckSum As Integer
''' <summary>
''' _noEdicaoObjeto drives _salvar's choice between insert and update. It also picks the branches in
''' _validar: the checksum test for Alterando, the early exit for Obtendo, and the skipped
''' EmpresaUsuariaBO closing-date test for Excluindo. No method here sets it, so the caller must.
''' </summary>
Private _noEdicaoObjeto As Enumerador.TipoEdicao
''' <summary>
''' When True, _validar returns before any check, so a save during synchronisation runs no
''' validation and leaves the closing labels untouched.
''' </summary>
Private _icSincronizando As Boolean
''' <summary>
''' One BancoDeDados reference serves every DAL call, every clone and the TanqueBO,
''' FechamentoDiarioBO and EmpresaUsuariaBO lookups made during validation.
''' </summary>
Private _BDados As BancoDeDados
''' <summary>
''' The dirty flag starts False. Any data setter that receives a different value raises it. Only the
''' end of _consultar lowers it; Limpar and DefinirBDados leave it as it is.
''' </summary>
Private _icFoiAtualizado As Boolean = False
Private _idConexaoCarregada As Integer


#End Region

#Region "Métodos Construtores"
    ''' <summary>
    ''' Método construtor para inicializar o objeto passando o banco de dados em uso
    ''' </summary>
    ''' <param name="BDados">Conexão com o Banco de dados</param>
    Friend Sub New(ByRef BDados As BancoDeDados)
        ' Friend keeps construction inside this assembly. ByRef has no effect here, because only
        ' the reference is stored. Nothing else is initialised, so until Limpar or _consultar
        ' runs, string fields are Nothing and every number and date is at its type default.
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Código da Pessoa Usuária
    ''' </summary>

    Public Property CdPessoaUsuaria As Integer

        Get
            ' Getters return the backing field without touching the database. A value is whatever
            ' the last setter, Limpar or _consultar left there.
            Return _cdPessoaUsuaria
        End Get

        Set(value As Integer)

            ' Every data setter follows this shape: write the field and raise _icFoiAtualizado
            ' only when the incoming value differs. For example, setting CdPessoaUsuaria to 7 on a
            ' fresh object raises the flag, and setting 7 again changes nothing. No setter ever
            ' lowers the flag.
            If _cdPessoaUsuaria <> value Then

                _cdPessoaUsuaria = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Código do produto
    ''' </summary>

    Public Property CdProduto As Integer

        Get
            Return _cdProduto
        End Get

        Set(value As Integer)

            ' CdProduto is part of the key. Changing it after a load redirects _excluir, the
            ' checksum lookup and the existence test in _salvar to another row; the loaded row
            ' keeps its old key.
            If _cdProduto <> value Then

                _cdProduto = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Descrição da Observação 1
    ''' </summary>

    Public Property DsObservacao1 As String

        Get
            Return _dsObservacao1
        End Get

        Set(value As String)

            ' VB's string <> treats Nothing and an empty string as equal. Replacing Nothing with
            ' an empty text therefore neither stores the empty string nor raises the flag, and
            ' _objetoEIgual treats the two the same way.
            If _dsObservacao1 <> value Then

                _dsObservacao1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Descrição da Observação 2
    ''' </summary>

    Public Property DsObservacao2 As String

        Get
            Return _dsObservacao2
        End Get

        Set(value As String)

            If _dsObservacao2 <> value Then

                _dsObservacao2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Descrição da Observação 3
    ''' </summary>

    Public Property DsObservacao3 As String

        Get
            Return _dsObservacao3
        End Get

        Set(value As String)

            If _dsObservacao3 <> value Then

                _dsObservacao3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Descrição da Observação 4
    ''' </summary>

    Public Property DsObservacao4 As String

        Get
            Return _dsObservacao4
        End Get

        Set(value As String)

            If _dsObservacao4 <> value Then

                _dsObservacao4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Descrição da Observação 5
    ''' </summary>

    Public Property DsObservacao5 As String

        Get
            Return _dsObservacao5
        End Get

        Set(value As String)

            If _dsObservacao5 <> value Then

                _dsObservacao5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property

    ''' <summary>
    ''' Loaded from Ds_Precos and cloned and compared like the observation texts. No method in this
    ''' class reads or parses its content.
    ''' </summary>
    Public Property DsPrecos As String

        Get
            Return _dsPrecos
        End Get

        Set(value As String)

            If _dsPrecos <> value Then

                _dsPrecos = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Data do Lmc que serve de base para a procura, insercao, exclusão e Atualização
    ''' </summary>

    Public Property DtLmc As DateTime

        Get
            Return _dtLmc
        End Get

        Set(value As DateTime)

            ' DateTime comparison includes the time part, so the same day at another time counts
            ' as a change. DtLmc is a key value and is also compared with the closing dates in
            ' _validar, so changing it can move the record into or out of a closed period.
            If _dtLmc <> value Then

                _dtLmc = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Data da Nota Fiscal 1
    ''' </summary>

    Public Property DtNF1 As DateTime

        Get
            Return _dtNF1
        End Get

        Set(value As DateTime)

            ' DtNF1 to DtNF6 are only stored, loaded, cloned and compared. No validation rule
            ' reads them.
            If _dtNF1 <> value Then

                _dtNF1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Data da Nota fiscal 2
    ''' </summary>

    Public Property DtNF2 As DateTime

        Get
            Return _dtNF2
        End Get

        Set(value As DateTime)

            If _dtNF2 <> value Then

                _dtNF2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Data da Nota Fiscal 3
    ''' </summary>

    Public Property DtNF3 As DateTime

        Get
            Return _dtNF3
        End Get

        Set(value As DateTime)

            If _dtNF3 <> value Then

                _dtNF3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Data da Nota Fiscal 4
    ''' </summary>

    Public Property DtNF4 As DateTime

        Get
            Return _dtNF4
        End Get

        Set(value As DateTime)

            If _dtNF4 <> value Then

                _dtNF4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Data da Nota Fiscal 5
    ''' </summary>

    Public Property DtNF5 As DateTime

        Get
            Return _dtNF5
        End Get

        Set(value As DateTime)

            If _dtNF5 <> value Then

                _dtNF5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Data da Nota Fiscal 6
    ''' </summary>

    Public Property DtNF6 As DateTime

        Get
            Return _dtNF6
        End Get

        Set(value As DateTime)

            If _dtNF6 <> value Then

                _dtNF6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property

    ''' <summary>
    ''' This persisted flag comes from Ic_Sincronizado and goes through the dirty-flag setter. It is
    ''' distinct from IcSincronizando, whose setter never raises the flag and which makes _validar
    ''' skip every check.
    ''' </summary>
    Public Property IcSincronizado As Boolean

        Get
            Return _icSincronizado
        End Get

        Set(value As Boolean)

            If _icSincronizado <> value Then

                _icSincronizado = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Abertura Tanque 1
    ''' </summary>

    Public Property NmEstAbeTanq1 As String

        Get
            Return _nmEstAbeTanq1
        End Get

        Set(value As String)

            ' An opening label becomes the closing label of the same slot when _validar finds the
            ' closing label empty.
            If _nmEstAbeTanq1 <> value Then

                _nmEstAbeTanq1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Abertura Tanque 2
    ''' </summary>

    Public Property NmEstAbeTanq2 As String

        Get
            Return _nmEstAbeTanq2
        End Get

        Set(value As String)

            If _nmEstAbeTanq2 <> value Then

                _nmEstAbeTanq2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Abertura Tanque 3
    ''' </summary>

    Public Property NmEstAbeTanq3 As String

        Get
            Return _nmEstAbeTanq3
        End Get

        Set(value As String)

            If _nmEstAbeTanq3 <> value Then

                _nmEstAbeTanq3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Abertura Tanque 4
    ''' </summary>

    Public Property NmEstAbeTanq4 As String

        Get
            Return _nmEstAbeTanq4
        End Get

        Set(value As String)

            If _nmEstAbeTanq4 <> value Then

                _nmEstAbeTanq4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Abertura Tanque 5
    ''' </summary>

    Public Property NmEstAbeTanq5 As String

        Get
            Return _nmEstAbeTanq5
        End Get

        Set(value As String)

            If _nmEstAbeTanq5 <> value Then

                _nmEstAbeTanq5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Abertura Tanque 6
    ''' </summary>

    Public Property NmEstAbeTanq6 As String

        Get
            Return _nmEstAbeTanq6
        End Get

        Set(value As String)

            If _nmEstAbeTanq6 <> value Then

                _nmEstAbeTanq6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Fechamento Tanque 1
    ''' </summary>

    Public Property NmEstFecTanq1 As String

        Get
            Return _nmEstFecTanq1
        End Get

        Set(value As String)

            ' _obterCapacidadeTanque splits this closing label on dashes, so each part must be a
            ' tank number that CByte can convert. For example, "1-3" sums tanks 1 and 3, while a
            ' non-numeric part makes validation throw. The label also names the slot in the
            ' capacity and loss messages.
            If _nmEstFecTanq1 <> value Then

                _nmEstFecTanq1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Fechamento Tanque 2
    ''' </summary>

    Public Property NmEstFecTanq2 As String

        Get
            Return _nmEstFecTanq2
        End Get

        Set(value As String)

            If _nmEstFecTanq2 <> value Then

                _nmEstFecTanq2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Fechamento Tanque 3
    ''' </summary>

    Public Property NmEstFecTanq3 As String

        Get
            Return _nmEstFecTanq3
        End Get

        Set(value As String)

            If _nmEstFecTanq3 <> value Then

                _nmEstFecTanq3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Fechamento Tanque 4
    ''' </summary>

    Public Property NmEstFecTanq4 As String

        Get
            Return _nmEstFecTanq4
        End Get

        Set(value As String)

            If _nmEstFecTanq4 <> value Then

                _nmEstFecTanq4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Fechamento Tanque 5
    ''' </summary>

    Public Property NmEstFecTanq5 As String

        Get
            Return _nmEstFecTanq5
        End Get

        Set(value As String)

            If _nmEstFecTanq5 <> value Then

                _nmEstFecTanq5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Texto de Leitura do Estoque Fechamento Tanque 6
    ''' </summary>

    Public Property NmEstFecTanq6 As String

        Get
            Return _nmEstFecTanq6
        End Get

        Set(value As String)

            If _nmEstFecTanq6 <> value Then

                _nmEstFecTanq6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 01 de 20
    ''' </summary>

    Public Property NoBico1 As Byte

        Get
            Return _noBico1
        End Get

        Set(value As Byte)

            ' A Byte holds 0 to 255. _consultar converts No_Bico1 implicitly on assignment, so a
            ' stored value outside that range throws instead of loading.
            If _noBico1 <> value Then

                _noBico1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 10 de 20
    ''' </summary>

    Public Property NoBico10 As Byte

        Get
            Return _noBico10
        End Get

        Set(value As Byte)

            If _noBico10 <> value Then

                _noBico10 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 11 de 20
    ''' </summary>

    Public Property NoBico11 As Byte

        Get
            Return _noBico11
        End Get

        Set(value As Byte)

            If _noBico11 <> value Then

                _noBico11 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 12 de 20
    ''' </summary>

    Public Property NoBico12 As Byte

        Get
            Return _noBico12
        End Get

        Set(value As Byte)

            If _noBico12 <> value Then

                _noBico12 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 13 de 20
    ''' </summary>

    Public Property NoBico13 As Byte

        Get
            Return _noBico13
        End Get

        Set(value As Byte)

            If _noBico13 <> value Then

                _noBico13 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 14 de 20
    ''' </summary>

    Public Property NoBico14 As Byte

        Get
            Return _noBico14
        End Get

        Set(value As Byte)

            If _noBico14 <> value Then

                _noBico14 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 15 de 20
    ''' </summary>

    Public Property NoBico15 As Byte

        Get
            Return _noBico15
        End Get

        Set(value As Byte)

            If _noBico15 <> value Then

                _noBico15 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 16 de 20
    ''' </summary>

    Public Property NoBico16 As Byte

        Get
            Return _noBico16
        End Get

        Set(value As Byte)

            If _noBico16 <> value Then

                _noBico16 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 17 de 20
    ''' </summary>

    Public Property NoBico17 As Byte

        Get
            Return _noBico17
        End Get

        Set(value As Byte)

            If _noBico17 <> value Then

                _noBico17 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 18 de 20
    ''' </summary>

    Public Property NoBico18 As Byte

        Get
            Return _noBico18
        End Get

        Set(value As Byte)

            If _noBico18 <> value Then

                _noBico18 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 19 de 20
    ''' </summary>

    Public Property NoBico19 As Byte

        Get
            Return _noBico19
        End Get

        Set(value As Byte)

            If _noBico19 <> value Then

                _noBico19 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 02 de 20
    ''' </summary>

    Public Property NoBico2 As Byte

        Get
            Return _noBico2
        End Get

        Set(value As Byte)

            If _noBico2 <> value Then

                _noBico2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 20 de 20
    ''' </summary>

    Public Property NoBico20 As Byte

        Get
            Return _noBico20
        End Get

        Set(value As Byte)

            If _noBico20 <> value Then

                _noBico20 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 03 de 20
    ''' </summary>

    Public Property NoBico3 As Byte

        Get
            Return _noBico3
        End Get

        Set(value As Byte)

            If _noBico3 <> value Then

                _noBico3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 04 de 20
    ''' </summary>

    Public Property NoBico4 As Byte

        Get
            Return _noBico4
        End Get

        Set(value As Byte)

            If _noBico4 <> value Then

                _noBico4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 05 de 20
    ''' </summary>

    Public Property NoBico5 As Byte

        Get
            Return _noBico5
        End Get

        Set(value As Byte)

            If _noBico5 <> value Then

                _noBico5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 06 de 20
    ''' </summary>

    Public Property NoBico6 As Byte

        Get
            Return _noBico6
        End Get

        Set(value As Byte)

            If _noBico6 <> value Then

                _noBico6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 07 de 20
    ''' </summary>

    Public Property NoBico7 As Byte

        Get
            Return _noBico7
        End Get

        Set(value As Byte)

            If _noBico7 <> value Then

                _noBico7 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 08 de 20
    ''' </summary>

    Public Property NoBico8 As Byte

        Get
            Return _noBico8
        End Get

        Set(value As Byte)

            If _noBico8 <> value Then

                _noBico8 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de identificação do bico nº 09 de 20
    ''' </summary>

    Public Property NoBico9 As Byte

        Get
            Return _noBico9
        End Get

        Set(value As Byte)

            If _noBico9 <> value Then

                _noBico9 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 1
    ''' </summary>

    Public Property NoEncAbe1 As Double

        Get
            Return _noEncAbe1
        End Get

        Set(value As Double)

            ' Double values are compared with exact equality, here and in _objetoEIgual. Two
            ' readings that differ only in the last binary digit count as different, and that
            ' difference alone makes _alterar issue a write.
            If _noEncAbe1 <> value Then

                _noEncAbe1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 10
    ''' </summary>

    Public Property NoEncAbe10 As Double

        Get
            Return _noEncAbe10
        End Get

        Set(value As Double)

            If _noEncAbe10 <> value Then

                _noEncAbe10 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 11
    ''' </summary>

    Public Property NoEncAbe11 As Double

        Get
            Return _noEncAbe11
        End Get

        Set(value As Double)

            If _noEncAbe11 <> value Then

                _noEncAbe11 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 12
    ''' </summary>

    Public Property NoEncAbe12 As Double

        Get
            Return _noEncAbe12
        End Get

        Set(value As Double)

            If _noEncAbe12 <> value Then

                _noEncAbe12 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 13
    ''' </summary>

    Public Property NoEncAbe13 As Double

        Get
            Return _noEncAbe13
        End Get

        Set(value As Double)

            If _noEncAbe13 <> value Then

                _noEncAbe13 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 14
    ''' </summary>

    Public Property NoEncAbe14 As Double

        Get
            Return _noEncAbe14
        End Get

        Set(value As Double)

            If _noEncAbe14 <> value Then

                _noEncAbe14 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 15
    ''' </summary>

    Public Property NoEncAbe15 As Double

        Get
            Return _noEncAbe15
        End Get

        Set(value As Double)

            If _noEncAbe15 <> value Then

                _noEncAbe15 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 16
    ''' </summary>

    Public Property NoEncAbe16 As Double

        Get
            Return _noEncAbe16
        End Get

        Set(value As Double)

            If _noEncAbe16 <> value Then

                _noEncAbe16 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 17
    ''' </summary>

    Public Property NoEncAbe17 As Double

        Get
            Return _noEncAbe17
        End Get

        Set(value As Double)

            If _noEncAbe17 <> value Then

                _noEncAbe17 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 18
    ''' </summary>

    Public Property NoEncAbe18 As Double

        Get
            Return _noEncAbe18
        End Get

        Set(value As Double)

            If _noEncAbe18 <> value Then

                _noEncAbe18 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 19
    ''' </summary>

    Public Property NoEncAbe19 As Double

        Get
            Return _noEncAbe19
        End Get

        Set(value As Double)

            If _noEncAbe19 <> value Then

                _noEncAbe19 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 2
    ''' </summary>

    Public Property NoEncAbe2 As Double

        Get
            Return _noEncAbe2
        End Get

        Set(value As Double)

            If _noEncAbe2 <> value Then

                _noEncAbe2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 20
    ''' </summary>

    Public Property NoEncAbe20 As Double

        Get
            Return _noEncAbe20
        End Get

        Set(value As Double)

            If _noEncAbe20 <> value Then

                _noEncAbe20 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 3
    ''' </summary>

    Public Property NoEncAbe3 As Double

        Get
            Return _noEncAbe3
        End Get

        Set(value As Double)

            If _noEncAbe3 <> value Then

                _noEncAbe3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 4
    ''' </summary>

    Public Property NoEncAbe4 As Double

        Get
            Return _noEncAbe4
        End Get

        Set(value As Double)

            If _noEncAbe4 <> value Then

                _noEncAbe4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 5
    ''' </summary>

    Public Property NoEncAbe5 As Double

        Get
            Return _noEncAbe5
        End Get

        Set(value As Double)

            If _noEncAbe5 <> value Then

                _noEncAbe5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 6
    ''' </summary>

    Public Property NoEncAbe6 As Double

        Get
            Return _noEncAbe6
        End Get

        Set(value As Double)

            If _noEncAbe6 <> value Then

                _noEncAbe6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 7
    ''' </summary>

    Public Property NoEncAbe7 As Double

        Get
            Return _noEncAbe7
        End Get

        Set(value As Double)

            If _noEncAbe7 <> value Then

                _noEncAbe7 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 8
    ''' </summary>

    Public Property NoEncAbe8 As Double

        Get
            Return _noEncAbe8
        End Get

        Set(value As Double)

            If _noEncAbe8 <> value Then

                _noEncAbe8 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Abertura 9
    ''' </summary>

    Public Property NoEncAbe9 As Double

        Get
            Return _noEncAbe9
        End Get

        Set(value As Double)

            If _noEncAbe9 <> value Then

                _noEncAbe9 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 1
    ''' </summary>

    Public Property NoEncFec1 As Double

        Get
            Return _noEncFec1
        End Get

        Set(value As Double)

            ' Closing readings are stored as given. Nothing here checks them against the opening
            ' reading of the same slot.
            If _noEncFec1 <> value Then

                _noEncFec1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 10
    ''' </summary>

    Public Property NoEncFec10 As Double

        Get
            Return _noEncFec10
        End Get

        Set(value As Double)

            If _noEncFec10 <> value Then

                _noEncFec10 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 11
    ''' </summary>

    Public Property NoEncFec11 As Double

        Get
            Return _noEncFec11
        End Get

        Set(value As Double)

            If _noEncFec11 <> value Then

                _noEncFec11 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 12
    ''' </summary>

    Public Property NoEncFec12 As Double

        Get
            Return _noEncFec12
        End Get

        Set(value As Double)

            If _noEncFec12 <> value Then

                _noEncFec12 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 13
    ''' </summary>

    Public Property NoEncFec13 As Double

        Get
            Return _noEncFec13
        End Get

        Set(value As Double)

            If _noEncFec13 <> value Then

                _noEncFec13 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 14
    ''' </summary>

    Public Property NoEncFec14 As Double

        Get
            Return _noEncFec14
        End Get

        Set(value As Double)

            If _noEncFec14 <> value Then

                _noEncFec14 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 15
    ''' </summary>

    Public Property NoEncFec15 As Double

        Get
            Return _noEncFec15
        End Get

        Set(value As Double)

            If _noEncFec15 <> value Then

                _noEncFec15 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 16
    ''' </summary>

    Public Property NoEncFec16 As Double

        Get
            Return _noEncFec16
        End Get

        Set(value As Double)

            If _noEncFec16 <> value Then

                _noEncFec16 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 17
    ''' </summary>

    Public Property NoEncFec17 As Double

        Get
            Return _noEncFec17
        End Get

        Set(value As Double)

            If _noEncFec17 <> value Then

                _noEncFec17 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 18
    ''' </summary>

    Public Property NoEncFec18 As Double

        Get
            Return _noEncFec18
        End Get

        Set(value As Double)

            If _noEncFec18 <> value Then

                _noEncFec18 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 19
    ''' </summary>

    Public Property NoEncFec19 As Double

        Get
            Return _noEncFec19
        End Get

        Set(value As Double)

            If _noEncFec19 <> value Then

                _noEncFec19 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 2
    ''' </summary>

    Public Property NoEncFec2 As Double

        Get
            Return _noEncFec2
        End Get

        Set(value As Double)

            If _noEncFec2 <> value Then

                _noEncFec2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 20
    ''' </summary>

    Public Property NoEncFec20 As Double

        Get
            Return _noEncFec20
        End Get

        Set(value As Double)

            If _noEncFec20 <> value Then

                _noEncFec20 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 3
    ''' </summary>

    Public Property NoEncFec3 As Double

        Get
            Return _noEncFec3
        End Get

        Set(value As Double)

            If _noEncFec3 <> value Then

                _noEncFec3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 4
    ''' </summary>

    Public Property NoEncFec4 As Double

        Get
            Return _noEncFec4
        End Get

        Set(value As Double)

            If _noEncFec4 <> value Then

                _noEncFec4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 5
    ''' </summary>

    Public Property NoEncFec5 As Double

        Get
            Return _noEncFec5
        End Get

        Set(value As Double)

            If _noEncFec5 <> value Then

                _noEncFec5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 6
    ''' </summary>

    Public Property NoEncFec6 As Double

        Get
            Return _noEncFec6
        End Get

        Set(value As Double)

            If _noEncFec6 <> value Then

                _noEncFec6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 7
    ''' </summary>

    Public Property NoEncFec7 As Double

        Get
            Return _noEncFec7
        End Get

        Set(value As Double)

            If _noEncFec7 <> value Then

                _noEncFec7 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 8
    ''' </summary>

    Public Property NoEncFec8 As Double

        Get
            Return _noEncFec8
        End Get

        Set(value As Double)

            If _noEncFec8 <> value Then

                _noEncFec8 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Encerrante Fechamento 9
    ''' </summary>

    Public Property NoEncFec9 As Double

        Get
            Return _noEncFec9
        End Get

        Set(value As Double)

            If _noEncFec9 <> value Then

                _noEncFec9 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número da Nota Fiscal 1
    ''' </summary>

    Public Property NoNF1 As Integer

        Get
            Return _noNF1
        End Get

        Set(value As Integer)

            ' Invoice numbers 1 to 6. Limpar and a null column both give zero; zero is not
            ' rejected.
            If _noNF1 <> value Then

                _noNF1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número da Nota Fiscal 2
    ''' </summary>

    Public Property NoNF2 As Integer

        Get
            Return _noNF2
        End Get

        Set(value As Integer)

            If _noNF2 <> value Then

                _noNF2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número da Nota Fiscal 3
    ''' </summary>

    Public Property NoNF3 As Integer

        Get
            Return _noNF3
        End Get

        Set(value As Integer)

            If _noNF3 <> value Then

                _noNF3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número da Nota Fiscal 4
    ''' </summary>

    Public Property NoNF4 As Integer

        Get
            Return _noNF4
        End Get

        Set(value As Integer)

            If _noNF4 <> value Then

                _noNF4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número da Nota Fiscal 5
    ''' </summary>

    Public Property NoNF5 As Integer

        Get
            Return _noNF5
        End Get

        Set(value As Integer)

            If _noNF5 <> value Then

                _noNF5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número da Nota Fiscal 6
    ''' </summary>

    Public Property NoNF6 As Integer

        Get
            Return _noNF6
        End Get

        Set(value As Integer)

            If _noNF6 <> value Then

                _noNF6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número de Página
    ''' </summary>

    Public Property NoPagina As Integer

        Get
            Return _noPagina
        End Get

        Set(value As Integer)

            ' Stored, loaded, cloned and compared. No validation reads the page number.
            If _noPagina <> value Then

                _noPagina = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque Destino (nota 1)
    ''' </summary>

    Public Property NoTanqDes1 As Byte

        Get
            Return _noTanqDes1
        End Get

        Set(value As Byte)

            ' The destination tank of each invoice slot is a Byte, read from No_TanqDes1 with the
            ' same 0 to 255 conversion limit. The capacity check uses the NmEstFecTanq labels, not
            ' these numbers.
            If _noTanqDes1 <> value Then

                _noTanqDes1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque Destino (nota 2)
    ''' </summary>

    Public Property NoTanqDes2 As Byte

        Get
            Return _noTanqDes2
        End Get

        Set(value As Byte)

            If _noTanqDes2 <> value Then

                _noTanqDes2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque Destino (nota 3)
    ''' </summary>

    Public Property NoTanqDes3 As Byte

        Get
            Return _noTanqDes3
        End Get

        Set(value As Byte)

            If _noTanqDes3 <> value Then

                _noTanqDes3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque Destino (nota 4)
    ''' </summary>

    Public Property NoTanqDes4 As Byte

        Get
            Return _noTanqDes4
        End Get

        Set(value As Byte)

            If _noTanqDes4 <> value Then

                _noTanqDes4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque Destino (nota 5)
    ''' </summary>

    Public Property NoTanqDes5 As Byte

        Get
            Return _noTanqDes5
        End Get

        Set(value As Byte)

            If _noTanqDes5 <> value Then

                _noTanqDes5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque Destino (nota 6)
    ''' </summary>

    Public Property NoTanqDes6 As Byte

        Get
            Return _noTanqDes6
        End Get

        Set(value As Byte)

            If _noTanqDes6 <> value Then

                _noTanqDes6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 1
    ''' </summary>

    Public Property NoTanque1 As String

        Get
            Return _noTanque1
        End Get

        Set(value As String)

            ' The twenty NoTanque slots are strings. They are stored and compared only; neither
            ' validation nor the capacity lookup reads them.
            If _noTanque1 <> value Then

                _noTanque1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 10
    ''' </summary>

    Public Property NoTanque10 As String

        Get
            Return _noTanque10
        End Get

        Set(value As String)

            If _noTanque10 <> value Then

                _noTanque10 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 11
    ''' </summary>

    Public Property NoTanque11 As String

        Get
            Return _noTanque11
        End Get

        Set(value As String)

            If _noTanque11 <> value Then

                _noTanque11 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 12
    ''' </summary>

    Public Property NoTanque12 As String

        Get
            Return _noTanque12
        End Get

        Set(value As String)

            If _noTanque12 <> value Then

                _noTanque12 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 13
    ''' </summary>

    Public Property NoTanque13 As String

        Get
            Return _noTanque13
        End Get

        Set(value As String)

            If _noTanque13 <> value Then

                _noTanque13 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 14
    ''' </summary>

    Public Property NoTanque14 As String

        Get
            Return _noTanque14
        End Get

        Set(value As String)

            If _noTanque14 <> value Then

                _noTanque14 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 15
    ''' </summary>

    Public Property NoTanque15 As String

        Get
            Return _noTanque15
        End Get

        Set(value As String)

            If _noTanque15 <> value Then

                _noTanque15 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 16
    ''' </summary>

    Public Property NoTanque16 As String

        Get
            Return _noTanque16
        End Get

        Set(value As String)

            If _noTanque16 <> value Then

                _noTanque16 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 17
    ''' </summary>

    Public Property NoTanque17 As String

        Get
            Return _noTanque17
        End Get

        Set(value As String)

            If _noTanque17 <> value Then

                _noTanque17 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 18
    ''' </summary>

    Public Property NoTanque18 As String

        Get
            Return _noTanque18
        End Get

        Set(value As String)

            If _noTanque18 <> value Then

                _noTanque18 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 19
    ''' </summary>

    Public Property NoTanque19 As String

        Get
            Return _noTanque19
        End Get

        Set(value As String)

            If _noTanque19 <> value Then

                _noTanque19 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque   2
    ''' </summary>

    Public Property NoTanque2 As String

        Get
            Return _noTanque2
        End Get

        Set(value As String)

            If _noTanque2 <> value Then

                _noTanque2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 20
    ''' </summary>

    Public Property NoTanque20 As String

        Get
            Return _noTanque20
        End Get

        Set(value As String)

            If _noTanque20 <> value Then

                _noTanque20 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 3
    ''' </summary>

    Public Property NoTanque3 As String

        Get
            Return _noTanque3
        End Get

        Set(value As String)

            If _noTanque3 <> value Then

                _noTanque3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 4
    ''' </summary>

    Public Property NoTanque4 As String

        Get
            Return _noTanque4
        End Get

        Set(value As String)

            If _noTanque4 <> value Then

                _noTanque4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 5
    ''' </summary>

    Public Property NoTanque5 As String

        Get
            Return _noTanque5
        End Get

        Set(value As String)

            If _noTanque5 <> value Then

                _noTanque5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 6
    ''' </summary>

    Public Property NoTanque6 As String

        Get
            Return _noTanque6
        End Get

        Set(value As String)

            If _noTanque6 <> value Then

                _noTanque6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 7
    ''' </summary>

    Public Property NoTanque7 As String

        Get
            Return _noTanque7
        End Get

        Set(value As String)

            If _noTanque7 <> value Then

                _noTanque7 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 8
    ''' </summary>

    Public Property NoTanque8 As String

        Get
            Return _noTanque8
        End Get

        Set(value As String)

            If _noTanque8 <> value Then

                _noTanque8 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Número do Tanque 9
    ''' </summary>

    Public Property NoTanque9 As String

        Get
            Return _noTanque9
        End Get

        Set(value As String)

            If _noTanque9 <> value Then

                _noTanque9 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 1
    ''' </summary>

    Public Property QtAfericoes1 As Double

        Get
            Return _qtAfericoes1
        End Get

        Set(value As Double)

            ' The twenty QtAfericoes slots are stored and compared only. No validation applies a
            ' sign or range check to them.
            If _qtAfericoes1 <> value Then

                _qtAfericoes1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 10
    ''' </summary>

    Public Property QtAfericoes10 As Double

        Get
            Return _qtAfericoes10
        End Get

        Set(value As Double)

            If _qtAfericoes10 <> value Then

                _qtAfericoes10 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 11
    ''' </summary>

    Public Property QtAfericoes11 As Double

        Get
            Return _qtAfericoes11
        End Get

        Set(value As Double)

            If _qtAfericoes11 <> value Then

                _qtAfericoes11 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 12
    ''' </summary>

    Public Property QtAfericoes12 As Double

        Get
            Return _qtAfericoes12
        End Get

        Set(value As Double)

            If _qtAfericoes12 <> value Then

                _qtAfericoes12 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 13
    ''' </summary>

    Public Property QtAfericoes13 As Double

        Get
            Return _qtAfericoes13
        End Get

        Set(value As Double)

            If _qtAfericoes13 <> value Then

                _qtAfericoes13 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 14
    ''' </summary>

    Public Property QtAfericoes14 As Double

        Get
            Return _qtAfericoes14
        End Get

        Set(value As Double)

            If _qtAfericoes14 <> value Then

                _qtAfericoes14 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 15
    ''' </summary>

    Public Property QtAfericoes15 As Double

        Get
            Return _qtAfericoes15
        End Get

        Set(value As Double)

            If _qtAfericoes15 <> value Then

                _qtAfericoes15 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 16
    ''' </summary>

    Public Property QtAfericoes16 As Double

        Get
            Return _qtAfericoes16
        End Get

        Set(value As Double)

            If _qtAfericoes16 <> value Then

                _qtAfericoes16 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 17
    ''' </summary>

    Public Property QtAfericoes17 As Double

        Get
            Return _qtAfericoes17
        End Get

        Set(value As Double)

            If _qtAfericoes17 <> value Then

                _qtAfericoes17 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 18
    ''' </summary>

    Public Property QtAfericoes18 As Double

        Get
            Return _qtAfericoes18
        End Get

        Set(value As Double)

            If _qtAfericoes18 <> value Then

                _qtAfericoes18 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 19
    ''' </summary>

    Public Property QtAfericoes19 As Double

        Get
            Return _qtAfericoes19
        End Get

        Set(value As Double)

            If _qtAfericoes19 <> value Then

                _qtAfericoes19 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 2
    ''' </summary>

    Public Property QtAfericoes2 As Double

        Get
            Return _qtAfericoes2
        End Get

        Set(value As Double)

            If _qtAfericoes2 <> value Then

                _qtAfericoes2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 20
    ''' </summary>

    Public Property QtAfericoes20 As Double

        Get
            Return _qtAfericoes20
        End Get

        Set(value As Double)

            If _qtAfericoes20 <> value Then

                _qtAfericoes20 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 3
    ''' </summary>

    Public Property QtAfericoes3 As Double

        Get
            Return _qtAfericoes3
        End Get

        Set(value As Double)

            If _qtAfericoes3 <> value Then

                _qtAfericoes3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 4
    ''' </summary>

    Public Property QtAfericoes4 As Double

        Get
            Return _qtAfericoes4
        End Get

        Set(value As Double)

            If _qtAfericoes4 <> value Then

                _qtAfericoes4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 5
    ''' </summary>

    Public Property QtAfericoes5 As Double

        Get
            Return _qtAfericoes5
        End Get

        Set(value As Double)

            If _qtAfericoes5 <> value Then

                _qtAfericoes5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 6
    ''' </summary>

    Public Property QtAfericoes6 As Double

        Get
            Return _qtAfericoes6
        End Get

        Set(value As Double)

            If _qtAfericoes6 <> value Then

                _qtAfericoes6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 7
    ''' </summary>

    Public Property QtAfericoes7 As Double

        Get
            Return _qtAfericoes7
        End Get

        Set(value As Double)

            If _qtAfericoes7 <> value Then

                _qtAfericoes7 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 8
    ''' </summary>

    Public Property QtAfericoes8 As Double

        Get
            Return _qtAfericoes8
        End Get

        Set(value As Double)

            If _qtAfericoes8 <> value Then

                _qtAfericoes8 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Aferições 9
    ''' </summary>

    Public Property QtAfericoes9 As Double

        Get
            Return _qtAfericoes9
        End Get

        Set(value As Double)

            If _qtAfericoes9 <> value Then

                _qtAfericoes9 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Abertura do Tanque 1
    ''' </summary>

    Public Property QtEstAbeTanq1 As Double

        Get
            Return _qtEstAbeTanq1
        End Get

        Set(value As Double)

            ' Checked for negatives. With QtEstFecTanq1 it also feeds _existeTanqueNegativo: an
            ' opening above zero with a closing at or below zero marks the slot for the "transfer
            ' to" list of the loss message.
            If _qtEstAbeTanq1 <> value Then

                _qtEstAbeTanq1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Abertura do Tanque 2
    ''' </summary>

    Public Property QtEstAbeTanq2 As Double

        Get
            Return _qtEstAbeTanq2
        End Get

        Set(value As Double)

            If _qtEstAbeTanq2 <> value Then

                _qtEstAbeTanq2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Abertura do Tanque 3
    ''' </summary>

    Public Property QtEstAbeTanq3 As Double

        Get
            Return _qtEstAbeTanq3
        End Get

        Set(value As Double)

            If _qtEstAbeTanq3 <> value Then

                _qtEstAbeTanq3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Abertura do Tanque 4
    ''' </summary>

    Public Property QtEstAbeTanq4 As Double

        Get
            Return _qtEstAbeTanq4
        End Get

        Set(value As Double)

            If _qtEstAbeTanq4 <> value Then

                _qtEstAbeTanq4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Abertura do Tanque 5
    ''' </summary>

    Public Property QtEstAbeTanq5 As Double

        Get
            Return _qtEstAbeTanq5
        End Get

        Set(value As Double)

            If _qtEstAbeTanq5 <> value Then

                _qtEstAbeTanq5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Abertura do Tanque 6
    ''' </summary>

    Public Property QtEstAbeTanq6 As Double

        Get
            Return _qtEstAbeTanq6
        End Get

        Set(value As Double)

            If _qtEstAbeTanq6 <> value Then

                _qtEstAbeTanq6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Fechamento do Tanque 1
    ''' </summary>

    Public Property QtEstFecTanq1 As Double

        Get
            Return _qtEstFecTanq1
        End Get

        Set(value As Double)

            ' Read three times in _validar: in the negative test, in the capacity comparison
            ' against the tanks in NmEstFecTanq1, and in the positive-tank test behind the loss
            ' message.
            If _qtEstFecTanq1 <> value Then

                _qtEstFecTanq1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Fechamento do Tanque 2
    ''' </summary>

    Public Property QtEstFecTanq2 As Double

        Get
            Return _qtEstFecTanq2
        End Get

        Set(value As Double)

            If _qtEstFecTanq2 <> value Then

                _qtEstFecTanq2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Fechamento do Tanque 3
    ''' </summary>

    Public Property QtEstFecTanq3 As Double

        Get
            Return _qtEstFecTanq3
        End Get

        Set(value As Double)

            If _qtEstFecTanq3 <> value Then

                _qtEstFecTanq3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Fechamento do Tanque 4
    ''' </summary>

    Public Property QtEstFecTanq4 As Double

        Get
            Return _qtEstFecTanq4
        End Get

        Set(value As Double)

            If _qtEstFecTanq4 <> value Then

                _qtEstFecTanq4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Fechamento do Tanque 5
    ''' </summary>

    Public Property QtEstFecTanq5 As Double

        Get
            Return _qtEstFecTanq5
        End Get

        Set(value As Double)

            If _qtEstFecTanq5 <> value Then

                _qtEstFecTanq5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade do Estoque de Fechamento do Tanque 6
    ''' </summary>

    Public Property QtEstFecTanq6 As Double

        Get
            Return _qtEstFecTanq6
        End Get

        Set(value As Double)

            If _qtEstFecTanq6 <> value Then

                _qtEstFecTanq6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Total de Estoque Escritural
    ''' </summary>

    Public Property QtEstoqueEscritural As Double

        Get
            Return _qtEstoqueEscritural
        End Get

        Set(value As Double)

            ' The base of the loss/surplus limit: escritural times TxMaxPerdaSobra / 100, plus 1.
            ' A value of zero or below also selects the generic cause text in
            ' _motivoPerdasSobrasAcimaPermitido.
            If _qtEstoqueEscritural <> value Then

                _qtEstoqueEscritural = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Total de Estoque Fechamento
    ''' </summary>

    Public Property QtEstoqueFechamento As Double

        Get
            Return _qtEstoqueFechamento
        End Get

        Set(value As Double)

            ' Only the negative check in _validar reads this value.
            If _qtEstoqueFechamento <> value Then

                _qtEstoqueFechamento = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Perda ou Sobras
    ''' </summary>

    Public Property QtPerdasSobras As Double

        Get
            Return _qtPerdasSobras
        End Get

        Set(value As Double)

            ' Only the magnitude is tested, so a loss of -150 and a surplus of 150 are treated
            ' alike. The rounded magnitude is also printed as the litres to move in the cause
            ' text.
            If _qtPerdasSobras <> value Then

                _qtPerdasSobras = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Total de Estoque Abertura
    ''' </summary>

    Public Property QtTotEstAbertura As Double

        Get
            Return _qtTotEstAbertura
        End Get

        Set(value As Double)

            ' The total opening stock is checked only for being negative.
            If _qtTotEstAbertura <> value Then

                _qtTotEstAbertura = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Total de Estoque Fechamento
    ''' </summary>

    Public Property QtTotEstFechamento As Double

        Get
            Return _qtTotEstFechamento
        End Get

        Set(value As Double)

            If _qtTotEstFechamento <> value Then

                _qtTotEstFechamento = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Total do Volume Recebido
    ''' </summary>

    Public Property QtTotVolumeRec As Double

        Get
            Return _qtTotVolumeRec
        End Get

        Set(value As Double)

            ' Compared with QtComprasNoKardex; a difference above 1 makes the save throw. It is
            ' also checked for being negative.
            If _qtTotVolumeRec <> value Then

                _qtTotVolumeRec = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 1
    ''' </summary>

    Public Property QtVenda1 As Double

        Get
            Return _qtVenda1
        End Get

        Set(value As Double)

            ' Each QtVendaN has a negative check whose message names bico N.
            If _qtVenda1 <> value Then

                _qtVenda1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 10
    ''' </summary>

    Public Property QtVenda10 As Double

        Get
            Return _qtVenda10
        End Get

        Set(value As Double)

            If _qtVenda10 <> value Then

                _qtVenda10 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 11
    ''' </summary>

    Public Property QtVenda11 As Double

        Get
            Return _qtVenda11
        End Get

        Set(value As Double)

            If _qtVenda11 <> value Then

                _qtVenda11 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 12
    ''' </summary>

    Public Property QtVenda12 As Double

        Get
            Return _qtVenda12
        End Get

        Set(value As Double)

            If _qtVenda12 <> value Then

                _qtVenda12 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 13
    ''' </summary>

    Public Property QtVenda13 As Double

        Get
            Return _qtVenda13
        End Get

        Set(value As Double)

            If _qtVenda13 <> value Then

                _qtVenda13 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 14
    ''' </summary>

    Public Property QtVenda14 As Double

        Get
            Return _qtVenda14
        End Get

        Set(value As Double)

            If _qtVenda14 <> value Then

                _qtVenda14 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 15
    ''' </summary>

    Public Property QtVenda15 As Double

        Get
            Return _qtVenda15
        End Get

        Set(value As Double)

            If _qtVenda15 <> value Then

                _qtVenda15 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 16
    ''' </summary>

    Public Property QtVenda16 As Double

        Get
            Return _qtVenda16
        End Get

        Set(value As Double)

            If _qtVenda16 <> value Then

                _qtVenda16 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 17
    ''' </summary>

    Public Property QtVenda17 As Double

        Get
            Return _qtVenda17
        End Get

        Set(value As Double)

            If _qtVenda17 <> value Then

                _qtVenda17 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 18
    ''' </summary>

    Public Property QtVenda18 As Double

        Get
            Return _qtVenda18
        End Get

        Set(value As Double)

            If _qtVenda18 <> value Then

                _qtVenda18 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 19
    ''' </summary>

    Public Property QtVenda19 As Double

        Get
            Return _qtVenda19
        End Get

        Set(value As Double)

            If _qtVenda19 <> value Then

                _qtVenda19 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida  2
    ''' </summary>

    Public Property QtVenda2 As Double

        Get
            Return _qtVenda2
        End Get

        Set(value As Double)

            If _qtVenda2 <> value Then

                _qtVenda2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 20
    ''' </summary>

    Public Property QtVenda20 As Double

        Get
            Return _qtVenda20
        End Get

        Set(value As Double)

            If _qtVenda20 <> value Then

                _qtVenda20 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 3
    ''' </summary>

    Public Property QtVenda3 As Double

        Get
            Return _qtVenda3
        End Get

        Set(value As Double)

            If _qtVenda3 <> value Then

                _qtVenda3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 4
    ''' </summary>

    Public Property QtVenda4 As Double

        Get
            Return _qtVenda4
        End Get

        Set(value As Double)

            If _qtVenda4 <> value Then

                _qtVenda4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 5
    ''' </summary>

    Public Property QtVenda5 As Double

        Get
            Return _qtVenda5
        End Get

        Set(value As Double)

            If _qtVenda5 <> value Then

                _qtVenda5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 6
    ''' </summary>

    Public Property QtVenda6 As Double

        Get
            Return _qtVenda6
        End Get

        Set(value As Double)

            If _qtVenda6 <> value Then

                _qtVenda6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 7
    ''' </summary>

    Public Property QtVenda7 As Double

        Get
            Return _qtVenda7
        End Get

        Set(value As Double)

            If _qtVenda7 <> value Then

                _qtVenda7 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 8
    ''' </summary>

    Public Property QtVenda8 As Double

        Get
            Return _qtVenda8
        End Get

        Set(value As Double)

            If _qtVenda8 <> value Then

                _qtVenda8 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade Vendida 9
    ''' </summary>

    Public Property QtVenda9 As Double

        Get
            Return _qtVenda9
        End Get

        Set(value As Double)

            If _qtVenda9 <> value Then

                _qtVenda9 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Venda no Dia
    ''' </summary>

    Public Property QtVendaDia As Double

        Get
            Return _qtVendaDia
        End Get

        Set(value As Double)

            ' The day's sales are checked only for being negative; no method here sums the twenty
            ' slots into this value.
            If _qtVendaDia <> value Then

                _qtVendaDia = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Volume Disponível
    ''' </summary>

    Public Property QtVolumeDisp As Double

        Get
            Return _qtVolumeDisp
        End Get

        Set(value As Double)

            ' The available volume is checked only for being negative.
            If _qtVolumeDisp <> value Then

                _qtVolumeDisp = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Volume Recebido 1
    ''' </summary>

    Public Property QtVolumeRec1 As Double

        Get
            Return _qtVolumeRec1
        End Get

        Set(value As Double)

            ' Volumes received on invoices 1 to 6 are each checked for being negative. Their sum
            ' is not compared with QtTotVolumeRec here.
            If _qtVolumeRec1 <> value Then

                _qtVolumeRec1 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Volume Recebido 2
    ''' </summary>

    Public Property QtVolumeRec2 As Double

        Get
            Return _qtVolumeRec2
        End Get

        Set(value As Double)

            If _qtVolumeRec2 <> value Then

                _qtVolumeRec2 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Volume Recebido 3
    ''' </summary>

    Public Property QtVolumeRec3 As Double

        Get
            Return _qtVolumeRec3
        End Get

        Set(value As Double)

            If _qtVolumeRec3 <> value Then

                _qtVolumeRec3 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Volume Recebido 4
    ''' </summary>

    Public Property QtVolumeRec4 As Double

        Get
            Return _qtVolumeRec4
        End Get

        Set(value As Double)

            If _qtVolumeRec4 <> value Then

                _qtVolumeRec4 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Volume Recebido 5
    ''' </summary>

    Public Property QtVolumeRec5 As Double

        Get
            Return _qtVolumeRec5
        End Get

        Set(value As Double)

            If _qtVolumeRec5 <> value Then

                _qtVolumeRec5 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade de Volume Recebido 6
    ''' </summary>

    Public Property QtVolumeRec6 As Double

        Get
            Return _qtVolumeRec6
        End Get

        Set(value As Double)

            If _qtVolumeRec6 <> value Then

                _qtVolumeRec6 = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Valor de Vendas Acumulada do mês
    ''' </summary>

    Public Property VlVendasAcuMes As Decimal

        Get
            Return _vlVendasAcuMes
        End Get

        Set(value As Decimal)

            ' Decimal, so its comparison is exact in decimal digits. Validation applies no rule to
            ' it.
            If _vlVendasAcuMes <> value Then

                _vlVendasAcuMes = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Valor de Vendas no Dia
    ''' </summary>

    Public Property VlVendasDia As Decimal

        Get
            Return _vlVendasDia
        End Get

        Set(value As Decimal)

            If _vlVendasDia <> value Then

                _vlVendasDia = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Nome do Produto
    ''' </summary>
    Public Property NmProduto As String

        Get
            Return _nmProduto
        End Get

        Set(value As String)

            ' Loaded from Nm_Produto, but not copied by _clonarObjeto and not compared by
            ' _objetoEIgual. A change to the product name alone never makes _alterar issue a
            ' write.
            If _nmProduto <> value Then

                _nmProduto = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Valida ou não o cadastro (utilizado para gerar registros estáticos)
    ''' </summary>
    Public Property IcValidar As Boolean

        Get
            Return _icValidar
        End Get

        Set(value As Boolean)

            If _icValidar <> value Then

                _icValidar = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Not loaded, cloned or compared, and reset to False by Limpar. The caller must raise it
    ''' before each save that should skip the capacity check.
    ''' </summary>
    Public Property IcIgnorarEstoqueAcimaCapacidadeTanque As Boolean

        Get
            Return _icIgnorarEstoqueAcimaCapacidadeTanque
        End Get

        Set(value As Boolean)

            If _icIgnorarEstoqueAcimaCapacidadeTanque <> value Then

                _icIgnorarEstoqueAcimaCapacidadeTanque = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Se esta propriedade estiver lida, significa que o sistema deve perguntar ao usuário 
    ''' se a diferença é permitida. Essa pergunta deve ser feita na tela do LMC
    ''' </summary>
    Public Property IcPerguntarDiferencaAcimaPermitido As Boolean

        Get
            Return _icPerguntarDiferencaAcimaPermitido
        End Get

        Set(value As Boolean)

            ' Like the capacity switch, it is not loaded or cloned, and Limpar clears it. When it
            ' is False, the loss/surplus limit can make _validar throw.
            If _icPerguntarDiferencaAcimaPermitido <> value Then

                _icPerguntarDiferencaAcimaPermitido = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' Quantidade em compras
    ''' </summary>
    Public Property QtComprasNoKardex As Decimal

        Get
            Return _qtComprasNoKardex
        End Get

        Set(value As Decimal)

            ' Converted to Double for the Kardex comparison in _validar, where a difference above
            ' 1 from QtTotVolumeRec throws.
            If _qtComprasNoKardex <> value Then

                _qtComprasNoKardex = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    ''' <summary>
    ''' The capacity entered on the record itself. The closing-tank check reads each TanqueBO's own.
    ''' </summary>
    Public Property QtCapacidade As Decimal

        Get
            Return _qtCapacidade
        End Get

        Set(value As Decimal)

            ' Written only through this setter or Limpar. The dirty flag rises when it changes.
            If _qtCapacidade <> value Then

                _qtCapacidade = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property
    Public Property QtEstoqueSisTubulacao As Decimal

        Get
            Return _qtEstoqueSisTubulacao
        End Get

        Set(value As Decimal)

            If _qtEstoqueSisTubulacao <> value Then

                _qtEstoqueSisTubulacao = value

                _icFoiAtualizado = True

            End If

        End Set

    End Property

    ''' <summary>
    ''' Nó para controle de Checksum dos dados, propriedade informativa
    ''' </summary>
    Public Property NoCheckSum As Integer

        Get
            Return _noCheckSum
        End Get

        Set(value As Integer)

            ' Unlike the data setters, this writes unconditionally and never raises
            ' _icFoiAtualizado, so loading or restoring a checksum doesn't make the object look
            ' edited.
            _noCheckSum = value

        End Set

    End Property

    ''' <summary>
    ''' Nó para controle de edição do objeto, informativa
    ''' </summary>
    Public Property NoEdicaoObjeto As Enumerador.TipoEdicao

        Get
            Return _noEdicaoObjeto
        End Get

        Set(value As Enumerador.TipoEdicao)

            ' Written unconditionally and without touching the dirty flag. The value chosen here
            ' decides which path _salvar and _validar take.
            _noEdicaoObjeto = value

        End Set

    End Property

    ''' <summary>
    ''' Informativa, indica se dentro da conexão esta sincronizando
    ''' </summary>
    Public Property IcSincronizando As Boolean

        Get
            Return _icSincronizando
        End Get

        Set(value As Boolean)

            ' Written unconditionally and without the dirty flag. While it is True, _validar
            ' returns at once.
            _icSincronizando = value

        End Set

    End Property

    ''' <summary>
    ''' Informativa, indica o banco de dados que esta ligado ao objeto
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados

        Get
            ' Read-only here. DefinirBDados is the only way to rebind the object to another
            ' database after construction.
            Return _BDados
        End Get

    End Property

#End Region

#Region "Métodos"
    ''' <summary>
    ''' Método para Limpar as Propriedades para os valores de Default
    ''' </summary>

    Public Sub Limpar()

        ' Writes the fields directly instead of through the setters, so _icFoiAtualizado keeps its
        ' current value. Strings become empty rather than Nothing, dates become MinValue, and
        ' numbers become zero.
        _cdPessoaUsuaria = 0

        _cdProduto = 0

        _dsObservacao1 = String.Empty

        _dsObservacao2 = String.Empty

        _dsObservacao3 = String.Empty

        _dsObservacao4 = String.Empty

        _dsObservacao5 = String.Empty

        _dsPrecos = String.Empty

        ' MinValue equals Nothing for DateTime, so after Limpar both _consultar and _validar treat
        ' the date as missing until it is set again.
        _dtLmc = DateTime.MinValue

        _dtNF1 = DateTime.MinValue

        _dtNF2 = DateTime.MinValue

        _dtNF3 = DateTime.MinValue

        _dtNF4 = DateTime.MinValue

        _dtNF5 = DateTime.MinValue

        _dtNF6 = DateTime.MinValue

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

        _noTanque1 = String.Empty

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

        _noTanque2 = String.Empty

        _noTanque20 = String.Empty

        _noTanque3 = String.Empty

        _noTanque4 = String.Empty

        _noTanque5 = String.Empty

        _noTanque6 = String.Empty

        _noTanque7 = String.Empty

        _noTanque8 = String.Empty

        _noTanque9 = String.Empty

        _qtAfericoes1 = 0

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

        _qtAfericoes2 = 0

        _qtAfericoes20 = 0

        _qtAfericoes3 = 0

        _qtAfericoes4 = 0

        _qtAfericoes5 = 0

        _qtAfericoes6 = 0

        _qtAfericoes7 = 0

        _qtAfericoes8 = 0

        _qtAfericoes9 = 0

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

        _qtEstoqueEscritural = 0

        _qtEstoqueFechamento = 0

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

        ' Nothing assigned to a Decimal is zero.
        _vlVendasAcuMes = Nothing

        _vlVendasDia = Nothing

        _nmProduto = String.Empty

        ' All three switches return to False. After a Limpar, the capacity and loss checks run
        ' again unless the caller raises the switches anew.
        _icValidar = False
        _icIgnorarEstoqueAcimaCapacidadeTanque = False
        _icPerguntarDiferencaAcimaPermitido = False
        _qtComprasNoKardex = Nothing
        _qtCapacidade = Nothing
        _qtEstoqueSisTubulacao = Nothing
        ' The checksum goes back to zero. NoEdicaoObjeto, IcSincronizando, BDados and the dirty
        ' flag are left as they were.
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Método para informar se o objeto foi atualizado ou não
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        ' True once any data setter received a different value since construction or since the
        ' last _consultar. NoCheckSum, NoEdicaoObjeto and IcSincronizando never change it.
        Return _icFoiAtualizado

    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        ' Rebinds the object. Every later DAL call, clone and tank or company lookup uses the new
        ' database. The dirty flag and loaded values are not affected.
        _BDados = BDados

    End Sub

    ''' <summary>
    ''' Método responsavel por carregar os dados do objeto pela chave primaria
    ''' </summary>

    Friend Sub _consultar()

        ' The key checks run before the DAL is created, so a cleared object fails at once with a
        ' plain exception. Zero counts as missing for both integer keys.
        If CdPessoaUsuaria = 0 Then Throw New System.Exception("Erro na consulta da Lmc, não foi informado o código CdPessoaUsuaria para pesquisa")

        If CdProduto = 0 Then Throw New System.Exception("Erro na consulta da Lmc, não foi informado o código CdProduto para pesquisa")

        ' Nothing for DateTime is MinValue, exactly what Limpar leaves, so a cleared date is
        ' reported as not informed.
        If DtLmc = Nothing Then Throw New System.Exception("Erro na consulta da Lmc, não foi informado o código DtLmc para pesquisa")

        ' A fresh DAL comes from the factory on each call. The reader it returns is closed in the
        ' Finally block even if a conversion below throws.
        Dim DAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL()

        Dim Dr As System.Data.Common.DbDataReader = Nothing

        Try

            ' Besides BDados and the three keys, fixed trailing arguments are passed. Only the
            ' first row the reader returns is used.
            Dr = DAL._consultar(BDados, CdPessoaUsuaria, CdProduto, DtLmc, DateTime.MinValue, DateTime.MinValue, "")

            ' When no row matches, no property changes, yet the dirty flag is still cleared and
            ' the method returns normally. Callers cannot tell a miss from a hit by exceptions.
            If Dr.Read() Then

                ' Every column follows this shape. A DBNull becomes the type's default (zero,
                ' False, MinValue) or an empty string; otherwise the value is converted implicitly
                ' on assignment. Assignments pass through the setters and raise the flag, which
                ' the end of the method clears.
                If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then

                    Me.CdPessoaUsuaria = Dr("Cd_PessoaUsuaria")

                Else

                    ' Nothing on an Integer property is zero, the same value the key checks above
                    ' reject.
                    Me.CdPessoaUsuaria = Nothing

                End If

                If Not Dr("Cd_Produto") Is DBNull.Value Then

                    Me.CdProduto = Dr("Cd_Produto")

                Else

                    Me.CdProduto = Nothing

                End If

                If Not Dr("Ds_Observacao1") Is DBNull.Value Then

                    Me.DsObservacao1 = Dr("Ds_Observacao1")

                Else

                    Me.DsObservacao1 = String.Empty

                End If

                If Not Dr("Ds_Observacao2") Is DBNull.Value Then

                    Me.DsObservacao2 = Dr("Ds_Observacao2")

                Else

                    Me.DsObservacao2 = String.Empty

                End If

                If Not Dr("Ds_Observacao3") Is DBNull.Value Then

                    Me.DsObservacao3 = Dr("Ds_Observacao3")

                Else

                    Me.DsObservacao3 = String.Empty

                End If

                If Not Dr("Ds_Observacao4") Is DBNull.Value Then

                    Me.DsObservacao4 = Dr("Ds_Observacao4")

                Else

                    Me.DsObservacao4 = String.Empty

                End If

                If Not Dr("Ds_Observacao5") Is DBNull.Value Then

                    Me.DsObservacao5 = Dr("Ds_Observacao5")

                Else

                    Me.DsObservacao5 = String.Empty

                End If

                If Not Dr("Ds_Precos") Is DBNull.Value Then

                    Me.DsPrecos = Dr("Ds_Precos")

                Else

                    Me.DsPrecos = String.Empty

                End If

                If Not Dr("Dt_Lmc") Is DBNull.Value Then

                    ' Dt_Lmc comes back from the row, so the stored date, including any time part,
                    ' replaces the one used for the query.
                    Me.DtLmc = Dr("Dt_Lmc")

                Else

                    Me.DtLmc = Nothing

                End If

                If Not Dr("Dt_NF1") Is DBNull.Value Then

                    Me.DtNF1 = Dr("Dt_NF1")

                Else

                    Me.DtNF1 = Nothing

                End If

                If Not Dr("Dt_NF2") Is DBNull.Value Then

                    Me.DtNF2 = Dr("Dt_NF2")

                Else

                    Me.DtNF2 = Nothing

                End If

                If Not Dr("Dt_NF3") Is DBNull.Value Then

                    Me.DtNF3 = Dr("Dt_NF3")

                Else

                    Me.DtNF3 = Nothing

                End If

                If Not Dr("Dt_NF4") Is DBNull.Value Then

                    Me.DtNF4 = Dr("Dt_NF4")

                Else

                    Me.DtNF4 = Nothing

                End If

                If Not Dr("Dt_NF5") Is DBNull.Value Then

                    Me.DtNF5 = Dr("Dt_NF5")

                Else

                    Me.DtNF5 = Nothing

                End If

                If Not Dr("Dt_NF6") Is DBNull.Value Then

                    Me.DtNF6 = Dr("Dt_NF6")

                Else

                    Me.DtNF6 = Nothing

                End If

                If Not Dr("Ic_Sincronizado") Is DBNull.Value Then

                    ' Nothing on a Boolean is False, so a null Ic_Sincronizado loads as not
                    ' synchronised.
                    Me.IcSincronizado = Dr("Ic_Sincronizado")

                Else

                    Me.IcSincronizado = Nothing

                End If

                If Not Dr("Nm_EstAbeTanq1") Is DBNull.Value Then

                    Me.NmEstAbeTanq1 = Dr("Nm_EstAbeTanq1")

                Else

                    Me.NmEstAbeTanq1 = String.Empty

                End If

                If Not Dr("Nm_EstAbeTanq2") Is DBNull.Value Then

                    Me.NmEstAbeTanq2 = Dr("Nm_EstAbeTanq2")

                Else

                    Me.NmEstAbeTanq2 = String.Empty

                End If

                If Not Dr("Nm_EstAbeTanq3") Is DBNull.Value Then

                    Me.NmEstAbeTanq3 = Dr("Nm_EstAbeTanq3")

                Else

                    Me.NmEstAbeTanq3 = String.Empty

                End If

                If Not Dr("Nm_EstAbeTanq4") Is DBNull.Value Then

                    Me.NmEstAbeTanq4 = Dr("Nm_EstAbeTanq4")

                Else

                    Me.NmEstAbeTanq4 = String.Empty

                End If

                If Not Dr("Nm_EstAbeTanq5") Is DBNull.Value Then

                    Me.NmEstAbeTanq5 = Dr("Nm_EstAbeTanq5")

                Else

                    Me.NmEstAbeTanq5 = String.Empty

                End If

                If Not Dr("Nm_EstAbeTanq6") Is DBNull.Value Then

                    Me.NmEstAbeTanq6 = Dr("Nm_EstAbeTanq6")

                Else

                    Me.NmEstAbeTanq6 = String.Empty

                End If

                If Not Dr("Nm_EstFecTanq1") Is DBNull.Value Then

                    Me.NmEstFecTanq1 = Dr("Nm_EstFecTanq1")

                Else

                    Me.NmEstFecTanq1 = String.Empty

                End If

                If Not Dr("Nm_EstFecTanq2") Is DBNull.Value Then

                    Me.NmEstFecTanq2 = Dr("Nm_EstFecTanq2")

                Else

                    Me.NmEstFecTanq2 = String.Empty

                End If

                If Not Dr("Nm_EstFecTanq3") Is DBNull.Value Then

                    Me.NmEstFecTanq3 = Dr("Nm_EstFecTanq3")

                Else

                    Me.NmEstFecTanq3 = String.Empty

                End If

                If Not Dr("Nm_EstFecTanq4") Is DBNull.Value Then

                    Me.NmEstFecTanq4 = Dr("Nm_EstFecTanq4")

                Else

                    Me.NmEstFecTanq4 = String.Empty

                End If

                If Not Dr("Nm_EstFecTanq5") Is DBNull.Value Then

                    Me.NmEstFecTanq5 = Dr("Nm_EstFecTanq5")

                Else

                    Me.NmEstFecTanq5 = String.Empty

                End If

                If Not Dr("Nm_EstFecTanq6") Is DBNull.Value Then

                    Me.NmEstFecTanq6 = Dr("Nm_EstFecTanq6")

                Else

                    Me.NmEstFecTanq6 = String.Empty

                End If

                If Not Dr("No_Bico1") Is DBNull.Value Then

                    ' The implicit conversion to Byte throws for a stored number outside 0 to 255,
                    ' and that aborts the whole load.
                    Me.NoBico1 = Dr("No_Bico1")

                Else

                    Me.NoBico1 = Nothing

                End If

                If Not Dr("No_Bico10") Is DBNull.Value Then

                    Me.NoBico10 = Dr("No_Bico10")

                Else

                    Me.NoBico10 = Nothing

                End If

                If Not Dr("No_Bico11") Is DBNull.Value Then

                    Me.NoBico11 = Dr("No_Bico11")

                Else

                    Me.NoBico11 = Nothing

                End If

                If Not Dr("No_Bico12") Is DBNull.Value Then

                    Me.NoBico12 = Dr("No_Bico12")

                Else

                    Me.NoBico12 = Nothing

                End If

                If Not Dr("No_Bico13") Is DBNull.Value Then

                    Me.NoBico13 = Dr("No_Bico13")

                Else

                    Me.NoBico13 = Nothing

                End If

                If Not Dr("No_Bico14") Is DBNull.Value Then

                    Me.NoBico14 = Dr("No_Bico14")

                Else

                    Me.NoBico14 = Nothing

                End If

                If Not Dr("No_Bico15") Is DBNull.Value Then

                    Me.NoBico15 = Dr("No_Bico15")

                Else

                    Me.NoBico15 = Nothing

                End If

                If Not Dr("No_Bico16") Is DBNull.Value Then

                    Me.NoBico16 = Dr("No_Bico16")

                Else

                    Me.NoBico16 = Nothing

                End If

                If Not Dr("No_Bico17") Is DBNull.Value Then

                    Me.NoBico17 = Dr("No_Bico17")

                Else

                    Me.NoBico17 = Nothing

                End If

                If Not Dr("No_Bico18") Is DBNull.Value Then

                    Me.NoBico18 = Dr("No_Bico18")

                Else

                    Me.NoBico18 = Nothing

                End If

                If Not Dr("No_Bico19") Is DBNull.Value Then

                    Me.NoBico19 = Dr("No_Bico19")

                Else

                    Me.NoBico19 = Nothing

                End If

                If Not Dr("No_Bico2") Is DBNull.Value Then

                    Me.NoBico2 = Dr("No_Bico2")

                Else

                    Me.NoBico2 = Nothing

                End If

                If Not Dr("No_Bico20") Is DBNull.Value Then

                    Me.NoBico20 = Dr("No_Bico20")

                Else

                    Me.NoBico20 = Nothing

                End If

                If Not Dr("No_Bico3") Is DBNull.Value Then

                    Me.NoBico3 = Dr("No_Bico3")

                Else

                    Me.NoBico3 = Nothing

                End If

                If Not Dr("No_Bico4") Is DBNull.Value Then

                    Me.NoBico4 = Dr("No_Bico4")

                Else

                    Me.NoBico4 = Nothing

                End If

                If Not Dr("No_Bico5") Is DBNull.Value Then

                    Me.NoBico5 = Dr("No_Bico5")

                Else

                    Me.NoBico5 = Nothing

                End If

                If Not Dr("No_Bico6") Is DBNull.Value Then

                    Me.NoBico6 = Dr("No_Bico6")

                Else

                    Me.NoBico6 = Nothing

                End If

                If Not Dr("No_Bico7") Is DBNull.Value Then

                    Me.NoBico7 = Dr("No_Bico7")

                Else

                    Me.NoBico7 = Nothing

                End If

                If Not Dr("No_Bico8") Is DBNull.Value Then

                    Me.NoBico8 = Dr("No_Bico8")

                Else

                    Me.NoBico8 = Nothing

                End If

                If Not Dr("No_Bico9") Is DBNull.Value Then

                    Me.NoBico9 = Dr("No_Bico9")

                Else

                    Me.NoBico9 = Nothing

                End If

                If Not Dr("No_EncAbe1") Is DBNull.Value Then

                    ' The numeric columns convert implicitly to Double. Any precision the column
                    ' holds beyond a Double's is lost here, and the exact comparisons later work
                    ' on the converted value.
                    Me.NoEncAbe1 = Dr("No_EncAbe1")

                Else

                    Me.NoEncAbe1 = Nothing

                End If

                If Not Dr("No_EncAbe10") Is DBNull.Value Then

                    Me.NoEncAbe10 = Dr("No_EncAbe10")

                Else

                    Me.NoEncAbe10 = Nothing

                End If

                If Not Dr("No_EncAbe11") Is DBNull.Value Then

                    Me.NoEncAbe11 = Dr("No_EncAbe11")

                Else

                    Me.NoEncAbe11 = Nothing

                End If

                If Not Dr("No_EncAbe12") Is DBNull.Value Then

                    Me.NoEncAbe12 = Dr("No_EncAbe12")

                Else

                    Me.NoEncAbe12 = Nothing

                End If

                If Not Dr("No_EncAbe13") Is DBNull.Value Then

                    Me.NoEncAbe13 = Dr("No_EncAbe13")

                Else

                    Me.NoEncAbe13 = Nothing

                End If

                If Not Dr("No_EncAbe14") Is DBNull.Value Then

                    Me.NoEncAbe14 = Dr("No_EncAbe14")

                Else

                    Me.NoEncAbe14 = Nothing

                End If

                If Not Dr("No_EncAbe15") Is DBNull.Value Then

                    Me.NoEncAbe15 = Dr("No_EncAbe15")

                Else

                    Me.NoEncAbe15 = Nothing

                End If

                If Not Dr("No_EncAbe16") Is DBNull.Value Then

                    Me.NoEncAbe16 = Dr("No_EncAbe16")

                Else

                    Me.NoEncAbe16 = Nothing

                End If

                If Not Dr("No_EncAbe17") Is DBNull.Value Then

                    Me.NoEncAbe17 = Dr("No_EncAbe17")

                Else

                    Me.NoEncAbe17 = Nothing

                End If

                If Not Dr("No_EncAbe18") Is DBNull.Value Then

                    Me.NoEncAbe18 = Dr("No_EncAbe18")

                Else

                    Me.NoEncAbe18 = Nothing

                End If

                If Not Dr("No_EncAbe19") Is DBNull.Value Then

                    Me.NoEncAbe19 = Dr("No_EncAbe19")

                Else

                    Me.NoEncAbe19 = Nothing

                End If

                If Not Dr("No_EncAbe2") Is DBNull.Value Then

                    Me.NoEncAbe2 = Dr("No_EncAbe2")

                Else

                    Me.NoEncAbe2 = Nothing

                End If

                If Not Dr("No_EncAbe20") Is DBNull.Value Then

                    Me.NoEncAbe20 = Dr("No_EncAbe20")

                Else

                    Me.NoEncAbe20 = Nothing

                End If

                If Not Dr("No_EncAbe3") Is DBNull.Value Then

                    Me.NoEncAbe3 = Dr("No_EncAbe3")

                Else

                    Me.NoEncAbe3 = Nothing

                End If

                If Not Dr("No_EncAbe4") Is DBNull.Value Then

                    Me.NoEncAbe4 = Dr("No_EncAbe4")

                Else

                    Me.NoEncAbe4 = Nothing

                End If

                If Not Dr("No_EncAbe5") Is DBNull.Value Then

                    Me.NoEncAbe5 = Dr("No_EncAbe5")

                Else

                    Me.NoEncAbe5 = Nothing

                End If

                If Not Dr("No_EncAbe6") Is DBNull.Value Then

                    Me.NoEncAbe6 = Dr("No_EncAbe6")

                Else

                    Me.NoEncAbe6 = Nothing

                End If

                If Not Dr("No_EncAbe7") Is DBNull.Value Then

                    Me.NoEncAbe7 = Dr("No_EncAbe7")

                Else

                    Me.NoEncAbe7 = Nothing

                End If

                If Not Dr("No_EncAbe8") Is DBNull.Value Then

                    Me.NoEncAbe8 = Dr("No_EncAbe8")

                Else

                    Me.NoEncAbe8 = Nothing

                End If

                If Not Dr("No_EncAbe9") Is DBNull.Value Then

                    Me.NoEncAbe9 = Dr("No_EncAbe9")

                Else

                    Me.NoEncAbe9 = Nothing

                End If

                If Not Dr("No_EncFec1") Is DBNull.Value Then

                    Me.NoEncFec1 = Dr("No_EncFec1")

                Else

                    Me.NoEncFec1 = Nothing

                End If

                If Not Dr("No_EncFec10") Is DBNull.Value Then

                    Me.NoEncFec10 = Dr("No_EncFec10")

                Else

                    Me.NoEncFec10 = Nothing

                End If

                If Not Dr("No_EncFec11") Is DBNull.Value Then

                    Me.NoEncFec11 = Dr("No_EncFec11")

                Else

                    Me.NoEncFec11 = Nothing

                End If

                If Not Dr("No_EncFec12") Is DBNull.Value Then

                    Me.NoEncFec12 = Dr("No_EncFec12")

                Else

                    Me.NoEncFec12 = Nothing

                End If

                If Not Dr("No_EncFec13") Is DBNull.Value Then

                    Me.NoEncFec13 = Dr("No_EncFec13")

                Else

                    Me.NoEncFec13 = Nothing

                End If

                If Not Dr("No_EncFec14") Is DBNull.Value Then

                    Me.NoEncFec14 = Dr("No_EncFec14")

                Else

                    Me.NoEncFec14 = Nothing

                End If

                If Not Dr("No_EncFec15") Is DBNull.Value Then

                    Me.NoEncFec15 = Dr("No_EncFec15")

                Else

                    Me.NoEncFec15 = Nothing

                End If

                If Not Dr("No_EncFec16") Is DBNull.Value Then

                    Me.NoEncFec16 = Dr("No_EncFec16")

                Else

                    Me.NoEncFec16 = Nothing

                End If

                If Not Dr("No_EncFec17") Is DBNull.Value Then

                    Me.NoEncFec17 = Dr("No_EncFec17")

                Else

                    Me.NoEncFec17 = Nothing

                End If

                If Not Dr("No_EncFec18") Is DBNull.Value Then

                    Me.NoEncFec18 = Dr("No_EncFec18")

                Else

                    Me.NoEncFec18 = Nothing

                End If

                If Not Dr("No_EncFec19") Is DBNull.Value Then

                    Me.NoEncFec19 = Dr("No_EncFec19")

                Else

                    Me.NoEncFec19 = Nothing

                End If

                If Not Dr("No_EncFec2") Is DBNull.Value Then

                    Me.NoEncFec2 = Dr("No_EncFec2")

                Else

                    Me.NoEncFec2 = Nothing

                End If

                If Not Dr("No_EncFec20") Is DBNull.Value Then

                    Me.NoEncFec20 = Dr("No_EncFec20")

                Else

                    Me.NoEncFec20 = Nothing

                End If

                If Not Dr("No_EncFec3") Is DBNull.Value Then

                    Me.NoEncFec3 = Dr("No_EncFec3")

                Else

                    Me.NoEncFec3 = Nothing

                End If

                If Not Dr("No_EncFec4") Is DBNull.Value Then

                    Me.NoEncFec4 = Dr("No_EncFec4")

                Else

                    Me.NoEncFec4 = Nothing

                End If

                If Not Dr("No_EncFec5") Is DBNull.Value Then

                    Me.NoEncFec5 = Dr("No_EncFec5")

                Else

                    Me.NoEncFec5 = Nothing

                End If

                If Not Dr("No_EncFec6") Is DBNull.Value Then

                    Me.NoEncFec6 = Dr("No_EncFec6")

                Else

                    Me.NoEncFec6 = Nothing

                End If

                If Not Dr("No_EncFec7") Is DBNull.Value Then

                    Me.NoEncFec7 = Dr("No_EncFec7")

                Else

                    Me.NoEncFec7 = Nothing

                End If

                If Not Dr("No_EncFec8") Is DBNull.Value Then

                    Me.NoEncFec8 = Dr("No_EncFec8")

                Else

                    Me.NoEncFec8 = Nothing

                End If

                If Not Dr("No_EncFec9") Is DBNull.Value Then

                    Me.NoEncFec9 = Dr("No_EncFec9")

                Else

                    Me.NoEncFec9 = Nothing

                End If

                If Not Dr("No_NF1") Is DBNull.Value Then

                    Me.NoNF1 = Dr("No_NF1")

                Else

                    Me.NoNF1 = Nothing

                End If

                If Not Dr("No_NF2") Is DBNull.Value Then

                    Me.NoNF2 = Dr("No_NF2")

                Else

                    Me.NoNF2 = Nothing

                End If

                If Not Dr("No_NF3") Is DBNull.Value Then

                    Me.NoNF3 = Dr("No_NF3")

                Else

                    Me.NoNF3 = Nothing

                End If

                If Not Dr("No_NF4") Is DBNull.Value Then

                    Me.NoNF4 = Dr("No_NF4")

                Else

                    Me.NoNF4 = Nothing

                End If

                If Not Dr("No_NF5") Is DBNull.Value Then

                    Me.NoNF5 = Dr("No_NF5")

                Else

                    Me.NoNF5 = Nothing

                End If

                If Not Dr("No_NF6") Is DBNull.Value Then

                    Me.NoNF6 = Dr("No_NF6")

                Else

                    Me.NoNF6 = Nothing

                End If

                If Not Dr("No_Pagina") Is DBNull.Value Then

                    Me.NoPagina = Dr("No_Pagina")

                Else

                    Me.NoPagina = Nothing

                End If

                If Not Dr("No_TanqDes1") Is DBNull.Value Then

                    Me.NoTanqDes1 = Dr("No_TanqDes1")

                Else

                    Me.NoTanqDes1 = Nothing

                End If

                If Not Dr("No_TanqDes2") Is DBNull.Value Then

                    Me.NoTanqDes2 = Dr("No_TanqDes2")

                Else

                    Me.NoTanqDes2 = Nothing

                End If

                If Not Dr("No_TanqDes3") Is DBNull.Value Then

                    Me.NoTanqDes3 = Dr("No_TanqDes3")

                Else

                    Me.NoTanqDes3 = Nothing

                End If

                If Not Dr("No_TanqDes4") Is DBNull.Value Then

                    Me.NoTanqDes4 = Dr("No_TanqDes4")

                Else

                    Me.NoTanqDes4 = Nothing

                End If

                If Not Dr("No_TanqDes5") Is DBNull.Value Then

                    Me.NoTanqDes5 = Dr("No_TanqDes5")

                Else

                    Me.NoTanqDes5 = Nothing

                End If

                If Not Dr("No_TanqDes6") Is DBNull.Value Then

                    Me.NoTanqDes6 = Dr("No_TanqDes6")

                Else

                    Me.NoTanqDes6 = Nothing

                End If

                If Not Dr("No_Tanque1") Is DBNull.Value Then

                    ' Tank label slots load like the other strings: null becomes an empty string,
                    ' never Nothing.
                    Me.NoTanque1 = Dr("No_Tanque1")

                Else

                    Me.NoTanque1 = String.Empty

                End If

                If Not Dr("No_Tanque10") Is DBNull.Value Then

                    Me.NoTanque10 = Dr("No_Tanque10")

                Else

                    Me.NoTanque10 = String.Empty

                End If

                If Not Dr("No_Tanque11") Is DBNull.Value Then

                    Me.NoTanque11 = Dr("No_Tanque11")

                Else

                    Me.NoTanque11 = String.Empty

                End If

                If Not Dr("No_Tanque12") Is DBNull.Value Then

                    Me.NoTanque12 = Dr("No_Tanque12")

                Else

                    Me.NoTanque12 = String.Empty

                End If

                If Not Dr("No_Tanque13") Is DBNull.Value Then

                    Me.NoTanque13 = Dr("No_Tanque13")

                Else

                    Me.NoTanque13 = String.Empty

                End If

                If Not Dr("No_Tanque14") Is DBNull.Value Then

                    Me.NoTanque14 = Dr("No_Tanque14")

                Else

                    Me.NoTanque14 = String.Empty

                End If

                If Not Dr("No_Tanque15") Is DBNull.Value Then

                    Me.NoTanque15 = Dr("No_Tanque15")

                Else

                    Me.NoTanque15 = String.Empty

                End If

                If Not Dr("No_Tanque16") Is DBNull.Value Then

                    Me.NoTanque16 = Dr("No_Tanque16")

                Else

                    Me.NoTanque16 = String.Empty

                End If

                If Not Dr("No_Tanque17") Is DBNull.Value Then

                    Me.NoTanque17 = Dr("No_Tanque17")

                Else

                    Me.NoTanque17 = String.Empty

                End If

                If Not Dr("No_Tanque18") Is DBNull.Value Then

                    Me.NoTanque18 = Dr("No_Tanque18")

                Else

                    Me.NoTanque18 = String.Empty

                End If

                If Not Dr("No_Tanque19") Is DBNull.Value Then

                    Me.NoTanque19 = Dr("No_Tanque19")

                Else

                    Me.NoTanque19 = String.Empty

                End If

                If Not Dr("No_Tanque2") Is DBNull.Value Then

                    Me.NoTanque2 = Dr("No_Tanque2")

                Else

                    Me.NoTanque2 = String.Empty

                End If

                If Not Dr("No_Tanque20") Is DBNull.Value Then

                    Me.NoTanque20 = Dr("No_Tanque20")

                Else

                    Me.NoTanque20 = String.Empty

                End If

                If Not Dr("No_Tanque3") Is DBNull.Value Then

                    Me.NoTanque3 = Dr("No_Tanque3")

                Else

                    Me.NoTanque3 = String.Empty

                End If

                If Not Dr("No_Tanque4") Is DBNull.Value Then

                    Me.NoTanque4 = Dr("No_Tanque4")

                Else

                    Me.NoTanque4 = String.Empty

                End If

                If Not Dr("No_Tanque5") Is DBNull.Value Then

                    Me.NoTanque5 = Dr("No_Tanque5")

                Else

                    Me.NoTanque5 = String.Empty

                End If

                If Not Dr("No_Tanque6") Is DBNull.Value Then

                    Me.NoTanque6 = Dr("No_Tanque6")

                Else

                    Me.NoTanque6 = String.Empty

                End If

                If Not Dr("No_Tanque7") Is DBNull.Value Then

                    Me.NoTanque7 = Dr("No_Tanque7")

                Else

                    Me.NoTanque7 = String.Empty

                End If

                If Not Dr("No_Tanque8") Is DBNull.Value Then

                    Me.NoTanque8 = Dr("No_Tanque8")

                Else

                    Me.NoTanque8 = String.Empty

                End If

                If Not Dr("No_Tanque9") Is DBNull.Value Then

                    Me.NoTanque9 = Dr("No_Tanque9")

                Else

                    Me.NoTanque9 = String.Empty

                End If

                If Not Dr("Qt_Afericoes1") Is DBNull.Value Then

                    Me.QtAfericoes1 = Dr("Qt_Afericoes1")

                Else

                    Me.QtAfericoes1 = Nothing

                End If

                If Not Dr("Qt_Afericoes10") Is DBNull.Value Then

                    Me.QtAfericoes10 = Dr("Qt_Afericoes10")

                Else

                    Me.QtAfericoes10 = Nothing

                End If

                If Not Dr("Qt_Afericoes11") Is DBNull.Value Then

                    Me.QtAfericoes11 = Dr("Qt_Afericoes11")

                Else

                    Me.QtAfericoes11 = Nothing

                End If

                If Not Dr("Qt_Afericoes12") Is DBNull.Value Then

                    Me.QtAfericoes12 = Dr("Qt_Afericoes12")

                Else

                    Me.QtAfericoes12 = Nothing

                End If

                If Not Dr("Qt_Afericoes13") Is DBNull.Value Then

                    Me.QtAfericoes13 = Dr("Qt_Afericoes13")

                Else

                    Me.QtAfericoes13 = Nothing

                End If

                If Not Dr("Qt_Afericoes14") Is DBNull.Value Then

                    Me.QtAfericoes14 = Dr("Qt_Afericoes14")

                Else

                    Me.QtAfericoes14 = Nothing

                End If

                If Not Dr("Qt_Afericoes15") Is DBNull.Value Then

                    Me.QtAfericoes15 = Dr("Qt_Afericoes15")

                Else

                    Me.QtAfericoes15 = Nothing

                End If

                If Not Dr("Qt_Afericoes16") Is DBNull.Value Then

                    Me.QtAfericoes16 = Dr("Qt_Afericoes16")

                Else

                    Me.QtAfericoes16 = Nothing

                End If

                If Not Dr("Qt_Afericoes17") Is DBNull.Value Then

                    Me.QtAfericoes17 = Dr("Qt_Afericoes17")

                Else

                    Me.QtAfericoes17 = Nothing

                End If

                If Not Dr("Qt_Afericoes18") Is DBNull.Value Then

                    Me.QtAfericoes18 = Dr("Qt_Afericoes18")

                Else

                    Me.QtAfericoes18 = Nothing

                End If

                If Not Dr("Qt_Afericoes19") Is DBNull.Value Then

                    Me.QtAfericoes19 = Dr("Qt_Afericoes19")

                Else

                    Me.QtAfericoes19 = Nothing

                End If

                If Not Dr("Qt_Afericoes2") Is DBNull.Value Then

                    Me.QtAfericoes2 = Dr("Qt_Afericoes2")

                Else

                    Me.QtAfericoes2 = Nothing

                End If

                If Not Dr("Qt_Afericoes20") Is DBNull.Value Then

                    Me.QtAfericoes20 = Dr("Qt_Afericoes20")

                Else

                    Me.QtAfericoes20 = Nothing

                End If

                If Not Dr("Qt_Afericoes3") Is DBNull.Value Then

                    Me.QtAfericoes3 = Dr("Qt_Afericoes3")

                Else

                    Me.QtAfericoes3 = Nothing

                End If

                If Not Dr("Qt_Afericoes4") Is DBNull.Value Then

                    Me.QtAfericoes4 = Dr("Qt_Afericoes4")

                Else

                    Me.QtAfericoes4 = Nothing

                End If

                If Not Dr("Qt_Afericoes5") Is DBNull.Value Then

                    Me.QtAfericoes5 = Dr("Qt_Afericoes5")

                Else

                    Me.QtAfericoes5 = Nothing

                End If

                If Not Dr("Qt_Afericoes6") Is DBNull.Value Then

                    Me.QtAfericoes6 = Dr("Qt_Afericoes6")

                Else

                    Me.QtAfericoes6 = Nothing

                End If

                If Not Dr("Qt_Afericoes7") Is DBNull.Value Then

                    Me.QtAfericoes7 = Dr("Qt_Afericoes7")

                Else

                    Me.QtAfericoes7 = Nothing

                End If

                If Not Dr("Qt_Afericoes8") Is DBNull.Value Then

                    Me.QtAfericoes8 = Dr("Qt_Afericoes8")

                Else

                    Me.QtAfericoes8 = Nothing

                End If

                If Not Dr("Qt_Afericoes9") Is DBNull.Value Then

                    Me.QtAfericoes9 = Dr("Qt_Afericoes9")

                Else

                    Me.QtAfericoes9 = Nothing

                End If

                If Not Dr("Qt_EstAbeTanq1") Is DBNull.Value Then

                    Me.QtEstAbeTanq1 = Dr("Qt_EstAbeTanq1")

                Else

                    Me.QtEstAbeTanq1 = Nothing

                End If

                If Not Dr("Qt_EstAbeTanq2") Is DBNull.Value Then

                    Me.QtEstAbeTanq2 = Dr("Qt_EstAbeTanq2")

                Else

                    Me.QtEstAbeTanq2 = Nothing

                End If

                If Not Dr("Qt_EstAbeTanq3") Is DBNull.Value Then

                    Me.QtEstAbeTanq3 = Dr("Qt_EstAbeTanq3")

                Else

                    Me.QtEstAbeTanq3 = Nothing

                End If

                If Not Dr("Qt_EstAbeTanq4") Is DBNull.Value Then

                    Me.QtEstAbeTanq4 = Dr("Qt_EstAbeTanq4")

                Else

                    Me.QtEstAbeTanq4 = Nothing

                End If

                If Not Dr("Qt_EstAbeTanq5") Is DBNull.Value Then

                    Me.QtEstAbeTanq5 = Dr("Qt_EstAbeTanq5")

                Else

                    Me.QtEstAbeTanq5 = Nothing

                End If

                If Not Dr("Qt_EstAbeTanq6") Is DBNull.Value Then

                    Me.QtEstAbeTanq6 = Dr("Qt_EstAbeTanq6")

                Else

                    Me.QtEstAbeTanq6 = Nothing

                End If

                If Not Dr("Qt_EstFecTanq1") Is DBNull.Value Then

                    Me.QtEstFecTanq1 = Dr("Qt_EstFecTanq1")

                Else

                    Me.QtEstFecTanq1 = Nothing

                End If

                If Not Dr("Qt_EstFecTanq2") Is DBNull.Value Then

                    Me.QtEstFecTanq2 = Dr("Qt_EstFecTanq2")

                Else

                    Me.QtEstFecTanq2 = Nothing

                End If

                If Not Dr("Qt_EstFecTanq3") Is DBNull.Value Then

                    Me.QtEstFecTanq3 = Dr("Qt_EstFecTanq3")

                Else

                    Me.QtEstFecTanq3 = Nothing

                End If

                If Not Dr("Qt_EstFecTanq4") Is DBNull.Value Then

                    Me.QtEstFecTanq4 = Dr("Qt_EstFecTanq4")

                Else

                    Me.QtEstFecTanq4 = Nothing

                End If

                If Not Dr("Qt_EstFecTanq5") Is DBNull.Value Then

                    Me.QtEstFecTanq5 = Dr("Qt_EstFecTanq5")

                Else

                    Me.QtEstFecTanq5 = Nothing

                End If

                If Not Dr("Qt_EstFecTanq6") Is DBNull.Value Then

                    Me.QtEstFecTanq6 = Dr("Qt_EstFecTanq6")

                Else

                    Me.QtEstFecTanq6 = Nothing

                End If

                If Not Dr("Qt_EstoqueEscritural") Is DBNull.Value Then

                    ' The escritural stock loaded here becomes the base of the loss/surplus limit
                    ' the next time _validar runs on this object.
                    Me.QtEstoqueEscritural = Dr("Qt_EstoqueEscritural")

                Else

                    Me.QtEstoqueEscritural = Nothing

                End If

                If Not Dr("Qt_EstoqueFechamento") Is DBNull.Value Then

                    Me.QtEstoqueFechamento = Dr("Qt_EstoqueFechamento")

                Else

                    Me.QtEstoqueFechamento = Nothing

                End If

                If Not Dr("Qt_PerdasSobras") Is DBNull.Value Then

                    Me.QtPerdasSobras = Dr("Qt_PerdasSobras")

                Else

                    Me.QtPerdasSobras = Nothing

                End If

                If Not Dr("Qt_TotEstAbertura") Is DBNull.Value Then

                    Me.QtTotEstAbertura = Dr("Qt_TotEstAbertura")

                Else

                    Me.QtTotEstAbertura = Nothing

                End If

                If Not Dr("Qt_TotEstFechamento") Is DBNull.Value Then

                    Me.QtTotEstFechamento = Dr("Qt_TotEstFechamento")

                Else

                    Me.QtTotEstFechamento = Nothing

                End If

                If Not Dr("Qt_TotVolumeRec") Is DBNull.Value Then

                    Me.QtTotVolumeRec = Dr("Qt_TotVolumeRec")

                Else

                    Me.QtTotVolumeRec = Nothing

                End If

                If Not Dr("Qt_Venda1") Is DBNull.Value Then

                    Me.QtVenda1 = Dr("Qt_Venda1")

                Else

                    Me.QtVenda1 = Nothing

                End If

                If Not Dr("Qt_Venda10") Is DBNull.Value Then

                    Me.QtVenda10 = Dr("Qt_Venda10")

                Else

                    Me.QtVenda10 = Nothing

                End If

                If Not Dr("Qt_Venda11") Is DBNull.Value Then

                    Me.QtVenda11 = Dr("Qt_Venda11")

                Else

                    Me.QtVenda11 = Nothing

                End If

                If Not Dr("Qt_Venda12") Is DBNull.Value Then

                    Me.QtVenda12 = Dr("Qt_Venda12")

                Else

                    Me.QtVenda12 = Nothing

                End If

                If Not Dr("Qt_Venda13") Is DBNull.Value Then

                    Me.QtVenda13 = Dr("Qt_Venda13")

                Else

                    Me.QtVenda13 = Nothing

                End If

                If Not Dr("Qt_Venda14") Is DBNull.Value Then

                    Me.QtVenda14 = Dr("Qt_Venda14")

                Else

                    Me.QtVenda14 = Nothing

                End If

                If Not Dr("Qt_Venda15") Is DBNull.Value Then

                    Me.QtVenda15 = Dr("Qt_Venda15")

                Else

                    Me.QtVenda15 = Nothing

                End If

                If Not Dr("Qt_Venda16") Is DBNull.Value Then

                    Me.QtVenda16 = Dr("Qt_Venda16")

                Else

                    Me.QtVenda16 = Nothing

                End If

                If Not Dr("Qt_Venda17") Is DBNull.Value Then

                    Me.QtVenda17 = Dr("Qt_Venda17")

                Else

                    Me.QtVenda17 = Nothing

                End If

                If Not Dr("Qt_Venda18") Is DBNull.Value Then

                    Me.QtVenda18 = Dr("Qt_Venda18")

                Else

                    Me.QtVenda18 = Nothing

                End If

                If Not Dr("Qt_Venda19") Is DBNull.Value Then

                    Me.QtVenda19 = Dr("Qt_Venda19")

                Else

                    Me.QtVenda19 = Nothing

                End If

                If Not Dr("Qt_Venda2") Is DBNull.Value Then

                    Me.QtVenda2 = Dr("Qt_Venda2")

                Else

                    Me.QtVenda2 = Nothing

                End If

                If Not Dr("Qt_Venda20") Is DBNull.Value Then

                    Me.QtVenda20 = Dr("Qt_Venda20")

                Else

                    Me.QtVenda20 = Nothing

                End If

                If Not Dr("Qt_Venda3") Is DBNull.Value Then

                    Me.QtVenda3 = Dr("Qt_Venda3")

                Else

                    Me.QtVenda3 = Nothing

                End If

                If Not Dr("Qt_Venda4") Is DBNull.Value Then

                    Me.QtVenda4 = Dr("Qt_Venda4")

                Else

                    Me.QtVenda4 = Nothing

                End If

                If Not Dr("Qt_Venda5") Is DBNull.Value Then

                    Me.QtVenda5 = Dr("Qt_Venda5")

                Else

                    Me.QtVenda5 = Nothing

                End If

                If Not Dr("Qt_Venda6") Is DBNull.Value Then

                    Me.QtVenda6 = Dr("Qt_Venda6")

                Else

                    Me.QtVenda6 = Nothing

                End If

                If Not Dr("Qt_Venda7") Is DBNull.Value Then

                    Me.QtVenda7 = Dr("Qt_Venda7")

                Else

                    Me.QtVenda7 = Nothing

                End If

                If Not Dr("Qt_Venda8") Is DBNull.Value Then

                    Me.QtVenda8 = Dr("Qt_Venda8")

                Else

                    Me.QtVenda8 = Nothing

                End If

                If Not Dr("Qt_Venda9") Is DBNull.Value Then

                    Me.QtVenda9 = Dr("Qt_Venda9")

                Else

                    Me.QtVenda9 = Nothing

                End If

                If Not Dr("Qt_VendaDia") Is DBNull.Value Then

                    Me.QtVendaDia = Dr("Qt_VendaDia")

                Else

                    Me.QtVendaDia = Nothing

                End If

                If Not Dr("Qt_VolumeDisp") Is DBNull.Value Then

                    Me.QtVolumeDisp = Dr("Qt_VolumeDisp")

                Else

                    Me.QtVolumeDisp = Nothing

                End If

                If Not Dr("Qt_VolumeRec1") Is DBNull.Value Then

                    Me.QtVolumeRec1 = Dr("Qt_VolumeRec1")

                Else

                    Me.QtVolumeRec1 = Nothing

                End If

                If Not Dr("Qt_VolumeRec2") Is DBNull.Value Then

                    Me.QtVolumeRec2 = Dr("Qt_VolumeRec2")

                Else

                    Me.QtVolumeRec2 = Nothing

                End If

                If Not Dr("Qt_VolumeRec3") Is DBNull.Value Then

                    Me.QtVolumeRec3 = Dr("Qt_VolumeRec3")

                Else

                    Me.QtVolumeRec3 = Nothing

                End If

                If Not Dr("Qt_VolumeRec4") Is DBNull.Value Then

                    Me.QtVolumeRec4 = Dr("Qt_VolumeRec4")

                Else

                    Me.QtVolumeRec4 = Nothing

                End If

                If Not Dr("Qt_VolumeRec5") Is DBNull.Value Then

                    Me.QtVolumeRec5 = Dr("Qt_VolumeRec5")

                Else

                    Me.QtVolumeRec5 = Nothing

                End If

                If Not Dr("Qt_VolumeRec6") Is DBNull.Value Then

                    Me.QtVolumeRec6 = Dr("Qt_VolumeRec6")

                Else

                    Me.QtVolumeRec6 = Nothing

                End If

                If Not Dr("Vl_VendasAcuMes") Is DBNull.Value Then

                    ' Money columns convert implicitly to Decimal; null becomes zero.
                    Me.VlVendasAcuMes = Dr("Vl_VendasAcuMes")

                Else

                    Me.VlVendasAcuMes = Nothing

                End If

                If Not Dr("Vl_VendasDia") Is DBNull.Value Then

                    Me.VlVendasDia = Dr("Vl_VendasDia")

                Else

                    Me.VlVendasDia = Nothing

                End If

                If Not Dr("Nm_Produto") Is DBNull.Value Then

                    ' The product name is loaded for display, but clones don't carry it, so the
                    ' comparison in _registroFoiAlterado ignores it.
                    Me.NmProduto = Dr("Nm_Produto")

                Else

                    Me.NmProduto = String.Empty

                End If

                If Not Dr("No_CheckSum") Is DBNull.Value Then

                    ' Null becomes 0. This is the value that _validar compares with the database
                    ' when the object is altered, so an Alterando save needs this load first.
                    Me.NoCheckSum = Dr("No_CheckSum")

                Else

                    Me.NoCheckSum = 0

                End If

            End If

            ' Runs after every setter above, so a freshly loaded object reports FoiAtualizado as
            ' False. It also runs when no row matched.
            _icFoiAtualizado = False

        Catch ex As Exception

            ' The caught exception is rethrown, and the Finally block still closes the reader.
            Throw ex

        Finally

            ' Dr stays Nothing when the DAL call itself throws, hence the guard before closing.
            If Dr IsNot Nothing Then Dr.Close()

        End Try

    End Sub
    Friend Sub _salvar()

        Try

            ' An explicit Incluindo or Alterando mode is trusted without checking whether the key
            ' exists. An insert for an existing key or an update for a missing one goes straight
            ' to the DAL.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then

                _incluir()

            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then

                _alterar()

            Else

                ' Any other mode, including Obtendo and Excluindo, decides by asking the DAL
                ' whether the three-part key already exists.
                Dim DAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL()

                ' If the key exists the record is updated, otherwise it is inserted. Either way
                ' validation runs in the current mode, so with Obtendo only the key and
                ' closing-date checks apply.
                If DAL._existe(BDados, CdPessoaUsuaria, CdProduto, DtLmc) Then

                    _alterar()

                Else

                    _incluir()

                End If

            End If

        Catch ex As Exception

            ' Exceptions from validation or from the DAL pass to the caller unchanged in type.
            Throw ex

        End Try

    End Sub
    Friend Function _incluir() As Integer

        Try

            Dim DAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL()

            ' Validation runs first, so a rule that throws stops the insert before the DAL is
            ' called. _validar may also fill empty closing labels, and those filled labels are
            ' what DAL._incluir receives.
            _validar()

            ' The whole object goes to the DAL, which reads whatever properties it stores.
            DAL._incluir(BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

    End Function
    Friend Function _alterar()

        Try

            ' Validation comes before the comparison, so label filling done by _validar is already
            ' in place when the object is compared with the stored row.
            _validar()

            Dim DAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL()

            ' The write is skipped when the stored row already holds every compared value, so a
            ' save with no real edit costs one read and no update. Fields outside _objetoEIgual's
            ' list, such as NmProduto, never force a write.
            If _registroFoiAlterado() Then

                ' The update receives this object, not the clone used for the comparison.
                DAL._alterar(BDados, Me)

            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim DAL As ILmcDAL = FabricaDeDados.FabricarLmcDAL()

            ' Deletes by the three key values only and runs no validation, so closing dates and
            ' the checksum don't guard this path.
            DAL._excluir(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries this object's key, so it can query the same row without disturbing
        ' this object's values.
        Dim LmcBO As LmcBO = Me._clonarObjeto()

        ' _consultar overwrites the clone with the stored row. If no row matches, the clone keeps
        ' this object's values, compares equal, and the method returns False, so _alterar writes
        ' nothing.
        LmcBO._consultar()

        ' Any property that differs between the stored row and this object counts as a change.
        Return Not (Me._objetoEIgual(LmcBO))

    End Function

    Friend Function _clonarObjeto() As LmcBO

        ' The clone shares this object's BancoDeDados reference, so its reload reads the same
        ' database.
        Dim obj As New LmcBO(BDados)

        With obj

            ' Values pass through the setters, so the clone reports FoiAtualizado as True. Only
            ' the persisted data properties are copied: NmProduto, NoCheckSum, NoEdicaoObjeto,
            ' IcSincronizando, the three switches, QtComprasNoKardex, QtCapacidade and
            ' QtEstoqueSisTubulacao keep their defaults.
            .CdPessoaUsuaria = Me.CdPessoaUsuaria

            .CdProduto = Me.CdProduto

            .DsObservacao1 = Me.DsObservacao1

            .DsObservacao2 = Me.DsObservacao2

            .DsObservacao3 = Me.DsObservacao3

            .DsObservacao4 = Me.DsObservacao4

            .DsObservacao5 = Me.DsObservacao5

            .DsPrecos = Me.DsPrecos

            ' DtLmc must be copied along with the two codes for the clone's _consultar to pass its
            ' key checks and hit the same row.
            .DtLmc = Me.DtLmc

            .DtNF1 = Me.DtNF1

            .DtNF2 = Me.DtNF2

            .DtNF3 = Me.DtNF3

            .DtNF4 = Me.DtNF4

            .DtNF5 = Me.DtNF5

            .DtNF6 = Me.DtNF6

            .IcSincronizado = Me.IcSincronizado

            .NmEstAbeTanq1 = Me.NmEstAbeTanq1

            .NmEstAbeTanq2 = Me.NmEstAbeTanq2

            .NmEstAbeTanq3 = Me.NmEstAbeTanq3

            .NmEstAbeTanq4 = Me.NmEstAbeTanq4

            .NmEstAbeTanq5 = Me.NmEstAbeTanq5

            .NmEstAbeTanq6 = Me.NmEstAbeTanq6

            .NmEstFecTanq1 = Me.NmEstFecTanq1

            .NmEstFecTanq2 = Me.NmEstFecTanq2

            .NmEstFecTanq3 = Me.NmEstFecTanq3

            .NmEstFecTanq4 = Me.NmEstFecTanq4

            .NmEstFecTanq5 = Me.NmEstFecTanq5

            .NmEstFecTanq6 = Me.NmEstFecTanq6

            .NoBico1 = Me.NoBico1

            .NoBico10 = Me.NoBico10

            .NoBico11 = Me.NoBico11

            .NoBico12 = Me.NoBico12

            .NoBico13 = Me.NoBico13

            .NoBico14 = Me.NoBico14

            .NoBico15 = Me.NoBico15

            .NoBico16 = Me.NoBico16

            .NoBico17 = Me.NoBico17

            .NoBico18 = Me.NoBico18

            .NoBico19 = Me.NoBico19

            .NoBico2 = Me.NoBico2

            .NoBico20 = Me.NoBico20

            .NoBico3 = Me.NoBico3

            .NoBico4 = Me.NoBico4

            .NoBico5 = Me.NoBico5

            .NoBico6 = Me.NoBico6

            .NoBico7 = Me.NoBico7

            .NoBico8 = Me.NoBico8

            .NoBico9 = Me.NoBico9

            .NoEncAbe1 = Me.NoEncAbe1

            .NoEncAbe10 = Me.NoEncAbe10

            .NoEncAbe11 = Me.NoEncAbe11

            .NoEncAbe12 = Me.NoEncAbe12

            .NoEncAbe13 = Me.NoEncAbe13

            .NoEncAbe14 = Me.NoEncAbe14

            .NoEncAbe15 = Me.NoEncAbe15

            .NoEncAbe16 = Me.NoEncAbe16

            .NoEncAbe17 = Me.NoEncAbe17

            .NoEncAbe18 = Me.NoEncAbe18

            .NoEncAbe19 = Me.NoEncAbe19

            .NoEncAbe2 = Me.NoEncAbe2

            .NoEncAbe20 = Me.NoEncAbe20

            .NoEncAbe3 = Me.NoEncAbe3

            .NoEncAbe4 = Me.NoEncAbe4

            .NoEncAbe5 = Me.NoEncAbe5

            .NoEncAbe6 = Me.NoEncAbe6

            .NoEncAbe7 = Me.NoEncAbe7

            .NoEncAbe8 = Me.NoEncAbe8

            .NoEncAbe9 = Me.NoEncAbe9

            .NoEncFec1 = Me.NoEncFec1

            .NoEncFec10 = Me.NoEncFec10

            .NoEncFec11 = Me.NoEncFec11

            .NoEncFec12 = Me.NoEncFec12

            .NoEncFec13 = Me.NoEncFec13

            .NoEncFec14 = Me.NoEncFec14

            .NoEncFec15 = Me.NoEncFec15

            .NoEncFec16 = Me.NoEncFec16

            .NoEncFec17 = Me.NoEncFec17

            .NoEncFec18 = Me.NoEncFec18

            .NoEncFec19 = Me.NoEncFec19

            .NoEncFec2 = Me.NoEncFec2

            .NoEncFec20 = Me.NoEncFec20

            .NoEncFec3 = Me.NoEncFec3

            .NoEncFec4 = Me.NoEncFec4

            .NoEncFec5 = Me.NoEncFec5

            .NoEncFec6 = Me.NoEncFec6

            .NoEncFec7 = Me.NoEncFec7

            .NoEncFec8 = Me.NoEncFec8

            .NoEncFec9 = Me.NoEncFec9

            .NoNF1 = Me.NoNF1

            .NoNF2 = Me.NoNF2

            .NoNF3 = Me.NoNF3

            .NoNF4 = Me.NoNF4

            .NoNF5 = Me.NoNF5

            .NoNF6 = Me.NoNF6

            .NoPagina = Me.NoPagina

            .NoTanqDes1 = Me.NoTanqDes1

            .NoTanqDes2 = Me.NoTanqDes2

            .NoTanqDes3 = Me.NoTanqDes3

            .NoTanqDes4 = Me.NoTanqDes4

            .NoTanqDes5 = Me.NoTanqDes5

            .NoTanqDes6 = Me.NoTanqDes6

            .NoTanque1 = Me.NoTanque1

            .NoTanque10 = Me.NoTanque10

            .NoTanque11 = Me.NoTanque11

            .NoTanque12 = Me.NoTanque12

            .NoTanque13 = Me.NoTanque13

            .NoTanque14 = Me.NoTanque14

            .NoTanque15 = Me.NoTanque15

            .NoTanque16 = Me.NoTanque16

            .NoTanque17 = Me.NoTanque17

            .NoTanque18 = Me.NoTanque18

            .NoTanque19 = Me.NoTanque19

            .NoTanque2 = Me.NoTanque2

            .NoTanque20 = Me.NoTanque20

            .NoTanque3 = Me.NoTanque3

            .NoTanque4 = Me.NoTanque4

            .NoTanque5 = Me.NoTanque5

            .NoTanque6 = Me.NoTanque6

            .NoTanque7 = Me.NoTanque7

            .NoTanque8 = Me.NoTanque8

            .NoTanque9 = Me.NoTanque9

            .QtAfericoes1 = Me.QtAfericoes1

            .QtAfericoes10 = Me.QtAfericoes10

            .QtAfericoes11 = Me.QtAfericoes11

            .QtAfericoes12 = Me.QtAfericoes12

            .QtAfericoes13 = Me.QtAfericoes13

            .QtAfericoes14 = Me.QtAfericoes14

            .QtAfericoes15 = Me.QtAfericoes15

            .QtAfericoes16 = Me.QtAfericoes16

            .QtAfericoes17 = Me.QtAfericoes17

            .QtAfericoes18 = Me.QtAfericoes18

            .QtAfericoes19 = Me.QtAfericoes19

            .QtAfericoes2 = Me.QtAfericoes2

            .QtAfericoes20 = Me.QtAfericoes20

            .QtAfericoes3 = Me.QtAfericoes3

            .QtAfericoes4 = Me.QtAfericoes4

            .QtAfericoes5 = Me.QtAfericoes5

            .QtAfericoes6 = Me.QtAfericoes6

            .QtAfericoes7 = Me.QtAfericoes7

            .QtAfericoes8 = Me.QtAfericoes8

            .QtAfericoes9 = Me.QtAfericoes9

            .QtEstAbeTanq1 = Me.QtEstAbeTanq1

            .QtEstAbeTanq2 = Me.QtEstAbeTanq2

            .QtEstAbeTanq3 = Me.QtEstAbeTanq3

            .QtEstAbeTanq4 = Me.QtEstAbeTanq4

            .QtEstAbeTanq5 = Me.QtEstAbeTanq5

            .QtEstAbeTanq6 = Me.QtEstAbeTanq6

            .QtEstFecTanq1 = Me.QtEstFecTanq1

            .QtEstFecTanq2 = Me.QtEstFecTanq2

            .QtEstFecTanq3 = Me.QtEstFecTanq3

            .QtEstFecTanq4 = Me.QtEstFecTanq4

            .QtEstFecTanq5 = Me.QtEstFecTanq5

            .QtEstFecTanq6 = Me.QtEstFecTanq6

            .QtEstoqueEscritural = Me.QtEstoqueEscritural

            .QtEstoqueFechamento = Me.QtEstoqueFechamento

            .QtPerdasSobras = Me.QtPerdasSobras

            .QtTotEstAbertura = Me.QtTotEstAbertura

            .QtTotEstFechamento = Me.QtTotEstFechamento

            .QtTotVolumeRec = Me.QtTotVolumeRec

            .QtVenda1 = Me.QtVenda1

            .QtVenda10 = Me.QtVenda10

            .QtVenda11 = Me.QtVenda11

            .QtVenda12 = Me.QtVenda12

            .QtVenda13 = Me.QtVenda13

            .QtVenda14 = Me.QtVenda14

            .QtVenda15 = Me.QtVenda15

            .QtVenda16 = Me.QtVenda16

            .QtVenda17 = Me.QtVenda17

            .QtVenda18 = Me.QtVenda18

            .QtVenda19 = Me.QtVenda19

            .QtVenda2 = Me.QtVenda2

            .QtVenda20 = Me.QtVenda20

            .QtVenda3 = Me.QtVenda3

            .QtVenda4 = Me.QtVenda4

            .QtVenda5 = Me.QtVenda5

            .QtVenda6 = Me.QtVenda6

            .QtVenda7 = Me.QtVenda7

            .QtVenda8 = Me.QtVenda8

            .QtVenda9 = Me.QtVenda9

            .QtVendaDia = Me.QtVendaDia

            .QtVolumeDisp = Me.QtVolumeDisp

            .QtVolumeRec1 = Me.QtVolumeRec1

            .QtVolumeRec2 = Me.QtVolumeRec2

            .QtVolumeRec3 = Me.QtVolumeRec3

            .QtVolumeRec4 = Me.QtVolumeRec4

            .QtVolumeRec5 = Me.QtVolumeRec5

            .QtVolumeRec6 = Me.QtVolumeRec6

            .VlVendasAcuMes = Me.VlVendasAcuMes

            .VlVendasDia = Me.VlVendasDia

        End With

        ' The clone is independent of this object: changing one afterwards doesn't change the
        ' other's fields.
        Return obj

    End Function

    ''' <summary>
    ''' Checks the same property list that _clonarObjeto copies and returns False at the first
    ''' difference. Strings use VB equality, where Nothing equals an empty string; Doubles and dates
    ''' compare exactly.
    ''' </summary>
    Friend Function _objetoEIgual(LmcBO As LmcBO) As Boolean

        With LmcBO

            ' The key values are compared too, so a clone loaded for another key never counts as
            ' equal.
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False

            If Not .CdProduto = CdProduto Then Return False

            If Not .DsObservacao1 = DsObservacao1 Then Return False

            If Not .DsObservacao2 = DsObservacao2 Then Return False

            If Not .DsObservacao3 = DsObservacao3 Then Return False

            If Not .DsObservacao4 = DsObservacao4 Then Return False

            If Not .DsObservacao5 = DsObservacao5 Then Return False

            If Not .DsPrecos = DsPrecos Then Return False

            ' Dates compare to the tick, so a stored time part that differs from this object's
            ' makes the record look changed.
            If Not .DtLmc = DtLmc Then Return False

            If Not .DtNF1 = DtNF1 Then Return False

            If Not .DtNF2 = DtNF2 Then Return False

            If Not .DtNF3 = DtNF3 Then Return False

            If Not .DtNF4 = DtNF4 Then Return False

            If Not .DtNF5 = DtNF5 Then Return False

            If Not .DtNF6 = DtNF6 Then Return False

            If Not .IcSincronizado = IcSincronizado Then Return False

            If Not .NmEstAbeTanq1 = NmEstAbeTanq1 Then Return False

            If Not .NmEstAbeTanq2 = NmEstAbeTanq2 Then Return False

            If Not .NmEstAbeTanq3 = NmEstAbeTanq3 Then Return False

            If Not .NmEstAbeTanq4 = NmEstAbeTanq4 Then Return False

            If Not .NmEstAbeTanq5 = NmEstAbeTanq5 Then Return False

            If Not .NmEstAbeTanq6 = NmEstAbeTanq6 Then Return False

            If Not .NmEstFecTanq1 = NmEstFecTanq1 Then Return False

            If Not .NmEstFecTanq2 = NmEstFecTanq2 Then Return False

            If Not .NmEstFecTanq3 = NmEstFecTanq3 Then Return False

            If Not .NmEstFecTanq4 = NmEstFecTanq4 Then Return False

            If Not .NmEstFecTanq5 = NmEstFecTanq5 Then Return False

            If Not .NmEstFecTanq6 = NmEstFecTanq6 Then Return False

            If Not .NoBico1 = NoBico1 Then Return False

            If Not .NoBico10 = NoBico10 Then Return False

            If Not .NoBico11 = NoBico11 Then Return False

            If Not .NoBico12 = NoBico12 Then Return False

            If Not .NoBico13 = NoBico13 Then Return False

            If Not .NoBico14 = NoBico14 Then Return False

            If Not .NoBico15 = NoBico15 Then Return False

            If Not .NoBico16 = NoBico16 Then Return False

            If Not .NoBico17 = NoBico17 Then Return False

            If Not .NoBico18 = NoBico18 Then Return False

            If Not .NoBico19 = NoBico19 Then Return False

            If Not .NoBico2 = NoBico2 Then Return False

            If Not .NoBico20 = NoBico20 Then Return False

            If Not .NoBico3 = NoBico3 Then Return False

            If Not .NoBico4 = NoBico4 Then Return False

            If Not .NoBico5 = NoBico5 Then Return False

            If Not .NoBico6 = NoBico6 Then Return False

            If Not .NoBico7 = NoBico7 Then Return False

            If Not .NoBico8 = NoBico8 Then Return False

            If Not .NoBico9 = NoBico9 Then Return False

            ' An exact Double comparison: a reading of 1234.5 and a recomputed 1234.4999999 differ
            ' here.
            If Not .NoEncAbe1 = NoEncAbe1 Then Return False

            If Not .NoEncAbe10 = NoEncAbe10 Then Return False

            If Not .NoEncAbe11 = NoEncAbe11 Then Return False

            If Not .NoEncAbe12 = NoEncAbe12 Then Return False

            If Not .NoEncAbe13 = NoEncAbe13 Then Return False

            If Not .NoEncAbe14 = NoEncAbe14 Then Return False

            If Not .NoEncAbe15 = NoEncAbe15 Then Return False

            If Not .NoEncAbe16 = NoEncAbe16 Then Return False

            If Not .NoEncAbe17 = NoEncAbe17 Then Return False

            If Not .NoEncAbe18 = NoEncAbe18 Then Return False

            If Not .NoEncAbe19 = NoEncAbe19 Then Return False

            If Not .NoEncAbe2 = NoEncAbe2 Then Return False

            If Not .NoEncAbe20 = NoEncAbe20 Then Return False

            If Not .NoEncAbe3 = NoEncAbe3 Then Return False

            If Not .NoEncAbe4 = NoEncAbe4 Then Return False

            If Not .NoEncAbe5 = NoEncAbe5 Then Return False

            If Not .NoEncAbe6 = NoEncAbe6 Then Return False

            If Not .NoEncAbe7 = NoEncAbe7 Then Return False

            If Not .NoEncAbe8 = NoEncAbe8 Then Return False

            If Not .NoEncAbe9 = NoEncAbe9 Then Return False

            If Not .NoEncFec1 = NoEncFec1 Then Return False

            If Not .NoEncFec10 = NoEncFec10 Then Return False

            If Not .NoEncFec11 = NoEncFec11 Then Return False

            If Not .NoEncFec12 = NoEncFec12 Then Return False

            If Not .NoEncFec13 = NoEncFec13 Then Return False

            If Not .NoEncFec14 = NoEncFec14 Then Return False

            If Not .NoEncFec15 = NoEncFec15 Then Return False

            If Not .NoEncFec16 = NoEncFec16 Then Return False

            If Not .NoEncFec17 = NoEncFec17 Then Return False

            If Not .NoEncFec18 = NoEncFec18 Then Return False

            If Not .NoEncFec19 = NoEncFec19 Then Return False

            If Not .NoEncFec2 = NoEncFec2 Then Return False

            If Not .NoEncFec20 = NoEncFec20 Then Return False

            If Not .NoEncFec3 = NoEncFec3 Then Return False

            If Not .NoEncFec4 = NoEncFec4 Then Return False

            If Not .NoEncFec5 = NoEncFec5 Then Return False

            If Not .NoEncFec6 = NoEncFec6 Then Return False

            If Not .NoEncFec7 = NoEncFec7 Then Return False

            If Not .NoEncFec8 = NoEncFec8 Then Return False

            If Not .NoEncFec9 = NoEncFec9 Then Return False

            If Not .NoNF1 = NoNF1 Then Return False

            If Not .NoNF2 = NoNF2 Then Return False

            If Not .NoNF3 = NoNF3 Then Return False

            If Not .NoNF4 = NoNF4 Then Return False

            If Not .NoNF5 = NoNF5 Then Return False

            If Not .NoNF6 = NoNF6 Then Return False

            If Not .NoPagina = NoPagina Then Return False

            If Not .NoTanqDes1 = NoTanqDes1 Then Return False

            If Not .NoTanqDes2 = NoTanqDes2 Then Return False

            If Not .NoTanqDes3 = NoTanqDes3 Then Return False

            If Not .NoTanqDes4 = NoTanqDes4 Then Return False

            If Not .NoTanqDes5 = NoTanqDes5 Then Return False

            If Not .NoTanqDes6 = NoTanqDes6 Then Return False

            ' Tank labels compare as strings, so " 1" and "1" count as different even though
            ' _tanquesPositivo trims them for display.
            If Not .NoTanque1 = NoTanque1 Then Return False

            If Not .NoTanque10 = NoTanque10 Then Return False

            If Not .NoTanque11 = NoTanque11 Then Return False

            If Not .NoTanque12 = NoTanque12 Then Return False

            If Not .NoTanque13 = NoTanque13 Then Return False

            If Not .NoTanque14 = NoTanque14 Then Return False

            If Not .NoTanque15 = NoTanque15 Then Return False

            If Not .NoTanque16 = NoTanque16 Then Return False

            If Not .NoTanque17 = NoTanque17 Then Return False

            If Not .NoTanque18 = NoTanque18 Then Return False

            If Not .NoTanque19 = NoTanque19 Then Return False

            If Not .NoTanque2 = NoTanque2 Then Return False

            If Not .NoTanque20 = NoTanque20 Then Return False

            If Not .NoTanque3 = NoTanque3 Then Return False

            If Not .NoTanque4 = NoTanque4 Then Return False

            If Not .NoTanque5 = NoTanque5 Then Return False

            If Not .NoTanque6 = NoTanque6 Then Return False

            If Not .NoTanque7 = NoTanque7 Then Return False

            If Not .NoTanque8 = NoTanque8 Then Return False

            If Not .NoTanque9 = NoTanque9 Then Return False

            If Not .QtAfericoes1 = QtAfericoes1 Then Return False

            If Not .QtAfericoes10 = QtAfericoes10 Then Return False

            If Not .QtAfericoes11 = QtAfericoes11 Then Return False

            If Not .QtAfericoes12 = QtAfericoes12 Then Return False

            If Not .QtAfericoes13 = QtAfericoes13 Then Return False

            If Not .QtAfericoes14 = QtAfericoes14 Then Return False

            If Not .QtAfericoes15 = QtAfericoes15 Then Return False

            If Not .QtAfericoes16 = QtAfericoes16 Then Return False

            If Not .QtAfericoes17 = QtAfericoes17 Then Return False

            If Not .QtAfericoes18 = QtAfericoes18 Then Return False

            If Not .QtAfericoes19 = QtAfericoes19 Then Return False

            If Not .QtAfericoes2 = QtAfericoes2 Then Return False

            If Not .QtAfericoes20 = QtAfericoes20 Then Return False

            If Not .QtAfericoes3 = QtAfericoes3 Then Return False

            If Not .QtAfericoes4 = QtAfericoes4 Then Return False

            If Not .QtAfericoes5 = QtAfericoes5 Then Return False

            If Not .QtAfericoes6 = QtAfericoes6 Then Return False

            If Not .QtAfericoes7 = QtAfericoes7 Then Return False

            If Not .QtAfericoes8 = QtAfericoes8 Then Return False

            If Not .QtAfericoes9 = QtAfericoes9 Then Return False

            If Not .QtEstAbeTanq1 = QtEstAbeTanq1 Then Return False

            If Not .QtEstAbeTanq2 = QtEstAbeTanq2 Then Return False

            If Not .QtEstAbeTanq3 = QtEstAbeTanq3 Then Return False

            If Not .QtEstAbeTanq4 = QtEstAbeTanq4 Then Return False

            If Not .QtEstAbeTanq5 = QtEstAbeTanq5 Then Return False

            If Not .QtEstAbeTanq6 = QtEstAbeTanq6 Then Return False

            If Not .QtEstFecTanq1 = QtEstFecTanq1 Then Return False

            If Not .QtEstFecTanq2 = QtEstFecTanq2 Then Return False

            If Not .QtEstFecTanq3 = QtEstFecTanq3 Then Return False

            If Not .QtEstFecTanq4 = QtEstFecTanq4 Then Return False

            If Not .QtEstFecTanq5 = QtEstFecTanq5 Then Return False

            If Not .QtEstFecTanq6 = QtEstFecTanq6 Then Return False

            If Not .QtEstoqueEscritural = QtEstoqueEscritural Then Return False

            If Not .QtEstoqueFechamento = QtEstoqueFechamento Then Return False

            If Not .QtPerdasSobras = QtPerdasSobras Then Return False

            If Not .QtTotEstAbertura = QtTotEstAbertura Then Return False

            If Not .QtTotEstFechamento = QtTotEstFechamento Then Return False

            If Not .QtTotVolumeRec = QtTotVolumeRec Then Return False

            If Not .QtVenda1 = QtVenda1 Then Return False

            If Not .QtVenda10 = QtVenda10 Then Return False

            If Not .QtVenda11 = QtVenda11 Then Return False

            If Not .QtVenda12 = QtVenda12 Then Return False

            If Not .QtVenda13 = QtVenda13 Then Return False

            If Not .QtVenda14 = QtVenda14 Then Return False

            If Not .QtVenda15 = QtVenda15 Then Return False

            If Not .QtVenda16 = QtVenda16 Then Return False

            If Not .QtVenda17 = QtVenda17 Then Return False

            If Not .QtVenda18 = QtVenda18 Then Return False

            If Not .QtVenda19 = QtVenda19 Then Return False

            If Not .QtVenda2 = QtVenda2 Then Return False

            If Not .QtVenda20 = QtVenda20 Then Return False

            If Not .QtVenda3 = QtVenda3 Then Return False

            If Not .QtVenda4 = QtVenda4 Then Return False

            If Not .QtVenda5 = QtVenda5 Then Return False

            If Not .QtVenda6 = QtVenda6 Then Return False

            If Not .QtVenda7 = QtVenda7 Then Return False

            If Not .QtVenda8 = QtVenda8 Then Return False

            If Not .QtVenda9 = QtVenda9 Then Return False

            If Not .QtVendaDia = QtVendaDia Then Return False

            If Not .QtVolumeDisp = QtVolumeDisp Then Return False

            If Not .QtVolumeRec1 = QtVolumeRec1 Then Return False

            If Not .QtVolumeRec2 = QtVolumeRec2 Then Return False

            If Not .QtVolumeRec3 = QtVolumeRec3 Then Return False

            If Not .QtVolumeRec4 = QtVolumeRec4 Then Return False

            If Not .QtVolumeRec5 = QtVolumeRec5 Then Return False

            If Not .QtVolumeRec6 = QtVolumeRec6 Then Return False

            ' The two Decimal totals close the list. Anything not checked above is ignored by the
            ' comparison.
            If Not .VlVendasAcuMes = VlVendasAcuMes Then Return False

            If Not .VlVendasDia = VlVendasDia Then Return False

            ' Reached only when every listed property matched.
            Return True

        End With

    End Function


    Private Function _consultarIdentificadorLmc(ByRef dal As ILmcDAL) As Integer
        ' Passes the bound database to the DAL's identifier query and returns the resulting
        ' integer unchanged.
        Return dal._consultarIdentificador(BDados)
    End Function


    Private Sub _validar()

        ' Validacoes collects keyed messages that end as one ErroValidacaoException. str collects
        ' plain messages that end as one System.Exception. old records that Validacoes holds at
        ' least one entry.
        Dim Dal As ILmcDAL = FabricaDeDados.FabricarLmcDAL()
        Dim Validacoes As New List(Of ExceptionValidacaoVO)
        Dim str As String = String.Empty
        Dim old As Boolean = False

        ' While synchronising, every check is skipped and nothing is changed, not even the empty
        ' closing labels.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' Only edits compare checksums. The value the DAL returns now must equal NoCheckSum as
        ' loaded by _consultar. An object never loaded carries zero, so it fails unless the stored
        ' checksum is also zero.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            Dim NoCheckSumT As Integer = Dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto, DtLmc)

            If NoCheckSumT <> NoCheckSum Then
                Validacoes.Add(New ExceptionValidacaoVO("DtLmc", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                old = True
            End If

        End If

        ' Case Nothing and Case 0 are the same value for an Integer, so only zero is reported as
        ' missing.
        Select Case CdPessoaUsuaria
            Case Nothing, 0
                Validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
                old = True
            Case Else
                ' The closing dates come from FechamentoDiarioBO only when the machine name equals
                ' the literal in this test. On every other machine they come from
                ' EmpresaUsuariaBO, and that path is skipped in Excluindo mode.
                If My.Computer.Name = "NOTEBOOK-DEV" Then
                    Dim FechamentoDiarioBO As New FechamentoDiarioBO(BDados)
                    With FechamentoDiarioBO
                        .CdPessoaUsuaria = CdPessoaUsuaria
                        ._consultar()
                        ' Both dates go through text and are parsed back, and a DtLmc on or before
                        ' the fiscal closing is rejected. For example, with the closing two days
                        ' after DtLmc the test is true and the message is added, unless the loaded
                        ' CdCgcCpf equals the literal in the next test.
                        If Date.Parse(DtLmc) <= Date.Parse(FechamentoDiarioBO.DtFechamentoFiscal) Then
                            If Not .CdCgcCpf = "11.222.333/0001-81" Then
                                Validacoes.Add(New ExceptionValidacaoVO("DtLmc", "O movimento desse dia foi fechado (fiscal), operação não permitida"))
                                old = True
                            End If
                        End If
                        ' The management closing is tested independently, so a day inside both
                        ' closed periods collects both messages.
                        If Date.Parse(DtLmc) <= Date.Parse(FechamentoDiarioBO.DtFechamentoGerencial) Then
                            If Not .CdCgcCpf = "11.222.333/0001-81" Then
                                Validacoes.Add(New ExceptionValidacaoVO("DtLmc", "O movimento desse dia foi fechado (gerencial), operação não permitida"))
                                old = True
                            End If
                        End If
                    End With
                ElseIf NoEdicaoObjeto <> Enumerador.TipoEdicao.Excluindo Then
                    ' Off that machine, the last closings come from EmpresaUsuariaBO, loaded for
                    ' the same CdPessoaUsuaria through the shared database.
                    Dim EmpresaUsuariaBO As New EmpresaUsuariaBO(BDados)
                    With EmpresaUsuariaBO
                        .CdPessoaUsuaria = CdPessoaUsuaria
                        ._consultar()
                        ' Same rule as above against DtUltimoFechamentoFiscal: a day on or before
                        ' it is refused, except for the CdCgcCpf literal.
                        If Date.Parse(DtLmc) <= Date.Parse(EmpresaUsuariaBO.DtUltimoFechamentoFiscal) Then
                            If Not .CdCgcCpf = "11.222.333/0001-81" Then
                                Validacoes.Add(New ExceptionValidacaoVO("DtLmc", "O movimento desse dia foi fechado (fiscal), operação não permitida"))
                                old = True
                            End If
                        End If
                        ' DtUltimoFechamento gives the management closing. The message differs
                        ' from the fiscal one, and both can be added.
                        If Date.Parse(DtLmc) <= Date.Parse(EmpresaUsuariaBO.DtUltimoFechamento) Then
                            If Not .CdCgcCpf = "11.222.333/0001-81" Then
                                Validacoes.Add(New ExceptionValidacaoVO("DtLmc", "O movimento desse dia foi fechado (gerencial), operação não permitida"))
                                old = True
                            End If
                        End If
                    End With
                End If
        End Select


        ' CdProduto is required as well; zero is the only missing value.
        Select Case CdProduto
            Case Nothing, 0
                Validacoes.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
                old = True
            Case Else
        End Select


        ' The comparison is against DateTime's default, MinValue, which Limpar leaves.
        Select Case DtLmc
            Case Nothing
                Validacoes.Add(New ExceptionValidacaoVO("DtLmc", "Obrigatório"))
                old = True
            Case Else
        End Select

        ' In Obtendo mode validation ends here. Only the key and closing-date results can throw;
        ' the Kardex, negative, capacity and loss checks never run.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Obtendo Then

            If old Then
                Throw New ErroValidacaoException(String.Format("Erro na validação da LMC {0}", DtLmc.ToString), Nothing, Validacoes)
            End If

            Exit Sub
        End If

        ' A tolerance of one unit. With QtTotVolumeRec 5000 and Kardex 5001.5 the gap is 1.5 and
        ' the save fails, while 5000.8 passes.
        If Math.Abs(Me.QtTotVolumeRec - Convert.ToDouble(QtComprasNoKardex)) > 1 Then
            ' Thrown at once as a plain Exception, before any collected message is raised, so a
            ' Kardex mismatch hides the key, checksum and closing-date errors gathered above.
            Throw New Exception("A quantidade comprada pelo LMC não confere com o Kardex, volume recebido:" &
                                Format(Me.QtTotVolumeRec, "###,###,##0.0##") &
                                " quantidade compras Kardex:" &
                                Format(Me.QtComprasNoKardex, "###,###,##0.0##") &
                                " frequentemente esse problema ocorre quando nota de compra é digitada como sendo compra para consumo, "
                                )
        End If

        'Validações de registros negativos
        If Me.QtEstAbeTanq1 < 0 Then str &= "estoque de abertura do tanque 1 não pode ser negativo, "
        ' Each negative value appends its own message to str and nothing throws yet, so one save
        ' reports every negative quantity together.
        If Me.QtEstAbeTanq2 < 0 Then str &= "estoque de abertura do tanque 2 não pode ser negativo, "
        If Me.QtEstAbeTanq3 < 0 Then str &= "estoque de abertura do tanque 3 não pode ser negativo, "
        If Me.QtEstAbeTanq4 < 0 Then str &= "estoque de abertura do tanque 4 não pode ser negativo, "
        If Me.QtEstAbeTanq5 < 0 Then str &= "estoque de abertura do tanque 5 não pode ser negativo, "
        If Me.QtEstAbeTanq6 < 0 Then str &= "estoque de abertura do tanque 6 não pode ser negativo, "
        If Me.QtTotEstAbertura < 0 Then str &= "estoque de abertura não pode ser negativo, "

        ' The six received volumes, their total and the available volume follow the same
        ' append-only pattern.
        If Me.QtVolumeRec1 < 0 Then str &= "volume recebido (item 1) não pode ser negativo, "
        If Me.QtVolumeRec2 < 0 Then str &= "volume recebido (item 2) não pode ser negativo, "
        If Me.QtVolumeRec3 < 0 Then str &= "volume recebido (item 3) não pode ser negativo, "
        If Me.QtVolumeRec4 < 0 Then str &= "volume recebido (item 4) não pode ser negativo, "
        If Me.QtVolumeRec5 < 0 Then str &= "volume recebido (item 5) não pode ser negativo, "
        If Me.QtVolumeRec6 < 0 Then str &= "volume recebido (item 6) não pode ser negativo, "
        If Me.QtTotVolumeRec < 0 Then str &= "total do volume recebido não pode ser negativo, "
        If Me.QtVolumeDisp < 0 Then str &= "total do volume disponível não pode ser negativo, "
        ' Messages name the slot as a bico number, so a negative QtVendaN is reported as bico N.
        If Me.QtVenda1 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 1), "
        If Me.QtVenda2 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 2), "
        If Me.QtVenda3 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 3), "
        If Me.QtVenda4 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 4), "
        If Me.QtVenda5 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 5), "
        If Me.QtVenda6 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 6), "
        If Me.QtVenda7 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 7), "
        If Me.QtVenda8 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 8), "
        If Me.QtVenda9 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 9), "
        If Me.QtVenda10 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 10), "
        If Me.QtVenda11 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 11), "
        If Me.QtVenda12 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 12), "
        If Me.QtVenda13 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 13), "
        If Me.QtVenda14 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 14), "
        If Me.QtVenda15 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 15), "
        If Me.QtVenda16 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 16), "
        If Me.QtVenda17 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 17), "
        If Me.QtVenda18 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 18), "
        If Me.QtVenda19 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 19), "
        If Me.QtVenda20 < 0 Then str &= "quantidade vendida não pode ser negativa (bico 20), "
        If Me.QtVendaDia < 0 Then str &= "venda do dia não pode ser negativa, "
        ' The closing totals are checked with the same append-only pattern.
        If Me.QtTotEstFechamento < 0 Then str &= "estoque de fechamento não pode ser negativo, "

        ' The six closing-slot messages share one text, so the message doesn't say which slot was
        ' negative.
        If Me.QtEstFecTanq1 < 0 Then str &= "estoque fechamento do tanque não pode ser negativo, "
        If Me.QtEstFecTanq2 < 0 Then str &= "estoque fechamento do tanque não pode ser negativo, "
        If Me.QtEstFecTanq3 < 0 Then str &= "estoque fechamento do tanque não pode ser negativo, "
        If Me.QtEstFecTanq4 < 0 Then str &= "estoque fechamento do tanque não pode ser negativo, "
        If Me.QtEstFecTanq5 < 0 Then str &= "estoque fechamento do tanque não pode ser negativo, "
        If Me.QtEstFecTanq6 < 0 Then str &= "estoque fechamento do tanque não pode ser negativo, "
        If Me.QtEstoqueFechamento < 0 Then str &= "estoque total de fechamento não pode ser negativo, "

        'correção de nome de tanques ex: estoque de abertura T1-T4 e estoque de fechamento T4
        If Me.NmEstFecTanq1 = "" Then Me.NmEstFecTanq1 = Me.NmEstAbeTanq1
        ' These go through the setters, so filling a label raises the dirty flag. The filled label
        ' is the one the capacity check below reads and the one the DAL stores. An empty test here
        ' also matches Nothing.
        If Me.NmEstFecTanq2 = "" Then Me.NmEstFecTanq2 = Me.NmEstAbeTanq2
        If Me.NmEstFecTanq3 = "" Then Me.NmEstFecTanq3 = Me.NmEstAbeTanq3
        If Me.NmEstFecTanq4 = "" Then Me.NmEstFecTanq4 = Me.NmEstAbeTanq4
        If Me.NmEstFecTanq5 = "" Then Me.NmEstFecTanq5 = Me.NmEstAbeTanq5
        If Me.NmEstFecTanq6 = "" Then Me.NmEstFecTanq6 = Me.NmEstAbeTanq6

        ' Skipped entirely when the caller set the ignore switch; then no TanqueBO is queried.
        If Not Me.IcIgnorarEstoqueAcimaCapacidadeTanque Then
            ' And evaluates both operands, so the capacity lookup runs twice per slot. The limit
            ' applies only when the summed capacity is above zero. For example, a closing of
            ' 15,200 under label "2" with capacity 15,000 adds a message, while label "1-2" at
            ' 15,000 + 15,000 passes.
            If Me.QtEstFecTanq1 > CDbl(Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq1)) And Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq1) > 0 Then
                str = str & "estoque de fechamento do tanque:" & Me.NmEstFecTanq1 & "(" & Me.QtEstFecTanq1 & ") ultrapassou a capacidade máxima, provavelmente existem erros na digitação das descargas e/ou notas de entrada, "
            End If

            ' Slots 2 to 6 repeat the same test with their own closing quantity and label.
            If Me.QtEstFecTanq2 > CDbl(Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq2)) And Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq2) > 0 Then
                str = str & "estoque de fechamento do tanque:" & Me.NmEstFecTanq2 & "(" & Me.QtEstFecTanq2 & ") ultrapassou a capacidade máxima, provavelmente existem erros na digitação das descargas e/ou notas de entrada, "
            End If

            If Me.QtEstFecTanq3 > CDbl(Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq3)) And Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq3) > 0 Then
                str = str & "estoque de fechamento do tanque:" & Me.NmEstFecTanq3 & "(" & Me.QtEstFecTanq3 & ") ultrapassou a capacidade máxima, provavelmente existem erros na digitação das descargas e/ou notas de entrada, "
            End If

            If Me.QtEstFecTanq4 > CDbl(Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq4)) And Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq4) > 0 Then
                str = str & "estoque de fechamento do tanque:" & Me.NmEstFecTanq4 & "(" & Me.QtEstFecTanq4 & ") ultrapassou a capacidade máxima, provavelmente existem erros na digitação das descargas e/ou notas de entrada, "
            End If

            If Me.QtEstFecTanq5 > CDbl(Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq5)) And Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq5) > 0 Then
                str = str & "estoque de fechamento do tanque:" & Me.NmEstFecTanq5 & "(" & Me.QtEstFecTanq5 & ") ultrapassou a capacidade máxima, provavelmente existem erros na digitação das descargas e/ou notas de entrada, "
            End If

            If Me.QtEstFecTanq6 > CDbl(Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq6)) And Me._obterCapacidadeTanque(CdPessoaUsuaria, NmEstFecTanq6) > 0 Then
                str = str & "estoque de fechamento do tanque:" & Me.NmEstFecTanq6 & "(" & Me.QtEstFecTanq6 & ") ultrapassou a capacidade máxima, provavelmente existem erros na digitação das descargas e/ou notas de entrada, "
            End If
        End If

        ' Skipped when the caller set IcPerguntarDiferencaAcimaPermitido.
        If Not Me.IcPerguntarDiferencaAcimaPermitido Then
            ' The limit is escritural times the rate percentage, plus one. The rate comes from
            ' Contexto.EmpresaUsuariaBO, not from a lookup by this record's CdPessoaUsuaria. With
            ' escritural 10,000 and a rate of 0.6, the limit is 60 + 1 = 61.
            If Math.Abs(Me.QtPerdasSobras) > (Me.QtEstoqueEscritural * CDbl(Contexto.EmpresaUsuariaBO.TxMaxPerdaSobra / 100)) + 1 Then
                ' Both limits must be exceeded. With the limit of 61, a loss of 80 passes because
                ' it is not above 100, while 150 throws.
                If Math.Abs(Me.QtPerdasSobras) > 100 Then
                    ' The message appends a cause chosen from the tank pattern by
                    ' _motivoPerdasSobrasAcimaPermitido.
                    Throw New Exception("O total de perda/sobra (" & Format(Me.QtPerdasSobras, "###,###,##0.0") &
                                        ") ultrapassou a quantidade máxima permitida pela legislação. Estoque escritural:" &
                                        Format(Me.QtEstoqueEscritural, "###,###,##0.0") & ". Causa provável: " &
                                        Me._motivoPerdasSobrasAcimaPermitido() & ".")
                End If
            End If
        End If
        ' Throw order is Kardex, then loss/surplus, then these plain messages, then the keyed
        ' Validacoes. A caller that catches only ErroValidacaoException sees the first two kinds
        ' as ordinary exceptions.
        If str <> "" Then
            ' Mid keeps all but the final character, so "a, b, " becomes "a, b," with the comma
            ' left in place.
            str = Mid(str, 1, Len(str) - 1)
            ' The product code is placed ahead of the joined messages.
            Throw New System.Exception("Erros na validação do LMC, Produto:" & Format(Me.CdProduto, "") & " - " & str)
        End If

        ' Carries the keyed Validacoes list. It is reached only when none of the plain exceptions
        ' above was thrown.
        If old Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da LMC {0}", DtLmc.ToString), Nothing, Validacoes)
        End If


    End Sub

    Private Function _motivoPerdasSobrasAcimaPermitido() As String

        ' Zero or negative escritural stock gets the generic cause whatever the tank pattern is.
        If Me.QtEstoqueEscritural <= 0 Then
            Return "Nota fiscal de entrada não digitada ou diferença alta entre estoque físico e estoque do sistema"
        ElseIf Me._existeTanquePositivo And Me._existeTanqueNegativo Then
            ' Chosen when some slot closed above zero and another opened above zero but closed at
            ' or below zero. The rounded magnitude is printed, so a QtPerdasSobras of -812.6
            ' prints 813 litros. Both helpers use the closing labels.
            Return "digitado incorretamente o tanque de descarga na nota fiscal de entrada, reduzir " & Math.Abs(System.Math.Round(Me.QtPerdasSobras, 0)) & " litros no(s) tanque(s) " & Me._tanquesPositivo & " e transferir para " & Me._tanquesNegativo
        End If

        ' Any other pattern falls back to the generic cause text.
        Return "Nota fiscal de entrada não digitada ou diferença alta entre estoque físico e estoque do sistema"

    End Function

    Private Function _obterCapacidadeTanque(ByVal CdPessoaUsuaria As Integer, ByVal NmEstFecTanq As String) As Decimal
        ' One TanqueBO is reused for every part, so each _consultar overwrites the previous tank's
        ' values on it.
        Dim Tanque As New TanqueBO(BDados)
        Dim Capacidade As Decimal
        ' Split on "-" with text comparison and no limit: "1-3" gives "1" and "3", and "4" gives
        ' just "4".
        Dim Tanques() As String = Split(NmEstFecTanq, "-", -1, CompareMethod.Text)

        For Ndx As Integer = 0 To Tanques.Count - 1
            With Tanque
                ' An empty part adds the capacity already loaded on the reused TanqueBO. With
                ' "1--3", tank 1 is counted twice before tank 3 is added.
                If Tanques(Ndx) = String.Empty Then
                    Capacidade += .QtCapacidade
                Else
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    ' CByte throws for a part that isn't a number from 0 to 255, and the exception
                    ' surfaces from _validar during the save.
                    .NoTanque = CByte(Tanques(Ndx))
                    ._consultar()
                    Capacidade += .QtCapacidade
                End If
            End With
        Next

        ' Capacities are summed in Decimal; tanks 1 and 3 holding 15,000 and 10,000 return 25,000.
        Return Capacidade

    End Function

    Private Function _existeTanquePositivo() As Boolean
        ' True at the first slot whose closing quantity is above zero. When no slot is, the
        ' function ends without a Return and yields False, the Boolean default.
        If QtEstFecTanq1 > 0 Then
            Return True
        ElseIf QtEstFecTanq2 > 0 Then
            Return True
        ElseIf QtEstFecTanq3 > 0 Then
            Return True
        ElseIf QtEstFecTanq4 > 0 Then
            Return True
        ElseIf QtEstFecTanq5 > 0 Then
            Return True
        ElseIf QtEstFecTanq6 > 0 Then
            Return True
        End If
    End Function

    Private Function _tanquesPositivo() As String
        ' Joins the trimmed closing labels of every slot whose closing quantity is above zero, in
        ' slot order. Slots 1 and 3 labelled " 1" and "3-4" give "1, 3-4".
        Dim tStr As String = String.Empty

        If QtEstFecTanq1 > 0 Then
            ' The separator goes in only once the list already has text, so there is no leading
            ' comma.
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq1)
        End If
        If QtEstFecTanq2 > 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq2)
        End If
        If QtEstFecTanq3 > 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq3)
        End If
        If QtEstFecTanq4 > 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq4)
        End If
        If QtEstFecTanq5 > 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq5)
        End If
        If QtEstFecTanq6 > 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq6)
        End If

        Return tStr

    End Function

    Private Function _existeTanqueNegativo() As Boolean

        ' A slot counts when it opened above zero and closed at zero or below. When none does, the
        ' function ends without a Return and yields False.
        If QtEstAbeTanq1 > 0 And QtEstFecTanq1 <= 0 Then
            Return True
        ElseIf QtEstAbeTanq2 > 0 And QtEstFecTanq2 <= 0 Then
            Return True
        ElseIf QtEstAbeTanq3 > 0 And QtEstFecTanq3 <= 0 Then
            Return True
        ElseIf QtEstAbeTanq4 > 0 And QtEstFecTanq4 <= 0 Then
            Return True
        ElseIf QtEstAbeTanq5 > 0 And QtEstFecTanq5 <= 0 Then
            Return True
        ElseIf QtEstAbeTanq6 > 0 And QtEstFecTanq6 <= 0 Then
            Return True
        End If


    End Function

    Private Function _tanquesNegativo() As String
        Dim tStr As String = String.Empty

        ' The same list shape for slots that opened above zero and closed at or below zero. It
        ' prints the closing label, which _validar may already have copied from the opening label.
        If QtEstAbeTanq1 > 0 And QtEstFecTanq1 <= 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq1)
        End If
        If QtEstAbeTanq2 > 0 And QtEstFecTanq2 <= 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq2)
        End If
        If QtEstAbeTanq3 > 0 And QtEstFecTanq3 <= 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq3)
        End If
        If QtEstAbeTanq4 > 0 And QtEstFecTanq4 <= 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq4)
        End If
        If QtEstAbeTanq5 > 0 And QtEstFecTanq5 <= 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq5)
        End If
        If QtEstAbeTanq6 > 0 And QtEstFecTanq6 <= 0 Then
            If Len(tStr) > 0 Then
                tStr = tStr & ", "
            End If
            tStr = tStr & Trim(Me.NmEstFecTanq6)
        End If

        ' Returns an empty string when no slot qualifies. The message caller reaches it only after
        ' _existeTanqueNegativo found one.
        Return tStr

    End Function

#End Region

End Class
