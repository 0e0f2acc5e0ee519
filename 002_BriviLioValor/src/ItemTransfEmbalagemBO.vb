''' <summary>
''' Represents one packaging-transfer record, keyed by CdPessoaUsuaria and NoTransferencia, that
''' moves stock from one product to another by writing two kardex movements and then saving the
''' record itself. Property setters mark the object dirty only when a value really changes, and
''' _consultar loads a row through the DAL from FabricaDeDados and then clears that flag. _salvar
''' sends the object to _incluir or _alterar according to NoEdicaoObjeto, or according to an
''' existence check when the mode is neither. Incluir must run its steps in order, because the
''' incoming kardex takes its price from the outgoing one. Related company and product objects are
''' cached per connection id from Contexto.
''' </summary>
Public Class ItemTransfEmbalagemBO
    ''' <summary>
    ''' Kardex codes are filled by Incluir after each kardex row is inserted, so the saved record
    ''' points at both stock movements.
    ''' </summary>
    Private _cdKardexBaixa As Int32
    Private _cdKardexEntrada As Int32
    ''' <summary>
    ''' Together with _noTransferencia this forms the key passed to every DAL lookup, update,
    ''' existence check and delete.
    ''' </summary>
    Private _cdPessoaUsuaria As Int32
    Private _cdProdutoBaixa As Int32
    Private _cdProdutoEntrada As Int32
    Private _icSincronizado As Boolean
    Private _noTransferencia As Int32
    Private _qtUnidadeBaixa As Double
    Private _qtUnidadeEntrada As Double
    Private _nmProdutoBaixa As String
    Private _nmProdutoEntrada As String
    ''' <summary>
    ''' Compared in _validar with the value stored in the database to detect a stale copy before an
    ''' update.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once and the flag is copied onto each kardex created, so
    ''' synchronisation skips all checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts clean until a setter
    ''' changes a value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' Connection id the cached company object was built for; a different Contexto.IdConexao forces
    ''' a new instance.
    ''' </summary>
    Private _idConexaoCarregada As Int32
    Private _empresaUsuariaBO As EmpresaUsuariaBO
    Private _produtoBaixaBO As ProdutoBO
    Private _produtoEntradaBO As ProdutoBO
    Private _idConexaoProdutoBaixa As Int32
    Private _idConexaoProdutoEntrada As Int32
    ''' <summary>
    ''' Kept between BaixarEstoque and EntradaKardex so the incoming kardex can read the outgoing
    ''' quantity and unit value.
    ''' </summary>
    Private _kardexBaixaIncluido As KardexBO
    ''' <summary>
    ''' ByRef only lets the caller's variable be reassigned; the object keeps the reference it
    ''' receives.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Each data property below follows one pattern: it assigns and sets the dirty flag only when
    ''' the new value differs, so writing the same value twice leaves FoiAtualizado unchanged.
    ''' </summary>
    Public Property CdKardexBaixa As Int32
        Get
            Return _cdKardexBaixa
        End Get
        Set(ByVal value As Int32)
            If _cdKardexBaixa <> value Then
                _cdKardexBaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdKardexEntrada As Int32
        Get
            Return _cdKardexEntrada
        End Get
        Set(ByVal value As Int32)
            If _cdKardexEntrada <> value Then
                _cdKardexEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProdutoBaixa As Int32
        Get
            Return _cdProdutoBaixa
        End Get
        Set(ByVal value As Int32)
            If _cdProdutoBaixa <> value Then
                _cdProdutoBaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProdutoEntrada As Int32
        Get
            Return _cdProdutoEntrada
        End Get
        Set(ByVal value As Int32)
            If _cdProdutoEntrada <> value Then
                _cdProdutoEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoTransferencia As Int32
        Get
            Return _noTransferencia
        End Get
        Set(ByVal value As Int32)
            If _noTransferencia <> value Then
                _noTransferencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtUnidadeBaixa As Double
        Get
            Return _qtUnidadeBaixa
        End Get
        Set(ByVal value As Double)
            If _qtUnidadeBaixa <> value Then
                _qtUnidadeBaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtUnidadeEntrada As Double
        Get
            Return _qtUnidadeEntrada
        End Get
        Set(ByVal value As Double)
            If _qtUnidadeEntrada <> value Then
                _qtUnidadeEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProdutoBaixa As String
        Get
            Return _nmProdutoBaixa
        End Get
        Set(ByVal value As String)
            ' The <> operator on strings treats Nothing and an empty string as equal, so switching
            ' between them does not mark the object dirty.
            If _nmProdutoBaixa <> value Then
                _nmProdutoBaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProdutoEntrada As String
        Get
            Return _nmProdutoEntrada
        End Get
        Set(ByVal value As String)
            If _nmProdutoEntrada <> value Then
                _nmProdutoEntrada = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando never set the dirty flag, since they describe
    ''' the object's state rather than the record's data.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Resets the record's data to zero, False or empty. The dirty flag, edit mode, sync flag and
    ''' cached related objects are not touched.
    ''' </summary>
    Public Sub Limpar()
        _cdKardexBaixa = Nothing
        _cdKardexEntrada = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProdutoBaixa = Nothing
        _cdProdutoEntrada = Nothing
        _icSincronizado = Nothing
        _noTransferencia = Nothing
        _qtUnidadeBaixa = Nothing
        _qtUnidadeEntrada = Nothing
        _nmProdutoBaixa = String.Empty
        _nmProdutoEntrada = String.Empty
        _noCheckSum = Nothing
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Rebinds the connection used by later DAL calls and by newly created related objects; cached
    ''' related objects keep the connection they were built with.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Loads the row for the current key pair. If no row is found the fields keep their values, yet
    ''' the dirty flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()
        ' Nothing compared with an Int32 means zero, so a key of 0 counts as missing.
        If CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ItemTransfEmbalagem, não foi informado o código para pesquisa")
        If NoTransferencia = Nothing Then Throw New Exception("Erro na consulta da ItemTransfEmbalagem, não foi informado o código para pesquisa")
        Dim dal As IItemTransfEmbalagemDAL = FabricaDeDados.FabricarItemTransfEmbalagemDAL
        Dim reader As Common.DbDataReader = Nothing
        Try
            reader = dal._consultar(BDados, CdPessoaUsuaria, NoTransferencia)
            If reader.Read Then
                ' Each DBNull column becomes zero, False or String.Empty, so a null in the
                ' database can't be told apart from a stored zero once loaded.
                If reader.Item("Cd_KardexBaixa") IsNot DBNull.Value Then
                    CdKardexBaixa = reader.Item("Cd_KardexBaixa")
                Else
                    CdKardexBaixa = Nothing
                End If
                If reader.Item("Cd_KardexEntrada") IsNot DBNull.Value Then
                    CdKardexEntrada = reader.Item("Cd_KardexEntrada")
                Else
                    CdKardexEntrada = Nothing
                End If
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If reader.Item("Cd_ProdutoBaixa") IsNot DBNull.Value Then
                    CdProdutoBaixa = reader.Item("Cd_ProdutoBaixa")
                Else
                    CdProdutoBaixa = Nothing
                End If
                If reader.Item("Cd_ProdutoEntrada") IsNot DBNull.Value Then
                    CdProdutoEntrada = reader.Item("Cd_ProdutoEntrada")
                Else
                    CdProdutoEntrada = Nothing
                End If
                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = reader.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If reader.Item("No_Transferencia") IsNot DBNull.Value Then
                    NoTransferencia = reader.Item("No_Transferencia")
                Else
                    NoTransferencia = Nothing
                End If
                If reader.Item("Qt_UnidadeBaixa") IsNot DBNull.Value Then
                    QtUnidadeBaixa = reader.Item("Qt_UnidadeBaixa")
                Else
                    QtUnidadeBaixa = Nothing
                End If
                If reader.Item("Qt_UnidadeEntrada") IsNot DBNull.Value Then
                    QtUnidadeEntrada = reader.Item("Qt_UnidadeEntrada")
                Else
                    QtUnidadeEntrada = Nothing
                End If
                If reader.Item("Nm_ProdutoBaixa") IsNot DBNull.Value Then
                    NmProdutoBaixa = reader.Item("Nm_ProdutoBaixa")
                Else
                    NmProdutoBaixa = String.Empty
                End If
                If reader.Item("Nm_ProdutoEntrada") IsNot DBNull.Value Then
                    NmProdutoEntrada = reader.Item("Nm_ProdutoEntrada")
                Else
                    NmProdutoEntrada = String.Empty
                End If
                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = reader.Item("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' Cleared after all setters have run, because assigning the loaded values through the
            ' properties would otherwise leave the object flagged as changed.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closed in Finally so the reader is released whether the read succeeds or throws.
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Routes a save by edit mode; the error is rethrown unchanged.
    ''' </summary>
    Friend Sub _salvar()
        Try
            Select Case NoEdicaoObjeto
                Case Comum.Enumerador.TipoEdicao.Incluir
                    _incluir()
                Case Comum.Enumerador.TipoEdicao.Alterar
                    _alterar()
                Case Else
                    ' With no explicit mode, an existing key pair leads to an update and a missing
                    ' one leads to an insert.
                    Dim dal As IItemTransfEmbalagemDAL = FabricaDeDados.FabricarItemTransfEmbalagemDAL
                    If dal._existe(BDados, CdPessoaUsuaria, NoTransferencia) Then
                        _alterar()
                    Else
                        _incluir()
                    End If
            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Validates first, so a missing key or, in Alterar mode, a checksum mismatch throws before any
    ''' insert.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IItemTransfEmbalagemDAL = FabricaDeDados.FabricarItemTransfEmbalagemDAL
            _validar()
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Validates, then writes only when the stored row differs from this object, which avoids
    ''' needless updates.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IItemTransfEmbalagemDAL = FabricaDeDados.FabricarItemTransfEmbalagemDAL
            ' For example, if QtUnidadeBaixa is 5 here and 4 in the database, the comparison fails
            ' and dal._alterar runs.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes by key pair alone, without validation or a checksum check.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IItemTransfEmbalagemDAL = FabricaDeDados.FabricarItemTransfEmbalagemDAL
            dal._excluir(BDados, CdPessoaUsuaria, NoTransferencia)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a copy with the same key, reloads it from the database and compares; True means the
    ''' in-memory values differ from the stored row.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim ItemTransfEmbalagemBO As ItemTransfEmbalagemBO = _clonarObjeto()
        ' If no stored row exists the copy keeps the values cloned from this object, so the
        ' comparison finds no difference and no update is made.
        ItemTransfEmbalagemBO._consultar()
        Return Not _objetoEIgual(ItemTransfEmbalagemBO)
    End Function
    ''' <summary>
    ''' Copies only the nine fields compared by _objetoEIgual; names, checksum, edit mode and sync
    ''' flag are left at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemTransfEmbalagemBO
        Dim _ItemTransfEmbalagemBO As ItemTransfEmbalagemBO = New ItemTransfEmbalagemBO(BDados)
        With _ItemTransfEmbalagemBO
            .CdKardexBaixa = CdKardexBaixa
            .CdKardexEntrada = CdKardexEntrada
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProdutoBaixa = CdProdutoBaixa
            .CdProdutoEntrada = CdProdutoEntrada
            .IcSincronizado = IcSincronizado
            .NoTransferencia = NoTransferencia
            .QtUnidadeBaixa = QtUnidadeBaixa
            .QtUnidadeEntrada = QtUnidadeEntrada
        End With
        Return _ItemTransfEmbalagemBO
    End Function

    ''' <summary>
    ''' Field-by-field equality over the same nine fields that _clonarObjeto copies; product names
    ''' and checksum are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ItemTransfEmbalagemBO As ItemTransfEmbalagemBO) As Boolean
        With ItemTransfEmbalagemBO
            If Not .CdKardexBaixa = CdKardexBaixa Then Return False
            If Not .CdKardexEntrada = CdKardexEntrada Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CdProdutoBaixa = CdProdutoBaixa Then Return False
            If Not .CdProdutoEntrada = CdProdutoEntrada Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NoTransferencia = NoTransferencia Then Return False
            If Not .QtUnidadeBaixa = QtUnidadeBaixa Then Return False
            If Not .QtUnidadeEntrada = QtUnidadeEntrada Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' Asks the DAL for an identifier through the current connection.
    ''' </summary>
    Private Function _consultarIdentificadorItemTransfEmbalagem(ByRef dal As IItemTransfEmbalagemDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function
    ''' <summary>
    ''' Returns a new, empty KardexBO bound to this object's connection on each call; nothing is
    ''' cached or filled in.
    ''' </summary>
    Public Function _KardexBaixaBO() As KardexBO
        Dim _KardexBO As KardexBO = New KardexBO(BDados)
        With _KardexBO

        End With
        Return _KardexBO
    End Function
    Public Function _KardexEntradaBO() As KardexBO
        Dim _KardexBO As KardexBO = New KardexBO(BDados)
        With _KardexBO

        End With
        Return _KardexBO
    End Function
    ''' <summary>
    ''' Lazily loads the company for CdPessoaUsuaria and reuses it while both the connection id and
    ''' the key stay the same.
    ''' </summary>
    Public Function EmpresaUsuariaBO() As EmpresaUsuariaBO
        ' A new connection id from Contexto discards the cached instance so it isn't reused across
        ' connections.
        If _empresaUsuariaBO Is Nothing Or _idConexaoCarregada <> Contexto.IdConexao Then
            _empresaUsuariaBO = New EmpresaUsuariaBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If
        Dim testeEhNulo = False
        ' Unlike the product getters, a missing company key throws instead of returning Nothing.
        If CdPessoaUsuaria = Nothing Then testeEhNulo = True
        If testeEhNulo Then
            Dim Msg As String = String.Empty
            If CdPessoaUsuaria = Nothing Then Msg = "CdPessoaUsuaria"
            Throw New Exception(" 'No ItemTransfEmbalagemBO' quando foi pesquisar empresaUsuaria não foi informado o código " + Msg)
        End If
        ' Reuses the cached object without another query when it already holds this key.
        If _empresaUsuariaBO.CdPessoaUsuaria = CdPessoaUsuaria Then
            Return _empresaUsuariaBO
        End If
        With _empresaUsuariaBO
            Try
                .CdPessoaUsuaria = CdPessoaUsuaria
                ._consultar()
            Catch ex As Exception
                ' Dropping the cached object on failure makes the next call start from a new
                ' instance instead of a half-loaded one.
                _empresaUsuariaBO = Nothing
                Throw ex
            End Try
        End With
        Return _empresaUsuariaBO
    End Function
    ''' <summary>
    ''' Same caching scheme as EmpresaUsuariaBO, keyed on both the user code and CdProdutoBaixa.
    ''' </summary>
    Public Function ProdutoBaixaBO() As ProdutoBO
        If _produtoBaixaBO Is Nothing Or _idConexaoProdutoBaixa <> Contexto.IdConexao Then
            _produtoBaixaBO = New ProdutoBO(BDados)
            _idConexaoProdutoBaixa = Contexto.IdConexao
        End If
        ' Returns Nothing without querying when either code is zero, after the cache may already
        ' have been replaced for a new connection.
        If CdProdutoBaixa = Nothing OrElse CdPessoaUsuaria = Nothing Then Return Nothing
        ' Both keys must match the cached product; a change to either one triggers a reload.
        If _produtoBaixaBO.CdPessoaUsuaria = CdPessoaUsuaria And _produtoBaixaBO.CdProduto = CdProdutoBaixa Then
            Return _produtoBaixaBO
        End If
        With _produtoBaixaBO
            Try
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdProduto = CdProdutoBaixa
                ._consultar()
            Catch ex As Exception
                _produtoBaixaBO = Nothing
                Throw ex
            End Try
        End With
        Return _produtoBaixaBO
    End Function
    ''' <summary>
    ''' Mirror of ProdutoBaixaBO for CdProdutoEntrada, with its own cache and connection id.
    ''' </summary>
    Public Function ProdutoEntradaBO() As ProdutoBO
        If _produtoEntradaBO Is Nothing Or _idConexaoProdutoEntrada <> Contexto.IdConexao Then
            _produtoEntradaBO = New ProdutoBO(BDados)
            _idConexaoProdutoEntrada = Contexto.IdConexao
        End If
        If CdPessoaUsuaria = Nothing OrElse CdProdutoEntrada = Nothing Then Return Nothing
        If _produtoEntradaBO.CdPessoaUsuaria = CdPessoaUsuaria And _produtoEntradaBO.CdProduto = CdProdutoEntrada Then
            Return _produtoEntradaBO
        End If
        With _produtoEntradaBO
            Try
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdProduto = CdProdutoEntrada
                ._consultar()
            Catch ex As Exception
                _produtoEntradaBO = Nothing
                Throw ex
            End Try
        End With
        Return _produtoEntradaBO
    End Function

    ''' <summary>
    ''' Collects every rule failure into one list before throwing, so the caller sees all missing
    ''' fields together in one ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IItemTransfEmbalagemDAL = FabricaDeDados.FabricarItemTransfEmbalagemDAL
        Dim listaExceptionValidacaoVO As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim validacaoOk As Boolean = False
        ' Checked before any rule, so a record being synchronised is saved even without keys or a
        ' matching checksum.
        If IcSincronizando Then Exit Sub
        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Only in Alterar mode: the stored checksum must equal the one loaded with this
            ' object, otherwise the update is refused.
            If dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoTransferencia) <> NoCheckSum Then
                listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO(
                                                  "NoTransferencia",
                                                  "Esta alteração não é permitido pois o registro esta desatualizado" & _
                                                  " 'Obtenha uma nova pesquisa antes de alteralo'"))
                validacaoOk = True
            End If
        End If


        ' validacaoOk is set True whenever an error is added, and that value is what triggers the
        ' throw below.
        If CdPessoaUsuaria = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            validacaoOk = True
        End If
        If NoTransferencia = Nothing Then
            listaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NoTransferencia", "Obrigatório"))
            validacaoOk = True
        End If


        If validacaoOk Then Throw New ErroValidacaoException(
            String.Format("Erro na validação da ItemTransferenciaEmbalagem {0}", NoTransferencia.ToString),
             Nothing,
             listaExceptionValidacaoVO)
    End Sub


    ''' <summary>
    ''' Writes the outgoing kardex, then the incoming kardex, then the record. Each helper returns
    ''' True once its kardex row is inserted, and a failure surfaces as an exception from the kardex
    ''' insert.
    ''' </summary>
    Public Sub Incluir(ByRef BDados As BancoDeDados, Optional IcBloquearVendaQuandoKardexForNegativo As Boolean = True)

        'Executar Baixa estoque
        If Not BaixarEstoque(BDados, String.Empty, IcBloquearVendaQuandoKardexForNegativo) Then
            Exit Sub
        End If
        ' Gera o kardex da entrada 
        If Not EntradaKardex(BDados, False) Then
            Exit Sub
        End If
        ' Runs after both helpers so CdKardexBaixa and CdKardexEntrada are already set when the
        ' record is stored; _incluir still validates the key pair.
        _incluir()
    End Sub
    ''' <summary>
    ''' Creates the stock-out kardex for CdProdutoBaixa and keeps it in _kardexBaixaIncluido for
    ''' EntradaKardex.
    ''' </summary>
    Private Function BaixarEstoque(ByRef BDados As BancoDeDados, ByRef NmProduto As String, Optional IcBloquearVendaQuandoKardexForNegativo As Boolean = True) As Boolean
        BaixarEstoque = False
        Dim IcKardexIncluido As Boolean = False
        'Cria Kardex para fazer entrada
        _kardexBaixaIncluido = _KardexEntradaBO()
        With _kardexBaixaIncluido
            .CdPessoaUsuaria = CdPessoaUsuaria
            ' The code is cleared before _incluir, and CdKardex is read back afterwards as the new
            ' movement's code.
            .CdKardex = Nothing
            .DtMovimento = Now.Date
            .CdAlmoxarifado = Comum.Enumerador.SisAlmoxarifado.Estoque
            .CdTipoMovimentoKardex = Comum.Enumerador.TipoMovimentoKardex.SaidaTransferenciaEmbalagem
            .CdTipoKardex = Comum.Enumerador.TipoKardex.ProdutoPVenda
            .CdSisTubulacao = Comum.Enumerador.SisTubulacao.DaPropriedade
            .CdProduto = CdProdutoBaixa
            .QtUnidade = QtUnidadeBaixa
            ' The product's price becomes the unit value only when it is above zero; otherwise
            ' VlUnitario is not assigned here.
            If ._obterProdutoBO(False).VlPreco > 0 Then
                .VlUnitario = ._obterProdutoBO(False).VlPreco
            End If
            .IcSincronizando = IcSincronizando
            ._incluir()
        End With
        With _KardexEntradaBO()

        End With
        ' Stored so the transfer record links to the outgoing movement.
        CdKardexBaixa = _kardexBaixaIncluido.CdKardex
        IcKardexIncluido = True
        BaixarEstoque = IcKardexIncluido
    End Function
    ''' <summary>
    ''' Creates the stock-in kardex for CdProdutoEntrada. It depends on _kardexBaixaIncluido, so
    ''' BaixarEstoque must have run first.
    ''' </summary>
    Private Function EntradaKardex(ByRef BDados As BancoDeDados, Optional IcBloquearVendaQuandoKardexForNegativo As Boolean = True) As Boolean
        EntradaKardex = False
        Dim IcKardexIncluido As Boolean = False
        ' Forces a fresh _consultar of the cached outgoing product even when its keys already
        ' match.
        With ProdutoBaixaBO()
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProdutoBaixa
            ._consultar()
        End With
        'Cria Kardex para fazer entrada
        Dim kardexEntrada As KardexBO = _KardexEntradaBO()
        With kardexEntrada
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdKardex = Nothing
            .DtMovimento = Now.Date
            .CdAlmoxarifado = Comum.Enumerador.SisAlmoxarifado.Estoque
            .CdTipoMovimentoKardex = Comum.Enumerador.TipoMovimentoKardex.EntradaTransferenciaEmbalagem
            .CdTipoKardex = Comum.Enumerador.TipoKardex.ProdutoPVenda
            .CdSisTubulacao = Comum.Enumerador.SisTubulacao.DaPropriedade
            .CdProduto = CdProdutoEntrada
            .QtUnidade = QtUnidadeEntrada
            ' Spreads the outgoing total value over the incoming quantity: 1 unit at 24.00 out and
            ' 12 units in gives (1 × 24) / 12 = 2.00 per unit. With an incoming quantity of zero,
            ' Double division gives Infinity, or NaN when the outgoing total is also zero, rather
            ' than an exception.
            .VlUnitario = (_kardexBaixaIncluido.QtUnidade * _kardexBaixaIncluido.VlUnitario) / .QtUnidade
            .IcSincronizando = IcSincronizando
            ._incluir()
        End With
        With _KardexEntradaBO()

        End With
        ' Stored so the transfer record links to the incoming movement before Incluir calls
        ' _incluir.
        CdKardexEntrada = kardexEntrada.CdKardex
        IcKardexIncluido = True
        EntradaKardex = True
    End Function


End Class
