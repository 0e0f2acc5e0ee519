' Holds one commitment item row in memory, keyed by CdCliente, CdPessoaUsuaria, IdEmpenho and
' NoItem, and moves it to and from the database through the DAL from
' FabricaDeDados.FabricarItemEmpenhoDAL. Tracked setters raise a dirty flag only on a real change,
' and _consultar clears it after loading. _salvar picks insert or update from NoEdicaoObjeto, or
' asks the DAL whether the key exists. An update runs _validar, which compares checksums in
' Alteracao mode. It writes only if a reloaded clone differs in the compared fields.
#Region "Imports"
Imports BriviLio.Valor.Comum
#End Region

#Region "Classe ItemEmpenhoBO "

''' <summary>
''' Classe de representação de ItemEmpenho
''' </summary>

Public Class ItemEmpenhoBO

#Region "Declarações"

    Private _cdCliente As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdProduto As Int32
    Private _icSincronizado As Boolean
    Private _idEmpenho As String
    ''' <summary>
    ''' As a Byte, the item number ranges from 0 to 255, and 0 is treated as not informed, which
    ''' leaves 1 to 255 usable.
    ''' </summary>
    Private _noItem As Byte
    ''' <summary>
    ''' A Double, so _objetoEIgual compares quantities exactly; two values that differ only by
    ''' rounding count as a change.
    ''' </summary>
    Private _qtUnidade As Double
    Private _vlUnitario As Decimal
    ''' <summary>
    ''' Stored and loaded, but never computed from QtUnidade and VlUnitario here, and left out of
    ''' the comparison that decides whether to update.
    ''' </summary>
    Private _vlTotal As Decimal
    Private _nmCliente As String
    Private _nmProduto As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag; Nothing converts to False, so a new object starts clean until a tracked setter
    ''' sees a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Int32

#End Region

#Region "Propriedades"

''' <summary>
''' Each tracked property follows this pattern: an equal value exits early, and anything else is
''' stored and marks the object changed.
''' </summary>
Public Property CdCliente() As Int32
    Get
        Return _cdCliente
    End Get
    Set(ByVal Value As Int32)

        If _cdCliente = Value Then
            Exit Property
        End If

        _cdCliente = Value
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

Public Property CdProduto() As Int32
    Get
        Return _cdProduto
    End Get
    Set(ByVal Value As Int32)

        If _cdProduto = Value Then
            Exit Property
        End If

        _cdProduto = Value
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

Public Property IdEmpenho() As String
    Get
        Return _idEmpenho
    End Get
    Set(ByVal Value As String)

        ' VB string equality treats Nothing and String.Empty as the same, so switching between
        ' them is neither stored nor flagged.
        If _idEmpenho = Value Then
            Exit Property
        End If

        _idEmpenho = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property NoItem() As Byte
    Get
        Return _noItem
    End Get
    Set(ByVal Value As Byte)

        If _noItem = Value Then
            Exit Property
        End If

        _noItem = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property QtUnidade() As Double
    Get
        Return _qtUnidade
    End Get
    Set(ByVal Value As Double)

        If _qtUnidade = Value Then
            Exit Property
        End If

        _qtUnidade = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property VlUnitario() As Decimal
    Get
        Return _vlUnitario
    End Get
    Set(ByVal Value As Decimal)

        If _vlUnitario = Value Then
            Exit Property
        End If

        _vlUnitario = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property VlTotal() As Decimal
    Get
        Return _vlTotal
    End Get
    Set(ByVal Value As Decimal)

        If _vlTotal = Value Then
            Exit Property
        End If

        _vlTotal = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property NmCliente() As String
    Get
        Return _nmCliente
    End Get
    Set(ByVal Value As String)

        If _nmCliente = Value Then
            Exit Property
        End If

        _nmCliente = Value
        _icFoiAtualizado = True

    End Set
End Property

Public Property NmProduto() As String
    Get
        Return _nmProduto
    End Get
    Set(ByVal Value As String)

        If _nmProduto = Value Then
            Exit Property
        End If

        _nmProduto = Value
        _icFoiAtualizado = True

    End Set
End Property


''' <summary>
''' The checksum read by _consultar; its setter flags nothing because _validar compares it with the
''' stored value rather than saving it as data.
''' </summary>
Public Property NoCheckSum() As Int32
    Get
        Return _noCheckSum
    End Get
    Set(ByVal value As Int32)
        _noCheckSum = value
    End Set
End Property

Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
    Get
        Return _noEdicaoObjeto
    End Get
    Set(value As Enumerador.TipoEdicao)
        _noEdicaoObjeto = value
    End Set
End Property

