''' <summary>
''' Holds one entry keyed by CdPessoaUsuaria plus NoLanCcBancaria, with bank, agency and account
''' codes, dates, amount and balance, and loads, saves and deletes it through an ILanCcBancariaDAL
''' obtained from FabricaDeDados. Most property setters raise a dirty flag only when the value
''' really changes, and _consultar clears that flag after loading, so FoiAtualizado reports edits
''' made since the last load. _salvar picks insert or update from NoEdicaoObjeto, or asks the DAL
''' whether the row exists when the mode is neither. Updates first run _validar, which can reject a
''' stale checksum, and then skip the write when a freshly reloaded clone compares equal. Deletion
''' through _excluir also removes the ChequeTroco tied to the same bank, agency, account and entry
''' number.
''' </summary>
Public Class LanCcBancariaBO
    Private _conexao As Common.DbConnection
    Private _cdAgencia As Int32
    Private _cdBanco As Int32
    Private _cdConta As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdTipoLanCCBancaria As Byte
    Private _dsHistorico As String
    Private _dtLanPrevisto As Date
    Private _dtLanRealizado As Date
    Private _icConciliado As Boolean
    Private _icLancamentoFeitoPeloSistema As Boolean
    Private _noLancamentoCcPessoa As Int32
    Private _cdPessoa As Int32
    Private _icSincronizado As Boolean
    Private _idLancamento As String
    Private _nmFavorecido As String
    Private _noLanCcBancaria As Int32
    Private _vlLancamento As Decimal
    Private _vlSaldo As Decimal
    Private _nmTipoLanCcBancaria As String
    Private _noReceita As Int32
    Private _nmPessoa As String
    Private _cdPagamento As Int32
    Private _noContasAPagar As Int32
    Private _cdUsuarioConciliacao As Int32
    Private _cdConciliacaoOFX As Int32
    Private _dsObservacao As String
    Private _icColetaDeSangria As Boolean
    ''' <summary>
    ''' Set from No_CheckSum by _consultar and compared in _validar with the value the DAL currently
    ''' reports, so an update made from an outdated load is refused.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the path in _salvar (Inclusao, Alteracao or existence check) and turns the checksum
    ''' test in _validar on only for Alteracao.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once, so none of its checks run, not even the checksum test.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag read by FoiAtualizado; the tracked setters set it and _consultar clears it at the
    ''' end of a load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Int32

    ''' <summary>
    ''' Friend constructor; every DAL call on this object passes the BancoDeDados given here, or the
    ''' one given later to DefinirBDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdAgencia() As Int32
        Get
            Return Me._cdAgencia
        End Get
        Set(value As Int32)
            ' Sets the flag only on a real change, so assigning the value already held leaves
            ' FoiAtualizado unchanged; the other tracked properties below follow this pattern.
            If Not Me._cdAgencia = value Then
                Me._cdAgencia = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco() As Int32
        Get
            Return Me._cdBanco
        End Get
        Set(value As Int32)
            If Not Me._cdBanco = value Then
                Me._cdBanco = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As Int32
        Get
            Return Me._cdConta
        End Get
        Set(value As Int32)
            If Not Me._cdConta = value Then
                Me._cdConta = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If Not Me._cdPessoaUsuaria = value Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoLanCCBancaria() As Byte
        Get
            Return Me._cdTipoLanCCBancaria
        End Get
        Set(value As Byte)
            If Not Me._cdTipoLanCCBancaria = value Then
                Me._cdTipoLanCCBancaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsHistorico() As String
        Get
            Return Me._dsHistorico
        End Get
        Set(value As String)
            ' VB string "=" treats Nothing and String.Empty as equal, so switching between the two
            ' does not count as an edit.
            If Not Me._dsHistorico = value Then
                Me._dsHistorico = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtLanPrevisto() As Date
        Get
            Return Me._dtLanPrevisto
        End Get
        Set(value As Date)
            If Not Me._dtLanPrevisto = value Then
                Me._dtLanPrevisto = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtLanRealizado() As Date
        Get
            Return Me._dtLanRealizado
        End Get
        Set(value As Date)
            If Not Me._dtLanRealizado = value Then
                Me._dtLanRealizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcConciliado() As Boolean
        Get
            Return Me._icConciliado
        End Get
        Set(value As Boolean)
            If Not Me._icConciliado = value Then
                Me._icConciliado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcLancamentoFeitoPeloSistema() As Boolean
        Get
            Return Me._icLancamentoFeitoPeloSistema
        End Get
        Set(value As Boolean)
            If Not Me._icLancamentoFeitoPeloSistema = value Then
                Me._icLancamentoFeitoPeloSistema = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLancamentoCcPessoa() As Int32
        Get
            Return Me._noLancamentoCcPessoa
        End Get
        Set(value As Int32)
            If Not Me._noLancamentoCcPessoa = value Then
                Me._noLancamentoCcPessoa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoa() As Int32
        Get
            Return Me._cdPessoa
        End Get
        Set(value As Int32)
            If Not Me._cdPessoa = value Then
                Me._cdPessoa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(value As Boolean)
            If Not Me._icSincronizado = value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdLancamento() As String
        Get
            Return Me._idLancamento
        End Get
        Set(value As String)
            If Not Me._idLancamento = value Then
                Me._idLancamento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFavorecido() As String
        Get
            Return Me._nmFavorecido
        End Get
        Set(value As String)
            If Not Me._nmFavorecido = value Then
                Me._nmFavorecido = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLanCcBancaria() As Int32
        Get
            Return Me._noLanCcBancaria
        End Get
        Set(value As Int32)
            If Not Me._noLanCcBancaria = value Then
                Me._noLanCcBancaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlLancamento() As Decimal
        Get
            Return Me._vlLancamento
        End Get
        Set(value As Decimal)
            If Not Me._vlLancamento = value Then
                Me._vlLancamento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlSaldo() As Decimal
        Get
            Return Me._vlSaldo
        End Get
        Set(value As Decimal)
            If Not Me._vlSaldo = value Then
                Me._vlSaldo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTipoLanCcBancaria() As String
        Get
            Return Me._nmTipoLanCcBancaria
        End Get
        Set(value As String)
            If Not Me._nmTipoLanCcBancaria = value Then
                Me._nmTipoLanCcBancaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoReceita() As Int32
        Get
            Return Me._noReceita
        End Get
        Set(value As Int32)
            If Not Me._noReceita = value Then
                Me._noReceita = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmPessoa() As String
        Get
            Return Me._nmPessoa
        End Get
        Set(value As String)
            If Not Me._nmPessoa = value Then
                Me._nmPessoa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPagamento() As Int32
        Get
            Return Me._cdPagamento
        End Get
        Set(value As Int32)
            If Not Me._cdPagamento = value Then
                Me._cdPagamento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoContasAPagar() As Int32
        Get
            Return Me._noContasAPagar
        End Get
        Set(value As Int32)
            If Not Me._noContasAPagar = value Then
                Me._noContasAPagar = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUsuarioConciliacao() As Int32
        Get
            Return Me._cdUsuarioConciliacao
        End Get
        Set(value As Int32)
            If Not Me._cdUsuarioConciliacao = value Then
                Me._cdUsuarioConciliacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConciliacaoOFX() As Int32
        Get
            Return Me._cdConciliacaoOFX
        End Get
        Set(value As Int32)
            If Not Me._cdConciliacaoOFX = value Then
                Me._cdConciliacaoOFX = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao() As String
        Get
            Return Me._dsObservacao
        End Get
        Set(value As String)
            If Not Me._dsObservacao = value Then
                Me._dsObservacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcColetaDeSangria() As Boolean
        Get
            Return Me._icColetaDeSangria
        End Get
        Set(value As Boolean)
            If Not Me._icColetaDeSangria = value Then
                Me._icColetaDeSangria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Int32)
            ' No comparison and no dirty flag here, so loading or setting the checksum never makes
            ' the object look edited.
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            ' Untracked like NoCheckSum: changing the edit mode does not mark the object as
            ' updated.
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            ' Untracked, so toggling the synchronising state does not mark the object as edited.
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


    ''' <summary>
    ''' Writes the fields directly and does not use the setters, so the dirty flag keeps its current
    ''' value; the edit mode, synchronising flag, IcColetaDeSangria, NoReceita and DsObservacao are
    ''' not reset.
    ''' </summary>
    Public Sub Limpar()
        Me._cdAgencia = 0
        Me._cdBanco = 0
        Me._cdConta = 0
        Me._cdPessoaUsuaria = 0
        Me._cdTipoLanCCBancaria = 0
        Me._dsHistorico = String.Empty
        ' Nothing for a Date is Date.MinValue (1/1/0001), the same value _validar treats as a
        ' missing DtLanPrevisto.
        Me._dtLanPrevisto = Nothing
        Me._dtLanRealizado = Nothing
        ' Nothing for Boolean is False and, for the Decimal fields below, it is 0.
        Me._icConciliado = Nothing
        Me._icLancamentoFeitoPeloSistema = Nothing
        Me._icSincronizado = Nothing
        Me._idLancamento = String.Empty
        Me._nmFavorecido = String.Empty
        Me._noLanCcBancaria = 0
        Me._vlLancamento = Nothing
        Me._vlSaldo = Nothing
        Me._nmTipoLanCcBancaria = String.Empty
        Me._nmPessoa = String.Empty
        Me._cdPagamento = 0
        Me._noContasAPagar = 0
        Me._noLancamentoCcPessoa = 0
        Me._cdPessoa = 0
        Me._cdConciliacaoOFX = 0
        Me._cdUsuarioConciliacao = 0
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the database context used by later DAL calls and by any clone or helper object built
    ''' from this instance.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Both key parts must be non-zero, because they are the only lookup values sent to the DAL; a
    ''' zero in either throws before any query runs.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da LanCcBancaria, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If Me.NoLanCcBancaria = 0 Then
            Throw New Exception("Erro na consulta da LanCcBancaria, não foi informado o código NoLanCcBancaria para pesquisa")
        End If
        Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL
        Dim Dr As Common.DbDataReader = Nothing
        Try
            ' Only the two key values are given; the last two arguments are passed as Nothing.
            Dr = Dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria, Nothing, Nothing)
            ' Reads only the first row. If no row matches, the properties keep their earlier
            ' values, but the dirty flag is still cleared below.
            If Dr.Read Then
                '
                If Not Dr("Cd_Agencia") Is DBNull.Value Then
                    Me.CdAgencia = ((Dr("Cd_Agencia")))
                Else
                    ' For Int32 properties Nothing is 0, so a NULL column cannot be told apart
                    ' from a stored zero.
                    Me.CdAgencia = Nothing
                End If
                '
                If Not Dr("Cd_Banco") Is DBNull.Value Then
                    Me.CdBanco = ((Dr("Cd_Banco")))
                Else
                    Me.CdBanco = Nothing
                End If
                '
                If Not Dr("Cd_Conta") Is DBNull.Value Then
                    Me.CdConta = ((Dr("Cd_Conta")))
                Else
                    Me.CdConta = Nothing
                End If
                '
                If Not Dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = ((Dr("Cd_PessoaUsuaria")))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                '
                If Not Dr("Cd_TipoLanCCBancaria") Is DBNull.Value Then
                    ' The column is narrowed to Byte by implicit conversion, so a value outside 0
                    ' to 255 raises an overflow error here.
                    Me.CdTipoLanCCBancaria = ((Dr("Cd_TipoLanCCBancaria")))
                Else
                    Me.CdTipoLanCCBancaria = Nothing
                End If
                '
                If Not Dr("Ds_Historico") Is DBNull.Value Then
                    Me.DsHistorico = ((Dr("Ds_Historico")))
                Else
                    Me.DsHistorico = String.Empty
                End If
                '
                If Not Dr("Dt_LanPrevisto") Is DBNull.Value Then
                    Me.DtLanPrevisto = ((Dr("Dt_LanPrevisto")))
                Else
                    Me.DtLanPrevisto = Nothing
                End If
                '
                If Not Dr("Dt_LanRealizado") Is DBNull.Value Then
                    Me.DtLanRealizado = ((Dr("Dt_LanRealizado")))
                Else
                    Me.DtLanRealizado = Nothing
                End If
                '
                If Not Dr("Ic_Conciliado") Is DBNull.Value Then
                    Me.IcConciliado = ((Dr("Ic_Conciliado")))
                Else
                    Me.IcConciliado = Nothing
                End If
                '
                If Not Dr("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                    Me.IcLancamentoFeitoPeloSistema = ((Dr("Ic_LancamentoFeitoPeloSistema")))
                Else
                    Me.IcLancamentoFeitoPeloSistema = Nothing
                End If
                '
                If Not Dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = ((Dr("Ic_Sincronizado")))
                Else
                    Me.IcSincronizado = Nothing
                End If
                '
                If Not Dr("Id_Lancamento") Is DBNull.Value Then
                    Me.IdLancamento = ((Dr("Id_Lancamento")))
                Else
                    Me.IdLancamento = String.Empty
                End If
                '
                If Not Dr("Nm_Favorecido") Is DBNull.Value Then
                    Me.NmFavorecido = ((Dr("Nm_Favorecido")))
                Else
                    Me.NmFavorecido = String.Empty
                End If
                '
                If Not Dr("No_LanCcBancaria") Is DBNull.Value Then
                    Me.NoLanCcBancaria = ((Dr("No_LanCcBancaria")))
                Else
                    Me.NoLanCcBancaria = Nothing
                End If
                '
                If Not Dr("Vl_Lancamento") Is DBNull.Value Then
                    Me.VlLancamento = ((Dr("Vl_Lancamento")))
                Else
                    Me.VlLancamento = Nothing
                End If
                '
                If Not Dr("Vl_Saldo") Is DBNull.Value Then
                    Me.VlSaldo = ((Dr("Vl_Saldo")))
                Else
                    Me.VlSaldo = Nothing
                End If
                '
                If Not Dr("Cd_ConciliacaoOFX") Is DBNull.Value Then
                    Me.CdConciliacaoOFX = ((Dr("Cd_ConciliacaoOFX")))
                Else
                    Me.CdConciliacaoOFX = Nothing
                End If
                '
                If Not Dr("No_CheckSum") Is DBNull.Value Then
                    ' Loads the checksum that _validar compares against the database when the
                    ' object is later saved as an Alteracao.
                    Me.NoCheckSum = ((Dr("No_CheckSum")))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Clearing the flag only after every setter has run makes a freshly loaded object
            ' report FoiAtualizado as False.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is always closed before control leaves
            ' the method.
            If Not Dr Is Nothing Then
                Dr.Close()
            End If
        End Try
    End Sub

    Friend Function _salvar() As Int32
        Try
            ' An explicit Inclusao or Alteracao mode skips the existence check; any other mode
            ' queries the DAL with the current keys to decide.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                Return Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                Return Me._alterar()
            Else
                Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL
                ' In this branch the mode is not Alteracao, so _alterar runs without the stale
                ' checksum test in _validar.
                If Dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria) Then
                    Return Me._alterar()
                Else
                    Return Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _incluir() As Int32
        Try
            Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL
            ' A zero number means no key yet: the DAL supplies the next identifier before
            ' validation, so the required NoLanCcBancaria check then passes.
            If Me.NoLanCcBancaria = 0 Then
                ' Assigned before _validar runs, so if validation then fails the object keeps the
                ' new number. For example, with CdBanco 0 and an assigned number of 57, the error
                ' reads "Erro na validação da LanCcBancaria 57".
                Me.NoLanCcBancaria = Me._consultarIdentificadorLanCcBancaria(Dal)
            End If
            Me._validar()
            Dal._incluir(Me.BDados, Me)
            ' Returns the key that was written, whether it was supplied by the caller or generated
            ' above.
            Return Me.NoLanCcBancaria
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar() As Int32
        Try
            ' Validation comes before the comparison, so a stale checksum or a missing required
            ' field throws even if nothing was changed.
            Me._validar()
            Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL
            ' Compares with a copy reloaded from the database rather than trusting the dirty flag,
            ' so the update runs only when stored and in-memory values differ.
            If Me._registroFoiAlterado() Then
                Dal._alterar(Me.BDados, Me)
            Else
                ' Nothing for Int32 is 0, so callers get 0 when no update was needed and the entry
                ' number when one was written.
                Return Nothing
            End If
            Return Me.NoLanCcBancaria
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL
            ' The ChequeTroco is removed first, and only when all three account codes are
            ' positive; otherwise only the entry itself is deleted.
            If Me.CdBanco > 0 AndAlso Me.CdAgencia > 0 AndAlso Me.CdConta > 0 Then
                Me._excluirChequeTroco()
            End If
            Dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone shares this object's keys and BDados, so reloading it fetches the same stored
        ' row while this object's pending values stay untouched.
        Dim _clone As LanCcBancariaBO = Me._clonarObjeto
        ' If no stored row matches, the clone keeps the copied values, compares equal, and
        ' _alterar then skips the write.
        _clone._consultar()
        Return Not Me._objetoEIgual(_clone)
    End Function

    Friend Function _clonarObjeto() As LanCcBancariaBO
        ' Only the persisted subset is copied; NoCheckSum, NoEdicaoObjeto, IcSincronizando,
        ' IcColetaDeSangria and the display-name fields keep their defaults in the copy.
        Dim ret As New LanCcBancariaBO(Me.BDados)
        With ret
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdConta = Me.CdConta
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoLanCCBancaria = Me.CdTipoLanCCBancaria
            .DsHistorico = Me.DsHistorico
            .DtLanPrevisto = Me.DtLanPrevisto
            .DtLanRealizado = Me.DtLanRealizado
            .IcConciliado = Me.IcConciliado
            .IcLancamentoFeitoPeloSistema = Me.IcLancamentoFeitoPeloSistema
            .IcSincronizado = Me.IcSincronizado
            .IdLancamento = Me.IdLancamento
            .NmFavorecido = Me.NmFavorecido
            .NoLanCcBancaria = Me.NoLanCcBancaria
            .VlLancamento = Me.VlLancamento
            .VlSaldo = Me.VlSaldo
            ' _consultar does not read this column, so after the reload the clone still holds this
            ' copied value and the matching check in _objetoEIgual always sees equal values.
            .CdUsuarioConciliacao = Me.CdUsuarioConciliacao
            .CdConciliacaoOFX = Me.CdConciliacaoOFX
        End With
        Return ret
    End Function

    ''' <summary>
    ''' Stops at the first differing field. String fields use VB "=", so Nothing and an empty string
    ''' count as equal; Date and Decimal values must match exactly.
    ''' </summary>
    Friend Function _objetoEIgual(LanCcBancariaBO As LanCcBancariaBO) As Boolean
        With LanCcBancariaBO
            If Not .CdAgencia = Me.CdAgencia Then Return False
            If Not .CdBanco = Me.CdBanco Then Return False
            If Not .CdConta = Me.CdConta Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdTipoLanCCBancaria = Me.CdTipoLanCCBancaria Then Return False
            If Not .DsHistorico = Me.DsHistorico Then Return False
            If Not .DtLanPrevisto = Me.DtLanPrevisto Then Return False
            If Not .DtLanRealizado = Me.DtLanRealizado Then Return False
            If Not .IcConciliado = Me.IcConciliado Then Return False
            If Not .IcLancamentoFeitoPeloSistema = Me.IcLancamentoFeitoPeloSistema Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .IdLancamento = Me.IdLancamento Then Return False
            If Not .NmFavorecido = Me.NmFavorecido Then Return False
            If Not .NoLanCcBancaria = Me.NoLanCcBancaria Then Return False
            If Not .VlLancamento = Me.VlLancamento Then Return False
            If Not .VlSaldo = Me.VlSaldo Then Return False
            If Not .CdUsuarioConciliacao = Me.CdUsuarioConciliacao Then Return False
            If Not .CdConciliacaoOFX = Me.CdConciliacaoOFX Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorLanCcBancaria(ByRef dal As ILanCcBancariaDAL) As Int32
        ' The DAL alone decides the next number; this object does no range or uniqueness check of
        ' its own on it.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL
        Dim lst As New List(Of ExceptionValidacaoVO)
        Dim hasError As Boolean = False
        ' The early return happens before any check, so while synchronising, even missing keys and
        ' a stale checksum are accepted.
        If Me.IcSincronizando Then
            Return
        End If
        ' Runs an extra DAL read only for Alteracao; if the stored checksum differs from the
        ' loaded one, for example 12 in the database against 11 on the object, the update is
        ' refused as outdated.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao AndAlso Not Dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria) = Me.NoCheckSum Then
            lst.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            hasError = True
        End If
        ' Comparing an Int32 with Nothing means comparing it with 0, so each key check below
        ' rejects a zero value.
        If Me.CdPessoaUsuaria = Nothing Then
            lst.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria no LanCcBancaria"))
            hasError = True
        End If
        If Me.NoLanCcBancaria = Nothing Then
            lst.Add(New ExceptionValidacaoVO("NoLanCcBancaria", "Obrigatório NoLanCcBancaria no LanCcBancaria"))
            hasError = True
        End If
        If Me.CdBanco = Nothing Then
            lst.Add(New ExceptionValidacaoVO("CdBanco", "Obrigatório CdBanco no LanCcBancaria"))
            hasError = True
        End If
        If Me.CdAgencia = Nothing Then
            lst.Add(New ExceptionValidacaoVO("CdAgencia", "Obrigatório CdAgencia no LanCcBancaria"))
            hasError = True
        End If
        If Me.CdConta = Nothing Then
            lst.Add(New ExceptionValidacaoVO("CdConta", "Obrigatório CdConta no LanCcBancaria"))
            hasError = True
        End If
        ' Looks up the entry type with its own _consultar; the result is not inspected here, so
        ' only an exception from that lookup can stop validation at this step.
        Dim TipoLanCCBancariaBO_teste As New TipoLanCCBancariaBO(Me.BDados)
        With TipoLanCCBancariaBO_teste
            .CdTipoLanCCBancaria = Me.CdTipoLanCCBancaria
            ._consultar()
        End With
        ' Entries flagged IcColetaDeSangria skip the amount check; for the rest, a VlLancamento of
        ' exactly 0 counts as missing.
        If Not Me.IcColetaDeSangria Then
            If (Me.VlLancamento = Nothing) Then
                lst.Add(New ExceptionValidacaoVO("VlLancamento", "Obrigatório VlLancamento no LanCcBancaria"))
                hasError = True
            End If
        End If
        ' Date compared with Nothing is a test against Date.MinValue, so only an unset forecast
        ' date fails.
        If (Me.DtLanPrevisto = Nothing) Then
            lst.Add(New ExceptionValidacaoVO("DtLanPrevisto", "Obrigatório DtLanPrevisto no LanCcBancaria"))
            hasError = True
        End If
        ' Every failed rule has been collected, so a single ErroValidacaoException carries all
        ' field errors together instead of stopping at the first.
        If hasError Then Throw New ErroValidacaoException(String.Format("Erro na validação da LanCcBancaria {0}", Me.NoLanCcBancaria.ToString), Nothing, lst)
    End Sub

    Friend Function _regraQueImpedemExclusao() As String
        Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL

        ' Returns the DAL's text for rules that block deletion; this method neither deletes nor
        ' throws on its own.
        Return Dal._regraQueImpedemExclusao(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
    End Function

    Friend Sub _excluirLanCcBancaria()
        Dim Dal As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL
        ' Deletes through the DAL's own routine only and, unlike _excluir, does not touch any
        ' ChequeTroco.
        Dal._excluirLanCcBancaria(Me.BDados, Me.CdPessoaUsuaria, Me.NoLanCcBancaria)
    End Sub

    Private Sub _excluirChequeTroco()
        ' Built on the same BDados, so the ChequeTroco lookup and deletion use the same database
        ' context as the entry.
        Dim _chequeTroco As New ChequeTrocoBO(Me.BDados)
        With _chequeTroco
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdBanco = Me.CdBanco
            .CdAgencia = Me.CdAgencia
            .CdConta = Me.CdConta
            .NoLanCcBancaria = Me.NoLanCcBancaria
            ' The ChequeTroco is identified by the user code, the three account codes and this
            ' entry number; it is loaded before its _excluir is called.
            ._consultar()
            ._excluir()
        End With
    End Sub

End Class
