' Reads sales-restriction records by client, PessoaUsuaria and product code and writes them back
' through RestricaoDeVendaBO objects. Reads go through the DAL from FabricaDeDados, and each
' reader row is copied field by field into a new BO. Writes bind each BO to this BP's BancoDeDados
' and call the BO's own _salvar, _incluir, _alterar or _excluir. The public methods open BDados'
' connection, pass _acessoPermitido, do their work and close the connection in Finally; the Friend
' _consultar and _obter expect the caller to hold the connection open. Both Salvar overloads and
' both Excluir overloads check permission on a short connection, close it, then reopen inside a
' new TransactionScope so their changes commit or roll back together.
Imports System.Transactions
Partial Public Class RestricaoDeVendaBP
    ''' <summary>
    ''' Método para consultar restricao de venda por cliente, pessoaUsuaria e produto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0) As List(Of  RestricaoDeVendaBO)
        ' The DAL comes from FabricaDeDados on each call, and every query below passes it
        ' Me.BDados so the reader works through this BP's database object.
        Dim DAL As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL
        ' DR starts as Nothing so the Finally block can tell whether the DAL ever returned a
        ' reader before trying to close it.
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim RestricaoDeVendaLSTBO As New List(Of RestricaoDeVendaBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario with the same BDados.
            Call Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' All three codes go to the DAL as given, default zeros included; unlike Obter, no
            ' combination of zeros is rejected here.
            DR = DAL._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, CdProduto)
            ' One RestricaoDeVendaBO is built per row; when no row comes back the method returns
            ' an empty list, not Nothing.
            Do While DR.Read
                ' Each BO is created with this BP's BancoDeDados, so later calls made on it work
                ' through the same database object.
                Dim RestricaoDeVendaBO As New RestricaoDeVendaBO(Me.BDados)
                With RestricaoDeVendaBO
                    ' Every column follows one pattern: a DBNull becomes 0, False or String.Empty,
                    ' and any other value is assigned through VB's implicit conversion from
                    ' Object. For example, a row whose Cd_PessoaUsuaria is NULL yields
                    ' CdPessoaUsuaria = 0, the same value a stored 0 would give.
                    If DR("Cd_Cliente") IsNot DBNull.Value Then
                        .CdCliente = DR("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DR("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    ' Ic_Sincronizado is the only Boolean column; a NULL reads as False.
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("No_PermitirVenda") IsNot DBNull.Value Then
                        .NoPermitirVenda = DR("No_PermitirVenda")
                    Else
                        .NoPermitirVenda = 0
                    End If
                    If DR("Ds_PermitirVenda") IsNot DBNull.Value Then
                        .DsPermitirVenda = DR("Ds_PermitirVenda")
                    Else
                        .DsPermitirVenda = String.Empty
                    End If
                    If DR("Nm_Cliente") IsNot DBNull.Value Then
                        .NmCliente = DR("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If DR("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DR("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                RestricaoDeVendaLSTBO.Add(RestricaoDeVendaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block runs on both normal exit and exception, so FecharConexao is called
            ' on every path, and the reader is closed only if the DAL returned one.
            Call Me.BDados.FecharConexao()
            If DR IsNot Nothing Then
                Call DR.Close()
            End If
        End Try
        ' The list is returned after the Finally block has run, so its BOs hold a BDados on which
        ' FecharConexao has already been called.
        Return RestricaoDeVendaLSTBO
    End Function
    ''' <summary>
    ''' Método para consultar restricao de venda por cliente, pessoaUsuaria e produto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As RestricaoDeVendaBO
        ' And evaluates all three comparisons, and the exception is thrown only when every code is
        ' 0; for example, (5, 0, 0) passes and goes to the DAL unchanged.
        If CdCliente = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da RestricaoDeVenda, não foi informado o código para pesquisa")
        End If
        Dim DAL As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL
        Dim oRestricaoDeVendaBO As RestricaoDeVendaBO = Nothing
        Dim DR As System.Data.Common.DbDataReader
        Try
            Call Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DAL._obter(Me.BDados, CdCliente, CdPessoaUsuaria, CdProduto)
            ' Only the first row is mapped and any further rows are ignored; with no row,
            ' oRestricaoDeVendaBO stays Nothing and that is what the method returns, so callers
            ' must test for Nothing.
            If DR.Read() Then
                Dim RestricaoDeVendaBO As New RestricaoDeVendaBO(Me.BDados)
                With RestricaoDeVendaBO
                    If DR("Cd_Cliente") IsNot DBNull.Value Then
                        .CdCliente = DR("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DR("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("No_PermitirVenda") IsNot DBNull.Value Then
                        .NoPermitirVenda = DR("No_PermitirVenda")
                    Else
                        .NoPermitirVenda = 0
                    End If
                    If DR("Ds_PermitirVenda") IsNot DBNull.Value Then
                        .DsPermitirVenda = DR("Ds_PermitirVenda")
                    Else
                        .DsPermitirVenda = String.Empty
                    End If
                    If DR("Nm_Cliente") IsNot DBNull.Value Then
                        .NmCliente = DR("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If DR("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DR("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oRestricaoDeVendaBO = RestricaoDeVendaBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
            If DR IsNot Nothing Then
                Call DR.Close()
            End If
        End Try
        Return oRestricaoDeVendaBO
    End Function
    ''' <summary>
    ''' Método para consultar restricao de venda por cliente, pessoaUsuaria e produto usando a conexão já aberta
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional CdCliente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional CdProduto As Integer = 0) As List(Of RestricaoDeVendaBO)
        ' Unlike Consultar, this Friend variant never opens or closes BDados' connection; both the
        ' permission lookup and the DAL query need it already open by the caller.
        Dim DAL As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL
        Dim DR As System.Data.Common.DbDataReader = Nothing
        Dim RestricaoDeVendaLSTBO As New List(Of RestricaoDeVendaBO)
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DR = DAL._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, CdProduto)
            Do While DR.Read
                Dim RestricaoDeVendaBO As New RestricaoDeVendaBO(Me.BDados)
                With RestricaoDeVendaBO
                    If DR("Cd_Cliente") IsNot DBNull.Value Then
                        .CdCliente = DR("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DR("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("No_PermitirVenda") IsNot DBNull.Value Then
                        .NoPermitirVenda = DR("No_PermitirVenda")
                    Else
                        .NoPermitirVenda = 0
                    End If
                    If DR("Ds_PermitirVenda") IsNot DBNull.Value Then
                        .DsPermitirVenda = DR("Ds_PermitirVenda")
                    Else
                        .DsPermitirVenda = String.Empty
                    End If
                    If DR("Nm_Cliente") IsNot DBNull.Value Then
                        .NmCliente = DR("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If DR("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DR("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                RestricaoDeVendaLSTBO.Add(RestricaoDeVendaBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it so the
            ' caller can keep working on it.
            If DR IsNot Nothing Then
                Call DR.Close()
            End If
        End Try
        Return RestricaoDeVendaLSTBO
    End Function
    ''' <summary>
    ''' Método para obter restricao de venda por cliente, pessoaUsuaria e produto usando a conexão já aberta
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdProduto As Integer) As RestricaoDeVendaBO
        ' Same guard as Obter: the call is rejected only when all three codes are 0.
        If CdCliente = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then
            Throw New Exception("Erro na consulta da RestricaoDeVenda, não foi informado o código para pesquisa")
        End If
        Dim DAL As IRestricaoDeVendaDAL = FabricaDeDados.FabricarRestricaoDeVendaDAL
        Dim oRestricaoDeVendaBO As RestricaoDeVendaBO = Nothing
        Dim DR As System.Data.Common.DbDataReader
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's open connection; as in Obter, only the first row is read and
            ' Nothing is returned when there is none.
            DR = DAL._obter(Me.BDados, CdCliente, CdPessoaUsuaria, CdProduto)
            If DR.Read() Then
                Dim RestricaoDeVendaBO As New RestricaoDeVendaBO(Me.BDados)
                With RestricaoDeVendaBO
                    If DR("Cd_Cliente") IsNot DBNull.Value Then
                        .CdCliente = DR("Cd_Cliente")
                    Else
                        .CdCliente = 0
                    End If
                    If DR("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = DR("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DR("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = DR("Cd_Produto")
                    Else
                        .CdProduto = 0
                    End If
                    If DR("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = DR("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If DR("No_PermitirVenda") IsNot DBNull.Value Then
                        .NoPermitirVenda = DR("No_PermitirVenda")
                    Else
                        .NoPermitirVenda = 0
                    End If
                    If DR("Ds_PermitirVenda") IsNot DBNull.Value Then
                        .DsPermitirVenda = DR("Ds_PermitirVenda")
                    Else
                        .DsPermitirVenda = String.Empty
                    End If
                    If DR("Nm_Cliente") IsNot DBNull.Value Then
                        .NmCliente = DR("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If DR("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = DR("Nm_Produto")
                    Else
                        .NmProduto = String.Empty
                    End If
                    If DR("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = DR("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                oRestricaoDeVendaBO = RestricaoDeVendaBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then
                Call DR.Close()
            End If
        End Try
        Return oRestricaoDeVendaBO
    End Function
    ''' <summary>
    ''' Método para salvar uma  RestricaoDeVendaBO que existe no Banco de dados
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef RestricaoDeVendaBO As List(Of RestricaoDeVendaBO))
        Try
            Call Me.BDados.AbrirConexao()
            ' Saving is checked under the "Alterar" name; there is no separate name for saving.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed before the TransactionScope is created and reopened inside
            ' it, so the saves below run while the new transaction is ambient rather than on a
            ' connection opened outside it.
            Call Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' one, so these saves commit or roll back independently of any outer scope.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Call Me.BDados.AbrirConexao()
                For Each RestricaoDeVenda In RestricaoDeVendaBO
                    ' Only BOs whose FoiAtualizado returns True are bound to BDados and saved;
                    ' unchanged items are skipped, and an empty list simply completes an empty
                    ' scope.
                    If RestricaoDeVenda.FoiAtualizado() Then
                        Call RestricaoDeVenda.DefinirBDados(Me.BDados)
                        Call RestricaoDeVenda._salvar()
                    End If
                Next
                ' Complete is reached only when every _salvar returned without an exception; if
                ' one throws, the scope is disposed without Complete and every save made in the
                ' loop rolls back together.
                TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' FecharConexao runs after the Using block has disposed the scope, on success and
            ' failure alike.
            Call Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Método para salvar uma RestricaoDeVendaBO que já exista no Banco de dados
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef RestricaoDeVendaBO As RestricaoDeVendaBO)
        Try
            Call Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Call Me.BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Call Me.BDados.AbrirConexao()
                ' A single BO still gets its own RequiresNew scope, and unlike the list overload
                ' it is saved without checking FoiAtualizado.
                Call RestricaoDeVendaBO.DefinirBDados(Me.BDados)
                Call RestricaoDeVendaBO._salvar()
                TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Método para criar um novo RestricaoDeVendaBO
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Novo() As RestricaoDeVendaBO
        Try
            ' Novo reaches the database only for the "Alterar" permission check; building the BO
            ' reads nothing here.
            Call Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new BO is bound to this BP's BancoDeDados; the Finally block still runs after
            ' the Return, so FecharConexao has been called by the time the caller receives it.
            Dim oRestricaoDeVendaBO As New RestricaoDeVendaBO(Me.BDados)
            Return oRestricaoDeVendaBO
        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Método para inserir um novo RestricaoDeVendaBO no banco de dados
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef RestricaoDeVenda As RestricaoDeVendaBO) As Integer
        Try
            Call Me.BDados.AbrirConexao()
            ' Inserting needs the "Incluir" permission, and no TransactionScope is used, so
            ' _incluir runs on the plain connection.
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Call RestricaoDeVenda.DefinirBDados(Me.BDados)
            ' The Integer result is whatever _incluir returns, passed through unchanged; the
            ' connection is closed in Finally after it is computed.
            Return RestricaoDeVenda._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Método para alterar um RestricaoDeVendaBO no banco de dados
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef RestricaoDeVenda As RestricaoDeVendaBO)
        Try
            Call Me.BDados.AbrirConexao()
            ' Like Incluir, this binds the BO and calls it without a TransactionScope, unlike the
            ' Salvar overloads.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Call RestricaoDeVenda.DefinirBDados(Me.BDados)
            Call RestricaoDeVenda._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Método para remover um RestricaoDeVendaBO do Banco de Dados
    ''' </summary>
    ''' <param name="RestricaoDeVendaBO">RestricaoDeVendaBO a ser removido</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef RestricaoDeVendaBO As List(Of RestricaoDeVendaBO), Optional IcSincronizando As Boolean = False)
        Try
            Call Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Call Me.BDados.FecharConexao()
            ' Same pattern as the list Salvar: permission on a short connection, then all
            ' deletions inside one RequiresNew scope.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Call Me.BDados.AbrirConexao()
                ' Every item is deleted, with no FoiAtualizado filter; if any _excluir throws, the
                ' earlier deletions in the loop roll back because Complete is never reached.
                For Each RestricaoDeVenda In RestricaoDeVendaBO
                    Call RestricaoDeVenda.DefinirBDados(Me.BDados)
                    Call RestricaoDeVenda._excluir()
                Next
                TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Método para remover um RestricaoDeVendaBO do Banco de Dados
    ''' </summary>
    ''' <param name="RestricaoDeVendaBO">RestricaoDeVendaBO a ser removido</param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef RestricaoDeVendaBO As RestricaoDeVendaBO, Optional IcSincronizando As Boolean = False)
        Try
            Call Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Call Me.BDados.FecharConexao()
            ' Even a single deletion runs in its own new transaction, committed only by the
            ' Complete call below.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                Call Me.BDados.AbrirConexao()
                Call RestricaoDeVendaBO.DefinirBDados(Me.BDados)
                Call RestricaoDeVendaBO._excluir()
                TS.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Call Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Maps an operation name to a permission result. The user is fetched first through
    ''' Contexto._obterUsuario with Me.usuarioVO and Me.BDados, so BDados must be usable when this
    ''' runs; the public methods open the connection before calling it, and the Friend ones rely on
    ''' their caller.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False

        'Obtem o Objeto do usuário
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Callers must pass one of these literal names; the methods in this class pass only
        ' "Consultar", "Incluir", "Alterar" or "Excluir".
        Select Case dsMetodo
            Case "Consultar"
                ' Each of the five listed names sets Permitido to True.
                Permitido = True
            Case "Incluir"
                Permitido = True
            Case "Alterar"
                Permitido = True
            Case "Excluir"
                Permitido = True
            Case "Impremir"
                Permitido = True
            Case Else
                ' Any other name throws ErroGenericoException with the name embedded in its
                ' message; for example, passing "Relatorio" yields a message ending in "Relatorio
                ' procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return Permitido

    End Function
End Class
