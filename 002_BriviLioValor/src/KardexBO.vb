' Holds one Kardex row, keyed by CdKardex and CdPessoaUsuaria, and moves it between memory and the
' database through an IKardexDAL that FabricaDeDados supplies on each operation. Property setters
' raise an internal change flag, which _consultar clears after loading. _salvar routes to _incluir
' or _alterar using NoEdicaoObjeto or, when no mode is set, using whether the row already exists.
' Both write paths run _validar first, which gathers every failed rule into one
' ErroValidacaoException and, when editing, compares checksums to detect a stale copy. The related
' company and product objects are cached per connection id and reloaded when their keys differ or
' a refresh is requested, while other members pass stock recalculation, checks and bulk deletion
' to the DAL.
Imports BriviLio.Valor.Comum.Enumerador

Public Class KardexBO
    'Atributos da Classe 
    Private _conexao As Common.DbConnection

    Dim _cdAlmoxarifado As Int32

    Dim _cdKardex As Int32

    Dim _cdPessoaUsuaria As Int32

    Dim _cdProduto As Int32

    Dim _cdSisTubulacao As Byte

    Dim _cdTipoKardex As Int32

    Dim _cdTipoMovimentoKardex As Int32

    Dim _dtMovimento As Date

    Dim _icSincronizado As Boolean

    Dim _qtUnidade As Decimal

    Dim _vlUnitario As Decimal


    Dim _nmProduto As String

    Dim _noCheckSum As Int32

    ''' <summary>
    ''' Edit mode that steers _salvar and decides whether _validar runs the checksum comparison.
    ''' </summary>
    Dim _noEdicaoObjeto As TipoEdicao

    ''' <summary>
    ''' When True, _validar returns without checking anything.
    ''' </summary>
    Dim _icSincronizando As Boolean

    'Atributos de Controle interno
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False. A tracked setter sets this to True when it
    ''' changes a value, and only the end of _consultar resets it; Limpar does not touch it.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' Connection id under which _empresaUsuariaBO was created; when it differs from
    ''' Contexto.IdConexao, a new instance is built.
    ''' </summary>
    Dim _idConexaoCarregada As Int32
    ''' <summary>
    ''' Connection id under which _produtoBO was created, kept apart from the company id so each
    ''' cache is checked on its own.
    ''' </summary>
    Dim _idConexaoCarregadaProduto As Int32

    'Objetos que compoem a Classe
    Friend _empresaUsuariaBO As EmpresaUsuariaBO
    Friend _produtoBO As ProdutoBO
    ''' <summary>
    ''' Instances are created inside this assembly with the database handle used for every DAL call;
    ''' DefinirBDados can replace that handle later.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdAlmoxarifado As Int32
        Get
            Return _cdAlmoxarifado
        End Get
        Set(value As Int32)
            ' The value is assigned only on a real change, so reloading identical values does not
            ' raise the flag; every tracked setter below repeats this pattern.
            If _cdAlmoxarifado <> value Then
                _cdAlmoxarifado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdKardex As Int32
        Get
            Return _cdKardex
        End Get
        Set(value As Int32)
            If _cdKardex <> value Then
                _cdKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdProduto As Int32
        Get
            Return _cdProduto
        End Get
        Set(value As Int32)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSisTubulacao As Byte
        Get
            Return _cdSisTubulacao
        End Get
        Set(value As Byte)
            If _cdSisTubulacao <> value Then
                _cdSisTubulacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoKardex As Int32
        Get
            Return _cdTipoKardex
        End Get
        Set(value As Int32)
            If _cdTipoKardex <> value Then
                _cdTipoKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoMovimentoKardex As Int32
        Get
            Return _cdTipoMovimentoKardex
        End Get
        Set(value As Int32)
            If _cdTipoMovimentoKardex <> value Then
                _cdTipoMovimentoKardex = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtMovimento As Date
        Get
            Return _dtMovimento
        End Get
        Set(value As Date)
            If _dtMovimento <> value Then
                _dtMovimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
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

    Public Property VlUnitario As Decimal
        Get
            Return _vlUnitario
        End Get
        Set(value As Decimal)
            If _vlUnitario <> value Then
                _vlUnitario = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmProduto As String
        Get
            Return _nmProduto
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them does not raise the flag.
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' _consultar reads this checksum and _validar compares it while editing. This setter and the
    ''' next two assign without touching the change flag, so setting them never marks the record as
    ''' edited.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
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
    ''' Resets the persisted fields through the backing variables, bypassing the setters. The change
    ''' flag, edit mode, sync flag, cached related objects and previous-stock values keep their
    ''' current state.
    ''' </summary>
    Public Sub Limpar()
        _cdAlmoxarifado = 0
        _cdKardex = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _cdSisTubulacao = 0
        _cdTipoKardex = 0
        _cdTipoMovimentoKardex = 0
        ' Nothing for a Date is Date.MinValue, which _validar treats as a missing movement date.
        _dtMovimento = Nothing
        _icSincronizado = False
        _qtUnidade = 0
        _vlUnitario = 0
        _nmProduto = String.Empty
        _noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Serve pra carregar um objeto KardexBO conforme parametros informado
    ''' </summary>
    Friend Sub _consultar()
        ' Both key parts are required; a zero in either one, such as a value reset by Limpar,
        ' stops the method before any DAL call.
        If CdKardex = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da Kardex, não foi informado o código para pesquisa")
        End If

        Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()
        Dim dr As Common.DbDataReader = Nothing

        Try

            dr = dal._consultar(BDados, CdKardex, CdPessoaUsuaria, 0, 0, 0, 0)

            ' Only the first row is read. If no row matches, every property keeps its previous
            ' value and no error is raised.
            If dr.Read Then

                If Not dr("Cd_Almoxarifado") Is System.DBNull.Value Then
                    CdAlmoxarifado = CType(dr("Cd_Almoxarifado"), Int32)
                Else
                    ' Assigning Nothing to an Int32 stores 0, so a null column reads the same as
                    ' an unset field; the Byte, Boolean and Date branches below behave the same
                    ' way.
                    CdAlmoxarifado = Nothing
                End If

                If Not dr("Cd_Kardex") Is System.DBNull.Value Then
                    CdKardex = CType(dr("Cd_Kardex"), Int32)
                Else
                    CdKardex = Nothing
                End If

                If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Int32)
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If Not dr("Cd_Produto") Is System.DBNull.Value Then
                    CdProduto = CType(dr("Cd_Produto"), Int32)
                Else
                    CdProduto = Nothing
                End If

                If Not dr("Cd_SisTubulacao") Is System.DBNull.Value Then
                    CdSisTubulacao = CType(dr("Cd_SisTubulacao"), Byte)
                Else
                    CdSisTubulacao = Nothing
                End If

                If Not dr("Cd_TipoKardex") Is System.DBNull.Value Then
                    CdTipoKardex = CType(dr("Cd_TipoKardex"), Int32)
                Else
                    CdTipoKardex = Nothing
                End If

                If Not dr("Cd_TipoMovimentoKardex") Is System.DBNull.Value Then
                    CdTipoMovimentoKardex = CType(dr("Cd_TipoMovimentoKardex"), Int32)
                Else
                    CdTipoMovimentoKardex = Nothing
                End If

                If Not dr("Dt_Movimento") Is System.DBNull.Value Then
                    DtMovimento = CType(dr("Dt_Movimento"), Date)
                Else
                    DtMovimento = Nothing
                End If

                If Not dr("Ic_Sincronizado") Is System.DBNull.Value Then
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If

                If Not dr("Qt_Unidade") Is System.DBNull.Value Then
                    QtUnidade = CType(dr("Qt_Unidade"), Decimal)
                Else
                    QtUnidade = Decimal.Zero
                End If

                If Not dr("Vl_Unitario") Is System.DBNull.Value Then
                    VlUnitario = CType(dr("Vl_Unitario"), Decimal)
                Else
                    VlUnitario = Decimal.Zero
                End If

                If Not dr("Nm_Produto") Is System.DBNull.Value Then
                    NmProduto = CType(dr("Nm_Produto"), String)
                Else
                    NmProduto = String.Empty
                End If

                If Not dr("No_CheckSum") Is System.DBNull.Value Then
                    NoCheckSum = CType(dr("No_CheckSum"), Int32)
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Reset after the setters above have raised the flag, so a freshly loaded object
            ' reports no pending change; this also happens when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally

            ' The reader is closed on success and on failure; dr stays Nothing only when the DAL
            ' call itself threw.
            If Not (dr Is Nothing) Then
                dr.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Returns the record key: the value from _incluir when inserting, otherwise CdKardex as it
    ''' stands after the update.
    ''' </summary>
    Friend Function _salvar() As Int32
        Try
            Select Case NoEdicaoObjeto
                Case TipoEdicao.Incluindo : Return _incluir()
                Case TipoEdicao.Alterando : _alterar()
                ' With no explicit mode, an existence check on the two keys picks update or
                ' insert. On this path NoEdicaoObjeto is not Alterando, so _validar skips the
                ' checksum comparison.
                Case Else
                    Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()
                    If dal._existe(BDados, CdKardex, CdPessoaUsuaria) Then
                        _alterar()
                    Else
                        Return _incluir()
                    End If
            End Select
        Catch ex As Exception
            Throw ex
        End Try
        Return CdKardex
    End Function

    Friend Function _incluir() As Int32
        Try
            Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()

            ' Nothing compared with an Int32 is 0, so a zero key is replaced by the next
            ' identifier from the DAL. This must happen before _validar, which rejects CdKardex =
            ' 0.
            If CdKardex = Nothing Then
                CdKardex = _consultarIdentificadorKardex(dal)
            End If

            _validar()

            ' The DAL receives the whole object, so every property value at this moment is what
            ' gets written.
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return CdKardex
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object: CdKardex after a write, or Nothing
    ''' when Exit Function skips an unchanged record.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation runs before the change check, so an outdated checksum or a missing
            ' required field still throws even when nothing differs from the stored row.
            _validar()
            Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()

            ' Comparing against a fresh copy from the database skips the update when the eleven
            ' compared fields already match the stored row.
            If Not _registroFoiAlterado() Then
                Exit Function
            End If

            dal._alterar(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return CdKardex
    End Function

    Friend Sub _excluir()
        Try

            Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()
            ' Deletes by the two key parts only; no other property is read.
            dal._excluir(BDados, CdKardex, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Builds a copy with the same keys, reloads that copy from the database and compares it with
    ''' this object. If no row matches the keys, the copy keeps the values copied from this object,
    ''' so the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim kardexBO As KardexBO = Me._clonarObjeto
        kardexBO._consultar()
        Return Not Me._objetoEIgual(kardexBO)
    End Function

    ''' <summary>
    ''' Copies the eleven fields that _objetoEIgual compares. NmProduto, NoCheckSum, NoEdicaoObjeto,
    ''' IcSincronizando and the previous-stock values are not copied, and the copy shares this
    ''' object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As KardexBO
        Dim _kardexBO = New KardexBO(BDados)

        With _kardexBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdKardex = Me.CdKardex
            .CdAlmoxarifado = Me.CdAlmoxarifado
            .CdProduto = Me.CdProduto
            .DtMovimento = Me.DtMovimento
            .CdTipoMovimentoKardex = Me.CdTipoMovimentoKardex
            .CdTipoKardex = Me.CdTipoKardex
            .CdSisTubulacao = Me.CdSisTubulacao
            .QtUnidade = Me.QtUnidade
            .VlUnitario = Me.VlUnitario
            .IcSincronizado = Me.IcSincronizado
        End With

        Return _kardexBO
    End Function

    ''' <summary>
    ''' Returns False at the first of the eleven fields that differs and True only when all of them
    ''' match. For example, identical keys and values except QtUnidade 5 versus 6 return False at
    ''' the QtUnidade test.
    ''' </summary>
    Friend Function _objetoEIgual(KardexBO As KardexBO) As Boolean

        With KardexBO
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdKardex = Me.CdKardex Then
                Return False
            ElseIf Not .CdAlmoxarifado = Me.CdAlmoxarifado Then
                Return False
            ElseIf Not .CdProduto = Me.CdProduto Then
                Return False
            ElseIf Not .DtMovimento = Me.DtMovimento Then
                Return False
            ElseIf Not .CdTipoMovimentoKardex = Me.CdTipoMovimentoKardex Then
                Return False
            ElseIf Not .CdTipoKardex = Me.CdTipoKardex Then
                Return False
            ElseIf Not .CdSisTubulacao = Me.CdSisTubulacao Then
                Return False
            ElseIf Not .QtUnidade = Me.QtUnidade Then
                Return False
            ElseIf Not .VlUnitario = Me.VlUnitario Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    ''' <summary>
    ''' Busca o proximo valor da chave primaria
    ''' </summary>
    Private Function _consultarIdentificadorKardex(ByRef dal As IKardexDAL) _
        As Int32
        ' Called by _incluir only when CdKardex is zero.
        Return dal._consultarIdentificador(BDados)
    End Function


    ''' <summary>
    ''' Método que retorna um objeto com a mesma PK
    ''' </summary>
    Public Function EmpresaUsuaria(Optional IcRefresh As Boolean = False) As EmpresaUsuariaBO
        ' Opens the connection for the lookup and closes it in Finally, whether the load succeeds
        ' or throws; Produto below follows the same pattern.
        Try
            BDados.AbrirConexao()
            Return _obterEmpresaUsuariaBO(IcRefresh)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Método que retorna um objeto com a mesma PK
    ''' </summary>
    Public Function Produto(Optional IcRefresh As Boolean = False) As ProdutoBO
        Try
            BDados.AbrirConexao()
            Return _obterProdutoBO(IcRefresh)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Friend Function _obterEmpresaUsuariaBO(Optional IcRefresh As Boolean = False) As EmpresaUsuariaBO

        ' The cached company is rebuilt when the connection id changes. _obterProdutoBO keeps
        ' its own id, so each cache records the id it was built under.
        If _empresaUsuariaBO Is Nothing OrElse _idConexaoCarregada <> Contexto.IdConexao Then
            _empresaUsuariaBO = New EmpresaUsuariaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' This check runs after the cache check, so a missing company key still leaves the new
        ' empty instance cached.
        If Me.CdPessoaUsuaria = 0 Then
            Dim pkNula As String = "CdPessoaUsuaria"
            Throw New Exception(" 'No Kardex ' quando foi pesquisar empresaUsuaria não foi informado o código " + pkNula)
        End If

        ' Without a refresh, a cached object whose key matches is returned without a query.
        If Not IcRefresh Then
            If _empresaUsuariaBO.CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return _empresaUsuariaBO
            End If
        End If

        Try
            With _empresaUsuariaBO
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                ._consultar()
            End With

        Catch ex As Exception
            ' Clearing the cache on failure makes the next call build a new instance instead of
            ' returning a partly loaded one.
            _empresaUsuariaBO = Nothing
            Throw ex
        End Try

        Return _empresaUsuariaBO
    End Function
    Friend Function _obterProdutoBO(Optional IcRefresh As Boolean = False) As ProdutoBO

        ' Or evaluates both operands, unlike OrElse, but each operand here is a plain comparison,
        ' so the outcome is the same.
        If _produtoBO Is Nothing Or _idConexaoCarregadaProduto <> Contexto.IdConexao Then
            _produtoBO = New ProdutoBO(BDados)
            _idConexaoCarregadaProduto = Contexto.IdConexao
        End If

        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = 0 Then
            ' pkNula starts as Nothing, and VB treats Nothing as equal to String.Empty, so the
            ' test below can tell whether the first key was already named. Both keys zero gives '
            ' CdPessoaUsuaria ;CdProduto'; only the product zero gives ' CdProduto'.
            Dim pkNula As String
            If Me.CdPessoaUsuaria = 0 Then
                pkNula = " CdPessoaUsuaria"
            End If
            If Me.CdProduto = 0 Then
                If pkNula = String.Empty Then
                    pkNula = " CdProduto"
                Else
                    pkNula += " ;CdProduto"
                End If
            End If

            Throw New Exception(" 'No Kardex' quando foi pesquisar produto não foi informado o código " + pkNula)
        End If

        If Not IcRefresh Then
            ' Both key parts must match the cached product to skip the query.
            If _produtoBO.CdPessoaUsuaria = Me.CdPessoaUsuaria And _produtoBO.CdProduto = Me.CdProduto Then
                Return _produtoBO
            End If
        End If

        Try
            With _produtoBO
                .CdPessoaUsuaria = Me.CdPessoaUsuaria
                .CdProduto = Me.CdProduto
                ._consultar()
            End With

        Catch ex As Exception
            _produtoBO = Nothing
            Throw ex
        End Try

        Return _produtoBO
    End Function

    ''' <summary>
    ''' The previous stock quantity and average cost are not loaded by _consultar, not cleared by
    ''' Limpar, not copied by _clonarObjeto and not compared by _objetoEIgual, yet their setters
    ''' still raise the change flag.
    ''' </summary>
    Dim _qtEstoqueAnt As Decimal

    Dim _vlCustoMedioAnt As Decimal


    ''' <summary>
    ''' Propriedades do estoque do produto antes do ultimo kardex
    ''' </summary>
    Public Property QtEstoqueAnt As Decimal

        Get
            Return _qtEstoqueAnt
        End Get
        Set(value As Decimal)
            If _qtEstoqueAnt <> value Then
                _qtEstoqueAnt = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCustoMedioAnt As Decimal

        Get
            Return _vlCustoMedioAnt
        End Get
        Set(value As Decimal)
            If _vlCustoMedioAnt <> value Then
                _vlCustoMedioAnt = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Collects every failing rule into one list and throws a single ErroValidacaoException at the
    ''' end, so callers see all problems together instead of only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()
        Dim exceptionVOList As New List(Of ExceptionValidacaoVO)
        Dim exist As Boolean = False

        ' While IcSincronizando is set, every check below is skipped, including the checksum
        ' comparison.
        If Me.IcSincronizando Then
            Return
        End If

        ' Optimistic concurrency check: the checksum stored in the database must equal the one
        ' read when this object was loaded, and a different value means the row changed after the
        ' load.
        If NoEdicaoObjeto = TipoEdicao.Alterando Then
            Dim noCheckSumBanco As Int32 = dal._obterNoCheckSum(BDados, CdKardex, CdPessoaUsuaria)
            If noCheckSumBanco <> Me.NoCheckSum Then
                exceptionVOList.Add(New ExceptionValidacaoVO("CdLancamentoKardex", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                exist = True
            End If
        End If

        If CdPessoaUsuaria = 0 Then
            exceptionVOList.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório na tabela do Kardex"))
            exist = True
        End If

        If CdKardex = 0 Then
            exceptionVOList.Add(New ExceptionValidacaoVO("CdKardex", "Obrigatório o cdKardex na tabela do Kardex"))
            exist = True
        End If

        If CdAlmoxarifado = 0 Then
            exceptionVOList.Add(New ExceptionValidacaoVO("CdAlmoxarifado", "Obrigatório o CdAlmoxarifado na tabela do Kardex"))
            exist = True
        End If

        If CdProduto = 0 Then
            exceptionVOList.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório o CdProduto na tabela do Kardex"))
            exist = True
        End If

        ' An unset date equals Nothing, which is Date.MinValue.
        If DtMovimento = Nothing Then
            exceptionVOList.Add(New ExceptionValidacaoVO("DtMovimento", "Obrigatório o DtMovimento na tabela do Kardex"))
            exist = True
        End If

        If CdTipoMovimentoKardex = 0 Then
            exceptionVOList.Add(New ExceptionValidacaoVO("CdTipoMovimentoKardex", "Obrigatório o CdTipoMovimentoKardex na tabela do Kardex"))
            exist = True
        End If

        If CdTipoKardex = 0 Then
            exceptionVOList.Add(New ExceptionValidacaoVO("CdTipoKardex", "Obrigatório o CdTipoKardex na tabela do Kardex"))
            exist = True
        End If

        ' Only zero is rejected; a negative quantity passes this check.
        If QtUnidade = 0 Then
            exceptionVOList.Add(New ExceptionValidacaoVO("QtUnidade", "Obrigatório o QtUnidade na tabela do Kardex"))
            exist = True
        End If

        If exist Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Kardex {0}", CdKardex.ToString), Nothing, exceptionVOList)

        End If
    End Sub

    ''' <summary>
    ''' Runs the same validated, change-checked update as _alterar.
    ''' </summary>
    Friend Sub _alterarKardex(Optional ByVal IcBloquearVendaQuandoEstoqueForNegativo As Boolean = True)
        _alterar()

    End Sub

    ''' <summary>
    ''' Função para conferir o a correção de estoque do Kardex
    ''' </summary>
    Friend Function _conferirECorrigirEstoqueKardex(ByRef DtInicialDeAtualizacao As Date) As Boolean
        ' Uses the _produtoBO field directly instead of _obterProdutoBO, so a product object must
        ' already be cached, for example by Produto or _obterProdutoBO; only its keys are
        ' overwritten before the call is passed on.
        With _produtoBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            ._conferirECorrigirEstoqueKardex(BDados, DtInicialDeAtualizacao)
        End With

        ' Returns True whenever the product call returns without throwing.
        Return True
    End Function

    Friend Function _atualizaEstoqueKardex(CdPessoaUsuaria As Int32, DtInicial As Date) As Int32
        Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()

        ' Any non-zero result from the DAL call is treated as a failure of the stock update
        ' procedure.
        If dal._atualizaEstoqueKardex(BDados, CdPessoaUsuaria, DtInicial) <> 0 Then
            Throw New Exception("Erro ao execultar a Proc. Estoque_AtualizarEstoque ")
        End If
    End Function


    Friend Sub _excluirKardexSemVenda(CdPessoaUsuaria As Int32, DtUltimoFechamento As Date)
        Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()

        dal._excluirKardexSemVenda(BDados, CdPessoaUsuaria, DtUltimoFechamento)
    End Sub

    Friend Sub _conferirCalculoEstoque(CdPessoaUsuaria As Int32, DtInicialDeAtualizacao As Date)
        Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()

        Dim dr As Common.DbDataReader = Nothing
        Try
        ' A returned row describes a product whose stock does not reconcile; only the first row is
        ' reported.
        dr = dal._conferirCalculoEstoque(BDados, CdPessoaUsuaria, DtInicialDeAtualizacao)

        If dr.Read Then
            ' The difference is (initial + entries) - (exits + final). For example, initial 10,
            ' entries 5, exits 3 and final 11 give 1.0. The start date shown is one month before
            ' DtInicialDeAtualizacao.
            Throw New ExecuteSqlException(("Erro na conferencia do cálculo do estoque do produto:" & dr("Nm_Produto") & ",encontrado diferença de:" & _
                    Format((dr("Qt_EstoqueInicial") + dr("Qt_Entradas")) - (dr("Qt_Saidas") + dr("Qt_EstoqueFinal")), "###,###,##0.0") _
                    & " " & "(Data Inicio conferencia: " & Format(DateAdd("m", -1, DtInicialDeAtualizacao), "dd/MM/yy") & ", " _
                    & "estoque inicial: " & Format(dr("Qt_EstoqueInicial"), "###,###.###") & ", " & "entradas: " & Format(dr("Qt_Entradas"), "###,###.###") & ", " _
                    & "saídas: " & Format(dr("Qt_Saidas"), "###,###.###") & ", " & "estoque final: " & Format(dr("Qt_EstoqueFinal"), "###,###.###") & ")"))

        End If
        Finally
            If Not (dr Is Nothing) Then
                dr.Close()
            End If
        End Try
    End Sub
    Friend Function _vericarSeExisteKardexParaProduto(CdPessoaUsuaria As Int32, CdProduto As Integer) As Integer
        Dim dal As IKardexDAL = FabricaDeDados.FabricarKardexDAL()

        ' Returns the DAL's integer unchanged for the given company and product keys.
        Return dal._vericarSeExisteKardexParaProduto(BDados, CdPessoaUsuaria, CdProduto)
    End Function

End Class
