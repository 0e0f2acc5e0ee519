' Holds the link between a supplier and a product, keyed by supplier code, user code and the
' supplier's own product code text, along with a conversion rate and the internal product code.
' Rows are read and written through the DAL built by FabricaDeDados, always with the BancoDeDados
' held in BDados. Tracked setters raise a dirty flag on real changes and _consultar clears it
' after loading, so FoiAtualizado reflects edits since the last load. _salvar routes to _incluir
' or _alterar by NoEdicaoObjeto or, failing that, by whether the key exists; _alterar reloads a
' copy and writes only when it differs.
Imports System.Data.Common

Public Class ProdutoFornecedorBO

#Region "Membros Privados"
    ''' <summary>
    ''' CdFornecedor, CdPessoaUsuaria and the string CdProdutoFornecedor form the key used by
    ''' _consultar, _existe and _excluir; CdProduto is an ordinary value here.
    ''' </summary>
    Private _cdFornecedor As Integer
    Private _cdOperacao As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _cdProdutoFornecedor As String
    Private _icSincronizado As Boolean
    Private _txConversao As Decimal
    Private _nmProduto As String
    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando have plain setters that leave the dirty flag
    ''' alone.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Nothing is False for a Boolean, so a new object starts out reporting no changes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend, so only code in this assembly creates instances; the handle is reused by every DAL
    ''' call and by copies from _clonarObjeto.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Membros Publicos"

    Public Property CdFornecedor() As Integer
        Get
            Return _cdFornecedor
        End Get
        Set(ByVal value As Integer)
            ' An equal value leaves the flag untouched; every tracked setter below follows this
            ' pattern.
            If _cdFornecedor <> value Then
                _cdFornecedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdOperacao() As Integer
        Get
            Return _cdOperacao
        End Get
        Set(ByVal value As Integer)
            If _cdOperacao <> value Then
                _cdOperacao = value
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
    Public Property CdProdutoFornecedor() As String
        Get
            Return _cdProdutoFornecedor
        End Get
        Set(ByVal value As String)
            ' Since VB treats Nothing and an empty string as equal, replacing a Nothing code with
            ' an empty one does not mark the object.
            If _cdProdutoFornecedor <> value Then
                _cdProdutoFornecedor = value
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
    ''' <summary>
    ''' _objetoEIgual compares this rate, so a changed rate alone is enough for _alterar to send an
    ''' update.
    ''' </summary>
    Public Property TxConversao() As Decimal
        Get
            Return _txConversao
        End Get
        Set(ByVal value As Decimal)
            If _txConversao <> value Then
                _txConversao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal value As String)
            If _nmProduto <> value Then
                _nmProduto = value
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
    ''' <summary>
    ''' Any value other than Inclusao or Alteracao makes _salvar decide by asking the DAL whether
    ''' the key exists.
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
    ''' Writes fields directly, not through the properties, so the dirty flag keeps its value;
    ''' numbers and Booleans become 0 or False and both strings become empty.
    ''' </summary>
    Public Sub Limpar()
        _cdFornecedor = Nothing
        _cdOperacao = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _cdProdutoFornecedor = String.Empty
        _icSincronizado = Nothing
        _txConversao = Nothing
        _nmProduto = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle after construction; later copies from _clonarObjeto use the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Membros Internos"

    ''' <summary>
    ''' Needs non-zero supplier and user codes and a non-empty supplier product code; a Nothing code
    ''' also fails, since VB compares it equal to String.Empty.
    ''' </summary>
    Friend Sub _consultar()
        If ((Not CdFornecedor = Nothing AndAlso Not CdPessoaUsuaria = Nothing) AndAlso Not CdProdutoFornecedor = String.Empty) Then
            Dim IProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL
            Dim RSConsulta As DbDataReader = Nothing
            Try
                With IProdutoFornecedorDAL
                    ' Only the key positions are filled; the second and fourth arguments are
                    ' passed as Nothing.
                    RSConsulta = IProdutoFornecedorDAL._consultar(BDados, CdFornecedor, Nothing, CdPessoaUsuaria, Nothing, CdProdutoFornecedor)
                    ' Only the first row is read; with no row, every field keeps its earlier
                    ' value.
                    If RSConsulta.Read Then
                        ' A database null becomes 0 or False for numbers and Booleans and
                        ' String.Empty for the two text columns.
                        If Not RSConsulta("Cd_Fornecedor") Is DBNull.Value Then
                            CdFornecedor = (RSConsulta("Cd_Fornecedor"))
                        Else
                            CdFornecedor = Nothing
                        End If
                        If Not RSConsulta("Cd_Operacao") Is DBNull.Value Then
                            CdOperacao = (RSConsulta("Cd_Operacao"))
                        Else
                            CdOperacao = Nothing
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
                        If Not RSConsulta("Cd_ProdutoFornecedor") Is DBNull.Value Then
                            CdProdutoFornecedor = (RSConsulta("Cd_ProdutoFornecedor"))
                        Else
                            CdProdutoFornecedor = String.Empty
                        End If
                        If Not RSConsulta("Ic_Sincronizado") Is DBNull.Value Then
                            IcSincronizado = (RSConsulta("Ic_Sincronizado"))
                        Else
                            IcSincronizado = Nothing
                        End If
                        If Not RSConsulta("Tx_Conversao") Is DBNull.Value Then
                            TxConversao = (RSConsulta("Tx_Conversao"))
                        Else
                            TxConversao = Nothing
                        End If
                        If Not RSConsulta("Nm_Produto") Is DBNull.Value Then
                            NmProduto = (RSConsulta("Nm_Produto"))
                        Else
                            NmProduto = String.Empty
                        End If
                        If Not RSConsulta("No_CheckSum") Is DBNull.Value Then
                            NoCheckSum = (RSConsulta("No_CheckSum"))
                        Else
                            NoCheckSum = Nothing
                        End If
                    End If
                    ' Cleared after the property assignments above, which may each have set it, so
                    ' a just-loaded object reports no changes; this also runs when no row was
                    ' found.
                    _icFoiAtualizado = False
                End With
            Catch AcessoADadosException As Exception
                Throw AcessoADadosException
            Finally
                ' Runs after success or after the rethrow, so the reader is closed on both paths.
                If RSConsulta IsNot Nothing Then
                    RSConsulta.Close
                End If
            End Try
        Else
            Throw New Exception("Erro na consulta da ProdutoFornecedor, não foi informado o código para pesquisa")
        End If
    End Sub

    ''' <summary>
    ''' Example: Alteracao calls _alterar even when the key is absent; with neither Inclusao nor
    ''' Alteracao, an existing supplier, user and supplier product code leads to _alterar and a
    ''' missing one to _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim IProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL
                If IProdutoFornecedorDAL._existe(BDados, CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor) Then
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
    ''' Validates before handing the whole object to the DAL, so a validation error stops the
    ''' insert.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim IProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL()
            _validar()
            IProdutoFornecedorDAL._incluir(BDados, Me)
        Catch AcessoADadosException As Exception
            Throw AcessoADadosException
        End Try
    End Function

    ''' <summary>
    ''' Validates, then updates only when the stored row differs from this object.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim IProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL
            If _registroFoiAlterado() Then
                IProdutoFornecedorDAL._alterar(BDados, Me)
            End If
        Catch AcessoADadosException As Exception
            Throw AcessoADadosException
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the three-part key; other values in this object are ignored.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim IProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL
            IProdutoFornecedorDAL._excluir(BDados, CdFornecedor, CdPessoaUsuaria, CdProdutoFornecedor)
        Catch AcessoADadosException As Exception
            Throw AcessoADadosException
        End Try
    End Sub

