''' <summary>
''' Holds one price-negotiation record, keyed by the pair CdNegociacaoDePreco and CdPessoaUsuaria,
''' and moves it between memory and the database through DAL objects built by FabricaDeDados.
''' Property setters flag the object as changed only on a real change, and _consultar loads a row
''' and then clears that flag. _salvar picks _incluir or _alterar by NoEdicaoObjeto, or by an
''' existence check. Both of those run _validar, which gathers every broken rule and throws them
''' together. Public methods wrap Friend ones between AbrirConexao and FecharConexao and also load,
''' save and delete the NegociacaoDePrecoProdutoBO items of this negotiation.
''' </summary>
Public Class NegociacaoDePrecoBO
    Inherits Object
    Private _conexao As Common.DbConnection
    Private _cdCliente As Integer
    Private _cdGrupoCliente As Integer
    Private _cdNegociacaoDePreco As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoVenda As Integer
    Private _icAtivo As Boolean
    Private _dsAtivo As String
    Private _icSincronizado As Boolean
    Private _noPublicoAlvo As Integer
    Private _nmGrupoCliente As String
    Private _dsTipoVenda As String
    Private _nmPessoa As String
    Private _dspublicoalvo As String
    Private _icExigirIdentificacaoDoClienteNoAbastecimento As Boolean
    Private _icAceitarProgramaFidelidadeAdministradora As Boolean
    ''' <summary>
    ''' Row checksum filled by _consultar. In Alterar mode, _validar compares it with the value now
    ''' stored, so an object whose stored row no longer carries the loaded checksum is refused. Its
    ''' setter never marks the object as changed.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Edit mode. Incluir or Alterar sends _salvar straight to the matching path, and any other
    ''' value makes _salvar ask the DAL whether the row exists. Alterar also turns on the checksum
    ''' check in _validar, and Incluir turns on the rule against inactive new records.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so no required field, targeting rule or checksum is
    ''' checked for that save.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag. It is set by the tracked setters when a value really differs, read through
    ''' FoiAtualizado, and cleared only at the end of _consultar. Limpar writes fields directly and
    ''' so leaves it as it is.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    ''' <summary>
    ''' Friend constructor, so instances are made inside this assembly. Every clone and child item
    ''' built in this class is handed this same BancoDeDados instance.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Every tracked property compares before assigning, so writing the current value again, e.g.
    ''' CdCliente = 5 when it already holds 5, leaves _icFoiAtualizado unchanged.
    ''' </summary>
    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(value As Integer)
            If Not (_cdCliente = value) Then
                _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdGrupoCliente() As Integer
        Get
            Return _cdGrupoCliente
        End Get
        Set(value As Integer)
            If Not (_cdGrupoCliente = value) Then
                _cdGrupoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdNegociacaoDePreco() As Integer
        Get
            Return _cdNegociacaoDePreco
        End Get
        Set(value As Integer)
            If Not (_cdNegociacaoDePreco = value) Then
                _cdNegociacaoDePreco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If Not (_cdPessoaUsuaria = value) Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoVenda() As Integer
        Get
            Return _cdTipoVenda
        End Get
        Set(value As Integer)
            If Not (_cdTipoVenda = value) Then
                _cdTipoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAtivo() As Boolean
        Get
            Return _icAtivo
        End Get
        Set(value As Boolean)
            If Not (_icAtivo = value) Then
                _icAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsAtivo() As String
        Get
            Return _dsAtivo
        End Get
        Set(value As String)
            ' Visual Basic string comparison with = treats Nothing and an empty string as equal,
            ' so replacing Nothing with String.Empty in any string property does not flag a
            ' change.
            If Not (_dsAtivo = value) Then
                _dsAtivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If Not (_icSincronizado = value) Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoPublicoAlvo() As Integer
        Get
            Return _noPublicoAlvo
        End Get
        Set(value As Integer)
            If Not (_noPublicoAlvo = value) Then
                _noPublicoAlvo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmGrupoCliente As String
        Get
            Return _nmGrupoCliente
        End Get
        Set(value As String)
            If Not (_nmGrupoCliente = value) Then
                _nmGrupoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoVenda As String
        Get
            Return _dsTipoVenda
        End Get
        Set(value As String)
            If Not (_dsTipoVenda = value) Then
                _dsTipoVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(value As String)
            If Not (_nmPessoa = value) Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property Dspublicoalvo As String
        Get
            Return _dspublicoalvo
        End Get
        Set(value As String)
            If Not (_dspublicoalvo = value) Then
                _dspublicoalvo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcExigirIdentificacaoDoClienteNoAbastecimento As Boolean
        Get
            Return _icExigirIdentificacaoDoClienteNoAbastecimento
        End Get
        Set(value As Boolean)
            If Not (_icExigirIdentificacaoDoClienteNoAbastecimento = value) Then
                _icExigirIdentificacaoDoClienteNoAbastecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcAceitarProgramaFidelidadeAdministradora As Boolean
        Get
            Return _icAceitarProgramaFidelidadeAdministradora
        End Get
        Set(value As Boolean)
            If Not (_icAceitarProgramaFidelidadeAdministradora = value) Then
                _icAceitarProgramaFidelidadeAdministradora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando assign without comparing and never touch
    ''' _icFoiAtualizado, so changing only these leaves FoiAtualizado returning what it did before.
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
    ''' <summary>
    ''' Read-only here; after construction the handle can be replaced only through DefinirBDados.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Resets the data fields by writing them directly, bypassing the setters, so the change flag
    ''' keeps its value. IcAceitarProgramaFidelidadeAdministradora is reset to True rather than
    ''' False, and _dsAtivo, _noEdicaoObjeto and _icSincronizando keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdCliente = 0
        _cdGrupoCliente = 0
        _cdNegociacaoDePreco = 0
        _cdPessoaUsuaria = 0
        _cdTipoVenda = 0
        _icAtivo = False
        _icSincronizado = False
        _noPublicoAlvo = 0
        _nmGrupoCliente = String.Empty
        _dsTipoVenda = String.Empty
        _nmPessoa = String.Empty
        _dspublicoalvo = String.Empty
        _icExigirIdentificacaoDoClienteNoAbastecimento = False
        _icAceitarProgramaFidelidadeAdministradora = True
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' True once any tracked setter has changed a value since construction or since the last
    ''' _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Swaps the database handle. The child-item loops call this on each loaded item so that item
    ''' works through this object's handle.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Loads the stored row for the current key pair into this object. Both codes must be nonzero,
    ''' otherwise it throws before any DAL call. A DBNull column becomes 0, False or String.Empty.
    ''' When no row is returned, every property keeps its previous value.
    ''' </summary>
    Friend Sub _consultar()
        If Me.CdNegociacaoDePreco = 0 Or Me.CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da NegociacaoDePreco, não foi informado o código para pesquisa")
        Dim dal As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
        Dim _dataReader As IDataReader = Nothing
        Try
            _dataReader = dal._consultar(Me.BDados, 0, 0, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria, 0, -1, 0)
            ' Only the first row is read, and an empty result is not treated as an error.
            If _dataReader.Read() Then
                If Not (_dataReader("Cd_Cliente") Is DBNull.Value) Then Me.CdCliente = CType(_dataReader("Cd_Cliente"), Integer) Else Me.CdCliente = 0
                If Not (_dataReader("Cd_GrupoCliente") Is DBNull.Value) Then Me.CdGrupoCliente = CType(_dataReader("Cd_GrupoCliente"), Integer) Else Me.CdGrupoCliente = 0
                If Not (_dataReader("Cd_NegociacaoDePreco") Is DBNull.Value) Then Me.CdNegociacaoDePreco = CType(_dataReader("Cd_NegociacaoDePreco"), Integer) Else Me.CdNegociacaoDePreco = 0
                If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then Me.CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Integer) Else Me.CdPessoaUsuaria = 0
                If Not (_dataReader("Cd_TipoVenda") Is DBNull.Value) Then Me.CdTipoVenda = CType(_dataReader("Cd_TipoVenda"), Integer) Else Me.CdTipoVenda = 0
                If Not (_dataReader("Ic_Ativo") Is DBNull.Value) Then Me.IcAtivo = CType(_dataReader("Ic_Ativo"), Boolean) Else Me.IcAtivo = False
                If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then Me.IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean) Else Me.IcSincronizado = False
                If Not (_dataReader("No_PublicoAlvo") Is DBNull.Value) Then Me.NoPublicoAlvo = CType(_dataReader("No_PublicoAlvo"), Integer) Else Me.NoPublicoAlvo = 0
                If Not (_dataReader("Nm_GrupoCliente") Is DBNull.Value) Then Me.NmGrupoCliente = CType(_dataReader("Nm_GrupoCliente"), String) Else Me.NmGrupoCliente = String.Empty
                If Not (_dataReader("Ds_TipoVenda") Is DBNull.Value) Then Me.DsTipoVenda = CType(_dataReader("Ds_TipoVenda"), String) Else Me.DsTipoVenda = String.Empty
                If Not (_dataReader("Nm_Pessoa") Is DBNull.Value) Then Me.NmPessoa = CType(_dataReader("Nm_Pessoa"), String) Else Me.NmPessoa = String.Empty
                If Not (_dataReader("DS_PUBLICOALVO") Is DBNull.Value) Then Me.Dspublicoalvo = CType(_dataReader("DS_PUBLICOALVO"), String) Else Me.Dspublicoalvo = String.Empty
                If Not (_dataReader("Ds_Ativo") Is DBNull.Value) Then Me.DsAtivo = CType(_dataReader("Ds_Ativo"), String) Else Me.DsAtivo = String.Empty
                If Not (_dataReader("Ic_ExigirIdentificacaoDoClienteNoAbastecimento") Is DBNull.Value) Then Me.IcExigirIdentificacaoDoClienteNoAbastecimento = CType(_dataReader("Ic_ExigirIdentificacaoDoClienteNoAbastecimento"), Boolean) Else Me.IcExigirIdentificacaoDoClienteNoAbastecimento = False
                ' A DBNull here yields False, unlike Limpar, which resets this flag to True.
                If Not (_dataReader("Ic_AceitarProgramaFidelidadeAdministradora") Is DBNull.Value) Then Me.IcAceitarProgramaFidelidadeAdministradora = CType(_dataReader("Ic_AceitarProgramaFidelidadeAdministradora"), Boolean) Else Me.IcAceitarProgramaFidelidadeAdministradora = False
                If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then Me.NoCheckSum = CType(_dataReader("No_CheckSum"), Integer) Else Me.NoCheckSum = 0
            End If
            ' The setters above raised the change flag while copying the row, so clearing it makes
            ' a freshly loaded object report no changes. It is also cleared when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is closed even when a cast above
            ' throws.
            If Not _dataReader Is Nothing Then _dataReader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the write path. Because _validar checks the checksum only in Alterar mode, an update
    ''' reached through the existence check below runs without that check.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
                ' Existence is decided by the two key codes alone. A False result leads to
                ' _incluir, which draws a new code when CdNegociacaoDePreco is zero.
                If dal._existe(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria) Then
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
    ''' Inserts the record and returns its code. A nonzero code is kept as given.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dal As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
            ' The new code is taken before validation, so the required-code rule in _validar is
            ' met. Example: the code is 0 and the DAL returns 42, so 42 is validated, inserted and
            ' returned.
            If Me.CdNegociacaoDePreco = 0 Then Me.CdNegociacaoDePreco = _consultarIdentificadorNegociacaoDePreco(dal)
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdNegociacaoDePreco
    End Function
    ''' <summary>
    ''' Validation comes first, so a stale checksum or a broken rule throws even when nothing
    ''' differs from the stored row. The update is sent only when _registroFoiAlterado finds a
    ''' difference.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
            ' This costs one extra read, because the stored row is reloaded into a clone and
            ' compared field by field.
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
                Return Me.CdNegociacaoDePreco
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the two key codes only; no other property is used.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL()
            dal._excluir(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Copies the keys into a clone, lets the clone overwrite itself from the database, and reports
    ''' a change when any compared field differs. If the row is absent, the clone keeps the copied
    ''' values and the result is False. A zero key makes the clone's _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objBanco As NegociacaoDePrecoBO
        objBanco = Me._clonarObjeto()
        objBanco._consultar()
        Return Not Me._objetoEIgual(objBanco)
    End Function
    ''' <summary>
    ''' Copies only codes and flags, matching the set that _objetoEIgual compares. Names,
    ''' descriptions, NoCheckSum and edit mode stay at their defaults in the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As NegociacaoDePrecoBO
        Dim novoObjeto As New NegociacaoDePrecoBO(Me.BDados)
        With novoObjeto
            .CdCliente = Me.CdCliente
            .CdGrupoCliente = Me.CdGrupoCliente
            .CdNegociacaoDePreco = Me.CdNegociacaoDePreco
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoVenda = Me.CdTipoVenda
            .IcAtivo = Me.IcAtivo
            .IcSincronizado = Me.IcSincronizado
            .NoPublicoAlvo = Me.NoPublicoAlvo
            .IcExigirIdentificacaoDoClienteNoAbastecimento = Me.IcExigirIdentificacaoDoClienteNoAbastecimento
            .IcAceitarProgramaFidelidadeAdministradora = Me.IcAceitarProgramaFidelidadeAdministradora
        End With
        Return novoObjeto
    End Function
    ''' <summary>
    ''' Compares the ten codes and flags one by one and returns False at the first difference.
    ''' Descriptive strings and NoCheckSum play no part.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal NegociacaoDePrecoBO As NegociacaoDePrecoBO) As Boolean
        With NegociacaoDePrecoBO
            If Not .CdCliente = Me.CdCliente Then Return False
            If Not .CdGrupoCliente = Me.CdGrupoCliente Then Return False
            If Not .CdNegociacaoDePreco = Me.CdNegociacaoDePreco Then Return False
            If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
            If Not .CdTipoVenda = Me.CdTipoVenda Then Return False
            If Not .IcAtivo = Me.IcAtivo Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoPublicoAlvo = Me.NoPublicoAlvo Then Return False

            If Not .IcExigirIdentificacaoDoClienteNoAbastecimento = Me.IcExigirIdentificacaoDoClienteNoAbastecimento Then Return False
            If Not .IcAceitarProgramaFidelidadeAdministradora = Me.IcAceitarProgramaFidelidadeAdministradora Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' Asks the DAL for a fresh identifier. In this class it is called only by _incluir when the
    ''' code is zero.
    ''' </summary>
    Private Function _consultarIdentificadorNegociacaoDePreco(ByRef dal As INegociacaoDePrecoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    ''' <summary>
    ''' Re-saves every item already stored for this negotiation under one open and close of the
    ''' connection. FecharConexao runs in Finally even when a save throws.
    ''' </summary>
    Public Sub SalvarNegociacaoDePrecoProduto()
        Try
            Me.BDados.AbrirConexao()
            Me._salvarNegociacaoDePrecoProduto()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Builds one item from the given values, lets the item's own _salvar write it, and returns it.
    ''' The connection is closed in Finally either way.
    ''' </summary>
    Public Function SalvarNegociacaoDePrecoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdNegociacaoDePreco As Integer, ByVal CdProduto As Integer, ByVal NoTipoNegociacao As Integer, ByVal VlNegociacao As Decimal, ByVal VlPreco As Decimal) As NegociacaoDePrecoProdutoBO
        Try
            Me.BDados.AbrirConexao()
            Return Me._salvarNegociacaoDePrecoProduto(CdPessoaUsuaria, CdNegociacaoDePreco, CdProduto, NoTipoNegociacao, VlNegociacao, VlPreco)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Loads the item identified by the three codes and then deletes it, all within one opened
    ''' connection.
    ''' </summary>
    Public Sub ExcluirNegociacaoDePrecoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdNegociacaoDePreco As Integer, ByVal CdProduto As Integer)
        Try
            Me.BDados.AbrirConexao()
            Me._excluirNegociacaoDePrecoProduto(CdPessoaUsuaria, CdNegociacaoDePreco, CdProduto)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every stored item of this negotiation, reloading each one before it is deleted.
    ''' </summary>
    Public Sub ExcluirNegociacaoDePrecoProduto()
        Try
            Me.BDados.AbrirConexao()
            Me._excluirNegociacaoDePrecoProduto()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' The second and third arguments are passed on by position and become the negotiation code and
    ''' the product code used by _obterNegociacaoDePrecoProduto.
    ''' </summary>
    Public Function ObterNegociacaoDePrecoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdRegraProgramaFidelidade As Integer, ByVal NoRegra As Integer) As NegociacaoDePrecoProdutoBO
        Try
            Me.BDados.AbrirConexao()
            Return Me._obterNegociacaoDePrecoProduto(CdPessoaUsuaria, CdRegraProgramaFidelidade, NoRegra)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored items for this object's key pair; throws when either key is zero.
    ''' </summary>
    Public Function ConsultarNegociacaoDePrecoProduto() As List(Of NegociacaoDePrecoProdutoBO)
        Try
            Me.BDados.AbrirConexao()
            Return Me._consultarNegociacaoDePrecoProduto
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' The items come straight from the database, so each _salvar writes back what was just read.
    ''' Each item is pointed at this object's handle before saving.
    ''' </summary>
    Friend Sub _salvarNegociacaoDePrecoProduto()
        Dim NegociacaoDePrecoProduto As List(Of NegociacaoDePrecoProdutoBO) = Me._consultarNegociacaoDePrecoProduto()
        For Each NegociacaoDePrecoProduto_Item As NegociacaoDePrecoProdutoBO In NegociacaoDePrecoProduto
            With NegociacaoDePrecoProduto_Item
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next
    End Sub
    ''' <summary>
    ''' Only the six given values are set on the new item; other properties start at the item's
    ''' defaults when _salvar runs.
    ''' </summary>
    Friend Function _salvarNegociacaoDePrecoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdNegociacaoDePreco As Integer, ByVal CdProduto As Integer, ByVal NoTipoNegociacao As Integer, ByVal VlNegociacao As Decimal, ByVal VlPreco As Decimal) As NegociacaoDePrecoProdutoBO
        Dim NegociacaoDePrecoProduto As New NegociacaoDePrecoProdutoBO(Me.BDados)
        With NegociacaoDePrecoProduto
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdNegociacaoDePreco = CdNegociacaoDePreco
            .CdProduto = CdProduto
            .NoTipoNegociacao = NoTipoNegociacao
            .VlNegociacao = VlNegociacao
            .VlPreco = VlPreco
            ._salvar()
        End With
        Return NegociacaoDePrecoProduto
    End Function
    ''' <summary>
    ''' _consultar runs before _excluir so the item holds the stored row when it is deleted.
    ''' </summary>
    Friend Sub _excluirNegociacaoDePrecoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdNegociacaoDePreco As Integer, ByVal CdProduto As Integer)
        Dim NegociacaoDePrecoProduto As New NegociacaoDePrecoProdutoBO(Me.BDados)
        With NegociacaoDePrecoProduto
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdNegociacaoDePreco = CdNegociacaoDePreco
            .CdProduto = CdProduto
            ._consultar()
            ._excluir()
        End With
    End Sub
    ''' <summary>
    ''' The full list is read and its reader closed before the first deletion, so deleting rows does
    ''' not disturb the loop.
    ''' </summary>
    Friend Sub _excluirNegociacaoDePrecoProduto()
        Dim NegociacaoDePrecoProduto As List(Of NegociacaoDePrecoProdutoBO) = Me._consultarNegociacaoDePrecoProduto()
        For Each NegociacaoDePrecoProduto_Item As NegociacaoDePrecoProdutoBO In NegociacaoDePrecoProduto
            With NegociacaoDePrecoProduto_Item
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub
    ''' <summary>
    ''' Throws when any of the three codes is zero. When no row matches, it still returns a new item
    ''' whose properties were not filled from the database, rather than Nothing.
    ''' </summary>
    Friend Function _obterNegociacaoDePrecoProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdNegociacaoDePreco As Integer, ByVal CdProduto As Integer) As NegociacaoDePrecoProdutoBO
        Dim dal As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()
        Dim _dataReader As IDataReader = Nothing
        Dim NegociacaoDePrecoProduto As New NegociacaoDePrecoProdutoBO(Me.BDados)
        ' The check runs before the Try, so no reader is opened for invalid input.
        If CdPessoaUsuaria = 0 OrElse CdNegociacaoDePreco = 0 OrElse CdProduto = 0 Then Throw New Exception("Erro na consulta da NegociacaoDePrecoProduto, não foi informado o código para pesquisa")
        Try
            _dataReader = dal._consultar(Me.BDados, CdNegociacaoDePreco, CdPessoaUsuaria, CdProduto, Nothing)
            ' Only the first matching row is copied into the item.
            If _dataReader.Read() Then
                With NegociacaoDePrecoProduto
                    If Not (_dataReader("Cd_NegociacaoDePreco") Is DBNull.Value) Then .CdNegociacaoDePreco = CType(_dataReader("Cd_NegociacaoDePreco"), Integer) Else .CdNegociacaoDePreco = 0
                    If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If Not (_dataReader("Cd_Produto") Is DBNull.Value) Then .CdProduto = CType(_dataReader("Cd_Produto"), Integer) Else .CdProduto = 0
                    If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If Not (_dataReader("No_TipoNegociacao") Is DBNull.Value) Then .NoTipoNegociacao = CType(_dataReader("No_TipoNegociacao"), Integer) Else .NoTipoNegociacao = 0
                    If Not (_dataReader("Vl_Negociacao") Is DBNull.Value) Then .VlNegociacao = CType(_dataReader("Vl_Negociacao"), Decimal) Else .VlNegociacao = 0
                    If Not (_dataReader("Vl_Preco") Is DBNull.Value) Then .VlPreco = CType(_dataReader("Vl_Preco"), Decimal) Else .VlPreco = 0
                    If Not (_dataReader("Vl_PrecoVenda") Is DBNull.Value) Then .VlPrecoVenda = CType(_dataReader("Vl_PrecoVenda"), Decimal) Else .VlPrecoVenda = 0
                    If Not (_dataReader("Nm_Produto") Is DBNull.Value) Then .NmProduto = CType(_dataReader("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If Not (_dataReader("Ds_TipoNegociacao") Is DBNull.Value) Then .DsTipoNegociacao = CType(_dataReader("Ds_TipoNegociacao"), String) Else .DsTipoNegociacao = String.Empty
                    If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(_dataReader("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not _dataReader Is Nothing Then _dataReader.Close()
        End Try
        Return NegociacaoDePrecoProduto
    End Function
    ''' <summary>
    ''' Builds one item per row, in the order the reader returns them. With no rows it returns an
    ''' empty list rather than Nothing.
    ''' </summary>
    Friend Function _consultarNegociacaoDePrecoProduto() As List(Of NegociacaoDePrecoProdutoBO)
        Dim dal As INegociacaoDePrecoProdutoDAL = FabricaDeDados.FabricarNegociacaoDePrecoProdutoDAL()
        Dim _dataReader As IDataReader = Nothing
        Dim NegociacaoDePrecoProduto As New List(Of NegociacaoDePrecoProdutoBO)
        ' Both key codes of this object are required, because they select the items.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdNegociacaoDePreco = 0 Then Throw New Exception("Erro na consulta da NegociacaoDePrecoProduto, não foi informado o código para pesquisa")
        Try
            _dataReader = dal._consultar(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria, Nothing, Nothing)
            Do While _dataReader.Read()
                ' Each row gets its own item sharing this object's handle, so the list holds
                ' independent objects.
                Dim NegociacaoDePrecoProduto_Item As NegociacaoDePrecoProdutoBO = New NegociacaoDePrecoProdutoBO(Me.BDados)
                With NegociacaoDePrecoProduto_Item
                    If Not (_dataReader("Cd_NegociacaoDePreco") Is DBNull.Value) Then .CdNegociacaoDePreco = CType(_dataReader("Cd_NegociacaoDePreco"), Integer) Else .CdNegociacaoDePreco = 0
                    If Not (_dataReader("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(_dataReader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = 0
                    If Not (_dataReader("Cd_Produto") Is DBNull.Value) Then .CdProduto = CType(_dataReader("Cd_Produto"), Integer) Else .CdProduto = 0
                    If Not (_dataReader("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(_dataReader("Ic_Sincronizado"), Boolean) Else .IcSincronizado = False
                    If Not (_dataReader("No_TipoNegociacao") Is DBNull.Value) Then .NoTipoNegociacao = CType(_dataReader("No_TipoNegociacao"), Integer) Else .NoTipoNegociacao = 0
                    If Not (_dataReader("Vl_Negociacao") Is DBNull.Value) Then .VlNegociacao = CType(_dataReader("Vl_Negociacao"), Decimal) Else .VlNegociacao = 0
                    If Not (_dataReader("Vl_Preco") Is DBNull.Value) Then .VlPreco = CType(_dataReader("Vl_Preco"), Decimal) Else .VlPreco = 0
                    If Not (_dataReader("Nm_Produto") Is DBNull.Value) Then .NmProduto = CType(_dataReader("Nm_Produto"), String) Else .NmProduto = String.Empty
                    If Not (_dataReader("Vl_PrecoVenda") Is DBNull.Value) Then .VlPrecoVenda = CType(_dataReader("Vl_PrecoVenda"), Decimal) Else .VlPrecoVenda = 0
                    If Not (_dataReader("Ds_TipoNegociacao") Is DBNull.Value) Then .DsTipoNegociacao = CType(_dataReader("Ds_TipoNegociacao"), String) Else .DsTipoNegociacao = String.Empty
                    If Not (_dataReader("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(_dataReader("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                NegociacaoDePrecoProduto.Add(NegociacaoDePrecoProduto_Item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Not _dataReader Is Nothing Then _dataReader.Close()
        End Try
        Return NegociacaoDePrecoProduto
    End Function
    ''' <summary>
    ''' Collects every broken rule into errorList and throws a single ErroValidacaoException at the
    ''' end, so the caller sees all problems at once. While IcSincronizando is True it does nothing.
    ''' </summary>
    Private Sub _validar()
        Dim dal As INegociacaoDePrecoDAL = FabricaDeDados.FabricarNegociacaoDePrecoDAL
        Dim errorList As New List(Of ExceptionValidacaoVO)
        Dim inErro As Boolean = False
        Dim No_CheckSum As Int32
        ' The early exit comes before any DAL call, so a save during synchronization also skips
        ' the checksum read.
        If IcSincronizando = True Then Exit Sub
        ' Update check: the checksum stored now must equal the one loaded with this object.
        ' Example: the object was loaded with 100 and the stored value is now 101, so the update
        ' is refused with an error on CdNegociacaoDePreco.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            No_CheckSum = dal._obterNoCheckSum(Me.BDados, Me.CdNegociacaoDePreco, Me.CdPessoaUsuaria)
            If Not (No_CheckSum = Me.NoCheckSum) Then
                errorList.Add(New ExceptionValidacaoVO("CdNegociacaoDePreco", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                inErro = True
            End If
        End If
        ' The two key codes are used by every DAL call in this class, so both are required.
        If Me.CdPessoaUsuaria = 0 Then
            errorList.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            inErro = True
        End If
        If Me.CdNegociacaoDePreco = 0 Then
            errorList.Add(New ExceptionValidacaoVO("CdNegociacaoDePreco", "Obrigatório"))
            inErro = True
        End If
        ' Only new records must be active; an update may set IcAtivo to False.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
            If Me.IcAtivo = False Then
                errorList.Add(New ExceptionValidacaoVO("IcAtivo", "Não vale criar uma nova regra inativa"))
                inErro = True
            End If
        End If
        ' NoPublicoAlvo decides which targeting codes are required. Value 1 needs CdTipoVenda, 2
        ' needs CdGrupoCliente, 3 needs CdCliente, 4 needs CdTipoVenda and CdGrupoCliente, and 5
        ' needs CdCliente and CdTipoVenda. Any other nonzero value adds no requirement, and zero
        ' is an error by itself. Example: value 4 with CdTipoVenda = 0 and CdGrupoCliente = 7 adds
        ' one error, on CdTipoVenda.
        If Me.NoPublicoAlvo <> 0 Then
            If Me.NoPublicoAlvo = 1 Then

                If Me.CdTipoVenda = 0 Then
                    errorList.Add(New ExceptionValidacaoVO("CdTipoVenda", "Obrigatório"))
                    inErro = True
                End If
            ElseIf Me.NoPublicoAlvo = 2 Then

                If Me.CdGrupoCliente = 0 Then
                    errorList.Add(New ExceptionValidacaoVO("CdGrupoCliente", "Obrigatório"))
                    inErro = True
                End If
            ElseIf Me.NoPublicoAlvo = 3 Then

                If Me.CdCliente = 0 Then
                    errorList.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório"))
                    inErro = True
                End If
            ElseIf Me.NoPublicoAlvo = 4 Then

                If Me.CdTipoVenda = 0 Then
                    errorList.Add(New ExceptionValidacaoVO("CdTipoVenda", "Obrigatório"))
                    inErro = True
                End If
                If Me.CdGrupoCliente = 0 Then
                    errorList.Add(New ExceptionValidacaoVO("CdGrupoCliente", "Obrigatório"))
                    inErro = True
                End If
            ElseIf Me.NoPublicoAlvo = 5 Then

                If Me.CdCliente = 0 Then
                    errorList.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório"))
                    inErro = True
                End If
                If Me.CdTipoVenda = 0 Then
                    errorList.Add(New ExceptionValidacaoVO("CdTipoVenda", "Obrigatório"))
                    inErro = True
                End If
            End If
        Else
            errorList.Add(New ExceptionValidacaoVO("NoPublicoAlvo", "Obrigatório"))
            inErro = True
        End If
        ' Either a group or a single customer is enough, and only both being zero fails. This
        ' check does not depend on NoPublicoAlvo, so value 1 with only CdTipoVenda set still fails
        ' here when the flag is on.
        If Me.IcExigirIdentificacaoDoClienteNoAbastecimento Then
            If Me.CdGrupoCliente = 0 AndAlso Me.CdCliente = 0 Then
                errorList.Add(New ExceptionValidacaoVO("IcExigirIdentificacaoDoClienteNoAbastecimento", "Quando marcar o campo 'Exigir Identificação do Cliente no Abastecimento' Obrigatório informar 'Grupo de Cliente' ou 'Cliente'"))
                inErro = True
            End If
        End If
        ' The message carries the code, which _incluir has already filled in when it started at
        ' zero.
        If inErro = True Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdNegociacaoDePreco.ToString), Nothing, errorList)
    End Sub
End Class
