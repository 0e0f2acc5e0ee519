' Business object for one item of a warehouse transfer: it loads, validates, saves and deletes the
' item row through the DAL from FabricaDeDados, and keeps two Kardex entries in step with it, one
' for the receiving warehouse and one for the sending warehouse. Property setters raise a changed
' flag only when a value actually differs, and _consultar clears that flag after a load. _salvar
' picks insert or update from NoEdicaoObjeto. On insert, the Kardex entries are created first, so
' that validation finds both Kardex codes filled. On update, the database row is re-read and
' compared, and only a real difference triggers the writes.
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Classe de itemtransferenciaalmoxarifado.
''' </summary>
Public Class ItemTransferenciaAlmoxarifadoBO


    Private _conexao As System.Data.Common.DbConnection
    Private _cdKardexEntrada As Integer
    Private _cdKardexSaida As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdTransferenciaAlmoxarifado As Integer
    Private _icSincronizado As Integer
    Private _noItemTransferenciaAlmoxarifado As Integer
    Private _qtUnidade As Decimal
    Private _nmProduto As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode that _salvar and _validar use to choose between insert and update, and whether to
    ''' check the checksum.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and the flag is copied onto new Kardex entries.
    ''' </summary>
    Private _icSincronizando As Boolean
    '1 - Conexão - ||BDados||
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by the tracked setters when a value changes, reset to False at the end of
    ''' _consultar; Limpar does not reset it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    ''' <summary>
    ''' The database handle passed here is used by every DAL call and every KardexBO this object
    ''' creates.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    Public Property CdKardexEntrada As Integer
        Get
            Return _cdKardexEntrada
        End Get
        Set(value As Integer)
            If _cdKardexEntrada <> value Then
                _cdKardexEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdKardexSaida As Integer
        Get
            Return _cdKardexSaida
        End Get
        Set(value As Integer)
            If _cdKardexSaida <> value Then
                _cdKardexSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto As Integer
        Get
            Return _cdProduto
        End Get
        Set(value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTransferenciaAlmoxarifado As Integer
        Get
            Return _cdTransferenciaAlmoxarifado
        End Get
        Set(value As Integer)
            If _cdTransferenciaAlmoxarifado <> value Then
                _cdTransferenciaAlmoxarifado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Integer
        Get
            Return _icSincronizado
        End Get
        Set(value As Integer)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoItemTransferenciaAlmoxarifado As Integer
        Get
            Return _noItemTransferenciaAlmoxarifado
        End Get
        Set(value As Integer)
            If _noItemTransferenciaAlmoxarifado <> value Then
                _noItemTransferenciaAlmoxarifado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtUnidade As Decimal
        Get
            Return _qtUnidade
        End Get
        Set(value As Decimal)
            If _qtUnidade <> value Then
                _qtUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(value As String)
            ' In Visual Basic, Nothing and an empty string compare equal, so switching between
            ' them does not mark the object as changed.
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the checksum read in _consultar; in Edicao mode _validar compares it with the stored
    ''' one to refuse an update based on stale data.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the stored data fields to zero or empty; the edit mode, sync flags, warehouse codes,
    ''' date and dirty flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdKardexEntrada = 0
        _cdKardexSaida = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _cdTransferenciaAlmoxarifado = 0
        _icSincronizado = 0
        _noItemTransferenciaAlmoxarifado = 0
        _qtUnidade = 0.0
        _nmProduto = String.Empty
        _noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the database handle, so later DAL calls and new KardexBO instances use the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


    ''' <summary>
    ''' Loads the row identified by the three key fields; it throws if any of CdPessoaUsuaria,
    ''' CdTransferenciaAlmoxarifado or NoItemTransferenciaAlmoxarifado is zero.
    ''' </summary>
    Friend Sub _consultar()

        If Not (Me.CdPessoaUsuaria <> 0 AndAlso Me.CdTransferenciaAlmoxarifado <> 0) OrElse Me.NoItemTransferenciaAlmoxarifado = 0 Then Throw New Exception("Erro na consulta da ItemTransferenciaAlmoxarifado, não foi informado o código para pesquisa")

        Dim _itemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
        Dim _reader As System.Data.Common.DbDataReader = Nothing

        Try

            With _itemTransferenciaAlmoxarifadoDAL
                _reader = ._consultar(BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaAlmoxarifado, Me.NoItemTransferenciaAlmoxarifado)
                ' If no row matches, every field keeps its previous value and no error is raised.
                If _reader.Read Then
                    ' Each column falls back to zero or an empty string when it is DBNull, so a
                    ' null key column overwrites the in-memory key with 0.
                    If Not _reader.Item("Cd_KardexEntrada") Is DBNull.Value Then Me.CdKardexEntrada = CType(_reader.Item("Cd_KardexEntrada"), System.Int32) Else Me.CdKardexEntrada = 0
                    If Not _reader.Item("Cd_KardexSaida") Is DBNull.Value Then Me.CdKardexSaida = CType(_reader.Item("Cd_KardexSaida"), System.Int32) Else Me.CdKardexSaida = 0
                    If Not _reader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then Me.CdPessoaUsuaria = CType(_reader.Item("Cd_PessoaUsuaria"), System.Int32) Else Me.CdPessoaUsuaria = 0
                    If Not _reader.Item("Cd_Produto") Is DBNull.Value Then Me.CdProduto = CType(_reader.Item("Cd_Produto"), System.Int32) Else Me.CdProduto = 0
                    If Not _reader.Item("Cd_TransferenciaAlmoxarifado") Is DBNull.Value Then Me.CdTransferenciaAlmoxarifado = CType(_reader.Item("Cd_TransferenciaAlmoxarifado"), System.Int32) Else Me.CdTransferenciaAlmoxarifado = 0
                    If Not _reader.Item("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = CType(_reader.Item("Ic_Sincronizado"), System.Int32) Else Me.IcSincronizado = 0
                    If Not _reader.Item("No_ItemTransferenciaAlmoxarifado") Is DBNull.Value Then Me.NoItemTransferenciaAlmoxarifado = CType(_reader.Item("No_ItemTransferenciaAlmoxarifado"), System.Int32) Else Me.NoItemTransferenciaAlmoxarifado = 0
                    If Not _reader.Item("Qt_Unidade") Is DBNull.Value Then Me.QtUnidade = CType(_reader.Item("Qt_Unidade"), System.Decimal) Else Me.QtUnidade = 0.0
                    If Not _reader.Item("Nm_Produto") Is DBNull.Value Then Me.NmProduto = CType(_reader.Item("Nm_Produto"), System.String) Else Me.NmProduto = String.Empty
                    If Not _reader.Item("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = CType(_reader.Item("No_CheckSum"), System.Int32) Else Me.NoCheckSum = 0
                End If
            End With
            ' Loading goes through the setters, which raise the dirty flag, so it is cleared here
            ' to mark the object as matching the database.
            _icFoiAtualizado = False
        Catch ex As Exception

            Throw ex
        Finally

            ' The reader is closed in Finally, so it is released even when a column cast throws.
            If Not _reader Is Nothing Then _reader.Close()

        End Try
    End Sub
    ''' <summary>
    ''' Novo always inserts and Edicao always updates; any other mode asks the DAL whether the key
    ''' already exists and updates or inserts accordingly.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Novo Then
                _incluir()
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Edicao Then
                _alterar()
            Else
                If FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL()._existe(BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaAlmoxarifado, Me.NoItemTransferenciaAlmoxarifado) Then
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
    ''' Kardex codes are filled before _validar because validation rejects a zero CdKardexEntrada or
    ''' CdKardexSaida.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim _itemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
            ' Example: with QtUnidade 5 and CdKardexEntrada 0, a Kardex of movement type 16 is
            ' created for CdAlmoxarifadoEntrada and its new code is stored; with QtUnidade 0 or
            ' below nothing is created and _validar then fails.
            If Me.CdKardexEntrada = 0 AndAlso Me.QtUnidade > 0 Then Me.CdKardexEntrada = _incluirKardex(16, Me.CdAlmoxarifadoEntrada)
            ' The same step for the sending side, using movement type 26 and CdAlmoxarifadoSaida;
            ' a code that is already set is kept and no new Kardex is created.
            If Me.CdKardexSaida = 0 AndAlso Me.QtUnidade > 0 Then Me.CdKardexSaida = _incluirKardex(26, Me.CdAlmoxarifadoSaida)
            _validar()
            _itemTransferenciaAlmoxarifadoDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Validation, including the checksum check, runs before the database is compared, so stale
    ''' data is rejected even when nothing differs.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim _itemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
            ' Nothing is written when the stored row already matches the eight compared fields, so
            ' neither the Kardex entries nor the item row is touched.
            If _registroFoiAlterado() Then
                ' Only the quantity is pushed to both existing Kardex entries; product, warehouse
                ' and date on those entries are left as loaded.
                If Me.CdKardexEntrada > 0 AndAlso Me.QtUnidade > 0 Then _alterarKardex(Me.CdKardexEntrada)
                If Me.CdKardexSaida > 0 AndAlso Me.QtUnidade > 0 Then _alterarKardex(Me.CdKardexSaida)
                _itemTransferenciaAlmoxarifadoDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The item row is deleted before its Kardex entries; the Kardex rows are removed only when
    ''' their codes are set and QtUnidade is positive.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim _itemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
            _itemTransferenciaAlmoxarifadoDAL._excluir(BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaAlmoxarifado, Me.NoItemTransferenciaAlmoxarifado)
            If Me.CdKardexEntrada > 0 AndAlso Me.QtUnidade > 0 Then _excluirKardex(Me.CdKardexEntrada)
            If Me.CdKardexSaida > 0 AndAlso Me.QtUnidade > 0 Then _excluirKardex(Me.CdKardexSaida)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy that carries the same keys, reloads it from the database, and reports True
    ''' when the stored row differs from this object.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim _clone As ItemTransferenciaAlmoxarifadoBO = _clonarObjeto()
        _clone._consultar()
        Return (Not _objetoEIgual(_clone))
    End Function


    ''' <summary>
    ''' Copies only the eight fields that _objetoEIgual compares; NmProduto, NoCheckSum, the edit
    ''' mode and the warehouse codes are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemTransferenciaAlmoxarifadoBO
        Dim _itemTransferenciaAlmoxarifadoBO As New ItemTransferenciaAlmoxarifadoBO(BDados)
        With _itemTransferenciaAlmoxarifadoBO
            .CdKardexEntrada = Me.CdKardexEntrada
            .CdKardexSaida = Me.CdKardexSaida
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .CdTransferenciaAlmoxarifado = Me.CdTransferenciaAlmoxarifado
            .IcSincronizado = Me.IcSincronizado
            .NoItemTransferenciaAlmoxarifado = Me.NoItemTransferenciaAlmoxarifado
            .QtUnidade = Me.QtUnidade
        End With
        Return _itemTransferenciaAlmoxarifadoBO
    End Function

    ''' <summary>
    ''' Compares the three keys, product, both Kardex codes, IcSincronizado and QtUnidade; NmProduto
    ''' and NoCheckSum are ignored.
    ''' </summary>
    Friend Function _objetoEIgual(ItemTransferenciaAlmoxarifadoBO As ItemTransferenciaAlmoxarifadoBO) As Boolean
        With ItemTransferenciaAlmoxarifadoBO
            If .CdKardexEntrada <> Me.CdKardexEntrada Then Return False
            If .CdKardexSaida <> Me.CdKardexSaida Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdProduto <> Me.CdProduto Then Return False
            If .CdTransferenciaAlmoxarifado <> Me.CdTransferenciaAlmoxarifado Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoItemTransferenciaAlmoxarifado <> Me.NoItemTransferenciaAlmoxarifado Then Return False
            If .QtUnidade <> Me.QtUnidade Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Receiving warehouse that is passed to the type 16 Kardex created in _incluir; it is not
    ''' loaded or saved with the item row.
    ''' </summary>
    Private _CdAlmoxarifadoEntrada As Integer
    Public Property CdAlmoxarifadoEntrada() As Integer
        Get
            Return _CdAlmoxarifadoEntrada
        End Get
        Set(ByVal value As Integer)
            _CdAlmoxarifadoEntrada = value
        End Set
    End Property

    ''' <summary>
    ''' Sending warehouse that is passed to the type 26 Kardex created in _incluir.
    ''' </summary>
    Private _CdAlmoxarifadoSaida As Integer
    Public Property CdAlmoxarifadoSaida() As Integer
        Get
            Return _CdAlmoxarifadoSaida
        End Get
        Set(ByVal value As Integer)
            _CdAlmoxarifadoSaida = value
        End Set
    End Property
    ''' <summary>
    ''' Becomes DtMovimento on the Kardex entries created in _incluir.
    ''' </summary>
    Private _DtTransferenciaAlmoxarifado As DateTime
    Public Property DtTransferenciaAlmoxarifado() As DateTime
        Get
            Return _DtTransferenciaAlmoxarifado
        End Get
        Set(ByVal value As DateTime)
            _DtTransferenciaAlmoxarifado = value
        End Set
    End Property

    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException, so the
    ''' caller sees all problems at once.
    ''' </summary>
    Private Sub _validar()

        Dim _itemTransferenciaAlmoxarifadoDAL As IItemTransferenciaAlmoxarifadoDAL = FabricaDeDados.FabricarItemTransferenciaAlmoxarifadoDAL
        Dim _validacoes As New List(Of ExceptionValidacaoVO)
        Dim _existeErro As Boolean = False

        ' The sync path bypasses every rule, including the checksum and required-field checks.
        If Me.IcSincronizando Then Return

        If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Edicao Then
            ' Reads the checksum currently stored for the key; any mismatch with the loaded
            ' NoCheckSum means the row changed after it was read.
            Dim _nchk As Integer = _itemTransferenciaAlmoxarifadoDAL._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.CdTransferenciaAlmoxarifado, Me.NoItemTransferenciaAlmoxarifado)
            If _nchk <> Me.NoCheckSum Then
                _validacoes.Add(New ExceptionValidacaoVO("CdItemTransferenciaAlmoxarifado", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _existeErro = True
            End If
        End If


        If Me.CdPessoaUsuaria = 0 Then
            _validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório informar o CdPessoaUsuaria na tabela Item Transferencia Almoxarifado"))
            _existeErro = True
        End If

        If Me.CdTransferenciaAlmoxarifado = 0 Then
            _validacoes.Add(New ExceptionValidacaoVO("CdTransferenciaAlmoxarifado", "Obrigatório informar o CdTransferenciaAlmoxarifado na tabela Item Transferencia Almoxarifado"))
            _existeErro = True
        End If

        If Me.NoItemTransferenciaAlmoxarifado = 0 Then
            _validacoes.Add(New ExceptionValidacaoVO("NoItemTransferenciaAlmoxarifado", "Obrigatório informar o NoItemTransferenciaAlmoxarifado na tabela Item Transferencia Almoxarifado"))
            _existeErro = True
        End If

        If Me.CdProduto = 0 Then
            _validacoes.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório informar o CdProduto na tabela Item Transferencia Almoxarifado"))
            _existeErro = True
        End If

        ' A zero quantity fails here; a negative one passes this check, but on insert it leaves
        ' the Kardex codes at zero, so the two checks below fail instead.
        If Me.QtUnidade = 0 Then
            _validacoes.Add(New ExceptionValidacaoVO("QtUnidade", "Obrigatório informar o QtUnidade na tabela Item Transferencia Almoxarifado"))
            _existeErro = True
        End If

        If Me.CdKardexSaida = 0 Then
            _validacoes.Add(New ExceptionValidacaoVO("CdKardexSaida", "Obrigatório informar o CdKardexSaida na tabela Item Transferencia Almoxarifado"))
            _existeErro = True
        End If

        If Me.CdKardexEntrada = 0 Then
            _validacoes.Add(New ExceptionValidacaoVO("CdKardexEntrada", "Obrigatório informar o CdKardexEntrada na tabela Item Transferencia Almoxarifado"))
            _existeErro = True
        End If

        ' The message names the transfer code; the field-level details travel in the validation
        ' list.
        If _existeErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTransferenciaAlmoxarifado.ToString()), Nothing, _validacoes)
    End Sub

    ''' <summary>
    ''' Creates a new Kardex with CdKardex 0 and CdTipoKardex 1, copying product, quantity, date and
    ''' user from this item and using the warehouse passed in.
    ''' </summary>
    Private Function _incluirKardex(ByVal CdTipoMovimentoKardex As Integer, CdAlmoxarifado As Integer) As Integer
        Dim _KardexBO As KardexBO
        _KardexBO = New KardexBO(BDados)
        With _KardexBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdKardex = 0
            .DtMovimento = DtTransferenciaAlmoxarifado
            .CdAlmoxarifado = CdAlmoxarifado
            .CdTipoMovimentoKardex = CdTipoMovimentoKardex
            .CdTipoKardex = 1
            .CdProduto = CdProduto
            .QtUnidade = QtUnidade
            .IcSincronizando = IcSincronizando
            ._incluir()
        End With
        ' The new code is written into CdKardexEntrada for type 16 or CdKardexSaida for type 26; a
        ' zero code, or any other movement type, throws.
        If _KardexBO.CdKardex <> 0 AndAlso CdTipoMovimentoKardex = 16 Then
            CdKardexEntrada = _KardexBO.CdKardex
        ElseIf _KardexBO.CdKardex <> 0 AndAlso CdTipoMovimentoKardex = 26 Then
            CdKardexSaida = _KardexBO.CdKardex
        Else
            Throw New Exception("Erro ao incluir o Kardex o valor Cd_Kardex é : " & _KardexBO.CdKardex.ToString)
        End If
        Return _KardexBO.CdKardex
    End Function


    ''' <summary>
    ''' Loads the existing Kardex by user and code, changes only its quantity, and saves it.
    ''' </summary>
    Private Function _alterarKardex(ByVal CdKardex As Integer) As Integer
        Dim _KardexBO As KardexBO
        _KardexBO = New KardexBO(BDados)
        With _KardexBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdKardex = CdKardex
            ._consultar()
            .QtUnidade = Me.QtUnidade
            ._alterar()
        End With
        Return _KardexBO.CdKardex
    End Function
    ''' <summary>
    ''' Loads the Kardex first so that its delete works on the stored record, then deletes it; the
    ''' code it returns is the one passed in.
    ''' </summary>
    Private Function _excluirKardex(ByVal CdKardex As Integer) As Integer
        Dim _KardexBO As KardexBO
        _KardexBO = New KardexBO(BDados)
        With _KardexBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdKardex = CdKardex
            ._consultar()
            ._excluir()
        End With
        Return _KardexBO.CdKardex
    End Function
End Class
