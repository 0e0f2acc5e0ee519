' Holds one expense item row in memory, keyed by CdPessoaUsuaria, CdSeqDespesa and NoItemDespesa,
' and moves it to and from the database through the DAL returned by
' FabricaDeDados.FabricarItemDespesaDAL. Each tracked property setter raises a dirty flag only
' when the value really changes, and _consultar clears that flag after loading a row. _salvar
' chooses insert or update from NoEdicaoObjeto, or asks the DAL whether the key exists when
' neither mode applies. Updates first run _validar, which in Alteracao mode compares the stored
' checksum with the loaded one. They then reload a clone and skip the write when no compared field
' differs.
#Region "Imports"
Imports BriviLio.Valor.Comum
#End Region

#Region "Classe ItemDespesaBO "

''' <summary>
''' Classe de representação de ItemDespesa
''' </summary>

Public Class ItemDespesaBO

#Region "Declarações"

    Private _cdCentroDeResultado As Int32
    Private _cdContaGerencial As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdSeqDespesa As Int32
    Private _icSincronizado As Boolean
    Private _nmHistoricoComplementar As String
    Private _noItemDespesa As Int32
    Private _vlLancamento As Decimal
    Private _nmContaGerencial As String
    Private _nmCentroDeResultado As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' The database handle passed to every DAL call; it comes from the constructor or DefinirBDados
    ''' and is never created here.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag; Nothing converts to False for a Boolean, so a new object starts clean. It
    ''' becomes True on any real change to a tracked property and False again after _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32

#End Region

#Region "Propriedades"

''' <summary>
''' Every tracked property below follows this pattern: assigning the current value exits early and
''' leaves the dirty flag alone, while any other value is stored and marks the object changed.
''' </summary>
Public Property CdCentroDeResultado() As Int32
    Get
        Return _cdCentroDeResultado
    End Get
    Set(ByVal Value As Int32)

        If _cdCentroDeResultado = Value Then
            Exit Property
        End If

        _cdCentroDeResultado = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property CdContaGerencial() As Int32
    Get
        Return _cdContaGerencial
    End Get
    Set(ByVal Value As Int32)

        If _cdContaGerencial = Value Then
            Exit Property
        End If

        _cdContaGerencial = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property CdPessoaUsuaria() As Int32
    Get
        Return _cdPessoaUsuaria
    End Get
    Set(ByVal Value As Int32)

        If _cdPessoaUsuaria = Value Then
            Exit Property
        End If

        _cdPessoaUsuaria = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property CdSeqDespesa() As Int32
    Get
        Return _cdSeqDespesa
    End Get
    Set(ByVal Value As Int32)

        If _cdSeqDespesa = Value Then
            Exit Property
        End If

        _cdSeqDespesa = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property IcSincronizado() As Boolean
    Get
        Return _icSincronizado
    End Get
    Set(ByVal Value As Boolean)

        If _icSincronizado = Value Then
            Exit Property
        End If

        _icSincronizado = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property NmHistoricoComplementar() As String
    Get
        Return _nmHistoricoComplementar
    End Get
    Set(ByVal Value As String)

        ' For strings the VB equality operator treats Nothing and String.Empty as equal, so
        ' switching between them is neither stored nor flagged.
        If _nmHistoricoComplementar = Value Then
            Exit Property
        End If

        _nmHistoricoComplementar = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property NoItemDespesa() As Int32
    Get
        Return _noItemDespesa
    End Get
    Set(ByVal Value As Int32)

        If _noItemDespesa = Value Then
            Exit Property
        End If

        _noItemDespesa = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property VlLancamento() As Decimal
    Get
        Return _vlLancamento
    End Get
    Set(ByVal Value As Decimal)

        If _vlLancamento = Value Then
            Exit Property
        End If

        _vlLancamento = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property NmContaGerencial As String
    Get
        Return _nmContaGerencial
    End Get
    Set(value As String)

        If _nmContaGerencial = value Then
            Exit Property
        End If

        _nmContaGerencial = value
        _icFoiAtualizado = True

    End Set
End Property


Public Property NmCentroDeResultado As String
    Get
        Return _nmCentroDeResultado
    End Get
    Set(value As String)

        If _nmCentroDeResultado = value Then
            Exit Property
        End If

        _nmCentroDeResultado = value
        _icFoiAtualizado = True

    End Set
End Property

''' <summary>
''' Not tracked: the checksum holds the value read by _consultar and is compared with the stored one
''' in _validar, so setting it never marks the object changed.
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
''' Selects the path _salvar takes and whether _validar runs the checksum check; Limpar does not
''' reset it.
''' </summary>
Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
    Get
        Return _noEdicaoObjeto
    End Get
    Set(value As Enumerador.TipoEdicao)
        _noEdicaoObjeto = value
    End Set
End Property

''' <summary>
''' When True, _validar returns at once, so neither the required-field rules nor the checksum check
''' apply.
''' </summary>
Public Property IcSincronizando() As Boolean
    Get
        Return _icSincronizando
    End Get
    Set(ByVal Value As Boolean)
        _icSincronizando = Value
    End Set
End Property

Public ReadOnly Property BDados() As BancoDeDados
    Get
        Return _BDados
    End Get
End Property

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Friend, so only code in the same assembly can build an item, and the caller must supply the
    ''' database handle.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Resets the data fields through the backing fields, so the dirty flag, NoEdicaoObjeto,
    ''' IcSincronizando and the database handle keep their values.
    ''' </summary>
    Public Sub Limpar()

        _cdCentroDeResultado = 0
        _cdContaGerencial = 0
        _cdPessoaUsuaria = 0
        _cdSeqDespesa = 0
        _icSincronizado = False
        _nmHistoricoComplementar = String.Empty
        _noItemDespesa = 0
        _vlLancamento = 0.0
        _nmContaGerencial = String.Empty
        _nmCentroDeResultado = String.Empty
        _noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database handle that later DAL calls receive.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Loads the row for the current key through the property setters, then clears the dirty flag
    ''' so the object counts as unchanged. A null column gets the type's default: zero, False or
    ''' String.Empty. If no row is found, the fields stay as they were, yet the flag is still
    ''' cleared.
    ''' </summary>
    Friend Sub _consultar()
    ' All three key parts must be nonzero; a zero in any of them aborts before the DAL is asked.
    If CdPessoaUsuaria = 0 OrElse CdSeqDespesa = 0 OrElse NoItemDespesa = 0 Then
        Throw New Exception(String.Format("Erro na consulta da ItemDespesa, não foi informado o código para pesquisa"))
    End If

    Dim _dal = FabricaDeDados.FabricarItemDespesaDAL
    Dim _resultado As Common.DbDataReader = Nothing

    Try
        _resultado = _dal._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdSeqDespesa, Me.NoItemDespesa)

        If _resultado.Read Then
            If _resultado.Item("Cd_CentroDeResultado") IsNot DBNull.Value Then
                Me.CdCentroDeResultado = _resultado("Cd_CentroDeResultado")
            Else
                Me.CdCentroDeResultado = Nothing
            End If
            If _resultado.Item("Cd_ContaGerencial") IsNot DBNull.Value Then
                Me.CdContaGerencial = _resultado("Cd_ContaGerencial")
            Else
                Me.CdContaGerencial = Nothing
            End If
            If _resultado.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                Me.CdPessoaUsuaria = _resultado("Cd_PessoaUsuaria")
            Else
                Me.CdPessoaUsuaria = Nothing
            End If
            If _resultado.Item("Cd_SeqDespesa") IsNot DBNull.Value Then
                Me.CdSeqDespesa = _resultado("Cd_SeqDespesa")
            Else
                Me.CdSeqDespesa = Nothing
            End If
            If _resultado.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                Me.IcSincronizado = _resultado("Ic_Sincronizado")
            Else
                Me.IcSincronizado = Nothing
            End If
            If _resultado.Item("Nm_HistoricoComplementar") IsNot DBNull.Value Then
                Me.NmHistoricoComplementar = _resultado("Nm_HistoricoComplementar")
            Else
                Me.NmHistoricoComplementar = String.Empty
            End If
            If _resultado.Item("No_ItemDespesa") IsNot DBNull.Value Then
                Me.NoItemDespesa = _resultado("No_ItemDespesa")
            Else
                Me.NoItemDespesa = Nothing
            End If
            If _resultado.Item("Vl_Lancamento") IsNot DBNull.Value Then
                Me.VlLancamento = _resultado("Vl_Lancamento")
            Else
                Me.VlLancamento = Nothing
            End If
            If _resultado.Item("Nm_ContaGerencial") IsNot DBNull.Value Then
                Me.NmContaGerencial = _resultado("Nm_ContaGerencial")
            Else
                Me.NmContaGerencial = String.Empty
            End If

            If _resultado.Item("Nm_CentroDeResultado") IsNot DBNull.Value Then
                Me.NmCentroDeResultado = _resultado("Nm_CentroDeResultado")
            Else
                Me.NmCentroDeResultado = String.Empty
            End If
            If _resultado.Item("No_CheckSum") IsNot DBNull.Value Then
                Me.NoCheckSum = _resultado("No_CheckSum")
            Else
                Me.NoCheckSum = 0
            End If
        End If

        _icFoiAtualizado = False

    Catch ex As Exception
        Throw ex
    Finally
        ' The reader is closed in Finally, so it is released whether the read succeeded or threw.
        If _resultado IsNot Nothing Then _resultado.Close()
    End Try


