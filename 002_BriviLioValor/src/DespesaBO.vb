''' <summary>
''' Holds one expense record (despesa) in memory, loads it from and writes it to the data layer, and
''' manages the item rows (ItemDespesaBO) filed under it. Each persistence step asks FabricaDeDados
''' for a fresh IDespesaDAL or IItemDespesaDAL and passes it the shared BancoDeDados in _BDados,
''' which the constructor or DefinirBDados must set before any load or save. Property setters raise
''' a dirty flag whenever a value actually changes, and both _consultar overloads clear it after
''' filling the object from a reader. Saving goes through _salvar, which picks _incluir or _alterar
''' from NoEdicaoObjeto or, failing that, from whether the row exists. Both run _validar before
''' calling the DAL, and _alterar writes only when a fresh read of the stored row differs from the
''' object. Deleting checks the DAL's exclusion message, removes the items, then removes the
''' expense.
''' </summary>
Public Class DespesaBO

    Dim _cdDespesa As Integer
    Dim _cdFornecedor As Integer
    Dim _cdPessoaUsuaria As Integer
    Dim _cdSeqDespesa As Integer
    Dim _dsDespesa As String
    Dim _dtInclusao As Date
    Dim _dtLancamento As Date
    Dim _icLancamentoFeitoPeloSistema As Boolean
    Dim _icSincronizado As Boolean
    Dim _noDespesa As Integer
    Dim _noNota As Integer
    Dim _noTipoDespesa As Integer
    Dim _vlTotal As Decimal
    Dim _nmFornecedor As String
    Dim _cdTipoDocumentoDespesa As Integer
    Dim _nmTipoDocumentoDespesa As String
    Dim _dtPagamento As Date
    ''' <summary>
    ''' Version value read with the row. During an Alterar edit, _validar compares it with the
    ''' stored value, and its setter does not raise the dirty flag.
    ''' </summary>
    Dim _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode set by the caller. _salvar dispatches on it, and _validar runs the checksum
    ''' comparison only when it is Alterar.
    ''' </summary>
    Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and skips every check, including the required keys.
    ''' </summary>
    Dim _icSincronizando As Boolean

    ''' <summary>
    ''' Database context shared by this object and by every item or clone it creates; each DAL call
    ''' receives it.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag; Nothing on a Boolean yields False. The tracked setters set it and either
    ''' _consultar clears it at the end. Limpar leaves it alone because it writes the backing fields
    ''' directly.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = Nothing
    Dim _idConexaoCarregada As Integer