#End Region

#Region "Membros Privados"

    ''' <summary>
    ''' Copies this object, reloads the copy and compares. Example: local TxConversao 1.5 against a
    ''' stored 1 gives True. With no stored row the copy keeps the copied values and the result is
    ''' False; the reload throws if the key is incomplete.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim CriticaCDC As ProdutoFornecedorBO = _clonarObjeto()
        CriticaCDC._consultar()
        Return Not _objetoEIgual(CriticaCDC)
    End Function

    ''' <summary>
    ''' Copies the seven fields that _objetoEIgual compares; NmProduto and NoCheckSum are not
    ''' copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ProdutoFornecedorBO
        _clonarObjeto = New ProdutoFornecedorBO(BDados)
        With _clonarObjeto
            .CdFornecedor = CdFornecedor
            .CdOperacao = CdOperacao
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdProdutoFornecedor = CdProdutoFornecedor
            .IcSincronizado = IcSincronizado
            .TxConversao = TxConversao
        End With
    End Function

    ''' <summary>
    ''' Returns False at the first differing field; NmProduto and NoCheckSum are not compared, so a
    ''' name-only difference does not trigger an update.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ProdutoFornecedorBO As ProdutoFornecedorBO) As Boolean
        With ProdutoFornecedorBO
            If .CdFornecedor <> CdFornecedor Then Return False
            If .CdOperacao <> CdOperacao Then Return False
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then Return False
            If .CdProduto <> CdProduto Then Return False
            If .CdProdutoFornecedor <> CdProdutoFornecedor Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .TxConversao <> TxConversao Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns whatever identifier the DAL's _consultarIdentificador yields for the current
    ''' database handle.
    ''' </summary>
    Private Function _consultarIdentificadorProdutoFornecedor(ByRef dal As IProdutoFornecedorDAL) As Integer
        With dal
            Return ._consultarIdentificador(BDados)
        End With
    End Function

    ''' <summary>
    ''' Runs before every insert and update; when existeErro is True it throws one
    ''' ErroValidacaoException carrying the alerta list, with the supplier product code in the
    ''' message.
    ''' </summary>
    Private Sub _validar()
        Dim IProdutoFornecedorDAL As IProdutoFornecedorDAL = FabricaDeDados.FabricarProdutoFornecedorDAL
        Dim alerta As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' Records being synchronised skip validation entirely.
        If IcSincronizando Then Exit Sub

        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdProdutoFornecedor.ToString), Nothing, alerta)
        End If
    End Sub

#End Region

End Class
