' Holds one general cash-ledger entry in memory and moves it to and from the database through the
' data-access object that `FabricaDeDados.FabricarLanCaixaGeralDAL` supplies. Public properties
' carry the column values, and each tracked setter raises a shared dirty flag. `_consultar` loads
' a row by the pair `CdPessoaUsuaria`/`NoLancamentoCaixaGeral` and then clears that flag.
' `_salvar` chooses between `_incluir` and `_alterar`, both of which run `_validar` first.
' `_alterar` writes only when `_registroFoiAlterado` finds a difference, which it learns by
' reloading a clone from the database and comparing it field by field.
Imports BriviLio.Valor.Comum

''' <summary>
''' Business object for one ledger entry; the key used by every database call here is the pair
''' CdPessoaUsuaria plus NoLancamentoCaixaGeral.
''' </summary>
Public Class LanCaixaGeralBO

    Private _cdCaixa As Int32
    Private _cdPessoaUsuaria As Int32
    Private _dsHistorico As String
    Private _dtConciliacao As DateTime
    Private _dtLancamento As DateTime
    Private _icConciliado As Boolean
    Private _icLancamentoFeitoPeloSistema As Boolean
    Private _noRecebimento As Int32
    Private _noReceita As Int32
    Private _icSincronizado As Boolean
    Private _noLancamentoCaixaGeral As Int32
    Private _noSequenciaLancamentoCaixa As Int32
    Private _vlLancamento As Decimal
    Private _vlSaldo As Decimal
    Private _dsAbertura As String
    Private _noSequencial As String
    Private _nmPessoa As String
    Private _cdPagamento As Int32
    Private _cdFuncionario As Int32
    Private _noContasAPagar As Int32
    Private _vlLancamentoFluxoCaixa As Decimal
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the save path in `_salvar` (Inclusao, Alteracao, or anything else) and decides
    ''' whether `_validar` runs the checksum check; no method here sets it, so callers must.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, `_validar` returns at once and skips every check, including the required-key
    ''' checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Connection or transaction context handed to every DAL call and shared with clones made by
    ''' `_clonarObjeto`.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag set by tracked setters; Nothing for a Boolean is False, so a new object starts
    ''' unmodified.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32

    ''' <summary>
    ''' Friend constructor, so instances are created only inside this assembly and always start with
    ''' a database context.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Pattern repeated by the tracked properties: the field is written and the dirty flag raised
    ''' only when the value differs, so assigning the same value again leaves `FoiAtualizado`
    ''' unchanged.
    ''' </summary>
    Public Property CdCaixa() As Int32
        Get
            Return _cdCaixa
        End Get
        Set(ByVal value As Int32)
            If Not _cdCaixa = value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB string equality treats Nothing and String.Empty as equal, so switching between them does
    ''' not mark the object dirty.
    ''' </summary>
    Public Property DsHistorico() As String
        Get
            Return _dsHistorico
        End Get
        Set(ByVal value As String)
            If Not _dsHistorico = value Then
                _dsHistorico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A DateTime has no null; `Nothing` here is DateTime.MinValue, which is what `_consultar`
    ''' stores for a NULL column.
    ''' </summary>
    Public Property DtConciliacao() As DateTime
        Get
            Return _dtConciliacao
        End Get
        Set(ByVal value As DateTime)
            If Not _dtConciliacao = value Then
                _dtConciliacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtLancamento() As DateTime
        Get
            Return _dtLancamento
        End Get
        Set(ByVal value As DateTime)
            If Not _dtLancamento = value Then
                _dtLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConciliado() As Boolean
        Get
            Return _icConciliado
        End Get
        Set(ByVal value As Boolean)
            If Not _icConciliado = value Then
                _icConciliado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcLancamentoFeitoPeloSistema() As Boolean
        Get
            Return _icLancamentoFeitoPeloSistema
        End Get
        Set(ByVal value As Boolean)
            If Not _icLancamentoFeitoPeloSistema = value Then
                _icLancamentoFeitoPeloSistema = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoRecebimento() As Int32
        Get
            Return _noRecebimento
        End Get
        Set(ByVal value As Int32)
            If Not _noRecebimento = value Then
                _noRecebimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoReceita() As Int32
        Get
            Return _noReceita
        End Get
        Set(ByVal value As Int32)
            If Not _noReceita = value Then
                _noReceita = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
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

    Public Property NoLancamentoCaixaGeral() As Int32
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(ByVal value As Int32)
            If Not _noLancamentoCaixaGeral = value Then
                _noLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequenciaLancamentoCaixa() As Int32
        Get
            Return _noSequenciaLancamentoCaixa
        End Get
        Set(ByVal value As Int32)
            If Not _noSequenciaLancamentoCaixa = value Then
                _noSequenciaLancamentoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlLancamento() As Decimal
        Get
            Return _vlLancamento
        End Get
        Set(ByVal value As Decimal)
            If Not _vlLancamento = value Then
                _vlLancamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSaldo() As Decimal
        Get
            Return _vlSaldo
        End Get
        Set(ByVal value As Decimal)
            If Not _vlSaldo = value Then
                _vlSaldo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsAbertura() As String
        Get
            Return _dsAbertura
        End Get
        Set(ByVal value As String)
            If Not _dsAbertura = value Then
                _dsAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequencial() As String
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

    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal value As String)
            If Not _nmPessoa = value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPagamento() As Int32
        Get
            Return _cdPagamento
        End Get
        Set(ByVal value As Int32)
            If Not _cdPagamento = value Then
                _cdPagamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionario() As Int32
        Get
            Return _cdFuncionario
        End Get
        Set(ByVal value As Int32)
            If Not _cdFuncionario = value Then
                _cdFuncionario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoContasAPagar() As Int32
        Get
            Return _noContasAPagar
        End Get
        Set(ByVal value As Int32)
            If Not _noContasAPagar = value Then
                _noContasAPagar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlLancamentoFluxoCaixa() As Decimal
        Get
            Return _vlLancamentoFluxoCaixa
        End Get
        Set(ByVal value As Decimal)
            If Not _vlLancamentoFluxoCaixa = value Then
                _vlLancamentoFluxoCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Untracked: the checksum is bookkeeping for `_validar`, so changing it never raises the dirty
    ''' flag.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Untracked like `NoCheckSum`; setting the edit mode does not count as a data change.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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
    ''' Read-only here; use `DefinirBDados` to swap the context after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields to their defaults, with strings set to String.Empty rather than
    ''' Nothing; the dirty flag, edit mode, sync flag, context, `CdFuncionario`, `NoContasAPagar`
    ''' and `VlLancamentoFluxoCaixa` keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdCaixa = Nothing
        _cdPessoaUsuaria = Nothing
        _dsHistorico = String.Empty
        _dtConciliacao = Nothing
        _dtLancamento = Nothing
        _icConciliado = Nothing
        _icLancamentoFeitoPeloSistema = Nothing
        _icSincronizado = Nothing
        _noLancamentoCaixaGeral = Nothing
        _noSequenciaLancamentoCaixa = Nothing
        _vlLancamento = Nothing
        _vlSaldo = Nothing
        _dsAbertura = String.Empty
        _noSequencial = String.Empty
        _noRecebimento = Nothing
        _noReceita = Nothing
        _nmPessoa = String.Empty
        _cdPagamento = Nothing
        _cdFuncionario = Nothing
        _noContasAPagar = Nothing
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Reports True only if a tracked setter changed a value since construction or since the last
    ''' `_consultar`.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    ''' <summary>
    ''' Loads the entry whose key is already set on this object and overwrites the fields from the
    ''' first row returned.
    ''' </summary>
    Friend Sub _consultar()
        ' With an Int32, `= Nothing` compares against 0, so a key of 0 counts as "not provided"
        ' and the query never runs.
        If Me.CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If Me.NoLancamentoCaixaGeral = Nothing Then
            Throw New Exception("Erro na consulta da LanCaixaGeral, não foi informado o código NoLancamentoCaixaGeral para pesquisa")
        End If
        ' A new DAL instance is obtained per call; no DAL is kept on the object.
        Dim LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL
        Dim DataReader As System.Data.Common.DbDataReader = Nothing
        Try
            ' Only the user code and the entry number filter the query; the remaining positional
            ' arguments are passed as Nothing or -1.
            DataReader = LanCaixaGeralDAL._consultar(BDados, Nothing, Me.CdPessoaUsuaria, Nothing, Nothing, Nothing, Nothing, -1, Me.NoLancamentoCaixaGeral)
            ' Only the first row is read; if none comes back, every field keeps its current value
            ' and the method still ends as a successful load.
            If (DataReader.Read()) Then
                ' Each column is checked for DBNull before conversion because
                ' CInt/CStr/CDate/CBool on DBNull would throw; NULL maps to the type's default (0,
                ' False, MinValue) or to String.Empty for text.
                If Not (DataReader.Item("Cd_Caixa") Is DBNull.Value) Then
                    Me.CdCaixa = CInt(DataReader.Item("Cd_Caixa"))
                Else
                    Me.CdCaixa = Nothing
                End If

                If Not (DataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                    ' Assigning through properties raises the dirty flag; that is harmless because
                    ' the flag is cleared once all columns are read.
                    Me.CdPessoaUsuaria = CInt(DataReader.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If Not (DataReader.Item("Ds_Historico") Is DBNull.Value) Then
                    Me.DsHistorico = CStr(DataReader.Item("Ds_Historico"))
                Else
                    Me.DsHistorico = String.Empty
                End If

                If Not (DataReader.Item("Dt_Conciliacao") Is DBNull.Value) Then
                    Me.DtConciliacao = CDate(DataReader.Item("Dt_Conciliacao"))
                Else
                    Me.DtConciliacao = Nothing
                End If

                If Not (DataReader.Item("Dt_Lancamento") Is DBNull.Value) Then
                    Me.DtLancamento = CDate(DataReader.Item("Dt_Lancamento"))
                Else
                    Me.DtLancamento = Nothing
                End If

                If Not (DataReader.Item("Ic_Conciliado") Is DBNull.Value) Then
                    Me.IcConciliado = CBool(DataReader.Item("Ic_Conciliado"))
                Else
                    Me.IcConciliado = Nothing
                End If

                If Not (DataReader.Item("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value) Then
                    Me.IcLancamentoFeitoPeloSistema = CBool(DataReader.Item("Ic_LancamentoFeitoPeloSistema"))
                Else
                    Me.IcLancamentoFeitoPeloSistema = Nothing
                End If

                If Not (DataReader.Item("Ic_Sincronizado") Is DBNull.Value) Then
                    Me.IcSincronizado = CBool(DataReader.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not (DataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value) Then
                    Me.NoLancamentoCaixaGeral = CInt(DataReader.Item("No_LancamentoCaixaGeral"))
                Else
                    Me.NoLancamentoCaixaGeral = Nothing
                End If

                If Not (DataReader.Item("No_SequenciaLancamentoCaixa") Is DBNull.Value) Then
                    Me.NoSequenciaLancamentoCaixa = CInt(DataReader.Item("No_SequenciaLancamentoCaixa"))
                Else
                    Me.NoSequenciaLancamentoCaixa = Nothing
                End If

                If Not (DataReader.Item("Vl_Lancamento") Is DBNull.Value) Then
                    Me.VlLancamento = CDec(DataReader.Item("Vl_Lancamento"))
                Else
                    Me.VlLancamento = Nothing
                End If

                If Not (DataReader.Item("Vl_Saldo") Is DBNull.Value) Then
                    Me.VlSaldo = CDec(DataReader.Item("Vl_Saldo"))
                Else
                    Me.VlSaldo = Nothing
                End If

                If Not (DataReader.Item("Ds_Abertura") Is DBNull.Value) Then
                    Me.DsAbertura = CStr(DataReader.Item("Ds_Abertura"))
                Else
                    Me.DsAbertura = String.Empty
                End If

                If Not (DataReader.Item("No_Sequencial") Is DBNull.Value) Then
                    Me.NoSequencial = CStr(DataReader.Item("No_Sequencial"))
                Else
                    Me.NoSequencial = String.Empty
                End If


                'Objetos de Apresentação

                If Not (DataReader.Item("Cd_Pagamento") Is DBNull.Value) Then
                    ' `NmPessoa`, `CdFuncionario`, `NoContasAPagar` and `VlLancamentoFluxoCaixa`
                    ' are not read from the row, so they keep whatever value they had before the
                    ' load.
                    Me.CdPagamento = CInt(DataReader.Item("Cd_Pagamento"))
                Else
                    Me.CdPagamento = Nothing
                End If

                ' The stored checksum is kept so that `_validar` can later compare it with the
                ' database's current value during an Alteracao save.
                If Not (DataReader.Item("No_CheckSum") Is DBNull.Value) Then
                    Me.NoCheckSum = CInt(DataReader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If
            ' Marks the object as freshly loaded, so `FoiAtualizado` is False right after a query
            ' even though every setter above ran.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure so the connection in `BDados` is
            ' not left with an open reader.
            If Not DataReader Is Nothing Then DataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches by edit mode; in any mode other than Inclusao or Alteracao the DAL's existence
    ''' check decides between update and insert.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then '' Inserção
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then '' Alteração
                Me._alterar()
            Else
                Dim LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL
                ' Example: with CdPessoaUsuaria 7 and NoLancamentoCaixaGeral 42, an existing row
                ' leads to `_alterar`, otherwise to `_incluir`. In this path the edit mode is not
                ' Alteracao, so `_validar` skips the checksum comparison.
                If LanCaixaGeralDAL._existe(BDados, Me.CdPessoaUsuaria, Me.NoLancamentoCaixaGeral) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Inserts this entry and returns its entry number, which may have been generated here.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL

            ' A zero entry number is replaced by one from the DAL before validation, so the
            ' required-number check in `_validar` passes for new entries.
            If Me.NoLancamentoCaixaGeral = Nothing Then
                Me.NoLancamentoCaixaGeral = Me._consultarIdentificadorLanCaixaGeral(LanCaixaGeralDAL)
            End If

            Me._validar()
            ' The whole object is passed, so the DAL reads the values to insert from the
            ' properties.
            LanCaixaGeralDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.NoLancamentoCaixaGeral
    End Function

    ''' <summary>
    ''' Updates the row only when the stored copy differs from this object; returns the entry number
    ''' after a write and 0 when nothing was written.
    ''' </summary>
    Friend Function _alterar() As Int32
        Try
            ' Validation runs before the change check, so a stale checksum or a missing key is
            ' reported even when no field differs.
            Me._validar()
            Dim LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL
            ' Costs one extra database read, because the comparison needs a freshly loaded clone.
            If Me._registroFoiAlterado() Then
                LanCaixaGeralDAL._alterar(BDados, Me)
            Else
                ' Exit Function leaves the Int32 result at its default, so the caller receives 0
                ' for "nothing to update".
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.NoLancamentoCaixaGeral
    End Function

    ''' <summary>
    ''' Deletes by the key pair only; neither `_validar` nor the checksum is consulted before the
    ''' delete.
    ''' </summary>
    Friend Sub _excluir()
        Try

            Dim LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL
            LanCaixaGeralDAL._excluir(BDados, Me.CdPessoaUsuaria, Me.NoLancamentoCaixaGeral)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True when the database row differs from this object in any of the twelve fields that
    ''' `_clonarObjeto` and `_objetoEIgual` cover.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        ' A clone is loaded instead of this object so that this object's pending values are not
        ' overwritten by `_consultar`.
        Dim LanCaixaGeralBOComBancoDeDados As LanCaixaGeralBO = Me._clonarObjeto()
        ' Throws if either key is 0. If no row matches, the clone keeps its copied values,
        ' compares equal, and `_alterar` therefore writes nothing.
        LanCaixaGeralBOComBancoDeDados._consultar()
        Return Not Me._objetoEIgual(LanCaixaGeralBOComBancoDeDados)
    End Function

    ''' <summary>
    ''' Copies only the twelve persisted fields, which include the key needed by `_consultar`;
    ''' checksum, edit mode, sync flag and display-only fields are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As LanCaixaGeralBO
        ' The clone shares this object's database context, so its reload runs on the same
        ' connection or transaction.
        Dim clone As LanCaixaGeralBO = New LanCaixaGeralBO(BDados)
        With clone
            .CdCaixa = Me.CdCaixa
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsHistorico = Me.DsHistorico
            .DtConciliacao = Me.DtConciliacao
            .DtLancamento = Me.DtLancamento
            .IcConciliado = Me.IcConciliado
            .IcLancamentoFeitoPeloSistema = Me.IcLancamentoFeitoPeloSistema
            .IcSincronizado = Me.IcSincronizado
            .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
            .NoSequenciaLancamentoCaixa = Me.NoSequenciaLancamentoCaixa
            .VlLancamento = Me.VlLancamento
            .VlSaldo = Me.VlSaldo

        End With

        Return clone
    End Function

    ''' <summary>
    ''' Compares the same twelve fields that `_clonarObjeto` copies and stops at the first
    ''' difference; changing only `DsAbertura`, `NoSequencial`, `CdPagamento` or another display
    ''' field never counts as an alteration.
    ''' </summary>
    Friend Function _objetoEIgual(LanCaixaGeralBO As LanCaixaGeralBO) As Boolean
        With LanCaixaGeralBO
            If Not .CdCaixa = Me.CdCaixa Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            ' String comparison here also treats Nothing and String.Empty as equal.
            If Not .DsHistorico = Me.DsHistorico Then Return False
            If Not .DtConciliacao = Me.DtConciliacao Then Return False
            If Not .DtLancamento = Me.DtLancamento Then Return False
            If Not .IcConciliado = Me.IcConciliado Then Return False
            If Not .IcLancamentoFeitoPeloSistema = Me.IcLancamentoFeitoPeloSistema Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral Then Return False
            If Not .NoSequenciaLancamentoCaixa = Me.NoSequenciaLancamentoCaixa Then Return False
            If Not .VlLancamento = Me.VlLancamento Then Return False
            If Not .VlSaldo = Me.VlSaldo Then Return False
            Return True
        End With
    End Function


    ''' <summary>
    ''' Asks the DAL for a new entry number; only `_incluir` calls it, and only when the current
    ''' number is 0.
    ''' </summary>
    Private Function _consultarIdentificadorLanCaixaGeral(ByRef dal As ILanCaixaGeralDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Gathers every failed rule into one list and throws a single ErroValidacaoException that
    ''' carries them all, rather than stopping at the first failure.
    ''' </summary>
    Private Sub _validar()


        Dim LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL
        Dim ListaExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' Synchronisation saves bypass validation completely, checksum included.
        If Me.IcSincronizando Then Exit Sub


        ' Optimistic concurrency: in Alteracao mode the checksum loaded by `_consultar` must still
        ' match the database. Example: stored 4 and current 5 gives a "registro desatualizado"
        ' entry.
        If (NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
            Dim NoCheckSumAtual As Int32 = LanCaixaGeralDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoLancamentoCaixaGeral)
            If Not NoCheckSumAtual = Me.NoCheckSum Then
                ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoLancamentoCaixaGeral", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If
        ' A user code of 0 counts as missing, the same rule that `_consultar` applies.
        If (Me.CdPessoaUsuaria = Nothing) Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no CaixaGeral"))
            existeErro = True
        End If
        If (Me.NoLancamentoCaixaGeral = Nothing) Then

            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoLancamentoCaixaGeral", "Obrigatório NoLancamentoCaixaGeral no CaixaGeral"))
            existeErro = True
        End If
        ' Example: with both keys 0 outside Alteracao mode, the list holds two entries and the
        ' message reads "Erro na validação da LanCaixaGeral 0".
        If (existeErro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da LanCaixaGeral {0}", Me.NoLancamentoCaixaGeral.ToString()), Nothing, ListaExceptionValidacaoVO)
        End If

    End Sub

    ''' <summary>
    ''' Recalculates balances for the user code passed as the argument rather than this object's own
    ''' `CdPessoaUsuaria`; the work is left to the DAL on the shared database context.
    ''' </summary>
    Friend Sub _atualizaSaldoCaixaGeral(ByVal CdPessoaUsuaria As Int32)
        Dim LanCaixaGeralDAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL
        LanCaixaGeralDAL._atualizaSaldoCaixaGeral(Me.BDados, CdPessoaUsuaria)
    End Sub
End Class
