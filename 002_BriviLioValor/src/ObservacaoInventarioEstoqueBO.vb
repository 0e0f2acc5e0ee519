''' <summary>
''' Holds one inventory stock observation keyed by user, product and reference date, and moves it to
''' and from the database through the data layer supplied by FabricaDeDados. The data setters raise
''' a dirty flag only when a value really changes, and _consultar clears that flag after loading.
''' _salvar chooses insert or update from NoEdicaoObjeto, or by asking whether the key exists, and
''' both paths run _validar first. An update is written only when a copy reloaded from the database
''' differs from the current values. NoCheckSum carries the stored checksum, so _validar can refuse
''' an update to a record that changed after it was read.
''' </summary>
Public Class ObservacaoInventarioEstoqueBO

    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _dsObservacao As String
    Private _dtReferencia As Date
    Private _icSincronizado As Boolean
    Private _vlIcmsARecuperar As Decimal
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag returned by FoiAtualizado. It is set by the data setters and cleared only at the
    ''' end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ' Essa variavel foi criada para utilizar a funcionalidade de sincronização
    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' As with the other data setters, assigning the value already held leaves the dirty flag
    ''' untouched.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal Value As Integer)
            If _cdProduto <> Value Then
                _cdProduto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsObservacao() As String
        Get
            Return _dsObservacao
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not mark the object as changed.
            If _dsObservacao <> Value Then
                _dsObservacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtReferencia() As Date
        Get
            Return _dtReferencia
        End Get
        Set(ByVal Value As Date)
            If _dtReferencia <> Value Then
                _dtReferencia = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlIcmsARecuperar() As Decimal
        Get
            Return _vlIcmsARecuperar
        End Get
        Set(ByVal Value As Decimal)
            If _vlIcmsARecuperar <> Value Then
                _vlIcmsARecuperar = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control fields, and their setters never
    ''' touch the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Integer)
            _noCheckSum = Value
        End Set
    End Property


    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property


    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the backing fields directly, so the dirty flag, edit mode, sync flag and database
    ''' reference are kept. Assigning Nothing yields 0, False or the default Date.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _dsObservacao = String.Empty
        _dtReferencia = Nothing
        _icSincronizado = Nothing
        _vlIcmsARecuperar = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' All three key parts are required. DtReferencia = Nothing compares against the default
        ' Date, so an unset date is refused.
        If CdPessoaUsuaria = 0 OrElse CdProduto = 0 OrElse DtReferencia = Nothing Then
            Throw New Exception("Erro na consulta da ObservacaoInventarioEstoque, não foi informado o código para pesquisa")
        End If
        Dim dal As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL
        Dim reader As Common.DbDataReader = Nothing
        Try
            reader = dal._consultar(_BDados, CdPessoaUsuaria, CdProduto, DtReferencia)
            ' Only the first row is read. If there is no row the properties keep their current
            ' values, but the dirty flag is still cleared. Nulls map to 0, empty text, the default
            ' Date or False.
            If reader.Read Then
                If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If reader("Cd_Produto") IsNot DBNull.Value Then
                    CdProduto = CInt(reader("Cd_Produto"))
                Else
                    CdProduto = Nothing
                End If
                If reader("Ds_Observacao") IsNot DBNull.Value Then
                    DsObservacao = CStr(reader("Ds_Observacao"))
                Else
                    DsObservacao = String.Empty
                End If
                If reader("Dt_Referencia") IsNot DBNull.Value Then
                    DtReferencia = CDate(reader("Dt_Referencia"))
                Else
                    DtReferencia = Nothing
                End If
                If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = CBool(reader("Ic_Sincronizado"))
                Else
                    IcSincronizado = Nothing
                End If
                If reader("Vl_IcmsARecuperar") IsNot DBNull.Value Then
                    VlIcmsARecuperar = CDec(reader("Vl_IcmsARecuperar"))
                Else
                    VlIcmsARecuperar = Nothing
                End If
                If reader("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(reader("No_CheckSum"))
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' Loading goes through the setters, which raise the flag, so it is reset here to mark
            ' the object as matching the stored row.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' An explicit edit mode decides first. For any other mode, the existence of the key
            ' chooses between update and insert. In that fallback _validar skips the checksum
            ' test, because the mode is not Alterar.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL
                If dal._existe(BDados, CdPessoaUsuaria, CdProduto, DtReferencia) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL()
            _validar()
            dal._incluir(BDados, Me)
            ' Nothing converts to 0 for the Integer result, so a successful insert returns 0.
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Friend Function _alterar()
        Try
            ' Validation runs before the comparison, so a stale checksum fails even when no field
            ' changed.
            _validar()
            Dim dal As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    Friend Sub _excluir()
        Try
            Dim dal As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL
            dal._excluir(BDados, CdPessoaUsuaria, CdProduto, DtReferencia)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Friend Function _registroFoiAlterado() As Boolean
        ' The clone shares the key and the database, and its _consultar then overwrites it with
        ' the stored row. With no stored row the clone keeps the current values, compares equal,
        ' and no update is sent.
        Dim ObservacaoInventarioEstoque As ObservacaoInventarioEstoqueBO = _clonarObjeto()
        ObservacaoInventarioEstoque._consultar()
        Return Not _objetoEIgual(ObservacaoInventarioEstoque)
    End Function

    Friend Function _clonarObjeto() As ObservacaoInventarioEstoqueBO
        ' Copies only the key and data fields. NoCheckSum, edit mode and sync flag stay at their
        ' defaults, and _consultar does not need them.
        Dim ObservacaoInventarioEstoque As New ObservacaoInventarioEstoqueBO(_BDados)


        With ObservacaoInventarioEstoque
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .DsObservacao = DsObservacao
            .DtReferencia = DtReferencia
            .IcSincronizado = IcSincronizado
            .VlIcmsARecuperar = VlIcmsARecuperar
        End With

        Return ObservacaoInventarioEstoque

    End Function

    Friend Function _objetoEIgual(ByVal ObservacaoInventarioEstoqueBO As ObservacaoInventarioEstoqueBO) As Boolean
        With ObservacaoInventarioEstoqueBO
            ' NoCheckSum is not compared, so a checksum difference alone never counts as a change.
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdProduto <> CdProduto Then Return False
            If .DsObservacao <> DsObservacao Then Return False
            If .DtReferencia <> DtReferencia Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .VlIcmsARecuperar <> VlIcmsARecuperar Then Return False
        End With
        Return True
    End Function


#Region "IMPLEMENTAÇÂO DA REGRA DE NEGÓCIO"

    Private Function _consultarIdentificadorObservacaoInventarioEstoque(ByRef dal As IObservacaoInventarioEstoqueDAL) As Integer
        _consultarIdentificadorObservacaoInventarioEstoque = dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim dal As IObservacaoInventarioEstoqueDAL = FabricaDeDados.FabricarObservacaoInventarioEstoqueDAL
        Dim Erros As New List(Of ExceptionValidacaoVO)
        Dim _existeErro As Boolean = False


        ' While synchronizing, every check is skipped, the checksum and the required fields alike.
        If IcSincronizando Then Return

        'verifica se o objeto está desatualizado 
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The checksum stored now must still equal the one loaded with the object; otherwise
            ' the record changed after it was read and the update is refused.
            Dim NoCheckSumAtual As Integer = dal._obterNoCheckSum(BDados, CdPessoaUsuaria, CdProduto, DtReferencia)
            If NoCheckSumAtual <> NoCheckSum Then
                Erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _existeErro = True
            End If
        End If


        ' ##################
        ' NotNull
        ' ##################
        ' CdPessoaUsuaria
        If CdPessoaUsuaria = Nothing Then
            ' Nothing for an Integer means 0, so a zero code counts as missing. The same holds for
            ' the default Date below.
            Erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            _existeErro = True
        End If
        ' CdProduto
        If CdProduto = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            _existeErro = True
        End If
        ' DtReferencia
        If DtReferencia = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("DtReferencia", "Obrigatório"))
            _existeErro = True
        End If

        ' Errors are gathered first, so one exception reports every failed field together.
        If _existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Observação Inventario Estoque  {0}", CdPessoaUsuaria.ToString), Nothing, Erros)
        End If
    End Sub

#End Region

End Class
