''' <summary>
''' Holds one granted-gift record, keyed by the pair CdBrindeConcedido and CdPessoaUsuaria, and
''' loads, saves and deletes it through an IBrindeConcedidoDAL obtained from FabricaDeDados. Every
''' DAL call receives the BancoDeDados held by the object. Any setter that changes a mapped value
''' raises a dirty flag, and _consultar clears it once a load finishes. _salvar chooses insert or
''' update from NoEdicaoObjeto, or asks the DAL whether the key exists when the mode is neither.
''' Before either write, _validar checks the key and, in update mode, compares the stored checksum.
''' An update is sent only when a fresh read of the row differs in the thirteen fields that
''' _objetoEIgual compares.
''' </summary>
Public Class BrindeConcedidoBO

    Private _conexao As Common.DbConnection
    Private _cdBrinde As Integer
    Private _cdBrindeConcedido As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdPromocao As Integer
    Private _cdTipoNF As Integer
    Private _dtEmissao As Date
    Private _icSincronizado As Boolean
    Private _noCupomFiscal As Integer
    Private _noImpressora As Byte
    Private _noNota As Integer
    Private _qtBrinde As Decimal
    Private _qtProduto As Decimal
    Private _nmProduto As String
    Private _nmBrinde As String
    Private _icImprimirUmaUnidadePorRelatorio As Boolean
    Private _dsTextoCupomPromocaoLinha1 As String
    Private _dsTextoCupomPromocaoLinha2 As String
    Private _dsTextoCupomPromocaoLinha3 As String
    Private _dsTextoCupomPromocaoLinha4 As String
    Private _dsTextoCupomPromocaoLinha5 As String
    Private _qtDiasLimiteResgate As Integer
    Private _noTipoPromocao As Integer
    Private _dtValidade As Date
    Private _vlConversaoEmReais As Decimal
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Drives two decisions: the branch _salvar takes, and whether _validar compares the stored
    ''' checksum against NoCheckSum.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing on a Boolean is False, so a new object starts unchanged. The flag turns True when a
    ''' setter changes a value and goes back to False at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#Disable Warning BC42303
    ''' <summary>
    ''' The object keeps the reference it is given. That same BancoDeDados is passed to every DAL
    ''' call and to clones made by _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
#Enable Warning BC42303
        _BDados = BDados
    End Sub

    Public Property CdBrinde As Integer
        Get
            Return _cdBrinde
        End Get
        Set(value As Integer)
            ' The early exit means that assigning the current value does not count as a change.
            ' Only a real difference raises the dirty flag that FoiAtualizado reports. The other
            ' mapped setters follow the same pattern.
            If _cdBrinde = value Then Exit Property
            _cdBrinde = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdBrindeConcedido As Integer
        Get
            Return _cdBrindeConcedido
        End Get
        Set(value As Integer)
            If _cdBrindeConcedido = value Then Exit Property
            _cdBrindeConcedido = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria = value Then Exit Property
            _cdPessoaUsuaria = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            If _cdProduto = value Then Exit Property
            _cdProduto = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdPromocao As Integer
        Get
            Return _cdPromocao
        End Get
        Set(value As Integer)
            If _cdPromocao = value Then Exit Property
            _cdPromocao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdTipoNF As Integer
        Get
            Return _cdTipoNF
        End Get
        Set(value As Integer)
            If _cdTipoNF = value Then Exit Property
            _cdTipoNF = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DtEmissao As Date
        Get
            Return _dtEmissao
        End Get
        Set(value As Date)
            If _dtEmissao = value Then Exit Property
            _dtEmissao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoCupomFiscal As Integer
        Get
            Return _noCupomFiscal
        End Get
        Set(value As Integer)
            If _noCupomFiscal = value Then Exit Property
            _noCupomFiscal = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoImpressora As Byte
        Get
            Return _noImpressora
        End Get
        Set(value As Byte)
            If _noImpressora = value Then Exit Property
            _noImpressora = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoNota As Integer
        Get
            Return _noNota
        End Get
        Set(value As Integer)
            If _noNota = value Then Exit Property
            _noNota = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtBrinde As Decimal
        Get
            Return _qtBrinde
        End Get
        Set(value As Decimal)
            If _qtBrinde = value Then Exit Property
            _qtBrinde = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtProduto As Decimal
        Get
            Return _qtProduto
        End Get
        Set(value As Decimal)
            If _qtProduto = value Then Exit Property
            _qtProduto = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and String.Empty as equal. Replacing Nothing with
            ' "" therefore leaves the object unchanged.
            If _nmProduto = value Then Exit Property
            _nmProduto = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NmBrinde As String
        Get
            Return _nmBrinde
        End Get
        Set(value As String)
            If _nmBrinde = value Then Exit Property
            _nmBrinde = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IcImprimirUmaUnidadePorRelatorio As Boolean
        Get
            Return _icImprimirUmaUnidadePorRelatorio
        End Get
        Set(value As Boolean)
            If _icImprimirUmaUnidadePorRelatorio = value Then Exit Property
            _icImprimirUmaUnidadePorRelatorio = value
            _icFoiAtualizado = True
        End Set

    End Property

    Public Property DsTextoCupomPromocaoLinha1 As String
        Get
            Return _dsTextoCupomPromocaoLinha1
        End Get
        Set(value As String)
            If _dsTextoCupomPromocaoLinha1 = value Then Exit Property
            _dsTextoCupomPromocaoLinha1 = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsTextoCupomPromocaoLinha2 As String
        Get
            Return _dsTextoCupomPromocaoLinha2
        End Get
        Set(value As String)
            If _dsTextoCupomPromocaoLinha2 = value Then Exit Property
            _dsTextoCupomPromocaoLinha2 = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsTextoCupomPromocaoLinha3 As String
        Get
            Return _dsTextoCupomPromocaoLinha3
        End Get
        Set(value As String)
            If _dsTextoCupomPromocaoLinha3 = value Then Exit Property
            _dsTextoCupomPromocaoLinha3 = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsTextoCupomPromocaoLinha4 As String
        Get
            Return _dsTextoCupomPromocaoLinha4
        End Get
        Set(value As String)
            If _dsTextoCupomPromocaoLinha4 = value Then Exit Property
            _dsTextoCupomPromocaoLinha4 = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsTextoCupomPromocaoLinha5 As String
        Get
            Return _dsTextoCupomPromocaoLinha5
        End Get
        Set(value As String)
            If _dsTextoCupomPromocaoLinha5 = value Then Exit Property
            _dsTextoCupomPromocaoLinha5 = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtDiasLimiteResgate As Integer
        Get
            Return _qtDiasLimiteResgate
        End Get
        Set(value As Integer)
            If _qtDiasLimiteResgate = value Then Exit Property
            _qtDiasLimiteResgate = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NoTipoPromocao As Integer
        Get
            Return _noTipoPromocao
        End Get
        Set(value As Integer)
            If _noTipoPromocao = value Then Exit Property
            _noTipoPromocao = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property DtValidade As Date
        Get
            Return _dtValidade
        End Get
        Set(value As Date)
            If _dtValidade = value Then Exit Property
            _dtValidade = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property VlConversaoEmReais As Decimal
        Get
            Return _vlConversaoEmReais
        End Get
        Set(value As Decimal)
            If _vlConversaoEmReais = value Then Exit Property
            _vlConversaoEmReais = value
            _icFoiAtualizado = True
        End Set
    End Property

    ''' <summary>
    ''' Unlike the mapped properties, this setter never raises the dirty flag. The value it keeps is
    ''' the one loaded by _consultar, which _validar later compares with the database.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' While True, _validar returns at once, so saves skip both the key checks and the checksum
    ''' check.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

#Disable Warning BC42303
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#Enable Warning BC42303

    ''' <summary>
    ''' Writes the fields directly instead of going through the setters, so the dirty flag keeps its
    ''' current value. NoEdicaoObjeto, IcSincronizando and BDados are left as they are. Text fields
    ''' become String.Empty, not Nothing.
    ''' </summary>
    Public Sub Limpar()
        _cdBrinde = Nothing
        _cdBrindeConcedido = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdPromocao = Nothing
        _cdTipoNF = Nothing
        _dtEmissao = Nothing
        _icSincronizado = Nothing
        _noCupomFiscal = Nothing
        _noImpressora = Nothing
        _noNota = Nothing
        _qtBrinde = Nothing
        _qtProduto = Nothing
        _nmProduto = String.Empty
        _nmBrinde = String.Empty
        _icImprimirUmaUnidadePorRelatorio = Nothing
        _dsTextoCupomPromocaoLinha1 = String.Empty
        _dsTextoCupomPromocaoLinha2 = String.Empty
        _dsTextoCupomPromocaoLinha3 = String.Empty
        _dsTextoCupomPromocaoLinha4 = String.Empty
        _dsTextoCupomPromocaoLinha5 = String.Empty
        _qtDiasLimiteResgate = Nothing
        _noTipoPromocao = Nothing
        _dtValidade = Nothing
        _vlConversaoEmReais = Nothing
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Reports changes made through the setters since the last completed _consultar, or since
    ''' construction if no load has happened.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Nothing for an Integer is 0, so a key part equal to 0 counts as missing. For example,
        ' CdBrindeConcedido 5 with CdPessoaUsuaria 0 throws here before any database access.
        If Me.CdBrindeConcedido = Nothing OrElse Me.CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da BrindeConcedido, não foi informado o código para pesquisa")
        End If
        Dim DAL As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
        Dim reader As Common.DbDataReader = Nothing
        Try
#Disable Warning BC42016
            ' The key pair selects the row and the three trailing arguments are passed as 0. The
            ' reader is closed in Finally on every path.
            reader = DAL._consultar(Me.BDados, Me.CdBrindeConcedido, Me.CdPessoaUsuaria, 0, 0, 0)
#Enable Warning BC42016
            ' Only the first row is read. If there is no row, every property keeps its previous
            ' value, and the dirty flag is still cleared below.
            If reader.Read Then
                If reader.Item("Cd_Brinde") IsNot DBNull.Value Then
                    ' The value arrives as Object and is converted implicitly to the property
                    ' type, so a column that cannot convert raises an error here. Each column that
                    ' is DBNull is mapped to the type's default instead.
                    Me.CdBrinde = reader.Item("Cd_Brinde")
                Else
                    Me.CdBrinde = Nothing
                End If
                If reader.Item("Cd_BrindeConcedido") IsNot DBNull.Value Then
                    Me.CdBrindeConcedido = reader.Item("Cd_BrindeConcedido")
                Else
                    Me.CdBrindeConcedido = Nothing
                End If
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If reader.Item("Cd_Produto") IsNot DBNull.Value Then
                    Me.CdProduto = reader.Item("Cd_Produto")
                Else
                    Me.CdProduto = Nothing
                End If
                If reader.Item("Cd_Promocao") IsNot DBNull.Value Then
                    Me.CdPromocao = reader.Item("Cd_Promocao")
                Else
                    Me.CdPromocao = Nothing
                End If
                If reader.Item("Cd_TipoNF") IsNot DBNull.Value Then
                    Me.CdTipoNF = reader.Item("Cd_TipoNF")
                Else
                    Me.CdTipoNF = Nothing
                End If
                If reader.Item("Dt_Emissao") IsNot DBNull.Value Then
                    Me.DtEmissao = reader.Item("Dt_Emissao")
                Else
                    Me.DtEmissao = Nothing
                End If
                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = reader.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If reader.Item("No_CupomFiscal") IsNot DBNull.Value Then
                    Me.NoCupomFiscal = reader.Item("No_CupomFiscal")
                Else
                    Me.NoCupomFiscal = Nothing
                End If
                If reader.Item("No_Impressora") IsNot DBNull.Value Then
                    Me.NoImpressora = reader.Item("No_Impressora")
                Else
                    Me.NoImpressora = Nothing
                End If
                If reader.Item("No_Nota") IsNot DBNull.Value Then
                    Me.NoNota = reader.Item("No_Nota")
                Else
                    Me.NoNota = Nothing
                End If
                If reader.Item("Qt_Brinde") IsNot DBNull.Value Then
                    Me.QtBrinde = reader.Item("Qt_Brinde")
                Else
                    Me.QtBrinde = Nothing
                End If
                If reader.Item("Qt_Produto") IsNot DBNull.Value Then
                    Me.QtProduto = reader.Item("Qt_Produto")
                Else
                    Me.QtProduto = Nothing
                End If
                ' Text columns that are DBNull become String.Empty, matching what Limpar sets.
                If reader.Item("Nm_Produto") IsNot DBNull.Value Then
                    Me.NmProduto = reader.Item("Nm_Produto")
                Else
                    Me.NmProduto = String.Empty
                End If
                If reader.Item("Nm_Brinde") IsNot DBNull.Value Then
                    Me.NmBrinde = reader.Item("Nm_Brinde")
                Else
                    Me.NmBrinde = String.Empty
                End If
                ' The loaded checksum is what _validar later compares, in update mode, against the
                ' value now stored in the database. The promotion text lines, QtDiasLimiteResgate,
                ' NoTipoPromocao, DtValidade and VlConversaoEmReais are not read by this method
                ' and keep whatever they held.
                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = reader.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If
            ' The setters above raise the dirty flag while loading. Clearing it here makes a
            ' freshly loaded object report no changes.
            _icFoiAtualizado = False
        Catch e As Exception
            Throw e
        Finally
            ' The check covers a failure raised by the DAL call before any reader was returned.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try
            ' An explicit edit mode decides the path directly, without first checking whether the
            ' row exists.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.TipoIncluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.TipoAlterar Then
                Me._alterar()
            Else
                Dim DAL As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
                'Se objeto for regravado anulara os dados anteriores
#Disable Warning BC42016
                ' Any other mode asks the DAL whether the key pair already exists. An existing row
                ' is updated and a missing one is inserted, so saving twice overwrites the earlier
                ' data.
                If DAL._existe(Me.BDados, Me.CdBrindeConcedido, Me.CdPessoaUsuaria) Then
#Enable Warning BC42016
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch e As Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' Validation runs before the DAL receives the whole object. A validation error stops the
    ''' insert before anything is written.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim DAL As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
            Me._validar()
            DAL._incluir(Me.BDados, Me)
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Validates first, so a stale checksum or a missing key stops the update. It then writes only
    ''' when _registroFoiAlterado finds a difference, which costs one extra read of the row.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim DAL As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
            If Me._registroFoiAlterado Then
                DAL._alterar(Me.BDados, Me)
            End If
        Catch e As Exception
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the key pair alone, without calling _validar and without checking the checksum or
    ''' the edit mode.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim DAL As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
