' Holds one combo-product record, keyed by combo code and user code and carrying name, price,
' image, units sold and active flag, and moves it to and from the database through the DAL that
' FabricaDeDados supplies. Setters raise a changed flag when a data value differs, and _consultar
' clears that flag after loading, so a freshly loaded object starts unmarked. _salvar chooses
' between _incluir and _alterar by edit mode or by an existence query. Both validate before
' writing, inserts draw a new code from the DAL when none is set, and updates write only if the
' reloaded stored row differs from memory.
Imports System.Transactions
Imports System.Data.Common
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum

Public Class ComboProdutoBO

#Region " Variaveis Internas "
    Private _cdComboProduto As System.Int32
    Private _cdPessoaUsuaria As System.Int32
    Private _icSincronizado As System.Boolean
    Private _nmComboProduto As System.String
    Private _vlPreco As System.Decimal
    Private _imComboProduto() As System.Byte
    Private _qtUnidadeVendida As System.Int32
    Private _icAtivo As System.Boolean
    Private _noCheckSum As System.Int32
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As System.Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by every data setter except NoCheckSum, and cleared by _consultar after each load,
    ''' whether or not a row was read.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Int32
#End Region

#Region " Construtores "
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region " Propriedades Publicas "
    Public Property CdComboProduto() As System.Int32
        Get
            Return Me._cdComboProduto
        End Get
        Set(ByVal value As System.Int32)
            If Me._cdComboProduto <> value Then Me._icFoiAtualizado = True
            Me._cdComboProduto = value
        End Set
    End Property

    Public Property CdPessoaUsuaria() As System.Int32
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal value As System.Int32)
            If Me._cdPessoaUsuaria <> value Then Me._icFoiAtualizado = True
            Me._cdPessoaUsuaria = value
        End Set
    End Property

    Public Property IcSincronizado() As System.Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As System.Boolean)
            If Me._icSincronizado <> value Then Me._icFoiAtualizado = True
            Me._icSincronizado = value
        End Set
    End Property

    Public Property NmComboProduto() As System.String
        Get
            Return Me._nmComboProduto
        End Get
        Set(ByVal value As System.String)
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' the two does not raise the flag.
            If Me._nmComboProduto <> value Then Me._icFoiAtualizado = True
            Me._nmComboProduto = value
        End Set
    End Property

    Public Property VlPreco() As System.Decimal
        Get
            Return Me._vlPreco
        End Get
        Set(ByVal value As System.Decimal)
            If Me._vlPreco <> value Then Me._icFoiAtualizado = True
            Me._vlPreco = value
        End Set
    End Property
    Public Property ImComboProduto() As System.Byte()
        Get
            Return Me._imComboProduto
        End Get
        Set(ByVal value() As System.Byte)
            ' IsNot compares references, so assigning a different array with identical bytes still
            ' marks the object changed, while assigning Nothing over Nothing does not.
            If Me._imComboProduto IsNot value Then Me._icFoiAtualizado = True
            Me._imComboProduto = value
        End Set
    End Property


    ''' <summary>
    ''' Tracked by its setter, but _consultar does not read it, _clonarObjeto does not copy it and
    ''' _objetoEIgual does not compare it.
    ''' </summary>
    Public Property QtUnidadeVendida() As System.Int32
        Get
            Return Me._qtUnidadeVendida
        End Get
        Set(ByVal value As System.Int32)
            If Me._qtUnidadeVendida <> value Then Me._icFoiAtualizado = True
            Me._qtUnidadeVendida = value
        End Set
    End Property

    Public Property IcAtivo() As System.Boolean
        Get
            Return Me._icAtivo
        End Get
        Set(ByVal value As System.Boolean)
            If Me._icAtivo <> value Then Me._icFoiAtualizado = True
            Me._icAtivo = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the checksum loaded by _consultar for the staleness check; changing it does not mark
    ''' the object as changed.
    ''' </summary>
    Public Property NoCheckSum() As System.Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As System.Int32)
            Me._noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As System.Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As System.Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


#End Region

#Region " Métodos Publicas "

    ''' <summary>
    ''' Writes the fields directly and bypasses the setters, so the changed flag stays as it was.
    ''' The name becomes String.Empty, which the name rule in _validar rejects until a name is set.
    ''' </summary>
    Public Sub Limpar()
        Me._cdComboProduto = 0
        Me._cdPessoaUsuaria = 0
        Me._icSincronizado = False
        Me._nmComboProduto = String.Empty
        Me._vlPreco = 0
        Me._imComboProduto = Nothing
        Me._qtUnidadeVendida = 0
        Me._icAtivo = False
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
#End Region

#Region " Métodos InterNal "
    Friend Sub _consultar()

        ' A 0 in either key counts as not informed and throws before any query runs.
        If Me.CdComboProduto = Nothing OrElse Me.CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ComboProduto, não foi informado o código para pesquisa")
        End If
        Dim dal As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
        Dim dr As DbDataReader = Nothing
        Try
            dr = dal._consultar(Me.BDados, Me.CdComboProduto, Me.CdPessoaUsuaria, "", -1)
            ' Only the first row the reader returns is used. Null columns map to 0, False, an
            ' empty string or Nothing, and a null checksum becomes 0.
            If dr.Read() Then
                If dr("Cd_ComboProduto") IsNot DBNull.Value Then
                    Me.CdComboProduto = CInt(dr("Cd_ComboProduto"))
                Else
                    Me.CdComboProduto = Nothing
                End If
                If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = CBool(dr("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If
                If dr("Nm_ComboProduto") IsNot DBNull.Value Then
                    Me.NmComboProduto = CStr(dr("Nm_ComboProduto"))
                Else
                    Me.NmComboProduto = String.Empty
                End If
                If dr("Vl_Preco") IsNot DBNull.Value Then
                    Me.VlPreco = CDec(dr("Vl_Preco"))
                Else
                    Me.VlPreco = Nothing
                End If
                If dr("Im_ComboProduto") IsNot DBNull.Value Then
                    Me.ImComboProduto = CType(dr("Im_ComboProduto"), Byte())
                Else
                    Me.ImComboProduto = Nothing
                End If
                If dr("Ic_Ativo") IsNot DBNull.Value Then
                    Me.IcAtivo = CBool(dr("Ic_Ativo"))
                Else
                    Me.IcAtivo = Nothing
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(dr("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' The setters above raise the flag for each column that differs, so clearing it here
            ' leaves a loaded object unmarked; it is cleared even when no row was read.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates; any other mode asks the DAL whether
    ''' the key pair exists. On that last path the mode is not Alteracao, so _validar skips the
    ''' checksum comparison.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim dal As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
                If dal._existe(Me.BDados, Me.CdComboProduto, Me.CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32

        Try
            Dim dal As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
            ' A code of 0 means none was assigned, so one is fetched from the DAL before
            ' validation, which then sees a non-zero code. Unlike ComandaEletronicaBO, no
            ' duplicate check runs on insert.
            If Me.CdComboProduto = Nothing Then
                Me.CdComboProduto = _consultarIdentificadorComboProduto(dal)
            End If

            _validar()
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return Me.CdComboProduto
    End Function

    ''' <summary>
    ''' With no return type and no Return statement, this always returns Nothing, so callers get no
    ''' code back from an update.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
            ' Example: if the stored name is 'A' and only the name changed to 'B', the reloaded
            ' copy holds 'A', the comparison fails and the row is written. If only
            ' QtUnidadeVendida changed, nothing is written.
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
            dal._excluir(Me.BDados, Me.CdComboProduto, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' If no row exists, the reloaded copy keeps this object's copied values and compares equal, so
    ''' the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objeto As ComboProdutoBO = Me._clonarObjeto()
        objeto._consultar()
        Return Not _objetoEIgual(objeto)
    End Function

    ''' <summary>
    ''' Copies the keys, sync flag, name, price, image and active flag; the image array reference is
    ''' shared, not duplicated. QtUnidadeVendida, the checksum and the mode stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ComboProdutoBO
        Dim objClonado As ComboProdutoBO = New ComboProdutoBO(BDados)
        With objClonado
            .CdComboProduto = Me.CdComboProduto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NmComboProduto = Me.NmComboProduto
            .VlPreco = Me.VlPreco
            .ImComboProduto = Me.ImComboProduto
            .IcAtivo = Me.IcAtivo

        End With

        Return objClonado
    End Function

    ''' <summary>
    ''' The image is compared by reference, so two different arrays with equal bytes count as
    ''' different, while two Nothing values count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ComboProdutoBO As ComboProdutoBO) As Boolean
        With ComboProdutoBO
            If .CdComboProduto <> Me.CdComboProduto Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmComboProduto <> Me.NmComboProduto Then Return False
            If .VlPreco <> Me.VlPreco Then Return False
            If .IcAtivo <> Me.IcAtivo Then Return False
            If .ImComboProduto IsNot Me.ImComboProduto Then Return False

        End With
        Return True
    End Function

    Private Function _consultarIdentificadorComboProduto(ByRef dal As IComboProdutoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region " Métodos Privados "
    ''' <summary>
    ''' All failures are gathered and thrown together in one ErroValidacaoException. In Alteracao
    ''' mode, a checksum held here that differs from the DAL's stored checksum marks the record as
    ''' out of date. With IcSincronizando True, every rule is skipped.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
        Dim ListaExceptionValidacaoVO As New List(Of Valor.ExceptionValidacaoVO)
        Dim _teveErro As Boolean = False

        If Me.IcSincronizando Then Exit Sub
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            If dal._obterNoCheckSum(Me.BDados, Me.CdComboProduto, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
                ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdComboProduto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _teveErro = True
            End If
        End If

        If Me.CdPessoaUsuaria = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório CdPessoaUsuaria"))
            _teveErro = True
        End If
        If Me.CdComboProduto = Nothing Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdComboProduto", "Obrigatório"))
            _teveErro = True
        End If
        ' VB string comparison treats Nothing as empty, so a name that is Nothing also fails this
        ' rule.
        If Me.NmComboProduto = String.Empty Then
            ListaExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NmComboProduto", "Obrigatório"))
            _teveErro = True
        End If
        If _teveErro Then
            ' The message includes the combo code, which shows as 0 when it is unset.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Combo Produto {0}", Me.CdComboProduto.ToString()), Nothing, ListaExceptionValidacaoVO)
        End If
    End Sub

#End Region

End Class
