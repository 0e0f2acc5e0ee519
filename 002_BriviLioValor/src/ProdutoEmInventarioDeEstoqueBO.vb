' Holds one product line of a stock inventory count, keyed by inventory, user and product codes,
' and moves it to and from storage through the DAL that FabricaDeDados creates. Tracked setters
' raise a dirty flag when a value really changes, and _consultar clears that flag after loading a
' row, so FoiAtualizado reports edits made since the last load. _salvar picks insert or update
' from NoEdicaoObjeto, or from an existence check on the key when neither is set. Both write paths
' run _validar first, and _alterar writes only after _registroFoiAlterado has reloaded a copy of
' the stored row and found it different. Every DAL call receives the BancoDeDados held in BDados,
' which the constructor or DefinirBDados sets.
Imports System.Data.Common

Public Class ProdutoEmInventarioDeEstoqueBO

#Region "Membros Privados"
    ''' <summary>
    ''' The first three codes form the key that _consultar, the existence check in _salvar and
    ''' _excluir pass to the DAL.
    ''' </summary>
    Private _cdInventarioDeEstoque As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _nmProduto As String
    Private _nmGrupoProduto As String
    Private _icSincronizado As Boolean
    Private _qtDiferenca As Decimal
    Private _qtEstoqueFisico As Decimal
    Private _qtEstoqueSistema As Decimal
    ''' <summary>
    ''' These four fields have plain setters that do not touch the dirty flag, so changing only them
    ''' leaves FoiAtualizado as it was.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _cdKardex As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Nothing is False for a Boolean, so a new object starts out reporting no changes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend, so only code in this assembly creates instances; the handle is kept for every later
    ''' DAL call and is handed on to copies made by _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Membros Publicos"

    Public Property CdInventarioDeEstoque() As Integer
        Get
            Return _cdInventarioDeEstoque
        End Get
        Set(ByVal value As Integer)
            ' Assigning an equal value does not mark the object: setting 5 over 5 leaves the flag
            ' as it was. Each tracked setter below follows this pattern.
            If _cdInventarioDeEstoque <> value Then
                _cdInventarioDeEstoque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal value As Integer)
            If _cdProduto <> value Then
                _cdProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing
            ' Nothing with an empty name does not set the flag.
            If _nmProduto <> value Then
                _nmProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmGrupoProduto() As String
        Get
            Return _nmGrupoProduto
        End Get
        Set(ByVal value As String)
            If _nmGrupoProduto <> value Then
                _nmGrupoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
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
    Public Property QtDiferenca() As Decimal
        Get
            Return _qtDiferenca
        End Get
        Set(ByVal value As Decimal)
            If _qtDiferenca <> value Then
                _qtDiferenca = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtEstoqueFisico() As Decimal
        Get
            Return _qtEstoqueFisico
        End Get
        Set(ByVal value As Decimal)
            If _qtEstoqueFisico <> value Then
                _qtEstoqueFisico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtEstoqueSistema() As Decimal
        Get
            Return _qtEstoqueSistema
        End Get
        Set(ByVal value As Decimal)
            If _qtEstoqueSistema <> value Then
                _qtEstoqueSistema = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property CdKardex() As Integer
        Get
            Return _cdKardex
        End Get
        Set(value As Integer)
            _cdKardex = value
        End Set
    End Property
    ''' <summary>
    ''' Selects the branch _salvar takes; any value other than Inclusao or Alteracao makes it ask
    ''' the DAL whether the key already exists.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    ''' <summary>
    ''' When True, _validar returns at once without checking anything.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly rather than through the properties, so the dirty flag keeps its
    ''' current value; numeric and Boolean fields become 0 or False and the product name becomes an
    ''' empty string.
    ''' </summary>
    Public Sub Limpar()
        _cdInventarioDeEstoque = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _nmProduto = String.Empty
        _icSincronizado = Nothing
        _qtDiferenca = Nothing
        _qtEstoqueFisico = Nothing
        _qtEstoqueSistema = Nothing
        _noCheckSum = Nothing
        _cdKardex = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Lets a caller replace the handle after construction; copies made afterwards by _clonarObjeto
    ''' use the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Membros Internos"

    ''' <summary>
    ''' Loads the stored row for the current key into this object. Integer Nothing is 0, so a zero
    ''' in any of the three codes raises the exception at the bottom instead of querying.
    ''' </summary>
    Friend Sub _consultar()
        If ((Not CdInventarioDeEstoque = Nothing AndAlso Not CdPessoaUsuaria = Nothing) AndAlso Not CdProduto = Nothing) Then
            Dim IProdutoEmInventarioDeEstoqueDAL As IProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL
            Dim RSConsulta As DbDataReader = Nothing
            Try
                With IProdutoEmInventarioDeEstoqueDAL
                    RSConsulta = IProdutoEmInventarioDeEstoqueDAL._consultar(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
                    ' Only the first row is read; if there is none, every field keeps the value it
                    ' had before the call.
                    If RSConsulta.Read Then
                        ' Each column goes through its property, and a database null becomes 0 or
                        ' False, e.g. a null Qt_Diferenca sets QtDiferenca to 0.
                        If Not RSConsulta("Cd_InventarioDeEstoque") Is DBNull.Value Then
                            CdInventarioDeEstoque = (RSConsulta("Cd_InventarioDeEstoque"))
                        Else
                            CdInventarioDeEstoque = Nothing
                        End If
                        If Not RSConsulta("Cd_PessoaUsuaria") Is DBNull.Value Then
                            CdPessoaUsuaria = (RSConsulta("Cd_PessoaUsuaria"))
                        Else
                            CdPessoaUsuaria = Nothing
                        End If
                        If Not RSConsulta("Cd_Produto") Is DBNull.Value Then
                            CdProduto = (RSConsulta("Cd_Produto"))
                        Else
                            CdProduto = Nothing
                        End If
                        If Not RSConsulta("Ic_Sincronizado") Is DBNull.Value Then
                            IcSincronizado = (RSConsulta("Ic_Sincronizado"))
                        Else
                            IcSincronizado = Nothing
                        End If
                        If Not RSConsulta("Qt_Diferenca") Is DBNull.Value Then
                            QtDiferenca = (RSConsulta("Qt_Diferenca"))
                        Else
                            QtDiferenca = Nothing
                        End If
                        If Not RSConsulta("Qt_EstoqueFisico") Is DBNull.Value Then
                            QtEstoqueFisico = (RSConsulta("Qt_EstoqueFisico"))
                        Else
                            QtEstoqueFisico = Nothing
                        End If
                        If Not RSConsulta("Qt_EstoqueSistema") Is DBNull.Value Then
                            QtEstoqueSistema = (RSConsulta("Qt_EstoqueSistema"))
                        Else
                            QtEstoqueSistema = Nothing
                        End If
                        If Not RSConsulta("No_CheckSum") Is DBNull.Value Then
                            NoCheckSum = (RSConsulta("No_CheckSum"))
                        Else
                            NoCheckSum = Nothing
                        End If
                    End If
                    ' Reset after the assignments above, which may each have set the flag, so a
                    ' freshly loaded object reports no changes; this also runs when no row was
                    ' found.
                    _icFoiAtualizado = False
                End With
            Catch AcessoADadosException As Exception
                Throw AcessoADadosException
            Finally
                ' Runs whether the read succeeded or the exception was rethrown, so the reader is
                ' closed on both paths.
                If RSConsulta IsNot Nothing Then
                    RSConsulta.Close
                End If
            End Try
        Else
            Throw New Exception("Erro na consulta da ProdutoEmInventarioDeEstoque, não foi informado o código para pesquisa")
        End If
    End Sub

    ''' <summary>
    ''' Example: with Inclusao, _incluir is called directly even if the key already exists; with
    ''' neither Inclusao nor Alteracao, an existing inventory, user and product key leads to
    ''' _alterar and a missing one to _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim IProdutoEmInventarioDeEstoqueDAL As IProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL
                If IProdutoEmInventarioDeEstoqueDAL._existe(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch AcessoADadosException As Exception
            Throw AcessoADadosException
        End Try
    End Sub

    ''' <summary>
    ''' Validates first, so a validation error stops the insert; the whole object is handed to the
    ''' DAL, which reads the values it needs from it.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim IProdutoEmInventarioDeEstoqueDAL As IProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL()
            _validar()
            IProdutoEmInventarioDeEstoqueDAL._incluir(BDados, Me)
        Catch AcessoADadosException As Exception
            Throw AcessoADadosException
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes only when the stored row differs from this object, so an update that
    ''' would change nothing is not sent.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim IProdutoEmInventarioDeEstoqueDAL As IProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL
            If _registroFoiAlterado() Then
                IProdutoEmInventarioDeEstoqueDAL._alterar(BDados, Me)
            End If
        Catch AcessoADadosException As Exception
            Throw AcessoADadosException
        End Try
    End Function

    ''' <summary>
    ''' Deletes by key only; the quantities in this object play no part.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim IProdutoEmInventarioDeEstoqueDAL As IProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL
            IProdutoEmInventarioDeEstoqueDAL._excluir(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, CdProduto)
        Catch AcessoADadosException As Exception
            Throw AcessoADadosException
        End Try
    End Sub

#End Region

#Region "Membros Privados"

    ''' <summary>
    ''' Copies this object, reloads the copy from storage and compares. Example: local
    ''' QtEstoqueFisico 12 against a stored 10 gives True. When no stored row exists, the copy keeps
    ''' the copied values, compares equal and the result is False. The reload throws if any key code
    ''' is 0.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim CriticaCDC As ProdutoEmInventarioDeEstoqueBO = _clonarObjeto()
        CriticaCDC._consultar()
        Return Not _objetoEIgual(CriticaCDC)
    End Function

    ''' <summary>
    ''' Copies the three key codes, IcSincronizado and the three quantities, the same fields
    ''' _objetoEIgual compares; names, NoCheckSum and CdKardex are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ProdutoEmInventarioDeEstoqueBO
        _clonarObjeto = New ProdutoEmInventarioDeEstoqueBO(BDados)
        With _clonarObjeto
            .CdInventarioDeEstoque = CdInventarioDeEstoque
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .IcSincronizado = IcSincronizado
            .QtDiferenca = QtDiferenca
            .QtEstoqueFisico = QtEstoqueFisico
            .QtEstoqueSistema = QtEstoqueSistema
        End With
    End Function

    ''' <summary>
    ''' Returns False at the first differing field, so product names, NoCheckSum and CdKardex never
    ''' count as a change.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProdutoEmInventarioDeEstoqueBO As ProdutoEmInventarioDeEstoqueBO) As Boolean
        With ProdutoEmInventarioDeEstoqueBO
            If .CdInventarioDeEstoque <> CdInventarioDeEstoque Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdProduto <> CdProduto Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .QtDiferenca <> QtDiferenca Then Return False
            If .QtEstoqueFisico <> QtEstoqueFisico Then Return False
            If .QtEstoqueSistema <> QtEstoqueSistema Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL's _consultarIdentificador yields for the current
    ''' database handle.
    ''' </summary>
    Private Function _consultarIdentificadorProdutoEmInventarioDeEstoque(ByRef dal As IProdutoEmInventarioDeEstoqueDAL) As Integer
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

    ''' <summary>
    ''' Runs before every insert and update; when existeErro is True it throws one
    ''' ErroValidacaoException carrying the alerta list, with the product code in the message.
    ''' </summary>
    Private Sub _validar()
        Dim IProdutoEmInventarioDeEstoqueDAL As IProdutoEmInventarioDeEstoqueDAL = FabricaDeDados.FabricarProdutoEmInventarioDeEstoqueDAL
        Dim alerta As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' Records being synchronised skip validation entirely.
        If IcSincronizando Then Exit Sub

        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdProduto.ToString), Nothing, alerta)
        End If
    End Sub

#End Region

End Class
