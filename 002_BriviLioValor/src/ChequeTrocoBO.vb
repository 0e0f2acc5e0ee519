' Holds one change-cheque record in memory and moves it to and from storage through the
' IChequeTrocoDAL that FabricaDeDados builds, passing the shared BancoDeDados to every call. Most
' property setters raise a change flag only when the value really differs. The load methods
' _consultar and _obter fill the fields from a DbDataReader and then clear that flag. Saving goes
' through _salvar, which picks _incluir or _alterar from NoEdicaoObjeto or, failing that, from
' whether the record already exists; both run _validar, which gathers every broken rule into one
' ErroValidacaoException. _alterar writes only when a copy read back from storage differs on the
' compared fields, while _alterarChequeTroco chains a direct update with a change to the linked
' LanCcBancariaBO and a new HistoricoChequeTrocoBO entry.
Imports BriviLio.Valor.Comum

''' <summary>
''' Classe de controle que representa um loc de cheque usado para controlar os cheque em troco.
''' </summary>
Public Class ChequeTrocoBO
    ''' <summary>
    ''' These backing fields are read and written through the properties below. For most of them, a
    ''' setter that changes the value also sets _icFoiAtualizado, and Limpar resets many of them
    ''' directly.
    ''' </summary>
    Private _cdFuncionario As Int32
    Private _cdPessoaUsuaria As Int32
    Private _dtInclusao As DateTime
    Private _icSincronizado As Boolean
    Private _noEstado As Int32
    Private _noLanCcBancaria As Int32
    Private _noLoteChequeTroco As Int32
    Private _noRecebimentoSuprimento As Int32
    Private _noRecebimentoTroco As Int32
    Private _dsEstado As String
    Private _nmFuncionario As String
    Private _cdBanco As Int32
    Private _cdAgencia As Int32
    Private _CdConta As Int32
    Private _IdLancamento As Int32
    Private _vlRecebimento As Decimal
    Private _VlLancamento As Decimal
    Private _noNota As Int32
    Private _dtEmissao As DateTime
    Private _dtLanPrevisto As DateTime

    Private _cdCaixa As Int32
    Private _NoSequenciaHistoricoChequeTroco As Int32
    Private _noRecebimento As Int32
    Private _nmBanco As String
    Private _cdTipoLanCCBancaria As Int32
    Private _dsHistorico As String
    Private _qtCheques As Int32
    Private _dsExtenso1 As String
    Private _dsExtenso2 As String
    ''' <summary>
    ''' Holds the No_CheckSum value read by _consultar, _obter or _obterChequeTroco, or 0 when that
    ''' column is null. In edit mode _validar compares it with the value stored now, so it must come
    ''' from a recent load.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Edit mode set by the caller. Incluindo and Alterando steer _salvar, and Alterando also turns
    ''' on the checksum and bank-key rules in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once without checking any rule.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Database context handed to every DAL call and to each BO this class creates; it is set in
    ''' the constructor or by DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag, False at start because Nothing is False for a Boolean. Flagged setters set it
    ''' to True, and _consultar and _obter reset it to False after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32
    Private _noCheque As Int32
    Private _vlCheque As Decimal

    ''' <summary>
    ''' Only code in the same assembly can create instances. BDados is passed ByRef, but only the
    ''' reference is stored, so the caller later reassigning its own variable does not reach this
    ''' object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Métodos Get e Set dos Atributos"

    ''' <summary>
    ''' Same pattern as the other flagged properties: the setter writes the field and raises
    ''' _icFoiAtualizado only when the new value differs. Assigning an equal value, as the load
    ''' methods often do, leaves the flag as it was.
    ''' </summary>
    Public Property CdFuncionario() As Int32
        Get
            CdFuncionario = _cdFuncionario
        End Get
        Set(ByVal Value As Int32)
            If Not _cdFuncionario = Value Then
                _cdFuncionario = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Int32
        Get
            CdPessoaUsuaria = _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            If Not _cdPessoaUsuaria = Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' DateTime values compare exactly, ticks included, so a value that differs only in
    ''' milliseconds still counts as a change; an unset date is DateTime.MinValue.
    ''' </summary>
    Public Property DtInclusao() As DateTime
        Get
            DtInclusao = _dtInclusao
        End Get
        Set(ByVal Value As DateTime)
            If Not _dtInclusao = Value Then
                _dtInclusao = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' The load methods map a null column to Nothing, which is False for this Boolean, so a null
    ''' and a stored False look the same here.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            IcSincronizado = _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If Not _icSincronizado = Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' _validar refuses an edit when the stored copy of this cheque has NoEstado 4.
    ''' </summary>
    Public Property NoEstado() As Int32
        Get
            NoEstado = _noEstado
        End Get
        Set(ByVal Value As Int32)
            If Not _noEstado = Value Then
                _noEstado = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' Together with CdPessoaUsuaria, this is the key used by _obter, _excluir, the checksum lookup
    ''' and the existence check in _salvar. A value of 0 means unset and fails validation.
    ''' </summary>
    Public Property NoLanCcBancaria() As Int32
        Get
            NoLanCcBancaria = _noLanCcBancaria
        End Get
        Set(ByVal Value As Int32)
            If Not _noLanCcBancaria = Value Then
                _noLanCcBancaria = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' _incluir fills this from the DAL identifier when it is 0 before validation runs, and both
    ''' _incluir and _alterar return it.
    ''' </summary>
    Public Property NoLoteChequeTroco() As Int32
        Get
            NoLoteChequeTroco = _noLoteChequeTroco
        End Get
        Set(ByVal Value As Int32)
            If Not _noLoteChequeTroco = Value Then
                _noLoteChequeTroco = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property NoRecebimentoSuprimento() As Int32
        Get
            NoRecebimentoSuprimento = _noRecebimentoSuprimento
        End Get
        Set(ByVal Value As Int32)
            If Not _noRecebimentoSuprimento = Value Then
                _noRecebimentoSuprimento = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property NoRecebimentoTroco() As Int32
        Get
            NoRecebimentoTroco = _noRecebimentoTroco
        End Get
        Set(ByVal Value As Int32)
            If Not _noRecebimentoTroco = Value Then
                _noRecebimentoTroco = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' VB's string = operator treats Nothing and an empty string as equal. Replacing Nothing with
    ''' String.Empty, as the load methods do for null columns, therefore does not raise the flag.
    ''' </summary>
    Public Property DsEstado() As String
        Get
            DsEstado = _dsEstado
        End Get
        Set(ByVal Value As String)
            If Not _dsEstado = Value Then
                _dsEstado = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property NmFuncionario() As String
        Get
            NmFuncionario = _nmFuncionario
        End Get
        Set(ByVal Value As String)
            If Not _nmFuncionario = Value Then
                _nmFuncionario = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    ''' <summary>
    ''' CdBanco, CdAgencia, CdConta and IdLancamento form the second lookup key, used by _consultar,
    ''' _existe and the private _obterChequeTroco. A value of 0 in any of them means unset.
    ''' </summary>
    Public Property CdBanco() As Int32
        Get
            CdBanco = _cdBanco
        End Get
        Set(ByVal Value As Int32)
            If Not _cdBanco = Value Then
                _cdBanco = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property CdAgencia() As Int32
        Get
            CdAgencia = _cdAgencia
        End Get
        Set(ByVal Value As Int32)
            If Not _cdAgencia = Value Then
                _cdAgencia = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property CdConta() As Int32
        Get
            CdConta = _CdConta
        End Get
        Set(ByVal Value As Int32)
            If Not _CdConta = Value Then
                _CdConta = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    ''' <summary>
    ''' The private lookups pass their NoCheque argument in the same DAL slot as this value, and
    ''' _validar's messages show it as the cheque number.
    ''' </summary>
    Public Property IdLancamento() As Int32
        Get
            IdLancamento = _IdLancamento
        End Get
        Set(ByVal Value As Int32)
            If Not _IdLancamento = Value Then
                _IdLancamento = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property VlRecebimento() As Decimal
        Get
            VlRecebimento = _vlRecebimento
        End Get
        Set(ByVal Value As Decimal)
            If Not _vlRecebimento = Value Then
                _vlRecebimento = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' _validar compares this with the stored amount by absolute value, so a sign change alone is
    ''' accepted. For example, stored -150.00 against 150.00 passes, while stored 150.00 against
    ''' 120.00 is rejected.
    ''' </summary>
    Public Property VlLancamento() As Decimal
        Get
            VlLancamento = _VlLancamento
        End Get
        Set(ByVal Value As Decimal)
            If Not _VlLancamento = Value Then
                _VlLancamento = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoNota() As Int32
        Get
            NoNota = _noNota
        End Get
        Set(ByVal Value As Int32)
            If Not _noNota = Value Then
                _noNota = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property DtEmissao() As DateTime
        Get
            DtEmissao = _dtEmissao
        End Get
        Set(ByVal Value As DateTime)
            If Not _dtEmissao = Value Then
                _dtEmissao = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property DtLanPrevisto() As DateTime
        Get
            DtLanPrevisto = _dtLanPrevisto
        End Get
        Set(ByVal Value As DateTime)
            If Not _dtLanPrevisto = Value Then
                _dtLanPrevisto = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property CdCaixa() As Int32
        Get
            CdCaixa = _cdCaixa
        End Get
        Set(ByVal Value As Int32)
            If Not _cdCaixa = Value Then
                _cdCaixa = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    ''' <summary>
    ''' The load methods fill this field, but _clonarObjeto and _objetoEIgual leave it out, so a
    ''' change here alone never makes _alterar write.
    ''' </summary>
    Public Property NoSequenciaHistoricoChequeTroco() As Int32
        Get
            NoSequenciaHistoricoChequeTroco = _NoSequenciaHistoricoChequeTroco
        End Get
        Set(ByVal Value As Int32)
            If Not _NoSequenciaHistoricoChequeTroco = Value Then
                _NoSequenciaHistoricoChequeTroco = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    Public Property NoRecebimento() As Int32
        Get
            NoRecebimento = _noRecebimento
        End Get
        Set(ByVal Value As Int32)
            If Not _noRecebimento = Value Then
                _noRecebimento = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property NmBanco() As String
        Get
            NmBanco = _nmBanco
        End Get
        Set(ByVal Value As String)
            If Not _nmBanco = Value Then
                _nmBanco = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property CdTipoLanCCBancaria() As Int32
        Get
            CdTipoLanCCBancaria = _cdTipoLanCCBancaria
        End Get
        Set(ByVal Value As Int32)
            If Not _cdTipoLanCCBancaria = Value Then
                _cdTipoLanCCBancaria = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    ''' <summary>
    ''' No load method here fills this property; _alterarLanCcBancaria takes its history text from a
    ''' parameter instead.
    ''' </summary>
    Public Property DsHistorico() As String
        Get
            DsHistorico = _dsHistorico
        End Get
        Set(ByVal Value As String)
            If Not _dsHistorico = Value Then
                _dsHistorico = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property QtCheques() As Int32
        Get
            QtCheques = _qtCheques
        End Get
        Set(ByVal Value As Int32)
            If Not _qtCheques = Value Then
                _qtCheques = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property DsExtenso1() As String
        Get
            DsExtenso1 = _dsExtenso1
        End Get
        Set(ByVal Value As String)
            If Not _dsExtenso1 = Value Then
                _dsExtenso1 = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property DsExtenso2() As String
        Get
            DsExtenso2 = _dsExtenso2
        End Get
        Set(ByVal Value As String)
            If Not _dsExtenso2 = Value Then
                _dsExtenso2 = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike most properties, this setter never raises _icFoiAtualizado, so loading the checksum
    ''' does not mark the object as edited.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            NoCheckSum = _noCheckSum
        End Get
        Set(ByVal Value As Int32)
            _noCheckSum = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter does not raise the change flag. When this holds neither Incluindo nor Alterando,
    ''' _salvar asks storage whether the record exists.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            NoEdicaoObjeto = _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter writes without raising the change flag. While this is True, _validar skips all
    ''' rules, so _incluir and _alterar write without checks.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            IcSincronizando = _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    ''' <summary>
    '''  Define ou retorna uma instancia de BriviLio.Valor.Comum.BancoDeDados.
    ''' </summary>
    ''' <value>Valor BriviLio.Valor.Comum.BancoDeDados.</value>
    ''' <returns>Uma instancia de BriviLio.Valor.Comum.BancoDeDados.</returns>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Writes the backing fields directly rather than through the setters, so _icFoiAtualizado
    ''' keeps whatever value it had. Strings become String.Empty and the other fields their type
    ''' default: 0, False or DateTime.MinValue. NoEdicaoObjeto, IcSincronizando and BDados stay as
    ''' they were, so the object can be reused with the same context.
    ''' </summary>
    Public Sub Limpar()
        _cdFuncionario = Nothing
        _cdPessoaUsuaria = Nothing
        _dtInclusao = Nothing
        _icSincronizado = Nothing
        _noEstado = Nothing
        _noLanCcBancaria = Nothing
        _noLoteChequeTroco = Nothing
        _noRecebimentoSuprimento = Nothing
        _noRecebimentoTroco = Nothing
        _dsEstado = String.Empty
        _nmFuncionario = String.Empty
        _cdBanco = Nothing
        _cdAgencia = Nothing
        _CdConta = Nothing
        _IdLancamento = Nothing
        _VlLancamento = Nothing
        _NoSequenciaHistoricoChequeTroco = Nothing
        _noRecebimento = Nothing
        _nmBanco = String.Empty
        _cdTipoLanCCBancaria = Nothing
        _dsHistorico = String.Empty
        _qtCheques = Nothing
        _dtLanPrevisto = Nothing
        _dsExtenso1 = String.Empty
        _dsExtenso2 = String.Empty
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Returns True once any flagged setter has changed a value since construction or since the
    ''' last _consultar or _obter that did not throw. Limpar does not reset it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the context for all later storage calls. Clones made afterwards by _clonarObjeto
    ''' take the new context.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads by bank identity. It requires CdPessoaUsuaria, CdBanco, CdAgencia and CdConta to be
    ''' non-zero, because Nothing equals 0 for Int32, and otherwise throws a plain Exception before
    ''' touching storage.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If Me.CdBanco = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código CdBanco para pesquisa")
        End If
        If Me.CdAgencia = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código para CdAgencia pesquisa")
        End If
        If Me.CdConta = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código para CdConta pesquisa")
        End If
        ' Either key is enough here, so IdLancamento alone allows a load even when NoLanCcBancaria
        ' is 0.
        If Me.NoLanCcBancaria = Nothing AndAlso Me.IdLancamento = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código NoLanCcBancaria ou IdLancamento para pesquisa")
        End If

        ' All keys are passed, and how NoLanCcBancaria and IdLancamento combine when both are set
        ' depends on the DAL's query.
        Dim v_dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim v_reader As Common.DbDataReader = Nothing
        Try
            With v_dal
                v_reader = ._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria, Me.CdBanco, Me.CdAgencia, Me.CdConta, Me.IdLancamento)
                ' Only the first row is read. With no row, the fields keep their current values
                ' and no error is raised.
                If v_reader.Read() Then
                    ' Each column is copied through its property, so the change flag may rise
                    ' during the load. A null column becomes 0, False, DateTime.MinValue or
                    ' String.Empty.
                    If Not v_reader("Cd_Funcionario") Is System.DBNull.Value Then
                        Me.CdFuncionario = v_reader("Cd_Funcionario")
                    Else
                        Me.CdFuncionario = Nothing
                    End If
                    If Not v_reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        Me.CdPessoaUsuaria = v_reader("Cd_PessoaUsuaria")
                    Else
                        Me.CdPessoaUsuaria = Nothing
                    End If
                    If Not v_reader("Dt_Inclusao") Is System.DBNull.Value Then
                        Me.DtInclusao = v_reader("Dt_Inclusao")
                    Else
                        Me.DtInclusao = Nothing
                    End If
                    If Not v_reader("Ic_Sincronizado") Is System.DBNull.Value Then
                        Me.IcSincronizado = v_reader("Ic_Sincronizado")
                    Else
                        Me.IcSincronizado = Nothing
                    End If
                    If Not v_reader("No_Estado") Is System.DBNull.Value Then
                        Me.NoEstado = v_reader("No_Estado")
                    Else
                        Me.NoEstado = Nothing
                    End If
                    If Not v_reader("No_LanCcBancaria") Is System.DBNull.Value Then
                        Me.NoLanCcBancaria = v_reader("No_LanCcBancaria")
                    Else
                        Me.NoLanCcBancaria = Nothing
                    End If
                    If Not v_reader("No_LoteChequeTroco") Is System.DBNull.Value Then
                        Me.NoLoteChequeTroco = v_reader("No_LoteChequeTroco")
                    Else
                        Me.NoLoteChequeTroco = Nothing
                    End If
                    If Not v_reader("No_RecebimentoSuprimento") Is System.DBNull.Value Then
                        Me.NoRecebimentoSuprimento = v_reader("No_RecebimentoSuprimento")
                    Else
                        Me.NoRecebimentoSuprimento = Nothing
                    End If
                    If Not v_reader("No_RecebimentoTroco") Is System.DBNull.Value Then
                        Me.NoRecebimentoTroco = v_reader("No_RecebimentoTroco")
                    Else
                        Me.NoRecebimentoTroco = Nothing
                    End If
                    If Not v_reader("Ds_Estado") Is System.DBNull.Value Then
                        Me.DsEstado = v_reader("Ds_Estado")
                    Else
                        Me.DsEstado = String.Empty
                    End If
                    If Not v_reader("Nm_Funcionario") Is System.DBNull.Value Then
                        Me.NmFuncionario = v_reader("Nm_Funcionario")
                    Else
                        Me.NmFuncionario = String.Empty
                    End If
                    If Not v_reader("Cd_Banco") Is System.DBNull.Value Then
                        Me.CdBanco = v_reader("Cd_Banco")
                    Else
                        Me.CdBanco = Nothing
                    End If
                    If Not v_reader("Cd_Agencia") Is System.DBNull.Value Then
                        Me.CdAgencia = v_reader("Cd_Agencia")
                    Else
                        Me.CdAgencia = Nothing
                    End If
                    If Not v_reader("Cd_Conta") Is System.DBNull.Value Then
                        Me.CdConta = v_reader("Cd_Conta")
                    Else
                        Me.CdConta = Nothing
                    End If
                    If Not v_reader("Id_Lancamento") Is System.DBNull.Value Then
                        Me.IdLancamento = v_reader("Id_Lancamento")
                    Else
                        Me.IdLancamento = Nothing
                    End If
                    If Not v_reader("Vl_Lancamento") Is System.DBNull.Value Then
                        Me.VlLancamento = v_reader("Vl_Lancamento")
                    Else
                        Me.VlLancamento = Nothing
                    End If
                    If Not v_reader("No_SequenciaHistoricoChequeTroco") Is System.DBNull.Value Then
                        Me.NoSequenciaHistoricoChequeTroco = v_reader("No_SequenciaHistoricoChequeTroco")
                    Else
                        Me.NoSequenciaHistoricoChequeTroco = Nothing
                    End If
                    If Not v_reader("Ds_Extenso1") Is System.DBNull.Value Then
                        Me.DsExtenso1 = v_reader("Ds_Extenso1")
                    Else
                        Me.DsExtenso1 = String.Empty
                    End If
                    If Not v_reader("Ds_Extenso2") Is System.DBNull.Value Then
                        Me.DsExtenso2 = v_reader("Ds_Extenso2")
                    Else
                        Me.DsExtenso2 = String.Empty
                    End If
                    ' A null checksum becomes 0, which _validar in edit mode then compares with
                    ' the stored checksum.
                    If Not v_reader("No_CheckSum") Is System.DBNull.Value Then
                        Me.NoCheckSum = v_reader("No_CheckSum")
                    Else
                        Me.NoCheckSum = 0
                    End If
                End If
            End With
            ' Clears the change flag after loading, whether or not a row was found, so
            ' FoiAtualizado reports only edits made after this call.
            Me._icFoiAtualizado = Nothing
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when reading a column throws.
            If v_reader IsNot Nothing Then
                v_reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the write path: Incluindo forces an insert and Alterando forces an update. Any other
    ''' mode asks the DAL whether a record with this CdPessoaUsuaria and NoLanCcBancaria exists,
    ''' then updates if it does and inserts if not. In that last branch NoEdicaoObjeto is not
    ''' Alterando, so _validar skips the checksum and bank-key rules.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                Dim v_dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
                If v_dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria) Then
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
    ''' Assigns a lot number from storage only when NoLoteChequeTroco is 0, then validates and
    ''' inserts. Because the number is set first, _validar's NoLoteChequeTroco rule fails only if
    ''' the DAL itself returns 0.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim v_Dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
            If NoLoteChequeTroco = 0 Then
                NoLoteChequeTroco = _consultarIdentificadorChequeTroco(v_Dal)
            End If
            _validar()
            ' The DAL receives the whole object and takes the column values from it; it is reached
            ' only after validation passed, so a validation error leaves storage untouched.
            v_Dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return NoLoteChequeTroco
    End Function
    ''' <summary>
    ''' Declared without a return type, so it returns Object: NoLoteChequeTroco after a write, or
    ''' Nothing when the early exit skips the write.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation runs before the change check, so a stale checksum or missing key is
            ' reported even when nothing would be written.
            _validar()
            Dim v_Dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
            ' _registroFoiAlterado re-reads the stored row, and no update is sent when all the
            ' compared fields match.
            If _registroFoiAlterado() Then
                v_Dal._alterar(BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return NoLoteChequeTroco
    End Function
    ''' <summary>
    ''' Deletes by CdPessoaUsuaria and NoLanCcBancaria only; no validation or existence check runs
    ''' first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim v_Dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
            v_Dal._excluir(BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a copy of the compared fields and lets the copy overwrite them from storage through
    ''' _consultar. It returns True when the stored values differ from this object's.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' The copy carries the bank keys that _consultar needs, and _consultar throws when
        ' CdBanco, CdAgencia or CdConta is 0. When no row is found, the copy keeps this object's
        ' values, compares equal, and the method returns False.
        Dim v_clone As ChequeTrocoBO = _clonarObjeto()
        v_clone._consultar()
        Return Me._objetoEIgual(v_clone) = False
    End Function
    ''' <summary>
    ''' Copies just the fields that _objetoEIgual compares, which include the lookup keys _consultar
    ''' needs, and shares the same BDados. Amounts, checksum and edit mode are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ChequeTrocoBO
        Dim v_clone As New ChequeTrocoBO(Me.BDados)
        With v_clone
            .CdFuncionario = Me.CdFuncionario
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtInclusao = Me.DtInclusao
            .CdBanco = Me.CdBanco
            .CdAgencia = Me.CdAgencia
            .CdConta = Me.CdConta
            .IdLancamento = Me.IdLancamento
            .IcSincronizado = Me.IcSincronizado
            .NoEstado = Me.NoEstado
            .NoLanCcBancaria = Me.NoLanCcBancaria
            .NoLoteChequeTroco = Me.NoLoteChequeTroco
            .NoRecebimentoSuprimento = Me.NoRecebimentoSuprimento
            .NoRecebimentoTroco = Me.NoRecebimentoTroco
            .DsExtenso1 = Me.DsExtenso1
            .DsExtenso2 = Me.DsExtenso2
        End With
        Return v_clone
    End Function
    ''' <summary>
    ''' Compares fifteen fields in turn and returns False on the first mismatch. Only these fields
    ''' count, so a difference that exists only in VlLancamento, NoCheckSum or DsEstado is treated
    ''' as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ChequeTrocoBO As ChequeTrocoBO) As Boolean
        Dim v_comparado As ChequeTrocoBO = ChequeTrocoBO
        If Not v_comparado.CdFuncionario = Me.CdFuncionario Then
            Return False
        ElseIf Not v_comparado.CdPessoaUsuaria = Me.CdPessoaUsuaria Then
            Return False
        ElseIf Not v_comparado.DtInclusao = Me.DtInclusao Then
            Return False
        ElseIf Not v_comparado.CdBanco = Me.CdBanco Then
            Return False
        ElseIf Not v_comparado.CdAgencia = Me.CdAgencia Then
            Return False
        ElseIf Not v_comparado.CdConta = Me.CdConta Then
            Return False
        ElseIf Not v_comparado.IdLancamento = Me.IdLancamento Then
            Return False
        ElseIf Not v_comparado.IcSincronizado = Me.IcSincronizado Then
            Return False
        ElseIf Not v_comparado.NoEstado = Me.NoEstado Then
            Return False
        ElseIf Not v_comparado.NoLanCcBancaria = Me.NoLanCcBancaria Then
            Return False
        ElseIf Not v_comparado.NoLoteChequeTroco = Me.NoLoteChequeTroco Then
            Return False
        ElseIf Not v_comparado.NoRecebimentoSuprimento = Me.NoRecebimentoSuprimento Then
            Return False
        ElseIf Not v_comparado.NoRecebimentoTroco = Me.NoRecebimentoTroco Then
            Return False
        ElseIf Not v_comparado.DsExtenso1 = Me.DsExtenso1 Then
            Return False
        ElseIf Not v_comparado.DsExtenso2 = Me.DsExtenso2 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Asks the DAL for a new lot identifier in the current context; _incluir uses it when no lot
    ''' number was set.
    ''' </summary>
    Private Function _consultarIdentificadorChequeTroco(ByRef dal As IChequeTrocoDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Public Property NoCheque() As Int32
        Get
            NoCheque = _noCheque
        End Get
        Set(ByVal Value As Int32)
            If Not _noCheque = Value Then
                _noCheque = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property
    Public Property VlCheque() As Decimal
        Get
            VlCheque = _vlCheque
        End Get
        Set(ByVal Value As Decimal)
            If Not _vlCheque = Value Then
                _vlCheque = Value
                _icFoiAtualizado = True

            End If
        End Set
    End Property

    ''' <summary>
    ''' Collects every broken rule into one list and throws a single ErroValidacaoException at the
    ''' end, so callers see all problems at once. Insert mode checks only the four required fields,
    ''' while edit mode adds the checksum test, the bank keys and a comparison with the stored
    ''' cheque.
    ''' </summary>
    Private Sub _validar()
        Dim v_Dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim v_listaErros As New List(Of ExceptionValidacaoVO)
        Dim v_possuiErro As Boolean = False
        ' Returns before any rule is checked, the checksum test included, while IcSincronizando is
        ' True.
        If IcSincronizando Then
            Exit Sub
        End If
        ' Optimistic check: the checksum captured at load time must equal the one stored now,
        ' looked up by CdPessoaUsuaria and NoLanCcBancaria. If the stored value has moved on since
        ' the load, the edit is refused. An object never loaded has NoCheckSum 0 and passes only
        ' if the stored value is also 0.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            Dim v_noCheckSumDoBanco As System.Int32 = v_Dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
            If Not v_noCheckSumDoBanco = Me.NoCheckSum Then
                v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                v_possuiErro = True
            End If
        End If
        ' The required fields use 0 to mean unset, so an explicit 0 is rejected the same way as a
        ' missing value.
        If Me.CdPessoaUsuaria = 0 Then
            v_listaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria na tabela chequeTroco"))
            v_possuiErro = True
        End If
        If Me.NoLanCcBancaria = 0 Then
            v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório NoLanCcBancaria na tabela chequeTroco"))
            v_possuiErro = True
        End If
        If Me.NoLoteChequeTroco = 0 Then
            v_listaErros.Add(New ExceptionValidacaoVO("NoLoteChequeTroco", "Obrigatório NoLoteChequeTroco na tabela chequeTroco"))
            v_possuiErro = True
        End If
        If Me.CdFuncionario = 0 Then
            v_listaErros.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório CdFuncionario na tabela chequeTroco"))
            v_possuiErro = True
        End If
        ' Edit mode also needs the full bank identity, and each missing part is reported under the
        ' NoLanCcBancaria field name.
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
            If Me.CdBanco = 0 Then
                v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório o CdBanco na tabela chequeTroco"))
                v_possuiErro = True
            End If
            If Me.CdAgencia = 0 Then
                v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório o CdAgencia na tabela chequeTroco"))
                v_possuiErro = True
            End If
            If Me.CdConta = 0 Then
                v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório a CdConta na tabela chequeTroco"))
                v_possuiErro = True
            End If
            If Me.IdLancamento = 0 Then
                v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório o IdLancamento na tabela chequeTroco"))
                v_possuiErro = True
            End If
            ' The stored copy is looked up only when all four bank keys are present, so a missing
            ' key yields just its own error and not the no-record one.
            If Me.CdBanco <> 0 AndAlso Me.CdAgencia <> 0 AndAlso Me.CdConta <> 0 AndAlso Me.IdLancamento <> 0 Then
                ' Reads by bank identity alone, passing NoLanCcBancaria as 0; this object is not
                ' changed by the lookup.
                Dim v_chequeTroco As ChequeTrocoBO = _obterChequeTroco(Me.CdPessoaUsuaria, Me.CdBanco, Me.CdAgencia, Me.CdConta, Me.IdLancamento)
                If v_chequeTroco IsNot Nothing Then
                    With v_chequeTroco
                        ' A stored NoEstado of 4 rejects the edit, and the message shows the
                        ' stored IdLancamento.
                        If .NoEstado = 4 Then
                            v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Consta que o cheque: " & .IdLancamento & " já foi entregue a cliente para troco, 'Recebimento não permitido'"))
                            v_possuiErro = True
                        End If
                        ' The amount rule applies only when the stored amount is non-zero. For
                        ' example, stored 150 against new 120 fails, and the ###,###.#00 format
                        ' shows them as 150.00 and 120.00 under a culture with a dot decimal
                        ' separator.
                        If Not .VlLancamento = 0 AndAlso Not Math.Abs(.VlLancamento) = Math.Abs(Me.VlLancamento) Then
                            v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "No momento da inclusão do cheque: " & .IdLancamento & " foi definido com valor = " & Format(Math.Abs(.VlLancamento), "###,###.#00") & ", no recebimento está sendo definido valor = " & Format(Math.Abs(Me.VlLancamento), "###,###.#00") & " , não é permitido atribuir valor diferente no recebimento"))
                            v_possuiErro = True
                        End If
                    End With
                Else
                    ' When no stored cheque matches this bank identity, the edit is refused and
                    ' the cheque must be inserted first.
                    v_listaErros.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Não existe registro do Cheque: " & Me.IdLancamento & ", faça inclusão do cheque troco primeiro, 'Recebimento não permitido'"))
                    v_possuiErro = True
                End If
            End If
        End If
        ' The exception message carries NoLanCcBancaria, and the full list of field errors travels
        ' inside the exception.
        If v_possuiErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Cheque Troco {0}", Me.NoLanCcBancaria.ToString()), Nothing, v_listaErros)
        End If
    End Sub
    ''' <summary>
    ''' Opens the context's connection, returns the integer that the DAL's caixa lookup gives for
    ''' these arguments, and closes the connection in Finally even when the query fails. Unlike the
    ''' private overload of the same name, it uses its arguments rather than this object's fields
    ''' and returns an Integer, not a BO.
    ''' </summary>
    Public Function _obterChequeTroco(ByVal CdPessoaUsuaria As Int32, ByVal NoLanCcBancaria As Int32) As Integer
        Dim v_chequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Try
            Me.BDados.AbrirConexao()
            Return v_chequeTrocoDAL._consultarCaixaDoChequeTroco(Me.BDados, CdPessoaUsuaria, NoLanCcBancaria)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns a new BO filled from the first row that matches the bank identity, or Nothing when
    ''' no row matches. The NoCheque argument goes into the IdLancamento slot of the query.
    ''' </summary>
    Private Function _obterChequeTroco(ByVal CdPessoaUsuaria As Int32, ByVal CdBanco As Int32, ByVal CdAgencia As Int32, ByVal CdConta As Int32, ByVal NoCheque As Int32) As ChequeTrocoBO
        Dim v_chequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim v_reader As Common.DbDataReader = Nothing
        Dim v_ChequeTroco As ChequeTrocoBO = Nothing
        Try
            With v_chequeTrocoDAL
                v_reader = ._consultar(Me.BDados, CdPessoaUsuaria, 0, CdBanco, CdAgencia, CdConta, NoCheque)
                If v_reader.Read() Then
                    ' The new object's setters raise its own change flag, which is never cleared
                    ' here, and DsExtenso1 and DsExtenso2 are not copied into it.
                    v_ChequeTroco = New ChequeTrocoBO(Me.BDados)
                    With v_ChequeTroco
                        If Not v_reader("Cd_Funcionario") Is System.DBNull.Value Then
                            .CdFuncionario = v_reader("Cd_Funcionario")
                        Else
                            .CdFuncionario = Nothing
                        End If
                        If Not v_reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                            .CdPessoaUsuaria = v_reader("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If Not v_reader("Dt_Inclusao") Is System.DBNull.Value Then
                            .DtInclusao = v_reader("Dt_Inclusao")
                        Else
                            .DtInclusao = Nothing
                        End If
                        If Not v_reader("Ic_Sincronizado") Is System.DBNull.Value Then
                            .IcSincronizado = v_reader("Ic_Sincronizado")
                        Else
                            .IcSincronizado = Nothing
                        End If
                        If Not v_reader("No_Estado") Is System.DBNull.Value Then
                            .NoEstado = v_reader("No_Estado")
                        Else
                            .NoEstado = Nothing
                        End If
                        If Not v_reader("No_LanCcBancaria") Is System.DBNull.Value Then
                            .NoLanCcBancaria = v_reader("No_LanCcBancaria")
                        Else
                            .NoLanCcBancaria = Nothing
                        End If
                        If Not v_reader("No_LoteChequeTroco") Is System.DBNull.Value Then
                            .NoLoteChequeTroco = v_reader("No_LoteChequeTroco")
                        Else
                            .NoLoteChequeTroco = Nothing
                        End If
                        If Not v_reader("No_RecebimentoSuprimento") Is System.DBNull.Value Then
                            .NoRecebimentoSuprimento = v_reader("No_RecebimentoSuprimento")
                        Else
                            .NoRecebimentoSuprimento = Nothing
                        End If
                        If Not v_reader("No_RecebimentoTroco") Is System.DBNull.Value Then
                            .NoRecebimentoTroco = v_reader("No_RecebimentoTroco")
                        Else
                            .NoRecebimentoTroco = Nothing
                        End If
                        If Not v_reader("Ds_Estado") Is System.DBNull.Value Then
                            .DsEstado = v_reader("Ds_Estado")
                        Else
                            .DsEstado = String.Empty
                        End If
                        If Not v_reader("Nm_Funcionario") Is System.DBNull.Value Then
                            .NmFuncionario = v_reader("Nm_Funcionario")
                        Else
                            .NmFuncionario = String.Empty
                        End If
                        If Not v_reader("Cd_Banco") Is System.DBNull.Value Then
                            .CdBanco = v_reader("Cd_Banco")
                        Else
                            .CdBanco = Nothing
                        End If
                        If Not v_reader("Cd_Agencia") Is System.DBNull.Value Then
                            .CdAgencia = v_reader("Cd_Agencia")
                        Else
                            .CdAgencia = Nothing
                        End If
                        If Not v_reader("Cd_Conta") Is System.DBNull.Value Then
                            .CdConta = v_reader("Cd_Conta")
                        Else
                            .CdConta = Nothing
                        End If
                        If Not v_reader("Id_Lancamento") Is System.DBNull.Value Then
                            .IdLancamento = v_reader("Id_Lancamento")
                        Else
                            .IdLancamento = Nothing
                        End If
                        If Not v_reader("Vl_Lancamento") Is System.DBNull.Value Then
                            .VlLancamento = v_reader("Vl_Lancamento")
                        Else
                            .VlLancamento = Nothing
                        End If
                        If Not v_reader("No_SequenciaHistoricoChequeTroco") Is System.DBNull.Value Then
                            .NoSequenciaHistoricoChequeTroco = v_reader("No_SequenciaHistoricoChequeTroco")
                        Else
                            .NoSequenciaHistoricoChequeTroco = Nothing
                        End If
                        ' A null checksum becomes 0, as in _consultar.
                        If Not v_reader("No_CheckSum") Is System.DBNull.Value Then
                            .NoCheckSum = v_reader("No_CheckSum")
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If v_reader IsNot Nothing Then
                v_reader.Close()
            End If
        End Try
        Return v_ChequeTroco
    End Function
    ''' <summary>
    ''' Runs the same bank-identity query but keeps only No_LanCcBancaria. A missing row and a null
    ''' column both give 0.
    ''' </summary>
    Friend Function _obterNoLanCcBancariaDoChequeTroco(ByVal CdPessoaUsuaria As Int32, ByVal CdBanco As Int32, ByVal CdAgencia As Int32, ByVal CdConta As Int32, ByVal NoCheque As Int32) As Int32
        Dim v_chequeTrocoDAL As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim v_reader As Common.DbDataReader = Nothing
        Dim v_NoLanCcBancaria As Int32
        Try
            With v_chequeTrocoDAL
                v_reader = ._consultar(Me.BDados, CdPessoaUsuaria, 0, CdBanco, CdAgencia, CdConta, NoCheque)
                If v_reader.Read() Then
                    If Not v_reader("No_LanCcBancaria") Is System.DBNull.Value Then
                        v_NoLanCcBancaria = v_reader("No_LanCcBancaria")
                    Else
                        v_NoLanCcBancaria = Nothing
                    End If
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If v_reader IsNot Nothing Then
                v_reader.Close()
            End If
        End Try
        Return v_NoLanCcBancaria
    End Function

    ''' <summary>
    ''' Writes this object straight through the DAL with no _validar and no change check. It then
    ''' updates the linked bank entry and appends a history entry, in that order, both with the same
    ''' history text.
    ''' </summary>
    Friend Sub _alterarChequeTroco(ByVal NoHistoricoChequeTroco As Int32, ByVal DsHistoricoChequeTroco As String)
        Dim dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        dal._alterar(Me.BDados, Me)
        _alterarLanCcBancaria(DsHistoricoChequeTroco)
        _incluirHistoricoChequeTroco(NoHistoricoChequeTroco, DsHistoricoChequeTroco)
    End Sub
    ''' <summary>
    ''' Loads the LanCcBancariaBO by this object's CdPessoaUsuaria and NoLanCcBancaria, so those
    ''' keys must already be set. It then overwrites bank, agency, account and history, marks the
    ''' entry as made by the system, and saves it through the entry's own _alterar.
    ''' </summary>
    Friend Sub _alterarLanCcBancaria(ByVal DsHistorico As String)
        Dim v_lan As New LanCcBancariaBO(Me.BDados)
        With v_lan
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoLanCcBancaria = Me.NoLanCcBancaria
            ' Loading before the overwrite keeps the entry's other fields as loaded, so the save
            ' carries them along with the four new values.
            ._consultar()
            .CdBanco = Me.CdBanco
            .CdAgencia = Me.CdAgencia
            .CdConta = Me.CdConta
            .DsHistorico = DsHistorico
            .IcLancamentoFeitoPeloSistema = True
            ._alterar()
        End With
    End Sub
    ''' <summary>
    ''' Appends one history row tied to this cheque and stamped with the local time from Now(). The
    ''' sequence defaults to 0 when omitted, as _alterarChequeTroco does, and the history type and
    ''' text come from the caller.
    ''' </summary>
    Friend Sub _incluirHistoricoChequeTroco(ByVal NoHistoricoChequeTroco As Int32, ByVal DsHistoricoChequeTroco As String, Optional ByVal NoSequenciaHistoricoChequeTroco As Int32 = 0)
        Dim v_historicoCheque As New HistoricoChequeTrocoBO(Me.BDados)
        With v_historicoCheque
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoLanCcBancaria = Me.NoLanCcBancaria
            .NoSequenciaHistoricoChequeTroco = NoSequenciaHistoricoChequeTroco
            .NoHistoricoChequeTroco = NoHistoricoChequeTroco
            .DtHistoricoChequeTroco = Now()
            .DsHistoricoChequeTroco = DsHistoricoChequeTroco
            ._incluir()
        End With
    End Sub
    ''' <summary>
    ''' Checks existence by bank identity and IdLancamento, unlike _salvar, which checks by
    ''' CdPessoaUsuaria and NoLanCcBancaria.
    ''' </summary>
    Friend Function _existe() As Boolean
        Dim v_dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Return v_dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdBanco, Me.CdAgencia, Me.CdConta, Me.IdLancamento)
    End Function
    ''' <summary>
    ''' Loads by CdPessoaUsuaria and NoLanCcBancaria alone, and throws before querying if either is
    ''' 0. Column handling matches _consultar, except that DsExtenso1 and DsExtenso2 are not read
    ''' and so keep their current values.
    ''' </summary>
    Friend Sub _obter()
        If Me.CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If Me.NoLanCcBancaria = Nothing Then
            Throw New Exception("Erro na consulta da Caixa, não foi informado o código NoLanCcBancaria para pesquisa")
        End If
        Dim v_dal As IChequeTrocoDAL = FabricaDeDados.FabricarChequeTrocoDAL()
        Dim v_reader As Common.DbDataReader = Nothing
        Try
            With v_dal
                ' Passes 0 for the four bank keys; a missing row leaves every field as it was and
                ' raises no error.
                v_reader = ._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria, 0, 0, 0, 0)
                If v_reader.Read() Then
                    If Not v_reader("Cd_Funcionario") Is System.DBNull.Value Then
                        Me.CdFuncionario = v_reader("Cd_Funcionario")
                    Else
                        Me.CdFuncionario = Nothing
                    End If
                    If Not v_reader("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        Me.CdPessoaUsuaria = v_reader("Cd_PessoaUsuaria")
                    Else
                        Me.CdPessoaUsuaria = Nothing
                    End If
                    If Not v_reader("Dt_Inclusao") Is System.DBNull.Value Then
                        Me.DtInclusao = v_reader("Dt_Inclusao")
                    Else
                        Me.DtInclusao = Nothing
                    End If
                    If Not v_reader("Ic_Sincronizado") Is System.DBNull.Value Then
                        Me.IcSincronizado = v_reader("Ic_Sincronizado")
                    Else
                        Me.IcSincronizado = Nothing
                    End If
                    If Not v_reader("No_Estado") Is System.DBNull.Value Then
                        Me.NoEstado = v_reader("No_Estado")
                    Else
                        Me.NoEstado = Nothing
                    End If
                    If Not v_reader("No_LanCcBancaria") Is System.DBNull.Value Then
                        Me.NoLanCcBancaria = v_reader("No_LanCcBancaria")
                    Else
                        Me.NoLanCcBancaria = Nothing
                    End If
                    If Not v_reader("No_LoteChequeTroco") Is System.DBNull.Value Then
                        Me.NoLoteChequeTroco = v_reader("No_LoteChequeTroco")
                    Else
                        Me.NoLoteChequeTroco = Nothing
                    End If
                    If Not v_reader("No_RecebimentoSuprimento") Is System.DBNull.Value Then
                        Me.NoRecebimentoSuprimento = v_reader("No_RecebimentoSuprimento")
                    Else
                        Me.NoRecebimentoSuprimento = Nothing
                    End If
                    If Not v_reader("No_RecebimentoTroco") Is System.DBNull.Value Then
                        Me.NoRecebimentoTroco = v_reader("No_RecebimentoTroco")
                    Else
                        Me.NoRecebimentoTroco = Nothing
                    End If
                    If Not v_reader("Ds_Estado") Is System.DBNull.Value Then
                        Me.DsEstado = v_reader("Ds_Estado")
                    Else
                        Me.DsEstado = String.Empty
                    End If
                    If Not v_reader("Nm_Funcionario") Is System.DBNull.Value Then
                        Me.NmFuncionario = v_reader("Nm_Funcionario")
                    Else
                        Me.NmFuncionario = String.Empty
                    End If
                    If Not v_reader("Cd_Banco") Is System.DBNull.Value Then
                        Me.CdBanco = v_reader("Cd_Banco")
                    Else
                        Me.CdBanco = Nothing
                    End If
                    If Not v_reader("Cd_Agencia") Is System.DBNull.Value Then
                        Me.CdAgencia = v_reader("Cd_Agencia")
                    Else
                        Me.CdAgencia = Nothing
                    End If
                    If Not v_reader("Cd_Conta") Is System.DBNull.Value Then
                        Me.CdConta = v_reader("Cd_Conta")
                    Else
                        Me.CdConta = Nothing
                    End If
                    If Not v_reader("Id_Lancamento") Is System.DBNull.Value Then
                        Me.IdLancamento = v_reader("Id_Lancamento")
                    Else
                        Me.IdLancamento = Nothing
                    End If
                    If Not v_reader("Vl_Lancamento") Is System.DBNull.Value Then
                        Me.VlLancamento = v_reader("Vl_Lancamento")
                    Else
                        Me.VlLancamento = Nothing
                    End If
                    If Not v_reader("No_SequenciaHistoricoChequeTroco") Is System.DBNull.Value Then
                        Me.NoSequenciaHistoricoChequeTroco = v_reader("No_SequenciaHistoricoChequeTroco")
                    Else
                        Me.NoSequenciaHistoricoChequeTroco = Nothing
                    End If
                    If Not v_reader("No_CheckSum") Is System.DBNull.Value Then
                        Me.NoCheckSum = v_reader("No_CheckSum")
                    Else
                        Me.NoCheckSum = 0
                    End If
                End If
            End With
            ' The change flag is cleared even when no row was read.
            Me._icFoiAtualizado = Nothing
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on every path, including when reading a column throws.
            If v_reader IsNot Nothing Then
                v_reader.Close()
            End If
        End Try
    End Sub
End Class