#Region " Construtores "

    ''' <summary>
    ''' Declared Friend, so only code in the same assembly can construct one. The context passed
    ''' here is what BDados returns until DefinirBDados replaces it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' Every tracked setter below has this shape: the field and the dirty flag change only when the
    ''' new value differs. Assigning CdDespesa = 5 to an object already holding 5 leaves
    ''' FoiAtualizado as it was.
    ''' </summary>
    Public Property CdDespesa() As Integer
        Get
            Return _cdDespesa
        End Get
        Set(ByVal Value As Integer)
            If Not _cdDespesa = Value Then
                _cdDespesa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFornecedor() As Integer
        Get
            Return _cdFornecedor
        End Get
        Set(ByVal Value As Integer)
            If Not _cdFornecedor = Value Then
                _cdFornecedor = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If Not _cdPessoaUsuaria = Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSeqDespesa() As Integer
        Get
            Return _cdSeqDespesa
        End Get
        Set(ByVal Value As Integer)
            If Not _cdSeqDespesa = Value Then
                _cdSeqDespesa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Under VB string equality, Nothing and String.Empty compare equal, so switching between them
    ''' does not mark the object as changed.
    ''' </summary>
    Public Property DsDespesa() As String
        Get
            Return _dsDespesa
        End Get
        Set(ByVal Value As String)
            If Not _dsDespesa = Value Then
                _dsDespesa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtInclusao() As Date
        Get
            Return _dtInclusao
        End Get
        Set(ByVal Value As Date)
            If Not _dtInclusao = Value Then
                _dtInclusao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtLancamento() As Date
        Get
            Return _dtLancamento
        End Get
        Set(ByVal Value As Date)
            If Not _dtLancamento = Value Then
                _dtLancamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcLancamentoFeitoPeloSistema() As Boolean
        Get
            Return _icLancamentoFeitoPeloSistema
        End Get
        Set(ByVal Value As Boolean)
            If Not _icLancamentoFeitoPeloSistema = Value Then
                _icLancamentoFeitoPeloSistema = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If Not _icSincronizado = Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoDespesa() As Integer
        Get
            Return _noDespesa
        End Get
        Set(ByVal Value As Integer)
            If Not _noDespesa = Value Then
                _noDespesa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal Value As Integer)
            If Not _noNota = Value Then
                _noNota = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoDespesa() As Integer
        Get
            Return _noTipoDespesa
        End Get
        Set(ByVal Value As Integer)
            If Not _noTipoDespesa = Value Then
                _noTipoDespesa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotal() As Decimal
        Get
            Return _vlTotal
        End Get
        Set(ByVal Value As Decimal)
            If Not _vlTotal = Value Then
                _vlTotal = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFornecedor() As String
        Get
            Return _nmFornecedor
        End Get
        Set(ByVal Value As String)
            If Not _nmFornecedor = Value Then
                _nmFornecedor = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoDocumentoDespesa() As Integer
        Get
            Return _cdTipoDocumentoDespesa
        End Get
        Set(ByVal Value As Integer)
            If Not _cdTipoDocumentoDespesa = Value Then
                _cdTipoDocumentoDespesa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTipoDocumentoDespesa() As String
        Get
            Return _nmTipoDocumentoDespesa
        End Get
        Set(ByVal Value As String)
            If Not _nmTipoDocumentoDespesa = Value Then
                _nmTipoDocumentoDespesa = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtPagamento() As Date
        Get
            Return _dtPagamento
        End Get
        Set(ByVal Value As Date)
            If Not _dtPagamento = Value Then
                _dtPagamento = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the properties above, this setter and the next two assign unconditionally and never
    ''' raise the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

#End Region

#Region "Propriedades do Relacionamento"


#End Region

#Region " Métodos "

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the record fields to 0, String.Empty or Nothing (Date.MinValue for dates, 0D for
    ''' VlTotal) by writing the backing fields. The dirty flag, edit mode, synchronizing flag and
    ''' database context therefore keep their current values.
    ''' </summary>
    Public Sub Limpar()

        _cdDespesa = 0
        _cdFornecedor = 0
        _cdPessoaUsuaria = 0
        _cdSeqDespesa = 0
        _dsDespesa = String.Empty
        _dtInclusao = Nothing
        _dtLancamento = Nothing
        _icLancamentoFeitoPeloSistema = False
        _icSincronizado = False
        _noDespesa = 0
        _noNota = 0
        _noTipoDespesa = 0
        _vlTotal = Nothing
        _nmFornecedor = String.Empty
        _cdTipoDocumentoDespesa = 0
        _nmTipoDocumentoDespesa = String.Empty
        _dtPagamento = Nothing
        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' True when any tracked property changed since construction or since the last completed
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the context for later DAL calls. Items loaded by SalvarItemDespesa and
    ''' _excluirItemDespesa are given this same context.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Reloads the record keyed by CdPessoaUsuaria and NoDespesa. Both must be non-zero, or it
    ''' throws before any database access.
    ''' </summary>
    Friend Sub _consultar()

        If CdPessoaUsuaria = 0 OrElse NoDespesa = 0 Then
            Throw New Exception("Erro na consulta da Despesa, não foi informado o código para pesquisa")
        End If

        Dim dal As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL
        Dim drLeitor As Common.DbDataReader = Nothing

        Try
            ' The key values go into fixed positions of the DAL query. This overload fills the
            ' NoDespesa slot and leaves the CdSeqDespesa slot Nothing, the reverse of the other
            ' overload.
            drLeitor = dal._consultar(BDados, Nothing, CdPessoaUsuaria, Nothing, Nothing, Nothing, Nothing, "", NoDespesa, Nothing, Nothing)


            ' Only the first row is read. If there is none, every property keeps its current value
            ' and the method still clears the dirty flag.
            If drLeitor.Read Then

                ' Each column falls back to a type default on DBNull: 0 for numbers, String.Empty
                ' for text, Nothing for dates and False for flags.
                If Not drLeitor("Cd_Despesa") Is DBNull.Value Then
                    CdDespesa = drLeitor("Cd_Despesa")
                Else
                    CdDespesa = 0
                End If

                If Not drLeitor("Cd_Fornecedor") Is DBNull.Value Then
                    CdFornecedor = drLeitor("Cd_Fornecedor")
                Else
                    CdFornecedor = 0
                End If

                If Not drLeitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If Not drLeitor("Cd_SeqDespesa") Is DBNull.Value Then
                    CdSeqDespesa = drLeitor("Cd_SeqDespesa")
                Else
                    CdSeqDespesa = 0
                End If

                If Not drLeitor("Ds_Despesa") Is DBNull.Value Then
                    DsDespesa = drLeitor("Ds_Despesa")
                Else
                    DsDespesa = String.Empty
                End If

                If Not drLeitor("Dt_Inclusao") Is DBNull.Value Then
                    DtInclusao = drLeitor("Dt_Inclusao")
                Else
                    DtInclusao = Nothing
                End If

                If Not drLeitor("Dt_Lancamento") Is DBNull.Value Then
                    DtLancamento = drLeitor("Dt_Lancamento")
                Else
                    DtLancamento = Nothing
                End If

                If Not drLeitor("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                    IcLancamentoFeitoPeloSistema = drLeitor("Ic_LancamentoFeitoPeloSistema")
                Else
                    IcLancamentoFeitoPeloSistema = False
                End If

                If Not drLeitor("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = drLeitor("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If Not drLeitor("No_Despesa") Is DBNull.Value Then
                    NoDespesa = drLeitor("No_Despesa")
                Else
                    NoDespesa = 0
                End If

                If Not drLeitor("No_Nota") Is DBNull.Value Then
                    NoNota = drLeitor("No_Nota")
                Else
                    NoNota = 0
                End If

                If Not drLeitor("No_TipoDespesa") Is DBNull.Value Then
                    NoTipoDespesa = drLeitor("No_TipoDespesa")
                Else
                    NoTipoDespesa = 0
                End If

                If Not drLeitor("Vl_Total") Is DBNull.Value Then
                    VlTotal = drLeitor("Vl_Total")
                Else
                    VlTotal = 0
                End If

                If Not drLeitor("Nm_Fornecedor") Is DBNull.Value Then
                    NmFornecedor = drLeitor("Nm_Fornecedor")
                Else
                    NmFornecedor = String.Empty
                End If

                If Not drLeitor("Cd_TipoDocumentoDespesa") Is DBNull.Value Then
                    CdTipoDocumentoDespesa = drLeitor("Cd_TipoDocumentoDespesa")
                Else
                    CdTipoDocumentoDespesa = 0
                End If

                If Not drLeitor("Nm_TipoDocumentoDespesa") Is DBNull.Value Then
                    NmTipoDocumentoDespesa = drLeitor("Nm_TipoDocumentoDespesa")
                Else
                    NmTipoDocumentoDespesa = String.Empty
                End If

                If Not drLeitor("Dt_Pagamento") Is DBNull.Value Then
                    DtPagamento = drLeitor("Dt_Pagamento")
                Else
                    DtPagamento = Nothing
                End If

                If Not drLeitor("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = drLeitor("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Cleared after loading because the setters above raised the flag while copying the
            ' columns in.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is closed either way.
            If Not drLeitor Is Nothing Then
                drLeitor.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Incluir and Alterar force their path. Any other mode asks the DAL whether CdPessoaUsuaria
    ''' plus NoDespesa already exists, then updates or inserts. On that fallback path NoEdicaoObjeto
    ''' is not Alterar, so _validar skips the checksum comparison even when _alterar runs.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()

            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()

            Else
                Dim dal As IDespesaDAL
                dal = FabricaDeDados.FabricarDespesaDAL

                If dal._existe(BDados, CdPessoaUsuaria, NoDespesa) Then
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
    ''' Returns the NoDespesa the row was written with.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim dal As IDespesaDAL
            dal = FabricaDeDados.FabricarDespesaDAL

            ' Zero means no number yet, so the DAL supplies one before _validar runs. The
            ' required-field check on NoDespesa is then tested against the generated value, not
            ' the zero.
            If Me.NoDespesa = 0 Then
                Me.NoDespesa = _consultarIdentificadorDespesa(dal)
            End If
            ' CdSeqDespesa is filled the same way but independently, so a caller may supply one
            ' key and let the DAL generate the other.
            If Me.CdSeqDespesa = 0 Then
                Me.CdSeqDespesa = _consultarIdentificadorSeqDespesa(dal)
            End If


            Me._validar()


            ' The whole object is handed to the DAL, which reads what it needs from the
            ' properties.
            dal._incluir(Me.BDados, Me)

            Return NoDespesa

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object: NoDespesa after a write, or Nothing
    ''' when the early exit below is taken.
    ''' </summary>
    Friend Function _alterar()


        Try
            ' Validation runs before the change test, so a stale checksum or a missing key throws
            ' even when no field differs.
            Me._validar()

            Dim dal As IDespesaDAL
            dal = FabricaDeDados.FabricarDespesaDAL

            ' Costs an extra read: the stored row is reloaded into a clone and compared field by
            ' field. When they match, no update is sent.
            If Me._registroFoiAlterado Then


                dal._alterar(Me.BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return NoDespesa
    End Function

    ''' <summary>
    ''' The order matters. The DAL's exclusion check can stop the whole delete, the items are
    ''' removed before the expense row, and the expense delete is keyed by CdPessoaUsuaria and
    ''' NoDespesa.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim dal As IDespesaDAL
            dal = FabricaDeDados.FabricarDespesaDAL


            Me._validarExclusaoDaDespesa()

            ' Throws when CdPessoaUsuaria or CdSeqDespesa is zero, so the expense row is deleted
            ' only after its items could be looked up and removed.
            Me._excluirItemDespesa()

            dal._excluir(BDados, CdPessoaUsuaria, NoDespesa)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' The clone carries the same keys, so _consultar on it fetches the stored row. If no row is
    ''' found, the clone keeps the copied values, compares equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim DespesaBO As DespesaBO
        DespesaBO = Me._clonarObjeto()
        DespesaBO._consultar()

        Return Not Me._objetoEIgual(DespesaBO)

    End Function

    ''' <summary>
    ''' Copies the keys and the compared fields into a new object that shares this context.
    ''' NmFornecedor, NmTipoDocumentoDespesa, NoCheckSum, the edit mode and the synchronizing flag
    ''' are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As DespesaBO

        Dim DespesaBO As New DespesaBO(BDados)

        With DespesaBO
            .CdDespesa = Me.CdDespesa
            .CdFornecedor = Me.CdFornecedor
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSeqDespesa = Me.CdSeqDespesa
            .DsDespesa = Me.DsDespesa
            .DtInclusao = Me.DtInclusao
            .DtLancamento = Me.DtLancamento
            .IcLancamentoFeitoPeloSistema = Me.IcLancamentoFeitoPeloSistema
            .IcSincronizado = Me.IcSincronizado
            .NoDespesa = Me.NoDespesa
            .NoNota = Me.NoNota
            .NoTipoDespesa = Me.NoTipoDespesa
            .VlTotal = Me.VlTotal
            .CdTipoDocumentoDespesa = Me.CdTipoDocumentoDespesa
            .DtPagamento = Me.DtPagamento
        End With

        Return DespesaBO

    End Function

    ''' <summary>
    ''' Returns False at the first differing field and True only when all fifteen compared fields
    ''' match. The two display names and NoCheckSum take no part in the comparison.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal DespesaBO As DespesaBO) As Boolean

        With DespesaBO

            If Not .CdDespesa = Me.CdDespesa Then
                Return False
            ElseIf Not .CdFornecedor = Me.CdFornecedor Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdSeqDespesa = Me.CdSeqDespesa Then
                Return False
            ElseIf Not .DsDespesa = Me.DsDespesa Then
                Return False
            ElseIf Not .DtInclusao = Me.DtInclusao Then
                Return False
            ElseIf Not .DtLancamento = Me.DtLancamento Then
                Return False
            ElseIf Not .IcLancamentoFeitoPeloSistema = Me.IcLancamentoFeitoPeloSistema Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NoDespesa = Me.NoDespesa Then
                Return False
            ElseIf Not .NoNota = Me.NoNota Then
                Return False
            ElseIf Not .NoTipoDespesa = Me.NoTipoDespesa Then
                Return False
            ElseIf Not .VlTotal = Me.VlTotal Then
                ' Decimal equality ignores trailing zeros, so 10.5 and 10.50 count as equal.
                Return False
            ElseIf Not .CdTipoDocumentoDespesa = Me.CdTipoDocumentoDespesa Then
                Return False
            ElseIf Not .DtPagamento = Me.DtPagamento Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    ''' <summary>
    ''' Both helpers forward to the DAL passed in, using this object's context. _incluir calls them
    ''' only for keys still at zero.
    ''' </summary>
    Private Function _consultarIdentificadorSeqDespesa(ByRef dal As IDespesaDAL) As Integer
        Return dal._consultarIdentificadorSeqDespesa(Me.BDados)
    End Function

    Private Function _consultarIdentificadorDespesa(ByRef dal As IDespesaDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Closes the connection before the loop and again afterwards, even when a save throws. Items
    ''' are read with the current CdPessoaUsuaria and CdSeqDespesa, and each one is saved back
    ''' exactly as read.
    ''' </summary>
    Public Sub SalvarItemDespesa()
        Try

            BDados.FecharConexao()

            Dim listaItemDespesa As List(Of ItemDespesaBO)
            listaItemDespesa = _consultarItemDespesa()

            For Each item As ItemDespesaBO In listaItemDespesa
                With item
                    ' Assigned again so each item saves through this object's current context.
                    .DefinirBDados(BDados)
                    ._salvar()
                End With
            Next

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The parameters share names with this class's properties, so inside the method they refer to
    ''' the arguments, not to this expense's own values. The item is saved immediately and returned
    ''' as _salvar left it.
    ''' </summary>
    Friend Function _salvarItemDespesa(ByVal CdPessoaUsuaria As Integer, ByVal NoItemDespesa As Integer, ByVal CdSeqDespesa As Integer, ByVal CdContaGerencial As Integer, CdCentroDeResultado As Integer, ByVal VlLancamento As Decimal, ByVal NmHistoricoComplementar As String) As ItemDespesaBO

        Dim IitemDespesaBO As New ItemDespesaBO(Me.BDados)

        With IitemDespesaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoItemDespesa = NoItemDespesa
            .CdSeqDespesa = CdSeqDespesa
            .CdContaGerencial = CdContaGerencial
            .CdCentroDeResultado = CdCentroDeResultado
            .VlLancamento = VlLancamento
            .NmHistoricoComplementar = NmHistoricoComplementar

            ._salvar()
        End With

        Return IitemDespesaBO

    End Function

    ''' <summary>
    ''' Builds an item holding only its three keys and deletes it; nothing is read first.
    ''' </summary>
    Friend Sub _excluirItemDespesa(ByVal CdPessoaUsuaria As Integer, ByVal NoItemDespesa As Integer, ByVal CdSeqDespesa As Integer)

        Dim IitemDespesaBO As New ItemDespesaBO(Me.BDados)

        With IitemDespesaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoItemDespesa = NoItemDespesa
            .CdSeqDespesa = CdSeqDespesa

            ._excluir()
        End With

    End Sub

    ''' <summary>
    ''' Deletes every item returned for the current CdPessoaUsuaria and CdSeqDespesa, with one
    ''' _excluir call per item. With no items, the loop does nothing.
    ''' </summary>
    Friend Sub _excluirItemDespesa()

        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Obrigatorio CdPessoaUsuaria na pesquisa do ItemDespesa")
        End If

        If CdSeqDespesa = 0 Then
            Throw New Exception("Obrigatorio CdSeqDespesa na pesquisa do ItemDespesa")
        End If

        Dim listaItemDespesa As List(Of ItemDespesaBO)
        listaItemDespesa = _consultarItemDespesa()

        For Each item As ItemDespesaBO In listaItemDespesa
            With item
                .DefinirBDados(BDados)
                ._excluir()
            End With
        Next

    End Sub

    ''' <summary>
    ''' All three keys must be non-zero. If no row matches, the result is still a new item carrying
    ''' only its context and default values.
    ''' </summary>
    Friend Function _obterItemDespesa(ByVal CdPessoaUsuaria As Integer, ByVal NoItemDespesa As Integer, ByVal CdSeqDespesa As Integer) As ItemDespesaBO

        If CdPessoaUsuaria = 0 OrElse CdSeqDespesa = 0 OrElse NoItemDespesa = 0 Then
            Throw New Exception("Erro na consulta da ItemDespesa, não foi informado o código para pesquisa")
        End If

        Dim dal As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL
        Dim drLeitor As Common.DbDataReader = Nothing
        Dim IitemDespesaBO As New ItemDespesaBO(Me.BDados)

        Try
            drLeitor = dal._consultar(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, NoItemDespesa)

            If drLeitor.Read Then
                With IitemDespesaBO

                    If Not drLeitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not drLeitor("Cd_SeqDespesa") Is DBNull.Value Then
                        .CdSeqDespesa = drLeitor("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If

                    If Not drLeitor("No_ItemDespesa") Is DBNull.Value Then
                        .NoItemDespesa = drLeitor("No_ItemDespesa")
                    Else
                        .NoItemDespesa = 0
                    End If

                    If Not drLeitor("Cd_CentroDeResultado") Is DBNull.Value Then
                        .CdCentroDeResultado = drLeitor("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If

                    If Not drLeitor("Cd_ContaGerencial") Is DBNull.Value Then
                        .CdContaGerencial = drLeitor("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If

                    If Not drLeitor("Nm_HistoricoComplementar") Is DBNull.Value Then
                        .NmHistoricoComplementar = drLeitor("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If

                    If Not drLeitor("Vl_Lancamento") Is DBNull.Value Then
                        .VlLancamento = drLeitor("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If

                    If Not drLeitor("Nm_ContaGerencial") Is DBNull.Value Then
                        .NmContaGerencial = drLeitor("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If

                    If Not drLeitor("Nm_CentroDeResultado") Is DBNull.Value Then
                        .NmCentroDeResultado = drLeitor("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not drLeitor Is Nothing Then
                drLeitor.Close()
            End If
        End Try

        Return IitemDespesaBO

    End Function

    ''' <summary>
    ''' Recomputes VlTotal as the sum of the stored items' VlLancamento: items of 10.50 and 4.25
    ''' give 14.75, and no items give 0. Nothing is written back here. Because the reset to 0 goes
    ''' through the property, the dirty flag can rise even when the final sum equals the old total,
    ''' e.g. an old 14.75 reset to 0.
    ''' </summary>
    Friend Sub _calcularValores()


        Dim listaItemDespesa As New List(Of ItemDespesaBO)

        Me.VlTotal = 0

        listaItemDespesa = _consultarItemDespesa()


        For Each itemDespesa As ItemDespesaBO In listaItemDespesa

            Me.VlTotal += itemDespesa.VlLancamento

        Next


    End Sub

    ''' <summary>
    ''' Nothing is passed as the item number, unlike _obterItemDespesa, so the lookup is driven by
    ''' CdPessoaUsuaria and CdSeqDespesa. Each row read becomes a new item sharing this context, and
    ''' an empty result gives an empty list, never Nothing.
    ''' </summary>
    Friend Function _consultarItemDespesa() As List(Of ItemDespesaBO)

        Dim dal As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL
        Dim drLeitor As Common.DbDataReader = Nothing

        Dim lista As List(Of ItemDespesaBO) = New List(Of ItemDespesaBO)

        Try
            drLeitor = dal._consultar(Me.BDados, CdPessoaUsuaria, CdSeqDespesa, Nothing)

            While drLeitor.Read

                Dim itemDespesa As New ItemDespesaBO(Me.BDados)

                With itemDespesa

                    If Not drLeitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not drLeitor("Cd_SeqDespesa") Is DBNull.Value Then
                        .CdSeqDespesa = drLeitor("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If

                    If Not drLeitor("No_ItemDespesa") Is DBNull.Value Then
                        .NoItemDespesa = drLeitor("No_ItemDespesa")
                    Else
                        .NoItemDespesa = 0
                    End If

                    If Not drLeitor("Cd_CentroDeResultado") Is DBNull.Value Then
                        .CdCentroDeResultado = drLeitor("Cd_CentroDeResultado")
                    Else
                        .CdCentroDeResultado = 0
                    End If

                    If Not drLeitor("Cd_ContaGerencial") Is DBNull.Value Then
                        .CdContaGerencial = drLeitor("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If

                    If Not drLeitor("Nm_HistoricoComplementar") Is DBNull.Value Then
                        .NmHistoricoComplementar = drLeitor("Nm_HistoricoComplementar")
                    Else
                        .NmHistoricoComplementar = String.Empty
                    End If

                    If Not drLeitor("Vl_Lancamento") Is DBNull.Value Then
                        .VlLancamento = drLeitor("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If

                    If Not drLeitor("Nm_ContaGerencial") Is DBNull.Value Then
                        .NmContaGerencial = drLeitor("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If

                    If Not drLeitor("Nm_CentroDeResultado") Is DBNull.Value Then
                        .NmCentroDeResultado = drLeitor("Nm_CentroDeResultado")
                    Else
                        .NmCentroDeResultado = String.Empty
                    End If

                End With

                lista.Add(itemDespesa)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not drLeitor Is Nothing Then
                drLeitor.Close()
            End If
        End Try

        Return lista

    End Function

#End Region

#Region " Validações "

    ''' <summary>
    ''' Collects every failure into one list and throws a single ErroValidacaoException carrying all
    ''' of them, so a caller sees checksum and missing-key errors together.
    ''' </summary>
    Private Sub _validar()

        Dim despesaDal As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL

        Dim listaDeExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim icTipoRestricao As Boolean = False

        If IcSincronizando Then
            Return
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' With a stored checksum of 7 and a NoCheckSum of 5, an error is added. If NoCheckSum
            ' came from _consultar and no save happened in between, the two match and the case is
            ' skipped.
            Select Case despesaDal._obterNoCheckSum(Me.BDados, CdPessoaUsuaria, NoDespesa)
                Case Is <> NoCheckSum
                    listaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoEntrada", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    icTipoRestricao = True
            End Select
        End If

        If CdPessoaUsuaria = 0 Then
            listaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icTipoRestricao = True
        End If

        If NoDespesa = 0 Then
            listaDeExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoDespesa", "Obrigatório"))
            icTipoRestricao = True
        End If

        If icTipoRestricao Then
            ' The message identifies the record by CdSeqDespesa, while the checks themselves test
            ' NoDespesa.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Despesas {0}", CdSeqDespesa.ToString), Nothing, listaDeExceptionValidacaoVO)
        End If

    End Sub

    ''' <summary>
    ''' The DAL decides whether deletion is allowed and returns a reason. Any non-empty text aborts
    ''' the delete with that reason appended. Under VB string comparison, a Nothing result counts as
    ''' empty and lets the delete proceed.
    ''' </summary>
    Private Sub _validarExclusaoDaDespesa()

        Dim despesaDal As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL
        Dim msgErro As String = despesaDal._validarExclusaoDaDespesa(Me.BDados, Me.CdPessoaUsuaria, Me.NoDespesa)


        If msgErro <> String.Empty Then
            Throw New Exception("Erro na exclusão da Despesa de Código : " & NoDespesa & " ," & msgErro)
        End If

    End Sub

    ''' <summary>
    ''' Same load as the parameterless _consultar, but keyed by CdPessoaUsuaria and CdSeqDespesa.
    ''' The parameters hide the properties of the same names, so the two assignments that must reach
    ''' the object use Me.
    ''' </summary>
    Friend Sub _consultar(CdPessoaUsuaria As Integer, CdSeqDespesa As Integer)

        If CdPessoaUsuaria = 0 OrElse CdSeqDespesa = 0 Then
            Throw New Exception("Erro na consulta da Despesa, não foi informado o código para pesquisa")
        End If

        Dim dal As IDespesaDAL = FabricaDeDados.FabricarDespesaDAL
        Dim drLeitor As Common.DbDataReader = Nothing

        Try
            ' Here the NoDespesa slot is Nothing and CdSeqDespesa goes into the last slot.
            drLeitor = dal._consultar(BDados, Nothing, CdPessoaUsuaria, Nothing, Nothing, Nothing, Nothing, "", Nothing, Nothing, CdSeqDespesa)

            If drLeitor.Read Then

                If Not drLeitor("Cd_Despesa") Is DBNull.Value Then
                    CdDespesa = drLeitor("Cd_Despesa")
                Else
                    CdDespesa = 0
                End If

                If Not drLeitor("Cd_Fornecedor") Is DBNull.Value Then
                    CdFornecedor = drLeitor("Cd_Fornecedor")
                Else
                    CdFornecedor = 0
                End If

                If Not drLeitor("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = drLeitor("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not drLeitor("Cd_SeqDespesa") Is DBNull.Value Then
                    Me.CdSeqDespesa = drLeitor("Cd_SeqDespesa")
                Else
                    Me.CdSeqDespesa = 0
                End If

                If Not drLeitor("Ds_Despesa") Is DBNull.Value Then
                    DsDespesa = drLeitor("Ds_Despesa")
                Else
                    DsDespesa = String.Empty
                End If

                If Not drLeitor("Dt_Inclusao") Is DBNull.Value Then
                    DtInclusao = drLeitor("Dt_Inclusao")
                Else
                    DtInclusao = Nothing
                End If

                If Not drLeitor("Dt_Lancamento") Is DBNull.Value Then
                    DtLancamento = drLeitor("Dt_Lancamento")
                Else
                    DtLancamento = Nothing
                End If

                If Not drLeitor("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then
                    IcLancamentoFeitoPeloSistema = drLeitor("Ic_LancamentoFeitoPeloSistema")
                Else
                    IcLancamentoFeitoPeloSistema = False
                End If

                If Not drLeitor("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = drLeitor("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If Not drLeitor("No_Despesa") Is DBNull.Value Then
                    NoDespesa = drLeitor("No_Despesa")
                Else
                    NoDespesa = 0
                End If

                If Not drLeitor("No_Nota") Is DBNull.Value Then
                    NoNota = drLeitor("No_Nota")
                Else
                    NoNota = 0
                End If

                If Not drLeitor("No_TipoDespesa") Is DBNull.Value Then
                    NoTipoDespesa = drLeitor("No_TipoDespesa")
                Else
                    NoTipoDespesa = 0
                End If

                If Not drLeitor("Vl_Total") Is DBNull.Value Then
                    VlTotal = drLeitor("Vl_Total")
                Else
                    VlTotal = 0
                End If

                If Not drLeitor("Nm_Fornecedor") Is DBNull.Value Then
                    NmFornecedor = drLeitor("Nm_Fornecedor")
                Else
                    NmFornecedor = String.Empty
                End If

                If Not drLeitor("Cd_TipoDocumentoDespesa") Is DBNull.Value Then
                    CdTipoDocumentoDespesa = drLeitor("Cd_TipoDocumentoDespesa")
                Else
                    CdTipoDocumentoDespesa = 0
                End If

                If Not drLeitor("Nm_TipoDocumentoDespesa") Is DBNull.Value Then
                    NmTipoDocumentoDespesa = drLeitor("Nm_TipoDocumentoDespesa")
                Else
                    NmTipoDocumentoDespesa = String.Empty
                End If

                If Not drLeitor("Dt_Pagamento") Is DBNull.Value Then
                    DtPagamento = drLeitor("Dt_Pagamento")
                Else
                    DtPagamento = Nothing
                End If

                If Not drLeitor("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = drLeitor("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Cleared for the same reason as in the other overload; a missing row also ends here
            ' with the flag cleared.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If Not drLeitor Is Nothing Then
                drLeitor.Close()
            End If
        End Try

    End Sub

#End Region

End Class
