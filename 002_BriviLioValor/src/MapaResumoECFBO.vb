''' <summary>
''' Holds one daily fiscal printer summary (Z reduction) and persists it through the data layer
''' built by FabricaDeDados. A record is addressed by CdPessoaUsuaria, DtMovimento, NoImpressora and
''' QtContReducoes. Each of the twenty tax slots keeps a rate (AlTnn), a type byte (TpTnn), a total
''' (VlTnn) and, for most slots, a description (DsTnn). A tracked setter raises _icFoiAtualizado
''' only when the value really changes. Updates are skipped when the stored row already matches.
''' </summary>
Public Class MapaResumoECFBO
    ''' <summary>
    ''' Tax rate per slot, one to twenty. Zero also means "absent", because a DBNull column is
    ''' loaded as Nothing, which for Decimal is 0.
    ''' </summary>
    Private _alT01 As Decimal
    ''' <summary>
    ''' AlT02 through AlT20 use the same representation as _alT01. Each is read from its own Al_Tnn
    ''' column in _consultar, reset in Limpar, copied by _clonarObjeto and compared by
    ''' _objetoEIgual, so all four lists must stay in step with the field list.
    ''' </summary>
    Private _alT02 As Decimal
    Private _alT03 As Decimal
    Private _alT04 As Decimal
    Private _alT05 As Decimal
    Private _alT06 As Decimal
    Private _alT07 As Decimal
    Private _alT08 As Decimal
    Private _alT09 As Decimal
    Private _alT10 As Decimal
    Private _alT11 As Decimal
    Private _alT12 As Decimal
    Private _alT13 As Decimal
    Private _alT14 As Decimal
    Private _alT15 As Decimal
    Private _alT16 As Decimal
    Private _alT17 As Decimal
    Private _alT18 As Decimal
    Private _alT19 As Decimal
    Private _alT20 As Decimal
    ''' <summary>
    ''' Backing value of the first key part. Its default of 0 is what the key checks in _consultar
    ''' and _validar read as "not given", so a new object cannot be loaded until a caller sets a
    ''' nonzero value.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Not part of the key and not validated. It is still copied by _clonarObjeto and compared by
    ''' _objetoEIgual, so a difference in this date alone makes _registroFoiAlterado report a
    ''' change.
    ''' </summary>
    Private _dtEmissaoReducaoZ As Date
    ''' <summary>
    ''' Key date. Its default is Date.MinValue, which is what Nothing means for a Date, and the key
    ''' checks treat that value as missing.
    ''' </summary>
    Private _dtMovimento As Date
    ''' <summary>
    ''' Stored flag loaded from Ic_Sincronizado. It is a separate value from _icSincronizando
    ''' further down, which _consultar does not load and which only steers _validar.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _noContadorReinicioDeOperacao As Integer
    Private _noCupomFiscalFinal As Integer
    Private _noCupomFiscalInicial As Integer
    ''' <summary>
    ''' Byte key part, so it can only hold 0 to 255. A value outside that range read from the reader
    ''' makes the run-time conversion in _consultar throw OverflowException before the setter runs.
    ''' </summary>
    Private _noImpressora As Byte
    ''' <summary>
    ''' Tracked, copied and compared like the other counters. It is neither a key part nor a
    ''' required field in _validar, so 0 is accepted.
    ''' </summary>
    Private _noOrdemUsuario As Integer
    Private _qtContOperacoes As Integer
    Private _qtContReducoes As Integer
    ''' <summary>
    ''' Type byte per slot. A DBNull column loads as 0, so a stored 0 cannot be told apart from a
    ''' missing value.
    ''' </summary>
    Private _tpT01 As Byte
    Private _tpT02 As Byte
    Private _tpT03 As Byte
    Private _tpT04 As Byte
    Private _tpT05 As Byte
    Private _tpT06 As Byte
    Private _tpT07 As Byte
    Private _tpT08 As Byte
    Private _tpT09 As Byte
    Private _tpT10 As Byte
    Private _tpT11 As Byte
    Private _tpT12 As Byte
    Private _tpT13 As Byte
    Private _tpT14 As Byte
    Private _tpT15 As Byte
    Private _tpT16 As Byte
    Private _tpT17 As Byte
    Private _tpT18 As Byte
    Private _tpT19 As Byte
    Private _tpT20 As Byte
    ''' <summary>
    ''' _vlAcrescimos through _vlSubTrib are day totals kept outside the twenty slots. Each is read
    ''' from the column with the same name plus an underscore after the Vl prefix, and each takes
    ''' part in _objetoEIgual.
    ''' </summary>
    Private _vlAcrescimos As Decimal
    Private _vlCancelamentos As Decimal
    Private _vlDescontos As Decimal
    ''' <summary>
    ''' The two GTotal values sit side by side. Neither _validar nor any setter relates one to the
    ''' other, so any pair of decimals is stored as given.
    ''' </summary>
    Private _vlGTotalFinal As Decimal
    Private _vlGTotalInicial As Decimal
    Private _vlIsentas As Decimal
    Private _vlNaoIncidencia As Decimal
    Private _vlServicos As Decimal
    Private _vlSubTrib As Decimal
    ''' <summary>
    ''' Total per slot. As with the rates, DBNull loads as 0.
    ''' </summary>
    Private _vlT01 As Decimal
    Private _vlT02 As Decimal
    Private _vlT03 As Decimal
    Private _vlT04 As Decimal
    Private _vlT05 As Decimal
    Private _vlT06 As Decimal
    Private _vlT07 As Decimal
    Private _vlT08 As Decimal
    Private _vlT09 As Decimal
    Private _vlT10 As Decimal
    Private _vlT11 As Decimal
    Private _vlT12 As Decimal
    Private _vlT13 As Decimal
    Private _vlT14 As Decimal
    Private _vlT15 As Decimal
    Private _vlT16 As Decimal
    Private _vlT17 As Decimal
    Private _vlT18 As Decimal
    Private _vlT19 As Decimal
    Private _vlT20 As Decimal
    ''' <summary>
    ''' Slot descriptions exist only for the slots declared here. Loading in _consultar and clearing
    ''' in Limpar follow this same set, so adding a slot means touching each of those places.
    ''' </summary>
    Private _dsT01 As String
    Private _dsT02 As String
    Private _dsT03 As String
    Private _dsT04 As String
    Private _dsT05 As String
    Private _dsT06 As String
    Private _dsT07 As String
    Private _dsT08 As String
    Private _dsT09 As String
    Private _dsT10 As String
    ''' <summary>
    ''' No _dsT11 exists, so _consultar reads no Ds_T11 column and no DsT11 property exists. The
    ''' same holds for slot 14, which is missing between _dsT13 and _dsT15.
    ''' </summary>
    Private _dsT12 As String
    Private _dsT13 As String
    Private _dsT15 As String
    Private _dsT16 As String
    Private _dsT17 As String
    Private _dsT18 As String
    Private _dsT19 As String
    Private _dsT20 As String
    ''' <summary>
    ''' Checksum of the row as last read. Its setter does not raise the change flag. In Alterar
    ''' mode, _validar compares it with the database value to refuse edits made on an outdated copy.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the write path in _salvar (insert, update, or look up the key first). It also
    ''' decides in _validar whether the checksum is checked.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the checksum nor the required fields are
    ''' checked.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' The connection handed to every data-layer call. Copies made by _clonarObjeto share it. Only
    ''' the constructor and DefinirBDados assign it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. Any tracked setter that receives a different value sets it. Only the end of a
    ''' completed _consultar clears it, and Limpar leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
   
#Region " CONSTRUTOR "

    ''' <summary>
    ''' Friend, so instances are created only inside this assembly. The connection is only stored
    ''' here. Nothing is opened or queried until a data method runs.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)

        ' Only the reference is copied into the field. Reassigning the caller's variable
        ' afterwards does not change the connection used here, even though the parameter is ByRef.
        ' DefinirBDados is the way to switch it.
        Me._BDados = BDados

    End Sub

#End Region