#Disable Warning BC42016
            DAL._excluir(Me.BDados, Me.CdBrindeConcedido, Me.CdPessoaUsuaria)
#Enable Warning BC42016
        Catch e As Exception
            Throw e
        End Try

    End Sub

    ''' <summary>
    ''' The clone carries this object's key, so _consultar on the clone overwrites its fields with
    ''' the stored row. If no row exists, the clone keeps this object's values, the comparison finds
    ''' them equal, and _alterar writes nothing.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim BrindeConcedidoBO As BrindeConcedidoBO = _clonarObjeto()
        BrindeConcedidoBO._consultar()
        Return Not (Me._objetoEIgual(BrindeConcedidoBO))
    End Function

    ''' <summary>
    ''' Copies only the thirteen fields that _objetoEIgual compares, and the clone shares the same
    ''' BancoDeDados. Names, checksum, text lines and edit mode are left at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As BrindeConcedidoBO
        Dim returnObj As New BrindeConcedidoBO(Me.BDados)
        With returnObj
            .CdBrinde = Me.CdBrinde
            .CdBrindeConcedido = Me.CdBrindeConcedido
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdPromocao = Me.CdPromocao
            .CdTipoNF = Me.CdTipoNF
            .DtEmissao = Me.DtEmissao
            .IcSincronizado = Me.IcSincronizado
            .NoCupomFiscal = Me.NoCupomFiscal
            .NoImpressora = Me.NoImpressora
            .NoNota = Me.NoNota
            .QtBrinde = Me.QtBrinde
            .QtProduto = Me.QtProduto
        End With
        Return returnObj
    End Function

    ''' <summary>
    ''' Returns False at the first mismatch in the thirteen compared fields. Fields outside that
    ''' set, such as NmBrinde or the text lines, are ignored. For example, changing only NmBrinde
    ''' leaves the objects equal, so _alterar sends no update.
    ''' </summary>
    Friend Function _objetoEIgual(BrindeConcedidoBO As BrindeConcedidoBO) As Boolean
        With BrindeConcedidoBO
            If (.CdBrinde <> Me.CdBrinde) Then Return False
            If (.CdBrindeConcedido <> Me.CdBrindeConcedido) Then Return False
            If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then Return False
            If (.CdProduto <> Me.CdProduto) Then Return False
            If (.CdPromocao <> Me.CdPromocao) Then Return False
            If (.CdTipoNF <> Me.CdTipoNF) Then Return False
            If (.DtEmissao <> Me.DtEmissao) Then Return False
            If (.IcSincronizado <> Me.IcSincronizado) Then Return False
            If (.NoCupomFiscal <> Me.NoCupomFiscal) Then Return False
            If (.NoImpressora <> Me.NoImpressora) Then Return False
            If (.NoNota <> Me.NoNota) Then Return False
            If (.QtBrinde <> Me.QtBrinde) Then Return False
            If (.QtProduto <> Me.QtProduto) Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Asks the DAL for an identifier using only the database handle; no key from this object is
    ''' passed.
    ''' </summary>
    Private Function _consultarIdentificadorBrindeConcedido(ByRef dal As IBrindeConcedidoDAL) As Integer
