' Business-layer operations for combo product items. Rows are read through the data-access object
' from FabricaDeDados and each becomes an ItemComboProdutoBO; saves, inserts, updates and deletes
' are handed back to the BO's own _salvar, _incluir, _alterar and _excluir. Each instance holds
' one BancoDeDados and the caller's UsuarioVO. Every public operation opens that connection, runs
' _acessoPermitido with an operation name, does its work and closes the connection in Finally. The
' Friend _consultar and _obter skip the open and close so code already holding the connection can
' call them. Salvar and Excluir close the connection after the permission check and reopen it
' inside a new TransactionScope, so all their writes commit or roll back together.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions
Imports System.Data.Common
Public Class ItemComboProdutoBP

    ''' <summary>
    ''' Connection wrapper used by every operation here and handed to every BO this class creates or
    ''' saves; AbrirConexao and FecharConexao on it bracket each public operation.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Caller identity, passed together with _BDados to Contexto._obterUsuario on each permission
    ''' check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region " Construtores "

    ''' <summary>
    ''' Always throws, so an instance can only be built through a constructor that sets up the
    ''' database for a system module.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemComboProdutoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each module listed in the Select gets a BancoDeDados built for that same module with an
    ''' empty second argument. A module value not listed leaves _BDados as Nothing. The ByRef
    ''' arguments are only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case ModuloSistema.Web
                Me._BDados = New BancoDeDados(ModuloSistema.Web, "")
            Case ModuloSistema.Desktop
                Me._BDados = New BancoDeDados(ModuloSistema.Desktop, "")
            Case ModuloSistema.AppCelular
                Me._BDados = New BancoDeDados(ModuloSistema.AppCelular, "")
            Case ModuloSistema.ServicoDistribuidoWeb
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoDistribuidoWeb, "")
            Case ModuloSistema.ServicoDistribuidoDesktop
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoDistribuidoDesktop, "")
            Case ModuloSistema.ServicoDistribuidoAppCelular
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoDistribuidoAppCelular, "")
            Case ModuloSistema.AplicativoEntrega
                Me._BDados = New BancoDeDados(ModuloSistema.AplicativoEntrega, "")
            Case ModuloSistema.Widget
                Me._BDados = New BancoDeDados(ModuloSistema.Widget, "")
            Case ModuloSistema.Totem
                Me._BDados = New BancoDeDados(ModuloSistema.Totem, "")
            Case ModuloSistema.ServicoDistribuidoAplicativoEntrega
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoDistribuidoAplicativoEntrega, "")
            Case ModuloSistema.ServicoDistribuidoTotem
                Me._BDados = New BancoDeDados(ModuloSistema.ServicoDistribuidoTotem, "")
        End Select

        ' Stored for _acessoPermitido, which resolves the user on every call rather than once
        ' here.
        Me._usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Adopts a BancoDeDados supplied by code in the same assembly, so this instance works on that
    ''' caller's connection, which is the setup the Friend _consultar and _obter rely on.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoItemComboProduto(ByVal DsAndamento As String)

    ''' <summary>
    ''' Arguments default to zero and go unchanged to the DAL's _consultar, which decides how a zero
    ''' filters. When no row matches, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdComboProduto As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0, Optional CdProduto As Int32 = 0) As List(Of ItemComboProdutoBO)
        Dim _itemComboProdutoDAL As IItemComboProdutoDAL
        ' A fresh DAL object is obtained from the factory on each call; nothing from it is kept on
        ' the instance.
        _itemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL

        Dim drItemComboProduto As DbDataReader = Nothing
        Dim ListarItemComboProduto As New List(Of ItemComboProdutoBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Me.BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drItemComboProduto = _itemComboProdutoDAL._consultar(Me.BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)

            ' Each row becomes one new BO bound to Me.BDados, so the returned items can later go
            ' through Salvar or Excluir on the same wrapper.
            Do While drItemComboProduto.Read

                Dim itemComboProduto As New ItemComboProdutoBO(Me.BDados)

                With itemComboProduto

                    ' Every column follows the same rule: DBNull maps to 0, False or String.Empty,
                    ' so a null and a stored zero come back identical. For example, a row with
                    ' Vl_Desconto null yields VlDesconto = 0.
                    If Not drItemComboProduto.Item("Cd_ComboProduto") Is DBNull.Value Then
                        .CdComboProduto = CInt(drItemComboProduto.Item("Cd_ComboProduto"))
                    Else
                        .CdComboProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drItemComboProduto.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drItemComboProduto.Item("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drItemComboProduto.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    ' Quantity and value columns are converted with CDec, so fractional amounts
                    ' keep their decimals.
                    If Not drItemComboProduto.Item("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = CDec(drItemComboProduto.Item("Qt_Unidade"))
                    Else
                        .QtUnidade = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_Desconto") Is DBNull.Value Then
                        .VlDesconto = CDec(drItemComboProduto.Item("Vl_Desconto"))
                    Else
                        .VlDesconto = 0
                    End If

                    If Not drItemComboProduto.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drItemComboProduto.Item("Nm_Produto"))
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not drItemComboProduto.Item("Vl_ItemProduto") Is DBNull.Value Then
                        .VlItemProduto = CDec(drItemComboProduto.Item("Vl_ItemProduto"))
                    Else
                        .VlItemProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_TotalItem") Is DBNull.Value Then
                        .VlTotalItem = CDec(drItemComboProduto.Item("Vl_TotalItem"))
                    Else
                        .VlTotalItem = 0
                    End If

                    ' CInt rounds a fractional value and throws OverflowException if the stored
                    ' number is outside the Int32 range.
                    If Not drItemComboProduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drItemComboProduto.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListarItemComboProduto.Add(itemComboProduto)
            Loop

        Catch ex As Exception
            ' The exception is rethrown to the caller; the Finally below still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is closed either way;
            ' the reader is closed afterwards if the DAL returned one.
            Me.BDados.FecharConexao()
            If Not drItemComboProduto Is Nothing Then drItemComboProduto.Close()
        End Try

        Return ListarItemComboProduto

    End Function

    ''' <summary>
    ''' The guard rejects only the case where all three codes are zero. Obter(5, 0, 0) passes and is
    ''' sent to the DAL as is.
    ''' </summary>
    Public Function Obter(ByRef CdComboProduto As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ItemComboProdutoBO

        If CdComboProduto = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da ItemComboProduto, não foi informado o código para pesquisa")
        End If

        Dim _itemComboProdutoDAL As IItemComboProdutoDAL
        _itemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL

        Dim drItemComboProduto As DbDataReader = Nothing
        Dim itemComboProduto As ItemComboProdutoBO = Nothing

        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Same permission-then-query order as Consultar, but through the DAL's single-record
            ' _obter.
            drItemComboProduto = _itemComboProdutoDAL._obter(Me.BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)

            ' Only the first row is read and mapped. With no row, the method returns Nothing
            ' rather than throwing, so callers must test the result.
            If drItemComboProduto.Read Then

                itemComboProduto = New ItemComboProdutoBO(Me.BDados)

                With itemComboProduto

                    ' Same DBNull-to-default mapping as in Consultar.
                    If Not drItemComboProduto.Item("Cd_ComboProduto") Is DBNull.Value Then
                        .CdComboProduto = CInt(drItemComboProduto.Item("Cd_ComboProduto"))
                    Else
                        .CdComboProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drItemComboProduto.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drItemComboProduto.Item("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drItemComboProduto.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drItemComboProduto.Item("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = CDec(drItemComboProduto.Item("Qt_Unidade"))
                    Else
                        .QtUnidade = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_Desconto") Is DBNull.Value Then
                        .VlDesconto = CDec(drItemComboProduto.Item("Vl_Desconto"))
                    Else
                        .VlDesconto = 0
                    End If

                    If Not drItemComboProduto.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drItemComboProduto.Item("Nm_Produto"))
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not drItemComboProduto.Item("Vl_ItemProduto") Is DBNull.Value Then
                        .VlItemProduto = CDec(drItemComboProduto.Item("Vl_ItemProduto"))
                    Else
                        .VlItemProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_TotalItem") Is DBNull.Value Then
                        .VlTotalItem = CDec(drItemComboProduto.Item("Vl_TotalItem"))
                    Else
                        .VlTotalItem = 0
                    End If

                    If Not drItemComboProduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drItemComboProduto.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not drItemComboProduto Is Nothing Then drItemComboProduto.Close()
        End Try

        Return itemComboProduto

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' already have Me.BDados open, usually through the Friend constructor, and it stays open
    ''' afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdComboProduto As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0, Optional CdProduto As Int32 = 0) As List(Of ItemComboProdutoBO)

        Dim _itemComboProdutoDAL As IItemComboProdutoDAL
        _itemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL

        Dim drItemComboProduto As DbDataReader = Nothing
        Dim ListarItemComboProduto As New List(Of ItemComboProdutoBO)

        Try

            ' The permission lookup also runs on the caller's already open connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drItemComboProduto = _itemComboProdutoDAL._consultar(Me.BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)

            Do While drItemComboProduto.Read

                Dim itemComboProduto As New ItemComboProdutoBO(Me.BDados)

                With itemComboProduto

                    If Not drItemComboProduto.Item("Cd_ComboProduto") Is DBNull.Value Then
                        .CdComboProduto = CInt(drItemComboProduto.Item("Cd_ComboProduto"))
                    Else
                        .CdComboProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drItemComboProduto.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drItemComboProduto.Item("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drItemComboProduto.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drItemComboProduto.Item("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = CDec(drItemComboProduto.Item("Qt_Unidade"))
                    Else
                        .QtUnidade = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_Desconto") Is DBNull.Value Then
                        .VlDesconto = CDec(drItemComboProduto.Item("Vl_Desconto"))
                    Else
                        .VlDesconto = 0
                    End If

                    If Not drItemComboProduto.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drItemComboProduto.Item("Nm_Produto"))
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not drItemComboProduto.Item("Vl_ItemProduto") Is DBNull.Value Then
                        .VlItemProduto = CDec(drItemComboProduto.Item("Vl_ItemProduto"))
                    Else
                        .VlItemProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_TotalItem") Is DBNull.Value Then
                        .VlTotalItem = CDec(drItemComboProduto.Item("Vl_TotalItem"))
                    Else
                        .VlTotalItem = 0
                    End If

                    If Not drItemComboProduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drItemComboProduto.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListarItemComboProduto.Add(itemComboProduto)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller.
            If Not drItemComboProduto Is Nothing Then drItemComboProduto.Close()
        End Try

        Return ListarItemComboProduto

    End Function

    ''' <summary>
    ''' Same single-row rules as Obter: all-zero codes throw and a missing row yields Nothing. The
    ''' connection is left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdComboProduto As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ItemComboProdutoBO
        If CdComboProduto = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da ItemComboProduto, não foi informado o código para pesquisa")
        End If

        Dim _itemComboProdutoDAL As IItemComboProdutoDAL
        _itemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL

        Dim drItemComboProduto As DbDataReader = Nothing
        Dim itemComboProduto As ItemComboProdutoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drItemComboProduto = _itemComboProdutoDAL._obter(Me.BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)

            ' At most one row is consumed.
            If drItemComboProduto.Read Then

                itemComboProduto = New ItemComboProdutoBO(Me.BDados)

                With itemComboProduto

                    If Not drItemComboProduto.Item("Cd_ComboProduto") Is DBNull.Value Then
                        .CdComboProduto = CInt(drItemComboProduto.Item("Cd_ComboProduto"))
                    Else
                        .CdComboProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drItemComboProduto.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not drItemComboProduto.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = CInt(drItemComboProduto.Item("Cd_Produto"))
                    Else
                        .CdProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drItemComboProduto.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If Not drItemComboProduto.Item("Qt_Unidade") Is DBNull.Value Then
                        .QtUnidade = CDec(drItemComboProduto.Item("Qt_Unidade"))
                    Else
                        .QtUnidade = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_Desconto") Is DBNull.Value Then
                        .VlDesconto = CDec(drItemComboProduto.Item("Vl_Desconto"))
                    Else
                        .VlDesconto = 0
                    End If

                    If Not drItemComboProduto.Item("Nm_Produto") Is DBNull.Value Then
                        .NmProduto = CStr(drItemComboProduto.Item("Nm_Produto"))
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not drItemComboProduto.Item("Vl_ItemProduto") Is DBNull.Value Then
                        .VlItemProduto = CDec(drItemComboProduto.Item("Vl_ItemProduto"))
                    Else
                        .VlItemProduto = 0
                    End If

                    If Not drItemComboProduto.Item("Vl_TotalItem") Is DBNull.Value Then
                        .VlTotalItem = CDec(drItemComboProduto.Item("Vl_TotalItem"))
                    Else
                        .VlTotalItem = 0
                    End If

                    If Not drItemComboProduto.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drItemComboProduto.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not drItemComboProduto Is Nothing Then drItemComboProduto.Close()
        End Try

        Return itemComboProduto
    End Function

    Public Sub Salvar(ByRef ItemComboProdutoBO As List(Of ItemComboProdutoBO))

        Try

            ' The permission check runs on a connection opened before the transaction starts and
            ' closed again, so the user lookup happens outside the transactional work.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller has, so a
            ' caller's rollback does not undo these saves. The connection is opened within the
            ' scope, where providers that support System.Transactions enlist it.
            Using tran As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each itemComboProduto As ItemComboProdutoBO In ItemComboProdutoBO
                    ' Items whose FoiAtualizado is False are skipped and not written at all.
                    If itemComboProduto.FoiAtualizado Then
                        ' DefinirBDados points each BO at this instance's connection before
                        ' saving, since the list may hold BOs built with another BancoDeDados.
                        itemComboProduto.DefinirBDados(Me.BDados)
                        itemComboProduto._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned. If one throws, disposing the scope rolls
                ' back; with three updated items and the second failing, the first item's save is
                ' undone too.
                tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Executes after the Using has disposed the scope, on both success and failure.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the list overload, but with no FoiAtualizado test, so _salvar runs whatever
    ''' the BO's state.
    ''' </summary>
    Public Sub Salvar(ByRef ItemComboProdutoBO As ItemComboProdutoBO)

        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()

            ' A single save still gets its own RequiresNew scope, so it commits only when _salvar
            ' completes.
            Using tran As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ItemComboProdutoBO.DefinirBDados(Me.BDados)
                ItemComboProdutoBO._salvar()
                tran.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check. The returned BO references
    ''' Me.BDados, but the Finally closes that connection before the caller receives the BO.
    ''' </summary>
    Public Function Novo() As ItemComboProdutoBO

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ItemComboProdutoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, unlike Salvar and Excluir. The integer from _incluir is
    ''' returned unchanged.
    ''' </summary>
    Public Function Incluir(ByRef ItemComboProduto As ItemComboProdutoBO) As Integer

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' The BO is rebound to this instance's connection, which is open at this point.
            ItemComboProduto.DefinirBDados(Me.BDados)
            Return ItemComboProduto._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Also runs outside a transaction scope and is checked under the "Alterar" name, the same one
    ''' Salvar uses.
    ''' </summary>
    Public Sub Alterar(ByRef ItemComboProduto As ItemComboProdutoBO)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ItemComboProduto.DefinirBDados(Me.BDados)
            ItemComboProduto._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list Salvar, every item is deleted with no FoiAtualizado filter. All deletions
    ''' commit together at tran.Complete or none do.
    ''' </summary>
    Public Sub Excluir(ByRef ItemComboProdutoBO As List(Of ItemComboProdutoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            ' Closed before the scope so that the reopen below happens inside the transaction.
            Me.BDados.FecharConexao()

            Using tran As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each itemComboProduto As ItemComboProdutoBO In ItemComboProdutoBO
                    itemComboProduto.DefinirBDados(Me.BDados)
                    itemComboProduto._excluir()
                Next

                ' Skipped when any _excluir throws, so the scope's disposal rolls back every
                ' deletion made in this call.
                tran.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item form of the transactional delete, with the same permission, close, reopen and
    ''' complete order.
    ''' </summary>
    Public Sub Excluir(ByRef ItemComboProdutoBO As ItemComboProdutoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using tran As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ItemComboProdutoBO.DefinirBDados(Me.BDados)
                ItemComboProdutoBO._excluir()
                tran.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Assigning to the function name sets the return value. Contexto._obterUsuario runs first on
    ''' every call, so any error it raises surfaces before the name is examined.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        _acessoPermitido = False
        Dim us As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Each of the five names listed returns True. Callers must pass one of these exact
        ' spellings, because any other string reaches Case Else.
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True
            Case Else
                ' The message embeds dsMetodo followed by the support text inside the single
                ' placeholder.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

    End Function

End Class
