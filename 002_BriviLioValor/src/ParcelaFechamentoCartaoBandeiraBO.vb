''' <summary>
''' Business object for one card-brand installment row of a card closing, identified by the brand,
''' closing, user and installment number. Each data property setter raises a dirty flag only on a
''' real change, and _consultar clears that flag after loading the row through a DAL from
''' FabricaDeDados. _salvar picks insert or update from NoEdicaoObjeto, or from an existence check
''' when neither is set. An update first compares the loaded NoCheckSum with the stored one, then
''' writes only if a freshly loaded clone differs. Deletion removes the row and then its linked bank
''' entry and expense, all through the same BancoDeDados.
''' </summary>
Public Class ParcelaFechamentoCartaoBandeiraBO
    Private _conexao As Common.DbConnection
    Private _cdBandeiraCartao As Int32
    Private _cdFechamentoCartao As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdSeqDespesa As Int32
    Private _dtCreditoBanco As DateTime
    Private _icSincronizado As Boolean
    Private _noItemDespesa As Int32
    Private _noLanCcBancaria As Int32
    Private _noParcela As Int32
    Private _vlVenda As Decimal
    Private _cdRecebivelCartao As Int32
    Private _cdBaixaRecebivelCartao As Int32
    Private _nmBandeiraCartao As String
    Private _noDespesa As Int32
    ''' <summary>
    ''' Holds the No_CheckSum value read by _consultar; _validar compares it with the database value
    ''' before an Alterar save, so it must come from a recent load.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Chooses the branch taken by _salvar and whether _validar runs the checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so the checksum comparison is skipped.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any data property setter that actually changes a value and cleared at the end of
    ''' _consultar; FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' The BancoDeDados kept here is passed to every DAL call, to clones and to the child business
    ''' objects built during deletion.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    ''' <summary>
    ''' Every data property from here through NoDespesa follows this pattern: the setter compares
    ''' before assigning, so setting 5 when the field already holds 5 leaves _icFoiAtualizado
    ''' untouched.
    ''' </summary>
    Public Property CdBandeiraCartao() As Int32
        Get
            Return Me._cdBandeiraCartao
        End Get
        Set(value As Int32)
            If Not Me._cdBandeiraCartao = value Then
                Me._cdBandeiraCartao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFechamentoCartao() As Int32
        Get
            Return Me._cdFechamentoCartao
        End Get
        Set(value As Int32)
            If Not Me._cdFechamentoCartao = value Then
                Me._cdFechamentoCartao = value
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

    Public Property CdSeqDespesa() As Int32
        Get
            Return Me._cdSeqDespesa
        End Get
        Set(value As Int32)
            If Not Me._cdSeqDespesa = value Then
                Me._cdSeqDespesa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtCreditoBanco() As DateTime
        Get
            Return Me._dtCreditoBanco
        End Get
        Set(value As DateTime)
            If Not Me._dtCreditoBanco = value Then
                Me._dtCreditoBanco = value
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

    Public Property NoItemDespesa() As Int32
        Get
            Return Me._noItemDespesa
        End Get
        Set(value As Int32)
            If Not Me._noItemDespesa = value Then
                Me._noItemDespesa = value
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

    Public Property NoParcela() As Int32
        Get
            Return Me._noParcela
        End Get
        Set(value As Int32)
            If Not Me._noParcela = value Then
                Me._noParcela = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlVenda() As Decimal
        Get
            Return Me._vlVenda
        End Get
        Set(value As Decimal)
            If Not Me._vlVenda = value Then
                Me._vlVenda = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdRecebivelCartao() As Int32
        Get
            Return Me._cdRecebivelCartao
        End Get
        Set(value As Int32)
            If Not Me._cdRecebivelCartao = value Then
                Me._cdRecebivelCartao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBaixaRecebivelCartao() As Int32
        Get
            Return Me._cdBaixaRecebivelCartao
        End Get
        Set(value As Int32)
            If Not Me._cdBaixaRecebivelCartao = value Then
                Me._cdBaixaRecebivelCartao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmBandeiraCartao() As String
        Get
            Return Me._nmBandeiraCartao
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so moving between those
            ' two values does not raise the dirty flag.
            If Not Me._nmBandeiraCartao = value Then
                Me._nmBandeiraCartao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoDespesa() As Int32
        Get
            Return Me._noDespesa
        End Get
        Set(value As Int32)
            If Not Me._noDespesa = value Then
                Me._noDespesa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter and the two below never raise _icFoiAtualizado, so
    ''' loading a checksum or changing the edit mode does not count as a data change.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(value As Int32)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the fields directly and skips the setters, so the dirty flag, NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values. Nothing on a value type yields its default: 0
    ''' for Int32 and Decimal, False for Boolean, DateTime.MinValue for the date.
    ''' </summary>
    Public Sub Limpar()
        Me._cdBandeiraCartao = Nothing
        Me._cdFechamentoCartao = Nothing
        Me._cdPessoaUsuaria = Nothing
        Me._cdSeqDespesa = Nothing
        Me._dtCreditoBanco = Nothing
        Me._icSincronizado = Nothing
        Me._noItemDespesa = Nothing
        Me._noLanCcBancaria = Nothing
        Me._noParcela = Nothing
        Me._vlVenda = Nothing
        Me._cdRecebivelCartao = Nothing
        Me._cdBaixaRecebivelCartao = Nothing
        Me._nmBandeiraCartao = String.Empty
        Me._noDespesa = Nothing
        Me._noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' True when any data property has changed value since construction or since the last
    ''' _consultar call.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the context used by later DAL calls, clones and child objects created after this
    ''' call.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Loads one row by the four-part key into this object through the property setters, mapping
    ''' each DBNull column to its type's default.
    ''' </summary>
    Friend Sub _consultar()

        ' Int32 keys cannot be null, so 0 counts as "not informed"; for example, NoParcela = 0
        ' throws here before any database access.
        If Me.CdBandeiraCartao = 0 OrElse Me.CdFechamentoCartao = 0 OrElse Me.CdPessoaUsuaria = 0 OrElse Me.NoParcela = 0 Then
            Throw New Exception("Erro na consulta da ParcelaFechamentoCartaoBandeira, não foi informado o código para pesquisa")
        End If

        Dim dal As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()
        Dim reader As Common.DbDataReader = Nothing
        Try

            ' The five Nothing arguments occupy the DAL's other filter positions, so only the four
            ' key parts drive the lookup.
            reader = dal._consultar(Me.BDados, Me.CdBandeiraCartao, Me.CdFechamentoCartao, Me.CdPessoaUsuaria, Nothing, Nothing, Nothing, Nothing, Nothing, Me.NoParcela)

            ' Only the first row is read. When no row matches, every property keeps its earlier
            ' value, yet the dirty flag below is still cleared.
            If reader.Read Then
                If Not reader.Item("Cd_BandeiraCartao") Is DBNull.Value Then
                    Me.CdBandeiraCartao = CInt(reader.Item("Cd_BandeiraCartao"))
                Else
                    Me.CdBandeiraCartao = Nothing
                End If
                If Not reader.Item("Cd_FechamentoCartao") Is DBNull.Value Then
                    Me.CdFechamentoCartao = CInt(reader.Item("Cd_FechamentoCartao"))
                Else
                    Me.CdFechamentoCartao = Nothing
                End If
                If Not reader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(reader.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not reader.Item("Cd_SeqDespesa") Is DBNull.Value Then
                    Me.CdSeqDespesa = CInt(reader.Item("Cd_SeqDespesa"))
                Else
                    Me.CdSeqDespesa = Nothing
                End If
                If Not reader.Item("Dt_CreditoBanco") Is DBNull.Value Then
                    Me.DtCreditoBanco = CDate(reader.Item("Dt_CreditoBanco"))
                Else
                    ' A null credit date becomes DateTime.MinValue, which is also what Limpar
                    ' leaves in this field.
                    Me.DtCreditoBanco = Nothing
                End If
                If Not reader.Item("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CBool(reader.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not reader.Item("No_ItemDespesa") Is DBNull.Value Then
                    Me.NoItemDespesa = CInt(reader.Item("No_ItemDespesa"))
                Else
                    Me.NoItemDespesa = Nothing
                End If
                If Not reader.Item("No_LanCcBancaria") Is DBNull.Value Then
                    Me.NoLanCcBancaria = CInt(reader.Item("No_LanCcBancaria"))
                Else
                    Me.NoLanCcBancaria = Nothing
                End If
                If Not reader.Item("No_Parcela") Is DBNull.Value Then
                    Me.NoParcela = CInt(reader.Item("No_Parcela"))
                Else
                    Me.NoParcela = Nothing
                End If
                If Not reader.Item("Vl_Venda") Is DBNull.Value Then
                    Me.VlVenda = CDec(reader.Item("Vl_Venda"))
                Else
                    Me.VlVenda = Nothing
                End If
                If Not reader.Item("Cd_RecebivelCartao") Is DBNull.Value Then
                    Me.CdRecebivelCartao = CInt(reader.Item("Cd_RecebivelCartao"))
                Else
                    Me.CdRecebivelCartao = Nothing
                End If
                If Not reader.Item("Cd_BaixaRecebivelCartao") Is DBNull.Value Then
                    Me.CdBaixaRecebivelCartao = CInt(reader.Item("Cd_BaixaRecebivelCartao"))
                Else
                    Me.CdBaixaRecebivelCartao = Nothing
                End If
                If Not reader.Item("Nm_BandeiraCartao") Is DBNull.Value Then
                    Me.NmBandeiraCartao = CStr(reader.Item("Nm_BandeiraCartao"))
                Else
                    Me.NmBandeiraCartao = String.Empty
                End If
                If Not reader.Item("No_Despesa") Is DBNull.Value Then
                    Me.NoDespesa = CInt(reader.Item("No_Despesa"))
                Else
                    Me.NoDespesa = Nothing
                End If
                ' A null checksum becomes 0, and _validar then compares that 0 against the stored
                ' value.
                If Not reader.Item("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CInt(reader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above raise the flag while copying loaded values, so it is reset here; a
            ' freshly loaded object therefore reports no update.
            Me._icFoiAtualizado = False

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs on both success and failure, so the reader is closed even when a conversion
            ' above throws.
            If Not reader Is Nothing Then reader.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Incluir always inserts and Alterar always updates. Any other edit mode asks the DAL whether
    ''' the key exists: an existing key is updated, otherwise the row is inserted. On that fallback
    ''' path _validar skips the checksum comparison, because NoEdicaoObjeto is not Alterar.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dal As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()

                If dal._existe(Me.BDados, Me.CdBandeiraCartao, Me.CdFechamentoCartao, Me.CdPessoaUsuaria, Me.NoParcela) Then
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
    ''' Validates first, so an Alterar-mode object with a stale checksum fails before the DAL
    ''' receives the whole object for insertion.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try
            Dim dal As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()

            _validar()

            dal._incluir(Me.BDados, Me)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Validation runs before any database write, so a checksum mismatch stops the update. The
    ''' write then happens only when the stored row differs from this object, which costs one extra
    ''' read per save.
    ''' </summary>
    Friend Function _alterar()

        Try

            Call _validar()

            Dim dal As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()

            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Deletes this row by its four-part key first, then the linked bank entry and expense when
    ''' their numbers are positive. Those numbers come from this object, so it must be loaded
    ''' beforehand, or a 0 silently skips the dependent deletion.
    ''' </summary>
    Friend Sub _excluir()

        Try

            Dim dal As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()

            dal._excluir(Me.BDados, Me.CdBandeiraCartao, Me.CdFechamentoCartao, Me.CdPessoaUsuaria, Me.NoParcela)

            If Me.NoLanCcBancaria > 0 Then
                _excluirLanCcBancaria()
            End If

            If Me.CdSeqDespesa > 0 Then
                _excluirDespesa()
            End If

        Catch ex As Exception

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Builds a clone carrying this object's values, reloads the clone from the database and
    ''' compares the two. If no stored row exists, the clone keeps the copied values, the comparison
    ''' finds them equal, and no update is written.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim obj As ParcelaFechamentoCartaoBandeiraBO = Me._clonarObjeto()
        obj._consultar()

        Return Not Me._objetoEIgual(obj)

    End Function

    ''' <summary>
    ''' Copies only the twelve data fields compared by _objetoEIgual; NmBandeiraCartao, NoDespesa,
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando keep their defaults, and the clone shares
    ''' this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As ParcelaFechamentoCartaoBandeiraBO

        Dim obj As New ParcelaFechamentoCartaoBandeiraBO(Me.BDados)
        With obj
            .CdBandeiraCartao = Me.CdBandeiraCartao
            .CdFechamentoCartao = Me.CdFechamentoCartao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSeqDespesa = Me.CdSeqDespesa
            .DtCreditoBanco = Me.DtCreditoBanco
            .IcSincronizado = Me.IcSincronizado
            .NoItemDespesa = Me.NoItemDespesa
            .NoLanCcBancaria = Me.NoLanCcBancaria
            .NoParcela = Me.NoParcela
            .VlVenda = Me.VlVenda
            .CdRecebivelCartao = Me.CdRecebivelCartao
            .CdBaixaRecebivelCartao = Me.CdBaixaRecebivelCartao
        End With

        Return obj

    End Function

    ''' <summary>
    ''' Returns False at the first of the twelve compared fields that differs; the brand name,
    ''' NoDespesa and the checksum play no part in the result.
    ''' </summary>
    Friend Function _objetoEIgual(ParcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO) As Boolean
        With ParcelaFechamentoCartaoBandeiraBO
            If Not .CdBandeiraCartao = Me.CdBandeiraCartao Then Return False
            If Not .CdFechamentoCartao = Me.CdFechamentoCartao Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdSeqDespesa = Me.CdSeqDespesa Then Return False
            If Not .DtCreditoBanco = Me.DtCreditoBanco Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoItemDespesa = Me.NoItemDespesa Then Return False
            If Not .NoLanCcBancaria = Me.NoLanCcBancaria Then Return False
            If Not .NoParcela = Me.NoParcela Then Return False
            If Not .VlVenda = Me.VlVenda Then Return False
            If Not .CdRecebivelCartao = Me.CdRecebivelCartao Then Return False
            If Not .CdBaixaRecebivelCartao = Me.CdBaixaRecebivelCartao Then Return False

        End With

        Return True

    End Function

    ''' <summary>
    ''' Delegates directly to the DAL using this object's BDados; the dal argument is supplied by
    ''' the caller.
    ''' </summary>
    Private Function _consultarIdentificadorParcelaFechamentoCartaoBandeira(ByRef dal As IParcelaFechamentoCartaoBandeiraDAL) As Int32

        Return dal._consultarIdentificador(Me.BDados)

    End Function

    ''' <summary>
    ''' Collects validation failures in a list and throws ErroValidacaoException only when at least
    ''' one was recorded. The only check is for Alterar mode: for example, a NoCheckSum of 17 loaded
    ''' earlier against a stored value that is now 18 throws, and the caller must reload first.
    ''' </summary>
    Private Sub _validar()

        Dim dal As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()

        Dim exceptions As New List(Of ExceptionValidacaoVO)
        Dim Validou As Boolean = False

        ' This exit sits after the DAL is created but before any database call, so a synchronizing
        ' object performs no checksum read.
        If Me.IcSincronizando Then Exit Sub

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            If Not dal._obterNoCheckSum(Me.BDados, Me.CdBandeiraCartao, Me.CdFechamentoCartao, Me.CdPessoaUsuaria, Me.NoParcela) = Me.NoCheckSum Then
                exceptions.Add(New ExceptionValidacaoVO("CdParcelaFechamentoCartaoBandeira", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                Validou = True
            End If
        End If

        If Validou Then
            ' The message formats CdPessoaUsuaria, while the detail list carries the field name
            ' and text of each failure.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString()), Nothing, exceptions)
        End If

    End Sub

    ''' <summary>
    ''' Passes only the user and closing codes to the DAL, so the brand and installment keys of this
    ''' object play no part in the call.
    ''' </summary>
    Friend Sub _excluirParcelaFechamentoCartaoBandeira()

        Dim dal As IParcelaFechamentoCartaoBandeiraDAL = FabricaDeDados.FabricarParcelaFechamentoCartaoBandeiraDAL()

        dal._excluirParcelaFechamentoCartaoBandeira(Me.BDados, Me.CdPessoaUsuaria, Me.CdFechamentoCartao)

    End Sub


    ''' <summary>
    ''' Builds a LanCcBancariaBO on the same BDados, loads it by user and entry number, then deletes
    ''' it.
    ''' </summary>
    Private Sub _excluirLanCcBancaria()

        Dim LanCcBancariaBO As New LanCcBancariaBO(Me.BDados)
        With LanCcBancariaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .NoLanCcBancaria = Me.NoLanCcBancaria
            ._consultar()
            ._excluir()
        End With
        LanCcBancariaBO = Nothing

    End Sub

    ''' <summary>
    ''' Builds a DespesaBO on the same BDados. It sets the user and expense sequence, and its
    ''' _consultar also receives them as arguments before _excluir removes the expense.
    ''' </summary>
    Private Sub _excluirDespesa()

        Dim DespesaBO As New DespesaBO(Me.BDados)
        With DespesaBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSeqDespesa = Me.CdSeqDespesa
            ._consultar(Me.CdPessoaUsuaria, Me.CdSeqDespesa)
            ._excluir()
        End With
        DespesaBO = Nothing

    End Sub


End Class