#Disable Warning BC42016
        Return dal._consultarIdentificador(Me.BDados)
#Enable Warning BC42016
    End Function

#Disable Warning BC42105
#Disable Warning BC42106
    ''' <summary>
    ''' Gathers every failure into one list and throws a single ErroValidacaoException at the end. A
    ''' caller therefore sees all problems from one save, not just the first.
    ''' </summary>
    Private Sub _validar()
        Dim DAL As IBrindeConcedidoDAL = FabricaDeDados.FabricarBrindeConcedidoDAL
        Dim objValidation As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim existeExcecao As Boolean = False
        ' Returns before building any failure, so a record being synchronized passes without key
        ' or checksum checks.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.TipoAlterar Then
            ' Guards against overwriting a row that changed after it was loaded. For example, if
            ' the object was loaded with checksum 7 and the database now holds 8, the update is
            ' refused until the record is read again.
            Dim noCheckSumReal As Integer = DAL._obterNoCheckSum(Me.BDados, Me.CdBrindeConcedido, Me.CdPessoaUsuaria)
            If noCheckSumReal <> Me.NoCheckSum Then
                objValidation.Add(New ExceptionValidacaoVO("CdBrindeConcedido", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeExcecao = True
            End If
        End If
        ' As in _consultar, 0 counts as missing, so a key part of 0 is reported as required.
        If Me.CdPessoaUsuaria = Nothing Then
            objValidation.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            existeExcecao = True
        End If

        If Me.CdBrindeConcedido = Nothing Then
            objValidation.Add(New ExceptionValidacaoVO("CdBrindeConcedido", "Obrigatório"))
            existeExcecao = True
        End If

        If existeExcecao Then
            ' The message includes the current CdBrindeConcedido, which may be 0 when that part of
            ' the key is missing. Callers read the details from the attached list of
            ' ExceptionValidacaoVO.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Brinde Concedido {0}", Me.CdBrindeConcedido.ToString), Nothing, objValidation)
        End If
    End Sub
#Enable Warning BC42106
#Enable Warning BC42105

End Class