End Sub

    ''' <summary>
    ''' When NoEdicaoObjeto is neither Inclusao nor Alteracao, the DAL's _existe on the key decides.
    ''' On that path _validar skips the checksum check, which only runs in Alteracao mode.
    ''' </summary>
    Friend Sub _salvar()

    Try

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
            _incluir()

        ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            _alterar()

        Else
            Dim _dal = FabricaDeDados.FabricarItemDespesaDAL
            Dim _existe As Boolean = _dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdSeqDespesa, Me.NoItemDespesa)

            If _existe = True Then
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
    ''' Validation runs before the insert, so a broken rule throws and nothing reaches the DAL. The
    ''' returned number is read after the DAL has received this object.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try

            Dim _dal = FabricaDeDados.FabricarItemDespesaDAL

            _validar()
            _dal._incluir(Me.BDados, Me)
            Return Me.NoItemDespesa


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Validates first, then writes only when a fresh read from the database differs from this
    ''' object; returns Nothing when it completes.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()
            Dim _dal = FabricaDeDados.FabricarItemDespesaDAL

            If _registroFoiAlterado() Then
                _dal._alterar(Me.BDados, Me)
            End If


        Catch ex As Exception
            Throw ex
        End Try

        Return Nothing

    End Function

    Friend Sub _excluir()

        Try
            Dim _dal = FabricaDeDados.FabricarItemDespesaDAL
            _dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdSeqDespesa, Me.NoItemDespesa)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Clones the key and persisted values, reloads the clone from the database and compares. For
    ''' example, if only NmContaGerencial was edited, the eight compared fields still match, the
    ''' result is False and no update is sent. If the row is missing, the clone keeps the copied
    ''' values and also compares equal.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim ItemDespesaBO As ItemDespesaBO = Me._clonarObjeto()

        ItemDespesaBO._consultar()
        Return Not Me._objetoEIgual(ItemDespesaBO)

    End Function

    ''' <summary>
    ''' Copies only the eight persisted fields into a new object that shares the same database
    ''' handle; the names, the checksum and NoEdicaoObjeto stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemDespesaBO

        Dim ItemDespesaBO As New ItemDespesaBO(Me.BDados)

        With ItemDespesaBO

            .CdCentroDeResultado = Me.CdCentroDeResultado
            .CdContaGerencial = Me.CdContaGerencial
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdSeqDespesa = Me.CdSeqDespesa
            .IcSincronizado = Me.IcSincronizado
            .NmHistoricoComplementar = Me.NmHistoricoComplementar
            .NoItemDespesa = Me.NoItemDespesa
            .VlLancamento = Me.VlLancamento

        End With
        Return ItemDespesaBO

    End Function

    ''' <summary>
    ''' Compares the same eight fields _clonarObjeto copies and returns False at the first
    ''' difference; VlLancamento is compared exactly as a Decimal.
    ''' </summary>
    Friend Function _objetoEIgual(ItemDespesaBO As ItemDespesaBO) As Boolean

        With ItemDespesaBO

            If .CdCentroDeResultado <> Me.CdCentroDeResultado Then Return False
            If .CdContaGerencial <> Me.CdContaGerencial Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdSeqDespesa <> Me.CdSeqDespesa Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmHistoricoComplementar <> Me.NmHistoricoComplementar Then Return False
            If .NoItemDespesa <> Me.NoItemDespesa Then Return False
            If .VlLancamento <> Me.VlLancamento Then Return False

        End With
        Return True

    End Function

#End Region

#Region "Métodos Private"

    ''' <summary>
    ''' Returns the identifier the given DAL reports for this object's database.
    ''' </summary>
    Private Function _consultarIdentificadorItemDespesa(ByRef dal As IItemDespesaDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects every broken rule in one list and throws a single ErroValidacaoException carrying
    ''' all of them, rather than stopping at the first.
    ''' </summary>
    Private Sub _validar()

        Dim _dal As IItemDespesaDAL = FabricaDeDados.FabricarItemDespesaDAL
        Dim ListaExcecao As New List(Of ExceptionValidacaoVO)
        Dim ErroNaValidacao As Boolean = False

        If Me.IcSincronizando = True Then Exit Sub

        'Valida o NoCheckSum ou data da alteração'

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' Optimistic concurrency: the checksum stored now must equal the one read by
            ' _consultar. For example, if the item was loaded with 7 and the stored value is now
            ' 8, the update is refused until the item is queried again.
            Dim _NoCheckSumNoBanco As Int32 = _dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdSeqDespesa, Me.NoItemDespesa)
            If _NoCheckSumNoBanco <> Me.NoCheckSum Then
                ListaExcecao.Add(New ExceptionValidacaoVO("NoItemDespesa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ErroNaValidacao = True
            End If
        End If

        ' CdPessoaUsuaria is not checked here, although it is part of the key the DAL calls use.
        If Me.CdSeqDespesa = 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("CdSeqDespesa", "Obrigatório"))
            ErroNaValidacao = True
        End If

        If Me.NoItemDespesa = 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("NoItemDespesa", "Obrigatório"))
            ErroNaValidacao = True
        End If

        If Me.CdContaGerencial = 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("CdContaGerencial", "Obrigatório"))
            ErroNaValidacao = True
        End If

        ' Under VB string equality a Nothing value also equals String.Empty, so an unset history
        ' fails here too; whitespace-only text passes.
        If Me.NmHistoricoComplementar = String.Empty Then
            ListaExcecao.Add(New ExceptionValidacaoVO("NmHistoricoComplementar", "Obrigatório"))
            ErroNaValidacao = True
        End If

        ' Only exactly zero is rejected; negative amounts pass.
        If Me.VlLancamento = 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("VlLancamento", "Obrigatório"))
            ErroNaValidacao = True
        End If

        If ErroNaValidacao = True Then
            ' The message carries the item number, which may be 0 when that is one of the
            ' failures.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Item Despesas {0}", Me.NoItemDespesa.ToString), Nothing, ListaExcecao)
        End If

    End Sub

#End Region

End Class

#End Region