''' <summary>
''' True makes _validar return at once, skipping both the checksum check and the required fields.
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
    ''' Friend constructor, so only the same assembly creates items, always with a database handle.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Writes the backing fields directly, so the dirty flag, NoEdicaoObjeto, IcSincronizando and
    ''' the handle keep their values.
    ''' </summary>
    Public Sub Limpar()

        _cdCliente = 0
        _cdPessoaUsuaria = 0
        _cdProduto = 0
        _icSincronizado = False
        _idEmpenho = String.Empty
        _noItem = 0
        _qtUnidade = 0.0
        _vlUnitario = 0.0
        _vlTotal = 0.0
        _nmCliente = String.Empty
        _nmProduto = String.Empty
        _noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Friend"

    ''' <summary>
    ''' Fills the object through the setters from the row matching its key, then clears the dirty
    ''' flag. Null columns become zero, False or String.Empty. When no row matches, the fields are
    ''' kept but the flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()

    ' Every key part must be informed; a Nothing IdEmpenho also equals String.Empty under VB
    ' comparison and is rejected.
    If Me.CdCliente = 0 OrElse Me.CdPessoaUsuaria = 0 OrElse Me.IdEmpenho = String.Empty OrElse Me.NoItem = 0 Then
        Throw New Exception(String.Format("Erro na consulta da ItemEmpenho, não foi informado o código para pesquisa"))
    End If

    Dim _dal = FabricaDeDados.FabricarItemEmpenhoDAL
    Dim _resultado As Common.DbDataReader = Nothing

    Try
        _resultado = _dal._consultar(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.IdEmpenho, Me.NoItem)

        If _resultado.Read Then
            If _resultado.Item("Cd_Cliente") IsNot DBNull.Value Then
                Me.CdCliente = _resultado("Cd_Cliente")
            Else
                Me.CdCliente = Nothing
            End If
            If _resultado.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                Me.CdPessoaUsuaria = _resultado("Cd_PessoaUsuaria")
            Else
                Me.CdPessoaUsuaria = Nothing
            End If
            If _resultado.Item("Cd_Produto") IsNot DBNull.Value Then
                Me.CdProduto = _resultado("Cd_Produto")
            Else
                Me.CdProduto = Nothing
            End If
            If _resultado.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                Me.IcSincronizado = _resultado("Ic_Sincronizado")
            Else
                Me.IcSincronizado = Nothing
            End If
            If _resultado.Item("Id_Empenho") IsNot DBNull.Value Then
                Me.IdEmpenho = _resultado("Id_Empenho")
            Else
                Me.IdEmpenho = String.Empty
            End If
            If _resultado.Item("No_Item") IsNot DBNull.Value Then
                ' The column value is converted to Byte on assignment, so a stored number above
                ' 255 throws an OverflowException here.
                Me.NoItem = _resultado("No_Item")
            Else
                Me.NoItem = Nothing
            End If
            If _resultado.Item("Qt_Unidade") IsNot DBNull.Value Then
                Me.QtUnidade = _resultado("Qt_Unidade")
            Else
                Me.QtUnidade = Nothing
            End If
            If _resultado.Item("Vl_Unitario") IsNot DBNull.Value Then
                Me.VlUnitario = _resultado("Vl_Unitario")
            Else
                Me.VlUnitario = Nothing
            End If
            If _resultado.Item("Vl_Total") IsNot DBNull.Value Then
                Me.VlTotal = _resultado("Vl_Total")
            Else
                Me.VlTotal = Nothing
            End If
            If _resultado.Item("Nm_Cliente") IsNot DBNull.Value Then
                Me.NmCliente = _resultado("Nm_Cliente")
            Else
                Me.NmCliente = String.Empty
            End If
            If _resultado.Item("Nm_Produto") IsNot DBNull.Value Then
                Me.NmProduto = _resultado("Nm_Produto")
            Else
                Me.NmProduto = String.Empty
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
        ' Closing in Finally releases the reader on success and on error alike.
        If _resultado IsNot Nothing Then _resultado.Close()
    End Try

End Sub

    ''' <summary>
    ''' When NoEdicaoObjeto is neither Inclusao nor Alteracao, the existence of the four-part key
    ''' decides. On that path _validar skips the checksum check, which only runs in Alteracao mode.
    ''' </summary>
    Friend Sub _salvar()

    Try

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
            _incluir()

        ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            _alterar()

        Else
            Dim _dal = FabricaDeDados.FabricarItemEmpenhoDAL
        Dim _existe As Boolean = _dal._existe(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.IdEmpenho, Me.NoItem)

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
    ''' Validates before handing this object to the DAL insert, so a broken rule stops the insert.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try

            Dim _dal = FabricaDeDados.FabricarItemEmpenhoDAL

            _validar()
            _dal._incluir(Me.BDados, Me)


        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Skips the DAL update when a fresh read shows no difference in the compared fields; returns
    ''' Nothing when it completes.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()
            Dim _dal = FabricaDeDados.FabricarItemEmpenhoDAL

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
            Dim _dal = FabricaDeDados.FabricarItemEmpenhoDAL
        _dal._excluir(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.IdEmpenho, Me.NoItem)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Reloads a copy of this item by its key and reports True if any compared field differs. For
    ''' example, changing only VlTotal from 10 to 12 leaves the eight compared fields equal, so the
    ''' result is False and no update is written.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim ItemEmpenhoBO As ItemEmpenhoBO = Me._clonarObjeto()

        ItemEmpenhoBO._consultar()
        Return Not Me._objetoEIgual(ItemEmpenhoBO)

    End Function

    ''' <summary>
    ''' Copies the four key parts plus CdProduto, IcSincronizado, QtUnidade and VlUnitario; VlTotal,
    ''' the names and the checksum stay at their defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As ItemEmpenhoBO

        Dim ItemEmpenhoBO As New ItemEmpenhoBO(Me.BDados)

        With ItemEmpenhoBO

            .CdCliente = Me.CdCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .IcSincronizado = Me.IcSincronizado
            .IdEmpenho = Me.IdEmpenho
            .NoItem = Me.NoItem
            .QtUnidade = Me.QtUnidade
            .VlUnitario = Me.VlUnitario

        End With
        Return ItemEmpenhoBO

    End Function

    ''' <summary>
    ''' Returns False at the first of the eight fields that differs; the set matches what
    ''' _clonarObjeto copies, so a clone of an unchanged object compares equal.
    ''' </summary>
    Friend Function _objetoEIgual(ItemEmpenhoBO As ItemEmpenhoBO) As Boolean

        With ItemEmpenhoBO

            If .CdCliente <> Me.CdCliente Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .CdProduto <> Me.CdProduto Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .IdEmpenho <> Me.IdEmpenho Then Return False
            If .NoItem <> Me.NoItem Then Return False
            If .QtUnidade <> Me.QtUnidade Then Return False
            If .VlUnitario <> Me.VlUnitario Then Return False

        End With
        Return True

    End Function