#Region " PROPRIEDADES "

    ''' <summary>
    ''' Every tracked property follows this pattern: the getter returns the field, and the setter
    ''' assigns and raises _icFoiAtualizado only if the new value differs. Decimal equality ignores
    ''' scale. Setting 12.00 over a stored 12.0 is not a change, so the field keeps 12.0 and the
    ''' flag stays down.
    ''' </summary>
    Public Property AlT01() As Decimal

        Get

            Return Me._alT01

        End Get
        Set(ByVal Value As Decimal)

            ' Worked example: with _alT01 holding 18.0, assigning 18 leaves both the field and the
            ' flag alone, while assigning 18.5 stores 18.5 and raises the flag. Assigning 0 over a
            ' value loaded from DBNull is no change, because both are 0.
            If Me._alT01 <> Value Then

                Me._alT01 = Value
                ' The flag only goes up here, and no setter ever lowers it. One real change keeps
                ' the object dirty until the next completed _consultar, even if the old value is
                ' later set back.
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' AlT02 to AlT20 repeat the AlT01 pattern. A new slot property needs a read in _consultar, a
    ''' reset in Limpar, a copy in _clonarObjeto and a comparison in _objetoEIgual. Otherwise it
    ''' drops out of the check _alterar uses to decide whether to write.
    ''' </summary>
    Public Property AlT02() As Decimal

        Get

            Return Me._alT02

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT02 <> Value Then

                Me._alT02 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Reload example: with AlT03 at 7.00 in memory and 7 in the row, _consultar assigns 7. The
    ''' setter sees no change, so the field keeps 7.00 and the flag is not raised by this column.
    ''' </summary>
    Public Property AlT03() As Decimal

        Get

            Return Me._alT03

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT03 <> Value Then

                Me._alT03 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT04() As Decimal

        Get

            Return Me._alT04

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT04 <> Value Then

                Me._alT04 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT05() As Decimal

        Get

            Return Me._alT05

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT05 <> Value Then

                Me._alT05 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT06() As Decimal

        Get

            Return Me._alT06

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT06 <> Value Then

                Me._alT06 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT07() As Decimal

        Get

            Return Me._alT07

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT07 <> Value Then

                Me._alT07 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT08() As Decimal

        Get

            Return Me._alT08

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT08 <> Value Then

                Me._alT08 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT09() As Decimal

        Get

            Return Me._alT09

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT09 <> Value Then

                Me._alT09 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT10() As Decimal

        Get

            Return Me._alT10

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT10 <> Value Then

                Me._alT10 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 11 has a rate, a type and a total, but no description property. Code that walks the
    ''' slots by number must skip DsT11.
    ''' </summary>
    Public Property AlT11() As Decimal

        Get

            Return Me._alT11

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT11 <> Value Then

                Me._alT11 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT12() As Decimal

        Get

            Return Me._alT12

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT12 <> Value Then

                Me._alT12 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT13() As Decimal

        Get

            Return Me._alT13

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT13 <> Value Then

                Me._alT13 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 14, like slot 11, has rate, type and total properties but no DsT14.
    ''' </summary>
    Public Property AlT14() As Decimal

        Get

            Return Me._alT14

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT14 <> Value Then

                Me._alT14 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT15() As Decimal

        Get

            Return Me._alT15

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT15 <> Value Then

                Me._alT15 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT16() As Decimal

        Get

            Return Me._alT16

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT16 <> Value Then

                Me._alT16 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT17() As Decimal

        Get

            Return Me._alT17

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT17 <> Value Then

                Me._alT17 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT18() As Decimal

        Get

            Return Me._alT18

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT18 <> Value Then

                Me._alT18 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property AlT19() As Decimal

        Get

            Return Me._alT19

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT19 <> Value Then

                Me._alT19 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Last slot. Every list in this class stops at 20: the fields, _consultar, Limpar,
    ''' _clonarObjeto and _objetoEIgual.
    ''' </summary>
    Public Property AlT20() As Decimal

        Get

            Return Me._alT20

        End Get
        Set(ByVal Value As Decimal)

            If Me._alT20 <> Value Then

                Me._alT20 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Part of the record key used by _consultar, _salvar and _excluir. 0 means "not given":
    ''' _consultar refuses to run, and _validar reports it as required.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer

        Get

            Return Me._cdPessoaUsuaria

        End Get
        Set(ByVal Value As Integer)

            ' Changing a key part after a load redirects every later data call, because _salvar,
            ' _excluir, _registroFoiAlterado and the checksum check in _validar all build the key
            ' from the current property values.
            If Me._cdPessoaUsuaria <> Value Then

                Me._cdPessoaUsuaria = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Date inequality compares the full value down to the tick. A value that differs only in time
    ''' of day still counts as a change.
    ''' </summary>
    Public Property DtEmissaoReducaoZ() As Date

        Get

            Return Me._dtEmissaoReducaoZ

        End Get
        Set(ByVal Value As Date)

            If Me._dtEmissaoReducaoZ <> Value Then

                Me._dtEmissaoReducaoZ = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Key field. Nothing for a Date is Date.MinValue, which _consultar and _validar treat as not
    ''' given.
    ''' </summary>
    Public Property DtMovimento() As Date

        Get

            Return Me._dtMovimento

        End Get
        Set(ByVal Value As Date)

            If Me._dtMovimento <> Value Then

                ' When _consultar finds a row, it writes the stored Dt_Movimento here. Afterwards
                ' this holds the database value rather than the one used for the search, and the
                ' setter raises the flag only if the two differ.
                Me._dtMovimento = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' A DBNull column loads as False, the same as an explicit False.
    ''' </summary>
    Public Property IcSincronizado() As Boolean

        Get

            Return Me._icSincronizado

        End Get
        Set(ByVal Value As Boolean)

            If Me._icSincronizado <> Value Then

                Me._icSincronizado = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Not a key part and not validated. A stored DBNull loads as 0, and _validar accepts 0 for
    ''' this field.
    ''' </summary>
    Public Property NoContadorReinicioDeOperacao() As Integer

        Get

            Return Me._noContadorReinicioDeOperacao

        End Get
        Set(ByVal Value As Integer)

            If Me._noContadorReinicioDeOperacao <> Value Then

                Me._noContadorReinicioDeOperacao = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' NoCupomFiscalFinal is not checked against NoCupomFiscalInicial anywhere in this class. Any
    ''' two integers, including 0, pass _validar.
    ''' </summary>
    Public Property NoCupomFiscalFinal() As Integer

        Get

            Return Me._noCupomFiscalFinal

        End Get
        Set(ByVal Value As Integer)

            If Me._noCupomFiscalFinal <> Value Then

                Me._noCupomFiscalFinal = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Loaded from No_CupomFiscalInicial. Like the final number, it is tracked, copied and
    ''' compared.
    ''' </summary>
    Public Property NoCupomFiscalInicial() As Integer

        Get

            Return Me._noCupomFiscalInicial

        End Get
        Set(ByVal Value As Integer)

            If Me._noCupomFiscalInicial <> Value Then

                Me._noCupomFiscalInicial = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Key field held in a Byte, so printer numbers run from 0 to 255. 0 is treated as not given by
    ''' _consultar and _validar.
    ''' </summary>
    Public Property NoImpressora() As Byte

        Get

            Return Me._noImpressora

        End Get
        Set(ByVal Value As Byte)

            If Me._noImpressora <> Value Then

                Me._noImpressora = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property NoOrdemUsuario() As Integer

        Get

            Return Me._noOrdemUsuario

        End Get
        Set(ByVal Value As Integer)

            If Me._noOrdemUsuario <> Value Then

                Me._noOrdemUsuario = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' The only field outside the key that _validar requires. A value of 0, including a DBNull
    ''' loaded as 0, is reported as Obrigatório on both insert and update.
    ''' </summary>
    Public Property QtContOperacoes() As Integer

        Get

            Return Me._qtContOperacoes

        End Get
        Set(ByVal Value As Integer)

            If Me._qtContOperacoes <> Value Then

                Me._qtContOperacoes = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Key field. _consultar refuses to run while it is 0.
    ''' </summary>
    Public Property QtContReducoes() As Integer

        Get

            Return Me._qtContReducoes

        End Get
        Set(ByVal Value As Integer)

            ' _consultar needs this to be nonzero, but _validar's list of required fields does not
            ' include it. An insert with 0 here therefore passes validation.
            If Me._qtContReducoes <> Value Then

                Me._qtContReducoes = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' The setter only compares and stores, so any Byte value is kept as given. The range check
    ''' that matters happens in _consultar, where the reader's Object is converted to Byte at run
    ''' time and a stored value outside 0 to 255 throws there.
    ''' </summary>
    Public Property TpT01() As Byte

        Get

            Return Me._tpT01

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT01 <> Value Then

                Me._tpT01 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' TpT02 through TpT20 repeat TpT01. Each has a matching Tp_Tnn column in _consultar and a
    ''' comparison in _objetoEIgual.
    ''' </summary>
    Public Property TpT02() As Byte

        Get

            Return Me._tpT02

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT02 <> Value Then

                Me._tpT02 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT03() As Byte

        Get

            Return Me._tpT03

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT03 <> Value Then

                Me._tpT03 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT04() As Byte

        Get

            Return Me._tpT04

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT04 <> Value Then

                Me._tpT04 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT05() As Byte

        Get

            Return Me._tpT05

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT05 <> Value Then

                Me._tpT05 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT06() As Byte

        Get

            Return Me._tpT06

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT06 <> Value Then

                Me._tpT06 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT07() As Byte

        Get

            Return Me._tpT07

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT07 <> Value Then

                Me._tpT07 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT08() As Byte

        Get

            Return Me._tpT08

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT08 <> Value Then

                Me._tpT08 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT09() As Byte

        Get

            Return Me._tpT09

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT09 <> Value Then

                Me._tpT09 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT10() As Byte

        Get

            Return Me._tpT10

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT10 <> Value Then

                Me._tpT10 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT11() As Byte

        Get

            Return Me._tpT11

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT11 <> Value Then

                Me._tpT11 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT12() As Byte

        Get

            Return Me._tpT12

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT12 <> Value Then

                Me._tpT12 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT13() As Byte

        Get

            Return Me._tpT13

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT13 <> Value Then

                Me._tpT13 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT14() As Byte

        Get

            Return Me._tpT14

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT14 <> Value Then

                Me._tpT14 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT15() As Byte

        Get

            Return Me._tpT15

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT15 <> Value Then

                Me._tpT15 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT16() As Byte

        Get

            Return Me._tpT16

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT16 <> Value Then

                Me._tpT16 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT17() As Byte

        Get

            Return Me._tpT17

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT17 <> Value Then

                Me._tpT17 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT18() As Byte

        Get

            Return Me._tpT18

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT18 <> Value Then

                Me._tpT18 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT19() As Byte

        Get

            Return Me._tpT19

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT19 <> Value Then

                Me._tpT19 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property TpT20() As Byte

        Get

            Return Me._tpT20

        End Get
        Set(ByVal Value As Byte)

            If Me._tpT20 <> Value Then

                Me._tpT20 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Day-level total outside the slot set. Like the slot totals, it is tracked, copied and
    ''' compared, and it is not validated.
    ''' </summary>
    Public Property VlAcrescimos() As Decimal

        Get

            Return Me._vlAcrescimos

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlAcrescimos <> Value Then

                Me._vlAcrescimos = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlCancelamentos() As Decimal

        Get

            Return Me._vlCancelamentos

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlCancelamentos <> Value Then

                Me._vlCancelamentos = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlDescontos() As Decimal

        Get

            Return Me._vlDescontos

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlDescontos <> Value Then

                Me._vlDescontos = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlGTotalFinal() As Decimal

        Get

            Return Me._vlGTotalFinal

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlGTotalFinal <> Value Then

                Me._vlGTotalFinal = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlGTotalInicial() As Decimal

        Get

            Return Me._vlGTotalInicial

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlGTotalInicial <> Value Then

                Me._vlGTotalInicial = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlIsentas() As Decimal

        Get

            Return Me._vlIsentas

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlIsentas <> Value Then

                Me._vlIsentas = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlNaoIncidencia() As Decimal

        Get

            Return Me._vlNaoIncidencia

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlNaoIncidencia <> Value Then

                Me._vlNaoIncidencia = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlServicos() As Decimal

        Get

            Return Me._vlServicos

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlServicos <> Value Then

                Me._vlServicos = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlSubTrib() As Decimal

        Get

            Return Me._vlSubTrib

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlSubTrib <> Value Then

                Me._vlSubTrib = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Total for slot 1, read from Vl_T01. Together with AlT01 and TpT01 it makes up one slot. This
    ''' class does not check that the three agree, so a nonzero total with a zero rate is stored as
    ''' given.
    ''' </summary>
    Public Property VlT01() As Decimal

        Get

            Return Me._vlT01

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT01 <> Value Then

                Me._vlT01 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT02() As Decimal

        Get

            Return Me._vlT02

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT02 <> Value Then

                Me._vlT02 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT03() As Decimal

        Get

            Return Me._vlT03

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT03 <> Value Then

                Me._vlT03 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT04() As Decimal

        Get

            Return Me._vlT04

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT04 <> Value Then

                Me._vlT04 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT05() As Decimal

        Get

            Return Me._vlT05

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT05 <> Value Then

                Me._vlT05 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT06() As Decimal

        Get

            Return Me._vlT06

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT06 <> Value Then

                Me._vlT06 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT07() As Decimal

        Get

            Return Me._vlT07

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT07 <> Value Then

                Me._vlT07 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT08() As Decimal

        Get

            Return Me._vlT08

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT08 <> Value Then

                Me._vlT08 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT09() As Decimal

        Get

            Return Me._vlT09

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT09 <> Value Then

                Me._vlT09 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT10() As Decimal

        Get

            Return Me._vlT10

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT10 <> Value Then

                Me._vlT10 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT11() As Decimal

        Get

            Return Me._vlT11

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT11 <> Value Then

                Me._vlT11 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT12() As Decimal

        Get

            Return Me._vlT12

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT12 <> Value Then

                Me._vlT12 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT13() As Decimal

        Get

            Return Me._vlT13

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT13 <> Value Then

                Me._vlT13 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT14() As Decimal

        Get

            Return Me._vlT14

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT14 <> Value Then

                Me._vlT14 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT15() As Decimal

        Get

            Return Me._vlT15

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT15 <> Value Then

                Me._vlT15 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT16() As Decimal

        Get

            Return Me._vlT16

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT16 <> Value Then

                Me._vlT16 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT17() As Decimal

        Get

            Return Me._vlT17

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT17 <> Value Then

                Me._vlT17 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT18() As Decimal

        Get

            Return Me._vlT18

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT18 <> Value Then

                Me._vlT18 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT19() As Decimal

        Get

            Return Me._vlT19

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT19 <> Value Then

                Me._vlT19 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property VlT20() As Decimal

        Get

            Return Me._vlT20

        End Get
        Set(ByVal Value As Decimal)

            If Me._vlT20 <> Value Then

                Me._vlT20 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' This setter uses Visual Basic string comparison, in which Nothing and String.Empty are
    ''' equal. Assigning String.Empty over Nothing, or the reverse, is not a change: the field keeps
    ''' its old value and the flag stays down. A freshly constructed object starts its descriptions
    ''' as Nothing, and they still hold Nothing after being set to String.Empty.
    ''' </summary>
    Public Property DsT01() As String

        Get

            Return Me._dsT01

        End Get
        Set(ByVal Value As String)

            If Me._dsT01 <> Value Then

                Me._dsT01 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Follows the same Nothing-versus-empty rule as DsT01. Neither _clonarObjeto nor _objetoEIgual
    ''' includes the descriptions, so only this setter's flag records a change to them.
    ''' </summary>
    Public Property DsT02() As String

        Get

            Return Me._dsT02

        End Get
        Set(ByVal Value As String)

            If Me._dsT02 <> Value Then

                Me._dsT02 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT03() As String

        Get

            Return Me._dsT03

        End Get
        Set(ByVal Value As String)

            If Me._dsT03 <> Value Then

                Me._dsT03 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT04() As String

        Get

            Return Me._dsT04

        End Get
        Set(ByVal Value As String)

            If Me._dsT04 <> Value Then

                Me._dsT04 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT05() As String

        Get

            Return Me._dsT05

        End Get
        Set(ByVal Value As String)

            If Me._dsT05 <> Value Then

                Me._dsT05 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT06() As String

        Get

            Return Me._dsT06

        End Get
        Set(ByVal Value As String)

            If Me._dsT06 <> Value Then

                Me._dsT06 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT07() As String

        Get

            Return Me._dsT07

        End Get
        Set(ByVal Value As String)

            If Me._dsT07 <> Value Then

                Me._dsT07 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT08() As String

        Get

            Return Me._dsT08

        End Get
        Set(ByVal Value As String)

            If Me._dsT08 <> Value Then

                Me._dsT08 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT09() As String

        Get

            Return Me._dsT09

        End Get
        Set(ByVal Value As String)

            If Me._dsT09 <> Value Then

                Me._dsT09 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT10() As String

        Get

            Return Me._dsT10

        End Get
        Set(ByVal Value As String)

            If Me._dsT10 <> Value Then

                Me._dsT10 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Follows DsT10 directly, because no DsT11 property exists.
    ''' </summary>
    Public Property DsT12() As String

        Get

            Return Me._dsT12

        End Get
        Set(ByVal Value As String)

            If Me._dsT12 <> Value Then

                Me._dsT12 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT13() As String

        Get

            Return Me._dsT13

        End Get
        Set(ByVal Value As String)

            If Me._dsT13 <> Value Then

                Me._dsT13 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Follows DsT13 directly, because no DsT14 property exists.
    ''' </summary>
    Public Property DsT15() As String

        Get

            Return Me._dsT15

        End Get
        Set(ByVal Value As String)

            If Me._dsT15 <> Value Then

                Me._dsT15 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT16() As String

        Get

            Return Me._dsT16

        End Get
        Set(ByVal Value As String)

            If Me._dsT16 <> Value Then

                Me._dsT16 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT17() As String

        Get

            Return Me._dsT17

        End Get
        Set(ByVal Value As String)

            If Me._dsT17 <> Value Then

                Me._dsT17 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT18() As String

        Get

            Return Me._dsT18

        End Get
        Set(ByVal Value As String)

            If Me._dsT18 <> Value Then

                Me._dsT18 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    Public Property DsT19() As String

        Get

            Return Me._dsT19

        End Get
        Set(ByVal Value As String)

            If Me._dsT19 <> Value Then

                Me._dsT19 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Last description property. It is loaded from Ds_T20 and reset to String.Empty by Limpar.
    ''' </summary>
    Public Property DsT20() As String

        Get

            Return Me._dsT20

        End Get
        Set(ByVal Value As String)

            If Me._dsT20 <> Value Then

                Me._dsT20 = Value
                Me._icFoiAtualizado = True

            End If

        End Set
    End Property
    ''' <summary>
    ''' Plain setter with no change tracking. Loading or copying the checksum never makes the object
    ''' look edited.
    ''' </summary>
    Public Property NoCheckSum() As Integer

        Get

            Return Me._noCheckSum

        End Get
        Set(ByVal Value As Integer)

            Me._noCheckSum = Value

        End Set
    End Property
    ''' <summary>
    ''' Not tracked, so switching the edit mode does not mark the object dirty.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao

        Get

            Return Me._noEdicaoObjeto

        End Get
        Set(ByVal Value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)

            Me._noEdicaoObjeto = Value

        End Set
    End Property
    ''' <summary>
    ''' Not tracked. While True, _validar skips all of its checks.
    ''' </summary>
    Public Property IcSincronizando() As Boolean

        Get

            Return Me._icSincronizando

        End Get
        Set(ByVal Value As Boolean)

            Me._icSincronizando = Value

        End Set
    End Property
    ''' <summary>
    ''' Read-only here. DefinirBDados swaps the connection.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get

            Return Me._BDados

        End Get
    End Property

#End Region

#Region " MÉTODOS "

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters. Numbers become 0, the flag False, dates
    ''' Date.MinValue and descriptions String.Empty. The dirty flag, edit mode, IcSincronizando and
    ''' connection are left untouched, so a cleared object may still report FoiAtualizado True. The
    ''' key fields become "not given", so _consultar throws until they are set again.
    ''' </summary>
    Public Sub Limpar()

        ' Nothing for a Decimal field is 0, so each rate ends at 0. That is the same value a
        ' DBNull column produces in _consultar.
        Me._alT01 = Nothing
        Me._alT02 = Nothing
        Me._alT03 = Nothing
        Me._alT04 = Nothing
        Me._alT05 = Nothing
        Me._alT06 = Nothing
        Me._alT07 = Nothing
        Me._alT08 = Nothing
        Me._alT09 = Nothing
        Me._alT10 = Nothing
        Me._alT11 = Nothing
        Me._alT12 = Nothing
        Me._alT13 = Nothing
        Me._alT14 = Nothing
        Me._alT15 = Nothing
        Me._alT16 = Nothing
        Me._alT17 = Nothing
        Me._alT18 = Nothing
        Me._alT19 = Nothing
        Me._alT20 = Nothing
        ' From here the key parts become 0 or Date.MinValue. After this, _validar would report
        ' CdPessoaUsuaria, DtMovimento and NoImpressora as Obrigatório, and QtContOperacoes as
        ' well once it is cleared below.
        Me._cdPessoaUsuaria = Nothing
        Me._dtEmissaoReducaoZ = Nothing
        Me._dtMovimento = Nothing
        ' Nothing for a Boolean is False.
        Me._icSincronizado = Nothing
        ' The checksum is cleared here. A later call in Alterar mode makes _validar compare the
        ' stored checksum with 0.
        Me._noCheckSum = Nothing
        Me._noContadorReinicioDeOperacao = Nothing
        Me._noCupomFiscalFinal = Nothing
        Me._noCupomFiscalInicial = Nothing
        ' Nothing for a Byte is 0, which the key checks read as "not given".
        Me._noImpressora = Nothing
        Me._noOrdemUsuario = Nothing
        Me._qtContOperacoes = Nothing
        Me._qtContReducoes = Nothing
        Me._tpT01 = Nothing
        Me._tpT02 = Nothing
        Me._tpT03 = Nothing
        Me._tpT04 = Nothing
        Me._tpT05 = Nothing
        Me._tpT06 = Nothing
        Me._tpT07 = Nothing
        Me._tpT08 = Nothing
        Me._tpT09 = Nothing
        Me._tpT10 = Nothing
        Me._tpT11 = Nothing
        Me._tpT12 = Nothing
        Me._tpT13 = Nothing
        Me._tpT14 = Nothing
        Me._tpT15 = Nothing
        Me._tpT16 = Nothing
        Me._tpT17 = Nothing
        Me._tpT18 = Nothing
        Me._tpT19 = Nothing
        Me._tpT20 = Nothing
        Me._vlAcrescimos = Nothing
        Me._vlCancelamentos = Nothing
        Me._vlDescontos = Nothing
        Me._vlGTotalFinal = Nothing
        Me._vlGTotalInicial = Nothing
        Me._vlIsentas = Nothing
        Me._vlNaoIncidencia = Nothing
        Me._vlServicos = Nothing
        Me._vlSubTrib = Nothing
        Me._vlT01 = Nothing
        Me._vlT02 = Nothing
        Me._vlT03 = Nothing
        Me._vlT04 = Nothing
        Me._vlT05 = Nothing
        Me._vlT06 = Nothing
        Me._vlT07 = Nothing
        Me._vlT08 = Nothing
        Me._vlT09 = Nothing
        Me._vlT10 = Nothing
        Me._vlT11 = Nothing
        Me._vlT12 = Nothing
        Me._vlT13 = Nothing
        Me._vlT14 = Nothing
        Me._vlT15 = Nothing
        Me._vlT16 = Nothing
        Me._vlT17 = Nothing
        Me._vlT18 = Nothing
        Me._vlT19 = Nothing
        Me._vlT20 = Nothing
        ' Descriptions become String.Empty, not Nothing. Assigning Nothing through a DsTnn setter
        ' afterwards is no change under the string rule, so the field stays String.Empty.
        Me._dsT01 = String.Empty
        Me._dsT02 = String.Empty
        Me._dsT03 = String.Empty
        Me._dsT04 = String.Empty
        Me._dsT05 = String.Empty
        Me._dsT06 = String.Empty
        Me._dsT07 = String.Empty
        Me._dsT08 = String.Empty
        Me._dsT09 = String.Empty
        Me._dsT10 = String.Empty
        ' Cleared in the same set as declared. Slots 11 and 14 have no description to clear.
        Me._dsT12 = String.Empty
        Me._dsT13 = String.Empty
        Me._dsT15 = String.Empty
        Me._dsT16 = String.Empty
        Me._dsT17 = String.Empty
        Me._dsT18 = String.Empty
        Me._dsT19 = String.Empty
        Me._dsT20 = String.Empty
        Me._noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' completed _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean

        ' Reads the field without side effects. Neither _salvar nor _alterar calls it. _alterar
        ' decides whether to write by comparing against the stored row instead.
        Return _icFoiAtualizado

    End Function

    ''' <summary>
    ''' Replaces the stored connection reference. The previous one is neither closed nor disposed
    ''' here.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        ' Only this object's reference is replaced. A copy already made by _clonarObjeto keeps the
        ' connection it received at construction.
        Me._BDados = BDados

    End Sub

    ''' <summary>
    ''' Loads the row for the current key into this object. CdPessoaUsuaria, DtMovimento,
    ''' NoImpressora and QtContReducoes must all hold non-default values. Otherwise a plain
    ''' Exception is thrown before any database access. Comparing with Nothing means comparing with
    ''' 0 or Date.MinValue, so a user code or printer number of 0 can never be loaded.
    ''' </summary>
    Friend Sub _consultar()

		' The accepted case is the empty Then branch. Only the Else branch acts.
		If CdPessoaUsuaria <> Nothing AndAlso DtMovimento <> Nothing AndAlso NoImpressora <> Nothing AndAlso QtContReducoes <> 0 Then

		Else

            ' This is a plain System.Exception, not ErroValidacaoException, so a caller that
            ' catches only validation errors will not catch it.
            Throw New System.Exception("Erro na consulta da MapaResumoECF, não foi informado o código para pesquisa")

        End If

        ' The data-access object is obtained from FabricaDeDados for this call only. No field of
        ' this class keeps it between calls.
        Dim dtoMapaResumoECF As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained. If
        ' the data call itself throws, there is nothing to close.
        Dim dr As Data.Common.DbDataReader = Nothing

        Try

            ' Only the first row the reader returns is used.
            dr = dtoMapaResumoECF._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.DtMovimento, Me.NoImpressora, Me.QtContReducoes)

            ' When no row matches, every property keeps its current value, including the key used
            ' for the search, and no error is raised. The caller cannot tell "not found" from
            ' "found and identical" by looking at the object.
            If dr.Read Then

                ' Each column goes through its property setter, so the dirty flag rises whenever a
                ' loaded value differs and is reset after the last column. DBNull maps to Nothing,
                ' which is 0, False or Date.MinValue, and to String.Empty for descriptions. Values
                ' are converted implicitly from Object, so a column whose content does not fit the
                ' property throws here.
                If Not dr.Item("Al_T01") Is DBNull.Value Then Me.AlT01 = dr.Item("Al_T01") Else Me.AlT01 = Nothing
                If Not dr.Item("Al_T02") Is DBNull.Value Then Me.AlT02 = dr.Item("Al_T02") Else Me.AlT02 = Nothing
                If Not dr.Item("Al_T03") Is DBNull.Value Then Me.AlT03 = dr.Item("Al_T03") Else Me.AlT03 = Nothing
                If Not dr.Item("Al_T04") Is DBNull.Value Then Me.AlT04 = dr.Item("Al_T04") Else Me.AlT04 = Nothing
                If Not dr.Item("Al_T05") Is DBNull.Value Then Me.AlT05 = dr.Item("Al_T05") Else Me.AlT05 = Nothing
                If Not dr.Item("Al_T06") Is DBNull.Value Then Me.AlT06 = dr.Item("Al_T06") Else Me.AlT06 = Nothing
                If Not dr.Item("Al_T07") Is DBNull.Value Then Me.AlT07 = dr.Item("Al_T07") Else Me.AlT07 = Nothing
                If Not dr.Item("Al_T08") Is DBNull.Value Then Me.AlT08 = dr.Item("Al_T08") Else Me.AlT08 = Nothing
                If Not dr.Item("Al_T09") Is DBNull.Value Then Me.AlT09 = dr.Item("Al_T09") Else Me.AlT09 = Nothing
                If Not dr.Item("Al_T10") Is DBNull.Value Then Me.AlT10 = dr.Item("Al_T10") Else Me.AlT10 = Nothing
                If Not dr.Item("Al_T11") Is DBNull.Value Then Me.AlT11 = dr.Item("Al_T11") Else Me.AlT11 = Nothing
                If Not dr.Item("Al_T12") Is DBNull.Value Then Me.AlT12 = dr.Item("Al_T12") Else Me.AlT12 = Nothing
                If Not dr.Item("Al_T13") Is DBNull.Value Then Me.AlT13 = dr.Item("Al_T13") Else Me.AlT13 = Nothing
                If Not dr.Item("Al_T14") Is DBNull.Value Then Me.AlT14 = dr.Item("Al_T14") Else Me.AlT14 = Nothing
                If Not dr.Item("Al_T15") Is DBNull.Value Then Me.AlT15 = dr.Item("Al_T15") Else Me.AlT15 = Nothing
                If Not dr.Item("Al_T16") Is DBNull.Value Then Me.AlT16 = dr.Item("Al_T16") Else Me.AlT16 = Nothing
                If Not dr.Item("Al_T17") Is DBNull.Value Then Me.AlT17 = dr.Item("Al_T17") Else Me.AlT17 = Nothing
                If Not dr.Item("Al_T18") Is DBNull.Value Then Me.AlT18 = dr.Item("Al_T18") Else Me.AlT18 = Nothing
                If Not dr.Item("Al_T19") Is DBNull.Value Then Me.AlT19 = dr.Item("Al_T19") Else Me.AlT19 = Nothing
                If Not dr.Item("Al_T20") Is DBNull.Value Then Me.AlT20 = dr.Item("Al_T20") Else Me.AlT20 = Nothing
                ' The key is overwritten with the stored value. When the stored value equals the
                ' searched one, the setter does nothing. A DBNull here would set it to 0.
                If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria") Else Me.CdPessoaUsuaria = Nothing
                If Not dr.Item("Dt_EmissaoReducaoZ") Is DBNull.Value Then Me.DtEmissaoReducaoZ = dr.Item("Dt_EmissaoReducaoZ") Else Me.DtEmissaoReducaoZ = Nothing
                If Not dr.Item("Dt_Movimento") Is DBNull.Value Then Me.DtMovimento = dr.Item("Dt_Movimento") Else Me.DtMovimento = Nothing
                ' The reader's Object is converted to Boolean at run time. A numeric column gives
                ' True for any nonzero value.
                If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = dr.Item("Ic_Sincronizado") Else Me.IcSincronizado = Nothing
                ' NoCheckSum is untracked, so loading it never touches the dirty flag. It is
                ' written again from No_CheckSum at the end of this block, and that later
                ' assignment is the one kept.
                If Not dr.Item("No_Checksum") Is DBNull.Value Then Me.NoCheckSum = dr.Item("No_Checksum") Else Me.NoCheckSum = Nothing
                If Not dr.Item("No_ContadorReinicioDeOperacao") Is DBNull.Value Then Me.NoContadorReinicioDeOperacao = dr.Item("No_ContadorReinicioDeOperacao") Else Me.NoContadorReinicioDeOperacao = Nothing
                If Not dr.Item("No_CupomFiscalFinal") Is DBNull.Value Then Me.NoCupomFiscalFinal = dr.Item("No_CupomFiscalFinal") Else Me.NoCupomFiscalFinal = Nothing
                If Not dr.Item("No_CupomFiscalInicial") Is DBNull.Value Then Me.NoCupomFiscalInicial = dr.Item("No_CupomFiscalInicial") Else Me.NoCupomFiscalInicial = Nothing
                ' Converted to Byte at run time. A stored number outside 0 to 255 throws
                ' OverflowException, leaving the earlier columns already assigned and the dirty
                ' flag as they left it.
                If Not dr.Item("No_Impressora") Is DBNull.Value Then Me.NoImpressora = dr.Item("No_Impressora") Else Me.NoImpressora = Nothing
                If Not dr.Item("No_OrdemUsuario") Is DBNull.Value Then Me.NoOrdemUsuario = dr.Item("No_OrdemUsuario") Else Me.NoOrdemUsuario = Nothing
                If Not dr.Item("Qt_ContOperacoes") Is DBNull.Value Then Me.QtContOperacoes = dr.Item("Qt_ContOperacoes") Else Me.QtContOperacoes = Nothing
                If Not dr.Item("Qt_ContReducoes") Is DBNull.Value Then Me.QtContReducoes = dr.Item("Qt_ContReducoes") Else Me.QtContReducoes = Nothing
                ' The type bytes go through the same run-time Byte conversion as NoImpressora,
                ' with the same OverflowException for values outside 0 to 255.
                If Not dr.Item("Tp_T01") Is DBNull.Value Then Me.TpT01 = dr.Item("Tp_T01") Else Me.TpT01 = Nothing
                If Not dr.Item("Tp_T02") Is DBNull.Value Then Me.TpT02 = dr.Item("Tp_T02") Else Me.TpT02 = Nothing
                If Not dr.Item("Tp_T03") Is DBNull.Value Then Me.TpT03 = dr.Item("Tp_T03") Else Me.TpT03 = Nothing
                If Not dr.Item("Tp_T04") Is DBNull.Value Then Me.TpT04 = dr.Item("Tp_T04") Else Me.TpT04 = Nothing
                If Not dr.Item("Tp_T05") Is DBNull.Value Then Me.TpT05 = dr.Item("Tp_T05") Else Me.TpT05 = Nothing
                If Not dr.Item("Tp_T06") Is DBNull.Value Then Me.TpT06 = dr.Item("Tp_T06") Else Me.TpT06 = Nothing
                If Not dr.Item("Tp_T07") Is DBNull.Value Then Me.TpT07 = dr.Item("Tp_T07") Else Me.TpT07 = Nothing
                If Not dr.Item("Tp_T08") Is DBNull.Value Then Me.TpT08 = dr.Item("Tp_T08") Else Me.TpT08 = Nothing
                If Not dr.Item("Tp_T09") Is DBNull.Value Then Me.TpT09 = dr.Item("Tp_T09") Else Me.TpT09 = Nothing
                If Not dr.Item("Tp_T10") Is DBNull.Value Then Me.TpT10 = dr.Item("Tp_T10") Else Me.TpT10 = Nothing
                If Not dr.Item("Tp_T11") Is DBNull.Value Then Me.TpT11 = dr.Item("Tp_T11") Else Me.TpT11 = Nothing
                If Not dr.Item("Tp_T12") Is DBNull.Value Then Me.TpT12 = dr.Item("Tp_T12") Else Me.TpT12 = Nothing
                If Not dr.Item("Tp_T13") Is DBNull.Value Then Me.TpT13 = dr.Item("Tp_T13") Else Me.TpT13 = Nothing
                If Not dr.Item("Tp_T14") Is DBNull.Value Then Me.TpT14 = dr.Item("Tp_T14") Else Me.TpT14 = Nothing
                If Not dr.Item("Tp_T15") Is DBNull.Value Then Me.TpT15 = dr.Item("Tp_T15") Else Me.TpT15 = Nothing
                If Not dr.Item("Tp_T16") Is DBNull.Value Then Me.TpT16 = dr.Item("Tp_T16") Else Me.TpT16 = Nothing
                If Not dr.Item("Tp_T17") Is DBNull.Value Then Me.TpT17 = dr.Item("Tp_T17") Else Me.TpT17 = Nothing
                If Not dr.Item("Tp_T18") Is DBNull.Value Then Me.TpT18 = dr.Item("Tp_T18") Else Me.TpT18 = Nothing
                If Not dr.Item("Tp_T19") Is DBNull.Value Then Me.TpT19 = dr.Item("Tp_T19") Else Me.TpT19 = Nothing
                If Not dr.Item("Tp_T20") Is DBNull.Value Then Me.TpT20 = dr.Item("Tp_T20") Else Me.TpT20 = Nothing
                ' These totals outside the slot set follow the same DBNull-to-0 rule as the slot
                ' totals below.
                If Not dr.Item("Vl_Acrescimos") Is DBNull.Value Then Me.VlAcrescimos = dr.Item("Vl_Acrescimos") Else Me.VlAcrescimos = Nothing
                If Not dr.Item("Vl_Cancelamentos") Is DBNull.Value Then Me.VlCancelamentos = dr.Item("Vl_Cancelamentos") Else Me.VlCancelamentos = Nothing
                If Not dr.Item("Vl_Descontos") Is DBNull.Value Then Me.VlDescontos = dr.Item("Vl_Descontos") Else Me.VlDescontos = Nothing
                If Not dr.Item("Vl_GTotalFinal") Is DBNull.Value Then Me.VlGTotalFinal = dr.Item("Vl_GTotalFinal") Else Me.VlGTotalFinal = Nothing
                If Not dr.Item("Vl_GTotalInicial") Is DBNull.Value Then Me.VlGTotalInicial = dr.Item("Vl_GTotalInicial") Else Me.VlGTotalInicial = Nothing
                If Not dr.Item("Vl_Isentas") Is DBNull.Value Then Me.VlIsentas = dr.Item("Vl_Isentas") Else Me.VlIsentas = Nothing
                If Not dr.Item("Vl_NaoIncidencia") Is DBNull.Value Then Me.VlNaoIncidencia = dr.Item("Vl_NaoIncidencia") Else Me.VlNaoIncidencia = Nothing
                If Not dr.Item("Vl_Servicos") Is DBNull.Value Then Me.VlServicos = dr.Item("Vl_Servicos") Else Me.VlServicos = Nothing
                If Not dr.Item("Vl_SubTrib") Is DBNull.Value Then Me.VlSubTrib = dr.Item("Vl_SubTrib") Else Me.VlSubTrib = Nothing
                If Not dr.Item("Vl_T01") Is DBNull.Value Then Me.VlT01 = dr.Item("Vl_T01") Else Me.VlT01 = Nothing
                If Not dr.Item("Vl_T02") Is DBNull.Value Then Me.VlT02 = dr.Item("Vl_T02") Else Me.VlT02 = Nothing
                If Not dr.Item("Vl_T03") Is DBNull.Value Then Me.VlT03 = dr.Item("Vl_T03") Else Me.VlT03 = Nothing
                If Not dr.Item("Vl_T04") Is DBNull.Value Then Me.VlT04 = dr.Item("Vl_T04") Else Me.VlT04 = Nothing
                If Not dr.Item("Vl_T05") Is DBNull.Value Then Me.VlT05 = dr.Item("Vl_T05") Else Me.VlT05 = Nothing
                If Not dr.Item("Vl_T06") Is DBNull.Value Then Me.VlT06 = dr.Item("Vl_T06") Else Me.VlT06 = Nothing
                If Not dr.Item("Vl_T07") Is DBNull.Value Then Me.VlT07 = dr.Item("Vl_T07") Else Me.VlT07 = Nothing
                If Not dr.Item("Vl_T08") Is DBNull.Value Then Me.VlT08 = dr.Item("Vl_T08") Else Me.VlT08 = Nothing
                If Not dr.Item("Vl_T09") Is DBNull.Value Then Me.VlT09 = dr.Item("Vl_T09") Else Me.VlT09 = Nothing
                If Not dr.Item("Vl_T10") Is DBNull.Value Then Me.VlT10 = dr.Item("Vl_T10") Else Me.VlT10 = Nothing
                If Not dr.Item("Vl_T11") Is DBNull.Value Then Me.VlT11 = dr.Item("Vl_T11") Else Me.VlT11 = Nothing
                If Not dr.Item("Vl_T12") Is DBNull.Value Then Me.VlT12 = dr.Item("Vl_T12") Else Me.VlT12 = Nothing
                If Not dr.Item("Vl_T13") Is DBNull.Value Then Me.VlT13 = dr.Item("Vl_T13") Else Me.VlT13 = Nothing
                If Not dr.Item("Vl_T14") Is DBNull.Value Then Me.VlT14 = dr.Item("Vl_T14") Else Me.VlT14 = Nothing
                If Not dr.Item("Vl_T15") Is DBNull.Value Then Me.VlT15 = dr.Item("Vl_T15") Else Me.VlT15 = Nothing
                If Not dr.Item("Vl_T16") Is DBNull.Value Then Me.VlT16 = dr.Item("Vl_T16") Else Me.VlT16 = Nothing
                If Not dr.Item("Vl_T17") Is DBNull.Value Then Me.VlT17 = dr.Item("Vl_T17") Else Me.VlT17 = Nothing
                If Not dr.Item("Vl_T18") Is DBNull.Value Then Me.VlT18 = dr.Item("Vl_T18") Else Me.VlT18 = Nothing
                If Not dr.Item("Vl_T19") Is DBNull.Value Then Me.VlT19 = dr.Item("Vl_T19") Else Me.VlT19 = Nothing
                If Not dr.Item("Vl_T20") Is DBNull.Value Then Me.VlT20 = dr.Item("Vl_T20") Else Me.VlT20 = Nothing
                ' Under the string setter rule, String.Empty assigned over a field that is still
                ' Nothing leaves it Nothing.
                If Not dr.Item("Ds_T01") Is DBNull.Value Then Me.DsT01 = dr.Item("Ds_T01") Else Me.DsT01 = String.Empty
                If Not dr.Item("Ds_T02") Is DBNull.Value Then Me.DsT02 = dr.Item("Ds_T02") Else Me.DsT02 = String.Empty
                If Not dr.Item("Ds_T03") Is DBNull.Value Then Me.DsT03 = dr.Item("Ds_T03") Else Me.DsT03 = String.Empty
                If Not dr.Item("Ds_T04") Is DBNull.Value Then Me.DsT04 = dr.Item("Ds_T04") Else Me.DsT04 = String.Empty
                If Not dr.Item("Ds_T05") Is DBNull.Value Then Me.DsT05 = dr.Item("Ds_T05") Else Me.DsT05 = String.Empty
                If Not dr.Item("Ds_T06") Is DBNull.Value Then Me.DsT06 = dr.Item("Ds_T06") Else Me.DsT06 = String.Empty
                If Not dr.Item("Ds_T07") Is DBNull.Value Then Me.DsT07 = dr.Item("Ds_T07") Else Me.DsT07 = String.Empty
                If Not dr.Item("Ds_T08") Is DBNull.Value Then Me.DsT08 = dr.Item("Ds_T08") Else Me.DsT08 = String.Empty
                If Not dr.Item("Ds_T09") Is DBNull.Value Then Me.DsT09 = dr.Item("Ds_T09") Else Me.DsT09 = String.Empty
                If Not dr.Item("Ds_T10") Is DBNull.Value Then Me.DsT10 = dr.Item("Ds_T10") Else Me.DsT10 = String.Empty
                ' Ds_T11 is not read, because slot 11 has no description in this class.
                If Not dr.Item("Ds_T12") Is DBNull.Value Then Me.DsT12 = dr.Item("Ds_T12") Else Me.DsT12 = String.Empty
                If Not dr.Item("Ds_T13") Is DBNull.Value Then Me.DsT13 = dr.Item("Ds_T13") Else Me.DsT13 = String.Empty
                ' Ds_T14 is not read either, for the same reason.
                If Not dr.Item("Ds_T15") Is DBNull.Value Then Me.DsT15 = dr.Item("Ds_T15") Else Me.DsT15 = String.Empty
                If Not dr.Item("Ds_T16") Is DBNull.Value Then Me.DsT16 = dr.Item("Ds_T16") Else Me.DsT16 = String.Empty
                If Not dr.Item("Ds_T17") Is DBNull.Value Then Me.DsT17 = dr.Item("Ds_T17") Else Me.DsT17 = String.Empty
                If Not dr.Item("Ds_T18") Is DBNull.Value Then Me.DsT18 = dr.Item("Ds_T18") Else Me.DsT18 = String.Empty
                If Not dr.Item("Ds_T19") Is DBNull.Value Then Me.DsT19 = dr.Item("Ds_T19") Else Me.DsT19 = String.Empty
                If Not dr.Item("Ds_T20") Is DBNull.Value Then Me.DsT20 = dr.Item("Ds_T20") Else Me.DsT20 = String.Empty
                ' Second checksum load, from a column name that differs from No_Checksum above
                ' only in letter case. As the last assignment, it sets the value _validar later
                ' compares.
                If Not dr.Item("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = dr.Item("No_CheckSum") Else Me.NoCheckSum = Nothing

            End If

            ' Runs after a successful read, whether or not a row was found. After an exception
            ' this line is skipped, so the flag keeps whatever the partial load left.
            Me._icFoiAtualizado = False

        Catch ex As Exception

            ' Passes the exception on to the caller. The Finally block below still runs first and
            ' closes the reader.
            Throw ex

        Finally

            ' Runs on success and on failure, so the reader is closed in both cases.
            If dr IsNot Nothing Then dr.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Picks the write by NoEdicaoObjeto. Incluir always inserts and Alterar always updates. Any
    ''' other value asks the data layer whether the key exists, then updates or inserts accordingly.
    ''' On that last path _validar skips the checksum check, because that check is tied to the
    ''' Alterar mode.
    ''' </summary>
    Friend Sub _salvar()

        Try

            ' Incluir goes straight to an insert. No existence check is made here, so a key that
            ' already exists is sent to the data layer's insert as it is.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then

                Me._incluir()

            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

                ' Alterar goes straight to _alterar, which checks the checksum first and then
                ' skips the write if the stored row already matches.
                Me._alterar()

            Else

                ' Reached for any edit mode other than Incluir and Alterar.
                Dim dtoMapaResumoECF As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL
                ' Existence is tested with CdPessoaUsuaria, DtMovimento, NoImpressora and
                ' QtContReducoes.
                If dtoMapaResumoECF._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora, Me.QtContReducoes) Then

                    ' The key was found, so the row is updated in place. _alterar still compares
                    ' with the stored row and may write nothing.
                    Me._alterar()

                Else

                    ' The key was not found, so a new row is inserted after _validar passes.
                    Me._incluir()

                End If

            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Validation runs before the insert. A record that fails it throws ErroValidacaoException, and
    ''' nothing is written.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            ' Obtained before validation but used only if _validar returns without throwing.
            Dim dtoMapaResumoECF As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL
            ' Throws ErroValidacaoException when any required field is 0 or Date.MinValue. When
            ' reached from _salvar, NoEdicaoObjeto is not Alterar, so the checksum check is
            ' skipped.
            Me._validar()
            ' The whole object is passed, so the values it holds at this moment are what the data
            ' layer receives.
            dtoMapaResumoECF._incluir(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Order matters. _validar runs first, so an outdated checksum is refused even when no value
    ''' changed. Only then is the stored row compared, and the update is skipped when nothing
    ''' differs.
    ''' </summary>
    Friend Function _alterar()

        Try

            ' Validation comes first. In Alterar mode a stale checksum or a missing required field
            ' throws before the stored row is read for comparison.
            Me._validar()

            Dim dtoMapaResumoECF As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL

            ' This check costs an extra read of the stored row. If that read finds no row, the
            ' comparison sees this object's own values, and the update is skipped.
            If Not Me._registroFoiAlterado() Then

                ' Returns without writing and without raising anything.
                Exit Function

            End If

            ' Reached only when _objetoEIgual found at least one compared field that differs from
            ' the stored row.
            dtoMapaResumoECF._alterar(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Deletes by key only: no validation, no checksum comparison and no check that the row exists.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim daoMapaResumoECF As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL
            ' Uses the same four key values as _consultar and _existe. Nothing here checks them,
            ' so an unset key is passed on as 0 and Date.MinValue.
            daoMapaResumoECF._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora, Me.QtContReducoes)

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Loads the stored row into a copy, leaving this object's values and dirty flag untouched.
    ''' Then reports whether any compared field differs. The copy carries this object's key, so a
    ''' key with a default value makes the copy's _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The copy carries this object's key and current values, including NoCheckSum. Its
        ' descriptions stay Nothing, because _clonarObjeto does not copy them.
        Dim MapaResumoECFAtual As MapaResumoECFBO = Me._clonarObjeto

        ' Any exception from this load, including the key check at the start of _consultar, passes
        ' straight out to _alterar and on to its caller.
        MapaResumoECFAtual._consultar()

        ' Worked example: a stored VlT03 of 100.00 against this object's VlT03 of 120 makes
        ' _objetoEIgual return False, so this returns True and _alterar writes.
        Return Not Me._objetoEIgual(MapaResumoECFAtual)

    End Function

    ''' <summary>
    ''' The copy shares this object's connection and is filled through the setters, so its own dirty
    ''' flag ends True. Its edit mode and IcSincronizando keep their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As MapaResumoECFBO

        ' The constructor takes the connection ByRef, but the argument here is a read-only
        ' property value, so only the reference is handed over and nothing is written back.
        Dim MapaResumoECF As MapaResumoECFBO = New MapaResumoECFBO(Me.BDados)

        With MapaResumoECF

            ' Copying starts with the rates. DsT01 to DsT20 are not among the copied values, so
            ' the copy keeps them as Nothing.
            .AlT01 = Me.AlT01
            .AlT02 = Me.AlT02
            .AlT03 = Me.AlT03
            .AlT04 = Me.AlT04
            .AlT05 = Me.AlT05
            .AlT06 = Me.AlT06
            .AlT07 = Me.AlT07
            .AlT08 = Me.AlT08
            .AlT09 = Me.AlT09
            .AlT10 = Me.AlT10
            .AlT11 = Me.AlT11
            .AlT12 = Me.AlT12
            .AlT13 = Me.AlT13
            .AlT14 = Me.AlT14
            .AlT15 = Me.AlT15
            .AlT16 = Me.AlT16
            .AlT17 = Me.AlT17
            .AlT18 = Me.AlT18
            .AlT19 = Me.AlT19
            .AlT20 = Me.AlT20
            ' Copying the key is what lets _registroFoiAlterado call _consultar on the copy for
            ' the same row.
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtEmissaoReducaoZ = Me.DtEmissaoReducaoZ
            .DtMovimento = Me.DtMovimento
            .IcSincronizado = Me.IcSincronizado
            ' NoCheckSum is copied through its untracked setter.
            .NoCheckSum = Me.NoCheckSum
            .NoContadorReinicioDeOperacao = Me.NoContadorReinicioDeOperacao
            .NoCupomFiscalFinal = Me.NoCupomFiscalFinal
            .NoCupomFiscalInicial = Me.NoCupomFiscalInicial
            .NoImpressora = Me.NoImpressora
            .NoOrdemUsuario = Me.NoOrdemUsuario
            .QtContOperacoes = Me.QtContOperacoes
            .QtContReducoes = Me.QtContReducoes
            .TpT01 = Me.TpT01
            .TpT02 = Me.TpT02
            .TpT03 = Me.TpT03
            .TpT04 = Me.TpT04
            .TpT05 = Me.TpT05
            .TpT06 = Me.TpT06
            .TpT07 = Me.TpT07
            .TpT08 = Me.TpT08
            .TpT09 = Me.TpT09
            .TpT10 = Me.TpT10
            .TpT11 = Me.TpT11
            .TpT12 = Me.TpT12
            .TpT13 = Me.TpT13
            .TpT14 = Me.TpT14
            .TpT15 = Me.TpT15
            .TpT16 = Me.TpT16
            .TpT17 = Me.TpT17
            .TpT18 = Me.TpT18
            .TpT19 = Me.TpT19
            .TpT20 = Me.TpT20
            .VlAcrescimos = Me.VlAcrescimos
            .VlCancelamentos = Me.VlCancelamentos
            .VlDescontos = Me.VlDescontos
            .VlGTotalFinal = Me.VlGTotalFinal
            .VlGTotalInicial = Me.VlGTotalInicial
            .VlIsentas = Me.VlIsentas
            .VlNaoIncidencia = Me.VlNaoIncidencia
            .VlServicos = Me.VlServicos
            .VlSubTrib = Me.VlSubTrib
            .VlT01 = Me.VlT01
            .VlT02 = Me.VlT02
            .VlT03 = Me.VlT03
            .VlT04 = Me.VlT04
            .VlT05 = Me.VlT05
            .VlT06 = Me.VlT06
            .VlT07 = Me.VlT07
            .VlT08 = Me.VlT08
            .VlT09 = Me.VlT09
            .VlT10 = Me.VlT10
            .VlT11 = Me.VlT11
            .VlT12 = Me.VlT12
            .VlT13 = Me.VlT13
            .VlT14 = Me.VlT14
            .VlT15 = Me.VlT15
            .VlT16 = Me.VlT16
            .VlT17 = Me.VlT17
            .VlT18 = Me.VlT18
            .VlT19 = Me.VlT19
            .VlT20 = Me.VlT20

        End With

        Return MapaResumoECF

    End Function

    ''' <summary>
    ''' Returns False at the first field that differs. NoCheckSum is compared as well, so a stored
    ''' row whose checksum moved counts as altered even if every value matches. Decimal fields
    ''' compare by value, so 7.5 equals 7.50. Dates compare down to the tick.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal MapaResumoECFBO As MapaResumoECFBO) As Boolean

        ' The parameter has the same name as the class. Inside this With block, a leading dot
        ' refers to the argument and Me refers to this object.
        With MapaResumoECFBO

            ' Rates come first, then the scalar fields, then the types and totals, in the same
            ' order as _clonarObjeto. The order only decides which difference is found first, not
            ' the result.
            If .AlT01 <> Me.AlT01 Then Return False
            If .AlT02 <> Me.AlT02 Then Return False
            If .AlT03 <> Me.AlT03 Then Return False
            If .AlT04 <> Me.AlT04 Then Return False
            If .AlT05 <> Me.AlT05 Then Return False
            If .AlT06 <> Me.AlT06 Then Return False
            If .AlT07 <> Me.AlT07 Then Return False
            If .AlT08 <> Me.AlT08 Then Return False
            If .AlT09 <> Me.AlT09 Then Return False
            If .AlT10 <> Me.AlT10 Then Return False
            If .AlT11 <> Me.AlT11 Then Return False
            If .AlT12 <> Me.AlT12 Then Return False
            If .AlT13 <> Me.AlT13 Then Return False
            If .AlT14 <> Me.AlT14 Then Return False
            If .AlT15 <> Me.AlT15 Then Return False
            If .AlT16 <> Me.AlT16 Then Return False
            If .AlT17 <> Me.AlT17 Then Return False
            If .AlT18 <> Me.AlT18 Then Return False
            If .AlT19 <> Me.AlT19 Then Return False
            If .AlT20 <> Me.AlT20 Then Return False
            ' Key fields are compared as well. The copy's key holds what _consultar read from the
            ' row, so a stored key that differs from this object's, for example by time of day in
            ' DtMovimento, counts as a change.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DtEmissaoReducaoZ <> Me.DtEmissaoReducaoZ Then Return False
            If .DtMovimento <> Me.DtMovimento Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoCheckSum <> Me.NoCheckSum Then Return False
            If .NoContadorReinicioDeOperacao <> Me.NoContadorReinicioDeOperacao Then Return False
            If .NoCupomFiscalFinal <> Me.NoCupomFiscalFinal Then Return False
            If .NoCupomFiscalInicial <> Me.NoCupomFiscalInicial Then Return False
            If .NoImpressora <> Me.NoImpressora Then Return False
            If .NoOrdemUsuario <> Me.NoOrdemUsuario Then Return False
            If .QtContOperacoes <> Me.QtContOperacoes Then Return False
            If .QtContReducoes <> Me.QtContReducoes Then Return False
            ' Byte comparison for the type slots. A stored 0 and a DBNull loaded as 0 compare
            ' equal.
            If .TpT01 <> Me.TpT01 Then Return False
            If .TpT02 <> Me.TpT02 Then Return False
            If .TpT03 <> Me.TpT03 Then Return False
            If .TpT04 <> Me.TpT04 Then Return False
            If .TpT05 <> Me.TpT05 Then Return False
            If .TpT06 <> Me.TpT06 Then Return False
            If .TpT07 <> Me.TpT07 Then Return False
            If .TpT08 <> Me.TpT08 Then Return False
            If .TpT09 <> Me.TpT09 Then Return False
            If .TpT10 <> Me.TpT10 Then Return False
            If .TpT11 <> Me.TpT11 Then Return False
            If .TpT12 <> Me.TpT12 Then Return False
            If .TpT13 <> Me.TpT13 Then Return False
            If .TpT14 <> Me.TpT14 Then Return False
            If .TpT15 <> Me.TpT15 Then Return False
            If .TpT16 <> Me.TpT16 Then Return False
            If .TpT17 <> Me.TpT17 Then Return False
            If .TpT18 <> Me.TpT18 Then Return False
            If .TpT19 <> Me.TpT19 Then Return False
            If .TpT20 <> Me.TpT20 Then Return False
            If .VlAcrescimos <> Me.VlAcrescimos Then Return False
            If .VlCancelamentos <> Me.VlCancelamentos Then Return False
            If .VlDescontos <> Me.VlDescontos Then Return False
            If .VlGTotalFinal <> Me.VlGTotalFinal Then Return False
            If .VlGTotalInicial <> Me.VlGTotalInicial Then Return False
            If .VlIsentas <> Me.VlIsentas Then Return False
            If .VlNaoIncidencia <> Me.VlNaoIncidencia Then Return False
            If .VlServicos <> Me.VlServicos Then Return False
            If .VlSubTrib <> Me.VlSubTrib Then Return False
            If .VlT01 <> Me.VlT01 Then Return False
            If .VlT02 <> Me.VlT02 Then Return False
            If .VlT03 <> Me.VlT03 Then Return False
            If .VlT04 <> Me.VlT04 Then Return False
            If .VlT05 <> Me.VlT05 Then Return False
            If .VlT06 <> Me.VlT06 Then Return False
            If .VlT07 <> Me.VlT07 Then Return False
            If .VlT08 <> Me.VlT08 Then Return False
            If .VlT09 <> Me.VlT09 Then Return False
            If .VlT10 <> Me.VlT10 Then Return False
            If .VlT11 <> Me.VlT11 Then Return False
            If .VlT12 <> Me.VlT12 Then Return False
            If .VlT13 <> Me.VlT13 Then Return False
            If .VlT14 <> Me.VlT14 Then Return False
            If .VlT15 <> Me.VlT15 Then Return False
            If .VlT16 <> Me.VlT16 Then Return False
            If .VlT17 <> Me.VlT17 Then Return False
            If .VlT18 <> Me.VlT18 Then Return False
            If .VlT19 <> Me.VlT19 Then Return False
            If .VlT20 <> Me.VlT20 Then Return False

        End With

        ' Reached only when none of the compared fields differ. The descriptions, NoEdicaoObjeto
        ' and IcSincronizando are not part of this comparison.
        Return True

    End Function

    ''' <summary>
    ''' Passes only the connection, none of this object's key values, and returns the data layer's
    ''' Integer as it is.
    ''' </summary>
    Private Function _consultarIdentificadorMapaResumoECF(ByRef dal As IMapaResumoECFDAL) As Integer

        Return dal._consultarIdentificador(Me.BDados)

    End Function

    ''' <summary>
    ''' Collects every failure in listaException and throws one ErroValidacaoException carrying the
    ''' whole list. The caller sees all problems at once rather than only the first.
    ''' </summary>
    Private Sub _validar()

        ' Created before the IcSincronizando test, so it is obtained even when validation returns
        ' at once.
        Dim dao As IMapaResumoECFDAL = FabricaDeDados.FabricarMapaResumoECFDAL
        ' An empty list means no failure. Each failing check below adds one entry.
        Dim listaException As New List(Of BriviLio.Valor.ExceptionValidacaoVO)
        ' Becomes True alongside each added entry, and it decides the throw at the end.
        Dim IcErro As Boolean = False

        ' Skips everything below, including the checksum comparison.
        If Me.IcSincronizando Then Return

        ' The checksum comparison runs only in Alterar mode. If the database checksum differs from
        ' the one held here, the row changed after this object was loaded. The edit is then
        ' refused, and the caller has to search again before retrying.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then

            ' Makes a data-layer read with the current key. With an unset key, 0 and Date.MinValue
            ' are sent, and the returned value is still compared with NoCheckSum.
            If dao._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora, Me.QtContReducoes) <> Me.NoCheckSum Then

                ' The entry is filed under the field name NoImpressora, although it concerns the
                ' whole row.
                listaException.Add(New ExceptionValidacaoVO("NoImpressora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))

                IcErro = True

            End If

        End If

        ' Nothing here means 0, and Date.MinValue for the date check below. A real zero is
        ' therefore reported as "Obrigatório", just like an unset value.
        If Me.CdPessoaUsuaria = Nothing Then

            ' A user code of 0 fails here whether it was never set or was loaded from a DBNull
            ' column.
            listaException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))

            IcErro = True

        End If

        If Me.DtMovimento = Nothing Then

            ' Compares with Date.MinValue. A date with any other value, however old, passes.
            listaException.Add(New ExceptionValidacaoVO("DtMovimento", "Obrigatório"))

            IcErro = True

        End If

        If Me.NoImpressora = Nothing Then

            ' A printer number of 0 fails here. Any value from 1 to 255 passes.
            listaException.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))

            IcErro = True

        End If

        ' QtContOperacoes is the only required field outside the key. QtContReducoes, a key part,
        ' is not checked here.
        If Me.QtContOperacoes = Nothing Then

            listaException.Add(New ExceptionValidacaoVO("QtContOperacoes", "Obrigatório"))

            IcErro = True

        End If

        ' Every check runs before this throw. Example: in Incluir mode with CdPessoaUsuaria 0 and
        ' QtContOperacoes 0, the list holds two entries and a single exception carries both.
        If IcErro = True Then

            ' The message carries the printer number for context. The per-field details travel in
            ' listaException.
            Throw New ErroValidacaoException(String.Format("Erro na validação da MapaResumoECF {0}", Me.NoImpressora.ToString), Nothing, listaException)

        End If

    End Sub

#End Region

End Class
