' Service layer for produced items that binds one BancoDeDados connection and one user to every
' operation. Reads go through an IItemProduzidoDAL from FabricaDeDados, and each returned row is
' mapped to an ItemProduzidoBO with NULL columns replaced by 0 or String.Empty. Writes are
' delegated to the business object's own _salvar, _incluir, _alterar and _excluir after
' DefinirBDados hands it this service's connection. Public methods open the connection, check
' permission by operation name, do the work and close the connection in Finally. The Friend
' _consultar and _obter skip opening and closing, so a service built with the Friend constructor
' can call them on a connection it already holds. Batch save and both deletes close the connection
' after the permission check and reopen it inside a new TransactionScope, so their writes commit
' or roll back together.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ItemProduzidoBP

#Region "Propriedades do Serviço"
    ''' <summary>
    ''' The connection shared by every method; each ItemProduzidoBO created or saved here receives
    ''' this same instance, either through its constructor or through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region "Construtores do Serviço"
    ''' <summary>
    ''' Throws ContrutorBPSemModuloException, so an instance can only exist through a constructor
    ''' that supplies a connection and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemProduzidoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds the connection for the module that matched, e.g. Portaria gives New
    ''' BancoDeDados(Portaria, ""). A module not listed leaves _BDados as Nothing, so the first
    ''' later call to BDados.AbrirConexao fails. The ByRef parameters are only read here, so the
    ''' caller's variables are not changed.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.CadastroEtiquetaMetroDin
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CadastroEtiquetaMetroDin, "")
            Case Enumerador.ModuloSistema.CadastroEtiquetaSepia
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CadastroEtiquetaSepia, "")
            Case Enumerador.ModuloSistema.Portaria
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Portaria, "")
            Case Enumerador.ModuloSistema.ProducaoBasicaWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ProducaoBasicaWeb, "")
            Case Enumerador.ModuloSistema.ProducaoBasicaDesk
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ProducaoBasicaDesk, "")
            Case Enumerador.ModuloSistema.Almoxarifado
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Almoxarifado, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.AgroNegocio
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AgroNegocio, "")
            Case Enumerador.ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscal, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Construtor para usar outro serviço na transação"
    ''' <summary>
    ''' Reuses a connection that another service already owns, so calls made through this instance
    ''' run on that connection and inside whatever transaction it is enlisted in; no module is
    ''' selected here.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades públicas"
    ''' <summary>
    ''' Every method below reaches the connection through this property rather than through the
    ''' field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region


    ''' <param name="CdPessoaUsuaria">Default= 0</param>
    ''' <param name="CdProducaoProduto">Default= 0</param>
    ''' <param name="CdProduto">Default= 0</param>
    Public Function Consultar(
                Optional ByVal CdPessoaUsuaria As Integer = 0,
                Optional ByVal CdProducaoProduto As Integer = 0,
                Optional ByVal CdProduto As Integer = 0
                ) As List(Of ItemProduzidoBO)

        ' Each filter left at its default of 0 is passed to the DAL unchanged; how a 0 is
        ' interpreted is decided there.
        Dim ItemProduzidoDAL As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim ItemProduzidoBO As List(Of ItemProduzidoBO) = New List(Of ItemProduzidoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto on this same connection.
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = ItemProduzidoDAL._consultar(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            ' Each row becomes a new business object bound to BDados. For example, a row with
            ' Cd_Produto NULL and Qt_Unidade 5 gives CdProduto 0 and QtUnidade 5. If no rows come
            ' back, the result is an empty list, not Nothing.
            While Dr.Read
                Dim _ItemProduzidoBO As New ItemProduzidoBO(BDados)
                With _ItemProduzidoBO
                    If (Not Dr.Item("Cd_Kardex") Is DBNull.Value) Then
                        .CdKardex = Dr.Item("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If
                    If (Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not Dr.Item("Cd_ProducaoProduto") Is DBNull.Value) Then
                        .CdProducaoProduto = Dr.Item("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = 0
                    End If
                    If (Not Dr.Item("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = Dr.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If (Not Dr.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If (Not Dr.Item("Qt_Unidade") Is DBNull.Value) Then
                        .QtUnidade = Dr.Item("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If
                    If (Not Dr.Item("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = Dr.Item("Nm_Produto")
                    Else
                        ' A NULL name becomes String.Empty, so callers never receive Nothing in
                        ' NmProduto from this mapping.
                        .NmProduto = String.Empty
                    End If
                    If (Not Dr.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ItemProduzidoBO.Add(_ItemProduzidoBO)
            End While
        Catch ex As Exception
            ' Any failure, including a refused permission, is passed to the caller, and the
            ' Finally block still runs first.
            Throw ex
        Finally
            ' Runs on success and on failure: the connection is closed first, then the reader if
            ' the DAL returned one.
            BDados.FecharConexao()

            If (Not Dr Is Nothing) Then
                Dr.Close()
            End If
        End Try
        Return ItemProduzidoBO
    End Function

    ''' <summary>
    ''' Single-item lookup that requires at least one non-zero key. For example, (0, 12, 0) passes
    ''' the guard, while (0, 0, 0) throws before any connection is opened. VB's And evaluates all
    ''' three comparisons, which is harmless here.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As ItemProduzidoBO
        If (CdPessoaUsuaria = 0 And CdProducaoProduto = 0 And CdProduto = 0) Then
            Throw New Exception("Erro na consulta da ItemProduzido, não foi informado o código para pesquisa")
        End If

        Dim ItemProduzidoDAL As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
        Dim Dr As Common.DbDataReader
        Dim ItemProduzidoBO As ItemProduzidoBO = Nothing

        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = ItemProduzidoDAL._obter(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            ' Only the first row is mapped and any further rows are ignored; when there is no row
            ' at all, the method returns Nothing.
            If (Dr.Read) Then
                Dim _ItemProduzidoBO As New ItemProduzidoBO(BDados)
                With _ItemProduzidoBO
                    If (Not Dr.Item("Cd_Kardex") Is DBNull.Value) Then
                        .CdKardex = Dr.Item("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If
                    If (Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not Dr.Item("Cd_ProducaoProduto") Is DBNull.Value) Then
                        .CdProducaoProduto = Dr.Item("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = 0
                    End If
                    If (Not Dr.Item("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = Dr.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If (Not Dr.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If (Not Dr.Item("Qt_Unidade") Is DBNull.Value) Then
                        .QtUnidade = Dr.Item("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If
                    If (Not Dr.Item("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = Dr.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If (Not Dr.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ItemProduzidoBO = _ItemProduzidoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If (Not Dr Is Nothing) Then
                Dr.Close()
            End If
        End Try
        Return ItemProduzidoBO
    End Function

    ''' <param name="CdPessoaUsuaria">Default= 0</param>
    ''' <param name="CdProducaoProduto">Default= 0</param>
    ''' <param name="CdProduto">Default= 0</param>
    Friend Function _consultar(
                Optional ByVal CdPessoaUsuaria As Integer = 0,
                Optional ByVal CdProducaoProduto As Integer = 0,
                Optional ByVal CdProduto As Integer = 0
                ) As List(Of ItemProduzidoBO)

        ' Friend version of Consultar for use on a connection the caller has already opened. The
        ' permission check still runs, and it reads the user through that same connection, so the
        ' connection must be open before this call.
        Dim ItemProduzidoDAL As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim ItemProduzidoBO As List(Of ItemProduzidoBO) = New List(Of ItemProduzidoBO)

        Try

            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = ItemProduzidoDAL._consultar(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            While Dr.Read
                Dim _ItemProduzidoBO As New ItemProduzidoBO(BDados)
                With _ItemProduzidoBO
                    If (Not Dr.Item("Cd_Kardex") Is DBNull.Value) Then
                        .CdKardex = Dr.Item("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If
                    If (Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not Dr.Item("Cd_ProducaoProduto") Is DBNull.Value) Then
                        .CdProducaoProduto = Dr.Item("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = 0
                    End If
                    If (Not Dr.Item("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = Dr.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If (Not Dr.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If (Not Dr.Item("Qt_Unidade") Is DBNull.Value) Then
                        .QtUnidade = Dr.Item("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If
                    If (Not Dr.Item("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = Dr.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If (Not Dr.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ItemProduzidoBO.Add(_ItemProduzidoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller that owns
            ' it.
            If (Not Dr Is Nothing) Then
                Dr.Close()
            End If
        End Try
        Return ItemProduzidoBO
    End Function

    ''' <summary>
    ''' Friend version of Obter that shares the same all-zero guard and first-row-only mapping. It
    ''' neither opens nor closes the connection, so the caller must hold it open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProducaoProduto As Integer, ByRef CdProduto As Integer) As ItemProduzidoBO
        If (CdPessoaUsuaria = 0 And CdProducaoProduto = 0 And CdProduto = 0) Then
            Throw New Exception("Erro na consulta da ItemProduzido, não foi informado o código para pesquisa")
        End If

        Dim ItemProduzidoDAL As IItemProduzidoDAL = FabricaDeDados.FabricarItemProduzidoDAL
        Dim Dr As Common.DbDataReader
        Dim ItemProduzidoBO As ItemProduzidoBO = Nothing

        Try

            If (Not _acessoPermitido("Consultar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Dr = ItemProduzidoDAL._obter(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            If (Dr.Read) Then
                Dim _ItemProduzidoBO As New ItemProduzidoBO(BDados)
                With _ItemProduzidoBO
                    If (Not Dr.Item("Cd_Kardex") Is DBNull.Value) Then
                        .CdKardex = Dr.Item("Cd_Kardex")
                    Else
                        .CdKardex = 0
                    End If
                    If (Not Dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If (Not Dr.Item("Cd_ProducaoProduto") Is DBNull.Value) Then
                        .CdProducaoProduto = Dr.Item("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = 0
                    End If
                    If (Not Dr.Item("Cd_Produto") Is DBNull.Value) Then
                        .CdProduto = Dr.Item("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If (Not Dr.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If (Not Dr.Item("Qt_Unidade") Is DBNull.Value) Then
                        .QtUnidade = Dr.Item("Qt_Unidade")
                    Else
                        .QtUnidade = 0
                    End If
                    If (Not Dr.Item("Nm_Produto") Is DBNull.Value) Then
                        .NmProduto = Dr.Item("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If (Not Dr.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ItemProduzidoBO = _ItemProduzidoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If (Not Dr Is Nothing) Then
                Dr.Close()
            End If
        End Try
        Return ItemProduzidoBO
    End Function


    ''' <summary>
    ''' Saves a batch in one new transaction. Items whose FoiAtualizado is False are skipped, and an
    ''' empty list completes the scope with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef ItemProduzidoBO As List(Of ItemProduzidoBO))
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed and then reopened inside the scope, so it is opened while
            ' the ambient transaction exists and enlists in it; the permission check itself runs
            ' outside the transaction.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even when the caller already has an
            ' ambient one, so a rollback of an outer scope does not undo these saves.
            Using _trx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                Dim Item As ItemProduzidoBO
                For Each Item In ItemProduzidoBO
                    If (Item.FoiAtualizado) Then
                        ' Rebinding each item to this connection ensures that its _salvar runs on
                        ' the connection enlisted in the scope, whatever connection the item was
                        ' created with.
                        Item.DefinirBDados(BDados)
                        Item._salvar()
                    End If
                Next
                ' Complete is reached only after every updated item has saved. An exception leaves
                ' the Using block without Complete, and the disposal then rolls back the whole
                ' batch.
                _trx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item variant: the item is saved whether or not its FoiAtualizado flag is set, inside
    ''' its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ItemProduzidoBO As ItemProduzidoBO)
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using _trx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ItemProduzidoBO.DefinirBDados(BDados)
                ItemProduzidoBO._salvar()

                _trx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission. The returned object keeps a reference to BDados, but the
    ''' Finally block closes the connection after the Return, so the object is handed back with that
    ''' connection closed.
    ''' </summary>
    Public Function Novo() As ItemProduzidoBO

        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ItemProduzidoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one item without a TransactionScope and returns whatever the item's _incluir
    ''' reports; if _incluir throws, the exception reaches the caller instead of a value.
    ''' </summary>
    Public Function Incluir(ByRef ItemProduzido As ItemProduzidoBO) As Integer

        Dim Retorno As Integer

        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The item is bound to this service's connection before the insert, so the insert runs
            ' on the connection that was opened just above.
            ItemProduzido.DefinirBDados(BDados)
            Retorno = ItemProduzido._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return Retorno

    End Function

    ''' <summary>
    ''' Updates one item on this service's connection. No TransactionScope is created, so the call
    ''' joins whatever transaction is already ambient, if any.
    ''' </summary>
    Public Sub Alterar(ByRef ItemProduzido As ItemProduzidoBO)

        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ItemProduzido.DefinirBDados(BDados)
            ItemProduzido._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    Public Event AndamentoItemProduzido(ByVal DsAndamento As String)


#Region "Excluir"
    ''' <summary>
    ''' Deletes a batch in one new transaction. Unlike the batch Salvar, this loop does not filter
    ''' on FoiAtualizado: every item in the list is deleted, and a failure on any item rolls back
    ''' all of the deletes.
    ''' </summary>
    Public Sub Excluir(ByRef ItemProduzidoBO As List(Of ItemProduzidoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' The connection is closed and reopened inside the scope so that it enlists in the new
            ' transaction, as in the batch Salvar.
            BDados.FecharConexao()
            Using _trx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                Dim Item As ItemProduzidoBO
                For Each Item In ItemProduzidoBO
                    Item.DefinirBDados(BDados)
                    Item._excluir()
                Next
                _trx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete that follows the same close, reopen and complete order as the batch
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef ItemProduzidoBO As ItemProduzidoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using _trx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ItemProduzidoBO.DefinirBDados(BDados)
                ItemProduzidoBO._excluir()

                _trx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five names "Consultar", "Incluir",
    ''' "Alterar", "Excluir" and "Imprimir" returns True. Any other name throws
    ''' ErroGenericoException with that name in the message; for example, "Consulta" throws rather
    ''' than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False

        ' The user is loaded through Contexto on this service's connection before the name is
        ' matched, so any exception raised there propagates before the permission decision. This
        ' is why every caller needs the connection open at this point.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            Case "Imprimir"
                Retorno = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return Retorno
    End Function
End Class