#End Region

#Region "Métodos Private"

    Private Function _consultarIdentificadorItemEmpenho(ByVal CdPessoaUsuaria As Int32, ByVal IdEmpenho As String, ByVal CdCliente As Int32) As Int32
        Dim _dal As IItemEmpenhoDAL
        Return _dal._consultarIdentificador(Me.BDados, CdPessoaUsuaria, IdEmpenho, CdCliente)
    End Function

    ''' <summary>
    ''' Gathers every broken rule and throws them together in one ErroValidacaoException, whose
    ''' message names the IdEmpenho.
    ''' </summary>
    Private Sub _validar()

        Dim _dal As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL
        Dim ListaExcecao As New List(Of ExceptionValidacaoVO)
        Dim ErroNaValidacao As Boolean = False

        If Me.IcSincronizando = True Then Exit Sub

        'Valida o NoCheckSum ou data da alteração'

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
            ' Optimistic concurrency check: if the checksum stored now differs from the one
            ' loaded, say 3 loaded and 4 stored, the update is refused until the item is queried
            ' again.
            Dim _NoCheckSumNoBanco As Int32 = _dal._obterNoCheckSum(Me.BDados, Me.CdCliente, Me.CdPessoaUsuaria, Me.IdEmpenho, Me.NoItem)
            If _NoCheckSumNoBanco <> Me.NoCheckSum Then
                ListaExcecao.Add(New ExceptionValidacaoVO("IdEmpenho", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ErroNaValidacao = True
            End If
        End If

        ' CdCliente is part of the key but is not required here.
        If Me.CdPessoaUsuaria = 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            ErroNaValidacao = True
        End If

        If String.IsNullOrEmpty(Me.IdEmpenho) Then
            ListaExcecao.Add(New ExceptionValidacaoVO("IdEmpenho", "Obrigatório"))
            ErroNaValidacao = True
        End If

        If Me.NoItem = 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("NoItem", "Obrigatório"))
            ErroNaValidacao = True
        End If

        ' Quantity and prices have no rule here, so zero or negative values pass.
        If Me.CdProduto = 0 Then
            ListaExcecao.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            ErroNaValidacao = True
        End If

        If ErroNaValidacao = True Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Item Empenho {0}", Me.IdEmpenho), Nothing, ListaExcecao)
        End If

    End Sub

#End Region

End Class

#End Region
